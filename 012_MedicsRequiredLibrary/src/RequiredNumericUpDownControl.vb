' Extends NumericUpDown so that a field marked as required shows a highlight color while it is
' enabled and its text is empty, and selects its text when entered. Property setters, the shadowed
' Enabled, and key and mouse release all call Refresh, which invalidates the control.
' OnInvalidated then runs BackgroundColorSet, which picks the disabled, highlight or normal color
' from Enabled, RequiredEntered and the stored colors. The shadowed BackColor keeps the normal
' color apart from the color actually shown, so the highlight never overwrites it.
Option Compare Binary
Option Explicit On
Option Strict On

<System.CLSCompliant(True)> Public Class RequiredNumericUpDownControl
    Inherits NumericUpDown
    Implements iControlRequired
    Implements iControlAutoselect
    Private RequiredEnabledBooleanPM As Boolean
    Private RequiredBackcolorPM As Color
    Private RequiredDisplaynameStringPM As String

    Sub New()
        MyBase.New()

        TracingStart()

        ' Holds the color shown when the control is enabled and filled; the base BackColor is
        ' written only by BackgroundColorSet.
        NormalBackcolorM = SystemColors.Window

        ' Fields are set directly, so no Refresh runs while the control is still being
        ' constructed.
        RequiredEnabledBooleanPM = False

        RequiredBackcolorPM = Color.Aqua

        ' Name is copied once here; later changes to Name do not update the display name.
        RequiredDisplaynameStringPM = Name

        'Implements iControlAutoselect

        AutoselectEnabledBooleanPM = True
    End Sub

    Public Overridable Property RequiredBackcolor() As Color Implements iControlRequired.RequiredBackcolor
        Get
            Return RequiredBackcolorPM
        End Get
        Set(ByVal Value As Color)
            RequiredBackcolorPM = Value

            ' Refresh invalidates the control, so OnInvalidated recolors it at once with the new
            ' highlight.
            Refresh()
        End Set
    End Property

    Public Overridable Property RequiredDisplayName() As String Implements iControlRequired.RequiredDisplayName
        Get
            Return RequiredDisplaynameStringPM
        End Get
        Set(ByVal Value As String)
            ' No Refresh, because the display name plays no part in the color.
            RequiredDisplaynameStringPM = Value
        End Set
    End Property

    Public Overridable Property RequiredEnabled() As Boolean Implements iControlRequired.RequiredEnabled
        Get
            Return RequiredEnabledBooleanPM
        End Get
        Set(ByVal Value As Boolean)
            RequiredEnabledBooleanPM = Value

            Refresh()
        End Set
    End Property

    Public Overridable Function RequiredEntered() As Boolean Implements iControlRequired.RequiredEntered
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        ' All three must hold for False; a control that is not required, or is disabled, counts as
        ' entered. Example: required, enabled and Text "" gives False, so the highlight color is
        ' shown.
        If RequiredEnabled AndAlso Enabled AndAlso Text = "" Then
            TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - False")

            Return False
        End If

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - True")

        Return True
    End Function

    'Implements iControlAutoselect

#Region "iControlAutoselect"
    Private AutoselectEnabledBooleanPM As Boolean
    Public Property AutoselectEnabled() As Boolean Implements iControlAutoselect.AutoselectEnabled
        Get
            Return AutoselectEnabledBooleanPM
        End Get
        Set(ByVal Value As Boolean)
            AutoselectEnabledBooleanPM = Value
        End Set
    End Property

#End Region

#Region "Background color setting routine"
    Private NormalBackcolorM As Color

    Private Sub BackgroundColorSet()
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        ' A disabled control always gets the system Control color, whatever its required state.
        If Enabled Then
            If RequiredEntered() Then
                ' The base property is set directly; the shadowed BackColor setter would only
                ' store the normal color and refresh again.
                MyBase.BackColor = NormalBackcolorM
            Else
                MyBase.BackColor = RequiredBackcolor
            End If
        Else
            MyBase.BackColor = SystemColors.Control
        End If

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub
#End Region

#Region "Shadows"
    ''' <summary>
    ''' Shadows, not Overrides: code holding this control as a NumericUpDown or Control sets the
    ''' base Enabled, and no Refresh follows.
    ''' </summary>
    Shadows Property Enabled() As Boolean
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Enabled = Value

            Refresh()
        End Set
    End Property

    Shadows Property BackColor() As Color
        Get
            ' Returns the stored normal color, not the color on screen, which may be the highlight
            ' or the Control color.
            Return NormalBackcolorM
        End Get
        Set(ByVal Value As Color)
            NormalBackcolorM = Value

            Refresh()
        End Set
    End Property
#End Region

#Region "Event Handlers"

    Private Sub RequiredNumericUpDownControl_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Enter
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        'Define without use of Sender so the Sender overallocated control's events do not lose their identities

        If AutoselectEnabled Then
            ' Selects the edit box text from position 0 across its whole length, so typing
            ' replaces the value.
            Me.Select(0, Text.Length)
        End If

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub

    Private Sub RequiredNumericUpDownControl_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyUp
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        ' Recolors after typing fills or clears the text.
        Refresh()

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub

    Private Sub RequiredNumericUpDownControl_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseUp
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        ' Recolors after a click, such as on the up or down arrows.
        Refresh()

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub

    Protected Overrides Sub OnInvalidated(ByVal e As System.Windows.Forms.InvalidateEventArgs)
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        ' A Static local in an instance method is kept per instance. It is set while
        ' BackgroundColorSet runs, so the invalidation that its color change causes is skipped.
        Static SkipRefresh As Boolean = False

        'This method supersedes special handling for a common delegated (ie. standardized) routine because there is no point in having two separate handlers

        'This common delegated (ie. standardized) method is required for the background color of the Required control to be properly set for the initial setting of its enabled state in code

        If SkipRefresh Then
            ' The flag is only set while BackgroundColorSet runs, so this invalidation comes from
            ' its own color change and is not recolored again.
            SkipRefresh = False
        Else
            ' Set before recoloring: changing the base BackColor invalidates again, and the nested
            ' call sees the flag and skips, which stops endless recursion.
            SkipRefresh = True


            BackgroundColorSet()
            ' Cleared so the next outside invalidation recolors again.
            SkipRefresh = False
        End If

        ' Called in both branches, so the base Invalidated handling still runs for every
        ' invalidation.
        MyBase.OnInvalidated(e)


        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub
#End Region

End Class
