''' <summary>
''' Runs the scanner window on its own thread. Main_Load turns the /debug and /timer switches into
''' the General flags, and a Scan click sets g_eScanStatus to running and calls Scan.ScanInput. The
''' reading loops in Input check that shared status before each object, so a click during the scan,
''' which only sets it to stopped, ends the scan there. Save and Upload are enabled only after a
''' scan that returns True.
''' </summary>
Public Class Main

    Private Sub Main_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        For Each strArg As String In My.Application.CommandLineArgs      '//Command-line switches
            If LCase(strArg) = "/debug" Then g_bDebug = True
            If LCase(strArg) = "/timer" Then g_bTimer = True
        Next
    End Sub

    Private Sub btnScan_Click(sender As Object, e As EventArgs) Handles btnScan.Click
        If g_eScanStatus = eScanStatus.running Then                     '//The button reads Stop while scanning
            g_eScanStatus = eScanStatus.stopped
            Return
        End If

        g_eScanStatus = eScanStatus.running
        btnScan.Text = "Stop"
        btnSave.Enabled = False
        btnUpload.Enabled = False
        ' A False result is shown as a stop by the user, and Save and Upload then stay disabled.
        If Scan.ScanInput() Then
            Call Output.ShowXML()
            My.Settings.LastScan = Now
            btnSave.Enabled = True
            btnUpload.Enabled = True
            UpdateProgressText("Scan completed", "", True)
        Else
            UpdateProgressText("Scan stopped by the user", "", True)
        End If
        ' The status goes back to idle on both paths, so the next click starts a scan again
        ' instead of stopping one.
        g_eScanStatus = eScanStatus.idle
        btnScan.Text = "Scan"
    End Sub

    Public Sub SetXMLdata(ByVal strXML As String)       '//Shows the report
        txtXML.Text = strXML
    End Sub

    ''' <summary>
    ''' strText replaces the progress text unless it is empty; strDetail is the detail. bRefresh
    ''' repaints at once.
    ''' </summary>
    Public Sub UpdateProgressText(ByVal strText As String, ByVal strDetail As String, ByVal bRefresh As Boolean)
        If Len(strText) > 0 Then lblProgress.Text = strText
        lblDetail.Text = strDetail
        ' Repaints at once, since the scan holds the window's thread until it returns.
        If bRefresh Then lblProgress.Update() : lblDetail.Update()
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        dlgSave.FileName = Output.NAME_SCANFILE
        If dlgSave.ShowDialog(Me) <> DialogResult.OK Then Return
        If Output.Save(dlgSave.FileName) Then
            UpdateProgressText("Report saved", dlgSave.FileName, True)
        Else
            UpdateProgressText("Failed to save the report", dlgSave.FileName, True)
        End If
    End Sub

    Private Sub btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click
        Dim strURL As String = ""

        ' strURL comes back ByRef with the advice URL; the second call runs only when the first
        ' returns False.
        If Output.Upload(strURL) OrElse Output.Upload(strURL, False) Then     '//Falls back to http
            My.Settings.LastURL = strURL
            UpdateProgressText("Report uploaded, advice:", strURL, True)
            If My.Settings.ExternalBrowser Then Process.Start(strURL)
        Else
            UpdateProgressText("Failed to upload the report", My.Settings.Environment, True)
        End If
    End Sub

End Class
