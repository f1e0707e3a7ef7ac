Public Class VorgangTests
    Sub New()
        TestDB.Connect()
    End Sub

    <Fact> Sub EigenschaftenAreStoredAndRead()
        Conn.vorgang.AddVorgangEigenschaft("AU", 11, "Tisch", "7")
        Conn.vorgang.SetVorgangEigenschaft("AU", 11, New String("x"c, 60), "lang")
        Conn.vorgang.SetVorgangEigenschaft("AU", 11, "Leer", Nothing)
        Assert.Equal("7", Conn.vorgang.GetVorgangEigenschaft("AU", 11, "Tisch"))
        Assert.Equal("lang", Conn.vorgang.GetVorgangEigenschaft("AU", 11, New String("x"c, 50)))
        Assert.Null(Conn.vorgang.GetVorgangEigenschaft("AU", 11, "Leer"))
    End Sub

    <Fact> Sub SettersUpdateTheDocument()
        RunSQL("insert into buchVorgang (Nummer, Typ) values (12, 'AU')")
        Conn.vorgang.SetVorgangDatum("AU", 12, #2026-03-01 10:30:00#)
        Conn.vorgang.SetVorgangStatus("AU", 12, VorgangStatus.KUECHE)
        Conn.vorgang.SetVorgangZustellzeit("AU", 12, #2026-03-01 12:05:00#)
        Conn.vorgang.SetVorgangZustellzeitBestaetigt("AU", 12, "12:10")
        Conn.vorgang.SetVorgangZustellzeitBestaetigt("AU", 12, New String("9"c, 50))
        Assert.Equal(#2026-03-01 10:30:00#, FirstRow("select Datum from buchVorgang where Nummer=12"))
        Assert.Equal("KUECHE", FirstRow("select Status from buchVorgang where Nummer=12"))
        Assert.Equal("01.03.2026 12:05:00", FirstRow("select Zustellzeit from buchVorgang where Nummer=12"))
        Assert.Equal("12:10", FirstRow("select ZustellzeitBestaetigt from buchVorgang where Nummer=12"))
    End Sub

    <Fact> Sub SetSummeVorgangTotalsTheLines()
        RunSQL("insert into buchVorgang (Nummer, Typ, Summe) values (13, 'AR', 99), (14, 'AR', 99)")
        RunSQL("insert into `buchVorgang-Artikel` (Nummer, Typ, Stk, Preis_Brutto, MWSTSatz) values (13, 'AR', 2, 11.90, 19), (13, 'AR', 1, 11, 10)")
        Conn.vorgang.SetSummeVorgang("AR", 13)
        Conn.vorgang.SetSummeVorgang("AR", 14)
        Assert.Equal(30D, CDec(FirstRow("select Summe from buchVorgang where Nummer=13")))
        Assert.Equal(34.8D, CDec(FirstRow("select SummeBrutto from buchVorgang where Nummer=13")))
        Assert.Equal(4.8D, CDec(FirstRow("select SummeMWST from buchVorgang where Nummer=13")))
        Assert.Equal(0D, CDec(FirstRow("select Summe from buchVorgang where Nummer=14")))
    End Sub

    <Fact> Sub ConvertFromToMakesACancellationCopy()
        RunSQL("insert into ofAdressen (IDNR, Mandant) values (401, 3)")
        RunSQL("insert into buchVorgang (Nummer, Typ, KundNr, KundNr2, Summe, SummeBrutto) values (15, 'AR', 401, 9, 10, 12)")
        RunSQL("insert into `buchVorgang-Artikel` (Nummer, Typ, ArtNr, Stk, Preis_Brutto) values (15, 'AR', 1, 3, 4)")
        Conn.vorgang.AddVorgangEigenschaft("AR", 15, "Tisch", "5")
        Conn.vorgang.AddVorgangEigenschaft("AR", 15, "STORNO", "1")
        SetVarValue("letzteGutschriftNummer", "50")
        Conn.vorgang.ConvertFromToCheck("AR", "GU", 15)
        Assert.Equal(50, Conn.vorgang.ConvertFromTo("AR", "GU", 15, 401, True))
        Assert.Equal(-10D, CDec(FirstRow("select Summe from buchVorgang where Typ='GU' and Nummer=50")))
        Assert.Equal("AR15", FirstRow("select Woher from buchVorgang where Typ='GU' and Nummer=50"))
        Assert.Equal(3, FirstRow("select MandantNr from buchVorgang where Typ='GU' and Nummer=50"))
        Assert.Equal(9, FirstRow("select KundNr2 from buchVorgang where Typ='GU' and Nummer=50"))
        Assert.Equal("GU50", FirstRow("select Wohin from buchVorgang where Typ='AR' and Nummer=15"))
        Assert.Equal(-3D, CDec(FirstRow("select Stk from `buchVorgang-Artikel` where Typ='GU' and Nummer=50")))
        Assert.Equal("5", Conn.vorgang.GetVorgangEigenschaft("GU", 50, "Tisch"))
        Assert.Null(Conn.vorgang.GetVorgangEigenschaft("GU", 50, "STORNO"))
        Dim ex = Assert.Throws(Of Exception)(Sub() Conn.vorgang.ConvertFromToCheck("AR", "GU", 15))
        Assert.Contains("GU-50", ex.Message)
        Assert.Equal(0, Conn.vorgang.ConvertFromTo("AR", "GU", 999, 401, True))
    End Sub

    <Fact> Sub ConvertFromToIntoLAUTakesPurchasePrices()
        RunSQL("insert into buchVorgang (Nummer, Typ, KundNr, KundNr2) values (16, 'AU', 402, 8)")
        RunSQL("insert into `buchVorgang-Artikel` (Nummer, Typ, ArtNr, Stk, Preis_Netto, EKpreis) values (16, 'AU', 1, 2, 9, 6)")
        SetVarValue("letzteLieferantAuftragNummer", "70")
        Assert.Equal(70, Conn.vorgang.ConvertFromTo("AU", "LAU", 16, 77, True, True, False))
        Assert.Equal(77, FirstRow("select LieferantNr from buchVorgang where Typ='LAU' and Nummer=70"))
        Assert.True(IsDBNull(FirstRow("select KundNr2 from buchVorgang where Typ='LAU' and Nummer=70")))
        Assert.Equal(6D, CDec(FirstRow("select Preis_Netto from `buchVorgang-Artikel` where Typ='LAU' and Nummer=70")))
        Assert.Equal(2D, CDec(FirstRow("select Stk from `buchVorgang-Artikel` where Typ='LAU' and Nummer=70")))
    End Sub

    <Fact> Sub GetNewVorgangNummerUsesRangeOrCounter()
        RunSQL("insert into `ofAdressen-KundenGruppen` (Gruppe, VorgangNrKreisVon, VorgangNrKreisBis) values ('Kreis', 5000, 5999), ('Frei', 6000, 6999)")
        RunSQL("insert into `ofAdressen-Settings` (IDNR, Kundengruppe) values (501, 'Kreis'), (502, 'Frei')")
        RunSQL("insert into buchVorgang (Nummer, Typ) values (5042, 'AN'), (7, 'LI'), (8, 'LI')")
        Assert.Equal(5043, Conn.vorgang.GetNewVorgangNummer("AN", 501))
        Assert.Equal(6000, Conn.vorgang.GetNewVorgangNummer("AN", 502))
        SetVarValue("letzteLieferscheinNummer", "7")
        Assert.Equal(9, Conn.vorgang.GetNewVorgangNummer("LI", 503))
        Assert.Equal("9", VarValue("letzteLieferscheinNummer"))
    End Sub

    <Fact> Sub TypeNamesAndPrintNames()
        Assert.Equal("letzteRechnungsNummer", Conn.vorgang.GetVarNameForType("AR"))
        Assert.Equal("letzteXYNummer", Conn.vorgang.GetVarNameForType("XY"))
        RunSQL("insert into buchVorgangTyp (Typ, Druckbezeichnung) values ('AR', 'Rechnung')")
        Assert.Equal("Rechnung", Conn.vorgang.GetDruckForType("AR"))
    End Sub
End Class
