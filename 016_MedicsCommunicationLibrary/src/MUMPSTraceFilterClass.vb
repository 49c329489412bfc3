' Trace filter that passes an event only when the flag given at construction is true, the event's
' source is not this library, and the message parses as a TraceMessageClass whose application info
' names a client username, client entity and product code.
Imports System.Diagnostics
Imports MedicsTraceLibrary
Imports MedicsTraceLibrary.TraceMessageClass

Public Class MUMPSTraceFilterClass
    Inherits TraceFilter

    ''' <summary>
    ''' Fixed at construction; when False, ShouldTrace rejects every event whatever its content.
    ''' </summary>
    Private ServerValidBooleanM As Boolean = False

    Public Sub New(ByVal ServerValidBoolean_IN As Boolean)
        ServerValidBooleanM = ServerValidBoolean_IN
    End Sub


    Public Overrides Function ShouldTrace(ByVal cache As TraceEventCache, _
                                           ByVal source As String, _
                                           ByVal eventType As TraceEventType, _
                                           ByVal id As Integer, _
                                           ByVal formatOrMessage As String, _
                                           ByVal args() As Object, _
                                           ByVal data1 As Object, _
                                           ByVal data() As Object) _
          As Boolean
        ' Both sides are trimmed and upper-cased, so a source of " medicscommunicationlibrary "
        ' still counts as this library and is rejected.
        Dim ThisLibraryName As String = "MedicsCommunicationLibrary".Trim.ToUpper

        Dim OtherSource_B As Boolean
        Dim ThisXMLTrace_B As Boolean
        Dim ThisTraceMessageClass As TraceMessageClass

        '---------------------------------------------------------------------
        ' If the source is this library, do not trace
        '

        OtherSource_B = Not (source.Trim.ToUpper = ThisLibraryName)

        '---------------------------------------------------------------------
        ' If the message is not XML, do not trace
        '
        ThisXMLTrace_B = False
        ' Messages not starting with the class name (or none, as from TraceData) are never parsed and stay rejected.
        If formatOrMessage IsNot Nothing AndAlso formatOrMessage.StartsWith(TraceMessageClass.ClassName) Then
            ThisTraceMessageClass = New TraceMessageClass(formatOrMessage)
            With ThisTraceMessageClass.ApplicationInfo
                ' If any one of the three fields is empty, the message is rejected, so all three
                ' must be filled.
                ThisXMLTrace_B = _
                        Not (.ClientUsername = "" OrElse _
                             .ClientEntity = "" OrElse _
                             .ApplicationProductCode = "")
            End With
        End If


        ' Passes only when all three conditions hold.
        Return ServerValidBooleanM And OtherSource_B And ThisXMLTrace_B

    End Function


End Class
