''' <summary>
''' Checks clsDataBase against a SQLite file made fresh for each test. The constructor creates an
''' empty file holding a three-row table, each test queries it, and Dispose closes the database
''' before deleting the folder. The colors table holds ids 1 to 3, with a NULL name for id 3, which
''' the count and scalar checks rely on. xUnit builds a new instance for each test, so no test sees
''' another's changes.
''' </summary>
Public Class DataBaseTests
    Implements IDisposable

    Private ReadOnly folder As New TempAppFolder()
    Private ReadOnly db As clsDataBase

    ' A SQLite file in the application folder, opened as the larger program opens its database.
    Public Sub New()
        File.WriteAllBytes(IO.Path.Combine(folder.Path, "test.mdb"), New Byte() {})
        db = New clsDataBase("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=@\test.mdb;")
        Assert.True(db.ExecuteNonQuery("CREATE TABLE colors (id INTEGER, name TEXT)"))
        Assert.True(db.ExecuteNonQuery("INSERT INTO colors VALUES (1, 'red'), (2, 'blue'), (3, NULL)"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        db.Close()
        folder.Dispose()
    End Sub

    <Fact>
    Public Sub OpensClosesAndTellsItsFile()
        Assert.Equal(folder.Path & "\test.mdb", db.Name())
        db.Close()
        ' A statement on a closed database returns False rather than throwing.
        Assert.False(db.ExecuteNonQuery("DELETE FROM colors"))
        db.Open()
        Assert.True(db.ExecuteNonQuery("DELETE FROM colors"))

        ' With no file to open, the constructor logs "New ERROR!!" and Name() gives an empty
        ' string; FailIfMissing keeps the file from being created.
        Dim missing As New clsDataBase("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=@\missing.mdb;")
        Assert.Equal("", missing.Name())
        Assert.Contains(folder.LogLines(), Function(line) line.Contains("New ERROR!!"))
        Assert.False(File.Exists(IO.Path.Combine(folder.Path, "missing.mdb")))
    End Sub

    <Fact>
    Public Sub GetDataTableFillsTheRows()
        Dim table As New DataTable()
        Assert.True(db.GetDataTable("SELECT id, name FROM colors WHERE id < 3 ORDER BY id", table))
        Assert.Equal(2, table.Rows.Count)
        Assert.Equal({"id", "name"}, table.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName))
        Assert.Equal("blue", table.Rows(1)("name"))

        ' GetDataTable returns False when the query yields no rows, while GetDataTable2 returns
        ' True; both return False on a bad query.
        Assert.False(db.GetDataTable("SELECT id FROM colors WHERE id = 99", New DataTable()))
        Assert.True(db.GetDataTable2("SELECT id FROM colors WHERE id = 99", New DataTable()))
        Assert.False(db.GetDataTable("SELECT nothing FROM nowhere", New DataTable()))
        Assert.False(db.GetDataTable2("SELECT nothing FROM nowhere", New DataTable()))
    End Sub

    <Fact>
    Public Sub ExecuteNonQueryCountsTheChangedRows()
        Dim count As Integer = -1
        ' Ids 2 and 3 match, so count becomes 2; a statement that matches nothing still succeeds,
        ' with 0.
        Assert.True(db.ExecuteNonQuery("UPDATE colors SET name = 'green' WHERE id > 1", count))
        Assert.Equal(2, count)
        Assert.True(db.ExecuteNonQuery("DELETE FROM colors WHERE id = 99", count))
        Assert.Equal(0, count)
        Assert.False(db.ExecuteNonQuery("UPDATE nowhere SET x = 1", count))
        Assert.False(db.ExecuteNonQuery("UPDATE nowhere SET x = 1"))
    End Sub

    <Fact>
    Public Sub ExecuteScalarReadsOneValue()
        Dim intVal As Integer = -1
        Dim lngVal As Long = -1
        Dim strVal As String = Nothing
        Assert.True(db.ExecuteScalar("SELECT COUNT(*) FROM colors", intVal))
        Assert.Equal(3, intVal)
        ' The text '3.7' converts to the Integer 4; no row or a NULL gives 0 for numbers and ""
        ' for strings.
        Assert.True(db.ExecuteScalar("SELECT '3.7'", intVal))
        Assert.Equal(4, intVal)
        Assert.True(db.ExecuteScalar("SELECT id FROM colors WHERE id = 99", intVal))
        Assert.Equal(0, intVal)
        ' 5000000000 exceeds the Integer range, so it is read through the Long overload.
        Assert.True(db.ExecuteScalar("SELECT 5000000000", lngVal))
        Assert.Equal(5000000000L, lngVal)
        Assert.True(db.ExecuteScalar("SELECT name FROM colors WHERE id = 3", lngVal))
        Assert.Equal(0L, lngVal)
        Assert.True(db.ExecuteScalar("SELECT name FROM colors WHERE id = 1", strVal))
        Assert.Equal("red", strVal)
        Assert.True(db.ExecuteScalar("SELECT name FROM colors WHERE id = 3", strVal))
        Assert.Equal("", strVal)
        Assert.True(db.ExecuteScalar("SELECT name FROM colors WHERE id = 99", strVal))
        Assert.Equal("", strVal)
        Assert.False(db.ExecuteScalar("SELECT nothing FROM nowhere", strVal))
    End Sub

    <Fact>
    Public Sub TransactionsCommitAndRollBack()
        Dim count As Integer
        ' With no transaction open, Commit and Rollback return False.
        Assert.False(db.Commit())
        Assert.False(db.Rollback())

        Assert.True(db.BeginTransaction())
        db.ExecuteNonQuery("DELETE FROM colors")
        Assert.True(db.Rollback())
        db.ExecuteScalar("SELECT COUNT(*) FROM colors", count)
        Assert.Equal(3, count)

        Assert.True(db.BeginTransaction())
        db.ExecuteNonQuery("DELETE FROM colors WHERE id = 1")
        Assert.True(db.Commit())
        ' The commit ends the transaction, so this Rollback has none to undo.
        Assert.False(db.Rollback())
        db.ExecuteScalar("SELECT COUNT(*) FROM colors", count)
        Assert.Equal(2, count)
    End Sub

    <Fact>
    Public Sub CompactDatabaseKeepsTheData()
        modCommon.gLocalDB = db
        modCommon.CompactDatabase()
        Dim strVal As String = Nothing
        Assert.True(modCommon.gLocalDB.ExecuteScalar("SELECT name FROM colors WHERE id = 2", strVal))
        Assert.Equal("blue", strVal)
        ' After compaction, test.mdb must be the only file in the folder, and its data must still
        ' be readable through gLocalDB.
        Assert.Equal({IO.Path.Combine(folder.Path, "test.mdb")}, Directory.GetFiles(folder.Path))
    End Sub

End Class
