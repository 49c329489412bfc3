Option Strict On
Option Explicit On

''' <summary>
''' The grid's cell-filling, row-key, column-width, highlight and edit members.
''' </summary>
Partial Public Class RequiredGridControl

    ''' <summary>
    ''' Fills an empty slot with the cell its place calls for: the grid header at (0,0), a column
    ''' header in row 0, a row header in column 0 and a text cell elsewhere. A filled slot is kept.
    ''' </summary>
    Private Shared Sub CreateColRowCell(ByVal GridData_IN As MedicsCellbaseclass(,), ByVal ColInteger_IN As Integer, ByVal RowInteger_IN As Integer)
        If GridData_IN(ColInteger_IN, RowInteger_IN) Is Nothing Then
            If RowInteger_IN = 0 AndAlso ColInteger_IN = 0 Then
                GridData_IN(ColInteger_IN, RowInteger_IN) = CreateMedicsCell(CELL_GRID_HEADER)
            ElseIf RowInteger_IN = 0 Then
                GridData_IN(ColInteger_IN, RowInteger_IN) = CreateMedicsCell(CELL_COLUMN_HEADER)
            ElseIf ColInteger_IN = 0 Then
                GridData_IN(ColInteger_IN, RowInteger_IN) = CreateMedicsCell(CELL_ROW_HEADER)
            Else
                GridData_IN(ColInteger_IN, RowInteger_IN) = CreateMedicsCell(CELL_EDIT_TEXT)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Row whose row key matches, trimmed and ignoring case; -1 when none does.
    ''' </summary>
    Public Overridable Function RowKeyIndex(ByVal RowKeyString_IN As String) As Integer
        Dim RowKeyUpperString As String = RowKeyString_IN.Trim.ToUpper
        For RowInteger As Integer = 1 To Rows
            Dim RowHeaderCell As MedicsCellRowHeaderClass = TryCast(GridDataAPM(0, RowInteger), MedicsCellRowHeaderClass)
            If RowHeaderCell IsNot Nothing AndAlso RowHeaderCell.RowKeyUpper = RowKeyUpperString Then Return RowInteger
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Fixed gives each data column its header's FillWeight in average character widths; Fill
    ''' shares the width beside the row header column among the columns by FillWeight.
    ''' </summary>
    Public Overridable Overloads Sub ColumnResize(ByVal ColumnResizeMode_IN As MedicsColumnResizeModeEnum)
        Dim WeightInteger(Cols) As Integer
        Dim TotalWeightInteger As Integer = 0
        For ColInteger As Integer = 1 To Cols
            Dim Header As MedicsCellColumnHeaderClass = TryCast(GridDataAPM(ColInteger, 0), MedicsCellColumnHeaderClass)
            WeightInteger(ColInteger) = If(Header Is Nothing, FILL_WEIGHT_DEFAULT, Header.FillWeight)
            TotalWeightInteger += WeightInteger(ColInteger)
        Next

        Select Case ColumnResizeMode_IN
            Case MedicsColumnResizeModeEnum.Fixed
                Dim CharWidthInteger As Integer = TextRenderer.MeasureText("0", DefaultFont).Width
                For ColInteger As Integer = 1 To Cols
                    Column(ColInteger).Width = WeightInteger(ColInteger) * CharWidthInteger
                Next
            Case MedicsColumnResizeModeEnum.Fill
                Dim FreeWidthInteger As Integer = ClientSize.Width - Column(0).Width - SystemInformation.VerticalScrollBarWidth
                For ColInteger As Integer = 1 To Cols
                    If TotalWeightInteger > 0 Then Column(ColInteger).Width = FreeWidthInteger * WeightInteger(ColInteger) \ TotalWeightInteger
                Next
        End Select
    End Sub

    ''' <summary>
    ''' Moves the focus to the cell, so RowColChange shows the highlight there.
    ''' </summary>
    Public Overridable Overloads Sub HighlightSet(ByVal RowIndexInteger_IN As Integer, ByVal ColIndexInteger_IN As Integer)
        If RowIndexInteger_IN >= 0 AndAlso RowIndexInteger_IN <= Rows AndAlso Cell(RowIndexInteger_IN, ColIndexInteger_IN) IsNot Nothing Then
            Cell(RowIndexInteger_IN, ColIndexInteger_IN).SetFocus()
        End If
    End Sub

    ''' <summary>
    ''' An edit in the base grid reaches the grid's data.
    ''' </summary>
    Private Shadows Sub SetCellText(ByVal Sender As Object, ByVal e As FlexCell.Grid.SetCellTextEventArgs)
        CellText(e.Row, e.Col) = e.Text
    End Sub

    ''' <summary>
    ''' Sets the columns from the header strings and parses row 0. With base 1, element 0 is the
    ''' grid header's text and element i heads column i; with base 0, element i heads column i + 1.
    ''' </summary>
    Public Overridable Sub HeaderRowParse(ByVal HeaderCellStringA_IN() As String, ByVal Base1Boolean_IN As Boolean)
        Dim OffsetInteger As Integer = If(Base1Boolean_IN, 0, 1)
        Dim ColsInteger As Integer = UBound(HeaderCellStringA_IN) + OffsetInteger
        If Cols <> ColsInteger Then Cols = ColsInteger

        CreateColRowCell(GridDataAPM, 0, 0)
        If Base1Boolean_IN Then GridDataAPM(0, 0).Text = HeaderCellStringA_IN(0)
        For ColInteger As Integer = 1 To Cols
            HeaderCellParse(GridDataAPM(ColInteger, 0), HeaderCellStringA_IN(ColInteger - OffsetInteger))
        Next
    End Sub

    ''' <summary>
    ''' Adds one row and parses its data cells, placed by the same base rule as HeaderRowParse.
    ''' Missing elements give empty cells; the caller sets the row header.
    ''' </summary>
    Private Sub DataRowAddCells(ByVal RowDataStringA_IN() As String, ByVal Base1Boolean_IN As Boolean)
        Dim OffsetInteger As Integer = If(Base1Boolean_IN, 0, 1)
        Rows = Rows + 1
        For ColInteger As Integer = 1 To Cols
            Dim IndexInteger As Integer = ColInteger - OffsetInteger
            DataCellParse(GridDataAPM(ColInteger, Rows), If(IndexInteger <= UBound(RowDataStringA_IN), RowDataStringA_IN(IndexInteger), ""))
        Next
    End Sub

End Class
