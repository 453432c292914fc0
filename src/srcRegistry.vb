Module srcRegistry

    ''' <summary>
    ''' Opens "HKLM\...", "HKCU\..." (or the full hive name, as RegistryKey.Name gives it) for
    ''' reading; Nothing when the key is missing.
    ''' </summary>
    Public Function OpenKey(ByVal strPath As String) As RegistryKey
        Dim strHive As String = strPath.Split("\"c)(0)
        Dim oHive As RegistryKey

        Select Case strHive.ToUpper
            Case "HKLM", "HKEY_LOCAL_MACHINE" : oHive = Registry.LocalMachine
            Case "HKCU", "HKEY_CURRENT_USER" : oHive = Registry.CurrentUser
            Case "HKU", "HKEY_USERS" : oHive = Registry.Users
            Case "HKCR", "HKEY_CLASSES_ROOT" : oHive = Registry.ClassesRoot
            Case Else : Return Nothing
        End Select
        Return oHive.OpenSubKey(Mid(strPath, Len(strHive) + 2))
    End Function

    ''' <summary>
    ''' Type "key": the full name of the key aKeys(0), a subkey of objKey or an absolute path.
    ''' Else the value aKeys(0) of objKey, or with two parts the value aKeys(1) of the key aKeys(0).
    ''' Values come back as text (numbers decimal, binary hex), multi-strings as String();
    ''' Nothing when missing.
    ''' </summary>
    Public Function GetObject(ByVal objKey As Object, ByVal aKeys() As String, ByVal strItemPath As String, ByVal strType As String) As Object
        Dim oKey As RegistryKey = objKey
        Dim vaValue As Object

        If strType = "key" Or aKeys.Length > 1 Then
            oKey = If(OpenKey(aKeys(0)), oKey.OpenSubKey(aKeys(0)))
            If IsNothing(oKey) Then Return Nothing
            If strType = "key" Then Return oKey.Name
        End If
        vaValue = oKey.GetValue(aKeys(aKeys.Length - 1).TrimStart("!"c))
        If TypeOf vaValue Is Byte() Then Return BitConverter.ToString(vaValue).Replace("-", "")
        If IsNothing(vaValue) Or TypeOf vaValue Is String() Then Return vaValue
        Return CStr(vaValue)
    End Function

End Module
