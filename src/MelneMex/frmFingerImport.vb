' Runs a modal fingerprint capture dialog built around a DsFPCapture control. Load starts a 10 ms
' timer, so setup (layout, finger list, camera start) runs from the message loop after Load
' returns. Capture polls the control until a finger is present and scans it to a bitmap beside the
' executable. OK/Save converts that bitmap to the configured image type, optionally passes it
' through oHuffman.EncodeFile, and reads the result into bytes. The bytes then either go back to
' the caller through ImageByteArray and Finger, or are sent with EnrollFingerprint. Helpers return
' 0 or 1 and leave their message in m_sLastError for the click handlers to show, while the
' m_bCameraInited, m_bImageCaptured and m_bPrintsSaved flags track progress between clicks.
Imports JalmeLio.clsJalmeLio
Partial Public Class frmFingerImport

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

    ''' <summary>
    ''' Created by InitCamera and added to the form's Controls. It is disposed by DeInitCamera, and
    ''' only while m_bCameraInited is True.
    ''' </summary>
    Private m_oHardwareCamera As DSVII_DD.DsFPCapture
    ''' <summary>
    ''' The running assembly's directory with a trailing separator, so file names can be appended
    ''' directly.
    ''' </summary>
    Private m_sPath As String = IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) & IO.Path.DirectorySeparatorChar
    ''' <summary>
    ''' Base path with no extension. Capture writes base &amp; ".bmp", conversion produces base
    ''' &amp; "." &amp; ext, and compression writes base &amp; "." &amp; ext &amp; ".cmp". With ext
    ''' "xyz" these are MUGPDAFinger.bmp, MUGPDAFinger.xyz and MUGPDAFinger.xyz.cmp.
    ''' </summary>
    Private m_sFileName As String = m_sPath & "MUGPDAFinger"

    ''' <summary>
    ''' Copied onto a clsMUGPDACommXML by SaveFingerprint, and only when bytes are not being
    ''' returned to the caller.
    ''' </summary>
    Private m_sCommURL As String
    Private m_sSQLServer As String
    Private m_sDSN As String
    Private m_sDBUserName As String
    Private m_sDBPassword As String

    ''' <summary>
    ''' Passed unchanged as the first three arguments of EnrollFingerprint. Password is held but not
    ''' passed there.
    ''' </summary>
    Private m_sSite As String
    Private m_sSI_ID As String
    Private m_sUserName As String
    Private m_sPassword As String


    ''' <summary>
    ''' Passed to EnrollFingerprint in this order. The R_ID trio starts as empty strings, while the
    ''' D_ID trio starts as Nothing unless the caller sets it.
    ''' </summary>
    Private m_sTop_D_ID As String
    Private m_sParent_D_ID As String
    Private m_sD_ID As String

    Private m_sTop_R_ID As String = ""
    Private m_sParent_R_ID As String = ""
    Private m_sR_ID As String = ""

    Private m_sF_ID As String
    Private m_sFI_ID As String

    ''' <summary>
    ''' When True, SaveFingerprint stores the bytes and finger code instead of enrolling, OK keeps
    ''' the text "OK" after capture, and Cancel always reports False.
    ''' </summary>
    Private m_bReturnImageByteArrayToCaller As Boolean
    Private m_oImageByteArray() As Byte
    ''' <summary>
    ''' Target format for conversion. Its file extension names the converted file and is sent along
    ''' with the bytes.
    ''' </summary>
    Private m_eImageType As MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType

    ''' <summary>
    ''' On input it preselects the combo, with "RI" used when empty. In return-bytes mode it is
    ''' overwritten with the selected code after a successful save.
    ''' </summary>
    Private m_sFinger As String
    Private m_bCompress As Boolean
    Private m_bLocal As Boolean
    Private m_bLimitFingers As boolean = false
    Private m_sLimitedFingers() as String
    Private m_iNumLimitedFingers As integer = 0

    ''' <summary>
    ''' m_bCameraInited keeps Dispose to a single call. m_bImageCaptured is set by
    ''' OnFingerprintCaptured and gates repainting and the return-bytes OK branch.
    ''' </summary>
    Private m_bCameraInited As Boolean
    Private m_bImageCaptured As Boolean

    ''' <summary>
    ''' Holds the input panel's state from Load so Closing can restore it after DisplayInit turns
    ''' the panel off.
    ''' </summary>
    Private m_bInputPanelEnabled As Boolean
    Private m_oJalmeLio As New JalmeLio.clsJalmeLio
    ''' <summary>
    ''' Message from the last failing helper, shown by whichever handler called it.
    ''' </summary>
    Private m_sLastError As String
    ''' <summary>
    ''' Value Display returns. Only the OK and Cancel handlers set it, so closing by any other route
    ''' leaves it at its default False.
    ''' </summary>
    Private m_bOK As Boolean
    ''' <summary>
    ''' Set only after EnrollFingerprint succeeds, and never cleared. It becomes the dialog result
    ''' in database mode.
    ''' </summary>
    Private m_bPrintsSaved As Boolean

