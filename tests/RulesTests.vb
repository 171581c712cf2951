Imports System.IO

''' <summary>
''' Rules that the jobs rest on: the geometry of the cut and of the labels, the shortest height,
''' and the exchange file's fallbacks.
''' </summary>
Public Class RulesTests
    Private Shared Function P(x As Double, y As Double) As Hairetsu.Point
        Return New Hairetsu.Point With {.ptX = x, .ptY = y}
    End Function

    <Fact>
    Sub SegmentsCrossingDistancesAndLabelDirections()
        Dim cal As New CalWork
        Assert.True(cal.JdgLineIntSec(0, 0, 10, 10, 0, 10, 10, 0))
        ' Meeting at an end counts; lying parallel, or crossing only beyond an end, does not.
        Assert.True(cal.JdgLineIntSec(0, 0, 10, 10, 10, 10, 20, 0))
        Assert.False(cal.JdgLineIntSec(0, 0, 10, 0, 0, 1, 10, 1))
        Assert.False(cal.JdgLineIntSec(0, 0, 4, 4, 0, 10, 10, 0))

        Assert.Equal(3, cal.LineSegDst(5, 3, 0, 0, 10, 0), 9)
        Assert.Equal(5, cal.LineSegDst(13, 4, 0, 0, 10, 0), 9)

        Dim v = cal.AxisToUnitC(1, 1, 4, 5)
        Assert.Equal({0.6, 0.8}, {v.amtX, v.amtY})
        Dim n = cal.NormalVectorLC(v)
        Assert.Equal({-0.8, 0.6}, {n.amtX, n.amtY})
    End Sub

    <Fact>
    Sub HeightStandsOnTheLongestSide()
        Hairetsu.stTriAngle = {New Hairetsu.Triangle With {.TopPnt = P(0, 0), .BasePntA = P(4, 0), .BasePntB = P(0, 3)}}
        AxisMake()

        Dim t = Hairetsu.stTriAngle(0)
        Assert.Equal(5, t.BaseLng, 9)
        Assert.Equal(2.4, t.height, 9)
        Assert.Equal(P(0, 0), t.TopPnt)
        Assert.Equal(1.44, t.Axis.ptX, 9)
        Assert.Equal(1.92, t.Axis.ptY, 9)
    End Sub

    ''' <summary>
    ''' An arrow whose hollow corner lies inside the ear of the corner farthest from the origin: that
    ''' ear must not be cut, in either search.
    ''' </summary>
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Sub HollowCornerIsNotCutAcross(random As Boolean)
        Dim arrow = {P(0, 0), P(20000, 0), P(20000, 20000), P(0, 20000), P(15000, 10000)}
        Hairetsu.stStrtPoly = arrow.ToArray()
        Hairetsu.bRndmMode = random
        CalrevoMaine()
        AxisMake()

        Assert.Equal(3, Hairetsu.stTriAngle.Length)
        Assert.Equal(250000000.0, Hairetsu.stTriAngle.Sum(Function(t) t.BaseLng * t.height / 2), 3)
        Assert.All(Hairetsu.stTriAngle, Sub(t) Assert.Subset(arrow.ToHashSet(), {t.TopPnt, t.BasePntA, t.BasePntB}.ToHashSet()))
    End Sub

    ''' <summary>A strip 1 high, whose triangles' heights all round to 1 or less.</summary>
    <Fact>
    Sub RandomSearchCutsAThinStrip()
        Hairetsu.stStrtPoly = {P(0, 0), P(10000, 0), P(10000, 1), P(0, 1)}
        Hairetsu.bRndmMode = True
        CalrevoMaine()
        AxisMake()

        Assert.Equal(10000.0, Hairetsu.stTriAngle.Sum(Function(t) t.BaseLng * t.height / 2), 3)
    End Sub

    <Fact>
    Sub WithoutAnHsLineGroupFifteenIsFullSize()
        Dim name = NewFile()
        File.WriteAllLines(name, File.ReadAllLines(name).Where(Function(l) Not l.StartsWith("hs")).Select(Function(l) If(l = "lg0", "lgf", l)))
        Open(name).Close()
        Assert.Equal(1.0, Hairetsu.iScale)
    End Sub
End Class
