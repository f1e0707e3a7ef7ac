''' <summary>
''' Memoises query results keyed by command text plus parameter names and values: the first call for
''' a key runs the query on a new connection and stores the DataTable, and later calls get that same
''' instance until InvalidateCache clears it together with the article cache.
''' </summary>
Public Module ModuleTableCache

    Private tableCache As Dictionary(Of String, DataTable) = New Dictionary(Of String, DataTable)

    Public Sub InvalidateCache()
        tableCache.Clear()
        ModuleArtikel.ResetCache()
    End Sub

    Public Function TryGetFromCache(cmd As MySql.Data.MySqlClient.MySqlCommand) As DataTable
        Dim cacheName As String = GetCacheName(cmd)
        If tableCache.ContainsKey(cacheName) Then
            Return tableCache(cacheName)
        Else
            Dim result As DataTable = OpenRecordsetInMemoryWithNewConnection(cmd)
            tableCache.Add(cacheName, result)
            Return result
        End If
    End Function

    Public Function GetCacheName(cmd As MySql.Data.MySqlClient.MySqlCommand) As String
        ' Key is the SQL text followed by |name=value per parameter, e.g. sql|id=5, with NULL for
        ' a missing value.
        Dim result As New Text.StringBuilder(cmd.CommandText)
        For Each param As MySql.Data.MySqlClient.MySqlParameter In cmd.Parameters
            result.Append("|")
            result.Append(param.ParameterName)
            result.Append("=")
            result.Append(If(param.Value Is Nothing, "NULL", param.Value.ToString()))
        Next
        Return result.ToString()
    End Function
End Module
