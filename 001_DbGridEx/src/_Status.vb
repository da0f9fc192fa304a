' Reads and changes the per-row change, edit and lock states kept in system columns of the shared
' GridTable. A row is addressed by record number, by the record cursor in insPub.Records, or by
' the grid's current cell. Every method refuses to act while insPub.ErrorNo holds an error, and a
' bad position stores the code returned by insMsg.MsgDisp into ErrorNo, so one failure blocks
' later calls until ErrorNo is reset. The edit-setting methods move a row forward through
' LineEditMode, and apart from Lock itself no method writes to a row whose LockField is Lock.
Option Strict On

Public Class _Status

    ''' <summary>
    ''' This field is replaced by the instance passed to New, so every read and write here goes to
    ''' the caller's shared PubClass.
    ''' </summary>
    Private insPub As New PubClass
    Private insMsg As New Message
    Public Sub New(SinsPub As PubClass)
        insPub = SinsPub
    End Sub

    '== Line Status ==
    Public Function Changed(RecordNo As Integer) As Boolean
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        ' A row counts as changed when its ChangeField, read as an integer, differs from
        ' DataStatus.RecordNonChanged. An out-of-range RecordNo, including a negative one, returns
        ' False with ErrorNo set, so only ErrorNo tells that case apart from an unchanged row.
        If 0 <= RecordNo And RecordNo < insPub.DataSets.GridTable.Rows.Count Then
            If DataStatus.RecordNonChanged = CInt(insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.ChangeField)) Then
                Changed = False
            Else
                Changed = True
            End If
        Else
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, "Status.Changed", "", RecordNo)
            Return False
        End If
        Return Changed

    End Function
    ''' <summary>
    ''' Applies the same test as Changed to the record under insPub.Records. BOF, EOF and an
    ''' out-of-range DataSetRecNo each set their own error code and return False.
    ''' </summary>
    Public Function CurrentChanged() As Boolean
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        Dim RecordNo As Integer
        Dim Mode As LineEditMode = LineEditMode.Unknown
        Dim ChangedStatus As Boolean
        ChangedStatus = False
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        If insPub.Records.DataSetBOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_BOF, "Status.CurrentChanged", "", 0)
            Return ChangedStatus
        End If
        If insPub.Records.DataSetEOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_EOF, "Status.CurrentChanged", "", 0)
            Return ChangedStatus
        End If
        RecordNo = insPub.Records.DataSetRecNo
        If RecordNo < 0 Or insPub.DataSets.GridTable.Rows.Count <= RecordNo Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, "Status.CurrentChanged", "", RecordNo)
            Return ChangedStatus
        Else
            If DataStatus.RecordNonChanged = CInt(insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.ChangeField)) Then
                ChangedStatus = False
            Else
                ChangedStatus = True
            End If
        End If
        Return ChangedStatus
    End Function

    ''' <summary>
    ''' Marks the grid's current row for deletion. Edited and NoEdit become Deleted, NewLine and
    ''' NewEdit become DeletedNewLine so the new-row origin stays recorded, and rows already deleted
    ''' stay as they are. It returns False only for a pending error, an empty grid or a locked row,
    ''' so True does not mean the state changed.
    ''' </summary>
    Public Function CurrentGridDelete() As Boolean
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        If insPub.Controls.DGV.RowCount <= 0 Then
            Return False
        End If
        Dim RecordNo As Integer
        Dim EditStatus As LineEditMode
        ' Grid row order and record order are kept apart by this mapping, so the current cell's
        ' row is converted to its GridTable record before any column is read.
        RecordNo = insPub.fncGridLineToRecordLine(insPub.Controls.DGV.CurrentCell.RowIndex)
        If CInt(insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.LockField)) = LineLockMode.Lock Then
            Return False
        End If
        EditStatus = CType(insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.EditField), LineEditMode)
        Select Case EditStatus
            Case LineEditMode.Deleted
            Case LineEditMode.DeletedNewLine
            Case LineEditMode.Edited
                insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.EditField) = LineEditMode.Deleted
            Case LineEditMode.NewEdit
                insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.EditField) = LineEditMode.DeletedNewLine
            Case LineEditMode.NewLine
                insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.EditField) = LineEditMode.DeletedNewLine
            Case LineEditMode.NoEdit
                insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.EditField) = LineEditMode.Deleted
        End Select
        Return True

    End Function
    ''' <summary>
    ''' Marks the grid's current row as edited: NewLine becomes NewEdit, NoEdit becomes Edited, and
    ''' every other state, Unknown included, is left alone. It returns False in the same cases as
    ''' CurrentGridDelete.
    ''' </summary>
    Public Function CurrentGridEditSet() As Boolean
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        If insPub.Controls.DGV.RowCount <= 0 Then
            Return False
        End If
        Dim RecordNo As Integer
        Dim EditStatus As LineEditMode
        RecordNo = insPub.fncGridLineToRecordLine(insPub.Controls.DGV.CurrentCell.RowIndex)
        If CInt(insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.LockField)) = LineLockMode.Lock Then
            Return False
        End If
        EditStatus = CType(insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.EditField), LineEditMode)
        Select Case EditStatus
            Case LineEditMode.NewLine
                insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.EditField) = LineEditMode.NewEdit
            Case LineEditMode.NoEdit
                insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.EditField) = LineEditMode.Edited
        End Select
        Return True

    End Function
    ''' <summary>
    ''' Record-cursor version of CurrentGridEditSet that also turns Unknown into Edited and returns
    ''' the resulting state. A locked row returns Unknown without reading EditField, so Unknown here
    ''' can mean locked, out of range or blocked by a pending error.
    ''' </summary>
    Public Function CurrentRecordEditSet() As LineEditMode
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return LineEditMode.Unknown
        End If
        Dim RecordNo As Integer
        Dim EditStatus As LineEditMode = LineEditMode.Unknown
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        If insPub.Records.DataSetBOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_BOF, "Status.CurrentRecordEditSet", "", 0)
            Return EditStatus
        End If
        If insPub.Records.DataSetEOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_EOF, "Status.CurrentRecordEditSet", "", 0)
            Return EditStatus
        End If
        RecordNo = insPub.Records.DataSetRecNo
        If RecordNo < 0 Or insPub.DataSets.GridTable.Rows.Count <= RecordNo Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, "Status.CurrentRecordEditSet", "", RecordNo)
            Return EditStatus
        Else
            If CInt(insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.LockField)) = LineLockMode.Lock Then
                Return EditStatus
            End If
            EditStatus = CType(insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.EditField), LineEditMode)
            Select Case EditStatus
                Case LineEditMode.Deleted
                Case LineEditMode.DeletedNewLine
                Case LineEditMode.Edited
                Case LineEditMode.NewEdit
                Case LineEditMode.NewLine
                    insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.EditField) = LineEditMode.NewEdit
                    EditStatus = LineEditMode.NewEdit
                Case LineEditMode.NoEdit
                    insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.EditField) = LineEditMode.Edited
                    EditStatus = LineEditMode.Edited
                Case LineEditMode.Unknown
                    insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.EditField) = LineEditMode.Edited
                    EditStatus = LineEditMode.Edited
            End Select
        End If
        Return EditStatus

    End Function
    ''' <summary>
    ''' Reads the current record's edit state and, when Status is given, overwrites it with no
    ''' transition rules. The returned value is the state read before any write, and NoSet marks a
    ''' read-only call.
    ''' </summary>
    Public Function CurrentValue(Optional Status As LineEditMode = LineEditMode.NoSet) As LineEditMode
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return LineEditMode.Unknown
        End If
        Dim RecordNo As Integer
        Dim EditStatus As LineEditMode = LineEditMode.Unknown
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        If insPub.Records.DataSetBOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_BOF, "Status.CurrentValue", "", 0)
            Return EditStatus
        End If
        If insPub.Records.DataSetEOF Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_EOF, "Status.CurrentValue", "", 0)
            Return EditStatus
        End If
        RecordNo = insPub.Records.DataSetRecNo
        If RecordNo < 0 Or insPub.DataSets.GridTable.Rows.Count <= RecordNo Then
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, "Status.CurrentValue", "", RecordNo)
            Return EditStatus
        Else
            EditStatus = CType(insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.EditField), LineEditMode)
        End If
        ' Unlike CurrentRecordEditSet, a locked row still reports its stored state here, and only
        ' the write is skipped.
        If Status <> LineEditMode.NoSet Then
            If CInt(insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.LockField)) = LineLockMode.Lock Then
                Return EditStatus
            End If
            insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.EditField) = Status
        End If
        Return EditStatus

    End Function
    ''' <summary>
    ''' Uses the same transitions and return values as CurrentRecordEditSet, but addressed by
    ''' RecordNo instead of the record cursor. For example, EditSet(4) on a NoEdit row stores Edited
    ''' and returns Edited, and a second call leaves Edited and again returns Edited.
    ''' </summary>
    Public Function EditSet(RecordNo As Integer) As LineEditMode
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return LineEditMode.Unknown
        End If
        Dim EditStatus As LineEditMode = LineEditMode.Unknown
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        If 0 <= RecordNo And RecordNo < insPub.DataSets.GridTable.Rows.Count Then
            If CInt(insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.LockField)) = LineLockMode.Lock Then
                Return EditStatus
            End If
            EditStatus = CType(insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.EditField), LineEditMode)
            Select Case EditStatus
                Case LineEditMode.Deleted
                Case LineEditMode.DeletedNewLine
                Case LineEditMode.Edited
                Case LineEditMode.NewEdit
                Case LineEditMode.NewLine
                    insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.EditField) = LineEditMode.NewEdit
                    EditStatus = LineEditMode.NewEdit
                Case LineEditMode.NoEdit
                    insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.EditField) = LineEditMode.Edited
                    EditStatus = LineEditMode.Edited
                Case LineEditMode.Unknown
                    insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.EditField) = LineEditMode.Edited
                    EditStatus = LineEditMode.Edited
            End Select
        Else
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, "Status.EditSet", "", RecordNo)
            Return LineEditMode.Unknown
        End If
        Return EditStatus

    End Function
    ''' <summary>
    ''' Returns the lock state from before any change, True for any LockField value other than
    ''' NoLock. Lock(2, True) on an unlocked row returns False, stores Lock and makes that row's
    ''' EditMode cells read-only. A later Lock(2, False) returns True and makes those cells editable
    ''' again.
    ''' </summary>
    Public Function Lock(RecordNo As Integer, Optional LockMode As Boolean? = Nothing) As Boolean
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return False
        End If
        Dim LockStatus As Boolean
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        If 0 <= RecordNo And RecordNo < insPub.DataSets.GridTable.Rows.Count Then
            If LineLockMode.NoLock = CInt(insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.LockField)) Then
                LockStatus = False
            Else
                LockStatus = True
            End If
        Else
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, "Status.Lock", "", RecordNo)
            Return False
        End If
        ' Lock(n) without a second argument only reads the lock of row n.
        If Not IsNothing(LockMode) Then
            insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.LockField) = IIf(LockMode.Value, LineLockMode.Lock, LineLockMode.NoLock)
            Dim GridLineNo As Integer
            GridLineNo = insPub.fncRecordLineToGridLine(RecordNo)
            ' A negative grid line means the record has no row in the grid, so only the stored
            ' lock changes. Otherwise only the columns whose EditType is EditMode get their
            ' ReadOnly flag set, which keeps the display in step with LockField.
            If 0 <= GridLineNo Then
                Dim i As Integer
                Dim ColumnName As String
                For i = 0 To insPub.Systems.ColumnCount - 1
                    If insPub.Columns(i).EditType = CellEdit.EditMode Then
                        ColumnName = insPub.Columns(i).Name
                        insPub.Controls.DGV.Item(ColumnName, GridLineNo).[ReadOnly] = LockMode.Value
                    End If
                Next i
            End If
        End If
        Return LockStatus

    End Function
    ''' <summary>
    ''' Record-number version of CurrentValue: it returns the stored state and writes Status as
    ''' given when Status is not NoSet and the row is unlocked. Value(3, LineEditMode.Edited) on a
    ''' NewLine row returns NewLine and leaves Edited stored.
    ''' </summary>
    Public Function Value(RecordNo As Integer, Optional Status As LineEditMode = LineEditMode.NoSet) As LineEditMode
        If insPub.ErrorNo <> Message.ErrorCodes.No_Error Then
            Return LineEditMode.Unknown
        End If
        Dim EditStatus As LineEditMode = LineEditMode.Unknown
        insPub.ErrorNo = Message.ErrorCodes.No_Error
        If 0 <= RecordNo And RecordNo < insPub.DataSets.GridTable.Rows.Count Then
            EditStatus = CType(insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.EditField), LineEditMode)
            If CInt(insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.LockField)) = LineLockMode.Lock Then
                Return EditStatus
            End If
            If Status <> LineEditMode.NoSet Then
                insPub.DataSets.GridTable.Rows(RecordNo).Item(insPub.Systems.EditField) = Status
            End If
        Else
            insPub.ErrorNo = insMsg.MsgDisp(Message.ErrorCodes.Record_RangeOver, "Status.Value", "", RecordNo)
            EditStatus = LineEditMode.Unknown
        End If
        Return EditStatus

    End Function

End Class
