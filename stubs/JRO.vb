' Stand-in for the JRO (Jet and Replication Objects) COM interop library, which has no COM and no
' package here. Only CompactDatabase, which modCommon calls; the files are SQLite files, compacted
' with SQLite's VACUUM INTO.
Imports Mono.Data.Sqlite

Namespace JRO

    Public Class JetEngine
        ' Compacts the file named by SourceConnection into the new file named by Destconnection.
        Public Sub CompactDatabase(ByVal SourceConnection As String, ByVal Destconnection As String)
            Dim strDestination As String = ADODB.Connection.DataSourcePath(Destconnection)
            If System.IO.File.Exists(strDestination) Then Throw New System.IO.IOException("The destination database already exists.")
            Dim objSource As New ADODB.Connection With {.ConnectionString = SourceConnection}
            objSource.Open()
            Try
                Using cmd As SqliteCommand = objSource.CreateCommand("VACUUM INTO @destination")
                    cmd.Parameters.AddWithValue("@destination", strDestination)
                    cmd.ExecuteNonQuery()
                End Using
            Finally
                objSource.Close()
            End Try
        End Sub
    End Class

End Namespace