#Region " Properties "

    ''' <summary>
    ''' Plain pass-through properties: the caller fills them before Display and reads ImageByteArray
    ''' and Finger after it returns True.
    ''' </summary>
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

    Public Property ReturnImageByteArrayToCaller() As Boolean
        Get
            ReturnImageByteArrayToCaller = m_bReturnImageByteArrayToCaller
        End Get
        Set(ByVal Value As Boolean)
            m_bReturnImageByteArrayToCaller = Value
        End Set
    End Property

    ''' <summary>
    ''' After a successful return-bytes save, holds the whole converted file, or the .cmp file when
    ''' Compress is True.
    ''' </summary>
    Public Property ImageByteArray() As Byte()
        Get
            ImageByteArray = m_oImageByteArray
        End Get
        Set(ByVal Value As Byte())
            m_oImageByteArray = Value
        End Set
    End Property

    Public Property ImageType() As MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType
        Get
            ImageType = m_eImageType
        End Get
        Set(ByVal Value As MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType)
            m_eImageType = Value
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

    Public Property Compress() As Boolean
        Get
            Compress = m_bCompress
        End Get
        Set(ByVal Value As Boolean)
            m_bCompress = Value
        End Set
    End Property

    Public Property Finger() As String
        Get
            Finger = m_sFinger
        End Get
        Set(ByVal Value As String)
            m_sFinger = Value
        End Set
    End Property

    Public Property LimitFingers() As boolean
        Get
            LimitFingers = m_bLimitFingers
        End Get
        Set(ByVal Value As boolean)
            m_bLimitFingers = Value
        End Set
    End Property

    Public Property LimitedFingers() As String()
        Get
            LimitedFingers = m_sLimitedFingers
        End Get
        Set(ByVal Value As String())
            m_sLimitedFingers = Value
        End Set
    End Property

    Public Property NumLimitedFingers() As integer
        Get
            NumLimitedFingers = m_iNumLimitedFingers
        End Get
        Set(ByVal Value As integer)
            m_iNumLimitedFingers = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Blocks in ShowDialog until one of the handlers calls Close, then reports m_bOK.
    ''' </summary>
    Public Function Display() As Boolean
        Me.ShowDialog()
        Display = m_bOK
    End Function


    Private Sub frmFingerImport_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Saved before DisplayInit disables the panel, so Closing can put it back.
        m_bInputPanelEnabled = Me.InputPanel1.Enabled

        Me.Timer1.Interval = 10
        ' One-shot timer: the tick turns itself off before running DisplayInit.
        Me.Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Me.Timer1.Enabled = False

        ' Everything stays disabled on failure except Cancel, which is re-enabled so the user can
        ' still close the dialog.
        If DisplayInit() <> 0 Then
            MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
            Me.btnCancel.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' The order matters. Controls are disabled first so nothing can be clicked mid-setup, the list
    ''' is filled before a finger is selected, and buttons are enabled only after the camera starts.
    ''' Every return path hides the status display.
    ''' </summary>
    Private Function DisplayInit() As Integer
        On Error GoTo DisplayInit_Error

        m_oJalmeLio.DisplayStatus(Me.Text, "Initializing")

        m_bCameraInited = False
        m_bImageCaptured = False

        Me.InputPanel1.Enabled = False

        PlaceControls()

        If DisableButtons() <> 0 Then
            m_oJalmeLio.HideStatus()
            Return 1
        End If

        If FillFingerprintFieldLocal() <> 0 Then
            m_oJalmeLio.HideStatus()
            Return 1
        End If

        Dim oCode As LordaRel.clsCode
        Dim sFinger as string = m_sFinger

        ' If no item matches, SelectedIndex stays -1 and SaveFingerprint will ask for a finger.
        If sFinger = "" then sFinger = "RI"

        Me.cboFinger.SelectedIndex = -1

        Dim i as Integer
        For i = 0 to Me.cboFinger.Items.Count - 1
            ' Items are the clsCode objects from FillFingerprintFieldLocal, matched on Code rather
            ' than Description.
            oCode = Me.cboFinger.Items(i)

            If oCode.Code = sFinger Then
                Me.cboFinger.SelectedIndex = i
                Exit For
            End If
        Next

        If InitCamera() <> 0 Then
            m_oJalmeLio.HideStatus()
            ' The helper's own text is kept below a header line for the message box.
            m_sLastError = "Fingerprint Camera Initialization failed - " & vbCrLf & vbCrLf & m_sLastError
            Return 1
        End If

        If EnableButtons() <> 0 Then
            m_oJalmeLio.HideStatus
            Return 1
        End If

        m_oJalmeLio.HideStatus()

        Return 0

