Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Text
Imports MedicsCommunicationLibrary
Imports Xunit

Public Class MUMPSCommunicationTests

    Private Shared Function Connect(standIn As MumpsStandInProcess, user As String) As MUMPSCommunication
        Dim communication As New MUMPSCommunication("127.0.0.1", standIn.Port, 10)
        communication.ClientInitialize(user, "secret", "E1")
        Return communication
    End Function

    Private Shared Function Logon(communication As MUMPSCommunication, user As String, addHandle As Boolean) As LogonStatusClass
        ' This overload carries the credentials itself, unlike the one that uses those given to
        ' ClientInitialize.
        Return communication.ServerLogon(user, "secret", "E1", "PM", New Version(5, 1, 2), MUMPSCommunication.VersionModeEnum.Normal, addHandle)
    End Function

    <Fact>
    Public Sub LogonFillsStatusAndHandleAndLogoffFreesTheSeat()
        Using standIn As New MumpsStandInProcess("users=1")
            Dim anna As MUMPSCommunication = Connect(standIn, "ANNA")
            ' The overload without credentials relies on those Connect passed to ClientInitialize.
            Dim status As LogonStatusClass = anna.ServerLogon("PM", New Version(5, 1, 2), MUMPSCommunication.VersionModeEnum.Normal, False)
            Assert.True(status.LogonSuccess, status.LogonMessage)
            Assert.True(IsNumeric(anna.ServerConnectionHandle))
            Assert.Equal("MumpsStandIn", status.ServerOS)

            Dim bob As MUMPSCommunication = Connect(standIn, "BOB")
            Dim refused As LogonStatusClass = Logon(bob, "BOB", False)
            Assert.False(refused.LogonSuccess)
            Assert.True(refused.UserCountExceeded)
            Assert.Equal("User count exceeded", refused.LogonMessage)
            ' A refused logon leaves the connection handle empty instead of numeric.
            Assert.Equal("", bob.ServerConnectionHandle)

            ' Logging off frees the only seat, so the client refused above now gets in.
            anna.ServerLogoff()
            Assert.True(Logon(bob, "BOB", False).LogonSuccess)
        End Using
    End Sub

    <Fact>
    Public Sub LogonElsewhereAsksAndAddedHandlePassesTheUserCount()
        Using standIn As New MumpsStandInProcess("users=2")
            Assert.False(Logon(Connect(standIn, "ANNA"), "ANNA", False).AskToLogoffOtherLocations)
            ' A second connection for the same user still logs on, but is told the user is logged
            ' on elsewhere.
            Dim again As LogonStatusClass = Logon(Connect(standIn, "ANNA"), "ANNA", False)
            Assert.True(again.LogonSuccess AndAlso again.AskToLogoffOtherLocations)
            Dim bob As MUMPSCommunication = Connect(standIn, "BOB")
            ' With users=2 both seats are taken by ANNA's two connections, so BOB getting in rests
            ' on the added-handle flag.
            Assert.True(Logon(bob, "BOB", True).LogonSuccess)
            Assert.True(IsNumeric(bob.ServerConnectionHandle))
        End Using
    End Sub

    <Fact>
    Public Sub SetDataBytesInBlocksReadsBackAsStringBytesArrayAndList()
        Using standIn As New MumpsStandInProcess()
            Dim client As MUMPSCommunication = Connect(standIn, "ANNA")
            ' The data mixes 0, 255, a line feed (10) and the | character (124), so an exact
            ' read-back shows none of them is altered in transit.
            Dim data As Byte() = {0, 124, 255, 10, 65, 124, 124, 1, 2}
            ' With a block size of 4 the nine bytes go out in blocks, and the reply is the total
            ' byte count as text.
            Assert.Equal("9", client.SetDataBytes("|SET|TEST|DOC", data, 4, True))
            Assert.Equal(data, client.GetDataBytes("|GET|TEST|DOC"))
            Assert.Empty(client.GetDataBytes("|GET|LOGOFF"))
            ' The list form returns raw rows, the data row and then the |END| record, which the
            ' byte form leaves out.
            Dim rows As List(Of Byte()) = client.GetDataBytesList("|GET|TEST|DOC")
            Assert.Equal(2, rows.Count)
            Assert.Equal("|END|", Encoding.ASCII.GetString(rows(1)))

            client.SetDataBytes("|SET|TEST|NOTE", Encoding.Default.GetBytes("hello"), 100, False)
            Assert.Equal("hello", client.GetDataString("|GET|TEST|NOTE"))
            ' The array form keeps each row as text, including the |OK| header that GetDataString
            ' strips.
            Assert.Equal({"|OK||hello", "|END|"}, client.GetDataArray("|GET|TEST|NOTE"))

            ' rows of 99999 bytes and more carry a 7-digit length both ways
            Dim large(149999) As Byte
            large(149999) = 7
            ' With blocks of 100000 the 150000 bytes take two blocks, 100000 and 50000, and the
            ' reply again counts all of them.
            Assert.Equal("150000", client.SetDataBytes("|SET|TEST|LARGE", large, 100000, False))
            Assert.Equal(large, client.GetDataBytes("|GET|TEST|LARGE"))
        End Using
    End Sub

    <Fact>
    Public Sub ServerErrorsReachTheCallerAsTheirExceptions()
        Using standIn As New MumpsStandInProcess()
            Dim client As MUMPSCommunication = Connect(standIn, "ANNA")
            ' A |GET| of an undefined node becomes MedicsCommunicationServerException carrying the
            ' server's own text.
            Dim failure As Exception = Assert.Throws(Of MedicsCommunicationServerException)(Function() client.GetDataString("|GET|TEST|NONE"))
            Assert.Equal("Undefined TEST|NONE", failure.Message)
            Assert.Throws(Of MedicsCommunicationServerException)(Function() client.GetDataBytes("|GET|TEST|NONE"))
            ' The same node asked for with |POS| is expected to raise the separate
            ' MedicsCommunicationServerErrorException type.
            Assert.Throws(Of MedicsCommunicationServerErrorException)(Function() client.GetDataString("|POS|TEST|NONE"))
            ' the end record's answer too
            Assert.Throws(Of MedicsCommunicationServerException)(Function() client.SetDataBytes("|SET|ADDHNDL", New Byte() {}, 100, True))
        End Using
    End Sub

    <Fact>
    Public Sub ClosedConnectionIsReopenedAndTheRequestSentAgain()
        Dim client As MUMPSCommunication
        Dim port As Integer
        Using standIn As New MumpsStandInProcess()
            port = standIn.Port
            client = Connect(standIn, "ANNA")
            client.SetDataBytes("|SET|TEST|NOTE", {1, 2}, 100, False)
        End Using
        Using restarted As New MumpsStandInProcess("", port)
            ' The send finds the old connection closed, reconnects to the restarted server on the
            ' same port and sends again; the reply counts the three new bytes.
            Assert.Equal("3", client.SetDataBytes("|SET|TEST|NOTE", {1, 2, 3}, 100, False))
        End Using
    End Sub

    <Fact>
    Public Sub ServerThatKeepsClosingFailsTheRequestAfterOneReconnect()
        Dim closer As New TcpListener(IPAddress.Loopback, 0)
        closer.Start()
        Dim accepted As Integer = 0
        ' Each accepted connection reads whatever request arrives and then closes without
        ' answering, for at most five connections.
        Task.Run(Sub()
                     Do While accepted < 5
                         Using connection As TcpClient = closer.AcceptTcpClient()
                             connection.GetStream().Read(New Byte(999) {}, 0, 1000)
                             Threading.Interlocked.Increment(accepted)
                         End Using
                     Loop
                     closer.Stop()
                 End Sub)
        Dim client As New MUMPSCommunication("127.0.0.1", CType(closer.LocalEndpoint, IPEndPoint).Port, 10)
        client.ClientInitialize("ANNA", "secret", "E1")
        Assert.Throws(Of MedicsCommunicationConnectionClosedException)(Function() client.GetDataString("|GET|TEST|NOTE"))
        ' Exactly two accepts: the first request and one resend after reconnecting, after which
        ' the closed connection is reported instead of tried a third time.
        Assert.Equal(2, accepted)
        closer.Stop()
    End Sub

    <Fact>
    Public Sub FailedConnectIsDisconnectedAndTriedAgain()
        ' the server takes the connection but does not answer the SSL handshake in time
        Dim silent As New TcpListener(IPAddress.Loopback, 0)
        silent.Start()
        Dim port As Integer = CType(silent.LocalEndpoint, IPEndPoint).Port
        ' This constructor also takes an SSL port and an SSL switch, here pointing SSL at the same
        ' silent listener.
        Dim secure As New MUMPSCommunication("127.0.0.1", port, port, True, 1)
        Assert.Throws(Of MedicsCommunicationTimeoutException)(Function() secure.GetDataString("|GET|TEST|NOTE"))
        secure.ServerDisconnect()
        silent.Stop()

        ' refused while the server is down, answered once it is back
        Dim client As New MUMPSCommunication("127.0.0.1", port, 10)
        client.ClientInitialize("ANNA", "secret", "E1")
        ' Nothing listens on the port any more, so the connect is refused and reported as
        ' MedicsCommunicationConnectionFailureException.
        Assert.Throws(Of MedicsCommunicationConnectionFailureException)(Function() client.GetDataString("|GET|TEST|NOTE"))
        Using restarted As New MumpsStandInProcess("", port)
            ' The same client, after its failed connect, connects afresh to the restarted server
            ' and stores the two bytes.
            Assert.Equal("2", client.SetDataBytes("|SET|TEST|NOTE", {1, 2}, 100, False))
        End Using
    End Sub

    <Fact>
    Public Sub ListenerDisconnectFreesItsPort()
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        ' The probe finds a free port and releases it at once, to serve as the port asked for
        ' below.
        Dim start As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim first As New MUMPSCommunication()
        first.ListenerSocketCreate(start, 10)
        ' The bound port is read back from ListenerPort rather than assumed to be the one asked
        ' for.
        Dim port As Integer = first.ListenerPort
        first.ListenerDisconnect()
        Dim second As New MUMPSCommunication()
        ' Binding that port again can only succeed if ListenerDisconnect closed the first
        ' listener's socket.
        second.ListenerSocketCreate(port, 10)
        Assert.Equal(port, second.ListenerPort)
        second.ListenerDisconnect()
    End Sub

    <Fact>
    Public Sub TraceFilterRejectsAnEntryWithoutMessage()
        Dim written As New IO.StringWriter()
        ' The filter sits on an ordinary TextWriterTraceListener, so an empty writer afterwards
        ' shows the entry was rejected.
        Dim listener As New TextWriterTraceListener(written) With {.Filter = New MUMPSTraceFilterClass(True)}
        ' The entry carries only data and no message text.
        listener.TraceData(New TraceEventCache(), "Other", TraceEventType.Information, 1, "data")
        listener.Flush()
        Assert.Equal("", written.ToString())
    End Sub

    <Fact>
    Public Sub ImmediateAndAddressRequestsRaiseAnEventPerRow()
        Using standIn As New MumpsStandInProcess()
            Dim client As MUMPSCommunication = Connect(standIn, "ANNA")
            client.SetDataBytes("|SET|TEST|NOTE", Encoding.Default.GetBytes("hello"), 100, False)
            ' An arbitrary window handle; the events report it back as uppercase hexadecimal text
            ' without a prefix.
            Dim window As New IntPtr(&H1234ABCD)

            Dim immediate As New List(Of MedicsCommunicationReceiveImmediateEventArgs)
            AddHandler client.ReceiveImmediate, Sub(sender, e) immediate.Add(e)
            client.GetDataImmediate("|GET|TEST|NOTE", window)
            Assert.Equal({"1234ABCD", "1234ABCD"}, immediate.Select(Function(e) e.WindowHandle))
            Assert.Equal({"|OK||hello", "|END|"}, immediate.Select(Function(e) e.Data))
            ' One event per row, with only the last one flagged as the end record.
            Assert.Equal({False, True}, immediate.Select(Function(e) e.IsEnd))

            Dim address As New List(Of String)
            AddHandler client.ReceiveAddress, Sub(sender, e)
                                                  ' Each address event hands over unmanaged memory
                                                  ' holding one row; the handler copies out Length
                                                  ' bytes as ANSI text and then frees the block.
                                                  address.Add(Marshal.PtrToStringAnsi(e.Data, e.Length))
                                                  Marshal.FreeCoTaskMem(e.Data)
                                              End Sub
            client.GetDataAddress("|GET|TEST|NOTE", window)
            Assert.Equal({"|OK||hello", "|END|"}, address)
        End Using
    End Sub
End Class
