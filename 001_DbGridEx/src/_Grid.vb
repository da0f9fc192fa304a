' Exposes a grid's settings and cell-level data operations over one shared PubClass state object,
' insPub, which holds colors, sizes, cursor state, GridTable, GridSource and the DataGridView.
' Property setters write into insPub, and some of them then repaint the control. Methods take a
' column name and a display line and validate both. They map the line to a GridTable record with
' fncGridLineToRecordLine, read or write that row, and after most value writes redisplay the cell
' through fncValueToControlDisp. While insPub.ErrorNo holds a code, every method (but no property)
' does nothing and returns a neutral value; a failed check stores the code that MsgDisp returns.
Imports System.ComponentModel

Public Class _Grid
    ''' <summary>
    ''' The constructor replaces this with the caller's instance, so the object created here lives
    ''' only until then and all state this class touches is the caller's PubClass.
    ''' </summary>
    Private insPub As New PubClass
    ''' <summary>
    ''' Column and Header are first built over the placeholder PubClass from the line above and then
    ''' rebuilt in the constructor, so that they share the same insPub as this class.
    ''' </summary>
    Public Column As New _Column(insPub)
    Public Header As New _Header(insPub)
    ''' <summary>
    ''' Used only to turn a failure into an error code. Each validation failure stores the value
    ''' returned by MsgDisp in insPub.ErrorNo, which blocks later method calls here until ErrorNo is
    ''' back to No_Error.
    ''' </summary>
    Private insMsg As New Message
    ''' <summary>
    ''' Every member of this class dereferences insPub, so SinsPub must be the live state object of
    ''' the grid and not Nothing.
    ''' </summary>
    Sub New(ByVal SinsPub As PubClass)

        '---------------------------------------------------------------
        '   初期処理
        '---------------------------------------------------------------
        insPub = SinsPub
        ' Field initializers run before this body, so without these two lines Column and Header
        ' would keep the placeholder PubClass and their settings would not reach the state object
        ' passed in as SinsPub.
        Column = New _Column(insPub)
        Header = New _Header(insPub)

    End Sub
    ''' <summary>
    ''' The setter repaints the control at once through DGV.Refresh. The button, multi-color,
    ''' read-only and selection color setters below store their value without calling Refresh.
    ''' </summary>
    <Description("グリッド背景の色設定")> _
    Public Property BackColor() As System.Drawing.Color
        Get
            Return (insPub.Colors.Back)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            With insPub
                .Colors.Back = Value
            End With
            insPub.Controls.DGV.Refresh()
        End Set
    End Property
    ''' <summary>
    ''' Only stored in insPub.Colors; unlike BackColor, no repaint happens here.
    ''' </summary>
    <Description("背景色の拡張モード")> _
    Public Property BackColorExtMode() As Boolean
        Get
            Return (insPub.Colors.BackColorExtMode)
        End Get
        Set(ByVal Value As Boolean)
            With insPub
                .Colors.BackColorExtMode = Value
            End With
        End Set
    End Property
    ''' <summary>
    ''' ButtonColor, ButtonHightLight and ButtonShadow each store one color into insPub.Colors and
    ''' never repaint, so the setter alone does not redraw a grid that is already shown.
    ''' </summary>
    <Description("ボタンの色")> _
    Public Property ButtonColor() As System.Drawing.Color
        Get
            Return (insPub.Colors.ButtonFace)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            insPub.Colors.ButtonFace = Value
        End Set
    End Property
    <Description("ボタンの側面色")> _
    Public Property ButtonHightLight() As System.Drawing.Color
        Get
            Return (insPub.Colors.ButtonHightLight)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            insPub.Colors.ButtonHightLight = Value
        End Set
    End Property
    <Description("ボタンの側面色")> _
    Public Property ButtonShadow() As System.Drawing.Color
        Get
            Return (insPub.Colors.ButtonShadow)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            insPub.Colors.ButtonShadow = Value
        End Set
    End Property
    ''' <summary>
    ''' Kept as a flag in insPub.Systems; within this class only the getter reads it back.
    ''' </summary>
    <Description("DropDownListの表示指定")> _
    Public Property ComboClickToDropDown() As Boolean
        Get
            Return (insPub.Systems.ComboClickToDropDown)
        End Get
        Set(ByVal Value As Boolean)
            insPub.Systems.ComboClickToDropDown = Value
        End Set
    End Property
    ''' <summary>
    ''' Counts the display rows of the DataGridView, not GridTable records. The methods below
    ''' convert between the two with fncGridLineToRecordLine and fncRecordLineToGridLine, so a
    ''' display line and a record index are different numbers and must not be mixed.
    ''' </summary>
    <Description("表示行数")> _
    Public ReadOnly Property Count() As Integer
        Get
            Return (insPub.Controls.DGV.RowCount)
        End Get
    End Property
    ''' <summary>
    ''' Reads the control's current cell directly, so a current cell must exist. Unlike the Cell and
    ''' Current methods further down, it does not update insPub.Cursors.
    ''' </summary>
    <Description("カーソルがあるグリッドの行番号")> _
    Public ReadOnly Property CurrentCellRowIndex() As Integer
        Get
            Return (insPub.Controls.DGV.CurrentCell.RowIndex)
        End Get
    End Property
    ''' <summary>
    ''' The caller's text is kept unchanged in GridFilter, while GridSource gets it prefixed by the
    ''' edit-state condition EditField &gt;= 0, which stays in force under every filter. With Value
    ''' "Code = 3" the filter becomes EditField followed by "&gt;= 0 and Code = 3". With "", or with
    ''' Nothing, which VB compares equal to "", only the edit-state condition remains. The field
    ''' name is joined with no space, so it must form a valid column expression on its own.
    ''' </summary>
    <Description("フィルターの設定")> _
    Public WriteOnly Property Filter() As String
        Set(ByVal Value As String)
            insPub.DataSets.GridFilter = Value
            If Value = "" Then
                insPub.DataSets.GridSource.Filter = insPub.Systems.EditField + ">= 0"
            Else
                insPub.DataSets.GridSource.Filter = insPub.Systems.EditField + ">= 0 and " + Value
            End If
        End Set
    End Property
    <Description("フォーカス時の背景色")> _
    Public Property FocusBackColor() As System.Drawing.Color
        Get
            Return (insPub.Colors.FocusBackColor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            insPub.Colors.FocusBackColor = Value
        End Set
    End Property
    <Description("フォーカス時の文字選択状態")> _
    Public Property FocusToSelectAll() As Boolean
        Get
            Return (insPub.Systems.FocusToSelectAll)
        End Get
        Set(ByVal Value As Boolean)
            insPub.Systems.FocusToSelectAll = Value
        End Set
    End Property
    ''' <summary>
    ''' The value round-trips only as a font name and a size held in insPub.Fonts. Neither accessor
    ''' repaints the control.
    ''' </summary>
    <Description("文字フォント")> _
    Public Property Font() As System.Drawing.Font
        Get
            ' Each read builds a new Font from the stored name and size, so two reads give two
            ' distinct objects, and style such as bold is not carried over.
            Return (New System.Drawing.Font(insPub.Fonts.FontName, insPub.Fonts.FontSize))
        End Get
        Set(ByVal value As System.Drawing.Font)
            ' Only Name and Size are copied. Passing Nothing fails at value.Name before anything
            ' is stored.
            insPub.Fonts.FontName = value.Name
            insPub.Fonts.FontSize = value.Size
        End Set
    End Property
    ''' <summary>
    ''' FontColor and ForeColor both read and write Colors.Fore, so either name changes the same
    ''' setting, and both setters repaint.
    ''' </summary>
    <Description("グリッド文字の色設定")> _
    Public Property FontColor() As System.Drawing.Color
        Get
            Return (insPub.Colors.Fore)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            With insPub
                .Colors.Fore = Value
            End With
            insPub.Controls.DGV.Refresh()
        End Set
    End Property
    <Description("グリッド文字の色設定")> _
    Public Property ForeColor() As System.Drawing.Color
        Get
            Return (insPub.Colors.Fore)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            With insPub
                .Colors.Fore = Value
            End With
            insPub.Controls.DGV.Refresh()
        End Set
    End Property
    ''' <summary>
    ''' Color for numeric values below zero. It repaints at once, like the other text color setters.
    ''' </summary>
    <Description("グリッド文字の色設定（数値がマイナスの場合）")> _
