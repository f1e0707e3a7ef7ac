' Customer helpers that run SQL through FunctionsDB: a cached check of whether a customer's
' invoices carry VAT, a customer's revenue total, postcode validation, lookup and creation in
' grPLZ, reading a single customer field, and choosing the next free customer number within a
' group's range. Init opens the connection and creates an IntraSellVars, which Dispose later
' disposes. The postcode methods are Shared and chain together: GetPLZMitPrompt and
' GetPLZCreateIfNeeded both call GetPLZ, which calls ValidierePLZ first.
Imports MySql.Data.MySqlClient

Imports IntraSell_EF

Public Class IntraSellKunden
    Implements IDisposable
    Public CurrentDB As MySqlConnection
    Dim vars As IntraSellVars

    ''' <summary>
    ''' Holds each customer's NeedsMWST result for the life of this instance; entries are never
    ''' removed, so a later change to a customer's group is not picked up.
    ''' </summary>
    Private NeedsMwstCache As Dictionary(Of Integer, Boolean) = New Dictionary(Of Integer, Boolean)

    Sub Init(connString As String)
        If FunctionsDB.CurrentDB.State <> ConnectionState.Open Then
            FunctionsDB.CurrentDB.ConnectionString = connString
            FunctionsDB.ConnOpen(FunctionsDB.CurrentDB.ConnectionString)
        End If

        vars = New IntraSellVars
        vars.Init(connString)
    End Sub

    Private disposedValue As Boolean

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                FunctionsDB.ConnClose()
                vars.Dispose()
                vars = Nothing
            End If
            Me.disposedValue = True
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The query returns the IDNR only when the customer's Kundengruppe has RechungenMitMWST=0. A
    ''' numeric result therefore means no VAT: customer 1005 in such a group yields 1005 and the
    ''' method returns False, while a customer with no matching row returns True.
    ''' </summary>
    Function NeedsMWST(IdNr As Integer) As Boolean
        If NeedsMwstCache.ContainsKey(IdNr) Then Return NeedsMwstCache(IdNr)
        Dim sql As String = String.Format("select IDNR from [ofAdressen-Settings] where Idnr={0} AND Kundengruppe in  
               (select Gruppe from [ofAdressen-KundenGruppen] Where RechungenMitMWST=0)", IdNr)
        Dim ret = FirstRow(sql)
        Dim retbool = Not IsNumeric(ret)
        NeedsMwstCache.Add(IdNr, retbool)
        Return retbool


    End Function
    ''' <summary>
    ''' Sums PreisATS*stk over all invoice lines of the customer; a customer without invoices gives
    ''' no row, and an invoice without lines adds NULL, so the IsNumeric check maps a missing or
    ''' NULL sum to 0.
    ''' </summary>
    Function CalculateUmsatzKunde(IdNr As Integer) As Double
        Dim sql As String = String.Format(" SELECT Sum([PreisATS]*[stk]) AS UmsatzKunde 
              FROM buchRechnung LEFT JOIN [buchRech-Artikel] ON buchRechnung.Nummer = [buchRech-Artikel].Nummer 
              WHERE buchRechnung.KundNr = {0}
              GROUP BY buchRechnung.KundNr", IdNr)
        Dim UmsatzKunde = FirstRow(sql)
        If Not IsNumeric(UmsatzKunde) Then Return 0
        Return UmsatzKunde
    End Function
    ''' <summary>
    ''' Land 43 needs exactly four digits, e.g. "1010". For Land 49, "DE-" and then "DE" are removed
    ''' before requiring five digits, so "DE-10115" passes. Other countries are not checked. PLZ is
    ''' passed ByVal, so the stripped value stays local.
    ''' </summary>
    Shared Sub ValidierePLZ(Land As Integer, PLZ As String)
        If Land = 43 Then
            If PLZ.Length <> 4 Or Not IsNumeric(PLZ) Then
                Throw New Exception(String.Format("Ungültige PLZ {0} für Land {1}", PLZ, Land))
            End If
        ElseIf Land = 49 Then 'deutschland
            PLZ = Replace(PLZ, "DE-", "")
            PLZ = Replace(PLZ, "DE", "")
            If Not PLZ.Length = 5 Or Not IsNumeric(PLZ) Then
                Throw New Exception(String.Format("Ungültige PLZ {0} für Land {1}", PLZ, Land))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Validates the postcode unless told not to, strips single and double quotes from Ort and cuts
    ''' PLZ to 16 characters. It then returns the grPLZ IDNR from a parameterised lookup; callers
    ''' treat Nothing or DBNull as not found.
    ''' </summary>
    Shared Function GetPLZ(Land As Integer, Ort As String, PLZ As String, Optional ValidePLZ As Boolean = True)
        If ValidePLZ Then ValidierePLZ(Land, PLZ)
        Ort = Replace(Ort, "'", "")
        Ort = Replace(Ort, Chr(34), "")
        PLZ = Left(PLZ, 16)
        Dim sql = "SELECT IDNR FROM grPLZ where Land=@Land AND PLZ=@PLZ AND Ort=@ORT"
        Dim cmd = New MySqlCommand(sql)
        cmd.Parameters.AddWithValue("Land", Land)
        cmd.Parameters.AddWithValue("PLZ", PLZ)
        cmd.Parameters.AddWithValue("ORT", Ort)
        Return FirstRow(cmd)
    End Function

    ''' <summary>
    ''' Acts only when the lookup finds nothing and PromptNeuePLZ is True. The IDNR that
    ''' GetPLZCreateIfNeeded returns is discarded, and an invalid postcode throws from GetPLZ before
    ''' any prompt appears.
    ''' </summary>
    Shared Sub GetPLZMitPrompt(Land As Integer, Ort As String, PLZ As String, Optional PromptNeuePLZ As Boolean = False)
        Dim PLZValue = GetPLZ(Land, Ort, PLZ)
        If IsDBNull(PLZValue) OrElse PLZValue Is Nothing Then
            If PromptNeuePLZ Then
                Dim msg = String.Format("Die PLZ Ort Kombination {0}-{1} ist nicht vorhanden, möchten Sie diese anlegen?", PLZ, Ort)
                If MsgBox(msg, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    GetPLZCreateIfNeeded(Land, Ort, PLZ)
                End If
            End If
        End If
    End Sub

    Shared Function GetPLZCreateIfNeeded(Land As Integer, Ort As String, PLZ As String) As String
        Return GetPLZCreateIfNeeded(Land, Ort, PLZ, True)
    End Function
    Shared Function GetPLZCreateIfNeeded(Land As Integer, Ort As String, PLZ As String, ValidePLZ As Boolean) As String
        'Inserts a New PLZ if needed And returns the IDNr
        Ort = Replace(Ort, "'", "")
        ' Ort and PLZ are cleaned here too, so the INSERT stores the same values that GetPLZ looks
        ' up afterwards.
        Ort = Replace(Ort, Chr(34), "")
        PLZ = Left(PLZ, 16)
        Dim ret = GetPLZ(Land, Ort, PLZ, ValidePLZ)
        Dim newTxt As String
        Dim NewIdNr As String
        ' Only Nothing counts as not found here.
        If ret Is Nothing Then
            ' With autonumbering off, the IDNR is built as prefix, space and PLZ, followed by the
            ' number of rows already sharing this PLZ and Land when that number is non-zero. With
            ' prefix "A" and PLZ "1010", no existing rows gives "A 1010" and one existing row
            ' gives "A 10101".
            If VarValue_DefaultBool("PLZ_IDNR_AUTONUMBER", False) = False Then
                'IDNr ist eine Frei vergebbare Nummer. Bevorzugure Lösungsvariante
                'Wenn die Vorwahl aufgelullt werden soll, kann man das in Optionen - Länder machen
                Dim LandPraefix As String = ""
                Try
                    LandPraefix = FirstRow($"select PLZPraefix from grLand where IDNR={Land}")
                Catch ex As Exception
                    ' If the prefix query throws, the numeric Land code becomes the prefix.
                    LandPraefix = Land
                End Try
                Dim cntCmd = New MySqlCommand("select count(Idnr) as cnt FROM grPLZ where PLZ=@PLZ AND Land=@Land")
                cntCmd.Parameters.AddWithValue("PLZ", PLZ)
                cntCmd.Parameters.AddWithValue("Land", Land)
                Dim cnt As String = FirstRow(cntCmd)
                Dim newPlzIdNr As String = LandPraefix & " " & PLZ
                If IsNumeric(cnt) Then
                    If cnt = "0" Then cnt = ""
                    newPlzIdNr = LandPraefix & " " & PLZ & cnt
                End If
                ' The text values are escaped with MySqlHelper.EscapeString; Land is an Integer,
                ' so it is inserted unquoted.
                newTxt = String.Format("INSERT INTO grPLZ (IDNR, PLZ , Ort, Land) values ('{0}', '{1}', '{2}', {3})", MySqlHelper.EscapeString(newPlzIdNr), MySqlHelper.EscapeString(PLZ), MySqlHelper.EscapeString(Ort), Land)
            Else
                newTxt = String.Format("INSERT INTO grPLZ (PLZ, Ort, Land) values ('{0}', '{1}', {2})", MySqlHelper.EscapeString(PLZ), MySqlHelper.EscapeString(Ort), Land)
            End If


            RunSQL(newTxt)
            ' Reads the row back to return its IDNR, which in the autonumber branch is assigned by
            ' the database.
            NewIdNr = GetPLZ(Land, Ort, PLZ, ValidePLZ)
        Else
            Return ret
        End If
        Return NewIdNr
    End Function

    ''' <summary>
    ''' feld is placed in the SQL as a column name, and a NULL value or a missing customer yields
    ''' "".
    ''' </summary>
    Shared Function GetKundenDaten(KundNr As Integer, feld As String) As String
        Dim wert As Object
        Dim sql = $"Select {feld} from ofAdressen where idnr={KundNr}"
        wert = FirstRow(sql)
        If FunctionsDB.IsNull(wert) Then Return ""
        Return wert
    End Function

    ''' <summary>
    ''' The group's range comes from the first LIKE match on Gruppe and defaults to
    ''' 1..Integer.MaxValue when no group matches. The result is the highest existing IDNR in range
    ''' plus 1, or LowLimit when the range is empty. For range 1000–1999 with highest 1042 the
    ''' result is 1043, gaps below the highest are never reused, and a highest of 1999 throws.
    ''' </summary>
    Function GetNewKundenNummer(Gruppe As String) As Integer
        Dim LowLimit As Integer = 1
        Dim HighLimit As Integer = Integer.MaxValue
        Try
            Dim tblRecord As DataTable = OpenRecordsetInMemory("select KundenNrKreisVon, KundenNrKreisBis from [ofAdressen-KundenGruppen]  where gruppe Like '" & MySqlHelper.EscapeString(Gruppe) & "'")
            If tblRecord.Rows.Count > 0 Then
                LowLimit = tblRecord.Rows(0).Item("KundenNrKreisVon")
                HighLimit = tblRecord.Rows(0).Item("KundenNrKreisBis")
            End If

            tblRecord = OpenRecordsetInMemory("select IDNR from  ofAdressen where IDNR>=" & LowLimit & " AND IDNR<= " & HighLimit & " order by IDNR desc")
            If tblRecord.Rows.Count = 0 Then
                GetNewKundenNummer = LowLimit
                Exit Function
            End If

            Dim NextNr As Integer = CInt(tblRecord.Rows(0).Item("IDNR")) + 1
            If NextNr > HighLimit Then
                Throw New Exception("Die Kundengruppe " & Gruppe & " hat keine freie Nummern mehr. Öffnen Sie die Maske Kundengruppe und konfigurieren Sie die Gruppe entsprechend.")
            End If

            GetNewKundenNummer = NextNr

        Catch ex As Exception
            Throw ex
        End Try

    End Function
End Class
