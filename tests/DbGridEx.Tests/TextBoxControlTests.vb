''' <summary>
''' Text and number cells of the sample: 科目 (kamoku, text) and 単位 (tani, number).
''' </summary>
Public Class TextBoxControlTests
    Inherits SampleFormTest

    <Fact>
    Public Sub AnEditIsStoredAndMarksTheRow()
        ' The editor _TextE opens holding the cell's stored text.
        MoveTo(F, "kamoku", 0)
        Assert.Equal("現代文", Part(F, "_TextE").Text)
        Type("koten")
        Keys(Enter)
        ' The first AddressChange comes from MoveTo. Enter then ends the edit and moves the cursor
        ' right to tani on the same line.
        Assert.Equal({"AddressChange kamoku 0", "CellEndEdit kamoku 0", "AddressChange tani 0"}, EventsOf("AddressChange", "CellEndEdit"))
        ' Distinct lets CellValueChange come any number of times, as long as it is only for kamoku
        ' 0.
        Assert.Equal({"CellValueChange kamoku 0"}, EventsOf("CellValueChange").Distinct())
        Assert.Equal("koten", Grid(F).Record.Value("kamoku", 0))
        ' An edited NewLine record becomes NewEdit.
        Assert.Equal(Global.DbGridEx.LineEditMode.NewEdit, Grid(F).Record.Status(0))
        Assert.True(Grid(F).Status.Changed(0))
        Assert.False(Grid(F).Status.Changed(1))
    End Sub

    <Fact>
    Public Sub EnterTabAndArrowsMoveTheCursorWithOneCellEndEdit()
        MoveTo(F, "kamoku", 0)
        Type("x")
        Keys(Tab)
        Keys(Down)
        Keys(Up)
        Keys(Left)
        Keys(Enter)
        ' Only Tab ends an edit. Down, Up and Left then move the cursor, and the final Enter on
        ' kamoku 0 moves to tani without a second CellEndEdit, since nothing was typed.
        Assert.Equal({"AddressChange kamoku 0", "CellEndEdit kamoku 0", "AddressChange tani 0", "AddressChange tani 1",
                      "AddressChange tani 0", "AddressChange kamoku 0", "AddressChange tani 0"},
                     EventsOf("AddressChange", "CellEndEdit"))
        Assert.Equal("x", Grid(F).Record.Value("kamoku", 0))
        Assert.Equal(5L, Grid(F).Record.Value("tani", 0))
    End Sub

    <Fact>
    Public Sub EveryLetterTypedAfterACaretKeyIsKept()
        MoveTo(F, "kamoku", 0)
        ' End puts the caret after 現代文, so the typed letters are appended to it.
        Keys([End])
        Type("abc")
        Keys(Enter)
        Assert.Equal("現代文abc", Grid(F).Record.Value("kamoku", 0))
    End Sub

    <Fact>
    Public Sub LeavingTheGridEndsTheEditOfTheEditedCell()
        ' Sorted so, display line 1 holds record 4.
        Grid(F).Grid.Sort = "tani DESC, kyouka DESC"
        Dim Ends As New List(Of String)
        ' Rc is the record number, so this handler checks the display line against the record
        ' behind it.
        AddHandler Grid(F).CellEndEdit, Sub(C, G, Rc) Ends.Add(C & " " & G & " " & Rc)
        MoveTo(F, "kamoku", 0)
        MoveTo(F, "tani", 1)
        Type("7")
        ClickOutside()
        ' There is one end only, for the typed cell, even though kamoku 0 was visited first
        ' without typing.
        Assert.Equal({"tani 1 4"}, Ends)
        Assert.Equal(7L, Grid(F).Record.Value("tani", 4))
    End Sub

    <Fact>
    Public Sub ALockedRowAndAReadOnlyColumnKeepTheirValue()
        Grid(F).Record.Lock(0, True)
        MoveTo(F, "kamoku", 0)
        Type("zz")
        Keys(Enter)
        Grid(F).Grid.Column.EditMode("kamoku", Global.DbGridEx.CellEdit.ReadOnlyMode)
        MoveTo(F, "kamoku", 1)
        Type("zz")
        Keys(Enter)
        Assert.Equal("現代文", Grid(F).Record.Value("kamoku", 0))
        Assert.Equal("数学Ⅰ", Grid(F).Record.Value("kamoku", 1))
        ' Neither the locked row nor the read-only column stores the typed text or marks a change.
        Assert.False(Grid(F).Status.Changed(0) Or Grid(F).Status.Changed(1))
    End Sub

    <Fact>
    Public Sub BackSpaceAndDeleteTakeOnlyTheSelection()
        MoveTo(F, "kamoku", 0)
        Dim Box As TextBox = CType(Part(F, "_TextE"), TextBox)
        ' This selects 代, the middle character of 現代文.
        Box.Select(1, 1)
        Keys(BackSpace)
        Assert.Equal("現文", Box.Text)
        Box.Select(0, 1)
        Keys(Delete)
        Assert.Equal("文", Box.Text)
    End Sub

    <Fact>
    Public Sub AnEraKeyFillsBothEraSlotsAndABadDateIsNotStored()
        ' This builds a standalone grid with two date-time columns and a date column; hi and wa
        ' take era formats.
        Dim D As Form = OpenGrid(Sub(G)
                                     G.Grid.Column.Add("hi", "日付", Global.DbGridEx.ColumnType.DateType, 120, 20)
                                     G.Grid.Column.Add("ji", "日時", Global.DbGridEx.ColumnType.DateTimeType, 200, 20)
                                     G.Grid.Column.Add("wa", "和暦", Global.DbGridEx.ColumnType.DateTimeType, 200, 20)
                                     G.Grid.Column.Format("hi", "(g)e/m/d")
                                     G.Grid.Column.Format("wa", "ge/m/d h:n:s")
                                 End Sub)
        Try
            With Grid(D).Record
                .AddNew()
                .AddData("hi", "1990/01/05")
                .AddData("ji", "2020/01/05 10:20:30")
                .AddData("wa", "2020/01/05 10:20:30")
                .AddUpdate(Global.DbGridEx.LineEditMode.NewLine)
            End With
            Dim Box As TextBox = CType(Part(D, "_TextE"), TextBox)
            MoveTo(D, "hi", 0)
            ' The caret on the first era slot, after the literal "(".
            Box.Select(1, 0)
            Keys(AscW("s"c))
            ' One s key fills the two-character era 昭和, and the year digits 02 are kept.
            Assert.Equal("(昭和)02/01/05", Box.Text)
            Keys(Enter)
            ' Month 13 makes no date, with or without an era; the cells keep their values.
            For Each Name As String In {"ji", "wa"}
                MoveTo(D, Name, 0)
                ' The caret goes after the first "/", so the typed 13 lands on the month digits.
                Box.Select(Box.Text.IndexOf("/") + 1, 0)
                Type("13")
                Keys(Enter)
            Next
            Assert.Equal(Global.DbGridEx.Message.ErrorCodes.No_Error, Grid(D).ErrorCode)
            Assert.Equal({"2020/01/05 10:20:30", "2020/01/05 10:20:30"}, {Grid(D).Record.Value("ji", 0), Grid(D).Record.Value("wa", 0)})
        Finally
            D.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ANumberTakesDigitsOnlyAndNothingOverValueMax()
        MoveTo(F, "tani", 0)
        Type("a1")
        Keys(Enter)
        ' The letter a is dropped and only the 1 is stored, as a Long.
        Assert.Equal(1L, Grid(F).Record.Value("tani", 0))
        Grid(F).Grid.Column.ValueMax("tani", 10)
        MoveTo(F, "tani", 1)
        Type("99")
        ' 99 is over the ValueMax of 10, so one message box appears and record 1 keeps its
        ' registered 4.
        Assert.Single(MessageBoxes(Sub() Keys(Enter)))
        Assert.Equal(4L, Grid(F).Record.Value("tani", 1))
        ' The cursor stays on the cell the message left it on, and Enter moves on from there.
        Keys(Enter)
        Assert.Equal("AddressChange memo 1", EventsOf("AddressChange").Last())
        ' Emptied, a number reads as 0, under ValueMin; left with Tab, which moves the focus too.
        Grid(F).Grid.Column.ValueMin("tani", 1)
        MoveTo(F, "tani", 2)
        Keys(BackSpace)
        Assert.Single(MessageBoxes(Sub() Keys(Tab)))
        ' The emptied cell reads 0, which is under the ValueMin of 1, so record 2 keeps its
        ' registered 3.
        Assert.Equal(3L, Grid(F).Record.Value("tani", 2))
        Keys(Enter)
        Assert.Equal("AddressChange memo 2", EventsOf("AddressChange").Last())
    End Sub
End Class
