' Builds the text of each receipt kind (sold ticket, payment, cancellation, dog bonus win, game
' history, cash close and role balance) by appending a shared header from printTicketHead, query
' results from SqlToText and fixed separator lines, ending with Tear. Each method then writes the
' text to a file and passes that same file to PrintFile. The ticket, payment, cancel and dog bonus
' methods call OpenKassa afterwards. The ticket id, session id and role name pass through the
' private helpers at the end before being placed in SQL text.
Imports System.Text.RegularExpressions

Namespace Printing
Public Class ClassTickets
    Inherits ClassPrinter
    ''' <summary>
    ''' Each receipt kind has its own output file under PRINTFOLDER; printTicket and
    ''' printGameHistory both use the inherited PRINT_FILENAME instead.
    ''' </summary>
    Public Shared PRINT_FILENAME_CASH$ = PRINTFOLDER & "RD2CH.POS"
    Public PRINT_FILENAME_CANCEL$ = PRINTFOLDER & "RD2C.POS"
    Public Shared PRINT_FILENAME_BAL$ = PRINTFOLDER & "RD2B.POS"
    Private PRINT_FILENAME_PAYMENT$ = PRINTFOLDER & "RD2P.POS"
    Private PRINT_FILENAME_DBWIN$ = PRINTFOLDER & "RD2DBW.POS"

    ''' <summary>
    ''' Header lines come from the most recently created locClient row and the locTerminal ID, or
    ''' are a single centred dash when HIDE_ADDRESS is set; hardware configurations 1 and 3 also
    ''' load the logo image into the printer first.
    ''' </summary>
    Public Function printTicketHead(ByVal tid$) As String
        Dim head$ = ""

        If HW_CONFIG = 1 Or HW_CONFIG = 3 Then
            LoadImageToPOSPrinter(logoImage, True, "Logo.POS")
        End If


        If Not HIDE_ADDRESS Then
            head += Center(SqlToText("select location from locClient order by createdt desc", 1))
            head += Center(SqlToText("select Street & ', ' & ZIP & ' ' & City  from locClient order by createdt desc", 1))
            head += Center(t("Terminal: ", 0) + SqlToText("select ID from locTerminal", 1)) + LF
        Else
            head += Center("-") + LF
        End If


        Return head
    End Function
    Public Sub printTicket(ByVal TID$)
        Dim toPrint = ""
        toPrint = printTicketHead(TID)
        toPrint += PrintBC(TID) + LF
        ' Joins the ticket to its game to print the game id and the ticket's TicketEnd value.
        toPrint += SqlToText("select 'R/R: ' & locGame.GID &  ' ' & TicketEnd from locTicket, locGame where locTicket.GID = locGame.GID and TID='" & SqlQuote(TID) & "'", 50)
        toPrint += "------------------------------------------" & vbCrLf
        toPrint += t("Nr. Tip    Quote      Stake      DB    SDB", 0) & LF
        toPrint += "------------------------------------------" & vbCrLf
        ' Each tip becomes one fixed-width row; right(padding & value, n) keeps the last n
        ' characters, so a Quote of 12.5 becomes '   12.5' and a Stake of 5 becomes '   5.00'. An
        ' empty DBTicketCode leaves only the asterisk, right-aligned in six places.
        Dim tipString = SqlToText("select right(' ' & TIDTip,2) &  '  ' & Dog1 & '-' & Dog2 & '  ' & right('       ' & format(round(Quote,1),'0.0'),7) & '    ' & right('       ' & Format(round(Stake,2),'0.00'),7)  & '  ' & right('      *' & DBTicketCode,6) & ' ' & right('     *' & DBTicketCode_Super,6) from locTip where TID='" & SqlQuote(TID) & "' order by TIDTip", 50)
        ' Every -0 in the block is replaced by two spaces, so a Dog2 of 0 prints as the Dog1
        ' number followed by blanks with the column width unchanged.
        toPrint += tipString.Replace("-0", "  ")
        toPrint += "------------------------------------------" & vbCrLf


        Dim tax$ = SqlToText("select format(sum(TaxAmount),'0.00')  from locTip where TID='" & SqlQuote(TID) & "'", 50)
        ' The tax line is skipped when the formatted sum is empty, 0, or starts with 0.00 or 0,00,
        ' the last two covering both decimal separators the format call can produce.
        If tax <> "" And tax <> "0" And Left(tax, 4) <> "0.00" And Left(tax, 4) <> "0,00" Then
            toPrint += t("Tax:", 0) & " " + tax
        End If

        ' Total is stake plus tax over all tips; Maximal Win is the largest single Stake*Quote,
        ' e.g. 5.00 at 12.5 gives 62.50.
        toPrint += t("Total:", 0) & " " + SqlToText("select format(sum(Stake+TaxAmount),'0.00')   from locTip where TID='" & SqlQuote(TID) & "'", 50)
        toPrint += "------------------------------------------" & vbCrLf
        toPrint += t("Maximal Win: ", 0) & " " + SqlToText("select format(max(Stake*Quote),'0.00')   from locTip where TID='" & SqlQuote(TID) & "'", 50)
        toPrint += "------------------------------------------" & vbCrLf
        ' now() is evaluated by the query, so the printed time is the current time, and the query
        ' yields no row when no locTicket row has this TID.
        toPrint += t("Printed at", 0) & " " + SqlToText("select now() from locTicket where TID='" & SqlQuote(TID) & "'", 1) & " " & t("from", 0) & " " + SqlToText("select Firstname & ' ' & Lastname from locTicket, locOperator where  locTicket.Operator_Id=locOperator.Id and TID='" & SqlQuote(TID) & "'", 50) + LF
        ' TICKET_MESSAGE from locVars adds a free text line at the bottom.
        toPrint += SqlToText("select varValue from locVars where VarName='TICKET_MESSAGE'", 1) + " " + vbCrLf
        toPrint += vbCrLf + vbCrLf
        toPrint += Tear

        Debug.Write(toPrint)

        ' The text is written to the file before PrintFile receives that same file name; OpenKassa
        ' runs only after printing.
        WriteFile(PRINT_FILENAME, toPrint)
        PrintFile(PRINT_FILENAME, Nothing)

        OpenKassa()
    End Sub


    Public Sub printPymentTicket(ByVal TID$)
        Dim toPrint = ""
        toPrint = printTicketHead(TID)
        toPrint += PrintBC(TID)
        toPrint += "------------------------------------------" & vbCrLf
        toPrint += Center(t("PAYMENT TICKET", 0)) + LF
        toPrint += "------------------------------------------" & vbCrLf
        toPrint += t("Nr. Tip      Quote    Stake     Win Amt.  ", 0) & LF
        toPrint += "------------------------------------------" & vbCrLf
        ' Rows come from locWinningTip, with AmountIfWins as the win column; the same -0 blanking
        ' as on the sale ticket is applied.
        toPrint += SqlToText("select right(' ' & TIDTip,2) &  '  ' & Dog1 & '-' & Dog2 & ' ' & right('     ' & format(Quote,'0.0') ,7) & ' ' & right('     ' & format(Stake,'0.00') ,7)  & ' ' & right('     ' & format(AmountIfWins,'0.00') ,7) from locWinningTip where TID='" & SqlQuote(TID) & "'", 50).Replace("-0", "  ")
        toPrint += "------------------------------------------" & vbCrLf
        ' The payment total is summed from locWinningTicket, not from the tip rows listed above.
        toPrint += t("Total payment: ", 0) & " " + SqlToText("select format(sum(AmountIfWins),'0.00')  from locWinningTicket where TID='" & SqlQuote(TID) & "'", 50)
        toPrint += "------------------------------------------" & vbCrLf
        toPrint += t("Printed:     ", 0) + SqlToText("select now() from locTicket where TID='" & SqlQuote(TID) & "'", 1)
        toPrint += t("Operator:    ", 0) + SqlToText("select Firstname & ' ' & Lastname from locTicket, locOperator where  locTicket.Operator_Id=locOperator.Id and TID='" & SqlQuote(TID) & "'", 50)
        toPrint += "------------------------------------------" & vbCrLf
        toPrint += vbCrLf + vbCrLf
        toPrint += Tear

        Debug.Write(toPrint)

        WriteFile(PRINT_FILENAME_PAYMENT, toPrint)
        PrintFile(PRINT_FILENAME_PAYMENT, Nothing)
        OpenKassa()
    End Sub

    Public Sub printCancelTicket(ByVal TID$)
        Dim toPrint = ""
        toPrint = printTicketHead(TID)
        toPrint += PrintBC(TID)
        toPrint += "------------------------------------------" + vbCrLf
        toPrint += Center(t("CANCEL TICKET", 0)) & LF
        toPrint += "------------------------------------------" + vbCrLf
        ' The amount is the sum of AmountToCancel in locTicketsForCancellation for this TID.
        toPrint += t("Total cancel amount: ", 0) & " " + SqlToText("select format(sum(AmountToCancel),'0.00')   from locTicketsForCancellation where TID='" & SqlQuote(TID) & "'", 50)
        toPrint += "------------------------------------------" + vbCrLf
        toPrint += t("Printed:     ", 0) & SqlToText("select now() from locTicket where TID='" & SqlQuote(TID) & "'", 1)
        toPrint += t("Operator:    ", 0) & SqlToText("select Firstname & ' ' & Lastname from locTicket, locOperator where  locTicket.Operator_Id=locOperator.Id and TID='" & SqlQuote(TID) & "'", 50)
        toPrint += "------------------------------------------" + vbCrLf
        toPrint += vbCrLf + vbCrLf
        toPrint += Tear
        Debug.Write(toPrint)

        WriteFile(PRINT_FILENAME_CANCEL, toPrint)
        PrintFile(PRINT_FILENAME_CANCEL, Nothing)
        OpenKassa()
    End Sub

    Public Sub printDBWinTicket(ByVal TID$, ByVal DBCode$, ByVal amount As Double)
        Dim toPrint = ""
        toPrint = printTicketHead(TID)
        toPrint += PrintBC(TID)
        toPrint += "------------------------------------------" & vbCrLf
        toPrint += Center(t("DOG BONUS WIN TICKET", 0)) + LF
        toPrint += "------------------------------------------" + vbCrLf
        toPrint += t("R/R:", 0) & " " + SqlToText("select locGame.GID &  ' ' & TicketEnd from locTicket, locGame where locTicket.GID = locGame.GID and TID='" & SqlQuote(TID) & "'", 50)
        toPrint += t("DB Code: ", 0) + " " + DBCode + LF
        ' The amount comes from the caller rather than the database; any comma in its text becomes
        ' a dot so the query sees a numeric literal, e.g. 12,5 becomes 12.5 and is formatted with
        ' two decimals. The query reads from locTicket, so it yields no row when the ticket row is
        ' missing.
        toPrint += t("Win amount: ", 0) + " " + SqlToText("select format(" & Replace(amount.ToString, ",", ".") & ",'0.00')as amt from locTicket where TID='" & SqlQuote(TID) & "'", 1) + LF

        toPrint += "------------------------------------------" + vbCrLf
        toPrint += t("Printed:     ", 0) + SqlToText("select now() from locTicket where TID='" & SqlQuote(TID) & "'", 1)
        toPrint += t("Operator:    ", 0) + SqlToText("select Firstname & ' ' & Lastname from locTicket, locOperator where  locTicket.Operator_Id=locOperator.Id and TID='" & SqlQuote(TID) & "'", 50)
        toPrint += "------------------------------------------" + vbCrLf
        toPrint += vbCrLf + vbCrLf
        toPrint += Tear
        Debug.Write(toPrint)

        WriteFile(PRINT_FILENAME_DBWIN, toPrint)
        PrintFile(PRINT_FILENAME_DBWIN, Nothing)

        OpenKassa()
    End Sub

    ''' <summary>
    ''' countOfRows is passed as SqlToText's second argument for the history rows; no OpenKassa call
    ''' follows this report.
    ''' </summary>
    Public Sub printGameHistory(ByVal countOfRows As Integer, ByVal today As Boolean)
        Dim toPrint = ""
        toPrint = printTicketHead("*")

        toPrint += "------------------------------------------" & vbCrLf
        toPrint += Center(t("GAME HISTORY", 0)) + LF
        toPrint += "------------------------------------------" + vbCrLf
        toPrint += t("Game/Round       Time  Result      DB/SDB ", 0) & LF
        toPrint += "------------------------------------------" + vbCrLf
        ' today selects games since midnight; otherwise games from 1000 days back up to midnight
        ' today are listed, newest first. Minutes are zero-padded through right('0' & Minute, 2),
        ' so 9 and 5 print as 9:05.
        If today Then
            toPrint += SqlToText("select GID & ' '  &  Hour(GameStart) & ':' & right('0' & Minute(GameStart),2) & '  ' & result & ' ' & right('         ' & DogBonus,13) from locGameHistory where GameStart>=date() order by GameStart desc", countOfRows)
        Else
            toPrint += SqlToText("select GID & ' '  &  Hour(GameStart) & ':' & right('0' & Minute(GameStart),2) & '  ' & result & ' ' & right('         ' & DogBonus,13) from locGameHistory where GameStart>=date()-1000 and GameStart<=date() order by GameStart desc", countOfRows)
        End If

        toPrint += "------------------------------------------" + vbCrLf
        toPrint += t("Printed:     ", 0) + SqlToText("select now() from locClient  order by createdt desc", 1)

        toPrint += "------------------------------------------" & vbCrLf
        toPrint += vbCrLf + vbCrLf
        toPrint += Tear

        Debug.Write(toPrint)

        WriteFile(PRINT_FILENAME, toPrint)
        PrintFile(PRINT_FILENAME, Nothing)
    End Sub


    Public Sub printCashClose(ByVal workingSession_Id$, ByVal preview As Boolean, ByVal ID$)
        ' The session id is reduced to an integer before being concatenated into every query: 42
        ' stays 42, while abc or 4.2 become 0.
        Dim sessionId = SqlNumber(workingSession_Id)
        Dim toPrintHead = ""
        toPrintHead = printTicketHead("*")
        toPrintHead += "------------------------------------------" & vbCrLf
        ' For previews, the operator and signature block and OPEN_CASSA are also left out further
        ' down.
        If Not preview Then
            toPrintHead += Center(t("CASH CLOSE REPORT", 0)) + LF
        Else
            toPrintHead += Center(t("CASH CLOSE PREVIEW", 0)) + LF
        End If
        toPrintHead += Center(t("ID: ", 0) & ID) & LF
        toPrintHead += "------------------------------------------" & vbCrLf
        ' Each figure is right-aligned in nine characters, e.g. 125.50 becomes '   125.50'.
        toPrintHead += t("A) Stake       :   ", 30) + SqlToText("select right('        ' & format(round(StakeAmount,2),'0.00') ,9) from locWorkingSession where Id=" & sessionId, 50)
        toPrintHead += t("   Tickets     :   ", 30) + SqlToText("select right('        ' & sum(TicketsSold),9) from locWorkingSession where Id=" & sessionId, 50)
        toPrintHead += t("   Tips        :   ", 30) + SqlToText("select right('        ' & sum(TipsSold),9) from locWorkingSession where Id=" & sessionId, 50)
        toPrintHead += t("B) Cancel      :   ", 30) + SqlToText("select right('        ' & format(round(CancelAmount,2),'0.00') ,9) from locWorkingSession where Id=" & sessionId, 50)
        toPrintHead += t("C) Payment     :   ", 30) + SqlToText("select right('        ' & format(round(PayOutAmount,2),'0.00') ,9) from locWorkingSession where Id=" & sessionId, 50)
        toPrintHead += t("   Open        :   ", 30) + SqlToText("select right('        ' & format(round(OpenAmount,2),'0.00') ,9) from locWorkingSession where Id=" & sessionId, 50)
        toPrintHead += t("   Win         :   ", 30) + SqlToText("select right('        ' & format(round(WinAmount,2),'0.00') ,9) from locWorkingSession where Id=" & sessionId, 50)
        toPrintHead += t("F) Tax         :   ", 30) + SqlToText("select right('        ' & format(round(TaxAmount,2),'0.00') ,9) from locWorkingSession where Id=" & sessionId, 50)
        ' The Cassa balance is read from locCashRegister as a whole, not filtered by the session.
        toPrintHead += t("I) Cassa       :   ", 30) + SqlToText("select right('        ' & format(round(Saldo,2),'0.00') ,9) from locCashRegister", 50)
        toPrintHead += "------------------------------------------" & vbCrLf
        toPrintHead += t("Printed:         ", 0) + SqlToText("select now() from locVars", 1)
        If Not preview Then
            toPrintHead += "------------------------------------------" + vbCrLf
            toPrintHead += t("Operator:        ", 0) + SqlToText("select Firstname & ' ' & Lastname from locOperator, locWorkingSession where locWorkingSession.Operator_Id=locOperator.Id and locWorkingSession.ID=" & sessionId, 50) + LF
            toPrintHead += t("Closing Operator:___________________", 0) + vbCrLf + vbCrLf
            toPrintHead += "------------------------------------------" + vbCrLf
            toPrintHead += vbCrLf
            toPrintHead += t("Receiving Operator:_________________", 0) + vbCrLf + vbCrLf
        End If

        toPrintHead += "------------------------------------------" & vbCrLf
        toPrintHead += vbCrLf + vbCrLf
        toPrintHead += vbCrLf + vbCrLf
        toPrintHead += Tear
        ' Instead of calling OpenKassa, a final close appends OPEN_CASSA to the text sent to the
        ' printer.
        If Not preview Then
            toPrintHead += OPEN_CASSA
        End If

        Debug.Write(toPrintHead)

        WriteFile(PRINT_FILENAME_CASH, toPrintHead)
        PrintFile(PRINT_FILENAME_CASH, Nothing)
    End Sub


    Public Sub printAccountBalance(ByVal AccountBalance_Id$, ByVal rolename$, ByVal ID$)
        Dim toPrintHead = ""
        ' rolename picks the column BalanceId_<role> after SqlName strips it to letters, digits
        ' and underscores, e.g. organizer and 17 give where BalanceId_organizer=17 group by
        ' BalanceId_organizer, so each aggregate below returns one grouped row.
        Dim wherePhrase = "where BalanceId_" & SqlName(rolename) & "=" & AccountBalance_Id & " group by BalanceId_" & SqlName(rolename)
        toPrintHead = printTicketHead("*")
        toPrintHead += "------------------------------------------" & vbCrLf
        ' AccountBalance_Id is compared numerically with 0: 0 gives an interim report heading, any
        ' other value a close report heading.
        If Not AccountBalance_Id = 0 Then
            toPrintHead += Center(t(UCase(rolename) + " CLOSE REPORT", 0)) + LF
        Else
            toPrintHead += Center(t(UCase(rolename) + "  INTERIM REPORT", 0)) + LF
        End If
        toPrintHead += Center(t("ID: ", 0) & ID) & LF
        toPrintHead += "------------------------------------------" & vbCrLf

        toPrintHead += t("Organizer:   ", 0) & SqlToText("select Firstname & ' ' & Lastname from locOrganizer", 1)
        toPrintHead += t("Period from: ", 0) & SqlToText("select min(StartDT) from locWorkingSession " & wherePhrase, 50)
        toPrintHead += t("Period to:   ", 0) & SqlToText("select max(BalanceDT) from locWorkingSession " & wherePhrase, 50)
        toPrintHead += "------------------------------------------" & vbCrLf
        toPrintHead += t("A) Total Stake :   ", 30) & SqlToText("select right('        ' & format(round(sum(StakeAmount),2),'0.00') ,9) from locWorkingSession " & wherePhrase, 50)
        toPrintHead += t("B) Taxes       :   ", 30) & SqlToText("select right('        ' & format(round(sum(TaxAmount),2),'0.00') ,9) from locWorkingSession " & wherePhrase, 50)
        toPrintHead += t("D) Cancel      :   ", 30) & SqlToText("select right('        ' & format(round(sum(CancelAmount),2),'0.00') ,9) from locWorkingSession " & wherePhrase, 50)
        toPrintHead += t("E) Stake (A-D) :   ", 30) & SqlToText("select right('        ' & format(round(sum(StakeAmount)-sum(CancelAmount),2),'0.00') ,9) from locWorkingSession " & wherePhrase, 50)
        ' The dog bonus share is a whole percentage of stake, e.g. 30 of 600 gives 5.
        toPrintHead += t("F) Dog Bonus%  :   ", 30) & SqlToText("select right('        ' & round(100*sum(DBAmount)/sum(StakeAmount),0),9) from locWorkingSession " & wherePhrase, 50)
        toPrintHead += t("G) DB Contrib. :   ", 30) & SqlToText("select right('        ' & format(round(sum(DBAmount),2),'0.00') ,9) from locWorkingSession " & wherePhrase, 50)
        ' Real Stake subtracts cancel, dog bonus and tax from stake: 600 - 20 - 30 - 10 gives
        ' 540.00.
        toPrintHead += t("H) Real Stake  :   ", 30) & SqlToText("select right('        ' & format(round(sum(StakeAmount)-sum(CancelAmount)-sum(DBAmount)-sum(TaxAmount),2),'0.00') ,9) from locWorkingSession " & wherePhrase, 50)
        toPrintHead += t("I) Payment     :   ", 30) & SqlToText("select right('        ' & format(round(sum(PayOutAmount),2),'0.00') ,9) from locWorkingSession " & wherePhrase, 50)
        ' Open is the OpenAmount of the session row whose BalanceDT equals the latest BalanceDT in
        ' the group; the outer query matches that timestamp across all sessions.
        toPrintHead += t("   Open        :   ", 30) & SqlToText("select right('        ' & format(OpenAmount,'0.00') ,9) from locWorkingSession where  BalanceDT = (select max(BalanceDT) from locWorkingSession " & wherePhrase & ")", 50)
        toPrintHead += t("J) Profit (H-I):   ", 30) & SqlToText("select right('        ' & format(round(sum(BalanceAmount)-sum(DBAmount),2),'0.00') ,9) from locWorkingSession " & wherePhrase, 50)
        ' Client Hold rounds each session's share before summing, e.g. BalanceAmount 200 at
        ' client_share 40 gives 80.00, then subtracts the dog bonus total.
        toPrintHead += t("M) Client Hold :   ", 30) & SqlToText("select right('        ' & format(sum(round(BalanceAmount*client_share/100,2))-sum(DBAmount),'0.00'),9) from locWorkingSession " & wherePhrase, 50)

        toPrintHead += "------------------------------------------" + vbCrLf
        toPrintHead += "------------------------------------------" + vbCrLf
        toPrintHead += t("Printed: ", 0) & SqlToText("select now() from locVars", 1)
        toPrintHead += "------------------------------------------" + vbCrLf + vbCrLf

        ' Only the exact lowercase role name organizer adds the client and organizer signature
        ' lines.
        If rolename = "organizer" Then
            toPrintHead += t("Closing Client:___________________", 0) + vbCrLf + vbCrLf
            toPrintHead += "------------------------------------------" + vbCrLf + vbCrLf
            toPrintHead += t("Receiving Organizer:_________________", 0) + vbCrLf + vbCrLf
            toPrintHead += "------------------------------------------" + vbCrLf + vbCrLf
        End If

        toPrintHead += vbCrLf + vbCrLf
        toPrintHead += vbCrLf + vbCrLf
        toPrintHead += Tear

        Debug.Write(toPrintHead)

        WriteFile(PRINT_FILENAME_BAL, toPrintHead)
        PrintFile(PRINT_FILENAME_BAL, Nothing)
    End Sub

    ''' <summary>
    ''' Doubles every single quote so the value stays one SQL string literal, e.g. a'b becomes a''b.
    ''' </summary>
    Private Shared Function SqlQuote(ByVal value$) As String
        Return Replace(value, "'", "''")
    End Function

    ''' <summary>
    ''' Non-numeric or fractional text becomes 0 because TryParse leaves number at 0 on failure;
    ''' surrounding whitespace and a sign are accepted.
    ''' </summary>
    Private Shared Function SqlNumber(ByVal value$) As String
        Dim number As Long = 0
        Long.TryParse(value, number)
        Return number.ToString
    End Function

    Private Shared Function SqlName(ByVal value$) As String
        ' Nothing is treated as empty, and every character outside letters, digits and underscore
        ' is removed, so Org-1 x becomes Org1x.
        Return Regex.Replace(If(value, ""), "[^A-Za-z0-9_]", "")
    End Function
End Class
End Namespace
