Imports System.IO
Imports MySql.Data.MySqlClient

''' <summary>
''' The shared MySQL connection and the helpers that every data job runs its SQL through. The
''' given SQL names tables and columns Access-style in square brackets; the helpers turn them into
''' MySQL backticks before the text runs.
''' </summary>
Public Module FunctionsDB
    Public CurrentDB As New MySqlConnection

    ''' <summary>
    ''' Values read by VarValue, kept until ClearCache. SetVarValue keeps them current.
    ''' </summary>
    Private varCache As New Dictionary(Of String, Object)

    Public Sub ConnOpen(connString As String)
        If CurrentDB.State <> ConnectionState.Closed Then CurrentDB.Close()
        CurrentDB.ConnectionString = connString
        CurrentDB.Open()
    End Sub

    Public Sub ConnClose()
        CurrentDB.Close()
    End Sub

    Public Function GetConnString() As String
        Return CurrentDB.ConnectionString
    End Function

    Private Function MySQLText(sql As String) As String
        Return sql.Replace("[", "`").Replace("]", "`")
    End Function

    ''' <summary>
    ''' Runs the work on the command's own connection, or on CurrentDB when it brings none. A
    ''' connection that was closed is opened for the work and closed again afterwards. The command
    ''' keeps its own text (ModuleTableCache names its cache entries by it).
    ''' </summary>
    Private Function Run(Of T)(cmd As MySqlCommand, work As Func(Of MySqlCommand, T)) As T
        If cmd.Connection Is Nothing Then cmd.Connection = CurrentDB
        Dim sql = cmd.CommandText
        cmd.CommandText = MySQLText(sql)
        Dim opened = cmd.Connection.State <> ConnectionState.Open
        If opened Then cmd.Connection.Open()
        Try
            Return work(cmd)
        Finally
            If opened Then cmd.Connection.Close()
            cmd.CommandText = sql
        End Try
    End Function

    Public Function RunSQL(sql As String) As Integer
        Return RunSQL(New MySqlCommand(sql))
    End Function

    Public Function RunSQL(cmd As MySqlCommand) As Integer
        Return Run(cmd, Function(c) c.ExecuteNonQuery())
    End Function

    ''' <summary>
    ''' The first column of the first row, DBNull as it comes; Nothing when there is no row.
    ''' </summary>
    Public Function FirstRow(sql As String) As Object
        Return FirstRow(New MySqlCommand(sql))
    End Function

    Public Function FirstRow(cmd As MySqlCommand) As Object
        Return Run(cmd, Function(c) c.ExecuteScalar())
    End Function

    Public Function OpenRecordsetInMemory(sql As String) As DataTable
        Return OpenRecordsetInMemory(New MySqlCommand(sql))
    End Function

    Public Function OpenRecordsetInMemory(cmd As MySqlCommand) As DataTable
        Return Run(cmd, Function(c)
                            Dim dt As New DataTable
                            Using da As New MySqlDataAdapter(c)
                                da.Fill(dt)
                            End Using
                            Return dt
                        End Function)
    End Function

    Public Function OpenRecordsetInMemoryWithNewConnection(cmd As MySqlCommand) As DataTable
        Using conn As New MySqlConnection(CurrentDB.ConnectionString)
            cmd.Connection = conn
            Return OpenRecordsetInMemory(cmd)
        End Using
    End Function

    Public Function IsNull(value As Object) As Boolean
        Return value Is Nothing OrElse IsDBNull(value)
    End Function

    Public Function NVL(value As Object, defaultValue As Object) As Object
        If IsNull(value) Then Return defaultValue
        Return value
    End Function

    Public Function ExistsVarValue(name As String) As Boolean
        Return VarValue(name) IsNot Nothing
    End Function

    ''' <summary>
    ''' The stored value, or Nothing when the setting does not exist.
    ''' </summary>
    Public Function VarValue(name As String) As Object
        If varCache.ContainsKey(name) Then Return varCache(name)
        Dim cmd As New MySqlCommand("select VarValue from ofVars where VarName=@VarName")
        cmd.Parameters.AddWithValue("VarName", name)
        Dim value = FirstRow(cmd)
        If value IsNot Nothing Then varCache(name) = value
        Return value
    End Function

    Public Function VarValue_Default(name As String, defaultValue As Object) As Object
        Return NVL(VarValue(name), defaultValue)
    End Function

    Public Function VarValue_DefaultBool(name As String, defaultValue As Boolean) As Boolean
        Return CBool(VarValue_Default(name, defaultValue))
    End Function

    Public Sub SetVarValue(name As String, value As String)
        Dim cmd As New MySqlCommand("insert into ofVars (VarName, VarValue) values (@VarName, @VarValue) " &
                                    "on duplicate key update VarValue=@VarValue")
        cmd.Parameters.AddWithValue("VarName", name)
        cmd.Parameters.AddWithValue("VarValue", value)
        RunSQL(cmd)
        varCache(name) = value
    End Sub

    Public Sub ClearCache()
        varCache.Clear()
    End Sub

    ''' <summary>
    ''' The highest value of field plus 1 over the rows that match where (all rows when where is
    ''' empty), 1 for no rows. With newConnection the query runs on a connection of its own, made
    ''' from CurrentDB's connection string, so it sees only committed rows.
    ''' </summary>
    Public Function NextId(table As String, field As String, where As String, Optional newConnection As Boolean = False) As Integer
        Dim sql = "select max(`" & field & "`) from `" & table & "`"
        If where <> "" Then sql &= " where " & where
        Dim cmd As New MySqlCommand(sql)
        If newConnection Then cmd.Connection = New MySqlConnection(CurrentDB.ConnectionString)
        Return CInt(NVL(FirstRow(cmd), 0)) + 1
    End Function

    Public Sub HandleAppError(ex As Exception, Optional info As String = "", Optional silent As Boolean = False)
        If info <> "" Then WriteLog(info)
        WriteLog(ex)
        If Not silent Then MsgBox(ex.Message, MsgBoxStyle.Critical)
    End Sub

    ''' <summary>
    ''' The folder of the running program, without a trailing separator.
    ''' </summary>
    Public Function GetAppPath(exeName As String) As String
        Return AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar)
    End Function
End Module
