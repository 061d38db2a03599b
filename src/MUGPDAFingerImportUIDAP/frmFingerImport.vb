' Drives a USB fingerprint sensor to capture one print, then either hands the converted image
' bytes back to the caller or enrolls them in a database through a comm XML object. Display shows
' the form modally. Load arms a one-shot timer whose tick runs DisplayInit (layout, finger list,
' camera open) and then starts a capture at once. TimerLive polls the sensor until a finger is
' present, paints it and saves a temporary BMP, which SaveFingerprint converts, optionally
' compresses and sends. Helpers return 0 on success or 1 on failure, leaving the message in
' m_sLastError, and OK or Cancel closes the camera before Display returns m_bOK.
Option Explicit On 

Imports FingerPrintUsbCS
Imports MUGPDAFingerImportUIDAPLl.clsMUGPDAFingerImportUIDAPLl
Imports LordaRel
Imports MUGPDADisplayForm
Imports MUGPDACommXML
Imports MUGPDAHuffman
Imports MUGPDAImageConvert
Imports JalmeLio
Imports MUGPDAIFImportUI
Imports Microsoft.WindowsCE.Forms

''' <summary>
''' Callers set the connection, ID, image type and mode properties before calling Display, because
''' DisplayInit and SaveFingerprint read the backing fields directly.
''' </summary>
Public Class frmFingerImport

    'Save Fingerprint parameters
    Private m_sPath As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) & System.IO.Path.DirectorySeparatorChar
    ''' <summary>
    ''' Base path without extension for every temporary file: the preview is written as .bmp, the
    ''' conversion as .&lt;type extension&gt;, and the compressed copy as .&lt;type
    ''' extension&gt;.cmp, all in the executable's folder.
    ''' </summary>
    Private m_sFileName As String = m_sPath & "MUGPDAFinger"
    ''' <summary>
    ''' Filled by STOpen in InitCamera; its ImageHeight and ImageWidth size the grab buffer and tell
    ''' the painter how to lay out the raw bytes.
    ''' </summary>
    Private m_oSensorDesc As FingerPrintUsb.SensorDescr
    ''' <summary>
    ''' Painter object that exists only between a successful InitCamera and DeInitCamera, so
    ''' PaintLiveImage must only run while the camera is open.
    ''' </summary>
    Private m_oPaintCode As MUGPDAFingerImportUIDAPLl.clsMUGPDAFingerImportUIDAPLl

    'Declare local variables to hold parameter values
    Private m_sCommURL As String
    ''' <summary>
    ''' These five connection values are used only when SaveFingerprint enrolls the print in the
    ''' database, not when bytes are returned to the caller.
    ''' </summary>
    Private m_sSQLServer As String
    Private m_sDSN As String
    Private m_sDBUserName As String
    Private m_sDBPassword As String

    'Save Fingerprint parameters
    Private m_sSite As String
    Private m_sSI_ID As String
    Private m_sUserName As String
    Private m_sPassword As String
    Private m_sTop_D_ID As String
    Private m_sParent_D_ID As String
    Private m_sD_ID As String
    Private m_sTop_R_ID As String = ""
    Private m_sParent_R_ID As String = ""
    Private m_sR_ID As String = ""
    Private m_sF_ID As String
    Private m_sFI_ID As String
    ''' <summary>
    ''' Selects the mode: True labels the button OK and SaveFingerprint stores the bytes in
    ''' ImageByteArray; False labels it Save and SaveFingerprint enrolls the print through the comm
    ''' object.
    ''' </summary>
    Private m_bReturnImageByteArrayToCaller As Boolean
    ''' <summary>
    ''' In return mode this receives the file bytes after conversion and any compression, so it
    ''' holds the .cmp contents when Compress is True.
    ''' </summary>
    Private m_oImageByteArray As Byte()
    Private m_eImageType As clsIFImportUI.MUGPDAImageType
    ''' <summary>
    ''' Used both ways: on entry it picks the initially selected finger code, and in return mode
    ''' SaveFingerprint overwrites it with the code the user finally chose.
    ''' </summary>
    Private m_sFinger As String
    Private m_bCompress As Boolean
    Private m_bLocal As Boolean

    'Fingerprint limiting parameters
    Private m_bLimitFingers As Boolean = False
    Private m_sLimitedFingers As String()
    Private m_iNumLimitedFingers As Integer = 0

    Private m_bCameraInited As Boolean     'Boolean that tracks whether the camera has been initted or not
    Private m_bImageCaptured As Boolean     'Boolean that tracks whether a fingerprint has been recorded
    Private m_bLive As Boolean = False     'Boolean that tracks whether the camera is displaying live images
    ''' <summary>
    ''' Input panel state captured on Load, because DisplayInit disables the panel and the Closing
    ''' handler must put it back.
    ''' </summary>
    Private m_bInputPanelEnabled As Boolean
    Private m_oJalmeLio As New JalmeLio.clsJalmeLio
    Private m_sLastError As String
    ''' <summary>
    ''' Value returned by Display once the modal dialog closes; set only by the OK and Cancel
    ''' handlers.
    ''' </summary>
    Private m_bOK As Boolean

    ''' <summary>
    ''' Becomes True after any successful enrollment and is never reset, so in save mode closing
    ''' later still reports success even if a later capture was not saved.
    ''' </summary>
    Private m_bPrintsSaved As Boolean

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitComponent() call

    End Sub

    Public Property CommURL() As String
        Get
            Return m_sCommURL
        End Get
        Set(ByVal Value As String)
            m_sCommURL = Value
        End Set
    End Property

    Public Property SQLServer() As String
        Get
            Return m_sSQLServer
        End Get
        Set(ByVal Value As String)
            m_sSQLServer = Value
        End Set
    End Property

    Public Property DSN() As String
        Get
            Return m_sDSN
        End Get
        Set(ByVal Value As String)
            m_sDSN = Value
        End Set
    End Property

    Public Property DBUserName() As String
        Get
            Return m_sDBUserName
        End Get
        Set(ByVal Value As String)
            m_sDBUserName = Value
        End Set
    End Property

    Public Property DBPassword() As String
        Get
            Return m_sDBPassword
        End Get
        Set(ByVal Value As String)
            m_sDBPassword = Value
        End Set
    End Property

    Public Property Site() As String
        Get
            Return m_sSite
        End Get
        Set(ByVal Value As String)
            m_sSite = Value
        End Set
    End Property

    Public Property SI_ID() As String
        Get
            Return m_sSI_ID
        End Get
        Set(ByVal Value As String)
            m_sSI_ID = Value
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return m_sUserName
        End Get
        Set(ByVal Value As String)
            m_sUserName = Value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return m_sPassword
        End Get
        Set(ByVal Value As String)
            m_sPassword = Value
        End Set
    End Property

    Public Property Top_D_ID() As String
        Get
            Return m_sTop_D_ID
        End Get
        Set(ByVal Value As String)
            m_sTop_D_ID = Value
        End Set
    End Property

    Public Property Parent_D_ID() As String
        Get
            Return m_sParent_D_ID
        End Get
        Set(ByVal Value As String)
            m_sParent_D_ID = Value
        End Set
    End Property

    Public Property D_ID() As String
        Get
            Return m_sD_ID
        End Get
        Set(ByVal Value As String)
            m_sD_ID = Value
        End Set
    End Property
    Public Property Top_R_ID() As String
        Get
            Return m_sTop_R_ID
        End Get
        Set(ByVal Value As String)
            m_sTop_R_ID = Value
        End Set
    End Property

    Public Property Parent_R_ID() As String
        Get
            Return m_sParent_R_ID
        End Get
        Set(ByVal Value As String)
            m_sParent_R_ID = Value
        End Set
    End Property

    Public Property R_ID() As String
        Get
            Return m_sR_ID
        End Get
        Set(ByVal Value As String)
            m_sR_ID = Value
        End Set
    End Property
    Public Property F_ID() As String
        Get
            Return m_sF_ID
        End Get
        Set(ByVal Value As String)
            m_sF_ID = Value
        End Set
    End Property

    Public Property FI_ID() As String
        Get
            Return m_sFI_ID
        End Get
        Set(ByVal Value As String)
            m_sFI_ID = Value
        End Set
    End Property

    Public Property ReturnImageByteArrayToCaller() As Boolean
        Get
            Return m_bReturnImageByteArrayToCaller
        End Get
        Set(ByVal Value As Boolean)
            m_bReturnImageByteArrayToCaller = Value
        End Set
    End Property

    Public Property ImageByteArray() As Byte()
        Get
            Return m_oImageByteArray
        End Get
        Set(ByVal Value As Byte())
            m_oImageByteArray = Value
        End Set
    End Property

    Public Property ImageType() As MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType
        Get
            Return m_eImageType
        End Get
        Set(ByVal Value As MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType)
            m_eImageType = Value
        End Set
    End Property

    Public Property Local() As Boolean
        Get
            Return m_bLocal
        End Get
        Set(ByVal Value As Boolean)
            m_bLocal = Value
        End Set
    End Property

    Public Property Compress() As Boolean
        Get
            Return m_bCompress
        End Get
        Set(ByVal Value As Boolean)
            m_bCompress = Value
        End Set
    End Property

    Public Property Finger() As String
        Get
            Return m_sFinger
        End Get
        Set(ByVal Value As String)
            m_sFinger = Value
        End Set
    End Property

    Public Property LimitFingers() As Boolean
        Get
            Return m_bLimitFingers
        End Get
        Set(ByVal Value As Boolean)
            m_bLimitFingers = Value
        End Set
    End Property

    Public Property LimitedFingers() As String()
        Get
            Return m_sLimitedFingers
        End Get
        Set(ByVal Value As String())
            m_sLimitedFingers = Value
        End Set
    End Property

    Public Property NumLimitedFingers() As Integer
        Get
            Return m_iNumLimitedFingers
        End Get
        Set(ByVal Value As Integer)
            m_iNumLimitedFingers = Value
        End Set
    End Property

    ''' <summary>
    ''' ShowDialog blocks until Me.Close runs in an OK or Cancel handler, so m_bOK already holds the
    ''' outcome chosen there.
    ''' </summary>
    Public Function Display() As Boolean

        ShowDialog()
        Return m_bOK

    End Function

    ''' <summary>
    ''' Initialization is deferred to the timer tick so Load can return and the form can appear
    ''' before the slower camera setup and status display run.
    ''' </summary>
    Private Sub frmFingerImport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        m_bInputPanelEnabled = InputPanel1.Enabled
        Timer1.Interval = 10
        Timer1.Enabled = True

    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        Dim iRetVal As Integer

        ' One-shot timer: switching it off first stops a second tick from re-entering DisplayInit
        ' while it runs (PlaceControls pumps messages with DoEvents).
        Timer1.Enabled = False

        iRetVal = DisplayInit()
        If iRetVal <> 0 Then
            MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
            ' DisplayInit leaves the buttons disabled on failure, so only Cancel is re-enabled to
            ' let the user close the form.
            btnCancel.Enabled = True
            Exit Sub
        End If

        ' On successful init the first capture starts automatically, as if the user had pressed
        ' Capture.
        btnAction_Click(sender, e)

    End Sub

    Private Function DisplayInit() As Integer

        Dim iRetVal As Integer
        Dim oCode As LordaRel.clsCode
        Dim sFinger As String
        Dim I As Integer

        On Error GoTo ErrorHandler

        ' Assigning the function name sets the failure result up front; an early Exit Function or
        ' a fall-through from ErrorHandler returns 1, and only the Return 0 reports success.
        DisplayInit = 1

        m_oJalmeLio.DisplayStatus(Me.Text, "Initializing")

        m_bCameraInited = False
        m_bLive = False
        m_bImageCaptured = False

        PlaceControls()

        If m_bReturnImageByteArrayToCaller Then
            btnOK.Text = "OK"
        Else
            btnOK.Text = "Save"
        End If

        btnAction.Text = "Capture"

        ' The soft input panel is turned off so it does not cover the layout computed by
        ' PlaceControls; frmFingerImport_Closing restores the saved state.
        InputPanel1.Enabled = False

        iRetVal = DisableButtons()
        If iRetVal <> 0 Then
            m_oJalmeLio.HideStatus()
            Exit Function
        End If

        iRetVal = FillFingerprintFieldLocal()
        If iRetVal <> 0 Then
            m_oJalmeLio.HideStatus()
            Exit Function
        End If

        ' A blank finger defaults to RI. If no list item matches, SelectedIndex stays -1, and
        ' SaveFingerprint later refuses to save until a finger is chosen.
        sFinger = m_sFinger
        If sFinger = "" Then sFinger = "RI"
        cboFinger.SelectedIndex = -1
        For I = 0 To cboFinger.Items.Count - 1
            oCode = CType(cboFinger.Items(I), clsCode)
            If oCode.Code = sFinger Then
                cboFinger.SelectedIndex = I
                Exit For
            End If
        Next

        iRetVal = InitCamera()
        If iRetVal <> 0 Then
            m_oJalmeLio.HideStatus()
            ' Prefixes the specific sensor error that InitCamera left in m_sLastError, so the user
            ' sees both the stage and the cause.
            m_sLastError = "Fingerprint Camera Initialization failed - " & vbNewLine & vbNewLine & m_sLastError
            Exit Function
        End If

        iRetVal = EnableButtons()
        If iRetVal <> 0 Then
            m_oJalmeLio.HideStatus()
            Exit Function
        End If

        m_oJalmeLio.HideStatus()

        Return 0

