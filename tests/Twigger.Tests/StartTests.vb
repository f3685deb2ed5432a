''' <summary>The start (Forms.Form1.Load with an INI, the SQLite log in the grid, the country data).</summary>
Public Class StartTests
    <Fact>
    Public Sub LoadReadsIniBindsLogAndLoadsCountries()
        ' Deleting the database first lets the grid be expected to hold exactly the one QSO
        ' inserted below, before Form1's load reads it.
        File.Delete(DbFile)
        WriteIni("General|Callsign=DL9TST", "General|RadioConn=TCI", "General|IsDataMigrated=1",
                 "TCI|IP=127.0.0.1", "TCI|Port=1", "UDP|IP=127.0.0.1", "UDP|Port=12060", "Misc|Debug=0")
        Dim logger As New SQLiteLogger(DbFile)
        logger.InsertQSO(New QSOEntry With {.Callsign = "K1ABC", .QSO_DATE = Date.Today, .TIME_ON = TimeSpan.FromHours(12), .FREQ = 14.074, .BAND = "20m", .MODE = "FT8"})

        OnUi(Sub() Forms.Form1.Show())
        Assert.True(WaitFor(Function() Forms.Form1.lblCountryCount.Text.StartsWith("Countries loaded: ")))
        OnUi(Sub()
                 Assert.Equal("DL9TST", Form1.myCallsign)
                 Assert.Equal("TCI", Forms.Form1.radioConn)
                 ' The text after the colon is the loaded country count, expected above 300.
                 Assert.True(CInt(Forms.Form1.lblCountryCount.Text.Split(":"c)(1)) > 300)
                 Assert.NotNull(Forms.Form1.tray.Icon)
             End Sub)
        Assert.True(WaitFor(Function() Forms.Form1.DataGridViewLog.Rows.Count = 1))
        OnUi(Sub() Assert.Equal("K1ABC", Forms.Form1.DataGridViewLog.Rows(0).Cells("Callsign").Value))

        ' Without an INI the start opens the Setup window.
        OnUi(Sub()
                 ' A missing INI path must leave iniLoaded False and open Setup; the real INI is
                 ' checked again afterwards so later tests start from it.
                 helper.checkINIExists(Path.Combine(Dir, "missing.ini"))
                 Assert.False(Forms.Form1.iniLoaded)
                 Assert.True(Forms.settings.Visible)
                 Forms.settings.Close()
                 helper.checkINIExists(IniFile)
             End Sub)
    End Sub
End Class
