' Lets callers set a grid's header display through the PubClass instance it is given, which holds
' the grid control and the shared settings. Visibility and row header width go straight to the
' DataGridView. Colors and fonts are kept in PubClass. Per-column header settings are stored in
' the column entries of insPub.Columns. Every method that returns Boolean first checks the shared
' insPub.ErrorNo and gives False while an earlier error is still recorded, so one failed call
' blocks later ones until that code is reset to No_Error.
Option Strict Off

Public Class _Header
    ''' <summary>
    ''' Holds the grid and all settings, shared with the caller that passes it in, so changes here
    ''' show through that same object.
    ''' </summary>
    Private insPub As PubClass
    Private insMsg As Message

    ''' <summary>
    ''' The Message instance is kept for reporting errors, and its result becomes the shared error
    ''' code.
    ''' </summary>
    Public Sub New(ByVal SinsPub As PubClass)
        insMsg = New Message
        insPub = SinsPub
    End Sub

    <System.ComponentModel.Description("列ヘッダーの表示設定")> _
    Public Property AllColumnVisible() As Boolean
        Get
            Return insPub.Controls.DGV.ColumnHeadersVisible
        End Get
        Set(ByVal value As Boolean)
            insPub.Controls.DGV.ColumnHeadersVisible = value
        End Set
    End Property
    <System.ComponentModel.Description("ヘッダー背景の色設定")> _
    Public Property BackColor() As System.Drawing.Color
        Get
            Return insPub.Colors.HeaderBack
        End Get
        Set(ByVal value As Color)
            insPub.Colors.HeaderBack = value
            ' The color is only stored in insPub, so Refresh forces a repaint after the change.
            insPub.Controls.DGV.Refresh()
        End Set
    End Property
    <System.ComponentModel.Description("ヘッダー文字フォント")> _
    Public Property Font() As System.Drawing.Font
        Get
            ' A new Font is built on each read from the stored name and size alone, so style such
            ' as bold is not kept. Unlike the color setters, the setter does not refresh the grid.
            Return New System.Drawing.Font(insPub.Fonts.HeaderFontName, insPub.Fonts.HeaderFontSize)
        End Get
        Set(ByVal value As Font)
            insPub.Fonts.HeaderFontName = value.Name
            insPub.Fonts.HeaderFontSize = value.Size
        End Set
    End Property
    <System.ComponentModel.Description("ヘッダー文字の色設定")> _
    Public Property FontColor() As System.Drawing.Color
        Get
            Return insPub.Colors.HeaderFont
        End Get
        Set(ByVal value As Color)
            insPub.Colors.HeaderFont = value
            insPub.Controls.DGV.Refresh()
        End Set
    End Property
    <System.ComponentModel.Description("行ヘッダーの表示設定")> _
    Public Property RowVisble() As Boolean
        Get
            Return insPub.Controls.DGV.RowHeadersVisible
        End Get
        Set(ByVal value As Boolean)
            insPub.Controls.DGV.RowHeadersVisible = value
            ' Hiding the row headers also zeroes both stored row header widths. Showing them again
            ' leaves those widths at 0.
            If (value = False) Then
                insPub.Sizes.RowHeaderWidth = 0
                insPub.Sizes.RowHeaderWidth_R = 0
            End If
        End Set
    End Property
    <System.ComponentModel.Description("行ヘッダーの幅設定")> _
    Public Property RowWidth() As Integer
        Get
            Return insPub.Controls.DGV.RowHeadersWidth
        End Get
        Set(ByVal value As Integer)
            ' A width below 5 hides the row headers, as CreateGrid does; the grid takes no row
            ' header width below 4, so such a width is not set.
            If (value < 5) Then
                insPub.Controls.DGV.RowHeadersVisible = False
            Else
                insPub.Controls.DGV.RowHeadersWidth = value
            End If
        End Set
    End Property
    Public Function ColumnLineHeight(ByVal LineNo As Integer, ByVal Height As Integer) As Boolean
        ' Any error still set from an earlier call makes this a no-op that returns False.
        If Not insPub.ErrorNo = Message.ErrorCodes.No_Error Then Return False
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        If (0 <= LineNo And LineNo < insPub.Sizes.Line) Then
            insPub.Heights.LineHeaderHeight(LineNo) = Height
        Else
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Design_LineRangeOver, "Grid.Header.LineHeight", "", LineNo)
            Return False
        End If
        Return True
    End Function
    Public Function ColumnText(ByVal ColumnName As String, ByVal HeaderText As String) As Boolean
        If Not insPub.ErrorNo = Message.ErrorCodes.No_Error Then Return False
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        ' A negative index means the name was not found. An unknown name is reported as
        ' Column_NameError, which then blocks later calls through the guard above.
        Dim ColNo = insPub.fncColumnNameToNo(ColumnName, False)
        If (ColNo >= 0) Then
            insPub.Columns(ColNo).HeaderText = HeaderText
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Header.ColumnText", ColumnName, 0)
        Return False
    End Function

    ''' <summary>
    ''' Stores the DispPosition on the column's entry. Nothing on the grid is refreshed here.
    ''' </summary>
    Public Function ColumnTextPosition(ByVal ColumnName As String, ByVal Position As DispPosition) As Boolean
        If Not insPub.ErrorNo = Message.ErrorCodes.No_Error Then Return False
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        Dim ColNo = insPub.fncColumnNameToNo(ColumnName, False)
        If (ColNo >= 0) Then
            insPub.Columns(ColNo).HeaderPosition = Position
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Header.ColumnText", ColumnName, 0)
        Return False
    End Function

    Public Function ColumnVisible(ByVal ColumnName As String, ByVal OnOff As Boolean) As Boolean
        If Not insPub.ErrorNo = Message.ErrorCodes.No_Error Then Return False
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        Dim ColNo = insPub.fncColumnNameToNo(ColumnName, False)
        If (ColNo >= 0) Then
            ' This sets only the column's header visibility flag, not the grid's column-header
            ' row, which AllColumnVisible controls.
            insPub.Columns(ColNo).HeaderVisible = OnOff
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Header.ColumnVisible", ColumnName, 0)
        Return False
    End Function
    Public Function ColumnWidth(ByVal ColumnName As String, ByVal CellWidth As Integer) As Boolean
        If Not insPub.ErrorNo = Message.ErrorCodes.No_Error Then Return False
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        Dim ColNo = insPub.fncColumnNameToNo(ColumnName, False)
        If (ColNo >= 0) Then
            insPub.Columns(ColNo).HeaderWidth = CellWidth
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Header.ColumnWidth", ColumnName, 0)
        Return False
    End Function
    ''' <summary>
    ''' Sets which header lines the column's header spans, from LineNoFrom to LineNoTo. With
    ''' Sizes.Line = 2, From 0 and To 1 spans both lines. Each number is checked only against that
    ''' range, not against the other.
    ''' </summary>
    Public Function Line(ByVal ColumnName As String, ByVal LineNoFrom As Integer, ByVal LineNoTo As Integer) As Boolean
        If Not insPub.ErrorNo = Message.ErrorCodes.No_Error Then Return False
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        If (0 <= LineNoFrom And LineNoFrom < insPub.Sizes.Line) Then
        Else
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Design_LineRangeOver, "Grid.Header.Line", ColumnName, LineNoFrom)
            Return False
        End If
        ' Both line numbers are checked before the name lookup, so a range error is reported even
        ' when the column name is also wrong.
        If (0 <= LineNoTo And LineNoTo < insPub.Sizes.Line) Then
        Else
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Design_LineRangeOver, "Grid.Header.Line", ColumnName, LineNoTo)
            Return False
        End If
        Dim ColNo = insPub.fncColumnNameToNo(ColumnName, False)
        If (ColNo >= 0) Then
            insPub.Columns(ColNo).HeaderLineNoFrom = LineNoFrom
            insPub.Columns(ColNo).HeaderLineNoTo = LineNoTo
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Header.Line", ColumnName, 0)
        Return False
    End Function
End Class
