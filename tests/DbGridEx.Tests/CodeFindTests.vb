Imports DbGridEx

''' <summary>
''' The code lists behind every drop-down column.
''' </summary>
Public Class CodeFindTests
    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test starts from the five items loaded
    ''' below.
    ''' </summary>
    Private ReadOnly Items As New CodeFind

    Public Sub New()
        ' Clear must come first: LoadData on an instance that was never cleared shows an error box
        ' and loads nothing, as the last test checks.
        Items.Clear()
        ' Loaded out of code order, with codes 1 and 2 under two filters each.
        Items.LoadData(3, "Cyan", 1)
        Items.LoadData(1, "Blue", 1)
        ' The fourth argument is the value GetOption returns, which is 7 for Black.
        Items.LoadData(2, "Black", 2, 7)
        Items.LoadData(2, "ｸﾞﾚｰ", 1)
        Items.LoadData(1, "ぶどう", 2)
    End Sub

    ''' <summary>
    ''' The texts MoveFirst and MoveNext stop on.
    ''' </summary>
    Private Function Walk(ByVal FilterSearch As Boolean, ByVal WordSearch As Boolean) As String()
        Dim Texts As New List(Of String)
        ' Collects GetString at each stop until MoveFirst or MoveNext returns False, passing the
        ' same two flags on every call.
        Dim Found As Boolean = Items.MoveFirst(FilterSearch, WordSearch)
        Do While Found
            Texts.Add(Items.GetString)
            Found = Items.MoveNext(FilterSearch, WordSearch)
        Loop
        Return Texts.ToArray()
    End Function

    <Fact>
    Public Sub FindTakesTheCodeAndFilterPairAndARepeatedPairAddsNothing()
        Assert.True(Items.Find(2, 2))
        Assert.Equal("Black", Items.GetString)
        Assert.Equal(7, Items.GetOption)
        Assert.True(Items.Find(2, 1))
        Assert.Equal("ｸﾞﾚｰ", Items.GetString)
        Assert.True(Items.Find(1, 2))
        Assert.Equal("ぶどう", Items.GetString)
        ' A failed Find leaves GetString empty and EOF set.
        Assert.False(Items.Find(3, 2))
        Assert.Equal("", Items.GetString)
        Assert.True(Items.EOF)
        ' Navy repeats the pair of code 1 and filter 1, so Count stays at 5 and Find still returns
        ' Blue, the first load.
        Items.LoadData(1, "Navy", 1)
        Assert.Equal(5, Items.Count)
        Items.Find(1, 1)
        Assert.Equal("Blue", Items.GetString)
    End Sub

    <Fact>
    Public Sub MovesWalkInLoadOrderByFilterAndByWord()
        Assert.Equal({"Cyan", "Blue", "Black", "ｸﾞﾚｰ", "ぶどう"}, Walk(False, False))
        ' Filter and Word apply only when their matching flag is passed.
        Items.Filter = 1
        Assert.Equal({"Cyan", "Blue", "ｸﾞﾚｰ"}, Walk(True, False))
        Items.Word = "bl"
        Assert.Equal({"Blue", "Black"}, Walk(False, True))
        ' bl matches Blue and Black whatever their case. With filter 1 as well, only Blue remains,
        ' since Black is under filter 2.
        Assert.Equal({"Blue"}, Walk(True, True))
        Items.Word = "xyz"
        Assert.Empty(Walk(False, True))
        Assert.True(Items.EOF)
    End Sub

    <Fact>
    Public Sub TheWordMatchesWhateverItsCaseWidthAndKana()
        ' Full-width capitals, full-width katakana for half-width katakana, and katakana for
        ' hiragana each match.
        Items.Word = "ＢＬＡ"
        Assert.Equal({"Black"}, Walk(False, True))
        Items.Word = "グレ"
        Assert.Equal({"ｸﾞﾚｰ"}, Walk(False, True))
        Items.Word = "ブドウ"
        Assert.Equal({"ぶどう"}, Walk(False, True))
    End Sub

    <Fact>
    Public Sub LoadDataBeforeClearIsRefused()
        Dim Fresh As New CodeFind
        Dim Loaded As Boolean = True
        ' The refusal shows one message box with this caption and returns False.
        Assert.Equal({"DbGridEx エラー"}, MessageBoxes(Sub() Loaded = Fresh.LoadData(1, "Blue")))
        Assert.False(Loaded)
        Assert.Equal(0, Fresh.Count)
    End Sub
End Class
