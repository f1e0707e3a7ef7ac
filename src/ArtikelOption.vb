''' <summary>
''' One option of an article, as ModuleOptionen.ParseOptionen reads it from "Name=Wert".
''' </summary>
Public Class ArtikelOption
    Public Property Bezeichnung As String
    Public Property Aufpreis As Decimal
    Public Property Wert As String

    Public Sub New(bezeichnung As String, aufpreis As Decimal, wert As String)
        Me.Bezeichnung = bezeichnung
        Me.Aufpreis = aufpreis
        Me.Wert = wert
    End Sub
End Class
