' Stand-in for the DSVII device SDK's Cogent fingerprint converter (sdCogentFPConverter). No Cogent
' licence can be had here, so the software reports itself unlicensed and refuses all work.
Namespace DSVII_CogentFPConverterWrapper

    Public Class sdCogentFPConverter

        ' 1 when the Cogent matching software is licensed on this unit; never here.
        Public ReadOnly Property SoftwareLicensed() As Integer
            Get
                Return 0
            End Get
        End Property

        Public Function EncodeCogentFpTemplateFromFile(ByVal sFileName As String) As Byte()
            Throw New InvalidOperationException("Cogent fingerprint software not licensed.")
        End Function

        Public Function MatchCogentFpTemplates(ByVal oTemplate1() As Byte, ByVal oTemplate2() As Byte) As Integer
            Throw New InvalidOperationException("Cogent fingerprint software not licensed.")
        End Function

    End Class

End Namespace
