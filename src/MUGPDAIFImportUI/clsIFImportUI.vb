' Declares the contract for an import UI component: properties for connection, login, record
' identifier, finger selection and image settings, alongside a Boolean-returning Display and an
' Integer-returning DeInit.
Option Strict On
Option Explicit On

Public Interface clsIFImportUI
    Function Display() As Boolean
    Function DeInit() As Integer

    ''' <summary>
    ''' The members carry explicit values starting at 1, so an ImageType that was never assigned
    ''' holds 0, which matches no named member.
    ''' </summary>
    Enum MUGPDAImageType
        MUGPDAImageType_BMP = 1
        MUGPDAImageType_JPEG = 2
        MUGPDAImageType_WSQ = 3
    End Enum

    Property CommURL As String
    Property SQLServer As String
    Property DSN As String
    Property DBUserName As String
    Property DBPassword As String
    Property Site As String
    Property SI_ID As String
    Property UserName As String
    Property Password As String
    Property Top_D_ID As String
    Property Parent_D_ID As String
    Property D_ID As String
    Property Top_R_ID As String
    Property Parent_R_ID As String
    Property R_ID As String
    Property F_ID As String
    Property FI_ID As String
    Property ReturnImageByteArrayToCaller As Boolean
    Property ImageByteArray As Byte()
    Property ImageType As MUGPDAImageType
    Property Compress As Boolean
    Property Finger As String
    Property Local As Boolean
    Property LimitFingers As Boolean
    Property LimitedFingers As String()
    Property NumLimitedFingers As Integer
    Property KeepAlive As Boolean
End Interface
