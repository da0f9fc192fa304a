' Defines grid columns and sets their per-column display and input properties. All of it is stored
' in the Columns array of a PubClass instance that the constructor receives and shares with the
' nested _Combo object. Add appends a column with defaults that depend on its type, and it grows
' the Columns and Arias arrays by doubling when they are full. Every other method looks a column
' up by name through fncColumnNameToNo and overwrites one or two of its fields. Each method first
' checks the shared ErrorNo and returns at once while an earlier error is still recorded; failures
' are reported through MsgDisp, whose result becomes the new ErrorNo.
Option Strict Off
Option Explicit On
Public Class _Column
    ''' <summary>
    ''' Replaced in the constructor. Field initializers run before the constructor body, so this
    ''' default instance, and the _Combo built from it on the next line, last only until New assigns
    ''' the caller's PubClass.
    ''' </summary>
    Dim insPub As New PubClass
    Public Combo As New _Combo(insPub)
    ''' <summary>
    ''' Used only to report failures; on every failure path the value returned by MsgDisp is stored
    ''' into the shared ErrorNo.
    ''' </summary>
    Dim insMsg As New Message

    ''' <summary>
    ''' Binds this object to the caller's PubClass and rebuilds Combo after that assignment. This
    ''' way combo settings and column settings both write into the same Columns array and the same
    ''' ErrorNo.
    ''' </summary>
    Sub New(ByVal SinsPub As PubClass)
        insPub = SinsPub
        Combo = New _Combo(insPub)

    End Sub
    ''' <summary>
    ''' Column ADD In Grid (Define Column Design) 
    ''' </summary>
    Public Function Add(ByVal ColumnName As String, _
                             ByVal Hearder As String, _
                             ByVal CellType As ColumnType, _
                             ByVal CellWidth As Integer, _
                      ByVal CharLength As Integer _
                   , Optional ByVal EditType As CellEdit = CellEdit.EditMode) As Integer

        'Parameter Check
        Dim colNo As Integer
        Dim findcolNo As Integer
        ' Add returns 0 on every failure and otherwise returns the column count after the append,
        ' which is the new column's index plus one. For example, the first column added lands at
        ' index 0 and the call returns 1. A nonzero ErrorNo left by any earlier call stops it here
        ' without showing a new message.
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return 0
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        ' Column definitions are refused with Main_NotInit until Systems.InitEnd has been set, so
        ' initialisation must come before any Add.
        If Not insPub.Systems.InitEnd Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Main_NotInit, "Grid.Column.Add", "", 0)
            Return 0
        End If

        ' Names must be unique. A lookup that finds the name at any index of 0 or more rejects the
        ' call with Column_NameDuplicat, and both arrays and the count are left unchanged.
        findcolNo = insPub.fncColumnNameToNo(ColumnName, True)
        If findcolNo >= 0 Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameDuplicat, "Grid.Column.Add", ColumnName, 0)
            Return 0
        End If
        ' Growth by doubling: with ColumnCountMax 8 and ColumnCount 8, Columns and Arias are
        ' resized to upper bound 16 with their contents kept, and ColumnCountMax becomes 16. Arias
        ' is resized in step with Columns so both arrays keep the same bounds.
        If insPub.Systems.ColumnCountMax <= insPub.Systems.ColumnCount Then
            ReDim Preserve insPub.Columns(insPub.Systems.ColumnCountMax * 2)
            ReDim Preserve insPub.Arias(insPub.Systems.ColumnCountMax * 2)
            ' Each slot from the old maximum up to the new upper bound gets a new CodeFind. Add
            ' and the combo item methods call Clear and LoadData on ComboItems and rely on it
            ' being present.
            For colNo = insPub.Systems.ColumnCountMax To insPub.Systems.ColumnCountMax * 2
                insPub.Columns(colNo).ComboItems = New CodeFind
            Next
            insPub.Systems.ColumnCountMax = insPub.Systems.ColumnCountMax * 2
        End If
        ' The new column always goes at the first unused index, ColumnCount. ColumnCount itself is
        ' only advanced at the very end, after every field of the slot has been filled.
        colNo = insPub.Systems.ColumnCount
        insPub.Columns(colNo).Name = ColumnName
        insPub.Columns(colNo).HeaderText = Hearder
        insPub.Columns(colNo).Type = CellType
        insPub.Columns(colNo).Width = CellWidth
        ' HeaderWidth starts equal to Width. CellWidth later changes only Width, so the two can
        ' differ afterwards.
        insPub.Columns(colNo).HeaderWidth = CellWidth

        ' Date and date-time columns get fixed lengths of 10 and 19, and CharLength is ignored for
        ' them; every other type stores CharLength as given. CharLength can still overwrite either
        ' later.
        If CellType = ColumnType.DateTimeType Then
            insPub.Columns(colNo).Length = 19
        ElseIf CellType = ColumnType.DateType Then
            insPub.Columns(colNo).Length = 10

        Else
            insPub.Columns(colNo).Length = CharLength
        End If
        ' IME mode starts off here and is replaced further down for the decimal, long, date and
        ' date-time types. The IME method can change it afterwards.
        insPub.Columns(colNo).IMEtype = IMEtype.IMEoff
        ' The colour field names are derived from the column name: column Price gives
        ' Price_ColumnBackColor and Price_ColumnForeColor. Empty ColorFore and ColorBack mean no
        ' colour has been chosen; BackColor and ForeColor fill them.
        insPub.Columns(colNo).ColorColumnNameBack = ColumnName + "_ColumnBackColor"
        insPub.Columns(colNo).ColorColumnNameFore = ColumnName + "_ColumnForeColor"
        insPub.Columns(colNo).ColorFore = ""
        insPub.Columns(colNo).ColorBack = ""
        If CellType = ColumnType.DropDown Then
            ' Drop-down columns get three names built from the grid table name plus the column
            ' name: table T and column Kind give TKindcomboname, TKindcombofilter and
            ' TKindcomboOption. They start with an empty item list and the GridDisp button mode.
            insPub.Columns(colNo).ComboStringColumnName = insPub.DataSets.GridTableName & ColumnName & "comboname"
            insPub.Columns(colNo).ComboFilterColumnName = insPub.DataSets.GridTableName + ColumnName + "combofilter"
            insPub.Columns(colNo).ComboOptionColumnName = insPub.DataSets.GridTableName + ColumnName + "comboOption"
            insPub.Columns(colNo).ComboButtonToGrid = ComboButtonMode.GridDisp
            insPub.Columns(colNo).ComboItems.Clear()
        ElseIf CellType = ColumnType.DropDownList Then

            ' DropDownList receives the same three derived names, empty item list and button mode
            ' as DropDown; only the order of the last two assignments differs.
            insPub.Columns(colNo).ComboStringColumnName = insPub.DataSets.GridTableName + ColumnName + "comboname"
            insPub.Columns(colNo).ComboFilterColumnName = insPub.DataSets.GridTableName + ColumnName + "combofilter"
            insPub.Columns(colNo).ComboOptionColumnName = insPub.DataSets.GridTableName + ColumnName + "comboOption"
            insPub.Columns(colNo).ComboItems.Clear()
            insPub.Columns(colNo).ComboButtonToGrid = ComboButtonMode.GridDisp
        ElseIf CellType = ColumnType.DecimalType Then
            ' Decimal columns accept -9999999999.99 to 9999999999.99 by default, and long columns
            ' the same magnitude without a fraction. ValueMin and ValueMax replace these bounds,
            ' and both numeric types switch the IME to Numeric with zero display and zero-to-space
            ' off.
            insPub.Columns(colNo).NumValueMin = -9999999999.99
            insPub.Columns(colNo).NumValueMax = 9999999999.99
            insPub.Columns(colNo).NumZero = False
            insPub.Columns(colNo).NumZeroToSpace = False
            insPub.Columns(colNo).IMEtype = IMEtype.Numeric

        ElseIf CellType = ColumnType.LongType Then
            insPub.Columns(colNo).NumValueMin = -9999999999.0
            insPub.Columns(colNo).NumValueMax = 9999999999.0
            insPub.Columns(colNo).NumZero = False
            insPub.Columns(colNo).NumZeroToSpace = False
            insPub.Columns(colNo).IMEtype = IMEtype.Numeric
        ElseIf CellType = ColumnType.DateType Then

            ' Date and date-time columns both use DateMode for input, matching the fixed lengths
            ' chosen above.
            insPub.Columns(colNo).IMEtype = IMEtype.DateMode
        ElseIf CellType = ColumnType.DateTimeType Then

            insPub.Columns(colNo).IMEtype = IMEtype.DateMode
        End If
        insPub.Columns(colNo).Position = DispPosition.MidLeft
        ' EditType is written as EditMode here. The caller's value only replaces it after
        ' FieldLoad has been called with this column's name and index.
        insPub.Columns(colNo).EditType = CellEdit.EditMode
        insPub.Columns(colNo).LineNoFrom = 0
        insPub.Columns(colNo).LineNoTo = 0
        insPub.Columns(colNo).HeaderLineNoFrom = 0
        insPub.Columns(colNo).HeaderLineNoTo = 0
        insPub.Columns(colNo).HeaderVisible = True
        ' FieldLoad receives the new column's name and index while ColumnCount still excludes it.
        insPub.FieldControl.FieldLoad(insPub.Columns(colNo).Name, colNo)
        insPub.Columns(colNo).ChangeFlagLock = False
        insPub.Columns(colNo).EventLock = False
        insPub.Columns(colNo).TextMultiLine = False
        insPub.Columns(colNo).TextScroll = False
        insPub.Columns(colNo).EditType = EditType
        ' Any edit type other than EditMode locks the change flag, the same rule the EditMode
        ' method applies later. ChangeMode can release the lock again.
        If EditType <> CellEdit.EditMode Then
            insPub.Columns(colNo).ChangeFlagLock = True
        End If
        ' Remaining defaults: no word search, combo null value 0, tab stop and highlight on,
        ' underscore as the null character, no wide numbers and no format string.
        insPub.Columns(colNo).ComboWordSearch = False
        insPub.Columns(colNo).ComboNullValue = 0
        insPub.Columns(colNo).TabStop = True
        insPub.Columns(colNo).Highlight = True
        insPub.Columns(colNo).NullChar = "_"
        insPub.Columns(colNo).NumWide = False
        insPub.Columns(colNo).Format = ""

        ' The count is published last, so this column is counted only once every field above has
        ' been set.
        insPub.Systems.ColumnCount = colNo + 1

        Return insPub.Systems.ColumnCount
    End Function

    ''' <summary>
    ''' Set Column BackColor(Cell Alone BackColor) 
    ''' </summary>

    Public Function BackColor(ByVal ColumnName As String, _
       Optional ByVal ColorValue As Color = Nothing) As Boolean

        'Parameter Check
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        Dim colpos As Integer
        colpos = insPub.fncColumnNameToNo(ColumnName, False) 'Column Pointer Get
        If colpos >= 0 Then
            ' Omitting ColorValue passes Color.Empty, which ColorTranslator.ToHtml turns into an
            ' empty string, the same "no colour" value the first two branches store. A named
            ' colour such as Color.Red is stored as "Red", and other colours as a #RRGGBB string.
            If IsDBNull(ColorValue) Then
                insPub.Columns(colpos).ColorBack = ""
            ElseIf IsNothing(ColorValue) Then
                insPub.Columns(colpos).ColorBack = ""
            Else
                insPub.Columns(colpos).ColorBack = ColorTranslator.ToHtml(ColorValue)
            End If
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Column.BackColor", ColumnName, 0)
        Return False
    End Function

    ''' <summary>
    ''' Column WidthSize Set 
    ''' </summary>
    Public Function CellWidth(ByVal ColumnName As String, _
       ByVal CellSize As Integer) As Boolean

        'Parameter Check
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        Dim colpos As Integer
        colpos = insPub.fncColumnNameToNo(ColumnName, False) ' Get Column Pointer
        If colpos >= 0 Then
            ' Only Width changes; HeaderWidth keeps the value Add gave it.
            insPub.Columns(colpos).Width = CellSize
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Column.CellWidth", ColumnName, 0)
        Return False
    End Function
    ''' <summary>
    ''' Column Position Set
    ''' </summary>
    Public Function CellPosition(ByVal ColumnName As String, _
       ByVal Position As DispPosition) As Boolean

        'Parameter Check
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        Dim colpos As Integer
        colpos = insPub.fncColumnNameToNo(ColumnName, False) ' Get Column Pointer
        If colpos >= 0 Then
            insPub.Columns(colpos).Position = Position
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Column.CellPosition", ColumnName, 0)
        Return False
    End Function
    ''' <summary>
    ''' Column Change Flag Lock Enable /Disable
    ''' </summary>
    Public Function ChangeMode(ByVal ColumnName As String, _
        ByVal ChangeLock As Boolean) As Boolean

        'Parameter Check
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        Dim colpos As Integer
        colpos = insPub.fncColumnNameToNo(ColumnName, False) ' Get Column Pointer
        If colpos >= 0 Then
            ' Passing False here clears a lock that Add or EditMode set because the column's edit
            ' type is not EditMode.
            insPub.Columns(colpos).ChangeFlagLock = ChangeLock
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Column.ChangeMode", ColumnName, 0)
        Return False
    End Function

    Public Function CharLength(ByVal ColumnName As String, _
            ByVal Length As Integer) As Boolean

        'Parameter Check
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        Dim colpos As Integer
        colpos = insPub.fncColumnNameToNo(ColumnName, False) ' Get Column Pointer
        If colpos >= 0 Then
            ' Overwrites the length Add set, including the fixed 10 or 19 of date and date-time
            ' columns; Length is stored without a range check.
            insPub.Columns(colpos).Length = Length
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Column.CharLength", ColumnName, 0)
        Return False
    End Function
    ''' <summary>
    ''' Column CheckBox ON/OFF Value Set(default 1/0)
    ''' </summary>
    Public Function CheckOn(ByVal ColumnName As String, _
                    ByVal OnValue As Integer, _
                    ByVal OffVlaue As Integer) As Boolean

        'Parameter Check
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        Dim colpos As Integer
        colpos = insPub.fncColumnNameToNo(ColumnName, False) ' Get Column Pointer
        If colpos >= 0 Then
            ' The two integers are stored exactly as given, and neither is compared with the
            ' other.
            insPub.Columns(colpos).CheckOn = OnValue
            insPub.Columns(colpos).CheckOff = OffVlaue
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Column.CheckOn", ColumnName, 0)
        Return False
    End Function

    Public Function Clear() As Boolean
        ' Delegates to fncColumnClear and returns True in every case. Unlike every other method
        ' here, it neither checks nor sets a pending ErrorNo.
        insPub.fncColumnClear()
        Return True
    End Function
    ''' <summary>
    ''' Column Number Char. Comma(True) / None(False)
    ''' </summary>
    Public Function Comma(ByVal ColumnName As String, _
      ByVal OnOff As Boolean) As Boolean

        'Parameter Check
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        Dim colpos As Integer
        colpos = insPub.fncColumnNameToNo(ColumnName, False) ' Get Column Pointer
        If colpos >= 0 Then
            ' The flag is stored as given for a column of any type; Add does not set it.
            insPub.Columns(colpos).NumComma = OnOff
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Column.Comma", ColumnName, 0)
        Return False
    End Function
    ''' <summary>
    ''' Column  Number Dbit jyouhou Setting(Default).00
    ''' </summary>
    Public Function Digit(ByVal ColumnName As String, _
                ByVal DigitSize As Integer) As Boolean

        'Parameter Check
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        Dim colpos As Integer
        colpos = insPub.fncColumnNameToNo(ColumnName, False) ' Get Column Pointer
        If colpos >= 0 Then
            ' DigitSize is stored as given for a column of any type, with no range check, and Add
            ' does not set it.
            insPub.Columns(colpos).NumDigit = DigitSize
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Column.Digit", ColumnName, 0)
        Return False
    End Function
    ''' <summary>
    ''' Column Edit Mode "I/R/P/D"
    ''' </summary>
    Public Function EditMode(ByVal ColumnName As String, _
                    ByVal EditType As CellEdit) As Boolean

        'Parameter Check
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        Dim colpos As Integer
        colpos = insPub.fncColumnNameToNo(ColumnName, False) ' Get Column Pointer
        If colpos >= 0 Then
            insPub.Columns(colpos).EditType = EditType
            ' Switching to a non-EditMode type locks the change flag. Switching back to EditMode
            ' leaves the lock as it is, so ChangeMode is needed to release it.
            If EditType <> CellEdit.EditMode Then
                insPub.Columns(colpos).ChangeFlagLock = True
            End If
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Column.EditMode", ColumnName, 0)
        Return False
    End Function
    ''' <summary>
    '''  Column Event Invalid
    ''' </summary>
    Public Function EventMode(ByVal ColumnName As String, _
          ByVal EventLock As Boolean) As Boolean

        'Parameter Check
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        Dim colpos As Integer
        colpos = insPub.fncColumnNameToNo(ColumnName, False)
        If colpos >= 0 Then
            ' Add starts every column with EventLock False.
            insPub.Columns(colpos).EventLock = EventLock
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Column.EventMode", ColumnName, 0)
        Return False
    End Function
    ''' <summary>
    ''' Column ForeColor Set
    ''' </summary>
    Public Function ForeColor(ByVal ColumnName As String, _
        Optional ByVal ColorValue As Color = Nothing) As Boolean

        'Parameter Check
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        Dim colpos As Integer
        colpos = insPub.fncColumnNameToNo(ColumnName, False) ' Get Column Pointer
        If colpos >= 0 Then
            ' Uses the same colour rule as BackColor: an omitted colour is stored as an empty
            ' string, and any other colour as its HTML name or #RRGGBB text.
            If IsDBNull(ColorValue) Then
                insPub.Columns(colpos).ColorFore = ""
            ElseIf IsNothing(ColorValue) Then
                insPub.Columns(colpos).ColorFore = ""
            Else
                insPub.Columns(colpos).ColorFore = ColorTranslator.ToHtml(ColorValue)
            End If
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Column.ForeColor", ColumnName, 0)
        Return False
    End Function
    ''' <summary>
    ''' Column Number Format String Set 
    ''' </summary>
    Public Function Format(ByVal ColumnName As String, _
     ByVal value As String) As Boolean

        'Parameter Check
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        Dim colpos As Integer
        colpos = insPub.fncColumnNameToNo(ColumnName, False) ' Get Column Pointer
        If colpos >= 0 Then
            ' The string is stored as given, and Add starts every column with an empty format.
            insPub.Columns(colpos).Format = value
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Column.Format", ColumnName, 0)
        Return False
    End Function
    ''' <summary>
    ''' Column Full Number Zero Insert/None
    ''' </summary>
    Public Function FullZeroDisp(ByVal ColumnName As String, _
         ByVal OnOff As Boolean) As Boolean

        'Parameter Check
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        Dim colpos As Integer
        colpos = insPub.fncColumnNameToNo(ColumnName, False) ' Get Column Pointer
        If colpos >= 0 Then
            ' Add sets NumZero to False for decimal and long columns; any column type can change
            ' it here.
            insPub.Columns(colpos).NumZero = OnOff
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Column.FullZeroDisp", ColumnName, 0)
        Return False
    End Function
    ''' <summary>
    ''' Column Cell Highlight (True) / None(False)
    ''' </summary>
    Public Function Highlight(ByVal ColumnName As String, _
    ByVal OnOff As Boolean) As Boolean

        'Parameter Check
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        Dim colpos As Integer
        colpos = insPub.fncColumnNameToNo(ColumnName, False) ' Get Column Pointer
        If colpos >= 0 Then
            ' Add starts every column with Highlight True.
            insPub.Columns(colpos).Highlight = OnOff
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Column.Highlight", ColumnName, 0)
        Return False
    End Function
    Public Function IME(ByVal ColumnName As String, _
  ByVal IMEmode As IMEtype) As Boolean

        'Parameter Check
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        Dim colpos As Integer
        colpos = insPub.fncColumnNameToNo(ColumnName, False) ' Get Column Pointer
        If colpos >= 0 Then
            ' Replaces the IME mode Add chose from the column type: off, Numeric or DateMode.
            insPub.Columns(colpos).IMEtype = IMEmode
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Column.IME", ColumnName, 0)
        Return False
    End Function
    ''' <summary>
    '''  Column Line 
    ''' </summary>
    Public Function Line(ByVal ColumnName As String, _
        ByVal LineNoFrom As Integer, _
        ByVal LineNoTo As Integer) As Boolean
        'Parameter Check
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        ' Both line numbers must lie between 0 and Sizes.Line - 1. With Sizes.Line at 3, the
        ' values 0, 1 and 2 pass and 3 fails with Design_LineRangeOver, which reports the
        ' offending number. The range checks run before the name lookup, so a bad line number is
        ' reported even when the name is also unknown.
        If 0 <= LineNoFrom And LineNoFrom < insPub.Sizes.Line Then
        Else
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Design_LineRangeOver, "Grid.Column.Line", "", LineNoFrom)
            Return False
        End If
        If 0 <= LineNoTo And LineNoTo < insPub.Sizes.Line Then
        Else
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Design_LineRangeOver, "Grid.Column.Line", "", LineNoTo)
            Return False
        End If
        Dim colpos As Integer
        colpos = insPub.fncColumnNameToNo(ColumnName, False) 'get Column Pointer
        If colpos >= 0 Then
            insPub.Columns(colpos).LineNoFrom = LineNoFrom
            insPub.Columns(colpos).LineNoTo = LineNoTo
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Column.Line", ColumnName, 0)
        Return False
    End Function
    Public Function NullChar(ByVal ColumnName As String, _
    ByVal Value As String) As Boolean

        'Parameter Check
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If

        Dim colpos As Integer
        colpos = insPub.fncColumnNameToNo(ColumnName, False) ' Get Column Pointer
        If colpos >= 0 Then
            ' Exactly one character is always stored: a one-character value as given, an empty
            ' value as a space, and a longer value cut to its first character, so "ab" stores "a".
            ' Add's default is an underscore.
            If Len(Value) = 1 Then
                insPub.Columns(colpos).NullChar = Value
            ElseIf Len(Value) = 0 Then
                insPub.Columns(colpos).NullChar = " "
            Else
                insPub.Columns(colpos).NullChar = Left(Value, 1)
            End If
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Column.NullChar", ColumnName, 0)
        Return False
    End Function
    Public Function NumWide(ByVal ColumnName As String, _
    ByVal OnOff As Boolean) As Boolean

        'Parameter Check
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        Dim colpos As Integer
        colpos = insPub.fncColumnNameToNo(ColumnName, False) ' Get Column Pointer
        If colpos >= 0 Then
            ' Add starts every column with NumWide False.
            insPub.Columns(colpos).NumWide = OnOff
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Column.TabStop", ColumnName, 0)
        Return False
    End Function
    ''' <summary>
    ''' Column TabStop Set for Cursor Move Join(default True)
    ''' </summary>
    ''' <remarks>defalut True</remarks>
    Public Function TabStop(ByVal ColumnName As String, _
                        ByVal TabStopMode As Boolean) As Boolean

        'Parameter Check
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        Dim colpos As Integer
        colpos = insPub.fncColumnNameToNo(ColumnName, False) ' Get Column Pointer
        If colpos >= 0 Then
            ' Add starts every column with TabStop True.
            insPub.Columns(colpos).TabStop = TabStopMode
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Column.TabStop", ColumnName, 0)
        Return False
    End Function
    ''' <summary>
    ''' Column Multi Line Condition Set
    ''' </summary>
    Public Function TextMultiLine(ByVal ColumnName As String, _
                    ByVal MultiLine As Boolean, _
                    ByVal ScrollBar As Boolean) As Boolean

        'Parameter Check
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        Dim colpos As Integer
        colpos = insPub.fncColumnNameToNo(ColumnName, False) 'Column Pointer
        If colpos >= 0 Then
            ' Both flags are set together, and Add starts both of them False.
            insPub.Columns(colpos).TextMultiLine = MultiLine
            insPub.Columns(colpos).TextScroll = ScrollBar
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Column.TextMultiLine", ColumnName, 0)
        Return False
    End Function
    ''' <summary>
    '''  Column Value Max Check Set
    ''' </summary>
    Public Function ValueMax(ByVal ColumnName As String, _
                ByVal MaxValue As Double) As Boolean

        'Parameter Check
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        Dim colpos As Integer
        colpos = insPub.fncColumnNameToNo(ColumnName, False) 'Pointer
        If colpos >= 0 Then
            ' Replaces the upper bound Add sets for decimal columns (9999999999.99) and long
            ' columns (9999999999); it is stored without comparing it to NumValueMin.
            insPub.Columns(colpos).NumValueMax = MaxValue
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Column.ValueMax", ColumnName, 0)
        Return False
    End Function
    ''' <summary>
    ''' Column Min Value Check Set
    ''' </summary>
    Public Function ValueMin(ByVal ColumnName As String, _
                ByVal MinValue As Double) As Boolean

        'Parameter Check
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        Dim colpos As Integer
        colpos = insPub.fncColumnNameToNo(ColumnName, False)
        If colpos >= 0 Then
            ' Replaces the lower bound Add sets for decimal and long columns; it is stored without
            ' comparing it to NumValueMax.
            insPub.Columns(colpos).NumValueMin = MinValue
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Column.ValueMin", ColumnName, 0)
        Return False
    End Function
    ''' <summary>
    ''' Column Number Type Zero ==> Space or 0
    ''' </summary>
    Public Function ZeroToSpace(ByVal ColumnName As String, _
    ByVal OnOff As Boolean) As Boolean

        'Parameter Check
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        Dim colpos As Integer
        colpos = insPub.fncColumnNameToNo(ColumnName, False) 'column pointer
        If colpos >= 0 Then
            ' Add sets this to False for decimal and long columns; any column type can change it
            ' here.
            insPub.Columns(colpos).NumZeroToSpace = OnOff
            Return True
        End If
        insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Column_NameError, "Grid.Column.ZeroToSpace", ColumnName, 0)
        Return False
    End Function
End Class
