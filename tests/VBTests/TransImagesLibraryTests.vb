Imports System.IO
Imports Xunit

Public Class TransImagesLibraryTests

    ' The COM client stand-in, with the stand-in registry: prints the image folder, then syncs it.
    Private Shared Function RunCaller(port As Integer) As String
        ' Reading StandardOutput needs ProgramStartInfo to redirect it. The caller's first output
        ' line, the local image folder, is read before waiting for the caller to exit.
        Dim info As ProcessStartInfo = MumpsStandInProcess.ProgramStartInfo("TransImagesCaller.exe", port.ToString)
        ' The registry folder is resolved five levels above the test output directory.
        info.EnvironmentVariables("MONO_REGISTRY_PATH") = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/registry"))
        Using caller As Process = Process.Start(info)
            Dim folder As String = caller.StandardOutput.ReadLine()
            Assert.True(caller.WaitForExit(60000))
            Assert.Equal(0, caller.ExitCode)
            Return folder
        End Using
    End Function

    <Fact>
    Public Sub LoadImagesFetchesMissingFilesThenOnlyThoseWhoseSizeDiffers()
        Dim served As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        File.WriteAllBytes(Path.Combine(served, "a.png"), {137, 80, 78, 71, 1, 2, 3})
        File.WriteAllBytes(Path.Combine(served, "b.jpg"), {255, 216, 255, 124, 0})
        Dim local As String = "/tmp/GARVOVAN/Common/Images"
        ' The local folder is removed first so the first run has to fetch both files.
        If Directory.Exists(local) Then Directory.Delete(local, True)

        ' The process started here serves the temporary folder given after "images=", and
        ' RunCaller connects to it through its Port.
        Using standIn As New MumpsStandInProcess("images=" & served)
            Assert.Equal(local, RunCaller(standIn.Port))
            Assert.Equal({"a.png", "b.jpg"}, Directory.GetFiles(local).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
            Assert.Equal(File.ReadAllBytes(Path.Combine(served, "b.jpg")), File.ReadAllBytes(Path.Combine(local, "b.jpg")))

            ' a.png gets new bytes but keeps its length of 7, so the second run leaves the local
            ' copy unchanged. b.jpg grows from 5 to 6 bytes, so it is fetched again.
            File.WriteAllBytes(Path.Combine(served, "a.png"), {137, 80, 78, 71, 9, 9, 9})
            File.WriteAllBytes(Path.Combine(served, "b.jpg"), {255, 216, 255, 124, 0, 217})
            RunCaller(standIn.Port)
            Assert.Equal({137, 80, 78, 71, 1, 2, 3}, File.ReadAllBytes(Path.Combine(local, "a.png")))
            Assert.Equal(File.ReadAllBytes(Path.Combine(served, "b.jpg")), File.ReadAllBytes(Path.Combine(local, "b.jpg")))
        End Using
    End Sub
End Class
