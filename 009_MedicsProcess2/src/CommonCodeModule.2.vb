Imports MedicsTraceLibrary

''' <summary>
''' One trace source is shared by every instance in this module.
''' </summary>
Public Module CommonCodeModule
    Public TraceSourceG As TraceSourceClass

    Public Sub TracingStart()
        ' Every new ProcessClass calls this, replacing the shared source, so all instances write
        ' through the most recently created one.
        TraceSourceG = New TraceSourceClass("Process2")
    End Sub
End Module
