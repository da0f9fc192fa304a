Option Strict On

''' <summary>
''' Draws drop-down cells and places COML, COMT and COMB over the focused cell. The list COMG opens
''' under the cell and keeps each item's code in its row's Tag.
''' </summary>
Public Class ComboControl
    Private insPub As PubClass
    Private prvlngKey As Long
    Private prvRecordLine As Integer
    Private prvReadOnly As Boolean

    '************************************************************************
    '　機能　: 初期設定
    '　書式　: New(ByVal SinsPub As PubClass)
    '************************************************************************
    Public Sub New(ByVal SinsPub As PubClass)
        insPub = SinsPub
        ' -1 means no cell has the combo yet. Evt_LostFocus does nothing until Evt_GotFocus records
        ' a cell.
        insPub.Jobs.ComboDispX = -1
        insPub.Jobs.ComboDispY = -1
    End Sub

#Region "fncInit() As Boolean"
    '************************************************************************
    '　機能　: リストとテキストの固定属性の設定
    '　書式　: fncInit()
    '************************************************************************
    Public Function fncInit() As Boolean
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then Return False
        ' The list has one text column, no headers, and selects whole rows.
        insPub.Controls.COMG.Columns.Clear()
        insPub.Controls.COMG.Columns.Add("Item", "")
        insPub.Controls.COMG.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        insPub.Controls.COMG.ColumnHeadersVisible = False
        insPub.Controls.COMG.RowHeadersVisible = False
        insPub.Controls.COMG.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        insPub.Controls.COMG.MultiSelect = False
        insPub.Controls.COMG.ReadOnly = True
        insPub.Controls.COMG.AllowUserToAddRows = False
        insPub.Controls.COMG.AllowUserToResizeRows = False
        ' COML is the frame in FocusBackColor behind COMT.
        insPub.Controls.COML.AutoSize = False
        insPub.Controls.COML.Text = ""
        insPub.Controls.COMT.BorderStyle = BorderStyle.None
        insPub.Controls.COMT.ForeColor = insPub.Colors.EditFore
        insPub.Controls.COMT.BackColor = insPub.Colors.EditBack
        Return True
    End Function
#End Region

#Region "fncCellDisp() As Boolean"
    '************************************************************************
    '　機能　: セルの表示
    '　書式　: fncCellDisp(ByVal ColumnNo As Integer,
    '                        ByVal DispLine As Integer,
    '                        ByVal DispObj As Object,
    '                        ByVal Filter As Integer,
    '                        ByVal ForeColor As Color,
    '                        ByVal BackColor As Color)
    '　戻り値: True:表示成功 False:表示なし
    '************************************************************************
    Public Function fncCellDisp(ByVal ColumnNo As Integer,
                                ByVal DispLine As Integer,
                                ByVal DispObj As Object,
                                ByVal Filter As Integer,
                                ByVal ForeColor As Color,
                                ByVal BackColor As Color
                                ) As Boolean
        Dim DispString As String

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then Return False
        If insPub.Columns(ColumnNo).EditType = CellEdit.NoDispMode Or
           insPub.Columns(ColumnNo).EditType = CellEdit.SystemField Then
            Return False
        End If

        ' A DropDownList cell shows the item text for its code under the line's filter, a
        ' DropDown cell its own text.
        If insPub.Columns(ColumnNo).Type = ColumnType.DropDownList Then
            DispString = insPub.fncComboCodeToString(ColumnNo, CInt(DispObj), Filter)
        Else
            DispString = CStr(DispObj)
        End If
        insPub.fncCellTextDraw(ColumnNo, DispLine, DispString, ForeColor, BackColor, insPub.Sizes.ComboBWidth_R)
        ControlPaint.DrawComboButton(insPub.Resources.dgvGraph, insPub.Jobs.X2 - insPub.Sizes.ComboBWidth_R, insPub.Jobs.Y1,
                                     insPub.Sizes.ComboBWidth_R, insPub.Jobs.Y2 - insPub.Jobs.Y1, ButtonState.Normal)
        Return True
    End Function
#End Region

