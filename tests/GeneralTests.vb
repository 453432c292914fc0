'// The rules of module General, through Scan.GetAttributes where a scan reaches them.
Public Class GeneralTests

    <Fact>
    Public Sub IgnoredValuesAndDates()
        Using oKey As RegistryKey = NewKey("Values")
            oKey.SetValue("Unknown", "Unknown")
            oKey.SetValue("Date", "20240131")
            oKey.SetValue("WmiDate", "20240131123456.000000+060")
            oKey.SetValue("BadDate", "2024-13-45")
            ' Unknown, once lower-cased, is a ga_strIgnore entry, so u is left out. In
            ' ConvertToDate, 20240131 matches yyyyMMdd. The regex strips .000000+060 from the WMI
            ' value, leaving 20240131123456, so the offset is dropped, not applied. Month 13 fails
            ' both TryParseExact and TryParse.
            Dim strReport As String = ScanNode("<node><u reg=""Unknown""/><d reg=""Date"" type=""date""/><t reg=""WmiDate"" type=""datetime""/><bad reg=""BadDate"" type=""date""/></node>", oKey)
            Assert.DoesNotContain("<u>", strReport)
            Assert.Contains("<d>2024-01-31</d>", strReport)
            Assert.Contains("<t>2024-01-31 12:34:56</t>", strReport)
            Assert.Contains("<error>invalid date</error>", strReport)
            Assert.DoesNotContain("<bad>", strReport)
        End Using
    End Sub

    <Fact>
    Public Sub HashItemOutputsHashOfCollectedValues()
        Using oKey As RegistryKey = NewKey("Hash")
            oKey.SetValue("A", "x")
            oKey.SetValue("B", "y")
            ' a and b add their values to group 2; h, marked -2, reads no value of its own and
            ' outputs the hash of what the group holds.
            Dim strReport As String = ScanNode("<node><a reg=""A"" hash=""2""/><b reg=""B"" hash=""2""/><h reg="""" hash=""-2""/></node>", oKey)
            Assert.Contains("<h>974ce8091ad7ca9ed5c294bbe28e770e</h>", strReport)        '//MD5 of "x;y"
        End Using
    End Sub

    <Fact>
    Public Sub ObjectidCommandLineBecomesItsFile()
        Dim strTool As String = IO.Path.Combine(IO.Path.GetTempPath(), "ScanCircle Test", "tool.exe")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(strTool))
        IO.File.WriteAllText(strTool, "tool")
        Using oKey As RegistryKey = NewKey("Objectid")
            ' A quoted path followed by arguments is no existing file, so PostHandle hands it to
            ' GetFileObject. The file it names then serves *FileSize: 4 bytes, from "tool".
            oKey.SetValue("UninstallString", """" & strTool.Replace("/", "\") & """ /uninstall")
            Dim strReport As String = ScanNode("<node><objectid reg=""UninstallString"" type=""info""/><filesize reg=""*FileSize""/></node>", oKey)
            Assert.Contains("<objectid>" & strTool & "</objectid>", strReport)
            Assert.Contains("<filesize>4</filesize>", strReport)
            '//A missing file after one with version info keeps none of its data
            oKey.SetValue("Missing", IO.Path.Combine(IO.Path.GetDirectoryName(strTool), "gone.exe").Replace("/", "\"))
            oKey.SetValue("DisplayIcon", IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ScanCircle.exe"))
            strReport = ScanNode("<node><a reg=""DisplayIcon"" type=""info""/><b reg=""Missing"" type=""info""/><product reg=""*ProductName""/></node>", oKey)
            Assert.DoesNotContain("<product>", strReport)
        End Using
    End Sub

    <Fact>
    Public Sub GenericPathPutsVariablesBack()
        g_nvcEnv.Add("ScanCircleTest", "C:\Users\u\AppData")
        Try
            ' Matching ignores case, so the lower-case path still gets the variable.
            Assert.Equal("%ScanCircleTest%\Tool\t.exe", Scan.GenericPath("c:\users\u\appdata\Tool\t.exe"))
            ' AppDataX only starts with the folder's text, so this path is kept as it is.
            Assert.Equal("C:\Users\u\AppDataX\t.exe", Scan.GenericPath("C:\Users\u\AppDataX\t.exe"))
        Finally
            ' Every later GenericPath call reads g_nvcEnv, so the added name is removed even when
            ' an assert fails.
            g_nvcEnv.Remove("ScanCircleTest")
        End Try
    End Sub

End Class
