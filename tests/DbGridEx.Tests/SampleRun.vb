Imports System.Runtime.InteropServices

''' <summary>
''' Runs the sample's Form1 under Xvfb as a user would: key and button presses go through the X
''' server's XTest extension. Xvfb runs no window manager, so the form is given the X input focus
''' here.
''' </summary>
Public Module SampleRun
    Public Const Enter As Integer = &HFF0D
    Public Const Tab As Integer = &HFF09
    Public Const BackSpace As Integer = &HFF08
    Public Const Delete As Integer = &HFFFF
    Public Const Left As Integer = &HFF51
    Public Const Up As Integer = &HFF52
    Public Const Right As Integer = &HFF53
    Public Const Down As Integer = &HFF54
    Public Const [End] As Integer = &HFF57
    Public Const Space As Integer = &H20

    <DllImport("libX11.so.6")> Private Function XOpenDisplay(ByVal Name As IntPtr) As IntPtr
    End Function
    <DllImport("libX11.so.6")> Private Function XSetInputFocus(ByVal Display As IntPtr, ByVal Window As IntPtr, ByVal RevertTo As Integer, ByVal Time As IntPtr) As Integer
    End Function
    <DllImport("libX11.so.6")> Private Function XKeysymToKeycode(ByVal Display As IntPtr, ByVal Keysym As IntPtr) As Integer
    End Function
    <DllImport("libX11.so.6")> Private Function XFlush(ByVal Display As IntPtr) As Integer
    End Function
    <DllImport("libXtst.so.6")> Private Function XTestFakeKeyEvent(ByVal Display As IntPtr, ByVal Keycode As Integer, ByVal Press As Boolean, ByVal Delay As IntPtr) As Integer
    End Function
    <DllImport("libXtst.so.6")> Private Function XTestFakeMotionEvent(ByVal Display As IntPtr, ByVal Screen As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal Delay As IntPtr) As Integer
    End Function
    <DllImport("libXtst.so.6")> Private Function XTestFakeButtonEvent(ByVal Display As IntPtr, ByVal Button As Integer, ByVal Press As Boolean, ByVal Delay As IntPtr) As Integer
    End Function

    Private ReadOnly XDisplay As IntPtr = XOpenDisplay(IntPtr.Zero)

    ''' <summary>
    ''' Shows a new Form1 with the X input focus and, unless told otherwise, presses データ登録.
    ''' </summary>
    Public Function Open(Optional ByVal Register As Boolean = True) As Global.Sample.Form1
        Dim f As New Global.Sample.Form1
        f.Show()
        Pump(100)
        XSetInputFocus(XDisplay, f.Handle, 2, IntPtr.Zero)
        XFlush(XDisplay)
        Pump(100)
        If Register Then Press(f, "Button1")
        Return f
    End Function

    ''' <summary>
    ''' Shows a form of the test's own with a grid set up as Form1 sets up its own: Init, the
    ''' settings Setup makes, then CreateGrid.
    ''' </summary>
    Public Function OpenGrid(ByVal Setup As Action(Of Global.DbGridEx.DbGridEx)) As Form
        Dim f As New Form With {.ClientSize = New Size(660, 500)}
        Dim g As New Global.DbGridEx.DbGridEx With {.Name = "DbGridEx1", .Location = New Point(10, 10), .Size = New Size(600, 400)}
        f.Controls.Add(g)
        f.Show()
        g.Init(f)
        Setup(g)
        g.CreateGrid()
        Pump(100)
        XSetInputFocus(XDisplay, f.Handle, 2, IntPtr.Zero)
        XFlush(XDisplay)
        Pump(100)
        Return f
    End Function

    Public Function Grid(ByVal f As Form) As Global.DbGridEx.DbGridEx
        Return CType(f.Controls("DbGridEx1"), Global.DbGridEx.DbGridEx)
    End Function

    ''' <summary>
    ''' One of the grid's own child controls, such as _TextE or _ComboG.
    ''' </summary>
    Public Function Part(ByVal f As Form, ByVal Name As String) As Control
        Return Grid(f).Controls(Name)
    End Function

    Public Sub Press(ByVal f As Form, ByVal ButtonName As String)
        CType(f.Controls(ButtonName), Button).PerformClick()
        Pump(100)
    End Sub

    ''' <summary>
    ''' Works through the form's messages and the grid's timers for a while, in the message loop of
    ''' Application.Run: under Mono only that loop raises PreviewKeyDown, which DoEvents skips.
    ''' </summary>
    Public Sub Pump(ByVal Milliseconds As Integer)
        Dim Context As New ApplicationContext
        Dim Ender As New Timer With {.Interval = Milliseconds}
        ' It goes on ticking, as a message box's own loop can swallow one exit.
        AddHandler Ender.Tick, Sub() Context.ExitThread()
        Ender.Start()
        Application.Run(Context)
        Ender.Dispose()
    End Sub

    ''' <summary>
    ''' Moves the grid's cursor as its own CellMove does and waits for the editor.
    ''' </summary>
    Public Sub MoveTo(ByVal f As Form, ByVal ColumnName As String, ByVal GridLine As Integer)
        Grid(f).Grid.CellMove(ColumnName, GridLine)
        Pump(250)
    End Sub

    ''' <summary>
    ''' Presses each X keysym in turn: a letter or digit is its ASCII code, the others the
    ''' constants above.
    ''' </summary>
    Public Sub Keys(ByVal ParamArray Keysyms As Integer())
        For Each Keysym As Integer In Keysyms
            Dim Keycode As Integer = XKeysymToKeycode(XDisplay, New IntPtr(Keysym))
            XTestFakeKeyEvent(XDisplay, Keycode, True, IntPtr.Zero)
            XTestFakeKeyEvent(XDisplay, Keycode, False, IntPtr.Zero)
            XFlush(XDisplay)
            Pump(150)
        Next
    End Sub

    Public Sub Type(ByVal Text As String)
        For Each Ch As Char In Text
            Keys(AscW(Ch))
        Next
    End Sub

    ''' <summary>
    ''' A press of the left button at a point of a control.
    ''' </summary>
    Public Sub Click(ByVal Target As Control, ByVal X As Integer, ByVal Y As Integer)
        Dim P As Point = Target.PointToScreen(New Point(X, Y))
        XTestFakeMotionEvent(XDisplay, -1, P.X, P.Y, IntPtr.Zero)
        XTestFakeButtonEvent(XDisplay, 1, True, IntPtr.Zero)
        XTestFakeButtonEvent(XDisplay, 1, False, IntPtr.Zero)
        XFlush(XDisplay)
        Pump(300)
    End Sub

    ''' <summary>
    ''' The bounds of a text cell in the grid, as the text editor takes them.
    ''' </summary>
    Public Function CellArea(ByVal f As Form, ByVal ColumnName As String, ByVal GridLine As Integer) As Rectangle
        MoveTo(f, ColumnName, GridLine)
        Return Part(f, "_TextF").Bounds
    End Function

    ''' <summary>
    ''' The colours on the screen in an area of a control, as ARGB values, the most frequent first.
    ''' </summary>
    Public Function ScreenColors(ByVal Target As Control, ByVal Area As Rectangle) As List(Of Integer)
        Dim Shot As New Bitmap(Area.Width, Area.Height)
        Using G As Graphics = Graphics.FromImage(Shot)
            G.CopyFromScreen(Target.PointToScreen(Area.Location), Point.Empty, Area.Size)
        End Using
        Dim Pixels As New List(Of Integer)
        For X As Integer = 0 To Area.Width - 1
            For Y As Integer = 0 To Area.Height - 1
                Pixels.Add(Shot.GetPixel(X, Y).ToArgb())
            Next
        Next
        Return (From C In Pixels Group By C Into N = Count() Order By N Descending Select C).ToList()
    End Function

    ''' <summary>
    ''' The lines Debug.Print writes while the action runs.
    ''' </summary>
    Public Function DebugLines(ByVal Action As Action) As String()
        Dim Writer As New IO.StringWriter
        Dim Listener As New TextWriterTraceListener(Writer)
        Trace.Listeners.Add(Listener)
        Try
            Action()
        Finally
            Trace.Listeners.Remove(Listener)
        End Try
        Return Writer.ToString().Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    ''' <summary>
    ''' Runs an action that may open a library message box, closes each box it opens and returns
    ''' their titles.
    ''' </summary>
    Public Function MessageBoxes(ByVal Action As Action) As List(Of String)
        Dim Seen As New List(Of String)
        Dim Closer As New Timer With {.Interval = 100}
        AddHandler Closer.Tick, Sub()
                                    For Each Box As Form In Application.OpenForms
                                        If Box.GetType().Name.Contains("MessageBox") Then
                                            Seen.Add(Box.Text)
                                            Box.Close()
                                            Exit For
                                        End If
                                    Next
                                End Sub
        Closer.Start()
        Try
            Action()
            Pump(300)
        Finally
            Closer.Stop()
        End Try
        Return Seen
    End Function
End Module
