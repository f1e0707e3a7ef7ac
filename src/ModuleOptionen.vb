' Parses an article's option string, options separated by | and each optionally name=value, into
' ArtikelOption objects, each carrying a surcharge summed from the decimal-comma numbers in that
' option's text.
Imports System.Text.RegularExpressions

Public Module ModuleOptionen
    Public Function ParseOptionen(modifikationen As String) As List(Of ArtikelOption)
        Dim optionen As New List(Of ArtikelOption)
        Try
            Dim options = modifikationen.Split({"|"}, StringSplitOptions.None)
            For Each opt In options
                opt = opt.Replace(vbCrLf, "")
                Dim optelements = opt.Split({"="}, StringSplitOptions.None)
                Dim bez As String = opt
                Dim value As String = ""
                ' Only the text before the first = becomes the name and the text up to a second =
                ' the value; without =, the whole option is the name with an empty value.
                If optelements.Count > 1 Then
                    bez = opt.Split({"="}, StringSplitOptions.None)(0)
                    value = opt.Split({"="}, StringSplitOptions.None)(1)
                End If
                ' Names of two characters or fewer, such as the empty piece after a trailing |,
                ' are dropped.
                If bez.Length > 2 Then
                    Dim price As Decimal = GetPreisModifikationen(opt)
                    optionen.Add(New ArtikelOption(bez, price, value))
                End If
            Next
        Catch ex As Exception

        End Try
        Return optionen
    End Function
    Public Function GetPreisModifikationen(modifik As String) As Decimal
        Dim result As Decimal = 0
        ' Matches numbers with a comma and exactly two decimals, e.g. Käse 1,50|Ei -0,30 yields
        ' 1,50 and -0,30 for the two options; CDec parses with the current culture.
        Dim regex As New Regex("(?<Aufpreis>-*\d*,\d\d)")
        For Each match As Match In regex.Matches(modifik)
            If match.Groups("Aufpreis").Success Then
                result += CDec(match.Groups("Aufpreis").Value)
            End If
        Next
        Return result
    End Function

End Module
