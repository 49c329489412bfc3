' Adds a required-entry highlight to a list box by replacing the framework's item collection with
' a ListboxItems subclass. That subclass raises ItemCountChanged after each add, remove or clear,
' and the control answers by calling Refresh. Refresh leads to OnInvalidated, which recolours the
' background through BackgroundColorSet using RequiredEntered, so a required, enabled, empty list
' shows RequiredBackcolor. CodeListLoad fills the list with CodeDescriptionClass items parsed from
' delimited text. The match-select methods search those items by code, description or display text
' and report an index and a match kind through ByRef parameters, without touching the selection.
Imports MedicsCommonLibrary
Imports MedicsCommonLibrary.CommonCodeClass
Imports MedicsCommonLibrary.CommonProceduresCode

#Region "RequiredListboxControlClass"
<CLSCompliant(True)> Public Class RequiredListboxControl
    Inherits System.Windows.Forms.ListBox
    Implements iControlRequired

  ''' <summary>
  ''' This is the collection object the base ListBox holds, so items added through the control's
  ''' Items property pass through these members and raise ItemCountChanged. Clear overrides the
  ''' base, while the other members are declared Overloads.
  ''' </summary>
  Public Class ListboxItems
    Inherits ListBox.ObjectCollection
    Public Delegate Sub ItemCountChangedHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event ItemCountChanged As ItemCountChangedHandler
    Public Sub New(ByVal OwnerListbox_IN As ListBox)
      MyBase.new(OwnerListbox_IN)
    End Sub

    Public Overloads Function Add(ByVal Item_IN As Object) As Integer
      TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")
      ' Assigning to Add keeps the index returned by the base as the result, and the event is
      ' raised afterwards so handlers see the new count.
      Add = MyBase.Add(Item_IN)
      RaiseEvent ItemCountChanged(Me, New System.EventArgs)
      TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Function

    Public Overrides Sub Clear()
      TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")
      MyBase.Clear()
      RaiseEvent ItemCountChanged(Me, New System.EventArgs)
      TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub

    Public Overloads Sub Remove(ByVal Value_IN As Object)
      TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")
      MyBase.Remove(Value_IN)
      RaiseEvent ItemCountChanged(Me, New System.EventArgs)
      TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub

    Public Overloads Sub RemoveAt(ByVal Index_IN As Integer)
      TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")
      MyBase.RemoveAt(Index_IN)
      RaiseEvent ItemCountChanged(Me, New System.EventArgs)
      TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub

    Public Overloads Sub AddRange(ByVal ItemsCollection_IN As ObjectCollection)
      TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")
      MyBase.AddRange(ItemsCollection_IN)
      RaiseEvent ItemCountChanged(Me, New System.EventArgs)
      TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub

    Public Overloads Sub AddRange(ByVal Items_IN() As Object)
      TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")
      MyBase.AddRange(Items_IN)
      RaiseEvent ItemCountChanged(Me, New System.EventArgs)
      TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub
  End Class

  ''' <summary>
  ''' Created by whichever comes first, the constructor or the base class's CreateItemCollection
  ''' call, because RequiredEntered and CreateItemCollection read it.
  ''' </summary>
  Private WithEvents ListboxItemsPM As ListboxItems
  Public Sub New()
    TracingStart()
    ' If the base constructor's CreateItemCollection call already built the collection, building
    ' another here would leave the field pointing at an object the base is not using.
    If ListboxItemsPM Is Nothing Then ListboxItemsPM = New ListboxItems(Me)
    NormalBackcolorM = SystemColors.Window
    RequiredEnabledBooleanPM = False
    RequiredBackcolorPM = Color.Aqua
    ' Name is read once at construction, and the display name is not updated if Name changes
    ' later.
    RequiredDisplayNameStringPM = Me.Name
  End Sub

#Region "Required Control Functionality"
  Private RequiredBackcolorPM As Color
  Public Overridable Property RequiredBackcolor() As System.Drawing.Color Implements iControlRequired.RequiredBackcolor
    Get
      Return RequiredBackcolorPM
    End Get
    Set(ByVal Value As System.Drawing.Color)
      RequiredBackcolorPM = Value
      ' Refresh reaches BackgroundColorSet through OnInvalidated, so the new highlight colour
      ' shows at once.
      Refresh()
    End Set
  End Property

  'The DisplayName property may be used by the using application in messages
  Private RequiredDisplayNameStringPM As String
  Public Overridable Property RequiredDisplayName() As String Implements iControlRequired.RequiredDisplayName
    Get
      Return RequiredDisplayNameStringPM
    End Get
    Set(ByVal Value As String)
      RequiredDisplayNameStringPM = Value
    End Set
  End Property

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
    TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

    ' Only a list that is required, enabled and empty counts as not entered. While the collection
    ' is still Nothing the list counts as entered, so painting before construction finishes does
    ' not fail.
    If RequiredEnabled AndAlso Enabled AndAlso ListboxItemsPM IsNot Nothing AndAlso ListboxItemsPM.Count = 0 Then
      TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - True")
      Return False
    End If

    TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - False")
    Return True
  End Function

  'Set the background color of the control
  Private NormalBackcolorM As System.Drawing.Color
  Private Sub BackgroundColorSet()
    TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

    ' A disabled control always shows the system control colour, whatever its required state.
    ' MyBase.BackColor is written directly because BackColor on this class is shadowed to hold the
    ' normal colour.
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

  ''' <summary>
  ''' The property is shadowed so that setting Enabled through this type also recolours the control.
  ''' Setting it through a base-typed reference skips that Refresh.
  ''' </summary>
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
  ''' The caller's colour is stored as the normal colour and painted only when the list counts as
  ''' entered. Reading BackColor therefore returns the stored colour, not the highlight currently
  ''' shown.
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

  Protected Overrides Sub OnInvalidated(ByVal e As System.Windows.Forms.InvalidateEventArgs)
    TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")
    ' The colour is set before the base raises Invalidated, so it is recomputed on every
    ' invalidation.
    BackGroundColorSet()
    MyBase.OnInvalidated(e)
    TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
  End Sub

