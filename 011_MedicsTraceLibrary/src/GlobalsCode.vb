Option Explicit On
Option Strict On

Module GlobalsCode
    Public Const FORMAT_DATE As String = "yyyy/MM/dd HH:mm:ss.ffffff"
    Public Const COMMON_DELIMITER As String = "~"
    Public Const MESSAGE_DELIMITER As String = "é"
    ''' <summary>
    ''' Separates the fields in both info classes; values must not contain it.
    ''' </summary>
    Public Const INNER_DELIMITER As String = "ë"
    ''' <summary>Retrace counts passed to TraceInfoClass.Parse.</summary>
    Public Enum TraceIndex
        MessageHeader = 0
    End Enum
End Module
