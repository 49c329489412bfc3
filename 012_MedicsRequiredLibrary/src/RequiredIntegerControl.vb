' Restricts a text box to whole-number entry and keeps an integer Value in step with its Text. Key
' presses are filtered as they are typed. TextChanged copies any text that parses and lies within
' RangeMinimum..RangeMaximum into the backing field. Validating rejects out-of-range or unparsable
' text with a message and cancels the focus change. Validated then writes the parsed number back
' through Value, or clears both the field and the text when the box is empty or disabled.
Imports MedicsCommonLibrary.CommonProceduresCode

#Region "RequiredIntegerControlClass"
<CLSCompliant(True)> Public Class RequiredIntegerControl
  Inherits RequiredTextboxControl

  Public Sub New()
    TracingStart()
    'Initialize property backing fields
    RangeMinimumIntegerPM = Integer.MinValue
    RangeMaximumIntegerPM = Integer.MaxValue
    RangeMessageEnabledBooleanPM = False
    ValueIntegerPM = 0
  End Sub

#Region "Ranges"
  Private RangeMinimumIntegerPM As Integer
  Property RangeMinimum() As Integer
    Get
      Return RangeMinimumIntegerPM
    End Get
    Set(ByVal Value As Integer)
      RangeMinimumIntegerPM = Value
    End Set
  End Property

  Private RangeMaximumIntegerPM As Integer
  Property RangeMaximum() As Integer
    Get
      Return RangeMaximumIntegerPM
    End Get
    Set(ByVal Value As Integer)
      RangeMaximumIntegerPM = Value
    End Set
  End Property

  Private RangeMessageEnabledBooleanPM As Boolean
  Property RangeMessageEnabled() As Boolean
    Get
      Return RangeMessageEnabledBooleanPM
    End Get
    Set(ByVal Value As Boolean)
      RangeMessageEnabledBooleanPM = Value

    End Set
  End Property

#End Region

#Region "Value"
  Private ValueIntegerPM As Integer
  Property Value() As Integer
    Get
      Return ValueIntegerPM
    End Get
    Set(ByVal Value As Integer)
      ValueIntegerPM = Value
      ' Rewriting Text raises TextChanged, which parses the same number back into the field, so
      ' the field and the text stay equal.
      Text = ValueIntegerPM.ToString
    End Set
  End Property
#End Region

#Region "Events"
  Private Sub RequiredIntegerControl_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress

    TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

    ' Digits and Backspace leave Handled False and reach the box, and every other key is
    ' swallowed.
    If e.KeyChar >= "0"c AndAlso e.KeyChar <= "9"c Then
    ElseIf e.KeyChar = ChrW(Keys.Back) Then
    ElseIf e.KeyChar = "."c Then 'decimals not permitted
      e.Handled = True
    ElseIf e.KeyChar = "-"c Then

      ' A minus is allowed only as the first character and only when the range admits negatives,
      ' so RangeMinimum 0 blocks it anywhere.
      If SelectionStart <> 0 OrElse RangeMinimum >= 0 Then
        e.Handled = True
      End If
    Else
      e.Handled = True
    End If

    TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
  End Sub

  Private Sub RequiredIntegerControl_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.TextChanged
    Dim ValueInteger As Integer

    TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

    If Enabled AndAlso Text <> "" Then

      ' Partial or out-of-range text such as "-" or 150 with a 0..100 range leaves the last valid
      ' value in place.
      If  Integer.TryParse(Text, ValueInteger)      AndAlso _
          ValueInteger >= RangeMinimum              AndAlso _
          ValueInteger <= RangeMaximum Then

        ValueIntegerPM = ValueInteger
      End If
    End If

    TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
  End Sub

  Private Sub RequiredIntegerControl_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Validated

    TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

    ' This runs only when Validating did not cancel, and that handler checks under the same
    ' Enabled and non-empty condition, so the text here has already parsed.
    If Enabled AndAlso Text <> "" Then
      Value = Integer.Parse(Text)
    Else
      ValueIntegerPM = 0
      Text = ""
    End If

    TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
  End Sub

  Private Sub RequiredIntegerControl_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Validating
    Dim InputInteger As Integer

    TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

    If Enabled AndAlso Text <> "" Then

      ' Parsable text outside the range, such as 150 with a 0..100 range, gets the range message.
      ' Text that does not parse, including digits past Integer.MaxValue, gets the second message
      ' instead, so at most one of the two fires.
      If  Integer.TryParse(Text, InputInteger)  AndAlso _
          (InputInteger < RangeMinimum   OrElse _
          InputInteger > RangeMaximum) Then

        MessageBox.Show(RequiredDisplayName & " must be between " & RangeMinimum.ToString & " and " & RangeMaximum.ToString)
        e.Cancel = True
      End If

      If Not Integer.TryParse(Text, InputInteger) Then

        MessageBox.Show(RequiredDisplayName & " is an invalid number")
        e.Cancel = True
      End If
    End If

    TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
  End Sub
#End Region
End Class
#End Region
