Option Strict On

Imports System.Collections.Generic
Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Threading
Imports MedicsTraceLibrary
Imports MedicsCommonLibrary
Imports System.Reflection


<CLSCompliant(True)> Partial Public Class MUMPSCommunication : Implements IDisposable

#Region "Constants"

    'Communication control
    Public Const BYTE_DATABASE_DELIMITER_COMMAND As Byte = 124    'Database delimiter/command (|)
    Public Const BYTE_DATABASE_TEXT_END1 As Byte = 69            'Database text end first (E)
    Public Const BYTE_DATABASE_TEXT_END2 As Byte = 78            'Database text end second (N)
    Public Const BYTE_DATABASE_TEXT_END3 As Byte = 68            'Database text end third (D)
    Public Const BYTE_DATABASE_TEXT_OK1 As Byte = 79           'Database text ok first (O)
    Public Const BYTE_DATABASE_TEXT_OK2 As Byte = 75            'Database text ok second (K)
    'Internal constants
    ''' <summary>
    ''' Uppercase E - first byte of error (|EROR:)
    ''' </summary>
    Friend Const BYTE_DATABASE_TEXT_ERROR_UCASE_1 As Byte = 69        'Database text error first byte in uppercase (E)

    ''' <summary>
    ''' Lowercase E - first byte of error (|eror:)
    ''' </summary>
    Friend Const BYTE_DATABASE_TEXT_ERROR_LCASE_1 As Byte = 101        'Database text error first byte in lowercase (e)

    ''' <summary>
    ''' Uppercase R - second byte of error (|error:)
    ''' </summary>
    Friend Const BYTE_DATABASE_TEXT_ERROR_UCASE_2 As Byte = 82        'Database text error second byte in uppercase (R)

    ''' <summary>
    ''' Lowercase R - second byte of error (|eRor:)
    ''' </summary>
    Friend Const BYTE_DATABASE_TEXT_ERROR_LCASE_2 As Byte = 114        'Database text error second byte in lowercase (r)

    ''' <summary>
    ''' Uppercase R - third byte of error (|errOr:)
    ''' </summary>
    Friend Const BYTE_DATABASE_TEXT_ERROR_UCASE_3 As Byte = 82        'Database text error third byte in uppercase (R)

    ''' <summary>
    ''' Lowercase R - third byte of error (|erroR:)
    ''' </summary>
    Friend Const BYTE_DATABASE_TEXT_ERROR_LCASE_3 As Byte = 114        'Database text error third byte in lowercase (r)

    ''' <summary>
    ''' Uppercase O - fourth byte of error (|ERRor:)
    ''' </summary>
    Friend Const BYTE_DATABASE_TEXT_ERROR_UCASE_4 As Byte = 79        'Database text error fourth byte in uppercase (O)

    ''' <summary>
    ''' Lowercase O - fourth byte of error (|errOr:)
    ''' </summary>
    Friend Const BYTE_DATABASE_TEXT_ERROR_LCASE_4 As Byte = 111        'Database text error fourth byte in lowercase (o)

    ''' <summary>
    ''' Uppercase R - fifth byte of error (|ERROr:)
    ''' </summary>
    Friend Const BYTE_DATABASE_TEXT_ERROR_UCASE_5 As Byte = 82        'Database text error fifth byte in uppercase (R)

    ''' <summary>
    ''' Lowercase R - fifth byte of error (|eroR:)
    ''' </summary>
    Friend Const BYTE_DATABASE_TEXT_ERROR_LCASE_5 As Byte = 114        'Database text error fifth byte in lowercase (r)

    ''' <summary>
    ''' Colon - sixth byte of error (|EROR:)
    ''' </summary>
    Friend Const BYTE_DATABASE_TEXT_ERROR_ALLCASE_6 As Byte = 58        'Database text error sixth byte (:)

    ''' <summary>
    ''' Length of ERROR: (6)
    ''' </summary>
    Friend Const ERROR_LENGTH As Integer = 6

    ''' <summary>
    ''' Text starts at start of ERROR: (11)
    ''' </summary>
    Friend Const ERROR_TEXT_START As Integer = 11

    ''' <summary>
    ''' Trigger text for errors
    ''' </summary>
    Friend Const ERROR_TRIGGER_TEXT As String = "ERROR:"

    'Data input
    Friend Const BYTE_0 As Byte = 48
    Friend Const BYTE_9 As Byte = 57
    'Row header lengths
    Friend Const ROW_SIZE_LENGTH_NORMAL As Integer = 5        'Length of normal row length trigger
    Friend Const ROW_SIZE_LENGTH_LARGE As Integer = 7        'Length of large row length trigger
    Friend Const ROW_SIZE_NORMAL_MAX As Integer = 99999        'Maximum value of normal row length (99999)
    Friend Const ROW_SIZE_LARGE_MAX As Integer = 9999999        'Maximum value of large row length (9999999)
    Friend Const ROW_SIZE_TRIGGER_LARGE As String = "99999"        '99999 row length on normal row length trigger

    'Window handle
    Friend Const WINDOW_HANDLE_SIZE As Integer = 8

    'Command lengths (# bytes)
    Friend Const COMMAND_LENGTH_NOPERSIST As Integer = 5        '|GET| etc.
    Friend Const COMMAND_LENGTH_PERSIST As Integer = 6        '|GETP| etc.

    'Maximum receive packet length
    Friend Const RECEIVE_BUFFER_SIZE As Integer = 10000000        '10 MB

    'Seconds
    Friend Const MILLISEONDS_FACTOR As Integer = 1000

    'Version information delimiter 
    Friend Const DELIMITER_VERSION As String = "."

#End Region

#Region "Members"

    'Initiliazed fields
    Private ServerIPHostEntryPM As IPHostEntry = Nothing        'Server host entry (DNS)
    Private ServerIPAddressPM As IPAddress = Nothing        'Server host entry (IP)
    Private ServerPortIntegerPM As Integer = 0        'Server data port
    Private ServerSSLPortIntegerPM As Integer = 0        'Server SSL port
    Private ServerSSLEnabledBooleanPM As Boolean = False        'Server SSL enabled
    Private ServerTimeoutSecondsIntegerPM As Integer = 0        'Server timeout in seconds
    Private ServerConnectionHandleStringPM As String = ""        'Server connection handle
    Private ClientPasswordStringPM As String = ""        'Client password
    Private ListenerPortIntegerPM As Integer = 0        'Listener port in use
    Private PersistStateBooleanPM As Boolean = True        'Persist state
    Private DebugModeBooleanPM As Boolean = False        'Debug mode

    'Used recreated fields
    Private ServerStreamM As Stream = Nothing        'Server stream
    Private ServerSocketM As Socket = Nothing        'Server socket
    Private ServerSocketStateM As SocketStateEnum = SocketStateEnum.Disconnected        'Server socket state
    Private ServerSocketExceptionM As [Exception] = Nothing        'Server socket exception
    Private ServerAsyncEventM As ManualResetEvent = Nothing        'Server socket async event
    Private ServerTimeoutTimespanM As TimeSpan = Nothing        'Server timeout as timespan
    Private ServerIPHostEntryIndexIntegerM As Integer = 0        'Server IP Host Entry index

    'Listener socket
    Private ListenerSocketM As Socket = Nothing        'Listener socket

    'Receive buffer, one per thread as the listener receives on a pool thread
    Private ReceiveBufferThreadM As New ThreadLocal(Of Byte())(Function() New Byte(RECEIVE_BUFFER_SIZE - 1) {})
    Private ReadOnly Property ReceiveBufferByteAM As Byte()
        Get
            Return ReceiveBufferThreadM.Value
        End Get
    End Property

    'SSL
    Private UseSSLBooleanM As Boolean = False        'SSL enabled

#End Region

#Region "Events"

    'Receive
    Public Event ReceiveImmediate As ReceiveImmediateHandler
    Public Event ReceiveAddress As ReceiveAddressHandler
    'Uses synchronous processing
    Public Event ReceiveListener As ReceiveListenerHandler

#End Region

#Region "Constructor"

    'Initialize
    Public Sub New()

        MyBase.New()

    End Sub 'Sub New

    'Initialize server
    Public Sub New(ByVal ServerIPHostEntry_IN As IPHostEntry,
                    ByVal ServerPortInteger_IN As Integer,
                    ByVal ServerTimeoutSecondsInteger_IN As Integer)

        Me.New()

        ServerInitialize(ServerIPHostEntry_IN, ServerPortInteger_IN, ServerTimeoutSecondsInteger_IN)

    End Sub 'New

    'Initialize server
    Public Sub New(ByVal ServerAddressString_IN As String,
                    ByVal ServerPortInteger_IN As Integer,
                    ByVal ServerTimeoutSecondsInteger_IN As Integer)

        Me.New()

        ServerInitialize(ServerAddressString_IN, ServerPortInteger_IN, ServerTimeoutSecondsInteger_IN)

    End Sub 'New

    'Initialize server
    Public Sub New(ByVal ServerAddressString_IN As String,
                    ByVal ServerPortInteger_IN As Integer,
                    ByVal ServerSSLPortInteger_IN As Integer,
                    ByVal ServerSSLEnabledBoolean_IN As Boolean,
                    ByVal ServerTimeoutSecondsInteger_IN As Integer)

        Me.New()

        ServerInitialize(ServerAddressString_IN,
                            ServerPortInteger_IN,
                            ServerSSLPortInteger_IN,
                            ServerSSLEnabledBoolean_IN,
                            ServerTimeoutSecondsInteger_IN)

    End Sub 'New

    'Initialize server
    Public Sub New(ByVal ServerIPHostEntry_IN As IPHostEntry,
                    ByVal ServerPortInteger_IN As Integer,
                    ByVal ServerSSLPortInteger_IN As Integer,
                    ByVal ServerSSLEnabledBoolean_IN As Boolean,
                    ByVal ServerTimeoutSecondsInteger_IN As Integer)

        Me.New()

        ServerInitialize(ServerIPHostEntry_IN,
                            ServerPortInteger_IN,
                            ServerSSLPortInteger_IN,
                            ServerSSLEnabledBoolean_IN,
                            ServerTimeoutSecondsInteger_IN)

    End Sub 'Sub New

#End Region

#Region "Properties"

    Public ReadOnly Property ApplicationInfo As ApplicationInfoClass
        Get

            Return ApplicationInfoF

        End Get
    End Property

    'Server IP host
    Public ReadOnly Property ServerIPHost As IPHostEntry
        Get

            Return ServerIPHostEntryPM

        End Get
    End Property

    'Server name
    Public ReadOnly Property ServerName As String
        Get

            'Check for no server entry
            If ServerIPHost Is Nothing Then

                'Use IP address as name
                Return ServerIPAddress.ToString

            End If 'Check for no server entry

            'Return name
            Return ServerIPHost.HostName

        End Get
    End Property

    'Server address
    Public ReadOnly Property ServerIPAddress As IPAddress
        Get

            Return ServerIPAddressPM

        End Get
    End Property

    'Server port
    Public ReadOnly Property ServerPort As Integer
        Get

            Return ServerPortIntegerPM

        End Get
    End Property

    'Server SSL port
    Public ReadOnly Property ServerSSLPort As Integer
        Get

            Return ServerSSLPortIntegerPM

        End Get
    End Property

    'Server SSL enabled
    Public ReadOnly Property ServerSSLEnabled As Boolean
        Get

            Return ServerSSLEnabledBooleanPM

        End Get
    End Property

    'Server timout (seconds)
    Public ReadOnly Property ServerTimeoutSeconds As Integer
        Get

            Return ServerTimeoutSecondsIntegerPM

        End Get
    End Property

    'Client host (as derived from environment == updated)
    Public ReadOnly Property ClientIPHost As IPHostEntry
        Get

            Return Dns.GetHostEntry("")

        End Get
    End Property

    'Client name
    Public ReadOnly Property ClientName As String
        Get

            Return Dns.GetHostEntry("").HostName

        End Get
    End Property

    'Client IP address
    Public ReadOnly Property ClientIPAddress As IPAddress
        Get

            Return Dns.GetHostEntry("").AddressList(0)

        End Get
    End Property

    'Client username
    Public ReadOnly Property ClientUsername As String
        Get

            Return ApplicationInfoF.ClientUsername

        End Get
    End Property

    'Client password
    Public ReadOnly Property ClientPassword As String
        Get

            Return ClientPasswordStringPM

        End Get
    End Property

    'Client entity
    Public ReadOnly Property ClientEntity As String
        Get

            Return ApplicationInfoF.ClientEntity

        End Get
    End Property

    'Server connection handle
    Public ReadOnly Property ServerConnectionHandle As String
        Get

            Return ServerConnectionHandleStringPM

        End Get
    End Property

    'Listener port
    Public ReadOnly Property ListenerPort As Integer
        Get

            Return ListenerPortIntegerPM

        End Get
    End Property

    'Persist state
    Public Property PersistState As Boolean
        Get

            Return PersistStateBooleanPM

        End Get
        Set(value As Boolean)

            'Set value
            PersistStateBooleanPM = value

        End Set
    End Property

    'Debug mode
    Public Property DebugMode As Boolean
        Get

            'Return value
            Return DebugModeBooleanPM

        End Get
        Set(value As Boolean)

            'Set value
            DebugModeBooleanPM = value

        End Set
    End Property

#End Region

