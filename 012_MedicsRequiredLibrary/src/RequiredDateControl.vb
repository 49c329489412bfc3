' A masked date box with two modes: normally the date mask applies, and pressing T clears it so
' that "T", "T+n" or "T-n" days can be typed. OnKeyDown filters keys for each mode. OnValidating
' turns a shortcut back into a date, then checks validity, the future-date rule and the minimum
' date. DateValue converts between Text and Date through FORMAT_DATE, and its setter clamps dates,
' so the plus/minus keys, the shortcuts and the calendar all obey the same limits.
Imports MedicsCommonLibrary.CommonCodeClass

<CLSCompliant(True)> Public Class RequiredDateControl
    Inherits MedicsRequiredLibrary.RequiredMaskedTextboxControl

    Sub New()
        MyBase.New()
        TracingStart()
        MyBase.Mask = MASK_DATE
    End Sub

    Private AllowFutureDateBooleanPM As Boolean = False
    Public Property AllowFutureDate() As Boolean
        Get
            Return AllowFutureDateBooleanPM
        End Get
        Set(ByVal Future_IN As Boolean)
            AllowFutureDateBooleanPM = Future_IN
        End Set
    End Property

    Public Property DateValue() As Date
        Get
            ' Text that does not parse, such as a blank masked field, reads as DATE_MINIMUM rather
            ' than failing.
            If DateValid Then Return Date.ParseExact(Text, FORMAT_DATE, Nothing)
            Return DATE_MINIMUM
        End Get
        Set(ByVal NewDate_IN As Date)
            ' Future dates become today when they are not allowed, and dates below DATE_MINIMUM
            ' become DATE_MINIMUM; for example, with future dates off, setting tomorrow writes
            ' today's date.
            If AllowFutureDate = False AndAlso NewDate_IN.Date > Date.Today Then
                Text = Format(Date.Today, FORMAT_DATE)
            ElseIf NewDate_IN.Date < DATE_MINIMUM Then
                Text = Format(DATE_MINIMUM, FORMAT_DATE)
            Else
                Text = Format(NewDate_IN, FORMAT_DATE)
            End If
        End Set
    End Property

    Public ReadOnly Property DateValid() As Boolean
        Get
            Return Date.TryParseExact(Text, FORMAT_DATE, Nothing, Globalization.DateTimeStyles.None, Nothing)
        End Get
    End Property

    Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")
        Select Case e.KeyCode
            Case Keys.Delete, Keys.Back
                ' Once the typed shortcut is erased completely, the date mask is put back and the
                ' field returns to normal entry.
                If Me.Mask = "" AndAlso Text = "" Then
                    MyBase.Mask = MASK_DATE
                End If
        End Select
        MyBase.OnKeyUp(e)
        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub

    Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")
        If Me.Mask = "" Then
            Dim ShortcutString As String = Text.Trim.ToUpper
            Dim CalculatedDate As Date = Date.Today
            If ShortcutString.StartsWith("T+") Then
                Dim Days As Integer = 0
                Try
                    ' Converts the count after the two-character prefix; if the conversion throws
                    ' ArgumentOutOfRangeException, focus stays here and a message is shown.
                    Days = IntegerPositive(StringToInteger(ShortcutString.Substring(2)))
                Catch ex As ArgumentOutOfRangeException
                    MessageBox.Show("Invalid date calculation" & ControlMessageName())
                    e.Cancel = True
                    Exit Sub
                End Try
                MyBase.Mask = MASK_DATE
                ' With future dates disallowed, any positive count gives today; otherwise the
                ' result is today plus the count, for example five days ahead for a count of 5.
                If AllowFutureDate = False AndAlso Days > 0 Then
                    CalculatedDate = Date.Today
                Else
                    CalculatedDate = DateAdd(DateInterval.Day, Days, Date.Today)
                End If
            ElseIf ShortcutString.StartsWith("T-") Then
                Dim Days As Integer = 0
                Try
                    Days = -IntegerPositive(StringToInteger(ShortcutString.Substring(2)))
                Catch ex As ArgumentOutOfRangeException
                    MessageBox.Show("Invalid date calculation" & ControlMessageName())
                    e.Cancel = True
                    Exit Sub
                End Try
                MyBase.Mask = MASK_DATE
                CalculatedDate = DateAdd(DateInterval.Day, Days, Date.Today)
            ElseIf ShortcutString = "T" Then
                MyBase.Mask = MASK_DATE
            Else
                MessageBox.Show("Invalid date format - Enter a valid date, or 'T' with +/- number of days" & ControlMessageName)
                e.Cancel = True
                Exit Sub
            End If
            ' Each path that reaches here has restored the mask, so the formatted date lands in
            ' the masked field after the setter's limits are applied.
            DateValue = CalculatedDate
        End If
        ' A blank masked field skips these checks, so an empty date passes validation here.
        If Text <> MASK_DATE_BLANK Then
            If Not DateValid Then
                MessageBox.Show("Enter a valid date" & ControlMessageName)
                e.Cancel = True
            ElseIf AllowFutureDate = False AndAlso DateValue > Date.Today Then
                MessageBox.Show("Cannot have a future date" & ControlMessageName)
                e.Cancel = True
            ElseIf DateValue < DATE_MINIMUM Then
                MessageBox.Show("Cannot have a date 1850" & ControlMessageName)
                e.Cancel = True
            End If
        End If
        MyBase.OnValidating(e)
        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")
        Select Case e.KeyCode
            ' In date mode, plus and minus move the date by one day (starting from today if the
            ' text is invalid) through the clamping setter; in shortcut mode a sign is accepted
            ' only if none has been typed yet.
            Case Keys.Add, Keys.Oemplus
                If Me.Mask = "" Then
                    If Me.Text.IndexOf("+") >= 0 OrElse Me.Text.IndexOf("-") >= 0 Then
                        e.Handled = True
                        e.SuppressKeyPress = True
                        Exit Sub
                    End If
                Else
                    If Me.DateValid Then
                        Me.DateValue = DateAdd(DateInterval.Day, 1, Me.DateValue)
                    Else
                        Me.DateValue = DateAdd(DateInterval.Day, 1, Date.Today)
                    End If
                End If
            Case Keys.Subtract, Keys.OemMinus
                If Me.Mask = "" Then
                    If Me.Text.IndexOf("+") >= 0 OrElse Me.Text.IndexOf("-") >= 0 Then
                        e.Handled = True
                        e.SuppressKeyPress = True
                        Exit Sub
                    End If
                Else
                    If Me.DateValid Then
                        Me.DateValue = DateAdd(DateInterval.Day, -1, Me.DateValue)
                    Else
                        Me.DateValue = DateAdd(DateInterval.Day, -1, Date.Today)
                    End If
                End If
            ' In shortcut mode, digits are accepted only after a sign has been typed.
            Case Keys.D0 To Keys.D9, Keys.NumPad0 To Keys.NumPad9
                If Me.Mask = "" Then
                    If Me.Text.IndexOf("+") < 0 AndAlso Me.Text.IndexOf("-") < 0 Then
                        e.Handled = True
                        e.SuppressKeyPress = True
                        Exit Sub
                    End If
                End If
            Case Keys.Left, Keys.Right, Keys.Up, Keys.Down
            Case Keys.Enter, Keys.Tab, Keys.Back, Keys.Delete
            ' C opens the calendar in date mode and is swallowed in both modes.
            Case Keys.C
                e.Handled = True
                If Me.Mask <> "" Then ShowCalendar()
                e.SuppressKeyPress = True
                Exit Sub
            ' In date mode, T switches to shortcut mode with empty text, and the keystroke is not
            ' suppressed, so the letter can still be typed; a second T in shortcut mode is
            ' swallowed.
            Case Keys.T
                If Me.Mask = "" Then
                    e.Handled = True
                    e.SuppressKeyPress = True
                    Exit Sub
                Else
                    MyBase.Mask = ""
                    Me.Text = ""
                End If
            Case Else
                ' Any other key is rejected in shortcut mode but left to the mask in date mode.
                If Me.Mask = "" Then
                    e.Handled = True
                    e.SuppressKeyPress = True
                    Exit Sub
                End If
        End Select
        MyBase.OnKeyDown(e)
        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub

    ''' <summary>
    ''' Assignments are ignored, so outside code cannot replace the mask; the control switches modes
    ''' itself through MyBase.Mask.
    ''' </summary>
    Public Shadows Property Mask() As String
        Get
            Return MyBase.Mask
        End Get
        Set(ByVal Value As String)
        End Set
    End Property

    Public Sub ShowCalendar()
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")
        ' The dialog starts from the current DateValue (DATE_MINIMUM if the text is invalid) and
        ' the same future-date rule; an OK result goes back through the clamping setter.
        With New DateSelectionForm(Me.DateValue, Me.AllowFutureDate)
            ' PointToScreen adds the control's screen origin to the point, so subtracting Location
            ' again leaves the control's own top-left corner on screen.
            Dim FormLocation As System.Drawing.Point = Me.PointToScreen(Me.Location)
            FormLocation.X -= Me.Location.X
            FormLocation.Y -= Me.Location.Y
            .Location = FormLocation
            'If necessary, change the location of the form so it aligns with the control
            If .ShowDialog() = Windows.Forms.DialogResult.OK Then Me.DateValue = .DateValue
            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
            .Dispose()
        End With
        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub

    Private Function ControlMessageName() As String
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")
        ' Supplies the suffix for validation messages, such as " for Birth date", or an empty
        ' string when no display name is set.
        If RequiredDisplayName <> "" Then Return " for " & RequiredDisplayName
        Return ""
    End Function
End Class
