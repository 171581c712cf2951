Imports System.IO
Imports ClosedXML.Excel

''' <summary>
''' The table goes to a workbook through the Excel stand-in; the saved file is read back with
''' ClosedXML.
''' </summary>
Public Class ExcelOutputTests
    <Fact>
    Sub NewWorkbookIsSavedUnderTheChosenName()
        ' A single name is queued, so the first save dialog is answered with the book path; the
        ' only message expected is the completion notice.
        Dim name = NewFile()
        Dim book = Path.Combine(Path.GetDirectoryName(name), "求積.xlsx")
        Dim f = Open(name)
        f.rdoExcelNew.Checked = True
        Dim answers As New Dialogs
        answers.FileNames.Enqueue(book)
        Run(f, answers)

        Assert.Equal({"書き出しが完了しました。"}, answers.Messages)
        Using saved As New XLWorkbook(book)
            ' The table sheet comes before Sheet1 because Sheets.Add inserts the new sheet before
            ' the active one.
            Assert.Equal({"求積表", "Sheet1"}, saved.Worksheets.Select(Function(ws) ws.Name))
            Dim sheet = saved.Worksheet("求積表")
            ' Row 1 holds the five headers and rows 2 to 5 hold the four triangles, so the total
            ' is in row 6 and row 7 stays empty.
            Assert.Equal({"番号", "底辺(m)", "高さ(m)", "計算式(m)", "面積(㎡)"}, sheet.Range("A1:E1").Cells().Select(Function(c) c.GetString()))
            Assert.Equal(1, sheet.Cell("A2").GetDouble())
            Assert.Equal(22.36068, sheet.Cell("B2").GetDouble(), 5)
            Assert.Equal(8.94427, sheet.Cell("C2").GetDouble(), 5)
            Assert.Equal("22.36 × 8.94 / 2 ＝", sheet.Cell("D2").GetString())
            Assert.Equal(99.95, sheet.Cell("E2").GetDouble())
            Assert.Equal("合計", sheet.Cell("A6").GetString())
            Assert.Equal(399.93, sheet.Cell("E6").GetDouble())
            Assert.Equal("", sheet.Cell("A7").GetString())
            ' The widths are read back for columns A to E in order.
            Assert.Equal({5.0, 10, 10, 30, 12}, Enumerable.Range(1, 5).Select(Function(c) sheet.Column(c).Width))
            Assert.Equal(XLBorderStyleValues.Thin, sheet.Cell("E6").Style.Border.BottomBorder)
            ' E7 has no bottom border, which shows that the grid stops at the total row.
            Assert.Equal(XLBorderStyleValues.None, sheet.Cell("E7").Style.Border.BottomBorder)
            Assert.Equal("0.00", sheet.Cell("C3").Style.NumberFormat.Format)
            Assert.Equal("0", sheet.Cell("A3").Style.NumberFormat.Format)
            Assert.Equal(XLAlignmentHorizontalValues.Left, sheet.Cell("D4").Style.Alignment.Horizontal)
        End Using
    End Sub

    <Fact>
    Sub NewWorkbookIsNotSavedWhenTheDialogIsCancelledTwice()
        Dim name = NewFile()
        Dim f = Open(name)
        f.rdoExcelNew.Checked = True
        ' No Dialogs object is passed and no names are queued, so every save dialog is cancelled;
        ' the completion notice is followed by the not-saved notice.
        Dim answers = Run(f)

        Assert.Equal({"書き出しが完了しました。", "データは保存されませんでした。"}, answers.Messages)
        Assert.Empty(Directory.GetFiles(Path.GetDirectoryName(name), "*.xlsx"))
    End Sub

    <Fact>
    Sub NewWorkbookIsSavedFromTheDialogShownAgain()
        Dim name = NewFile()
        Dim book = Path.Combine(Path.GetDirectoryName(name), "求積.xlsx")
        Dim f = Open(name)
        f.rdoExcelNew.Checked = True
        Dim answers As New Dialogs
        ' Nothing cancels the first save dialog, and the book path then answers the dialog shown
        ' after it, so a cancel leads to the dialog again and not straight to the not-saved
        ' notice.
        answers.FileNames.Enqueue(Nothing)
        answers.FileNames.Enqueue(book)
        Run(f, answers)

        Assert.Equal({"書き出しが完了しました。"}, answers.Messages)
        Using saved As New XLWorkbook(book)
            Assert.Equal("合計", saved.Worksheet("求積表").Cell("A6").GetString())
        End Using
    End Sub

    <Fact>
    Sub NewWorkbookThatCannotBeSavedIsReported()
        Dim name = NewFile()
        Dim f = Open(name)
        f.rdoExcelNew.Checked = True
        Dim answers As New Dialogs
        ' The target path treats the exchange file as a folder, so the save cannot succeed; the
        ' second message begins with the not-saved text and a line break, after which further
        ' detail follows.
        answers.FileNames.Enqueue(Path.Combine(name, "求積.xlsx"))
        Run(f, answers)

        Assert.Equal(2, answers.Messages.Count)
        Assert.StartsWith("データは保存されませんでした。" & vbCrLf, answers.Messages(1))
    End Sub

    ''' <summary>A workbook with a sheet of notes and, when asked, the sheet the table is for.</summary>
    Private Shared Function Workbook(withSheet As Boolean) As String
        ' The workbook sits in the same folder as a fresh exchange file, so each test gets its own
        ' book.
        Dim book = Path.Combine(Path.GetDirectoryName(NewFile()), "敷地.xlsx")
        Using wb As New XLWorkbook
            wb.AddWorksheet("メモ").Cell("A1").Value = "残す"
            If withSheet Then
                wb.AddWorksheet("求積").Cell("A1").Value = "見出し"
            End If
            wb.SaveAs(book)
        End Using
        Return book
    End Function

    Private Shared Sub WriteInto(book As String, topCell As String)
        Dim f = Open(NewFile())
        ' The five-column layout is chosen for writing into an existing workbook, and the helper
        ' requires that only the completion notice appears.
        f.rdoHyou0.Checked = True
        f.rdoExcelOpen.Checked = True
        f.txtPath.Text = book
        f.txtSheetName.Text = "求積"
        f.txtTopCell.Text = topCell
        Dim answers = Run(f)
        Assert.Equal({"書き出しが完了しました。"}, answers.Messages)
    End Sub

    ''' <summary>
    ''' The start cell sets the table's top left corner; AB is 26 + 2 = 28, so AB12 becomes row 12,
    ''' column 28.
    ''' </summary>
    <Theory>
    <InlineData("C3", 3, 3)>
    <InlineData("AB12", 12, 28)>
    Sub ExistingSheetGetsTheTableAtTheStartCell(topCell As String, row As Integer, column As Integer)
        Dim book = Workbook(True)
        WriteInto(book, topCell)

        Using saved As New XLWorkbook(book)
            ' The notes sheet and the existing A1 heading must survive, so the table is written
            ' into the book without replacing other content.
            Assert.Equal("残す", saved.Worksheet("メモ").Cell("A1").GetString())
            Dim sheet = saved.Worksheet("求積")
            Assert.Equal("見出し", sheet.Cell("A1").GetString())
            ' The header occupies the start row, the first triangle the next row, and the second
            ' triangle is at row + 2, with base 30, double area 300 and area 150.
            Assert.Equal({"番号", "底辺(m)", "高さ(m)", "倍面積(㎡)", "面積(㎡)"}, Enumerable.Range(column, 5).Select(Function(c) sheet.Cell(row, c).GetString()))
            Assert.Equal(2, sheet.Cell(row + 2, column).GetDouble())
            Assert.Equal(30, sheet.Cell(row + 2, column + 1).GetDouble())
            Assert.Equal(300, sheet.Cell(row + 2, column + 3).GetDouble())
            Assert.Equal(150, sheet.Cell(row + 2, column + 4).GetDouble())
            ' The total is at row + 5, after the four triangle rows, and the site area line at row
            ' + 6 holds the rounded text value.
            Assert.Equal("合計", sheet.Cell(row + 5, column).GetString())
            Assert.Equal(399.94, sheet.Cell(row + 5, column + 4).GetDouble())
            Assert.Equal("敷地面積", sheet.Cell(row + 6, column).GetString())
            Assert.Equal("399.9㎡", sheet.Cell(row + 6, column + 4).GetString())
            ' The border reaches the site area line at row + 6, and the double-area column is 12
            ' wide in this layout.
            Assert.Equal(XLBorderStyleValues.Thin, sheet.Cell(row + 6, column + 4).Style.Border.BottomBorder)
            Assert.Equal(12, sheet.Column(column + 3).Width)
        End Using
    End Sub

    <Fact>
    Sub MissingSheetIsAddedWithTheTable()
        Dim book = Workbook(False)
        WriteInto(book, "B2")

        Using saved As New XLWorkbook(book)
            ' The missing sheet is added before the notes sheet, which is the active sheet, and is
            ' given the requested name.
            Assert.Equal({"求積", "メモ"}, saved.Worksheets.Select(Function(ws) ws.Name))
            Assert.Equal("残す", saved.Worksheet("メモ").Cell("A1").GetString())
            Dim sheet = saved.Worksheet("求積")
            ' With B2 as the start, the header is at row 2, the total at row 7 and the site area
            ' line at row 8.
            Assert.Equal("番号", sheet.Cell("B2").GetString())
            Assert.Equal("合計", sheet.Cell("B7").GetString())
            Assert.Equal("敷地面積", sheet.Cell("B8").GetString())
        End Using
    End Sub
End Class
