Imports System.Globalization
Imports System.Threading
Imports IntraSell_DLL.Printing
Imports JetSqlite

''' <summary>
''' The slips, built from rows in the Jet stand-in database; each test reads the .POS file and the
''' printer port (a plain file).
''' </summary>
Public Class TicketsTests
    ''' <summary>
    ''' The trailing separator lets file names such as port and Logo.POS be appended directly.
    ''' </summary>
    Private Shared ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "intrasell-slips") & Path.DirectorySeparatorChar
    Private ReadOnly tickets As ClassTickets
    ''' <summary>
    ''' An in-memory database lives only as long as this connection. xUnit builds a new instance per
    ''' test, so each test starts with just the seed rows.
    ''' </summary>
    Private ReadOnly db As New JetSqliteConnection("Data Source=:memory:")

    Sub New()
        ' de-DE gives the decimal comma that the slips are checked for, e.g. 3,5 and 6,60.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Directory.CreateDirectory(folder)
        ClassPrinter.PRINTFOLDER = folder
        ClassPrinter.PRINTER_PORT = folder & "port"
        ' The port file is removed so that it holds only what this test prints.
        File.Delete(ClassPrinter.PRINTER_PORT)
        ClassPrinter.HIDE_ADDRESS = False
        ' HW_CONFIG 0 is the state the other tests expect; the logo test sets it to 1.
        ClassPrinter.HW_CONFIG = 0
        db.Open()
        Call New Microsoft.Data.Sqlite.SqliteCommand(File.ReadAllText("LocalDB.sql"), db).ExecuteNonQuery()
        ClassPrinter.LocalDB = db
        ' The seed rows give ticket T1 game G9, the 12 printed after it in R/R, and operator 1,
        ' Eva Berger, whose name the slips print.
        Sql("insert into locClient values ('Cafe Hund', 'Ring 1', '1010', 'Wien', '2026-01-01')",
            "insert into locTerminal values ('T-7')",
            "insert into locOperator values (1, 'Eva', 'Berger')",
            "insert into locTicket values ('T1', 'G9', '12', 1)", "insert into locGame values ('G9')")
        tickets = New ClassTickets
    End Sub

    Private Sub Sql(ParamArray statements As String())
        For Each statement In statements
            Using cmd = db.CreateCommand()
                cmd.CommandText = statement
                ' Every statement gets both time parameters, even if it does not use them. @heute
                ' is today at 9:05 and @frueher is two days ago at 21:00, the times the history
                ' test expects.
                cmd.Parameters.AddWithValue("@heute", Today.AddHours(9).AddMinutes(5))
                cmd.Parameters.AddWithValue("@frueher", Today.AddDays(-2).AddHours(21))
                cmd.ExecuteNonQuery()
            End Using
        Next
    End Sub

    Private Shared Function Lies(file As String) As String
        ' The slip is read as ISO-8859-1 so that each byte, including control codes, comes back as
        ' one char.
        Return IO.File.ReadAllText(file, Encoding.GetEncoding(28591))
    End Function

    <Fact> Sub PrintTicketListsTipsTaxTotalAndMessage()
        Sql("insert into locTip values ('T1', 1, 3, 0, 3.5, 2, 0.2, null, 'S1'), ('T1', 2, 1, 4, 1.5, 4, 0.4, 'D2', null)",
            "insert into locVars values ('TICKET_MESSAGE', 'Viel Glück')")
        tickets.printTicket("T1")
        Dim slip = Lies(tickets.PRINT_FILENAME)
        Assert.Contains(Space(16) & "Cafe Hund" & vbCrLf & Space(12) & "Ring 1, 1010 Wien" & vbCrLf, slip)
        Assert.Contains("R/R: G9 12" & vbCrLf, slip)
        Assert.Contains(" 1  3        3,5       2,00       *    *S1" & vbCrLf & " 2  1-4      1,5       4,00     *D2      *" & vbCrLf, slip)
        ' Tax is 0,2 + 0,4 = 0,60. The total is the 2,00 and 4,00 columns plus that tax: 6,60.
        Assert.Contains("Tax: 0,60" & vbCrLf & "Total: 6,60" & vbCrLf, slip)
        Assert.Contains("Maximal Win:  7,00" & vbCrLf, slip)
        Assert.Contains(vbCrLf & " from Eva Berger" & vbCrLf, slip)
        Assert.Contains("Viel Glück" & vbCrLf & " " & vbCrLf, slip)
        ' The port receives the same slip, followed by OPEN_CASSA.
        Assert.Equal(slip & ClassPrinter.OPEN_CASSA, Lies(ClassPrinter.PRINTER_PORT))

        ' T2 has a tax of 0, and its slip then has no Tax line.
        Sql("insert into locTicket values ('T2', 'G9', '12', 1)", "insert into locTip values ('T2', 1, 2, 0, 2, 5, 0, null, null)")
        tickets.printTicket("T2")
        Assert.DoesNotContain("Tax:", Lies(tickets.PRINT_FILENAME))
    End Sub

    <Fact> Sub HeadHidesAddressAndPrintsTheLogo()
        ClassPrinter.HIDE_ADDRESS = True
        ClassPrinter.HW_CONFIG = 1
        ' The bitmap is 10 × 2 with only pixel (0,0) black. The expected bytes below are what is
        ' written for it.
        ClassPrinter.logoImage = New Bitmap(10, 2)
        CType(ClassPrinter.logoImage, Bitmap).SetPixel(0, 0, Color.Black)
        Dim head = tickets.printTicketHead("T1")
        ' With the address hidden, the head is only 20 spaces and a dash, ending in CRLF and then
        ' a lone LF.
        Assert.Equal(Space(20) & "-" & vbCrLf & vbLf, head)
        Dim logo = ChrW(29) & "v0" & ChrW(0) & ChrW(2) & ChrW(0) & ChrW(2) & ChrW(0) & ChrW(&H80) & ChrW(0) & ChrW(0) & ChrW(0)
        ' With HW_CONFIG 1, the logo goes both to Logo.POS in the print folder and to the port.
        Assert.Equal(logo, Lies(folder & "Logo.POS"))
        Assert.Equal(logo, Lies(ClassPrinter.PRINTER_PORT))
    End Sub

    <Fact> Sub PaymentTicketShowsWinningTips()
        Sql("insert into locWinningTip values ('T1', 1, 3, 0, 3.5, 2, 7)", "insert into locWinningTicket values ('T1', 7)")
        tickets.printPymentTicket("T1")
        Dim slip = Lies(folder & "RD2P.POS")
        Assert.Contains("PAYMENT TICKET", slip)
        ' The payment row ends with the win of 7 from locWinningTip, and the total payment comes
        ' to 7,00.
        Assert.Contains(" 1  3       3,5    2,00    7,00" & vbCrLf, slip)
        Assert.Contains("Total payment:  7,00" & vbCrLf, slip)
        Assert.Contains("Operator:    Eva Berger" & vbCrLf, slip)
    End Sub

    <Fact> Sub CancelAndDogBonusTickets()
        Sql("insert into locTicketsForCancellation values ('T1', 8.5)")
        tickets.printCancelTicket("T1")
        Assert.Contains("Total cancel amount:  8,50" & vbCrLf, Lies(tickets.PRINT_FILENAME_CANCEL))
        ' After DB Code only a lone LF is expected, unlike the CRLF on the other lines.
        tickets.printDBWinTicket("T1", "D2", 12.5)
        Dim slip = Lies(folder & "RD2DBW.POS")
        Assert.Contains("R/R: G9 12" & vbCrLf & "DB Code:  D2" & vbLf & "Win amount:  12,50" & vbCrLf, slip)
        Assert.EndsWith(ClassPrinter.OPEN_CASSA, Lies(ClassPrinter.PRINTER_PORT))
    End Sub

    <Fact> Sub GameHistoryOfTodayAndBefore()
        Sql("insert into locGameHistory values ('G1', @heute, '1-2-3', 'DB 5'), ('G0', @frueher, '4-5-6', null)")
        ' True lists only today's games and False only earlier ones. Times print without a leading
        ' zero, and a null DB text leaves the trailing padding.
        tickets.printGameHistory(10, True)
        Dim slip = Lies(tickets.PRINT_FILENAME)
        Assert.Contains("G1 9:05  1-2-3          DB 5" & vbCrLf, slip)
        Assert.DoesNotContain("G0", slip)
        tickets.printGameHistory(10, False)
        slip = Lies(tickets.PRINT_FILENAME)
        Assert.Contains("G0 21:00  4-5-6          " & vbCrLf, slip)
        Assert.DoesNotContain("G1", slip)
    End Sub

    <Fact> Sub CashCloseOpensTheDrawerOnlyInTheReport()
        Sql("insert into locWorkingSession (Id, Operator_Id, StakeAmount, TicketsSold, TipsSold, TaxAmount) values (4, 1, 120.5, 3, 7, 1.2)",
            "insert into locCashRegister values (300)", "insert into locVars values ('X', 'Y')")
        ' The preview leaves out the closing operator line and does not end with OPEN_CASSA. The
        ' report ends with Tear followed by OPEN_CASSA.
        tickets.printCashClose("4", True, "K1")
        Dim slip = Lies(ClassTickets.PRINT_FILENAME_CASH)
        Assert.Contains("CASH CLOSE PREVIEW", slip)
        Assert.Contains("A) Stake       :                 120,50" & vbCrLf & "   Tickets     :                      3" & vbCrLf, slip)
        ' I) Cassa comes from the locCashRegister row.
        Assert.Contains("I) Cassa       :                 300,00" & vbCrLf, slip)
        Assert.DoesNotContain("Closing Operator", slip)
        Assert.False(slip.EndsWith(ClassPrinter.OPEN_CASSA))
        tickets.printCashClose("4", False, "K1")
        slip = Lies(ClassTickets.PRINT_FILENAME_CASH)
        Assert.Contains("CASH CLOSE REPORT", slip)
        Assert.Contains("Operator:        Eva Berger" & vbCrLf & vbLf & "Closing Operator:", slip)
        Assert.EndsWith(ClassPrinter.Tear & ClassPrinter.OPEN_CASSA, slip)
    End Sub

    <Fact> Sub AccountBalanceSignedOnlyForTheOrganizer()
        Sql("insert into locOrganizer values ('Otto', 'Veranstalter')",
            "insert into locWorkingSession (Id, BalanceId_organizer, BalanceId_client, StakeAmount, CancelAmount, DBAmount, TaxAmount, PayOutAmount, BalanceAmount, client_share, OpenAmount, BalanceDT) " &
            "values (5, 3, 3, 100, 10, 4, 2, 30, 200, 25, 50, '2026-01-02'), (6, 3, 3, 100, 0, 4, 2, 20, 0, 25, 60, '2026-01-03')",
            "insert into locVars values ('X', 'Y')")
        ' Both sessions share balance id 3 and are summed: a stake of 200 less 10 cancel, 8 DB and
        ' 4 tax matches the 178,00 real stake. Open shows 60, the value of the later session only.
        tickets.printAccountBalance("3", "organizer", "B1")
        Dim slip = Lies(ClassTickets.PRINT_FILENAME_BAL)
        Assert.Contains("ORGANIZER CLOSE REPORT", slip)
        Assert.Contains("Organizer:   Otto Veranstalter" & vbCrLf, slip)
        Assert.Contains("H) Real Stake  :                 178,00" & vbCrLf, slip)
        Assert.Contains("   Open        :                  60,00" & vbCrLf, slip)
        Assert.Contains("M) Client Hold :                  42,00" & vbCrLf, slip)
        ' Only the organizer report carries the Closing Client signature line; the client report
        ' omits it.
        Assert.Contains("Closing Client:___________________" & vbCrLf & vbCrLf, slip)
        Assert.Contains("Receiving Organizer:", slip)
        tickets.printAccountBalance("3", "client", "B1")
        slip = Lies(ClassTickets.PRINT_FILENAME_BAL)
        Assert.Contains("CLIENT CLOSE REPORT", slip)
        Assert.DoesNotContain("Closing Client", slip)
    End Sub
End Class
