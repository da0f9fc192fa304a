''' <summary>
''' Maps field names to integer indexes, matching names after trimming and upper-casing. FieldLoad
''' appends name and index pairs, FieldLoadEnd packs all loaded names into one delimited string with
''' a per-character index table, and FieldScan then finds a name with a single IndexOf. Before
''' FieldLoadEnd succeeds, or after Clear, FieldScan searches the loaded list one entry at a time
''' instead.
''' </summary>
Public Class FieldControlClass
    Dim Init As Boolean
    Dim FieldList() As String '// Field : Name
    Dim IndexList() As Integer '// Field : Index
    Dim FieldCount As Integer
    Dim FieldDimMax As Integer

    Dim ScanIndex() As Integer '// Scan : Index
    Dim ScanCount As Integer
    Dim ScanDimMax As Integer

    Dim strFields As String
    Public Sub New()
        Init = False
        FieldDimMax = 10
        FieldCount = 0
        ReDim FieldList(FieldDimMax)
        ReDim IndexList(FieldDimMax)
    End Sub
    Public Function Clear() As Boolean
        Init = False
        FieldDimMax = 10
        FieldCount = 0
        ReDim FieldList(FieldDimMax)
        ReDim IndexList(FieldDimMax)
        Return True
    End Function
    Public Function FieldLoad(FieldName As String, IndexNo As Integer) As Boolean

        ' Each array has FieldDimMax + 1 slots, and its size doubles when the count reaches
        ' FieldDimMax, so 10 becomes 20, then 40.
        If FieldCount >= FieldDimMax Then
            FieldDimMax = FieldDimMax * 2
            ReDim Preserve FieldList(FieldDimMax)
            ReDim Preserve IndexList(FieldDimMax)
        End If
        FieldList(FieldCount) = UCase(Trim(FieldName))
        IndexList(FieldCount) = IndexNo
        FieldCount = FieldCount + 1
        Return True
    End Function
    Public Function FieldLoadEnd() As Boolean
        Dim i As Integer
        Dim wk As String
        Dim wkLen As Integer
        Dim j As Integer

        ' The leading space puts every match at position 1 or later, so FieldScan can treat 0 < i
        ' as found. ScanIndex(i) holds the field index for character i of strFields, or -1 for a
        ' separator. With A->3 and BC->7, strFields is " #'A'# , #'BC'# , ", positions 1-5 hold 3
        ' and 9-14 hold 7.
        strFields = " "
        ScanDimMax = 100
        ScanCount = 1
        ReDim ScanIndex(ScanDimMax)
        ScanIndex(0) = -1
        On Error GoTo L0
        For i = 0 To FieldCount - 1
            wk = "#'" & FieldList(i) & "'#"
            wkLen = Len(wk)
            If ScanDimMax <= ScanCount + wkLen Then
                ScanDimMax = ScanDimMax * 2
                ReDim Preserve ScanIndex(ScanDimMax)
            End If
            strFields = strFields & wk
            For j = 0 To wkLen - 1
                ScanIndex(ScanCount) = IndexList(i)
                ScanCount = ScanCount + 1
            Next
            If ScanDimMax <= ScanCount + 3 Then
                ScanDimMax = ScanDimMax * 2
                ReDim Preserve ScanIndex(ScanDimMax)
            End If
            strFields = strFields & " , "
            ScanIndex(ScanCount) = -1
            ScanCount = ScanCount + 1
            ScanIndex(ScanCount) = -1
            ScanCount = ScanCount + 1
            ScanIndex(ScanCount) = -1
            ScanCount = ScanCount + 1
        Next
        Init = True
        Return True
' This is reached only through On Error, because the success path returns first. Init is not set
' here.
L0:
        MsgBox(Err.Description, MsgBoxStyle.Critical, "FieldLoadEndError")
        On Error GoTo 0
        Err.Clear()
        Return False
    End Function
    Public Function FieldScan(FieldName As String) As Integer
        Dim i As Integer
        Dim strField As String
        Dim Index As Integer

        Index = -1
        strField = Trim(UCase(FieldName))
        If Not Init Then
            For i = 0 To FieldCount - 1
                If FieldList(i) = strField Then
                    Index = IndexList(i)
                    Exit For
                End If
            Next
            Return Index
        End If
        ' The #' '# wrapping stops a name from matching inside a longer one, so B does not hit BC.
        ' Duplicate names resolve to the first one loaded, as they do in the list search.
        strField = "#'" & Trim(UCase(FieldName)) & "'#"
        i = strFields.IndexOf(strField)
        If 0 < i Then
            Index = ScanIndex(i)
        End If
        Return Index
    End Function
End Class
