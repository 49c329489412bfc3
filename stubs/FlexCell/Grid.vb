' Stand-in for FlexCell's Grid control, a commercial WinForms grid that no package registry serves.
' It holds only the members that MedicsRequiredLibrary's RequiredGridControl uses, written from
' those callers: rows, columns and per-cell state (type, lock, merge, borders, colour), painting
' through GetCellText and OwnerDrawCell, in-place editing that raises SetCellText, and the
' current-cell, selection, mouse and scroll answers.

Public Enum AlignmentEnum
    ''' <summary>
    ''' Imitates a WinForms grid control whose Grid keeps a Rows-by-Cols array of Cell objects and a
    ''' list of Column widths, rebuilt by CellsResize whenever Rows or Cols is set, which keeps
    ''' existing cells and drops merges and a current cell that no longer fit. Cell, Range and
    ''' Column each hold their Grid and call back into it for bounds, merges, focus, redraw and
    ''' scroll-bar layout. Painting first collects every visible cell's text through GetCellText and
    ''' only then draws, offering each cell to OwnerDrawCell when DrawMode is OwnerDraw and skipping
    ''' non-anchor cells of a merge whose anchor is on screen. Focus changes go through
    ''' CurrentCellSet, which ends any open edit, raises CellChanging, moves the current cell,
    ''' scrolls it into view and raises RowColChange. Edits open a borderless TextBox over an
    ''' unlocked text or combo cell and commit through SetCellText, whose Cancel keeps the old text;
    ''' checkbox clicks commit through SetCellText as well, toggling between "1" and "0".
    ''' </summary>
    GeneralGeneral
    GeneralTop
    GeneralCenter
    GeneralBottom
    LeftGeneral
    LeftTop
    LeftCenter
    LeftBottom
    CenterGeneral
    CenterTop
    CenterCenter
    CenterBottom
    RightGeneral
    RightTop
    RightCenter
    RightBottom
End Enum

Public Enum LineStyleEnum
    None
    [Single]
End Enum

Public Enum EdgeEnum
    Left
    Top
    Right
    Bottom
End Enum

Public Enum CellTypeEnum
    TextBox
    Button
    CheckBox
    ComboBox
End Enum

Public Enum DrawModeEnum
    Normal
    OwnerDraw
End Enum

''' <summary>One grid cell's own state; the text shown comes from GetCellText when it is handled.</summary>
Public Class Cell
    Private ReadOnly GridM As Grid
    Private ReadOnly RowM As Integer
    Private ReadOnly ColM As Integer
    Private ReadOnly BorderM() As LineStyleEnum = {LineStyleEnum.Single, LineStyleEnum.Single, LineStyleEnum.Single, LineStyleEnum.Single}
    Friend Text As String = ""

    Friend Sub New(ByVal Grid_IN As Grid, ByVal Row_IN As Integer, ByVal Col_IN As Integer)
        GridM = Grid_IN
        RowM = Row_IN
        ColM = Col_IN
    End Sub

    Public Property BackColor As Color = Color.Empty
    Public Property Locked As Boolean
    Public Property CellType As CellTypeEnum = CellTypeEnum.TextBox

    Public Property Border(ByVal Edge_IN As EdgeEnum) As LineStyleEnum
        Get
            Return BorderM(Edge_IN)
        End Get
        Set(ByVal value As LineStyleEnum)
            BorderM(Edge_IN) = value
        End Set
    End Property

    Public ReadOnly Property MergeCell As Boolean
        Get
            Return GridM.MergeOf(RowM, ColM) IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property Bounds As Rectangle
        Get
            Return GridM.CellBounds(RowM, ColM)
        End Get
    End Property

    Public Sub SetFocus()
        GridM.CurrentCellSet(RowM, ColM, True)
    End Sub
End Class

