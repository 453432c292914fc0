'// Output.Upload through Executable.UploadScan, to the upload server's stand-in.
Public Class UploadTests

    ''' <summary>
    ''' Binds loopback to port 0 so the system picks an unused port, reads that port, then stops the
    ''' listener so the port is free again.
    ''' </summary>
    Private Shared Function FreePort() As Integer
        Dim oListener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        oListener.Start()
        FreePort = CType(oListener.LocalEndpoint, Net.IPEndPoint).Port
        oListener.Stop()
    End Function

    ''' <summary>
    ''' Gives Upload a report to send: one name element between Open and Close.
    ''' </summary>
    Private Shared Sub WriteReport()
        Output.Open()
        Output.AddElement("name", "Test App")
        Output.Close()
    End Sub

    <Fact>
    Public Sub UploadReturnsAdviceUrlHoldingReport()
        Dim intPort As Integer = FreePort()
        Dim oServer As Net.HttpListener = UploadServer.UploadServer.Start(intPort)
        Dim strURL As String = ""
        Try
            Settings.Default.Environment = "127.0.0.1:" & intPort
            Settings.Default.CodePartner = "P1"
            WriteReport()
            Assert.True(Output.Upload(strURL, False))
            ' Fetches the advice URL that Upload returned, which must echo the report's element
            ' and the partner code.
            Dim strAdvice As String = New Net.WebClient().DownloadString(strURL)
            Assert.Contains("<name>Test App</name>", strAdvice)
            Assert.Contains("partner: P1", strAdvice)
        Finally
            oServer.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub UploadWithNothingListeningFails()
        Dim strURL As String = ""
        ' No server is started on this fresh port, so Upload must fail and leave strURL empty.
        Settings.Default.Environment = "127.0.0.1:" & FreePort()
        WriteReport()
        Assert.False(Output.Upload(strURL, False))
        Assert.Equal("", strURL)
    End Sub

End Class
