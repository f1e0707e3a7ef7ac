' Writes each log line, stamped with the time and thread id, to debug output, to LogEvent
' subscribers and, once a file name is set, to the end of a log file. Init sets the file name only
' once; SetLogFilename always replaces it.
Imports System.IO
Imports System.Text
Public Module ModuleLog
    Private LOG_FILENAME As String
    Public Event LogEvent(ByVal logLine As String)

    Public Sub Init(ByVal logFileName As String)
        ' After the first Init, later calls change nothing.
        If IsNothing(LOG_FILENAME) = False Then
            Return
        End If
        LOG_FILENAME = logFileName

        ' A Nothing argument falls back to IntraSell.log in the folder of IntraSell_Net.exe.
        If IsNothing(LOG_FILENAME) Then LOG_FILENAME = GetAppPath("IntraSell_Net.exe") & "\IntraSell.log"
    End Sub

    Public Sub SetLogFilename(ByVal logFileName As String)
        LOG_FILENAME = logFileName
    End Sub

    Public Sub WriteLog(ByVal logEntry As String)
        Try
            Dim sb As New StringBuilder
            sb.AppendLine(Now & "|" & Threading.Thread.CurrentThread.ManagedThreadId & "| " & logEntry)
            Debug.Print(sb.ToString)
            ' Subscribers get the line before the file write, so they still see it if writing
            ' fails.
            RaiseEvent LogEvent(sb.ToString)
            If IsNothing(LOG_FILENAME) = False Then
                Using tw As StreamWriter = New StreamWriter(LOG_FILENAME, True)
                    tw.Write(sb.ToString)
                End Using
            End If
        Catch ex As Exception
            ' Errors such as a locked file only go to debug output, so they never reach the
            ' caller.
            Debug.Print(ex.Message)
        End Try
    End Sub

    Public Sub WriteLog(ByRef ex As Exception)
        WriteLog("Exception: " & ex.Message)
        WriteLog("Exception Stack: " & ex.StackTrace)
    End Sub

    Public Sub WriteDebug(ByVal logEntry As String)
        ' Debug logging depends only on whether the variable exists, not on its value.
        Dim aktiv = (Environment.GetEnvironmentVariable("LOG_DEBUG_AKTIV") IsNot Nothing)
        If aktiv Then WriteLog(logEntry)
    End Sub


End Module