DisplayInit_Error:
        m_oJalmeLio.HideStatus()
        m_sLastError = "frmFingerImport.DisplayInit: " & Err.Number & " - " & Err.Description
        Return 1

    End Function

    ''' <summary>
    ''' Uses the working area from GetWorkingDimensions (given the input panel) to stack Action, OK
    ''' and Calibrate from the top with equal gaps, and pins Cancel and the finger combo near the
    ''' bottom. For example, with lHeight 268 and buttons 20 high, the spacing is (268-80)/3 =
    ''' 62.67, stored in a Long as 63. OK then sits at lTop+83, Calibrate at lTop+166, and Cancel
    ''' and the combo at 268-20-8 = 240.
    ''' </summary>
    Private Sub PlaceControls()
        Dim oDF As MUGPDADisplayForm.clsMUGPDADisplayForm
        Dim lWidth As Long
        Dim lHeight As Long
        Dim lTop As Long
        Dim lLeft As Long

        Dim lButtonSpacing As Long

        oDF = New MUGPDADisplayForm.clsMUGPDADisplayForm
        oDF.GetWorkingDimensions(Me, lLeft, lTop, lHeight, lWidth, Me.InputPanel1)

        lButtonSpacing = (lHeight - (Me.btnAction.Height * 4)) / 3
     
        Me.btnAction.Top = lTop

        Me.btnOK.Top = Me.btnAction.Top + Me.btnAction.Height + lButtonSpacing

        Me.btnCalibrate.Top = Me.btnOK.Top + Me.btnOK.Height + lButtonSpacing

        Me.btnCancel.Top = lHeight - Me.btnCancel.Height - 8

        Me.cboFinger.Top = lHeight - Me.btnCancel.Height - 8
        ' The prompt label sits directly above the combo.
        Me.lblFingerPrompt.Top = Me.cboFinger.Top - Me.lblFingerPrompt.Height

        ' Lets the moved controls paint before DisplayInit continues with the camera setup.
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' The click handlers check Enabled themselves because DoKeyDown calls them directly, so
    ''' disabling here also blocks the function keys.
    ''' </summary>
    Private Function DisableButtons() As Integer
        On Error GoTo DisableButtons_Error

        Me.btnCalibrate.Enabled = False
        Me.btnAction.Enabled = False
        Me.btnOK.Enabled = False
        Me.btnCancel.Enabled = False
        Me.cboFinger.Enabled = False

        Return 0

DisableButtons_Error:

        m_sLastError = "frmFingerImport.DisableButtons: " & Err.Number & " - " & Err.Description
        Return 1

    End Function

    ''' <summary>
    ''' Resets the Action text to "Capture", which DoAction requires. OK and the finger combo stay
    ''' disabled; OK is enabled only by OnFingerprintCaptured.
    ''' </summary>
    Private Function EnableButtons() As Integer
        On Error GoTo EnableButtons_Error

        Me.btnCalibrate.Enabled = True

        Me.btnAction.Text = "Capture"
        Me.btnAction.Enabled = True

        Me.btnOK.Text = "OK"

        Me.btnCancel.Enabled = True

        Return 0

EnableButtons_Error:

        m_sLastError = "frmFingerImport.EnableButtons: " & Err.Number & " - " & Err.Description
        Return 1

    End Function


    ''' <summary>
    ''' The license is set before the control is constructed. The control is placed at a fixed spot
    ''' and size, then added to Controls before ReInitialize. m_bCameraInited becomes True only
    ''' after ReInitialize returns, so a failure part way leaves DeInitCamera with nothing to
    ''' dispose.
    ''' </summary>
    Private Function InitCamera() As Integer
        On Error GoTo InitCamera_Error

        Dim oLicense As New DSVII_DD.License

        oLicense.SetCFLicense("YOUR-CAPTURE-LICENSE-KEY")

        m_oHardwareCamera = New DSVII_DD.DsFPCapture()
        m_oHardwareCamera.Location = New System.Drawing.Point(88, 8)
        m_oHardwareCamera.Size = New System.Drawing.Size(138, 208)
        m_oHardwareCamera.Enabled = True
        m_oHardwareCamera.CaptureDevice = 2

        'You have to add the camera control to the current form.
        Me.Controls.Add(m_oHardwareCamera)

        m_oHardwareCamera.ReInitialize()

        m_bCameraInited = True

        Return 0

InitCamera_Error:

        m_sLastError = "frmFingerImport.InitCamera: Error while initializing the camera." & vbCrLf & vbCrLf & Err.Number & " - " & Err.Description
        Return 1

    End Function

    ''' <summary>
    ''' Safe to repeat: once the flag is False, later calls return 0 without touching the control.
    ''' </summary>
    Private Function DeInitCamera() As Integer
        On Error GoTo DeInitCamera_Error

        If m_bCameraInited Then
            m_oHardwareCamera.Dispose()
            m_bCameraInited = False
        End If

        Return 0

