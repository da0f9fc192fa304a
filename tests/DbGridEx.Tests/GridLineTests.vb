Imports DbGridEx

''' <summary>
''' Grid calls by display line and CurrentGrid calls on the current row, on the sample's records.
''' Sorted by gakunen and kyouka, display line n is record n until the order changes.
''' </summary>
Public Class GridLineTests
    Inherits SampleFormTest

    ''' <summary>
    ''' Shorthand for the grid-level calls on the sample form F.
    ''' </summary>
    Private ReadOnly Property G As _Grid
        Get
            Return Grid(F).Grid
        End Get
    End Property

    <Fact>
    Public Sub SortAndFilterDecideTheDisplayLinesThatValueAndGetRecordNoUse()
        Assert.Equal(11, G.Count)
        G.Sort = "tani DESC, kyouka DESC"
        Assert.Equal(0, G.GetRecordNo(0))
        Assert.Equal("英語Ⅰ", G.Value("kamoku", 1))
        Assert.Equal(4, G.GetRecordNo(1))
        ' Only four records have tani 3. In display order they are records 10, 5, 3 and 2.
        G.Filter = "tani = 3"
        Assert.Equal(4, G.Count)
        Assert.Equal({10, 5, 3, 2}, Enumerable.Range(0, 4).Select(Function(L) G.GetRecordNo(L)).ToArray())
        Assert.Equal(3L, G.Value("tani", 3, 6))
        Assert.Equal(6L, Grid(F).Record.Value("tani", 2))
        Assert.Equal(3, G.Count)
        G.Filter = ""
        Assert.Equal(11, G.Count)
    End Sub

    <Fact>
    Public Sub CellMoveFindMoveAndMoveRecordNoPutTheCursorOnTheirCell()
        G.CellMove("kamoku", 2)
        ' Pump gives the form time to finish the move before the next call.
        Pump(250)
        G.FindMove("kamoku", " 地理 ", "tani")
        Pump(250)
        G.FindMove("kyouka", 7, "kamoku")
        Pump(250)
        Assert.True(G.MoveRecordNo(9, "kamoku"))
        Pump(250)
        Assert.Equal({"AddressChange kamoku 2", "AddressChange tani 3", "AddressChange kamoku 6", "AddressChange kamoku 9"}, EventsOf("AddressChange"))
        Assert.Equal(9, Grid(F).CurrentGrid.RowIndex)
    End Sub

    <Fact>
    Public Sub ValueChangeSwapsWithTheNextLineMarksBothAndIsRefusedOnALock()
        MoveTo(F, "kamoku", 1)
        Assert.True(G.ValueChange("kamoku", LineChange.DownLine))
        Assert.Equal({"化学", "数学Ⅰ"}, {G.Value("kamoku", 1), G.Value("kamoku", 2)})
        Assert.True(Grid(F).Status.Changed(1) And Grid(F).Status.Changed(2))
        Assert.Equal(LineEditMode.NewEdit, Grid(F).Record.Status(2))
        Assert.False(Grid(F).Status.Changed(3))
        Grid(F).Record.Lock(0, True)
        Pump(250)
        MoveTo(F, "kamoku", 1)
        Assert.False(G.ValueChange("kamoku", LineChange.UpLine))
        Assert.Equal("現代文", G.Value("kamoku", 0))
        MoveTo(F, "kamoku", 10)
        Assert.False(G.ValueChange("kamoku", LineChange.DownLine))
    End Sub

    <Fact>
    Public Sub ReadOnlyCellsTakeNoEditAndReportTheirFormerFlag()
        Assert.False(G.ReadOnlyMode("kamoku", 1, True))
        Assert.False(G.CellReadOnly("kamoku", 2, True))
        Assert.True(G.CellReadOnly("kamoku", 2, True))
        ' Without a value, these only read the flag.
        Assert.True(G.ReadOnlyMode("kamoku", 1))
        Assert.True(G.CellReadOnly("kamoku", 2))
        For Line = 1 To 2
            MoveTo(F, "kamoku", Line)
            Assert.True(G.CurrentReadOnly("kamoku"))
            Assert.True(CType(Part(F, "_TextE"), TextBox).ReadOnly)
            ' Typing into the read-only editor and pressing Enter leaves both values as they were.
            Type("zz")
            Keys(Enter)
        Next
        Assert.Equal({"数学Ⅰ", "化学"}, {G.Value("kamoku", 1), G.Value("kamoku", 2)})
        Assert.True(G.CellReadOnly("kamoku", 1) And G.CellReadOnly("kamoku", 2))
    End Sub

    <Fact>
    Public Sub CombosColoursAndChecksWorkByDisplayLine()
        G.Sort = "tani, kyouka DESC"
        ' Display line 0 is now 基礎家庭科 (record 9) and line 10 現代文 (record 0).
        Assert.Equal(9, G.GetRecordNo(0))
        Assert.Equal(1, G.ComboFilter("kyouka", 0, 2))
        Assert.Equal(2, G.ComboFilter("kyouka", 0))
        Assert.Equal(2, Grid(F).Record.ComboFilter("kyouka", 9))
        Assert.Equal(0, G.ComboOption("kyouka", 0, 4))
        Assert.Equal(4, G.ComboOption("kyouka", 0))
        Assert.Equal(4, Grid(F).Record.ComboOption("kyouka", 9))
        G.CellBackColor("kamoku", 0, Color.Lime)
        ' The area is taken before the cursor moves to tani, so the sampled kamoku cell shows its
        ' own back colour and not the editor.
        Dim Area As Rectangle = CellArea(F, "kamoku", 0)
        MoveTo(F, "tani", 0)
        Assert.Equal(Color.Lime.ToArgb(), ScreenColors(Grid(F), Area)(0))
        Assert.Equal(0, G.CheckNull("memo"))
        Grid(F).Record.Value("kamoku", 0, Nothing, True)
        ' Clearing record 0's kamoku makes its line, 10, the first with a null, so CheckNull and
        ' CheckChar both give 10. tani has no zero, which gives -1.
        Assert.Equal(10, G.CheckNull("kamoku"))
        Assert.True(G.IsNull("kamoku", 10))
        Assert.False(G.IsNull("kamoku", 0))
        Assert.False(G.IsDay("kamoku", 0))
        Assert.Equal(10, G.CheckChar("kamoku"))
        Assert.Equal(-1, G.CheckZero("tani"))
        Assert.Equal(1, G.CheckDuplicate("tani"))
        ' Across all lines, tani runs from 2 to 5.
        Assert.Equal(5L, G.MaxCode("tani"))
        Assert.Equal(2L, G.MinCode("tani"))
        Assert.True(G.Refresh())
    End Sub

    <Fact>
    Public Sub DeleteTakesTheCurrentLineOutOfTheGrid()
        MoveTo(F, "kamoku", 3)
        Assert.True(G.Delete())
        Pump(200)
        Assert.Equal(10, G.Count)
        Assert.Equal(LineEditMode.DeletedNewLine, Grid(F).Record.Status(3))
        Assert.Equal("英語Ⅰ", G.Value("kamoku", 3))
    End Sub

    <Fact>
    Public Sub CurrentGridWorksOnTheCurrentRow()
        Dim C As _CurrentGrid = Grid(F).CurrentGrid
        Assert.True(C.RowMove(4))
        Pump(100)
        Assert.Equal(4, C.RowIndex)
        Assert.Equal(4, C.RecordNo())
        Assert.Equal(Grid(F).Record.KeyCode(4), C.KeyCode())
        ' Value with a second argument stores it on the current record and returns the former
        ' text.
        Assert.Equal("英語Ⅰ", C.Value("kamoku", "英語Ⅱ"))
        Assert.Equal("英語Ⅱ", Grid(F).Record.Value("kamoku", 4))
        Assert.False(C.IsNull("kamoku"))
        Assert.False(C.IsDay("kamoku"))
        Assert.False(C.Changed())
        ' UpLine swaps tani between records 4 and 3, so they read 3 and 4 in the reverse order.
        Assert.True(C.ValueChange("tani", LineChange.UpLine))
        Pump(250)
        Assert.Equal({4L, 3L}, {Grid(F).Record.Value("tani", 3), Grid(F).Record.Value("tani", 4)})
        Assert.True(C.RowMove(2))
        Pump(100)
        ' EditSet marks the current line as edited, so its status becomes NewEdit.
        Assert.True(C.EditSet())
        Assert.Equal(LineEditMode.NewEdit, C.Status())
        Assert.False(C.ReadOnlyMode("kamoku", True))
        Assert.True(C.ReadOnlyMode("kamoku"))
        Assert.True(Grid(F).Grid.CellReadOnly("kamoku", 2, True))
        Assert.Equal(1, C.ComboFilter("kyouka", 3))
        Assert.Equal(3, C.ComboFilter("kyouka"))
        Assert.Equal(0, C.ComboOption("kyouka", 5))
        Assert.Equal(5, C.ComboOption("kyouka"))
        Assert.Equal({3, 5}, {Grid(F).Record.ComboFilter("kyouka", 2), Grid(F).Record.ComboOption("kyouka", 2)})
        ' Lock returns the former flag. Delete is refused while the line is locked and succeeds
        ' once it is unlocked.
        Assert.False(C.Lock(True))
        Assert.False(C.Delete())
        Assert.True(C.Lock(False))
        C.CellBackColor("kamoku", Color.Red)
        Assert.True(C.Delete())
        Assert.Equal(LineEditMode.DeletedNewLine, Grid(F).Record.Status(2))
        Assert.Equal(10, G.Count)
    End Sub
End Class
