' Builds one indented UTF-8 XML document in a shared in-memory stream, then writes it to a file,
' uploads it, or passes its text to the main window. Callers call Open first, nest
' OpenSection/CloseSection pairs with AddAttribute and AddElement between them, and call Close
' before Save, Upload or ShowXML so that end tags and buffered bytes reach the stream. Most
' failures are passed to General.HandleError instead of being thrown.
Imports System.IO

Public Class Output

    Private Shared xtwScan As System.Xml.XmlTextWriter
    Private Shared msScan As New MemoryStream

    Public Const NAME_SCANFILE As String = "scanfile.xml"         ' XML file name uploaded with scan data

    Public Shared Sub Open()

        Try
            ' Emptying the stream makes a second Open start a fresh document instead of appending
            ' to the previous one.
            msScan.SetLength(0)
            xtwScan = New System.Xml.XmlTextWriter(msScan, System.Text.Encoding.UTF8)
            xtwScan.Formatting = System.Xml.Formatting.Indented
            xtwScan.IndentChar = vbTab
            xtwScan.Indentation = 1
            xtwScan.WriteStartDocument()

        Catch ex As Exception
            General.HandleError("Failed to open XML stream", ex, "", "", False)
        End Try

    End Sub

    Public Shared Sub Close()

        Try
            xtwScan.WriteEndDocument()
            xtwScan.Flush()

        Catch ex As Exception
            General.HandleError("Failed to close XML stream", ex, "", "", False)
        End Try

    End Sub

    Public Shared Sub OpenSection(strElement As String)

        Try
            xtwScan.WriteStartElement(strElement)
        Catch ex As Exception
            General.HandleError("Failed to write XML start element: " & strElement, ex, "", "", False)
        End Try

    End Sub

    Public Shared Sub CloseSection(strElement As String)

        Try
            ' WriteEndElement closes whatever element is innermost, and strElement only feeds the
            ' error message, so callers must keep their pairs balanced.
            xtwScan.WriteEndElement()
        Catch ex As Exception
            General.HandleError("Failed to write XML end element: " & strElement, ex, "", "", False)
        End Try

    End Sub

    Public Shared Sub AddAttribute(strElement As String, strValue As String)

        Try
            xtwScan.WriteAttributeString(strElement, strValue)
        Catch ex As Exception
            General.HandleError("Failed to add XML attribute: " & strElement & "=" & strValue, ex, "", "", False)
        End Try

    End Sub

    Public Shared Sub AddElement(strElement As String, strValue As String, Optional intAlt As Integer = 0)

        ' Static, so the stopwatch keeps running between calls and measures the gap from one
        ' checked call to the next.
        Static swScan As New Stopwatch

        ' An intAlt of -1 marks internal calls for error and timing elements, which skip this
        ' check and the timing, so they cannot recurse. The pattern matches unpaired surrogate
        ' halves and control or noncharacter code points. An error element is written before the
        ' value, and each match is replaced with "?".
        If intAlt >= 0 AndAlso System.Text.RegularExpressions.Regex.IsMatch(strValue, "(?<![\uD800-\uDBFF])[\uDC00-\uDFFF]|[\uD800-\uDBFF](?![\uDC00-\uDFFF])|[\x00-\x08\x0B\x0C\x0E-\x1F\x7F-\x9F\uFEFF\uFFFE\uFFFF]") Then
            AddElement("error", "control characters in " & strElement, -1)
            strValue = System.Text.RegularExpressions.Regex.Replace(strValue, "(?<![\uD800-\uDBFF])[\uDC00-\uDFFF]|[\uD800-\uDBFF](?![\uDC00-\uDFFF])|[\x00-\x08\x0B\x0C\x0E-\x1F\x7F-\x9F\uFEFF\uFFFE\uFFFF]", "?")
        End If


        ' A positive intAlt adds the number as an attribute, so AddElement("x", "v", 2) produces
        ' <x alt="2">v</x>.
        If intAlt > 0 Then
            OpenSection(strElement)
            AddAttribute("alt", CStr(intAlt))

            Try
                xtwScan.WriteValue(strValue)
            Catch ex As Exception
                General.HandleError("Failed to write XML value: " & strElement & "=" & strValue, ex, "", "", False)
                If intAlt >= 0 Then
                    AddElement("error", "invalid chararacters in " & strElement, -1)
                End If
            End Try

            CloseSection(strElement)

        Else

            Try
                xtwScan.WriteElementString(strElement, strValue)
            Catch ex As Exception
                General.HandleError("Failed to write XML element: " & strElement & "=" & strValue, ex, "", "", False)
                If intAlt >= 0 Then
                    xtwScan.WriteElementString("error", "invalid chararacters in " & strElement)
                End If
            End Try
        End If

        ' With timing on, every checked call after the first writes the milliseconds since the
        ' previous one. "0,000" turns 45 into "0,045". The stopwatch is then restarted.
        If General.g_bTimer And intAlt >= 0 Then
            If swScan.IsRunning Then
                AddElement("timing", Format(swScan.ElapsedMilliseconds, "0,000"), -1)
                swScan.Reset()
            End If
            swScan.Start()
        End If

    End Sub

    Public Shared Function Save(strFilename As String) As Boolean

        Try
            Using fsScan As New FileStream(strFilename, FileMode.Create)
                ' WriteTo copies the whole buffer whatever its Position is, and FileMode.Create
                ' overwrites any existing file.
                msScan.WriteTo(fsScan)
            End Using
            Return True

        Catch ex As Exception
            General.HandleError("Failed to save XML file", ex, "", "", False)
            Return False
        End Try

    End Function

    Public Shared Function Upload(ByRef URLAdvice As String, Optional bHttps As Boolean = True) As Boolean

        Try
            ' The stream is passed as it is, under the name NAME_SCANFILE. URLAdvice is ByRef, so
            ' the callee can set it.
            Return Executable.UploadScan(msScan, bHttps, NAME_SCANFILE, URLAdvice)

        Catch ex As Exception
            General.HandleError("Failed to upload XML file", ex, "", "", False)
            Return False
        End Try

    End Function

    Public Shared Function ShowXML() As Boolean

        Try
            ' Writing leaves Position at the end, so it is rewound here for ReadToEnd to return
            ' the whole document.
            msScan.Position = 0
            Dim srScan As New StreamReader(msScan)
            Main.SetXMLdata(srScan.ReadToEnd())
            Return True

        Catch
            Return False
        End Try

    End Function

End Class
