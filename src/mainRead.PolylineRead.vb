' Reads one DXF POLYLINE from group-code/value line pairs, drops any vertex that repeats the one
' before it, and turns the rest into output elements. readPolyline reads lines from an open file
' number, while readPolyline_new walks the shared dxfLines array and returns the index where it
' stopped. Both fill the shared polyElement array through readVertex, which advances vercnt. At
' SEQEND, when smoothing is allowed, makeElement estimates an arc or line for each segment from
' circles through neighbouring vertices, and later steps such as getElement2 merge similar arcs
' and write the result; otherwise changeElement1 and writePolyline handle the vertices. Afterwards
' the shared arrays and counters are reset so the next polyline starts empty, and going past 3000
' vertices or elements shows a message and ends the program.
Partial Module mainRead
    Partial Public Class clsPolyTask

        ''' <summary>
        ''' Expects the next line to be a group code, since each pass reads a code line and then its
        ''' value line; it returns once one polyline has been handled, or at end of file.
        ''' </summary>
        Public Sub readPolyline(ByVal fileNo As Integer)
            Dim cathLine As String
            Dim valPoint As Double
            Static readInfo2 As polCont

            ' convInfo is set to the same fixed values on every call, so nothing left by an
            ' earlier polyline carries over.
            convInfo.ra = 0.3F
            convInfo.of = 0.5F
            convInfo.mo = 1
            convInfo.li = 1000

            ' Static, so the value survives between calls; once it is True, nothing in these
            ' methods sets it back to False.
            Static smorthing_check As Object = False
            Dim ss As Boolean
            ' The default of False means a missing setting also disables smoothing.
            ss = GetSetting("DXF_edit", "output", "smorthing", False)
            If ss = False Then smorthing_check = True

            ' The index range 0..3000 matches the limit readVertex checks before it stops the
            ' program.
            Erase polyElement
            ReDim polyElement(3000)
            ' The polyline stays open unless a code 70 with value 1 is read before the vertices.
            polyInfo.cl = False

            ' Lines come in pairs, a group code then its value, so every branch consumes exactly
            ' one value line and the next pass lands on a code again.
            Do
                cathLine = LineInput(fileNo)
                valPoint = Val(cathLine)
                If valPoint = 8 Then '　レイヤー名
                    cathLine = LineInput(fileNo)
                    polyInfo.la = cathLine

                ElseIf valPoint = 70 Then '閉じるフラグ
                    cathLine = LineInput(fileNo)
                    If Val(cathLine) = 1 Then polyInfo.cl = True

                ElseIf valPoint = 0 Then 'フィーチャー持つライン
                    cathLine = LineInput(fileNo)
                    ' Only a 0 followed by VERTEX starts the vertex loop; any other entity name is
                    ' passed over and the outer loop keeps reading.
                    If cathLine = "VERTEX" Then
                        Do
                            ' Each pass reads up to two vertices, and the second call is made only
                            ' when the first did not reach SEQEND, so ef is tested after either
                            ' call.
                            readInfo2 = readVertex(fileNo)
                            If readInfo2.bf = True Then smorthing_check = readInfo2.bf
                            If readInfo2.ef = False Then
                                readInfo2 = readVertex(fileNo)
                                ' A vertex carrying a bulge, read by either call, turns smoothing
                                ' off for this and all later polylines.
                                If readInfo2.bf = True Then smorthing_check = readInfo2.bf
                            End If
                            ' Smoothing path, taken only when the setting allows it and no bulge
                            ' has been seen; makeElement fills newElement and transElement from
                            ' polyElement before the later steps run.
                            If smorthing_check = False And readInfo2.ef = True Then
                                '　DXF形式のオブジェクト生成
                                makeElement()
                                '　OBJECT用のユーザー定義
                                getElement()
                                Kukei()
                                writePolyline()
                                '重複要素削除
                                Erase polyElement : ReDim polyElement(3000)
                                ' Arrays and counters go back to zero, so the next polyline's
                                ' vertices start at slot 0 and its elements at index cnt = 0.
                                Erase outElement : ReDim outElement(3000)
                                Erase collElement : ReDim collElement(3000)
                                vercnt = 0
                                cnt = 0
                                polyInfo.cl = False
                                outCnt = 0 : collCnt = 0
                                Exit Sub
                            End If
                            ' Reached when smoothing is off or a bulge was seen; collElement and
                            ' collCnt are not reset on this path.
                            If readInfo2.ef = True Then
                                changeElement1()
                                writePolyline()
                                Erase polyElement : ReDim polyElement(3000)
                                Erase outElement : ReDim outElement(3000)
                                vercnt = 0
                                cnt = 0
                                polyInfo.cl = False
                                Exit Sub
                            End If
                        Loop Until EOF(fileNo) = True
                    End If
                Else
                    ' Any other group code: its value line is read and discarded.
                    cathLine = LineInput(fileNo)
                End If
            Loop Until EOF(fileNo) = True
        End Sub

        ''' <summary>
        ''' Follows the same flow as readPolyline but over dxfLines. filecol is the index just
        ''' before the first group code to read, and the result is the index of the last line
        ''' consumed: the SEQEND name line, or the last array index when the data runs out.
        ''' </summary>
        Public Function readPolyline_new(ByVal filecol As Integer) As Integer
            Dim cathLine As String
            Dim valPoint As Double
            Static readInfo2 As polCont

            ' col always points at the line being examined; each branch advances it past the value
            ' it reads.
            Dim col As Integer = filecol + 1

            convInfo.ra = 0.3F
            convInfo.of = 0.5F
            convInfo.mo = 1
            convInfo.li = 1000

            Static smorthing_check As Object = False
            Dim ss As Boolean
            ss = GetSetting("DXF_edit", "output", "smorthing", False)
            If ss = False Then smorthing_check = True

            Erase polyElement
            ReDim polyElement(3000)
            polyInfo.cl = False

            Do
                cathLine = dxfLines(col)
                valPoint = Val(cathLine)
                If valPoint = 8 Then '　レイヤー名
                    col = col + 1
                    cathLine = dxfLines(col)
                    polyInfo.la = cathLine

                ElseIf valPoint = 70 Then '閉じるフラグ
                    col = col + 1
                    cathLine = dxfLines(col)
                    If Val(cathLine) = 1 Then polyInfo.cl = True

                ElseIf valPoint = 0 Then 'フィーチャー持つライン
                    col = col + 1
                    cathLine = dxfLines(col)
                    If cathLine = "VERTEX" Then
                        Do
                            ' readVertex starts at col + 1 and reports in lc the line holding the
                            ' next entity name, so copying lc back into col keeps the position
                            ' continuous from one vertex to the next.
                            readInfo2 = readVertex(col)
                            col = readInfo2.lc
                            If readInfo2.bf = True Then smorthing_check = readInfo2.bf
                            If readInfo2.ef = False Then
                                readInfo2 = readVertex(col)
                                col = readInfo2.lc
                                If readInfo2.bf = True Then smorthing_check = readInfo2.bf
                            End If
                            ' Same smoothing path as readPolyline, except that getElement2 merges
                            ' runs of similar neighbouring arcs.
                            If smorthing_check = False And readInfo2.ef = True Then
                                '　DXF形式のオブジェクト生成
                                makeElement()
                                '　OBJECT用のユーザー定義
                                getElement2()

                                Kukei()
                                writePolyline()
                                '重複要素削除
                                Erase polyElement : ReDim polyElement(3000)
                                Erase outElement : ReDim outElement(3000)
                                Erase collElement : ReDim collElement(3000)
                                vercnt = 0
                                cnt = 0
                                polyInfo.cl = False
                                outCnt = 0 : collCnt = 0
                                ' The caller continues reading after the SEQEND name line at this
                                ' index.
                                Return col

                            End If
                            If readInfo2.ef = True Then
                                changeElement1()
                                ' On this path outCnt is set to the element count before writing
                                ' and cleared afterwards with the other counters.
                                outCnt = cnt
                                writePolyline()
                                Erase polyElement : ReDim polyElement(3000)
                                Erase outElement : ReDim outElement(3000)
                                vercnt = 0
                                cnt = 0
                                outCnt = 0
                                polyInfo.cl = False
                                Return col
                            End If
                        Loop Until col = dxfLines.Length - 1
                    End If
                Else
                    col = col + 1
                    cathLine = dxfLines(col)
                End If
                ' Steps past the value line read in this pass onto the next group code.
                col = col + 1
            Loop Until col = dxfLines.Length - 1
            Return col
        End Function

        ''' <summary>
        ''' Reads one vertex's group codes from cathCol + 1 into polyElement(vercnt) until a 0 code
        ''' names VERTEX, SEQEND or ENDSEC. The result's lc is the index of that name line, ef is
        ''' True at SEQEND, and bf is True when code 42 appeared.
        ''' </summary>
        Private Function readVertex(ByVal cathCol As Integer) As polCont
            Dim cathLine As String
            Dim bfCheck As Integer
            Dim valPoint As Double
            Dim readInfo As polCont
            ' Static, so the previous vertex's X and Y stay available between calls for the repeat
            ' test.
            Static startX As Double
            Static startY As Double

            readInfo.ef = False
            ' Bulge and fit start at 0, so a slot reused after a repeated vertex does not keep
            ' that vertex's values.
            polyElement(vercnt).bu = 0
            polyElement(vercnt).fit = 0
            bfCheck = 0
            Do
                cathCol = cathCol + 1
                cathLine = dxfLines(cathCol)
                valPoint = Val(cathLine)
                If valPoint = 10 Then '座標値X
                    cathCol = cathCol + 1
                    cathLine = dxfLines(cathCol)
                    polyElement(vercnt).X = Val(cathLine)
                    ' bfCheck reaches 2 only when X and then Y both equal the previous vertex.
                    ' The first vertex of a polyline has no previous one.
                    If vercnt > 0 And startX = polyElement(vercnt).X Then bfCheck = 1
                    startX = polyElement(vercnt).X
                ElseIf valPoint = 20 Then '座標値Y
                    cathCol = cathCol + 1
                    cathLine = dxfLines(cathCol)
                    polyElement(vercnt).Y = Val(cathLine)
                    ' Y only counts when X already matched in this vertex, so a repeat is detected
                    ' only when code 10 comes before code 20.
                    If bfCheck = 1 And startY = polyElement(vercnt).Y Then bfCheck = bfCheck + 1
                    startY = polyElement(vercnt).Y
                ElseIf valPoint = 42 Then  'バックルの角度Ｄ２３（省略可）
                    ' Any code 42 sets bf, even with a value of 0, and the callers then turn
                    ' smoothing off.
                    readInfo.bf = True
                    cathCol = cathCol + 1
                    cathLine = dxfLines(cathCol)
                    polyElement(vercnt).bu = Val(cathLine)
                ElseIf valPoint = 70 Then 'フィット
                    cathCol = cathCol + 1
                    cathLine = dxfLines(cathCol)
                    ' Only a flag value of exactly 1 is stored; any other value leaves fit at 0.
                    If Val(cathLine) = 1 Then
                        polyElement(vercnt).fit = Val(cathLine)
                    End If
                ElseIf valPoint = 0 Then 'フィーチャー持つライン
                    cathCol = cathCol + 1
                    cathLine = dxfLines(cathCol)
                    If cathLine = "VERTEX" Then
                        Exit Do
                    ElseIf cathLine = "ENDSEC" Then
                        ' ENDSEC returns at once: ef stays False and vercnt is not advanced, so
                        ' this slot can be overwritten.
                        readInfo.lc = cathCol
                        Return readInfo
                    ElseIf cathLine = "SEQEND" Then
                        readInfo.ef = True
                        Exit Do
                    End If
                Else
                    ' Unknown group code: its value line is skipped.
                    cathCol = cathCol + 1
                    cathLine = dxfLines(cathCol)
                    cathLine = cathLine
                End If
            Loop Until cathCol = dxfLines.Length - 1
            ' A repeat of the previous vertex keeps vercnt, so the next vertex overwrites this
            ' slot. For example, (5,5) followed by (5,5) stores one point.
            If bfCheck = 2 Then
                vercnt = vercnt
            Else
                vercnt = vercnt + 1
            End If
            ' End stops the whole program after the message, not just this read.
            If vercnt > 3000 Then
                MsgBox("VERTEXの数が予定数を越えました。", , "フローエラー　DXF EDIT") : End
            End If
            readInfo.lc = cathCol
            Return readInfo
        End Function

        ''' <summary>
        ''' Turns polyElement(0..vercnt-1) into cnt segments in transElement, each a line or an arc.
        ''' For each segment it fits circles with cir_3Point through three consecutive vertices, one
        ''' on each side: fbu uses the previous vertex and bbu the next. Each circle's bulge is
        ''' scaled by this segment's share of the two segment lengths, and the two sides are
        ''' averaged into the segment's bulge.
        ''' </summary>
        Private Sub makeElement()
            Dim es As Integer
            Dim clsCircle As New clsThreePoint

            Dim clsDxf As New clsDxfConv
            Dim clsCalc As New clsCommonCalc
            Dim circleInfo2 As threePntData

            Dim leng2 As Double
            Dim dat_Line As threePntData

            ' Two vertices give one straight element at index 0 (es is still 0) and set cnt to 1
            ' without using newElement.
            If vercnt = 2 Then
                transElement(es).fl = 0
                transElement(es).fi = 1
                transElement(es).la = ""
                transElement(es).va = ""
                transElement(es).co = 0
                transElement(es).sx = polyElement(es).X
                transElement(es).sy = polyElement(es).Y
                transElement(es).mx = (polyElement(es).X + polyElement(es + 1).X) / 2
                transElement(es).my = (polyElement(es).Y + polyElement(es + 1).Y) / 2
                transElement(es).ex = polyElement(es + 1).X
                transElement(es).ey = polyElement(es + 1).Y
                transElement(es).cx = 0
                transElement(es).cy = 0
                transElement(es).sa = 0
                transElement(es).ea = 0
                transElement(es).ra = 0
                transElement(es).le = 0
                transElement(es).an = 0
                transElement(es).bu = 0
                transElement(es).la = "1"
                transElement(es).va = "CONTINUOUS"
                transElement(es).co = 1
                cnt = 1
            ElseIf vercnt = 1 Then
                ' A single vertex produces no element and leaves cnt unchanged.
                Exit Sub
            Else
                ' Segment es runs from vertex es to es+1. When cnt is 0 on entry, newElement(cnt)
                ' shares its index with segment es and newElement(cnt - 1) is the previous
                ' segment.
                For es = 0 To vercnt - 2
                    '　必要な情報をを出力用DXF形式algorithムに代入
                    If es = 0 Then
                        ' The first segment has no previous vertex, so fbu is 0 and only the
                        ' circle through vertices 0, 1 and 2 sets bbu.
                        newElement(cnt).sx = polyElement(es).X
                        newElement(cnt).sy = polyElement(es).Y
                        newElement(cnt).ex = polyElement(es + 1).X
                        newElement(cnt).ey = polyElement(es + 1).Y
                        newElement(cnt).lo = clsCalc.LenghtL(polyElement(es).X, polyElement(es).Y, polyElement(es + 1).X, polyElement(es + 1).Y)
                        newElement(cnt).bu = 0
                        newElement(cnt).fbu = 0
                        circleInfo2 = clsCircle.cir_3Point(polyElement(es).X, polyElement(es).Y, polyElement(es + 1).X, polyElement(es + 1).Y, polyElement(es + 2).X, polyElement(es + 2).Y)
                        leng2 = clsCalc.LenghtL(polyElement(es + 1).X, polyElement(es + 1).Y, polyElement(es + 2).X, polyElement(es + 2).Y)
                        ' Example: circle bulge 0.4, this segment 3 long and the next 1 long gives
                        ' bbu = 0.4 * 3 / 4 = 0.3.
                        newElement(cnt).bbu = circleInfo2.bu * newElement(cnt).lo / (newElement(cnt).lo + leng2)
                        newElement(cnt).an = circleInfo2.va

                    ElseIf es = vercnt - 2 Then
                        ' The last segment has no next vertex, so bbu is 0 and only fbu comes from
                        ' the circle through the previous, start and end vertices.
                        newElement(cnt).sx = polyElement(es).X
                        newElement(cnt).sy = polyElement(es).Y
                        newElement(cnt).ex = polyElement(es + 1).X
                        newElement(cnt).ey = polyElement(es + 1).Y
                        newElement(cnt).lo = clsCalc.LenghtL(polyElement(es).X, polyElement(es).Y, polyElement(es + 1).X, polyElement(es + 1).Y)
                        newElement(cnt).bu = 0
                        circleInfo2 = clsCircle.cir_3Point(polyElement(es - 1).X, polyElement(es - 1).Y, polyElement(es).X, polyElement(es).Y, polyElement(es + 1).X, polyElement(es + 1).Y)
                        newElement(cnt).fbu = circleInfo2.bu * newElement(cnt).lo / (newElement(cnt).lo + newElement(cnt - 1).lo)
                        newElement(cnt).bbu = 0
                        newElement(cnt).an = circleInfo2.va

                    Else
                        ' Middle segment: fbu comes from vertices es-1, es, es+1 and bbu from es,
                        ' es+1, es+2, each weighted by length against the neighbouring segment on
                        ' that side.
                        newElement(cnt).sx = polyElement(es).X
                        newElement(cnt).sy = polyElement(es).Y
                        newElement(cnt).ex = polyElement(es + 1).X
                        newElement(cnt).ey = polyElement(es + 1).Y
                        newElement(cnt).lo = clsCalc.LenghtL(polyElement(es).X, polyElement(es).Y, polyElement(es + 1).X, polyElement(es + 1).Y)
                        newElement(cnt).bu = 0
                        circleInfo2 = clsCircle.cir_3Point(polyElement(es - 1).X, polyElement(es - 1).Y, polyElement(es).X, polyElement(es).Y, polyElement(es + 1).X, polyElement(es + 1).Y)
                        newElement(cnt).fbu = circleInfo2.bu * newElement(cnt).lo / (newElement(cnt).lo + newElement(cnt - 1).lo)
                        circleInfo2 = clsCircle.cir_3Point(polyElement(es).X, polyElement(es).Y, polyElement(es + 1).X, polyElement(es + 1).Y, polyElement(es + 2).X, polyElement(es + 2).Y)
                        leng2 = clsCalc.LenghtL(polyElement(es + 1).X, polyElement(es + 1).Y, polyElement(es + 2).X, polyElement(es + 2).Y)
                        newElement(cnt).bbu = circleInfo2.bu * newElement(cnt).lo / (newElement(cnt).lo + leng2)
                        newElement(cnt).an = circleInfo2.va
                    End If
                    newElement(cnt).la = " 1"
                    cnt = cnt + 1
                    If cnt > 3000 Then MsgBox("出力要素の数が予定数を越えました。", , "フローエラー(コード003)　DXF EDIT") : End
                Next es
                ' A closing segment from the last vertex back to the first is added when X or Y
                ' differ. Its bulges and the facing bulges of the first and previous segments are
                ' taken from circles that wrap across the join.
                If polyInfo.cl = True And (polyElement(0).X <> polyElement(vercnt - 1).X Or polyElement(0).Y <> polyElement(vercnt - 1).Y) Then
                    newElement(cnt).sx = polyElement(vercnt - 1).X
                    newElement(cnt).sy = polyElement(vercnt - 1).Y
                    newElement(cnt).ex = polyElement(0).X
                    newElement(cnt).ey = polyElement(0).Y
                    newElement(cnt).lo = clsCalc.LenghtL(polyElement(vercnt - 1).X, polyElement(vercnt - 1).Y, polyElement(0).X, polyElement(0).Y)
                    newElement(cnt).bu = 0
                    circleInfo2 = clsCircle.cir_3Point(polyElement(vercnt - 2).X, polyElement(vercnt - 2).Y, polyElement(vercnt - 1).X, polyElement(vercnt - 1).Y, polyElement(0).X, polyElement(0).Y)
                    leng2 = clsCalc.LenghtL(polyElement(vercnt - 2).X, polyElement(vercnt - 2).Y, polyElement(vercnt - 1).X, polyElement(vercnt - 1).Y)
                    newElement(cnt).fbu = circleInfo2.bu * newElement(cnt).lo / (newElement(cnt).lo + newElement(cnt - 1).lo)
                    ' The former last segment got bbu 0 in the loop; it now takes its back bulge
                    ' from the circle across the new closing segment.
                    newElement(cnt - 1).bbu = circleInfo2.bu * newElement(cnt - 1).lo / (newElement(cnt - 1).lo + newElement(cnt).lo)
                    circleInfo2 = clsCircle.cir_3Point(polyElement(vercnt - 1).X, polyElement(vercnt - 1).Y, polyElement(0).X, polyElement(0).Y, polyElement(1).X, polyElement(1).Y)
                    newElement(cnt).bbu = circleInfo2.bu * newElement(cnt).lo / (newElement(cnt).lo + newElement(0).lo)
                    newElement(0).fbu = circleInfo2.bu * newElement(0).lo / (newElement(0).lo + newElement(cnt).lo)
                    cnt = cnt + 1

                ElseIf polyInfo.cl = True And polyElement(0).X = polyElement(vercnt - 1).X And polyInfo.cl = True And polyElement(0).Y = polyElement(vercnt - 1).Y Then
                    ' The ends meet, so the loop already ends at vertex 0; the circle through
                    ' vertices vercnt-2, 0 and 1 spans the join and sets the first segment's fbu
                    ' and the last segment's bbu.
                    circleInfo2 = clsCircle.cir_3Point(polyElement(vercnt - 2).X, polyElement(vercnt - 2).Y, polyElement(0).X, polyElement(0).Y, polyElement(1).X, polyElement(1).Y)
                    newElement(0).fbu = circleInfo2.bu * newElement(0).lo / (newElement(0).lo + newElement(cnt - 1).lo)
                    leng2 = clsCalc.LenghtL(polyElement(0).X, polyElement(0).Y, polyElement(1).X, polyElement(1).Y)
                    newElement(cnt - 1).bbu = circleInfo2.bu * newElement(cnt - 1).lo / (newElement(cnt - 1).lo + newElement(0).lo)

                ElseIf polyInfo.cl = False And polyElement(0).X = polyElement(vercnt - 1).X And polyInfo.cl = False And polyElement(0).Y = polyElement(vercnt - 1).Y Then
                    ' Not flagged closed, but the ends coincide, so it gets the same join
                    ' treatment as a closed polyline whose ends meet.
                    circleInfo2 = clsCircle.cir_3Point(polyElement(vercnt - 2).X, polyElement(vercnt - 2).Y, polyElement(0).X, polyElement(0).Y, polyElement(1).X, polyElement(1).Y)
                    newElement(0).fbu = circleInfo2.bu * newElement(0).lo / (newElement(0).lo + newElement(cnt - 1).lo)
                    leng2 = clsCalc.LenghtL(polyElement(0).X, polyElement(0).Y, polyElement(1).X, polyElement(1).Y)
                    newElement(cnt - 1).bbu = circleInfo2.bu * newElement(cnt - 1).lo / (newElement(cnt - 1).lo + newElement(0).lo)

                Else
                    ' An open polyline's end segments have only one neighbour each. Doubling the
                    ' one side makes the average below equal that side alone, e.g. fbu 0, bbu 0.3
                    ' becomes 0.6 and averages back to 0.3.
                    newElement(0).bbu = newElement(0).bbu * 2
                    newElement(cnt - 1).fbu = newElement(cnt - 1).fbu * 2
                End If

                ' A segment becomes a line when fbu + bbu is 0, which includes sides that cancel,
                ' such as 0.2 and -0.2; otherwise it becomes an arc.
                For es = 0 To cnt - 1 '円弧要素の推定
                    If newElement(es).fbu + newElement(es).bbu = 0 Then
                        ''''直線だった場合の処理
                        transElement(es).fl = 0
                        transElement(es).fi = 1
                        transElement(es).la = newElement(es).la
                        transElement(es).va = ""
                        transElement(es).co = 0
                        transElement(es).sx = newElement(es).sx
                        transElement(es).sy = newElement(es).sy
                        transElement(es).mx = (newElement(es).sx + newElement(es).ex) / 2
                        transElement(es).my = (newElement(es).sy + newElement(es).ey) / 2
                        transElement(es).ex = newElement(es).ex
                        transElement(es).ey = newElement(es).ey
                        transElement(es).cx = 0
                        transElement(es).cy = 0
                        transElement(es).sa = 0
                        transElement(es).ea = 0
                        transElement(es).ra = 0
                        transElement(es).le = 0
                        transElement(es).an = 0
                        transElement(es).bu = 0
                    Else
                        transElement(es).fl = 0
                        transElement(es).fi = 2
                        transElement(es).la = ""
                        transElement(es).va = ""
                        transElement(es).co = 0
                        ' Example: fbu 0.1 and bbu 0.3 give bu 0.2, and getArc's result fills the
                        ' remaining geometry fields for this arc.
                        newElement(es).bu = (newElement(es).fbu + newElement(es).bbu) / 2
                        dat_Line = clsDxf.getArc(newElement(es).sx, newElement(es).sy, newElement(es).ex, newElement(es).ey, newElement(es).bu)

                        transElement(es).sx = newElement(es).sx
                        transElement(es).sy = newElement(es).sy
                        transElement(es).mx = dat_Line.mx
                        transElement(es).my = dat_Line.my
                        transElement(es).ex = newElement(es).ex
                        transElement(es).ey = newElement(es).ey
                        transElement(es).cx = dat_Line.cx
                        transElement(es).cy = dat_Line.cy
                        transElement(es).sa = dat_Line.sa
                        transElement(es).ea = dat_Line.ea
                        transElement(es).ra = dat_Line.ra
                        transElement(es).le = dat_Line.le
                        transElement(es).an = dat_Line.an
                        transElement(es).bu = newElement(es).bu
                        ' Sweep as a fraction of 2 * pi (one turn in radians) times the
                        ' circumference, i.e. ra*(ea-sa). Example: ra=10, sweep 0.5 gives about 5.
                        transElement(es).ci = dat_Line.ra * pi * 2 * (dat_Line.ea - dat_Line.sa) / (2 * pi)

                    End If
                    ' These three assignments apply to every segment and replace whatever either
                    ' branch set above.
                    transElement(es).la = "1"
                    transElement(es).va = "CONTINUOUS"
                    transElement(es).co = 1
                Next
            End If
        End Sub

        ''' <summary>
        ''' Walks transElement(0..cnt-1) in order and groups consecutive arcs whose radius lies
        ''' within 20% of the group's first arc and whose centre lies within 20% of that radius of
        ''' the first arc's centre. A group of two or more goes to Gousei with the mean radius, and
        ''' every element outside such a group goes to Mama. cnt3 marks the start of the current
        ''' group and only moves forward.
        ''' </summary>
        Private Sub getElement2()
            Dim kazu As Integer
            Dim First As Integer
            Dim SecondST As Integer
            Dim newRadius As Double
            Dim cnt3 As Integer

            Dim clsCalc As New clsCommonCalc
            Dim clstwo As New clsTwoPoint

            Dim rad As Double
            ' rangeRate bounds the radius difference and FT the centre distance, both as fractions
            ' of the first arc's radius. Example: a first radius of 10 accepts radii between 8 and
            ' 12 whose centres lie closer than 2.
            Dim rangeRate As Single = 0.2
            Dim FT As Single = 0.2
            Dim cot As Single = 1
            Dim avrR As Double

            cnt3 = 0 'frist変数
            ' A cnt of 0 skips the loop, and a cnt of 1 sends the single element to Mama at once.
            Do Until cnt3 > cnt - 1
                If cnt3 = cnt - 1 Then
                    Mama(cnt3)
                    Exit Sub
                End If
                First = cnt3
                For SecondST = First + 1 To cnt - 1
                    If transElement(First).fi = 2 Then
                        ' Each candidate is compared with the group's first arc, not with the
                        ' running mean.
                        rad = clsCalc.LenghtL(transElement(First).cx, transElement(First).cy, transElement(SecondST).cx, transElement(SecondST).cy)
                        If transElement(SecondST).ra < transElement(First).ra * (1 + rangeRate) And _
                           transElement(SecondST).ra > transElement(First).ra * (1 - rangeRate) And _
                           rad < transElement(First).ra * FT Then
                            ' On the first match the first arc's radius is counted as well.
                            ' Example: radii 10, 10.5 and 9.8 sum to 30.3 over kazu 3, giving a
                            ' mean of 10.1.
                            If kazu = 0 Then
                                newRadius = transElement(First).ra
                                kazu = 1
                            End If
                            newRadius = newRadius + transElement(SecondST).ra
                            kazu = kazu + 1

                            ' The group reaches the last element, so it ends one past it and the
                            ' method finishes.
                            If SecondST = cnt - 1 Then
                                If kazu = 0 Then Mama(cnt3) : cnt3 = SecondST : Exit For
                                ' With cot at 1, avrR is the mean radius of the run. kazu starts at
                                ' 0 on each call and returns to 0 after every merge.
                                avrR = newRadius / kazu * cot
                                If transElement(First).bu > 0 Then
                                    Gousei(First, SecondST + 1, avrR)
                                    cnt3 = SecondST : kazu = 0
                                Else
                                    Gousei(First, SecondST + 1, avrR)
                                    cnt3 = SecondST : kazu = 0
                                End If
                                Exit Sub
                            End If
                        Else
                            ' With no match yet, the first element stands alone and the next group
                            ' starts at this candidate.
                            If kazu = 0 Then
                                Mama(cnt3) : cnt3 = SecondST : Exit For
                            End If
                            avrR = newRadius / kazu * cot
                            If transElement(First).bu > 0 Then
                                ' The second argument is the first element outside the group, and
                                ' the next group starts there.
                                Gousei(First, SecondST, avrR)
                                cnt3 = SecondST : kazu = 0
                            Else
                                Gousei(First, SecondST, avrR)
                                cnt3 = SecondST : kazu = 0
                            End If
                            Exit For
                        End If
                    Else
                        ' An element that is not an arc (fi not 2) cannot start a group, so it
                        ' goes to Mama and the next element is tried.
                        Mama(cnt3)
                        cnt3 = SecondST : Exit For
                    End If
                Next
            Loop
        End Sub

    End Class
End Module
