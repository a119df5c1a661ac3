' Holds stand-alone helpers: numberTrim turns numeric text into a string with six decimals,
' fileCut cuts a path down to a name or to its parent folder, and IndexFld with FolderName maps an
' index from 1 to 14 to a special-folder path. The geometry classes turn points into arcs.
' cir_3Point finds the circle through three points and returns its centre, radius, start and end
' angles, direction and bulge. cir_2Point finds a centre at a given radius from two points,
' keeping the candidate nearer a root point. Both measure angles with a private helper,
' counterclockwise from the positive x axis in radians over [0, 2π), and move the start angle down
' a full turn when it exceeds the end angle; no fields carry data between calls.
Imports System.Environment

Partial Module mainRead

    Partial Public Class clsFileOperate
        'function 数値をトリムする
        Public Function numberTrim(originNbr As String) As String

            Dim totalLength As Integer
            Dim decimPointLength As Integer
            Dim lngth As Integer

            'まず指数を展開する
            If InStr(originNbr, "E") <> 0 Then
                ' An exponent form is parsed, rounded half up to six decimals and stored back as
                ' text; "1.5E-3" becomes 0.0015, giving "0.0015" here and "0.001500" at the end,
                ' while "1E-07" rounds to "0" and ends as "0.000000".
                originNbr = Int((CDbl(originNbr) * 1000000) + 0.5) / 1000000
            ElseIf InStr(originNbr, "E") = 0 And Len(originNbr) > 10 Then
                ' Without an exponent, text longer than ten characters is cut to its first ten
                ' before parsing and rounded to four decimals, so "12345.678901" becomes
                ' "12345.6789" and finally "12345.678900".
                originNbr = Int((CDbl(Left$(originNbr, 10)) * 10000) + 0.5) / 10000
            End If

            ' A leading point gets a zero in front, so ".5" becomes "0.5" and "-.5" becomes
            ' "-0.5"; the padding below counts decimals from the point's position, so this must
            ' run first.
            If InStr(originNbr, ".") = 1 Then
                originNbr = "0" & originNbr
            ElseIf InStr(originNbr, ".") = 2 And Left$(originNbr, 1) = "-" Then
                originNbr = "-0" & Mid$(originNbr, 2)
            End If


            ''小数点以下の桁数をそろえる
            totalLength = Len(originNbr)
            decimPointLength = InStr(originNbr, ".")
            ' lngth is the number of characters after the point; with no point InStr gives 0 and
            ' lngth is the whole length, so only the decimPointLength tests below tell the cases
            ' apart.
            lngth = totalLength - decimPointLength

            If lngth = 1 And decimPointLength <> 0 Then
                ' Example: "1.5" has totalLength 3 and the point at 2, so lngth is 1 and five
                ' zeros give "1.500000".
                numberTrim = originNbr & "00000"
            ElseIf lngth = 2 And decimPointLength <> 0 Then
                numberTrim = originNbr & "0000"
            ElseIf lngth = 3 And decimPointLength <> 0 Then
                numberTrim = originNbr & "000"
            ElseIf lngth = 4 And decimPointLength <> 0 Then
                numberTrim = originNbr & "00"
            ElseIf lngth = 5 And decimPointLength <> 0 Then
                numberTrim = originNbr & "0"
            ElseIf lngth > 6 And decimPointLength <> 0 Then
                ' More than six decimals are rounded and written with six places after the point.
                ' For example, "1.23456789" gives "1.234568" and "1.0000001" gives "1.000000".
                numberTrim = Format(Int((CDbl(originNbr) * 1000000) + 0.5) / 1000000, "0.000000")
            ElseIf decimPointLength = 0 Then
                ' An integer such as "42" gets ".000000".
                numberTrim = originNbr & ".000000"
            Else
                ' Reached with exactly six decimals, which are returned unchanged, and when the
                ' point is the last character, as in "5.", where lngth is 0 and the text comes
                ' back as it is.
                numberTrim = originNbr
            End If
        End Function

        'function カットするフォルダ名を編集する
        Function fileCut(fileStr As String, cutFlg As Boolean, openMode As Boolean) As String 'cutFlg=true - フォルダ名のみ

            Dim Parts() As String
            Dim fileStr_cut As String

            Dim cntr As Integer


            ' openMode decides whether the path is looked up on disk: when True, GetAttr tells a
            ' folder from a file; when False, only the text is cut and no file-system call is
            ' made.
            If openMode Then
                ' cutFlg True keeps only the last name: a folder gives its name with "\" appended
                ' and a file gives its bare name, so "C:\a\b.txt" gives "b.txt".
                If cutFlg Then
                    ' GetAttr needs an existing path. A folder is taken by its Directory flag,
                    ' whatever other flags, such as read-only, are set with it.
                    If (GetAttr(fileStr) And vbDirectory) = vbDirectory Then
                        If InStr(fileStr, "\") = 0 Then
                            ' With no backslash, the text after the last colon is kept.
                            Parts = Split(fileStr, ":")
                            fileStr_cut = Parts(UBound(Parts)) & "\"
                        Else
                            ' A folder path ending in "\" is trimmed first, so "C:\a\" gives "a\".
                            Parts = Split(fileStr.TrimEnd("\"c), "\")
                            fileStr_cut = Parts(UBound(Parts)) & "\"
                        End If
                    Else
                        If InStr(fileStr, "\") = 0 Then
                            Parts = Split(fileStr, ":")
                            fileStr_cut = Parts(UBound(Parts))
                        Else
                            Parts = Split(fileStr, "\")
                            fileStr_cut = Parts(UBound(Parts))
                        End If
                    End If
                Else
                    If (GetAttr(fileStr) And vbDirectory) = vbDirectory Then
                        ' cutFlg False on a folder returns the whole path with "\" added, so
                        ' "C:\a" gives "C:\a\".
                        fileStr_cut = fileStr & "\"
                    Else

                        If InStr(fileStr, "\") = 0 Then
                            Parts = Split(fileStr, ":")
                            fileStr_cut = Parts(0)
                            If UBound(Parts) > 0 Then
                                For cntr = 1 To UBound(Parts) - 1
                                    fileStr_cut = fileStr_cut & ":" & Parts(cntr)
                                Next
                            End If
                            fileStr_cut = fileStr & "\"
                        Else
                            ' The last segment is dropped and the rest rejoined with backslashes:
                            ' "C:\a\b.txt" splits into "C:", "a" and "b.txt", the loop runs for
                            ' index 1 only, and the result is "C:\a\".
                            Parts = Split(fileStr, "\")
                            fileStr_cut = Parts(0)
                            If UBound(Parts) > 0 Then
                                For cntr = 1 To UBound(Parts) - 1
                                    fileStr_cut = fileStr_cut & "\" & Parts(cntr)
                                Next
                            End If
                            fileStr_cut = fileStr_cut & "\"
                        End If

                    End If
                End If

            Else
                If InStr(fileStr, "\") = 0 Then
                    Parts = Split(fileStr, ":")
                    fileStr_cut = Parts(0)
                    If UBound(Parts) > 0 Then
                        For cntr = 1 To UBound(Parts) - 1
                            fileStr_cut = fileStr_cut & ":" & Parts(cntr)
                        Next
                    End If
                    fileStr_cut = fileStr & "\"
                Else
                    ' The text is treated as a file path and its parent folder returned; a path
                    ' already ending in "\", such as "C:\a\", splits with an empty last segment,
                    ' so only that is dropped and "C:\a\" comes back.
                    Parts = Split(fileStr, "\")
                    fileStr_cut = Parts(0)
                    If UBound(Parts) > 0 Then
                        For cntr = 1 To UBound(Parts) - 1
                            fileStr_cut = fileStr_cut & "\" & Parts(cntr)
                        Next
                    End If
                    fileStr_cut = fileStr_cut & "\"
                End If

            End If

            ' Every branch above sets fileStr_cut, so the function always returns a string built
            ' from fileStr.
            fileCut = fileStr_cut

        End Function

        '   インデックスの選択
        '   RET: string
        '       常用するインデックスのディレクトリ名を選択する
        '
        '   PARAM: integer    c   参照インデックス
        Public Function IndexFld(c As Integer) As String

            ' Indices 1 to 14 each map to one SpecialFolder value; any other c matches no Case, so
            ' the function returns Nothing.
            Select Case c
                Case 1

                    IndexFld = System.Environment.GetFolderPath(SpecialFolder.CommonProgramFiles)
                Case 2

                    IndexFld = System.Environment.GetFolderPath(SpecialFolder.Cookies)
                Case 3

                    IndexFld = System.Environment.GetFolderPath(SpecialFolder.DesktopDirectory)
                Case 4

                    IndexFld = System.Environment.GetFolderPath(SpecialFolder.Favorites)
                Case 5

                    IndexFld = System.Environment.GetFolderPath(SpecialFolder.History)
                Case 6

                    IndexFld = System.Environment.GetFolderPath(SpecialFolder.InternetCache)
                Case 7

                    IndexFld = System.Environment.GetFolderPath(SpecialFolder.Personal)
                Case 8

                    IndexFld = System.Environment.GetFolderPath(SpecialFolder.ProgramFiles)
                Case 9

                    IndexFld = System.Environment.GetFolderPath(SpecialFolder.StartMenu)
                Case 10

                    IndexFld = System.Environment.GetFolderPath(SpecialFolder.Programs)
                Case 11

                    IndexFld = System.Environment.GetFolderPath(SpecialFolder.Startup)
                Case 12

                    IndexFld = System.Environment.GetFolderPath(SpecialFolder.Recent)
                Case 13

                    IndexFld = System.Environment.GetFolderPath(SpecialFolder.SendTo)
                Case 14

                    IndexFld = System.Environment.GetFolderPath(SpecialFolder.System)
            End Select
        End Function
        '   インデックスの表示
        '   RET: string
        '       インデックスの値を返還する
        '
        '   PARAM: integer    c   参照インデックス
        '   PARAM: deleqate   IndexMethod インデックス選択クラス
        Public Function FolderName(c As Integer, IndexMethod As FolderDelegate) As String
            ' The delegate is called with c and a backslash appended so the result can serve as a
            ' folder prefix; if the delegate returns Nothing, as IndexFld does outside 1 to 14, &
            ' treats it as empty and the result is just "\".
            Return IndexMethod(c) & "\"
        End Function
    End Class

    ''' <summary>
    ''' Repeats the index-to-folder mapping of clsFileOperate.IndexFld in a class of its own; the
    ''' two Select blocks are separate copies, so a change to one is not seen by the other.
    ''' </summary>
    Public Class IndexClass
        Public Function IndexFld(c As Integer) As String

            Select Case c
                Case 1

                    IndexFld = System.Environment.GetFolderPath(SpecialFolder.CommonProgramFiles)
                Case 2

                    IndexFld = System.Environment.GetFolderPath(SpecialFolder.Cookies)
                Case 3

                    IndexFld = System.Environment.GetFolderPath(SpecialFolder.DesktopDirectory)
                Case 4

                    IndexFld = System.Environment.GetFolderPath(SpecialFolder.Favorites)
                Case 5

                    IndexFld = System.Environment.GetFolderPath(SpecialFolder.History)
                Case 6

                    IndexFld = System.Environment.GetFolderPath(SpecialFolder.InternetCache)
                Case 7

                    IndexFld = System.Environment.GetFolderPath(SpecialFolder.Personal)
                Case 8

                    IndexFld = System.Environment.GetFolderPath(SpecialFolder.ProgramFiles)
                Case 9

                    IndexFld = System.Environment.GetFolderPath(SpecialFolder.StartMenu)
                Case 10

                    IndexFld = System.Environment.GetFolderPath(SpecialFolder.Programs)
                Case 11

                    IndexFld = System.Environment.GetFolderPath(SpecialFolder.Startup)
                Case 12

                    IndexFld = System.Environment.GetFolderPath(SpecialFolder.Recent)
                Case 13

                    IndexFld = System.Environment.GetFolderPath(SpecialFolder.SendTo)
                Case 14

                    IndexFld = System.Environment.GetFolderPath(SpecialFolder.System)
            End Select
        End Function
    End Class

    '   ３点から円を求める
    '   RET: 円データ
    '       開始点角度、終了点角度、データ有効性、半径、
    '   PARAM: Double   startX  開始点ｘ座標
    '   PARAM: Double   startY  開始点ｙ座標
    '   PARAM: Double   midX    中間点ｘ座標
    '   PARAM: Double   middY   中間点ｙ座標
    '   PARAM: Double   endX    終了点ｘ座標
    '   PARAM: Double   endY    終了点ｙ座標
    Public Class clsThreePoint
        ''' <summary>
        ''' The centre is found by writing the perpendicular bisectors of two point pairs as bb(0) +
        ''' bb(1)·cx + bb(2)·cy = 0 and bb(3) + bb(4)·cx + bb(5)·cy = 0, then solving by
        ''' substitution. Example: start (1,0), mid (0,1), end (-1,0) take the startY = endY branch
        ''' and give centre (0,0), radius 1, sa 0, ea π, ve 0 and bu 1.
        ''' </summary>
        Public Function cir_3Point(ByVal startX As Double, ByVal startY As Double,
                                   ByVal midX As Double, ByVal midY As Double,
                                   ByVal endX As Double, ByVal endY As Double) _
                                   As threePntData
            Dim threePnt_1 As threePntData
            Dim slope As Double
            Dim veryflg As Boolean
            Dim startAngl As Double
            Dim endAngl As Double
            Dim bb(15) As Double
            Dim ss As Double

            ' er is True in every result that reaches the final assignment; each Exit Function
            ' below leaves before cir_3Point is assigned, so the caller then gets the function's
            ' default result rather than threePnt_1.
            threePnt_1.er = True
            If startX = midX And startY = midY Then
                veryflg = True
            ElseIf startX = endX And startY = endY Then
                veryflg = True
            ElseIf midX = endX And midY = endY Then
                veryflg = True
            ElseIf startX = midX Then
                ' With startX = midX the start–mid pair would put 0 in bb(1), so this branch
                ' solves the mid–end bisector for cx and uses start–end as the second equation.
                bb(0) = midX ^ 2 + midY ^ 2 - endX ^ 2 - endY ^ 2
                bb(1) = 2 * (endX - midX)
                ' Here bb(1) is 0 only if endX also equals midX, that is, all three points lie on
                ' one vertical line and no circle passes through them.
                If bb(1) = 0 Then
                    threePnt_1.er = False
                    Exit Function
                End If
                bb(2) = 2 * (endY - midY)
                bb(3) = startX ^ 2 + startY ^ 2 - endX ^ 2 - endY ^ 2
                bb(4) = 2 * (endX - startX)
                bb(5) = 2 * (endY - startY)
            ElseIf startX = endX Or startY = endY Then
                ' In this and the next two branches startX differs from midX, so start–mid gives
                ' bb(0) to bb(2); the second pair is mid–end here and start–end in the other two.
                bb(0) = startX ^ 2 + startY ^ 2 - midX ^ 2 - midY ^ 2
                bb(1) = 2 * (midX - startX)
                If bb(1) = 0 Then
                    threePnt_1.er = False
                    Exit Function
                End If
                bb(2) = 2 * (midY - startY)
                bb(3) = midX ^ 2 + midY ^ 2 - endX ^ 2 - endY ^ 2
                bb(4) = 2 * (endX - midX)
                bb(5) = 2 * (endY - midY)
            ElseIf midX = endX Or midY = endY Then
                bb(0) = startX ^ 2 + startY ^ 2 - midX ^ 2 - midY ^ 2
                bb(1) = 2 * (midX - startX)
                If bb(1) = 0 Then
                    threePnt_1.er = False
                    Exit Function
                End If
                bb(2) = 2 * (midY - startY)
                bb(3) = startX ^ 2 + startY ^ 2 - endX ^ 2 - endY ^ 2
                bb(4) = 2 * (endX - startX)
                bb(5) = 2 * (endY - startY)
            Else
                bb(0) = startX ^ 2 + startY ^ 2 - midX ^ 2 - midY ^ 2
                bb(1) = 2 * (midX - startX)
                If bb(1) = 0 Then
                    threePnt_1.er = False
                    Exit Function
                End If
                bb(2) = 2 * (midY - startY)
                bb(3) = startX ^ 2 + startY ^ 2 - endX ^ 2 - endY ^ 2
                bb(4) = 2 * (endX - startX)
                bb(5) = 2 * (endY - startY)
            End If
            ' Two equal points give no circle.
            If veryflg Then
                threePnt_1.er = False
                Exit Function
            End If

            '線の傾きを求める
            bb(6) = -1 * (bb(0) / bb(1))
            ' The first equation gives cx = bb(6) + bb(7)·cy; put into the second it becomes
            ' bb(8)·cy = bb(9), and cx then follows from the first again. In the example bb(7) =
            ' 1, bb(8) = -4 and bb(9) = 0, so cy = 0 and cx = 0.
            bb(7) = -1 * (bb(2) / bb(1))
            bb(8) = bb(4) * bb(7) + bb(5)
            ' bb(8) is 0 when the two bisectors are parallel, which happens when the three points
            ' lie on one line.
            If bb(8) = 0 Then
                threePnt_1.er = False
                Exit Function
            End If
            bb(9) = -1 * bb(3) - bb(4) * bb(6)
            bb(10) = bb(9) / bb(8)
            threePnt_1.cy = bb(10)
            bb(11) = -1 * bb(0) - bb(2) * bb(10)
            threePnt_1.cx = bb(11) / bb(1)

            '半径を求める
            threePnt_1.ra = Math.Sqrt(((startX - threePnt_1.cx) ^ 2) + ((startY - threePnt_1.cy) ^ 2))

            '角度を求める
            startAngl = getvecAngle(threePnt_1.cx, threePnt_1.cy, startX, startY)
            ' Both angles come from getvecAngle around the new centre, in [0, 2π) measured
            ' counterclockwise from the positive x axis.
            endAngl = getvecAngle(threePnt_1.cx, threePnt_1.cy, endX, endY)

            '開始角度、終了角度の入れ替えを行う

            If startX < endX And startY <> endY Then
                ' ve records how start→mid→end turns about the centre, with y pointing up: 0
                ' counterclockwise, 1 clockwise, -1 when mid lies on the start–end line. Going
                ' left to right, mid below the line y = slope·x + ss means counterclockwise.
                slope = (endY - startY) / (endX - startX)
                ss = startY - (startX * slope)
                If midY < (slope * midX) + ss Then
                    threePnt_1.ve = 0
                ElseIf midY = (slope * midX) + ss Then
                    threePnt_1.ve = -1
                Else
                    threePnt_1.ve = 1
                End If

            ElseIf startX = endX And startY < endY Then
                If startX < midX Then
                    threePnt_1.ve = 0
                ElseIf startX = midX Then
                    threePnt_1.ve = -1
                Else
                    threePnt_1.ve = 1
                End If
            ElseIf startX > endX And startY <> endY Then
                ' Going right to left the test flips, so mid above the line means
                ' counterclockwise.
                slope = (endY - startY) / (endX - startX)
                ss = startY - (startX * slope)
                If midY > (slope * midX) + ss Then
                    threePnt_1.ve = 0
                ElseIf midY = (slope * midX) + ss Then
                    threePnt_1.ve = -1
                Else
                    threePnt_1.ve = 1
                End If
            ElseIf startX > endX And startY = endY Then
                If startY < midY Then
                    threePnt_1.ve = 0
                ElseIf startY = midY Then
                    threePnt_1.ve = -1
                Else
                    threePnt_1.ve = 1
                End If
            ElseIf startX = endX And startY > endY Then
                If startX > midX Then
                    threePnt_1.ve = 0
                ElseIf startX = midX Then
                    threePnt_1.ve = -1
                Else
                    threePnt_1.ve = 1
                End If
            ElseIf startX < endX And startY = endY Then
                If startY > midY Then
                    threePnt_1.ve = 0
                ElseIf startY = midY Then
                    threePnt_1.ve = -1
                Else
                    threePnt_1.ve = 1
                End If
            End If

            ' For ve 0 the arc runs counterclockwise from the start angle to the end angle; for ve
            ' 1 the two are swapped so it still runs counterclockwise, from end to start. For ve
            ' -1 sa and ea are left unset.
            Select Case threePnt_1.ve
                Case 0
                    threePnt_1.sa = startAngl
                    threePnt_1.ea = endAngl
                Case 1
                    threePnt_1.ea = startAngl
                    threePnt_1.sa = endAngl
            End Select

            ' An end angle of exactly 0 is read as a full turn, so sa = π with ea = 0 becomes ea =
            ' 2π and a sweep of π.
            If threePnt_1.ea = 0 Then threePnt_1.ea = pi * 2
            ' With both angles negative, both move up a full turn when sa < ea, otherwise only ea
            ' does, leaving ea above sa.
            If threePnt_1.sa < 0 And threePnt_1.ea < 0 Then
                If threePnt_1.sa < threePnt_1.ea Then
                    threePnt_1.sa = threePnt_1.sa + (pi * 2)
                    threePnt_1.ea = threePnt_1.ea + (pi * 2)
                Else
                    threePnt_1.sa = threePnt_1.sa
                    threePnt_1.ea = threePnt_1.ea + (pi * 2)
                End If
            End If
            If threePnt_1.sa >= 0 And threePnt_1.ea > 0 Then
                ' A larger start angle is moved down a full turn so ea − sa is the
                ' counterclockwise sweep: sa = 3π/2 and ea = π/2 become sa = −π/2, giving va = π.
                If threePnt_1.sa > threePnt_1.ea Then
                    threePnt_1.sa = threePnt_1.sa - (pi * 2)
                    threePnt_1.ea = threePnt_1.ea
                End If
            End If
            If threePnt_1.sa < 0 And threePnt_1.ea > 0 Then
                ' A negative start is raised a full turn only if it then still lies below ea.
                If threePnt_1.sa + (2 * pi) < threePnt_1.ea Then
                    threePnt_1.sa = threePnt_1.sa + (pi * 2)
                    threePnt_1.ea = threePnt_1.ea
                Else
                    threePnt_1.sa = threePnt_1.sa
                    threePnt_1.ea = threePnt_1.ea
                End If
            End If
            ' A negative end with a non-negative start is raised a full turn.
            If threePnt_1.sa >= 0 And threePnt_1.ea < 0 Then
                threePnt_1.sa = threePnt_1.sa
                threePnt_1.ea = threePnt_1.ea + (pi * 2)
            End If


            '   膨らみを求める
            threePnt_1.va = threePnt_1.ea - threePnt_1.sa
            ' bu is the tangent of a quarter of the sweep, the DXF bulge, negated when the arc
            ' runs clockwise (ve 1) and 0 when mid is on the chord; the example's sweep of π gives
            ' tan(π/4) = 1.
            Select Case threePnt_1.ve
                Case 0
                    threePnt_1.bu = Math.Tan(threePnt_1.va / 4)
                Case -1
                    threePnt_1.bu = 0
                Case Else
                    threePnt_1.bu = Math.Tan(threePnt_1.va / 4) * -1
            End Select

            cir_3Point = threePnt_1

        End Function
        '　開始角度を求める
        Private Function getvecAngle(centpointX As Double, centpointY As Double,
                                     pointX As Double, pointY As Double) As Double
            Dim tx As Double
            Dim ty As Double
            Dim ta As Double

            tx = Math.Abs(pointX - centpointX)
            ty = Math.Abs(pointY - centpointY)
            ' Dividing by tx = 0 gives infinity or NaN in Double arithmetic rather than an error;
            ' the cases where pointX equals centpointX don't use ta.
            ta = Math.Atan(ty / tx)
            Select Case True
                ' The quadrant comes from the signs of the offsets: centre (0,0) and point (-1,-1)
                ' give ta = π/4 and fall in the fourth case, π + π/4 = 5π/4.
                Case centpointX < pointX And centpointY <= pointY
                    getvecAngle = ta
                Case centpointX = pointX And centpointY < pointY
                    getvecAngle = pi / 2
                Case centpointX > pointX And centpointY <= pointY
                    getvecAngle = pi - ta
                Case centpointX > pointX And centpointY > pointY
                    getvecAngle = pi + ta
                Case centpointX = pointX And centpointY > pointY
                    getvecAngle = pi * 1.5
                Case centpointX < pointX And centpointY > pointY
                    getvecAngle = pi * 2 - ta
                Case Else
                    ' Reached when no case matches, as for a point equal to the centre; after the
                    ' message the function returns 0, the default Double value.
                    MsgBox("角度を計算する点が同一です。", , "演算エラー　DXF EDIT")
            End Select
        End Function

    End Class

    '   ２点から円を求める
    '   RET: 円データ
    '       開始点角度、終了点角度、データ有効性、半径、
    '   PARAM: Double   firstX  開始点ｘ座標
    '   PARAM: Double   firstY  開始点ｙ座標
    '   PARAM: Double   secondX 終了点x座標
    '   PARAM: Double   secondY 終了点y座標
    '   PARAM: Double   rootpointX  力の作用点x座標
    '   PARAM: Double   rootpointY  力の作用点y座標
    '   PARAM: Double   rootRadius　力の作用点から円に下した垂線の長さ
    Public Class clsTwoPoint

        ''' <summary>
        ''' The centre lies on the perpendicular bisector of first–second, at distance rootRadius
        ''' from first; each branch writes that as a quadratic and keeps both roots in zax and zay,
        ''' one candidate on each side of the chord.
        ''' </summary>
        Public Function cir_2Point(firstX As Double, firstY As Double,
                                    secondX As Double, secondY As Double,
                                    rootpointX As Double, rootpointY As Double,
                                    rootRadius As Double) As twoPntData

            Dim cangl As Double
            Dim bangl As Double
            Dim bb(10) As Double
            Dim zax(2) As Double
            Dim zay(2) As Double
            Dim rayLen(2) As Double
            Dim c As New clsCommonCalc
            Dim chRadiusInteg As Double
            Dim globalFlag As Integer

            '   何遍目の円かを判断する
            If rootRadius > 0 Then
                ' The sign of rootRadius sets globalFlag and only its absolute value is used as
                ' the radius; a value of 0 leaves globalFlag at 0.
                globalFlag = 0
            ElseIf rootRadius < 0 Then
                rootRadius = rootRadius * -1
                globalFlag = 1
            End If
            '   回転の中心の座標を求める
            If firstX = secondX Then
                ' Y = k y + p
                'bulge = 0 逆進
                ' 2点のｘ座標が同じ場合
                bb(0) = (firstY + secondY) / 2
                ' Vertical chord: the bisector is y = bb(0) and x solves x² − bb(2)·x + bb(1) = 0.
                ' Example: first (0,0), second (0,2) and radius √2 give bb(0) = 1, bb(1) = -1,
                ' bb(2) = 0 and discriminant 4, so x = -1 or 1.
                bb(1) = (firstY - bb(0)) ^ 2 + (firstX ^ 2) - (rootRadius ^ 2)
                bb(2) = 2 * firstX
                ' A radius shorter than half the chord is clamped as in the last branch.
                If (bb(2)) ^ 2 - 4 * bb(1) < 0 Then
                    chRadiusInteg = 0
                Else
                    chRadiusInteg = (bb(2)) ^ 2 - 4 * bb(1)
                End If
                zay(0) = bb(0)
                zax(0) = ((bb(2)) - Math.Sqrt(chRadiusInteg)) / 2
                rayLen(0) = c.LenghtL(zax(0), zay(0), rootpointX, rootpointY)
                zay(1) = bb(0)
                zax(1) = ((bb(2)) + Math.Sqrt(chRadiusInteg)) / 2
                rayLen(1) = c.LenghtL(zax(1), zay(1), rootpointX, rootpointY)
            ElseIf firstY = secondY Then
                ' X = k Y + p
                ' bulge = 0 逆転
                bb(0) = (firstX + secondX) / 2
                ' Horizontal chord: the bisector is x = bb(0) and y solves y² − bb(2)·y + bb(1) =
                ' 0 the same way.
                bb(1) = (firstX - bb(0)) ^ 2 + (firstY ^ 2) - (rootRadius ^ 2)
                bb(2) = 2 * firstY
                If (bb(2)) ^ 2 - 4 * bb(1) < 0 Then
                    chRadiusInteg = 0
                Else
                    chRadiusInteg = (bb(2)) ^ 2 - 4 * bb(1)
                End If
                zay(0) = ((bb(2)) - Math.Sqrt(chRadiusInteg)) / 2
                zax(0) = bb(0)
                rayLen(0) = c.LenghtL(zax(0), zay(0), rootpointX, rootpointY)
                zay(1) = ((bb(2)) + Math.Sqrt(chRadiusInteg)) / 2
                zax(1) = bb(0)
                rayLen(1) = c.LenghtL(zax(1), zay(1), rootpointX, rootpointY)
            Else
                '  Y = k X + p
                '  X  =  k y + p
                bb(0) = 2 * (secondX - firstX)
                ' General case: the bisector bb(0)·x + bb(2)·y = bb(1) is rewritten as x = bb(3) −
                ' bb(4)·y and put into (x − firstX)² + (y − firstY)² = r², giving bb(6)·y² +
                ' bb(7)·y + bb(8) = 0.
                bb(1) = (secondX ^ 2) - (firstX ^ 2) + (secondY ^ 2) - (firstY ^ 2)
                bb(2) = 2 * (secondY - firstY)
                bb(3) = bb(1) / bb(0)  'x切片
                bb(4) = bb(2) / bb(0)  '勾配
                bb(5) = firstX - bb(3)
                bb(6) = (bb(4) ^ 2) + 1
                bb(7) = 2 * ((bb(4) * bb(5)) - firstY)
                bb(8) = (bb(5) ^ 2) + (firstY ^ 2) - (rootRadius ^ 2)
                'bulge = 0 逆転
                If (bb(7)) ^ 2 - 4 * bb(6) * bb(8) < 0 Then
                    ' With the discriminant clamped to 0 both roots coincide at the vertex of the
                    ' quadratic, which is the midpoint of the chord.
                    chRadiusInteg = 0
                Else
                    chRadiusInteg = (bb(7)) ^ 2 - 4 * bb(6) * bb(8)
                End If
                ' Example: first (0,0), second (2,2) and radius 2 give bb(6) = 2, bb(7) = -4 and
                ' bb(8) = 0, so y = 2 or 0 and the candidates are (0,2) and (2,0).
                zay(0) = (bb(7) * -1 + Math.Sqrt(chRadiusInteg)) / (2 * bb(6))
                zax(0) = bb(3) - bb(4) * zay(0)
                rayLen(0) = c.LenghtL(zax(0), zay(0), rootpointX, rootpointY)
                zay(1) = (bb(7) * -1 - Math.Sqrt(chRadiusInteg)) / (2 * bb(6))
                zax(1) = bb(3) - bb(4) * zay(1)
                rayLen(1) = c.LenghtL(zax(1), zay(1), rootpointX, rootpointY)
            End If

            ' The root point picks the candidate: the one with the smaller LenghtL value is kept,
            ' and on a tie the second candidate wins.
            If rayLen(0) < rayLen(1) Then
                cir_2Point.nx = zax(0)
                cir_2Point.ny = zay(0)
            Else
                cir_2Point.nx = zax(1)
                cir_2Point.ny = zay(1)
            End If

            If globalFlag = 0 Then
                ' Only nx, ny, sa and ea of the result are assigned in this function.
                cangl = getpointAngle(cir_2Point.nx, cir_2Point.ny, firstX, firstY)
                bangl = getpointAngle(cir_2Point.nx, cir_2Point.ny, secondX, secondY)
            Else
                bangl = getpointAngle(cir_2Point.nx, cir_2Point.ny, firstX, firstY)
                cangl = getpointAngle(cir_2Point.nx, cir_2Point.ny, secondX, secondY)
            End If
            Select Case globalFlag
                Case 0
                    ' 逆転
                    If cangl = 0 And bangl = 0 Then
                        ' Both angles at 0 are taken as a full circle from 0 to 2π.
                        cir_2Point.sa = cangl
                        cir_2Point.ea = 2 * pi
                    ElseIf cangl > bangl Then
                        ' A larger start angle is moved down a full turn so the arc runs
                        ' counterclockwise from first to second: 3π/2 and π/2 give sa = −π/2 and
                        ' ea = π/2.
                        cir_2Point.sa = cangl - 2 * pi
                        cir_2Point.ea = bangl
                    Else
                        cir_2Point.sa = cangl
                        cir_2Point.ea = bangl
                    End If
                Case Else
                    '  逆進
                    If cangl = 0 And bangl = 0 Then
                        ' Because cangl and bangl were swapped above, sa here still comes from the
                        ' first point and ea from the second, with the same full-turn adjustment
                        ' when the first angle is larger.
                        cir_2Point.sa = bangl
                        cir_2Point.ea = 2 * pi
                    ElseIf cangl < bangl Then
                        cir_2Point.sa = bangl - 2 * pi
                        cir_2Point.ea = cangl
                    Else
                        cir_2Point.sa = bangl
                        cir_2Point.ea = cangl
                    End If
            End Select

        End Function

        Private Function getpointAngle(centpointX As Double, centpointY As Double,
                                      pointX As Double, pointY As Double) As Double

            Dim ddx As Double
            Dim ddy As Double
            Dim ddA As Double

            ' Uses the same quadrant rules as getvecAngle: the result is in [0, 2π),
            ' counterclockwise from the positive x axis, and a point equal to the centre shows the
            ' message and returns 0.
            ddx = Math.Abs(pointX - centpointX)
            ddy = Math.Abs(pointY - centpointY)
            ddA = Math.Atan(ddy / ddx)
            Select Case True
                Case centpointX < pointX And centpointY <= pointY
                    getpointAngle = ddA
                Case centpointX = pointX And centpointY < pointY
                    getpointAngle = pi / 2
                Case centpointX > pointX And centpointY <= pointY
                    getpointAngle = pi - ddA
                Case centpointX > pointX And centpointY > pointY
                    getpointAngle = pi + ddA
                Case centpointX = pointX And centpointY > pointY
                    getpointAngle = pi * 1.5
                Case centpointX < pointX And centpointY > pointY
                    getpointAngle = pi * 2 - ddA
                Case Else
                    MsgBox("角度を計算する点が同一です。", , "演算エラー　DXF EDIT")
            End Select

        End Function

    End Class
    '   頂点データを取得するクラス
    Partial Public Class clsPolyTask
        ''' <summary>
        ''' Held for each clsPolyTask instance and private to the class.
        ''' </summary>
        Private polCont1 As polCont
        Private polcont2 As polCont
    End Class

End Module
