Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Xunit

''' <summary>
''' clsUpdate reads http://updates.example/Versions.txt. The default proxy points it at a responder
''' on 127.0.0.1 that answers every request with the lines that the test writes.
''' </summary>
Public Class UpdateTests
    Implements IDisposable

    ''' <summary>
    ''' Port 0 lets the system pick a free port, which is read from LocalEndpoint once the listener
    ''' has started.
    ''' </summary>
    Private ReadOnly m_Listener As New TcpListener(IPAddress.Loopback, 0)
    ''' <summary>
    ''' This is captured at construction, so Dispose can restore the default proxy, which the whole
    ''' process shares.
    ''' </summary>
    Private ReadOnly m_OldProxy As IWebProxy = WebRequest.DefaultWebProxy
    ''' <summary>
    ''' Each test sets this before calling CheckUpdate, and the responder reads it again for every
    ''' request.
    ''' </summary>
    Private m_Lines As String = String.Empty

    Public Sub New()
        m_Listener.Start()
        ' Requests that use the default proxy now reach the listener instead of the network.
        WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", CType(m_Listener.LocalEndpoint, IPEndPoint).Port)
        ' As a background thread, the responder still blocked in AcceptTcpClient does not keep the
        ' process alive.
        Dim responder As New Thread(AddressOf Answer) With {.IsBackground = True}
        responder.Start()
    End Sub

    Private Sub Answer()
        Try
            Do
                Using client As TcpClient = m_Listener.AcceptTcpClient()
                    Dim stream As NetworkStream = client.GetStream()
                    Dim reader As New StreamReader(stream, Encoding.ASCII)
                    ' The request ends with an empty line.
                    Do While reader.ReadLine() <> String.Empty
                    Loop
                    ' Content-Length counts bytes; for the ASCII lines the tests write, that
                    ' equals the character count.
                    Dim body As Byte() = Encoding.ASCII.GetBytes(m_Lines)
                    ' Connection: close, together with the Using that disposes the client, gives
                    ' each request its own connection.
                    Dim head As Byte() = Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "Content-Length: " & body.Length &
                                                                 vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                    stream.Write(head, 0, head.Length)
                    stream.Write(body, 0, body.Length)
                End Using
            Loop
        Catch ex As SocketException
            ' The listener was stopped.
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        WebRequest.DefaultWebProxy = m_OldProxy
        ' Stopping the listener makes the blocked AcceptTcpClient throw, and the responder's catch
        ' ends its loop.
        m_Listener.Stop()
    End Sub

    <Fact>
    Public Sub NewerListedVersionComesBackComparedAsNumbers()
        ' The Other line and the line with no version are skipped. Compared part by part as
        ' numbers, 10 > 9 makes 1.10.0 newer, although the text "1.10.0" sorts before "1.9.5".
        m_Lines = "Other 9.9.9" & vbLf & "not a version line" & vbLf & "RalneDor 1.10.0" & vbLf
        Assert.Equal("1.10.0", clsUpdate.CheckUpdate("RalneDor", "1.9.5"))
    End Sub

    <Theory>
    <InlineData("RalneDor 1.10.1")>
    <InlineData("RalneDor 1.9.5")>
    <InlineData("RalneDor 1.10.0")>
    <InlineData("Other 2.0.0")>
    Public Sub EqualOlderOrUnlistedGivesEmpty(Lines As String)
        m_Lines = Lines & vbLf
        ' 1.10.1 is equal, 1.9.5 and 1.10.0 are older, and Other does not name RalneDor, so each
        ' case returns empty.
        Assert.Equal(String.Empty, clsUpdate.CheckUpdate("RalneDor", "1.10.1"))
    End Sub

    <Fact>
    Public Sub AssemblyOverloadTakesNameAndThreeVersionParts()
        ' RalneDor's own version is 1.0.0.0, where the third and fourth parts can't be told apart.
        Dim name As New Reflection.AssemblyName("RalneDor") With {.Version = New Version(1, 2, 3, 4)}
        Dim versioned As Reflection.Assembly = AppDomain.CurrentDomain.DefineDynamicAssembly(name, Reflection.Emit.AssemblyBuilderAccess.Run)
        m_Lines = "RalneDor 1.2.4" & vbLf
        Assert.Equal("1.2.4", clsUpdate.CheckUpdate(versioned))
        m_Lines = "RalneDor 1.2.3" & vbLf
        Assert.Equal(String.Empty, clsUpdate.CheckUpdate(versioned))
    End Sub
End Class
