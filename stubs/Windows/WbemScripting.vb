'// STAND-IN for WMI's scripting objects (ProgId "WbemScripting.SWbemLocator"), a part of Windows
'// with no counterpart here. CreateObject("WbemScripting.SWbemLocator") makes this class, so the
'// program's late-bound calls run unchanged: ConnectServer(...).ExecQuery("SELECT * FROM <class>")
'// gives objects with Properties_.Item(name).Value. It answers Win32_Process from this machine's
'// /proc (Name, ProcessId, ExecutablePath, CommandLine); other classes have no instances.

<Runtime.InteropServices.ProgId("WbemScripting.SWbemLocator")>
Public Class SWbemLocator

    Private Declare Function readlink Lib "libc" (ByVal strPath As String, ByVal abTarget As Byte(), ByVal intSize As IntPtr) As IntPtr

    Public Function ConnectServer(ParamArray a_objArgs() As Object) As SWbemLocator      '//Only the local machine
        Return Me
    End Function

    Public Function ExecQuery(ByVal strQuery As String) As List(Of SWbemObject)
        Dim lstObjects As New List(Of SWbemObject)
        Dim abTarget(4095) As Byte
        Dim intLength As Integer
        Dim strCommandLine As String

        If Not strQuery.EndsWith(" Win32_Process", StringComparison.OrdinalIgnoreCase) Then Return lstObjects
        For Each strFolder As String In IO.Directory.GetDirectories("/proc")
            Dim objProcess As New SWbemObject
            Dim intProcessId As Integer
            If Not Integer.TryParse(IO.Path.GetFileName(strFolder), intProcessId) Then Continue For
            Try
                objProcess.Add("ProcessId", intProcessId)
                objProcess.Add("Name", IO.File.ReadAllText(strFolder & "/comm").TrimEnd(ChrW(10)))
                intLength = readlink(strFolder & "/exe", abTarget, New IntPtr(abTarget.Length)).ToInt32()
                objProcess.Add("ExecutablePath", If(intLength > 0, Text.Encoding.UTF8.GetString(abTarget, 0, intLength), Nothing))
                strCommandLine = IO.File.ReadAllText(strFolder & "/cmdline").TrimEnd(ChrW(0)).Replace(ChrW(0), " ")
                objProcess.Add("CommandLine", If(strCommandLine = "", Nothing, strCommandLine))
                lstObjects.Add(objProcess)
            Catch ex As IO.IOException                           '//The process ended meanwhile
            End Try
        Next
        Return lstObjects
    End Function

End Class

Public Class SWbemObject

    Public ReadOnly Properties_ As New Dictionary(Of String, SWbemProperty)(StringComparer.OrdinalIgnoreCase)

    Friend Sub Add(ByVal strName As String, ByVal objValue As Object)
        Properties_.Add(strName, New SWbemProperty With {.Value = objValue})
    End Sub

End Class

Public Class SWbemProperty
    Public Value As Object
End Class
