' Holds the shared state of a DataGridView-based editing control and the helper routines that act
' on it. Layout, colours, fonts, hidden system columns, cursor position and the bound DataTable
' all live in public structure fields that other code reads and writes directly. fncinitPub must
' run first: it binds the grid, sizes the Columns and Arias arrays and creates the Graphics used
' for drawing. fncColumnClear then rebuilds the DataSet and registers five hidden system columns
' ahead of any user column. fncAriaMake computes a cell's bounds into Jobs.X1 to Y2, which
' fncCellTextDraw paints through, and the cursor helpers leave their result in Cursors.NextX and
' NextY rather than returning it. Grid rows and table rows are linked through the hidden RecordNo
' and KeyField columns, and edits mark a row through the EditField, ChangeField and LockField
' columns.
Imports System.Windows.Forms
Imports System.Data
Imports DbGridEx.CodeFind

''' <summary>
''' One instance carries everything a grid control needs. Its structures are public fields, so any
''' code that holds the instance can change layout, cursor or data state without going through a
''' method.
''' </summary>
Public Class PubClass
    ''' <summary>
    ''' The grid and the editor controls laid over it, plus the timers whose ticks carry out
    ''' deferred work such as TIMER_CURSOR after fncCellMove and TIMER_RECORDUPDATE after
    ''' fncEdittingDataUpdate.
    ''' </summary>
    Public Structure ControlStructure
        Public MeForm As UserControl
        Public MasterForm As Control
        Public MasterFormName As String
        Public MasterControl As String
        ''' <summary>
        ''' The grid itself. fncinitPub sets it, and nearly every other member dereferences it.
        ''' </summary>
        Public DGV As DataGridView
        Public TEXTE As TextBox
        Public TEXTF As TextBox
        Public COMG As DataGridView
        Public COMT As TextBox
        Public COML As Label
        Public COMB As Button
        Public BUTT As Button
        Public CHKT As TextBox
        Public CHKL As Label
        Public CHKB As CheckBox
        Public TIMER_CURSOR As Timer
        Public TIMER_COMBO As Timer
        Public TIMER_COMBOFCL As Timer
        Public TIMER_RECORDUPDATE As Timer
        Public TIMER_COMBOGRID_FOCUS As Timer
    End Structure
    ''' <summary>
    ''' Colour settings. fncinitPub fills them from system colours, and fncCellTextDraw takes Line
    ''' from here for its cell borders.
    ''' </summary>
    Public Structure ColorStructure
        Public Fore As System.Drawing.Color
        Public ForeMinus As System.Drawing.Color
        Public Back As System.Drawing.Color
        Public HeaderFont As System.Drawing.Color
        Public HeaderBack As System.Drawing.Color
        Public HeaderLine1 As System.Drawing.Color
        Public HeaderLine2 As System.Drawing.Color
        Public Line As System.Drawing.Color
        Public MultiMode As RowMultiColor
        Public MultiFont As System.Drawing.Color
        Public MultiBack As System.Drawing.Color
        Public HighlightLineFont As System.Drawing.Color
        Public HighlightLineBack As System.Drawing.Color
        Public HighlightLine As Boolean
        Public ButtonFace As System.Drawing.Color
        Public ButtonHightLight As System.Drawing.Color
        Public ButtonShadow As System.Drawing.Color
        Public EditFore As System.Drawing.Color
        Public EditBack As System.Drawing.Color
        Public EditHightLight As System.Drawing.Color
        Public ComboItemsOverColor As System.Drawing.Color
        Public BackColorExtMode As Boolean
        Public FocusBackColor As System.Drawing.Color
        Public ReadOnlyBackColor As System.Drawing.Color
    End Structure
    Public Structure FontStructure
        Public FontName As String
        Public FontSize As Single
        Public HeaderFontName As String
        Public HeaderFontSize As Single
    End Structure
    ''' <summary>
    ''' Pixel sizes. Line is the number of text lines per record and bounds the Heights arrays.
    ''' MarginX and MarginY are the text insets that fncCellTextDraw applies on each side.
    ''' </summary>
    Public Structure SizeStructure
        Public GridLeft As Integer
        Public GridTop As Integer
        Public GridWidth As Integer
        Public GridHeight As Integer
        Public Line As Integer
        Public RowHeaderWidth As Integer
        Public RowHeaderWidth_R As Integer
        ''' <summary>
        ''' Scale factor for fncMagnification. fncinitPub sets it to 1.0.
        ''' </summary>
        Public Magnification As Single
        ''' <summary>
        ''' Scroll bar thickness that fncClipAria subtracts for each visible bar. fncinitPub does
        ''' not set it.
        ''' </summary>
        Public Scroll As Integer
        Public MarginX As Integer
        Public MarginY As Integer
        Public ComboBWidth As Integer
        Public ComboBWidth_R As Integer
        Public ComboSearchItems As Integer
    End Structure
    ''' <summary>
    ''' Header and row heights. fncAriaMake uses RowHeight_MR and HeaderHeight_MR as the actual
    ''' pixel step per grid row and the header offset.
    ''' </summary>
    Public Structure HeightStructure
        Public HeaderHeight As Integer
        Public HeaderHeight_M As Integer
        Public HeaderHeight_MR As Integer
        Public RowHeight As Integer
        Public RowHeight_M As Integer
        Public RowHeight_MR As Integer
        ''' <summary>
        ''' Per-line height arrays with upper bound Sizes.Line, so they hold Line + 1 entries.
        ''' fncHeightSet and fncColumnClear reallocate them.
        ''' </summary>
        Public LineHeight() As Integer
        Public LineHeaderHeight() As Integer
        Public LineHeight_R() As Integer
        Public LineHeaderHeight_R() As Integer
    End Structure
    ''' <summary>
    ''' Global behaviour flags and the names of the hidden system columns.
    ''' </summary>
    Public Structure SystemStructure
        Public EditField As String
        Public ChangeField As String
        Public DispField As String
        Public KeyField As String
        Public RecordNo As String
        Public LockField As String
        ''' <summary>
        ''' Running key counter. It starts at 0 in fncinitPub.
        ''' </summary>
        Public KeyNo As Long
        Public ColumnCountMax As Integer
        ''' <summary>
        ''' Number of Columns slots in use, including the five system columns that fncColumnClear
        ''' registers first. Column loops run from 0 to ColumnCount - 1.
        ''' </summary>
        Public ColumnCount As Integer
        Public ComboLine As Integer
        Public EditLock As Boolean
        Public RowPostEvent As Boolean
        Public InitEnd As Boolean
        Public CreateEnd As Boolean
        Public FocusToSelectAll As Boolean
        Public ReadOnlyFocus As Boolean
        Public MuseLButton As Boolean
        Public MuseRButton As Boolean
        ''' <summary>
        ''' Selects the branch in fncNullCheck. When it is True, DBNull is replaced by a
        ''' type-specific default instead of Nothing.
        ''' </summary>
        Public NullCheck As Boolean
        Public ComboSearchWord As String
        Public ComboClickToDropDown As Boolean
        Public MouseClick As Boolean
        Public SclollBar As ScrollBarType
        Public EnterKeyMode As EnterKey
        Public AllColumnReadOnly As Boolean
        Public Tag As String
    End Structure
    ''' <summary>
    ''' Definition of one grid column, indexed by column number in Columns. FieldControl maps the
    ''' column's Name back to that number.
    ''' </summary>
    Public Structure ColumnStructure
        Public Name As String
        Public Type As ColumnType
        Public EditType As CellEdit
        Public Position As DispPosition
        Public IMEtype As IMEtype
        Public LineNoFrom As Integer
        Public LineNoTo As Integer
        Public Width As Integer
        Public Length As Integer
        Public ComboStringColumnName As String
        Public ComboFilterColumnName As String
        Public ComboOptionColumnName As String
        ''' <summary>
        ''' Code-to-text list for combo columns. fncinitPub gives each slot its own instance.
        ''' </summary>
        Public ComboItems As CodeFind
        ''' <summary>
        ''' Neighbouring DropDownList columns that share a nonzero group are skipped as one unit by
        ''' fncCellCalNext and fncCellCalPervious.
        ''' </summary>
        Public ComboGroup As Integer
        Public ComboNullLine As Boolean
        Public ComboNullValue As Integer
        Public ComboButtonToGrid As ComboButtonMode
        Public ComboWordSearch As Boolean
        Public NumComma As Boolean
        Public NumDigit As Integer
        Public NumZero As Boolean
        Public NumValueMin As Double
        Public NumValueMax As Double
        Public NumZeroToSpace As Boolean
        ''' <summary>
        ''' Stored values that mean checked and unchecked. fncValueToControlDisp compares the cell
        ''' value with CheckOn.
        ''' </summary>
        Public CheckOn As Integer
        Public CheckOff As Integer
        ''' <summary>
        ''' When True, writing the column through fncCellValueSet does not mark the row as edited.
        ''' </summary>
        Public ChangeFlagLock As Boolean
        Public EventLock As Boolean
        Public TextMultiLine As Boolean
        Public TextScroll As Boolean
        Public TabStop As Boolean
        Public Highlight As Boolean
        Public NullChar As String
        Public NumWide As Boolean
        Public Format As String
        Public ColorColumnNameBack As String
        Public ColorColumnNameFore As String
        Public ColorBack As String
        Public ColorFore As String
        Public HeaderLineNoFrom As Integer
        Public HeaderLineNoTo As Integer
        Public HeaderVisible As Boolean
        Public HeaderWidth As Integer
        Public HeaderText As String
        Public HeaderPosition As DispPosition
    End Structure

    ''' <summary>
    ''' Per-column cell and header rectangles, indexed like Columns. The _R fields are the ones
    ''' fncAriaMake reads; it shifts them by scroll offset and row position.
    ''' </summary>
    Public Structure AriaStructure
        Public CellX1 As Integer
        Public CellY1 As Integer
        Public CellX2 As Integer
        Public CellY2 As Integer
        Public CellX1_R As Integer
        Public CellY1_R As Integer
        Public CellX2_R As Integer
        Public CellY2_R As Integer
        Public CellActive As Boolean
        Public CellHX1 As Integer
        Public CellHY1 As Integer
        Public CellHX2 As Integer
        Public CellHY2 As Integer
        Public CellHX1_R As Integer
        Public CellHY1_R As Integer
        Public CellHX2_R As Integer
        Public CellHY2_R As Integer
        Public HeaderActive As Boolean
    End Structure
    ''' <summary>
    ''' Focus is the current cell and Focused the one before it, both set by fncCursorSet. Next is
    ''' the target computed by the fncCellCal functions. Move is the pending target stored by
    ''' fncCellMove. A value of -1 means no cell.
    ''' </summary>
    Public Structure CursorStructure
        Public MoveX As Integer
        Public MoveY As Integer
        Public FocusX As Integer
        Public FocusY As Integer
        Public FocusRecordNo As Integer
        Public FocusedX As Integer
        Public FocusedY As Integer
        Public NextX As Integer
        Public NextY As Integer
        Public LastCell As Boolean
        Public MouseX As Integer
        Public MouseY As Integer
    End Structure
    ''' <summary>
    ''' The grid's DataSet, its data and combo tables, and their binding sources. fncColumnClear
    ''' recreates GridDataSet and both tables.
    ''' </summary>
    Public Structure DataSetStructure
        Public GridDataSetName As String
        Public GridDataSet As DataSet
        Public GridTableName As String
        Public GridTable As DataTable
        Public GridSource As BindingSource
        Public GridSort As String
        Public AddTable As DataRow
        Public ComboTableName As String
        Public ComboTable As DataTable
        Public ComboCodeName As String
        Public ComboFilterName As String
        Public ComboOptionName As String
        Public ComboSource As BindingSource
        Public GridFilter As String
    End Structure
    ''' <summary>
    ''' Scratch area shared between calls. X1 to Y2 and CellActive are the output of fncAriaMake.
    ''' The Editting flags mark an open editor and are waited on by fncEdittingDataUpdate.
    ''' Grid_RecordNo and Grid_GridNo are the snapshot taken by fncGetGridRecordNo.
    ''' </summary>
    Public Structure JobStructure
        Public X1 As Integer
        Public Y1 As Integer
        Public X2 As Integer
        Public Y2 As Integer
        Public Column As Integer
        Public GridTopLine As Integer
        Public DispLine As Integer
        Public CellActive As Boolean
        Public ButtonDispX As Integer
        Public ButtonDispY As Integer
        Public CheckDispX As Integer
        Public CheckDispY As Integer
        Public ComboDispX As Integer
        Public ComboDispY As Integer
        Public TextDispX As Integer
        Public TextDispY As Integer
        Public EdittingText As Boolean
        Public EdittingCombo As Boolean
        Public EdittingCheck As Boolean
        Public EdittingUpdate As Boolean
        Public Combo_EndEditEvent_IsEnd As Boolean
        Public Grid_RecordNo() As Integer
        Public Grid_GridNo() As Integer
        Public Grid_RecordCount As Integer
    End Structure
    Public Structure RecordStructure
        Public DataSetRecNo As Integer
        Public GridRecNo As Integer
        Public DataSetEOF As Boolean
        Public DataSetBOF As Boolean
        Public GridEOF As Boolean
        Public GridBOF As Boolean
    End Structure
    ''' <summary>
    ''' Which row edit states count as included, checked per row by fncRecordFilterCheck. The Del
    ''' flags apply to the negated states.
    ''' </summary>
    Public Structure FilterStructure
        Public NormalLine As Boolean
        Public NormalEdit As Boolean
        Public NormalDel As Boolean
        Public NewLine As Boolean
        Public NewEdit As Boolean
        Public NewDel As Boolean
    End Structure
    Public Structure ResourceStructure
        Public dgvGraph As Graphics
    End Structure
    Public Structure EventStructure
        Public GotFoucs As Boolean
    End Structure
    ''' <summary>
    ''' Chooses which of a column's names fncKeyToTableValue reads: the column itself or one of its
    ''' three combo companion columns.
    ''' </summary>
    Public Enum ColumnNameType
        Normal
        ComboString
        ComboFilter
        ComboOption
    End Enum
    Public Columns() As ColumnStructure
    Public Colors As ColorStructure
    Public Sizes As SizeStructure
    Public Heights As HeightStructure
    Public Fonts As FontStructure
    Public Systems As SystemStructure
    Public Cursors As CursorStructure
    Public DataSets As DataSetStructure
    Public Jobs As JobStructure
    Public Records As RecordStructure
    Public Filters As FilterStructure
    Public Resources As ResourceStructure
    Public Controls As ControlStructure
    Public Events As EventStructure
    Public Arias() As AriaStructure
    ''' <summary>
    ''' Outcome of the last fncColumnNameToNo call, which resets it to No_Error on entry.
    ''' </summary>
    Public ErrorNo As Message.ErrorCodes
    Private insMsg As New Message
    ' The first displayed row as fncFirstRowSync last left it in step, and Mono's private first
    ' row that it reads (Nothing on .NET). fncAriaMake calls it for every cell it places.
    Private prvFirstRow As Integer
    ''' <summary>
    ''' Looked up once for the whole class. fncFirstRowSync treats Nothing as the signal that it has
    ''' no work to do.
    ''' </summary>
    Private Shared ReadOnly prvFirstRowField As Reflection.FieldInfo = GetType(DataGridView).GetField("first_row_index", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
    ''' <summary>
    ''' Name-to-number map for Columns. It is filled by FieldLoad in fncColumnClear and queried by
    ''' FieldScan in fncColumnNameToNo.
    ''' </summary>
    Public FieldControl As New FieldControlClass
    ''' <summary>
    ''' Two separate formatters. The editor can keep its settings while fnc_Text_ConvString
    ''' reconfigures TextBoxCommonDisp for each value it formats for display.
    ''' </summary>
    Public TextBoxCommonEdit As New TextBoxCommon
    Public TextBoxCommonDisp As New TextBoxCommon
    ''' <summary>
    ''' Must run before any other member. It sets Controls.DGV, sizes Columns and Arias, and creates
    ''' Resources.dgvGraph, all of which the rest dereference. It returns True on every path.
    ''' </summary>
    Public Function fncinitPub(ByVal ContDVG As DataGridView) As Boolean
        ' The ReDim calls below use this as the upper bound, so 30 gives 31 slots, 0 to 30. The
        ' first five are taken by fncColumnClear for system columns.
        Systems.ColumnCountMax = 30
        Systems.ColumnCount = 0
        Systems.ComboLine = 8
        Systems.RowPostEvent = False
        Systems.InitEnd = False
        ' The grid and the table are searched by these names. fncColumnClear registers them, in a
        ' different order, as columns 0 to 4.
        Systems.EditField = "_SYSTEM_EDIT_FLAG"
        Systems.ChangeField = "_SYSTEM_CHANGE_FIELD"
        Systems.DispField = "_SYSTEM_DISP_FIELD"
        Systems.KeyField = "_SYSTEM_KEY_FIELD"
        Systems.RecordNo = "_SYSTEM_RECORDNO_FIELD"
        Systems.LockField = "_SYSTEM_LOCK_FIELD"
        Systems.KeyNo = 0
        Systems.EditLock = False
        Systems.CreateEnd = False
        Systems.SclollBar = ScrollBarType.Auto
        Systems.FocusToSelectAll = True
        Systems.ReadOnlyFocus = True
        Systems.MuseLButton = False
        Systems.MuseRButton = False
        Systems.EnterKeyMode = EnterKey.NextCellMode
        Systems.AllColumnReadOnly = False
        ' -1 means no focused cell. fncCellCalNext and fncCellCalPervious test FocusX and FocusY
        ' against it before indexing Columns.
        Cursors.MoveX = -1
        Cursors.MoveY = -1
        Cursors.FocusX = -1
        Cursors.FocusY = -1
        Cursors.FocusRecordNo = -1
        DataSets.ComboCodeName = "_SYSTEMCOMBOCODE"
        DataSets.ComboFilterName = "_SYSTEMCOMBOFILTER"
        DataSets.ComboOptionName = "_SYSTEMCOMBOOPTION"
        DataSets.ComboTableName = "_SYSTEMCOMBOTABLE"
        DataSets.GridFilter = ""
        Sizes.Magnification = 1.0
        Sizes.Line = 1
        Sizes.RowHeaderWidth = 20
        Sizes.RowHeaderWidth_R = 20
        Sizes.ComboBWidth = 20
        Sizes.ComboBWidth_R = 20
        Sizes.MarginX = 3
        Sizes.MarginY = 2
        Colors.Fore = System.Drawing.SystemColors.ControlText
        Colors.ForeMinus = Color.Red
        Colors.Back = System.Drawing.SystemColors.Window
        Colors.HeaderFont = System.Drawing.SystemColors.WindowText
        Colors.HeaderBack = System.Drawing.SystemColors.Control
        Colors.HeaderLine1 = System.Drawing.SystemColors.ControlDark
        Colors.HeaderLine2 = System.Drawing.SystemColors.ControlLightLight
        Colors.Line = System.Drawing.SystemColors.ControlDark
        Colors.MultiMode = RowMultiColor.MultiOff
        Colors.MultiFont = System.Drawing.SystemColors.WindowText
        Colors.MultiBack = System.Drawing.ColorTranslator.FromOle(&HC0FFC0)
        Colors.HighlightLineFont = System.Drawing.SystemColors.WindowText
        Colors.HighlightLineBack = System.Drawing.SystemColors.GradientActiveCaption
        Colors.HighlightLine = True
        Colors.ButtonFace = System.Drawing.SystemColors.Control
        Colors.ButtonHightLight = System.Drawing.SystemColors.ButtonHighlight
        Colors.ButtonShadow = System.Drawing.SystemColors.ButtonShadow
        Colors.EditFore = System.Drawing.SystemColors.WindowText
        Colors.EditBack = System.Drawing.SystemColors.Window
        Colors.EditHightLight = System.Drawing.SystemColors.MenuHighlight
        Colors.BackColorExtMode = False
        Colors.FocusBackColor = Color.Aquamarine
        Colors.ReadOnlyBackColor = Color.Yellow
        Heights.RowHeight = 20
        Heights.RowHeight_M = 20
        Heights.RowHeight_MR = 20
        Heights.HeaderHeight = 20
        Heights.HeaderHeight_M = 20
        Heights.HeaderHeight_MR = 20
        Fonts.FontName = "MS UI Gothic"
        Fonts.FontSize = 9
        Fonts.HeaderFontName = "MS UI Gothic"
        Fonts.HeaderFontSize = 9
        DataSets.GridSort = ""
        Cursors.FocusX = -1
        Cursors.FocusY = -1
        Cursors.FocusRecordNo = -1
        Cursors.FocusedX = -1
        Cursors.FocusedY = -1
        Jobs.EdittingCheck = False
        Jobs.EdittingCombo = False
        Jobs.EdittingText = False
        Jobs.EdittingUpdate = False
        Jobs.Combo_EndEditEvent_IsEnd = False
        ' Upper bound ColumnCountMax, so both arrays run from 0 to 30 and share one index per
        ' column.
        ReDim Columns(Systems.ColumnCountMax)
        ReDim Arias(Systems.ColumnCountMax)
        ' Each slot gets its own CodeFind, because fncComboCodeToString calls Find on
        ' Columns(n).ComboItems without checking for Nothing.
        For I As Integer = 0 To Systems.ColumnCountMax
            Columns(I).ComboItems = New CodeFind
        Next
        Controls.DGV = ContDVG
        Events.GotFoucs = False
        Filters.NewDel = False
        Filters.NewEdit = False
        Filters.NewLine = False
        Filters.NormalDel = False
        Filters.NormalEdit = False
        Filters.NormalLine = False
        ' The one Graphics kept for the grid. fncCellTextDraw paints straight through it, outside
        ' any Paint event, and never disposes it.
        Resources.dgvGraph = Controls.DGV.CreateGraphics()
        Return True
    End Function
    ''' <summary>
    ''' Puts the client-area bounds of column ColumnNo on grid row LogicLine, or of its header when
    ''' Header is True, into Jobs.X1 to Y2 and Jobs.CellActive. Every row is assumed to be
    ''' RowHeight_MR pixels high.
    ''' </summary>
    Public Function fncAriaMake(ByVal ColumnNo As Integer, ByVal LogicLine As Integer, Optional ByVal Header As Boolean = False) As Boolean
        Dim StartLine As Integer
        ' An empty grid has no first displayed row to read, so rows are counted from 0. Otherwise
        ' the Mono index is synchronised before FirstDisplayedScrollingRowIndex is read.
        If Controls.DGV.RowCount > 0 Then
            Call fncFirstRowSync()
            StartLine = Controls.DGV.FirstDisplayedScrollingRowIndex
        Else
            StartLine = 0
        End If
        Dim VerticalOffset As Integer
        ' Header bounds get no vertical shift, so they stay put whichever row is scrolled to the
        ' top.
        If Header = True Then
            VerticalOffset = 0
        Else
            If Controls.DGV.ColumnHeadersVisible Then
                ' For example, with RowHeight_MR 20, HeaderHeight_MR 20, first displayed row 5 and
                ' LogicLine 7, the offset is 20 * 2 + 20 = 60, added to CellY1_R. A LogicLine
                ' above the first row gives a negative offset.
                VerticalOffset = Heights.RowHeight_MR * (LogicLine - StartLine) + Heights.HeaderHeight_MR
            Else
                VerticalOffset = Heights.RowHeight_MR * (LogicLine - StartLine)
            End If
        End If
        Dim HorizontalOffset As Integer
        ' Child control 0 is the bar that fncClipAria subtracts from the height. Only while it
        ' shows does the horizontal scroll offset move the cell left.
        If Controls.DGV.Controls.Item(0).Visible Then
            HorizontalOffset = Controls.DGV.HorizontalScrollingOffset
        Else
            HorizontalOffset = 0
        End If
        If Header = True Then
            Jobs.X1 = Arias(ColumnNo).CellHX1_R - HorizontalOffset
            Jobs.X2 = Arias(ColumnNo).CellHX2_R - HorizontalOffset
            Jobs.Y1 = Arias(ColumnNo).CellHY1_R + VerticalOffset
            Jobs.Y2 = Arias(ColumnNo).CellHY2_R + VerticalOffset
            Jobs.CellActive = Arias(ColumnNo).HeaderActive
        Else
            Jobs.X1 = Arias(ColumnNo).CellX1_R - HorizontalOffset
            Jobs.X2 = Arias(ColumnNo).CellX2_R - HorizontalOffset
            Jobs.Y1 = Arias(ColumnNo).CellY1_R + VerticalOffset
            Jobs.Y2 = Arias(ColumnNo).CellY2_R + VerticalOffset
            Jobs.CellActive = Arias(ColumnNo).CellActive
        End If
        Return True
    End Function
    ''' <summary>
    ''' Keeps FirstDisplayedScrollingRowIndex and the first row that the grid paints in step under
    ''' Mono, where the property only stores a value and the grid paints, hit-tests and scrolls from
    ''' its private first_row_index. A row set on the property since the last call is scrolled to
    ''' the top as far as the grid goes; otherwise the property takes the row that the grid has
    ''' scrolled to by itself. On .NET the private member is missing and nothing changes.
    ''' </summary>
    Public Function fncFirstRowSync() As Boolean
        If prvFirstRowField Is Nothing Then
            Return False
        End If
        If Controls.DGV.FirstDisplayedScrollingRowIndex <> prvFirstRow Then
            Dim Flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
            ' The bar is set to the height of the rows above and the grid scrolls as a move of its
            ' thumb does. For example, rows of 51 and row 4 give 204.
            Dim Bar As ScrollBar = CType(GetType(DataGridView).GetProperty("VerticalScrollBar", Flags).GetValue(Controls.DGV, Nothing), ScrollBar)
            Dim Offset As Integer = 0
            For Row As Integer = 0 To Controls.DGV.FirstDisplayedScrollingRowIndex - 1
                Offset += Controls.DGV.Rows(Row).Height
            Next
            ' Taken before the scroll, whose Scroll event calls back here and must find the two in
            ' step.
            prvFirstRow = Controls.DGV.FirstDisplayedScrollingRowIndex
            Bar.Value = Math.Min(Offset, Bar.Maximum)
            GetType(DataGridView).GetMethod("OnVScrollBarScroll", Flags).Invoke(Controls.DGV, New Object() {Bar, New ScrollEventArgs(ScrollEventType.ThumbPosition, Bar.Value)})
        End If
        Controls.DGV.FirstDisplayedScrollingRowIndex = CInt(prvFirstRowField.GetValue(Controls.DGV))
        prvFirstRow = Controls.DGV.FirstDisplayedScrollingRowIndex
        Return True
    End Function
    ''' <summary>
    ''' Returns the longest prefix of StringData whose counted width fits in CutByte. It uses the
    ''' same per-character rule as fncByteLen: codes 1 to 127 and 160 to 223 count 1, any other code
    ''' counts 2.
    ''' </summary>
    Public Function fncByteCut(ByVal StringData As String, ByVal CutByte As Integer) As String
        Dim CutString As String
        Dim TargetString As String
        Dim iLen As Integer
        Dim iCode As Integer
        Dim iByte As Integer
        CutString = ""
        iByte = 0
        For iLen = 1 To Len(StringData)
            TargetString = Mid(StringData, iLen, 1)
            iCode = Asc(TargetString)
            ' For example, with "ab", a 2-count character, then "c", and CutByte 3: a and b bring
            ' the count to 2, and the next character would make 4 > 3, so "ab" is returned. With
            ' CutByte 4 it makes exactly 4 and is added before the loop exits.
            If ((1 <= iCode) And (iCode <= 127)) Or
               ((160 <= iCode) And (iCode <= 223)) Then
                ' A character that would pass the limit is dropped and scanning stops, so a
                ' 2-count character is never split. CutByte 0 or an empty string gives "".
                If (iByte + 1) > CutByte Then
                    Exit For
                ElseIf (iByte + 1) = CutByte Then
                    CutString = CutString + TargetString
                    Exit For
                End If
                CutString = CutString + TargetString
                iByte = iByte + 1
            Else
                If (iByte + 2) > CutByte Then
                    Exit For
                ElseIf (iByte + 2) = CutByte Then
                    CutString = CutString + TargetString
                    Exit For
                End If
                CutString = CutString + TargetString
                iByte = iByte + 2
            End If
        Next
        Return CutString
    End Function
    ''' <summary>
    ''' Counted width of a string: 1 for Asc codes 1 to 127 and 160 to 223, and 2 for any other
    ''' code, including 0. For example, "a" followed by a 2-count character gives 3.
    ''' </summary>
    Public Function fncByteLen(ByVal StringData As String) As Integer
        Dim iByte As Integer
        Dim iCode As Integer
        Dim iLen As Integer
        Dim TargetString As String
        iByte = 0
        For iLen = 1 To Len(StringData)
            TargetString = Mid(StringData, iLen, 1)
            iCode = Asc(TargetString)
            If ((1 <= iCode) And (iCode <= 127)) Or
               ((160 <= iCode) And (iCode <= 223)) Then
                iByte = iByte + 1
            Else
                iByte = iByte + 2
            End If
        Next
        Return iByte
    End Function
    ''' <summary>
    ''' Puts the cell below the focus into Cursors.NextX and NextY. On the last grid row NextY stays
    ''' on the focused row. Both branches return False, so callers read the result from Cursors.
    ''' </summary>
    Public Function fncCellCalDown() As Boolean
        Dim Move As Boolean = False
        If (Controls.DGV.RowCount - 1) = Cursors.FocusY Then
            Move = False
            Cursors.LastCell = False
            Cursors.NextX = Cursors.FocusX
            Cursors.NextY = Cursors.FocusY
        Else
            Move = False
            Cursors.LastCell = False
            Cursors.NextX = Cursors.FocusX
            Cursors.NextY = Cursors.FocusY + 1
        End If
        Return Move
    End Function
    ''' <summary>
    ''' Finds the next cell for Tab or Enter and leaves it in Cursors.NextX and NextY. It returns
    ''' True only when the focus is on the last grid row and no later cell in that row qualifies;
    ''' LastCell is then True and Next equals Focus.
    ''' </summary>
    Public Function fncCellCalNext() As Boolean
        Dim Move As Boolean
        Dim MoveError As Boolean = False
        ' With no focused cell, Next becomes -1,-1 and the result is False, before Columns is
        ' indexed with -1.
        If Cursors.FocusX < 0 Or Cursors.FocusY < 0 Then
            Cursors.NextX = -1
            Cursors.NextY = -1
            Cursors.LastCell = False
            MoveError = False
            Return MoveError
        End If
        ' GroupNo is nonzero only when the current column is a grouped DropDownList. Later
        ' DropDownList columns in that same group are skipped, so Tab leaves the whole group at
        ' once.
        Dim GroupNo As Integer
        If Columns(Cursors.FocusX).Type = ColumnType.DropDownList Then
            GroupNo = Columns(Cursors.FocusX).ComboGroup
        Else
            GroupNo = 0
        End If
        Move = False
        ' Scans rightwards on the same row for an EditMode, TabStop column. For example, from
        ' column 5, with column 6 a system column, column 7 ReadOnly in this row and column 8
        ' editable, NextX ends at 8.
        For I As Integer = Cursors.FocusX + 1 To Systems.ColumnCount - 1
            If Columns(I).EditType = CellEdit.EditMode Then
                If Columns(I).TabStop = True Then
                    If Columns(I).Type = ColumnType.DropDownList Then
                        If Columns(I).ComboGroup = 0 Or Columns(I).ComboGroup <> GroupNo Then
                            Move = True
                            Cursors.NextX = I
                            Cursors.NextY = Cursors.FocusY
                        End If
                    Else
                        Move = True
                        Cursors.NextX = I
                        Cursors.NextY = Cursors.FocusY
                    End If
                End If
            End If
            ' A candidate whose grid cell is ReadOnly is withdrawn and the scan continues, so only
            ' a writable cell stops it. When no later column qualifies, Move ends False.
            If Move Then
                Dim wName As String = Columns(Cursors.NextX).Name
                If Controls.DGV.Item(wName, Cursors.NextY).ReadOnly = False Then
                    Exit For
                Else
                    Move = False
                End If
            End If
        Next
        If Move = True Then
            Cursors.LastCell = False
        ElseIf (Controls.DGV.RowCount - 1) = Cursors.FocusY Then
            MoveError = True
            Cursors.LastCell = True
            Cursors.NextX = Cursors.FocusX
            Cursors.NextY = Cursors.FocusY
        Else
            Move = False
            ' Wrapping to the next row ignores TabStop and ComboGroup. NextX takes each EditMode
            ' column in turn and stops at the first one that is writable on row FocusY + 1. If
            ' none is writable, it ends on the last EditMode column. If there is no EditMode
            ' column at all, Next keeps its earlier values.
            For I As Integer = 0 To Systems.ColumnCount - 1
                If Columns(I).EditType = CellEdit.EditMode Then
                    Cursors.NextX = I
                    Cursors.NextY = Cursors.FocusY + 1
                    Cursors.LastCell = False
                    MoveError = False
                    Dim wName As String = Columns(Cursors.NextX).Name
                    If Controls.DGV.Item(wName, Cursors.NextY).ReadOnly = False Then
                        Exit For
                    End If
                End If
            Next
        End If
        Return MoveError
    End Function
    ''' <summary>
    ''' Mirror of fncCellCalNext for Shift+Tab, with the result in Cursors.NextX and NextY. Every
    ''' path returns False, and on row 0 with no earlier qualifying cell the focus stays where it
    ''' is.
    ''' </summary>
    Public Function fncCellCalPervious() As Boolean
        Dim Move As Boolean
        Dim MoveError As Boolean = False
        If Cursors.FocusX < 0 Or Cursors.FocusY < 0 Then
            Cursors.NextX = -1
            Cursors.NextY = -1
            Cursors.LastCell = False
            MoveError = False
            Return MoveError
        End If
        Dim GroupNo As Integer
        If Columns(Cursors.FocusX).Type = ColumnType.DropDownList Then
            GroupNo = Columns(Cursors.FocusX).ComboGroup
        Else
            GroupNo = 0
        End If
        Move = False
        Dim I As Integer = Cursors.FocusX - 1
        ' Scans leftwards from FocusX - 1 under the same EditMode, TabStop and ComboGroup rules as
        ' fncCellCalNext. Unlike that scan, this one stops at the first match without checking the
        ' grid cell's ReadOnly flag.
        Do While I < Systems.ColumnCount And I >= 0
            If Columns(I).EditType = CellEdit.EditMode Then
                If Columns(I).TabStop = True Then
                    If Columns(I).Type = ColumnType.DropDownList Then
                        If Columns(I).ComboGroup = 0 Or Columns(I).ComboGroup <> GroupNo Then
                            Move = True
                            Cursors.NextX = I
                            Cursors.NextY = Cursors.FocusY
                            Exit Do
                        End If
                    Else
                        Move = True
                        Cursors.NextX = I
                        Cursors.NextY = Cursors.FocusY
                        Exit Do
                    End If
                End If
            End If
            I = I - 1
        Loop
        If Move = True Then
            Cursors.LastCell = False
        ElseIf Cursors.FocusY = 0 Then
            MoveError = False
            Cursors.LastCell = False
            Cursors.NextX = Cursors.FocusX
            Cursors.NextY = Cursors.FocusY
        Else
            Move = False
            ' Wrapping goes to the last EditMode column of the previous row, again without
            ' checking ReadOnly or TabStop.
            For I = Systems.ColumnCount - 1 To 0 Step -1
                If Columns(I).EditType = CellEdit.EditMode Then
                    Cursors.NextX = I
                    Cursors.NextY = Cursors.FocusY - 1
                    Cursors.LastCell = False
                    MoveError = False
                    Exit For
                End If
            Next
        End If
        Return MoveError
    End Function
    ''' <summary>
    ''' Puts the cell above the focus into Cursors.NextX and NextY. On row 0 they stay equal to the
    ''' focus. Both branches return False.
    ''' </summary>
    Public Function fncCellCalUp() As Boolean
        Dim Move As Boolean
        If Cursors.FocusY = 0 Then
            Move = False
            Cursors.LastCell = False
            Cursors.NextX = Cursors.FocusX
            Cursors.NextY = Cursors.FocusY
        Else
            Move = False
            Cursors.LastCell = False
            Cursors.NextX = Cursors.FocusX
            Cursors.NextY = Cursors.FocusY - 1
        End If
        Return Move
    End Function
    ''' <summary>
    ''' Only records the target cell and starts TIMER_CURSOR with a 50 ms interval; nothing moves
    ''' within this call. A second call before the tick replaces MoveX and MoveY.
    ''' </summary>
    Public Function fncCellMove(ByVal CellX As Integer, ByVal CellY As Integer) As Boolean
        Cursors.MoveX = CellX
        Cursors.MoveY = CellY
        Controls.TIMER_CURSOR.Interval = 50
        Controls.TIMER_CURSOR.Start()
        Return True
    End Function
    ''' <summary>
    ''' True when the cell takes no input: its column is not EditMode, its grid cell is ReadOnly, or
    ''' the line's LockField holds 1.
    ''' </summary>
    Public Function fncCellReadOnly(ByVal ColumnNo As Integer, ByVal DispLine As Integer) As Boolean
        ' DispLine is a grid row index, because both the ReadOnly check and the LockField lookup
        ' go through the DataGridView rather than GridTable.
        If Columns(ColumnNo).EditType <> CellEdit.EditMode Then Return True
        If Controls.DGV.Item(Columns(ColumnNo).Name, DispLine).ReadOnly Then Return True
        Return CInt(Controls.DGV.Item(Systems.LockField, DispLine).Value) = LineLockMode.Lock
    End Function
    ''' <summary>
    ''' Draws a cell as the editors show it: BackColor over the cell, its right and bottom edges in
    ''' Colors.Line, and DispString inside the margins, aligned by the column's Position, in
    ''' ForeColor. RightSpace keeps that many pixels at the right edge free of text. Jobs.X1 to Y2
    ''' hold the cell's bounds afterwards.
    ''' </summary>
    Public Function fncCellTextDraw(ByVal ColumnNo As Integer, ByVal DispLine As Integer, ByVal DispString As String, ByVal ForeColor As Color, ByVal BackColor As Color, Optional ByVal RightSpace As Integer = 0) As Boolean
        Dim dFont As New Font(Fonts.FontName, Fonts.FontSize)
        Dim myBrush As New SolidBrush(BackColor)
        Dim myForeBrush As New SolidBrush(ForeColor)
        Dim myPen As New Pen(Colors.Line, 1)
        ' The StringFormat created here belongs to this call and is disposed with the brushes
        ' below.
        Dim SF As StringFormat = fncPositionFormat(Columns(ColumnNo).Position)
        ' Fills Jobs.X1 to Y2 with this cell's client bounds at DispLine, already shifted by
        ' scrolling, so the drawing lands over the visible cell.
        fncAriaMake(ColumnNo, DispLine, False)
        Resources.dgvGraph.FillRectangle(myBrush, Jobs.X1, Jobs.Y1, Jobs.X2 - Jobs.X1, Jobs.Y2 - Jobs.Y1)
        Resources.dgvGraph.DrawLine(myPen, Jobs.X1, Jobs.Y2, Jobs.X2, Jobs.Y2)
        Resources.dgvGraph.DrawLine(myPen, Jobs.X2, Jobs.Y1, Jobs.X2, Jobs.Y2)
        ' The text box is the cell inset by the margins on both sides. For example, a 100 by 20
        ' cell with MarginX 3, MarginY 2 and RightSpace 20 gives 100 - 6 - 20 = 74 by 20 - 4 = 16
        ' pixels.
        Resources.dgvGraph.DrawString(DispString, dFont, myForeBrush, New RectangleF(Jobs.X1 + Sizes.MarginX, Jobs.Y1 + Sizes.MarginY, Jobs.X2 - Jobs.X1 - 2 * Sizes.MarginX - RightSpace, Jobs.Y2 - Jobs.Y1 - 2 * Sizes.MarginY), SF)
        ' Font, brushes, pen and format are created on each call and released here. The shared
        ' dgvGraph stays open for later calls.
        SF.Dispose()
        myPen.Dispose()
        myForeBrush.Dispose()
        myBrush.Dispose()
        dFont.Dispose()
        Return True
    End Function
    ''' <summary>
    ''' Stores an editor's value in the column of a record line, marks the line through
    ''' fncEditModeSet unless the column's ChangeFlagLock is set, and redraws the grid line.
    ''' </summary>
    Public Function fncCellValueSet(ByVal ColumnNo As Integer, ByVal RecordLine As Integer, ByVal DispLine As Integer, ByVal Value As Object) As Boolean
        ' RecordLine indexes GridTable rows while DispLine indexes grid rows. The caller must pass
        ' both, and fncGridLineToRecordLine converts the one into the other.
        DataSets.GridTable.Rows(RecordLine).Item(Columns(ColumnNo).Name) = Value
        If Columns(ColumnNo).ChangeFlagLock = False Then fncEditModeSet(RecordLine)
        ' Only the one grid row is invalidated, so the grid repaints the new value without a full
        ' refresh.
        Controls.DGV.InvalidateRow(DispLine)
        Return True
    End Function
    ''' <summary>
    ''' Turns a cell value into a trimmed string, with Nothing and DBNull both giving "". Any other
    ''' value is converted implicitly to String by Trim.
    ''' </summary>
    Public Function fncCheckChr(ByVal CheckData As Object) As String
        If IsNothing(CheckData) Then
            Return ""
        End If
        If IsDBNull(CheckData) Then
            Return ""
        End If
        Return Trim(CheckData)
    End Function
    ''' <summary>
    ''' Nothing and DBNull become the Integer 0. Any other value is returned as it is, not converted
    ''' to a number.
    ''' </summary>
    Public Function fncCheckNum(ByVal CheckData As Object) As Object
        If IsNothing(CheckData) Then
            Return 0
        End If
        If IsDBNull(CheckData) Then
            Return 0
        End If
        Return CheckData
    End Function
    ''' <summary>
    ''' Client rectangle of the grid's data area: inside a 1-pixel border, right of the row headers
    ''' and clear of visible scroll bars. For example, a 300 by 200 grid with 20-pixel row headers,
    ''' both bars shown and Sizes.Scroll 17 gives X 21, Y 1, width 261 and height 181.
    ''' </summary>
    Public Function fncClipAria() As Rectangle
        Dim rectangle1 As Rectangle
        Dim X As Integer
        If Controls.DGV.RowHeadersVisible Then
            X = Sizes.RowHeaderWidth_R + 1
        Else
            X = 1
        End If
        Dim Y As Integer = 1
        Dim Y2 As Integer
        Dim X2 As Integer = Controls.DGV.Width
        ' Child 1 is the bar that narrows the area, so it takes Sizes.Scroll off the width; child
        ' 0 takes it off the height.
        If Controls.DGV.Controls.Item(1).Visible Then
            X2 = X2 - Sizes.Scroll
        End If
        X2 = X2 - 2
        Y2 = Controls.DGV.Height
        If Controls.DGV.Controls.Item(0).Visible Then
            Y2 = Y2 - Sizes.Scroll
        End If
        Y2 = Y2 - 2
        rectangle1 = New Rectangle(X, Y, X2 - X + 1, Y2 - Y + 1)
        Return rectangle1
    End Function
    ''' <summary>
    ''' Returns the Columns index for a name, or -1 when FieldControl does not know it. Only when
    ''' CheckMode is False does a miss also set ErrorNo to Column_NameError, so CheckMode True is
    ''' for existence tests.
    ''' </summary>
    Public Function fncColumnNameToNo(ByVal ColumnName As String, Optional ByVal CheckMode As Boolean = False) As Integer
        Dim Ret As Integer
        ErrorNo = Message.ErrorCodes.No_Error
        Ret = FieldControl.FieldScan(ColumnName)
        If CheckMode = False Then
            If Ret = -1 Then
                ErrorNo = Message.ErrorCodes.Column_NameError
                Return Ret
            End If
        End If
        Return Ret
    End Function
    ''' <summary>
    ''' Looks up the display text for a combo code within a filter value through the column's
    ''' CodeFind. GetString is read only after Find reports a match, and a miss gives "".
    ''' </summary>
    Public Function fncComboCodeToString(ByVal ColumnNo As Integer, ByVal Code As Integer, ByVal Filter As Integer) As String
        Dim Ret As String
        Dim FindCheck As Boolean
        FindCheck = Columns(ColumnNo).ComboItems.Find(Code, Filter)
        If FindCheck = True Then
            Ret = Columns(ColumnNo).ComboItems.GetString
        Else
            Ret = ""
        End If
        Return Ret
    End Function
    ''' <summary>
    ''' Returns True only when the given cell is the current focus, that is, when both FocusX and
    ''' FocusY match.
    ''' </summary>
    Public Function fncCursorMoved(ByVal CursorX As Integer, ByVal CursorY As Integer) As Boolean
        Dim Move As Boolean = True
        If Cursors.FocusX <> CursorX Then Move = False
        If Cursors.FocusY <> CursorY Then Move = False
        Return Move
    End Function
    ''' <summary>
    ''' Moves the current focus into FocusedX and FocusedY before taking the new cell, so the
    ''' previous cell stays available. FocusRecordNo comes from the hidden RecordNo column, or is -1
    ''' for a negative CursorY.
    ''' </summary>
    Public Function fncCursorSet(ByVal CursorX As Integer, ByVal CursorY As Integer) As Boolean
        Cursors.FocusedX = Cursors.FocusX
        Cursors.FocusedY = Cursors.FocusY
        Cursors.FocusX = CursorX
        Cursors.FocusY = CursorY
        Cursors.FocusRecordNo = fncGridLineToRecordLine(CursorY)
        Return True
    End Function
    ''' <summary>
    ''' Marks a table row as changed unless its lock field is nonzero. NewLine becomes NewEdit and
    ''' NoEdit becomes Edited. Rows in any other state keep that state but still get the change
    ''' flag.
    ''' </summary>
    Public Function fncEditModeSet(ByVal LineNo As Integer) As Boolean
        ' LineNo indexes GridTable rows. A row whose LockField is not NoLock is left entirely
        ' untouched, flag included.
        If CInt(DataSets.GridTable.Rows(LineNo).Item(Systems.LockField)) = LineLockMode.NoLock Then
            DataSets.GridTable.Rows(LineNo).Item(Systems.ChangeField) = DataStatus.RecordChanged
            Select Case CInt(DataSets.GridTable.Rows(LineNo).Item(Systems.EditField))
                Case LineEditMode.NewLine
                    DataSets.GridTable.Rows(LineNo).Item(Systems.EditField) = LineEditMode.NewEdit
                Case LineEditMode.NoEdit
                    DataSets.GridTable.Rows(LineNo).Item(Systems.EditField) = LineEditMode.Edited
            End Select
        End If
        Return True
    End Function
    ''' <summary>
    ''' Closes any open editor and waits for it to finish. It starts TIMER_RECORDUPDATE at 100 ms,
    ''' then for each of the text, combo and check editors in turn focuses the grid and pumps
    ''' messages until that editor's flag clears.
    ''' </summary>
    Public Function fncEdittingDataUpdate() As Boolean
        Controls.TIMER_RECORDUPDATE.Interval = 100
        Controls.TIMER_RECORDUPDATE.Enabled = True
        Controls.TIMER_RECORDUPDATE.Start()
        ' Moving focus to the grid pulls it away from the editor. The loop after it returns only
        ' once code running inside DoEvents has set EdittingText back to False.
        If Jobs.EdittingText = True Then
            Controls.DGV.Focus()
        End If
        Do While Jobs.EdittingText = True
            ' DoEvents lets other events of this control, its timers included, run in the middle
            ' of this call. Shared state may therefore change before the function returns.
            Application.DoEvents()
        Loop
        If Jobs.EdittingCombo = True Then
            Controls.DGV.Focus()
        End If
        Do While Jobs.EdittingCombo = True
            Application.DoEvents()
        Loop
        If Jobs.EdittingCheck = True Then
            Controls.DGV.Focus()
        End If
        Do While Jobs.EdittingCheck = True
            Application.DoEvents()
        Loop
        Jobs.EdittingUpdate = False
        Return True
    End Function
    Public Function fncFormSize() As Boolean
        Controls.MeForm.Width = Sizes.GridWidth
        Controls.MeForm.Height = Sizes.GridHeight
        Return True
    End Function
    Public Function fncGetGridRecordNo() As Integer
        Dim RecordCount As Integer
        RecordCount = Controls.DGV.RowCount
        If RecordCount = 0 Then
            Jobs.Grid_RecordCount = 0
            ' An empty grid still gets two-element arrays, with Grid_RecordCount 0, so later
            ' indexing at 0 does not fail.
            ReDim Jobs.Grid_RecordNo(1)
            ReDim Jobs.Grid_GridNo(1)
        Else
            ' ReDim takes an upper bound, so the arrays hold RowCount + 1 entries and the last one
            ' stays 0.
            ReDim Jobs.Grid_RecordNo(RecordCount)
            ReDim Jobs.Grid_GridNo(RecordCount)
            Jobs.Grid_RecordCount = RecordCount
            For I As Integer = 0 To RecordCount - 1
                Jobs.Grid_RecordNo(I) = Controls.DGV.Item(Systems.RecordNo, I).Value
                Jobs.Grid_GridNo(I) = I
            Next
        End If
        Return RecordCount
    End Function
    ''' <summary>
    ''' Reads the hidden RecordNo cell of a grid row, which gives the GridTable row for that grid
    ''' row even after the grid has been sorted. A negative GridLine returns -1.
    ''' </summary>
    Public Function fncGridLineToRecordLine(ByVal GridLine As Integer) As Integer
        Dim RecordLine As Integer = -1
        If GridLine < 0 Then
            Return RecordLine
        End If
        RecordLine = Controls.DGV.Item(Systems.RecordNo, GridLine).Value
        Return RecordLine
    End Function
    Public Function fncHeightSet() As Boolean
        ReDim Heights.LineHeight(Sizes.Line)
        ReDim Heights.LineHeight_R(Sizes.Line)
        ReDim Heights.LineHeaderHeight(Sizes.Line)
        ReDim Heights.LineHeaderHeight_R(Sizes.Line)
        For I As Integer = 0 To Sizes.Line
            Heights.LineHeight(I) = Heights.RowHeight
            Heights.LineHeight_R(I) = Heights.RowHeight
            Heights.LineHeaderHeight(I) = Heights.HeaderHeight
            Heights.LineHeaderHeight_R(I) = Heights.HeaderHeight
        Next
        Return True
    End Function
    ''' <summary>
    ''' Linear search of GridTable for the row whose KeyField equals KeyCode, returning that row's
    ''' value from the column picked by Ntype. Nothing is returned when no row matches.
    ''' </summary>
    Public Function fncKeyToTableValue(ByVal ColumnNo As Integer, ByVal KeyCode As Long, Optional ByVal Ntype As ColumnNameType = ColumnNameType.Normal) As Object
        Dim F As Integer
        Dim ToCode As Integer
        Dim ret As Object = Nothing
        Dim ColumnName As String
        Select Case Ntype
            Case ColumnNameType.ComboString
                ColumnName = Columns(ColumnNo).ComboStringColumnName
            Case ColumnNameType.ComboFilter
                ColumnName = Columns(ColumnNo).ComboFilterColumnName
            Case ColumnNameType.ComboOption
                ColumnName = Columns(ColumnNo).ComboOptionColumnName
            Case Else
                ColumnName = Columns(ColumnNo).Name
        End Select
        F = 0
        ret = Nothing
        ToCode = DataSets.GridTable.Rows.Count
        Do While F < ToCode
            If KeyCode = CLng(DataSets.GridTable.Rows(F).Item(Systems.KeyField)) Then
                ' ComboString values come back trimmed, with null as "", and ComboFilter values
                ' come back with null as 0. Normal and ComboOption return the raw value, DBNull
                ' included.
                Select Case Ntype
                    Case ColumnNameType.ComboString
                        ret = fncCheckChr(DataSets.GridTable.Rows(F).Item(ColumnName))
                    Case ColumnNameType.ComboFilter
                        ret = fncCheckNum(DataSets.GridTable.Rows(F).Item(ColumnName))
                    Case Else
                        ret = DataSets.GridTable.Rows(F).Item(ColumnName)
                End Select
                Exit Do
            End If
            F = F + 1
        Loop
        On Error GoTo 0
        Return ret
    End Function
    ''' <summary>
    ''' True when any part of this control has focus: the button if shown, the grid, the combo
    ''' parts, the text boxes or the check box parts. These checks run in LostFocus handlers, where
    ''' under Mono only ContainsFocus, not Focused, already names the control taking focus.
    ''' </summary>
    Public Function fncLostFocusCheck() As Boolean
        Dim Ret As Boolean = False
        If Controls.BUTT.Visible = True Then
            If Controls.BUTT.ContainsFocus = True Then
                Ret = True
            End If
        End If
        If fncLostFocusGridCheck() = True Then
            Ret = True
        End If
        If fncLostFocusComboCheck() = True Then
            Ret = True
        End If
        If fncLostFocusTextCheck() = True Then
            Ret = True
        End If
        If fncLostFocusCheckBoxCheck() = True Then
            Ret = True
        End If

        Return Ret
    End Function
    ''' <summary>
    ''' True when any visible check-box part, the text box, label or check box, holds focus. Hidden
    ''' parts are never consulted.
    ''' </summary>
    Public Function fncLostFocusCheckBoxCheck() As Boolean
        Dim Ret As Boolean = False
        If Controls.CHKT.Visible = True Then
            If Controls.CHKT.ContainsFocus = True Then
                Ret = True
            End If
        End If
        If Controls.CHKL.Visible = True Then
            If Controls.CHKL.ContainsFocus = True Then
                Ret = True
            End If
        End If
        If Controls.CHKB.Visible = True Then
            If Controls.CHKB.ContainsFocus = True Then
                Ret = True
            End If
        End If
        Return Ret
    End Function
    ''' <summary>
    ''' True when the combo text box, button or drop-down grid is visible and contains focus.
    ''' </summary>
    Public Function fncLostFocusComboCheck() As Boolean
        Dim Ret As Boolean = False
        If Controls.COMT.Visible = True Then
            If Controls.COMT.ContainsFocus = True Then
                Ret = True
            End If
        End If
        If Controls.COMB.Visible = True Then
            If Controls.COMB.ContainsFocus = True Then
                Ret = True
            End If
        End If
        If Controls.COMG.Visible = True Then
            If Controls.COMG.ContainsFocus = True Then
                Ret = True
            End If
        End If
        Return Ret
    End Function
    ''' <summary>
    ''' True when the grid is visible and contains focus.
    ''' </summary>
    Public Function fncLostFocusGridCheck() As Boolean
        Dim Ret As Boolean = False
        If Controls.DGV.Visible = True Then
            If Controls.DGV.ContainsFocus = True Then
                Ret = True
            End If
        End If
        Return Ret
    End Function
    ''' <summary>
    ''' TEXTE is checked only while TEXTF is visible; when TEXTF is hidden this returns False
    ''' whatever TEXTE holds.
    ''' </summary>
    Public Function fncLostFocusTextCheck() As Boolean
        Dim Ret As Boolean = False
        If Controls.TEXTF.Visible = True Then
            If Controls.TEXTF.ContainsFocus = True Then
                Ret = True
            End If
            If Controls.TEXTE.ContainsFocus = True Then
                Ret = True
            End If
        End If
        Return Ret
    End Function
    ''' <summary>
    ''' Scales a pixel value by Sizes.Magnification. CInt rounds halves to even, so 15 at 1.5 gives
    ''' 22.
    ''' </summary>
    Private Function fncMagnification(ByVal Value As Integer) As Integer
        Return CInt(Value * Sizes.Magnification)
    End Function
    ''' <summary>
    ''' Normalises a cell value for column ColumnNo. Date and DateTime values that are not dates, or
    ''' are earlier than 0001/1/2, become Nothing. Other values pass through unchanged, and DBNull
    ''' depends on Systems.NullCheck.
    ''' </summary>
    Public Function fncNullCheck(ByVal ColumnNo As Integer, ByVal objData As Object) As Object
        ' With NullCheck off, both DBNull and Nothing become Nothing before any type rule runs.
        If Systems.NullCheck = False Then
            If IsDBNull(objData) = True Then
                Return Nothing
            End If
            If IsNothing(objData) = True Then
                Return Nothing
            End If
            If Columns(ColumnNo).Type = ColumnType.DateTimeType Then
                If IsDate(CStr(objData)) = True Then
                    If CDate(objData) >= CDate("0001/1/2") Then
                        Return objData
                    End If
                End If
                Return Nothing
            End If
            If Columns(ColumnNo).Type = ColumnType.DateType Then
                If IsDate(CStr(objData)) = True Then
                    If CDate(objData) >= CDate("0001/1/2") Then
                        Return objData
                    End If
                End If
                Return Nothing
            End If
            Return objData
        End If
        ' With NullCheck on, Nothing also reaches the date rule, where CStr(Nothing) is "", so it
        ' becomes Nothing for date columns and passes through unchanged for the others.
        If IsDBNull(objData) = False Then
            If Columns(ColumnNo).Type = ColumnType.DateTimeType Then
                If IsDate(CStr(objData)) = True Then
                    If CDate(objData) >= CDate("0001/1/2") Then
                        Return objData
                    End If
                End If
                Return Nothing
            End If
            If Columns(ColumnNo).Type = ColumnType.DateType Then
                If IsDate(CStr(objData)) = True Then
                    If CDate(objData) >= CDate("0001/1/2") Then
                        Return objData
                    End If
                End If
                Return Nothing
            End If
            Return objData
        End If
        ' Only DBNull with NullCheck on gets here. It is replaced by 0 for numeric, check and
        ' combo columns, by "" for string, postal and phone columns, and by Nothing for any other
        ' type, the date types included.
        Dim objRet As Object
        objRet = objData
        If Columns(ColumnNo).Type = ColumnType.CheckBoxType Then
            objRet = CInt(0)
        ElseIf Columns(ColumnNo).Type = ColumnType.DecimalType Then
            objRet = 0
        ElseIf Columns(ColumnNo).Type = ColumnType.DropDownList Then
            objRet = CInt(0)
        ElseIf Columns(ColumnNo).Type = ColumnType.DropDown Then
            objRet = CInt(0)
        ElseIf Columns(ColumnNo).Type = ColumnType.LongType Then
            objRet = 0
        ElseIf Columns(ColumnNo).Type = ColumnType.StringType Then
            objRet = CStr("")
        ElseIf Columns(ColumnNo).Type = ColumnType.PostNoType Then
            objRet = CStr("")
        ElseIf Columns(ColumnNo).Type = ColumnType.TelNoType Then
            objRet = CStr("")
        Else
            objRet = Nothing
        End If
        Return objRet
    End Function
    ''' <summary>
    ''' StringFormat for a DispPosition: the tens digit gives the line alignment and the units digit
    ''' the alignment, 1 near, 2 centre and 3 far. NoSet keeps the top-left default.
    ''' </summary>
    Public Function fncPositionFormat(ByVal Position As DispPosition) As StringFormat
        ' For example, a position value of 23 gives LineAlignment 2 - 1 = Center and Alignment 3 -
        ' 1 = Far. The caller owns the returned StringFormat and must dispose it.
        Dim SF As New StringFormat
        If Position <> DispPosition.NoSet Then
            SF.LineAlignment = CType(Position \ 10 - 1, StringAlignment)
            SF.Alignment = CType(Position Mod 10 - 1, StringAlignment)
        End If
        Return SF
    End Function
    ''' <summary>
    ''' True when the row's edit state is enabled in Filters. Deleted rows carry the negated state:
    ''' -NoEdit is checked against NormalDel and -Edited against NewDel. Any other value returns
    ''' False.
    ''' </summary>
    Public Function fncRecordFilterCheck(ByVal RecordLine As Integer) As Boolean
        Dim Ret As Boolean = False
        ' The edit state is read from GridTable, so RecordLine is a table row index, not a grid
        ' row index.
        Select Case CInt(DataSets.GridTable.Rows(RecordLine).Item(Systems.EditField))
            Case LineEditMode.NoEdit
                If Filters.NormalLine = True Then Ret = True
            Case LineEditMode.Edited
                If Filters.NormalEdit = True Then Ret = True
            Case -LineEditMode.NoEdit
                If Filters.NormalDel = True Then Ret = True
            Case LineEditMode.NewLine
                If Filters.NewLine = True Then Ret = True
            Case LineEditMode.NewEdit
                If Filters.NewEdit = True Then Ret = True
            Case -LineEditMode.Edited
                If Filters.NewDel = True Then Ret = True
        End Select
        Return Ret
    End Function
    ''' <summary>
    ''' Finds the grid row showing a table row by comparing the hidden KeyField values, one grid row
    ''' at a time. It returns -1 when no grid row carries that key.
    ''' </summary>
    Public Function fncRecordLineToGridLine(ByVal RecordLine As Integer) As Integer
        Dim GridLine As Integer = -1
        Dim LineCount As Integer
        Dim KeyNo As Long = DataSets.GridTable.Rows(RecordLine).Item(Systems.KeyField)
        LineCount = Controls.DGV.RowCount
        For I As Integer = 0 To LineCount - 1
            If KeyNo = CLng(Controls.DGV.Item(Systems.KeyField, I).Value) Then
                GridLine = I
                Exit For
            End If
        Next I
        Return GridLine
    End Function
    ''' <summary>
    ''' Refreshes the open editor with a value written from code. It acts only when an editor is
    ''' showing and both ColumnNo and RecNo match the focused column and FocusRecordNo; it returns
    ''' True when it did so.
    ''' </summary>
    Public Function fncValueToControlDisp(ByVal ColumnNo As Integer, ByVal RecNo As Integer, ByVal ColumnName As String, ByVal Value As Object) As Boolean
        ' The empty branches only test that at least one of the button, text box, check box or
        ' combo text is visible. With none visible, nothing is updated.
        If Controls.BUTT.Visible = True Then
        ElseIf Controls.TEXTE.Visible = True Then
        ElseIf Controls.CHKB.Visible = True Then
        ElseIf Controls.COMT.Visible = True Then
        Else
            Return False
        End If
        Dim wColumnNo As Integer
        Dim wRecordNo As Integer
        wColumnNo = ColumnNo
        wRecordNo = RecNo
        ' ColumnNo -1 means the column is named by ColumnName instead.
        If wColumnNo = -1 Then
            wColumnNo = fncColumnNameToNo(ColumnName)
        End If
        If Cursors.FocusX <> wColumnNo Then
            Return False
        End If
        If Cursors.FocusRecordNo <> wRecordNo Then
            Return False
        End If
        ' The column type picks the editor. Button columns set the button text; check columns
        ' compare with CheckOn, with DBNull unchecked; DropDownList shows the combo text; all
        ' other types go through fnc_Text_ConvString into TEXTE.
        If Columns(wColumnNo).Type = ColumnType.ButtonType Then
            Controls.BUTT.Text = Value
            Controls.BUTT.Refresh()
        ElseIf Columns(wColumnNo).Type = ColumnType.DateTimeType Then
            Controls.TEXTE.Text = fnc_Text_ConvString(wColumnNo, Value)
        ElseIf Columns(wColumnNo).Type = ColumnType.DateType Then
            Controls.TEXTE.Text = fnc_Text_ConvString(wColumnNo, Value)
        ElseIf Columns(wColumnNo).Type = ColumnType.DecimalType Then
            Controls.TEXTE.Text = fnc_Text_ConvString(wColumnNo, Value)
        ElseIf Columns(wColumnNo).Type = ColumnType.LongType Then
            Controls.TEXTE.Text = fnc_Text_ConvString(wColumnNo, Value)
        ElseIf Columns(wColumnNo).Type = ColumnType.StringType Then
            Controls.TEXTE.Text = fnc_Text_ConvString(wColumnNo, Value)
        ElseIf Columns(wColumnNo).Type = ColumnType.PostNoType Then
            Controls.TEXTE.Text = fnc_Text_ConvString(wColumnNo, Value)
        ElseIf Columns(wColumnNo).Type = ColumnType.TelNoType Then
            Controls.TEXTE.Text = fnc_Text_ConvString(wColumnNo, Value)
        ElseIf Columns(wColumnNo).Type = ColumnType.CheckBoxType Then
            If IsDBNull(Value) Then
                Controls.CHKB.Checked = False
            ElseIf (CType(Value, Integer) = Columns(wColumnNo).CheckOn) Then
                Controls.CHKB.Checked = True
            Else
                Controls.CHKB.Checked = False
            End If
        ElseIf Columns(wColumnNo).Type = ColumnType.DropDownList Then
            Dim FilterField As String
            Dim Filter As Integer
            FilterField = Columns(wColumnNo).ComboFilterColumnName
            ' The filter for the combo lookup comes from this record's ComboFilterColumnName
            ' column, so the same code can show different text on different rows.
            Filter = DataSets.GridTable.Rows(RecNo).Item(FilterField)
            Controls.COMT.Text = fncComboCodeToString(wColumnNo, Value, Filter)
        ElseIf Columns(wColumnNo).Type = ColumnType.DropDown Then
            Controls.TEXTE.Text = fnc_Text_ConvString(wColumnNo, Value)
        End If

        Return True
    End Function
    ''' <summary>
    ''' Formats a value for display with the shared TextBoxCommonDisp, or sets up the TextCommon
    ''' given (the editor's TextBoxCommonEdit) the same way. Every branch sets FormatType,
    ''' MinValue, MaxValue and FormatString, so nothing carries over from the column formatted
    ''' before.
    ''' </summary>
    Public Function fnc_Text_ConvString(ByVal ColumnNo As Integer, ByVal DispObj As Object, Optional ByVal TextCommon As TextBoxCommon = Nothing) As String
        Dim vResult As String = ""
        Dim sText As String
        ' Without an explicit formatter the shared display formatter is used and reconfigured for
        ' this column.
        If TextCommon Is Nothing Then TextCommon = TextBoxCommonDisp
        Select Case Columns(ColumnNo).Type
            ' Numeric columns take their range from the column and use no format string. Date,
            ' DateTime and postal columns fall back to "y/m/d", "y/m/d h:n:s" and "fff-ffff" when
            ' Format is empty. Phone columns take Format as it stands, even "".
            Case ColumnType.DecimalType, ColumnType.LongType
                TextCommon.MinValue = Columns(ColumnNo).NumValueMin
                TextCommon.MaxValue = Columns(ColumnNo).NumValueMax
                TextCommon.FormatString = ""
                TextCommon.FormatType = TextBoxCommon.FormatMode.NumMode
            Case ColumnType.DateType
                TextCommon.FormatType = TextBoxCommon.FormatMode.DateMode
                TextCommon.MinValue = 0
                TextCommon.MaxValue = 0
                sText = Columns(ColumnNo).Format
                If sText = "" Then
                    TextCommon.FormatString = "y/m/d"
                Else
                    TextCommon.FormatString = sText
                End If
            Case ColumnType.DateTimeType
                TextCommon.FormatType = TextBoxCommon.FormatMode.DateTimeMode
                TextCommon.MinValue = 0
                TextCommon.MaxValue = 0
                sText = Columns(ColumnNo).Format
                If sText = "" Then
                    TextCommon.FormatString = "y/m/d h:n:s"
                Else
                    TextCommon.FormatString = sText
                End If
            Case ColumnType.PostNoType
                TextCommon.FormatType = TextBoxCommon.FormatMode.PostMode
                TextCommon.MinValue = 0
                TextCommon.MaxValue = 0
                sText = Columns(ColumnNo).Format
                If sText = "" Then
                    TextCommon.FormatString = "fff-ffff"
                Else
                    TextCommon.FormatString = sText
                End If
            Case ColumnType.TelNoType
                TextCommon.FormatType = TextBoxCommon.FormatMode.TelMode
                TextCommon.MinValue = 0
                TextCommon.MaxValue = 0
                TextCommon.FormatString = Columns(ColumnNo).Format
            Case Else
                TextCommon.FormatType = TextBoxCommon.FormatMode.StringMode
                TextCommon.MinValue = 0
                TextCommon.MaxValue = 0
                TextCommon.FormatString = ""
        End Select
        ' These settings are copied from the column whatever its type, and length limits are
        ' always counted in byte mode.
        TextCommon.Comma = Columns(ColumnNo).NumComma
        TextCommon.DecimalDigit = Columns(ColumnNo).NumDigit
        TextCommon.ZeroDisp = Columns(ColumnNo).NumZero
        TextCommon.ZeroToSpace = Columns(ColumnNo).NumZeroToSpace
        TextCommon.Highlight = Columns(ColumnNo).Highlight
        TextCommon.NullChar = Columns(ColumnNo).NullChar
        TextCommon.NumWide = Columns(ColumnNo).NumWide
        TextCommon.MaxLength = Columns(ColumnNo).Length
        TextCommon.MaxLengthByteMode = TextBoxCommon.LengthType.ByteMode
        vResult = TextCommon.ValueSet(Controls.TEXTE, DispObj, False)
        Return vResult
    End Function
    ''' <summary>
    ''' Resets the control to an empty column layout. It hides the editors and the grid, builds a
    ''' fresh DataSet with the grid and combo tables, and registers the five hidden system columns
    ''' as numbers 0 to 4, so user columns start at 5.
    ''' </summary>
    Public Function fncColumnClear() As Boolean
        Controls.BUTT.Visible = False
        Controls.CHKB.Visible = False
        Controls.CHKL.Visible = False
        Controls.CHKT.Visible = False
        Controls.COMB.Visible = False
        Controls.COMG.Visible = False
        Controls.COML.Visible = False
        Controls.COMT.Visible = False
        Controls.DGV.Visible = False
        Cursors.MoveX = -1
        Cursors.MoveY = -1
        ' InitEnd stays False while the DataSet and tables are replaced, and becomes True once
        ' they exist.
        Systems.InitEnd = False
        DataSets.GridDataSet = New System.Data.DataSet(DataSets.GridDataSetName)
        DataSets.GridTable = DataSets.GridDataSet.Tables.Add(DataSets.GridTableName)
        DataSets.GridTable.Columns.Clear()
        DataSets.ComboTable = DataSets.GridDataSet.Tables.Add(DataSets.ComboTableName)
        Systems.InitEnd = True
        ' Grid columns and the name map are emptied before the system columns are registered, so a
        ' repeated call does not leave stale entries.
        Controls.DGV.Columns.Clear()
        FieldControl.Clear()
        Systems.ColumnCount = 0
        Dim ColumnNo As Integer
        ColumnNo = Systems.ColumnCount
        ' Column 0 is the edit-state field, the only system column with length 1. KeyField,
        ' RecordNo, ChangeField and LockField follow as 1 to 4, each a SystemField LongType column
        ' that the navigation scans skip because it is not EditMode.
        Columns(ColumnNo).Name = Systems.EditField
        Columns(ColumnNo).HeaderText = ""
        Columns(ColumnNo).Type = ColumnType.LongType
        Columns(ColumnNo).Length = 1
        Columns(ColumnNo).Width = 20
        Columns(ColumnNo).IMEtype = IMEtype.IMEoff
        Columns(ColumnNo).Position = DispPosition.MidLeft
        Columns(ColumnNo).EditType = CellEdit.SystemField
        Columns(ColumnNo).LineNoFrom = 0
        FieldControl.FieldLoad(Systems.EditField, ColumnNo)
        Systems.ColumnCount = Systems.ColumnCount + 1
        ColumnNo = Systems.ColumnCount
        Columns(ColumnNo).Name = Systems.KeyField
        Columns(ColumnNo).HeaderText = ""
        Columns(ColumnNo).Type = ColumnType.LongType
        Columns(ColumnNo).Length = 20
        Columns(ColumnNo).Width = 20
        Columns(ColumnNo).IMEtype = IMEtype.IMEoff
        Columns(ColumnNo).Position = DispPosition.MidLeft
        Columns(ColumnNo).EditType = CellEdit.SystemField
        Columns(ColumnNo).LineNoFrom = 0
        FieldControl.FieldLoad(Systems.KeyField, ColumnNo)
        Systems.ColumnCount = Systems.ColumnCount + 1
        ColumnNo = Systems.ColumnCount
        Columns(ColumnNo).Name = Systems.RecordNo
        Columns(ColumnNo).HeaderText = ""
        Columns(ColumnNo).Type = ColumnType.LongType
        Columns(ColumnNo).Length = 20
        Columns(ColumnNo).Width = 20
        Columns(ColumnNo).IMEtype = IMEtype.IMEoff
        Columns(ColumnNo).Position = DispPosition.MidLeft
        Columns(ColumnNo).EditType = CellEdit.SystemField
        Columns(ColumnNo).LineNoFrom = 0
        FieldControl.FieldLoad(Systems.RecordNo, ColumnNo)
        Systems.ColumnCount = Systems.ColumnCount + 1
        ColumnNo = Systems.ColumnCount
        Columns(ColumnNo).Name = Systems.ChangeField
        Columns(ColumnNo).HeaderText = ""
        Columns(ColumnNo).Type = ColumnType.LongType
        Columns(ColumnNo).Length = 20
        Columns(ColumnNo).Width = 20
        Columns(ColumnNo).IMEtype = IMEtype.IMEoff
        Columns(ColumnNo).Position = DispPosition.MidLeft
        Columns(ColumnNo).EditType = CellEdit.SystemField
        Columns(ColumnNo).LineNoFrom = 0
        FieldControl.FieldLoad(Systems.ChangeField, ColumnNo)
        Systems.ColumnCount = Systems.ColumnCount + 1
        ColumnNo = Systems.ColumnCount
        Columns(ColumnNo).Name = Systems.LockField
        Columns(ColumnNo).HeaderText = ""
        Columns(ColumnNo).Type = ColumnType.LongType
        Columns(ColumnNo).Length = 20
        Columns(ColumnNo).Width = 20
        Columns(ColumnNo).IMEtype = IMEtype.IMEoff
        Columns(ColumnNo).Position = DispPosition.MidLeft
        Columns(ColumnNo).EditType = CellEdit.SystemField
        Columns(ColumnNo).LineNoFrom = 0
        FieldControl.FieldLoad(Systems.LockField, ColumnNo)
        Systems.ColumnCount = Systems.ColumnCount + 1
        ' Back to one text line per record. The arrays get two entries; only index 0 is filled
        ' here, and index 1 keeps 0 until fncHeightSet runs.
        Sizes.Line = 1
        ReDim Heights.LineHeaderHeight(Sizes.Line)
        ReDim Heights.LineHeaderHeight_R(Sizes.Line)
        ReDim Heights.LineHeight(Sizes.Line)
        ReDim Heights.LineHeight_R(Sizes.Line)
        Heights.LineHeight(0) = Heights.RowHeight
        Heights.LineHeight_R(0) = Heights.RowHeight
        Heights.LineHeaderHeight(0) = Heights.HeaderHeight
        Heights.LineHeaderHeight_R(0) = Heights.HeaderHeight
        Return True
    End Function
End Class
