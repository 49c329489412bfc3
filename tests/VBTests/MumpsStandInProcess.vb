Imports System.Net
Imports System.Net.Sockets

' Starts stubs/MumpsStandIn on a free 127.0.0.1 port for one test (it stops by itself after two minutes).
Public Class MumpsStandInProcess
    Implements IDisposable

    Public ReadOnly Port As Integer
    Private ReadOnly StandIn As Process

    Public Sub New(Optional options As String = "", Optional port As Integer = 0)
        Me.Port = port
        If port = 0 Then
            Dim probe As New TcpListener(IPAddress.Loopback, 0)
            probe.Start()
            Me.Port = CType(probe.LocalEndpoint, IPEndPoint).Port
            probe.Stop()
        End If
        StandIn = Process.Start(ProgramStartInfo("MumpsStandIn.exe", Me.Port & " 120 " & options))
        StandIn.StandardOutput.ReadLine()
    End Sub

    ' A program built beside the tests, run by Mono where the tests run on it; its output is read by the test.
    Public Shared Function ProgramStartInfo(exeName As String, arguments As String) As ProcessStartInfo
        Dim exe As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, exeName)
        Dim onMono As Boolean = Type.GetType("Mono.Runtime") IsNot Nothing
        Return New ProcessStartInfo(If(onMono, "mono", exe), If(onMono, """" & exe & """ ", "") & arguments) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not StandIn.HasExited Then StandIn.Kill()
        StandIn.Dispose()
    End Sub
End Class
