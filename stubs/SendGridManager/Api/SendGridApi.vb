' Stands in for the SendGrid web API (POST /v3/mail/send) that the SendGrid package posts to.
' Usage: SendGridApi.exe PORT FOLDER. It listens on http://127.0.0.1:PORT/ and keeps each mail
' it accepts as a JSON file in FOLDER, answering as the API does: 202 when accepted, 401 without
' a bearer key, 400 for a body without sender or recipients, 404 for any other path.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Web.Script.Serialization

Module SendGridApi
    Sub Main(args As String())
        Dim folder As String = args(1)
        Directory.CreateDirectory(folder)
        Dim listener As New HttpListener()
        listener.Prefixes.Add(String.Format("http://127.0.0.1:{0}/", args(0)))
        listener.Start()
        Console.WriteLine("SendGrid API on 127.0.0.1:{0}, mail kept in {1}", args(0), folder)
        Do
            Dim ctx = listener.GetContext()
            Try
                Answer(ctx, folder)
            Catch ex As Exception
                Console.Error.WriteLine(ex.Message)
            End Try
        Loop
    End Sub

    Private Sub Answer(ctx As HttpListenerContext, folder As String)
        Dim req = ctx.Request
        Dim body As String
        Using r As New StreamReader(req.InputStream, Encoding.UTF8)
            body = r.ReadToEnd()
        End Using
        If req.HttpMethod <> "POST" OrElse req.Url.AbsolutePath.TrimEnd("/"c) <> "/v3/mail/send" Then
            Reply(ctx, 404, "resource not found")
            Return
        End If
        Dim auth = req.Headers("Authorization")
        If auth Is Nothing OrElse Not auth.StartsWith("Bearer ") OrElse auth.Substring(7).Trim() = "" Then
            Reply(ctx, 401, "The provided authorization grant is invalid, expired, or revoked")
            Return
        End If
        Dim mail As Dictionary(Of String, Object)
        Try
            mail = New JavaScriptSerializer().Deserialize(Of Dictionary(Of String, Object))(body)
        Catch
            mail = Nothing
        End Try
        If mail Is Nothing OrElse Not mail.ContainsKey("from") OrElse Not mail.ContainsKey("personalizations") Then
            Reply(ctx, 400, "The from address and the personalizations are required.")
            Return
        End If
        File.WriteAllText(Path.Combine(folder, String.Format("{0:yyyyMMddHHmmssfff}-{1}.json", DateTime.Now, Guid.NewGuid())), body, Encoding.UTF8)
        Reply(ctx, 202, Nothing)
    End Sub

    Private Sub Reply(ctx As HttpListenerContext, status As Integer, errorText As String)
        ctx.Response.StatusCode = status
        If errorText IsNot Nothing Then
            Dim bytes = Encoding.UTF8.GetBytes(New JavaScriptSerializer().Serialize(New With {.errors = {New With {.message = errorText}}}))
            ctx.Response.ContentType = "application/json"
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
        End If
        ctx.Response.Close()
    End Sub
End Module
