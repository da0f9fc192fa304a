Imports DbGridEx

''' <summary>
''' Record's checks, each giving the first record that fails, with and without deleted records.
''' </summary>
Public Class CheckTests
    Inherits SampleFormTest

    <Fact>
    Public Sub NullBlankAndZeroChecksFindTheFirstRecordThatFails()
        ' In the sample, memo is null on record 0, while kamoku and tani hold no null, blank or
        ' zero value, so those three checks give -1.
        Assert.Equal(0, R.CheckNull("memo"))
        Assert.Equal(-1, R.CheckNull("kamoku"))
        Assert.Equal(-1, R.CheckChar("kamoku"))
        Assert.Equal(-1, R.CheckZero("tani"))
        ' Record 3's kamoku becomes Nothing, record 5's becomes only spaces, and record 4's tani
        ' becomes zero.
        R.Value("kamoku", 3, Nothing, True)
        R.Value("kamoku", 5, "  ")
        R.Value("tani", 4, 0)
        Assert.Equal(3, R.CheckNull("kamoku"))
        ' CheckChar also reports record 3, not 5, so a null counts as blank here as well as spaces
        ' do.
        Assert.Equal(3, R.CheckChar("kamoku"))
        Assert.Equal(4, R.CheckZero("tani"))
        R.Delete(3)
        R.Delete(4)
        ' Once records 3 and 4 are deleted, the checks skip them unless the second argument is
        ' True. CheckChar moves on to record 5, and CheckZero finds nothing.
        Assert.Equal(-1, R.CheckNull("kamoku"))
        Assert.Equal(3, R.CheckNull("kamoku", True))
        Assert.Equal(5, R.CheckChar("kamoku"))
        Assert.Equal(-1, R.CheckZero("tani"))
        Assert.Equal(4, R.CheckZero("tani", True))
    End Sub

    <Fact>
    Public Sub DuplicateMaxAndMinCodesLeaveDeletedRecordsOutUnlessAsked()
        ' 教科 code 7 is on records 6, 7 and 8; the later record of the first pair is reported.
        Assert.Equal(7, R.CheckDuplicate("kyouka"))
        ' Over all records, tani runs from 2 to 5.
        Assert.Equal(5L, R.MaxCode("tani"))
        Assert.Equal(2L, R.MinCode("tani"))
        R.Delete(7)
        R.Delete(0)
        ' With record 7 deleted, the first pair of code 7 is records 6 and 8, so 8 is reported.
        ' Counting deleted records again gives 7.
        Assert.Equal(8, R.CheckDuplicate("kyouka"))
        Assert.Equal(7, R.CheckDuplicate("kyouka", True))
        For Line = 6 To 9
            R.Value("tani", Line, 1)
        Next
        R.Delete(6)
        ' Records 6 to 9 now hold 1, and records 0, 6 and 7 are deleted. The 5 is found only among
        ' deleted records, so it sits on record 0.
        Assert.Equal(4L, R.MaxCode("tani"))
        Assert.Equal(5L, R.MaxCode("tani", True))
        Assert.Equal(1L, R.MinCode("tani"))
        Assert.Equal(1L, R.MinCode("tani", True))
        R.Value("tani", 8, 3)
        R.Value("tani", 9, 3)
        ' Now only the deleted records 6 and 7 hold 1, so 1 is found only when deleted records are
        ' counted.
        Assert.Equal(3L, R.MinCode("tani"))
        Assert.Equal(1L, R.MinCode("tani", True))
    End Sub

    <Fact>
    Public Sub DateChecksTakeNullAndTheFirstDayAsUnset()
        ' A separate grid with a string column and a date column. It is closed in Finally whatever
        ' the asserts do.
        Dim D As Form = OpenGrid(Sub(G)
                                     G.Grid.Column.Add("name", "名前", ColumnType.StringType, 100, 10)
                                     G.Grid.Column.Add("hi", "日付", ColumnType.DateType, 100, 10)
                                 End Sub)
        Try
            With Grid(D).Record
                ' Four records: two real days, the first day 0001/01/01, and one with no hi value
                ' at all.
                For Each Day In {"2020/01/05", "0001/01/01", Nothing, "2021/12/31"}
                    .AddNew()
                    .AddData("name", "n")
                    If Day IsNot Nothing Then .AddData("hi", Day)
                    .AddUpdate(LineEditMode.NewLine)
                Next
                ' IsDay and IsNull both treat the first day like a null, and the string column is
                ' not taken as a day.
                Assert.Equal({True, False, False, True}, Enumerable.Range(0, 4).Select(Function(L) .IsDay("hi", L)).ToArray())
                Assert.Equal({False, True, True, False}, Enumerable.Range(0, 4).Select(Function(L) .IsNull("hi", L)).ToArray())
                Assert.False(.IsDay("name", 0))
                Assert.Equal(1, .CheckDate("hi"))
                .Delete(1)
                ' CheckDate first reports record 1. After record 1 is deleted it moves to record
                ' 2, the null, and True brings record 1 back.
                Assert.Equal(2, .CheckDate("hi"))
                Assert.Equal(1, .CheckDate("hi", True))
                Assert.Equal(Global.DbGridEx.Message.ErrorCodes.No_Error, Grid(D).ErrorCode)
            End With
        Finally
            D.Close()
        End Try
    End Sub
End Class
