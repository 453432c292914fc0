'// Helpers of the tests: a registry key of their own and the report that a scan wrote.
Module TestReport

    Public Const TEST_KEY As String = "Software\ScanCircleTests"
    Public Const UNINSTALL_KEY As String = "Software\Microsoft\Windows\CurrentVersion\Uninstall\ScanCircleTestApp"

    Function NewKey(ByVal strName As String) As RegistryKey
        Registry.CurrentUser.DeleteSubKeyTree(TEST_KEY & "\" & strName, False)
        Return Registry.CurrentUser.CreateSubKey(TEST_KEY & "\" & strName)
    End Function

    ''' <summary>Writes a program into HKCU's Uninstall key, as an installer would.</summary>
    Sub WriteTestProgram()
        Using oKey As RegistryKey = Registry.CurrentUser.CreateSubKey(UNINSTALL_KEY)
            oKey.SetValue("DisplayName", "Test App")
            oKey.SetValue("DisplayVersion", "1.2.3")
            oKey.SetValue("Publisher", "Test Publisher")
            oKey.SetValue("InstallDate", "20240131")
            oKey.SetValue("SystemComponent", 1, RegistryValueKind.DWord)
            oKey.SetValue("URLInfoAbout", "https://example.org/app")
            oKey.SetValue("DisplayIcon", IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ScanCircle.exe"))
        End Using
    End Sub

    ''' <summary>Scans one definitions node on a registry key, as Input does, and returns the report.</summary>
    Function ScanNode(ByVal strXML As String, ByVal oKey As RegistryKey) As String
        g_eScanStatus = eScanStatus.running
        g_strKeys = ""
        Output.Open()
        Scan.GetAttributes(strXML, "scan.test.node", "reg", oKey)
        Output.Close()
        Return SavedReport()
    End Function

    Function SavedReport() As String
        Dim strPath As String = IO.Path.GetTempFileName()
        Assert.True(Output.Save(strPath))
        Return IO.File.ReadAllText(strPath)
    End Function

    Function ReportNode(ByVal strXPath As String) As Xml.XmlNode
        Dim oReport As New Xml.XmlDocument
        oReport.LoadXml(SavedReport())
        Return oReport.SelectSingleNode(strXPath)
    End Function

End Module
