Imports MedicsProcess2
Imports Xunit

Public Class ProcessTests

    <Fact>
    Public Sub ComClientRunsAProcessAndReadsItsExitCode()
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
        Assert.False(Watched.WaitForExit(100))
        Assert.True(Watched.Kill())
        Assert.True(Watched.WaitForExit(5000))
        Assert.True(ExitedRaised.Wait(5000))
        Assert.False(Watched.Start("/no/such/program"))
    End Sub

    <Fact>
    Public Sub SpecialFolderAnswersDefinedValuesOnly()
        Dim folders As New SpecialFoldersClass
        Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), folders.GetSpecialFolder(Environment.SpecialFolder.CommonApplicationData))
        Assert.Equal("", folders.GetSpecialFolder(CType(9999, Environment.SpecialFolder)))
    End Sub
End Class
