Imports DbGridEx

''' <summary>
''' Button cells, CellFocus, moving between editable cells, rows out of view, DoubleClick on Enter
''' and RowChange.
''' </summary>
Public Class NavigationTests

    <Fact>
    Public Sub AButtonCellShowsItsCaptionAndAPressRaisesButtonClick()
        Dim F As Form = OpenGrid(Sub(G)
                                     G.Grid.Column.Add("name", "名前", ColumnType.StringType, 100, 10)
                                     G.Grid.Column.Add("btn", "操作", ColumnType.ButtonType, 100, 10)
                                 End Sub)
        Dim Clicks As New List(Of String)
        AddHandler Grid(F).ButtonClick, Sub(C, G, R) Clicks.Add(C & " " & G & " " & R)
        Try
            For Line = 0 To 1
                Grid(F).Record.AddNew()
                Grid(F).Record.AddData("btn", "押す" & Line)
                Grid(F).Record.AddUpdate(LineEditMode.NewLine)
            Next
            MoveTo(F, "btn", 1)
            Dim Button As Control = Part(F, "_Button")
            Assert.Equal("押す1", Button.Text)
            Dim Cell As Rectangle = Button.Bounds
            ' Both presses raise ButtonClick with column btn and 1, 1: first on the button itself,
            ' then on the cell where it is still drawn after the cursor has moved off.
            Click(Button, 5, 5)
            MoveTo(F, "name", 1)
            ' Off the cursor, the button cell is still drawn with its caption in ControlText.
            Assert.Contains(SystemColors.ControlText.ToArgb(), ScreenColors(Grid(F), Cell))
            Click(Grid(F), Cell.X + Cell.Width \ 2, Cell.Y + Cell.Height \ 2)
            Assert.Equal({"btn 1 1", "btn 1 1"}, Clicks)
        Finally
            F.Close()
        End Try
    End Sub

    <Fact>
    Public Sub CellFocusEnterAndLastCellFollowTheEditableCells()
        Dim F As Global.Sample.Form1 = Open()
        Dim Events As New List(Of String)
        AddHandler Grid(F).AddressChange, Sub(C, G, R) Events.Add("AddressChange " & C & " " & G)
        AddHandler Grid(F).LastCell, Sub(C, G, R) Events.Add("LastCell " & C & " " & G)
        AddHandler Grid(F).RowChange, Sub(G) Events.Add("RowChange " & G)
        Try
            ' With kamoku read-only, CellFocus puts the cursor on gakunen 0. Two Enters then go to
            ' kyouka and then tani, skipping kamoku.
            Grid(F).Grid.Column.EditMode("kamoku", CellEdit.ReadOnlyMode)
            Assert.True(Grid(F).CellFocus())
            Pump(250)
            Keys(Enter)
            Keys(Enter)
            MoveTo(F, "memo", 10)
            Keys(Enter)
            MoveTo(F, "tani", 10)
            Keys(Enter)
            MoveTo(F, "memo", 10)
            Keys(Enter, Left)
            Assert.Equal({"AddressChange gakunen 0", "AddressChange kyouka 0", "AddressChange tani 0",
                          "AddressChange memo 10", "RowChange 10", "LastCell memo 10",
                          "AddressChange tani 10", "AddressChange sentaku 10",
                          "AddressChange memo 10", "LastCell memo 10", "AddressChange sentaku 10"},
                         Events.Where(Function(E) E <> "RowChange 0"))
        Finally
            F.Close()
        End Try
    End Sub

    <Fact>
    Public Sub RowsOutOfViewAreDrawnAndEditedWhereTheGridShowsThem()
        Dim F As Global.Sample.Form1 = Open()
        Dim View As DataGridView = CType(Part(F, "_DGV"), DataGridView)
        Dim Editor As Control = Part(F, "_TextE")
        ' The row that the grid shows at a point of the grid control, by its own hit test.
        Dim RowAt = Function(X As Integer, Y As Integer) View.HitTest(X - View.Left, Y - View.Top).RowIndex
        Try
            MoveTo(F, "kamoku", 0)
            Dim Cell As Rectangle = Editor.Bounds
            Dim Bar As VScrollBar = View.Controls.OfType(Of VScrollBar)().First()
            ' Two presses near the foot of the scroll bar bring the first row shown to 2, and the
            ' cell at the editor's former place now shows row 2.
            Click(Bar, Bar.Width \ 2, Bar.Height - 5)
            Click(Bar, Bar.Width \ 2, Bar.Height - 5)
            Assert.Equal(2, View.FirstDisplayedScrollingRowIndex)
            Assert.Equal(2, RowAt(Cell.X, Cell.Y))
            ' A press on the third row shown edits that row's record, and Down past the rows shown
            ' scrolls as far as the grid goes, with the editor on the current record.
            Click(Grid(F), Cell.X + 5, Cell.Y + View.Rows(0).Height * 2 + 5)
            ' Checks that the row is current, that the editor stands over it showing its kamoku,
            ' and that the first cell's place still shows the first row displayed.
            Dim EditsLine = Sub(Line As Integer)
                                Assert.Equal(Line, View.CurrentCellAddress.Y)
                                Assert.Equal(Line, RowAt(Editor.Left + 5, Editor.Top + 5))
                                Assert.Equal(View.Item("kamoku", Line).Value, Editor.Text)
                                Assert.Equal(View.FirstDisplayedScrollingRowIndex, RowAt(Cell.X, Cell.Y))
                            End Sub
            EditsLine(4)
            Keys(Down, Down, Down, Down)
            EditsLine(8)
            ' データ登録 again empties the grid, which goes back to its first row without a scroll.
            Press(F, "Button1")
            Assert.Equal(View.FirstDisplayedScrollingRowIndex, RowAt(Cell.X, Cell.Y))
            ' CurrentGrid.RowMove has scrolled both by the time it returns.
            Grid(F).CurrentGrid.RowMove(8)
            Assert.Equal(View.FirstDisplayedScrollingRowIndex, RowAt(Cell.X, Cell.Y))
        Finally
            F.Close()
        End Try
    End Sub

    <Fact>
    Public Sub APressOnARecordCutOffAtTheBottomEditsThatRecord()
        Dim F As Global.Sample.Form1 = Open()
        Dim View As DataGridView = CType(Part(F, "_DGV"), DataGridView)
        Try
            Dim Cell As Rectangle = CellArea(F, "kamoku", 0)
            ' Six records are shown whole; the seventh, 書道, only in part.
            Assert.Equal(6, View.DisplayedRowCount(False))
            ' Row 6 is the row that is cut off. Typing there changes record 6 and leaves record 7,
            ' 音楽, as it was.
            Click(Grid(F), Cell.X + 5, Cell.Y + View.Rows(0).Height * 6 + 5)
            Type("zz")
            Keys(Enter)
            Assert.Equal("zz", Grid(F).Record.Value("kamoku", 6))
            Assert.Equal("音楽", Grid(F).Record.Value("kamoku", 7))
        Finally
            F.Close()
        End Try
    End Sub

    <Fact>
    Public Sub EnterRaisesDoubleClickWhenEveryColumnIsReadOnly()
        Dim F As Form = OpenGrid(Sub(G)
                                     G.Grid.Column.Add("name", "名前", ColumnType.StringType, 100, 10, CellEdit.ReadOnlyMode)
                                     G.Grid.Column.Add("code", "コード", ColumnType.LongType, 100, 10, CellEdit.ReadOnlyMode)
                                     ' With every column read-only and ReadOnlyFocus off, Enter in
                                     ' DoubleClickMode raises DoubleClick for the cell instead of
                                     ' moving.
                                     G.Grid.ReadOnlyFocus = False
                                     G.EnterKeyType = EnterKey.DoubleClickMode
                                 End Sub)
        Dim Clicks As New List(Of String)
        AddHandler Grid(F).DoubleClick, Sub(C, G, R, L, Rb) Clicks.Add(C & " " & G)
        Try
            For Line = 0 To 1
                Grid(F).Record.AddNew()
                Grid(F).Record.AddUpdate(LineEditMode.NewLine)
            Next
            ' Either CellFocus fails or the editor stays hidden.
            Assert.False(Grid(F).CellFocus() And Part(F, "_TextE").Visible)
            MoveTo(F, "code", 1)
            Keys(Enter)
            Assert.Equal({"code 1"}, Clicks)
        Finally
            F.Close()
        End Try
    End Sub
End Class
