'// The window, as a user works it: the default instance that Output.ShowXML fills.
Public Class MainTests

    <Fact>
    Public Sub ScanShowsReportAndSaveWritesIt()
        Using frmMain As Main = Global.ScanCircle.My.MyProject.Forms.Main
            frmMain.Show()
            g_eScanStatus = eScanStatus.idle            '//As at start: other tests leave it running
            frmMain.btnScan.PerformClick()
            Assert.Contains("<processes>", frmMain.txtXML.Text)
            Assert.True(frmMain.btnSave.Enabled And frmMain.btnUpload.Enabled)
            Assert.Equal(frmMain.txtXML.Text, SavedReport())
        End Using
    End Sub

    <Fact>
    Public Sub StopEndsScanWithoutReport()
        Using frmMain As Main = Global.ScanCircle.My.MyProject.Forms.Main
            frmMain.Show()
            g_eScanStatus = eScanStatus.idle
            g_eScanStatus = eScanStatus.idle            '//As at start: other tests leave it running
            AddHandler frmMain.lblProgress.TextChanged, Sub() If g_eScanStatus = eScanStatus.running Then frmMain.btnScan.PerformClick()
            frmMain.btnScan.PerformClick()
            Assert.Equal("Scan stopped by the user", frmMain.lblProgress.Text)
            Assert.Equal("", frmMain.txtXML.Text)
            Assert.False(frmMain.btnSave.Enabled)
        End Using
    End Sub

End Class
