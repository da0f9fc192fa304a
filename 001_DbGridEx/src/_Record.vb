' Gives record-level access to the grid's backing DataTable (GridTable) and the DataGridView over
' it, all through a PubClass instance shared with the rest of the grid. New rows are built in
' three steps: AddNew creates a detached row in DataSets.AddTable; AddData, AddFilter and
' AddCellBackColor/AddCellForeColor fill that row; AddUpdate appends it to GridTable. The Move
' methods keep a record pointer in Records (DataSetRecNo plus the BOF/EOF flags), skipping rows
' that fncRecordFilterCheck rejects, and the Current* methods act on the row under that pointer.
' Every row also carries system columns for key, edit state, change flag and lock, which the
' Check*, Delete, Status and Lock methods read and write. Every public member except the four
' properties first checks insPub.ErrorNo, so once any call stores an error code, later calls
' return their failure value until ErrorNo is set back to No_Error.
Imports System.ComponentModel
Imports System.Drawing

Public Class _Record
    ''' <summary>
    ''' Replaced in the constructor by the caller's instance, so the table, column definitions,
    ''' record pointer, key counter and error code are shared with whatever else holds that
    ''' PubClass.
    ''' </summary>
    Dim insPub As New PubClass
    ''' <summary>
    ''' Used only to show messages; MsgDisp's return value is what the methods store into
    ''' insPub.ErrorNo.
    ''' </summary>
    Private insMsg As New Message


    ''' <summary>
    ''' The PubClass passed in must already hold the table and column setup, because every method
    ''' reads DataSets, Columns and Systems from it without checking for Nothing.
    ''' </summary>
    Public Sub New(SinsPub As PubClass)
        insPub = SinsPub
    End Sub

#Region "bプロパティ"
    ''' <summary>
    ''' レコードの先頭を判定
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>'フィルタ動作に対応</remarks>
    <Description("レコードの先頭を判定")> _
    Public ReadOnly Property BOF() As Boolean
        Get
            ' Maintained by the Move methods below: it is True after MovePervious walks past the
            ' first row that passes the filter, and after MoveFirst finds no row that passes.
            Return insPub.Records.DataSetBOF
        End Get
    End Property

    ''' <summary>
    ''' レコードの末尾を判定
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>フィルタ動作に対応</remarks>
    <Description("レコードの末尾を判定")> _
    Public ReadOnly Property EOF() As Boolean
        Get
            ' Set True by MoveNext, MoveLast and MoveRecord when their scan runs out of rows that
            ' pass the filter, and cleared by any Move method that lands on a row.
            Return insPub.Records.DataSetEOF
        End Get
    End Property

    ''' <summary>
    ''' レコードの件数を取得
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>フィルタ動作に対応</remarks>
    <Description("レコードの件数を取得")> _
    Public ReadOnly Property Count() As Long
        Get
            ' Counts every row in GridTable, including rows whose edit state is Deleted and rows
            ' that the Move methods would skip.
            Return insPub.DataSets.GridTable.Rows.Count
        End Get
    End Property

    ''' <summary>
    ''' フィルター動作中の行番号を取得
    ''' </summary>
    ''' <returns></returns>
    <Description("フィルター動作中の行番号を取得")> _
    Public ReadOnly Property GetRecrodNo() As Integer
        Get
            ' Raw pointer value; after a failed scan it can be -1 (MovePervious, MoveLast) or
            ' equal to Count (MoveNext, MoveRecord), so check BOF/EOF before using it as a row
            ' index.
            Return insPub.Records.DataSetRecNo
        End Get
    End Property

#End Region

#Region "aメソッド"
    ''' <summary>
    ''' セルの背景色を設定変更
    ''' </summary>
    ''' <param name="ColumnName">対象列名</param>
    ''' <param name="ColorValue">背景色（省略時は無設定）</param>
    ''' <returns></returns>
    Public Function AddCellBackColor(ColumnName As String, Optional ColorValue As System.Drawing.Color = Nothing) As Boolean
        ' Writes to the pending row in AddTable, so AddNew must run first and AddUpdate afterwards
        ' for the color to reach the table.
        Dim ColumnNo As Integer

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            ' The same gate opens every method: any earlier failure stored in ErrorNo makes this
            ' call return its failure value without doing anything.
            Return False
        End If

        ' A negative column number means the name was not found; the column number is used only to
        ' look up that column's companion color column.
        ColumnNo = insPub.fncColumnNameToNo(ColumnName, False)                                                           '列番号取得
        If ColumnNo < 0 Then                                                                 '列名称が不適切
            ' The message is shown and the code it returns becomes the shared error state, which
            ' blocks later calls through the gate.
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Record.AddCellBackColor", ColumnName, 0)
            Return False
        End If

        Dim ColorColumn As String
        ' Each displayed column has its own companion column that holds its background color as
        ' text; the value is written there, not into the data column.
        ColorColumn = insPub.Columns(ColumnNo).ColorColumnNameBack

        If IsDBNull(ColorValue) = True Then
            insPub.DataSets.AddTable(ColorColumn) = ""
        ElseIf IsNothing(ColorValue) = True Then
            'Nothingの場合は空白扱い・・色情報の空白は解除
            insPub.DataSets.AddTable(ColorColumn) = ""
        Else
            ' ToHtml gives "Red" for Color.Red and "#FF8000" for Color.FromArgb(255, 128, 0); the
            ' omitted argument is Color.Empty, which ToHtml turns into an empty string and so
            ' clears the color.
            insPub.DataSets.AddTable(ColorColumn) = ColorTranslator.ToHtml(ColorValue)
        End If

        Return True
    End Function

    ''' <summary>
    ''' セルの文字色を設定変更
    ''' </summary>
    ''' <param name="ColumnName">対象列名</param>
    ''' <param name="ColorValue">文字色（省略時は無設定）</param>
    ''' <returns></returns>
    Public Function AddCellForeColor(ColumnName As String, Optional ColorValue As System.Drawing.Color = Nothing) As Boolean
        ' Same flow as AddCellBackColor, but it targets the text-color companion column of the
        ' pending AddTable row.
        Dim ColumnNo As Integer

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If

        ColumnNo = insPub.fncColumnNameToNo(ColumnName, False)                                                           '列番号取得
        If ColumnNo < 0 Then                                                                 '列名称が不適切
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Record.AddCellForeColor", ColumnName, 0)
            Return False
        End If

        Dim ColorColumn As String
        ' The text color is kept apart from the background color, so setting one never touches the
        ' other.
        ColorColumn = insPub.Columns(ColumnNo).ColorColumnNameFore

        If IsDBNull(ColorValue) = True Then
            insPub.DataSets.AddTable(ColorColumn) = ""
        ElseIf IsNothing(ColorValue) = True Then
            'Nothingの場合は空白扱い・・色情報の空白は解除
            insPub.DataSets.AddTable(ColorColumn) = ""
        Else
            insPub.DataSets.AddTable(ColorColumn) = ColorTranslator.ToHtml(ColorValue)
        End If

        Return True
    End Function

    ''' <summary>
    ''' レコードを追加する場合の値を設定
    ''' </summary>
    ''' <param name="ColumnName">列名</param>
    ''' <param name="Value">設定データ</param>
    ''' <returns></returns>
    Public Function AddData(ColumnName As String, Value As Object) As Boolean
        'データ設定
        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If

        ' Any runtime error in the assignment below jumps to L0 and is reported there instead of
        ' being thrown to the caller; one example is a column name that the row does not have.
        On Error GoTo L0

        '項目名追加
        insPub.DataSets.AddTable.Item(ColumnName) = Value

        On Error GoTo 0
        Return True
        ''''''''''''''''''''''''''''''''''
