' Stand-in for the Symbol SDK types the card-reader sample uses: the read and status data of
' Symbol.MagStripe and Symbol.Win32.PlatformType (the name of the platform it runs on).
Namespace Symbol.MagStripe

    Public Class CreditCardReaderData
        Public Text As String
    End Class

    Public Class MagStripeStatus
        Public Text As String
    End Class

End Namespace

Namespace Symbol

    Public Class Win32
        Public Shared ReadOnly Property PlatformType() As String
            Get
                Return Environment.OSVersion.Platform.ToString()
            End Get
        End Property
    End Class

End Namespace
