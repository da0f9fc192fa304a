' Paints a grid cell as a raised button and manages one shared button control that is laid over
' the focused cell. fncCellDisp draws the static look straight onto the grid graphics.
' Evt_GotFocus moves, sizes, labels and shows insPub.Controls.BUTT over the cell, and records the
' cell in insPub.Jobs.ButtonDispX/Y; Evt_LostFocus hides the button again. Both paths take the
' cell rectangle from insPub.Jobs.X1..Y2 after calling insPub.fncAriaMake, and all three functions
' return False at once while insPub.ErrorNo holds an error.
Option Strict On

Public Class ButtonControl
    Private insPub As PubClass
    Private prvlngKey As Long
    Private prvReadOnly As Boolean
    Private intAriaX1 As Integer
    Private intAriaX2 As Integer
    Private intAriaY1 As Integer
    Private intAriaY2 As Integer

    '************************************************************************
    '　機能　: 初期設定
    '　書式　: New(ByVal SinsPub As PubClass)
    '************************************************************************
    Public Sub New(ByVal SinsPub As PubClass)
        ' The -1 marker means no cell has taken the button yet; Evt_LostFocus returns False while
        ' ButtonDispX is still negative.
        insPub = SinsPub
        insPub.Jobs.ButtonDispX = -1
        insPub.Jobs.ButtonDispY = -1
    End Sub

#Region "fncCellDisp() As Boolean"
    '************************************************************************
    '　機能　: GetCellValue
    '　書式　: fncCellDisp(ByVal ColumnNo As Integer,
    '                        ByVal DispLine As Integer,
    '                        ByVal DispObj As Object,
    '                        ByVal ForeColor As Color,
    '                        ByVal BackColor As Color) 
    '　戻り値: True:初期化成功 False:初期化失敗
    '************************************************************************
    Public Function fncCellDisp(ByVal ColumnNo As Integer,
                                ByVal DispLine As Integer,
                                ByVal DispObj As Object,
                                ByVal ForeColor As Color,
                                ByVal BackColor As Color
                                ) As Boolean
        ' Draws in three layers over the cell: a BackColor fill, the text centred both ways in the
        ' Fore colour, then a one-pixel frame. For a hidden or system column it returns without
        ' drawing, which leaves the default False.
        Dim myBrush As SolidBrush
        Dim myForeBrush As SolidBrush
        Dim myPen As Pen
        Dim p_x1, p_x2, p_y1, p_y2 As Integer
        Dim MyRect As Rectangle
        Dim MySRectF As RectangleF
        Dim SF As StringFormat
        Dim DispString As String
        Dim dFont As Font

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then Return False

        If insPub.Columns(ColumnNo).EditType = CellEdit.NoDispMode Or
           insPub.Columns(ColumnNo).EditType = CellEdit.SystemField Then
            Exit Function
        End If
        ' The pen, format and font are made only for a cell that is drawn.
        myPen = New Pen(insPub.Colors.Line, 1)
        SF = New StringFormat
        dFont = New Font(insPub.Fonts.FontName, insPub.Fonts.FontSize)

        ' A DBNull value becomes an empty label, so the String conversion below does not fail.
        If IsDBNull(DispObj) Then DispObj = ""
        DispString = CType(DispObj, String)

        ' The cell's corners are read from the shared Jobs fields right after this call and copied
        ' into locals; Evt_GotFocus fills the same fields.
        insPub.fncAriaMake(ColumnNo, DispLine, False)
        p_x1 = insPub.Jobs.X1
        p_x2 = insPub.Jobs.X2
        p_y1 = insPub.Jobs.Y1
        p_y2 = insPub.Jobs.Y2

        ' Width and height are the corner differences: X1=10, X2=60, Y1=20, Y2=40 gives a 50 by 20
        ' rectangle at (10,20).
        MyRect = New Rectangle(p_x1, p_y1, p_x2 - p_x1, p_y2 - p_y1)

        'ボタンの色としてBackColorを使う
        myBrush = New SolidBrush(BackColor)
        insPub.Resources.dgvGraph.FillRectangle(myBrush, MyRect)
        myBrush.Dispose()

        ' ボタン表面の描画
        p_x1 = p_x1
        p_x2 = p_x2
        p_y1 = p_y1
        p_y2 = p_y2

        SF.Alignment = StringAlignment.Center
        SF.LineAlignment = StringAlignment.Center

        myForeBrush = New SolidBrush(insPub.Colors.Fore)
        MySRectF = New RectangleF(p_x1, p_y1, p_x2 - p_x1, p_y2 - p_y1)
        insPub.Resources.dgvGraph.DrawString(DispString, dFont, myForeBrush, MySRectF, SF)
        myForeBrush.Dispose()

        ' ボタンの枠の描画
        insPub.Resources.dgvGraph.DrawLine(myPen, p_x1, p_y2, p_x2, p_y2)
        insPub.Resources.dgvGraph.DrawLine(myPen, p_x2, p_y1, p_x2, p_y2)

        myPen.Dispose()
        ' A highlight one pixel inside runs along the top and left, and a shadow one pixel inside
        ' runs along the bottom and right, so the face looks raised. With the example corners the
        ' highlight runs from (11,21) to (58,21) and the shadow from (11,39) to (59,39).
        myPen = New Pen(insPub.Colors.ButtonHightLight, 1)
        insPub.Resources.dgvGraph.DrawLine(myPen, p_x1 + 1, p_y1 + 1, p_x2 - 2, p_y1 + 1)
        insPub.Resources.dgvGraph.DrawLine(myPen, p_x1 + 1, p_y1 + 1, p_x1 + 1, p_y2 - 2)
        myPen.Dispose()
        myPen = New Pen(insPub.Colors.ButtonShadow, 1)
        insPub.Resources.dgvGraph.DrawLine(myPen, p_x1 + 1, p_y2 - 1, p_x2 - 1, p_y2 - 1)
        insPub.Resources.dgvGraph.DrawLine(myPen, p_x2 - 1, p_y1 + 1, p_x2 - 1, p_y2 - 1)

        myPen.Dispose()
        SF.Dispose()
        dFont.Dispose()
        Return True
    End Function
