''' <summary>
''' Holds purchase, net and gross prices as independent settable values, plus a tax rate and a
''' read-only tax amount.
''' </summary>
Public Class Preis
    Public Property EKPreis As Double
    Public Property NettoPreis As Double
    Public Property BruttoPreis As Double
    Public ReadOnly Property Mwst As Double
        Get
            ' Derived from both prices, not MwstSatz: 119 - 100 = 19.
            Return BruttoPreis - NettoPreis
        End Get
    End Property
    ''' <summary>
    ''' No member here reads MwstSatz, so changing it leaves Mwst unchanged.
    ''' </summary>
    Public Property MwstSatz As Decimal
End Class