''' <summary>A rectangle of cells: merge it, or make it the selection.</summary>
Public Class Range
    Private ReadOnly GridM As Grid
    Public ReadOnly FirstRow As Integer
    Public ReadOnly FirstCol As Integer
    Public ReadOnly LastRow As Integer
    Public ReadOnly LastCol As Integer

    Friend Sub New(ByVal Grid_IN As Grid, ByVal Row1 As Integer, ByVal Col1 As Integer, ByVal Row2 As Integer, ByVal Col2 As Integer)
        GridM = Grid_IN
        FirstRow = Math.Min(Row1, Row2)
        LastRow = Math.Max(Row1, Row2)
        FirstCol = Math.Min(Col1, Col2)
        LastCol = Math.Max(Col1, Col2)
    End Sub

    Friend Function Contains(ByVal Row_IN As Integer, ByVal Col_IN As Integer) As Boolean
        Return Row_IN >= FirstRow AndAlso Row_IN <= LastRow AndAlso Col_IN >= FirstCol AndAlso Col_IN <= LastCol
    End Function

    Friend Function Overlaps(ByVal Other As Range) As Boolean
        Return Other.FirstRow <= LastRow AndAlso Other.LastRow >= FirstRow AndAlso Other.FirstCol <= LastCol AndAlso Other.LastCol >= FirstCol
    End Function

    ''' <summary>Setting True replaces any merge it overlaps; False removes them.</summary>
    Public Property MergeCells As Boolean
        Get
            Return GridM.Merges.Exists(Function(m) m.FirstRow = FirstRow AndAlso m.FirstCol = FirstCol AndAlso m.LastRow = LastRow AndAlso m.LastCol = LastCol)
        End Get
        Set(ByVal value As Boolean)
            GridM.Merges.RemoveAll(Function(m) m.Overlaps(Me))
            If value AndAlso (LastRow > FirstRow OrElse LastCol > FirstCol) Then GridM.Merges.Add(Me)
            GridM.Redraw()
        End Set
    End Property

    Public Sub SelectCells()
        GridM.CurrentCellSet(FirstRow, FirstCol, False)
        GridM.SelectionM = Me
        GridM.Redraw()
    End Sub
End Class

