' Holds the state the forms share, and small helpers. Form1 fills the path, name, version, update
' type and language globals from the command line, and the INI and log classes build their file
' paths from gAppPath and gAppName, so these must be set first. The byte helpers work in
' Shift_JIS: LenB counts bytes, MidB decodes a byte range and marks a split character with Chr(0),
' LeftB wraps MidB, and fncStringCut uses LenB and LeftB to cut or pad to a byte width.
Option Explicit On
Imports ADODB
Imports System.Linq
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Runtime.InteropServices

Module modCommon

    ''' <summary>
    ''' These are the standard Windows message and command values for a system close request, sized
    ''' for the Integer parameters of SendMessage below.
    ''' </summary>
    Private Const WM_SYSCOMMAND As Integer = &H112
    Private Const SC_CLOSE As Integer = &HF060

    ''' <summary>
    ''' Filled in argument order by Form1: path, name, version, update type, language.
    ''' </summary>
    Public gAppPath As String
    Public gAppName As String
    Public gupdateType As String
    Public gLang As String
    Public gAppVersion As Version

    Public gLangParam As String
    Public Const C_MDBPASS_STR As String = "Jet OLEDB:Database Password=YOUR_DB_PASSWORD"

    'カーライン調整用CSVファイル追記　2013/05/07
    Public Const C_CARLINE_CSV As String = "t_car_line.csv"
    Public Const TMP_DIR As String = "C:\zendanex\mdb_tmp\"

    Public Ref_e As String
    Public Fro_e As String
    Public Wat_e As String

    'シングル測色か、否か(Edit:2011/01/19)
    Public SingleFlg As Boolean


    'グローバルデータベースへの参照
    Public gLocalDB As clsDataBase
    Public gServerDB As clsDataBase

    Public gDeviceConnectMsg As String '自動測定通信設定が不適合の時に使用する
    'OS ビットレート
    Public gOSBitRate As Boolean

    ''' <summary>
    ''' FindWindow returns IntPtr.Zero when no window matches the class name or title.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="FindWindow", CharSet:=CharSet.Auto)> _
    Public Function FindWindow(ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    End Function

    <DllImport("user32.dll", EntryPoint:="SendMessage", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Public Function SendMessage(ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    End Function

    '色マスタ　条件検索用
    Public gMasterSearchCondition As New MasterSearchCondition
    '計測　条件検索用
    Public gMeasureSearchCondition As New MeasureSearchCondition

    'お気に入りから遷移・お気に入り登録時にお気に入り登録IDを保持
    Public gFavoratePage As Boolean = False
    Public gFavorateEditID As Integer = 0

    Public gCsvReadPage As Boolean = False

    'CCS　注入、残塗量、測色の値を引き継ぐ
    Public gCcsReqAmount As Double = 0 '注入
    Public gCcsProductAmount As Double = 0  '残塗量
    Public gCcsCupCapacity As Double = 0 'カップ容量
    Public gCcsZantoryoRun As Boolean = False '残塗量が0より大きい時にTrue
    Public gCcsZantoryo As Double = 0 '残塗量の値
    Public gCcsNextBtnFlag As Boolean = False '調色・調整→測色の遷移の時はTrue

    'ColorSampling　ターゲット色
    Public gTargetColorFlag As Boolean = False

    Public gSerialCode As String = ""
    Public gCompanyCode As String = ""
    Public gColorListNum As Integer

    '調合　ミキシングID
    Public mCcmDataId As Integer


    '****************************************************************
    '*
    '*  処理名　：モストレギュラー丸め処理
    '*
    '*  機能　　：指定された値を指定された桁数までモストレギュラー丸め
    '*　　　　　　を行う。
    '*
    '*  戻り値　：変換後の数値
    '*
    '*　引数　　：v_dblValue         丸め対象の値
    '*　　　　　　v_stbKetaShitei    丸め位置
    '*
    '****************************************************************
    Public Function fncRound(ByVal v_dblValue As Double, _
                             ByVal v_intKeta As Integer) As Double

        Dim dblTarget As Double    '計算用


        '指定桁で四捨五入する
        dblTarget = v_dblValue
        ' Scaling makes the digit to keep the units digit, so v_intKeta 2 turns 1.235 into 123.5.
        ' A negative v_intKeta rounds to tens or higher.
        If (v_intKeta <> 0) Then
            dblTarget = dblTarget * 10 ^ v_intKeta
        End If

        ' Half is added away from zero and Fix truncates toward zero, so halves round away from
        ' zero. For example, 2.5 becomes 3.0 and then 3, and -2.5 becomes -3.0 and then -3.
        If (dblTarget < 0) Then
            dblTarget = dblTarget - 0.5
        Else
            dblTarget = dblTarget + 0.5
        End If
        dblTarget = Fix(dblTarget)

        ' This divides by the same power as the scaling step, so 124 goes back to 1.24.
        If (v_intKeta <> 0) Then
            dblTarget = dblTarget / 10 ^ v_intKeta
        End If

        fncRound = dblTarget


    End Function

    '****************************************************************
    '*
    '*  処理名　：文字列をバイト数でカットする関数
    '*
    '*  機能　　：半角バイト数で文字列をカットする
    '*
    '*  戻り値　：String
    '*
    '*　引数　　：v_strTarget        カット対象の文字列
    '*　　　　　　v_lngLength        カット文字列長
    '*　　　　　　v_blnPadding       パッド有り無し区分
    '*　　　　　　                        True     : パディング有り
    '*　　　　　　                        False    : パディング無し
    '****************************************************************
    Public Function fncStringCut(ByRef v_strTarget As String, _
                                 ByVal v_lngLength As Long, _
                                 Optional ByVal v_blnPadding As Boolean = False) _
                                                                            As String


        '---------------------------------------
        '   変数宣言
        '---------------------------------------

        '文字列長さ
        Dim lngLen As Long

        '---------------------------------------
        '   処理開始
        '---------------------------------------

        lngLen = LenB(v_strTarget)
        ' Lengths count Shift_JIS bytes, one per half-width character and two for most full-width
        ' ones. Padding adds spaces up to v_lngLength, so "AB" with length 4 and padding gives
        ' "AB" followed by two spaces.
        If (lngLen <= v_lngLength) Then
            '文字列がカット長以下の場合
            If (v_blnPadding) Then
                'パッドを指定した場合
                fncStringCut = v_strTarget & Space(v_lngLength - lngLen)
            Else
                'パッドを指定しない場合
                fncStringCut = v_strTarget
            End If

        Else
            '文字列がカット長を超える場合
            fncStringCut = LeftB(v_strTarget, v_lngLength)
            ' A trailing Chr(0) from LeftB means the cut split a two-byte character. That
            ' character is dropped, and with padding one space restores the byte width, so a
            ' 4-byte cut of "Aあい" ends as "Aあ" plus a space.
            If (InStr(fncStringCut, Chr(0)) > 0) Then
                If (v_blnPadding) Then
                    fncStringCut = Left$(fncStringCut, InStr(fncStringCut, Chr(0)) - 1) & " "
                Else
                    fncStringCut = Left$(fncStringCut, InStr(fncStringCut, Chr(0)) - 1)
                End If
            End If
        End If

    End Function

    '****************************************************************
    '*
    '*  処理名　：文字列をバイト数でカットする関数
    '*
    '*  機能　　：半角バイト数で文字列をカットする
    '*
    '*  戻り値　：String
    '*
    '*　引数　　：stTarget   カット対象の文字列
    '*　　　　　　iByteSize  カット文字列長
    '*
    '****************************************************************
    Public Function LeftB(ByVal stTarget As String, ByVal iByteSize As Integer) As String
        ' This takes the first iByteSize bytes from byte 1, so it carries the same split-character
        ' marker as MidB.
        Return MidB(stTarget, 1, iByteSize)
    End Function

    '****************************************************************
    '*
    '*  処理名　：文字列右端をバイト数でカットする関数
    '*
    '*  機能　　：半角バイト数で文字列右端をカットする
    '*
    '*  戻り値　：String
    '*
    '*　引数　　：stTarget   カット対象の文字列
    '*　　　　　　iByteSize  カット文字列長
    '*
    '****************************************************************
    Public Function RightB(ByVal stTarget As String, ByVal iByteSize As Integer) As String
        Dim byBuff() As Byte = System.Text.Encoding.GetEncoding("Shift_JIS").GetBytes(stTarget)
        ' The start index is the byte count minus iByteSize, so an iByteSize larger than the byte
        ' count makes it negative and GetString throws ArgumentOutOfRangeException.
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetString(byBuff, byBuff.Length - iByteSize, iByteSize)
    End Function

    '****************************************************************
    '*
    '*  処理名　：文字列中のバイト数を指定し、部分的に文字列を返す
    '*
    '*  機能　　：半角バイト数を指定し、部分的に文字列を返す
    '*
    '*  戻り値　：String
    '*
    '*　引数　　：stTarget   カット対象の文字列
    '*　　　　　　iByteSize  カット文字列長
    '*
    '****************************************************************
    Public Function MidB(ByVal stTarget As String, ByVal iStart As Integer, Optional ByVal iByteSize As Integer = -1) As String
        Dim byBuff() As Byte = System.Text.Encoding.GetEncoding("Shift_JIS").GetBytes(stTarget)
        ' -1 means to the end. With 10 bytes and iStart 3, iByteSize becomes 8, covering bytes 3
        ' through 10.
        If iByteSize = -1 Then iByteSize = byBuff.Length - iStart + 1
        ' The decoder holds back a character that the cut splits, and Chr(0) takes its place, which
        ' fncStringCut looks for. Example: MidB("Aあい", 1, 4) gives "Aあ" & Chr(0).
        Dim chBuff(iByteSize) As Char
        ' iStart is 1-based, hence iStart - 1. The buffer holds iByteSize + 1 chars, which is
        ' enough because each byte yields at most one char.
        Dim intLen As Integer = System.Text.Encoding.GetEncoding("Shift_JIS").GetDecoder().GetChars(byBuff, iStart - 1, iByteSize, chBuff, 0, False)
        MidB = New String(chBuff, 0, intLen)
        ' Only a shorter decoded result gets the marker; a cut on a character boundary returns
        ' exactly the requested bytes.
        If LenB(MidB) < iByteSize Then MidB &= vbNullChar
    End Function

    '****************************************************************
    '*
    '*  処理名　：引数の文字列の長さ（バイト数）を返す
    '*
    '*  機能　　：引数の文字列の長さ（バイト数）を返す
    '*
    '*  戻り値　：String
    '*
    '*　引数　　：stTarget   カット対象の文字列
    '****************************************************************
    Public Function LenB(ByVal stTarget As String) As Integer
        ' Counts Shift_JIS bytes, so "Aあ" gives 3.
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetBytes(stTarget).Length
    End Function

    ''' <summary>
    ''' Holds colour master search filters. The module keeps one shared instance in
    ''' gMasterSearchCondition, so values stay set until some code overwrites them.
    ''' </summary>
    Public Class MasterSearchCondition

        Public mLineNo As String
        Public mLineName As String
        Public mMakerCd As String
        Public mColorCd As String
        Public mColorGroup As String
        Public mColorType As String
        Public mColorTypeCd As String
        Public mConditionFlg As Integer
        Public mColorYear As String
        Public mCarType As String
        Public mColorNameJpn As String
        Public mDataTypeFlg As Integer

        Public mSearchComment As String '検索時のコメント 2013/2/14
        Public mCreateUser As String
        Public mCreateDate As String

        'RMS-44 HBC #### 2023/05/01 ADD START
        Public mHbc As String
        'RMS-44 HBC #### 2023/05/01 ADD END
        Public mPaintPartId As String

    End Class

    ''' <summary>
    ''' Holds measurement search filters, shared through gMeasureSearchCondition.
    ''' </summary>
    Public Class MeasureSearchCondition
        Public mLineNo As String
        Public mMakerCd As String
        Public mColorCd As String
        Public mReflection As String
        Public mFront As String
        Public mWatermark As String
        Public mDelta As String
        Public mCondition As Long
        Public mLab As Double()
        Public mColorType As String
        Public mColorTypeIndex As Integer
        Public mMasterType As String
        Public mDataId As Integer

        'RMS-44 HBC #### 2023/05/01 ADD START
        Public mMeasureDataTypeFlg As Integer
        'RMS-44 HBC #### 2023/05/01 ADD END

        '--'20131008 カラーサンプル選択モード　ブランチナンバー --
        Public mBranchNumber As String
        'Map Start 20170509
        Public mSerialID As String
        'Map End

        Public Sub New()
            ' mLab gets nine elements, indexes 0 through 8, so each new instance starts with an
            ' array that can be indexed at once.
            ReDim mLab(8)
        End Sub
    End Class

