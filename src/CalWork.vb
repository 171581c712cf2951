''' <summary>
''' Plane geometry for the triangulation and the label placement.
''' </summary>
Public Class CalWork
    Structure Vector
        Dim amtX As Double
        Dim amtY As Double
    End Structure

    ''' <summary>
    ''' Whether segment (x1,y1)-(x2,y2) meets segment (x3,y3)-(x4,y4). Touching counts, so a segment
    ''' that leaves a triangle through one of its corners meets the edges there.
    ''' </summary>
    Public Function JdgLineIntSec(x1 As Double, y1 As Double, x2 As Double, y2 As Double, x3 As Double, y3 As Double, x4 As Double, y4 As Double) As Boolean
        Dim ta, tb, tc, td As Double
        ta = (x3 - x4) * (y1 - y3) + (y3 - y4) * (x3 - x1)
        tb = (x3 - x4) * (y2 - y3) + (y3 - y4) * (x3 - x2)
        tc = (x1 - x2) * (y3 - y1) + (y1 - y2) * (x1 - x3)
        td = (x1 - x2) * (y4 - y1) + (y1 - y2) * (x1 - x4)
        JdgLineIntSec = ta * tb <= 0 And tc * td <= 0
    End Function

    ''' <summary>
    ''' Distance from point (x0,y0) to the segment (x1,y1)-(x2,y2).
    ''' </summary>
    Public Function LineSegDst(x0 As Double, y0 As Double, x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Double
        Dim dx, dy, t As Double
        dx = x2 - x1
        dy = y2 - y1
        If dx = 0 And dy = 0 Then
            t = 0
        Else
            t = Math.Max(0, Math.Min(1, ((x0 - x1) * dx + (y0 - y1) * dy) / (dx * dx + dy * dy)))
        End If
        LineSegDst = Math.Sqrt((x1 + t * dx - x0) ^ 2 + (y1 + t * dy - y0) ^ 2)
    End Function

    ''' <summary>
    ''' Unit vector from (x1,y1) towards (x2,y2); (0,0) for two equal points.
    ''' </summary>
    Public Function AxisToUnitC(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Vector
        Dim dLng As Double = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
        If dLng > 0 Then
            AxisToUnitC.amtX = (x2 - x1) / dLng
            AxisToUnitC.amtY = (y2 - y1) / dLng
        End If
    End Function

    ''' <summary>
    ''' The vector turned a quarter turn counter-clockwise.
    ''' </summary>
    Public Function NormalVectorLC(v As Vector) As Vector
        NormalVectorLC.amtX = -v.amtY
        NormalVectorLC.amtY = v.amtX
    End Function
End Class
