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
        Dim exe As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MumpsStandIn.exe")
        Dim arguments As String = Me.Port & " 120 " & options
        Dim onMono As Boolean = Type.GetType("Mono.Runtime") IsNot Nothing
        Dim info As New ProcessStartInfo(If(onMono, "mono", exe), If(onMono, """" & exe & """ ", "") & arguments) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        StandIn = Process.Start(info)
        StandIn.StandardOutput.ReadLine()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not StandIn.HasExited Then StandIn.Kill()
        StandIn.Dispose()
    End Sub
End Class