#Region "Overloaded Methods"

    'Initialize
    Public Sub ServerInitialize(ByVal ServerIPHostEntry_IN As IPHostEntry,
                                    ByVal ServerPortInteger_IN As Integer,
                                    ByVal ServerTimeoutSecondsInteger_IN As Integer)

        'Initialize without SSL
        ServerInitialize(ServerIPHostEntry_IN, ServerPortInteger_IN, 0, False, ServerTimeoutSecondsInteger_IN)

    End Sub 'ServerInitialize

    'Initialize
    Public Sub ServerInitialize(ByVal ServerAddressString_IN As String,
                                    ByVal ServerPortInteger_IN As Integer,
                                    ByVal ServerTimeoutSecondsInteger_IN As Integer)

        'Initialize without SSL
        ServerInitialize(ServerAddressString_IN, ServerPortInteger_IN, 0, False, ServerTimeoutSecondsInteger_IN)

    End Sub 'ServerInitialize

    'Initialize
    Public Sub ServerInitialize(ByVal ServerAddressString_IN As String,
                                    ByVal ServerPortInteger_IN As Integer,
                                    ByVal ServerSSLPortInteger_IN As Integer,
                                    ByVal ServerSSLEnabledBoolean_IN As Boolean,
                                    ByVal ServerTimeoutSecondsInteger_IN As Integer)

        'Allow host entry creation to fail - failure is caught when connecting
        Try

            TraceSourceF.TraceEvent(TraceEventType.Information, 100, "Starting")

            'Check for IPV4
            If ServerAddressString_IN.IndexOf(".") > 0 Then

                'Parse addresses
                Dim IPV4ByteA() As Byte        'IP address byte array

                TraceSourceF.TraceEvent(TraceEventType.Verbose, 101, "Using IPV4 address")

                Dim IPV4StringA() As String = Split(ServerAddressString_IN, DELIMITER_VERSION)        'Array of address numbers
                Dim IPV4InvalidBoolean As Boolean = False        'Address number not parsed

                'Check for 4 parameters
                If UBound(IPV4StringA) <> 3 Then

                    'No changes
                Else

                    'Create byte array
                    ReDim IPV4ByteA(3)

                    'Go through each element
                    Dim IPIndexInteger As Integer

                    'Parse address
                    For IPIndexInteger = 0 To 3

                        'Parse each number
                        If Not Byte.TryParse(IPV4StringA(IPIndexInteger), IPV4ByteA(IPIndexInteger)) Then

                            'Not a number
                            IPV4InvalidBoolean = True

                        End If 'Parse each number
                        TraceSourceF.TraceEvent(TraceEventType.Verbose, 102, "IPV4 " & IPV4ByteA(IPIndexInteger).ToString)

                    Next IPIndexInteger

                    'Check for valid address
                    If Not IPV4InvalidBoolean Then

                        'Convert address
                        Dim ServerIPAddressIN As IPAddress = New IPAddress(IPV4ByteA)
                        Try

                            ServerIPHostEntryPM = Dns.GetHostEntry(ServerIPAddressIN)

                        Catch SE As SocketException

                            'No host entry
                            ServerIPHostEntryPM = Nothing

                        Catch E As Exception

                            Throw

                        End Try
                        ServerIPAddressPM = ServerIPAddressIN

                        TraceSourceF.TraceEvent(TraceEventType.Verbose, 103, "IPV4 " & ServerName & ", Address " & ServerIPAddress.ToString)

                    End If 'Check for valid address

                End If 'Check for 4 parameters

            ElseIf ServerAddressString_IN.IndexOf(":") > 0 Then

                'IPV6 address
                Dim IPV6ByteA() As Byte        'IP address byte array
                Dim IPArrayIndexInteger As Integer        'IP address byte index

                TraceSourceF.TraceEvent(TraceEventType.Verbose, 106, "Using IPV6 address")

                Dim IPV6StringA() As String = Split(ServerAddressString_IN, ":")        'Array of address numbers
                Dim IPArrayCountInteger As Integer = UBound(IPV6StringA)                   'Upper bound of address numbers

                'Parse numbers
                Dim IPV6UShortA(IPArrayCountInteger) As UInt16        'IP address ushort array
                For IPIndexInteger As Integer = 0 To IPArrayCountInteger

                    'Parse number
                    IPV6UShortA(IPIndexInteger) = Convert.ToUInt16(IPV6StringA(IPIndexInteger), 16)

                Next IPIndexInteger

                'Store as byte array
                ReDim IPV6ByteA((IPArrayCountInteger + 1) * 2 - 1)
                For IPIndexInteger As Integer = 0 To IPArrayCountInteger

                    'Store index in byte array
                    IPArrayIndexInteger = IPIndexInteger * 2

                    'Fill in high byte
                    IPV6ByteA(IPArrayIndexInteger) = CByte((IPV6UShortA(IPIndexInteger) And &HFF00US) >> 8)

                    'Fill in low byte
                    IPV6ByteA(IPArrayIndexInteger + 1) = CByte(IPV6UShortA(IPIndexInteger) And &HFFUS)

                Next IPIndexInteger

                'Convert address
                Dim ServerIPAddressIN As IPAddress = New IPAddress(IPV6ByteA)
                Try

                    ServerIPHostEntryPM = Dns.GetHostEntry(ServerIPAddressIN)

                Catch SE As SocketException

                    'No host entry
                    ServerIPHostEntryPM = Nothing

                Catch E As Exception

                    Throw

                End Try
                ServerIPAddressPM = ServerIPAddressIN

                TraceSourceF.TraceEvent(TraceEventType.Verbose, 108, "IPV6 " & ServerName & ", Address " & ServerIPAddress.ToString)

            End If 'Check for IPV4

            'Check for host entry not set
            If ServerIPHost Is Nothing Then

                TraceSourceF.TraceEvent(TraceEventType.Warning, 110, "Not converted, setting host from name " & ServerAddressString_IN)

                'Use server name
                Try

                    'Use first address from server name
                    ServerIPHostEntryPM = Dns.GetHostEntry(ServerAddressString_IN)
                    ServerIPAddressPM = ServerIPHost.AddressList(ServerIPHostEntryIndexIntegerM)

                Catch SE As SocketException

                    'No entries
                    ServerIPHostEntryPM = Nothing

                Catch E As Exception

                    Throw

                End Try

                TraceSourceF.TraceEvent(TraceEventType.Verbose, 112, "Named " & ServerName & ", Address " & ServerIPAddress.ToString)

            End If 'Check for host entry not set

            'Initialize general
            ServerInitialize(ServerIPHost, ServerPortInteger_IN, ServerSSLPortInteger_IN, ServerSSLEnabledBoolean_IN, ServerTimeoutSecondsInteger_IN)

        Catch E As Exception

            TraceSourceF.TraceException(115, E)

            'Set to bad
            ServerIPHostEntryPM = Nothing

            'Unable to init
            Throw New MedicsCommunicationInitializationFailureException("Cannot resolve host address", E)

        End Try

    End Sub 'Sub ServerInitialize

#End Region

#Region "Methods-Public"


    'Check if server connection is still valid
    Public Function IsServerConnectionValid() As Boolean

        Try

            TraceSourceF.TraceEvent(TraceEventType.Information, 0, "Starting")

            'Check already disconnected
            If ServerSocketM Is Nothing Then

                'Not connected
                Return False

            End If 'Check already disconnected

            'Check for connected
            Return ServerSocketM.Connected

        Catch E As Exception

            Throw New MedicsCommunicationException("Cannot check server connection", E)

        End Try

    End Function 'IsServerConnectionValid

    'Close connection with server
    Public Sub ServerDisconnect()

        'Check for server connected
        If ServerSocketM IsNot Nothing Then

            Try

                TraceSourceF.TraceEvent(TraceEventType.Information, 0, "Starting")

                'Close stream
                If ServerStreamM IsNot Nothing Then

                    ServerStreamM.Close()

                End If 'Close stream

                'Shutdown
                ServerSocketM.Shutdown(SocketShutdown.Both)

                'Disconnect
                Try

                    'Disconnect socket
                    ServerSocketM.Disconnect(True)

                Catch E1 As PlatformNotSupportedException

                    'Disconnect is not supported
                End Try

                'Close connection
                If ServerStreamM IsNot Nothing Then ServerStreamM.Dispose()
                ServerSocketM.Close()

                'For next connection
                ServerStreamM = Nothing
                ServerSocketM = Nothing
                ServerIPHostEntryIndexIntegerM = 0

                'Recreate a socket for next receive
                ServerSocketCreate()

            Catch SE As SocketException

                'Check for not connected
                Select Case SE.ErrorCode
                    Case SocketError.NotConnected

                        'Already disconnected
                    Case Else

                        'Other explanation
                        Throw New MedicsCommunicationConnectionFailureException("Socket error disconnecting from server: " & SE.ErrorCode.ToString, SE)

                End Select 'Check for not connected

            Catch E As Exception

                Throw New MedicsCommunicationConnectionFailureException("Error disconnecting from server", E)

            End Try

        End If 'Check for server connected

        'Indicate disconnected
        ServerSocketStateM = SocketStateEnum.Disconnected

    End Sub 'ServerDisconnect

    'Initialize client
    Public Sub ClientInitialize(ByVal ClientUsernameString_IN As String,
                                    ByVal ClientPasswordString_IN As String,
                                    ByVal ClientEntityString_IN As String)

        TraceSourceF.TraceEvent(TraceEventType.Information, 0, "Starting")

        'Store name
        ApplicationInfoF.ClientUsername = ClientUsernameString_IN

        'Store password
        ClientPasswordStringPM = ClientPasswordString_IN

        'Store entity
        ApplicationInfoF.ClientEntity = ClientEntityString_IN

    End Sub 'ClientInitialize

    'Initialize client
    Public Sub ClientInitialize(ByVal ClientUsernameString_IN As String,
                                    ByVal ClientPasswordString_IN As String,
                                    ByVal ClientEntityString_IN As String,
                                    ByVal ServerConnectionHandleString_IN As String)

        TraceSourceF.TraceEvent(TraceEventType.Information, 0, "Starting")

        'Store name
        ApplicationInfoF.ClientUsername = ClientUsernameString_IN

        'Store password
        ClientPasswordStringPM = ClientPasswordString_IN

        'Store entity
        ApplicationInfoF.ClientEntity = ClientEntityString_IN

        'Store connection handle
        ServerConnectionHandleStringPM = ServerConnectionHandleString_IN

    End Sub 'ClientInitialize

    Public Sub ListenerDisconnect()

        If ListenerSocketM IsNot Nothing Then
            Try

                TraceSourceF.TraceEvent(TraceEventType.Information, 0, "Starting")

                'Close socket
                ListenerSocketM.Shutdown(SocketShutdown.Both)

                'Disconnect
                ListenerSocketM.Disconnect(reuseSocket:=True)

            Catch E As Exception

                'Unable to close - will be recreated
            End Try

            'Release the port and the pending accept, recreate a socket for next receive
            ListenerSocketM.Close()
            ListenerSocketM = Nothing

        End If

    End Sub

    Public Sub ListenerSocketCreate(ByVal ListenerPortStartInteger_IN As Integer,
                                        ByVal ListenerPortRangeInteger_IN As Integer)

        TraceSourceF.TraceEvent(TraceEventType.Information, 0, "Starting")

        Dim ListenerIPAddress As IPAddress        'Listener address in use

        'Go through port list
        Dim ListenerPortEndInteger As Integer = ListenerPortStartInteger_IN + ListenerPortRangeInteger_IN

        'Check for range less than or equal to 0
        If ListenerPortEndInteger <= ListenerPortStartInteger_IN Then

            'Set to 30 past start
            ListenerPortEndInteger = ListenerPortStartInteger_IN + 30
        End If 'Check for range less than or equal to 0

        ListenerSocketM = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        ListenerSocketM.ExclusiveAddressUse = True

        'Await listening on local address and specific port number
        Dim ListenerIPEndPoint As IPEndPoint

        Dim ListenerPortInteger As Integer
        Dim ListenerIPAddressA() As IPAddress = Dns.GetHostAddresses("")        'Local addresses
        Dim ListenerIPAddressIndexInteger As Integer = 0        'Local address index
        ListenerIPAddress = ListenerIPAddressA(ListenerIPAddressIndexInteger)

        ListenerPortIntegerPM = 0
        ListenerPortInteger = ListenerPortStartInteger_IN
        Do While ListenerPortInteger <= ListenerPortEndInteger

            Try

                'Recreate socket
                ListenerSocketM.Close()
                ListenerSocketM = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
                ListenerSocketM.ExclusiveAddressUse = True

                'IPV4 socket - other addresses are not supported
                If ListenerIPAddress.AddressFamily <> AddressFamily.InterNetwork Then Throw New NotSupportedException()
                ListenerIPEndPoint = New IPEndPoint(ListenerIPAddress, ListenerPortInteger)

                ListenerSocketM.Bind(ListenerIPEndPoint)

                ListenerSocketM.Listen(100)
                ListenerSocketM.BeginAccept(New AsyncCallback(AddressOf ListenerAcceptCallback), 0)

                ListenerPortIntegerPM = ListenerPortInteger

                'Listening
                Exit Sub

            Catch NSE As NotSupportedException

                'Try next local address
                ListenerIPAddressIndexInteger += 1
                If ListenerIPAddressIndexInteger <= UBound(ListenerIPAddressA) Then

                    ListenerIPAddress = ListenerIPAddressA(ListenerIPAddressIndexInteger)

                Else

                    Throw New MedicsCommunicationInitializationFailureException("Protocol not supported binding lister socket", NSE)

                End If 'Check for another address

            Catch SE As SocketException

                'Check for address in use
                Select Case SE.ErrorCode

                    Case SocketError.AddressAlreadyInUse

                        'Try next port
                        ListenerSocketM.Close()
                        ListenerPortInteger += 1

                    Case Else

                        Throw New MedicsCommunicationInitializationFailureException("Socket error binding listener socket: " & SE.ErrorCode.ToString, SE)

                End Select 'Check for address in use

            Catch E As Exception

                Throw New MedicsCommunicationInitializationFailureException("Cannot bind listener socket", E)

            End Try

        Loop 'Check current port > range

        Throw New MedicsCommunicationConnectionFailureException("Cannot create listener socket in provided port range")

    End Sub 'ListenerSocketCreate

    Public Overloads Function ServerLogon(ByVal ProductCodeString_IN As String,
                        ByVal Version_IN As Version,
                        ByVal VersionMode_IN As VersionModeEnum,
                        ByVal AddLogonHandleBoolean_IN As Boolean) As LogonStatusClass

        Return ServerLogon(ApplicationInfoF.ClientUsername, ClientPasswordStringPM, ApplicationInfoF.ClientEntity, ProductCodeString_IN, Version_IN, VersionMode_IN, AddLogonHandleBoolean_IN)

    End Function


#End Region

#Region "Methods-Private"

    Public Overloads Function ServerLogon(ByVal UsernameString_IN As String,
                            ByVal PasswordString_IN As String,
                            ByVal EntityString_IN As String,
                            ByVal ProductCodeString_IN As String,
                            ByVal Version_IN As Version,
                            ByVal VersionMode_IN As VersionModeEnum,
                            ByVal AddLogonHandleBoolean_IN As Boolean) As LogonStatusClass

        TraceSourceF.TraceEvent(TraceEventType.Information, 200, "Starting")

        Dim LogonStatus As New LogonStatusClass

        With LogonStatus

            Try

                'Set password
                Me.ClientPasswordStringPM = PasswordString_IN

                'Set entity and product
                With ApplicationInfoF
                    .ApplicationProductCode = ProductCodeString_IN
                    .ApplicationVersion = Version_IN
                    .ClientUsername = UsernameString_IN
                    .ClientEntity = EntityString_IN

                End With 'ApplicationInfoF

                'Set version option
                Dim ClientVersionString As String = ""        'Client version string

                'Check for normal check
                Select Case VersionMode_IN
                    Case VersionModeEnum.Normal

                        'Verify in normal mode - ensure client version
                        'is at least equal to maintained version.
                        ClientVersionString = Version_IN.Major.ToString & DELIMITER_VERSION &
                            Version_IN.Minor.ToString & DELIMITER_VERSION &
                                Version_IN.Build.ToString

                    Case VersionModeEnum.NoVersionCheck

                        'Do not check version - allow any version
                        'including revision and release.
                        ClientVersionString = ""

                    Case VersionModeEnum.ForceUpdate

                        'Force the client version to be lower than any
                        'maintained version - ensures update
                        ClientVersionString = "0.0.0"

                    Case Else

                        'Set default as no version check
                        ClientVersionString = ""

                End Select 'Check for normal check

                'Build logon string
                Dim LogonString As String        'Completed logon string 
                Dim LogonData As String        'Response data
                Dim ConnectionHandleString As String        'Connection handle
                Dim AddHandleString As String        'Parameters
                Dim LogonInfoString As String        'First response element
                Dim AddHandleData As String        'Add handle response
                Dim UserCountString As String  'User count response

                'Set username, password, entity, port, version #
                LogonString = "|GETP|USERCODE|" & UsernameString_IN & vbTab & PasswordString_IN & vbTab & EntityString_IN & vbTab & ProductCodeString_IN & ApplicationInfoF.ApplicationVersion.ToString & "|" & ListenerPort.ToString & "|" & ClientVersionString
                TraceSourceF.TraceEvent(TraceEventType.Verbose, 201, LogonString.Replace(vbTab & PasswordString_IN & vbTab, vbTab & "****" & vbTab))

                'Send logon string
                LogonData = GetDataString(LogonString)

                'Split string
                LogonInfoString = CommonCodeClass.StringElement(LogonData, "|", 0)

                'Check logon string
                If LogonInfoString <> "" Then

                    ConnectionHandleString = CommonCodeClass.StringElement(LogonInfoString, ":", 0)     'Connection handle

                    'Check for numeric
                    If IsNumeric(ConnectionHandleString) Then

                        UserCountString = CommonCodeClass.StringElement(LogonInfoString, ":", 13)     'User count response

                        Select Case UserCountString

                            'Check count
                            Case "USERCNT-0"

                                'Exceeded user count
                                If AddLogonHandleBoolean_IN Then

                                    'Add logon handle
                                    AddHandleString = "|SET|ADDHNDL|"
                                    AddHandleData = GetDataString(AddHandleString)
                                    .LogonSuccess = True

                                Else
                                    'No logon handle
                                    .LogonSuccess = False
                                    .UserCountExceeded = True
                                    .LogonMessage = "User count exceeded"

                                End If 'Check no login handle

                            Case "USERCNT-", ""

                                .LogonSuccess = True

                            Case "USERCNT-1"

                                'Logged on at other locations
                                .LogonSuccess = True
                                .AskToLogoffOtherLocations = True

                            Case Else

                                'Invalid user count
                                .LogonSuccess = False
                                .UserCountExceeded = True
                                .InvalidUsercountFormat = True
                                .LogonMessage = "Unknown user count response"

                        End Select 'Check count


                        'Check for success logon
                        If .LogonSuccess Then

                            'Yes - store and split
                            ServerConnectionHandleStringPM = ConnectionHandleString        'Connection handle
                            .TelnetUsername = CommonCodeClass.StringElement(LogonInfoString, ":", 1)     'Telnet username
                            .TelnetPassword = CommonCodeClass.StringElement(LogonInfoString, ":", 2)     'Telnet password
                            .License = CommonCodeClass.StringElement(LogonInfoString, ":", 3)     'License
                            .ServerOS = CommonCodeClass.StringElement(LogonInfoString, ":", 6)     'GT.M vs. Cache'
                            .InvokeCommunication = CommonCodeClass.StringElement(LogonInfoString, ":", 5)     'Invoke communication
                            .LogonMessage = CommonCodeClass.StringElement(LogonData, "|", 1)
                            .UpdateFilename = CommonCodeClass.StringElement(LogonData, "|", 2)

                            'Format server version
                            Dim ServerVersionString As String = CommonCodeClass.StringElement(LogonInfoString, ":", 4)        'Server version string
                            ServerVersionString = Replace(ServerVersionString, "SERVER=", "", 1, 1, CompareMethod.Text)
                            ServerVersionString = Replace(ServerVersionString, "æ", ":")
                            .ServerVersion = ServerVersionString

                        End If 'Check for success

                    Else

                        'Failed logon
                        .LogonSuccess = False
                        .InvalidUsercountFormat = True
                        .LogonMessage = "Cannot log in"
                        TraceSourceF.TraceEvent(TraceEventType.Warning, 210, .LogonMessage)

                    End If 'Check for numeric

                Else

                    .LogonSuccess = False
                    .LogonMessage = "Missing logon response from server"
                    TraceSourceF.TraceEvent(TraceEventType.Warning, 211, .LogonMessage)

                End If  'Check logon string

            Catch E As Exception

                .LogonSuccess = False
                .LogonMessage = "Error: " & E.Message
                TraceSourceF.TraceException(215, E)

            End Try 'Log on

            'Trace failures
            If Not .LogonSuccess Then

                TraceSourceF.TraceEvent(TraceEventType.Warning, 212, .LogonMessage)

            End If 'Trace failures

        End With 'Logon status

        'Return status
        Return LogonStatus

    End Function 'ServerLogon
    Public Sub ServerLogoff()

        TraceSourceF.TraceEvent(TraceEventType.Information, 0, "Starting")

        'Send message
        Dim LogoffString As String = "|GET|LOGOFF"
        Dim LogoffData As String = GetDataString(LogoffString)

    End Sub 'ServerLogoff