ErrorHandler:
        m_oJalmeLio.HideStatus()
        m_sLastError = "frmFingerImport.DisplayInit: " & Err.Number & " - " & Err.Description

    End Function

    ''' <summary>
    ''' Lays out controls inside the working area reported by the display helper, which accounts for
    ''' the input panel: a column of buttons on the left and the image box filling the right down to
    ''' the finger prompt.
    ''' </summary>
    Private Sub PlaceControls()

        Dim oMUGPDADisplayForm As New clsMUGPDADisplayForm
        Dim iTop As Long
        Dim iLeft As Long
        Dim iWidth As Long
        Dim iHeight As Long
        Dim iButtonSpacing As Long

        oMUGPDADisplayForm.GetWorkingDimensions(Me, iTop, iLeft, iHeight, iWidth, InputPanel1)

        ' LEFT COLUMN: Action, OK, Cancel buttons  
        ' RIGHT COLUMN: Lots of space, finger list control in bottom
        iButtonSpacing = ((iHeight - (btnAction.Height * 4)) / 3)

        btnAction.Top = iTop + 8
        btnOK.Top = btnAction.Top + btnAction.Height + iButtonSpacing
        btnCancel.Top = iHeight - btnCancel.Height - 8
        ' The finger combo shares Cancel's bottom row, and its prompt label sits directly above
        ' it, which bounds the image height below.
        cboFinger.Top = iHeight - btnCancel.Height - 8
        lblFingerPrompt.Top = cboFinger.Top - lblFingerPrompt.Height

        pbImage.Top = btnAction.Top
        pbImage.Left = btnAction.Left + btnAction.Width + 8
        pbImage.Width = iWidth - (pbImage.Left + 8)
        ' The image box fills from the top of the action button down to 8 pixels above the prompt;
        ' StretchImage scales the sensor frame to that box whatever its aspect.
        pbImage.Height = lblFingerPrompt.Top - (pbImage.Top + 8)
        pbImage.SizeMode = PictureBoxSizeMode.StretchImage

        lblInstructions.Top = btnOK.Top
        lblInstructions.Left = pbImage.Left + 8
        lblInstructions.Width = pbImage.Width - 16

        ' Pumps pending messages so the new layout is drawn before the blocking camera
        ' initialization that follows in DisplayInit.
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Disables all inputs during initialization so no click can reach the camera before it is
    ''' open.
    ''' </summary>
    Private Function DisableButtons() As Integer

        On Error GoTo ErrorHandler

        DisableButtons = 1

        btnAction.Enabled = False
        btnOK.Enabled = False
        btnCancel.Enabled = False
        cboFinger.Enabled = False

        Return 0

ErrorHandler:
        m_sLastError = "frmFingerImport.DisableButtons: " & Err.Number & " - " & Err.Description

    End Function

    ''' <summary>
    ''' Maps the capture state to the buttons: while live polling runs only Cancel is usable;
    ''' otherwise Capture is available and OK only once a print has been captured.
    ''' </summary>
    Private Function EnableButtons() As Integer

        On Error GoTo ErrorHandler

        EnableButtons = 1

        If m_bLive = False Then
            'Live capture is off (they've taken a picture for review or haven't taken 
            'a picture yet)
            btnAction.Text = "Capture"
            btnAction.Enabled = True
            btnOK.Enabled = m_bImageCaptured
            btnCancel.Enabled = True
        ElseIf m_bLive = True Then
            btnAction.Enabled = False
            btnOK.Enabled = False
            btnCancel.Enabled = True
        End If

        Return 0

ErrorHandler:
        m_sLastError = "frmFingerImport.EnableButtons: " & Err.Number & " - " & Err.Description

    End Function

    ''' <summary>
    ''' Opens the sensor in a fixed order of Initialize, Authentify and Open; a failure after
    ''' Initialize calls STTerminate so the library is not left half started. Any nonzero code is
    ''' reported through its enum name.
    ''' </summary>
    Private Function InitCamera() As Integer

        On Error GoTo ErrorHandler

        Dim ecRetVal As FingerPrintUsb.STerrCodeEnum
        Dim sRD1() As Byte

        InitCamera = 1

        ' VB array bounds are inclusive, so this gives 17 bytes for the output buffer of
        ' STAuthentify.
        ReDim sRD1(16)

        Dim sLocalHash() As Byte = {&H30, &H30, &H30, &H30, &H30, &H30, &H30, &H30, &H30, &H30, &H30, &H30, &H30, &H30, &H30, &H30}

        ecRetVal = FingerPrintUsb.STInitialize(0, 0)
        If ecRetVal <> 0 Then
            m_sLastError = "Camera Initialize Error: " & ecRetVal.ToString
            Exit Function
        End If

        ecRetVal = FingerPrintUsb.STAuthentify(sLocalHash, sRD1)
        If ecRetVal <> 0 Then
            m_sLastError = "Camera Authentify Error: " & ecRetVal.ToString
            FingerPrintUsb.STTerminate()
            Exit Function

        End If

        ecRetVal = FingerPrintUsb.STOpen(m_oSensorDesc)
        If ecRetVal <> 0 Then
            m_sLastError = "Camera Open Error: " & ecRetVal.ToString
            FingerPrintUsb.STTerminate()
            Exit Function
        End If

        ' The painter is created only after STOpen succeeds, and m_bCameraInited is set last, so
        ' DeInitCamera closes the sensor only if all three calls worked.
        m_oPaintCode = New MUGPDAFingerImportUIDAPLl.clsMUGPDAFingerImportUIDAPLl

        m_bCameraInited = True

        Return 0

