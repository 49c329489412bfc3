' Holds one shared application-info object and an error-level trace source built from it, and
' offers a startup routine that fills in any missing product code and version before logging a
' start event.
Imports MedicsTraceLibrary
Imports System.Diagnostics

<CLSCompliant(True)> Friend Module CommonCodeModule

  Public Const TRACE_SOURCE_NAME As String = "MedicsProcess2"

  Public ApplicationInfoG As New ApplicationInfoClass
  ''' <summary>
  ''' Depends on ApplicationInfoG having been created on the line above, since module fields
  ''' initialize in declaration order.
  ''' </summary>
  Public TraceSourceG As New TraceSourceClass(ApplicationInfoG, TRACE_SOURCE_NAME, SourceLevels.Error)

  Public Sub TracingStart()

    Try

      ' Keeps values that were set earlier.
      If ApplicationInfoG.ApplicationProductCode = "" Then

        ApplicationInfoG.ApplicationProductCode = TRACE_SOURCE_NAME
        ApplicationInfoG.ApplicationVersion = My.Application.Info.Version

      End If

      TraceSourceG.TraceEvent(TraceEventType.Information, 0, TRACE_SOURCE_NAME & " Starting")

    Catch caught As System.Exception

      ' Startup failures are logged with event id 10, not rethrown.
      TraceSourceG.TraceException(10, caught)

    End Try

  End Sub


End Module