#End Region

#Region "Communication-General-Methods-Public"

    'Communication - string - retrieve
    Public Function GetDataString(ByVal RequestString_IN As String) As String

        Return GetDataString(RequestString_IN, ServerConnectionHandleStringPM, False)

    End Function 'GetDataString

    'Communication - string - retrieve
    Public Function GetDataString(ByVal RequestString_IN As String, ByVal ShowErrorDialogBoolean_IN As Boolean) As String

        Return GetDataString(RequestString_IN, ServerConnectionHandleStringPM, ShowErrorDialogBoolean_IN)

    End Function 'GetDataString

    'Communication - string - retrieve
    Public Function GetDataString(ByVal RequestString_IN As String, ByVal RequestHandleString_IN As String) As String

        Return GetDataString(RequestString_IN, RequestHandleString_IN, False)

    End Function 'GetDataString

    'Communication - string - retrieve
    Public Function GetDataString(ByVal RequestString_IN As String, ByVal RequestHandleString_IN As String, ByVal ShowErrorDialogBoolean_IN As Boolean) As String

        'Handle closed server connection

        TraceSourceF.TraceEvent(TraceEventType.Information, 300, "Starting")

        Dim LengthAddString As String = RequestLengthAdd(RequestPersistSet(RequestString_IN, RequestHandleString_IN), 0)

        ServerSocketCreate()

        'Ensure connection has been made before any reads or writes
        ServerConnect()

        'Send text to server, then continue receiving until all is received
        Dim ReceiveString As String = ""        'Full string to return
        Dim ReconnectBooleanM As Boolean = False        'Reconnect needed
        Dim SendLastRetryBoolean As Boolean = False        'Last send was retry
        Dim ReceiveLastRetryBoolean As Boolean = False        'Last receive was retry

        'Count of total string
        Dim ReceiveCountInteger As Integer        'Count of received characters

        'Retry connection closed
        Do
            Try

                'Check for reconnect needed on previous pass
                If ReconnectBooleanM Then

                    'Yes - resend
                    TraceSourceF.TraceEvent(TraceEventType.Verbose, 301, "Reconnecting")

                    'Disconnect
                    ServerDisconnect()

                    'Reconnect
                    ServerConnect()

                    'No reconnect this time
                    ReconnectBooleanM = False

                End If 'Check for reconnect needed on previous pass

                'Send
                Dim SendTraceString As String = "Sending " & LengthAddString        'Request without password
                If Not String.IsNullOrEmpty(ClientPasswordStringPM) Then

                    SendTraceString = SendTraceString.Replace(vbTab & ClientPasswordStringPM & vbTab, vbTab & "****" & vbTab)

                End If 'Hide password
                TraceSourceF.TraceEvent(TraceEventType.Verbose, 303, SendTraceString)
                StreamSend(ServerStreamM, LengthAddString)

                'Retrieve
                'Receive row size
                'Note that row length can be up to 7 bytes
                ReceiveCountInteger = StreamReceiveRowLengthNormal(ServerStreamM)
                TraceSourceF.TraceEvent(TraceEventType.Verbose, 304, "Row length " & ReceiveCountInteger.ToString)

                'Receive response
                StreamReceive(ServerStreamM, ReceiveCountInteger)

                'Retrieve and format response
                ReceiveString = Text.Encoding.Default.GetString(ReceiveBufferByteAM, 0, ReceiveCountInteger)

                'Loop till end row
                Do

                    'Receive row size
                    ReceiveCountInteger = StreamReceiveRowLengthNormal(ServerStreamM)
                    TraceSourceF.TraceEvent(TraceEventType.Verbose, 305, "Loop - Row Length " & ReceiveCountInteger.ToString)

                    'Check for at least 5 characters
                    If ReceiveCountInteger >= CommonCodeClass.DATABASE_ROW_STATUS_LENGTH Then

                        'Receive response
                        StreamReceive(ServerStreamM, ReceiveCountInteger)

                        'Check for ending 5 bytes
                        If (
                            ReceiveBufferByteAM(0) = BYTE_DATABASE_DELIMITER_COMMAND AndAlso
                            ReceiveBufferByteAM(1) = BYTE_DATABASE_TEXT_END1 AndAlso
                            ReceiveBufferByteAM(2) = BYTE_DATABASE_TEXT_END2 AndAlso
                            ReceiveBufferByteAM(3) = BYTE_DATABASE_TEXT_END3 AndAlso
                            ReceiveBufferByteAM(4) = BYTE_DATABASE_DELIMITER_COMMAND
                        ) Then

                            'Exit row loop
                            Exit Do

                        ElseIf (
                            ReceiveBufferByteAM(0) = BYTE_DATABASE_DELIMITER_COMMAND AndAlso
                            ReceiveBufferByteAM(1) = BYTE_DATABASE_TEXT_OK1 AndAlso
                            ReceiveBufferByteAM(2) = BYTE_DATABASE_TEXT_OK2 AndAlso
                            ReceiveBufferByteAM(3) = BYTE_DATABASE_DELIMITER_COMMAND AndAlso
                            ReceiveBufferByteAM(4) = BYTE_DATABASE_DELIMITER_COMMAND
                        ) Then

                            'Check for invalid row start
                        Else

                            'Trace it
                            Dim NotEndString As String = "Next row not end"
                            TraceSourceF.TraceEvent(TraceEventType.Error, 310, NotEndString)
                            Throw New MedicsCommunicationMissingEndException(NotEndString)

                        End If ' Check for invalid row start

                    Else

                        'Trace it
                        Dim InvalidLengthString As String = "Invalid length on end row"
                        TraceSourceF.TraceEvent(TraceEventType.Error, 311, InvalidLengthString)
                        Throw New MedicsCommunicationMissingEndException(InvalidLengthString)

                    End If 'Check for at least five characters

                    'Receive is ok
                    SendLastRetryBoolean = False

                Loop 'Loop till end row

                'End row received
                Exit Do

            Catch MCCCE As MedicsCommunicationConnectionClosedException

                'Check for broken connection
                'Server currently reconnects automatically - retried once, as a network failure
                If SendLastRetryBoolean Then Throw
                ReconnectBooleanM = True
                SendLastRetryBoolean = True

            Catch MCNFE As MedicsCommunicationNetworkFailureException

                'Provide backstop just in case
                'Were here too long before
                If SendLastRetryBoolean Then

                    'Last send was retry
                    TraceSourceF.TraceException(315, MCNFE)
                    Throw

                Else

                    'First retry - set next flag
                    ReconnectBooleanM = True

                    'Was a retry
                    SendLastRetryBoolean = True

                End If 'Last send was retry

            Catch MCE As MedicsCommunicationException

                TraceSourceF.TraceException(316, MCE)
                Throw

            Catch SE As SocketException

                'Check for connection aborted
                Select Case SE.ErrorCode

                    Case SocketError.ConnectionAborted

                        'Reconnect before resent
                        ReconnectBooleanM = True

                    Case Else

                        TraceSourceF.TraceException(317, SE)
                        Throw New MedicsCommunicationConnectionFailureException("Socket error sending / receiving string", SE)

                End Select 'Check for connection aborted

            Catch E As Exception

                TraceSourceF.TraceException(330, E)
                Throw New MedicsCommunicationCommunicationFailureException("Error sending / receiving string", E)

            End Try
        Loop 'Retry connection closed

        'Check for no error
        If ReceiveString.StartsWith(CommonCodeClass.DATABASE_ROW_STATUS_OK) Then

            'Check for error
            If ReceiveString.Substring(CommonCodeClass.DATABASE_ROW_STATUS_LENGTH).StartsWith(ERROR_TRIGGER_TEXT) Then

                'Throw new exception of server error
                Dim ErrorString As String = ReceiveString.Substring(ERROR_TEXT_START)        'Error portion
                TraceSourceF.TraceEvent(TraceEventType.Error, 318, ErrorString)
                Throw New MedicsCommunicationServerException(ErrorString)

            End If 'Check for error

            'Return response after beginning status
            Return ReceiveString.Substring(CommonCodeClass.DATABASE_ROW_STATUS_LENGTH)


        End If 'Check for beginning status

        'Missing beginning status
        Dim MissingStatusString As String = "Missing beginning status"
        TraceSourceF.TraceEvent(TraceEventType.Error, 319, MissingStatusString)
        Throw New MedicsCommunicationMissingBeginningException(MissingStatusString)

    End Function 'GetDataString

    'Communication - byte array - retrieve
    Public Function GetDataBytes(ByVal RequestString_IN As String) As Byte()

        Return GetDataBytes(RequestString_IN, ServerConnectionHandleStringPM, False)

    End Function 'GetDataBytes

    'Communication - byte array - retrieve
    Public Function GetDataBytes(ByVal RequestString_IN As String, ByVal ShowErrorDialogBoolean_IN As Boolean) As Byte()

        Return GetDataBytes(RequestString_IN, ServerConnectionHandleStringPM, ShowErrorDialogBoolean_IN)

    End Function 'GetDataBytes

    'Communication - byte array - retrieve
    Public Function GetDataBytes(ByVal RequestString_IN As String, ByVal RequestHandleString_IN As String) As Byte()

        Return GetDataBytes(RequestString_IN, RequestHandleString_IN, False)

    End Function 'GetDataBytes

    'Communication - byte array - retrieve
    Public Function GetDataBytes(ByVal RequestString_IN As String, ByVal RequestHandleString_IN As String, ByVal ShowErrorDialogBoolean_IN As Boolean) As Byte()

        TraceSourceF.TraceEvent(TraceEventType.Information, 400, "Starting")

        Dim LengthAddString As String = RequestLengthAdd(RequestPersistSet(RequestString_IN, RequestHandleString_IN), 0)

        ServerSocketCreate()

        ServerConnect()

        'Send text to server, then continue receiving until all is received
        Dim ReceiveBufferByteA(-1) As Byte        'Full byte array minus ending |END| to return
        Dim ReconnectBooleanM As Boolean = False        'Reconnect needed
        Dim SendLastRetryBoolean As Boolean = False        'Last send was retry
        Dim ReceiveLastRetryBoolean As Boolean = False        'Last receive was retry

        'Count of total string
        Dim ReceiveCountInteger As Integer        'Count of received characters

        'Retry connection closed
        Do
            Try

                'Check for reconnect needed on previous pass
                If ReconnectBooleanM Then

                    ServerDisconnect()

                    'Reconnect
                    ServerConnect()

                    'No reconnect this time
                    ReconnectBooleanM = False

                End If 'Check for reconnect needed on previous pass

                'Send
                StreamSend(ServerStreamM, LengthAddString)

                'Retrieve
                'Receive row size
                'Note that row length can be up to 9999999 bytes
                ReceiveCountInteger = StreamReceiveRowLengthNormal(ServerStreamM)

                'Receive response
                StreamReceive(ServerStreamM, ReceiveCountInteger)

                'Retrieve and format response
                ReDim ReceiveBufferByteA(ReceiveCountInteger - 1)

                Array.ConstrainedCopy(ReceiveBufferByteAM, 0, ReceiveBufferByteA, 0, ReceiveCountInteger)

                'Loop till end row
                Do

                    'Receive row size
                    ReceiveCountInteger = StreamReceiveRowLengthNormal(ServerStreamM)

                    'Check for at least 5 characters
                    If ReceiveCountInteger >= CommonCodeClass.DATABASE_ROW_STATUS_LENGTH Then

                        'Receive response
                        StreamReceive(ServerStreamM, ReceiveCountInteger)

                        'Check for ending 5 bytes
                        If (
                            ReceiveBufferByteAM(0) = BYTE_DATABASE_DELIMITER_COMMAND AndAlso
                            ReceiveBufferByteAM(1) = BYTE_DATABASE_TEXT_END1 AndAlso
                            ReceiveBufferByteAM(2) = BYTE_DATABASE_TEXT_END2 AndAlso
                            ReceiveBufferByteAM(3) = BYTE_DATABASE_TEXT_END3 AndAlso
                            ReceiveBufferByteAM(4) = BYTE_DATABASE_DELIMITER_COMMAND
                        ) Then

                            'Exit row loop
                            Exit Do

                        ElseIf (
                            ReceiveBufferByteAM(0) = BYTE_DATABASE_DELIMITER_COMMAND AndAlso
                            ReceiveBufferByteAM(1) = BYTE_DATABASE_TEXT_OK1 AndAlso
                            ReceiveBufferByteAM(2) = BYTE_DATABASE_TEXT_OK2 AndAlso
                            ReceiveBufferByteAM(3) = BYTE_DATABASE_DELIMITER_COMMAND AndAlso
                            ReceiveBufferByteAM(4) = BYTE_DATABASE_DELIMITER_COMMAND
                        ) Then

                        Else

                            'Trace it
                            Dim NotEndString As String = "Next row not end"
                            TraceSourceF.TraceEvent(TraceEventType.Error, 410, NotEndString)
                            Throw New MedicsCommunicationMissingEndException(NotEndString)

                        End If ' Check for invalid row start

                    Else

                        'Trace it
                        Dim InvalidLengthString As String = "Invalid length on end row"
                        TraceSourceF.TraceEvent(TraceEventType.Error, 411, InvalidLengthString)
                        Throw New MedicsCommunicationMissingEndException(InvalidLengthString)

                    End If 'Check for at least five characters

                    'Receive is ok
                    SendLastRetryBoolean = False

                Loop 'Loop till end row

                'End row received
                Exit Do

            Catch MCCCE As MedicsCommunicationConnectionClosedException

                'Check for broken connection
                'Server currently reconnects automatically - retried once, as a network failure
                If SendLastRetryBoolean Then Throw
                ReconnectBooleanM = True
                SendLastRetryBoolean = True

            Catch MCNFE As MedicsCommunicationNetworkFailureException

                'Provide backstop just in case
                'Were here too long before
                If SendLastRetryBoolean Then

                    'Last send was retry
                    TraceSourceF.TraceException(415, MCNFE)
                    Throw

                Else

                    'First retry - set next flag
                    ReconnectBooleanM = True

                    'Was a retry
                    SendLastRetryBoolean = True

                End If 'Last send was retry

            Catch MCE As MedicsCommunicationException

                TraceSourceF.TraceException(416, MCE)
                Throw

            Catch SE As SocketException

                'Check for connection aborted
                Select Case SE.ErrorCode

                    Case SocketError.ConnectionAborted

                        'Reconnect before resent
                        ReconnectBooleanM = True

                    Case Else

                        TraceSourceF.TraceException(417, SE)
                        Throw New MedicsCommunicationConnectionFailureException("Socket error sending / receiving string", SE)

                End Select 'Check for connection aborted


            Catch E As Exception

                TraceSourceF.TraceException(430, E)
                Throw New MedicsCommunicationCommunicationFailureException("Error sending / receiving string", E)

            End Try
        Loop 'Retry connection closed

        'Check for no error
        If ReceiveBufferByteA(0) = BYTE_DATABASE_DELIMITER_COMMAND AndAlso
            ReceiveBufferByteA(1) = BYTE_DATABASE_TEXT_OK1 AndAlso
            ReceiveBufferByteA(2) = BYTE_DATABASE_TEXT_OK2 AndAlso
            ReceiveBufferByteA(3) = BYTE_DATABASE_DELIMITER_COMMAND AndAlso
            ReceiveBufferByteA(4) = BYTE_DATABASE_DELIMITER_COMMAND Then

            'Check for error |eror:
            If ReceiveBufferByteA.Length >= ERROR_TEXT_START AndAlso
                (ReceiveBufferByteA(5) = BYTE_DATABASE_TEXT_ERROR_UCASE_1 OrElse ReceiveBufferByteA(5) = BYTE_DATABASE_TEXT_ERROR_LCASE_1) AndAlso
                    (ReceiveBufferByteA(6) = BYTE_DATABASE_TEXT_ERROR_UCASE_2 OrElse ReceiveBufferByteA(6) = BYTE_DATABASE_TEXT_ERROR_LCASE_2) AndAlso
                        (ReceiveBufferByteA(7) = BYTE_DATABASE_TEXT_ERROR_UCASE_3 OrElse ReceiveBufferByteA(7) = BYTE_DATABASE_TEXT_ERROR_LCASE_3) AndAlso
                            (ReceiveBufferByteA(8) = BYTE_DATABASE_TEXT_ERROR_UCASE_4 OrElse ReceiveBufferByteA(8) = BYTE_DATABASE_TEXT_ERROR_LCASE_4) AndAlso
                                (ReceiveBufferByteA(9) = BYTE_DATABASE_TEXT_ERROR_UCASE_5 OrElse ReceiveBufferByteA(9) = BYTE_DATABASE_TEXT_ERROR_LCASE_5) AndAlso
                                    ReceiveBufferByteA(10) = BYTE_DATABASE_TEXT_ERROR_ALLCASE_6 Then

                'Throw new exception of server error
                Dim ErrorString As String = Text.Encoding.Default.GetString(ReceiveBufferByteA).Substring(ERROR_TEXT_START)        'Error portion
                TraceSourceF.TraceEvent(TraceEventType.Error, 418, ErrorString)
                Throw New MedicsCommunicationServerException(ErrorString)

            End If 'Check for error

            'Return response after beginning status
            Dim StartInteger As Integer = ReceiveBufferByteA.Length - CommonCodeClass.DATABASE_ROW_STATUS_LENGTH
            Dim ResponseBufferByteA(StartInteger - 1) As Byte

            Array.ConstrainedCopy(ReceiveBufferByteA, CommonCodeClass.DATABASE_ROW_STATUS_LENGTH, ResponseBufferByteA, 0, StartInteger)

            'Return response
            Return ResponseBufferByteA

        End If 'Check for beginning status

        'Missing beginning status
        Dim MissingStatusString As String = "Missing beginning status"
        TraceSourceF.TraceEvent(TraceEventType.Error, 419, MissingStatusString)
        Throw New MedicsCommunicationMissingBeginningException(MissingStatusString)

    End Function 'GetDataBytes

    'Communication - String - send
    Public Function SetDataBytes(ByVal RequestBaseString_IN As String,
                                    ByVal BinaryDataByteA_IN() As Byte,
                                    ByVal BlockSizeInteger_IN As Integer,
                                    ByVal IncludeEndRecordBoolean_IN As Boolean) As String

        Return SetDataBytes(RequestBaseString_IN,
                                    ServerConnectionHandleStringPM,
                                    False,
                                    BinaryDataByteA_IN,
                                    BlockSizeInteger_IN,
                                    IncludeEndRecordBoolean_IN)

    End Function 'SetDataBytes

    'Communication - String - send
    Public Function SetDataBytes(ByVal RequestBaseString_IN As String,
                                    ByVal ShowErrorDialogBoolean_IN As Boolean,
                                    ByVal BinaryDataByteA_IN() As Byte,
                                    ByVal BlockSizeInteger_IN As Integer,
                                    ByVal IncludeEndRecordBoolean_IN As Boolean) As String

        Return SetDataBytes(RequestBaseString_IN,
                                    ServerConnectionHandleStringPM,
                                    ShowErrorDialogBoolean_IN,
                                    BinaryDataByteA_IN,
                                    BlockSizeInteger_IN,
                                    IncludeEndRecordBoolean_IN)

    End Function 'SetDataBytes

    'Communication - String - send
    Public Function SetDataBytes(ByVal RequestBaseString_IN As String,
                                    ByVal RequestHandleString_IN As String,
                                    ByVal BinaryDataByteA_IN() As Byte,
                                    ByVal BlockSizeInteger_IN As Integer,
                                    ByVal IncludeEndRecordBoolean_IN As Boolean) As String

        Return SetDataBytes(RequestBaseString_IN,
                                    RequestHandleString_IN,
                                    False,
                                    BinaryDataByteA_IN,
                                    BlockSizeInteger_IN,
                                    IncludeEndRecordBoolean_IN)

    End Function 'SetDataBytes

    'Communication - String - send
    Public Function SetDataBytes(ByVal RequestBaseString_IN As String,
                                    ByVal RequestHandleString_IN As String,
                                    ByVal ShowErrorDialogBoolean_IN As Boolean,
                                    ByVal BinaryDataByteA_IN() As Byte,
                                    ByVal BlockSizeInteger_IN As Integer,
                                    ByVal IncludeEndRecordBoolean_IN As Boolean) As String

        'Handle closed server connection

        TraceSourceF.TraceEvent(TraceEventType.Information, 500, "Starting")

        'Setup command
        Dim CommandBaseString As String = RequestBaseString_IN
        If Not CommandBaseString.EndsWith("|") Then

            CommandBaseString += "|"

        End If 'Check for ending pipe

        'Ensure connection has been made before any reads or writes
        ServerSocketCreate()
        ServerConnect()

        'Send text to server, then continue receiving until all is received
        Dim ReceiveString As String = ""        'Full string to return
        Dim ReconnectBooleanM As Boolean = False        'Reconnect needed
        Dim SendLastRetryBoolean As Boolean = False        'Last send was retry
        Dim ReceiveLastRetryBoolean As Boolean = False        'Last receive was retry
        Dim BinaryParameterCounterInteger As Integer = 0        '# of parameters send

        'Count of total string
        Dim ReceiveCountInteger As Integer        'Count of received characters

        'Send parameters until all sent
        Dim BinaryParameterSizeInteger As Integer = BlockSizeInteger_IN

        'Sends
        Dim SendBinaryParameterByteA() As Byte        'parameter send string
        Dim SignatureString As String

        'Binary sends
        For BinaryParameterIndexInteger As Integer = 0 To BinaryDataByteA_IN.Length - 1 Step BlockSizeInteger_IN

            'Check for last
            If BinaryParameterIndexInteger + BlockSizeInteger_IN > BinaryDataByteA_IN.Length Then

                'Less
                BinaryParameterSizeInteger = BinaryDataByteA_IN.Length - BinaryParameterIndexInteger

            End If 'Check for last

            'Increment counter
            BinaryParameterCounterInteger += 1

            'Create parameter
            SignatureString = RequestLengthAdd(RequestPersistSet(CommandBaseString & BinaryParameterCounterInteger.ToString & "|", RequestHandleString_IN), BinaryParameterSizeInteger)
            SendBinaryParameterByteA = Text.Encoding.Default.GetBytes(SignatureString)

            'Create buffer with data
            Dim SendByteA(SendBinaryParameterByteA.Length + BinaryParameterSizeInteger - 1) As Byte

            'Load data
            Array.Copy(SendBinaryParameterByteA, SendByteA, SendBinaryParameterByteA.Length)
            Array.Copy(BinaryDataByteA_IN, BinaryParameterIndexInteger, SendByteA, SendBinaryParameterByteA.Length, BinaryParameterSizeInteger)

            'Send with retry until end
            Do
                Try

                    'Check if need to reconnect
                    If ReconnectBooleanM Then

                        ServerDisconnect()
                        ServerConnect()
                        ReconnectBooleanM = False

                    End If 'Check if need to reconnect

                    'Send
                    StreamSend(ServerStreamM, SendByteA)

                    'Receive row size
                    ReceiveCountInteger = StreamReceiveRowLengthNormal(ServerStreamM)

                    'Receive response
                    StreamReceive(ServerStreamM, ReceiveCountInteger)

                    'Retrieve and format response
                    ReceiveString = Text.Encoding.Default.GetString(ReceiveBufferByteAM, 0, ReceiveCountInteger)

                    'Loop till end row
                    Do

                        'Receive normal row size
                        'Note that row length can be up to 7 bytes
                        ReceiveCountInteger = StreamReceiveRowLengthNormal(ServerStreamM)

                        'Check for at least 5 characters
                        If ReceiveCountInteger >= CommonCodeClass.DATABASE_ROW_STATUS_LENGTH Then

                            'Receive response
                            StreamReceive(ServerStreamM, ReceiveCountInteger)

                            'Check for ending 5 bytes
                            If (
                                ReceiveBufferByteAM(0) = BYTE_DATABASE_DELIMITER_COMMAND AndAlso
                                ReceiveBufferByteAM(1) = BYTE_DATABASE_TEXT_END1 AndAlso
                                ReceiveBufferByteAM(2) = BYTE_DATABASE_TEXT_END2 AndAlso
                                ReceiveBufferByteAM(3) = BYTE_DATABASE_TEXT_END3 AndAlso
                                ReceiveBufferByteAM(4) = BYTE_DATABASE_DELIMITER_COMMAND
                            ) Then

                                'Exit row loop
                                Exit Do

                            ElseIf (
                                ReceiveBufferByteAM(0) = BYTE_DATABASE_DELIMITER_COMMAND AndAlso
                                ReceiveBufferByteAM(1) = BYTE_DATABASE_TEXT_OK1 AndAlso
                                ReceiveBufferByteAM(2) = BYTE_DATABASE_TEXT_OK2 AndAlso
                                ReceiveBufferByteAM(3) = BYTE_DATABASE_DELIMITER_COMMAND AndAlso
                                ReceiveBufferByteAM(4) = BYTE_DATABASE_DELIMITER_COMMAND
                            ) Then

                                'Check for invalid row start
                            Else

                                'Trace it
                                Dim NotEndString As String = "Next row not end"
                                TraceSourceF.TraceEvent(TraceEventType.Error, 510, NotEndString)
                                Throw New MedicsCommunicationMissingEndException(NotEndString)

                            End If ' Check for invalid row start

                        Else

                            'Trace it
                            Dim InvalidLengthString As String = "Invalid length on end row"
                            TraceSourceF.TraceEvent(TraceEventType.Error, 511, InvalidLengthString)
                            Throw New MedicsCommunicationMissingEndException(InvalidLengthString)

                        End If 'Check for at least five characters

                        'Receive is ok
                        SendLastRetryBoolean = False

                    Loop 'Loop till end row

                    'End row received
                    Exit Do

                Catch MCCCE As MedicsCommunicationConnectionClosedException

                    'Check for broken connection
                    'Server currently reconnects automatically - retried once, as a network failure
                    If SendLastRetryBoolean Then Throw
                    ReconnectBooleanM = True
                    SendLastRetryBoolean = True

                Catch MCNFE As MedicsCommunicationNetworkFailureException

                    'Provide backstop just in case
                    'Were here too long before
                    If SendLastRetryBoolean Then

                        'Last send was retry
                        TraceSourceF.TraceException(515, MCNFE)
                        Throw

                    Else

                        'First retry - set next flag
                        ReconnectBooleanM = True

                        'Was a retry
                        SendLastRetryBoolean = True

                    End If 'Last send was retry

                Catch MCE As MedicsCommunicationException

                    TraceSourceF.TraceException(516, MCE)
                    Throw

                Catch SE As SocketException

                    'Check for connection aborted
                    Select Case SE.ErrorCode

                        Case SocketError.ConnectionAborted

                            'Reconnect before resent
                            ReconnectBooleanM = True

                        Case Else

                            TraceSourceF.TraceException(517, SE)
                            Throw New MedicsCommunicationConnectionFailureException("Socket error sending / receiving string", SE)

                    End Select 'Check for connection aborted

                Catch E As Exception

                    TraceSourceF.TraceException(530, E)

                    Throw New MedicsCommunicationConnectionFailureException("Socket error sending / receiving string", E)

                End Try 'Retry connection closed
            Loop 'Send with retry

            'Check for no error
            If ReceiveString.StartsWith(CommonCodeClass.DATABASE_ROW_STATUS_OK) Then

                'Check for error
                If ReceiveString.Substring(CommonCodeClass.DATABASE_ROW_STATUS_LENGTH).StartsWith(ERROR_TRIGGER_TEXT) Then

                    'Throw new exception of server error
                    Dim ErrorString As String = ReceiveString.Substring(ERROR_TEXT_START)        'Error portion
                    TraceSourceF.TraceEvent(TraceEventType.Error, 518, ErrorString)
                    Throw New MedicsCommunicationServerException(ErrorString)

                End If 'Check for error

            Else

                'Missing beginning status
                Dim MissingStatusString As String = "Missing beginning status"
                TraceSourceF.TraceEvent(TraceEventType.Error, 519, MissingStatusString)
                Throw New MedicsCommunicationMissingBeginningException(MissingStatusString)

            End If 'Check no error

        Next BinaryParameterIndexInteger 'Binary sends


        'Check for END option
        If IncludeEndRecordBoolean_IN Then

            'Send end parameter
            SignatureString = RequestLengthAdd(RequestPersistSet(CommandBaseString & "END|", RequestHandleString_IN), 0)        'No length for END
            SendBinaryParameterByteA = Text.Encoding.Default.GetBytes(SignatureString)

            'Send with retry until end
            Do
                Try

                    'Check if need to reconnect
                    If ReconnectBooleanM Then

                        ServerDisconnect()
                        ServerConnect()
                        ReconnectBooleanM = False

                    End If 'Check if need to reconnect

                    'Send
                    StreamSend(ServerStreamM, SendBinaryParameterByteA)

                    'Receive row size
                    'Note that row length can be up to 7 bytes
                    ReceiveCountInteger = StreamReceiveRowLengthNormal(ServerStreamM)

                    'Receive response
                    StreamReceive(ServerStreamM, ReceiveCountInteger)

                    'Retrieve and format response
                    ReceiveString = Text.Encoding.Default.GetString(ReceiveBufferByteAM, 0, ReceiveCountInteger)

                    'Loop till end row
                    Do

                        'Receive normal row size
                        'Note that row length can be up to 7 bytes
                        ReceiveCountInteger = StreamReceiveRowLengthNormal(ServerStreamM)

                        'Check for at least 5 characters
                        If ReceiveCountInteger >= CommonCodeClass.DATABASE_ROW_STATUS_LENGTH Then

                            'Receive response
                            StreamReceive(ServerStreamM, ReceiveCountInteger)

                            'Check for ending 5 bytes
                            If (
                                ReceiveBufferByteAM(0) = BYTE_DATABASE_DELIMITER_COMMAND AndAlso
                                ReceiveBufferByteAM(1) = BYTE_DATABASE_TEXT_END1 AndAlso
                                ReceiveBufferByteAM(2) = BYTE_DATABASE_TEXT_END2 AndAlso
                                ReceiveBufferByteAM(3) = BYTE_DATABASE_TEXT_END3 AndAlso
                                ReceiveBufferByteAM(4) = BYTE_DATABASE_DELIMITER_COMMAND
                            ) Then

                                'Exit row loop
                                Exit Do

                            ElseIf (
                                ReceiveBufferByteAM(0) = BYTE_DATABASE_DELIMITER_COMMAND AndAlso
                                ReceiveBufferByteAM(1) = BYTE_DATABASE_TEXT_OK1 AndAlso
                                ReceiveBufferByteAM(2) = BYTE_DATABASE_TEXT_OK2 AndAlso
                                ReceiveBufferByteAM(3) = BYTE_DATABASE_DELIMITER_COMMAND AndAlso
                                ReceiveBufferByteAM(4) = BYTE_DATABASE_DELIMITER_COMMAND
                            ) Then

                                'Check for invalid row start
                            Else

                                'Trace it
                                Dim NotEndString As String = "Next row not end"
                                TraceSourceF.TraceEvent(TraceEventType.Error, 540, NotEndString)
                                Throw New MedicsCommunicationMissingEndException(NotEndString)

                            End If ' Check for invalid row start

                        Else

                            'Trace it
                            Dim InvalidLengthString As String = "Invalid length on end row"
                            TraceSourceF.TraceEvent(TraceEventType.Error, 541, InvalidLengthString)
                            Throw New MedicsCommunicationMissingEndException(InvalidLengthString)

                        End If 'Check for at least five characters

                        'Receive is ok
                        SendLastRetryBoolean = False

                    Loop 'Loop till end row

                    'End row received
                    Exit Do

                Catch MCCCE As MedicsCommunicationConnectionClosedException

                    'Check for broken connection
                    'Server currently reconnects automatically - retried once, as a network failure
                    If SendLastRetryBoolean Then Throw
                    ReconnectBooleanM = True
                    SendLastRetryBoolean = True

                Catch MCNFE As MedicsCommunicationNetworkFailureException

                    'Provide backstop just in case
                    'Were here too long before
                    If SendLastRetryBoolean Then

                        'Last send was retry
                        TraceSourceF.TraceException(545, MCNFE)
                        Throw

                    Else

                        'First retry - set next flag
                        ReconnectBooleanM = True

                        'Was a retry
                        SendLastRetryBoolean = True

                    End If 'Last send was retry

                Catch MCE As MedicsCommunicationException

                    TraceSourceF.TraceException(546, MCE)
                    Throw

                Catch SE As SocketException

                    'Check for connection aborted
                    Select Case SE.ErrorCode

                        Case SocketError.ConnectionAborted

                            'Reconnect before resent
                            ReconnectBooleanM = True

                        Case Else

                            TraceSourceF.TraceException(547, SE)
                            Throw New MedicsCommunicationConnectionFailureException("Socket error sending / receiving string", SE)

                    End Select 'Check for connection aborted

                Catch E As Exception

                    TraceSourceF.TraceException(550, E)
                    Throw New MedicsCommunicationConnectionFailureException("Socket error sending / receiving string", E)

                End Try 'Retry connection closed
            Loop 'Send with retry

            'Check for no error on end record
            If Not ReceiveString.StartsWith(CommonCodeClass.DATABASE_ROW_STATUS_OK) Then

                Throw New MedicsCommunicationMissingBeginningException("Missing beginning status")

            ElseIf ReceiveString.Substring(CommonCodeClass.DATABASE_ROW_STATUS_LENGTH).StartsWith(ERROR_TRIGGER_TEXT) Then

                Throw New MedicsCommunicationServerException(ReceiveString.Substring(ERROR_TEXT_START))

            End If 'Check no error

        End If 'Check for END option

        'Return response without beginning status
        Return ReceiveString.Substring(CommonCodeClass.DATABASE_ROW_STATUS_LENGTH)

    End Function 'SetDataBytes

    'Communication - string array - retrieve
    Public Function GetDataArray(ByVal RequestString_IN As String) As String()

        Return GetDataArray(RequestString_IN, ServerConnectionHandleStringPM, False)

    End Function 'GetDataArray

    'Communication - string array - retrieve
    Public Function GetDataArray(ByVal RequestString_IN As String, ByVal RequestHandleString_IN As String) As String()

        Return GetDataArray(RequestString_IN, RequestHandleString_IN, False)

    End Function 'GetDataArray

    'Communication - string array - retrieve
    Public Function GetDataArray(ByVal RequestString_IN As String, ByVal ShowErrorDialogBoolean_IN As Boolean) As String()

        Return GetDataArray(RequestString_IN, ServerConnectionHandleStringPM, ShowErrorDialogBoolean_IN)

    End Function 'GetDataArray

    'Communication - string array - retrieve
    Public Function GetDataArray(ByVal RequestString_IN As String, ByVal RequestHandleString_IN As String, ByVal ShowErrorDialogBoolean_IN As Boolean) As String()

        'Handle closed server connection

        TraceSourceF.TraceEvent(TraceEventType.Information, 600, "Starting")

        Dim LengthAddString As String = RequestLengthAdd(RequestPersistSet(RequestString_IN, RequestHandleString_IN), 0)

        ServerSocketCreate()

        'Ensure connection has been made before any reads or writes
        ServerConnect()

        'Send text to server, then continue receiving until all is received
        Dim ReceiveString As String = ""
        Dim RowCounterInteger As Integer = -1        'Row counter
        Dim SendFirstTimeBoolean As Boolean = True        'First time to send
        Dim ReconnectBooleanM As Boolean = False        'Reconnect needed
        Dim SendLastRetryBoolean As Boolean = False        'Last send was retry

        'Stores output
        Dim ReturnStringAL As New List(Of String)        'Each row is stored in list

        Do

            'Retry connection closed
            Dim ReceiveCountInteger As Integer        'Count of received characters
            Try

                'Check for reconnect needed on previous pass
                If ReconnectBooleanM Then

                    'Yes - resend
                    TraceSourceF.TraceEvent(TraceEventType.Verbose, 601, "Reconnecting")

                    'Disconnect
                    ServerDisconnect()

                    'Reconnect
                    ServerConnect()

                    'No reconnect this time
                    ReconnectBooleanM = False

                    'Ensure 1 send
                    SendFirstTimeBoolean = True

                End If 'Check for reconnect needed on previous pass

                'Send
                If SendFirstTimeBoolean Then
                    TraceSourceF.TraceEvent(TraceEventType.Verbose, 602, "Resending")

                    StreamSend(ServerStreamM, LengthAddString)
                    SendFirstTimeBoolean = False

                End If

                'Retrieve
                'Receive row size
                'Note that row length can be up to 7 bytes
                ReceiveCountInteger = StreamReceiveRowLengthNormal(ServerStreamM)

                'Receive response
                StreamReceive(ServerStreamM, ReceiveCountInteger)

                'Retrieve and format response
                ReceiveString = Text.Encoding.Default.GetString(ReceiveBufferByteAM, 0, ReceiveCountInteger)

                'Add row to return
                ReturnStringAL.Add(ReceiveString)

                'Check for ending
                If (
                    ReceiveBufferByteAM(0) = BYTE_DATABASE_DELIMITER_COMMAND AndAlso
                    ReceiveBufferByteAM(1) = BYTE_DATABASE_TEXT_END1 AndAlso
                    ReceiveBufferByteAM(2) = BYTE_DATABASE_TEXT_END2 AndAlso
                    ReceiveBufferByteAM(3) = BYTE_DATABASE_TEXT_END3 AndAlso
                    ReceiveBufferByteAM(4) = BYTE_DATABASE_DELIMITER_COMMAND
                ) Then

                    'Exit loop
                    Exit Do

                Else

                    'Reset for next row
                    SendLastRetryBoolean = False

                End If 'Check for ending

            Catch MCCCE As MedicsCommunicationConnectionClosedException

                'Check for broken connection - retried once, as a network failure
                If SendLastRetryBoolean Then Throw
                ReconnectBooleanM = True
                SendLastRetryBoolean = True

            Catch MCNFE As MedicsCommunicationNetworkFailureException

                'Provide backstop just in case
                'Were here too long before
                If SendLastRetryBoolean Then

                    'Last send was retry
                    TraceSourceF.TraceException(615, MCNFE)
                    Throw

                Else

                    'First retry - set next flag
                    ReconnectBooleanM = True

                    'Was a retry
                    SendLastRetryBoolean = True

                End If 'Last send was retry

            Catch SE As SocketException

                'Check for connection aborted
                Select Case SE.ErrorCode

                    Case SocketError.ConnectionAborted

                        'Reconnect before resent
                        ReconnectBooleanM = True

                    Case Else

                        TraceSourceF.TraceException(617, SE)
                        Throw New MedicsCommunicationConnectionFailureException("Socket error sending / receiving string", SE)

                End Select 'Check for connection aborted

            Catch E As Exception

                TraceSourceF.TraceException(630, E)
                Throw New MedicsCommunicationConnectionFailureException("Socket error sending / receiving string", E)

            End Try 'Retry connection closed

        Loop

        'Extract store info
        Return ReturnStringAL.ToArray

    End Function 'GetDataArray

    'Communication - byte array list - retrieve
    Public Function GetDataBytesList(ByVal RequestString_IN As String) As List(Of Byte())

        Return GetDataBytesList(RequestString_IN, ServerConnectionHandleStringPM, False)

    End Function 'GetDataBytesList

    'Communication - byte array list - retrieve
    Public Function GetDataBytesList(ByVal RequestString_IN As String,
                                        ByVal RequestHandleString_IN As String) As List(Of Byte())

        Return GetDataBytesList(RequestString_IN, RequestHandleString_IN, False)

    End Function 'GetDataBytesList

    'Communication - byte array list - retrieve
    Public Function GetDataBytesList(ByVal RequestString_IN As String,
                                        ByVal ShowErrorDialogBoolean_IN As Boolean) As List(Of Byte())

        Return GetDataBytesList(RequestString_IN, ServerConnectionHandleStringPM, ShowErrorDialogBoolean_IN)

    End Function 'GetDataBytesList

    'Communication - byte array list - retrieve
    Public Function GetDataBytesList(ByVal RequestString_IN As String,
                                        ByVal RequestHandleString_IN As String,
                                        ByVal ShowErrorDialogBoolean_IN As Boolean) As List(Of Byte())

        'Handle closed server connection

        TraceSourceF.TraceEvent(TraceEventType.Information, 700, "Starting")

        Dim LengthAddString As String = RequestLengthAdd(RequestPersistSet(RequestString_IN, RequestHandleString_IN), 0)

        ServerSocketCreate()

        'Ensure connection has been made before any reads or writes
        ServerConnect()

        'Send text to server, then continue receiving until all is received
        Dim ReceiveReturnByteA(-1) As Byte
        Dim RowCounterInteger As Integer = -1        'Row counter
        Dim SendFirstTimeBoolean As Boolean = True        'First time to send
        Dim ReconnectBooleanM As Boolean = False        'Reconnect needed
        Dim SendLastRetryBoolean As Boolean = False        'Last send was retry

        'Stores output
        Dim ReturnListA As New List(Of Byte())        'Each row

        'Add each row read
        Do

            'Retry connection closed
            Dim ReceiveCountInteger As Integer        'Count of received characters
            Try

                'Check for reconnect needed on previous pass
                If ReconnectBooleanM Then

                    'Yes - resend
                    TraceSourceF.TraceEvent(TraceEventType.Verbose, 701, "Reconnecting")

                    'Disconnect
                    ServerDisconnect()

                    'Reconnect
                    ServerConnect()

                    'No reconnect this time
                    ReconnectBooleanM = False

                    'Ensure 1 send
                    SendFirstTimeBoolean = True

                End If 'Check for reconnect needed on previous pass

                'Send
                If SendFirstTimeBoolean Then

                    TraceSourceF.TraceEvent(TraceEventType.Verbose, 702, "Sending")

                    StreamSend(ServerStreamM, LengthAddString)
                    SendFirstTimeBoolean = False

                End If 'Send only once

                'Retrieve
                'Receive row size
                'Note that row length can be up to 7 bytes
                ReceiveCountInteger = StreamReceiveRowLengthNormal(ServerStreamM)

                'Receive response
                StreamReceive(ServerStreamM, ReceiveCountInteger)

                'Retrieve and format response
                ReDim ReceiveReturnByteA(ReceiveCountInteger - 1)

                Array.ConstrainedCopy(ReceiveBufferByteAM, 0, ReceiveReturnByteA, 0, ReceiveCountInteger)

                'Add row
                ReturnListA.Add(ReceiveReturnByteA)

                'Check for ending but keep in list
                If (
                    ReceiveReturnByteA(0) = BYTE_DATABASE_DELIMITER_COMMAND AndAlso
                    ReceiveReturnByteA(1) = BYTE_DATABASE_TEXT_END1 AndAlso
                    ReceiveReturnByteA(2) = BYTE_DATABASE_TEXT_END2 AndAlso
                    ReceiveReturnByteA(3) = BYTE_DATABASE_TEXT_END3
                ) AndAlso
                    (ReceiveReturnByteA(4) = BYTE_DATABASE_DELIMITER_COMMAND) Then

                    'Exit loop
                    Exit Do

                Else

                    'Reset for next row
                    SendLastRetryBoolean = False

                End If 'Check for ending

            Catch MCCCE As MedicsCommunicationConnectionClosedException

                'Check for broken connection - retried once, as a network failure
                If SendLastRetryBoolean Then Throw
                ReconnectBooleanM = True
                SendLastRetryBoolean = True

            Catch MCNFE As MedicsCommunicationNetworkFailureException

                'Provide backstop just in case
                'Were here too long before
                If SendLastRetryBoolean Then

                    'Last send was retry
                    TraceSourceF.TraceException(715, MCNFE)
                    Throw

                Else

                    'First retry - set next flag
                    ReconnectBooleanM = True

                    'Was a retry
                    SendLastRetryBoolean = True

                End If 'Last send was retry

            Catch SE As SocketException

                'Check for connection aborted
                Select Case SE.ErrorCode

                    Case SocketError.ConnectionAborted

                        'Reconnect before resent
                        ReconnectBooleanM = True

                    Case Else

                        TraceSourceF.TraceException(717, SE)
                        Throw New MedicsCommunicationConnectionFailureException("Socket error sending / receiving list", SE)

                End Select 'Check for connection aborted

            Catch E As Exception

                TraceSourceF.TraceException(730, E)
                Throw New MedicsCommunicationConnectionFailureException("Socket error sending / receiving list", E)

            End Try

        Loop 'Global loop

        'Extract store info
        Return ReturnListA

    End Function 'GetDataBytesList

    'Communication - string - get immediate response
    Public Sub GetDataImmediate(ByVal RequestString_IN As String, ByVal WindowHwnd_IN As IntPtr)

        GetDataImmediate(RequestString_IN, WindowHwnd_IN, ServerConnectionHandleStringPM, False)

    End Sub 'GetDataImmediate

    'Communication - string - get immediate response
    Public Sub GetDataImmediate(ByVal RequestString_IN As String,
                                    ByVal WindowHwnd_IN As IntPtr,
                                    ByVal RequestHandleString_IN As String)

        GetDataImmediate(RequestString_IN, WindowHwnd_IN, RequestHandleString_IN, False)

    End Sub 'GetDataImmediate

    'Communication - string - get immediate response
    Public Sub GetDataImmediate(ByVal RequestString_IN As String,
                                    ByVal WindowHwnd_IN As IntPtr,
                                    ByVal ShowErrorDialogBoolean_IN As Boolean)

        GetDataImmediate(RequestString_IN, WindowHwnd_IN, ServerConnectionHandleStringPM, ShowErrorDialogBoolean_IN)

    End Sub 'GetDataImmediate

    'Communication - string - get immediate response
    Public Sub GetDataImmediate(ByVal RequestString_IN As String,
                                    ByVal WindowHwnd_IN As IntPtr,
                                    ByVal RequestHandleString_IN As String,
                                    ByVal ShowErrorDialogBoolean_IN As Boolean)

        'Handle closed server connection

        TraceSourceF.TraceEvent(TraceEventType.Information, 800, "Starting")

        Dim LengthAddString As String = RequestLengthAdd(RequestPersistSetWindowHandle(RequestString_IN, RequestHandleString_IN, WindowHwnd_IN), 0)

        ServerSocketCreate()

        'Ensure connection has been made before any reads or writes
        ServerConnect()

        Dim ResendOnReconnectBooleanM As Boolean = True        'First time to send flag
        Dim ReconnectBooleanM As Boolean = False 'reconnection flag
        Dim ReceiveRetryBooleanM As Boolean = False        'Last receive was retry

        Dim ReceiveWindowHandleString As String = ""        'Connection handle
        Dim ReceivedString As String = "" 'data received
        Dim ReceivedTerminationBoolean As Boolean = False 'termination flag of receive
        Do

            'Retry connection closed
            Dim ReceiveNormalLengthInteger As Integer        'Count of normal row length of received stream
            Try

                'Check for reconnect needed on previous pass
                If ReconnectBooleanM Then

                    'Yes - resend
                    TraceSourceF.TraceEvent(TraceEventType.Verbose, 801, "Reconnecting")

                    'Disconnect
                    ServerDisconnect()

                    'Reconnect
                    ServerConnect()

                    'No reconnect this time
                    ReconnectBooleanM = False

                    'Ensure 1 send
                    ResendOnReconnectBooleanM = True

                End If 'Check for reconnect needed on previous pass

                'Send
                If ResendOnReconnectBooleanM Then

                    'Resend once
                    TraceSourceF.TraceEvent(TraceEventType.Verbose, 802, "Resending")
                    StreamSend(ServerStreamM, LengthAddString)
                    ResendOnReconnectBooleanM = False

                End If 'Send only once

                'Retrieve
                'Receive window handle
                ReceiveWindowHandleString = StreamReceiveWindowHandle(ServerStreamM)

                'Receive row size
                ReceiveNormalLengthInteger = StreamReceiveRowLengthNormal(ServerStreamM)

                'Receive response
                StreamReceive(ServerStreamM, ReceiveNormalLengthInteger)
                ReceiveRetryBooleanM = False

                'Retrieve response
                ReceivedString = Text.Encoding.Default.GetString(ReceiveBufferByteAM, 0, ReceiveNormalLengthInteger)

                'Check for end row
                ReceivedTerminationBoolean = (ReceiveBufferByteAM(0) = BYTE_DATABASE_DELIMITER_COMMAND AndAlso
                    ReceiveBufferByteAM(1) = BYTE_DATABASE_TEXT_END1 AndAlso
                    ReceiveBufferByteAM(2) = BYTE_DATABASE_TEXT_END2 AndAlso
                    ReceiveBufferByteAM(3) = BYTE_DATABASE_TEXT_END3 AndAlso
                    ReceiveBufferByteAM(4) = BYTE_DATABASE_DELIMITER_COMMAND
                )

                'Handle communication
                RaiseEvent ReceiveImmediate(Me, New MedicsCommunicationReceiveImmediateEventArgs(ReceiveWindowHandleString, ReceivedString, ReceivedTerminationBoolean))

                'Check for ending
                If ReceivedTerminationBoolean Then

                    'Exit loop
                    Exit Do

                End If 'Check for ending

            Catch MCCCE As MedicsCommunicationConnectionClosedException

                'Check for broken connection - retried once, as a network failure
                If ReceiveRetryBooleanM Then Throw
                ReconnectBooleanM = True
                ReceiveRetryBooleanM = True

            Catch MCNFE As MedicsCommunicationNetworkFailureException

                'Provide backstop just in case
                'Were here too long before
                If ReceiveRetryBooleanM Then

                    'Last send was retry
                    TraceSourceF.TraceException(815, MCNFE)
                    Throw

                Else

                    'First retry - set next flag
                    ReconnectBooleanM = True

                    'Was a retry
                    ReceiveRetryBooleanM = True

                End If 'Last send was retry

            Catch SE As SocketException

                'Check for connection aborted
                Select Case SE.ErrorCode

                    Case SocketError.ConnectionAborted

                        'Reconnect before resent
                        ReconnectBooleanM = True

                    Case Else

                        TraceSourceF.TraceException(817, SE)
                        Throw New MedicsCommunicationConnectionFailureException("Socket error sending / receiving immediate", SE)

                End Select 'Check for connection aborted

            Catch E As Exception

                TraceSourceF.TraceException(830, E)
                Throw New MedicsCommunicationConnectionFailureException("Socket error sending / receiving immediate", E)

            End Try


        Loop 'Global loop

    End Sub 'GetDataImmediate

    'Communication - string - get address
    Public Sub GetDataAddress(ByVal RequestString_IN As String,
                                    ByVal WindowHwnd_IN As IntPtr)

        GetDataAddress(RequestString_IN, WindowHwnd_IN, ServerConnectionHandleStringPM, False)

    End Sub 'GetDataAddress

    'Communication - string - get address
    Public Sub GetDataAddress(ByVal RequestString_IN As String,
                                    ByVal WindowHwnd_IN As IntPtr,
                                    ByVal RequestHandleString_IN As String)

        GetDataAddress(RequestString_IN, WindowHwnd_IN, RequestHandleString_IN, False)

    End Sub 'GetDataAddress

    'Communication - string - get address
    Public Sub GetDataAddress(ByVal RequestString_IN As String,
                                    ByVal WindowHwnd_IN As IntPtr,
                                    ByVal ShowErrorDialogBoolean_IN As Boolean)

        GetDataAddress(RequestString_IN, WindowHwnd_IN, ServerConnectionHandleStringPM, ShowErrorDialogBoolean_IN)

    End Sub 'GetDataAddress

    'Communication - string - get address
    Public Sub GetDataAddress(ByVal RequestString_IN As String,
                                    ByVal WindowHwnd_IN As IntPtr,
                                    ByVal RequestHandleString_IN As String,
                                    ByVal ShowErrorDialogBoolean_IN As Boolean)

        'Handle closed server connection

        TraceSourceF.TraceEvent(TraceEventType.Information, 900, "Starting")
        Dim LengthAddString As String = RequestLengthAdd(RequestPersistSetWindowHandle(RequestString_IN, RequestHandleString_IN, WindowHwnd_IN), 0)

        ServerSocketCreate()

        'Send text to server, then continue receiving until all is received
        ServerConnect()
        Dim ResendOnReconnectBoolean As Boolean = True        'First time to send flag
        Dim ReconnectBooleanM As Boolean = False        'reconnection flag
        Dim ReceiveRetryBooleanM As Boolean = False        'Last receive was retry

        Dim ReceiveWindowHandleIntPtr As IntPtr = IntPtr.Zero        'Connection handle

        Dim ReceiveString As String = "" 'data received
        Dim ReceivedTerminationBoolean As Boolean = False 'termination flag of receive

        Do

            'Retry connection closed
            Dim ReceiveNormalLengthInteger As Integer        'Count of normal row length
            Dim ReceiveDataIntPtr As IntPtr ' received data

            Try

                'Check for reconnect needed on previous pass
                If ReconnectBooleanM Then

                    'Yes - resend
                    TraceSourceF.TraceEvent(TraceEventType.Verbose, 901, "Reconnecting")

                    'Disconnect
                    ServerDisconnect()

                    'Reconnect
                    ServerConnect()

                    'No reconnect this time
                    ReconnectBooleanM = False

                    'Ensure 1 send
                    ResendOnReconnectBoolean = True

                End If 'Check for reconnect needed on previous pass

                'Send
                If ResendOnReconnectBoolean Then

                    'Resend once
                    TraceSourceF.TraceEvent(TraceEventType.Verbose, 902, "Resending")
                    StreamSend(ServerStreamM, LengthAddString)
                    ResendOnReconnectBoolean = False

                End If 'Send only once

                'Retrieve
                'Receive window handle
                ReceiveWindowHandleIntPtr = GetWindowHandleIntptr(StreamReceiveWindowHandle(ServerStreamM))

                'Check for valid pointer
                If ReceiveWindowHandleIntPtr <> WindowHwnd_IN Then

                    Throw New MedicsCommunicationInvalidHandleException("Received handle mismatch")

                End If 'Check for valid pointer

                'Receive row size
                ReceiveNormalLengthInteger = StreamReceiveRowLengthNormal(ServerStreamM)

                'Receive response
                StreamReceive(ServerStreamM, ReceiveNormalLengthInteger)
                ReceiveRetryBooleanM = False

                'Allocate buffer space
                ReceiveDataIntPtr = Marshal.AllocCoTaskMem(ReceiveNormalLengthInteger)
                Marshal.Copy(ReceiveBufferByteAM, 0, ReceiveDataIntPtr, ReceiveNormalLengthInteger)

                If DebugModeBooleanPM Then

                    'Retrieve and format response
                    ReceiveString = Text.Encoding.Default.GetString(ReceiveBufferByteAM, 0, ReceiveNormalLengthInteger)
                    TraceSourceF.TraceEvent(TraceEventType.Verbose, 906, ReceiveString)

                End If 'Check for debug mode

                'Check for end row
                ReceivedTerminationBoolean = (ReceiveBufferByteAM(0) = BYTE_DATABASE_DELIMITER_COMMAND AndAlso
                    ReceiveBufferByteAM(1) = BYTE_DATABASE_TEXT_END1 AndAlso
                    ReceiveBufferByteAM(2) = BYTE_DATABASE_TEXT_END2 AndAlso
                    ReceiveBufferByteAM(3) = BYTE_DATABASE_TEXT_END3 AndAlso
                    ReceiveBufferByteAM(4) = BYTE_DATABASE_DELIMITER_COMMAND
                )

                'Handle communication
                RaiseEvent ReceiveAddress(Me, New MedicsCommunicationReceiveAddressEventArgs(ReceiveWindowHandleIntPtr,
                                                                                                ReceiveNormalLengthInteger,
                                                                                                ReceiveDataIntPtr,
                                                                                                ReceivedTerminationBoolean))

                'Check for ending
                If ReceivedTerminationBoolean Then

                    'Exit loop
                    Exit Do

                End If 'Check for ending

            Catch MCCCE As MedicsCommunicationConnectionClosedException

                'Check for broken connection - retried once, as a network failure
                If ReceiveRetryBooleanM Then Throw
                ReconnectBooleanM = True
                ReceiveRetryBooleanM = True

            Catch MCNFE As MedicsCommunicationNetworkFailureException

                'Provide backstop just in case
                'Were here too long before
                If ReceiveRetryBooleanM Then

                    'Last send was retry
                    TraceSourceF.TraceException(915, MCNFE)
                    Throw

                Else

                    'First retry - set next flag
                    ReconnectBooleanM = True

                    'Was a retry
                    ReceiveRetryBooleanM = True

                End If 'Last send was retry

            Catch MCE As MedicsCommunicationException

                TraceSourceF.TraceException(916, MCE)
                Throw

            Catch SE As SocketException

                'Check for connection aborted
                Select Case SE.ErrorCode

                    Case SocketError.ConnectionAborted

                        'Reconnect before resent
                        ReconnectBooleanM = True

                    Case Else

                        TraceSourceF.TraceException(917, SE)
                        Throw New MedicsCommunicationConnectionFailureException("Socket error sending / receiving address", SE)

                End Select 'Check for connection aborted

            Catch E As Exception

                TraceSourceF.TraceException(930, E)
                Throw New MedicsCommunicationConnectionFailureException("Socket error sending / receiving address", E)

            End Try 'Retry connection closed

        Loop 'Global loop

    End Sub 'GetDataAddress