ErrorHandler:
        m_sLastError = "frmFingerImport.InitCamera: Error while initializing the camera." & vbNewLine & vbNewLine & Err.Number & " - " & Err.Description

    End Function

    ' Close connection with the fingerprint camera
    Private Function DeInitCamera() As Integer

        ' Guarded by m_bCameraInited, so a second call (for example Cancel after OK already
        ' released the camera) does nothing and still returns 0.
        On Error GoTo ErrorHandler

        DeInitCamera = 1

        ' Verify that the camera has previously been inited
        If m_bCameraInited Then
            'Close the current camera
            FingerPrintUsb.STClose()
            FingerPrintUsb.STTerminate()

            m_oPaintCode = Nothing

            'Dispose the image object so it doesn't stay in memory
            If pbImage.Image Is Nothing = False Then
                ' The bitmap is disposed explicitly because the form may stay in memory and image
                ' buffers are large on the device.
                pbImage.Image.Dispose()
                pbImage.Image = Nothing
            End If

            m_bCameraInited = False
        End If

        Return 0

ErrorHandler:
        m_sLastError = "frmFingerImport.DeInitCamera: Error while deinitializing the camera - please reboot if the problem persists." & vbNewLine & vbNewLine & Err.Number & " - " & Err.Description

    End Function

    ''' <summary>
    ''' Builds the ten finger codes in fixed order (left thumb to little, then right), with C_ID 1
    ''' to 10, and loads them into cboFinger through modDisplay.FillCodeList. DisplayInit matches
    ''' the requested finger against the Code values.
    ''' </summary>
    Private Function FillFingerprintFieldLocal() As Integer

        Dim sErrorString As String

        On Error GoTo ErrorHandler

        Dim iRetVal As Integer
        Dim oColl As Collection
        Dim oCode As clsCode

        FillFingerprintFieldLocal = 1

        oColl = New Collection

        oCode = New clsCode
        oCode.C_ID = "1"
        oCode.Code = "LT"
        oCode.Description = "Left Thumb"
        oColl.Add(oCode, Nothing, Nothing, Nothing)

        oCode = New clsCode
        oCode.C_ID = "2"
        oCode.Code = "LI"
        oCode.Description = "Left Index"
        oColl.Add(oCode, Nothing, Nothing, Nothing)

        oCode = New clsCode
        oCode.C_ID = "3"
        oCode.Code = "LM"
        oCode.Description = "Left Middle"
        oColl.Add(oCode, Nothing, Nothing, Nothing)

        oCode = New clsCode
        oCode.C_ID = "4"
        oCode.Code = "LR"
        oCode.Description = "Left Ring"
        oColl.Add(oCode, Nothing, Nothing, Nothing)

        oCode = New clsCode
        oCode.C_ID = "5"
        oCode.Code = "LL"
        oCode.Description = "Left Little"
        oColl.Add(oCode, Nothing, Nothing, Nothing)

        oCode = New clsCode
        oCode.C_ID = "6"
        oCode.Code = "RT"
        oCode.Description = "Right Thumb"
        oColl.Add(oCode, Nothing, Nothing, Nothing)

        oCode = New clsCode
        oCode.C_ID = "7"
        oCode.Code = "RI"
        oCode.Description = "Right Index"
        oColl.Add(oCode, Nothing, Nothing, Nothing)

        oCode = New clsCode
        oCode.C_ID = "8"
        oCode.Code = "RM"
        oCode.Description = "Right Middle"
        oColl.Add(oCode, Nothing, Nothing, Nothing)

        oCode = New clsCode
        oCode.C_ID = "9"
        oCode.Code = "RR"
        oCode.Description = "Right Ring"
        oColl.Add(oCode, Nothing, Nothing, Nothing)

        oCode = New clsCode
        oCode.C_ID = "10"
        oCode.Code = "RL"
        oCode.Description = "Right Little"
        oColl.Add(oCode, Nothing, Nothing, Nothing)

        ' The list helper reports its own message through sErrorString, which is passed on
        ' unchanged as the form's last error.
        iRetVal = modDisplay.FillCodeList(cboFinger, oColl, sErrorString)
        If iRetVal <> 0 Then
            m_sLastError = sErrorString
            Exit Function
        End If

        Return 0

ErrorHandler:
        m_sLastError = "frmFingerImport.FillFingerprintFieldLocal: " & Err.Number & " - " & Err.Description

    End Function

    ''' <summary>
    ''' Also called from Timer1_Tick and DoKeyDown, so the Enabled check is what keeps keys and the
    ''' timer from starting a capture while one is already running.
    ''' </summary>
    Private Sub btnAction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAction.Click

        On Error GoTo ErrorHandler

        Dim iRetVal As Integer

        If btnAction.Enabled = False Then Exit Sub

        ' The button stays disabled on success because DoAction sets live mode and EnableButtons
        ' then keeps Capture off until the poll loop ends.
        btnAction.Enabled = False
        iRetVal = DoAction()
        If iRetVal <> 0 Then
            MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
            btnAction.Enabled = True
            Exit Sub
        End If

        Exit Sub

ErrorHandler:
        MsgBox("frmFingerImport.btnAction_Click: " & Err.Number & " - " & Err.Description, MsgBoxStyle.OkOnly, Me.Text)
        btnAction.Enabled = True

    End Sub

    ''' <summary>
    ''' Only the Capture label does anything here: it enters live mode and starts the poll timer.
    ''' Any other label returns 0 with no change.
    ''' </summary>
    Private Function DoAction() As Integer

        On Error GoTo ErrorHandler

        Dim sStep As String

        sStep = "begin"

        DoAction = 1

        If btnAction.Text = "Capture" Then
            m_bLive = True
            m_bImageCaptured = False

            EnableButtons()
            ' The first poll comes after 50 ms; TimerLive_Tick re-arms itself at 100 ms for later
            ' polls.
            TimerLive.Interval = 50
            TimerLive.Enabled = True

            ' The old image is hidden and the instructions shown until PaintLiveImage reveals a
            ' new frame.
            pbImage.Visible = False
            lblInstructions.Visible = True
        End If

        sStep = "end"

        Return 0

ErrorHandler:
        m_oJalmeLio.HideStatus()
        m_sLastError = "frmFingerImport.DoAction (" & sStep & "): " & Err.Number & " - " & Err.Description

    End Function

    ''' <summary>
    ''' One step of the live polling loop. Each tick grabs a frame: an error ends live mode with a
    ''' message; a present finger is painted, saved as the temporary BMP and ends live mode as
    ''' captured; no finger clears the picture and polls again.
    ''' </summary>
    Private Sub TimerLive_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerLive.Tick

        Dim bFingerPresent As Boolean
        Dim iSize As Integer
        Dim oImage As Byte()

        On Error GoTo ErrorHandler

        Dim iRetVal As Integer
        Dim sStep As String

        ' Stopped at the start of every tick so a slow grab cannot overlap the next tick; it is
        ' re-armed at the end only while nothing is captured.
        TimerLive.Enabled = False

        sStep = "begin"

        iRetVal = GetOneImage(oImage, iSize, bFingerPresent)
        If iRetVal <> 0 Then
            m_bLive = False
            m_bImageCaptured = False
            EnableButtons()
            MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        ElseIf bFingerPresent = True Then
            iRetVal = PaintLiveImage(oImage)
            If iRetVal <> 0 Then
                m_bLive = False
                m_bImageCaptured = False
                EnableButtons()
                MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
                Exit Sub
            End If
            TimerLive.Enabled = False
            ' Save image temporarily and change controls
            m_bLive = False
            m_bImageCaptured = False
            ' This BMP is the source that SaveFingerprint converts. m_bImageCaptured becomes True
            ' only after the save succeeds, so a failed save lands in ErrorHandler with the flag
            ' still False.
            pbImage.Image.Save(m_sFileName & ".bmp", System.Drawing.Imaging.ImageFormat.Bmp)
            m_bImageCaptured = True
            EnableButtons()
        Else
            'erase the image
            pbImage.Image = Nothing
            pbImage.Refresh()
        End If

        oImage = Nothing

        ' Stops the loop once a capture exists; otherwise polling continues at 100 ms until a
        ' finger appears or Cancel stops the timer.
        If m_bImageCaptured = False Then
            TimerLive.Interval = 100
            TimerLive.Enabled = True
        End If

        Exit Sub

