Imports System.IO
Imports MedicsTraceLibrary
Imports Xunit

' The listener and filter are attached by this test assembly's App.config, as a program's config does.
Public Class TraceLibraryTests

    ''' <summary>
    ''' Every test reads this one shared log file, written by the configured listener under the
    ''' common application data folder.
    ''' </summary>
    Private Shared ReadOnly LogFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Contoso", "Tracelogs", "MedicsTrace.log")

    Private Shared Function LogLines(marker As String) As String()
        ' The file also holds lines from earlier runs and other tests, so each test tags its
        ' messages with a fresh GUID and keeps only the lines containing it.
        Return File.ReadAllLines(LogFile).Where(Function(l) l.Contains(marker)).ToArray
    End Function

    <Fact>
    Public Sub EventAndExceptionChainReachTheLog()
        Dim info As New ApplicationInfoClass With {.ApplicationProductCode = "VBTests"}
        Dim source As New TraceSourceClass(info, "VBTESTS", SourceLevels.All)
        Dim marker As String = Guid.NewGuid.ToString("N")
        source.TraceEvent(TraceEventType.Information, 7, "event " & marker)
        ' Each exception in the chain gets its own line, the inner one prefixed "[1]", so with the
        ' event there are three lines. Fields are tab-separated, and field 1 holds the product
        ' code.
        source.TraceException(8, New InvalidOperationException("outer " & marker, New IOException("inner " & marker)))

        Dim lines As String() = LogLines(marker)
        Assert.Equal(3, lines.Length)
        Assert.Equal("VBTests", lines(0).Split(ControlChars.Tab)(1))
        Assert.Contains("event " & marker, lines(0))
        Assert.Contains("InvalidOperationException - outer " & marker, lines(1))
        Assert.Contains("[1] IOException - inner " & marker, lines(2))
    End Sub

    <Fact>
    Public Sub ThrownExceptionsStackReachesTheLog()
        Dim marker As String = Guid.NewGuid.ToString("N")
        Try
            Throw New InvalidOperationException("thrown " & marker)
        Catch ex As InvalidOperationException
            Dim source As New TraceSourceClass(New ApplicationInfoClass, "VBTESTS", SourceLevels.All)
            source.TraceException(9, ex)
        End Try
        Assert.Contains("TraceLibraryTests.ThrownExceptionsStackReachesTheLog", LogLines(marker).Single.Split(ControlChars.Tab)(9))
    End Sub

    <Fact>
    Public Sub AccentedTextKeepsEveryField()
        Dim marker As String = Guid.NewGuid.ToString("N")
        Dim source As New TraceSourceClass(New ApplicationInfoClass With {.ClientUsername = "José"}, "VBTESTS", SourceLevels.All)
        source.TraceEvent(TraceEventType.Warning, 5, "Noël " & marker)
        Dim fields As String() = LogLines(marker).Single.Split(ControlChars.Tab)
        ' Non-ASCII text must survive writing and reading back: field 3 holds the client username
        ' and field 8 the message.
        Assert.Equal({"José", "Noël " & marker}, {fields(3), fields(8)})
    End Sub

    <Fact>
    Public Sub PlainTextWithTwoColonsIsKept()
        Dim marker As String = Guid.NewGuid.ToString("N")
        ' A plain TraceSource, not TraceSourceClass, must still yield fields 5 to 8 as source
        ' name, event type, id and message. The colons inside the message must not split it.
        Dim plain As New TraceSource("VBTESTS", SourceLevels.All)
        plain.TraceEvent(TraceEventType.Warning, 6, "Due at: 10:30 " & marker)
        Dim fields As String() = LogLines(marker).Single.Split(ControlChars.Tab)
        Assert.Equal({"VBTESTS", "Warning", "6", "Due at: 10:30 " & marker}, fields.Skip(5).Take(4).ToArray)
    End Sub

    <Fact>
    Public Sub ExcludedSourceIsDropped()
        Dim marker As String = Guid.NewGuid.ToString("N")
        ' The configured filter is expected to drop the source named VBTESTSEXCLUDED. A source at
        ' Warning level drops Information events, so only the "kept" message reaches the log.
        Dim excluded As New TraceSourceClass(New ApplicationInfoClass, "VBTESTSEXCLUDED", SourceLevels.All)
        excluded.TraceEvent(TraceEventType.Warning, 1, "dropped " & marker)
        Dim kept As New TraceSourceClass(New ApplicationInfoClass, "VBTESTS", SourceLevels.Warning)
        kept.TraceEvent(TraceEventType.Information, 2, "below level " & marker)
        kept.TraceEvent(TraceEventType.Warning, 3, "kept " & marker)
        Assert.Equal({"kept " & marker}, LogLines(marker).Select(Function(l) l.Split(ControlChars.Tab)(8)).ToArray)
    End Sub

    <Fact>
    Public Sub MessagePacketRoundTrips()
        Dim info As New ApplicationInfoClass With {.ApplicationProductCode = "VBTests", .ClientUsername = "jdoe", .ClientEntity = "3"}
        Dim packet As New TraceMessageClass(info, "hello")
        ' Parsing the ToString form back must give an identical string, with the client username
        ' and the message text restored.
        Dim parsed As New TraceMessageClass(packet.ToString)
        Assert.Equal(packet.ToString, parsed.ToString)
        Assert.Equal("jdoe", parsed.ApplicationInfo.ClientUsername)
        Assert.Equal("hello", parsed.TraceInfo.MessageText)
    End Sub
End Class
