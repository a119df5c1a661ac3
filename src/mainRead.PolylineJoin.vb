' Groups and rewrites drawing elements, then copies them into the shared dxfElem list. getElement
' scans transElement for runs of nearby arcs whose radii are close, and hands each run to Gousei
' with an averaged radius; any element that is not grouped goes to Mama. Kukei and Kukei2 can
' close a loop by fitting one arc through points of the last and first outElement entries. They
' store that arc in entry 0 and drop the count by one. addElm3 and addElm2 append outElement or
' transElement entries to dxfElem at the shared index ec, growing the array as they go. All of
' this state lives at class or module level, so if a Kukei method runs first, addElm3 no longer
' copies the merged last element.
Partial Module mainRead

    Partial Public Class clsPolyTask

        Private f As Object

        ''' <summary>
        ''' Splits transElement 0 to cnt - 1 into runs. A run starts at an arc (fi = 2) and takes
        ''' each following element whose radius and centre are close enough. Every test compares a
        ''' candidate with the run's first element, not with its neighbour. A run of two or more
        ''' goes to Gousei as its start index, an exclusive end index and the averaged radius. Any
        ''' other start element goes to Mama alone.
        ''' </summary>
        Private Sub getElement()

            Dim nS As Integer                               'スタート要素番号
            Dim rad As Double
            Dim i As Integer                                '要素番号
            Dim Ci As Integer                               '円弧要素数
            Dim Sum As Double                               '半径加算値
            Dim CalX As New clsCommonCalc                   '求めるための一般関数のインスタンス生成

            ' With cnt = 0 the test 0 > -1 holds at once, so nothing is called. Every path through
            ' the loop body moves nS forward or leaves, so the loop ends.
            nS = 0

            Do Until nS > cnt - 1

                ' A start at the last element has nothing after it to pair with, so it is passed
                ' on alone.
                If nS = cnt - 1 Then                        'cntは一筆書き前の要素数

                    Mama(nS)

                    Exit Do

                End If

                ' i holds the run's start while j walks forward; nS moves only once the run is
                ' closed.
                i = nS

                For j = i + 1 To cnt - 1

                    If transElement(i).fi = 2 Then                   '要素が円弧ならば

                        ' rad is the distance between the centre of the start arc and the centre
                        ' of the candidate.
                        rad = CalX.LenghtL(transElement(i).cx, transElement(i).cy, transElement(j).cx, transElement(j).cy)

                        ' The candidate's own fi is not tested, only its radius and centre.
                        ' Example: a start radius of 10 with convInfo.ra = 0.1 accepts radii
                        ' strictly between 9 and 11, and the centres must be closer than 10 times
                        ' convInfo.of.
                        If transElement(j).ra < transElement(i).ra * (1 + convInfo.ra) And transElement(j).ra > transElement(i).ra * (1 - convInfo.ra) And rad < transElement(i).ra * convInfo.of Then

                            ' The first match also counts the start element, so Sum and Ci then
                            ' cover both radii: radii 10 and 10.5 give Sum 20.5 and Ci 2.
                            If Ci = 0 Then

                                Sum = transElement(i).ra
                                Ci = 1

                            End If

                            Sum += transElement(j).ra
                            Ci += 1

                            ' A run that reaches the last element closes here. Its end is j + 1,
                            ' so the last element is included, and the method returns because
                            ' nothing is left to scan.
                            If j = cnt - 1 Then

                                If Ci = 0 Then

                                    Mama(nS)
                                    nS = j

                                    Exit For

                                End If

                                Dim avrR As Double
                                ' Mean radius scaled by convInfo.mo: radii 10, 10.5 and 9.8 give
                                ' 30.3 / 3 = 10.1, then times convInfo.mo.
                                avrR = Sum / Ci * convInfo.mo

                                ' Both branches make the same call, so the sign of bu does not
                                ' change the result.
                                If transElement(i).bu > 0.0 Then

                                    Gousei(i, j + 1, avrR)

                                    nS = j
                                    Ci = 0

                                Else

                                    Gousei(i, j + 1, avrR)

                                    nS = j
                                    Ci = 0

                                End If

                                Exit Sub

                            End If

                        Else

                            ' A mismatch straight after the start means no run formed, so the
                            ' start arc is passed on alone and the scan resumes at j.
                            If Ci = 0 Then

                                Mama(nS)
                                nS = j

                                Exit For

                            End If

                            ' A mismatch after a run closes it with j as the exclusive end, so the
                            ' mismatching element is left out and becomes the next start.
                            Dim avrR As Double
                            avrR = Sum / Ci * convInfo.mo

                            If transElement(i).bu > 0.0 Then

                                Gousei(i, j, avrR)

                                nS = j
                                Ci = 0

                            Else
                                Gousei(i, j, avrR)

                                nS = j
                                Ci = 0

                            End If

                            Exit For

                        End If

                    Else

                        ' A start that is not an arc is never grouped; it is passed on and the
                        ' scan moves to the next element.
                        Mama(nS)
                        nS = j

                        Exit For

                    End If

                Next

            Loop

        End Sub

        ''' <summary>
        ''' Closes a loop by replacing the first and last elements of outElement with one arc
        ''' through three points. It returns early when outElement is empty or polyInfo.cl is False.
        ''' </summary>
        Private Sub Kukei()

            Dim CalX As New clsCommonCalc                   '求めるための一般関数のインスタンス生成
            Dim TCP As New clsThreePoint                    '外心を求める関数のインスタンスを生成

            Dim Sum As Double                               '加算
            Dim brg As Double

            Dim Thrmin As Integer                           '閾値
            Dim rsp As Double                               '開始点と終点距離
            Dim r As Double
            Dim minCi As Integer
            Dim pLen As Double
            Dim th As Double
            Dim TCir As threePntData

            If outCnt = 0 Then

                Exit Sub

            End If

            ' rsp is the distance between the centres of the first and last elements. It is taken
            ' before the closed-loop check.
            rsp = CalX.LenghtL(outElement(0).cx, outElement(0).cy, outElement(outCnt - 1).cx, outElement(outCnt - 1).cy)

            If polyInfo.cl = False Then

                Exit Sub

            End If

            If outCnt = 0 Then

                Exit Sub

            End If

            ' convInfo.ra sets both the radius tolerance and the centre distance limit, unlike
            ' getElement, which uses convInfo.of for distance. Example: first radius 20 and
            ' convInfo.ra 0.05 accept a last radius strictly between 19 and 21, with the centres
            ' under 1 apart.
            If outElement(outCnt - 1).ra < outElement(0).ra * (1 + convInfo.ra) And outElement(outCnt - 1).ra > outElement(0).ra * (1 - convInfo.ra) And rsp < outElement(0).ra * convInfo.ra Then

                ' Indices 0 to 2 take the last element's start, middle and end; indices 3 to 5
                ' take the first element's start, middle and end.
                Dim tanC(6) As pointInfo

                ' Sum is the joined length. Each le is how far a point lies from the halfway mark
                ' Sum / 2, measured along the joined elements.
                Sum = outElement(0).ci + outElement(outCnt - 1).ci
                ' th is half the last element's length, which is the step from its start to its
                ' middle and from its middle to its end.
                th = outElement(outCnt - 1).ci / 2       '１分の距離

                r += th * 0.0 '半径
                tanC(0).le = System.Math.Abs(r - Sum / 2)
                tanC(0).x = outElement(outCnt - 1).sx
                tanC(0).y = outElement(outCnt - 1).sy

                r += th * 1.0
                tanC(1).le = System.Math.Abs(r - Sum / 2)
                tanC(1).x = outElement(outCnt - 1).mx
                tanC(1).y = outElement(outCnt - 1).my

                r += th
                tanC(2).le = System.Math.Abs(r - Sum / 2)
                tanC(2).x = outElement(outCnt - 1).ex
                tanC(2).y = outElement(outCnt - 1).ey

                ' For the first element the distance restarts at zero at its end point and grows
                ' toward its start, so index 5 is at 0 and index 3 is at its full length.
                th = outElement(0).ci / 2

                r = 0.0
                r += th * 0.0
                tanC(5).le = System.Math.Abs(r - Sum / 2)
                tanC(5).x = outElement(0).ex
                tanC(5).y = outElement(0).ey

                r += th * 1
                tanC(4).le = System.Math.Abs(r - Sum / 2)
                tanC(4).x = outElement(0).mx
                tanC(4).y = outElement(0).my

                r += th * 1
                tanC(3).le = System.Math.Abs(r - Sum / 2)
                tanC(3).x = outElement(0).sx
                tanC(3).y = outElement(0).sy

                ' Example: a last ci of 4 and a first ci of 6 give Sum 10, and le for indices 1 to
                ' 4 come out as 3, 1, 1 and 2. Only a strictly smaller value replaces the best, so
                ' the earlier of two equal values wins. Thrmin is 2, the last element's end point.
                minCi = 6
                brg = tanC(1).le
                Thrmin = 1
                ' Indices 0 and 5 are not searched because they are the fixed ends of the new arc.
                For i = 1 To minCi - 2
                    pLen = brg
                    If pLen > tanC(i).le Then


                        brg = tanC(i).le
                        Thrmin = i

                    Else

                        brg = brg
                    End If
                Next

                ' The fitted circle passes through the last element's start, the candidate nearest
                ' the halfway mark, and the first element's end.
                TCir = TCP.cir_3Point(tanC(0).x, tanC(0).y, tanC(Thrmin).x, tanC(Thrmin).y, tanC(5).x, tanC(5).y)

                ' outElement(0) becomes the joined arc: it takes the last element's start and
                ' keeps its own end.
                outElement(0).fi = 2                      '種類
                outElement(0).la = outElement(0).la '属性
                outElement(0).va = 0                      '属性２
                outElement(0).co = outElement(0).co      '頂点連結のための

                outElement(0).sx = outElement(outCnt - 1).sx                      '開始ｘ座標
                outElement(0).sy = outElement(outCnt - 1).sy                      '開始ｙ座標
                outElement(0).ex = outElement(0).ex                           '終点ｘ座標
                outElement(0).ey = outElement(0).ey                           '終点ｙ座標

                ' Centre, angles, radius and bulge all come from the fitted circle, so the old arc
                ' data of entry 0 is replaced.
                outElement(0).cx = TCir.cx                         '中心x座標
                outElement(0).cy = TCir.cy                        '中心y座標
                outElement(0).sa = TCir.sa                        '開始角度
                outElement(0).ea = TCir.ea           '終点角度
                outElement(0).ra = TCir.ra                           '半径
                outElement(0).bu = TCir.bu                        'バルジ
                ' Arc length is radius times the swept angle in radians, since the factors 2 * pi
                ' cancel. ra = 5, sa = 0 and ea = pi / 2 give about 7.854.
                outElement(0).ci = TCir.ra * 2 * pi * (TCir.ea - TCir.sa) / (2 * pi)                           '周長

                Dim midpoint As pointData                       '中点作成
                ' The new midpoint is taken on the fitted circle between its start and end angles.
                midpoint = CalX.getmidPoint(TCir.cx, TCir.cy, TCir.ra, TCir.sa, TCir.ea)

                outElement(0).mx = midpoint.X
                outElement(0).my = midpoint.Y

                ' Lowering outCnt leaves the old last element outside the counted range, so
                ' addElm3 stops at the new count and skips it.
                outCnt = outCnt - 1

            Else

                Exit Sub

            End If

        End Sub

        ''' <summary>
        ''' Runs the same loop-closing test as Kukei but with fixed thresholds. It marks
        ''' outElement(0) with fi = 1 and stores its angles in degrees.
        ''' </summary>
        Private Sub Kukei2()

            Dim CalX As New clsCommonCalc                   '求めるための一般関数のインスタンス生成
            Dim TCP As New clsThreePoint                    '外心を求める関数のインスタンスを生成

            Dim Sum As Double                               '加算
            Dim brg As Double

            Dim Thrmin As Integer                           '閾値
            Dim rsp As Double                               '開始点と終点距離
            Dim r As Double
            Dim minCi As Integer
            Dim pLen As Double
            Dim th As Double
            Dim TCir As threePntData

            Dim Rthshold As Single

            If outCnt = 0 Then

                Exit Sub

            End If

            ' A fixed 0.2 replaces convInfo.ra for the radius ratio and the centre distance alike.
            ' A first radius of 20 accepts last radii strictly between 16 and 24, with centres
            ' under 4 apart.
            Rthshold = 0.2
            rsp = CalX.LenghtL(outElement(0).cx, outElement(0).cy, outElement(outCnt - 1).cx, outElement(outCnt - 1).cy)

            If polyInfo.cl = False Then

                Exit Sub

            End If

            If outCnt = 0 Then

                Exit Sub

            End If

            If outElement(outCnt - 1).ra < outElement(0).ra * (1 + Rthshold) And outElement(outCnt - 1).ra > outElement(0).ra * (1 - Rthshold) And rsp < outElement(0).ra * Rthshold Then

                Dim tanC(6) As pointInfo

                ' Candidate points and their distances from the halfway mark are built exactly as
                ' in Kukei.
                Sum = outElement(0).ci + outElement(outCnt - 1).ci
                th = outElement(outCnt - 1).ci / 2       '１分の距離

                r += th * 0.0 '半径
                tanC(0).le = System.Math.Abs(r - Sum / 2)
                tanC(0).x = outElement(outCnt - 1).sx
                tanC(0).y = outElement(outCnt - 1).sy

                r += th * 1.0
                tanC(1).le = System.Math.Abs(r - Sum / 2)
                tanC(1).x = outElement(outCnt - 1).mx
                tanC(1).y = outElement(outCnt - 1).my

                r += th
                tanC(2).le = System.Math.Abs(r - Sum / 2)
                tanC(2).x = outElement(outCnt - 1).ex
                tanC(2).y = outElement(outCnt - 1).ey

                th = outElement(0).ci / 2

                r = 0.0
                r += th * 0.0
                tanC(5).le = System.Math.Abs(r - Sum / 2)
                tanC(5).x = outElement(0).ex
                tanC(5).y = outElement(0).ey

                r += th * 1
                tanC(4).le = System.Math.Abs(r - Sum / 2)
                tanC(4).x = outElement(0).mx
                tanC(4).y = outElement(0).my

                r += th * 1
                tanC(3).le = System.Math.Abs(r - Sum / 2)
                tanC(3).x = outElement(0).sx
                tanC(3).y = outElement(0).sy

                minCi = 6
                brg = tanC(1).le
                Thrmin = 1
                ' Indices 1 to 4 are searched, and the first of two equal distances wins.
                For i = 1 To minCi - 2
                    pLen = brg
                    If pLen > tanC(i).le Then


                        brg = tanC(i).le
                        Thrmin = i

                    Else

                        brg = brg
                    End If
                Next

                TCir = TCP.cir_3Point(tanC(0).x, tanC(0).y, tanC(Thrmin).x, tanC(Thrmin).y, tanC(5).x, tanC(5).y)

                ' With fi = 1, addElm3 later sends this entry down its line branch, which keeps
                ' only its start and end points and zeroes the circle data.
                outElement(0).fi = 1                      '種類
                outElement(0).la = outElement(0).la '属性
                outElement(0).va = 0                      '属性２
                outElement(0).co = outElement(0).co      '頂点連結のための

                outElement(0).sx = outElement(outCnt - 1).sx                      '開始ｘ座標
                outElement(0).sy = outElement(outCnt - 1).sy                      '開始ｙ座標
                outElement(0).ex = outElement(0).ex                           '終点ｘ座標
                outElement(0).ey = outElement(0).ey                           '終点ｙ座標

                outElement(0).cx = TCir.cx                         '中心x座標
                outElement(0).cy = TCir.cy                        '中心y座標
                ' The angles are stored in degrees: TCir.sa = pi / 2 is stored as 90.
                outElement(0).sa = TCir.sa * 180 / pi                        '開始角度
                outElement(0).ea = TCir.ea * 180 / pi           '終点角度
                outElement(0).ra = TCir.ra                           '半径
                outElement(0).bu = TCir.bu                        'バルジ
                ' The length and the midpoint below still use TCir's own angles, not the degree
                ' values just stored.
                outElement(0).ci = TCir.ra * 2 * pi * (TCir.ea - TCir.sa) / (2 * pi)                           '周長

                Dim wrData As pointData
                wrData = CalX.getmidPoint(TCir.cx, TCir.cy, TCir.ra, TCir.sa, TCir.ea)

                outElement(0).mx = wrData.X
                outElement(0).my = wrData.Y

                ' As in Kukei, the old last element drops out of the counted range.
                outCnt = outCnt - 1

            Else

                Exit Sub

            End If

        End Sub


        '登録文を作る部分（本来はここでコーディングではない）
        '登録文には構造体のモノたちの区別化とほかの構造体への情報伝達をおこなう
        Private Sub addElm3()

            ' Appends outElement entries 0 to outCnt - 1 to dxfElem, starting at the shared index
            ' ec, and then fills each entry's bounding boxes according to its kind.
            Dim Nc As Short
            Dim rc As rectPoint
            Dim Ca As New clsCommonCalc

            Dim midpoint As pointData      '中点作成

            ' Nc is a Short, so outCnt - 1 must stay within 32767.
            For Nc = 0 To outCnt - 1

                ' If the radius reaches convInfo.li, or the element is of kind 1, it is kept as a
                ' line with its end points only. Centre, angles, radius and bulge are zeroed, and
                ' length and angle come from those end points.
                If convInfo.li <= outElement(Nc).ra Or outElement(Nc).fi = 1 Then                         '外心を求めた後問題がある('ra')

                    ' The line branch forces fi to 1 and writes la into both la and va.
                    dxfElem(ec).fi = 1                    '種類
                    dxfElem(ec).la = outElement(Nc).la      '属性
                    dxfElem(ec).va = outElement(Nc).la   '属性２名
                    dxfElem(ec).co = outElement(Nc).co      '頂点連結のための

                    dxfElem(ec).sx = outElement(Nc).sx          '開始ｘ座標
                    dxfElem(ec).sy = outElement(Nc).sy         '開始ｙ座標
                    dxfElem(ec).ex = outElement(Nc).ex       '終点ｘ座標
                    dxfElem(ec).ey = outElement(Nc).ey     '終点ｙ座標

                    dxfElem(ec).cx = 0                      '中心x座標
                    dxfElem(ec).cy = 0                     '中心y座標
                    dxfElem(ec).sa = 0                       '開始角度
                    dxfElem(ec).ea = 0          '終点角度
                    dxfElem(ec).ra = 0                    '半径
                    dxfElem(ec).bu = 0                    'バルジ

                    dxfElem(ec).le = Ca.LenghtL(dxfElem(ec).sx, dxfElem(ec).sy, dxfElem(ec).ex, dxfElem(ec).ey)          '長さ
                    dxfElem(ec).an = Ca.Khantei(dxfElem(ec).ey - dxfElem(ec).sy, dxfElem(ec).ex - dxfElem(ec).sx)          '角度

                Else

                    ' The arc branch copies the circle data as it is, with fi kept. ci = ra * (ea
                    ' - sa): ra 2 over an angle span of 1.5 gives 3.
                    dxfElem(ec).fi = outElement(Nc).fi                    '種類
                    dxfElem(ec).la = outElement(Nc).la      '属性
                    dxfElem(ec).va = outElement(Nc).la   '属性２名
                    dxfElem(ec).co = outElement(Nc).co      '頂点連結のための

                    dxfElem(ec).sx = outElement(Nc).sx          '開始ｘ座標
                    dxfElem(ec).sy = outElement(Nc).sy         '開始ｙ座標
                    dxfElem(ec).ex = outElement(Nc).ex       '終点ｘ座標
                    dxfElem(ec).ey = outElement(Nc).ey     '終点ｙ座標

                    dxfElem(ec).cx = outElement(Nc).cx                      '中心x座標
                    dxfElem(ec).cy = outElement(Nc).cy                      '中心y座標
                    dxfElem(ec).sa = outElement(Nc).sa                        '開始角度
                    dxfElem(ec).ea = outElement(Nc).ea         '終点角度
                    dxfElem(ec).ra = outElement(Nc).ra                    '半径
                    dxfElem(ec).bu = outElement(Nc).bu              'バルジ

                    dxfElem(ec).ci = outElement(Nc).ra * 2 * pi * (outElement(Nc).ea - outElement(Nc).sa) / (2 * pi)    '周長

                    ' The midpoint is taken on the element's own circle between its start and end
                    ' angles.
                    midpoint = Ca.getmidPoint(outElement(Nc).cx, outElement(Nc).cy, outElement(Nc).ra, outElement(Nc).sa, outElement(Nc).ea)

                    dxfElem(ec).mx = midpoint.X
                    dxfElem(ec).my = midpoint.Y

                    dxfElem(ec).ci = dxfElem(ec).ra * pi * 2 * (dxfElem(ec).ea - dxfElem(ec).sa) / (2 * pi)


                End If

                ' Boxes depend on fi: 1 uses the two end points, 2 uses the arc and also the full
                ' circle, and 3 uses the circle. Any other fi leaves the box fields as they were.
                Select Case dxfElem(ec).fi
                    Case 1
                        rc = Ca.rectangSearchL(dxfElem(ec).sx, dxfElem(ec).sy, dxfElem(ec).ex, dxfElem(ec).ey)

                        dxfElem(ec).bx = rc.bx
                        dxfElem(ec).by = rc.by

                        dxfElem(ec).tx = rc.tx
                        dxfElem(ec).ty = rc.ty

                    Case 2
                        rc = Ca.rectangSearchA(dxfElem(ec).cx, dxfElem(ec).cy, dxfElem(ec).ra, dxfElem(ec).sa, dxfElem(ec).ea)

                        dxfElem(ec).bx = rc.bx
                        dxfElem(ec).by = rc.by

                        dxfElem(ec).tx = rc.tx
                        dxfElem(ec).ty = rc.ty

                        rc = Ca.rectangSearchC(dxfElem(ec).cx, dxfElem(ec).cy, dxfElem(ec).ra)

                        ' rx and ry are the left x and top y of the circle's box. rw and rh are
                        ' the diameter, so ra = 3 gives 6.
                        dxfElem(ec).rx = rc.bx
                        dxfElem(ec).ry = rc.ty
                        dxfElem(ec).rw = dxfElem(ec).ra * 2
                        dxfElem(ec).rh = dxfElem(ec).ra * 2

                    Case 3

                        ' A whole circle fills both boxes from one search, with rw and rh as the
                        ' diameter.
                        rc = Ca.rectangSearchC(dxfElem(ec).cx, dxfElem(ec).cy, dxfElem(ec).ra)

                        dxfElem(ec).bx = rc.bx
                        dxfElem(ec).by = rc.by

                        dxfElem(ec).tx = rc.tx
                        dxfElem(ec).ty = rc.ty

                        dxfElem(ec).rx = rc.bx
                        dxfElem(ec).ry = rc.ty
                        dxfElem(ec).rw = dxfElem(ec).ra * 2
                        dxfElem(ec).rh = dxfElem(ec).ra * 2
                End Select

                ' ec is shared between calls, so each call appends after whatever earlier calls
                ' wrote.
                ec = ec + 1

                ' When ec reaches a multiple of 100, dxfElem grows to upper bound ec + 100 and
                ' keeps its contents. At ec 100 it spans 0 to 200, and the next growth comes at
                ' 200. dxfElem must already reach index ec before the first write.
                If ec Mod 100 = 0 Then

                    ReDim Preserve dxfElem(ec + 100)

                End If

            Next

        End Sub
        ''' <summary>
        ''' Same copy as addElm3, but it reads transElement entries 0 to cnt - 1, as they are before
        ''' getElement groups them, and appends them to dxfElem at ec.
        ''' </summary>
        Private Sub addElm2()

            Dim Nc As Short
            Dim rc As rectPoint
            Dim Ca As New clsCommonCalc

            Dim midpoint As pointData      '中点作成

            ' Nc is a Short, so cnt - 1 must stay within 32767.
            For Nc = 0 To cnt - 1

                ' An element whose radius reaches convInfo.li, or whose fi is 1, is written as a
                ' line from its end points only, with its circle data zeroed.
                If convInfo.li <= transElement(Nc).ra Or transElement(Nc).fi = 1 Then                         '外心を求めた後問題がある('ra')

                    dxfElem(ec).fi = 1                    '種類
                    dxfElem(ec).la = transElement(Nc).la      '属性
                    dxfElem(ec).va = transElement(Nc).la   '属性２名
                    dxfElem(ec).co = transElement(Nc).co      '頂点連結のための

                    dxfElem(ec).sx = transElement(Nc).sx          '開始ｘ座標
                    dxfElem(ec).sy = transElement(Nc).sy         '開始ｙ座標
                    dxfElem(ec).ex = transElement(Nc).ex       '終点ｘ座標
                    dxfElem(ec).ey = transElement(Nc).ey     '終点ｙ座標

                    dxfElem(ec).cx = 0                      '中心x座標
                    dxfElem(ec).cy = 0                     '中心y座標
                    dxfElem(ec).sa = 0                       '開始角度
                    dxfElem(ec).ea = 0          '終点角度
                    dxfElem(ec).ra = 0                    '半径
                    dxfElem(ec).bu = 0                    'バルジ

                    dxfElem(ec).le = Ca.LenghtL(dxfElem(ec).sx, dxfElem(ec).sy, dxfElem(ec).ex, dxfElem(ec).ey)          '長さ
                    dxfElem(ec).an = Ca.Khantei(dxfElem(ec).ey - dxfElem(ec).sy, dxfElem(ec).ex - dxfElem(ec).sx)          '角度

                Else

                    dxfElem(ec).fi = transElement(Nc).fi                    '種類
                    dxfElem(ec).la = transElement(Nc).la      '属性
                    dxfElem(ec).va = transElement(Nc).la   '属性２名
                    dxfElem(ec).co = transElement(Nc).co      '頂点連結のための

                    dxfElem(ec).sx = transElement(Nc).sx          '開始ｘ座標
                    dxfElem(ec).sy = transElement(Nc).sy         '開始ｙ座標
                    dxfElem(ec).ex = transElement(Nc).ex       '終点ｘ座標
                    dxfElem(ec).ey = transElement(Nc).ey     '終点ｙ座標

                    dxfElem(ec).cx = transElement(Nc).cx                      '中心x座標
                    dxfElem(ec).cy = transElement(Nc).cy                      '中心y座標
                    dxfElem(ec).sa = transElement(Nc).sa                        '開始角度
                    dxfElem(ec).ea = transElement(Nc).ea         '終点角度
                    dxfElem(ec).ra = transElement(Nc).ra                    '半径
                    dxfElem(ec).bu = transElement(Nc).bu              'バルジ

                    ' The arc length uses the copied angles: ra 4 over a span of 0.5 gives 2.
                    dxfElem(ec).ci = transElement(Nc).ra * 2 * pi * (transElement(Nc).ea - transElement(Nc).sa) / (2 * pi)    '周長

                    midpoint = Ca.getmidPoint(transElement(Nc).cx, transElement(Nc).cy, transElement(Nc).ra, transElement(Nc).sa, transElement(Nc).ea)

                    dxfElem(ec).mx = midpoint.X
                    dxfElem(ec).my = midpoint.Y

                    dxfElem(ec).ci = dxfElem(ec).ra * pi * 2 * (dxfElem(ec).ea - dxfElem(ec).sa) / (2 * pi)


                End If

                ' Boxes are filled by fi in the same way as in addElm3.
                Select Case dxfElem(ec).fi
                    Case 1
                        rc = Ca.rectangSearchL(dxfElem(ec).sx, dxfElem(ec).sy, dxfElem(ec).ex, dxfElem(ec).ey)

                        dxfElem(ec).bx = rc.bx
                        dxfElem(ec).by = rc.by

                        dxfElem(ec).tx = rc.tx
                        dxfElem(ec).ty = rc.ty

                    Case 2
                        rc = Ca.rectangSearchA(dxfElem(ec).cx, dxfElem(ec).cy, dxfElem(ec).ra, dxfElem(ec).sa, dxfElem(ec).ea)

                        dxfElem(ec).bx = rc.bx
                        dxfElem(ec).by = rc.by

                        dxfElem(ec).tx = rc.tx
                        dxfElem(ec).ty = rc.ty

                        rc = Ca.rectangSearchC(dxfElem(ec).cx, dxfElem(ec).cy, dxfElem(ec).ra)

                        dxfElem(ec).rx = rc.bx
                        dxfElem(ec).ry = rc.ty
                        dxfElem(ec).rw = dxfElem(ec).ra * 2
                        dxfElem(ec).rh = dxfElem(ec).ra * 2

                    Case 3

                        rc = Ca.rectangSearchC(dxfElem(ec).cx, dxfElem(ec).cy, dxfElem(ec).ra)

                        dxfElem(ec).bx = rc.bx
                        dxfElem(ec).by = rc.by

                        dxfElem(ec).tx = rc.tx
                        dxfElem(ec).ty = rc.ty

                        dxfElem(ec).rx = rc.bx
                        dxfElem(ec).ry = rc.ty
                        dxfElem(ec).rw = dxfElem(ec).ra * 2
                        dxfElem(ec).rh = dxfElem(ec).ra * 2
                End Select

                ec = ec + 1

                ' Growth follows the same rule as in addElm3, and both methods share ec and
                ' dxfElem.
                If ec Mod 100 = 0 Then

                    ReDim Preserve dxfElem(ec + 100)

                End If

            Next

        End Sub


    End Class


End Module
