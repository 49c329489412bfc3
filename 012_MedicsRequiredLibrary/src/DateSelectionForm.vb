' A dialog for picking one date on a calendar. It closes with OK, with Cancel, or with a quick
' second press on the calendar, and it can be dragged by holding the left button on its panel or
' calendar. The constructors fix the allowed range first, then set the starting date through
' DateValue, which clamps it into that range. The mouse handlers share the last press position and
' a double-click deadline.
Option Explicit On
Option Strict On

Imports MedicsTraceLibrary


Public Class DateSelectionForm
    Private OffsetXIntegerM As Integer = 0
    Private OffsetYINtegerM As Integer = 0

    ''' <summary>
    ''' Starts at MinValue, so the first press can never count as the second half of a double click.
    ''' </summary>
    Private SecondClickIsDoubleClickDateTimeM As DateTime = DateTime.MinValue

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        With DateSelectionCalendar
            ' With one selectable day, SelectionStart alone is the chosen date that DateValue
            ' returns.
            .MaxSelectionCount = 1
            .MinDate = DATE_MINIMUM
        End With

    End Sub

    Public Sub New(ByVal DateValue_IN As DateTime)
        Me.New(DateValue_IN, False)
    End Sub

    Public Sub New(ByVal DateValue_IN As DateTime, _
                   ByVal AllowFutureDateBoolean_IN As Boolean)
        Me.New()

        If AllowFutureDateBoolean_IN = False Then
            ' MaxDate must be set before DateValue, which brings a date outside MinDate..MaxDate,
            ' for example a future date or one before 1850, to the nearest allowed date.
            DateSelectionCalendar.MaxDate = Today
        End If

        ' Goes through the property so that the clamp to MinDate..MaxDate applies.
        DateValue = DateValue_IN

    End Sub


    Public Property DateValue() As DateTime
        Get
            Return DateSelectionCalendar.SelectionStart
        End Get
        Set(ByVal NewDateTimeValue As DateTime)
            ' SetDate throws for a date outside MinDate..MaxDate.
            If NewDateTimeValue > DateSelectionCalendar.MaxDate Then NewDateTimeValue = DateSelectionCalendar.MaxDate
            If NewDateTimeValue < DateSelectionCalendar.MinDate Then NewDateTimeValue = DateSelectionCalendar.MinDate
            DateSelectionCalendar.SetDate(NewDateTimeValue)
        End Set
    End Property


    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CancelFormButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelFormButton.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub DateSelectionCalendar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DateSelectionCalendar.MouseDown
        If e.Button = MouseButtons.Left Then
            Dim ClickDateTime As DateTime = Now
            ' A press closes with OK only if it comes by the deadline and both it and the previous
            ' press lie in the rectangle X 5 to 175, Y 45 to 135. For example, presses at (50,70)
            ' and then (60,80), 0.15 seconds apart, close the dialog.
            If ClickDateTime <= SecondClickIsDoubleClickDateTimeM _
                    AndAlso e.X >= 5 _
                    AndAlso e.X <= 175 _
                    AndAlso e.Y >= 45 _
                    AndAlso e.Y <= 135 _
                    AndAlso OffsetXIntegerM >= 5 _
                    AndAlso OffsetXIntegerM < 175 _
                    AndAlso OffsetYINtegerM >= 45 _
                    AndAlso OffsetYINtegerM <= 135 Then
                Me.DialogResult = DialogResult.OK
                Me.Close()
            Else
                ' 2,000,000 ticks of 100 ns each is 0.2 seconds. Every press that does not close
                ' the form restarts this window and becomes the new first press.
                SecondClickIsDoubleClickDateTimeM = ClickDateTime.Add(New TimeSpan(2000000)) 'two tenth of seconds
                OffsetXIntegerM = e.X
                OffsetYINtegerM = e.Y
            End If
        End If
    End Sub

    Private Sub DateSelectionPanel_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DateSelectionPanel.MouseDown
        If e.Button = MouseButtons.Left Then
            OffsetXIntegerM = e.X
            OffsetYINtegerM = e.Y
        End If
    End Sub

    Private Sub AllControl_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DateSelectionPanel.MouseMove, DateSelectionCalendar.MouseMove
        If e.Button = MouseButtons.Left Then
            ' Moves the form by how far the pointer has moved from the press point, so a press at
            ' (20,10) and then a move to (25,12) shifts it 5 right and 2 down. The control moves
            ' with the form, so the pointer keeps the same spot relative to it.
            Me.Left = Me.Left + (e.X - OffsetXIntegerM)
            Me.Top = Me.Top + (e.Y - OffsetYINtegerM)
        End If
    End Sub
End Class
