' Stand-in for the DSVII device SDK's Identix fingerprint converter (sdIdentixFPConverter). No Identix
' licence can be had here, so the software reports itself unlicensed and refuses all work.
Namespace DSVII_IdentixFPConverterWrapper

    Public Class sdIdentixFPConverter

        ' 1 when the Identix matching software is licensed on this unit; never here.
        Public ReadOnly Property SoftwareLicensed() As Integer
            Get
                Return 0
            End Get
        End Property

        Public Function EncodeIdentixFpTemplateFromFile(ByVal sFileName As String) As Byte()
            Throw New InvalidOperationException("Identix fingerprint software not licensed.")
        End Function

        Public Function MatchIdentixFpTemplates(ByVal oTemplate1() As Byte, ByVal oTemplate2() As Byte) As Integer
            Throw New InvalidOperationException("Identix fingerprint software not licensed.")
        End Function

    End Class

End Namespace
