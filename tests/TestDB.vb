Imports MySql.Data.MySqlClient

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Connects the library to the test database, which it first creates anew from src/IntraSell.sql.
''' The connection string comes from INTRASELL_TEST_DB.
''' </summary>
Public Module TestDB
    ''' <summary>
    ''' INTRASELL_TEST_DB replaces the default local connection when it is set.
    ''' </summary>
    Public ReadOnly ConnString As String = If(Environment.GetEnvironmentVariable("INTRASELL_TEST_DB"),
        "server=localhost;database=intrasell;uid=intrasell;pwd=intrasell;persistsecurityinfo=true;charset=utf8mb4;" &
        "commandinterceptors=MariaDbCollation.CollationInterceptor,MariaDbCollation")
    Public ReadOnly Conn As New IntraSellConn
    ''' <summary>
    ''' This is module state, so the database is dropped and rebuilt once per test run, and rows
    ''' from earlier tests remain.
    ''' </summary>
    Private created As Boolean

    Public Sub Connect()
        If Not created Then
            Using c As New MySqlConnection(ConnString)
                c.Open()
                Dim db = c.Database
                Dim schema = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "IntraSell.sql"))
                ' The database named in the connection string is dropped, recreated with utf8mb4
                ' and filled with the schema, all in one multi-statement command.
                Call New MySqlCommand($"drop database `{db}`; create database `{db}` character set utf8mb4; use `{db}`; {schema}", c).ExecuteNonQuery()
            End Using
            ' The library connection is opened only after the schema exists.
            Conn.Init(ConnString)
            created = True
        End If
    End Sub
End Module
