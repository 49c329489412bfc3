Imports System.IO
Imports System.IO.FileStream
Imports System.Drawing.Image
Imports Topaz

Public Class Form
    Dim SizeMatch As Single = 1

    Dim sign As Bitmap
    Dim ok As Bitmap
    Dim clear As Bitmap
    Dim please As Bitmap
    'If used in command line, accepts a value delimited by semicolons
    'Only the last GIF and the last JPG passed to path will be read as destination files.
    'Can use multiple destinations: PATH=file.gif;file.jpg
    Dim FileGif As String
    Dim FileJpg As String

    Dim DBG As Boolean

    'Setup signature pad and bitmaps
    Private Function SetupSignPad() As Boolean
        Dim MyPath As String
        Dim ret As Integer

        ' The state is read back while the com test is on. Only a return of 1 is taken as a
        ' connected pad.
        SigPlusNET1.SetTabletComTest(1)
        SigPlusNET1.SetTabletState(1)
        ret = SigPlusNET1.GetTabletState()
        SigPlusNET1.SetTabletComTest(0)

        If ret = 1 Then

            SigPlusNET1.SetTabletXStart(400)
            SigPlusNET1.SetTabletXStop(2400)
            SigPlusNET1.SetTabletYStart(350)
            SigPlusNET1.SetTabletYStop(1050)
            ' The logical size equals the stop minus start ranges (2400 - 400 = 2000, 1050 - 350 =
            ' 700), so the scale is one to one.
            SigPlusNET1.SetTabletLogicalXSize(2000)
            SigPlusNET1.SetTabletLogicalYSize(700)

            'Setup graphics and load in the background
            Try 'search in current folder
                ' This probe only decides the folder. If Sign.bmp is missing here, every bitmap is
                ' loaded from the fixed folder below.
                MyPath = Application.StartupPath
                sign = New Bitmap(Path.Combine(MyPath, "Sign.bmp"))
            Catch ex As Exception
                MyPath = "C:\A_DB_DEVELOPMENT\TopazNET"
            End Try

            Try 'search in default path
                If DBG Then MsgBox("Loading bitmaps from here:" & vbNewLine & MyPath, vbOKOnly, "Bitmaps files")
                sign = New Bitmap(Path.Combine(MyPath, "Sign.bmp"))
                ok = New Bitmap(Path.Combine(MyPath, "OK.bmp"))
                clear = New Bitmap(Path.Combine(MyPath, "CLEAR.bmp"))
                ' If one load fails, the bitmaps after it stay Nothing.
                please = New Bitmap(Path.Combine(MyPath, "Please.bmp"))
            Catch
                MsgBox("Bitmaps not found.", vbOKOnly Or vbCritical, "ERROR")
                'No need to exit. Should still work without bitmaps.
            End Try

            SigPlusNET1.SetTabletState(1)

            Try
                SigPlusNET1.LCDSendGraphic(1, 2, 0, 20, sign)
                SigPlusNET1.LCDSendGraphic(1, 2, 207, 4, ok)
                SigPlusNET1.LCDSendGraphic(1, 2, 15, 4, clear)
            Catch ex As Exception
                MsgBox("No graphics loaded", vbOKOnly Or vbCritical, "Error")
            End Try

            SigPlusNET1.SetLCDCaptureMode(2)
            SigPlusNET1.ClearSigWindow(1)
            SigPlusNET1.LCDRefresh(2, 0, 0, 240, 64)
            SigPlusNET1.ClearTablet()
            SigPlusNET1.KeyPadClearHotSpotList()
            ' Both button areas lie in rows 5 to 22. The signature window starts at row 22, so
            ' button presses stay out of the ink area.
            SigPlusNET1.KeyPadAddHotSpot(2, 1, 10, 5, 53, 17)
            SigPlusNET1.KeyPadAddHotSpot(3, 1, 197, 5, 19, 17)
            SigPlusNET1.LCDSetWindow(0, 22, 238, 40)
            SigPlusNET1.SetSigWindow(1, 0, 22, 240, 40)
            SigPlusNET1.SetLCDCaptureMode(2)
            SetupSignPad = True
        Else
            MsgBox("Signature Pad is not connected." & vbNewLine _
                   & "Please connect and retry.", _
                   vbCritical Or vbOKOnly, "Error")
        End If

    End Function

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        'If cancel pressed, exit application
        If SigPlusNET1.KeyPadQueryHotSpot(1) > 0 Then
            ' End stops the process without raising FormClosing, so the pad is shut down here
            ' directly.
            SigPlusNET1.ClearSigWindow(1)
            Timer1.Enabled = False
            SigPlusNET1.LCDRefresh(1, 200, 45, 20, 15)
            SigPlusNET1.SetLCDCaptureMode(1)
            SigPlusNET1.LCDRefresh(0, 0, 0, 240, 64)
            SigPlusNET1.SetTabletState(0)
            End
        End If


        'If clear button pressed, clear signature data and display
        If SigPlusNET1.KeyPadQueryHotSpot(2) > 0 Then
            SigPlusNET1.ClearSigWindow(1)
            Timer1.Enabled = False
            SigPlusNET1.LCDRefresh(1, 10, 0, 53, 17)
            SigPlusNET1.LCDRefresh(2, 0, 0, 240, 64)
            SigPlusNET1.ClearTablet()
            Timer1.Enabled = True ' Start the timer again
        End If

        'If OK button pressed and a signature has been captured -
        ' save it and quit. If no points have been captured, show
        ' the please-sign graphic, wait a moment for the user to
        ' read it and clear the signature window again.
        If SigPlusNET1.KeyPadQueryHotSpot(3) > 0 Then
            SigPlusNET1.ClearSigWindow(1) ' disable signature capture into window 1 (the signature window)
            Timer1.Enabled = False ' disable timer so we won't keep detecting a valid signature
            SigPlusNET1.LCDRefresh(1, 210, 3, 14, 14) 'brings up a big X on the LCD (screen)
            'Check the number of points and if not zero then save
            If SigPlusNET1.NumberOfTabletPoints() > 0 Then
                SigPlusNET1.SetTabletState(0) ' disable signature capture
                ' SaveAndExit ends the process, so the timer is never re-enabled on this path.
                SaveAndExit()
            Else
                SigPlusNET1.LCDRefresh(0, 0, 0, 240, 64)
                If please IsNot Nothing Then SigPlusNET1.LCDSendGraphic(0, 2, 4, 20, please)
                ' This blocks the UI thread. The timer is already off, so no tick runs in between.
                Threading.Thread.Sleep(750) 'wait 3/4 of a second
                SigPlusNET1.ClearTablet()
                SigPlusNET1.LCDRefresh(2, 0, 0, 240, 64) 'refresh the signature window (the signature should now be gone)
                SigPlusNET1.SetLCDCaptureMode(2) 'make sure LCD is is mode to accept signatures
                Timer1.Enabled = True ' Start the timer again
            End If
        End If
        SigPlusNET1.ClearSigWindow(1)
    End Sub

    'Make sure to close connection to the Signature Pad.
    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The timer is stopped first so that a tick cannot turn capture back on after the pad is
        ' released.
        Timer1.Enabled = False
        SigPlusNET1.SetLCDCaptureMode(1)
        SigPlusNET1.LCDRefresh(0, 0, 0, 240, 64)
        SigPlusNET1.SetTabletState(0)
    End Sub

    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' End stops here so the rest of Load never runs without destination files.
        If Not Startup() Then Me.Close() : End
        SizeMatch = 1

        ' Reset to the designer size first, because font autoscaling may have changed the width
        ' and the factor divides by it.
        SigPlusNET1.Width = 427
        SigPlusNET1.Height = 136

        ' Converts the pad control's width to 4 inches of screen. At 96 DPI: 96 * 4 / 427 ≈ 0.899,
        ' giving 384 by 122 pixels. Later sizes in this form and in SaveAndExit use this factor.
        SizeMatch = GetXDpi() * 4 / SigPlusNET1.Width
        If DBG Then MsgBox("SizeMatch: " & SizeMatch)

        SigPlusNET1.Width = CInt(427 * SizeMatch)
        SigPlusNET1.Height = CInt(136 * SizeMatch)

        ' Client height is the pad, the button and three Top margins: above the pad, between pad
        ' and button, and below the button. The border overhead is kept from the current size.
        Me.Height = Me.Height - Me.ClientSize.Height + (3 * SigPlusNET1.Top) + SigPlusNET1.Height + cmdExit.Height
        Me.Width = Me.Width - Me.ClientSize.Width + SigPlusNET1.Width + (2 * SigPlusNET1.Left)
        ' The button sits one Top margin below the pad, with its right edge lined up with the
        ' pad's right edge.
        cmdExit.Top = SigPlusNET1.Top + SigPlusNET1.Height + SigPlusNET1.Top
        cmdExit.Left = SigPlusNET1.Left + SigPlusNET1.Width - cmdExit.Width
        Me.CenterToScreen()

        CheckParams()

        'Set up Signature Pad
        If SetupSignPad() Then
            Timer1.Enabled = True
        Else
            Me.Close() : End
        End If

    End Sub

    Private Function ValidateFolder(ByVal FilePathName As String) As Boolean
        ValidateFolder = False
        If Not String.IsNullOrEmpty(FilePathName) Then
            Dim Path As String = ""
            ' For "C:\out\sig.gif" this gives 7, so Path is "C:\out\". With no backslash Path is
            ' empty and the check fails.
            Dim LastBackslash As Integer = InStrRev(FilePathName, "\")
            Path = Mid(FilePathName, 1, LastBackslash)
            If Directory.Exists(Path) Then ValidateFolder = True
        End If
    End Function

    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        Me.Close()
    End Sub

    Private Function Startup() As Boolean
        Dim strng As String
        Dim idx As Integer

        Dim CommandLine() As String = Environment.GetCommandLineArgs()
        ' One empty entry lets the loop below run harmlessly when no PATH= is given. A later PATH=
        ' replaces an earlier one.
        Dim DoFiles() As String = New String() {""}
        'Check for commands:
        For Each strng In CommandLine    ' Get command line arguments.
            'Check for a title 
            If Strings.Left(strng, Len("TITLE=")) = "TITLE=" Then Me.Text = Mid(strng, Len("TITLE=") + 1)
            'Check for a file path
            If Strings.Left(strng, Len("PATH=")) = "PATH=" Then
                DoFiles = Split(Mid(strng, Len("PATH=") + 1), ";")
            End If
            'Debug mode
            If LCase(strng) = "debug mode" Then DBG = True
        Next

        'Check if used in command line with passed files
        For idx = LBound(DoFiles) To UBound(DoFiles)
            ' Trimming lets "a.gif; b.jpg" work. Only .gif and .jpg endings count, so .jpeg is
            ' ignored.
            DoFiles(idx) = Trim(DoFiles(idx))
            'Filter GIFs
            If LCase(Strings.Right(DoFiles(idx), 4)) = ".gif" Then FileGif = DoFiles(idx)
            'Filter jpgs
            If LCase(Strings.Right(DoFiles(idx), 4)) = ".jpg" Then FileJpg = DoFiles(idx)
        Next
        If String.IsNullOrEmpty(FileGif) And String.IsNullOrEmpty(FileJpg) Then
            MsgBox("Destination File is not defined.", vbOKOnly Or vbCritical, "Error")
            Exit Function
        Else
            'Add current application path if only filename is passed
            If FileGif <> "" And InStrRev(FileGif, "\") = 0 Then FileGif = Application.StartupPath & "\" & FileGif
            If FileJpg <> "" And InStrRev(FileJpg, "\") = 0 Then FileJpg = Application.StartupPath & "\" & FileJpg

            'Validate file path
            If FileGif <> "" And Not ValidateFolder(FileGif) Then
                MsgBox("File location not valid." & vbNewLine & FileGif, vbOKOnly Or vbCritical, "ERROR")
                Exit Function
            End If
            If FileJpg <> "" And Not ValidateFolder(FileJpg) Then
                MsgBox("File location not valid." & vbNewLine & FileJpg, vbOKOnly Or vbCritical, "ERROR")
                Exit Function
            End If
            If DBG Then MsgBox(FileGif & vbNewLine & FileJpg, vbOKOnly, "Destination Files")
            Return True
        End If
    End Function

    'Save the image to a file
    Private Sub SaveToFile(ByVal IMG As Image, ByVal ImageFormat As System.Drawing.Imaging.ImageFormat, ByVal FileName As String)
        If String.IsNullOrEmpty(FileName) Then Exit Sub
        Try
            ' FileMode.Create cannot overwrite a read-only file, so the attributes are reset
            ' first.
            If File.Exists(FileName) Then IO.File.SetAttributes(FileName, FileAttributes.Normal)
            Using SfNetStrm As New FileStream(FileName, FileMode.Create, FileAccess.ReadWrite)
                IMG.Save(SfNetStrm, ImageFormat)
            End Using
            If DBG Then MsgBox("Created: " & vbNewLine & FileName, vbOKOnly, "Save to File")
        Catch ex As Exception
            ' The error is shown but not rethrown, so the other format is still attempted and the
            ' program still exits.
            MsgBox(ex.Message, vbOKOnly Or vbCritical, "File Error")
        End Try
    End Sub

    'Save the image to a file and close the application
    Private Sub SaveAndExit()
        SigPlusNET1.SetLCDCaptureMode(1)
        SigPlusNET1.LCDRefresh(0, 0, 0, 240, 64)
        'Instead of getting an image from tablet, you can use this way
        'to resize the image to a more appropriate space:

        SigPlusNET1.Height = CInt(100 * SizeMatch)
        If DBG Then MsgBox("SigPlusNET1.Height: " & SigPlusNET1.Height)

        SigPlusNET1.SetJustifyMode(1)
        SigPlusNET1.SetJustifyX(40)
        SigPlusNET1.SetJustifyY(40)
        ' The image is taken after the resize and refresh, so the new height and justify settings
        ' apply to it.
        SigPlusNET1.Refresh()
        Me.Hide()
        ' One image is saved in both formats. An empty file name is skipped by SaveToFile.
        Dim SigPlusNETImg As System.Drawing.Image = SigPlusNET1.GetSigImage()
        If DBG Then MsgBox("Image size: " & SigPlusNETImg.Width.ToString & " " & SigPlusNETImg.Height.ToString)

        SaveToFile(SigPlusNETImg, System.Drawing.Imaging.ImageFormat.Gif, FileGif)
        SaveToFile(SigPlusNETImg, System.Drawing.Imaging.ImageFormat.Jpeg, FileJpg)
        'Open the files in debug mode
        If DBG And FileGif <> "" Then Shell("explorer.exe """ & FileGif & """", AppWinStyle.NormalFocus)
        If DBG And FileJpg <> "" Then Shell("explorer.exe """ & FileJpg & """", AppWinStyle.NormalFocus)
        End
    End Sub

    Private Function GetXDpi() As Single
        Using g As Graphics = Me.CreateGraphics
            GetXDpi = g.DpiX
        End Using
    End Function

    'Check screen resolution in pixels and DPI
    Private Sub CheckParams()
        If DBG Then
            Dim g As Graphics = Me.CreateGraphics
            Dim DpiX As Double = g.DpiX
            Dim DpiY As Double = g.DpiY
            Dim r As New Rectangle(0, 0, 100, 100)
            Dim ScreenR As Rectangle = Screen.GetBounds(r)
            ' Display the Width and Height in pixles.
            MsgBox("Monitor resolution in pixels: " + ScreenR.Width.ToString + " " + _
                ScreenR.Height.ToString + vbNewLine + " DPI: " + DpiX.ToString + " " + _
                DpiY.ToString + vbNewLine + "Screen size: " + (ScreenR.Height / DpiY).ToString + " " + (ScreenR.Width / DpiX).ToString)

            MsgBox("Form size in pix: " & vbNewLine & Me.Width & " " & Me.Height)
        End If
    End Sub
End Class
