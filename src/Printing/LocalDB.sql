-- The local database of the slips (ClassTickets): every loc* table and column that they read.
CREATE TABLE locClient (location TEXT, Street TEXT, ZIP TEXT, City TEXT, createdt DATETIME);
CREATE TABLE locTerminal (ID TEXT);
CREATE TABLE locOperator (Id INTEGER PRIMARY KEY, Firstname TEXT, Lastname TEXT);
CREATE TABLE locOrganizer (Firstname TEXT, Lastname TEXT);
CREATE TABLE locVars (VarName TEXT PRIMARY KEY, VarValue TEXT);
CREATE TABLE locGame (GID TEXT PRIMARY KEY);
CREATE TABLE locGameHistory (GID TEXT, GameStart DATETIME, Result TEXT, DogBonus TEXT);
CREATE TABLE locTicket (TID TEXT PRIMARY KEY, GID TEXT, TicketEnd TEXT, Operator_Id INTEGER);
CREATE TABLE locTip (TID TEXT, TIDTip INTEGER, Dog1 INTEGER, Dog2 INTEGER, Quote DOUBLE, Stake DOUBLE,
  TaxAmount DOUBLE, DBTicketCode TEXT, DBTicketCode_Super TEXT);
CREATE TABLE locWinningTicket (TID TEXT, AmountIfWins DOUBLE);
CREATE TABLE locWinningTip (TID TEXT, TIDTip INTEGER, Dog1 INTEGER, Dog2 INTEGER, Quote DOUBLE, Stake DOUBLE,
  AmountIfWins DOUBLE);
CREATE TABLE locTicketsForCancellation (TID TEXT, AmountToCancel DOUBLE);
CREATE TABLE locCashRegister (Saldo DOUBLE);
CREATE TABLE locWorkingSession (Id INTEGER PRIMARY KEY, Operator_Id INTEGER, StartDT DATETIME, BalanceDT DATETIME,
  BalanceId_client INTEGER, BalanceId_organizer INTEGER, client_share DOUBLE, StakeAmount DOUBLE,
  TicketsSold INTEGER, TipsSold INTEGER, CancelAmount DOUBLE, PayOutAmount DOUBLE, OpenAmount DOUBLE,
  WinAmount DOUBLE, TaxAmount DOUBLE, DBAmount DOUBLE, BalanceAmount DOUBLE);
