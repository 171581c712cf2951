' Turns a set of triangles, and a table summing their areas, into two outputs: a text record file
' and AutoCAD drawing entities. TextIn loads the record file named by Hairetsu.sFilePathJ into
' Hairetsu.sArrayJ and pulls out settings, scale entries, width and height tables and start points
' from prefixed lines. TextOprtn then picks one width and height from the tables held by the same
' instance. TextOut rebuilds the record array from Hairetsu.stTriAngle and Hairetsu.stTable and
' writes it back. AcadOut draws the same figures into the running AutoCAD document and picks the
' table origin returnPnt, which TextOut also uses.
Imports AutoCAD = Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Public Class TextWork
    ''' <summary>
    ''' Sixteen numeric entries parsed from an hs line by TextIn. The entry chosen by the lg setting
    ''' becomes the divisor behind Hairetsu.iScale, so every table offset in this file depends on
    ''' it.
    ''' </summary>
    Dim iLyrNm(15) As Double
    ''' <summary>
    ''' Ten width values from the last hcw line, at positions 0 to 9. TextOprtn copies one into
    ''' Hairetsu.siTxtTypeW. These are instance fields, so only the TextWork object that ran TextIn
    ''' has them filled.
    ''' </summary>
    Dim sCW(9) As String
    ''' <summary>
    ''' Ten height values from the last hch line, at positions 0 to 9. TextOprtn copies one into
    ''' Hairetsu.siTxtTypeH for the same text type as the width.
    ''' </summary>
    Dim sCH(9) As String
    ''' <summary>
    ''' Splits the line into the 16 fields that follow its first space at or after index 2, so a
    ''' two-letter prefix such as hs never becomes a field. Field k is the text between the k-th
    ''' space and the next one. With the fallback hs line in TextIn, fields 0 to 14 are 100 and
    ''' field 15 is 1.
    ''' </summary>
    Public Function LayerSep(ByVal sLayerScale As String) As String()
        Dim iSpPstn(15) As Integer
        Dim sLyrNm(15) As String
        Dim iChk As Integer
        iChk = 0
        ' The search starts at index 2 to step over the prefix. The line needs at least 16 spaces
        ' from there on, because IndexOf returns -1 once the spaces run out and the positions stop
        ' being in order.
        iSpPstn(0) = sLayerScale.IndexOf(" ", 2)
        For iChk = 1 To 15
            iSpPstn(iChk) = sLayerScale.IndexOf(" ", iSpPstn(iChk - 1) + 1)
        Next
        ' The length passed to Substring is the gap between two space positions minus one, so two
        ' adjacent spaces yield an empty field, which Val later reads as 0.
        For iChk = 0 To 14
            sLyrNm(iChk) = sLayerScale.Substring(iSpPstn(iChk) + 1, iSpPstn(iChk + 1) - iSpPstn(iChk) - 1)
        Next
        iChk = 15
        ' The last field starts at the 16th space itself. It therefore carries a leading space,
        ' which Val ignores, and it also takes in any further spaces and text up to the end of the
        ' line.
        sLyrNm(iChk) = sLayerScale.Substring(iSpPstn(iChk))
        LayerSep = sLyrNm
    End Function
    ''' <summary>
    ''' Loads the record file and spreads its contents into Hairetsu and this instance:
    ''' single-character settings, the scale behind iScale, the width and height tables, and the hp
    ''' start points in stStrtPoly. It must run before TextOprtn on the same object. It also leaves
    ''' sArrayJ holding the whole file for TextOut to edit.
    ''' </summary>
    Public Sub TextIn()

        Dim iChk As Integer
        Dim sChk As String
        Dim startPt As Integer
        Dim iSpPstn(9) As Integer
        Dim rCmt As Integer
        Dim iChrNm As Integer
        Dim iCntNm As Integer
        Dim iSpMrk1 As Integer
        Dim iSpMrk2 As Integer

        Dim ptX As String
        Dim ptY As String
        Dim LyrNm As String


        ' The file is read into the shared Hairetsu.sArrayJ with the system default encoding.
        ' TextOut edits this same array and writes it back with the same encoding, so the two
        ' calls must stay paired.
        Hairetsu.sArrayJ = System.IO.File.ReadAllLines(Hairetsu.sFilePathJ, System.Text.Encoding.Default)
        ' rCmt is the upper bound, not the count. Every scan below runs from 0 to rCmt inclusive.
        rCmt = UBound(Hairetsu.sArrayJ)

        ' Settings pass. Each line is matched by its two-letter prefix and only its final
        ' character is kept, so lc12 yields 2. A later line overwrites an earlier one, so the last
        ' occurrence in the file wins.
        For iChk = 0 To rCmt

            sChk = Hairetsu.sArrayJ(iChk)

            ' sLayerG feeds the scale choice below. sLayerY is stored but not read anywhere in
            ' this file.
            If Left(sChk, 2) = "lg" Then
                Hairetsu.sLayerG = Right(sChk, 1)
            End If
            If Left(sChk, 2) = "ly" Then
                Hairetsu.sLayerY = Right(sChk, 1)
            End If
            If Left(sChk, 2) = "lc" Then
                ' TextOut writes lc and cn lines from iCngLnType and iCngTxtType after the kept
                ' part of the file. Those values are therefore what this pass reads back on the
                ' next TextIn, reduced to their last character.
                Hairetsu.iLnType = Right(sChk, 1)
            End If
            ' As with lc, only one character survives, so text types 1 to 9 come back unchanged
            ' through cn lines.
            If Left(sChk, 2) = "cn" Then
                Hairetsu.iTxtType = Right(sChk, 1)
            End If
        Next

        ' Fallback used when the file has no hs line: fifteen entries of 100 followed by 1, spaced
        ' exactly as LayerSep expects after the two-letter prefix.
        LyrNm = "hs 100 100 100 100 100 100 100 100 100 100 100 100 100 100 100 1"

        ' The last hs line in the file replaces the fallback, following the same last-one-wins
        ' rule as the settings pass.
        For iChk = 0 To rCmt
            sChk = Hairetsu.sArrayJ(iChk)
            If Left(sChk, 2) = "hs" Then
                LyrNm = sChk
            End If
        Next
        iChk = 0
        ' LayerSep always returns 16 strings, which fill the 16 slots of iLyrNm. Val yields 0 for
        ' a field without leading digits, so a malformed field becomes a zero entry rather than an
        ' error.
        For Each a As String In LayerSep(LyrNm)
            iLyrNm(iChk) = Val(a)
            iChk = iChk + 1
        Next

        ' The lg character is read as one hexadecimal digit choosing among the 16 entries. Digits
        ' 0 to 9 select by value, and a to f, in either case, select 10 to 15. So c selects
        ' iLyrNm(12), and with the fallback line, f selects the entry 1 and every other digit
        ' selects 100.
        If Hairetsu.sLayerG = "a" Or Hairetsu.sLayerG = "A" Then
            iCntNm = 10
        ElseIf Hairetsu.sLayerG = "b" Or Hairetsu.sLayerG = "B" Then
            iCntNm = 11
        ElseIf Hairetsu.sLayerG = "c" Or Hairetsu.sLayerG = "C" Then
            iCntNm = 12
        ElseIf Hairetsu.sLayerG = "d" Or Hairetsu.sLayerG = "D" Then
            iCntNm = 13
        ElseIf Hairetsu.sLayerG = "e" Or Hairetsu.sLayerG = "E" Then
            iCntNm = 14
        ElseIf Hairetsu.sLayerG = "f" Or Hairetsu.sLayerG = "F" Then
            iCntNm = 15
        Else
            ' Any other character goes through Val. A non-digit gives 0, so it selects entry 0.
            iCntNm = Val(Hairetsu.sLayerG)
        End If
        ' iScale is the reciprocal of the chosen entry. Table offsets here and in AcadOut are
        ' divided by it, as are the text widths and heights used for spacing. With an entry of
        ' 100, a table offset of 5 therefore lands 500 units from the origin.
        Hairetsu.iScale = 1 / iLyrNm(iCntNm)

        ' Size-table pass. An hcw line fills sCW and an hch line fills sCH, each from the ten
        ' fields after the three-letter prefix. A later line of the same kind overwrites an
        ' earlier one. Without such a line, the arrays keep whatever they already held.
        For iChk = 0 To rCmt
            sChk = Hairetsu.sArrayJ(iChk)
            If Left(sChk, 3) = "hcw" Then
                startPt = 0
                ' The search begins at index 3 to skip the prefix. Ten spaces must follow it, and
                ' iSpPstn(0) to iSpPstn(9) then mark where each field begins.
                iSpPstn(0) = sChk.IndexOf(" ", 3)
                For startPt = 1 To 9
                    iSpPstn(startPt) = sChk.IndexOf(" ", iSpPstn(startPt - 1) + 1)
                Next
                startPt = 0
                For startPt = 1 To 9
                    ' Fields 0 to 8 lie between consecutive spaces. For "hcw 2 3 ..." the spaces
                    ' sit at indexes 3 and 5, so sCW(0) is Substring(4, 1), the text 2.
                    sCW(startPt - 1) = sChk.Substring(iSpPstn(startPt - 1) + 1, iSpPstn(startPt) - iSpPstn(startPt - 1) - 1)
                Next
                startPt = 10
                ' The tenth field runs from the tenth space to the end of the line, leading space
                ' included. Any extra fields are swallowed into it.
                sCW(9) = sChk.Substring(iSpPstn(startPt - 1))
            End If

            ' The layout is identical to the hcw case. It fills the height table that TextOprtn
            ' copies into siTxtTypeH.
            If Left(sChk, 3) = "hch" Then
                startPt = 0
                iSpPstn(0) = sChk.IndexOf(" ", 3)
                For startPt = 1 To 9
                    iSpPstn(startPt) = sChk.IndexOf(" ", iSpPstn(startPt - 1) + 1)
                Next
                startPt = 0
                For startPt = 1 To 9
                    sCH(startPt - 1) = sChk.Substring(iSpPstn(startPt - 1) + 1, iSpPstn(startPt) - iSpPstn(startPt - 1) - 1)
                Next
                startPt = 10
                sCH(9) = sChk.Substring(iSpPstn(startPt - 1))
            End If
        Next

        ' iChrNm first counts the hp lines and then becomes the upper bound of stStrtPoly.
        iChrNm = 0

        ' Counts every line starting with hp, wherever it sits in the file. Three such lines give
        ' ReDim stStrtPoly(2). None gives an upper bound of -1, which means an empty array and no
        ' reads in the coordinate loop.
        For iChk = 0 To rCmt
            sChk = Hairetsu.sArrayJ(iChk)
            If Left(sChk, 2) = "hp" Then
                iChrNm = iChrNm + 1
            End If
        Next
        iChrNm = iChrNm - 1

        ' ReDim without Preserve discards any start points from an earlier call before the new
        ' ones are read.
        ReDim Hairetsu.stStrtPoly(iChrNm)

        startPt = 0
        ' Only the first line beginning with hp1 is located. The coordinate loop then reads iChrNm
        ' + 1 consecutive lines from there, so the hp lines must form one unbroken block that
        ' starts with hp1.
        For iChk = 0 To rCmt
            sChk = Hairetsu.sArrayJ(iChk)
            If Left(sChk, 3) = "hp1" Then
                startPt = iChk
                Exit For
            End If
        Next

        ' Each line of the block supplies one start point, stored in the same order as the lines.
        For iChk = 0 To iChrNm
            sChk = Hairetsu.sArrayJ(startPt + iChk)

            ' X and Y are the last two fields. X lies between the last run of three spaces and the
            ' last single space; Y follows that last space. For "hp1   12.5 30" the triple space
            ' starts at position 4, so X is Mid from 7 for 4 characters, 12.5. Y is " 30", which
            ' reads as 30.
            iSpMrk1 = InStrRev(sChk, "   ") + 3
            iSpMrk2 = InStrRev(sChk, " ")
            ptX = Mid(sChk, iSpMrk1, iSpMrk2 - iSpMrk1)
            ptY = Mid(sChk, iSpMrk2)
            ' Val parses with a period as the decimal separator whatever the culture, and it skips
            ' the leading space left in ptY.
            Hairetsu.stStrtPoly(iChk).ptX = Val(ptX)
            Hairetsu.stStrtPoly(iChk).ptY = Val(ptY)

        Next

    End Sub
    ''' <summary>
    ''' Chooses the width and height values for text type Hairetsu.iCngTxtType. Types 1 to 10 map to
    ''' table positions 0 to 9, and anything above 10 uses position 9, so type 3 reads sCW(2) and
    ''' sCH(2). TextOut and AcadOut use the two values it sets for every label and circle offset.
    ''' </summary>
    Public Sub TextOprtn()
        ' The two checks are identical, so the width and height always come from the same table
        ' position.
        If Hairetsu.iCngTxtType > 10 Then
            Hairetsu.siTxtTypeW = sCW(9)
        Else
            Hairetsu.siTxtTypeW = sCW(Hairetsu.iCngTxtType - 1)
        End If
        If Hairetsu.iCngTxtType > 10 Then
            Hairetsu.siTxtTypeH = sCH(9)
        Else
            Hairetsu.siTxtTypeH = sCH(Hairetsu.iCngTxtType - 1)
        End If
    End Sub

    Public Sub TextOut()

        Dim iRowNum As Integer
        Dim iChk As Integer
        Dim sLine As String
        Dim cnt As Integer

        Dim dStPntX As Double
        Dim dStPntY As Double
        Dim dEnPntX As Double
        Dim dEnPntY As Double

        Dim sNum As String
        Dim dPolyLng As Double
        Dim dPolyHght As Double
        Dim sCalcul As String
        Dim sSqur As String
        Dim dSqur1 As Double
        Dim dSqur2 As Double
        Dim dAmtX As Double
        Dim dAmtY As Double
        Dim sTx As String

        Dim dBsPaX As Double
        Dim dBsPaY As Double
        Dim sTaN As String
        Dim dCtrX As Double
        Dim dCtrY As Double
        Dim dHPtnX As Double

        Dim iCnt As Integer

        Dim iLine As Integer
        Dim dSqurSum As Double

        Dim dPolyHght2 As Double
        Dim dPolyLng2 As Double

        ' From here the array is reshaped before new records are appended. The loaded lines come
        ' from TextIn, so TextIn must have run in this session.
        iRowNum = UBound(Hairetsu.sArrayJ)

        ' Shifts every line up one place, then trims the end, which discards the first line of the
        ' loaded file.
        For iLine = 0 To iRowNum - 1
            Hairetsu.sArrayJ(iLine) = Hairetsu.sArrayJ(iLine + 1)
        Next

        ' The upper bound drops by one. An array that held only one line becomes empty, and the
        ' marker search then finds nothing.
        ReDim Preserve Hairetsu.sArrayJ(iRowNum - 1)
        cnt = 0

        iRowNum = UBound(Hairetsu.sArrayJ)

        ' Finds the first line starting with #. If there is none, cnt stays 0, so only the first
        ' remaining line is kept, and it is overwritten below.
        For iChk = 0 To iRowNum
            sLine = Hairetsu.sArrayJ(iChk)
            If Left(sLine, 1) = "#" Then
                cnt = iChk
                Exit For
            End If
        Next

        ' Truncating at cnt keeps the # line in the last slot, and the lc record then overwrites
        ' it. Everything from the marker onward is replaced by the new output; the lines above it
        ' survive unchanged.
        ReDim Preserve Hairetsu.sArrayJ(cnt)
        iRowNum = UBound(Hairetsu.sArrayJ)
        ' TextIn takes the last lc and cn lines in the file. These appended values therefore
        ' override any older ones kept above the marker.
        Hairetsu.sArrayJ(iRowNum) = "lc" & Hairetsu.iCngLnType
        ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)
        iRowNum = UBound(Hairetsu.sArrayJ)
        ' Each append follows one pattern: fill the last slot, then ReDim Preserve one larger. The
        ' array therefore always ends in an empty slot, which the closing # fills.
        Hairetsu.sArrayJ(iRowNum) = "cn" & Hairetsu.iCngTxtType
        ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)

        ' One block per triangle: an lt1 record, the three edges, the base-length label, the
        ' number and its circle, an lt4 record, the top-to-axis line and the height label.
        For iChk = 0 To UBound(Hairetsu.stTriAngle)
            iRowNum = UBound(Hairetsu.sArrayJ)

            ' "lt" & 1 concatenates to the text lt1. The lt4 record later in the block is built
            ' the same way.
            Hairetsu.sArrayJ(iRowNum) = "lt" & 1
            ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)

            dStPntX = Hairetsu.stTriAngle(iChk).TopPnt.ptX
            dStPntY = Hairetsu.stTriAngle(iChk).TopPnt.ptY
            dEnPntX = Hairetsu.stTriAngle(iChk).BasePntA.ptX
            dEnPntY = Hairetsu.stTriAngle(iChk).BasePntA.ptY

            iRowNum = UBound(Hairetsu.sArrayJ)
            ' An edge record is four space-separated numbers: start X, start Y, end X, end Y. The
            ' doubles become text through concatenation, which follows the current culture's
            ' number format.
            Hairetsu.sArrayJ(iRowNum) = dStPntX & " " & dStPntY & " " & dEnPntX & " " & dEnPntY
            ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)

            dStPntX = Hairetsu.stTriAngle(iChk).TopPnt.ptX
            dStPntY = Hairetsu.stTriAngle(iChk).TopPnt.ptY
            dEnPntX = Hairetsu.stTriAngle(iChk).BasePntB.ptX
            dEnPntY = Hairetsu.stTriAngle(iChk).BasePntB.ptY

            iRowNum = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iRowNum) = dStPntX & " " & dStPntY & " " & dEnPntX & " " & dEnPntY
            ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)

            ' The third edge runs from BasePntA to BasePntB, and dStPnt and dEnPnt keep those
            ' values. The base-length label below is therefore laid out along the base.
            dStPntX = Hairetsu.stTriAngle(iChk).BasePntA.ptX
            dStPntY = Hairetsu.stTriAngle(iChk).BasePntA.ptY
            dEnPntX = Hairetsu.stTriAngle(iChk).BasePntB.ptX
            dEnPntY = Hairetsu.stTriAngle(iChk).BasePntB.ptY

            iRowNum = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iRowNum) = dStPntX & " " & dStPntY & " " & dEnPntX & " " & dEnPntY
            ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)

            ' Label text. With bMunit True, the length is divided by 1000 and shown with thousands
            ' separators to iDecimal places; values other than 0 to 6 give no decimals. Otherwise
            ' it is rounded to a whole number. BaseLng 12345.6 gives 12.346 with iDecimal 3, or
            ' 12346 when bMunit is False.
            dPolyLng = Hairetsu.stTriAngle(iChk).BaseLng
            If Hairetsu.bMunit = True Then
                dPolyLng2 = Hairetsu.stTriAngle(iChk).BaseLng / 1000
                If Hairetsu.iDecimal = 0 Then
                    sTx = Format(dPolyLng2, "#,##0").ToString
                ElseIf Hairetsu.iDecimal = 1 Then
                    sTx = Format(dPolyLng2, "#,##0.0").ToString
                ElseIf Hairetsu.iDecimal = 2 Then
                    sTx = Format(dPolyLng2, "#,##0.00").ToString
                ElseIf Hairetsu.iDecimal = 3 Then
                    sTx = Format(dPolyLng2, "#,##0.000").ToString
                ElseIf Hairetsu.iDecimal = 4 Then
                    sTx = Format(dPolyLng2, "#,##0.0000").ToString
                ElseIf Hairetsu.iDecimal = 5 Then
                    sTx = Format(dPolyLng2, "#,##0.00000").ToString
                ElseIf Hairetsu.iDecimal = 6 Then
                    sTx = Format(dPolyLng2, "#,##0.000000").ToString
                Else
                    sTx = Format(dPolyLng2, "#,##0").ToString
                End If
            Else
                ' Math.Round with no mode argument rounds halves to even, so 2.5 becomes 2 and 3.5
                ' becomes 4.
                dPolyLng = Math.Round(dPolyLng, 0)
                sTx = dPolyLng.ToString
            End If
            ' dBsPa is the segment direction that goes into the ch record, and dCtr is the
            ' midpoint where the label is anchored before it is shifted.
            dBsPaX = dEnPntX - dStPntX
            dBsPaY = dEnPntY - dStPntY
            dCtrX = (dStPntX + dEnPntX) / 2
            dCtrY = (dStPntY + dEnPntY) / 2
            ' AxisToUnitC is called twice with the same points, once for each component. The shift
            ' below moves along its vector by a quarter of the label length times the width value
            ' divided by iScale.
            dAmtX = Hairetsu.MyCal.AxisToUnitC(dStPntX, dStPntY, dEnPntX, dEnPntY).amtX
            dAmtY = Hairetsu.MyCal.AxisToUnitC(dStPntX, dStPntY, dEnPntX, dEnPntY).amtY

            ' Downward directions, and shallow leftward ones, are reversed. The written direction
            ' therefore always has an angle from -45 to 135 degrees inclusive. The shift is added
            ' when the direction was reversed and subtracted otherwise, so it keeps one sense
            ' relative to the direction written. From (0,0) to (-10,3) the ratio 0.3 is below 1,
            ' so (10,-3) is written.
            If dBsPaX <= 0 And dBsPaY < 0 Then
                dBsPaX = dBsPaX * -1
                dBsPaY = dBsPaY * -1
                dCtrX = dCtrX + dAmtX * (Len(sTx) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2
                dCtrY = dCtrY + dAmtY * (Len(sTx) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2
            ElseIf dBsPaX > 0 And dBsPaY < 0 Then
                ' Each branch guard keeps dBsPaX nonzero wherever the slope ratio is taken, so
                ' these divisions never divide by zero. A slope of exactly -1 falls to the Else
                ' and stays unreversed.
                If Math.Abs(dBsPaY / dBsPaX) > 1 Then
                    dBsPaX = dBsPaX * -1
                    dBsPaY = dBsPaY * -1
                    dCtrX = dCtrX + dAmtX * (Len(sTx) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2
                    dCtrY = dCtrY + dAmtY * (Len(sTx) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2
                Else
                    dCtrX = dCtrX + dAmtX * (Len(sTx) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 * (-1)
                    dCtrY = dCtrY + dAmtY * (Len(sTx) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 * (-1)
                End If
            ElseIf dBsPaX < 0 And dBsPaY >= 0 Then
                If Math.Abs(dBsPaY / dBsPaX) < 1 Then
                    dBsPaX = dBsPaX * -1
                    dBsPaY = dBsPaY * -1
                    dCtrX = dCtrX + dAmtX * (Len(sTx) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2
                    dCtrY = dCtrY + dAmtY * (Len(sTx) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2
                Else
                    dCtrX = dCtrX + dAmtX * (Len(sTx) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 * (-1)
                    dCtrY = dCtrY + dAmtY * (Len(sTx) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 * (-1)
                End If
            Else
                ' The remaining directions have dx of at least 0 and dy of at least 0. They are
                ' written as they are, with the shift subtracted.
                dCtrX = dCtrX + dAmtX * (Len(sTx) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 * (-1)
                dCtrY = dCtrY + dAmtY * (Len(sTx) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 * (-1)
            End If

            iRowNum = UBound(Hairetsu.sArrayJ)
            ' A ch record holds anchor X and Y, direction X and Y, then the label prefixed by a
            ' double quote from Chr(34). No closing quote is written.
            Hairetsu.sArrayJ(iRowNum) = "ch " & dCtrX & " " & dCtrY & " " & dBsPaX & " " & dBsPaY & " " & Chr(34) & sTx
            ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)

            'add the triangle number
            dStPntX = Hairetsu.stTriAngle(iChk).Focus.ptX - (iChk + 1).ToString.Length * Hairetsu.siTxtTypeW / Hairetsu.iScale / 4
            ' The number is moved left by its digit count times a quarter of the scaled width, and
            ' down by half the scaled height. Its anchor therefore sits lower-left of the
            ' triangle's Focus point, and the direction 1 0 keeps it horizontal.
            dStPntY = Hairetsu.stTriAngle(iChk).Focus.ptY - Hairetsu.siTxtTypeH / Hairetsu.iScale / 2

            iRowNum = UBound(Hairetsu.sArrayJ)
            ' The label is iChk + 1, so triangles are numbered from 1 in stTriAngle order. These
            ' are the same numbers the table rows use.
            Hairetsu.sArrayJ(iRowNum) = "ch " & dStPntX & " " & dStPntY & " " & 1 & " " & 0 & " " & Chr(34) & (iChk + 1)
            ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)

            iRowNum = UBound(Hairetsu.sArrayJ)
            ' The circle centre adds the horizontal offset back, returning to Focus X, and rises
            ' by 1.07 times half the scaled height. The radius is 0.6 times the scaled height.
            ' With a scaled height of 250, the centre sits 8.75 above Focus Y and the radius is
            ' 150.
            Hairetsu.sArrayJ(iRowNum) = "ci " & dStPntX + (iChk + 1).ToString.Length * Hairetsu.siTxtTypeW / Hairetsu.iScale / 4 & " " & dStPntY + Hairetsu.siTxtTypeH / Hairetsu.iScale / 2 * 1.07 & " " & Hairetsu.siTxtTypeH / Hairetsu.iScale * 1.2 / 2
            ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)

            iRowNum = UBound(Hairetsu.sArrayJ)
            ' The lt4 record comes before the top-to-axis line. Another lt1 is written after the
            ' loop, ahead of the table lines.
            Hairetsu.sArrayJ(iRowNum) = "lt" & 4
            ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)

            ' The second segment of each block runs from TopPnt to Axis, and the height label is
            ' placed along it.
            dStPntX = Hairetsu.stTriAngle(iChk).TopPnt.ptX
            dStPntY = Hairetsu.stTriAngle(iChk).TopPnt.ptY
            dEnPntX = Hairetsu.stTriAngle(iChk).Axis.ptX
            dEnPntY = Hairetsu.stTriAngle(iChk).Axis.ptY

            iRowNum = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iRowNum) = dStPntX & " " & dStPntY & " " & dEnPntX & " " & dEnPntY
            ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)

            ' The height label follows the same unit, decimal and rounding rules as the base
            ' label.
            dPolyHght = Hairetsu.stTriAngle(iChk).height
            If Hairetsu.bMunit = True Then
                dPolyHght2 = Hairetsu.stTriAngle(iChk).height / 1000
                If Hairetsu.iDecimal = 0 Then
                    sTx = Format(dPolyHght2, "#,##0").ToString
                ElseIf Hairetsu.iDecimal = 1 Then
                    sTx = Format(dPolyHght2, "#,##0.0").ToString
                ElseIf Hairetsu.iDecimal = 2 Then
                    sTx = Format(dPolyHght2, "#,##0.00").ToString
                ElseIf Hairetsu.iDecimal = 3 Then
                    sTx = Format(dPolyHght2, "#,##0.000").ToString
                ElseIf Hairetsu.iDecimal = 4 Then
                    sTx = Format(dPolyHght2, "#,##0.0000").ToString
                ElseIf Hairetsu.iDecimal = 5 Then
                    sTx = Format(dPolyHght2, "#,##0.00000").ToString
                ElseIf Hairetsu.iDecimal = 6 Then
                    sTx = Format(dPolyHght2, "#,##0.000000").ToString
                Else
                    sTx = Format(dPolyHght2, "#,##0").ToString
                End If
            Else
                dPolyHght = Math.Round(dPolyHght, 0)
                sTx = dPolyHght.ToString
            End If

            dBsPaX = dEnPntX - dStPntX
            dBsPaY = dEnPntY - dStPntY
            dCtrX = (dStPntX + dEnPntX) / 2
            dCtrY = (dStPntY + dEnPntY) / 2
            dAmtX = Hairetsu.MyCal.AxisToUnitC(dStPntX, dStPntY, dEnPntX, dEnPntY).amtX
            dAmtY = Hairetsu.MyCal.AxisToUnitC(dStPntX, dStPntY, dEnPntX, dEnPntY).amtY

            ' These are the same reversal and shift rules as for the base label, applied to the
            ' Top-to-Axis direction, so the written angle again stays within -45 to 135 degrees.
            If dBsPaX <= 0 And dBsPaY < 0 Then
                dBsPaX = dBsPaX * -1
                dBsPaY = dBsPaY * -1
                dCtrX = dCtrX + dAmtX * (Len(sTx) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2
                dCtrY = dCtrY + dAmtY * (Len(sTx) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2
            ElseIf dBsPaX > 0 And dBsPaY < 0 Then
                If Math.Abs(dBsPaY / dBsPaX) > 1 Then
                    dBsPaX = dBsPaX * -1
                    dBsPaY = dBsPaY * -1
                    dCtrX = dCtrX + dAmtX * (Len(sTx) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2
                    dCtrY = dCtrY + dAmtY * (Len(sTx) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2
                Else
                    dCtrX = dCtrX + dAmtX * (Len(sTx) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 * (-1)
                    dCtrY = dCtrY + dAmtY * (Len(sTx) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 * (-1)
                End If
            ElseIf dBsPaX < 0 And dBsPaY >= 0 Then
                If Math.Abs(dBsPaY / dBsPaX) < 1 Then
                    dBsPaX = dBsPaX * -1
                    dBsPaY = dBsPaY * -1
                    dCtrX = dCtrX + dAmtX * (Len(sTx) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2
                    dCtrY = dCtrY + dAmtY * (Len(sTx) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2
                Else
                    dCtrX = dCtrX + dAmtX * (Len(sTx) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 * (-1)
                    dCtrY = dCtrY + dAmtY * (Len(sTx) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 * (-1)
                End If
            Else
                dCtrX = dCtrX + dAmtX * (Len(sTx) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 * (-1)
                dCtrY = dCtrY + dAmtY * (Len(sTx) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 * (-1)
            End If

            iRowNum = UBound(Hairetsu.sArrayJ)
            ' The height label record has the same layout as the base label record: anchor,
            ' direction, then the quoted text.
            Hairetsu.sArrayJ(iRowNum) = "ch " & dCtrX & " " & dCtrY & " " & dBsPaX & " " & dBsPaY & " " & Chr(34) & sTx
            ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)

        Next
        ' stTriOutput is recreated with one empty entry per triangle, dropping earlier contents.
        ' The table loop fills Calcul and Squar; this method never reads them back.
        ReDim Hairetsu.stTriOutput(UBound(Hairetsu.stTriAngle))
        iRowNum = UBound(Hairetsu.sArrayJ)
        ' This lt1 record precedes all table lines and texts.
        Hairetsu.sArrayJ(iRowNum) = "lt" & 1
        ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)

        ' iHyouType 1 writes a three-column table: number, formula in metres and area in square
        ' metres. Any other value writes five columns (number, base, height, double area, area)
        ' plus a site-area row.
        If Hairetsu.iHyouType = 1 Then
            'HyouNo Yoko
            dHPtnX = 0

            ' Every table position is returnPnt plus an stTable offset divided by iScale. Within
            ' this file, returnPnt is assigned only in AcadOut, so TextOut places the table at the
            ' last point picked there. dHPtnX stays 0 and adds no shift.
            For iCnt = 0 To UBound(Hairetsu.stTable.Rows)
                dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.Rows(iCnt).StPoint.ptX / Hairetsu.iScale + dHPtnX
                dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.Rows(iCnt).StPoint.ptY / Hairetsu.iScale
                dEnPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.Rows(iCnt).EnPoint.ptX / Hairetsu.iScale + dHPtnX
                dEnPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.Rows(iCnt).EnPoint.ptY / Hairetsu.iScale

                iRowNum = UBound(Hairetsu.sArrayJ)
                Hairetsu.sArrayJ(iRowNum) = dStPntX & " " & dStPntY & " " & dEnPntX & " " & dEnPntY
                ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)
            Next

            ' Column lines use the same origin and scaling as the row lines, so the grid keeps its
            ' shape at any scale entry.
            For iCnt = 0 To UBound(Hairetsu.stTable.Columns)
                dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.Columns(iCnt).StPoint.ptX / Hairetsu.iScale + dHPtnX
                dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.Columns(iCnt).StPoint.ptY / Hairetsu.iScale
                dEnPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.Columns(iCnt).EnPoint.ptX / Hairetsu.iScale + dHPtnX
                dEnPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.Columns(iCnt).EnPoint.ptY / Hairetsu.iScale

                iRowNum = UBound(Hairetsu.sArrayJ)
                Hairetsu.sArrayJ(iRowNum) = dStPntX & " " & dStPntY & " " & dEnPntX & " " & dEnPntY
                ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)
            Next

            ' The title text is written only when sHyouName is non-empty, at the MidashPst offset.
            If Hairetsu.sHyouName <> "" Then

                sNum = Hairetsu.sHyouName
                dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.MidashPst.ptX / Hairetsu.iScale + dHPtnX
                dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.MidashPst.ptY / Hairetsu.iScale
                iRowNum = UBound(Hairetsu.sArrayJ)
                Hairetsu.sArrayJ(iRowNum) = "ch " & dStPntX & " " & dStPntY & " " & 1 & " " & 0 & " " & Chr(34) & sNum
                ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)

            End If

            ' The headings sit at TopMdsPst 0 to 2: number, formula (m) and area (㎡). The stTable
            ' positions must therefore hold at least three heading points for this layout.
            sTaN = "番号"
            dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.TopMdsPst(0).ptX / Hairetsu.iScale + dHPtnX
            dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.TopMdsPst(0).ptY / Hairetsu.iScale
            iRowNum = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iRowNum) = "ch " & dStPntX & " " & dStPntY & " " & 1 & " " & 0 & " " & Chr(34) & sTaN
            ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)

            sTaN = "計算式(m)"
            dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.TopMdsPst(1).ptX / Hairetsu.iScale + dHPtnX
            dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.TopMdsPst(1).ptY / Hairetsu.iScale
            iRowNum = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iRowNum) = "ch " & dStPntX & " " & dStPntY & " " & 1 & " " & 0 & " " & Chr(34) & sTaN
            ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)

            sTaN = "面積(㎡)"
            dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.TopMdsPst(2).ptX / Hairetsu.iScale + dHPtnX
            dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.TopMdsPst(2).ptY / Hairetsu.iScale
            iRowNum = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iRowNum) = "ch " & dStPntX & " " & dStPntY & " " & 1 & " " & 0 & " " & Chr(34) & sTaN
            ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)

            ' One table row per triangle, read from CntnsPst(iCnt, column). CntnsPst needs a row
            ' for every triangle.
            For iCnt = 0 To UBound(Hairetsu.stTriAngle)
                sTaN = (iCnt + 1).ToString
                ' Numbers of ten and over are pulled left by one eighth of their digit count times
                ' the scaled width W. Combined with the circle's quarter-width offset, this keeps
                ' the circle centre at one X for one- and two-digit numbers: x + W/4 for 7, and x
                ' - 2W/8 + 2W/4 = x + W/4 for 12.
                If iCnt + 1 < 10 Then
                    dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.CntnsPst(iCnt, 0).ptX / Hairetsu.iScale + dHPtnX
                Else
                    dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.CntnsPst(iCnt, 0).ptX / Hairetsu.iScale + dHPtnX - (sTaN.Length * Hairetsu.siTxtTypeW / Hairetsu.iScale / 8)
                End If
                dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.CntnsPst(iCnt, 0).ptY / Hairetsu.iScale
                iRowNum = UBound(Hairetsu.sArrayJ)
                Hairetsu.sArrayJ(iRowNum) = "ch " & dStPntX & " " & dStPntY & " " & 1 & " " & 0 & " " & Chr(34) & sTaN
                ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)

                iRowNum = UBound(Hairetsu.sArrayJ)
                ' The circle uses the same radius and the same 1.07 lift as the circle written at
                ' each triangle's Focus, measured from this number's anchor.
                Hairetsu.sArrayJ(iRowNum) = "ci " & dStPntX + (sTaN.Length * Hairetsu.siTxtTypeW / Hairetsu.iScale / 4) & " " & dStPntY + Hairetsu.siTxtTypeH / Hairetsu.iScale / 2 * 1.07 & " " & Hairetsu.siTxtTypeH / Hairetsu.iScale * 1.2 / 2
                ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)

                ' Base and height are divided by 1000 and formatted with thousands separators to
                ' iDecimal places. These rounded strings, not the raw lengths, feed the area
                ' below.
                dSqur1 = Hairetsu.stTriAngle(iCnt).BaseLng / 1000
                If Hairetsu.iDecimal = 0 Then
                    sCalcul = Format(dSqur1, "#,##0").ToString
                ElseIf Hairetsu.iDecimal = 1 Then
                    sCalcul = Format(dSqur1, "#,##0.0").ToString
                ElseIf Hairetsu.iDecimal = 2 Then
                    sCalcul = Format(dSqur1, "#,##0.00").ToString
                ElseIf Hairetsu.iDecimal = 3 Then
                    sCalcul = Format(dSqur1, "#,##0.000").ToString
                ElseIf Hairetsu.iDecimal = 4 Then
                    sCalcul = Format(dSqur1, "#,##0.0000").ToString
                ElseIf Hairetsu.iDecimal = 5 Then
                    sCalcul = Format(dSqur1, "#,##0.00000").ToString
                ElseIf Hairetsu.iDecimal = 6 Then
                    sCalcul = Format(dSqur1, "#,##0.000000").ToString
                Else
                    sCalcul = Format(dSqur1, "#,##0").ToString
                End If
                dSqur1 = Hairetsu.stTriAngle(iCnt).height / 1000
                If Hairetsu.iDecimal = 0 Then
                    sSqur = Format(dSqur1, "#,##0").ToString
                ElseIf Hairetsu.iDecimal = 1 Then
                    sSqur = Format(dSqur1, "#,##0.0").ToString
                ElseIf Hairetsu.iDecimal = 2 Then
                    sSqur = Format(dSqur1, "#,##0.00").ToString
                ElseIf Hairetsu.iDecimal = 3 Then
                    sSqur = Format(dSqur1, "#,##0.000").ToString
                ElseIf Hairetsu.iDecimal = 4 Then
                    sSqur = Format(dSqur1, "#,##0.0000").ToString
                ElseIf Hairetsu.iDecimal = 5 Then
                    sSqur = Format(dSqur1, "#,##0.00000").ToString
                ElseIf Hairetsu.iDecimal = 6 Then
                    sSqur = Format(dSqur1, "#,##0.000000").ToString
                Else
                    sSqur = Format(dSqur1, "#,##0").ToString
                End If

                ' The formula text ends in a full-width equals sign and is also stored in
                ' stTriOutput(iCnt).Calcul.
                sTaN = sCalcul & " × " & sSqur & " / 2 ＝"
                Hairetsu.stTriOutput(iCnt).Calcul = sTaN
                dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.CntnsPst(iCnt, 1).ptX / Hairetsu.iScale + dHPtnX
                dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.CntnsPst(iCnt, 1).ptY / Hairetsu.iScale
                iRowNum = UBound(Hairetsu.sArrayJ)
                Hairetsu.sArrayJ(iRowNum) = "ch " & dStPntX & " " & dStPntY & " " & 1 & " " & 0 & " " & Chr(34) & sTaN
                ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)

                ' CDbl reads the strings in the current culture, which is how Format wrote their
                ' separators; Val would stop at the first comma. Working from the rounded strings,
                ' a 10000 by 3330 triangle with iDecimal 1 gives 10.0 × 3.3 / 2 = 16.5, not 16.65.
                dSqur1 = CDbl(sCalcul) * CDbl(sSqur) / 2
                If Hairetsu.iDecimal = 0 Then
                    sTaN = Format(dSqur1, "###0").ToString
                ElseIf Hairetsu.iDecimal = 1 Then
                    sTaN = Format(dSqur1, "###0.0").ToString
                ElseIf Hairetsu.iDecimal = 2 Then
                    sTaN = Format(dSqur1, "###0.00").ToString
                ElseIf Hairetsu.iDecimal = 3 Then
                    sTaN = Format(dSqur1, "###0.000").ToString
                ElseIf Hairetsu.iDecimal = 4 Then
                    sTaN = Format(dSqur1, "###0.0000").ToString
                ElseIf Hairetsu.iDecimal = 5 Then
                    sTaN = Format(dSqur1, "###0.00000").ToString
                ElseIf Hairetsu.iDecimal = 6 Then
                    sTaN = Format(dSqur1, "###0.000000").ToString
                End If
                ' The area is first formatted without separators so Val can read it back. The
                ' total therefore sums the rounded per-row areas, and the shown value is
                ' reformatted with separators from that same rounded number.
                dSqurSum = dSqurSum + Val(sTaN)
                dSqur1 = Val(sTaN)
                If Hairetsu.iDecimal = 0 Then
                    sTaN = Format(dSqur1, "#,##0").ToString
                ElseIf Hairetsu.iDecimal = 1 Then
                    sTaN = Format(dSqur1, "#,##0.0").ToString
                ElseIf Hairetsu.iDecimal = 2 Then
                    sTaN = Format(dSqur1, "#,##0.00").ToString
                ElseIf Hairetsu.iDecimal = 3 Then
                    sTaN = Format(dSqur1, "#,##0.000").ToString
                ElseIf Hairetsu.iDecimal = 4 Then
                    sTaN = Format(dSqur1, "#,##0.0000").ToString
                ElseIf Hairetsu.iDecimal = 5 Then
                    sTaN = Format(dSqur1, "#,##0.00000").ToString
                ElseIf Hairetsu.iDecimal = 6 Then
                    sTaN = Format(dSqur1, "#,##0.000000").ToString
                End If

                dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.CntnsPst(iCnt, 2).ptX / Hairetsu.iScale + dHPtnX
                dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.CntnsPst(iCnt, 2).ptY / Hairetsu.iScale
                Hairetsu.stTriOutput(iCnt).Squar = sTaN

                iRowNum = UBound(Hairetsu.sArrayJ)
                Hairetsu.sArrayJ(iRowNum) = "ch " & dStPntX & " " & dStPntY & " " & 1 & " " & 0 & " " & Chr(34) & sTaN
                ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)
            Next

            ' The total row label goes at BtmSum1Pst(0), and the total itself at BtmSum1Pst(1).
            sTaN = "合計"

            dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.BtmSum1Pst(0).ptX / Hairetsu.iScale + dHPtnX
            dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.BtmSum1Pst(0).ptY / Hairetsu.iScale
            iRowNum = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iRowNum) = "ch " & dStPntX & " " & dStPntY & " " & 1 & " " & 0 & " " & Chr(34) & sTaN
            ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)
            dSqur1 = dSqurSum
            ' Cross-check: the summed table area is compared with TtlSqr divided by 1,000,000,
            ' which matches the lengths' division by 1000. A difference of 10 or more shows a
            ' message saying the result needs checking and asking for a retry with a different
            ' number of digits. The table is written either way.
            If Math.Abs(Hairetsu.TtlSqr / 1000000 - dSqur1) < 10 Then
            Else
                MessageBox.Show("求積結果の確認が必要です。" & vbCrLf & "桁数を変えて再度試行して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

            If Hairetsu.iDecimal = 0 Then
                sTaN = Format(dSqur1, "#,##0").ToString
            ElseIf Hairetsu.iDecimal = 1 Then
                sTaN = Format(dSqur1, "#,##0.0").ToString
            ElseIf Hairetsu.iDecimal = 2 Then
                sTaN = Format(dSqur1, "#,##0.00").ToString
            ElseIf Hairetsu.iDecimal = 3 Then
                sTaN = Format(dSqur1, "#,##0.000").ToString
            ElseIf Hairetsu.iDecimal = 4 Then
                sTaN = Format(dSqur1, "#,##0.0000").ToString
            ElseIf Hairetsu.iDecimal = 5 Then
                sTaN = Format(dSqur1, "#,##0.00000").ToString
            ElseIf Hairetsu.iDecimal = 6 Then
                sTaN = Format(dSqur1, "#,##0.000000").ToString
            End If


            ' The formatted total is kept in Hairetsu.SqrSumOutPut as well as being written as a
            ' record.
            Hairetsu.SqrSumOutPut = sTaN
            dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.BtmSum1Pst(1).ptX / Hairetsu.iScale + dHPtnX
            dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.BtmSum1Pst(1).ptY / Hairetsu.iScale
            iRowNum = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iRowNum) = "ch " & dStPntX & " " & dStPntY & " " & 1 & " " & 0 & " " & Chr(34) & sTaN
            ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)

        Else
            ' Five-column layout. Grid lines, title handling aside, and the number column follow
            ' the same rules as the three-column table; base and height get separate cells, and
            ' there is no title text.
            dHPtnX = 0

            For iCnt = 0 To UBound(Hairetsu.stTable.Rows)
                dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.Rows(iCnt).StPoint.ptX / Hairetsu.iScale + dHPtnX
                dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.Rows(iCnt).StPoint.ptY / Hairetsu.iScale
                dEnPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.Rows(iCnt).EnPoint.ptX / Hairetsu.iScale + dHPtnX
                dEnPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.Rows(iCnt).EnPoint.ptY / Hairetsu.iScale

                iRowNum = UBound(Hairetsu.sArrayJ)
                Hairetsu.sArrayJ(iRowNum) = dStPntX & " " & dStPntY & " " & dEnPntX & " " & dEnPntY
                ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)
            Next

            For iCnt = 0 To UBound(Hairetsu.stTable.Columns)
                dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.Columns(iCnt).StPoint.ptX / Hairetsu.iScale + dHPtnX
                dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.Columns(iCnt).StPoint.ptY / Hairetsu.iScale
                dEnPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.Columns(iCnt).EnPoint.ptX / Hairetsu.iScale + dHPtnX
                dEnPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.Columns(iCnt).EnPoint.ptY / Hairetsu.iScale

                iRowNum = UBound(Hairetsu.sArrayJ)
                Hairetsu.sArrayJ(iRowNum) = dStPntX & " " & dStPntY & " " & dEnPntX & " " & dEnPntY
                ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)
            Next

            sTaN = "番号"
            dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.TopMdsPst(0).ptX / Hairetsu.iScale + dHPtnX
            dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.TopMdsPst(0).ptY / Hairetsu.iScale
            iRowNum = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iRowNum) = "ch " & dStPntX & " " & dStPntY & " " & 1 & " " & 0 & " " & Chr(34) & sTaN
            ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)

            ' The headings sit at TopMdsPst 1 to 4: base (m), height (m), double area (㎡) and area
            ' (㎡).
            sTaN = "底辺(m)"
            dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.TopMdsPst(1).ptX / Hairetsu.iScale + dHPtnX
            dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.TopMdsPst(1).ptY / Hairetsu.iScale
            iRowNum = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iRowNum) = "ch " & dStPntX & " " & dStPntY & " " & 1 & " " & 0 & " " & Chr(34) & sTaN
            ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)

            sTaN = "高さ(m)"
            dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.TopMdsPst(2).ptX / Hairetsu.iScale + dHPtnX
            dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.TopMdsPst(2).ptY / Hairetsu.iScale
            iRowNum = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iRowNum) = "ch " & dStPntX & " " & dStPntY & " " & 1 & " " & 0 & " " & Chr(34) & sTaN
            ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)

            sTaN = "倍面積(㎡)"
            dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.TopMdsPst(3).ptX / Hairetsu.iScale + dHPtnX
            dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.TopMdsPst(3).ptY / Hairetsu.iScale
            iRowNum = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iRowNum) = "ch " & dStPntX & " " & dStPntY & " " & 1 & " " & 0 & " " & Chr(34) & sTaN
            ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)

            sTaN = "面積(㎡)"
            dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.TopMdsPst(4).ptX / Hairetsu.iScale + dHPtnX
            dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.TopMdsPst(4).ptY / Hairetsu.iScale
            iRowNum = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iRowNum) = "ch " & dStPntX & " " & dStPntY & " " & 1 & " " & 0 & " " & Chr(34) & sTaN
            ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)

            ' Row loop for the five-column table. Columns 0 to 4 of CntnsPst are used, so each row
            ' needs five positions.
            For iCnt = 0 To UBound(Hairetsu.stTriAngle)
                sTaN = (iCnt + 1).ToString
                If iCnt + 1 < 10 Then
                    dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.CntnsPst(iCnt, 0).ptX / Hairetsu.iScale + dHPtnX
                Else
                    dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.CntnsPst(iCnt, 0).ptX / Hairetsu.iScale + dHPtnX - (sTaN.Length * Hairetsu.siTxtTypeW / Hairetsu.iScale / 8)
                End If
                dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.CntnsPst(iCnt, 0).ptY / Hairetsu.iScale

                iRowNum = UBound(Hairetsu.sArrayJ)
                Hairetsu.sArrayJ(iRowNum) = "ch " & dStPntX & " " & dStPntY & " " & 1 & " " & 0 & " " & Chr(34) & sTaN
                ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)

                iRowNum = UBound(Hairetsu.sArrayJ)
                Hairetsu.sArrayJ(iRowNum) = "ci " & dStPntX + (sTaN.Length * Hairetsu.siTxtTypeW / Hairetsu.iScale / 4) & " " & dStPntY + Hairetsu.siTxtTypeH / Hairetsu.iScale / 2 * 1.07 & " " & Hairetsu.siTxtTypeH / Hairetsu.iScale * 1.2 / 2
                ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)

                ' The base in metres, rounded to iDecimal places with separators, goes in column
                ' 1. The height follows in column 2 under the same rule.
                dSqur1 = Hairetsu.stTriAngle(iCnt).BaseLng / 1000
                If Hairetsu.iDecimal = 0 Then
                    sCalcul = Format(dSqur1, "#,##0").ToString
                ElseIf Hairetsu.iDecimal = 1 Then
                    sCalcul = Format(dSqur1, "#,##0.0").ToString
                ElseIf Hairetsu.iDecimal = 2 Then
                    sCalcul = Format(dSqur1, "#,##0.00").ToString
                ElseIf Hairetsu.iDecimal = 3 Then
                    sCalcul = Format(dSqur1, "#,##0.000").ToString
                ElseIf Hairetsu.iDecimal = 4 Then
                    sCalcul = Format(dSqur1, "#,##0.0000").ToString
                ElseIf Hairetsu.iDecimal = 5 Then
                    sCalcul = Format(dSqur1, "#,##0.00000").ToString
                ElseIf Hairetsu.iDecimal = 6 Then
                    sCalcul = Format(dSqur1, "#,##0.000000").ToString
                Else
                    sCalcul = Format(dSqur1, "#,##0").ToString
                End If

                dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.CntnsPst(iCnt, 1).ptX / Hairetsu.iScale + dHPtnX
                dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.CntnsPst(iCnt, 1).ptY / Hairetsu.iScale

                iRowNum = UBound(Hairetsu.sArrayJ)
                Hairetsu.sArrayJ(iRowNum) = "ch " & dStPntX & " " & dStPntY & " " & 1 & " " & 0 & " " & Chr(34) & sCalcul
                ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)

                dSqur1 = Hairetsu.stTriAngle(iCnt).height / 1000
                If Hairetsu.iDecimal = 0 Then
                    sSqur = Format(dSqur1, "#,##0").ToString
                ElseIf Hairetsu.iDecimal = 1 Then
                    sSqur = Format(dSqur1, "#,##0.0").ToString
                ElseIf Hairetsu.iDecimal = 2 Then
                    sSqur = Format(dSqur1, "#,##0.00").ToString
                ElseIf Hairetsu.iDecimal = 3 Then
                    sSqur = Format(dSqur1, "#,##0.000").ToString
                ElseIf Hairetsu.iDecimal = 4 Then
                    sSqur = Format(dSqur1, "#,##0.0000").ToString
                ElseIf Hairetsu.iDecimal = 5 Then
                    sSqur = Format(dSqur1, "#,##0.00000").ToString
                ElseIf Hairetsu.iDecimal = 6 Then
                    sSqur = Format(dSqur1, "#,##0.000000").ToString
                Else
                    sSqur = Format(dSqur1, "#,##0").ToString
                End If


                dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.CntnsPst(iCnt, 2).ptX / Hairetsu.iScale + dHPtnX
                dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.CntnsPst(iCnt, 2).ptY / Hairetsu.iScale

                iRowNum = UBound(Hairetsu.sArrayJ)
                Hairetsu.sArrayJ(iRowNum) = "ch " & dStPntX & " " & dStPntY & " " & 1 & " " & 0 & " " & Chr(34) & sSqur
                ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)

                ' The double area is the product of the two rounded strings. dSqur2 halves it only
                ' after it has been rounded to iDecimal places, so the area column is half the
                ' shown double area, rounded again. With iDecimal 1, 10.0 and 3.3 give a double
                ' area of 33.0 and an area of 16.5.
                dSqur1 = CDbl(sCalcul) * CDbl(sSqur)
                If Hairetsu.iDecimal = 0 Then
                    sTaN = Format(dSqur1, "###0").ToString
                ElseIf Hairetsu.iDecimal = 1 Then
                    sTaN = Format(dSqur1, "###0.0").ToString
                ElseIf Hairetsu.iDecimal = 2 Then
                    sTaN = Format(dSqur1, "###0.00").ToString
                ElseIf Hairetsu.iDecimal = 3 Then
                    sTaN = Format(dSqur1, "###0.000").ToString
                ElseIf Hairetsu.iDecimal = 4 Then
                    sTaN = Format(dSqur1, "###0.0000").ToString
                ElseIf Hairetsu.iDecimal = 5 Then
                    sTaN = Format(dSqur1, "###0.00000").ToString
                ElseIf Hairetsu.iDecimal = 6 Then
                    sTaN = Format(dSqur1, "###0.000000").ToString
                End If

                dSqur2 = Val(sTaN) / 2

                ' The double-area cell is formatted from the unrounded product with separators. At
                ' the same number of places, it shows the same digits as the rounded string used
                ' for dSqur2.
                If Hairetsu.iDecimal = 0 Then
                    sTaN = Format(dSqur1, "#,##0").ToString
                ElseIf Hairetsu.iDecimal = 1 Then
                    sTaN = Format(dSqur1, "#,##0.0").ToString
                ElseIf Hairetsu.iDecimal = 2 Then
                    sTaN = Format(dSqur1, "#,##0.00").ToString
                ElseIf Hairetsu.iDecimal = 3 Then
                    sTaN = Format(dSqur1, "#,##0.000").ToString
                ElseIf Hairetsu.iDecimal = 4 Then
                    sTaN = Format(dSqur1, "#,##0.0000").ToString
                ElseIf Hairetsu.iDecimal = 5 Then
                    sTaN = Format(dSqur1, "#,##0.00000").ToString
                ElseIf Hairetsu.iDecimal = 6 Then
                    sTaN = Format(dSqur1, "#,##0.000000").ToString
                End If

                dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.CntnsPst(iCnt, 3).ptX / Hairetsu.iScale + dHPtnX
                dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.CntnsPst(iCnt, 3).ptY / Hairetsu.iScale
                ' In this layout, stTriOutput(iCnt).Calcul receives the double area rather than a
                ' formula string.
                Hairetsu.stTriOutput(iCnt).Calcul = sTaN

                iRowNum = UBound(Hairetsu.sArrayJ)
                Hairetsu.sArrayJ(iRowNum) = "ch " & dStPntX & " " & dStPntY & " " & 1 & " " & 0 & " " & Chr(34) & sTaN
                ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)

                ' The halved value is rounded to iDecimal places once more before it is summed.
                If Hairetsu.iDecimal = 0 Then
                    sTaN = Format(dSqur2, "###0").ToString
                ElseIf Hairetsu.iDecimal = 1 Then
                    sTaN = Format(dSqur2, "###0.0").ToString
                ElseIf Hairetsu.iDecimal = 2 Then
                    sTaN = Format(dSqur2, "###0.00").ToString
                ElseIf Hairetsu.iDecimal = 3 Then
                    sTaN = Format(dSqur2, "###0.000").ToString
                ElseIf Hairetsu.iDecimal = 4 Then
                    sTaN = Format(dSqur2, "###0.0000").ToString
                ElseIf Hairetsu.iDecimal = 5 Then
                    sTaN = Format(dSqur2, "###0.00000").ToString
                ElseIf Hairetsu.iDecimal = 6 Then
                    sTaN = Format(dSqur2, "###0.000000").ToString
                End If
                ' As in the three-column table, the running total adds each row's area after
                ' rounding, read back by Val from the separator-free string.
                dSqurSum = dSqurSum + Val(sTaN)
                dSqur1 = Val(sTaN)
                If Hairetsu.iDecimal = 0 Then
                    sTaN = Format(dSqur1, "#,##0").ToString
                ElseIf Hairetsu.iDecimal = 1 Then
                    sTaN = Format(dSqur1, "#,##0.0").ToString
                ElseIf Hairetsu.iDecimal = 2 Then
                    sTaN = Format(dSqur1, "#,##0.00").ToString
                ElseIf Hairetsu.iDecimal = 3 Then
                    sTaN = Format(dSqur1, "#,##0.000").ToString
                ElseIf Hairetsu.iDecimal = 4 Then
                    sTaN = Format(dSqur1, "#,##0.0000").ToString
                ElseIf Hairetsu.iDecimal = 5 Then
                    sTaN = Format(dSqur1, "#,##0.00000").ToString
                ElseIf Hairetsu.iDecimal = 6 Then
                    sTaN = Format(dSqur1, "#,##0.000000").ToString
                End If

                dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.CntnsPst(iCnt, 4).ptX / Hairetsu.iScale + dHPtnX
                dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.CntnsPst(iCnt, 4).ptY / Hairetsu.iScale
                Hairetsu.stTriOutput(iCnt).Squar = sTaN

                iRowNum = UBound(Hairetsu.sArrayJ)
                Hairetsu.sArrayJ(iRowNum) = "ch " & dStPntX & " " & dStPntY & " " & 1 & " " & 0 & " " & Chr(34) & sTaN
                ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)

            Next

            ' Same total row as the three-column table, with the square-metre unit added to its
            ' label.
            sTaN = "合計(㎡)"

            dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.BtmSum1Pst(0).ptX / Hairetsu.iScale + dHPtnX
            dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.BtmSum1Pst(0).ptY / Hairetsu.iScale
            iRowNum = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iRowNum) = "ch " & dStPntX & " " & dStPntY & " " & 1 & " " & 0 & " " & Chr(34) & sTaN
            ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)

            dSqur1 = dSqurSum
            ' The same 10 square-metre tolerance check against TtlSqr applies to this layout.
            If Math.Abs(Hairetsu.TtlSqr / 1000000 - dSqur1) < 10 Then
            Else
                MessageBox.Show("求積結果の確認が必要です。" & vbCrLf & "桁数を変えて再度試行して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

            If Hairetsu.iDecimal = 0 Then
                sTaN = Format(dSqur1, "#,##0").ToString
            ElseIf Hairetsu.iDecimal = 1 Then
                sTaN = Format(dSqur1, "#,##0.0").ToString
            ElseIf Hairetsu.iDecimal = 2 Then
                sTaN = Format(dSqur1, "#,##0.00").ToString
            ElseIf Hairetsu.iDecimal = 3 Then
                sTaN = Format(dSqur1, "#,##0.000").ToString
            ElseIf Hairetsu.iDecimal = 4 Then
                sTaN = Format(dSqur1, "#,##0.0000").ToString
            ElseIf Hairetsu.iDecimal = 5 Then
                sTaN = Format(dSqur1, "#,##0.00000").ToString
            ElseIf Hairetsu.iDecimal = 6 Then
                sTaN = Format(dSqur1, "#,##0.000000").ToString
            End If
            ' SqrSumOutPut receives the total at iDecimal places; the site-area string below goes
            ' to SqrSumOutPut2.
            Hairetsu.SqrSumOutPut = sTaN
            dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.BtmSum1Pst(1).ptX / Hairetsu.iScale + dHPtnX
            dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.BtmSum1Pst(1).ptY / Hairetsu.iScale
            iRowNum = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iRowNum) = "ch " & dStPntX & " " & dStPntY & " " & 1 & " " & 0 & " " & Chr(34) & sTaN
            ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)
            ' Site-area row. The same total is shown with half the decimals, rounded up: iDecimal
            ' 0 to 6 give 0, 1, 1, 2, 2, 3 and 3 places, followed by the square-metre sign. A
            ' total of 1234.5678 with iDecimal 4 shows as 1,234.57㎡.
            sTaN = "敷地面積"
            dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.BtmSum2Pst(0).ptX / Hairetsu.iScale + dHPtnX
            dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.BtmSum2Pst(0).ptY / Hairetsu.iScale
            iRowNum = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iRowNum) = "ch " & dStPntX & " " & dStPntY & " " & 1 & " " & 0 & " " & Chr(34) & sTaN
            ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)
            If Hairetsu.iDecimal = 0 Then
                sTaN = Format(dSqur1, "#,##0").ToString & "㎡"
            ElseIf Hairetsu.iDecimal = 1 Then
                sTaN = Format(dSqur1, "#,##0.0").ToString & "㎡"
            ElseIf Hairetsu.iDecimal = 2 Then
                sTaN = Format(dSqur1, "#,##0.0").ToString & "㎡"
            ElseIf Hairetsu.iDecimal = 3 Then
                sTaN = Format(dSqur1, "#,##0.00").ToString & "㎡"
            ElseIf Hairetsu.iDecimal = 4 Then
                sTaN = Format(dSqur1, "#,##0.00").ToString & "㎡"
            ElseIf Hairetsu.iDecimal = 5 Then
                sTaN = Format(dSqur1, "#,##0.000").ToString & "㎡"
            ElseIf Hairetsu.iDecimal = 6 Then
                sTaN = Format(dSqur1, "#,##0.000").ToString & "㎡"
            End If
            Hairetsu.SqrSumOutPut2 = sTaN
            dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.BtmSum2Pst(1).ptX / Hairetsu.iScale + dHPtnX
            dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.BtmSum2Pst(1).ptY / Hairetsu.iScale
            iRowNum = UBound(Hairetsu.sArrayJ)
            Hairetsu.sArrayJ(iRowNum) = "ch " & dStPntX & " " & dStPntY & " " & 1 & " " & 0 & " " & Chr(34) & sTaN
            ReDim Preserve Hairetsu.sArrayJ(iRowNum + 1)

        End If

        iRowNum = UBound(Hairetsu.sArrayJ)
        ' The closing # fills the empty slot left by the last append. The written file therefore
        ' ends with the marker that the next TextOut truncates at.
        Hairetsu.sArrayJ(iRowNum) = "#"
        ' WriteAllLines replaces the whole file TextIn read, using the same default encoding.
        System.IO.File.WriteAllLines(Hairetsu.sFilePathJ, Hairetsu.sArrayJ, System.Text.Encoding.Default)

    End Sub
    ''' <summary>
    ''' Draws the triangles, their labels and numbered circles, and the summary table into the model
    ''' space of the running AutoCAD document. Layout follows TextOut, except that edge labels are
    ''' rounded whole numbers, text uses height sTextH and the top-to-axis lines use the HIDDEN
    ''' linetype. It asks the user for the table origin first and stores it in returnPnt.
    ''' </summary>
    Public Sub AcadOut()

        Dim dSqur1 As Double
        Dim AcadApp As AutoCAD.AcadApplication
        Dim dblCenter(2) As Double
        Dim InsPnt(2) As Double
        Dim dblStPoint(2) As Double
        Dim dblEndPoint(2) As Double

        Dim dStPntX As Double
        Dim dStPntY As Double
        Dim dEnPntX As Double
        Dim dEnPntY As Double
        Dim dSqur2 As Double

        Dim sNum As String
        Dim dPolyLng As Double
        Dim dPolyHght As Double
        Dim sCalcul As String
        Dim sSqur As String
        Dim dAmtX As Double
        Dim dAmtY As Double

        Dim dBsPaX As Double
        Dim dBsPaY As Double
        Dim sTaN As String
        Dim dTaN As Double
        Dim dCtrX As Double
        Dim dCtrY As Double
        Dim dHPtnX As Double

        Dim dTCPointX As Double
        Dim dTCPointY As Double

        Dim iCnt As Integer

        Dim dSqurSum As Double


        Dim AOldLineType As Object

        ' GetObject with an empty path attaches to an AutoCAD instance that is already running. No
        ' error handler is active yet, so a failure here propagates to the caller.
        AcadApp = GetObject(, "AutoCAD.Application")
        AcadApp.Visible = True
        With AcadApp
            ' The current linetype is saved so it can be restored after each switch to HIDDEN.
            AOldLineType = .ActiveDocument.ActiveLinetype
            ' Setting HIDDEN fails if the document lacks that linetype. The error is trapped, the
            ' definition is loaded from acad.lin, and the linetype is set again. Its lasting
            ' effect is that HIDDEN exists, so the Item("HIDDEN") call in the triangle loop can
            ' find it.
            On Error Resume Next
            .ActiveDocument.ActiveLinetype = _
            .ActiveDocument.Linetypes.Item("HIDDEN")
            If Err.Number <> 0 Then
                .ActiveDocument.Linetypes.Load("HIDDEN", _
                "acad.lin")
                .ActiveDocument.ActiveLinetype = _
                .ActiveDocument.Linetypes.Item("HIDDEN")
                Err.Clear()
            End If
            On Error GoTo 0

            ' The saved linetype is restored at once, so the edges drawn next use whatever was
            ' active before.
            .ActiveDocument.ActiveLinetype = AOldLineType

            Dim MyForm6 As New Form6
            MyForm6.Show()
            ' GetPoint waits for a click and returns the point as a three-element array. Form6
            ' stays open only during that wait, and a cancelled pick is raised to the caller once
            ' Form6 is closed. TextOut also places its table at returnPnt.
            On Error Resume Next
            Hairetsu.returnPnt = .ActiveDocument.Utility.GetPoint(, "配置点を指定: ")
            Dim PickErr As Exception = Err.GetException()
            On Error GoTo 0

            MyForm6.Close()
            ' On Error GoTo L0 is set only after this point. A rethrown pick error therefore
            ' leaves the method before anything is drawn, without the L0 message.
            If PickErr IsNot Nothing Then Throw PickErr
        End With
        ' From here, any run-time error jumps to L0. Drawing stops at that point, and entities
        ' already added stay in the document.
        On Error GoTo L0
        ' For each triangle: three edges, a base label, a hidden top-to-axis line, a height label,
        ' and the number with its circle.
        For iCnt = 0 To UBound(Hairetsu.stTriAngle)

            dStPntX = Hairetsu.stTriAngle(iCnt).TopPnt.ptX
            dStPntY = Hairetsu.stTriAngle(iCnt).TopPnt.ptY
            dEnPntX = Hairetsu.stTriAngle(iCnt).BasePntA.ptX
            dEnPntY = Hairetsu.stTriAngle(iCnt).BasePntA.ptY
            dblStPoint(0) = dStPntX
            dblStPoint(1) = dStPntY
            dblStPoint(2) = 0
            dblEndPoint(0) = dEnPntX
            dblEndPoint(1) = dEnPntY
            dblEndPoint(2) = 0
            With AcadApp.ActiveDocument.ModelSpace
                ' AddLine takes three-element start and end arrays. Every Z written in this method
                ' is 0, so all entities lie in the XY plane.
                .AddLine(dblStPoint, dblEndPoint)
            End With

            dStPntX = Hairetsu.stTriAngle(iCnt).TopPnt.ptX
            dStPntY = Hairetsu.stTriAngle(iCnt).TopPnt.ptY
            dEnPntX = Hairetsu.stTriAngle(iCnt).BasePntB.ptX
            dEnPntY = Hairetsu.stTriAngle(iCnt).BasePntB.ptY
            dblStPoint(0) = dStPntX
            dblStPoint(1) = dStPntY
            dblStPoint(2) = 0
            dblEndPoint(0) = dEnPntX
            dblEndPoint(1) = dEnPntY
            dblEndPoint(2) = 0
            With AcadApp.ActiveDocument.ModelSpace
                .AddLine(dblStPoint, dblEndPoint)
            End With

            dStPntX = Hairetsu.stTriAngle(iCnt).BasePntA.ptX
            dStPntY = Hairetsu.stTriAngle(iCnt).BasePntA.ptY
            dEnPntX = Hairetsu.stTriAngle(iCnt).BasePntB.ptX
            dEnPntY = Hairetsu.stTriAngle(iCnt).BasePntB.ptY
            dblStPoint(0) = dStPntX
            dblStPoint(1) = dStPntY
            dblStPoint(2) = 0
            dblEndPoint(0) = dEnPntX
            dblEndPoint(1) = dEnPntY
            dblEndPoint(2) = 0
            With AcadApp.ActiveDocument.ModelSpace
                .AddLine(dblStPoint, dblEndPoint)
            End With

            ' Edge labels here are always the length rounded to a whole number, whatever bMunit
            ' and iDecimal are. TextOut instead switches to metres with decimals.
            dPolyLng = Hairetsu.stTriAngle(iCnt).BaseLng
            dPolyLng = Math.Round(dPolyLng, 0)
            dBsPaX = dEnPntX - dStPntX
            dBsPaY = dEnPntY - dStPntY
            dCtrX = (dStPntX + dEnPntX) / 2
            dCtrY = (dStPntY + dEnPntY) / 2
            ' Unlike TextOut, the vectors come from the start point to the midpoint. dTCPoint is
            ' the NormalVectorLC result for that vector, and it moves the label sideways by 0.2
            ' times sTextH.
            dAmtX = Hairetsu.MyCal.AxisToUnitC(dStPntX, dStPntY, dCtrX, dCtrY).amtX
            dAmtY = Hairetsu.MyCal.AxisToUnitC(dStPntX, dStPntY, dCtrX, dCtrY).amtY
            dTCPointX = Hairetsu.MyCal.NormalVectorLC(Hairetsu.MyCal.AxisToUnitC(dStPntX, dStPntY, dCtrX, dCtrY)).amtX
            dTCPointY = Hairetsu.MyCal.NormalVectorLC(Hairetsu.MyCal.AxisToUnitC(dStPntX, dStPntY, dCtrX, dCtrY)).amtY

            ' The reversal rules are the same as in TextOut. In every branch, the sideways term
            ' takes the opposite sign to the along-segment term.
            If dBsPaX <= 0 And dBsPaY < 0 Then
                dBsPaX = dBsPaX * -1
                dBsPaY = dBsPaY * -1
                dCtrX = dCtrX + dAmtX * (Len(dPolyLng.ToString) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 - dTCPointX * Hairetsu.sTextH * 0.2
                dCtrY = dCtrY + dAmtY * (Len(dPolyLng.ToString) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 - dTCPointY * Hairetsu.sTextH * 0.2
            ElseIf dBsPaX > 0 And dBsPaY < 0 Then
                If Math.Abs(dBsPaY / dBsPaX) > 1 Then
                    dBsPaX = dBsPaX * -1
                    dBsPaY = dBsPaY * -1
                    dCtrX = dCtrX + dAmtX * (Len(dPolyLng.ToString) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 - dTCPointX * Hairetsu.sTextH * 0.2
                    dCtrY = dCtrY + dAmtY * (Len(dPolyLng.ToString) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 - dTCPointY * Hairetsu.sTextH * 0.2
                Else
                    dCtrX = dCtrX + dAmtX * (Len(dPolyLng.ToString) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 * (-1) + dTCPointX * Hairetsu.sTextH * 0.2
                    dCtrY = dCtrY + dAmtY * (Len(dPolyLng.ToString) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 * (-1) + dTCPointY * Hairetsu.sTextH * 0.2
                End If
            ElseIf dBsPaX < 0 And dBsPaY >= 0 Then
                If Math.Abs(dBsPaY / dBsPaX) < 1 Then
                    dBsPaX = dBsPaX * -1
                    dBsPaY = dBsPaY * -1
                    dCtrX = dCtrX + dAmtX * (Len(dPolyLng.ToString) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 - dTCPointX * Hairetsu.sTextH * 0.2
                    dCtrY = dCtrY + dAmtY * (Len(dPolyLng.ToString) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 - dTCPointY * Hairetsu.sTextH * 0.2
                Else
                    dCtrX = dCtrX + dAmtX * (Len(dPolyLng.ToString) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 * (-1) + dTCPointX * Hairetsu.sTextH * 0.2
                    dCtrY = dCtrY + dAmtY * (Len(dPolyLng.ToString) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 * (-1) + dTCPointY * Hairetsu.sTextH * 0.2
                End If
            Else
                dCtrX = dCtrX + dAmtX * (Len(dPolyLng.ToString) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 * (-1) + dTCPointX * Hairetsu.sTextH * 0.2
                dCtrY = dCtrY + dAmtY * (Len(dPolyLng.ToString) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 * (-1) + dTCPointY * Hairetsu.sTextH * 0.2
            End If


            ' Rotation in radians from the final direction. Axis-aligned cases are set directly;
            ' otherwise Atan of the slope is used, plus π when X is negative, which gives the
            ' full-circle angle. (-3,4) is not reversed and gives Atan(-4/3) + π, about 2.214 rad
            ' or 126.9 degrees. A zero-length segment gets 0.
            If dBsPaX = 0 And dBsPaY = 0 Then
                dTaN = 0
            ElseIf dBsPaX = 0 And dBsPaY > 0 Then
                dTaN = Math.PI / 2
            ElseIf dBsPaX = 0 And dBsPaY < 0 Then
                dTaN = Math.PI / 2 * (-1)
            ElseIf dBsPaY = 0 And dBsPaX > 0 Then
                dTaN = 0
            ElseIf dBsPaY = 0 And dBsPaX < 0 Then
                dTaN = Math.PI
            Else
                dTaN = Math.Atan(dBsPaY / dBsPaX)
                If dBsPaY < 0 And dBsPaX > 0 Then
                    dTaN = Math.Atan(dBsPaY / dBsPaX)
                ElseIf dBsPaY < 0 And dBsPaX < 0 Then
                    dTaN = Math.Atan(dBsPaY / dBsPaX) + Math.PI
                ElseIf dBsPaY > 0 And dBsPaX > 0 Then
                    dTaN = Math.Atan(dBsPaY / dBsPaX)
                ElseIf dBsPaY > 0 And dBsPaX < 0 Then
                    dTaN = Math.Atan(dBsPaY / dBsPaX) + Math.PI
                Else
                    dTaN = Math.Atan(dBsPaY / dBsPaX) + Math.PI
                End If
            End If
            dblCenter(0) = dCtrX
            dblCenter(1) = dCtrY
            With AcadApp.ActiveDocument.ModelSpace
                ' AddText places the string at dblCenter with height sTextH, and Rotate turns the
                ' new text about that same point by dTaN.
                .AddText(
                    dPolyLng.ToString, _
                    dblCenter, Hairetsu.sTextH).Rotate(dblCenter, dTaN)
            End With


            ' The second segment runs from TopPnt to Axis, and it is the only one drawn with
            ' HIDDEN.
            dStPntX = Hairetsu.stTriAngle(iCnt).TopPnt.ptX
            dStPntY = Hairetsu.stTriAngle(iCnt).TopPnt.ptY
            dEnPntX = Hairetsu.stTriAngle(iCnt).Axis.ptX
            dEnPntY = Hairetsu.stTriAngle(iCnt).Axis.ptY


            With AcadApp
                ' HIDDEN is active only while the axis line is added. The saved linetype is
                ' restored straight after, so labels and circles keep the original one.
                .ActiveDocument.ActiveLinetype = .ActiveDocument.Linetypes.Item("HIDDEN")
            End With

            dblStPoint(0) = dStPntX
            dblStPoint(1) = dStPntY
            dblStPoint(2) = 0
            dblEndPoint(0) = dEnPntX
            dblEndPoint(1) = dEnPntY
            dblEndPoint(2) = 0
            With AcadApp.ActiveDocument.ModelSpace
                .AddLine(dblStPoint, dblEndPoint)
            End With

            With AcadApp
                .ActiveDocument.ActiveLinetype = AOldLineType
            End With

            ' The height label uses the same whole-number rounding, offsets and angle rules as the
            ' base label, laid out along the Top-to-Axis segment.
            dPolyHght = Hairetsu.stTriAngle(iCnt).height
            dPolyHght = Math.Round(dPolyHght, 0)
            dBsPaX = dEnPntX - dStPntX
            dBsPaY = dEnPntY - dStPntY
            dCtrX = (dStPntX + dEnPntX) / 2
            dCtrY = (dStPntY + dEnPntY) / 2
            dAmtX = Hairetsu.MyCal.AxisToUnitC(dStPntX, dStPntY, dCtrX, dCtrY).amtX
            dAmtY = Hairetsu.MyCal.AxisToUnitC(dStPntX, dStPntY, dCtrX, dCtrY).amtY
            dTCPointX = Hairetsu.MyCal.NormalVectorLC(Hairetsu.MyCal.AxisToUnitC(dStPntX, dStPntY, dCtrX, dCtrY)).amtX
            dTCPointY = Hairetsu.MyCal.NormalVectorLC(Hairetsu.MyCal.AxisToUnitC(dStPntX, dStPntY, dCtrX, dCtrY)).amtY

            ' These are the same branches as the base label. Reversal keeps the text angle within
            ' -45 to 135 degrees, and the sideways term again takes the opposite sign to the
            ' along-segment term.
            If dBsPaX <= 0 And dBsPaY < 0 Then
                dBsPaX = dBsPaX * -1
                dBsPaY = dBsPaY * -1
                dCtrX = dCtrX + dAmtX * (Len(dPolyHght.ToString) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 - dTCPointX * Hairetsu.sTextH * 0.2
                dCtrY = dCtrY + dAmtY * (Len(dPolyHght.ToString) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 - dTCPointY * Hairetsu.sTextH * 0.2
            ElseIf dBsPaX > 0 And dBsPaY < 0 Then
                If Math.Abs(dBsPaY / dBsPaX) > 1 Then
                    dBsPaX = dBsPaX * -1
                    dBsPaY = dBsPaY * -1
                    dCtrX = dCtrX + dAmtX * (Len(dPolyHght.ToString) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 - dTCPointX * Hairetsu.sTextH * 0.2
                    dCtrY = dCtrY + dAmtY * (Len(dPolyHght.ToString) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 - dTCPointY * Hairetsu.sTextH * 0.2
                Else
                    dCtrX = dCtrX + dAmtX * (Len(dPolyHght.ToString) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 * (-1) + dTCPointX * Hairetsu.sTextH * 0.2
                    dCtrY = dCtrY + dAmtY * (Len(dPolyHght.ToString) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 * (-1) + dTCPointY * Hairetsu.sTextH * 0.2
                End If
            ElseIf dBsPaX < 0 And dBsPaY >= 0 Then
                If Math.Abs(dBsPaY / dBsPaX) < 1 Then
                    dBsPaX = dBsPaX * -1
                    dBsPaY = dBsPaY * -1
                    dCtrX = dCtrX + dAmtX * (Len(dPolyHght.ToString) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 - dTCPointX * Hairetsu.sTextH * 0.2
                    dCtrY = dCtrY + dAmtY * (Len(dPolyHght.ToString) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 - dTCPointY * Hairetsu.sTextH * 0.2
                Else
                    dCtrX = dCtrX + dAmtX * (Len(dPolyHght.ToString) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 * (-1) + dTCPointX * Hairetsu.sTextH * 0.2
                    dCtrY = dCtrY + dAmtY * (Len(dPolyHght.ToString) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 * (-1) + dTCPointY * Hairetsu.sTextH * 0.2
                End If
            Else
                dCtrX = dCtrX + dAmtX * (Len(dPolyHght.ToString) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 * (-1) + dTCPointX * Hairetsu.sTextH * 0.2
                dCtrY = dCtrY + dAmtY * (Len(dPolyHght.ToString) * Hairetsu.siTxtTypeW / Hairetsu.iScale) / 2 / 2 * (-1) + dTCPointY * Hairetsu.sTextH * 0.2
            End If


            ' The angle calculation matches the one for the base label, applied to the Top-to-Axis
            ' direction after any reversal.
            If dBsPaX = 0 And dBsPaY = 0 Then
                dTaN = 0
            ElseIf dBsPaX = 0 And dBsPaY > 0 Then
                dTaN = Math.PI / 2
            ElseIf dBsPaX = 0 And dBsPaY < 0 Then
                dTaN = Math.PI / 2 * (-1)
            ElseIf dBsPaY = 0 And dBsPaX > 0 Then
                dTaN = 0
            ElseIf dBsPaY = 0 And dBsPaX < 0 Then
                dTaN = Math.PI
            Else
                dTaN = Math.Atan(dBsPaY / dBsPaX)
                If dBsPaY < 0 And dBsPaX > 0 Then
                    dTaN = Math.Atan(dBsPaY / dBsPaX)
                ElseIf dBsPaY < 0 And dBsPaX < 0 Then
                    dTaN = Math.Atan(dBsPaY / dBsPaX) + Math.PI
                ElseIf dBsPaY > 0 And dBsPaX > 0 Then
                    dTaN = Math.Atan(dBsPaY / dBsPaX)
                ElseIf dBsPaY > 0 And dBsPaX < 0 Then
                    dTaN = Math.Atan(dBsPaY / dBsPaX) + Math.PI
                Else
                    dTaN = Math.Atan(dBsPaY / dBsPaX) + Math.PI
                End If
            End If
            dblCenter(0) = dCtrX
            dblCenter(1) = dCtrY
            With AcadApp.ActiveDocument.ModelSpace
                .AddText(
                    dPolyHght.ToString, _
                    dblCenter, Hairetsu.sTextH).Rotate(dblCenter, dTaN)
            End With

            'add the triangle number
            dStPntX = Hairetsu.stTriAngle(iCnt).Focus.ptX - (iCnt + 1).ToString.Length * Hairetsu.siTxtTypeW / Hairetsu.iScale / 4
            ' The number sits at the same offset from Focus as in TextOut. Rotating it by 0 leaves
            ' it horizontal.
            dStPntY = Hairetsu.stTriAngle(iCnt).Focus.ptY - Hairetsu.siTxtTypeH / Hairetsu.iScale / 2

            dTaN = 0
            dblCenter(0) = dStPntX
            dblCenter(1) = dStPntY

            With AcadApp.ActiveDocument.ModelSpace
                .AddText(
                    (iCnt + 1).ToString, _
                    dblCenter, Hairetsu.sTextH).Rotate(dblCenter, dTaN)
            End With

            ' Both offsets are added back without the 1.07 factor TextOut applies, so this circle
            ' centre lands exactly on Focus. The radius is 0.6 times the scaled height.
            InsPnt(0) = dStPntX + (iCnt + 1).ToString.Length * Hairetsu.siTxtTypeW / Hairetsu.iScale / 4
            InsPnt(1) = dStPntY + Hairetsu.siTxtTypeH / Hairetsu.iScale / 2
            InsPnt(2) = 0
            With AcadApp.ActiveDocument.ModelSpace
                .AddCircle(InsPnt, Hairetsu.siTxtTypeH / Hairetsu.iScale * 1.2 / 2)
            End With
        Next
        ' stTriOutput is recreated after the drawing loop and filled by the table loop, replacing
        ' anything an earlier TextOut left there.
        ReDim Hairetsu.stTriOutput(UBound(Hairetsu.stTriAngle))

        ' Table type 1 draws the three-column table; any other value draws the five-column one
        ' with a site-area row, matching TextOut.
        If Hairetsu.iHyouType = 1 Then
            'HyouNo Yoko
            dHPtnX = 0

            ' Table lines are placed at returnPnt, the point just picked, plus each stTable offset
            ' divided by iScale.
            For iCnt = 0 To UBound(Hairetsu.stTable.Rows)
                dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.Rows(iCnt).StPoint.ptX / Hairetsu.iScale + dHPtnX
                dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.Rows(iCnt).StPoint.ptY / Hairetsu.iScale
                dEnPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.Rows(iCnt).EnPoint.ptX / Hairetsu.iScale + dHPtnX
                dEnPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.Rows(iCnt).EnPoint.ptY / Hairetsu.iScale

                dblStPoint(0) = dStPntX
                dblStPoint(1) = dStPntY
                dblStPoint(2) = 0
                dblEndPoint(0) = dEnPntX
                dblEndPoint(1) = dEnPntY
                dblEndPoint(2) = 0
                With AcadApp.ActiveDocument.ModelSpace
                    .AddLine(dblStPoint, dblEndPoint)
                End With
            Next

            For iCnt = 0 To UBound(Hairetsu.stTable.Columns)
                dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.Columns(iCnt).StPoint.ptX / Hairetsu.iScale + dHPtnX
                dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.Columns(iCnt).StPoint.ptY / Hairetsu.iScale
                dEnPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.Columns(iCnt).EnPoint.ptX / Hairetsu.iScale + dHPtnX
                dEnPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.Columns(iCnt).EnPoint.ptY / Hairetsu.iScale

                dblStPoint(0) = dStPntX
                dblStPoint(1) = dStPntY
                dblStPoint(2) = 0
                dblEndPoint(0) = dEnPntX
                dblEndPoint(1) = dEnPntY
                dblEndPoint(2) = 0
                With AcadApp.ActiveDocument.ModelSpace
                    .AddLine(dblStPoint, dblEndPoint)
                End With
            Next

            ' The title text is drawn only when sHyouName is non-empty, horizontal at MidashPst.
            If Hairetsu.sHyouName <> "" Then

                sNum = Hairetsu.sHyouName
                dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.MidashPst.ptX / Hairetsu.iScale + dHPtnX
                dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.MidashPst.ptY / Hairetsu.iScale

                dTaN = 0
                dblCenter(0) = dStPntX
                dblCenter(1) = dStPntY

                With AcadApp.ActiveDocument.ModelSpace
                    .AddText(
                        sNum, _
                        dblCenter, Hairetsu.sTextH).Rotate(dblCenter, dTaN)
                End With
            End If


            ' Heading texts go at TopMdsPst 0 to 2 with the same wording as TextOut's three-column
            ' table.
            sTaN = "番号"
            dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.TopMdsPst(0).ptX / Hairetsu.iScale + dHPtnX
            dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.TopMdsPst(0).ptY / Hairetsu.iScale

            dTaN = 0
            dblCenter(0) = dStPntX
            dblCenter(1) = dStPntY

            With AcadApp.ActiveDocument.ModelSpace
                .AddText(
                    sTaN, _
                    dblCenter, Hairetsu.sTextH).Rotate(dblCenter, dTaN)
            End With

            sTaN = "計算式(m)"
            dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.TopMdsPst(1).ptX / Hairetsu.iScale + dHPtnX
            dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.TopMdsPst(1).ptY / Hairetsu.iScale

            dTaN = 0
            dblCenter(0) = dStPntX
            dblCenter(1) = dStPntY

            With AcadApp.ActiveDocument.ModelSpace
                .AddText(
                    sTaN, _
                    dblCenter, Hairetsu.sTextH).Rotate(dblCenter, dTaN)
            End With

            sTaN = "面積(㎡)"
            dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.TopMdsPst(2).ptX / Hairetsu.iScale + dHPtnX
            dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.TopMdsPst(2).ptY / Hairetsu.iScale

            dTaN = 0
            dblCenter(0) = dStPntX
            dblCenter(1) = dStPntY

            With AcadApp.ActiveDocument.ModelSpace
                .AddText(
                    sTaN, _
                    dblCenter, Hairetsu.sTextH).Rotate(dblCenter, dTaN)
            End With

            ' Row loop for the three-column table: number with circle, formula, then area.
            For iCnt = 0 To UBound(Hairetsu.stTriAngle)
                sTaN = (iCnt + 1).ToString
                ' Numbers of ten and over shift left by one eighth of their digit count times the
                ' scaled width. As in TextOut, this keeps the circle centre at one X for one- and
                ' two-digit numbers.
                If iCnt + 1 < 10 Then
                    dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.CntnsPst(iCnt, 0).ptX / Hairetsu.iScale + dHPtnX
                Else
                    dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.CntnsPst(iCnt, 0).ptX / Hairetsu.iScale + dHPtnX - (sTaN.Length * Hairetsu.siTxtTypeW / Hairetsu.iScale / 8)
                End If

                dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.CntnsPst(iCnt, 0).ptY / Hairetsu.iScale

                dTaN = 0
                dblCenter(0) = dStPntX
                dblCenter(1) = dStPntY

                With AcadApp.ActiveDocument.ModelSpace
                    .AddText(
                        sTaN, _
                        dblCenter, Hairetsu.sTextH).Rotate(dblCenter, dTaN)
                End With

                ' The circle centre is the text X plus the quarter-width offset and the text Y
                ' plus half the scaled height. There is no 1.07 lift here, unlike the ci records
                ' TextOut writes.
                InsPnt(0) = dStPntX + sTaN.Length * Hairetsu.siTxtTypeW / Hairetsu.iScale / 4
                InsPnt(1) = dStPntY + Hairetsu.siTxtTypeH / Hairetsu.iScale / 2
                InsPnt(2) = 0
                With AcadApp.ActiveDocument.ModelSpace
                    .AddCircle(InsPnt, Hairetsu.siTxtTypeH / Hairetsu.iScale * 1.2 / 2)
                End With


                ' Base and height are divided by 1000 and rounded to iDecimal places with
                ' separators. As in TextOut, the area is computed from these rounded strings.
                dSqur1 = Hairetsu.stTriAngle(iCnt).BaseLng / 1000
                If Hairetsu.iDecimal = 0 Then
                    sCalcul = Format(dSqur1, "#,##0").ToString
                ElseIf Hairetsu.iDecimal = 1 Then
                    sCalcul = Format(dSqur1, "#,##0.0").ToString
                ElseIf Hairetsu.iDecimal = 2 Then
                    sCalcul = Format(dSqur1, "#,##0.00").ToString
                ElseIf Hairetsu.iDecimal = 3 Then
                    sCalcul = Format(dSqur1, "#,##0.000").ToString
                ElseIf Hairetsu.iDecimal = 4 Then
                    sCalcul = Format(dSqur1, "#,##0.0000").ToString
                ElseIf Hairetsu.iDecimal = 5 Then
                    sCalcul = Format(dSqur1, "#,##0.00000").ToString
                ElseIf Hairetsu.iDecimal = 6 Then
                    sCalcul = Format(dSqur1, "#,##0.000000").ToString
                Else
                    sCalcul = Format(dSqur1, "#,##0").ToString
                End If
                dSqur1 = Hairetsu.stTriAngle(iCnt).height / 1000
                If Hairetsu.iDecimal = 0 Then
                    sSqur = Format(dSqur1, "#,##0").ToString
                ElseIf Hairetsu.iDecimal = 1 Then
                    sSqur = Format(dSqur1, "#,##0.0").ToString
                ElseIf Hairetsu.iDecimal = 2 Then
                    sSqur = Format(dSqur1, "#,##0.00").ToString
                ElseIf Hairetsu.iDecimal = 3 Then
                    sSqur = Format(dSqur1, "#,##0.000").ToString
                ElseIf Hairetsu.iDecimal = 4 Then
                    sSqur = Format(dSqur1, "#,##0.0000").ToString
                ElseIf Hairetsu.iDecimal = 5 Then
                    sSqur = Format(dSqur1, "#,##0.00000").ToString
                ElseIf Hairetsu.iDecimal = 6 Then
                    sSqur = Format(dSqur1, "#,##0.000000").ToString
                Else
                    sSqur = Format(dSqur1, "#,##0").ToString
                End If

                ' The formula text is stored in stTriOutput(iCnt).Calcul and drawn in column 1.
                sTaN = sCalcul & " × " & sSqur & " / 2 ＝"
                Hairetsu.stTriOutput(iCnt).Calcul = sTaN
                dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.CntnsPst(iCnt, 1).ptX / Hairetsu.iScale + dHPtnX
                dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.CntnsPst(iCnt, 1).ptY / Hairetsu.iScale

                dTaN = 0
                dblCenter(0) = dStPntX
                dblCenter(1) = dStPntY

                With AcadApp.ActiveDocument.ModelSpace
                    .AddText(
                        sTaN, _
                        dblCenter, Hairetsu.sTextH).Rotate(dblCenter, dTaN)
                End With
                ' CDbl reads the separator-formatted strings in the current culture. The area is
                ' rounded to iDecimal places without separators so Val can read it into the total,
                ' then reformatted with separators for display.
                dSqur1 = CDbl(sCalcul) * CDbl(sSqur) / 2
                If Hairetsu.iDecimal = 0 Then
                    sTaN = Format(dSqur1, "###0").ToString
                ElseIf Hairetsu.iDecimal = 1 Then
                    sTaN = Format(dSqur1, "###0.0").ToString
                ElseIf Hairetsu.iDecimal = 2 Then
                    sTaN = Format(dSqur1, "###0.00").ToString
                ElseIf Hairetsu.iDecimal = 3 Then
                    sTaN = Format(dSqur1, "###0.000").ToString
                ElseIf Hairetsu.iDecimal = 4 Then
                    sTaN = Format(dSqur1, "###0.0000").ToString
                ElseIf Hairetsu.iDecimal = 5 Then
                    sTaN = Format(dSqur1, "###0.00000").ToString
                ElseIf Hairetsu.iDecimal = 6 Then
                    sTaN = Format(dSqur1, "###0.000000").ToString
                End If
                ' The total sums the rounded per-row areas, so it matches the figures shown in the
                ' table rather than the raw geometry.
                dSqurSum = dSqurSum + Val(sTaN)
                dSqur1 = Val(sTaN)
                If Hairetsu.iDecimal = 0 Then
                    sTaN = Format(dSqur1, "#,##0").ToString
                ElseIf Hairetsu.iDecimal = 1 Then
                    sTaN = Format(dSqur1, "#,##0.0").ToString
                ElseIf Hairetsu.iDecimal = 2 Then
                    sTaN = Format(dSqur1, "#,##0.00").ToString
                ElseIf Hairetsu.iDecimal = 3 Then
                    sTaN = Format(dSqur1, "#,##0.000").ToString
                ElseIf Hairetsu.iDecimal = 4 Then
                    sTaN = Format(dSqur1, "#,##0.0000").ToString
                ElseIf Hairetsu.iDecimal = 5 Then
                    sTaN = Format(dSqur1, "#,##0.00000").ToString
                ElseIf Hairetsu.iDecimal = 6 Then
                    sTaN = Format(dSqur1, "#,##0.000000").ToString
                End If
                dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.CntnsPst(iCnt, 2).ptX / Hairetsu.iScale + dHPtnX
                dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.CntnsPst(iCnt, 2).ptY / Hairetsu.iScale
                Hairetsu.stTriOutput(iCnt).Squar = sTaN

                dTaN = 0
                dblCenter(0) = dStPntX
                dblCenter(1) = dStPntY

                With AcadApp.ActiveDocument.ModelSpace
                    .AddText(
                        sTaN, _
                        dblCenter, Hairetsu.sTextH).Rotate(dblCenter, dTaN)
                End With
            Next
            sTaN = "合計"

            dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.BtmSum1Pst(0).ptX / Hairetsu.iScale + dHPtnX
            dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.BtmSum1Pst(0).ptY / Hairetsu.iScale

            dTaN = 0
            dblCenter(0) = dStPntX
            dblCenter(1) = dStPntY

            With AcadApp.ActiveDocument.ModelSpace
                .AddText(
                    sTaN, _
                    dblCenter, Hairetsu.sTextH).Rotate(dblCenter, dTaN)
            End With

            dSqur1 = dSqurSum
            ' Same 10 square-metre tolerance check as TextOut. The message is only a warning, and
            ' drawing continues.
            If Math.Abs(Hairetsu.TtlSqr / 1000000 - dSqur1) < 10 Then
            Else
                MessageBox.Show("求積結果の確認が必要です。" & vbCrLf & "桁数を変えて再度試行して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            If Hairetsu.iDecimal = 0 Then
                sTaN = Format(dSqur1, "#,##0").ToString
            ElseIf Hairetsu.iDecimal = 1 Then
                sTaN = Format(dSqur1, "#,##0.0").ToString
            ElseIf Hairetsu.iDecimal = 2 Then
                sTaN = Format(dSqur1, "#,##0.00").ToString
            ElseIf Hairetsu.iDecimal = 3 Then
                sTaN = Format(dSqur1, "#,##0.000").ToString
            ElseIf Hairetsu.iDecimal = 4 Then
                sTaN = Format(dSqur1, "#,##0.0000").ToString
            ElseIf Hairetsu.iDecimal = 5 Then
                sTaN = Format(dSqur1, "#,##0.00000").ToString
            ElseIf Hairetsu.iDecimal = 6 Then
                sTaN = Format(dSqur1, "#,##0.000000").ToString
            End If
            ' The formatted total goes to SqrSumOutPut, overwriting any value TextOut stored.
            Hairetsu.SqrSumOutPut = sTaN
            dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.BtmSum1Pst(1).ptX / Hairetsu.iScale + dHPtnX
            dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.BtmSum1Pst(1).ptY / Hairetsu.iScale

            dTaN = 0
            dblCenter(0) = dStPntX
            dblCenter(1) = dStPntY

            With AcadApp.ActiveDocument.ModelSpace
                .AddText(
                    sTaN, _
                    dblCenter, Hairetsu.sTextH).Rotate(dblCenter, dTaN)
            End With

        Else
            'HyouNo Tate
            dHPtnX = 0

            ' Five-column table. The grid lines and headings use the same positions and wording as
            ' TextOut's five-column layout.
            For iCnt = 0 To UBound(Hairetsu.stTable.Rows)
                dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.Rows(iCnt).StPoint.ptX / Hairetsu.iScale + dHPtnX
                dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.Rows(iCnt).StPoint.ptY / Hairetsu.iScale
                dEnPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.Rows(iCnt).EnPoint.ptX / Hairetsu.iScale + dHPtnX
                dEnPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.Rows(iCnt).EnPoint.ptY / Hairetsu.iScale

                dblStPoint(0) = dStPntX
                dblStPoint(1) = dStPntY
                dblStPoint(2) = 0
                dblEndPoint(0) = dEnPntX
                dblEndPoint(1) = dEnPntY
                dblEndPoint(2) = 0
                With AcadApp.ActiveDocument.ModelSpace
                    .AddLine(dblStPoint, dblEndPoint)
                End With
            Next

            For iCnt = 0 To UBound(Hairetsu.stTable.Columns)
                dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.Columns(iCnt).StPoint.ptX / Hairetsu.iScale + dHPtnX
                dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.Columns(iCnt).StPoint.ptY / Hairetsu.iScale
                dEnPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.Columns(iCnt).EnPoint.ptX / Hairetsu.iScale + dHPtnX
                dEnPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.Columns(iCnt).EnPoint.ptY / Hairetsu.iScale

                dblStPoint(0) = dStPntX
                dblStPoint(1) = dStPntY
                dblStPoint(2) = 0
                dblEndPoint(0) = dEnPntX
                dblEndPoint(1) = dEnPntY
                dblEndPoint(2) = 0
                With AcadApp.ActiveDocument.ModelSpace
                    .AddLine(dblStPoint, dblEndPoint)
                End With
            Next

            ' Heading texts at TopMdsPst 0 to 4 are drawn horizontally at sTextH.
            sTaN = "番号"
            dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.TopMdsPst(0).ptX / Hairetsu.iScale + dHPtnX
            dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.TopMdsPst(0).ptY / Hairetsu.iScale

            dTaN = 0
            dblCenter(0) = dStPntX
            dblCenter(1) = dStPntY

            With AcadApp.ActiveDocument.ModelSpace
                .AddText(
                    sTaN, _
                    dblCenter, Hairetsu.sTextH).Rotate(dblCenter, dTaN)
            End With

            sTaN = "底辺(m)"
            dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.TopMdsPst(1).ptX / Hairetsu.iScale + dHPtnX
            dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.TopMdsPst(1).ptY / Hairetsu.iScale

            dTaN = 0
            dblCenter(0) = dStPntX
            dblCenter(1) = dStPntY

            With AcadApp.ActiveDocument.ModelSpace
                .AddText(
                    sTaN, _
                    dblCenter, Hairetsu.sTextH).Rotate(dblCenter, dTaN)
            End With

            sTaN = "高さ(m)"
            dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.TopMdsPst(2).ptX / Hairetsu.iScale + dHPtnX
            dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.TopMdsPst(2).ptY / Hairetsu.iScale

            dTaN = 0
            dblCenter(0) = dStPntX
            dblCenter(1) = dStPntY

            With AcadApp.ActiveDocument.ModelSpace
                .AddText(
                    sTaN, _
                    dblCenter, Hairetsu.sTextH).Rotate(dblCenter, dTaN)
            End With

            sTaN = "倍面積(㎡)"
            dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.TopMdsPst(3).ptX / Hairetsu.iScale + dHPtnX
            dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.TopMdsPst(3).ptY / Hairetsu.iScale

            dTaN = 0
            dblCenter(0) = dStPntX
            dblCenter(1) = dStPntY

            With AcadApp.ActiveDocument.ModelSpace
                .AddText(
                    sTaN, _
                    dblCenter, Hairetsu.sTextH).Rotate(dblCenter, dTaN)
            End With

            sTaN = "面積(㎡)"
            dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.TopMdsPst(4).ptX / Hairetsu.iScale + dHPtnX
            dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.TopMdsPst(4).ptY / Hairetsu.iScale

            dTaN = 0
            dblCenter(0) = dStPntX
            dblCenter(1) = dStPntY

            With AcadApp.ActiveDocument.ModelSpace
                .AddText(
                    sTaN, _
                    dblCenter, Hairetsu.sTextH).Rotate(dblCenter, dTaN)
            End With

            ' Row loop for the five-column table, using CntnsPst columns 0 to 4 for each triangle.
            For iCnt = 0 To UBound(Hairetsu.stTriAngle)

                sTaN = (iCnt + 1).ToString
                If iCnt + 1 < 10 Then
                    dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.CntnsPst(iCnt, 0).ptX / Hairetsu.iScale + dHPtnX
                Else
                    dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.CntnsPst(iCnt, 0).ptX / Hairetsu.iScale + dHPtnX - (sTaN.Length * Hairetsu.siTxtTypeW / Hairetsu.iScale / 8)
                End If
                dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.CntnsPst(iCnt, 0).ptY / Hairetsu.iScale

                dTaN = 0
                dblCenter(0) = dStPntX
                dblCenter(1) = dStPntY

                With AcadApp.ActiveDocument.ModelSpace
                    .AddText(
                        sTaN, _
                        dblCenter, Hairetsu.sTextH).Rotate(dblCenter, dTaN)
                End With

                InsPnt(0) = dStPntX + sTaN.Length * Hairetsu.siTxtTypeW / Hairetsu.iScale / 4
                InsPnt(1) = dStPntY + Hairetsu.siTxtTypeH / Hairetsu.iScale / 2
                InsPnt(2) = 0
                With AcadApp.ActiveDocument.ModelSpace
                    .AddCircle(InsPnt, Hairetsu.siTxtTypeH / Hairetsu.iScale * 1.2 / 2)
                End With


                ' Base and height each get their own cell, in metres rounded to iDecimal places.
                dSqur1 = Hairetsu.stTriAngle(iCnt).BaseLng / 1000
                If Hairetsu.iDecimal = 0 Then
                    sCalcul = Format(dSqur1, "#,##0").ToString
                ElseIf Hairetsu.iDecimal = 1 Then
                    sCalcul = Format(dSqur1, "#,##0.0").ToString
                ElseIf Hairetsu.iDecimal = 2 Then
                    sCalcul = Format(dSqur1, "#,##0.00").ToString
                ElseIf Hairetsu.iDecimal = 3 Then
                    sCalcul = Format(dSqur1, "#,##0.000").ToString
                ElseIf Hairetsu.iDecimal = 4 Then
                    sCalcul = Format(dSqur1, "#,##0.0000").ToString
                ElseIf Hairetsu.iDecimal = 5 Then
                    sCalcul = Format(dSqur1, "#,##0.00000").ToString
                ElseIf Hairetsu.iDecimal = 6 Then
                    sCalcul = Format(dSqur1, "#,##0.000000").ToString
                Else
                    sCalcul = Format(dSqur1, "#,##0").ToString
                End If

                dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.CntnsPst(iCnt, 1).ptX / Hairetsu.iScale + dHPtnX
                dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.CntnsPst(iCnt, 1).ptY / Hairetsu.iScale

                dTaN = 0
                dblCenter(0) = dStPntX
                dblCenter(1) = dStPntY

                With AcadApp.ActiveDocument.ModelSpace
                    .AddText(
                        sCalcul, _
                        dblCenter, Hairetsu.sTextH).Rotate(dblCenter, dTaN)
                End With
                dSqur1 = Hairetsu.stTriAngle(iCnt).height / 1000
                If Hairetsu.iDecimal = 0 Then
                    sSqur = Format(dSqur1, "#,##0").ToString
                ElseIf Hairetsu.iDecimal = 1 Then
                    sSqur = Format(dSqur1, "#,##0.0").ToString
                ElseIf Hairetsu.iDecimal = 2 Then
                    sSqur = Format(dSqur1, "#,##0.00").ToString
                ElseIf Hairetsu.iDecimal = 3 Then
                    sSqur = Format(dSqur1, "#,##0.000").ToString
                ElseIf Hairetsu.iDecimal = 4 Then
                    sSqur = Format(dSqur1, "#,##0.0000").ToString
                ElseIf Hairetsu.iDecimal = 5 Then
                    sSqur = Format(dSqur1, "#,##0.00000").ToString
                ElseIf Hairetsu.iDecimal = 6 Then
                    sSqur = Format(dSqur1, "#,##0.000000").ToString
                Else
                    sSqur = Format(dSqur1, "#,##0").ToString
                End If


                dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.CntnsPst(iCnt, 2).ptX / Hairetsu.iScale + dHPtnX
                dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.CntnsPst(iCnt, 2).ptY / Hairetsu.iScale

                dTaN = 0
                dblCenter(0) = dStPntX
                dblCenter(1) = dStPntY

                With AcadApp.ActiveDocument.ModelSpace
                    .AddText(
                        sSqur, _
                        dblCenter, Hairetsu.sTextH).Rotate(dblCenter, dTaN)
                End With
                ' The double area and the halved area follow the same rounding chain as TextOut:
                ' round the product, halve it, round again, then sum.
                dSqur1 = CDbl(sCalcul) * CDbl(sSqur)
                If Hairetsu.iDecimal = 0 Then
                    sTaN = Format(dSqur1, "###0").ToString
                ElseIf Hairetsu.iDecimal = 1 Then
                    sTaN = Format(dSqur1, "###0.0").ToString
                ElseIf Hairetsu.iDecimal = 2 Then
                    sTaN = Format(dSqur1, "###0.00").ToString
                ElseIf Hairetsu.iDecimal = 3 Then
                    sTaN = Format(dSqur1, "###0.000").ToString
                ElseIf Hairetsu.iDecimal = 4 Then
                    sTaN = Format(dSqur1, "###0.0000").ToString
                ElseIf Hairetsu.iDecimal = 5 Then
                    sTaN = Format(dSqur1, "###0.00000").ToString
                ElseIf Hairetsu.iDecimal = 6 Then
                    sTaN = Format(dSqur1, "###0.000000").ToString
                End If

                ' dSqur2 halves the rounded double area, not the raw product, so the area column
                ' always equals half the shown double area before its own rounding.
                dSqur2 = Val(sTaN) / 2

                If Hairetsu.iDecimal = 0 Then
                    sTaN = Format(dSqur1, "#,##0").ToString
                ElseIf Hairetsu.iDecimal = 1 Then
                    sTaN = Format(dSqur1, "#,##0.0").ToString
                ElseIf Hairetsu.iDecimal = 2 Then
                    sTaN = Format(dSqur1, "#,##0.00").ToString
                ElseIf Hairetsu.iDecimal = 3 Then
                    sTaN = Format(dSqur1, "#,##0.000").ToString
                ElseIf Hairetsu.iDecimal = 4 Then
                    sTaN = Format(dSqur1, "#,##0.0000").ToString
                ElseIf Hairetsu.iDecimal = 5 Then
                    sTaN = Format(dSqur1, "#,##0.00000").ToString
                ElseIf Hairetsu.iDecimal = 6 Then
                    sTaN = Format(dSqur1, "#,##0.000000").ToString
                End If

                dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.CntnsPst(iCnt, 3).ptX / Hairetsu.iScale + dHPtnX
                dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.CntnsPst(iCnt, 3).ptY / Hairetsu.iScale
                ' In this layout, stTriOutput(iCnt).Calcul receives the double area, not a
                ' formula.
                Hairetsu.stTriOutput(iCnt).Calcul = sTaN

                dTaN = 0
                dblCenter(0) = dStPntX
                dblCenter(1) = dStPntY

                With AcadApp.ActiveDocument.ModelSpace
                    .AddText(
                        sTaN, _
                        dblCenter, Hairetsu.sTextH).Rotate(dblCenter, dTaN)
                End With
                If Hairetsu.iDecimal = 0 Then
                    sTaN = Format(dSqur2, "###0").ToString
                ElseIf Hairetsu.iDecimal = 1 Then
                    sTaN = Format(dSqur2, "###0.0").ToString
                ElseIf Hairetsu.iDecimal = 2 Then
                    sTaN = Format(dSqur2, "###0.00").ToString
                ElseIf Hairetsu.iDecimal = 3 Then
                    sTaN = Format(dSqur2, "###0.000").ToString
                ElseIf Hairetsu.iDecimal = 4 Then
                    sTaN = Format(dSqur2, "###0.0000").ToString
                ElseIf Hairetsu.iDecimal = 5 Then
                    sTaN = Format(dSqur2, "###0.00000").ToString
                ElseIf Hairetsu.iDecimal = 6 Then
                    sTaN = Format(dSqur2, "###0.000000").ToString
                End If
                ' The running total adds each row's area as read back from its separator-free
                ' string.
                dSqurSum = dSqurSum + Val(sTaN)
                dSqur1 = Val(sTaN)
                If Hairetsu.iDecimal = 0 Then
                    sTaN = Format(dSqur1, "#,##0").ToString
                ElseIf Hairetsu.iDecimal = 1 Then
                    sTaN = Format(dSqur1, "#,##0.0").ToString
                ElseIf Hairetsu.iDecimal = 2 Then
                    sTaN = Format(dSqur1, "#,##0.00").ToString
                ElseIf Hairetsu.iDecimal = 3 Then
                    sTaN = Format(dSqur1, "#,##0.000").ToString
                ElseIf Hairetsu.iDecimal = 4 Then
                    sTaN = Format(dSqur1, "#,##0.0000").ToString
                ElseIf Hairetsu.iDecimal = 5 Then
                    sTaN = Format(dSqur1, "#,##0.00000").ToString
                ElseIf Hairetsu.iDecimal = 6 Then
                    sTaN = Format(dSqur1, "#,##0.000000").ToString
                End If

                dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.CntnsPst(iCnt, 4).ptX / Hairetsu.iScale + dHPtnX
                dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.CntnsPst(iCnt, 4).ptY / Hairetsu.iScale
                Hairetsu.stTriOutput(iCnt).Squar = sTaN

                dTaN = 0
                dblCenter(0) = dStPntX
                dblCenter(1) = dStPntY

                With AcadApp.ActiveDocument.ModelSpace
                    .AddText(
                        sTaN, _
                        dblCenter, Hairetsu.sTextH).Rotate(dblCenter, dTaN)
                End With
            Next

            ' Total row label, at BtmSum1Pst(0).
            sTaN = "合計(㎡)"

            dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.BtmSum1Pst(0).ptX / Hairetsu.iScale + dHPtnX
            dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.BtmSum1Pst(0).ptY / Hairetsu.iScale

            dTaN = 0
            dblCenter(0) = dStPntX
            dblCenter(1) = dStPntY

            With AcadApp.ActiveDocument.ModelSpace
                .AddText(
                    sTaN, _
                    dblCenter, Hairetsu.sTextH).Rotate(dblCenter, dTaN)
            End With

            dSqur1 = dSqurSum
            ' Same tolerance check against TtlSqr divided by 1,000,000 as the three-column table.
            If Math.Abs(Hairetsu.TtlSqr / 1000000 - dSqur1) < 10 Then
            Else
                MessageBox.Show("求積結果の確認が必要です。" & vbCrLf & "桁数を変えて再度試行して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)

            End If
            If Hairetsu.iDecimal = 0 Then
                sTaN = Format(dSqur1, "#,##0").ToString
            ElseIf Hairetsu.iDecimal = 1 Then
                sTaN = Format(dSqur1, "#,##0.0").ToString
            ElseIf Hairetsu.iDecimal = 2 Then
                sTaN = Format(dSqur1, "#,##0.00").ToString
            ElseIf Hairetsu.iDecimal = 3 Then
                sTaN = Format(dSqur1, "#,##0.000").ToString
            ElseIf Hairetsu.iDecimal = 4 Then
                sTaN = Format(dSqur1, "#,##0.0000").ToString
            ElseIf Hairetsu.iDecimal = 5 Then
                sTaN = Format(dSqur1, "#,##0.00000").ToString
            ElseIf Hairetsu.iDecimal = 6 Then
                sTaN = Format(dSqur1, "#,##0.000000").ToString
            End If
            Hairetsu.SqrSumOutPut = sTaN
            dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.BtmSum1Pst(1).ptX / Hairetsu.iScale + dHPtnX
            dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.BtmSum1Pst(1).ptY / Hairetsu.iScale

            dTaN = 0
            dblCenter(0) = dStPntX
            dblCenter(1) = dStPntY

            With AcadApp.ActiveDocument.ModelSpace
                .AddText(
                    sTaN, _
                    dblCenter, Hairetsu.sTextH).Rotate(dblCenter, dTaN)
            End With
            ' The site-area label goes at BtmSum2Pst(0), and the value at BtmSum2Pst(1).
            sTaN = "敷地面積"


            dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.BtmSum2Pst(0).ptX / Hairetsu.iScale + dHPtnX
            dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.BtmSum2Pst(0).ptY / Hairetsu.iScale

            dTaN = 0
            dblCenter(0) = dStPntX
            dblCenter(1) = dStPntY

            With AcadApp.ActiveDocument.ModelSpace
                .AddText(
                    sTaN, _
                    dblCenter, Hairetsu.sTextH).Rotate(dblCenter, dTaN)
            End With
            ' The site area shows half the iDecimal places, rounded up, with the square-metre
            ' sign. iDecimal 3 gives two decimals, so 1234.567 shows as 1,234.57㎡.
            If Hairetsu.iDecimal = 0 Then
                sTaN = Format(dSqur1, "#,##0").ToString & "㎡"
            ElseIf Hairetsu.iDecimal = 1 Then
                sTaN = Format(dSqur1, "#,##0.0").ToString & "㎡"
            ElseIf Hairetsu.iDecimal = 2 Then
                sTaN = Format(dSqur1, "#,##0.0").ToString & "㎡"
            ElseIf Hairetsu.iDecimal = 3 Then
                sTaN = Format(dSqur1, "#,##0.00").ToString & "㎡"
            ElseIf Hairetsu.iDecimal = 4 Then
                sTaN = Format(dSqur1, "#,##0.00").ToString & "㎡"
            ElseIf Hairetsu.iDecimal = 5 Then
                sTaN = Format(dSqur1, "#,##0.000").ToString & "㎡"
            ElseIf Hairetsu.iDecimal = 6 Then
                sTaN = Format(dSqur1, "#,##0.000").ToString & "㎡"
            End If
            ' The site-area string is kept in SqrSumOutPut2, as TextOut does.
            Hairetsu.SqrSumOutPut2 = sTaN
            dStPntX = Hairetsu.returnPnt(0) + Hairetsu.stTable.BtmSum2Pst(1).ptX / Hairetsu.iScale + dHPtnX
            dStPntY = Hairetsu.returnPnt(1) + Hairetsu.stTable.BtmSum2Pst(1).ptY / Hairetsu.iScale

            dTaN = 0
            dblCenter(0) = dStPntX
            dblCenter(1) = dStPntY

            With AcadApp.ActiveDocument.ModelSpace
                .AddText(
                    sTaN, _
                    dblCenter, Hairetsu.sTextH).Rotate(dblCenter, dTaN)
            End With

        End If

        ' Releases the COM reference from GetObject on the normal path. Exit Sub keeps the L0
        ' block from running afterwards.
        Marshal.ReleaseComObject(AcadApp)

        Exit Sub
L0:
        ' Error path for any failure after On Error GoTo L0. It shows an output error asking the
        ' user to click the screen only once, then releases the COM reference. Entities and
        ' stTriOutput entries already produced are left as they are.
        MessageBox.Show("出力エラーです。画面は度１度のみクリックして下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Marshal.ReleaseComObject(AcadApp)
    End Sub
End Class
