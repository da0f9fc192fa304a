''' <summary>
''' Holds the formatting rules and key-editing state that a host applies to a TextBox by forwarding
''' the box's events to it and by calling ValueSet and ValueGet. FormatType picks the mode. Date,
''' date-time and postal modes expand a pattern string into a per-slot list of field tags and
''' literal characters, and PreviewKeyDown edits such text slot by slot: it overwrites digits, skips
''' literals and blanks slots with a placeholder. Numeric and phone modes instead insert, overwrite
''' or delete characters directly. ValueSet turns a stored value into display text and remembers its
''' date parts; ValueGet parses the text back and fills absent date parts from those. PreviewKeyDown
''' applies each key itself, sets flags that make the following KeyDown and KeyPress handlers
''' swallow the key, and resets the Key* properties the host reads for navigation and end of edit,
''' while a short timer started on mouse click moves the caret off a literal slot after the box has
''' placed it.
''' </summary>
Public Class TextBoxCommon

    ''' <summary>
    ''' Number of entries used in the era tables. The arrays are sized 5, index 0 is never filled,
    ''' and loops run from 1 to this value.
    ''' </summary>
    Private intNengouNoMax As Integer = 4
    ''' <summary>
    ''' Start date of each era, by index. fncGetNengou and fncGetWareki treat an era as running from
    ''' its start up to, but not including, the next start; the last era is open-ended.
    ''' </summary>
    Private dayNengoSt(5) As Date
    ''' <summary>
    ''' Two-character era names, using the same index. Key handling splits a name across the two era
    ''' slots, and fncNengouStringToNo matches trimmed text against these names.
    ''' </summary>
    Private strNengo(5) As String
    ''' <summary>
    ''' Key names for each era, compared with KeyCode.ToString in PreviewKeyDown. Each row is read
    ''' only up to its first empty entry.
    ''' </summary>
    Private strNengoKeys(5, 10) As String
    ''' <summary>
    ''' Current mode. Change it through FormatType so the slot pattern is rebuilt together with it.
    ''' </summary>
    Private valFormatType As FormatMode = FormatMode.StringMode
    ''' <summary>
    ''' Length limit in characters or bytes. fncFormatListSet overwrites it with the pattern's size,
    ''' TextChanged trims string-mode text to it, PreviewKeyDown sizes its slot copy to at least
    ''' this value, and ZeroDisp pads numbers to it.
    ''' </summary>
    Private intMaxLength As Integer = 32767
    ''' <summary>
    ''' In ByteMode, lengths are counted as Shift_JIS bytes, so a full-width character costs two.
    ''' </summary>
    Private intMaxLengthByteMode As LengthType = LengthType.CharacterMode
    ''' <summary>
    ''' The box last passed to PreviewKeyDown or MouseClick. The timer tick receives no box argument
    ''' and works on this one.
    ''' </summary>
    Private cntText As New TextBox
    ''' <summary>
    ''' Used as a one-shot delay: MouseClick starts it and fncMoveCoursolEvent stops it on its first
    ''' tick.
    ''' </summary>
    Private timPreviewKeyDown As New Timer
    ''' <summary>
    ''' Scratch copy of the box text, one element per slot, rebuilt on every patterned key. It only
    ''' ever grows.
    ''' </summary>
    Private strTextList() As String     ' キー処理用
    ''' <summary>
    ''' Upper bound of strTextList. It is raised, with a ReDim, when a longer text or limit needs
    ''' more slots.
    ''' </summary>
    Private strTextListDIM As Integer = 20
    ''' <summary>
    ''' Set by any editing key, and cleared by GotFocus and by read-only or pass-through keys. Enter
    ''' or losing focus turns a set value into the EndEdit flag, so the host learns that the value
    ''' was edited and not just visited.
    ''' </summary>
    Private bitEndEditCheck As Boolean = False

#Region " Structure,Constant Define "

    ' EndEdit,KeyEnter,KeyCursorUp,KeyCursorDown,KeyCursorLeft,KeyCursorRight,KeyTab,KeyEscape

    Private Structure DateValueStructure
        Public DateYear As Integer
        Public DateMonth As Integer
        Public DateDay As Integer
        Public DateHour As Integer
        Public DateMinute As Integer
        Public DateSecond As Integer
    End Structure
    ''' <summary>
    ''' Flags read through the Err_* properties. ErrDate is set by date formatting and parsing;
    ''' MaxValue and MinValue are set by the range check on focus loss.
    ''' </summary>
    Private Structure ErrorStructure
        Public ErrDate As Boolean
        Public MaxValue As Boolean
        Public MinValue As Boolean
    End Structure
    ''' <summary>
    ''' strInList keeps the raw pattern characters (intInCount of them) for formatting. strExList
    ''' keeps the expanded slots, each a tag such as "Fy" or a literal character, with intExCount in
    ''' use and intExMax allocated. strNullChar is the placeholder shown in a blank field slot.
    ''' </summary>
    Private Structure FormatStructure
        Public strInList() As String
        Public intInCount As Integer
        Public strExList() As String
        Public intExCount As Integer
        Public intExMax As Integer
        Public strNullChar As String
    End Structure
    ''' <summary>
    ''' Outputs for the host. They are reset at the start of each PreviewKeyDown and set from the
    ''' key just pressed.
    ''' </summary>
    Private Structure KeyStructure
        Public EnterKey As Boolean
        Public EndEdit As Boolean
        Public UpKey As Boolean
        Public DownKey As Boolean
        Public RightKey As Boolean
        Public LeftKey As Boolean
        Public Tab As Boolean
    End Structure
    ''' <summary>
    ''' KeyCanDown and KeyCanPress mean PreviewKeyDown already applied the key, so the next KeyDown
    ''' and KeyPress are swallowed once. Caret keys and Delete raise no KeyPress, so PreviewKeyDown
    ''' clears KeyCanPress first: it only ever swallows the KeyPress of the key that set it.
    ''' </summary>
    Private Structure StatusStructure
        ''' <summary>
        ''' True once ValueSet has formatted the text. FormatType clears it, and MouseClick
        ''' reformats the text while it is False.
        ''' </summary>
        Public FormatDisp As Boolean
        Public KeyCanDown As Boolean
        Public KeyCanPress As Boolean
        ''' <summary>
        ''' When True, focus or a first click selects the whole text; otherwise the caret goes to
        ''' the start.
        ''' </summary>
        Public Highlight As Boolean
        ''' <summary>
        ''' Set by GotFocus and MouseClick and cleared by LostFocus. MouseClick changes the
        ''' selection only when the box was not already focused.
        ''' </summary>
        Public Focused As Boolean
        ''' <summary>
        ''' Raised by PreviewKeyDown on any editing key and never cleared in this class; the host
        ''' resets it through TextEdited.
        ''' </summary>
        Public Edited As Boolean
    End Structure
    ''' <summary>
    ''' Snapshot of the box's text, selection and MaxLength, taken before a key is applied. It is
    ''' edited locally and then written back with fncTextSet.
    ''' </summary>
    Private Structure TextStructure
        Public Text As String
        Public SelectStart As Integer
        Public SelectLength As Integer
        Public MaxLength As Integer
    End Structure
    ''' <summary>
    ''' Number display options and the range checked on focus loss. NumWide also applies to date
    ''' digits and placeholders.
    ''' </summary>
    Private Structure nFormatStructure
        Public Comma As Boolean
        Public DecimalDigit As Integer
        Public ZeroDisp As Boolean
        Public ZeroToSpace As Boolean
        Public NumWide As Boolean
        Public douMaxValue As Double
        Public douMinValue As Double
    End Structure

    Private Formats As FormatStructure
    Private Errorst As ErrorStructure
    Private nFormat As nFormatStructure
    Private StatusS As StatusStructure
    Private EventKeys As KeyStructure
    Private DateValues As DateValueStructure

#End Region

#Region " Property,New,Enum "

    ''' <summary>
    ''' UNKWON has no branch in FormatType, ValueGet or ValueSet. The previous pattern stays,
    ''' ValueGet returns Nothing, and ValueSet returns an empty string.
    ''' </summary>
    Public Enum FormatMode
        UNKWON = 0
        StringMode = 1
        DateMode = 2
        DateTimeMode = 3
        NumMode = 4
        TelMode = 5
        PostMode = 6
    End Enum
    ''' <summary>
    ''' Chooses whether MaxLength counts characters or Shift_JIS bytes.
    ''' </summary>
    Public Enum LengthType
        CharacterMode = 1
        ByteMode = 2
    End Enum
    ''' <summary>
    ''' For digits, minus and period, the member values equal the character codes of their keys.
    ''' That lets the code test digit keys with 48 &lt;= KeyIn &lt;= 57, and lets a lower bound such
    ''' as Chr2 (50) pick out keys that can't start a two-digit field. The caret-key values only
    ''' serve as distinct labels.
    ''' </summary>
    Private Enum KeyInCode
        Null = 0
        Home = 1
        EndKey = 2
        BS = 8
        Enter = 13
        CurRight = 28
        CurLeft = 29
        CurUp = 30
        CurDown = 31
        Minus = 45
        Decmal = 46
        Chr0 = 48
        Chr1 = 49
        Chr2 = 50
        Chr3 = 51
        Chr4 = 52
        Chr5 = 53
        Chr6 = 54
        Chr7 = 55
        Chr8 = 56
        Chr9 = 57
        Del = 127
    End Enum

    ''' <summary>
    ''' Fills the era tables, sets defaults and wires up the caret timer. FormatType starts as
    ''' StringMode without running its setter, so no slot pattern exists until FormatType or
    ''' FormatString is assigned.
    ''' </summary>
    Public Sub New()
        dayNengoSt(1) = CDate("1868/9/8")
        dayNengoSt(2) = CDate("1912/7/31")
        dayNengoSt(3) = CDate("1926/12/26")
        dayNengoSt(4) = CDate("1989/1/8")

        strNengo(1) = "明治"
        strNengo(2) = "大正"
        strNengo(3) = "昭和"
        strNengo(4) = "平成"

        ' Column 2 of each row is empty, which ends the key search for that era.
        strNengoKeys(1, 0) = "m"
        strNengoKeys(1, 1) = "M"
        strNengoKeys(1, 2) = ""
        strNengoKeys(2, 0) = "t"
        strNengoKeys(2, 1) = "T"
        strNengoKeys(2, 2) = ""
        strNengoKeys(3, 0) = "s"
        strNengoKeys(3, 1) = "S"
        strNengoKeys(3, 2) = ""
        strNengoKeys(4, 0) = "h"
        strNengoKeys(4, 1) = "H"
        strNengoKeys(4, 2) = ""

        Errorst.ErrDate = False
        Errorst.MaxValue = False
        Errorst.MinValue = False

        nFormat.Comma = False
        nFormat.DecimalDigit = 0
        nFormat.ZeroDisp = False
        nFormat.ZeroToSpace = False
        nFormat.NumWide = False
        ' Default limits. LostFocus checks the range only while at least one of MaxValue and
        ' MinValue is nonzero.
        nFormat.douMaxValue = 99999999999
        nFormat.douMinValue = -99999999999

        StatusS.FormatDisp = False
        StatusS.KeyCanDown = False
        StatusS.KeyCanPress = False
        StatusS.Focused = False
        ' Highlight is the only status flag that starts as True.
        StatusS.Highlight = True
        StatusS.Edited = False

        EventKeys.EnterKey = False
        EventKeys.EndEdit = False
        EventKeys.UpKey = False
        EventKeys.DownKey = False
        EventKeys.RightKey = False
        EventKeys.LeftKey = False

        DateValues.DateYear = 0
        DateValues.DateMonth = 0
        DateValues.DateDay = 0
        DateValues.DateHour = 0
        DateValues.DateMinute = 0
        DateValues.DateSecond = 0

        ' A blank field slot shows one space until NullChar changes it.
        Formats.strNullChar = " "
        ' Sized to the default MaxLength until fncFormatListSet resizes it for a real pattern.
        ReDim Formats.strInList(intMaxLength)
        ReDim strTextList(strTextListDIM)
        Formats.intInCount = 0
        ' The tick handler takes no arguments, so it acts on cntText.
        AddHandler Me.timPreviewKeyDown.Tick, AddressOf fncMoveCoursolEvent

    End Sub
#End Region

#Region " Property "

    Public Property Comma() As Boolean
        Get
            Return Me.nFormat.Comma
        End Get
        Set(ByVal value As Boolean)
            Me.nFormat.Comma = value
        End Set
    End Property
    Public Property DecimalDigit() As Integer
        Get
            Return Me.nFormat.DecimalDigit
        End Get
        Set(ByVal value As Integer)
            Me.nFormat.DecimalDigit = value
        End Set
    End Property
    Public ReadOnly Property Err_Date() As Boolean
        Get
            Return Errorst.ErrDate
        End Get
    End Property
    Public ReadOnly Property Err_MaxValue() As Boolean
        Get
            Return Errorst.MaxValue
        End Get
    End Property
    Public ReadOnly Property Err_MinValue() As Boolean
        Get
            Return Errorst.MinValue
        End Get
    End Property
    ''' <summary>
    ''' Parses a custom pattern through fncFormatListSet and recomputes MaxLength from it. A later
    ''' FormatType assignment replaces it with a built-in pattern, so set FormatType first.
    ''' </summary>
    Public WriteOnly Property FormatString() As String
        Set(ByVal value As String)
            Me.fncFormatListSet(value)
        End Set
    End Property
    ''' <summary>
    ''' Assigning a mode installs its built-in pattern. NumMode, StringMode and TelMode pass an
    ''' empty pattern, which clears the slot list and leaves MaxLength alone, so those modes edit
    ''' freely.
    ''' </summary>
    Public Property FormatType() As FormatMode
        Get
            Return Me.valFormatType
        End Get
        Set(ByVal value As FormatMode)
            Me.valFormatType = value
            Me.StatusS.FormatDisp = False

            ' "y/m/d" expands to 4+1+2+1+2 = 10 slots, so in CharacterMode MaxLength becomes 10.
            If (Me.valFormatType = FormatMode.DateMode) Then
                Me.fncFormatListSet("y/m/d")
            ElseIf (Me.valFormatType = FormatMode.DateTimeMode) Then
                ' The 10 date slots plus " h:n:s" give 19 slots.
                Me.fncFormatListSet("y/m/d h:n:s")
            ElseIf (Me.valFormatType = FormatMode.NumMode) Then
                Me.fncFormatListSet("")
            ElseIf (Me.valFormatType = FormatMode.PostMode) Then
                ' Each f is one slot, so "fff-ffff" is 8 slots with a literal hyphen at index 3.
                Me.fncFormatListSet("fff-ffff")
            ElseIf (Me.valFormatType = FormatMode.StringMode) Then
                Me.fncFormatListSet("")
            ElseIf (Me.valFormatType = FormatMode.TelMode) Then
                Me.fncFormatListSet("")
            End If
        End Set
    End Property
    Public Property Highlight() As Boolean
        Get
            Return Me.StatusS.Highlight
        End Get
        Set(ByVal value As Boolean)
            Me.StatusS.Highlight = value
        End Set
    End Property
    Public Property KeyCursorDown() As Boolean
        Get
            Return Me.EventKeys.DownKey
        End Get
        Set(ByVal value As Boolean)
            Me.EventKeys.DownKey = value
        End Set
    End Property
    Public Property KeyCursorLeft() As Boolean
        Get
            Return Me.EventKeys.LeftKey
        End Get
        Set(ByVal value As Boolean)
            Me.EventKeys.LeftKey = value
        End Set
    End Property
    Public Property KeyCursorRight() As Boolean
        Get
            Return Me.EventKeys.RightKey
        End Get
        Set(ByVal value As Boolean)
            Me.EventKeys.RightKey = value
        End Set
    End Property
    Public Property KeyCursorUp() As Boolean
        Get
            Return Me.EventKeys.UpKey
        End Get
        Set(ByVal value As Boolean)
            Me.EventKeys.UpKey = value
        End Set
    End Property
    Public Property KeyEndEdit() As Boolean
        Get
            Return Me.EventKeys.EndEdit
        End Get
        Set(ByVal value As Boolean)
            Me.EventKeys.EndEdit = value
        End Set
    End Property
    Public Property KeyEnter() As Boolean
        Get
            Return Me.EventKeys.EnterKey
        End Get
        Set(ByVal value As Boolean)
            Me.EventKeys.EnterKey = value
        End Set
    End Property
    Public Property KeyTab() As Boolean
        Get
            Return Me.EventKeys.Tab
        End Get
        Set(ByVal value As Boolean)
            Me.EventKeys.Tab = value
        End Set
    End Property
    ''' <summary>
    ''' A value set here is replaced whenever fncFormatListSet parses a non-empty pattern.
    ''' </summary>
    Public Property MaxLength() As Integer
        Get
            Return Me.intMaxLength
        End Get
        Set(ByVal value As Integer)
            Me.intMaxLength = value
        End Set
    End Property
    ''' <summary>
    ''' Read by fncFormatListSet and TextChanged. Set it before the pattern so that MaxLength is
    ''' computed in the right unit.
    ''' </summary>
    Public Property MaxLengthByteMode() As LengthType
        Get
            Return Me.intMaxLengthByteMode
        End Get
        Set(ByVal value As LengthType)
            Me.intMaxLengthByteMode = value
        End Set
    End Property
    Public Property MaxValue() As Double
        Get
            Return Me.nFormat.douMaxValue
        End Get
        Set(ByVal value As Double)
            Me.nFormat.douMaxValue = value
        End Set
    End Property
    Public Property MinValue() As Double
        Get
            Return Me.nFormat.douMinValue
        End Get
        Set(ByVal value As Double)
            Me.nFormat.douMinValue = value
        End Set
    End Property
    ''' <summary>
    ''' Only the first character is kept, converted to half width; an empty value restores the
    ''' default space. Date fields and NumWide may widen it again when it is shown.
    ''' </summary>
    Public Property NullChar() As String
        Get
            Return Me.Formats.strNullChar
        End Get
        Set(ByVal value As String)
            If (value <> "") Then
                Me.Formats.strNullChar = StrConv(Left(value, 1), vbNarrow, 0)
            Else
                Me.Formats.strNullChar = " "
            End If
        End Set
    End Property
    Public Property NumWide() As Boolean
        Get
            Return Me.nFormat.NumWide
        End Get
        Set(ByVal value As Boolean)
            Me.nFormat.NumWide = value
        End Set
    End Property
    ''' <summary>
    ''' Becomes True on any editing key; nothing in this class clears it.
    ''' </summary>
    Public Property TextEdited() As Boolean
        Get
            Return Me.StatusS.Edited
        End Get
        Set(ByVal value As Boolean)
            Me.StatusS.Edited = value
        End Set
    End Property
    Public Property ZeroDisp() As Boolean
        Get
            Return Me.nFormat.ZeroDisp
        End Get
        Set(ByVal value As Boolean)
            Me.nFormat.ZeroDisp = value
        End Set
    End Property
    Public Property ZeroToSpace() As Boolean
        Get
            Return Me.nFormat.ZeroToSpace
        End Get
        Set(ByVal value As Boolean)
            Me.nFormat.ZeroToSpace = value
        End Set
    End Property

