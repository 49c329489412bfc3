Imports System.Collections
Imports System.Diagnostics
Imports System.IO
Imports System.Reflection
Imports Xunit

Public Class MedicsBrowserReportsTests
    ' A report link of each kind starts the practice program (the stand-in records its arguments) with the
    ' silent-login argument for that module.
    <Fact>
    Public Sub OpenModuleStartsThePracticeProgramWithEachLinksLogin()
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        Dim record As String = Path.Combine(folder, "GARVOVAN.args.txt")
        ' A stale record would shift the lines, and line i must belong to link i.
        File.Delete(record)
        Dim utils As Type = GetType(MedicsBrowserReports.frmBrowseView).Assembly.GetType("MedicsBrowserReports.Utils")
        ' Names of static fields on Utils with the values the argument is built from;
        ' NoVersionCheck set to True adds the quoted ending.
        Dim settings As Object(,) = {{"PremierFileLoc", Path.Combine(folder, "GARVOVAN.exe")}, {"AllowedPremNumber", 10}, {"UserName", "joe"},
                                     {"Password", "pw"}, {"IPAddress", "127.0.0.1"}, {"Port", "5001"}, {"Entity", "E1"}, {"NoVersionCheck", True}}
        For i As Integer = 0 To settings.GetUpperBound(0)
            utils.GetField(CStr(settings(i, 0))).SetValue(Nothing, settings(i, 1))
        Next
        ' clicked element, its parent, the module part of the argument
        Dim links As String(,) = {{"<A class=bt href=""#"">T</A>", "<DIV tid=""12-3""><A class=bt>T</A></DIV>", "<AI_OPEN>Y</AI_OPEN><TRAN>12/3</TRAN>"},
                                  {"<A class=""BA"">A</A>", "<DIV pid=""101-111111"">", "<AI_OPEN>Y</AI_OPEN><ACCT>101/111111</ACCT><TRAN>ALL</TRAN>"},
                                  {"<A class = 'bd'>D</A>", "<DIV pid=""7?8"">", "<DEMO_OPEN>Y</DEMO_OPEN><ACCT>7/8</ACCT>"},
                                  {"<A>S</A>", "<DIV sid='5&6'>", "<SCH_OPEN>Y</SCH_OPEN><SCH_DATA>5&amp;6</SCH_DATA>"},
                                  {"<A>L</A>", "<DIV>", ""}}
        Try
            ' Per the table, tid 12-3 gives TRAN 12/3; pid 101-111111 on a BA link gives ACCT
            ' 101/111111 with TRAN ALL; pid 7?8 on a bd link gives ACCT 7/8; sid 5&6 gives
            ' SCH_DATA with the & escaped; a plain DIV adds nothing.
            For i As Integer = 0 To links.GetUpperBound(0)
                Dim clicked As String = links(i, 0), parent As String = links(i, 1)
                ' On a thread, so that a message box in place of a start fails the test instead of hanging it.
                Dim open As New Threading.Thread(Sub() utils.GetMethod("OpenModule").Invoke(Nothing, {clicked, parent}))
                open.IsBackground = True
                open.Start()
                Assert.True(open.Join(20000), "OpenModule did not return")
                For wait As Integer = 1 To 100
                    If File.Exists(record) AndAlso File.ReadAllLines(record).Length > i Then Exit For
                    Threading.Thread.Sleep(100)
                Next
                Assert.Equal("<SILENTLOGIN><SINGLEMODULE><USER>joe</USER><PWD>pw</PWD>" & links(i, 2) &
                             "<IP>127.0.0.1</IP><PORT>5001</PORT><ENTITY>E1</ENTITY> ""no version check""", File.ReadAllLines(record)(i))
            Next
        Finally
            ' AllOpenedHandles is a private static list of the ids of processes started; killing
            ' them here runs even after a failed assertion.
            For Each id As Long In CType(utils.GetField("AllOpenedHandles", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), ArrayList)
                Process.GetProcessById(CInt(id)).Kill()
            Next
        End Try
    End Sub
End Class
