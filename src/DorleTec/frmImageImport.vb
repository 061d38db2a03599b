Imports Microsoft.WindowsMobile.Forms
Imports OpenNETCF.Drawing.Imaging
Imports OpenNETCF.Drawing
Imports System.Drawing.Imaging
Imports MUGPDAIFImportUI

''' <summary>
''' Modal capture form. Each worker function returns 0 on success and 1 (FAILURE) on failure, with
''' the message left in m_sLastError for the caller to show.
''' </summary>
Public Class frmImageImport
    'This Mugshot capture display
    'encapsulates logic for displaying mugshot
    'to the screen and capturing a mugshot to
    'a .bmp and jpg file.

    'For all service calls, all displays, menus (action/cancel), and images,
    'display widths/heights are based upon screen resolution to
    'accomodate the different screen sizes.
    '
    'Although of public scope, the method
    '   Display()
    'is expected to be used only by the interface library clsMUGPDAIFImportUI,
    'and any other use may cause undefined behavior.

    'All screens and dialogs displayed in the dll should
    'be modal and stop all display and processing at the caller
    'until they have been completed or cancelled.

    'parameters passed from the interface library
    'if more properties are needed add to this region.
    'these are general so most calls can use the same session
    Private m_sPath As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) & System.IO.Path.DirectorySeparatorChar
    ''' <summary>
    ''' Base path with no extension. ".bmp", ".&lt;type&gt;" and ".&lt;type&gt;.cmp" are appended to
    ''' it, so every working file lives beside the executing assembly.
    ''' </summary>
    Private m_sFileName As String = m_sPath & "MUGPDAImage"
    Private m_oDevice As New LordaRel.clsDevice
    Private m_sCommURL As String
    Private m_sSQLServer As String
    Private m_sDSN As String
    Private m_sDBUserName As String
    Private m_sDBPassword As String
    Private m_sSite As String
    Private m_sSI_ID As String
    Private m_sUserName As String
    Private m_sPassword As String
    Private m_sTop_D_ID As String
    Private m_sParent_D_ID As String
    Private m_sD_ID As String
    ''' <summary>
    ''' These three start as empty strings while the other IDs start as Nothing, so SaveImage
    ''' receives "" for any of them the caller never sets.
    ''' </summary>
    Private m_sTop_R_ID As String = ""
    Private m_sParent_R_ID As String = ""
    Private m_sR_ID As String = ""
    Private m_sF_ID As String
    Private m_sFI_ID As String
    Private m_bReturnImageByteArrayToCaller As Boolean
    Private m_oImageByteArray As Byte()
    Private m_eImageType As clsIFImportUI.MUGPDAImageType
    Private m_bCompress As Boolean
    Private m_bLocal As Boolean

    'local env settings / variables
    Private m_bCameraInited As Boolean = False
    Private m_bImageCaptured As Boolean = False
    Private m_bInputPanelEnabled As Boolean
    Private m_oJalmeLio As New JalmeLio.clsJalmeLio
    Private m_bCancelled As Boolean = False
    Private m_sLastError As String
    Private m_bOK As Boolean

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

#End Region

