Imports System.Diagnostics
Imports System.Drawing
Imports System.IO
Imports Xunit

' Drives the pad stand-in with xdotool, so nothing else may use the display meanwhile.
<CollectionDefinition("Display", DisableParallelization:=True)>
Public Class DisplayCollection
End Class

<Collection("Display")>
Public Class MedicsSignatureTests
    ' A stroke on the pad, then its OK hot spot: the one signature image lands in both files.
    <Fact>
    Public Sub OkSavesTheInkAsGifAndJpeg()
        SignAndSave(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MedicsSignature.exe"), False)
    End Sub

    ' Without its bitmaps the program says so twice, and OK before any ink leaves the pad waiting for it.
    <Fact>
    Public Sub OkWithoutInkOrBitmapsKeepsThePadWaiting()
        Dim bin As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        For Each file As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            If file.EndsWith(".dll") OrElse Path.GetFileName(file).StartsWith("MedicsSignature.exe") Then IO.File.Copy(file, Path.Combine(bin, Path.GetFileName(file)))
        Next
        SignAndSave(Path.Combine(bin, "MedicsSignature.exe"), True)
    End Sub

    Private Sub SignAndSave(exe As String, withoutBitmaps As Boolean)
        Dim dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        Dim info As New ProcessStartInfo("mono", """" & exe & """ ""PATH=" & dir & "\sig.gif;" & dir & "\sig.jpg""")
        info.UseShellExecute = False
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using program As Process = Process.Start(info)
            Try
                If withoutBitmaps Then
                    For Each title As String In {"^ERROR$", "^Error$"}
                        Xdotool("windowfocus " & Visible(title) & " sleep 0.3 key Return")
                    Next
                End If
                Dim geometry As String() = Xdotool("getwindowgeometry --shell " & Visible("^SigPlusNET1$")).Split({"="c, vbLf(0)}) ' WINDOW=.. X=.. Y=..
                Dim x As Integer = CInt(geometry(3)), y As Integer = CInt(geometry(5))
                If withoutBitmaps Then Xdotool(String.Format("mousemove {0} {1} click 1 sleep 1.5", x + 330, y + 25))
                ' Ink across the signature window, then a click on hot spot 3 (OK) in the LCD's top right.
                Xdotool(String.Format("mousemove {0} {1} mousedown 1 sleep 0.2 mousemove {2} {3} sleep 0.2 mousemove {4} {1} sleep 0.2 mouseup 1 sleep 0.3 mousemove {5} {6} click 1",
                                      x + 60, y + 100, x + 150, y + 60, x + 250, x + 330, y + 25))
                Assert.True(program.WaitForExit(20000))
            Finally
                If Not program.HasExited Then program.Kill()
            End Try
        End Using
        For Each file As String In {"sig.gif", "sig.jpg"}
            Assert.True(IO.File.Exists(Path.Combine(dir, file)), file & " not saved")
            Using image As New Bitmap(Path.Combine(dir, file))
                Dim dark As Integer = 0
                For px As Integer = 0 To image.Width - 1
                    For py As Integer = 0 To image.Height - 1
                        If image.GetPixel(px, py).GetBrightness() < 0.5 Then dark += 1
                    Next
                Next
                Assert.True(dark > 50, file & " holds no ink")
            End Using
        Next
    End Sub

    ' The first shown window whose title matches, waited for up to 30 seconds.
    Private Function Visible(title As String) As String
        Dim window As String = ""
        For i As Integer = 1 To 60
            If window = "" Then Threading.Thread.Sleep(500) : window = Xdotool("search --onlyvisible --name " & title).Split({vbLf(0)})(0)
        Next
        Return window
    End Function

    Private Function Xdotool(arguments As String) As String
        Dim info As New ProcessStartInfo("xdotool", arguments)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Using tool As Process = Process.Start(info)
            Dim output As String = tool.StandardOutput.ReadToEnd().Trim()
            tool.WaitForExit()
            Return output
        End Using
    End Function
End Class
