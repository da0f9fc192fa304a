''' <summary>
''' Acts as a cursor over the rows of the shared PubClass grid table. It reads and moves the current
''' row index kept in insPub.Records, and reads or writes that row's cells, colour columns, combo
''' filter and option columns, edit mode, change flag and lock flag. The Move functions scan forward
''' or backward with fncRecordFilterCheck and keep the DataSetBOF and DataSetEOF flags that the row
''' accessors check first. Every Function returns a neutral value at once while insPub.ErrorNo is
''' non-zero, so one failure blocks later calls until ErrorNo is cleared; failures are reported
''' through Message.MsgDisp, whose return becomes the new ErrorNo. Accessors fail with Record_BOF or
''' Record_EOF when the cursor is off the filtered rows, so a Move call that returned True comes
''' first.
''' </summary>
Public Class _CurrentRecord
    ''' <summary>
    ''' Overwritten in New with the caller's PubClass, which holds the table, column definitions,
    ''' filters, cursor position and error code that every member uses.
    ''' </summary>
    Private insPub As New PubClass
    ''' <summary>
    ''' Used only to report errors; each MsgDisp result is stored as insPub.ErrorNo.
    ''' </summary>
    Private insMsg As New Message

    '************************************************************************************
    ' モジュール関数 : 新規作成
    ' 戻  り  値  : なし
    Public Sub New(ByVal SinsPub As PubClass)
        ' All later calls read and write their state through this object, so the cursor position
        ' and error code live there, not in this class.
        insPub = SinsPub
    End Sub

    <System.ComponentModel.Description("レコードの先頭を判定")> _
    Public ReadOnly Property BOF() As Boolean
        Get
            ' Reads the shared flag directly, with none of the ErrorNo checks the functions make;
            ' MoveFirst and MovePervious set it True when their scan finds no accepted row.
            BOF = insPub.Records.DataSetBOF
        End Get
    End Property

    <System.ComponentModel.Description("レコードの末尾を判定")> _
    Public ReadOnly Property EOF() As Boolean
        Get
            ' Set True by MoveFirst, MoveLast, MoveNext and MoveRecord when their scan finds no
            ' row that fncRecordFilterCheck accepts.
            EOF = insPub.Records.DataSetEOF
        End Get
    End Property

    <System.ComponentModel.Description("フィルター動作中の行番号を取得")> _
    Public ReadOnly Property GetRecrodNo() As Integer
        Get
            ' Returns the raw DataSetRecNo without the BOF, EOF or range checks of RecordNo, so
            ' after a scan that ran off the table it can be -1 or Rows.Count.
            GetRecrodNo = insPub.Records.DataSetRecNo
        End Get
    End Property

    '************************************************************************************
    ' モジュール関数 : 指定セル背景色設定
    ' 戻  り  値  : True      =   正常終了
    '               False     =   エラー発生
    Public Function CellBackColor(ByVal ColumnName As String, Optional ByVal ColorValue As System.Drawing.Color = Nothing) As Boolean

        ' Writes a text form of ColorValue into the table column named by ColorColumnNameBack for
        ' this column, on the current row; the data column itself is not touched. The Exit
        ' Function paths return the Boolean default, False.
        Dim strColorColumn As String
        Dim intRecord As Integer
        Dim intColumn As Integer

        '----- エラーチェック -----
        If Not (insPub.ErrorNo = Message.ErrorCodes.No_Error) Then
            ' A pending error from an earlier call stops the method before anything is read or
            ' written.
            Return False
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        ' Each failed check below records its code in ErrorNo and leaves through Exit Function,
        ' which returns False.
        If insPub.Records.DataSetBOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_BOF, "CurrentRecord.CellBackColor", "", 0)
            Exit Function
        End If
        If insPub.Records.DataSetEOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_EOF, "CurrentRecord.CellBackColor", "", 0)
            Exit Function
        End If

        ' DataSetRecNo must index an existing row: with 3 rows, 0 to 2 pass and 3 is reported as
        ' Record_RangeOver together with the number.
        intRecord = insPub.Records.DataSetRecNo
        If intRecord < 0 Or intRecord >= insPub.DataSets.GridTable.Rows.Count Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, _
                                            "CurrentRecord.CellBackColor", "", _
                                            intRecord)
            Exit Function
        End If

        ' fncColumnNameToNo gives a negative index for a name it cannot match, which is reported
        ' as Column_NameError with the name.
        intColumn = insPub.fncColumnNameToNo(ColumnName, False)
        If intColumn < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, _
                                            "CurrentRecord.CellBackColor", ColumnName, 0)
            Exit Function
        End If

        strColorColumn = insPub.Columns(intColumn).ColorColumnNameBack
        ' An empty string in the colour column is the no-colour value these branches write.
        If IsDBNull(ColorValue) Then
            insPub.DataSets.GridTable.Rows(intRecord).Item(strColorColumn) = ""
        Else
            If IsNothing(ColorValue) Then
                insPub.DataSets.GridTable.Rows(intRecord).Item(strColorColumn) = ""
            Else
                ' ColorTranslator.ToHtml turns, for example, Color.FromArgb(255, 0, 0) into
                ' "#FF0000".
                insPub.DataSets.GridTable.Rows(intRecord).Item(strColorColumn) = System.Drawing.ColorTranslator.ToHtml(ColorValue)
            End If
        End If

        Return True

    End Function

    '************************************************************************************
    ' モジュール関数 : 指定セル前景色設定
    ' 戻  り  値  : True      =   正常終了
    '               False     =   エラー発生
    Public Function CellForeColor(ByVal ColumnName As String, Optional ByVal ColorValue As System.Drawing.Color = Nothing) As Boolean

        ' Same checks and encoding as CellBackColor; only the target column, the one named by
        ' ColorColumnNameFore, differs.
        Dim strColorColumn As String
        Dim intRecord As Integer
        Dim intColumn As Integer

        '----- エラーチェック -----
        If Not (insPub.ErrorNo = Message.ErrorCodes.No_Error) Then
            Return False
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        If insPub.Records.DataSetBOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_BOF, "CurrentRecord.CellFoerColor", "", 0)
            Exit Function
        End If
        If insPub.Records.DataSetEOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_EOF, "CurrentRecord.CellFoerColor", "", 0)
            Exit Function
        End If

        intRecord = insPub.Records.DataSetRecNo
        If intRecord < 0 Or intRecord >= insPub.DataSets.GridTable.Rows.Count Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, _
                                            "CurrentRecord.CellFoerColor", "", _
                                            intRecord)
            Exit Function
        End If

        intColumn = insPub.fncColumnNameToNo(ColumnName, False)
        If intColumn < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, _
                                            "CurrentRecord.CellFoerColor", ColumnName, 0)
            Exit Function
        End If

        ' Writing the fore colour leaves the back colour column of the same row as it was.
        strColorColumn = insPub.Columns(intColumn).ColorColumnNameFore
        If IsDBNull(ColorValue) Then
            insPub.DataSets.GridTable.Rows(intRecord).Item(strColorColumn) = ""
        Else
            If IsNothing(ColorValue) Then
                insPub.DataSets.GridTable.Rows(intRecord).Item(strColorColumn) = ""
            Else
                insPub.DataSets.GridTable.Rows(intRecord).Item(strColorColumn) = System.Drawing.ColorTranslator.ToHtml(ColorValue)
            End If
        End If

        Return True

    End Function

    '************************************************************************************
    ' モジュール関数 : 指定セルへの移動
    ' 戻  り  値  : True      =   正常終了
    '               False     =   エラー発生
    Public Function CellMove(ByVal ColumnName As String) As Object
        ' Puts the grid's current cell on the given column of the current record. The return type
        ' is Object: Nothing when an earlier error is pending, False on a failed check here, True
        ' after the move.
        Dim intGridLine As Integer
        Dim intRecord As Integer
        Dim intColumn As Integer

        '----- エラーチェック -----
        If Not (insPub.ErrorNo = Message.ErrorCodes.No_Error) Then
            Return Nothing
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        If insPub.Records.DataSetBOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_BOF, "CurrentRecord.CellMove", "", 0)
            Return False
        End If
        If insPub.Records.DataSetEOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_EOF, "CurrentRecord.CellMove", "", 0)
            Return False
        End If

        '----- レコード情報取得 -----
        intRecord = insPub.Records.DataSetRecNo
        If intRecord < 0 Or intRecord >= insPub.DataSets.GridTable.Rows.Count Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, _
                                            "CurrentRecord.CellMove", "", _
                                            intRecord)
            Return False
        End If

        intColumn = insPub.fncColumnNameToNo(ColumnName, False)
        If intColumn < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, _
                                            "CurrentRecord.CellMove", ColumnName, 0)
            Return False
        End If

        ' The record index counts table rows while fncCellMove takes a grid line, so the record is
        ' converted first.
        intGridLine = insPub.fncRecordLineToGridLine(intRecord)

        insPub.fncCellMove(intColumn, intGridLine)

        Return True
    End Function

    '************************************************************************************
    ' モジュール関数 : レコード変更判定
    ' 戻  り  値  : False   =   未更新
    '               True    =   更新
    Public Function Changed() As Boolean
        ' Reads the row's change flag from the column named by Systems.ChangeField: any value
        ' other than RecordNonChanged counts as changed. Delete resets this flag to
        ' RecordNonChanged, so a deleted row reads as unchanged.
        Dim intRecord As Integer
        Dim enumEditMode As LineEditMode
        Dim blnChanged As Boolean

        '----- エラーチェック -----
        If Not (insPub.ErrorNo = Message.ErrorCodes.No_Error) Then
            Return False
        End If

        '----- 変数初期化 -----
        enumEditMode = LineEditMode.Unknown
        ' blnChanged stays False on every error path, so an error reads the same as an unchanged
        ' row unless ErrorNo is checked.
        blnChanged = False

        insPub.ErrorNo = Message.ErrorCodes.No_Error
        If insPub.Records.DataSetBOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_BOF, "CurrentRecord.Changed", "", 0)
            Return blnChanged
        End If
        If insPub.Records.DataSetEOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_EOF, "CurrentRecord.Changed", "", 0)
            Return blnChanged
        End If

        '----- レコード情報取得 -----
        intRecord = insPub.Records.DataSetRecNo
        If intRecord < 0 Or intRecord >= insPub.DataSets.GridTable.Rows.Count Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, _
                                            "CurrentRecord.Changed", "", _
                                            intRecord)
            Return blnChanged
        End If

        ' CInt expects a number in the change column; a DBNull there makes the conversion throw.
        If DataStatus.RecordNonChanged = CInt(insPub.DataSets.GridTable.Rows(intRecord).Item(insPub.Systems.ChangeField)) Then
            blnChanged = False
        Else
            blnChanged = True
        End If

        Return blnChanged

    End Function

    '************************************************************************************
    ' モジュール関数 : コンボフィルター設定値の設定・取得
    ' 戻  り  値  : 設定前のフィルター値
    Public Function ComboFilter(ByVal ColumnName As String, Optional ByVal ValueData As Integer? = Nothing) As Integer
        ' Reads, and optionally writes, the integer filter value of a drop-down column on the
        ' current record, kept in the table column named by ComboFilterColumnName. Returns the
        ' value held before the write, or 0 on any error.
        Dim intRecord As Integer
        Dim intColumn As Integer
        Dim intCurValue As Integer
        Dim strFilterColumn As String

        '----- エラーチェック -----
        If Not (insPub.ErrorNo = Message.ErrorCodes.No_Error) Then
            Return 0        ' エラー
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        If insPub.Records.DataSetBOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_BOF, "CurrentRecord.ComboFilter", "", 0)
            Return 0
        End If
        If insPub.Records.DataSetEOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_EOF, "CurrentRecord.ComboFilter", "", 0)
            Return 0
        End If

        '----- レコード番号チェック -----
        intRecord = insPub.Records.DataSetRecNo
        If intRecord < 0 Or intRecord >= insPub.DataSets.GridTable.Rows.Count Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, _
                                            "CurrentRecord.ComboFilter", "", _
                                            intRecord)
            Return 0
        End If
        '----- コンボフィルター用列チェック -----
        intColumn = insPub.fncColumnNameToNo(ColumnName, False)
        If intColumn < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, _
                                            "CurrentRecord.ComboFilter", ColumnName, 0)
            Return 0
        End If
        ' Only DropDown and DropDownList columns have a filter column; any other type is rejected
        ' with Combo_NotDropDown.
        If insPub.Columns(intColumn).Type <> ColumnType.DropDown AndAlso _
            insPub.Columns(intColumn).Type <> ColumnType.DropDownList Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Combo_NotDropDown, _
                                            "CurrentRecord.ComboFilter", ColumnName, 0)
            Return 0
        End If

        strFilterColumn = insPub.Columns(intColumn).ComboFilterColumnName
        '----- フィルター設定値取得 -----
        ' A DBNull filter, on a record added without AddFilter, reads as 0.
        If Not IsDBNull(insPub.DataSets.GridTable.Rows(intRecord).Item(strFilterColumn)) Then
            ' CInt throws if the stored value is not numeric; DBNull is kept out by the test
            ' above.
            intCurValue = CInt(insPub.DataSets.GridTable.Rows(intRecord).Item(strFilterColumn))
        End If
        ' A call with only ColumnName reads; a given value is written and the cell redisplayed.
        If Not IsNothing(ValueData) Then
            ' Example: a stored 2 and ValueData 5 writes 5, redraws the cell with 5 and returns 2.
            insPub.DataSets.GridTable.Rows(intRecord).Item(strFilterColumn) = ValueData
            insPub.fncValueToControlDisp(intColumn, intRecord, "", ValueData)
        End If

        Return intCurValue
    End Function

    '************************************************************************************
    ' モジュール関数 : オプション文字列設定値の設定・取得
    ' 戻  り  値  : 設定前のオプション値
    Public Function ComboOption(ByVal ColumnName As String, Optional ByVal ValueData As Integer? = Nothing) As Integer
        ' Same contract as ComboFilter, but on the column named by ComboOptionColumnName; returns
        ' the previous value, or 0 on any error.
        Dim intRecord As Integer
        Dim intColumn As Integer
        Dim intCurValue As Integer
        Dim strColumnName As String

        '----- エラーチェック -----
        If Not (insPub.ErrorNo = Message.ErrorCodes.No_Error) Then
            Return 0        ' エラー
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        If insPub.Records.DataSetBOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_BOF, "CurrentRecord.ComboOption", "", 0)
            Return 0
        End If
        If insPub.Records.DataSetEOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_EOF, "CurrentRecord.ComboOption", "", 0)
            Return 0
        End If

        '----- レコード番号チェック -----
        intRecord = insPub.Records.DataSetRecNo
        If intRecord < 0 Or intRecord >= insPub.DataSets.GridTable.Rows.Count Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, _
                                            "CurrentRecord.ComboOption", "", _
                                            intRecord)
            Return 0
        End If
        '----- コンボフィルター用列チェック -----
        intColumn = insPub.fncColumnNameToNo(ColumnName, False)
        If intColumn < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, _
                                            "CurrentRecord.ComboOption", ColumnName, 0)
            Return 0
        End If
        If insPub.Columns(intColumn).Type <> ColumnType.DropDown AndAlso _
            insPub.Columns(intColumn).Type <> ColumnType.DropDownList Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Combo_NotDropDown, _
                                            "CurrentRecord.ComboOption", ColumnName, 0)
            Return 0
        End If

        strColumnName = insPub.Columns(intColumn).ComboOptionColumnName
        '----- オプション文字列設定 -----
        If IsDBNull(insPub.DataSets.GridTable.Rows(intRecord).Item(strColumnName)) Then
            intCurValue = 0
        Else
            intCurValue = CInt(insPub.DataSets.GridTable.Rows(intRecord).Item(strColumnName))
        End If
        ' As in ComboFilter, a call with only ColumnName reads. Unlike ComboFilter, the cell
        ' display is not refreshed after a write.
        If Not IsNothing(ValueData) Then
            insPub.DataSets.GridTable.Rows(intRecord).Item(strColumnName) = ValueData
        End If

        Return intCurValue
    End Function

    '************************************************************************************
    ' モジュール関数 : 現在のレコードを削除レコードとする
    ' 戻  り  値  : True    =   正常終了
    '               False   =   エラー発生
    Public Function Delete() As Boolean
        ' Marks the current record as deleted in its edit-mode column instead of removing the
        ' DataRow, so the row stays in GridTable and later scans decide whether it is still
        ' visited. Returns False on a pending error, BOF, EOF, a locked row or an index outside
        ' the table.
        Dim enumEditMode As LineEditMode
        Dim intRecord As Integer
        '----- エラーチェック -----
        If Not (insPub.ErrorNo = Message.ErrorCodes.No_Error) Then
            Return False
        End If
        If insPub.Records.DataSetBOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_BOF, "CurrentRecord.Delete", "", 0)
            Return False
        End If
        If insPub.Records.DataSetEOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_EOF, "CurrentRecord.Delete", "", 0)
            Return False
        End If

        '----- 更新禁止レコードなら関数を抜ける -----
        If CInt(insPub.DataSets.GridTable.Rows(insPub.Records.DataSetRecNo).Item(insPub.Systems.LockField)) = LineLockMode.Lock Then
            ' A row whose lock column equals LineLockMode.Lock cannot be deleted; the method
            ' returns False without setting ErrorNo.
            Return False
        End If

        If (0 <= insPub.Records.DataSetRecNo) And (insPub.Records.DataSetRecNo < insPub.DataSets.GridTable.Rows.Count) Then

            intRecord = insPub.Records.DataSetRecNo
            ' Mapping: NoEdit and Edited become Deleted, NewLine and NewEdit become
            ' DeletedNewLine, both deleted modes stay as they are, and any other value becomes
            ' Deleted. A row added and then deleted therefore keeps a mode distinct from a deleted
            ' row that was not new.
            enumEditMode = CType(insPub.DataSets.GridTable.Rows(insPub.Records.DataSetRecNo).Item(insPub.Systems.EditField), LineEditMode)
            '----- レコード編集状態取得 -----
            If enumEditMode = LineEditMode.NoEdit Then
                enumEditMode = LineEditMode.Deleted
            ElseIf enumEditMode = LineEditMode.Edited Then
                enumEditMode = LineEditMode.Deleted
            ElseIf enumEditMode = LineEditMode.NewLine Then
                enumEditMode = LineEditMode.DeletedNewLine
            ElseIf enumEditMode = LineEditMode.NewEdit Then
                enumEditMode = LineEditMode.DeletedNewLine
            ElseIf enumEditMode = LineEditMode.Deleted Then
                enumEditMode = LineEditMode.Deleted
            ElseIf enumEditMode = LineEditMode.DeletedNewLine Then
                enumEditMode = LineEditMode.DeletedNewLine
            Else
                enumEditMode = LineEditMode.Deleted
            End If
            '----- 削除レコード設定 -----
            insPub.DataSets.GridTable.Rows(intRecord).Item(insPub.Systems.EditField) = enumEditMode
            ' The change flag is cleared, so Changed returns False for the deleted row.
            insPub.DataSets.GridTable.Rows(intRecord).Item(insPub.Systems.ChangeField) = DataStatus.RecordNonChanged

            Return True
        Else
            Return False
        End If


    End Function

    '************************************************************************************
    ' モジュール関数 : 編集モード設定
    ' 戻  り  値  : 更新後の編集モード
    Public Function EditSet() As LineEditMode
        ' Moves the current record one step into an edited state and returns the mode now stored:
        ' NewLine becomes NewEdit, NoEdit and Unknown become Edited, and edited or deleted modes
        ' are kept. On an error or a locked row it returns Unknown and writes nothing.
        Dim enumEditMode As LineEditMode
        Dim intRecord As Integer

        '----- エラーチェック -----
        If Not (insPub.ErrorNo = Message.ErrorCodes.No_Error) Then
            Return LineEditMode.Unknown
        End If
        enumEditMode = LineEditMode.Unknown

        insPub.ErrorNo = Message.ErrorCodes.No_Error
        If insPub.Records.DataSetBOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_BOF, "CurrentRecord.EditSet", "", 0)
            Return enumEditMode
        End If
        If insPub.Records.DataSetEOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_EOF, "CurrentRecord.EditSet", "", 0)
            Return enumEditMode
        End If

        '----- レコード番号チェック -----
        intRecord = insPub.Records.DataSetRecNo
        If intRecord < 0 Or intRecord >= insPub.DataSets.GridTable.Rows.Count Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, _
                                            "CurrentRecord.EditSet", "", _
                                            intRecord)
            Return enumEditMode
        End If

        '----- 更新禁止レコードなら関数を抜ける -----
        If CInt(insPub.DataSets.GridTable.Rows(intRecord).Item(insPub.Systems.LockField)) = LineLockMode.Lock Then
            Return enumEditMode
        End If

        ' A mode that no case names, such as NoSet, is returned as read, with no write.
        enumEditMode = CType(insPub.DataSets.GridTable.Rows(intRecord).Item(insPub.Systems.EditField), LineEditMode)
        '----- 編集状態を一段階変更 -----
        Select Case enumEditMode
            Case LineEditMode.Deleted, LineEditMode.DeletedNewLine
                ' 削除状態はそのまま(この場合処理はそのまま)
            Case LineEditMode.Edited, LineEditMode.NewEdit
                ' 編集状態はそのまま(この場合処理はそのまま)
            Case LineEditMode.NewLine
                insPub.DataSets.GridTable.Rows(intRecord).Item(insPub.Systems.EditField) = LineEditMode.NewEdit
                enumEditMode = LineEditMode.NewEdit
            Case LineEditMode.NoEdit
                insPub.DataSets.GridTable.Rows(intRecord).Item(insPub.Systems.EditField) = LineEditMode.Edited
                enumEditMode = LineEditMode.Edited
            Case LineEditMode.Unknown
                insPub.DataSets.GridTable.Rows(intRecord).Item(insPub.Systems.EditField) = LineEditMode.Edited
                enumEditMode = LineEditMode.Edited
        End Select

        ' Unknown comes back only on an error or a locked row, since a stored Unknown is turned
        ' into Edited above.
        Return enumEditMode

    End Function

    '************************************************************************************
    ' モジュール関数 ： フィルター処理
    ' 戻  り  値  : True          正常
    '               False         エラー発生
    ' 機能説明  ： 取り出し条件を保持する領域へ情報を設定する
    Public Function Filter(ByVal FilterMode As LineStatus) As Boolean
        '----- エラーチェック -----
        If Not (insPub.ErrorNo = Message.ErrorCodes.No_Error) Then
            Return False
        End If
        ' FilterMode is read as a six-bit mask; values outside 1 to 63 return False and change
        ' neither Filters nor ErrorNo.
        Dim intFilterMode As Integer = FilterMode
        If intFilterMode >= 64 Then
            Return False
        End If
        If intFilterMode <= 0 Then
            Return False
        End If

        ' Bits are taken from the top: 32 NewDel, 16 NewEdit, 8 NewLine, 4 NormalDel, 2
        ' NormalEdit, 1 NormalLine. Example: 37 sets NewDel (37-32=5), clears NewEdit and NewLine,
        ' sets NormalDel (5-4=1), clears NormalEdit and sets NormalLine.
        If intFilterMode >= 32 Then
            insPub.Filters.NewDel = True
            intFilterMode -= 32
        Else
            insPub.Filters.NewDel = False
        End If
        If intFilterMode >= 16 Then
            insPub.Filters.NewEdit = True
            intFilterMode -= 16
        Else
            insPub.Filters.NewEdit = False
        End If
        If intFilterMode >= 8 Then
            insPub.Filters.NewLine = True
            intFilterMode -= 8
        Else
            insPub.Filters.NewLine = False
        End If
        If intFilterMode >= 4 Then
            insPub.Filters.NormalDel = True
            intFilterMode -= 4
        Else
            insPub.Filters.NormalDel = False
        End If
        If intFilterMode >= 2 Then
            insPub.Filters.NormalEdit = True
            intFilterMode -= 2
        Else
            insPub.Filters.NormalEdit = False
        End If
        If intFilterMode >= 1 Then
            insPub.Filters.NormalLine = True
        Else
            insPub.Filters.NormalLine = False
        End If

        ' The cursor is not moved or rechecked here; only the flags in Filters change.
        Return True
    End Function

    '************************************************************************************
    ' モジュール関数 ： フィルター削除レコード非表示
    ' 戻  り  値  : True          正常
    '               False         エラー発生
    Public Function FilterNotDelete() As Boolean
        '----- エラーチェック -----
        If Not (insPub.ErrorNo = Message.ErrorCodes.No_Error) Then Return False

        ' Same flags as Filter with mask 27 (16+8+2+1): the four non-deleted kinds are on, NewDel
        ' and NormalDel off.
        insPub.Filters.NewDel = False
        insPub.Filters.NewEdit = True
        insPub.Filters.NewLine = True
        insPub.Filters.NormalDel = False
        insPub.Filters.NormalEdit = True
        insPub.Filters.NormalLine = True

        Return True
    End Function

    '************************************************************************************
    ' モジュール関数 : 指定セルが日付型で日付があればTrue、それ以外ならFalseを返す
    ' 戻  り  値  : True      =   日付型
    '               False     =   日付型以外
    Public Function IsDay(ByVal ColumnName As String) As Boolean
        ' The column index is used only for the type test and the name check; the cell itself is
        ' read from GridTable by ColumnName, so the name must match a table column.
        Dim intColumn As Integer
        Dim blnIsDay As Boolean

        ' Starts as True and is only ever cleared. DBNull, a column that is neither DateTimeType
        ' nor DateType, text that is no date, or a date on the first day gives False.
        blnIsDay = True
        '----- エラーチェック -----
        If Not (insPub.ErrorNo = Message.ErrorCodes.No_Error) Then
            Return False
        End If

        If insPub.Records.DataSetBOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_BOF, "CurrentRecord.IsDay", "", 0)
            Return False
        End If
        If insPub.Records.DataSetEOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_EOF, "CurrentRecord.IsDay", "", 0)
            Return False
        End If

        intColumn = insPub.fncColumnNameToNo(ColumnName, False)
        If intColumn < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, _
                                            "CurrentRecord.IsDay", ColumnName, 0)
            Return False
        End If

        '----- レコード情報取得 -----
        If IsDBNull(insPub.DataSets.GridTable.Rows(insPub.Records.DataSetRecNo).Item(ColumnName)) Then
            blnIsDay = False
        ElseIf insPub.Columns(intColumn).Type = ColumnType.DateTimeType Then
            ' The value is first tested as text with IsDate, then converted with CDate; a date
            ' before 0001/1/2 can only fall on 0001/1/1, so a stored DateTime.MinValue gives
            ' False.
            If IsDate(CStr(insPub.DataSets.GridTable.Rows(insPub.Records.DataSetRecNo).Item(ColumnName))) Then
                If CDate(insPub.DataSets.GridTable.Rows(insPub.Records.DataSetRecNo).Item(ColumnName)) < CDate("0001/1/2") Then
                    blnIsDay = False
                End If
            Else
                blnIsDay = False
            End If
        ElseIf insPub.Columns(intColumn).Type = ColumnType.DateType Then
            If IsDate(CStr(insPub.DataSets.GridTable.Rows(insPub.Records.DataSetRecNo).Item(ColumnName))) Then
                If CDate(insPub.DataSets.GridTable.Rows(insPub.Records.DataSetRecNo).Item(ColumnName)) < CDate("0001/1/2") Then
                    blnIsDay = False
                End If
            Else
                blnIsDay = False
            End If
        Else
            blnIsDay = False
        End If

        Return blnIsDay
    End Function

    '************************************************************************************
    ' モジュール関数 : 指定セルがNullならtrue、それ以外ならfalseを返す
    ' 戻  り  値  : True      =   NULLセル
    '               False     =   データセル
    Public Function IsNull(ByVal ColumnName As String) As Boolean
        ' Works like IsDay for date columns in reverse: DBNull, non-date text or a date before
        ' 0001/1/2 gives True. For any other column type only DBNull gives True, so every
        ' non-DBNull value there gives False.
        Dim intColumn As Integer
        Dim blnIsNULL As Boolean

        blnIsNULL = False
        '----- エラーチェック -----
        If Not (insPub.ErrorNo = Message.ErrorCodes.No_Error) Then
            ' Errors also return False, the same as a non-null answer; only ErrorNo tells the two
            ' apart.
            Return False
        End If

        If insPub.Records.DataSetBOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_BOF, "CurrentRecord.IsNull", "", 0)
            Return False
        End If
        If insPub.Records.DataSetEOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_EOF, "CurrentRecord.IsNull", "", 0)
            Return False
        End If

        intColumn = insPub.fncColumnNameToNo(ColumnName, False)
        If intColumn < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, _
                                            "CurrentRecord.IsNull", ColumnName, 0)
            Return False
        End If

        '----- レコード情報取得 -----
        If IsDBNull(insPub.DataSets.GridTable.Rows(insPub.Records.DataSetRecNo).Item(ColumnName)) Then
            blnIsNULL = True
        ElseIf insPub.Columns(intColumn).Type = ColumnType.DateTimeType Then
            If IsDate(CStr(insPub.DataSets.GridTable.Rows(insPub.Records.DataSetRecNo).Item(ColumnName))) Then
                If CDate(insPub.DataSets.GridTable.Rows(insPub.Records.DataSetRecNo).Item(ColumnName)) < CDate("0001/1/2") Then
                    blnIsNULL = True
                End If
            Else
                blnIsNULL = True
            End If
        ElseIf insPub.Columns(intColumn).Type = ColumnType.DateType Then
            If IsDate(CStr(insPub.DataSets.GridTable.Rows(insPub.Records.DataSetRecNo).Item(ColumnName))) Then
                If CDate(insPub.DataSets.GridTable.Rows(insPub.Records.DataSetRecNo).Item(ColumnName)) < CDate("0001/1/2") Then
                    blnIsNULL = True
                End If
            Else
                blnIsNULL = True
            End If
        End If

        Return blnIsNULL
    End Function

    '************************************************************************************
    ' モジュール関数 : キー情報を返す
    ' 戻  り  値  : キー番号
    Public Function KeyCode() As Long
        ' Returns the current record's value from the column named by Systems.KeyField, widened to
        ' Long. 0 is also the result on any error, so a key of 0 is told from a failure only
        ' through ErrorNo.
        Dim intRecord As Integer

        '----- エラーチェック -----
        If Not (insPub.ErrorNo = Message.ErrorCodes.No_Error) Then
            Return 0
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        If insPub.Records.DataSetBOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_BOF, "CurrentRecord.KeyCode", "", 0)
            Return 0
        End If
        If insPub.Records.DataSetEOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_EOF, "CurrentRecord.KeyCode", "", 0)
            Return 0
        End If

        '----- レコード情報取得 -----
        intRecord = insPub.Records.DataSetRecNo
        If intRecord < 0 Or intRecord > insPub.DataSets.GridTable.Rows.Count Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, _
                                            "CurrentRecord.KeyCode", "", _
                                            intRecord)
            Return 0
        End If

        ' CLng of a DBNull key throws.
        Return CLng(insPub.DataSets.GridTable.Rows(intRecord).Item(insPub.Systems.KeyField))

    End Function

    '************************************************************************************
    ' モジュール関数 : レコードロック
    ' 戻  り  値  : レコードの現在のロック状態
    '               True      ロック
    '               False     ロック無し
    Public Function Lock(Optional ByVal LockMode As Boolean? = Nothing) As Boolean
        ' Reports whether the current record is locked and, when LockMode is given, stores Lock or
        ' NoLock in its lock column and sets the row's editable grid cells to match. Delete,
        ' EditSet and Status leave a locked row's edit mode as it is.
        Dim intRecord As Integer
        Dim intGridLine As Integer = 0
        Dim blnLock As Boolean

        '----- エラーチェック -----
        If Not (insPub.ErrorNo = Message.ErrorCodes.No_Error) Then
            Return False
        End If

        insPub.ErrorNo = Message.ErrorCodes.No_Error
        If insPub.Records.DataSetBOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_BOF, "CurrentRecord.Lock", "", 0)
            Return False
        End If
        If insPub.Records.DataSetEOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_EOF, "CurrentRecord.Lock", "", 0)
            Return False
        End If

        '----- レコード位置取得 -----
        intRecord = insPub.Records.DataSetRecNo
        If intRecord < 0 Or intRecord > insPub.DataSets.GridTable.Rows.Count Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, "CurrentRecord.Lock", _
                                                       "", intRecord)
            Return False
        End If

        ' Any lock value other than NoLock counts as locked.
        If LineLockMode.NoLock = CInt(insPub.DataSets.GridTable.Rows(intRecord).Item(insPub.Systems.LockField)) Then
            blnLock = False
        Else
            blnLock = True
        End If

        ' Lock() with no argument only reads. The value returned is the lock state before any
        ' write.
        If Not IsNothing(LockMode) Then
            ' IIf picks the enum value from the Boolean: True stores Lock, False stores NoLock.
            insPub.DataSets.GridTable.Rows(RecordNo()).Item(insPub.Systems.LockField) = IIf(LockMode, LineLockMode.Lock, LineLockMode.NoLock)
            ' The table row is mapped to its grid line; a negative line leaves the grid cells as
            ' they are, while the lock column has already been written.
            intGridLine = insPub.fncRecordLineToGridLine(intRecord)
            '----- データ設定列の制御設定 -----
            If intGridLine >= 0 Then
                Dim i As Integer
                Dim strColumnName As String

                ' Only columns whose EditType is EditMode are changed; the other columns keep
                ' their ReadOnly state. Systems.ColumnCount bounds the loop over Columns.
                For i = 0 To insPub.Systems.ColumnCount - 1
                    If insPub.Columns(i).EditType = CellEdit.EditMode Then
                        strColumnName = insPub.Columns(i).Name
                        ' DGV is indexed by column name and grid line; ReadOnly takes LockMode, so
                        ' locking makes these cells read-only and unlocking makes them writable.
                        insPub.Controls.DGV(strColumnName, intGridLine).ReadOnly = LockMode
                    End If
                Next
            End If
        End If

        Return blnLock

    End Function

    '************************************************************************************
    ' モジュール関数 : データセットの先頭にカレントレコード位置を移動
    ' 戻  り  値  : True      =   移動成功
    '               False     =   該当レコード無し、またはエラー発生
    Public Function MoveFirst() As Boolean
        ' Scans from row 0 for the first row fncRecordFilterCheck accepts. Example: with 5 rows
        ' where only rows 1 and 3 pass, DataSetRecNo ends at 1 and True is returned; with no
        ' passing row it ends at Rows.Count and both BOF and EOF are set True.
        Dim intRecords As Integer

        '----- エラーチェック -----
        If Not (insPub.ErrorNo = Message.ErrorCodes.No_Error) Then
            Return False
        End If

        '----- 先頭レコード位置を取得 -----
        intRecords = insPub.DataSets.GridTable.Rows.Count
        ' Starts at 0 whatever the previous position, so an earlier scan that ran off the table
        ' does not change the result.
        insPub.Records.DataSetRecNo = 0     ' レコード位置の初期化

        While insPub.Records.DataSetRecNo < intRecords
            If insPub.fncRecordFilterCheck(insPub.Records.DataSetRecNo) Then
                insPub.Records.DataSetBOF = False
                insPub.Records.DataSetEOF = False
                Return True
            End If
            insPub.Records.DataSetRecNo += 1
        End While

        insPub.Records.DataSetBOF = True
        insPub.Records.DataSetEOF = True
        Return False
    End Function

    '************************************************************************************
    ' モジュール関数 : データセットの末尾にカレントレコード位置を移動
    ' 戻  り  値  : True      =   移動成功
    '               False     =   該当レコード無し、またはエラー発生
    Public Function MoveLast() As Boolean
        '----- エラーチェック -----
        If Not (insPub.ErrorNo = Message.ErrorCodes.No_Error) Then
            Return False
        End If

        '----- 末尾レコード位置を取得 -----
        insPub.Records.DataSetRecNo = insPub.DataSets.GridTable.Rows.Count - 1       ' レコード位置の初期化

        ' Scans backward from the last row; on success both flags are cleared. When no row passes,
        ' DataSetRecNo ends at -1 and EOF is set True.
        While insPub.Records.DataSetRecNo >= 0
            If insPub.fncRecordFilterCheck(insPub.Records.DataSetRecNo) Then
                insPub.Records.DataSetBOF = False
                insPub.Records.DataSetEOF = False
                Return True
            End If
            insPub.Records.DataSetRecNo -= 1
        End While

        insPub.Records.DataSetEOF = True
        Return False
    End Function

    '************************************************************************************
    ' モジュール関数 : データセットの次のコードードにカレントレコード位置を移動
    ' 戻  り  値  : True      =   移動成功
    '               False     =   該当レコード無し、またはエラー発生
    Public Function MoveNext() As Boolean
        ' Steps past the current row to the next row the filter check accepts. With rows 1 and 3
        ' passing and the cursor on 1, the result is 3; a further call ends at Rows.Count with EOF
        ' True and returns False, and a call after that is refused with Record_EofMove.
        Dim intRecords As Integer
        '----- エラーチェック -----
        If Not (insPub.ErrorNo = Message.ErrorCodes.No_Error) Then
            Return False
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        If insPub.Records.DataSetEOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_EofMove, "CurrentRecord.MoveNext", "", 0)
            Return False
        End If
        '----- 次レコード位置を取得 -----
        intRecords = insPub.DataSets.GridTable.Rows.Count
        ' Incrementing before the loop skips the current row, so repeated MoveNext calls visit
        ' each passing row once.
        insPub.Records.DataSetRecNo += 1     ' 次のレコード位置
        While insPub.Records.DataSetRecNo < intRecords
            If insPub.fncRecordFilterCheck(insPub.Records.DataSetRecNo) Then
                insPub.Records.DataSetBOF = False
                insPub.Records.DataSetEOF = False
                Return True
            End If
            insPub.Records.DataSetRecNo += 1
        End While

        insPub.Records.DataSetEOF = True
        Return False
    End Function

    '************************************************************************************
    ' モジュール関数 : データセットの前コードードにカレントレコード位置を移動
    ' 戻  り  値  : True      =   移動成功
    '               False     =   該当レコード無し、またはエラー発生
    Public Function MovePervious() As Boolean
        '----- エラーチェック -----
        If Not (insPub.ErrorNo = Message.ErrorCodes.No_Error) Then
            Return False
        End If
        ' Works like MoveNext going backward: from row 3, with rows 1 and 3 passing, it lands on
        ' 1; one more call ends at -1 with BOF True and returns False, and a call made while BOF
        ' is True is refused with Record_BofMove.
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        If insPub.Records.DataSetBOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_BofMove, "CurrentRecord.MovePervious", "", 0)
            Return False
        End If
        '----- 前レコード位置を取得 -----
        insPub.Records.DataSetRecNo -= 1     ' 前のレコード位置

        While insPub.Records.DataSetRecNo >= 0
            If insPub.fncRecordFilterCheck(insPub.Records.DataSetRecNo) Then
                insPub.Records.DataSetBOF = False
                insPub.Records.DataSetEOF = False
                Return True
            End If
            insPub.Records.DataSetRecNo -= 1
        End While

        insPub.Records.DataSetBOF = True
        Return False
    End Function

    '************************************************************************************
    ' モジュール関数 : 指定レコードにカレントレコード位置を移動
    ' 戻  り  値  : True      =   移動成功
    '               False     =   該当レコード無し、またはエラー発生
    Public Function MoveRecord(ByVal RecordNo As Integer) As Boolean
        ' Jumps to RecordNo, or forward to the first passing row after it when that row is
        ' filtered out. Example: with rows 1 and 3 passing, MoveRecord(2) lands on 3 and returns
        ' True; MoveRecord(4) ends at Rows.Count with EOF True.
        Dim intRecords As Integer
        '----- エラーチェック -----
        If Not (insPub.ErrorNo = Message.ErrorCodes.No_Error) Then
            Return False
        End If
        intRecords = insPub.DataSets.GridTable.Rows.Count

        ' An index outside the table sets ErrorNo and leaves the cursor where it was, unlike a
        ' filtered-out target, which only sets EOF after the scan.
        If RecordNo < 0 Or RecordNo >= intRecords Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, _
                                            "CurrentRecord.MoveRecord", "", _
                                            RecordNo)
            Return False
        End If

        '----- 指定レコード位置を取得 -----
        insPub.Records.DataSetRecNo = RecordNo
        While insPub.Records.DataSetRecNo < intRecords
            If insPub.fncRecordFilterCheck(insPub.Records.DataSetRecNo) Then
                insPub.Records.DataSetBOF = False
                insPub.Records.DataSetEOF = False
                Return True
            End If
            insPub.Records.DataSetRecNo += 1
        End While

        insPub.Records.DataSetEOF = True
        Return False

    End Function

    '************************************************************************************
    ' モジュール関数 : カレントレコード位置を返す
    ' 戻  り  値  : レコード位置
    Public Function RecordNo() As Integer
        ' Checked form of the GetRecrodNo property: returns DataSetRecNo only while the cursor is
        ' on a row, otherwise 0 with ErrorNo set, so 0 means both the first row and an error.
        Dim intRecord As Integer

        '----- エラーチェック -----
        If Not (insPub.ErrorNo = Message.ErrorCodes.No_Error) Then
            Return 0
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        If insPub.Records.DataSetBOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_BOF, "CurrentRecord.RecordNo", "", 0)
            Return 0
        End If
        If insPub.Records.DataSetEOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_EOF, "CurrentRecord.RecordNo", "", 0)
            Return 0
        End If

        '----- レコード情報取得 -----
        intRecord = insPub.Records.DataSetRecNo
        If intRecord < 0 Or intRecord >= insPub.DataSets.GridTable.Rows.Count Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, _
                                            "CurrentRecord.RecordNo", "", _
                                            intRecord)
            Return 0
        End If

        Return intRecord

    End Function

    '************************************************************************************
    ' モジュール関数 : レコードの編集状態取得
    ' 戻  り  値  : LineEditMode            編集状態
    '               NoEdit                    更新無し
    '               Edited                    更新済
    '               NewLine                   新規行追加
    '               NewEdit                   新規行追加後更新
    '               Deleted                   削除行
    '               DeletedNewLine            行追加後、削除行
    '               NoSet                     編集データ無し
    '               Unknown                   不明
    Public Function Status(Optional ByVal StatusType As LineEditMode = LineEditMode.NoSet) As LineEditMode
        ' Returns the current record's stored edit mode and, when StatusType is not NoSet,
        ' overwrites it with StatusType unless the row is locked. On success the returned value is
        ' the mode read before any write: Status(LineEditMode.Edited) on a NewLine row returns
        ' NewLine and stores Edited.
        Dim enumEditMode As LineEditMode
        Dim intRecord As Integer

        '----- エラーチェック -----
        If Not (insPub.ErrorNo = Message.ErrorCodes.No_Error) Then
            Return LineEditMode.Unknown
        End If
        enumEditMode = LineEditMode.Unknown

        insPub.ErrorNo = Message.ErrorCodes.No_Error
        If insPub.Records.DataSetBOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_BOF, "CurrentRecord.Status", "", 0)
            Return enumEditMode
        End If
        If insPub.Records.DataSetEOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_EOF, "CurrentRecord.Status", "", 0)
            Return enumEditMode
        End If

        '----- レコード情報取得 -----
        intRecord = insPub.Records.DataSetRecNo
        If intRecord < 0 Or intRecord >= insPub.DataSets.GridTable.Rows.Count Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, _
                                            "CurrentRecord.Status", "", _
                                            intRecord)
            Return enumEditMode
        End If

        enumEditMode = CType(insPub.DataSets.GridTable.Rows(intRecord).Item(insPub.Systems.EditField), LineEditMode)
        If Not (StatusType = LineEditMode.NoSet) Then
            ' A locked row keeps its mode; the caller gets the old mode either way, so the return
            ' value alone does not show whether the write happened.
            If CInt(insPub.DataSets.GridTable.Rows(intRecord).Item(insPub.Systems.LockField)) = LineLockMode.Lock Then
                Return enumEditMode
            Else
                insPub.DataSets.GridTable.Rows(intRecord).Item(insPub.Systems.EditField) = StatusType
            End If
        End If

        Return enumEditMode

    End Function

    '************************************************************************************
    ' モジュール関数 : 指定レコードの値取得
    ' 戻  り  値  : 取得値
    Public Function Value(ByVal ColumnName As String, _
                            Optional ByVal ValueData As Object = Nothing, _
                            Optional ByVal DataNULL As Boolean = False) As Object
        ' Reads the named cell of the current record and can replace it: DataNULL clears the cell,
        ' otherwise a ValueData that is not Nothing is stored. Either write redraws the visible
        ' cell through fncValueToControlDisp, and the value from before the write is returned.
        Dim intRecord As Integer
        Dim objCurValue As Object
        Dim intColumn As Integer

        '----- エラーチェック -----
        If Not (insPub.ErrorNo = Message.ErrorCodes.No_Error) Then
            Return Nothing
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        If insPub.Records.DataSetBOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_BOF, "CurrentRecord.Value", "", 0)
            ' The return type is Object: a pending error gives Nothing, while a failed check here
            ' gives the Boolean False, which looks the same as a stored False.
            Return False
        End If
        If insPub.Records.DataSetEOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_EOF, "CurrentRecord.Value", "", 0)
            Return False
        End If

        '----- レコード情報取得 -----
        intRecord = insPub.Records.DataSetRecNo
        If intRecord < 0 Or intRecord >= insPub.DataSets.GridTable.Rows.Count Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, _
                                            "CurrentRecord.Value", "", _
                                            intRecord)
            Return False
        End If

        intColumn = insPub.fncColumnNameToNo(ColumnName, False)
        If intColumn < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, _
                                            "CurrentRecord.Value", ColumnName, 0)
            Return False
        End If

        ' Runs before the read, so whatever it writes into GridTable is part of the value
        ' returned.
        insPub.fncEdittingDataUpdate()

        objCurValue = insPub.DataSets.GridTable.Rows(intRecord).Item(ColumnName)
        ' fncNullCheck, given the column index, decides what the raw cell value becomes before it
        ' is returned.
        objCurValue = insPub.fncNullCheck(intColumn, objCurValue)

        ' DataNULL takes precedence over ValueData: Value("X", 5, True) clears the cell and
        ' ignores 5.
        If DataNULL Then
            insPub.DataSets.GridTable.Rows(intRecord).Item(ColumnName) = Nothing
            insPub.fncValueToControlDisp(intColumn, intRecord, "", "")
        Else
            If Not IsNothing(ValueData) Then
                insPub.DataSets.GridTable.Rows(intRecord).Item(ColumnName) = ValueData
                insPub.fncValueToControlDisp(intColumn, intRecord, "", ValueData)
            End If
        End If

        ' objCurValue was read before any write, so a write call returns the old value.
        Return objCurValue

    End Function

End Class