#Region " Public methods "
    Public Property CommURL() As String
        Get
            CommURL = m_sCommURL
        End Get
        Set(ByVal Value As String)
            m_sCommURL = Value
        End Set
    End Property

    Public Property SQLServer() As String
        Get
            SQLServer = m_sSQLServer
        End Get
        Set(ByVal Value As String)
            m_sSQLServer = Value
        End Set
    End Property

    Public Property DSN() As String
        Get
            DSN = m_sDSN
        End Get
        Set(ByVal Value As String)
            m_sDSN = Value
        End Set
    End Property

    Public Property DBUserName() As String
        Get
            DBUserName = m_sDBUserName
        End Get
        Set(ByVal Value As String)
            m_sDBUserName = Value
        End Set
    End Property

    Public Property DBPassword() As String
        Get
            DBPassword = m_sDBPassword
        End Get
        Set(ByVal Value As String)
            m_sDBPassword = Value
        End Set
    End Property

    Public Property Site() As String
        Get
            Site = m_sSite
        End Get
        Set(ByVal Value As String)
            m_sSite = Value
        End Set
    End Property

    Public Property SI_ID() As String
        Get
            SI_ID = m_sSI_ID
        End Get
        Set(ByVal Value As String)
            m_sSI_ID = Value
        End Set
    End Property

    Public Property UserName() As String
        Get
            UserName = m_sUserName
        End Get
        Set(ByVal Value As String)
            m_sUserName = Value
        End Set
    End Property

    Public Property Password() As String
        Get
            Password = m_sPassword
        End Get
        Set(ByVal Value As String)
            m_sPassword = Value
        End Set
    End Property

    Public Property Top_D_ID() As String
        Get
            Top_D_ID = m_sTop_D_ID
        End Get
        Set(ByVal Value As String)
            m_sTop_D_ID = Value
        End Set
    End Property

    Public Property Parent_D_ID() As String
        Get
            Parent_D_ID = m_sParent_D_ID
        End Get
        Set(ByVal Value As String)
            m_sParent_D_ID = Value
        End Set
    End Property

    Public Property D_ID() As String
        Get
            D_ID = m_sD_ID
        End Get
        Set(ByVal Value As String)
            m_sD_ID = Value
        End Set
    End Property

    Public Property Top_R_ID() As String
        Get
            Top_R_ID = m_sTop_R_ID
        End Get
        Set(ByVal Value As String)
            m_sTop_R_ID = Value
        End Set
    End Property

    Public Property Parent_R_ID() As String
        Get
            Parent_R_ID = m_sParent_R_ID
        End Get
        Set(ByVal Value As String)
            m_sParent_R_ID = Value
        End Set
    End Property

    Public Property R_ID() As String
        Get
            R_ID = m_sR_ID
        End Get
        Set(ByVal Value As String)
            m_sR_ID = Value
        End Set
    End Property

    Public Property F_ID() As String
        Get
            F_ID = m_sF_ID
        End Get
        Set(ByVal Value As String)
            m_sF_ID = Value
        End Set
    End Property

    Public Property FI_ID() As String
        Get
            FI_ID = m_sFI_ID
        End Get
        Set(ByVal Value As String)
            m_sFI_ID = Value
        End Set
    End Property

    ''' <summary>
    ''' True puts the result in ImageByteArray. False sends it to the database through SaveImage,
    ''' using the connection properties above.
    ''' </summary>
    Public Property ReturnImageByteArrayToCaller() As Boolean
        Get
            ReturnImageByteArrayToCaller = m_bReturnImageByteArrayToCaller
        End Get
        Set(ByVal Value As Boolean)
            m_bReturnImageByteArrayToCaller = Value
        End Set
    End Property

    ''' <summary>
    ''' Set only by a successful OK with ReturnImageByteArrayToCaller on. Otherwise it keeps
    ''' whatever value it had before.
    ''' </summary>
    Public Property ImageByteArray() As Byte()
        Get
            ImageByteArray = m_oImageByteArray
        End Get
        Set(ByVal Value As Byte())
            m_oImageByteArray = Value
        End Set
    End Property

    ''' <summary>
    ''' Target format for the conversion from the captured .bmp. Its file extension also names the
    ''' output file and is passed to SaveImage.
    ''' </summary>
    Public Property ImageType() As clsIFImportUI.MUGPDAImageType
        Get
            ImageType = m_eImageType
        End Get
        Set(ByVal Value As clsIFImportUI.MUGPDAImageType)
            m_eImageType = Value
        End Set
    End Property

    ''' <summary>
    ''' When True, the bytes returned or sent are the ".cmp" file, not the converted image.
    ''' SaveImage is told which one it gets.
    ''' </summary>
    Public Property Compress() As Boolean
        Get
            Compress = m_bCompress
        End Get
        Set(ByVal Value As Boolean)
            m_bCompress = Value
        End Set
    End Property
    Public Property Local() As Boolean
        Get
            Local = m_bLocal
        End Get
        Set(ByVal Value As Boolean)
            m_bLocal = Value
        End Set
    End Property

    ''' <summary>
    ''' Blocks until the form closes. The result is True only after btnOK_Click completes, because
    ''' m_bOK starts False and Cancel sets it False.
    ''' </summary>
    Public Function Display() As Boolean
        Me.ShowDialog()
        Display = m_bOK
    End Function
