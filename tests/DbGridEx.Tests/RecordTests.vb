Imports DbGridEx

''' <summary>
''' Loading records and reading them back through Record, on the sample's eleven records.
''' </summary>
Public Class RecordTests
    Inherits SampleFormTest

    <Fact>
    Public Sub AnAddedRecordIsStoredShownAndColoured()
        ' AddNew, AddData, AddFilter and the colour calls build one record, which AddUpdate stores
        ' with the status given. It becomes record 11, the twelfth.
        R.AddNew()
        R.AddData("gakunen", 2)
        R.AddFilter("gakunen", 0)
        R.AddData("kyouka", 7)
        R.AddFilter("kyouka", 2)
        R.AddData("kamoku", "美術Ⅱ")
        R.AddData("tani", 1)
        R.AddData("sentaku", 1)
        R.AddCellBackColor("kamoku", Color.Red)
        R.AddCellForeColor("kamoku", Color.Blue)
        R.AddUpdate(LineEditMode.NoEdit)
        Assert.Equal(12L, R.Count)
        Assert.Equal(12, Grid(F).Grid.Count)
        Assert.Equal("美術Ⅱ", R.Value("kamoku", 11))
        Assert.Equal(2, R.ComboFilter("kyouka", 11))
        Assert.Equal(LineEditMode.NoEdit, R.Status(11))
        ' Each of the twelve records has its own KeyCode.
        Assert.Equal(12, Enumerable.Range(0, 12).Select(Function(L) R.KeyCode(L)).Distinct().Count())
        ' Sorted by gakunen and kyouka, the new record is the last line.
        Dim Area As Rectangle = CellArea(F, "kamoku", 11)
        ' Moving to tani keeps the editor off the kamoku cell. Its back colour is sampled first,
        ' and its fore colour is found among its pixels.
        MoveTo(F, "tani", 11)
        Dim Colors As List(Of Integer) = ScreenColors(Grid(F), Area)
        Assert.Equal(Color.Red.ToArgb(), Colors(0))
        Assert.Contains(Color.Blue.ToArgb(), Colors)
    End Sub

    <Fact>
    Public Sub RecordsLoadedBeforeTheGridHasFocusMakeLineZeroCurrent()
        Dim Own As New Form
        Dim G As New Global.DbGridEx.DbGridEx With {.Size = New Size(400, 300)}
        Own.Controls.Add(G)
        Dim Lines As New List(Of Integer)
        Dim Current As Integer = -1
        AddHandler G.RowChange, Sub(L) Lines.Add(L)
        AddHandler Own.Load, Sub()
                                 G.Init(Own)
                                 G.Grid.Column.Add("name", "名前", ColumnType.StringType, 100, 10)
                                 G.CreateGrid()
                                 For Each Name As String In {"a", "b", "c"}
                                     G.Record.AddNew()
                                     G.Record.AddData("name", Name)
                                     G.Record.AddUpdate(LineEditMode.NewLine)
                                 Next
                                 Current = G.CurrentGrid.RecordNo()
                             End Sub
        Try
            Own.Show()
            Pump(300)
            Assert.Equal(0, Current)
            Assert.Equal({0}, Lines.Distinct())
        Finally
            Own.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ClearEmptiesTheRecordsAndTheGrid()
        ' With the AllLine filter on, Clear leaves no records. MoveFirst then fails, and BOF and
        ' EOF are both set.
        R.StatusFilter(LineStatus.AllLine)
        Assert.True(R.Clear())
        Assert.Equal(0L, R.Count)
        Assert.Equal(0, Grid(F).Grid.Count)
        Assert.False(R.MoveFirst())
        Assert.True(R.BOF And R.EOF)
    End Sub

    <Fact>
    Public Sub TheMovesWalkTheRecordsTheFilterLetThrough()
        ' Under the filter in place at the start, MoveFirst finds no record. AllLine lets all
        ' eleven through.
        Assert.False(R.MoveFirst())
        R.StatusFilter(LineStatus.AllLine)
        Assert.True(R.MoveFirst())
        Assert.Equal(0, R.GetRecrodNo)
        Assert.False(R.BOF Or R.EOF)
        Assert.True(R.MoveLast())
        Assert.Equal(10, R.GetRecrodNo)
        Assert.True(R.MovePervious())
        Assert.Equal(9, R.GetRecrodNo)
        Assert.True(R.MoveRecord(5))
        Assert.Equal(5, R.CurrentRecordNo())
        Assert.Equal(R.KeyCode(5), R.CurrentKeyCode())
        ' CurrentValue stores 水泳 on record 5 and returns the former 体育.
        Assert.Equal("体育", R.CurrentValue("kamoku", "水泳"))
        Assert.Equal("水泳", R.Value("kamoku", 5))
        Assert.False(R.CurrentIsNull("kamoku"))
        ' Past the last record, MoveNext fails and sets EOF. Before the first, MovePervious fails
        ' and sets BOF.
        R.MoveLast()
        Assert.False(R.MoveNext())
        Assert.True(R.EOF)
        R.MoveFirst()
        Assert.False(R.MovePervious())
        Assert.True(R.BOF)
    End Sub

    <Fact>
    Public Sub ValueReadsSetsAndClears()
        ' Setting record 0's tani to 7 returns the former 5 as a Long.
        Assert.Equal(5L, R.Value("tani", 0, 7))
        Assert.Equal(7L, R.Value("tani", 0))
        ' Nothing with True clears the value, so it reads as Nothing and IsNull holds.
        R.Value("tani", 0, Nothing, True)
        Assert.Null(R.Value("tani", 0))
        Assert.True(R.IsNull("tani", 0))
        Assert.False(R.IsNull("tani", 1))
        ' With NullCheck a null number reads as 0.
        Grid(F).NullCheck = True
        Assert.Equal(0, CInt(R.Value("tani", 0)))
    End Sub

    <Fact>
    Public Sub FindMatchesByTheValuesTypeAndSkipsDeletedRecords()
        Assert.Equal(5, R.Find("kamoku", "体育"))
        ' An Integer or Long 2 matches tani, but a Double 2.0 does not.
        Assert.Equal(6, R.Find("tani", 2))
        Assert.Equal(6, R.Find("tani", 2L))
        Assert.Equal(-1, R.Find("tani", 2.0))
        Assert.Equal(-1, R.Find("kamoku", "水泳"))
        ' The deleted record 6 is skipped, so the next tani of 2 is record 7.
        R.Delete(6)
        Assert.Equal(7, R.Find("tani", 2))
    End Sub

    <Fact>
    Public Sub CellColoursAndComboOptionAreKeptPerRecord()
        R.CellBackColor("kamoku", 1, Color.Yellow)
        R.CellForeColor("kamoku", 1, Color.Green)
        Dim Area As Rectangle = CellArea(F, "kamoku", 1)
        MoveTo(F, "tani", 1)
        Dim Colors As List(Of Integer) = ScreenColors(Grid(F), Area)
        Assert.Equal(Color.Yellow.ToArgb(), Colors(0))
        Assert.Contains(Color.Green.ToArgb(), Colors)
        ' Called without a colour, CellBackColor removes record 1's back colour, which the grid
        ' shows after Refresh.
        R.CellBackColor("kamoku", 1)
        Grid(F).Grid.Refresh()
        Pump(200)
        Assert.NotEqual(Color.Yellow.ToArgb(), ScreenColors(Grid(F), Area)(0))
        ' Each setter returns the former value: option 0, then filter 1.
        Assert.Equal(0, R.ComboOption("kyouka", 2, 3))
        Assert.Equal(3, R.ComboOption("kyouka", 2))
        Assert.Equal(1, R.ComboFilter("kyouka", 2, 2))
        Assert.Equal(2, R.ComboFilter("kyouka", 2))
    End Sub

    <Fact>
    Public Sub ARecordAddedWithoutAFilterReadsFilterZeroAndReadsLeaveTheCodes()
        R.AddNew()
        R.AddData("gakunen", 3)
        R.AddData("kyouka", 1)
        R.AddUpdate(LineEditMode.NewLine)
        ' Sorted by gakunen and kyouka, the new record is the last line.
        Assert.Equal(0, R.ComboFilter("kyouka", 11))
        Assert.Equal(0, Grid(F).Grid.ComboFilter("kyouka", 11))
        MoveTo(F, "kamoku", 11)
        Assert.Equal(0, Grid(F).CurrentGrid.ComboFilter("kyouka"))
        Dim C As _CurrentRecord = Grid(F).CurrentRecord
        ' FilterNotDelete lets MoveRecord reach record 11. The filter 2 and option 3 set through
        ' CurrentRecord then show in Record.
        C.FilterNotDelete()
        Assert.True(C.MoveRecord(11))
        Assert.Equal(0, C.ComboFilter("kyouka", 2))
        Assert.Equal(2, C.ComboFilter("kyouka"))
        Assert.Equal(0, C.ComboOption("kyouka", 3))
        Assert.Equal(3, C.ComboOption("kyouka"))
        Assert.Equal({2, 3}, {R.ComboFilter("kyouka", 11), R.ComboOption("kyouka", 11)})
    End Sub

    <Theory>
    <InlineData(Message.ErrorCodes.Record_RangeOver)>
    <InlineData(Message.ErrorCodes.Record_EOF)>
    <InlineData(Message.ErrorCodes.Record_EofMove)>
    <InlineData(Message.ErrorCodes.Record_BofMove)>
    <InlineData(Message.ErrorCodes.Column_NameError)>
    Public Sub AnErrorIsShownKeptInErrorCodeAndStopsLaterCalls(ByVal Expected As Message.ErrorCodes)
        Dim Action As Action = Nothing
        R.StatusFilter(LineStatus.AllLine)
        ' Each case drives Record into its error. Record 11 is past the last of 0 to 10. The EOF
        ' cases read or call MoveNext after EOF, and the BOF case calls MovePervious after BOF.
        ' The last case names the unknown column kamoku2.
        Select Case Expected
            Case Message.ErrorCodes.Record_RangeOver
                Action = Sub() R.Value("kamoku", 11)
            Case Message.ErrorCodes.Record_EOF
                R.MoveLast()
                R.MoveNext()
                Action = Sub() R.CurrentIsNull("kamoku")
            Case Message.ErrorCodes.Record_EofMove
                R.MoveLast()
                R.MoveNext()
                Action = Sub() R.MoveNext()
            Case Message.ErrorCodes.Record_BofMove
                R.MoveFirst()
                R.MovePervious()
                Action = Sub() R.MovePervious()
            Case Message.ErrorCodes.Column_NameError
                Action = Sub() R.Value("kamoku2", 0)
        End Select
        Assert.Equal({"DbGridEx エラー"}, MessageBoxes(Action))
        Assert.Equal(Expected, Grid(F).ErrorCode)
        ' After the error, even a valid read of record 0 returns Nothing.
        Assert.Null(R.Value("kamoku", 0))
    End Sub
End Class
