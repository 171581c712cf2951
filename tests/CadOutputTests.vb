Imports System.IO

''' <summary>
''' The drawing goes into the AutoCAD stand-in, which writes what it is given to standard output.
''' </summary>
Public Class CadOutputTests
    ''' <summary>Records what the stand-in draws, and whether Form6 is up when the point is picked.</summary>
    Private Class Drawing
        Inherits StringWriter
        Public Form6Shown As Boolean

        Public Overrides Sub WriteLine(value As String)
            If value.StartsWith("GETPOINT") Then
                Form6Shown = Application.OpenForms.OfType(Of Form6)().Any(Function(f) f.Visible)
            End If
            MyBase.WriteLine(value)
        End Sub
    End Class

    Private Class Near
        Implements IEqualityComparer(Of Double)

        Public Overloads Function Equals(x As Double, y As Double) As Boolean Implements IEqualityComparer(Of Double).Equals
            Return Math.Abs(x - y) < 0.01
        End Function

        Public Overloads Function GetHashCode(obj As Double) As Integer Implements IEqualityComparer(Of Double).GetHashCode
            Return 0
        End Function
    End Class

    ''' <summary>Runs the CAD output with the table picked at (100000, 50000); the lines drawn.</summary>
    Private Shared Function Draw(layout As Integer, title As String, ByRef answers As Dialogs, ByRef form6Shown As Boolean) As String()
        Environment.SetEnvironmentVariable("ACAD_PICK_POINT", "100000,50000")
        Dim f = Open(NewFile())
        f.rdoOutCad.Checked = True
        f.rdoHyou1.Checked = layout = 1
        f.rdoHyou0.Checked = layout = 0
        f.txtHyouName.Text = title
        Dim drawn As New Drawing
        Dim out = Console.Out
        Console.SetOut(drawn)
        Try
            answers = Run(f)
        Finally
            Console.SetOut(out)
            Environment.SetEnvironmentVariable("ACAD_PICK_POINT", Nothing)
        End Try
        Assert.True(f.IsDisposed)
        form6Shown = drawn.Form6Shown
        Return drawn.ToString().Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    ''' <summary>Where the first text, or the first entity of a kind, is put: its x and y.</summary>
    Private Shared Function Place(lines As String(), what As String) As Double()
        Dim line = lines.First(Function(l) l.StartsWith("TEXT """ & what & """ ") OrElse l.StartsWith(what & " "))
        Dim rest = If(line.StartsWith("TEXT"), line.Substring(line.LastIndexOf(""""c) + 2), line.Substring(what.Length + 1))
        Return rest.Split(" "c)(0).Split(","c).Select(Function(n) Double.Parse(n)).ToArray()
    End Function

    ''' <summary>The first row's number circle is centred on its number, as on the triangles.</summary>
    Private Shared Sub RowCircleIsOnItsNumber(table As String())
        Dim number = Place(table, "1")
        Assert.Equal({number(0) + 75, number(1) + 150}, Place(table, "CIRCLE"), New Near)
    End Sub

    <Fact>
    Sub TrianglesAndTitledTableAreDrawn()
        Dim answers As Dialogs = Nothing
        Dim form6Shown As Boolean
        Dim lines = Draw(1, "敷地求積表", answers, form6Shown)

        Assert.Empty(answers.Messages)
        Assert.True(form6Shown)
        Assert.Empty(Application.OpenForms.OfType(Of Form6)())
        Assert.Equal("GETPOINT 配置点を指定:  -> 100000,50000", lines(0))
        For i = 0 To 3
            Dim block = lines.Skip(1 + 11 * i).Take(11).ToArray()
            Assert.Equal({"LINE", "LINE", "LINE", "TEXT", "ROTATE", "LINE", "TEXT", "ROTATE", "TEXT", "ROTATE", "CIRCLE"}, block.Select(Function(l) l.Split(" "c)(0)))
            Assert.EndsWith("linetype=ByLayer", block(0))
            Assert.EndsWith("linetype=HIDDEN", block(5))
            Assert.StartsWith("TEXT """ & (i + 1) & """", block(8))
        Next
        ' Triangle 2 is 30000 long on the x axis, with its height straight up.
        Assert.StartsWith("TEXT ""30000""", lines(12 + 3))
        Assert.EndsWith("angle=0", lines(12 + 4))
        Assert.EndsWith("angle=1.570796", lines(12 + 7))
        ' The number's circle is centred on the triangle's centroid, as in the exchange file.
        Assert.Equal({23333.33, 6666.67}, Place(lines, "CIRCLE"), New Near)

        ' The table starts at the picked point; texts sit 0.15 of the text height higher.
        Dim table = lines.Skip(45).ToArray()
        Assert.Equal("LINE 100000,50000 110400,50000 linetype=ByLayer", table(0))
        Assert.Equal({100300.0, 49685.0}, Place(table, "敷地求積表"), New Near)
        Assert.Equal({101800.0, 48885.0}, Place(table, "22.36 × 8.94 / 2 ＝"), New Near)
        Assert.Contains(table, Function(l) l.StartsWith("TEXT ""399.93"""))
        Assert.DoesNotContain(table, Function(l) l.Contains("敷地面積"))
        RowCircleIsOnItsNumber(table)
    End Sub

    <Fact>
    Sub FiveColumnTableWithSiteArea()
        Dim answers As Dialogs = Nothing
        Dim lines = Draw(0, "", answers, Nothing)
        Dim table = lines.Skip(45).ToArray()

        Assert.Empty(answers.Messages)
        Dim texts = table.Where(Function(l) l.StartsWith("TEXT ")).Select(Function(l) l.Split(""""c)(1)).ToHashSet()
        Assert.Subset(texts, {"番号", "底辺(m)", "高さ(m)", "倍面積(㎡)", "面積(㎡)", "30.00", "10.00", "300.00", "150.00", "合計(㎡)", "399.94", "敷地面積", "399.9㎡"}.ToHashSet())
        ' Eight row lines and six column lines.
        Assert.Equal(14, table.Count(Function(l) l.StartsWith("LINE ")))
        RowCircleIsOnItsNumber(table)
    End Sub
End Class
