' Produces DXF entity text. makeARC writes one ARC as group-code and value rows into the next
' column of the lastElement table, or a CIRCLE when the angles span a full turn. It then advances
' the column counter hndCnt and ends the program once the counter passes 5000. Every coordinate,
' radius and angle goes through makeUniform, which rounds to 8 decimals, expands exponent forms
' and pads with zeros to 8 decimal places. The Private structures are plain field groups.
Imports VB = Microsoft.VisualBasic
Imports System.Math

Partial Module mainRead

    ''' <summary>
    ''' Any method that takes an Integer and returns a String fits this delegate type.
    ''' </summary>
    Public Delegate Function FolderDelegate(ByVal c As Integer) As String

    Partial Public Class clsPolyTask

        Private d As Object

        ''' <summary>
        ''' Fills column hndCnt of lastElement with 18 rows of alternating DXF group
        ''' codes and values: layer (8), linetype (6), colour (62), centre X and Y (10 and 20),
        ''' radius (40), start and end angles (50 and 51), and a closing "  0" before the next
        ''' entity.
        ''' </summary>
        Private Sub makeARC(ByVal centerX As Double, ByVal centerY As Double, ByVal redius As Double, ByVal firstAngle As Double, ByVal secondAngle As Double)

            ' Angles are compared exactly, so 0 and 360 in either order give a CIRCLE, while 0 and
            ' 359.9999 give an ARC. The CIRCLE branch still fills rows 13 to 16 with empty text,
            ' so every column has 18 rows.
            If (firstAngle = 0 And secondAngle = 360) Or (firstAngle = 360 And secondAngle = 0) Then

                lastElement(0, hndCnt) = "CIRCLE"
                lastElement(1, hndCnt) = "  8"
                lastElement(2, hndCnt) = "BASELAYER"
                lastElement(3, hndCnt) = "  6"
                lastElement(4, hndCnt) = "CONTINUOUS"
                lastElement(5, hndCnt) = " 62"
                lastElement(6, hndCnt) = "1"
                lastElement(7, hndCnt) = " 10"
                lastElement(8, hndCnt) = makeUniform(centerX)
                lastElement(9, hndCnt) = " 20"
                lastElement(10, hndCnt) = makeUniform(centerY)
                lastElement(11, hndCnt) = " 40"
                lastElement(12, hndCnt) = makeUniform(redius)
                lastElement(13, hndCnt) = ""
                lastElement(14, hndCnt) = ""
                lastElement(15, hndCnt) = ""
                lastElement(16, hndCnt) = ""
                lastElement(17, hndCnt) = "  0"
            Else
                lastElement(0, hndCnt) = "ARC"
                lastElement(1, hndCnt) = "  8"
                lastElement(2, hndCnt) = "BASELAYER"
                lastElement(3, hndCnt) = "  6"
                lastElement(4, hndCnt) = "CONTINUOUS"
                lastElement(5, hndCnt) = " 62"
                lastElement(6, hndCnt) = "1"
                lastElement(7, hndCnt) = " 10"
                lastElement(8, hndCnt) = makeUniform(centerX)
                lastElement(9, hndCnt) = " 20"
                lastElement(10, hndCnt) = makeUniform(centerY)
                lastElement(11, hndCnt) = " 40"
                lastElement(12, hndCnt) = makeUniform(redius)
                lastElement(13, hndCnt) = " 50"
                lastElement(14, hndCnt) = makeUniform(firstAngle)
                lastElement(15, hndCnt) = " 51"
                lastElement(16, hndCnt) = makeUniform(secondAngle)
                lastElement(17, hndCnt) = "  0"
            End If

            ' Without this step, the next entity would overwrite the same column.
            hndCnt = hndCnt + 1
            ' The call that fills column 5000 raises the counter to 5001. The message is then
            ' shown, and End stops the whole program at once, with no exception for a caller to
            ' catch.
            If hndCnt > 5000 Then
                MsgBox("出力要素の数が予定数を越えました。", MsgBoxStyle.OkOnly, "フローエラー(コード001)" + "　DXF EDIT")
                End
            End If
        End Sub



        ''' <summary>
        ''' Turns a Double into text with no exponent; 2.5 gives "2.50000000" and 0.00001 gives
        ''' "0.00001000".
        ''' </summary>
        Private Function makeUniform(ByVal indVal As Double) As String

            Dim EPos As Integer
            Dim lRet As Integer
            Dim aryStr() As String
            Dim outStr As String
            Dim Power(2) As Integer
            Dim pWer As Integer
            Dim wkStr1 As String
            Dim fugou As Boolean

            ' Rounds to 8 decimals by scaling by 10^8, adding 0.5 and applying Int, which floors.
            ' For 1.234567891 this gives 123456789.6, floored to 123456789, so the result is
            ' 1.23456789. Str uses "." as the separator and puts a space before positive numbers,
            ' which Trim removes.
            outStr = Trim(Str((Int(indVal * 10 ^ 8 + 0.5)) / (10 ^ 8)))
            If InStr(outStr, "E") > 0 Then
                aryStr = Split(outStr, "E")
                Power(0) = Len(aryStr(0))
                Power(1) = Len(aryStr(1))

                ' Drops a zero in front of the exponent digit, whether or not the exponent has a
                ' sign, so "-05" becomes "-5".
                If Power(1) = 2 And Left(aryStr(1), 1) = "0" Then
                    aryStr(1) = Right(aryStr(1), 1)
                ElseIf Power(1) = 3 And Mid(aryStr(1), 2, 1) = "0" Then
                    aryStr(1) = Left(aryStr(1), 1) + Right(aryStr(1), 1)
                End If

                ' The sign is taken off the mantissa and kept in fugou. Power(0) is lowered so
                ' that it counts only the unsigned mantissa.
                If Val(aryStr(0)) < 0 Then
                    aryStr(0) = Mid(aryStr(0), 2)
                    Power(0) = Power(0) - 1
                    fugou = False
                Else
                    fugou = True
                End If

                lRet = InStr(aryStr(0), ".")
                If lRet = 0 Then
                    aryStr(0) = aryStr(0)
                Else
                    ' Removing the point leaves only the digits, so "1.5" becomes "15". lRet keeps
                    ' the point's position, which sets the zero counts below.
                    aryStr(0) = Left(aryStr(0), lRet - 1) + Mid(aryStr(0), lRet + 1)
                End If

                If Val(aryStr(1)) < 0 Then
                    If lRet = 0 Then
                        wkStr1 = "0."
                        ' "1E-05" has lRet 0, so the loop runs from 0 to 3, giving "0.0000" + "1"
                        ' = "0.00001".
                        For pWer = 0 To Abs(lRet + Val(aryStr(1))) - 2
                            wkStr1 = wkStr1 + "0"
                        Next
                        If fugou = False Then
                            outStr = "-" + wkStr1 + aryStr(0)
                        Else
                            outStr = wkStr1 + aryStr(0)
                        End If
                    Else
                        wkStr1 = "0."
                        ' "1.5E-05" has lRet 2, so the loop runs from 0 to 3 and the result is
                        ' "0.000015".
                        For pWer = 0 To Abs(lRet + Val(aryStr(1)))
                            wkStr1 = wkStr1 + "0"
                        Next
                        If fugou = False Then
                            outStr = "-" + wkStr1 + aryStr(0)
                        Else
                            outStr = wkStr1 + aryStr(0)
                        End If
                    End If
                ElseIf Val(aryStr(1)) > 0 Then
                    If lRet = 0 Then
                        If Power(0) - 1 = aryStr(1) Then
                            outStr = aryStr(0)
                        ElseIf Power(0) - 1 < aryStr(1) Then
                            wkStr1 = ""
                            ' "1E+15" has Power(0) 1, so the loop runs from 0 to 14 and appends 15
                            ' zeros.
                            For pWer = 0 To Val(aryStr(1)) - Power(0)
                                wkStr1 = wkStr1 + "0"
                            Next
                            outStr = aryStr(0) + wkStr1
                        ElseIf Power(0) - 1 > aryStr(1) Then
                            wkStr1 = ""
                            For pWer = 0 To Val(aryStr(1)) - Power(0)
                                wkStr1 = wkStr1 + "0"
                            Next
                            outStr = aryStr(0) + wkStr1
                        End If
                    Else
                        wkStr1 = ""
                        ' Power(0) still counts the point, hence the +1. "1.5E+15" has Power(0) 3,
                        ' so 14 zeros follow "15".
                        For pWer = 0 To Val(aryStr(1)) - Power(0) + 1
                            wkStr1 = wkStr1 + "0"
                        Next
                        outStr = aryStr(0) + wkStr1
                    End If
                    ' The negative-exponent branches add the sign themselves, so only this branch
                    ' needs it here.
                    If fugou = False Then outStr = "-" + outStr
                End If

            End If
            ' Pads with zeros to 8 decimals. Text with no point gets ".00000000", and text that
            ' already has 8 or more decimals is left as it is. A bare point gets its leading zero
            ' first, so ".5" becomes "0.50000000".
            If Left(outStr, 1) = "." Then outStr = "0" + outStr
            lRet = InStr(outStr, ".")
            ' EPos counts the characters after the point and decides how many zeros are added;
            ' "2.5" has EPos 1 and gets 7.
            EPos = Len(outStr) - lRet
            Select Case lRet
                Case 0
                    makeUniform = outStr + ".00000000"
                Case Else
                    Select Case EPos
                        Case 1
                            makeUniform = outStr + "0000000"
                        Case 2
                            makeUniform = outStr + "000000"
                        Case 3
                            makeUniform = outStr + "00000"
                        Case 4
                            makeUniform = outStr + "0000"
                        Case 5
                            makeUniform = outStr + "000"
                        Case 6
                            makeUniform = outStr + "00"
                        Case 7
                            makeUniform = outStr + "0"
                        Case Else
                            makeUniform = outStr
                    End Select
            End Select
        End Function
    End Class


    ''' <summary>
    ''' These Structures are value types, so assigning one to another variable copies every field.
    ''' </summary>
    Private Structure poleExp
        Public x As Double
        Public y As Double
        Public ex As Boolean
    End Structure

    Private Structure rootData
        Public X As Double
        Public Y As Double
        Public bu As Double
        Public fit As Integer
    End Structure

    Private Structure getarcData
        Public cx As Double
        Public cy As Double
        Public sa As Double
        Public ea As Double
        Public ra As Double
        Public mx As Double
        Public my As Double
        Public ci As Double
        Public le As Double
        Public an As Double
    End Structure


    ''' <summary>
    ''' Inside a Structure, Dim declares a public field. [of] is bracketed because Of is a keyword.
    ''' </summary>
    Private Structure convValue
        Dim ra As Single
        Dim [of] As Single
        Dim mo As Short
        Dim li As Short
    End Structure

    Private Structure polCont
        Dim lc As Integer
        Dim cl As Boolean
        Dim la As String
        Dim ef As Boolean
        Dim bf As Boolean
    End Structure

    Private Structure newPolyData
        Dim la As String
        Dim sx As Double
        Dim sy As Double
        Dim ex As Double
        Dim ey As Double
        Dim lo As Double
        Dim bu As Double
        Dim fbu As Double
        Dim bbu As Double
        Dim an As Integer
    End Structure

    Private Structure pointInfo
        Dim x As Double
        Dim y As Double
        Dim le As Double
    End Structure

End Module
