' Stands in for a vendor's FTP server during tests. It speaks just enough of the protocol for one
' client to log in, change folder, open a passive data port and upload. The constructor starts the
' control listener and a background thread that serves exactly one connection, answering commands
' in turn until QUIT or until the client closes. Each upload is stored in Received under its
' resolved path, so a test reads it once the client is done.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' The vendor's FTP server for the tests: one passive-mode session on this machine that keeps what
''' each STOR sends, by the folder (CWD) and name it was sent to.
''' </summary>
Public Class FtpReceiver
    Implements IDisposable

    ''' <summary>
    ''' Keys are absolute paths such as "/in/PO4512.xml", and values are the whole uploaded text; a
    ''' repeated path overwrites.
    ''' </summary>
    Public ReadOnly Received As New Dictionary(Of String, String)
    Private ReadOnly listener As TcpListener
    Private ReadOnly session As Thread

    Public Sub New(port As Integer)
        listener = New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        ' The background flag keeps a session that never gets a client from holding the test
        ' process open.
        session = New Thread(AddressOf Serve) With {.IsBackground = True}
        session.Start()
    End Sub

    ''' <summary>
    ''' Binding to port 0 lets the system pick a free port, which is then released; a later listener
    ''' reuses the number.
    ''' </summary>
    Public Shared Function FreePort() As Integer
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        FreePort = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
    End Function

    Private Sub Serve()
        Using client = listener.AcceptTcpClient(), reader As New StreamReader(client.GetStream()), writer As New StreamWriter(client.GetStream())
            writer.AutoFlush = True
            writer.Write("220 ready" & vbCrLf)
            Dim folder As String = "/", data As TcpListener = Nothing, line As String = reader.ReadLine()
            While line IsNot Nothing
                ' The argument is everything after the first space, so names containing spaces
                ' survive; a bare command gets an empty argument.
                Dim command As String = line.Split(" "c)(0).ToUpperInvariant(), argument As String = If(line.Length > command.Length, line.Substring(command.Length + 1), "")
                Select Case command
                    Case "USER" : writer.Write("331 password" & vbCrLf)
                    Case "PASS" : writer.Write("230 logged in" & vbCrLf)
                    Case "PWD" : writer.Write("257 """ & folder & """" & vbCrLf)
                    Case "CWD"
                        ' An absolute argument replaces the folder, and a relative one is
                        ' appended: from "/in", "sub" gives "/in/sub".
                        folder = If(argument.StartsWith("/"), argument, folder.TrimEnd("/"c) & "/" & argument)
                        writer.Write("250 ok" & vbCrLf)
                    Case "PASV"
                        data = New TcpListener(IPAddress.Loopback, 0)
                        data.Start()
                        Dim port As Integer = CType(data.LocalEndpoint, IPEndPoint).Port
                        ' The port goes out as high and low bytes: 50000 is sent as 195,80,
                        ' because 195*256+80 = 50000.
                        writer.Write("227 passive (127,0,0,1," & (port \ 256) & "," & (port Mod 256) & ")" & vbCrLf)
                    Case "STOR"
                        writer.Write("150 send" & vbCrLf)
                        ' This needs a PASV first, since data is only set there. It reads until
                        ' the client closes the data connection.
                        Using connection = data.AcceptTcpClient(), content As New StreamReader(connection.GetStream())
                            Received(If(argument.StartsWith("/"), argument, folder.TrimEnd("/"c) & "/" & argument)) = content.ReadToEnd()
                        End Using
                        ' The data listener is stopped after one transfer, so every STOR needs its
                        ' own PASV.
                        data.Stop()
                        writer.Write("226 stored" & vbCrLf)
                    Case "QUIT"
                        writer.Write("221 bye" & vbCrLf)
                        Exit While
                    ' Other commands, such as TYPE, are accepted without effect.
                    Case Else : writer.Write("200 ok" & vbCrLf)
                End Select
                line = reader.ReadLine()
            End While
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        listener.Stop()
    End Sub
End Class
