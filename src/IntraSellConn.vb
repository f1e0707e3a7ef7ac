' Sets up the shared MySQL connection CurrentDB for IntraSell and passes the same connection
' string to the helper objects vars, kunden, dictionary, preise and vorgang through their Init
' methods. Init is the entry point: it opens the connection first and then initialises each helper
' in turn. TestConn and MySQLConn work on CurrentDB, CloseConn closes it, and Dispose clears the
' helper fields.
Imports System.Data.Entity
Public Class IntraSellConn
    Implements IDisposable


    Public client As Object
    Public vars As New IntraSellVars
    Public kunden As New IntraSellKunden
    Public dictionary As New IntraSellDictionary
    Public preise As New IntraSellPreise
    Public vorgang As New IntraSellVorgang

    Private _connString As String

    Public Sub Init(ByVal connString As String)
        _connString = connString
        ' The connection is opened before the helpers, so IntraSellVorgang.Init finds CurrentDB
        ' open and keeps it instead of setting its connection string again.
        OpenConn()
        vars.Init(connString)
        kunden.Init(connString)
        dictionary.Init(connString)
        preise.Init(connString)
        vorgang.Init(connString)
    End Sub

    Public Sub OpenConn()
        WriteDebug("OpenConn IntraSell")
        ConnOpen(_connString)
    End Sub
    Public Sub TestConn()
        Dim sql As String = "select 1 from ofVars"
        WriteDebug("TestConn IntraSell")
        Dim t = New MySql.Data.MySqlClient.MySqlCommand(sql)
        t.Connection = CurrentDB
        ' The result is discarded: the call only proves that the connection and the ofVars table
        ' respond, and any failure propagates as an exception.
        t.ExecuteScalar()

    End Sub

    Public Sub CloseConn()
        WriteDebug("CloseConn IntraSell")

        ' Errors while closing are written to the log and swallowed, so shutdown continues.
        Try
            ConnClose()
        Catch ex As Exception
            WriteLog(ex.Message)
        End Try
    End Sub

    Public Function MySQLConn() As MySql.Data.MySqlClient.MySqlConnection
        Return CurrentDB
    End Function
#Region "IDisposable Support"
    Private disposedValue As Boolean ' Dient zur Erkennung redundanter Aufrufe.

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then


            End If

            ' After this, any access through these fields throws a NullReferenceException.
            Me.client = Nothing
            Me.vars = Nothing
            Me.kunden = Nothing
            Me.dictionary = Nothing
            Me.preise = Nothing
            Me.vorgang = Nothing

        End If
        Me.disposedValue = True
    End Sub


    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode in dispose(disposing As Boolean) weiter oben ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
