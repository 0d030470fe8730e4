' Wraps one TCP socket with asynchronous connect, send and receive, and reports what happens
' through events. A socket made by the two-argument constructor already belongs to a connection,
' and it waits in m_waitingState until the first socketDataArrival handler starts its receive
' loop. The parameterless constructor creates an IPv4 TCP socket. Connect then starts it, and
' onConnectionComplete raises socketConnected and starts the same loop. onDataArrival decodes each
' chunk as ASCII, raises socketDataArrival and re-arms itself. It raises socketDisconnected on
' zero bytes or on any failure.
Namespace BridaVia.Sockets
''' <summary>
''' Carries the socket and its buffer through the asynchronous callbacks. Each receive loop reuses
''' one instance, so every re-arm overwrites the same Buffer.
''' </summary>
Public Class StateObject
    Public WorkSocket As System.Net.Sockets.Socket = Nothing
    Public BufferSize As Decimal = 98301
    ''' <summary>
    ''' The bound 98301 gives 98302 bytes, but reads ask for BufferSize bytes.
    ''' </summary>
    Public Buffer(98301) As Byte
    Public StrBuilder As New System.Text.StringBuilder
End Class

Public Class AsyncSocket

    ''' <summary>
    ''' Only the accepting constructor sets this. Client sockets keep Nothing.
    ''' </summary>
    Private m_SocketID As String
    Private m_tmpSocket As Net.Sockets.Socket
    Private m_recBuffer As String
    ''' <summary>
    ''' Only the accepting constructor sets this. AddHandler clears it, so a receive loop starts at
    ''' most once.
    ''' </summary>
    Private m_waitingState As StateObject
    Private m_dataArrival As socketDataArrivalHandler

    Delegate Sub socketDataArrivalHandler(ByVal SocketID As String, ByVal SocketData As String)
    Event socketDisconnected(ByVal SocketID As String)
    ' An accepted socket starts receiving when the first handler is attached, so no data arrives unheard.
    Custom Event socketDataArrival As socketDataArrivalHandler
        AddHandler(ByVal value As socketDataArrivalHandler)
            m_dataArrival = CType([Delegate].Combine(m_dataArrival, value), socketDataArrivalHandler)
            ' The state is taken and cleared before starting, so a later handler cannot begin a
            ' second loop on the same buffer.
            Dim state As StateObject = m_waitingState
            m_waitingState = Nothing
            If state IsNot Nothing Then state.WorkSocket.BeginReceive(state.Buffer, 0, state.BufferSize, 0, New AsyncCallback(AddressOf onDataArrival), state)
        End AddHandler
        RemoveHandler(ByVal value As socketDataArrivalHandler)
            m_dataArrival = CType([Delegate].Remove(m_dataArrival, value), socketDataArrivalHandler)
        End RemoveHandler
        RaiseEvent(ByVal SocketID As String, ByVal SocketData As String)
            ' Raising with no handlers attached does nothing.
            If m_dataArrival IsNot Nothing Then m_dataArrival(SocketID, SocketData)
        End RaiseEvent
    End Event
    Event socketConnected(ByVal SocketID As String)

    Public Sub New(ByVal tmp_Socket As System.Net.Sockets.Socket, ByVal tmp_SocketID As String)
        m_SocketID = tmp_SocketID
        m_tmpSocket = tmp_Socket
        Dim workSocket As Net.Sockets.Socket = tmp_Socket
        Dim state As New StateObject
        state.WorkSocket = workSocket
        ' Receiving waits for the first socketDataArrival handler.
        m_waitingState = state
    End Sub

    ''' <summary>
    ''' The socket is not connected until Connect is called.
    ''' </summary>
    Public Sub New()
        m_tmpSocket = New System.Net.Sockets.Socket(Net.Sockets.AddressFamily.InterNetwork, Net.Sockets.SocketType.Stream, Net.Sockets.ProtocolType.Tcp)
    End Sub

    ''' <summary>
    ''' Action "" sends tmp_Data as ASCII. "ENQ" and "ACK" each send one byte and ignore tmp_Data.
    ''' Any other Action sends nothing. Exceptions are caught and not reported to the caller.
    ''' </summary>
    Public Sub Send(ByVal tmp_Data As String, Optional ByVal Action As String = "")
        Try
            If Action = "" Then
                Dim state As New StateObject
                state.WorkSocket = Me.m_tmpSocket
                Dim b() As Byte = System.Text.ASCIIEncoding.ASCII.GetBytes(tmp_Data)
                Me.m_tmpSocket.BeginSend(b, 0, b.Length, System.Net.Sockets.SocketFlags.None, New AsyncCallback(AddressOf onSendComplete), state)
            End If
            If Action = "ENQ" Then
                Dim state As New StateObject
                state.WorkSocket = Me.m_tmpSocket
                Dim b() As Byte = System.Text.ASCIIEncoding.ASCII.GetBytes("0")
                ' The string "05" converts to byte 5, the ASCII ENQ control code.
                b(0) = "05"
                Me.m_tmpSocket.BeginSend(b, 0, b.Length, System.Net.Sockets.SocketFlags.None, New AsyncCallback(AddressOf onSendComplete), state)
            End If
            If Action = "ACK" Then
                Dim state As New StateObject
                state.WorkSocket = Me.m_tmpSocket
                Dim b() As Byte = System.Text.ASCIIEncoding.ASCII.GetBytes("0")
                ' The string "06" converts to byte 6, the ASCII ACK control code.
                b(0) = "06"
                Me.m_tmpSocket.BeginSend(b, 0, b.Length, System.Net.Sockets.SocketFlags.None, New AsyncCallback(AddressOf onSendComplete), state)
            End If
        Catch ex As Exception


        End Try


    End Sub

    Public Sub Close()
        Try
            m_tmpSocket.Shutdown(System.Net.Sockets.SocketShutdown.Both)
            m_tmpSocket.Disconnect(True)
        Catch ex As Exception

        Finally
            ' Closed even when Shutdown throws, as it does on a socket that never connected.
            m_tmpSocket.Close()
        End Try
    End Sub

    Public Sub Connect(ByVal hostIP As String, ByVal hostPort As Integer)
        ' IPAddress.Parse runs outside the Try, so a malformed hostIP throws to the caller.
        Dim hostEndPoint As New Net.IPEndPoint(Net.IPAddress.Parse(hostIP), hostPort)
        Dim s As Net.Sockets.Socket = m_tmpSocket
        Try
            s.BeginConnect(hostEndPoint, New AsyncCallback(AddressOf onConnectionComplete), s)
        Catch ex As Exception
            Dim mesI As String = ""
            Dim innerMes As String = ""
            If ex.InnerException IsNot Nothing Then innerMes = ex.InnerException.Message
            mesI = Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & "Innerexception:" & innerMes & "|" & "Standard Mes:" & ex.Message & vbCrLf
            ' Appends to a file named from the socket handle plus "_ConnectProblem", relative to
            ' the working directory. No event is raised on this path.
            My.Computer.FileSystem.WriteAllText(s.Handle.ToString & "_ConnectProblem", mesI, True)
        End Try
    End Sub

    Private Sub onDataArrival(ByVal ar As IAsyncResult)
        Try
            Dim state As StateObject = CType(ar.AsyncState, StateObject)
            Dim workSocket As Net.Sockets.Socket = state.WorkSocket
            Dim receivedData As String
            Dim numBytesRead As Integer = workSocket.EndReceive(ar)
            If numBytesRead > 0 Then
                ' Only numBytesRead bytes are decoded. Chunks follow TCP read boundaries, so one
                ' message may span several events, or one event may hold several messages.
                receivedData = System.Text.Encoding.ASCII.GetString(state.Buffer, 0, numBytesRead)
                RaiseEvent socketDataArrival(m_SocketID, receivedData)
            Else
                ' No bytes: the peer closed the connection, so nothing more is read.
                RaiseEvent socketDisconnected(m_SocketID)
                Exit Sub
            End If
            ' Re-arming after the handlers return keeps the shared buffer from being overwritten
            ' while it is still being decoded.
            workSocket.BeginReceive(state.Buffer, 0, state.BufferSize, 0, New AsyncCallback(AddressOf onDataArrival), state)
        Catch ex As Exception

            ' Besides the peer's close above and a failed connection, disconnection is reported
            ' through this path: any failure in EndReceive or in re-arming the receive, including
            ' after Close, raises it.
            RaiseEvent socketDisconnected(m_SocketID)


        End Try

    End Sub

    ''' <summary>
    ''' This is the callback for each BeginSend in Send. It reads its state back but takes no
    ''' further action.
    ''' </summary>
    Private Sub onSendComplete(ByVal ar As IAsyncResult)
        Dim state As StateObject = CType(ar.AsyncState, StateObject)
        Dim workSocket As Net.Sockets.Socket = state.WorkSocket
    End Sub

    Private Sub onConnectionComplete(ByVal ar As IAsyncResult)
        ' This is the same socket object that Connect passed as state.
        m_tmpSocket = CType(ar.AsyncState, Net.Sockets.Socket)
        ' EndConnect rethrows any asynchronous connection failure (refused, unreachable), which is
        ' reported as a disconnection.
        Try
            m_tmpSocket.EndConnect(ar)
        Catch ex As Exception
            ' Client sockets have no ID, so the literal "null" is reported instead.
            RaiseEvent socketDisconnected("null")
            Exit Sub
        End Try
        RaiseEvent socketConnected("null")
        Dim workSocket As Net.Sockets.Socket = m_tmpSocket
        ' A fresh StateObject starts the same receive loop that the accepting path starts from
        ' AddHandler.
        Dim state As New StateObject
        state.WorkSocket = workSocket
        workSocket.BeginReceive(state.Buffer, 0, state.BufferSize, 0, New AsyncCallback(AddressOf onDataArrival), state)
    End Sub


    ''' <summary>
    ''' Returns Nothing for sockets made with the parameterless constructor.
    ''' </summary>
    ReadOnly Property SocketID() As String
        Get
            Return m_SocketID
        End Get
    End Property
End Class
End Namespace
