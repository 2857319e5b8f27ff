Public Class StartTests

    <Fact>
    Public Sub StartWithoutConfigShowsDefaults()
        Dim form As frmDownloader = FormHelper.Open()
        Assert.Equal("120", form.txtMin.Text)
        Assert.Equal(FormHelper.DataFolder & "/Whazzup.txt", form.txtPath.Text)
        Assert.Equal("https://api.ivao.aero/v2/tracker/whazzup", form.txtURL.Text)
        Assert.Contains("Starting", FormHelper.TodaysLog())
        form.Close()
    End Sub

End Class