ErrorHandler:
        m_sLastError = "frmFingerImport.TimerLive_Tick (" & sStep & "): " & Err.Number & " - " & Err.Description
        MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
        m_bLive = False
        m_bImageCaptured = False
        EnableButtons()

    End Sub

    ''' <summary>
    ''' Allocates a frame buffer from the sensor dimensions and grabs into it. A return of 0 means a
    ''' finger was imaged, -25 is treated as no finger present and is not an error, and any other
    ''' code fails. E.g. 300x400 gives iSize 120000 and, with inclusive bounds, a 120001-byte
    ''' buffer.
    ''' </summary>
    Private Function GetOneImage(ByRef oImage As Byte(), ByRef iSize As Integer, ByRef bFingerPresent As Boolean) As Integer

        On Error GoTo ErrorHandler

        Dim sStep As String
        Dim ecRetVal As FingerPrintUsb.STerrCodeEnum

        sStep = "begin"

        GetOneImage = 1

        ' sStep records the dimensions, so an exception while sizing or allocating shows which
        ' values were in use.
        sStep = "sizing (" & m_oSensorDesc.ImageHeight & "x" & m_oSensorDesc.ImageWidth & ")"
        iSize = m_oSensorDesc.ImageHeight * m_oSensorDesc.ImageWidth
        sStep = "redim"
        ReDim oImage(iSize)

        sStep = "grab"

        ' Attempt to grab a fingerprint on the camera
        m_sLastError = ""
        ecRetVal = FingerPrintUsb.STGrabBestSett(oImage, iSize)
        If ecRetVal <> 0 And ecRetVal <> -25 Then
            m_sLastError = m_sLastError & "Grab Image Error: " & ecRetVal.ToString
            Exit Function
        ElseIf ecRetVal = 0 Then
            bFingerPresent = True
        Else
            bFingerPresent = False
        End If

        Return 0

