' Help for this machine's server, not part of the library: MySql.Data 6.9 cannot connect to
' MariaDB 10.10 and later, whose SHOW COLLATION has rows with a NULL Id. Named in the connection
' string as commandinterceptors=MariaDbCollation.CollationInterceptor,MariaDbCollation, it answers
' that query with the collations that have an Id.
Imports System.Data
Imports MySql.Data.MySqlClient

Public Class CollationInterceptor
    Inherits BaseCommandInterceptor

    Public Overrides Function ExecuteReader(sql As String, behavior As CommandBehavior, ByRef returnValue As MySqlDataReader) As Boolean
        If sql <> "SHOW COLLATION" Then Return False
        Dim cmd As New MySqlCommand("SELECT ID AS Id, REPLACE(CHARACTER_SET_NAME, 'utf8mb3', 'utf8') AS Charset " &
                                    "FROM information_schema.COLLATIONS WHERE ID IS NOT NULL", ActiveConnection)
        returnValue = cmd.ExecuteReader(behavior)
        Return True
    End Function
End Class
