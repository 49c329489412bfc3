Option Strict On

Imports System.Net

'Server initialization and window handle text of MUMPSCommunication
Partial Public Class MUMPSCommunication

#Region "Initialize"

    'Initialize - every constructor and overload comes here
    Public Sub ServerInitialize(ByVal ServerIPHostEntry_IN As IPHostEntry,
                                    ByVal ServerPortInteger_IN As Integer,
                                    ByVal ServerSSLPortInteger_IN As Integer,
                                    ByVal ServerSSLEnabledBoolean_IN As Boolean,
                                    ByVal ServerTimeoutSecondsInteger_IN As Integer)

        TraceSourceF.TraceEvent(TraceEventType.Information, 120, "Starting")

        'Check for new host entry - the address form has already stored entry and address
        If ServerIPHostEntry_IN IsNot ServerIPHostEntryPM Then

            'Use first address of entry
            ServerIPHostEntryPM = ServerIPHostEntry_IN
            ServerIPHostEntryIndexIntegerM = 0
            ServerIPAddressPM = ServerIPHostEntry_IN.AddressList(ServerIPHostEntryIndexIntegerM)

        End If 'Check for new host entry

        'Store ports, SSL and timeout
        ServerPortIntegerPM = ServerPortInteger_IN
        ServerSSLPortIntegerPM = ServerSSLPortInteger_IN
        ServerSSLEnabledBooleanPM = ServerSSLEnabledBoolean_IN
        ServerTimeoutSecondsIntegerPM = ServerTimeoutSecondsInteger_IN
        ServerTimeoutTimespanM = TimeSpan.FromSeconds(ServerTimeoutSecondsInteger_IN)

        TraceSourceF.TraceEvent(TraceEventType.Verbose, 121, "Server " & ServerIPAddress.ToString & ", Port " & ServerPort.ToString & ", SSL port " & ServerSSLPort.ToString)

    End Sub 'ServerInitialize

#End Region

#Region "Window-Handle"

    'Window handle as the 8 hexadecimal characters sent to and echoed by the server
    Public Shared Function GetWindowHandleString(ByVal WindowHwnd_IN As IntPtr) As String

        Return (WindowHwnd_IN.ToInt64 And &HFFFFFFFFL).ToString("X8")

    End Function 'GetWindowHandleString

    'Window handle from its 8 hexadecimal characters
    Public Shared Function GetWindowHandleIntptr(ByVal WindowHandleString_IN As String) As IntPtr

        Return New IntPtr(Convert.ToInt32(WindowHandleString_IN, 16))

    End Function 'GetWindowHandleIntptr

#End Region

End Class 'MUMPSCommunication