ErrorHandler:
        m_sLastError = "frmFingerImport.GetOneImage (" & sStep & "): " & Err.Number & " - " & Err.Description

    End Function

    ''' <summary>
    ''' Hands the raw frame and sensor dimensions to the painter, which draws into pbImage. On
    ''' success the image replaces the instructions label.
    ''' </summary>
    Private Function PaintLiveImage(ByRef oImage As Byte()) As Integer

        On Error GoTo ErrorHandler

        Dim sStep As String
        Dim iRetVal As Integer

        sStep = "begin"

        PaintLiveImage = 1

        iRetVal = m_oPaintCode.PaintOneImage(oImage, m_oSensorDesc.ImageHeight, m_oSensorDesc.ImageWidth, pbImage)
        If iRetVal <> 0 Then
            m_sLastError = "Error (paint): " & m_oPaintCode.GetLastError
            Exit Function
        End If

        pbImage.Visible = True
        lblInstructions.Visible = False

        Return 0

ErrorHandler:
        m_sLastError = "frmFingerImport.PaintLiveImage (" & sStep & "): " & Err.Number & " - " & Err.Description

    End Function

    ''' <summary>
    ''' A repaint is only worth doing when a print is on screen; during live polling the timer
    ''' already redraws.
    ''' </summary>
    Private Sub RepaintFingerprint()

        If m_bImageCaptured Then
            Me.Refresh()

        End If

    End Sub

    Private Sub cboFinger_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboFinger.SelectedIndexChanged

        RepaintFingerprint()

    End Sub

    ''' <summary>
    ''' Stops polling before releasing the camera so no tick grabs from a closed sensor. In return
    ''' mode Cancel always reports failure; in save mode it reports whether any print was enrolled
    ''' earlier in this session.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        On Error GoTo ErrorHandler

        Dim iRetVal As Integer

        If btnCancel.Enabled = False Then Exit Sub

        TimerLive.Enabled = False

        iRetVal = DeInitCamera()
        If iRetVal <> 0 Then
            MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
        End If

        If m_bReturnImageByteArrayToCaller Then
            m_bOK = False
        Else
            m_bOK = m_bPrintsSaved
        End If

        Me.Close()

        Exit Sub