L0:
        ' Shared error exit: the runtime error is shown, ErrorNo becomes System_Error so the gate
        ' blocks later calls, and the function returns False.
        insMsg.ErrMsgDisp(Err.Description, Err.Number, "Record.AddData")
        insPub.ErrorNo = Message.ErrorCodes.System_Error
        On Error GoTo 0
        ' Clearing Err after turning off the handler leaves no error state behind for the caller's
        ' own On Error checks.
        Err.Clear()

        Return False
    End Function

    ''' <summary>
    ''' 新しいレコードを追加する場合のフィルター条件追加処理
    ''' </summary>
    ''' <param name="ColumnName">フィルター設定を行う列の移動先</param>
    ''' <param name="Value">フィルタの条件設定</param>
    ''' <returns></returns>
    ''' <remarks>追加フィルターの設定</remarks>
    Public Function AddFilter(ColumnName As String, Value As Object) As Boolean
        ' Sets the combo filter value on the pending AddTable row; ComboFilter reads and changes
        ' the same column once the row is in GridTable.
        Dim ColumnNo As Integer

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If

        ColumnNo = insPub.fncColumnNameToNo(ColumnName, False)                                                           '列番号取得
        If ColumnNo < 0 Then                                                                            '列名称が不適切
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Record.AddFilter", ColumnName, 0)
            Return False
        End If

        ''''''''''''''''''''''''''''''''''''''''
        'コンボボックスのチェック
        If insPub.Columns(ColumnNo).Type <> ColumnType.DropDown Then
            ' Only DropDown and DropDownList columns pass; any other type is reported as
            ' Combo_NotDropDown.
            If insPub.Columns(ColumnNo).Type <> ColumnType.DropDownList Then
                insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Combo_NotDropDown, "Record.AddFilter", ColumnName, 0)
                Return False
            End If
        End If

        ' The value goes into the column named by ComboFilterColumnName, not into the combo column
        ' itself, so the displayed value is left untouched.
        Dim FilterColumnName As String

        ''''''''''''''''''''''''''''''''
        'フィルタ（列名）の設定
        '(コンボボックスの場合)
        FilterColumnName = insPub.Columns(ColumnNo).ComboFilterColumnName

        'フィルタ項目に追加
        insPub.DataSets.AddTable.Item(FilterColumnName) = Value

        ' Value is not checked before it is written into the filter column.
        Return True

    End Function

    ''' <summary>
    ''' 新しいレコードを追加する場合
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>追加行は表示せず、設定を行うのみ</remarks>
    Public Function AddNew() As Boolean
        ' Starts a new record: the row is created from GridTable's schema but is not added to it;
        ' AddUpdate adds it once the caller has filled it.
        Dim i As Integer                                                                 'Index
        Dim GridFlg As Boolean                                                          'データグリッドに該当列があるかを調査

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If

        On Error GoTo L0

        ' NewRow gives a detached row with GridTable's columns and their defaults; until AddUpdate
        ' runs, Count and the Move methods do not see it.
        insPub.DataSets.AddTable = insPub.DataSets.GridTable.NewRow

        'シーケンシャルNo.
        insPub.DataSets.AddTable.Item(insPub.Systems.KeyField) = insPub.Systems.KeyNo
        ' Each new row takes the current counter and then advances it; after Clear sets KeyNo to
        ' 1, the first three AddNew calls give keys 1, 2 and 3.
        insPub.Systems.KeyNo = insPub.Systems.KeyNo + 1

        '背景色,文字色の設定
        For i = 0 To insPub.Systems.ColumnCount - 1
            ' Each column's two color companions start out as empty strings, except those of
            ' hidden and system columns, which are skipped.
            GridFlg = True
            '隠し項目やシステム項目の場合は設定なしとする
            If insPub.Columns(i).EditType = CellEdit.NoDispMode Or insPub.Columns(i).EditType = CellEdit.SystemField Then
                GridFlg = False
            End If

            If GridFlg = True Then
                ' An empty string means no color is set, matching what the color setters write
                ' when they clear a color.
                insPub.DataSets.AddTable(insPub.Columns(i).ColorColumnNameBack) = ""                                       'OK:色設定(背景色)
                insPub.DataSets.AddTable(insPub.Columns(i).ColorColumnNameFore) = ""                                       'OK:色設定(文字色)
            End If
        Next

        On Error GoTo 0
        Return True
        ''''''''''''''''''''''''''''''''''
L0:
        ' Same error exit as AddData; the pending row in AddTable can be left partly set up when
        ' this runs.
        insMsg.ErrMsgDisp(Err.Description, Err.Number, "Record.AddNew")
        insPub.ErrorNo = Message.ErrorCodes.System_Error
        On Error GoTo 0
        Err.Clear()

        Return False
    End Function

    ''' <summary>
    ''' データレコードを追加する場合
    ''' </summary>
    ''' <param name="EditMode">初期Edit状態</param>
    ''' <param name="ReadOnlySet">リードオンリー属性</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AddUpdate(EditMode As LineEditMode, Optional ReadOnlySet As Boolean = False) As Boolean
        ' Commits the row built by AddNew: its system fields are stamped, it is appended to
        ' GridTable, and the index it landed at is written back into its RecordNo column.
        Dim j As Integer
        Dim KeyCDX As Long                                                               'KeyCode  

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If

        On Error GoTo L0

        ' The row is found again below by the key AddNew gave it. Whatever is written to KeyField
        ' must equal KeyCDX, or the RecordNo column is never filled. KeyNo itself is not advanced
        ' in this method.
        KeyCDX = CLng(insPub.DataSets.AddTable.Item(insPub.Systems.KeyField))

        'シーケンシャルNo.
        insPub.DataSets.AddTable.Item(insPub.Systems.KeyField) = KeyCDX
        ' The caller chooses the starting edit state; the change flag always starts as unchanged,
        ' whatever EditMode is.
        insPub.DataSets.AddTable.Item(insPub.Systems.EditField) = EditMode
        insPub.DataSets.AddTable.Item(insPub.Systems.ChangeField) = DataStatus.RecordNonChanged
        ' ReadOnlySet True stores Lock, which makes Delete, CurrentDelete, EditSet and Status
        ' refuse to change the row later.
        insPub.DataSets.AddTable.Item(insPub.Systems.LockField) = IIf(ReadOnlySet = True, LineLockMode.Lock, LineLockMode.NoLock)

        '更新データを格納
        insPub.DataSets.GridTable.Rows.Add(insPub.DataSets.AddTable)
        ' Mono's DataGridView makes no row current when rows arrive in its bound source, where .NET
        ' makes the first one current. The first display line in DispField is made current here.
        If insPub.Controls.DGV.CurrentCell Is Nothing And insPub.Controls.DGV.RowCount > 0 Then
            insPub.Controls.DGV.CurrentCell = insPub.Controls.DGV.Item(insPub.Systems.DispField, 0)
        End If

        '再描画
        insPub.Controls.DGV.RefreshEdit()

        '最終行と仮定
        For j = insPub.DataSets.GridTable.Rows.Count - 1 To 0 Step -1
            ' Rows.Add appends, so the scan from the end normally matches on its first step; for
            ' example, with 3 rows already present the new row is found at j = 3.
            If CInt(insPub.DataSets.GridTable.Rows(j).Item(insPub.Systems.KeyField)) = KeyCDX Then
                ' The row's own position is stored in it, so RecordNo matches the row index at the
                ' time of adding.
                insPub.DataSets.GridTable.Rows(j)(insPub.Systems.RecordNo) = j
                Exit For
            End If
        Next

        On Error GoTo 0
        Return True
        ''''''''''''''''''''''''''''''''''
L0:
        insMsg.ErrMsgDisp(Err.Description, Err.Number, "Record.AddUpdate")
        insPub.ErrorNo = Message.ErrorCodes.System_Error
        On Error GoTo 0
        Err.Clear()

        Return False
    End Function

    ''' <summary>
    ''' 指定された行のセルの背景色を設定変更
    ''' </summary>
    ''' <param name="ColumnName">対象列名</param>
    ''' <param name="RecordLine">対象行</param>
    ''' <param name="ColorValue">背景色（省略時は無設定）</param>
    ''' <returns></returns>
    Public Function CellBackColor(ColumnName As String, RecordLine As Integer, Optional ColorValue As System.Drawing.Color = Nothing) As Boolean
        ' Unlike AddCellBackColor, this changes a row already in GridTable, chosen by its index in
        ' the table and not by the grid line.
        Dim ColumnNo As Integer

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If

        ColumnNo = insPub.fncColumnNameToNo(ColumnName, False)                                                           '列番号取得
        insPub.ErrorNo = Message.ErrorCodes.No_Error

        If ColumnNo < 0 Then                                                                 '列名称が不適切
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Record.CellBackColor", ColumnName, 0)
            Return False
        End If

        ' With 5 rows, RecordLine must be between 0 and 4; 5 or -1 is reported as Record_RangeOver
        ' with the bad index.
        If insPub.DataSets.GridTable.Rows.Count <= RecordLine Or RecordLine < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, "Record.CellBackColor", "", RecordLine)
            Return False
        End If

        Dim ColorColumn As String
        ColorColumn = insPub.Columns(ColumnNo).ColorColumnNameBack

        If IsDBNull(ColorValue) = True Then
            insPub.DataSets.GridTable.Rows(RecordLine).Item(ColorColumn) = ""
        ElseIf IsNothing(ColorValue) = True Then
            'Nothingの場合は空白扱い・・色情報の空白は解除
            insPub.DataSets.GridTable.Rows(RecordLine).Item(ColorColumn) = ""
        Else
            ' The color string in the companion column is all that changes here; nothing in this
            ' method repaints the grid.
            insPub.DataSets.GridTable.Rows(RecordLine).Item(ColorColumn) = ColorTranslator.ToHtml(ColorValue)
        End If

        Return True
    End Function

    ''' <summary>
    ''' 指定された行のセルの文字色を設定変更
    ''' </summary>
    ''' <param name="ColumnName">対象列名</param>
    ''' <param name="RecordLine">対象行</param>
    ''' <param name="ColorValue">文字色（省略時は無設定）</param>
    ''' <returns></returns>
    Public Function CellForeColor(ColumnName As String, RecordLine As Integer, Optional ColorValue As System.Drawing.Color = Nothing) As Boolean
        ' Same flow as CellBackColor, but it targets the text-color companion column of an
        ' existing row.
        Dim ColumnNo As Integer

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If

        ColumnNo = insPub.fncColumnNameToNo(ColumnName, False)                                                           '列番号取得
        insPub.ErrorNo = Message.ErrorCodes.No_Error

        If ColumnNo < 0 Then                                                                 '列名称が不適切
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Record.CellForeColor", ColumnName, 0)
            Return False
        End If

        If insPub.DataSets.GridTable.Rows.Count <= RecordLine Or RecordLine < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, "Record.CellForeColor", "", RecordLine)
            Return False
        End If

        Dim ColorColumn As String
        ColorColumn = insPub.Columns(ColumnNo).ColorColumnNameFore

        If IsDBNull(ColorValue) = True Then
            insPub.DataSets.GridTable.Rows(RecordLine).Item(ColorColumn) = ""
        ElseIf IsNothing(ColorValue) = True Then
            'Nothingの場合は空白扱い・・色情報の空白は解除
            insPub.DataSets.GridTable.Rows(RecordLine).Item(ColorColumn) = ""
        Else
            insPub.DataSets.GridTable.Rows(RecordLine).Item(ColorColumn) = ColorTranslator.ToHtml(ColorValue)
        End If

        Return True
    End Function

    ''' <summary>
    ''' データは変更されたかを判定
    ''' </summary>
    ''' <param name="RecordNo">対象行</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Changed(RecordNo As Integer) As Boolean

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If

        insPub.ErrorNo = Message.ErrorCodes.No_Error

        ' Outside the range, the method reports the error and returns False, so a False result
        ' alone does not tell "unchanged" apart from "bad index".
        If 0 <= RecordNo And RecordNo < insPub.DataSets.GridTable.Rows.Count Then
            ' Any change-flag value other than RecordNonChanged counts as changed; Delete and
            ' CurrentDelete set it back to RecordNonChanged.
            If DataStatus.RecordNonChanged = CInt(insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.ChangeField)) Then
                Changed = False
            Else
                Changed = True
            End If
        Else
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, "Record.Changed", "", RecordNo)
            Changed = False                                                       'Index範囲間外
        End If
    End Function

    ''' <summary>
    ''' 列の文字設定がされているかをチェック
    ''' </summary>
    ''' <param name="ColumnName">検索対象列名</param>
    ''' <param name="DeleteLineInclud">削除行を含むか否か</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckChar(ColumnName As String, Optional DeleteLineInclud As Boolean = False) As Integer
        ' Returns the index of the first row whose column is null or blank after trimming, or -1
        ' when none is found or the checks fail.
        Dim i As Integer                                                                 'Index
        Dim LineOK As Boolean                                                           '行処理を行う場合 True
        Dim EditMode As LineEditMode                                                     'Edit状態

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return -1
        End If

        ' -1 is used both for "every checked row has text" and for the failure exits above, so
        ' check ErrorNo to tell them apart.
        Dim retVal As Integer = -1
        '未設定の列を求める

        insPub.ErrorNo = Message.ErrorCodes.No_Error

        If insPub.fncColumnNameToNo(ColumnName, False) < 0 Then                                                               '文字列から列番号を求める
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Record.CheckChar", ColumnName, 0)
            Return -1
        End If

        For i = 0 To insPub.DataSets.GridTable.Rows.Count - 1
            ' The edit state is read into a LineEditMode variable so the rows marked deleted can
            ' be recognised below.
            EditMode = insPub.DataSets.GridTable.Rows(i).Item(insPub.Systems.EditField)

            LineOK = False
            ' Rows in either deleted state are checked only when DeleteLineInclud is True; all
            ' other rows are always checked.
            If EditMode = LineEditMode.Deleted Or EditMode = LineEditMode.DeletedNewLine Then
                If DeleteLineInclud = True Then
                    LineOK = True
                End If
            Else
                LineOK = True
            End If

            If LineOK = True Then
                If IsDBNull(insPub.DataSets.GridTable.Rows(i).Item(ColumnName)) = True Then
                    retVal = i
                    Exit For
                Else
                    ' Trim makes text of spaces only count as empty: a value of "   " at row 2,
                    ' with rows 0 and 1 filled, returns 2.
                    If "" = Trim(CType(insPub.DataSets.GridTable.Rows(i).Item(ColumnName), String)) Then
                        retVal = i
                        Exit For
                    End If
                End If
            End If

        Next i

        Return retVal
    End Function

    ''' <summary>
    ''' 列の設定日付がされているかをチェック
    ''' </summary>
    ''' <param name="ColumnName">検索対象列名</param>
    ''' <param name="DeleteLineInclud">削除行を含むか否か</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckDate(ColumnName As String, Optional DeleteLineInclud As Boolean = False) As Integer
        ' Returns the index of the first checked row whose column is null, is not a date, or holds
        ' 0001/01/01; -1 otherwise.
        Dim i As Integer                                                                 'Index
        Dim LineOK As Boolean                                                           '行処理を行う場合 True
        Dim EditMode As LineEditMode                                                     'Edit状態

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return -1
        End If

        Dim retVal As Integer = -1


        '未設定の列を求める
        insPub.ErrorNo = Message.ErrorCodes.No_Error

        If insPub.fncColumnNameToNo(ColumnName, False) < 0 Then                                                               '文字列から列番号を求める
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Record.CheckDate", ColumnName, 0)
            Return -1
        End If

        For i = 0 To insPub.DataSets.GridTable.Rows.Count - 1
            EditMode = insPub.DataSets.GridTable.Rows(i).Item(insPub.Systems.EditField)

            LineOK = False
            If EditMode = LineEditMode.Deleted Or EditMode = LineEditMode.DeletedNewLine Then
                If DeleteLineInclud = True Then
                    LineOK = True
                End If
            Else
                LineOK = True
            End If

            If LineOK = True Then
                If IsDBNull(insPub.DataSets.GridTable.Rows(i).Item(ColumnName)) = True Then
                    retVal = i
                    Exit For
                Else
                    ' IsDate accepts both Date values and text that parses as a date, so a string
                    ' column holding "2020/1/5" passes this check.
                    If False = IsDate(insPub.DataSets.GridTable.Rows(i).Item(ColumnName)) Then
                        retVal = i
                        Exit For
                    End If
                    ' The lowest possible date counts as unset; a row holding it is returned just
                    ' as if it were null.
                    If CDate(insPub.DataSets.GridTable.Rows(i).Item(ColumnName)) = CDate("0001/01/01") Then
                        retVal = i
                        Exit For
                    End If
                End If
            End If

        Next i

        Return retVal
    End Function

    ''' <summary>
    ''' キー項目の重複チェックを行う
    ''' </summary>
    ''' <param name="ColumnName">検索対象列名</param>
    ''' <param name="DeleteLineInclud">削除行を含むか否か</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckDuplicate(ColumnName As String, Optional DeleteLineInclud As Boolean = False) As Integer
        ' Compares every pair of checked rows with non-null values as Long and returns the index
        ' of the later row of the first pair found to be equal.
        Dim i, j As Integer                                                               'Index
        Dim LineOK As Boolean                                                           '行処理を行う場合 True
        Dim EditMode As LineEditMode                                                     'Edit状態

        Dim LongBuf As Long

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return -1
        End If
        Dim retVal As Integer = -1

        insPub.ErrorNo = Message.ErrorCodes.No_Error

        If insPub.fncColumnNameToNo(ColumnName, False) < 0 Then                                                               '文字列から列番号を求める
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Record.CheckDuplicate", ColumnName, 0)
            Return -1
        End If


        For i = 0 To insPub.DataSets.GridTable.Rows.Count - 1
            ' AsEnumerable()(i) reaches the same row i that Rows(i) reads in the lines below.
            EditMode = insPub.DataSets.GridTable.AsEnumerable()(i).Item(insPub.Systems.EditField)

            LineOK = False
            If EditMode = LineEditMode.Deleted Or EditMode = LineEditMode.DeletedNewLine Then
                If DeleteLineInclud = True Then
                    LineOK = True
                End If
            Else
                LineOK = True
            End If

            If LineOK = True Then
                If IsDBNull(insPub.DataSets.GridTable.Rows(i).Item(ColumnName)) = False Then
                    ' The value is converted with CLng, so only columns whose contents convert to
                    ' whole numbers can be checked here.
                    LongBuf = CLng(insPub.DataSets.GridTable.Rows(i).Item(ColumnName))

                    ' Only rows after i are compared, so each pair is tested once; n checked rows
                    ' take up to n*(n-1)/2 comparisons.
                    For j = i + 1 To insPub.DataSets.GridTable.Rows.Count - 1
                        EditMode = insPub.DataSets.GridTable.AsEnumerable()(j).Item(insPub.Systems.EditField)

                        LineOK = False
                        If EditMode = LineEditMode.Deleted Or EditMode = LineEditMode.DeletedNewLine Then
                            If DeleteLineInclud = True Then
                                LineOK = True
                            End If
                        Else
                            LineOK = True
                        End If

                        If LineOK = True Then
                            If IsDBNull(insPub.DataSets.GridTable.Rows(j).Item(ColumnName)) = False Then
                                If LongBuf = CLng(insPub.DataSets.GridTable.Rows(j).Item(ColumnName)) Then
                                    ' For values 5, 7, 5 in rows 0 to 2, row 0 is matched with row
                                    ' 2 and 2 is returned, not 0.
                                    retVal = j                                                          'OK:重複あり
                                    ' The GoTo leaves both loops at once, so only the first
                                    ' duplicate pair found is reported.
                                    GoTo L0
                                End If
                            End If
                        End If
                    Next j
                End If
            End If
        Next i