#Region "DB新規作成・更新用"

    ''' <summary>
    ''' Clearing sets every cell to an empty string instead of removing rows, so the grid keeps its
    ''' row and column counts.
    ''' </summary>
    Public Sub ClearGrid(ByRef objDataGridView As DataGridView)

        With objDataGridView
            For intRowIndex As Integer = 0 To .Rows.Count - 1
                For intColIndex As Integer = 0 To .Columns.Count - 1
                    .Rows(intRowIndex).Cells(intColIndex).Value = ""
                Next
            Next
        End With

    End Sub

#End Region

#Region "カラーコードを分離"
    Public Sub DivideColorCode(ByVal strSearchColorCd As String, ByRef strColorCd As String, ByRef strRealCarCd As String)
        Dim Index As Integer

        ' InStr is 1-based while Substring is 0-based. For "ABC-12", Index is 4, Substring(0, 3)
        ' gives "ABC" and Substring(4) gives "12". Only the first hyphen splits; later ones stay
        ' in the second part.
        Index = InStr(strSearchColorCd, "-")
        If Index > 0 Then
            strColorCd = strSearchColorCd.Substring(0, Index - 1)
            strRealCarCd = strSearchColorCd.Substring(Index)
        Else
            strColorCd = strSearchColorCd
            strRealCarCd = ""
        End If

    End Sub
