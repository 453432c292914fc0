'// srcRegistry's values, through Scan.GetAttributes.
Public Class RegistryTests

    <Fact>
    Public Sub ValueKindsComeBackAsText()
        Using oKey As RegistryKey = NewKey("Kinds")
            oKey.SetValue("S", "text")
            oKey.SetValue("D", 18, RegistryValueKind.DWord)
            oKey.SetValue("Q", 5000000000L, RegistryValueKind.QWord)
            oKey.SetValue("B", New Byte() {1, &HAB}, RegistryValueKind.Binary)
            oKey.SetValue("M", New String() {"one", "two"}, RegistryValueKind.MultiString)
            ' The DWord 18 and the QWord come back through CStr as decimal. Bytes 1 and &HAB give
            ' BitConverter's 01-AB, with the dashes removed. The multi-string's String() gives one
            ' m per entry. Missing reads as Nothing, so alt takes S.
            Dim strReport As String = ScanNode("<node><s reg=""S""/><d reg=""D""/><q reg=""Q""/><b reg=""B""/><m reg=""M""/><alt reg=""Missing/S""/></node>", oKey)
            For Each strElement As String In {"<s>text</s>", "<d>18</d>", "<q>5000000000</q>", "<b>01AB</b>", "<m>one</m>", "<m>two</m>", "<alt>text</alt>"}
                Assert.Contains(strElement, strReport)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub KeyItemsFeedTwoPartItems()
        Using oKey As RegistryKey = NewKey("Keys"), oSubKey As RegistryKey = oKey.CreateSubKey("Sub")
            oSubKey.SetValue("V", "sub value")
            ' k stores the subkey's full name, which PreHandle puts in place of k in k:V. abs
            ' gives the same key by its absolute path. gone finds no key, so x is skipped and not
            ' output.
            Dim strReport As String = ScanNode("<node><k reg=""Sub"" type=""key""/><abs reg=""HKCU\" & TEST_KEY & "\Keys\Sub"" type=""key""/><gone reg=""Gone"" type=""key""/>" &
                                               "<v reg=""k:V""/><w reg=""abs:V""/><x reg=""gone:V""/></node>", oKey)
            Assert.Contains("<v>sub value</v>", strReport)
            Assert.Contains("<w>sub value</w>", strReport)
            Assert.DoesNotContain("<k>", strReport)
            Assert.DoesNotContain("<x>", strReport)
        End Using
    End Sub

End Class
