' Sets drop-down options and item lists for columns whose Type is DropDown or DropDownList. It
' writes into the same Columns array as _Column, through the PubClass passed to the constructor.
' Each method looks the column up by name, and most of them fail with Combo_NotDropDown for any
' other column type; Group uses Column_NameError instead, and ButtonToGrid accepts any column. The
' four item methods also require Systems.CreateEnd and work on the column's CodeFind through
' LoadData or Clear, and the two add methods trap runtime errors into System_Error.
Option Strict Off
Option Explicit On
Public Class _Combo
    ''' <summary>
    ''' Replaced by the constructor's argument; this default instance is not used after
    ''' construction.
    ''' </summary>
    Dim insPub As New PubClass
    Dim insMsg As New Message

    ''' <summary>
    ''' _Column passes its own PubClass here, so both objects read and set the same ErrorNo and
    ''' Columns.
    ''' </summary>
    Sub New(ByVal SinsPub As PubClass)
        insPub = SinsPub

    End Sub
    ''' <summary>
    ''' Combo Button to Grid
    ''' </summary>

    Public Function ButtonToGrid(ByVal ColumnName As String, _
        ByVal ButtonMode As ComboButtonMode) As Boolean

        'Parameter Check
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        Dim colpos As Integer
        colpos = insPub.fncColumnNameToNo(ColumnName, False) ' Get Column Pointer
        If colpos >= 0 Then
            ' There is no type check here, so any column's button mode can be set. Add only gives
            ' DropDown and DropDownList columns their initial GridDisp.
            insPub.Columns(colpos).ComboButtonToGrid = ButtonMode
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Column.Combo.ButtonToGrid", ColumnName, 0)
        Return False
    End Function



    ''' <summary>
    ''' Group Conbo Grid Column
    ''' </summary>

    Public Function Group(ByVal ColumnName As String, _
                                ByVal GroupNo As Integer) As Boolean

        'Parameter Check
        Dim colpos As Integer
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        colpos = insPub.fncColumnNameToNo(ColumnName, False)
        If colpos < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Column.Combo.Group", ColumnName, 0)
            Return False
        End If
        ' A known column of any other type fails with Column_NameError rather than the
        ' Combo_NotDropDown the other methods use.
        If insPub.Columns(colpos).Type = ColumnType.DropDownList Then
            If colpos >= 0 Then
                insPub.Columns(colpos).ComboGroup = GroupNo
            End If
            Return True
        End If
        If insPub.Columns(colpos).Type = ColumnType.DropDown Then
            If colpos >= 0 Then
                insPub.Columns(colpos).ComboGroup = GroupNo
            End If
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Column.Combo.Group", ColumnName, 0)
        Return False
    End Function
    ''' <summary>
    ''' Set Combo Items(Table ADD) 
    ''' </summary>
    Public Function ItemADD(ByVal ColumnName As String, _
            ByVal ItemCode As Long, _
            ByVal ItemString As String, Optional ByVal Filter As Long = 0) As Boolean

        'Parameter Check
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        ' From here on, a runtime error, for example one raised inside LoadData, jumps to
        ' ItemADD_Err instead of reaching the caller.
        On Error GoTo ItemADD_Err
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        ' Items can only be added once the grid has been created. Columns defined by Add before
        ' that point are refused here with Grid_NotCreateGrid.
        If Not insPub.Systems.CreateEnd Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Grid_NotCreateGrid, "Grid.Column.Combo.ItemADD", ColumnName, 0)
            Return False
        End If
        Dim colpos As Integer
        colpos = insPub.fncColumnNameToNo(ColumnName, False)
        If colpos < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Column.Combo.ItemADD", ColumnName, 0)
            Return False
        End If
        ' Each call adds one item with option code 0. Both this method and ItemsADD hand LoadData
        ' the code first, although ItemsADD takes the string before the code in its own
        ' parameters.
        If insPub.Columns(colpos).Type = ColumnType.DropDown Then
            insPub.Columns(colpos).ComboItems.LoadData(ItemCode, ItemString, Filter, 0)
            Return True
        End If
        If insPub.Columns(colpos).Type = ColumnType.DropDownList Then
            insPub.Columns(colpos).ComboItems.LoadData(ItemCode, ItemString, Filter, 0)
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Combo_NotDropDown, "Grid.Column.Combo.ItemADD", ColumnName, 0)
        Return False
' The handler reports the runtime error, records System_Error, and clears Err before returning
' False. The recorded code makes every later call on this PubClass return False until ErrorNo is
' reset.
ItemADD_Err:
        insMsg.ErrMsgDisp(Err.Description, Err.Number, "Grid.Column.Combo.ItemADD")
        insPub.ErrorNo = Message.ErrorCodes.System_Error
        On Error GoTo 0
        Err.Clear()
        Return False
    End Function
    ''' <summary>
    ''' Clear Combo Items(table) 
    ''' </summary>
    Public Function ItemClear(ByVal ColumnName As String) As Boolean


        'Parameter Check
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        ' This method and ItemsClear install no error handler, so a runtime error raised by Clear
        ' reaches the caller.
        If Not insPub.Systems.CreateEnd Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Grid_NotCreateGrid, "Grid.Column.Combo.ItemClear", ColumnName, 0)
            Return False
        End If
        Dim colpos As Integer
        colpos = insPub.fncColumnNameToNo(ColumnName, False)
        If colpos < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Column.Combo.ItemClear", ColumnName, 0)
            Return False
        End If
        ' Clear empties the column's whole item list, including items added through ItemsADD,
        ' since both add methods fill the same ComboItems.
        If insPub.Columns(colpos).Type = ColumnType.DropDown Then
            insPub.Columns(colpos).ComboItems.Clear()
            Return True
        End If
        If insPub.Columns(colpos).Type = ColumnType.DropDownList Then
            insPub.Columns(colpos).ComboItems.Clear()
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Combo_NotDropDown, "Grid.Column.Combo.ItemClear", ColumnName, 0)
        Return False
    End Function
    ''' <summary>
    ''' SET Combo Items (table Load From DataBase) 
    ''' </summary>
    Public Function ItemsADD(ByVal ColumnName As String, _
     ByVal ItemString As String, _
     ByVal ItemCode As Long, _
    Optional ByVal Filter As Long = 0, _
    Optional ByVal OptinCode As Integer = 0) As Boolean

        'Parameter Check
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        ' Runtime errors from here on go to ItemsADD_Err, which handles them the same way as
        ' ItemADD's handler.
        On Error GoTo ItemsADD_Err
        If Not insPub.Systems.CreateEnd Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Grid_NotCreateGrid, "Grid.Column.Combo.ItemsADD", ColumnName, 0)
            Return False
        End If
        Dim colpos As Integer
        colpos = insPub.fncColumnNameToNo(ColumnName, False)
        If colpos < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Column.Combo.ItemsADD", ColumnName, 0)
            Return False
        End If
        ' The only difference from ItemADD is that OptinCode is passed through to LoadData instead
        ' of 0.
        If insPub.Columns(colpos).Type = ColumnType.DropDown Then
            insPub.Columns(colpos).ComboItems.LoadData(ItemCode, ItemString, Filter, OptinCode)
            Return True
        End If
        If insPub.Columns(colpos).Type = ColumnType.DropDownList Then
            insPub.Columns(colpos).ComboItems.LoadData(ItemCode, ItemString, Filter, OptinCode)
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Combo_NotDropDown, "Grid.Column.Combo.ItemsADD", ColumnName, 0)
        Return False
ItemsADD_Err:
        insMsg.ErrMsgDisp(Err.Description, Err.Number, "Grid.Column.Combo.ItemsADD")
        insPub.ErrorNo = Message.ErrorCodes.System_Error
        On Error GoTo 0
        Err.Clear()
        Return False
    End Function
    ''' <summary>
    ''' Clear cobo items (table Load from database)
    ''' </summary>
    Public Function ItemsClear(ByVal ColumnName As String) As Boolean

        'Parameter Check
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        If Not insPub.Systems.CreateEnd Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Grid_NotCreateGrid, "Grid.Column.Combo.ItemsClear", ColumnName, 0)
            Return False
        End If
        Dim colpos As Integer
        colpos = insPub.fncColumnNameToNo(ColumnName, False)
        If colpos < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Column.Combo.ItemsClear", ColumnName, 0)
            Return False
        End If
        ' Has the same effect as ItemClear: both empty the same ComboItems list.
        If insPub.Columns(colpos).Type = ColumnType.DropDown Then
            insPub.Columns(colpos).ComboItems.Clear()
            Return True
        End If
        If insPub.Columns(colpos).Type = ColumnType.DropDownList Then
            insPub.Columns(colpos).ComboItems.Clear()
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Combo_NotDropDown, "Grid.Column.Combo.ItemClear", ColumnName, 0)
        Return False
    End Function
    ''' <summary>
    ''' Set Combo Null Line(Code = 0) 
    ''' </summary>
    Public Function NullLine(ByVal ColumnName As String, _
                                ByVal OnOff As Boolean) As Boolean

        'Parameter Check
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        Dim colpos As Integer
        ' Only DropDown and DropDownList columns take this setting; columns of other types return
        ' False with Combo_NotDropDown.
        colpos = insPub.fncColumnNameToNo(ColumnName, False)
        ' An unknown name fails with Column_NameError before the column's type is examined.
        If colpos < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Column.Combo.NullLine", ColumnName, 0)
            Return False
        End If
        If insPub.Columns(colpos).Type = ColumnType.DropDown Then
            If colpos >= 0 Then
                insPub.Columns(colpos).ComboNullLine = OnOff
            End If
            Return True
        End If
        If insPub.Columns(colpos).Type = ColumnType.DropDownList Then
            If colpos >= 0 Then
                insPub.Columns(colpos).ComboNullLine = OnOff
            End If
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Combo_NotDropDown, "Grid.Column.Combo.NullLine", ColumnName, 0)
        Return False
    End Function

    ''' <summary>
    ''' Set Combo Null Value(default = 0)
    ''' </summary>
    Public Function NullValue(ByVal ColumnName As String, _
                            ByVal Value As Integer) As Boolean

        'Parameter Check
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        Dim colpos As Integer
        colpos = insPub.fncColumnNameToNo(ColumnName, False)
        If colpos < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Column.Combo.NullValue", ColumnName, 0)
            Return False
        End If
        ' Replaces the 0 that Add gives every column; only the two drop-down types can change it
        ' here.
        If insPub.Columns(colpos).Type = ColumnType.DropDown Then
            If colpos >= 0 Then
                insPub.Columns(colpos).ComboNullValue = Value
            End If
            Return True
        End If
        If insPub.Columns(colpos).Type = ColumnType.DropDownList Then
            If colpos >= 0 Then
                insPub.Columns(colpos).ComboNullValue = Value
            End If
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Combo_NotDropDown, "Grid.Column.Combo.NullValue", ColumnName, 0)
        Return False
    End Function

    ''' <summary>
    ''' Set Word Search On(True) / Off(False) 
    ''' </summary>
    Public Function WordSearch(ByVal ColumnName As String, _
     ByVal OnOff As Boolean) As Boolean

        'Parameter Check
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        Dim colpos As Integer
        colpos = insPub.fncColumnNameToNo(ColumnName, False)
        If colpos < 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Column.Combo.WordSearch", ColumnName, 0)
            Return False
        End If
        ' Add starts this False for every column; only the two drop-down types can switch it on
        ' here.
        If insPub.Columns(colpos).Type = ColumnType.DropDown Then
            If colpos >= 0 Then
                insPub.Columns(colpos).ComboWordSearch = OnOff
            End If
            Return True
        End If
        If insPub.Columns(colpos).Type = ColumnType.DropDownList Then
            If colpos >= 0 Then
                insPub.Columns(colpos).ComboWordSearch = OnOff
            End If
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Combo_NotDropDown, "Grid.Column.Combo.WordSearch", ColumnName, 0)
        Return False
    End Function

End Class
