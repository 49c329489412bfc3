' Holds the library-wide application info object, the trace source built on it, and date constants
' used by the date dialog. TracingStart writes a startup event to that trace source and logs any
' exception it hits to the same source.
Option Explicit On
Option Strict On

Imports MedicsTraceLibrary

Module CommonProceduresCode

    Public ApplicationInfoG As New ApplicationInfoClass
    Public TraceSourceG As New TraceSourceClass(ApplicationInfoG, TRACE_SOURCE_NAME, Diagnostics.SourceLevels.Error)

    Public Const TRACE_SOURCE_NAME As String = "MedicsRequiredLibrary"
    Public Const FORMAT_DATE As String = "MM/dd/yyyy"
    Public Const MASK_DATE As String = "00/00/0000"
    Public Const MASK_DATE_BLANK As String = "  /  /"
    Public Const DATE_MINIMUM As DateTime = #1/1/1850#

#Region "Trace Messages"
    Public Sub TracingStart()
        Try
            ' An empty product code means nothing has set it yet, so the library fills in its own
            ' name and assembly version before the first trace.
            If ApplicationInfoG.ApplicationProductCode = "" Then
                ApplicationInfoG.ApplicationProductCode = TRACE_SOURCE_NAME
                ApplicationInfoG.ApplicationVersion = My.Application.Info.Version
            End If
            TraceSourceG.TraceEvent(Diagnostics.TraceEventType.Information, 0, TRACE_SOURCE_NAME & " Starting")
        Catch Exp As Exception
            TraceSourceG.TraceException(0, Exp)
        End Try
    End Sub
#End Region

End Module
