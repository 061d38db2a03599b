Imports System.Windows.Forms


Public Class clsJalmeLio

    Dim m_frmDisplayStatus As New frmDisplayStatus

    Dim m_bFormShown As Boolean = False

    Public Sub DisplayStatus(ByVal sCaption As String, ByVal sStatus As String)

        m_frmDisplayStatus.SetCaption(sCaption)
        m_frmDisplayStatus.SetStatus(sStatus)

        ' Centre only on the first display; later calls keep the position until HideStatus clears
        ' the flag.
        If m_bFormShown = False Then

            m_frmDisplayStatus.Show()

            Dim lLeft As Long
            Dim lTop As Long
            Dim oArea As System.Drawing.Rectangle = Screen.PrimaryScreen.WorkingArea

            ' Centred in the working area, which may start past a taskbar. The division gives a
            ' Double that is rounded into Long, e.g. 0 + (240 - 150) / 2 = 45.
            lLeft = oArea.Left + (oArea.Width - m_frmDisplayStatus.Width) / 2
            lTop = oArea.Top + (oArea.Height - m_frmDisplayStatus.Height) / 2

            ' Clamp so a form larger than the working area keeps its top-left edge inside it.
            If lLeft < oArea.Left Then lLeft = oArea.Left
            m_frmDisplayStatus.Left = lLeft

            If lTop < oArea.Top Then lTop = oArea.Top
            m_frmDisplayStatus.Top = lTop

        End If

        ' Process pending messages so the new text paints before the caller continues.
        Application.DoEvents()

        m_bFormShown = True

    End Sub

    Public Sub HideStatus()

        If m_bFormShown = True Then
            m_frmDisplayStatus.Hide()
            m_bFormShown = False
        End If

    End Sub


End Class
