Imports MySql.Data.MySqlClient

''' <summary>
''' Connects with the connection string from the command line, writes an article and an invoice
''' with one line, totals the invoice and prints what the library returns.
''' </summary>
Module Program
    ''' <summary>
    ''' args(0) must hold the MySQL connection string; run without an argument, the indexing throws
    ''' before anything is written.
    ''' </summary>
    Sub Main(args As String())
        Dim conn As New IntraSellConn
        conn.Init(args(0))

        ' MySQL's replace deletes any row with the same key and inserts anew, so rerunning does
        ' not stop on an existing article 1 (assuming ArtNr is the key).
        Dim artikel As New MySqlCommand("replace into grArtikel (ArtNr, Bezeichnung, MWST, PreisATS_Brutto) values (@ArtNr, @Bezeichnung, 10, 2.20)")
        artikel.Parameters.AddWithValue("ArtNr", 1)
        artikel.Parameters.AddWithValue("Bezeichnung", "Espresso")
        RunSQL(artikel)
        ' Reset after the raw SQL write, so the lookup on the next line reads the row just written
        ' and not a cached one.
        ModuleArtikel.ResetCache()
        Console.WriteLine("Artikel 1: " & ArtikelBezeichnung(1))

        Dim nummer = conn.vorgang.GetNewVorgangNummer(VorgangTypen.AR, 0)
        ' Both statements take the same @Nummer, so the invoice head and its single line of 3 ×
        ' 2.20 gross at 10 percent share Nummer and Typ 'AR'.
        For Each statement In {"insert into buchVorgang (Nummer, Typ, Datum) values (@Nummer, 'AR', now())",
                         "insert into `buchVorgang-Artikel` (Nummer, Typ, ArtNr, Stk, Preis_Brutto, MWSTSatz) values (@Nummer, 'AR', 1, 3, 2.20, 10)"}
            Dim cmd As New MySqlCommand(statement)
            cmd.Parameters.AddWithValue("Nummer", nummer)
            RunSQL(cmd)
        Next
        ' The sums are set only after both inserts, so they cover the line written above; the
        ' status follows once the totals are in.
        conn.vorgang.SetSummeVorgang(VorgangTypen.AR, nummer)
        conn.vorgang.SetVorgangStatus(VorgangTypen.AR, nummer, VorgangStatus.ABGESCHLOSSEN)
        Console.WriteLine("Rechnung " & nummer & ":")
        Console.Write(QueryToCSV("select Nummer, Typ, Status, Summe, SummeMWST, SummeBrutto from buchVorgang where Typ='AR' and Nummer=" & nummer))
        ' The second call comes after the invoice was written, so it shows the number that the
        ' next invoice would get.
        Console.WriteLine("Nächste Rechnungsnummer: " & conn.vorgang.GetNewVorgangNummer(VorgangTypen.AR, 0))
        conn.CloseConn()
    End Sub
End Module
