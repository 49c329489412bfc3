Option Explicit On
Option Strict On

Module GlobalsCode
    Public Const FORMAT_DATE As String = "yyyy/MM/dd HH:mm:ss.ffffff"
    Public Const COMMON_DELIMITER As String = "~"
    ''' <summary>
    ''' Separates the two parts of a trace message. Like INNER_DELIMITER it is a control character
    ''' (record and unit separator), so accented text such as "José" or "Noël" splits nothing.
    ''' </summary>
    Public Const MESSAGE_DELIMITER As String = ChrW(30)
    ''' <summary>
    ''' Separates the fields in both info classes; values must not contain it.
    ''' </summary>
    Public Const INNER_DELIMITER As String = ChrW(31)
    ''' <summary>Retrace counts passed to TraceInfoClass.Parse.</summary>
    Public Enum TraceIndex
        MessageHeader = 0
    End Enum
End Module
