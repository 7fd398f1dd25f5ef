Imports System.Net

''' <summary>Starts the image server stand-in on a free loopback port and proxies web requests to it.</summary>
Public Class ImageServerFixture
    Implements IDisposable
    Public ReadOnly Port As Integer
    Private ReadOnly server As Process

    Public Sub New()
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        server = Process.Start(New ProcessStartInfo("mono", "ImageServer.exe " & Port) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        server.StandardOutput.ReadLine()
        ' As http_proxy does for a host run: the code's fixed addresses reach the stand-in.
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & Port)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Kill()
    End Sub
End Class
