''' <summary>
''' Keeps an in-memory lookup of records keyed by a code and a filter value, with a cursor that
''' jumps to a key or steps through records matching a filter and a search word. Clear must run
''' first to allocate the arrays. LoadData appends each record's data in load order to DataList and
''' strList. Meanwhile CodeList keeps the (code, filter) pairs sorted, each with its load position,
''' using the binary search in fncFind. Find and the Move functions set the cursor intRecNo to a
''' load position, so stepping follows load order, and EOF and BOF report running off either end.
''' </summary>
Public Class CodeFind
    Private insMsg As New Message
    Private LogC As New logWrite

    Public Sub New()
        ' The arrays are only allocated by Clear, so bitIni stays False until then to block
        ' LoadData. intCount = 0 keeps the Move and Get functions away from the unallocated
        ' arrays.
        intCount = 0
        intDimCount = 100
        bitEOF = True
        bitBOF = True
        bitIni = False

        searchWord = ""
        sWord = ""
    End Sub

#Region "プロパティ設定処理"
    'レコード数の読み込み
#Region "Count (As Integer) 【読込専用】"
    Private intCount As Integer
    Public ReadOnly Property Count() As Integer
        Get
            Count = intCount
        End Get
    End Property
#End Region

    'ファイルの終端を調査
#Region "EOF (As Boolean) 【読込専用】"
    Private bitEOF As Boolean
    Public ReadOnly Property EOF() As Boolean
        Get
            EOF = bitEOF
        End Get
    End Property
#End Region
    'ファイルの先端を調査
#Region "BOF (As Boolean) 【読込専用】"
    Private bitBOF As Boolean
    Public ReadOnly Property BOF() As Boolean
        Get
            BOF = bitBOF
        End Get
    End Property
#End Region

    '検索文字の書き込み
#Region "Word (As String) 【書込可】"
    Private searchWord As String
    Private sWord As String
    Public Property Word() As String
        Get
            Word = searchWord
        End Get
        Set(ByVal Value As String)
            ' Word returns the trimmed text as given, while sWord holds the form that is searched
            ' for: upper case, full width, then Hiragana, the same steps LoadData applies to each
            ' record's text. For example, a Word of " ab " is searched as "ＡＢ".
            searchWord = Trim(Value)
            sWord = StrConv(searchWord, VbStrConv.Uppercase)
            sWord = StrConv(sWord, VbStrConv.Wide)
            sWord = StrConv(sWord, VbStrConv.Hiragana)
        End Set
    End Property
#End Region
    Private intFilter As Integer
    Public Property Filter() As Integer
        Get
            Filter = intFilter
        End Get
        Set(ByVal Value As Integer)
            ' FilterSearch in the Move functions compares this value with each record's filter in
            ' DataList row 1.
            intFilter = Value
        End Set
    End Property
#End Region

#Region "関数"
    Private intDimCount As Integer
    ''' <summary>
    ''' Rows: 0 code, 1 filter, 2 load position. The columns are kept sorted by code, then by
    ''' filter.
    ''' </summary>
    Private CodeList(,) As Integer
    ''' <summary>
    ''' Rows: 0 code, 1 filter, 2 option, indexed by load position.
    ''' </summary>
    Private DataList(,) As Integer
    ''' <summary>
    ''' Rows: 0 the text as loaded, 1 the normalised search text, indexed by load position.
    ''' </summary>
    Private strList(,) As String
    Private bitIni As Boolean

#Region "Clear() As Boolean"
    '検索テーブル（Table）の変数を初期化する。
    '　戻り値:OK
    Public Function Clear() As Boolean
        bitIni = True
        intCount = 0
        intDimCount = 100
        searchWord = ""
        sWord = ""
        ' All three arrays are reallocated empty, so earlier records are discarded.
        ReDim CodeList(3, intDimCount)
        ReDim DataList(3, intDimCount)
        ReDim strList(2, intDimCount)
        Clear = True
    End Function
