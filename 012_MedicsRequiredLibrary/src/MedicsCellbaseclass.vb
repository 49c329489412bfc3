' Abstract base for the grid's cell objects. It stores the text plus the formatting values (font,
' colors, alignment, spans, lock, required and highlight) and tracks whether formatting changed
' since it was last read. Each formatting setter raises a shared flag that IsFormatChanged reports
' once and then clears, while Text and UnusedFormatting leave the flag alone. Subclasses supply
' CellType and RequiredNeeded, and BackColor consults RequiredNeeded on every read.
Imports MedicsRequiredLibrary.RequiredGridControl

Public MustInherit Class MedicsCellbaseclass
    'format items and required used throughout the medics library
    Private TextStringPM As String = ""
    Private UnusedFormattingStringPM As String = ""
    Private DefaultFontPM As Font = System.Windows.Forms.Control.DefaultFont
    ''' <summary>
    ''' Font starts as the same Font object as DefaultFontPM, the WinForms default control font.
    ''' </summary>
    Private FontPM As Font = DefaultFontPM
    Private ForegroundColorPM As Color = System.Windows.Forms.Control.DefaultForeColor
    Private BackgroundColorPM As Color = System.Windows.Forms.Control.DefaultBackColor
    Private AlignmentPM As FlexCell.AlignmentEnum = FlexCell.AlignmentEnum.LeftCenter
    Private SpanColumnsIntegerPM As Integer = 1
    Private SpanRowsIntegerPM As Integer = 1
    Private LockedBooleanPM As Boolean = False
    ''' <summary>
    ''' Starts True so that a newly created cell reports a format change on its first
    ''' IsFormatChanged call.
    ''' </summary>
    Private FormatChangedBooleanM As Boolean = True
    Private RequiredBooleanPM As Boolean = False 'only possible with dropdown
    Private HighlightedBoolanPM As Boolean = False 'used when cell is in invlaid data

    ''' <summary>
    ''' BackColor calls this on every get, so an override must not read BackColor itself.
    ''' </summary>
    Public MustOverride Function RequiredNeeded() As Boolean
    Public MustOverride ReadOnly Property CellType() As MedicsCellTypeEnum

    'Text
    'depending on the casting operation objects example
    'defalutcustomcell (textcustomcell1)
    'system/user created objects this may not get called
    'could use an override but current method keeps all 
    'overridables in one class
    Public Overridable Property Text() As String
        Get
            Return TextStringPM
        End Get
        Set(ByVal Value As String)
            ' Unlike the formatting setters, this does not raise the format-changed flag.
            TextStringPM = Value
        End Set
    End Property

    'used in adding cells after a setformat is done, 
    'the cell text is undeleted from the formatting
    Public Overridable Property UnusedFormatting() As String
        Get
            Return UnusedFormattingStringPM
        End Get
        Set(ByVal Value As String)
            UnusedFormattingStringPM = Value
        End Set
    End Property

    'Font, ForeColor, BackColor, Alignment
    Public Overridable Property Font() As Font
        Get
            Return FontPM
        End Get
        Set(ByVal Value As Font)
            FontPM = Value
            FormatChangedBooleanM = True
        End Set
    End Property

    Public Overridable Property ForeColor() As Color
        Get
            Return ForegroundColorPM
        End Get
        Set(ByVal Value As Color)
            ForegroundColorPM = Value
            FormatChangedBooleanM = True
        End Set
    End Property

    Public Overridable Property BackColor() As Color
        Get
            ' Aqua replaces the stored color for as long as RequiredNeeded is true. A required
            ' button cell with Text "" reads Aqua, and once Text becomes "A" it reads the stored
            ' color again, with no setter call needed.
            If RequiredNeeded() = True Then
                Return Color.Aqua
            Else
                Return BackgroundColorPM
            End If
        End Get
        Set(ByVal Value As Color)
            ' The stored color is kept while aqua shows and comes back once the requirement is
            ' met.
            BackgroundColorPM = Value
            FormatChangedBooleanM = True
        End Set
    End Property

    Public Overridable Property Alignment() As FlexCell.AlignmentEnum
        Get
            Return AlignmentPM
        End Get
        Set(ByVal Value As FlexCell.AlignmentEnum)
            AlignmentPM = Value
            FormatChangedBooleanM = True
        End Set
    End Property

    Public Overridable Property SpanColumns() As Integer
        Get
            Return SpanColumnsIntegerPM
        End Get
        Set(ByVal Value As Integer)
            SpanColumnsIntegerPM = Value
            FormatChangedBooleanM = True
        End Set
    End Property

    Public Overridable Property SpanRows() As Integer
        Get
            Return SpanRowsIntegerPM
        End Get
        Set(ByVal Value As Integer)
            SpanRowsIntegerPM = Value
            FormatChangedBooleanM = True
        End Set
    End Property

    Public Overridable Property Locked() As Boolean
        Get
            Return LockedBooleanPM
        End Get
        Set(ByVal Value As Boolean)
            LockedBooleanPM = Value
            FormatChangedBooleanM = True
        End Set
    End Property


    Public Overridable Property Required() As Boolean
        Get
            Return RequiredBooleanPM
        End Get
        Set(ByVal Value As Boolean)
            RequiredBooleanPM = Value
            FormatChangedBooleanM = True
        End Set
    End Property

    Public Overridable Property Highlighted() As Boolean
        Get
            Return HighlightedBoolanPM
        End Get
        Set(ByVal Value As Boolean)
            HighlightedBoolanPM = Value
            FormatChangedBooleanM = True
        End Set
    End Property

    'class methods
    Public Overridable Function IsFormatChanged() As Boolean
        'returns the last state then resets to false
        Dim FormatChangedStateBoolean As Boolean = FormatChangedBooleanM
        ' Read-and-clear: a second call returns False until a formatting setter or
        ' SetFormatChanged runs again, so only one caller sees each change.
        FormatChangedBooleanM = False
        Return FormatChangedStateBoolean
    End Function

    Public Overridable Sub SetFormatChanged()
        ' Lets subclasses flag a change to their own formatting data; the dropdown cell's ListKey
        ' setter calls it.
        FormatChangedBooleanM = True
    End Sub

End Class
