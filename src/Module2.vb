''' <summary>
''' Splits a polygon into triangles by clipping ears, then works out each triangle's apex, base and
''' height, and lays out the positions of a table that lists the triangles. CalrevoMaine reads the
''' vertex array Hairetsu.stStrtPoly, stores its starting area in Hairetsu.TtlSqr and fills the
''' shared triangle array stTriAngle. In the non-random mode it also shrinks stStrtPoly as ears are
''' removed. AxisMake must run after CalrevoMaine, because it walks stTriAngle, reorders each
''' triangle's vertices and adds the foot of the altitude, the centroid, the height and the base
''' length. TableMake sizes its rows from UBound(stTriAngle) and writes only coordinates into
''' stTable. AreaCal is the shoelace-area helper that the clipping test depends on.
''' </summary>
Module Module2
    ''' <summary>
    ''' Returns the unsigned area of a closed polygon by the shoelace rule, in the form of the sum
    ''' of x(i)·(y(i+1) − y(i−1)) over all vertices, halved, with the first and last vertices
    ''' treated as neighbours. The result does not depend on winding direction. Example: the unit
    ''' square (0,0),(1,0),(1,1),(0,1) gives the terms 0, 1, 1 and 0, a total of 2 and an area of 1.
    ''' The array needs at least two elements, because the first vertex reads index 1.
    ''' </summary>
    Function AreaCal(PolyLine() As Hairetsu.Point) As Double
        Dim dblArea As Double
        Dim dblTtlArea As Double = 0
        ' iLng is the last index; it serves both as the loop bound and as the wrap-around
        ' neighbour of index 0.
        Dim iLng As Integer = UBound(PolyLine)
        Dim dblX, dblY0, dblY1 As Double
        '' ''----------更新履歴----------
        '' ''2019年02月24日
        '' ''         ３角形を設定する際に面積を把握しておく必要があるため追加した
        '' ''-------------------------------
        For i = 0 To iLng
            ' The first and last vertices take their missing neighbour from the other end of the
            ' array, which closes the polygon without repeating a point in the input.
            If i = 0 Then
                dblX = PolyLine(i).ptX
                dblY0 = PolyLine(iLng).ptY
                dblY1 = PolyLine(i + 1).ptY
            ElseIf i < iLng Then
                dblX = PolyLine(i).ptX
                dblY0 = PolyLine(i - 1).ptY
                dblY1 = PolyLine(i + 1).ptY
            Else
                dblX = PolyLine(iLng).ptX
                dblY0 = PolyLine(iLng - 1).ptY
                dblY1 = PolyLine(0).ptY
            End If
            dblTtlArea += dblX * (dblY1 - dblY0)
        Next

        ' For self-intersecting input, parts with opposite winding cancel in the sum, so the value
        ' is a net signed area made positive, not the area covered.
        dblArea = Math.Abs(dblTtlArea / 2.0)
        AreaCal = dblArea
    End Function
    ''' <summary>
    ''' Splits Hairetsu.stStrtPoly into n − 2 triangles by ear clipping. On each pass, a vertex is
    ''' removed only when the triangle it forms with its two neighbours accounts for exactly the
    ''' area lost and passes the crossing check against the other vertices. With bRndmMode off,
    ''' candidates are tried from farthest to nearest the origin and the shared polygon array is
    ''' replaced as it shrinks. With bRndmMode on, 21 seeded random attempts run on a copy, and the
    ''' attempt whose smallest clipped-triangle distance is largest is kept.
    ''' </summary>
    Sub CalrevoMaine()
        Dim iCnt, jCnt, kCnt, iSlc, iLoop, iFig, iTmpFig, iNewIndex As Integer
        Dim dblX0, dblY0, dblX1, dblY1, dblX2, dblY2 As Double
        Dim dblBufX, dblBufY, dblAreaFlg As Double
        Dim iLng, iCrsFlg As Integer
        Dim dblTtlSqrBak, dblSqr, dblOldArea, dblSumX, dblSumY, dblTmpLen As Double
        Dim idx As Integer
        Dim dblMax As Double
        Dim iMinLen, iTmp, iSum As Integer
        ' Indices already tried as the clipped vertex in the current pass; an index is added
        ' before it is tested, so a rejected candidate is not picked again in the same pass, and
        ' the list is cleared at the start of every pass.
        Dim stAryChkLpCnt As New List(Of Integer)
        Dim stNewPoly() As Hairetsu.Point ' 計算用配列
        Dim stClcBakPoly() As Hairetsu.Point ' 計算用配列
        Dim stTriPoly() As Hairetsu.Point ' 計算用配列
        ' Triangles of the current random attempt; they reach stTriAngle only when that attempt
        ' scores better than every earlier one.
        Dim stTriAngleBak() As Hairetsu.Triangle
        Dim stClcPoly() As Hairetsu.Point ' 計算用配列
        Dim rnd As Random

        '１．初回：図形の最大面積を計算し、格納
        Hairetsu.TtlSqr = AreaCal(Hairetsu.stStrtPoly)


        '2．初回にのみ作成される図形に対し、下記の処理を行う
        iTmpFig = UBound(Hairetsu.stStrtPoly)
        ' UBound below 2 means fewer than three vertices, which cannot form a triangle, so a
        ' message is shown and the whole application is asked to exit.
        If iTmpFig < 2 Then
            MessageBox.Show("入力点が不足しています。" + vbCrLf + "処理を中止します。", "エラー")
            Application.Exit()
            Exit Sub
        End If
        ' Three-element scratch array, reused for each candidate triangle so that AreaCal can
        ' measure it.
        ReDim stTriPoly(2)
        ' UBound of exactly 2 means three points and goes to the Else at the end, which needs no
        ' clipping.
        If iTmpFig > 2 Then 'もともと3点の場合、計算いらず

            ' Index of the last triangle slot: n vertices give n − 2 triangles, and with UBound n
            ' − 1 the slots run from 0 to n − 3. Example: five points give UBound 4, iLng 2 and
            ' three triangles.
            iLng = iTmpFig - 2 '・・・ａ
            ReDim Hairetsu.stTriAngle(iLng)
            ReDim stTriAngleBak(iLng)

            '''''===================
            If bRndmMode = False Then

                ' One pass per triangle: each of the first iLng passes clips one ear, and the last
                ' pass, with three vertices left, falls to the Else branch that stores the
                ' remaining triangle. For five points, the passes see UBound 4, then 3, then 2.
                For iSlc = 0 To iLng

                    ' Area of the polygon as it stands before this pass; the ear test compares it
                    ' with the area after removal plus the area of the candidate triangle.
                    dblTtlSqrBak = AreaCal(Hairetsu.stStrtPoly) '・・・ｂ

                    '２．図形a(i-1,i,i+1)に対し、新三角形(TopPnt,BasePntA,BasePntB)を作図し、下記の処理を行う
                    iFig = UBound(Hairetsu.stStrtPoly)

                    ' A flag of 1 means no candidate has been accepted yet and triggers the next
                    ' try; it is set to 0 when a try starts and back to 1 when the area test or
                    ' the crossing check rejects the candidate.
                    dblAreaFlg = 1
                    stAryChkLpCnt.Clear()
                    If iFig > 2 Then
                        For iCnt = 0 To iFig

                            ' Once a candidate has been accepted, the flag stays 0 and the
                            ' remaining iterations do nothing, so at most one vertex is clipped
                            ' per pass.
                            If dblAreaFlg = 1 Then
                                dblAreaFlg = 0
                                dblMax = 0
                                ' Among untried indices, picks the vertex with the largest x² +
                                ' y², so points far from the origin are tried first; because the
                                ' comparison is strict, the lowest index wins a tie.
                                For jCnt = 0 To iFig
                                    If stAryChkLpCnt.Contains(jCnt) = False Then
                                        dblX0 = Hairetsu.stStrtPoly(jCnt).ptX
                                        dblY0 = Hairetsu.stStrtPoly(jCnt).ptY
                                        dblTmpLen = dblX0 ^ 2 + dblY0 ^ 2
                                        If dblMax < dblTmpLen Then
                                            dblMax = dblTmpLen
                                            iTmp = jCnt
                                        End If
                                    End If
                                Next

                                stAryChkLpCnt.Add(iTmp)
                                iNewIndex = 0

                                ' Builds the polygon without the candidate; the array is sized for
                                ' all points and then trimmed to the number copied, which is one
                                ' less.
                                ReDim stNewPoly(iFig)

                                For jCnt = 0 To iFig
                                    If jCnt <> iTmp Then
                                        stNewPoly(iNewIndex) = Hairetsu.stStrtPoly(jCnt)
                                        iNewIndex += 1
                                    End If
                                Next
                                '３．１頂点をはずしたポリラインの面積
                                ReDim Preserve stNewPoly(iNewIndex - 1)
                                dblOldArea = Math.Abs(AreaCal(stNewPoly))
                                ' The three branches differ only in how the neighbours wrap: index
                                ' 0 uses the last point as its previous neighbour, the last index
                                ' uses point 0 as its next neighbour, and every other index uses
                                ' iTmp − 1 and iTmp + 1.
                                If iTmp = 0 Then
                                    dblX0 = Hairetsu.stStrtPoly(iFig).ptX
                                    dblY0 = Hairetsu.stStrtPoly(iFig).ptY

                                    dblX1 = Hairetsu.stStrtPoly(0).ptX
                                    dblY1 = Hairetsu.stStrtPoly(0).ptY

                                    dblX2 = Hairetsu.stStrtPoly(1).ptX
                                    dblY2 = Hairetsu.stStrtPoly(1).ptY

                                    ' Centroid of the candidate triangle, used as the fixed end of
                                    ' the segments in the crossing check below.
                                    dblSumX = (dblX0 + dblX1 + dblX2) / 3
                                    dblSumY = (dblY0 + dblY1 + dblY2) / 3

                                    stTriPoly(0).ptX = dblX0
                                    stTriPoly(0).ptY = dblY0
                                    stTriPoly(1).ptX = dblX1
                                    stTriPoly(1).ptY = dblY1
                                    stTriPoly(2).ptX = dblX2
                                    stTriPoly(2).ptY = dblY2
                                    ' The candidate is an ear when the area before equals the area
                                    ' after removal plus the triangle area, within 0.1 in
                                    ' coordinate units squared. Example:
                                    ' (0,0),(4,0),(4,4),(2,1),(0,4) has area 10. Removing (4,0)
                                    ' leaves area 2, and its triangle has area 8, so 10 − 8 = 2
                                    ' and it is accepted. Removing (2,1) leaves the square of area
                                    ' 16, and its triangle has area 6, so 10 − 6 = 4 does not
                                    ' equal 16 and it is rejected.
                                    dblSqr = AreaCal(stTriPoly)

                                    '３．三角形作成後　三角の面積＝ポリラインの面積だったら・・・
                                    If Math.Abs(dblOldArea - (dblTtlSqrBak - dblSqr)) < 0.1 Then

                                        '他線分ぶつかりチェック
                                        For kCnt = 0 To iFig
                                            '重心を通る線分が他の線分とぶつからないかチェック
                                            If Not (kCnt = 0 Or kCnt = iFig Or kCnt = 1) Then
                                                ' For each vertex that is not a corner of the
                                                ' triangle, MyCal.JdgLineIntSec tests the segment
                                                ' from the centroid to that vertex against all three
                                                ' edges. If any such vertex gives no crossing on all
                                                ' three edges, the flag returns to 1 and the
                                                ' candidate is dropped.
                                                dblBufX = Hairetsu.stStrtPoly(kCnt).ptX
                                                dblBufY = Hairetsu.stStrtPoly(kCnt).ptY
                                                iCrsFlg = 0
                                                If Hairetsu.MyCal.JdgLineIntSec(dblSumX, dblSumY, dblBufX, dblBufY, dblX0, dblY0, dblX1, dblY1) = True Then
                                                    iCrsFlg = 1
                                                End If
                                                If Hairetsu.MyCal.JdgLineIntSec(dblSumX, dblSumY, dblBufX, dblBufY, dblX1, dblY1, dblX2, dblY2) = True Then
                                                    iCrsFlg = 1
                                                End If
                                                If Hairetsu.MyCal.JdgLineIntSec(dblSumX, dblSumY, dblBufX, dblBufY, dblX2, dblY2, dblX0, dblY0) = True Then
                                                    iCrsFlg = 1
                                                End If
                                                If iCrsFlg = 0 Then
                                                    dblAreaFlg = 1
                                                End If
                                            End If
                                        Next

                                        ' The candidate is accepted: the clipped vertex is stored
                                        ' as TopPnt and its previous and next neighbours as
                                        ' BasePntA and BasePntB; AxisMake may later rotate this
                                        ' order.
                                        If dblAreaFlg = 0 Then
                                            Hairetsu.stTriAngle(iSlc).TopPnt = Hairetsu.stStrtPoly(0)
                                            Hairetsu.stTriAngle(iSlc).BasePntA = Hairetsu.stStrtPoly(iFig)
                                            Hairetsu.stTriAngle(iSlc).BasePntB = Hairetsu.stStrtPoly(1)
                                        End If

                                    Else
                                        dblAreaFlg = 1
                                    End If

                                ElseIf iTmp = iFig Then

                                    ' Last vertex: its next neighbour wraps to point 0, and the
                                    ' skip test in the crossing loop likewise names iFig − 1, iFig
                                    ' and 0.
                                    dblX0 = Hairetsu.stStrtPoly(iFig - 1).ptX
                                    dblY0 = Hairetsu.stStrtPoly(iFig - 1).ptY

                                    dblX1 = Hairetsu.stStrtPoly(iFig).ptX
                                    dblY1 = Hairetsu.stStrtPoly(iFig).ptY

                                    dblX2 = Hairetsu.stStrtPoly(0).ptX
                                    dblY2 = Hairetsu.stStrtPoly(0).ptY

                                    dblSumX = (dblX0 + dblX1 + dblX2) / 3
                                    dblSumY = (dblY0 + dblY1 + dblY2) / 3

                                    stTriPoly(0).ptX = dblX0
                                    stTriPoly(0).ptY = dblY0
                                    stTriPoly(1).ptX = dblX1
                                    stTriPoly(1).ptY = dblY1
                                    stTriPoly(2).ptX = dblX2
                                    stTriPoly(2).ptY = dblY2
                                    dblSqr = AreaCal(stTriPoly)

                                    '３．三角形作成後　三角の面積＝ポリラインの面積だったら・・・
                                    If Math.Abs(dblOldArea - (dblTtlSqrBak - dblSqr)) < 0.1 Then

                                        '他線分ぶつかりチェック
                                        For kCnt = 0 To iFig
                                            '重心を通る線分が他の線分とぶつからないかチェック
                                            If Not (kCnt = iFig - 1 Or kCnt = iFig Or kCnt = 0) Then
                                                dblBufX = Hairetsu.stStrtPoly(kCnt).ptX
                                                dblBufY = Hairetsu.stStrtPoly(kCnt).ptY
                                                iCrsFlg = 0
                                                If Hairetsu.MyCal.JdgLineIntSec(dblSumX, dblSumY, dblBufX, dblBufY, dblX0, dblY0, dblX1, dblY1) = True Then
                                                    iCrsFlg = 1
                                                End If
                                                If Hairetsu.MyCal.JdgLineIntSec(dblSumX, dblSumY, dblBufX, dblBufY, dblX1, dblY1, dblX2, dblY2) = True Then
                                                    iCrsFlg = 1
                                                End If
                                                If Hairetsu.MyCal.JdgLineIntSec(dblSumX, dblSumY, dblBufX, dblBufY, dblX2, dblY2, dblX0, dblY0) = True Then
                                                    iCrsFlg = 1
                                                End If
                                                If iCrsFlg = 0 Then
                                                    dblAreaFlg = 1
                                                End If
                                            End If
                                        Next

                                        If dblAreaFlg = 0 Then
                                            Hairetsu.stTriAngle(iSlc).TopPnt = Hairetsu.stStrtPoly(iFig)
                                            Hairetsu.stTriAngle(iSlc).BasePntA = Hairetsu.stStrtPoly(iFig - 1)
                                            Hairetsu.stTriAngle(iSlc).BasePntB = Hairetsu.stStrtPoly(0)
                                        End If

                                    Else
                                        dblAreaFlg = 1
                                    End If
                                Else

                                    ' Interior vertex: its neighbours are simply iTmp − 1 and iTmp
                                    ' + 1, with no wrap-around.
                                    dblX0 = Hairetsu.stStrtPoly(iTmp - 1).ptX
                                    dblY0 = Hairetsu.stStrtPoly(iTmp - 1).ptY

                                    dblX1 = Hairetsu.stStrtPoly(iTmp).ptX
                                    dblY1 = Hairetsu.stStrtPoly(iTmp).ptY

                                    dblX2 = Hairetsu.stStrtPoly(iTmp + 1).ptX
                                    dblY2 = Hairetsu.stStrtPoly(iTmp + 1).ptY

                                    dblSumX = (dblX0 + dblX1 + dblX2) / 3
                                    dblSumY = (dblY0 + dblY1 + dblY2) / 3

                                    stTriPoly(0).ptX = dblX0
                                    stTriPoly(0).ptY = dblY0
                                    stTriPoly(1).ptX = dblX1
                                    stTriPoly(1).ptY = dblY1
                                    stTriPoly(2).ptX = dblX2
                                    stTriPoly(2).ptY = dblY2
                                    dblSqr = AreaCal(stTriPoly)

                                    '３．三角形作成後　三角の面積＝ポリラインの面積だったら・・・
                                    If Math.Abs(dblOldArea - (dblTtlSqrBak - dblSqr)) < 0.1 Then
                                        '他線分ぶつかりチェック
                                        For kCnt = 0 To iFig
                                            '重心を通る線分が他の線分とぶつからないかチェック
                                            If Not (kCnt = iTmp - 1 Or kCnt = iTmp Or kCnt = iTmp + 1) Then
                                                dblBufX = Hairetsu.stStrtPoly(kCnt).ptX
                                                dblBufY = Hairetsu.stStrtPoly(kCnt).ptY
                                                iCrsFlg = 0
                                                If Hairetsu.MyCal.JdgLineIntSec(dblSumX, dblSumY, dblBufX, dblBufY, dblX0, dblY0, dblX1, dblY1) = True Then
                                                    iCrsFlg = 1
                                                End If
                                                If Hairetsu.MyCal.JdgLineIntSec(dblSumX, dblSumY, dblBufX, dblBufY, dblX1, dblY1, dblX2, dblY2) = True Then
                                                    iCrsFlg = 1
                                                End If
                                                If Hairetsu.MyCal.JdgLineIntSec(dblSumX, dblSumY, dblBufX, dblBufY, dblX2, dblY2, dblX0, dblY0) = True Then
                                                    iCrsFlg = 1
                                                End If
                                                If iCrsFlg = 0 Then
                                                    dblAreaFlg = 1
                                                End If
                                            End If
                                        Next

                                        If dblAreaFlg = 0 Then
                                            Hairetsu.stTriAngle(iSlc).TopPnt = Hairetsu.stStrtPoly(iTmp)
                                            Hairetsu.stTriAngle(iSlc).BasePntA = Hairetsu.stStrtPoly(iTmp - 1)
                                            Hairetsu.stTriAngle(iSlc).BasePntB = Hairetsu.stStrtPoly(iTmp + 1)
                                        End If

                                    Else
                                        dblAreaFlg = 1
                                    End If
                                End If

                            End If
                        Next

                        ' The vertex is removed only after it has been accepted; if every
                        ' candidate failed, the polygon and this pass's triangle slot are left as
                        ' they were.
                        If dblAreaFlg = 0 Then
                            '面積が一致した場合は、新図形を設定する
                            ReDim stClcBakPoly(iFig - 1)
                            iNewIndex = 0
                            For jCnt = 0 To iFig

                                If jCnt <> iTmp Then
                                    stClcBakPoly(iNewIndex) = Hairetsu.stStrtPoly(jCnt)
                                    iNewIndex += 1
                                End If

                            Next
                            ReDim Preserve stClcBakPoly(iNewIndex - 1)
                            ' Replaces the shared input polygon, so the next pass works on one
                            ' point fewer, and when this mode finishes stStrtPoly holds only the
                            ' last three points.
                            Hairetsu.stStrtPoly = stClcBakPoly
                        End If
                    Else
                        ' Three points remain and form the final triangle, which is always stored
                        ' in the last slot, iLng.
                        Hairetsu.stTriAngle(iLng).TopPnt = Hairetsu.stStrtPoly(0)
                        Hairetsu.stTriAngle(iLng).BasePntA = Hairetsu.stStrtPoly(1)
                        Hairetsu.stTriAngle(iLng).BasePntB = Hairetsu.stStrtPoly(2)
                    End If
                Next

            Else

                ' Random mode: the best score over all attempts is held here and compared after
                ' each attempt.
                iSum = -1
                ' The fixed seed makes a given polygon produce the same candidate order, and so
                ' the same triangles, on every run.
                rnd = New Random(10000)
                ' 21 attempts, each restarting from the full polygon.
                For iLoop = 0 To 20
                    ' Reset for each attempt to a large value, so that the first clipped triangle
                    ' sets the minimum.
                    iMinLen = 1000000
                    ' Only the array reference is copied; the passes below replace stClcPoly with
                    ' newly built arrays and never write into its elements, so stStrtPoly stays
                    ' whole for the next attempt.
                    stClcPoly = Hairetsu.stStrtPoly

                    ' Same per-pass logic as the non-random branch, but it reads stClcPoly, picks
                    ' candidates at random and writes into stTriAngleBak.
                    For iSlc = 0 To iLng

                        dblTtlSqrBak = AreaCal(stClcPoly) '・・・ｂ

                        '２．図形a(i-1,i,i+1)に対し、新三角形(TopPnt,BasePntA,BasePntB)を作図し、下記の処理を行う
                        iFig = UBound(stClcPoly)

                        dblAreaFlg = 1
                        stAryChkLpCnt.Clear()
                        If iFig > 2 Then
                            ' Up to 1001 tries per pass; as in the other mode, only the tries made
                            ' while the flag is 1 do any work.
                            For iCnt = 0 To 1000

                                If dblAreaFlg = 1 Then
                                    dblAreaFlg = 0
                                    iTmp = -1
                                    '必ず算出するためにCnt=100とした
                                    Dim iRndVal As Integer
                                    idx = 0
                                    ' Draws a random index from 0 to iFig, at most 100 times, and
                                    ' stops at the first index not yet tried; because draws can
                                    ' repeat, the cap keeps the loop from running on when most
                                    ' indices are used.
                                    Do While iTmp = -1 And idx < 100
                                        iRndVal = rnd.Next(iFig + 1)
                                        If stAryChkLpCnt.Contains(iRndVal) = False Then
                                            iTmp = iRndVal
                                        End If
                                        idx += 1
                                    Loop

                                    ' If 100 draws found no new index, index 1 is tried again as a
                                    ' fallback.
                                    If iTmp = -1 Then
                                        iTmp = 1
                                    End If
                                    stAryChkLpCnt.Add(iTmp)
                                    iNewIndex = 0

                                    ReDim stNewPoly(iFig)

                                    For jCnt = 0 To iFig
                                        If jCnt <> iTmp Then
                                            stNewPoly(iNewIndex) = stClcPoly(jCnt)
                                            iNewIndex += 1
                                        End If
                                    Next
                                    '３．１頂点をはずしたポリラインの面積
                                    ReDim Preserve stNewPoly(iNewIndex - 1)
                                    dblOldArea = Math.Abs(AreaCal(stNewPoly))
                                    If iTmp = 0 Then
                                        dblX0 = stClcPoly(iFig).ptX
                                        dblY0 = stClcPoly(iFig).ptY

                                        dblX1 = stClcPoly(0).ptX
                                        dblY1 = stClcPoly(0).ptY

                                        dblX2 = stClcPoly(1).ptX
                                        dblY2 = stClcPoly(1).ptY

                                        dblSumX = (dblX0 + dblX1 + dblX2) / 3
                                        dblSumY = (dblY0 + dblY1 + dblY2) / 3

                                        stTriPoly(0).ptX = dblX0
                                        stTriPoly(0).ptY = dblY0
                                        stTriPoly(1).ptX = dblX1
                                        stTriPoly(1).ptY = dblY1
                                        stTriPoly(2).ptX = dblX2
                                        stTriPoly(2).ptY = dblY2
                                        dblSqr = AreaCal(stTriPoly)

                                        '３．三角形作成後　三角の面積＝ポリラインの面積だったら・・・
                                        If Math.Abs(dblOldArea - (dblTtlSqrBak - dblSqr)) < 0.1 Then

                                            '他線分ぶつかりチェック
                                            For kCnt = 0 To iFig
                                                '重心を通る線分が他の線分とぶつからないかチェック
                                                If Not (kCnt = 0 Or kCnt = iFig Or kCnt = 1) Then
                                                    dblBufX = stClcPoly(kCnt).ptX
                                                    dblBufY = stClcPoly(kCnt).ptY
                                                    iCrsFlg = 0
                                                    If Hairetsu.MyCal.JdgLineIntSec(dblSumX, dblSumY, dblBufX, dblBufY, dblX0, dblY0, dblX1, dblY1) = True Then
                                                        iCrsFlg = 1
                                                    End If
                                                    If Hairetsu.MyCal.JdgLineIntSec(dblSumX, dblSumY, dblBufX, dblBufY, dblX1, dblY1, dblX2, dblY2) = True Then
                                                        iCrsFlg = 1
                                                    End If
                                                    If Hairetsu.MyCal.JdgLineIntSec(dblSumX, dblSumY, dblBufX, dblBufY, dblX2, dblY2, dblX0, dblY0) = True Then
                                                        iCrsFlg = 1
                                                    End If
                                                    If iCrsFlg = 0 Then
                                                        dblAreaFlg = 1
                                                    End If
                                                End If
                                            Next

                                            ' Accepted triangles go into stTriAngleBak rather than
                                            ' the shared array until the whole attempt has been
                                            ' scored.
                                            If dblAreaFlg = 0 Then
                                                stTriAngleBak(iSlc).TopPnt = stClcPoly(0)
                                                stTriAngleBak(iSlc).BasePntA = stClcPoly(iFig)
                                                stTriAngleBak(iSlc).BasePntB = stClcPoly(1)
                                            End If

                                        Else
                                            dblAreaFlg = 1
                                        End If

                                    ElseIf iTmp = iFig Then

                                        dblX0 = stClcPoly(iFig - 1).ptX
                                        dblY0 = stClcPoly(iFig - 1).ptY

                                        dblX1 = stClcPoly(iFig).ptX
                                        dblY1 = stClcPoly(iFig).ptY

                                        dblX2 = stClcPoly(0).ptX
                                        dblY2 = stClcPoly(0).ptY

                                        dblSumX = (dblX0 + dblX1 + dblX2) / 3
                                        dblSumY = (dblY0 + dblY1 + dblY2) / 3

                                        stTriPoly(0).ptX = dblX0
                                        stTriPoly(0).ptY = dblY0
                                        stTriPoly(1).ptX = dblX1
                                        stTriPoly(1).ptY = dblY1
                                        stTriPoly(2).ptX = dblX2
                                        stTriPoly(2).ptY = dblY2
                                        dblSqr = AreaCal(stTriPoly)

                                        '３．三角形作成後　三角の面積＝ポリラインの面積だったら・・・
                                        If Math.Abs(dblOldArea - (dblTtlSqrBak - dblSqr)) < 0.1 Then

                                            '他線分ぶつかりチェック
                                            For kCnt = 0 To iFig
                                                '重心を通る線分が他の線分とぶつからないかチェック
                                                If Not (kCnt = iFig - 1 Or kCnt = iFig Or kCnt = 0) Then
                                                    dblBufX = stClcPoly(kCnt).ptX
                                                    dblBufY = stClcPoly(kCnt).ptY
                                                    iCrsFlg = 0
                                                    If Hairetsu.MyCal.JdgLineIntSec(dblSumX, dblSumY, dblBufX, dblBufY, dblX0, dblY0, dblX1, dblY1) = True Then
                                                        iCrsFlg = 1
                                                    End If
                                                    If Hairetsu.MyCal.JdgLineIntSec(dblSumX, dblSumY, dblBufX, dblBufY, dblX1, dblY1, dblX2, dblY2) = True Then
                                                        iCrsFlg = 1
                                                    End If
                                                    If Hairetsu.MyCal.JdgLineIntSec(dblSumX, dblSumY, dblBufX, dblBufY, dblX2, dblY2, dblX0, dblY0) = True Then
                                                        iCrsFlg = 1
                                                    End If
                                                    If iCrsFlg = 0 Then
                                                        dblAreaFlg = 1
                                                    End If
                                                End If
                                            Next

                                            If dblAreaFlg = 0 Then
                                                stTriAngleBak(iSlc).TopPnt = stClcPoly(iFig)
                                                stTriAngleBak(iSlc).BasePntA = stClcPoly(iFig - 1)
                                                stTriAngleBak(iSlc).BasePntB = stClcPoly(0)
                                            End If

                                        Else
                                            dblAreaFlg = 1
                                        End If
                                    Else

                                        dblX0 = stClcPoly(iTmp - 1).ptX
                                        dblY0 = stClcPoly(iTmp - 1).ptY

                                        dblX1 = stClcPoly(iTmp).ptX
                                        dblY1 = stClcPoly(iTmp).ptY

                                        dblX2 = stClcPoly(iTmp + 1).ptX
                                        dblY2 = stClcPoly(iTmp + 1).ptY

                                        dblSumX = (dblX0 + dblX1 + dblX2) / 3
                                        dblSumY = (dblY0 + dblY1 + dblY2) / 3

                                        stTriPoly(0).ptX = dblX0
                                        stTriPoly(0).ptY = dblY0
                                        stTriPoly(1).ptX = dblX1
                                        stTriPoly(1).ptY = dblY1
                                        stTriPoly(2).ptX = dblX2
                                        stTriPoly(2).ptY = dblY2
                                        dblSqr = AreaCal(stTriPoly)

                                        '３．三角形作成後　三角の面積＝ポリラインの面積だったら・・・
                                        If Math.Abs(dblOldArea - (dblTtlSqrBak - dblSqr)) < 0.1 Then
                                            '他線分ぶつかりチェック
                                            For kCnt = 0 To iFig
                                                '重心を通る線分が他の線分とぶつからないかチェック
                                                If Not (kCnt = iTmp - 1 Or kCnt = iTmp Or kCnt = iTmp + 1) Then
                                                    dblBufX = stClcPoly(kCnt).ptX
                                                    dblBufY = stClcPoly(kCnt).ptY
                                                    iCrsFlg = 0
                                                    If Hairetsu.MyCal.JdgLineIntSec(dblSumX, dblSumY, dblBufX, dblBufY, dblX0, dblY0, dblX1, dblY1) = True Then
                                                        iCrsFlg = 1
                                                    End If
                                                    If Hairetsu.MyCal.JdgLineIntSec(dblSumX, dblSumY, dblBufX, dblBufY, dblX1, dblY1, dblX2, dblY2) = True Then
                                                        iCrsFlg = 1
                                                    End If
                                                    If Hairetsu.MyCal.JdgLineIntSec(dblSumX, dblSumY, dblBufX, dblBufY, dblX2, dblY2, dblX0, dblY0) = True Then
                                                        iCrsFlg = 1
                                                    End If
                                                    If iCrsFlg = 0 Then
                                                        dblAreaFlg = 1
                                                    End If
                                                End If
                                            Next

                                            If dblAreaFlg = 0 Then
                                                stTriAngleBak(iSlc).TopPnt = stClcPoly(iTmp)
                                                stTriAngleBak(iSlc).BasePntA = stClcPoly(iTmp - 1)
                                                stTriAngleBak(iSlc).BasePntB = stClcPoly(iTmp + 1)
                                            End If

                                        Else
                                            dblAreaFlg = 1
                                        End If
                                    End If

                                End If
                            Next

                            If dblAreaFlg = 0 Then
                                '面積が一致した場合は、新図形を設定する
                                ReDim stClcBakPoly(iFig - 1)
                                iNewIndex = 0
                                Dim dblDst As Double
                                For jCnt = 0 To iFig

                                    If jCnt <> iTmp Then
                                        stClcBakPoly(iNewIndex) = stClcPoly(jCnt)
                                        iNewIndex += 1
                                    End If

                                Next
                                ReDim Preserve stClcBakPoly(iNewIndex - 1)
                                ' The working polygon of this attempt shrinks here; stStrtPoly is
                                ' not touched.
                                stClcPoly = stClcBakPoly

                                dblX0 = stTriAngleBak(iSlc).TopPnt.ptX
                                dblY0 = stTriAngleBak(iSlc).TopPnt.ptY
                                dblX1 = stTriAngleBak(iSlc).BasePntA.ptX
                                dblY1 = stTriAngleBak(iSlc).BasePntA.ptY
                                dblX2 = stTriAngleBak(iSlc).BasePntB.ptX
                                dblY2 = stTriAngleBak(iSlc).BasePntB.ptY
                                ' Scores the clipped triangle with MyCal.LineSegDst on its top
                                ' point and two base points and keeps the smallest score of the
                                ' attempt. The score is stored through CInt, which rounds to the
                                ' nearest integer with halves going to even, so scores less than
                                ' one apart can tie.
                                dblDst = Hairetsu.MyCal.LineSegDst(dblX0, dblY0, dblX1, dblY1, dblX2, dblY2)
                                If iMinLen > dblDst Then
                                    iMinLen = CInt(dblDst)
                                End If
                            End If
                        Else
                            ' The last triangle is stored without being scored, so it has no
                            ' effect on iMinLen.
                            stTriAngleBak(iLng).TopPnt = stClcPoly(0)
                            stTriAngleBak(iLng).BasePntA = stClcPoly(1)
                            stTriAngleBak(iLng).BasePntB = stClcPoly(2)
                        End If
                    Next

                    ' An attempt replaces the saved result only if its smallest value is larger
                    ' than every earlier attempt's. Because iSum starts at -1, the first attempt
                    ' is always kept, even when its minimum rounds to 0 or 1.
                    If iSum < iMinLen Then
                        iSum = iMinLen
                        ' Copies coordinate by coordinate into the shared stTriAngle, which was
                        ' sized to iLng + 1 slots above.
                        For iSlc = 0 To iLng
                            stTriAngle(iSlc).TopPnt.ptX = stTriAngleBak(iSlc).TopPnt.ptX
                            stTriAngle(iSlc).TopPnt.ptY = stTriAngleBak(iSlc).TopPnt.ptY
                            stTriAngle(iSlc).BasePntA.ptX = stTriAngleBak(iSlc).BasePntA.ptX
                            stTriAngle(iSlc).BasePntA.ptY = stTriAngleBak(iSlc).BasePntA.ptY
                            stTriAngle(iSlc).BasePntB.ptX = stTriAngleBak(iSlc).BasePntB.ptX
                            stTriAngle(iSlc).BasePntB.ptY = stTriAngleBak(iSlc).BasePntB.ptY
                        Next
                    End If
                Next
            End If

        Else 'if 点３点 then omit
            ' Exactly three points: the single triangle is the input itself, with no area or
            ' crossing test.
            ReDim stTriAngle(0)
            stTriAngle(0).TopPnt = stStrtPoly(0)
            stTriAngle(0).BasePntA = stStrtPoly(1)
            stTriAngle(0).BasePntB = stStrtPoly(2)
        End If
        '''''===================
    End Sub
    ''' <summary>
    ''' For each triangle, finds which vertex has the shortest perpendicular to the line through the
    ''' other two and rotates the triangle so that this vertex is TopPnt. It then stores the foot of
    ''' that perpendicular as Axis, the centroid as Focus, and the altitude and base lengths. Twice
    ''' the area equals base × height for every choice of base, so the shortest altitude belongs to
    ''' the longest side, and BasePntA–BasePntB ends up as the longest edge. It reads and rewrites
    ''' stTriAngle, so CalrevoMaine must have filled the array first.
    ''' </summary>
    Sub AxisMake()
        Dim iCnt As Integer
        Dim dblX0, dblY0, dblX1, dblY1, dblX2, dblY2 As Double
        Dim dblSlopeA0, dblSlopeA1 As Double
        Dim dblMinX, dblMinY, dblMinSqr, dblMinLng As Double
        Dim dblCrsPntX, dblCrsPntY As Double
        Dim dblcrsA, dblcrsB As Double


        '２０２０年１１月１９日
        '角度計算は不確定要素が多く、計算精度を決めるのが困難であったため廃止し、交点の内分点から算出する方法にした
        '求め方
        '交点を結んで垂線を求め、連立方程式を求め交点を求める

        For iCnt = 0 To UBound(stTriAngle)


            dblX0 = stTriAngle(iCnt).TopPnt.ptX
            dblY0 = stTriAngle(iCnt).TopPnt.ptY

            dblX1 = stTriAngle(iCnt).BasePntA.ptX
            dblY1 = stTriAngle(iCnt).BasePntA.ptY

            dblX2 = stTriAngle(iCnt).BasePntB.ptX
            dblY2 = stTriAngle(iCnt).BasePntB.ptY

            ' Foot of the perpendicular from the top point (x0, y0) onto the line through the
            ' base. The base has slope A0 = dy/dx, and the perpendicular has slope −dx/dy, held as
            ' A1 = dx/dy. Setting A0·x + crsB = −A1·x + crsA gives x = (crsA − crsB)/(A0 + A1).
            ' Example: base (0,0)–(2,2) and top (0,2) give A0 = A1 = 1, crsA = 2, crsB = 0 and the
            ' foot (1,1).
            If Math.Abs(dblX2 - dblX1) > 0 And Math.Abs(dblY2 - dblY1) > 0 Then
                dblSlopeA0 = (dblY2 - dblY1) / (dblX2 - dblX1)
                dblSlopeA1 = (dblX2 - dblX1) / (dblY2 - dblY1)

                dblcrsA = dblY0 + dblSlopeA1 * dblX0
                dblcrsB = dblY1 - dblSlopeA0 * dblX1

                If Math.Abs(dblSlopeA0 + dblSlopeA1) > 0 Then
                    dblMinX = (dblcrsA - dblcrsB) / (dblSlopeA0 + dblSlopeA1)
                    dblMinY = ((dblcrsA - dblcrsB) / (dblSlopeA0 + dblSlopeA1)) * dblSlopeA0 + dblcrsB
                End If
            ElseIf dblX2 - dblX1 = 0 Then
                ' Vertical base: the foot takes the base's x and the top's y.
                dblMinX = dblX2
                dblMinY = dblY0
            ElseIf dblY2 - dblY1 = 0 Then
                ' Horizontal base: the foot takes the top's x and the base's y.
                dblMinX = dblX0
                dblMinY = dblY2
            End If

            ' Squared height and squared base length for the current apex; the square roots are
            ' taken only at the end. In the example above, these are 2 and 8.
            dblMinSqr = (dblMinX - dblX0) ^ 2 + (dblMinY - dblY0) ^ 2
            dblMinLng = (dblY2 - dblY1) ^ 2 + (dblX2 - dblX1) ^ 2

            dblCrsPntX = dblMinX
            dblCrsPntY = dblMinY

            'point1
            dblX0 = stTriAngle(iCnt).BasePntA.ptX
            dblY0 = stTriAngle(iCnt).BasePntA.ptY

            dblX1 = stTriAngle(iCnt).TopPnt.ptX
            dblY1 = stTriAngle(iCnt).TopPnt.ptY

            dblX2 = stTriAngle(iCnt).BasePntB.ptX
            dblY2 = stTriAngle(iCnt).BasePntB.ptY

            ' Same construction with BasePntA as the apex and TopPnt–BasePntB as the base; here
            ' bases within 0.000001 of vertical or horizontal use the axis-aligned branches.
            If Math.Abs(dblX2 - dblX1) > 0.000001 And Math.Abs(dblY2 - dblY1) > 0.000001 Then
                dblSlopeA0 = (dblY2 - dblY1) / (dblX2 - dblX1)
                dblSlopeA1 = (dblX2 - dblX1) / (dblY2 - dblY1)

                dblcrsA = dblY0 + dblSlopeA1 * dblX0
                dblcrsB = dblY1 - dblSlopeA0 * dblX1

                If Math.Abs(dblSlopeA0 + dblSlopeA1) > 0.000001 Then
                    dblMinX = (dblcrsA - dblcrsB) / (dblSlopeA0 + dblSlopeA1)
                    dblMinY = ((dblcrsA - dblcrsB) / (dblSlopeA0 + dblSlopeA1)) * dblSlopeA0 + dblcrsB
                End If
            ElseIf Math.Abs(dblX2 - dblX1) <= 0.000001 Then
                dblMinX = dblX2
                dblMinY = dblY0

            ElseIf Math.Abs(dblY2 - dblY1) <= 0.000001 Then
                dblMinX = dblX0
                dblMinY = dblY2

            End If

            ' A strictly shorter altitude wins, and the triangle is rewritten with the old
            ' BasePntA as TopPnt and the old TopPnt as BasePntA, leaving BasePntB unchanged.
            If (dblMinX - dblX0) ^ 2 + (dblMinY - dblY0) ^ 2 < dblMinSqr Then

                dblMinSqr = (dblMinX - dblX0) ^ 2 + (dblMinY - dblY0) ^ 2
                dblMinLng = (dblY2 - dblY1) ^ 2 + (dblX2 - dblX1) ^ 2

                dblCrsPntX = dblMinX
                dblCrsPntY = dblMinY

                stTriAngle(iCnt).TopPnt.ptX = dblX0
                stTriAngle(iCnt).TopPnt.ptY = dblY0
                stTriAngle(iCnt).BasePntA.ptX = dblX1
                stTriAngle(iCnt).BasePntA.ptY = dblY1
                stTriAngle(iCnt).BasePntB.ptX = dblX2
                stTriAngle(iCnt).BasePntB.ptY = dblY2

            End If

            'point2
            dblX0 = stTriAngle(iCnt).BasePntB.ptX
            ' Third apex, BasePntB, read after any rotation above, so its base is whichever two
            ' vertices now sit in TopPnt and BasePntA; in this way all three vertices are compared
            ' against the best so far.
            dblY0 = stTriAngle(iCnt).BasePntB.ptY

            dblX1 = stTriAngle(iCnt).TopPnt.ptX
            dblY1 = stTriAngle(iCnt).TopPnt.ptY

            dblX2 = stTriAngle(iCnt).BasePntA.ptX
            dblY2 = stTriAngle(iCnt).BasePntA.ptY

            If Math.Abs(dblX2 - dblX1) > 0.000001 And Math.Abs(dblY2 - dblY1) > 0.000001 Then
                dblSlopeA0 = (dblY2 - dblY1) / (dblX2 - dblX1)
                dblSlopeA1 = (dblX2 - dblX1) / (dblY2 - dblY1)

                dblcrsA = dblY0 + dblSlopeA1 * dblX0
                dblcrsB = dblY1 - dblSlopeA0 * dblX1

                If Math.Abs(dblSlopeA0 + dblSlopeA1) > 0.000001 Then

                    dblMinX = (dblcrsA - dblcrsB) / (dblSlopeA0 + dblSlopeA1)
                    dblMinY = ((dblcrsA - dblcrsB) / (dblSlopeA0 + dblSlopeA1)) * dblSlopeA0 + dblcrsB
                End If
            ElseIf Math.Abs(dblX2 - dblX1) <= 0.000001 Then
                dblMinX = dblX2
                dblMinY = dblY0
            ElseIf Math.Abs(dblY2 - dblY1) <= 0.000001 Then
                dblMinX = dblX0
                dblMinY = dblY2
            End If

            ' If this apex wins, BasePntB becomes TopPnt, the previous TopPnt becomes BasePntA and
            ' the previous BasePntA becomes BasePntB.
            If (dblMinX - dblX0) ^ 2 + (dblMinY - dblY0) ^ 2 < dblMinSqr Then
                dblMinSqr = (dblMinX - dblX0) ^ 2 + (dblMinY - dblY0) ^ 2
                dblMinLng = (dblY2 - dblY1) ^ 2 + (dblX2 - dblX1) ^ 2

                dblCrsPntX = dblMinX
                dblCrsPntY = dblMinY

                stTriAngle(iCnt).TopPnt.ptX = dblX0
                stTriAngle(iCnt).TopPnt.ptY = dblY0
                stTriAngle(iCnt).BasePntA.ptX = dblX1
                stTriAngle(iCnt).BasePntA.ptY = dblY1
                stTriAngle(iCnt).BasePntB.ptX = dblX2
                stTriAngle(iCnt).BasePntB.ptY = dblY2
            End If

            ' Axis is taken from the saved crossing point rather than the last one computed, since
            ' the later apexes may have lost the comparison.
            stTriAngle(iCnt).Axis.ptX = dblCrsPntX
            stTriAngle(iCnt).Axis.ptY = dblCrsPntY

            ' Focus is the centroid, the average of the three final vertices, which no rotation
            ' changes.
            stTriAngle(iCnt).Focus.ptX = (stTriAngle(iCnt).TopPnt.ptX + stTriAngle(iCnt).BasePntA.ptX + stTriAngle(iCnt).BasePntB.ptX) / 3
            stTriAngle(iCnt).Focus.ptY = (stTriAngle(iCnt).TopPnt.ptY + stTriAngle(iCnt).BasePntA.ptY + stTriAngle(iCnt).BasePntB.ptY) / 3
            ' The height is the square root of the shortest squared altitude, and BaseLng the
            ' length of the side opposite it; for the example above, these are √2 and √8, whose
            ' product of 4 is twice the triangle's area.
            stTriAngle(iCnt).height = Math.Sqrt(dblMinSqr)
            stTriAngle(iCnt).BaseLng = Math.Sqrt(dblMinLng)
        Next
    End Sub
    ''' <summary>
    ''' Computes the line end points and text anchor positions of a table with one content row per
    ''' triangle and writes them into stTable. Horizontal positions are multiples of a third of
    ''' siTxtTypeW and vertical ones of a third of siTxtTypeH, and the table grows downward from y =
    ''' 0. An iHyouType of 1 gives a three-column layout with an optional title row; any other value
    ''' gives five columns and two total rows. Nothing is drawn here.
    ''' </summary>
    Sub TableMake(ACADflg As Boolean)
        Dim tyu, iCnt, iLin As Integer
        Dim siTxt3W, siTxt3H As Double
        Dim siLinDst, siAcadFlg As Single
        ' All positions below are in these one-third units: rows are 4 units tall and the table is
        ' 104 units wide. Text sits 3.6 units below the top of its row, which is 0.4 units above
        ' the row's bottom line.
        siTxt3W = siTxtTypeW / 3
        siTxt3H = siTxtTypeH / 3
        ' AutoCAD output raises every text position by 0.15 of the text height.
        If ACADflg Then
            siAcadFlg = CSng(siTxtTypeH * 0.15)
        Else
            siAcadFlg = 0
        End If
        '必要行数＝３角数＋項目行〈その他、枠等の行数〉

        tyu = UBound(stTriAngle)



        ' Three-column layout with dividers at 0, 12, 78 and 104.
        If iHyouType = 1 Then
            ' A non-empty sHyouName adds a title row at the top; siLinDst, which is 0 or 1, shifts
            ' every later row and the inner columns down by that many rows.
            If sHyouName = "" Then
                siLinDst = 0
            Else
                siLinDst = 1
            End If
            ' Rows = heading row + one row per triangle (tyu + 1) + total row + optional title
            ' row. Example: four triangles with a title give 1 + 3 + 2 + 1 = 7 rows, bounded by
            ' eight horizontal lines with indices 0 to 7.
            iLin = CInt(1 + tyu + 2 + siLinDst)
            ReDim stTable.Rows(iLin)
            ReDim stTable.Columns(3)
            ReDim stTable.TopMdsPst(2)
            ReDim stTable.CntnsPst(tyu, 2)
            ReDim stTable.BtmSum1Pst(1)
            ' Horizontal rule i runs the full width at y = −4i; rule 0 is the top edge and rule
            ' iLin the bottom edge.
            For iCnt = 0 To iLin
                stTable.Rows(iCnt).StPoint.ptX = 0 * siTxt3W
                stTable.Rows(iCnt).StPoint.ptY = -4 * iCnt * siTxt3H
                stTable.Rows(iCnt).EnPoint.ptX = 104 * siTxt3W
                stTable.Rows(iCnt).EnPoint.ptY = -4 * iCnt * siTxt3H
            Next
            stTable.Columns(0).StPoint.ptX = 0
            stTable.Columns(0).StPoint.ptY = 0
            stTable.Columns(0).EnPoint.ptX = 0
            stTable.Columns(0).EnPoint.ptY = -4 * iLin * siTxt3H
            stTable.Columns(1).StPoint.ptX = 12 * siTxt3W
            ' The inner columns start below the title row, so the title spans the full width.
            stTable.Columns(1).StPoint.ptY = -4 * siLinDst * siTxt3H
            stTable.Columns(1).EnPoint.ptX = 12 * siTxt3W
            ' The divider at 12 stops one row short of the bottom, so the first two cells of the
            ' total row merge, while the divider at 78 runs to the bottom and keeps the last cell
            ' separate.
            stTable.Columns(1).EnPoint.ptY = (-4 * iLin + 4) * siTxt3H
            stTable.Columns(2).StPoint.ptX = 78 * siTxt3W
            stTable.Columns(2).StPoint.ptY = -4 * siLinDst * siTxt3H
            stTable.Columns(2).EnPoint.ptX = 78 * siTxt3W
            stTable.Columns(2).EnPoint.ptY = -4 * iLin * siTxt3H

            stTable.Columns(3).StPoint.ptX = 104 * siTxt3W
            stTable.Columns(3).StPoint.ptY = 0
            stTable.Columns(3).EnPoint.ptX = 104 * siTxt3W
            stTable.Columns(3).EnPoint.ptY = -4 * iLin * siTxt3H
            ' Title text anchor in the top row; it is set even when there is no title.
            stTable.MidashPst.ptX = 3 * siTxt3W
            stTable.MidashPst.ptY = -3.6 * siTxt3H + siAcadFlg

            stTable.TopMdsPst(0).ptX = 3 * siTxt3W
            ' The heading texts sit in the first row after the optional title, at x = 3, 18 and
            ' 82, just right of the lines at 0, 12 and 78.
            stTable.TopMdsPst(0).ptY = -3.6 * siTxt3H - 4 * siLinDst * siTxt3H + siAcadFlg
            stTable.TopMdsPst(1).ptX = 18 * siTxt3W
            stTable.TopMdsPst(1).ptY = -3.6 * siTxt3H - 4 * siLinDst * siTxt3H + siAcadFlg
            stTable.TopMdsPst(2).ptX = 82 * siTxt3W
            stTable.TopMdsPst(2).ptY = -3.6 * siTxt3H - 4 * siLinDst * siTxt3H + siAcadFlg

            For iCnt = 0 To tyu
                stTable.CntnsPst(iCnt, 0).ptX = 5 * siTxt3W
                ' Triangle i goes in row 1 + i, plus the title row if there is one, at y = −4 − 4i
                ' − 3.6. Example with no title: triangle 0 sits at −7.6 and triangle 1 at −11.6,
                ' in thirds of the text height.
                stTable.CntnsPst(iCnt, 0).ptY = ((-4 - 4 * iCnt) - 3.6) * siTxt3H - 4 * siLinDst * siTxt3H + siAcadFlg
                stTable.CntnsPst(iCnt, 1).ptX = 18 * siTxt3W
                stTable.CntnsPst(iCnt, 1).ptY = ((-4 - 4 * iCnt) - 3.6) * siTxt3H - 4 * siLinDst * siTxt3H + siAcadFlg
                stTable.CntnsPst(iCnt, 2).ptX = 82 * siTxt3W
                stTable.CntnsPst(iCnt, 2).ptY = ((-4 - 4 * iCnt) - 3.6) * siTxt3H - 4 * siLinDst * siTxt3H + siAcadFlg
            Next

            stTable.BtmSum1Pst(0).ptX = 28 * siTxt3W
            ' The total row's texts sit 0.4 units above the bottom rule at −4·iLin.
            stTable.BtmSum1Pst(0).ptY = (-4 * (iLin) + 0.4) * siTxt3H + siAcadFlg
            stTable.BtmSum1Pst(1).ptX = 82 * siTxt3W
            stTable.BtmSum1Pst(1).ptY = (-4 * (iLin) + 0.4) * siTxt3H + siAcadFlg

        Else
            ' Five-column layout: a heading row, one row per triangle and two total rows, with no
            ' title row. Example: two triangles give iLin = 1 + 1 + 2 + 1 = 5.
            iLin = 1 + tyu + 2 + 1
            ReDim stTable.Rows(iLin)
            ReDim stTable.Columns(5)
            ReDim stTable.TopMdsPst(4)
            ReDim stTable.CntnsPst(tyu, 4)
            ReDim stTable.BtmSum1Pst(1)
            ReDim stTable.BtmSum2Pst(1)
            For iCnt = 0 To iLin
                stTable.Rows(iCnt).StPoint.ptX = 0 * siTxt3W
                stTable.Rows(iCnt).StPoint.ptY = -4 * iCnt * siTxt3H
                stTable.Rows(iCnt).EnPoint.ptX = 104 * siTxt3W
                stTable.Rows(iCnt).EnPoint.ptY = -4 * iCnt * siTxt3H
            Next
            stTable.Columns(0).StPoint.ptX = 0
            stTable.Columns(0).StPoint.ptY = 0
            stTable.Columns(0).EnPoint.ptX = 0
            stTable.Columns(0).EnPoint.ptY = -4 * iLin * siTxt3H
            ' The dividers at 12, 32 and 52 stop two rows above the bottom, so both total rows
            ' span the first four cells; the lines at 0, 78 and 104 run the full height.
            stTable.Columns(1).StPoint.ptX = 12 * siTxt3W
            stTable.Columns(1).StPoint.ptY = 0
            stTable.Columns(1).EnPoint.ptX = 12 * siTxt3W
            stTable.Columns(1).EnPoint.ptY = (-4 * iLin + 8) * siTxt3H
            stTable.Columns(2).StPoint.ptX = 32 * siTxt3W
            stTable.Columns(2).StPoint.ptY = 0
            stTable.Columns(2).EnPoint.ptX = 32 * siTxt3W
            stTable.Columns(2).EnPoint.ptY = (-4 * iLin + 8) * siTxt3H
            stTable.Columns(3).StPoint.ptX = 52 * siTxt3W
            stTable.Columns(3).StPoint.ptY = 0
            stTable.Columns(3).EnPoint.ptX = 52 * siTxt3W
            stTable.Columns(3).EnPoint.ptY = (-4 * iLin + 8) * siTxt3H
            stTable.Columns(4).StPoint.ptX = 78 * siTxt3W
            stTable.Columns(4).StPoint.ptY = 0
            stTable.Columns(4).EnPoint.ptX = 78 * siTxt3W
            stTable.Columns(4).EnPoint.ptY = -4 * iLin * siTxt3H
            stTable.Columns(5).StPoint.ptX = 104 * siTxt3W
            stTable.Columns(5).StPoint.ptY = 0
            stTable.Columns(5).EnPoint.ptX = 104 * siTxt3W
            stTable.Columns(5).EnPoint.ptY = -4 * iLin * siTxt3H

            stTable.TopMdsPst(0).ptX = 3 * siTxt3W
            ' The headings sit in row 0 at x = 3, 15, 35, 56 and 82, each just right of a divider.
            stTable.TopMdsPst(0).ptY = -3.6 * siTxt3H + siAcadFlg
            stTable.TopMdsPst(1).ptX = 15 * siTxt3W
            stTable.TopMdsPst(1).ptY = -3.6 * siTxt3H + siAcadFlg
            stTable.TopMdsPst(2).ptX = 35 * siTxt3W
            stTable.TopMdsPst(2).ptY = -3.6 * siTxt3H + siAcadFlg
            stTable.TopMdsPst(3).ptX = 56 * siTxt3W
            stTable.TopMdsPst(3).ptY = -3.6 * siTxt3H + siAcadFlg
            stTable.TopMdsPst(4).ptX = 82 * siTxt3W
            stTable.TopMdsPst(4).ptY = -3.6 * siTxt3H + siAcadFlg

            For iCnt = 0 To tyu
                stTable.CntnsPst(iCnt, 0).ptX = 5 * siTxt3W
                ' Same row formula as in the three-column layout, without the title shift.
                stTable.CntnsPst(iCnt, 0).ptY = ((-4 - 4 * iCnt) - 3.6) * siTxt3H + siAcadFlg
                stTable.CntnsPst(iCnt, 1).ptX = 15 * siTxt3W
                stTable.CntnsPst(iCnt, 1).ptY = ((-4 - 4 * iCnt) - 3.6) * siTxt3H + siAcadFlg
                stTable.CntnsPst(iCnt, 2).ptX = 35 * siTxt3W
                stTable.CntnsPst(iCnt, 2).ptY = ((-4 - 4 * iCnt) - 3.6) * siTxt3H + siAcadFlg
                stTable.CntnsPst(iCnt, 3).ptX = 56 * siTxt3W
                stTable.CntnsPst(iCnt, 3).ptY = ((-4 - 4 * iCnt) - 3.6) * siTxt3H + siAcadFlg
                stTable.CntnsPst(iCnt, 4).ptX = 82 * siTxt3W
                stTable.CntnsPst(iCnt, 4).ptY = ((-4 - 4 * iCnt) - 3.6) * siTxt3H + siAcadFlg
            Next

            stTable.BtmSum1Pst(0).ptX = 28 * siTxt3W
            ' The first total row is row iLin − 1, so its text sits 0.4 units above rule iLin − 1;
            ' for iLin = 5, that is y = −15.6.
            stTable.BtmSum1Pst(0).ptY = (-4 * (iLin - 1) + 0.4) * siTxt3H + siAcadFlg
            stTable.BtmSum1Pst(1).ptX = 82 * siTxt3W
            stTable.BtmSum1Pst(1).ptY = (-4 * (iLin - 1) + 0.4) * siTxt3H + siAcadFlg
            stTable.BtmSum2Pst(0).ptX = 28 * siTxt3W
            ' The second total row is the last one, at y = −4·iLin + 0.4, which is −19.6 for iLin
            ' = 5.
            stTable.BtmSum2Pst(0).ptY = (-4 * (iLin) + 0.4) * siTxt3H + siAcadFlg
            stTable.BtmSum2Pst(1).ptX = 82 * siTxt3W
            stTable.BtmSum2Pst(1).ptY = (-4 * (iLin) + 0.4) * siTxt3H + siAcadFlg
        End If
    End Sub
End Module