#End Region

#Region "Evt_GoFocus"
    '************************************************************************
    '　機能　: Text コントロールがGotFocusの時の処理
    '　書式　: Evt_GoFocus() As Boolean
    '************************************************************************
    Public Function Evt_GotFocus(ByVal ColumnNo As Integer, ByVal DispLine As Integer) As Boolean
        ' Repeating the call for the cell that already shows the button returns True at once. If
        ' the button is visible at any other cell, it is hidden first through Evt_LostFocus.
        Dim TableValue As Object
        Dim strField As String

        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then Return False

        insPub.Systems.MouseClick = False

        ' The row key is read from the key-field column of this line and kept in prvlngKey for the
        ' table lookup below.
        prvlngKey = CType(insPub.Controls.DGV(insPub.Systems.KeyField, DispLine).Value, Long)

        If insPub.Controls.BUTT.Visible = True Then
            If insPub.Jobs.ButtonDispX = ColumnNo And
               insPub.Jobs.ButtonDispY = DispLine Then
                Return True
            Else
                Evt_LostFocus()
            End If
        End If
        ' Any one of three conditions makes the cell read-only: its column is not EditMode, the
        ' grid cell is ReadOnly, or the line's lock field equals LineLockMode.Lock.
        prvReadOnly = False
        If insPub.Columns(ColumnNo).EditType <> CellEdit.EditMode Then prvReadOnly = True
        strField = insPub.Columns(ColumnNo).Name
        If insPub.Controls.DGV(strField, DispLine).ReadOnly Then prvReadOnly = True
        If CType(insPub.Controls.DGV(insPub.Systems.LockField, DispLine).Value, Integer) = LineLockMode.Lock Then prvReadOnly = True

        TableValue = insPub.fncKeyToTableValue(ColumnNo, prvlngKey, PubClass.ColumnNameType.Normal)

        insPub.fncAriaMake(ColumnNo, DispLine, False)
        insPub.Controls.BUTT.Left = insPub.Jobs.X1
        insPub.Controls.BUTT.Top = insPub.Jobs.Y1
        insPub.Controls.BUTT.Width = insPub.Jobs.X2 - insPub.Jobs.X1
        insPub.Controls.BUTT.Height = insPub.Jobs.Y2 - insPub.Jobs.Y1
        insPub.Controls.BUTT.Visible = True
        insPub.Controls.BUTT.Font = New Font(insPub.Fonts.FontName, insPub.Fonts.FontSize)
        insPub.Controls.BUTT.BringToFront()
        insPub.Controls.BUTT.Focus()
        ' The position is recorded even if the button is hidden again below, so ButtonDispX/Y name
        ' the last focused button cell rather than a visible one.
        insPub.Jobs.ButtonDispX = ColumnNo
        insPub.Jobs.ButtonDispY = DispLine
        If IsDBNull(TableValue) Then
            insPub.Controls.BUTT.Text = ""
        Else
            insPub.Controls.BUTT.Text = CType(TableValue, String)
        End If

        insPub.Controls.BUTT.Focus()

        ' EditLock hides the button in every case; a read-only cell keeps it shown only when
        ' ReadOnlyFocus is True.
        If insPub.Systems.EditLock Then
            insPub.Controls.BUTT.Visible = False
        End If

        If prvReadOnly Then
            If insPub.Systems.ReadOnlyFocus = True Then
            Else
                insPub.Controls.BUTT.Visible = False
            End If
        End If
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
        ' ButtonDispX/Y are not reset here, so Evt_GotFocus still compares a later call against
        ' the last position.
        If insPub.Jobs.ButtonDispX < 0 Then Return False
        insPub.Controls.BUTT.Visible = False
        Return True
    End Function
#End Region
End Class
