''' <summary>
''' The check-box cells of the sample's 選択 (sentaku) column.
''' </summary>
Public Class CheckControlTests
    Inherits SampleFormTest

    ''' <summary>
    ''' Presses the middle of 選択 on a line, entering the cell by the press.
    ''' </summary>
    Private Sub PressBox(ByVal Line As Integer)
        ' The box bounds are read while this line's sentaku cell is current. The cell is then left
        ' for tani, so the later click at the box centre is what enters the sentaku cell.
        MoveTo(F, "sentaku", Line)
        Dim Box As Rectangle = Part(F, "_CheckB").Bounds
        MoveTo(F, "tani", Line)
        Click(Grid(F), Box.X + Box.Width \ 2, Box.Y + Box.Height \ 2)
    End Sub

    <Fact>
    Public Sub APressAndSpaceStoreOnAndOffAndMarkTheRow()
        Assert.Equal({0L, 0L, 0L, 0L, 0L, 0L, 1L, 1L, 1L, 0L, 0L}, Enumerable.Range(0, 11).Select(Function(L) Grid(F).Record.Value("sentaku", L)))
        PressBox(0)
        Assert.True(CType(Part(F, "_CheckB"), CheckBox).Checked)
        Keys(Enter)
        Assert.Equal({"CellValueChange sentaku 0", "CellEndEdit sentaku 0"}, EventsOf("CellValueChange", "CellEndEdit"))
        Assert.Equal(1L, Grid(F).Record.Value("sentaku", 0))
        Assert.True(Grid(F).Status.Changed(0))
        Assert.Equal(Global.DbGridEx.LineEditMode.NewEdit, Grid(F).Record.Status(0))
        MoveTo(F, "sentaku", 0)
        Keys(Space)
        Assert.Equal(0L, Grid(F).Record.Value("sentaku", 0))
        Assert.False(Grid(F).Status.Changed(1))
    End Sub

    <Fact>
    Public Sub LeavingTheGridEndsTheEditOfThePressedCell()
        ' Sorted so, display line 1 holds record 4.
        Grid(F).Grid.Sort = "tani DESC, kyouka DESC"
        Dim Ends As New List(Of String)
        AddHandler Grid(F).CellEndEdit, Sub(C, G, Rc) Ends.Add(C & " " & G & " " & Rc)
        PressBox(1)
        ClickOutside()
        Assert.Equal({"sentaku 1 4"}, Ends)
    End Sub

    <Fact>
    Public Sub ALockedRowIsNotToggled()
        Grid(F).Record.Lock(0, True)
        PressBox(0)
        ' On a locked line neither the press nor Space may change anything: the value, the box,
        ' the change flag and the events all stay untouched.
        Keys(Space)
        Assert.Equal(0L, Grid(F).Record.Value("sentaku", 0))
        Assert.False(CType(Part(F, "_CheckB"), CheckBox).Checked)
        Assert.False(Grid(F).Status.Changed(0))
        Assert.Empty(EventsOf("CellEndEdit"))
    End Sub
End Class
