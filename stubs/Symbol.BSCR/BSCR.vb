' Stand-in for the MC75 bar code / fingerprint reader API (Symbol.BSCR), the members the finger
' capture screen calls. The platen is the device folder's finger.bmp (no file: no finger); the
' reader's image is 256 x 360 pixels, 24-bit, with the print scaled into it.
Imports System.Drawing
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Namespace Symbol.BSCR

    Public Class BSCR

        Public Enum Peripheral
            FingerPrint
        End Enum

        Public Enum State
            Download
        End Enum

        Public Enum FingerPrintState
            Disabled
            Ready
        End Enum

        Public Event StatusUpdated As EventHandler(Of BSCRStatusUpdatedEventArgs)
        Public Event BSCRStateChanged As EventHandler(Of BSCRStateChangedEventArgs)
        Public Event FingerPrintStateChanged As EventHandler(Of FingerPrintStateChangedEventArgs)

        Private Const ImageWidth As Integer = 256
        Private Const ImageHeight As Integer = 360
        Private m_oOwner As Control
        Private m_eFingerPrintState As FingerPrintState = FingerPrintState.Disabled

        ' Events are raised on the owner's (UI) thread.
        Public Sub New(ByVal oOwner As Control)
            m_oOwner = oOwner
        End Sub

        Public Sub SetAutoRecover(ByVal bPeripheral As Boolean, ByVal bReader As Boolean)
        End Sub

        ' Powers the reader; it reports Ready once the caller's message loop runs again.
        Public Sub Enable(ByVal ePeripheral As Peripheral)
            m_eFingerPrintState = FingerPrintState.Ready
            m_oOwner.BeginInvoke(New MethodInvoker(Sub() RaiseEvent FingerPrintStateChanged(Me, New FingerPrintStateChangedEventArgs(m_eFingerPrintState))))
        End Sub

        Public Sub Disable()
            m_eFingerPrintState = FingerPrintState.Disabled
        End Sub

        Public Sub Close()
            m_eFingerPrintState = FingerPrintState.Disabled
            m_oOwner = Nothing
        End Sub

        ' No firmware download happens on this machine.
        Public Sub GetDownloadInfo(<Out()> ByRef sName As String, <Out()> ByRef iOffset As Integer, <Out()> ByRef iSize As Integer)
            sName = ""
            iOffset = 0
            iSize = 0
        End Sub

        ' The platen image, or Nothing while the reader is not Ready or no finger is on it.
        Public Function GrabFingerprintBitmap() As Bitmap
            Dim sFile As String = DeviceFolder.PathOf("finger.bmp")
            If m_eFingerPrintState <> FingerPrintState.Ready OrElse Not File.Exists(sFile) Then Return Nothing
            Dim oImage As New Bitmap(ImageWidth, ImageHeight, Imaging.PixelFormat.Format24bppRgb)
            Using oStream As New MemoryStream(File.ReadAllBytes(sFile)), oPrint As New Bitmap(oStream), g As Graphics = Graphics.FromImage(oImage)
                g.Clear(Color.White)
                g.DrawImage(oPrint, 0, 0, ImageWidth, ImageHeight)
            End Using
            Return oImage
        End Function

    End Class

    Public Class BSCRStatusUpdatedEventArgs
        Inherits EventArgs
    End Class

    Public Class BSCRStateChangedEventArgs
        Inherits EventArgs

        Private m_eState As BSCR.State

        Public Sub New(ByVal eState As BSCR.State)
            m_eState = eState
        End Sub

        Public ReadOnly Property State() As BSCR.State
            Get
                Return m_eState
            End Get
        End Property
    End Class

    Public Class FingerPrintStateChangedEventArgs
        Inherits EventArgs

        Private m_eState As BSCR.FingerPrintState

        Public Sub New(ByVal eState As BSCR.FingerPrintState)
            m_eState = eState
        End Sub

        Public ReadOnly Property State() As BSCR.FingerPrintState
            Get
                Return m_eState
            End Get
        End Property
    End Class

End Namespace
