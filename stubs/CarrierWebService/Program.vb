' Plain stand-in for the carrier's SOAP web service, which can't be had here. It listens on
' http://127.0.0.1:<port>/ and answers each POSTed request by the local name of its request
' element, with answers computed from the request. Start it with: mono CarrierWebService.exe <port>
Imports System.Net
Imports System.Xml

Module Program

    Sub Main(ByVal args As String())
        Dim service As New Server(CInt(args(0)))

        service.Start()
        Console.WriteLine("Carrier web service stand-in listening on {0}", service.Url)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

End Module

''' <summary>
''' The HTTP side of the stand-in: one background thread takes the POSTed requests one at a time
''' and writes back what Requests.Answer makes of them.
''' </summary>
Public Class Server

    Private ReadOnly m_Listener As New HttpListener

    Public ReadOnly Url As String

    Public Sub New(ByVal port As Integer)
        Url = String.Format("http://127.0.0.1:{0}/", port)
        m_Listener.Prefixes.Add(Url)
    End Sub

    Public Sub Start()
        m_Listener.Start()
        Dim worker As New Threading.Thread(AddressOf Listen)
        worker.IsBackground = True
        worker.Start()
    End Sub

    Private Sub Listen()
        While m_Listener.IsListening
            Dim context As HttpListenerContext = m_Listener.GetContext()
            Dim status As Integer = 200
            Dim answer As String

            Try
                Dim request As New XmlDocument
                request.Load(context.Request.InputStream)
                answer = Requests.Answer(CType(request.GetElementsByTagName("Body", "*")(0).SelectSingleNode("*"), XmlElement)).OuterXml
            Catch ex As Exception
                status = 400
                answer = "The request could not be answered: " & ex.Message
            End Try

            Dim body As Byte() = Text.Encoding.UTF8.GetBytes(answer)
            context.Response.StatusCode = status
            context.Response.ContentType = "text/xml; charset=utf-8"
            context.Response.ContentLength64 = body.Length
            context.Response.OutputStream.Write(body, 0, body.Length)
            context.Response.Close()
        End While
    End Sub

End Class
