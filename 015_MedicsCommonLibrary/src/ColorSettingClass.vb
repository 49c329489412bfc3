''' <summary>
''' Keeps six interface color slots, each a CustomColorClass whose SystemColor is seeded from a
''' default, and exposes them both as named properties and through the integer indexer keyed by
''' CustomColorEnumG. SettingFromString and SettingToString persist the slots as two "é"-joined
''' lists, UseCustomColor flags and CustomColor values, with both lists in enum order so position N
''' always belongs to slot N. Separately, ColorCodeToColor and ColorToColorCode translate between
''' one-character codes and entries of a palette string array, using the character's code minus
''' COLOR_OFFSET as the palette index. The palette can be swapped through ColorArray, which changes
''' what every stored code resolves to.
''' </summary>
<CLSCompliant(True)>
Public Class ColorSettingClass
    ''' <summary>
    ''' These defaults are per-instance fields and are read only by InitializeColors, so changing
    ''' one after construction affects nothing.
    ''' </summary>
    Private COLOR_DEFAULT_FormBackgroundColor As System.Drawing.Color = System.Drawing.SystemColors.Control
    Private COLOR_DEFAULT_TextBackgroundColor As System.Drawing.Color = System.Drawing.SystemColors.Window
    Private COLOR_DEFAULT_TextForeground As System.Drawing.Color = System.Drawing.SystemColors.WindowText
    Private COLOR_DEFAULT_RequiredFieldColor As System.Drawing.Color = CommonCodeClass.DBColor(16776960)
    Private COLOR_DEFAULT_ButtonColor As System.Drawing.Color = System.Drawing.SystemColors.Control
    Private COLOR_DEFAULT_GridSelection As System.Drawing.Color = CommonCodeClass.DBColor(16744576)
    Private COLOR_DEFAULT_TextBackgroundDisabled As System.Drawing.Color = CommonCodeClass.DBColor(-2147483633)
    ''' <summary>
    ''' Code character and palette index differ by this amount: index 0 maps to Chr(64) "@" and
    ''' index 1 to "A", so with the initial 43-entry palette codes run from "@" to "j".
    ''' </summary>
    Private COLOR_OFFSET As Integer = 64
    ''' <summary>
    ''' Entries are decimal integer strings; ColorToColorCode compares them as text against
    ''' DBColor(Color).ToString, so a value written in another format will never match.
    ''' </summary>
    Private ColorArrayStringAPM As String() 'holds string array of color codes
    Private FormBackgroundColorCustomColorPM As CustomColorClass
    Private TextBackgroundColorCustomColorPM As CustomColorClass
    Private TextForegroundColorCustomColorPM As CustomColorClass
    Private RequiredFieldColorCustomColorPM As CustomColorClass
    Private ButtonColorCustomColorPM As CustomColorClass
    Private GridSelectionColorCustomColorPM As CustomColorClass
    Public Enum CustomColorEnumG
        FormBackground
        TextBackground
        TextForeground
        RequiredField
        Button
        GridSelection
    End Enum
    Public Sub New()
        InitializeColors()
    End Sub
    ''' <summary>
    ''' Creates fresh slot objects rather than resetting existing ones, so references handed out
    ''' before this call would no longer be the stored slots.
    ''' </summary>
    Private Sub InitializeColors()
        'initialize all colors to default
        FormBackgroundColorCustomColorPM = New CustomColorClass
        FormBackgroundColorCustomColorPM.SystemColor = COLOR_DEFAULT_FormBackgroundColor
        TextBackgroundColorCustomColorPM = New CustomColorClass
        TextBackgroundColorCustomColorPM.SystemColor = COLOR_DEFAULT_TextBackgroundColor
        TextForegroundColorCustomColorPM = New CustomColorClass
        TextForegroundColorCustomColorPM.SystemColor = COLOR_DEFAULT_TextForeground
        RequiredFieldColorCustomColorPM = New CustomColorClass
        RequiredFieldColorCustomColorPM.SystemColor = COLOR_DEFAULT_RequiredFieldColor
        ButtonColorCustomColorPM = New CustomColorClass
        ButtonColorCustomColorPM.SystemColor = COLOR_DEFAULT_ButtonColor
        GridSelectionColorCustomColorPM = New CustomColorClass
        GridSelectionColorCustomColorPM.SystemColor = COLOR_DEFAULT_GridSelection
        With Me
            ' Array position is the code, so inserting or reordering entries changes the color
            ' that previously stored codes decode to; some values repeat, for example "6414400" at
            ' indices 1 and 19 to 22.
            .ColorArrayStringAPM = New String() {"0", "6414400", "1214208", "26950", "4934475", "44247", "55212", "255", "5869055", "10179", "21413", "12779520", "68992200", "8847540", "21609", "3689", "6891520", "16777215", "255", "6414400", "6414400", "6414400", "6414400", "16777215", "12632256", "65535", "0", "13827960", "7929720", "7929810", "13815502", "7922943", "7929828", "9869055", "9851105", "5272575", "5286143", "167428520", "16765560", "16742610", "3842233", "3820473", "16769596"}
        End With
    End Sub
    ''' <summary>
    ''' This color is not one of the six slots, is not reachable through the indexer and is never
    ''' serialized.
    ''' </summary>
    Public ReadOnly Property TextBackgroundDisabled() As System.Drawing.Color
        Get
            TextBackgroundDisabled = COLOR_DEFAULT_TextBackgroundDisabled
        End Get
    End Property
    Public Property FormBackgroundColor() As CustomColorClass
        Get
            Return FormBackgroundColorCustomColorPM
        End Get
        Set(ByVal ColorCustomColor_IN As CustomColorClass)
            FormBackgroundColorCustomColorPM = ColorCustomColor_IN
        End Set
    End Property
    Public Property TextBackgroundColor() As CustomColorClass
        Get
            Return TextBackgroundColorCustomColorPM
        End Get
        Set(ByVal ColorCustomColor_IN As CustomColorClass)
            TextBackgroundColorCustomColorPM = ColorCustomColor_IN
        End Set
    End Property
    Public Property TextForegroundColor() As CustomColorClass
        Get
            Return TextForegroundColorCustomColorPM
        End Get
        Set(ByVal ColorCustomColor_IN As CustomColorClass)
            TextForegroundColorCustomColorPM = ColorCustomColor_IN
        End Set
    End Property
    Public Property RequiredFieldColor() As CustomColorClass
        Get
            Return RequiredFieldColorCustomColorPM
        End Get
        Set(ByVal ColorCustomColor_IN As CustomColorClass)
            RequiredFieldColorCustomColorPM = ColorCustomColor_IN
        End Set
    End Property
    Public Property ButtonColor() As CustomColorClass
        Get
            Return ButtonColorCustomColorPM
        End Get
        Set(ByVal ColorCustomColor_IN As CustomColorClass)
            ButtonColorCustomColorPM = ColorCustomColor_IN
        End Set
    End Property
    Public Property GridSelectionColor() As CustomColorClass
        Get
            Return GridSelectionColorCustomColorPM
        End Get
        Set(ByVal ColorCustomColor_IN As CustomColorClass)
            GridSelectionColorCustomColorPM = ColorCustomColor_IN
        End Set
    End Property
    ''' <summary>
    ''' Get returns the stored slot object itself, which is what lets SettingFromString edit slots
    ''' inside a With block; an unknown index gets a new unstored object whose edits are lost, and
    ''' Set with an unknown index does nothing.
    ''' </summary>
    Default Public Property Color(ByVal ColorIndexInteger_IN As Integer) As CustomColorClass
        Get
            Select Case ColorIndexInteger_IN
                Case CustomColorEnumG.FormBackground
                    Color = FormBackgroundColor
                Case CustomColorEnumG.TextBackground
                    Color = TextBackgroundColor
                Case CustomColorEnumG.TextForeground
                    Color = TextForegroundColor
                Case CustomColorEnumG.RequiredField
                    Color = RequiredFieldColor
                Case CustomColorEnumG.Button
                    Color = ButtonColor
                Case CustomColorEnumG.GridSelection
                    Color = GridSelectionColor
                Case Else
                    Color = New CustomColorClass
            End Select
        End Get
        Set(ByVal ColorCustomColor_IN As CustomColorClass)
            Select Case ColorIndexInteger_IN
                Case CustomColorEnumG.FormBackground
                    FormBackgroundColor = ColorCustomColor_IN
                Case CustomColorEnumG.TextBackground
                    TextBackgroundColor = ColorCustomColor_IN
                Case CustomColorEnumG.TextForeground
                    TextForegroundColor = ColorCustomColor_IN
                Case CustomColorEnumG.RequiredField
                    RequiredFieldColor = ColorCustomColor_IN
                Case CustomColorEnumG.Button
                    ButtonColor = ColorCustomColor_IN
                Case CustomColorEnumG.GridSelection
                    GridSelectionColor = ColorCustomColor_IN
            End Select
        End Set
    End Property
    Public Property ColorArray() As String()
        Get
            ColorArray = ColorArrayStringAPM
        End Get
        Set(ByVal ColorArrayStringA_IN As String())
            ColorArrayStringAPM = ColorArrayStringA_IN
        End Set
    End Property
    Public Sub SettingFromString(ByVal UseCustomColorListString_IN As String, ByVal CustomColorListString_IN As String)
        Dim ColorListStringA As String()
        Dim UseListStringA As String()
        Dim UseListUBoundInteger As Integer
        Dim CustomListUBoundInteger As Integer
        Dim IndexInteger As Integer

        ' Starting with empty arrays and an upper bound of -1 makes every slot take the fallback
        ' branches when a list string is empty.
        ReDim UseListStringA(-1)
        ReDim ColorListStringA(-1)

        If UseCustomColorListString_IN <> "" Then
            UseListStringA = Split(UseCustomColorListString_IN, "é")
            UseListUBoundInteger = UBound(UseListStringA)
        Else
            UseListUBoundInteger = -1
        End If
        If CustomColorListString_IN <> "" Then
            ColorListStringA = Split(CustomColorListString_IN, "é")
            CustomListUBoundInteger = UBound(ColorListStringA)
        Else
            CustomListUBoundInteger = -1
        End If

        IndexInteger = 0
        ' Visits indices 0 through 5, one per enum member, assuming GridSelection stays the last
        ' member and every member has a case in the indexer.
        Do Until IndexInteger > CustomColorEnumG.GridSelection

            With Me.Color(IndexInteger)

                ' A shorter list only affects the slots it lacks: with "1é0" slots 0 and 1 read
                ' their flags while slots 2 to 5 get False; entries beyond index 5 are ignored.
                If UseListUBoundInteger >= IndexInteger Then
                    .UseCustomColor = CommonCodeClass.StringToBoolean(UseListStringA(IndexInteger))
                Else
                    .UseCustomColor = False
                End If

                If CustomListUBoundInteger >= IndexInteger Then
                    .CustomColor = CommonCodeClass.DBColor(CommonCodeClass.StringToInteger(ColorListStringA(IndexInteger)))
                Else
                    ' With no stored value the custom color falls back to the slot's system color,
                    ' so enabling UseCustomColor later shows the default rather than an empty
                    ' color.
                    .CustomColor = .SystemColor
                End If

            End With

            IndexInteger = IndexInteger + 1
        Loop
    End Sub
    ''' <summary>
    ''' Produces exactly six entries in each list, in the same order SettingFromString reads them,
    ''' so passing both outputs back restores every flag and custom color.
    ''' </summary>
    Public Sub SettingToString(ByRef UseCustomColorListString_OUT As String, ByRef CustomColorListString_OUT As String)
        Dim UseColorCodeListStringA(CustomColorEnumG.GridSelection) As String
        Dim ColorCodeListStringA(CustomColorEnumG.GridSelection) As String
        Dim IndexInteger As Integer

        IndexInteger = 0
        Do Until IndexInteger > CustomColorEnumG.GridSelection

            With Me.Color(IndexInteger)
                UseColorCodeListStringA(IndexInteger) = CommonCodeClass.BooleanToString(.UseCustomColor)

                ColorCodeListStringA(IndexInteger) = CommonCodeClass.DBColor(.CustomColor).ToString
            End With

            IndexInteger = IndexInteger + 1
        Loop

        CustomColorListString_OUT = Join(ColorCodeListStringA, "é")
        UseCustomColorListString_OUT = Join(UseColorCodeListStringA, "é")
    End Sub

    Public Function ColorCodeToColor(ByVal ColorCodeString_IN As String, ByVal DefaultColor_IN As System.Drawing.Color) As System.Drawing.Color
        'converts color code string to color value
        Dim IndexInteger As Integer
        ColorCodeToColor = DefaultColor_IN
        If ColorCodeString_IN <> "" Then
            ' Only the first character counts: "A" gives 65 - 64 = 1, so palette entry 1 is
            ' converted; "0" gives 48 - 64 = -16, which is out of range and returns the default.
            IndexInteger = Asc(ColorCodeString_IN.Substring(0, 1)) - COLOR_OFFSET
            ' Checking the upper bound against the current array keeps this valid after ColorArray
            ' replaces the palette with a shorter one.
            If IndexInteger >= 0 AndAlso IndexInteger <= UBound(ColorArrayStringAPM) Then
                ColorCodeToColor = CommonCodeClass.DBColor(CommonCodeClass.StringToInteger(ColorArrayStringAPM(IndexInteger)))
            End If
        End If
    End Function
    Public Function ColorToColorCode(ByVal Color_IN As System.Drawing.Color) As String
        'converts color value to color code string
        Dim IndexInteger As Integer
        Dim ColorString As String = CommonCodeClass.DBColor(Color_IN).ToString
        ' The scan stops at the first match, so a duplicated palette value always encodes to its
        ' lowest index; "6414400" becomes "A" (index 1), never index 19 or later.
        For IndexInteger = 0 To UBound(ColorArrayStringAPM)
            If ColorArrayStringAPM(IndexInteger) = ColorString Then
                Return Chr(IndexInteger + COLOR_OFFSET)
            End If
        Next
        ' When no palette entry matches, "0" is returned, and because it decodes to -16 in
        ' ColorCodeToColor, a color that is not in the palette comes back as the caller's default.
        Return "0"
    End Function
End Class