#End Region 'Communication-General-Methods-Public

#Region "Communication-General-Methods-Private"

    'Request - prefix user, handle and entity and set 'persist state' command
    Private Function RequestPersistSet(ByVal RequestString_IN As String, ByVal RequestHandleString_IN As String) As String

        Dim RequestType As String

        'Check for persistent state
        If PersistState Then

            'Normal communication - see if type already chosen
            RequestType = RequestString_IN.ToUpper.Substring(0, COMMAND_LENGTH_NOPERSIST)

            'Check for no persistent state
            Select Case RequestType
                Case "|GET|"

                    'Is get
                    Return ApplicationInfoF.ClientUsername & vbTab & RequestHandleString_IN & vbTab & ApplicationInfoF.ClientEntity & "|GETP|" & RequestString_IN.Substring(COMMAND_LENGTH_NOPERSIST)

                Case "|POS|"

                    'Is post
                    Return ApplicationInfoF.ClientUsername & vbTab & RequestHandleString_IN & vbTab & ApplicationInfoF.ClientEntity & "|POSP|" & RequestString_IN.Substring(COMMAND_LENGTH_NOPERSIST)

                Case "|SET|"

                    'Is set
                    Return ApplicationInfoF.ClientUsername & vbTab & RequestHandleString_IN & vbTab & ApplicationInfoF.ClientEntity & "|SETP|" & RequestString_IN.Substring(COMMAND_LENGTH_NOPERSIST)

                Case Else

                    'Does not modify internal request
                    'Use current handle
                    Return ApplicationInfoF.ClientUsername & vbTab & RequestHandleString_IN & vbTab & ApplicationInfoF.ClientEntity & RequestString_IN

            End Select 'Check for no persistent state

        Else

            'Client does not require persistent state
            'Check for persistent state
            RequestType = RequestString_IN.ToUpper.Substring(0, COMMAND_LENGTH_PERSIST)

            'Check for persistent state
            Select Case RequestType
                Case "|GETP|"

                    'Is get - convert
                    Return ApplicationInfoF.ClientUsername & vbTab & RequestHandleString_IN & vbTab & ApplicationInfoF.ClientEntity & "|GET|" & RequestString_IN.Substring(COMMAND_LENGTH_PERSIST)

                Case "|POSP|"

                    'Is post - convert
                    Return ApplicationInfoF.ClientUsername & vbTab & RequestHandleString_IN & vbTab & ApplicationInfoF.ClientEntity & "|POS|" & RequestString_IN.Substring(COMMAND_LENGTH_PERSIST)

                Case "|SETP|"

                    'Is set - convert
                    Return ApplicationInfoF.ClientUsername & vbTab & RequestHandleString_IN & vbTab & ApplicationInfoF.ClientEntity & "|SET|" & RequestString_IN.Substring(COMMAND_LENGTH_PERSIST)

                Case Else

                    'Does not modify internal request
                    'Use current handle
                    Return ApplicationInfoF.ClientUsername & vbTab & RequestHandleString_IN & vbTab & ApplicationInfoF.ClientEntity & RequestString_IN

            End Select 'Check for persistent state

        End If 'Check for persistent state

    End Function 'RequestPersistSet

    Private Function RequestPersistSetWindowHandle(ByVal RequestString_IN As String, ByVal RequestHandleString_IN As String, ByVal WindowHwnd_IN As IntPtr) As String

        Dim WindowHandleString As String = GetWindowHandleString(WindowHwnd_IN)
        Dim RequestType As String

        'Check for persistent state
        If PersistState Then

            'Normal communication - see if type already chosen
            RequestType = RequestString_IN.ToUpper.Substring(0, COMMAND_LENGTH_NOPERSIST)

            'Check for no persistent state
            Select Case RequestType
                Case "|GET|"

                    'Is get
                    Return ApplicationInfoF.ClientUsername & vbTab & RequestHandleString_IN &
                        "/" & WindowHandleString & vbTab & ApplicationInfoF.ClientEntity &
                            "|GETP|" & RequestString_IN.Substring(COMMAND_LENGTH_NOPERSIST)

                Case "|POS|"

                    'Is post
                    Return ApplicationInfoF.ClientUsername & vbTab & RequestHandleString_IN &
                        "/" & WindowHandleString & vbTab & ApplicationInfoF.ClientEntity &
                            "|POSP|" & RequestString_IN.Substring(COMMAND_LENGTH_NOPERSIST)

                Case "|SET|"

                    'Is set
                    Return ApplicationInfoF.ClientUsername & vbTab & RequestHandleString_IN &
                        "/" & WindowHandleString & vbTab & ApplicationInfoF.ClientEntity &
                            "|SETP|" & RequestString_IN.Substring(COMMAND_LENGTH_NOPERSIST)

                Case Else

                    'Does not modify internal request
                    'Use current handle
                    Return ApplicationInfoF.ClientUsername & vbTab & RequestHandleString_IN &
                        "/" & WindowHandleString & vbTab & ApplicationInfoF.ClientEntity &
                            RequestString_IN

            End Select 'Check for no persistent state

        Else

            'Client does not require persistent state
            'Check for persistent state
            RequestType = RequestString_IN.ToUpper.Substring(0, COMMAND_LENGTH_PERSIST)

            'Check for persistent state
            Select Case RequestType
                Case "|GETP|"

                    'Is get - convert
                    Return ApplicationInfoF.ClientUsername & vbTab & RequestHandleString_IN &
                        "/" & WindowHandleString & vbTab & ApplicationInfoF.ClientEntity &
                            "|GET|" & RequestString_IN.Substring(COMMAND_LENGTH_PERSIST)

                Case "|POSP|"

                    'Is post - convert
                    Return ApplicationInfoF.ClientUsername & vbTab & RequestHandleString_IN &
                        "/" & WindowHandleString & vbTab & ApplicationInfoF.ClientEntity &
                            "|POS|" & RequestString_IN.Substring(COMMAND_LENGTH_PERSIST)

                Case "|SETP|"

                    'Is set - convert
                    Return ApplicationInfoF.ClientUsername & vbTab & RequestHandleString_IN &
                        "/" & WindowHandleString & vbTab & ApplicationInfoF.ClientEntity &
                            "|SET|" & RequestString_IN.Substring(COMMAND_LENGTH_PERSIST)

                Case Else

                    'Does not modify internal request
                    'Use current handle
                    Return ApplicationInfoF.ClientUsername & vbTab & RequestHandleString_IN &
                        "/" & WindowHandleString & vbTab & ApplicationInfoF.ClientEntity &
                            RequestString_IN

            End Select 'Check for persistent state

        End If 'Check for persistent state

    End Function 'RequestPersistSetWindowHandle


    'Request - append length to start of string
    Private Function RequestLengthAdd(ByVal RequestString_IN As String,
                                        Optional ByVal AdditionalBytesInteger_IN As Integer = 0) As String

        'Calculate size in bytes as sent
        Dim RowSizeLengthInteger As Integer = Text.Encoding.Default.GetByteCount(RequestString_IN) + AdditionalBytesInteger_IN

        'Large rows are sent with the large row trigger followed by
        'the 7 digit length so that large sets of data can be transferred.
        Select Case RowSizeLengthInteger
            Case Is < ROW_SIZE_NORMAL_MAX

                'Add as normal sized row with count as length first
                Return RowSizeLengthInteger.ToString("00000") & RequestString_IN

            Case Is < ROW_SIZE_LARGE_MAX

                'Add as large row with trigger length first
                'Format length within large row length
                Return ROW_SIZE_TRIGGER_LARGE & RowSizeLengthInteger.ToString("0000000") & RequestString_IN

            Case Else

                'Cannot send
                Throw New MedicsCommunicationInvalidLengthException("Row too long")

        End Select 'Check for normal, large, error

    End Function 'RequestLengthAdd

