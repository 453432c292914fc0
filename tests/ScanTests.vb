<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

'// Whole scans through Scan.ScanInput, as the Scan button runs them, with the shipped definitions.
Public Class ScanTests

    <Fact>
    Public Sub ScanListsRegistryPrograms()
        WriteTestProgram()
        Try
            ' Set first, because the reading loops in Input leave at once on any other status.
            g_eScanStatus = eScanStatus.running
            Assert.True(Scan.ScanInput())
            Dim oProgram As Xml.XmlNode = ReportNode("/scan/programs/program[name='Test App']")
            Assert.Equal("ScanCircleTestApp", oProgram("id").InnerText, ignoreCase:=True)      '//Mono's registry keeps key names in lower case
            Assert.Equal("Test App|1.2.3|Test Publisher|2024-01-31|SystemComponent|https://example.org/app|scancircle.exe|ScanCircle|ScanCircle|1.0.0.0",
                         String.Join("|", From strItem In {"name", "version", "publisher", "installdate", "hidden", "url", "filename", "company", "product", "fileversion"} Select oProgram(strItem).InnerText))
            Assert.EndsWith("ScanCircle.exe", oProgram("objectid").InnerText)
        Finally
            ' The key is removed afterwards so that later scans don't find the test program.
            Registry.CurrentUser.DeleteSubKeyTree(UNINSTALL_KEY)
        End Try
    End Sub

    <Fact>
    Public Sub MissingDefinitionsKeyLeavesRestOfReport()
        Dim strDefinitions As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Definitions.xml")
        Dim strShipped As String = IO.File.ReadAllText(strDefinitions)
        WriteTestProgram()
        Try
            ' The gone node's key is missing, so ReadNode reports it and returns. The found node
            ' reaches the test program through a path ending in "\..".
            IO.File.WriteAllText(strDefinitions, "<scan><gone><program reg=""HKCU\Software\ScanCircleMissing""><name reg=""DisplayName""/></program></gone>" &
                "<found><program reg=""HKCU\" & UNINSTALL_KEY & "\..""><name reg=""DisplayName""/></program></found></scan>")
            g_eScanStatus = eScanStatus.running
            Assert.True(Scan.ScanInput())
            ' OpenSection has run before ReadNode returns, so the empty gone section is still in
            ' the report.
            Assert.NotNull(ReportNode("/scan/gone"))
            Assert.NotNull(ReportNode("/scan/found/program[name='Test App']"))
        Finally
            ' The shipped definitions are written back, since later tests scan with them.
            IO.File.WriteAllText(strDefinitions, strShipped)
            Registry.CurrentUser.DeleteSubKeyTree(UNINSTALL_KEY)
        End Try
    End Sub

    <Fact>
    Public Sub ScanListsStartedProcessWithItsFile()
        ' sleep 60 keeps the process in /proc for the whole scan; Kill in Finally ends it
        ' whichever way the asserts go.
        Using oProcess As Process = Process.Start("sleep", "60")
            Try
                g_eScanStatus = eScanStatus.running
                Assert.True(Scan.ScanInput())
                Dim oNode As Xml.XmlNode = ReportNode("/scan/processes/process[name='sleep']")
                Assert.Equal("/usr/bin/sleep", oNode("objectid").InnerText)
                Assert.Equal("sleep", oNode("filename").InnerText)
                Assert.Equal(CStr(New IO.FileInfo("/usr/bin/sleep").Length), oNode("filesize").InnerText)
            Finally
                oProcess.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub GetFileObjectResolvesShortcut()
        Dim strLink As String = IO.Path.Combine(IO.Path.GetTempPath(), "ScanCircleTest.lnk")
        Dim abTarget() As Byte = Text.Encoding.ASCII.GetBytes("C:\Program Files\Tool\tool.exe" & vbNullChar & vbNullChar)     '//Local base path, empty suffix

        Using bwLink As New IO.BinaryWriter(IO.File.Create(strLink))
            ' The header is 76 bytes: size &H4C, class id, LinkFlags 2 and 52 zero bytes, so
            ' 4+16+4+52 = 76. With HasLinkInfo as the only flag, no ID list comes before LinkInfo.
            bwLink.Write(&H4C) : bwLink.Write(New Guid("00021401-0000-0000-C000-000000000046").ToByteArray()) : bwLink.Write(2) : bwLink.Write(New Byte(51) {})    '//Header: HasLinkInfo
            ' LinkInfo holds: size &H2D plus the path bytes; header size; flags 1
            ' (VolumeIDAndLocalBasePath); VolumeID at &H1C; local base path at &H2D, which
            ' CreateShortcut reads at LinkInfo+16; no network link; and the suffix at &H2C plus
            ' the length, which is the second zero byte.
            bwLink.Write(&H2D + abTarget.Length) : bwLink.Write(&H1C) : bwLink.Write(1) : bwLink.Write(&H1C) : bwLink.Write(&H2D) : bwLink.Write(0) : bwLink.Write(&H2C + abTarget.Length)  '//LinkInfo
            ' The VolumeID is &H11 bytes, from &H1C up to &H2D: size, drive type, serial, label
            ' offset &H10 and an empty label.
            bwLink.Write(&H11) : bwLink.Write(3) : bwLink.Write(0) : bwLink.Write(&H10) : bwLink.Write(CByte(0))     '//VolumeID
            bwLink.Write(abTarget)
            bwLink.Write(0)
        End Using
        Assert.Equal("C:\Program Files\Tool\tool.exe", Scan.GetFileObject(strLink.Replace("/", "\")))
    End Sub

End Class
