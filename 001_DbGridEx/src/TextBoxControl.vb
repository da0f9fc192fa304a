Option Strict On

''' <summary>
''' Draws text, number and date cells and places the shared TEXTF and TEXTE boxes over the focused
''' cell. TextBoxCommonEdit does the key handling in TEXTE.
''' </summary>
Public Class TextBoxControl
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
        ' -1 means no cell has the boxes yet. Evt_LostFocus does nothing until Evt_GotFocus records
        ' a cell.
        insPub.Jobs.TextDispX = -1
        insPub.Jobs.TextDispY = -1
    End Sub

#Region "fncInit() As Boolean"
    '************************************************************************
    '　機能　: テキストボックスの固定属性の設定
    '　書式　: fncInit()
    '************************************************************************
    Public Function fncInit() As Boolean
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then Return False
        ' TEXTF is the frame in FocusBackColor behind TEXTE. Both are borderless so their size
        ' can follow the cell.
        insPub.Controls.TEXTF.Multiline = True
        insPub.Controls.TEXTF.ReadOnly = True
        insPub.Controls.TEXTF.TabStop = False
        insPub.Controls.TEXTF.BorderStyle = BorderStyle.None
        insPub.Controls.TEXTE.AutoSize = False
        insPub.Controls.TEXTE.BorderStyle = BorderStyle.None
        insPub.Controls.TEXTE.ForeColor = insPub.Colors.EditFore
        insPub.Controls.TEXTE.BackColor = insPub.Colors.EditBack
        Return True
    End Function
#End Region

#Region "fncCellDisp() As Boolean"
    '************************************************************************
    '　機能　: セルの表示
    '　書式　: fncCellDisp(ByVal ColumnNo As Integer,
    '                        ByVal DispLine As Integer,
    '                        ByVal DispObj As Object,
    '                        ByVal ForeColor As Color,
    '                        ByVal BackColor As Color)
    '　戻り値: True:表示成功 False:表示なし
    '************************************************************************
    Public Function fncCellDisp(ByVal ColumnNo As Integer,
                                ByVal DispLine As Integer,
                                ByVal DispObj As Object,
                                ByVal ForeColor As Color,
                                ByVal BackColor As Color
                                ) As Boolean
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then Return False
        If insPub.Columns(ColumnNo).EditType = CellEdit.NoDispMode Or
           insPub.Columns(ColumnNo).EditType = CellEdit.SystemField Then
            Return False
        End If

        ' A negative number is drawn in ForeMinus.
        If (insPub.Columns(ColumnNo).Type = ColumnType.LongType Or insPub.Columns(ColumnNo).Type = ColumnType.DecimalType) AndAlso
           Not IsDBNull(DispObj) AndAlso CDbl(DispObj) < 0 Then
            ForeColor = insPub.Colors.ForeMinus
        End If
        Return insPub.fncCellTextDraw(ColumnNo, DispLine, insPub.fnc_Text_ConvString(ColumnNo, DispObj), ForeColor, BackColor)
    End Function
#End Region

#Region "Evt_GotFocus"
    '************************************************************************
    '　機能　: Text コントロールがGotFocusの時の処理
    '　書式　: Evt_GotFocus() As Boolean
    '************************************************************************
    Public Function Evt_GotFocus(ByVal ColumnNo As Integer, ByVal DispLine As Integer) As Boolean
        Dim TableValue As Object

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then Return False

        insPub.Systems.MouseClick = False

        If insPub.Controls.TEXTE.Visible = True Then
            ' On the same cell the boxes are left as they are. On another cell the edit there is
            ' stored and the boxes hidden first.
            If insPub.Jobs.TextDispX = ColumnNo And
               insPub.Jobs.TextDispY = DispLine Then
                Return True
            Else
                Evt_LostFocus()
            End If
        End If

        prvlngKey = CType(insPub.Controls.DGV(insPub.Systems.KeyField, DispLine).Value, Long)
        prvRecordLine = insPub.fncGridLineToRecordLine(DispLine)
        prvReadOnly = insPub.fncCellReadOnly(ColumnNo, DispLine)
        insPub.Jobs.TextDispX = ColumnNo
        insPub.Jobs.TextDispY = DispLine

        insPub.fncAriaMake(ColumnNo, DispLine, False)
        insPub.Controls.TEXTF.SetBounds(insPub.Jobs.X1, insPub.Jobs.Y1, insPub.Jobs.X2 - insPub.Jobs.X1, insPub.Jobs.Y2 - insPub.Jobs.Y1)
        insPub.Controls.TEXTF.BackColor = insPub.Colors.FocusBackColor
        insPub.Controls.TEXTE.SetBounds(insPub.Jobs.X1 + insPub.Sizes.MarginX, insPub.Jobs.Y1 + insPub.Sizes.MarginY,
                                        insPub.Jobs.X2 - insPub.Jobs.X1 - 2 * insPub.Sizes.MarginX,
                                        insPub.Jobs.Y2 - insPub.Jobs.Y1 - 2 * insPub.Sizes.MarginY)
        insPub.Controls.TEXTE.Font = New Font(insPub.Fonts.FontName, insPub.Fonts.FontSize)
        insPub.Controls.TEXTE.ImeMode = fncImeMode(insPub.Columns(ColumnNo).IMEtype)
        insPub.Controls.TEXTE.Multiline = insPub.Columns(ColumnNo).TextMultiLine
        insPub.Controls.TEXTE.ScrollBars = If(insPub.Columns(ColumnNo).TextScroll, ScrollBars.Vertical, ScrollBars.None)
        insPub.Controls.TEXTE.MaxLength = insPub.Columns(ColumnNo).Length
        insPub.Controls.TEXTE.ReadOnly = prvReadOnly

        ' An empty date or postcode is loaded as its placeholder layout, so the slots of the
        ' pattern can be typed into.
        TableValue = insPub.fncKeyToTableValue(ColumnNo, prvlngKey, PubClass.ColumnNameType.Normal)
        If IsDBNull(TableValue) Then
            Select Case insPub.Columns(ColumnNo).Type
                Case ColumnType.DateType, ColumnType.DateTimeType
                    TableValue = Date.MinValue
                Case ColumnType.PostNoType
                    TableValue = ""
            End Select
        End If
        ' TextBoxCommonEdit is set up for the column as TextBoxCommonDisp is for display. Loading
        ' the value is not an edit.
        insPub.TextBoxCommonEdit.TextEdited = False
        insPub.Controls.TEXTE.Text = insPub.fnc_Text_ConvString(ColumnNo, TableValue, insPub.TextBoxCommonEdit)
        insPub.TextBoxCommonEdit.Highlight = insPub.TextBoxCommonEdit.Highlight And insPub.Systems.FocusToSelectAll

        ' A read-only cell is shown only with ReadOnlyFocus, and nothing is shown under EditLock.
        If insPub.Systems.EditLock Or (prvReadOnly And Not insPub.Systems.ReadOnlyFocus) Then
            insPub.Controls.TEXTF.Visible = False
            insPub.Controls.TEXTE.Visible = False
            Return True
        End If
        insPub.Controls.TEXTF.Visible = True
        insPub.Controls.TEXTE.Visible = True
        insPub.Controls.TEXTF.BringToFront()
        insPub.Controls.TEXTE.BringToFront()
        insPub.Controls.TEXTE.Focus()
        If insPub.Systems.FocusToSelectAll Then insPub.Controls.TEXTE.SelectAll()
        Return True
    End Function
