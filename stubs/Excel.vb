' Stand-in for Excel: the members of its automation types that ExcelWork calls, doing the work on
' .xlsx files through ClosedXML.
Imports System.Runtime.InteropServices
Imports ClosedXML.Excel

Namespace Microsoft.Office.Interop.Excel
    Public Enum XlLineStyle
        xlContinuous = 1
    End Enum

    Public Enum Constants
        xlLeft = 1
    End Enum

    <ProgId("Excel.Application")>
    Public Class Application
        Public Property DisplayAlerts As Boolean
        Public ReadOnly Property Workbooks As New Workbooks

        ''' <summary>
        ''' Empty here, whereas Excel's Quit ends the Excel process.
        ''' </summary>
        Public Sub Quit()
        End Sub
    End Class

    Public Class Workbooks
        Public Function Open(Filename As String) As Workbook
            Return New Workbook(New XLWorkbook(Filename))
        End Function

        ''' <summary>A new workbook with its default first sheet.</summary>
        Public Function Add() As Workbook
            Dim book As New XLWorkbook
            book.AddWorksheet("Sheet1")
            Return New Workbook(book)
        End Function
    End Class

    Public Class Workbook
        Friend ReadOnly Book As XLWorkbook

        Friend Sub New(book As XLWorkbook)
            Me.Book = book
        End Sub

        ''' <summary>The sheet marked active, else the first.</summary>
        Friend ReadOnly Property Active As IXLWorksheet
            Get
                Return If(Book.Worksheets.FirstOrDefault(Function(ws) ws.TabActive), Book.Worksheet(1))
            End Get
        End Property

        Public ReadOnly Property Sheets As Sheets
            Get
                Return New Sheets(Me)
            End Get
        End Property

        ''' <summary>Saves to the path the workbook was opened from.</summary>
        Public Sub Save()
            Book.Save()
        End Sub

        Public Sub SaveAs(Filename As String)
            Book.SaveAs(Filename)
        End Sub

        ''' <summary>
        ''' SaveChanges is ignored and the workbook is disposed without saving, while Excel saves
        ''' first when SaveChanges is True.
        ''' </summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing)
            Book.Dispose()
        End Sub
    End Class

    Public Class Sheets
        Implements IEnumerable
        Private ReadOnly Owner As Workbook

        Friend Sub New(owner As Workbook)
            Me.Owner = owner
        End Sub

        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                ' The index is always looked up as a sheet name, so an index of 1 looks for a
                ' sheet named "1"; Excel takes a number as a position.
                Return New Worksheet(Owner.Book.Worksheet(CStr(Index)))
            End Get
        End Property

        ''' <summary>A new sheet before the active one; it becomes the active sheet.</summary>
        Public Function Add() As Object
            Dim n As Integer = Owner.Book.Worksheets.Count + 1
            Do While Owner.Book.Worksheets.Contains("Sheet" & n)
                n += 1
            Loop
            Dim added = Owner.Book.Worksheets.Add("Sheet" & n, Owner.Active.Position)
            added.SetTabActive()
            Return New Worksheet(added)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Owner.Book.Worksheets.Select(Function(ws) New Worksheet(ws)).ToList().GetEnumerator()
        End Function
    End Class

    Public Class Worksheet
        Private ReadOnly Sheet As IXLWorksheet

        Friend Sub New(sheet As IXLWorksheet)
            Me.Sheet = sheet
        End Sub

        Public Property Name As String
            Get
                Return Sheet.Name
            End Get
            Set(value As String)
                Sheet.Name = value
            End Set
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Sheet, 1, 1, XLHelper.MaxRowNumber, XLHelper.MaxColumnNumber)
            End Get
        End Property
    End Class

    ''' <summary>A block of cells from (Row1, Col1) to (Row2, Col2), 1-based.</summary>
    Public Class Range
        Private ReadOnly Sheet As IXLWorksheet
        Private ReadOnly Row1, Col1, Row2, Col2 As Integer

        Friend Sub New(sheet As IXLWorksheet, row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer)
            Me.Sheet = sheet
            Me.Row1 = row1
            Me.Col1 = col1
            Me.Row2 = row2
            Me.Col2 = col2
        End Sub

        Private ReadOnly Property Block As IXLRange
            Get
                Return Sheet.Range(Row1, Col1, Row2, Col2)
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return Me
            End Get
        End Property

        ''' <summary>The cell at the row and column counted from this block's top left cell.</summary>
        Default Public ReadOnly Property Item(RowIndex As Integer, ColumnIndex As Integer) As Range
            Get
                Return New Range(Sheet, Row1 + RowIndex - 1, Col1 + ColumnIndex - 1, Row1 + RowIndex - 1, Col1 + ColumnIndex - 1)
            End Get
        End Property

        Public ReadOnly Property Columns(Index As Integer) As Range
            Get
                Return New Range(Sheet, Row1, Col1 + Index - 1, Row2, Col1 + Index - 1)
            End Get
        End Property

        Public ReadOnly Property EntireColumn As Range
            Get
                Return New Range(Sheet, 1, Col1, XLHelper.MaxRowNumber, Col2)
            End Get
        End Property

        ''' <summary>The smallest block that holds both cells.</summary>
        Public Function Range(Cell1 As Range, Cell2 As Range) As Range
            Return New Range(Sheet, Math.Min(Cell1.Row1, Cell2.Row1), Math.Min(Cell1.Col1, Cell2.Col1), Math.Max(Cell1.Row2, Cell2.Row2), Math.Max(Cell1.Col2, Cell2.Col2))
        End Function

        Public WriteOnly Property ColumnWidth As Double
            Set(value As Double)
                Sheet.Columns(Col1, Col2).Width = value
            End Set
        End Property

        Public ReadOnly Property Borders As Borders
            Get
                Return New Borders(Block)
            End Get
        End Property

        Public WriteOnly Property HorizontalAlignment As Object
            Set(value As Object)
                ' Only xlLeft has any effect in this stub; Excel applies every alignment value.
                If value = Constants.xlLeft Then
                    Block.Style.Alignment.Horizontal = XLAlignmentHorizontalValues.Left
                End If
            End Set
        End Property

        Public WriteOnly Property IndentLevel As Integer
            Set(value As Integer)
                Block.Style.Alignment.Indent = value
            End Set
        End Property

        Public WriteOnly Property ShrinkToFit As Boolean
            Set(value As Boolean)
                Block.Style.Alignment.ShrinkToFit = value
            End Set
        End Property

        Public WriteOnly Property NumberFormatLocal As String
            Set(value As String)
                ' The format string is stored as given; Excel reads NumberFormatLocal in the
                ' user's locale.
                Block.Style.NumberFormat.Format = value
            End Set
        End Property

        ''' <summary>Merges the block, keeping only the top left cell's value.</summary>
        Public Sub Merge()
            For Each c As IXLCell In Block.Cells()
                If c.Address.RowNumber <> Row1 Or c.Address.ColumnNumber <> Col1 Then
                    c.Clear(XLClearOptions.Contents)
                End If
            Next
            Block.Merge()
        End Sub

        Public Sub UnMerge()
            Block.Unmerge()
        End Sub

        Public WriteOnly Property Value As Object
            Set(value As Object)
                Block.Value = value
            End Set
        End Property
    End Class

    Public Class Borders
        Private ReadOnly Block As IXLRange

        Friend Sub New(block As IXLRange)
            Me.Block = block
        End Sub

        Public WriteOnly Property LineStyle As Object
            Set(value As Object)
                ' Only xlContinuous draws thin outside and inside borders here; other styles are
                ' ignored, while Excel applies them.
                If value = XlLineStyle.xlContinuous Then
                    Block.Style.Border.OutsideBorder = XLBorderStyleValues.Thin
                    Block.Style.Border.InsideBorder = XLBorderStyleValues.Thin
                End If
            End Set
        End Property
    End Class
End Namespace
