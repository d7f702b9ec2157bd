''' <summary>
''' Reads up to five command-line arguments into the shared globals in modCommon on load, logging
''' each one, and picks the label's language from the fifth. When the form is shown, it writes a
''' connection string into the INI file named from the first two arguments, reports any failure in a
''' message box, and closes either way.
''' </summary>
Public Class Form1

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles Me.Load

        Dim Index As Integer = 0

        For Each arg As String In My.Application.CommandLineArgs
            Select Case Index
                Case 0
                    gAppPath = arg
                Case 1
                    gAppName = arg
                Case 2
                    gAppVersion = New System.Version(arg)
                Case 3
                    gupdateType = arg
                Case 4
                    gLang = arg
            End Select
            ' Logging comes after storing, so for the first argument the log path already uses the
            ' gAppPath just set from it.
            clsLog.Write("Update Start", "Update Start Paramator" & Index & ":" & arg)
            Index += 1
        Next

        ' With fewer than five arguments gLang stays Nothing and falls to Case Else, giving the
        ' English text.
        Select Case gLang
            Case "Jpn"
                Me.lblInfo.Text = "プログラムを更新しています"
            Case Else
                Me.lblInfo.Text = "Updateing program"
        End Select

        Me.lblInfo.Refresh()
    End Sub

    Private Sub Form1_Shown(sender As Object, e As EventArgs) Handles Me.Shown


        Dim UpdateVer As New System.Version("0.0.0.1")

        Try

            ' The INI path is built from gAppPath and gAppName, so Load needs at least two
            ' arguments; the escaped outer quotes become part of the stored value.
            clsIniFile.WriteString("DATABASE", "LOCAL", """Provider=Microsoft.ACE.OLEDB.12.0;Data Source=@\BrilaVik4.mdb;""")

        Catch ex As Exception
            MsgBox("Update Error! Update_" & UpdateVer.ToString() & ":" & ex.Message)
        Finally
            Me.Close()
        End Try

    End Sub

    Enum C_COLORTYPE
        SOLID = 1
        METALLIC = 2
        THREECOATPEARL = 3
        THREECOATCOLOR = 4
        TWOCOATSOLID = 5
        OTHER = 6
    End Enum

    Enum C_COLORTYPE_NEW
        CS1 = 10
        CS2 = 20
        CS3 = 30
        CM2P = 40
        CC3 = 50
        CP3 = 60
        CM3 = 70
        WE3 = 80
        OTHER = 90
    End Enum

    Enum C_COLORTYPE_SCREENING
        S = 1
        CM2P = 2
        CC3 = 3
        CP3M = 4
    End Enum
End Class
