Module srcWMI

    Public Function GetInstances(ByVal strClass As String) As Object       '//All instances of a WMI class
        Return CreateObject("WbemScripting.SWbemLocator").ConnectServer(".", "root\cimv2").ExecQuery("SELECT * FROM " & strClass)
    End Function

    ''' <summary>
    ''' The value of property strKey of a WMI object; Nothing when the property is missing or Null,
    ''' so that the next "/" alternative is tried.
    ''' </summary>
    Public Function GetObject(ByVal objSource As Object, ByVal strKey As String) As Object
        Try
            Return Nz(objSource.Properties_.Item(strKey).Value, Nothing)
        Catch
            Return Nothing
        End Try
    End Function

End Module