#End Region

#Region "Evt_LostFocus()"
    '************************************************************************
    '　機能　: Text コントロールがLostFocusの時の処理
    '　書式　: Evt_LostFocus()
    '************************************************************************
    Public Function Evt_LostFocus() As Boolean
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then Return False
        If insPub.Jobs.TextDispX < 0 Then Return False
        fncControlToRecord()
        insPub.Controls.TEXTE.Visible = False
        insPub.Controls.TEXTF.Visible = False
        Return True
    End Function
#End Region

#Region "fncControlToRecord()"
    '************************************************************************
    '　機能　: 編集した値をレコードに書き込む
    '　書式　: fncControlToRecord()
    '　戻り値: True:書き込み False:書き込みなし
    '************************************************************************
    Public Function fncControlToRecord() As Boolean
        Dim Value As Object

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then Return False
        ' Only an edit is stored, and never in a read-only cell or under EditLock.
        If insPub.Jobs.TextDispX < 0 Or Not insPub.Jobs.EdittingText Then Return False
        If prvReadOnly Or insPub.Systems.EditLock Then Return False

        Value = insPub.TextBoxCommonEdit.ValueGet(insPub.Controls.TEXTE)
        If insPub.TextBoxCommonEdit.FormatType = TextBoxCommon.FormatMode.NumMode Then
            ' A number, empty text read as 0, outside the column's range is not stored;
            ' TextBoxCommonEdit reports it when TEXTE loses focus. As there, two limits of 0 mean no range.
            With insPub.TextBoxCommonEdit
                If (.MaxValue <> 0 Or .MinValue <> 0) And (CDbl(Value) < .MinValue Or .MaxValue < CDbl(Value)) Then Return False
            End With
        ElseIf TypeOf Value Is Date AndAlso insPub.TextBoxCommonEdit.Err_Date Then
            ' Text that makes no date, such as month 13, is not stored; the cell keeps its value.
            Return False
        ElseIf Trim(insPub.Controls.TEXTE.Text) = "" OrElse (TypeOf Value Is Date AndAlso CDate(Value) = Date.MinValue) Then
            ' Empty text in the other modes, and an empty date, are stored as null.
            Value = DBNull.Value
        End If
        Return insPub.fncCellValueSet(insPub.Jobs.TextDispX, prvRecordLine, insPub.Jobs.TextDispY, Value)
    End Function
#End Region

    ' The column's IMEtype as the box's ImeMode. Numbers and dates take no IME.
    Private Function fncImeMode(ByVal IME As IMEtype) As ImeMode
        Select Case IME
            Case IMEtype.IMEon
                Return ImeMode.On
            Case IMEtype.IMEoff
                Return ImeMode.Off
            Case IMEtype.Hiragana
                Return ImeMode.Hiragana
            Case IMEtype.Katakana
                Return ImeMode.Katakana
            Case IMEtype.KatakanaHalf
                Return ImeMode.KatakanaHalf
            Case IMEtype.Alpha
                Return ImeMode.Alpha
            Case IMEtype.AlphaFull
                Return ImeMode.AlphaFull
            Case IMEtype.Numeric, IMEtype.DateMode
                Return ImeMode.Disable
        End Select
        Return ImeMode.NoControl
    End Function
End Class
