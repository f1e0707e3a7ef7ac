' Normalises phone numbers: CleanMobileNr forces a digit string starting with 436 or returns
' empty, while CleanPhoneNumber only strips non-digits and keeps a leading plus.
Imports System.Text

Public Module ModuleSMS
    Public Function CleanMobileNr(MobileNr As String) As String
        Dim res = ""
        ' %2B is a URL-encoded plus; the plus is then dropped with the other non-digits anyway.
        MobileNr = Replace(MobileNr, "%2B", "+")
        For i = 0 To Len(MobileNr) - 1
            If IsNumeric(MobileNr.Substring(i, 1)) Then
                res &= MobileNr.Substring(i, 1)
            End If
        Next
        While res.StartsWith("0")
            res = res.Substring(1)
        End While
        ' E.g. 0664 123 becomes 664123, then 43664123 and passes; 0043664 loses its zeros to 43664
        ' and stays; 0512 becomes 43512 and yields empty.
        If Not res.StartsWith("436") Then
            res = "43" & res
        End If
        If Not res.StartsWith("436") Then
            Return ""
        End If
        Return res
    End Function
    Public Function CleanPhoneNumber(ByVal input As String) As String
        If String.IsNullOrEmpty(input) Then
            Return String.Empty
        End If

        Dim sb As StringBuilder = New StringBuilder()
        ' Only whitespace may precede the plus; digits anywhere are kept, so +43 (664) 1 gives
        ' +436641.
        Dim plusPrefix As Boolean = input.TrimStart().StartsWith("+")

        If plusPrefix Then
            sb.Append("+"c)
        End If

        For Each c As Char In input
            If Char.IsDigit(c) Then
                sb.Append(c)
            End If
        Next

        Return sb.ToString()
    End Function

End Module
