Option Strict On

''' <summary>
''' Draws check-box cells and places CHKL, CHKB and CHKT over the focused cell. CHKT, the borderless
''' box under the other two, takes the keys.
''' </summary>
Public Class CheckControl
    Private insPub As PubClass
    Private prvRecordLine As Integer
    Private prvReadOnly As Boolean
    ''' <summary>
    ''' True after Evt_GotFocus has toggled and stored the value, because the cell was entered by a
    ''' press on it.
    ''' </summary>
    Public prvFocusToClick As Boolean

    '************************************************************************
    '　機能　: 初期設定
    '　書式　: New(ByVal SinsPub As PubClass)
    '************************************************************************
    Public Sub New(ByVal SinsPub As PubClass)
        insPub = SinsPub
        ' -1 means no cell has the box yet. Evt_LostFocus does nothing until Evt_GotFocus records a
        ' cell.
        insPub.Jobs.CheckDispX = -1
        insPub.Jobs.CheckDispY = -1
    End Sub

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

        insPub.fncCellTextDraw(ColumnNo, DispLine, "", ForeColor, BackColor)
        ControlPaint.DrawCheckBox(insPub.Resources.dgvGraph, fncBoxBounds(ColumnNo),
                                  If(fncIsOn(ColumnNo, DispObj), ButtonState.Checked, ButtonState.Normal))
        Return True
    End Function
#End Region

#Region "Evt_GotFocus"
    '************************************************************************
    '　機能　: Check コントロールがGotFocusの時の処理
    '　書式　: Evt_GotFocus() As Boolean
    '************************************************************************
    Public Function Evt_GotFocus(ByVal ColumnNo As Integer, ByVal DispLine As Integer) As Boolean
        prvFocusToClick = False
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then Return False

        If insPub.Controls.CHKB.Visible = True Then
            ' On the same cell the box is left as it is. On another cell it is hidden first.
            If insPub.Jobs.CheckDispX = ColumnNo And
               insPub.Jobs.CheckDispY = DispLine Then
                insPub.Systems.MouseClick = False
                Return True
            Else
                Evt_LostFocus()
            End If
        End If

        prvRecordLine = insPub.fncGridLineToRecordLine(DispLine)
        prvReadOnly = insPub.fncCellReadOnly(ColumnNo, DispLine)
        insPub.Jobs.CheckDispX = ColumnNo
        insPub.Jobs.CheckDispY = DispLine

        ' CHKL covers the cell in FocusBackColor with CHKT under it, and CHKB sits where
        ' fncCellDisp draws the box.
        insPub.fncAriaMake(ColumnNo, DispLine, False)
        insPub.Controls.CHKL.AutoSize = False
        insPub.Controls.CHKL.Text = ""
        insPub.Controls.CHKL.BackColor = insPub.Colors.FocusBackColor
        insPub.Controls.CHKL.SetBounds(insPub.Jobs.X1, insPub.Jobs.Y1, insPub.Jobs.X2 - insPub.Jobs.X1, insPub.Jobs.Y2 - insPub.Jobs.Y1)
        insPub.Controls.CHKT.ReadOnly = True
        insPub.Controls.CHKT.BackColor = insPub.Colors.FocusBackColor
        insPub.Controls.CHKT.SetBounds(insPub.Jobs.X1, insPub.Jobs.Y1, insPub.Jobs.X2 - insPub.Jobs.X1, insPub.Jobs.Y2 - insPub.Jobs.Y1)
        insPub.Controls.CHKB.AutoSize = False
        insPub.Controls.CHKB.Text = ""
        insPub.Controls.CHKB.CheckAlign = ContentAlignment.MiddleCenter
        insPub.Controls.CHKB.BackColor = insPub.Colors.FocusBackColor
        insPub.Controls.CHKB.Bounds = fncBoxBounds(ColumnNo)
        insPub.Controls.CHKB.Checked = fncIsOn(ColumnNo, insPub.DataSets.GridTable.Rows(prvRecordLine).Item(insPub.Columns(ColumnNo).Name))

        ' A read-only cell is shown only with ReadOnlyFocus, and nothing is shown under EditLock.
        If insPub.Systems.EditLock Or (prvReadOnly And Not insPub.Systems.ReadOnlyFocus) Then
            insPub.Systems.MouseClick = False
            Return True
        End If
        insPub.Controls.CHKT.Visible = True
        insPub.Controls.CHKL.Visible = True
        insPub.Controls.CHKB.Visible = True
        insPub.Controls.CHKT.BringToFront()
        insPub.Controls.CHKL.BringToFront()
        insPub.Controls.CHKB.BringToFront()
        insPub.Controls.CHKT.Focus()

        ' A press on the cell toggles it at once.
        If insPub.Systems.MouseClick Then
            insPub.Controls.CHKB.Checked = Not insPub.Controls.CHKB.Checked
            prvFocusToClick = Evt_ValueChanged()
        End If
        insPub.Systems.MouseClick = False
        Return True
    End Function
