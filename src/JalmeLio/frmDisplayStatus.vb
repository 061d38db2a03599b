' Shows a caption and a status line, and on every resize re-lays out its bordered panels so that
' the border fills the working height reported by the display helper and the status label fills
' most of the contents panel.
Partial Public Class frmDisplayStatus

    Private m_sPath As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) & System.IO.Path.DirectorySeparatorChar
    Private m_oDevice As New LordaRel.clsDevice

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Sub SetCaption(ByVal sCaption As String)

        Me.Text = sCaption

    End Sub

    Public Sub SetStatus(ByVal sStatus As String)

        ' Every status text gets a trailing " ..." appended.
        lblStatus.Text = sStatus & " ..."

    End Sub

    Private Sub frmDisplayStatus_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        PlaceControls()
    End Sub

    Private Sub PlaceControls()

        Dim lOffsetX As Long
        Dim lOffsetY As Long
        Dim lResultWidth As Long
        Dim lResultHeight As Long

        Dim oDisplayForm As New MUGPDADisplayForm.clsMUGPDADisplayForm

        ' Note the argument order: the Y offset comes before the X offset, and height comes before
        ' width.
        oDisplayForm.GetWorkingDimensions(Me, lOffsetY, lOffsetX, lResultHeight, lResultWidth, Nothing)

        pBorder.Top = lOffsetY
        pBorder.Height = lResultHeight

        If m_oDevice.GetHardware() = "MC75" Or m_oDevice.GetHardware() = "CN70" Then
            ' The two named devices get a 4-pixel inset at top and bottom, others 2; e.g. a
            ' 200-high border gives 192 here, and the label becomes 172.
            pContents.Height = pBorder.Height - (2 * 4)
        Else
            pContents.Height = pBorder.Height - (2 * 2)
        End If

        lblStatus.Height = pContents.Height - 10 - 10
        Application.DoEvents()

    End Sub

End Class
