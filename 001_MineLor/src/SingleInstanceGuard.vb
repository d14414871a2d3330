Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Threading

''' <summary>
''' Keeps one running instance of a program per user. The first start listens on a loopback TCP
''' port derived from the program's path and the user's name; holding that port is what makes it
''' the first. A later start finds the port taken, checks that the owner answers with the same
''' token, sends it its arguments and ends. A named mutex cannot serve here, because Mono on Linux
''' does not share named mutexes between processes; a loopback port works alike on Windows and
''' Linux.
''' </summary>
Public NotInheritable Class SingleInstanceGuard
    Private Const FirstPort As Integer = 49152
    Private Const PortRange As Integer = 16384
    ''' <summary>
    ''' When a port of the sequence belongs to another program, the next one is tried.
    ''' </summary>
    Private Const PortsTried As Integer = 8
    Private Const TimeoutMilliseconds As Integer = 5000
    Private Const MaxArguments As Integer = 4096

    Private ReadOnly _token As Byte()
    Private ReadOnly _listener As TcpListener
    Private ReadOnly _nextInstance As Action(Of String())

    Private Sub New(ByVal token As Byte(), ByVal listener As TcpListener, ByVal nextInstance As Action(Of String()))
        _token = token
        _listener = listener
        _nextInstance = nextInstance
    End Sub

    ''' <summary>
    ''' Runs <paramref name="firstInstance"/> with <paramref name="arguments"/> when no other
    ''' instance of this program runs for this user, and while it runs passes the arguments of
    ''' every later start to <paramref name="nextInstance"/> (on a background thread). When another
    ''' instance runs, hands it <paramref name="arguments"/> and returns at once.
    ''' </summary>
    Public Shared Sub Run(ByVal arguments As String(), ByVal firstInstance As Action(Of String()), ByVal nextInstance As Action(Of String()))
        If arguments Is Nothing Then arguments = New String() {}
        Dim identity As Byte() = Text.Encoding.UTF8.GetBytes(Application.ExecutablePath.ToLowerInvariant() & "|" & Environment.UserDomainName & "\" & Environment.UserName)
        Dim token As Byte()
        Using hasher As MD5 = MD5.Create()
            token = hasher.ComputeHash(identity)
        End Using
        Dim startPort As Integer = ((CInt(token(0)) << 8) Or token(1)) Mod PortRange

        For i As Integer = 0 To PortsTried - 1
            Dim port As Integer = FirstPort + (startPort + i) Mod PortRange
            Dim listener As TcpListener = TryListen(port)
            If listener IsNot Nothing Then
                Dim guard As New SingleInstanceGuard(token, listener, nextInstance)
                Dim listenThread As New Thread(AddressOf guard.Listen)
                listenThread.IsBackground = True
                listenThread.Name = "SingleInstanceGuard"
                listenThread.Start()
                Try
                    firstInstance(arguments)
                Finally
                    listener.Stop()
                End Try
                Return
            End If
            If TrySend(port, token, arguments) Then Return
        Next

        ' Every port of the sequence is held by other programs: run unguarded.
        firstInstance(arguments)
    End Sub

    Private Shared Function TryListen(ByVal port As Integer) As TcpListener
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        Try
            listener.Start()
            Return listener
        Catch ex As SocketException
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the owner of <paramref name="port"/> is an instance of this program and
    ''' has been sent <paramref name="arguments"/>.
    ''' </summary>
    Private Shared Function TrySend(ByVal port As Integer, ByVal token As Byte(), ByVal arguments As String()) As Boolean
        Try
            Using client As New TcpClient
                Dim connecting As IAsyncResult = client.BeginConnect(IPAddress.Loopback, port, Nothing, Nothing)
                If Not connecting.AsyncWaitHandle.WaitOne(TimeoutMilliseconds) Then Return False
                client.EndConnect(connecting)
                client.ReceiveTimeout = TimeoutMilliseconds
                client.SendTimeout = TimeoutMilliseconds
                Dim stream As NetworkStream = client.GetStream()

                Dim answer As Byte() = ReadExactly(stream, token.Length)
                If answer Is Nothing OrElse Not answer.SequenceEqual(token) Then
                    Return False
                End If

                Dim writer As New BinaryWriter(stream, Text.Encoding.UTF8)
                writer.Write(arguments.Length)
                For Each argument As String In arguments
                    writer.Write(If(argument, String.Empty))
                Next
                writer.Flush()
                ' This side closes first (end of Using), so the wait state after the close stays
                ' with this short-lived connection and not with the listening port.
                Return True
            End Using
        Catch ex As SocketException
            Return False
        Catch ex As IOException
            Return False
        End Try
    End Function

    Private Shared Function ReadExactly(ByVal stream As Stream, ByVal count As Integer) As Byte()
        Dim buffer(count - 1) As Byte
        Dim offset As Integer = 0
        While offset < count
            Dim read As Integer = stream.Read(buffer, offset, count - offset)
            If read <= 0 Then Return Nothing
            offset += read
        End While
        Return buffer
    End Function

    ''' <summary>
    ''' Serves later starts one at a time until the listener is stopped.
    ''' </summary>
    Private Sub Listen()
        Do
            Dim client As TcpClient
            Try
                client = _listener.AcceptTcpClient()
            Catch ex As SocketException
                Return
            Catch ex As ObjectDisposedException
                Return
            Catch ex As InvalidOperationException
                Return
            End Try

            Dim arguments As String() = Receive(client)
            If arguments IsNot Nothing Then
                Try
                    _nextInstance(arguments)
                Catch ex As Exception
                    ErrorReporter.Instance().Report(ex)
                End Try
            End If
        Loop
    End Sub

    Private Function Receive(ByVal client As TcpClient) As String()
        Using client
            Try
                client.ReceiveTimeout = TimeoutMilliseconds
                client.SendTimeout = TimeoutMilliseconds
                Dim stream As NetworkStream = client.GetStream()
                stream.Write(_token, 0, _token.Length)
                stream.Flush()

                Dim reader As New BinaryReader(stream, Text.Encoding.UTF8)
                Dim count As Integer = reader.ReadInt32()
                If count < 0 OrElse count > MaxArguments Then Return Nothing
                Dim arguments(count - 1) As String
                For i As Integer = 0 To count - 1
                    arguments(i) = reader.ReadString()
                Next
                ' Waits for the sender to close first.
                stream.ReadByte()
                Return arguments
            Catch ex As IOException
                Return Nothing
            Catch ex As SocketException
                Return Nothing
            End Try
        End Using
    End Function
End Class
