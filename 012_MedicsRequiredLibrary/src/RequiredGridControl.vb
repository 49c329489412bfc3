' Extends a FlexCell grid so that each cell is backed by a MedicsCellbaseclass object in
' GridDataAPM, indexed (column, row), with row 0 holding column headers and column 0 holding row
' headers that carry the row key. GridDataParse, HeaderRowParse and DataRowAdd parse delimited
' text into that array, where each cell string may end in a fixed-length code suffix for span,
' font, cell type, colours and alignment, and CellDataString and GridDataString write the same
' layout back out. The base grid is sized one larger than the data counts. GetCellText feeds it
' text and control types, the owner-draw handler paints every cell, and CellBackgroundColor
' chooses between highlight, required and cell colours. Positions recorded from mouse and
' RowColChange events drive highlighting, row moves and the button hit test, and scrolling or
' resizing raises LoadMoreRows as the view nears the last loaded row.
Option Strict On
Option Explicit On

Imports FlexCell
Imports MedicsCommonLibrary
Imports MedicsTraceLibrary

Partial Public Class RequiredGridControl
    Inherits FlexCell.Grid
    Implements iControlRequired

    Public Const FILL_WEIGHT_DEFAULT As Integer = 10

    ''' <summary>
    ''' Span codes use digits 1-9 for themselves, 'A'-'Z' for 10-35 and 'a'-'z' for 36-61; these
    ''' four constants give each letter range its base character and starting value, e.g. 'C' is 67
    ''' - 65 + 10 = 12.
    ''' </summary>
    Private Const SPAN_ASCII_1 As Integer = Asc("A")
    Private Const SPAN_ASCII_2 As Integer = Asc("a")
    Private Const SPAN_EXTENSION_1 As Integer = 10
    Private Const SPAN_EXTENSION_2 As Integer = SPAN_EXTENSION_1 + 26

    ''' <summary>
    ''' Single-character cell type codes read by CreateMedicsCell from the type position of a
    ''' Control5 or Control7 suffix and written back by CellTypeGet; CellTypeGet has no branch that
    ''' returns 8 or 9, so those two codes come back as other codes after a round trip.
    ''' </summary>
    Private Const CELL_EDIT_TEXT As String = "0"                             'Normally alphanumeric cells
    Private Const CELL_STATIC_TEXT As String = "1"                           'Text cells that are always locked (read-only)
    Private Const CELL_HYPERLINK As String = "2"                             'Hyperlink (clickable to another form)
    Private Const CELL_DROPDOWN As String = "3"                              'Dropdown list of values
    Private Const CELL_CHECKBOX As String = "4"                              'Normally reusable checkbox cells
    Private Const CELL_HOTSPOT As String = "5"                               'Clickbox (no evidence of control)
    Private Const CELL_CHECKBOX_READONLY As String = "6"                     'Read-only (static) checkbox cells
    Private Const CELL_BUTTON As String = "7"                                'Button
    Private Const CELL_HEADER As String = "8"                                'Cells that are alphanumeric and static
    Private Const CELL_HYPERLINK2 As String = "9"                            'Hyperlink that has a different display text than the text being placed into the control
    Private Const CELL_IMAGE As String = "B"                                 'Cell containing an image
    Private Const CELL_GRID_HEADER As String = "G"                           'Header at the top of the grid with a different background color than a column header.
    Private Const CELL_COLUMN_HEADER As String = "C"                         'Column Header (different functionality than grid and row headers)
    Private Const CELL_ROW_HEADER As String = "R"                            'Row Header

    ''' <summary>
    ''' Font codes for the font position of a Control5 or Control7 suffix, decoded by CellFontSet
    ''' and re-derived by CellFontGet relative to DefaultFont: normal, large (+2 points) and largest
    ''' (+4 points) in regular, bold or italic, plus small (-1 point) regular.
    ''' </summary>
    Private Const FONT_NORMAL As String = "0"
    Private Const FONT_BOLD As String = "1"
    Private Const FONT_ITALIC As String = "2"
    Private Const FONT_LARGE_NORMAL As String = "3"
    Private Const FONT_LARGE_BOLD As String = "4"
    Private Const FONT_LARGE_ITALIC As String = "5"
    Private Const FONT_LARGEST_NORMAL As String = "6"
    Private Const FONT_LARGEST_BOLD As String = "7"
    Private Const FONT_LARGEST_ITALIC As String = "8"
    Private Const FONT_SMALL_NORMAL As String = "9"

    ''' <summary>
    ''' Marks "no tracked highlight row or column"; because it is below 1, CellHighlighted ignores
    ''' it, so clearing the previous highlight the first time does nothing.
    ''' </summary>
    Private Const HIGHLIGHT_NONE As Integer = -1

    Private NormalBackcolorM As Color = SystemColors.Window

    Private Components As System.ComponentModel.IContainer
    Private VScrollbarWindowsProcIntegerM As Integer
    Private VScrollbarHandleIntegerM As Integer

    'Control Interface Properties

    Dim RequiredEnabledBooleanPM As Boolean = False
    ''' <summary>
    ''' Setting this flags every required data cell (rows and columns from 1) as format-changed so
    ''' GetCellText reapplies it, and then repaints; CellBackgroundColor shows RequiredBackcolor
    ''' only while this is True.
    ''' </summary>
    Public Overridable Property RequiredEnabled() As Boolean Implements iControlRequired.RequiredEnabled
        Get
            Return RequiredEnabledBooleanPM
        End Get
        Set(ByVal value As Boolean)
            Dim RowInteger As Integer
            Dim ColInteger As Integer

            RequiredEnabledBooleanPM = value
            For RowInteger = 1 To Rows
                For ColInteger = 1 To Cols
                    If CellRequired(RowInteger, ColInteger) Then
                        GridDataAPM(ColInteger, RowInteger).SetFormatChanged()
                    End If
                Next
            Next
            Refresh()
        End Set
    End Property

    Dim RequiredBackcolorPM As Color = Color.Aqua
    ''' <summary>
    ''' The colour behind required cells that are still empty; a change only repaints, because
    ''' CellBackgroundColor picks the colour at draw time.
    ''' </summary>
    Public Overridable Property RequiredBackcolor() As Color Implements iControlRequired.RequiredBackcolor
        Get
            Return RequiredBackcolorPM
        End Get
        Set(ByVal value As Color)
            RequiredBackcolorPM = value
            Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Taken from Name when the instance is constructed; a later change to Name does not change
    ''' this value.
    ''' </summary>
    Dim RequiredDisplaynameStringPM As String = Name
    Public Overridable Property RequiredDisplayName() As String Implements iControlRequired.RequiredDisplayName
        Get
            Return RequiredDisplaynameStringPM
        End Get
        Set(ByVal Value As String)
            RequiredDisplaynameStringPM = Value
        End Set
    End Property

    Public Enum MedicsDataTypeEnum
        UnknownType = 0
        SystemString = 1
        SystemDate = 2
        SystemInteger = 3
        SystemFloat = 4
        SystemDecimal = 5
        MedicsAccountNumber = 100
        MedicsPriority = 110
    End Enum 'DataType

    ''' <summary>
    ''' Cell kinds reported by each cell's CellType; GetCellText maps them to FlexCell control
    ''' types, and the owner-draw handler treats Checkbox differently from the others.
    ''' </summary>
    Public Enum MedicsCellTypeEnum
        Text = 0
        Dropdown = 1
        Checkbox = 2
        Button = 3
        Hotspot = 4
        Hyperlink = 5
        Image = 10
        ColumnHeader = 100
        RowHeader = 101
        GridHeader = 200
    End Enum

    'Grid Specific properties

    Private GridDataAPM As MedicsCellbaseclass(,)

    Dim RowsIntegerPM As Integer
    ''' <summary>
    ''' Shadows the base Rows and counts data rows only. Negative values become 0 and existing rows
    ''' are kept on resize. MaxDisplayRowIntegerM is lowered with it, so that rows which come back
    ''' into view after growing again are refreshed by MoreRowsCheck.
    ''' </summary>
    Public Overridable Shadows Property Rows() As Integer
        Get
            Return RowsIntegerPM
        End Get
        Set(ByVal value As Integer)
            If value < 0 Then
                RowsIntegerPM = 0
            Else
                RowsIntegerPM = value
            End If

            If RowsIntegerPM < MaxDisplayRowIntegerM Then
                MaxDisplayRowIntegerM = RowsIntegerPM
            End If

            GridDataResize()
        End Set
    End Property

    Dim ColsIntegerPM As Integer
    Public Overridable Shadows Property Cols() As Integer
        Get
            Return ColsIntegerPM
        End Get
        Set(ByVal value As Integer)
            If value < 0 Then
                ColsIntegerPM = 0
            Else
                ColsIntegerPM = value
            End If

            ' Changing the column count discards every cell, because ReDim Preserve can only
            ' change the last dimension of the array and here that is the row index; Cols must
            ' therefore be set before any data is loaded.
            GridDataResize(True)
        End Set
    End Property

    Public Enum MedicsColumnResizeModeEnum
        None = 0
        Fixed = 1
        Fill = 2
    End Enum
    Dim ColumnResizeModePM As MedicsColumnResizeModeEnum = MedicsColumnResizeModeEnum.None
    ''' <summary>
    ''' Only stored here; ColumnResize() passes it to the overload that does the actual resizing.
    ''' </summary>
    Public Overridable Overloads Property ColumnResizeMode() As MedicsColumnResizeModeEnum
        Get
            Return ColumnResizeModePM
        End Get
        Set(ByVal value As MedicsColumnResizeModeEnum)
            ColumnResizeModePM = value
        End Set
    End Property

    Public Enum MedicsHeaderFormatEnum
        None = 0
        Header5 = 1
        'In the future add additional header field types there
    End Enum
    Dim HeaderFormatPM As MedicsHeaderFormatEnum = MedicsHeaderFormatEnum.None
    ''' <summary>
    ''' The setter caches the suffix length so that HeaderCellParse can read it directly: Header5
    ''' gives 5, None gives 0.
    ''' </summary>
    Public Overridable Overloads Property HeaderFormat() As MedicsHeaderFormatEnum
        Get
            Return HeaderFormatPM
        End Get
        Set(ByVal value As MedicsHeaderFormatEnum)
            HeaderFormatPM = value
            HeaderFormatLengthIntegerM = HeaderFormatLength(HeaderFormatPM)
        End Set
    End Property
    Dim HeaderFormatLengthIntegerM As Integer = HeaderFormatLength(HeaderFormatPM)
    Dim HeaderRowCountIntegerPM As Integer = 0
    Public ReadOnly Property HeaderRowCount() As Integer
        Get
            Return HeaderRowCountIntegerPM
        End Get
    End Property

    Dim HeaderFormTitleStringPM As String = ""
    Public ReadOnly Property HeaderFormTitle() As String
        Get
            Return HeaderFormTitleStringPM
        End Get
    End Property

    ''' <summary>
    ''' Each value is the length of the code suffix at the end of a data cell string. Control3 holds
    ''' back colour, fore colour and alignment; Control5 puts font and cell type in front of those;
    ''' Control7 puts row span and column span in front again.
    ''' </summary>
    Public Enum MedicsCellFormatEnum
        None = 0
        Control3 = 1            'Length 3
        Control5 = 2            'Length 5
        Control7 = 3            'Length 7
    End Enum
    Dim CellFormatUsePM As MedicsCellFormatEnum = MedicsCellFormatEnum.None
    ''' <summary>
    ''' The setter limits the requested format to no larger than CellFormat. With CellFormat
    ''' Control5, asking for Control7 gives Control5, and asking for Control3 while CellFormat is
    ''' None gives None; None is always accepted.
    ''' </summary>
    Public Property CellFormatUse() As MedicsCellFormatEnum
        Get
            Return CellFormatUsePM
        End Get
        Set(ByVal value As MedicsCellFormatEnum)
            'Verify that the use format is lower or equal to the create format
            Select Case value
                Case MedicsCellFormatEnum.None
                    CellFormatUsePM = value

                Case MedicsCellFormatEnum.Control3
                    If CellFormat = MedicsCellFormatEnum.None Then
                        CellFormatUsePM = CellFormat
                    Else
                        CellFormatUsePM = value
                    End If

                Case MedicsCellFormatEnum.Control5
                    Select Case CellFormat
                        Case MedicsCellFormatEnum.None, MedicsCellFormatEnum.Control3
                            CellFormatUsePM = CellFormat
                        Case Else
                            CellFormatUsePM = value
                    End Select

                Case MedicsCellFormatEnum.Control7
                    Select Case CellFormat
                        Case MedicsCellFormatEnum.None, MedicsCellFormatEnum.Control3, MedicsCellFormatEnum.Control5
                            CellFormatUsePM = CellFormat
                        Case Else
                            CellFormatUsePM = value
                    End Select
            End Select

            ' Works out how many leading suffix characters the chosen use format does not read,
            ' which is CellFormat length minus use length. CellFormat Control7 with use Control3
            ' leaves 7 - 3 = 4, and with use None the whole suffix counts as unused.
            Select Case CellFormatUsePM
                Case MedicsCellFormatEnum.None
                    Select Case CellFormat
                        Case MedicsCellFormatEnum.None
                            CellUnusedFormattingLengthIntegerM = 0
                        Case MedicsCellFormatEnum.Control3
                            CellUnusedFormattingLengthIntegerM = 3
                        Case MedicsCellFormatEnum.Control5
                            CellUnusedFormattingLengthIntegerM = 5
                        Case MedicsCellFormatEnum.Control7
                            CellUnusedFormattingLengthIntegerM = 7
                    End Select

                Case MedicsCellFormatEnum.Control3
                    Select Case CellFormat
                        Case MedicsCellFormatEnum.None, MedicsCellFormatEnum.Control3
                            CellUnusedFormattingLengthIntegerM = 0
                        Case MedicsCellFormatEnum.Control5
                            CellUnusedFormattingLengthIntegerM = 2
                        Case MedicsCellFormatEnum.Control7
                            CellUnusedFormattingLengthIntegerM = 4
                    End Select

                Case MedicsCellFormatEnum.Control5
                    Select Case CellFormat
                        Case MedicsCellFormatEnum.None, MedicsCellFormatEnum.Control3, MedicsCellFormatEnum.Control5
                            CellUnusedFormattingLengthIntegerM = 0
                        Case MedicsCellFormatEnum.Control7
                            CellUnusedFormattingLengthIntegerM = 2
                    End Select

                Case MedicsCellFormatEnum.Control7
                    Select Case CellFormat
                        Case MedicsCellFormatEnum.None, MedicsCellFormatEnum.Control3, MedicsCellFormatEnum.Control5, MedicsCellFormatEnum.Control7
                            CellUnusedFormattingLengthIntegerM = 0
                    End Select
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Field initialisers run in declaration order, and CellFormatPM still holds None (0) at this
    ''' point, so this starts at 0.
    ''' </summary>
    Dim CellFormatLengthIntegerM As Integer = CellFormatLength(CellFormatPM)
    ''' <summary>
    ''' Count of leading suffix characters that DataCellParse keeps as UnusedFormatting and
    ''' CellDataString writes back unchanged; only the CellFormatUse setter recomputes it.
    ''' </summary>
    Dim CellUnusedFormattingLengthIntegerM As Integer
    Dim CellFormatPM As MedicsCellFormatEnum = MedicsCellFormatEnum.None
    Public Overridable Overloads Property CellFormat() As MedicsCellFormatEnum
        Get
            Return CellFormatPM
        End Get
        Set(ByVal value As MedicsCellFormatEnum)
            ' CellFormatPM must be stored before CellFormatUse is assigned, because that setter
            ' limits against CellFormat and measures from it. Assigning CellFormat also resets
            ' CellFormatUse to the same value, so a smaller use format has to be set afterwards.
            CellFormatPM = value
            CellFormatUse = value

            CellFormatLengthIntegerM = CellFormatLength(CellFormatPM)
        End Set
    End Property

    ''' <summary>
    ''' Supplies the colour-code conversions used both when parsing cell strings and when building
    ''' them.
    ''' </summary>
    Dim ColorSettingPM As New ColorSettingClass
    Public Overridable Property ColorSetting() As ColorSettingClass
        Get
            Return ColorSettingPM
        End Get
        Set(ByVal Value As ColorSettingClass)
            ColorSettingPM = Value
        End Set
    End Property

    Public Overridable ReadOnly Property RowFirstSelectedIndex() As Integer
        Get
            Return Selection.FirstRow
        End Get
    End Property

    ''' <summary>
    ''' Row 0 and column 0 are accepted, so header text can be read and written. Out-of-range
    ''' indexes return an empty string on get and are ignored on set.
    ''' </summary>
    Public Overridable Property CellText(ByVal RowIndexInteger_IN As Integer, ByVal ColIndexInteger_IN As Integer) As String
        Get
            If RowIndexInteger_IN >= 0 AndAlso RowIndexInteger_IN <= Rows AndAlso _
               ColIndexInteger_IN >= 0 AndAlso ColIndexInteger_IN <= Cols Then
                CreateColRowCell(GridDataAPM, ColIndexInteger_IN, RowIndexInteger_IN)
                Return GridDataAPM(ColIndexInteger_IN, RowIndexInteger_IN).Text
            End If
            Return ""
        End Get
        Set(ByVal value As String)
            If RowIndexInteger_IN >= 0 AndAlso RowIndexInteger_IN <= Rows AndAlso _
               ColIndexInteger_IN >= 0 AndAlso ColIndexInteger_IN <= Cols Then
                CreateColRowCell(GridDataAPM, ColIndexInteger_IN, RowIndexInteger_IN)
                GridDataAPM(ColIndexInteger_IN, RowIndexInteger_IN).Text = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only data cells (row and column 1 or more) can be required; header positions read as False
    ''' and writes to them are dropped.
    ''' </summary>
    Public Overridable Property CellRequired(ByVal RowIndexInteger_IN As Integer, ByVal ColIndexInteger_IN As Integer) As Boolean
        Get
            If RowIndexInteger_IN >= 1 AndAlso RowIndexInteger_IN <= Rows AndAlso _
               ColIndexInteger_IN >= 1 AndAlso ColIndexInteger_IN <= Cols Then
                CreateColRowCell(GridDataAPM, ColIndexInteger_IN, RowIndexInteger_IN)
                Return GridDataAPM(ColIndexInteger_IN, RowIndexInteger_IN).Required
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            If RowIndexInteger_IN >= 1 AndAlso RowIndexInteger_IN <= Rows AndAlso _
               ColIndexInteger_IN >= 1 AndAlso ColIndexInteger_IN <= Cols Then
                CreateColRowCell(GridDataAPM, ColIndexInteger_IN, RowIndexInteger_IN)
                GridDataAPM(ColIndexInteger_IN, RowIndexInteger_IN).Required = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Uses the same 1-based bounds as CellRequired, so HighlightShow can pass HIGHLIGHT_NONE (-1)
    ''' as the old position with no effect.
    ''' </summary>
    Public Overridable Property CellHighlighted(ByVal RowIndexInteger_IN As Integer, ByVal ColIndexInteger_IN As Integer) As Boolean
        Get
            If RowIndexInteger_IN >= 1 AndAlso RowIndexInteger_IN <= Rows AndAlso _
               ColIndexInteger_IN >= 1 AndAlso ColIndexInteger_IN <= Cols Then
                CreateColRowCell(GridDataAPM, ColIndexInteger_IN, RowIndexInteger_IN)
                Return GridDataAPM(ColIndexInteger_IN, RowIndexInteger_IN).Highlighted
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            If RowIndexInteger_IN >= 1 AndAlso RowIndexInteger_IN <= Rows AndAlso _
               ColIndexInteger_IN >= 1 AndAlso ColIndexInteger_IN <= Cols Then
                CreateColRowCell(GridDataAPM, ColIndexInteger_IN, RowIndexInteger_IN)
                GridDataAPM(ColIndexInteger_IN, RowIndexInteger_IN).Highlighted = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns the live cell object, so changes made to it affect the grid. For out-of-range
    ''' indexes it returns a new text cell that is not attached to the grid, and any change made to
    ''' that cell is lost.
    ''' </summary>
    Public Overridable ReadOnly Property CellData(ByVal RowIndexInteger_IN As Integer, ByVal ColIndexInteger_IN As Integer) As MedicsCellbaseclass
        Get
            If RowIndexInteger_IN >= 0 AndAlso RowIndexInteger_IN <= Rows AndAlso _
               ColIndexInteger_IN >= 0 AndAlso ColIndexInteger_IN <= Cols Then
                CreateColRowCell(GridDataAPM, ColIndexInteger_IN, RowIndexInteger_IN)
                Return GridDataAPM(ColIndexInteger_IN, RowIndexInteger_IN)
            End If
            Return New MedicsCellTextClass()
        End Get
    End Property

    Dim HiddenLoadBooleanPM As Boolean = False
    ''' <summary>
    ''' While True, GridDataResize skips GridResize, so the base grid is not resized each time a row
    ''' is added. Switching from True to False applies the deferred size once and then runs
    ''' MoreRowsCheck.
    ''' </summary>
    Public Overridable Property HiddenLoad() As Boolean
        Get
            Return HiddenLoadBooleanPM
        End Get
        Set(ByVal Value As Boolean)
            If Value = False AndAlso HiddenLoadBooleanPM = True Then
                GridResize()

                MoreRowsCheck()
            End If
            HiddenLoadBooleanPM = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike CellData, this reads and writes the array slot directly without CreateColRowCell. The
    ''' getter can therefore return Nothing for a slot never filled, and the setter can put any cell
    ''' subclass, or Nothing, into a slot.
    ''' </summary>
    Public Overridable Property MedicsCell(ByVal RowIndexInteger_IN As Integer, ByVal ColIndexInteger_IN As Integer) As MedicsCellbaseclass
        Get
            If RowIndexInteger_IN >= 0 AndAlso RowIndexInteger_IN <= Rows AndAlso _
               ColIndexInteger_IN >= 0 AndAlso ColIndexInteger_IN <= Cols Then
                Return GridDataAPM(ColIndexInteger_IN, RowIndexInteger_IN)
            End If
            Return New MedicsCellTextClass()
        End Get
        Set(ByVal value As MedicsCellbaseclass)
            If RowIndexInteger_IN >= 0 AndAlso RowIndexInteger_IN <= Rows AndAlso _
               ColIndexInteger_IN >= 0 AndAlso ColIndexInteger_IN <= Cols Then
                GridDataAPM(ColIndexInteger_IN, RowIndexInteger_IN) = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Updated by the MouseDown and RowColChange handlers. HighlightShow, the row-move methods and
    ''' the button hit test all use these two values rather than asking the base grid for its
    ''' position.
    ''' </summary>
    Dim CurrentRowIntegerPM As Integer = 0
    Public Overridable ReadOnly Property CurrentRow() As Integer
        Get
            Return CurrentRowIntegerPM
        End Get
    End Property

    Dim CurrentColIntegerPM As Integer = 0
    Public Overridable ReadOnly Property CurrentCol() As Integer
        Get
            Return CurrentColIntegerPM
        End Get
    End Property

    'Overloaded Grid Properties
    Dim DefaultCellBorderLinePM As LineStyleEnum = LineStyleEnum.Single
    ''' <summary>
    ''' Applied to all four edges of a cell each time GetCellText reapplies its format.
    ''' </summary>
    Public Overridable Property DefaultCellBorderLine() As LineStyleEnum
        Get
            Return DefaultCellBorderLinePM
        End Get
        Set(ByVal Value As LineStyleEnum)
            DefaultCellBorderLinePM = Value
        End Set
    End Property

    Public Enum HighlightTypeEnum
        None = 0
        Cell = 1
        Row = 2
        Column = 3
    End Enum
    Dim HighlightTypePM As HighlightTypeEnum = HighlightTypeEnum.None
    ''' <summary>
    ''' Changing the type, or the colour below, runs HighlightShow straight away.
    ''' </summary>
    Public Overridable Property HighlightType() As HighlightTypeEnum
        Get
            Return HighlightTypePM
        End Get
        Set(ByVal value As HighlightTypeEnum)
            HighlightTypePM = value
            HighlightShow()
        End Set
    End Property

    Dim HighlightColorPM As Color = Color.LawnGreen
    Public Overridable Property HighlightColor() As Color
        Get
            Return HighlightColorPM
        End Get
        Set(ByVal value As Color)
            HighlightColorPM = value
            HighlightShow()
        End Set
    End Property

    'Overloaded Grid Private members
    Dim HighlightRowIntegerM As Integer = HIGHLIGHT_NONE
    ''' <summary>
    ''' Together with HighlightRowIntegerM, this holds the position HighlightShow last marked, so
    ''' that it can unmark it later; Row mode keeps the column at HIGHLIGHT_NONE, and Column mode
    ''' keeps the row there.
    ''' </summary>
    Dim HighlightColIntegerM As Integer = HIGHLIGHT_NONE
    ''' <summary>
    ''' Highest row already flagged for redraw by MoreRowsCheck; rows up to it are not flagged again
    ''' when they scroll back into view.
    ''' </summary>
    Dim MaxDisplayRowIntegerM As Integer = 0
    ''' <summary>
    ''' Set True only while GetCellText extends the base rows and merges a span range.
    ''' </summary>
    Dim GettingTextBooleanM As Boolean = False

    Public Delegate Sub LoadMoreRowsHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub CellDisplayedHandler(ByVal sender As Object, ByVal e As MedicsRequiredCellEventArgs)
    Public Delegate Sub ButtonPreEditClickHandler(ByVal sender As Object, ByVal e As FlexCell.Grid.ButtonClickEventArgs)

    ''' <summary>
    ''' MoreRowsCheck raises LoadMoreRows, the owner-draw handler raises CellDisplayed after each
    ''' cell it paints, and the mouse-click hit test raises ButtonPreEditClick.
    ''' </summary>
    Public Event LoadMoreRows As LoadMoreRowsHandler
    Public Event CellDisplayed As CellDisplayedHandler
    Public Event ButtonPreEditClick As ButtonPreEditClickHandler

    Dim SelectionIgnoreColumnIntegerPM As Integer = 0
    ''' <summary>
    ''' Cells in this column keep their own back colour whatever their highlight or required state
    ''' is; 0 turns this off.
    ''' </summary>
    Public Property SelectionIgnoreColumn() As Integer
        Get
            Return SelectionIgnoreColumnIntegerPM
        End Get
        Set(ByVal value As Integer)
            SelectionIgnoreColumnIntegerPM = CommonCodeClass.IntegerPositive(value)
        End Set
    End Property

    ''' <summary>
    ''' Setting Rows and Cols to 0 goes through the shadowed setters, which leaves a 1 by 1 cell
    ''' array and a 1 by 1 base grid for the header corner.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Rows = 0
        Cols = 0
        DefaultRowHeight = 14
        CellBorderColor = Color.LightGray

        ' Make it always draw using OwnerDraw Event
        Me.DrawMode = DrawModeEnum.OwnerDraw

        ' Every font code is relative to DefaultFont, so changing it later changes both the fonts
        ' CellFontSet builds and the codes CellFontGet assigns.
        Me.DefaultFont = Control.DefaultFont

        ' Routes the base grid's SetCellText event to this class's SetCellText method.
        AddHandler MyBase.SetCellText, AddressOf SetCellText
    End Sub

    ''' <summary>
    ''' Scans data cells row by row and returns False at the first cell whose RequiredNeeded reports
    ''' True. If RequiredEnabled is off or the control is disabled, it returns True without
    ''' checking.
    ''' </summary>
    Public Overridable Function RequiredEntered() As Boolean Implements iControlRequired.RequiredEntered
        Dim RowInteger As Integer
        Dim ColInteger As Integer

        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        If RequiredEnabled AndAlso Enabled Then
            For RowInteger = 1 To Me.Rows
                For ColInteger = 1 To Me.Cols
                    CreateColRowCell(GridDataAPM, ColInteger, RowInteger)
                    If GridDataAPM(ColInteger, RowInteger).RequiredNeeded() Then
                        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - False")
                        Return False
                    End If
                Next ColInteger
            Next RowInteger
        End If

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - True")
        Return True
    End Function


    ''' <summary>
    ''' The array is indexed (column, row) with one extra slot in each direction for headers, so 3
    ''' rows and 2 columns give ReDim (2, 3), i.e. 3 by 4 slots. The negative clamps repeat the
    ''' guard in the property setters.
    ''' </summary>
    Private Sub GridDataResize(Optional ByVal EraseDataBoolean_IN As Boolean = False)

        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        If RowsIntegerPM < 0 Then
            RowsIntegerPM = 0
        End If

        If ColsIntegerPM < 0 Then
            ColsIntegerPM = 0
        End If

        ' Only Cols passes True: ReDim Preserve may change only the last dimension, so a column
        ' change rebuilds the array empty, while a row change keeps the existing rows and drops
        ' any beyond the new count.
        If EraseDataBoolean_IN Then
            'data is being erased so create an empty array
            ReDim GridDataAPM(ColsIntegerPM, RowsIntegerPM)
        Else
            'resize the array keeping the existing rows
            ReDim Preserve GridDataAPM(ColsIntegerPM, RowsIntegerPM)
        End If

        If HiddenLoadBooleanPM = False Then
            GridResize()
        End If

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub

    ''' <summary>
    ''' The base grid gets one more row and column than the data counts, so that its row 0 and
    ''' column 0 line up with the header slots of the array.
    ''' </summary>
    Private Sub GridResize()
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        MyBase.Cols = ColsIntegerPM + 1
        MyBase.Rows = RowsIntegerPM + 1

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub


    ''' <summary>
    ''' Returns the length cached by the CellFormat setter, so no lookup is needed for each cell.
    ''' </summary>
    Public Overridable Function CellFormatLength() As Integer
        Return CellFormatLengthIntegerM
    End Function


    ''' <summary>
    ''' Maps a format to its suffix length of 0, 3, 5 or 7; any value outside the enum gives 0.
    ''' </summary>
    Public Shared Function CellFormatLength(ByVal CellFormat_IN As MedicsCellFormatEnum) As Integer
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        If [Enum].IsDefined(GetType(MedicsCellFormatEnum), CellFormat_IN) Then
            Select Case CellFormat_IN
                Case MedicsCellFormatEnum.None
                    TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - 0")
                    Return 0
                Case MedicsCellFormatEnum.Control3
                    TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - 3")
                    Return 3
                Case MedicsCellFormatEnum.Control5
                    TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - 5")
                    Return 5
                Case MedicsCellFormatEnum.Control7
                    TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - 7")
                    Return 7
            End Select
        End If

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - Default 0")
        Return 0

    End Function


    ''' <summary>
    ''' Returns the length cached by the HeaderFormat setter.
    ''' </summary>
    Public Overridable Function HeaderFormatLength() As Integer
        Return HeaderFormatLengthIntegerM
    End Function


    ''' <summary>
    ''' Maps a header format to its suffix length, 5 for Header5; None and values outside the enum
    ''' give 0.
    ''' </summary>
    Public Shared Function HeaderFormatLength(ByVal HeaderFormat_IN As MedicsHeaderFormatEnum) As Integer
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        If [Enum].IsDefined(GetType(MedicsHeaderFormatEnum), HeaderFormat_IN) Then
            Select Case HeaderFormat_IN
                Case MedicsHeaderFormatEnum.None
                    TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - 0")
                    Return 0
                Case MedicsHeaderFormatEnum.Header5
                    TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - 5")
                    Return 5
            End Select
        End If

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - Default 0")
        Return 0

    End Function


    ''' <summary>
    ''' Fills a column header cell from one header string, creating a column-header cell if the
    ''' reference is Nothing. With Header5 the last five characters are back colour code, fore
    ''' colour code, alignment digit and a two-digit fill weight. A string ending in two colour
    ''' codes then '1' and '07' gives CenterCenter alignment and FillWeight 7, and the text before
    ''' the suffix becomes the caption.
    ''' </summary>
    Public Overridable Sub HeaderCellParse(ByRef MedicsCell_INOUT As MedicsCellbaseclass, ByVal HeaderDataString_IN As String)

        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        CreateNeededCell(MedicsCell_INOUT, CELL_COLUMN_HEADER)

        With MedicsCell_INOUT
            ' With format None, or a string shorter than the suffix, the whole string becomes the
            ' caption and no styling is applied.
            If HeaderFormatPM <> MedicsHeaderFormatEnum.None AndAlso HeaderDataString_IN.Length >= HeaderFormatLengthIntegerM Then

                Dim StaticDataString As String
                Dim VariableDataString As String
                Dim FillWeight_string As String
                Dim ColHeaderCell As MedicsCellColumnHeaderClass

                StaticDataString = HeaderDataString_IN.Substring(HeaderDataString_IN.Length - HeaderFormatLengthIntegerM)
                VariableDataString = HeaderDataString_IN.Substring(0, HeaderDataString_IN.Length - HeaderFormatLengthIntegerM)

                'Parse the codes for static header columns.
                Select Case HeaderFormatPM
                    Case MedicsHeaderFormatEnum.Header5
                        .Text = VariableDataString
                        ' Bold is set whatever the codes say; HeaderCellString writes no font
                        ' code, so this style is not encoded.
                        .Font = New Font(.Font.Name, .Font.Size, FontStyle.Bold, .Font.Unit)
                        .BackColor = CellBackColorSet(StaticDataString.Substring(0, 1))
                        .ForeColor = CellForeColorSet(StaticDataString.Substring(1, 1))
                        .Alignment = CellAlignmentSet(StaticDataString.Substring(2, 1))
                        FillWeight_string = StaticDataString.Substring(3, 2)

                        'Check for header specifics
                        If IsNumeric(FillWeight_string) AndAlso TypeOf MedicsCell_INOUT Is MedicsCellColumnHeaderClass Then
                            ColHeaderCell = CType(MedicsCell_INOUT, MedicsCellColumnHeaderClass)
                            ColHeaderCell.FillWeight = Integer.Parse(FillWeight_string)
                        End If

                End Select
            Else
                MedicsCell_INOUT.Text = HeaderDataString_IN
            End If
        End With

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub


    ''' <summary>
    ''' Builds the reverse of HeaderCellParse: caption, back and fore colour codes, alignment digit,
    ''' then FillWeight padded to two digits (7 becomes '07'). Any cell that is not a column header
    ''' yields an empty string. A weight above 99 formats to three digits, making the suffix one
    ''' character longer than HeaderCellParse reads.
    ''' </summary>
    Public Overridable Function HeaderCellString(ByVal HeaderCell_IN As MedicsCellbaseclass) As String

        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        Dim CellDataString As String = ""

        'Do not modify the Data Cell object, only read from it.
        If TypeOf HeaderCell_IN Is MedicsCellColumnHeaderClass Then

            Dim ColHeaderCell As MedicsCellColumnHeaderClass = CType(HeaderCell_IN, MedicsCellColumnHeaderClass)

            With ColHeaderCell
                Select Case HeaderFormatPM
                    Case MedicsHeaderFormatEnum.None
                        CellDataString = .Text

                    Case MedicsHeaderFormatEnum.Header5
                        CellDataString = .Text
                        CellDataString &= ColorSetting.ColorToColorCode(.BackColor)
                        CellDataString &= ColorSetting.ColorToColorCode(.ForeColor)
                        CellDataString &= CellAlignmentGet(.Alignment)
                        CellDataString &= Format(.FillWeight, "00")
                End Select
            End With
        Else
            TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - Blank")
            CellDataString = ""
        End If

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
        Return CellDataString
    End Function


    ''' <summary>
    ''' Splits the header row on the column delimiter and passes the pieces to the array overload.
    ''' </summary>
    Public Overridable Sub HeaderRowParse(ByVal DelimitedString_IN As String, _
                                  ByVal DelimiterString_IN As String, _
                                  Optional ByVal Base1Boolean_IN As Boolean = False)

        Dim HeaderCellStringA() As String

        HeaderCellStringA = Split(DelimitedString_IN, DelimiterString_IN)
        HeaderRowParse(HeaderCellStringA, Base1Boolean_IN)
    End Sub


    ''' <summary>
    ''' Splits the row on the delimiter and passes it on; the row key is then taken from field
    ''' KeyColumnInteger_IN of that row.
    ''' </summary>
    Public Overridable Overloads Function DataRowAdd(ByVal DelimitedString_IN As String, _
                    ByVal DelimiterString_IN As String, _
                    ByVal KeyColumnInteger_IN As Integer, _
                    Optional ByVal Base1Boolean_IN As Boolean = False, _
                    Optional ByVal FormattedKeyBoolean_IN As Boolean = True) As Integer


        Dim StringArray() As String
        StringArray = Split(DelimitedString_IN, DelimiterString_IN)

        Return DataRowAdd(StringArray, KeyColumnInteger_IN, Base1Boolean_IN, FormattedKeyBoolean_IN)
    End Function


    ''' <summary>
    ''' Splits the row on the delimiter and passes it on with an explicit row key instead of a key
    ''' column.
    ''' </summary>
    Public Overridable Overloads Function DataRowAdd(ByVal DelimitedString_IN As String, _
                    ByVal DelimiterString_IN As String, _
                    ByVal RowKeyString_IN As String, _
                    Optional ByVal Base1Boolean_IN As Boolean = False) As Integer

        Dim StringArray() As String
        StringArray = Split(DelimitedString_IN, DelimiterString_IN)

        Return DataRowAdd(StringArray, RowKeyString_IN, Base1Boolean_IN)
    End Function


    ''' <summary>
    ''' Adds the cells through DataRowAddCells, then treats the current Rows as the index of the new
    ''' row. It stores a new row-header cell holding the key at column 0 of that row and returns
    ''' that index.
    ''' </summary>
    Public Overridable Overloads Function DataRowAdd(ByVal RowDataStringA_IN As String(), _
            ByVal KeyColumnInteger_IN As Integer, _
            Optional ByVal Base1Boolean_IN As Boolean = False, _
            Optional ByVal FormattedKeyBoolean_IN As Boolean = True) As Integer

        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        DataRowAddCells(RowDataStringA_IN, Base1Boolean_IN)

        Dim RowHeaderCell As MedicsCellRowHeaderClass = CType(CreateMedicsCell(CELL_ROW_HEADER), MedicsCellRowHeaderClass)

        ' The key index is checked against the string array, not against grid columns. With
        ' FormattedKeyBoolean_IN the key is the parsed cell text with the suffix codes removed;
        ' otherwise it is the raw field, codes included. A key index out of range gives an empty
        ' key.
        If KeyColumnInteger_IN >= 0 AndAlso KeyColumnInteger_IN <= UBound(RowDataStringA_IN) Then
            If FormattedKeyBoolean_IN Then
                ' For Base1 with key field 0, the code does not read the field back from the grid.
                ' It parses the field into a throwaway cell just to get its text without the
                ' suffix codes.
                If Base1Boolean_IN = False OrElse (Base1Boolean_IN = True AndAlso KeyColumnInteger_IN > 0) Then
                    'Base 0, or base 1 with a key column above zero.
                    'Use the formatted text of the key column in the grid
                    RowHeaderCell.RowKey = CellText(Rows, KeyColumnInteger_IN)
                Else
                    'Base 1 and the key column is zero so we need to format the text ourselves
                    Dim TempCell As MedicsCellbaseclass = Nothing
                    DataCellParse(TempCell, RowDataStringA_IN(KeyColumnInteger_IN))
                    RowHeaderCell.RowKey = TempCell.Text
                End If
            Else
                'Get formatted key from the string array
                RowHeaderCell.RowKey = RowDataStringA_IN(KeyColumnInteger_IN)
            End If
        Else
            RowHeaderCell.RowKey = ""
        End If

        'Insert the row header cell at the beginning of the created row
        GridDataAPM(0, Rows) = RowHeaderCell

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
        Return Rows
    End Function


    Public Overridable Overloads Function DataRowAdd(ByVal RowDataStringA_IN As String(), _
            ByVal RowKeyString_IN As String, _
            Optional ByVal Base1Boolean_IN As Boolean = False) As Integer


        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        DataRowAddCells(RowDataStringA_IN, Base1Boolean_IN)

        'Setup the row header
        Dim RowHeaderCell As MedicsCellRowHeaderClass = CType(CreateMedicsCell(CELL_ROW_HEADER), MedicsCellRowHeaderClass)
        RowHeaderCell.RowKey = RowKeyString_IN
        GridDataAPM(0, Rows) = RowHeaderCell

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
        Return Rows
    End Function


    ''' <summary>
    ''' Decodes one data cell string into a new cell assigned through the ByRef argument. The last
    ''' CellFormatLength characters are the code suffix, and the rest is the text. Example with
    ''' CellFormat Control7 and use Control5: 'Total' followed by '2B', '1', '0', two colour codes
    ''' and '2' gives text 'Total', UnusedFormatting '2B', a bold font, an editable text cell and
    ''' RightCenter alignment.
    ''' </summary>
    Public Overridable Sub DataCellParse(ByRef MedicsCell_INOUT As MedicsCellbaseclass, ByVal CellDataString_IN As String)

        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        ' With CellFormat None, or a string shorter than the suffix, the result is an editable
        ' text cell holding the whole string in the default font, black on white, aligned
        ' LeftCenter.
        If CellFormatPM <> MedicsCellFormatEnum.None AndAlso CellDataString_IN.Length >= CellFormatLengthIntegerM Then

            Dim CellTypeString As String
            Dim CellVariableString As String
            Dim CellUnusedFormattingString As String

            CellTypeString = CellDataString_IN.Substring(CellDataString_IN.Length - CellFormatLengthIntegerM)
            CellVariableString = CellDataString_IN.Substring(0, CellDataString_IN.Length - CellFormatLengthIntegerM)

            'Get the unused formatting data if present and maintain for possible future use
            CellUnusedFormattingString = ""
            ' The unused characters are cut from the front of the suffix because each larger
            ' format adds its extra codes in front: removing two from a Control7 suffix leaves the
            ' Control5 layout, and removing two from Control5 leaves Control3.
            If CellUnusedFormattingLengthIntegerM > 0 Then
                CellUnusedFormattingString = CellTypeString.Substring(0, CellUnusedFormattingLengthIntegerM)
                CellTypeString = CellTypeString.Substring(CellUnusedFormattingLengthIntegerM)
            End If

            'MP might include information in the format strings that would be lost by the older version processing if not stored somewhere else in this control.
            'Only data types larger or equal to the source data will be created by parsing other data lines.  This allows formatting to be dropped
            ' but not created if it didn't exist before.

            Select Case CellFormatUse
                ' Control3 has no type or font code, so every cell becomes an editable text cell
                ' in the default font.
                Case MedicsCellFormatEnum.Control3
                    'use a new cell most likely
                    MedicsCell_INOUT = CreateMedicsCell("")         'text

                    With MedicsCell_INOUT
                        .Text = CellVariableString
                        .UnusedFormatting = CellUnusedFormattingString
                        'MP3 items
                        .Font = CellFontSet("")
                        .BackColor = CellBackColorSet(CellTypeString.Substring(0, 1))
                        .ForeColor = CellForeColorSet(CellTypeString.Substring(1, 1))
                        .Alignment = CellAlignmentSet(CellTypeString.Substring(2, 1))
                    End With

                Case MedicsCellFormatEnum.Control5
                    ' Position 1 holds the type code, so a '4' there builds a checkbox cell.
                    MedicsCell_INOUT = CreateMedicsCell(CellTypeString.Substring(1, 1))       'Create a cell the same system cell type as when it was created.

                    With MedicsCell_INOUT
                        .Text = CellVariableString
                        .UnusedFormatting = CellUnusedFormattingString
                        'MP3 items
                        .Font = CellFontSet(CellTypeString.Substring(0, 1))
                        .BackColor = CellBackColorSet(CellTypeString.Substring(2, 1))
                        .ForeColor = CellForeColorSet(CellTypeString.Substring(3, 1))
                        .Alignment = CellAlignmentSet(CellTypeString.Substring(4, 1))
                    End With

                Case MedicsCellFormatEnum.Control7
                    ' Control7 puts the spans first, so '2' and 'C' give SpanRows 2 and
                    ' SpanColumns 12, and the type code moves to position 3.
                    MedicsCell_INOUT = CreateMedicsCell(CellTypeString.Substring(3, 1))       'Create a cell the same system cell type as when it was created.

                    With MedicsCell_INOUT
                        .Text = CellVariableString
                        .UnusedFormatting = CellUnusedFormattingString
                        'MP4 items
                        .SpanRows = CellSpanSet(CellTypeString.Substring(0, 1))
                        .SpanColumns = CellSpanSet(CellTypeString.Substring(1, 1))
                        'MP3 items
                        .Font = CellFontSet(CellTypeString.Substring(2, 1))
                        .BackColor = CellBackColorSet(CellTypeString.Substring(4, 1))
                        .ForeColor = CellForeColorSet(CellTypeString.Substring(5, 1))
                        .Alignment = CellAlignmentSet(CellTypeString.Substring(6, 1))
                    End With
            End Select
        Else
            'set just the value and assume default cell type of text.
            MedicsCell_INOUT = CreateMedicsCell("")
            With MedicsCell_INOUT
                .Text = CellDataString_IN
                .Font = CellFontSet("")
                .BackColor = CellBackColorSet("")
                .ForeColor = CellForeColorSet("")
                .Alignment = CellAlignmentSet("")
            End With
        End If

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub


    ''' <summary>
    ''' The bounds include the header row and column; out-of-range indexes give an empty string.
    ''' </summary>
    Public Overridable Function CellDataString(ByVal RowIndexInteger_IN As Integer, ByVal ColIndexInteger_IN As Integer) As String

        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        If RowIndexInteger_IN >= 0 AndAlso RowIndexInteger_IN <= Rows AndAlso _
           ColIndexInteger_IN >= 0 AndAlso ColIndexInteger_IN <= Cols Then

            CreateColRowCell(GridDataAPM, ColIndexInteger_IN, RowIndexInteger_IN)
            TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
            Return CellDataString(GridDataAPM(ColIndexInteger_IN, RowIndexInteger_IN))
        End If

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - Blank")
        Return ""
    End Function


    ''' <summary>
    ''' Encodes a cell in the layout DataCellParse reads: text, then the stored UnusedFormatting,
    ''' then the codes for CellFormatUse in parse order. Column headers use the header layout. Row
    ''' headers write nothing, so their key is not included. Grid headers write only their text.
    ''' </summary>
    Public Overridable Function CellDataString(ByVal MedicsCell_IN As MedicsCellbaseclass) As String

        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        Dim CellDataString_string As String = ""

        'Do not modify the Data Cell object, only read from it.
        With MedicsCell_IN
            If TypeOf MedicsCell_IN Is MedicsCellColumnHeaderClass Then
                'Parse the column header
                CellDataString_string = HeaderCellString(MedicsCell_IN)

            ElseIf TypeOf MedicsCell_IN Is MedicsCellRowHeaderClass Then
                'row headers don't need anything other then their row key passed to them so in reality they are the same as an empty text cell
                CellDataString_string = ""

            ElseIf TypeOf MedicsCell_IN Is MedicsCellGridHeaderClass Then
                CellDataString_string = MedicsCell_IN.Text

            Else
                'Regular cells (careful)
                Select Case CellFormatUse
                    ' When the use format is None but CellFormat is not, the whole suffix was kept
                    ' as UnusedFormatting, so the string comes back exactly as it was read.
                    Case MedicsCellFormatEnum.None
                        CellDataString_string = .Text & .UnusedFormatting

                    Case MedicsCellFormatEnum.Control3
                        CellDataString_string = .Text & .UnusedFormatting
                        'MP3 items
                        CellDataString_string &= ColorSetting.ColorToColorCode(.BackColor)
                        CellDataString_string &= ColorSetting.ColorToColorCode(.ForeColor)
                        CellDataString_string &= CellAlignmentGet(.Alignment)

                    Case MedicsCellFormatEnum.Control5
                        CellDataString_string = .Text & .UnusedFormatting
                        'MP3 items
                        CellDataString_string &= CellFontGet(.Font)
                        ' The type code is derived from the object's class and Locked flag through
                        ' CellTypeGet rather than stored, so a code with no branch there, such as
                        ' 8 or 9, is written back as a different code.
                        CellDataString_string &= CellTypeGet(MedicsCell_IN)
                        CellDataString_string &= ColorSetting.ColorToColorCode(.BackColor)
                        CellDataString_string &= ColorSetting.ColorToColorCode(.ForeColor)
                        CellDataString_string &= CellAlignmentGet(.Alignment)

                    Case MedicsCellFormatEnum.Control7
                        CellDataString_string = .Text & .UnusedFormatting
                        'MP4 items
                        CellDataString_string &= CellSpanGet(.SpanRows)
                        CellDataString_string &= CellSpanGet(.SpanColumns)
                        'MP3 items
                        CellDataString_string &= CellFontGet(.Font)
                        CellDataString_string &= CellTypeGet(MedicsCell_IN)
                        CellDataString_string &= ColorSetting.ColorToColorCode(.BackColor)
                        CellDataString_string &= ColorSetting.ColorToColorCode(.ForeColor)
                        CellDataString_string &= CellAlignmentGet(.Alignment)
                End Select
            End If
        End With

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
        Return CellDataString_string
    End Function


    ''' <summary>
    ''' Copies into a new array one row shorter. Rows before the index stay where they are, and
    ''' every later row, including its row-header column, moves up by one. With Rows 5, deleting row
    ''' 2 copies rows 0-1, then rows 3-5 into 2-4. Row 0 and out-of-range indexes return False.
    ''' </summary>
    Public Overridable Function DataRowDelete(ByVal RowIndexInteger_IN As Integer) As Boolean

        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        If RowIndexInteger_IN >= 1 AndAlso RowIndexInteger_IN <= Rows Then
            Dim RowInteger As Integer
            Dim NewRows As Integer
            Dim ColInt As Integer
            Dim NewGridData(,) As MedicsCellbaseclass


            Try
                'Build the new grid data without the deleted row
                NewRows = Rows - 1
                ReDim NewGridData(Cols, NewRows)

                For RowInteger = 0 To RowIndexInteger_IN - 1
                    For ColInt = 0 To Cols
                        NewGridData(ColInt, RowInteger) = GridDataAPM(ColInt, RowInteger)
                    Next
                Next

                For RowInteger = RowIndexInteger_IN To Rows - 1
                    For ColInt = 0 To Cols
                        NewGridData(ColInt, RowInteger) = GridDataAPM(ColInt, RowInteger + 1)
                    Next
                Next

                ' Rows is decremented only after the new array is in place, so the setter's ReDim
                ' Preserve finds an array already at the new size and resizes the base grid to
                ' match.
                GridDataAPM = NewGridData
                Rows = Rows - 1
            Catch ex As Exception
                ' An exception while copying returns False and leaves both GridDataAPM and Rows
                ' unchanged.
                Return False
            End Try

            TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - True")
            Return True
        End If

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - False")
        Return False
    End Function


    ''' <summary>
    ''' Maps a one-character type code to a new cell. Static text, read-only checkbox, header and
    ''' image cells, and all three header kinds, are returned with Locked set. Empty and unknown
    ''' codes give an editable text cell.
    ''' </summary>
    Public Shared Function CreateMedicsCell(ByVal ControlCodeString_IN As String) As MedicsCellbaseclass

        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        Dim MedicsCell As MedicsCellbaseclass

        Select Case ControlCodeString_IN
            Case "", CELL_EDIT_TEXT
                MedicsCell = New MedicsCellTextClass()

            Case CELL_STATIC_TEXT
                MedicsCell = New MedicsCellTextClass()
                MedicsCell.Locked = True

            Case CELL_HYPERLINK, CELL_HYPERLINK2
                MedicsCell = New MedicsCellHyperlinkClass()

            Case CELL_DROPDOWN
                MedicsCell = New MedicsCellDropdownClass()

            Case CELL_CHECKBOX
                MedicsCell = New MedicsCellCheckboxClass()

            Case CELL_HOTSPOT
                MedicsCell = New MedicsCellHotspotClass()

            Case CELL_CHECKBOX_READONLY
                MedicsCell = New MedicsCellCheckboxClass()
                MedicsCell.Locked = True

            Case CELL_BUTTON
                MedicsCell = New MedicsCellButtonClass()

            Case CELL_HEADER
                MedicsCell = New MedicsCellTextClass()
                MedicsCell.Locked = True

            Case CELL_IMAGE
                MedicsCell = New MedicsCellImageClass()
                MedicsCell.Locked = True

            Case CELL_COLUMN_HEADER
                MedicsCell = New MedicsCellColumnHeaderClass()
                MedicsCell.Locked = True

            Case CELL_ROW_HEADER
                MedicsCell = New MedicsCellRowHeaderClass()
                MedicsCell.Locked = True

            Case CELL_GRID_HEADER
                MedicsCell = New MedicsCellGridHeaderClass()
                MedicsCell.Locked = True

            Case Else
                MedicsCell = New MedicsCellTextClass()
        End Select

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
        Return MedicsCell
    End Function


    'System type for a Medics cell
    Private Function CellTypeGet(ByVal MedicsCell_IN As MedicsCellbaseclass) As String
        ' Reverse of CreateMedicsCell, chosen by class and Locked flag. A locked text cell gives 1
        ' and an unlocked one 0; a locked checkbox gives 6 and an unlocked one 4. Any other class
        ' falls back to 0. The text-class test comes first, so it decides for any object of that
        ' class.
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        If TypeOf MedicsCell_IN Is MedicsCellTextClass Then
            If MedicsCell_IN.Locked Then
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - 1")
                Return CELL_STATIC_TEXT
            Else
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - 0")
                Return CELL_EDIT_TEXT
            End If

        ElseIf TypeOf MedicsCell_IN Is MedicsCellHyperlinkClass Then
            TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - 2")
            Return CELL_HYPERLINK

        ElseIf TypeOf MedicsCell_IN Is MedicsCellHotspotClass Then
            TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - 5")
            Return CELL_HOTSPOT

        ElseIf TypeOf MedicsCell_IN Is MedicsCellDropdownClass Then
            TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - 3")
            Return CELL_DROPDOWN

        ElseIf TypeOf MedicsCell_IN Is MedicsCellCheckboxClass Then
            If MedicsCell_IN.Locked Then
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - 6")
                Return CELL_CHECKBOX_READONLY
            Else
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - 4")
                Return CELL_CHECKBOX
            End If

        ElseIf TypeOf MedicsCell_IN Is MedicsCellButtonClass Then
            TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - 7")
            Return CELL_BUTTON

        ElseIf TypeOf MedicsCell_IN Is MedicsCellImageClass Then
            TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - B")
            Return CELL_IMAGE

        ElseIf TypeOf MedicsCell_IN Is MedicsCellColumnHeaderClass Then
            TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - C")
            Return CELL_COLUMN_HEADER

        ElseIf TypeOf MedicsCell_IN Is MedicsCellRowHeaderClass Then
            TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - R")
            Return CELL_ROW_HEADER

        ElseIf TypeOf MedicsCell_IN Is MedicsCellGridHeaderClass Then
            TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - G")
            Return CELL_GRID_HEADER

        Else
            TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - Default 0")
            Return CELL_EDIT_TEXT
        End If
    End Function


    ''' <summary>
    ''' Alignment digits 0-2 are left, centre and right on the centre line, 3-5 the same along the
    ''' top, and 6-8 along the bottom; anything else, including an empty code, gives LeftCenter.
    ''' </summary>
    Private Function CellAlignmentSet(ByVal AlignmentCodeString_IN As String) As AlignmentEnum
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        Select Case AlignmentCodeString_IN
            Case "0"
                Return AlignmentEnum.LeftCenter
            Case "1"
                Return AlignmentEnum.CenterCenter
            Case "2"
                Return AlignmentEnum.RightCenter
            Case "3"
                Return AlignmentEnum.LeftTop
            Case "4"
                Return AlignmentEnum.CenterTop
            Case "5"
                Return AlignmentEnum.RightTop
            Case "6"
                Return AlignmentEnum.LeftBottom
            Case "7"
                Return AlignmentEnum.CenterBottom
            Case "8"
                Return AlignmentEnum.RightBottom
            Case Else
                Return AlignmentEnum.LeftCenter
        End Select
    End Function


    ''' <summary>
    ''' Reverse of CellAlignmentSet. The General alignments have no digit and are written as 0, so
    ''' they read back as LeftCenter.
    ''' </summary>
    Private Function CellAlignmentGet(ByVal CellAlignment_IN As AlignmentEnum) As String
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        Select Case CellAlignment_IN
            Case AlignmentEnum.LeftCenter
                Return "0"
            Case AlignmentEnum.CenterCenter
                Return "1"
            Case AlignmentEnum.RightCenter
                Return "2"
            Case AlignmentEnum.LeftTop
                Return "3"
            Case AlignmentEnum.CenterTop
                Return "4"
            Case AlignmentEnum.RightTop
                Return "5"
            Case AlignmentEnum.LeftBottom
                Return "6"
            Case AlignmentEnum.CenterBottom
                Return "7"
            Case AlignmentEnum.RightBottom
                Return "8"
            Case Else
                Return "0"
        End Select
    End Function


    ''' <summary>
    ''' Builds a font from a code relative to DefaultFont. With an 8.25-point default, code 4 gives
    ''' a 10.25-point bold font and code 9 a 7.25-point regular one. The sized codes copy only the
    ''' default font's name and size, not its other settings.
    ''' </summary>
    Private Function CellFontSet(ByVal FontCodeString_IN As String) As Font
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        Select Case FontCodeString_IN
            Case FONT_NORMAL
                Return MyBase.DefaultFont
            Case FONT_BOLD
                Return New Font(MyBase.DefaultFont, FontStyle.Bold)
            Case FONT_ITALIC
                Return New Font(MyBase.DefaultFont, FontStyle.Italic)

            Case FONT_LARGE_NORMAL
                Return New Font(MyBase.DefaultFont.Name, MyBase.DefaultFont.Size + 2, FontStyle.Regular)
            Case FONT_LARGE_BOLD
                Return New Font(MyBase.DefaultFont.Name, MyBase.DefaultFont.Size + 2, FontStyle.Bold)
            Case FONT_LARGE_ITALIC
                Return New Font(MyBase.DefaultFont.Name, MyBase.DefaultFont.Size + 2, FontStyle.Italic)

            Case FONT_LARGEST_NORMAL
                Return New Font(MyBase.DefaultFont.Name, MyBase.DefaultFont.Size + 4, FontStyle.Regular)
            Case FONT_LARGEST_BOLD
                Return New Font(MyBase.DefaultFont.Name, MyBase.DefaultFont.Size + 4, FontStyle.Bold)
            Case FONT_LARGEST_ITALIC
                Return New Font(MyBase.DefaultFont.Name, MyBase.DefaultFont.Size + 4, FontStyle.Italic)

            Case FONT_SMALL_NORMAL
                Return New Font(MyBase.DefaultFont.Name, MyBase.DefaultFont.Size - 1, FontStyle.Regular)
            Case Else
                'Default
                Return MyBase.DefaultFont
        End Select
    End Function


    ''' <summary>
    ''' Matches a font back to a code by exact name, size (+0, +2, +4 or -1 points) and style. Bold
    ''' is tested with the Bold flag, so a bold italic font at the default size encodes as 1. Any
    ''' font that does not match, such as another family or a small bold font, encodes as 0.
    ''' </summary>
    Private Function CellFontGet(ByVal Font_IN As Font) As String
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        'Test Font name and size are the same as default
        Dim SameNameBoolean As Boolean = (Font_IN.Name = MyBase.DefaultFont.Name)
        Dim DefaultSizeBoolean As Boolean = (Font_IN.Size = MyBase.DefaultFont.Size)
        Dim LargeSizeBoolean As Boolean = (Font_IN.Size = MyBase.DefaultFont.Size + 2)
        Dim LargestSizeBoolean As Boolean = (Font_IN.Size = MyBase.DefaultFont.Size + 4)
        Dim SmallSizeBoolean As Boolean = (Font_IN.Size = MyBase.DefaultFont.Size - 1)

        If SameNameBoolean Then
            If DefaultSizeBoolean AndAlso Font_IN.Style = FontStyle.Regular Then
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - 0")
                Return FONT_NORMAL
            End If
        End If

        If SameNameBoolean Then
            If DefaultSizeBoolean AndAlso Font_IN.Bold Then
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - 1")
                Return FONT_BOLD
            End If
        End If

        If SameNameBoolean Then
            If DefaultSizeBoolean AndAlso Font_IN.Italic Then
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - 2")
                Return FONT_ITALIC
            End If
        End If

        If SameNameBoolean Then
            If LargeSizeBoolean AndAlso Font_IN.Style = FontStyle.Regular Then
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - 3")
                Return FONT_LARGE_NORMAL
            End If
        End If

        If SameNameBoolean Then
            If LargeSizeBoolean AndAlso Font_IN.Bold Then
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - 4")
                Return FONT_LARGE_BOLD
            End If
        End If

        If SameNameBoolean Then
            If LargeSizeBoolean AndAlso Font_IN.Italic Then
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - 5")
                Return FONT_LARGE_ITALIC
            End If
        End If

        If SameNameBoolean Then
            If LargestSizeBoolean AndAlso Font_IN.Style = FontStyle.Regular Then
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - 6")
                Return FONT_LARGEST_NORMAL
            End If
        End If

        If SameNameBoolean Then
            If LargestSizeBoolean AndAlso Font_IN.Bold Then
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - 7")
                Return FONT_LARGEST_BOLD
            End If
        End If

        If SameNameBoolean Then
            If LargestSizeBoolean AndAlso Font_IN.Italic Then
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - 8")
                Return FONT_LARGEST_ITALIC
            End If
        End If

        If SameNameBoolean Then
            If SmallSizeBoolean AndAlso Font_IN.Style = FontStyle.Regular Then
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - 9")
                Return FONT_SMALL_NORMAL
            End If
        End If

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - Default 0")
        Return FONT_NORMAL
    End Function


    ''' <summary>
    ''' Decodes one span character: '1'-'9' as digits, 'A'-'Z' as 10-35 and 'a'-'z' as 36-61, so 'c'
    ''' gives 99 - 97 + 36 = 38. Anything else, including '0' or an empty code, is a span of 1.
    ''' </summary>
    Private Function CellSpanSet(ByVal SpanCodeString_IN As String) As Integer
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        Select Case SpanCodeString_IN
            Case "1" To "9"
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - " & SpanCodeString_IN)
                Return Integer.Parse(SpanCodeString_IN)

            Case "A" To "Z"
                Dim SpanInteger As Integer = Asc(SpanCodeString_IN) - SPAN_ASCII_1 + SPAN_EXTENSION_1
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - " & SpanInteger.ToString)
                Return SpanInteger

            Case "a" To "z"
                Dim SpanInteger As Integer = Asc(SpanCodeString_IN) - SPAN_ASCII_2 + SPAN_EXTENSION_2
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - " & SpanInteger.ToString)
                Return SpanInteger

            Case Else
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - Default 1")
                Return 1
        End Select
    End Function


    ''' <summary>
    ''' Reverse of CellSpanSet: 12 gives Chr(12 - 10 + 65) = 'C'. Values below 1 or above 61 are
    ''' written as '1', so such spans read back as 1.
    ''' </summary>
    Private Function CellSpanGet(ByVal SpanInteger_IN As Integer) As String
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        Dim SpanString As String
        Select Case SpanInteger_IN
            Case 1 To 9
                SpanString = SpanInteger_IN.ToString()
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - " & SpanString)
                Return SpanInteger_IN.ToString

            Case SPAN_EXTENSION_1 To 25 + SPAN_EXTENSION_1
                SpanString = Chr((SpanInteger_IN - SPAN_EXTENSION_1) + SPAN_ASCII_1)
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - " & SpanString)
                Return SpanString

            Case SPAN_EXTENSION_2 To 25 + SPAN_EXTENSION_2
                SpanString = Chr(SpanInteger_IN - SPAN_EXTENSION_2 + SPAN_ASCII_2)
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - " & SpanString)
                Return SpanString

            Case Else
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - Default 1")
                Return "1"
        End Select
    End Function


    ''' <summary>
    ''' An empty code means black; any other code goes through ColorSetting, with the base
    ''' DefaultForeColor passed as the second argument.
    ''' </summary>
    Private Function CellForeColorSet(ByVal ColorCode_IN As String) As Color
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        If ColorCode_IN = "" Then
            TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - Default black")
            Return Color.Black
        End If

        Dim ColorAsColor As Color = ColorSetting.ColorCodeToColor(ColorCode_IN, MyBase.DefaultForeColor)
        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - " & ColorAsColor.ToString)
        Return ColorAsColor
    End Function


    ''' <summary>
    ''' An empty code means white; any other code goes through ColorSetting, with the base
    ''' DefaultBackColor passed as the second argument.
    ''' </summary>
    Private Function CellBackColorSet(ByVal ColorCode_IN As String) As Color
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        If ColorCode_IN = "" Then
            TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - Default white")
            Return Color.White
        End If

        Dim ColorAsColor As Color = ColorSetting.ColorCodeToColor(ColorCode_IN, MyBase.DefaultBackColor)
        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - " & ColorAsColor.ToString)
        Return ColorAsColor
    End Function

    ''' <summary>
    ''' Sets the changing base cell's back colour to the one CellBackgroundColor picks, so highlight
    ''' and required colours stay in line with the cell state.
    ''' </summary>
    Private Sub RequiredGridControl_CellChanging(ByVal Sender As Object, ByVal e As FlexCell.Grid.CellChangingEventArgs) Handles MyBase.CellChanging
        Cell(e.Row, e.Col).BackColor = CellBackgroundColor(e.Row, e.Col)
    End Sub


    ''' <summary>
    ''' Gives the base grid each cell's text from the array. When a cell is flagged format-changed,
    ''' it also merges the cell's span range, resets the four borders, and copies the control type
    ''' and lock from the Medics cell; otherwise it passes only the text. AutoRedraw is off while
    ''' the base cell is being set up.
    ''' </summary>
    Overridable Sub GetCellText(ByVal Sender As Object, ByVal e As FlexCell.Grid.GetCellTextEventArgs) Handles MyBase.GetCellText

        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        If e.Row >= 0 AndAlso e.Row <= Rows AndAlso _
          e.Col >= 0 AndAlso e.Col <= Cols Then

            CreateColRowCell(GridDataAPM, e.Col, e.Row)
            Dim MedicsCell As MedicsCellbaseclass = GridDataAPM(e.Col, e.Row)

            'move the value into the grid if necessary
            If MedicsCell.IsFormatChanged() Then
                Dim GridCell As FlexCell.Cell = Cell(e.Row, e.Col)

                Dim ToRowInteger As Integer
                Dim ToColInteger As Integer

                Dim SpanOverlapBoolean As Boolean
                Dim SpanMergeBoolean As Boolean
                Dim RowInteger As Integer
                Dim ColInteger As Integer

                AutoRedraw = False

                ' The span end is clamped to the grid. A cell at row 3, column 2 with SpanColumns
                ' 3 in a 3-column grid ends at column 3, so the range (3,2)-(3,3) is merged.
                If MedicsCell.SpanColumns > 1 OrElse MedicsCell.SpanRows > 1 Then
                    ToColInteger = e.Col + MedicsCell.SpanColumns - 1
                    ToRowInteger = e.Row + MedicsCell.SpanRows - 1

                    If ToColInteger > Cols Then ToColInteger = Cols
                    If ToRowInteger > Rows Then ToRowInteger = Rows

                    'Verify that we can span this without breaking something else.
                    SpanOverlapBoolean = False
                    SpanMergeBoolean = False
                    ' Each base cell in the range is unlocked while being checked. If any of them
                    ' already belongs to a merged range, the merge is skipped, so overlapping
                    ' spans are not merged.
                    For RowInteger = e.Row To ToRowInteger
                        For ColInteger = e.Col To ToColInteger
                            If Not Cell(RowInteger, ColInteger) Is Nothing Then
                                If Cell(RowInteger, ColInteger).Locked Then
                                    Cell(RowInteger, ColInteger).Locked = False
                                End If

                                If Cell(RowInteger, ColInteger).MergeCell Then
                                    SpanOverlapBoolean = True
                                    Exit For
                                End If
                            End If
                        Next ColInteger
                        If SpanOverlapBoolean Then Exit For
                    Next RowInteger

                    If SpanOverlapBoolean = False Then
                        ' The base grid can have fewer rows than the span end only when HiddenLoad
                        ' has deferred GridResize; that is when the extra base rows get added
                        ' here.
                        GettingTextBooleanM = True

                        'Generate new rows
                        If ToRowInteger >= MyBase.Rows Then MyBase.Rows = ToRowInteger + 1

                        'Physcially span the cells
                        Me.Range(e.Row, e.Col, ToRowInteger, ToColInteger).MergeCells = True

                        GettingTextBooleanM = False
                    End If
                End If

                ' Borders are reset on every format pass, so a border set directly on the base
                ' cell is replaced by DefaultCellBorderLine.
                GridCell.Border(EdgeEnum.Left) = DefaultCellBorderLinePM
                GridCell.Border(EdgeEnum.Top) = DefaultCellBorderLinePM
                GridCell.Border(EdgeEnum.Right) = DefaultCellBorderLinePM
                GridCell.Border(EdgeEnum.Bottom) = DefaultCellBorderLinePM

                ' Header and text kinds become plain text boxes, and buttons and hotspots become
                ' buttons. Checkbox text is reduced to 1 or 0 with StringToBoolean before the base
                ' grid gets it.
                Select Case MedicsCell.CellType
                    'Text Box Controls
                    Case MedicsCellTypeEnum.Text, _
                         MedicsCellTypeEnum.RowHeader, _
                         MedicsCellTypeEnum.ColumnHeader, _
                         MedicsCellTypeEnum.GridHeader

                        GridCell.CellType = CellTypeEnum.TextBox
                        GridCell.Locked = MedicsCell.Locked
                        e.Text = MedicsCell.Text

                    'Button controls
                    Case MedicsCellTypeEnum.Button, _
                         MedicsCellTypeEnum.Hotspot
                        GridCell.CellType = CellTypeEnum.Button
                        GridCell.Locked = MedicsCell.Locked
                        e.Text = MedicsCell.Text

                    Case MedicsCellTypeEnum.Checkbox
                        'Checkbox controls
                        GridCell.CellType = CellTypeEnum.CheckBox
                        GridCell.Locked = MedicsCell.Locked
                        If CommonCodeClass.StringToBoolean(MedicsCell.Text) Then
                            e.Text = "1"
                        Else
                            e.Text = "0"
                        End If

                    Case MedicsCellTypeEnum.Dropdown
                        'Not sure how to handle the combo box should also check for a CheckList as a third drop down type.not yet supported
                        GridCell.CellType = CellTypeEnum.ComboBox
                        GridCell.Locked = MedicsCell.Locked
                        e.Text = MedicsCell.Text

                    ' Image cells get a text-box type, and this branch assigns them no text.
                    Case MedicsCellTypeEnum.Image
                        GridCell.CellType = CellTypeEnum.TextBox
                End Select

                GridCell = Nothing
                e.Changed = True
                AutoRedraw = True

            Else
                ' no changes, just assign the text
                e.Text = MedicsCell.Text
                e.Changed = True
            End If
        End If

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub

    ''' <summary>
    ''' Order of priority: the SelectionIgnoreColumn keeps its own colour; then a highlighted cell
    ''' shows HighlightColor; then, with RequiredEnabled, a required cell with empty text shows
    ''' RequiredBackcolor; otherwise the cell's own BackColor is used. The owner-draw handler and
    ''' CellChanging both call this, so they agree.
    ''' </summary>
    Private Function CellBackgroundColor(ByVal RowIndexInteger_IN As Integer, ByVal ColIndexInteger_IN As Integer) As Color
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        If SelectionIgnoreColumn <> 0 AndAlso ColIndexInteger_IN = SelectionIgnoreColumn Then
            'Leave defined color in this cell otherwise a current active color change would look odd.
            Dim BackColor As Color = CellData(RowIndexInteger_IN, ColIndexInteger_IN).BackColor
            TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - " & BackColor.ToString)
            Return BackColor

        ElseIf CellHighlighted(RowIndexInteger_IN, ColIndexInteger_IN) Then
            TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - Highlight " & HighlightColor.ToString)
            Return HighlightColor

        ElseIf RequiredEnabled AndAlso CellRequired(RowIndexInteger_IN, ColIndexInteger_IN) AndAlso CellText(RowIndexInteger_IN, ColIndexInteger_IN) = "" Then
            TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - Required " & RequiredBackcolor.ToString)
            Return RequiredBackcolor

        Else
            Dim BackColor As Color = CellData(RowIndexInteger_IN, ColIndexInteger_IN).BackColor
            TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished - Cell background " & BackColor.ToString)
            Return BackColor
        End If
    End Function

    ''' <summary>
    ''' Clamping to 0 also means a click outside the data leaves row or column 0, which
    ''' HighlightShow and the row-move methods treat as no position.
    ''' </summary>
    Private Sub RequiredGridControl_MouseDown(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        'I've noticed that sometimes the MouseCol and Row of the grid returns an invalid value
        ' of min integer.  I don't know if it is a bug in the OCX or some other event messes
        ' up the value.  Wrapping the MaximumValue verifies that this site doesn't crash and
        ' substitutes a valid value.
        CurrentRowIntegerPM = CommonCodeClass.MaximumValue(New Integer() {MouseRow, 0})
        CurrentColIntegerPM = CommonCodeClass.MaximumValue(New Integer() {MouseCol, 0})

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub


    ''' <summary>
    ''' Selects columns 1 to Cols of the row, leaving out the row-header column; unlike SelectRow,
    ''' it does not check the row index.
    ''' </summary>
    Public Overridable Sub RowSelect(ByVal RowIndexInteger_IN As Integer)
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        If Cols >= 1 Then
            Range(RowIndexInteger_IN, 1, RowIndexInteger_IN, Cols).SelectCells()
        End If

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub


    ''' <summary>
    ''' A RowKeyIndex result below 1 counts as not found: nothing is selected, and that value is
    ''' returned unchanged.
    ''' </summary>
    Public Overridable Function RowKeyIndexSelect(ByVal RowKeyString_IN As String) As Integer
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        Dim RowIndexInteger As Integer = RowKeyIndex(RowKeyString_IN)
        If RowIndexInteger >= 1 Then
            RowSelect(RowIndexInteger)
        End If

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
        Return RowIndexInteger
    End Function


    ''' <summary>
    ''' A RowKeyIndex result below 1 counts as not found and is returned without moving the focus;
    ''' otherwise HighlightSet focuses that row.
    ''' </summary>
    Public Overridable Function RowKeyIndexHighlight(ByVal RowKeyString_IN As String) As Integer
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        Dim RowIndexInteger As Integer = RowKeyIndex(RowKeyString_IN)
        If RowIndexInteger >= 1 Then
            HighlightSet(RowIndexInteger)
        End If

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
        Return RowIndexInteger
    End Function


    ''' <summary>
    ''' Resizes using the mode stored in ColumnResizeMode.
    ''' </summary>
    Public Overridable Overloads Sub ColumnResize()
        ColumnResize(ColumnResizeModePM)
    End Sub

    ''' <summary>
    ''' Creates a cell from the code only when the reference is Nothing, so an existing cell keeps
    ''' its class and contents. A Nothing code leaves the reference Nothing and only logs a warning.
    ''' </summary>
    Private Sub CreateNeededCell(ByRef MedicsCell_IN As MedicsCellbaseclass, _
                             ByVal ControlCodeString_IN As String)
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        If MedicsCell_IN Is Nothing Then
            TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Creating cell")
            If Not ControlCodeString_IN Is Nothing Then
                MedicsCell_IN = CreateMedicsCell(ControlCodeString_IN)
            Else
                TraceSourceG.TraceEvent(TraceEventType.Warning, 0, "Missing control code value")
            End If
        End If

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub


    ''' <summary>
    ''' Scrolling and resizing both change which rows are visible, so each runs MoreRowsCheck again.
    ''' </summary>
    Public Overridable Sub GridScroll(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MyBase.Scroll
        MoreRowsCheck()
    End Sub


    Public Overridable Sub GridSizeChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        MoreRowsCheck()
    End Sub

    ''' <summary>
    ''' Rows newly scrolled past the highest row seen so far are flagged and repainted. LoadMoreRows
    ''' is then raised when fewer than two pages of loaded rows remain below the view. TopRow 11 and
    ''' BottomRow 30 give a 20-row page; with Rows 60, 30 + 40 = 70 is more than 60, so the event is
    ''' raised. It is raised again on each scroll or resize while this still holds.
    ''' </summary>
    Private Sub MoreRowsCheck()
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        If MyBase.BottomRow > MaxDisplayRowIntegerM Then
            DisplayRefresh(MaxDisplayRowIntegerM, MyBase.BottomRow)
            MaxDisplayRowIntegerM = MyBase.BottomRow
        End If

        'Add rows when the second page of rows are all that are hidden between the top and bottom row.
        Dim PageInteger As Integer = MyBase.BottomRow - MyBase.TopRow + 1

        If MyBase.BottomRow + PageInteger * 2 > Rows Then
            RaiseEvent LoadMoreRows(Me, New System.EventArgs)
        End If

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub


    ''' <summary>
    ''' Flags data columns 1 to Cols of each row in the inclusive range so that the next GetCellText
    ''' reapplies their format, then repaints. Column 0 is not flagged. MoreRowsCheck passes the
    ''' previous maximum as the start, so that row is flagged a second time.
    ''' </summary>
    Public Overridable Sub DisplayRefresh(ByVal StartingRowInteger_IN As Integer, ByVal EndingRowInteger_IN As Integer)
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        'Set the format change flag on all modified cells and refresh the display before adding the new cells
        Me.SuspendLayout()

        For RowInteger_code As Integer = StartingRowInteger_IN To EndingRowInteger_IN
            For ColInteger_code As Integer = 1 To Cols
                CreateColRowCell(GridDataAPM, ColInteger_code, RowInteger_code)
                GridDataAPM(ColInteger_code, RowInteger_code).SetFormatChanged()
            Next
        Next

        Me.ResumeLayout()

        Me.Refresh()

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub


    ''' <summary>
    ''' Records the new base-grid position first, because HighlightShow reads CurrentRowIntegerPM
    ''' and CurrentColIntegerPM.
    ''' </summary>
    Public Overridable Sub GridRowColChange(ByVal Sender As Object, ByVal e As FlexCell.Grid.RowColChangeEventArgs) Handles MyBase.RowColChange
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        CurrentRowIntegerPM = e.Row
        CurrentColIntegerPM = e.Col

        HighlightShow()

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub


    ''' <summary>
    ''' True once the first row of the selection is something other than header row 0.
    ''' </summary>
    Public Overridable Function IsSelected() As Boolean
        Return (MyBase.Selection.FirstRow <> 0)
    End Function


    ''' <summary>
    ''' Works only in Row highlight mode. Swaps the whole current row, including its column-0 row
    ''' header and key, with the row below by way of a temporary column array, repaints, and calls
    ''' HighlightSet on the new position. The last row cannot move down.
    ''' </summary>
    Public Overridable Sub HighlightMoveDown()          'Row
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        If HighlightType = HighlightTypeEnum.Row Then
            'Swap highlighted row with the one below it.
            If CurrentRow >= 1 AndAlso CurrentRow < Rows Then

                Dim Row As Integer = CurrentRow
                Dim Col As Integer = CurrentCol
                Dim ToRow As Integer = CurrentRow + 1

                'Swap rows
                Dim SwapArray(Cols) As MedicsCellbaseclass
                Dim Col_int As Integer

                For Col_int = 0 To Cols
                    SwapArray(Col_int) = GridDataAPM(Col_int, ToRow)
                Next Col_int

                For Col_int = 0 To Cols
                    GridDataAPM(Col_int, ToRow) = GridDataAPM(Col_int, Row)
                Next Col_int

                For Col_int = 0 To Cols
                    GridDataAPM(Col_int, Row) = SwapArray(Col_int)
                Next Col_int

                Refresh()

                HighlightSet(ToRow, Col)
            End If
        End If

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub


    ''' <summary>
    ''' Mirror of HighlightMoveDown for the row above; row 1 cannot move up because row 0 is the
    ''' header row.
    ''' </summary>
    Public Overridable Sub HighlightMoveUp()            'Row
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        If HighlightType = HighlightTypeEnum.Row Then
            'Swap highlighted row with the one above it.
            If CurrentRow >= 2 AndAlso CurrentRow <= Rows Then

                Dim Row As Integer = CurrentRow
                Dim Col As Integer = CurrentCol
                Dim ToRow As Integer = CurrentRow - 1

                'Swap rows
                Dim SwapArray(Cols) As MedicsCellbaseclass
                Dim Col_int As Integer

                For Col_int = 0 To Cols
                    SwapArray(Col_int) = GridDataAPM(Col_int, ToRow)
                Next Col_int

                For Col_int = 0 To Cols
                    GridDataAPM(Col_int, ToRow) = GridDataAPM(Col_int, Row)
                Next Col_int

                For Col_int = 0 To Cols
                    GridDataAPM(Col_int, Row) = SwapArray(Col_int)
                Next Col_int

                Refresh()

                HighlightSet(ToRow, Col)
            End If
        End If

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub


    ''' <summary>
    ''' Bounds-checked form of RowSelect: out-of-range rows, including header row 0, select nothing.
    ''' </summary>
    Public Overridable Sub SelectRow(ByVal RowIndexInteger_IN As Integer)
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        If RowIndexInteger_IN >= 1 AndAlso RowIndexInteger_IN <= Rows Then
            Range(RowIndexInteger_IN, 1, RowIndexInteger_IN, Cols).SelectCells()
        End If

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub


    Public Overridable Sub GridPrint()
    End Sub


    ''' <summary>
    ''' Collects each data row, row-header column included, into a SortedList keyed by the text of
    ''' the chosen column, then writes the rows back in key order. SortedList uses the default
    ''' string comparer and rejects duplicate keys, so two rows with the same text throw
    ''' ArgumentException on Add before any row has been rewritten.
    ''' </summary>
    Public Overridable Sub Sort(ByVal ColIndexInteger_IN As Integer, _
                                Optional ByVal AscendingBoolean_IN As Boolean = True)
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        Dim SortList As New SortedList(Of String, MedicsCellbaseclass())
        Dim DataRow() As MedicsCellbaseclass

        'Add to SortedList
        For RowInteger As Integer = 1 To Rows
            ' A new array is needed for each row because the list stores the array reference;
            ' reusing one array would leave every entry pointing at the last row's cells.
            ReDim DataRow(Cols)
            For ColInteger As Integer = 0 To Cols
                CreateColRowCell(GridDataAPM, ColInteger, RowInteger)
                DataRow(ColInteger) = GridDataAPM(ColInteger, RowInteger)
            Next ColInteger

            ' The key is the raw Text of the sort column, so numbers sort as strings: '10' comes
            ' before '9'.
            SortList.Add(GridDataAPM(ColIndexInteger_IN, RowInteger).Text, DataRow)
        Next RowInteger

        'Rewrite grid memory from the sorted list
        If AscendingBoolean_IN Then
            For RowInteger As Integer = 1 To SortList.Count
                DataRow = SortList.Values(RowInteger - 1)
                For ColInteger As Integer = 0 To Me.Cols
                    GridDataAPM(ColInteger, RowInteger) = DataRow(ColInteger)
                Next ColInteger
            Next RowInteger

        Else
            For RowInteger As Integer = 1 To SortList.Count
                ' Descending reads the values from the end: with 4 rows, row 1 gets Values(3) and
                ' row 4 gets Values(0).
                DataRow = SortList.Values(SortList.Count - RowInteger)
                For ColInteger As Integer = 0 To Me.Cols
                    GridDataAPM(ColInteger, RowInteger) = DataRow(ColInteger)
                Next ColInteger
            Next RowInteger
        End If
        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub


    'Overloaded Functions (Calls)

    Public Overridable ReadOnly Property IsHighlighted() As Boolean
        Get
            ' True whenever a highlight type is set and the current row is a data row; it does not
            ' check the cells' highlight flags.
            If HighlightType = HighlightTypeEnum.None OrElse CurrentRow < 1 Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property


    ''' <summary>
    ''' Moves focus to the row's cell in the leftmost visible column (LeftCol); row 0 is accepted.
    ''' </summary>
    Public Overridable Overloads Sub HighlightSet(ByVal RowIndexInteger_IN As Integer)
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        If RowIndexInteger_IN >= 0 AndAlso RowIndexInteger_IN <= Rows Then
            'Move the focus to the first visible cell of the row
            If Cell(RowIndexInteger_IN, LeftCol) IsNot Nothing Then
                Cell(RowIndexInteger_IN, LeftCol).SetFocus()
            End If
        End If

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub


    ''' <summary>
    ''' Moves focus to the header corner; HighlightShow never marks row 0.
    ''' </summary>
    Public Overridable Sub HighlightClear()
        Cell(0, 0).SetFocus()
    End Sub


    ''' <summary>
    ''' Runs only outside design mode, when a data cell is current and its position differs from the
    ''' one last marked. It clears the old marks, sets the new ones in the array and updates the
    ''' tracked position before repainting. In Row mode the tracked column is HIGHLIGHT_NONE, so the
    ''' position check always passes and the row is marked again even if it has not changed.
    ''' </summary>
    Public Overridable Sub HighlightShow()
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        If Not Me.DesignMode AndAlso _
           CurrentRowIntegerPM >= 1 AndAlso CurrentRowIntegerPM <= Rows AndAlso _
           CurrentColIntegerPM >= 1 AndAlso CurrentColIntegerPM <= Cols AndAlso _
           (CurrentRowIntegerPM <> HighlightRowIntegerM OrElse _
            CurrentColIntegerPM <> HighlightColIntegerM) Then

            Dim RowInteger As Integer
            Dim ColInteger As Integer

            Select Case HighlightType
                Case HighlightTypeEnum.None
                    HighlightRowIntegerM = HIGHLIGHT_NONE
                    HighlightColIntegerM = HIGHLIGHT_NONE

                Case HighlightTypeEnum.Cell
                    ' On first use the old position is HIGHLIGHT_NONE, which CellHighlighted
                    ' ignores.
                    CellHighlighted(HighlightRowIntegerM, HighlightColIntegerM) = False
                    CellHighlighted(CurrentRow, CurrentCol) = True
                    HighlightRowIntegerM = CurrentRow
                    HighlightColIntegerM = CurrentCol
                    Refresh()

                Case HighlightTypeEnum.Row
                    ' Walks every data column, clearing the previously tracked row and marking the
                    ' current one; in Column mode below, the same is done down every data row.
                    For ColInteger = 1 To Cols
                        CellHighlighted(HighlightRowIntegerM, ColInteger) = False
                        CellHighlighted(CurrentRow, ColInteger) = True
                    Next ColInteger
                    HighlightRowIntegerM = CurrentRow
                    HighlightColIntegerM = HIGHLIGHT_NONE
                    Refresh()

                Case HighlightTypeEnum.Column
                    For RowInteger = 1 To Rows
                        CellHighlighted(RowInteger, HighlightColIntegerM) = False
                        CellHighlighted(RowInteger, CurrentCol) = True
                    Next RowInteger
                    HighlightRowIntegerM = HIGHLIGHT_NONE
                    HighlightColIntegerM = CurrentCol
                    Refresh()
            End Select
        End If

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub

    '#### Overridable Methods Above


    'Parse Grid Methods and Cell information
    Public Sub GridDataParse(ByVal GridDataString_IN As String, _
                             ByVal RowDelimiterString_IN As String, _
                             ByVal ColDelimiterString_IN As String, _
                             Optional ByVal Base1Boolean_IN As Boolean = False)

        ' Rebuilds the grid from one string. The first piece of the row split is the header row,
        ' and every later piece is added as a data row with an empty row key. Resetting Cols to 0
        ' discards all cells first, so an empty input leaves an empty grid.
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        'reparse the data into the grid
        Rows = 0
        Cols = 0
        If GridDataString_IN <> "" Then
            Dim GridDataStringArray_string() As String
            Dim RowInteger As Integer

            HiddenLoad = False

            ' With '|' as column delimiter, 'A|B' followed by the row delimiter and 'x|y' splits
            ' into a header piece 'A|B' and one data piece 'x|y', and each piece is split on '|'
            ' by the method it is passed to.
            GridDataStringArray_string = Split(GridDataString_IN, RowDelimiterString_IN)
            HeaderRowParse(GridDataStringArray_string(0), ColDelimiterString_IN, Base1Boolean_IN)
            For RowInteger = 1 To UBound(GridDataStringArray_string)
                DataRowAdd(GridDataStringArray_string(RowInteger), ColDelimiterString_IN, "", Base1Boolean_IN)
            Next RowInteger

            HiddenLoad = False
            ' Columns are resized only after all rows are present, and the grid is then repainted.
            Me.ColumnResize()

            Refresh()
        End If

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub

    Public Function GridDataString(ByVal RowDelimiterString_IN As String, _
                          ByVal ColDelimiterString_IN As String) As String

        ' Reverse of GridDataParse: every slot from row 0 and column 0 is encoded with
        ' CellDataString, and the slots are joined by columns and then by rows. A row-header cell
        ' encodes as empty, so a data row whose column 0 holds one begins with the column
        ' delimiter, and its key is not written.
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        Dim GridDataString_string As String = ""
        Dim RowInteger As Integer
        Dim RowDataStringArray_string() As String
        Dim RowDataString_string() As String
        Dim ColInteger As Integer
        ReDim RowDataStringArray_string(Me.Rows)
        ReDim RowDataString_string(Me.Cols)

        For RowInteger = 0 To Rows
            For ColInteger = 0 To Cols
                RowDataString_string(ColInteger) = CellDataString(RowInteger, ColInteger)
            Next ColInteger
            RowDataStringArray_string(RowInteger) = Join(RowDataString_string, ColDelimiterString_IN)
            ' Every slot is overwritten on the next pass, so no values carry over from one row
            ' into the next.
            RowDataString_string.Initialize()
        Next RowInteger
        GridDataString_string = Join(RowDataStringArray_string, RowDelimiterString_IN)

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
        Return GridDataString_string
    End Function

    ''' <summary>
    ''' Paints every in-range cell: the background from CellBackgroundColor, then either a drawn
    ''' checkbox or the text in the cell's own font, colour and alignment. It marks the event
    ''' handled so that the base grid does not draw over it, and raises CellDisplayed after each
    ''' such cell.
    ''' </summary>
    Private Sub RequiredGridControl_OwnerDrawCell(ByVal Sender As Object, ByVal e As FlexCell.Grid.OwnerDrawCellEventArgs) Handles MyBase.OwnerDrawCell
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        If e.Row >= 0 AndAlso e.Row <= Rows AndAlso _
           e.Col >= 0 AndAlso e.Col <= Cols Then

            CreateColRowCell(GridDataAPM, e.Col, e.Row)
            Dim MedicsCell As MedicsCellbaseclass = GridDataAPM(e.Col, e.Row)

            With e.Graphics
                Using BackBrush As New SolidBrush(CellBackgroundColor(e.Row, e.Col))
                    .FillRectangle(BackBrush, e.Bounds)
                End Using

                Dim Size As SizeF = .MeasureString(MedicsCell.Text, MedicsCell.Font)
                Dim Width As Integer = CommonCodeClass.NumberToInteger(Size.Width)
                Dim Height As Integer = CommonCodeClass.NumberToInteger(Size.Height)

                Dim XLeft As Integer = e.Bounds.X
                Dim YTop As Integer = e.Bounds.Y
                Dim DrawText As Boolean = True
                Select Case MedicsCell.CellType
                    Case MedicsCellTypeEnum.Checkbox

                        'The Checkbox flexcell type is the wrong size and doesn't always center correctly at various resolutions.  It also has the position inverted
                        '	for checked/unchecked.  We are better off owner drawing our own checkbox and leaving the checkbox in the grid to be used for freezing the rows
                        ' and handling updating some values in the ValueChanged event.
                        Dim LeftInteger As Integer = XLeft + ((e.Bounds.Width) - 12) \ 2
                        ' The 12-pixel box is centred in the cell: bounds at X 100, Y 40, 60 wide
                        ' and 20 high put the box at (124, 44).
                        Dim TopInteger As Integer = YTop + ((e.Bounds.Height) - 12) \ 2
                        Using BoxPen As New Pen(MedicsCell.ForeColor, 1)
                            .DrawRectangle(BoxPen, New Rectangle(LeftInteger, TopInteger, 12, 12))
                        End Using

                        If CommonCodeClass.StringToBoolean(MedicsCell.Text) Then
                            ' The tick runs from the middle of the box's left side down near the
                            ' bottom and up to its top-right corner, and is drawn only when the
                            ' text reads as true.
                            Dim PointA As Point = New Point(LeftInteger + 1, TopInteger + 6)
                            Dim PointB As Point = New Point(LeftInteger + 4, TopInteger + 9)
                            Dim PointC As Point = New Point(LeftInteger + 11, TopInteger + 2)
                            Using TickPen As New Pen(MedicsCell.ForeColor, 2)
                                .DrawLines(TickPen, New Point() {PointA, PointB, PointC})
                            End Using
                        End If

                        DrawText = False


                End Select

                If DrawText Then
                    'Justify the cell data using a more static method so if the cell goes off the screen, it is still stays on the 
                    'screen for the first x number of characters to be readable.
                    If Width < e.Bounds.Width Then
                        ' Alignment shifts only text that fits, so text that is too wide or too
                        ' tall stays anchored at the left or top and its start remains visible. In
                        ' an 80-pixel cell, 30-pixel text moves right by 25 when centred and by 50
                        ' when right-aligned.
                        Select Case MedicsCell.Alignment
                            Case AlignmentEnum.GeneralGeneral, _
                                 AlignmentEnum.GeneralTop, _
                                 AlignmentEnum.GeneralCenter, _
                                 AlignmentEnum.GeneralBottom, _
                                 AlignmentEnum.LeftGeneral, _
                                 AlignmentEnum.LeftTop, _
                                 AlignmentEnum.LeftCenter, _
                                 AlignmentEnum.LeftBottom

                            Case AlignmentEnum.CenterGeneral, _
                                 AlignmentEnum.CenterTop, _
                                 AlignmentEnum.CenterCenter, _
                                 AlignmentEnum.CenterBottom
                                XLeft += (e.Bounds.Width - Width) \ 2

                            Case AlignmentEnum.RightGeneral, _
                                 AlignmentEnum.RightTop, _
                                 AlignmentEnum.RightCenter, _
                                 AlignmentEnum.RightBottom
                                'Offset left to right the width of the cell minus the width of the text
                                XLeft += e.Bounds.Width - Width
                        End Select
                    End If

                    If Height < e.Bounds.Height Then
                        ' Centre-row alignments and GeneralCenter/GeneralGeneral are centred
                        ' vertically and bottom alignments are pushed down; top alignments and the
                        ' Left, Center and RightGeneral values stay at the top.
                        Select Case MedicsCell.Alignment
                            Case AlignmentEnum.GeneralGeneral, _
                                 AlignmentEnum.GeneralCenter, _
                                 AlignmentEnum.LeftCenter, _
                                 AlignmentEnum.CenterCenter, _
                                 AlignmentEnum.RightCenter

                                YTop += (e.Bounds.Height - Height) \ 2

                            Case AlignmentEnum.GeneralBottom, _
                                 AlignmentEnum.LeftBottom, _
                                 AlignmentEnum.CenterBottom, _
                                 AlignmentEnum.RightBottom
                                YTop += e.Bounds.Height - Height
                        End Select
                    End If

                    Using TextBrush As New SolidBrush(MedicsCell.ForeColor)
                        .DrawString(MedicsCell.Text, MedicsCell.Font, TextBrush, XLeft, YTop)
                    End Using
                End If
            End With

            e.Handled = True

            RaiseEvent CellDisplayed(Me, New MedicsRequiredCellEventArgs(e.Row, e.Col))
        End If

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub


    ''' <summary>
    ''' For a button cell at the current position, only a click within its right-most 17 pixels
    ''' raises ButtonPreEditClick; with bounds X 200 and width 80, that is X 263 to 280. The cell
    ''' position comes from what MouseDown or RowColChange last recorded, not from the click point.
    ''' </summary>
    Private Sub RequiredGridControl_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        TraceSourceG.TraceEvent(TraceEventType.Information, 0, "Starting")

        Dim CurrentGridCell As FlexCell.Cell = Me.Cell(CurrentRow, CurrentCol)

        Select Case CurrentGridCell.CellType
            Case CellTypeEnum.Button
                Dim LeftInteger As Integer = CurrentGridCell.Bounds.X
                Dim WidthInteger As Integer = CurrentGridCell.Bounds.Width
                Dim RightInteger As Integer = LeftInteger + WidthInteger
                Dim FarRightInteger As Integer = RightInteger - 17

                Dim ButtonCursorLocationBoolean As Boolean

                If (e.X < FarRightInteger OrElse e.X > RightInteger) Then
                    ButtonCursorLocationBoolean = False
                Else
                    ButtonCursorLocationBoolean = True
                End If

                If ButtonCursorLocationBoolean Then
                    Dim ButtonClickEventArgsObject As FlexCell.Grid.ButtonClickEventArgs
                    ButtonClickEventArgsObject = New FlexCell.Grid.ButtonClickEventArgs(CurrentRow, CurrentCol)

                    RaiseEvent ButtonPreEditClick(Me, ButtonClickEventArgsObject)
                End If
        End Select

        CurrentGridCell = Nothing

        TraceSourceG.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub


End Class
