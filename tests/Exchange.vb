Imports System.IO

''' <summary>
''' Exchange files as the CAD host writes them, and Form1 started on one as the program starts.
''' </summary>
Friend Module Exchange
    ''' <summary>The sample file in a new folder; given points replace its hp lines.</summary>
    Function NewFile(Optional points As String() = Nothing) As String
        Dim lines = File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "JWC_TEMP.TXT")).ToList()
        If points IsNot Nothing Then
            lines.RemoveAll(Function(l) l.StartsWith("hp"))
            lines.InsertRange(lines.Count - 1, points.Select(Function(p, i) "hp" & (i + 1) & "   " & p))
        End If
        Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim name = Path.Combine(folder, "JWC_TEMP.TXT")
        File.WriteAllLines(name, lines)
        Return name
    End Function

    ''' <summary>Form1 opened on the file, with the path the start hands on.</summary>
    Function Open(name As String) As Form1
        Hairetsu.sFilePathJ = name
        Dim f As New Form1
        f.Show()
        Return f
    End Function

    ''' <summary>Presses the run button, answering the dialogs that come up.</summary>
    Function Run(f As Form1, Optional answers As Dialogs = Nothing) As Dialogs
        answers = If(answers, New Dialogs)
        answers.Run(Sub() f.btnRun.PerformClick())
        Return answers
    End Function

    ''' <summary>The numbers of a record such as "ci 1 2 3" or "1 2 3 4".</summary>
    Function Numbers(record As String) As Double()
        Return record.Split(" "c).Where(Function(s) Double.TryParse(s, Nothing)).Select(Function(s) Double.Parse(s)).ToArray()
    End Function

    ''' <summary>The text of a ch record.</summary>
    Function Text(record As String) As String
        Return record.Substring(record.IndexOf(""""c) + 1)
    End Function
End Module