#End Region 'Communication-General-Methods-Private

#Region "Listener-Methods"

    Private Sub ListenerAcceptCallback(ByVal AsyncResult_IN As IAsyncResult)


        TraceSourceF.TraceEvent(TraceEventType.Information, 1000, "Starting")

        Dim ListenerAcceptSocketM As Socket        'Connection
        Try

            ListenerAcceptSocketM = ListenerSocketM.EndAccept(AsyncResult_IN)

        Catch E As Exception

            'Listener closed (ListenerDisconnect)
            Return
        End Try
        Dim ListenerAcceptStreamM As NetworkStream = New System.Net.Sockets.NetworkStream(ListenerAcceptSocketM)        'Connection stream
        Dim ListenerReadBooleanM As Boolean = True        'Read flag - until |END|

        'Read until end
        Dim ListenerReadAllIntegerM As Integer
        Dim ReceiveString As String = "" 'data received

        Try

            Do While ListenerReadBooleanM

                'Receive row size
                'Note that row length can be up to 7 bytes
                ListenerReadAllIntegerM = StreamReceiveRowLengthNormal(ListenerAcceptStreamM)

                'Receive response

                StreamReceive(ListenerAcceptStreamM, ListenerReadAllIntegerM)

                'Retrieve and format response
                ReceiveString = Text.Encoding.Default.GetString(ReceiveBufferByteAM, 0, ListenerReadAllIntegerM)

                RaiseEvent ReceiveListener(Me, New MedicsCommunicationReceiveListenerEventArgs(ReceiveString, ListenerAcceptStreamM))

                'Check for ending
                If ReceiveString.StartsWith(CommonCodeClass.DATABASE_ROW_STATUS_END) Then

                    ListenerReadBooleanM = False

                End If 'Check for end

            Loop

        Catch E1 As Exception

            'Ignore errors
            TraceSourceF.TraceException(1030, E1)
        End Try

        Try

            'Send end
            StreamSend(ListenerAcceptStreamM, CommonCodeClass.DATABASE_ROW_STATUS_END)

        Catch E1 As Exception

            TraceSourceF.TraceException(1050, E1)
        End Try

        'Close this connection
        ListenerAcceptStreamM.Close()
        ListenerAcceptSocketM.Close()

        Try

            'Recreate object for next listen
            ListenerSocketM.BeginAccept(New AsyncCallback(AddressOf ListenerAcceptCallback), 0)

        Catch E As Exception

            TraceSourceF.TraceException(1060, E)
        End Try


    End Sub 'ListenerAcceptCallback