DeInitCamera_Error:
        m_sLastError = "frmFingerImport.DeInitCamera: Error while deinitializing the camera - please reboot if the problem persists." & vbCrLf & vbCrLf & Err.Number & " - " & Err.Description
        Return 1

    End Function

    ''' <summary>
    ''' Builds ten clsCode entries, C_ID 1 to 10, from left thumb to right little, in the order they
    ''' appear in the combo. modDisplay.FillCodeList loads them and returns its error text through
    ''' sCommError.
    ''' </summary>
    Private Function FillFingerprintFieldLocal() As Integer
        Dim sCommError As String
        On Error GoTo FillFingerprintFieldLocal_Error

        Dim oCodes As Collection = New Collection
        Dim iReturn As Integer
        Dim oCode As LordaRel.clsCode

            oCode = New LordaRel.clsCode
            oCode.C_ID = "1"
            oCode.Code = "LT"
            oCode.Description = "Left Thumb"
            oCodes.Add(oCode)

            oCode = New LordaRel.clsCode
            oCode.C_ID = "2"
            oCode.Code = "LI"
            oCode.Description = "Left Index"
            oCodes.Add(oCode)

            oCode = New LordaRel.clsCode
            oCode.C_ID = "3"
            oCode.Code = "LM"
            oCode.Description = "Left Middle"
            oCodes.Add(oCode)

            oCode = New LordaRel.clsCode
            oCode.C_ID = "4"
            oCode.Code = "LR"
            oCode.Description = "Left Ring"
            oCodes.Add(oCode)

            oCode = New LordaRel.clsCode
            oCode.C_ID = "5"
            oCode.Code = "LL"
            oCode.Description = "Left Little"
            oCodes.Add(oCode)

            oCode = New LordaRel.clsCode
            oCode.C_ID = "6"
            oCode.Code = "RT"
            oCode.Description = "Right Thumb"
            oCodes.Add(oCode)

            oCode = New LordaRel.clsCode
            oCode.C_ID = "7"
            oCode.Code = "RI"
            oCode.Description = "Right Index"
            oCodes.Add(oCode)

            oCode = New LordaRel.clsCode
            oCode.C_ID = "8"
            oCode.Code = "RM"
            oCode.Description = "Right Middle"
            oCodes.Add(oCode)

            oCode = New LordaRel.clsCode
            oCode.C_ID = "9"
            oCode.Code = "RR"
            oCode.Description = "Right Ring"
            oCodes.Add(oCode)

            oCode = New LordaRel.clsCode
            oCode.C_ID = "10"
            oCode.Code = "RL"
            oCode.Description = "Right Little"
            oCodes.Add(oCode)

        iReturn = modDisplay.FillCodeList(Me.cboFinger, oCodes, sCommError)
        If iReturn <> 0 Then
            m_sLastError = sCommError
            Return 1
        End If

        Return 0

FillFingerprintFieldLocal_Error:
        m_sLastError = "frmFingerImport.FillFingerprintFieldLocal: " & Err.Number & " - " & Err.Description
        Return 1

    End Function

    Private Sub btnCalibrate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCalibrate.Click
        On Error GoTo btnCalibrate_Click_Error

        ' Checked because F3 calls this handler directly.
        If Not Me.btnCalibrate.Enabled Then Exit Sub

        ' The prompt comes before Calibrate so the platen is empty. If Calibrate raises, the
        ' success box is skipped and the error handler's message is shown instead.
        MsgBox("Make sure no finger is on the platen.", MsgBoxStyle.OkOnly, Me.Text)
        m_oHardwareCamera.Calibrate()
        MsgBox("Calibration successfull.", MsgBoxStyle.OkOnly, Me.Text)

        ' Restarts the control after calibration, as InitCamera does after setup.
        m_oHardwareCamera.ReInitialize()

        Exit Sub

btnCalibrate_Click_Error:

        MsgBox("frmFingerImport.btnCalibrate_Click: " & Err.Number & " - " & Err.Description, MsgBoxStyle.OkOnly, Me.Text)

    End Sub


    ''' <summary>
    ''' Acts only when the Action text is "Capture"; any other text returns 0 without doing
    ''' anything. It polls FingerprintPresent, counting loop passes rather than time. Each pass
    ''' shows the control and refreshes the form. If a finger appears on pass 10, the count of 10 is
    ''' within 5000 and the scan runs. If none appears, the count reaches 5001, the loop ends, and
    ''' the timeout is reported.
    ''' </summary>
    Private Function DoAction() As Integer
        On Error GoTo DoAction_Error

        Dim iTimeOutCount As Long
        Dim iTimeOuts As Long = 5000
        ' Records the last step reached, so the error text names where a failure happened.
        Dim sStage As String = "begin"

        If Me.btnAction.Text = "Capture" Then

            ' Keeps the previous image from being saved while a new capture is in progress.
            btnOK.Enabled = False

            sStage = "vis=false"
            m_oHardwareCamera.Visible = False

            sStage = "reinit"
            m_oHardwareCamera.ReInitialize()

            iTimeOutCount = 0
            sStage = "begin loop"

            While m_oHardwareCamera.FingerprintPresent = 0 And iTimeOutCount <= iTimeOuts
            
                sStage = "in loop"
                iTimeOutCount = iTimeOutCount + 1

                sStage = "vis-true"
                m_oHardwareCamera.Visible = True

                sStage = "loop refresh"
                Me.Refresh()
            End While

            sStage = "end loop"
            If iTimeOutCount > iTimeOuts Then
                m_sLastError = "Timeout waiting for fingerprint."
                Return 1
            End If

            sStage = "scan fp"
            ' Overwrites any earlier capture at the same path.
            m_oHardwareCamera.ScanFingerprintToFile(m_sFileName & ".bmp")

            sStage = "on capture"
            OnFingerprintCaptured()

            sStage = "end refresh"
            Me.Refresh()

        End If

        sStage = "end"
        Return 0

