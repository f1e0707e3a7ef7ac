' Runs an SQL query and turns its result into semicolon-separated text with a header row of column
' names, and writes such text to a file, replacing whatever the file held before.
Imports System.IO
Imports System.Text

Public Module ModuleCSV
    Public Function QueryToCSV(sql As String) As String
        Dim csvLine As New StringBuilder
        Dim tbl = OpenRecordsetInMemory(sql)
        For x = 1 To tbl.Columns.Count
            Dim colname = tbl.Columns(x - 1).ColumnName
            ' Every name, the last included, is followed by a semicolon, so each line ends with a
            ' trailing separator.
            csvLine.Append(colname & ";")
        Next
        csvLine.AppendLine()
        For Each row As DataRow In tbl.Rows
            For x = 1 To tbl.Columns.Count
                Dim value As String
                If row(x - 1) Is Nothing Then
                    value = ""
                Else
                    value = row(x - 1).ToString()
                End If
                csvLine.Append(value & ";")
            Next
            csvLine.AppendLine()
        Next
        Return csvLine.ToString
    End Function
    Public Function SaveCSV(content As String, fileName As String) As Boolean
        ' False opens the file for overwriting, not appending.
        Dim newfile As New StreamWriter(fileName, False)
        newfile.WriteLine(content)
        newfile.Close()
        Return True
    End Function


End Module
