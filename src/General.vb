Module General

    Public Enum eScanStatus
        idle
        running
        stopped                                 '//Stopped by the user
    End Enum

    Public g_eScanStatus As eScanStatus = eScanStatus.idle
    Public g_bDebug As Boolean = False          '//Command-line switch /debug: show item paths in the progress line
    Public g_bTimer As Boolean = False          '//Command-line switch /timer: add timing elements to the report

    ' Lower-case values that count as no value and are not output.
    Public ga_strIgnore() As String = {"", "unknown", "n/a", "none", "default string", "to be filled by o.e.m.", "not available", "not specified"}

    ' ";name:value" pairs stored by "key" items of the object being scanned.
    Public g_strKeys As String = ""

    ' Environment variables whose folders GenericPath turns back into %NAME%, most specific first.
    Public g_nvcEnv As New Specialized.NameValueCollection

    Private Declare Unicode Function SHLoadIndirectString Lib "shlwapi.dll" (ByVal pszSource As String, ByVal pszOutBuf As Text.StringBuilder, ByVal cchOutBuf As Integer, ByVal ppvReserved As IntPtr) As Integer

    Sub New()                                   '//Fills g_nvcEnv once, with the variables that are set
        For Each strName As String In {"TEMP", "LOCALAPPDATA", "APPDATA", "USERPROFILE", "PUBLIC", "CommonProgramFiles(x86)", "CommonProgramFiles", "ProgramFiles(x86)", "ProgramFiles", "ProgramData", "ALLUSERSPROFILE", "SystemRoot", "windir", "SystemDrive"}
            If Len(Environ(strName)) > 0 Then g_nvcEnv.Add(strName, Environ(strName))       '//An empty value would replace every "\"
        Next
    End Sub

    ''' <summary>
    ''' Reports an error on the standard error output, and in a message box titled strTitle when
    ''' bShow is set; strDetail is added when not empty. The program goes on.
    ''' </summary>
    Public Sub HandleError(ByVal strMessage As String, ByVal ex As Exception, ByVal strTitle As String, ByVal strDetail As String, ByVal bShow As Boolean)
        If Not IsNothing(ex) Then strMessage &= ": " & ex.Message
        If Len(strDetail) > 0 Then strMessage &= " (" & strDetail & ")"
        Console.Error.WriteLine(strMessage)
        If bShow Then MsgBox(strMessage, MsgBoxStyle.Exclamation, strTitle)
    End Sub

    Public Function Nz(ByVal vaValue As Object, ByVal vaDefault As Object) As Object
        If IsNothing(vaValue) OrElse IsDBNull(vaValue) Then Return vaDefault
        Return vaValue
    End Function

    ''' <summary>
    ''' bGeneric: the value(s) that g_nvcEnv holds for strName, comma-joined; else the process
    ''' environment's value ("" when not set).
    ''' </summary>
    Public Function EnvVar(ByVal strName As String, ByVal bGeneric As Boolean) As String
        If bGeneric Then Return g_nvcEnv(strName)
        Return Nz(Environ(strName), "")
    End Function

    Public Function HashString(ByVal strText As String) As String      '//Hex MD5 of the UTF-8 text
        If Len(strText) = 0 Then Return ""
        Using oMD5 As Security.Cryptography.MD5 = Security.Cryptography.MD5.Create()
            Return BitConverter.ToString(oMD5.ComputeHash(Text.Encoding.UTF8.GetBytes(strText))).Replace("-", "").ToLower
        End Using
    End Function

    ''' <summary>
    ''' A registry date (yyyyMMdd), a WMI date (yyyyMMddHHmmss.ffffff+UUU) or a date that
    ''' Date.TryParse reads becomes yyyy-MM-dd, with bTime yyyy-MM-dd HH:mm:ss. False when it is
    ''' no date; bClear then empties the value.
    ''' </summary>
    Public Function ConvertToDate(ByRef strValue As String, ByVal bTime As Boolean, ByVal bClear As Boolean) As Boolean
        Dim dtValue As Date
        Dim strDate As String = Text.RegularExpressions.Regex.Replace(strValue, "^(\d{14})\.\d{6}[+-]\d{3}$", "$1")

        If Date.TryParseExact(strDate, {"yyyyMMdd", "yyyyMMddHHmmss"}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dtValue) _
            OrElse Date.TryParse(strValue, dtValue) Then
            strValue = dtValue.ToString(If(bTime, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd"), Globalization.CultureInfo.InvariantCulture)
            Return True
        End If
        If bClear Then strValue = ""
        Return False
    End Function

    Public Function GetIndirectString(ByVal strText As String) As String      '//Resolves "@file,-id" resource strings
        Dim sbValue As New Text.StringBuilder(1024)

        Try
            If SHLoadIndirectString(strText, sbValue, sbValue.Capacity, IntPtr.Zero) = 0 Then Return sbValue.ToString
        Catch ex As Exception
            HandleError("Failed to load indirect string: " & strText, ex, "", "", False)
        End Try
        Return strText
    End Function

    ''' <summary>
    ''' For the "reg" source, each "/" alternative "name:value" gets the key that an earlier "key"
    ''' item stored as name in place of name. False when a named key is not stored: the item is
    ''' skipped.
    ''' </summary>
    Public Function PreHandle(ByVal strSource As String, ByVal strItemPath As String, ByRef strLocation As String, ByVal strType As String) As Boolean
        Dim aKeys() As String
        Dim mKey As Text.RegularExpressions.Match
        Dim astrAlternative() As String = strLocation.Split("/"c)

        If strSource <> "reg" Then Return True
        For intAlt As Integer = 0 To astrAlternative.Length - 1
            aKeys = astrAlternative(intAlt).Split(":"c)
            If aKeys.Length = 2 Then
                mKey = Text.RegularExpressions.Regex.Match(g_strKeys, ";" & Text.RegularExpressions.Regex.Escape(aKeys(0)) & ":([^;]*)")
                If Not mKey.Success Then Return False
                astrAlternative(intAlt) = mKey.Groups(1).Value & ":" & aKeys(1)
            End If
        Next
        strLocation = Join(astrAlternative, "/")
        Return True
    End Function

    ''' <summary>
    ''' An objectid item (the file of the scanned object) that is not an existing file is a command
    ''' line: it becomes the file that it runs.
    ''' </summary>
    Public Sub PostHandle(ByVal strItemPath As String, ByVal strKey As String, ByRef vaValue As Object, ByVal objSource As Object, ByVal strExe As String)
        If strItemPath.EndsWith(".objectid") AndAlso Not IsArray(vaValue) AndAlso Len(vaValue) > 0 AndAlso Not IO.File.Exists(CStr(vaValue)) Then
            vaValue = GetFileObject(CStr(vaValue), strExe)
        End If
    End Sub

End Module
