Imports DbGridEx

''' <summary>
''' The grid's appearance and life cycle: magnification, margins, colours, Tag keywords, scroll
''' bars, EditLock, Version, and Close followed by Init and CreateGrid.
''' </summary>
Public Class GridLookTests

    ''' <summary>
    ''' A grid of the test with a text column 100 wide and a read-only one, and one record.
    ''' </summary>
    Private Shared Function OpenTwoColumns(ByVal Setup As Action(Of Global.DbGridEx.DbGridEx)) As Form
        ' Setup runs before the columns are added, so properties and Tag keywords set there are in
        ' place when the columns are built. Two records follow, each with name abc.
        Dim F As Form = OpenGrid(Sub(G)
                                     Setup(G)
                                     G.Grid.Column.Add("name", "名前", ColumnType.StringType, 100, 10)
                                     G.Grid.Column.Add("note", "備考", ColumnType.StringType, 100, 10, CellEdit.ReadOnlyMode)
                                 End Sub)
        For Line = 0 To 1
            Grid(F).Record.AddNew()
            Grid(F).Record.AddData("name", "abc")
            Grid(F).Record.AddUpdate(LineEditMode.NewLine)
        Next
        Return F
    End Function

    <Fact>
    Public Sub MagnificationScalesTheCellsAndTheMarginsPlaceTheEditor()
        Dim Widths As New List(Of Integer)
        ' The three setups give widths of 99, 199 and 199. The first is a 100-wide column at
        ' magnification 1. The Magnification property and the MAGNIFICATION Tag keyword each
        ' double it alike.
        For Each Setup As Action(Of Global.DbGridEx.DbGridEx) In {
                Sub(G) G.MarginX = 6,
                Sub(G) G.Magnification = 2,
                Sub(G) G.Tag = "MAGNIFICATION=2"}
            Dim F As Form = OpenTwoColumns(Setup)
            Try
                MoveTo(F, "name", 0)
                Widths.Add(Part(F, "_TextF").Width)
                ' Only the first setup changes MarginX. With it, the editor sits 6 right of the
                ' frame and 2 below it.
                If Widths.Count = 1 Then
                    Assert.Equal(6, Part(F, "_TextE").Left - Part(F, "_TextF").Left)
                    Assert.Equal(2, Part(F, "_TextE").Top - Part(F, "_TextF").Top)
                End If
            Finally
                F.Close()
            End Try
        Next
        Assert.Equal({99, 199, 199}, Widths)
    End Sub

    <Fact>
    Public Sub ColoursAndTagKeywordsReachTheCells()
        Dim F As Form = OpenTwoColumns(Sub(G)
                                           ' Keyword values of Tag take effect without being kept,
                                           ' so Tag reads back only the last plain value, sample.
                                           G.Tag = "FOCUSBACKCOLOR=#FF0000"
                                           G.Tag = "BACKCOLOREXTMODE=TRUE"
                                           G.Tag = "READONLYBACKCOLOR=#00FF00"
                                           G.Tag = "sample"
                                           G.Grid.BackColor = Color.Yellow
                                       End Sub)
        Try
            Assert.Equal("sample", Grid(F).Tag)
            Dim NameArea As Rectangle = CellArea(F, "name", 1)
            ' The frame around the focused cell takes the FOCUSBACKCOLOR.
            Assert.Equal(Color.FromArgb(255, 0, 0).ToArgb(), Part(F, "_TextF").BackColor.ToArgb())
            MoveTo(F, "name", 0)
            Assert.Equal(Color.Yellow.ToArgb(), ScreenColors(Grid(F), NameArea)(0))
            ' note is the read-only column 100 to the right of name, and it is drawn in the
            ' READONLYBACKCOLOR.
            NameArea.Offset(100, 0)
            Assert.Equal(Color.FromArgb(0, 255, 0).ToArgb(), ScreenColors(Grid(F), NameArea)(0))
        Finally
            F.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ScrollBarDispEditLockAndVersion()
        Dim F As Form = OpenTwoColumns(Sub(G) G.Grid.ScrollBarDisp = ScrollBarType.HorizontalOff)
        Try
            Dim View As DataGridView = CType(Part(F, "_DGV"), DataGridView)
            ' HorizontalOff leaves only the vertical bar, and VerticalOff leaves only the
            ' horizontal one.
            Assert.Equal(ScrollBars.Vertical, View.ScrollBars)
            Grid(F).Grid.ScrollBarDisp = ScrollBarType.VerticalOff
            Assert.Equal(ScrollBars.Horizontal, View.ScrollBars)
            Assert.Equal("2.00", Grid(F).Version)
            ' EditLock disables the view and the editor. A move then shows no editor until the
            ' lock is taken off.
            Grid(F).EditLock = True
            Assert.False(View.Enabled Or Part(F, "_TextE").Enabled)
            MoveTo(F, "name", 0)
            Assert.False(Part(F, "_TextE").Visible)
            Grid(F).EditLock = False
            MoveTo(F, "name", 0)
            Assert.True(Part(F, "_TextE").Visible)
        Finally
            F.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ARowHeaderWidthBelowFiveHidesTheRowHeaders()
        Dim F As Form = OpenTwoColumns(Sub(G)
                                       End Sub)
        Try
            Grid(F).Grid.Header.RowWidth = 30
            Assert.Equal(30, Grid(F).Grid.Header.RowWidth)
            ' A width below five hides the row headers instead of setting the width.
            Grid(F).Grid.Header.RowWidth = 3
            Assert.False(Grid(F).Grid.Header.RowVisble)
        Finally
            F.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AfterCloseInitAndCreateGridBuildTheGridAgain()
        Dim F As Form = OpenTwoColumns(Sub(G)
                                       End Sub)
        Try
            With Grid(F)
                ' Close, Init and CreateGrid rebuild the grid from a new definition. The old
                ' records are gone, and a record added afterwards reads back its code as a Long,
                ' with no error left.
                Assert.True(.Close())
                Assert.True(.Init(F))
                .Grid.Column.Add("code", "コード", ColumnType.LongType, 80, 10)
                Assert.True(.CreateGrid())
                Assert.Equal(0, .Grid.Count)
                .Record.AddNew()
                .Record.AddData("code", 7)
                .Record.AddUpdate(LineEditMode.NewLine)
                Assert.Equal(1, .Grid.Count)
                Assert.Equal(7L, .Grid.Value("code", 0))
                Assert.Equal(Message.ErrorCodes.No_Error, .ErrorCode)
            End With
        Finally
            F.Close()
        End Try
    End Sub
End Class
