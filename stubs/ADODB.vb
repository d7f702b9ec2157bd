' Stand-in for the ADODB COM interop library (ADO), which has no COM and no package here.
' Only the members that clsDataBase calls; the work is handed to SQLite through Mono.Data.Sqlite,
' so the database named by "Data Source=" is a SQLite file.
Imports System.Collections.Generic
Imports Mono.Data.Sqlite

Namespace ADODB

    Public Class Connection
        Public Property ConnectionString As String = ""
        Private mSqlite As SqliteConnection
        Private mTransaction As SqliteTransaction

        ' Gives the file named by "Data Source=" with its backslashes read as path separators.
        Friend Shared Function DataSourcePath(ByVal strConnect As String) As String
            For Each strPart As String In strConnect.Split(";"c)
                If strPart.Trim().StartsWith("Data Source=", StringComparison.OrdinalIgnoreCase) Then
                    Return strPart.Trim().Substring(12).Replace("\"c, "/"c)
                End If
            Next
            Throw New ArgumentException("No Data Source in the connection string.")
        End Function

        ' Fails when the file does not exist, as the Access engine does.
        Public Sub Open()
            If mSqlite IsNot Nothing Then Throw New InvalidOperationException("The connection is already open.")
            Dim objSqlite As New SqliteConnection("Data Source=" & DataSourcePath(ConnectionString) & ";FailIfMissing=True")
            objSqlite.Open()
            mSqlite = objSqlite
        End Sub

        Public Sub Close()
            If mSqlite Is Nothing Then Throw New InvalidOperationException("The connection is not open.")
            If mTransaction IsNot Nothing Then mTransaction.Dispose()
            mTransaction = Nothing
            mSqlite.Close()
            mSqlite = Nothing
        End Sub

        Public Sub BeginTrans()
            If mTransaction IsNot Nothing Then Throw New InvalidOperationException("A transaction is already open.")
            mTransaction = mSqlite.BeginTransaction()
        End Sub

        Public Sub CommitTrans()
            mTransaction.Commit()
            mTransaction = Nothing
        End Sub

        Public Sub RollbackTrans()
            mTransaction.Rollback()
            mTransaction = Nothing
        End Sub

        ' Runs the statement on this connection, inside its transaction when one is open.
        Friend Function CreateCommand(ByVal strSql As String) As SqliteCommand
            If mSqlite Is Nothing Then Throw New InvalidOperationException("The connection is not open.")
            Dim cmd As SqliteCommand = mSqlite.CreateCommand()
            cmd.CommandText = strSql
            cmd.Transaction = mTransaction
            Return cmd
        End Function

        ' RecordsAffected receives the number of rows that the statement changed.
        Public Sub Execute(ByVal CommandText As String, Optional ByRef RecordsAffected As Object = Nothing)
            Using cmd As SqliteCommand = CreateCommand(CommandText)
                RecordsAffected = cmd.ExecuteNonQuery()
            End Using
        End Sub
    End Class

    Public Class Field
        Public ReadOnly Property Value As Object

        Friend Sub New(ByVal objValue As Object)
            Value = objValue
        End Sub
    End Class

    ' Holds the rows of the query; the current row is the first one.
    Public Class Recordset
        Friend mNames As New List(Of String)
        Friend mTypes As New List(Of Type)
        Friend mRows As New List(Of Object())

        Public Sub Open(ByVal Source As String, ByVal ActiveConnection As Connection)
            Using cmd As SqliteCommand = ActiveConnection.CreateCommand(Source)
                Using reader As SqliteDataReader = cmd.ExecuteReader()
                    For i As Integer = 0 To reader.FieldCount - 1
                        mNames.Add(reader.GetName(i))
                        mTypes.Add(If(reader.GetFieldType(i), GetType(Object)))
                    Next
                    While reader.Read()
                        Dim arrValues(reader.FieldCount - 1) As Object
                        reader.GetValues(arrValues)
                        mRows.Add(arrValues)
                    End While
                End Using
            End Using
        End Sub

        Public ReadOnly Property BOF As Boolean
            Get
                Return mRows.Count = 0
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                Return mRows.Count = 0
            End Get
        End Property

        Public ReadOnly Property Fields(ByVal Index As Integer) As Field
            Get
                Return New Field(mRows(0)(Index))
            End Get
        End Property

        Public Sub Close()
            mRows.Clear()
        End Sub
    End Class

End Namespace
