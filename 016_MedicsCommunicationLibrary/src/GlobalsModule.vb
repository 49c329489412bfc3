Friend Module GlobalsModule

    'Application information sent with every trace and request of this library
    Friend ApplicationInfoF As New MedicsTraceLibrary.ApplicationInfoClass()
    Public Const TRACE_SOURCE_NAME As String = "MedicsCommunicationLibrary"
    'Shared by every class in this library and created with SourceLevels.Error
    Friend TraceSourceF As New MedicsTraceLibrary.TraceSourceClass(ApplicationInfoF, TRACE_SOURCE_NAME, Diagnostics.SourceLevels.Error)

End Module