ErrorHandler:
        MsgBox("frmFingerImport.btnCancel_Click: " & Err.Number & " - " & Err.Description, MsgBoxStyle.OkOnly, Me.Text)

    End Sub

    ''' <summary>
    ''' Writes nothing itself: the BMP was already saved by TimerLive_Tick, so this only confirms
    ''' that the file exists before conversion.
    ''' </summary>
    Private Function WriteCameraImageToFile() As Integer

        On Error GoTo ErrorHandler

        WriteCameraImageToFile = 1

        If System.IO.File.Exists(m_sFileName & ".bmp") = False Then
            m_oJalmeLio.HideStatus()
            m_sLastError = "Bmp writing failed.  Bmp file does not exist."
            Exit Function
        End If

        Return 0

ErrorHandler:
        m_sLastError = "frmFingerImport.WriteCameraImageToFile: " & Err.Number & " - " & Err.Description

    End Function

    ''' <summary>
    ''' Converts the captured BMP to the requested image type, optionally Huffman-compresses it,
    ''' reads the resulting file into memory, then either stores the bytes for the caller or enrolls
    ''' them with the finger code and all ID fields. Each failure hides the status display and
    ''' leaves its reason in m_sLastError.
    ''' </summary>
    Private Function SaveFingerprint() As Integer

        On Error GoTo ErrorHandler

        Dim iRetVal As Integer
        Dim oCode As clsCode
        Dim sImageTypeExtension As String
        Dim oFileStream As System.IO.FileStream
        Dim oImageByteArray As Byte()
        Dim oMUGPDACommXML As clsMUGPDACommXML
        Dim oMUGPDAImageConvert As New clsMUGPDAImageConvert
        Dim oMUGPDAHuffman As New clsMUGPDAHuffman

        SaveFingerprint = 1

        ' With no selection SelectedItem is Nothing and the cast gives Nothing; both this check
        ' and the blank-code check stop the save with the same prompt.
        oCode = CType(cboFinger.SelectedItem, clsCode)
        If oCode Is Nothing Then
            m_sLastError = "Select the finger being printed."
            cboFinger.Focus()
            Exit Function
        End If
        If oCode.Code = "" Then
            m_sLastError = "Select the finger being printed."
            cboFinger.Focus()
            Exit Function
        End If

        sImageTypeExtension = oMUGPDAImageConvert.GetImageTypeFileExtension(m_eImageType)

        If UCase(sImageTypeExtension) <> "BMP" Then 'avoids file access conflict by only deleting non-bmp files
            ' Removes an output left from an earlier run, so the existence check after
            ' ConvertImage proves this conversion produced the file.
            If System.IO.File.Exists(m_sFileName & "." & sImageTypeExtension) Then
                System.IO.File.Delete(m_sFileName & "." & sImageTypeExtension)
            End If
        End If

        m_oJalmeLio.DisplayStatus(Me.Text, "Saving Image")

        iRetVal = WriteCameraImageToFile()
        If iRetVal <> 0 Then
            m_oJalmeLio.HideStatus()
            RepaintFingerprint()
            Exit Function
        End If

        m_oJalmeLio.DisplayStatus(Me.Text, "Processing Image")

        ' The source is always read as a bitmap, the one saved from the preview.
        iRetVal = oMUGPDAImageConvert.ConvertImage(m_sFileName & ".bmp", clsIFImportUI.MUGPDAImageType.MUGPDAImageType_BMP, m_eImageType, 0, 0, 0, 0, 0)
        If iRetVal <> 0 Then
            m_oJalmeLio.HideStatus()
            m_sLastError = oMUGPDAImageConvert.LastError()
            Exit Function
        End If

        If System.IO.File.Exists(m_sFileName & "." & sImageTypeExtension) = False Then
            m_oJalmeLio.HideStatus()
            RepaintFingerprint()
            m_sLastError = sImageTypeExtension & " conversion failed.  " & sImageTypeExtension & " file does not exist."
            Exit Function
        End If

        If m_bCompress Then

            m_oJalmeLio.DisplayStatus(Me.Text, "Compressing Image")
            ' The compressed copy is written beside the converted file with a .cmp suffix; the
            ' uncompressed file is kept.
            iRetVal = oMUGPDAHuffman.EncodeFile(m_sFileName & "." & sImageTypeExtension, m_sFileName & "." & sImageTypeExtension & ".cmp")
            If iRetVal <> 0 Then
                m_oJalmeLio.HideStatus()
                RepaintFingerprint()
                m_sLastError = oMUGPDAHuffman.LastError()
                Exit Function
            End If

            If System.IO.File.Exists(m_sFileName & "." & sImageTypeExtension & ".cmp") = False Then
                m_oJalmeLio.HideStatus()
                RepaintFingerprint()
                m_sLastError = "Image Compression failed.  Compressed file does not exist."
                Exit Function
            End If

        End If

        ' Compress decides which file is read, so the bytes returned or enrolled are the
        ' compressed ones whenever Compress is True.
        If m_bCompress Then
            oFileStream = New IO.FileStream(m_sFileName & "." & sImageTypeExtension & ".cmp", IO.FileMode.Open, IO.FileAccess.Read)
        Else
            oFileStream = New IO.FileStream(m_sFileName & "." & sImageTypeExtension, IO.FileMode.Open, IO.FileAccess.Read)
        End If

        ' Upper bound Length - 1 makes exactly Length bytes, e.g. 1000 bytes give indices 0 to
        ' 999; the whole file is read in a single call.
        ReDim oImageByteArray(oFileStream.Length - 1)
        oFileStream.Read(oImageByteArray, 0, oFileStream.Length)
        oFileStream.Close()

        If m_bReturnImageByteArrayToCaller Then

            m_oImageByteArray = oImageByteArray
            m_sFinger = oCode.Code

        ElseIf m_bReturnImageByteArrayToCaller = False Then

            m_oJalmeLio.DisplayStatus(Me.Text, "Sending Print to Database")

            oMUGPDACommXML = New clsMUGPDACommXML
            With oMUGPDACommXML
                .CommURL = m_sCommURL
                .SQLServer = m_sSQLServer
                .DSN = m_sDSN
                .DBUserName = m_sDBUserName
                .DBPassword = m_sDBPassword
                ' Sends the finger code and the file extension alongside the bytes, so the
                ' receiver can tell the format from the extension.
                iRetVal = .EnrollFingerprint(m_sSite, m_sSI_ID, m_sUserName, m_sTop_D_ID, m_sParent_D_ID, _
                    m_sD_ID, m_sTop_R_ID, m_sParent_R_ID, m_sR_ID, m_sF_ID, m_sFI_ID, oCode.Code, _
                    sImageTypeExtension, oImageByteArray)
            End With
            If iRetVal <> 0 Then
                m_oJalmeLio.HideStatus()
                RepaintFingerprint()
                m_sLastError = oMUGPDACommXML.LastError
                Exit Function
            End If

            ' Recorded so a later OK or Cancel in save mode reports success even without another
            ' save.
            m_bPrintsSaved = True

        End If

        m_oJalmeLio.HideStatus()
        RepaintFingerprint()

        Return 0

