''' <summary>
''' Turns the component's error codes into Japanese text and shows it in a critical message box.
''' MsgDisp puts the module name, an optional column name and an optional row number ahead of the
''' text, then returns the code it was given. ErrMsgDisp shows a free-form message with a number
''' instead.
''' </summary>
Public Class Message

    ''' <summary>
    ''' Values are grouped by area through the thousands digit, so a new code should go in its
    ''' area's range.
    ''' </summary>
    Public Enum ErrorCodes
        No_Error = 0               '正常時

        Main_NotInit = 1           'Init(初期化)されていない
        Main_NoColumn = 2          'カラムが登録されていません

        Record_RangeOver = 1001    'レコードインデックス範囲オーバー。
        Record_EOF = 1002          'EOF状態でレコードにアクセスしようとした
        Record_BOF = 1003          'BOF状態でレコードにアクセスしようとした
        Record_EofMove = 1011      'レコードのEOFより先に移動しようとした
        Record_BofMove = 1012      'レコードのBOFより前に移動しようとした

        Grid_RangeOver = 3001      'グリッド行範囲オーバーして呼び出された
        Grid_NotCreateGrid = 3002  'グリッドが生成されていない

        Column_NameError = 4001     'カラム名の指定が異常です
        Column_NameDuplicat = 4002  'カラム名が重複しています

        Combo_NotDropDown = 5001    '対象となるカラムがコンボボックスのカラムではない

        Design_LineRangeOver = 6001 '範囲外の行番号が指定されました

        CodeFind_NotClear = 7001    'CodeFindモジュールのクリアがされていません

        System_Error = 9999
    End Enum

    ''' <summary>
    ''' Because ErrorNo is returned unchanged, a caller can write Return MsgDisp(...) and report the
    ''' error in one step; No_Error shows nothing.
    ''' </summary>
    Public Function MsgDisp(ByVal ErrorNo As ErrorCodes, ByVal FunctionName As String, _
                            Optional ByVal ColumnName As String = "", Optional ByVal RecordNo As Integer? = Nothing) As ErrorCodes
        Dim buf As String = ""
        Dim tmp As String
        ' System_Error has no case here, so buf stays empty and its box shows only the header
        ' lines.
        Select Case ErrorNo
            Case ErrorCodes.Main_NotInit
                buf = "初期化ができていません"
            Case ErrorCodes.Main_NoColumn
                buf = "カラムが登録されていません"

            Case ErrorCodes.Record_RangeOver
                buf = "レコードの範囲外が指定されました"
            Case ErrorCodes.Record_EOF
                buf = "ＥＯＦ状態でレコードにアクセスしようとしました"
            Case ErrorCodes.Record_BOF
                buf = "ＢＯＦ状態でレコードにアクセスしようとしました"
            Case ErrorCodes.Record_EofMove
                buf = "レコードのＥＯＦ以降に移動しようとしました"
            Case ErrorCodes.Record_BofMove
                buf = "レコードのＢＯＦより前に移動しようとしました"

            Case ErrorCodes.Grid_RangeOver
                buf = "グリッド行の範囲外が指定されました"
            Case ErrorCodes.Grid_NotCreateGrid
                buf = "グリッドが未作成です"

            Case ErrorCodes.Column_NameError
                buf = "カラム名の指定が異常です"
            Case ErrorCodes.Column_NameDuplicat
                buf = "カラム名が重複しています"

            Case ErrorCodes.Combo_NotDropDown
                buf = "DropDown/DropDownList以外のカラムです"

            Case ErrorCodes.Design_LineRangeOver
                buf = "範囲外の行番号が指定されました"

            Case ErrorCodes.CodeFind_NotClear
                buf = "CodeFindモジュールの初期化ができていません"

        End Select

        If (ErrorNo <> ErrorCodes.No_Error) Then
            ' Each header item ends with CRLF, so the box reads module name, then column name,
            ' then row number, then the message.
            tmp = "モジュール名＝" & FunctionName & vbCrLf
            If (ColumnName <> "") Then
                tmp = tmp & "カラム名＝" & ColumnName & vbCrLf
            End If
            ' A call without RecordNo leaves out the row line.
            If (IsNothing(RecordNo) = False) Then
                ' Str puts a space before a non-negative number, so row 5 shows as 行番号＝ 5.
                tmp = tmp & "行番号＝" & Str(RecordNo) & vbCrLf
            End If
            buf = tmp & buf
            MsgBox(buf, MsgBoxStyle.Critical, "DbGridEx エラー")

        End If

        Return ErrorNo
    End Function

    ''' <summary>
    ''' Always returns True. Str gives the same leading space here, so code 42 shows as "Error No =
    ''' 42". The module line is left out when FunctionName is empty.
    ''' </summary>
    Public Function ErrMsgDisp(ByVal ErrMsg As String, ByVal ErrCode As Integer, ByVal FunctionName As String) As Boolean
        Dim Disp As String

        Disp = "Error No = " & Str(ErrCode) & vbCrLf
        Disp = Disp & ErrMsg & vbCrLf
        If (FunctionName <> "") Then
            Disp = Disp & "モジュール名＝" & FunctionName
        End If
        MsgBox(Disp, MsgBoxStyle.Critical, "DbGridEx 実行時エラー")
        Return True
    End Function
End Class
