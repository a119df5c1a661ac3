' Parses the group-code/value pairs of one drawing entity into the shared record dxfElem(ec), then
' derives its length, angle or bounding rectangles, advances ec and grows dxfElem in steps of 100.
' The *_new functions walk the in-memory dxfLines array, starting just after the index they are
' given. They return the index where they stopped, so the caller can keep scanning from there.
' readPoint and ReadLine read the same pairs straight from an open file number with LineInput.
' Every reader stops at the next group code 0, or when the input runs out.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Module mainRead
    Partial Public Class clsMainRead
        ''' <summary>
        ''' Reads one line entity from dxfLines, assuming filecol is the index of the line just
        ''' before the first group code. Each group code sits on line c1 and its value on c1 + 1, so
        ''' each pair moves c1 forward by two.
        ''' </summary>
        Private Function ReadLine_new(ByVal filecol As Integer) As Integer
            Dim c1 As Integer
            Dim fileline As String
            Dim danten As Double
            Dim objLength As New clsCommonCalc
            Dim objRect As rectPoint

            c1 = filecol + 1

            Do
                fileline = dxfLines(c1)

                dxfElem(ec).fi = 1
                ' Val gives 0 for text with no leading number, so a code line like that ends the
                ' entity just as a real code 0 would.
                danten = Val(fileline)

                If danten = 8 Then
                    'レイヤ
                    c1 = c1 + 1
                    fileline = dxfLines(c1)
                    ' The layer is stored through Val, so a layer name with no leading digits is
                    ' stored as 0.
                    dxfElem(ec).la = Val(fileline)
                ElseIf danten = 6 Then
                    'ライン
                    c1 = c1 + 1
                    fileline = dxfLines(c1)
                    dxfElem(ec).va = fileline
                ElseIf danten = 62 Then
                    'カラー
                    c1 = c1 + 1
                    fileline = dxfLines(c1)
                    dxfElem(ec).co = Val(fileline)
                ElseIf danten = 10 Then
                    c1 = c1 + 1
                    fileline = dxfLines(c1)
                    dxfElem(ec).sx = Val(fileline)
                ElseIf danten = 20 Then
                    c1 = c1 + 1
                    fileline = dxfLines(c1)
                    dxfElem(ec).sy = Val(fileline)
                ElseIf danten = 11 Then
                    c1 = c1 + 1
                    fileline = dxfLines(c1)
                    dxfElem(ec).ex = Val(fileline)
                ElseIf danten = 21 Then
                    c1 = c1 + 1
                    fileline = dxfLines(c1)
                    dxfElem(ec).ey = Val(fileline)
                ElseIf danten = 0 Then
                    Exit Do
                Else
                    ' Unrecognised group codes are skipped together with their value line, which
                    ' keeps c1 on a code line.
                    c1 = c1 + 1
                    fileline = dxfLines(c1)
                End If

                ' Moves from the value line to the next code line. Exit Do skips this step, so on
                ' code 0 c1 stays on the 0 line itself. The loop also ends once fewer than two
                ' lines remain.
                c1 = c1 + 1

            Loop Until c1 >= dxfLines.Length - 1

            'ライン演算
            dxfElem(ec).le = objLength.LenghtL(dxfElem(ec).sx, dxfElem(ec).sy, dxfElem(ec).ex, dxfElem(ec).ey)
            ' Khantei receives the rise (ey - sy) before the run (ex - sx). With start (0,0) and
            ' end (3,4), the call is Khantei(4, 3).
            dxfElem(ec).an = objLength.Khantei(dxfElem(ec).ey - dxfElem(ec).sy, dxfElem(ec).ex - dxfElem(ec).sx)
            objRect = objLength.rectangSearchL(dxfElem(ec).sx, dxfElem(ec).sy, dxfElem(ec).ex, dxfElem(ec).ey)
            dxfElem(ec).bx = objRect.bx
            dxfElem(ec).by = objRect.by
            dxfElem(ec).tx = objRect.tx
            dxfElem(ec).ty = objRect.ty

            'データインクリメント
            ec = ec + 1
            ' The array grows only when ec reaches a multiple of 100. At ec = 100 the upper bound
            ' becomes 200, and at ec = 200 it becomes 300, so the slot for the next entity always
            ' exists.
            If ec Mod 100 = 0 Then
                ReDim Preserve dxfElem(ec + 100)
            End If

            ' This is the index of the code 0 line, or dxfLines.Length - 1 or past it if the data ran
            ' out.
            ReadLine_new = c1

        End Function
        ''' <summary>
        ''' Reads one arc entity the same way as ReadLine_new. It then turns the angles into an
        ''' ordered start/end pair in radians, from which it derives the end points, arc length and
        ''' rectangles.
        ''' </summary>
        Private Function ReadARC_new(ByVal filecol As Integer) As Integer
            Dim c1 As Integer
            Dim fileline As String
            Dim danten As Double
            Dim objLength As New clsCommonCalc
            Dim objRect As rectPoint

            c1 = filecol + 1

            Do
                fileline = dxfLines(c1)

                dxfElem(ec).fi = 2
                danten = Val(fileline)

                If danten = 8 Then
                    'レイヤ
                    c1 = c1 + 1
                    fileline = dxfLines(c1)
                    dxfElem(ec).la = Val(fileline)
                ElseIf danten = 6 Then
                    'ライン
                    c1 = c1 + 1
                    fileline = dxfLines(c1)
                    dxfElem(ec).va = fileline
                ElseIf danten = 62 Then
                    'カラー
                    c1 = c1 + 1
                    fileline = dxfLines(c1)
                    dxfElem(ec).co = Val(fileline)
                ElseIf danten = 10 Then
                    '中心X
                    c1 = c1 + 1
                    fileline = dxfLines(c1)
                    dxfElem(ec).cx = Val(fileline)
                ElseIf danten = 20 Then
                    '中心Y
                    c1 = c1 + 1
                    fileline = dxfLines(c1)
                    dxfElem(ec).cy = Val(fileline)
                ElseIf danten = 40 Then
                    '半径
                    c1 = c1 + 1
                    fileline = dxfLines(c1)
                    dxfElem(ec).ra = Val(fileline)
                ElseIf danten = 50 Then
                    'スタート角度
                    c1 = c1 + 1
                    fileline = dxfLines(c1)
                    ' Angles arrive in degrees and are stored in radians: 90 becomes pi / 2, and
                    ' 270 becomes 3 * pi / 2.
                    dxfElem(ec).sa = Val(fileline) * pi / 180
                ElseIf danten = 51 Then
                    'エンド角度
                    c1 = c1 + 1
                    fileline = dxfLines(c1)
                    dxfElem(ec).ea = Val(fileline) * pi / 180
                ElseIf danten = 0 Then
                    Exit Do
                Else
                    c1 = c1 + 1
                    fileline = dxfLines(c1)
                End If

                c1 = c1 + 1

            Loop Until c1 >= dxfLines.Length - 1

            ' An end angle of exactly 0 is read as a full turn. For example, start 270° with end
            ' 0° becomes 3π/2 to 2π, a quarter turn.
            If dxfElem(ec).ea = 0 Then
                dxfElem(ec).ea = pi * 2
            End If

            ' When both angles are negative, the end is lifted by 2π. If the start is already
            ' below the end, the start is lifted too: -π/2 and -π/4 become 3π/2 and 7π/4. These
            ' blocks run one after another, so a value changed here is tested again by the blocks
            ' below.
            If dxfElem(ec).sa < 0 And dxfElem(ec).ea < 0 Then
                If dxfElem(ec).sa < dxfElem(ec).ea Then
                    dxfElem(ec).sa = dxfElem(ec).sa + pi * 2
                    dxfElem(ec).ea = dxfElem(ec).ea + pi * 2
                Else
                    dxfElem(ec).sa = dxfElem(ec).sa
                    dxfElem(ec).ea = dxfElem(ec).ea + pi * 2
                End If
            End If
            ' An arc that crosses 0° has its start moved below zero so that start < end. For
            ' example, start 3π/2 with end π/2 becomes -π/2 to π/2, a sweep of π.
            If dxfElem(ec).sa >= 0 And dxfElem(ec).ea > 0 Then
                If dxfElem(ec).sa > dxfElem(ec).ea Then
                    dxfElem(ec).sa = dxfElem(ec).sa - pi * 2
                    dxfElem(ec).ea = dxfElem(ec).ea
                End If
            End If
            ' A negative start is lifted by 2π only when it still stays below the end. Otherwise
            ' the pair is left unchanged.
            If dxfElem(ec).sa < 0 And dxfElem(ec).ea > 0 Then
                If dxfElem(ec).sa + pi * 2 < dxfElem(ec).ea Then
                    dxfElem(ec).sa = dxfElem(ec).sa + pi * 2
                    dxfElem(ec).ea = dxfElem(ec).ea
                Else
                    dxfElem(ec).sa = dxfElem(ec).sa
                    dxfElem(ec).ea = dxfElem(ec).ea
                End If
            End If
            ' A negative end with a non-negative start is lifted by 2π so that it lies after the
            ' start.
            If dxfElem(ec).sa >= 0 And dxfElem(ec).ea < 0 Then
                dxfElem(ec).sa = dxfElem(ec).sa
                dxfElem(ec).ea = dxfElem(ec).ea + pi * 2
            End If

            ' zahyouX and zahyouY receive each normalised angle with the radius and the centre
            ' coordinate, and produce the arc's start and end points.
            dxfElem(ec).sx = zahyouX(dxfElem(ec).sa, dxfElem(ec).ra, dxfElem(ec).cx)
            dxfElem(ec).sy = zahyouY(dxfElem(ec).sa, dxfElem(ec).ra, dxfElem(ec).cy)
            dxfElem(ec).ex = zahyouX(dxfElem(ec).ea, dxfElem(ec).ra, dxfElem(ec).cx)
            dxfElem(ec).ey = zahyouY(dxfElem(ec).ea, dxfElem(ec).ra, dxfElem(ec).cy)

            ' The length comes from the normalised angles, so it depends on the adjustments made
            ' above.
            dxfElem(ec).le = objLength.LenghtARC(dxfElem(ec).sa, dxfElem(ec).ea, dxfElem(ec).ra)

            ' The fitting rectangle of the arc uses the centre, radius and both angles, not just
            ' the two end points.
            objRect = objLength.rectangSearchA(dxfElem(ec).cx, dxfElem(ec).cy, dxfElem(ec).ra, dxfElem(ec).sa, dxfElem(ec).ea)

            dxfElem(ec).bx = objRect.bx
            dxfElem(ec).by = objRect.by
            dxfElem(ec).tx = objRect.tx
            dxfElem(ec).ty = objRect.ty

            '円選択枠
            objRect = objLength.rectangSearchC(dxfElem(ec).cx, dxfElem(ec).cy, dxfElem(ec).ra)
            dxfElem(ec).rx = objRect.bx
            dxfElem(ec).ry = objRect.ty
            dxfElem(ec).rw = dxfElem(ec).ra * 2
            dxfElem(ec).rh = dxfElem(ec).ra * 2

            'データインクリメント
            ec = ec + 1
            If ec Mod 100 = 0 Then
                ReDim Preserve dxfElem(ec + 100)
            End If

            ReadARC_new = c1

        End Function

        ''' <summary>
        ''' Reads one circle entity from dxfLines with the same pair walk, then fills in its square
        ''' and its circumference.
        ''' </summary>
        Private Function ReadCircle_new(ByVal filecol As Integer) As Integer
            Dim c1 As Integer
            Dim fileline As String
            Dim danten As Double
            Dim objLength As New clsCommonCalc
            Dim objRect As rectPoint

            c1 = filecol + 1

            Do
                fileline = dxfLines(c1)

                dxfElem(ec).fi = 3
                danten = Val(fileline)

                If danten = 8 Then
                    'レイヤ
                    c1 = c1 + 1
                    fileline = dxfLines(c1)
                    dxfElem(ec).la = Val(fileline)
                ElseIf danten = 6 Then
                    'ライン
                    c1 = c1 + 1
                    fileline = dxfLines(c1)
                    dxfElem(ec).va = fileline
                ElseIf danten = 62 Then
                    'カラー
                    c1 = c1 + 1
                    fileline = dxfLines(c1)
                    dxfElem(ec).co = Val(fileline)
                ElseIf danten = 10 Then
                    c1 = c1 + 1
                    fileline = dxfLines(c1)
                    dxfElem(ec).cx = Val(fileline)
                ElseIf danten = 20 Then
                    c1 = c1 + 1
                    fileline = dxfLines(c1)
                    dxfElem(ec).cy = Val(fileline)
                ElseIf danten = 40 Then
                    '半径
                    c1 = c1 + 1
                    fileline = dxfLines(c1)
                    dxfElem(ec).ra = Val(fileline)
                ElseIf danten = 0 Then
                    Exit Do
                Else
                    c1 = c1 + 1
                    fileline = dxfLines(c1)
                End If

                c1 = c1 + 1

            Loop Until c1 >= dxfLines.Length - 1


            '始点
            dxfElem(ec).sx = dxfElem(ec).cx - dxfElem(ec).ra
            dxfElem(ec).sy = dxfElem(ec).cy - dxfElem(ec).ra
            'エンド点
            dxfElem(ec).ex = dxfElem(ec).cx + dxfElem(ec).ra
            dxfElem(ec).ey = dxfElem(ec).cy + dxfElem(ec).ra
            '長さ
            dxfElem(ec).le = dxfElem(ec).ra * 2 * pi
            '適応範囲矩形、選択矩形、円選択矩形
            objRect = objLength.rectangSearchC(dxfElem(ec).cx, dxfElem(ec).cy, dxfElem(ec).ra)
            dxfElem(ec).bx = objRect.bx
            dxfElem(ec).by = objRect.by
            dxfElem(ec).tx = objRect.tx
            dxfElem(ec).ty = objRect.ty
            dxfElem(ec).rx = objRect.bx
            dxfElem(ec).ry = objRect.ty
            dxfElem(ec).rw = dxfElem(ec).ra * 2
            dxfElem(ec).rh = dxfElem(ec).ra * 2

            'データインクリメント
            ec = ec + 1
            If ec Mod 100 = 0 Then
                ReDim Preserve dxfElem(ec + 100)
            End If

            ReadCircle_new = c1

        End Function
        ''' <summary>
        ''' Reads one point entity straight from the open file, ending on code 0 or at end of file.
        ''' Because the code 0 line is consumed, the next LineInput returns the line after it.
        ''' </summary>
        Public Sub readPoint(ByVal fileNo As Integer)
            Dim fileline As String
            Dim objLength As New clsCommonCalc
            Dim objRect As rectPoint

            Do

                fileline = LineInput(fileNo)


                ' fl and fi are set to 0 here, unlike the other readers, which set fi to 1, 2 or
                ' 3.
                dxfElem(ec).fl = 0
                dxfElem(ec).fi = 0

                If Val(fileline) = 8 Then
                    'レイヤ
                    fileline = LineInput(fileNo)
                    ' Unlike the other readers, this one stores the layer text as read, without
                    ' passing it through Val.
                    dxfElem(ec).la = fileline
                ElseIf Val(fileline) = 6 Then
                    'ライン
                    fileline = LineInput(fileNo)
                    dxfElem(ec).va = fileline
                ElseIf Val(fileline) = 62 Then
                    'カラー
                    fileline = LineInput(fileNo)
                    dxfElem(ec).co = Val(fileline)
                ElseIf Val(fileline) = 10 Then
                    fileline = LineInput(fileNo)
                    dxfElem(ec).sx = Val(fileline)
                ElseIf Val(fileline) = 20 Then
                    fileline = LineInput(fileNo)
                    dxfElem(ec).sy = Val(fileline)
                ElseIf Val(fileline) = 0 Then
                    Exit Do
                Else
                    fileline = LineInput(fileNo)
                End If
            Loop Until EOF(fileNo) = True

            dxfElem(ec).ex = dxfElem(ec).sx
            dxfElem(ec).ey = dxfElem(ec).sy
            ' The point's coordinates become the centre. The start and end values copied just
            ' above are then overwritten below.
            dxfElem(ec).cx = dxfElem(ec).sx
            dxfElem(ec).cy = dxfElem(ec).sy

            'point半径
            dxfElem(ec).ra = 1
            dxfElem(ec).sx = dxfElem(ec).cx - dxfElem(ec).ra
            dxfElem(ec).sy = dxfElem(ec).cy - dxfElem(ec).ra
            'エンド点
            dxfElem(ec).ex = dxfElem(ec).cx + dxfElem(ec).ra
            dxfElem(ec).ey = dxfElem(ec).cy + dxfElem(ec).ra
            '長さ
            dxfElem(ec).le = dxfElem(ec).ra * 2 * pi
            '適応範囲矩形、選択矩形、円選択矩形
            objRect = objLength.rectangSearchC(dxfElem(ec).cx, dxfElem(ec).cy, dxfElem(ec).ra)
            dxfElem(ec).bx = objRect.bx
            dxfElem(ec).by = objRect.by
            dxfElem(ec).tx = objRect.tx
            dxfElem(ec).ty = objRect.ty
            dxfElem(ec).rx = objRect.bx
            dxfElem(ec).ry = objRect.ty
            dxfElem(ec).rw = dxfElem(ec).ra * 2
            dxfElem(ec).rh = dxfElem(ec).ra * 2

            'データインクリメント
            ec = ec + 1
            If ec Mod 100 = 0 Then
                ReDim Preserve dxfElem(ec + 100)
            End If

        End Sub
        ''' <summary>
        ''' A file-based counterpart to ReadLine_new. It fills the same fields from LineInput,
        ''' consumes the closing code 0 line, and returns no position.
        ''' </summary>
        Private Sub ReadLine(ByVal fileNo As Integer)
            Dim fileline As String
            Dim obj As clsCommonCalc
            Dim objRect As rectPoint
            Do

                fileline = LineInput(fileNo)

                dxfElem(ec).fi = 1

                If Val(fileline) = 8 Then       'レイヤー
                    fileline = LineInput(fileNo)
                    dxfElem(ec).la = Val(fileline)
                ElseIf Val(fileline) = 6 Then   'ラインの種類

                    fileline = LineInput(fileNo)
                    dxfElem(ec).va = fileline

                ElseIf Val(fileline) = 62 Then  'カラー番号

                    fileline = LineInput(fileNo)
                    dxfElem(ec).co = Val(fileline)

                ElseIf Val(fileline) = 10 Then  'X座標

                    fileline = LineInput(fileNo)
                    dxfElem(ec).sx = Val(fileline)

                ElseIf Val(fileline) = 20 Then  'Y座標

                    fileline = LineInput(fileNo)
                    dxfElem(ec).sy = Val(fileline)

                ElseIf Val(fileline) = 11 Then  'X座標

                    fileline = LineInput(fileNo)
                    dxfElem(ec).ex = Val(fileline)

                ElseIf Val(fileline) = 21 Then  'Y座標

                    fileline = LineInput(fileNo)
                    dxfElem(ec).ey = Val(fileline)

                ElseIf Val(fileline) = 0 Then
                    Exit Do
                Else
                    fileline = LineInput(fileNo)
                End If
            Loop Until EOF(fileNo) = True

            '長さ
            obj = New clsCommonCalc
            dxfElem(ec).le = obj.LenghtL _
                            (dxfElem(ec).sx, dxfElem(ec).sy, dxfElem(ec).ex, dxfElem(ec).ey)
            '角度
            dxfElem(ec).an = obj.Khantei(dxfElem(ec).ey - dxfElem(ec).sy, dxfElem(ec).ex - dxfElem(ec).sx)
            '矩形起点、エンド点
            objRect = obj.rectangSearchL(dxfElem(ec).sx, dxfElem(ec).sy, dxfElem(ec).ex, dxfElem(ec).ey)
            dxfElem(ec).bx = objRect.bx
            dxfElem(ec).by = objRect.by
            dxfElem(ec).tx = objRect.tx
            dxfElem(ec).ty = objRect.ty

            'データインクリメント
            ec = ec + 1
            If ec Mod 100 = 0 Then
                ReDim Preserve dxfElem(ec + 100)
            End If

        End Sub

    End Class
End Module