#Region "Evt_GotFocus"
    '************************************************************************
    '　機能　: Combo コントロールがGotFocusの時の処理
    '　書式　: Evt_GotFocus() As Boolean
    '************************************************************************
    Public Function Evt_GotFocus(ByVal ColumnNo As Integer, ByVal DispLine As Integer) As Boolean
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then Return False

        If insPub.Controls.COMT.Visible = True Then
            ' On the same cell the combo is left as it is. On another cell it is hidden first.
            If insPub.Jobs.ComboDispX = ColumnNo And
               insPub.Jobs.ComboDispY = DispLine Then
                insPub.Systems.MouseClick = False
                Return True
            Else
                Evt_LostFocus()
            End If
        End If

        prvlngKey = CType(insPub.Controls.DGV(insPub.Systems.KeyField, DispLine).Value, Long)
        prvRecordLine = insPub.fncGridLineToRecordLine(DispLine)
        prvReadOnly = insPub.fncCellReadOnly(ColumnNo, DispLine)
        insPub.Jobs.ComboDispX = ColumnNo
        insPub.Jobs.ComboDispY = DispLine
        insPub.Jobs.Combo_EndEditEvent_IsEnd = False
        insPub.Systems.ComboSearchWord = ""

        ' COML covers the cell, COMB takes its right edge and COMT the rest inside the margins.
        insPub.fncAriaMake(ColumnNo, DispLine, False)
        insPub.Controls.COML.BackColor = insPub.Colors.FocusBackColor
        insPub.Controls.COML.SetBounds(insPub.Jobs.X1, insPub.Jobs.Y1, insPub.Jobs.X2 - insPub.Jobs.X1, insPub.Jobs.Y2 - insPub.Jobs.Y1)
        insPub.Controls.COMB.SetBounds(insPub.Jobs.X2 - insPub.Sizes.ComboBWidth_R, insPub.Jobs.Y1, insPub.Sizes.ComboBWidth_R, insPub.Jobs.Y2 - insPub.Jobs.Y1)
        insPub.Controls.COMT.SetBounds(insPub.Jobs.X1 + insPub.Sizes.MarginX, insPub.Jobs.Y1 + insPub.Sizes.MarginY,
                                       insPub.Jobs.X2 - insPub.Jobs.X1 - 2 * insPub.Sizes.MarginX - insPub.Sizes.ComboBWidth_R,
                                       insPub.Jobs.Y2 - insPub.Jobs.Y1 - 2 * insPub.Sizes.MarginY)
        insPub.Controls.COMT.Font = New Font(insPub.Fonts.FontName, insPub.Fonts.FontSize)
        insPub.Controls.COMT.MaxLength = insPub.Columns(ColumnNo).Length
        ' Only a DropDown column or a word search takes typing.
        insPub.Controls.COMT.ReadOnly = prvReadOnly Or
            (insPub.Columns(ColumnNo).Type = ColumnType.DropDownList And Not insPub.Columns(ColumnNo).ComboWordSearch)
        If insPub.Columns(ColumnNo).Type = ColumnType.DropDownList Then
            insPub.Controls.COMT.Text = insPub.fncComboCodeToString(ColumnNo, fncCode(), fncFilter())
        Else
            insPub.Controls.COMT.Text = insPub.fncCheckChr(insPub.fncKeyToTableValue(ColumnNo, prvlngKey, PubClass.ColumnNameType.Normal))
        End If

        ' A read-only cell is shown only with ReadOnlyFocus, and nothing is shown under EditLock.
        If insPub.Systems.EditLock Or (prvReadOnly And Not insPub.Systems.ReadOnlyFocus) Then
            insPub.Systems.MouseClick = False
            Return True
        End If
        insPub.Controls.COML.Visible = True
        insPub.Controls.COMT.Visible = True
        insPub.Controls.COMB.Visible = True
        insPub.Controls.COML.BringToFront()
        insPub.Controls.COMT.BringToFront()
        insPub.Controls.COMB.BringToFront()
        insPub.Controls.COMT.Focus()
        If insPub.Systems.FocusToSelectAll Then insPub.Controls.COMT.SelectAll()

        ' A press on the cell opens the list at once when ComboClickToDropDown is set.
        If insPub.Systems.ComboClickToDropDown And insPub.Systems.MouseClick Then Evt_ButtonClick()
        insPub.Systems.MouseClick = False
        Return True
    End Function
#End Region

