' Works on the record under the grid's current cell. Each public function first checks the shared
' error number in the PubClass instance and returns a default if an earlier call left an error. It
' then maps the DataGridView row to a GridTable row through fncGridLineToRecordLine, and reads or
' writes that row's hidden system columns (edit, change, lock, color and combo) or its user
' columns. Most functions also record the cursor row and record in insPub.Cursors before they
' work. Getter/setter pairs return the value held before any write. A bad column name stores
' MsgDisp's return as the new ErrorNo, so later calls on the same PubClass return their defaults
' while it differs from No_Error.
Imports DbGridEx.Message

Public Class _CurrentGrid
    'シュミレーションモデル用=========>
    Dim insPub As New PubClass
    ''' <summary>
    ''' Reports errors; its MsgDisp return value becomes insPub.ErrorNo.
    ''' </summary>
    Dim insMsg As New Message
    Public Sub New(ByVal SinsPub As PubClass)
        insPub = SinsPub
    End Sub
    ''' <summary>
    ''' Gives the display row of the current cell, not the GridTable record; it needs a current
    ''' cell, since CurrentCell is Nothing when there is none.
    ''' </summary>
    <System.ComponentModel.Description("カーソルがあるグリッドの行番号")> _
    Public ReadOnly Property RowIndex() As Integer
        Get
            Return insPub.Controls.DGV.CurrentCell.RowIndex
        End Get
    End Property
    'シュミレーションモデル用<=========
    Public Function CellBackColor( _
            ByVal ColumnName As String, _
            Optional ByVal ColorValue As Color = Nothing) _
         As Boolean

        ' A pending error from any earlier call on the shared PubClass makes this a no-op
        ' returning False.
        If insPub.ErrorNo <> ErrorCodes.No_Error Then
            Return False
        End If
        insPub.ErrorNo = ErrorCodes.No_Error

        Dim ColumnIndex As Integer
        Dim DB0ColumnName As String
        Dim RecordLine As Integer

        ' fncColumnNameToNo gives a negative index for an unknown name; that case sets ErrorNo,
        ' while an empty grid below returns False without setting it.
        ColumnIndex = insPub.fncColumnNameToNo(ColumnName, False)
        If ColumnIndex < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(ErrorCodes.Column_NameError, "CurrentGrid.CellBackColor", ColumnName, 0)
            Return False
        End If
        If insPub.Controls.DGV.RowCount = 0 Then
            Return False
        End If

        'カーソル位置の更新
        insPub.Cursors.FocusY = insPub.Controls.DGV.CurrentCellAddress.Y
        ' The grid order can differ from table order, because the view is sorted (see
        ' ValueChange), so the display row is mapped to the GridTable row before writing.
        RecordLine = insPub.fncGridLineToRecordLine(insPub.Cursors.FocusY)
        insPub.Cursors.FocusRecordNo = RecordLine
        ' The color is not stored in the user column but in the separate column this setting
        ' names, as an HTML color string.
        DB0ColumnName = insPub.Columns(ColumnIndex).ColorColumnNameBack

        If IsDBNull(ColorValue) Then
            insPub.DataSets.GridTable.Rows(RecordLine).Item(DB0ColumnName) = ""
        ElseIf IsNothing(ColorValue) Then
            insPub.DataSets.GridTable.Rows(RecordLine).Item(DB0ColumnName) = ""
        Else
            ' ColorTranslator.ToHtml turns, for example, Color.FromArgb(255, 0, 0) into "#FF0000";
            ' an empty string in the column means no explicit color.
            insPub.DataSets.GridTable.Rows(RecordLine).Item(DB0ColumnName) = ColorTranslator.ToHtml(ColorValue)
        End If

        Return True
    End Function
    ''' <summary>
    ''' Same steps as CellBackColor, but writes the column named by ColorColumnNameFore.
    ''' </summary>
    Public Function CellForeColor( _
            ByVal ColumnName As String, _
            Optional ByVal ColorValue As Color = Nothing) _
         As Boolean

        If insPub.ErrorNo <> ErrorCodes.No_Error Then
            Return False
        End If
        insPub.ErrorNo = ErrorCodes.No_Error

        Dim ColumnIndex As Integer
        Dim DB0ColumnName As String
        Dim RecordLine As Integer

        ColumnIndex = insPub.fncColumnNameToNo(ColumnName, False)
        If ColumnIndex < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(ErrorCodes.Column_NameError, "CurrentGrid.CellBackColor", ColumnName, 0)
            Return False
        End If
        If insPub.Controls.DGV.RowCount = 0 Then
            Return False
        End If

        'カーソル位置の更新
        insPub.Cursors.FocusY = insPub.Controls.DGV.CurrentCellAddress.Y
        RecordLine = insPub.fncGridLineToRecordLine(insPub.Cursors.FocusY)
        insPub.Cursors.FocusRecordNo = RecordLine
        ' Fore and back colors live in different hidden columns, so setting one never clears the
        ' other.
        DB0ColumnName = insPub.Columns(ColumnIndex).ColorColumnNameFore

        If IsDBNull(ColorValue) Then
            insPub.DataSets.GridTable.Rows(RecordLine).Item(DB0ColumnName) = ""
        ElseIf IsNothing(ColorValue) Then
            insPub.DataSets.GridTable.Rows(RecordLine).Item(DB0ColumnName) = ""
        Else
            insPub.DataSets.GridTable.Rows(RecordLine).Item(DB0ColumnName) = ColorTranslator.ToHtml(ColorValue)
        End If

        Return True
    End Function

    ''' <summary>
    ''' True when the current record's change flag holds anything other than RecordNonChanged; an
    ''' empty grid gives False.
    ''' </summary>
    Public Function Changed() As Boolean

        Dim RecordLine As Integer
        Dim RtnVal As Boolean

        If insPub.ErrorNo <> ErrorCodes.No_Error Then
            ' Return Nothing in a Boolean function yields False, so a pending error reads as "not
            ' changed".
            Return Nothing
        End If
        insPub.ErrorNo = ErrorCodes.No_Error

        If insPub.Controls.DGV.RowCount <= 0 Then
            Return False
        End If

        ' Uses CurrentCell.RowIndex and leaves insPub.Cursors untouched, unlike the setters.
        RecordLine = insPub.fncGridLineToRecordLine(insPub.Controls.DGV.CurrentCell.RowIndex)
        If CInt(insPub.DataSets.GridTable.Rows(RecordLine).Item(insPub.Systems.ChangeField)) = DataStatus.RecordNonChanged Then
            RtnVal = False
        Else
            RtnVal = True
        End If

        Return RtnVal

    End Function

    ''' <summary>
    ''' Reads and optionally writes the integer filter kept for a combo column in its
    ''' ComboFilterColumnName column; only DropDown and DropDownList columns are accepted.
    ''' </summary>
    Public Function ComboFilter(ByVal ColumnName As String, Optional ByVal SetValue As Integer? = Nothing) As Integer

        Dim ColumnIndex As Integer
        Dim RecordLine As Integer
        Dim RtnVal As Integer = 0
        Dim ColumnName0 As String

        If insPub.ErrorNo <> ErrorCodes.No_Error Then
            ' In an Integer function Return Nothing yields 0, the same as a DBNull filter or an
            ' empty grid, so ErrorNo is what tells these apart.
            Return Nothing
        End If
        insPub.ErrorNo = ErrorCodes.No_Error

        ColumnIndex = insPub.fncColumnNameToNo(ColumnName, False)
        If ColumnIndex < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(ErrorCodes.Column_NameError, "CurrentGrid.ComboFilter", ColumnName, 0)
            Return Nothing
        End If
        If insPub.Columns(ColumnIndex).Type <> ColumnType.DropDown AndAlso insPub.Columns(ColumnIndex).Type <> ColumnType.DropDownList Then
            insPub.ErrorNo = insMsg.MsgDisp(ErrorCodes.Combo_NotDropDown, "CurrentGrid.ComboFilter", ColumnName, 0)
            Return Nothing
        End If

        If insPub.Controls.DGV.RowCount = 0 Then
            Return 0
        End If
        insPub.Cursors.FocusY = insPub.Controls.DGV.CurrentCellAddress.Y
        RecordLine = insPub.fncGridLineToRecordLine(insPub.Cursors.FocusY)
        insPub.Cursors.FocusRecordNo = RecordLine

        ColumnName0 = insPub.Columns(ColumnIndex).ComboFilterColumnName

        ' The value returned is the one held before the write below. A DBNull filter reads as 0.
        If IsDBNull(insPub.DataSets.GridTable.Rows(RecordLine).Item(ColumnName0)) Then
            RtnVal = 0
        Else
            RtnVal = CInt(insPub.DataSets.GridTable.Rows(RecordLine).Item(ColumnName0))
        End If
        ' An omitted SetValue boxes to Nothing, so the call only reads; for example, with 3 stored
        ' and SetValue 5 it returns 3 and leaves 5 in the column.
        If IsNothing(SetValue) = False Then
            insPub.DataSets.GridTable.Rows(RecordLine).Item(ColumnName0) = SetValue
        End If

        Return RtnVal

    End Function
    ''' <summary>
    ''' Same as ComboFilter, but against the column named by ComboOptionColumnName; error messages
    ''' still carry the ComboFilter label.
    ''' </summary>
    Public Function ComboOption(ByVal ColumnName As String, Optional ByVal SetValue As Integer? = Nothing) As Integer

        Dim ColumnIndex As Integer
        Dim RecordLine As Integer
        Dim RtnVal As Integer = 0
        Dim ColumnName0 As String

        If insPub.ErrorNo <> ErrorCodes.No_Error Then
            Return Nothing
        End If
        insPub.ErrorNo = ErrorCodes.No_Error

        ColumnIndex = insPub.fncColumnNameToNo(ColumnName, False)
        If ColumnIndex < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(ErrorCodes.Column_NameError, "CurrentGrid.ComboFilter", ColumnName, 0)
            Return Nothing
        End If
        If insPub.Columns(ColumnIndex).Type <> ColumnType.DropDown AndAlso insPub.Columns(ColumnIndex).Type <> ColumnType.DropDownList Then
            insPub.ErrorNo = insMsg.MsgDisp(ErrorCodes.Combo_NotDropDown, "CurrentGrid.ComboFilter", ColumnName, 0)
            Return Nothing
        End If

        If insPub.Controls.DGV.RowCount = 0 Then
            Return 0
        End If
        insPub.Cursors.FocusY = insPub.Controls.DGV.CurrentCellAddress.Y
        RecordLine = insPub.fncGridLineToRecordLine(insPub.Cursors.FocusY)
        insPub.Cursors.FocusRecordNo = RecordLine

        ' Option and filter are separate hidden columns, so setting one leaves the other as it
        ' was.
        ColumnName0 = insPub.Columns(ColumnIndex).ComboOptionColumnName

        If IsDBNull(insPub.DataSets.GridTable.Rows(RecordLine).Item(ColumnName0)) Then
            RtnVal = 0
        Else
            RtnVal = CInt(insPub.DataSets.GridTable.Rows(RecordLine).Item(ColumnName0))
        End If

        If IsNothing(SetValue) = False Then
            insPub.DataSets.GridTable.Rows(RecordLine).Item(ColumnName0) = SetValue
        End If

        Return RtnVal

    End Function
    '機能説明：
    '   グリッドのデータを削除・未登録データの場合は消去状態にする
    Public Function Delete() As Boolean
        ' Marks the current record as deleted instead of removing it from GridTable, so later
        ' processing can still see the row by its edit state.
        Dim RecordLine As Integer
        Dim RtnVal As Boolean = False

        '前処理チェック
        If insPub.ErrorNo <> ErrorCodes.No_Error Then
            ' Unlike most functions here, ErrorNo is not reset after this check.
            Return Nothing
        End If

        'カーソル位置情報の更新
        insPub.Cursors.FocusY = insPub.Controls.DGV.CurrentCell.RowIndex
        RecordLine = insPub.fncGridLineToRecordLine(insPub.Cursors.FocusY)
        insPub.Cursors.FocusRecordNo = RecordLine

        'レコードがロックされていれば異常終了
        If CInt(insPub.DataSets.GridTable.Rows(RecordLine).Item(insPub.Systems.LockField)) = LineLockMode.Lock Then
            ' A locked record is left unchanged and the call returns False (Return Nothing in a
            ' Boolean) without setting an error.
            Return Nothing
        End If

        '編集状態の更新処理（編集状態による処理の違いは行わない)
        Dim EditMode As LineEditMode
        ' New rows (NewLine, NewEdit) become DeletedNewLine and all others become Deleted, so a
        ' never-stored row stays distinguishable from a stored one; already-deleted states are
        ' kept, which makes a repeat call harmless.
        EditMode = insPub.DataSets.GridTable.Rows(RecordLine).Item(insPub.Systems.EditField)
        If EditMode = LineEditMode.Deleted Then
            EditMode = LineEditMode.Deleted
        ElseIf EditMode = LineEditMode.DeletedNewLine Then
            EditMode = LineEditMode.DeletedNewLine
        ElseIf EditMode = LineEditMode.Edited Then
            EditMode = LineEditMode.Deleted
        ElseIf EditMode = LineEditMode.NewEdit Then
            EditMode = LineEditMode.DeletedNewLine
        ElseIf EditMode = LineEditMode.NewLine Then
            EditMode = LineEditMode.DeletedNewLine
        ElseIf EditMode = LineEditMode.NoEdit Then
            EditMode = LineEditMode.Deleted
        Else
            EditMode = LineEditMode.Deleted
        End If
        insPub.DataSets.GridTable.Rows(RecordLine).Item(insPub.Systems.EditField) = EditMode

        '変更フラグのセット
        insPub.DataSets.GridTable.Rows(RecordLine).Item(insPub.Systems.ChangeField) = DataStatus.RecordNonChanged

        RtnVal = True
        Return RtnVal

    End Function
    ''' <summary>
    ''' Moves the current record into an edited state: NewLine becomes NewEdit and NoEdit becomes
    ''' Edited, while any other state, deleted ones included, is left alone.
    ''' </summary>
    Public Function EditSet() As Boolean
        Dim RecordLine As Integer
        Dim RtnVal As Boolean = False

        If insPub.ErrorNo <> ErrorCodes.No_Error Then
            Return Nothing
        End If

        ' An empty grid or a locked record returns False with no error set.
        If insPub.Controls.DGV.RowCount <= 0 Then
            Return False
        End If
        RecordLine = insPub.fncGridLineToRecordLine(insPub.Controls.DGV.CurrentCell.RowIndex)

        '現在行のステータスチェック
        If CInt(insPub.DataSets.GridTable.Rows(RecordLine).Item(insPub.Systems.LockField)) = LineLockMode.Lock Then
            Return False
        End If

        '編集状態の更新処理（編集状態による処理の違いは行わない)
        Dim fld1 As LineEditMode

        fld1 = insPub.DataSets.GridTable.Rows(RecordLine).Item(insPub.Systems.EditField)
        If fld1 = LineEditMode.NewLine Then
            insPub.DataSets.GridTable.Rows(RecordLine).Item(insPub.Systems.EditField) _
                = LineEditMode.NewEdit
        ElseIf fld1 = LineEditMode.NoEdit Then
            insPub.DataSets.GridTable.Rows(RecordLine).Item(insPub.Systems.EditField) _
                = LineEditMode.Edited
        End If

        Return True

    End Function

    ''' <summary>
    ''' True only when the current record's value in the column parses as a date; for DateTime and
    ''' Date columns, a value before 0001/1/2 also counts as no date.
    ''' </summary>
    Public Function IsDay(ByVal ColumnName As String) As Boolean
        IsDay = False
        If insPub.ErrorNo <> ErrorCodes.No_Error Then
            Exit Function
        End If
        insPub.ErrorNo = ErrorCodes.No_Error

        Dim ColumnIndex As Integer
        Dim RecordLine As Integer

        ColumnIndex = insPub.fncColumnNameToNo(ColumnName, False)
        If ColumnIndex < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(ErrorCodes.Column_NameError, "CurrentGrid.IsDay", ColumnName, 0)
            Exit Function
        End If

        'カーソル位置の更新
        insPub.Cursors.FocusY = insPub.Controls.DGV.CurrentCell.RowIndex
        RecordLine = insPub.fncGridLineToRecordLine(insPub.Cursors.FocusY)
        insPub.Cursors.FocusRecordNo = RecordLine


        ' DBNull gives False before any parse is tried.
        If IsDBNull(insPub.DataSets.GridTable.Rows(RecordLine).Item(ColumnName)) Then
            IsDay = False
            Exit Function
        End If
        If IsDate(CStr(insPub.DataSets.GridTable.Rows(RecordLine).Item(ColumnName))) = True Then
            IsDay = True
            If insPub.Columns(ColumnIndex).Type = ColumnType.DateTimeType Then
                If IsDate(CStr(insPub.DataSets.GridTable.Rows(RecordLine).Item(ColumnName))) = True Then
                    ' With the cutoff one day after the earliest DateTime, a stored 0001/01/01 in
                    ' a DateType column gives False, while 2020/05/01 gives True.
                    If CDate(insPub.DataSets.GridTable.Rows(RecordLine).Item(ColumnName)) < CDate("0001/1/2") Then
                        IsDay = False
                    End If
                Else
                    IsDay = False
                End If
            ElseIf insPub.Columns(ColumnIndex).Type = ColumnType.DateType Then
                If IsDate(CStr(insPub.DataSets.GridTable.Rows(RecordLine).Item(ColumnName))) = True Then
                    If CDate(insPub.DataSets.GridTable.Rows(RecordLine).Item(ColumnName)) < CDate("0001/1/2") Then
                        IsDay = False
                    End If
                Else
                    IsDay = False
                End If
            End If
        Else
            IsDay = False
        End If

    End Function

    ''' <summary>
    ''' Counts DBNull as null in every column type; in DateTime and Date columns it also counts a
    ''' value that does not parse as a date, or one before 0001/1/2, as null.
    ''' </summary>
    Public Function IsNull(ByVal ColumnName As String) As Boolean
        IsNull = False
        If insPub.ErrorNo <> ErrorCodes.No_Error Then
            Exit Function
        End If
        insPub.ErrorNo = ErrorCodes.No_Error

        Dim ColumnIndex As Integer
        Dim RecordLine As Integer

        ColumnIndex = insPub.fncColumnNameToNo(ColumnName, False)
        If ColumnIndex < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(ErrorCodes.Column_NameError, "CurrentGrid.IsNull", ColumnName, 0)
            Exit Function
        End If

        'カーソル位置の更新
        insPub.Cursors.FocusY = insPub.Controls.DGV.CurrentCell.RowIndex
        RecordLine = insPub.fncGridLineToRecordLine(insPub.Cursors.FocusY)
        insPub.Cursors.FocusRecordNo = RecordLine

        If IsDBNull(insPub.DataSets.GridTable.Rows(RecordLine).Item(ColumnName)) Then
            IsNull = True
        Else
            IsNull = False
            ' Other column types stop at the DBNull test, so a text column holding an empty string
            ' gives False.
            If insPub.Columns(ColumnIndex).Type = ColumnType.DateTimeType Then
                If IsDate(CStr(insPub.DataSets.GridTable.Rows(RecordLine).Item(ColumnName))) = True Then
                    If CDate(insPub.DataSets.GridTable.Rows(RecordLine).Item(ColumnName)) < CDate("0001/1/2") Then
                        IsNull = True
                    End If
                Else
                    IsNull = True
                End If
            ElseIf insPub.Columns(ColumnIndex).Type = ColumnType.DateType Then
                If IsDate(CStr(insPub.DataSets.GridTable.Rows(RecordLine).Item(ColumnName))) = True Then
                    If CDate(insPub.DataSets.GridTable.Rows(RecordLine).Item(ColumnName)) < CDate("0001/1/2") Then
                        IsNull = True
                    End If
                Else
                    IsNull = True
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Reads the key straight from the grid cell in the KeyField column rather than from GridTable;
    ''' on a pending error, Return Nothing yields 0.
    ''' </summary>
    Public Function KeyCode() As Long
        If insPub.ErrorNo <> ErrorCodes.No_Error Then
            Return Nothing
        End If

        Dim GridLine As Integer
        ' CurrentCellAddress.Y is -1 when there is no current cell, so the cell lookup needs one
        ' to exist.
        GridLine = insPub.Controls.DGV.CurrentCellAddress.Y

        Return CLng(insPub.Controls.DGV.Item(insPub.Systems.KeyField, GridLine).Value)

    End Function

    '機能説明：
    '   現在カーソル行をロックする
    '引数説明：
    '   ロック時Ｔｒｕｅを入力（省略はロック解除モード）
    '戻り値：
    '   ロック前のロック状態(ロック時"True")を戻す。
    Public Function Lock(Optional ByVal LockMode As Boolean = False) As Boolean

        Dim RecordLine As Integer
        Dim GridLine As Integer
        Dim ColLoop As Integer

        Dim RtnVal As Boolean = False

        '前処理チェック
        If insPub.ErrorNo <> ErrorCodes.No_Error Then
            Return Nothing
        End If
        insPub.ErrorNo = ErrorCodes.No_Error

        'カーソル位置情報の更新
        insPub.Cursors.FocusY = insPub.Controls.DGV.CurrentCell.RowIndex

        RecordLine = insPub.fncGridLineToRecordLine(insPub.Cursors.FocusY)
        insPub.Cursors.FocusRecordNo = RecordLine

        ' The state before the change is kept as the return value: True if the record was locked.
        If CInt(insPub.DataSets.GridTable.Rows(RecordLine).Item(insPub.Systems.LockField)) = LineLockMode.NoLock Then
            RtnVal = False
        Else
            RtnVal = True
        End If

        ' LockMode is a plain Boolean, so this branch runs on every call, and an omitted argument
        ' unlocks the record.
        If IsNothing(LockMode) = False Then

            ' RecordNo here calls this class's RecordNo function, which maps CurrentCellAddress.Y
            ' again, so it names the same record as RecordLine while the current cell stays put.
            insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.LockField) = IIf(LockMode = True, LineLockMode.Lock, LineLockMode.NoLock)

            '編集モードに応じたグリッド内容の処理
            GridLine = insPub.fncRecordLineToGridLine(RecordLine)
            If GridLine >= 0 Then
                Dim ColName As String
                For ColLoop = 0 To insPub.Systems.ColumnCount - 1
                    ' Only columns whose EditType is EditMode follow the lock; other columns keep
                    ' their own ReadOnly state.
                    If insPub.Columns(ColLoop).EditType = CellEdit.EditMode Then
                        ColName = insPub.Columns(ColLoop).Name
                        insPub.Controls.DGV(ColName, GridLine).ReadOnly = LockMode
                    End If
                Next ColLoop
            End If
        End If
        Return RtnVal
    End Function
    ''' <summary>
    ''' Gets and optionally sets ReadOnly on the grid cell at the cursor row, a display setting tied
    ''' to the grid line rather than a GridTable value; the return value is the state before the
    ''' write.
    ''' </summary>
    Public Function ReadOnlyMode(ByVal ColumnName As String, Optional ByVal SetValue As Boolean? = Nothing) As Boolean

        Dim RecordLine As Integer
        Dim RtnVal As Boolean = False
        Dim ColumnIndex As Integer

        '前処理チェック
        If insPub.ErrorNo <> ErrorCodes.No_Error Then
            Return False
        End If

        ColumnIndex = insPub.fncColumnNameToNo(ColumnName, False)
        If ColumnIndex < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(ErrorCodes.Column_NameError, "CurrentGrid.ReadOnlyMode", ColumnName, 0)
            Return RtnVal
        End If

        'カーソル位置情報の更新
        insPub.Cursors.FocusY = insPub.Controls.DGV.CurrentCell.RowIndex
        RecordLine = insPub.fncGridLineToRecordLine(insPub.Cursors.FocusY)
        insPub.Cursors.FocusRecordNo = RecordLine

        RtnVal = insPub.Controls.DGV.Item(ColumnName, insPub.Cursors.FocusY).ReadOnly

        If IsNothing(SetValue) = False Then
            ' An omitted SetValue boxes to Nothing, so the call only reads.
            insPub.Controls.DGV.Item(ColumnName, insPub.Cursors.FocusY).ReadOnly = SetValue
        End If
        Return RtnVal

    End Function
    ''' <summary>
    ''' Maps the current display row to its GridTable index without touching insPub.Cursors.
    ''' </summary>
    Public Function RecordNo() As Integer
        '前処理チェック
        If insPub.ErrorNo <> ErrorCodes.No_Error Then
            ' A pending error gives 0, the same value as the first record, so callers must check
            ' ErrorNo to tell them apart.
            Return Nothing
        End If
        Dim GridLine As Integer
        Dim RecordLine As Integer

        'Ｙ軸の更新
        GridLine = insPub.Controls.DGV.CurrentCellAddress.Y

        'XY座標によるレコードの特定
        RecordLine = insPub.fncGridLineToRecordLine(GridLine)
        RecordNo = RecordLine

    End Function
    ''' <summary>
    ''' Makes the given display row current, and scrolls only when that row lies outside the visible
    ''' window.
    ''' </summary>
    Public Function RowMove(ByVal GridLine As Integer) As Boolean
        '前処理チェック
        If insPub.ErrorNo <> ErrorCodes.No_Error Then
            Return False
        End If
        insPub.ErrorNo = ErrorCodes.No_Error

        '移動する行位置の範囲チェック
        If 0 <= GridLine And GridLine < insPub.Controls.DGV.RowCount Then
        Else
            ' A row outside 0 to RowCount-1 sets Grid_RangeOver; for example, with 5 rows, 5 is
            ' rejected.
            insPub.ErrorNo = insMsg.MsgDisp(ErrorCodes.Grid_RangeOver, "CurrentGrid.RowMove", "", GridLine)
            Return False
        End If

        Dim DispTopLine As Integer
        Dim DispEndLine As Integer
        '現在表示されているグリッド行表示位置の取り出し(一番上)
        DispTopLine = insPub.Controls.DGV.FirstDisplayedScrollingRowIndex
        '表示エリア最後の行取り出し(一番下)
        DispEndLine = DispTopLine + insPub.Controls.DGV.DisplayedRowCount(False) - 1

        ' When nothing is displayed, FirstDisplayedScrollingRowIndex -1 plus a count of 0 gives
        ' -2, which is clamped to 0.
        If DispEndLine < 0 Then
            DispEndLine = 0
        End If

        '指定する行が画面の先頭行行番号より前か、末尾行より後ろにある場合
        If GridLine < DispTopLine Or DispEndLine < GridLine Then
            If insPub.Controls.DGV.RowCount < GridLine Then
                Return False
            End If
            insPub.Controls.DGV.FirstDisplayedScrollingRowIndex = GridLine

        End If
        'Ｘ・Ｙ軸の更新
        insPub.Controls.DGV.CurrentCell = insPub.Controls.DGV.Item(insPub.Systems.DispField, GridLine)
        Return True

    End Function

    ''' <summary>
    ''' Returns the current record's edit state as it was, and writes StatusType unless it is NoSet.
    ''' </summary>
    Public Function Status(Optional ByVal StatusType As LineEditMode = LineEditMode.NoSet) As LineEditMode

        Dim RecordLine As Integer
        Dim RtnVal As LineEditMode = LineEditMode.Unknown

        '前処理チェック
        If insPub.ErrorNo <> ErrorCodes.No_Error Then
            ' A pending error gives Unknown, and RtnVal also starts at Unknown.
            Return LineEditMode.Unknown
        End If
        insPub.ErrorNo = ErrorCodes.No_Error

        insPub.Cursors.FocusY = insPub.Controls.DGV.CurrentCell.RowIndex
        RecordLine = insPub.fncGridLineToRecordLine(insPub.Cursors.FocusY)
        insPub.Cursors.FocusRecordNo = RecordLine

        RtnVal = insPub.DataSets.GridTable.Rows(RecordLine).Item(insPub.Systems.EditField)
        If StatusType <> LineEditMode.NoSet Then
            '現在行のロックチェック(編集値の状態も同時に変更する)
            If CInt(insPub.DataSets.GridTable.Rows(RecordLine).Item(insPub.Systems.LockField)) = LineLockMode.Lock Then
                ' A locked record returns its state without writing it and without setting an
                ' error.
                Return RtnVal
            End If

            insPub.DataSets.GridTable.Rows(RecordLine).Item(insPub.Systems.EditField) = StatusType
        End If

        Return RtnVal
    End Function

    ''' <summary>
    ''' Returns the current record's value in the column after fncNullCheck has handled it; it
    ''' writes SetValue, or clears the value when DataNULL is True, with DataNULL taking precedence.
    ''' </summary>
    Public Function Value(ByVal ColumnName As String, _
            Optional ByVal SetValue As Object = Nothing, _
            Optional ByVal DataNULL As Boolean = False _
        ) As Object

        Dim RtnValue As Object = Nothing
        Dim RecordLine As Integer
        Dim ColumnIndex As Integer

        '前処理チェック
        If insPub.ErrorNo <> ErrorCodes.No_Error Then
            Return Nothing
        End If
        insPub.ErrorNo = ErrorCodes.No_Error

        ColumnIndex = insPub.fncColumnNameToNo(ColumnName, False)
        If ColumnIndex < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(ErrorCodes.Column_NameError, "CurrentGrid.Value", ColumnName, 0)
            Return RtnValue
        End If

        If insPub.Controls.DGV.RowCount = 0 Then
            ' An empty grid returns Nothing without setting ErrorNo.
            Return Nothing
        End If

        'フォーカスのあるレコードの編集データを処理する()
        insPub.fncEdittingDataUpdate()

        'カーソル位置情報の更新
        insPub.Cursors.FocusY = insPub.Controls.DGV.CurrentCellAddress.Y
        RecordLine = insPub.fncGridLineToRecordLine(insPub.Cursors.FocusY)
        insPub.Cursors.FocusRecordNo = RecordLine

        'カレント位置のレコードから取り出し
        RtnValue = insPub.DataSets.GridTable.Rows(RecordLine).Item(ColumnName)
        ' The returned value is taken before any write, so a set call hands back the old value.
        RtnValue = insPub.fncNullCheck(ColumnIndex, RtnValue)
        If DataNULL = True Then '現在行オブジェクトに値をセットする条件

            ' Passing Nothing as SetValue cannot clear a value, because IsNothing treats it as "no
            ' set"; DataNULL is the route for clearing.
            insPub.DataSets.GridTable.Rows(RecordLine).Item(ColumnName) = Nothing
            insPub.fncValueToControlDisp(ColumnIndex, RecordLine, "", "")

        ElseIf IsNothing(SetValue) = False Then
            '現在行オブジェクトに値をセットする条件

            insPub.DataSets.GridTable.Rows(RecordLine).Item(ColumnName) = SetValue
            ' Both the table and the control display are refreshed, so the grid shows the new
            ' value straight away.
            insPub.fncValueToControlDisp(ColumnIndex, RecordLine, "", SetValue)

        End If

        Return RtnValue
    End Function

    ''' <summary>
    ''' Swaps one column's values between the current record and the record shown just above
    ''' (UpLine) or just below (any other LineChange value), marks both as edited and changed,
    ''' re-sorts, and then moves the cursor after the current record.
    ''' </summary>
    Public Function ValueChange(ByVal ChangeColumn As String, ByVal Distnation As LineChange, Optional ByVal MoveColumn As String = "") As Boolean

        Dim RtnValue As Object = Nothing
        Dim RecordLine As Integer
        Dim OtherRecordLine As Integer
        Dim GridLine As Integer
        Dim OtherGridLine As Integer
        Dim ColumnIndex As Integer


        '前処理チェック
        If insPub.ErrorNo <> ErrorCodes.No_Error Then
            ' ErrorNo is neither reset here nor on the early False returns for edge rows or locked
            ' rows.
            Return False
        End If

        GridLine = insPub.Controls.DGV.CurrentCellAddress.Y

        ColumnIndex = insPub.fncColumnNameToNo(ChangeColumn, False)
        If ColumnIndex < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(ErrorCodes.Column_NameError, "CurrentGrid.ValueChange", ChangeColumn, 0)
            Return False
        End If

        If Distnation = LineChange.UpLine Then
            OtherGridLine = GridLine - 1
        Else
            OtherGridLine = GridLine + 1
        End If

        ' With 5 rows, moving up from row 0 (giving -1) or down from row 4 (giving 5) returns
        ' False and swaps nothing.
        If OtherGridLine < 0 Or insPub.Controls.DGV.RowCount <= OtherGridLine Then
            Return False
        Else
            '範囲内
        End If

        RecordLine = insPub.fncGridLineToRecordLine(GridLine)
        OtherRecordLine = insPub.fncGridLineToRecordLine(OtherGridLine)


        '現在行のステータスチェック
        If CInt(insPub.DataSets.GridTable.Rows(RecordLine).Item(insPub.Systems.LockField)) = LineLockMode.Lock Then
            Return False
        End If

        ' Both records must be unlocked; a lock on either one cancels the whole swap.
        If CInt(insPub.DataSets.GridTable.Rows(OtherRecordLine).Item(insPub.Systems.LockField)) = LineLockMode.Lock Then
            Return False
        End If

        Dim TempValue1 As Object = Nothing
        Dim TempValue2 As Object = Nothing


        TempValue1 = Nothing
        TempValue2 = Nothing

        TempValue1 = insPub.DataSets.GridTable.Rows(RecordLine).Item(ChangeColumn)
        TempValue2 = insPub.DataSets.GridTable.Rows(OtherRecordLine).Item(ChangeColumn)

        insPub.DataSets.GridTable.Rows(RecordLine).Item(ChangeColumn) = TempValue2
        insPub.DataSets.GridTable.Rows(OtherRecordLine).Item(ChangeColumn) = TempValue1
        ' Each record's edit state moves NoEdit to Edited or NewLine to NewEdit, as in EditSet,
        ' and its change flag is set so Changed() reports True.
        If CInt(insPub.DataSets.GridTable.Rows(RecordLine).Item(insPub.Systems.EditField)) = LineEditMode.NoEdit Then
            insPub.DataSets.GridTable.Rows(RecordLine).Item(insPub.Systems.EditField) = LineEditMode.Edited
        ElseIf CInt(insPub.DataSets.GridTable.Rows(RecordLine).Item(insPub.Systems.EditField)) = LineEditMode.NewLine Then
            insPub.DataSets.GridTable.Rows(RecordLine).Item(insPub.Systems.EditField) = LineEditMode.NewEdit
        End If
        insPub.DataSets.GridTable.Rows(RecordLine).Item(insPub.Systems.ChangeField) = DataStatus.RecordChanged

        If CInt(insPub.DataSets.GridTable.Rows(OtherRecordLine).Item(insPub.Systems.EditField)) = LineEditMode.NoEdit Then
            insPub.DataSets.GridTable.Rows(OtherRecordLine).Item(insPub.Systems.EditField) = LineEditMode.Edited
        ElseIf CInt(insPub.DataSets.GridTable.Rows(OtherRecordLine).Item(insPub.Systems.EditField)) = LineEditMode.NewLine Then
            insPub.DataSets.GridTable.Rows(OtherRecordLine).Item(insPub.Systems.EditField) = LineEditMode.NewEdit
        End If
        insPub.DataSets.GridTable.Rows(OtherRecordLine).Item(insPub.Systems.ChangeField) = DataStatus.RecordChanged

        ' Re-applying the sort matters when the swapped column is a sort key; for example,
        ' swapping sort values 1 and 2 moves the current record one line down, and the recomputed
        ' GridLine follows it.
        insPub.DataSets.GridSource.Sort = insPub.DataSets.GridSort
        GridLine = insPub.fncRecordLineToGridLine(RecordLine)
        Dim ColumnName As String
        ' The cursor lands in MoveColumn when one is given, otherwise in the swapped column.
        If MoveColumn = "" Then
            ColumnName = ChangeColumn
        Else
            ColumnName = MoveColumn
        End If

        ColumnIndex = insPub.fncColumnNameToNo(ColumnName, False)
        insPub.fncCellMove(ColumnIndex, GridLine)

        Return True

    End Function


End Class
