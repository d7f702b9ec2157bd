''' <summary>
''' Checks the updater program and the INI helpers in clsIniFile, each inside a temporary
''' application folder set as gAppPath. The first test runs the built assembly under mono as its own
''' process and inspects the log and INI file it leaves behind. The second test writes keys and
''' reads them back through the typed readers, whose defaults are passed as strings.
''' </summary>
Public Class IniFileTests

    ' The updater, started as the larger program starts it, logs its arguments, writes the
    ' connection string into the INI and closes by itself.
    <Fact>
    Public Sub UpdaterLogsItsArgumentsAndWritesTheConnectionString()
        Using folder As New TempAppFolder()
            Dim args As String() = {folder.Path, "Color.exe", "1.2.3.4", "1", "Jpn"}
            Dim start As New ProcessStartInfo("mono", """" & GetType(clsLog).Assembly.Location & """ " & String.Join(" ", args))
            start.UseShellExecute = False
            Using updater As Process = Process.Start(start)
                ' The wait is capped at 60000 ms, so an updater that hangs fails the test instead
                ' of blocking it.
                Assert.True(updater.WaitForExit(60000), "the updater did not close by itself")
            End Using

            Dim lines As String() = folder.LogLines()
            Assert.Equal(args.Length, lines.Length)
            For i As Integer = 0 To args.Length - 1
                ' Line i must read "Update Start Paramator", then i, a colon and argument i,
                ' escaped for the pattern.
                Assert.Matches("^U \d{4}/\d{2}/\d{2} \d{2}:\d{2}:\d{2} Update Start Paramator" & i & ":" & Text.RegularExpressions.Regex.Escape(args(i)) & "$", lines(i))
            Next

            ' The INI file takes its name from the program argument, so Color.exe leads to
            ' Color.INI.
            Dim ini As String() = File.ReadAllLines(IO.Path.Combine(folder.Path, "Color.INI"))
            Assert.Equal({"[DATABASE]", "LOCAL=""Provider=Microsoft.ACE.OLEDB.12.0;Data Source=@\BrilaVik4.mdb;"""}, ini)
            modCommon.gAppName = "Color.exe"
            Assert.Equal("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=@\BrilaVik4.mdb;", clsIniFile.ReadString("DATABASE", "LOCAL", ""))
        End Using
    End Sub

    ' What the INI helpers write, they read back, with the defaults as documented.
    <Fact>
    Public Sub WrittenSettingsReadBackWithTheirDefaults()
        Using folder As New TempAppFolder()
            clsIniFile.WriteString("COMM", "SPEED", "9600")
            clsIniFile.WriteString("COMM", "PARITY", "E")
            clsIniFile.WriteString("QR_COMM", "SPEED", "38400")
            ' Section and key names match without regard to case.
            Assert.Equal("9600", clsIniFile.ReadString("comm", "speed", "x"))
            Assert.Equal("38400", clsIniFile.ReadString("QR_COMM", "SPEED", "x"))
            Assert.Equal("x", clsIniFile.ReadString("COMM", "MISSING", "x"))
            Assert.Equal("x", clsIniFile.ReadString("NOSECTION", "SPEED", "x"))

            clsIniFile.WriteString("COMM", "EMPTY", "")
            ' An empty value reads as the default.
            Assert.Equal("x", clsIniFile.ReadString("COMM", "EMPTY", "x"))

            Assert.Equal(9600, clsIniFile.ReadInteger("COMM", "SPEED", "1"))
            ' PARITY holds "E", which is not a number, so the default is used; a default that is
            ' not a number either gives 0.
            Assert.Equal(7, clsIniFile.ReadInteger("COMM", "PARITY", "7"))
            Assert.Equal(0, clsIniFile.ReadInteger("COMM", "PARITY", "N"))
            Assert.Equal(9600L, clsIniFile.ReadLong("COMM", "SPEED", "1"))
            Assert.Equal(0L, clsIniFile.ReadLong("COMM", "PARITY", "N"))
            Assert.Equal(0.5F, clsIniFile.ReadSingle("COMM", "PARITY", "0.5"))
            Assert.Equal(0.0F, clsIniFile.ReadSingle("COMM", "PARITY", "N"))
            ' WARNINGRATE was never written, so the default string is parsed.
            Assert.Equal(0.95, clsIniFile.ReadDouble("CUPDATA", "WARNINGRATE", "0.95"))
            Assert.Equal(0.0, clsIniFile.ReadDouble("COMM", "PARITY", "N"))

            ' Only TRUE, YES and ON count as true, in any case; "1", "Y" and "Off" read as False.
            For Each word As String In {"TRUE", "yes", "On"}
                clsIniFile.WriteString("FLAGS", "F", word)
                Assert.True(clsIniFile.ReadBoolean("FLAGS", "F", "No"), word)
            Next
            For Each word As String In {"1", "Y", "Off"}
                clsIniFile.WriteString("FLAGS", "F", word)
                Assert.False(clsIniFile.ReadBoolean("FLAGS", "F", "Yes"), word)
            Next
            Assert.True(clsIniFile.ReadBoolean("FLAGS", "MISSING", "on"))

            For Each value As Boolean In {True, False}
                clsIniFile.WriteYesNo("FLAGS", "YN", value)
                clsIniFile.WriteTrueFalse("FLAGS", "TF", value)
                clsIniFile.WriteOnOff("FLAGS", "OO", value)
                Assert.Equal({value, value, value}, {clsIniFile.ReadBoolean("FLAGS", "YN", ""), clsIniFile.ReadBoolean("FLAGS", "TF", ""), clsIniFile.ReadBoolean("FLAGS", "OO", "")})
            Next
            Assert.Equal("Off", clsIniFile.ReadString("FLAGS", "OO", ""))

            ' Writing C_DEF_QRCOMM_EXTEND removes the key, so its default comes back, while the
            ' section's other keys remain.
            clsIniFile.WriteString("COMM", "PARITY", clsIniFile.C_DEF_QRCOMM_EXTEND)
            Assert.Equal("gone", clsIniFile.ReadString("COMM", "PARITY", "gone"))
            Assert.Equal("9600", clsIniFile.ReadString("COMM", "SPEED", "x"))

            clsIniFile.WriteString("COMM", "LONG", New String("a"c, 300))
            ' A 300-character value reads back cut to 254 characters.
            Assert.Equal(New String("a"c, 254), clsIniFile.ReadString("COMM", "LONG", ""))
        End Using
    End Sub

End Class
