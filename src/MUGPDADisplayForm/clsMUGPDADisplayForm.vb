''' <summary>
''' Where a form may place its controls: its client area, less the input panel while the panel is
''' enabled.
''' </summary>
Public Class clsMUGPDADisplayForm

    ''' <summary>
    ''' oInputPanel may be Nothing, for a form without one.
    ''' </summary>
    Public Sub GetWorkingDimensions(ByVal frm As System.Windows.Forms.Form, ByRef lTop As Long, ByRef lLeft As Long, ByRef lHeight As Long, ByRef lWidth As Long, ByVal oInputPanel As Microsoft.WindowsCE.Forms.InputPanel)

        lTop = 0
        lLeft = 0
        lWidth = frm.ClientSize.Width
        lHeight = frm.ClientSize.Height
        If oInputPanel IsNot Nothing AndAlso oInputPanel.Enabled Then
            lHeight = lHeight - oInputPanel.Bounds.Height
            If lHeight < 0 Then lHeight = 0
        End If

    End Sub

End Class
