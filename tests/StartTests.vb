Public Class StartTests

    <Fact>
    Public Sub StartShowsTheTrayIconLogsAndMakesItsFirstCheck()
        Install.Reset()
        Using Window As New fundupdate.frmMainWindow
            Window.Show()
            Assert.True(Window.SystrayIcon.Visible)
            Assert.Contains("Fundraiser Live Updates launched", Install.ReadLog())
            Assert.Equal("Fundraiser Live Updates: Updates Available", Window.SystrayIcon.Text)
            Assert.True(File.Exists(Install.Share & "Updates/updateinfo.html"))
            Assert.Equal(60 * 1000, Window.UpdateTimer.Interval)
        End Using
    End Sub

End Class
