''' <summary>
''' Checks the article helpers against the test database, which the constructor connects before each
''' fact. Artikel() loads the shared fixture rows once, guarded by the shared flag, so every fact
''' after the first sees the same rows and a fact that changes them must put them back. Other facts
''' insert rows of their own with RunSQL and do not call Artikel(). After a raw SQL write, the
''' article caches are reset so that later lookups read the new data.
''' </summary>
Public Class ArtikelTests
    Sub New()
        TestDB.Connect()
    End Sub

    ''' <summary>
    ''' Shared, so it outlives the per-fact instances; the fixture inserts run once per test
    ''' process.
    ''' </summary>
    Private Shared loaded As Boolean

    ''' <summary>
    ''' Articles 1-9: 1 and 2 in category 1 (10 and 20 percent), 3 inactive, 4 a set of 2 x 5 plus 0.1.
    ''' </summary>
    Private Sub Artikel()
        If loaded Then Return
        RunSQL("insert into `grArtikel-Kategorien` (ArtKatNr, Name, Stylesheet) values (1, 'Pizza', '-16776961'), (2, 'Bier', null)")
        ' Article 3 is inactive but has EAN 902 and barcode B3. Article 2's Style -65536 is
        ' Color.Red as ARGB, and category 1's -16776961 is Color.Blue.
        RunSQL("insert into grArtikel (ArtNr, Bezeichnung, ArtKatNr, EAN, Barcode, ProduktAktiv, SetArtikel, Gewicht, Style, MWST, PreisATS_Brutto) values " &
               "(1, 'Margherita', 1, '900', 'B1', 1, 0, 0.3, null, 10, 11), (2, 'Salami', 1, '901', null, 1, 0, null, '-65536', 20, 12)," &
               "(3, 'Alt', 2, '902', 'B3', 0, 0, null, null, 10, 1), (4, 'Menue', 2, null, null, 1, 1, 0.1, null, 10, 1), (5, 'Teller', 2, null, null, 1, 0, 0.5, null, 10, 1)")
        ' Set 4 holds 2 of article 5, which gives 0.1 + 2 × 0.5 = 1.1 in the weight fact.
        RunSQL("insert into buchSetArtikel (ArtNr, UnterArtNr, Stk) values (4, 5, 2)")
        ModuleArtikel.ResetCache()
        loaded = True
    End Sub

    <Fact> Sub ArtikelLookupsReadTheArticleTable()
        Artikel()
        Assert.Equal("Margherita", ArtikelBezeichnung(1))
        Assert.Equal(10D, CDec(ArtikelColumn(1, "MWST")))
        Assert.Equal("Salami", ArtikelDataRow(2)("Bezeichnung"))
        ' A missing article gives "n/a" from a column lookup but Nothing from the row lookup.
        Assert.Equal("n/a", ArtikelColumn(99, "Bezeichnung"))
        Assert.Null(ArtikelDataRow(99))
    End Sub

    <Fact> Sub EANAndBarcodeFindArticles()
        Artikel()
        BuildArtikelEANCache()
        BuildArtikelBarcodeCache()
        Assert.Equal(1, ArtNrByEAN("900"))
        Assert.Equal(3, ArtNrByEAN("902"))
        Assert.Equal(0, ArtNrByEAN("999"))
        Assert.Equal(1, GetBarcodeBarcodeDict()("B1"))
        Assert.False(GetBarcodeBarcodeDict().ContainsKey("B3"))
    End Sub

    <Fact> Sub ResetCacheRaisesArtikelStammdatenGeaendert()
        Artikel()
        Dim raised = False
        Dim handler As ArtikelStammdatenGeaendertEventHandler = Sub() raised = True
        AddHandler ModuleArtikel.ArtikelStammdatenGeaendert, handler
        RunSQL("update grArtikel set Bezeichnung='Marinara' where ArtNr=1")
        ModuleArtikel.ResetCache()
        RemoveHandler ModuleArtikel.ArtikelStammdatenGeaendert, handler
        Assert.True(raised)
        Assert.Equal("Marinara", ArtikelBezeichnung(1))
        ' Restores the name and the cache, because the other facts share the fixture and expect
        ' Margherita.
        RunSQL("update grArtikel set Bezeichnung='Margherita' where ArtNr=1")
        ModuleArtikel.ResetCache()
    End Sub

    <Fact> Sub ArtikelGewichtAddsTheSetParts()
        Artikel()
        Assert.Equal(1.1D, ArtikelGewicht(4))
        Assert.Equal(0D, ArtikelGewicht(99))
    End Sub

    <Fact> Sub BildLadenStoresAndArtikelBildShowsThePicture()
        Artikel()
        ' A fresh folder for each run, so pictures from earlier runs cannot match.
        Dim folder = Path.Combine(Path.GetTempPath(), "produktbilder" & Guid.NewGuid.ToString("N"))
        SetVarValue("ARTIKEL_BILDER_VERZEICHNIS", folder)
        Dim source = Path.GetTempFileName() & ".png"
        Using bmp As New Bitmap(3, 2)
            bmp.Save(source, Imaging.ImageFormat.Png)
        End Using
        Dim box As New PictureBox
        Dim stored = BildLaden(5, source, box)
        Assert.True(File.Exists(stored))
        Assert.Equal(stored, FirstRow("select Picture from grArtikel where ArtNr=5"))
        Dim shown As New PictureBox
        ArtikelBild(5, shown)
        Assert.Equal(3, shown.BackgroundImage.Width)
        ' Same source path with a wider image: the check at 704 proves ArtikelBild shows the newly
        ' stored picture, not the first one.
        Using bmp As New Bitmap(4, 2)
            bmp.Save(source, Imaging.ImageFormat.Png)
        End Using
        BildLaden(5, source, box)
        ArtikelBild(5, shown)
        Assert.Equal(4, shown.BackgroundImage.Width)
        ' Article 1 has no picture, so the box is cleared rather than keeping article 5's image.
        ArtikelBild(1, shown)
        Assert.Null(shown.BackgroundImage)
    End Sub

    <Fact> Sub ArtikelFarbeComesFromArticleOrCategory()
        Artikel()
        ' Article 1 has no own Style, so category 1's Blue applies; article 2's own Red wins over
        ' its category.
        Assert.Equal(Color.Blue.ToArgb, ArtikelFarbe(1).ToArgb)
        Assert.Equal(Color.Red.ToArgb, ArtikelFarbe(2).ToArgb)
        UpdateStyle("Artikel", 1, Color.Green)
        Assert.Equal(Color.Green.ToArgb, ArtikelFarbe(1).ToArgb)
        UpdateStyle("Kategorien", 2, Color.Yellow)
        ' Article 5 has no own style and category 2 had none, so the new category colour shows
        ' through.
        Assert.Equal(Color.Yellow.ToArgb, ArtikelFarbe(5).ToArgb)
    End Sub

    <Fact> Sub ZusammenVerkaufteArtikelRanksNeighbours()
        Artikel()
        RunSQL("insert into `buchVorgang-Artikel` (Nummer, Typ, ArtNr, Stk) values (801, 'AR', 1, 1), (801, 'AR', 2, 1), (801, 'AR', 5, 1)")
        ' Invoice 801 sold 1, 2 and 5 together, so article 1's neighbours are 2 and then 5.
        Assert.Equal({2, 5}, ZusammenVerkaufteArtikel(1))
    End Sub

    <Fact> Sub DeleteArtikelRemovesAnUnusedArticle()
        RunSQL("insert into grArtikel (ArtNr, Bezeichnung) values (9, 'Weg')")
        RunSQL("insert into `buchVorgang-Artikel` (Nummer, Typ, ArtNr, Stk) values (802, 'AR', 3, 2), (803, 'AR', 3, 1.5), (804, 'AN', 3, 7)")
        Assert.Equal(0D, CDec(AnzahlVerwendung(9)))
        ' Counts Stk 2 + 1.5 = 3.5 for article 3; the AN line's 7 is not counted.
        Assert.Equal(3.5D, CDec(AnzahlVerwendung(3)))
        Assert.True(DeleteArtikel(9, True))
        Assert.Null(FirstRow("select ArtNr from grArtikel where ArtNr=9"))
    End Sub

    <Fact> Sub MWSTSwitchesTo5AndBack()
        Artikel()
        ' Only Pizza mixes rates (10 and 20); every article in category 2 has 10.
        Assert.Equal("Pizza;", VerschiedeneMWSTProKategorie())
        ArtikelUmstellenAuf5ProzentMWST()
        ' The gross price stays and the net is recomputed at 5 percent: 11 / 1.05 = 10.4762.
        Assert.Equal(10.4762D, CDec(FirstRow("select PreisATS from grArtikel where ArtNr=1")))
        Assert.Equal(5D, CDec(FirstRow("select MWST from grArtikel where ArtNr=2")))
        Assert.True(VarValue_DefaultBool("REG_KASSE_MWST_5_PROZENT_AKTIV", False))
        ArtikelUmstellenAuf10ProzentMWST()
        Assert.Equal(20D, CDec(FirstRow("select MWST from grArtikel where ArtNr=2")))
        ' Article 2 gets its 20 percent back, and its net becomes 12 / 1.2 = 10.
        Assert.Equal(10D, CDec(FirstRow("select PreisATS from grArtikel where ArtNr=2")))
        Assert.False(VarValue_DefaultBool("REG_KASSE_MWST_5_PROZENT_AKTIV", True))
        RunSQL("update grArtikel set MWST=13 where ArtNr=2")
        ' Switching to 5 twice must not overwrite the remembered 13, which comes back on the
        ' switch to 10.
        ArtikelUmstellenAuf5ProzentMWST()
        ArtikelUmstellenAuf5ProzentMWST()
        ArtikelUmstellenAuf10ProzentMWST()
        Assert.Equal(13D, CDec(FirstRow("select MWST from grArtikel where ArtNr=2")))
    End Sub

    <Fact> Sub DescriptionsKeepTheLatest()
        Assert.Equal(1, InsertArtikelDescription(7, "alt", "me"))
        InsertArtikelDescription(7, "neu", "me")
        Assert.Equal("neu", LetzteArtikelDescription(7))
        ' Article 8 has no description, so Nothing is returned.
        Assert.Null(LetzteArtikelDescription(8))
    End Sub

    <Fact> Sub MD5StringHashIsUpperCaseHex()
        ' MD5 of "abc" is a standard test vector, here in upper-case hex.
        Assert.Equal("900150983CD24FB0D6963F7D28E17F72", MD5StringHash("abc"))
    End Sub
End Class