#End Region 'Listener-Methods

#Region "Communication-Internal-Methods-Private"

    'Create if needed, recreate if connection closed
    ' Does not reset port number
    Private Sub ServerSocketCreate()


        TraceSourceF.TraceEvent(TraceEventType.Information, 1100, "Starting")

        'Create event object for later use
        If ServerAsyncEventM Is Nothing Then
            ServerAsyncEventM = New ManualResetEvent(True)
        End If 'Check for no event object

        'Check for closed socket / first time / failed connection
        'Don't create on every pass
        'Note that shutdown closes the socket
        If ServerSocketM Is Nothing OrElse ServerSocketStateM = SocketStateEnum.Error_Connect Then
            Try

                If ServerSocketM IsNot Nothing Then ServerSocketM.Close()
                ServerSocketStateM = SocketStateEnum.Disconnected

                'Create TCP socket
                ServerSocketM = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)

                'Set larger input buffer
                ServerSocketM.ReceiveBufferSize = RECEIVE_BUFFER_SIZE

                'Disable Nagle algorithm (small packets)
                ServerSocketM.NoDelay = True

            Catch SE As SocketException

                Dim SocketErrorCodeInteger As Integer = SE.ErrorCode        'Socket error code
                TraceSourceF.TraceException(1117, SE)
                Throw New MedicsCommunicationConnectionFailureException("Socket error connecting to server", SE)

            Catch E As Exception

                TraceSourceF.TraceException(1130, E)
                Throw New MedicsCommunicationConnectionFailureException("Cannot connect to server", E)

            End Try

        End If 'Already created

    End Sub 'ServerSocketCreate

    Private Sub ServerConnect()


        TraceSourceF.TraceEvent(TraceEventType.Information, 1200, "Starting")

        'Open socket
        'Connect to the service
        If ServerSocketStateM = SocketStateEnum.Disconnected Then
            TraceSourceF.TraceEvent(TraceEventType.Verbose, 1220, "Currently disconnected")

            Dim ConnectionResultBoolean As Boolean

            Try

                'Reset the event
                ServerAsyncEventM.Reset()

                'Setup SSL
                UseSSLBooleanM = ServerSSLEnabled AndAlso (ServerSSLPort <> 0)

            Catch E1 As Exception

                'No SSL
                UseSSLBooleanM = False
                TraceSourceF.TraceException(1240, E1)
            End Try

            Do
                ConnectionResultBoolean = False

                'Begin the connection
                Try

                    'Check for SSL
                    If UseSSLBooleanM Then
                        TraceSourceF.TraceEvent(TraceEventType.Verbose, 1221, "Beginning SSL connection")

                        ServerSocketM.BeginConnect(ServerIPAddress, ServerSSLPort, New AsyncCallback(AddressOf ServerConnectCallback), 0)

                    Else
                        TraceSourceF.TraceEvent(TraceEventType.Verbose, 1222, "Beginning normal connection")

                        ServerSocketM.BeginConnect(ServerIPAddress, ServerPort, New AsyncCallback(AddressOf ServerConnectCallback), 0)

                    End If 'Check for SSL

                Catch NS As NotSupportedException

                    'Check for IPV4/IPV6
                    TraceSourceF.TraceEvent(TraceEventType.Verbose, 1231, "Protocol not supported")

                    'Check for another IP address available
                    If (ServerIPHost IsNot Nothing) AndAlso
                        (UBound(ServerIPHost.AddressList) > ServerIPHostEntryIndexIntegerM) Then
                        ServerIPHostEntryIndexIntegerM += 1
                        ServerIPAddressPM = ServerIPHost.AddressList(ServerIPHostEntryIndexIntegerM)

                        TraceSourceF.TraceEvent(TraceEventType.Verbose, 1231, "Retry with " & ServerIPAddressPM.ToString)
                        ConnectionResultBoolean = True

                    End If 'Another address

                Catch SE As SocketException

                    TraceSourceF.TraceException(1217, SE)

                    Throw New MedicsCommunicationConnectionFailureException("Socket error connecting to server", SE)

                Catch E As Exception

                    TraceSourceF.TraceException(1230, E)
                    Throw New MedicsCommunicationConnectionFailureException("General error connecting to server", E)

                End Try

            Loop While ConnectionResultBoolean
            'Wait for connection
            Try
                TraceSourceF.TraceEvent(TraceEventType.Verbose, 1223, "Waiting for connection")
                If ServerAsyncEventM.WaitOne(ServerTimeoutTimespanM, False) Then

                    'Signaled - select out of socket state (below)
                Else

                    'Timed out
                    TraceSourceF.TraceEvent(TraceEventType.Verbose, 1228, "Connection timeout")
                    Throw New MedicsCommunicationTimeoutException("Timeout connecting to server")

                End If 'Check for wait time

                Select Case ServerSocketStateM
                    Case SocketStateEnum.Connected

                        'All ok
                        'Continue on as usual
                        TraceSourceF.TraceEvent(TraceEventType.Verbose, 1224, "Socket state connected, do nothing")

                    Case SocketStateEnum.Disconnected

                        TraceSourceF.TraceEvent(TraceEventType.Verbose, 1225, "Socket state disconnected, timeout")
                        Throw New MedicsCommunicationTimeoutException("Timed out connecting to server")

                    Case SocketStateEnum.Error_Connect

                        TraceSourceF.TraceEvent(TraceEventType.Verbose, 1226, "Socket state connect error, error connecting")
                        Throw New MedicsCommunicationConnectionFailureException("Error connecting to server", ServerSocketExceptionM)

                    Case Else

                        TraceSourceF.TraceEvent(TraceEventType.Verbose, 1227, "Socket state unknown")
                        Throw New MedicsCommunicationConnectionFailureException("Invalid state connecting to server")

                End Select 'Check for response problem

            Catch MCE As MedicsCommunicationException

                'Standard failures
                TraceSourceF.TraceException(1216, MCE)
                Throw

            Catch E As Exception

                TraceSourceF.TraceException(1230, E)
                Throw New MedicsCommunicationConnectionFailureException("Error connecting to server", E)

            End Try


        End If 'Check for closed

        TraceSourceF.TraceEvent(TraceEventType.Information, 1299, "Exit")

    End Sub 'ServerConnect

    'Connect to server
    Private Sub ServerConnectCallback(ByVal AsyncResult_IN As IAsyncResult)

        'Connect and get stream
        Try

            TraceSourceF.TraceEvent(TraceEventType.Information, 1300, "Starting")

            'Connect to server
            ServerSocketM.EndConnect(AsyncResult_IN)

            'Set blocking after connection but prior to read / write
            'Windows / Linux defaults can differ
            ServerSocketM.Blocking = True

            'Reset nodelay
            ServerSocketM.NoDelay = True

            'Increase read buffer
            ServerSocketM.ReceiveBufferSize = RECEIVE_BUFFER_SIZE

            'Setup stream with timeout
            Dim SocketStream As NetworkStream        'Socket network stream

            'Create normal network stream
            TraceSourceF.TraceEvent(TraceEventType.Verbose, 1331, "Creating network stream")
            SocketStream = New System.Net.Sockets.NetworkStream(ServerSocketM)

            'Check for SSL
            If UseSSLBooleanM Then

                'Create SSL network stream
                TraceSourceF.TraceEvent(TraceEventType.Verbose, 1332, "Creating SSL stream")
                Dim SSLStream As SslStream = New System.Net.Security.SslStream(SocketStream, False, AddressOf ServerCertificateValidationCallback, AddressOf CertificateSelectionCallback)

                SSLStream.AuthenticateAsClient(ServerName)
                TraceSourceF.TraceEvent(TraceEventType.Verbose, 1333, "Using SSL stream")
                ServerStreamM = SSLStream

            Else

                'Set up network stream
                TraceSourceF.TraceEvent(TraceEventType.Verbose, 1334, "Using normal stream")
                ServerStreamM = SocketStream

            End If 'Check for SSL

            'Set client timeout in event first line timed out
            With ServerStreamM

                'Check for timeout available
                If .CanTimeout Then

                    'Use server / client timeout in milliseconds
                    .ReadTimeout = ServerTimeoutSeconds * MILLISEONDS_FACTOR
                    .WriteTimeout = ServerTimeoutSeconds * MILLISEONDS_FACTOR

                End If 'Check for timeout available

            End With 'Server stream

            'Store has been connected
            TraceSourceF.TraceEvent(TraceEventType.Verbose, 1335, "Setting connected")
            ServerSocketStateM = SocketStateEnum.Connected

        Catch E As Exception
            ServerStreamM = Nothing

            TraceSourceF.TraceException(1330, E)
            ServerSocketExceptionM = E
            ServerSocketStateM = SocketStateEnum.Error_Connect

        End Try

        'Indicate connection made
        'No need to check for exception - will be caught by wait timeout
        'Any exception will be thrown to end user
        TraceSourceF.TraceEvent(TraceEventType.Verbose, 1336, "Setting async event flag")
        ServerAsyncEventM.Set()

    End Sub 'ServerConnectCallback

    'Check certificate
    Private Function ServerCertificateValidationCallback(ByVal sender As Object,
                                                            ByVal Certificate_IN As System.Security.Cryptography.X509Certificates.X509Certificate,
                                                            ByVal Chain_IN As System.Security.Cryptography.X509Certificates.X509Chain,
                                                            ByVal SSLPolicyErrors_IN As System.Net.Security.SslPolicyErrors) As Boolean


        Try

            TraceSourceF.TraceEvent(TraceEventType.Information, 1400, "Starting")

            Select Case SSLPolicyErrors_IN
                Case SslPolicyErrors.None

                    'No SSL error
                    Return True

                Case Else

                    'SSL error not acceptable
                    TraceSourceF.TraceEvent(TraceEventType.Error, 1431, "SSL Error - " & SSLPolicyErrors_IN.ToString)
                    Return False

            End Select
        Catch E As Exception

            'There has been a failure
            TraceSourceF.TraceException(1430, E)
            Return False        'Not acceptable
        End Try

    End Function 'ServerCertificateValidationCallback

    Private Function CertificateSelectionCallback(ByVal sender As Object, ByVal TargetHostString_IN As String,
        ByVal LocalCertificates_IN As System.Security.Cryptography.X509Certificates.X509CertificateCollection,
            ByVal RemoteCertificate_IN As System.Security.Cryptography.X509Certificates.X509Certificate,
        ByVal AcceptableIssuersA_IN() As String) As X509Certificate
        Try

            Select Case LocalCertificates_IN.Count
                Case 0

                    'No local certificates
                    Return Nothing

                Case 1

                    'Only one local certificate ==> this one
                    Return LocalCertificates_IN(0)

                Case Else

                    'One of many certificates
                    Return LocalCertificates_IN(0)

            End Select 'Check for count of local certificates

        Catch E As Exception

            'Didn't pick one
            Return Nothing
        End Try

    End Function 'CertificateSelectionCallback

    Private Function SelectLocalCertificate(ByVal sender As Object,
                                                ByVal TargetHostString_IN As String,
                                                ByVal LocalCertificateList_IN As X509CertificateCollection,
                                                ByVal RemoteCertificate_IN As X509Certificate,
                                                ByVal AcceptableIssuersStringA() As String) As X509Certificate


        Try

            TraceSourceF.TraceEvent(TraceEventType.Information, 1500, "Starting")

            If (AcceptableIssuersStringA IsNot Nothing) AndAlso
                (AcceptableIssuersStringA.Length > 0) AndAlso
                    (LocalCertificateList_IN IsNot Nothing) AndAlso
                        (LocalCertificateList_IN.Count > 0) Then

                'Look for a valid certificate having an acceptable issuer

                Dim CertificateEnumerator As X509CertificateCollection.X509CertificateEnumerator        'Iterate through local collection

                'Iterate through local collection
                CertificateEnumerator = LocalCertificateList_IN.GetEnumerator

                'Return the certificate corresponding to an acceptable issuer.

                Do While CertificateEnumerator.MoveNext

                    Dim LocalCertificate As X509Certificate = CertificateEnumerator.Current        'Extract certificate
                    Dim LocalCertificateRootIssuerString As String = LocalCertificate.Issuer        'Extract issuer

                    If 0 <= Array.IndexOf(AcceptableIssuersStringA, LocalCertificateRootIssuerString) Then

                        Return LocalCertificate

                    End If 'Check for acceptable issuer

                Loop 'Check remaining certificates

            End If 'Check for no parameters


            'If no suitable certificate found, return the 
            'first certificate in the collection
            If (LocalCertificateList_IN IsNot Nothing) AndAlso
                (LocalCertificateList_IN.Count > 0) Then

                Return LocalCertificateList_IN(0)

            Else

                'No local certificate found
                Return Nothing

            End If 'Check for position zero

        Catch E As Exception

            TraceSourceF.TraceException(1530, E)
            Return Nothing        'No certificate
        End Try

    End Function 'SelectLocalCertificate

    Private Sub StreamSend(ByVal Stream_IN As Stream, ByVal SendBufferByteA_IN() As Byte)


        Try

            TraceSourceF.TraceEvent(TraceEventType.Information, 1600, "Starting")

            Stream_IN.Write(SendBufferByteA_IN, 0, SendBufferByteA_IN.Length)
        Catch E As Exception

            TraceSourceF.TraceException(1630, E)
            Throw New MedicsCommunicationCommunicationFailureException("Error sending request", E)
        End Try

    End Sub 'StreamSend

    Private Sub StreamSend(ByVal Stream_IN As Stream, ByVal RequestString_IN As String)

        'Defaults and constants
        Dim SendBufferByteA() As Byte        'Bytes to send
        SendBufferByteA = Text.Encoding.Default.GetBytes(RequestString_IN)
        StreamSend(Stream_IN, SendBufferByteA)

    End Sub 'StreamSend

    Private Function StreamReceiveRowLengthNormal(ByVal Stream_IN As Stream) As Integer


        Try

            TraceSourceF.TraceEvent(TraceEventType.Information, 1700, "Starting")

            StreamReceive(Stream_IN, ROW_SIZE_LENGTH_NORMAL)

            Dim RowGetPowerInteger As Integer = 1        'Power to get next digit
            Dim RowGetIndexInteger As Integer        'Pass counter
            Dim RowGetPostionInteger As Integer = 0        'Row length built

            'Check for error |EROR:
            'Check for error |eror:
            If (ReceiveBufferByteAM(0) = BYTE_DATABASE_TEXT_ERROR_UCASE_1 OrElse
                ReceiveBufferByteAM(0) = BYTE_DATABASE_TEXT_ERROR_LCASE_1) AndAlso
                 (ReceiveBufferByteAM(1) = BYTE_DATABASE_TEXT_ERROR_UCASE_2 OrElse
                  ReceiveBufferByteAM(1) = BYTE_DATABASE_TEXT_ERROR_LCASE_2) AndAlso
                   (ReceiveBufferByteAM(2) = BYTE_DATABASE_TEXT_ERROR_UCASE_3 OrElse
                    ReceiveBufferByteAM(2) = BYTE_DATABASE_TEXT_ERROR_LCASE_3) AndAlso
                     (ReceiveBufferByteAM(3) = BYTE_DATABASE_TEXT_ERROR_UCASE_4 OrElse
                      ReceiveBufferByteAM(3) = BYTE_DATABASE_TEXT_ERROR_LCASE_4) AndAlso
                       (ReceiveBufferByteAM(4) = BYTE_DATABASE_TEXT_ERROR_UCASE_5 OrElse
                        ReceiveBufferByteAM(4) = BYTE_DATABASE_TEXT_ERROR_LCASE_5) Then

                'Server error retrieving length
                Dim ServerErrorString As String = "Server error retrieving normal length"
                TraceSourceF.TraceEvent(TraceEventType.Error, 1719, ServerErrorString)
                Throw New MedicsCommunicationServerErrorException(ServerErrorString)

            End If 'Check for database error string

            'Loop through number from lowest place
            For RowGetIndexInteger = ROW_SIZE_LENGTH_NORMAL - 1 To 0 Step -1

                'Check for number
                If BYTE_0 <= ReceiveBufferByteAM(RowGetIndexInteger) AndAlso
                    ReceiveBufferByteAM(RowGetIndexInteger) <= BYTE_9 Then

                    'Build number
                    RowGetPostionInteger += (ReceiveBufferByteAM(RowGetIndexInteger) - BYTE_0) * RowGetPowerInteger
                    RowGetPowerInteger *= 10

                Else

                    'Cannot get size of string
                    Dim InvalidByteString As String = "Invalid row normal length '" & Text.Encoding.Default.GetString(ReceiveBufferByteAM, 0, ROW_SIZE_LENGTH_NORMAL) & "'"
                    TraceSourceF.TraceEvent(TraceEventType.Error, 1731, InvalidByteString)
                    Throw New MedicsCommunicationInvalidLengthException(InvalidByteString)

                End If 'Check for number

            Next RowGetIndexInteger 'Build number

            'Check for large row length
            If RowGetPostionInteger = ROW_SIZE_NORMAL_MAX Then

                'Large - get count
                Return StreamReceiveRowLengthLarge(Stream_IN)

            End If 'Check for large row length

            'Return count
            Return RowGetPostionInteger

        Catch MCE As MedicsCommunicationException

            'Original error
            Throw

        Catch E As Exception

            TraceSourceF.TraceException(1730, E)
            Throw New MedicsCommunicationInvalidLengthException("Invalid row normal length '" & Text.Encoding.Default.GetString(ReceiveBufferByteAM, 0, ROW_SIZE_LENGTH_NORMAL) & "'")

        End Try
    End Function 'StreamReceiveRowLengthNormal

    Private Function StreamReceiveRowLengthLarge(ByVal Stream_IN As Stream) As Integer


        Try

            TraceSourceF.TraceEvent(TraceEventType.Information, 1800, "Starting")

            StreamReceive(Stream_IN, ROW_SIZE_LENGTH_LARGE)

            Dim RowGetPowerInteger As Integer = 1        'Power to get next digit
            Dim RowGetIndexInteger As Integer        'Pass counter
            Dim RowGetPostionInteger As Integer = 0        'Row length built

            'Check for error |EROR:
            'Check for error |eror:
            If (ReceiveBufferByteAM(0) = BYTE_DATABASE_TEXT_ERROR_UCASE_1 OrElse
                ReceiveBufferByteAM(0) = BYTE_DATABASE_TEXT_ERROR_LCASE_1) AndAlso
                 (ReceiveBufferByteAM(1) = BYTE_DATABASE_TEXT_ERROR_UCASE_2 OrElse
                  ReceiveBufferByteAM(1) = BYTE_DATABASE_TEXT_ERROR_LCASE_2) AndAlso
                   (ReceiveBufferByteAM(2) = BYTE_DATABASE_TEXT_ERROR_UCASE_3 OrElse
                    ReceiveBufferByteAM(2) = BYTE_DATABASE_TEXT_ERROR_LCASE_3) AndAlso
                     (ReceiveBufferByteAM(3) = BYTE_DATABASE_TEXT_ERROR_UCASE_4 OrElse
                      ReceiveBufferByteAM(3) = BYTE_DATABASE_TEXT_ERROR_LCASE_4) AndAlso
                       (ReceiveBufferByteAM(4) = BYTE_DATABASE_TEXT_ERROR_UCASE_5 OrElse
                        ReceiveBufferByteAM(4) = BYTE_DATABASE_TEXT_ERROR_LCASE_5) Then

                'Server error retrieving length
                Dim ServerErrorString As String = "Server error retrieving long length"
                TraceSourceF.TraceEvent(TraceEventType.Error, 1819, ServerErrorString)
                Throw New MedicsCommunicationServerErrorException(ServerErrorString)

            End If 'Check for database error string

            'Loop through number from lowest place
            For RowGetIndexInteger = ROW_SIZE_LENGTH_LARGE - 1 To 0 Step -1

                'Check for number
                If BYTE_0 <= ReceiveBufferByteAM(RowGetIndexInteger) AndAlso
                    ReceiveBufferByteAM(RowGetIndexInteger) <= BYTE_9 Then

                    'Build number
                    RowGetPostionInteger += (ReceiveBufferByteAM(RowGetIndexInteger) - BYTE_0) * RowGetPowerInteger
                    RowGetPowerInteger *= 10

                Else

                    'Cannot get size of string
                    Dim InvalidByteString As String = "Invalid row large length '" & Text.Encoding.Default.GetString(ReceiveBufferByteAM, 0, ROW_SIZE_LENGTH_NORMAL) & "'"
                    TraceSourceF.TraceEvent(TraceEventType.Error, 1831, InvalidByteString)
                    Throw New MedicsCommunicationInvalidLengthException(InvalidByteString)

                End If 'Check for number

            Next RowGetIndexInteger

            'Return count
            Return RowGetPostionInteger

        Catch MCSEE As MedicsCommunicationServerErrorException

            'Original error
            Throw

        Catch MCCCE As MedicsCommunicationConnectionClosedException

            'Original error
            Throw

        Catch E As Exception

            TraceSourceF.TraceException(1830, E)
            Throw New MedicsCommunicationInvalidLengthException("Invalid row large length '" & Text.Encoding.Default.GetString(ReceiveBufferByteAM, 0, ROW_SIZE_LENGTH_LARGE) & "'")

        End Try

    End Function 'StreamReceiveRowLengthLarge

    'Receive window handle as string
    Private Function StreamReceiveWindowHandle(ByVal Stream_IN As Stream) As String


        Try

            TraceSourceF.TraceEvent(TraceEventType.Information, 1900, "Starting")

            StreamReceive(Stream_IN, WINDOW_HANDLE_SIZE)

            'Retrieve and format response
            Return Text.Encoding.Default.GetString(ReceiveBufferByteAM, 0, WINDOW_HANDLE_SIZE)

        Catch MCE As MedicsCommunicationException

            TraceSourceF.TraceException(1916, MCE)
            Throw

        Catch E As Exception

            TraceSourceF.TraceException(1930, E)
            Throw New MedicsCommunicationConnectionFailureException("Invalid window handle", E)

        End Try

    End Function 'StreamReceiveWindowHandle

    'Receive group of bytes
    Private Sub StreamReceive(ByVal Stream_IN As Stream, ByVal ReceiveLengthInteger_IN As Integer)


        Try

            TraceSourceF.TraceEvent(TraceEventType.Information, 2000, "Starting")

            'Defaults
            Dim ReadTotalCharactersInteger As Integer        'Total # of characters read
            Dim ReadCharactersInteger As Integer        'Actual # of characters read
            Dim ReadRemainderCharactersInteger As Integer = ReceiveLengthInteger_IN        'Remainder # of charaters to read

            'Loop until bytes received
            ReadTotalCharactersInteger = 0
            Do While ReadTotalCharactersInteger < ReceiveLengthInteger_IN

                'Receive
                ReadCharactersInteger = Stream_IN.Read(ReceiveBufferByteAM, ReadTotalCharactersInteger, ReadRemainderCharactersInteger)
                TraceSourceF.TraceEvent(TraceEventType.Information, 2007, "Bytes " & ReadCharactersInteger.ToString)

                'Check for no connection
                If ReadCharactersInteger = 0 Then

                    Throw New MedicsCommunicationConnectionClosedException("Zero bytes receiving string")

                End If

                'Prepare for next time
                ReadTotalCharactersInteger += ReadCharactersInteger
                ReadRemainderCharactersInteger -= ReadCharactersInteger

            Loop 'Loop until receive string


            TraceSourceF.TraceEvent(TraceEventType.Information, 2009, "Returning")

        Catch MCCCE As MedicsCommunicationConnectionClosedException

            'Bypass
            Throw

        Catch IOE As IOException

            'Connection closing reported as I/O error
            TraceSourceF.TraceException(2018, IOE)

            'See if socket not connected
            If IOE.InnerException IsNot Nothing AndAlso
                TypeOf IOE.InnerException Is SocketException Then

                Throw New MedicsCommunicationConnectionClosedException("I/O error on receive", IOE)
            Else

                Throw IOE

            End If

        Catch E As Exception

            TraceSourceF.TraceException(2017, E)
            Throw New MedicsCommunicationConnectionFailureException("Error receiving bytes", E)

        End Try


    End Sub 'StreamReceive