#End Region
#Region "LoadData() As Boolean"
    '検索テーブルにレコードをセットする。検索テーブルはコード順にセットされる。
    '　戻り値:OK
    Public Function LoadData(ByVal Code As Long, ByVal Moji As String, Optional ByVal Filter As Long = 0, Optional ByVal OptionVal As Integer = 0) As Boolean
        Dim intVal As Integer
        Dim MojiUP As String

        ' Without a prior Clear the call shows the CodeFind_NotClear message and returns False,
        ' adding nothing.
        If bitIni = False Then
            insMsg.MsgDisp(Message.ErrorCodes.CodeFind_NotClear, "CodeFind.LoadData", "", 0)
            Exit Function
        End If
        ' Capacity doubles when full. After Clear, loading the 101st record (intCount = 100) grows
        ' every array to 200. ReDim Preserve can keep the data because only the last dimension
        ' changes.
        If intCount >= intDimCount Then
            ReDim Preserve CodeList(3, intDimCount * 2)
            ReDim Preserve DataList(3, intDimCount * 2)
            ReDim Preserve strList(2, intDimCount * 2)
            intDimCount = intDimCount * 2
        End If
        ' The record's data is written at load position intCount before its key is checked against
        ' the sorted list.
        DataList(0, intCount) = Code
        DataList(1, intCount) = Filter
        DataList(2, intCount) = OptionVal

        strList(0, intCount) = Moji
        MojiUP = StrConv(Moji, VbStrConv.Uppercase)
        MojiUP = StrConv(MojiUP, VbStrConv.Wide)

        ' The leading half-width space exists because the Move functions accept a match only when
        ' IndexOf returns more than 0. Text that begins with the word is then found at 1: "abc" is
        ' stored as " ＡＢＣ", and Word "ab" matches at position 1.
        strList(1, intCount) = Chr(32) & StrConv(MojiUP, VbStrConv.Hiragana)
        ' fncFind also leaves the sorted slot for the new key in intScanRecNext. When the (code,
        ' filter) pair already exists, intCount is not increased. The data just written stays
        ' uncounted and is overwritten by the next load, and the earlier record remains the one
        ' indexed.
        If fncFind(Code, Filter) Then
            '完全に一致するコードが見つかった場合の処置（何もしない）
        ElseIf intScanRecNext < 0 Then
            '検索テーブルの末尾にレコードを追加（該当するコードが存在しない場合）
            CodeList(0, 0) = Code
            ' intScanRecNext stays -1 only for an empty table, so this branch stores the very
            ' first entry at slot 0 with load position 0.
            CodeList(1, 0) = Filter
            CodeList(2, 0) = intCount
            intCount = 1
            ' Every added record moves the cursor back to position 0 and sets EOF and BOF,
            ' wherever the cursor was.
            bitEOF = True
            bitBOF = True
            intRecNo = 0
        ElseIf (intScanRecNext = intCount) Then
            '検索テーブルの末尾にレコードを追加（該当するコードが存在しない場合）
            CodeList(0, intScanRecNext) = Code
            CodeList(1, intScanRecNext) = Filter
            CodeList(2, intScanRecNext) = intCount
            intCount = intCount + 1
            bitEOF = True
            bitBOF = True
            intRecNo = 0
        Else
            '検索テーブル内の挿入場所を見つけて、レコードをセット
            For intVal = intCount - 1 To intScanRecNext Step -1
                CodeList(0, intVal + 1) = CodeList(0, intVal)
                CodeList(1, intVal + 1) = CodeList(1, intVal)
                CodeList(2, intVal + 1) = CodeList(2, intVal)
            Next
            CodeList(0, intScanRecNext) = Code
            CodeList(1, intScanRecNext) = Filter
            CodeList(2, intScanRecNext) = intCount
            intCount = intCount + 1
            bitEOF = True
            bitBOF = True
            intRecNo = 0
        End If
        Return True
    End Function
