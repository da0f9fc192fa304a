''' <summary>
''' The sample's own jobs: its start and its three buttons.
''' </summary>
Public Class SampleTests
    Inherits SampleFormTest

    ' 学年, 教科, 科目, 単位 and 選択 of the eleven rows データ登録 registers, in order.
    Private Shared ReadOnly Registered As Object()() = {
        New Object() {1, 1, "現代文", 5, 0}, New Object() {1, 2, "数学Ⅰ", 4, 0}, New Object() {1, 3, "化学", 3, 0},
        New Object() {1, 4, "地理", 3, 0}, New Object() {1, 5, "英語Ⅰ", 4, 0}, New Object() {1, 6, "体育", 3, 0},
        New Object() {1, 7, "書道", 2, 1}, New Object() {1, 7, "音楽", 2, 1}, New Object() {1, 7, "美術", 2, 1},
        New Object() {1, 8, "基礎家庭科", 2, 0}, New Object() {1, 9, "基礎コンピューター", 3, 0}}

    ''' <summary>
    ''' Register:=False leaves データ登録 unpressed, so the start test sees an empty grid and each other
    ''' test here presses Button1 itself.
    ''' </summary>
    Public Sub New()
        MyBase.New(Register:=False)
    End Sub

    <Fact>
    Public Sub StartCreatesTheGridWithItsColumnsAndNoRows()
        Dim Columns = CType(Part(F, "_DGV"), DataGridView).Columns
        Assert.Equal(Global.DbGridEx.Message.ErrorCodes.No_Error, Grid(F).ErrorCode)
        ' These are the column names the grid is built with, and they are the names the other
        ' tests pass to MoveTo and Value.
        For Each Name In {"gakunen", "kyouka", "kamoku", "tani", "sentaku", "memo"}
            Assert.True(Columns.Contains(Name), Name)
        Next
        Assert.Equal(0, Grid(F).Grid.Count)
        Assert.Equal(0L, Grid(F).Record.Count)
    End Sub

    <Fact>
    Public Sub RegisterGivesElevenRowsEachTime()
        Press(F, "Button1")
        ' Pressing Button1 a second time still gives 11 records and 11 grid lines, not 22, so each
        ' registration replaces the earlier rows.
        Assert.Equal(11L, Grid(F).Record.Count)
        Press(F, "Button1")
        Assert.Equal(11L, Grid(F).Record.Count)
        Assert.Equal(11, Grid(F).Grid.Count)
    End Sub

    <Fact>
    Public Sub ReadPrintsEveryRowInOrder()
        Dim Expected As New List(Of String) From {"レコード行数 = 11"}
        For Each Row In Registered
            ' The expected 科目 line has no space after "=", unlike the other four fields.
            Expected.AddRange({"学年 = " & Row(0), "教科 = " & Row(1), "科目 =" & Row(2), "単位 = " & Row(3), "選択 = " & Row(4)})
        Next
        Press(F, "Button1")
        Assert.Equal(Expected, DebugLines(Sub() Press(F, "Button2")))
    End Sub

    <Fact>
    Public Sub ReadPrintsAnEmptiedNumberAsZero()
        Press(F, "Button1")
        MoveTo(F, "tani", 2)
        Keys(BackSpace, Enter)
        Dim Lines = DebugLines(Sub() Press(F, "Button2"))
        ' One count line comes first, then five lines per row: 1 + 11 * 5 = 56.
        Assert.Equal(1 + 11 * 5, Lines.Length)
        ' Row 2 starts after 1 + 2 * 5 = 11 lines, and 単位 is its fourth field (offset 3), so it is
        ' at index 14.
        Assert.Equal("単位 = 0", Lines(1 + 2 * 5 + 3))
    End Sub

    <Fact>
    Public Sub ChangeCheckPrintsChangedOnlyForTheChangedRow()
        Press(F, "Button1")
        ' Before any edit, each of the 11 rows prints "No Chang".
        Assert.Equal(Enumerable.Repeat("No Chang", 11), DebugLines(Sub() Press(F, "Button3")))
        ' Space on 選択 of the third row changes it.
        MoveTo(F, "sentaku", 2)
        Keys(Space)
        Dim Lines = DebugLines(Sub() Press(F, "Button3"))
        Assert.Equal("Changed", Lines(2))
        Assert.Equal(10, Lines.Count(Function(L) L = "No Chang"))
    End Sub
End Class
