' Stand-in for the signage server's ClientAppApi, which is not part of this project. It answers the
' four calls that the programs make, on 127.0.0.1 and the port given first on its command line, from
' the JSON data file given second, read again on every request. Relative paths in the data file are
' taken from the data file's folder. View counts and delivered notifications are kept in a state
' file beside the data file (<data>.state.json).
Imports System.IO
Imports System.Net
Imports Newtonsoft.Json.Linq

Module ClientAppApi
    Private DataFile As String
    Private ReadOnly PathColumns As String() = {"Filename", "Picture", "LoginPicture", "SlideShowFolder"}

    Sub Main(ByVal args As String())
        DataFile = Path.GetFullPath(args(1))
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("ClientAppApi stand-in on http://127.0.0.1:" & args(0) & "/ with " & DataFile)
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Dim answer As JToken = Nothing
            Try
                answer = Reply(context.Request)
            Catch ex As Exception
                answer = New JObject From {{"Status", "error"}, {"Message", ex.Message}}
                context.Response.StatusCode = 500
            End Try
            If answer Is Nothing Then context.Response.StatusCode = 404
            Console.WriteLine(context.Request.Url.PathAndQuery & " -> " & context.Response.StatusCode)
            Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(If(answer, New JObject).ToString())
            context.Response.ContentType = "application/json; charset=utf-8"
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.Close()
        Loop
    End Sub

    Private Function Reply(ByVal request As HttpListenerRequest) As JToken
        Dim data As JObject = JObject.Parse(File.ReadAllText(DataFile))
        Dim stateFile As String = Path.ChangeExtension(DataFile, ".state.json")
        Dim state As JObject = If(File.Exists(stateFile), JObject.Parse(File.ReadAllText(stateFile)), New JObject)
        Dim user As JToken = data("Users").FirstOrDefault(Function(u) String.Equals(CStr(u("UserName")), request.QueryString("username"), StringComparison.OrdinalIgnoreCase))

        Select Case request.Url.AbsolutePath.ToLowerInvariant()
            Case "/api/clientappapi/getdate"
                Return New JObject From {{"Status", "success"}, {"Date", Date.UtcNow}}

            Case "/api/clientappapi/getchannelinfo"
                Dim channel As JToken = data("Channels").FirstOrDefault(Function(c) user IsNot Nothing AndAlso CInt(c("ID")) = CInt(user("ChannelID")))
                If channel Is Nothing Then Return New JObject From {{"ID", 0}, {"Name", ""}}
                For Each column As String In PathColumns
                    If CStr(channel(column)) <> "" Then channel(column) = Path.Combine(Path.GetDirectoryName(DataFile), CStr(channel(column)))
                Next
                channel("FilenameLastWriteUTC") = File.GetLastWriteTimeUtc(CStr(channel("Filename")))
                Return channel

            Case "/api/clientappapi/gettextnotification"
                Dim delivered As JArray = If(CType(state("Delivered"), JArray), New JArray)
                Dim fresh As New JArray
                If user IsNot Nothing AndAlso user("Notifications") IsNot Nothing Then
                    For Each notification As JToken In user("Notifications")
                        Dim key As String = CStr(user("UserName")) & "|" & CStr(notification("Title")) & "|" & CStr(notification("Text"))
                        If Not delivered.Values(Of String)().Contains(key) Then
                            fresh.Add(notification)
                            delivered.Add(key)
                        End If
                    Next
                End If
                state("Delivered") = delivered
                File.WriteAllText(stateFile, state.ToString())
                Return fresh

            Case "/api/clientappapi/incrementvideo"
                Dim views As JObject = If(CType(state("Views"), JObject), New JObject)
                Dim fileID As String = request.QueryString("FileID")
                views(fileID) = If(views.Value(Of Integer?)(fileID), 0) + 1
                state("Views") = views
                File.WriteAllText(stateFile, state.ToString())
                Return New JObject From {{"Status", "success"}, {"FileID", fileID}, {"Views", views(fileID)}}
        End Select
        Return Nothing
    End Function
End Module
