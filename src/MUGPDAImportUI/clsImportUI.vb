' Acts as a front that picks a device-specific capture screen from the device's hardware name and
' the requested display type, hands it the settings stored on this object, and runs it. Callers
' set the properties, call Display, then read ImageByteArray, ImageType and Finger back when
' ReturnImageByteArrayToCaller was set. The inner screen is held in a field. For finger capture on
' three hardware names, with KeepAlive set, later calls with the same hardware and display type
' reuse it instead of building a new one. DeInit releases a kept screen, and Display releases it
' itself when the hardware or display type changes.
Imports System.IO
Imports System.Reflection
Public Class clsImportUI
  Implements MUGPDAIFImportUI.clsIFImportUI
  ''' <summary>
  ''' The folder of this assembly's file, with a trailing directory separator so a file name can be
  ''' appended directly.
  ''' </summary>
  Private m_sPath As String = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) & Path.DirectorySeparatorChar
  ''' <summary>
  ''' Source of the hardware name that every branch in Display compares against, case-insensitively.
  ''' It is queried again at each comparison rather than read once and stored.
  ''' </summary>
  Private m_oDevice As New LordaRel.clsDevice

  ''' <summary>
  ''' Values start at 1, so DisplayType's default of 0 matches neither member. Display then reports
  ''' an invalid type for any hardware that needs a type to choose a screen.
  ''' </summary>
  Enum MUGPDAImportType
    MUGPDAImportType_Image = 1
    MUGPDAImportType_Finger = 2
  End Enum
  ''' <summary>
  ''' This and most of the properties below are plain stores. Display copies them onto the inner
  ''' screen before running it, and nothing in this class reads their values otherwise.
  ''' </summary>
  Private m_sCommURL As String
  Property CommURL() As String Implements MUGPDAIFImportUI.clsIFImportUI.CommURL
    Get
      CommURL = m_sCommURL
    End Get
    Set(ByVal NewValue As String)
      m_sCommURL = NewValue
    End Set
  End Property
  Private m_sSQLServer As String
  Property SQLServer() As String Implements MUGPDAIFImportUI.clsIFImportUI.SQLServer
    Get
      SQLServer = m_sSQLServer
    End Get
    Set(ByVal NewValue As String)
      m_sSQLServer = NewValue
    End Set
  End Property
  Private m_sDSN As String
  Property DSN() As String Implements MUGPDAIFImportUI.clsIFImportUI.DSN
    Get
      DSN = m_sDSN
    End Get
    Set(ByVal NewValue As String)
      m_sDSN = NewValue
    End Set
  End Property
  Private m_sDBUserName As String
  Property DBUserName() As String Implements MUGPDAIFImportUI.clsIFImportUI.DBUserName
    Get
      DBUserName = m_sDBUserName
    End Get
    Set(ByVal NewValue As String)
      m_sDBUserName = NewValue
    End Set
  End Property
  Private m_sDBPassword As String
  Property DBPassword() As String Implements MUGPDAIFImportUI.clsIFImportUI.DBPassword
    Get
      DBPassword = m_sDBPassword
    End Get
    Set(ByVal NewValue As String)
      m_sDBPassword = NewValue
    End Set
  End Property
  Private m_sSite As String = ""
  Property Site() As String Implements MUGPDAIFImportUI.clsIFImportUI.Site
    Get
      Site = m_sSite
    End Get
    Set(ByVal NewValue As String)
      m_sSite = NewValue
    End Set
  End Property
  Private m_sSI_ID As String = ""
  Property SI_ID() As String Implements MUGPDAIFImportUI.clsIFImportUI.SI_ID
    Get
      SI_ID = m_sSI_ID
    End Get
    Set(ByVal NewValue As String)
      m_sSI_ID = NewValue
    End Set
  End Property
  Private m_sUserName As String = ""
  Property UserName() As String Implements MUGPDAIFImportUI.clsIFImportUI.UserName
    Get
      UserName = m_sUserName
    End Get
    Set(ByVal NewValue As String)
      m_sUserName = NewValue
    End Set
  End Property
  Private m_sPassword As String = ""
  Property Password() As String Implements MUGPDAIFImportUI.clsIFImportUI.Password
    Get
      Password = m_sPassword
    End Get
    Set(ByVal NewValue As String)
      m_sPassword = NewValue
    End Set
  End Property
  Private m_sTop_D_ID As String = ""
  Property Top_D_ID() As String Implements MUGPDAIFImportUI.clsIFImportUI.Top_D_ID
    Get
      Top_D_ID = m_sTop_D_ID
    End Get
    Set(ByVal NewValue As String)
      m_sTop_D_ID = NewValue
    End Set
  End Property
  Private m_sParent_D_ID As String = ""
  Property Parent_D_ID() As String Implements MUGPDAIFImportUI.clsIFImportUI.Parent_D_ID
    Get
      Parent_D_ID = m_sParent_D_ID
    End Get
    Set(ByVal NewValue As String)
      m_sParent_D_ID = NewValue
    End Set
  End Property
  Private m_sD_ID As String = ""
  Property D_ID() As String Implements MUGPDAIFImportUI.clsIFImportUI.D_ID
    Get
      D_ID = m_sD_ID
    End Get
    Set(ByVal NewValue As String)
      m_sD_ID = NewValue
    End Set
  End Property
  Private m_sTop_R_ID As String = ""
  Property Top_R_ID() As String Implements MUGPDAIFImportUI.clsIFImportUI.Top_R_ID
    Get
      Top_R_ID = m_sTop_R_ID
    End Get
    Set(ByVal NewValue As String)
      m_sTop_R_ID = NewValue
    End Set
  End Property
  Private m_sParent_R_ID As String = ""
  Property Parent_R_ID() As String Implements MUGPDAIFImportUI.clsIFImportUI.Parent_R_ID
    Get
      Parent_R_ID = m_sParent_R_ID
    End Get
    Set(ByVal NewValue As String)
      m_sParent_R_ID = NewValue
    End Set
  End Property
  Private m_sR_ID As String = ""
  Property R_ID() As String Implements MUGPDAIFImportUI.clsIFImportUI.R_ID
    Get
      R_ID = m_sR_ID
    End Get
    Set(ByVal NewValue As String)
      m_sR_ID = NewValue
    End Set
  End Property
  Private m_sF_ID As String = ""
  Property F_ID() As String Implements MUGPDAIFImportUI.clsIFImportUI.F_ID
    Get
      F_ID = m_sF_ID
    End Get
    Set(ByVal NewValue As String)
      m_sF_ID = NewValue
    End Set
  End Property
  Private m_sFI_ID As String = ""
  Property FI_ID() As String Implements MUGPDAIFImportUI.clsIFImportUI.FI_ID
    Get
      FI_ID = m_sFI_ID
    End Get
    Set(ByVal NewValue As String)
      m_sFI_ID = NewValue
    End Set
  End Property
  ''' <summary>
  ''' When True and the inner Display succeeds, Display copies the image bytes, the image type and,
  ''' for finger capture, the finger back into this object. Otherwise those properties keep whatever
  ''' they held before.
  ''' </summary>
  Private m_bReturnImageByteArrayToCaller As Boolean = False
  Property ReturnImageByteArrayToCaller() As Boolean Implements MUGPDAIFImportUI.clsIFImportUI.ReturnImageByteArrayToCaller
    Get
      ReturnImageByteArrayToCaller = m_bReturnImageByteArrayToCaller
    End Get
    Set(ByVal NewValue As Boolean)
      m_bReturnImageByteArrayToCaller = NewValue
    End Set
  End Property
  ''' <summary>
  ''' Filled only by Display after a successful returning capture. It is never sent to the inner
  ''' screen, so setting it from outside has no effect on a capture.
  ''' </summary>
  Private m_oImageByteArray() As Byte = Nothing
  Property ImageByteArray() As Byte() Implements MUGPDAIFImportUI.clsIFImportUI.ImageByteArray
    Get
      ImageByteArray = m_oImageByteArray
    End Get
    Set(ByVal NewValue As Byte())
      m_oImageByteArray = NewValue
    End Set
  End Property
  ''' <summary>
  ''' Passed to the inner screen, and overwritten after a successful returning capture with the type
  ''' the screen reports. A following call or GetImageTypeFileExtension therefore sees the captured
  ''' type.
  ''' </summary>
  Private m_eImageType As MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType
  Property ImageType() As MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType Implements MUGPDAIFImportUI.clsIFImportUI.ImageType
    Get
      ImageType = m_eImageType
    End Get
    Set(ByVal NewValue As MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType)
      m_eImageType = NewValue
    End Set
  End Property
  Private m_sFinger As String = ""
  Property Finger() As String Implements MUGPDAIFImportUI.clsIFImportUI.Finger
    Get
      Finger = m_sFinger
    End Get
    Set(ByVal NewValue As String)
      m_sFinger = NewValue
    End Set
  End Property
  ''' <summary>
  ''' Defaults to True, unlike the other flags here, which default to False.
  ''' </summary>
  Private m_bCompress As Boolean = True
  Property Compress() As Boolean Implements MUGPDAIFImportUI.clsIFImportUI.Compress
    Get
      Compress = m_bCompress
    End Get
    Set(ByVal NewValue As Boolean)
      m_bCompress = NewValue
    End Set
  End Property

  Private m_bLocal As Boolean = False
  Property Local() As Boolean Implements MUGPDAIFImportUI.clsIFImportUI.Local
    Get
      Local = m_bLocal
    End Get
    Set(ByVal NewValue As Boolean)
      m_bLocal = NewValue
    End Set
  End Property
  ''' <summary>
  ''' A request only. Display clears it when the chosen screen cannot be kept, so after such a call
  ''' it reads False until the caller sets it again.
  ''' </summary>
  Private m_bKeepAlive As Boolean = False
  Property KeepAlive() As Boolean Implements MUGPDAIFImportUI.clsIFImportUI.KeepAlive
    Get
      KeepAlive = m_bKeepAlive
    End Get
    Set(ByVal NewValue As Boolean)
      m_bKeepAlive = NewValue
    End Set
  End Property
  Private m_bLimitFingers As Boolean = False
  Property LimitFingers() As Boolean Implements MUGPDAIFImportUI.clsIFImportUI.LimitFingers
    Get
      LimitFingers = m_bLimitFingers
    End Get
    Set(ByVal NewValue As Boolean)
      m_bLimitFingers = NewValue
    End Set
  End Property
  ''' <summary>
  ''' Passed through unchanged together with NumLimitedFingers. No check here ties the count to the
  ''' array length, and the array may be Nothing.
  ''' </summary>
  Private m_sLimitedFingers() As String
  Property LimitedFingers() As String() Implements MUGPDAIFImportUI.clsIFImportUI.LimitedFingers
    Get
      LimitedFingers = m_sLimitedFingers
    End Get
    Set(ByVal NewValue As String())
      m_sLimitedFingers = NewValue
    End Set
  End Property
  Private m_iNumLimitedFingers As Integer = 0
  Property NumLimitedFingers() As Integer Implements MUGPDAIFImportUI.clsIFImportUI.NumLimitedFingers
    Get
      NumLimitedFingers = m_iNumLimitedFingers
    End Get
    Set(ByVal NewValue As Integer)
      m_iNumLimitedFingers = NewValue
    End Set
  End Property
  ''' <summary>
  ''' Not part of the implemented interface, so only callers holding this concrete class can set it.
  ''' Together with the hardware name, it selects which screen Display creates.
  ''' </summary>
  Private m_eDisplayType As MUGPDAImportType = 0
  Property DisplayType() As MUGPDAImportType
    Get
      Return m_eDisplayType
    End Get
    Set(ByVal NewValue As MUGPDAImportType)
      m_eDisplayType = NewValue
    End Set
  End Property
  ''' <summary>
  ''' Builds a new converter on every call and asks it for the extension of the current ImageType.
  ''' After a returning Display, that is the type the screen reported.
  ''' </summary>
  Public Function GetImageTypeFileExtension() As String
    Dim oMUGPDAImageConvert As New MUGPDAImageConvert.clsMUGPDAImageConvert
    GetImageTypeFileExtension = oMUGPDAImageConvert.GetImageTypeFileExtension(m_eImageType)
  End Function

  ''' <summary>
  ''' Holds the capture screen created by Display. It lives past a call only while keep-alive is in
  ''' effect, until DeInit or a call that does not reuse it releases it.
  ''' </summary>
  Private m_oIFImportUI As MUGPDAIFImportUI.clsIFImportUI
  ''' <summary>
  ''' These three fields record whether a screen is held and which hardware and display type it was
  ''' built for. Display reuses the screen only when all of them match the current call and
  ''' KeepAlive is still set.
  ''' </summary>
  Private m_bImportUIInited As Boolean = False
  Private m_sLastHardware As String = ""
  Private m_eLastDisplayType As MUGPDAImportType = 0
  ''' <summary>
  ''' Returns the inner screen's Display result. It returns False when no screen can be chosen for
  ''' the hardware and display type, or when any run-time error is raised.
  ''' </summary>
  Public Function Display() As Boolean Implements MUGPDAIFImportUI.clsIFImportUI.Display
    On Error GoTo ErrorHandler

    Dim bKeepAlive As Boolean
    bKeepAlive = False

    Dim bReturn As Boolean = False
    ' Reuse path: the held screen already matches this hardware and display type, so no new object
    ' is created. A held screen can only come from finger capture on the three hardware names
    ' tested below, so bKeepAlive is set again and the screen stays held.
    If m_bKeepAlive And m_bImportUIInited And m_sLastHardware = m_oDevice.GetHardware And m_eLastDisplayType = m_eDisplayType Then
      If String.Compare(m_oDevice.GetHardware, "MC75", True) = 0 Then
        If m_eDisplayType = MUGPDAImportType.MUGPDAImportType_Finger Then
          bKeepAlive = True
        End If
      ElseIf String.Compare(m_oDevice.GetHardware, "CN70", True) = 0 Then
        If m_eDisplayType = MUGPDAImportType.MUGPDAImportType_Finger Then
          bKeepAlive = True
        End If
      ElseIf String.Compare(m_oDevice.GetHardware, "Mi3c", True) = 0 Then
        If m_eDisplayType = MUGPDAImportType.MUGPDAImportType_Finger Then
          bKeepAlive = True
        End If
      End If
    Else
      ' A screen kept alive by an earlier call is released before another takes its place.
      If m_bImportUIInited Then DeInit()
      ' Creation path: each hardware name maps to a screen per display type. Unsupported
      ' combinations show a message and return False before m_oIFImportUI is assigned, so no
      ' screen is held afterwards.
      If String.Compare(m_oDevice.GetHardware, "MV100", True) = 0 Then
        MsgBox("MV100 not supported.", , "ImportUI")
        Return bReturn
      ElseIf String.Compare(m_oDevice.GetHardware, "DSVIISC", True) = 0 Then
        If m_eDisplayType = MUGPDAImportType.MUGPDAImportType_Image Then
          m_oIFImportUI = New MUGPDAImageImportUIDSVII.clsMUGPDAImageImportUIDSVII
        ElseIf m_eDisplayType = MUGPDAImportType.MUGPDAImportType_Finger Then
          m_oIFImportUI = New MelneMex.clsMelneMex
        Else
          MsgBox("Invalid DisplayType for Import: '" & m_eDisplayType.ToString & "'", , "ImportUI")
          Return bReturn
        End If
      ElseIf String.Compare(m_oDevice.GetHardware, "BEU", True) = 0 Then
        If m_eDisplayType = MUGPDAImportType.MUGPDAImportType_Image Then
          MsgBox("Image import not supported yet.", , "ImportUI")
          Return bReturn
        ElseIf m_eDisplayType = MUGPDAImportType.MUGPDAImportType_Finger Then
          m_oIFImportUI = New MUGPDAFingerImportUIBEU.clsMUGPDAFingerImportUIBEU
        Else
          MsgBox("Invalid DisplayType for Import: '" & m_eDisplayType.ToString & "'", , "ImportUI")
          Return bReturn
        End If
      ElseIf String.Compare(m_oDevice.GetHardware, "DAP", True) = 0 Then
        If m_eDisplayType = MUGPDAImportType.MUGPDAImportType_Image Then
          MsgBox("Image import not supported yet.", , "ImportUI")
          Return bReturn
        ElseIf m_eDisplayType = MUGPDAImportType.MUGPDAImportType_Finger Then
          m_oIFImportUI = New MUGPDAFingerImportUIDAP.clsMUGPDAFingerImportUIDAP
        Else
          MsgBox("Invalid DisplayType for Import: '" & m_eDisplayType.ToString & "'", , "ImportUI")
          Return bReturn
        End If
      ElseIf String.Compare(m_oDevice.GetHardware, "MC75", True) = 0 Then
        If m_eDisplayType = MUGPDAImportType.MUGPDAImportType_Image Then
          m_oIFImportUI = New DorleTec.clsDorleTec
        ElseIf m_eDisplayType = MUGPDAImportType.MUGPDAImportType_Finger Then
          m_oIFImportUI = New GarleTix.clsGarleTix
          ' Only finger capture on this and the two later hardware names marks a screen as
          ' keepable. Screens for image capture are released at the end of every call.
          bKeepAlive = True
        Else
          MsgBox("Invalid DisplayType for Import: '" & m_eDisplayType.ToString & "'", , "ImportUI")
          Return bReturn
        End If
      ElseIf String.Compare(m_oDevice.GetHardware, "CN70", True) = 0 Then
        If m_eDisplayType = MUGPDAImportType.MUGPDAImportType_Image Then
          m_oIFImportUI = New DorleTec.clsDorleTec
        ElseIf m_eDisplayType = MUGPDAImportType.MUGPDAImportType_Finger Then
          m_oIFImportUI = New MUGPDAFingerImportUICN70.clsMUGPDAFingerImportUICN70
          bKeepAlive = True
        Else
          MsgBox("Invalid DisplayType for Import: '" & m_eDisplayType.ToString & "'", , "ImportUI")
          Return bReturn
        End If
      ElseIf String.Compare(m_oDevice.GetHardware, "Mi3c", True) = 0 Then
        If m_eDisplayType = MUGPDAImportType.MUGPDAImportType_Image Then
          MsgBox("Image import not supported yet.", , "ImportUI")
          Return bReturn
        ElseIf m_eDisplayType = MUGPDAImportType.MUGPDAImportType_Finger Then
          m_oIFImportUI = New MUGPDAFingerImportUIMi3c.clsMUGPDAFingerImportUIMi3c
          bKeepAlive = True
        Else
          MsgBox("Invalid DisplayType for Import: '" & m_eDisplayType.ToString & "'", , "ImportUI")
          Return bReturn
        End If
      Else
        MsgBox("Hardware not supported for Import: '" & m_oDevice.GetHardware & "'", , "ImportUI")
        Return bReturn
      End If
    End If
    ' Example: KeepAlive set with image capture leaves bKeepAlive False, so m_bKeepAlive is
    ' cleared here and the screen is released at the end. With finger capture on a keepable
    ' hardware, both stay True and the screen is held for the next call.
    If bKeepAlive = False Then m_bKeepAlive = False
    ' Every setting is pushed again even on the reuse path, so changes the caller makes between
    ' calls reach a kept screen. KeepAlive goes out after the clearing above, so the screen sees
    ' the effective value.
    With m_oIFImportUI
      .CommURL = m_sCommURL
      .SQLServer = m_sSQLServer
      .DSN = m_sDSN
      .DBUserName = m_sDBUserName
      .DBPassword = m_sDBPassword

      .UserName = m_sUserName
      .Password = m_sPassword

      .Site = m_sSite
      .SI_ID = m_sSI_ID

      .Top_D_ID = m_sTop_D_ID
      .Parent_D_ID = m_sParent_D_ID
      .D_ID = m_sD_ID

      .Top_R_ID = m_sTop_R_ID
      .Parent_R_ID = m_sParent_R_ID
      .R_ID = m_sR_ID

      .F_ID = m_sF_ID
      .FI_ID = m_sFI_ID

      .ReturnImageByteArrayToCaller = m_bReturnImageByteArrayToCaller

      .ImageType = m_eImageType

      .Compress = m_bCompress
      .Local = m_bLocal
      .KeepAlive = m_bKeepAlive

      .Finger = m_sFinger

      .LimitFingers = m_bLimitFingers
      .LimitedFingers = m_sLimitedFingers
      .NumLimitedFingers = m_iNumLimitedFingers

      bReturn = .Display
    End With

    ' Finger is copied back only for finger display. An image capture leaves the caller's finger
    ' value untouched even when the other results are returned.
    If m_bReturnImageByteArrayToCaller And bReturn Then
      m_oImageByteArray = m_oIFImportUI.ImageByteArray

      m_eImageType = m_oIFImportUI.ImageType

      If m_eDisplayType = MUGPDAImportType.MUGPDAImportType_Finger Then
        m_sFinger = m_oIFImportUI.Finger
      End If
    End If
    ' Example: a first finger call with KeepAlive set records the hardware and type here. A second
    ' identical call takes the reuse path. Switching to image capture takes the creation path,
    ' whose DeInit call releases the old screen first.
    If m_bKeepAlive Then
      m_sLastHardware = m_oDevice.GetHardware
      m_eLastDisplayType = m_eDisplayType
      m_bImportUIInited = True
    Else
      m_bImportUIInited = False
      m_sLastHardware = ""
      m_oIFImportUI = Nothing
    End If
    Return bReturn
' Reached on any run-time error raised after On Error. The message shows the error number and
' description, and the fields that track the held screen are left as they were when the error
' arose.
ErrorHandler:
    MsgBox("Error (clsImportUI.Display): " & Err.Number & " - " & Err.Description)
    Return False
  End Function

  ''' <summary>
  ''' Asks a held screen to release itself before dropping it, then clears the reuse markers so the
  ''' next Display builds a new screen. With no screen held, it only clears the markers.
  ''' </summary>
  Public Function DeInit() As Integer Implements MUGPDAIFImportUI.clsIFImportUI.DeInit
    If Not m_oIFImportUI Is Nothing Then
      m_oIFImportUI.DeInit()
      m_oIFImportUI = Nothing
    End If
    m_bImportUIInited = False
    m_sLastHardware = ""
  End Function
End Class
