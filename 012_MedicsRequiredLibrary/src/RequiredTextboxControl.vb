Option Compare Binary
Option Explicit On
Option Strict On

''' <summary>
''' TextBox that can be marked mandatory. The background shows the required color while a mandatory
''' entry is empty, and gray while disabled.
''' </summary>
<System.CLSCompliant(True)> Public Class RequiredTextboxControl
    Inherits TextBox
    Implements iControlRequired
    Implements iControlAutoselect
    Private RequiredEnabledBooleanPM As Boolean
    Private RequiredBackcolorPM As Color
    Private RequiredDisplaynameStringPM As String

    Sub New()
        MyBase.New()

        TracingStart()

        NormalBackcolorM = SystemColors.Window

        ' These go through the property setters, so each one calls Refresh while the control is
        ' being constructed.
        RequiredEnabled = False

        RequiredBackcolor = Color.Aqua

        ' Captured once here; later changes to Name are not picked up.
        RequiredDisplayName = Name

        'Implements iControlAutoselect

        AutoselectEnabled = True
    End Sub

    Public Overridable Property RequiredBackcolor() As Color Implements iControlRequired.RequiredBackcolor
        Get
            Return RequiredBackcolorPM
        End Get
        Set(ByVal Value As Color)
            RequiredBackcolorPM = Value

            Refresh()
        End Set
    End Property

    Public Overridable Property RequiredDisplayName() As String Implements iControlRequired.RequiredDisplayName
        Get
            Return RequiredDisplaynameStringPM
        End Get
        Set(ByVal Value As String)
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

    ''' <summary>
    ''' Returns False only when the control is required, enabled and empty. A control that is not
    ''' required or is disabled always counts as entered.
    ''' </summary>
    Public Overridable Function RequiredEntered() As Boolean Implements iControlRequired.RequiredEntered
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        ' In VB, a Nothing Text also compares equal to "".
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

    ''' <summary>
    ''' Disabled takes precedence: the gray is shown even when a required entry is empty.
    ''' </summary>
    Private Sub BackgroundColorSet()
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        If Enabled Then
            If RequiredEntered() Then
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
    ''' Shadows only apply through this type. Setting Enabled through a TextBox or Control reference
    ''' skips the Refresh below.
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

    ''' <summary>
    ''' Holds the color used when the entry is not flagged, not the painted color.
    ''' </summary>
    Shadows Property BackColor() As Color
        Get
            Return NormalBackcolorM
        End Get
        Set(ByVal Value As Color)
            NormalBackcolorM = Value

            Refresh()
        End Set
    End Property
#End Region

#Region "Event Handlers"

    Private Sub RequiredTextboxControl_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Enter
        'This is an automatic event handler for this control not being handled as defined here

        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        'Define without use of Sender so the sender overallocated control's events do not lose their identities

        If AutoselectEnabled Then
            SelectAll()
        End If

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub

    ''' <summary>
    ''' Repaints on every text change so the highlight clears or returns as soon as the text becomes
    ''' filled or empty.
    ''' </summary>
    Private Sub RequiredTextboxControl_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.TextChanged
        'This is an automatic event handler for this control not being handled as defined here

        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        'Define without use of Sender so the sender overallocated control's events do not lose their identities

        Refresh()

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub

    Protected Overrides Sub OnInvalidated(ByVal e As System.Windows.Forms.InvalidateEventArgs)
        ' Unlike the spinner, there is no skip flag here: the color is recomputed on every
        ' invalidation.
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        'This method supersedes the TextChanged event handler because this gets fired and the TextChanged event does not
        'This common delegated (ie. standardized) method is required for the background color of the Required control to be properly set for the initial setting of its enabled state in code

        BackgroundColorSet()

        MyBase.OnInvalidated(e)

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub

#End Region

End Class