#Region "Evt_ButtonClick()"
    '************************************************************************
    '　機能　: ▼ボタンの処理（リストの表示・非表示）
    '　書式　: Evt_ButtonClick()
    '************************************************************************
    Public Function Evt_ButtonClick() As Boolean
        Dim RowHeight As Integer
        Dim ListHeight As Integer

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then Return False
        If insPub.Jobs.ComboDispX < 0 Then Return False
        If prvReadOnly Or insPub.Systems.EditLock Then Return False
        ' EventOnly leaves the button to the ComboClick event.
        If insPub.Columns(insPub.Jobs.ComboDispX).ComboButtonToGrid = ComboButtonMode.EventOnly Then Return True
        If insPub.Controls.COMG.Visible = True Then
            insPub.Controls.COMG.Visible = False
            Return True
        End If

        ' The list rows are as high as the cell, and ComboLine of them are shown under it, or
        ' above it when the control ends first.
        insPub.fncAriaMake(insPub.Jobs.ComboDispX, insPub.Jobs.ComboDispY, False)
        RowHeight = insPub.Jobs.Y2 - insPub.Jobs.Y1
        ListHeight = insPub.Systems.ComboLine * RowHeight + 2
        insPub.Controls.COMG.Font = New Font(insPub.Fonts.FontName, insPub.Fonts.FontSize)
        insPub.Controls.COMG.RowTemplate.Height = RowHeight
        insPub.Controls.COMG.SetBounds(insPub.Jobs.X1, insPub.Jobs.Y2 + 1, insPub.Jobs.X2 - insPub.Jobs.X1, ListHeight)
        If insPub.Controls.MeForm.Height < insPub.Controls.COMG.Bottom Then
            insPub.Controls.COMG.Top = insPub.Jobs.Y1 - ListHeight
        End If
        fncGridSet(insPub.Jobs.ComboDispX)
        insPub.Controls.COMG.Visible = True
        insPub.Controls.COMG.BringToFront()
        ' Focus goes to the list once the press is over, except for a word search, which goes on
        ' taking keys in COMT.
        If insPub.Columns(insPub.Jobs.ComboDispX).ComboWordSearch = False Then
            insPub.Controls.TIMER_COMBOGRID_FOCUS.Interval = 50
            insPub.Controls.TIMER_COMBOGRID_FOCUS.Start()
        End If
        Return True
    End Function
#End Region

#Region "fncGridSet()"
    '************************************************************************
    '　機能　: リストに項目をセットする
    '　書式　: fncGridSet(ByVal ColumnNo As Integer)
    '************************************************************************
    Public Function fncGridSet(ByVal ColumnNo As Integer) As Boolean
        Dim Items As CodeFind
        Dim WordSearch As Boolean
        Dim Found As Boolean
        Dim ItemsOver As Boolean = False
        Dim ListRow As Integer
        Dim CurrentRow As Integer = 0

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then Return False
        If insPub.Jobs.ComboDispX < 0 Then Return False

        Items = insPub.Columns(ColumnNo).ComboItems
        ' A word search with no word lists every item of the filter.
        WordSearch = insPub.Columns(ColumnNo).ComboWordSearch And Trim(insPub.Systems.ComboSearchWord) <> ""
        insPub.Controls.COMG.Rows.Clear()
        If insPub.Columns(ColumnNo).ComboNullLine Then
            ListRow = insPub.Controls.COMG.Rows.Add("")
            insPub.Controls.COMG.Rows(ListRow).Tag = insPub.Columns(ColumnNo).ComboNullValue
        End If
        Items.Filter = fncFilter()
        Items.Word = insPub.Systems.ComboSearchWord
        Found = Items.MoveFirst(True, WordSearch)
        Do While Found
            ' A word search shows at most ComboSearchItems items.
            If WordSearch And insPub.Controls.COMG.RowCount >= insPub.Sizes.ComboSearchItems Then
                ItemsOver = True
                Exit Do
            End If
            ListRow = insPub.Controls.COMG.Rows.Add(Items.GetString)
            insPub.Controls.COMG.Rows(ListRow).Tag = Items.GetCode
            If Items.GetString = insPub.Controls.COMT.Text Then CurrentRow = ListRow
            Found = Items.MoveNext(True, WordSearch)
        Loop
        insPub.Controls.COMG.DefaultCellStyle.BackColor = If(ItemsOver, insPub.Colors.ComboItemsOverColor, insPub.Colors.EditBack)
        If insPub.Controls.COMG.RowCount > 0 Then
            insPub.Controls.COMG.CurrentCell = insPub.Controls.COMG.Rows(CurrentRow).Cells(0)
        End If
        Return True
    End Function
