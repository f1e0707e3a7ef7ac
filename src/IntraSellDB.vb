' Opens the FunctionsDB connection with the given connection string when it is not already open,
' and closes it when the object is disposed. IntraSellVars, IntraSellDictionary and
' IntraSellPreise add nothing and inherit exactly this behaviour.
Imports MySql.Data.MySqlClient
Imports IntraSell_EF
Public Class IntraSellDB
    Implements IDisposable
    Sub Init(connString As String)
        If FunctionsDB.CurrentDB.State <> ConnectionState.Open Then
            FunctionsDB.CurrentDB.ConnectionString = connString
            FunctionsDB.ConnOpen(connString)
        End If
    End Sub

    Private disposedValue As Boolean

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then

            End If
            ' The connection is closed whether disposing is True or False, and disposedValue
            ' ensures this instance closes it only once.
            FunctionsDB.ConnClose()
            Me.disposedValue = True
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class

Public Class IntraSellVars
    Inherits IntraSellDB
End Class

Public Class IntraSellDictionary
    Inherits IntraSellDB
End Class

Public Class IntraSellPreise
    Inherits IntraSellDB
End Class