''' <summary>Column width holder.</summary>
Public Class Column
    Private ReadOnly GridM As Grid
    Private WidthM As Integer = 64

    Friend Sub New(ByVal Grid_IN As Grid)
        GridM = Grid_IN
    End Sub

    Public Property Width As Integer
        Get
            Return WidthM
        End Get
        Set(ByVal value As Integer)
            WidthM = Math.Max(0, value)
            GridM.LayoutScrollbars()
            GridM.Redraw()
        End Set
    End Property
End Class

Public Class Grid
    Inherits Control

    ''' <summary>Row and column of a cell event; the other event arguments add to it.</summary>
    Public Class CellChangingEventArgs
        Inherits EventArgs
        Public Row As Integer
        Public Col As Integer
    End Class

    Public Class RowColChangeEventArgs
        Inherits CellChangingEventArgs
    End Class

    Public Class ButtonClickEventArgs
        Inherits CellChangingEventArgs
        Public Sub New(ByVal Row_IN As Integer, ByVal Col_IN As Integer)
            Row = Row_IN
            Col = Col_IN
        End Sub
    End Class

    Public Class GetCellTextEventArgs
        Inherits CellChangingEventArgs
        Public Text As String
        Public Changed As Boolean
    End Class

    ''' <summary>Raised when an edit ends; Cancel keeps the old text.</summary>
    Public Class SetCellTextEventArgs
        Inherits GetCellTextEventArgs
        Public Cancel As Boolean
    End Class

    Public Class OwnerDrawCellEventArgs
        Inherits CellChangingEventArgs
        Public Graphics As Graphics
        Public Bounds As Rectangle
        Public Handled As Boolean
    End Class

    Public Event CellChanging(ByVal Sender As Object, ByVal e As CellChangingEventArgs)
    Public Event RowColChange(ByVal Sender As Object, ByVal e As RowColChangeEventArgs)
    Public Event GetCellText(ByVal Sender As Object, ByVal e As GetCellTextEventArgs)
    Public Event SetCellText(ByVal Sender As Object, ByVal e As SetCellTextEventArgs)
    Public Event OwnerDrawCell(ByVal Sender As Object, ByVal e As OwnerDrawCellEventArgs)
    Public Event Scroll(ByVal Sender As Object, ByVal e As EventArgs)

    Private CellsM(,) As Cell = New Cell(-1, -1) {}
    Private ColumnsM As New List(Of Column)
    Private RowsM As Integer
    Private TopRowM As Integer = 1
    Private LeftColM As Integer = 1
    Private CurrentRowM As Integer
    Private CurrentColM As Integer
    Private MouseRowM As Integer = -1
    Private MouseColM As Integer = -1
    Private EditRowM As Integer
    Private EditColM As Integer
    Friend SelectionM As Range
    Friend ReadOnly Merges As New List(Of Range)
    Private WithEvents VScrollM As New VScrollBar With {.Dock = DockStyle.Right, .Visible = False, .Minimum = 1}
    Private WithEvents HScrollM As New HScrollBar With {.Dock = DockStyle.Bottom, .Visible = False, .Minimum = 1}
    Private WithEvents EditorM As New TextBox With {.Visible = False, .BorderStyle = BorderStyle.None}

    Public Sub New()
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.Selectable, True)
        BackColor = SystemColors.Window
        Controls.Add(VScrollM)
        Controls.Add(HScrollM)
        Controls.Add(EditorM)
        SelectionM = New Range(Me, 0, 0, 0, 0)
        Rows = 1
        Cols = 1
    End Sub

    Public Property DefaultRowHeight As Integer = 18
    Public Property CellBorderColor As Color = Color.Gray
    Public Property DrawMode As DrawModeEnum = DrawModeEnum.Normal
    Public Shadows Property DefaultFont As Font = Control.DefaultFont

    ''' <summary>While False, painting is skipped.</summary>
    Public Property AutoRedraw As Boolean = True

    Public Property Rows As Integer
        Get
            Return RowsM
        End Get
        Set(ByVal value As Integer)
            RowsM = Math.Max(0, value)
            CellsResize()
        End Set
    End Property

    Public Property Cols As Integer
        Get
            Return ColumnsM.Count
        End Get
        Set(ByVal value As Integer)
            While ColumnsM.Count < value
                ColumnsM.Add(New Column(Me))
            End While
            If ColumnsM.Count > value Then ColumnsM.RemoveRange(Math.Max(0, value), ColumnsM.Count - Math.Max(0, value))
            CellsResize()
        End Set
    End Property

    Private Sub CellsResize()
        Dim NewCells(RowsM - 1, ColumnsM.Count - 1) As Cell
        For RowInteger As Integer = 0 To RowsM - 1
            For ColInteger As Integer = 0 To ColumnsM.Count - 1
                If RowInteger <= CellsM.GetUpperBound(0) AndAlso ColInteger <= CellsM.GetUpperBound(1) Then
                    NewCells(RowInteger, ColInteger) = CellsM(RowInteger, ColInteger)
                Else
                    NewCells(RowInteger, ColInteger) = New Cell(Me, RowInteger, ColInteger)
                End If
            Next
        Next
        CellsM = NewCells
        Merges.RemoveAll(Function(m) m.LastRow >= RowsM OrElse m.LastCol >= ColumnsM.Count)
        If CurrentRowM >= RowsM OrElse CurrentColM >= ColumnsM.Count Then
            CurrentRowM = 0
            CurrentColM = 0
            SelectionM = New Range(Me, 0, 0, 0, 0)
        End If
        LayoutScrollbars()
        Redraw()
    End Sub

    ''' <summary>Nothing outside the grid.</summary>
    Public Function Cell(ByVal Row_IN As Integer, ByVal Col_IN As Integer) As Cell
        If Row_IN < 0 OrElse Row_IN >= RowsM OrElse Col_IN < 0 OrElse Col_IN >= ColumnsM.Count Then Return Nothing
        Return CellsM(Row_IN, Col_IN)
    End Function

    Public Function Column(ByVal Col_IN As Integer) As Column
        Return ColumnsM(Col_IN)
    End Function

    Public Function Range(ByVal Row1 As Integer, ByVal Col1 As Integer, ByVal Row2 As Integer, ByVal Col2 As Integer) As Range
        Return New Range(Me, Row1, Col1, Row2, Col2)
    End Function

    Public ReadOnly Property Selection As Range
        Get
            Return SelectionM
        End Get
    End Property

    Public ReadOnly Property MouseRow As Integer
        Get
            Return MouseRowM
        End Get
    End Property

    Public ReadOnly Property MouseCol As Integer
        Get
            Return MouseColM
        End Get
    End Property

    Public ReadOnly Property TopRow As Integer
        Get
            Return TopRowM
        End Get
    End Property

    Public ReadOnly Property LeftCol As Integer
        Get
            Return LeftColM
        End Get
    End Property

    ''' <summary>Last row at least partly in view; 0 when the grid has only its header row.</summary>
    Public ReadOnly Property BottomRow As Integer
        Get
            Dim RowInteger As Integer = TopRowM
            Dim YInteger As Integer = DefaultRowHeight
            While RowInteger < RowsM AndAlso YInteger < DataArea.Bottom
                YInteger += DefaultRowHeight
                RowInteger += 1
            End While
            Return Math.Max(0, RowInteger - 1)
        End Get
    End Property

    Private ReadOnly Property DataArea As Rectangle
        Get
            Dim Area As Rectangle = ClientRectangle
            If VScrollM.Visible Then Area.Width -= VScrollM.Width
            If HScrollM.Visible Then Area.Height -= HScrollM.Height
            Return Area
        End Get
    End Property

    Friend Function MergeOf(ByVal Row_IN As Integer, ByVal Col_IN As Integer) As Range
        Return Merges.Find(Function(m) m.Contains(Row_IN, Col_IN))
    End Function

    Friend Sub Redraw()
        If AutoRedraw Then Invalidate()
    End Sub

    ''' <summary>Left edge of a column on screen, or -1 when it is scrolled out of view.</summary>
    Private Function ColumnLeft(ByVal Col_IN As Integer) As Integer
        If Col_IN = 0 Then Return 0
        If Col_IN < LeftColM OrElse Col_IN >= ColumnsM.Count Then Return -1
        Dim XInteger As Integer = If(ColumnsM.Count > 0, ColumnsM(0).Width, 0)
        For ColInteger As Integer = LeftColM To Col_IN - 1
            XInteger += ColumnsM(ColInteger).Width
        Next
        Return XInteger
    End Function

    Private Function RowTop(ByVal Row_IN As Integer) As Integer
        If Row_IN = 0 Then Return 0
        If Row_IN < TopRowM OrElse Row_IN >= RowsM Then Return -1
        Return (Row_IN - TopRowM + 1) * DefaultRowHeight
    End Function

    ''' <summary>Screen rectangle of a cell, spanning its merge; empty when out of view.</summary>
    Friend Function CellBounds(ByVal Row_IN As Integer, ByVal Col_IN As Integer) As Rectangle
        Dim Merge As Range = MergeOf(Row_IN, Col_IN)
        If Merge Is Nothing Then Merge = New Range(Me, Row_IN, Col_IN, Row_IN, Col_IN)
        Dim Result As Rectangle = Rectangle.Empty
        For RowInteger As Integer = Merge.FirstRow To Merge.LastRow
            For ColInteger As Integer = Merge.FirstCol To Merge.LastCol
                Dim XInteger As Integer = ColumnLeft(ColInteger)
                Dim YInteger As Integer = RowTop(RowInteger)
                If XInteger >= 0 AndAlso YInteger >= 0 Then
                    Dim Piece As New Rectangle(XInteger, YInteger, ColumnsM(ColInteger).Width, DefaultRowHeight)
                    Result = If(Result.IsEmpty, Piece, Rectangle.Union(Result, Piece))
                End If
            Next
        Next
        Return Result
    End Function

    Private Sub HitTest(ByVal Location_IN As Point, ByRef Row_OUT As Integer, ByRef Col_OUT As Integer)
        Row_OUT = -1
        Col_OUT = -1
        If Not DataArea.Contains(Location_IN) Then Return
        For RowInteger As Integer = 0 To BottomRow
            Dim YInteger As Integer = RowTop(RowInteger)
            If YInteger >= 0 AndAlso Location_IN.Y >= YInteger AndAlso Location_IN.Y < YInteger + DefaultRowHeight Then Row_OUT = RowInteger
        Next
        For ColInteger As Integer = 0 To ColumnsM.Count - 1
            Dim XInteger As Integer = ColumnLeft(ColInteger)
            If XInteger >= 0 AndAlso Location_IN.X >= XInteger AndAlso Location_IN.X < XInteger + ColumnsM(ColInteger).Width Then Col_OUT = ColInteger
        Next
        If Row_OUT < 0 OrElse Col_OUT < 0 Then
            Row_OUT = -1
            Col_OUT = -1
        End If
    End Sub

    Friend Sub LayoutScrollbars()
        Dim VisibleRows As Integer = Math.Max(1, (ClientSize.Height - HScrollM.Height) \ Math.Max(1, DefaultRowHeight) - 1)
        VScrollM.Visible = RowsM - 1 > VisibleRows
        VScrollM.LargeChange = VisibleRows
        VScrollM.Maximum = Math.Max(1, RowsM - 1)
        Dim TotalWidth As Integer = 0
        ColumnsM.ForEach(Sub(c) TotalWidth += c.Width)
        HScrollM.Visible = TotalWidth > ClientSize.Width
        HScrollM.LargeChange = 1
        HScrollM.Maximum = Math.Max(1, ColumnsM.Count - 1)
        If TopRowM > Math.Max(1, RowsM - 1) Then TopRowM = Math.Max(1, RowsM - 1)
        If LeftColM > Math.Max(1, ColumnsM.Count - 1) Then LeftColM = Math.Max(1, ColumnsM.Count - 1)
    End Sub

    Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
        LayoutScrollbars()
        MyBase.OnSizeChanged(e)
    End Sub

    Private Sub ScrollBars_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles VScrollM.ValueChanged, HScrollM.ValueChanged
        EditEnd(True)
        TopRowM = VScrollM.Value
        LeftColM = HScrollM.Value
        Redraw()
        RaiseEvent Scroll(Me, EventArgs.Empty)
    End Sub

    Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
        If VScrollM.Visible Then VScrollM.Value = Math.Max(1, Math.Min(VScrollM.Maximum - VScrollM.LargeChange + 1, VScrollM.Value - Math.Sign(e.Delta) * 3))
        MyBase.OnMouseWheel(e)
    End Sub

    ''' <summary>The cell's text, asked of the owner through GetCellText.</summary>
    Private Function DisplayText(ByVal Row_IN As Integer, ByVal Col_IN As Integer) As String
        Dim Args As New GetCellTextEventArgs With {.Row = Row_IN, .Col = Col_IN, .Text = CellsM(Row_IN, Col_IN).Text}
        RaiseEvent GetCellText(Me, Args)
        Return If(Args.Changed, Args.Text, CellsM(Row_IN, Col_IN).Text)
    End Function

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        If Not AutoRedraw Then Return
        e.Graphics.Clear(BackColor)
        Dim Visible As New List(Of Point)
        For RowInteger As Integer = 0 To BottomRow
            If RowInteger = 0 OrElse RowInteger >= TopRowM Then
                For ColInteger As Integer = 0 To ColumnsM.Count - 1
                    Dim XInteger As Integer = ColumnLeft(ColInteger)
                    If XInteger >= 0 AndAlso XInteger < DataArea.Right Then Visible.Add(New Point(ColInteger, RowInteger))
                Next
            End If
        Next
        ' Texts first: the owner may change types, locks and merges while answering.
        Dim Texts As New Dictionary(Of Point, String)
        For Each Position As Point In Visible
            If Position.Y < RowsM AndAlso Position.X < ColumnsM.Count Then Texts(Position) = DisplayText(Position.Y, Position.X)
        Next
        e.Graphics.SetClip(DataArea)
        For Each Position As Point In Visible
            If Not Texts.ContainsKey(Position) Then Continue For
            Dim Merge As Range = MergeOf(Position.Y, Position.X)
            If Merge IsNot Nothing AndAlso (Merge.FirstRow <> Position.Y OrElse Merge.FirstCol <> Position.X) _
                    AndAlso Not CellBounds(Merge.FirstRow, Merge.FirstCol).IsEmpty Then Continue For
            CellPaint(e.Graphics, Position.Y, Position.X, Texts(Position))
        Next
        MyBase.OnPaint(e)
    End Sub

    Private Sub CellPaint(ByVal Graphics_IN As Graphics, ByVal Row_IN As Integer, ByVal Col_IN As Integer, ByVal Text_IN As String)
        Dim Bounds As Rectangle = CellBounds(Row_IN, Col_IN)
        Dim GridCell As Cell = CellsM(Row_IN, Col_IN)
        Dim Args As New OwnerDrawCellEventArgs With {.Row = Row_IN, .Col = Col_IN, .Graphics = Graphics_IN, .Bounds = Bounds}
        If DrawMode = DrawModeEnum.OwnerDraw Then RaiseEvent OwnerDrawCell(Me, Args)
        If Not Args.Handled Then
            Dim Fixed As Boolean = Row_IN = 0 OrElse Col_IN = 0
            Dim Back As Color = If(GridCell.BackColor.IsEmpty, If(Fixed, SystemColors.Control, BackColor), GridCell.BackColor)
            If SelectionM.Contains(Row_IN, Col_IN) AndAlso Not Fixed Then Back = SystemColors.Highlight
            Using BackBrush As New SolidBrush(Back)
                Graphics_IN.FillRectangle(BackBrush, Bounds)
            End Using
            If GridCell.CellType = CellTypeEnum.CheckBox Then
                ControlPaint.DrawCheckBox(Graphics_IN, Bounds.X + (Bounds.Width - 13) \ 2, Bounds.Y + (Bounds.Height - 13) \ 2, 13, 13,
                                          If(Text_IN = "1", ButtonState.Checked, ButtonState.Normal))
            Else
                TextRenderer.DrawText(Graphics_IN, Text_IN, DefaultFont, Bounds, ForeColor, TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
            End If
        End If
        Using BorderPen As New Pen(CellBorderColor)
            With Bounds
                If GridCell.Border(EdgeEnum.Left) <> LineStyleEnum.None Then Graphics_IN.DrawLine(BorderPen, .Left, .Top, .Left, .Bottom - 1)
                If GridCell.Border(EdgeEnum.Top) <> LineStyleEnum.None Then Graphics_IN.DrawLine(BorderPen, .Left, .Top, .Right - 1, .Top)
                If GridCell.Border(EdgeEnum.Right) <> LineStyleEnum.None Then Graphics_IN.DrawLine(BorderPen, .Right - 1, .Top, .Right - 1, .Bottom - 1)
                If GridCell.Border(EdgeEnum.Bottom) <> LineStyleEnum.None Then Graphics_IN.DrawLine(BorderPen, .Left, .Bottom - 1, .Right - 1, .Bottom - 1)
            End With
        End Using
        If Row_IN = CurrentRowM AndAlso Col_IN = CurrentColM AndAlso Focused Then ControlPaint.DrawFocusRectangle(Graphics_IN, Bounds)
    End Sub

    ''' <summary>Makes a cell current: CellChanging before, RowColChange after.</summary>
    Friend Sub CurrentCellSet(ByVal Row_IN As Integer, ByVal Col_IN As Integer, ByVal SelectCell_IN As Boolean)
        If Cell(Row_IN, Col_IN) Is Nothing Then Return
        If SelectCell_IN Then SelectionM = New Range(Me, Row_IN, Col_IN, Row_IN, Col_IN)
        If Row_IN = CurrentRowM AndAlso Col_IN = CurrentColM Then Return
        EditEnd(True)
        RaiseEvent CellChanging(Me, New CellChangingEventArgs With {.Row = Row_IN, .Col = Col_IN})
        CurrentRowM = Row_IN
        CurrentColM = Col_IN
        If Row_IN >= 1 AndAlso (Row_IN < TopRowM OrElse Row_IN > BottomRow) AndAlso VScrollM.Visible Then
            VScrollM.Value = Math.Min(Row_IN, VScrollM.Maximum)
        End If
        If Col_IN >= 1 AndAlso Col_IN < LeftColM AndAlso HScrollM.Visible Then HScrollM.Value = Col_IN
        RaiseEvent RowColChange(Me, New RowColChangeEventArgs With {.Row = Row_IN, .Col = Col_IN})
        Redraw()
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        HitTest(e.Location, MouseRowM, MouseColM)
        MyBase.OnMouseMove(e)
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        Focus()
        HitTest(e.Location, MouseRowM, MouseColM)
        If e.Button = MouseButtons.Left AndAlso MouseRowM >= 1 AndAlso MouseColM >= 1 Then
            CurrentCellSet(MouseRowM, MouseColM, True)
            Dim GridCell As Cell = CellsM(MouseRowM, MouseColM)
            If GridCell.CellType = CellTypeEnum.CheckBox AndAlso Not GridCell.Locked Then
                TextCommit(MouseRowM, MouseColM, If(DisplayText(MouseRowM, MouseColM) = "1", "0", "1"))
            End If
        End If
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
        EditBegin(Nothing)
        MyBase.OnDoubleClick(e)
    End Sub

    Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
        Select Case keyData
            Case Keys.Up, Keys.Down, Keys.Left, Keys.Right
                Return True
        End Select
        Return MyBase.IsInputKey(keyData)
    End Function

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Up
                CurrentCellSet(Math.Max(1, CurrentRowM - 1), Math.Max(1, CurrentColM), True)
            Case Keys.Down
                CurrentCellSet(Math.Min(RowsM - 1, CurrentRowM + 1), Math.Max(1, CurrentColM), True)
            Case Keys.Left
                CurrentCellSet(Math.Max(1, CurrentRowM), Math.Max(1, CurrentColM - 1), True)
            Case Keys.Right
                CurrentCellSet(Math.Max(1, CurrentRowM), Math.Min(ColumnsM.Count - 1, CurrentColM + 1), True)
            Case Keys.F2, Keys.Enter
                EditBegin(Nothing)
        End Select
        MyBase.OnKeyDown(e)
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        If Not Char.IsControl(e.KeyChar) Then EditBegin(e.KeyChar.ToString)
        MyBase.OnKeyPress(e)
    End Sub

    ''' <summary>Opens the editor on the current cell when it is an unlocked text or combo cell.</summary>
    Private Sub EditBegin(ByVal FirstKey_IN As String)
        Dim GridCell As Cell = Cell(CurrentRowM, CurrentColM)
        If GridCell Is Nothing OrElse CurrentRowM < 1 OrElse CurrentColM < 1 OrElse GridCell.Locked Then Return
        If GridCell.CellType <> CellTypeEnum.TextBox AndAlso GridCell.CellType <> CellTypeEnum.ComboBox Then Return
        EditRowM = CurrentRowM
        EditColM = CurrentColM
        EditorM.Bounds = Rectangle.Inflate(CellBounds(EditRowM, EditColM), -1, -1)
        EditorM.Font = DefaultFont
        EditorM.Text = If(FirstKey_IN, DisplayText(EditRowM, EditColM))
        EditorM.Visible = True
        EditorM.Focus()
        EditorM.SelectionStart = EditorM.Text.Length
    End Sub

    Private Sub EditEnd(ByVal Commit_IN As Boolean)
        If Not EditorM.Visible Then Return
        Dim HadFocus As Boolean = EditorM.Focused
        EditorM.Visible = False
        If Commit_IN Then TextCommit(EditRowM, EditColM, EditorM.Text)
        If HadFocus Then Focus()
    End Sub

    ''' <summary>Raises SetCellText and keeps the text unless the owner cancels.</summary>
    Private Sub TextCommit(ByVal Row_IN As Integer, ByVal Col_IN As Integer, ByVal Text_IN As String)
        If Cell(Row_IN, Col_IN) Is Nothing Then Return
        Dim Args As New SetCellTextEventArgs With {.Row = Row_IN, .Col = Col_IN, .Text = Text_IN}
        RaiseEvent SetCellText(Me, Args)
        If Not Args.Cancel Then CellsM(Row_IN, Col_IN).Text = Args.Text
        Redraw()
    End Sub

    Private Sub EditorM_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles EditorM.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                EditEnd(True)
                e.SuppressKeyPress = True
            Case Keys.Escape
                EditEnd(False)
                e.SuppressKeyPress = True
        End Select
    End Sub

    Private Sub EditorM_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles EditorM.Leave
        EditEnd(True)
    End Sub
End Class