Public Property ForeMinusColor() As System.Drawing.Color
        Get
            Return (insPub.Colors.ForeMinus)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            With insPub
                .Colors.ForeMinus = Value
            End With
            insPub.Controls.DGV.Refresh()
        End Set
    End Property
    ''' <summary>
    ''' True only when the grid has rows, no column to the right of Cursors.FocusX is in EditMode or
    ''' ReadOnlyMode, and Cursors.FocusY is the last display row. It relies on the cached FocusX and
    ''' FocusY rather than the control's current cell, so those must be up to date. Example:
    ''' ColumnCount 5, FocusX 2, 8 rows, FocusY 7. Columns 3 and 4 are checked; if neither is
    ''' editable or read-only the result is True, and if column 4 is EditMode it is False.
    ''' </summary>
    <Description("現在のＣｅｌｌが最終行の行末")> _
    Public ReadOnly Property IsLastCell() As Boolean
        Get
            Dim X As Integer
            Dim DispFlg As Boolean = True '画面上の入力可能カラム分の処理
            ' An empty grid has no last cell, so False is returned before FocusX or FocusY is
            ' used.
            If insPub.Controls.DGV.RowCount = 0 Then '表示行数が０か？
                DispFlg = False
                Return (DispFlg)
            End If
            ' When FocusX is already the last column the range is empty (for example 5 To 4), and
            ' only the row test decides. Columns with any other EditType are passed over, so they
            ' do not stop the cell from being treated as the last one.
            For X = insPub.Cursors.FocusX + 1 To insPub.Systems.ColumnCount - 1
                If (insPub.Columns(X).EditType = CellEdit.EditMode) Or _
                            (insPub.Columns(X).EditType = CellEdit.ReadOnlyMode) Then
                    '編集行かReadOnly行か？
                    DispFlg = False
                    Exit For
                End If
            Next
            If DispFlg = True Then
                ' Reached only when no later column qualified; any focus row other than RowCount -
                ' 1 still gives False.
                If (insPub.Controls.DGV.RowCount - 1) <> insPub.Cursors.FocusY Then
                    '表示の最終行か？
                    DispFlg = False
                End If
            End If
            Return (DispFlg)
        End Get
    End Property
    ''' <summary>
    ''' Changing the line count calls fncHeightSet to recompute the positions of each line.
    ''' LineHeight checks its LineNo against this value, so set LineMax before assigning individual
    ''' line heights.
    ''' </summary>
    <Description("行数の設定")> _
    Public Property LineMax() As Integer
        Get
            Return (insPub.Sizes.Line)
        End Get
        Set(ByVal Value As Integer)
            insPub.Sizes.Line = Value
            insPub.fncHeightSet()
        End Set
    End Property
    <Description("行着色の背景色")> _
    Public Property MultiBackColor() As System.Drawing.Color
        Get
            Return (insPub.Colors.MultiBack)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            insPub.Colors.MultiBack = Value
        End Set
    End Property
    ''' <summary>
    ''' MultiColorMode works together with MultiBackColor and MultiFontColor. None of these three
    ''' setters repaints.
    ''' </summary>
    <Description("行着色の設定")> _
    Public Property MultiColorMode() As RowMultiColor
        Get
            Return (insPub.Colors.MultiMode)
        End Get
        Set(ByVal Value As RowMultiColor)
            insPub.Colors.MultiMode = Value
        End Set
    End Property
    <Description("行着色の文字色")> _
Public Property MultiFontColor() As System.Drawing.Color
        Get
            Return (insPub.Colors.MultiFont)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            insPub.Colors.MultiFont = Value
        End Set
    End Property
    ''' <summary>
    ''' ReadOnlyBackColor and ReadOnlyFocus are only stored in insPub; neither setter touches the
    ''' control.
    ''' </summary>
    <Description("ReadOnly時の背景色")> _
Public Property ReadOnlyBackColor() As System.Drawing.Color
        Get
            Return (insPub.Colors.ReadOnlyBackColor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            insPub.Colors.ReadOnlyBackColor = Value
        End Set
    End Property
    <Description("ReadOnly時の表示状態")> _
    Public Property ReadOnlyFocus() As Boolean
        Get
            Return (insPub.Systems.ReadOnlyFocus)
        End Get
        Set(ByVal Value As Boolean)
            insPub.Systems.ReadOnlyFocus = Value
        End Set
    End Property
    ''' <summary>
    ''' Uses the same recompute as LineMax through fncHeightSet, but is followed by Refresh so that
    ''' the new height is drawn at once.
    ''' </summary>
    <Description("行の高さ設定")> _
    Public Property RowHeight() As Integer
        Get
            Return (insPub.Heights.RowHeight)
        End Get
        Set(ByVal Value As Integer)
            insPub.Heights.RowHeight = Value
            insPub.fncHeightSet()                       '行毎の座標再設定
            insPub.Controls.DGV.Refresh()               '表示の再表示
        End Set
    End Property
    ''' <summary>
    ''' The value is stored first and then read back from insPub.Systems to choose the control
    ''' setting. HorizontalOff keeps only the vertical bar and VerticalOff keeps only the horizontal
    ''' bar; any other value shows both.
    ''' </summary>
    <Description("スクロールバーの表示設定")> _
    Public Property ScrollBarDisp() As ScrollBarType
        Get
            Return (insPub.Systems.SclollBar)
        End Get
        Set(ByVal Value As ScrollBarType)
            insPub.Systems.SclollBar = Value
            If insPub.Systems.SclollBar = ScrollBarType.HorizontalOff Then
                insPub.Controls.DGV.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
            ElseIf insPub.Systems.SclollBar = ScrollBarType.VerticalOff Then
                insPub.Controls.DGV.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal
            Else
                insPub.Controls.DGV.ScrollBars = System.Windows.Forms.ScrollBars.Both
            End If
        End Set
    End Property
    ''' <summary>
    ''' SelectLineBackColor and SelectLineForeColor supply the colors, and SelectLineColor switches
    ''' their use on. None of the three setters repaints.
    ''' </summary>
    <Description("選択行の背景色設定")> _
Public Property SelectLineBackColor() As System.Drawing.Color
        Get
            Return (insPub.Colors.HighlightLineBack)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            insPub.Colors.HighlightLineBack = Value
        End Set
    End Property
    <Description("選択行用の背景色と文字色を使用する")> _
    Public Property SelectLineColor() As Boolean
        Get
            Return (insPub.Colors.HighlightLine)
        End Get
        Set(ByVal Value As Boolean)
            insPub.Colors.HighlightLine = Value
        End Set
    End Property
    <Description("選択行の文字色設定")> _
Public Property SelectLineForeColor() As System.Drawing.Color
        Get
            Return (insPub.Colors.HighlightLineFont)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            insPub.Colors.HighlightLineFont = Value
        End Set
    End Property
    ''' <summary>
    ''' The string is kept in GridSort as well as applied to GridSource because ValueChange applies
    ''' GridSort again after swapping values. A sort put on GridSource without this property is
    ''' replaced at that point.
    ''' </summary>
    <Description("ソートの設定")> _
    Public Property Sort() As String
        Get
            Return insPub.DataSets.GridSort
        End Get
        Set(ByVal value As String)
            insPub.DataSets.GridSort = value
            insPub.DataSets.GridSource.Sort = insPub.DataSets.GridSort
        End Set
    End Property

    ''' <summary>
    ''' Per-cell colors are not set on the control. The color goes, as an HTML color string, into
    ''' the GridTable column named by the column's ColorColumnNameBack, in the row of the record
    ''' behind the display line. The checks run in order (pending error, column name, line range),
    ''' and the first failure returns False. Omitting ColorValue passes Color.Empty, which ToHtml
    ''' turns into an empty string and so clears the color. Color.Red is stored as "Red" and
    ''' Color.FromArgb(255, 0, 128) as "#FF0080".
    ''' </summary>
    Public Function CellBackColor(ByVal ColumnName As String, ByVal GridLine As Integer, Optional ByVal ColorValue As System.Drawing.Color = Nothing) As Boolean

        '--------------------------------------------------------------------------------------
        ' 機能      : CellBackColor
        '               グリッド行でカラムの背景色を設定する
        ' 返り値    : TRUE
        '--------------------------------------------------------------------------------------
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return (False)
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        Dim Column As Integer
        Dim Record As Integer
        Dim ColorColumn As String
        ' Every lookup in this class passes False here; a negative result means the name is not a
        ' grid column.
        Column = insPub.fncColumnNameToNo(ColumnName, False)
        If Column < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.CellBackColor", ColumnName, 0)
            Return (False)
        End If
        If (0 <= GridLine) And (GridLine < insPub.Controls.DGV.RowCount) Then

        Else
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Grid_RangeOver, _
                                    "Grid.CellBackColor", "", GridLine)
            Return (False)
        End If
        ' From here on the record index is used, since a display line and a GridTable row index
        ' can differ. The write below targets GridTable.Rows(Record).
        Record = insPub.fncGridLineToRecordLine(GridLine)
        ColorColumn = insPub.Columns(Column).ColorColumnNameBack
        If IsDBNull(ColorValue) Then
            insPub.DataSets.GridTable.Rows.Item(Record)(ColorColumn) = ""
        Else
            If IsNothing(ColorValue) Then
                insPub.DataSets.GridTable.Rows.Item(Record)(ColorColumn) = ""
            Else
                insPub.DataSets.GridTable.Rows.Item(Record)(ColorColumn) = System.Drawing.ColorTranslator.ToHtml(ColorValue)
            End If
        End If
        Return (True)
    End Function

    ''' <summary>
    ''' Same steps as CellBackColor, but the text color goes into the column named by
    ''' ColorColumnNameFore. An omitted color again becomes an empty string through ToHtml.
    ''' </summary>
    Public Function CellForeColor(ByVal ColumnName As String, ByVal GridLine As Integer, Optional ByVal ColorValue As System.Drawing.Color = Nothing) As Boolean

        '--------------------------------------------------------------------------------------
        ' 機能      : CellForeColor
        '               グリッド行でカラムの文字色を設定する
        ' 返り値    : TRUE
        '--------------------------------------------------------------------------------------
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return (False)
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        Dim Column As Integer
        Dim Record As Integer
        Dim ColorColumn As String
        Column = insPub.fncColumnNameToNo(ColumnName, False)
        If Column < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.CellForeColor", ColumnName, 0)
            Return (False)
        End If
        If (0 <= GridLine) And (GridLine < insPub.Controls.DGV.RowCount) Then

        Else
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Grid_RangeOver, _
                                    "Grid.CellForeColor", "", GridLine)
            Return (False)
        End If
        Record = insPub.fncGridLineToRecordLine(GridLine)
        ColorColumn = insPub.Columns(Column).ColorColumnNameFore
        If IsDBNull(ColorValue) Then
            insPub.DataSets.GridTable.Rows.Item(Record)(ColorColumn) = ""
        Else
            If IsNothing(ColorValue) Then
                insPub.DataSets.GridTable.Rows.Item(Record)(ColorColumn) = ""
            Else
                insPub.DataSets.GridTable.Rows.Item(Record)(ColorColumn) = System.Drawing.ColorTranslator.ToHtml(ColorValue)
            End If
        End If

        Return (True)
    End Function

    ''' <summary>
    ''' Validates like the color setters, then hands the column index and display line to
    ''' fncCellMove. Unlike MoveRecordNo it does not check the column's EditType, so any valid
    ''' column name is passed on.
    ''' </summary>
    Public Function CellMove(ByVal ColumnName As String, ByVal GridLine As Integer) As Boolean

        '--------------------------------------------------------------------------------------
        ' 機能      : CellMove
        '               セルの移動・選択
        ' 返り値    : True 
        '--------------------------------------------------------------------------------------
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return (False)
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        Dim Column As Integer

        Column = insPub.fncColumnNameToNo(ColumnName, False)
        If Column < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.CellMove", ColumnName, 0)
            Return (False)
        End If
        If (0 <= GridLine) And (GridLine < insPub.Controls.DGV.RowCount) Then

        Else
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Grid_RangeOver, _
                                    "Grid.CellMove", "", GridLine)
            Return (False)
        End If
        insPub.fncCellMove(Column, GridLine)
        Return (True)
    End Function

    ''' <summary>
    ''' Walks the fncGetGridRecordNo() entries of the Jobs arrays in index order: Grid_RecordNo(I)
    ''' gives the GridTable row and Grid_GridNo(I) the display line reported for it. The first row
    ''' whose cell is DBNull or whose text is empty after Trim gives the result, and with no match
    ''' or no entries the result is -1. Example: values "A", "  " and DBNull at entries 0 to 2
    ''' return Grid_GridNo(1).
    ''' </summary>
    Public Function CheckChar(ByVal ColumnName As String) As Integer

        '--------------------------------------------------------------------------------------
        ' 機能      : CheckChar
        '               文字列がNULLの行を検索し、検出した場合その画面行番号を返します
        ' 返り値    : 呼び出し元に返す値
        '--------------------------------------------------------------------------------------
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return (-1)
        End If
        Dim I As Integer
        Dim Record As Integer
        Dim Rtn As Integer = -1
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        If insPub.fncColumnNameToNo(ColumnName, False) < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.CheckChar", ColumnName, 0)
            Return (-1)
        End If
        ' The upper bound is evaluated once before the first pass, so fncGetGridRecordNo runs
        ' before any Grid_RecordNo read.
        For I = 0 To insPub.fncGetGridRecordNo() - 1
            Record = insPub.Jobs.Grid_RecordNo(I)
            If IsDBNull(insPub.DataSets.GridTable.Rows(Record)(ColumnName)) Then
                Rtn = insPub.Jobs.Grid_GridNo(I)
                Exit For
            Else
                ' CStr also converts numbers and dates, so only text that trims to nothing counts.
                ' A numeric 0 becomes "0" and is not reported.
                If "" = Trim(CStr(insPub.DataSets.GridTable.Rows(Record)(ColumnName))) Then
                    Rtn = insPub.Jobs.Grid_GridNo(I)
                    Exit For
                End If
            End If
        Next
        Return (Rtn)
    End Function

    ''' <summary>
    ''' Reports the first listed row whose cell is DBNull, does not parse as a date, or equals
    ''' DateTime.MinValue exactly. The equality is exact, so a value on that first day that also
    ''' carries a time of day is not reported here. IsNull and IsDay, by contrast, treat anything
    ''' before the second day of year 1 as empty.
    ''' </summary>
    Public Function CheckDate(ByVal ColumnName As String) As Integer

        '--------------------------------------------------------------------------------------
        ' 機能      : CheckDate
        '               日付がNULLの行を検索し、検出した場合その画面行番号を返します
        ' 返り値    : 画面行番号（該当なしの場合 -1）
        '--------------------------------------------------------------------------------------
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return (-1)
        End If
        Dim I As Integer
        Dim Record As Integer
        Dim Rtn As Integer = -1
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        If insPub.fncColumnNameToNo(ColumnName, False) < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Record.CheckDate", ColumnName, 0)
            Return (-1)
        End If
        For I = 0 To insPub.fncGetGridRecordNo() - 1
            Record = insPub.Jobs.Grid_RecordNo(I)
            If IsDBNull(insPub.DataSets.GridTable.Rows(Record)(ColumnName)) Then
                Rtn = insPub.Jobs.Grid_GridNo(I)
                Exit For
            ElseIf Not IsDate(insPub.DataSets.GridTable.Rows(Record)(ColumnName)) Then
                Rtn = insPub.Jobs.Grid_GridNo(I)
                Exit For
            ElseIf CDate(insPub.DataSets.GridTable.Rows(Record)(ColumnName)) = CDate("0001/01/01") Then
                Rtn = insPub.Jobs.Grid_GridNo(I)
                Exit For
            End If
        Next
        Return (Rtn)
    End Function

    Public Function CheckDuplicate(ByVal ColumnName As String) As Integer

        '--------------------------------------------------------------------------------------
        ' 機能      : CheckDuplicate
        '               重複している行を検索し、検出した場合その画面行番号を返します
        ' 返り値    : 画面行番号（該当なしの場合 -1）
        '--------------------------------------------------------------------------------------
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return (-1)
        End If
        Dim I As Integer
        Dim J As Integer
        Dim Record1 As Integer
        Dim Record2 As Integer
        Dim Temp As Long
        Dim Rtn As Integer = -1
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        If insPub.fncColumnNameToNo(ColumnName, False) < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Record.CheckDuplicate", ColumnName, 0)
            Return (-1)
        End If
        ' Counted once and reused by both loops, so the inner range always matches the outer one.
        Dim RecordCount As Integer = insPub.fncGetGridRecordNo()
        For I = 0 To RecordCount - 1
            Record1 = insPub.Jobs.Grid_RecordNo(I)
            If Not IsDBNull(insPub.DataSets.GridTable.Rows(Record1)(ColumnName)) Then
                Temp = CLng(insPub.DataSets.GridTable.Rows(Record1)(ColumnName))
                For J = I + 1 To RecordCount - 1 'Ｉ＋１行目から最終行まで
                    Record2 = insPub.Jobs.Grid_RecordNo(J)
                    If Not IsDBNull(insPub.DataSets.GridTable.Rows(Record2)(ColumnName)) Then
                        If Temp = CLng(insPub.DataSets.GridTable.Rows(Record2)(ColumnName)) Then
                            Rtn = insPub.Jobs.Grid_GridNo(J)
                            ' GoTo leaves both loops at once; Exit For would end only the inner
                            ' loop, and the outer loop would keep searching.
                            GoTo DuplicateEND
                        End If
                    End If
                Next
            End If
        Next
