''' <summary>
''' Reads and writes rows of buchVorgang, keyed by Typ and Nummer, together with their rows in
''' buchVorgang-Artikel and buchVorgaengeEigenschaften, over the shared connection CurrentDB through
''' the helpers RunSQL, FirstRow and OpenRecordsetInMemory. ConvertFromTo copies one Vorgang into a
''' new one of another type, takes the new number from GetNewVorgangNummer, copies the header, lines
''' and properties, and links source and target through Woher and Wohin. ConvertFromToCheck tests
''' whether such a copy already exists. SetSummeVorgang recomputes totals from the article lines and
''' hands them to SetSummeVorgangUpdate and, when currency conversion is enabled, to
''' SetSummeVorgangWaehrung.
''' </summary>
Public Class IntraSellVorgang
    Implements IDisposable

    Public Sub Init(connString As String)
        ' CurrentDB receives connString only when it is not already open; an open connection is
        ' kept as it is, and the argument is ignored.
        If Not CurrentDB.State = ConnectionState.Open Then
            CurrentDB.ConnectionString = connString
            ConnOpen(CurrentDB.ConnectionString)
        End If
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean  ' To detect redundant calls

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                ' The class holds no connection of its own; disposing it makes the same ConnClose
                ' call that IntraSellConn.CloseConn makes.
                ConnClose()
            End If
            disposedValue = True
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

    Public Sub AddVorgangEigenschaft(Vorgangtyp As String, VorgangNummer As Integer, Eigenschaft As String, Wert As String)
        Dim sql As String
        ' The name is cut to 50 characters and the value to 255, so a 300-character value keeps
        ' its first 255. A Nothing name or value throws at the Length check.
        If Eigenschaft.Length > 50 Then
            Eigenschaft = Eigenschaft.Substring(0, 50)

        End If
        If Wert.Length > 255 Then
            Wert = Wert.Substring(0, 255)

        End If
        sql = "INSERT INTO buchVorgaengeEigenschaften ( VorgangTyp, Nummer, Name, [Value] ) values (@Vorgangtyp , @VorgangNummer, @Eigenschaft, @Wert)"
        Using cmd = New MySql.Data.MySqlClient.MySqlCommand(sql)
            cmd.Parameters.AddWithValue("Vorgangtyp", Vorgangtyp)
            cmd.Parameters.AddWithValue("VorgangNummer", VorgangNummer)
            cmd.Parameters.AddWithValue("Eigenschaft", Eigenschaft)
            cmd.Parameters.AddWithValue("Wert", Wert)
            RunSQL(cmd)
        End Using
    End Sub
    Public Sub SetVorgangEigenschaft(Vorgangtyp As String, VorgangNummer As Integer, Name As String, Value As String)
        Dim sql As String
        ' Unlike AddVorgangEigenschaft, missing input returns silently: a Nothing type, name or
        ' value, or a number of 0. It then runs the same INSERT and does not update an existing
        ' row.
        If Vorgangtyp Is Nothing Then
            Exit Sub
        End If
        If VorgangNummer = 0 Then
            Exit Sub
        End If
        If Name Is Nothing Then
            Exit Sub
        End If
        If Value Is Nothing Then
            Exit Sub
        End If
        If Name.Length > 50 Then
            Name = Name.Substring(0, 50)
        End If
        If Value.Length > 255 Then
            Value = Value.Substring(0, 255)
        End If
        sql = "INSERT INTO buchVorgaengeEigenschaften ( VorgangTyp, Nummer, Name, [Value] ) " &
                    "VALUES(@Vorgangtyp, @VorgangNummer, @Name, @Value) "
        Using cmd = New MySql.Data.MySqlClient.MySqlCommand(sql)
            cmd.Parameters.AddWithValue("Vorgangtyp", Vorgangtyp)
            cmd.Parameters.AddWithValue("VorgangNummer", VorgangNummer)
            cmd.Parameters.AddWithValue("Name", Name)
            cmd.Parameters.AddWithValue("Value", Value)
            RunSQL(cmd)
        End Using
    End Sub

    Public Function GetVorgangEigenschaft(Vorgangtyp As String, VorgangNummer As Integer, Name As String) As Object
        Dim sql As String

        sql = "select [Value] from buchVorgaengeEigenschaften  " &
               "WHERE VorgangTyp = @Vorgangtyp and Nummer = @VorgangNummer and Name = @Name"
        Dim cmd As New MySql.Data.MySqlClient.MySqlCommand(sql)
        cmd.Parameters.AddWithValue("Vorgangtyp", Vorgangtyp)
        cmd.Parameters.AddWithValue("VorgangNummer", VorgangNummer)
        cmd.Parameters.AddWithValue("Name", Name)
        ' The raw first value is returned as Object, and callers convert it themselves.
        Return FirstRow(cmd)
    End Function

    Public Sub SetVorgangDatum(VorgangTyp As String, VorgangNummer As Integer, Datum As Date)
        Dim sql As String

        sql = "update buchVorgang " _
                  & " set Datum = @Datum " _
                  & " where Nummer = @Nummer and Typ = @Typ"
        ' Matches a single Vorgang by both Nummer and Typ, because a number alone can repeat
        ' across types.
        Using cmd = New MySql.Data.MySqlClient.MySqlCommand(sql)
            cmd.Parameters.AddWithValue("Datum", Datum)
            cmd.Parameters.AddWithValue("Nummer", VorgangNummer)
            cmd.Parameters.AddWithValue("Typ", VorgangTyp)
            RunSQL(cmd)
        End Using


    End Sub

    Public Sub SetVorgangStatus(VorgangTyp As String, VorgangNummer As Integer, Status As String)
        Dim sql As String
        WriteDebug(String.Format("SetVorgangStatus {0} für {1}-{2} ", Status, VorgangTyp, VorgangNummer))

        sql = "update buchVorgang " _
                  & " set Status = @Status " _
                  & " where Nummer = @Nummer and Typ = @Typ"
        Using cmd = New MySql.Data.MySqlClient.MySqlCommand(sql)
            cmd.Parameters.AddWithValue("Status", Status)
            cmd.Parameters.AddWithValue("Nummer", VorgangNummer)
            cmd.Parameters.AddWithValue("Typ", VorgangTyp)
            RunSQL(cmd)
        End Using


    End Sub

    Public Sub SetVorgangZustellzeit(VorgangTyp As String, VorgangNummer As Integer, Zustellzeit As Date)
        Dim sql As String

        sql = "update buchVorgang " _
                  & " set Zustellzeit = @Zustellzeit " _
                  & " where Nummer = @Nummer and Typ = @Typ"
        Using cmd = New MySql.Data.MySqlClient.MySqlCommand(sql)
            ' Zustellzeit is sent as text in day.month.year hour:minute:second form, not as a Date
            ' parameter like Datum in SetVorgangDatum.
            cmd.Parameters.AddWithValue("Zustellzeit", Format(Zustellzeit, "dd.MM.yyyy HH:mm:ss"))
            cmd.Parameters.AddWithValue("Nummer", VorgangNummer)
            cmd.Parameters.AddWithValue("Typ", VorgangTyp)
            RunSQL(cmd)
        End Using


    End Sub

    Public Sub SetVorgangZustellzeitBestaetigt(VorgangTyp As String, VorgangNummer As Integer, DatumStringMinuten As String)
        Dim sql As String
        ' A string of 50 characters or more is skipped without error and is not truncated. The
        ' stored value then stays unchanged.
        If DatumStringMinuten.Length < 50 Then
            sql = "update buchVorgang " _
                          & " set ZustellzeitBestaetigt = @ZustellzeitBestaetigt " _
                          & " where Nummer = @Nummer and Typ = @Typ"
            Using cmd = New MySql.Data.MySqlClient.MySqlCommand(sql)
                cmd.Parameters.AddWithValue("ZustellzeitBestaetigt", DatumStringMinuten)
                cmd.Parameters.AddWithValue("Nummer", VorgangNummer)
                cmd.Parameters.AddWithValue("Typ", VorgangTyp)
                RunSQL(cmd)
            End Using
        End If

    End Sub

    Public Sub SetSummeVorgangUpdateEF(ByVal VorgangTyp As String, ByVal VorgangNummer As Integer, ByVal Summe As Decimal, ByVal SummeBrutto As Decimal,
                                  ByVal SummeMWST As Decimal)

        ' Find takes the key values in the entity's key order, Nummer before Typ. When no row
        ' matches, Find returns Nothing and the next line throws. SaveChanges writes the three
        ' tracked changes together.
        Dim vorgang = IntraSellContext.Vorgaenge.Find(VorgangNummer, VorgangTyp)
        vorgang.Summe = Summe
        vorgang.SummeBrutto = SummeBrutto
        vorgang.SummeMWST = SummeMWST
        IntraSellContext.SaveChanges()


    End Sub

    Public Sub SetSummeVorgangUpdate(ByVal VorgangTyp As String, ByVal VorgangNummer As Integer, ByVal Summe As Decimal, ByVal SummeBrutto As Decimal,
                                  ByVal SummeMWST As Decimal, ByRef conn As MySql.Data.MySqlClient.MySqlConnection)
        Dim sql As String
        sql = "update buchVorgang " _
                  & " set Summe = @Summe ," _
                  & " SummeMWST = @SummeMWST ," _
                  & " SummeBrutto = @SummeBrutto" _
                  & " where Nummer = @Nummer and Typ = @Typ"
        Dim cmd As New MySql.Data.MySqlClient.MySqlCommand(sql)
        cmd.Parameters.AddWithValue("Summe", Summe)
        cmd.Parameters.AddWithValue("SummeMWST", SummeMWST)
        cmd.Parameters.AddWithValue("SummeBrutto", SummeBrutto)
        cmd.Parameters.AddWithValue("Nummer", VorgangNummer)
        cmd.Parameters.AddWithValue("Typ", VorgangTyp)
        ' The command is bound explicitly to the caller's connection, which SetSummeVorgang passes
        ' in, so the update goes over that connection.
        cmd.Connection = conn
        RunSQL(cmd)
    End Sub
    Public Sub ConvertFromToCheck(ByVal VorgangTypVon As String, ByVal VorgangTypNach As String, ByVal VorgangNummerVon As Integer)
        Dim strVorher As String
        ' The link key is the type code followed directly by the number, so "AU" and 1234 give
        ' "AU1234". ConvertFromTo writes this same form into Woher of the copy.
        strVorher = VorgangTypVon & VorgangNummerVon

        Dim sql = "SELECT Nummer FROM buchVorgang WHERE Typ=@Typ and woher=@Woher"
        Dim cmd As New MySql.Data.MySqlClient.MySqlCommand(sql)
        cmd.Parameters.AddWithValue("Typ", VorgangTypNach)
        cmd.Parameters.AddWithValue("Woher", strVorher)
        Dim nummer = FirstRow(cmd)
        ' A numeric Nummer means a target of type VorgangTypNach already points back to this
        ' source. The method throws, and returns normally when no such target exists.
        If IsNumeric(nummer) Then
            Dim strErr As String
            strErr = $"Vorgang bereits konvertiert nach Vorgang {VorgangTypNach}-{nummer}"
            Throw New Exception(strErr)
        End If
    End Sub

    ''' <summary>
    ''' Returns the new Vorgang number, or 0 when the source row does not exist. isStorno defaults
    ''' to True, so a caller must pass False to copy without negating the amounts and quantities.
    ''' When benutzeTransaktion is False, the caller is responsible for any transaction.
    ''' </summary>
    Public Function ConvertFromTo(ByVal VorgangTypVon As String, ByVal VorgangTypNach As String, ByVal VorgangNummerVon As Integer, ByVal NewKundNr As Integer, Optional silent As Boolean = False, Optional benutzeTransaktion As Boolean = True, Optional isStorno As Boolean = True) As Integer
        Dim trans As MySql.Data.MySqlClient.MySqlTransaction = Nothing
        Try
            If benutzeTransaktion Then
                ' The connection is closed and reopened so the transaction starts on a freshly
                ' opened CurrentDB.
                CurrentDB.Close()
                CurrentDB.Open()
                trans = CurrentDB.BeginTransaction
            End If

            Dim strVorher As String
            strVorher = VorgangTypVon & VorgangNummerVon
            Dim KundenNr As Integer

            ' VorgangNummerVon is an Integer, so concatenating it puts only digits into the SQL.
            ' The same holds for NewVorgangNummer and NewKundNr below.
            Dim sql As String = "select Kundnr from buchVorgang where nummer =" & VorgangNummerVon & " and Typ=@TypVon"
            Dim dt1 As DataTable

            Dim cmdKunde As New MySql.Data.MySqlClient.MySqlCommand(sql)
            cmdKunde.Parameters.AddWithValue("TypVon", VorgangTypVon)
            cmdKunde.Connection = CurrentDB
            dt1 = OpenRecordsetInMemory(cmdKunde)
            If dt1.Rows.Count > 0 Then
                ' KundenNr is kept only for the later comparison with NewKundNr, which decides
                ' whether KundNr2 is cleared.
                KundenNr = dt1.Rows(0)("Kundnr")
            Else
                ' The transaction begun above ends here too, or CurrentDB would stay inside it.
                If benutzeTransaktion Then trans.Rollback()
                Return 0
            End If

            ' The number is chosen from NewKundNr's number range, not the source customer's.
            Dim NewVorgangNummer = GetNewVorgangNummer(VorgangTypNach, NewKundNr)
            Dim strWohin As String = VorgangTypNach & NewVorgangNummer
            Dim strVorzeichen As String = ""
            If isStorno Then
                ' The prefix is placed before each copied column, so Summe 150.00 becomes
                ' -1*150.00 = -150.00 in the new header, and the same applies to SummeMWST,
                ' SummeBrutto and each line's Stk.
                strVorzeichen = "-1*"
            End If

            ' Only when converting into LAU from another type does LieferantNr take NewKundNr. The
            ' else branch copies the source LieferantNr.
            If VorgangTypNach = "LAU" AndAlso Not VorgangTypVon = "LAU" Then
                ' The copy gets the current timestamp as Datum, starts with Bezahlt, Ausgedruckt
                ' and abgeschlossen at 0, and records the source key in Woher. Wohin is not set,
                ' so the new row is not yet linked onward.
                sql = "INSERT INTO buchVorgang " &
                        "( Nummer, Typ, KundNr, Datum, MitarbeiterNr, LieferantNr, Notiz, Summe, " &
                        "Bezahlt, Ausgedruckt, abgeschlossen, ZahlungsBedingung, TransportMethode, Zahlungsmethode, " &
                        "KundNr2, Woher, SummeMWST, SummeBrutto, System, MandantNr, Zustellzeit, ZustellzeitBestaetigt, ExterneReferenz ) " &
                        " SELECT " & NewVorgangNummer & ", @TypNach , " & NewKundNr & ", CURRENT_TIMESTAMP, MitarbeiterNr, " & NewKundNr & ", Notiz, " &
                        strVorzeichen & "Summe, 0, 0, 0, ZahlungsBedingung, TransportMethode, Zahlungsmethode, KundNr2, " &
                        "@Woher, " & strVorzeichen & "SummeMWST, " & strVorzeichen & "SummeBrutto, System, MandantNr, Zustellzeit, ZustellzeitBestaetigt, ExterneReferenz " &
                        " FROM buchVorgang " &
                        " WHERE Typ=@TypVon and Nummer = " & VorgangNummerVon

            Else
                sql = "INSERT INTO buchVorgang " &
                        "( Nummer, Typ, KundNr, Datum, MitarbeiterNr, LieferantNr, Notiz, Summe, " &
                        "Bezahlt, Ausgedruckt, abgeschlossen, ZahlungsBedingung, TransportMethode, Zahlungsmethode, " &
                        "KundNr2, Woher, SummeMWST, SummeBrutto, System, MandantNr, Zustellzeit, ZustellzeitBestaetigt, ExterneReferenz) " &
                        " SELECT " & NewVorgangNummer & ", @TypNach , " & NewKundNr & ", CURRENT_TIMESTAMP, MitarbeiterNr, LieferantNr, Notiz, " &
                        strVorzeichen & "Summe, 0, 0, 0, ZahlungsBedingung, TransportMethode, Zahlungsmethode, KundNr2, " &
                        "@Woher, " & strVorzeichen & "SummeMWST, " & strVorzeichen & "SummeBrutto, System, MandantNr, Zustellzeit, ZustellzeitBestaetigt, ExterneReferenz " &
                        " FROM buchVorgang " &
                        " WHERE Typ=@TypVon and Nummer = " & VorgangNummerVon

            End If

            RunSQLVorgang(sql, VorgangTypVon, VorgangTypNach, strVorher, strWohin)

            ' Into LAU, Preis_Netto takes the source EKpreis. Only Stk is negated, e.g. 3 becomes
            ' -3, so the line totals follow the negated header.
            If VorgangTypNach = "LAU" AndAlso Not VorgangTypVon = "LAU" Then
                sql = "INSERT INTO [buchVorgang-Artikel]" &
                " ( Nummer, Typ, ArtNR, Preis_Netto, Stk, Preis_Brutto, MWST, MWSTSatz, " &
                "ArtikelIdentifikation, EKpreis, LieferantNr, Bezeichnung, Packung, Herkunft, Incoterm,  Spezifikation, Referenz )" &
                "  SELECT " & NewVorgangNummer & ", @TypNach, ArtNR, EKpreis, " & strVorzeichen & "Stk, Preis_Brutto, MWST, MWSTSatz, " &
                "ArtikelIdentifikation, EKpreis, LieferantNr, Bezeichnung, Packung, herkunft, Incoterm,  Spezifikation, Referenz " &
                "   FROM [buchVorgang-Artikel]" &
                " WHERE  Nummer=" & VorgangNummerVon & " and Typ=@TypVon"

            Else
                ' For every other conversion, Preis_Netto is copied unchanged from the source
                ' line.
                sql = "INSERT INTO [buchVorgang-Artikel]" &
                " ( Nummer, Typ, ArtNR, Preis_Netto, Stk, Preis_Brutto, MWST, MWSTSatz, " &
                "ArtikelIdentifikation, EKpreis, LieferantNr, Bezeichnung, Packung, herkunft, Incoterm,  Spezifikation, Referenz " &
                " )" &
                "  SELECT " & NewVorgangNummer & ", @TypNach, ArtNR, Preis_Netto, " & strVorzeichen & "Stk, Preis_Brutto, MWST, MWSTSatz, " &
                "ArtikelIdentifikation, EKpreis, LieferantNr, Bezeichnung, Packung, herkunft, Incoterm,  Spezifikation, Referenz " &
                "   FROM [buchVorgang-Artikel]" &
                " WHERE  Nummer=" & VorgangNummerVon & " and Typ=@TypVon"

            End If


            RunSQLVorgang(sql, VorgangTypVon, VorgangTypNach, strVorher, strWohin)

            ' All properties are copied except one named STORNO, so that marker never carries over
            ' to the new Vorgang.
            sql = "INSERT INTO buchVorgaengeEigenschaften " &
            "( VorgangTyp, Nummer, Name, [Value] ) " &
            "SELECT @TypNach, " & NewVorgangNummer & ", Name, [Value] " &
            " FROM buchVorgaengeEigenschaften " &
            " WHERE VorgangTyp=@TypVon " &
            " AND Nummer=" & VorgangNummerVon & " and name <> 'STORNO';"
            RunSQLVorgang(sql, VorgangTypVon, VorgangTypNach, strVorher, strWohin)


            ' The source now points to the target through Wohin, just as the target points back
            ' through Woher. ConvertFromToCheck relies on this link.
            sql = "UPDATE buchVorgang SET Wohin = @Wohin WHERE Typ=@TypVon and Nummer = " & VorgangNummerVon
            RunSQLVorgang(sql, VorgangTypVon, VorgangTypNach, strVorher, strWohin)
            ' MandantNr is replaced with the Mandant of NewKundNr's address. If ofAdressen has no
            ' row for that IDNR, the subquery yields NULL.
            sql = "UPDATE buchVorgang " &
                    " SET MandantNr = " &
                    "(select Mandant from ofAdressen where IDNR =  " & NewKundNr & ")" &
                    " WHERE Typ=@TypNach and Nummer = " & NewVorgangNummer
            RunSQLVorgang(sql, VorgangTypVon, VorgangTypNach, strVorher, strWohin)

            ' KundNr2 copied from the source is cleared when the copy goes to a different
            ' customer.
            If NewKundNr <> KundenNr Then
                sql = "UPDATE buchvorgang " &
                   " SET KundNr2 = null " &
                   " WHERE Typ=@TypNach and Nummer = " & NewVorgangNummer
                RunSQLVorgang(sql, VorgangTypVon, VorgangTypNach, strVorher, strWohin)
            End If

            If benutzeTransaktion Then
                trans.Commit()
            End If
            Return NewVorgangNummer
        Catch ex As Exception
            If Not silent Then
                ' Err.Description carries the message of the exception being handled.
                MsgBox("Die Transaktion wurde storniert!" & Err.Description, vbCritical)

            End If
            ' trans is still Nothing when reopening or beginning the transaction failed.
            If trans IsNot Nothing Then
                trans.Rollback()
            End If


            ' The original exception is rethrown after the rollback, so callers always see the
            ' failure, even in silent mode.
            Throw
        End Try

    End Function

    ''' <summary>
    ''' All four parameters are bound for every statement, although each SQL text uses only some of
    ''' them, so one helper serves every step of ConvertFromTo.
    ''' </summary>
    Private Sub RunSQLVorgang(sql As String, VorgangTypVon As String, VorgangTypNach As String, Woher As String, Wohin As String)
        Using cmd = New MySql.Data.MySqlClient.MySqlCommand(sql)
            cmd.Parameters.AddWithValue("TypVon", VorgangTypVon)
            cmd.Parameters.AddWithValue("TypNach", VorgangTypNach)
            cmd.Parameters.AddWithValue("Woher", Woher)
            cmd.Parameters.AddWithValue("Wohin", Wohin)
            RunSQL(cmd)
        End Using
    End Sub

    Public Function GetVarNameForType(Typ As String) As String
        ' Maps each known type code to the ofVars variable that holds its last number. Any other
        ' code gets a generated name, so "XY" gives "letzteXYNummer".
        Select Case Typ
            Case "AN"
                Return "letzteAngebotNummer"
            Case "AU"
                Return "letzteAuftragNummer"
            Case "RÜ"
                Return "letzteRüstscheinNummer"
            Case "LI"
                Return "letzteLieferscheinNummer"
            Case "AR"
                Return "letzteRechnungsNummer"
            Case "RE"
                Return "letzteRetourwarenNummer"
            Case "GU"
                Return "letzteGutschriftNummer"
            Case "LAU"
                Return "letzteLieferantAuftragNummer"

            Case Else
                Return "letzte" & Typ & "Nummer"
        End Select
    End Function

    Public Function GetDruckForType(Typ As String) As String
        Dim sql As String
        sql = "select Druckbezeichnung from buchVorgangTyp" _
            & " where Typ=@Typ"
        Dim cmd As New MySql.Data.MySqlClient.MySqlCommand(sql)
        cmd.Parameters.AddWithValue("Typ", Typ)
        ' Returns the Druckbezeichnung of the type as an uncast Object from FirstRow.
        Return FirstRow(cmd)
    End Function

    ''' <summary>
    ''' There are two strategies. A customer group with a number range takes precedence over the
    ''' per-type counter variable. The returned number is not reserved: the counter moves past it
    ''' only after a row with it exists, so two calls before an insert give the same number.
    ''' </summary>
    Public Function GetNewVorgangNummer(ByVal Typ As String, ByVal IdNr As Integer) As Integer
        Dim dt1 As DataTable
        ' The range comes from the customer group of IdNr in ofadressen-settings. If several group
        ' rows match, only the first is used.
        dt1 = OpenRecordsetInMemory("select VorgangNrKreisVon, VorgangNrKreisBis from [ofAdressen-KundenGruppen] " &
                                " where gruppe in " &
                                "(select kundengruppe from [ofadressen-settings] " &
                                " where idnr = " & IdNr & ")")
        If dt1.Rows.Count > 0 Then
            Dim KreisVon As Integer
            Dim KreisBis As Integer
            KreisVon = dt1.Rows(0)("VorgangNrKreisVon")
            KreisBis = dt1.Rows(0)("VorgangNrKreisBis")
            Dim cmdKreis As New MySql.Data.MySqlClient.MySqlCommand("select Nummer from buchVorgang   " &
             "where typ =@Typ and nummer>=" & KreisVon &
             " AND nummer<= " & KreisBis & " order by nummer desc")
            cmdKreis.Parameters.AddWithValue("Typ", Typ)
            cmdKreis.Connection = CurrentDB
            dt1 = OpenRecordsetInMemory(cmdKreis)
            ' Rows are sorted descending, so row 0 holds the highest number in the range. With
            ' range 5000 to 5999 and highest 5012, the result is 5013; with no rows yet, it is
            ' 5000.
            If dt1.Rows.Count > 0 Then
                Return CInt(dt1.Rows(0)("Nummer")) + 1
            Else
                Return KreisVon
            End If

        End If
        Dim i As Integer
        Dim varname = GetVarNameForType(Typ)
        ' The counter defaults to 1 when the variable does not exist yet.
        i = VarValue_Default(varname, "1")

        Dim cmdNummer As New MySql.Data.MySqlClient.MySqlCommand("select Nummer from buchVorgang where typ =@Typ and nummer =" & i)
        cmdNummer.Parameters.AddWithValue("Typ", Typ)
        cmdNummer.Connection = CurrentDB
        dt1 = OpenRecordsetInMemory(cmdNummer)
        ' When the stored number is already taken, the counter is raised by one and the search
        ' repeats. A counter of 17 with 17 in use stores 18, and if 18 is free, 18 is returned.
        If dt1.Rows.Count > 0 Then
            SetVarValue(varname, CStr(i + 1))
            Return GetNewVorgangNummer(Typ, IdNr)
        Else
            Return i
        End If


    End Function

    ''' <summary>
    ''' setzt die aktuelle Summe eines Vorganges
    ''' </summary>
    Public Sub SetSummeVorgang(ByVal VorgangTyp As String, ByVal VorgangNummer As Integer, Optional ByVal conn As MySql.Data.MySqlClient.MySqlConnection = Nothing)

        If conn Is Nothing Then
            ' Without an explicit connection, the totals are read and written over CurrentDB.
            conn = CurrentDB
        End If

        ' Per line, net is derived from the gross value as gross * 100 / (100 + MWSTSatz). Stk 2
        ' at Preis_Brutto 11.90 with MWSTSatz 19 gives gross 23.80 and net 23.80 * 100 / 119 =
        ' 20.00. The outer query sums these over all lines.
        Dim sql As String = "Select sum(Summe) as Summe, sum(Summe_Brutto) as Summe_Brutto " _
            & "FROM (SELECT sum(Stk*Preis_Brutto) * 100 / (100 + MWSTSatz) as Summe, sum(Stk*Preis_Brutto) as Summe_Brutto " _
            & " FROM `buchVorgang-Artikel` " _
            & "where Nummer=@Nummer and Typ=@Typ " _
            & "GROUP BY ID) t "
        Dim cmd As New MySql.Data.MySqlClient.MySqlCommand(sql)
        cmd.Parameters.AddWithValue("Nummer", VorgangNummer)
        cmd.Parameters.AddWithValue("Typ", VorgangTyp)
        cmd.Connection = conn
        Dim Summendaten As DataTable = OpenRecordsetInMemory(cmd)
        ' The outer aggregate has no GROUP BY, so it returns one row even for a Vorgang without
        ' lines. SUM is then NULL, and the header totals are set to 0.
        If Summendaten.Rows.Count > 0 Then
            Dim row As DataRow = Summendaten.Rows(0)
            If Not IsNull(row("Summe")) Then
                Dim SummeNetto As Decimal = Math.Round(CDec(row("Summe")), 2)
                Dim SummeBrutto As Decimal = Math.Round(CDec(NVL(row("Summe_Brutto"), 0)), 2)
                ' Both values are rounded to cents first, so the VAT is the exact difference of
                ' what is stored. In the example, 23.80 - 20.00 = 3.80.
                Dim SummeMwSt As Decimal = SummeBrutto - SummeNetto
                SetSummeVorgangUpdate(VorgangTyp, VorgangNummer, SummeNetto, SummeBrutto, SummeMwSt, conn)
                ' Currency totals are refreshed only when lines exist; the zero branches leave
                ' buchVorgaengeWaehrung untouched.
                SetSummeVorgangWaehrung(VorgangTyp, VorgangNummer, SummeNetto, SummeBrutto, SummeMwSt, conn)

            Else
                SetSummeVorgangUpdate(VorgangTyp, VorgangNummer, 0, 0, 0, conn)

            End If


        Else
            SetSummeVorgangUpdate(VorgangTyp, VorgangNummer, 0, 0, 0, conn)
        End If

    End Sub

    ''' <summary>
    ''' setzt die aktuelle Summe eines Vorganges
    ''' </summary>
    Private Sub SetSummeVorgangWaehrung(ByVal VorgangTyp As String, ByVal VorgangNummer As Integer,
                              ByVal Summe As Decimal, ByVal SummeBrutto As Decimal,
                              ByVal SummeMWST As Decimal, ByRef conn As MySql.Data.MySqlClient.MySqlConnection)

        ' With WAEHRUNG_UMRECHNUNG off or unset, no currency row is read or written.
        If Not VarValue_DefaultBool("WAEHRUNG_UMRECHNUNG", False) Then
            Return
        End If

        Using cmd = New MySql.Data.MySqlClient.MySqlCommand("select Id from buchvorgaengeWaehrung where vorgangTyp = @VorgangTyp and Nummer = @VorgangNummer")
            cmd.Parameters.AddWithValue("vorgangTyp", VorgangTyp)
            cmd.Parameters.AddWithValue("VorgangNummer", VorgangNummer)
            cmd.Connection = conn
            Dim dt = OpenRecordsetInMemory(cmd)
            Dim cmdWaehrung As MySql.Data.MySqlClient.MySqlCommand
            ' On the first call for a Vorgang, the user is prompted for the exchange rate, default
            ' 1, and a row with Waehrung EUR is inserted without sums. The converted sums are
            ' filled in only by a later call, once the row exists.
            If dt.Rows.Count = 0 Then
                Dim kurs = InputBox("Wechselkurs eingeben:", "Kurs", "1")
                cmdWaehrung = New MySql.Data.MySqlClient.MySqlCommand("Insert into buchVorgaengeWaehrung (VorgangTyp, Nummer, Wechselkurs, Waehrung) " _
                                                                  & " values ( @VorgangTyp, @VorgangNummer, @Kurs, 'EUR')")
                cmdWaehrung.Parameters.AddWithValue("VorgangTyp", VorgangTyp)
                cmdWaehrung.Parameters.AddWithValue("VorgangNummer", VorgangNummer)
                cmdWaehrung.Parameters.AddWithValue("Kurs", kurs)

                cmdWaehrung.Connection = conn

            Else
                ' Each amount is multiplied by the stored Wechselkurs, so a rate of 1.10 turns
                ' Summe 20.00 into 22.00.
                cmdWaehrung = New MySql.Data.MySqlClient.MySqlCommand("Update buchVorgaengeWaehrung a set " _
                                & " Summe = Wechselkurs * @Summe , " _
                                & "SummeMWST = Wechselkurs * @SummeMWST , " _
                                & "SummeBrutto = Wechselkurs * @SummeBrutto " _
                                & "  where id = @ID")
                cmdWaehrung.Parameters.AddWithValue("Summe", Summe)
                cmdWaehrung.Parameters.AddWithValue("SummeMWST", SummeMWST)
                cmdWaehrung.Parameters.AddWithValue("SummeBrutto", SummeBrutto)
                cmdWaehrung.Parameters.AddWithValue("ID", dt.Rows(0)("ID"))
                cmdWaehrung.Connection = conn

            End If
            RunSQL(cmdWaehrung)
        End Using

    End Sub

End Class