#End Region
#Region "Required Control Specific Functionality"

  Protected Overrides Function CreateItemCollection() As System.Windows.Forms.ListBox.ObjectCollection
    TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")
    ' The same guard appears in the constructor, so whichever runs first creates the single
    ' instance and the other reuses it.
    If ListboxItemsPM Is Nothing Then ListboxItemsPM = New ListboxItems(Me)
    Return ListboxItemsPM
  End Function

  ''' <summary>
  ''' The collection is exposed typed as ListboxItems so callers bind to the members that raise
  ''' ItemCountChanged.
  ''' </summary>
  Public ReadOnly Property Items() As ListboxItems
    Get
      Return ListboxItemsPM
    End Get
  End Property

  Private Sub ListboxItemsPM_ItemCountChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListboxItemsPM.ItemCountChanged
    TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")
    ' Refresh leads to OnInvalidated and so re-evaluates the empty/required colour after every
    ' count change.
    Refresh()
    TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
  End Sub


  Private Sub RequiredListboxControl_HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleCreated
    TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")
    ' The control has a window to colour only once its handle exists, so the initial colour is
    ' applied here.
    BackgroundColorSet()
    TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
  End Sub

  Private Sub RequiredListboxControl_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ParentChanged
    TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")
    BackgroundColorSet() 'Called again to set the save color for cases where the Parent changes
    TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
  End Sub

  Public Sub CodeListLoad(ByVal CodeDescriptionListString_IN As String, _
                       ByVal ListDelimiterString_IN As String, _
                       ByVal DataDelimiterString_IN As String)
    TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")
    ' The text is split on the list delimiter, so "A,Alpha;B,Beta" with ";" yields two entries,
    ' each parsed with the data delimiter. An empty string still yields one empty entry.
    CodeListLoad(Split(CodeDescriptionListString_IN, ListDelimiterString_IN), DataDelimiterString_IN)
    TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
  End Sub

  Public Sub CodeListLoad(ByVal CodeDescriptionListStringA_IN() As String, ByVal DataDelimiterString_IN As String)
    Dim CodeDescriptionObject As CodeDescriptionClass
    Dim I As Integer
    TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

    ' Clearing first replaces the old contents instead of appending. Clear and each Add raise
    ' ItemCountChanged, so the control refreshes once for the clear and once per item.
    Items.Clear()
    SelectedIndex = -1

    For I = 0 To UBound(CodeDescriptionListStringA_IN)
      CodeDescriptionObject = New CodeDescriptionClass
      CodeDescriptionObject.CodeParse(CodeDescriptionListStringA_IN(I), DataDelimiterString_IN)
      Items.Add(CodeDescriptionObject)
    Next

    TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
  End Sub

  Public Sub CodeMatchSelect(ByVal CodeString_IN As String, _
                             ByRef MatchIndex_OUT As Integer, _
                             ByRef MatchType_OUT As CommonCodeClass.MatchTypeEnum, _
                             ByVal DefaultIndexInteger_IN As Integer)
    Dim ItemCodeDescriptionObject As CodeDescriptionClass
    Dim I As Integer
    TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

    ' The caller's default is returned unchanged, with MatchType None, when nothing matches.
    MatchIndex_OUT = DefaultIndexInteger_IN
    MatchType_OUT = MatchTypeEnum.None

    For I = 0 To Items.Count - 1

      ' Items of any other type are skipped.
      If TypeOf Items(I) Is CodeDescriptionClass Then
        ItemCodeDescriptionObject = DirectCast(Items(I), CodeDescriptionClass)

        ' The first exact match wins and ends the search. A partial match is recorded only while
        ' the index still equals -1, so it counts only when the default was -1, and then only the
        ' first one. With default -1, a partial at 1 and an exact at 3 give 3, Exact. With default
        ' 0, a partial at 1 alone gives 0, None.
        Select Case ItemCodeDescriptionObject.CodeMatchType(CodeString_IN)

          Case MatchTypeEnum.Exact
            MatchType_OUT = MatchTypeEnum.Exact
            MatchIndex_OUT = I
            Exit For

          Case MatchTypeEnum.Partial

            If MatchIndex_OUT = -1 Then
              MatchType_OUT = MatchTypeEnum.Partial
              MatchIndex_OUT = I
            End If

        End Select
      End If
    Next

    TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
  End Sub

  Public Sub DescriptionMatchSelect(ByVal DescriptionString_IN As String, _
                                    ByRef MatchIndex_OUT As Integer, _
                                    ByRef MatchType_OUT As CommonCodeClass.MatchTypeEnum, _
                                    ByVal DefaultIndexInteger_IN As Integer, _
                                    ByVal IgnoreCaseBoolean_IN As Boolean)
    Dim ItemCodeDescriptionObject As CodeDescriptionClass
    Dim I As Integer
    TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

    MatchIndex_OUT = DefaultIndexInteger_IN
    MatchType_OUT = MatchTypeEnum.None

    For I = 0 To Items.Count - 1

      If TypeOf Items(I) Is CodeDescriptionClass Then
        ItemCodeDescriptionObject = DirectCast(Items(I), CodeDescriptionClass)

        ' The case-sensitive comparison comes first, and with IgnoreCase both sides are
        ' upper-cased, so "abc" matches "ABC". This search reports exact matches only, never
        ' partial ones.
        If ItemCodeDescriptionObject.Description = DescriptionString_IN OrElse _
           (IgnoreCaseBoolean_IN AndAlso _
            ItemCodeDescriptionObject.Description.ToUpper = DescriptionString_IN.ToUpper) Then

          MatchType_OUT = MatchTypeEnum.Exact
          MatchIndex_OUT = I
          Exit For
        End If
      End If
    Next

    TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
  End Sub
  Public Sub DescriptionMatchSelect(ByVal DescriptionString_IN As String, _
                                    ByRef MatchIndex_OUT As Integer, _
                                    ByRef MatchType_OUT As CommonCodeClass.MatchTypeEnum)
    ' This overload uses a default index of -1 and a case-sensitive comparison.
    DescriptionMatchSelect(DescriptionString_IN, MatchIndex_OUT, MatchType_OUT, -1, False)
  End Sub

  Public Sub DescriptionMatchSelect(ByVal DescriptionString_IN As String, _
                                    ByRef MatchIndex_OUT As Integer, _
                                    ByRef MatchType_OUT As CommonCodeClass.MatchTypeEnum, _
                                    ByVal IgnoreCaseBoolean_IN As Boolean)
    ' This overload uses a default index of -1.
    DescriptionMatchSelect(DescriptionString_IN, MatchIndex_OUT, MatchType_OUT, -1, IgnoreCaseBoolean_IN)
  End Sub

  Public Sub DescriptionMatchSelect(ByVal DescriptionString_IN As String, _
                                     ByRef MatchIndex_OUT As Integer, _
                                     ByRef MatchType_OUT As CommonCodeClass.MatchTypeEnum, _
                                     ByVal DefaultIndexInteger_IN As Integer)
    ' This overload uses a case-sensitive comparison.
    DescriptionMatchSelect(DescriptionString_IN, MatchIndex_OUT, MatchType_OUT, DefaultIndexInteger_IN, False)
  End Sub

  Public Sub ValueMatchSelect(ByVal ValueString_IN As String, _
                                   ByRef MatchIndex_OUT As Integer, _
                                   ByRef MatchType_OUT As CommonCodeClass.MatchTypeEnum, _
                                   ByVal DefaultIndexInteger_IN As Integer, _
                                   ByVal IgnoreCaseBoolean_IN As Boolean)
    Dim I As Integer
    TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

    MatchIndex_OUT = DefaultIndexInteger_IN
    MatchType_OUT = MatchTypeEnum.None

    For I = 0 To Items.Count - 1

      ' Each item's ToString is compared, so items of any type take part, unlike the code and
      ' description searches.
      If Items(I).ToString = ValueString_IN OrElse _
         (IgnoreCaseBoolean_IN AndAlso _
          Items(I).ToString.ToUpper = ValueString_IN.ToUpper) Then

        MatchType_OUT = MatchTypeEnum.Exact
        MatchIndex_OUT = I
        Exit For
      End If
    Next

    TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
  End Sub
  Public Sub ValueMatchSelect(ByVal ValueString_IN As String, _
                              ByRef MatchIndex_OUT As Integer, _
                              ByRef MatchType_OUT As CommonCodeClass.MatchTypeEnum)
    ' This overload uses a default index of -1 and a case-sensitive comparison.
    ValueMatchSelect(ValueString_IN, MatchIndex_OUT, MatchType_OUT, -1, False)
  End Sub

  Public Sub ValueMatchSelect(ByVal ValueString_IN As String, _
                              ByRef MatchIndex_OUT As Integer, _
                              ByRef MatchType_OUT As CommonCodeClass.MatchTypeEnum, _
                              ByVal IgnoreCaseBoolean_IN As Boolean)
    ' This overload uses a default index of -1.
    ValueMatchSelect(ValueString_IN, MatchIndex_OUT, MatchType_OUT, -1, IgnoreCaseBoolean_IN)
  End Sub

  Public Sub ValueMatchSelect(ByVal ValueString_IN As String, _
                               ByRef MatchIndex_OUT As Integer, _
                               ByRef MatchType_OUT As CommonCodeClass.MatchTypeEnum, _
                               ByVal DefaultIndexInteger_IN As Integer)
    ' This overload uses a case-sensitive comparison.
    ValueMatchSelect(ValueString_IN, MatchIndex_OUT, MatchType_OUT, DefaultIndexInteger_IN, False)
  End Sub
#End Region
End Class
#End Region