DuplicateEND:
        Return (Rtn)
    End Function

    ''' <summary>
    ''' Only DBNull counts here. An empty string, a zero or the minimum date is not reported; those
    ''' cases are what CheckChar, CheckZero and CheckDate add.
    ''' </summary>
    Public Function CheckNull(ByVal ColumnName As String) As Integer

        '--------------------------------------------------------------------------------------
        ' 機能      : CheckNull
        '               IsDBNullの行を検索し、検出した場合その画面行番号を返します
        ' 返り値    : 画面行番号（該当なしの場合 -1）
        '--------------------------------------------------------------------------------------
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return (-1)
        End If
        Dim I As Integer
        Dim Record As Integer
        Dim Rtn As Integer = -1
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        If insPub.fncColumnNameToNo(ColumnName, False) < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Record.CheckNull", ColumnName, 0)
            Return (-1)
        End If
        For I = 0 To insPub.fncGetGridRecordNo() - 1
            Record = insPub.Jobs.Grid_RecordNo(I)
            If IsDBNull(insPub.DataSets.GridTable.Rows(Record)(ColumnName)) Then
                Rtn = insPub.Jobs.Grid_GridNo(I)
                Exit For
            End If
        Next
        Return (Rtn)
    End Function

    ''' <summary>
    ''' Reports the first listed row that is DBNull or whose value is zero after CDec, so 0, "0" and
    ''' "0.00" all match. A value that CDec cannot convert raises an exception.
    ''' </summary>
    Public Function CheckZero(ByVal ColumnName As String) As Integer

        '--------------------------------------------------------------------------------------
        ' 機能      : CheckZero
        '               数値の0がNULLの行を検索し、検出した場合その画面行番号を返します
        ' 返り値    : 画面行番号（該当なしの場合 -1）
        '--------------------------------------------------------------------------------------
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return (-1)
        End If
        Dim I As Integer
        Dim Record As Integer
        Dim Rtn As Integer = -1
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        If insPub.fncColumnNameToNo(ColumnName, False) < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Record.CheckZero", ColumnName, 0)
            Return (-1)
        End If
        For I = 0 To insPub.fncGetGridRecordNo() - 1
            Record = insPub.Jobs.Grid_RecordNo(I)
            If IsDBNull(insPub.DataSets.GridTable.Rows(Record)(ColumnName)) Then
                Rtn = insPub.Jobs.Grid_GridNo(I)
                Exit For
            ElseIf 0 = CDec(insPub.DataSets.GridTable.Rows(Record)(ColumnName)) Then
                Rtn = insPub.Jobs.Grid_GridNo(I)
                Exit For
            End If
        Next
        Return (Rtn)
    End Function

    ''' <summary>
    ''' Reads, and optionally writes, the integer filter value kept for a combo cell in the
    ''' GridTable column named by ComboFilterColumnName. Only DropDown and DropDownList columns are
    ''' accepted; any other type fails with Combo_NotDropDown and returns 0. After a write,
    ''' fncValueToControlDisp is called so the shown cell follows the new value.
    ''' </summary>
    Public Function ComboFilter(ByVal ColumnName As String, ByVal GridLine As Integer, Optional ByVal SetValue As Integer? = Nothing) As Integer

        '--------------------------------------------------------------------------------------
        ' 機能      : ComboFilter
        '             Combo行コントロールのフィルター列データ の取得・設定　
        ' 返り値    : フィルター値
        '--------------------------------------------------------------------------------------
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return (0)
        End If
        Dim Rtn As Integer = 0
        Dim Column As Integer
        Dim Record As Integer
        Dim FilterColumn As String
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        Column = insPub.fncColumnNameToNo(ColumnName, False)
        If Column < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.ComboFilter", ColumnName, 0)
            Return (Rtn)
        Else
            ' The empty Then branch is the accepted case: a DropDown or DropDownList column falls
            ' through to the line check.
            If insPub.Columns(Column).Type = ColumnType.DropDown Or _
                                insPub.Columns(Column).Type = ColumnType.DropDownList Then
            Else
                insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Combo_NotDropDown, "Grid.ComboFilter", _
                                                ColumnName, 0)
                Return (0)
            End If
        End If
        If (0 <= GridLine) And (GridLine < insPub.Controls.DGV.RowCount) Then

        Else
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Grid_RangeOver, _
                                    "Grid.ComboFilter", "", GridLine)
            Return (0)
        End If
        Record = insPub.fncGridLineToRecordLine(GridLine)

        FilterColumn = insPub.Columns(Column).ComboFilterColumnName
        ' Read before the write, so the caller gets the previous value. A DBNull filter, on a record
        ' added without AddFilter, reads as 0.
        If IsDBNull(insPub.DataSets.GridTable.Rows.Item(Record)(FilterColumn)) Then
            Rtn = 0
        Else
            Rtn = insPub.DataSets.GridTable.Rows.Item(Record)(FilterColumn)
        End If

        ' A Nullable with no value boxes to Nothing, so omitting SetValue makes this a pure read.
        ' SetValue 0 has a value and is written.
        If Not IsNothing(SetValue) Then
            '値が設定されているか？
            insPub.DataSets.GridTable.Rows.Item(Record)(FilterColumn) = SetValue
            insPub.fncValueToControlDisp(Column, Record, "", SetValue)
        End If
        Return (Rtn)
    End Function

    ''' <summary>
    ''' Same checks and the same read-then-write order as ComboFilter, on the column named by
    ''' ComboOptionColumnName, returning the previous value with DBNull read as 0. Unlike
    ''' ComboFilter it does not call fncValueToControlDisp after writing, so only GridTable changes.
    ''' </summary>
    Public Function ComboOption(ByVal ColumnName As String, ByVal GridLine As Integer, Optional ByVal SetValue As Integer? = Nothing) As Integer

        '--------------------------------------------------------------------------------------
        ' 機能      : ComboOption
        '             Combo行のオプション列データ の取得・設定　
        ' 返り値    : オプション値
        '--------------------------------------------------------------------------------------
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return (0)
        End If
        Dim Rtn As Integer = 0
        Dim Column As Integer
        Dim Record As Integer
        Dim OptionColumn As String
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        Column = insPub.fncColumnNameToNo(ColumnName, False)
        If Column < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.ComboOption", ColumnName, 0)
            Return (Rtn)
        Else
            If insPub.Columns(Column).Type = ColumnType.DropDown Or _
                                insPub.Columns(Column).Type = ColumnType.DropDownList Then
            Else
                insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Combo_NotDropDown, "Grid.ComboOption", _
                                                ColumnName, 0)
                Return (0)
            End If
        End If
        If (0 <= GridLine) And (GridLine < insPub.Controls.DGV.RowCount) Then

        Else
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Grid_RangeOver, _
                                    "Grid.ComboOption", "", GridLine)
            Return (0)
        End If
        Record = insPub.fncGridLineToRecordLine(GridLine)
        OptionColumn = insPub.Columns(Column).ComboOptionColumnName
        If IsDBNull(insPub.DataSets.GridTable.Rows.Item(Record)(OptionColumn)) Then
            Rtn = 0
        Else
            Rtn = insPub.DataSets.GridTable.Rows.Item(Record)(OptionColumn)
        End If
        If Not IsNothing(SetValue) Then
            '値が設定されているか？
            insPub.DataSets.GridTable.Rows.Item(Record)(OptionColumn) = SetValue
        End If
        Return (Rtn)
    End Function

    ''' <summary>
    ''' FindValue is first converted according to the find column's type. GridTable is then scanned
    ''' in record order, not display order, skipping rows whose edit state is Deleted or
    ''' DeletedNewLine. The first match that maps to a display line moves the cursor there, in
    ''' MoveColumn, via fncCellMove. True is returned whether or not any row matched, so the result
    ''' does not tell a hit from a miss.
    ''' </summary>
    Public Function FindMove(ByVal FindColumn As String, ByVal FindValue As Object, ByVal MoveColumn As String) As Boolean

        '--------------------------------------------------------------------------------------
        ' 機能      : FindMove
        '               該当するコントロールを選択する
        ' 返り値    : True
        '--------------------------------------------------------------------------------------
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return (False)
        End If
        Dim sw As Integer
        Dim SwNot As Integer
        Dim SwLine As LineEditMode
        Dim Column1 As Integer
        Dim Column2 As Integer

        '文字列型変数
        Dim CompString As String = ""
        '数値型
        Dim CompDecimal As System.Decimal
        '日付型
        Dim CompDate As System.DateTime
        Dim CompDatetime As System.DateTime
        Dim CompLong As Long
        Dim CompBoolean As Boolean
        '検索対象カラムの属性での展開
        Column1 = insPub.fncColumnNameToNo(FindColumn, False)
        If Column1 < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.FindMove", FindColumn, 0)
            Return (False)
        End If
        Column2 = insPub.fncColumnNameToNo(MoveColumn, False)
        If Column2 < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.FindMove", MoveColumn, 0)
            Return (False)
        End If

        ' Text-like types are trimmed, so " A01 " finds "A01". DropDownList and LongType are
        ' compared as Long, DropDown as text. A FindValue that cannot be converted throws before
        ' any row is read. A column type with no Case here leaves every comparison variable at its
        ' default, and the second Select matches nothing.
        Select Case insPub.Columns(Column1).Type
            Case ColumnType.ButtonType
                CompString = Trim(CStr(FindValue))
            Case ColumnType.CheckBoxType
                CompBoolean = CBool(FindValue)
            Case ColumnType.DateTimeType
                CompDatetime = CDate(FindValue)
            Case ColumnType.DateType
                CompDate = CDate(FindValue)
            Case ColumnType.DecimalType
                CompDecimal = CDec(FindValue)
            Case ColumnType.DropDown
                CompString = Trim(CStr(FindValue))
            Case ColumnType.DropDownList
                CompLong = CLng(FindValue)
            Case ColumnType.LongType
                CompLong = CLng(FindValue)
            Case ColumnType.StringType
                CompString = Trim(CStr(FindValue))
            Case ColumnType.PostNoType
                CompString = Trim(CStr(FindValue))
            Case ColumnType.TelNoType
                CompString = Trim(CStr(FindValue))
        End Select
        '値を基にした名前検索、順序検索
        For sw = 0 To insPub.DataSets.GridTable.Rows.Count - 1
            ' The edit state comes from the column named by Systems.EditField, the same field that
            ' Delete writes and the Filter property tests.
            SwLine = CType(insPub.DataSets.GridTable.Rows.Item(sw).Item(insPub.Systems.EditField), LineEditMode)
            If (SwLine = LineEditMode.Deleted) Or _
                (SwLine = LineEditMode.DeletedNewLine) Then
            Else
                Select Case insPub.Columns(Column1).Type
                    Case ColumnType.ButtonType

                        If CompString = Trim(CStr(insPub.DataSets.GridTable.Rows.Item(sw).Item(FindColumn))) Then
                            ' A negative display line means the record is not shown; the scan goes
                            ' on with the next record instead of stopping.
                            SwNot = insPub.fncRecordLineToGridLine(sw)
                            If 0 <= SwNot Then
                                insPub.fncCellMove(Column2, SwNot)
                                GoTo FINDEND
                            End If
                        End If
                    Case ColumnType.CheckBoxType
                        If CompBoolean = CBool(insPub.DataSets.GridTable.Rows.Item(sw).Item(FindColumn)) Then
                            SwNot = insPub.fncRecordLineToGridLine(sw)
                            If 0 <= SwNot Then
                                insPub.fncCellMove(Column2, SwNot)
                                GoTo FINDEND
                            End If
                        End If
                    Case ColumnType.DateTimeType
                        If CompDatetime = CDate(insPub.DataSets.GridTable.Rows.Item(sw).Item(FindColumn)) Then
                            SwNot = insPub.fncRecordLineToGridLine(sw)
                            If 0 <= SwNot Then
                                insPub.fncCellMove(Column2, SwNot)
                                GoTo FINDEND
                            End If
                        End If
                    Case ColumnType.DateType
                        If CompDate = CDate(insPub.DataSets.GridTable.Rows.Item(sw).Item(FindColumn)) Then
                            SwNot = insPub.fncRecordLineToGridLine(sw)
                            If 0 <= SwNot Then
                                insPub.fncCellMove(Column2, SwNot)
                                GoTo FINDEND
                            End If
                        End If
                    Case ColumnType.DecimalType
                        If CompDecimal = CDec(insPub.DataSets.GridTable.Rows.Item(sw).Item(FindColumn)) Then
                            SwNot = insPub.fncRecordLineToGridLine(sw)
                            If 0 <= SwNot Then
                                insPub.fncCellMove(Column2, SwNot)
                                GoTo FINDEND
                            End If
                        End If
                    Case ColumnType.DropDown
                        If CompString = Trim(CStr(insPub.DataSets.GridTable.Rows.Item(sw).Item(FindColumn))) Then
                            SwNot = insPub.fncRecordLineToGridLine(sw)
                            If 0 <= SwNot Then
                                insPub.fncCellMove(Column2, SwNot)
                                GoTo FINDEND
                            End If
                        End If
                    Case ColumnType.DropDownList
                        If CompLong = CLng(insPub.DataSets.GridTable.Rows.Item(sw).Item(FindColumn)) Then
                            SwNot = insPub.fncRecordLineToGridLine(sw)
                            If 0 <= SwNot Then
                                insPub.fncCellMove(Column2, SwNot)
                                GoTo FINDEND
                            End If
                        End If
                    Case ColumnType.LongType
                        If CompLong = CLng(insPub.DataSets.GridTable.Rows.Item(sw).Item(FindColumn)) Then
                            SwNot = insPub.fncRecordLineToGridLine(sw)
                            If 0 <= SwNot Then
                                insPub.fncCellMove(Column2, SwNot)
                                GoTo FINDEND
                            End If
                        End If
                    Case ColumnType.StringType
                        If CompString = Trim(CStr(insPub.DataSets.GridTable.Rows.Item(sw).Item(FindColumn))) Then
                            SwNot = insPub.fncRecordLineToGridLine(sw)
                            If 0 <= SwNot Then
                                insPub.fncCellMove(Column2, SwNot)
                                GoTo FINDEND
                            End If
                        End If
                    Case ColumnType.PostNoType
                        If CompString = Trim(CStr(insPub.DataSets.GridTable.Rows.Item(sw).Item(FindColumn))) Then
                            SwNot = insPub.fncRecordLineToGridLine(sw)
                            If 0 <= SwNot Then
                                insPub.fncCellMove(Column2, SwNot)
                                GoTo FINDEND
                            End If
                        End If
                    Case ColumnType.TelNoType
                        If CompString = Trim(CStr(insPub.DataSets.GridTable.Rows.Item(sw).Item(FindColumn))) Then
                            SwNot = insPub.fncRecordLineToGridLine(sw)
                            If 0 <= SwNot Then
                                insPub.fncCellMove(Column2, SwNot)
                                GoTo FINDEND
                            End If
                        End If
                End Select
            End If
        Next