#End Region

#Region " Display from Timer Slice for Smooth Display "
    Private Sub frmImageImport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'input panel
        m_bInputPanelEnabled = InputPanel1.Enabled

        'timer
        Timer1.Interval = 10
        ' Initialization runs on the first tick rather than in Load, so the form is already on
        ' screen when the status display and the camera dialog open.
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' The timer is disabled at once, so this runs once per showing of the form.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        '1x timer call
        Timer1.Enabled = False
        '
        Dim iRet As Integer
        iRet = DisplayInit()
        If iRet <> 0 Then
            MsgBox(m_sLastError, MsgBoxStyle.OKOnly, Me.Text)
            ' DisplayInit failed after DisableButtons, so Cancel is the only control left enabled
            ' and the user can only leave.
            btnCancel.Enabled = True
            Exit Sub
        End If

        'go!
        btnAction_Click(Nothing, Nothing)
    End Sub
#End Region

#Region " Initialization "
    ''' <summary>
    ''' The order matters: controls are placed before the buttons are touched, and the camera is
    ''' initialized before the buttons are enabled. Every failure path hides the status display
    ''' before returning.
    ''' </summary>
    Private Function DisplayInit() As Integer
        On Error GoTo ErrorHandler
        Dim sStep As String = "begin"

        Const FAILURE As Integer = 1
        Dim iRet As Integer

        'first set the title of the screen based upon device
        If String.Compare(m_oDevice.GetHardware, "CN70", True) = 0 _
            Then Me.Text = "CN70 Image Import"
        'show initial status
        sStep = "status"
        m_oJalmeLio.DisplayStatus(Me.Text, "Initializing")

        'reset flags for init cam
        m_bCameraInited = False
        m_bImageCaptured = False

        ' A .bmp left by an earlier session is no capture of this one.
        If System.IO.File.Exists(m_sFileName + ".bmp") Then System.IO.File.Delete(m_sFileName + ".bmp")

        'disable inputpanel
        sStep = "inputpanel"
        ' Restored from m_bInputPanelEnabled in frmImageImport_Closing.
        InputPanel1.Enabled = False

        'place all screen controls according to screen orientation and size
        'must be done before anything else!
        sStep = "place controls"
        ' PlaceControls reads InputPanel1 for the working area, so the panel is disabled first.
        PlaceControls()

        'disable all buttons until initialized
        sStep = "disbuttons"
        iRet = DisableButtons()
        If iRet <> 0 Then
            m_oJalmeLio.HideStatus()
            Return FAILURE
        End If

        sStep = "initcam"
        iRet = InitCamera()
        If iRet <> 0 Then
            m_oJalmeLio.HideStatus()
            m_sLastError = "Mugshot Camera Initialization failed - " & vbNewLine & vbNewLine & m_sLastError
            Return FAILURE
        End If

        'enable buttons for capture
        sStep = "enbuttons"
        iRet = EnableButtons()
        If iRet <> 0 Then
            m_oJalmeLio.HideStatus()
            Return FAILURE
        End If

        'hide status
        sStep = "hidstatus"
        m_oJalmeLio.HideStatus()

        Return 0

ErrorHandler:
        'oops!
        m_oJalmeLio.HideStatus()
        m_sLastError = "frmImageImport.DisplayInit (" & sStep & ": " & Err.Number & " - " & Err.Description
        Return FAILURE
    End Function

    ''' <summary>
    ''' Lays out the three buttons down the left edge and fits the picture box into the rest of the
    ''' working area. Example: with lTop 0, lBottom 272 and 24-high buttons, lGap = (272 - 96) / 3 ≈
    ''' 58.7, stored in a Long as 59. That gives Action at 8, OK at 91 and Cancel at 240.
    ''' </summary>
    Private Sub PlaceControls()
        Dim oMDisp As New MUGPDADisplayForm.clsMUGPDADisplayForm
        Dim lTop As Long
        Dim lBottom As Long
        Dim lLeft As Long
        Dim lRight As Long
        Dim lGap As Long

        'place menu
        oMDisp.GetWorkingDimensions(Me, lTop, lLeft, lBottom, lRight, InputPanel1)

        '1x gap between 4x controls for 6x vertical gaps
        lGap = (lBottom - (btnAction.Height * 4)) / 3

        'calc top for all
        btnAction.Top = lTop + 8
        btnOK.Top = btnAction.Top + btnAction.Height + lGap
        btnCancel.Top = lBottom - btnCancel.Height - 8

        'size/place image
        'dynamic image sizing
        '1 x screenwidth gap from side and between display
        pbImage.Top = btnAction.Top
        pbImage.Left = btnAction.Left + btnAction.Width + 8
        ' Example: button left 0 and width 56 give pbImage.Left 64, and with lRight 234 the width
        ' is 234 - 72 = 162. DisplayImage later replaces the height to match the photo's aspect
        ' ratio.
        pbImage.Width = lRight - (pbImage.Left + 8)
        pbImage.Height = lBottom - (pbImage.Top + 8)

        ' Lets the new positions paint before the status display or the camera dialog takes over.
        Application.DoEvents()  'allow placement
    End Sub

    Private Function DisableButtons() As Integer
        On Error GoTo ErrorHandler

        Const FAILURE As Integer = 1

        btnAction.Enabled = False
        btnOK.Enabled = False
        btnCancel.Enabled = False

        Return 0