#End Region

#Region "マウスカーソルの変更"
    Public Sub MousePointerChange()
        ' This toggles between the wait and default cursors, so calls must come in pairs around
        ' slow work or the cursor is left in the wrong state.
        If Cursor.Current = Cursors.WaitCursor Then
            Cursor.Current = Cursors.Default
        Else
            Cursor.Current = Cursors.WaitCursor
        End If
    End Sub
#End Region
#Region "お気に入りのリセット"
    Public Sub fncResetfavorit()
        gFavoratePage = False
    End Sub
#End Region

#Region "データベースの圧縮"
    Public Sub CompactDatabase()
        Dim objJetEngine As JRO.JetEngine
        Dim strSourceCon As String
        Dim strDestiCon As String
        ' The connection is closed first so the file is free for compaction, and it is reopened at
        ' the end whether or not a step failed.
        gLocalDB.Close()
        Try
            objJetEngine = New JRO.JetEngine
            strSourceCon = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & gLocalDB.Name & ";" & C_MDBPASS_STR
            strDestiCon = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & gLocalDB.Name & ".tmp" & ";" & C_MDBPASS_STR
            ' The compacted copy goes beside the original with a .tmp suffix. The original is then
            ' deleted and the copy renamed into its place, so the path in gLocalDB.Name stays the
            ' same.
            objJetEngine.CompactDatabase(strSourceCon, strDestiCon)
            Kill(gLocalDB.Name)
            System.IO.File.Move(gLocalDB.Name & ".tmp", gLocalDB.Name)
        Catch ex As Exception

        End Try
        gLocalDB.Open()
    End Sub
#End Region

    '2013/12/09 追加 半角は1, 全角は2でカウントし、指定した桁数以下の文字列を返す
    Public Function strLength(ByVal str As String, ByVal length As Integer) As String
        Dim cnt As Integer = 0
        Dim val As String = ""

        ' A character matching the class counts one: printable ASCII from space to tilde, or
        ' half-width katakana. Everything else counts two.
        For Each c As Char In str
            '半角なら1つカウント、全角なら2つカウント
            If System.Text.RegularExpressions.Regex.IsMatch(
             c.ToString, "[ -~｡-ﾟ]") Then   '半角なら
                cnt += 1
            Else
                cnt += 2
            End If

            ' The check runs before appending, so the character that passes the limit is left out.
            ' With length 3, "AあB" counts 1, 3, 4 and returns "Aあ".
            If length < cnt Then
                '指定の文字数になった時点で抜ける
                Exit For
            End If

            val &= c.ToString
        Next

        Return val
    End Function

End Module
