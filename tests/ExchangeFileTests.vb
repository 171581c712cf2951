Imports System.IO

Public Class ExchangeFileTests
    <Fact>
    Sub StartReadsSettingsSizesAndPoints()
        Using f = Open(NewFile())
            Assert.Equal(3D, f.nudTxtType.Value)
            Assert.Equal(1D, f.nudLnType.Value)
            Assert.Equal(0.01, Hairetsu.iScale)
            Assert.Equal(6, Hairetsu.stStrtPoly.Length)
            Assert.Equal(10000.0, Hairetsu.stStrtPoly(4).ptX)
            Assert.Equal(20000.0, Hairetsu.stStrtPoly(4).ptY)
        End Using
    End Sub

    <Fact>
    Sub FixedSearchWritesTrianglesLabelsAndTableBack()
        Dim name = NewFile()
        Dim f = Open(name)
        Dim answers = Run(f)

        Assert.Empty(answers.Messages)
        Assert.True(f.IsDisposed)
        Assert.Equal(4, Hairetsu.stTriAngle.Length)
        Assert.Equal(400000000.0, Hairetsu.stTriAngle.Sum(Function(t) t.BaseLng * t.height / 2), 3)

        Dim lines = File.ReadAllLines(name)
        Assert.Equal("lg0", lines(0))
        Dim at = Array.IndexOf(lines, "hp6   0 20000") + 1
        Assert.Equal({"lc1", "cn3"}, lines.Skip(at).Take(2))
        For i = 0 To 3
            Dim block = lines.Skip(at + 2 + 10 * i).Take(10).ToArray()
            Assert.Equal("lt1", block(0))
            Dim base = Numbers(block(3))
            Dim top = Numbers(block(1)).Take(2).ToArray()
            Assert.Equal(top, Numbers(block(2)).Take(2))
            Assert.Equal({base(0), base(1)}, Numbers(block(1)).Skip(2))
            Assert.StartsWith("ch ", block(4))
            Assert.Equal(CStr(i + 1), Text(block(5)))
            ' Text type 3 is 3 high: the circle's radius is 0.6 × 3 / (1/100).
            Assert.Equal(180.0, Numbers(block(6))(2), 6)
            Assert.Equal("lt4", block(7))
            ' The height line runs from the apex square onto the base.
            Dim h = Numbers(block(8))
            Assert.Equal(top, h.Take(2))
            Assert.Equal(0, (h(2) - h(0)) * (base(2) - base(0)) + (h(3) - h(1)) * (base(3) - base(1)), 3)
            Assert.Equal(0, (h(2) - base(0)) * (base(3) - base(1)) - (h(3) - base(1)) * (base(2) - base(0)), 3)
            Assert.StartsWith("ch ", block(9))
        Next

        Dim table = lines.Skip(at + 42).ToArray()
        Assert.Equal("lt1", table(0))
        Assert.Equal("#", table.Last())
        Dim total = Text(table(table.Length - 2))
        Assert.Equal("合計", Text(table(table.Length - 3)))
        Assert.Equal("399.93", total)
    End Sub

    <Fact>
    Sub RandomSearchCutsTheWholeOutline()
        Dim f = Open(NewFile())
        f.chkRndm.Checked = True
        Dim answers = Run(f)

        Assert.Empty(answers.Messages)
        Assert.Equal(4, Hairetsu.stTriAngle.Length)
        Assert.Equal(400000000.0, Hairetsu.stTriAngle.Sum(Function(t) t.BaseLng * t.height / 2), 3)
        Dim corners = Hairetsu.stStrtPoly.ToList()
        Assert.Equal(6, corners.Count)
        Assert.All(Hairetsu.stTriAngle, Sub(t) Assert.Subset(corners.ToHashSet(), {t.TopPnt, t.BasePntA, t.BasePntB}.ToHashSet()))
    End Sub

    <Fact>
    Sub TooFewPointsEndsTheProgram()
        Dim name = NewFile({"0 0", "1000 0"})
        Dim before = File.ReadAllText(name)
        Dim f = Open(name)
        Dim answers = Run(f)

        Assert.Equal({"入力点が不足しています。" & vbCrLf & "処理を中止します。"}, answers.Messages)
        Assert.True(f.IsDisposed)
        Assert.Equal(before, File.ReadAllText(name))
    End Sub
End Class
