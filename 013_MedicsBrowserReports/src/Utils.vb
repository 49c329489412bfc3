Imports System.Diagnostics
Imports System.IO
Imports System.Drawing
Imports System.Security
Imports System.Windows.Forms

Module Utils
    Public DBG As Boolean                   'additional controls during debugging
    Public AllowNewWindows As Boolean
    Public PremierFileLoc As String         'location of the exe file of Premier software
    Public AllowedPremNumber As Integer     'allowed number of premier modules concurrently (from the app.config file)
    Public NoVersionCheck As Boolean = False
    Public PrintNotAllowed As Boolean = False

    Public UserName As String, Password As String, IPAddress As String, Port As String, Entity As String

    Public LogFileDirectory As String

    ''' <summary>
    ''' Stays Nothing until the first module is launched, which is why TerminateOpenedProcesses
    ''' tests for Nothing.
    ''' </summary>
    Dim AllOpenedHandles As ArrayList       'holds process IDs of Premier app processes that were opened on this computer

    ''counts the Premier modules currently running
    Public Function NumberOfPremRunning() As Integer
        Try
            Dim pr As New Process

            Dim PremierName As String = "", urlPremierFile As New IO.FileInfo(PremierFileLoc)
            If urlPremierFile.Exists Then
                PremierName = urlPremierFile.Name
                If Len(urlPremierFile.Extension) > 0 Then
                    PremierName = Left(PremierName, Len(PremierName) - Len(urlPremierFile.Extension))
                End If
            End If
            ' Process names have no extension, so "C:\Prem\Prem.exe" is looked up as "Prem". Every
            ' process of that name on this computer is counted, not only the ones this program
            ' started.
            Return Process.GetProcessesByName(PremierName).GetLength(0)
        Catch ex As Exception
            If DBG Then
                MsgBox("Error getting a list of already opened modules: " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, ex.GetType.ToString)
            End If
            ' On any error the count is 0, so the limit check lets the launch go ahead.
            Return 0
        End Try
    End Function

    ''***important! do not remove - otherwise minimized windows may be placed offscreen.
    Public Function PointIsVisible(ByVal PT As Point) As Boolean
        Dim PC As New Size(10, 10) 'this size makes sure it is visible
        Dim PRect As New Rectangle(PT, PC)
        Dim CMon As Screen
        For Each CMon In Screen.AllScreens
            ' A 10x10 square at the point must overlap the working area of some screen. For
            ' example, a point 5 pixels left of a screen's left edge still counts, because the
            ' square reaches 5 pixels onto it.
            If CMon.WorkingArea.IntersectsWith(PRect) Then
                Return True
            End If
        Next
        Return False
    End Function

    '************************************************************

    Sub OpenModuleObsolete(ByVal TagName As String, ByVal TagInnerHtml As String, ByVal OuterHtml As String)
        Static ExecutionBlocked As Boolean = False
        If ExecutionBlocked Then
            If DBG Then MsgBox("busy")
            Exit Sub '******************************************************above
        End If

        'TagName is like "101-111111"
        'TagInnerHtml contains "class"bt"
        'OuterHtml contains something like "showDemo('xx','xx','101-111111','xx','xx','acct','xx','xx','xx','xx','xx','xx','xx','xx','xx')"

        Try
            If PremierFileLoc = "" Or Not My.Computer.FileSystem.FileExists(PremierFileLoc) Then
                ResetPremierFileLocation()
            End If
            If PremierFileLoc = "" Or Not My.Computer.FileSystem.FileExists(PremierFileLoc) Then
                MsgBox("Application is not found.", MsgBoxStyle.Critical, "Error") : Exit Sub '*****************************************************
            End If

            ' With AllowedPremNumber = 3 and three instances already running, a fourth is refused.
            If NumberOfPremRunning() >= AllowedPremNumber Then
                MsgBox("System Settings do not allow to run more than " & AllowedPremNumber & " instances of Premier." & vbCrLf & _
                        "Please close some before continuing.", MsgBoxStyle.OkOnly, "Error")
                ExecutionBlocked = False
                Exit Sub '*****************************************************
            End If

            Dim strAccInfo As String = "", AccData As String = "", ModuleOpen As String = "", SilentFlag As Boolean
            Dim execLine As String, strTranData As String = ""

            AccData = Replace(TagName, "-", "/")
            AccData = "<ACCT>" & EscapeArgValue(AccData) & "</ACCT>"
            If InStr(OuterHtml, "showDemo", vbTextCompare) > 0 Then
                SilentFlag = True
            End If
            If InStr(OuterHtml, "showAI", vbTextCompare) > 0 Then
                SilentFlag = True
            End If
            If InStr(OuterHtml, "showTran", vbTextCompare) > 0 Then
                SilentFlag = True
            End If

            ' For show* calls the account is taken from a pid= attribute instead of TagName. If
            ' none is found, no ACCT element is sent. showTran opens account inquiry and also
            ' sends TRAN.
            If SilentFlag Then
                AccData = ""
                'add in the demo check
                'showDemo('xx','xx','xx','xx','xx','acct','xx','xx','xx','xx','xx','xx','xx','xx','xx')"
                If InStr(OuterHtml, "showDemo", vbTextCompare) > 0 Then
                    ModuleOpen = "<DEMO_OPEN>Y</DEMO_OPEN>"
                    AccData = GetAcctOrTran(OuterHtml)
                ElseIf InStr(OuterHtml, "showAI", vbTextCompare) > 0 Then
                    ModuleOpen = "<AI_OPEN>Y</AI_OPEN>"
                    AccData = GetAcctOrTran(OuterHtml)
                ElseIf InStr(OuterHtml, "showTran", vbTextCompare) > 0 Then
                    ModuleOpen = "<AI_OPEN>Y</AI_OPEN>"
                    AccData = GetAcctOrTran(OuterHtml)
                    strTranData = GetAcctOrTran(OuterHtml, True)
                End If
            Else
                If InStr(TagInnerHtml, "demogr", vbTextCompare) > 0 Then
                    ModuleOpen = "<DEMO_OPEN>Y</DEMO_OPEN>"
                ElseIf InStr(TagInnerHtml, "account inq", vbTextCompare) > 0 Then
                    ModuleOpen = "<AI_OPEN>Y</AI_OPEN>"
                ElseIf InStr(TagInnerHtml, "schedul", vbTextCompare) > 0 Then
                    ModuleOpen = "<SCH_OPEN>Y</SCH_OPEN>"
                End If
            End If

            strAccInfo = "<SILENTLOGIN><SINGLEMODULE>" & "<USER>" & _
              UserName & "</USER><PWD>" & Password & "</PWD>" & _
             ModuleOpen & AccData & strTranData
            ' The connection block is sent only when IP, port and entity are all set, and
            ' otherwise none of them is sent.
            If (Not String.IsNullOrEmpty(IPAddress)) And (Not String.IsNullOrEmpty(Port)) And (Not String.IsNullOrEmpty(Entity)) Then
                strAccInfo += "<IP>" & IPAddress & "</IP><PORT>" & Port & "</PORT><ENTITY>" & Entity & "</ENTITY>"
            End If
            'start process
            execLine = ""

            '6/12
            execLine = """" & PremierFileLoc & """ " & strAccInfo
            If DBG Then MsgBox("Will run this:" & vbCrLf & vbCrLf & execLine, MsgBoxStyle.OkOnly, "Command line")

            Dim pr As New Process
            pr.StartInfo.FileName = PremierFileLoc
            pr.StartInfo.Arguments = strAccInfo

            pr.Start()
            AddToPremierHandleList(pr.Id)
            pr.Close()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Error Opening Module")
        End Try
        ExecutionBlocked = False
    End Sub


    Sub OpenModule(ByVal ClickedHtml As String, ByVal ParentHtml As String)
        'ClickedHtml is like "101-111111"
        'ParentHtml contains "class"bt"
        Static ExecutionBlocked As Boolean = False
        If ExecutionBlocked Then
            If DBG Then MsgBox("busy")
            Exit Sub '******************************************************above
        End If

        Try
            ' If the location is missing, the user is asked for it. It is then checked again
            ' because the dialog may have been cancelled.
            If PremierFileLoc = "" Or Not My.Computer.FileSystem.FileExists(PremierFileLoc) Then
                ResetPremierFileLocation()
            End If
            If PremierFileLoc = "" Or Not My.Computer.FileSystem.FileExists(PremierFileLoc) Then
                MsgBox("Application is not found.", MsgBoxStyle.Critical, "Error") : Exit Sub '*****************************************************
            End If

            If NumberOfPremRunning() >= AllowedPremNumber Then
                MsgBox("System Settings do not allow to run more than " & AllowedPremNumber & " instances of Premier." & vbCrLf & _
                        "Please close some before continuing.", MsgBoxStyle.OkOnly, "Error")
                ExecutionBlocked = False
                Exit Sub '*****************************************************
            End If

            Dim strAccInfo As String = "", AccData As String = "", ModuleOpen As String = "", strTranData As String = ""
            Dim execLine As String, ClickedHtmlLow As String

            '2/11/2010
            '**Process "TAG's"' ONE at a time!*****
            ClickedHtmlLow = ClickedHtml
            ' Spaces are removed and the text is lowercased, so "class = 'BT'" matches
            ' "class='bt'". The checks run in order: bt opens one transaction with no account, ba
            ' opens an account with all transactions, bd opens demographics, and sid in ParentHtml opens
            ' the schedule. Anything else logs in with no module.
            ClickedHtmlLow = ClickedHtmlLow.Replace(" ", "")
            ClickedHtmlLow = ClickedHtmlLow.ToLower
            'class bt/class ba
            If InStr(ClickedHtmlLow, "class=bt", vbTextCompare) > 0 Or InStr(ClickedHtmlLow, "class=""bt""", vbTextCompare) > 0 Or _
                InStr(ClickedHtmlLow, "class='bt'", vbTextCompare) > 0 Then
                ModuleOpen = "<AI_OPEN>Y</AI_OPEN>"
                strTranData = GetAcctOrTran(ParentHtml, True)
            ElseIf InStr(ClickedHtmlLow, "class=ba", vbTextCompare) > 0 Or InStr(ClickedHtmlLow, "class=""ba""", vbTextCompare) > 0 Or _
                InStr(ClickedHtmlLow, "class='ba'", vbTextCompare) > 0 Then
                ModuleOpen = "<AI_OPEN>Y</AI_OPEN>"
                AccData = GetAcctOrTran(ParentHtml, False)
                strTranData = "<TRAN>ALL</TRAN>"
            ElseIf InStr(ClickedHtmlLow, "class=bd", vbTextCompare) > 0 Or InStr(ClickedHtmlLow, "class=""bd""", vbTextCompare) > 0 Or _
                InStr(ClickedHtmlLow, "class='bd'", vbTextCompare) > 0 Then
                ModuleOpen = "<DEMO_OPEN>Y</DEMO_OPEN>"
                AccData = GetAcctOrTran(ParentHtml, False)
            ElseIf InStr(ParentHtml, "sid='", vbTextCompare) > 0 Then
                ModuleOpen = "<SCH_OPEN>Y</SCH_OPEN>"
                AccData = "<SCH_DATA>" & EscapeArgValue(GetApptDetail(ParentHtml, "sid='", "'")) & "</SCH_DATA>"
            Else
                ' With no module flag, the login string holds only the credentials and the
                ' optional connection block.
                ModuleOpen = "" : AccData = "" : strTranData = ""
            End If

            strAccInfo = "<SILENTLOGIN><SINGLEMODULE>" & "<USER>" & _
              UserName & "</USER><PWD>" & Password & _
             "</PWD>" & ModuleOpen & AccData & strTranData

            If (Not String.IsNullOrEmpty(IPAddress)) And (Not String.IsNullOrEmpty(Port)) And (Not String.IsNullOrEmpty(Entity)) Then
                strAccInfo += "<IP>" & IPAddress & "</IP><PORT>" & Port & "</PORT><ENTITY>" & Entity & "</ENTITY>"
            End If
            ' This flag goes after the last element, outside the tags.
            If NoVersionCheck Then strAccInfo += " ""no version check"""

            '6/12
            execLine = ""
            ' execLine is only shown for debugging. The process gets the file name and arguments
            ' separately.
            execLine = """" & PremierFileLoc & """ " & strAccInfo
            If DBG Then MsgBox("Will run this:" & vbCrLf & vbCrLf & execLine, MsgBoxStyle.OkOnly, "Command line")

            Dim pr As New Process
            pr.StartInfo.FileName = PremierFileLoc
            pr.StartInfo.Arguments = strAccInfo

            pr.Start()
            ' The ID is recorded before Close. Close only releases this object and leaves the
            ' module running.
            AddToPremierHandleList(pr.Id)
            pr.Close()
        Catch ex As Exception

            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Error Opening Module")

        End Try

        ExecutionBlocked = False
    End Sub

    ''function checks tag to find open transaction (in div tag)
    Private Function GetAcctOrTran(ByVal OuterHtml As String, Optional ByVal LookingForTran As Boolean = False) As String
        Dim DelimSpace() As Char = {" "c}
        Dim DelimQuote() As Char = {""""c}

        Dim retval As String = ""
        ' The text is split on spaces first, so a value containing a space is cut at that space.
        Dim DivInner() As String = OuterHtml.Split(DelimSpace, StringSplitOptions.RemoveEmptyEntries)

        Dim strX As String = ""
        If LookingForTran Then
            strX = "tid="
        Else
            strX = "pid="
        End If

        ' Only the first token starting with the prefix is used, even if its value is empty, in
        ' which case "" is returned.
        For Each el As String In DivInner
            If Left(el, Len(strX)) = strX Then
                el = Mid(el, Len(strX) + 1)
                Dim itm As String = ""
                ' The token needs two double quotes. Otherwise Substring throws, and the caller's
                ' Try reports the error. For example, pid="101-111111" gives
                ' <ACCT>101/111111</ACCT>.
                Dim FirstQuote As Integer = el.IndexOf("""")
                Dim SecondQuote As Integer = el.IndexOf("""", FirstQuote + 1)
                itm = el.Substring(FirstQuote + 1, SecondQuote - FirstQuote - 1)
                itm = itm.Replace("?", "/")
                itm = itm.Replace("-", "/")
                itm = EscapeArgValue(itm)
                If Not itm = "" Then
                    If LookingForTran Then
                        retval = "<TRAN>" & itm & "</TRAN>"
                    Else
                        retval = "<ACCT>" & itm & "</ACCT>"
                    End If
                End If
                Exit For
            End If
        Next
        Return retval

    End Function

    ''encodes a value taken from the report so it stays inside its element of the login string
    Private Function EscapeArgValue(ByVal Value As String) As String
        ' Null and empty both give "", so callers always get a string back.
        If String.IsNullOrEmpty(Value) Then Return ""
        ' Replaces <, >, &, " and ' with XML entities, so a report value cannot close its element
        ' early or add new ones.
        Return SecurityElement.Escape(Value)
    End Function

    ''function checks tag to find open appt (in div tag)
    Private Function GetApptDetail(ByVal OuterHtml As String, ByVal strTag As String, ByVal NextDelim As String) As String
        Dim strStart As Integer
        Dim strEnd As Integer
        Dim retVal As String = ""
        Dim strResult As String = ""

        ' InStr is 1-based. For "x sid='42' y", the tag is found at 3, so strStart is 8 and strEnd
        ' is 10. Substring(7, 2) then gives "42". An empty value such as sid='' gives "".
        strStart = InStr(OuterHtml, strTag, vbTextCompare) + strTag.Length
        strEnd = InStr(strStart, OuterHtml, NextDelim, vbTextCompare)
        If strEnd > 0 And strStart > 0 And strEnd > strStart Then
            retVal = OuterHtml.Substring(strStart - 1, strEnd - strStart)
        End If
        Return retVal
    End Function

    ''call to let the user set the location of the Premier exe file
    Sub ResetPremierFileLocation()
        Dim blnOpen As Boolean = False
        Dim openfile As New OpenFileDialog
        openfile.FileName = PremierFileLoc
        openfile.Title = "Medics Premier location"
        openfile.Filter = "Exe files (*.exe)|*.exe"
        ' The default folder and file name are only offered when the current location is missing.
        If PremierFileLoc = "" Or Not My.Computer.FileSystem.FileExists(PremierFileLoc) Then
            openfile.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.ProgramFiles & "\GARVOVAN\MedicsPremier\"
            openfile.FileName = "GARVOVAN.exe"
        End If

        ' OK can only return an existing file. Cancel leaves PremierFileLoc unchanged, and the
        ' check below then reports it.
        openfile.CheckFileExists = True
        If openfile.ShowDialog() = Windows.Forms.DialogResult.OK Then
            PremierFileLoc = openfile.FileName
        End If

        If Not My.Computer.FileSystem.FileExists(PremierFileLoc) Then
            MsgBox("File " & vbCrLf & PremierFileLoc & vbCrLf & " not found.", MsgBoxStyle.OkOnly, "Error")
        End If

    End Sub


    ''call when a new Premier module is opened
    ''adds the process ID of a Premier module to the list
    Sub AddToPremierHandleList(ByVal ProcessID As Long)
        If AllOpenedHandles Is Nothing Then
            AllOpenedHandles = New ArrayList
        End If
        AllOpenedHandles.Add(ProcessID)
    End Sub

    ''call when this report window is closing
    ''checks if there are open Premier windows
    ''and shows a messagebox asking if they need to be closed
    Sub TerminateOpenedProcesses()
        If AllOpenedHandles Is Nothing Then 'form may be called from IE, then 
            'server disconnect causes a postback, which reloads the report and 
            ' errors at this point without this check in place
        Else
            If AllOpenedHandles.Count = 0 Then Exit Sub
            ' If no process with the Premier name runs at all, there is nothing to close, so the
            ' per-ID checks are skipped.
            If NumberOfPremRunning() = 0 Then Exit Sub

            Dim pr As New Process, i As Integer
            Dim AnyOpenNow As Boolean 'checks if there are any open now
            'if not, does not show a message but just exits

            For Each i In AllOpenedHandles
                Try
                    'check for process ID still running
                    pr = Process.GetProcessById(i)

                    'some error in the following line says that a module may not be loaded.
                    'another protection is by comparing the file path of the opened proceses to
                    'the file name of the report

                    If (pr.MainModule.FileName = PremierFileLoc) Then
                        AnyOpenNow = True
                        Exit For
                    End If
                Catch ex As Exception
                    If DBG Then MsgBox(ex.Message, MsgBoxStyle.Critical, ex.GetType.ToString)
                End Try
            Next

            If Not AnyOpenNow Then
                Exit Sub
            End If

            Dim yn As MsgBoxResult

            yn = MsgBox("Do you want to close all Premier windows that were opened by this Report?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Close Premier")

            If yn <> MsgBoxResult.Yes Then Exit Sub

            ' The IDs are checked again here because processes may have exited while the question
            ' was shown.
            For Each i In AllOpenedHandles
                Dim blnProcessFound As Boolean = False
                Try
                    pr = Process.GetProcessById(i)
                    If (pr.MainModule.FileName = PremierFileLoc) Then
                        blnProcessFound = True
                    Else
                        'this part will check if for any reason the handle i was reassigned
                        'to a different process. This is to prevent any attempts to close
                        'other opened applications
                        If DBG Then MsgBox("PremierFileLoc " & PremierFileLoc & vbCrLf & vbCrLf & "Process name:" & pr.ProcessName & vbCrLf & vbCrLf & "pr.MainModule.FileName: " & pr.MainModule.FileName, MsgBoxStyle.OkOnly, "Handle was reassigned?")
                    End If

                Catch ex As Exception
                    If DBG Then MsgBox(ex.Message, MsgBoxStyle.Critical, ex.GetType.ToString)
                End Try

                If blnProcessFound Then
                    Try
                        If DBG Then MsgBox("will close this: " & vbCrLf & vbCrLf & "Premier will close, was opened  " & pr.MainModule.FileName & vbCrLf & "process ID:" & pr.Id & vbCrLf & "Start time: " & pr.StartTime, MsgBoxStyle.OkOnly, "DEBUG")
                        pr.Kill()
                    Catch ex As Exception
                        If DBG Then MsgBox(ex.Message, MsgBoxStyle.Critical, ex.GetType.ToString)
                    End Try
                    pr.Close()

                End If
            Next

            ' The list is cleared whether or not each kill succeeded, so the user is asked at most
            ' once for these modules.
            AllOpenedHandles.Clear()
        End If

    End Sub

End Module