#End Region

    'Codeの検索用変数
#Region "変数"
    Private intScanRecNo As Integer
    Private intScanRecNext As Integer

#End Region
#Region "Find(code,Filter) As Boolean"
    '検索テーブル内でコードを検索が一致した場合、レコードポインターをコードの場所に移動する。
    '　戻り値:レコードが見つかった場合:True  見つからない場合:False
    Public Function Find(ByVal Code As Long, ByVal Filter As Long) As Boolean
        Dim bitFind As Boolean

        bitFind = fncFind(Code, Filter)
        If bitFind Then
            ' CodeList row 2 turns the sorted slot into the load position that DataList and
            ' strList use.
            intRecNo = CodeList(2, intScanRecNo)
            bitEOF = False
            bitBOF = False
            Return True
        Else
            bitEOF = True
            ' A miss parks the cursor just past the last record, where the Get functions return ""
            ' or 0; BOF keeps its previous value.
            intRecNo = intCount
            Return False
        End If
    End Function
#End Region
    'レコードポインターの設定
#Region "変数"
    Private intRecNo As Integer
#End Region
#Region "MoveFirst(FilterSearch,WordSearch) As Boolean"
    '検索テーブル内の先頭にレコードポインターを移動する。
    '　戻り値:OK
    'FilterSearch:検索テーブル内のFilterが一致したのみで検索終了=True / FilterSearchが False
    '            の場合、Filter値は参照しない
    'WordSearch:検索テーブル内のStringが一致したのみで検索終了=True  /  WordSearchがFalse の場合、
    '          せntWordは参照しない
    Public Function MoveFirst(ByVal FilterSearch As Boolean, ByVal WordSearch As Boolean) As Boolean
        ' Starts at load position 0, and with neither flag set stays there and returns True.
        ' Otherwise it scans forward for the first record whose filter equals Filter and/or whose
        ' search text contains Word. If nothing matches, it returns False with EOF set and the
        ' cursor at intCount.
        If intCount = 0 Then
            bitBOF = True
            bitEOF = True
            intRecNo = 0
            Return False
        End If

        bitBOF = False
        bitEOF = False
        intRecNo = 0
        MoveFirst = True

        If FilterSearch And WordSearch Then
            ' An empty Word ends the call at once: it returns True at position 0 without checking
            ' the filter, even when FilterSearch is also set.
            If sWord = "" Then Exit Function
            Do While intRecNo < intCount
                If (strList(1, intRecNo).IndexOf(sWord) > 0) Then
                    If (DataList(1, intRecNo) = intFilter) Then
                        Return True                     '＊＊＊＊【 ここからの返り値 】＊＊＊
                    End If
                End If
                intRecNo = intRecNo + 1
            Loop
            If intRecNo >= intCount Then
                MoveFirst = False
                bitEOF = True
                bitBOF = False
            End If
        ElseIf FilterSearch And Not WordSearch Then
            Do While intRecNo < intCount
                If (DataList(1, intRecNo) = intFilter) Then
                    Return True                     '＊＊＊＊【 ここからの返り値 】＊＊＊
                End If
                intRecNo = intRecNo + 1
            Loop
            If intRecNo >= intCount Then
                MoveFirst = False
                bitEOF = True
                bitBOF = False
            End If

        ElseIf Not FilterSearch And WordSearch Then
            If sWord = "" Then Exit Function
            Do While intRecNo < intCount
                If (strList(1, intRecNo).IndexOf(sWord) > 0) Then
                    Return True                     '＊＊＊＊【 ここからの返り値 】＊＊＊
                End If
                intRecNo = intRecNo + 1
            Loop
            If intRecNo >= intCount Then
                MoveFirst = False
                bitEOF = True
                bitBOF = False
            End If
        End If
    End Function
