''' <summary>
''' Wraps one ADO connection for running SQL. The constructor opens it and pulls out the Data Source
''' value. The query and command methods run SQL on that connection, hand results back through ByRef
''' parameters and return a Boolean for success. Most methods log the SQL and any error through
''' clsLog instead of throwing, so callers must check the returned Boolean. mTransaction records
''' whether BeginTransaction succeeded, and Commit and Rollback act only when it is set.
''' </summary>
Public Class clsDataBase
    ''' <summary>
    ''' Public, so callers can use the connection directly. It is created with the instance, so it
    ''' exists even if the constructor's Open fails.
    ''' </summary>
    Public mConnection As New ADODB.Connection
    Private mDataSource As String = ""
    Private mTransaction As Boolean = False

    Public Sub New(strConnectString As Object)
        Try
            'ADO connection
            mConnection.ConnectionString = Replace(strConnectString, "@", modCommon.gAppPath)
            mConnection.Open()

            'get DataSource
            Dim arrConnData As String()
            ' Splits the string as read back after Open into key=value pieces on ";". The match is
            ' exact and case-sensitive, with no spaces allowed, and a later match overwrites an
            ' earlier one. If there is no match, mDataSource stays "". For example,
            ' "Provider=P;Data Source=C:\a.mdb" gives "C:\a.mdb".
            arrConnData = Split(mConnection.ConnectionString, ";")
            Dim ix As Integer
            For ix = 0 To UBound(arrConnData)
                If Left(arrConnData(ix), 12) = "Data Source=" Then
                    mDataSource = arrConnData(ix).Substring(12) ' Data Source=
                End If
            Next

        Catch ex As Exception
            ' A failed constructor still yields an object, possibly with a closed connection and
            ' an empty Name. Only these log lines show the failure.
            clsLog.Write("E", "New ERROR!!" & ex.Message)
            clsLog.Write("E", "New ERROR!!" + strConnectString)
        End Try
    End Sub

    ''' <summary>
    ''' Reopens the connection, for example after Close. Opening a connection that is already open
    ''' raises an error, which is only logged.
    ''' </summary>
    Public Sub Open()
        Try
            ''ADO connection
            mConnection.Open()

        Catch ex As Exception
            clsLog.Write("E", "Open ERROR!!" & ex.Message)
        End Try
    End Sub

    Public Sub Close()
        Try
            mConnection.Close()

        Catch ex As Exception
            clsLog.Write("E", "Close ERROR!!" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the Data Source parsed in the constructor, or "" if it was not found or parsing was
    ''' never reached.
    ''' </summary>
    Public Function Name() As String
        Name = mDataSource
    End Function

    Public Function BeginTransaction() As Boolean
        Try
            'START TRANSACTION
            mConnection.BeginTrans()
            ' The flag is set only after BeginTrans succeeds, so Commit and Rollback refuse to act
            ' after a failed start.
            mTransaction = True
            Return True

        Catch ex As Exception
            'CHECK ERROR
            mTransaction = False
            clsLog.Write("E", "BeginTransaction ERROR!!" & ex.Message)
            Return False
        End Try
    End Function

    Public Function Commit() As Boolean
        Try
            'COMMIT TRANSACTION
            If mTransaction Then
                mConnection.CommitTrans()
                ' Cleared only when CommitTrans succeeds, so a later Rollback can still end the
                ' transaction.
                mTransaction = False
                Return True
            Else
                ' With no transaction started, the connection is left alone and False is returned.
                Return False
            End If
        Catch ex As Exception
            'CHECK ERROR
            clsLog.Write("E", "Commit ERROR!!")
            Return False
        End Try
    End Function

    Public Function Rollback() As Boolean
        Try
            'ROLLBACK TRANSACTION
            If mTransaction Then
                mConnection.RollbackTrans()
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            'CHECK ERROR
            clsLog.Write("E", "Rollback ERROR!!" & ex.Message)
            Return False
        Finally
            ' Runs on every path, including a failed RollbackTrans, so afterwards Commit returns
            ' False until BeginTransaction is called again.
            mTransaction = False
        End Try
    End Function

    'DataTableに返す
    Public Function GetDataTable(strSql As String, ByRef objDataTable As DataTable) As Boolean
        Try
            'GET SELECT
            clsLog.Write("S", "GetDataTable=[" & strSql & "]")

            '************************************************
            ' ADOとOLEDBとの氷河期を埋めるには、？？？
            '************************************************
            ''DataTable にAdo.rs（ADO Recordset）を取り込む｜Fill

            Dim objAdoRS As ADODB.Recordset = New ADODB.Recordset
            objAdoRS.Open(strSql, mConnection)
            Dim oleDBDataAdapter As New OleDb.OleDbDataAdapter
            ' The Fill overload that takes an object imports the open ADO Recordset into the
            ' DataTable. Fill adds to rows already in the table. A table that is Nothing makes the
            ' call fail, and the error is caught so the method returns False.
            oleDBDataAdapter.Fill(objDataTable, objAdoRS)
            objAdoRS.Close()

            ' False here means no rows, which callers cannot tell apart from an error. Rows left
            ' in the table from an earlier call also count.
            If objDataTable.Rows.Count > 0 Then
                Return True

            Else
                Return False
            End If

        Catch ex As Exception
            'CHECK ERROR
            clsLog.Write("E", "GetDataTable ERROR!!" & ex.Message)
            Return False
        End Try
    End Function

    'DataTableに返す
    Public Function GetDataTable2(strSql As String, ByRef objDataTable As DataTable) As Boolean
        Try
            'GET SELECT
            clsLog.Write("S", "GetDataTable=[" & strSql & "]")

            '************************************************
            ' ADOとOLEDBとの氷河期を埋めるには、？？？
            '************************************************
            ''DataTable にAdo.rs（ADO Recordset）を取り込む｜Fill

            Dim objAdoRS As ADODB.Recordset = New ADODB.Recordset
            objAdoRS.Open(strSql, mConnection)
            Dim oleDBDataAdapter As New OleDb.OleDbDataAdapter
            oleDBDataAdapter.Fill(objDataTable, objAdoRS)
            objAdoRS.Close()

            Return True

        Catch ex As Exception
            'CHECK ERROR
            clsLog.Write("E", "GetDataTable ERROR!!" & ex.Message)
            Return False
        End Try
    End Function


    'INSERT,UPDATE,DELETE処理(件数出力)
    Public Function ExecuteNonQuery(strSql As String, ByRef intCnt As Integer) As Boolean
        Try
            'EXECUTE
            clsLog.Write("S", "ExecuteNonQuery=[" & strSql & "]")
            Dim objRecordsAffected As Object = Nothing
            ' ADO fills objRecordsAffected with the count of affected rows. If Execute fails,
            ' intCnt keeps its old value.
            mConnection.Execute(strSql, objRecordsAffected)
            intCnt = CInt(objRecordsAffected)
            Return True

        Catch ex As Exception
            'CHECK ERROR
            clsLog.Write("E", "ExecuteNonQuery ERROR!!" & ex.Message)
            Return False
        End Try
    End Function

    'INSERT,UPDATE,DELETE処理(件数出力なし)
    Public Function ExecuteNonQuery(strSql As String) As Boolean
        Try
            'EXECUTE
            clsLog.Write("S", "ExecuteNonQuery=[" & strSql & "]")
            ' Use this overload when no row count is needed.
            mConnection.Execute(strSql)
            Return True

        Catch ex As Exception
            'CHECK ERROR
            clsLog.Write("E", "ExecuteNonQuery ERROR!!" & ex.Message)
            Return False
        End Try
    End Function


    'ExecuteScalar取得
    Public Function ExecuteScalar(strSql As String, ByRef intVal As Integer) As Boolean
        Try
            'GET SELECT
            clsLog.Write("S", "ExecuteScalar(INT)=[" & strSql & "]")
            Dim rs As New ADODB.Recordset
            rs.Open(strSql, mConnection)

            ' BOF or EOF on a freshly opened recordset means the query returned no rows, which is
            ' reported as 0 with True.
            If rs.BOF Or rs.EOF Then
                'レコードゼロ
                intVal = 0
            ElseIf Not IsDBNull(rs.Fields(0)) AndAlso IsNumeric(rs.Fields(0).Value) Then
                '値あり
                intVal = rs.Fields(0).Value.ToString
            Else
                'NULL
                intVal = 0

            End If
            rs.Close()
            Return True

        Catch ex As Exception
            'CHECK ERROR
            clsLog.Write("E", "ExecuteScalar(INT) ERROR!!" & ex.Message)
            Return False
        End Try
    End Function

    'ExecuteScalar取得
    Public Function ExecuteScalar(strSql As String, ByRef intVal As Long) As Boolean
        Try
            'GET SELECT
            clsLog.Write("S", "ExecuteScalar(INT)=[" & strSql & "]")
            Dim rs As New ADODB.Recordset
            rs.Open(strSql, mConnection)

            If rs.BOF Or rs.EOF Then
                'レコードゼロ
                intVal = 0
            ElseIf Not IsDBNull(rs.Fields(0)) AndAlso IsNumeric(rs.Fields(0).Value) Then
                '値あり
                intVal = rs.Fields(0).Value.ToString
            Else
                'NULL
                intVal = 0

            End If
            rs.Close()
            Return True

        Catch ex As Exception
            'CHECK ERROR
            clsLog.Write("E", "ExecuteScalar(INT) ERROR!!" & ex.Message)
            Return False
        End Try
    End Function

    'ExecuteScalar取得
    Public Function ExecuteScalar(strSql As String, ByRef strVal As String) As Boolean
        Try
            'GET SELECT
            clsLog.Write("S", "ExecuteScalar(STR)=[" & strSql & "]")
            Dim rs As New ADODB.Recordset
            rs.Open(strSql, mConnection)

            ' No row and a null field both give "", so callers cannot tell them apart from an
            ' empty text value.
            If rs.BOF Or rs.EOF Then
                'レコードゼロ
                strVal = ""
            ElseIf Not IsDBNull(rs.Fields(0)) Then
                '値あり
                strVal = rs.Fields(0).Value.ToString
            Else
                'NULL
                strVal = ""

            End If
            rs.Close()
            Return True

        Catch ex As Exception
            'CHECK ERROR
            clsLog.Write("E", "ExecuteScalar(STR) ERROR!!" & ex.Message)
            Return False
        End Try
    End Function

End Class
