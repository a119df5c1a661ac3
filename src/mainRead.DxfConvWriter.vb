' Converts polyline bulge segments into arc drawing data and writes drawing elements out as an
' ASCII DXF file. getArc takes a start point, an end point and a bulge and produces the arc's
' centre, radius, angles, arc length and arc midpoint. It uses getVector for the turning
' direction, getRad for the radius and getpointAngle for the angles of the end points about the
' centre. indConv and addConv rewrite numeric strings between exponent form and plain decimal
' form. writedxf writes the header, then one record for each dxfElem element from 0 to ec − 1,
' then the footer; each writer reopens the same file, writeHeader creates or overwrites it and
' must run first, and every later writer appends.
Imports System.IO
Imports System.Text

Partial Module mainRead

    Partial Public Class clsDxfConv

        '3点が指定の場合の作図諸元取得
        Public Function getArc(ByVal stpointX As Double, ByVal stpointY As Double, ByVal enpointX As Double, ByVal enpointY As Double, ByVal polyMount As Double) As threePntData
            '仮定法で　y=ax+bを導く。
            '係数を導く。（start点とend点の中間で交わるy=ax+bに垂直な線が円の中間を通る）

            '傾きの逆数　　　　y1=a(x2) + b1

            '傾き　        y2=ax2-a(x2) - b2

            Dim vecDirection As Double '矢印の向き
            Dim bisectorSlope As Double    '垂直二等分線の傾き
            Dim bisectorIntercept As Double     '垂直二等分線の切片
            Dim a As Double
            Dim y As Double
            Dim b2 As Double
            Dim centpointX As Double
            Dim centpointY As Double
            Dim radius As Double
            ' cacPoint first holds the x of the chord midpoint; from the angle step on it is
            ' reused for the angle halfway along the arc.
            Dim cacPoint As Double
            Dim threePnt As threePntData
            Dim QuadraticED() As Double     '２次方程式の解の公式
            Dim stpointAng As Double  '始点の角度
            Dim enpointAng As Double  '終点の角度

            ' vecDirection is 0 for a positive bulge and 1 otherwise. It decides both which side of
            ' the chord the centre is on and the order of the angles below.
            vecDirection = getVector(polyMount)

            ' The radius depends only on the chord length and the bulge, so it is known before the
            ' centre. The centre is then found as a point on the perpendicular bisector at that
            ' distance from the start.
            radius = getRad(stpointX, stpointY, enpointX, enpointY, polyMount)

            threePnt.ra = radius

            ' cacPoint and y hold the chord midpoint, through which the perpendicular bisector
            ' passes.
            cacPoint = stpointX + (enpointX - stpointX) / 2
            y = stpointY + (enpointY - stpointY) / 2

            ' A chord parallel to either axis has no finite perpendicular slope, so those chords
            ' skip this step and are handled by the two axis-aligned branches below.
            If enpointX <> stpointX And enpointY <> stpointY Then
                ' a and b2 describe the chord line y = a*x + b2, which the centre-side tests below
                ' use. bisectorSlope (-1/a) and bisectorIntercept describe the perpendicular
                ' bisector through the midpoint. Example: start (0,0) and end (2,2) give a = 1,
                ' b2 = 0 and the bisector y = -x + 2.
                a = (enpointY - stpointY) / (enpointX - stpointX)
                b2 = enpointY - (enpointX * a)

                bisectorSlope = -(1 / a)
                bisectorIntercept = (y + (cacPoint / a))
            End If

            ' Slot 0 holds a helper term, slots 1 to 3 the quadratic's coefficients, slots 4,5 the
            ' first candidate centre (x, y) and slots 6,7 the second; the axis-aligned branches
            ' fill only 0 and 4 to 7.
            ReDim QuadraticED(7)

            If enpointX <> stpointX And enpointY <> stpointY Then
                ' Substituting the bisector into (x - stpointX)^2 + (y - stpointY)^2 = ra^2 gives
                ' (1 + m^2)x^2 + (2dm - 2sx)x + (sx^2 + d^2 - ra^2) = 0, where m = bisectorSlope
                ' and d = bisectorIntercept - stpointY. Slots 1 to 3 are those coefficients. For
                ' the (0,0)-(2,2) example with bulge 1, ra = √2 and the equation is 2x^2 - 4x + 2 = 0.
                ' Its discriminant is zero, so both candidates are the midpoint (1,1).
                QuadraticED(0) = bisectorIntercept - stpointY
                QuadraticED(1) = 1 + Math.Pow(bisectorSlope, 2)
                QuadraticED(2) = (2 * QuadraticED(0) * bisectorSlope) - 2 * stpointX
                QuadraticED(3) = Math.Pow(stpointX, 2) + Math.Pow(QuadraticED(0), 2) - Math.Pow(radius, 2)
                ' The roots taken with + and − square root give two x values, and each y follows
                ' from the bisector. So 4,5 and 6,7 are the two points on the bisector at distance
                ' ra from the start, one on each side of the chord.
                QuadraticED(4) = (-QuadraticED(2) + Math.Sqrt(Math.Pow(QuadraticED(2), 2) - 4 * QuadraticED(1) * QuadraticED(3))) / (2 * QuadraticED(1))
                QuadraticED(5) = bisectorSlope * QuadraticED(4) + bisectorIntercept
                QuadraticED(6) = (-QuadraticED(2) - Math.Sqrt(Math.Pow(QuadraticED(2), 2) - 4 * QuadraticED(1) * QuadraticED(3))) / (2 * QuadraticED(1))
                QuadraticED(7) = bisectorSlope * QuadraticED(6) + bisectorIntercept
            ElseIf enpointX = stpointX Then
                ' A vertical chord has a horizontal bisector at height y, so only x is unknown. (x
                ' − stpointX)^2 + (y − stpointY)^2 = ra^2 becomes x^2 − 2·stpointX·x +
                ' QuadraticED(0) = 0, with leading coefficient 1. Example: start (0,0), end (0,2)
                ' and bulge 1 give y = 1, ra = 1 and QuadraticED(0) = 0, so both roots are x = 0
                ' and the centre is (0,1). Coincident start and end points also land in this
                ' branch.
                QuadraticED(0) = Math.Pow(stpointX, 2) + Math.Pow(y - stpointY, 2) - Math.Pow(radius, 2)
                QuadraticED(4) = ((2 * stpointX) + Math.Sqrt(Math.Pow(2 * stpointX, 2) - 4 * QuadraticED(0))) / 2
                QuadraticED(5) = y
                QuadraticED(6) = ((2 * stpointX) - Math.Sqrt(Math.Pow(2 * stpointX, 2) - 4 * QuadraticED(0))) / 2
                QuadraticED(7) = y
            ElseIf enpointY = stpointY Then
                ' A horizontal chord has a vertical bisector at x = cacPoint, so the same kind of
                ' quadratic is solved for y instead, and both candidates share cacPoint as x.
                QuadraticED(0) = Math.Pow(stpointY, 2) + Math.Pow(cacPoint - stpointX, 2) - Math.Pow(radius, 2)
                QuadraticED(4) = cacPoint
                QuadraticED(5) = ((2 * stpointY) + Math.Sqrt(Math.Pow(2 * stpointY, 2) - 4 * QuadraticED(0))) / 2
                QuadraticED(6) = cacPoint
                QuadraticED(7) = ((2 * stpointY) - Math.Sqrt(Math.Pow(2 * stpointY, 2) - 4 * QuadraticED(0))) / 2
            End If

            ' Every branch below follows one rule. A positive bulge (vecDirection 0) takes the centre
            ' on the left of the direction from start to end, and any other bulge takes it on the
            ' right; a bulge over 1 is turned to the other side after the branches. Only candidate
            ' 4,5 is tested, and 6,7 is taken when that test fails. Here start is left of end, so
            ' left means above the chord line. When start and end coincide no branch matches and
            ' the centre stays at (0,0).
            If stpointX < enpointX And stpointY <> enpointY Then
                Select Case vecDirection
                    Case 0
                        If QuadraticED(5) > a * QuadraticED(4) + b2 Then
                            centpointX = QuadraticED(4)
                            centpointY = QuadraticED(5)
                        Else
                            centpointX = QuadraticED(6)
                            centpointY = QuadraticED(7)
                        End If
                    Case 1
                        If QuadraticED(5) < a * QuadraticED(4) + b2 Then
                            centpointX = QuadraticED(4)
                            centpointY = QuadraticED(5)
                        Else
                            centpointX = QuadraticED(6)
                            centpointY = QuadraticED(7)
                        End If
                End Select


            ElseIf stpointX = enpointX And stpointY < enpointY Then
                ' The chord runs straight up, so left of the direction of travel is smaller x; a
                ' positive bulge keeps the candidate whose x is below stpointX.
                Select Case vecDirection
                    Case 0
                        If QuadraticED(4) < stpointX Then
                            centpointX = QuadraticED(4)
                            centpointY = QuadraticED(5)
                        Else
                            centpointX = QuadraticED(6)
                            centpointY = QuadraticED(7)
                        End If
                    Case 1
                        If QuadraticED(4) > stpointX Then
                            centpointX = QuadraticED(4)
                            centpointY = QuadraticED(5)
                        Else
                            centpointX = QuadraticED(6)
                            centpointY = QuadraticED(7)
                        End If
                End Select


            ElseIf stpointX > enpointX And stpointY <> enpointY Then
                ' Start is right of end, so travel runs leftward and its left side lies below the
                ' chord line; each comparison mirrors the first branch.
                Select Case vecDirection
                    Case 0
                        If QuadraticED(5) < a * QuadraticED(4) + b2 Then
                            centpointX = QuadraticED(4)
                            centpointY = QuadraticED(5)
                        Else
                            centpointX = QuadraticED(6)
                            centpointY = QuadraticED(7)
                        End If
                    Case 1
                        If QuadraticED(5) > a * QuadraticED(4) + b2 Then
                            centpointX = QuadraticED(4)
                            centpointY = QuadraticED(5)
                        Else
                            centpointX = QuadraticED(6)
                            centpointY = QuadraticED(7)
                        End If
                End Select


            ElseIf stpointX > enpointX And stpointY = enpointY Then
                ' Horizontal chord running leftward: left of travel is below, so a positive bulge
                ' keeps the candidate under stpointY.
                Select Case vecDirection
                    Case 0
                        If QuadraticED(5) < stpointY Then
                            centpointX = QuadraticED(4)
                            centpointY = QuadraticED(5)
                        Else
                            centpointX = QuadraticED(6)
                            centpointY = QuadraticED(7)
                        End If
                    Case 1
                        If QuadraticED(5) > stpointY Then
                            centpointX = QuadraticED(4)
                            centpointY = QuadraticED(5)
                        Else
                            centpointX = QuadraticED(6)
                            centpointY = QuadraticED(7)
                        End If
                End Select


            ElseIf stpointX = enpointX And stpointY > enpointY Then
                ' Chord running straight down: left of travel is larger x.
                Select Case vecDirection
                    Case 0
                        If QuadraticED(4) > stpointX Then
                            centpointX = QuadraticED(4)
                            centpointY = QuadraticED(5)
                        Else
                            centpointX = QuadraticED(6)
                            centpointY = QuadraticED(7)
                        End If
                    Case 1
                        If QuadraticED(4) < stpointX Then
                            centpointX = QuadraticED(4)
                            centpointY = QuadraticED(5)
                        Else
                            centpointX = QuadraticED(6)
                            centpointY = QuadraticED(7)
                        End If
                End Select


            ElseIf stpointX < enpointX And stpointY = enpointY Then
                ' Horizontal chord running rightward: left of travel is above stpointY.
                Select Case vecDirection
                    Case 0
                        If QuadraticED(5) > stpointY Then
                            centpointX = QuadraticED(4)
                            centpointY = QuadraticED(5)
                        Else
                            centpointX = QuadraticED(6)
                            centpointY = QuadraticED(7)
                        End If
                    Case 1
                        If QuadraticED(5) < stpointY Then
                            centpointX = QuadraticED(4)
                            centpointY = QuadraticED(5)
                        Else
                            centpointX = QuadraticED(6)
                            centpointY = QuadraticED(7)
                        End If
                End Select
            End If

            ' A bulge over 1 is an arc larger than a semicircle, whose centre lies on the other side
            ' of the chord: the other candidate, mirrored through the chord midpoint.
            If Math.Abs(polyMount) > 1 Then
                ' Example: chord midpoint (1,1) and chosen centre (1,3) give (1,−1).
                centpointX = 2 * cacPoint - centpointX
                centpointY = 2 * y - centpointY
            End If

            threePnt.cx = centpointX
            threePnt.cy = centpointY

            ' Both angles are measured counter-clockwise from the positive x axis about the
            ' centre, in 0 to under 2π. For start (0,0), end (2,2) and centre (1,1), the start is
            ' at 5π/4 and the end at π/4.
            stpointAng = getpointAngle(centpointX, centpointY, stpointX, stpointY)
            enpointAng = getpointAngle(centpointX, centpointY, enpointX, enpointY)

            ' The stored arc runs counter-clockwise from sa to ea, and ea is never below sa. A
            ' positive bulge already runs counter-clockwise from start to end; any other bulge
            ' runs clockwise, so end and start swap roles. When the first angle exceeds the
            ' second, 2π is taken off sa, so sa may be negative. In the example, sa = 5π/4 − 2π =
            ' −3π/4 and ea = π/4, a sweep of π.
            Select Case vecDirection
                Case 0
                    ' getpointAngle gives 0 both for a point straight right of the centre and for
                    ' a point on the centre itself; two zero angles are taken as a full turn from
                    ' 0 to 2π.
                    If stpointAng = 0 And enpointAng = 0 Then
                        threePnt.sa = stpointAng
                        threePnt.ea = 2 * pi
                    ElseIf stpointAng > enpointAng Then
                        threePnt.sa = stpointAng - 2 * pi
                        threePnt.ea = enpointAng
                    Else
                        threePnt.sa = stpointAng
                        threePnt.ea = enpointAng
                    End If
                Case Else
                    If stpointAng = 0 And enpointAng = 0 Then
                        threePnt.sa = enpointAng
                        threePnt.ea = 2 * pi
                    ElseIf stpointAng < enpointAng Then
                        threePnt.sa = enpointAng - 2 * pi
                        threePnt.ea = stpointAng
                    Else
                        threePnt.sa = enpointAng
                        threePnt.ea = stpointAng
                    End If
            End Select

            ' Arc length is the radius times the swept angle, because the 2π factors cancel. In
            ' the example this is √2 × π ≈ 4.44.
            threePnt.ci = threePnt.ra * 2 * pi * (threePnt.ea - threePnt.sa) / (2 * pi)

            ' cacPoint becomes the angle halfway along the arc, wrapped once into 0 to 2π. In the
            ' example, −3π/4 + π/2 = −π/4, which wraps to 7π/4.
            cacPoint = threePnt.sa + (threePnt.ea - threePnt.sa) / 2
            If cacPoint < 0 Then cacPoint = (2 * pi) + cacPoint
            If cacPoint > 2 * pi Then cacPoint = cacPoint - 2 * pi
            ' Each branch places the arc midpoint at that angle from the centre. It reduces the
            ' angle into the first quadrant for cos and sin and applies the quadrant's signs, so
            ' the result equals cx + ra·cos and cy + ra·sin. In the example, 7π/4 falls in the
            ' last range and gives (1 + 1, 1 − 1) = (2, 0).
            If cacPoint >= 0 And cacPoint < pi / 2 Or cacPoint = 2 * pi Then
                threePnt.mx = threePnt.cx + (threePnt.ra * Math.Cos(cacPoint))
                threePnt.my = threePnt.cy + (threePnt.ra * Math.Sin(cacPoint))
            ElseIf cacPoint = pi / 2 Then
                threePnt.mx = threePnt.cx
                threePnt.my = threePnt.cy + threePnt.ra
            ElseIf cacPoint > pi / 2 And cacPoint <= pi Then
                threePnt.mx = threePnt.cx - (threePnt.ra * Math.Cos(pi - cacPoint))
                threePnt.my = threePnt.cy + (threePnt.ra * Math.Sin(pi - cacPoint))
            ElseIf cacPoint > pi And cacPoint < 1.5 * pi Then
                threePnt.mx = threePnt.cx - (threePnt.ra * Math.Cos(cacPoint - pi))
                threePnt.my = threePnt.cy - (threePnt.ra * Math.Sin(cacPoint - pi))
            ElseIf cacPoint = 1.5 * pi Then
                threePnt.mx = threePnt.cx
                threePnt.my = threePnt.cy - threePnt.ra
            ElseIf cacPoint > 1.5 * pi And cacPoint < 2 * pi Then
                threePnt.mx = threePnt.cx + (threePnt.ra * Math.Cos((2 * pi) - cacPoint))
                threePnt.my = threePnt.cy - (threePnt.ra * Math.Sin((2 * pi) - cacPoint))
            Else
                ' Reached only when the mid angle is still outside 0 to 2π after the single wrap,
                ' or is NaN. The message is shown and threePnt is returned before mx, my, le and
                ' an are set.
                MsgBox("角度を計算する点が同一です。", , "演算エラー　DXF EDIT")
                Return threePnt
            End If

            Dim keisan As clsCommonCalc = New clsCommonCalc

            ' Both values depend only on the chord end points, not on the bulge or the centre.
            threePnt.le = keisan.LenghtL(stpointX, stpointY, enpointX, enpointY)
            threePnt.an = keisan.Khantei(Math.Abs(stpointY - enpointY), Math.Abs(stpointX - enpointX))


            Return threePnt
        End Function

        ''' <summary>
        ''' Zero falls to 1 together with negative values. The Case 0 and Case 1 blocks in getArc
        ''' cover exactly these two results, so any other return value would leave the centre at
        ''' (0,0).
        ''' </summary>
        Private Function getVector(ByVal polyMount As Double) As Double
            If polyMount > 0 Then
                getVector = 0
            Else
                getVector = 1
            End If
        End Function

        Private Function getRad(ByVal stpointX As Double, ByVal stpointY As Double, ByVal enpointX As Double, ByVal enpointY As Double, ByVal polyMount As Double) As Double

            Dim kakudo As Double    '角度
            Dim heMen As Double     '弦の長さ
            Dim rdian As Double     '半径

            ' A bulge is the tangent of a quarter of the included angle, so the included angle is
            ' 4·atan(bulge). Half the chord divided by the sine of half that angle is the radius.
            ' Example: bulge 1 gives an angle of π and a radius of half the chord, so a
            ' (0,0)-(2,2) chord of length 2√2 gives √2.
            kakudo = 4 * Math.Atan(polyMount)

            heMen = Math.Sqrt(Math.Pow(enpointX - stpointX, 2) + Math.Pow(enpointY - stpointY, 2))

            rdian = heMen / 2 / Math.Sin(kakudo / 2)

            ' A negative bulge gives a negative sine, so Abs keeps the radius positive. A nonzero
            ' chord with bulge 0 makes the sine 0, and Double division then gives an infinite
            ' radius.
            getRad = Math.Abs(rdian)
        End Function

        ''' <summary>
        ''' Returns the angle of the point about the centre, counter-clockwise from the positive x
        ''' axis, in 0 to under 2π.
        ''' </summary>
        Private Function getpointAngle(ByVal centpointX As Double, ByVal centpointY As Double, ByVal pointX As Double, ByVal pointY As Double) As Double

            Dim xDist As Double
            Dim yDist As Double
            Dim phase As Double    '位相

            xDist = Math.Abs(pointX - centpointX)
            yDist = Math.Abs(pointY - centpointY)

            ' phase is the acute angle to the x axis, taken from absolute distances, and the
            ' branches below place it in its quadrant. When xDist is 0 the division gives
            ' infinity, but those branches return π/2 or 3π/2 without phase.
            phase = Math.Atan(yDist / xDist)

            ' A point level with the centre counts as 0 when to the right and π when to the left,
            ' because both of those comparisons use <= on y.
            If centpointX < pointX And centpointY <= pointY Then
                getpointAngle = phase
            ElseIf centpointX = pointX And centpointY < pointY Then
                getpointAngle = pi / 2
            ElseIf centpointX > pointX And centpointY <= pointY Then
                getpointAngle = pi - phase
            ElseIf centpointX > pointX And centpointY > pointY Then
                getpointAngle = pi + phase
            ElseIf centpointX = pointX And centpointY > pointY Then
                getpointAngle = 3 * pi / 2
            ElseIf centpointX < pointX And centpointY > pointY Then
                getpointAngle = 2 * pi - phase
            Else
                ' Reached only when the point equals the centre; the function then returns its
                ' default value 0.
                MsgBox("角度を計算する点が同一です。", , "演算エラー　DXF EDIT")
            End If

            Return getpointAngle
        End Function

        ''' <summary>
        ''' Turns an exponent-form string such as "1.5E+03" into plain decimal digits by shifting
        ''' the decimal point. indStr must contain "E"; otherwise Split returns a single element and
        ''' reading DStr(1) throws.
        ''' </summary>
        Public Function indConv(ByVal indStr As String) As String
            Dim dnW0 As String
            Dim DNum(2) As Integer
            Dim DStr() As String

            Dim posNum As Boolean
            Dim posNumINT As Integer
            Dim dnwNum As Integer

            DStr = Split(indStr, "E")
            ' DNum(0) is measured before the sign and the decimal point are removed. The sign is
            ' taken off it below, so the zero counts include only the point.
            DNum(0) = Len(DStr(0))
            DNum(1) = Len(DStr(1))

            ' A two-character exponent with a leading zero drops the zero ("05" becomes "5"). A
            ' signed three-character exponent drops its middle zero ("-03" becomes "-3").
            If DNum(1) = 2 And Left(DStr(1), 1) = "0" Then
                DStr(1) = Right(DStr(1), 1)
            ElseIf DNum(1) = 3 And Mid(DStr(1), 2, 1) = "0" Then
                DStr(1) = Left(DStr(1), 1) + Right(DStr(1), 1)
            End If

            If Val(DStr(0)) < 0 Then
                DStr(0) = Mid(DStr(0), 2)
                DNum(0) = DNum(0) - 1
                posNum = False
            Else
                posNum = True
            End If

            ' posNumINT is the 1-based position of the point in the unsigned mantissa, or 0 when
            ' there is none. It gives the count of digits before the point (posNumINT − 1), and
            ' the point is then removed so DStr(0) holds only digits.
            posNumINT = InStr(DStr(0), ".")
            If posNumINT = 0 Then
                DStr(0) = DStr(0)
            Else
                DStr(0) = Left(DStr(0), posNumINT - 1) + Mid(DStr(0), posNumINT + 1)
            End If

            ' A negative exponent moves the point left, so the result is "0." followed by zeros
            ' and then all the mantissa digits.
            If Val(DStr(1)) < 0 Then
                If posNumINT = 0 Then
                    dnW0 = "0."
                    ' With no point, exponent −n needs n − 1 zeros. Example: "5E-03" loops 0 to 1
                    ' and gives "0.00" + "5" = "0.005".
                    For dnwNum = 0 To Math.Abs(posNumINT + Val(DStr(1))) - 2
                        dnW0 = dnW0 + "0"
                    Next
                    If posNum = False Then
                        indConv = "-" + dnW0 + DStr(0)
                    Else
                        indConv = dnW0 + DStr(0)
                    End If
                Else
                    dnW0 = "0."
                    ' With a point at posNumINT, the loop from 0 to |posNumINT + exponent| adds
                    ' that count plus one zeros. Example: "1.5E-03" gives posNumINT 2 and |2 − 3|
                    ' = 1, so two zeros and "0.0015".
                    For dnwNum = 0 To Math.Abs(posNumINT + Val(DStr(1)))
                        dnW0 = dnW0 + "0"
                    Next
                    If posNum = False Then
                        indConv = "-" + dnW0 + DStr(0)
                    Else
                        indConv = dnW0 + DStr(0)
                    End If
                End If
            ElseIf Val(DStr(1)) > 0 Then
                ' A positive exponent moves the point right by appending zeros to the digits.
                If posNumINT = 0 Then
                    ' DStr(1) is a string here and is converted to a number for the comparison.
                    ' Example: "5E+03" has DNum(0) 1, so 0 < 3, and the loop from 0 to 3 − 1 adds
                    ' three zeros to give "5000".
                    If DNum(0) - 1 = DStr(1) Then
                        indConv = DStr(0)
                    ElseIf DNum(0) - 1 < DStr(1) Then
                        dnW0 = ""
                        For dnwNum = 0 To Val(DStr(1)) - DNum(0)
                            dnW0 = dnW0 + "0"
                        Next
                        indConv = DStr(0) + dnW0
                    ElseIf DNum(0) - 1 > DStr(1) Then
                        dnW0 = ""
                        For dnwNum = 0 To Val(DStr(1)) - DNum(0)
                            dnW0 = dnW0 + "0"
                        Next
                        indConv = DStr(0) + dnW0
                    End If
                Else
                    dnW0 = ""
                    ' DNum(0) still counts the point, so the mantissa has DNum(0) − 1 digits.
                    ' Example: "1.5E+03" gives DNum(0) 3 and a loop from 0 to 1, so two zeros and
                    ' "1500".
                    For dnwNum = 0 To Val(DStr(1)) - DNum(0) + 1
                        dnW0 = dnW0 + "0"
                    Next
                    indConv = DStr(0) + dnW0
                End If
                ' Only the positive-exponent path adds the sign here, because the
                ' negative-exponent path added it above. An exponent of zero matches neither
                ' branch, so the function returns Nothing.
                If posNum = False Then indConv = "-" + indConv
            End If
        End Function

        ''' <summary>
        ''' Writes the value as mantissa, "E" and exponent. A magnitude from 1 to under 10, and zero,
        ''' are returned unchanged, without an "E".
        ''' </summary>
        Public Function addConv(ByVal addStr As String) As String
            Dim DnW0 As String
            Dim DnW1 As String
            Dim DnW2 As String

            ' And binds tighter than Or, so this reads as 1 ≤ |value| < 10, or value equals 0.
            If Math.Abs(Val(addStr)) >= 1 And Math.Abs(Val(addStr)) < 10 Or Val(addStr) = 0 Then
                addConv = addStr
            ElseIf Math.Abs(Val(addStr)) < 1 Then
                ' Dividing by 1.0E+20 forces Str into exponent form, and 20 is added back to the
                ' exponent. Example: "0.005" becomes 5E-23 and then "5E-03". Format "0#" keeps at
                ' least two digits plus the sign.
                DnW0 = Trim(Str(Val(addStr) / 1.0E+20))
                ' DnW1 is the text after "E" with its sign, and DnW2 is the mantissa before it.
                DnW1 = Mid(DnW0, InStr(DnW0, "E") + 1)
                DnW2 = Left(DnW0, InStr(DnW0, "E") - 1)
                addConv = DnW2 + "E" + Format(Val(DnW1) + 20, "0#")
            ElseIf Math.Abs(Val(addStr)) >= 10 Then
                ' Multiplying by 1.0E+20 forces Str into exponent form, and 20 is taken off the
                ' exponent. Example: "123" becomes "1.23E+22", which splits into "1.23" and 22 −
                ' 20 = 2 and gives "1.23E+02".
                DnW0 = Trim(Str(Val(addStr) * 1.0E+20))
                DnW1 = Mid(DnW0, InStr(DnW0, "E") + 1)
                DnW2 = Left(DnW0, InStr(DnW0, "E") - 1)
                addConv = DnW2 + "E+" + Format(Val(DnW1) - 20, "0#")
            End If
        End Function
    End Class

    Partial Public Class clsFileOperate

        ''' <summary>
        ''' Elements whose gr is negative are skipped, and each remaining element is sent to at most
        ''' one writer by its fi value.
        ''' </summary>
        Public Sub writedxf(ByVal myfileName As String)
            Dim chkGroup As Double
            Dim ix As Integer

            writeHeader(myfileName)
            For ix = 0 To ec - 1
                If dxfElem(ix).gr >= 0 Then
                    ' For a non-negative whole fi, chkGroup is its last decimal digit. Example: fi
                    ' 12 gives 12 − 10 = 2, an arc; digits other than 0 to 3 write nothing.
                    chkGroup = dxfElem(ix).fi - Int(dxfElem(ix).fi / 10) * 10
                    If chkGroup = 0 Then                                                                 '点
                        writePoint(dxfElem(ix).la, dxfElem(ix).va, dxfElem(ix).co, dxfElem(ix).cx, dxfElem(ix).cy, myfileName)
                    ElseIf chkGroup = 1 Then                                                             '直線
                        writeLine(dxfElem(ix).la, dxfElem(ix).va, dxfElem(ix).co, dxfElem(ix).sx, dxfElem(ix).sy, dxfElem(ix).ex, dxfElem(ix).ey, myfileName)
                    ElseIf chkGroup = 2 Then                                                             '円弧
                        ' Arc angles are held in radians and the ARC record takes degrees, so sa
                        ' and ea are scaled by 180/π; a negative sa such as −3π/4 is written as
                        ' −135.
                        writeArc(dxfElem(ix).la, dxfElem(ix).va, dxfElem(ix).co, dxfElem(ix).cx, dxfElem(ix).cy, dxfElem(ix).ra, dxfElem(ix).sa * 180 / pi, dxfElem(ix).ea * 180 / pi, myfileName)
                    ElseIf chkGroup = 3 Then                                                             '円
                        writeCircle(dxfElem(ix).la, dxfElem(ix).va, dxfElem(ix).co, dxfElem(ix).cx, dxfElem(ix).cy, dxfElem(ix).ra, myfileName)
                    End If
                End If
            Next ix
            writeFooter(myfileName)
        End Sub

        Private Sub writeHeader(ByVal fileNmae As String)
            ' False overwrites any existing file, so the header must be written first; every later
            ' writer opens with True and appends.
            Dim writer As New StreamWriter(fileNmae, False, Encoding.Default)

            ' Every value after the first is preceded by CR LF, so group codes and values
            ' alternate one per line, with no leading blank line and no trailing line break.
            writer.Write("  0")
            writer.Write(Chr(13) & Chr(10) & ("SECTION"))
            writer.Write(Chr(13) & Chr(10) & ("  2"))
            writer.Write(Chr(13) & Chr(10) & ("HEADER"))

            ' The drawing extents and limits are fixed values and are not computed from the
            ' elements.
            writer.Write(Chr(13) & Chr(10) & ("  9"))
            writer.Write(Chr(13) & Chr(10) & ("$EXTMIN"))
            writer.Write(Chr(13) & Chr(10) & (" 10"))
            writer.Write(Chr(13) & Chr(10) & ("0.00000000"))
            writer.Write(Chr(13) & Chr(10) & (" 20"))
            writer.Write(Chr(13) & Chr(10) & ("0.00000000"))

            writer.Write(Chr(13) & Chr(10) & ("  9"))
            writer.Write(Chr(13) & Chr(10) & ("$EXTMAX"))
            writer.Write(Chr(13) & Chr(10) & (" 10"))
            writer.Write(Chr(13) & Chr(10) & ("1540.00000000"))
            writer.Write(Chr(13) & Chr(10) & (" 20"))
            writer.Write(Chr(13) & Chr(10) & ("1120.00000000"))

            writer.Write(Chr(13) & Chr(10) & ("  9"))
            writer.Write(Chr(13) & Chr(10) & ("$LIMMIN"))
            writer.Write(Chr(13) & Chr(10) & (" 10"))
            writer.Write(Chr(13) & Chr(10) & ("0.00000000"))
            writer.Write(Chr(13) & Chr(10) & (" 20"))
            writer.Write(Chr(13) & Chr(10) & ("0.00000000"))

            writer.Write(Chr(13) & Chr(10) & ("  9"))
            writer.Write(Chr(13) & Chr(10) & ("$LIMMAX"))
            writer.Write(Chr(13) & Chr(10) & (" 10"))
            writer.Write(Chr(13) & Chr(10) & ("1540.00000000"))
            writer.Write(Chr(13) & Chr(10) & (" 20"))
            writer.Write(Chr(13) & Chr(10) & ("1120.00000000"))

            writer.Write(Chr(13) & Chr(10) & ("  0"))
            writer.Write(Chr(13) & Chr(10) & ("ENDSEC"))

            ' TABLES and BLOCKS are written as empty sections.
            writer.Write(Chr(13) & Chr(10) & ("  0"))
            writer.Write(Chr(13) & Chr(10) & ("SECTION"))
            writer.Write(Chr(13) & Chr(10) & ("  2"))
            writer.Write(Chr(13) & Chr(10) & ("TABLES"))

            writer.Write(Chr(13) & Chr(10) & ("  0"))
            writer.Write(Chr(13) & Chr(10) & ("ENDSEC"))

            writer.Write(Chr(13) & Chr(10) & ("  0"))
            writer.Write(Chr(13) & Chr(10) & ("SECTION"))
            writer.Write(Chr(13) & Chr(10) & ("  2"))
            writer.Write(Chr(13) & Chr(10) & ("BLOCKS"))
            writer.Write(Chr(13) & Chr(10) & ("  0"))
            writer.Write(Chr(13) & Chr(10) & ("ENDSEC"))

            writer.Write(Chr(13) & Chr(10) & ("  0"))
            writer.Write(Chr(13) & Chr(10) & ("SECTION"))
            writer.Write(Chr(13) & Chr(10) & ("  2"))
            writer.Write(Chr(13) & Chr(10) & ("ENTITIES"))
            ' This group code 0 opens the first entity, and each entity writer supplies the entity
            ' name that follows it. Each writer also ends with another group code 0 for the next
            ' entity or for the ENDSEC in writeFooter.
            writer.Write(Chr(13) & Chr(10) & ("  0"))
            writer.Close()
        End Sub
        '***************************************************************************
        '引数：filename 出力ファイル名
        '       Layor 　レイヤ名
        '       Varaiety 線種
        '       Color 　色
        '       firstX 座標
        '       firstY
        '***************************************************************************
        Private Sub writePoint(ByVal Layor As String, ByVal Varaiety As String, ByVal Color As Integer, ByVal firstX As Double, ByVal firstY As Double, ByVal fileNmae As String)
            ' Appends one POINT record with group codes 8 (layer), 6 (linetype), 62 (colour
            ' number) and 10/20 (X/Y).
            Dim writer As New StreamWriter(fileNmae, True, Encoding.Default)
            writer.Write(Chr(13) & Chr(10) & ("POINT"))
            writer.Write(Chr(13) & Chr(10) & ("  8"))
            writer.Write(Chr(13) & Chr(10) & (Layor))
            writer.Write(Chr(13) & Chr(10) & ("  6"))
            writer.Write(Chr(13) & Chr(10) & (Varaiety))
            writer.Write(Chr(13) & Chr(10) & (" 62"))
            ' Str puts a leading space before a non-negative number; Trim removes it, and five
            ' spaces are put in front instead.
            writer.Write(Chr(13) & Chr(10) & ("     " + Trim(Str(Color))))
            writer.Write(Chr(13) & Chr(10) & (" 10"))
            ' Str always uses a period as the decimal separator, whatever the system culture,
            ' before the text goes to numberTrim.
            writer.Write(Chr(13) & Chr(10) & (numberTrim(Trim(Str(firstX)))))
            writer.Write(Chr(13) & Chr(10) & (" 20"))
            writer.Write(Chr(13) & Chr(10) & (numberTrim(Trim(Str(firstY)))))
            writer.Write(Chr(13) & Chr(10) & ("  0"))
            writer.Close()
        End Sub
        '***************************************************************************
        '引数：filename 出力ファイル名
        '       Layor 　レイヤ名
        '       Varaiety 線種
        '       Color 　色
        '       firstX 始点座標
        '       firstY
        '       secondX 終点座標
        '       secondY
        '***************************************************************************
        Private Sub writeLine(ByVal Layor As String, ByVal Varaiety As String, ByVal Color As Integer, ByVal firstX As Double, ByVal firstY As Double, ByVal secondX As Double, ByVal secondY As Double, ByVal fileNmae As String)
            ' Same layout as writePoint, plus group codes 11/21 for the end point.
            Dim writer As New StreamWriter(fileNmae, True, Encoding.Default)
            writer.Write(Chr(13) & Chr(10) & ("LINE"))
            writer.Write(Chr(13) & Chr(10) & ("  8"))
            writer.Write(Chr(13) & Chr(10) & (Layor))
            writer.Write(Chr(13) & Chr(10) & ("  6"))
            writer.Write(Chr(13) & Chr(10) & (Varaiety))
            writer.Write(Chr(13) & Chr(10) & (" 62"))
            writer.Write(Chr(13) & Chr(10) & ("     " + Trim(Str(Color))))
            writer.Write(Chr(13) & Chr(10) & (" 10"))
            writer.Write(Chr(13) & Chr(10) & (numberTrim(Trim(Str(firstX)))))
            writer.Write(Chr(13) & Chr(10) & (" 20"))
            writer.Write(Chr(13) & Chr(10) & (numberTrim(Trim(Str(firstY)))))
            writer.Write(Chr(13) & Chr(10) & (" 11"))
            writer.Write(Chr(13) & Chr(10) & (numberTrim(Trim(Str(secondX)))))
            writer.Write(Chr(13) & Chr(10) & (" 21"))
            writer.Write(Chr(13) & Chr(10) & (numberTrim(Trim(Str(secondY)))))
            writer.Write(Chr(13) & Chr(10) & ("  0"))
            writer.Close()
        End Sub
        '***************************************************************************
        '引数：filename 出力ファイル名
        '       Layor 　レイヤ名
        '       Varaiety 線種
        '       Color 　色
        '       centX 中心座標X
        '       centY 中心座標Y
        '       c_Rad 半径
        '***************************************************************************
        Public Sub writeCircle(ByVal Layor As String, ByVal Varaiety As String, ByVal Color As Integer, ByVal centpointX As Double, ByVal centpointY As Double, ByVal c_Rad As Double, ByVal fileNmae As String)
            ' Same layout as writePoint, plus group code 40 for the radius.
            Dim writer As New StreamWriter(fileNmae, True, Encoding.Default)
            writer.Write(Chr(13) & Chr(10) & ("CIRCLE"))
            writer.Write(Chr(13) & Chr(10) & ("  8"))
            writer.Write(Chr(13) & Chr(10) & (Layor))
            writer.Write(Chr(13) & Chr(10) & ("  6"))
            writer.Write(Chr(13) & Chr(10) & (Varaiety))
            writer.Write(Chr(13) & Chr(10) & (" 62"))
            writer.Write(Chr(13) & Chr(10) & ("     " + Trim(Str(Color))))
            writer.Write(Chr(13) & Chr(10) & (" 10"))
            writer.Write(Chr(13) & Chr(10) & (numberTrim(Trim(Str(centpointX)))))
            writer.Write(Chr(13) & Chr(10) & (" 20"))
            writer.Write(Chr(13) & Chr(10) & (numberTrim(Trim(Str(centpointY)))))
            writer.Write(Chr(13) & Chr(10) & (" 40"))
            writer.Write(Chr(13) & Chr(10) & (numberTrim(Trim(Str(c_Rad)))))
            writer.Write(Chr(13) & Chr(10) & ("  0"))
            writer.Close()
        End Sub
        '***************************************************************************
        '引数：filename 出力ファイル名
        '       Layor 　レイヤ名
        '       Varaiety 線種
        '       Color 　色
        '       centX 中心座標X
        '       centY 中心座標Y
        '       c_Rad 半径　
        '       a_Sta 開始角度
        '       a_End 終了角度
        '***************************************************************************
        Private Sub writeArc(ByVal Layor As String, ByVal Varaiety As String, ByVal Color As Integer, ByVal centpointX As Double, ByVal centpointY As Double, ByVal c_Rad As Double, ByVal a_Sta As Double, ByVal a_End As Double, ByVal fileNmae As String)
            ' Same layout as writeCircle, plus group codes 50/51 for the start and end angles in
            ' degrees; DXF draws the arc counter-clockwise from the 50 angle to the 51 angle.
            Dim writer As New StreamWriter(fileNmae, True, Encoding.Default)
            writer.Write(Chr(13) & Chr(10) & ("ARC"))
            writer.Write(Chr(13) & Chr(10) & ("  8"))
            writer.Write(Chr(13) & Chr(10) & (Layor))
            writer.Write(Chr(13) & Chr(10) & ("  6"))
            writer.Write(Chr(13) & Chr(10) & (Varaiety))
            writer.Write(Chr(13) & Chr(10) & (" 62"))
            writer.Write(Chr(13) & Chr(10) & ("     " + Trim(Str(Color))))
            writer.Write(Chr(13) & Chr(10) & (" 10"))
            writer.Write(Chr(13) & Chr(10) & (numberTrim(Trim(Str(centpointX)))))
            writer.Write(Chr(13) & Chr(10) & (" 20"))
            writer.Write(Chr(13) & Chr(10) & (numberTrim(Trim(Str(centpointY)))))
            writer.Write(Chr(13) & Chr(10) & (" 40"))
            writer.Write(Chr(13) & Chr(10) & (numberTrim(Trim(Str(c_Rad)))))
            writer.Write(Chr(13) & Chr(10) & (" 50"))
            writer.Write(Chr(13) & Chr(10) & (numberTrim(Trim(Str(a_Sta)))))
            writer.Write(Chr(13) & Chr(10) & (" 51"))
            writer.Write(Chr(13) & Chr(10) & (numberTrim(Trim(Str(a_End)))))
            writer.Write(Chr(13) & Chr(10) & ("  0"))
            writer.Close()
        End Sub
        '***************************************************************************
        '引数：fileNmae 出力ファイル名
        '***************************************************************************
        Public Sub writeFooter(ByVal fileNmae As String)

            ' Closes the ENTITIES section opened by writeHeader and ends the file with 0/EOF. It
            ' must run after the last entity writer, whose trailing group code 0 pairs with the
            ' ENDSEC written here.
            Dim writer As New StreamWriter(fileNmae, True, Encoding.Default)
            writer.Write(Chr(13) & Chr(10) & ("ENDSEC"))
            writer.Write(Chr(13) & Chr(10) & ("  0"))
            writer.Write(Chr(13) & Chr(10) & ("EOF"))
            writer.Close()
        End Sub
    End Class

End Module