ErrorHandler:
        'oops!
        m_sLastError = "frmImageImport.DisableButtons: " & Err.Number & " - " & Err.Description
        Return FAILURE
    End Function

    Private Function EnableButtons() As Integer
        On Error GoTo ErrorHandler

        Const FAILURE As Integer = 1

        btnAction.Text = "Capture"
        btnAction.Enabled = True
        ' OK stays disabled until btnAction_Click has set m_bImageCaptured.
        btnOK.Enabled = m_bImageCaptured
        btnCancel.Enabled = True

        Return 0

ErrorHandler:
        'oops!
        m_sLastError = "frmImageImport.EnableButtons: " & Err.Number & " - " & Err.Description
        Return FAILURE
    End Function

    ''' <summary>
    ''' The camera is opened by CameraCaptureDialog on each capture, so this only records the state.
    ''' </summary>
    Private Function InitCamera() As Integer
        On Error GoTo ErrorHandler

        Const FAILURE As Integer = 1

        'set initialized flag
        m_bCameraInited = True

        Return 0

ErrorHandler:
        'oops!
        m_sLastError = "frmImageImport.InitCamera: Error while initializing the camera - please reboot if the problem persists." & vbNewLine & vbNewLine & _
            Err.Number & " - " & Err.Description
        Return FAILURE
    End Function
#End Region

#Region " Deinitialization "
    ''' <summary>
    ''' Used on both the OK and Cancel paths, and called twice on OK. A second call finds no image
    ''' and only resets the flags.
    ''' </summary>
    Private Function DeInitCamera() As Integer
        On Error GoTo ErrorHandler
        Const FAILURE As Integer = 1

        'set flags to cancelled!
        m_bCancelled = True

        If m_bCameraInited = True Then
            'set initialized flag
            m_bCameraInited = False
        End If
        'clear image
        If Not pbImage.Image Is Nothing Then
            ' The image is disposed before the reference is cleared, so its memory is freed before
            ' the form closes.
            pbImage.Image.Dispose()
            pbImage.Image = Nothing
        End If

        Return 0

ErrorHandler:
        'oops!
        m_sLastError = "frmImageImport.DeInitCamera: Error while deinitializing the camera - please reboot if the problem persists." & vbNewLine & vbNewLine & _
            Err.Number & " - " & Err.Description
        Return FAILURE
    End Function
#End Region

#Region " Do Action "
    Private Function DoAction() As Integer
        On Error GoTo ErrorHandler

        Const FAILURE As Integer = 1
        Dim iRet As Integer

        'just call display image capture
        iRet = DisplayImageCapture()
        If iRet <> 0 Then Return FAILURE

        Return 0

ErrorHandler:
        'oops!
        m_oJalmeLio.HideStatus()
        m_sLastError = "frmImageImport.btnAction_Click: " & Err.Number & " - " & Err.Description
        Return FAILURE
    End Function

    ''' <summary>
    ''' Returns 0 when the user cancels the camera dialog as well. Only an error or a failed
    ''' DisplayImage gives 1.
    ''' </summary>
    Private Function DisplayImageCapture() As Integer

        Const FAILURE As Integer = 1
        On Error GoTo ErrorHandler
        Dim sStep As String = "begin"
        Dim oCaptureDialog As New Microsoft.WindowsMobile.Forms.CameraCaptureDialog
        Dim res As DialogResult
        Dim sFN As String = "symbolimage.jpg"
        Dim iRet As Integer = 0

        'ensure old bmps for camera selection are deleted on device
        'if exists, delete
        If System.IO.File.Exists(m_sPath & sFN) Then
            ' Removing a leftover file from an earlier run means the existence check in
            ' DisplayImage can only find this capture.
            System.IO.File.Delete(m_sPath & sFN)
        End If

        sStep = "title"
        'use if CN70
        If String.Compare(m_oDevice.GetHardware, "CN70", True) = 0 Then
            oCaptureDialog.Title = "CN70 Image Import"
        Else
            oCaptureDialog.Title = "Symbol Image Import"
        End If

        sStep = "mode"
        oCaptureDialog.Mode = Microsoft.WindowsMobile.Forms.CameraCaptureMode.Still

        'set to bmp directory
        sStep = "path"
        oCaptureDialog.InitialDirectory = m_sPath

        'Set the dialog properties--for this demonstration at the 
        'lowest resolution and quality
        sStep = "res"
        ' Requested size of the still. DisplayImage derives the display ratio from whatever size
        ' the bitmap actually has.
        oCaptureDialog.Resolution = New System.Drawing.Size(800, 600)
        sStep = "qual"
        oCaptureDialog.StillQuality = Microsoft.WindowsMobile.Forms.CameraCaptureStillQuality.Low

        sStep = "fn"
        oCaptureDialog.DefaultFileName = sFN

        'display
        sStep = "show"
        res = oCaptureDialog.ShowDialog()
        oCaptureDialog.Dispose()
        sStep = "if"
        ' Any other result leaves the previous image and the .bmp on disk unchanged.
        If res = Windows.Forms.DialogResult.OK Then
            'load and display the image dimensions
            sStep = "disimage"
            iRet = DisplayImage(m_sPath + sFN)
            If iRet <> 0 Then
                Return FAILURE
            End If
        End If

        Return 0
ErrorHandler:
        'oops!
        m_sLastError = "frmImageImport.DisplayImageCapture (" & sStep & "): " & Err.Number & " - " & Err.Description
        Return FAILURE
    End Function

    ''' <summary>
    ''' Loads the captured jpg, rotates it for display, then deletes the jpg. The rotated bitmap is
    ''' saved as m_sFileName.bmp, the only file SaveMugshot works from.
    ''' </summary>
    Private Function DisplayImage(ByRef sImagePath As String) As Integer
        Const FAILURE As Integer = 1
        On Error GoTo ErrorHandler

        If System.IO.File.Exists(sImagePath) = False Then
            m_sLastError = "File not Found: " & sImagePath
            Return FAILURE
        End If

        'get image and rotate
        Dim bmp As System.Drawing.Bitmap
        Dim bmpCaptured As New System.Drawing.Bitmap(sImagePath)
        'if CN70 do not need to rotate image
        If String.Compare(m_oDevice.GetHardware, "CN70", True) = 0 Then
            ' Rotated by Zero so that both device branches produce their bitmap through the same
            ' call.
            bmp = OpenNETCF.Drawing.Imaging.ImageUtils.Rotate( _
                bmpCaptured, _
                RotationAngle.Zero)
        Else 'others rotate for portrait
            bmp = OpenNETCF.Drawing.Imaging.ImageUtils.Rotate( _
                bmpCaptured, _
                RotationAngle.Clockwise90)
        End If
        ' Releases the jpg, which is deleted below.
        bmpCaptured.Dispose()
        ' Example: an 800x600 capture rotated to 600 wide by 800 high gives 1.333, so a 162-wide
        ' box becomes 216 high.
        Dim dRatio As Double = bmp.Height / bmp.Width

        'modify image height to match width while keeping aspect ratio
        pbImage.Height = pbImage.Width * dRatio
        pbImage.SizeMode = PictureBoxSizeMode.StretchImage
        If Not pbImage.Image Is Nothing Then pbImage.Image.Dispose()
        pbImage.Image = bmp

        'delete jpg
        If System.IO.File.Exists(sImagePath) = True Then
            ' The jpg is consumed here. A repeat capture always starts from a new file.
            System.IO.File.Delete(sImagePath)
        End If

        'resave bmp after rotate
        bmp.Save(m_sFileName + ".bmp", System.Drawing.Imaging.ImageFormat.Bmp)

        Return 0
ErrorHandler:
        'oops!
        m_sLastError = "frmImageImport.DisplayImage: " & Err.Number & " - " & Err.Description
        Return FAILURE
    End Function
#End Region

#Region " Menu / Button Commands "
    Private Sub btnAction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnAction.Click
        On Error GoTo ErrorHandler

        ' Menu and key handlers call this directly, so the Enabled check stops a capture while
        ' buttons are disabled during work.
        If btnAction.Enabled = False Then Exit Sub

        'disable now
        m_bImageCaptured = False
        DisableButtons()

        'do action
        Dim iRet As Integer
        iRet = DoAction()
        If iRet <> 0 Then
            MsgBox(m_sLastError, MsgBoxStyle.OKOnly, Me.Text)
            EnableButtons()
            Exit Sub
        End If

        'could be successful or cancelled.
        m_bImageCaptured = True
        ' OK is enabled after any error-free return, including a cancelled dialog. SaveMugshot
        ' then requires the .bmp to be present.
        EnableButtons()

        Exit Sub
ErrorHandler:
        'oops!
        MsgBox("frmImageImport.btnAction_Click: " & Err.Number & " - " & Err.Description, MsgBoxStyle.OKOnly, Me.Text)
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnCancel.Click
        On Error GoTo ErrorHandler
        Dim iRet As Integer

        ' Also reached from the menu and Escape, which bypass the button's disabled state.
        If btnCancel.Enabled = False Then Exit Sub

        iRet = DeInitCamera()
        If iRet <> 0 Then MsgBox(m_sLastError, MsgBoxStyle.OKOnly, Me.Text)

        'do not return an image for any reason during a cancel
        m_bOK = False

        'Return False to interface library telling it to fail!
        Me.Close()
        'do not process any more!
        Exit Sub
ErrorHandler:
        'oops!
        MsgBox("frmImageImport.btnCancel_Click: " & Err.Number & " - " & Err.Description, MsgBoxStyle.OKOnly, Me.Text)
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        On Error GoTo ErrorHandler
        Dim iRet As Integer

        ' Also reached from Enter, which bypasses the button's disabled state.
        If btnOK.Enabled = False Then Exit Sub

        'save image
        'NOTE: this calls DeInitCamera() too.
        iRet = SaveMugshot()
        If iRet <> 0 Then
            MsgBox(m_sLastError, MsgBoxStyle.OKOnly, Me.Text)
            Exit Sub
        Else
            ' SaveMugshot has already released the image, so this second call only resets the
            ' flags.
            iRet = DeInitCamera()
            If iRet <> 0 Then MsgBox(m_sLastError, MsgBoxStyle.OKOnly, Me.Text)
        End If

        'Return True to interface library telling it to continue and OK's existence for UI user!
        m_bOK = True
        Me.Close()
        'do not process any more!
        Exit Sub
ErrorHandler:
        'oops!
        MsgBox("frmImageImport.btnOK_Click: " & Err.Number & " - " & Err.Description, MsgBoxStyle.OKOnly, Me.Text)
    End Sub
#End Region

#Region " Save Image "
    ''' <summary>
    ''' Nothing is written here. It only confirms that DisplayImage left m_sFileName.bmp behind.
    ''' </summary>
    Private Function WriteCameraImageToFile() As Integer
        On Error GoTo ErrorHandler

        Const FAILURE As Integer = 1

        'now check to ensure that the write was successful
        If System.IO.File.Exists(m_sFileName + ".bmp") = False Then
            m_oJalmeLio.HideStatus()
            m_sLastError = "Bmp writing failed.  Bmp file does not exist."
            Return FAILURE
        End If

        Return 0

