''' <summary>
''' Checks the customer functions against the shared test database: each test inserts its own rows,
''' calls a method on Conn.kunden or on the shared IntraSellKunden members, and asserts the result.
''' The constructor makes sure the schema exists before any test runs. Rows are never removed
''' between tests, so each test works in its own ID range (101, 201, 301, 1000 and up).
''' </summary>
Public Class KundenTests
    Sub New()
        TestDB.Connect()
    End Sub

    <Fact> Sub NeedsMWSTFollowsTheCustomerGroup()
        RunSQL("insert into `ofAdressen-KundenGruppen` (Gruppe, RechungenMitMWST) values ('Export', 0), ('Inland', 1)")
        RunSQL("insert into `ofAdressen-Settings` (IDNR, Kundengruppe) values (101, 'Export'), (102, 'Inland')")
        Assert.False(Conn.kunden.NeedsMWST(101))
        Assert.True(Conn.kunden.NeedsMWST(102))
    End Sub

    <Fact> Sub CalculateUmsatzKundeSumsInvoiceLines()
        RunSQL("insert into buchRechnung (Nummer, KundNr) values (1, 201), (2, 201)")
        RunSQL("insert into `buchRech-Artikel` (Nummer, PreisATS, Stk) values (1, 10, 2), (2, 2.5, 4)")
        ' Invoice 1 gives 10 × 2 = 20 and invoice 2 gives 2.5 × 4 = 10, so customer 201 sums to
        ' 30. Customer 202 has no invoices and gets 0.
        Assert.Equal(30.0, Conn.kunden.CalculateUmsatzKunde(201))
        Assert.Equal(0.0, Conn.kunden.CalculateUmsatzKunde(202))
    End Sub

    <Fact> Sub ValidierePLZChecksAustriaAndGermany()
        IntraSellKunden.ValidierePLZ(43, "1010")
        IntraSellKunden.ValidierePLZ(49, "DE-10115")
        IntraSellKunden.ValidierePLZ(39, "x")
        ' Code 43 takes four digits and code 49 takes a DE- prefix, as the passing calls show.
        ' Country 39 is not checked, so "x" passes.
        Assert.Throws(Of Exception)(Sub() IntraSellKunden.ValidierePLZ(43, "10100"))
        Assert.Throws(Of Exception)(Sub() IntraSellKunden.ValidierePLZ(49, "DE1011"))
    End Sub

    <Fact> Sub GetPLZCreateIfNeededCreatesOnceAndNumbersFurtherPlaces()
        RunSQL("insert into grLand (IDNR, PLZPraefix) values (43, 'A')")
        Assert.Null(IntraSellKunden.GetPLZ(43, "Wien", "1010"))
        Assert.Equal("A 1010", IntraSellKunden.GetPLZCreateIfNeeded(43, "Wien", "1010", True))
        Assert.Equal("A 1010", IntraSellKunden.GetPLZCreateIfNeeded(43, "Wien", "1010"))
        Assert.Equal("A 1010", IntraSellKunden.GetPLZ(43, "Wien", "1010"))
        ' Another place name under the same code gets a number appended: Wien 1 becomes A 10101,
        ' while Wien keeps A 1010.
        Assert.Equal("A 10101", IntraSellKunden.GetPLZCreateIfNeeded(43, "Wien 1", "1010"))
        Assert.Throws(Of Exception)(Function() IntraSellKunden.GetPLZCreateIfNeeded(43, "Wien", "10100"))
        ' The five-digit Austrian code fails validation when the last argument is left out.
        ' Passing False stores it anyway.
        Assert.Equal("A 10100", IntraSellKunden.GetPLZCreateIfNeeded(43, "Wien", "10100", False))
    End Sub

    <Fact> Sub GetKundenDatenGivesTheFieldOrEmpty()
        RunSQL("insert into ofAdressen (IDNR, Name) values (301, 'Huber')")
        Assert.Equal("Huber", IntraSellKunden.GetKundenDaten(301, "Name"))
        Assert.Equal("", IntraSellKunden.GetKundenDaten(301, "Mandant"))
    End Sub

    <Fact> Sub GetNewKundenNummerStaysInTheGroupRange()
        RunSQL("insert into `ofAdressen-KundenGruppen` (Gruppe, KundenNrKreisVon, KundenNrKreisBis) values ('Haendler', 1000, 1999), ('Leer', 3000, 3999), ('Voll', 4000, 4001)")
        RunSQL("insert into ofAdressen (IDNR) values (1000), (1005), (4001)")
        ' The next number is the highest taken IDNR in the range plus one: 1005 + 1 = 1006. An
        ' empty range starts at its lower bound. Voll throws because 4001 + 1 passes its upper
        ' bound, even though 4000 is free.
        Assert.Equal(1006, Conn.kunden.GetNewKundenNummer("Haendler"))
        Assert.Equal(3000, Conn.kunden.GetNewKundenNummer("Leer"))
        Assert.Throws(Of Exception)(Function() Conn.kunden.GetNewKundenNummer("Voll"))
    End Sub
End Class
