''' <summary>
''' Contract for a sink that accepts text one line per WriteLine call.
''' </summary>
Public Interface InterfaceLogger
    Sub WriteLine(ByVal s As String)
End Interface
