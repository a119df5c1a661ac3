''' <summary>
''' DXF の読込み（Form1 の「開く」）と保存（「保存」）のテスト。
''' </summary>
<TestFixture>
Public Class DxfTests

    ''' <summary>
    ''' Tests DXF reading, saving and polyline conversion by running the real readers on small files
    ''' written into a temporary folder. Each test writes entities with WriteDxf or Polyline, calls
    ''' readDxf_new, and checks the returned summary text (co) and total length (ll). Element checks
    ''' go through Elements, which formats the shared globals ec and dxfElem, so they only reflect
    ''' the most recent read. The smoothing setting that readPolyline reads is written through
    ''' SetSmorthing and put back by a second TearDown. Rules_GeometryNumbersAndGrouping calls the
    ''' geometry and formatting helpers directly.
    ''' </summary>
    Private work As String

    <SetUp>
    Public Sub SetUp()
        ' The GUID gives every test its own folder, so files from one test never meet another's.
        work = Path.Combine(Path.GetTempPath(), "dxftest-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(work)
    End Sub

    <TearDown>
    Public Sub TearDown()
        ' The recursive delete also removes the saved.dxf, many.dxf and hidden ".dxf" folder that
        ' some tests create.
        Directory.Delete(work, True)
    End Sub

    ''' <summary>ENTITIES セクションだけの DXF を書き、そのパスを返す。</summary>
    Private Function WriteDxf(ByVal name As String, ByVal ParamArray entities As String()) As String
        Dim fname As String = Path.Combine(work, name)
        Dim lines As New List(Of String)(New String() {"  0", "SECTION", "  2", "ENTITIES"})
        ' Each entity gets its own "  0" code line, and "|" separates the code and value lines.
        ' For example, "POINT|  8|0" becomes the lines "  0", "POINT", "  8", "0".
        For Each ent As String In entities
            lines.Add("  0")
            lines.AddRange(ent.Split("|"c))
        Next
        ' ENDSEC and EOF close the file. Open_ReadsTheLastEntityOfAFileWithoutEof builds its file
        ' without them.
        lines.AddRange(New String() {"  0", "ENDSEC", "  0", "EOF"})
        File.WriteAllLines(fname, lines.ToArray())
        Return fname
    End Function

    ''' <summary>
    ''' These are group code and value pairs: 8 layer, 62 colour, 10/20 start or centre, 11/21 end,
    ''' 40 radius, and 50/51 angles in degrees.
    ''' </summary>
    Private Const SAMPLE_LINE1 As String = "LINE|  8|0| 62|1| 10|0.0| 20|0.0| 11|10.0| 21|0.0"
    Private Const SAMPLE_LINE2 As String = "LINE|  8|0| 62|1| 10|0.0| 20|5.0| 11|10.0| 21|5.0"
    Private Const SAMPLE_ARC As String = "ARC|  8|0| 62|2| 10|0.0| 20|0.0| 40|5.0| 50|0.0| 51|90.0"
    Private Const SAMPLE_CIRCLE As String = "CIRCLE|  8|0| 62|3| 10|20.0| 20|20.0| 40|2.0"
    Private Const SAMPLE_POINT As String = "POINT|  8|0| 62|4| 10|5.0| 20|5.0"

    ''' <summary>
    ''' Each line is a key, a tab and a count, with a final total line. 46.70354 equals the ll check
    ''' below: 20 + 2.5π + 4π + 2π = 20 + 8.5π.
    ''' </summary>
    Private Shared ReadOnly sampleSummary As String = _
        "0-4" & vbTab & "1" & vbCrLf & _
        "10-1" & vbTab & "2" & vbCrLf & _
        "5-2" & vbTab & "1" & vbCrLf & _
        "4-3" & vbTab & "1" & vbCrLf & _
        "46.70354" & vbCrLf

    <Test>
    Public Sub Open_SummarisesEveryKindAndTotalLength()
        Dim fname As String = WriteDxf("sample.dxf", SAMPLE_LINE1, SAMPLE_LINE2, SAMPLE_ARC, SAMPLE_CIRCLE, SAMPLE_POINT)

        Dim result As readData = New clsMainRead().readDxf_new(fname)

        ' The whole string is compared, trailing CrLf included, so line order and separators
        ' matter.
        Assert.AreEqual(sampleSummary, result.co)
        Assert.AreEqual(20 + 5 * Math.PI / 2 + 4 * Math.PI + 2 * Math.PI, result.ll, 0.001)
    End Sub

    <Test>
    Public Sub Open_NoEntitiesGivesNoelmLinesAlsoAfterAnotherFile()
        Dim reader As New clsMainRead
        ' Reading a non-empty file first on the same reader checks that counts from an earlier
        ' read do not leak into the next result.
        Call reader.readDxf_new(WriteDxf("sample.dxf", SAMPLE_LINE1, SAMPLE_ARC))
        Dim fname As String = WriteDxf("empty.dxf")

        Dim result As readData = reader.readDxf_new(fname)

        ' An empty ENTITIES section gives one placeholder line per kind instead of counts.
        Assert.AreEqual("noelmP" & vbCrLf & "noelmL" & vbCrLf & "noelmA" & vbCrLf & "noelmC" & vbCrLf & "noelmLen" & vbCrLf, result.co)
    End Sub

    <Test>
    Public Sub Open_ReadsTheLastEntityOfAFileWithoutEof()
        Dim fname As String = Path.Combine(work, "noeof.dxf")
        ' Nothing follows the final POINT, and element 1 is still expected, so the last entity
        ' must be read up to the end of the file.
        File.WriteAllLines(fname, ("  0|SECTION|  2|ENTITIES|  0|" & SAMPLE_LINE1 & "|  0|" & SAMPLE_POINT).Split("|"c))

        Dim result As readData = New clsMainRead().readDxf_new(fname)

        StringAssert.StartsWith("0-4" & vbTab & "1" & vbCrLf & "10-1" & vbTab & "1" & vbCrLf, result.co)
        ' A point at (5,5) is stored as kind 0 with that centre, radius 1 and start/end one unit
        ' either side.
        Assert.AreEqual("0 s(4,4) e(6,6) c(5,5) r1 a0..0", Elements()(1))
    End Sub

    ''' <summary>読み込んだ要素の種類と座標の一覧。</summary>
    Private Shared Function Elements() As String()
        Dim list As New List(Of String)
        ' The 0.### format rounds to three decimals, e.g. 68.186533 shows as 68.187.
        For i As Integer = 0 To ec - 1
            With dxfElem(i)
                list.Add(String.Format("{0} s({1:0.###},{2:0.###}) e({3:0.###},{4:0.###}) c({5:0.###},{6:0.###}) r{7:0.###} a{8:0.###}..{9:0.###}", _
                                       .fi, .sx, .sy, .ex, .ey, .cx, .cy, .ra, .sa, .ea))
            End With
        Next
        Return list.ToArray()
    End Function

    <Test>
    Public Sub Save_WritesTheSameEntitiesAtTheSamePlaces()
        Dim fname As String = WriteDxf("sample.dxf", SAMPLE_LINE1, SAMPLE_LINE2, SAMPLE_ARC, SAMPLE_CIRCLE, SAMPLE_POINT)
        Dim first As readData = New clsMainRead().readDxf_new(fname)
        Dim before As String() = Elements()
        Dim saved As String = Path.Combine(work, "saved.dxf")

        ' writedxf writes from the element data left by the read just before it, so it has to
        ' follow readDxf_new.
        Call New clsFileOperate().writedxf(saved)
        Dim again As readData = New clsMainRead().readDxf_new(saved)
        Dim text As String() = File.ReadAllLines(saved)
        CollectionAssert.Contains(text, "TABLES")
        ' Equal SECTION and ENDSEC counts show that every section opened in the saved file is
        ' closed.
        Assert.AreEqual(text.Count(Function(l) l = "SECTION"), text.Count(Function(l) l = "ENDSEC"))

        CollectionAssert.AreEqual(before, Elements())
        Assert.AreEqual(first.co, again.co)
        Assert.AreEqual("0 s(4,4) e(6,6) c(5,5) r1 a0..0", before(4))
    End Sub

    ''' <summary>POLYLINE と VERTEX（"x,y" または "x,y,bulge"）、SEQEND を "|" でつないで返す。</summary>
    Private Shared Function Polyline(ByVal closed As Boolean, ByVal ParamArray vertices As String()) As String
        ' Group 70 is "1" only for closed polylines, the one value readPolyline treats as closed.
        Dim ent As String = "POLYLINE|  8|0| 66|1| 70|" & If(closed, "1", "0")
        For Each v As String In vertices
            Dim p As String() = v.Split(","c)
            ent &= "|  0|VERTEX|  8|0| 10|" & p(0) & "| 20|" & p(1)
            ' Group 42 is written only when a bulge is given, and readVertex flags any vertex that
            ' has one.
            If p.Length > 2 Then ent &= "| 42|" & p(2)
        Next
        Return ent & "|  0|SEQEND"
    End Function

    ''' <summary>smorthing の設定をプログラムの registry 処理で書き、テストの後で元に戻す。</summary>
    Private Const SETTING_PATH As String = "Software\VB and VBA Program Settings\DXF_edit"
    Private priorSmorthing As String
    Private smorthingSet As Boolean

    Private Sub SetSmorthing(ByVal value As String)
        ' SETTING_PATH is the current-user key where VB's SaveSetting/GetSetting keep "DXF_edit"
        ' values, so this write is what GetSetting("DXF_edit", "output", "smorthing") returns.
        priorSmorthing = clsRegistly.readReg("CurrentUser", SETTING_PATH, "output", "smorthing")
        smorthingSet = True
        clsRegistly.writeReg("CurrentUser", SETTING_PATH, "output", "smorthing", value)
    End Sub

    <TearDown>
    Public Sub RestoreSmorthing()
        ' NUnit runs both TearDown methods. Only tests that called SetSmorthing have anything to
        ' restore.
        If Not smorthingSet Then Return
        ' An empty prior value is restored by deleting the setting, so it is missing again as
        ' before.
        If priorSmorthing = "" Then
            DeleteSetting("DXF_edit", "output", "smorthing")
        Else
            clsRegistly.writeReg("CurrentUser", SETTING_PATH, "output", "smorthing", priorSmorthing)
        End If
        smorthingSet = False
    End Sub

    <Test>
    Public Sub Polyline_BulgeModeGivesLinesAndArcs()
        ' With "False", readPolyline's ss is False and smorthing_check becomes True, so polylines
        ' take the changeElement1 path instead of the fitting path.
        SetSmorthing("False")
        Dim fname As String = WriteDxf("bulge.dxf", Polyline(True, "10,10", "110,10,1", "110,60", "10,60"), _
                                       Polyline(False, "0,100,0.001", "100,100"))

        Dim result As readData = New clsMainRead().readDxf_new(fname)

        '半径が1000以上になる円弧は直線にする
        CollectionAssert.AreEqual(New String() { _
            "1 s(10,10) e(110,10) c(0,0) r0 a0..0", _
            "2 s(110,10) e(110,60) c(110,35) r25 a-1.571..1.571", _
            "1 s(110,60) e(10,60) c(0,0) r0 a0..0", _
            "1 s(10,10) e(10,60) c(0,0) r0 a0..0", _
            "1 s(0,100) e(100,100) c(0,0) r0 a0..0"}, Elements())
        ' 350 is the straight sides 100 + 100 + 50 + 100, and 25π is the half circle of radius 25
        ' from bulge 1.
        Assert.AreEqual(350 + 25 * Math.PI, result.ll, 0.001)
        StringAssert.StartsWith("noelmP" & vbCrLf & "100-1" & vbTab & "3,50-1" & vbTab & "1" & vbCrLf & "25-1" & vbTab & "1" & vbCrLf, result.co)
    End Sub

    <Test>
    Public Sub Polyline_SmoothingFitsOneArcToArcVertices()
        ' "True" leaves smorthing_check at its stored value, so a polyline without bulges can take
        ' the makeElement, getElement2 and Kukei path.
        SetSmorthing("True")
        Dim vertices As New List(Of String)
        ' Ten vertices every 10° on a circle of radius 20 centred at (50,50) fit to one arc from 0
        ' to π/2, with length 20·π/2 = 10π.
        For deg As Integer = 0 To 90 Step 10
            vertices.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:0.######},{1:0.######}", _
                                       50 + 20 * Math.Cos(deg * Math.PI / 180), 50 + 20 * Math.Sin(deg * Math.PI / 180)))
        Next
        Dim fname As String = WriteDxf("smooth.dxf", Polyline(False, vertices.ToArray()))

        Dim result As readData = New clsMainRead().readDxf_new(fname)

        CollectionAssert.AreEqual(New String() {"2 s(70,50) e(50,70) c(50,50) r20 a0..1.571"}, Elements())
        Assert.AreEqual(10 * Math.PI, result.ll, 0.001)

        '最後の頂点だけ円から外れる：円弧は90°で終わり、最後の要素は一度だけ
        vertices.Add("39.5,68.186533")
        Call New clsMainRead().readDxf_new(WriteDxf("smooth2.dxf", Polyline(False, vertices.ToArray())))
        Dim fitted As String() = Elements()
        Assert.AreEqual(2, fitted.Length)
        Assert.AreEqual("2 s(70,50) e(50,70) c(50,50) r20 a0..1.571", fitted(0))
        StringAssert.StartsWith("2 s(50,70) e(39.5,68.187) ", fitted(1))

        '最初の頂点にバルジがあればバルジで変換する
        Call New clsMainRead().readDxf_new(WriteDxf("bulge.dxf", Polyline(False, "0,0,1", "10,0", "10,10")))
        CollectionAssert.AreEqual(New String() {"2 s(0,0) e(10,0) c(5,0) r5 a-3.142..0", "1 s(10,0) e(10,10) c(0,0) r0 a0..0"}, Elements())
    End Sub

    <Test>
    Public Sub Polyline_SmoothingClosesTheLoop()
        SetSmorthing("True")
        ' Every side becomes an arc, because each estimated fbu + bbu sum for the rectangle is
        ' nonzero.
        Dim rectangle As String() = { _
            "2 s(0,0) e(100,0) c(50,20.833) r54.167 a3.536..5.888", _
            "2 s(100,0) e(100,50) c(66.667,25) r41.667 a-0.644..0.644", _
            "2 s(100,50) e(0,50) c(50,29.167) r54.167 a0.395..2.747", _
            "2 s(0,50) e(0,0) c(33.333,25) r41.667 a2.498..3.785"}

        '閉じた長方形は、最初の頂点を繰り返しても同じ4辺
        Call New clsMainRead().readDxf_new(WriteDxf("rect.dxf", Polyline(True, "0,0", "100,0", "100,50", "0,50")))
        CollectionAssert.AreEqual(rectangle, Elements())
        ' With the first vertex repeated, makeElement takes its matching-ends branch and adds no
        ' closing segment, so the four sides come out the same.
        Call New clsMainRead().readDxf_new(WriteDxf("rect5.dxf", Polyline(True, "0,0", "100,0", "100,50", "0,50", "0,0")))
        CollectionAssert.AreEqual(rectangle, Elements())

        '最初と最後の円弧をつなぐ円は、つなぎ目の長さの中央に最も近い点を通る
        Dim vertices As New List(Of String)
        ' Eleven points from 0° to 300° lie on the circle, and the extra off-circle point makes
        ' the join between the first and last arcs part of the fit.
        For deg As Integer = 0 To 300 Step 30
            vertices.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:0.######},{1:0.######}", _
                                       50 + 20 * Math.Cos(deg * Math.PI / 180), 50 + 20 * Math.Sin(deg * Math.PI / 180)))
        Next
        vertices.Add("69.052559,39")
        Call New clsMainRead().readDxf_new(WriteDxf("loop.dxf", Polyline(True, vertices.ToArray())))
        Assert.AreEqual("2 s(69.053,39) e(50,30) c(51.841,50.77) r20.851 a-0.6..4.624", Elements()(0))
    End Sub

    <Test>
    Public Sub Polyline_FirstVertexAtOriginOrAtPreviousEndIsKept()
        SetSmorthing("False")
        ' readVertex compares with the previous vertex only when vercnt > 0. So a polyline
        ' starting at (10,10), where the previous one ended, keeps that vertex.
        Dim fname As String = WriteDxf("first.dxf", Polyline(False, "0,0", "10,0", "10,10"), Polyline(False, "10,10", "20,10"))

        Call New clsMainRead().readDxf_new(fname)

        CollectionAssert.AreEqual(New String() { _
            "1 s(0,0) e(10,0) c(0,0) r0 a0..0", _
            "1 s(10,0) e(10,10) c(0,0) r0 a0..0", _
            "1 s(10,10) e(20,10) c(0,0) r0 a0..0"}, Elements())
    End Sub

    <Test>
    Public Sub Rules_GeometryNumbersAndGrouping()
        '3点からの円：半円と一直線上の3点
        Dim half As threePntData = New clsThreePoint().cir_3Point(1, 0, 0, 1, -1, 0)
        ' er is True when a circle exists. The three collinear points below give False.
        Assert.IsTrue(half.er)
        Assert.AreEqual(0, half.cx, 0.000001)
        Assert.AreEqual(0, half.cy, 0.000001)
        Assert.AreEqual(1, half.ra, 0.000001)
        Assert.AreEqual(1, half.bu, 0.000001)
        Assert.IsFalse(New clsThreePoint().cir_3Point(0, 0, 1, 1, 2, 2).er)

        'バルジ1の弦は、その上の半円
        Dim arc As threePntData = New clsDxfConv().getArc(1, 0, -1, 0, 1)
        ' Bulge 1 over the chord (1,0) to (−1,0) is the upper semicircle with its midpoint at
        ' (0,1).
        Assert.That(New Double() {arc.cx, arc.cy, arc.ra, arc.sa, arc.ea, arc.mx, arc.my}, _
                    [Is].EqualTo(New Double() {0, 0, 1, 0, Math.PI, 0, 1}).Within(0.000001), "cx cy ra sa ea mx my")
        'バルジ2は半円より大きい円弧：中心は弦の反対側、中点は弦の下
        arc = New clsDxfConv().getArc(0, 0, 10, 0, 2)
        ' Bulge is tan(sweep/4), so sweep = 4·atan(bulge). For chord 10 and bulge 2, the sagitta
        ' is 2·10/2 = 10 and the radius is (10² + 5²)/(2·10) = 6.25. ci equals ra·sweep, as in
        ' makeElement.
        Dim sweep As Double = 4 * Math.Atan(2)
        Assert.That(New Double() {arc.cx, arc.cy, arc.ra, arc.ea - arc.sa, arc.ci, arc.mx, arc.my}, _
                    [Is].EqualTo(New Double() {5, -3.75, 6.25, sweep, 6.25 * sweep, 5, -10}).Within(0.000001), "cx cy ra sweep ci mx my")

        '同じ点を含む3点、直角三角形の3点
        Assert.IsFalse(New clsThreePoint().cir_3Point(0, 0, 0, 0, 1, 1).er)
        Dim corner As threePntData = New clsThreePoint().cir_3Point(0, 0, 2, 0, 2, 2)
        Assert.IsTrue(corner.er)
        Assert.AreEqual(1, corner.cx, 0.000001)
        Assert.AreEqual(1, corner.cy, 0.000001)

        '2点からの円：角度はラジアン、半径が足りなければ中点
        Dim two As twoPntData = New clsTwoPoint().cir_2Point(0, 1, 1, 0, 0, 0, 1)
        Assert.AreEqual(-1.5 * Math.PI, two.sa, 0.000001)
        Assert.AreEqual(0, two.ea, 0.000001)
        two = New clsTwoPoint().cir_2Point(0, 0, 0, 4, 1, 2, 1)
        Assert.AreEqual(0, two.nx, 0.000001)
        Assert.AreEqual(2, two.ny, 0.000001)
        Assert.AreEqual(1.5 * Math.PI, New clsCommonCalc().convNetAng(Math.PI / 2), 0.000001)

        'ARC の角度：300°から60°は -60°から60°
        Dim fname As String = WriteDxf("arc.dxf", "ARC|  8|0| 62|1| 10|0.0| 20|0.0| 40|1.0| 50|300.0| 51|60.0")
        Call New clsMainRead().readDxf_new(fname)
        Assert.AreEqual(-Math.PI / 3, dxfElem(0).sa, 0.000001)
        Assert.AreEqual(Math.PI / 3, dxfElem(0).ea, 0.000001)

        '数値の桁そろえ
        Dim fo As New clsFileOperate
        ' numberTrim pads values to six decimals and expands exponent form, e.g. 1.2345678912E+02
        ' becomes 123.456789.
        Assert.AreEqual("1.500000", fo.numberTrim("1.5"))
        Assert.AreEqual("12.000000", fo.numberTrim("12"))
        Assert.AreEqual("0.250000", fo.numberTrim(".25"))
        Assert.AreEqual("123.456789", fo.numberTrim("1.2345678912E+02"))
        Dim conv As New clsDxfConv
        Assert.AreEqual("-1500", conv.indConv(conv.addConv("-1500")))
        Assert.AreEqual("0", conv.addConv("0"))

        '32767行を超えるファイルの行数、20文字までのレイヤ名
        Dim many As String = Path.Combine(work, "many.dxf")
        ' 40000 lines is more than 32767, the largest 16-bit signed value, so getFileLines must
        ' count past it.
        File.WriteAllLines(many, Enumerable.Repeat("  0", 40000).ToArray())
        Assert.AreEqual(40000, New clsMainRead().getFileLines(many))
        Dim elm As drawData
        elm.setdrawData("la", VariantType.Integer)
        Assert.AreEqual(LSet("3", 20), elm.la)

        '読取り専用や隠し属性のあるフォルダもフォルダとして扱う
        Dim hidden As String = Path.Combine(work, ".dxf")
        Directory.CreateDirectory(hidden)
        ' The hidden-style folder's attributes are more than Directory alone, yet fileCut still
        ' returns it as a folder.
        Assert.AreNotEqual(FileAttribute.Directory, GetAttr(hidden))
        Assert.AreEqual(".dxf\", fo.fileCut(work & "\.dxf", True, True))

        '集計：同じ長さと色の線はまとめて数え、長いものから
        fname = WriteDxf("group.dxf", "LINE| 62|1| 10|0| 20|0| 11|10.25| 21|0", "LINE| 62|1| 10|0| 20|0| 11|10| 21|0", _
                         "LINE| 62|1| 10|0| 20|0| 11|20| 21|0", "LINE| 62|1| 10|0| 20|0| 11|10.25| 21|0")
        StringAssert.Contains(vbCrLf & "20-1" & vbTab & "1,10.25-1" & vbTab & "2,10-1" & vbTab & "1" & vbCrLf, _
                              New clsMainRead().readDxf_new(fname).co)
    End Sub

End Class
