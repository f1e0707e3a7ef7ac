' Stand-in for the local Access (Jet) database of the slips, which cannot run here: a SQLite
' connection whose commands rewrite the Jet forms that the slips' SQL uses into SQLite before they
' run. "a & b" joins text with Null taken as "" (jettext), right() becomes jetright() (RIGHT is a
' SQLite keyword), date() and date()-N become SQLite dates, and format(), now(), hour() and
' minute() are registered on the connection.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

Public Class JetSqliteConnection
    Inherits SqliteConnection

    Public Sub New(connectionString As String)
        MyBase.New(connectionString)
        ' Formats by .NET number patterns on a Double, unlike Jet's Format, which also takes dates
        ' and text and uses its own pattern codes; a value that is not a number fails here.
        CreateFunction(Of Object, String, String)("format", Function(value, pattern) If(IsDBNull(value), Nothing, Convert.ToDouble(value).ToString(pattern)))
        CreateFunction(Of Object, String)("jettext", Function(value) If(IsDBNull(value), "", Convert.ToString(value)))
        CreateFunction(Of Object, Integer, String)("jetright", Function(value, length) JetRight(value, length))
        ' Gives text in the current culture's form, unlike Jet's Now(), which gives a date/time
        ' value.
        CreateFunction(Of String)("now", Function() DateTime.Now.ToString())
        CreateFunction(Of Object, Object)("hour", Function(value) If(IsDBNull(value), Nothing, CObj(ToDate(value).Hour)))
        CreateFunction(Of Object, Object)("minute", Function(value) If(IsDBNull(value), Nothing, CObj(ToDate(value).Minute)))
    End Sub

    Private Shared Function JetRight(value As Object, length As Integer) As String
        If IsDBNull(value) Then Return Nothing
        Dim text = Convert.ToString(value)
        Return text.Substring(Math.Max(0, text.Length - length))
    End Function

    Private Shared Function ToDate(value As Object) As DateTime
        If TypeOf value Is String Then Return DateTime.Parse(CStr(value), CultureInfo.InvariantCulture)
        Return Convert.ToDateTime(value)
    End Function

    Public Overrides Function CreateCommand() As SqliteCommand
        Return New JetSqliteCommand With {.Connection = Me}
    End Function
End Class

Public Class JetSqliteCommand
    Inherits SqliteCommand

    Private Shared ReadOnly Tokens As New Regex("'(?:[^']|'')*'|[@:$]?\w+(?:\.\w+)*|<=|>=|<>|\S")
    Private Shared ReadOnly Boundaries As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        ",", "&", "=", "<", ">", "<=", ">=", "<>", ";", "select", "from", "where", "and", "or", "not", "as",
        "order", "group", "by", "having", "on", "asc", "desc", "like", "in", "is", "between"}

    Public Overrides Property CommandText As String
        Get
            Return MyBase.CommandText
        End Get
        Set(value As String)
            MyBase.CommandText = ToSqlite(value)
        End Set
    End Property

    Public Shared Function ToSqlite(jetSql As String) As String
        Dim tks As New List(Of String)
        For Each m As Match In Tokens.Matches(If(jetSql, ""))
            tks.Add(m.Value)
        Next
        For i = tks.Count - 1 To 0 Step -1
            If i + 1 < tks.Count AndAlso tks(i + 1) = "(" Then
                If tks(i).Equals("right", StringComparison.OrdinalIgnoreCase) Then tks(i) = "jetright"
                If tks(i).Equals("date", StringComparison.OrdinalIgnoreCase) AndAlso i + 2 < tks.Count AndAlso tks(i + 2) = ")" Then
                    If i + 4 < tks.Count AndAlso tks(i + 3) = "-" AndAlso IsNumeric(tks(i + 4)) Then
                        ' Yields SQLite date text (yyyy-mm-dd) for local today minus N days, where
                        ' Jet's Date() gives a date value.
                        tks(i) = "date('now','localtime','-" & tks(i + 4) & " days')"
                        tks.RemoveRange(i + 1, 4)
                    Else
                        tks(i) = "date('now','localtime')"
                        tks.RemoveRange(i + 1, 2)
                    End If
                End If
            End If
        Next
        ' Every operand of & is wrapped in jettext(), so Null joins as "" as in Jet.
        Dim opens(tks.Count), closes(tks.Count) As Integer
        Dim wrapped As New HashSet(Of Integer)
        For i = 0 To tks.Count - 1
            If tks(i) = "&" Then
                tks(i) = "||"
                For Each far In {OperandEnd(tks, i, -1), OperandEnd(tks, i, 1)}
                    Dim first = If(far < i, far, i + 1)
                    Dim last = If(far < i, i - 1, far)
                    If wrapped.Add(first) Then
                        opens(first) += 1
                        closes(last) += 1
                    End If
                Next
            End If
        Next
        Dim sql As New List(Of String)
        For i = 0 To tks.Count - 1
            sql.Add(String.Concat(Enumerable.Repeat("jettext(", opens(i))) & tks(i) & New String(")"c, closes(i)))
        Next
        Return String.Join(" ", sql)
    End Function

    ''' <summary>
    ''' The index of the operand's far end, from the & at index at, walking in direction stepBy.
    ''' </summary>
    Private Shared Function OperandEnd(tks As List(Of String), at As Integer, stepBy As Integer) As Integer
        Dim depth = 0
        Dim i = at + stepBy
        Dim opening = If(stepBy > 0, "(", ")"), closing = If(stepBy > 0, ")", "(")
        While i >= 0 AndAlso i < tks.Count
            If tks(i) = opening Then
                depth += 1
            ElseIf tks(i) = closing Then
                If depth = 0 Then Exit While
                depth -= 1
            ElseIf depth = 0 AndAlso (Boundaries.Contains(tks(i)) OrElse tks(i) = "||") Then
                Exit While
            End If
            i += stepBy
        End While
        Return i - stepBy
    End Function
End Class