ErrorHandler:
        m_sLastError = "frmImageImport.WriteCameraImageToFile: " & Err.Number & " - " & Err.Description
        Return FAILURE
    End Function

    ''' <summary>
    ''' Steps: check the .bmp, release the display, convert .bmp to the requested type, optionally
    ''' compress, read the result into memory, then return it or send it. Any failure hides the
    ''' status and returns 1 with m_sLastError set.
    ''' </summary>
    Private Function SaveMugshot() As Integer
        On Error GoTo ErrorHandler
        Const FAILURE As Integer = 1
        Dim iRet As Integer
        Dim oFileStream As System.IO.FileStream
        Dim oMUGPDAImageConvert As New MUGPDAImageConvert.clsMUGPDAImageConvert
        Dim oMUGPDAHuffman As New MUGPDAHuffman.clsMUGPDAHuffman

        ' The extension is used unchanged in every file name below and in the SaveImage call.
        Dim sImageType As String = oMUGPDAImageConvert.GetImageTypeFileExtension(m_eImageType)

        'ensure old image does not exist
        'if exists, delete
        If UCase(sImageType) <> "BMP" Then
            ' A stale target file would pass the later existence check even if the conversion
            ' wrote nothing. The .bmp is skipped because it is the conversion source.
            If System.IO.File.Exists(m_sFileName + "." & sImageType) = True Then
                System.IO.File.Delete(m_sFileName + "." & sImageType)
            End If
        End If

        m_oJalmeLio.DisplayStatus(Me.Text, "Saving Image")

        'save cameraimage to bmp
        iRet = WriteCameraImageToFile()
        If iRet <> 0 Then
            m_oJalmeLio.HideStatus()
            Return FAILURE
        End If

        'Call DeInitCamera() to deinit
        iRet = DeInitCamera()
        If iRet <> 0 Then MsgBox(m_sLastError, MsgBoxStyle.OKOnly, Me.Text)

        ' The displayed bitmap is already disposed at this point. Conversion works only from the
        ' .bmp on disk.
        m_oJalmeLio.DisplayStatus(Me.Text, "Processing Image")

        ' The base name is passed without an extension. The source and target extensions come from
        ' the two image types.
        iRet = oMUGPDAImageConvert.ConvertImage( _
            m_sFileName, _
            clsIFImportUI.MUGPDAImageType.MUGPDAImageType_BMP, _
            m_eImageType, _
            0, 0, 0, 0, 0)
        If iRet <> 0 Then
            m_oJalmeLio.HideStatus()
            m_sLastError = oMUGPDAImageConvert.LastError
            Return FAILURE
        End If

        If System.IO.File.Exists(m_sFileName + "." & sImageType) = False Then
            m_oJalmeLio.HideStatus()
            m_sLastError = sImageType & " conversion failed.  " & sImageType & " file does not exist."
            Return FAILURE
        End If

        'if compress is on, compress to .cmp file
        If m_bCompress = True Then
            m_oJalmeLio.DisplayStatus(Me.Text, "Compressing Image")
            ' The output keeps the full image name and adds ".cmp", for example
            ' "MUGPDAImage.jpg.cmp".
            iRet = oMUGPDAHuffman.EncodeFile(m_sFileName + "." & sImageType, m_sFileName + "." & sImageType & ".cmp")
            If iRet <> 0 Then
                m_oJalmeLio.HideStatus()
                m_sLastError = oMUGPDAHuffman.LastError
                Return FAILURE
            End If
            If System.IO.File.Exists(m_sFileName + "." & sImageType & ".cmp") = False Then
                m_oJalmeLio.HideStatus()
                m_sLastError = "Image Compression failed.  Compressed file does not exist."
                Return FAILURE
            End If
        End If

        'get image to byte array (compressed or not)
        If m_bCompress = True Then
            'open file to stream.
            oFileStream = New System.IO.FileStream(m_sFileName + "." & sImageType & ".cmp", IO.FileMode.Open, IO.FileAccess.Read)
        Else
            'open file to stream.
            oFileStream = New System.IO.FileStream(m_sFileName + "." & sImageType, IO.FileMode.Open, IO.FileAccess.Read)
        End If

        'Create the ary size of the stream
        Dim bFileBytes(CInt(oFileStream.Length - 1)) As Byte
        'and read the image into the ary
        oFileStream.Read(bFileBytes, 0, CInt(oFileStream.Length))
        'and close the filestream
        oFileStream.Close()

        'If ReturnImageByteArrayToCaller = True then
        'save to oImageByteArray
        If m_bReturnImageByteArrayToCaller Then
            ' The caller reads this through ImageByteArray after Display returns True.
            m_oImageByteArray = bFileBytes
        ElseIf m_bReturnImageByteArrayToCaller = False Then
            'send image to db if necessary.
            m_oJalmeLio.DisplayStatus(Me.Text, "Sending Image to Database")
            'Call clsMUGPDACommXML.SaveImage(...) to send to db.
            Dim oMUGPDACommXML As New MUGPDACommXML.clsMUGPDACommXML
            With oMUGPDACommXML
                .CommURL = m_sCommURL
                .SQLServer = m_sSQLServer
                .DSN = m_sDSN
                .DBUserName = m_sDBUserName
                .DBPassword = m_sDBPassword
                ' The type and the compress flag travel with the bytes so the receiver can tell
                ' how to decode them.
                iRet = .SaveImage(m_sSite, m_sSI_ID, m_sUserName, m_sTop_D_ID, m_sParent_D_ID, m_sD_ID, _
                    m_sTop_R_ID, m_sParent_R_ID, m_sR_ID, m_sF_ID, m_sFI_ID, sImageType, m_bCompress, bFileBytes)
            End With
            If iRet <> 0 Then
                m_oJalmeLio.HideStatus()
                m_sLastError = oMUGPDACommXML.LastError
                Return FAILURE
            End If
        End If

        m_oJalmeLio.HideStatus()
        Return 0

ErrorHandler:
        m_oJalmeLio.HideStatus()
        ' Releases the file if the failure came after the stream was opened.
        If oFileStream Is Nothing = False Then oFileStream.Close()
        m_sLastError = "frmImageImport.SaveMugshot: " & Err.Number & " - " & Err.Description
        Return FAILURE
    End Function
#End Region

#Region " Closing / UnLoaded "
    ''' <summary>
    ''' Restores the input panel state saved in Load, on both the OK and Cancel paths.
    ''' </summary>
    Private Sub frmImageImport_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
        Handles MyBase.Closing
        'enable inputpanel
        InputPanel1.Enabled = m_bInputPanelEnabled
    End Sub
#End Region

#Region " Key Down Handlers "
    Private Sub mnuAction_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAction.Click
        btnAction_Click(sender, e)
    End Sub

    Private Sub mnuCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCancel.Click
        btnCancel_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Shared by every control and the form, so the keys work whichever has focus. The targets
    ''' check their own Enabled state.
    ''' </summary>
    Private Sub DoKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            btnOK_Click(New Object, New System.EventArgs)
        ElseIf e.KeyCode = Keys.Escape Then
            btnCancel_Click(New Object, New System.EventArgs)
        ElseIf e.KeyCode = (Keys.Subtract Or Keys.F17) Or e.KeyCode = (Keys.Multiply Or Keys.F17) Then
            btnAction_Click(New Object, New System.EventArgs)
        End If
    End Sub

    Private Sub btnAction_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btnAction.KeyDown
        DoKeyDown(sender, e)
    End Sub

    Private Sub btnCancel_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btnCancel.KeyDown
        DoKeyDown(sender, e)
    End Sub

    Private Sub btnOK_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btnOK.KeyDown
        DoKeyDown(sender, e)
    End Sub

    Private Sub frmImageImport_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        DoKeyDown(sender, e)
    End Sub
#End Region

End Class
