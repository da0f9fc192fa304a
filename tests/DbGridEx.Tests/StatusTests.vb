Imports DbGridEx

''' <summary>
''' The records' edit states, change flags and locks, through Record, Status and CurrentRecord.
''' The sample registers its eleven records as NewLine.
''' </summary>
Public Class StatusTests
    Inherits SampleFormTest

    ''' <summary>
    ''' The records the Move calls stop on under the filter set.
    ''' </summary>
    Private Function Visited() As Integer()
        ' An empty list is returned when MoveFirst finds no record that passes the filter.
        Dim Lines As New List(Of Integer)
        Dim Found As Boolean = R.MoveFirst()
        Do While Found
            Lines.Add(R.GetRecrodNo)
            Found = R.MoveNext()
        Loop
        Return Lines.ToArray()
    End Function

    <Fact>
    Public Sub StatusReadsAndSetsAndEditSetMarksTheRecordEdited()
        ' Status with a mode returns the state the record had before, NewLine from registration,
        ' and then sets the new one.
        Assert.Equal(LineEditMode.NewLine, R.Status(0, LineEditMode.NoEdit))
        Assert.Equal(LineEditMode.NoEdit, R.Status(0))
        ' EditSet turns NoEdit into Edited and NewLine into NewEdit. A second EditSet on NewEdit
        ' keeps NewEdit, and the untouched record 2 stays NewLine.
        Assert.Equal(LineEditMode.Edited, R.EditSet(0))
        Assert.Equal(LineEditMode.NewEdit, R.EditSet(1))
        Assert.Equal(LineEditMode.NewEdit, R.EditSet(1))
        Assert.Equal(LineEditMode.NewLine, R.Status(2))
    End Sub

    <Fact>
    Public Sub DeleteTakesEachStateToItsDeletedStateAndTheRowOutOfTheGrid()
        R.Status(0, LineEditMode.NoEdit)
        R.Status(1, LineEditMode.Edited)
        R.EditSet(3)
        ' Before deletion the records are NoEdit, Edited, NewLine and NewEdit. The first two
        ' become Deleted and the new ones become DeletedNewLine.
        For Line = 0 To 3
            Assert.True(R.Delete(Line))
        Next
        Assert.Equal({LineEditMode.Deleted, LineEditMode.Deleted, LineEditMode.DeletedNewLine, LineEditMode.DeletedNewLine},
                     Enumerable.Range(0, 4).Select(Function(L) R.Status(L)).ToArray())
        Assert.Equal(7, Grid(F).Grid.Count)
        Assert.Equal(11L, R.Count)
        Assert.Equal(4, Grid(F).Grid.GetRecordNo(0))
    End Sub

    <Fact>
    Public Sub ChangedFollowsAnEditAndIsClearedByDelete()
        MoveTo(F, "sentaku", 4)
        Keys(Space)
        ' Only record 4, whose 選択 was toggled, reports Changed, and Status.Changed agrees.
        Assert.Equal({False, False, False, False, True, False}, Enumerable.Range(0, 6).Select(Function(L) R.Changed(L)))
        Assert.True(Grid(F).Status.Changed(4))
        R.Delete(4)
        Assert.False(R.Changed(4))
    End Sub

    <Fact>
    Public Sub ALockStopsDeleteEditSetAndStatus()
        ' Lock with a mode returns the earlier lock state, which is False here.
        Assert.False(R.Lock(0, True))
        Assert.False(R.Delete(0))
        ' While the record is locked, EditSet and Status with a mode return Unknown and change
        ' nothing. Its state stays NewLine and its line stays in the grid.
        Assert.Equal(LineEditMode.Unknown, R.EditSet(0))
        Assert.Equal(LineEditMode.Unknown, R.Status(0, LineEditMode.NoEdit))
        Assert.Equal(LineEditMode.NewLine, R.Status(0))
        Assert.Equal(11, Grid(F).Grid.Count)
        ' Without a mode, Lock only reads.
        Assert.True(R.Lock(0))
        Assert.False(R.Delete(0))
        Assert.True(R.Lock(0, False))
        Assert.True(R.Delete(0))
        ' A record added read-only starts locked.
        R.AddNew()
        R.AddData("kamoku", "追加")
        R.AddUpdate(LineEditMode.NewLine, True)
        ' The added record is number 11, the twelfth, and Lock returns True because it was already
        ' locked.
        Assert.True(R.Lock(11, True))
        Assert.False(R.Delete(11))
    End Sub

    <Fact>
    Public Sub LockWithoutAModeReadsOnStatusAndCurrentRecordToo()
        Dim C As _CurrentRecord = Grid(F).CurrentRecord
        Grid(F).Status.Lock(1, True)
        C.FilterNotDelete()
        C.MoveRecord(2)
        C.Lock(True)
        Assert.True(Grid(F).Status.Lock(1))
        Assert.True(C.Lock())
        ' VB's Or evaluates both Delete calls, so both records are tried and both are refused.
        Assert.False(R.Delete(1) Or R.Delete(2))
    End Sub

    <Theory>
    <InlineData("Lock")>
    <InlineData("EditSet")>
    Public Sub ARecordOutsideTheTableIsReportedOrRefused(ByVal Method As String)
        ' Delete just returns False for 11 and -1. EditSet and Lock on 11 instead show one box
        ' titled "DbGridEx エラー" and set Record_RangeOver.
        Assert.False(R.Delete(11))
        Assert.False(R.Delete(-1))
        Dim Action As Action = Sub() R.EditSet(11)
        If Method = "Lock" Then Action = Sub() R.Lock(11, True)
        Assert.Equal({"DbGridEx エラー"}, MessageBoxes(Action))
        Assert.Equal(Message.ErrorCodes.Record_RangeOver, Grid(F).ErrorCode)
    End Sub

    <Fact>
    Public Sub StatusFiltersDecideWhichRecordsTheMovesVisit()
        ' The resulting states are: 0 NewLine, 1 DeletedNewLine, 2 NewEdit, 3 NoEdit, 4 Edited, 5
        ' Deleted, and 6 to 10 NewLine.
        R.Delete(1)
        R.EditSet(2)
        R.Status(3, LineEditMode.NoEdit)
        R.Status(4, LineEditMode.Edited)
        R.Status(5, LineEditMode.NoEdit)
        R.Delete(5)
        R.StatusFilter(LineStatus.AllLine)
        Assert.Equal(Enumerable.Range(0, 11), Visited())
        R.StatusFilter(LineStatus.NewLine)
        Assert.Equal({0, 6, 7, 8, 9, 10}, Visited())
        ' Filter flags can be Or-ed together, and a record is visited when its state matches any
        ' flag given.
        R.StatusFilter(LineStatus.NormalLine Or LineStatus.NormalEdit)
        Assert.Equal({3, 4}, Visited())
        R.StatusFilter(LineStatus.NewDelete)
        Assert.Equal({1}, Visited())
        R.StatusFilter(LineStatus.NormalDelete Or LineStatus.NewEdit)
        Assert.Equal({2, 5}, Visited())
        ' 0 and values of 64 or more are refused and keep the filter.
        Assert.False(R.StatusFilter(0))
        Assert.False(R.StatusFilter(64))
        Assert.Equal({2, 5}, Visited())
        R.StatusFilterNotDelete()
        ' StatusFilterNotDelete and the NotDelete flag skip the same two deleted records, 1 and 5.
        Assert.Equal({0, 2, 3, 4, 6, 7, 8, 9, 10}, Visited())
        R.StatusFilter(LineStatus.NotDelete)
        Assert.Equal({0, 2, 3, 4, 6, 7, 8, 9, 10}, Visited())
    End Sub

    <Fact>
    Public Sub StatusAndCurrentRecordWorkTheSameRules()
        Dim S As _Status = Grid(F).Status
        Dim C As _CurrentRecord = Grid(F).CurrentRecord
        Assert.Equal(LineEditMode.NewLine, S.Value(0, LineEditMode.NoEdit))
        Assert.Equal(LineEditMode.Edited, S.EditSet(0))
        ' Status.Lock and Status.EditSet keep the same lock rules as Record.
        Assert.False(S.Lock(1, True))
        Assert.Equal(LineEditMode.Unknown, S.EditSet(1))
        C.FilterNotDelete()
        Assert.True(C.MoveRecord(2))
        Assert.Equal(LineEditMode.NewEdit, C.EditSet())
        Assert.Equal(LineEditMode.NewEdit, S.CurrentValue())
        ' Deleting through CurrentRecord turns the NewEdit record 2 into DeletedNewLine.
        Assert.True(C.Delete())
        Assert.Equal(LineEditMode.DeletedNewLine, C.Status())
        Assert.True(C.MoveFirst())
        Assert.Equal(0, C.RecordNo())
        ' Under the not-deleted filter, moving on from 0 gives 1 (locked, not deleted), then skips
        ' the deleted 2 and stops on 3.
        Assert.True(C.MoveNext())
        Assert.True(C.MoveNext())
        Assert.Equal(3, C.RecordNo())
        ' CurrentRecordEditSet acts on record 3, where the cursor now stands, and R.Status(3)
        ' confirms the change.
        Assert.Equal(LineEditMode.NewEdit, S.CurrentRecordEditSet())
        Assert.Equal(LineEditMode.NewEdit, R.Status(3))
    End Sub
End Class