DoAction_Error:
        m_oJalmeLio.HideStatus()
        ' Labelled with btnAction_Click because that handler is the only caller.
        m_sLastError = "frmFingerImport.btnAction_Click (" & sStage & "): " & Err.Number & " - " & Err.Description
        Return 1

    End Function

    ''' <summary>
    ''' Disabled while DoAction runs, so repeat clicks and F1 (which checks Enabled) are ignored. It
    ''' is re-enabled on every path.
    ''' </summary>
    Private Sub btnAction_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAction.Click
        On Error GoTo btnAction_Click_Error

        If Not btnAction.Enabled Then Exit Sub

        btnAction.Enabled = False

        Dim iReturn As Integer = DoAction()

        If iReturn <> 0 Then
            MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
            btnAction.Enabled = True
            Exit Sub
        End If

        btnAction.Enabled = True

        Exit Sub 

btnAction_Click_Error:

        MsgBox("frmFingerImport.btnAction_Click: " & Err.Number & " - " & Err.Description, MsgBoxStyle.OkOnly, Me.Text)
        btnAction.Enabled = True

    End Sub

    ''' <summary>
    ''' Marks the capture as done and enables OK. The OK caption follows the mode: "OK" closes with
    ''' the bytes, and "Save" enrolls first.
    ''' </summary>
    Private Sub OnFingerprintCaptured()

        m_oJalmeLio.DisplayStatus(Me.Text, "Processing")
        System.Threading.Thread.Sleep(250) 'used to display the Processing status

        m_oJalmeLio.HideStatus()

        m_bImageCaptured = True

        Me.btnAction.Text = "Capture"
        Me.btnOK.Enabled = True

        If m_bReturnImageByteArrayToCaller Then
            Me.btnOK.Text = "OK"
        Else
            Me.btnOK.Text = "Save"
        End If


        Me.btnCancel.Enabled = True

    End Sub

    ''' <summary>
    ''' Refreshes only after a capture, so repeated refreshes before any image do nothing.
    ''' </summary>
    Private Sub RepaintFingerprint()

        If m_bImageCaptured Then
            Me.Refresh()
        End If
    End Sub

    Private Sub cboFinger_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboFinger.SelectedIndexChanged
        RepaintFingerprint()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        On Error GoTo btnCancel_Click_Error

        ' Checked because F4 calls this handler directly.
        If Not btnCancel.Enabled Then Exit Sub

        ' A failed dispose is reported, but the dialog still closes.
        Dim iReturn As Integer = DeInitCamera()
        If iReturn <> 0 Then
            MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
        End If

            If m_bReturnImageByteArrayToCaller Then
                m_bOK = False
            Else
                ' In database mode Cancel reports whether any earlier Save succeeded, so Cancel
                ' after a Save still returns True.
                m_bOK = m_bPrintsSaved
            End If
        Me.Close()

        Exit Sub

btnCancel_Click_Error:

        MsgBox("frmFingerImport.btnCancel_Click: " & Err.Number & " - " & Err.Description, MsgBoxStyle.OkOnly, Me.Text)

    End Sub

    ''' <summary>
    ''' Writes nothing itself: ScanFingerprintToFile has already written the bitmap, and this only
    ''' confirms the file exists.
    ''' </summary>
    Private Function WriteCameraImageToFile() As Integer
        On Error GoTo WriteCameraImageToFile_Error

        If Not System.IO.File.Exists(m_sFileName & ".bmp") Then
            m_oJalmeLio.HideStatus()
            m_sLastError = "Bmp writing failed.  Bmp file does not exist."
            Return 1
        End If

        Return 0

WriteCameraImageToFile_Error:
        m_sLastError = "frmFingerImport.WriteCameraImageToFile: " & Err.Number & " - " & Err.Description
        Return 1

    End Function

    ''' <summary>
    ''' Checks that a finger is selected, clears stale output, converts the captured bitmap to
    ''' m_eImageType, optionally compresses it, and reads the final file into memory. The bytes then
    ''' either go to the caller or to EnrollFingerprint. Each failure hides the status and returns 1
    ''' with m_sLastError set.
    ''' </summary>
    Private Function SaveFingerprint() As Integer
        On Error GoTo SaveFingerprint_Error

        Dim iReturn As Integer
        Dim oImageBytes() As Byte
        Dim oImageFile As System.IO.FileStream
        Dim oCommXML As MUGPDACommXML.clsMUGPDACommXML
        Dim oHuffman As MUGPDAHuffman.clsMUGPDAHuffman
        Dim oImageConvert As MUGPDAImageConvert.clsMUGPDAImageConvert = New MUGPDAImageConvert.clsMUGPDAImageConvert
        oHuffman = New MUGPDAHuffman.clsMUGPDAHuffman
        Dim oCode As LordaRel.clsCode


        'check finger
        oCode = Me.cboFinger.SelectedItem
        If oCode Is Nothing Then
            m_sLastError = "Select the finger being printed."
            Me.cboFinger.Focus()
            Return 1
        End If

        If oCode.Code = "" Then
            m_sLastError = "Select the finger being printed."
            Me.cboFinger.Focus()
            Return 1
        End If

        'remove old images
        Dim sImageExtension As String = oImageConvert.GetImageTypeFileExtension(m_eImageType)
        ' For BMP the converted path is the capture itself, so it must not be deleted. For other
        ' types, removing the old output lets the existence check after conversion prove this run
        ' produced the file. UCase makes the comparison case-insensitive.
        If UCase(sImageExtension) <> "BMP" Then
            If System.IO.File.Exists(m_sFileName & "." & sImageExtension) Then System.IO.File.Delete(m_sFileName & "." & sImageExtension)
        End If

        m_oJalmeLio.DisplayStatus(Me.Text, "Saving Image")
        iReturn = WriteCameraImageToFile()
        If iReturn <> 0 Then
            m_oJalmeLio.HideStatus()
            RepaintFingerprint()
            Return 1
        End If

        m_oJalmeLio.DisplayStatus(Me.Text, "Processing Image")
        iReturn = oImageConvert.ConvertImage(m_sFileName & ".bmp", MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType.MUGPDAImageType_BMP, m_eImageType, 0, 0, 0, 0, 0)
        If iReturn <> 0 Then
            m_oJalmeLio.HideStatus()
            m_sLastError = oImageConvert.LastError() 
            Return 1
        End If

        ' Conversion can report success without producing a file, so the output is checked
        ' directly.
        If Not System.IO.File.Exists(m_sFileName & "." & sImageExtension) Then
            m_oJalmeLio.HideStatus()
            RepaintFingerprint()
            m_sLastError = sImageExtension & " conversion failed.  " & sImageExtension & " file does not exist."
            Return 1
        End If


        If m_bCompress Then
            m_oJalmeLio.DisplayStatus(Me.Text, "Compressing Image")
            ' Writes alongside the converted file with ".cmp" appended, leaving the uncompressed
            ' file in place.
            iReturn = oHuffman.EncodeFile(m_sFileName & "." & sImageExtension, m_sFileName & "." & sImageExtension & ".cmp")
            If iReturn <> 0 Then
                m_oJalmeLio.HideStatus()
                RepaintFingerprint()
                m_sLastError = oHuffman.LastError()
                Return 1
            End If

            If Not System.IO.File.Exists(m_sFileName & "." & sImageExtension & ".cmp") Then
                m_oJalmeLio.HideStatus()
                RepaintFingerprint()
                m_sLastError = "Image Compression failed.  Compressed file does not exist."
                Return 1
            End If

        End If

        'get file into memory
        If m_bCompress Then
            oImageFile = New System.IO.FileStream(m_sFileName & "." & sImageExtension & ".cmp", IO.FileMode.Open, IO.FileAccess.Read)
        Else
            oImageFile = New System.IO.FileStream(m_sFileName & "." & sImageExtension, IO.FileMode.Open, IO.FileAccess.Read)
        End If

        ' An upper bound of Length-1 sizes the array to exactly the file length, and the whole
        ' file is read in a single call.
        ReDim oImageBytes(oImageFile.Length - 1)
        oImageFile.Read(oImageBytes, 0, oImageFile.Length)
        oImageFile.Close()

        If m_bReturnImageByteArrayToCaller Then    'Return fingerprint info
            m_oImageByteArray = oImageBytes
            ' Tells the caller which finger was saved, which may differ from the Finger passed in.
            m_sFinger = oCode.Code
        ElseIf Not m_bReturnImageByteArrayToCaller Then
            m_oJalmeLio.DisplayStatus(Me.Text, "Sending Print to Database")

            'save to database
            oCommXML = New MUGPDACommXML.clsMUGPDACommXML
            With oCommXML
                .CommURL = m_sCommURL
                .SQLServer = m_sSQLServer
                .DSN = m_sDSN
                .DBUserName = m_sDBUserName
                .DBPassword = m_sDBPassword
                ' Sends the finger code, the extension and the bytes along with the identifiers in
                ' their fixed order.
                iReturn = .EnrollFingerprint(m_sSite, m_sSI_ID, m_sUserName, m_sTop_D_ID, m_sParent_D_ID, m_sD_ID, m_sTop_R_ID, m_sParent_R_ID, m_sR_ID, m_sF_ID, m_sFI_ID, oCode.Code, sImageExtension, oImageBytes)
            End With

            If iReturn <> 0 Then
                m_oJalmeLio.HideStatus()
                RepaintFingerprint()
                m_sLastError = oCommXML.LastError()
                Return 1
            End If

            ' Lets Cancel or a later OK report success even if the user captures again without
            ' saving.
            m_bPrintsSaved = True
        End If


        m_oJalmeLio.HideStatus()
        RepaintFingerprint()
        Return 0

SaveFingerprint_Error:

        m_oJalmeLio.HideStatus()
        RepaintFingerprint()
        m_sLastError = "frmFingerImport.SaveFingerprint: " & Err.Number & " - " & Err.Description
        Return 1

    End Function


    ''' <summary>
    ''' There are three paths. In return-bytes mode with a capture, it saves, disposes the camera,
    ''' sets the result True and closes. In database mode with the caption "OK", it closes with the
    ''' result set to m_bPrintsSaved. In database mode with "Save", it enrolls and then relabels the
    ''' button.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim iReturn As Integer
        On Error GoTo btnOK_Click_Error

        If Not btnOK.Enabled Then Exit Sub

        If Me.m_bReturnImageByteArrayToCaller And Not m_bImageCaptured Then
                If iReturn <> 0 Then
                    MsgBox("Please capture a fingerprint or click Cancel.", MsgBoxStyle.OkOnly, Me.Text)
                    RepaintFingerprint()
                Exit Sub
                End If
            Elseif Me.m_bReturnImageByteArrayToCaller And m_bImageCaptured Then
                ' Saving must succeed before the camera is released; on failure the dialog stays
                ' open for another try.
                iReturn = SaveFingerprint()
                If iReturn <> 0 Then
                    MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
                    RepaintFingerprint()
                Exit Sub
                End If
                iReturn = DeInitCamera()
                If iReturn <> 0 Then
                    MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
                End If

                m_bOK = True

                Me.Close()
            Exit Sub
        Else
        If Me.btnOK.Text = "OK" Then
            iReturn = DeInitCamera()
            If iReturn <> 0 Then
                MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
            End If

            m_bOK = m_bPrintsSaved

            Me.Close()
            Exit Sub
        End If

        iReturn = SaveFingerprint()
        If iReturn <> 0 Then
            MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
            RepaintFingerprint()
            Exit Sub
        End If

        ' The next OK press closes the dialog. A new capture sets the caption back to Save through
        ' OnFingerprintCaptured.
        Me.btnOK.Text = "OK"

        End If

        Exit Sub

