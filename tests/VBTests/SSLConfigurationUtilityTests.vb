Imports System.Diagnostics
Imports System.IO
Imports Xunit

Public Class SSLConfigurationUtilityTests

    ''' <summary>Runs the utility's command line as the README does; it must end without a window.</summary>
    Private Shared Sub Run(ByVal Arguments As String)
        ' The utility is expected next to the test assembly. It is started through mono with its
        ' path quoted, so a path containing spaces stays one argument.
        Dim Utility As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SSLConfigurationUtility.exe")
        Using Running As Process = Process.Start(New ProcessStartInfo("mono", """" & Utility & """ " & Arguments) With {.UseShellExecute = False})
            ' A run still going after 60 seconds is killed, and success requires exit code 0.
            If Not Running.WaitForExit(60000) Then Running.Kill()
            Assert.Equal(0, Running.ExitCode)
        End Using
    End Sub

    <Fact>
    Public Sub CommandLineWritesAndMergesConfiguration()
        Dim Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim ConfigFile As String = Path.Combine(Folder, "stunnel.conf")
        Directory.CreateDirectory(Folder)
        Try
            ' A new file is expected to get global options, certificate lines and a [mumps]
            ' section. That section's accept comes from LOCALPORT and its connect from
            ' SERVERIP:SERVERPORT.
            Run("/CONFIGFILE:" & ConfigFile & " /SERVERIP:127.0.0.1 /SERVERPORT:6000 /LOCALPORT:5001")
            Assert.Equal({"socket=l:TCP_NODELAY=1", "socket=r:TCP_NODELAY=1", "client=yes", "taskbar=yes",
                          "cert=cert/ADSPGAcert.pem", "key=cert/VALLENEXKeyC.pem", "[mumps]", "accept=5001", "connect=127.0.0.1:6000"},
                         File.ReadAllLines(ConfigFile))

            File.WriteAllLines(ConfigFile, {"cert=mine.pem", "[other]", "accept=1", "[MUMPS]", "connect = old:1"})
            ' Switch and section names match regardless of case. The existing file keeps its own
            ' values and other sections, gains only the missing lines, and has connect's value
            ' replaced after "=" with its key text kept.
            Run("/configfile:" & ConfigFile & " /ServerIP:127.0.0.1 /SERVERPORT:6001 /LOCALPORT:5002")
            Assert.Equal({"cert=mine.pem", "key=cert/VALLENEXKeyC.pem", "[other]", "accept=1", "[MUMPS]", "connect =127.0.0.1:6001", "accept=5002"},
                         File.ReadAllLines(ConfigFile))
        Finally
            Directory.Delete(Folder, True)
        End Try
    End Sub
End Class