#End Region

#Region "Evt_ValueChanged()"
    '************************************************************************
    '　機能　: チェック状態が変わった時の処理
    '　書式　: Evt_ValueChanged()
    '　戻り値: True:書き込み False:書き込みなし
    '************************************************************************
    Public Function Evt_ValueChanged() As Boolean
        If Not fncControlToRecord() Then Return False
        insPub.Jobs.EdittingCheck = True
        Return True
    End Function
#End Region

#Region "Evt_LostFocus()"
    '************************************************************************
    '　機能　: Check コントロールがLostFocusの時の処理
    '　書式　: Evt_LostFocus()
    '************************************************************************
    Public Function Evt_LostFocus() As Boolean
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then Return False
        If insPub.Jobs.CheckDispX < 0 Then Return False
        insPub.Controls.CHKB.Visible = False
        insPub.Controls.CHKL.Visible = False
        insPub.Controls.CHKT.Visible = False
        Return True
    End Function
#End Region

#Region "fncControlToRecord()"
    '************************************************************************
    '　機能　: チェック状態をレコードに書き込む
    '　書式　: fncControlToRecord()
    '　戻り値: True:書き込み False:書き込みなし
    '************************************************************************
    Public Function fncControlToRecord() As Boolean
        Dim Stored As Boolean

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then Return False
        If insPub.Jobs.CheckDispX < 0 Then Return False
        Stored = fncIsOn(insPub.Jobs.CheckDispX, insPub.DataSets.GridTable.Rows(prvRecordLine).Item(insPub.Columns(insPub.Jobs.CheckDispX).Name))
        ' A read-only or locked cell, or EditLock, keeps the stored state, and an unchanged state
        ' is not written.
        If prvReadOnly Or insPub.Systems.EditLock Or insPub.Controls.CHKB.Checked = Stored Then
            insPub.Controls.CHKB.Checked = Stored
            Return False
        End If
        Return insPub.fncCellValueSet(insPub.Jobs.CheckDispX, prvRecordLine, insPub.Jobs.CheckDispY,
                                      If(insPub.Controls.CHKB.Checked, insPub.Columns(insPub.Jobs.CheckDispX).CheckOn, insPub.Columns(insPub.Jobs.CheckDispX).CheckOff))
    End Function
#End Region

    ' True when the value equals the column's CheckOn.
    Private Function fncIsOn(ByVal ColumnNo As Integer, ByVal Value As Object) As Boolean
        Return Not IsDBNull(Value) AndAlso CLng(Value) = insPub.Columns(ColumnNo).CheckOn
    End Function

    ' The box, 13 pixels times Magnification, inside the cell's margins, placed by the column's
    ' Position. The cell is the one fncAriaMake last gave.
    Private Function fncBoxBounds(ByVal ColumnNo As Integer) As Rectangle
        Dim BoxSize As Integer = CInt(13 * insPub.Sizes.Magnification)
        Dim SF As StringFormat = insPub.fncPositionFormat(insPub.Columns(ColumnNo).Position)
        Dim W As Integer = insPub.Jobs.X2 - insPub.Jobs.X1 - 2 * insPub.Sizes.MarginX - BoxSize
        Dim H As Integer = insPub.Jobs.Y2 - insPub.Jobs.Y1 - 2 * insPub.Sizes.MarginY - BoxSize
        fncBoxBounds = New Rectangle(insPub.Jobs.X1 + insPub.Sizes.MarginX + W * SF.Alignment \ 2,
                                     insPub.Jobs.Y1 + insPub.Sizes.MarginY + H * SF.LineAlignment \ 2, BoxSize, BoxSize)
        SF.Dispose()
    End Function
End Class
