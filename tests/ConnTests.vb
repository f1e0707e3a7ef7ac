''' <summary>
''' Checks that Conn's connection is open after TestConn, closes through CloseConn, and is CurrentDB
''' again after OpenConn.
''' </summary>
Public Class ConnTests
    Sub New()
        TestDB.Connect()
    End Sub

    <Fact> Sub ConnectTestAndClose()
        Conn.TestConn()
        Assert.Equal(ConnectionState.Open, Conn.MySQLConn.State)
        Conn.CloseConn()
        Assert.Equal(ConnectionState.Closed, CurrentDB.State)
        Conn.OpenConn()
        Assert.Same(CurrentDB, Conn.MySQLConn)
        Conn.TestConn()
    End Sub
End Class
