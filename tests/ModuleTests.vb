Imports System.Globalization
Imports System.Threading

Public Class ModuleTests
    Sub New()
        TestDB.Connect()
    End Sub

    <Fact> Sub LogWritesFileEventAndDebugLines()
        Dim logFile = Path.GetTempFileName()
        ModuleLog.Init(logFile)
        Dim lines As New List(Of String)
        ' The handler collects every line the log raises as an event. It is removed again at the
        ' end because ModuleLog is shared by all tests.
        Dim handler As ModuleLog.LogEventEventHandler = Sub(l) lines.Add(l)
        AddHandler ModuleLog.LogEvent, handler
        WriteLog("Eintrag")
        ' WriteDebug only logs while LOG_DEBUG_AKTIV is set, so only two of the three calls reach
        ' the event and the file.
        Environment.SetEnvironmentVariable("LOG_DEBUG_AKTIV", "1")
        WriteDebug("mit Debug")
        Environment.SetEnvironmentVariable("LOG_DEBUG_AKTIV", Nothing)
        WriteDebug("ohne Debug")
        RemoveHandler ModuleLog.LogEvent, handler
        Assert.Equal(2, lines.Count)
        Assert.EndsWith("| Eintrag" & Environment.NewLine, lines(0))
        Dim text = File.ReadAllText(logFile)
        Assert.Contains("| mit Debug", text)
        Assert.DoesNotContain("ohne Debug", text)
    End Sub

    <Fact> Sub QueryToCSVAndSaveCSV()
        RunSQL("insert into ofAdressen (IDNR, Name) values (2001, 'Maier'), (2002, null)")
        Dim csv = QueryToCSV("select IDNR, Name from ofAdressen where IDNR in (2001, 2002) order by IDNR")
        ' Each field is followed by a semicolon and null becomes empty. Lines are joined by
        ' NewLine with no trailing one; SaveCSV adds that last NewLine to the file.
        Assert.Equal("IDNR;Name;|2001;Maier;|2002;;|".Replace("|", Environment.NewLine), csv)
        Dim csvFile = Path.GetTempFileName()
        Assert.True(SaveCSV(csv, csvFile))
        Assert.Equal(csv & Environment.NewLine, File.ReadAllText(csvFile))
    End Sub

    <Fact> Sub PhoneNumbersAreCleaned()
        ' A leading 0 becomes 43 and an encoded plus sign is dropped, so both forms give 43664123.
        ' A landline number such as 01 234 gives an empty string.
        Assert.Equal("43664123", CleanMobileNr("0664 123"))
        Assert.Equal("43664123", CleanMobileNr("%2B43 664/123"))
        Assert.Equal("", CleanMobileNr("01 234"))
        ' CleanPhoneNumber keeps the plus sign but drops spaces and brackets.
        Assert.Equal("+431234", CleanPhoneNumber(" +43 (1) 234"))
        Assert.Equal("", CleanPhoneNumber(Nothing))
    End Sub

    <Fact> Sub TableCacheKeepsTablesUntilInvalidated()
        RunSQL("insert into ofVars (VarName, VarValue) values ('CACHE_TEST', 'a')")
        Dim cmd As New MySql.Data.MySqlClient.MySqlCommand("select [VarValue] from ofVars where VarName=@Name")
        cmd.Parameters.AddWithValue("Name", "CACHE_TEST")
        ' The cache key joins the command text and each parameter, written as name=value, after a
        ' bar.
        Assert.Equal("select [VarValue] from ofVars where VarName=@Name|Name=CACHE_TEST", GetCacheName(cmd))
        Dim first = TryGetFromCache(cmd)
        RunSQL("update ofVars set VarValue='b' where VarName='CACHE_TEST'")
        ' The update is not seen: the same DataTable instance comes back until InvalidateCache is
        ' called.
        Assert.Same(first, TryGetFromCache(cmd))
        InvalidateCache()
        Assert.Equal("b", TryGetFromCache(cmd).Rows(0)(0))
    End Sub

    <Fact> Sub VarValuesAreCachedUntilResetAll()
        Assert.False(ExistsVarValue("KASSA_NAME"))
        Assert.Equal("Kassa", VarValue_Default("KASSA_NAME", "Kassa"))
        SetVarValue("KASSA_NAME", "Bar")
        ' The value is changed behind the cache, so VarValue still gives Bar.
        RunSQL("update ofVars set VarValue='Theke' where VarName='KASSA_NAME'")
        Assert.Equal("Bar", VarValue("KASSA_NAME"))
        ' The asserts expect this call to empty the variable cache, after which the database value
        ' Theke shows.
        DeleteArtikel(-1, True)
        Assert.Equal("Theke", VarValue("KASSA_NAME"))
    End Sub

    <Fact> Sub LizenzCheckToJson()
        Dim check As New LizenzCheck With {.Ergebnis = LizenzCheck.LIZENZ_UNGUELTIG, .Firma = "Wirt"}
        Dim json = check.ToJson()
        ' Gueltig is written as the string False, quoted like every other value.
        Assert.StartsWith("{""Ergebnis"":""LIZENZ_UNGUELTIG"", ""Gueltig"":""False""", json)
        Assert.Contains("""Firma"":""Wirt""", json)
        Assert.EndsWith("""}", json)
    End Sub

    <Fact> Sub PreisMwstIsGrossLessNet()
        ' 119 − 100 = 19.
        Assert.Equal(19.0, New Preis With {.NettoPreis = 100, .BruttoPreis = 119}.Mwst)
    End Sub

    <Fact> Sub ParseOptionenReadsNamesValuesAndSurcharges()
        ' de-DE makes the comma the decimal separator for the surcharges.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Dim optionen = ParseOptionen("Size=XL|Extra=Käse 1,50|ab=2,00")
        Assert.Equal({"Size", "Extra"}, optionen.Select(Function(o) o.Bezeichnung))
        ' The value keeps its price text while the surcharge is parsed from it: Käse 1,50 gives
        ' 1.5 and XL gives 0. The ab=2,00 part yields no option.
        Assert.Equal({"XL", "Käse 1,50"}, optionen.Select(Function(o) o.Wert))
        Assert.Equal({0D, 1.5D}, optionen.Select(Function(o) o.Aufpreis))
        ' Signed amounts in the text are summed: 1,00 − 0,50 = 0.5.
        Assert.Equal(0.5D, GetPreisModifikationen("Cheese 1,00 Sauce -0,50"))
    End Sub
End Class
