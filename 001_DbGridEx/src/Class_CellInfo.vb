'2008/08/13

Public Enum ColumnType
    ''' <summary>
    ''' Values are grouped by tens: text kinds 1 to 3, numbers 11 and 12, check box 21, drop-downs
    ''' 31 and 32, dates 41 and 42, button 51.
    ''' </summary>
    StringType = 1
    PostNoType = 2
    TelNoType = 3
    LongType = 11
    DecimalType = 12
    CheckBoxType = 21
    DropDown = 31
    DropDownList = 32
    DateType = 41
    DateTimeType = 42
    ButtonType = 51
End Enum

Public Enum IMEtype
    NoControl = 0
    Numeric = 1
    IMEon = 2
    IMEoff = 3
    Hiragana = 4
    Katakana = 5
    KatakanaHalf = 6
    Alpha = 7
    AlphaFull = 8
    DateMode = 9
End Enum

Public Enum CellEdit
    EditMode = 1
    NoDispMode = 2
    ReadOnlyMode = 3
    SystemField = 10
End Enum

Public Enum RowMultiColor
    MultiOff = 0
    OddLine = 1
    EvenLine = 2
    AllLine = 3
End Enum

Public Enum LineEditMode
    NoSet = -10
    Unknown = 0
    NoEdit = 1
    Edited = 2
    NewEdit = 3
    NewLine = 4
    Deleted = -1
    DeletedNewLine = -2
End Enum

''' <summary>
''' Values of the hidden change field: 0 unchanged, 1 changed. The lock field holds LineLockMode.
''' </summary>
Public Enum DataStatus
    RecordNonChanged = 0
    RecordChanged = 1
End Enum

Public Enum LineChange
    UpLine = -1
    DownLine = 1
End Enum

Public Enum CellMoveMode
    NextCell = 1
    PerviousCell = -1
    ''' <summary>
    ''' Sideways moves are 1 or -1 and vertical moves 10 or -10, so the sign gives the direction.
    ''' </summary>
    UpCell = -10
    DownCell = 10
End Enum

Public Enum EnterKey
    DoubleClickMode = 1
    NextCellMode = 2
End Enum

Public Enum ComboButtonMode
    GridDisp = 1
    EventOnly = 2
End Enum

Public Enum DispPosition
    NoSet = 0
    ''' <summary>
    ''' The tens digit gives the row (1 top, 2 middle, 3 bottom) and the units digit the column (1
    ''' left, 2 center, 3 right).
    ''' </summary>
    TopLeft = 11
    TopCenter = 12
    TopRight = 13
    MidLeft = 21
    MidCenter = 22
    MidRight = 23
    BottomLeft = 31
    BottomCenter = 32
    BottomRight = 33
End Enum

Public Enum LineLockMode
    NoLock = 0
    Lock = 1
End Enum

Public Enum ScrollBarType
    Auto = 0
    HorizontalOff = 1
    VerticalOff = 2
End Enum

Public Enum LineStatus
    ''' <summary>
    ''' Each single state is a distinct power of two, so states combine as bit flags.
    ''' </summary>
    NormalLine = 1
    NormalEdit = 2
    NormalDelete = 4

    NewLine = 8
    NewEdit = 16
    NewDelete = 32

    ''' <summary>
    ''' AllLine 63 sets all six bits, NotDelete 27 is 1+2+8+16 without either delete bit,
    ''' NewLine_NewEdit 24 is 8+16.
    ''' </summary>
    AllLine = 63
    NotDelete = 27
    NewLine_NewEdit = 24

End Enum
