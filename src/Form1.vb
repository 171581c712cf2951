''' <summary>
''' The main window. It reads the exchange file on load, offers the settings and runs the whole
''' job: triangles, table, drawing output and Excel output. Then the program ends, so that the CAD
''' host reads the exchange file back.
''' </summary>
Public Class Form1
    ' TextOprtn takes the text sizes that TextIn read on this same instance.
    Private MyTextWork As New TextWork

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        MyTextWork.TextIn()
        nudTxtType.Value = Hairetsu.iTxtType
        nudLnType.Value = Hairetsu.iLnType
    End Sub

    Private Sub btnRun_Click(sender As Object, e As EventArgs) Handles btnRun.Click
        Hairetsu.iCngTxtType = nudTxtType.Value
        Hairetsu.iCngLnType = nudLnType.Value
        Hairetsu.iDecimal = nudDecimal.Value
        Hairetsu.bMunit = chkMunit.Checked
        Hairetsu.bRndmMode = chkRndm.Checked
        Hairetsu.iHyouType = If(rdoHyou1.Checked, 1, 0)
        Hairetsu.sHyouName = txtHyouName.Text
        Hairetsu.sTextH = txtTextH.Text

        CalrevoMaine()
        ' Too few points: CalrevoMaine has shown its message and ended the program.
        If UBound(Hairetsu.stStrtPoly) < 2 Then
            Exit Sub
        End If
        AxisMake()
        MyTextWork.TextOprtn()
        TableMake(rdoOutCad.Checked)
        If rdoOutCad.Checked Then
            MyTextWork.AcadOut()
        Else
            MyTextWork.TextOut()
        End If

        Dim MyExcel As New ExcelWork
        If rdoExcelNew.Checked Then
            MyExcel.ExcelNew()
        ElseIf rdoExcelOpen.Checked Then
            MyExcel.sPath = txtPath.Text
            MyExcel.SheetName = txtSheetName.Text
            MyExcel.TopCellName = txtTopCell.Text
            MyExcel.ExcelOpen()
        End If
        Me.Close()
    End Sub
End Class
