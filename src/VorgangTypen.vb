''' <summary>
''' Fixed two- or three-letter codes for kinds of Vorgang, kept as string constants so every
''' comparison uses the same spelling.
''' </summary>
Public Structure VorgangTypen
    Public Const AN As String = "AN"
    Public Const AU As String = "AU"
    Public Const AR As String = "AR"
    Public Const LI As String = "LI"
    Public Const RE As String = "RE"
    Public Const GU As String = "GU"
    Public Const LE As String = "LE"
    Public Const LA As String = "LA"
    Public Const LAU As String = "LAU"
    Public Const KU As String = "KU"
End Structure
