Option Strict On

Imports System.Net.Sockets

'Receive handlers raised by MUMPSCommunication
Public Delegate Sub ReceiveImmediateHandler(ByVal sender As Object, ByVal e As MedicsCommunicationReceiveImmediateEventArgs)
Public Delegate Sub ReceiveAddressHandler(ByVal sender As Object, ByVal e As MedicsCommunicationReceiveAddressEventArgs)
Public Delegate Sub ReceiveListenerHandler(ByVal sender As Object, ByVal e As MedicsCommunicationReceiveListenerEventArgs)

'Row received for an immediate request
Public Class MedicsCommunicationReceiveImmediateEventArgs : Inherits EventArgs

    Public ReadOnly WindowHandle As String        'Window handle echoed by the server (8 characters)
    Public ReadOnly Data As String        'Row received
    Public ReadOnly IsEnd As Boolean        'Row is |END|

    Public Sub New(ByVal WindowHandleString_IN As String, ByVal DataString_IN As String, ByVal IsEndBoolean_IN As Boolean)

        WindowHandle = WindowHandleString_IN
        Data = DataString_IN
        IsEnd = IsEndBoolean_IN

    End Sub 'New

End Class 'MedicsCommunicationReceiveImmediateEventArgs

'Row received for an address request
Public Class MedicsCommunicationReceiveAddressEventArgs : Inherits EventArgs

    Public ReadOnly WindowHandle As IntPtr        'Window handle echoed by the server
    Public ReadOnly Length As Integer        'Bytes at the data address
    Public ReadOnly Data As IntPtr        'Data address from Marshal.AllocCoTaskMem - the receiver frees it
    Public ReadOnly IsEnd As Boolean        'Row is |END|

    Public Sub New(ByVal WindowHandleIntPtr_IN As IntPtr, ByVal LengthInteger_IN As Integer, ByVal DataIntPtr_IN As IntPtr, ByVal IsEndBoolean_IN As Boolean)

        WindowHandle = WindowHandleIntPtr_IN
        Length = LengthInteger_IN
        Data = DataIntPtr_IN
        IsEnd = IsEndBoolean_IN

    End Sub 'New

End Class 'MedicsCommunicationReceiveAddressEventArgs

'Row received by the listener socket
Public Class MedicsCommunicationReceiveListenerEventArgs : Inherits EventArgs

    Public ReadOnly Data As String        'Row received
    Public ReadOnly Stream As NetworkStream        'Listener connection

    Public Sub New(ByVal DataString_IN As String, ByVal Stream_IN As NetworkStream)

        Data = DataString_IN
        Stream = Stream_IN

    End Sub 'New

End Class 'MedicsCommunicationReceiveListenerEventArgs

'Result of ServerLogon
Public Class LogonStatusClass

    Public Property LogonSuccess As Boolean = False
    Public Property UserCountExceeded As Boolean = False
    Public Property InvalidUsercountFormat As Boolean = False
    Public Property AskToLogoffOtherLocations As Boolean = False
    Public Property LogonMessage As String = ""
    Public Property TelnetUsername As String = ""
    Public Property TelnetPassword As String = ""
    Public Property License As String = ""
    Public Property ServerOS As String = ""
    Public Property InvokeCommunication As String = ""
    Public Property UpdateFilename As String = ""
    Public Property ServerVersion As String = ""

End Class 'LogonStatusClass
