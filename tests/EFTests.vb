''' <summary>
''' Checks the Entity Framework helpers against rows that plain SQL inserted before each fact, so
''' the context must read data it did not write itself.
''' </summary>
Public Class EFTests
    Sub New()
        TestDB.Connect()
    End Sub

    <Fact> Sub MitarbeiterNameEFReadsThroughTheContext()
        RunSQL("insert into ofMitarbeiter (IDNR, Name) values (61, 'Gerda')")
        Assert.Equal("Gerda", MitarbeiterNameEF(61))
        ' A missing employee gives Nothing, while the article lookup at 794 gives "n/a" instead.
        Assert.Null(MitarbeiterNameEF(69))
    End Sub

    <Fact> Sub ArtikelBezeichnungEFReadsThroughTheContext()
        RunSQL("insert into grArtikel (ArtNr, Bezeichnung) values (61, 'Tiramisu')")
        Assert.Equal("Tiramisu", ArtikelBezeichnungEF(61))
        Assert.Equal("n/a", ArtikelBezeichnungEF(69))
    End Sub

    <Fact> Sub SetSummeVorgangUpdateEFWritesTheSums()
        RunSQL("insert into buchVorgang (Nummer, Typ) values (61, 'AR'), (61, 'AU')")
        ' Only the AR row of 61 may change; the AU row with the same Nummer keeps 0, so the update
        ' matches both key parts.
        Conn.vorgang.SetSummeVorgangUpdateEF("AR", 61, 10, 12, 2)
        Assert.Equal(10D, CDec(FirstRow("select Summe from buchVorgang where Nummer=61 and Typ='AR'")))
        Assert.Equal(12D, CDec(FirstRow("select SummeBrutto from buchVorgang where Nummer=61 and Typ='AR'")))
        Assert.Equal(2D, CDec(FirstRow("select SummeMWST from buchVorgang where Nummer=61 and Typ='AR'")))
        Assert.Equal(0D, CDec(FirstRow("select Summe from buchVorgang where Nummer=61 and Typ='AU'")))
    End Sub
End Class