#End Region
#Region "MoveLast(FilterSearch,WordSearch) As Boolean"
    '検索テーブル内の最終レコードにレコードポインターを移動する。
    '　戻り値:OK
    'FilterSearch:検索テーブル内のFilterが一致したのみで検索終了=True / FilterSearchが False
    '            の場合、Filter値は参照しない
    'WordSearch:検索テーブル内のStringが一致したのみで検索終了=True / WordSearchがFalse の場
    '          合、WordSearchは参照しない
    Public Function MoveLast(ByVal FilterSearch As Boolean, ByVal WordSearch As Boolean) As Boolean
        ' Mirrors MoveFirst from the last record backwards. If nothing matches, it returns False
        ' with BOF set and the cursor at -1.
        If intCount = 0 Then
            bitBOF = True
            bitEOF = True
            intRecNo = 0
            Return False
        End If

        bitBOF = False
        bitEOF = False
        intRecNo = intCount - 1
        MoveLast = True

        If FilterSearch And WordSearch Then
            If sWord = "" Then Exit Function
            Do While intRecNo >= 0
                If (strList(1, intRecNo).IndexOf(sWord) > 0) Then
                    If (DataList(1, intRecNo) = intFilter) Then
                        Return True                     '＊＊＊＊【 ここからの返り値 】＊＊＊
                    End If
                End If
                intRecNo = intRecNo - 1
            Loop
            If intRecNo < 0 Then
                MoveLast = False
                bitBOF = True
                bitEOF = False
            End If
        ElseIf FilterSearch And Not WordSearch Then
            Do While intRecNo >= 0
                If (DataList(1, intRecNo) = intFilter) Then
                    Return True                     '＊＊＊＊【 ここからの返り値 】＊＊＊
                End If
                intRecNo = intRecNo - 1
            Loop
            If intRecNo < 0 Then
                MoveLast = False
                bitBOF = True
                bitEOF = False
            End If

        ElseIf Not FilterSearch And WordSearch Then
            If sWord = "" Then Exit Function
            Do While intRecNo >= 0
                If (strList(1, intRecNo).IndexOf(sWord) > 0) Then
                    Return True                     '＊＊＊＊【 ここからの返り値 】＊＊＊
                End If
                intRecNo = intRecNo - 1
            Loop
            If intRecNo < 0 Then
                MoveLast = False
                bitBOF = True
                bitEOF = False
            End If
        End If
    End Function
#End Region
#Region "MoveNext(FilterSearch,WordSearch) As Boolean"
    '【MoveNext】　現在のレコードから後についてレコードポインターを移動する。
    'FilterSearch:検索テーブル内のFilterが一致したのみで検索終了=True / FilterSearchがFalse の場
    '            合、Filter値は参照しない
    'WordSearch:検索テーブル内のStringが一致したのみで検索終了=True / WordSearchがFalse の場合、
    '          WordSearchは参照しない
    '　戻り値:次のレコードが存在する場合:True
    Public Function MoveNext(ByVal FilterSearch As Boolean, ByVal WordSearch As Boolean) As Boolean
        ' Uses the same match rules as MoveFirst, but the scan starts one past the current
        ' position.
        If intCount = 0 Then
            bitBOF = True
            bitEOF = True
            intRecNo = 0
            Return False
        End If

        ' Steps before searching, so the current record is never matched again. Stepping from the
        ' last record, or on from the end, gives EOF and False.
        intRecNo = intRecNo + 1
        If intRecNo >= intCount Then
            bitEOF = True
            bitBOF = False
            MoveNext = False
        Else
            bitBOF = False
            bitEOF = False
            MoveNext = True
        End If

        If FilterSearch And WordSearch Then
            ' With an empty Word the result is only whether the single step stayed inside the
            ' table.
            If sWord = "" Then Exit Function
            Do While intRecNo < intCount
                If (strList(1, intRecNo).IndexOf(sWord) > 0) Then
                    If (DataList(1, intRecNo) = intFilter) Then
                        Return True                     '＊＊＊＊【 ここからの返り値 】＊＊＊
                    End If
                End If
                intRecNo = intRecNo + 1
            Loop
            If intRecNo >= intCount Then
                MoveNext = False
                bitEOF = True
                bitBOF = False
            End If
        ElseIf FilterSearch And Not WordSearch Then
            Do While intRecNo < intCount
                If (DataList(1, intRecNo) = intFilter) Then
                    Return True                     '＊＊＊＊【 ここからの返り値 】＊＊＊
                End If
                intRecNo = intRecNo + 1
            Loop
            If intRecNo >= intCount Then
                MoveNext = False
                bitEOF = True
                bitBOF = False
            End If

        ElseIf Not FilterSearch And WordSearch Then
            If sWord = "" Then Exit Function
            Do While intRecNo < intCount
                If (strList(1, intRecNo).IndexOf(sWord) > 0) Then
                    Return True                     '＊＊＊＊【 ここからの返り値 】＊＊＊
                End If
                intRecNo = intRecNo + 1
            Loop
            If intRecNo >= intCount Then
                MoveNext = False
                bitEOF = True
                bitBOF = False
            End If
        End If
    End Function
