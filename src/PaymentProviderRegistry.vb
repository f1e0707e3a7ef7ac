''' <summary>
''' Keeps a process-wide list of payment providers, created on first registration, so unregistering
''' needs at least one earlier registration.
''' </summary>
Public Class PaymentProviderRegistry
    Public Shared registeredProviders As List(Of InterfacePaymentProvider)
    Public Shared Sub RegisterPaymentProvider(paymentProvider As InterfacePaymentProvider)
        If registeredProviders Is Nothing Then registeredProviders = New List(Of InterfacePaymentProvider)
        registeredProviders.Add(paymentProvider)
    End Sub
    Public Shared Sub UnregisterPaymentProvider(paymentProvider As InterfacePaymentProvider)
        registeredProviders.Remove(paymentProvider)
    End Sub
End Class
