Imports System.ComponentModel
Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports MedicsCommonLibrary
Imports MedicsRequiredLibrary
Imports Xunit

''' <summary>
''' Placing the class in the xUnit collection named WinForms keeps its tests from running in
''' parallel with other tests in that collection. This matters because WithModal scans
''' Application.OpenForms, and any form shown at the same time would also appear there.
''' </summary>
<Collection("WinForms")>
Public Class RequiredLibraryTests

    ''' <summary>
    ''' Controls must sit on a shown form, with queued messages pumped by DoEvents, before the tests
    ''' read colours or bounds. Callers dispose the returned form with Using, which also disposes
    ''' the controls placed on it.
    ''' </summary>
    Private Shared Function Shown(ParamArray Controls_IN() As Control) As Form
        Dim TestForm As New Form With {.Size = New Size(500, 400)}
        TestForm.Controls.AddRange(Controls_IN)
        TestForm.Show()
        Application.DoEvents()
        Return TestForm
    End Function

    ''' <summary>Calls a control's protected On... method, as the window system would.</summary>
    Private Shared Sub Raise(ByVal Target As Control, ByVal MethodName As String, ByVal e As EventArgs)
        ' The lookup uses the exact runtime type of e as the parameter type. For example, a
        ' KeyPressEventArgs finds OnKeyPress(KeyPressEventArgs) and a CancelEventArgs finds
        ' OnValidating(CancelEventArgs).
        Target.GetType().GetMethod(MethodName, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(Target, {e})
    End Sub

    ''' <summary>
    ''' Controls reject a key by setting Handled on the event arguments, so a key counts as accepted
    ''' when Handled is still False after OnKeyPress returns.
    ''' </summary>
    Private Shared Function KeyAccepted(ByVal Box As Control, ByVal Key As Char) As Boolean
        Dim e As New KeyPressEventArgs(Key)
        Raise(Box, "OnKeyPress", e)
        Return Not e.Handled
    End Function

    ''' <summary>Runs the action while a timer answers the first modal window it opens.</summary>
    Private Shared Sub WithModal(ByVal Action As Action, ByVal Answer As Action(Of Form))
        ' A Windows Forms timer ticks through the UI thread's message loop, which keeps running
        ' inside a modal dialog, so the tick fires while Action is still blocked showing that
        ' dialog.
        Using ModalTimer As New Timer With {.Interval = 50}
            AddHandler ModalTimer.Tick, Sub()
                                            For Each OpenForm As Form In Application.OpenForms
                                                If OpenForm.Modal Then
                                                    ' Stopping first keeps later ticks from answering
                                                    ' the same or another modal window while Answer
                                                    ' runs.
                                                    ModalTimer.Stop()
                                                    Answer(OpenForm)
                                                    Exit For
                                                End If
                                            Next
                                        End Sub
            ModalTimer.Start()
            ' Action runs synchronously on this thread; if it never opens a modal window, the
            ' timer is simply disposed when the Using block ends.
            Action()
        End Using
    End Sub

    Private Shared Function MessageShown(ByVal Action As Action) As String
        Dim Message As String = Nothing
        WithModal(Action, Sub(Box)
                              ' The text is read from the non-public field msgbox_text of the
                              ' modal form's type, so this depends on the message box form
                              ' declaring that field. Closing the box lets the blocked Action
                              ' return.
                              Message = CStr(Box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Box))
                              Box.Close()
                          End Sub)
        ' Message is still Nothing when Action opened no modal window.
        Return Message
    End Function

    <Fact>
    Public Sub RequiredControlsColourUntilEntered()
        Dim Text As New RequiredTextboxControl, Masked As New RequiredMaskedTextboxControl With {.Mask = "00"}
        Dim UpDown As New RequiredNumericUpDownControl, Combo As New RequiredComboboxControl, List As New RequiredListboxControl
        Dim All() As Control = {Text, Masked, UpDown, Combo, List}
        Using TestForm As Form = Shown(All)
            ' Cleared so the up-down starts with no text instead of its default value, leaving it
            ' as unentered as the other empty controls.
            UpDown.Text = ""
            For Each Box As Control In All
                ' Each control is expected to turn Color.Aqua as soon as requirement is enabled
                ' while it is empty.
                DirectCast(Box, iControlRequired).RequiredEnabled = True
                Assert.False(DirectCast(Box, iControlRequired).RequiredEntered(), Box.GetType().Name)
                Assert.Equal(Color.Aqua, Box.BackColor)
            Next
            Text.Text = "x"
            Masked.Text = "12"
            UpDown.Text = "3"
            Combo.Text = "A"
            List.Items.Add("A")
            For Each Box As Control In All
                ' Each control is repainted before the check, because the test expects
                ' SystemColors.Window once content is present and painted.
                Box.Refresh()
                Assert.True(DirectCast(Box, iControlRequired).RequiredEntered(), Box.GetType().Name)
                Assert.Equal(SystemColors.Window, Box.BackColor)
            Next
            ' A disabled control counts as entered even when empty, and is expected to show
            ' SystemColors.Control rather than the required colour.
            Text.Enabled = False
            Text.Text = ""
            Assert.True(Text.RequiredEntered())
            Assert.Equal(SystemColors.Control, CType(Text, Control).BackColor)

            ' Emptied again: a cleared list tells its owner, a cleared up-down after a repaint that
            ' kept its colour shows the required colour.
            Dim CountChanges As Integer = 0
            ' Clearing the list is expected to raise ItemCountChanged exactly once.
            AddHandler List.Items.ItemCountChanged, Sub() CountChanges += 1
            List.Items.Clear()
            Assert.Equal(1, CountChanges)
            ' The first repaint leaves the up-down at SystemColors.Window while it has text.
            ' Clearing the text and repainting again must switch it back to Color.Aqua.
            UpDown.Refresh()
            UpDown.Text = ""
            UpDown.Refresh()
            Assert.Equal(Color.Aqua, CType(UpDown, Control).BackColor)
            ' Optional mask positions may stay blank.
            Masked.Mask = "00-99"
            Masked.Text = "12"
            Assert.True(Masked.RequiredEntered())
        End Using
    End Sub

    <Fact>
    Public Sub IntegerControlTakesDigitsAndChecksRange()
        ' With RangeMinimum at 5000, no negative number can be valid and the minus sign is
        ' refused. Lowering the minimum to -5 makes the minus sign acceptable.
        Dim Box As New RequiredIntegerControl With {.RangeMinimum = 5000, .RangeMaximum = 65535, .RequiredDisplayName = "Port"}
        Using TestForm As Form = Shown(Box)
            Assert.True(KeyAccepted(Box, "7"c))
            Assert.False(KeyAccepted(Box, "x"c))
            Assert.False(KeyAccepted(Box, "-"c))
            Box.RangeMinimum = -5
            Assert.True(KeyAccepted(Box, "-"c))

            Box.Text = "6000"
            Assert.Equal(6000, Box.Value)
            ' 70000 exceeds RangeMaximum 65535. Validation is then expected to show a message
            ' built from RequiredDisplayName and the current range, set Cancel, and leave Value at
            ' the last valid 6000.
            Box.Text = "70000"
            Dim e As New CancelEventArgs
            Assert.Equal("Port must be between -5 and 65535", MessageShown(Sub() Raise(Box, "OnValidating", e)))
            Assert.True(e.Cancel)
            Assert.Equal(6000, Box.Value)
            ' Eleven digits lie beyond the largest Integer, 2,147,483,647, so the text cannot be
            ' parsed at all and the invalid-number message is shown instead of the range message.
            Box.Text = "99999999999"
            Assert.Equal("Port is an invalid number", MessageShown(Sub() Raise(Box, "OnValidating", New CancelEventArgs)))
        End Using
    End Sub

    <Fact>
    Public Sub DateControlShortcutsKeysAndCalendar()
        Dim Box As New RequiredDateControl With {.RequiredDisplayName = "Birth"}
        Using TestForm As Form = Shown(Box)
            Box.DateValue = #3/4/2020#
            Assert.Equal(#3/4/2020#, Box.DateValue)
            ' Keys.Add moves the date forward one day and Keys.Subtract back one, so 3/4/2020 goes
            ' to 3/5/2020 and back again.
            Raise(Box, "OnKeyDown", New KeyEventArgs(Keys.Add))
            Assert.Equal(#3/5/2020#, Box.DateValue)
            Raise(Box, "OnKeyDown", New KeyEventArgs(Keys.Subtract))
            Assert.Equal(#3/4/2020#, Box.DateValue)
            ' Dates are clamped into an allowed range: 1/1/1700 becomes the earliest date,
            ' 1/1/1850, and a date nine days ahead becomes today.
            Box.DateValue = #1/1/1700#
            Assert.Equal(#1/1/1850#, Box.DateValue)
            Box.DateValue = Today.AddDays(9)
            Assert.Equal(Today, Box.DateValue)

            For Each Shortcut As String In {"T", "T-3", "T+4"}
                ' Pressing T clears the mask so free text can be typed. Validation then turns "T"
                ' into today and "T-3" into three days back. "T+4" also becomes today, because
                ' four days ahead exceeds the latest allowed date.
                Raise(Box, "OnKeyDown", New KeyEventArgs(Keys.T))
                Assert.Equal("", Box.Mask)
                Box.Text = Shortcut
                Raise(Box, "OnValidating", New CancelEventArgs)
                Assert.Equal(If(Shortcut = "T-3", Today.AddDays(-3), Today), Box.DateValue)
            Next
            Raise(Box, "OnKeyDown", New KeyEventArgs(Keys.T))
            Box.Text = "X"
            ' Text that is neither a date nor a T shortcut shows a message box whose text starts
            ' with "Invalid date format".
            Assert.StartsWith("Invalid date format", MessageShown(Sub() Raise(Box, "OnValidating", New CancelEventArgs)))

            Box.DateValue = #3/4/2020#
            ' ShowCalendar opens a modal DateSelectionForm preset to the control's date. Changing
            ' its DateValue and clicking its accept button writes the chosen date back to the
            ' control.
            WithModal(Sub() Box.ShowCalendar(), Sub(Calendar)
                                                     Assert.Equal(#3/4/2020#, DirectCast(Calendar, DateSelectionForm).DateValue)
                                                     DirectCast(Calendar, DateSelectionForm).DateValue = #2/1/2021#
                                                     Calendar.AcceptButton.PerformClick()
                                                 End Sub)
            Assert.Equal(#2/1/2021#, Box.DateValue)

            ' A typed future date opens the calendar on today, the latest date it allows.
            Dim Opened As Date
            ' The text is written month first, like the date literals, and three days ahead lies
            ' past the latest allowed date.
            Box.Text = Format(Today.AddDays(3), "MM/dd/yyyy")
            WithModal(Sub() Box.ShowCalendar(), Sub(Calendar)
                                                     Opened = DirectCast(Calendar, DateSelectionForm).DateValue
                                                     Calendar.Close()
                                                 End Sub)
            Assert.Equal(Today, Opened)
        End Using
    End Sub

    <Fact>
    Public Sub DateControlKeepsMonthFirstUnderDayFirstCulture()
        Dim Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' en-GB reads dates day first, so 3/4/2020 could be taken as 3 April, and 3/13/2020 would
        ' need a thirteenth month. Both values must still come back unchanged.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-GB")
        Try
            Dim Box As New RequiredDateControl
            For Each Value As Date In {#3/4/2020#, #3/13/2020#}
                Box.DateValue = Value
                Assert.Equal(Value, Box.DateValue)
            Next
        Finally
            ' Restoring the culture in Finally keeps later tests on this thread off en-GB even
            ' when an assertion fails.
            Threading.Thread.CurrentThread.CurrentCulture = Culture
        End Try
    End Sub

    <Fact>
    Public Sub CodeListsLoadAndMatch()
        Dim Combo As New RequiredComboboxControl, List As New RequiredListboxControl
        Using TestForm As Form = Shown(Combo, List)
            ' Box is typed as Object so the same calls bind late to either control type.
            For Each Box As Object In New Object() {Combo, List}
                Dim Index As Integer
                Dim Match As CommonCodeClass.MatchTypeEnum
                ' Entries are split on "|", and each entry's code and description on two spaces,
                ' giving three items.
                Box.CodeListLoad("A1  Asthma|B2  Bronchitis|B22  Burn", "|", "  ")
                Assert.Equal(3, Box.Items.Count)
                ' Code matching ignores case, so "b22" matches B22 exactly at index 2. "B" only
                ' begins codes, so it gives a partial match at the first such item, index 1.
                Box.CodeMatchSelect("b22", Index, Match, -1)
                Assert.Equal({2, CommonCodeClass.MatchTypeEnum.Exact}, {Index, Match})
                Box.CodeMatchSelect("B", Index, Match, -1)
                Assert.Equal({1, CommonCodeClass.MatchTypeEnum.Partial}, {Index, Match})
                ' With 0 instead of -1 as the last argument, the same prefix is expected to give
                ' index 0 and no match.
                Box.CodeMatchSelect("B", Index, Match, 0)
                Assert.Equal({0, CommonCodeClass.MatchTypeEnum.None}, {Index, Match})
                ' The description "burn" is found at index 2 only when the optional flag is True;
                ' without the flag the index is -1.
                Box.DescriptionMatchSelect("burn", Index, Match, True)
                Assert.Equal(2, Index)
                Box.DescriptionMatchSelect("burn", Index, Match)
                Assert.Equal(-1, Index)
                ' Whole values are matched in the form code, " - ", description.
                Box.ValueMatchSelect("A1 - Asthma", Index, Match)
                Assert.Equal({0, CommonCodeClass.MatchTypeEnum.Exact}, {Index, Match})
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Records are split by vbCr and fields by "|". The first record is the header row, with the
    ''' corner cell as its first field. Each data row starts with an empty row-header field, so this
    ''' gives two data rows and two data columns.
    ''' </summary>
    Private Const GRID_DATA As String = "Visits|Name|Age" & vbCr & "|Ann|30" & vbCr & "|Bob|25"

    Private Shared Function ParsedGrid() As RequiredGridControl
        Dim Grid As New RequiredGridControl With {.Size = New Size(300, 200)}
        Grid.GridDataParse(GRID_DATA, vbCr, "|", True)
        Return Grid
    End Function

    <Fact>
    Public Sub GridDataRoundTrips()
        Dim Grid As RequiredGridControl = ParsedGrid()
        ' Rows and Cols count only data rows and columns, and cells are addressed row then column
        ' from 1, so Bob is at (2,1). Writing the data out reproduces the parsed string exactly.
        Assert.Equal({2, 2}, {Grid.Rows, Grid.Cols})
        Assert.Equal("Bob", Grid.CellText(2, 1))
        Assert.Equal(GRID_DATA, Grid.GridDataString(vbCr, "|"))

        ' With these header and cell formats, each field carries formatting text after its value.
        ' The test expects a header FillWeight of 25, a checked checkbox at (1,2), spans of 2 rows
        ' and 12 columns, and an unchanged round trip.
        Grid.HeaderFormat = RequiredGridControl.MedicsHeaderFormatEnum.Header5
        Grid.CellFormat = RequiredGridControl.MedicsCellFormatEnum.Control7
        Dim Formatted As String = "|NameQ@125|OkQ@110" & vbCr & "|Ann2100Q@0|11C04Q@0"
        Grid.GridDataParse(Formatted, vbCr, "|", True)
        Assert.Equal(25, DirectCast(Grid.CellData(0, 1), MedicsCellColumnHeaderClass).FillWeight)
        Assert.True(DirectCast(Grid.CellData(1, 2), MedicsCellCheckboxClass).Checked)
        Assert.Equal({2, 12}, {Grid.CellData(1, 1).SpanRows, Grid.CellData(1, 2).SpanColumns})
        Assert.Equal(Formatted, Grid.GridDataString(vbCr, "|"))
    End Sub

    <Fact>
    Public Sub GridRequiredCellsMustBeEntered()
        Dim Grid As RequiredGridControl = ParsedGrid()
        ' Marking a cell required has no effect until RequiredEnabled is set. After that, the
        ' empty cell keeps RequiredEntered False until it gets text.
        Grid.CellRequired(1, 2) = True
        Grid.CellText(1, 2) = ""
        Assert.True(Grid.RequiredEntered())
        Grid.RequiredEnabled = True
        Assert.False(Grid.RequiredEntered())
        Grid.CellText(1, 2) = "31"
        Assert.True(Grid.RequiredEntered())
    End Sub

    <Fact>
    Public Sub GridRowsAddDeleteFindAndSort()
        Dim Grid As RequiredGridControl = ParsedGrid()
        ' DataRowAdd returns the new row's index; this row is given the key "K3".
        Assert.Equal(3, Grid.DataRowAdd({"Cy", "40"}, "K3"))
        ' The delimited record is split on "|". The test expects it to become row 4 with "Dee",
        ' its second field, as key.
        Assert.Equal(4, Grid.DataRowAdd("x|Dee|41", "|", 1, True))
        ' Key lookup ignores case and the leading space, selects the row it finds, and returns -1
        ' for an unknown key.
        Assert.Equal(4, Grid.RowKeyIndexSelect(" dee"))
        Assert.Equal(4, Grid.RowFirstSelectedIndex)
        Assert.Equal(-1, Grid.RowKeyIndexSelect("none"))

        ' Deleting returns False for an index past the last row. Removing row 1 moves the rest up,
        ' so Bob becomes row 1 and the K3 row becomes row 2.
        Assert.True(Grid.DataRowDelete(1))
        Assert.False(Grid.DataRowDelete(9))
        Assert.Equal({3, 2}, {Grid.Rows, Grid.RowKeyIndex("K3")})
        Assert.Equal("Bob", Grid.CellText(1, 1))

        ' Sorting column 1 with False orders it descending, and keys move with their rows, so
        ' "Dee" now maps to row 1.
        Grid.Sort(1, False)
        Assert.Equal({"Dee", "Cy", "Bob"}, {Grid.CellText(1, 1), Grid.CellText(2, 1), Grid.CellText(3, 1)})
        Assert.Equal(1, Grid.RowKeyIndex("Dee"))
    End Sub

    <Fact>
    Public Sub GridRowsAddedByCountAreUsable()
        ' Each step meets a row whose cells were never made.
        Dim Grid As RequiredGridControl = ParsedGrid()
        Grid.RequiredEnabled = True
        ' Raising Rows to 3 adds a row without cells, and sorting column 1 must place its empty
        ' text before Ann.
        Grid.Rows = 3
        Grid.Sort(1)
        Assert.Equal({"", "Ann"}, {Grid.CellText(1, 1), Grid.CellText(2, 1)})
        Grid.Rows = 4
        ' DisplayRefresh, RequiredEntered and GridDataString must each cope with such rows.
        ' RequiredEntered stays True because no cell is marked required.
        Grid.DisplayRefresh(4, 4)
        Grid.Rows = 5
        Assert.True(Grid.RequiredEntered())
        Grid.Rows = 6
        ' Each cell-less row is written as "||": an empty row-header field and two empty cells,
        ' kept in its place after the sort.
        Assert.Equal("Visits|Name|Age" & vbCr & "||" & vbCr & "|Ann|30" & vbCr & "|Bob|25" & vbCr & "||" & vbCr & "||" & vbCr & "||", Grid.GridDataString(vbCr, "|"))
    End Sub

    <Fact>
    Public Sub GridSelectsAnyDataRow()
        Dim Grid As RequiredGridControl = ParsedGrid()
        Grid.SelectRow(1)
        ' Rows is also the index of the last data row. The second selection replaces the first, so
        ' the first selected index is 2.
        Grid.SelectRow(Grid.Rows)
        Assert.Equal(2, Grid.RowFirstSelectedIndex)
    End Sub

    <Fact>
    Public Sub GridHighlightFollowsCurrentRow()
        Dim Grid As RequiredGridControl = ParsedGrid()
        Using TestForm As Form = Shown(Grid)
            ' With row highlighting, HighlightSet(2) marks every cell in row 2. HighlightMoveUp
            ' swaps that row with the one above, and the highlight moves with it, so Bob becomes
            ' row 1 and stays highlighted.
            Grid.HighlightType = RequiredGridControl.HighlightTypeEnum.Row
            Grid.HighlightSet(2)
            Assert.True(Grid.CellHighlighted(2, 2))
            Assert.False(Grid.CellHighlighted(1, 1))
            Grid.HighlightMoveUp()
            Assert.Equal({"Bob", "Ann"}, {Grid.CellText(1, 1), Grid.CellText(2, 1)})
            Assert.Equal({True, False}, {Grid.CellHighlighted(1, 1), Grid.CellHighlighted(2, 1)})
        End Using
    End Sub

    <Fact>
    Public Sub GridEditReachesData()
        Dim Grid As RequiredGridControl = ParsedGrid()
        Using TestForm As Form = Shown(Grid)
            ' A key typed on the grid while a cell has focus opens exactly one TextBox editor as a
            ' child of the grid. Enter in the editor commits its text to the cell data, so Bob's
            ' age changes from 25 to 26.
            Grid.Cell(2, 2).SetFocus()
            Raise(Grid, "OnKeyPress", New KeyPressEventArgs("2"c))
            Dim Editor As TextBox = Grid.Controls.OfType(Of TextBox)().Single()
            Editor.Text = "26"
            Raise(Editor, "OnKeyDown", New KeyEventArgs(Keys.Enter))
            Assert.Equal("Visits|Name|Age" & vbCr & "|Ann|30" & vbCr & "|Bob|26", Grid.GridDataString(vbCr, "|"))
        End Using
    End Sub

    <Fact>
    Public Sub GridShownPaintsItsCells()
        Dim Grid As RequiredGridControl = ParsedGrid()
        Dim Displayed As New List(Of Point)
        ' Each CellDisplayed event is recorded with the column as X and the row as Y.
        AddHandler Grid.CellDisplayed, Sub(Sender, e) Displayed.Add(New Point(e.Col, e.Row))
        Grid.RequiredEnabled = True
        Grid.CellRequired(2, 2) = True
        Grid.CellText(2, 2) = ""
        ' Drawing into a bitmap runs the grid's painting. This must raise CellDisplayed for column
        ' 1 of row 2 and fill the empty required cell (2,2) with Color.Aqua.
        Using TestForm As Form = Shown(Grid), Picture As New Bitmap(Grid.Width, Grid.Height)
            Grid.DrawToBitmap(Picture, New Rectangle(Point.Empty, Grid.Size))
            Assert.Contains(New Point(1, 2), Displayed)
            Dim Bounds As Rectangle = Grid.Cell(2, 2).Bounds
            ' Pixels are sampled 3 pixels inside each cell's top-left corner. The name cell (2,1)
            ' in the same row is not required and stays white.
            Assert.Equal(Color.Aqua.ToArgb(), Picture.GetPixel(Bounds.X + 3, Bounds.Y + 3).ToArgb())
            Assert.Equal(Color.White.ToArgb(), Picture.GetPixel(Grid.Cell(2, 1).Bounds.X + 3, Bounds.Y + 3).ToArgb())
        End Using
    End Sub
End Class
