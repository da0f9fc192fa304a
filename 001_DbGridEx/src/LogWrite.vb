''' <summary>
''' Writes timestamped lines to a Shift_JIS text file in the current working directory. Init must
''' run first: it sets the path and overwrites the file with a start line. LogOut then appends one
''' line per call, opening and closing the file each time.
''' </summary>
Public Class logWrite
    Dim LogFilePath As String

    Public Function Init(ByVal FileName As String) As Boolean

        LogFilePath = Environment.CurrentDirectory & IO.Path.DirectorySeparatorChar & FileName
        Dim sw As New System.IO.StreamWriter(LogFilePath, False, System.Text.Encoding.GetEncoding("shift_jis"))
        ' The stamp holds the time of day only, with no date, so a start line reads like
        ' 14:05:09.123:ログスタート.
        Dim StringData As String = Now.ToString("HH:mm:ss.fff")
        StringData = StringData & ":ログスタート"
        sw.WriteLine(StringData)
        sw.Close()
        Return True

    End Function

    Public Function LogOut(ByVal Msg As String) As Boolean
        Dim sw As New System.IO.StreamWriter(LogFilePath, True, System.Text.Encoding.GetEncoding("shift_jis"))
        Dim StringData As String = Now.ToString("HH:mm:ss.fff")
        StringData = StringData & ":" & Msg
        sw.WriteLine(StringData)
        sw.Close()

        Return True
    End Function

End Class