ErrorHandler:
        m_oJalmeLio.HideStatus()
        RepaintFingerprint()
        m_sLastError = "frmFingerImport.SaveFingerprint: " & Err.Number & " - " & Err.Description

    End Function

    ''' <summary>
    ''' Return mode with a capture: saves into ImageByteArray, releases the camera, sets m_bOK and
    ''' closes. Save mode: the first click (labelled Save) enrolls and relabels the button OK; the
    ''' next click releases the camera and closes, reporting whether anything was enrolled.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        Dim iRetVal As Integer

        On Error GoTo ErrorHandler

        If btnOK.Enabled = False Then Exit Sub

        If m_bReturnImageByteArrayToCaller = True And m_bImageCaptured = False Then

            If iRetVal <> 0 Then
                MsgBox("Please capture a fingerprint or click Cancel.", MsgBoxStyle.OkOnly, Me.Text)
                RepaintFingerprint()
                Exit Sub
            End If

        ElseIf m_bReturnImageByteArrayToCaller = True And m_bImageCaptured = True Then

            iRetVal = SaveFingerprint()
            If iRetVal <> 0 Then
                MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
                RepaintFingerprint()
                Exit Sub
            End If

            ' A camera release failure is only shown, not fatal, because the print is already in
            ' ImageByteArray and the form still closes with success.
            iRetVal = DeInitCamera()
            If iRetVal <> 0 Then
                MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
            End If


            m_bOK = True
            Me.Close()

        Else

            If btnOK.Text = "OK" Then
                iRetVal = DeInitCamera()
                If iRetVal <> 0 Then
                    MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
                End If
                m_bOK = m_bPrintsSaved
                Me.Close()
            Else
                iRetVal = SaveFingerprint()
                If iRetVal <> 0 Then
                    MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
                    RepaintFingerprint()
                    Exit Sub
                End If
                ' After a successful enrollment the button's label changes its meaning, so the
                ' next click closes instead of enrolling again.
                btnOK.Text = "OK"
            End If

        End If

        Exit Sub

