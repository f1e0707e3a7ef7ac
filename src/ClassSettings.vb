' Keeps key/value settings in an XML file whose location comes from the command line or a fixed
' default. Reads load the file once into a typed settings table and then answer from that cached
' table. Every write reloads the file, changes or adds the row and saves the whole table back. It
' also clears the loaded flag, so the next read goes to disk again.
Imports System.IO

Public Class ClassSettings
    Implements IDisposable

    Private data As dsSettings.SettingsDataTable
    ''' <summary>
    ''' True once Read has filled data from disk; Write and WriteBoolean reset it so later reads
    ''' pick up the saved file.
    ''' </summary>
    Private loadedForReading As Boolean = False
    Private disposedValue As Boolean

    Private Shared DEFAULT_DATA_PATH$ = "c:\IntraSell_Net\"
    Private Shared DEFAULT_FILENAME$ = DEFAULT_DATA_PATH & "IntraSell_Net_Settings.xml"

    ''' <summary>
    ''' Every argument is scanned, including the program path at index 0; the first beginning with
    ''' configfile wins and the text between its first and any second equals sign is returned, so
    ''' configfile=d:\s.xml gives d:\s.xml. Only an argument exactly equal to localconfig selects
    ''' the bare file name, which resolves against the current directory.
    ''' </summary>
    Public Shared Function GetFileName() As String
        Dim allArgs = Environment.GetCommandLineArgs
        For Each arg In allArgs
            If arg.StartsWith("configfile") Then
                Return arg.Split("=")(1)
            End If
        Next

        If allArgs.Contains("localconfig") Then
            Return "IntraSell_Net_Settings.xml"
        End If

        Return DEFAULT_FILENAME
    End Function

    ''' <summary>
    ''' Same scan as GetFileName, but any argument starting with data matches.
    ''' </summary>
    Public Shared Function GetDataPath() As String
        Dim allArgs = Environment.GetCommandLineArgs
        For Each arg In allArgs
            If arg.StartsWith("data") Then
                Return arg.Split("=")(1)
            End If
        Next

        Return DEFAULT_DATA_PATH
    End Function


    ''' <summary>
    ''' Always builds a new table, so a missing file yields an empty table and Read then returns
    ''' Nothing for every key.
    ''' </summary>
    Private Sub Load()
        Dim sFileName$ = GetFileName()
        data = New dsSettings.SettingsDataTable
        If File.Exists(sFileName) Then data.ReadXml(sFileName)
    End Sub

    Public Function ReadBoolean(ByVal key$) As Boolean
        Try
            If IsNull(Read(key)) Then
                Return False
            Else
                Return CBool(Read(key))
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A missing key gives defaultWert directly; a stored value that CBool cannot convert also ends
    ''' in defaultWert through the catch.
    ''' </summary>
    Public Function ReadBoolean(ByVal key$, ByVal defaultWert As Boolean) As Boolean
        Try
            Dim value = Read(key)
            If Not IsNothing(value) Then
                Return CBool(value)
            Else
                Return defaultWert
            End If
        Catch ex As Exception
            Return defaultWert
        End Try
    End Function

    Public Function Read(ByVal key$) As String
        Try
            If Not loadedForReading Then
                Load()
                loadedForReading = True
            End If
            ' If the key occurs in several rows, the first row's value is used.
            Dim result = (From r As dsSettings.SettingsRow In data Where r.Key = key Select r.Value).FirstOrDefault
            Return result
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Sub Write(ByVal key$, ByVal value$)
        ' Reloading first applies the change to the file's current content rather than to the
        ' table cached by an earlier Read.
        loadedForReading = False
        Load()
        Dim recordExists = False
        ' Every row with this key is updated, not just the first.
        For Each r As dsSettings.SettingsRow In data
            If r.Key = key Then
                r.Value = value
                recordExists = True
            End If
        Next
        If Not recordExists Then
            Dim r As dsSettings.SettingsRow = data.NewSettingsRow
            r.Key = key
            r.Value = value
            data.Rows.Add(r)
        End If

        data.WriteXml(GetFileName)
    End Sub


    Public Sub WriteBoolean(ByVal key$, ByVal value As Boolean)
        loadedForReading = False
        Load()
        Dim recordExists = False
        For Each r As dsSettings.SettingsRow In data
            If r.Key = key Then
                ' Boolean.ToString stores True or False, which CBool in ReadBoolean converts back.
                r.Value = value.ToString
                recordExists = True
            End If
        Next
        If Not recordExists Then
            Dim r As dsSettings.SettingsRow = data.NewSettingsRow
            r.Key = key
            r.Value = value.ToString
            data.Rows.Add(r)
        End If

        data.WriteXml(GetFileName)
    End Sub

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then

            End If
            data = Nothing
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