#End Region ' Communication-Internal-Methods-Private

#Region "Methods-Static-Public"

    Public Shared Function GetIPFromName(ByVal HostNameString_IN As String) As String


        Try

            Return Dns.GetHostEntry(HostNameString_IN).AddressList(0).ToString

        Catch E As Exception

            Return ""
        End Try

    End Function 'GetIPFromName

    Public Shared Function ServerPing(ByVal ServerIPHostEntry_IN As IPHostEntry) As Boolean


        'Initialize no reply
        Dim Reply As PingReply = Nothing

        'Return value
        Return ServerPing(ServerIPHostEntry_IN, Reply)

    End Function 'ServerPing

    Public Shared Function ServerPing(ByVal ServerIPHostEntry_IN As IPHostEntry,
                                        ByRef ServerPingreply_OUT As PingReply) As Boolean


        Dim ServerPingClient As Ping = New Ping()        'Ping sender

        'Send without data
        ServerPingreply_OUT = ServerPingClient.Send(ServerIPHostEntry_IN.AddressList(0), 1000)

        'Return value
        Return ServerPingreply_OUT.Status = IPStatus.Success

    End Function 'ServerPing

    Public Function ServerPing(ByVal ServerAddressString_IN As String) As Boolean


        Dim ServerIPHostEntry As IPHostEntry = Dns.GetHostEntry(ServerAddressString_IN)        'Server host entry
        Dim Reply As PingReply = Nothing        'Reply from server
        'No reply
        Return ServerPing(ServerIPHostEntry, Reply)

    End Function 'ServerPing

    Public Shared Function ServerPing(ByVal ServerAddressString_IN As String,
                                    ByRef ServerPingreply_OUT As PingReply) As Boolean


        Dim ServerIPHostEntry As IPHostEntry = Dns.GetHostEntry(ServerAddressString_IN)        'Server host entry

        'Return value
        Return ServerPing(ServerIPHostEntry, ServerPingreply_OUT)

    End Function 'ServerPing

#End Region 'Methods-Static-Public

#Region "Internal-Enumerations"

    Friend Enum SocketStateEnum
        Disconnected = 0
        Connected = 1
        Error_Connect = 2
    End Enum 'SocketStateEnum

#End Region 'Internal-Enumerations

#Region "External-Enumerations"

    Public Enum VersionModeEnum
        Normal = 0
        NoVersionCheck = 1
        ForceUpdate = 2
    End Enum 'VersionModeEnum

#End Region ' External-Enumerations

#Region "IDisposable-Support"

    Private disposedValue As Boolean = False        ' To detect redundant calls

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub 'Dispose

    ' Implements the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub 'Dispose
#End Region

End Class 'MUMPSCommunication
