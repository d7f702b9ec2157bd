''' <summary>
''' Appends one line per call to a daily Shift-JIS log under the log folder of gAppPath: the
''' prefix's first character, a timestamp, then the message.
''' </summary>
Public Class clsLog

    Public Shared Sub Write(ByVal strPrefix As String, ByVal strMessage As String)
        Dim dtNow As Date = Now
        Dim strLogPath As String
        Dim strLogMsg As String
        Dim sw As System.IO.StreamWriter

        'ログファイルパス作成
        strLogPath = gAppPath & "\log\" & "UPDATEEXE_" & dtNow.ToString("yyyyMMdd") & ".log"

        'ログメッセージ作成
        strLogMsg = strPrefix.Substring(0, 1) & dtNow.ToString(" yyyy/MM/dd HH:mm:ss ") & strMessage

        sw = New System.IO.StreamWriter(strLogPath, True, System.Text.Encoding.GetEncoding("Shift-JIS"))
        sw.WriteLine(strLogMsg)

        sw.Close()
    End Sub
End Class
