''' <summary>
''' The data shared by Form1, Module2, TextWork and ExcelWork: the settings read from the
''' exchange file and the form, the outline, the triangles and the area table.
''' </summary>
Module Hairetsu
    Structure Point
        Dim ptX As Double
        Dim ptY As Double
    End Structure

    Structure Triangle
        Dim TopPnt As Point
        Dim BasePntA As Point
        Dim BasePntB As Point
        ' Foot of the height on the base.
        Dim Axis As Point
        ' Centroid, where the triangle number goes.
        Dim Focus As Point
        Dim height As Double
        Dim BaseLng As Double
    End Structure

    Structure TableLine
        Dim StPoint As Point
        Dim EnPoint As Point
    End Structure

    ''' <summary>
    ''' The table grid and its text positions, in paper units from the top left corner.
    ''' </summary>
    Structure Table
        Dim Rows() As TableLine
        Dim Columns() As TableLine
        Dim MidashPst As Point
        Dim TopMdsPst() As Point
        Dim CntnsPst(,) As Point
        Dim BtmSum1Pst() As Point
        Dim BtmSum2Pst() As Point
    End Structure

    Structure TriOutput
        Dim Calcul As String
        Dim Squar As String
    End Structure

    Public stStrtPoly() As Point
    Public stTriAngle() As Triangle
    Public stTable As Table
    Public stTriOutput() As TriOutput
    Public TtlSqr As Double
    Public MyCal As New CalWork
    Public bRndmMode As Boolean
    Public siTxtTypeW As Single
    Public siTxtTypeH As Single
    Public iHyouType As Integer
    Public sHyouName As String = ""
    Public sArrayJ() As String
    Public sFilePathJ As String
    Public sLayerG As String
    Public sLayerY As String
    Public iLnType As Integer
    Public iTxtType As Integer
    Public iCngTxtType As Integer
    Public iCngLnType As Integer
    Public iDecimal As Integer
    ' 1 / scale of the layer group.
    Public iScale As Double
    Public bMunit As Boolean
    ' Where the table goes: the origin, or the point picked in AcadOut.
    Public returnPnt() As Double = {0, 0, 0}
    Public SqrSumOutPut As String
    Public SqrSumOutPut2 As String
    Public sTextH As String
End Module