ErrorHandler:
        MsgBox("frmFingerImport.btnOK_Click: " & Err.Number & " - " & Err.Description, MsgBoxStyle.OkOnly, Me.Text)

    End Sub

    ''' <summary>
    ''' Runs however the form closes, restoring the input panel that DisplayInit disabled.
    ''' </summary>
    Private Sub frmFingerImport_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        'Return the input panel state
        InputPanel1.Enabled = m_bInputPanelEnabled

    End Sub

    ''' <summary>
    ''' Shared keyboard router: Return acts as OK, Escape as Cancel, and the two key codes combined
    ''' with the F17 flag start a capture. Each target handler checks its button's Enabled state, so
    ''' keys obey the same rules as clicks.
    ''' </summary>
    Private Sub DoKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        If e.KeyCode = Keys.Return Then
            btnOK_Click(New Object, New System.EventArgs)
        ElseIf e.KeyCode = Keys.Escape Then
            btnCancel_Click(New Object, New System.EventArgs)
        ElseIf e.KeyCode = (Keys.Subtract Or Keys.F17) Or e.KeyCode = (Keys.Multiply Or Keys.F17) Then
            btnAction_Click(New Object, New System.EventArgs)
        End If

    End Sub

    ''' <summary>
    ''' Each focusable control forwards its key presses to DoKeyDown, so the shortcuts work
    ''' whichever control has focus.
    ''' </summary>
    Private Sub cboFinger_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cboFinger.KeyDown

        DoKeyDown(sender, e)

    End Sub

    Private Sub btnAction_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btnAction.KeyDown

        DoKeyDown(sender, e)

    End Sub

    Private Sub btnCancel_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btnCancel.KeyDown

        DoKeyDown(sender, e)

    End Sub

    Private Sub btnOK_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btnOK.KeyDown

        DoKeyDown(sender, e)

    End Sub

    ''' <summary>
    ''' Form-level key presses go through the same router as those from the controls.
    ''' </summary>
    Private Sub frmFingerImport_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        DoKeyDown(sender, e)

    End Sub
End Class
