'// STAND-IN for WScript.Shell (ProgId "WScript.Shell"), a part of Windows with no counterpart
'// here. CreateObject("WScript.Shell") makes this class: CreateShortcut(path).TargetPath reads
'// the target of a real .lnk file, the local base path of its LinkInfo ("" when it has none).

<Runtime.InteropServices.ProgId("WScript.Shell")>
Public Class WshShell

    Public Function CreateShortcut(ByVal strPath As String) As WshShortcut
        Dim objShortcut As New WshShortcut
        Dim abLink() As Byte
        Dim intFlags, intLinkInfo, intStart As Integer

        If Not IO.File.Exists(strPath) Then Return objShortcut          '//A new shortcut has no target
        abLink = IO.File.ReadAllBytes(strPath)
        intFlags = BitConverter.ToInt32(abLink, &H14)                   '//LinkFlags, after the 76-byte header
        intLinkInfo = &H4C
        If (intFlags And 1) <> 0 Then intLinkInfo += 2 + BitConverter.ToUInt16(abLink, &H4C)     '//HasLinkTargetIDList: skip it
        If (intFlags And 2) <> 0 AndAlso (BitConverter.ToInt32(abLink, intLinkInfo + 8) And 1) <> 0 Then     '//HasLinkInfo with VolumeIDAndLocalBasePath
            intStart = intLinkInfo + BitConverter.ToInt32(abLink, intLinkInfo + 16)
            objShortcut.TargetPath = Text.Encoding.Default.GetString(abLink, intStart, Array.IndexOf(abLink, CByte(0), intStart) - intStart)
        End If
        Return objShortcut
    End Function

End Class

Public Class WshShortcut
    Public TargetPath As String = ""
End Class
