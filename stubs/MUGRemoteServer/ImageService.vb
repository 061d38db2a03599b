' Stand-in for the remote server's image store ("Image": SaveImage, EnrollFingerprint,
' RetrieveBlob, RetrieveFullBlob), kept in the Objects table.
' SaveImage oArgs: {Site, SI_ID, UserName, Top_D_ID, Parent_D_ID, D_ID, Top_R_ID, Parent_R_ID,
' R_ID, F_ID, FI_ID, ImageType, Compressed, bytes}; EnrollFingerprint: the same with {.., FI_ID,
' Finger, ImageType, bytes}; both answer {O_ID}. RetrieveBlob / RetrieveFullBlob oArgs:
' {Site, UserName, O_ID}, answer {bytes}: the image reduced to REDUCED_SIZE as JPEG / as stored.
Imports System.Drawing
Imports System.Drawing.Imaging

Module ImageService

    Private Const REDUCED_SIZE As Integer = 240
    Private ReadOnly IDS() As String = {"LocationCode", "SI_ID", "UserName", "Top_D_ID", "Parent_D_ID", "D_ID", "Top_R_ID", "Parent_R_ID", "R_ID", "F_ID", "FI_ID"}

    Public Sub Register()
        Server.Register("Image", "SaveImage", AddressOf SaveImage)
        Server.Register("Image", "EnrollFingerprint", AddressOf EnrollFingerprint)
        Server.Register("Image", "RetrieveBlob", AddressOf RetrieveBlob)
        Server.Register("Image", "RetrieveFullBlob", AddressOf RetrieveFullBlob)
    End Sub

    ''' <summary>A compressed image is restored (Huffman-decoded) and stored as the image itself.</summary>
    Private Function SaveImage(ByRef oArgs() As Object, ByRef sLastError As String) As Integer
        Dim bBlob() As Byte = CType(oArgs(13), Byte())
        If CBool(oArgs(12)) Then bBlob = Uncompress(bBlob)
        Return Store(oArgs, Nothing, CStr(oArgs(11)), False, bBlob)
    End Function

    Private Function EnrollFingerprint(ByRef oArgs() As Object, ByRef sLastError As String) As Integer
        Return Store(oArgs, CStr(oArgs(11)), CStr(oArgs(12)), False, CType(oArgs(13), Byte()))
    End Function

    Private Function Store(ByRef oArgs() As Object, ByVal sFinger As String, ByVal sImageType As String, ByVal bCompressed As Boolean, ByVal bBlob() As Byte) As Integer
        Dim oValues As New Dictionary(Of String, Object)
        For i As Integer = 0 To IDS.Length - 1
            oValues(IDS(i)) = oArgs(i)
        Next
        oValues("Finger") = sFinger
        oValues("ImageType") = sImageType
        oValues("Compressed") = If(bCompressed, 1, 0)
        oValues("Blob") = bBlob
        Dim oResult As SqlResult = Database.Run("INSERT INTO Objects (" & String.Join(", ", IDS) & ", Finger, ImageType, Compressed, Blob) " &
                                                "VALUES (@" & String.Join(", @", IDS) & ", @Finger, @ImageType, @Compressed, @Blob); " &
                                                "SELECT last_insert_rowid() AS O_ID;", oValues)
        oArgs = New Object() {CInt(oResult.Rows(0)(0))}
        Return 0
    End Function

    Private Function RetrieveFullBlob(ByRef oArgs() As Object, ByRef sLastError As String) As Integer
        Dim oResult As SqlResult = Find(CStr(oArgs(2)), sLastError)
        If oResult Is Nothing Then Return 1
        oArgs = New Object() {oResult.Rows(0)(0)}
        Return 0
    End Function

    Private Function RetrieveBlob(ByRef oArgs() As Object, ByRef sLastError As String) As Integer
        Dim oResult As SqlResult = Find(CStr(oArgs(2)), sLastError)
        If oResult Is Nothing Then Return 1
        Using oImage As Bitmap = DecodeImage(CType(oResult.Rows(0)(0), Byte()), CStr(oResult.Rows(0)(1)), CLng(oResult.Rows(0)(2)) <> 0)
            Dim dScale As Double = Math.Min(1.0, REDUCED_SIZE / Math.Max(oImage.Width, oImage.Height))
            Using oReduced As New Bitmap(oImage, Math.Max(1, CInt(oImage.Width * dScale)), Math.Max(1, CInt(oImage.Height * dScale)))
                Dim oStream As New MemoryStream
                oReduced.Save(oStream, ImageFormat.Jpeg)
                oArgs = New Object() {oStream.ToArray()}
            End Using
        End Using
        Return 0
    End Function

    ''' <summary>The stored image as a bitmap.</summary>
    Public Function DecodeImage(ByVal bBlob() As Byte, ByVal sImageType As String, ByVal bCompressed As Boolean) As Bitmap
        If bCompressed Then bBlob = Uncompress(bBlob)
        Return New Bitmap(New MemoryStream(bBlob))
    End Function

    ''' <summary>The bytes of an image compressed with MUGPDAHuffman's EncodeFile.</summary>
    Private Function Uncompress(ByVal bBlob() As Byte) As Byte()
        Dim sFile As String = Path.GetTempFileName()
        Dim oHuffman As New MUGPDAHuffman.clsMUGPDAHuffman
        Try
            File.WriteAllBytes(sFile, bBlob)
            If oHuffman.DecodeFile(sFile, sFile & ".out") <> 0 Then Throw New InvalidDataException(oHuffman.LastError())
            Return File.ReadAllBytes(sFile & ".out")
        Finally
            File.Delete(sFile)
            File.Delete(sFile & ".out")
        End Try
    End Function

    Private Function Find(ByVal sO_ID As String, ByRef sLastError As String) As SqlResult
        Dim oResult As SqlResult = Database.Run("SELECT Blob, ImageType, Compressed FROM Objects WHERE O_ID = @O_ID;",
                                                New Dictionary(Of String, Object) From {{"O_ID", sO_ID}})
        If oResult.Rows.Count = 0 OrElse IsDBNull(oResult.Rows(0)(0)) Then
            sLastError = "Object " & sO_ID & " not found"
            Return Nothing
        End If
        Return oResult
    End Function

End Module
