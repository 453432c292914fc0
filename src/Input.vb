Module Input

    Public Sub Read()     '//Reads the scan definitions in the program's folder and scans the objects of each node
        Dim oDefinitions As New Xml.XmlDocument

        Try
            oDefinitions.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Definitions.xml"))
        Catch ex As Exception
            HandleError("Failed to read scan definitions", ex, "", "", False)
            Return
        End Try
        Call ReadSection(oDefinitions.DocumentElement, oDefinitions.DocumentElement.Name)
    End Sub

    ''' <summary>
    ''' An element with a reg or wmi attribute is a node whose child elements are its items; any
    ''' other element is a section of sections and nodes.
    ''' </summary>
    Private Sub ReadSection(ByVal oSection As Xml.XmlElement, ByVal strPath As String)
        Call Output.OpenSection(oSection.Name)
        For Each oElement As Xml.XmlElement In oSection.SelectNodes("*")
            If oElement.HasAttribute("reg") Or oElement.HasAttribute("wmi") Then
                ReadNode(oElement, strPath & "." & oElement.Name)
            Else
                ReadSection(oElement, strPath & "." & oElement.Name)
            End If
        Next
        Call Output.CloseSection(oSection.Name)
    End Sub

    ''' <summary>
    ''' Calls GetAttributes for each object of the node's source: the subkeys of its reg key
    ''' (parameter#1 is the subkey's name) or the instances of its wmi class.
    ''' </summary>
    Private Sub ReadNode(ByVal oNode As Xml.XmlElement, ByVal strPath As String)
        Dim oKey As RegistryKey

        Call Main.UpdateProgressText("Scanning " & strPath, "", True)
        Try
            If oNode.HasAttribute("reg") Then
                oKey = srcRegistry.OpenKey(oNode.GetAttribute("reg"))
                If IsNothing(oKey) Then
                    HandleError("Registry key not found: " & oNode.GetAttribute("reg"), Nothing, "", "", False)
                    Return
                End If
                For Each strName As String In oKey.GetSubKeyNames()
                    If g_eScanStatus <> eScanStatus.running Then Exit For
                    g_strKeys = ""
                    Using oSubKey As RegistryKey = oKey.OpenSubKey(strName)
                        Call Scan.GetAttributes(oNode.OuterXml, strPath, "reg", oSubKey, strName)
                    End Using
                Next
                oKey.Close()
            Else
                For Each objInstance As Object In srcWMI.GetInstances(oNode.GetAttribute("wmi"))
                    If g_eScanStatus <> eScanStatus.running Then Exit For
                    g_strKeys = ""
                    Call Scan.GetAttributes(oNode.OuterXml, strPath, "wmi", objInstance)
                Next
            End If
        Catch ex As Exception
            HandleError("Failed to scan " & strPath, ex, "", "", False)
        End Try
    End Sub

End Module
