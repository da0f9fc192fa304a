''' <summary>
''' A test on the sample's Form1, opened for each test and closed after it. Events keeps the grid's
''' CellValueChange, CellEndEdit and AddressChange events as "event column line".
''' </summary>
Public MustInherit Class SampleFormTest
    Implements IDisposable

    Protected ReadOnly F As Global.Sample.Form1
    Protected ReadOnly Events As New List(Of String)

    Protected Sub New(Optional ByVal Register As Boolean = True)
        F = Open(Register)
        AddHandler Grid(F).CellValueChange, Sub(C, G, R) Events.Add("CellValueChange " & C & " " & G)
        AddHandler Grid(F).CellEndEdit, Sub(C, G, R) Events.Add("CellEndEdit " & C & " " & G)
        AddHandler Grid(F).AddressChange, Sub(C, G, R) Events.Add("AddressChange " & C & " " & G)
    End Sub

    Protected ReadOnly Property R As Global.DbGridEx._Record
        Get
            Return Grid(F).Record
        End Get
    End Property

    ''' <summary>
    ''' The events of the given kinds, in the order they came.
    ''' </summary>
    Protected Function EventsOf(ByVal ParamArray Kinds As String()) As String()
        Return Events.Where(Function(E) Kinds.Contains(E.Split(" "c)(0))).ToArray()
    End Function

    ''' <summary>
    ''' Clicks a text box of the test's own beside the grid, so the focus leaves the grid.
    ''' </summary>
    Protected Sub ClickOutside()
        Dim Box As New TextBox With {.Location = New Point(480, 220)}
        F.Controls.Add(Box)
        Click(Box, 5, 5)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        F.Close()
    End Sub
End Class
