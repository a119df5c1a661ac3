' Parses DXF ARC and CIRCLE entities from an open text file, one group-code line followed by one
' value line, into the shared element array dxfElem at the shared index ec. Arc angles are
' converted to radians and shifted so the start angle is below the end angle. Endpoints, length
' and bounding rectangles are then derived with clsCommonCalc. rectangSearchA reads dxfElem(ec)
' directly rather than its arguments, so ReadARC must store the endpoints before calling it. Each
' reader then advances ec and enlarges dxfElem whenever ec reaches a multiple of 100.
Option Strict Off
Option Explicit On

Partial Module mainRead

    Partial Public Class clsMainRead
        '円弧をDxfEle()にコンバート ------------------------------------------------------
        Private Sub ReadARC(ByVal fileNo As Integer)
            Dim lineData As String 'ファイルから読み取った一行のデータ
            Dim chkVal As Double '数値変換
            Dim csClclt As New clsCommonCalc

            ' Each pass reads one group-code line and, for every code other than 0, also reads its
            ' value line, so codes and values stay paired until a 0 code or end of file.
            Do
                'アスキ－データ
                lineData = LineInput(fileNo)
                ' The entity kind is rewritten on every pass; 2 marks an arc here, and ReadCircle
                ' uses 3.
                dxfElem(ec).fi = 2

                ' Val yields 0 for text that does not start with a number, so a non-numeric code
                ' line is treated the same as the 0 code and ends the entity.
                chkVal = Val(lineData) 'テキストを数値に変換
                If chkVal = 8 Then 'レイヤチェック
                    lineData = LineInput(fileNo)
                    ' The layer value also goes through Val, so a layer whose name is not numeric
                    ' is stored as 0.
                    dxfElem(ec).la = Val(lineData) 'テキストを数値に変換

                ElseIf chkVal = 6 Then
                    lineData = LineInput(fileNo)
                    ' Group 6 is kept as the raw text line without conversion.
                    dxfElem(ec).va = lineData

                ElseIf chkVal = 62 Then '色チェック
                    lineData = LineInput(fileNo)
                    dxfElem(ec).co = Val(lineData) 'テキストを数値に変換


                ElseIf chkVal = 10 Then
                    lineData = LineInput(fileNo)
                    dxfElem(ec).cx = Val(lineData) 'テキストを数値に変換

                ElseIf chkVal = 20 Then
                    lineData = LineInput(fileNo)
                    dxfElem(ec).cy = Val(lineData) 'テキストを数値に変換

                ElseIf chkVal = 40 Then
                    lineData = LineInput(fileNo)
                    dxfElem(ec).ra = Val(lineData) 'テキストを数値に変換

                ElseIf chkVal = 50 Then
                    lineData = LineInput(fileNo)
                    ' DXF angles are in degrees; for example 90 becomes pi/2, which is the form
                    ' zahyouX, zahyouY and LenghtARC expect.
                    dxfElem(ec).sa = Val(lineData) * pi / 180 '開始角度を数値に変換

                ElseIf chkVal = 51 Then
                    lineData = LineInput(fileNo)
                    dxfElem(ec).ea = Val(lineData) * pi / 180 '最終角度を数値に変換

                ElseIf chkVal = 0 Then
                    ' The line after the 0 code is not read here, so it remains in the file for
                    ' whatever reads next.
                    Exit Do

                Else
                    ' For an unrecognized code, the value line is read and discarded so the next
                    ' pass starts on a code line.
                    lineData = LineInput(fileNo)

                End If

            Loop Until EOF(fileNo)


            '終了点角がなしの時
            If dxfElem(ec).ea = 0 Then dxfElem(ec).ea = pi * 2

            ' The following blocks shift the angles by 2*pi so that, in the common cases, the
            ' start angle ends up below the end angle. An end angle of 0 was already replaced by
            ' 2*pi, so 90 to 0 degrees becomes pi/2 to 2*pi.
            If dxfElem(ec).sa < 0 And dxfElem(ec).ea < 0 Then
                If dxfElem(ec).sa < dxfElem(ec).ea Then
                    dxfElem(ec).sa = dxfElem(ec).sa + pi * 2
                    dxfElem(ec).ea = dxfElem(ec).ea + pi * 2
                Else
                    dxfElem(ec).sa = dxfElem(ec).sa
                    dxfElem(ec).ea = dxfElem(ec).ea + pi * 2
                End If
            End If
            ' Handles an arc that wraps past 0. For 350 to 10 degrees (6.109 and 0.1745 rad), the
            ' start becomes 6.109 - 6.283 = -0.1745, so the sweep runs from -0.1745 to 0.1745 and
            ' crosses the 0 axis.
            If dxfElem(ec).sa >= 0 And dxfElem(ec).ea > 0 Then
                If dxfElem(ec).sa > dxfElem(ec).ea Then
                    dxfElem(ec).sa = dxfElem(ec).sa - pi * 2
                    dxfElem(ec).ea = dxfElem(ec).ea
                End If
            End If
            ' A negative start is moved back into the positive range only if that still leaves it
            ' below the end angle. Otherwise the negative start is kept, which is the form
            ' rectangSearchA tests for crossing 0.
            If dxfElem(ec).sa < 0 And dxfElem(ec).ea > 0 Then
                If dxfElem(ec).sa + pi * 2 < dxfElem(ec).ea Then
                    dxfElem(ec).sa = dxfElem(ec).sa + pi * 2
                    dxfElem(ec).ea = dxfElem(ec).ea
                Else
                    dxfElem(ec).sa = dxfElem(ec).sa
                    dxfElem(ec).ea = dxfElem(ec).ea
                End If
            End If
            If dxfElem(ec).sa >= 0 And dxfElem(ec).ea < 0 Then
                dxfElem(ec).sa = dxfElem(ec).sa
                dxfElem(ec).ea = dxfElem(ec).ea + pi * 2
            End If

            ' These endpoints must be set before rectangSearchA is called, because that function
            ' takes sx, sy, ex and ey from dxfElem(ec).
            dxfElem(ec).sx = zahyouX(dxfElem(ec).sa, dxfElem(ec).ra, dxfElem(ec).cx)
            dxfElem(ec).sy = zahyouY(dxfElem(ec).sa, dxfElem(ec).ra, dxfElem(ec).cy)
            dxfElem(ec).ex = zahyouX(dxfElem(ec).ea, dxfElem(ec).ra, dxfElem(ec).cx)
            dxfElem(ec).ey = zahyouY(dxfElem(ec).ea, dxfElem(ec).ra, dxfElem(ec).cy)
            ' The arc length is radius times the angle swept, with a 2*pi correction inside
            ' LenghtARC when the start angle exceeds the end angle.
            dxfElem(ec).le = csClclt.LenghtARC(dxfElem(ec).sa, dxfElem(ec).ea, dxfElem(ec).ra)
            ' Gives the tight box of the visible arc, made from its endpoints and any 0, 90, 180
            ' or 270 degree points it passes.
            With csClclt.rectangSearchA(dxfElem(ec).cx, dxfElem(ec).cy, dxfElem(ec).ra, dxfElem(ec).sa, dxfElem(ec).ea)
                dxfElem(ec).bx = .bx
                dxfElem(ec).by = .by
                dxfElem(ec).tx = .tx
                dxfElem(ec).ty = .ty
            End With

            '円弧全体の外接する四角形
            With csClclt.rectangSearchC(dxfElem(ec).cx, dxfElem(ec).cy, dxfElem(ec).ra)
                ' This second rectangle covers the whole circle. Its origin is the left edge and
                ' the top edge, and its width and height are both the diameter.
                dxfElem(ec).rx = .bx
                dxfElem(ec).ry = .ty
                dxfElem(ec).rw = dxfElem(ec).ra * 2
                dxfElem(ec).rh = dxfElem(ec).ra * 2
            End With

            ec += 1 '次の行
            ' After the index moves on, the array is regrown whenever the index lands on a
            ' multiple of 100. At 100 the upper bound becomes 200, so indices up to 199 exist
            ' before the next growth at 200.
            If ec Mod 100 = 0 Then ReDim Preserve dxfElem(ec + 100)

        End Sub
        '円をDxfEle()にコンバート ------------------------------------------------------
        Private Sub ReadCircle(ByVal fileNo As Integer)
            Dim lineData As String 'ファイルから読み取った一行のデータ
            Dim chkVal As Double '数値変換
            Dim csClclt As New clsCommonCalc

            Do
                'アスキ－データ
                lineData = LineInput(fileNo)
                ' Same pair-reading loop as ReadARC, but without angle codes, and the kind is
                ' marked 3 for a circle.
                dxfElem(ec).fi = 3

                chkVal = Val(lineData) 'テキストを数値に変換
                If chkVal = 8 Then 'レイヤチェック
                    lineData = LineInput(fileNo)
                    dxfElem(ec).la = Val(lineData) 'テキストを数値に変換

                ElseIf chkVal = 6 Then
                    lineData = LineInput(fileNo)
                    dxfElem(ec).va = lineData

                ElseIf chkVal = 62 Then '色チェック
                    lineData = LineInput(fileNo)
                    dxfElem(ec).co = Val(lineData) 'テキストを数値に変換

                ElseIf chkVal = 10 Then
                    lineData = LineInput(fileNo)
                    dxfElem(ec).cx = Val(lineData) 'テキストを数値に変換

                ElseIf chkVal = 20 Then
                    lineData = LineInput(fileNo)
                    dxfElem(ec).cy = Val(lineData) 'テキストを数値に変換

                ElseIf chkVal = 40 Then
                    lineData = LineInput(fileNo)
                    dxfElem(ec).ra = Val(lineData) 'テキストを数値に変換

                ElseIf chkVal = 0 Then
                    Exit Do

                Else
                    lineData = LineInput(fileNo)

                End If

            Loop Until EOF(fileNo)


            ' For a circle, the start point is the lower-left corner of its bounding square and
            ' the end point is the upper-right corner, not points on the curve.
            dxfElem(ec).sx = dxfElem(ec).cx - dxfElem(ec).ra
            dxfElem(ec).sy = dxfElem(ec).cy - dxfElem(ec).ra
            dxfElem(ec).ex = dxfElem(ec).cx + dxfElem(ec).ra
            dxfElem(ec).ey = dxfElem(ec).cy + dxfElem(ec).ra
            ' The length is the full circumference; radius 5 gives about 31.42.
            dxfElem(ec).le = dxfElem(ec).ra * 2 * pi

            '円全体の外接する四角形
            With csClclt.rectangSearchC(dxfElem(ec).cx, dxfElem(ec).cy, dxfElem(ec).ra)
                ' For a circle the tight box and the whole-circle rectangle coincide, so both sets
                ' of fields come from the same rectangSearchC result.
                dxfElem(ec).bx = .bx
                dxfElem(ec).by = .by
                dxfElem(ec).tx = .tx
                dxfElem(ec).ty = .ty
                dxfElem(ec).rx = .bx
                dxfElem(ec).ry = .ty
                dxfElem(ec).rw = dxfElem(ec).ra * 2
                dxfElem(ec).rh = dxfElem(ec).ra * 2
            End With
            ec += 1 '次の行
            ' Same growth rule as in ReadARC.
            If ec Mod 100 = 0 Then ReDim Preserve dxfElem(ec + 100)

        End Sub
        Private Structure elmProp
            Dim el As Single
            Dim cn As Single
            Dim ts As Short
        End Structure
        '中心座標から外郭座標計算
        Private Function zahyouX(ByVal Kakudo As Double, ByVal Hankei As Double, ByVal centerX As Double) As Double
            If Kakudo < 0 Then
                Kakudo = (pi * 2) + Kakudo
            End If

            If Kakudo >= 0 And Kakudo < pi / 2 Then
                zahyouX = centerX + Hankei * Math.Cos(Kakudo)
            ElseIf Kakudo = pi / 2 Then
                zahyouX = centerX
            ElseIf Kakudo > pi / 2 And Kakudo < pi Then
                zahyouX = centerX - Hankei * Math.Sin(Kakudo - (pi / 2))
            ElseIf Kakudo >= pi And Kakudo < (pi * 3) / 2 Then
                zahyouX = centerX - Hankei * Math.Cos(Kakudo - pi)
            ElseIf Kakudo = (pi * 3) / 2 Then
                zahyouX = centerX
            ElseIf Kakudo > (pi * 3) / 2 And Kakudo <= (pi * 2) Then
                zahyouX = centerX + Hankei * Math.Sin(Kakudo - (pi * 3) / 2)
            End If

        End Function
        '中心座標から外郭座標計算
        Private Function zahyouY(ByVal Kakudo As Double, ByVal Hankei As Double, ByVal centerY As Double) As Double
            If Kakudo < 0 Then
                Kakudo = pi * 2 + Kakudo
            End If

            If Kakudo >= 0 And Kakudo < pi / 2 Then
                zahyouY = centerY + Hankei * Math.Sin(Kakudo)
            ElseIf Kakudo = pi / 2 Then
                zahyouY = centerY + Hankei
            ElseIf Kakudo > pi / 2 And Kakudo < pi Then
                zahyouY = centerY + Hankei * Math.Cos(Kakudo - (pi / 2))
            ElseIf Kakudo >= pi And Kakudo < (pi * 3) / 2 Then
                zahyouY = centerY - Hankei * Math.Sin(Kakudo - pi)
            ElseIf Kakudo = (pi * 3) / 2 Then
                zahyouY = centerY - Hankei
            ElseIf Kakudo > (pi * 3) / 2 And Kakudo <= (pi * 2) Then
                zahyouY = centerY - Hankei * Math.Cos(Kakudo - (pi * 3) / 2)
            End If

        End Function
    End Class

    '計算関数集 ------------------------------------------------------------------------
    Public Class clsCommonCalc
        '------------------------------------------------------------------------
        Public Function lineCount(ByVal myfileName As String) As Integer
            Return 0
        End Function
        '------------------------------------------------------------------------
        'dxfの１件当りの外郭データの作成
        Public Function ruberCalc(ByVal stNum As Integer, ByVal enNum As Integer) As limAeraElm
            Dim i As Integer
            '最大座標から外郭座標作成
            With ruberCalc

                i = stNum
                .ax = dxfElem(stNum).tx
                For i = stNum + 1 To enNum
                    If .ax < dxfElem(i).tx Then
                        .ax = dxfElem(i).tx
                    Else
                        .ax = .ax
                    End If
                Next i
                i = 0
                .ay = dxfElem(stNum).ty
                For i = stNum + 1 To enNum
                    If .ay < dxfElem(i).ty Then
                        .ay = dxfElem(i).ty
                    Else
                        .ay = .ay
                    End If
                Next i
                i = 0
                .ix = dxfElem(stNum).bx
                For i = stNum + 1 To enNum
                    If .ix > dxfElem(i).bx Then
                        .ix = dxfElem(i).bx
                    Else
                        .ix = .ix
                    End If
                Next i
                i = 0
                .iy = dxfElem(stNum).by
                For i = stNum + 0 To enNum
                    If .iy > dxfElem(i).by Then
                        .iy = dxfElem(i).by
                    Else
                        .iy = .iy
                    End If
                Next i
                ' The width and height are found only after all four extremes are known.
                .rw = .ax - .ix
                .rh = .ay - .iy
            End With
            Return ruberCalc
        End Function
        '------------------------------------------------------------------------
        '線分dxfElem(ec)の長さを計算する
        Public Function LenghtL(ByVal sitenx As Double, _
                                ByVal siteny As Double, _
                               ByVal syutenx As Double, _
                               ByVal syuteny As Double) As Double

            ' Straight-line distance between the two points; the order of subtraction does not
            ' matter because each difference is squared.
            LenghtL = Math.Sqrt((syutenx - sitenx) ^ 2 + (siteny - syuteny) ^ 2)
        End Function
        '------------------------------------------------------------------------
        '円弧dxfElem(ec)の長さを計算する
        Public Function LenghtARC(ByVal Sikaku As Double, _
                                  ByVal Syukaku As Double, _
                                  ByVal Hankei As Double) As Double
            ' Length of an arc as radius times the angle swept, where the 2*pi terms cancel. When
            ' the start exceeds the end, 2*pi is added to the sweep. For a start of 3*pi/2, an end
            ' of pi/2 and a radius of 2, the sweep is pi and the length is about 6.283.
            If Sikaku > Syukaku Then
                LenghtARC = (Hankei * 2 * pi * _
                            (Syukaku - (Sikaku - (2 * pi)))) / _
                            (2 * pi)
            Else
                LenghtARC = (Hankei * 2 * pi * _
                            (Syukaku - Sikaku)) / _
                            (2 * pi)
            End If
        End Function
        '------------------------------------------------------------------------
        Public Function Khantei(ByVal Takasa As Double, ByVal Teihen As Double) As Double
            ' Returns the unsigned angle atan(|Takasa/Teihen|) in the range 0 to pi/2. A zero
            ' Teihen returns pi/2 directly, which avoids dividing by zero.
            If Teihen = 0 Then
                Khantei = (pi / 2)
            Else
                Khantei = Math.Atan(Math.Abs(Takasa / Teihen))
            End If
        End Function
        '------------------------------------------------------------------------
        '2点間の角度を求める valAng
        Public Function calcAng(ByVal tyusinX As Single, ByVal tyusinY As Single, _
                                  ByVal sentakuX As Single, ByVal sentakuY As Single) As Single
            ' Angle from the center point to the selected point in the range 0 to 2*pi, counted
            ' with a decrease in Y as the positive direction. All arithmetic is in Single
            ' precision.
            Dim SYT As Single, TEI As Single, ANG As Single
            SYT = sentakuY - tyusinY
            TEI = sentakuX - tyusinX
            ' ANG holds only the acute reference angle; the quadrant branches below turn it into
            ' the full angle. When TEI is 0, only the constant branches apply.
            If TEI = 0 Then
                ANG = -1
            Else
                ANG = Math.Atan(Math.Abs(SYT / TEI))
            End If
            ' Examples: dx 1 and dy -1 give pi/4, and dx -1 and dy 1 give 5*pi/4. If both points
            ' coincide, no branch matches and the result is 0.
            If sentakuX - tyusinX > 0 And sentakuY - tyusinY = 0 Then
                calcAng = 0
            ElseIf sentakuX - tyusinX > 0 And sentakuY - tyusinY < 0 Then
                calcAng = ANG
            ElseIf sentakuX - tyusinX = 0 And sentakuY - tyusinY < 0 Then
                calcAng = pi / 2
            ElseIf sentakuX - tyusinX < 0 And sentakuY - tyusinY < 0 Then
                calcAng = (pi - ANG)
            ElseIf sentakuX - tyusinX < 0 And sentakuY - tyusinY = 0 Then
                calcAng = pi
            ElseIf sentakuX - tyusinX < 0 And sentakuY - tyusinY > 0 Then
                calcAng = (pi + ANG)
            ElseIf sentakuX - tyusinX = 0 And sentakuY - tyusinY > 0 Then
                calcAng = pi / 2 * 3
            ElseIf sentakuX - tyusinX > 0 And sentakuY - tyusinY > 0 Then
                calcAng = (2 * pi - ANG)
            End If
        End Function
        'rectPoint 用の座標管理 左下(bx,by),左上(bx,ty),右上(tx,ty)
        Public Function rectangSearchL(ByVal stPointX As Double, ByVal stPointY As Double, _
                                       ByVal enPointX As Double, ByVal enPointY As Double) As rectPoint
            ' Sorts the two points into the box corners: tx and ty take the larger coordinates,
            ' and bx and by take the smaller ones.
            If stPointX >= enPointX Then
                rectangSearchL.tx = stPointX
            Else
                rectangSearchL.tx = enPointX
            End If
            If stPointY >= enPointY Then
                rectangSearchL.ty = stPointY
            Else
                rectangSearchL.ty = enPointY
            End If
            If stPointX <= enPointX Then
                rectangSearchL.bx = stPointX
            Else
                rectangSearchL.bx = enPointX
            End If
            If stPointY <= enPointY Then
                rectangSearchL.by = stPointY
            Else
                rectangSearchL.by = enPointY
            End If

        End Function
        '------------------------------------------------------------------------
        '------------------------------------------------------------------------
        'rectPoint 用の座標管理 左下(bx,by),左上(bx,ty),右上(tx,ty)
        Public Function rectangSearchC(ByVal centPointX As Double, ByVal cetPointY As Double, _
                                       ByVal radVal As Double) As rectPoint

            ' A square of side 2*radVal centered on the point; center (1,1) with radius 2 gives
            ' corners (-1,-1) and (3,3).
            rectangSearchC.bx = centPointX - radVal
            rectangSearchC.by = cetPointY - radVal
            rectangSearchC.tx = centPointX + radVal
            rectangSearchC.ty = cetPointY + radVal

        End Function
        '------------------------------------------------------------------------
        'rectPoint 用の座標管理 左下(bx,by),左上(bx,ty),右上(tx,ty)
        Public Function rectangSearchA(ByVal centPointX As Double, ByVal cetPointY As Double, _
                                       ByVal radVal As Double, ByVal stAng As Double, _
                                       ByVal enAng As String) As rectPoint
            ' The angles, center, radius and endpoints all come from dxfElem(ec), not from the
            ' arguments, so ec must point at an arc whose endpoints are already stored. Slots 0 to
            ' 5 of xElem hold candidate points, and ex marks which slots are filled.
            Dim maxX As Double, minY As Double, minX As Double, maxY As Double, i As Short, k As Short, n As Short
            '線端点を一時転送
            Dim xElem(6) As poleExp
            '初期処理
            For i = 0 To 5
                xElem(i).ex = False
            Next i
            '0,90,180,270度をチェック-----------------------------------------------------------
            If dxfElem(ec).sa < 0 And dxfElem(ec).ea >= 0 Then
                xElem(0).ex = True
                xElem(0).x = dxfElem(ec).cx + dxfElem(ec).ra
                xElem(0).y = dxfElem(ec).cy
            End If
            If dxfElem(ec).sa < pi / 2 And dxfElem(ec).ea >= pi / 2 Then
                xElem(1).ex = True
                xElem(1).x = dxfElem(ec).cx
                xElem(1).y = dxfElem(ec).cy + dxfElem(ec).ra
            End If
            If dxfElem(ec).sa < pi And dxfElem(ec).ea >= pi Then
                xElem(2).ex = True
                xElem(2).x = dxfElem(ec).cx - dxfElem(ec).ra
                xElem(2).y = dxfElem(ec).cy
            End If
            If dxfElem(ec).sa < (pi * 3 / 2) And dxfElem(ec).ea >= (pi * 3 / 2) Then
                xElem(3).ex = True
                xElem(3).x = dxfElem(ec).cx
                xElem(3).y = dxfElem(ec).cy - dxfElem(ec).ra
            End If
            '始終端点の設定
            xElem(4).ex = True
            ' Both endpoints are always included, so at least one slot is filled and each search
            ' below finds a starting value.
            xElem(4).x = dxfElem(ec).sx
            xElem(4).y = dxfElem(ec).sy
            xElem(5).ex = True
            xElem(5).x = dxfElem(ec).ex
            xElem(5).y = dxfElem(ec).ey

            '一番大きいｘ座標点を求める。
            k = 0
            ' The first filled slot seeds the maximum, and the next loop compares only the filled
            ' slots from that slot onward. The same two-step pattern is repeated for maxY, minX
            ' and minY.
            For k = 0 To 5
                If xElem(k).ex = True Then
                    maxX = xElem(k).x
                    Exit For
                End If
            Next k
            ' Example: for an arc from 0.5 to 2.0 rad on a unit circle at the origin, the
            ' candidates are (0.878, 0.479), (-0.416, 0.909) and the 90 degree point (0, 1). The
            ' resulting box is x -0.416 to 0.878 and y 0.479 to 1.
            For n = k To 5
                If xElem(n).ex = True And maxX < xElem(n).x Then
                    maxX = xElem(n).x
                Else
                    maxX = maxX
                End If
            Next n
            k = 0
            For k = 0 To 5
                If xElem(k).ex = True Then
                    maxY = xElem(k).y
                    Exit For
                End If
            Next k

            For n = k To 5
                If xElem(n).ex = True And maxY < xElem(n).y Then
                    maxY = xElem(n).y
                Else
                    maxY = maxY
                End If
            Next n
            k = 0
            For k = 0 To 5
                If xElem(k).ex = True Then
                    minX = xElem(k).x
                    Exit For
                End If
            Next k
            For n = k To 5
                If xElem(n).ex = True And minX > xElem(n).x Then
                    minX = xElem(n).x
                Else
                    minX = minX
                End If
            Next n
            k = 0
            For k = 0 To 5
                If xElem(k).ex = True Then
                    minY = xElem(k).y
                    Exit For
                End If
            Next k
            For n = k To 5
                If xElem(n).ex = True And minY > xElem(n).y Then
                    minY = xElem(n).y
                Else
                    minY = minY
                End If
            Next n
            rectangSearchA.bx = minX
            rectangSearchA.by = minY
            rectangSearchA.tx = maxX
            rectangSearchA.ty = maxY
            ' This check uses the current index before the caller increments it, so it also fires
            ' at ec = 0 and then resizes dxfElem to an upper bound of 100.
            If ec Mod 100 = 0 Then ReDim Preserve dxfElem(ec + 100)
        End Function
        Public Function getmidPoint(ByVal cx As Double, ByVal cy As Double, _
                                    ByVal ra As Double, ByVal sa As Double, _
                                    ByVal ea As Double) As pointData
            ' Returns the point on the circle at the average of sa and ea. The result starts as
            ' Nothing, so the fields stay zero if no branch assigns them.
            getmidPoint = Nothing
            Dim sw As Double

            ' sw is the plain average; for sa = -0.5 and ea = 0.5 it is 0, giving (cx + ra, cy).
            sw = sa + ((ea - sa) / 2)

            If sw < 0 Then
                sw = (2 * pi) + sw
            End If
            If sw > (2 * pi) Then
                sw = sw - (2 * pi)

            End If

            ' Each branch equals (cx + ra*cos sw, cy + ra*sin sw), split by quadrant. An angle of
            ' exactly 2*pi is handled together with the first quadrant.
            If (sw >= 0 And sw < (pi / 2)) Or (sw = (2 * pi)) Then
                getmidPoint.X = cx + (ra * Math.Cos(sw))
                getmidPoint.Y = cy + (ra * Math.Sin(sw))

            ElseIf sw = pi / 2 Then
                getmidPoint.X = cx
                getmidPoint.Y = cy + ra

            ElseIf sw > (pi / 2) And sw <= pi Then
                getmidPoint.X = cx - (ra * Math.Cos(pi - sw))
                getmidPoint.Y = cy + (ra * Math.Sin(pi - sw))
            ElseIf sw > pi And sw < ((pi * 3) / 2) Then
                getmidPoint.X = cx - (ra * Math.Cos(sw - pi))
                getmidPoint.Y = cy - (ra * Math.Sin(sw - pi))
            ElseIf sw = ((pi * 3) / 2) Then
                getmidPoint.X = cx
                getmidPoint.Y = cy - ra
            ElseIf sw > ((pi * 3) / 2) And sw < ((pi * 2)) Then
                getmidPoint.X = cx + (ra * Math.Cos((2 * pi) - sw))
                getmidPoint.Y = cy - (ra * Math.Sin((2 * pi) - sw))
            Else
                ' Reached only when sw is still outside 0 to 2*pi after the single wrap, for
                ' example when sw is below -2*pi. A message box is shown and the zeroed point is
                ' returned.
                MsgBox("角度を計算する点が同一です。", MsgBoxStyle.OkOnly, "演算エラー　DXF EDIT")
            End If

        End Function
        'ラジアンからネット角系の変換 HjiryosYT
        Public Function convNetAng(ByVal Kakudo As Double) As Double
            ' Reverses the turning direction of an angle: a negative angle is wrapped once, then
            ' the result is 2*pi minus the angle, so pi/2 becomes 3*pi/2. An input of 0 or -2*pi
            ' returns 0, and an angle still negative after the wrap also returns 0.
            If Kakudo < 0 Then
                Kakudo = (pi * 2) + Kakudo
            End If
            If Kakudo = 0 Then
                convNetAng = 0
            ElseIf Kakudo > 0 Then
                convNetAng = (pi * 2) - Kakudo
            End If
        End Function
    End Class

    '2013.11.9 DXFファイルを読み、数値データを分析する ------------------------------------
    Partial Public Class clsDxfConv


    End Class
End Module
