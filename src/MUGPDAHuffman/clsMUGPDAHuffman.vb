Option Explicit On

''' <summary>
''' Huffman compression of a whole file's bytes. The compressed file holds "MHUF", the original
''' length (Int64), the code length of each of the 256 byte values, then the codes, most
''' significant bit first. Codes are canonical, so the lengths are all decoding needs. Each
''' function returns 0 on success and FAILURE (1) on failure, with the message in LastError.
''' </summary>
Public Class clsMUGPDAHuffman

    Private Const MAGIC As String = "MHUF"
    Private m_sLastError As String = ""

    Public Function LastError() As String
        Return m_sLastError
    End Function

    Public Function EncodeFile(ByVal sIn As String, ByVal sOut As String) As Integer
        On Error GoTo ErrorHandler
        Const FAILURE As Integer = 1

        If System.IO.File.Exists(sIn) = False Then
            m_sLastError = "clsMUGPDAHuffman.EncodeFile: file not found: " & sIn
            Return FAILURE
        End If
        Dim bData() As Byte = System.IO.File.ReadAllBytes(sIn)

        Dim lFreq(255) As Long
        For Each b As Byte In bData
            lFreq(b) += 1
        Next
        Dim bLen() As Byte = CodeLengths(lFreq)
        Dim lCode() As Long = CanonicalCodes(bLen)

        Dim lBits As Long = 0
        For i As Integer = 0 To 255
            lBits += lFreq(i) * bLen(i)
        Next
        Dim bPacked(CInt((lBits + 7) \ 8) - 1) As Byte
        Dim lPos As Long = 0
        For Each b As Byte In bData
            For k As Integer = bLen(b) - 1 To 0 Step -1
                If ((lCode(b) >> k) And 1) = 1 Then
                    bPacked(CInt(lPos >> 3)) = bPacked(CInt(lPos >> 3)) Or CByte(&H80 >> CInt(lPos And 7))
                End If
                lPos += 1
            Next
        Next

        Using oWriter As New System.IO.BinaryWriter(System.IO.File.Create(sOut))
            oWriter.Write(System.Text.Encoding.ASCII.GetBytes(MAGIC))
            oWriter.Write(CLng(bData.Length))
            oWriter.Write(bLen)
            oWriter.Write(bPacked)
        End Using
        Return 0

ErrorHandler:
        m_sLastError = "clsMUGPDAHuffman.EncodeFile: " & Err.Number & " - " & Err.Description
        Return FAILURE
    End Function

    Public Function DecodeFile(ByVal sIn As String, ByVal sOut As String) As Integer
        On Error GoTo ErrorHandler
        Const FAILURE As Integer = 1

        If System.IO.File.Exists(sIn) = False Then
            m_sLastError = "clsMUGPDAHuffman.DecodeFile: file not found: " & sIn
            Return FAILURE
        End If
        Dim bFile() As Byte = System.IO.File.ReadAllBytes(sIn)
        If bFile.Length < 268 OrElse System.Text.Encoding.ASCII.GetString(bFile, 0, 4) <> MAGIC Then
            m_sLastError = "clsMUGPDAHuffman.DecodeFile: not a compressed file: " & sIn
            Return FAILURE
        End If
        Dim lLength As Long = BitConverter.ToInt64(bFile, 4)
        Dim bLen(255) As Byte
        Array.Copy(bFile, 12, bLen, 0, 256)

        'symbols in canonical order and the count of codes of each length
        Dim iCount(255) As Integer
        Dim iSymbols As New List(Of Integer)
        For iLen As Integer = 1 To 255
            For i As Integer = 0 To 255
                If bLen(i) = iLen Then
                    iSymbols.Add(i)
                    iCount(iLen) += 1
                End If
            Next
        Next

        Dim bOut(CInt(lLength) - 1) As Byte
        Dim lPos As Long = 268 * 8
        For n As Long = 0 To lLength - 1
            Dim lCode As Long = 0, lFirst As Long = 0, iIndex As Integer = 0
            Dim iLen As Integer = 1
            Do
                If lPos >= bFile.Length * 8L OrElse iLen > 255 Then
                    m_sLastError = "clsMUGPDAHuffman.DecodeFile: compressed data is cut short: " & sIn
                    Return FAILURE
                End If
                lCode = lCode Or ((bFile(CInt(lPos >> 3)) >> CInt(7 - (lPos And 7))) And 1)
                lPos += 1
                If lCode - iCount(iLen) < lFirst Then Exit Do
                iIndex += iCount(iLen)
                lFirst = (lFirst + iCount(iLen)) << 1
                lCode <<= 1
                iLen += 1
            Loop
            bOut(CInt(n)) = CByte(iSymbols(iIndex + CInt(lCode - lFirst)))
        Next

        System.IO.File.WriteAllBytes(sOut, bOut)
        Return 0

ErrorHandler:
        m_sLastError = "clsMUGPDAHuffman.DecodeFile: " & Err.Number & " - " & Err.Description
        Return FAILURE
    End Function

    ''' <summary>
    ''' Code length of each byte value from a Huffman tree of the counts (0 for an absent value,
    ''' 1 when only one value occurs).
    ''' </summary>
    Private Function CodeLengths(ByVal lFreq() As Long) As Byte()
        Dim bLen(255) As Byte
        Dim lWeight As New List(Of Long)
        Dim iParent As New List(Of Integer)
        Dim iOpen As New List(Of Integer)
        For i As Integer = 0 To 255
            lWeight.Add(lFreq(i))
            iParent.Add(-1)
            If lFreq(i) > 0 Then iOpen.Add(i)
        Next
        If iOpen.Count = 1 Then bLen(iOpen(0)) = 1
        'join the two lightest open nodes until one is left
        Do While iOpen.Count > 1
            Dim iNew As Integer = lWeight.Count
            lWeight.Add(0)
            iParent.Add(-1)
            For k As Integer = 1 To 2
                Dim iMin As Integer = 0
                For j As Integer = 1 To iOpen.Count - 1
                    If lWeight(iOpen(j)) < lWeight(iOpen(iMin)) Then iMin = j
                Next
                lWeight(iNew) += lWeight(iOpen(iMin))
                iParent(iOpen(iMin)) = iNew
                iOpen.RemoveAt(iMin)
            Next
            iOpen.Add(iNew)
        Loop
        For i As Integer = 0 To 255
            If lFreq(i) > 0 AndAlso iOpen.Count > 0 AndAlso iParent(i) >= 0 Then
                Dim iNode As Integer = i
                Do While iParent(iNode) >= 0
                    bLen(i) = CByte(bLen(i) + 1)
                    iNode = iParent(iNode)
                Loop
            End If
        Next
        Return bLen
    End Function

    ''' <summary>
    ''' Canonical codes: by length, then by byte value, each the next number of its length.
    ''' </summary>
    Private Function CanonicalCodes(ByVal bLen() As Byte) As Long()
        Dim lCode(255) As Long
        Dim lNext As Long = 0
        For iLen As Integer = 1 To 255
            For i As Integer = 0 To 255
                If bLen(i) = iLen Then
                    lCode(i) = lNext
                    lNext += 1
                End If
            Next
            lNext <<= 1
        Next
        Return lCode
    End Function

End Class