#End Region

#Region " Value Get/Set "

    ''' <summary>
    ''' Converts the box text back to a value by mode. Date modes give a Date (MinValue when blank
    ''' or unreadable), NumMode gives a Double, and the other modes give the text unchanged.
    ''' </summary>
    Public Function ValueGet(ByRef TextB As TextBox) As Object

        Dim strTextBVal As String
        Dim objReturnValue As Object = Nothing

        ' fncTextToDate reads the text slot by slot, so it depends on the pattern set for the
        ' current mode.
        If (Me.valFormatType = FormatMode.DateMode) Then
            objReturnValue = Me.fncTextToDate(TextB.Text, False)
        ElseIf (Me.valFormatType = FormatMode.DateTimeMode) Then
            objReturnValue = Me.fncTextToDate(TextB.Text, True)
        ElseIf (Me.valFormatType = FormatMode.NumMode) Then
            ' Spaces and commas are removed before Val. Val reads the leading number and stops at
            ' the first character it can't use, so " 1,234.5" gives 1234.5 and an empty box gives
            ' 0.
            strTextBVal = Trim(TextB.Text)
            strTextBVal = Replace(strTextBVal, ",", "")
            objReturnValue = Val(strTextBVal)
        ElseIf (Me.valFormatType = FormatMode.PostMode) Then
            objReturnValue = TextB.Text
        ElseIf (Me.valFormatType = FormatMode.StringMode) Then
            objReturnValue = TextB.Text
        ElseIf (Me.valFormatType = FormatMode.TelMode) Then
            objReturnValue = TextB.Text
        End If

        Return objReturnValue

    End Function
    ''' <summary>
    ''' Formats Value for the current mode and, when ToTextBox is True, writes it to the box; it
    ''' returns the text either way. DBNull returns an empty string and leaves the box, DateValues
    ''' and FormatDisp untouched.
    ''' </summary>
    Public Function ValueSet(ByRef TextB As TextBox, ByVal Value As Object, ByVal ToTextBox As Boolean) As String

        Dim strReturnVal As String = ""

        If (IsDBNull(Value)) Then
            Return ""
        End If

        ' Cleared on each call so that date parts from an earlier value never fill blanks in the
        ' current one.
        Me.DateValues.DateYear = 0
        Me.DateValues.DateMonth = 0
        Me.DateValues.DateDay = 0
        Me.DateValues.DateHour = 0
        Me.DateValues.DateMinute = 0
        Me.DateValues.DateSecond = 0

        ' CDate(Value) runs before the IsDate test, so Value must already be convertible to Date.
        ' MinValue formats as the blank template.
        If (Me.valFormatType = FormatMode.DateMode) Then
            strReturnVal = Me.fncDateToFormat(CDate(Value))
            If IsDate(Value) Then
                Me.DateValues.DateYear = Year(CDate(Value))
                Me.DateValues.DateMonth = Month(CDate(Value))
                Me.DateValues.DateDay = DateAndTime.Day(CDate(Value))
                Me.DateValues.DateHour = Hour(CDate(Value))
                Me.DateValues.DateMinute = Minute(CDate(Value))
                Me.DateValues.DateSecond = Second(CDate(Value))
            End If
        ElseIf (Me.valFormatType = FormatMode.DateTimeMode) Then
            strReturnVal = Me.fncDateToFormat(CDate(Value))
            If IsDate(Value) Then
                Me.DateValues.DateYear = Year(CDate(Value))
                Me.DateValues.DateMonth = Month(CDate(Value))
                Me.DateValues.DateDay = DateAndTime.Day(CDate(Value))
                Me.DateValues.DateHour = Hour(CDate(Value))
                Me.DateValues.DateMinute = Minute(CDate(Value))
                Me.DateValues.DateSecond = Second(CDate(Value))
            End If
        ElseIf (Me.valFormatType = FormatMode.NumMode) Then
            ' CDbl converts the value before fncNumToFormat applies the comma, decimal,
            ' zero-padding and zero-to-blank rules.
            strReturnVal = Me.fncNumToFormat(CDbl(Value))
        ElseIf (Me.valFormatType = FormatMode.PostMode) Then
            ' Only an empty postal value is changed, into the blank template; any other text is
            ' shown as given.
            strReturnVal = Me.fncPostDisp(CStr(Value))
        ElseIf (Me.valFormatType = FormatMode.StringMode) Then
            strReturnVal = CStr(Value)
        ElseIf (Me.valFormatType = FormatMode.TelMode) Then
            strReturnVal = CStr(Value)
        End If
        ' Marks the text as formatted so that MouseClick does not run the ValueGet/ValueSet round
        ' trip again.
        Me.StatusS.FormatDisp = True

        ' With ToTextBox False, the caller gets the display text without the box being touched.
        If (ToTextBox) Then
            TextB.Text = strReturnVal
        End If

        Return strReturnVal

    End Function

#End Region

#Region " Event "

    ''' <summary>
    ''' Selects the text or parks the caret at the start, and clears the pending-edit flag so that
    ''' EndEdit reports only edits made since this focus.
    ''' </summary>
    Public Function Event_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs, ByRef TextB As TextBox) As Boolean

        '   コントロールがフォーカスを受け取るとき発生
        If (Me.StatusS.Highlight) Then
            ' Selects from the start with length 32767, which covers the whole text of a box
            ' within the TextBox default MaxLength.
            TextB.SelectionStart = 0
            TextB.SelectionLength = 32767
        Else
            TextB.SelectionStart = 0
        End If
        Me.bitEndEditCheck = False

        Me.StatusS.Focused = True
        Return True

    End Function
    ''' <summary>
    ''' Swallows, once, the KeyDown that follows a PreviewKeyDown which already applied the key, and
    ''' returns True when it does.
    ''' </summary>
    Public Function Event_KeyDouwn(ByRef sender As Object, ByRef e As KeyEventArgs, ByRef TextB As TextBox) As Boolean

        If (Me.StatusS.KeyCanDown) Then
            e.Handled = True
            Me.StatusS.KeyCanDown = False
            Return True
        End If

        Return False

    End Function
    ''' <summary>
    ''' Swallows the KeyPress of a key that PreviewKeyDown already applied. Backspace is always
    ''' blocked here and returns False, because its deletion is done in PreviewKeyDown; any other
    ''' character passes through with True.
    ''' </summary>
    Public Function Event_KeyPress(ByRef sender As Object, ByRef e As KeyPressEventArgs, ByRef TextB As TextBox) As Boolean

        If (Me.StatusS.KeyCanPress) Then
            e.Handled = True
            Me.StatusS.KeyCanPress = False
            Return True
        End If

        If (e.KeyChar = ControlChars.Back) Then
            e.Handled = True
            Return False
        End If

        Return True

    End Function
    ''' <summary>
    ''' Clears Focused, range-checks numeric text, and turns a pending edit into the EndEdit flag.
    ''' </summary>
    Public Function Event_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs, ByRef TextB As TextBox) As Boolean

        '   コントロールがフォーカスを失ったときに発生
        Me.StatusS.Focused = False

        ' Both error flags are cleared before each check, so they describe only the latest exit
        ' from the box.
        If (Me.valFormatType = FormatMode.NumMode) Then
            Me.Errorst.MaxValue = False
            Me.Errorst.MinValue = False
            ' Setting both limits to zero turns the check off. With MinValue 0 and MaxValue 100,
            ' the text "150" sets MaxValue, shows a message and pulls focus back to the box.
            If (Me.nFormat.douMaxValue <> 0 Or Me.nFormat.douMinValue <> 0) Then
                Dim douTextBVal As Double = CDbl(Me.ValueGet(TextB))
                If (douTextBVal < Me.nFormat.douMinValue) Then
                    MsgBox("入力された値が設定範囲以下です", MsgBoxStyle.Critical, "値の確認")
                    Me.Errorst.MinValue = True
                    TextB.Focus()
                End If
                If (Me.nFormat.douMaxValue < douTextBVal) Then
                    Me.Errorst.MaxValue = True
                    MsgBox("入力された値が設定範囲以上です", MsgBoxStyle.Critical, "値の確認")
                    TextB.Focus()
                End If
            End If
        End If

        ' An edit key pressed since focus, with no Enter since then, reports EndEdit on leaving.
        If (Me.bitEndEditCheck) Then
            Me.bitEndEditCheck = False
            Me.EventKeys.EndEdit = True
        End If

        Return True

    End Function
    ''' <summary>
    ''' Reformats unformatted text, selects it on the first click, records the box, and starts a 50
    ''' ms timer. The timer's tick moves the caret off a literal slot once the click has placed it.
    ''' </summary>
    Public Function Event_MouseClick(ByVal sender As Object, _
                                     ByVal e As System.Windows.Forms.MouseEventArgs, _
                                     ByRef TextB As TextBox) As Boolean

        ' Running ValueGet then ValueSet turns raw text into display form, for example by padding
        ' date fields or adding commas.
        If (Not StatusS.FormatDisp) Then
            Dim objTextVal As Object = Me.ValueGet(TextB)
            Me.ValueSet(TextB, objTextVal, True)
        End If

        ' A click on a box that already has focus leaves the caret where the click put it.
        If (Not Me.StatusS.Focused) Then
            If (Me.StatusS.Highlight) Then
                TextB.SelectionStart = 0
                TextB.SelectionLength = Len(TextB.Text)
            Else
                TextB.SelectionStart = 0
            End If
        End If
        Me.StatusS.Focused = True
        ' The timer tick has no box argument, so the box is kept here.
        Me.cntText = TextB
        Me.timPreviewKeyDown.Interval = 50
        Me.timPreviewKeyDown.Start()

        Return True

    End Function
    ''' <summary>
    ''' Applies edit keys directly to the box and reports navigation intent through the Key*
    ''' properties. It returns False for keys left to the box or the host (function keys, Tab,
    ''' Escape, read-only boxes, rejected keys in numeric slots). Otherwise it returns True. When
    ''' KeyCanDown and KeyCanPress are set, the following KeyDown and KeyPress are swallowed once,
    ''' so the box never inserts the character a second time. A KeyCanPress left by a key without a
    ''' KeyPress is cleared here, so the next character typed is kept.
    ''' </summary>
    Public Function Event_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs, ByRef TextB As TextBox) As Boolean

        '--------------------------------------------
        '   キー処理  (PreviewKeyDown)
        '--------------------------------------------

        Me.EventKeys.EnterKey = False
        ' Every intent flag is cleared for each key, so the host must read them after this call
        ' and before the next key arrives.
        Me.EventKeys.EndEdit = False
        Me.EventKeys.UpKey = False
        Me.EventKeys.DownKey = False
        Me.EventKeys.RightKey = False
        Me.EventKeys.LeftKey = False
        Me.EventKeys.Tab = False
        Me.StatusS.KeyCanPress = False

        ' Kept for the timer tick.
        Me.cntText = TextB

        ' Read-only boxes get no editing: the selection collapses and the key is left to the box
        ' and the host.
        If (TextB.ReadOnly) Then
            TextB.SelectionLength = 0
            Me.bitEndEditCheck = False
            Return False
        End If

        ' Keys in this list pass through untouched and the method returns False. Tab also raises
        ' the Tab flag for the host.
        Dim bitPageUp As Boolean = False

        If (e.KeyCode = Keys.Pause) Then
            bitPageUp = True
        ElseIf (e.KeyCode = Keys.Scroll) Then
            bitPageUp = True
        ElseIf (e.KeyCode = Keys.Snapshot) Then
            bitPageUp = True
        ElseIf (e.KeyCode = Keys.Prior) Then
            bitPageUp = True
        ElseIf (e.KeyCode = Keys.Next) Then
            bitPageUp = True
        ElseIf (e.KeyCode = Keys.F1) Then
            bitPageUp = True
        ElseIf (e.KeyCode = Keys.F2) Then
            bitPageUp = True
        ElseIf (e.KeyCode = Keys.F3) Then
            bitPageUp = True
        ElseIf (e.KeyCode = Keys.F4) Then
            bitPageUp = True
        ElseIf (e.KeyCode = Keys.F5) Then
            bitPageUp = True
        ElseIf (e.KeyCode = Keys.F6) Then
            bitPageUp = True
        ElseIf (e.KeyCode = Keys.F7) Then
            bitPageUp = True
        ElseIf (e.KeyCode = Keys.F8) Then
            bitPageUp = True
        ElseIf (e.KeyCode = Keys.F9) Then
            bitPageUp = True
        ElseIf (e.KeyCode = Keys.F10) Then
            bitPageUp = True
        ElseIf (e.KeyCode = Keys.F11) Then
            bitPageUp = True
        ElseIf (e.KeyCode = Keys.F12) Then
            bitPageUp = True
        ElseIf (e.KeyCode = Keys.Escape) Then
            bitPageUp = True
        ElseIf (e.KeyCode = Keys.Tab) Then
            bitPageUp = True
            Me.EventKeys.Tab = True
        End If

        ' A pass-through key also drops the pending edit, so a following Enter reports no EndEdit.
        If (bitPageUp) Then
            '   特殊キーは何もしないで終了
            Me.bitEndEditCheck = False
            Return False
        End If

        Dim bitControlMode As Boolean
        ' Control and Shift are checked before any editing, so modified keys never reach the
        ' per-mode editing below, although the caret-key flags are still set.
        If ((e.Modifiers And Keys.Control) = Keys.Control) Then
            bitControlMode = True
        Else
            bitControlMode = False
        End If

        Dim bitShiftMode As Boolean
        If ((e.Modifiers And Keys.Shift) = Keys.Shift) Then
            bitShiftMode = True
        Else
            bitShiftMode = False
        End If

        Dim intLoopCount As Integer
        Dim intMoveCount As Integer
        Dim intStart As Integer
        Dim intLength As Integer
        Dim intLp As Integer
        Dim intNengou As Integer
        Dim strString As String
        Dim KeyIn As KeyInCode = KeyInCode.Null

        '   キーが押されたときの処理
        strString = ""
        ' Left raises LeftKey only at position 0, and Right raises RightKey only at the end of the
        ' text, so the host moves to a neighbouring cell only from an edge. Up and Down always
        ' raise their flags.
        If (e.KeyCode = Keys.Left) Then
                        '   ←
            KeyIn = KeyInCode.CurLeft
            If (TextB.SelectionStart = 0) Then
                Me.EventKeys.LeftKey = True
            End If

        ElseIf (e.KeyCode = Keys.Right) Then
                        '   →
            KeyIn = KeyInCode.CurRight
            If (TextB.SelectionStart = Len(TextB.Text)) Then
                Me.EventKeys.RightKey = True
            End If

        ElseIf (e.KeyCode = Keys.Down) Then
                        '   ↓
            KeyIn = KeyInCode.CurDown
            Me.EventKeys.DownKey = True

        ElseIf (e.KeyCode = Keys.Up) Then
                        '   ↑
            KeyIn = KeyInCode.CurUp
            Me.EventKeys.UpKey = True

        ElseIf (e.KeyCode = Keys.Home) Then
                        '   Home
            KeyIn = KeyInCode.Home

        ElseIf (e.KeyCode = Keys.End) Then
                        ' End
            KeyIn = KeyInCode.EndKey

        ElseIf (e.KeyCode = Keys.D0 Or e.KeyCode = Keys.NumPad0) Then
                        '   0
            KeyIn = KeyInCode.Chr0
            ' strString holds the character the key types. Main-row and keypad digits give the
            ' same value, and every digit counts as an edit.
            strString = "0"
            Me.bitEndEditCheck = True

        ElseIf (e.KeyCode = Keys.D1 Or e.KeyCode = Keys.NumPad1) Then
                        '   1
            KeyIn = KeyInCode.Chr1
            strString = "1"
            Me.bitEndEditCheck = True

        ElseIf (e.KeyCode = Keys.D2 Or e.KeyCode = Keys.NumPad2) Then
                        '   2
            KeyIn = KeyInCode.Chr2
            strString = "2"
            Me.bitEndEditCheck = True

        ElseIf (e.KeyCode = Keys.D3 Or e.KeyCode = Keys.NumPad3) Then
                        '   3
            KeyIn = KeyInCode.Chr3
            strString = "3"
            Me.bitEndEditCheck = True

        ElseIf (e.KeyCode = Keys.D4 Or e.KeyCode = Keys.NumPad4) Then
                        '   4
            KeyIn = KeyInCode.Chr4
            strString = "4"
            Me.bitEndEditCheck = True

        ElseIf (e.KeyCode = Keys.D5 Or e.KeyCode = Keys.NumPad5) Then
                        '   5
            KeyIn = KeyInCode.Chr5
            strString = "5"
            Me.bitEndEditCheck = True

        ElseIf (e.KeyCode = Keys.D6 Or e.KeyCode = Keys.NumPad6) Then
                        '   6
            KeyIn = KeyInCode.Chr6
            strString = "6"
            Me.bitEndEditCheck = True

        ElseIf (e.KeyCode = Keys.D7 Or e.KeyCode = Keys.NumPad7) Then
                        '   7
            KeyIn = KeyInCode.Chr7
            strString = "7"
            Me.bitEndEditCheck = True

        ElseIf (e.KeyCode = Keys.D8 Or e.KeyCode = Keys.NumPad8) Then
                        '   8
            KeyIn = KeyInCode.Chr8
            strString = "8"
            Me.bitEndEditCheck = True

        ElseIf (e.KeyCode = Keys.D9 Or e.KeyCode = Keys.NumPad9) Then
                        '   9
            KeyIn = KeyInCode.Chr9
            strString = "9"
            Me.bitEndEditCheck = True

        ElseIf (e.KeyCode = Keys.OemMinus Or e.KeyCode = Keys.Subtract) Then
                        '   -
            KeyIn = KeyInCode.Minus
            ' The main-row minus key and the keypad subtract key both give "-".
            strString = "-"
            Me.bitEndEditCheck = True

        ElseIf (e.KeyCode = Keys.Decimal) Then
                        '   .
            KeyIn = KeyInCode.Decmal
            ' Only the keypad decimal key is mapped. The main-row period falls to the final Else,
            ' where it counts as an edit with no KeyIn value.
            strString = "."
            Me.bitEndEditCheck = True

        ElseIf (e.KeyCode = Keys.Delete) Then
                        '   Del
            KeyIn = KeyInCode.Del
            ' Del and BS carry no character; the branches below delete by position.
            Me.bitEndEditCheck = True

        ElseIf (e.KeyCode = Keys.Back) Then
                        '   BS
            KeyIn = KeyInCode.BS
            Me.bitEndEditCheck = True

        ElseIf (e.KeyCode = Keys.Enter) Then
                        '   Enter
            KeyIn = KeyInCode.Enter
            ' EnterKey is raised on every Enter. EndEdit is raised only when an edit key was
            ' pressed since focus or since the last Enter, and raising it consumes the pending
            ' edit.
            Me.EventKeys.EnterKey = True
            If (Me.bitEndEditCheck) Then
                bitEndEditCheck = False
                Me.EventKeys.EndEdit = True
            End If
        Else
            ' Letters and any other key not listed above count as edits.
            Me.bitEndEditCheck = True
        End If

        If (Me.bitEndEditCheck) Then
            Me.StatusS.Edited = True
        End If

        Dim strText As String
        Dim strText2 As String
        Dim Struct_Text As TextStructure
        With Struct_Text
            .Text = TextB.Text
            .SelectStart = TextB.SelectionStart
            .SelectLength = TextB.SelectionLength
            .MaxLength = TextB.MaxLength
        End With

        ' With Control held, only Ctrl+C and Ctrl+V act, and the event pair is swallowed for every
        ' Control combination. Paste goes straight to the box and is not checked against the slot
        ' pattern.
        If (bitControlMode) Then
            '   コントロールキーが入力されている
            If (e.KeyCode = Keys.C) Then                       '   ^ｃ
                TextB.Copy()
            ElseIf (e.KeyCode = Keys.V) Then                   '   ^ｖ
                TextB.Paste()
            End If
            Me.StatusS.KeyCanDown = True
            Me.StatusS.KeyCanPress = True
            Return True
        End If

        If (bitShiftMode) Then
            ' Shift+Home selects from the start up to the caret. Shift+End sets the selection
            ' length to the whole text length, measured from the current start.
            If (e.KeyCode = Keys.Home) Then                    '   Shift + Home
                intMoveCount = TextB.SelectionStart
                TextB.SelectionStart = 0
                TextB.SelectionLength = intMoveCount
            ElseIf (e.KeyCode = Keys.End) Then                 '   Shift + End 
                TextB.SelectionLength = Len(TextB.Text)
            End If
            Me.StatusS.KeyCanDown = True
            Me.StatusS.KeyCanPress = True
            Return True
        End If

        ' A non-empty slot list means a patterned mode: text is edited in place, slot by slot, and
        ' is never shifted.
        If (Me.Formats.intExCount > 0) Then

            '   形式パターンを設定している

            '       最大文字数設定

            intLoopCount = Len(Struct_Text.Text)
            ' The slot copy covers the longer of the text and MaxLength. For "y/m/d" and an empty
            ' box, that is 10 slots, all empty strings.
            If (intLoopCount < Me.intMaxLength) Then
                intLoopCount = Me.intMaxLength
            End If
            ' ReDim drops the old contents, which does no harm because the loop below refills
            ' every slot in use.
            If (intLoopCount > Me.strTextListDIM) Then
                Me.strTextListDIM = intLoopCount
                ReDim Me.strTextList(Me.strTextListDIM)
            End If

            '       初期化

            For intLp = 0 To intLoopCount - 1
                ' Mid past the end of the text returns "", so slots beyond the text stay empty.
                Me.strTextList(intLp) = Mid(Struct_Text.Text, intLp + 1, 1)
            Next

            '       選択中の文字を消去する

            If (strString <> "" Or KeyIn = KeyInCode.BS Or KeyIn = KeyInCode.Del) Then
                ' Typing, BS or Del over a selection first blanks each selected slot: field slots
                ' get the placeholder and literal slots get their literal back.
                intLength = Struct_Text.SelectLength
                If (intLength > 0) Then
                    intMoveCount = Struct_Text.SelectStart
                    intStart = Struct_Text.SelectStart + intLength - 1
                    For intLp = Struct_Text.SelectStart To intStart
                        Me.strTextList(intLp) = fncExListCheck(intLp, True)
                    Next
                    TextB.SelectionLength = 0
                End If
            End If

            '       キーにより表示を決定する

            If (KeyIn = KeyInCode.Home) Then
                '           Home
                '               カーソルを先頭に移動する
                Struct_Text.SelectStart = fncCoursolSet(0, intLoopCount, True)
                ' Home moves to the first editable slot, searching right from 0. End searches from
                ' the last slot, so in "y/m/d" it lands on index 9, before the final digit.
                Me.StatusS.KeyCanDown = True
            ElseIf (KeyIn = KeyInCode.EndKey) Then
                '           End
                '               カーソルを最終文字に移動する
                Struct_Text.SelectStart = fncCoursolSet(intLoopCount - 1, intLoopCount, False)
                Me.StatusS.KeyCanDown = True
            ElseIf (KeyIn = KeyInCode.Del) Then
                '           Delete
                '               選択中の文字を消去する
                Me.strTextList(Struct_Text.SelectStart) = fncExListCheck(Struct_Text.SelectStart, True)
                ' Delete blanks the slot at the caret, where a literal slot gets its literal back,
                ' and leaves the caret where it was.
                Me.StatusS.KeyCanDown = True
            ElseIf (KeyIn = KeyInCode.CurLeft) Then
                '           ←
                '               一つ左に移動する
                If (Struct_Text.SelectStart > 0) Then
                    ' Left goes to the nearest editable slot left of the caret. In "y/m/d",
                    ' starting from 5, slot 4 is the "/" literal, so the caret lands on 3.
                    Struct_Text.SelectStart = fncCoursolSet(Struct_Text.SelectStart - 1, intLoopCount, True)
                End If
                Me.StatusS.KeyCanDown = True
                Me.StatusS.KeyCanPress = True
            ElseIf (KeyIn = KeyInCode.CurRight) Then
                '           →
                '               一つ右に移動する
                If (Struct_Text.SelectStart < intLoopCount) Then
                    ' Right skips literals in the same way: starting from 3, slot 4 is "/", so the
                    ' caret lands on 5.
                    Struct_Text.SelectStart = fncCoursolSet(Struct_Text.SelectStart + 1, intLoopCount, False)
                End If
                Me.StatusS.KeyCanDown = True
                Me.StatusS.KeyCanPress = True
            ElseIf (KeyIn = KeyInCode.BS) Then
                '           BackSpace
                Struct_Text.SelectStart = fncCoursolSet(Struct_Text.SelectStart - 1, intLoopCount, True)
                ' BS moves to the previous editable slot and blanks it with the placeholder, which
                ' is wide when NumWide is set. At position 0 the search returns -1, so nothing is
                ' blanked and the caret is left alone.
                If (Struct_Text.SelectStart >= 0) Then
                    Me.strTextList(Struct_Text.SelectStart) = IIf((Me.nFormat.NumWide), StrConv(Me.Formats.strNullChar, vbWide), Me.Formats.strNullChar)
                End If
                Me.StatusS.KeyCanDown = True
                Me.StatusS.KeyCanPress = True
            Else

                '           入力

                Dim bitIsNumberOnlyText As Boolean = False
                Dim bitIsNengou As Boolean = False
                ' Tags are compared in upper case, so "Fm" and "FM" behave alike. A caret past the
                ' end of the pattern gets no field rules.
                If (Struct_Text.SelectStart < Me.Formats.intExCount) Then
                    strText = UCase(Me.Formats.strExList(Struct_Text.SelectStart))
                    If (strText = "FG") Then
                        bitIsNengou = True          '   元号
                    ElseIf (strText = "FE") Then
                        bitIsNumberOnlyText = True         '   和暦年
                    ElseIf (strText = "FY") Then
                        bitIsNumberOnlyText = True         '   年
                    ElseIf (strText = "FM") Then
                        ' At the first slot of a month field, a key from 2 to 9 can't be a tens
                        ' digit, so "0" is written and the caret moves on before the digit is
                        ' stored: typing 7 at slot 5 of "y/m/d" yields "07".
                        If (fncFieldTop(Struct_Text.SelectStart)) Then
                            If (50 <= KeyIn And KeyIn <= 57) Then
                                Me.strTextList(Struct_Text.SelectStart) = "0"
                                Struct_Text.SelectStart = fncCoursolSet(Struct_Text.SelectStart + 1, intLoopCount, False)
                            End If
                        End If
                        bitIsNumberOnlyText = True         '   月
                    ElseIf (strText = "FD") Then
                        If (fncFieldTop(Struct_Text.SelectStart)) Then
                            ' Days get the leading zero for keys 4 to 9.
                            If (52 <= KeyIn And KeyIn <= 57) Then
                                Me.strTextList(Struct_Text.SelectStart) = "0"
                                Struct_Text.SelectStart = fncCoursolSet(Struct_Text.SelectStart + 1, intLoopCount, False)
                            End If
                        End If
                        bitIsNumberOnlyText = True         '   日
                    ElseIf (strText = "FH") Then
                        If (fncFieldTop(Struct_Text.SelectStart)) Then
                            ' Hours get the leading zero for keys 3 to 9.
                            If (51 <= KeyIn And KeyIn <= 57) Then
                                Me.strTextList(Struct_Text.SelectStart) = "0"
                                Struct_Text.SelectStart = fncCoursolSet(Struct_Text.SelectStart + 1, intLoopCount, False)
                            End If
                        End If
                        bitIsNumberOnlyText = True         '   時
                    ElseIf (strText = "FN") Then
                        If (fncFieldTop(Struct_Text.SelectStart)) Then
                            ' Minutes get the leading zero for keys 6 to 9.
                            If (54 <= KeyIn And KeyIn <= 57) Then
                                Me.strTextList(Struct_Text.SelectStart) = "0"
                                Struct_Text.SelectStart = fncCoursolSet(Struct_Text.SelectStart + 1, intLoopCount, False)
                            End If
                        End If
                        bitIsNumberOnlyText = True         '   分
                    ElseIf (strText = "FS") Then
                        If (fncFieldTop(Struct_Text.SelectStart)) Then
                            ' Seconds use the same range as minutes, 6 to 9.
                            If (54 <= KeyIn And KeyIn <= 57) Then
                                Me.strTextList(Struct_Text.SelectStart) = "0"
                                Struct_Text.SelectStart = fncCoursolSet(Struct_Text.SelectStart + 1, intLoopCount, False)
                            End If
                        End If
                        bitIsNumberOnlyText = True         '   秒
                    ElseIf (strText = "FF") Then
                        bitIsNumberOnlyText = True         '   ふりがな
                    End If
                End If
                ' Field slots take digits only. The digit replaces the slot, and the caret skips
                ' any literal after it. Any other key is swallowed and the method returns False
                ' without writing the text back.
                If (bitIsNumberOnlyText) Then

                    If (48 <= KeyIn And KeyIn <= 57) Then
                        '   0-9
                        '     文字列を置き換える
                        Me.strTextList(Struct_Text.SelectStart) = strString
                        Struct_Text.SelectStart = fncCoursolSet(Struct_Text.SelectStart + 1, intLoopCount, False)
                        Me.StatusS.KeyCanDown = True
                        Me.StatusS.KeyCanPress = True
                    Else
                        Me.StatusS.KeyCanDown = True
                        Me.StatusS.KeyCanPress = True
                        Return False
                    End If

                ElseIf (bitIsNengou) Then
                    '   元号のみの処理
                    For intNengou = 1 To Me.intNengouNoMax
                        ' Each era's key row is read up to its first empty entry.
                        For intLp = 0 To 9
                            strText = strNengoKeys(intNengou, intLp)
                            If (strText = "") Then

                                Exit For
                            ElseIf (e.KeyCode.ToString = strText) Then
                                ' An era name is two characters and fills the two era slots: from
                                ' the caret on the first slot, or from the slot before it on the
                                ' second. The caret does not move after an era key.
                                If (Struct_Text.SelectStart = 0) Then
                                    Me.strTextList(Struct_Text.SelectStart) = Microsoft.VisualBasic.Left(strNengo(intNengou), 1)
                                    Me.strTextList(Struct_Text.SelectStart + 1) = Microsoft.VisualBasic.Right(strNengo(intNengou), 1)
                                    Exit For
                                Else
                                    ' The exact tag "Fg" is the only era tag that fncFormatListSet
                                    ' emits.
                                    If (Me.Formats.strExList(Struct_Text.SelectStart - 1) = "Fg") Then
                                        Me.strTextList(Struct_Text.SelectStart - 1) = Microsoft.VisualBasic.Left(strNengo(intNengou), 1)
                                        Me.strTextList(Struct_Text.SelectStart) = Microsoft.VisualBasic.Right(strNengo(intNengou), 1)
                                        Exit For
                                    Else
                                        Me.strTextList(Struct_Text.SelectStart) = Microsoft.VisualBasic.Left(strNengo(intNengou), 1)
                                        Me.strTextList(Struct_Text.SelectStart + 1) = Microsoft.VisualBasic.Right(strNengo(intNengou), 1)
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    Next
                    ' Era slots swallow every key, whether or not it named an era.
                    Me.StatusS.KeyCanDown = True
                    Me.StatusS.KeyCanPress = True
                End If
            End If

            '       文字列確定
            strText = ""
            ' Empty slots add nothing, so the rebuilt text reaches only as far as the filled
            ' slots. A box filled by ValueSet already holds the full template.
            For intLp = 0 To intLoopCount - 1
                strText += Me.strTextList(intLp)
            Next

            TextB.Text = strText

            '       カーソル設定
            If (Struct_Text.SelectStart >= 0) Then
                ' A negative position, meaning no editable slot was found, leaves the caret where
                ' setting the text put it.
                TextB.SelectionStart = Struct_Text.SelectStart
                TextB.SelectionLength = 0
            End If

        Else

            '   形式パターンを設定していない

            If (Struct_Text.SelectLength > 0) Then

                '           選択されている場合は選択文字を消去(BS,Del以外)

                If (KeyIn = KeyInCode.CurLeft) Then
                                            '   ←
                    Struct_Text.SelectLength = 0
                ElseIf (KeyIn = KeyInCode.CurRight) Then
                                            '   →
                    Struct_Text.SelectStart += Struct_Text.SelectLength
                    ' With a selection, Left, Right, Home and End clear it and set the point from
                    ' which the caret branches below move. Up, Down and Enter keep the selection.
                    Struct_Text.SelectLength = 0
                ElseIf (KeyIn = KeyInCode.Home) Then
                                            '   Home
                    Struct_Text.SelectStart = 0
                    Struct_Text.SelectLength = 0
                ElseIf (KeyIn = KeyInCode.EndKey) Then
                                            ' End
                    Struct_Text.SelectStart = Len(Struct_Text.Text)
                    Struct_Text.SelectLength = 0
                ElseIf (KeyIn = KeyInCode.CurUp) Then
                                            '   ↑
                ElseIf (KeyIn = KeyInCode.CurDown) Then
                                            '   ↓
                ElseIf (KeyIn = KeyInCode.Enter) Then
                                            '   Enter
                Else
                    '       選択文字を消去
                    Struct_Text.Text = fncCenterCut(Struct_Text.Text, Struct_Text.SelectStart, Struct_Text.SelectLength)
                    ' Any key not listed above removes the selected text first. BS and Del end
                    ' there; another key is then applied to the shortened text in Struct_Text.
                    fncTextSet(TextB, Struct_Text.Text, Struct_Text.SelectStart, 0)
                    ' BS and Del stop after removing the selection, so they don't also delete a
                    ' neighbouring character.
                    If (KeyIn = KeyInCode.BS Or KeyIn = KeyInCode.Del) Then
                        Me.StatusS.KeyCanDown = True
                        Me.StatusS.KeyCanPress = True
                        Return True
                    End If
                End If
            End If

            '           キーの処理を実施

            If (KeyIn = KeyInCode.BS) Then
                                ' BackSpace
                If (Struct_Text.SelectStart <= 0) Then
                    ' Backspace at the start is swallowed without any change.
                    Me.StatusS.KeyCanDown = True
                    Me.StatusS.KeyCanPress = True
                    Return True
                End If
                ' "12345" with the caret at 3 becomes "1245" with the caret at 2.
                intStart = Struct_Text.SelectStart - 1
                strText2 = fncCenterCut(Struct_Text.Text, intStart, 1)
                fncTextSet(TextB, strText2, intStart, 0)
                Me.StatusS.KeyCanDown = True
                Me.StatusS.KeyCanPress = True
                Return True

            ElseIf (KeyIn = KeyInCode.Del) Then
                                ' Delete
                fncTextSet(TextB, fncCenterCut(Struct_Text.Text, Struct_Text.SelectStart, 1), Struct_Text.SelectStart, 0)
                Me.StatusS.KeyCanDown = True
                Me.StatusS.KeyCanPress = True
                Return True

            ElseIf (KeyIn = KeyInCode.CurLeft) Then
                                ' ←
                Struct_Text.SelectStart -= 1
                If (Struct_Text.SelectStart < 0) Then
                    Struct_Text.SelectStart = 0
                End If
                TextB.SelectionStart = Struct_Text.SelectStart
                Me.StatusS.KeyCanDown = True
                Me.StatusS.KeyCanPress = True
                Return True

            ElseIf (KeyIn = KeyInCode.CurRight) Then
                                ' →
                Struct_Text.SelectStart += 1
                TextB.SelectionStart = Struct_Text.SelectStart
                Me.StatusS.KeyCanDown = True
                Me.StatusS.KeyCanPress = True
                Return True

            ElseIf (KeyIn = KeyInCode.CurDown) Then
                                ' ↓
                Me.StatusS.KeyCanDown = True
                Me.StatusS.KeyCanPress = True
                Return True

            ElseIf (KeyIn = KeyInCode.CurUp) Then
                                ' ↑
                Me.StatusS.KeyCanDown = True
                Me.StatusS.KeyCanPress = True
                Return True

            ElseIf (KeyIn = KeyInCode.Home) Then
                                ' Home
                TextB.SelectionStart = 0
                TextB.SelectionLength = 0
                Me.StatusS.KeyCanDown = True
                Me.StatusS.KeyCanPress = True
                Return True

            ElseIf (KeyIn = KeyInCode.EndKey) Then
                                ' End
                TextB.SelectionStart = Len(Struct_Text.Text)
                TextB.SelectionLength = 0
                Me.StatusS.KeyCanDown = True
                Me.StatusS.KeyCanPress = True
                Return True

            ElseIf (Me.valFormatType = FormatMode.NumMode) Then

                '         数値処理

                If (Me.nFormat.ZeroDisp) Then
                    ' With ZeroDisp, only digits are handled; minus, decimal and other keys are
                    ' swallowed unchanged. A full box overwrites at the caret: with MaxLength 5,
                    ' text "00123", caret at 1 and key 9, the result is "09123" with the caret at
                    ' 2.
                    If (48 <= KeyIn And KeyIn <= 57) Then
                        '   0-9
                        '       数値文字列の場合は、右シフト
                        If (Len(Struct_Text.Text) = Struct_Text.MaxLength) Then
                            ' A full box with the caret at its end ignores the digit.
                            If (TextB.MaxLength <> Struct_Text.SelectStart) Then
                                Struct_Text.Text = fncCharInsert(Struct_Text.Text, Struct_Text.SelectStart, strString, True)
                                fncTextSet(TextB, Struct_Text.Text, Struct_Text.SelectStart + 1, 0)
                            End If
                        Else
                            Struct_Text.Text = fncCharInsert(Struct_Text.Text, Struct_Text.SelectStart, strString, False)
                            fncTextSet(TextB, Struct_Text.Text, Struct_Text.SelectStart + 1, 0)
                        End If

                    End If
                    Me.StatusS.KeyCanDown = True
                    Me.StatusS.KeyCanPress = True

                    Return True
                Else
                    ' Without ZeroDisp, a digit in a full box replaces the character at the caret
                    ' by cutting it first; otherwise the digit is inserted.
                    If (48 <= KeyIn And KeyIn <= 57) Then
                        '   0-9
                        '       数値文字列の場合は、右シフト
                        If (Len(Struct_Text.Text) = Struct_Text.MaxLength) Then
                            '   文字列が指定最大値の場合は、削除してから挿入
                            Struct_Text.Text = fncCenterCut(Struct_Text.Text, Struct_Text.SelectStart, 1)
                        End If
                        Struct_Text.Text = fncCharInsert(Struct_Text.Text, Struct_Text.SelectStart, strString, False)
                        fncTextSet(TextB, Struct_Text.Text, Struct_Text.SelectStart + 1, 0)

                    ElseIf (KeyIn = KeyInCode.Minus) Then
                        ' - キーの場合は、符号を逆転する

                        If (InStr(Struct_Text.Text, "-") > 0) Then
                            ' Minus toggles the sign. Removing it drops every "-" and moves the
                            ' caret one place left. Adding it prefixes "-" and moves the caret
                            ' right, so "123" with the caret at 2 becomes "-123" with the caret at
                            ' 3.
                            Struct_Text.Text = Replace(Struct_Text.Text, "-", "")
                            Struct_Text.SelectStart -= 1
                            If (Struct_Text.SelectStart < 0) Then
                                Struct_Text.SelectStart = 0
                            End If
                        Else
                            ' A full box loses its last character to make room for the sign.
                            If (Len(Struct_Text.Text) = Struct_Text.MaxLength) Then
                                Struct_Text.Text = fncCenterCut(Struct_Text.Text, Len(Struct_Text.Text) - 1, 1)
                            End If
                            Struct_Text.Text = "-" & Struct_Text.Text
                            Struct_Text.SelectStart += 1
                        End If
                        fncTextSet(TextB, Struct_Text.Text, Struct_Text.SelectStart, 0)

                    ElseIf (KeyIn = KeyInCode.Decmal) Then
                        ' . キーの場合は、小数点を追加する

                        If (Me.nFormat.DecimalDigit > 0) Then
                            ' The point is handled only when DecimalDigit is above zero. InStr is
                            ' 1-based, so intMoveCount equal to SelectStart + 1 means the point
                            ' sits just after the caret, and the caret steps over it.
                            intMoveCount = InStr(Struct_Text.Text, ".")
                            If (intMoveCount > 0) Then
                                '           次の文字に移動
                                If (intMoveCount = Struct_Text.SelectStart + 1) Then
                                    TextB.SelectionStart = Struct_Text.SelectStart + 1
                                ElseIf (intMoveCount > Struct_Text.SelectStart + 1) Then
                                    '       後ろにある場合は、削除して挿入
                                    Struct_Text.Text = Replace(Struct_Text.Text, ".", "")
                                    ' A point after the caret moves to the caret: "1234.5" with
                                    ' the caret at 1 becomes "1.2345" with the caret at 2.
                                    Struct_Text.Text = fncCharInsert(Struct_Text.Text, Struct_Text.SelectStart, ".", False)
                                    fncTextSet(TextB, Struct_Text.Text, Struct_Text.SelectStart + 1, 0)
                                Else
                                    ' A point before the caret brings the caret to just before it:
                                    ' in "12.5" with the caret at 3, the caret goes to 2.
                                    intMoveCount -= 1
                                    If (intMoveCount < 0) Then
                                        intMoveCount = 0
                                    End If
                                    TextB.SelectionStart = intMoveCount
                                End If
                            Else
                                ' A full box without a point ignores the key. Otherwise the point
                                ' is appended at the end or inserted at the caret.
                                If (Len(Struct_Text.Text) <> Struct_Text.MaxLength) Then
                                    If (Len(Struct_Text.Text) <= Struct_Text.SelectStart) Then
                                        Struct_Text.Text += "."
                                        fncTextSet(TextB, Struct_Text.Text, Len(Struct_Text.Text), 0)
                                    Else
                                        Struct_Text.Text = fncCharInsert(Struct_Text.Text, Struct_Text.SelectStart, ".", False)
                                        fncTextSet(TextB, Struct_Text.Text, Struct_Text.SelectStart + 1, 0)
                                    End If
                                End If
                            End If
                        End If
                        Me.StatusS.KeyCanDown = True
                        Me.StatusS.KeyCanPress = True

                    End If
                    Me.StatusS.KeyCanDown = True
                    Me.StatusS.KeyCanPress = True

                    Return True
                End If

            ElseIf (Me.valFormatType = FormatMode.TelMode) Then

                '         電話番号処理

                If (48 <= KeyIn And KeyIn <= 57) Then
                    '   0-9
                ElseIf (KeyIn = KeyInCode.Minus) Then
                    '   -
                Else
                    ' Phone mode accepts only digits and minus; other keys are swallowed
                    ' unchanged.
                    Me.StatusS.KeyCanDown = True
                    Me.StatusS.KeyCanPress = True
                    Return True
                End If
                '       数値文字列の場合は、右シフト
                If (Len(Struct_Text.Text) >= Struct_Text.MaxLength) Then
                    '   文字列が指定最大値の場合は、上書き
                    If (Struct_Text.MaxLength <> Struct_Text.SelectStart) Then
                        ' A full box overwrites at the caret, except when the caret is at the end,
                        ' where the key is ignored.
                        Struct_Text.Text = fncCharInsert(Struct_Text.Text, Struct_Text.SelectStart, strString, True)
                        fncTextSet(TextB, Struct_Text.Text, Struct_Text.SelectStart + 1, 0)
                    End If
                ElseIf (Len(Struct_Text.Text) < Struct_Text.MaxLength) Then
                    ' Otherwise the character is inserted and the caret moves past it.
                    Struct_Text.Text = fncCharInsert(Struct_Text.Text, Struct_Text.SelectStart, strString, False)
                    fncTextSet(TextB, Struct_Text.Text, Struct_Text.SelectStart + 1, 0)
                End If
                Me.StatusS.KeyCanDown = True
                Me.StatusS.KeyCanPress = True

                Return True

            ElseIf (Me.valFormatType = FormatMode.StringMode) Then

                '          文字列処理

            End If

        End If

        ' String mode and navigation flags fall through with KeyCanDown untouched and KeyCanPress
        ' clear, so the box handles the key itself.
        Return True

    End Function
    ''' <summary>
    ''' Enforces MaxLength in StringMode only, either as characters or as Shift_JIS bytes; other
    ''' modes are left alone here.
    ''' </summary>
    Public Function Event_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs, ByRef TextB As TextBox) As Boolean

        Dim strString As String = TextB.Text
        Dim intByteLength As Integer
        Dim intStringLength As Integer
        Dim intLoop As Integer

        If (Me.valFormatType = FormatMode.StringMode) Then
            If (Me.intMaxLengthByteMode = LengthType.ByteMode) Then

                intByteLength = 0
                intStringLength = Len(strString)
                For intLoop = 1 To intStringLength
                    ' Bytes are counted one character at a time and summed.
                    intByteLength += System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(Mid(strString, intLoop, 1))
                Next

                ' Only the leading characters that fit are kept. With MaxLength 5, "ab" plus two
                ' full-width characters is 6 bytes; "ab" and the first full-width character make
                ' 4, and the next would make 6, so the text is cut to three characters.
                If (intByteLength > Me.intMaxLength) Then
                    '           文字数をカット
                    intByteLength = 0
                    Dim strLetter As String = ""
                    Dim intByte As Integer
                    For intLoop = 1 To intStringLength
                        intByte = System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(Mid(strString, intLoop, 1))
                        If (Me.intMaxLength < intByteLength + intByte) Then
                            Exit For
                        End If
                        intByteLength += intByte
                        strLetter = strLetter & Mid(strString, intLoop, 1)
                    Next
                    ' Setting Text raises TextChanged again. The second pass finds the text within
                    ' the limit and does nothing.
                    TextB.Text = strLetter
                End If
            Else
                ' Character mode simply keeps the first MaxLength characters.
                intStringLength = Len(strString)
                If (intStringLength > Me.intMaxLength) Then
                    TextB.Text = Left(strString, Me.intMaxLength)
                End If
            End If
        End If

        Return True

    End Function
    ''' <summary>
    ''' Selects every slot of one field, named by its pattern letter in either case, and returns
    ''' False for an unknown letter.
    ''' </summary>
    Public Function SelectHighlight(ByRef TextB As TextBox, ByVal SelectValue As String) As Boolean

        Dim intIndex As Integer
        Dim intSelectValue As Integer = 0

        If (SelectValue = "g" Or SelectValue = "G") Then
            intSelectValue = 1
        ElseIf (SelectValue = "e" Or SelectValue = "E") Then
            intSelectValue = 2
        ElseIf (SelectValue = "y" Or SelectValue = "Y") Then
            intSelectValue = 3
        ElseIf (SelectValue = "m" Or SelectValue = "M") Then
            intSelectValue = 4
        ElseIf (SelectValue = "d" Or SelectValue = "D") Then
            intSelectValue = 5
        ElseIf (SelectValue = "h" Or SelectValue = "H") Then
            intSelectValue = 6
        ElseIf (SelectValue = "n" Or SelectValue = "N") Then
            intSelectValue = 7
        ElseIf (SelectValue = "s" Or SelectValue = "S") Then
            intSelectValue = 8
        End If
        If (intSelectValue = 0) Then Return False

        Dim intStart As Integer = 0
        Dim intLength As Integer = 0

        ' The first loop finds the field's first slot and the second loop finds its last slot. In
        ' "y/m/d", "m" selects from 5 with length 2.
        For intIndex = 0 To Me.Formats.intExCount - 1
            Select Case intSelectValue
                Case 1
                    If (Me.Formats.strExList(intIndex) = "Fg") Then
                        intStart = intIndex
                        Exit For
                    End If
                Case 2
                    If (Me.Formats.strExList(intIndex) = "Fe" Or Me.Formats.strExList(intIndex) = "FE") Then
                        intStart = intIndex
                        Exit For
                    End If
                Case 3
                    If (Me.Formats.strExList(intIndex) = "Fy") Then
                        intStart = intIndex
                        Exit For
                    End If
                Case 4
                    If (Me.Formats.strExList(intIndex) = "Fm" Or Me.Formats.strExList(intIndex) = "FM") Then
                        intStart = intIndex
                        Exit For
                    End If
                Case 5
                    If (Me.Formats.strExList(intIndex) = "Fd" Or Me.Formats.strExList(intIndex) = "FD") Then
                        intStart = intIndex
                        Exit For
                    End If
                Case 6
                    If (Me.Formats.strExList(intIndex) = "Fh" Or Me.Formats.strExList(intIndex) = "FH") Then
                        intStart = intIndex
                        Exit For
                    End If
                Case 7
                    If (Me.Formats.strExList(intIndex) = "Fn" Or Me.Formats.strExList(intIndex) = "FN") Then
                        intStart = intIndex
                        Exit For
                    End If
                Case 8
                    If (Me.Formats.strExList(intIndex) = "Fs" Or Me.Formats.strExList(intIndex) = "FS") Then
                        intStart = intIndex
                        Exit For
                    End If
            End Select
        Next
        For intIndex = 0 To Me.Formats.intExCount - 1
            Select Case intSelectValue
                Case 1
                    If (Me.Formats.strExList(intIndex) = "Fg") Then
                        intLength = intIndex
                    End If
                Case 2
                    If (Me.Formats.strExList(intIndex) = "Fe" Or Me.Formats.strExList(intIndex) = "FE") Then
                        intLength = intIndex
                    End If
                Case 3
                    If (Me.Formats.strExList(intIndex) = "Fy") Then
                        intLength = intIndex
                    End If
                Case 4
                    If (Me.Formats.strExList(intIndex) = "Fm" Or Me.Formats.strExList(intIndex) = "FM") Then
                        intLength = intIndex
                    End If
                Case 5
                    If (Me.Formats.strExList(intIndex) = "Fd" Or Me.Formats.strExList(intIndex) = "FD") Then
                        intLength = intIndex
                    End If
                Case 6
                    If (Me.Formats.strExList(intIndex) = "Fh" Or Me.Formats.strExList(intIndex) = "FH") Then
                        intLength = intIndex
                    End If
                Case 7
                    If (Me.Formats.strExList(intIndex) = "Fn" Or Me.Formats.strExList(intIndex) = "FN") Then
                        intLength = intIndex
                    End If
                Case 8
                    If (Me.Formats.strExList(intIndex) = "Fs" Or Me.Formats.strExList(intIndex) = "FS") Then
                        intLength = intIndex
                    End If
            End Select
        Next
        ' A field missing from the pattern leaves both ends at 0, which selects one character at
        ' the start.
        intLength = intLength - intStart + 1

        TextB.SelectionStart = intStart
        TextB.SelectionLength = intLength

        Return True

    End Function

#End Region

#Region " Private Sub "

    ''' <summary>
    ''' Returns the name of the era whose range holds the date, or "" for a date before the first
    ''' era start.
    ''' </summary>
    Private Function fncGetNengou(ByVal DateVal As Date) As String

        Dim strReturnVal As String = ""

        If IsDate(DateVal) Then
            If (dayNengoSt(1) <= DateVal And DateVal < dayNengoSt(2)) Then
                strReturnVal = strNengo(1)
            ElseIf (dayNengoSt(2) <= DateVal And DateVal < dayNengoSt(3)) Then
                strReturnVal = strNengo(2)
            ElseIf (dayNengoSt(3) <= DateVal And DateVal < dayNengoSt(4)) Then
                strReturnVal = strNengo(3)
            ElseIf (dayNengoSt(4) <= DateVal) Then
                strReturnVal = strNengo(4)
            End If
        End If

        Return strReturnVal

    End Function
    ''' <summary>
    ''' The era year is the year of the date, minus the year the era began, plus 1, so the starting
    ''' year is year 1 and the year after it is year 2. Dates before the first era give 0 and set
    ''' ErrDate.
    ''' </summary>
    Private Function fncGetWareki(ByVal DateVal As Date) As Integer

        Dim intReturnVal As Integer = 0

        If IsDate(DateVal) Then
            Dim intNengou As Integer = 0
            If (dayNengoSt(1) <= DateVal And DateVal < dayNengoSt(2)) Then
                intNengou = 1
            ElseIf (dayNengoSt(2) <= DateVal And DateVal < dayNengoSt(3)) Then
                intNengou = 2
            ElseIf (dayNengoSt(3) <= DateVal And DateVal < dayNengoSt(4)) Then
                intNengou = 3
            ElseIf (dayNengoSt(4) <= DateVal) Then
                intNengou = 4
            End If
            If (0 < intNengou) Then
                intReturnVal = Year(DateVal) - Year(dayNengoSt(intNengou)) + 1
                Me.Errorst.ErrDate = False
            Else
                Me.Errorst.ErrDate = True
            End If
        Else
            Me.Errorst.ErrDate = True
        End If

        Return intReturnVal

    End Function
    ''' <summary>
    ''' The inverse of fncGetWareki: the era's start year, plus the era year, minus 1, so era year 1
    ''' maps back to the start year. An era year below 1 gives 0 and sets ErrDate; an era number
    ''' outside 1 to intNengouNoMax gives 0 without setting it.
    ''' </summary>
    Private Function fncWarekiToSeireki(ByVal NengouNo As Integer, ByVal Wareki As Integer) As Integer

        Dim intReturnVal As Integer = 0

        If (0 < NengouNo And NengouNo <= Me.intNengouNoMax) Then
            intReturnVal = Year(dayNengoSt(NengouNo)) + Wareki - 1
        End If

        If (Wareki < 1) Then
            intReturnVal = 0
            Me.Errorst.ErrDate = True
        Else
            Me.Errorst.ErrDate = False
        End If

        Return intReturnVal

    End Function
    ''' <summary>
    ''' Matches the trimmed text exactly against the era names and returns 0 when none matches.
    ''' </summary>
    Private Function fncNengouStringToNo(ByVal NengouString As String) As Integer

        Dim intLoop As Integer
        Dim intReturnVal As Integer = 0

        For intLoop = 1 To Me.intNengouNoMax
            If (Trim(NengouString) = strNengo(intLoop)) Then
                intReturnVal = intLoop
                Exit For
            End If
        Next

        Return intReturnVal

    End Function
    ''' <summary>
    ''' Expands a pattern into strExList slots, keeps the raw characters in strInList, and then sets
    ''' MaxLength. The field letters g, e, E, m, M, d, D, h, H, n, N, s and S each give two slots, y
    ''' gives four and f gives one; any other character, such as Y or a separator, becomes one
    ''' literal slot.
    ''' </summary>
    Private Function fncFormatListSet(ByVal FormatString As String) As Boolean

        Dim intParameterLength As Integer
        Dim intLoopCount As Integer
        Dim strExString As String

        intParameterLength = Len(FormatString)

        ' An empty pattern, or one of 32768 characters or more, only empties the slot list.
        If 0 < intParameterLength Then
            If intParameterLength < 32768 Then
                ReDim Formats.strInList(intParameterLength)
                ' Capacity starts at 50 slots, and fncFormatListAdd doubles it as needed.
                Formats.intExMax = 50
                Formats.intExCount = 0

                ReDim Formats.strExList(Formats.intExMax)
                Formats.intInCount = 0
                intLoopCount = 0
                ' intLoopCount counts the pattern's size in bytes: one per field slot, plus the
                ' Shift_JIS byte count of each literal.
                Do While Formats.intInCount < intParameterLength
                    strExString = Mid(FormatString, Formats.intInCount + 1, 1)
                    Formats.strInList(Formats.intInCount) = strExString
                    If (strExString = "g") Then            '   元号
                        fncFormatListAdd("Fg")
                        fncFormatListAdd("Fg")
                        intLoopCount += 2
                    ElseIf (strExString = "e") Then        '   和暦年(年)
                        fncFormatListAdd("Fe")
                        fncFormatListAdd("Fe")
                        intLoopCount += 2
                    ElseIf (strExString = "E") Then        '   和暦年(年)
                        fncFormatListAdd("FE")
                        fncFormatListAdd("FE")
                        intLoopCount += 2
                    ElseIf (strExString = "y") Then        '   年
                        fncFormatListAdd("Fy")
                        fncFormatListAdd("Fy")
                        fncFormatListAdd("Fy")
                        fncFormatListAdd("Fy")
                        intLoopCount += 4
                    ElseIf (strExString = "m") Then        '   月
                        fncFormatListAdd("Fm")
                        fncFormatListAdd("Fm")
                        intLoopCount += 2
                    ElseIf (strExString = "M") Then        '   月(１文字の場合ゼロ補正しない
                        fncFormatListAdd("FM")
                        fncFormatListAdd("FM")
                        intLoopCount += 2
                    ElseIf (strExString = "d") Then        '   日
                        fncFormatListAdd("Fd")
                        fncFormatListAdd("Fd")
                        intLoopCount += 2
                    ElseIf (strExString = "D") Then        '   日(１文字の場合ゼロ補正しない
                        fncFormatListAdd("FD")
                        fncFormatListAdd("FD")
                        intLoopCount += 2
                    ElseIf (strExString = "h") Then        '   時
                        fncFormatListAdd("Fh")
                        fncFormatListAdd("Fh")
                        intLoopCount += 2
                    ElseIf (strExString = "H") Then        '   時(１文字の場合ゼロ補正しない
                        fncFormatListAdd("FH")
                        fncFormatListAdd("FH")
                        intLoopCount += 2
                    ElseIf (strExString = "n") Then        '   分
                        fncFormatListAdd("Fn")
                        fncFormatListAdd("Fn")
                        intLoopCount += 2
                    ElseIf (strExString = "N") Then        '   分(１文字の場合ゼロ補正しない
                        fncFormatListAdd("FN")
                        fncFormatListAdd("FN")
                        intLoopCount += 2
                    ElseIf (strExString = "s") Then        '   秒
                        fncFormatListAdd("Fs")
                        fncFormatListAdd("Fs")
                        intLoopCount += 2
                    ElseIf (strExString = "S") Then        '   秒(１文字の場合ゼロ補正しない
                        fncFormatListAdd("FS")
                        fncFormatListAdd("FS")
                        intLoopCount += 2
                    ElseIf (strExString = "f") Then        '   ふりがな
                        fncFormatListAdd("Ff")
                        intLoopCount += 1
                    Else
                        fncFormatListAdd(strExString)
                        ' For "y年m月d日" there are 4+1+2+1+2+1 = 11 slots, but 4+2+2+2+2+2 = 14
                        ' bytes, because each of those literals takes two bytes.
                        intLoopCount += System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(strExString)
                    End If
                    Formats.intInCount += 1
                Loop
                ' ByteMode takes the byte total and CharacterMode takes the slot count, so the
                ' same pattern gives MaxLength 14 or 11.
                If (Me.intMaxLengthByteMode = LengthType.ByteMode) Then
                    Me.intMaxLength = intLoopCount
                Else
                    Me.intMaxLength = Formats.intExCount
                End If
            Else
                Formats.intExCount = 0
            End If
        Else
            Formats.intExCount = 0
        End If

        Return True

    End Function
    ''' <summary>
    ''' Appends one slot, doubling the array when it is full; ReDim Preserve keeps the slots already
    ''' stored.
    ''' </summary>
    Private Function fncFormatListAdd(ByVal ExString As String) As Boolean

        If (Formats.intExMax <= Formats.intExCount) Then
            Formats.intExMax = Formats.intExMax * 2
            ReDim Preserve Formats.strExList(Formats.intExMax)
        End If
        Formats.strExList(Formats.intExCount) = ExString
        Formats.intExCount += 1

        Return True

    End Function
    ''' <summary>
    ''' Builds display text from the raw pattern characters. MinValue gives the blank template: each
    ''' digit field becomes placeholders, the era becomes two full-width spaces, and literals are
    ''' written as they are. A real date gives each field's value, two characters wide except for
    ''' the year.
    ''' </summary>
    Private Function fncDateToFormat(ByVal DateValue As Date) As String

        Dim strReturnVal As String = ""

        '       日付データを画面表示用文字列に変換
        Dim intIndex As Integer = 0
        Dim strText As String
        ' The wide placeholder, used when NumWide is set.
        Dim strNullChar2 As String = StrConv(Me.Formats.strNullChar, vbWide)
        Dim objValue As String

        ' ErrDate stays True for a blank date and is cleared for a real one.
        Me.Errorst.ErrDate = True

        ' MinValue is what fncTextToDate returns for blank or unreadable text, so here it stands
        ' for no date.
        If (DateValue = System.DateTime.MinValue Or IsDBNull(DateValue)) Then
            '   入力されていない
            Do While intIndex < Formats.intInCount
                objValue = Me.Formats.strInList(intIndex)
                If (objValue = "g") Then
                    strReturnVal = strReturnVal & "　　"
                ElseIf (objValue = "e" Or objValue = "E") Then
                    strReturnVal = strReturnVal & (IIf((Me.nFormat.NumWide), strNullChar2 & strNullChar2, Me.Formats.strNullChar & Me.Formats.strNullChar))
                ElseIf (objValue = "y") Then
                    strReturnVal = strReturnVal & (IIf((Me.nFormat.NumWide), strNullChar2 & strNullChar2 & strNullChar2 & strNullChar2, Me.Formats.strNullChar & Me.Formats.strNullChar & Me.Formats.strNullChar & Me.Formats.strNullChar))
                ElseIf (objValue = "m" Or objValue = "M") Then
                    strReturnVal = strReturnVal & (IIf((Me.nFormat.NumWide), strNullChar2 & strNullChar2, Me.Formats.strNullChar & Me.Formats.strNullChar))
                ElseIf (objValue = "d" Or objValue = "D") Then
                    strReturnVal = strReturnVal & (IIf((Me.nFormat.NumWide), strNullChar2 & strNullChar2, Me.Formats.strNullChar & Me.Formats.strNullChar))
                ElseIf (objValue = "h" Or objValue = "H") Then
                    strReturnVal = strReturnVal & (IIf((Me.nFormat.NumWide), strNullChar2 & strNullChar2, Me.Formats.strNullChar & Me.Formats.strNullChar))
                ElseIf (objValue = "n" Or objValue = "N") Then
                    strReturnVal = strReturnVal & (IIf((Me.nFormat.NumWide), strNullChar2 & strNullChar2, Me.Formats.strNullChar & Me.Formats.strNullChar))
                ElseIf (objValue = "s" Or objValue = "S") Then
                    strReturnVal = strReturnVal & (IIf((Me.nFormat.NumWide), strNullChar2 & strNullChar2, Me.Formats.strNullChar & Me.Formats.strNullChar))
                Else
                    '           リテラル
                    strReturnVal = strReturnVal & objValue
                End If
                intIndex += 1
            Loop
        Else
            '   入力されている
            Me.Errorst.ErrDate = False
            Do While intIndex < Formats.intInCount
                objValue = Me.Formats.strInList(intIndex)
                If (objValue = "g") Then
                    '           元号
                    strReturnVal = strReturnVal & fncGetNengou(DateValue)
                ElseIf (objValue = "e") Then
                    '           和暦年(年)
                    strText = Trim(Str(fncGetWareki(DateValue)))
                    ' Lower-case letters pad with "0" and upper-case ones with a space, so month 7
                    ' shows "07" under "m" and " 7" under "M". Right keeps only two characters.
                    strText = Right("00" & strText, 2)
                    ' NumWide converts the digits to full width with StrConv.
                    If Me.nFormat.NumWide Then strText = StrConv(strText, vbWide)
                    strReturnVal = strReturnVal & strText
                ElseIf (objValue = "E") Then
                    '           和暦年(年)
                    strText = Trim(Str(fncGetWareki(DateValue)))
                    strText = Right("  " & strText, 2)
                    If Me.nFormat.NumWide Then strText = StrConv(strText, vbWide)
                    strReturnVal = strReturnVal & strText
                ElseIf (objValue = "y") Then
                    '           年(西暦)
                    strText = Trim(Str(Year(DateValue)))
                    ' The western year is written as Str gives it, after trimming, with no
                    ' padding.
                    If Me.nFormat.NumWide Then strText = StrConv(strText, vbWide)
                    strReturnVal = strReturnVal & strText
                ElseIf (objValue = "m") Then
                    '           月
                    strText = Trim(Str(Month(DateValue)))
                    strText = Right("00" & strText, 2)
                    If Me.nFormat.NumWide Then strText = StrConv(strText, vbWide)
                    strReturnVal = strReturnVal & strText
                ElseIf (objValue = "M") Then
                    '           月(１文字の場合ゼロ補正しない)
                    strText = Trim(Str(Month(DateValue)))
                    strText = Right("  " & strText, 2)
                    If Me.nFormat.NumWide Then strText = StrConv(strText, vbWide)
                    strReturnVal = strReturnVal & strText
                ElseIf (objValue = "d") Then
                    '           日
                    strText = Trim(Str(DateAndTime.Day(DateValue)))
                    strText = Right("00" & strText, 2)
                    If Me.nFormat.NumWide Then strText = StrConv(strText, vbWide)
                    strReturnVal = strReturnVal & strText
                ElseIf (objValue = "D") Then
                    '           日(１文字の場合ゼロ補正しない)
                    strText = Trim(Str(DateAndTime.Day(DateValue)))
                    strText = Right("  " & strText, 2)
                    If Me.nFormat.NumWide Then strText = StrConv(strText, vbWide)
                    strReturnVal = strReturnVal & strText
                ElseIf (objValue = "h") Then
                    '           時
                    strText = Trim(Str(Hour(DateValue)))
                    strText = Right("00" & strText, 2)
                    If Me.nFormat.NumWide Then strText = StrConv(strText, vbWide)
                    strReturnVal = strReturnVal & strText
                ElseIf (objValue = "H") Then
                    '           時(１文字の場合ゼロ補正しない)
                    strText = Trim(Str(Hour(DateValue)))
                    strText = Right("  " & strText, 2)
                    If Me.nFormat.NumWide Then strText = StrConv(strText, vbWide)
                    strReturnVal = strReturnVal & strText
                ElseIf (objValue = "n") Then
                    '           分
                    strText = Trim(Str(Minute(DateValue)))
                    strText = Right("00" & strText, 2)
                    If Me.nFormat.NumWide Then strText = StrConv(strText, vbWide)
                    strReturnVal = strReturnVal & strText
                ElseIf (objValue = "N") Then
                    '           分(１文字の場合ゼロ補正しない)
                    strText = Trim(Str(Minute(DateValue)))
                    strText = Right("  " & strText, 2)
                    If Me.nFormat.NumWide Then strText = StrConv(strText, vbWide)
                    strReturnVal = strReturnVal & strText
                ElseIf (objValue = "s") Then
                    '           秒
                    strText = Trim(Str(Second(DateValue)))
                    strText = Right("00" & strText, 2)
                    If Me.nFormat.NumWide Then strText = StrConv(strText, vbWide)
                    strReturnVal = strReturnVal & strText
                ElseIf (objValue = "S") Then
                    '           秒(１文字の場合ゼロ補正しない)
                    strText = Trim(Str(Second(DateValue)))
                    strText = Right("  " & strText, 2)
                    If Me.nFormat.NumWide Then strText = StrConv(strText, vbWide)
                    strReturnVal = strReturnVal & strText
                Else
                    '           リテラル
                    strReturnVal = strReturnVal & objValue
                End If
                intIndex += 1
            Loop
        End If

        Return strReturnVal

    End Function
    ''' <summary>
    ''' Formats a number according to Comma and DecimalDigit. Zero gives an empty string when
    ''' ZeroToSpace is set.
    ''' </summary>
    Private Function fncNumToFormat(ByVal NumValue As Object) As String

        Dim strReturnVal As String = ""

        If (IsDBNull(NumValue)) Then
            Return strReturnVal
        End If
        If (Me.nFormat.ZeroToSpace And CDbl(NumValue) = 0) Then
            Return strReturnVal
        End If

        If (Me.nFormat.Comma = False And Me.nFormat.DecimalDigit = 0) Then
            ' CInt rounds to the nearest whole number, with halves going to the even number, so
            ' 2.5 shows as 2. Str adds a leading space for non-negative values, which Trim
            ' removes.
            strReturnVal = Trim(Str(CInt(NumValue)))
            If (Me.nFormat.ZeroDisp) Then
                ' ZeroDisp pads with leading zeros up to MaxLength, so 42 with MaxLength 5 shows
                ' "00042". A MaxLength of 100 or more skips the padding.
                If (intMaxLength < 100) Then
                    Do While (intMaxLength > Len(strReturnVal))
                        strReturnVal = "0" & strReturnVal
                    Loop
                End If
            End If
        ElseIf (Me.nFormat.Comma = True And Me.nFormat.DecimalDigit = 0) Then
            ' Uses the current culture's group separator, so 1234567 shows as "1,234,567" where
            ' the separator is a comma.
            strReturnVal = String.Format("{0:#,##0}", NumValue)
        ElseIf (Me.nFormat.Comma = False And Me.nFormat.DecimalDigit > 0) Then
            Dim strFormat As String = ""
            For intLp As Integer = 1 To DecimalDigit
                strFormat = strFormat & "0"
            Next
            ' DecimalDigit 2 builds "{0:0.00}", so 3.14159 shows as "3.14"; with Comma, 1234.5
            ' shows as "1,234.50".
            strFormat = "{0:0." & strFormat & "}"
            strReturnVal = String.Format(strFormat, NumValue)
        ElseIf (Me.nFormat.Comma = True And Me.nFormat.DecimalDigit > 0) Then
            Dim strFormat As String = ""
            For intLp As Integer = 1 To Me.nFormat.DecimalDigit
                strFormat = strFormat & "0"
            Next
            strFormat = "{0:#,##0." & strFormat & "}"
            strReturnVal = String.Format(strFormat, NumValue)
        End If

        Return strReturnVal

    End Function
    ''' <summary>
    ''' Parses display text back into a Date by reading each field's characters from their slot
    ''' positions. A field that is missing from the pattern or left blank takes its value from
    ''' DateValues. Empty text returns MinValue without touching ErrDate; unreadable text returns
    ''' MinValue and sets ErrDate.
    ''' </summary>
    Private Function fncTextToDate(ByVal TextValue As String, ByVal TimeMode As Boolean) As Date

        '   画面表示用文字列を日付データに変換
        Dim dateReturnVal As Date = System.DateTime.MinValue

        If (TextValue = "") Then Return dateReturnVal

        Dim intIndex As Integer
        Dim intNengouNo As Integer
        Dim strNengou As String = ""
        Dim strTimeVal As String
        Dim strText As String = ""
        Dim strText2 As String
        Dim strYoubi As String = ""
        Dim strMonth As String
        Dim strDay As String
        Dim strHour As String
        Dim strMinute As String
        Dim strSecond As String

        strMonth = ""
        strDay = ""
        strHour = ""
        strMinute = ""
        strSecond = ""

        For intIndex = 0 To Me.Formats.intExCount - 1

            ' Slot i of the pattern is character i+1 of the text, so the text must still line up
            ' with the pattern.
            strTimeVal = Mid(TextValue, intIndex + 1, 1)
            strText2 = Me.Formats.strExList(intIndex)

            If (strText2 = "Fg") Then              ' 元号
                strNengou = strNengou & strTimeVal
            ElseIf (strText2 = "Fe") Then
                strText = strText & strTimeVal
            ElseIf (strText2 = "FE") Then
                strText = strText & strTimeVal
            ElseIf (strText2 = "Fy") Then
                strYoubi = strYoubi & strTimeVal
            ElseIf (strText2 = "Fm") Then
                strMonth = strMonth & strTimeVal
            ElseIf (strText2 = "FM") Then
                strMonth = strMonth & strTimeVal
            ElseIf (strText2 = "Fd") Then
                strDay = strDay & strTimeVal
            ElseIf (strText2 = "FD") Then
                strDay = strDay & strTimeVal
            ElseIf (strText2 = "Fh") Then
                strHour = strHour & strTimeVal
            ElseIf (strText2 = "FH") Then
                strHour = strHour & strTimeVal
            ElseIf (strText2 = "Fn") Then
                strMinute = strMinute & strTimeVal
            ElseIf (strText2 = "FN") Then
                strMinute = strMinute & strTimeVal
            ElseIf (strText2 = "Fs") Then
                strSecond = strSecond & strTimeVal
            ElseIf (strText2 = "FS") Then
                strSecond = strSecond & strTimeVal
            End If
        Next

        ' Both half-width and full-width spaces are removed from the era text before the lookup.
        strNengou = Replace(strNengou, " ", "")
        strNengou = Replace(strNengou, "　", "")

        ' fncStrCheck strips blanks and narrows full-width digits.
        strText = Me.fncStrCheck(strText)
        strYoubi = Me.fncStrCheck(strYoubi)
        strMonth = Me.fncStrCheck(strMonth)
        strDay = Me.fncStrCheck(strDay)
        strHour = Me.fncStrCheck(strHour)
        strMinute = Me.fncStrCheck(strMinute)
        strSecond = Me.fncStrCheck(strSecond)

        ' When there is neither an era year nor a western year, the era is ignored and the year of
        ' the last ValueSet value is used.
        If (strText = "" And strYoubi = "") Then
            strNengou = ""
            strYoubi = Trim(Str(Me.DateValues.DateYear))
        End If
        ' Missing parts become two digits, so hour 9 gives "09".
        If (strMonth = "") Then strMonth = Me.fncNumToStr2(Me.DateValues.DateMonth)
        If (strDay = "") Then strDay = Me.fncNumToStr2(Me.DateValues.DateDay)
        If (strHour = "") Then strHour = Me.fncNumToStr2(Me.DateValues.DateHour)
        If (strMinute = "") Then strMinute = Me.fncNumToStr2(Me.DateValues.DateMinute)
        If (strSecond = "") Then strSecond = Me.fncNumToStr2(Me.DateValues.DateSecond)

        Me.Errorst.ErrDate = False
        ' Era text takes priority over the western year. Era text that names no known era leaves
        ' the result at MinValue.
        If (strNengou <> "") Then
            intNengouNo = fncNengouStringToNo(strNengou)
            If (intNengouNo > 0) Then
                ' Val and then CInt turn the era-year digits into a number, which
                ' fncWarekiToSeireki converts.
                strYoubi = Trim(Str(fncWarekiToSeireki(intNengouNo, CInt(Val(strText)))))
                If TimeMode Then
                    ' The pieces are joined as year/month/day, plus the time in TimeMode. IsDate
                    ' decides whether the result is valid, and the string is converted to a Date
                    ' on assignment.
                    If IsDate(strYoubi & "/" & strMonth & "/" & strDay & " " & strHour & ":" & strMinute & ":" & strSecond) Then
                        dateReturnVal = strYoubi & "/" & strMonth & "/" & strDay & " " & strHour & ":" & strMinute & ":" & strSecond
                    Else
                        Me.Errorst.ErrDate = True
                        dateReturnVal = System.DateTime.MinValue
                    End If
                Else
                    If IsDate(strYoubi & "/" & strMonth & "/" & strDay) Then
                        dateReturnVal = strYoubi & "/" & strMonth & "/" & strDay
                    Else
                        Me.Errorst.ErrDate = True
                        dateReturnVal = System.DateTime.MinValue
                    End If
                End If
            End If
        Else
            If TimeMode Then
                If IsDate(strYoubi & "/" & strMonth & "/" & strDay & " " & strHour & ":" & strMinute & ":" & strSecond) Then
                    dateReturnVal = strYoubi & "/" & strMonth & "/" & strDay & " " & strHour & ":" & strMinute & ":" & strSecond
                Else
                    Me.Errorst.ErrDate = True
                    dateReturnVal = System.DateTime.MinValue
                End If
            Else
                If IsDate(strYoubi & "/" & strMonth & "/" & strDay) Then
                    dateReturnVal = strYoubi & "/" & strMonth & "/" & strDay
                Else
                    Me.Errorst.ErrDate = True
                    dateReturnVal = System.DateTime.MinValue
                End If
            End If
        End If

        Return dateReturnVal

    End Function
    ''' <summary>
    ''' Removes half-width and full-width spaces and narrows full-width characters, so "０７" becomes
    ''' "07".
    ''' </summary>
    Private Function fncStrCheck(ByVal TextValue As String) As String

        Dim strReturnVal As String = TextValue

        '       半角に
        strReturnVal = Replace(strReturnVal, " ", "")
        strReturnVal = Replace(strReturnVal, "　", "")
        strReturnVal = StrConv(strReturnVal, VbStrConv.Narrow)
        strReturnVal = Trim(strReturnVal)

        Return strReturnVal

    End Function
    ''' <summary>
    ''' Gives a two-digit string for a number: 7 gives "07" and 123 gives "23".
    ''' </summary>
    Private Function fncNumToStr2(ByVal Value As Integer) As String
        Return Right("00" & Trim(Str(Value)), 2)
    End Function
    ''' <summary>
    ''' Tells what a slot holds when blank. With NullCharMode the result is the placeholder, which
    ''' is full width for era slots and, under NumWide, for other slots too; without NullCharMode,
    ''' field slots give "". Literal slots always give their literal, and indexes outside the slot
    ''' list give "", so callers treat them as editable.
    ''' </summary>
    Private Function fncExListCheck(ByVal No As Integer, ByVal NullCharMode As Boolean) As String

        Dim bitNum As Boolean = False
        Dim strOut As String = ""

        If (0 <= No And No < Me.Formats.intExCount) Then
            Dim strText As String = Me.Formats.strExList(No)
            If (strText = "Fg") Then
                '       元号
                If (NullCharMode) Then
                    strOut = StrConv(Me.Formats.strNullChar, vbWide)
                Else
                    strOut = ""
                End If
            ElseIf (strText = "Fe") Then
                '       和暦年(年)
                bitNum = True
            ElseIf (strText = "FE") Then
                '       和暦年(年)
                bitNum = True
            ElseIf (strText = "Fy") Then
                '       年(西暦)
                bitNum = True
            ElseIf (strText = "Fm") Then
                '       月
                bitNum = True
            ElseIf (strText = "FM") Then
                '       月
                bitNum = True
            ElseIf (strText = "Fd") Then
                '       日
                bitNum = True
            ElseIf (strText = "FD") Then
                '       日
                bitNum = True
            ElseIf (strText = "Fh") Then
                '       時
                bitNum = True
            ElseIf (strText = "FH") Then
                '       時
                bitNum = True
            ElseIf (strText = "Fn") Then
                '       分
                bitNum = True
            ElseIf (strText = "FN") Then
                '       分
                bitNum = True
            ElseIf (strText = "Fs") Then
                '       秒
                bitNum = True
            ElseIf (strText = "FS") Then
                '       秒
                bitNum = True
            ElseIf (strText = "Ff") Then
                '       ふりがな
                bitNum = True
            Else
                strOut = strText
            End If
            If (bitNum) Then
                If (NullCharMode) Then
                    strOut = Me.Formats.strNullChar
                    If (Me.nFormat.NumWide) Then strOut = StrConv(strOut, vbWide)
                Else
                    strOut = ""
                End If
            End If
        End If

        Return strOut

    End Function
    ''' <summary>
    ''' Timer tick. It runs once, then moves the caret forward off a literal slot, falling back to
    ''' the left if needed.
    ''' </summary>
    Private Sub fncMoveCoursolEvent()

        '   カーソル移動処理
        Me.timPreviewKeyDown.Stop()

        Dim intStart As Integer = Me.cntText.SelectionStart
        Dim intLengthMax As Integer = Len(Me.cntText.Text)

        ' A non-empty result means the caret sits on a literal slot.
        If (fncExListCheck(intStart, False) <> "") Then
            intStart = fncCoursolSet(intStart, intLengthMax, False)
        End If
        ' A -1 from fncCoursolSet fails this test and leaves the caret where it is.
        If (0 <= intStart And intStart <= intLengthMax) Then
            Me.cntText.SelectionStart = intStart
        End If

    End Sub
    ''' <summary>
    ''' Returns the nearest editable slot from StartPoint, searching first in the preferred
    ''' direction and then in the other. A slot is editable when fncExListCheck returns "", which
    ''' also holds past the end of the slot list. From 4 in "y/m/d", moving right gives 5 and moving
    ''' left gives 3.
    ''' </summary>
    Private Function fncCoursolSet(ByVal StartPoint As Integer, ByVal LengthMax As Integer, ByVal MoveLeft As Boolean) As Integer

        Dim intLp As Integer = StartPoint

        If (MoveLeft) Then

            '   Left
            Do While (intLp >= 0)
                If (fncExListCheck(intLp, False) = "") Then
                    Return intLp
                End If
                intLp -= 1
            Loop

            '   Right
            ' The fallback starts again from StartPoint, as -1 would count as editable.
            intLp = StartPoint
            Do While (intLp <= LengthMax)
                If (fncExListCheck(intLp, False) = "") Then
                    Return intLp
                End If
                intLp += 1
            Loop

        Else

            '   Right
            Do While (intLp <= LengthMax)
                If (fncExListCheck(intLp, False) = "") Then
                    Return intLp
                End If
                intLp += 1
            Loop

            '   Left
            intLp = StartPoint
            Do While (intLp >= 0)
                If (fncExListCheck(intLp, False) = "") Then
                    Return intLp
                End If
                intLp -= 1
            Loop

        End If

        ' Reached only when both searches find nothing.
        Return -1

    End Function
    ''' <summary>
    ''' An empty postal code becomes three placeholders, a hyphen and four placeholders, matching
    ''' "fff-ffff"; any other text is returned as given.
    ''' </summary>
    Private Function fncPostDisp(ByVal PostNo As String) As String

        If (PostNo = "") Then
            fncPostDisp = Me.Formats.strNullChar
            fncPostDisp = fncPostDisp + Me.Formats.strNullChar
            fncPostDisp = fncPostDisp + Me.Formats.strNullChar
            fncPostDisp = fncPostDisp + "-"
            fncPostDisp = fncPostDisp + Me.Formats.strNullChar
            fncPostDisp = fncPostDisp + Me.Formats.strNullChar
            fncPostDisp = fncPostDisp + Me.Formats.strNullChar
            fncPostDisp = fncPostDisp + Me.Formats.strNullChar
        Else
            fncPostDisp = PostNo
        End If

    End Function
    ''' <summary>
    ''' Removes CutLength characters at the 0-based Start. A negative Start counts as 0, and a cut
    ''' that reaches past the end just truncates: "12345" with Start 2 and CutLength 1 gives "1245".
    ''' </summary>
    Private Function fncCenterCut(ByVal StringValue As String, ByVal Start As Integer, ByVal CutLength As Integer) As String

        Dim strReturnVal As String = StringValue
        Dim intLength As Integer = Len(StringValue)
        If (intLength = 0) Then Return strReturnVal

        Dim intCount As Integer = Start
        If (intCount < 0) Then intCount = 0
        strReturnVal = Left(StringValue, intCount)
        intLength -= (intCount + CutLength)
        If (intLength > 0) Then
            strReturnVal += Right(StringValue, intLength)
        End If

        Return strReturnVal

    End Function
    ''' <summary>
    ''' Writes the text and caret to the box, truncating the text to the box's MaxLength; a negative
    ''' start becomes 0.
    ''' </summary>
    Private Function fncTextSet(ByVal TextB As TextBox, ByVal TextString As String, ByVal Start As Integer, ByVal SelectLength As Integer) As Boolean

        Dim strString As String = TextString

        If (Len(strString) > TextB.MaxLength) Then
            strString = Left(strString, TextB.MaxLength)
        End If

        TextB.Text = strString
        If (Start < 0) Then
            TextB.SelectionStart = 0
        Else
            TextB.SelectionStart = Start
        End If
        TextB.SelectionLength = SelectLength

        Return True

    End Function
    ''' <summary>
    ''' Inserts InsertChar at Start, or replaces the character there when OverWrite is True: "00123"
    ''' at position 1 with "9" gives "090123" when inserting and "09123" when overwriting.
    ''' </summary>
    Private Function fncCharInsert(ByVal TextString As String, ByVal Start As Integer, ByVal InsertChar As String, ByVal OverWrite As Boolean) As String

        Dim intWriteLength As Integer
        Dim strText As String

        strText = Left(TextString, Start)
        strText = strText & InsertChar
        If (OverWrite) Then
            intWriteLength = Len(TextString) - Start - 1
        Else
            intWriteLength = Len(TextString) - Start
        End If
        ' At or past the end, overwriting appends, because the tail length stops at 0.
        If (intWriteLength < 0) Then
            intWriteLength = 0
        End If
        strText = strText & Right(TextString, intWriteLength)

        Return strText

    End Function
    ''' <summary>
    ''' True when the slot starts a field, that is, at index 0 or when its tag differs from the
    ''' previous slot's. In "y/m/d", slot 5 starts a field and slot 6 does not.
    ''' </summary>
    Private Function fncFieldTop(ByVal Index As Integer) As Boolean

        Dim bitReturnVal As Boolean = False

        Dim strFieldName1 As String = Me.Formats.strExList(Index)
        Dim strFieldName2 As String

        If (Index = 0) Then
            bitReturnVal = True
        Else
            strFieldName2 = Me.Formats.strExList(Index - 1)
            If (strFieldName1 = strFieldName2) Then
                bitReturnVal = False
            Else
                bitReturnVal = True
            End If
        End If

        Return bitReturnVal

    End Function

#End Region

End Class
