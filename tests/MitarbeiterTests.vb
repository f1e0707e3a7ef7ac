''' <summary>
''' Checks the employee helpers on ofMitarbeiter rows: reading and setting fields, the colour,
''' creating an employee and finding the next free number. Unknown ids and unknown fields give
''' Nothing rather than an error.
''' </summary>
Public Class MitarbeiterTests
    Sub New()
        TestDB.Connect()
    End Sub

    <Fact> Sub FieldsAreReadAndSet()
        RunSQL("insert into ofMitarbeiter (IDNR, Name, Username, Position) values (21, 'Anna', 'anna', 'Kellner')")
        Assert.Equal("Anna", MitarbeiterName(21))
        Assert.Equal("anna", MitarbeiterUsername(21))
        Assert.Equal("Kellner", MitarbeiterPosition(21))
        SetFeld(21, "Email", "anna@example.org")
        Assert.Equal("anna@example.org", MitarbeiterFeld(21, "Email"))
        Assert.Null(MitarbeiterFeld(21, "NoSuchField"))
        Assert.Null(MitarbeiterName(99))
    End Sub

    <Fact> Sub FarbeIsStoredOrTakenFromThePalette()
        RunSQL("insert into ofMitarbeiter (IDNR, Name) values (22, 'Bert'), (23, 'Cleo')")
        MitarbeiterFarbeSetzen(22, Color.Red)
        ' The colours are compared as ARGB because a colour read back is not a named colour, and
        ' Color equality also compares the name.
        Assert.Equal(Color.Red.ToArgb, MitarbeiterFarbe(22).ToArgb)
        Assert.Equal(Color.Cornsilk, MitarbeiterFarbe(35))
    End Sub

    <Fact> Sub MitarbeiterAnlegenFindsOrInserts()
        ' The first call inserts and returns 1. The second call has the same username and returns
        ' the IDNR 31 of the row it finds.
        Assert.Equal(1, MitarbeiterAnlegen(31, "Koch", "Dora", "dora", "geheim"))
        Assert.Equal(31, MitarbeiterAnlegen(32, "Koch", "Dora", "dora", "geheim"))
        RunSQL("insert into ofMitarbeiter (IDNR, Name) values (1000, 'Emil')")
        ' Without an id, the new row takes the highest IDNR plus one, 1001, and the name also
        ' serves as the username.
        Assert.Equal(1001, MitarbeiterAnlegen("Fahrer", "Fritz", "fritz@example.org"))
        Assert.Equal("Fritz", MitarbeiterUsername(1001))
        Assert.Equal(1000, MitarbeiterAnlegen("Fahrer", "Emil", ""))
    End Sub

    <Fact> Sub NextIdCountsOverTheMatchingRows()
        RunSQL("insert into buchVorgang (Nummer, Typ) values (901, 'KU'), (905, 'KU')")
        ' The filter limits the maximum to the KU rows: 905 + 1 = 906. With no matching rows, the
        ' call returns 1.
        Assert.Equal(906, NextId("buchVorgang", "Nummer", "Typ='KU'", False))
        Assert.Equal(1, NextId("buchVorgang", "Nummer", "Typ='XX'", True))
    End Sub
End Class
