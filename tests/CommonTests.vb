' The tests share modCommon's globals (gAppPath, gLocalDB), so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class CommonTests

    ' Only the prefix's first character is logged, and each call appends to the day's file.
    <Fact>
    Public Sub LogWriteAppendsToTheDaysFile()
        Using folder As New TempAppFolder()
            clsLog.Write("Update Start", "first")
            clsLog.Write("Error", "second")
            Dim lines As String() = folder.LogLines()
            Assert.Equal(2, lines.Length)
            Assert.Matches("^U \d{4}/\d{2}/\d{2} \d{2}:\d{2}:\d{2} first$", lines(0))
            Assert.Matches("^E .* second$", lines(1))
        End Using
    End Sub

    ' The module's number and text rules as their comments state them.
    <Fact>
    Public Sub TextAndNumberRules()
        Assert.Equal(2.35, modCommon.fncRound(2.345, 2))
        Assert.Equal(-3.0, modCommon.fncRound(-2.5, 0))
        Assert.Equal(1230.0, modCommon.fncRound(1234, -1))

        Assert.Equal("ABC  ", modCommon.fncStringCut("ABC", 5, True))
        Assert.Equal("ABC", modCommon.fncStringCut("ABC", 5))
        Assert.Equal("あい", modCommon.fncStringCut("あいう", 4, True))
        ' A cut that splits a full-width character drops it, and padding puts one space there.
        Assert.Equal("Aあ", modCommon.fncStringCut("Aあい", 4))
        Assert.Equal("Aあ ", modCommon.fncStringCut("Aあい", 4, True))

        Assert.Equal("ABC", modCommon.LeftB("ABCDE", 3))
        Assert.Equal("BC", modCommon.MidB("ABCDE", 2, 2))
        Assert.Equal("いう", modCommon.MidB("あいう", 3))
        Assert.Equal("う", modCommon.RightB("あいう", 2))
        Assert.Equal(3, modCommon.LenB("あA"))

        Assert.Equal("A", modCommon.strLength("AあB", 2))
        Assert.Equal("Aｱあ", modCommon.strLength("AｱあB", 4))

        Dim strColorCd As String = Nothing
        Dim strRealCarCd As String = Nothing
        modCommon.DivideColorCode("ABC-12-3", strColorCd, strRealCarCd)
        Assert.Equal({"ABC", "12-3"}, {strColorCd, strRealCarCd})
        modCommon.DivideColorCode("ABC", strColorCd, strRealCarCd)
        Assert.Equal({"ABC", ""}, {strColorCd, strRealCarCd})
    End Sub

    ' ClearGrid empties the cells and keeps the grid's shape; the cursor toggles.
    <Fact>
    Public Sub GridAndCursorHelpers()
        Using grid As New DataGridView()
            grid.AllowUserToAddRows = False
            grid.Columns.Add("a", "a")
            grid.Columns.Add("b", "b")
            grid.Rows.Add("1", "2")
            grid.Rows.Add("3", "4")
            modCommon.ClearGrid(grid)
            Assert.Equal(2, grid.Rows.Count)
            Assert.Equal(2, grid.Columns.Count)
            For Each row As DataGridViewRow In grid.Rows
                Assert.All(row.Cells.Cast(Of DataGridViewCell)(), Sub(cell) Assert.Equal("", cell.Value))
            Next
        End Using

        Cursor.Current = Cursors.Default
        modCommon.MousePointerChange()
        Assert.Equal(Cursors.WaitCursor, Cursor.Current)
        modCommon.MousePointerChange()
        Assert.Equal(Cursors.Default, Cursor.Current)
    End Sub

End Class

' A temporary application folder with its log folder, set as gAppPath while the test runs.
Public Class TempAppFolder
    Implements IDisposable

    Public ReadOnly Path As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())

    Public Sub New()
        Directory.CreateDirectory(IO.Path.Combine(Path, "log"))
        modCommon.gAppPath = Path
        modCommon.gAppName = "OLEUpdateTest.exe"
    End Sub

    Public Function LogLines() As String()
        Dim strLog As String = IO.Path.Combine(Path, "log", "UPDATEEXE_" & Now.ToString("yyyyMMdd") & ".log")
        Return File.ReadAllLines(strLog, Text.Encoding.GetEncoding("Shift-JIS"))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Path, True)
    End Sub
End Class
