' Reads scan definitions and turns them into output elements, taking each value from a source such
' as WMI or the registry. ScanInput runs Input.Read between Output.Open and Output.Close.
' GetAttributes handles one XML definition node per call. For each child item it tries the source
' locations in turn until one gives a value, then normalises, hashes and writes that value inside
' a section named after the node. The other functions turn command lines into file paths:
' GetFileObject picks the executable, or the DLL behind rundll or regsvr32, and ParseCommandLine,
' ValidObjectPath and SearchPaths check each candidate against the disk and PATH. Option Compare
' Text makes the string comparisons and Select Case matches below case-insensitive.
Option Compare Text
Module Scan

    ''' <summary>
    ''' Output is closed once Input.Read returns. The result is True only when g_eScanStatus is
    ''' still running afterwards, so a stop recorded during reading gives False.
    ''' </summary>
    Public Function ScanInput() As Boolean     '//Main scan procedure for inputted definitions
        Call Output.Open()
        Call Input.Read()
        Call Output.Close()
        Return (g_eScanStatus = eScanStatus.running)
    End Function

    ''' <summary>
    ''' strXML holds one element whose children are the items. strSource names the XML attribute
    ''' that holds each item's source locations and also picks the lookup (wmi or reg). objSource is
    ''' passed through to that lookup, and a_strParam supplies the values for parameter#N keys.
    ''' </summary>
    Public Sub GetAttributes(ByVal strXML As String, ByVal strNodePath As String, ByVal strSource As String, ByVal objSource As Object _
                             , ByVal ParamArray a_strParam() As String) '//Gets attribute values

        Dim strNodeName As String
        Dim strAttribute As String
        Dim strCompareKey As String
        Dim strValue As String
        Dim aKeys() As String           '//Keys separated by ':' (key:value)
        Dim intWidth, intType As Integer
        Dim vaValue As Object
        Dim bInverse As Boolean
        ' Hash accumulators are indexed 1 to 3, and index 0 is unused. They persist across items,
        ' so items with a positive hash width can feed a later item with a negative width.
        Dim astrHashCheck(3) As String, strOldValue As String
        Dim oXmlReader As Xml.XmlReader
        Dim bNodeOpen As Boolean
        ' Kept across items: an info item fills these, and later items with * keys read file and
        ' version data from them.
        Dim oFileInfo As IO.FileInfo = Nothing
        Dim oVersionInfo As FileVersionInfo = Nothing

        strAttribute = ""
        bNodeOpen = False
        ' Any runtime error jumps to L0, which reports it and resumes at L2, so the section and
        ' the reader are still closed.
        On Error GoTo L0
        oXmlReader = Xml.XmlReader.Create(New IO.StringReader(strXML))           '//Read XML into XmlReader
        ' The first Read lands on the root element, and its name becomes the output section name.
        If Not oXmlReader.Read Then
            HandleError(("XML read error in GetAttributes: " & strXML), Nothing, "", "", False)
        End If
        strNodeName = oXmlReader.Name

        Call Output.OpenSection(strNodeName)
        bNodeOpen = True
        strOldValue = ""
        ' Each further Read moves to the next child item. The loop ends at the root's end tag or
        ' as soon as the scan status stops being running.
        Do While oXmlReader.Read And (g_eScanStatus = eScanStatus.running)
            If oXmlReader.NodeType = Xml.XmlNodeType.EndElement Then Exit Do
            strAttribute = oXmlReader.Name               '//Get XML item name
            ' The first four characters of the node path are dropped in the progress text.
            If g_bDebug Then Call Main.UpdateProgressText("", (Mid(strNodePath, 5) & "." & strAttribute), True)
            strCompareKey = CStr(Nz(oXmlReader.GetAttribute("type"), ""))        '//Get item output type
            ' CInt of a missing hash attribute gives 0, so such items neither feed nor use the
            ' hash accumulators.
            intWidth = CInt(oXmlReader.GetAttribute("hash"))                     '//Get hash
            If IsNothing(strSource) Then
                strValue = ""                                                   '//Get item source location 
            Else
                strValue = CStr(Nz(oXmlReader.GetAttribute(strSource), ""))      '//Get item source location
            End If

            ' When PreHandle returns False the item is skipped and nothing is written for it.
            If Not PreHandle(strSource, (strNodePath & "." & strAttribute), strValue, strCompareKey) Then
                Continue Do
            End If

            vaValue = Nothing
            ' Alternatives separated by / are tried from left to right. For "A/B", B is read only
            ' when A ends up as Nothing after all the conversions below.
            For Each strKey As String In strValue.Split("/"c)            '//Process source locations until a valid value is found
                ' Each alternative is key or key:value. More than two parts is reported, but
                ' processing goes on with the first two.
                aKeys = strKey.Split(":"c)              '//Get key value(s)
                If aKeys.Length > 2 Then
                    HandleError("Invalid key parts: " & strKey, Nothing, "", "", False)
                End If
                strKey = aKeys(0)                                       '//Registry key value or WMI class property name
                bInverse = strKey.StartsWith("!")
                If bInverse Then strKey = Mid(strKey, 2)
                If strKey = "" Or strKey.StartsWith("*") Then
                    vaValue = Nothing                                       '//No key or computed value: no value yet
                ElseIf strKey.StartsWith("parameter#") Then                 '//Parameter as value: use parameter (should always be valid)
                    ' parameter#N is 1-based: Mid from position 11 takes the text after the
                    ' ten-character prefix, so parameter#1 reads a_strParam(0).
                    vaValue = a_strParam(CInt(Mid(strKey, 11)) - 1)
                ElseIf strSource = "wmi" Then                               '//WMI source
                    vaValue = srcWMI.GetObject(objSource, strKey)
                ElseIf strSource = "reg" Then                               '//Registry source
                    vaValue = srcRegistry.GetObject(objSource, aKeys, (strNodePath & "." & strAttribute), strCompareKey)
                Else
                    HandleError(("Unknown key (" & strKey & ") or source (" & strSource & ")"), Nothing, "", "", False)
                End If
                ' From here strKey holds the second part when one was given, so the hidden names,
                ' # masks and * properties below are matched against it.
                If aKeys.Length > 1 Then strKey = aKeys(1)                                      '//Registry value name or WMI class property value

                Call PostHandle((strNodePath & "." & strAttribute), strKey, vaValue, objSource, "")

                ' Array results skip these conversions and are written one element at a time
                ' further down.
                If Not IsNothing(vaValue) And Not IsArray(vaValue) Then
                    Select Case strCompareKey
                        Case "hidden"
                            Select Case strKey
                                ' This only adds a marker element; the display name itself is
                                ' still written.
                                Case "QuietDisplayName"                         '//Display string corresponding with a SystemComponent=1 setting
                                    If Len(vaValue) > 0 Then
                                        Call Output.AddElement("hidden", strAttribute, 0)  '//Mark hidden output
                                    End If
                                Case "SystemComponent"
                                    ' A value ending in 1 is replaced by the key name so that it
                                    ' is non-empty. Anything else becomes Nothing, which makes the
                                    ' next alternative be tried.
                                    If vaValue.EndsWith("1") Then
                                        vaValue = strKey                            '//True
                                    Else
                                        vaValue = Nothing                           '//False
                                    End If
                            End Select
                        Case "info"
                            If Len(vaValue) > 0 Then
                                vaValue = ExpandPaths(CStr(vaValue))
                                ' A path that cannot be read or does not exist leaves oVersionInfo
                                ' empty, so no data of an earlier file is reported. The L0 handler
                                ' is restored right after.
                                oFileInfo = Nothing : oVersionInfo = Nothing
                                On Error Resume Next
                                oFileInfo = My.Computer.FileSystem.GetFileInfo(CStr(vaValue))         '//Get FileInfo
                                If Not IsNothing(oFileInfo) Then
                                    If oFileInfo.Exists Then
                                        oVersionInfo = FileVersionInfo.GetVersionInfo(CStr(vaValue))          '//Get VersionInfo
                                    End If
                                End If
                                On Error GoTo L0
                                ' For process object ids, the expanded path is turned back into
                                ' %VAR% form by GenericPath.
                                If (strNodePath & "." & strAttribute) = "scan.processes.process.objectid" Then
                                    vaValue = GenericPath(CStr(vaValue))
                                End If
                            End If
                    End Select
                    If IsNothing(vaValue) Then
                    ElseIf strKey.StartsWith("#") Then                                             '//Hexadecimal value
                        ' A # key is a hexadecimal bit mask. For example, #4 becomes &h4 = 4, so a
                        ' value of 6 gives 6 And 4 = 4 and "1", while a value of 2 gives "0".
                        intType = CInt(Replace(strKey, "#", "&h"))
                        vaValue = IIf((CInt(vaValue) And intType) > 0, "1", "0")
                    ElseIf vaValue.ToString = "True" Then                                        '//Convert boolean value to string
                        vaValue = "1"
                    ElseIf vaValue.ToString = "False" Then
                        vaValue = "0"
                    End If
                    ' Inversion maps "0" to "1" and every other value, including "1", to "0".
                    If bInverse Then vaValue = IIf(vaValue = "0", "1", "0")         '//Invert key value
                End If
                ' These read the FileInfo or VersionInfo left by the most recent info item.
                ' *FileName, and *FileSize when no FileInfo exists, leave vaValue unchanged if
                ' there is no file.
                If strKey.StartsWith("*") Then                                      '//Get custom property values from FileInfo (file) or VersionInfo (product)
                    Select Case strKey
                        Case "*FileName"
                            If Not IsNothing(oFileInfo) Then
                                If oFileInfo.Exists Then
                                    vaValue = oFileInfo.Name.ToLower
                                End If
                            End If
                        Case "*FileDescription"
                            If Not IsNothing(oVersionInfo) Then
                                vaValue = oVersionInfo.FileDescription
                            Else
                                vaValue = Nothing
                            End If
                        Case "*FileVersion"
                            If Not IsNothing(oVersionInfo) Then
                                vaValue = oVersionInfo.FileVersion
                            Else
                                vaValue = Nothing
                            End If
                        Case "*CompanyName"
                            If Not IsNothing(oVersionInfo) Then
                                vaValue = oVersionInfo.CompanyName
                            Else
                                vaValue = Nothing
                            End If
                        Case "*ProductName"
                            If Not IsNothing(oVersionInfo) Then
                                vaValue = oVersionInfo.ProductName
                            Else
                                vaValue = Nothing
                            End If
                        Case "*ProductVersion"
                            If Not IsNothing(oVersionInfo) Then
                                vaValue = oVersionInfo.ProductVersion
                            Else
                                vaValue = Nothing
                            End If
                        Case "*FileSize"
                            If Not IsNothing(oFileInfo) Then
                                If oFileInfo.Exists Then
                                    vaValue = oFileInfo.Length.ToString
                                Else
                                    vaValue = Nothing
                                End If
                            End If
                    End Select
                End If

                ' For every attribute except productinfo and updateinfo the duplicate memory is
                ' cleared, so the check below compares only within this item. For those two it
                ' also compares against the last value of the previous item.
                If strAttribute <> "productinfo" And strAttribute <> "updateinfo" Then strOldValue = Nothing     '//Avoid consecutive double output of same value (Table only)

                If Not IsNothing(vaValue) Then Exit For     '//Exit when value found
            Next

            ' A single value is wrapped in a one-element array so the loop below treats scalars
            ' and arrays alike.
            If Not IsArray(vaValue) Then vaValue = New String() {CStr(vaValue)}

            For Each strValue In vaValue               '//Loop through possibly multiple values
                If IsNothing(strValue) Then
                    strValue = ""
                ElseIf Array.IndexOf(ga_strIgnore, strValue.ToLower) >= 0 Then
                    strValue = ""
                Else
                    ' A value starting with @ is a resource reference and is resolved by
                    ' GetIndirectString before trimming.
                    If strValue.StartsWith("@") Then strValue = GetIndirectString(strValue)                 '//Lookup indirect resource string
                    strValue = strValue.Trim()
                    Select Case strCompareKey
                        Case "url"
                            ' A url containing :\ looks like a local path and is dropped.
                            If strValue.Contains(":\") Then strValue = Nothing                              '//No local path allowed as URL
                        Case "date"                                                                         '//Date formatting
                            ' When ConvertToDate returns False an error element is added, and the
                            ' value still goes through the checks below.
                            If Not ConvertToDate(strValue, False, True) Then
                                Call Output.AddElement("error", "invalid date", 0)
                            End If
                        Case "datetime"
                            If Not ConvertToDate(strValue, True, True) Then
                                Call Output.AddElement("error", "invalid date/time", 0)
                            End If
                        Case "key"                                      '//Registry key to be used by child items or items at lower XML nodes path
                            ' A key item is recorded in g_strKeys as ";name:value" for use by
                            ' later items, and writes no output of its own.
                            g_strKeys = (g_strKeys & ";" & strAttribute & ":" & strValue)
                            strValue = Nothing                          '//No output for keys
                    End Select
                End If
                ' Example: an item with hash="2" appends its value to slots 1 and 2, separated by
                ' ";". A later item with hash="-2" writes HashString of slot 2 in place of its own
                ' value and then clears the slot, so the next group starts fresh.
                If intWidth > 0 Then                                    '//Hash check values
                    For intType = 1 To intWidth
                        If IsNothing(astrHashCheck(intType)) Then
                            astrHashCheck(intType) = strValue
                        Else
                            astrHashCheck(intType) &= (";" & strValue)
                        End If
                    Next
                ElseIf intWidth < 0 Then
                    strValue = HashString(astrHashCheck(-intWidth))             '//Use hash check value as output
                    astrHashCheck(-intWidth) = Nothing
                End If
                ' An identical consecutive value ends this item's value loop entirely, not just
                ' that one value.
                If Not IsNothing(strOldValue) And strValue = strOldValue Then Exit For      '//Avoid consecutive double output of same value (Table only)
                strOldValue = strValue
                ' Empty values are not written, and the hash width goes along to AddElement.
                If Len(strValue) > 0 Then Call Output.AddElement(strAttribute, strValue, intWidth)
            Next
            ' Lets the application process pending window messages between items.
            System.Windows.Forms.Application.DoEvents()
        Loop
        GoTo L2
L0:
        ' The message tells whether the section had been opened when the error occurred.
        Call HandleError("GetAttributes error (section " & IIf(bNodeOpen, "", "not ") & " opened, " & strAttribute & "): " & Err.Description, Nothing, "", "", False)
        Resume L2
L2:
        ' The section is closed only if it was opened, so OpenSection and CloseSection calls stay
        ' paired.
        If bNodeOpen Then Call Output.CloseSection(strNodeName)
        Call oXmlReader.Close()
    End Sub

    ''' <summary>
    ''' The source of the path is chosen in order: a known executable when bExePath is set, then a
    ''' parse of strCommand, then a bare strExe name looked up on PATH. With none of these the
    ''' result is Nothing.
    ''' </summary>
    Public Function GetFileObject(ByVal strCommand As String, Optional ByVal strExe As String = Nothing, Optional ByVal bExePath As Boolean = False) As String
        Dim strFilePath As String
        Dim oMatch As System.Text.RegularExpressions.Match

        If Len(strExe) > 0 And bExePath Then
            strFilePath = strExe                            '//Executeable already known
        ElseIf Len(strCommand) > 0 Then
            strFilePath = ParseCommandLine(strCommand, "exe")      '//Try to find executeable
        ElseIf Len(strExe) > 0 Then                     '//For Shell32 class: inspect path object
            strFilePath = strExe
            ' An extension of one to three characters counts as present. For example, notepad
            ' becomes notepad.exe, but tool.com is kept as it is.
            If Not System.Text.RegularExpressions.Regex.IsMatch(strExe, "\..{1,3}$") Then      '//Add exe extension if needed
                strFilePath &= ".exe"
            End If
            If Not SearchPaths(strFilePath) Then strFilePath = strExe                         '//Use original value if no file found in paths
        Else
            Return Nothing
        End If

        If IsNothing(strFilePath) Then
            Return Nothing
        ElseIf strFilePath.EndsWith(".lnk", StringComparison.OrdinalIgnoreCase) Then        '//Justify shortcut and return target path
            Try
                With CreateObject("WScript.Shell")
                    strFilePath = CStr(.CreateShortcut(strFilePath).TargetPath)
                End With
            Finally
            End Try
        ElseIf Not IsNothing(strCommand) And System.Text.RegularExpressions.Regex.IsMatch(strFilePath _
                , "^" & System.Text.RegularExpressions.Regex.Escape(EnvVar("SystemRoot", False)) & "(\\system|\\system32|\\syswow64)?\\(rundll|rundll32|regsvr32)\.exe$", System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then
            ' The tool lies in SystemRoot or its system, system32 or syswow64 folder, so the real
            ' target is its DLL argument. Group 4 is the text after the tool name and any / or -
            ' switches. For example, "rundll32.exe shell32.dll,Control_RunDLL" gives
            ' "shell32.dll,Control_RunDLL", which is then parsed for a dll.
            oMatch = System.Text.RegularExpressions.Regex.Match(strCommand, "(rundll|rundll32|regsvr32)(\.exe)?[ ,""]*([/-]+[^ ,""]*)*[ ,""]+(.*)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            If oMatch.Success Then
                strFilePath = ParseCommandLine(oMatch.Groups.Item(4).Value, "dll")          '//Justify path if calling a DLL file
            End If
        End If

        ' This may be the -prefixed best guess from ParseCommandLine when no file was confirmed.
        Return strFilePath

    End Function

    ''' <summary>
    ''' Returns the full path of the existing file the command line starts with. It tries a quoted
    ''' path first, then the first .extension occurrence, then each space, comma or quote as a
    ''' possible end. If none is found, the result is a best guess prefixed with -.
    ''' </summary>
    Private Function ParseCommandLine(ByVal strCommand As String, Optional ByVal strExtension As String = "exe") As String
        Dim strPath As String = ""
        Dim intLen, intOn, intOff, intQuote As Integer
        Dim bValid As Boolean
        Dim oMatch As System.Text.RegularExpressions.Match

        If strCommand.Contains("\SystemRoot\") Then
            ' The old-style \SystemRoot\ is turned into %SystemRoot%\ so that the expansion below
            ' replaces it.
            strCommand = strCommand.Replace("\SystemRoot\", "%SystemRoot%\")          '//Substitute SystemRoot in old style command path for expansion
        End If
        strCommand = Environment.ExpandEnvironmentVariables(strCommand)

        '# Prepare command line

        intLen = Len(strCommand)
        ' Strips a leading ~, #, \??\ or \\?\ prefix but keeps an opening quote, so "\??\C:\x.exe"
        ' (with its quotes) becomes "C:\x.exe" (still quoted).
        oMatch = System.Text.RegularExpressions.Regex.Match(strCommand, "^("")?(~|#|\\\?\?\\|\\\\\?\\)?(.*)$")
        strCommand = oMatch.Groups.Item(1).Value & oMatch.Groups.Item(3).Value           '//Remove shell prefix

        '# Find end of executeable path

        bValid = False
        intOn = 1
        intOff = intLen + 1                                         '//Default intOff value off at end of line
        If Mid(strCommand, intOn, 1) = """" Then                    '//Double quote at start means path has been quoted
            intOn += 1
            ' Example: for "C:\A B\x.exe" -y (opening with a quote), intOn is 2 and the closing
            ' quote is at 14. The candidate is therefore characters 2 to 13, C:\A B\x.exe.
            intQuote = InStr((intOn + 1), strCommand, """", CompareMethod.Text)
            If intQuote > 0 Then                                    '//Find following double quote
                intOff = intQuote
            Else
                Call Output.AddElement("error", "clossing double quote missing in command", 0)
            End If
            bValid = ValidObjectPath(strCommand, intOn, intOff, strExtension, strPath)
        End If
        If Not bValid Then
            oMatch = System.Text.RegularExpressions.Regex.Match(Mid(strCommand, intOn), "\." & strExtension & "[ ,""]?", System.Text.RegularExpressions.RegexOptions.IgnoreCase)        '//Find extension
            If oMatch.Success Then
                ' Example: for C:\App\run.exe -x, Index is 10, so intOff = 1+10+3+1 = 15. The
                ' candidate is characters 1 to 14, C:\App\run.exe.
                intOff = (intOn + oMatch.Index + Len(strExtension) + 1)                  '//Extension assumed before first space or double quote
                bValid = ValidObjectPath(strCommand, intOn, intOff, strExtension, strPath)
            End If
        End If

        If Not bValid Then
            '# Loop through shortest possible path

            intOff = intOn
            ' Separators are tried from the nearest one outward. For C:\Program Files\App\app -x,
            ' the first space is passed over because C:\Program Files\ is an existing directory.
            ' The second space then ends the candidate C:\Program Files\App\app, which gets .exe
            ' appended.
            Do While Not bValid And intOff < intLen
                bValid = True
                oMatch = System.Text.RegularExpressions.Regex.Match(Mid(strCommand, (intOff + 1)), "[ ,""]")      '//Assume end of object path if space or quote character found
                If oMatch.Success Then
                    intOff += (oMatch.Index + 1)
                    If Mid(strCommand, intOff, 1) <> """" Then
                        oMatch = System.Text.RegularExpressions.Regex.Match(Mid(strCommand, (intOff + 1)), "[^:/<>*?|""]*?\\")              '//Slash character found
                        If oMatch.Success And oMatch.Index = 0 Then
                            ' The separator stays inside the path while the text up to the next
                            ' backslash names an existing directory.
                            bValid = (Not My.Computer.FileSystem.DirectoryExists(Mid(strCommand, intOn, intOff + oMatch.Length)))         '//Valid path if file object doesnot exist
                        End If
                    End If
                Else
                    intOff = intLen + 1                                             '//Not found: use default intOff value
                End If
                If bValid Then bValid = ValidObjectPath(strCommand, intOn, intOff, strExtension, strPath)
            Loop
        End If

        If Not bValid Then
            ' Fallback: take the text from intOn to the first separator after the last dot in the
            ' command. When there is no usable dot, strPath keeps the last candidate left by
            ' ValidObjectPath. The - prefix marks the result as unconfirmed.
            If Mid(strCommand, intOff, 1) <> """" Then                              '//Full path not found: use short file name
                intQuote = InStrRev(strCommand, ".", , CompareMethod.Text)
                If intQuote > intOn Then
                    oMatch = System.Text.RegularExpressions.Regex.Match(Mid(strCommand, intQuote), "[ ,""]")
                    If oMatch.Success Then
                        intOff = (intQuote + oMatch.Index)
                        strPath = Mid(strCommand, intOn, intOff - intOn)
                    End If
                End If
            End If
            strPath = ("-" & strPath)
        End If

        Return strPath
    End Function

    ''' <summary>
    ''' Takes characters intStart to intEnd-1 as the candidate. It returns True, with strObject set
    ''' to the full path, when that file exists as given or, for a bare name, on PATH. On False,
    ''' strObject holds the raw candidate, or Nothing when the candidate contains / &lt; &gt; * ? |
    ''' or a quote.
    ''' </summary>
    Private Function ValidObjectPath(ByVal strCommandLine As String, ByVal intStart As Integer, ByVal intEnd As Integer _
                                        , ByVal strExtension As String, ByRef strObject As String) As Boolean
        Dim strFilePath As String

        strObject = Mid(strCommandLine, intStart, intEnd - intStart)            '//Extract possible path object
        If Not System.Text.RegularExpressions.Regex.IsMatch(strObject, "[/<>*?|""]") Then
            ' An extension counts only when the last dot comes after the last backslash, so
            ' C:\v1.2\app gets .exe appended.
            If InStrRev(strObject, ".", , CompareMethod.Text) > InStrRev(strObject, "\", , CompareMethod.Text) Then
                strFilePath = strObject                                         '//Use full object path including extension
            Else
                strFilePath = strObject & "." & strExtension                    '//Assume extension
            End If
            Try
                If My.Computer.FileSystem.GetFileInfo(strFilePath).Exists Then
                    strObject = My.Computer.FileSystem.GetFileInfo(strFilePath).FullName                        'File found
                    Return True
                ElseIf Not strFilePath.Contains("\") Then                               '//Check in executeable path if file name only found
                    If SearchPaths(strFilePath) Then
                        strObject = strFilePath
                        Return True
                    End If
                End If
            Catch ex As Exception
                HandleError("Failed trying to find file path", ex, "", "", False)
            End Try
        Else
            strObject = Nothing
        End If
        Return False                                                            '//No file found
    End Function

    ''' <summary>
    ''' On success strObject is replaced by the full path found; otherwise it is left unchanged.
    ''' Folders are tried in PATH order, so the first match wins.
    ''' </summary>
    Private Function SearchPaths(ByRef strObject As String) As Boolean
        Dim strPath As String

        For Each strSubPath As String In Environ("Path").Split(";"c)                   '//Check all paths in PATH environment variable
            ' Backslashes are trimmed from the folder before one is added, so C:\Tools\ and
            ' C:\Tools give the same path.
            strPath = strSubPath.Trim("\"c) & "\" & strObject
            If My.Computer.FileSystem.GetFileInfo(strPath).Exists Then
                strObject = My.Computer.FileSystem.GetFileInfo(strPath).FullName        '//Return full path only as full path/filename given in command line
                Return True                                                             '//File found
            End If
        Next
        Return False                                                            '//No file found

    End Function

    ''' <summary>
    ''' Expands %VAR% references and then replaces 8.3 short-name parts with FileInfo.FullName. On
    ''' an exception the error is reported and the string expanded so far is returned.
    ''' </summary>
    Public Function ExpandPaths(ByVal strCommand As String) As String
        Dim oMatch As Text.RegularExpressions.Match
        Dim oFileInfo As IO.FileInfo

        If IsNothing(strCommand) Then Return Nothing
        strCommand = Environment.ExpandEnvironmentVariables(strCommand)
        Try
            '# Substitute short filenames returned by Visual Basic by FileInfo.Name (Win32_ShortcutFile class only?)
            oMatch = Text.RegularExpressions.Regex.Match(strCommand, "([A-Z]:[^ ]*~[0-9](\.[^\\ ,""]+)?)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' Each match runs from a drive letter to the last ~digit before a space, plus an
            ' extension if one follows directly. For example, C:\PROGRA~1\APP\run.exe matches
            ' C:\PROGRA~1.
            Do While oMatch.Success
                oFileInfo = My.Computer.FileSystem.GetFileInfo(oMatch.Value)
                strCommand = Replace(strCommand, oMatch.Value, oFileInfo.FullName)          '//Replace file name by long name version
                oMatch = oMatch.NextMatch
            Loop
        Catch ex As Exception
            HandleError("Failed to expand file path", ex, "", "", False)
        End Try
        Return strCommand
    End Function

    ''' <summary>
    ''' Replaces each value of every g_nvcEnv variable, followed by a backslash, with %name%\,
    ''' ignoring case. Keys are handled in collection order, so once a shorter value such as
    ''' C:\Windows has been replaced, a later longer value such as C:\Windows\System32 can no longer
    ''' match.
    ''' </summary>
    Public Function GenericPath(ByVal strCommandLine As String) As String            '//Substitute environment variables and localized strings
        Dim astrEnvironValue() As String

        If Len(strCommandLine) > 0 Then
            For Each strKey As String In g_nvcEnv.AllKeys
                ' One variable can hold several comma-separated paths, and each one is trimmed and
                ' replaced separately.
                astrEnvironValue = EnvVar(strKey, True).Split(","c)             '//Get environment variable(s)
                For Each strValue As String In astrEnvironValue
                    strCommandLine = System.Text.RegularExpressions.Regex.Replace(strCommandLine, System.Text.RegularExpressions.Regex.Escape(strValue.Trim & "\"), "%" & strKey & "%\", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                Next
            Next
        End If
        Return strCommandLine

    End Function

End Module