btnOK_Click_Error:

        MsgBox("frmFingerImport.btnCancel_Click: " & Err.Number & " - " & Err.Description, MsgBoxStyle.OkOnly, Me.Text)


    End Sub

    Private Sub frmFingerImport_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Runs on every close, including closes that bypass the OK and Cancel handlers.
        Me.InputPanel1.Enabled = m_bInputPanelEnabled
    End Sub
        'Capture - F1
        'OK - F2
        'Calibrate - F3
        'Cancel - F4
    Private Sub DoKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
      'selection functions based on F# being pressed
        If e.KeyCode = Windows.Forms.Keys.F1 Then
            ' Calls each handler directly with new sender and args. Each handler's own Enabled
            ' check keeps disabled buttons from acting on key presses.
            btnAction_Click(new object, new System.EventArgs)
        ElseIf e.KeyCode = Windows.Forms.Keys.F2 Then
            btnOK_Click(new object, new System.EventArgs)
        ElseIf e.KeyCode = Windows.Forms.Keys.F3 Then
            btnCalibrate_Click(new object, new System.EventArgs)
        ElseIf e.KeyCode = Windows.Forms.Keys.F4 Then
            btnCancel_Click(new object, new System.EventArgs)        
        End If
    End Sub

    ''' <summary>
    ''' The form and every button and the combo route KeyDown here, so F1 to F4 work whichever
    ''' control has focus.
    ''' </summary>
    Private Sub cboFinger_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cboFinger.KeyDown
        DoKeyDown(sender, e)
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
    Private Sub btnCalibrate_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btnCalibrate.KeyDown
        DoKeyDown(sender, e)
    End Sub
    Private Sub frmFingerImport_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        DoKeyDown(sender, e)
    End Sub

End Class
