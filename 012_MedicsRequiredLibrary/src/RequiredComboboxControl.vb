' A combo box that tints itself with a required color while it is enabled, marked required and
' still empty, and that fills and searches a list of code/description items. Changes to the text,
' the enabled state, either color or the required flag each call Refresh. The resulting
' invalidation runs OnInvalidated, which reapplies the color through BackgroundColorSet and
' RequiredEntered. The shadowed BackColor keeps the chosen normal color apart from the painted
' one, which is written only through MyBase. The match-select methods scan the items and report an
' index and match kind through ByRef arguments without changing the selection.
Imports MedicsCommonLibrary, MedicsCommonLibrary.CommonCodeClass

<CLSCompliant(True)> Public Class RequiredComboboxControl
    Inherits System.Windows.Forms.ComboBox
    Implements MedicsRequiredLibrary.iControlRequired, MedicsRequiredLibrary.iControlAutoselect

    Public Sub New()
        MyBase.New()
        TracingStart()
        ' Captures the base default color first, because the shadowed BackColor getter only reads
        ' this field and BackgroundColorSet restores it once a value is entered.
        NormalBackcolorM = MyBase.BackColor
        Me.RequiredEnabled = False
        Me.RequiredBackcolor = System.Drawing.Color.Aqua
        Me.RequiredDisplayName = Me.Name
        Me.AutoselectEnabled = True
    End Sub

#Region " Required Logic "
    Private NormalBackcolorM As Color
    Private RequiredBackcolorPM As System.Drawing.Color
    Public Overridable Property RequiredBackcolor() As System.Drawing.Color Implements MedicsRequiredLibrary.iControlRequired.RequiredBackcolor
        Get
            RequiredBackcolor = RequiredBackcolorPM
        End Get
        Set(ByVal BColor_IN As System.Drawing.Color)
            RequiredBackcolorPM = BColor_IN
            ' Refresh invalidates the control, which reruns BackgroundColorSet, so the new color
            ' shows at once if the value is still missing.
            Me.Refresh()
        End Set
    End Property

    Private RequiredDisplayNameStringPM As String
    Public Overridable Property RequiredDisplayName() As String Implements MedicsRequiredLibrary.iControlRequired.RequiredDisplayName
        Get
            RequiredDisplayName = RequiredDisplayNameStringPM
        End Get
        Set(ByVal DataString_IN As String)
            RequiredDisplayNameStringPM = DataString_IN
        End Set
    End Property

    Private RequiredEnabledBooleanPM As Boolean
    Public Overridable Property RequiredEnabled() As Boolean Implements MedicsRequiredLibrary.iControlRequired.RequiredEnabled
        Get
            RequiredEnabled = RequiredEnabledBooleanPM
        End Get
        Set(ByVal BooleanT As Boolean)
            RequiredEnabledBooleanPM = BooleanT
            Me.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Returns True whenever the requirement does not apply, that is, when the flag is off or the
    ''' control is disabled. With an empty item list only typed text counts. With items, either a
    ''' selected entry or any text satisfies it, so free text not in the list still passes.
    ''' </summary>
    Public Overridable Function RequiredEntered() As Boolean Implements MedicsRequiredLibrary.iControlRequired.RequiredEntered
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")
        If Me.RequiredEnabled AndAlso Me.Enabled Then
            If (Items.Count = 0) Then
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - " & (Me.Text <> "").ToString)
                Return (Me.Text <> "")
            ElseIf (Me.SelectedIndex >= 0) OrElse (Me.Text <> "") Then
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - True")
                Return True
            Else
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - False")
                Return False
            End If
        End If
        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - Default True")
        Return True
    End Function

    ''' <summary>
    ''' Paints the system Control color when disabled, the normal color when RequiredEntered holds,
    ''' and the required color otherwise; writing to MyBase.BackColor leaves the stored normal color
    ''' untouched.
    ''' </summary>
    Private Sub BackgroundColorSet()
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")
        If Me.Enabled Then
            If RequiredEntered() Then
                MyBase.BackColor = Me.NormalBackcolorM
            Else
                MyBase.BackColor = Me.RequiredBackcolor
            End If
        Else
            MyBase.BackColor = System.Drawing.SystemColors.Control
        End If
        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub
