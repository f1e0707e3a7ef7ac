' Keeps in-memory caches of the MySQL article table grArtikel and answers lookups from them: rows
' by article number, article numbers by EAN or barcode, colours, weights, pictures and usage
' counts. The module constructor fills the row, EAN, barcode and colour caches. Weights, pictures
' and usage counts are cached on first request. ResetCache empties every cache and raises
' ArtikelStammdatenGeaendert. Other helpers save product pictures under the article number, delete
' or deactivate articles, rebuild a weekly table of articles sold together, and switch all prices
' between 5 and 10 percent VAT. The 10 percent switch depends on the backup table that the 5
' percent switch creates.
Imports System.Drawing
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient

''' <summary>
''' Every cache is a module-level field shared by all callers. None of them is locked.
''' </summary>
Public Module ModuleArtikel
    'da gibt es caches...
    Private ArtikelDict As New Dictionary(Of Integer, DataRow)
    ''' <summary>
    ''' Maps each EAN to one article number, for active articles only. Rows arrive in ArtNr order
    ''' and a repeated EAN replaces the earlier entry, so the highest ArtNr wins.
    ''' </summary>
    Private ArtikelEANDict As New Dictionary(Of String, Integer)
    ''' <summary>
    ''' Filled only by ArtikelGewicht, one article at a time. FillCache does not fill it.
    ''' </summary>
    Private ArtikelGewichtDict As New Dictionary(Of Integer, Decimal)
    ''' <summary>
    ''' Can hold Nothing for articles without a picture file. ArtikelBild treats such an entry as a
    ''' miss and looks for the files again.
    ''' </summary>
    Private ArtikelBilderCache As New Dictionary(Of Integer, Image)
    ''' <summary>
    ''' Holds the colour per article, taken from the article style or else its category stylesheet.
    ''' </summary>
    Private ArtikelFarbeDictionary As New Dictionary(Of Integer, Color)
    ''' <summary>
    ''' Filled lazily by AnzahlVerwendung and emptied only by ResetCache, so a count can be older
    ''' than the sales table.
    ''' </summary>
    Private AnzahlVerwendungDictionary As New Dictionary(Of Integer, Decimal)
    ''' <summary>
    ''' Maps each barcode of an active article to its number. As with EANs, the highest ArtNr wins
    ''' on duplicates.
    ''' </summary>
    Private BarcodeDict As New Dictionary(Of String, Integer)

    ''' <summary>
    ''' Raised only from ResetCache.
    ''' </summary>
    Public Event ArtikelStammdatenGeaendert()

    ''' <summary>
    ''' A module's Sub New runs once, before the first use of any member. If loading fails, the
    ''' error is reported and the caches are emptied, so ArtikelColumn and ArtikelDataRow rebuild
    ''' the row cache on their next call.
    ''' </summary>
    Sub New()
        Try
            FillCache()
        Catch ex As Exception
            HandleAppError(ex, , True)
            ResetCache()
        End Try
    End Sub

    ''' <summary>
    ''' The row cache is built first. The EAN, barcode and colour caches each run their own query
    ''' and do not read it.
    ''' </summary>
    Private Sub FillCache()
        WriteDebug("FillCache")
        'Artikel laden (für schnelleren Zugriff)
        BuildArtikelCache()
        BuildArtikelEANCache()
        BuildArtikelBarcodeCache()
        BuildArtikelFarbeCache()
    End Sub

    ''' <summary>
    ''' Only ArtikelDict rebuilds itself when empty. The EAN and barcode dictionaries stay empty
    ''' until their Build methods run again. Until then, ArtNrByEAN queries the database on every
    ''' call.
    ''' </summary>
    Public Sub ResetCache()
        WriteDebug("ResetCache")
        ArtikelDict.Clear()
        ArtikelEANDict.Clear()
        ArtikelGewichtDict.Clear()
        ArtikelBilderCache.Clear()
        ArtikelFarbeDictionary.Clear()
        AnzahlVerwendungDictionary.Clear()
        BarcodeDict.Clear()

        RaiseEvent ArtikelStammdatenGeaendert()
    End Sub

    ''' <summary>
    ''' Returns the dictionary itself, so a later BuildArtikelBarcodeCache clears and refills what
    ''' the caller holds.
    ''' </summary>
    Public Function GetBarcodeBarcodeDict() As Dictionary(Of String, Integer)
        Return BarcodeDict
    End Function

    ''' <summary>
    ''' Every article row is kept, whether active or not. Each row is keyed by its ArtNr converted
    ''' to Integer.
    ''' </summary>
    Public Sub BuildArtikelCache()
        WriteDebug("BuildArtikelCache")
        Dim dt As DataTable = OpenRecordsetInMemory("select * from grArtikel order by ArtNr")
        ArtikelDict.Clear()
        For Each dr As DataRow In dt.Rows
            ArtikelDict.Add(dr.Item("ArtNr"), dr)
        Next
    End Sub

    ''' <summary>
    ''' Example: if articles 5 and 9 share an EAN, the entry for 5 is removed and the EAN then maps
    ''' to 9.
    ''' </summary>
    Public Sub BuildArtikelEANCache()
        WriteDebug("BuildArtikelEANCache")
        Dim eandt As DataTable = OpenRecordsetInMemory("select EAN, ArtNr from grArtikel where EAN is not null and produktAktiv<>0 order by ArtNr")
        ArtikelEANDict.Clear()
        For Each dr As DataRow In eandt.Rows
            If Not IsDBNull(dr.Item("EAN")) Then
                If ArtikelEANDict.ContainsKey(dr.Item("EAN")) Then
                    ArtikelEANDict.Remove(dr.Item("EAN"))
                End If
                ' Add would throw on an existing key, which is why the earlier entry is removed
                ' first.
                ArtikelEANDict.Add(dr.Item("EAN"), dr.Item("ArtNr"))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Works the same way as the EAN cache, using the Barcode column.
    ''' </summary>
    Public Sub BuildArtikelBarcodeCache()
        WriteDebug("BuildArtikelBarcodeCache")
        Dim barcodedt As DataTable = OpenRecordsetInMemory("select Barcode, ArtNr from grArtikel where Barcode is not null and produktAktiv<>0 order by ArtNr")
        BarcodeDict.Clear()
        For Each dr As DataRow In barcodedt.Rows
            If Not IsDBNull(dr.Item("Barcode")) Then
                If BarcodeDict.ContainsKey(dr.Item("Barcode")) Then
                    BarcodeDict.Remove(dr.Item("Barcode"))
                End If
                BarcodeDict.Add(dr.Item("Barcode"), dr.Item("ArtNr"))
            End If
        Next
    End Sub

    ''' <summary>
    ''' The article's own style overrides its category stylesheet through ifnull. Articles without a
    ''' matching category get no entry and are looked up later by ArtikelFarbe.
    ''' </summary>
    Public Sub BuildArtikelFarbeCache()
        WriteDebug("BuildArtikelFarbeCache")
        Dim colordt As DataTable
        Using cmd As New MySqlCommand("select ArtNr, ifnull(a.style, k.Stylesheet) as stylesheet from `grArtikel-Kategorien` k, grArtikel a where k.artkatnr = a.artkatnr")
            colordt = OpenRecordsetInMemoryWithNewConnection(cmd)

            ArtikelFarbeDictionary.Clear()
            For Each dr As DataRow In colordt.Rows
                ' FarbeVonStylesheet turns the stored integer into a Color and never throws, so a
                ' bad value does not stop the loop.
                ArtikelFarbeDictionary.Add(dr.Item("ArtNr"), FarbeVonStylesheet(dr.Item("stylesheet")))
            Next
        End Using
    End Sub

    ''' <summary>
    ''' The fallback query has no active filter, so it also finds inactive articles and EANs added
    ''' since the cache was built. Its result is not cached. Returns 0 when nothing numeric is
    ''' found.
    ''' </summary>
    Public Function ArtNrByEAN(EAN As String) As Integer
        If ArtikelEANDict.ContainsKey(EAN) Then
            Return ArtikelEANDict(EAN)
        Else
            Using cmd As New MySqlCommand("select ArtNr from grArtikel where EAN=@EAN")
                cmd.Parameters.AddWithValue("EAN", EAN)
                Dim objArtNr = FirstRow(cmd)
                If IsNumeric(objArtNr) Then
                    Return objArtNr
                Else
                    Return 0
                End If
            End Using
        End If
    End Function

    ''' <summary>
    ''' Goes through IntraSellContext instead of ArtikelDict.
    ''' </summary>
    Public Function ArtikelBezeichnungEF(ArtNr As Integer) As String
        Dim obj = IntraSellContext.Artikeln.Find(ArtNr)
        If obj IsNot Nothing Then
            Return obj.Bezeichnung
        Else
            Return "n/a"
        End If
    End Function

    Public Function ArtikelBezeichnung(ArtNr As Integer) As String
        Return ArtikelColumn(ArtNr, "Bezeichnung")
    End Function

    ''' <summary>
    ''' Rebuilds the row cache when it is empty. An unknown article gives the string "n/a" instead
    ''' of Nothing, and a database NULL comes back as DBNull. An unknown column name throws from the
    ''' DataRow indexer.
    ''' </summary>
    Public Function ArtikelColumn(ArtNr As Integer, columnName As String) As Object
        If ArtikelDict.Count = 0 Then BuildArtikelCache()
        If ArtikelDict.ContainsKey(ArtNr) Then
            Return ArtikelDict(ArtNr)(columnName)
        End If
        Return "n/a"
    End Function

    ''' <summary>
    ''' Same lookup as ArtikelColumn, but returns Nothing for an unknown article.
    ''' </summary>
    Public Function ArtikelDataRow(ArtNr As Integer) As Data.DataRow
        If ArtikelDict.Count = 0 Then BuildArtikelCache()

        If ArtikelDict.ContainsKey(ArtNr) Then
            Return ArtikelDict(ArtNr)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The weight is the article's stored Gewicht plus, for a set, the sum of Stk times each
    ''' component's weight, found by calling itself. Example: a set with 2 of a 0.5 part, 1 of a 1.2
    ''' part and a stored 0.1 gives 2*0.5 + 1.2 + 0.1 = 2.3.
    ''' </summary>
    Public Function ArtikelGewicht(ArtNr As Integer) As Decimal
        Dim Result As Decimal
        Try

            If ArtikelGewichtDict.ContainsKey(ArtNr) Then
                Result = ArtikelGewichtDict.Item(ArtNr)
            Else
                ' An unknown ArtNr yields "n/a", which cannot be cast to Boolean. It throws here
                ' and ends as 0, which is not cached, so the next call tries again. A NULL
                ' SetArtikel counts as no set.
                Dim IstSetArt As Boolean = NVL(ArtikelColumn(ArtNr, "SetArtikel"), False)

                Dim ErrechnetesGewicht As Decimal = 0
                If IstSetArt Then
                    Dim SetArt As Data.DataTable = SetArtikel(ArtNr)
                    For Each row In SetArt.Rows
                        ' Each component's weight is cached by its own call, so components shared
                        ' between sets are computed once.
                        ErrechnetesGewicht += row("Stk") * ArtikelGewicht(row("UnterArtNr"))
                    Next
                End If

                ' A NULL or non-numeric Gewicht adds nothing, so a set without its own weight is
                ' just the sum of its components.
                Dim storedGewicht = ArtikelColumn(ArtNr, "Gewicht")

                Result = ErrechnetesGewicht
                If IsNumeric(storedGewicht) Then
                    Result += storedGewicht
                End If
                ' The result is cached only when all steps succeed. The Catch below returns 0
                ' without caching.
                ArtikelGewichtDict.Add(ArtNr, Result)
            End If
        Catch ex As Exception
            Result = 0
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Only rows with a component number are returned. ArtNr is an Integer, so it is appended as
    ''' plain digits.
    ''' </summary>
    Public Function SetArtikel(ArtNr As Integer) As DataTable
        Dim Query As String = "select UnterArtNr, Stk from buchSetArtikel where UnterArtNr is not null and ArtNr=" & ArtNr

        Return OpenRecordsetInMemory(Query)
    End Function

    'http://www.codeproject.com/Articles/6221/MD5-String-and-File-Hash-in
    Public Function MD5StringHash(ByVal strString As String) As String

        ' Hashes the ASCII bytes of the string with MD5. Each of the 16 hash bytes becomes two
        ' uppercase hex digits, giving a 32-character string.
        Dim objMD5 As New MD5CryptoServiceProvider()
        Dim arrData() As Byte
        Dim arrHash() As Byte
        Dim i As Integer
        Dim strTmp As String
        Dim strReturn As String = ""

        ' first convert the string to bytes (using ASCII encoding)
        arrData = Encoding.ASCII.GetBytes(strString)

        ' hash contents of this byte array
        arrHash = objMD5.ComputeHash(arrData)

        ' loop through hash returned and format each byte
        For i = 0 To arrHash.Length - 1
            ' format each one as a hexadecimal string
            strTmp = Hex(arrHash(i))
            ' Hex drops leading zeros. A byte of 10 gives "A", which is padded to "0A" so every
            ' byte takes two characters.
            If Len(strTmp) = 1 Then
                strTmp = "0" & strTmp
            End If
            strReturn &= strTmp
        Next

        Return strReturn

    End Function

    ''' <summary>
    ''' Uses the ARTIKEL_BILDER_VERZEICHNIS setting, or else produktbilder under the data path. The
    ''' trailing backslash lets callers append the file name directly.
    ''' </summary>
    Public Function GetARTIKEL_BILDER_VERZEICHNIS() As String
        Dim result As String = VarValue_Default("ARTIKEL_BILDER_VERZEICHNIS", ClassSettings.GetDataPath & "produktbilder")
        If Not result.EndsWith("\") Then result &= "\"
        Return result
    End Function

    ''' <summary>
    ''' Shows the chosen file and copies it into the picture folder as the article number plus the
    ''' original extension. Example: article 42 and foto.png become 42.png. The new path is stored
    ''' in grArtikel.picture and returned. An empty photo or any error returns vbNullString.
    ''' </summary>
    Public Function BildLaden(ArtNr As Integer, photo As String, ByRef PictureBoxProduktBild As PictureBox) As String
        Try
            If photo <> "" Then
                Dim bm As New Bitmap(photo)
                PictureBoxProduktBild.BackgroundImage = bm
                If Not Directory.Exists(GetARTIKEL_BILDER_VERZEICHNIS) Then
                    Directory.CreateDirectory(GetARTIKEL_BILDER_VERZEICHNIS)
                End If
                Dim picFileName As String = GetARTIKEL_BILDER_VERZEICHNIS() & ArtNr & Path.GetExtension(photo)
                ' The new file replaces only a file with the same extension. The cached bitmap
                ' holds that file open, so it is released first and ArtikelBild loads the new one.
                If ArtikelBilderCache.ContainsKey(ArtNr) AndAlso ArtikelBilderCache(ArtNr) IsNot Nothing Then ArtikelBilderCache(ArtNr).Dispose()
                ArtikelBilderCache.Remove(ArtNr)
                ' File.Copy without overwrite fails on an existing target, so any old file of that
                ' name is deleted first. File.Delete does not throw when the file is missing.
                File.Delete(picFileName)
                File.Copy(photo, picFileName)

                Dim cmd As New MySqlCommand("update grArtikel set picture = @Picture where artnr = @ArtNr")
                cmd.Parameters.AddWithValue("Picture", picFileName)
                cmd.Parameters.AddWithValue("ArtNr", ArtNr)
                ' The path in the table is the copy in the picture folder, not the file the user
                ' picked.
                RunSQL(cmd)

                Return picFileName
            End If

            Return vbNullString 'und löschen?
        Catch ex As Exception
            HandleAppError(ex)
            Return vbNullString
        End Try
    End Function

    'Implementierung für Workaround für solche Artikel, wenn wir das Bild dazu nicht haben.
    'Diesen Code kopieren für die Anwender-Implementierung
    Public Sub BildLadenDialog(ByRef artikelRow As Object, ByRef PictureBoxProduktBild As Windows.Forms.PictureBox)
        ' artikelRow is late-bound. Any object with ArtNr and Picture members works.
        Try
            Dim dlg As New OpenFileDialog
            dlg.Filter = "all files (*.*)|*.*|jpg files (*.jpg)|*.jpg|png files (*.png)|*.png"
            dlg.Title = "Bitte Produkt Bild wählen"
            If dlg.ShowDialog() <> DialogResult.OK Then Exit Sub

            Dim photo As String = dlg.FileName
            Dim artnr As Integer = 0
            Try
                ' If reading ArtNr throws, the row is taken as not yet saved, and the user is told
                ' to save it first.
                artnr = artikelRow.ArtNr
            Catch ex As Exception
                MsgBox("Bitte zuerst Artikel speichern!")
                Exit Sub
            End Try

            ' The row's Picture gets the copied path, or vbNullString if loading failed.
            artikelRow.Picture = BildLaden(artnr, photo, PictureBoxProduktBild)
        Catch ex As Exception
            HandleAppError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shows an article's picture, called on every selection change. It uses the cache when
    ''' possible. Otherwise it tries jpg, jpeg, png and gif in that order, and the first file found
    ''' wins.
    ''' </summary>
    Public Sub ArtikelBild(ArtNr As Integer, ByRef PictureBoxProduktBild As Windows.Forms.Control)
        Try

            'Schnelles Bild (wird immer aufgerufen beim selectionschanged) -> Cachen
            If ArtikelBilderCache.ContainsKey(ArtNr) Then
                If ArtikelBilderCache(ArtNr) IsNot Nothing Then
                    PictureBoxProduktBild.BackgroundImage = ArtikelBilderCache(ArtNr)
                    Exit Sub
                End If
            End If

            Dim fileNameJPG As String = GetARTIKEL_BILDER_VERZEICHNIS() & ArtNr & ".jpg"
            Dim fileNameJPEG As String = GetARTIKEL_BILDER_VERZEICHNIS() & ArtNr & ".jpeg"
            Dim fileNamePNG As String = GetARTIKEL_BILDER_VERZEICHNIS() & ArtNr & ".png"
            Dim fileNameGIF As String = GetARTIKEL_BILDER_VERZEICHNIS() & ArtNr & ".gif"
            If File.Exists(fileNameJPG) Then
                PictureBoxProduktBild.BackgroundImage = New Bitmap(fileNameJPG)
            ElseIf File.Exists(fileNameJPEG) Then
                PictureBoxProduktBild.BackgroundImage = New Bitmap(fileNameJPEG)
            ElseIf File.Exists(fileNamePNG) Then
                PictureBoxProduktBild.BackgroundImage = New Bitmap(fileNamePNG)
            ElseIf File.Exists(fileNameGIF) Then
                PictureBoxProduktBild.BackgroundImage = New Bitmap(fileNameGIF)
            Else
                ' With no file found, the picture is cleared. Nothing is cached, so the next call
                ' looks for the files again.
                PictureBoxProduktBild.BackgroundImage = Nothing
            End If

            ' Removing first avoids a duplicate-key error when a Nothing entry is already cached.
            ArtikelBilderCache.Remove(ArtNr)
            ArtikelBilderCache.Add(ArtNr, PictureBoxProduktBild.BackgroundImage)
        Catch ex As Exception
            HandleAppError(ex, , True)
        End Try
    End Sub

    ''' <summary>
    ''' Finds categories whose articles use more than one VAT rate. Returns their names, each
    ''' followed by ";", for example "Drinks;Food;". Returns an empty string when none are found.
    ''' </summary>
    Public Function VerschiedeneMWSTProKategorie() As String
        Dim sql As String = "select a.artkatnr, k.Name, count(distinct mwst) from  grartikel a , `grartikel-kategorien` k " &
                            " where a.artkatnr = k.artkatnr " &
                            " group by artkatnr " &
                            " having count(distinct mwst)  > 1"

        Dim dt As DataTable = OpenRecordsetInMemory(sql)

        Dim result As New StringBuilder
        For Each dr As DataRow In dt.Rows
            result.Append(dr.Item("Name") & ";")
        Next
        Return result.ToString
    End Function

    ''' <summary>
    ''' On a cache miss, runs a single-article query on its own connection. Any error gives
    ''' AliceBlue. The result is cached either way, so a failed lookup is not retried until the
    ''' colour cache is cleared.
    ''' </summary>
    Public Function ArtikelFarbe(ArtNr As Integer) As Color
        Dim farbe As Color
        Try
            If ArtikelFarbeDictionary.ContainsKey(ArtNr) Then
                Return ArtikelFarbeDictionary.Item(ArtNr)
            End If

            Using cmd As New MySqlCommand("select ifnull(a.style, k.Stylesheet) as stylesheet from `grArtikel-Kategorien` k, grArtikel a where k.artkatnr = a.artkatnr and a.artnr=@ArtNr")
                cmd.Parameters.AddWithValue("ArtNr", ArtNr)
                cmd.Connection = New MySqlConnection With {.ConnectionString = CurrentDB.ConnectionString}


                Dim style = FirstRow(cmd)
                farbe = FarbeVonStylesheet(style)

                cmd.Connection.Close()
            End Using
        Catch ex As Exception
            farbe = Color.AliceBlue
        End Try

        ArtikelFarbeDictionary.Add(ArtNr, farbe)
        Return farbe
    End Function

    ''' <summary>
    ''' Styles are stored as ARGB integers, the same value UpdateStyle writes with ToArgb, so a
    ''' saved colour reads back unchanged. Non-numeric input gives the near-white (253,253,253).
    ''' </summary>
    Public Function FarbeVonStylesheet(style As Object) As Color
        Dim farbe = Color.FromArgb(253, 253, 253)
        Try
            If IsNumeric(style) Then
                farbe = Color.FromArgb(CInt(style))
                'Hack wegen alten Farben - auf Weis stellen
                If farbe.ToArgb = 0 Then
                    farbe = Color.White
                End If
            End If
        Catch ex As Exception
        End Try
        Return farbe
    End Function

    ''' <summary>
    ''' When typ is "Kategorien", artnr is used as a category number. Many articles can inherit a
    ''' category stylesheet, so the whole colour cache is cleared. For a single article, only its
    ''' entry is removed.
    ''' </summary>
    Public Sub UpdateStyle(typ As String, artnr As Integer, clr As Color)
        Dim cmd As MySqlCommand
        If typ = "Kategorien" Then
            cmd = New MySqlCommand("update `grArtikel-Kategorien` set Stylesheet=@Style where ArtKatNr=@ArtKatNr")
            cmd.Parameters.AddWithValue("Style", clr.ToArgb)
            cmd.Parameters.AddWithValue("ArtKatNr", artnr)
            ArtikelFarbeDictionary.Clear()
        Else
            cmd = New MySqlCommand("update grArtikel set Style=@Style where ArtNr=@ArtNr")
            cmd.Parameters.AddWithValue("Style", clr.ToArgb)
            cmd.Parameters.AddWithValue("ArtNr", artnr)
            ArtikelFarbeDictionary.Remove(artnr)
        End If
        RunSQL(cmd)
    End Sub

    ''' <summary>
    ''' Refreshes the co-sales table if needed, then returns the partners of ArtNr with the highest
    ''' score first. On an error the list is returned empty or partly filled.
    ''' </summary>
    Public Function ZusammenVerkaufteArtikel(ArtNr As Integer) As List(Of Integer)
        Dim Result As New List(Of Integer)
        Try
            TabelleErstellenZusammenVerkaufteArtikel()

            Dim sql As String = "select artnr2 from vZusammenVerkaufteArtikel" &
                                " where artnr1 = @ArtNr" &
                                " order by punkte desc "

            Dim cmd As New MySqlCommand(sql)
            cmd.Parameters.AddWithValue("ArtNr", ArtNr)
            Dim dt As DataTable = OpenRecordsetInMemoryWithNewConnection(cmd)

            For Each dr As DataRow In dt.Rows
                Result.Add(dr.Item("artnr2"))
            Next
        Catch ex As Exception
            HandleAppError(ex, "ZusammenVerkaufteArtikel", True)
        End Try
        Return Result
    End Function

    Private Sub TabelleErstellenZusammenVerkaufteArtikel()
        'Eine Datenspeicherung ist notwendig, da die Selects zu aufwendig sind und z.B. bei der Kassa alle Artikel combobox eingelesen werden!

        'Ansonsten ist wartung der Tabelle kein Problem, aber doch etwas lame.

        Dim con2 As New MySqlConnection
        con2.ConnectionString = CurrentDB.ConnectionString

        Dim Setting As String = "ZUSAMMENGEKAUFT_TABELLE_ANGELEGT_AM"
        Dim sqlDrop As New MySqlCommand("drop table IF EXISTS vZusammenVerkaufteArtikel", con2)
        Dim sqlCreate As New MySqlCommand("create table vZusammenVerkaufteArtikel as " &
                        " select artnr1, artnr2, sum(11-t.abstand) as punkte from" &
                        " (select a.Nummer, a.ArtNr as artnr1, b.Artnr as artnr2, b.ID-a.ID  as abstand" &
                        " from  `buchvorgang-artikel` a, `buchvorgang-artikel` b         where a.Nummer = b.Nummer And a.typ = b.Typ and a.ID <> b.Id  and a.artnr <> b.artnr" &
                        " and b.ID-a.ID > 0 and b.ID-a.ID < 10) t" &
                        " group by t.artnr1, t.artnr2 order by punkte desc", con2)
        ' The index on ArtNr1 supports the where artnr1 lookup in ZusammenVerkaufteArtikel.
        Dim sqlAddIndex As New MySqlCommand("ALTER TABLE vZusammenVerkaufteArtikel ADD INDEX `IndexArtNr` (`ArtNr1`)", con2)

        Dim Rebuild As Boolean = False
        If Not ExistsVarValue(Setting) Then
            Rebuild = True
        Else
            'wenns schon älter als 7 Tage ist, neu aufsetzen
            If CDate(VarValue(Setting)).AddDays(7) < Now Then
                Rebuild = True
            End If
        End If
        If Rebuild Then
            RunSQL(sqlDrop)
            RunSQL(sqlCreate)
            RunSQL(sqlAddIndex)
            ' The timestamp is written only after drop, create and index have run, in that order.
            SetVarValue(Setting, Now.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Asks for confirmation unless silent. An article that has been sold is deactivated, online as
    ''' well, instead of deleted, after a second prompt that appears even when silent. Returns True
    ''' when it deletes or deactivates.
    ''' </summary>
    Public Function DeleteArtikel(ArtNr As Integer, Optional silent As Boolean = False) As Boolean
        'verwendet --> sperren
        Try
            If Not silent Then
                If MessageBox.Show("Artikel löschen?", "Löschen?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                    Return False
                End If
            End If

            ' Counts only lines of type 'AR'. Other document types do not block deletion.
            Dim verwendung As Object = AnzahlVerwendung(ArtNr)
            If IsNumeric(verwendung) AndAlso CInt(verwendung) > 0 Then
                If MessageBox.Show("Artikel bereits in einem Vorgang verwendet. Löschung nicht möglich! Möchten Sie als nicht 'aktiv' setzen.", "Deaktivieren?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    Dim cmdDe As New MySqlCommand("update   grArtikel set ProduktAktiv = false, ProduktAktivOnline = false where ArtNr=@ArtNr")
                    cmdDe.Parameters.AddWithValue("ArtNr", ArtNr)
                    RunSQL(cmdDe)
                    Return True
                Else
                    Return False
                End If
            Else
                Dim cmd As New MySqlCommand("delete from grArtikel where ArtNr=@ArtNr")
                cmd.Parameters.AddWithValue("ArtNr", ArtNr)
                RunSQL(cmd)
                Return True
            End If

        Catch ex As Exception
            HandleAppError(ex)
        Finally
            ' ResetAll runs on every exit path, including the early Return False after a declined
            ' prompt.
            ResetAll()
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Returns Object, but the value is always a Decimal from AnzahlVerwendungNoCache.
    ''' </summary>
    Public Function AnzahlVerwendung(ArtNr As Integer) As Object
        If AnzahlVerwendungDictionary.ContainsKey(ArtNr) Then
            Return AnzahlVerwendungDictionary.Item(ArtNr)
        End If

        Dim val As Decimal = AnzahlVerwendungNoCache(ArtNr)
        AnzahlVerwendungDictionary.Add(ArtNr, val)
        Return val
    End Function

    ''' <summary>
    ''' The sum of Stk over 'AR' lines. When there are no lines the SQL sum is NULL, which gives 0.
    ''' </summary>
    Public Function AnzahlVerwendungNoCache(ArtNr As Integer) As Decimal
        Dim cmd As New MySqlCommand("select sum(Stk) from `buchVorgang-Artikel` where ArtNr=@ArtNr and Typ='AR'")
        cmd.Parameters.AddWithValue("ArtNr", ArtNr)
        Dim verwendung As Object = FirstRow(cmd)
        If IsNumeric(verwendung) Then
            Return verwendung
        End If
        Return 0
    End Function


    Public Sub ArtikelUmstellenAuf5ProzentMWST()
        Try
            ' The backup keeps the rates the 10 percent switch restores. A backup from an earlier
            ' switch is dropped first; while 5 percent is active, the backup stays and creation fails.
            If Not VarValue_DefaultBool("REG_KASSE_MWST_5_PROZENT_AKTIV", False) Then RunSQL("DROP TABLE IF EXISTS grArtikel_vor_mwst5")
            RunSQL("CREATE TABLE grArtikel_vor_mwst5 AS SELECT * FROM grartikel;")
        Catch ex As Exception
            HandleAppError(ex, , True)
        End Try

        ' The gross price stays fixed and the net price is derived from it. Example: gross 10.50
        ' becomes net 10.50 / 1.05 = 10.0000.
        RunSQL("UPDATE grartikel a SET a.MWST = 5 , a.PreisATS = round(a.PreisATS_Brutto / 1.05,4)")

        SetVarValue("REG_KASSE_MWST_5_PROZENT_AKTIV", True)
    End Sub

    Public Sub ArtikelUmstellenAuf10ProzentMWST()
        ' Restores each article's rate from the backup by ArtNr. Articles added after the backup
        ' keep 5 until the next statement.
        RunSQL("UPDATE grartikel a, grartikel_vor_mwst5 b SET a.MWST = b.MWST WHERE a.ArtNr = b.artnr")

        ' Every rate still at 5 becomes 10, including articles whose backup rate was 5.
        RunSQL("UPDATE grartikel a set MWST=10 where MWST=5")

        ' Runs after the rates are restored, so each net price uses its article's own rate.
        ' Example: gross 11.00 at 10 percent gives 11*100/110 = 10.0000.
        RunSQL("UPDATE grartikel a SET a.PreisATS = round(a.PreisATS_Brutto *100/ (100 + a.MWST), 4)")

        SetVarValue("REG_KASSE_MWST_5_PROZENT_AKTIV", False)
    End Sub

    ''' <summary>
    ''' Runs on CurrentDB directly and returns the number of rows inserted.
    ''' </summary>
    Public Function InsertArtikelDescription(artnr As Integer, description As String, autor As String) As Integer
        Dim cmd As New MySqlCommand("insert into `grartikel-htmlinfo` (ArtNr, Description, Autor) values(@ArtNr, @Description, @Autor) ")
        cmd.Connection = CurrentDB
        cmd.Parameters.AddWithValue("ArtNr", artnr)
        cmd.Parameters.AddWithValue("Description", description)
        cmd.Parameters.AddWithValue("Autor", autor)
        Return cmd.ExecuteNonQuery
    End Function

    Public Function LetzteArtikelDescription(artnr As Integer) As String
        ' The highest InfoId comes first, and ExecuteScalar takes its Description. A NULL
        ' description becomes an empty string.
        Dim cmd As New MySqlCommand("select Description from `grartikel-htmlinfo` where artnr=@ArtNr order by InfoId desc")
        cmd.Connection = CurrentDB
        cmd.Parameters.AddWithValue("ArtNr", artnr)
        Dim description As Object = cmd.ExecuteScalar
        If IsDBNull(description) Then
            Return ""
        Else
            Return description
        End If
    End Function

End Module
