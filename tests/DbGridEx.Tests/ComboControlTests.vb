''' <summary>
''' The drop-down cells of the sample's 教科 (kyouka) column, whose items are grouped by filter.
''' </summary>
Public Class ComboControlTests
    Inherits SampleFormTest

    Private ReadOnly Property List As DataGridView
        Get
            ' The drop-down list is a grid part reached by its name, and ListItems reads the first
            ' cell of each of its rows.
            Return CType(Part(F, "_ComboG"), DataGridView)
        End Get
    End Property

    Private Function ListItems() As String()
        Return (From Row As DataGridViewRow In List.Rows Select CStr(Row.Cells(0).Value)).ToArray()
    End Function

    <Fact>
    Public Sub TheListHoldsTheLinesFilterGroupAndANullLineOnlyWithNullLine()
        MoveTo(F, "kyouka", 0)
        Keys(Down)
        Assert.True(List.Visible)
        Assert.Equal({"国語", "数学", "理科", "社会", "英語", "体育", "芸術", "家庭科", "情報処理"}, ListItems())
        Assert.Equal(0, List.CurrentCellAddress.Y)
        Grid(F).Record.ComboFilter("kyouka", 1, 2)
        MoveTo(F, "kyouka", 1)
        Keys(Down)
        Assert.Equal({"国語", "数学", "理科", "社会", "外国語", "体育", "専門２年"}, ListItems())
        Assert.Equal(1, List.CurrentCellAddress.Y)
        ' NullLine puts an empty row ahead of the nine items, which gives ten rows.
        Grid(F).Grid.Column.Combo.NullLine("kyouka", True)
        MoveTo(F, "kyouka", 2)
        Keys(Down)
        Assert.Equal(10, List.RowCount)
        Assert.Equal("", ListItems()(0))
        Assert.Equal(3, List.CurrentCellAddress.Y)
    End Sub

    <Fact>
    Public Sub APickStoresTheCodeAndMarksTheRow()
        MoveTo(F, "kyouka", 0)
        Dim Button As Rectangle = Part(F, "_ComboB").Bounds
        ' Clicking the centre of the button part opens the list, and the click on row 1 picks the
        ' second item and closes the list.
        Click(Grid(F), Button.X + Button.Width \ 2, Button.Y + Button.Height \ 2)
        Dim Item As Rectangle = List.GetCellDisplayRectangle(0, 1, False)
        Click(List, Item.X + 5, Item.Y + Item.Height \ 2)
        Assert.False(List.Visible)
        Assert.Equal("数学", Part(F, "_ComboT").Text)
        Keys(Enter)
        Assert.Equal({"CellValueChange kyouka 0", "CellEndEdit kyouka 0"}, EventsOf("CellValueChange", "CellEndEdit"))
        Assert.Equal(2L, Grid(F).Record.Value("kyouka", 0))
        Assert.Equal(Global.DbGridEx.LineEditMode.NewEdit, Grid(F).Record.Status(0))
        Assert.True(Grid(F).Status.Changed(0))
        Assert.False(Grid(F).Status.Changed(1))
    End Sub

    <Fact>
    Public Sub TheButtonAndLeavingTheGridAfterAPickNameTheLineAndRecordOfTheCell()
        ' Sorted so, display line 1 holds record 4.
        Grid(F).Grid.Sort = "tani DESC, kyouka DESC"
        Dim Seen As New List(Of String)
        AddHandler Grid(F).ComboClick, Sub(C, G, Rc, L, Rb) Seen.Add("ComboClick " & C & " " & G & " " & Rc)
        AddHandler Grid(F).CellEndEdit, Sub(C, G, Rc) Seen.Add("CellEndEdit " & C & " " & G & " " & Rc)
        MoveTo(F, "kamoku", 0)
        MoveTo(F, "kyouka", 1)
        Dim Button As Rectangle = Part(F, "_ComboB").Bounds
        Click(Grid(F), Button.X + Button.Width \ 2, Button.Y + Button.Height \ 2)
        Dim Item As Rectangle = List.GetCellDisplayRectangle(0, 1, False)
        Click(List, Item.X + 5, Item.Y + Item.Height \ 2)
        ClickOutside()
        Assert.Equal({"ComboClick kyouka 1 4", "CellEndEdit kyouka 1 4"}, Seen)
    End Sub

    <Fact>
    Public Sub AWordSearchListsOnlyMatchingItemsUpToComboSearchItems()
        With Grid(F).Grid.Column.Combo
            ' The list is replaced by three items, all under filter 1, and word search is switched
            ' on.
            .ItemClear("kyouka")
            .ItemADD("kyouka", 1, "Blue", 1)
            .ItemADD("kyouka", 2, "Black", 1)
            .ItemADD("kyouka", 3, "Cyan", 1)
            .WordSearch("kyouka", True)
        End With
        ' Lines 3 and 4 hold codes 4 and 5, which the new items lack, so their text starts empty.
        MoveTo(F, "kyouka", 3)
        Type("bla")
        ' Here a single match leaves the list unshaded. After ComboSearchItems is set to 1, a
        ' single match turns its background yellow.
        Assert.Equal({"Black"}, ListItems())
        Assert.NotEqual(Color.Yellow, List.DefaultCellStyle.BackColor)
        ' Letters from p on are typing too: each raises CellValueChange and narrows the list.
        MoveTo(F, "kyouka", 5)
        Type("cy")
        Assert.Equal({"Cyan"}, ListItems())
        Assert.Equal(2, EventsOf("CellValueChange").Count(Function(E) E = "CellValueChange kyouka 5"))
        Grid(F).ComboSearchItems = 1
        MoveTo(F, "kyouka", 4)
        Type("b")
        Assert.Equal({"Blue"}, ListItems())
        Assert.Equal(Color.Yellow, List.DefaultCellStyle.BackColor)
    End Sub

    <Fact>
    Public Sub ALockedRowOpensNoListAndKeepsItsCode()
        ' A locked line opens no list on Down and keeps its code 1, with no change flag set.
        Grid(F).Record.Lock(0, True)
        MoveTo(F, "kyouka", 0)
        Keys(Down)
        Assert.False(List.Visible)
        Assert.Equal(1L, Grid(F).Record.Value("kyouka", 0))
        Assert.False(Grid(F).Status.Changed(0))
    End Sub
End Class