#End Region

    ''' <summary>
    ''' Shadowed so that enabling or disabling also refreshes the tint; code holding a base ComboBox
    ''' reference bypasses this refresh.
    ''' </summary>
    Public Shadows Property Enabled() As Boolean
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Enabled = Value
            Me.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes only the stored normal color. For example, while a required value is
    ''' missing, setting Red stores Red, but the required color stays visible until a value is
    ''' entered.
    ''' </summary>
    Public Shadows Property BackColor() As Color
        Get
            Return NormalBackcolorM
        End Get
        Set(ByVal BColor_IN As Color)
            NormalBackcolorM = BColor_IN
            Me.Refresh()
        End Set
    End Property

    Private Sub RequiredComboboxControl_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        ' Selects all text on entry, so typing replaces the current value.
        If AutoselectEnabled Then SelectAll()
    End Sub

    Private Sub RequiredComboboxControl_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.TextChanged
        ' Refreshing on each text change re-evaluates RequiredEntered, so the tint clears as soon
        ' as the first character is typed.
        Me.Refresh()
    End Sub

    Protected Overrides Sub OnInvalidated(ByVal e As System.Windows.Forms.InvalidateEventArgs)
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")
        ' The color is recomputed before base handling on every invalidation, which is how all the
        ' Refresh calls in this class take effect.
        BackgroundColorSet()
        MyBase.OnInvalidated(e)
        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub

    Private AutoselectEnabledBooleanPM As Boolean
    Public Property AutoselectEnabled() As Boolean Implements iControlAutoselect.AutoselectEnabled
        Get
            Return AutoselectEnabledBooleanPM
        End Get
        Set(ByVal Value As Boolean)
            AutoselectEnabledBooleanPM = Value
        End Set
    End Property

    Public Sub CodeListLoad(ByVal CodeDescriptionListString_IN As String, ByVal ListDelimiterString_IN As String, ByVal DataDelimiterString_IN As String)
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")
        ' Splits on the list delimiter and hands the pieces to the array overload. For example,
        ' "A|Alpha;B|Beta" with ";" and "|" gives "A|Alpha" and "B|Beta", each parsed with "|". An
        ' empty list string still yields one empty piece, so one item is added.
        Dim CodeDescriptionStringA() As String = Split(CodeDescriptionListString_IN, ListDelimiterString_IN)
        CodeListLoad(CodeDescriptionStringA, DataDelimiterString_IN)
        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub

    Public Sub CodeListLoad(ByVal CodeDescriptionListStringA_IN As String(), ByVal DataDelimiterString_IN As String)
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")
        ' Clearing first makes the new list replace the old one entirely; an empty array leaves
        ' the list empty, because UBound returns -1 and the loop does not run.
        Me.Items.Clear()
        Me.SelectedIndex = -1
        For CodeIndexIndex As Integer = 0 To UBound(CodeDescriptionListStringA_IN)
            Dim CodeT As New CodeDescriptionClass
            CodeT.CodeParse(CodeDescriptionListStringA_IN(CodeIndexIndex), DataDelimiterString_IN)
            Me.Items.Add(CodeT)
        Next CodeIndexIndex
        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub

    'Overload 1 - CodeString_IN, MatchIndex_OUT, MatchType_OUT, DefaultIndexInteger_IN
    Public Sub CodeMatchSelect(ByVal CodeString_IN As String, ByRef MatchIndex_OUT As Integer, ByRef MatchType_OUT As CommonCodeClass.MatchTypeEnum, ByVal DefaultIndexInteger_IN As Integer)
        ' The first Exact match ends the scan and wins. A Partial match is recorded only while the
        ' index is still -1, so partials count only with a default of -1, and the earliest one is
        ' kept. For example, with default -1, item 1 Partial and item 3 Exact, the result is 3 and
        ' Exact; without item 3 it is 1 and Partial.
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")
        MatchIndex_OUT = DefaultIndexInteger_IN
        ' Nothing resets the enum to its zero value, which callers receive when no item matches.
        MatchType_OUT = Nothing
        For index As Integer = 0 To Items.Count - 1
            ' Items of any other type are skipped and never match.
            If TypeOf Items(index) Is CodeDescriptionClass Then
                Dim Code As CodeDescriptionClass = DirectCast(Items(index), CodeDescriptionClass)
                Select Case Code.CodeMatchType(CodeString_IN)
                    Case CommonCodeClass.MatchTypeEnum.Exact
                        MatchType_OUT = CommonCodeClass.MatchTypeEnum.Exact
                        MatchIndex_OUT = index
                        Exit For
                    Case CommonCodeClass.MatchTypeEnum.Partial
                        If MatchIndex_OUT = -1 Then
                            MatchType_OUT = CommonCodeClass.MatchTypeEnum.Partial
                            MatchIndex_OUT = index
                        End If
                End Select
            End If
        Next
        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub

    'Overload 1 - DescriptionString_IN, MatchIndex_OUT, MatchType_OUT, DefaultIndexInteger_IN, IgnoreCaseBoolean_IN
    Public Sub DescriptionMatchSelect(ByVal DescriptionString_IN As String, ByRef MatchIndex_OUT As Integer, ByRef MatchType_OUT As CommonCodeClass.MatchTypeEnum, ByVal DefaultIndexInteger_IN As Integer, ByVal IgnoreCaseBoolean_IN As Boolean)
        ' Returns the first item whose description equals the text, comparing upper-cased copies
        ' when case is ignored; if none matches, the default index comes back with the zero match
        ' type.
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")
        MatchIndex_OUT = DefaultIndexInteger_IN
        MatchType_OUT = Nothing
        For index As Integer = 0 To Me.Items.Count - 1
            If TypeOf Items(index) Is CodeDescriptionClass Then
                Dim Code As CodeDescriptionClass = DirectCast(Items(index), CodeDescriptionClass)
                If ((Code.Description = DescriptionString_IN)) OrElse (IgnoreCaseBoolean_IN AndAlso (Code.Description.ToUpper = DescriptionString_IN.ToUpper)) Then
                    MatchType_OUT = CommonCodeClass.MatchTypeEnum.Exact
                    MatchIndex_OUT = index
                    Exit For
                End If
            End If
        Next
        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub
    'Overload 2 - DescriptionString_IN, MatchIndex_OUT, MatchType_OUT As CommonCodeClass.MatchTypeEnum
    Public Sub DescriptionMatchSelect(ByVal DescriptionString_IN As String, ByRef MatchIndex_OUT As Integer, ByRef MatchType_OUT As CommonCodeClass.MatchTypeEnum)
        ' Overloads 2 to 4 supply -1 as the default index and/or False for case-sensitive
        ' comparison.
        DescriptionMatchSelect(DescriptionString_IN, MatchIndex_OUT, MatchType_OUT, -1, False)
    End Sub

    'Overload 3 - DescriptionString_IN, MatchIndex_OUT, MatchType_OUT, IgnoreCaseBoolean_IN
    Public Sub DescriptionMatchSelect(ByVal DescriptionString_IN As String, ByRef MatchIndex_OUT As Integer, ByRef MatchType_OUT As CommonCodeClass.MatchTypeEnum, ByVal IgnoreCaseBoolean_IN As Boolean)
        DescriptionMatchSelect(DescriptionString_IN, MatchIndex_OUT, MatchType_OUT, -1, IgnoreCaseBoolean_IN)
    End Sub

    'Overload 4 - DescriptionString_IN, MatchIndex_OUT, MatchType_OUT, DefaultIndexInteger_IN
    Public Sub DescriptionMatchSelect(ByVal DescriptionString_IN As String, ByRef MatchIndex_OUT As Integer, ByRef MatchType_OUT As CommonCodeClass.MatchTypeEnum, ByVal DefaultIndexInteger_IN As Integer)
        DescriptionMatchSelect(DescriptionString_IN, MatchIndex_OUT, MatchType_OUT, DefaultIndexInteger_IN, False)
    End Sub

    'Overload 1 - ValueString_IN, MatchIndex_OUT, MatchType_OUT, DefaultIndexInteger_IN, IgnoreCaseBoolean_IN
    Public Sub ValueMatchSelect(ByVal ValueString_IN As String, ByRef MatchIndex_OUT As Integer, ByRef MatchType_OUT As CommonCodeClass.MatchTypeEnum, ByVal DefaultIndexInteger_IN As Integer, ByVal IgnoreCaseBoolean_IN As Boolean)
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")
        MatchIndex_OUT = DefaultIndexInteger_IN
        MatchType_OUT = Nothing
        For index As Integer = 0 To Me.Items.Count - 1
            ' Unlike the description search, this compares each item's ToString, so an item of any
            ' type can match, and only exact matches are reported.
            If ((Me.Items(index).ToString = ValueString_IN)) OrElse (IgnoreCaseBoolean_IN AndAlso (Me.Items(index).ToString.ToUpper = ValueString_IN.ToUpper)) Then
                MatchType_OUT = CommonCodeClass.MatchTypeEnum.Exact
                MatchIndex_OUT = index
                Exit For
            End If
        Next
        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub
    'Overload 2 - ValueString_IN, MatchIndex_OUT, MatchType_OUT As CommonCodeClass.MatchTypeEnum
    Public Sub ValueMatchSelect(ByVal ValueString_IN As String, ByRef MatchIndex_OUT As Integer, ByRef MatchType_OUT As CommonCodeClass.MatchTypeEnum)
        ValueMatchSelect(ValueString_IN, MatchIndex_OUT, MatchType_OUT, -1, False)
    End Sub

    'Overload 3 - ValueString_IN, MatchIndex_OUT, MatchType_OUT, IgnoreCaseBoolean_IN
    Public Sub ValueMatchSelect(ByVal ValueString_IN As String, ByRef MatchIndex_OUT As Integer, ByRef MatchType_OUT As CommonCodeClass.MatchTypeEnum, ByVal IgnoreCaseBoolean_IN As Boolean)
        ValueMatchSelect(ValueString_IN, MatchIndex_OUT, MatchType_OUT, -1, IgnoreCaseBoolean_IN)
    End Sub

    'Overload 4 - ValueString_IN, MatchIndex_OUT, MatchType_OUT, DefaultIndexInteger_IN
    Public Sub ValueMatchSelect(ByVal ValueString_IN As String, ByRef MatchIndex_OUT As Integer, ByRef MatchType_OUT As CommonCodeClass.MatchTypeEnum, ByVal DefaultIndexInteger_IN As Integer)
        ValueMatchSelect(ValueString_IN, MatchIndex_OUT, MatchType_OUT, DefaultIndexInteger_IN, False)
    End Sub

End Class
