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
        Dim dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MedicsSignature.exe") & """ ""PATH=" & dir & "\sig.gif;" & dir & "\sig.jpg""")
        info.UseShellExecute = False
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using program As Process = Process.Start(info)
            Try
                Dim pad As String = ""
                For i As Integer = 1 To 60
                    If pad = "" Then Threading.Thread.Sleep(500) : pad = Xdotool("search --name ^SigPlusNET1$").Split({vbLf(0)})(0)
                Next
                Dim geometry As String() = Xdotool("getwindowgeometry --shell " & pad).Split({"="c, vbLf(0)}) ' WINDOW=.. X=.. Y=..
                Dim x As Integer = CInt(geometry(3)), y As Integer = CInt(geometry(5))
                ' Ink across the signature window, then a click on hot spot 3 (OK) in the LCD's top right.
                Xdotool(String.Format("mousemove {0} {1} mousedown 1 sleep 0.2 mousemove {2} {3} sleep 0.2 mousemove {4} {1} sleep 0.2 mouseup 1 sleep 0.3 mousemove {5} {6} click 1",
                                      x + 60, y + 100, x + 150, y + 60, x + 250, x + 330, y + 25))
                Assert.True(program.WaitForExit(20000))
            Finally
                If Not program.HasExited Then program.Kill()
            End Try
        End Using
        For Each file As String In {"sig.gif", "sig.jpg"}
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
