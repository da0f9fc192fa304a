''' <summary>
''' Sets up a grid control that lists school courses and drives it from three buttons. The Load
''' handler sizes the control, defines six keyed columns with their editor type, input mode and
''' alignment, and builds the grid with CreateGrid. Only after that does it fill the drop-down lists
''' for grade and subject. Button1 replaces the records with eleven first-year courses, Button2
''' walks the records and prints their values to the debug output, and Button3 walks them again and
''' prints whether each one changed. Both walks use the control's shared record cursor, so each sets
''' the AllLine status filter and calls MoveFirst before reading.
''' </summary>
Public Class Form1

    ''' <summary>
    ''' Order matters here: Init runs before any setting so that its reset does not undo them, and
    ''' every column must be added before CreateGrid builds the grid.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        DbGridEx1.Init(Me)                          'コントロールを初期属性に戻し、DbAccessを取り込み

        DbGridEx1.Magnification = 1.25              '文字倍率
        DbGridEx1.Left = 40                        'コントロールサイズ
        DbGridEx1.Top = 32
        DbGridEx1.Width = 580
        DbGridEx1.Height = 400

        '**************************************************************************************************************************
        'グリッドカラム項目を追加する
        '**************************************************************************************************************************
        DbGridEx1.Grid.LineMax = 2                  '統合行指定()

        '          項目KEY Caption         項目サイズ(ドット軸) 項目サイズ(文字軸) 項目属性

        With DbGridEx1.Grid.Column
            ' Each column follows the same pattern: Add takes a key, a caption, a type, a dot
            ' width, a character width (per the header note above) and an edit mode, and then
            ' EditMode, IME and CellPosition are called with the same key. The key string is what
            ' the later Sort, Combo and Record calls use, so renaming a column here means renaming
            ' it everywhere in this form.
            .Add("gakunen", "学年", DbGridEx.ColumnType.DropDownList, 70, 10, DbGridEx.CellEdit.EditMode)
            .EditMode("gakunen", DbGridEx.CellEdit.EditMode)
            ' The drop-down columns turn IME off, the free-text columns kamoku and memo use
            ' Hiragana, and the number and check-box columns use Numeric.
            .IME("gakunen", DbGridEx.IMEtype.IMEoff)
            .CellPosition("gakunen", DbGridEx.DispPosition.MidLeft)
            .Add("kyouka", "教科", DbGridEx.ColumnType.DropDownList, 80, 10, DbGridEx.CellEdit.EditMode)
            .EditMode("kyouka", DbGridEx.CellEdit.EditMode)
            .IME("kyouka", DbGridEx.IMEtype.IMEoff)
            .CellPosition("kyouka", DbGridEx.DispPosition.MidLeft)
            .Add("kamoku", "科目", DbGridEx.ColumnType.StringType, 150, 20, DbGridEx.CellEdit.EditMode)
            .EditMode("kamoku", DbGridEx.CellEdit.EditMode)
            .IME("kamoku", DbGridEx.IMEtype.Hiragana)
            .CellPosition("kamoku", DbGridEx.DispPosition.MidLeft)
            .Add("tani", "単位", DbGridEx.ColumnType.LongType, 60, 10, DbGridEx.CellEdit.EditMode)
            .EditMode("tani", DbGridEx.CellEdit.EditMode)
            .IME("tani", DbGridEx.IMEtype.Numeric)
            .CellPosition("tani", DbGridEx.DispPosition.MidCenter)
            ' Only tani, sentaku and memo call Line with 1, 1, once on the column and once on the
            ' header. The header call sits in a nested With, so the .Add after End With goes back
            ' to the outer Column target.
            .Line("tani", 1, 1)
            With DbGridEx1.Grid.Header
                .Line("tani", 1, 1)
            End With
            .Add("sentaku", "選択", DbGridEx.ColumnType.CheckBoxType, 60, 10, DbGridEx.CellEdit.EditMode)
            .EditMode("sentaku", DbGridEx.CellEdit.EditMode)
            .IME("sentaku", DbGridEx.IMEtype.Numeric)
            .CellPosition("sentaku", DbGridEx.DispPosition.MidCenter)
            .Line("sentaku", 1, 1)
            With DbGridEx1.Grid.Header
                .Line("sentaku", 1, 1)
            End With
            .Add("memo", "備考", DbGridEx.ColumnType.StringType, 180, 10, DbGridEx.CellEdit.EditMode)
            .EditMode("memo", DbGridEx.CellEdit.EditMode)
            .IME("memo", DbGridEx.IMEtype.Hiragana)
            .CellPosition("memo", DbGridEx.DispPosition.MidLeft)
            .Line("memo", 1, 1)
            With DbGridEx1.Grid.Header
                .Line("memo", 1, 1)
            End With
            ' Button1 stores only 0 and 1 in sentaku, the same two numbers passed here.
            .CheckOn("sentaku", 1, 0)
        End With 'グリッドサイズに合わせてコントロールサイズが自動調節
        ' Runs after the last column is added; the Combo lists below are filled only after the
        ' grid exists.
        DbGridEx1.CreateGrid()

        '**************************************************************************************************************************
        'リスト初期値等設定
        '**************************************************************************************************************************
        DbGridEx1.Grid.Sort = "gakunen , kyouka"    '比較項目を指定

        DbGridEx1.Grid.Column.Combo.ItemClear("gakunen")
        ' ItemADD takes the column key, the stored value, the shown text and a fourth number;
        ' every grade entry passes 0 there.
        DbGridEx1.Grid.Column.Combo.ItemADD("gakunen", 1, "１年", 0)
        DbGridEx1.Grid.Column.Combo.ItemADD("gakunen", 2, "２年", 0)
        DbGridEx1.Grid.Column.Combo.ItemADD("gakunen", 3, "３年", 0)

        DbGridEx1.Grid.Column.Combo.ItemClear("kyouka")
        ' The subject list holds 23 entries in three groups whose fourth argument is 1, 2 or 3,
        ' the same numbers used as grade values. Values 1 to 7 repeat across groups with different
        ' texts, for example value 5 is 英語 in group 1 but 外国語 in groups 2 and 3, so a value alone
        ' does not pick one text.
        DbGridEx1.Grid.Column.Combo.ItemADD("kyouka", 1, "国語", 1)
        DbGridEx1.Grid.Column.Combo.ItemADD("kyouka", 2, "数学", 1)
        DbGridEx1.Grid.Column.Combo.ItemADD("kyouka", 3, "理科", 1)
        DbGridEx1.Grid.Column.Combo.ItemADD("kyouka", 4, "社会", 1)
        DbGridEx1.Grid.Column.Combo.ItemADD("kyouka", 5, "英語", 1)
        DbGridEx1.Grid.Column.Combo.ItemADD("kyouka", 6, "体育", 1)
        DbGridEx1.Grid.Column.Combo.ItemADD("kyouka", 7, "芸術", 1)
        DbGridEx1.Grid.Column.Combo.ItemADD("kyouka", 8, "家庭科", 1)
        DbGridEx1.Grid.Column.Combo.ItemADD("kyouka", 9, "情報処理", 1)
        ' Group 2 stops at value 7, as does group 3, so values 8 and 9 exist only in group 1.
        DbGridEx1.Grid.Column.Combo.ItemADD("kyouka", 1, "国語", 2)
        DbGridEx1.Grid.Column.Combo.ItemADD("kyouka", 2, "数学", 2)
        DbGridEx1.Grid.Column.Combo.ItemADD("kyouka", 3, "理科", 2)
        DbGridEx1.Grid.Column.Combo.ItemADD("kyouka", 4, "社会", 2)
        DbGridEx1.Grid.Column.Combo.ItemADD("kyouka", 5, "外国語", 2)
        DbGridEx1.Grid.Column.Combo.ItemADD("kyouka", 6, "体育", 2)
        DbGridEx1.Grid.Column.Combo.ItemADD("kyouka", 7, "専門２年", 2)
        DbGridEx1.Grid.Column.Combo.ItemADD("kyouka", 1, "国語", 3)
        DbGridEx1.Grid.Column.Combo.ItemADD("kyouka", 2, "数学", 3)
        DbGridEx1.Grid.Column.Combo.ItemADD("kyouka", 3, "理科", 3)
        DbGridEx1.Grid.Column.Combo.ItemADD("kyouka", 4, "社会", 3)
        DbGridEx1.Grid.Column.Combo.ItemADD("kyouka", 5, "外国語", 3)
        DbGridEx1.Grid.Column.Combo.ItemADD("kyouka", 6, "体育", 3)
        DbGridEx1.Grid.Column.Combo.ItemADD("kyouka", 7, "専門３年", 3)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Clear runs before any AddNew, so each click starts from an emptied record set rather
        ' than adding to earlier rows.
        DbGridEx1.Record.Clear()


        ' Each row follows AddNew, then AddData per column, then AddUpdate with NewLine, and
        ' AddFilter comes right after the gakunen and kyouka data. Gakunen filter 0 and kyouka
        ' filter 1 match the fourth ItemADD argument of the grade list and of the first subject
        ' group. No row sets memo.
        DbGridEx1.Record.AddNew()
        DbGridEx1.Record.AddData("gakunen", 1)
        DbGridEx1.Record.AddFilter("gakunen", 0)
        DbGridEx1.Record.AddData("kyouka", 1)
        DbGridEx1.Record.AddFilter("kyouka", 1)
        DbGridEx1.Record.AddData("kamoku", "現代文")
        DbGridEx1.Record.AddData("tani", 5)
        DbGridEx1.Record.AddData("sentaku", 0)
        DbGridEx1.Record.AddUpdate(DbGridEx.LineEditMode.NewLine)

        DbGridEx1.Record.AddNew()
        DbGridEx1.Record.AddData("gakunen", 1)
        DbGridEx1.Record.AddFilter("gakunen", 0)
        DbGridEx1.Record.AddData("kyouka", 2)
        DbGridEx1.Record.AddFilter("kyouka", 1)
        DbGridEx1.Record.AddData("kamoku", "数学Ⅰ")
        DbGridEx1.Record.AddData("tani", 4)
        DbGridEx1.Record.AddData("sentaku", 0)
        DbGridEx1.Record.AddUpdate(DbGridEx.LineEditMode.NewLine)

        DbGridEx1.Record.AddNew()
        DbGridEx1.Record.AddData("gakunen", 1)
        DbGridEx1.Record.AddFilter("gakunen", 0)
        DbGridEx1.Record.AddData("kyouka", 3)
        DbGridEx1.Record.AddFilter("kyouka", 1)
        DbGridEx1.Record.AddData("kamoku", "化学")
        DbGridEx1.Record.AddData("tani", 3)
        DbGridEx1.Record.AddData("sentaku", 0)
        DbGridEx1.Record.AddUpdate(DbGridEx.LineEditMode.NewLine)

        DbGridEx1.Record.AddNew()
        DbGridEx1.Record.AddData("gakunen", 1)
        DbGridEx1.Record.AddFilter("gakunen", 0)
        DbGridEx1.Record.AddData("kyouka", 4)
        DbGridEx1.Record.AddFilter("kyouka", 1)
        DbGridEx1.Record.AddData("kamoku", "地理")
        DbGridEx1.Record.AddData("tani", 3)
        DbGridEx1.Record.AddData("sentaku", 0)
        DbGridEx1.Record.AddUpdate(DbGridEx.LineEditMode.NewLine)

        DbGridEx1.Record.AddNew()
        DbGridEx1.Record.AddData("gakunen", 1)
        DbGridEx1.Record.AddFilter("gakunen", 0)
        DbGridEx1.Record.AddData("kyouka", 5)
        DbGridEx1.Record.AddFilter("kyouka", 1)
        DbGridEx1.Record.AddData("kamoku", "英語Ⅰ")
        DbGridEx1.Record.AddData("tani", 4)
        DbGridEx1.Record.AddData("sentaku", 0)
        DbGridEx1.Record.AddUpdate(DbGridEx.LineEditMode.NewLine)

        DbGridEx1.Record.AddNew()
        DbGridEx1.Record.AddData("gakunen", 1)
        DbGridEx1.Record.AddFilter("gakunen", 0)
        DbGridEx1.Record.AddData("kyouka", 6)
        DbGridEx1.Record.AddFilter("kyouka", 1)
        DbGridEx1.Record.AddData("kamoku", "体育")
        DbGridEx1.Record.AddData("tani", 3)
        DbGridEx1.Record.AddData("sentaku", 0)
        DbGridEx1.Record.AddUpdate(DbGridEx.LineEditMode.NewLine)

        ' This row and the next two share kyouka 7 and are the only rows with sentaku 1.
        DbGridEx1.Record.AddNew()
        DbGridEx1.Record.AddData("gakunen", 1)
        DbGridEx1.Record.AddFilter("gakunen", 0)
        DbGridEx1.Record.AddData("kyouka", 7)
        DbGridEx1.Record.AddFilter("kyouka", 1)
        DbGridEx1.Record.AddData("kamoku", "書道")
        DbGridEx1.Record.AddData("tani", 2)
        DbGridEx1.Record.AddData("sentaku", 1)
        DbGridEx1.Record.AddUpdate(DbGridEx.LineEditMode.NewLine)

        DbGridEx1.Record.AddNew()
        DbGridEx1.Record.AddData("gakunen", 1)
        DbGridEx1.Record.AddFilter("gakunen", 0)
        DbGridEx1.Record.AddData("kyouka", 7)
        DbGridEx1.Record.AddFilter("kyouka", 1)
        DbGridEx1.Record.AddData("kamoku", "音楽")
        DbGridEx1.Record.AddData("tani", 2)
        DbGridEx1.Record.AddData("sentaku", 1)
        DbGridEx1.Record.AddUpdate(DbGridEx.LineEditMode.NewLine)

        DbGridEx1.Record.AddNew()
        DbGridEx1.Record.AddData("gakunen", 1)
        DbGridEx1.Record.AddFilter("gakunen", 0)
        DbGridEx1.Record.AddData("kyouka", 7)
        DbGridEx1.Record.AddFilter("kyouka", 1)
        DbGridEx1.Record.AddData("kamoku", "美術")
        DbGridEx1.Record.AddData("tani", 2)
        DbGridEx1.Record.AddData("sentaku", 1)
        DbGridEx1.Record.AddUpdate(DbGridEx.LineEditMode.NewLine)

        DbGridEx1.Record.AddNew()
        DbGridEx1.Record.AddData("gakunen", 1)
        DbGridEx1.Record.AddFilter("gakunen", 0)
        DbGridEx1.Record.AddData("kyouka", 8)
        DbGridEx1.Record.AddFilter("kyouka", 1)
        DbGridEx1.Record.AddData("kamoku", "基礎家庭科")
        DbGridEx1.Record.AddData("tani", 2)
        DbGridEx1.Record.AddData("sentaku", 0)
        DbGridEx1.Record.AddUpdate(DbGridEx.LineEditMode.NewLine)

        DbGridEx1.Record.AddNew()
        DbGridEx1.Record.AddData("gakunen", 1)
        DbGridEx1.Record.AddFilter("gakunen", 0)
        DbGridEx1.Record.AddData("kyouka", 9)
        DbGridEx1.Record.AddFilter("kyouka", 1)
        DbGridEx1.Record.AddData("kamoku", "基礎コンピューター")
        DbGridEx1.Record.AddData("tani", 3)
        DbGridEx1.Record.AddData("sentaku", 0)
        DbGridEx1.Record.AddUpdate(DbGridEx.LineEditMode.NewLine)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' With no records it returns at once, so not even the count line is printed.
        If DbGridEx1.Record.Count = 0 Then Exit Sub
        Debug.Print("レコード行数 =" & Str(DbGridEx1.Record.Count))
        ' Both the filter and MoveFirst come before the loop, so each click restarts the walk from
        ' the first record.
        DbGridEx1.Record.StatusFilter(DbGridEx.LineStatus.AllLine)

        DbGridEx1.Record.MoveFirst()
        While DbGridEx1.Record.EOF = False
            ' Str needs a numeric value, so it wraps gakunen, kyouka, tani and sentaku, while the
            ' string column kamoku is concatenated directly. Str also adds a leading space to
            ' non-negative numbers, so a tani of 5 prints as "単位 = 5". memo is never printed.
            Debug.Print("学年 =" & Str(DbGridEx1.Record.CurrentValue("gakunen", Nothing, False)))
            Debug.Print("教科 =" & Str(DbGridEx1.Record.CurrentValue("kyouka", Nothing, False)))
            Debug.Print("科目 =" & DbGridEx1.Record.CurrentValue("kamoku", Nothing, False))
            Debug.Print("単位 =" & Str(DbGridEx1.Record.CurrentValue("tani", Nothing, False)))
            Debug.Print("選択 =" & Str(DbGridEx1.Record.CurrentValue("sentaku", Nothing, False)))
            ' MoveNext is the only call in the loop that advances the cursor; without it EOF stays
            ' False and the loop never ends.
            DbGridEx1.Record.MoveNext()
        End While
    End Sub

    ''' <summary>
    ''' Walks the same records as Button2 but, unlike it, has no early exit on a zero count. It
    ''' reads DbGridEx1.Status instead of field values and prints one line per record.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        DbGridEx1.Record.StatusFilter(DbGridEx.LineStatus.AllLine)
        DbGridEx1.Record.MoveFirst()
        While DbGridEx1.Record.EOF = False
            ' The result comes from Status.CurrentChanged, while the cursor being moved is on
            ' Record.
            If DbGridEx1.Status.CurrentChanged() = True Then
                Debug.Print("Changed")
            Else
                Debug.Print("No Chang")
            End If
            DbGridEx1.Record.MoveNext()
        End While
    End Sub
End Class