#End Region

#Region "Evt_ComboGridClick()"
    '************************************************************************
    '　機能　: リストで選んだ項目をレコードに書き込む
    '　書式　: Evt_ComboGridClick(ByVal ListRow As Integer)
    '　戻り値: True:書き込み False:書き込みなし
    '************************************************************************
    Public Function Evt_ComboGridClick(ByVal ListRow As Integer) As Boolean
        Dim ColumnNo As Integer = insPub.Jobs.ComboDispX
        Dim Items As CodeFind
        Dim Code As Integer
        Dim ItemText As String
        Dim Row As DataRow

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then Return False
        If ColumnNo < 0 Or ListRow < 0 Or ListRow >= insPub.Controls.COMG.RowCount Then Return False
        If prvReadOnly Or insPub.Systems.EditLock Then Return False

        Items = insPub.Columns(ColumnNo).ComboItems
        Code = CInt(insPub.Controls.COMG.Rows(ListRow).Tag)
        ItemText = CStr(insPub.Controls.COMG.Rows(ListRow).Cells(0).Value)
        Items.Find(Code, fncFilter())
        ' The item text and option go to the table's combo columns where it has them. A
        ' DropDownList stores the code and a DropDown the text.
        Row = insPub.DataSets.GridTable.Rows(prvRecordLine)
        If Row.Table.Columns.Contains(insPub.Columns(ColumnNo).ComboStringColumnName) Then
            Row.Item(insPub.Columns(ColumnNo).ComboStringColumnName) = ItemText
        End If
        If Row.Table.Columns.Contains(insPub.Columns(ColumnNo).ComboOptionColumnName) Then
            Row.Item(insPub.Columns(ColumnNo).ComboOptionColumnName) = Items.GetOption
        End If
        If insPub.Columns(ColumnNo).Type = ColumnType.DropDown Then
            insPub.fncCellValueSet(ColumnNo, prvRecordLine, insPub.Jobs.ComboDispY, ItemText)
        Else
            insPub.fncCellValueSet(ColumnNo, prvRecordLine, insPub.Jobs.ComboDispY, Code)
        End If
        insPub.Controls.COMT.Text = ItemText
        insPub.Jobs.EdittingCombo = True
        Return True
    End Function
#End Region

#Region "Evt_TextChanged()"
    '************************************************************************
    '　機能　: COMT に入力された時の処理
    '　書式　: Evt_TextChanged()
    '************************************************************************
    Public Function Evt_TextChanged() As Boolean
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then Return False
        If insPub.Jobs.ComboDispX < 0 Then Return False
        If prvReadOnly Or insPub.Systems.EditLock Then Return False
        ' A DropDown column keeps the typed text. A word search finds its word in
        ' Systems.ComboSearchWord when fncGridSet fills the list.
        If insPub.Columns(insPub.Jobs.ComboDispX).Type = ColumnType.DropDown Then
            insPub.fncCellValueSet(insPub.Jobs.ComboDispX, prvRecordLine, insPub.Jobs.ComboDispY, insPub.Controls.COMT.Text)
            insPub.Jobs.EdittingCombo = True
        End If
        Return True
    End Function
#End Region

#Region "Evt_LostFocus()"
    '************************************************************************
    '　機能　: Combo コントロールがLostFocusの時の処理
    '　書式　: Evt_LostFocus()
    '************************************************************************
    Public Function Evt_LostFocus() As Boolean
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then Return False
        If insPub.Jobs.ComboDispX < 0 Then Return False
        insPub.Controls.COMG.Visible = False
        insPub.Controls.COMT.Visible = False
        insPub.Controls.COMB.Visible = False
        insPub.Controls.COML.Visible = False
        Return True
    End Function
#End Region

    ' The code stored in the focused line, 0 when empty.
    Private Function fncCode() As Integer
        Return CInt(insPub.fncCheckNum(insPub.fncKeyToTableValue(insPub.Jobs.ComboDispX, prvlngKey, PubClass.ColumnNameType.Normal)))
    End Function

    ' The combo filter value of the focused line, 0 when empty.
    Private Function fncFilter() As Integer
        Return CInt(insPub.fncKeyToTableValue(insPub.Jobs.ComboDispX, prvlngKey, PubClass.ColumnNameType.ComboFilter))
    End Function
End Class
