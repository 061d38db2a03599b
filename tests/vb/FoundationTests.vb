Public Class JalmeLioTests

    <Fact>
    Public Sub DisplayStatusShowsCentredPopupAndHideStatusHidesIt()
        Dim oStatus As New JalmeLio.clsJalmeLio
        oStatus.DisplayStatus("Saving", "Connecting")
        Dim frm As Form = Application.OpenForms.Cast(Of Form).Single(Function(f) f.Name = "frmDisplayStatus")
        Assert.True(frm.Visible)
        Assert.Equal("Saving", frm.Text)
        Assert.Equal("Connecting ...", frm.Controls.Find("lblStatus", True)(0).Text)
        Dim oArea As Rectangle = Screen.PrimaryScreen.WorkingArea
        Assert.Equal((oArea.Width - frm.Width) \ 2, frm.Left, 1)
        Dim oLocation As Point = frm.Location
        oStatus.DisplayStatus("Saving", "Sending")
        Assert.Equal("Sending ...", frm.Controls.Find("lblStatus", True)(0).Text)
        Assert.Equal(oLocation, frm.Location)
        oStatus.HideStatus()
        Assert.False(frm.Visible)
    End Sub

End Class
