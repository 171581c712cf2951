Imports System.Reflection

''' <summary>
''' Runs a part of the program that may show modal dialogs and answers them from a timer, as a
''' person would: each message box is read and closed, and each save dialog gets the next name in
''' FileNames, or is cancelled when that name is Nothing or the names have run out.
''' </summary>
Friend Class Dialogs
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly FileNames As New Queue(Of String)

    Public Sub Run(action As Action)
        Using watch As New Timer With {.Interval = 50}
            AddHandler watch.Tick, AddressOf Answer
            watch.Start()
            action()
        End Using
    End Sub

    Private Sub Answer(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not f.Visible Then
                Continue For
            End If
            Select Case f.GetType().FullName
                Case "System.Windows.Forms.MessageBox+MessageBoxForm"
                    Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                    f.Close()
                Case "System.Windows.Forms.CommonDialog+DialogForm"
                    Dim buttons = AllControls(f).OfType(Of Button)()
                    If FileNames.Count = 0 OrElse FileNames.Peek() Is Nothing Then
                        If FileNames.Count > 0 Then FileNames.Dequeue()
                        buttons.First(Function(b) b.Text.Contains("Cancel")).PerformClick()
                    Else
                        ' The file name box is the one plain ComboBox that takes typing.
                        AllControls(f).OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = FileNames.Dequeue()
                        buttons.First(Function(b) b.Text.Contains("Save")).PerformClick()
                    End If
            End Select
        Next
    End Sub

    Private Shared Function AllControls(parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function
End Class