L0:
        Return retVal
    End Function

    ''' <summary>
    ''' nullのデータがあるかをチェック
    ''' </summary>
    ''' <param name="ColumnName">検索対象列名</param>
    ''' <param name="DeleteLineInclud">削除行を含むか否か</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckNull(ColumnName As String, Optional DeleteLineInclud As Boolean = False) As Integer
        ' Returns the index of the first checked row whose column is DBNull, or -1; unlike
        ' CheckChar, an empty string does not count.
        Dim i As Integer                                                                 'Index
        Dim LineOK As Boolean                                                           '行処理を行う場合 True
        Dim EditMode As LineEditMode                                                     'Edit状態

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return -1
        End If

        Dim retVal As Integer = -1
        insPub.ErrorNo = Message.ErrorCodes.No_Error

        If insPub.fncColumnNameToNo(ColumnName, False) < 0 Then                                                               '文字列から列番号を求める
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Record.CheckNull", ColumnName, 0)
            Return -1
        End If

        For i = 0 To insPub.DataSets.GridTable.Rows.Count - 1
            EditMode = insPub.DataSets.GridTable.Rows(i).Item(insPub.Systems.EditField)

            LineOK = False
            If EditMode = LineEditMode.Deleted Or EditMode = LineEditMode.DeletedNewLine Then
                If DeleteLineInclud = True Then
                    LineOK = True
                End If
            Else
                LineOK = True
            End If

            If LineOK = True Then
                If IsDBNull(insPub.DataSets.GridTable.Rows(i).Item(ColumnName)) = True Then
                    retVal = i                                                          'OK:Null有り
                    Exit For
                End If
            End If
        Next i

        Return retVal
    End Function

    ''' <summary>
    ''' 列の設定値(0)がされているかをチェック
    ''' </summary>
    ''' <param name="ColumnName">検索対象列名</param>
    ''' <param name="DeleteLineInclud">削除行を含むか否か</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckZero(ColumnName As String, Optional DeleteLineInclud As Boolean = False) As Integer
        ' Returns the index of the first checked row whose column is null or numerically zero, or
        ' -1.
        Dim i As Integer                                                                 'Index
        Dim LineOK As Boolean                                                           '行処理を行う場合 True
        Dim EditMode As LineEditMode                                                     'Edit状態

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return -1
        End If

        Dim retVal As Integer = -1
        '未設定の列を求める

        insPub.ErrorNo = Message.ErrorCodes.No_Error

        If insPub.fncColumnNameToNo(ColumnName, False) < 0 Then                                                               '文字列から列番号を求める
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Record.CheckZero", ColumnName, 0)
            Return -1
        End If

        For i = 0 To insPub.DataSets.GridTable.Rows.Count - 1
            EditMode = insPub.DataSets.GridTable.Rows(i).Item(insPub.Systems.EditField)

            LineOK = False
            If EditMode = LineEditMode.Deleted Or EditMode = LineEditMode.DeletedNewLine Then
                If DeleteLineInclud = True Then
                    LineOK = True
                End If
            Else
                LineOK = True
            End If

            If LineOK = True Then
                If IsDBNull(insPub.DataSets.GridTable.Rows(i).Item(ColumnName)) = True Then
                    retVal = i
                    Exit For
                Else
                    ' CDec makes 0, 0.0 and the text "0.00" all equal to zero, so each of them is
                    ' reported.
                    If 0 = CDec(insPub.DataSets.GridTable.Rows(i).Item(ColumnName)) Then
                        retVal = i
                        Exit For
                    End If
                End If
            End If

        Next i

        Return retVal
    End Function

    ''' <summary>
    ''' 全てのデータをクリア
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Clear() As Boolean


        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If

        ' Removes every row from GridTable; the record pointer and BOF/EOF flags in Records are
        ' not touched here, so call MoveFirst before using the Current methods again.
        insPub.DataSets.GridTable.Clear()
        ' The key counter restarts at 1 so the next AddNew numbers rows from the beginning again.
        insPub.Systems.KeyNo = 1L                                                 'KeyCodeの初期化

        Return True                                                                         '全クリア完了 True
    End Function

    ''' <summary>
    ''' コンボ選択項目のフィルター設定を更新・取得する
    ''' </summary>
    ''' <param name="ColumnName">列名（コンボボックス項目）</param>
    ''' <param name="RecordLine">レコードライン</param>
    ''' <param name="ValueData">設定する値：0の場合は取得モード</param>
    ''' <returns></returns>
    ''' <remarks>対象列にフィルタの条件を設定</remarks>
    Public Function ComboFilter(ColumnName As String, RecordLine As Integer, Optional ValueData As Integer = Nothing) As Integer
        ' Returns the row's previous filter value and, when ValueData is not zero, replaces it and
        ' refreshes the grid cell.
        Dim ColumnNo As Integer
        Dim RetData As Integer

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return 0
        End If

        ColumnNo = insPub.fncColumnNameToNo(ColumnName, False)                                                           '列番号取得
        insPub.ErrorNo = Message.ErrorCodes.No_Error

        If ColumnNo < 0 Then                                                                 '列名称が不適切
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Record.ComboFilter", ColumnName, 0)
            Return 0
        End If

        'コンボボックスのチェック
        If insPub.Columns(ColumnNo).Type <> ColumnType.DropDown Then
            If insPub.Columns(ColumnNo).Type <> ColumnType.DropDownList Then
                insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Combo_NotDropDown, "Record.ComboFilter", ColumnName, 0)
                Return 0
            End If
        End If

        Dim FilterColumnName As String

        'データフィルタ（列名）の設定
        FilterColumnName = insPub.Columns(ColumnNo).ComboFilterColumnName


        If insPub.DataSets.GridTable.Rows.Count <= RecordLine Or RecordLine < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, "Record.ComboFilter", "", RecordLine)
            Return 0
        End If

        ' The previous filter value is read and returned whether or not a new one is set. A null
        ' filter, on a record added without AddFilter, reads as 0.
        If IsDBNull(insPub.DataSets.GridTable.Rows(RecordLine).Item(FilterColumnName)) = False Then
            RetData = CInt(insPub.DataSets.GridTable.Rows(RecordLine).Item(FilterColumnName))
        End If

        ' ValueData defaults to 0, which means "only read", so this method cannot write 0 as a
        ' filter value; use CurrentComboFilter with DataNULL to clear it.
        If ValueData <> 0 Then
            '''''''''''''''''''''''''''''''''''''''''''''
            'データセットの更新
            insPub.DataSets.GridTable.Rows(RecordLine).Item(FilterColumnName) = ValueData
            ' The first argument -1 makes the display call address the cell by record line and
            ' column name, unlike the Current methods, which pass the column number.
            insPub.fncValueToControlDisp(-1, RecordLine, ColumnName, ValueData)                            'OK:値を画面上に設定
        End If

        Return RetData

    End Function

    ''' <summary>
    ''' コンボボックスの選択項目記録項目の設定を更新・取得する
    ''' </summary>
    ''' <param name="ColumnName">列名（コンボボックス項目）</param>
    ''' <param name="RecordLine">レコードライン</param>
    ''' <param name="ValueData">設定する値：0の場合は取得モード</param>
    ''' <returns></returns>
    ''' <remarks>選択項目の更新設定・取得を行う</remarks>
    Public Function ComboOption(ColumnName As String, RecordLine As Integer, Optional ValueData As Integer = Nothing) As Integer
        ' Same read-then-optionally-write flow as ComboFilter, applied to the column named by
        ' ComboOptionColumnName.
        Dim ColumnNo As Integer
        Dim RetData As Integer

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return 0
        End If

        ColumnNo = insPub.fncColumnNameToNo(ColumnName, False)                                                           '列番号取得
        insPub.ErrorNo = Message.ErrorCodes.No_Error

        If ColumnNo < 0 Then                                                                 '列名称が不適切
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Record.ComboOption", ColumnName, 0)
            Return 0
        End If

        'コンボボックスのチェック
        If insPub.Columns(ColumnNo).Type <> ColumnType.DropDown Then
            If insPub.Columns(ColumnNo).Type <> ColumnType.DropDownList Then
                insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Combo_NotDropDown, "Record.ComboOption", ColumnName, 0)
                Return 0
            End If
        End If

        Dim FilterColumnName As String

        'データフィルタ（列名）の設定
        FilterColumnName = insPub.Columns(ColumnNo).ComboOptionColumnName


        If insPub.DataSets.GridTable.Rows.Count <= RecordLine Or RecordLine < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, "Record.ComboOption", "", RecordLine)
            Return 0
        End If

        'NULLデータについては処理をしない
        If IsDBNull(insPub.DataSets.GridTable.Rows(RecordLine).Item(FilterColumnName)) = True Then
            ' A null option column reads as 0, which callers cannot tell apart from a stored 0.
            RetData = 0                                                 'NullデータはＣＯＮ処理上は仮想「0」とする
        Else
            RetData = CInt(insPub.DataSets.GridTable.Rows(RecordLine).Item(FilterColumnName))
        End If

        ' Unlike ComboFilter, no display call follows the write, so the grid cell is not refreshed
        ' here.
        If ValueData <> 0 Then
            '''''''''''''''''''''''''''''''''''''''''''''
            'データセットの更新
            insPub.DataSets.GridTable.Rows(RecordLine).Item(FilterColumnName) = ValueData
        End If

        Return RetData
    End Function

    ''' <summary>
    ''' データレコードを削除する場合
    ''' </summary>
    ''' <param name="RecordNo">対象データ行No.</param>
    ''' <returns></returns>
    Public Function Delete(RecordNo As Integer) As Boolean
        ' Marks the row as deleted instead of removing it; the row stays in GridTable and keeps
        ' its index, so later indexes and RecordNo values do not shift.
        Dim EditFlg As LineEditMode                                                  'Edit状態更新用

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If

        ' An index out of range returns False without showing a message or setting ErrorNo.
        If 0 <= RecordNo And RecordNo < insPub.DataSets.GridTable.Rows.Count Then
            ' A locked row is not deleted.
            If CInt(insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.LockField)) = LineLockMode.Lock Then
                Return False
            End If
            EditFlg = insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.EditField)

            '削除行に対するEdit状態の設定
            If EditFlg = LineEditMode.NoEdit Then
                ' Rows that existed before (NoEdit, Edited) become Deleted and rows added in this
                ' session (NewLine, NewEdit) become DeletedNewLine, so a caller can keep the two
                ' apart when saving.
                EditFlg = LineEditMode.Deleted
            ElseIf EditFlg = LineEditMode.Edited Then
                EditFlg = LineEditMode.Deleted
            ElseIf EditFlg = LineEditMode.NewLine Then
                EditFlg = LineEditMode.DeletedNewLine
            ElseIf EditFlg = LineEditMode.NewEdit Then
                EditFlg = LineEditMode.DeletedNewLine
            ElseIf EditFlg = LineEditMode.Deleted Then
                EditFlg = LineEditMode.Deleted
            ElseIf EditFlg = LineEditMode.DeletedNewLine Then
                EditFlg = LineEditMode.DeletedNewLine
            Else
                ' Any other state, including Unknown, is treated as an existing row and becomes
                ' Deleted.
                EditFlg = LineEditMode.Deleted
            End If

            insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.EditField) = EditFlg        'Edit状態をセット
            ' The change flag is set back to unchanged, so Changed reports False for a deleted
            ' row.
            insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.ChangeField) = DataStatus.RecordNonChanged       'チェンジフラグを更新

            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' 指定された行のEdit状態を取得します
    ''' </summary>
    ''' <param name="RecordNo">対象行</param>
    ''' <returns></returns>
    ''' <remarks>ReadOnly(記録前)の行は状態変更なし</remarks>
    Public Function EditSet(RecordNo As Integer) As LineEditMode

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return LineEditMode.Unknown
        End If

        ' Marks a row as edited and returns its resulting state; a row already edited or deleted
        ' keeps the state it has.
        EditSet = LineEditMode.Unknown

        insPub.ErrorNo = Message.ErrorCodes.No_Error

        If 0 <= RecordNo And RecordNo < insPub.DataSets.GridTable.Rows.Count Then
            ' On a locked row this returns Unknown and leaves the state untouched.
            If CInt(insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.LockField)) = LineLockMode.Lock Then
                Return LineEditMode.Unknown
            End If
            EditSet = insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.EditField)
            ' NoEdit and Unknown become Edited and NewLine becomes NewEdit, so a new row keeps its
            ' "new" status after being edited.
            Select Case EditSet


                Case LineEditMode.Deleted
                    '何もしない
                Case LineEditMode.DeletedNewLine
                    '何もしない
                Case LineEditMode.Edited
                    '何もしない
                Case LineEditMode.NewEdit
                    '何もしない
                Case LineEditMode.NewLine
                    'NewLine ------> NewEdit
                    insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.EditField) = LineEditMode.NewEdit
                    EditSet = LineEditMode.NewEdit
                Case LineEditMode.NoEdit
                    'NoEdit  ------> Edited
                    insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.EditField) = LineEditMode.Edited
                    EditSet = LineEditMode.Edited
                Case LineEditMode.Unknown
                    'Unknown --------> Edited
                    insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.EditField) = LineEditMode.Edited
                    EditSet = LineEditMode.Edited
            End Select
        Else
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, "Record.EditSet", "", RecordNo)
            EditSet = LineEditMode.Unknown                                                       'Index範囲間外
        End If

        Return EditSet

    End Function

    ''' <summary>
    ''' データ内検索
    ''' </summary>
    ''' <param name="ColumnName">検索対象列名</param>
    ''' <param name="ScanValue">検索値</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' 検索結果の 行No.を返す(値がない場合は-1)
    ''' 削除行はチェックしない。
    ''' </remarks>
    Public Function Find(ColumnName As String, ScanValue As Object) As Integer
        ' Linear search from the first row that returns the index of the first row, not marked
        ' deleted, whose column equals ScanValue.
        Dim i As Integer                                                               'Index
        Dim RetVal As Integer = -1
        Dim EditFlg As LineEditMode                                                  'Edit状態更新用

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return -1
        End If
        If insPub.fncColumnNameToNo(ColumnName, False) < 0 Then                                                               '文字列から列番号を求める
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Record.Find", ColumnName, 0)
            Return -1
        End If

        For i = 0 To insPub.DataSets.GridTable.Rows.Count - 1 Step 1
            EditFlg = insPub.DataSets.GridTable.Rows(i).Item(insPub.Systems.EditField)
            ' Both deleted states are skipped, so a value that is only in a deleted row gives -1.
            If EditFlg = LineEditMode.DeletedNewLine Or EditFlg = LineEditMode.Deleted Then                                 '削除はチェックしない
                GoTo S110
            End If
            ' The comparison follows ScanValue's runtime type: passing 5 compares with CInt, 5L
            ' with CLng and "5" as a string; a type not listed here, such as Double or Short,
            ' matches no row.
            If TypeOf ScanValue Is Integer Then                                                                          '値は整数か
                If CInt(insPub.DataSets.GridTable.Rows(i).Item(ColumnName)) <> CType(ScanValue, Integer) Then
                    GoTo S110
                End If
                RetVal = i
                Exit For
            ElseIf TypeOf ScanValue Is Long Then                                                   '値は長整数か
                If CLng(insPub.DataSets.GridTable.Rows(i).Item(ColumnName)) <> CType(ScanValue, Long) Then
                    GoTo S110
                End If
                RetVal = i
                Exit For
            ElseIf TypeOf ScanValue Is Decimal Then                                                   '値は小数点か
                If CDec(insPub.DataSets.GridTable.Rows(i).Item(ColumnName)) <> CType(ScanValue, Decimal) Then
                    GoTo S110
                End If
                RetVal = i
                Exit For
            ElseIf TypeOf ScanValue Is String Then                                                   '値は文字列か
                If CType(insPub.DataSets.GridTable.Rows(i).Item(ColumnName), String) <> CType(ScanValue, String) Then
                    GoTo S110
                End If
                RetVal = i
                Exit For
            ElseIf TypeOf ScanValue Is Date Then                                                   '値は年月日か
                If CDate(insPub.DataSets.GridTable.Rows(i).Item(ColumnName)) <> CType(ScanValue, Date) Then
                    GoTo S110
                End If
                RetVal = i
                Exit For
            End If
