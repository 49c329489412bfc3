Option Strict On

'Base of every failure this library throws; the communication loops catch it to rethrow as is
Public Class MedicsCommunicationException : Inherits Exception
    Public Sub New(ByVal MessageString_IN As String)
        MyBase.New(MessageString_IN)
    End Sub 'New
    Public Sub New(ByVal MessageString_IN As String, ByVal InnerException_IN As Exception)
        MyBase.New(MessageString_IN, InnerException_IN)
    End Sub 'New
End Class 'MedicsCommunicationException

'Server closed the connection - the request is sent again on a new connection
Public Class MedicsCommunicationConnectionClosedException : Inherits MedicsCommunicationException
    Public Sub New(ByVal MessageString_IN As String)
        MyBase.New(MessageString_IN)
    End Sub 'New
    Public Sub New(ByVal MessageString_IN As String, ByVal InnerException_IN As Exception)
        MyBase.New(MessageString_IN, InnerException_IN)
    End Sub 'New
End Class 'MedicsCommunicationConnectionClosedException

'Network failure - the request is retried once
Public Class MedicsCommunicationNetworkFailureException : Inherits MedicsCommunicationException
    Public Sub New(ByVal MessageString_IN As String)
        MyBase.New(MessageString_IN)
    End Sub 'New
End Class 'MedicsCommunicationNetworkFailureException

'Cannot connect to the server or use the socket
Public Class MedicsCommunicationConnectionFailureException : Inherits MedicsCommunicationException
    Public Sub New(ByVal MessageString_IN As String)
        MyBase.New(MessageString_IN)
    End Sub 'New
    Public Sub New(ByVal MessageString_IN As String, ByVal InnerException_IN As Exception)
        MyBase.New(MessageString_IN, InnerException_IN)
    End Sub 'New
End Class 'MedicsCommunicationConnectionFailureException

'Error sending or receiving
Public Class MedicsCommunicationCommunicationFailureException : Inherits MedicsCommunicationException
    Public Sub New(ByVal MessageString_IN As String, ByVal InnerException_IN As Exception)
        MyBase.New(MessageString_IN, InnerException_IN)
    End Sub 'New
End Class 'MedicsCommunicationCommunicationFailureException

'Cannot resolve the server or bind the listener
Public Class MedicsCommunicationInitializationFailureException : Inherits MedicsCommunicationException
    Public Sub New(ByVal MessageString_IN As String, ByVal InnerException_IN As Exception)
        MyBase.New(MessageString_IN, InnerException_IN)
    End Sub 'New
End Class 'MedicsCommunicationInitializationFailureException

'Window handle received is not the one sent
Public Class MedicsCommunicationInvalidHandleException : Inherits MedicsCommunicationException
    Public Sub New(ByVal MessageString_IN As String)
        MyBase.New(MessageString_IN)
    End Sub 'New
End Class 'MedicsCommunicationInvalidHandleException

'Row length cannot be read or is too large
Public Class MedicsCommunicationInvalidLengthException : Inherits MedicsCommunicationException
    Public Sub New(ByVal MessageString_IN As String)
        MyBase.New(MessageString_IN)
    End Sub 'New
End Class 'MedicsCommunicationInvalidLengthException

'Response does not start with |OK||
Public Class MedicsCommunicationMissingBeginningException : Inherits MedicsCommunicationException
    Public Sub New(ByVal MessageString_IN As String)
        MyBase.New(MessageString_IN)
    End Sub 'New
End Class 'MedicsCommunicationMissingBeginningException

'Response rows do not end with |END|
Public Class MedicsCommunicationMissingEndException : Inherits MedicsCommunicationException
    Public Sub New(ByVal MessageString_IN As String)
        MyBase.New(MessageString_IN)
    End Sub 'New
End Class 'MedicsCommunicationMissingEndException

'Server answered ERROR in place of a row length
Public Class MedicsCommunicationServerErrorException : Inherits MedicsCommunicationException
    Public Sub New(ByVal MessageString_IN As String)
        MyBase.New(MessageString_IN)
    End Sub 'New
End Class 'MedicsCommunicationServerErrorException

'Server answered |OK||ERROR: with the error text
Public Class MedicsCommunicationServerException : Inherits MedicsCommunicationException
    Public Sub New(ByVal MessageString_IN As String)
        MyBase.New(MessageString_IN)
    End Sub 'New
End Class 'MedicsCommunicationServerException

'No connection within the server timeout
Public Class MedicsCommunicationTimeoutException : Inherits MedicsCommunicationException
    Public Sub New(ByVal MessageString_IN As String)
        MyBase.New(MessageString_IN)
    End Sub 'New
End Class 'MedicsCommunicationTimeoutException
