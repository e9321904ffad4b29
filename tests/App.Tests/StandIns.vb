Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Starts the SQL Server stand-in (stubs/SqlServer, with its sample seed as database Sample) and
''' the update site stand-in (stubs/UpdateServer, serving UpdateFolder) on free ports, and stops
''' both after the tests. Requests go to the update stand-in as to a proxy, as with http_proxy.
''' </summary>
Public Class StandIns
    Implements IDisposable

    Public Const Login As String = "dumper"
    Public Const Password As String = "Dump3r!"
    Public ReadOnly SqlPort As Integer
    Public ReadOnly UpdateFolder As String = Path.Combine(Path.GetTempPath(), "app-tests-updates-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly servers As New List(Of Process)

    Public Sub New()
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        While Not File.Exists(Path.Combine(root, "SQLDumper.slnx"))
            root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
        End While
        Dim stubs As String = Path.Combine(root, "stubs")
        Directory.CreateDirectory(Path.Combine(UpdateFolder, "files"))

        SqlPort = FreePort()
        Start(Path.Combine(stubs, "SqlServer/bin/Debug/net10.0/SqlServer.dll"), SqlPort, String.Format("{0} ""{1}"" Sample=""{2}""", Login, Password, Path.Combine(stubs, "SqlServer/sample.sql")))
        Dim updatePort As Integer = FreePort()
        Start(Path.Combine(stubs, "UpdateServer/bin/Debug/net10.0/UpdateServer.dll"), updatePort, """" & UpdateFolder & """")
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & updatePort)
    End Sub

    ''' <summary>
    ''' Writes the version the update site offers; Nothing removes the file.
    ''' </summary>
    Public Sub OfferVersion(ByVal version As String)
        Dim file As String = Path.Combine(UpdateFolder, "files/sqldumper_version.txt")
        If version Is Nothing Then
            IO.File.Delete(file)
        Else
            IO.File.WriteAllText(file, version)
        End If
    End Sub

    Private Sub Start(ByVal dll As String, ByVal port As Integer, ByVal args As String)
        servers.Add(Process.Start(New ProcessStartInfo("dotnet", String.Format("""{0}"" {1} {2}", dll, port, args)) With {.UseShellExecute = False}))
        For i As Integer = 1 To 100
            Try
                Using client As New TcpClient("127.0.0.1", port)
                    Return
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Throw New InvalidOperationException(dll & " did not start")
    End Sub

    Private Shared Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each server As Process In servers
            If Not server.HasExited Then server.Kill()
        Next
        Directory.Delete(UpdateFolder, True)
    End Sub
End Class
