''' <summary>
''' String constants for Vorgang status values; case and spacing differ between entries, some upper
''' case with spaces, some lower case, so comparisons must use these exact strings.
''' </summary>
Public Structure VorgangStatus
    Public Const NEU As String = "NEU"
    Public Const ANGENOMMEN = "ANGENOMMEN"
    Public Const KUECHE = "KUECHE"
    Public Const WIRD_ZUGESTELLT = "WIRD ZUGESTELLT"
    Public Const ZUGESTELLT = "ZUGESTELLT"
    Public Const ZUSPAET = "ZUSPAET"
    Public Const NICHT_ZUGESTELLT = "NICHT ZUGESTELLT"
    Public Const ABGESCHLOSSEN = "abgeschlossen"
    Public Const AUSGEDRUCKT = "ausgedruckt"
    Public Const STORNIERT = "storniert"
    Public Const GEPARKT = "Geparkt"
    Public Const ZUGESTELLUNG_BEAUFTRAGT = "ZUGESTELLUNG BEAUFTRAGT"

End Structure