#End Region
#Region "MovePervious(FilterSearch:=True,WordSearch:=False) As Boolean"
    '【MovePervious】　現在のレコードから前についてレコードポインターを移動する。
    'FilterSearch:検索テーブル内のFilterが一致したのみで検索終了=True / FilterSearchがFalse の場
    '             合、Filter値は参照しない
    'WordSearch:検索テーブル内のStringが一致したのみで検索終了=True / WordSearchがFalse の場合、
    '          WordSearchは参照しない
    '　戻り値:次のレコードが存在する場合:True
    Public Function MovePervious(ByVal FilterSearch As Boolean, ByVal WordSearch As Boolean) As Boolean
        ' Steps to the previous load position, then scans down with the same rules. Stepping back
        ' from position 0 leaves the cursor at -1 with BOF set and returns False.
        If intCount = 0 Then
            bitBOF = True
            bitEOF = True
            intRecNo = 0
            Return False
        End If

        intRecNo = intRecNo - 1
        If intRecNo < 0 Then
            bitEOF = False
            bitBOF = True
            MovePervious = False
        Else
            bitBOF = False
            bitEOF = False
            MovePervious = True
        End If

        If FilterSearch And WordSearch Then
            If sWord = "" Then Exit Function
            Do While intRecNo >= 0
                If (strList(1, intRecNo).IndexOf(sWord) > 0) Then
                    If (DataList(1, intRecNo) = intFilter) Then
                        Return True                     '＊＊＊＊【 ここからの返り値 】＊＊＊
                    End If
                End If
                intRecNo = intRecNo - 1
            Loop
            If intRecNo < 0 Then
                MovePervious = False
                bitBOF = True
                bitEOF = False
            End If
        ElseIf FilterSearch And Not WordSearch Then
            Do While intRecNo >= 0
                If (DataList(1, intRecNo) = intFilter) Then
                    Return True                     '＊＊＊＊【 ここからの返り値 】＊＊＊
                End If
                intRecNo = intRecNo - 1
            Loop
            If intRecNo < 0 Then
                MovePervious = False
                bitBOF = True
                bitEOF = False
            End If

        ElseIf Not FilterSearch And WordSearch Then
            If sWord = "" Then Exit Function
            Do While intRecNo >= 0
                If (strList(1, intRecNo).IndexOf(sWord) > 0) Then
                    Return True                     '＊＊＊＊【 ここからの返り値 】＊＊＊
                End If
                intRecNo = intRecNo - 1
            Loop
            If intRecNo < 0 Then
                MovePervious = False
                bitBOF = True
                bitEOF = False
            End If
        End If
    End Function
