' Holds the program's shared state as module-level globals: name constants, arrays of file records
' and drawing elements, a display ratio and a cursor range, plus the structures those arrays are
' built from. drawData describes one drawing element: its start, middle and end points, a bounding
' rectangle, circle and arc geometry, and dimension values. Its setdrawData method writes one of
' those fields, chosen by name as a string. The other structures hold integer coordinates with a
' Pen (indicElm), picture size, a limit area, rectangles, points and the results of two- and
' three-point calculations. GetAppPath returns the folder that holds the running assembly.
Imports WindowsApplication1.clsRegistly
Imports System.IO
Imports System.Math
Imports System.Text.Encoding
Imports System.Drawing.Bitmap
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.Control
Imports System.Data.DataTable
Imports System.Drawing.Drawing2D


Module Module1

#Region "WinApi"

#End Region
#Region "定数"
    Public Const regName As String = "DXF_edit"
    Public Const nicName As String = "DXF EDIT"
    Public Const regNo As String = "MA46f378dc"
    Public Const numLimiter As Int16 = 30
#End Region
#Region "データファイル関連"
    ''' <summary>
    ''' These arrays are declared without a size. They stay Nothing until code elsewhere ReDims
    ''' them, so reading one before that fails.
    ''' </summary>
    Public fileExpress() As fileElms
    Public fileCnt As Integer
    Public folderIndex As String
    Public dxfElem() As drawData
    Public dxfLines() As String
    ''' <summary>
    ''' In VB an array bound is the upper index, so regrElm and grElm each hold 100001 elements,
    ''' indexes 0 through 100000. Both are allocated in full when the module is first used, however
    ''' many elements are filled.
    ''' </summary>
    Public regrElm(100000) As indicElm
    Public grElm(100000) As drawData
    Public ec As Integer
    ''' <summary>
    ''' ratio starts at 1 and cursorHani at 10. Both are plain public fields, so any code can change
    ''' them.
    ''' </summary>
    Public ratio As Single = 1
    Public cursorHani As Int16 = 10

#End Region
#Region "各種サブルーチン"
    ''' <summary>
    ''' Takes the full path of the running assembly's file and strips the file name, so
    ''' X:\dir\tool.exe gives X:\dir.
    ''' </summary>
    Public Function GetAppPath() As String
        Return Path.GetDirectoryName( _
           System.Reflection.Assembly.GetExecutingAssembly().Location)
    End Function
#End Region
#Region "各種構造体"
    Public picData As pictureInfo
    Public limAera As limAeraElm
#End Region

#Region "構造体"
' /// ファイル表示ウインドウ用構造体
Public Structure fileInfo
    Dim fp As String          'ファイルパス
    Dim fn As String          'ファイル名
    Dim fs As DateTime  '最終保存日時
    Dim xs As Single          '縦寸法
    Dim ys As Single        '横寸法

End Structure
''' <summary>
''' Element type of the fileExpress array.
''' </summary>
Public Structure fileElms
    Dim fp As String
    Dim fn As String
    Dim ct As DateTime
    Dim wt As DateTime
    Dim xs As Single
    Dim ys As Single
    Dim rs As Long
    Dim al As Single
    Dim le As String
    Dim ae As String
    Dim ca As String
    Dim fg As Boolean
