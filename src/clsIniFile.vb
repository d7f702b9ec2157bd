Option Explicit On

''' <summary>
''' Static helpers over the Win32 private profile API. The file path comes from gAppPath and
''' gAppName, so both must be set before any read or write.
''' </summary>
Public Class clsIniFile
    'デバイス設定　セクション-キー定数
    Public Const C_SEC_BASE_SETTING = "SETTING"             'セクション(基本設定)
    ''' <summary>
    ''' PORT_NO, SPEED and the other key names also appear under QR_COMM. Keys are unique only
    ''' within a section, so always pair a key with its own section constant.
    ''' </summary>
    Public Const C_KEY_BASE_SETTING_PORT_MAX = "PORT_MAX"   'キー(使用可能COMポート数)

    '通信設定　セクション-キー定数
    Public Const C_SEC_COMM = "COMM"                'セクション(通信)
    Public Const C_KEY_COMM_PORT_NO = "PORT_NO"     'キー(ポート番号)
    Public Const C_KEY_COMM_SPEED = "SPEED"         'キー(通信速度)
    Public Const C_KEY_COMM_PARITY = "PARITY"       'キー(パリティ)
    Public Const C_KEY_COMM_DATA_BIT = "DATA_BIT"   'キー(データビット)
    Public Const C_KEY_COMM_STOP_BIT = "STOP_BIT"   'キー(ストップビット)
    Public Const C_KEY_COMM_TERMINATOR = "TERMINATOR"  'キー(終端文字)
    Public Const C_KEY_COMM_TIMEOUT = "RESPONSE_TIMEOUT" 'キー(レスポンスタイムアウト時間)

    'デフォルト値
    Public Const C_DEF_COMM_PORT_NO = 1         'ポート番号
    Public Const C_DEF_COMM_SPEED = "9600"     '通信速度
    Public Const C_DEF_COMM_PARITY = "E"       'パリティ
    Public Const C_DEF_COMM_DATA_BIT = "8"     'データビット
    Public Const C_DEF_COMM_STOP_BIT = "1"     'ストップビット
    Public Const C_DEF_COMM_TERMINATOR = "CR+LF"    '終端文字
    Public Const C_DEF_COMM_TIMEOUT = 500L             'レスポンスタイムアウト時間

    'QR通信設定　セクション-キー定数
    Public Const C_SEC_QRCOMM = "QR_COMM"                    'セクション(QR通信)
    Public Const C_KEY_QRCOMM_PORT_NO = "PORT_NO"            'キー(ポート番号)
    Public Const C_KEY_QRCOMM_SPEED = "SPEED"                'キー(通信速度)
    Public Const C_KEY_QRCOMM_PARITY = "PARITY"              'キー(パリティ)
    Public Const C_KEY_QRCOMM_DATA_BIT = "DATA_BIT"          'キー(データビット)
    Public Const C_KEY_QRCOMM_STOP_BIT = "STOP_BIT"          'キー(ストップビット)
    Public Const C_KEY_QRCOMM_TERMINATOR = "TERMINATOR"      'キー(終端文字)
    Public Const C_KEY_QRCOMM_TIMEOUT = "RESPONSE_TIMEOUT"   'キー(レスポンスタイムアウト時間)
    Public Const C_KEY_QRCOMM_CONTINUOUS = "CONTINUOUS_READING"  'キー(連続読み取りする or しない)
    Public Const C_KEY_QRCOMM_BUZZER = "BUZZER"                  'キー(計測完了ブザー設定)
    Public Const C_KEY_QRCOMM_EXTEND = "EXTEND"                  '拡張用キー(連結)

    'デフォルト値
    Public Const C_DEF_QRCOMM_PORT_NO = 2            'ポート番号
    Public Const C_DEF_QRCOMM_SPEED = "38400"        '通信速度
    Public Const C_DEF_QRCOMM_PARITY = "N"           'パリティ
    Public Const C_DEF_QRCOMM_DATA_BIT = "8"         'データビット
    Public Const C_DEF_QRCOMM_STOP_BIT = "1"         'ストップビット
    Public Const C_DEF_QRCOMM_TERMINATOR = "CR"      '終端文字
    Public Const C_DEF_QRCOMM_TIMEOUT = 500L             'レスポンスタイムアウト時間
    Public Const C_DEF_QRCOMM_CONTINUOUS = True   '読み取り設定
    Public Const C_DEF_QRCOMM_BUZZER = True       'ブザー設定
    ''' <summary>
    ''' If this Nothing is passed to WriteString, the API removes the key instead of storing an
    ''' empty value.
    ''' </summary>
    Public Const C_DEF_QRCOMM_EXTEND As String = Nothing  '拡張キー用初期化

    '各種フォルダパス設定　セクションーキー定数
    Public Const C_SEC_MASTERDATA = "MASTER_DATA"       'セクション(マスターデータ)
    Public Const C_SEC_USERDATA = "USER_DATA"           'セクション(ユーザーデータ)
    Public Const C_SEC_USERMASTER = "USER_MASTER"       '昨日調整用
    Public Const C_KEY_IMPORT_FOLDER = "IMPORT_FOLDER_PATH"  'キー(インポートするCSVファイルのフォルダパス)

    Public Const C_KEY_EXPORT_FOLDER = "EXPORT_FOLDER_PATH"  '使用していません

    'テキストエクスポート　セクション-キー定数　※画面は「CSVエクスポート」
    Public Const C_SEC_TEXT = "TEXT_DATA"               'セクション
    Public Const C_KEY_TEXT_FOLDER = "FOLDER_PATH"      'キー(エクスポート先のフォルダパス)

    'CCM調合タブ　セクション-キー定数
    Public Const C_SEC_MIXING = "MIXING_TABLE"                        'セクション(MIXING)
    Public Const C_KEY_MIXING_LASTDIGITS = "DISP_LASTDIGITS_ONLY"     'キー(割合表示設定)
    Public Const C_KEY_MIXING_MAX = "MAX_MIXING_COUNT"                'キー(最大ミキシング数)

    'デフォルト値
    Public Const C_DEF_MIXING_LASTDIGITS = False                  '割合表示設定
    Public Const C_DEF_MIXING_MAX = 15                            '最大ミキシング数

    'ユーザー設定　セクション-キー定数
    Public Const C_SEC_SETTING = "USER_SETTINGS"    'セクション(ユーザー設定)
    Public Const C_KEY_SETTING_KEYBOARD = "KEYBOARD" 'キー(スクリーンキーボード設定)

    'デフォルト値
    Public Const C_DEF_SETTING_KEYBOARD = 0

    '自社データ　セクション-キー定数
    Public Const C_SEC_MYDATA = "MYDATA"            'セクション
    Public Const C_KEY_MYDATA_CODE = "CODE"         'キー(自社データの予約色番)

    '予約色番　デフォルト値
    Public Const C_DEF_MYDATA_CODE = "MY"

    '注入データ　セクション-キー定数
    Public Const C_SEC_CUPDATA = "CUPDATA"                        'セクション(カップデータ)
    Public Const C_KEY_CUPDATA_WARNINGRATE = "WARNINGRATE"        'キー(オーバーしたときの警告レート)
    Public Const C_KEY_CUPDATA_DEFAULTCUP = "DEFAULTCUP"          'キー(デフォルトカップ数)

    'デフォルト値
    Public Const C_DEF_CUPDATA_WARNINGRATE = 0.95                 '警告レート
    Public Const C_DEF_CUPDATA_DEFAULTCUP = 0                     'デフォルトカップ数


    '色見本　セクションーキー定数
    Public Const C_SEC_COLORSAMPLE = "COLORSAMPLE"          'セクション(色見本設定)
    Public Const C_KEY_COLORSAMPLE_GRADATIONHEIGHT = "GRADATIONHEIGHT"  'キー(グラデーション高さ)
    Public Const C_KEY_COLORSAMPLE_GRADATIONR = "GRADATIONR"            'キー(グラデーションR)
    Public Const C_KEY_COLORSAMPLE_GRADATIONG = "GRADATIONG"            'キー(グラデーションG)
    Public Const C_KEY_COLORSAMPLE_GRADATIONB = "GRADATIONB"            'キー(グラデーションB)

    'デフォルト値
    Public Const C_DEF_COLORSAMPLE_GRADATIONHEIGHT = 0.3                  'グラデーション高さ
    Public Const C_DEF_COLORSAMPLE_GRADATIONR = 255                       'グラデーションR
    Public Const C_DEF_COLORSAMPLE_GRADATIONG = 255                       'グラデーションG
    Public Const C_DEF_COLORSAMPLE_GRADATIONB = 255                       'グラデーションB

    'CCM調整セクション-キー定数
    Public Const C_SEC_CCMADJUSTMENT = "CCMADJUSTMENT"      'セクション(CCM調整セクション)
    Public Const C_KEY_CCMADJUSTMENT_RATE = "RATE"          'キー(調整量)
    Public Const C_KEY_CCMADJUSTMENT_ADJUSTMENT1 = "ADJUSTMENT1"  'キー(調整量1)
    Public Const C_KEY_CCMADJUSTMENT_ADJUSTMENT2 = "ADJUSTMENT2"  'キー(調整量2)

    'デフォルト値
    Public Const C_DEF_CCMADJUSTMENT_RATE = 1.0   '調整量
    Public Const C_DEF_CCMADJUSTMENT_ADJUSTMENT1 = 25.0   '調整量1
    Public Const C_DEF_CCMADJUSTMENT_ADJUSTMENT2 = 50.0   '調整量2

    '――――――――――――――――――――――――――――――――――――――――
    '　Win32API
    '――――――――――――――――――――――――――――――――――――――――

    'INIファイル情報取得処理(文字型)
    Private Declare Function GetPrivateProfileString Lib "KERNEL32.DLL" _
       Alias "GetPrivateProfileStringA" _
       (ByVal lpAppName As String, _
       ByVal lpKeyName As String, _
       ByVal lpDefault As String, _
       ByVal lpReturnedString As String, _
       ByVal nSize As Integer, _
       ByVal lpFileName As String) As Integer

    'INIファイル情報書き込み用(文字型)
    ' lpString is passed as LPStr because Mono's marshaling of a Declare's String fails on Nothing,
    ' which must reach the API as NULL to remove the key.
    Private Declare Function WritePrivateProfileString Lib "KERNEL32.DLL" _
       Alias "WritePrivateProfileStringA" _
       (ByVal lpAppName As String, _
       ByVal lpKeyName As String, _
       <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpString As String, _
       ByVal lpFileName As String) As Integer

    '――――――――――――――――――――――――――――――――――――――――
    '　定数
    '――――――――――――――――――――――――――――――――――――――――

    Private Const C_BUF_SIZE As Long = 255


    '――――――――――――――――――――――――――――――――――――――――
    '　変数
    '――――――――――――――――――――――――――――――――――――――――


    Private Shared ReadOnly _LCID As Integer = New System.Globalization.CultureInfo("ja-JP", True).LCID

    '――――――――――――――――――――――――――――――――――――――――
    '　プロパティ
    '――――――――――――――――――――――――――――――――――――――――
    ''' <summary>
    ''' INIファイル名称を返す(READ ONLY)
    ''' </summary>
    ''' <returns>INIファイル名称</returns>
    ''' <remarks>アプリケーション名と同じINIファイル名称を返す</remarks>
    ''' <history>
    '''		1999-11-29  作成
    ''' </history>
    Private Shared Function GetIniName() As String

        ' Every ".exe" in the name is removed, and the match is case-sensitive. Example: gAppPath
        ' "C:\App" and gAppName "Color.exe" give "C:\App\Color.INI", but "Color.EXE" gives
        ' "C:\App\Color.EXE.INI".
        Dim strIniName As String

        'INIファイル名称決定
        strIniName = gAppPath & "\" & gAppName.Replace(".exe", "") & ".INI"

        Return strIniName

    End Function

    ''' <summary>
    ''' INIファイルから、文字列を読み込みます。
    ''' </summary>
    ''' <param name="strSection">セクション</param>
    ''' <param name="strKey">キー</param>
    ''' <param name="strDefault">初期値</param>
    ''' <returns>読み込んだ文字列</returns>
    ''' <history>
    '''		1999-11-29  作成
    ''' </history>
    Public Shared Function ReadString(ByVal strSection As String, ByVal strKey As String, ByVal strDefault As String) As String

        ' The API copies at most 254 characters plus a terminating NUL into this 255-character
        ' buffer. Longer values come back cut to 254 characters.
        Dim strBuffer As New String(Chr(0), C_BUF_SIZE)
        ' The API reads the default only up to its first NUL, so the appended NULs do not change
        ' the default text.
        Dim strDefaultWork As String
        Dim lngBuffer As Integer
        Dim lngRetCd As Integer
        Dim strIniFile As String

        'INIファイル名称取得
        strIniFile = GetIniName()

        '初期値を作業変数に格納
        strDefaultWork = strDefault & New String(Chr(0), 16)

        'SectionよりList名のリストを取得
        lngBuffer = C_BUF_SIZE
        ' The ANSI entry point converts through the system code page, so characters outside that
        ' code page do not survive a write and read.
        lngRetCd = GetPrivateProfileString( _
                    strSection, _
                    strKey, _
                    strDefaultWork, _
                    strBuffer, _
                    lngBuffer, _
                    strIniFile)

        '実行結果により処理を分岐する
        If lngRetCd > 0 AndAlso Len(strBuffer) > 0 Then
            ' The API returns the number of characters copied. A key that is present with an empty
            ' value also returns 0 and falls through to strDefault. Otherwise the text ends at the
            ' first NUL.
            ReadString = Left$(strBuffer, InStr(strBuffer, Chr(0)) - 1)
        Else
            ReadString = strDefault
        End If

    End Function
    ''' <summary>
    ''' INIファイルから、Integer型の値を読み込みます。
    ''' </summary>
    ''' <param name="strSection">セクション</param>
    ''' <param name="strKey">キー</param>
    ''' <param name="strDefault">初期値</param>
    ''' <returns>読み込んだ値</returns>
    ''' <history>
    '''		2010-7-23  作成
    ''' </history>
    Public Shared Function ReadInteger(ByVal strSection As String, ByVal strKey As String, ByVal strDefault As String) As Integer
        ' A non-numeric value falls back to strDefault when that is numeric, and to 0 otherwise. A
        ' numeric value outside the Integer range makes CInt throw OverflowException.
        Dim ret As String
        ret = ReadString(strSection, strKey, strDefault)

        If IsNumeric(ret) Then
            ' CInt rounds halves to even: "2.5" gives 2 and "3.5" gives 4.
            Return CInt(ret)
        Else
            ' IIf evaluates both branches, but neither branch has side effects here.
            Return CInt(IIf(IsNumeric(strDefault), strDefault, 0))
        End If
    End Function
    ''' <summary>
    ''' INIファイルから、Long型の値を読み込みます。
    ''' </summary>
    ''' <param name="strSection">セクション</param>
    ''' <param name="strKey">キー</param>
    ''' <param name="strDefault">初期値</param>
    ''' <returns>読み込んだ値</returns>
    ''' <history>
    '''		2010-7-23  作成
    ''' </history>
    Public Shared Function ReadLong(ByVal strSection As String, ByVal strKey As String, ByVal strDefault As String) As Long
        ' Same fallback rule as ReadInteger, with the Long range.
        Dim ret As String
        ret = ReadString(strSection, strKey, strDefault)

        If IsNumeric(ret) Then
            ' CLng also rounds halves to even, so "2.5" gives 2.
            Return CLng(ret)
        Else
            Return CLng(IIf(IsNumeric(strDefault), strDefault, 0))
        End If
    End Function

    ''' <summary>
    ''' INIファイルから、Single型の値を読み込みます。
    ''' </summary>
    ''' <param name="strSection">セクション</param>
    ''' <param name="strKey">キー</param>
    ''' <param name="strDefault">初期値</param>
    ''' <returns>読み込んだ値</returns>
    ''' <history>
    '''		2010-7-23  作成
    ''' </history>
    Public Shared Function ReadSingle(ByVal strSection As String, ByVal strKey As String, ByVal strDefault As String) As Single
        ' Same fallback rule as ReadInteger, with 0.0 as the last resort.
        Dim ret As String
        ret = ReadString(strSection, strKey, strDefault)

        If IsNumeric(ret) Then
            Return CSng(ret)
        Else
            Return CSng(IIf(IsNumeric(strDefault), strDefault, 0.0))
        End If
    End Function

    ''' <summary>
    ''' INIファイルから、Double型の値を読み込みます。
    ''' </summary>
    ''' <param name="strSection">セクション</param>
    ''' <param name="strKey">キー</param>
    ''' <param name="strDefault">初期値</param>
    ''' <returns>読み込んだ値</returns>
    ''' <history>
    '''		2010-7-23  作成
    ''' </history>
    Public Shared Function ReadDouble(ByVal strSection As String, ByVal strKey As String, ByVal strDefault As String) As Double
        ' Same fallback rule as ReadInteger, with 0.0 as the last resort.
        Dim ret As String
        ret = ReadString(strSection, strKey, strDefault)

        If IsNumeric(ret) Then
            Return CDbl(ret)
        Else
            Return CDbl(IIf(IsNumeric(strDefault), strDefault, 0.0))
        End If
    End Function

    ''' <summary>
    ''' INIファイルから、Boolean型の値を読み込みます。
    ''' </summary>
    ''' <param name="strSection">セクション</param>
    ''' <param name="strKey">キー</param>
    ''' <param name="strDefault">初期値</param>
    ''' <returns>読み込んだ値</returns>
    ''' <history>
    '''		2010-7-23  作成
    ''' </history>
    Public Shared Function ReadBoolean(ByVal strSection As String, ByVal strKey As String, ByVal strDefault As String) As Boolean
        Dim ret As String
        ' Upper-casing makes the match case-insensitive, so "yes", "Yes" and "YES" all count.
        ret = StrConv(ReadString(strSection, strKey, strDefault), VbStrConv.Uppercase, _LCID)

        ' Only TRUE, YES and ON count as true. "1", any other text, and a missing key whose
        ' default is not one of these words all give False.
        If ret = "TRUE" OrElse ret = "YES" OrElse ret = "ON" Then Return True
        Return False
    End Function

    ''' <summary>
    ''' INIファイルに文字列を書き込みます。
    ''' </summary>
    ''' <param name="Section">セクション</param>
    ''' <param name="Key">キー</param>
    ''' <param name="Value">書き込み文字列</param>
    ''' <history>
    '''		1999-11-29  作成
    ''' </history>
    Public Shared Sub WriteString(ByVal Section As String, ByVal Key As String, ByVal Value As String)


        Dim sIniName As String

        'INIファイルパス生成
        sIniName = GetIniName()

        ' The API creates the file and the section when they are absent. Passing Nothing as Value
        ' deletes the key.
        '処理
        WritePrivateProfileString(Section, Key, Value, sIniName)

    End Sub

    ''' <summary>
    ''' INIファイルにBoolean型(Yes/No)の値を書き込みます。
    ''' </summary>
    ''' <param name="Section">セクション</param>
    ''' <param name="Key">キー</param>
    ''' <param name="Value">書き込みBoolean型(Yes/No)</param>
    ''' <history>
    '''		1999-11-29  作成
    ''' </history>
    Public Shared Sub WriteYesNo(ByVal Section As String, ByVal Key As String, ByVal Value As Boolean)

        ' Writes "Yes" or "No", which ReadBoolean reads back as True or False.
        Dim sValue As String

        If VarType(Value) = vbBoolean Then
            sValue = CStr(IIf(Value, "Yes", "No"))
        Else
            sValue = ""
        End If

        '処理
        WriteString(Section, Key, sValue)

    End Sub

    ''' <summary>
    ''' INIファイルにBoolean型(True/False)の値を書き込みます。
    ''' </summary>
    ''' <param name="Section">セクション</param>
    ''' <param name="Key">キー</param>
    ''' <param name="Value">書き込みBoolean型(True/False)</param>
    ''' <history>
    '''		1999-11-29  作成
    ''' </history>
    Public Shared Sub WriteTrueFalse(ByVal Section As String, ByVal Key As String, ByVal Value As Boolean)

        ' CStr of a Boolean gives "True" or "False", which ReadBoolean accepts.
        If VarType(Value) = vbBoolean Then
            Value = CBool(IIf(Value, "True", "False"))
        Else
            Value = CBool("")
        End If

        '処理
        WriteString(Section, Key, CStr(Value))

    End Sub

    ''' <summary>
    ''' INIファイルにBoolean型(On/Off)の値を書き込みます。
    ''' </summary>
    ''' <param name="Section">セクション</param>
    ''' <param name="Key">キー</param>
    ''' <param name="Value">書き込みBoolean型(On/Off)</param>
    ''' <history>
    '''		1999-11-29  作成
    ''' </history>
    Public Shared Sub WriteOnOff(ByVal Section As String, ByVal Key As String, ByVal Value As Boolean)

        ' Writes "On" or "Off", which ReadBoolean reads back as True or False.
        Dim sValue As String

        If VarType(Value) = vbBoolean Then
            sValue = CStr(IIf(Value, "On", "Off"))
        Else
            sValue = ""
        End If

        '処理
        WriteString(Section, Key, sValue)

    End Sub


End Class
