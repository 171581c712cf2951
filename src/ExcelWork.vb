' Writes a table of triangles (number, base, height, formula or doubled area, area) and its total
' rows, all taken from the shared Hairetsu data, into an Excel workbook through COM automation.
' ExcelOpen opens the workbook at sPath and turns TopCellName into a column and a row. It puts the
' table's header at that cell on the sheet named SheetName, adding that sheet when none matches,
' then saves. ExcelNew writes the same table at A1 of a new sheet in a new workbook and saves it
' wherever the user picks in Form1's save dialog. Both methods drive a hidden Excel instance, set
' the block's formatting before filling in values, and finish by releasing the COM objects they
' hold and quitting Excel.
Imports System.Runtime.InteropServices

''' <summary>
''' Callers set sPath, SheetName and TopCellName before calling ExcelOpen; ExcelNew reads none of
''' these properties and takes all of its data from Hairetsu.
''' </summary>
Public Class ExcelWork

    ''' <summary>
    ''' Path of an existing workbook, passed as it stands to Workbooks.Open by ExcelOpen; ExcelNew
    ''' ignores it.
    ''' </summary>
    Public Property sPath As String
    ''' <summary>
    ''' Name of the sheet ExcelOpen writes to; when no sheet in the workbook has exactly this name,
    ''' a new sheet is added and given this name.
    ''' </summary>
    Public Property SheetName As String
    ''' <summary>
    ''' Expected form is one or two column letters followed by a row number, for example "B3" or
    ''' "ab12". Letter case does not matter. When empty, ExcelOpen opens the workbook and closes it
    ''' again, writing and saving nothing.
    ''' </summary>
    Public Property TopCellName As String


    ''' <summary>
    ''' Excel出力　選択されたセルからの書き込み
    ''' </summary>
    Sub ExcelOpen()
        ' Each COM object that the cleanup at the end releases is kept in its own variable here.
        Dim objApplication As Microsoft.Office.Interop.Excel.Application = Nothing
        Dim objBooks As Microsoft.Office.Interop.Excel.Workbooks = Nothing
        Dim objBook As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Dim objSheets As Microsoft.Office.Interop.Excel.Sheets = Nothing
        Dim objSheet As Microsoft.Office.Interop.Excel.Worksheet
        Dim objRange As Microsoft.Office.Interop.Excel.Range = Nothing
        Dim ws As Microsoft.Office.Interop.Excel.Worksheet
        Dim i As Integer
        Dim sCul2 As String
        Dim Start1 As Integer
        Dim Start2 As Integer
        Dim EndNo As Integer
        Dim iFlg As Integer = 0
        ' Alphabet used to turn a column letter into its 1-based position; InStr with
        ' CompareMethod.Text finds both "b" and "B" at position 2.
        Dim sMojiretsu As String = "abcdefghijklmnopqrstuvwxyz"
        Dim iStart As Integer
        Dim iTableEnd As Integer
        Dim iEnd As Integer
        'Excel起動
        objApplication = CType(
            CreateObject("Excel.Application"), Microsoft.Office.Interop.Excel.Application)
        ' Excel is not shown, so no prompt may wait for an answer: the merges below clear the
        ' footer rows of an existing sheet without asking.
        objApplication.DisplayAlerts = False

        'ブック(Excel ファイル)を開く
        objBooks = objApplication.Workbooks
        objBook = objBooks.Open(sPath)
        objSheets = objBook.Sheets
        Dim moji As String
        Dim sstart As String
        Dim sStart1 As String
        ' Start1 ends up as the 1-based column number and Start2 as the row number of the top
        ' cell.
        Start2 = 0
        moji = TopCellName
        If moji <> "" Then
            ' Only the first two characters decide the column form: a letter in second place means
            ' a two-letter column, anything else means a single-letter column.
            sstart = Left(moji, 2)
            sStart1 = Right(sstart, 1)
            ' Single-letter column, e.g. "B3": sCul2 is "B", Start1 = 2, and Start2 = CInt("3") =
            ' 3. CType takes the first character of the one-character string.
            If Char.IsLetter(CType(sStart1, Char)) = False Then
                sCul2 = Left(sstart, 1)
                Start1 = InStr(1, sMojiretsu, sCul2, CompareMethod.Text)
                ' Everything after the first character is read as the row; a remainder that is not
                ' a number makes CInt raise an error.
                Start2 = CInt(Right(moji, Len(moji) - 1))
                iFlg = 1
            Else
                If Char.IsLetter(CType(sStart1, Char)) = True Then
                    sCul2 = Left(sstart, 1)
                    sStart1 = Right(sstart, 1)
                    Dim iSt1 As Integer = InStr(1, sMojiretsu, sCul2, CompareMethod.Text)
                    Dim iSt2 As Integer = InStr(1, sMojiretsu, sStart1, CompareMethod.Text)
                    ' Two letters read like base-26 digits, e.g. "ab12": "a" gives 1 and "b" gives
                    ' 2, so Start1 = 1 * 26 + 2 = 28 (column AB) and Start2 = CInt("12") = 12.
                    Start1 = (iSt1 * 26) + iSt2
                    Start2 = CInt(Right(moji, Len(moji) - 2))
                    iFlg = 1
                End If
            End If

            ' iTableEnd is the last row of the block, counting the header row as 1, and fixes
            ' where the total rows go. For a Rows upper bound of 5 with type 0 it is 5: the total
            ' is on block row 4 and the site-area row on 5. Type 1 with an empty sHyouName gets 6,
            ' moving the total down to row 5.
            Select Case Hairetsu.iHyouType
                Case 1
                    If Hairetsu.sHyouName = "" Then
                        iTableEnd = UBound(Hairetsu.stTable.Rows) + 1
                    Else
                        iTableEnd = UBound(Hairetsu.stTable.Rows)
                    End If
                Case Else
                    iTableEnd = UBound(Hairetsu.stTable.Rows)
            End Select

            ' Reset so that only the sheet loop can set 3, the value the code after the loop reads
            ' to tell whether the named sheet was found and written.
            iFlg = 0
            For Each ws In objSheets
                If ws.Name = SheetName Then
                    ' The matching sheet is fetched again by name, so objSheet and ws point to the
                    ' same sheet; the cleanup releases both on this path.
                    objSheet = CType(objSheets(SheetName), Microsoft.Office.Interop.Excel.Worksheet)
                    objRange = objSheet.Cells
                    ' Offsets from A1: with TopCellName "B3", iStart = 1 and iEnd = 2, so the
                    ' header fills B3:F3 and the first data row B4:F4.
                    iStart = Start1 - 1
                    iEnd = Start2 - 1
                    With objRange
                        ' Widths of the five table columns: number 5, base 10, height 10, column 4
                        ' 30 for the type-1 formula text and 12 otherwise, area 12.
                        .Range(.Cells.Columns(1 + iStart), .Cells.Columns(1 + iStart)).EntireColumn.ColumnWidth = 5
                        .Range(.Cells.Columns(2 + iStart), .Cells.Columns(2 + iStart)).EntireColumn.ColumnWidth = 10
                        .Range(.Cells.Columns(3 + iStart), .Cells.Columns(3 + iStart)).EntireColumn.ColumnWidth = 10
                        If Hairetsu.iHyouType = 1 Then
                            .Range(.Cells.Columns(4 + iStart), .Cells.Columns(4 + iStart)).EntireColumn.ColumnWidth = 30
                        Else
                            .Range(.Cells.Columns(4 + iStart), .Cells.Columns(4 + iStart)).EntireColumn.ColumnWidth = 12
                        End If

                        .Range(.Cells.Columns(5 + iStart), .Cells.Columns(5 + iStart)).EntireColumn.ColumnWidth = 12
                        If Hairetsu.iHyouType = 1 Then
                            ' Type 1 has no site-area row, so its grid stops at the total row
                            ' iTableEnd - 1; other types draw borders down to row iTableEnd.
                            .Range(.Cells(1 + iEnd, 1 + iStart), .Cells(iTableEnd - 1 + iEnd, 5 + iStart)).Borders.LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                        Else
                            .Range(.Cells(1 + iEnd, 1 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).Borders.LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                        End If

                        ' Alignment, indent and shrink settings cover the whole block down to row
                        ' iTableEnd, whatever the type.
                        .Range(.Cells(1 + iEnd, 1 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).HorizontalAlignment = Microsoft.Office.Interop.Excel.Constants.xlLeft
                        .Range(.Cells(1 + iEnd, 1 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).IndentLevel = 1
                        .Range(.Cells(1 + iEnd, 1 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).ShrinkToFit = False

                        ' The number column shows whole numbers. Columns 2 to 5 show iDecimal
                        ' places, from 0 to 6, and any other value falls back to whole numbers;
                        ' with iDecimal = 2 the format is "0.00", so 1.5 shows as 1.50.
                        .Range(.Cells(2 + iEnd, 1 + iStart), .Cells(iTableEnd + iEnd, 1 + iStart)).NumberFormatLocal = "0"
                        If Hairetsu.iDecimal = 0 Then
                            .Range(.Cells(2 + iEnd, 2 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).NumberFormatLocal = "0"
                        ElseIf Hairetsu.iDecimal = 1 Then
                            .Range(.Cells(2 + iEnd, 2 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).NumberFormatLocal = "0.0"
                        ElseIf Hairetsu.iDecimal = 2 Then
                            .Range(.Cells(2 + iEnd, 2 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).NumberFormatLocal = "0.00"
                        ElseIf Hairetsu.iDecimal = 3 Then
                            .Range(.Cells(2 + iEnd, 2 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).NumberFormatLocal = "0.000"
                        ElseIf Hairetsu.iDecimal = 4 Then
                            .Range(.Cells(2 + iEnd, 2 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).NumberFormatLocal = "0.0000"
                        ElseIf Hairetsu.iDecimal = 5 Then
                            .Range(.Cells(2 + iEnd, 2 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).NumberFormatLocal = "0.00000"
                        ElseIf Hairetsu.iDecimal = 6 Then
                            .Range(.Cells(2 + iEnd, 2 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).NumberFormatLocal = "0.000000"
                        Else
                            .Range(.Cells(2 + iEnd, 2 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).NumberFormatLocal = "0"
                        End If

                        ' Merging keeps only the upper-left value of the four cells, so merging
                        ' and then unmerging empties columns 2 to 4 of the total row; column 1 is
                        ' overwritten with the total label further down.
                        .Range(.Cells(iTableEnd - 1 + iEnd, 1 + iStart), .Cells(iTableEnd - 1 + iEnd, 4 + iStart)).Merge()
                        .Range(.Cells(iTableEnd - 1 + iEnd, 1 + iStart), .Cells(iTableEnd - 1 + iEnd, 4 + iStart)).UnMerge()
                        ' Only type 0 has the second footer row, which is cleared the same way.
                        If Hairetsu.iHyouType = 0 Then
                            .Range(.Cells(iTableEnd + iEnd, 1 + iStart), .Cells(iTableEnd + iEnd, 4 + iStart)).Merge()
                            .Range(.Cells(iTableEnd + iEnd, 1 + iStart), .Cells(iTableEnd + iEnd, 4 + iStart)).UnMerge()
                        End If

                        ' Header row at the top cell: number, base (m), height (m), then column
                        ' 4's header chosen by type, then area.
                        .Range(.Cells(1 + iEnd, 1 + iStart), .Cells(1 + iEnd, 1 + iStart)).Value = "番号"
                        .Range(.Cells(1 + iEnd, 2 + iStart), .Cells(1 + iEnd, 2 + iStart)).Value = "底辺(m)"
                        .Range(.Cells(1 + iEnd, 3 + iStart), .Cells(1 + iEnd, 3 + iStart)).Value = "高さ(m)"
                        If Hairetsu.iHyouType = 1 Then
                            .Range(.Cells(1 + iEnd, 4 + iStart), .Cells(1 + iEnd, 4 + iStart)).Value = "計算式(m)"
                        Else
                            .Range(.Cells(1 + iEnd, 4 + iStart), .Cells(1 + iEnd, 4 + iStart)).Value = "倍面積(㎡)"
                        End If

                        .Range(.Cells(1 + iEnd, 5 + iStart), .Cells(1 + iEnd, 5 + iStart)).Value = "面積(㎡)"
                        ' One data row per element of stTriAngle, starting just below the header.
                        ' stTriOutput is read with the same index, so it must have at least as
                        ' many elements.
                        EndNo = UBound(Hairetsu.stTriAngle)
                        For i = 0 To EndNo
                            .Range(.Cells(2 + i + iEnd, 1 + iStart), .Cells(2 + i + iEnd, 1 + iStart)).Value = i + 1
                            ' Base and height are divided by 1000 before being written under the
                            ' metre headers; the stTriOutput values are written as stored.
                            .Range(.Cells(2 + i + iEnd, 2 + iStart), .Cells(2 + i + iEnd, 2 + iStart)).Value = Hairetsu.stTriAngle(i).BaseLng / 1000
                            .Range(.Cells(2 + i + iEnd, 3 + iStart), .Cells(2 + i + iEnd, 3 + iStart)).Value = Hairetsu.stTriAngle(i).height / 1000
                            ' Both branches write Calcul; only the header above column 4 differs
                            ' by type.
                            If Hairetsu.iHyouType = 1 Then
                                .Range(.Cells(2 + i + iEnd, 4 + iStart), .Cells(2 + i + iEnd, 4 + iStart)).Value = Hairetsu.stTriOutput(i).Calcul
                            Else
                                .Range(.Cells(2 + i + iEnd, 4 + iStart), .Cells(2 + i + iEnd, 4 + iStart)).Value = Hairetsu.stTriOutput(i).Calcul

                            End If
                            .Range(.Cells(2 + i + iEnd, 5 + iStart), .Cells(2 + i + iEnd, 5 + iStart)).Value = Hairetsu.stTriOutput(i).Squar
                        Next

                        ' Total row: the label goes in column 1 and Hairetsu.SqrSumOutPut in
                        ' column 5 of block row iTableEnd - 1.
                        .Range(.Cells(iTableEnd - 1 + iEnd, 1 + iStart), .Cells(iTableEnd - 1 + iEnd, 1 + iStart)).Value = "合計"
                        .Range(.Cells(iTableEnd - 1 + iEnd, 5 + iStart), .Cells(iTableEnd - 1 + iEnd, 5 + iStart)).Value = Hairetsu.SqrSumOutPut
                        If Hairetsu.iHyouType = 0 Then
                            ' Type 0 adds a site-area row just below the total, with its value
                            ' from SqrSumOutPut2.
                            .Range(.Cells(iTableEnd + iEnd, 1 + iStart), .Cells(iTableEnd + iEnd, 1 + iStart)).Value = "敷地面積"
                            .Range(.Cells(iTableEnd + iEnd, 5 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).Value = Hairetsu.SqrSumOutPut2
                        End If

                        ' 3 marks the found sheet as written, so the new-sheet branch below is
                        ' skipped and the cleanup also releases ws.
                        iFlg = 3
                        ' The message box is modal and comes before Save, so the workbook is saved
                        ' only after the user closes it.
                        MessageBox.Show("書き出しが完了しました。", "確認")
                    End With
                    objBook.Save()
                    ' Stops at the first sheet whose name matches, leaving ws pointing to that
                    ' sheet.
                    Exit For
                End If
            Next

            ' No sheet matched, so a new sheet is added and filled in exactly like the found-sheet
            ' branch. A change to the layout has to be made in both branches and in ExcelNew.
            If iFlg <> 3 Then
                objSheet = CType(objSheets.Add, Microsoft.Office.Interop.Excel.Worksheet)
                ' Excel refuses a name that breaks its sheet-name rules or repeats an existing
                ' sheet's name, and the assignment then raises a COM error.
                objSheet.Name = SheetName
                objRange = objSheet.Cells
                ' Same offsets from the parsed top cell as in the found-sheet branch.
                iStart = Start1 - 1
                iEnd = Start2 - 1
                With objRange
                    .Range(.Cells.Columns(1 + iStart), .Cells.Columns(1 + iStart)).EntireColumn.ColumnWidth = 5
                    .Range(.Cells.Columns(2 + iStart), .Cells.Columns(2 + iStart)).EntireColumn.ColumnWidth = 10
                    .Range(.Cells.Columns(3 + iStart), .Cells.Columns(3 + iStart)).EntireColumn.ColumnWidth = 10
                    If Hairetsu.iHyouType = 1 Then
                        .Range(.Cells.Columns(4 + iStart), .Cells.Columns(4 + iStart)).EntireColumn.ColumnWidth = 30
                    Else
                        .Range(.Cells.Columns(4 + iStart), .Cells.Columns(4 + iStart)).EntireColumn.ColumnWidth = 12
                    End If

                    .Range(.Cells.Columns(5 + iStart), .Cells.Columns(5 + iStart)).EntireColumn.ColumnWidth = 12
                    ' Same border rule: type 1 stops at the total row, other types include the
                    ' site-area row.
                    If Hairetsu.iHyouType = 1 Then
                        .Range(.Cells(1 + iEnd, 1 + iStart), .Cells(iTableEnd - 1 + iEnd, 5 + iStart)).Borders.LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                    Else
                        .Range(.Cells(1 + iEnd, 1 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).Borders.LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                    End If

                    .Range(.Cells(1 + iEnd, 1 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).HorizontalAlignment = Microsoft.Office.Interop.Excel.Constants.xlLeft
                    .Range(.Cells(1 + iEnd, 1 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).IndentLevel = 1
                    .Range(.Cells(1 + iEnd, 1 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).ShrinkToFit = False

                    .Range(.Cells(2 + iEnd, 1 + iStart), .Cells(iTableEnd + iEnd, 1 + iStart)).NumberFormatLocal = "0"
                    ' Same decimal rule: iDecimal from 0 to 6 sets the places in columns 2 to 5,
                    ' and other values fall back to whole numbers.
                    If Hairetsu.iDecimal = 0 Then
                        .Range(.Cells(2 + iEnd, 2 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).NumberFormatLocal = "0"
                    ElseIf Hairetsu.iDecimal = 1 Then
                        .Range(.Cells(2 + iEnd, 2 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).NumberFormatLocal = "0.0"
                    ElseIf Hairetsu.iDecimal = 2 Then
                        .Range(.Cells(2 + iEnd, 2 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).NumberFormatLocal = "0.00"
                    ElseIf Hairetsu.iDecimal = 3 Then
                        .Range(.Cells(2 + iEnd, 2 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).NumberFormatLocal = "0.000"
                    ElseIf Hairetsu.iDecimal = 4 Then
                        .Range(.Cells(2 + iEnd, 2 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).NumberFormatLocal = "0.0000"
                    ElseIf Hairetsu.iDecimal = 5 Then
                        .Range(.Cells(2 + iEnd, 2 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).NumberFormatLocal = "0.00000"
                    ElseIf Hairetsu.iDecimal = 6 Then
                        .Range(.Cells(2 + iEnd, 2 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).NumberFormatLocal = "0.000000"
                    Else
                        .Range(.Cells(2 + iEnd, 2 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).NumberFormatLocal = "0"
                    End If

                    ' Same merge-then-unmerge clearing of columns 2 to 4 in the footer rows.
                    .Range(.Cells(iTableEnd - 1 + iEnd, 1 + iStart), .Cells(iTableEnd - 1 + iEnd, 4 + iStart)).Merge()
                    .Range(.Cells(iTableEnd - 1 + iEnd, 1 + iStart), .Cells(iTableEnd - 1 + iEnd, 4 + iStart)).UnMerge()
                    If Hairetsu.iHyouType = 0 Then
                        .Range(.Cells(iTableEnd + iEnd, 1 + iStart), .Cells(iTableEnd + iEnd, 4 + iStart)).Merge()
                        .Range(.Cells(iTableEnd + iEnd, 1 + iStart), .Cells(iTableEnd + iEnd, 4 + iStart)).UnMerge()
                    End If

                    .Range(.Cells(1 + iEnd, 1 + iStart), .Cells(1 + iEnd, 1 + iStart)).Value = "番号"
                    .Range(.Cells(1 + iEnd, 2 + iStart), .Cells(1 + iEnd, 2 + iStart)).Value = "底辺(m)"
                    .Range(.Cells(1 + iEnd, 3 + iStart), .Cells(1 + iEnd, 3 + iStart)).Value = "高さ(m)"
                    If Hairetsu.iHyouType = 1 Then
                        .Range(.Cells(1 + iEnd, 4 + iStart), .Cells(1 + iEnd, 4 + iStart)).Value = "計算式(m)"
                    Else
                        .Range(.Cells(1 + iEnd, 4 + iStart), .Cells(1 + iEnd, 4 + iStart)).Value = "倍面積(㎡)"
                    End If
                    .Range(.Cells(1 + iEnd, 5 + iStart), .Cells(1 + iEnd, 5 + iStart)).Value = "面積(㎡)"
                    EndNo = UBound(Hairetsu.stTriAngle)
                    ' Same data rows, one per stTriAngle element, with base and height divided by
                    ' 1000.
                    For i = 0 To EndNo
                        .Range(.Cells(2 + i + iEnd, 1 + iStart), .Cells(2 + i + iEnd, 1 + iStart)).Value = i + 1
                        .Range(.Cells(2 + i + iEnd, 2 + iStart), .Cells(2 + i + iEnd, 2 + iStart)).Value = Hairetsu.stTriAngle(i).BaseLng / 1000
                        .Range(.Cells(2 + i + iEnd, 3 + iStart), .Cells(2 + i + iEnd, 3 + iStart)).Value = Hairetsu.stTriAngle(i).height / 1000
                        If Hairetsu.iHyouType = 1 Then
                            .Range(.Cells(2 + i + iEnd, 4 + iStart), .Cells(2 + i + iEnd, 4 + iStart)).Value = Hairetsu.stTriOutput(i).Calcul
                        Else
                            .Range(.Cells(2 + i + iEnd, 4 + iStart), .Cells(2 + i + iEnd, 4 + iStart)).Value = Hairetsu.stTriOutput(i).Calcul
                        End If
                        .Range(.Cells(2 + i + iEnd, 5 + iStart), .Cells(2 + i + iEnd, 5 + iStart)).Value = Hairetsu.stTriOutput(i).Squar
                    Next

                    ' Total, and for type 0 the site area, on the same footer rows as above.
                    .Range(.Cells(iTableEnd - 1 + iEnd, 1 + iStart), .Cells(iTableEnd - 1 + iEnd, 1 + iStart)).Value = "合計"
                    .Range(.Cells(iTableEnd - 1 + iEnd, 5 + iStart), .Cells(iTableEnd - 1 + iEnd, 5 + iStart)).Value = Hairetsu.SqrSumOutPut
                    If Hairetsu.iHyouType = 0 Then
                        .Range(.Cells(iTableEnd + iEnd, 1 + iStart), .Cells(iTableEnd + iEnd, 1 + iStart)).Value = "敷地面積"
                        .Range(.Cells(iTableEnd + iEnd, 5 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).Value = Hairetsu.SqrSumOutPut2
                    End If
                    MessageBox.Show("書き出しが完了しました。", "確認")
                End With
                ' Saves the new sheet into the opened workbook at sPath.
                objBook.Save()
            End If

            ' The found-sheet branch and the new-sheet branch release the same objects, except
            ' that the found sheet's loop variable is also released.
            If iFlg = 3 Then
                ' ReleaseComObject returns the remaining reference count, so the loop repeats
                ' until objRange's count is no longer above zero.
                Do Until Marshal.ReleaseComObject(objRange) <= 0
                Loop
                Marshal.ReleaseComObject(objSheet)
                Marshal.ReleaseComObject(ws)
                Marshal.ReleaseComObject(objSheets)
                ' False closes without saving again; the workbook has already been saved above.
                objBook.Close(False)
                Marshal.ReleaseComObject(objBook)
                Marshal.ReleaseComObject(objBooks)
                ' Quit comes before the last release so the Excel instance is told to exit while
                ' the reference is still valid.
                objApplication.Quit()
                Marshal.ReleaseComObject(objApplication)

            Else

                ' The new-sheet path releases the same objects in the same order, from the range
                ' up to the application.
                Do Until Marshal.ReleaseComObject(objRange) <= 0
                Loop
                Marshal.ReleaseComObject(objSheet)
                Marshal.ReleaseComObject(objSheets)
                objBook.Close(False)
                Marshal.ReleaseComObject(objBook)
                Marshal.ReleaseComObject(objBooks)
                objApplication.Quit()
                Marshal.ReleaseComObject(objApplication)
            End If
        Else
            ' No start cell: nothing is written, and the workbook is closed and Excel quits.
            Marshal.ReleaseComObject(objSheets)
            ' The workbook was only opened, so closing it without saving leaves the file as it
            ' was.
            objBook.Close(False)
            Marshal.ReleaseComObject(objBook)
            Marshal.ReleaseComObject(objBooks)
            objApplication.Quit()
            Marshal.ReleaseComObject(objApplication)
        End If

    End Sub
    ''' <summary>
    ''' Excel新規作成　新しいシートから作成
    ''' </summary>
    Sub ExcelNew()
        Dim objApplication As Microsoft.Office.Interop.Excel.Application = Nothing
        Dim objBooks As Microsoft.Office.Interop.Excel.Workbooks = Nothing
        Dim objBook As Microsoft.Office.Interop.Excel.Workbook
        Dim objSheets As Microsoft.Office.Interop.Excel.Sheets = Nothing
        Dim objSheet As Microsoft.Office.Interop.Excel.Worksheet
        Dim objRange As Microsoft.Office.Interop.Excel.Range = Nothing
        Dim iTableEnd As Integer
        ' Both offsets stay 0, so the header fills A1:E1 and the same cell formulas as in
        ' ExcelOpen place the block from A1.
        Dim iStart As Integer = 0
        Dim iEnd As Integer = 0
        Dim i As Integer
        Dim EndNo As Integer
        'Excel起動
        objApplication = CType(
            CreateObject("Excel.Application"), Microsoft.Office.Interop.Excel.Application)
        ' The save dialog has already asked before a file is replaced; the hidden Excel must not
        ' ask again.
        objApplication.DisplayAlerts = False

        'ブック(Excel ファイル)を開く
        objBooks = objApplication.Workbooks
        ' A fresh workbook; the table goes on a sheet added to it rather than on one of the sheets
        ' it starts with.
        objBook = objBooks.Add
        objSheets = objBook.Sheets
        objSheet = CType(objSheets.Add, Microsoft.Office.Interop.Excel.Worksheet)
        ' Fixed sheet name for the table in every new workbook.
        objSheet.Name = "求積表"
        objRange = objSheet.Cells

        ' Same rule as ExcelOpen for the block's last row, iTableEnd.
        Select Case Hairetsu.iHyouType
            Case 1
                If Hairetsu.sHyouName = "" Then
                    iTableEnd = UBound(Hairetsu.stTable.Rows) + 1
                Else
                    iTableEnd = UBound(Hairetsu.stTable.Rows)
                End If
            Case Else
                iTableEnd = UBound(Hairetsu.stTable.Rows)
        End Select

        ' Layout, formats, merges and values below repeat ExcelOpen's with zero offsets.
        With objRange
            .Range(.Cells.Columns(1 + iStart), .Cells.Columns(1 + iStart)).EntireColumn.ColumnWidth = 5
            .Range(.Cells.Columns(2 + iStart), .Cells.Columns(2 + iStart)).EntireColumn.ColumnWidth = 10
            .Range(.Cells.Columns(3 + iStart), .Cells.Columns(3 + iStart)).EntireColumn.ColumnWidth = 10
            If Hairetsu.iHyouType = 1 Then
                .Range(.Cells.Columns(4 + iStart), .Cells.Columns(4 + iStart)).EntireColumn.ColumnWidth = 30
            Else
                .Range(.Cells.Columns(4 + iStart), .Cells.Columns(4 + iStart)).EntireColumn.ColumnWidth = 12
            End If

            .Range(.Cells.Columns(5 + iStart), .Cells.Columns(5 + iStart)).EntireColumn.ColumnWidth = 12
            ' Type 1 stops the grid at the total row; other types include the site-area row.
            If Hairetsu.iHyouType = 1 Then
                .Range(.Cells(1 + iEnd, 1 + iStart), .Cells(iTableEnd - 1 + iEnd, 5 + iStart)).Borders.LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
            Else
                .Range(.Cells(1 + iEnd, 1 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).Borders.LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
            End If

            .Range(.Cells(1 + iEnd, 1 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).HorizontalAlignment = Microsoft.Office.Interop.Excel.Constants.xlLeft
            .Range(.Cells(1 + iEnd, 1 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).IndentLevel = 1
            .Range(.Cells(1 + iEnd, 1 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).ShrinkToFit = False

            .Range(.Cells(2 + iEnd, 1 + iStart), .Cells(iTableEnd + iEnd, 1 + iStart)).NumberFormatLocal = "0"
            ' Decimal places for columns 2 to 5 come from iDecimal, from 0 to 6; any other value
            ' falls back to whole numbers.
            If Hairetsu.iDecimal = 0 Then
                .Range(.Cells(2 + iEnd, 2 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).NumberFormatLocal = "0"
            ElseIf Hairetsu.iDecimal = 1 Then
                .Range(.Cells(2 + iEnd, 2 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).NumberFormatLocal = "0.0"
            ElseIf Hairetsu.iDecimal = 2 Then
                .Range(.Cells(2 + iEnd, 2 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).NumberFormatLocal = "0.00"
            ElseIf Hairetsu.iDecimal = 3 Then
                .Range(.Cells(2 + iEnd, 2 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).NumberFormatLocal = "0.000"
            ElseIf Hairetsu.iDecimal = 4 Then
                .Range(.Cells(2 + iEnd, 2 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).NumberFormatLocal = "0.0000"
            ElseIf Hairetsu.iDecimal = 5 Then
                .Range(.Cells(2 + iEnd, 2 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).NumberFormatLocal = "0.00000"
            ElseIf Hairetsu.iDecimal = 6 Then
                .Range(.Cells(2 + iEnd, 2 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).NumberFormatLocal = "0.000000"
            Else
                .Range(.Cells(2 + iEnd, 2 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).NumberFormatLocal = "0"
            End If

            ' Merging keeps only the upper-left value, so this pair leaves columns 2 to 4 of the
            ' total row empty.
            .Range(.Cells(iTableEnd - 1 + iEnd, 1 + iStart), .Cells(iTableEnd - 1 + iEnd, 4 + iStart)).Merge()
            .Range(.Cells(iTableEnd - 1 + iEnd, 1 + iStart), .Cells(iTableEnd - 1 + iEnd, 4 + iStart)).UnMerge()

            If Hairetsu.iHyouType = 0 Then
                .Range(.Cells(iTableEnd + iEnd, 1 + iStart), .Cells(iTableEnd + iEnd, 4 + iStart)).Merge()
                .Range(.Cells(iTableEnd + iEnd, 1 + iStart), .Cells(iTableEnd + iEnd, 4 + iStart)).UnMerge()
            End If

            .Range(.Cells(1 + iEnd, 1 + iStart), .Cells(1 + iEnd, 1 + iStart)).Value = "番号"
            .Range(.Cells(1 + iEnd, 2 + iStart), .Cells(1 + iEnd, 2 + iStart)).Value = "底辺(m)"
            .Range(.Cells(1 + iEnd, 3 + iStart), .Cells(1 + iEnd, 3 + iStart)).Value = "高さ(m)"
            If Hairetsu.iHyouType = 1 Then
                .Range(.Cells(1 + iEnd, 4 + iStart), .Cells(1 + iEnd, 4 + iStart)).Value = "計算式(m)"
            Else
                .Range(.Cells(1 + iEnd, 4 + iStart), .Cells(1 + iEnd, 4 + iStart)).Value = "倍面積(㎡)"
            End If

            .Range(.Cells(1 + iEnd, 5 + iStart), .Cells(1 + iEnd, 5 + iStart)).Value = "面積(㎡)"
            EndNo = UBound(Hairetsu.stTriAngle)
            ' Data rows start on row 2, one per stTriAngle element; stTriOutput is read with the
            ' same index.
            For i = 0 To EndNo
                .Range(.Cells(2 + i + iEnd, 1 + iStart), .Cells(2 + i + iEnd, 1 + iStart)).Value = i + 1
                .Range(.Cells(2 + i + iEnd, 2 + iStart), .Cells(2 + i + iEnd, 2 + iStart)).Value = Hairetsu.stTriAngle(i).BaseLng / 1000
                .Range(.Cells(2 + i + iEnd, 3 + iStart), .Cells(2 + i + iEnd, 3 + iStart)).Value = Hairetsu.stTriAngle(i).height / 1000
                If Hairetsu.iHyouType = 1 Then
                    .Range(.Cells(2 + i + iEnd, 4 + iStart), .Cells(2 + i + iEnd, 4 + iStart)).Value = Hairetsu.stTriOutput(i).Calcul
                Else
                    .Range(.Cells(2 + i + iEnd, 4 + iStart), .Cells(2 + i + iEnd, 4 + iStart)).Value = Hairetsu.stTriOutput(i).Calcul
                End If
                .Range(.Cells(2 + i + iEnd, 5 + iStart), .Cells(2 + i + iEnd, 5 + iStart)).Value = Hairetsu.stTriOutput(i).Squar
            Next

            ' The total goes on row iTableEnd - 1, and for type 0 the site area on row iTableEnd.
            .Range(.Cells(iTableEnd - 1 + iEnd, 1 + iStart), .Cells(iTableEnd - 1 + iEnd, 1 + iStart)).Value = "合計"
            .Range(.Cells(iTableEnd - 1 + iEnd, 5 + iStart), .Cells(iTableEnd - 1 + iEnd, 5 + iStart)).Value = Hairetsu.SqrSumOutPut

            If Hairetsu.iHyouType = 0 Then
                .Range(.Cells(iTableEnd + iEnd, 1 + iStart), .Cells(iTableEnd + iEnd, 1 + iStart)).Value = "敷地面積"
                .Range(.Cells(iTableEnd + iEnd, 5 + iStart), .Cells(iTableEnd + iEnd, 5 + iStart)).Value = Hairetsu.SqrSumOutPut2
            End If

            ' Shown before the save dialog, so the completion message refers to filling the sheet,
            ' not to saving the file.
            MessageBox.Show("書き出しが完了しました。", "確認")
        End With

        ' The range, sheet and sheet collection are released before saving; the workbook and
        ' application must stay alive for SaveAs and Close.
        Do Until Marshal.ReleaseComObject(objRange) <= 0
        Loop
        Marshal.ReleaseComObject(objSheet)
        Marshal.ReleaseComObject(objSheets)

        ' From here on, any error from the dialog or from SaveAs jumps to oshimai, which tells the
        ' user that nothing was saved. The workbook is then closed unsaved and Excel quits.
        On Error GoTo oshimai
        ' SaveAs writes the workbook to the file name chosen in Form1's dialog.
        If Form1.SaveFileDialog1.ShowDialog() = DialogResult.OK Then
            objBook.SaveAs(Form1.SaveFileDialog1.FileName)
        Else
            ' A cancelled dialog is shown once more, so the user gets a second chance to save.
            If Form1.SaveFileDialog1.ShowDialog() = DialogResult.OK Then
                objBook.SaveAs(Form1.SaveFileDialog1.FileName)
            Else
                MessageBox.Show("データは保存されませんでした。", "注意")
            End If
        End If
' Reached after an error and also by falling through after a normal save or cancel; Err.Number is
' 0 in the second case, so the error message appears only after an error.
oshimai:
        If Err.Number <> 0 Then
            MessageBox.Show("データは保存されませんでした。" + vbCrLf + Err.Description, "注意")
        End If
        ' Close(False) discards anything unsaved; after a successful SaveAs the file on disk
        ' already holds the table.
        objBook.Close(False)
        Marshal.ReleaseComObject(objBook)
        Marshal.ReleaseComObject(objBooks)
        ' Quit comes before the application reference is released, the same order as in ExcelOpen.
        objApplication.Quit()
        Marshal.ReleaseComObject(objApplication)

    End Sub

End Class
