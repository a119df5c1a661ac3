' Reads DXF drawing files into the shared element array dxfElem, counted by ec, and derives
' drawing placement values and a text summary from them. readDxf_new loads every line into
' dxfLines and scans for entity names. Each match goes to a reader such as readPoint_new, which
' fills dxfElem(ec), advances ec and returns the line index to resume from. After the scan,
' calcRaito sets the picData placement values from the drawing extent. elemSoat then groups the
' elements by kind, size and colour into the class's four tables, which are written out as the co
' text. readDxf is an older file-number based loader, zeroModi copies element coordinates into
' grElm shifted by the extent origin, and getFileLines only counts lines.
Partial Module mainRead

    ''' <summary>
    ''' readPoint_new uses this to set le to 2*pi*ra for each point, about 6.283 since ra is fixed
    ''' at 1 there.
    ''' </summary>
    Public Const pi As Double = 3.141592653589
    Private polyElement() As rootData
    Private convInfo As convValue
    Private outCnt As Integer
    Private collCnt As Integer
    Private vercnt As Integer
    Private cnt As Integer
    Public hndCnt As Integer
    Private polyInfo As polCont
    Private newElement(3000) As newPolyData
    Private transElement(3000) As drawData
    Private outElement(3000) As drawData
    Private collElement(3000) As drawData
    Public lastElement(17, 5000) As String

    Partial Public Class clsMainRead

        ''' <summary>
        ''' These are the per-kind summary tables that elemSoat fills, with a size in el, a colour
        ''' in cn and a run count in ts. readDxf_new resets them to Nothing before each read, so a
        ''' table that is still Nothing means no element of that kind was seen.
        ''' </summary>
        Private lineLeng() As elmProp
        Private arcRad() As elmProp
        Private circDia() As elmProp
        Private pointDia() As elmProp

        ''' <summary>
        ''' Counts lines by reading until Peek returns -1 and echoes each line to the debug output,
        ''' so an empty file gives 0. The reader here uses the system default encoding, not the
        ''' fixed code page used by readDxf_new.
        ''' </summary>
        Public Function getFileLines(ByVal tergrtName As String) As Integer
            Dim data As IO.StreamReader
            data = New IO.StreamReader(tergrtName, System.Text.Encoding.Default)
            Dim rdLine As String
            getFileLines = 0
            While data.Peek <> -1
                rdLine = data.ReadLine()
                Debug.WriteLine(rdLine)
                getFileLines += 1
            End While
            data.Close()
        End Function

        ''' <summary>
        ''' Full load path. The returned co holds five lines in order: points, lines, arcs, circles,
        ''' then the total. ll is set only when that total is non-zero.
        ''' </summary>
        Public Function readDxf_new(ByVal myfileName As String) As readData

            ' ec is the number of filled slots in dxfElem, so both are reset before each read, and
            ' so are the size lists of the summary.
            dxfElem = Nothing
            dxfLines = Nothing
            lineLeng = Nothing
            arcRad = Nothing
            circDia = Nothing
            pointDia = Nothing

            ec = 0

            Dim fileenkodingu As System.Text.Encoding

            fileenkodingu = System.Text.Encoding.GetEncoding(932)
            ' The whole file is held in dxfLines so the *_new readers can index lines directly.
            ' The encoding is fixed by code page number instead of the system default.
            dxfLines = IO.File.ReadAllLines(myfileName, fileenkodingu)

            Dim readDxfline As String
            Dim lcnt As Integer

            Dim mctr As New clsPolyTask
            ' This gives 101 slots, 0 to 100. Readers grow the array by 100 each time ec reaches a
            ' multiple of 100.
            ReDim dxfElem(100)

            ' Each reader gets the index of the entity-name line and returns the index where it
            ' stopped, normally the group code 0 line that ends the entity, and Next then steps
            ' onto the following entity name. A line must equal a name exactly to match, and TEXT
            ' is matched but does nothing.
            For lcnt = 0 To dxfLines.Length - 1
                readDxfline = dxfLines(lcnt)

                If readDxfline = "POINT" Then
                    lcnt = readPoint_new(lcnt)

                ElseIf readDxfline = "POLYLINE" Then

                    lcnt = mctr.readPolyline_new(lcnt)

                ElseIf readDxfline = "LINE" Then

                    lcnt = ReadLine_new(lcnt)

                ElseIf readDxfline = "ARC" Then

                    lcnt = ReadARC_new(lcnt)

                ElseIf readDxfline = "CIRCLE" Then

                    lcnt = ReadCircle_new(lcnt)

                ElseIf readDxfline = "TEXT" Then
                End If

            Next

            Debug.WriteLine("ファイルの最後まで読み終えました")

            '要素の倍率を算出

            Call calcRaito()

            Dim elctl As Integer
            '距離が有効な図形要素を図形要素グループ構造体格納

            Dim arcolldata As New ArrayList

            Dim total As Double

            ' Only elements with gr of 0 or more enter the summary. The kind is the last decimal
            ' digit of fi, so fi = 12 gives 12 - Int(1.2)*10 = 2, an arc. Points enter with size
            ' 0, lines with le, arcs with ra and circles with ra*2, each together with co.
            For elctl = 0 To ec - 1
                If dxfElem(elctl).gr >= 0 Then

                    total = total + dxfElem(elctl).le

                    Select Case dxfElem(elctl).fi - Int(dxfElem(elctl).fi / 10) * 10
                        Case 0  ''\0x00 -----read-------
                            arcolldata.Add(New clsArrangement("P", 0, dxfElem(elctl).co))
                        Case 1  ''\0x01 -----read-------
                            arcolldata.Add(New clsArrangement("L", dxfElem(elctl).le, dxfElem(elctl).co))
                        Case 2  ''\0x02 -----read-------
                            arcolldata.Add(New clsArrangement("A", dxfElem(elctl).ra, dxfElem(elctl).co))
                        Case 3  ''\0x03 -----read-------
                            arcolldata.Add(New clsArrangement("C", dxfElem(elctl).ra * 2, dxfElem(elctl).co))
                    End Select

                End If

            Next

            ' Sorts the list and folds it into lineLeng, arcRad, circDia and pointDia, which the
            ' text output below reads.
            Call elemSoat(arcolldata)

            '-----------テキスト出力処理----------------

            '--------------------------------------------------------------------------------

            Dim arr As Short

            ' Each kind becomes one line of entries written as size-colour, a tab, then the count,
            ' joined by commas with none after the last. For example, two lines of 50 and one of
            ' 30, all colour 1, give 50-1 tab 2,30-1 tab 1. An empty table writes noelm followed
            ' by the kind letter.
            If pointDia IsNot Nothing Then
                For arr = 0 To pointDia.Length - 2    '要素上部
                    readDxf_new.co = readDxf_new.co & pointDia(arr).el & "-" & pointDia(arr).cn & vbTab & pointDia(arr).ts & ","
                Next
                readDxf_new.co = readDxf_new.co & pointDia(pointDia.Length - 1).el & "-" & pointDia(pointDia.Length - 1).cn & vbTab & pointDia(pointDia.Length - 1).ts
                readDxf_new.co = readDxf_new.co + vbCrLf
            Else
                readDxf_new.co = readDxf_new.co + "noelmP" + vbCrLf
            End If
            If lineLeng IsNot Nothing Then
                For arr = 0 To lineLeng.Length - 2    '要素上部
                    readDxf_new.co = readDxf_new.co & lineLeng(arr).el & "-" & lineLeng(arr).cn & vbTab & lineLeng(arr).ts & ","
                Next
                readDxf_new.co = readDxf_new.co & lineLeng(lineLeng.Length - 1).el & "-" & lineLeng(lineLeng.Length - 1).cn & vbTab & lineLeng(lineLeng.Length - 1).ts
                readDxf_new.co = readDxf_new.co + vbCrLf
            Else
                readDxf_new.co = readDxf_new.co + "noelmL" + vbCrLf
            End If
            If arcRad IsNot Nothing Then
                For arr = 0 To arcRad.Length - 2    '要素上部
                    readDxf_new.co = readDxf_new.co & arcRad(arr).el & "-" & arcRad(arr).cn & vbTab & arcRad(arr).ts & ","
                Next
                readDxf_new.co = readDxf_new.co & arcRad(arcRad.Length - 1).el & "-" & arcRad(arcRad.Length - 1).cn & vbTab & arcRad(arcRad.Length - 1).ts
                readDxf_new.co = readDxf_new.co + vbCrLf
            Else
                readDxf_new.co = readDxf_new.co + "noelmA" + vbCrLf
            End If

            If circDia IsNot Nothing Then
                For arr = 0 To circDia.Length - 2    '要素上部
                    readDxf_new.co = readDxf_new.co & circDia(arr).el & "-" & circDia(arr).cn & vbTab & circDia(arr).ts & ","
                Next
                readDxf_new.co = readDxf_new.co & circDia(circDia.Length - 1).el & "-" & circDia(circDia.Length - 1).cn & vbTab & circDia(circDia.Length - 1).ts
                readDxf_new.co = readDxf_new.co + vbCrLf
            Else
                readDxf_new.co = readDxf_new.co + "noelmC" + vbCrLf
            End If

            Dim ln As Single
            Dim elmlcnt As Integer

            ' Sums le over all ec elements, including those with negative gr that the tables leave
            ' out, in Single precision. A total of 0 writes noelmLen instead and leaves ll unset.
            For elmlcnt = 0 To ec - 1
                ln = ln + dxfElem(elmlcnt).le
            Next
            If Not ln = Nothing Then
                readDxf_new.ll = ln
                readDxf_new.co = readDxf_new.co & ln
                readDxf_new.co = readDxf_new.co + vbCrLf
            Else
                readDxf_new.co = readDxf_new.co + "noelmLen" + vbCrLf
            End If

        End Function

        ''' <summary>
        ''' Sorts with MyComparer keyed on elmLenght in descending order, then groups. Each kind has
        ''' its own table and compares only with that table's last entry, so kinds interleaved in
        ''' the list don't split one another's runs. A size and colour pair adds to ts only when it
        ''' directly follows the same pair within its kind; otherwise a new entry with ts = 1 is
        ''' appended.
        ''' </summary>
        Private Sub elemSoat(ByVal al As ArrayList)

            Dim comp As MyComparer = New MyComparer()

            comp.Key = MyComparer.SortKey.elmLenght
            comp.Order = SortOrder.Descending

            '降順
            al.Sort(comp)

            Dim fnsh As clsArrangement

            For Each fnsh In al
                Select Case fnsh.elmKind
                    Case "L"
                        If lineLeng Is Nothing Then
                            ReDim lineLeng(0)
                            lineLeng(0).el = fnsh.elmLenght
                            lineLeng(0).cn = fnsh.elmColor
                            lineLeng(0).ts = 1
                        Else
                            If lineLeng(lineLeng.Length - 1).el = fnsh.elmLenght And lineLeng(lineLeng.Length - 1).cn = fnsh.elmColor Then
                                lineLeng(lineLeng.Length - 1).ts += 1
                            Else
                                ' ReDim Preserve to the current Length adds exactly one slot,
                                ' which the next three lines fill as the new last entry.
                                ReDim Preserve lineLeng(lineLeng.Length)
                                lineLeng(lineLeng.Length - 1).el = fnsh.elmLenght
                                lineLeng(lineLeng.Length - 1).cn = fnsh.elmColor
                                lineLeng(lineLeng.Length - 1).ts = 1
                            End If
                        End If
                    Case "A"

                        If arcRad Is Nothing Then
                            ReDim arcRad(0)
                            arcRad(0).el = fnsh.elmLenght
                            arcRad(0).cn = fnsh.elmColor
                            arcRad(0).ts = 1
                        Else
                            If arcRad(arcRad.Length - 1).el = fnsh.elmLenght And arcRad(arcRad.Length - 1).cn = fnsh.elmColor Then
                                arcRad(arcRad.Length - 1).ts += 1
                            Else
                                ReDim Preserve arcRad(arcRad.Length)
                                arcRad(arcRad.Length - 1).el = fnsh.elmLenght
                                arcRad(arcRad.Length - 1).cn = fnsh.elmColor
                                arcRad(arcRad.Length - 1).ts = 1
                            End If
                        End If
                    Case "C"
                        If circDia Is Nothing Then
                            ReDim circDia(0)
                            circDia(0).el = fnsh.elmLenght
                            circDia(0).cn = fnsh.elmColor
                            circDia(0).ts = 1
                        Else
                            If circDia(circDia.Length - 1).el = fnsh.elmLenght And circDia(circDia.Length - 1).cn = fnsh.elmColor Then
                                circDia(circDia.Length - 1).ts += 1
                            Else
                                ReDim Preserve circDia(circDia.Length)
                                circDia(circDia.Length - 1).el = fnsh.elmLenght
                                circDia(circDia.Length - 1).cn = fnsh.elmColor
                                circDia(circDia.Length - 1).ts = 1
                            End If
                        End If
                    Case "P"
                        If pointDia Is Nothing Then
                            ReDim pointDia(0)
                            pointDia(0).el = fnsh.elmLenght
                            pointDia(0).cn = fnsh.elmColor
                            pointDia(0).ts = 1
                        Else
                            If pointDia(pointDia.Length - 1).el = fnsh.elmLenght And pointDia(pointDia.Length - 1).cn = fnsh.elmColor Then
                                pointDia(pointDia.Length - 1).ts += 1
                            Else
                                ReDim Preserve pointDia(pointDia.Length)
                                pointDia(pointDia.Length - 1).el = fnsh.elmLenght
                                pointDia(pointDia.Length - 1).cn = fnsh.elmColor
                                pointDia(pointDia.Length - 1).ts = 1
                            End If
                        End If

                End Select
            Next

            comp.Key = MyComparer.SortKey.elmKind

        End Sub

        ''' <summary>
        ''' Older loader with the same entity dispatch and the same reset of dxfElem and ec as
        ''' readDxf_new. It ends with calcRaito only and builds no summary.
        ''' </summary>
        Public Sub readDxf(ByVal myfileName As String)
            dxfElem = Nothing
            ec = 0
            Dim filep As Integer
            Dim buffer As String

            Dim mctr As New clsPolyTask
            ReDim dxfElem(100)

            filep = FreeFile()
            FileOpen(filep, myfileName, OpenMode.Input)

            ' In this older reader, each entity reader reads lines straight from the open file
            ' number. The file is closed after the whole scan, or when a reader fails.
            Try
                Do Until EOF(filep)
                    buffer = LineInput(filep)
                    If buffer = "POINT" Then

                        readPoint(filep)

                    ElseIf buffer = "POLYLINE" Then

                        Call mctr.readPolyline(filep)

                    ElseIf buffer = "LINE" Then

                        ReadLine(filep)

                    ElseIf buffer = "ARC" Then

                        ReadARC(filep)

                    ElseIf buffer = "CIRCLE" Then

                        ReadCircle(filep)

                    ElseIf buffer = "TEXT" Then
                    End If

                Loop

                Debug.WriteLine("ファイルの最後まで読み終えました")
            Finally
                FileClose(filep)
            End Try

            '要素の倍率を算出
            Call calcRaito()

        End Sub

        ''' <summary>
        ''' Compares two ratios: lca = rh/rw of the limAeraElm that ruberCalc returns for elements 0
        ''' to ec-1, and wch = (hi-10)/(wi-10) from picData. It leaves picData unchanged when ec is
        ''' 0 or rw is 0, and the second check also keeps rw out of the division.
        ''' </summary>
        Public Function calcRaito() As Single

            If ec = 0 Then
                Exit Function
            End If
            Dim lca As Single
            Dim wch As Single
            Dim llu As limAeraElm

            Dim clcm As New clsCommonCalc
            llu = clcm.ruberCalc(0, ec - 1)
            If llu.rw = Nothing Then
                Exit Function
            End If
            lca = llu.rh / llu.rw   '描画領域の縦横倍率

            wch = (picData.hi - 10) / (picData.wi - 10)
            ' Example: hi = 210 and wi = 410 give wch = 200/400 = 0.5. With rw = rh = 100, lca =
            ' 1, so the first case applies: re = 200/100 = 2, my = -4 and mx = (410 - 100*2)/2 =
            ' 105. If wch were at least lca, re would come from wi and rw instead, mx would be 4,
            ' and my would be the negated half of hi - rh*re.
            Select Case wch
                Case Is < lca
                    picData.re = (picData.hi - 10) / llu.rh
                    picData.my = -4
                    picData.mx = CInt((picData.wi - (llu.rw * picData.re)) / 2)
                Case Else
                    picData.re = (picData.wi - 10) / llu.rw
                    picData.mx = 4
                    picData.my = CInt(((picData.hi - (llu.rh * picData.re)) / 2) * -1) 'height / 2
            End Select

        End Function

        ''' <summary>
        ''' Copies each element into grElm at the same index, subtracting the ix and iy of
        ''' ruberCalc's result from every x and y field, so a coordinate equal to ix or iy becomes
        ''' 0. rw and rh are copied unshifted. grElm must already have at least ec slots. Kind 1
        ''' copies only sx to ey, kind 2 copies those plus rx to cy, and kinds 0 and 3 copy rx to cy
        ''' only. Any other digit leaves the grElm slot untouched.
        ''' </summary>
        Public Sub zeroModi()
            Dim ng As Int64
            Dim lmta As limAeraElm
            Dim clcr As New clsCommonCalc

            lmta = clcr.ruberCalc(0, ec - 1)

            For ng = 0 To ec - 1
                ' Only the last decimal digit of fi selects the kind, as in readDxf_new.
                Select Case dxfElem(ng).fi - Int(dxfElem(ng).fi / 10) * 10
                    Case 0
                        grElm(ng).rx = dxfElem(ng).rx - lmta.ix
                        grElm(ng).ry = dxfElem(ng).ry - lmta.iy
                        grElm(ng).rw = dxfElem(ng).rw
                        grElm(ng).rh = dxfElem(ng).rh
                        ' 中心座標決定 -----------------------------
                        grElm(ng).cx = dxfElem(ng).cx - lmta.ix
                        grElm(ng).cy = dxfElem(ng).cy - lmta.iy
                    Case 1
                        grElm(ng).sx = dxfElem(ng).sx - lmta.ix
                        grElm(ng).sy = dxfElem(ng).sy - lmta.iy
                        grElm(ng).ex = dxfElem(ng).ex - lmta.ix
                        grElm(ng).ey = dxfElem(ng).ey - lmta.iy

                    Case 2
                        grElm(ng).sx = dxfElem(ng).sx - lmta.ix
                        grElm(ng).sy = dxfElem(ng).sy - lmta.iy
                        grElm(ng).ex = dxfElem(ng).ex - lmta.ix
                        grElm(ng).ey = dxfElem(ng).ey - lmta.iy


                        grElm(ng).rx = dxfElem(ng).rx - lmta.ix
                        grElm(ng).ry = dxfElem(ng).ry - lmta.iy
                        grElm(ng).rw = dxfElem(ng).rw
                        grElm(ng).rh = dxfElem(ng).rh

                        grElm(ng).cx = dxfElem(ng).cx - lmta.ix
                        grElm(ng).cy = dxfElem(ng).cy - lmta.iy

                    Case 3
                        grElm(ng).rx = dxfElem(ng).rx - lmta.ix
                        grElm(ng).ry = dxfElem(ng).ry - lmta.iy
                        grElm(ng).rw = dxfElem(ng).rw
                        grElm(ng).rh = dxfElem(ng).rh

                        grElm(ng).cx = dxfElem(ng).cx - lmta.ix
                        grElm(ng).cy = dxfElem(ng).cy - lmta.iy
                End Select


            Next

        End Sub

        ''' <summary>
        ''' filecol is the index of the POINT line. The function fills dxfElem(ec) from the
        ''' code/value line pairs that follow and returns the index of the line it stopped on. Codes
        ''' 8, 6, 62, 10 and 20 store their value, and any other non-zero code skips its value line.
        ''' A code line whose Val is 0, which includes any line not starting with a number, ends the
        ''' entity.
        ''' </summary>
        Public Function readPoint_new(ByVal filecol As Integer) As Integer
            Dim buf As String
            Dim rectPt As rectPoint
            Dim clcm As New clsCommonCalc
            Dim ec2 As Integer

            ec2 = filecol + 1

            Do
                buf = dxfLines(ec2)
                ' fi = 0 gives kind digit 0, which readDxf_new and zeroModi treat as a point.
                dxfElem(ec).fl = 0
                dxfElem(ec).fi = 0

                '********************************************
                ' レイヤー名をバッファから取得
                If Val(buf) = 8 Then
                    ec2 = ec2 + 1
                    buf = dxfLines(ec2)
                    dxfElem(ec).la = buf
                    '********************************************
                    ' プロファイル名をバッファから取得
                ElseIf Val(buf) = 6 Then
                    ec2 = ec2 + 1
                    buf = dxfLines(ec2)
                    dxfElem(ec).va = buf
                    '********************************************
                    ' 色コード
                ElseIf Val(buf) = 62 Then
                    ec2 = ec2 + 1
                    buf = dxfLines(ec2)
                    dxfElem(ec).co = CShort(Val(buf))
                    '********************************************
                    ' X座標をバッファから取得
                ElseIf Val(buf) = 10 Then
                    ec2 = ec2 + 1
                    buf = dxfLines(ec2)
                    dxfElem(ec).sx = Val(buf)
                    '********************************************
                    ' Y座標をバッファから取得
                ElseIf Val(buf) = 20 Then
                    ec2 = ec2 + 1
                    buf = dxfLines(ec2)
                    dxfElem(ec).sy = Val(buf)
                ElseIf Val(buf) = 0 Then
                    Exit Do
                    '*****************************************
                Else
                    ec2 = ec2 + 1
                    buf = dxfLines(ec2)
                End If
                '' データ終端は省略されていてファイルの終わりになる
                ec2 = ec2 + 1

            Loop Until ec2 >= dxfLines.Length - 1


            dxfElem(ec).ex = dxfElem(ec).sx
            dxfElem(ec).ey = dxfElem(ec).sy

            ' The position read from codes 10 and 20 becomes the centre, and the point is given ra
            ' = 1. A centre of (5, 3) yields sx, sy = 4, 2, ex, ey = 6, 4 and rw = rh = 2.
            dxfElem(ec).cx = dxfElem(ec).sx
            dxfElem(ec).cy = dxfElem(ec).sy

            dxfElem(ec).ra = 1
            dxfElem(ec).sx = dxfElem(ec).cx - dxfElem(ec).ra
            dxfElem(ec).sy = dxfElem(ec).cy - dxfElem(ec).ra
            dxfElem(ec).ex = dxfElem(ec).cx + dxfElem(ec).ra
            dxfElem(ec).ey = dxfElem(ec).cy + dxfElem(ec).ra

            dxfElem(ec).le = dxfElem(ec).ra * 2 * pi
            ' rectangSearchC receives the centre and ra. Its bx and ty are also reused as rx and
            ' ry.
            rectPt = clcm.rectangSearchC(dxfElem(ec).cx, dxfElem(ec).cy, dxfElem(ec).ra)
            dxfElem(ec).bx = rectPt.bx
            dxfElem(ec).by = rectPt.by
            dxfElem(ec).tx = rectPt.tx
            dxfElem(ec).ty = rectPt.ty

            dxfElem(ec).rx = rectPt.bx
            dxfElem(ec).ry = rectPt.ty

            dxfElem(ec).rw = dxfElem(ec).ra * 2
            dxfElem(ec).rh = dxfElem(ec).ra * 2
            ec += 1
            ' Grows when ec reaches a multiple of 100. At ec = 100 the array goes from 101 to 201
            ' slots, so slot ec exists before this reader writes to it again.
            If (ec Mod 100) = 0 Then ReDim Preserve dxfElem(ec + 100)

            readPoint_new = ec2

        End Function

    End Class

End Module
