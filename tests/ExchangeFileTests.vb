Imports System.IO

''' <summary>
''' Each test opens Form1 on a fresh copy of the sample file, then checks the results in Hairetsu's
''' shared fields and in the file that the run writes back.
''' </summary>
Public Class ExchangeFileTests
    <Fact>
    Sub StartReadsSettingsSizesAndPoints()
        ' Closing at once is enough, because the settings, scale and six corners are already read
        ' while Form1 starts.
        Dim f = Open(NewFile())
        f.Close()
        Assert.Equal(3D, f.nudTxtType.Value)
        Assert.Equal(1D, f.nudLnType.Value)
        Assert.Equal(0.01, Hairetsu.iScale)
        Assert.Equal(6, Hairetsu.stStrtPoly.Length)
        ' Index 4 is the fifth corner, at (10000, 20000).
        Assert.Equal(10000.0, Hairetsu.stStrtPoly(4).ptX)
        Assert.Equal(20000.0, Hairetsu.stStrtPoly(4).ptY)
    End Sub

    <Fact>
    Sub FixedSearchWritesTrianglesLabelsAndTableBack()
        Dim name = NewFile()
        Dim f = Open(name)
        ' Run returns the Dialogs that answered, so empty Messages means no message box appeared.
        Dim answers = Run(f)

        Assert.Empty(answers.Messages)
        Assert.True(f.IsDisposed)
        Assert.Equal(4, Hairetsu.stTriAngle.Length)
        ' The areas of the four triangles, each base × height / 2, must add up to the outline's
        ' 400000000 in file units, to 3 decimals.
        Assert.Equal(400000000.0, Hairetsu.stTriAngle.Sum(Function(t) t.BaseLng * t.height / 2), 3)

        Dim lines = File.ReadAllLines(name)
        Assert.Equal("lg0", lines(0))
        ' The written records start just after the hp6 line, with lc1 and cn3 first.
        Dim at = Array.IndexOf(lines, "hp6   0 20000") + 1
        Assert.Equal({"lc1", "cn3"}, lines.Skip(at).Take(2))
        For i = 0 To 3
            ' Each triangle is 10 lines: lt1, the two sides from the apex (the first ends at the
            ' base's start), the base, a text, the number, the circle, lt4, the height line and a
            ' last text.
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
            ' A zero dot product means the height line is square to the base.
            Assert.Equal(0, (h(2) - h(0)) * (base(2) - base(0)) + (h(3) - h(1)) * (base(3) - base(1)), 3)
            ' A zero cross product means the height line's end lies on the base's line.
            Assert.Equal(0, (h(2) - base(0)) * (base(3) - base(1)) - (h(3) - base(1)) * (base(2) - base(0)), 3)
            Assert.StartsWith("ch ", block(9))
        Next

        ' 42 skips lc1, cn3 and the 4 blocks of 10 lines.
        Dim table = lines.Skip(at + 42).ToArray()
        Assert.Equal("lt1", table(0))
        Assert.Equal("#", table.Last())
        ' The table ends with "#", the total text just before it, and 合計 before that.
        Dim total = Text(table(table.Length - 2))
        Assert.Equal("合計", Text(table(table.Length - 3)))
        Assert.Equal("399.93", total)
    End Sub

    ''' <summary>
    ''' Each layout and number setting: the base label of the 30 m × 10 m triangle (number 2), the
    ''' table's row lines, and texts that the table must hold.
    ''' </summary>
    <Theory>
    <InlineData(1, "敷地求積表", 2, False, "30000", 8, "敷地求積表|番号|計算式(m)|面積(㎡)|22.36 × 8.94 / 2 ＝|99.95|合計|399.93")>
    <InlineData(1, "", 0, False, "30000", 7, "番号|計算式(m)|面積(㎡)|22 × 9 / 2 ＝|99|合計|398")>
    <InlineData(0, "", 3, True, "30.000", 8, "番号|底辺(m)|高さ(m)|倍面積(㎡)|面積(㎡)|30.000|10.000|300.000|150.000|合計(㎡)|敷地面積|400.00㎡")>
    Sub TableLayoutsAndNumberSettings(layout As Integer, title As String, decimals As Integer, metres As Boolean, baseLabel As String, rowLines As Integer, texts As String)
        Dim name = NewFile()
        Dim f = Open(name)
        ' Both buttons are set, so only the chosen layout stays checked.
        f.rdoHyou1.Checked = layout = 1
        f.rdoHyou0.Checked = layout = 0
        f.txtHyouName.Text = title
        f.nudDecimal.Value = decimals
        f.chkMunit.Checked = metres
        Dim answers = Run(f)

        Assert.Empty(answers.Messages)
        Dim lines = File.ReadAllLines(name)
        ' Adding 2 skips lc1 and cn3, so at + 10 is the second block and + 4 its base label.
        Dim at = Array.LastIndexOf(lines, "lc1") + 2
        Assert.Equal(baseLabel, Text(lines(at + 10 + 4)))
        ' Here 40 is enough because at already skips the two header lines.
        Dim table = lines.Skip(at + 40).ToArray()
        Dim tableTexts = table.Where(Function(l) l.StartsWith("ch ")).Select(Function(l) Text(l)).ToHashSet()
        ' The table's texts and the listed ones are compared as sets, so order and repeats don't
        ' count.
        Assert.Subset(tableTexts, texts.Split("|"c).ToHashSet())
        Assert.Equal(title <> "", tableTexts.Contains("敷地求積表"))
        ' Row lines are the records with four numbers whose two y values are equal, which makes
        ' them horizontal.
        Assert.Equal(rowLines, table.Select(Function(l) Numbers(l)).Count(Function(n) n.Length = 4 AndAlso n(1) = n(3)))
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
        ' Every triangle's points must be corners of the outline, so the search adds no new
        ' points.
        Assert.All(Hairetsu.stTriAngle, Sub(t) Assert.Subset(corners.ToHashSet(), {t.TopPnt, t.BasePntA, t.BasePntB}.ToHashSet()))
    End Sub

    <Fact>
    Sub TooFewPointsEndsTheProgram()
        ' An outline of only two points.
        Dim name = NewFile({"0 0", "1000 0"})
        Dim before = File.ReadAllText(name)
        Dim f = Open(name)
        Dim answers = Run(f)
        ' Under mono, Application.Exit leaves a quit message for the next message loop of this
        ' process; the program would end with it, the tests go on without it.
        Application.DoEvents()

        Assert.Equal({"入力点が不足しています。" & vbCrLf & "処理を中止します。"}, answers.Messages)
        Assert.True(f.IsDisposed)
        ' The file is left exactly as it was before the run.
        Assert.Equal(before, File.ReadAllText(name))
    End Sub
End Class
