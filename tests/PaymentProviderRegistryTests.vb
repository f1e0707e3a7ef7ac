''' <summary>
''' Checks that the payment provider registry adds and removes providers. Two do-nothing providers
''' are registered and one is removed. The shared registeredProviders list must then hold only the
''' other, so the test expects the list to start empty.
''' </summary>
Public Class PaymentProviderRegistryTests
    ''' <summary>
    ''' The smallest provider that the test hands in.
    ''' </summary>
    Private Class Provider
        Implements InterfacePaymentProvider
        ''' <summary>
        ''' The events are declared only to satisfy the interface; nothing here raises them.
        ''' </summary>
        Public Event PurchaseOK(amount As Decimal) Implements InterfacePaymentProvider.PurchaseOK
        Public Event PurchaseFailed(reason As String) Implements InterfacePaymentProvider.PurchaseFailed
        Public Event PurchaseTimeout() Implements InterfacePaymentProvider.PurchaseTimeout
        Public Event BalanceOK(merchantReceipt As String) Implements InterfacePaymentProvider.BalanceOK
        Public Event BalanceFailed(reason As String) Implements InterfacePaymentProvider.BalanceFailed
        ''' <summary>
        ''' Returning Nothing is enough because the registry test never asks for a button.
        ''' </summary>
        Public Function GetPaymentButton() As Button Implements InterfacePaymentProvider.GetPaymentButton
            Return Nothing
        End Function
        Public Function GetBalanceButton() As Button Implements InterfacePaymentProvider.GetBalanceButton
            Return Nothing
        End Function
        Public Sub InitProvider() Implements InterfacePaymentProvider.InitProvider
        End Sub
        Public Sub SetAmount(amount As Decimal, currency As String) Implements InterfacePaymentProvider.SetAmount
        End Sub
        Public Sub Purchase(amount As Decimal, currency As String) Implements InterfacePaymentProvider.Purchase
        End Sub
        Public Sub Cancel(amount As Decimal) Implements InterfacePaymentProvider.Cancel
        End Sub
        Public Sub Balance() Implements InterfacePaymentProvider.Balance
        End Sub
        Public Sub DisposeProvider() Implements InterfacePaymentProvider.DisposeProvider
        End Sub
    End Class

    <Fact> Sub RegisterAndUnregister()
        Dim card As New Provider, cash As New Provider
        PaymentProviderRegistry.RegisterPaymentProvider(card)
        PaymentProviderRegistry.RegisterPaymentProvider(cash)
        PaymentProviderRegistry.UnregisterPaymentProvider(card)
        ' Both providers are instances of the same class, yet removing card leaves cash, so
        ' removal goes by object rather than by type.
        Assert.Equal({cash}, PaymentProviderRegistry.registeredProviders)
    End Sub
End Class
