Imports DbGridEx

''' <summary>
''' Defining and creating a grid: Init, Column.Add and its setters, Line and Header.Line, the combo
''' settings and CreateGrid, with their error paths.
''' </summary>
Public Class GridDefineTests

    ''' <summary>
    ''' A grid of the test with one column of each text kind, as Form1 sets up its own.
    ''' </summary>
    Private Shared Function OpenTextKinds(ByVal Setup As Action(Of Global.DbGridEx.DbGridEx)) As Form
        ' Setup runs only after the four columns are added, so the settings it makes can name
        ' them. A setting on a name that has not been added fails with Column_NameError, as the
        ' error theory below expects.
        Return OpenGrid(Sub(G)
                            With G.Grid.Column
                                .Add("name", "名前", ColumnType.StringType, 100, 10)
                                .Add("code", "コード", ColumnType.LongType, 100, 10)
                                .Add("price", "単価", ColumnType.DecimalType, 100, 10)
                                .Add("hi", "日付", ColumnType.DateType, 120, 10)
                            End With
                            Setup(G)
                        End Sub)
    End Function

    <Fact>
    Public Sub CreateGridPlacesTheCellsByLineAndSizesTheControlToTheGrid()
        Dim F As Global.Sample.Form1 = Open()
        Try
            ' Form1: magnification 1.25, row headers 20, lines of 20; gakunen, kyouka and kamoku
            ' (70, 80, 150 wide) on line 0, tani and sentaku on line 1.
            MoveTo(F, "gakunen", 0)
            Assert.Equal(New Rectangle(26, 51, 86, 24), Part(F, "_ComboL").Bounds)
            MoveTo(F, "kamoku", 1)
            ' kamoku starts at x 213. That is 26 plus gakunen's 87 (70 × 1.25, cut down) plus
            ' kyouka's 100 (80 × 1.25).
            Assert.Equal(New Rectangle(213, 102, 187, 24), Part(F, "_TextF").Bounds)
            MoveTo(F, "tani", 0)
            Assert.Equal(New Rectangle(26, 76, 74, 24), Part(F, "_TextF").Bounds)
            ' The header 単位 sits over tani on the second header line.
            Assert.Contains(SystemColors.WindowText.ToArgb(), ScreenColors(Grid(F), New Rectangle(26, 26, 74, 24)))
            ' CreateGrid fits the control to the grid it built, so the width comes under 580 and
            ' the inner view _DGV takes the same width.
            Assert.True(Grid(F).Width < 580)
            Assert.Equal(Grid(F).Width, Part(F, "_DGV").Width)
        Finally
            F.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ColumnSettingsShapeWhatTheEditorShows()
        ' Each setting shows in the editor text. Comma groups 1234567 by thousands, and Digit 2
        ' pads 12.5 to 12.50. The y/m/d format gives a four-digit year and a two-digit month and
        ' day.
        Dim F As Form = OpenTextKinds(Sub(G)
                                          With G.Grid.Column
                                              .Comma("code", True)
                                              .Digit("price", 2)
                                              .Format("hi", "y年m月d日")
                                              .NullChar("hi", "*")
                                              .IME("name", IMEtype.Hiragana)
                                              .CellPosition("name", DispPosition.MidRight)
                                          End With
                                      End Sub)
        Try
            With Grid(F).Record
                .AddNew()
                .AddData("name", "あ")
                .AddData("code", 1234567)
                .AddData("price", 12.5D)
                .AddData("hi", "2020/01/05")
                .AddUpdate(LineEditMode.NewLine)
                ' The second record gets no data, so its hi is null and shows the NullChar in
                ' every digit place of the format.
                .AddNew()
                .AddUpdate(LineEditMode.NewLine)
            End With
            Dim Shown As New List(Of String)
            For Each Name In {"code", "price", "hi"}
                MoveTo(F, Name, 0)
                Shown.Add(Part(F, "_TextE").Text)
            Next
            MoveTo(F, "hi", 1)
            Shown.Add(Part(F, "_TextE").Text)
            Assert.Equal({"1,234,567", "12.50", "2020年01月05日", "****年**月**日"}, Shown)
            MoveTo(F, "name", 0)
            ' The IME setting on name reaches the editor's ImeMode once the cursor is on that
            ' column.
            Assert.Equal(ImeMode.Hiragana, Part(F, "_TextE").ImeMode)
        Finally
            F.Close()
        End Try
    End Sub

    <Fact>
    Public Sub EditModeAndTabStopDecideWhichCellsTheCursorStopsOn()
        Dim F As Form = OpenTextKinds(Sub(G)
                                          G.Grid.Column.EditMode("code", CellEdit.ReadOnlyMode)
                                          G.Grid.Column.TabStop("price", False)
                                      End Sub)
        Dim Address As New List(Of String)
        ' The first entry, name, comes from the MoveTo itself. Enter then skips code, which is
        ' read-only, and price, which is out of the tab order, and lands on hi.
        AddHandler Grid(F).AddressChange, Sub(C, G, R) Address.Add(C)
        Try
            With Grid(F).Record
                .AddNew()
                .AddUpdate(LineEditMode.NewLine)
            End With
            MoveTo(F, "name", 0)
            Keys(Enter)
            Assert.Equal({"name", "hi"}, Address)
        Finally
            F.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ComboSettingsGroupNullValueButtonModeAndItems()
        Dim F As Form = OpenGrid(Sub(G)
                                     With G.Grid.Column
                                         .Add("a", "A", ColumnType.DropDownList, 80, 10)
                                         .Add("b", "B", ColumnType.DropDownList, 80, 10)
                                         .Add("c", "C", ColumnType.DropDownList, 80, 10)
                                         ' Group 1 links a and b. Column a gets a blank null line
                                         ' whose value is 9, and c's button is set to raise
                                         ' ComboClick only.
                                         .Combo.Group("a", 1)
                                         .Combo.Group("b", 1)
                                         .Combo.NullLine("a", True)
                                         .Combo.NullValue("a", 9)
                                         .Combo.ButtonToGrid("c", ComboButtonMode.EventOnly)
                                     End With
                                 End Sub)
        Dim Clicks As New List(Of String)
        AddHandler Grid(F).ComboClick, Sub(C, G, R, L, Rb) Clicks.Add(C)
        Try
            With Grid(F).Grid.Column.Combo
                ' ItemsADD's last argument is the option a record takes when that item is picked,
                ' as the ComboOption check of 5 below shows. ItemADD gives no option.
                .ItemsADD("a", "One", 1, 0, 5)
                .ItemADD("a", 2, "Two")
                .ItemADD("c", 1, "Uno")
            End With
            With Grid(F).Record
                .AddNew()
                .AddData("a", 2)
                .AddFilter("a", 0)
                .AddFilter("b", 0)
                .AddFilter("c", 0)
                .AddUpdate(LineEditMode.NewLine)
            End With
            MoveTo(F, "a", 0)
            Keys(Down)
            Dim List As DataGridView = CType(Part(F, "_ComboG"), DataGridView)
            ' The null line comes first with empty text, then the items in the order they were
            ' added.
            Assert.Equal({"", "One", "Two"}, From Row As DataGridViewRow In List.Rows Select CStr(Row.Cells(0).Value))
            Dim Item As Rectangle = List.GetCellDisplayRectangle(0, 1, False)
            ' Row 1 of the list is One. Picking it stores its value as a Long, 1L, although it was
            ' added as an Integer.
            Click(List, Item.X + 5, Item.Y + Item.Height \ 2)
            Assert.Equal(1L, Grid(F).Record.Value("a", 0))
            Assert.Equal(5, Grid(F).Record.ComboOption("a", 0))
            Keys(Down)
            Item = List.GetCellDisplayRectangle(0, 0, False)
            ' Row 0 is the null line, so picking it stores the NullValue 9.
            Click(List, Item.X + 5, Item.Y + Item.Height \ 2)
            Assert.Equal(9L, Grid(F).Record.Value("a", 0))
            ' b is in a's group, so Enter goes on to c.
            Dim Address As New List(Of String)
            AddHandler Grid(F).AddressChange, Sub(C, G, R) Address.Add(C)
            Keys(Enter)
            Assert.Equal({"c"}, Address)
            Dim Button As Rectangle = Part(F, "_ComboB").Bounds
            ' A press on c's button in EventOnly mode raises ComboClick for c and leaves the list
            ' hidden.
            Click(Grid(F), Button.X + Button.Width \ 2, Button.Y + Button.Height \ 2)
            Assert.Equal({"c"}, Clicks)
            Assert.False(List.Visible)
            ' ItemClear drops a's items but not its null line, so the list is left with one row.
            Grid(F).Grid.Column.Combo.ItemClear("a")
            MoveTo(F, "a", 0)
            Keys(Down)
            Assert.Equal(1, List.RowCount)
        Finally
            F.Close()
        End Try
    End Sub

    <Theory>
    <InlineData(Message.ErrorCodes.Main_NotInit, "CreateGrid")>
    <InlineData(Message.ErrorCodes.Main_NoColumn, "CreateGrid")>
    <InlineData(Message.ErrorCodes.Main_NotInit, "Add")>
    <InlineData(Message.ErrorCodes.Column_NameDuplicat, "Add")>
    <InlineData(Message.ErrorCodes.Column_NameError, "EditMode")>
    <InlineData(Message.ErrorCodes.Design_LineRangeOver, "Line")>
    <InlineData(Message.ErrorCodes.Grid_NotCreateGrid, "ItemADD")>
    <InlineData(Message.ErrorCodes.Combo_NotDropDown, "ItemADD")>
    Public Sub ADefinitionErrorIsShownAndKeptInErrorCode(ByVal Expected As Message.ErrorCodes, ByVal Call_ As String)
        Dim Host As New Form
        Dim G As New Global.DbGridEx.DbGridEx
        Host.Controls.Add(G)
        Host.Show()
        Try
            ' Each case builds just enough of the grid to reach its error. Main_NotInit skips
            ' Init, Main_NoColumn adds no column, and Column_NameDuplicat adds name a second time.
            ' Column_NameError uses the misspelt nama. Grid_NotCreateGrid calls ItemADD before
            ' CreateGrid, and Combo_NotDropDown calls it after CreateGrid on a string column.
            If Expected <> Message.ErrorCodes.Main_NotInit Then
                G.Init(Host)
                If Expected <> Message.ErrorCodes.Main_NoColumn Then G.Grid.Column.Add("name", "名前", ColumnType.StringType, 100, 10)
                If Expected = Message.ErrorCodes.Combo_NotDropDown Then G.CreateGrid()
            End If
            Dim Boxes = MessageBoxes(Sub()
                                         Select Case Call_
                                             Case "CreateGrid" : G.CreateGrid()
                                             Case "Add" : G.Grid.Column.Add("name", "名前", ColumnType.StringType, 100, 10)
                                             Case "EditMode" : G.Grid.Column.EditMode("nama", CellEdit.ReadOnlyMode)
                                             Case "Line" : G.Grid.Column.Line("name", 0, 1)
                                             Case "ItemADD" : G.Grid.Column.Combo.ItemADD("name", 1, "One")
                                         End Select
                                     End Sub)
            ' Exactly one message box appears, with the caption DbGridEx エラー, and the same code
            ' can then be read from ErrorCode.
            Assert.Equal({"DbGridEx エラー"}, Boxes)
            Assert.Equal(Expected, G.ErrorCode)
        Finally
            Host.Close()
        End Try
    End Sub
End Class
