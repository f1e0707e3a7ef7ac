''' <summary>
''' Contract for objects that can print themselves when given the requesting sender.
''' </summary>
Public Interface InterfacePrintable
    Sub Print(sender As Object)
End Interface
