''' <summary>
''' Contract for a payment terminal integration: it supplies its own purchase and balance buttons,
''' takes amounts to set, charge or cancel, and reports outcomes through the purchase and balance
''' events rather than through return values.
''' </summary>
Public Interface InterfacePaymentProvider
    Event PurchaseOK(ByVal amount As Decimal)
    Event PurchaseFailed(ByVal reason As String)
    Event PurchaseTimeout()
    Event BalanceOK(ByVal merchantReceipt As String)
    Event BalanceFailed(ByVal reason As String)

    Function GetPaymentButton() As Button
    Function GetBalanceButton() As Button

    Sub InitProvider()

    Sub SetAmount(ByVal amount As Decimal, ByVal currency As String)
    Sub Purchase(ByVal amount As Decimal, ByVal currency As String)
    Sub Cancel(ByVal amount As Decimal)
    Sub Balance()

    Sub DisposeProvider()
End Interface
