' Turns polyline vertices into line and arc elements, merges runs of elements into single fitted
' arcs, and writes the results out as DXF LINE records and as a table of element data. Vertices
' with bulges in polyElement become outElement entries through changeElement1. collectElement
' groups outElement runs into collElement through Mama2 and Gousei2. stock1 then turns collElement
' into records through makeLine and makeARC, while addElm copies outElement into dxfElem with
' lengths and bounding boxes. Mama and Gousei do the same merge from transElement into outElement.
' All state is shared module arrays and counters (cnt, outCnt, collCnt, hndCnt, ec), which these
' methods advance and never reset.
Partial Module mainRead

    Partial Public Class clsPolyTask

        ''' <summary>
        ''' Copies each of the first outCnt outElement entries into dxfElem at ec, one entry per
        ''' element. It adds a length, an angle or midpoint, and bounding-box fields, and moves ec
        ''' forward once per element.
        ''' </summary>
        Private Sub addElm()
            Dim clCmn As New clsCommonCalc

            ' The loop counter is Int16, so outCnt - 1 must fit in an Int16 (at most 32767).
            For i As Int16 = 0 To outCnt - 1
                ' Elements whose radius is at least convInfo.li, and all lines, are written as lines,
                ' with end points only and no centre, angles, radius or bulge. The same threshold
                ' sends them through makeLine in stock1.
                If convInfo.li <= outElement(i).ra Or outElement(i).fi = 1 Then
                    '-------------------------------------for カメオの共通情報
                    dxfElem(ec).fi = 1        '変換したのでラインとする。
                    dxfElem(ec).la = outElement(i).la        'Editlay
                    dxfElem(ec).va = outElement(i).la        'Editlay
                    dxfElem(ec).co = outElement(i).co        'Editcolor

                    dxfElem(ec).sx = outElement(i).sx                            '始点座標
                    dxfElem(ec).sy = outElement(i).sy
                    dxfElem(ec).ex = outElement(i).ex                           '中点
                    dxfElem(ec).ey = outElement(i).ey
                    dxfElem(ec).cx = 0                                          '円中心
                    dxfElem(ec).cy = 0
                    dxfElem(ec).sa = 0                                          '始点角度
                    dxfElem(ec).ea = 0
                    dxfElem(ec).ra = 0                            '22/09/30
                    dxfElem(ec).bu = 0

                    ' le is the straight distance between the end points; an comes from Khantei,
                    ' given the y difference first and the x difference second.
                    dxfElem(ec).le = clCmn.LenghtL(dxfElem(ec).sx, dxfElem(ec).sy, dxfElem(ec).ex, dxfElem(ec).ey) '20/10/15
                    dxfElem(ec).an = clCmn.Khantei(dxfElem(ec).ey - dxfElem(ec).sy, dxfElem(ec).ex - dxfElem(ec).sx)
                Else
                    '-------------------------------------for カメオの共通情報
                    dxfElem(ec).fi = outElement(i).fi        '変換したのでラインとする。
                    dxfElem(ec).la = outElement(i).la        'Editlay
                    dxfElem(ec).va = outElement(i).la        'Editlay
                    dxfElem(ec).co = outElement(i).co        'Editcolor

                    dxfElem(ec).sx = outElement(i).sx                            '始点座標
                    dxfElem(ec).sy = outElement(i).sy
                    dxfElem(ec).ex = outElement(i).ex                           '中点
                    dxfElem(ec).ey = outElement(i).ey
                    ' This branch keeps fi as it was, so it can carry 2, 3 or any other value into
                    ' the Select below.
                    dxfElem(ec).cx = outElement(i).cx                            '円中心
                    dxfElem(ec).cy = outElement(i).cy
                    dxfElem(ec).sa = outElement(i).sa                           '始点角度
                    dxfElem(ec).ea = outElement(i).ea
                    dxfElem(ec).ra = outElement(i).ra                           '半径
                    dxfElem(ec).bu = outElement(i).bu                           'bulge

                    ' The 2*pi factors cancel, so ci is ra * (ea - sa), the arc length when angles
                    ' are radians: ra 10, sa 0, ea pi/2 gives about 15.708.
                    dxfElem(ec).ci = (outElement(i).ra * 2 * pi * (outElement(i).ea - outElement(i).sa) / (2 * pi))    '円弧長'20/10/20

                    Dim pnt2 As New pointData                                   '円弧中点
                    ' The arc's midpoint is taken from its centre, radius and both angles, and is
                    ' stored as mx,my.
                    pnt2 = clCmn.getmidPoint(outElement(i).cx, outElement(i).cy, outElement(i).ra, outElement(i).sa, outElement(i).ea)
                    dxfElem(ec).mx = pnt2.X
                    dxfElem(ec).my = pnt2.Y

                    ' Gives the same value as the earlier ci, because these dxfElem fields were
                    ' just copied from outElement(i).
                    dxfElem(ec).ci = (dxfElem(ec).ra * pi * 2 * (dxfElem(ec).ea - dxfElem(ec).sa) / (2 * pi))      '円弧長'20/10/20
                    ' le for an arc comes from LenghtARC on the angles and radius, not from the
                    ' chord between the end points.
                    dxfElem(ec).le = clCmn.LenghtARC(dxfElem(ec).sa, dxfElem(ec).ea, dxfElem(ec).ra)
                End If

                ' Only fi values 1, 2 and 3 get boxes; any other value leaves bx..ty and rx..rh as
                ' they already were in dxfElem(ec).
                Select Case dxfElem(ec).fi
                    Case 1                                                      'Line
                        Dim pnt As rectPoint
                        pnt = clCmn.rectangSearchL(dxfElem(ec).sx, dxfElem(ec).sy, dxfElem(ec).ex, dxfElem(ec).ey)
                        dxfElem(ec).bx = pnt.bx
                        dxfElem(ec).by = pnt.by
                        dxfElem(ec).tx = pnt.tx
                        dxfElem(ec).ty = pnt.ty
                    Case 2                                                      'Arc
                        Dim pnt As rectPoint
                        ' bx,by and tx,ty are the arc's own box from rectangSearchA, so a short
                        ' arc gets a box smaller than its circle.
                        pnt = clCmn.rectangSearchA(dxfElem(ec).cx, dxfElem(ec).cy, dxfElem(ec).ra, dxfElem(ec).sa, dxfElem(ec).ea)
                        dxfElem(ec).bx = pnt.bx
                        dxfElem(ec).by = pnt.by
                        dxfElem(ec).tx = pnt.tx
                        dxfElem(ec).ty = pnt.ty

                        ' rx,ry,rw,rh describe the full circle instead: rx takes that box's bx and
                        ' ry its ty, and both sides are the diameter, so ra 5 gives rw = rh = 10.
                        pnt = clCmn.rectangSearchC(dxfElem(ec).cx, dxfElem(ec).cy, dxfElem(ec).ra)
                        dxfElem(ec).rx = pnt.bx
                        dxfElem(ec).ry = pnt.ty
                        dxfElem(ec).rw = dxfElem(ec).ra * 2
                        dxfElem(ec).rh = dxfElem(ec).ra * 2
                    Case 3                                                      'Circle
                        Dim pnt As rectPoint
                        ' For a circle, one box from rectangSearchC fills both the bx..ty fields
                        ' and the rx..rh fields.
                        pnt = clCmn.rectangSearchC(dxfElem(ec).cx, dxfElem(ec).cy, dxfElem(ec).ra)
                        dxfElem(ec).bx = pnt.bx
                        dxfElem(ec).by = pnt.by
                        dxfElem(ec).tx = pnt.tx
                        dxfElem(ec).ty = pnt.ty
                        dxfElem(ec).rx = pnt.bx
                        dxfElem(ec).ry = pnt.ty
                        dxfElem(ec).rw = dxfElem(ec).ra * 2
                        dxfElem(ec).rh = dxfElem(ec).ra * 2
                End Select
                ec += 1                                           'dxfinfoレイヤ数を読み込む
                ' Growth happens only when ec lands on a multiple of 100: ec 100 raises the upper
                ' bound to 200 and ec 200 raises it to 300. On entry, dxfElem must therefore
                ' already reach the next multiple of 100.
                If ec Mod 100 = 0 Then ReDim Preserve dxfElem(ec + 100)
            Next
        End Sub

        Private Sub writePolyline()
            ' Emitting a polyline means only copying outElement into dxfElem through addElm.
            addElm()
        End Sub
        '--------------------------------------------------------------------------------------------------
        '寸断対策	必要エレメント数分寸断し別々のポリラインとする。
        '            エレメント数の増加	1.2.0から
        '--------------------------------------------------------------------------------------------------
        Private Sub changeElement1()

            Dim convpnt As New clsDxfConv
            ' Each pass joins vertex i to vertex i+1, so vercnt 4 gives 3 segments; the closing
            ' segment is added after the loop. With fewer than two vertices the loop does nothing.
            For i As Integer = 0 To vercnt - 2                                                  '16/03/14カレントポリラインの変換
                ' The bulge that shapes a segment is read from its start vertex.
                If polyElement(i).bu = 0 Then                                                '凸部指定の無い場合ラインに変換
                    outElement(cnt).fi = 1                                                      'ラインとする。
                    outElement(cnt).sx = polyElement(i).X
                    outElement(cnt).sy = polyElement(i).Y
                    outElement(cnt).ex = polyElement(i + 1).X
                    outElement(cnt).ey = polyElement(i + 1).Y
                    outElement(cnt).cx = 0
                    outElement(cnt).cy = 0
                    outElement(cnt).sa = 0
                    outElement(cnt).ea = 0
                    outElement(cnt).ra = 0
                Else
                    outElement(cnt).fi = 2                                                      'Arcとする。
                    outElement(cnt).sx = polyElement(i).X
                    outElement(cnt).sy = polyElement(i).Y
                    outElement(cnt).ex = polyElement(i + 1).X
                    outElement(cnt).ey = polyElement(i + 1).Y

                    ' A nonzero bulge turns the segment into an arc. Its end points are the two
                    ' vertices, and centre, angles and radius come from the bulge.
                    Dim arcSet As threePntData = convpnt.getArc(polyElement(i).X, polyElement(i).Y, polyElement(i + 1).X, polyElement(i + 1).Y, polyElement(i).bu)
                    outElement(cnt).cx = arcSet.cx                                              '中心
                    outElement(cnt).cy = arcSet.cy
                    outElement(cnt).sa = arcSet.sa                                              '開始角度
                    outElement(cnt).ea = arcSet.ea                                              '終了角度
                    outElement(cnt).ra = arcSet.ra                                              '半径
                End If
                ' Every segment takes the polyline's layer, with va 0 and co 1, whatever the
                ' vertex held.
                outElement(cnt).la = polyInfo.la
                outElement(cnt).va = 0
                outElement(cnt).co = 1
                cnt += 1
                ' The check runs after cnt is raised, so entries up to index 3000 are written. The
                ' next overflow ends the whole program through End after the message box.
                If cnt > 3000 Then
                    MsgBox("出力要素の数が予定数を越えました。", , "フローエラー(コード003)　DXF EDIT")
                    End
                End If
            Next
            ' And binds tighter than Or, so this reads (cl And X differs) Or (cl And Y differs). A
            ' closed polyline whose last vertex already equals vertex 0 gets no extra segment.
            If polyInfo.cl = True And polyElement(0).X <> polyElement(vercnt - 1).X Or polyInfo.cl = True And polyElement(0).Y <> polyElement(vercnt - 1).Y Then '最終要素のclose='16/05/06 add
                ' The closing segment's shape comes from the last vertex's bulge.
                If polyElement(vercnt - 1).bu = 0 Then                                                    '凸部指定の無い場合はラインに変換
                    outElement(cnt).fi = 1                                                  'ラインとする。
                    ' A straight closing segment runs from vertex 0 to the last vertex, while the
                    ' arc form below runs from the last vertex back to vertex 0.
                    outElement(cnt).sx = polyElement(0).X
                    outElement(cnt).sy = polyElement(0).Y
                    outElement(cnt).ex = polyElement(vercnt - 1).X                              '終点
                    outElement(cnt).ey = polyElement(vercnt - 1).Y
                    outElement(cnt).cx = 0
                    outElement(cnt).cy = 0
                    outElement(cnt).sa = 0
                    outElement(cnt).ea = 0
                    outElement(cnt).ra = 0
                Else                                                                        'Arcとする
                    outElement(cnt).fi = 2                                                  'Arcとする。
                    outElement(cnt).sx = polyElement(vercnt - 1).X
                    outElement(cnt).sy = polyElement(vercnt - 1).Y
                    outElement(cnt).ex = polyElement(0).X
                    outElement(cnt).ey = polyElement(0).Y
                    ' The arc comes from getArc with the last vertex as start, vertex 0 as end,
                    ' and the last vertex's bulge.
                    Dim arcSet As threePntData = convpnt.getArc(polyElement(vercnt - 1).X, polyElement(vercnt - 1).Y, polyElement(0).X, polyElement(0).Y, polyElement(vercnt - 1).bu)
                    outElement(cnt).cx = arcSet.cx                          '中心
                    outElement(cnt).cy = arcSet.cy
                    outElement(cnt).sa = arcSet.sa                          '開始角度
                    outElement(cnt).ea = arcSet.ea                          '終了角度
                    outElement(cnt).ra = arcSet.ra                          '半径
                End If
                outElement(cnt).la = polyInfo.la                            'DXF-EDIT　省略時にカレントレイヤーの継承
                outElement(cnt).va = 0                                      '18/06/12 要素の変換時
                outElement(cnt).co = 1
                cnt += 1
            End If
        End Sub

        ''' <summary>
        ''' Copies transElement(no) unchanged into outElement at outCnt and advances outCnt. va is 1
        ''' here, while Gousei writes 0 for the arcs it fits.
        ''' </summary>
        Private Sub Mama(ByVal no As Integer)                                           '20/10/15
            Dim clsCCl As New clsCommonCalc
            outElement(outCnt).fi = transElement(no).fi
            outElement(outCnt).la = transElement(no).la
            outElement(outCnt).va = 1
            outElement(outCnt).co = transElement(no).co
            outElement(outCnt).sx = transElement(no).sx
            outElement(outCnt).sy = transElement(no).sy
            outElement(outCnt).ex = transElement(no).ex
            outElement(outCnt).ey = transElement(no).ey
            outElement(outCnt).cx = transElement(no).cx                 '円中心
            outElement(outCnt).cy = transElement(no).cy
            outElement(outCnt).sa = transElement(no).sa                 '始点角度
            outElement(outCnt).ea = transElement(no).ea
            outElement(outCnt).ra = transElement(no).ra                 '半径
            outElement(outCnt).bu = transElement(no).bu
            ' ci is ra * (ea - sa). A line carries ra 0, so it adds 0 to any run length summed
            ' from ci.
            outElement(outCnt).ci = (transElement(no).ra * 2 * pi * (transElement(no).ea - transElement(no).sa) / (2 * pi))    '円弧長'20/10/06
            Dim pnt2 As pointData = clsCCl.getmidPoint(transElement(no).cx, transElement(no).cy, transElement(no).ra, transElement(no).sa, transElement(no).ea)
            outElement(outCnt).mx = pnt2.X
            outElement(outCnt).my = pnt2.Y
            outCnt += 1

        End Sub


        ''' <summary>
        ''' Replaces the run of transElement entries from f_Point to s_Point - 1 with one arc
        ''' through three points: the run's first start point, a point near half the run's ci
        ''' length, and the run's last end point. The arc is written to outElement at outCnt.
        ''' </summary>
        Private Sub Gousei(ByVal f_Point As Integer, ByVal s_Point As Integer, ByVal r As Double)       'f_Point 開始点　s_Point=終了点　
            Dim three As New clsThreePoint
            Dim clsTP As New clsCommonCalc
            ' The run covers f_Point to s_Point-1. A run that reaches the last element is passed
            ' with s_Point = cnt.
            ' Three entries per piece and indices up to 1000, so a run may hold at most 333
            ' pieces.
            Dim pntInf(1000) As pointInfo
            Dim all_length As Double = 0, acc_length As Double
            Dim idx As Integer
            For i = f_Point To s_Point - 1
                ' all_length is the run's total ci, and half of it is the target that each sampled
                ' point is measured against.
                all_length += transElement(i).ci
            Next
            idx = 0
            acc_length = 0
            ' Each element adds three samples (start, midpoint, end). Each sample's le is its
            ' distance along the run from the halfway length.
            For i = f_Point To s_Point - 1
                '開始点を加算
                Dim ll As Double = transElement(i).ci / 2
                ' Adding zero leaves acc_length as it was, so an element's start sample shares the
                ' distance of the previous element's end sample.
                acc_length += ll * 0
                pntInf(idx).le = Math.Abs((acc_length - (all_length / 2)))
                pntInf(idx).x = transElement(i).sx
                pntInf(idx).y = transElement(i).sy
                idx += 1
                '中間点を加算
                acc_length += ll * 1
                pntInf(idx).le = Math.Abs((acc_length - (all_length / 2)))
                pntInf(idx).x = transElement(i).mx
                pntInf(idx).y = transElement(i).my
                idx += 1
                '終端点を加算
                acc_length += ll * 1
                pntInf(idx).le = Math.Abs((acc_length - (all_length / 2)))
                pntInf(idx).x = transElement(i).ex
                pntInf(idx).y = transElement(i).ey
                idx += 1
            Next
            ' The search skips index 0 and index idx - 1, the run's own end points, and keeps the
            ' earliest on a tie. For ci 4 and 6 (half 5), the le values are 5,3,1,1,2,5, so n = 2,
            ' the first element's end. With a single element the loop is empty and n stays 1, that
            ' element's midpoint.
            Dim n As Integer = 1
            Dim min_len As Double = pntInf(1).le

            For i = 2 To idx - 2
                If min_len > pntInf(i).le Then
                    min_len = pntInf(i).le
                    n = i
                Else
                    min_len = min_len
                End If
            Next

            ' The circle passes through the run's start, the sample point chosen above, and the
            ' run's end, which gives centre, radius, angles and bu.
            Dim set3 As threePntData = three.cir_3Point(transElement(f_Point).sx, transElement(f_Point).sy, pntInf(n).x, pntInf(n).y, transElement(s_Point - 1).ex, transElement(s_Point - 1).ey)

            ' The fitted arc takes its layer and colour from the run's first element; ci and the
            ' midpoint are recomputed from the fitted circle.
            outElement(outCnt).fi = 2
            outElement(outCnt).la = transElement(f_Point).la
            outElement(outCnt).va = 0
            outElement(outCnt).co = transElement(f_Point).co
            outElement(outCnt).sx = transElement(f_Point).sx
            outElement(outCnt).sy = transElement(f_Point).sy
            outElement(outCnt).ex = transElement(s_Point - 1).ex
            outElement(outCnt).ey = transElement(s_Point - 1).ey
            outElement(outCnt).cx = set3.cx
            outElement(outCnt).cy = set3.cy
            outElement(outCnt).sa = set3.sa
            outElement(outCnt).ea = set3.ea
            outElement(outCnt).ra = set3.ra
            outElement(outCnt).bu = set3.bu
            outElement(outCnt).ci = (set3.ra * 2 * pi * (set3.ea - set3.sa) / (2 * pi))    '円弧長'20/10/08
            Dim pnt4 As pointData = clsTP.getmidPoint(set3.cx, set3.cy, set3.ra, set3.sa, set3.ea)
            outElement(outCnt).mx = pnt4.X
            outElement(outCnt).my = pnt4.Y
            outCnt += 1

        End Sub
        '20/10/9 新規追加

        Private Sub collectElement()                                                                  'エレメントデータの再成
            ' Walks outElement from index 0 and splits it into runs. Each run ends at the first
            ' element whose ci takes the summed length past f. A run of one element is copied, and
            ' a longer run is merged into one arc in collElement.
            Dim r As Double, total_length As Double = 0
            Dim f As Integer
            Dim ele As Integer, cnt_elm As Integer, ip As Integer
            ip = 0
            Do While ip <= outCnt - 1
                ' When ip reaches cnt - 1, that element is copied and the method returns at once,
                ' so no later element is processed. cnt is the counter advanced by changeElement1,
                ' not outCnt.
                If ip = cnt - 1 Then                                        '20/10/15
                    Mama2(ip)
                    Exit Sub
                Else
                    ele = ip                                                '開始要素の場所
                    cnt_elm = 0                                             '集積要素
                    For j As Integer = ele + 1 To outCnt
                        ' total_length gains the ci of element j - 1, so the run grows one element
                        ' per step and includes the element that crosses f.
                        total_length += outElement(j - 1).ci
                        cnt_elm += 1
                        If total_length > f Then
                            ' If the very first element alone passes f, it is copied as it stands
                            ' instead of being fitted.
                            If cnt_elm = 1 Then                             '一つのエレメントが長辺の場合
                                Mama2(ip)
                                ip = j
                                total_length = 0
                                cnt_elm = 0
                                Exit For
                            Else
                                ' The merged run is ele to j - 1, since Gousei2 stops one short of
                                ' its second argument.
                                Gousei2(ele, j, r)
                                ip = j
                                total_length = 0
                                ' Resetting cnt_elm before leaving the loop stops the tail copy
                                ' below from running for a run that was already written.
                                cnt_elm = 0
                                Exit For
                            End If
                        End If
                    Next
                    ' The rest never took the summed length past f, so it is copied unchanged.
                    If cnt_elm > 0 Then
                        For k As Integer = ele To outCnt - 1
                            Mama2(k)
                        Next
                        ' Setting ip to outCnt ends the outer loop, because every remaining
                        ' element has been copied.
                        ip = outCnt
                    End If
                End If
            Loop
        End Sub                                             '20/10/9

        Private Sub stock1()                                                '20/10/14v.1.8.5    [新規追加（再生要素を持っておく）]
            ' Turns each collElement entry into one DXF record. A line, or an arc whose radius is
            ' at least convInfo.li, becomes a LINE between its end points; any other entry becomes
            ' an arc from its centre, radius and angles.
            For i = 0 To collCnt - 1                                        '再生要素をキャッシュする
                If collElement(i).fi = 1 Then                               'LINE
                    makeLine(collElement(i).sx, collElement(i).sy, collElement(i).ex, collElement(i).ey)
                ElseIf convInfo.li <= collElement(i).ra Then                'BOLD                                                   '20/10/05 条件
                    makeLine(collElement(i).sx, collElement(i).sy, collElement(i).ex, collElement(i).ey)
                Else                                                        'ARC
                    makeARC(collElement(i).cx, collElement(i).cy, collElement(i).ra, collElement(i).sa, collElement(i).ea)
                End If
            Next i
        End Sub                                 '20/10/14v.1.8.5    [新規追加]

        ''' <summary>
        ''' Same copy as Mama, but from outElement(no) into collElement at collCnt, with va 1, a
        ''' recomputed ci, and a midpoint.
        ''' </summary>
        Private Sub Mama2(ByVal no As Integer)                                           '20/10/09 変換なしの要素(20/10/09)
            Dim clsCCl As New clsCommonCalc
            collElement(collCnt).fi = outElement(no).fi
            collElement(collCnt).la = outElement(no).la
            collElement(collCnt).va = 1
            collElement(collCnt).co = outElement(no).co
            collElement(collCnt).sx = outElement(no).sx
            collElement(collCnt).sy = outElement(no).sy
            collElement(collCnt).ex = outElement(no).ex
            collElement(collCnt).ey = outElement(no).ey
            collElement(collCnt).cx = outElement(no).cx                 '円中心
            collElement(collCnt).cy = outElement(no).cy
            collElement(collCnt).sa = outElement(no).sa                 '始点角度
            collElement(collCnt).ea = outElement(no).ea
            collElement(collCnt).ra = outElement(no).ra                 '半径
            collElement(collCnt).bu = outElement(no).bu
            ' ci is again ra * (ea - sa), so a copied line gets 0.
            collElement(collCnt).ci = (outElement(no).ra * 2 * pi * (outElement(no).ea - outElement(no).sa) / (2 * pi))    '円弧長'20/10/08
            Dim pnt2 As pointData = clsCCl.getmidPoint(outElement(no).cx, outElement(no).cy, outElement(no).ra, outElement(no).sa, outElement(no).ea)
            collElement(collCnt).mx = pnt2.X
            collElement(collCnt).my = pnt2.Y
            collCnt += 1
        End Sub

        ''' <summary>
        ''' Same sampling and fit as Gousei, but it reads outElement and writes the arc to
        ''' collElement at collCnt.
        ''' </summary>
        Private Sub Gousei2(ByVal f_Point As Integer, ByVal s_Point As Integer, ByVal r As Double)       'f_Point 開始点　s_Point=終了点　
            Dim pntInf(1000) As pointInfo
            Dim all_length As Double = 0, acc_length As Double
            Dim idx As Integer
            For i = f_Point To s_Point - 1
                all_length += outElement(i).ci
            Next
            idx = 0
            acc_length = 0
            For i = f_Point To s_Point - 1
                '開始点を加算
                Dim ll As Double = outElement(i).ci / 2
                acc_length += ll * 0
                pntInf(idx).le = Math.Abs((acc_length - (all_length / 2)))
                pntInf(idx).x = outElement(i).sx
                pntInf(idx).y = outElement(i).sy
                idx += 1
                '中間点を加算
                acc_length += ll * 1
                pntInf(idx).le = Math.Abs((acc_length - (all_length / 2)))
                pntInf(idx).x = outElement(i).mx
                pntInf(idx).y = outElement(i).my
                idx += 1
                '終端点を加算
                acc_length += ll * 1
                pntInf(idx).le = Math.Abs((acc_length - (all_length / 2)))
                pntInf(idx).x = outElement(i).ex
                pntInf(idx).y = outElement(i).ey
                idx += 1
            Next
            ' The search again skips the run's outer end points and keeps the earliest minimum; n
            ' stays 1 for a one-element run.
            Dim min_len As Double = pntInf(1).le
            Dim n As Integer = 1

            For i = 2 To idx - 2
                If min_len > pntInf(i).le Then
                    min_len = pntInf(i).le
                    n = i
                Else
                    min_len = min_len
                End If
            Next

            Dim three As New clsThreePoint
            ' The circle is fitted with the run's original start and end order, before any swap
            ' below.
            Dim set3 As threePntData = three.cir_3Point(outElement(f_Point).sx, outElement(f_Point).sy, pntInf(n).x, pntInf(n).y, outElement(s_Point - 1).ex, outElement(s_Point - 1).ey)
            ' Both branches store a fitted arc. When the run's first bulge is not positive, start
            ' and end are swapped so sx,sy holds the run's last end point.
            If outElement(f_Point).bu > 0 Then
                collElement(collCnt).fi = 2
                collElement(collCnt).la = outElement(f_Point).la
                collElement(collCnt).va = 0
                collElement(collCnt).co = outElement(f_Point).co
                collElement(collCnt).sx = outElement(f_Point).sx
                collElement(collCnt).sy = outElement(f_Point).sy
                collElement(collCnt).ex = outElement(s_Point - 1).ex
                collElement(collCnt).ey = outElement(s_Point - 1).ey

            Else
                collElement(collCnt).fi = 2
                collElement(collCnt).la = outElement(f_Point).la
                collElement(collCnt).va = 0
                collElement(collCnt).co = outElement(f_Point).co
                collElement(collCnt).sx = outElement(s_Point - 1).ex
                collElement(collCnt).sy = outElement(s_Point - 1).ey
                collElement(collCnt).ex = outElement(f_Point).sx
                collElement(collCnt).ey = outElement(f_Point).sy
            End If
            ' Centre, angles, radius and bu come from the fitted circle in both branches; only the
            ' stored start and end points depend on the sign of the first bulge.
            collElement(collCnt).cx = set3.cx
            collElement(collCnt).cy = set3.cy
            collElement(collCnt).sa = set3.sa
            collElement(collCnt).ea = set3.ea
            collElement(collCnt).ra = set3.ra
            collElement(collCnt).bu = set3.bu
            collElement(collCnt).ci = (set3.ra * 2 * pi * (set3.ea - set3.sa) / (2 * pi))    '円弧長'20/10/13
            Dim clsCCl As New clsCommonCalc
            Dim pnt4 As pointData = clsCCl.getmidPoint(set3.cx, set3.cy, set3.ra, set3.sa, set3.ea)
            collElement(collCnt).mx = pnt4.X
            collElement(collCnt).my = pnt4.Y
            collCnt += 1

        End Sub
        '20/10/13


        Private Sub makeLine(ByVal firstX As Double, ByVal firstY As Double, ByVal secondX As Double, ByVal secondY As Double)       '線分の作成
            ' Fills column hndCnt of lastElement with alternating group codes and values: 8 for
            ' the layer, 6 for the linetype, 62 for the colour number, 10/20 for the start X/Y and
            ' 11/21 for the end X/Y. Layer, linetype and colour are fixed for every line.
            lastElement(0, hndCnt) = "LINE"
            lastElement(1, hndCnt) = "  8"
            lastElement(2, hndCnt) = "BASELAYER"
            lastElement(3, hndCnt) = "  6"
            lastElement(4, hndCnt) = "CONTINUOUS"
            lastElement(5, hndCnt) = " 62"
            lastElement(6, hndCnt) = "1"
            lastElement(7, hndCnt) = " 10"
            lastElement(8, hndCnt) = makeUniform(firstX)
            lastElement(9, hndCnt) = " 20"
            lastElement(10, hndCnt) = makeUniform(firstY)
            lastElement(11, hndCnt) = " 11"
            lastElement(12, hndCnt) = makeUniform(secondX)
            lastElement(13, hndCnt) = " 21"
            lastElement(14, hndCnt) = makeUniform(secondY)
            ' Code "  0" begins whatever record follows; the last two rows of the column are left
            ' empty.
            lastElement(15, hndCnt) = "  0"
            lastElement(16, hndCnt) = ""
            lastElement(17, hndCnt) = ""
            hndCnt += 1
            ' hndCnt is raised before the check, so 5001 records may be written before the message
            ' box. End then stops the whole program.
            If hndCnt > 5000 Then
                MsgBox("出力要素の数が予定数を越えました。", , "フローエラー(コード002)　DXF EDIT")
                End
            End If
        End Sub


    End Class

End Module
