' Stand-in for the tiled-imagery service and the image export service: a small HTTP server on
' 127.0.0.1 that draws what is asked (a TcpListener: Mono's HttpListener refuses the absolute
' URLs of proxy requests). .../tile/{z}/{y}/{x} answers a 256x256 PNG with its z/y/x written on
' it; .../export?bbox=...&size=w,h answers a JPEG of that size showing the bbox; anything else
' 404. Requests sent to it as an HTTP proxy (absolute URLs) are answered the same way.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions

Namespace ImageServer
    Public Class Server
        Public Shared Sub Main(args As String())
            Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
            listener.Start()
            Console.WriteLine("Image server on http://127.0.0.1:" & args(0) & "/")
            Do
                Using client = listener.AcceptTcpClient(), stream = client.GetStream()
                    Try
                        Answer(stream)
                    Catch ex As Exception
                        Console.WriteLine(ex.Message)
                    End Try
                End Using
            Loop
        End Sub

        ''' <summary>Reads the request head and answers with an image or 404.</summary>
        Private Shared Sub Answer(stream As IO.Stream)
            Dim reader As New IO.StreamReader(stream)
            Dim url = reader.ReadLine().Split(" "c)(1)
            While reader.ReadLine() <> ""
            End While
            Console.WriteLine("GET " & url)
            Dim tile = Regex.Match(url, "/tile/(\d+)/(\d+)/(\d+)")
            Dim export = Regex.Match(url, "/export\?(.*)$")
            Dim body As New IO.MemoryStream, type = "image/png", status = "200 OK"
            If tile.Success Then
                Picture(256, 256, tile.Groups(1).Value & "/" & tile.Groups(2).Value & "/" & tile.Groups(3).Value).Save(body, ImageFormat.Png)
            ElseIf export.Success Then
                Dim q = Web.HttpUtility.ParseQueryString(export.Groups(1).Value)
                Dim size = q("size").Split(","c).Select(AddressOf Integer.Parse).ToArray()
                Picture(size(0), size(1), q("bbox")).Save(body, ImageFormat.Jpeg)
                type = "image/jpeg"
            Else
                status = "404 Not Found"
                type = "text/plain"
            End If
            Dim head = System.Text.Encoding.ASCII.GetBytes("HTTP/1.0 " & status & vbCrLf & "Content-Type: " & type & vbCrLf &
                "Content-Length: " & body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
            stream.Write(head, 0, head.Length)
            body.WriteTo(stream)
        End Sub

        Private Shared Function Picture(w As Integer, h As Integer, text As String) As Bitmap
            Dim b As New Bitmap(w, h)
            Using g = Graphics.FromImage(b), f As New Font(FontFamily.GenericSansSerif, 12)
                g.Clear(Color.DarkSeaGreen)
                g.DrawRectangle(Pens.Black, 0, 0, w - 1, h - 1)
                g.DrawString(text, f, Brushes.Black, 4, 4)
            End Using
            Return b
        End Function
    End Class
End Namespace