#End Region
    '現在のレコード値の抽出
    '　戻り値:コード　または　文字列
#Region "GetString() As String"
    Public Function GetString() As String
        ' The Get functions read the current record by load position. With the cursor at -1 or at
        ' intCount after a failed move or Find, they return "" or 0 instead.
        If 0 <= intRecNo And intRecNo < intCount Then
            Return strList(0, intRecNo)
        End If
        Return ""
    End Function
#End Region
#Region "GetCode() As Integer"
    Public Function GetCode() As Integer
        If 0 <= intRecNo And intRecNo < intCount Then
            Return DataList(0, intRecNo)
        End If
        Return 0
    End Function
#End Region
#Region "GetFilter() As Integer"
    Public Function GetFilter() As Integer
        If 0 <= intRecNo And intRecNo < intCount Then
            Return DataList(1, intRecNo)
        End If
        Return 0
    End Function
#End Region
#Region "GetOption() As Integer"
    Public Function GetOption() As Integer
        If 0 <= intRecNo And intRecNo < intCount Then
            Return DataList(2, intRecNo)
        End If
        Return 0
    End Function
#End Region

#Region "fncFind(code,Filter) As Boolean"
    Private Function fncFind(ByVal Code As Long, ByVal Filter As Long) As Boolean
        ' Searches CodeList ordered by code, then filter. A hit returns True with intScanRecNo as
        ' the sorted slot. A miss returns False with intScanRecNext as the slot where the key
        ' belongs, or -1 when the table is empty.
        Dim FirstRec As Long
        Dim LastRec As Long
        Dim CurRec As Long

        intScanRecNo = 1
        intScanRecNext = -1

        FirstRec = 0
        LastRec = intCount - 1
        If LastRec < 0 Then
            Return False
        End If

        ' Testing both ends first settles keys outside the range, or equal to an end, at once. The
        ' loop is reached only when the key lies strictly between the entries at FirstRec and
        ' LastRec.
        If (CodeList(0, FirstRec) = Code) Then
            If (CodeList(1, FirstRec) = Filter) Then
                intScanRecNo = FirstRec
                Return True
            ElseIf (CodeList(1, FirstRec) > Filter) Then
                intScanRecNext = FirstRec
                Return False
            End If
        ElseIf (CodeList(0, FirstRec) > Code) Then
            intScanRecNext = FirstRec
            Return False
        End If

        If (CodeList(0, LastRec) = Code) Then
            If (CodeList(1, LastRec) = Filter) Then
                intScanRecNo = LastRec
                Return True
            ElseIf (CodeList(1, LastRec) < Filter) Then
                intScanRecNext = LastRec + 1
                Return False
            End If
        ElseIf (CodeList(0, LastRec) < Code) Then
            intScanRecNext = LastRec + 1
            Return False
        End If

        Do
            ' Int floors the midpoint. When the midpoint equals FirstRec the two slots are
            ' adjacent, so the key belongs at LastRec. With codes 10, 20, 30 and key 25: CurRec 1
            ' moves FirstRec to 1, the next midpoint is 1 again, and intScanRecNext becomes 2.
            CurRec = Int((FirstRec + LastRec) / 2)
            If (CurRec = FirstRec) Then
                intScanRecNext = LastRec
                Return False
            End If
            If (CodeList(0, CurRec) = Code) Then
                If (CodeList(1, CurRec) = Filter) Then
                    intScanRecNo = CurRec
                    Return True
                ElseIf (CodeList(1, CurRec) > Filter) Then
                    ' Entries with equal codes are ordered by filter, so the filter decides which
                    ' half is kept.
                    LastRec = CurRec
                Else
                    FirstRec = CurRec
                End If
            ElseIf (CodeList(0, CurRec) > Code) Then
                LastRec = CurRec
            Else
                FirstRec = CurRec
            End If
        Loop
    End Function
#End Region
#End Region

End Class