End Structure
''' <summary>
''' Element type of dxfElem and grElm, holding one record per drawing element as the field comments
''' describe.
''' </summary>
Public Structure drawData
    Dim ID As Integer       'インデックス
    Dim gr As Integer       '集計用
    Dim fl As Integer       'フラグ
    Dim sc As Boolean      '選択中？
    Dim se As Boolean       '上を通っているとき
    Dim fi As Integer       'ファイル番号
    Dim la As String          'レイヤログル名
    Dim va As String         '線種
    Dim co As Int16         '色
    Dim sx As Double          '始点x
    Dim sy As Double        '始点y
    Dim mx As Double        '中間点x
    Dim my As Double        '中間点y
    Dim ex As Double          '終点x
    Dim ey As Double         '終点y
    Dim bx As Double         '格納矩形の始点x
    Dim by As Double         '格納矩形の始点y
    Dim tx As Double          '格納矩形の終点ｘ
    Dim ty As Double        '格納矩形の終点ｙ
    Dim rx As Double        '矩形の始点座標ｘ
    Dim ry As Double         '矩形の始点座標ｙ
    Dim rw As Double          '矩形の幅
    Dim rh As Double          '矩形の高さ
    Dim cx As Double          '円中心座標ｘ
    Dim cy As Double          '円中心座標ｙ
    Dim sa As Double        '開始角度
    Dim ea As Double       '終了角度
    Dim ra As Double        '半径
    Dim le As Double          'ダイメンションの辺寸法
    Dim an As Double        'ダイメンジョンの角度
    Dim bu As Double        'ブルゲ
    Dim ci As Double        '円弧中の円の半径

    '-------------
    Public Function setdrawData(ByVal strucNane As String, ByVal limData As VariantType) As VariantType
        setdrawData = CType(-1, VariantType)
        Select Case strucNane
            Case Is = "ID"
                ID = CInt(limData)
            Case Is = "gr"
                gr = CInt(limData)
            Case Is = "fl"
                fl = CInt(limData)
            Case Is = "fi"
                fi = CInt(limData)
            Case Is = "la"
                ' Layer and line-type text is fixed at 20 characters. Longer input is refused with
                ' a message box and the field keeps its old value. Shorter input is padded by LSet
                ' with trailing spaces, so a 3-character value becomes itself plus 17 spaces.
                If Len(CStr(limData)) > 20 Then
                    MsgBox("レイヤ指定の文字数が規定を超えています", vbOKOnly, "固定長エラー DXF EDIT")
                    Return vbEmpty
                Else
                    la = LSet(CInt(limData), 20)
                End If
            Case Is = "va"
                If Len(CStr(limData)) > 20 Then
                    MsgBox("線種指定の文字数が規定を超えています", vbOKOnly, "固定長エラー DXF EDIT")
                    Return vbEmpty
                Else
                    va = LSet(CInt(limData), 20)
                End If
            Case Is = "co"
                co = CInt(limData)
            Case Is = "sx"
                sx = CInt(limData)
            Case Is = "sy"
                sy = CInt(limData)
            Case Is = "mx"
                mx = CInt(limData)
            Case Is = "my"
                my = CInt(limData)
            Case Is = "ex"
                ex = CInt(limData)
            Case Is = "ey"
                ey = CInt(limData)
            Case Is = "co"
                co = CInt(limData)
            Case Is = "sx"
                sx = CInt(limData)
            Case Is = "sy"
                sy = CInt(limData)
            Case Is = "mx"
                mx = CInt(limData)
            Case Is = "sa"
                sa = CInt(limData)
            Case Is = "ea"
                ea = CInt(limData)
            Case Is = "ra"
                ra = CInt(limData)
            Case Is = "sy"
                sy = CInt(limData)
            Case Is = "le"
                le = CInt(limData)
            Case Is = "an"
                an = CInt(limData)
            Case Is = "bu"
                bu = CInt(limData)
            Case Is = "ci"
                ci = CInt(limData)
        End Select
    End Function
    '----------
End Structure

Public Structure limAeraElm
    Dim ix As Single
    Dim iy As Single
    Dim ax As Single
    Dim ay As Single
    Dim rw As Single
    Dim rh As Single
End Structure

Public Structure pictureInfo
    Dim hi As Integer
    Dim wi As Integer
    Dim my As Integer
    Dim mx As Integer
    Dim re As Double

End Structure
Public Structure readData
    Dim co As String
    Dim ll As Single
End Structure
''' <summary>
''' Element type of regrElm: a Pen plus Integer coordinates, where drawData uses Double ones.
''' </summary>
Public Structure indicElm
    Dim p As Pen
    Dim sx As Integer
    Dim sy As Integer
    Dim ex As Integer
    Dim ey As Integer
    Dim cx As Integer
    Dim cy As Integer
    Dim rx As Integer
    Dim ry As Integer
    Dim rw As Integer
    Dim rh As Integer
    Dim ra As Integer
    Dim sa As Integer
    Dim sw As Integer
End Structure
Public Structure rectPoint
    Dim bx As Double
    Dim by As Double
    Dim tx As Double
    Dim ty As Double
End Structure

Public Structure twoPntData
    Dim nx As Double
    Dim ny As Double
    Dim sa As Double
    Dim ea As Double
End Structure
Public Structure threePntData
    Dim er As Boolean
    Dim cx As Double
    Dim cy As Double
    Dim sa As Double
    Dim ea As Double
    Dim va As Double
    Dim ra As Double
    Dim mx As Double
    Dim my As Double
    Dim ci As Double
    Dim le As Double
    Dim an As Double
    Dim ve As Integer
    Dim bu As Double
End Structure

Public Structure pointData
    Dim X As Double
    Dim Y As Double
End Structure
#End Region
End Module


#Region "列挙型"
''' <summary>
''' Each member's value is set explicitly, so stored or compared numbers stay 0, 1 and 2.
''' </summary>
Public Enum SmtpAuthMethod As Integer
    None = 0
    Plain = 1
    Login = 2
End Enum
#End Region
