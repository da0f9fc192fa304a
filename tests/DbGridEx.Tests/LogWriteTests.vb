Imports DbGridEx

''' <summary>
''' The log file: a Shift-JIS file of the given name in the working folder.
''' </summary>
Public Class LogWriteTests
    <Fact>
    Public Sub InitStartsTheFileAndLogOutAppendsALinePerCall()
        Dim Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(Folder)
        Dim Before As String = Environment.CurrentDirectory
        Environment.CurrentDirectory = Folder
        Dim Path As String = IO.Path.Combine(Folder, "grid.log")
        Try
            Dim Log As New logWrite
            IO.File.WriteAllText(Path, "old" & vbCrLf)
            Assert.True(Log.Init("grid.log"))
            Log.LogOut("一行目")
            Log.LogOut("second")
            ' Read as Shift-JIS, the Japanese text comes back whole only if it was written so.
            Dim Lines As String() = IO.File.ReadAllLines(Path, Text.Encoding.GetEncoding("shift_jis"))
            Assert.Equal(3, Lines.Length)
            Assert.Matches("^\d\d:\d\d:\d\d\.\d\d\d:ログスタート$", Lines(0))
            Assert.EndsWith(":一行目", Lines(1))
            Assert.EndsWith(":second", Lines(2))
        Finally
            Environment.CurrentDirectory = Before
            IO.File.Delete(Path)
            IO.Directory.Delete(Folder, True)
        End Try
    End Sub
End Class
