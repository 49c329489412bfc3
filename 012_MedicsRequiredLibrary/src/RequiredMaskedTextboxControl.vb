Imports MedicsCommonLibrary.CommonProceduresCode

#Region "RequiredMaskedTextboxControlClass"
''' <summary>
''' Masked box coloured with RequiredBackcolor while a required mask is incomplete. It can select
''' all of its text when focus enters.
''' </summary>
<CLSCompliant(True)> Public Class RequiredMaskedTextboxControl
  Inherits System.Windows.Forms.MaskedTextBox
  Implements iControlRequired, iControlAutoselect

  Public Sub New()
    TracingStart()
    NormalBackcolorM = SystemColors.Window
    RequiredEnabledBooleanPM = False
    RequiredBackcolorPM = Color.Aqua
    RequiredDisplaynameStringPM = Me.Name
    AutoselectEnabledBooleanPM = True

    ' Interval 1 makes the timer a one-shot deferral. Started on Enter, it selects the text on its
    ' first tick and then switches itself off.
    SelectionDelayTimerM = New Timer
    With SelectionDelayTimerM
      .Interval = 1
      .Enabled = False
    End With
  End Sub

#Region "Required Control Functionality"
  Private RequiredBackcolorPM As Color
  Public Overridable Property RequiredBackcolor() As System.Drawing.Color Implements iControlRequired.RequiredBackcolor
    Get
      Return RequiredBackcolorPM
    End Get
    Set(ByVal Value As System.Drawing.Color)
      RequiredBackcolorPM = Value
      Refresh()
    End Set
  End Property

  'The DisplayName property may be used by the using application in messages
  Private RequiredDisplaynameStringPM As String
  Public Overridable Property RequiredDisplayName() As String Implements iControlRequired.RequiredDisplayName
    Get
      Return RequiredDisplaynameStringPM
    End Get
    Set(ByVal Value As String)
      RequiredDisplaynameStringPM = Value
    End Set
  End Property

  'Indicates whether empty is acceptable
  Private RequiredEnabledBooleanPM As Boolean
  Public Overridable Property RequiredEnabled() As Boolean Implements iControlRequired.RequiredEnabled
    Get
      Return RequiredEnabledBooleanPM
    End Get
    Set(ByVal Value As Boolean)
      RequiredEnabledBooleanPM = Value
      Refresh()
    End Set
  End Property

  'Returns whether the value has been entered
  Public Overridable Function RequiredEntered() As Boolean Implements iControlRequired.RequiredEntered
    'The Mask is not full only if the user omitted some of the optional mask parts.
    'It is incomplete when the text box was empty or has required portions of the mask 
    '(such as character or digit) that have not been entered
    If RequiredEnabled AndAlso Enabled AndAlso Not MaskCompleted Then
      Return False
    End If

    Return True
  End Function

#End Region

#Region "iControlAutoselect"
  Private WithEvents SelectionDelayTimerM As Timer

  'The Autoselect property may be set as desired in the designer.
  Private AutoselectEnabledBooleanPM As Boolean
  Public Property AutoselectEnabled() As Boolean Implements iControlAutoselect.AutoselectEnabled
    Get
      Return AutoselectEnabledBooleanPM
    End Get
    Set(ByVal AutoselectEnabled_IN As Boolean)
      AutoselectEnabledBooleanPM = AutoselectEnabled_IN
    End Set
  End Property
#End Region

  'Set the background color of the control
  Private NormalBackcolorM As System.Drawing.Color
  Private Sub BackgroundColorSet()
    TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

    If Enabled Then

      If RequiredEntered() Then
        MyBase.BackColor = NormalBackcolorM
      Else
        MyBase.BackColor = RequiredBackcolor
      End If
    Else
      ' A disabled control always shows the system Control colour.
      MyBase.BackColor = SystemColors.Control
    End If

    TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
  End Sub

  Public Shadows Property Enabled() As Boolean
    Get
      Return MyBase.Enabled
    End Get
    Set(ByVal Value As Boolean)
      MyBase.Enabled = Value
      Refresh()
    End Set
  End Property

  ''' <summary>
  ''' The getter returns the colour used when the mask is full, not the one currently painted.
  ''' </summary>
  Public Shadows Property BackColor() As System.Drawing.Color
    Get
      Return NormalBackcolorM
    End Get
    Set(ByVal Value As System.Drawing.Color)
      NormalBackcolorM = Value
      Refresh()
    End Set
  End Property

  Private Sub RequiredMaskedTextboxControl_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter
    TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

    ' SelectAll is deferred to the timer tick so the focus change, and any mouse click placing the
    ' caret, finish first and do not replace the selection.
    If AutoselectEnabled Then SelectionDelayTimerM.Enabled = True

    TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
  End Sub

  'This line of code is the appropriate way to intercalate the user's changes
  Private Sub RequiredMaskedTextboxControl_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.TextChanged
    TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")
    ' Refresh leads to OnInvalidated, so the colour follows each keystroke as MaskCompleted changes.
    Refresh()
    TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
  End Sub

  Protected Overrides Sub OnInvalidated(ByVal e As System.Windows.Forms.InvalidateEventArgs)
    TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")
    BackGroundColorSet()
    MyBase.OnInvalidated(e)
    TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
  End Sub

  Private Sub SelectionDelayTimerM_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SelectionDelayTimerM.Tick
    TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")
    SelectionDelayTimerM.Enabled = False
    SelectAll()
    TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
  End Sub
End Class
#End Region