FINDEND:
        Return (True)
    End Function

    ''' <summary>
    ''' Unlike the other methods, it neither checks the range of GridNo nor resets ErrorNo, so the
    ''' result comes straight from fncGridLineToRecordLine for any input. A pending error returns 0,
    ''' which is also a valid record index.
    ''' </summary>
    Public Function GetRecordNo(GridNo As Integer) As Integer

        '--------------------------------------------------------------------------------------
        ' 機能      : GetRecordNo
        '              表示番号からレコード番号へ変換する
        ' 返り値    : レコード番号
        '--------------------------------------------------------------------------------------
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return (0)
        End If
        Dim Record As Integer
        Record = insPub.fncGridLineToRecordLine(GridNo)
        Return (Record)
    End Function

    ''' <summary>
    ''' True only when the cell is not DBNull and its text parses as a date. For DateTimeType and
    ''' DateType columns, a value before the second day of year 1 is also rejected, so the minimum
    ''' date counts as no date with or without a time. For any other column type, any text that
    ''' parses as a date passes.
    ''' </summary>
    Public Function IsDay(ByVal ColumnName As String, ByVal GridLineNo As Integer) As Boolean

        '--------------------------------------------------------------------------------------
        ' 機能      : IsDay
        '               指定された場所が日付としてあるか否かを返すメソッドです。
        ' 返り値    : True,False
        '--------------------------------------------------------------------------------------

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return (False)
        End If
        Dim Rtn As Boolean = False
        Dim Column As Integer
        Dim Record As Integer
        Column = insPub.fncColumnNameToNo(ColumnName, False)
        If Column < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.IsDay", ColumnName, 0)
            Return (False)
        End If
        ' The range test is written the other way round from CellMove's, but it accepts the same
        ' lines, 0 through RowCount - 1.
        If (GridLineNo < 0) Or (GridLineNo >= insPub.Controls.DGV.RowCount) Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Grid_RangeOver, "Grid.IsDay", "", GridLineNo)
            Return (Rtn)
        End If
        Record = insPub.fncGridLineToRecordLine(GridLineNo)
        If Not (IsDBNull(insPub.DataSets.GridTable.Rows.Item(Record)(ColumnName))) Then
            ' CStr is applied before IsDate, so a stored DateTime is tested through its text form.
            ' DBNull has already been excluded above.
            If (IsDate(CStr(insPub.DataSets.GridTable.Rows.Item(Record)(ColumnName)))) Then
                Rtn = True
                If insPub.Columns(Column).Type = ColumnType.DateTimeType Then
                    If IsDate(CStr(insPub.DataSets.GridTable.Rows.Item(Record)(ColumnName))) Then
                        If CDate(insPub.DataSets.GridTable.Rows.Item(Record)(ColumnName)) < CDate("0001/1/2") Then
                            Rtn = False
                        End If
                    Else
                        Rtn = False
                    End If
                ElseIf insPub.Columns(Column).Type = ColumnType.DateType Then
                    If IsDate(CStr(insPub.DataSets.GridTable.Rows.Item(Record)(ColumnName))) Then
                        If CDate(insPub.DataSets.GridTable.Rows.Item(Record)(ColumnName)) < CDate("0001/1/2") Then
                            Rtn = False
                        End If
                    Else
                        Rtn = False
                    End If
                End If
            Else
                Rtn = False
            End If
        Else
            Rtn = False
        End If
        Return (Rtn)
    End Function

    ''' <summary>
    ''' DBNull always counts as null. For DateTimeType and DateType columns, text that does not
    ''' parse, or a date before the second day of year 1, also counts as null, so a minimum date
    ''' stored in place of nothing reads as null. Other column types are null only for DBNull, so an
    ''' empty string returns False.
    ''' </summary>
    Public Function IsNull(ByVal ColumnName As String, ByVal GridLineNo As Integer) As Boolean

        '--------------------------------------------------------------------------------------
        ' 機能      : IsNull
        '               指定された場所がNULLであるか否かを返すメソッドです。
        ' 返り値    : True,False
        '--------------------------------------------------------------------------------------

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return (False)
        End If
        Dim Rtn As Boolean = False
        Dim Column As Integer
        Dim Record As Integer
        Column = insPub.fncColumnNameToNo(ColumnName, False)
        If Column < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.IsNull", ColumnName, 0)
            Return (False)
        End If
        If (GridLineNo < 0) Or (GridLineNo >= insPub.Controls.DGV.RowCount) Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Grid_RangeOver, "Grid.IsNull", "", GridLineNo)
            Return (Rtn)
        End If
        Record = insPub.fncGridLineToRecordLine(GridLineNo)
        If IsDBNull(insPub.DataSets.GridTable.Rows.Item(Record)(ColumnName)) Then
            Rtn = True
        Else
            Rtn = False
            If insPub.Columns(Column).Type = ColumnType.DateTimeType Then
                If IsDate(CStr(insPub.DataSets.GridTable.Rows.Item(Record)(ColumnName))) Then
                    If CDate(insPub.DataSets.GridTable.Rows.Item(Record)(ColumnName)) < CDate("0001/1/2") Then
                        Rtn = True
                    End If
                Else
                    Rtn = True
                End If
            ElseIf insPub.Columns(Column).Type = ColumnType.DateType Then
                If IsDate(CStr(insPub.DataSets.GridTable.Rows.Item(Record)(ColumnName))) Then
                    If CDate(insPub.DataSets.GridTable.Rows.Item(Record)(ColumnName)) < CDate("0001/1/2") Then
                        Rtn = True
                    End If
                Else
                    Rtn = True
                End If
            End If
        End If
        Return (Rtn)
    End Function

    Public Function LineHeight(ByVal LineNo As Integer, ByVal Height As Integer) As Boolean

        '--------------------------------------------------------------------------------------
        ' 機能      : LineHeight
        '              該当行の高さの設定
        ' 返り値    : True,False
        '--------------------------------------------------------------------------------------
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return (False)
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        If (0 <= LineNo) And (LineNo < insPub.Sizes.Line) Then
            insPub.Heights.LineHeight(LineNo) = Height
        Else
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Design_LineRangeOver, _
                                    "Grid.LineHeight", "", LineNo)
            Return (False)
        End If
        Return (True)
    End Function

    ''' <summary>
    ''' Scans displayed rows only and starts from 0, so the result is never below 0. Values 3, -1
    ''' and 8 give 8, values -5 and -2 give 0, and an empty grid gives 0. Each cell is converted to
    ''' Long on assignment, so every displayed row is expected to hold a numeric value rather than
    ''' DBNull.
    ''' </summary>
    Public Function MaxCode(ByVal ColumnName As String) As Long

        '--------------------------------------------------------------------------------------
        ' 機能      : MaxCode
        '               指定列の最大値を返します
        '--------------------------------------------------------------------------------------
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return (0)
        End If
        Dim I As Integer
        Dim Record As Integer
        Dim Temp As Long
        Dim Rtn As Long = 0
        If insPub.fncColumnNameToNo(ColumnName, False) < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.MaxCode", ColumnName, 0)
            Return (0)
        End If
        For I = 0 To insPub.Controls.DGV.RowCount - 1 '１行目からＩ行目まで
            Record = insPub.fncGridLineToRecordLine(I)
            Temp = insPub.DataSets.GridTable.Rows(Record)(ColumnName)
            If Rtn < Temp Then
                Rtn = Temp
            End If
        Next
        Return (Rtn)
    End Function

    ''' <summary>
    ''' Returns the smallest value among the displayed rows. The first pass over every GridTable
    ''' row, including hidden and deleted ones, raises the starting value from 0 to the largest
    ''' non-DBNull value, so a grid holding only positive values does not report 0. Example: with
    ''' rows 4, 9 and 2 all shown, the seed becomes 9 and the second pass lowers it to 2. With no
    ''' displayed rows, the result is that seed: the largest value in the table, or 0.
    ''' </summary>
    Public Function MinCode(ByVal ColumnName As String, Optional ByVal DeleteLineInclud As Boolean = False) As Long

        '--------------------------------------------------------------------------------------
        ' 機能      : MinCode
        '               指定列の最小値を返します
        '--------------------------------------------------------------------------------------
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return (0)
        End If
        Dim I As Integer
        Dim Record As Integer
        Dim Temp As Long
        Dim Rtn As Long = 0
        If insPub.fncColumnNameToNo(ColumnName, False) < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.MinCode", ColumnName, 0)
            Return (0)
        End If
        For I = 0 To insPub.DataSets.GridTable.Rows.Count - 1 '全行
            If IsDBNull(insPub.DataSets.GridTable.Rows.Item(I)(ColumnName)) Then
            Else
                Temp = insPub.DataSets.GridTable.Rows.Item(I)(ColumnName)
                If Rtn < Temp Then
                    Rtn = Temp
                End If
            End If
        Next
        ' The second pass reads displayed rows without a DBNull test, so each of them must hold a
        ' value convertible to Long.
        For I = 0 To insPub.Controls.DGV.RowCount - 1 '１行目からＩ行目まで
            Record = insPub.fncGridLineToRecordLine(I)
            Temp = insPub.DataSets.GridTable.Rows.Item(Record)(ColumnName)
            If Rtn > Temp Then
                Rtn = Temp
            End If
        Next
        Return (Rtn)
    End Function

    ''' <summary>
    ''' Converts the record index to a display line and returns False, setting no error, when the
    ''' record is not shown. With no ColumnName, the current cell is set directly to the
    ''' Systems.DispField column of that line, without going through fncCellMove. With a name, the
    ''' cursor moves only when the column exists and its EditType is EditMode or ReadOnlyMode. An
    ''' unknown name or another EditType still returns True, without moving and without setting
    ''' ErrorNo.
    ''' </summary>
    Public Function MoveRecordNo(ByVal RecordNo As Integer, Optional ByVal ColumnName As String = "") As Boolean

        '--------------------------------------------------------------------------------------
        ' 機能      : MoveRecordNo
        '               該当のコントロールを選択する
        ' 返り値    : True 
        '               （存在していないレコード番号の場合)False
        '--------------------------------------------------------------------------------------
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return (False)
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error

        Dim ColumnNo As Integer
        Dim GridLineNo As Integer

        GridLineNo = insPub.fncRecordLineToGridLine(RecordNo)
        If GridLineNo < 0 Then Return (False)
        If ColumnName = "" Then
            insPub.Controls.DGV.CurrentCell = insPub.Controls.DGV.Item(insPub.Systems.DispField, GridLineNo)
        Else
            ColumnNo = insPub.fncColumnNameToNo(ColumnName, False)
            If (0 <= ColumnNo) Then
                If (insPub.Columns(ColumnNo).EditType = CellEdit.EditMode) Or _
                            (insPub.Columns(ColumnNo).EditType = CellEdit.ReadOnlyMode) Then
                    insPub.fncCellMove(ColumnNo, GridLineNo)
                End If
            End If
        End If
        Return (True)
    End Function

    ''' <summary>
    ''' Works on the DataGridView cell, not on GridTable, and addresses it by column name, so the
    ''' grid column must carry the same name as the data column. The ReadOnly state from before any
    ''' change is returned, and SetValue is written only when it has a value.
    ''' </summary>
    Public Function ReadOnlyMode(ByVal ColumnName As String, ByVal GridLineNo As Integer, Optional ByVal SetValue As Boolean? = Nothing) As Boolean

        '--------------------------------------------------------------------------------------
        ' 機能      : ReadOnlyMode
        '               該当のコントロールのReadOnly属性の設定
        ' 返り値    : ReadOnly状態
        '--------------------------------------------------------------------------------------
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return (False)
        End If
        Dim Rtn As Boolean = False
        Dim Column As Integer
        Column = insPub.fncColumnNameToNo(ColumnName, False)
        If Column < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.ReadOnlyMode", ColumnName, 0)
            Return (Rtn)
        End If
        If (GridLineNo < 0) Or (GridLineNo >= insPub.Controls.DGV.RowCount) Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Grid_RangeOver, "Grid.ReadOnlyMode", "", GridLineNo)
            Return (Rtn)
        End If
        Rtn = insPub.Controls.DGV.Item(ColumnName, GridLineNo).ReadOnly
        If Not IsNothing(SetValue) Then
            '書込み要求か？
            insPub.Controls.DGV.Item(ColumnName, GridLineNo).ReadOnly = SetValue
        End If
        Return (Rtn)
    End Function

    ''' <summary>
    ''' Only repaints the control; nothing is reloaded or re-sorted, and a pending error skips even
    ''' the repaint.
    ''' </summary>
    Public Function Refresh() As Boolean

        '--------------------------------------------------------------------------------------
        ' 機能      : 表示をRefresh
        ' 返り値    : True(成功)  False（失敗)  
        '--------------------------------------------------------------------------------------
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return (False)
        End If
        insPub.Controls.DGV.Refresh()
        Return (True)
    End Function

    ''' <summary>
    ''' Reads the cell at a display line and optionally overwrites it. The value returned is the one
    ''' from before any write, after fncNullCheck has processed it for that column. DataNULL takes
    ''' precedence over SetValue. Because SetValue defaults to Nothing, only omitting it gives a
    ''' pure read; 0, False or "" are written. An unknown column returns Nothing, but an
    ''' out-of-range line returns False.
    ''' </summary>
    Public Function Value(ByVal ColumnName As String, ByVal GridLine As Integer, Optional ByVal SetValue As Object = Nothing, Optional ByVal DataNULL As Boolean = False) As Object

        '--------------------------------------------------------------------------------------
        ' 機能      : Value
        '             特定行コントロールのデータ　読み出し、書き込み
        ' 返り値    : データの値
        '--------------------------------------------------------------------------------------
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return (Nothing)
        End If
        Dim Rtn As Object = Nothing
        Dim Column As Integer
        Dim Record As Integer
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        Column = insPub.fncColumnNameToNo(ColumnName, False)
        If Column < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Value", ColumnName, 0)
            Return (Rtn)
        End If
        If (0 <= GridLine) And (GridLine < insPub.Controls.DGV.RowCount) Then

        Else
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Grid_RangeOver, _
                                    "Grid.Value", "", GridLine)
            Return (False)
        End If
        ' Called before the record is looked up and read, so the value returned is the one in
        ' GridTable after this call.
        insPub.fncEdittingDataUpdate()

        Record = insPub.fncGridLineToRecordLine(GridLine)

        Rtn = insPub.DataSets.GridTable.Rows.Item(Record)(ColumnName)
        Rtn = insPub.fncNullCheck(Column, Rtn)

        If DataNULL Then
            ' Both write paths then call fncValueToControlDisp with the column, the record and the
            ' new value so the displayed cell matches GridTable. The clearing path passes an empty
            ' string as the value to show.
            insPub.DataSets.GridTable.Rows.Item(Record)(ColumnName) = Nothing
            insPub.fncValueToControlDisp(Column, Record, "", "")
        ElseIf Not IsNothing(SetValue) Then
            insPub.DataSets.GridTable.Rows.Item(Record)(ColumnName) = SetValue
            insPub.fncValueToControlDisp(Column, Record, "", SetValue)
        End If
        Return (Rtn)
    End Function

    Public Function ValueChange(ByVal ChangeColumn As String, ByVal Distnation As LineChange, Optional ByVal MoveColumn As String = "") As Boolean

        '--------------------------------------------------------------------------------------
        ' 機能      : ValueChange
        '              行移動　
        ' 返り値    : True（成功） False(失敗)
        '--------------------------------------------------------------------------------------
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return (False)
        End If
        Dim FocusGrid As Integer = -1
        Dim FocusRecord As Integer
        Dim MoveRecord As Integer
        Dim MoveGrid As Integer

        Dim Column1 As Integer
        Dim Column2 As Integer

        ' The display line of the current cell; CurrentCellAddress reports -1 when there is none.
        FocusGrid = insPub.Controls.DGV.CurrentCellAddress.Y

        Column1 = insPub.fncColumnNameToNo(ChangeColumn, False)
        If Column1 < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.ValueChange", ChangeColumn, 0)
            Return (False)
        End If

        If Distnation = LineChange.UpLine Then
            MoveGrid = FocusGrid - 1
        Else
            MoveGrid = FocusGrid + 1
        End If
        If 0 <= MoveGrid And MoveGrid < insPub.Controls.DGV.RowCount Then
        Else
            Return (False)
        End If
        FocusRecord = insPub.fncGridLineToRecordLine(FocusGrid)
        MoveRecord = insPub.fncGridLineToRecordLine(MoveGrid)
        ' Both lock tests run before anything is written, so a refusal leaves both rows untouched.
        If CInt(insPub.DataSets.GridTable.Rows.Item(FocusRecord).Item(insPub.Systems.LockField)) = LineLockMode.Lock Then
            Return (False)
        End If
        If CInt(insPub.DataSets.GridTable.Rows.Item(MoveRecord).Item(insPub.Systems.LockField)) = LineLockMode.Lock Then
            Return (False)
        End If
        Dim OldValue As Object
        Dim NewValue As Object
        OldValue = Nothing
        NewValue = Nothing
        ' Both values are read before either one is written; writing first would copy the same
        ' value into both rows.
        OldValue = insPub.DataSets.GridTable.Rows.Item(FocusRecord).Item(ChangeColumn)
        NewValue = insPub.DataSets.GridTable.Rows.Item(MoveRecord).Item(ChangeColumn)
        insPub.DataSets.GridTable.Rows.Item(FocusRecord).Item(ChangeColumn) = NewValue
        insPub.DataSets.GridTable.Rows.Item(MoveRecord).Item(ChangeColumn) = OldValue

        ' NoEdit becomes Edited and NewLine becomes NewEdit. Any other state, deleted ones
        ' included, is kept as it is. ChangeField is set to 1 on both rows in every case.
        If CInt(insPub.DataSets.GridTable.Rows.Item(FocusRecord).Item(insPub.Systems.EditField)) = LineEditMode.NoEdit Then
            insPub.DataSets.GridTable.Rows.Item(FocusRecord).Item(insPub.Systems.EditField) = LineEditMode.Edited
        ElseIf CInt(insPub.DataSets.GridTable.Rows.Item(FocusRecord).Item(insPub.Systems.EditField)) = LineEditMode.NewLine Then
            insPub.DataSets.GridTable.Rows.Item(FocusRecord).Item(insPub.Systems.EditField) = LineEditMode.NewEdit
        End If
        insPub.DataSets.GridTable.Rows.Item(FocusRecord).Item(insPub.Systems.ChangeField) = DataStatus.RecordChanged

        If CInt(insPub.DataSets.GridTable.Rows.Item(MoveRecord).Item(insPub.Systems.EditField)) = LineEditMode.NoEdit Then
            insPub.DataSets.GridTable.Rows.Item(MoveRecord).Item(insPub.Systems.EditField) = LineEditMode.Edited
        ElseIf CInt(insPub.DataSets.GridTable.Rows.Item(MoveRecord).Item(insPub.Systems.EditField)) = LineEditMode.NewLine Then
            insPub.DataSets.GridTable.Rows.Item(MoveRecord).Item(insPub.Systems.EditField) = LineEditMode.NewEdit
        End If
        insPub.DataSets.GridTable.Rows.Item(MoveRecord).Item(insPub.Systems.ChangeField) = DataStatus.RecordChanged

        ' Assigning the stored sort again makes the view reorder by the swapped values. The
        ' focused record's display line is recomputed only after this, because the record may have
        ' moved.
        insPub.DataSets.GridSource.Sort = insPub.DataSets.GridSort

        FocusGrid = insPub.fncRecordLineToGridLine(FocusRecord)
        Dim MoveName As String
        If MoveColumn = "" Then
            MoveName = ChangeColumn
        Else
            MoveName = MoveColumn
        End If
        ' MoveColumn defaults to the swapped column itself, so without it the cursor lands on the
        ' value that was just changed.
        Column2 = insPub.fncColumnNameToNo(MoveName, False)
        insPub.fncCellMove(Column2, FocusGrid)
        Return (True)
    End Function
    ''' <summary>
    ''' Applies the same test as IsDay to the row of the control's current cell. It also stores that
    ''' row in Cursors.FocusY and its record in Cursors.FocusRecordNo, which IsLastCell reads
    ''' afterwards. A current cell must exist, since CurrentCell.RowIndex is read without a check.
    ''' </summary>
    Public Function CellIsDate(ByVal ColumnName As String) As Boolean

        '--------------------------------------------------------------------------------------
        ' 機能      : CellIsDate
        '               現在のＣｅｌｌが日付としてあるか否かを返すメソッドです。
        ' 返り値    : True,False
        '--------------------------------------------------------------------------------------

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return (False)
        End If
        Dim Rtn As Boolean = False
        Dim Column As Integer
        Column = insPub.fncColumnNameToNo(ColumnName, False)
        If Column < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.CellIsDate", ColumnName, 0)
            Return (False)
        End If
        insPub.Cursors.FocusY = insPub.Controls.DGV.CurrentCell.RowIndex
        Dim Record As Integer
        Record = insPub.fncGridLineToRecordLine(insPub.Cursors.FocusY)
        insPub.Cursors.FocusRecordNo = Record
        If Not (IsDBNull(insPub.DataSets.GridTable.Rows.Item(Record)(ColumnName))) Then
            If (IsDate(CStr(insPub.DataSets.GridTable.Rows.Item(Record)(ColumnName)))) Then
                Rtn = True
                If insPub.Columns(Column).Type = ColumnType.DateTimeType Then
                    If IsDate(CStr(insPub.DataSets.GridTable.Rows.Item(Record)(ColumnName))) Then
                        If CDate(insPub.DataSets.GridTable.Rows.Item(Record)(ColumnName)) < CDate("0001/1/2") Then
                            Rtn = False
                        End If
                    Else
                        Rtn = False
                    End If
                ElseIf insPub.Columns(Column).Type = ColumnType.DateType Then
                    If IsDate(CStr(insPub.DataSets.GridTable.Rows.Item(Record)(ColumnName))) Then
                        If CDate(insPub.DataSets.GridTable.Rows.Item(Record)(ColumnName)) < CDate("0001/1/2") Then
                            Rtn = False
                        End If
                    Else
                        Rtn = False
                    End If
                End If
            Else
                Rtn = False
            End If
        Else
            Rtn = False
        End If
        Return (Rtn)
    End Function
    ''' <summary>
    ''' Applies the same rules as IsNull to the row of the current cell, with the same update of
    ''' Cursors.FocusY and FocusRecordNo and the same need for a current cell.
    ''' </summary>
    Public Function CellIsNull(ByVal ColumnName As String) As Boolean

        '--------------------------------------------------------------------------------------
        ' 機能      : CellIsNull
        '               現在のＣｅｌｌがNULLであるか否かを返すメソッドです。
        ' 返り値    : True,False
        '--------------------------------------------------------------------------------------

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return (False)
        End If
        Dim Rtn As Boolean = False
        Dim Column As Integer
        Column = insPub.fncColumnNameToNo(ColumnName, False)
        If Column < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.CellIsNull", ColumnName, 0)
            Return (False)
        End If
        insPub.Cursors.FocusY = insPub.Controls.DGV.CurrentCell.RowIndex
        Dim Record As Integer
        Record = insPub.fncGridLineToRecordLine(insPub.Cursors.FocusY)
        insPub.Cursors.FocusRecordNo = Record
        If IsDBNull(insPub.DataSets.GridTable.Rows.Item(Record)(ColumnName)) Then
            Rtn = True
        Else
            Rtn = False
            If insPub.Columns(Column).Type = ColumnType.DateTimeType Then
                If IsDate(CStr(insPub.DataSets.GridTable.Rows.Item(Record)(ColumnName))) Then
                    If CDate(insPub.DataSets.GridTable.Rows.Item(Record)(ColumnName)) < CDate("0001/1/2") Then
                        Rtn = True
                    End If
                Else
                    Rtn = True
                End If
            ElseIf insPub.Columns(Column).Type = ColumnType.DateType Then
                If IsDate(CStr(insPub.DataSets.GridTable.Rows.Item(Record)(ColumnName))) Then
                    If CDate(insPub.DataSets.GridTable.Rows.Item(Record)(ColumnName)) < CDate("0001/1/2") Then
                        Rtn = True
                    End If
                Else
                    Rtn = True
                End If
            End If
        End If
        Return (Rtn)
    End Function

    ''' <summary>
    ''' Behaves the same as ReadOnlyMode, including the error codes; only the method name passed to
    ''' MsgDisp differs.
    ''' </summary>
    Public Function CellReadOnly(ByVal ColumnName As String, ByVal GridLineNo As Integer, Optional ByVal SetValue As Boolean? = Nothing) As Boolean

        '--------------------------------------------------------------------------------------
        ' 機能      : CellReadOnly
        '               該当のコントロールのReadOnly属性の設定
        ' 返り値    : ReadOnly状態
        '--------------------------------------------------------------------------------------
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return (False)
        End If
        Dim Rtn As Boolean = False
        Dim Column As Integer
        Column = insPub.fncColumnNameToNo(ColumnName, False)
        If Column < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.CellReadOnly", ColumnName, 0)
            Return (Rtn)
        End If
        If (GridLineNo < 0) Or (GridLineNo >= insPub.Controls.DGV.RowCount) Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Grid_RangeOver, "Grid.CellReadOnly", "", GridLineNo)
            Return (Rtn)
        End If
        Rtn = insPub.Controls.DGV.Item(ColumnName, GridLineNo).ReadOnly
        If Not IsNothing(SetValue) Then
            '書込み要求か？
            insPub.Controls.DGV.Item(ColumnName, GridLineNo).ReadOnly = SetValue
        End If
        Return (Rtn)
    End Function

    ''' <summary>
    ''' Unlike ComboFilter, this works on the current row, takes and returns Object, and passes the
    ''' read value through fncNullCheck instead of mapping DBNull to 0. An empty grid returns
    ''' Nothing before the current address is used. Writing SetValue also redisplays the cell
    ''' through fncValueToControlDisp, and the returned value is the one read before the write.
    ''' </summary>
    Public Function CurrentComboFilter(ByVal ColumnName As String, Optional ByVal SetValue As Object = Nothing) As Object

        '--------------------------------------------------------------------------------------
        ' 機能      :  CurrentComboFilter
        '              フォーカスのあるComboのフィルタ列データ の取得・設定　(DropDownList）
        ' 返り値    : フィルター列データ
        '--------------------------------------------------------------------------------------
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return (Nothing)
        End If
        Dim Rtn As Object = Nothing
        Dim Column As Integer
        Dim Record As Integer
        Dim FilterColumn As String
        Column = insPub.fncColumnNameToNo(ColumnName, False)
        If Column < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.CurrentComboFilter", ColumnName, 0)
            Return (Rtn)
        Else
            If insPub.Columns(Column).Type = ColumnType.DropDown Or _
                                insPub.Columns(Column).Type = ColumnType.DropDownList Then
            Else
                insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Combo_NotDropDown, "Grid.CurrentComboFilter", _
                                                ColumnName, 0)
                Return (Nothing)
            End If
        End If
        If insPub.Controls.DGV.RowCount = 0 Then Return (Nothing)
        insPub.Cursors.FocusY = insPub.Controls.DGV.CurrentCellAddress.Y
        Record = insPub.fncGridLineToRecordLine(insPub.Cursors.FocusY)
        insPub.Cursors.FocusRecordNo = Record
        FilterColumn = insPub.Columns(Column).ComboFilterColumnName
        Rtn = insPub.DataSets.GridTable.Rows.Item(Record)(FilterColumn)
        Rtn = insPub.fncNullCheck(Column, Rtn)
        If Not IsNothing(SetValue) Then
            insPub.DataSets.GridTable.Rows.Item(Record)(FilterColumn) = SetValue
            insPub.fncValueToControlDisp(Column, Record, "", SetValue)
        End If
        Return (Rtn)
    End Function

    ''' <summary>
    ''' Reads the key column straight from the DataGridView cell of the current row, not from
    ''' GridTable, and converts it to Long on return. There is no empty-grid test, so a current cell
    ''' is needed; without one, CurrentCellAddress.Y is -1.
    ''' </summary>
    Public Function CurrentKeyCode() As Long

        '--------------------------------------------------------------------------------------
        ' 機能      : CurrentKeyCode
        '              フォーカスのある行のキーコード列の取得
        ' 返り値    : キーコード
        '--------------------------------------------------------------------------------------
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return (0)
        End If
        Dim AddressY As Integer
        AddressY = insPub.Controls.DGV.CurrentCellAddress.Y
        Return (insPub.Controls.DGV.Item(insPub.Systems.KeyField, AddressY).Value)
    End Function

    ''' <summary>
    ''' Works like CellReadOnly on the current row, and in addition updates Cursors.FocusY and
    ''' FocusRecordNo before reading.
    ''' </summary>
    Public Function CurrentReadOnly(ByVal ColumnName As String, Optional ByVal SetValue As Boolean? = Nothing) As Boolean

        '--------------------------------------------------------------------------------------
        ' 機能      : CurrentReadOnly
        '               現在選択されているコントロールのReadOnly属性の設定
        ' 返り値    : ReadOnly状態
        '--------------------------------------------------------------------------------------
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return (False)
        End If
        Dim Rtn As Boolean = False
        Dim Column As Integer
        Column = insPub.fncColumnNameToNo(ColumnName, False)
        If Column < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.CurrentReadOnly", ColumnName, 0)
            Return (Rtn)
        End If
        insPub.Cursors.FocusY = insPub.Controls.DGV.CurrentCell.RowIndex
        insPub.Cursors.FocusRecordNo = insPub.fncGridLineToRecordLine(insPub.Cursors.FocusY)
        Rtn = insPub.Controls.DGV.Item(ColumnName, insPub.Cursors.FocusY).ReadOnly
        If Not IsNothing(SetValue) Then
            '書込み要求か？
            insPub.Controls.DGV.Item(ColumnName, insPub.Cursors.FocusY).ReadOnly = SetValue
        End If
        Return (Rtn)
    End Function

    ''' <summary>
    ''' Maps the current display line to its record index with no range check, so the result is
    ''' whatever fncGridLineToRecordLine yields for that line. A pending error gives 0.
    ''' </summary>
    Public Function CurrentRecordNo() As Integer

        '--------------------------------------------------------------------------------------
        ' 機能      : CurrentRecordNo
        '              フォーカスのあるコントロールのレコード番号　の取得
        ' 返り値    : フォーカスのある行のレコード番号
        '--------------------------------------------------------------------------------------
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return (0)
        End If
        Dim Rtn As Integer
        Dim FocusGrid As Integer = -1
        Dim FocusRecord As Integer
        FocusGrid = insPub.Controls.DGV.CurrentCellAddress.Y
        FocusRecord = insPub.fncGridLineToRecordLine(FocusGrid)
        Rtn = FocusRecord
        Return (Rtn)
    End Function

    ''' <summary>
    ''' Value for the current row: the same read-then-optional-write, the same DataNULL precedence
    ''' and fncNullCheck, and the same fncValueToControlDisp after a write. An empty grid returns
    ''' Nothing. Otherwise fncEdittingDataUpdate is called first, and the row is recorded in
    ''' Cursors.FocusY and FocusRecordNo before the read.
    ''' </summary>
    Public Function CurrentValue(ByVal ColumnName As String, Optional ByVal SetValue As Object = Nothing, Optional ByVal DataNULL As Boolean = False) As Object

        '--------------------------------------------------------------------------------------
        ' 機能      : CurrentValue
        '              フォーカスのあるコントロールのデータ　読み出し、書き込み
        ' 返り値    : データの値（現在のLine）
        '--------------------------------------------------------------------------------------
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return (Nothing)
        End If
        Dim Rtn As Object = Nothing
        Dim Column As Integer
        Dim Record As Integer
        Column = insPub.fncColumnNameToNo(ColumnName, False)
        If Column < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.CurrentValue", ColumnName, 0)
            Return (Rtn)
        End If
        If insPub.Controls.DGV.RowCount = 0 Then Return (Nothing)
        insPub.fncEdittingDataUpdate()
        insPub.Cursors.FocusY = insPub.Controls.DGV.CurrentCellAddress.Y
        Record = insPub.fncGridLineToRecordLine(insPub.Cursors.FocusY)
        insPub.Cursors.FocusRecordNo = Record
        Rtn = insPub.DataSets.GridTable.Rows.Item(Record)(ColumnName)
        Rtn = insPub.fncNullCheck(Column, Rtn)
        If DataNULL Then
            insPub.DataSets.GridTable.Rows.Item(Record)(ColumnName) = Nothing
            insPub.fncValueToControlDisp(Column, Record, "", "")
        ElseIf Not IsNothing(SetValue) Then
            insPub.DataSets.GridTable.Rows.Item(Record)(ColumnName) = SetValue
            insPub.fncValueToControlDisp(Column, Record, "", SetValue)
        End If
        Return (Rtn)
    End Function

    ''' <summary>
    ''' Marks the current row as deleted instead of removing it from GridTable, and returns False
    ''' with no change when the row is locked. Rows in NewLine or NewEdit become DeletedNewLine.
    ''' NoEdit, Edited and any other state become Deleted. Rows already deleted keep their state, so
    ''' deleting twice changes nothing further. ChangeField is then set to RecordNonChanged.
    ''' FindMove skips both deleted states, while MinCode's first pass still reads them.
    ''' </summary>
    Public Function Delete() As Boolean

        '--------------------------------------------------------------------------------------
        ' 機能      : Delete
        '               該当するコントロールを削除行にする
        ' 返り値    : True 
        '               （ロック行の場合)False
        '--------------------------------------------------------------------------------------
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return (False)
        End If
        insPub.Cursors.FocusY = insPub.Controls.DGV.CurrentCell.RowIndex
        Dim Record As Integer
        Dim SwLine As LineEditMode
        Record = insPub.fncGridLineToRecordLine(insPub.Cursors.FocusY)
        insPub.Cursors.FocusRecordNo = Record
        If CInt(insPub.DataSets.GridTable.Rows(Record).Item(insPub.Systems.LockField)) = LineLockMode.Lock Then
            Return (False)
        End If
        SwLine = insPub.DataSets.GridTable.Rows(Record).Item(insPub.Systems.EditField)
        If SwLine = LineEditMode.Deleted Then
            SwLine = LineEditMode.Deleted
        ElseIf SwLine = LineEditMode.DeletedNewLine Then
            SwLine = LineEditMode.DeletedNewLine
        ElseIf SwLine = LineEditMode.Edited Then
            SwLine = LineEditMode.Deleted
        ElseIf SwLine = LineEditMode.NewEdit Then
            SwLine = LineEditMode.DeletedNewLine
        ElseIf SwLine = LineEditMode.NewLine Then
            SwLine = LineEditMode.DeletedNewLine
        ElseIf SwLine = LineEditMode.NoEdit Then
            SwLine = LineEditMode.Deleted
        Else
            SwLine = LineEditMode.Deleted
        End If
        insPub.DataSets.GridTable.Rows(Record).Item(insPub.Systems.EditField) = SwLine
        insPub.DataSets.GridTable.Rows(Record).Item(insPub.Systems.ChangeField) = DataStatus.RecordNonChanged
        Return (True)
    End Function

End Class
