Public Class frmBrowseView

    Private LastPointClicked As Point
    Dim WithEvents WBDOC As HtmlDocument

    ''' <summary>
    ''' Additional startup
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DoLoadRoutines()
        WB.Dock = DockStyle.Fill

        'Make transparent the background of the image to blend with background
        Dim Temp As New Bitmap(cmdTools.Image)
        ' White pixels become transparent so the icon blends with the button.
        Temp.MakeTransparent(Color.White)
        cmdTools.Image = Temp

        'get location of Premier application
        PremierFileLoc = My.Settings.PremierPath
        ' An empty setting falls back to the module beside this program's folder. FullName
        ' resolves the "\..\", so C:\Apps\Reports\..\MedicsPremier\GARVOVAN.exe becomes
        ' C:\Apps\MedicsPremier\GARVOVAN.exe. If the file is missing, the unresolved path is kept.
        If PremierFileLoc = "" Then
            'Get location of Premier. It resides in the same relative location
            PremierFileLoc = My.Application.Info.DirectoryPath & "\..\MedicsPremier\GARVOVAN.exe"
            If My.Computer.FileSystem.FileExists(PremierFileLoc) = True Then
                PremierFileLoc = My.Computer.FileSystem.GetFileInfo(PremierFileLoc).FullName
            End If
        End If

        ' The setting is stored as text. Empty means it was never saved, and the default is 3.
        If My.Settings.AllowPremNumber = "" Then
            AllowedPremNumber = 3
        Else
            AllowedPremNumber = My.Settings.AllowPremNumber
        End If

        If My.Settings.FormMaximized Then
            Me.WindowState = FormWindowState.Maximized
        Else
            'Set to correct size and location, unless off screen on a single monitor, then center
            Dim tempsize As Drawing.Size = My.Settings.FormSize
            ' FormSize is only written on close, so a height of 0 means no size has been saved
            ' yet.
            If tempsize.Height = 0 Then
                Me.Height = 600
                Me.Width = 600
                CenterToScreen()
            Else
                'see if the location of the form is within a visible screen range, otherwise center it on the main monitor
                Dim PointToCheck As New Point
                PointToCheck = My.Settings.FormPosition
                ' A point 10 pixels inside the saved corner is tested, not the corner itself. For
                ' example, a saved position of (-5, 100) tests (5, 110).
                PointToCheck.X += 10
                PointToCheck.Y += 10
                If PointIsVisible(PointToCheck) = True Then
                    Me.Location = My.Settings.FormPosition
                    Me.Size = My.Settings.FormSize
                Else
                    Me.Size = My.Settings.FormSize
                    CenterToScreen()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Get the commandline and process
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Startup() As Boolean
        'Get the Commandline
        Dim args() As String
        args = System.Environment.GetCommandLineArgs
        Dim url As String = ""
        ' The first argument is the program path, and no prefix matches it. Prefixes match in any
        ' case ("Url=x" counts), and a later duplicate overwrites an earlier one. Flag words must
        ' match the whole argument, ignoring case.
        For Each s As String In args
            If Strings.Left(s, Len("USER=")).ToUpper = "USER=" Then
                UserName = Mid(s, Len("USER=") + 1)
            End If
            If Strings.Left(s, Len("PWD=")).ToUpper = "PWD=" Then
                Password = Mid(s, Len("PWD=") + 1)
            End If
            If Strings.Left(s, Len("TITLE=")).ToUpper = "TITLE=" Then
                Me.Text = Mid(s, Len("TITLE=") + 1)
            End If
            If Strings.Left(s, Len("URL=")).ToUpper = "URL=" Then
                url = Mid(s, Len("URL=") + 1)
            End If
            If Strings.Left(s, Len("IP=")).ToUpper = "IP=" Then
                IPAddress = Mid(s, Len("IP=") + 1)
            End If
            If Strings.Left(s, Len("PORT=")).ToUpper = "PORT=" Then
                Port = Mid(s, Len("PORT=") + 1)
            End If
            If Strings.Left(s, Len("ENTITY=")).ToUpper = "ENTITY=" Then
                Entity = Mid(s, Len("ENTITY=") + 1)
            End If
            If LCase(s) = "PrintNotAllowed".ToLower Then
                PrintNotAllowed = True
            End If
            If LCase(s) = "debug mode" Then
                DBG = True
            End If
            If LCase(s) = "allow new" Then
                AllowNewWindows = True
            End If
            If LCase(s) = "no version check" Then
                NoVersionCheck = True
            End If
        Next

        If PrintNotAllowed = True Then
            Me.cmdPreview.Visible = False
            Me.cmdPrint.Visible = False
        End If

        ' With new windows allowed, links never launch a Premier module, so the Premier settings
        ' button is hidden.
        If AllowNewWindows = True Then
            Me.cmdTools.Visible = False
        End If

        'Open the URL with report
        WB.Navigate(url)

        ' The browser's own context menu is shown only in debug mode.
        WB.IsWebBrowserContextMenuEnabled = DBG
        cmdDebug.Visible = DBG

        'Set up the logging
        Dim fileTraceListener1 As New Microsoft.VisualBasic.Logging.FileLogTraceListener
        fileTraceListener1.Location = Microsoft.VisualBasic.Logging.LogFileLocation.LocalUserApplicationDirectory
        ' A new log file is started each week in the user's local application data folder.
        fileTraceListener1.LogFileCreationSchedule = Microsoft.VisualBasic.Logging.LogFileCreationScheduleOption.Weekly
        ' The listener is named so the debug button can look it up again by "lg".
        fileTraceListener1.Name = "lg"
        Trace.Listeners.Add(fileTraceListener1)
        Trace.AutoFlush = True

        Return True
    End Function

    ''' <summary>
    ''' Any extra form loading routines are to be done here
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub frmBrowseView_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Saved placement is applied first. Startup then runs and may replace the title from
        ' TITLE=.
        Call DoLoadRoutines()

        'Get the commandline and process
        Startup()
    End Sub

    ''' <summary>
    ''' Keep a reference to the loaded document to receive its mouse events
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub WB_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WB.DocumentCompleted
        ' The reference is refreshed on every completed load, so MouseDown follows the current
        ' page.
        WBDOC = WB.Document

    End Sub

    ''' <summary>
    ''' When the form closes, save some settings
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmBrowseView_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' Opened processes are ended before the settings are written.
        TerminateOpenedProcesses()
        My.Settings.FormPosition = Me.Location
        My.Settings.FormSize = Me.Size
        ' Maximized is saved on its own, so the next start maximizes instead of restoring the
        ' saved bounds.
        My.Settings.FormMaximized = (Me.WindowState = FormWindowState.Maximized)
        My.Settings.PremierPath = PremierFileLoc
        My.Settings.AllowPremNumber = AllowedPremNumber
    End Sub

    ''' <summary>
    ''' Close the app
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' print preview
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPreview.Click
        WB.ShowPrintPreviewDialog()
    End Sub

    ''' <summary>
    ''' print after showing a printerdialog
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrint.Click
        WB.ShowPrintDialog()
    End Sub


    ''' <summary>
    ''' Show some debug things
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdDebug_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDebug.Click
        'The commandline
        Dim args() As String
        args = System.Environment.GetCommandLineArgs
        For i As Integer = args.GetLowerBound(0) To args.GetUpperBound(0)
            ' The password is masked, in any case of the prefix, before the command line is shown.
            If Strings.Left(args(i), Len("PWD=")).ToLower = "PWD=".ToLower Then
                args(i) = "PWD=*****"
            End If
        Next
        MsgBox(String.Join(vbCrLf, args), MsgBoxStyle.OkOnly, "Command Line")
        MsgBox(PremierFileLoc, MsgBoxStyle.OkOnly, "Premier File Location")
        'Return the log file name
        Dim trList As Microsoft.VisualBasic.Logging.FileLogTraceListener = Trace.Listeners("lg")
        Dim Lgn As String = trList.FullLogFileName
        MsgBox(Lgn, MsgBoxStyle.OkOnly, "LOG FILE LOCATION")
        Dim ans As MsgBoxResult = MsgBox("Open log file location?" & vbCrLf & Lgn, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Log File")
        If ans = MsgBoxResult.Yes Then
            Try
                ' /select opens Explorer with the log file highlighted.
                Shell("Explorer /n ,/select, " & Lgn, AppWinStyle.NormalFocus, False, -1)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Error opening log file")
            End Try
        End If

        TerminateOpenedProcesses()
    End Sub

    ''' <summary>
    ''' A New Window event occurs - cancel it and open a local module,
    ''' unless new windows are allowed
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub WB_NewWindow(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles WB.NewWindow
        Dim PointToCheck As New Point(120, 120)
        Dim OpenNewWindow As Boolean = False
        Dim CloseParentForm As Boolean = False

        If AllowNewWindows = True Then OpenNewWindow = True Else OpenNewWindow = False
        'an element with the attribute closeform set to yes closes the form
        Try
            ' Every element is scanned, so any element on the page with closeform="yes" closes the
            ' form, whatever link was clicked. If the scan throws, the defaults stand.
            For Each hel As HtmlElement In WB.Document.All
                If hel.GetAttribute("closeform").ToLower = "yes" Then
                    CloseParentForm = True
                    OpenNewWindow = False
                End If
            Next
        Catch ex As Exception

        End Try

        Try
            ' Cancel is set before the close check, so a closeform page closes the form and also
            ' blocks the new window.
            e.Cancel = Not OpenNewWindow

            'CHECK IF CLOSE FORM HAS BEEN SET
            If CloseParentForm = True Then
                Me.Close()
                Exit Sub
            End If
        Catch ex As Exception

        End Try

        Try
            If OpenNewWindow = False Then
                ' NewWindow carries no target, so the element under the last mouse-down is taken
                ' as the clicked link. LastPointClicked is in document client coordinates, which
                ' GetElementFromPoint expects.
                Dim he As HtmlElement = WB.Document.GetElementFromPoint(LastPointClicked)
                Dim he2 As HtmlElement = he.Parent
                If he2 Is Nothing Then
                    If DBG Then MsgBox(he.InnerHtml, MsgBoxStyle.OkOnly, "Error - Parent is Nothing ")
                Else
                    If DBG = True Then
                        'Test code
                        Dim txtx As String = ""
                        Dim htx As String = "   ******   CLICKED ON: " & vbCrLf & "Name: " & he.Name & vbCrLf & _
                                            "InnerHtml: " & he.InnerHtml & vbCrLf & "OuterHtml: " & he.OuterHtml & _
                                            vbCrLf & "InnerText: " & he.InnerText & vbCrLf & "ID: " & he.Id

                        Dim htx2 As String = "   ******   PARENT OF THE CLICKED ON" & vbCrLf & "Name: " & he2.Name & vbCrLf & _
                                             "InnerHtml: " & he2.InnerHtml & vbCrLf & "OuterHtml: " & he2.OuterHtml & _
                                             vbCrLf & "InnerText: " & he2.InnerText & vbCrLf & "ID: " & he2.Id
                        MsgBox(htx & vbCrLf & vbCrLf & htx2 & vbCrLf & vbCrLf & txtx, MsgBoxStyle.OkOnly, "DEBUG")
                    End If
                    ' Both the clicked element and its parent are passed, because the link data
                    ' may sit on either one.
                    OpenModule(he.OuterHtml, he2.OuterHtml)
                End If
            End If
        Catch ex As Exception
            ' Outside debug mode, any failure to open the module only beeps.
            If DBG Then MessageBox.Show(ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error) Else Beep()
        End Try

    End Sub

    Private Sub WBDOC_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.HtmlElementEventArgs) Handles WBDOC.Click

    End Sub

    ''' <summary>
    ''' Get the latest mouse down position
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub WBDOC_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.HtmlElementEventArgs) Handles WBDOC.MouseDown
        ' This is kept for WB_NewWindow, which needs to know where the click happened.
        LastPointClicked = e.ClientMousePosition
    End Sub

    ''' <summary>
    ''' Show settings menu
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdTools_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTools.Click
        ' The menu opens at the cursor in screen coordinates.
        mnuSettings.Show(System.Windows.Forms.Cursor.Position.X, System.Windows.Forms.Cursor.Position.Y)
    End Sub

    ''' <summary>
    ''' Reset and ask for location of Premier
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub mnuPremLocation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPremLocation.Click
        ResetPremierFileLocation()
    End Sub

    ''' <summary>
    ''' Set max number of Premier modules allowed to be run at the same time
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub mnuPremMaxNumber_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPremMaxNumber.Click
        Dim num As String
        num = AllowedPremNumber
        Dim str As String = InputBox("Set Max number of Premier Modules allowed to run on this station simultaneously:", _
                                     "Workstation User Preferences", num, -1, -1)
        ' An empty answer, from Cancel or a cleared box, leaves the limit unchanged.
        If str = "" Then Exit Sub
        ' Val reads leading digits only: "5 modules" gives 5 and "abc" gives 0.
        AllowedPremNumber = Val(str)
    End Sub


End Class
