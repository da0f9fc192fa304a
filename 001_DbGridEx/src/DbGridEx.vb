Imports System.ComponentModel

''' <summary>
''' DefaultEvent makes CellEndEdit the event a designer wires up when the control is double-clicked
''' on a form.
''' </summary>
<System.ComponentModel.DefaultEvent("CellEndEdit")> _
Public Class DbGridEx
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' The one shared state object; every wrapper and helper below is built with this same
    ''' instance, so a cursor, flag or size set by one of them is the value every handler here
    ''' reads.
    ''' </summary>
    Dim insPub As New PubClass
    ''' <summary>
    ''' The public wrappers are constructed with insPub, so settings made through Record, Grid or
    ''' Status reach the same state that CreateGrid and the paint handlers use.
    ''' </summary>
    Public Record As New _Record(insPub)
    Public CurrentRecord As New _CurrentRecord(insPub)
    Public Grid As New _Grid(insPub)
    Public CurrentGrid As New _CurrentGrid(insPub)
    Public Status As New _Status(insPub)

    ''' <summary>
    ''' One helper per kind of floating editor; each opens its control over a cell through
    ''' Evt_GotFocus, closes it through Evt_LostFocus and draws its cells through fncCellDisp.
    ''' </summary>
    Private insText As New TextBoxControl(insPub)
    Private insCombo As New ComboControl(insPub)
    Private insCheck As New CheckControl(insPub)
    Private insButton As New ButtonControl(insPub)
    Dim imgCheckOn As System.Drawing.Image
    Dim imgCheckOff As System.Drawing.Image
    Dim imgConv As New System.Drawing.ImageConverter

    ''' <summary>
    ''' The system double-click time in milliseconds, set in New and used by fncClick as the
    ''' interval of _Timer_Mouse.
    ''' </summary>
    Private intMouseDtime As Integer
    ''' <summary>
    ''' True while the double-click window opened by a first press is still running; fncClick treats
    ''' a press that comes while it is True as the second press of a double-click.
    ''' </summary>
    Private bitMouseDspan As Boolean
    ''' <summary>
    ''' Set by fncClick for the length of its hit test, so a nested call returns False without
    ''' testing cells twice.
    ''' </summary>
    Private bitClickF As Boolean
    ''' <summary>
    ''' The sender and arguments of the last combo or grid LostFocus, kept so _Timer_Combo_Lost_Tick
    ''' can raise the public LostFocus with them after its delay.
    ''' </summary>
    Private prvSender As Object
    Private prvE As EventArgs
    ''' <summary>
    ''' Set when the combo button is pressed; the next combo lost-focus tick sees it, clears it and
    ''' does nothing, so pressing the button does not close the combo. _Timer_Combo_CL_Tick also
    ''' clears it 50 ms after the button is released.
    ''' </summary>
    Private prvJob_COM_Button As Boolean = False
    ''' <summary>
    ''' Set while a press on the combo list grid is being handled; fncClick returns at once while it
    ''' is True, and _Timer_Combo_SubClick_Tick clears it 100 ms later.
    ''' </summary>
    Private prvJob_COM_SubGridCrick As Boolean = False
    ''' <summary>
    ''' The key of the last _ComboT PreviewKeyDown, for the KeyPress that follows it.
    ''' </summary>
    Private prvComboKeyCode As Keys
    ''' <summary>
    ''' 0 after a key reaches TextE, 1 after a mouse press on TextE and 2 when a move opens an
    ''' editor; _TextE_TextChanged raises CellValueChange only while it is 0, so text loaded into
    ''' the editor by a move or a click is not reported as a change.
    ''' </summary>
    Private prvTextMode As Integer = 0

    ''' <summary>
    ''' Starts True and is cleared only by Init; Close sets it again. While True, CellFocus returns
    ''' False and the event handlers return without acting.
    ''' </summary>
    Private bitClose As Boolean = True
    ''' <summary>
    ''' MsgDisp returns the error code that callers store in insPub.ErrorNo, which then stops nearly
    ''' every member.
    ''' </summary>
    Private insMsg As New Message

    ''' <summary>
    ''' Builds the designer controls and registers each of them and the shared timers in
    ''' insPub.Controls, so the helpers reach them through insPub rather than through this class.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'このコールは、Windows フォーム デザイナで必要です。
        InitializeComponent()
        ' Headers and cells are drawn on the grid through CreateGraphics, which a double-buffered
        ' grid paints over, so the grid's protected DoubleBuffered is switched off.
        GetType(Control).GetProperty("DoubleBuffered", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(_DGV, False, Nothing)

        ' The grid is handed to fncinitPub first; the other entries of insPub.Controls are filled
        ' in after it.
        insPub.fncinitPub(Me._DGV)
        ' The helpers reach the editors only through these entries, so each designer control must
        ' be registered here before any cell can be edited.
        insPub.Controls.TEXTE = _TextE
        insPub.Controls.TEXTF = _TextF
        insPub.Controls.COMG = _ComboG
        insPub.Controls.COMT = _ComboT
        insPub.Controls.COMB = _ComboB
        insPub.Controls.COML = _ComboL
        insPub.Controls.CHKB = _CheckB
        insPub.Controls.CHKL = _CheckL
        insPub.Controls.CHKT = _CheckT
        insPub.Controls.BUTT = _Button

        ' The helpers start and stop these timers through insPub.Controls, while this class
        ' handles their Tick events.
        insPub.Controls.TIMER_CURSOR = Me._Timer_Cursor
        insPub.Controls.TIMER_COMBO = Me._Timer_Combo_Lost
        insPub.Controls.TIMER_COMBOFCL = Me._Timer_Combo_CL
        insPub.Controls.TIMER_RECORDUPDATE = Me._Timer_RecordUpdate
        insPub.Controls.TIMER_COMBOGRID_FOCUS = Me._Timer_ComG_Focus

        ' Every editor starts hidden; one is shown over a cell only when fncCellGotFocus hands
        ' that cell to its helper.
        insPub.Controls.TEXTE.Visible = False
        insPub.Controls.TEXTF.Visible = False
        insPub.Controls.COMG.Visible = False
        insPub.Controls.COMT.Visible = False
        insPub.Controls.COMB.Visible = False
        insPub.Controls.COML.Visible = False
        insPub.Controls.CHKB.Visible = False
        insPub.Controls.CHKL.Visible = False
        insPub.Controls.CHKT.Visible = False
        insPub.Controls.BUTT.Visible = False

        ' An empty ContextMenu takes the place of the default edit menu of these text parts, so a
        ' right-click on them opens no menu.
        insPub.Controls.TEXTE.ContextMenu = New ContextMenu
        insPub.Controls.TEXTF.ContextMenu = New ContextMenu
        insPub.Controls.COMT.ContextMenu = New ContextMenu
        insPub.Controls.CHKT.ContextMenu = New ContextMenu

        ' Defaults for the combo list: the grid colour used when the word search cuts the list
        ' short, and the number of rows shown in that case.
        insPub.Colors.ComboItemsOverColor = Color.Yellow
        insPub.Sizes.ComboSearchItems = 50

        ' The search word starts empty; _Timer_Combo_Text_Tick fills it from the combo text.
        insPub.Systems.ComboSearchWord = ""
        insPub.Systems.MouseClick = False
        insPub.Systems.ComboClickToDropDown = False

        ' The grid starts at the size of the control; CreateGrid and SizeChanged resize it later.
        insPub.Controls.DGV.Width = Me.Width
        insPub.Controls.DGV.Height = Me.Height

        ' Read once here, so a change of the system double-click setting after construction is not
        ' picked up.
        intMouseDtime = SystemInformation.DoubleClickTime
        bitMouseDspan = False
        bitClickF = False
        bitClose = True
    End Sub

    <Description("DropDownListのアイテムが行数制限された時のグリッド色")> _
    Public Property ComboItemsOverColor() As Color
        Get
            ' Stored only in insPub; this class passes it on and reads it nowhere else.
            Return insPub.Colors.ComboItemsOverColor
        End Get
        Set(ByVal Value As Color)
            insPub.Colors.ComboItemsOverColor = Value
        End Set
    End Property

    <Description("語句制限された場合にDropDownListを表示する行数を指定")> _
    Public Property ComboSearchItems() As Integer
        Get
            ' Stored in insPub.Sizes for the combo helper; this class does not read it.
            Return insPub.Sizes.ComboSearchItems
        End Get
        Set(ByVal Value As Integer)
            insPub.Sizes.ComboSearchItems = Value
        End Set
    End Property

    <Description("編集のロック")> _
    Public Property EditLock() As Boolean
        Get
            ' Also checked by fncClick, fncCellGotFocus and _CheckT_KeyDown, so a locked grid
            ' neither moves the cursor nor opens an editor from those paths.
            Return insPub.Systems.EditLock
        End Get
        Set(ByVal Value As Boolean)
            insPub.Systems.EditLock = Value
            ' Enabling and disabling the grid and every registered editor together keeps them in
            ' step, so no editor stays usable over a locked grid.
            If Value = True Then
                insPub.Controls.DGV.Enabled = False
                insPub.Controls.BUTT.Enabled = False
                insPub.Controls.CHKB.Enabled = False
                insPub.Controls.CHKL.Enabled = False
                insPub.Controls.CHKT.Enabled = False
                insPub.Controls.COMB.Enabled = False
                insPub.Controls.COMG.Enabled = False
                insPub.Controls.COML.Enabled = False
                insPub.Controls.COMT.Enabled = False
                insPub.Controls.TEXTE.Enabled = False
                insPub.Controls.TEXTF.Enabled = False
            Else
                insPub.Controls.DGV.Enabled = True
                insPub.Controls.BUTT.Enabled = True
                insPub.Controls.CHKB.Enabled = True
                insPub.Controls.CHKL.Enabled = True
                insPub.Controls.CHKT.Enabled = True
                insPub.Controls.COMB.Enabled = True
                insPub.Controls.COMG.Enabled = True
                insPub.Controls.COML.Enabled = True
                insPub.Controls.COMT.Enabled = True
                insPub.Controls.TEXTE.Enabled = True
                insPub.Controls.TEXTF.Enabled = True
            End If
        End Set
    End Property

    <Description("Ｅｎｔｅｒキー入力時の処理方法を設定します")> _
    Public Property EnterKeyType() As EnterKey
        Get
            ' Read by _DGV_KeyPress only when every column is read-only, where DoubleClickMode
            ' turns Enter into a DoubleClick event.
            Return insPub.Systems.EnterKeyMode
        End Get
        Set(ByVal Value As EnterKey)
            insPub.Systems.EnterKeyMode = Value
        End Set
    End Property

    <Description("エラーコードを取得します")> _
    Public ReadOnly Property ErrorCode() As Message.ErrorCodes
        Get
            ' Once this is not No_Error, nearly every method and handler here returns at once, and
            ' nothing in this class sets it back.
            Return insPub.ErrorNo
        End Get
    End Property

    <Description("フォーカスの状態を取得します")> _
    Public ReadOnly Property Focused() As Boolean
        Get
            ' True when the grid or any of the editor controls tested below holds the focus; each
            ' test only ever turns the result on.
            Dim bitRet As Boolean

            bitRet = False
            If Me._DGV.Focused = True Then
                bitRet = True
            End If
            If Me._Button.Focused = True Then
                bitRet = True
            End If
            If Me._ComboT.Focused = True Then
                bitRet = True
            End If
            If Me._TextE.Focused = True Then
                bitRet = True
            End If
            If Me._TextF.Focused = True Then
                bitRet = True
            End If
            If Me._ComboG.Focused = True Then
                bitRet = True
            End If
            If Me._ComboB.Focused = True Then
                bitRet = True
            End If
            If Me._CheckT.Focused = True Then
                bitRet = True
            End If
            If Me._CheckB.Focused = True Then
                bitRet = True
            End If
            If Me._CheckL.Focused = True Then
                bitRet = True
            End If
            Return bitRet
        End Get
    End Property

    <Description("表示倍率を示します")> _
    Public Property Magnification() As Single
        Get
            ' A factor applied through fncMagnification to widths and heights and directly to the
            ' header font size in _DGV_Paint.
            Return insPub.Sizes.Magnification
        End Get
        Set(ByVal value As Single)
            ' FontSize is taken back from the former magnification to the new one, so 9 set to 1.5
            ' twice stays 13.5. Cell areas are rescaled only by the next CreateGrid.
            insPub.Fonts.FontSize = insPub.Fonts.FontSize / insPub.Sizes.Magnification * value
            insPub.Sizes.Magnification = value
            ' Runs after the new factor is stored, so it scales by the new value: a ComboBWidth of
            ' 20 at 1.5 gives 30.
            insPub.Sizes.ComboBWidth_R = fncMagnification(insPub.Sizes.ComboBWidth)
        End Set
    End Property

    <Description("内側余白（横方向）のピクセルを示します")> _
    Public Property MarginX() As Integer
        Get
            ' Added on each side of the header text area in _DGV_Paint, so a margin of 3 shrinks
            ' the text rectangle by 6 pixels in width.
            Return insPub.Sizes.MarginX
        End Get
        Set(ByVal Value As Integer)
            insPub.Sizes.MarginX = Value
        End Set
    End Property

    <Description("内側余白（縦方向）のピクセルを示します")> _
    Public Property MarginY() As Integer
        Get
            ' Added at top and bottom of the header text area in _DGV_Paint, as MarginX is at the
            ' sides.
            Return insPub.Sizes.MarginY
        End Get
        Set(ByVal Value As Integer)
            insPub.Sizes.MarginY = Value
        End Set
    End Property

    <Description("値がＮｕｌｌの場合の動作")> _
    Public Property NullCheck() As Boolean
        Get
            ' Stored in insPub.Systems for other parts of the program; this class does not read
            ' it.
            Return insPub.Systems.NullCheck
        End Get
        Set(ByVal Value As Boolean)
            insPub.Systems.NullCheck = Value
        End Set
    End Property

    ''' <summary>
    ''' A String property that takes the place of the inherited Object Tag for callers using this
    ''' type; some tag texts are read as settings instead of being stored.
    ''' </summary>
    Public Overloads Property Tag() As String
        Get
            ' Returns only the last tag that was not read as a setting.
            Return insPub.Systems.Tag
        End Get
        Set(ByVal value As String)
            Dim intP As Integer
            Dim strTag As String
            Dim strValue As String

            ' The whole text is upper-cased first, so setting names match in any case and a value
            ' such as true or True both become TRUE.
            strTag = UCase(value)
            ' Settings are found by InStr anywhere in the text and tested in this order, so a tag
            ' naming two settings applies only the first one matched here.
            If InStr(strTag, "BACKCOLOREXTMODE") > 0 Then
                intP = InStr(strTag, "=")
                ' Without an equals sign the setting is ignored and nothing is stored as the tag.
                If intP > 0 Then
                    strValue = Mid(strTag, intP + 1)
                    strValue = Trim(strValue)
                    ' Only TRUE or FALSE after the equals sign changes the mode; any other value
                    ' leaves it as it was.
                    If strValue = "TRUE" Then
                        insPub.Colors.BackColorExtMode = True
                    ElseIf strValue = "FALSE" Then
                        insPub.Colors.BackColorExtMode = False
                    Else
                    End If
                End If
            ElseIf InStr(strTag, "FOCUSBACKCOLOR") > 0 Then
                intP = InStr(strTag, "=")
                If intP > 0 Then
                    strValue = Mid(strTag, intP + 1)
                    strValue = Trim(strValue)
                    ' The value is read as an HTML colour, so FocusBackColor = #FF0000 gives pure
                    ' red.
                    insPub.Colors.FocusBackColor = System.Drawing.ColorTranslator.FromHtml(strValue)
                End If
            ElseIf InStr(strTag, "MAGNIFICATION") > 0 Then
                intP = InStr(strTag, "=")
                If intP > 0 Then
                    strValue = Mid(strTag, intP + 1)
                    strValue = Trim(strValue)
                    ' Val reads the leading number, so Magnification=1.5 sets 1.5, and the
                    ' Magnification setter then rescales the font as well.
                    Magnification = Val(strValue)
                End If
            ElseIf InStr(strTag, "READONLYBACKCOLOR") > 0 Then
                intP = InStr(strTag, "=")
                If intP > 0 Then
                    strValue = Mid(strTag, intP + 1)
                    strValue = Trim(strValue)
                    insPub.Colors.ReadOnlyBackColor = System.Drawing.ColorTranslator.FromHtml(strValue)
                End If
            Else
                ' Text that matches no setting is kept unchanged, in its original case, as the
                ' tag.
                insPub.Systems.Tag = value
            End If
        End Set
    End Property

    <Description("バージョン番号")> _
    Public ReadOnly Property Version() As String
        Get
            Return "2.00"
        End Get
    End Property

    ''' <summary>
    ''' Puts the cursor back on a cell after the caller moved focus elsewhere; returns False when an
    ''' error is set, the control is closed or there are no rows.
    ''' </summary>
    Public Function CellFocus() As Boolean
        Dim i As Integer

        CellFocus = False

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Function
        End If
        If bitClose = True Then
            Exit Function
        End If
        If insPub.Controls.DGV.RowCount = 0 Then
            Exit Function
        End If
        ' Only when both FocusedX and FocusedY are negative is there no earlier cell; then the
        ' first EditMode column of row 0 gets the cursor.
        If insPub.Cursors.FocusedX < 0 And insPub.Cursors.FocusedY < 0 Then
            ' With every column read-only there is no cell to start on, so the method returns
            ' False.
            If insPub.Systems.AllColumnReadOnly = True Then
                Exit Function
            End If
            ' If the loop finds no EditMode column, no move is made but the method still returns
            ' True.
            For i = 0 To insPub.Systems.ColumnCount - 1
                If insPub.Columns(i).EditType = CellEdit.EditMode Then
                    insPub.fncCellMove(i, 0)
                    Exit For
                End If
            Next
        Else
            ' When only one coordinate is missing it is taken as 0, so FocusedX 3 with FocusedY -1
            ' moves to column 3 of row 0.
            If insPub.Cursors.FocusedX < 0 Then
                insPub.Cursors.FocusedX = 0
            End If
            If insPub.Cursors.FocusedY < 0 Then
                insPub.Cursors.FocusedY = 0
            End If
            insPub.fncCellMove(insPub.Cursors.FocusedX, insPub.Cursors.FocusedY)
        End If
        CellFocus = True
    End Function

    ''' <summary>
    ''' Shuts the grid down until the next Init: bitClose makes every handler return, so the steps
    ''' after it cannot raise events while the grid is emptied.
    ''' </summary>
    Public Function Close() As Boolean
        bitClose = True
        ' The timers stopped here cannot tick after Close; their Tick handlers also return on
        ' bitClose.
        _Timer_Cursor.Stop()
        _Timer_Mouse.Stop()
        _Timer_Button.Stop()
        _Timer_Combo_Lost.Stop()
        _Timer_Combo_CL.Stop()
        _Timer_Combo_SubClick.Stop()
        _Timer_Combo_Text.Stop()
        _Timer_RowChange.Stop()

        ' Every editor is hidden so none is left over an emptied grid.
        insPub.Controls.TEXTE.Visible = False
        insPub.Controls.TEXTF.Visible = False
        insPub.Controls.COMG.Visible = False
        insPub.Controls.COMT.Visible = False
        insPub.Controls.COMB.Visible = False
        insPub.Controls.COML.Visible = False
        insPub.Controls.CHKB.Visible = False
        insPub.Controls.CHKL.Visible = False
        insPub.Controls.CHKT.Visible = False
        insPub.Controls.BUTT.Visible = False

        ' The table rows, the grid rows, the data set and the grid columns are all emptied, so a
        ' later CreateGrid builds on nothing left from before.
        insPub.DataSets.GridTable.Clear()
        Do While insPub.Controls.DGV.RowCount > 0
            insPub.Controls.DGV.Rows.Clear()
        Loop
        insPub.DataSets.GridDataSet.Clear()
        insPub.Controls.DGV.Columns.Clear()

        ' With the source dropped and ColumnCount 0, CreateGrid fails with Main_NoColumn until
        ' Init registers the columns again.
        insPub.DataSets.GridSource = Nothing
        insPub.Systems.ColumnCount = 0

        ' The Graphics made by CreateGrid or by the last paint is released here.
        insPub.Resources.dgvGraph.Dispose()

        Return True
    End Function

    ''' <summary>
    ''' Lays out every cell and header area, builds the GridTable columns and binds the grid to the
    ''' data. GridReMake True skips adding GridTable columns, since a DataTable rejects a second
    ''' column of the same name.
    ''' </summary>
    Public Function CreateGrid(Optional ByVal GridReMake As Boolean = False) As Boolean
        Dim bitEditCheck As Boolean
        Dim bitCheck As Boolean
        Dim i As Integer
        Dim W As Integer
        Dim LineNo As Integer
        Dim LineNo2 As Integer
        Dim CTX1 As Integer
        Dim CTX1R As Integer
        Dim CTY1 As Integer
        Dim CTY1R As Integer
        Dim CTY2 As Integer
        Dim CTY2R As Integer
        Dim Cloumn As DataGridViewLinkColumn
        Dim Scrol As Integer
        Dim FieldName As String
        Dim FieldNameBack As String
        Dim FieldNameFore As String

        CreateGrid = False
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Function
        End If
        ' Init must have run, as it sets InitEnd after registering the system columns.
        If insPub.Systems.InitEnd = False Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Main_NotInit, "CreateGrid", "", 0)
            Exit Function
        End If
        ' Init has already registered the five system columns, so five means no column of the user.
        If insPub.Systems.ColumnCount <= 5 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Main_NoColumn, "CreateGrid", "", 0)
            Exit Function
        End If
        ' Each call makes a new BindingSource; it is bound to the grid near the end of this
        ' method.
        insPub.DataSets.GridSource = New BindingSource()
        ' Every registered column needs a name, as that name is both the table column and the
        ' hidden grid column.
        For i = 0 To insPub.Systems.ColumnCount - 1
            If Len(insPub.Columns(i).Name) = 0 Then
                insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "CreateGrid", "", 0)
                Exit Function
            End If
        Next
        insPub.Controls.DGV.Visible = True
        insPub.Controls.DGV.Columns.Clear()
        insPub.Controls.DGV.EnableHeadersVisualStyles = False

        ' Totals of the line heights give the row and header heights, unscaled (_M) and scaled
        ' (_MR). With two lines of 20 and 18 at 1.5, the scaled lines are 30 and 27, RowHeight_M
        ' is 38 and RowHeight_MR 57 before the extra pixel below.
        insPub.Heights.RowHeight_M = 0
        insPub.Heights.HeaderHeight_M = 0
        insPub.Heights.RowHeight_MR = 0
        insPub.Heights.HeaderHeight_MR = 0
        For i = 0 To insPub.Sizes.Line - 1
            insPub.Heights.LineHeight_R(i) = fncMagnification(insPub.Heights.LineHeight(i))
            insPub.Heights.LineHeaderHeight_R(i) = fncMagnification(insPub.Heights.LineHeaderHeight(i))
            insPub.Heights.RowHeight_M = insPub.Heights.RowHeight_M + insPub.Heights.LineHeight(i)
            insPub.Heights.HeaderHeight_M = insPub.Heights.HeaderHeight_M + insPub.Heights.LineHeaderHeight(i)
            insPub.Heights.RowHeight_MR = insPub.Heights.RowHeight_MR + insPub.Heights.LineHeight_R(i)
            insPub.Heights.HeaderHeight_MR = insPub.Heights.HeaderHeight_MR + insPub.Heights.LineHeaderHeight_R(i)
        Next
        ' A row of more than one line gets one extra pixel in both heights, so the two lines in
        ' the example above give 39 and 58.
        If insPub.Sizes.Line > 1 Then
            insPub.Heights.RowHeight_M = insPub.Heights.RowHeight_M + 1
            insPub.Heights.RowHeight_MR = insPub.Heights.RowHeight_MR + 1
        End If

        insPub.Sizes.RowHeaderWidth_R = fncMagnification(insPub.Sizes.RowHeaderWidth)
        ' Every area is cleared first, so a column that is hidden or off every line keeps a zero
        ' area and stays inactive for paint and hit tests.
        For i = 0 To insPub.Systems.ColumnCount - 1
            insPub.Arias(i).CellX1 = 0
            insPub.Arias(i).CellY1 = 0
            insPub.Arias(i).CellX2 = 0
            insPub.Arias(i).CellY2 = 0
            insPub.Arias(i).CellX1_R = 0
            insPub.Arias(i).CellY1_R = 0
            insPub.Arias(i).CellX2_R = 0
            insPub.Arias(i).CellY2_R = 0

            insPub.Arias(i).CellHX1 = 0
            insPub.Arias(i).CellHY1 = 0
            insPub.Arias(i).CellHX2 = 0
            insPub.Arias(i).CellHY2 = 0
            insPub.Arias(i).CellHX1_R = 0
            insPub.Arias(i).CellHY1_R = 0
            insPub.Arias(i).CellHX2_R = 0
            insPub.Arias(i).CellHY2_R = 0

            insPub.Arias(i).CellActive = False
            insPub.Arias(i).HeaderActive = False
        Next
        For i = 0 To insPub.Sizes.Line - 1
            insPub.Heights.LineHeight_R(i) = fncMagnification(insPub.Heights.LineHeight(i))
            insPub.Heights.LineHeaderHeight_R(i) = fncMagnification(insPub.Heights.LineHeaderHeight(i))
        Next

        ' Header layout: on each line, columns are placed left to right from the row header edge.
        ' A header spanning HeaderLineNoFrom to HeaderLineNoTo is placed on its first line, and on
        ' its later lines its right edge is only carried on, so the next header on that line
        ' starts after it.
        For LineNo = 0 To insPub.Sizes.Line - 1
            CTX1 = insPub.Sizes.RowHeaderWidth
            CTX1R = insPub.Sizes.RowHeaderWidth_R
            For i = 0 To insPub.Systems.ColumnCount - 1
                bitCheck = True
                ' Hidden and system columns never get a header area.
                If insPub.Columns(i).EditType = CellEdit.NoDispMode Or insPub.Columns(i).EditType = CellEdit.SystemField Then
                    bitCheck = False
                Else
                    If insPub.Columns(i).HeaderVisible = False Then
                        bitCheck = False
                    End If
                    If insPub.Columns(i).HeaderLineNoFrom > LineNo Or LineNo > insPub.Columns(i).HeaderLineNoTo Then
                        bitCheck = False
                    End If
                End If
                If insPub.Controls.DGV.ColumnHeadersVisible = False Then
                    bitCheck = False
                End If

                If bitCheck = True Then
                    ' The left edge is one past the previous right edge. With a row header of 30,
                    ' a first header 100 wide spans 31 to 130, and one 80 wide after it spans 131
                    ' to 210.
                    If insPub.Columns(i).HeaderLineNoFrom = LineNo Then
                        insPub.Arias(i).CellHX1 = CTX1 + 1
                        insPub.Arias(i).CellHX2 = CTX1 + insPub.Columns(i).HeaderWidth
                        insPub.Arias(i).CellHX1_R = CTX1R + 1
                        ' The scaled right edge comes from scaling the unscaled edge, while the
                        ' scaled left edge follows the previous scaled edge, so scaled neighbours
                        ' still meet without a gap.
                        insPub.Arias(i).CellHX2_R = fncMagnification(insPub.Arias(i).CellHX2)
                        CTX1 = insPub.Arias(i).CellHX2
                        CTX1R = insPub.Arias(i).CellHX2_R

                        CTY1 = 0
                        CTY2 = 0
                        LineNo2 = 0
                        CTY1R = 0
                        CTY2R = 0

                        Do While LineNo2 < insPub.Sizes.Line
                            If LineNo2 < insPub.Columns(i).HeaderLineNoFrom Then
                                CTY1 = CTY1 + insPub.Heights.LineHeaderHeight(LineNo2)
                            End If
                            If LineNo2 <= insPub.Columns(i).HeaderLineNoTo Then
                                CTY2 = CTY2 + insPub.Heights.LineHeaderHeight(LineNo2)
                            End If

                            If LineNo2 < insPub.Columns(i).HeaderLineNoFrom Then
                                CTY1R = CTY1R + insPub.Heights.LineHeaderHeight_R(LineNo2)
                            End If
                            If LineNo2 <= insPub.Columns(i).HeaderLineNoTo Then
                                CTY2R = CTY2R + insPub.Heights.LineHeaderHeight_R(LineNo2)
                            End If

                            LineNo2 = LineNo2 + 1
                        Loop
                        insPub.Arias(i).CellHY1 = CTY1 + 1
                        insPub.Arias(i).CellHY2 = CTY2
                        insPub.Arias(i).CellHY1_R = CTY1R + 1
                        insPub.Arias(i).CellHY2_R = CTY2R
                        insPub.Arias(i).HeaderActive = True
                    Else
                        ' On a later line of a spanning header only its right edge is carried on,
                        ' so the header is not placed twice.
                        CTX1 = insPub.Arias(i).CellHX2
                        CTX1R = insPub.Arias(i).CellHX2_R
                    End If
                End If
            Next
        Next

        ' Cell layout works as the header layout above, but uses LineNoFrom, LineNoTo, Width and
        ' LineHeight; bitEditCheck stays True only if no laid-out column is EditMode.
        bitEditCheck = True
        For LineNo = 0 To insPub.Sizes.Line - 1
            CTX1 = insPub.Sizes.RowHeaderWidth
            CTX1R = insPub.Sizes.RowHeaderWidth_R
            For i = 0 To insPub.Systems.ColumnCount - 1
                bitCheck = True
                If insPub.Columns(i).EditType = CellEdit.NoDispMode Or insPub.Columns(i).EditType = CellEdit.SystemField Then
                    bitCheck = False
                Else
                    If insPub.Columns(i).LineNoFrom > LineNo Or LineNo > insPub.Columns(i).LineNoTo Then
                        bitCheck = False
                    End If
                End If

                If bitCheck = True Then
                    If insPub.Columns(i).LineNoFrom = LineNo Then
                        insPub.Arias(i).CellX1 = CTX1 + 1
                        insPub.Arias(i).CellX2 = CTX1 + insPub.Columns(i).Width
                        insPub.Arias(i).CellX1_R = CTX1R + 1
                        insPub.Arias(i).CellX2_R = fncMagnification(insPub.Arias(i).CellX2)
                        CTX1 = insPub.Arias(i).CellX2
                        CTX1R = insPub.Arias(i).CellX2_R

                        CTY1 = 0
                        CTY2 = 0
                        LineNo2 = 0
                        CTY1R = 0
                        CTY2R = 0
                        Do While LineNo2 < insPub.Sizes.Line
                            If LineNo2 < insPub.Columns(i).LineNoFrom Then
                                CTY1 = CTY1 + insPub.Heights.LineHeight(LineNo2)
                            End If
                            If LineNo2 <= insPub.Columns(i).LineNoTo Then
                                CTY2 = CTY2 + insPub.Heights.LineHeight(LineNo2)
                            End If

                            If LineNo2 < insPub.Columns(i).LineNoFrom Then
                                CTY1R = CTY1R + insPub.Heights.LineHeight_R(LineNo2)
                            End If
                            If LineNo2 <= insPub.Columns(i).LineNoTo Then
                                CTY2R = CTY2R + insPub.Heights.LineHeight_R(LineNo2)
                            End If

                            LineNo2 = LineNo2 + 1
                        Loop
                        insPub.Arias(i).CellY1 = CTY1 + 1
                        insPub.Arias(i).CellY2 = CTY2
                        insPub.Arias(i).CellY1_R = CTY1R + 1
                        insPub.Arias(i).CellY2_R = CTY2R
                        insPub.Arias(i).CellActive = True
                    Else
                        CTX1 = insPub.Arias(i).CellX2
                        CTX1R = insPub.Arias(i).CellX2_R
                    End If
                    ' Only columns that are laid out count here, so a hidden EditMode column does
                    ' not make the grid editable.
                    If insPub.Columns(i).EditType = CellEdit.EditMode Then
                        bitEditCheck = False
                    End If
                End If
            Next
        Next
        ' Read by CellFocus and _DGV_KeyPress to decide whether there is any cell to edit.
        insPub.Systems.AllColumnReadOnly = bitEditCheck

        ' W is the widest scaled right edge of any cell or header, less the scaled row header
        ' width: an edge of 315 with a row header of 45 gives a W of 270.
        W = 0
        For i = 0 To insPub.Systems.ColumnCount - 1
            If W < insPub.Arias(i).CellX2_R Then
                W = insPub.Arias(i).CellX2_R
            End If
        Next
        For i = 0 To insPub.Systems.ColumnCount - 1
            If W < insPub.Arias(i).CellHX2_R Then
                W = insPub.Arias(i).CellHX2_R
            End If
        Next
        W = W - insPub.Sizes.RowHeaderWidth_R

        ' Columns come only from fncColumnSetTextBox and the drawing column, and the user cannot
        ' add rows or resize anything, so the drawn areas always match the grid.
        insPub.Controls.DGV.AutoGenerateColumns = False
        insPub.Controls.DGV.AllowUserToAddRows = False
        insPub.Controls.DGV.AllowUserToResizeColumns = False
        insPub.Controls.DGV.AllowUserToResizeRows = False
        insPub.Controls.DGV.CurrentCell = Nothing
        insPub.Controls.DGV.Enabled = True

        insPub.Controls.DGV.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        insPub.Controls.DGV.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
        ' Schema of GridTable: each column gets its value column plus a back and a fore colour
        ' column holding HTML colour text. A combo column with ComboStringColumnName set also gets
        ' a string column and two Int64 columns for the filter and the option.
        If GridReMake = False Then
            For i = 0 To insPub.Systems.ColumnCount - 1
                If insPub.Columns(i).Type = ColumnType.DropDownList Then
                    If Len(insPub.Columns(i).ComboStringColumnName) > 0 Then
                        insPub.DataSets.GridTable.Columns.Add(insPub.Columns(i).ComboStringColumnName, System.Type.GetType("System.String"))
                        insPub.DataSets.GridTable.Columns.Add(insPub.Columns(i).ComboFilterColumnName, System.Type.GetType("System.Int64"))
                        insPub.DataSets.GridTable.Columns.Add(insPub.Columns(i).ComboOptionColumnName, System.Type.GetType("System.Int64"))
                    End If
                ElseIf insPub.Columns(i).Type = ColumnType.DropDown Then
                    If Len(insPub.Columns(i).ComboStringColumnName) > 0 Then
                        insPub.DataSets.GridTable.Columns.Add(insPub.Columns(i).ComboStringColumnName, System.Type.GetType("System.String"))
                        insPub.DataSets.GridTable.Columns.Add(insPub.Columns(i).ComboFilterColumnName, System.Type.GetType("System.Int64"))
                        insPub.DataSets.GridTable.Columns.Add(insPub.Columns(i).ComboOptionColumnName, System.Type.GetType("System.Int64"))
                    End If
                End If
                FieldName = insPub.Columns(i).Name
                FieldNameBack = insPub.Columns(i).ColorColumnNameBack
                FieldNameFore = insPub.Columns(i).ColorColumnNameFore

                ' Value types: CheckBox, DropDownList and Long are Int64, Decimal is Decimal, and
                ' every other type is stored as a String.
                Select Case insPub.Columns(i).Type
                    Case ColumnType.CheckBoxType
                        insPub.DataSets.GridTable.Columns.Add(FieldName, System.Type.GetType("System.Int64"))
                        insPub.DataSets.GridTable.Columns.Add(FieldNameBack, System.Type.GetType("System.String"))
                        insPub.DataSets.GridTable.Columns.Add(FieldNameFore, System.Type.GetType("System.String"))
                    Case ColumnType.DropDown
                        insPub.DataSets.GridTable.Columns.Add(FieldName, System.Type.GetType("System.String"))
                        insPub.DataSets.GridTable.Columns.Add(FieldNameBack, System.Type.GetType("System.String"))
                        insPub.DataSets.GridTable.Columns.Add(FieldNameFore, System.Type.GetType("System.String"))
                    Case ColumnType.DropDownList
                        insPub.DataSets.GridTable.Columns.Add(FieldName, System.Type.GetType("System.Int64"))
                        insPub.DataSets.GridTable.Columns.Add(FieldNameBack, System.Type.GetType("System.String"))
                        insPub.DataSets.GridTable.Columns.Add(FieldNameFore, System.Type.GetType("System.String"))
                    Case ColumnType.DateTimeType
                        insPub.DataSets.GridTable.Columns.Add(FieldName, System.Type.GetType("System.String"))
                        insPub.DataSets.GridTable.Columns.Add(FieldNameBack, System.Type.GetType("System.String"))
                        insPub.DataSets.GridTable.Columns.Add(FieldNameFore, System.Type.GetType("System.String"))
                    Case ColumnType.DateType
                        insPub.DataSets.GridTable.Columns.Add(FieldName, System.Type.GetType("System.String"))
                        insPub.DataSets.GridTable.Columns.Add(FieldNameBack, System.Type.GetType("System.String"))
                        insPub.DataSets.GridTable.Columns.Add(FieldNameFore, System.Type.GetType("System.String"))
                    Case ColumnType.DecimalType
                        insPub.DataSets.GridTable.Columns.Add(FieldName, System.Type.GetType("System.Decimal"))
                        insPub.DataSets.GridTable.Columns.Add(FieldNameBack, System.Type.GetType("System.String"))
                        insPub.DataSets.GridTable.Columns.Add(FieldNameFore, System.Type.GetType("System.String"))
                    Case ColumnType.LongType
                        insPub.DataSets.GridTable.Columns.Add(FieldName, System.Type.GetType("System.Int64"))
                        insPub.DataSets.GridTable.Columns.Add(FieldNameBack, System.Type.GetType("System.String"))
                        insPub.DataSets.GridTable.Columns.Add(FieldNameFore, System.Type.GetType("System.String"))
                    Case ColumnType.StringType
                        insPub.DataSets.GridTable.Columns.Add(FieldName, System.Type.GetType("System.String"))
                        insPub.DataSets.GridTable.Columns.Add(FieldNameBack, System.Type.GetType("System.String"))
                        insPub.DataSets.GridTable.Columns.Add(FieldNameFore, System.Type.GetType("System.String"))
                    Case ColumnType.TelNoType
                        insPub.DataSets.GridTable.Columns.Add(FieldName, System.Type.GetType("System.String"))
                        insPub.DataSets.GridTable.Columns.Add(FieldNameBack, System.Type.GetType("System.String"))
                        insPub.DataSets.GridTable.Columns.Add(FieldNameFore, System.Type.GetType("System.String"))
                    Case ColumnType.PostNoType
                        insPub.DataSets.GridTable.Columns.Add(FieldName, System.Type.GetType("System.String"))
                        insPub.DataSets.GridTable.Columns.Add(FieldNameBack, System.Type.GetType("System.String"))
                        insPub.DataSets.GridTable.Columns.Add(FieldNameFore, System.Type.GetType("System.String"))
                    Case ColumnType.ButtonType
                        insPub.DataSets.GridTable.Columns.Add(FieldName, System.Type.GetType("System.String"))
                        insPub.DataSets.GridTable.Columns.Add(FieldNameBack, System.Type.GetType("System.String"))
                        insPub.DataSets.GridTable.Columns.Add(FieldNameFore, System.Type.GetType("System.String"))
                    Case Else
                        ' An unknown type stores Main_NoColumn in ErrorNo; the rest of this method
                        ' still runs, and fncColumnSetTextBox, fncMagnification and later calls
                        ' then stop at their ErrorNo checks.
                        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Main_NoColumn, "CreateGrid", FieldName, 0)
                End Select
            Next
        End If

        ' Scrol is the widest the grid needs: content, scroll bar and border, plus the row header
        ' when one is shown. W 270, a scroll bar of 17 and a row header of 45 give 334, and a
        ' larger GridWidth is cut to that.
        insPub.Sizes.Scroll = SystemInformation.VerticalScrollBarWidth
        If insPub.Sizes.RowHeaderWidth_R < 5 Then
            Scrol = W + insPub.Sizes.Scroll + 3
        Else
            Scrol = W + insPub.Sizes.Scroll + 2 + insPub.Sizes.RowHeaderWidth_R
        End If
        If insPub.Sizes.GridWidth > Scrol Then
            insPub.Sizes.GridWidth = Scrol
        End If

        insPub.Controls.DGV.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        insPub.Controls.DGV.Width = fncMagnification(insPub.Sizes.GridWidth)
        insPub.Controls.DGV.Height = fncMagnification(insPub.Sizes.GridHeight)
        ' A scaled row header narrower than 5 pixels is hidden instead of drawn; the same limit
        ' leaves it out of Scrol above.
        If insPub.Sizes.RowHeaderWidth_R < 5 Then
            insPub.Controls.DGV.RowHeadersVisible = False
        Else
            insPub.Controls.DGV.RowHeadersWidth = insPub.Sizes.RowHeaderWidth_R
        End If
        ' Every grid row gets the full scaled height of all its lines, so one grid row holds one
        ' record with all its lines.
        insPub.Controls.DGV.RowTemplate.Height = insPub.Heights.RowHeight_MR
        insPub.Controls.DGV.ColumnHeadersHeight = insPub.Heights.HeaderHeight_MR
        ' The paint handlers dispose this Graphics and make a new one on each pass; Close disposes
        ' the last one.
        insPub.Resources.dgvGraph = insPub.Controls.DGV.CreateGraphics

        insPub.Controls.DGV.ColumnHeadersDefaultCellStyle.BackColor = insPub.Colors.HeaderBack
        insPub.Controls.DGV.RowHeadersDefaultCellStyle.BackColor = insPub.Colors.HeaderBack
        insPub.Controls.DGV.ForeColor = insPub.Colors.Fore
        insPub.Controls.DGV.DefaultCellStyle.BackColor = insPub.Colors.Back
        insPub.Controls.DGV.DefaultCellStyle.SelectionForeColor = insPub.Colors.HighlightLineFont
        insPub.Controls.DGV.DefaultCellStyle.SelectionBackColor = insPub.Colors.HighlightLineBack

        ' The one visible column is a link column named DispField and W wide; RowPostPaint draws
        ' every field over it, and _Timer_Cursor_Tick makes its cell the current cell.
        Cloumn = New DataGridViewLinkColumn()
        Cloumn.Name = insPub.Systems.DispField
        Cloumn.HeaderText = ""
        Cloumn.Visible = True
        Cloumn.Resizable = DataGridViewTriState.False
        Cloumn.SortMode = DataGridViewColumnSortMode.NotSortable
        Cloumn.Width = W
        insPub.Controls.DGV.Columns.Add(Cloumn)

        ' Each field becomes a hidden column bound to the table, so DGV.Item(fieldName, row) can
        ' read the field and its ReadOnly flag in RowPostPaint.
        For i = 0 To insPub.Systems.ColumnCount - 1
            fncColumnSetTextBox(i)
        Next
        insPub.FieldControl.FieldLoadEnd()

        ' The BindingSource sorts by GridSort and shows only rows whose EditField is 0 or more, so
        ' grid row numbers can differ from table row numbers; fncGridLineToRecordLine maps between
        ' them.
        insPub.DataSets.GridSource.DataSource = insPub.DataSets.GridDataSet.Tables(insPub.DataSets.GridTableName)
        insPub.DataSets.GridSource.Sort = insPub.DataSets.GridSort
        insPub.DataSets.GridSource.Filter = insPub.Systems.EditField & ">= 0"
        insPub.Controls.DGV.DataSource = insPub.DataSets.GridSource

        insPub.fncFormSize()

        ' A grid wider than the control is cut to the control and shows Controls(0), which
        ' fncCellGotFocus treats as the horizontal scroll bar; a control wider than the grid
        ' shrinks to fit it.
        insPub.Controls.DGV.Width = fncMagnification(insPub.Sizes.GridWidth)
        If Me.Width < insPub.Controls.DGV.Width Then
            insPub.Controls.DGV.Width = Me.Width
            insPub.Controls.DGV.Controls(0).Visible = True
        ElseIf Me.Width > insPub.Controls.DGV.Width Then
            Me.Width = insPub.Controls.DGV.Width
        End If
        If Me.Height < insPub.Controls.DGV.Height Then
            insPub.Controls.DGV.Height = Me.Height
        End If

        ' Marks the layout as built; Refresh then repaints headers and rows with the new areas.
        insPub.Systems.CreateEnd = True

        If insPub.Systems.SclollBar = ScrollBarType.HorizontalOff Then
            insPub.Controls.DGV.ScrollBars = ScrollBars.Vertical
        ElseIf insPub.Systems.SclollBar = ScrollBarType.VerticalOff Then
            insPub.Controls.DGV.ScrollBars = ScrollBars.Horizontal
        Else
            insPub.Controls.DGV.ScrollBars = ScrollBars.Both
        End If

        Me.Refresh()

        CreateGrid = True
    End Function

    ''' <summary>
    ''' Binds the control to its form and registers the system columns; it must run before
    ''' CreateGrid, and it clears bitClose so the handlers start working. FormName must not be
    ''' Nothing, as its Name is read.
    ''' </summary>
    Public Function Init(ByVal FormName As System.Windows.Forms.Control) As Boolean
        Init = False
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Function
        End If

        bitClose = False
        insPub.Controls.MeForm = Me
        insPub.Controls.MasterForm = FormName
        insPub.Controls.MasterFormName = FormName.Name
        insPub.Controls.MasterControl = Me.Name
        ' The table is named after this control and the data set after the form and control
        ' together, so a form Form1 holding DbGridEx1 gives a data set named Form1DbGridEx1.
        insPub.DataSets.GridTableName = insPub.Controls.MasterControl
        insPub.DataSets.GridDataSetName = insPub.Controls.MasterFormName & insPub.Controls.MasterControl

        insText.fncInit()
        insCombo.fncInit()

        ' InitEnd is False while the columns are cleared and True only once fncColumnClear has
        ' run, and CreateGrid refuses to run until it is True.
        insPub.Systems.InitEnd = False
        insPub.fncColumnClear()
        insPub.Systems.InitEnd = True

        Init = True
    End Function

    ''' <summary>
    ''' GridLine is the row as shown in the grid and RecordLine the matching row of GridTable from
    ''' fncGridLineToRecordLine; they differ once sort or filter reorder rows.
    ''' </summary>
    Public Event AddressChange(ByVal ColumnName As String, ByVal GridLine As Integer, ByVal RecordLine As Integer)
    Public Event CellValueChange(ByVal ColumnName As String, ByVal GridLine As Integer, ByVal RecordLine As Integer)
    Public Event CellEndEdit(ByVal ColumnName As String, ByVal GridLine As Integer, ByVal RecordLine As Integer)
    Public Event LastCell(ByVal ColumnName As String, ByVal GridLine As Integer, ByVal RecordLine As Integer)
    Public Event MouseClick(ByVal MousePointX As Integer, ByVal MousePointY As Integer, ByVal MouseLeftButton As Boolean, ByVal MouseRightButton As Boolean)
    Public Event DoubleClick(ByVal ColumnName As String, ByVal GridLine As Integer, ByVal RecordLine As Integer, ByVal MouseLeftButton As Boolean, ByVal MouseRightButton As Boolean)
    Public Event ComboClick(ByVal ColumnName As String, ByVal GridLine As Integer, ByVal RecordLine As Integer, ByVal MouseLeftButton As Boolean, ByVal MouseRightButton As Boolean)
    Public Event ButtonClick(ByVal ColumnName As String, ByVal GridLine As Integer, ByVal RecordLine As Integer)
    Public Event GotFocus(sender As Object, e As System.EventArgs)
    Public Event LostFocus(sender As Object, e As System.EventArgs)
    Public Event RowChange(GridLine As Integer)

    ''' <summary>
    ''' Focus on the control itself is passed on to the grid, whose GotFocus raises the public
    ''' GotFocus event.
    ''' </summary>
    Private Sub DbGridEx_GotFocus(sender As Object, e As System.EventArgs) Handles Me.GotFocus
        _DGV.Focus()
    End Sub

    ''' <summary>
    ''' Presses on the control outside the grid are handled like grid presses; the mouse point comes
    ''' from Cursor.Position in this control's coordinates, not from e, so all handlers report the
    ''' same point space.
    ''' </summary>
    Private Sub DbGridEx_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Dim pt As Point = System.Windows.Forms.Cursor.Position
        Dim spt As Point = Me.PointToClient(pt)
        Dim X As Integer
        Dim Y As Integer

        X = spt.X
        Y = spt.Y

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        ' Marks the press as coming from the mouse; fncClick clears it again when the press lands
        ' on the cell whose editor is already open.
        insPub.Systems.MouseClick = True
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            insPub.Systems.MuseLButton = True
            insPub.Systems.MuseRButton = False
            Call fncClick()
        ElseIf e.Button = System.Windows.Forms.MouseButtons.Right Then
            insPub.Systems.MuseLButton = False
            insPub.Systems.MuseRButton = True
            Call fncClick()
        End If
        ' The public MouseClick is raised for every press, whichever button, after any cell move.
        Call fncMouseClick(X, Y)
    End Sub

    ''' <summary>
    ''' The layout sizes follow the control, so the next CreateGrid starts from the new size and
    ''' clamps GridWidth there.
    ''' </summary>
    Private Sub DbGridEx_SizeChanged(sender As Object, e As System.EventArgs) Handles Me.SizeChanged
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        _DGV.Width = Me.Width
        _DGV.Height = Me.Height
        insPub.Sizes.GridWidth = Me.Width
        insPub.Sizes.GridHeight = Me.Height
    End Sub

    Private Sub _Button_Click(sender As Object, e As System.EventArgs) Handles _Button.Click
        Dim dspx As Integer
        Dim dspy As Integer
        Dim rcdy As Integer
        Dim colnam As String

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If

        ' ButtonDispX and ButtonDispY name the cell the button was opened on; EventLock on that
        ' column suppresses the event.
        dspx = insPub.Jobs.ButtonDispX
        dspy = insPub.Jobs.ButtonDispY
        If insPub.Columns(dspx).EventLock = True Then
            Exit Sub
        End If
        rcdy = insPub.fncGridLineToRecordLine(dspy)
        colnam = insPub.Columns(dspx).Name
        RaiseEvent ButtonClick(colnam, dspy, rcdy)
    End Sub

    Private Sub _Button_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Button.GotFocus
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        ' GotFoucs records that focus is inside the grid group, so _DGV_GotFocus does not raise
        ' GotFocus again when focus comes back to the grid.
        insPub.Events.GotFoucs = True
    End Sub

    Private Sub _Button_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Button.LostFocus
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        ' The button is closed first, then the group check decides whether focus left the whole
        ' control; only then are FocusX and FocusY cleared and LostFocus raised.
        Call insButton.Evt_LostFocus()
        insPub.Events.GotFoucs = insPub.fncLostFocusCheck()
        If insPub.Events.GotFoucs = False Then
            insPub.Cursors.FocusX = -1
            insPub.Cursors.FocusY = -1
            RaiseEvent LostFocus(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' A press on the button records which mouse button was used and reports MouseClick;
    ''' ButtonClick itself comes from the Click handler.
    ''' </summary>
    Private Sub _Button_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _Button.MouseDown
        Dim pt As Point = System.Windows.Forms.Cursor.Position
        Dim spt As Point = Me.PointToClient(pt)
        Dim X As Integer
        Dim Y As Integer

        X = spt.X
        Y = spt.Y

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If

        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            insPub.Systems.MuseLButton = True
            insPub.Systems.MuseRButton = False
        ElseIf e.Button = System.Windows.Forms.MouseButtons.Right Then
            insPub.Systems.MuseLButton = False
            insPub.Systems.MuseRButton = True
        End If
        Call fncMouseClick(X, Y)
    End Sub

    ''' <summary>
    ''' A wheel turn over an open editor closes it through the helper rather than scrolling it with
    ''' the rows.
    ''' </summary>
    Private Sub _Button_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _Button.MouseWheel
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        Call insButton.Evt_LostFocus()
    End Sub

    Private Sub _Button_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles _Button.PreviewKeyDown
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        ' Tab moves on before the key reaches the button, so focus leaves by the grid's own cell
        ' order rather than the form's tab order.
        If e.KeyCode = Keys.Tab Then
            Call fncCellNextCheck(CellMoveMode.NextCell)
        End If
    End Sub

    ''' <summary>
    ''' A click toggles the check box: the helper stores the value, CellValueChange is raised unless
    ''' the column has EventLock, and focus goes to CHKT, which handles the keys.
    ''' </summary>
    Private Sub _CheckB_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _CheckB.Click
        Dim dspx As Integer
        Dim dspy As Integer
        Dim rcdy As Integer
        Dim colnam As String

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        Call insCheck.Evt_ValueChanged()

        dspx = insPub.Jobs.CheckDispX
        dspy = insPub.Jobs.CheckDispY
        If insPub.Columns(dspx).EventLock = False Then
            rcdy = insPub.fncGridLineToRecordLine(dspy)
            colnam = insPub.Columns(dspx).Name
            RaiseEvent CellValueChange(colnam, dspy, rcdy)
        End If
        insPub.Controls.CHKT.Focus()
    End Sub

    Private Sub _CheckB_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _CheckB.GotFocus
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        ' The box part never keeps focus; CHKT takes it so Space and the arrow keys reach
        ' _CheckT_KeyDown and _CheckT_PreviewKeyDown.
        insPub.Events.GotFoucs = True
        insPub.Controls.CHKT.Focus()
    End Sub

    Private Sub _CheckB_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _CheckB.LostFocus
        Dim dspy As Integer
        Dim colnam As String

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        ' The helper closes the check editor only when fncLostFocusCheckBoxCheck returns False.
        If insPub.fncLostFocusCheckBoxCheck() = False Then
            Call insCheck.Evt_LostFocus()
        End If
        insPub.Events.GotFoucs = insPub.fncLostFocusCheck()
        If insPub.Events.GotFoucs = False Then
            RaiseEvent LostFocus(sender, e)
        End If
        ' CellEndEdit is raised once per check edit, because EdittingCheck is cleared right after.
        ' It names the cell the check box was opened on.
        If insPub.Jobs.EdittingCheck = True Then
            dspy = insPub.Jobs.CheckDispY
            colnam = insPub.Columns(insPub.Jobs.CheckDispX).Name
            If insPub.Columns(insPub.Jobs.CheckDispX).EventLock = False Then
                If insPub.Jobs.EdittingCheck = True Then
                    RaiseEvent CellEndEdit(colnam, dspy, insPub.Cursors.FocusRecordNo)
                End If
            End If
            insPub.Jobs.EdittingCheck = False
        End If
    End Sub

    ''' <summary>
    ''' Pressing the box part only records the button and reports MouseClick; the value changes in
    ''' the Click handler.
    ''' </summary>
    Private Sub _CheckB_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _CheckB.MouseDown
        Dim pt As Point = System.Windows.Forms.Cursor.Position
        Dim spt As Point = Me.PointToClient(pt)
        Dim X As Integer
        Dim Y As Integer

        X = spt.X
        Y = spt.Y

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            insPub.Systems.MuseLButton = True
            insPub.Systems.MuseRButton = False
        ElseIf e.Button = System.Windows.Forms.MouseButtons.Right Then
            insPub.Systems.MuseLButton = False
            insPub.Systems.MuseRButton = True
        End If
        Call fncMouseClick(X, Y)
    End Sub

    Private Sub _CheckB_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _CheckB.MouseWheel
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        Call insCheck.Evt_LostFocus()
    End Sub

    ''' <summary>
    ''' Clicking the label part only moves focus to CHKT; it does not toggle the value.
    ''' </summary>
    Private Sub _CheckL_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _CheckL.Click
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        insPub.Controls.CHKT.Focus()
    End Sub

    ''' <summary>
    ''' Unlike a press on the box part, a press on the label part also runs fncClick, which may move
    ''' the cursor.
    ''' </summary>
    Private Sub _CheckL_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _CheckL.MouseDown
        Dim pt As Point = System.Windows.Forms.Cursor.Position
        Dim spt As Point = Me.PointToClient(pt)
        Dim X As Integer
        Dim Y As Integer

        X = spt.X
        Y = spt.Y

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            insPub.Systems.MuseLButton = True
            insPub.Systems.MuseRButton = False
            Call fncClick()
        ElseIf e.Button = System.Windows.Forms.MouseButtons.Right Then
            insPub.Systems.MuseLButton = False
            insPub.Systems.MuseRButton = True
            Call fncClick()
        End If
        Call fncMouseClick(X, Y)
    End Sub

    Private Sub _CheckL_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _CheckL.MouseWheel
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        Call insCheck.Evt_LostFocus()
    End Sub

    Private Sub _CheckT_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _CheckT.GotFocus
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        insPub.Events.GotFoucs = True
    End Sub

    ''' <summary>
    ''' Space toggles the check box from the keyboard the same way a click does, and is ignored
    ''' while EditLock is set.
    ''' </summary>
    Private Sub _CheckT_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _CheckT.KeyDown
        Dim dspx As Integer
        Dim dspy As Integer
        Dim rcdy As Integer
        Dim colnam As String

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        If insPub.Systems.EditLock = True Then
            Exit Sub
        End If
        If e.KeyCode = Keys.Space Then
            If insPub.Controls.CHKB.Checked = True Then
                insPub.Controls.CHKB.Checked = False
            Else
                insPub.Controls.CHKB.Checked = True
            End If
            Call insCheck.Evt_ValueChanged()
            dspx = insPub.Jobs.CheckDispX
            dspy = insPub.Jobs.CheckDispY
            If insPub.Columns(dspx).EventLock = False Then
                rcdy = insPub.fncGridLineToRecordLine(dspy)
                colnam = insPub.Columns(dspx).Name
                RaiseEvent CellValueChange(colnam, dspy, rcdy)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same steps as _CheckB_LostFocus: close unless focus stays in the check parts, raise
    ''' LostFocus if the group lost focus, then raise CellEndEdit once for an edited check.
    ''' </summary>
    Private Sub _CheckT_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _CheckT.LostFocus
        Dim dspy As Integer
        Dim colnam As String

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        If insPub.fncLostFocusCheckBoxCheck() = False Then
            Call insCheck.Evt_LostFocus()
        End If
        insPub.Events.GotFoucs = insPub.fncLostFocusCheck()
        If insPub.Events.GotFoucs = False Then
            RaiseEvent LostFocus(sender, e)
        End If

        ' CellEndEdit names the cell the check box was opened on.
        If insPub.Jobs.EdittingCheck = True Then
            dspy = insPub.Jobs.CheckDispY
            colnam = insPub.Columns(insPub.Jobs.CheckDispX).Name

            If insPub.Columns(insPub.Jobs.CheckDispX).EventLock = False Then
                If insPub.Jobs.EdittingCheck = True Then
                    RaiseEvent CellEndEdit(colnam, dspy, insPub.Cursors.FocusRecordNo)
                End If
            End If
            insPub.Jobs.EdittingCheck = False
        End If
    End Sub

    Private Sub _CheckT_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _CheckT.MouseDown
        Dim pt As Point = System.Windows.Forms.Cursor.Position
        Dim spt As Point = Me.PointToClient(pt)
        Dim X As Integer
        Dim Y As Integer

        X = spt.X
        Y = spt.Y

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            insPub.Systems.MuseLButton = True
            insPub.Systems.MuseRButton = False
        ElseIf e.Button = System.Windows.Forms.MouseButtons.Right Then
            insPub.Systems.MuseLButton = False
            insPub.Systems.MuseRButton = True
        End If
        Call fncMouseClick(X, Y)
    End Sub

    Private Sub _CheckT_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _CheckT.MouseWheel
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        Call insCheck.Evt_LostFocus()
    End Sub

    Private Sub _CheckT_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles _CheckT.PreviewKeyDown

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        ' Each key hands the move to fncCellNextCheck before the key reaches the check box, so
        ' Enter, Tab and Right all go to the next cell.
        If e.KeyCode = Keys.Tab Then
            Call fncCellNextCheck(CellMoveMode.NextCell)
        ElseIf e.KeyCode = Keys.Return Then
            Call fncCellNextCheck(CellMoveMode.NextCell)
        ElseIf e.KeyCode = Keys.Right Then
            Call fncCellNextCheck(CellMoveMode.NextCell)
        ElseIf e.KeyCode = Keys.Left Then
            Call fncCellNextCheck(CellMoveMode.PerviousCell)
        ElseIf e.KeyCode = Keys.Up Then
            Call fncCellNextCheck(CellMoveMode.UpCell)
        ElseIf e.KeyCode = Keys.Down Then
            Call fncCellNextCheck(CellMoveMode.DownCell)
        End If
    End Sub

    Private Sub _ComboB_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _ComboB.GotFocus
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        insPub.Events.GotFoucs = True
    End Sub

    Private Sub _ComboB_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _ComboB.LostFocus
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        ' The combo is not closed here: the 50 ms TIMER_COMBO lets focus settle, so moving between
        ' combo parts is not taken as leaving the combo, and the tick raises LostFocus with this
        ' sender and e.
        Me.prvSender = sender
        Me.prvE = e
        insPub.Controls.TIMER_COMBO.Enabled = True
        insPub.Controls.TIMER_COMBO.Interval = 50
        insPub.Controls.TIMER_COMBO.Start()
    End Sub

    Private Sub _ComboB_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _ComboB.MouseDown
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If

        ' Set before anything else, so the lost-focus tick that this press starts is skipped and
        ' the combo stays open.
        prvJob_COM_Button = True
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            insPub.Systems.MuseLButton = True
            insPub.Systems.MuseRButton = False
            Call fncClick()
        ElseIf e.Button = System.Windows.Forms.MouseButtons.Right Then
            insPub.Systems.MuseLButton = False
            insPub.Systems.MuseRButton = True
            Call fncClick()
        End If
    End Sub

    ''' <summary>
    ''' The release reports ComboClick for the combo's cell, opens or closes the list through
    ''' Evt_ButtonClick, and starts the 50 ms timer that clears prvJob_COM_Button.
    ''' </summary>
    Private Sub _ComboB_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _ComboB.MouseUp
        Dim pt As Point = System.Windows.Forms.Cursor.Position
        Dim spt As Point = Me.PointToClient(pt)
        Dim X As Integer
        Dim Y As Integer
        Dim colnam As String

        X = spt.X
        Y = spt.Y

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        colnam = insPub.Columns(insPub.Jobs.ComboDispX).Name
        RaiseEvent ComboClick(colnam, insPub.Jobs.ComboDispY, insPub.fncGridLineToRecordLine(insPub.Jobs.ComboDispY), insPub.Systems.MuseLButton, insPub.Systems.MuseRButton)
        Call fncMouseClick(X, Y)
        Call insCombo.Evt_ButtonClick()
        insPub.Controls.TIMER_COMBOFCL.Interval = 50
        insPub.Controls.TIMER_COMBOFCL.Start()
    End Sub

    Private Sub _ComboB_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _ComboB.MouseWheel
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        Call insCombo.Evt_LostFocus()
    End Sub

    Private Sub _ComboG_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _ComboG.GotFocus
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        insPub.Events.GotFoucs = True
    End Sub

    ''' <summary>
    ''' Enter on the list picks its current row: the helper stores the choice, the list is hidden,
    ''' CellValueChange is raised and focus goes back to the text part. This handler does not check
    ''' bitClose.
    ''' </summary>
    Private Sub _ComboG_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _ComboG.KeyDown
        Dim dspy As Integer
        Dim dspx As Integer
        Dim rcdy As Integer
        Dim colnam As String

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If e.KeyCode = Keys.Enter Then
            dspy = insPub.Controls.COMG.CurrentCellAddress.Y
            Call insCombo.Evt_ComboGridClick(dspy)
            insPub.Controls.COMG.Visible = False
            dspx = insPub.Jobs.ComboDispX
            dspy = insPub.Jobs.ComboDispY
            If insPub.Columns(dspx).EventLock = False Then
                rcdy = insPub.fncGridLineToRecordLine(dspy)
                colnam = insPub.Columns(dspx).Name
                RaiseEvent CellValueChange(colnam, dspy, rcdy)
            End If
            insPub.Controls.COMT.Focus()
        End If
    End Sub

    Private Sub _ComboG_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _ComboG.LostFocus
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        ' Same delay as _ComboB_LostFocus, so moving from the list back to the text part does not
        ' close the combo.
        Me.prvSender = sender
        Me.prvE = e
        insPub.Controls.TIMER_COMBO.Enabled = True
        insPub.Controls.TIMER_COMBO.Interval = 50
        insPub.Controls.TIMER_COMBO.Start()
    End Sub

    Private Sub _ComboG_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _ComboG.MouseDown
        Dim pt As Point = System.Windows.Forms.Cursor.Position
        Dim spt As Point = Me.PointToClient(pt)
        Dim hti As DataGridView.HitTestInfo
        Dim dspx As Integer
        Dim dspy As Integer
        Dim X As Integer
        Dim Y As Integer
        Dim rcdy As Integer
        Dim colnam As String

        X = spt.X
        Y = spt.Y
        ' The hit test uses e in the list grid's own coordinates, since the picked row is a row of
        ' the list, not of the main grid.
        hti = CType(sender, DataGridView).HitTest(e.X, e.Y)

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        ' The flag is set before fncClick below, so that call returns at once and the press is not
        ' tested against the main grid; it is cleared 100 ms later.
        Me.prvJob_COM_SubGridCrick = True
        Me._Timer_Combo_SubClick.Enabled = True
        Me._Timer_Combo_SubClick.Interval = 100
        Me._Timer_Combo_SubClick.Start()
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            insPub.Systems.MuseLButton = True
            insPub.Systems.MuseRButton = False
            Call fncClick()
        ElseIf e.Button = System.Windows.Forms.MouseButtons.Right Then
            insPub.Systems.MuseLButton = False
            insPub.Systems.MuseRButton = True
            Call fncClick()
        End If
        Call fncMouseClick(X, Y)

        ' The row under the press is taken as the choice, then the list closes and the change is
        ' reported as for Enter in _ComboG_KeyDown.
        dspy = hti.RowIndex
        Call insCombo.Evt_ComboGridClick(dspy)
        insPub.Controls.COMG.Visible = False
        dspx = insPub.Jobs.ComboDispX
        dspy = insPub.Jobs.ComboDispY
        If insPub.Columns(dspx).EventLock = False Then
            rcdy = insPub.fncGridLineToRecordLine(dspy)
            colnam = insPub.Columns(dspx).Name
            RaiseEvent CellValueChange(colnam, dspy, rcdy)
        End If
        insPub.Controls.COMT.Focus()
    End Sub

    Private Sub _ComboL_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _ComboL.Click
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        ' Clicking the label part closes the list and returns focus to the text part.
        insPub.Controls.COMG.Visible = False
        _ComboT.Focus()
    End Sub

    Private Sub _ComboL_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _ComboL.MouseDown
        Dim pt As Point = System.Windows.Forms.Cursor.Position
        Dim spt As Point = Me.PointToClient(pt)
        Dim X As Integer
        Dim Y As Integer

        X = spt.X
        Y = spt.Y

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            insPub.Systems.MuseLButton = True
            insPub.Systems.MuseRButton = False
            Call fncClick()
        ElseIf e.Button = System.Windows.Forms.MouseButtons.Right Then
            insPub.Systems.MuseLButton = False
            insPub.Systems.MuseRButton = True
            Call fncClick()
        End If
        Call fncMouseClick(X, Y)
    End Sub

    Private Sub _ComboL_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _ComboL.MouseWheel
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        Call insCombo.Evt_LostFocus()
    End Sub

    Private Sub _ComboT_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _ComboT.Click
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        ' Clicking the text part closes the list, unless the focused column uses the word search,
        ' whose list follows the typed text.
        If insPub.Cursors.FocusX < 0 Then
            insPub.Controls.COMG.Visible = False
        Else
            If insPub.Columns(insPub.Cursors.FocusX).ComboWordSearch = False Then
                insPub.Controls.COMG.Visible = False
            End If
        End If
    End Sub

    Private Sub _ComboT_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _ComboT.GotFocus
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        insPub.Events.GotFoucs = True
    End Sub

    ''' <summary>
    ''' Handles the character after _ComboT_PreviewKeyDown has seen its key: Enter is swallowed,
    ''' Down moves focus into an open list, and a typed character is reported and starts the search
    ''' timer.
    ''' </summary>
    Private Sub _ComboT_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _ComboT.KeyPress
        Dim dspx As Integer
        Dim dspy As Integer
        Dim rcdy As Integer
        Dim colnam As String

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        ' Enter is swallowed, since PreviewKeyDown has already moved the cursor for it.
        If e.KeyChar = ControlChars.Cr Then
            e.Handled = True
            Exit Sub
        End If
        ' Down is swallowed here; if PreviewKeyDown just opened the list, focus moves into it.
        If prvComboKeyCode = Keys.Down Then
            If insPub.Controls.COMG.Visible = True Then
                insPub.Controls.COMG.Focus()
            End If
            e.Handled = True
            Exit Sub
        End If
        ' Each key checked from here on returns before CellValueChange is raised and before the
        ' search timer starts. KeyPress carries only the character, so the key is the one
        ' PreviewKeyDown kept.
        If prvComboKeyCode = Keys.Left Then
            Exit Sub
        End If
        If prvComboKeyCode = Keys.Right Then
            Exit Sub
        End If
        If prvComboKeyCode = Keys.Up Then
            Exit Sub
        End If
        If prvComboKeyCode = Keys.Escape Then
            Exit Sub
        End If
        If prvComboKeyCode = Keys.Insert Then
            Exit Sub
        End If
        If prvComboKeyCode = Keys.Home Then
            Exit Sub
        End If
        If prvComboKeyCode = Keys.End Then
            Exit Sub
        End If
        If prvComboKeyCode = Keys.PageDown Then
            Exit Sub
        End If
        If prvComboKeyCode = Keys.PageUp Then
            Exit Sub
        End If
        If prvComboKeyCode = Keys.PrintScreen Then
            Exit Sub
        End If
        If prvComboKeyCode = Keys.Scroll Then
            Exit Sub
        End If
        If prvComboKeyCode = Keys.Pause Then
            Exit Sub
        End If
        If prvComboKeyCode = Keys.NumLock Then
            Exit Sub
        End If
        If prvComboKeyCode = Keys.F1 Then
            Exit Sub
        End If
        If prvComboKeyCode = Keys.F2 Then
            Exit Sub
        End If
        If prvComboKeyCode = Keys.F3 Then
            Exit Sub
        End If
        If prvComboKeyCode = Keys.F4 Then
            Exit Sub
        End If
        If prvComboKeyCode = Keys.F5 Then
            Exit Sub
        End If
        If prvComboKeyCode = Keys.F6 Then
            Exit Sub
        End If
        If prvComboKeyCode = Keys.F7 Then
            Exit Sub
        End If
        If prvComboKeyCode = Keys.F8 Then
            Exit Sub
        End If
        If prvComboKeyCode = Keys.F9 Then
            Exit Sub
        End If
        If prvComboKeyCode = Keys.F10 Then
            Exit Sub
        End If
        If prvComboKeyCode = Keys.F11 Then
            Exit Sub
        End If
        If prvComboKeyCode = Keys.F12 Then
            Exit Sub
        End If

        ' A typed character reports CellValueChange for the combo's cell unless the column has
        ' EventLock.
        dspx = insPub.Jobs.ComboDispX
        dspy = insPub.Jobs.ComboDispY
        If insPub.Columns(dspx).EventLock = False Then
            rcdy = insPub.fncGridLineToRecordLine(dspy)
            colnam = insPub.Columns(dspx).Name
            RaiseEvent CellValueChange(colnam, dspy, rcdy)
        End If

        ' The search runs in _Timer_Combo_Text_Tick 50 ms later and reads the combo text as it is
        ' then.
        _Timer_Combo_Text.Interval = 50
        _Timer_Combo_Text.Enabled = True
        _Timer_Combo_Text.Start()
    End Sub

    Private Sub _ComboT_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _ComboT.LostFocus
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        ' Same delayed close as the other combo parts, so the tick can tell whether focus moved to
        ' the list or the button.
        Me.prvSender = sender
        Me.prvE = e
        insPub.Controls.TIMER_COMBO.Enabled = True
        insPub.Controls.TIMER_COMBO.Interval = 50
        insPub.Controls.TIMER_COMBO.Start()
    End Sub

    Private Sub _ComboT_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _ComboT.MouseDown
        Dim pt As Point = System.Windows.Forms.Cursor.Position
        Dim spt As Point = Me.PointToClient(pt)
        Dim X As Integer
        Dim Y As Integer

        X = spt.X
        Y = spt.Y

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            insPub.Systems.MuseLButton = True
            insPub.Systems.MuseRButton = False
        ElseIf e.Button = System.Windows.Forms.MouseButtons.Right Then
            insPub.Systems.MuseLButton = False
            insPub.Systems.MuseRButton = True
        End If
        Call fncMouseClick(X, Y)
    End Sub

    Private Sub _ComboT_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _ComboT.MouseWheel
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        Call insCombo.Evt_LostFocus()
    End Sub

    ''' <summary>
    ''' Keeps the key for _ComboT_KeyPress and moves the cursor before the combo acts on Return, Tab
    ''' and the arrows. Down opens a closed list instead of moving; other keys can turn on
    ''' one-character overtype.
    ''' </summary>
    Private Sub _ComboT_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles _ComboT.PreviewKeyDown
        Dim inttex As Integer
        Dim inttxt As Integer

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        prvComboKeyCode = e.KeyCode
        ' Backspace only edits the text, so it leaves the cursor and the selection alone.
        If e.KeyCode = Keys.Back Then
            Exit Sub
        ElseIf e.KeyCode = Keys.Return Or e.KeyCode = Keys.Tab Then
            Call fncCellNextCheck(CellMoveMode.NextCell)
        ElseIf e.KeyCode = Keys.Right Then
            Call fncCellNextCheck(CellMoveMode.NextCell)
        ElseIf e.KeyCode = Keys.Left Then
            Call fncCellNextCheck(CellMoveMode.PerviousCell)
        ElseIf e.KeyCode = Keys.Up Then
            Call fncCellNextCheck(CellMoveMode.UpCell)
        ElseIf e.KeyCode = Keys.Down Then
            ' With the text part shown and the list closed, Down opens the list and focuses it;
            ' with the list open or no combo shown it moves to the cell below.
            If insPub.Controls.COMT.Visible = True Then
                If insPub.Controls.COMG.Visible = False Then
                    Call insCombo.Evt_ButtonClick()
                    insPub.Controls.COMG.Focus()
                Else
                    Call fncCellNextCheck(CellMoveMode.DownCell)
                End If
            Else
                Call fncCellNextCheck(CellMoveMode.DownCell)
            End If
        Else
            ' While the text, counted by fncByteLen, is no longer than MaxLength, one character is
            ' selected so the next typed key replaces it: MaxLength 10 and a 3-byte text select
            ' one character at the caret.
            inttex = insPub.Controls.COMT.MaxLength
            inttxt = insPub.fncByteLen(insPub.Controls.COMT.Text)
            If inttex >= inttxt Then
                insPub.Controls.COMT.SelectionLength = 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' RowChange is not raised here; _Timer_RowChange_Tick raises it 50 ms later with the row that
    ''' is current by then.
    ''' </summary>
    Private Sub _DGV_CurrentCellChanged(sender As Object, e As System.EventArgs) Handles _DGV.CurrentCellChanged
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        _Timer_RowChange.Interval = 50
        _Timer_RowChange.Enabled = True
        _Timer_RowChange.Start()
    End Sub

    Private Sub _DGV_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _DGV.GotFocus
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        ' The public GotFocus is raised only when focus enters the grid group from outside; the
        ' editors set GotFoucs so moving between them and the grid raises nothing.
        If insPub.Events.GotFoucs = False Then
            RaiseEvent GotFocus(sender, e)
        End If
        insPub.Events.GotFoucs = True
    End Sub

    Private Sub _DGV_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _DGV.KeyPress
        Dim dsp As Integer
        Dim rcd As Integer
        Dim col As String

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        ' With an editable column, Enter and Tab are swallowed here, as the editors'
        ' PreviewKeyDown handlers do the moves.
        If insPub.Systems.AllColumnReadOnly = False Then
            If e.KeyChar = ControlChars.Cr Or e.KeyChar = ControlChars.Tab Then
                e.Handled = True
                Exit Sub
            End If
        Else
            ' With every column read-only no editor opens, so the grid handles Enter itself: in
            ' DoubleClickMode it raises DoubleClick for the focused cell.
            If e.KeyChar = ControlChars.Tab Then
                e.Handled = True
                Exit Sub
            End If
            If e.KeyChar <> ControlChars.Cr Then
                Exit Sub
            End If
            e.Handled = True
            If insPub.Systems.EnterKeyMode = EnterKey.DoubleClickMode Then
                dsp = insPub.Cursors.FocusY
                rcd = insPub.fncGridLineToRecordLine(dsp)
                col = insPub.Columns(insPub.Cursors.FocusX).Name
                RaiseEvent DoubleClick(col, dsp, rcd, insPub.Systems.MuseLButton, insPub.Systems.MuseRButton)
            ElseIf insPub.Systems.EnterKeyMode = EnterKey.NextCellMode Then
            End If
        End If
    End Sub

    Private Sub _DGV_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _DGV.LostFocus
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        ' Focus leaving the grid counts only when it went outside the whole group. The cursor is
        ' then cleared, and an open combo is closed by TIMER_COMBO 100 ms later unless focus went
        ' into the combo.
        insPub.Events.GotFoucs = insPub.fncLostFocusCheck()
        If insPub.Events.GotFoucs = False Then
            RaiseEvent LostFocus(sender, e)
            insPub.Cursors.FocusX = -1
            insPub.Cursors.FocusY = -1
            If insPub.fncLostFocusComboCheck() = False Then
                Me.prvSender = sender
                Me.prvE = e
                insPub.Controls.TIMER_COMBO.Enabled = True
                insPub.Controls.TIMER_COMBO.Interval = 100
                insPub.Controls.TIMER_COMBO.Start()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The press is read before the grid acts on it, as .NET raises CellMouseDown. Mono's grid makes
    ''' the pressed cell current, and scrolls a row that is not fully shown into view, before it
    ''' raises CellMouseDown, so fncClick would count the hit from the rows after that scroll. A
    ''' press on no cell or header is left alone, as .NET raises no CellMouseDown for it.
    ''' </summary>
    Private Sub _DGV_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _DGV.MouseDown
        ' Presses that hit no cell or header return before any state changes.
        If _DGV.HitTest(e.X, e.Y).Type = DataGridViewHitTestType.None Then
            Exit Sub
        End If
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        insPub.Systems.MouseClick = True
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            insPub.Systems.MuseLButton = True
            insPub.Systems.MuseRButton = False
            Call fncClick()
        ElseIf e.Button = System.Windows.Forms.MouseButtons.Right Then
            insPub.Systems.MuseLButton = False
            insPub.Systems.MuseRButton = True
            Call fncClick()
        End If
    End Sub

    ''' <summary>
    ''' Draws the column headers over the grid after it paints: for each active header a frame and
    ''' its text, clipped by fncClipAria.
    ''' </summary>
    Private Sub _DGV_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles _DGV.Paint
        Dim myPen As Pen
        Dim x As Integer
        Dim X1 As Integer
        Dim X2 As Integer
        Dim Y1 As Integer
        Dim Y2 As Integer
        Dim LOffset As Integer
        Dim dspString As String

        If bitClose = True Then
            Exit Sub
        End If

        ' The header font is scaled here, while the cell font size is rescaled by the
        ' Magnification setter and used as it is in RowPostPaint.
        Dim Font As New Font(insPub.Fonts.HeaderFontName, CSng(insPub.Fonts.HeaderFontSize * insPub.Sizes.Magnification))
        Dim StrFormat As New StringFormat()

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Font.Dispose()
            StrFormat.Dispose()
            Exit Sub
        End If
        If insPub.Controls.DGV.ColumnHeadersVisible = False Then
            Font.Dispose()
            StrFormat.Dispose()
            Exit Sub
        End If

        ' The Graphics of the last paint is released before a new one takes its place.
        insPub.Resources.dgvGraph.Dispose()
        insPub.Resources.dgvGraph = insPub.Controls.DGV.CreateGraphics
        insPub.Resources.dgvGraph.SetClip(insPub.fncClipAria())

        For x = 0 To insPub.Systems.ColumnCount - 1
            ' Only headers that CreateGrid laid out are drawn; fncAriaMake leaves the header
            ' rectangle in insPub.Jobs.
            If insPub.Arias(x).HeaderActive = True Then
                ' A header starting on the first line draws its top edge one pixel lower.
                If insPub.Columns(x).HeaderLineNoFrom = 0 Then
                    LOffset = 1
                Else
                    LOffset = 0
                End If
                dspString = insPub.Columns(x).HeaderText
                Call insPub.fncAriaMake(x, 0, True)
                X1 = insPub.Jobs.X1
                X2 = insPub.Jobs.X2
                Y1 = insPub.Jobs.Y1
                Y2 = insPub.Jobs.Y2

                ' Top and left edges use HeaderLine2 and right and bottom edges HeaderLine1,
                ' giving the frame a light and a dark side.
                myPen = New Pen(insPub.Colors.HeaderLine2, 1)
                insPub.Resources.dgvGraph.DrawLine(myPen, X1, Y1 + LOffset, X2 - 1, Y1 + LOffset)
                myPen.Dispose()
                myPen = New Pen(insPub.Colors.HeaderLine2, 1)
                insPub.Resources.dgvGraph.DrawLine(myPen, X1, Y1 + LOffset, X1, Y2)
                myPen.Dispose()
                myPen = New Pen(insPub.Colors.HeaderLine1, 1)
                insPub.Resources.dgvGraph.DrawLine(myPen, X2, Y1 + LOffset, X2, Y2)
                myPen.Dispose()
                myPen = New Pen(insPub.Colors.HeaderLine1, 1)
                insPub.Resources.dgvGraph.DrawLine(myPen, X1, Y2, X2 + 1, Y2)
                myPen.Dispose()

                myPen = New Pen(insPub.Colors.HeaderLine2, 1)
                ' The outer left and right edges of the grid are drawn in black on each pass of
                ' the loop.
                insPub.Resources.dgvGraph.DrawLine(Pens.Black, insPub.Controls.DGV.Width - 1, 0, insPub.Controls.DGV.Width - 1, insPub.Controls.DGV.Height - 1)
                myPen.Dispose()
                myPen = New Pen(insPub.Colors.HeaderLine2, 1)
                insPub.Resources.dgvGraph.DrawLine(Pens.Black, 0, 0, 0, insPub.Controls.DGV.Height - 1)
                myPen.Dispose()

                If insPub.Columns(x).HeaderVisible = True Then
                    ' The text is inset by MarginX and MarginY on each side and aligned by the
                    ' column's Position.
                    Call fncCellString(X1 + insPub.Sizes.MarginX, Y1 + insPub.Sizes.MarginY, X2 - insPub.Sizes.MarginX, Y2 - insPub.Sizes.MarginY, dspString, insPub.Columns(x).Position, Font)
                End If
            End If
        Next

        Font.Dispose()
        StrFormat.Dispose()
    End Sub

    ''' <summary>
    ''' Draws every field of one grid row over the drawing column, after choosing colours. The row's
    ''' record is looked up through fncGridLineToRecordLine, so the cell drawn is always the record
    ''' shown at that position after sorting and filtering.
    ''' </summary>
    Private Sub _DGV_RowPostPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowPostPaintEventArgs) Handles _DGV.RowPostPaint
        Dim bitReadOnly As Boolean
        Dim RowNo As Integer
        Dim X1 As Integer
        Dim X2 As Integer
        Dim Y1 As Integer
        Dim Y2 As Integer
        Dim i As Integer
        Dim RecordLine As Integer
        Dim dspData As Object
        Dim dspInt As Integer
        Dim dspBack As Color
        Dim dspFore As Color
        Dim dspCellBack As Color
        Dim dspCellFore As Color
        Dim dspCurrentRow As Integer
        Dim dspString As String
        Dim fldString As String

        If bitClose = True Then
            Exit Sub
        End If

        Dim Font As New Font(insPub.Fonts.FontName, insPub.Fonts.FontSize)

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Font.Dispose()
            Exit Sub
        End If

        ' RowPostEvent is True while a row is being drawn and set back to False once it is done.
        insPub.Systems.RowPostEvent = True

        ' The Graphics of the last row is released before a new one takes its place.
        insPub.Resources.dgvGraph.Dispose()
        insPub.Resources.dgvGraph = insPub.Controls.DGV.CreateGraphics

        ' Any error while drawing sets ErrorNo to System_Error, which stops the whole control from
        ' then on.
        On Error GoTo ErrorProc

        RowNo = e.RowIndex
        dspFore = insPub.Colors.Fore
        dspBack = insPub.Colors.Back
        dspCurrentRow = insPub.Controls.DGV.CurrentCellAddress.Y
        ' Row colour: the current row takes the highlight colours when HighlightLine is on; other
        ' rows may take MultiFont and MultiBack by MultiMode.
        If RowNo = dspCurrentRow Then
            If insPub.Colors.HighlightLine = True Then
                dspFore = insPub.Colors.HighlightLineFont
                dspBack = insPub.Colors.HighlightLineBack
            End If
        ElseIf ((RowNo \ 2) * 2) = RowNo Then
            If insPub.Colors.MultiMode = RowMultiColor.EvenLine Or insPub.Colors.MultiMode = RowMultiColor.AllLine Then
                dspFore = insPub.Colors.MultiFont
                dspBack = insPub.Colors.MultiBack
            End If
        Else
            If insPub.Colors.MultiMode = RowMultiColor.OddLine Or insPub.Colors.MultiMode = RowMultiColor.AllLine Then
                dspFore = insPub.Colors.MultiFont
                dspBack = insPub.Colors.MultiBack
            End If
        End If

        insPub.Resources.dgvGraph.SetClip(insPub.fncClipAria())
        RecordLine = insPub.fncGridLineToRecordLine(RowNo)
        For i = 0 To insPub.Systems.ColumnCount - 1
            If insPub.Arias(i).CellActive Then
                insPub.fncAriaMake(i, RowNo, False)
                X1 = insPub.Jobs.X1
                X2 = insPub.Jobs.X2
                Y1 = insPub.Jobs.Y1
                Y2 = insPub.Jobs.Y2
                fldString = insPub.Columns(i).Name
                dspData = insPub.DataSets.GridTable.Rows(RecordLine).Item(fldString)

                ' Cell colours are chosen in order and each later rule wins: the row colour, the
                ' read-only colour, the column's own colours, then the record's colour columns.
                dspCellBack = dspBack
                ' With BackColorExtMode on, a cell counts as read-only if its column is not
                ' EditMode, its bound grid cell is ReadOnly, or the row's LockField equals
                ' LineLockMode.Lock.
                If insPub.Colors.BackColorExtMode = True Then
                    bitReadOnly = False
                    If insPub.Columns(i).EditType <> CellEdit.EditMode Then
                        bitReadOnly = True
                    End If
                    fldString = insPub.Columns(i).Name
                    If insPub.Controls.DGV.Item(fldString, RowNo).ReadOnly = True Then
                        bitReadOnly = True
                    End If
                    dspInt = CInt(insPub.Controls.DGV.Item(insPub.Systems.LockField, RowNo).Value)
                    If dspInt = LineLockMode.Lock Then
                        bitReadOnly = True
                    End If
                    If bitReadOnly = True Then
                        dspCellBack = insPub.Colors.ReadOnlyBackColor
                    End If
                End If

                dspCellFore = dspFore

                If IsDBNull(insPub.Columns(i).ColorBack) = False Then
                    If insPub.Columns(i).ColorBack <> "" Then
                        dspCellBack = System.Drawing.ColorTranslator.FromHtml(insPub.Columns(i).ColorBack)
                    End If
                End If
                If IsDBNull(insPub.Columns(i).ColorFore) = False Then
                    If insPub.Columns(i).ColorFore <> "" Then
                        dspCellFore = System.Drawing.ColorTranslator.FromHtml(insPub.Columns(i).ColorFore)
                    End If
                End If
                ' The record's own colour columns hold HTML colours and take priority over
                ' everything above when they are not null or empty.
                fldString = insPub.Columns(i).ColorColumnNameBack
                If IsDBNull(insPub.DataSets.GridTable.Rows(RecordLine).Item(fldString)) = False Then
                    If CStr(insPub.DataSets.GridTable.Rows(RecordLine).Item(fldString)) <> "" Then
                        dspCellBack = System.Drawing.ColorTranslator.FromHtml(CStr(insPub.DataSets.GridTable.Rows(RecordLine).Item(fldString)))
                    End If
                End If
                fldString = insPub.Columns(i).ColorColumnNameFore
                If IsDBNull(insPub.DataSets.GridTable.Rows(RecordLine).Item(fldString)) = False Then
                    If CStr(insPub.DataSets.GridTable.Rows(RecordLine).Item(fldString)) <> "" Then
                        dspCellFore = System.Drawing.ColorTranslator.FromHtml(CStr(insPub.DataSets.GridTable.Rows(RecordLine).Item(fldString)))
                    End If
                End If

                ' Each type is drawn by its helper; the cell rectangle it uses is the one
                ' fncAriaMake left in insPub.Jobs.
                Select Case insPub.Columns(i).Type
                    Case ColumnType.CheckBoxType
                        Call insCheck.fncCellDisp(i, RowNo, dspData, dspCellFore, dspCellBack)
                    Case ColumnType.DropDown
                        ' A combo cell draws with its filter value, and a null filter is taken as
                        ' 0.
                        If IsDBNull(insPub.DataSets.GridTable.Rows(RecordLine).Item(insPub.Columns(i).ComboFilterColumnName)) = True Then
                            dspInt = 0
                        Else
                            dspInt = CInt(insPub.DataSets.GridTable.Rows(RecordLine).Item(insPub.Columns(i).ComboFilterColumnName))
                        End If
                        ' A null DropDown value is drawn as empty text, while a null DropDownList
                        ' value is drawn as item 0.
                        If IsDBNull(dspData) = True Then
                            dspData = ""
                        End If
                        Call insCombo.fncCellDisp(i, RowNo, dspData, dspInt, dspCellFore, dspCellBack)
                    Case ColumnType.DropDownList
                        If IsDBNull(insPub.DataSets.GridTable.Rows(RecordLine).Item(insPub.Columns(i).ComboFilterColumnName)) = True Then
                            dspInt = 0
                        Else
                            dspInt = CInt(insPub.DataSets.GridTable.Rows(RecordLine).Item(insPub.Columns(i).ComboFilterColumnName))
                        End If
                        If IsDBNull(dspData) = True Then
                            dspData = 0
                        End If
                        Call insCombo.fncCellDisp(i, RowNo, dspData, dspInt, dspCellFore, dspCellBack)
                    Case ColumnType.DateTimeType
                        Call insText.fncCellDisp(i, RowNo, dspData, dspCellFore, dspCellBack)
                    Case ColumnType.DateType
                        Call insText.fncCellDisp(i, RowNo, dspData, dspCellFore, dspCellBack)
                    Case ColumnType.DecimalType
                        Call insText.fncCellDisp(i, RowNo, dspData, dspCellFore, dspCellBack)
                    Case ColumnType.LongType
                        Call insText.fncCellDisp(i, RowNo, dspData, dspCellFore, dspCellBack)
                    Case ColumnType.StringType
                        Call insText.fncCellDisp(i, RowNo, dspData, dspCellFore, dspCellBack)
                    Case ColumnType.TelNoType
                        Call insText.fncCellDisp(i, RowNo, dspData, dspCellFore, dspCellBack)
                    Case ColumnType.PostNoType
                        Call insText.fncCellDisp(i, RowNo, dspData, dspCellFore, dspCellBack)
                    Case ColumnType.ButtonType
                        Call insButton.fncCellDisp(i, RowNo, dspData, dspCellFore, dspCellBack)
                    Case Else
                End Select
            End If
        Next

        Font.Dispose()

        insPub.Systems.RowPostEvent = False

        On Error GoTo 0
        Exit Sub

ErrorProc:
        Font.Dispose()
        insMsg.ErrMsgDisp(Err.Description, Err.Number, "DbGridEx.RowPostPaint")
        insPub.ErrorNo = Message.ErrorCodes.System_Error
        On Error GoTo 0
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Removing rows can leave an open editor over a row that is gone, so each kind of open editor
    ''' is closed, and RowChange follows 50 ms later.
    ''' </summary>
    Private Sub _DGV_RowsRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowsRemovedEventArgs) Handles _DGV.RowsRemoved
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        ' The editors are closed only while focus is still inside the group; if it has left, their
        ' own LostFocus handlers have already run.
        If insPub.fncLostFocusCheck() = True Then
            If insPub.Controls.BUTT.Visible = True Then
                Call insButton.Evt_LostFocus()
            End If
            If insPub.fncLostFocusComboCheck() = True Then
                Call insCombo.Evt_LostFocus()
            End If
            If insPub.fncLostFocusTextCheck() = True Then
                Call insText.Evt_LostFocus()
            End If
            If insPub.fncLostFocusCheckBoxCheck() = True Then
                Call insCheck.Evt_LostFocus()
            End If
        End If

        _Timer_RowChange.Interval = 50
        _Timer_RowChange.Enabled = True
        _Timer_RowChange.Start()
    End Sub

    ''' <summary>
    ''' fncFirstRowSync runs before the error and closed checks, so it runs on every scroll.
    ''' </summary>
    Private Sub _DGV_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles _DGV.Scroll
        Call insPub.fncFirstRowSync()
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        ' An open editor sits over a cell that has just moved, so it is closed while focus is
        ' still in the group.
        If insPub.fncLostFocusCheck() = True Then
            If insPub.Controls.BUTT.Visible = True Then
                Call insButton.Evt_LostFocus()
            End If
            If insPub.fncLostFocusComboCheck() = True Then
                Call insCombo.Evt_LostFocus()
            End If
            If insPub.fncLostFocusTextCheck() = True Then
                Call insText.Evt_LostFocus()
            End If
            If insPub.fncLostFocusCheckBoxCheck() = True Then
                Call insCheck.Evt_LostFocus()
            End If
        End If
    End Sub

    Private Sub _TextE_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _TextE.GotFocus
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        ' The common text handling works on the control passed in, so the same handler code also
        ' serves other text boxes.
        Call insPub.TextBoxCommonEdit.Event_GotFocus(sender, e, insPub.Controls.TEXTE)
    End Sub

    Private Sub _TextE_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _TextE.KeyDown
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        Call insPub.TextBoxCommonEdit.Event_KeyDouwn(sender, e, insPub.Controls.TEXTE)

        ' EdittingText stays True until CellEndEdit is raised for the edit, in LostFocus or on a
        ' move by fncCellNextCheck.
        If insPub.TextBoxCommonEdit.TextEdited = True Then
            insPub.Jobs.EdittingText = True
        End If
    End Sub

    Private Sub _TextE_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _TextE.KeyPress
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        Call insPub.TextBoxCommonEdit.Event_KeyPress(sender, e, insPub.Controls.TEXTE)

        If insPub.TextBoxCommonEdit.TextEdited = True Then
            insPub.Jobs.EdittingText = True
        End If

    End Sub

    ''' <summary>
    ''' The order is closing the editor, the common text handling, the group LostFocus and then
    ''' CellEndEdit. The editor is closed first, so the focus that a range message asks back
    ''' cannot land in a hidden box. FocusX and FocusY are reset only when focus has left every
    ''' child.
    ''' </summary>
    Private Sub _TextE_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _TextE.LostFocus
        Dim dspy As Integer
        Dim colnam As String

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        Call insText.Evt_LostFocus()
        Call insPub.TextBoxCommonEdit.Event_LostFocus(sender, e, insPub.Controls.TEXTE)

        insPub.Events.GotFoucs = insPub.fncLostFocusCheck()
        If insPub.Events.GotFoucs = False Then
            RaiseEvent LostFocus(sender, e)
        End If

        ' CellEndEdit names the cell that was being edited, the one the editor was opened on.
        If insPub.Jobs.EdittingText = True Then
            dspy = insPub.Jobs.TextDispY
            colnam = insPub.Columns(insPub.Jobs.TextDispX).Name

            If insPub.Columns(insPub.Jobs.TextDispX).EventLock = False Then
                If insPub.Jobs.EdittingText = True Then
                    RaiseEvent CellEndEdit(colnam, dspy, insPub.Cursors.FocusRecordNo)
                End If
            End If
            insPub.Jobs.EdittingText = False
            insPub.TextBoxCommonEdit.TextEdited = False
        End If

        If insPub.Events.GotFoucs = False Then
            insPub.Cursors.FocusX = -1
            insPub.Cursors.FocusY = -1
        End If
    End Sub

    Private Sub _TextE_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _TextE.MouseClick
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        Call insPub.TextBoxCommonEdit.Event_MouseClick(sender, e, insPub.Controls.TEXTE)
    End Sub

    ''' <summary>
    ''' prvTextMode 1 marks the text change that may follow a press, which _TextE_TextChanged then
    ''' does not report.
    ''' </summary>
    Private Sub _TextE_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _TextE.MouseDown
        Dim pt As Point = System.Windows.Forms.Cursor.Position
        Dim spt As Point = Me.PointToClient(pt)
        Dim X As Integer
        Dim Y As Integer

        X = spt.X
        Y = spt.Y

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        prvTextMode = 1
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            insPub.Systems.MuseLButton = True
            insPub.Systems.MuseRButton = False
            Call fncClick()
        ElseIf e.Button = System.Windows.Forms.MouseButtons.Right Then
            insPub.Systems.MuseLButton = False
            insPub.Systems.MuseRButton = True
            Call fncClick()
        End If
        Call fncMouseClick(X, Y)
    End Sub

    Private Sub _TextE_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _TextE.MouseWheel
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        Call insText.Evt_LostFocus()
    End Sub

    Private Sub _TextE_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles _TextE.PreviewKeyDown
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        Call insPub.TextBoxCommonEdit.Event_PreviewKeyDown(sender, e, insPub.Controls.TEXTE)

        If insPub.TextBoxCommonEdit.TextEdited = True Then
            insPub.Jobs.EdittingText = True
        End If

        ' Set to 0 so text typed after this key is reported by _TextE_TextChanged.
        prvTextMode = 0
        ' Enter moves on only in a single-line box; in a multiline box it stays to add a line.
        If insPub.TextBoxCommonEdit.KeyEnter = True Then
            If insPub.Controls.TEXTE.Multiline = False Then
                Call fncCellNextCheck(CellMoveMode.NextCell)
            End If
        ElseIf insPub.TextBoxCommonEdit.KeyTab = True Then
            Call fncCellNextCheck(CellMoveMode.NextCell)
        ElseIf insPub.TextBoxCommonEdit.KeyCursorLeft = True Then
            Call fncCellNextCheck(CellMoveMode.PerviousCell)
        ElseIf insPub.TextBoxCommonEdit.KeyCursorRight = True Then
            Call fncCellNextCheck(CellMoveMode.NextCell)
        ElseIf insPub.TextBoxCommonEdit.KeyCursorUp = True Then
            Call fncCellNextCheck(CellMoveMode.UpCell)
        ElseIf insPub.TextBoxCommonEdit.KeyCursorDown = True Then
            Call fncCellNextCheck(CellMoveMode.DownCell)
        End If

    End Sub

    ''' <summary>
    ''' The common handling runs on every change, but CellValueChange is raised only for changes
    ''' after a key, when prvTextMode is 0.
    ''' </summary>
    Private Sub _TextE_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _TextE.TextChanged
        Dim dspy As Integer
        Dim dspx As Integer
        Dim rcdy As Integer
        Dim colnam As String

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        Call insPub.TextBoxCommonEdit.Event_TextChanged(sender, e, insPub.Controls.TEXTE)

        If insPub.TextBoxCommonEdit.TextEdited = True Then
            insPub.Jobs.EdittingText = True
        End If
        If prvTextMode = 0 Then
            dspy = insPub.Jobs.TextDispY
            dspx = insPub.Jobs.TextDispX
            If insPub.Columns(dspx).EventLock = False Then
                rcdy = insPub.fncGridLineToRecordLine(dspy)
                colnam = insPub.Columns(dspx).Name
                RaiseEvent CellValueChange(colnam, dspy, rcdy)
            End If
        End If
        ' The mode falls back to 0 after each change, so only the first change after a press or a
        ' move goes unreported.
        prvTextMode = 0
    End Sub

    Private Sub _TextF_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _TextF.MouseDown
        Dim pt As Point = System.Windows.Forms.Cursor.Position
        Dim spt As Point = Me.PointToClient(pt)
        Dim X As Integer
        Dim Y As Integer

        X = spt.X
        Y = spt.Y

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            insPub.Systems.MuseLButton = True
            insPub.Systems.MuseRButton = False
            Call fncClick()
        ElseIf e.Button = System.Windows.Forms.MouseButtons.Right Then
            insPub.Systems.MuseLButton = False
            insPub.Systems.MuseRButton = True
            Call fncClick()
        End If
        Call fncMouseClick(X, Y)
    End Sub

    Private Sub _TextF_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _TextF.MouseWheel
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        Call insText.Evt_LostFocus()
    End Sub

    ''' <summary>
    ''' TextF moves on only for Enter, Tab and Right; Left, Up and Down stay with the text box.
    ''' </summary>
    Private Sub _TextF_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles _TextF.PreviewKeyDown
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If

        If e.KeyCode = Keys.Return Or e.KeyCode = Keys.Tab Then
            Call fncCellNextCheck(CellMoveMode.NextCell)
        ElseIf e.KeyCode = Keys.Right Then
            Call fncCellNextCheck(CellMoveMode.NextCell)
        End If
    End Sub

    ''' <summary>
    ''' Started 100 ms after fncClick lands on a button cell: it raises ButtonClick for that cell
    ''' unless the column has EventLock.
    ''' </summary>
    Private Sub _Timer_Button_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Timer_Button.Tick
        Dim tmcount As Long
        Dim dspx As Integer
        Dim dspy As Integer
        Dim rcdy As Integer
        Dim colnam As String

        _Timer_Button.Stop()
        _Timer_Button.Enabled = False

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        ' Counts up to 100000 passes while a move is still pending in MoveX or MoveY, then goes on
        ' whether or not the move has finished.
        tmcount = 0
Loops:
        If insPub.Cursors.MoveX = -1 And insPub.Cursors.MoveY = -1 Then
        Else
            tmcount = tmcount + 1
            If tmcount <= 100000 Then
                GoTo Loops
            End If
        End If

        dspx = insPub.Jobs.ButtonDispX
        dspy = insPub.Jobs.ButtonDispY
        If insPub.Columns(dspx).EventLock = True Then
            Exit Sub
        End If
        rcdy = insPub.fncGridLineToRecordLine(dspy)
        colnam = insPub.Columns(dspx).Name
        RaiseEvent ButtonClick(colnam, dspy, rcdy)
    End Sub

    ''' <summary>
    ''' Ends the 50 ms window after a combo button release, so a later combo lost focus is handled
    ''' normally.
    ''' </summary>
    Private Sub _Timer_Combo_CL_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Timer_Combo_CL.Tick
        insPub.Controls.TIMER_COMBOFCL.Stop()
        insPub.Controls.TIMER_COMBOFCL.Enabled = False
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        prvJob_COM_Button = False
    End Sub

    ''' <summary>
    ''' Runs 50 or 100 ms after a combo part or the grid lost focus. A loss caused by the combo
    ''' button press is skipped once; otherwise the combo is closed unless focus is still in it, and
    ''' LostFocus and CellEndEdit are raised as needed.
    ''' </summary>
    Private Sub _Timer_Combo_Lost_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Timer_Combo_Lost.Tick
        Dim dspy As Integer
        Dim colnam As String

        insPub.Controls.TIMER_COMBO.Stop()
        insPub.Controls.TIMER_COMBO.Enabled = False

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        If prvJob_COM_Button = True Then
            prvJob_COM_Button = False
            Exit Sub
        End If

        ' The helper closes the combo only when fncLostFocusComboCheck returns False.
        If insPub.fncLostFocusComboCheck() = False Then
            Call insCombo.Evt_LostFocus()
        End If
        insPub.Events.GotFoucs = insPub.fncLostFocusCheck()
        If insPub.Events.GotFoucs = False Then
            insPub.Cursors.FocusX = -1
            insPub.Cursors.FocusY = -1
            RaiseEvent LostFocus(prvSender, prvE)
        End If

        ' CellEndEdit names the cell the combo was opened on.
        If insPub.Jobs.ComboDispX >= 0 And insPub.Jobs.ComboDispY >= 0 Then
            If insPub.Jobs.EdittingCombo = True Then
                dspy = insPub.Jobs.ComboDispY
                colnam = insPub.Columns(insPub.Jobs.ComboDispX).Name
                If insPub.Columns(insPub.Jobs.ComboDispX).EventLock = False Then
                    If insPub.Jobs.EdittingCombo = True Then
                        ' Combo_EndEditEvent_IsEnd makes CellEndEdit come once per edit, since
                        ' fncCellNextCheck sets the same flag when the edit ends by a key move.
                        If insPub.Jobs.Combo_EndEditEvent_IsEnd = False Then
                            insPub.Jobs.Combo_EndEditEvent_IsEnd = True
                            RaiseEvent CellEndEdit(colnam, dspy, insPub.Cursors.FocusRecordNo)
                        End If
                    End If
                End If
                insPub.Jobs.EdittingCombo = False
            End If
        End If
        prvJob_COM_Button = False
    End Sub

    ''' <summary>
    ''' Ends the window in which fncClick ignores presses after a click on the combo list.
    ''' </summary>
    Private Sub _Timer_Combo_SubClick_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Timer_Combo_SubClick.Tick
        _Timer_Combo_SubClick.Stop()
        _Timer_Combo_SubClick.Enabled = False
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        prvJob_COM_SubGridCrick = False
    End Sub

    ''' <summary>
    ''' The search word is taken from the combo text before the error check, then the helper handles
    ''' the change.
    ''' </summary>
    Private Sub _Timer_Combo_Text_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Timer_Combo_Text.Tick
        _Timer_Combo_Text.Stop()
        insPub.Systems.ComboSearchWord = insPub.Controls.COMT.Text
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        Call insCombo.Evt_TextChanged()
        ' With the word search on, the list is opened if closed, or else refilled by fncGridSet
        ' for the new word.
        If insPub.Columns(insPub.Cursors.FocusX).ComboWordSearch = True Then
            If insPub.Controls.COMG.Visible = False Then
                Call insCombo.Evt_ButtonClick()
            Else
                Call insCombo.fncGridSet(insPub.Cursors.FocusX)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Focuses the combo list once it is visible; the timer is started through insPub.Controls.
    ''' </summary>
    Private Sub _Timer_ComG_Focus_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _Timer_ComG_Focus.Tick
        insPub.Controls.TIMER_COMBOGRID_FOCUS.Stop()
        If insPub.Controls.COMG.Visible = True Then
            insPub.Controls.COMG.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Carries out the pending move held in MoveX and MoveY: scrolls the row into view, makes its
    ''' drawing cell current and opens the editor through fncCellGotFocus, then clears the move.
    ''' </summary>
    Private Sub _Timer_Cursor_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Timer_Cursor.Tick
        Dim frow As Integer
        Dim lrow As Integer

        insPub.Controls.TIMER_CURSOR.Stop()
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        If bitClose = True Then
            Exit Sub
        End If
        If insPub.Cursors.MoveX < 0 Then
            Exit Sub
        End If
        If insPub.Cursors.MoveY < 0 Then
            Exit Sub
        End If
        If insPub.Controls.DGV.RowCount = 0 Then
            Exit Sub
        End If
        ' A modal box, such as the range message of the editor being left, disables the form and
        ' ticks this timer in its own loop. The move waits until the box is closed and the focus
        ' has settled, or the editor it opens would lose that focus again at once.
        If insPub.Controls.DGV.CanFocus = False Then
            insPub.Controls.TIMER_CURSOR.Start()
            Exit Sub
        End If

        ' The fully shown rows run from frow to lrow: with frow 10 and 5 rows shown, lrow is 14.
        frow = insPub.Controls.DGV.FirstDisplayedScrollingRowIndex
        lrow = frow + insPub.Controls.DGV.DisplayedRowCount(False) - 1
        If lrow < 0 Then
            lrow = 0
        End If
        ' A row outside that range becomes the first shown row, so MoveY 20 scrolls to row 20. A
        ' row beyond RowCount cancels the move instead.
        If insPub.Cursors.MoveY < frow Or lrow < insPub.Cursors.MoveY Then
            If insPub.Controls.DGV.RowCount < insPub.Cursors.MoveY Then
                insPub.Cursors.MoveX = -1
                insPub.Cursors.MoveY = -1
                Exit Sub
            End If
            insPub.Controls.DGV.FirstDisplayedScrollingRowIndex = insPub.Cursors.MoveY
        End If

        ' The current cell is always the drawing column of the target row, since the field columns
        ' are hidden.
        insPub.Controls.DGV.CurrentCell = insPub.Controls.DGV.Item(insPub.Systems.DispField, insPub.Cursors.MoveY)

        ' MouseMode False here; fncCellGotFocus does not read it.
        Call fncCellGotFocus(insPub.Cursors.MoveX, insPub.Cursors.MoveY, False)

        insPub.Cursors.MoveX = -1
        insPub.Cursors.MoveY = -1
    End Sub

    Private Sub _Timer_Mouse_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Timer_Mouse.Tick
        _Timer_Mouse.Stop()
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Sub
        End If
        bitMouseDspan = False
    End Sub

    ''' <summary>
    ''' Runs in two passes. The first marks EdittingUpdate, runs the grid's LostFocus steps and
    ''' starts itself again 100 ms later; the second clears every editing flag, so no CellEndEdit
    ''' follows.
    ''' </summary>
    Private Sub _Timer_RecordUpdate_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Timer_RecordUpdate.Tick
        Me.insPub.Controls.TIMER_RECORDUPDATE.Stop()
        Me.insPub.Controls.TIMER_RECORDUPDATE.Enabled = False
        If Me.insPub.Jobs.EdittingUpdate = False Then
            Me.insPub.Jobs.EdittingUpdate = True
            Me._DGV_LostFocus(sender, e)
            Me.insPub.Controls.TIMER_RECORDUPDATE.Interval = 100
            Me.insPub.Controls.TIMER_RECORDUPDATE.Enabled = True
            Me.insPub.Controls.TIMER_RECORDUPDATE.Start()
        Else
            Me.insPub.Jobs.EdittingCheck = False
            Me.insPub.Jobs.EdittingCombo = False
            Me.insPub.Jobs.EdittingText = False
            Me.insPub.TextBoxCommonEdit.TextEdited = False
        End If
    End Sub

    ''' <summary>
    ''' Reports the current row, or -1 once the grid has no rows.
    ''' </summary>
    Private Sub _Timer_RowChange_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Timer_RowChange.Tick
        _Timer_RowChange.Stop()
        _Timer_RowChange.Enabled = False

        If bitClose = True Then
            Exit Sub
        End If
        If _DGV.RowCount > 0 Then
            RaiseEvent RowChange(Me._DGV.CurrentCell.RowIndex)
        Else
            RaiseEvent RowChange(-1)
        End If
    End Sub

    ''' <summary>
    ''' Opens the editor for a cell. It raises AddressChange for a new cell, scrolls the cell into
    ''' view, closes any editor of another kind and opens the right helper. When the cell's bottom
    ''' is below the visible area it only scrolls one row and returns True.
    ''' </summary>
    Private Function fncCellGotFocus(ByVal ColumnNo As Integer, _
            ByVal DispLine As Integer, _
            ByVal MouseMode As Boolean) As Boolean
        Dim intX1 As Integer
        Dim intY1 As Integer
        Dim intX2 As Integer
        Dim intY2 As Integer

        Dim rcdy As Integer
        Dim chrData As String

        Dim rctX1 As Integer
        Dim rctX2 As Integer

        Dim iLeft As Integer
        Dim iSlide As Integer
        Dim iValue As Integer

        fncCellGotFocus = False
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Function
        End If
        If insPub.Systems.EditLock = True Then
            Exit Function
        End If

        ' prvTextMode 2 keeps the text loaded into the editor from being reported as a change.
        prvTextMode = 2

        ' AddressChange is raised when fncCursorMoved returns False, before fncCursorSet records
        ' the new cell.
        If insPub.fncCursorMoved(ColumnNo, DispLine) = False Then
            If insPub.Columns(ColumnNo).EventLock = False Then
                chrData = insPub.Columns(ColumnNo).Name
                rcdy = insPub.fncGridLineToRecordLine(DispLine)
                RaiseEvent AddressChange(chrData, DispLine, rcdy)
            End If
        End If
        insPub.fncCursorSet(ColumnNo, DispLine)

        rctX1 = insPub.Controls.DGV.FirstDisplayedScrollingRowIndex
        rctX2 = insPub.Controls.DGV.DisplayedRowCount(True)

        Call insPub.fncAriaMake(ColumnNo, DispLine, False)

        intX1 = insPub.Jobs.X1
        intY1 = insPub.Jobs.Y1
        intX2 = insPub.Jobs.X2
        intY2 = insPub.Jobs.Y2

        ' Horizontal scroll only matters when Controls(0), the horizontal bar, is shown.
        If insPub.Controls.DGV.Controls(0).Visible = True Then
            ' A cell whose left edge is under the row header scrolls left by the overlap: row
            ' header 45, left edge 30 and offset 100 give an offset of 85.
            If intX1 < insPub.Sizes.RowHeaderWidth_R Then
                iLeft = insPub.Sizes.RowHeaderWidth_R - intX1
                iValue = insPub.Controls.DGV.HorizontalScrollingOffset - iLeft
                If iValue < 0 Then
                    iValue = 0
                End If
                insPub.Controls.DGV.HorizontalScrollingOffset = iValue
            Else
                ' The visible width is the grid width, less the vertical bar and 2 pixels when
                ' that bar shows: 400 less 19 is 381.
                iLeft = insPub.Controls.DGV.Width
                If insPub.Controls.DGV.Controls(1).Visible = True Then
                    iLeft = iLeft - insPub.Sizes.Scroll - 2
                End If
                ' A cell running past the right edge scrolls by its overflow, but never so far
                ' that its left edge goes under the row header.
                If iLeft < intX2 Then
                    iSlide = intX2 - iLeft
                    iLeft = intX1 - insPub.Sizes.RowHeaderWidth_R
                    ' Worked numbers: right edge 450 gives an overflow of 69; left edge 350 is 305
                    ' past a header of 45, so the offset grows by 69. A cell from 100 to 500 would
                    ' give 119 and 55, so the offset grows by only 55.
                    If iLeft < iSlide Then
                        iValue = insPub.Controls.DGV.HorizontalScrollingOffset + iLeft
                        If iValue < 0 Then
                            iValue = 0
                        End If
                        insPub.Controls.DGV.HorizontalScrollingOffset = iValue
                    Else
                        iValue = insPub.Controls.DGV.HorizontalScrollingOffset + iSlide
                        If iValue < 0 Then
                            iValue = 0
                        End If
                        insPub.Controls.DGV.HorizontalScrollingOffset = iValue
                    End If
                End If
            End If
        End If
        ' With the vertical bar shown, a cell whose bottom passes the visible height scrolls one
        ' row down and returns without opening an editor.
        If insPub.Controls.DGV.Controls(1).Visible = True Then
            iLeft = insPub.Controls.DGV.Height
            If insPub.Controls.DGV.Controls(0).Visible = True Then
                iLeft = iLeft - insPub.Sizes.Scroll
            End If
            If iLeft < intY2 Then
                insPub.Controls.DGV.FirstDisplayedScrollingRowIndex = rctX1 + 1
                fncCellGotFocus = True
                Exit Function
            End If
        End If

        ' The cursor moves and the grid takes focus before the editor opens, so a previous
        ' editor's LostFocus runs first.
        Call insPub.fncCellMove(ColumnNo, DispLine)

        Call insPub.Controls.DGV.Focus()

        'insCheck
        If insPub.Columns(ColumnNo).Type = ColumnType.CheckBoxType Then
            If insPub.Controls.BUTT.Visible = True Then
                Call insButton.Evt_LostFocus()
            ElseIf insPub.Controls.COMB.Visible = True Then
                Call insCombo.Evt_LostFocus()
            ElseIf insPub.Controls.COMG.Visible = True Then
                Call insCombo.Evt_LostFocus()
            ElseIf insPub.Controls.COML.Visible = True Then
                Call insCombo.Evt_LostFocus()
            ElseIf insPub.Controls.COMT.Visible = True Then
                Call insCombo.Evt_LostFocus()
            ElseIf insPub.Controls.TEXTE.Visible = True Then
                Call insText.Evt_LostFocus()
            ElseIf insPub.Controls.TEXTF.Visible = True Then
                Call insText.Evt_LostFocus()
            End If
            Call insCheck.Evt_GotFocus(ColumnNo, DispLine)
            ' When the check helper leaves prvFocusToClick True after opening, the value is
            ' reported as changed for that cell.
            If insCheck.prvFocusToClick = True Then
                If insPub.Columns(insPub.Jobs.CheckDispX).EventLock = False Then
                    rcdy = insPub.fncGridLineToRecordLine(insPub.Jobs.CheckDispY)
                    chrData = insPub.Columns(insPub.Jobs.CheckDispX).Name
                    RaiseEvent CellValueChange(chrData, insPub.Jobs.CheckDispY, rcdy)
                End If
            End If
            'insCombo
        ElseIf insPub.Columns(ColumnNo).Type = ColumnType.DropDownList Then
            If insPub.Controls.BUTT.Visible = True Then
                Call insButton.Evt_LostFocus()
            ElseIf insPub.Controls.CHKB.Visible = True Then
                Call insCheck.Evt_LostFocus()
            ElseIf insPub.Controls.CHKL.Visible = True Then
                Call insCheck.Evt_LostFocus()
            ElseIf insPub.Controls.CHKT.Visible = True Then
                Call insCheck.Evt_LostFocus()
            ElseIf insPub.Controls.TEXTE.Visible = True Then
                Call insText.Evt_LostFocus()
            ElseIf insPub.Controls.TEXTF.Visible = True Then
                Call insText.Evt_LostFocus()
            End If
            Call insCombo.Evt_GotFocus(ColumnNo, DispLine)
        ElseIf insPub.Columns(ColumnNo).Type = ColumnType.DropDown Then
            If insPub.Controls.BUTT.Visible = True Then
                Call insButton.Evt_LostFocus()
            ElseIf insPub.Controls.CHKB.Visible = True Then
                Call insCheck.Evt_LostFocus()
            ElseIf insPub.Controls.CHKL.Visible = True Then
                Call insCheck.Evt_LostFocus()
            ElseIf insPub.Controls.CHKT.Visible = True Then
                Call insCheck.Evt_LostFocus()
            ElseIf insPub.Controls.TEXTE.Visible = True Then
                Call insText.Evt_LostFocus()
            ElseIf insPub.Controls.TEXTF.Visible = True Then
                Call insText.Evt_LostFocus()
            End If
            Call insCombo.Evt_GotFocus(ColumnNo, DispLine)
        ElseIf insPub.Columns(ColumnNo).Type = ColumnType.DateTimeType Then
            If insPub.Controls.BUTT.Visible = True Then
                Call insButton.Evt_LostFocus()
            ElseIf insPub.Controls.CHKB.Visible = True Then
                Call insCheck.Evt_LostFocus()
            ElseIf insPub.Controls.CHKL.Visible = True Then
                Call insCheck.Evt_LostFocus()
            ElseIf insPub.Controls.CHKT.Visible = True Then
                Call insCheck.Evt_LostFocus()
            ElseIf insPub.Controls.COMB.Visible = True Then
                Call insCombo.Evt_LostFocus()
            ElseIf insPub.Controls.COMG.Visible = True Then
                Call insCombo.Evt_LostFocus()
            ElseIf insPub.Controls.COML.Visible = True Then
                Call insCombo.Evt_LostFocus()
            ElseIf insPub.Controls.COMT.Visible = True Then
                Call insCombo.Evt_LostFocus()
            End If
            Call insText.Evt_GotFocus(ColumnNo, DispLine)
        ElseIf insPub.Columns(ColumnNo).Type = ColumnType.DateType Then
            If insPub.Controls.BUTT.Visible = True Then
                Call insButton.Evt_LostFocus()
            ElseIf insPub.Controls.CHKB.Visible = True Then
                Call insCheck.Evt_LostFocus()
            ElseIf insPub.Controls.CHKL.Visible = True Then
                Call insCheck.Evt_LostFocus()
            ElseIf insPub.Controls.CHKT.Visible = True Then
                Call insCheck.Evt_LostFocus()
            ElseIf insPub.Controls.COMB.Visible = True Then
                Call insCombo.Evt_LostFocus()
            ElseIf insPub.Controls.COMG.Visible = True Then
                Call insCombo.Evt_LostFocus()
            ElseIf insPub.Controls.COML.Visible = True Then
                Call insCombo.Evt_LostFocus()
            ElseIf insPub.Controls.COMT.Visible = True Then
                Call insCombo.Evt_LostFocus()
            End If
            Call insText.Evt_GotFocus(ColumnNo, DispLine)
        ElseIf insPub.Columns(ColumnNo).Type = ColumnType.DecimalType Then
            If insPub.Controls.BUTT.Visible = True Then
                Call insButton.Evt_LostFocus()
            ElseIf insPub.Controls.CHKB.Visible = True Then
                Call insCheck.Evt_LostFocus()
            ElseIf insPub.Controls.CHKL.Visible = True Then
                Call insCheck.Evt_LostFocus()
            ElseIf insPub.Controls.CHKT.Visible = True Then
                Call insCheck.Evt_LostFocus()
            ElseIf insPub.Controls.COMB.Visible = True Then
                Call insCombo.Evt_LostFocus()
            ElseIf insPub.Controls.COMG.Visible = True Then
                Call insCombo.Evt_LostFocus()
            ElseIf insPub.Controls.COML.Visible = True Then
                Call insCombo.Evt_LostFocus()
            ElseIf insPub.Controls.COMT.Visible = True Then
                Call insCombo.Evt_LostFocus()
            End If
            Call insText.Evt_GotFocus(ColumnNo, DispLine)
        ElseIf insPub.Columns(ColumnNo).Type = ColumnType.LongType Then
            If insPub.Controls.BUTT.Visible = True Then
                Call insButton.Evt_LostFocus()
            ElseIf insPub.Controls.CHKB.Visible = True Then
                Call insCheck.Evt_LostFocus()
            ElseIf insPub.Controls.CHKL.Visible = True Then
                Call insCheck.Evt_LostFocus()
            ElseIf insPub.Controls.CHKT.Visible = True Then
                Call insCheck.Evt_LostFocus()
            ElseIf insPub.Controls.COMB.Visible = True Then
                Call insCombo.Evt_LostFocus()
            ElseIf insPub.Controls.COMG.Visible = True Then
                Call insCombo.Evt_LostFocus()
            ElseIf insPub.Controls.COML.Visible = True Then
                Call insCombo.Evt_LostFocus()
            ElseIf insPub.Controls.COMT.Visible = True Then
                Call insCombo.Evt_LostFocus()
            End If
            Call insText.Evt_GotFocus(ColumnNo, DispLine)
        ElseIf insPub.Columns(ColumnNo).Type = ColumnType.StringType Then
            If insPub.Controls.BUTT.Visible = True Then
                Call insButton.Evt_LostFocus()
            ElseIf insPub.Controls.CHKB.Visible = True Then
                Call insCheck.Evt_LostFocus()
            ElseIf insPub.Controls.CHKL.Visible = True Then
                Call insCheck.Evt_LostFocus()
            ElseIf insPub.Controls.CHKT.Visible = True Then
                Call insCheck.Evt_LostFocus()
            ElseIf insPub.Controls.COMB.Visible = True Then
                Call insCombo.Evt_LostFocus()
            ElseIf insPub.Controls.COMG.Visible = True Then
                Call insCombo.Evt_LostFocus()
            ElseIf insPub.Controls.COML.Visible = True Then
                Call insCombo.Evt_LostFocus()
            ElseIf insPub.Controls.COMT.Visible = True Then
                Call insCombo.Evt_LostFocus()
            End If
            Call insText.Evt_GotFocus(ColumnNo, DispLine)
        ElseIf insPub.Columns(ColumnNo).Type = ColumnType.PostNoType Then
            If insPub.Controls.BUTT.Visible = True Then
                Call insButton.Evt_LostFocus()
            ElseIf insPub.Controls.CHKB.Visible = True Then
                Call insCheck.Evt_LostFocus()
            ElseIf insPub.Controls.CHKL.Visible = True Then
                Call insCheck.Evt_LostFocus()
            ElseIf insPub.Controls.CHKT.Visible = True Then
                Call insCheck.Evt_LostFocus()
            ElseIf insPub.Controls.COMB.Visible = True Then
                Call insCombo.Evt_LostFocus()
            ElseIf insPub.Controls.COMG.Visible = True Then
                Call insCombo.Evt_LostFocus()
            ElseIf insPub.Controls.COML.Visible = True Then
                Call insCombo.Evt_LostFocus()
            ElseIf insPub.Controls.COMT.Visible = True Then
                Call insCombo.Evt_LostFocus()
            End If
            Call insText.Evt_GotFocus(ColumnNo, DispLine)
        ElseIf insPub.Columns(ColumnNo).Type = ColumnType.TelNoType Then
            If insPub.Controls.BUTT.Visible = True Then
                Call insButton.Evt_LostFocus()
            ElseIf insPub.Controls.CHKB.Visible = True Then
                Call insCheck.Evt_LostFocus()
            ElseIf insPub.Controls.CHKL.Visible = True Then
                Call insCheck.Evt_LostFocus()
            ElseIf insPub.Controls.CHKT.Visible = True Then
                Call insCheck.Evt_LostFocus()
            ElseIf insPub.Controls.COMB.Visible = True Then
                Call insCombo.Evt_LostFocus()
            ElseIf insPub.Controls.COMG.Visible = True Then
                Call insCombo.Evt_LostFocus()
            ElseIf insPub.Controls.COML.Visible = True Then
                Call insCombo.Evt_LostFocus()
            ElseIf insPub.Controls.COMT.Visible = True Then
                Call insCombo.Evt_LostFocus()
            End If
            Call insText.Evt_GotFocus(ColumnNo, DispLine)
        ElseIf insPub.Columns(ColumnNo).Type = ColumnType.ButtonType Then
            If insPub.Controls.CHKB.Visible = True Then
                Call insCheck.Evt_LostFocus()
            ElseIf insPub.Controls.CHKL.Visible = True Then
                Call insCheck.Evt_LostFocus()
            ElseIf insPub.Controls.CHKT.Visible = True Then
                Call insCheck.Evt_LostFocus()
            ElseIf insPub.Controls.COMB.Visible = True Then
                Call insCombo.Evt_LostFocus()
            ElseIf insPub.Controls.COMG.Visible = True Then
                Call insCombo.Evt_LostFocus()
            ElseIf insPub.Controls.COML.Visible = True Then
                Call insCombo.Evt_LostFocus()
            ElseIf insPub.Controls.COMT.Visible = True Then
                Call insCombo.Evt_LostFocus()
            ElseIf insPub.Controls.TEXTE.Visible = True Then
                Call insText.Evt_LostFocus()
            ElseIf insPub.Controls.TEXTF.Visible = True Then
                Call insText.Evt_LostFocus()
            End If
            Call insButton.Evt_GotFocus(ColumnNo, DispLine)
        End If
        ' The LostFocus of the editor left above runs inside DGV.Focus(). While a range message it
        ' shows holds the focus, the LostFocus handlers find focus in no part of the grid and clear
        ' FocusX and FocusY, so they are set again for the cell whose editor is now open.
        insPub.Cursors.FocusX = ColumnNo
        insPub.Cursors.FocusY = DispLine

        fncCellGotFocus = True
    End Function

    ''' <summary>
    ''' Moves from the focused cell in the given direction: the edited value is stored first, the
    ''' next cell is computed and moved to, then LastCell and CellEndEdit are raised for the cell
    ''' being left.
    ''' </summary>
    Private Function fncCellNextCheck(Optional ByVal MoveMode As CellMoveMode = CellMoveMode.NextCell) As Boolean
        Dim dspy As Integer
        Dim colnam As String
        Dim bitData As Boolean

        fncCellNextCheck = False
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Function
        End If

        ' The cell being left is kept in FocusedX and FocusedY, which the events below use and
        ' CellFocus later returns to.
        insPub.Cursors.FocusedX = insPub.Cursors.FocusX
        insPub.Cursors.FocusedY = insPub.Cursors.FocusY
        ' An open check box or TEXTE editor writes its value to the record before the cursor moves
        ' away from it.
        If insPub.Controls.CHKB.Visible = True Then
            Call insCheck.fncControlToRecord()
        ElseIf insPub.Controls.TEXTE.Visible = True Then
            Call insText.fncControlToRecord()
        End If

        ' The fncCellCal call for the direction leaves the target in NextX and NextY; any unknown
        ' mode moves to the next cell.
        If MoveMode = CellMoveMode.PerviousCell Then
            Call insPub.fncCellCalPervious()
        ElseIf MoveMode = CellMoveMode.UpCell Then
            Call insPub.fncCellCalUp()
        ElseIf MoveMode = CellMoveMode.DownCell Then
            Call insPub.fncCellCalDown()
        Else
            Call insPub.fncCellCalNext()
        End If
        ' When the target is the cell already focused, as at an edge with nowhere to go, no move
        ' is made.
        If insPub.Cursors.FocusX = insPub.Cursors.NextX And insPub.Cursors.FocusY = insPub.Cursors.NextY Then
        Else
            prvTextMode = 2
            Call insPub.fncCellMove(insPub.Cursors.NextX, insPub.Cursors.NextY)
        End If

        dspy = insPub.Cursors.FocusedY
        colnam = insPub.Columns(insPub.Cursors.FocusedX).Name
        ' LastCell is raised when the computed move reports that the cell being left was the last
        ' one.
        If insPub.Cursors.LastCell = True Then
            If insPub.Columns(insPub.Cursors.FocusedX).EventLock = False Then
                RaiseEvent LastCell(colnam, dspy, insPub.Cursors.FocusRecordNo)
            End If
        End If

        ' CellEndEdit is raised once if any editor kind was edited, and each flag is cleared so
        ' the LostFocus handlers and the combo timer do not raise it again.
        If insPub.Columns(insPub.Cursors.FocusedX).EventLock = False Then
            bitData = False
            If insPub.Jobs.EdittingCheck = True Then
                insPub.Jobs.EdittingCheck = False
                bitData = True
            End If
            If insPub.Jobs.EdittingCombo = True Then
                insPub.Jobs.EdittingCombo = False
                ' A combo edit whose CellEndEdit the combo timer has already raised is not
                ' reported again.
                If insPub.Jobs.Combo_EndEditEvent_IsEnd = False Then
                    bitData = True
                End If
                insPub.Jobs.Combo_EndEditEvent_IsEnd = True
            End If
            If insPub.Jobs.EdittingText = True Then
                insPub.Jobs.EdittingText = False
                insPub.TextBoxCommonEdit.TextEdited = False
                bitData = True
            End If
            If bitData = True Then
                RaiseEvent CellEndEdit(colnam, dspy, insPub.Cursors.FocusRecordNo)
            End If
        End If

        fncCellNextCheck = True
    End Function

    ''' <summary>
    ''' Draws header text in the given rectangle with the header font colour; the position picks the
    ''' horizontal and vertical alignment, and an unknown position keeps the default top-left.
    ''' </summary>
    Private Function fncCellString(ByVal intX1 As Integer, _
            ByVal intY1 As Integer, _
            ByVal intX2 As Integer, _
            ByVal intY2 As Integer, _
            ByVal DispString As String, _
            ByVal CellPosition As DispPosition, _
            ByVal StringFont As Font) As Boolean
        Dim StringFormats As New StringFormat
        Dim myBrush As SolidBrush
        Dim dspW As Integer
        Dim dspH As Integer
        Dim myRectF As RectangleF

        fncCellString = False
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Function
        End If
        Select Case CellPosition
            Case DispPosition.TopLeft
                StringFormats.Alignment = StringAlignment.Near
                StringFormats.LineAlignment = StringAlignment.Near
            Case DispPosition.TopCenter
                StringFormats.Alignment = StringAlignment.Center
                StringFormats.LineAlignment = StringAlignment.Near
            Case DispPosition.TopRight
                StringFormats.Alignment = StringAlignment.Far
                StringFormats.LineAlignment = StringAlignment.Near
            Case DispPosition.MidLeft
                StringFormats.Alignment = StringAlignment.Near
                StringFormats.LineAlignment = StringAlignment.Center
            Case DispPosition.MidCenter
                StringFormats.Alignment = StringAlignment.Center
                StringFormats.LineAlignment = StringAlignment.Center
            Case DispPosition.MidRight
                StringFormats.Alignment = StringAlignment.Far
                StringFormats.LineAlignment = StringAlignment.Center
            Case DispPosition.BottomLeft
                StringFormats.Alignment = StringAlignment.Near
                StringFormats.LineAlignment = StringAlignment.Far
            Case DispPosition.BottomCenter
                StringFormats.Alignment = StringAlignment.Center
                StringFormats.LineAlignment = StringAlignment.Far
            Case DispPosition.BottomRight
                StringFormats.Alignment = StringAlignment.Far
                StringFormats.LineAlignment = StringAlignment.Far
            Case Else
        End Select

        ' The rectangle is the inset header area from _DGV_Paint, so a header from 31 to 130 with
        ' MarginX 3 gets text from 34 to 127.
        dspW = intX2 - intX1
        dspH = intY2 - intY1
        myRectF = New RectangleF(intX1, intY1, dspW, dspH)
        myBrush = New SolidBrush(insPub.Colors.HeaderFont)
        insPub.Resources.dgvGraph.DrawString(DispString, StringFont, myBrush, myRectF, StringFormats)
        myBrush.Dispose()
        StringFormats.Dispose()

        Return True
    End Function

    ''' <summary>
    ''' Turns a mouse press into a double-click event or a cell move. It tracks the double-click
    ''' window, then hit-tests the press against the scaled cell areas of the shown rows. Returns
    ''' False when skipped by the re-entry guard, no rows or EditLock.
    ''' </summary>
    Private Function fncClick() As Boolean
        Dim X As Integer
        Dim Y As Integer
        Dim ColumnNo As Integer
        Dim DspLine As Integer
        Dim rctX1 As Integer
        Dim rctX2 As Integer
        Dim bitCheck As Boolean
        Dim bitDbClick As Boolean
        Dim pt As Point = System.Windows.Forms.Cursor.Position
        Dim spt As Point = Me.PointToClient(pt)
        Dim X1 As Integer
        Dim Y1 As Integer
        Dim X2 As Integer
        Dim Y2 As Integer
        Dim DspY As Integer
        Dim RecordLine As Integer
        Dim colnam As String

        Y1 = spt.Y
        X1 = spt.X

        fncClick = False
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Function
        End If
        If prvJob_COM_SubGridCrick = True Then
            fncClick = True
            Exit Function
        End If
        ' A first press starts the double-click window; a press inside it is a double-click and
        ' closes the window, so a third press starts a new one. With a 500 ms setting, presses at
        ' 0 and 300 ms form a double-click.
        If bitMouseDspan = False Then
            _Timer_Mouse.Interval = intMouseDtime
            _Timer_Mouse.Start()
            bitDbClick = False
            bitMouseDspan = True
        Else
            bitDbClick = True
            _Timer_Mouse.Stop()
            bitMouseDspan = False
        End If

        ' The window is updated above even when the press is then skipped here.
        If bitClickF = True Then
            Exit Function
        End If
        If insPub.Controls.DGV.RowCount = 0 Then
            Exit Function
        End If

        If insPub.Systems.EditLock = True Then
            Exit Function
        End If

        ' A double-click raises DoubleClick for the focused cell, unless none is focused or it has
        ' EventLock, and makes no move.
        If bitDbClick = True Then
            If insPub.Cursors.FocusX >= 0 Then
                If insPub.Columns(insPub.Cursors.FocusX).EventLock = False Then
                    DspY = insPub.Cursors.FocusY
                    RecordLine = insPub.fncGridLineToRecordLine(DspY)
                    colnam = insPub.Columns(insPub.Cursors.FocusX).Name
                    RaiseEvent DoubleClick(colnam, DspY, RecordLine, insPub.Systems.MuseLButton, insPub.Systems.MuseRButton)
                End If
            End If
            Return (True)
        End If

        bitClickF = True
        ' X is shifted by the horizontal scroll so it compares with the layout edges; Y needs no
        ' shift, as rows are counted from the first shown row.
        X = X1 + insPub.Controls.DGV.HorizontalScrollingOffset
        Y = Y1

        insPub.Cursors.MouseX = X
        insPub.Cursors.MouseY = Y

        rctX1 = insPub.Controls.DGV.FirstDisplayedScrollingRowIndex
        rctX2 = insPub.Controls.DGV.DisplayedRowCount(True)

        bitCheck = False
        ' Every shown row, including a partly shown last one, is tested against every active cell
        ' area.
        For DspLine = 0 To rctX2 - 1
            For ColumnNo = 0 To insPub.Systems.ColumnCount - 1
                If insPub.Arias(ColumnNo).CellActive = True Then
                    X1 = insPub.Arias(ColumnNo).CellX1_R
                    X2 = insPub.Arias(ColumnNo).CellX2_R
                    If insPub.Controls.DGV.ColumnHeadersVisible = True Then
                        Y1 = DspLine * insPub.Heights.RowHeight_MR + insPub.Heights.HeaderHeight_MR + insPub.Arias(ColumnNo).CellY1_R
                        Y2 = DspLine * insPub.Heights.RowHeight_MR + insPub.Heights.HeaderHeight_MR + insPub.Arias(ColumnNo).CellY2_R
                    Else
                        Y1 = DspLine * insPub.Heights.RowHeight_MR + insPub.Arias(ColumnNo).CellY1_R
                        Y2 = DspLine * insPub.Heights.RowHeight_MR + insPub.Arias(ColumnNo).CellY2_R
                    End If
                    If X1 <= X And X <= X2 Then
                        If Y1 <= Y And Y <= Y2 Then
                            DspY = DspLine + rctX1
                            ' A press on the cell whose editor is already open makes no move and
                            ' clears MouseClick.
                            If insPub.Cursors.FocusX = ColumnNo And insPub.Cursors.FocusY = DspY Then
                                If _CheckB.Visible = True Or _CheckL.Visible = True Or _CheckT.Visible = True Or _
                                        _ComboB.Visible = True Or _ComboG.Visible = True Or _ComboL.Visible = True Or _ComboT.Visible = True Or _
                                        _TextE.Visible = True Or _TextF.Visible = True Or _
                                        _Button.Visible = True Then
                                    insPub.Systems.MouseClick = False
                                    bitCheck = True
                                    Exit For
                                End If
                            End If
                            Call insPub.fncCellMove(ColumnNo, DspY)

                            ' A press on a button cell raises ButtonClick from _Timer_Button_Tick
                            ' 100 ms later, after the move has started.
                            If insPub.Columns(ColumnNo).Type = ColumnType.ButtonType Then
                                _Timer_Button.Interval = 100
                                _Timer_Button.Enabled = True
                                _Timer_Button.Start()
                            End If

                            bitCheck = True
                            Exit For
                        End If
                    End If
                End If
            Next
            If bitCheck = True Then
                Exit For
            End If
        Next
        bitClickF = False

        Return (True)
    End Function

    ''' <summary>
    ''' Adds a hidden, fixed, unsortable column bound to the field of the same name, so grid cells
    ''' can be read by field name while RowPostPaint draws what is seen.
    ''' </summary>
    Private Function fncColumnSetTextBox(ByVal Index As Integer) As Boolean
        Dim Column As DataGridViewTextBoxColumn

        Column = New DataGridViewTextBoxColumn()
        fncColumnSetTextBox = False
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Function
        End If

        Column.Name = insPub.Columns(Index).Name
        Column.DataPropertyName = insPub.Columns(Index).Name
        Column.Visible = False
        Column.Resizable = DataGridViewTriState.False
        Column.SortMode = DataGridViewColumnSortMode.NotSortable
        insPub.Controls.DGV.Columns.Add(Column)

        Return True
    End Function

    ''' <summary>
    ''' Scales a size by Magnification and rounds with CInt, which rounds halves to even: 15 at 1.5
    ''' is 22.5 and becomes 22, and 17 at 1.5 is 25.5 and becomes 26. Returns 0 while an error is
    ''' set.
    ''' </summary>
    Private Function fncMagnification(ByVal Value As Integer) As Integer
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return 0
        End If

        Return CInt(CSng(Value * insPub.Sizes.Magnification))
    End Function

    ''' <summary>
    ''' Raises the public MouseClick in the parent's coordinates by adding this control's Left and
    ''' Top: a control at 100, 50 turns a point at 10, 20 into 110, 70.
    ''' </summary>
    Private Function fncMouseClick(ByVal PointX As Integer, _
            ByVal PointY As Integer) As Boolean
        Dim X As Integer
        Dim Y As Integer

        fncMouseClick = False
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Exit Function
        End If
        X = PointX + Me.Left
        Y = PointY + Me.Top
        RaiseEvent MouseClick(X, Y, insPub.Systems.MuseLButton, insPub.Systems.MuseRButton)
        Return True
    End Function

End Class
