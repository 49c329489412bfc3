''' <summary>
''' Shares one application-info object and one library-named trace source, filtered at
''' SourceLevels.Error, across the library.
''' </summary>
Friend Module GlobalsModule

    Friend ApplicationInfoF As New MedicsTraceLibrary.ApplicationInfoClass()
    Public Const TRACE_SOURCE_NAME As String = "MedicsTransImagesLibrary"
    Friend TraceSourceF As New MedicsTraceLibrary.TraceSourceClass(ApplicationInfoF, TRACE_SOURCE_NAME, Diagnostics.SourceLevels.Error)

End Module
