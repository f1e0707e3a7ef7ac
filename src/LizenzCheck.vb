''' <summary>
''' Holds the fields of a license check result, together with three string constants that each equal
''' their own name. ToJson builds one JSON object by concatenation. Every value, including Gueltig,
''' MonatlicheGebuehr and both dates, becomes a quoted string using VB's default conversion under
''' the current culture.
''' </summary>
Public Class LizenzCheck
    Public Const LIZENZ_OK As String = "LIZENZ_OK"
    Public Const LIZENZ_ABGELAUFEN As String = "LIZENZ_ABGELAUFEN"
    Public Const LIZENZ_UNGUELTIG As String = "LIZENZ_UNGUELTIG"
    Public Gueltig As Boolean
    Public Ergebnis As String
    Public Lizenzkey As String
    Public UID As String
    Public MonatlicheGebuehr As Decimal
    Public Firma As String
    Public GueltigSeit As Date
    Public GueltigBis As Date

    Public Function ToJson() As String
        Dim json As String
        json = """Ergebnis"":""" & Ergebnis & """"
        json = json & ", ""Gueltig"":""" & Gueltig & """"
        json = json & ", ""Lizenzkey"":""" & Lizenzkey & """"
        json = json & ", ""UID"":""" & UID & """"
        json = json & ", ""MonatlicheGebuehr"":""" & MonatlicheGebuehr & """"
        json = json & ", ""Firma"":""" & Firma & """"
        json = json & ", ""GueltigSeit"":""" & GueltigSeit & """"
        json = json & ", ""GueltigBis"":""" & GueltigBis & """"

        Return "{" & json & "}"
    End Function

End Class