' Label for the next iteration; the GoTo statements above jump here to skip to the next row.
S110:
        Next i

        Return RetVal

    End Function

    ''' <summary>
    ''' 指定項目が未入力か否かを判定します。
    ''' </summary>
    ''' <param name="ColumnName">対象列名</param>
    ''' <param name="RecordLine">行位置</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsDay(ColumnName As String, RecordLine As Integer) As Boolean
        ' True when the cell holds a usable date; starts True and is set False for null, for dates
        ' before 0001/1/2, or when the column is neither DateTimeType nor DateType.
        IsDay = True

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If

        Dim i As Integer
        i = insPub.fncColumnNameToNo(ColumnName, False)
        If i < 0 Then                                                        '項目名が不適切
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Record.IsDay", ColumnName, 0)
            Return False
        End If

        ' RecordLine is used directly as an index here, without the range check that Value and
        ' KeyCode do.
        If IsDBNull(insPub.DataSets.GridTable.Rows(RecordLine).Item(ColumnName)) = True Then
            IsDay = False
        Else
            If insPub.Columns(i).Type = ColumnType.DateTimeType Then                            '年月日・時間
                If IsDate(CType(insPub.DataSets.GridTable.Rows(RecordLine).Item(ColumnName), String)) = True Then
                    ' "Before 0001/1/2" means only 0001/01/01 at any time of day, so a midnight
                    ' default date reads as not entered.
                    If CDate(insPub.DataSets.GridTable.Rows(RecordLine).Item(ColumnName)) < CDate("0001/1/2") Then
                        IsDay = False                                          'Null 扱い
                    End If
                End If
            ElseIf insPub.Columns(i).Type = ColumnType.DateType Then
                If IsDate(CType(insPub.DataSets.GridTable.Rows(RecordLine).Item(ColumnName), String)) = True Then        '年月日
                    If CDate(insPub.DataSets.GridTable.Rows(RecordLine).Item(ColumnName)) < CDate("0001/1/2") Then
                        IsDay = False                                          'Null 扱い
                    End If
                End If
            Else
                ' Any non-date column gives False, even if the cell holds text that looks like a
                ' date.
                IsDay = False
            End If
        End If
    End Function

    ''' <summary>
    ''' 指定項目が未入力か否かを判定します。
    ''' </summary>
    ''' <param name="ColumnName">対象列名</param>
    ''' <param name="RecordLine">行位置</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsNull(ColumnName As String, RecordLine As Integer) As Boolean
        ' True for DBNull and, in date columns, also for values that do not parse as dates or fall
        ' before 0001/1/2; other column types are null only when DBNull.
        IsNull = False

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If

        Dim i As Integer
        i = insPub.fncColumnNameToNo(ColumnName, False)
        If i < 0 Then                                                        '項目名が不適切
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Record.IsNull", ColumnName, 0)
            Return False
        End If

        If IsDBNull(insPub.DataSets.GridTable.Rows(RecordLine).Item(ColumnName)) = True Then
            IsNull = True
        Else
            If insPub.Columns(i).Type = ColumnType.DateTimeType Then                            '年月日・時間
                If IsDate(CType(insPub.DataSets.GridTable.Rows(RecordLine).Item(ColumnName), String)) = True Then
                    If CDate(insPub.DataSets.GridTable.Rows(RecordLine).Item(ColumnName)) < CDate("0001/1/2") Then
                        IsNull = True                                          'Null 扱い
                    End If
                Else
                    ' Text that is not a date counts as not entered in a date column; for example
                    ' "abc" in a DateType column gives True.
                    IsNull = True
                End If
            ElseIf insPub.Columns(i).Type = ColumnType.DateType Then
                If IsDate(CType(insPub.DataSets.GridTable.Rows(RecordLine).Item(ColumnName), String)) = True Then        '年月日
                    If CDate(insPub.DataSets.GridTable.Rows(RecordLine).Item(ColumnName)) < CDate("0001/1/2") Then
                        IsNull = True                                          'Null 扱い
                    End If
                Else
                    IsNull = True
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' 指定された行のKeyCodeの値を取得します
    ''' </summary>
    ''' <param name="RecordLine">対象行</param>
    ''' <returns></returns>
    Public Function KeyCode(RecordLine As Integer) As Long

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return 0
        End If

        insPub.ErrorNo = Message.ErrorCodes.No_Error

        If insPub.DataSets.GridTable.Rows.Count <= RecordLine Or RecordLine < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, "Record.KeyCode", "", RecordLine)
            Return 0
        End If

        ' The key is returned as stored, through implicit conversion to Long; AddNew filled it
        ' from Systems.KeyNo.
        Return insPub.DataSets.GridTable.Rows(RecordLine).Item(insPub.Systems.KeyField)
    End Function

    ''' <summary>
    ''' 対象行・列の処理を行う事を許可する
    ''' </summary>
    ''' <param name="RecordNo">対象行No.</param>
    ''' <param name="LockMode">ロック状態</param>
    ''' <returns></returns>
    Public Function [Lock](RecordNo As Integer, Optional LockMode As Boolean? = Nothing) As Boolean
        ' Returns whether the row was locked before this call (True meaning locked) and, when
        ' LockMode is given, sets the new lock and mirrors it into the grid cells.
        Dim RetData As Boolean

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If

        insPub.ErrorNo = Message.ErrorCodes.No_Error
        If 0 <= RecordNo And RecordNo < insPub.DataSets.GridTable.Rows.Count Then
            ' Only NoLock reads as unlocked; any other stored value counts as locked.
            If LineLockMode.NoLock = CInt(insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.LockField)) Then
                RetData = False                                                         'OK:処理可能
            Else
                RetData = True                                                         'OK:処理不可
            End If
        Else
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, "Record.Lock", "", RecordNo)
            Return False                                                               'Index範囲間外
        End If


        '処理を行う場合の設定
        ' A call with only RecordNo reads the lock and changes nothing.
        If IsNothing(LockMode) = False Then

            ' The data row changes first, so Delete, EditSet and Status follow the new lock even
            ' if the row is not shown in the grid.
            insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.LockField) = IIf(LockMode = True, LineLockMode.Lock, LineLockMode.NoLock)

            Dim Nrow As Integer
            ' A negative grid line means the record has no line in the grid now; only the stored
            ' lock changes then.
            Nrow = insPub.fncRecordLineToGridLine(RecordNo)                                   '行位置を取得
            If Nrow >= 0 Then
                Dim j As Integer
                Dim ColumnName As String
                For j = 0 To insPub.Systems.ColumnCount - 1
                    '項目名取得
                    If insPub.Columns(j).EditType = CellEdit.EditMode Then
                        ColumnName = insPub.Columns(j).Name
                        ' Only EditMode columns are switched, so columns that are read-only by
                        ' setup stay read-only when a row is unlocked.
                        insPub.Controls.DGV.Item(ColumnName, Nrow).ReadOnly = LockMode
                    End If
                Next
            End If
        End If

        Return RetData
    End Function

    ''' <summary>
    ''' 最大コード取得
    ''' </summary>
    ''' <param name="ColumnName">検索対象列名</param>
    ''' <param name="DeleteLineInclud">削除行を含むか否か</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MaxCode(ColumnName As String, Optional DeleteLineInclud As Boolean = False) As Long
        ' Returns the largest value in the column among the checked rows, read as Long and
        ' ignoring nulls.
        Dim i As Integer                                                                 'Index
        Dim LineOK As Boolean                                                           '行処理を行う場合 True
        Dim LongBuf As Long                                                             '仮レコード作成領域
        Dim MaxBuf As Long                                                              'MAX値退避
        Dim EditMode As LineEditMode                                                     'Edit状態

        ' Starting from 0 means an empty table, or one holding only negative values such as -4 and
        ' -2, returns 0 instead of the true maximum.
        MaxBuf = 0

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return 0
        End If
        If insPub.fncColumnNameToNo(ColumnName, False) < 0 Then                                                               '文字列から列番号を求める
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Record.MaxCode", ColumnName, 0)
            Return 0
        End If


        For i = 0 To insPub.DataSets.GridTable.Rows.Count - 1
            EditMode = insPub.DataSets.GridTable.Rows(i).Item(insPub.Systems.EditField)

            LineOK = False
            If EditMode = LineEditMode.Deleted Or EditMode = LineEditMode.DeletedNewLine Then
                If DeleteLineInclud = True Then
                    LineOK = True
                End If
            Else
                LineOK = True
            End If

            If LineOK = True Then
                If IsDBNull(insPub.DataSets.GridTable.Rows(i).Item(ColumnName)) = False Then
                    LongBuf = CLng(insPub.DataSets.GridTable.Rows(i).Item(ColumnName))

                    If MaxBuf < LongBuf Then
                        MaxBuf = LongBuf                                                            'MAX値入れ替え
                    End If
                End If
            End If
        Next i

        Return MaxBuf
    End Function

    ''' <summary>
    ''' 最小コード取得
    ''' </summary>
    ''' <param name="ColumnName">検索対象列名</param>
    ''' <param name="DeleteLineInclud">削除行を含むか否か</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MinCode(ColumnName As String, Optional DeleteLineInclud As Boolean = False) As Long
        ' Returns the smallest value in the column among the checked rows by making two passes:
        ' the first finds a starting value and the second lowers it.
        Dim i As Integer                                                                 'Index
        Dim LineOK As Boolean                                                           '行処理を行う場合 True
        Dim LongBuf As Long                                                             '仮レコード作成領域
        Dim MinBuf As Long                                                              'MIN値退避
        Dim EditMode As LineEditMode                                                     'Edit状態

        MinBuf = 0

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return 0
        End If
        If insPub.fncColumnNameToNo(ColumnName, False) < 0 Then                                                               '文字列から列番号を求める
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Record.MinCode", ColumnName, 0)
            Return 0
        End If

        '最大コード取得
        For i = 0 To insPub.DataSets.GridTable.Rows.Count - 1

            ' The first pass reads every row, deleted or not, and keeps the largest value that is
            ' above 0; for values 4, 9, 2 it yields 9.
            If IsDBNull(insPub.DataSets.GridTable.Rows(i).Item(ColumnName)) = False Then
                LongBuf = CLng(insPub.DataSets.GridTable.Rows(i).Item(ColumnName))
                If MinBuf < LongBuf Then
                    MinBuf = LongBuf                                                            'MAX値入れ替え
                End If
            End If
        Next i


        '最小コード取得
        For i = 0 To insPub.DataSets.GridTable.Rows.Count - 1
            EditMode = insPub.DataSets.GridTable.Rows(i).Item(insPub.Systems.EditField)

            LineOK = False
            If EditMode = LineEditMode.Deleted Or EditMode = LineEditMode.DeletedNewLine Then
                If DeleteLineInclud = True Then
                    LineOK = True
                End If
            Else
                LineOK = True
            End If

            If LineOK = True Then
                If IsDBNull(insPub.DataSets.GridTable.Rows(i).Item(ColumnName)) = False Then
                    LongBuf = CLng(insPub.DataSets.GridTable.Rows(i).Item(ColumnName))
                    ' The second pass lowers the start to the smallest value among the checked
                    ' rows; with 4, 9, 2 it returns 2, and if no row passes the delete check the
                    ' first pass's value is returned.
                    If MinBuf > LongBuf Then
                        MinBuf = LongBuf                                                            'MIN値入れ替え
                    End If
                End If
            End If
        Next i

        Return MinBuf
    End Function

    ''' <summary>
    ''' 指定された行のEdit状態の取得と設定
    ''' </summary>
    ''' <param name="RecordNo">対象行</param>
    ''' <param name="StatusType">状態値</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Status(RecordNo As Integer, Optional StatusType As LineEditMode = LineEditMode.NoSet) As LineEditMode

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return LineEditMode.Unknown
        End If

        ' Returns the row's edit state as it was before this call; when StatusType is given, it
        ' also stores the new state unless the row is locked.
        Status = LineEditMode.Unknown
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        If 0 <= RecordNo And RecordNo < insPub.DataSets.GridTable.Rows.Count Then
            Status = insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.EditField)

            '設定を行う場合
            If StatusType <> LineEditMode.NoSet Then
                ' A locked row is left as it is and Unknown is returned instead of the old state,
                ' with no error stored.
                If CInt(insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.LockField)) = LineLockMode.Lock Then
                    Return LineEditMode.Unknown
                End If

                ' Any LineEditMode is accepted as is; the transition rules used by Delete and
                ' EditSet are not applied here.
                insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.EditField) = StatusType

            End If
        Else
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, "Record.Status", "", RecordNo)
            Return LineEditMode.Unknown
        End If
    End Function

    ''' <summary>
    ''' 対象レコード行の値を設定または取得
    ''' </summary>
    ''' <param name="ColumnName">列名（コラム名）</param>
    ''' <param name="RecordLine">対象行</param>
    ''' <param name="ValueData">設定データ</param>
    ''' <param name="DataNULL">NULLデータにする場合（True）</param>
    ''' <returns></returns>
    Public Function Value(ColumnName As String, RecordLine As Integer, Optional ValueData As Object = Nothing, Optional DataNULL As Boolean = False) As Object
        ' Gets the value of a cell and, when asked, replaces it or sets it to DBNull and refreshes
        ' the grid; the returned value is always the one from before the write.
        Dim ColumnNo As Integer

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return Nothing
        End If

        ColumnNo = insPub.fncColumnNameToNo(ColumnName, False)                                                           '列番号取得
        insPub.ErrorNo = Message.ErrorCodes.No_Error

        If ColumnNo < 0 Then                                                                 '列名称が不適切
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Record.Value", ColumnName, 0)
            '更新処理を行わない
            Return Nothing
        End If

        If insPub.DataSets.GridTable.Rows.Count <= RecordLine Or RecordLine < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, "Record.Value", "", RecordLine)
            Return Nothing
        End If

        '編集中のデータを更新
        insPub.fncEdittingDataUpdate()

        Dim RetData As Object
        ' fncEdittingDataUpdate runs first so whatever it writes into the table is included in
        ' this read; the raw cell then goes through fncNullCheck with the column number.
        RetData = insPub.DataSets.GridTable.Rows(RecordLine).Item(ColumnName)
        RetData = insPub.fncNullCheck(ColumnNo, RetData)

        ' DataNULL takes precedence: when it is True, ValueData is ignored and the cell becomes
        ' DBNull with an empty display.
        If DataNULL = True Then

            insPub.DataSets.GridTable.Rows(RecordLine).Item(ColumnName) = DBNull.Value
            insPub.fncValueToControlDisp(-1, RecordLine, ColumnName, "")                            'OK:値を画面上に設定
        Else
            ' A ValueData of Nothing means "only read", so Nothing cannot be stored this way;
            ' DataNULL is the way to clear a cell.
            If Not IsNothing(ValueData) Then
                '''''''''''''''''''''''''''''''''''''''''''''
                'データセットの更新
                insPub.DataSets.GridTable.Rows(RecordLine).Item(ColumnName) = ValueData
                insPub.fncValueToControlDisp(-1, RecordLine, ColumnName, ValueData)                            'OK:値を画面上に設定
            End If
        End If

        Return RetData
    End Function

    ''' <summary>
    ''' 今の行の対象項目にカーソルの移動を行います。
    ''' </summary>
    ''' <param name="ColumnName">対象項目（コラム名）</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CurrentCellMove(ColumnName As String) As Object
        ' Moves the grid's current cell to the given column on the line that shows the record
        ' under the pointer; returns True, False, or Nothing when the gate blocks the call.
        Dim RowsNo As Integer                                                                                           '行番号
        Dim ColumnNo As Integer

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return Nothing
        End If

        insPub.ErrorNo = Message.ErrorCodes.No_Error

        ' The pointer must be on a row: these checks, then the range check below, refuse a pointer
        ' left past either end by a Move method.
        If insPub.Records.DataSetBOF = True Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_BOF, "Record.CurrentCellMove", ColumnName, 0)
            Return False                                                                                                'OK:失敗
        End If

        If insPub.Records.DataSetEOF = True Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_EOF, "Record.CurrentCellMove", ColumnName, 0)
            Return False                                                                                                'OK:失敗
        End If

        RowsNo = insPub.Records.DataSetRecNo

        If RowsNo < 0 Or RowsNo >= insPub.DataSets.GridTable.Rows.Count Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, "Record.CurrentCellMove", "", RowsNo)
            Return False                                                        'Index 範囲外
        End If

        ColumnNo = insPub.fncColumnNameToNo(ColumnName, False)
        If ColumnNo < 0 Then                                                                             '列名称が不適切
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Record.CurrentCellMove", ColumnName, 0)
            Return False                                                                                             'OK:失敗
        End If

        Dim GridLine As Integer
        ' The record index is turned into a grid line before moving, because the grid's line
        ' numbers and the table's row numbers can differ.
        GridLine = insPub.fncRecordLineToGridLine(RowsNo)                                'レコード行位置からグリッド行位置を求める
        insPub.fncCellMove(ColumnNo, GridLine)

        Return True                                                                                                 '移動完了

    End Function

    ''' <summary>
    ''' 今の行の対象項目にフィルター設定を行います。
    ''' </summary>
    ''' <param name="ColumnName">対象項目名</param>
    ''' <param name="ValueData">設定するデータフィルタに記録する内容</param>
    ''' <param name="DataNULL">NULLデータにする場合（True）</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CurrentComboFilter(ColumnName As String, Optional ValueData As Object = Nothing, Optional DataNULL As Boolean = False) As Object
        ' Like ComboFilter but for the row under the record pointer, with the choice of setting
        ' the filter to DBNull; it returns the previous filter value.
        Dim RowsNo As Integer                                                                                           '行番号
        Dim ColumnNo As Integer
        Dim FilterCol As String                                                                                         'データフィルタ（列名）

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return Nothing
        End If

        insPub.ErrorNo = Message.ErrorCodes.No_Error

        If insPub.Records.DataSetBOF = True Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_BOF, "Record.CurrentComboFilter", "", 0)
            Return False                                                                                                'OK:失敗
        End If

        If insPub.Records.DataSetEOF = True Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_EOF, "Record.CurrentComboFilter", "", 0)
            Return False                                                                                                'OK:失敗
        End If

        RowsNo = insPub.Records.DataSetRecNo

        If RowsNo < 0 Or RowsNo >= insPub.DataSets.GridTable.Rows.Count Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, "Record.CurrentComboFilter", "", RowsNo)
            Return False                                                        'Index 範囲外
        End If

        ColumnNo = insPub.fncColumnNameToNo(ColumnName, False)
        If ColumnNo < 0 Then                                                                             '列名称が不適切
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Record.CurrentComboFilter", ColumnName, 0)
            Return False                                                                                             'OK:失敗
        End If

        'コンボボックスのチェック
        If insPub.Columns(ColumnNo).Type <> ColumnType.DropDown Then
            If insPub.Columns(ColumnNo).Type <> ColumnType.DropDownList Then
                insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Combo_NotDropDown, "Record.CurrentComboFilter", ColumnName, 0)
                Return False                                                                 'OK:失敗
            End If
        End If


        Dim RetData As Object

        'データフィルタ（列名）の設定
        FilterCol = insPub.Columns(ColumnNo).ComboFilterColumnName
        RetData = insPub.DataSets.GridTable.Rows(RowsNo).Item(FilterCol)
        ' The filter value is passed to fncNullCheck with the combo column's number, not with a
        ' number for the filter column itself.
        RetData = insPub.fncNullCheck(ColumnNo, RetData)


        If DataNULL = True Then
            '''''''''''''''''''''''''''''''''''''''''''''
            'データセットの更新
            insPub.DataSets.GridTable.Rows(RowsNo).Item(FilterCol) = DBNull.Value
            ' Here the cell is addressed by column number and record line, with an empty column
            ' name, the opposite form from the one ComboFilter uses.
            insPub.fncValueToControlDisp(ColumnNo, RowsNo, "", "")                          'OK:値を画面上に設定
        Else
            If Not IsNothing(ValueData) Then
                '''''''''''''''''''''''''''''''''''''''''''''
                'データセットの更新
                insPub.DataSets.GridTable.Rows(RowsNo).Item(FilterCol) = ValueData
                insPub.fncValueToControlDisp(ColumnNo, RowsNo, "", ValueData)                          'OK:値を画面上に設定
            End If
        End If
        Return RetData

    End Function

    ''' <summary>
    ''' 対象レコード行を削除します
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>現在のレコードポインタが示す行を処理</remarks>
    Public Function CurrentDelete() As Boolean

        ' Applies the same state changes as Delete to the row under the record pointer; it fails,
        ' without a message, when the pointer is at BOF or EOF or the row is locked.
        Dim EditFlg As LineEditMode

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False                                                               'OK:失敗
        End If

        ' Unlike the other Current methods, this one returns without showing a message or setting
        ' ErrorNo.
        If insPub.Records.DataSetBOF = True Or insPub.Records.DataSetEOF = True Then Return False       'OK:失敗

        ' The lock is read before the range check below, so the pointer must already be on a valid
        ' row.
        If CInt(insPub.DataSets.GridTable.Rows(insPub.Records.DataSetRecNo).Item(insPub.Systems.LockField)) = LineLockMode.Lock Then
            Return False                                                               'OK:失敗
        End If

        If 0 <= insPub.Records.DataSetRecNo And insPub.Records.DataSetRecNo < insPub.DataSets.GridTable.Rows.Count Then
            EditFlg = insPub.DataSets.GridTable.Rows(insPub.Records.DataSetRecNo).Item(insPub.Systems.EditField)

            '削除行に対するEdit状態の設定
            If EditFlg = LineEditMode.NoEdit Then
                EditFlg = LineEditMode.Deleted
            ElseIf EditFlg = LineEditMode.Edited Then
                EditFlg = LineEditMode.Deleted
            ElseIf EditFlg = LineEditMode.NewLine Then
                EditFlg = LineEditMode.DeletedNewLine
            ElseIf EditFlg = LineEditMode.NewEdit Then
                EditFlg = LineEditMode.DeletedNewLine
            ElseIf EditFlg = LineEditMode.Deleted Then
                EditFlg = LineEditMode.Deleted
            ElseIf EditFlg = LineEditMode.DeletedNewLine Then
                EditFlg = LineEditMode.DeletedNewLine
            Else
                EditFlg = LineEditMode.Deleted
            End If

            insPub.DataSets.GridTable.Rows(insPub.Records.DataSetRecNo).Item(insPub.Systems.EditField) = EditFlg        'Edit状態をセット
            insPub.DataSets.GridTable.Rows(insPub.Records.DataSetRecNo).Item(insPub.Systems.ChangeField) = DataStatus.RecordNonChanged       'チェンジフラグを更新

            Return True
        End If

        Return False                                                               'OK:失敗
    End Function

    ''' <summary>
    ''' 指定の列データがNULL値かを取得します
    ''' </summary>
    ''' <param name="ColumnName">列名（コラム名）</param>
    ''' <returns></returns>
    ''' <remarks>getのみ</remarks>
    Public Function CurrentIsNull(ColumnName As String) As Boolean
        ' Same null rules as IsNull, applied to the row under the record pointer.
        Dim ColumnNo As Integer
        Dim RetData As Boolean

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If

        RetData = False

        ColumnNo = insPub.fncColumnNameToNo(ColumnName, False)                                                           '列番号取得
        If ColumnNo < 0 Then                                                                 '列名称が不適切
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Record.CurrentIsNull", ColumnName, 0)
            '更新処理を行わない
            Return False
        End If

        ' The row under the record pointer is read. Position the pointer with a Move method first.
        If insPub.Records.DataSetBOF = True Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_BOF, "Record.CurrentIsNull", "", 0)
            Return False                                                                       'OK:失敗
        End If

        If insPub.Records.DataSetEOF = True Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_EOF, "Record.CurrentIsNull", "", 0)
            Return False                                                                       'OK:失敗
        End If

        ' The pointer value is used as an index directly, without the range check that
        ' CurrentValue does.
        If IsDBNull(insPub.DataSets.GridTable.Rows(insPub.Records.DataSetRecNo).Item(ColumnName)) = True Then
            RetData = True
        Else
            If insPub.Columns(ColumnNo).Type = ColumnType.DateTimeType Then                            '年月日・時間
                If IsDate(CType(insPub.DataSets.GridTable.Rows(insPub.Records.DataSetRecNo).Item(ColumnName), String)) = True Then
                    If CDate(insPub.DataSets.GridTable.Rows(insPub.Records.DataSetRecNo).Item(ColumnName)) < CDate("0001/1/2") Then
                        RetData = True                                          'Null 扱い
                    End If
                Else
                    RetData = True
                End If
            ElseIf insPub.Columns(ColumnNo).Type = ColumnType.DateType Then
                If IsDate(CType(insPub.DataSets.GridTable.Rows(insPub.Records.DataSetRecNo).Item(ColumnName), String)) = True Then        '年月日
                    If CDate(insPub.DataSets.GridTable.Rows(insPub.Records.DataSetRecNo).Item(ColumnName)) < CDate("0001/1/2") Then
                        RetData = True                                          'Null 扱い
                    End If
                Else
                    RetData = True
                End If
            End If
        End If

        Return RetData

    End Function

    ''' <summary>
    ''' 対象レコード行のKeyCodeを取得します。
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CurrentKeyCode() As Long
        ' Returns the key of the row under the pointer, or 0 on any failure; 0 is not a key AddNew
        ' gives after Clear, since KeyNo then starts at 1.
        Dim RetData As Long

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return 0
        End If

        insPub.ErrorNo = Message.ErrorCodes.No_Error

        If insPub.Records.DataSetBOF = True Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_BOF, "Record.CurrentKeyCode", "", 0)
            Return 0                                                                           'OK:失敗
        End If

        If insPub.Records.DataSetEOF = True Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_EOF, "Record.CurrentKeyCode", "", 0)
            Return 0                                                                           'OK:失敗
        End If

        Dim Temp As Integer                                                                                             '行番号
        Temp = insPub.Records.DataSetRecNo

        If Temp < 0 Or Temp >= insPub.DataSets.GridTable.Rows.Count Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, "Record.CurrentKeyCode", "", Temp)
            Return 0                                                                       'OK:失敗
        End If

        RetData = insPub.DataSets.GridTable.Rows(Temp).Item(insPub.Systems.KeyField)

        Return RetData
    End Function

    ''' <summary>
    ''' 対象レコード行を示すDataset（添字）を取得
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CurrentRecordNo() As Integer
        ' Returns the pointer's row index, or 0 on failure, which is also a valid index, so check
        ' ErrorNo after a 0.
        Dim RetData As Integer

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return 0
        End If

        insPub.ErrorNo = Message.ErrorCodes.No_Error

        If insPub.Records.DataSetBOF = True Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_BOF, "Record.CurrentRecordNo", "", 0)
            Return 0                                                                           'OK:失敗
        End If

        If insPub.Records.DataSetEOF = True Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_EOF, "Record.CurrentRecordNo", "", 0)
            Return 0                                                                           'OK:失敗
        End If

        Dim Temp As Integer                                                                       '行番号
        Temp = insPub.Records.DataSetRecNo

        If Temp < 0 Or Temp >= insPub.DataSets.GridTable.Rows.Count Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, "Record.CurrentRecordNo", "", Temp)
            Return 0
        End If

        RetData = Temp

        Return RetData
    End Function

    ''' <summary>
    ''' 今の行の対象項目の設定または取得を行います。
    ''' </summary>
    ''' <param name="ColumnName">対象項目（コラム名）</param>
    ''' <param name="ValueData">設定内容を示す変数</param>
    ''' <param name="DataNULL">NULLデータにする場合（True）</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CurrentValue(ColumnName As String, Optional ValueData As Object = Nothing, Optional DataNULL As Boolean = False) As Object
        ' Same read/write/clear flow as Value, but the row is the one under the record pointer and
        ' the display call uses the column-number form.
        Dim ColumnNo As Integer

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return Nothing
        End If

        Dim RowsNo As Integer                                                                                           '行番号

        insPub.ErrorNo = Message.ErrorCodes.No_Error

        If insPub.Records.DataSetBOF = True Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_BOF, "Record.CurrentValue", "", 0)
            ' The return type is Object, so failures here return a boxed False while a blocked
            ' gate returns Nothing; callers have to check for both.
            Return False                                                                                                'OK:失敗
        End If

        If insPub.Records.DataSetEOF = True Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_EOF, "Record.CurrentValue", "", 0)
            Return False                                                                                                'OK:失敗
        End If

        RowsNo = insPub.Records.DataSetRecNo

        If RowsNo < 0 Or RowsNo >= insPub.DataSets.GridTable.Rows.Count Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, "Record.CurrentValue", "", RowsNo)
            Return False                                                        'Index 範囲外
        End If

        ColumnNo = insPub.fncColumnNameToNo(ColumnName, False)                                                           '列番号取得
        If ColumnNo < 0 Then                                                                             '列名称が不適切
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Record.CurrentValue", ColumnName, 0)
            Return False                                                                                             'OK:失敗
        End If

        '編集中のデータを更新
        insPub.fncEdittingDataUpdate()

        Dim RetData As Object
        ' fncEdittingDataUpdate runs before this read, in the same order as in Value.
        RetData = insPub.DataSets.GridTable.Rows(RowsNo).Item(ColumnName)
        RetData = insPub.fncNullCheck(ColumnNo, RetData)

        If DataNULL = True Then
            '''''''''''''''''''''''''''''''''''''''''''''
            'データセットの更新
            insPub.DataSets.GridTable.Rows(RowsNo).Item(ColumnName) = DBNull.Value
            insPub.fncValueToControlDisp(ColumnNo, RowsNo, "", "")                                        'OK:値を画面上に設定
        Else
            If IsNothing(ValueData) = False Then
                '''''''''''''''''''''''''''''''''''''''''''''
                'データセットの更新
                insPub.DataSets.GridTable.Rows(RowsNo).Item(ColumnName) = ValueData
                insPub.fncValueToControlDisp(ColumnNo, RowsNo, "", ValueData)                       'OK:値を画面上に設定
            End If
        End If

        Return RetData

    End Function

    ''' <summary>
    ''' レコードの先頭にレコードポインタを移動させます
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MoveFirst() As Boolean

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If

        ' Scans forward from row 0 for the first row that fncRecordFilterCheck accepts; for
        ' example, if rows 0 and 1 are rejected and row 2 is accepted, the pointer stops at 2.
        Dim AllRecord As Integer

        AllRecord = insPub.DataSets.GridTable.Rows.Count
        insPub.Records.DataSetRecNo = 0

        ' The count is read once before the scan, so rows added during the scan are not visited.
        Do While insPub.Records.DataSetRecNo < AllRecord

            If insPub.fncRecordFilterCheck(insPub.Records.DataSetRecNo) = True Then             'フィルターの対象
                insPub.Records.DataSetBOF = False
                insPub.Records.DataSetEOF = False
                Return True
            End If
            insPub.Records.DataSetRecNo = insPub.Records.DataSetRecNo + 1
        Loop

        ' No accepted row, including an empty table, sets both BOF and EOF, which blocks the
        ' Current methods and makes MoveNext and MovePervious refuse to move.
        insPub.Records.DataSetBOF = True
        insPub.Records.DataSetEOF = True

        Return False
    End Function

    ''' <summary>
    ''' 最終行にレコードポインタを移動させます
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MoveLast() As Boolean

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If

        ' Scans backward from the last row; for an empty table the pointer starts at -1 and the
        ' loop does not run.
        insPub.Records.DataSetRecNo = insPub.DataSets.GridTable.Rows.Count - 1

        Do While insPub.Records.DataSetRecNo >= 0

            If insPub.fncRecordFilterCheck(insPub.Records.DataSetRecNo) = True Then             'フィルターの対象なら
                insPub.Records.DataSetBOF = False
                insPub.Records.DataSetEOF = False
                Return True
            End If
            insPub.Records.DataSetRecNo = insPub.Records.DataSetRecNo - 1
        Loop

        ' When no row is accepted the pointer ends at -1 and only EOF is set; BOF keeps the value
        ' it had.
        insPub.Records.DataSetEOF = True

        Return False
    End Function

    ''' <summary>
    ''' Moves the pointer to the next row that fncRecordFilterCheck accepts; used with MoveFirst to
    ''' walk the rows the filter lets through.
    ''' </summary>
    Public Function MoveNext() As Boolean

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If

        Dim AllRecord As Integer

        insPub.ErrorNo = Message.ErrorCodes.No_Error

        ' Once EOF is set, further MoveNext calls fail with Record_EofMove until MoveFirst,
        ' MoveLast or MoveRecord places the pointer again.
        If insPub.Records.DataSetEOF = True Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_EofMove, "Record.MoveNext", "", 0)
            Return False
        End If

        AllRecord = insPub.DataSets.GridTable.Rows.Count
        ' The step starts from the current row, so a pointer at 3 with rows 4 and 5 rejected and
        ' row 6 accepted ends at 6.
        insPub.Records.DataSetRecNo = insPub.Records.DataSetRecNo + 1

        Do While insPub.Records.DataSetRecNo < AllRecord

            If insPub.fncRecordFilterCheck(insPub.Records.DataSetRecNo) = True Then             'フィルターに対象
                insPub.Records.DataSetBOF = False
                insPub.Records.DataSetEOF = False
                Return True
            End If
            insPub.Records.DataSetRecNo = insPub.Records.DataSetRecNo + 1
        Loop

        ' Running off the end leaves the pointer equal to the row count and sets EOF; BOF keeps
        ' its value.
        insPub.Records.DataSetEOF = True

        Return False
    End Function

    ''' <summary>
    ''' 前の行にレコードポインタを移動させます
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MovePervious() As Boolean

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If

        insPub.ErrorNo = Message.ErrorCodes.No_Error

        ' Mirror of MoveNext: it fails at BOF, otherwise steps back to the nearest accepted row.
        If insPub.Records.DataSetBOF = True Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_BofMove, "Record.MovePervious", "", 0)
            Return False
        End If

        insPub.Records.DataSetRecNo = insPub.Records.DataSetRecNo - 1

        Do While insPub.Records.DataSetRecNo >= 0

            If insPub.fncRecordFilterCheck(insPub.Records.DataSetRecNo) = True Then             'フィルターに対象
                insPub.Records.DataSetBOF = False
                insPub.Records.DataSetEOF = False
                Return True
            End If
            insPub.Records.DataSetRecNo = insPub.Records.DataSetRecNo - 1
        Loop

        ' Running past row 0 leaves the pointer at -1 and sets BOF; EOF keeps its value.
        insPub.Records.DataSetBOF = True

        Return False
    End Function

    ''' <summary>
    ''' レコードポインタを指定した行位置に移動させます
    ''' </summary>
    ''' <param name="RecordNo">行番号</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MoveRecord(RecordNo As Integer) As Boolean
        ' Places the pointer on RecordNo, or, if the filter rejects that row, on the next accepted
        ' row after it; for example, asking for 2 with row 2 rejected and row 3 accepted gives 3.
        Dim AllRecord As Integer

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If

        AllRecord = insPub.DataSets.GridTable.Rows.Count
        If RecordNo < 0 Or RecordNo >= AllRecord Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, "Record.MoveRecord", "", RecordNo)
            Return False                                                        'Index 範囲外
        End If
        insPub.Records.DataSetRecNo = RecordNo

        ' The scan only goes forward; rows before RecordNo are not considered even if the ones
        ' after it are all rejected.
        Do While insPub.Records.DataSetRecNo < AllRecord

            If insPub.fncRecordFilterCheck(insPub.Records.DataSetRecNo) = True Then
                insPub.Records.DataSetBOF = False
                insPub.Records.DataSetEOF = False
                Return True
            End If
            insPub.Records.DataSetRecNo = insPub.Records.DataSetRecNo + 1
        Loop

        insPub.Records.DataSetEOF = True

        Return False
    End Function

    ''' <summary>
    ''' データグリッドに設定する行状態データを設定
    ''' </summary>
    ''' <param name="FilterMode">行状態Edit状態）</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function StatusFilter(FilterMode As LineStatus) As Boolean
        ' Sets the six row-state flags in insPub.Filters from one combined LineStatus value and
        ' returns True, or returns False and leaves the flags unchanged.
        Dim tempVal As Integer

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If

        tempVal = CInt(FilterMode)
        ' Only values from 1 to 63 are accepted; 0 and 64 both return False before any flag is
        ' touched.
        If tempVal >= 64 Then
            Return False
        End If
        If tempVal <= 0 Then
            Return False
        End If

        ' The value is taken apart from the largest member down: each flag is set when the
        ' remainder is at least that member, and then the member is subtracted before the next
        ' test.
        If tempVal >= LineStatus.NewDelete Then                                             '1:新規 かつ 削除
            insPub.Filters.NewDel = True
            tempVal = tempVal - LineStatus.NewDelete
        Else
            insPub.Filters.NewDel = False
        End If

        If tempVal >= LineStatus.NewEdit Then                                               '1:新規 かつ 変更 
            insPub.Filters.NewEdit = True
            tempVal = tempVal - LineStatus.NewEdit
        Else
            insPub.Filters.NewEdit = False
        End If

        If tempVal >= LineStatus.NewLine Then                                               '1:新規 
            insPub.Filters.NewLine = True
            tempVal = tempVal - LineStatus.NewLine
        Else
            insPub.Filters.NewLine = False
        End If

        If tempVal >= LineStatus.NormalDelete Then                                          '1:無変更 かつ 削除
            insPub.Filters.NormalDel = True
            tempVal = tempVal - LineStatus.NormalDelete
        Else
            insPub.Filters.NormalDel = False
        End If

        If tempVal >= LineStatus.NormalEdit Then                                            '1:無変更 かつ 変更　
            insPub.Filters.NormalEdit = True
            tempVal = tempVal - LineStatus.NormalEdit
        Else
            insPub.Filters.NormalEdit = False
        End If

        If tempVal >= LineStatus.NormalLine Then
            insPub.Filters.NormalLine = True
        Else
            insPub.Filters.NormalLine = False
        End If

        Return True

    End Function

    ''' <summary>
    ''' データグリッドに新規・変更のみの行状態データを設定
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function StatusFilterNotDelete() As Boolean

        '画面設定が済んでいない場合終了
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If

        ' Sets the same six flags as StatusFilter in one step: both delete flags off, the four
        ' new, edited and unchanged flags on.
        insPub.Filters.NewDel = False
        insPub.Filters.NewEdit = True
        insPub.Filters.NewLine = True
        insPub.Filters.NormalDel = False
        insPub.Filters.NormalEdit = True
        insPub.Filters.NormalLine = True

        Return True
    End Function

#End Region
End Class
