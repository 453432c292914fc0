Module Executable

    ''' <summary>
    ''' Posts the report as the file strFileName, with the partner and language codes, to
    ''' http(s)://server/upload, the server being the Environment setting. On success URLAdvice
    ''' is the advice URL that the server answers with.
    ''' </summary>
    Public Function UploadScan(ByVal msScan As IO.MemoryStream, ByVal bHttps As Boolean, ByVal strFileName As String, ByRef URLAdvice As String) As Boolean
        Dim strAnswer As String

        Try
            Using oClient As New Net.Http.HttpClient, oContent As New Net.Http.MultipartFormDataContent
                oContent.Add(New Net.Http.ByteArrayContent(msScan.ToArray()), "file", strFileName)
                oContent.Add(New Net.Http.StringContent(My.Settings.CodePartner), "partner")
                oContent.Add(New Net.Http.StringContent(My.Settings.CodeLanguage), "language")
                Using oResponse As Net.Http.HttpResponseMessage = oClient.PostAsync(If(bHttps, "https://", "http://") & My.Settings.Environment & "/upload", oContent).Result
                    strAnswer = oResponse.Content.ReadAsStringAsync().Result.Trim()
                    If oResponse.IsSuccessStatusCode And Len(strAnswer) > 0 Then
                        URLAdvice = strAnswer
                        Return True
                    End If
                    HandleError("Upload refused: " & CInt(oResponse.StatusCode) & " " & oResponse.ReasonPhrase, Nothing, "", "", False)
                End Using
            End Using
        Catch ex As Exception
            HandleError("Failed to upload scan to " & My.Settings.Environment, ex.GetBaseException(), "", "", False)
        End Try
        Return False
    End Function

End Module
