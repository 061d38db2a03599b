''' <summary>
''' Maps between finger codes and their two-letter print labels.
''' </summary>
Public Class clsFingers
    ''' Possible fingers/palms/lifts/slaps to be processed and stored.
    Public Enum Fingers As Integer
        ''' <summary>
        ''' Invalid is what GetPrintNumber returns for any label it does not recognise, so callers
        ''' should test for it rather than for None.
        ''' </summary>
        Invalid = -1
        None = 0 'there are no fingers with a value of 0 (zero)
        ''' <summary>
        ''' Codes 1 to 10 are the only ones with labels, so GetPrintLabel(GetPrintNumber(x)) gives
        ''' back x for each of the ten labels.
        ''' </summary>
        RightThumb = 1
        RightIndex = 2
        RightMiddle = 3
        RightRing = 4
        RightLittle = 5
        LeftThumb = 6
        LeftIndex = 7
        LeftMiddle = 8
        LeftRing = 9
        LeftLittle = 10
        ''' <summary>
        ''' Codes 11 to 22 (slaps and palms) have no print label in either direction.
        ''' </summary>
        LeftSlap = 11
        LeftThumbSlap = 12
        RightThumbSlap = 13
        RightSlap = 14
        RightWriterPalm = 15
        RightLowerPalm = 16
        RightUpperPalm = 17
        LeftWriterPalm = 18
        LeftLowerPalm = 19
        LeftUpperPalm = 20
        LeftFullPalm = 21
        RightFullPalm = 22
    End Enum

    ''' Print Number
    Public Function GetPrintNumber(ByVal sLabel As String) As Fingers
        Dim iReturn As Fingers
        ' Matching is exact and follows the Option Compare setting, so "rt" matches RightThumb
        ' only under Option Compare Text.
        Select Case sLabel
            Case "RT"
                iReturn = Fingers.RightThumb
            Case "RI"
                iReturn = Fingers.RightIndex
            Case "RM"
                iReturn = Fingers.RightMiddle
            Case "RR"
                iReturn = Fingers.RightRing
            Case "RL"
                iReturn = Fingers.RightLittle
            Case "LT"
                iReturn = Fingers.LeftThumb
            Case "LI"
                iReturn = Fingers.LeftIndex
            Case "LM"
                iReturn = Fingers.LeftMiddle
            Case "LR"
                iReturn = Fingers.LeftRing
            Case "LL"
                iReturn = Fingers.LeftLittle
            ' Empty text, Nothing, lowercase labels under Binary comparison and longer strings all
            ' end here, giving -1 rather than None (0).
            Case Else
                iReturn = Fingers.Invalid
        End Select
        Return iReturn
    End Function 'GetPrintNumber

    ''' Print Label
    Public Function GetPrintLabel(ByVal iFinger As Fingers) As String
        Dim sReturn As String
        ' Each label is the hand letter followed by the finger letter, so LeftRing (9) gives "L"
        ' plus "R", which is "LR".
        Select Case iFinger
            Case Fingers.RightThumb
                sReturn = "RT"
            Case Fingers.RightIndex
                sReturn = "RI"
            Case Fingers.RightMiddle
                sReturn = "RM"
            Case Fingers.RightRing
                sReturn = "RR"
            Case Fingers.RightLittle
                sReturn = "RL"
            Case Fingers.LeftThumb
                sReturn = "LT"
            Case Fingers.LeftIndex
                sReturn = "LI"
            Case Fingers.LeftMiddle
                sReturn = "LM"
            Case Fingers.LeftRing
                sReturn = "LR"
            Case Fingers.LeftLittle
                sReturn = "LL"
            ' None, Invalid, the slap and palm codes and any integer cast to Fingers outside the
            ' enum all give the same empty string, so the result alone cannot tell them apart.
            Case Else
                sReturn = ""
        End Select
        Return sReturn
    End Function 'GetPrintLabel


End Class   'clsFingers
