' Stand-in for the DSVII device SDK's capture licence (License.SetCFLicense) and fingerprint
' capture control (DsFPCapture). The licence check stays in force: no key is accepted, so the
' control refuses to initialise. The platen is finger.bmp in the device folder.
Imports System.IO

Namespace DSVII_DD

    Public Class License
        Friend Shared s_bLicensed As Boolean = False

        ' No key is valid here; returns whether the key was accepted.
        Public Function SetCFLicense(ByVal sKey As String) As Boolean
            s_bLicensed = False
            Return s_bLicensed
        End Function
    End Class

    Public Class DsFPCapture
        Inherits System.Windows.Forms.Control

        Private m_bInitialized As Boolean = False
        Private m_iCaptureDevice As Integer

        Public Property CaptureDevice() As Integer
            Get
                Return m_iCaptureDevice
            End Get
            Set(ByVal Value As Integer)
                m_iCaptureDevice = Value
            End Set
        End Property

        Public Sub ReInitialize()
            m_bInitialized = False
            If Not License.s_bLicensed Then Throw New InvalidOperationException("Capture licence not valid.")
            m_bInitialized = True
        End Sub

        ' 1 while a finger is on the platen, else 0.
        Public ReadOnly Property FingerprintPresent() As Integer
            Get
                CheckInitialized()
                If File.Exists(DeviceFolder.PathOf("finger.bmp")) Then Return 1
                Return 0
            End Get
        End Property

        Public Sub ScanFingerprintToFile(ByVal sFileName As String)
            CheckInitialized()
            File.Copy(DeviceFolder.PathOf("finger.bmp"), sFileName, True)
        End Sub

        Public Sub Calibrate()
            CheckInitialized()
        End Sub

        Private Sub CheckInitialized()
            If Not m_bInitialized Then Throw New InvalidOperationException("Capture device not initialized.")
        End Sub
    End Class

End Namespace
