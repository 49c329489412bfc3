Imports MedicsProcess2
Imports Xunit

''' <summary>
''' Exercises MedicsProcess2.ProcessClass both late-bound through its COM name and early-bound
''' through WithEvents fields whose handlers record the Exited and output events, plus
''' SpecialFoldersClass lookups.
''' </summary>
Public Class ProcessTests

    <Fact>
    Public Sub ComClientRunsAProcessAndReadsItsExitCode()
        ' Created by its COM name and called late-bound, as a COM client would.
        Dim process As Object = CreateObject("MedicsProcess2.ProcessClass")
        Assert.True(process.Start("sh", "-c ""exit 3"""))
        process.WaitForExit()
        Assert.True(process.HasExited())
        Assert.Equal(3, process.ExitCode())
    End Sub

    Private WithEvents Watched As ProcessClass
    Private ExitedRaised As New Threading.ManualResetEventSlim

    Private Sub Watched_Exited() Handles Watched.Exited
        ExitedRaised.Set()
    End Sub

    <Fact>
    Public Sub KillEndsTheProcessAndRaisesExited()
        Watched = New ProcessClass
        Assert.True(Watched.Start("sleep", "30"))
        ' The sleep is still running, so a 100 ms wait returns False.
        Assert.False(Watched.WaitForExit(100))
        Assert.True(Watched.Kill())
        Assert.True(Watched.WaitForExit(5000))
        Assert.True(ExitedRaised.Wait(5000))
        ' A program that cannot be found makes Start return False instead of throwing.
        Assert.False(Watched.Start("/no/such/program"))
    End Sub

    Private WithEvents Talking As ProcessClass
    Private ReceivedLines As New Concurrent.ConcurrentQueue(Of String)

    ''' <summary>
    ''' One handler serves both output and error lines; a Nothing line is skipped.
    ''' </summary>
    Private Sub Talking_DataReceived(ByVal line As String) Handles Talking.OutputDataReceived, Talking.ErrorDataReceived
        If line IsNot Nothing Then ReceivedLines.Enqueue(line)
    End Sub

    <Fact>
    Public Sub SunkClientReceivesOutputAndErrorLines()
        Talking = New ProcessClass
        Assert.True(Talking.Start("sh", "-c ""echo out; echo err 1>&2"""))
        Talking.WaitForExit()
        ' Sorted, since lines from the two streams may arrive in either order.
        Assert.Equal({"err", "out"}, ReceivedLines.OrderBy(Function(l) l).ToArray)
    End Sub

    <Fact>
    Public Sub SpecialFolderAnswersDefinedValuesOnly()
        Dim folders As New SpecialFoldersClass
        Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), folders.GetSpecialFolder(Environment.SpecialFolder.CommonApplicationData))
        ' An undefined enum value gives an empty string.
        Assert.Equal("", folders.GetSpecialFolder(CType(9999, Environment.SpecialFolder)))
    End Sub
End Class
