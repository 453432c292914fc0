'// STAND-IN for the upload server, which is the maker's and can't be had. It listens on
'// http://127.0.0.1:<port>/ (the port from its command line):
'//   POST /upload         stores the uploaded report with its partner and language fields and
'//                        answers the advice URL http://<its host>/advice/<n>
'//   GET  /advice/<n>     answers what upload n stored
'//   anything else        404
'// Uploads are kept in memory for as long as it runs.

Public Module UploadServer

    Private ReadOnly m_lstStored As New List(Of String)         '//Upload n is item n-1

    Sub Main(ByVal a_strArgs() As String)
        Start(CInt(a_strArgs(0)))
        Console.WriteLine("Upload server stand-in listening on http://127.0.0.1:" & a_strArgs(0) & "/")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    Public Function Start(ByVal intPort As Integer) As Net.HttpListener
        Dim oListener As New Net.HttpListener
        Dim thServe As New Threading.Thread(Sub() Serve(oListener))

        oListener.Prefixes.Add("http://127.0.0.1:" & intPort & "/")
        oListener.Start()
        thServe.IsBackground = True
        thServe.Start()
        Return oListener
    End Function

    Private Sub Serve(ByVal oListener As Net.HttpListener)
        Dim oContext As Net.HttpListenerContext
        Dim oContent As Net.Http.StreamContent
        Dim strPath, strStored, strAnswer As String
        Dim intAdvice As Integer
        Dim abAnswer() As Byte

        Do While oListener.IsListening
            Try
                oContext = oListener.GetContext()
            Catch ex As Net.HttpListenerException                       '//Stopped
                Exit Do
            End Try
            strPath = oContext.Request.Url.AbsolutePath
            strAnswer = Nothing
            Try
                If oContext.Request.HttpMethod = "POST" And strPath = "/upload" Then
                    oContent = New Net.Http.StreamContent(oContext.Request.InputStream)
                    oContent.Headers.TryAddWithoutValidation("Content-Type", oContext.Request.ContentType)
                    strStored = ""
                    For Each oPart As Net.Http.HttpContent In oContent.ReadAsMultipartAsync().Result.Contents
                        strStored &= (oPart.Headers.ContentDisposition.Name & " " & oPart.Headers.ContentDisposition.FileName).Replace("""", "").Trim() & ": " & oPart.ReadAsStringAsync().Result & vbLf
                    Next
                    SyncLock m_lstStored
                        m_lstStored.Add(strStored)
                        strAnswer = "http://" & oContext.Request.Url.Authority & "/advice/" & m_lstStored.Count
                    End SyncLock
                ElseIf oContext.Request.HttpMethod = "GET" And strPath.StartsWith("/advice/") And Integer.TryParse(Mid(strPath, 9), intAdvice) Then
                    SyncLock m_lstStored
                        If intAdvice >= 1 And intAdvice <= m_lstStored.Count Then strAnswer = m_lstStored(intAdvice - 1)
                    End SyncLock
                End If
            Catch ex As Exception                                       '//A malformed upload
                Console.Error.WriteLine("Bad request: " & ex.GetBaseException().Message)
                oContext.Response.StatusCode = 400
            End Try
            If IsNothing(strAnswer) And oContext.Response.StatusCode = 200 Then oContext.Response.StatusCode = 404
            abAnswer = Text.Encoding.UTF8.GetBytes(If(strAnswer, ""))
            oContext.Response.ContentType = "text/plain; charset=utf-8"
            oContext.Response.OutputStream.Write(abAnswer, 0, abAnswer.Length)
            oContext.Response.Close()
        Loop
    End Sub

End Module
