<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Drives Form1 as the program creates it, against the SQL Server stand-in in stubs/.</summary>
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' The form comes from the My.Forms default instance. xUnit builds a new Form1Tests for each
    ''' test, and Dispose disposes the form, so the next access creates a fresh form with an empty
    ''' list.
    ''' </summary>
    ReadOnly Form As Form1 = RYL_Point_Generator.My.MyProject.Forms.Form1

    ''' <summary>
    ''' Runs once for all tests. Alice and bob are stamped five minutes back and carol at the
    ''' current time, so a cutoff between the two separates them. Only alice and carol have point
    ''' rows, and the server thread is a background thread, so it does not keep the test process
    ''' alive.
    ''' </summary>
    Shared Sub New()
        Dim data = Path.GetTempFileName()
        Dim old = Date.Now.AddMinutes(-5).ToString("yyyy-MM-dd HH:mm:ss")
        File.WriteAllLines(data, {"[Pay_gamemyth.TblCurrentUser]", "strClientID|FirstLoginTime", "alice|" & old, "bob|" & old,
            "carol|" & Date.Now.ToString("yyyy-MM-dd HH:mm:ss"), "[youxiuser.usertbl]", "account|Point", "alice|5", "carol|0"})
        Dim server As New Thread(Sub() SqlServer.Main({data}))
        server.IsBackground = True
        server.Start()
    End Sub

    Public Sub New()
        Form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Dispose()
    End Sub

    Function Lines() As String()
        Return Form.ListBox1.Items.Cast(Of String)().ToArray()
    End Function

    ''' <summary>
    ''' Takes the lock the server holds while running a statement, so it never sees an update half
    ''' applied; it throws if the account has no row.
    ''' </summary>
    Shared Function Point(ByVal account As String) As Integer
        SyncLock SqlServer.Tables
            Return CInt(SqlServer.Tables("youxiuser.usertbl").First(Function(row) row(0) = account)(1))
        End SyncLock
    End Function

    ''' <summary>Runs the timer with a short interval until the list's lines pass the check, or 10 s pass.</summary>
    Sub Tick(ByVal ready As Func(Of String(), Boolean))
        ' The interval is 500 ms, and the loop pumps messages with DoEvents so the WinForms timer
        ' can tick on this thread; Button2 then stops it, which adds "Timer stoped !" to the list.
        Form.TextBox2.Text = "500"
        Form.Button1.PerformClick()
        Dim until = Date.Now.AddSeconds(10)
        While Not ready(Lines()) AndAlso Date.Now < until
            Application.DoEvents()
            Thread.Sleep(10)
        End While
        Form.Button2.PerformClick()
    End Sub

    <Fact>
    Public Sub StartRunsTheTimerWithTheSecondBoxInterval()
        Form.TextBox2.Text = "250"
        Form.Button1.PerformClick()
        Assert.True(Form.Timer1.Enabled)
        Assert.Equal(250, Form.Timer1.Interval)
        Assert.Equal(Color.Green, Form.Button1.ForeColor)
        Form.Button1.PerformClick()
        Assert.True(Form.Timer1.Enabled)
        Assert.Equal({"Timer started !", "Timer already started, Please stop first !"}, Lines())
    End Sub

    <Fact>
    Public Sub StopStopsTheTimer()
        Form.Button1.PerformClick()
        Form.Button2.PerformClick()
        Assert.False(Form.Timer1.Enabled)
        Assert.Equal(Color.Black, Form.Button1.ForeColor)
        Form.Button2.PerformClick()
        Assert.Equal({"Timer started !", "Timer stoped !", "Timer already stop !"}, Lines())
    End Sub

    <Fact>
    Public Sub TickAwardsTheFirstBoxAmountToAccountsLoggedInOverAMinuteAgo()
        ' The usertbl rows are shared by every test in the run, so the check compares against the
        ' value read before the tick, not against the seeded 5.
        Dim alice = Point("alice")
        Form.TextBox1.Text = "3"
        Tick(Function(lines) lines.Length > 1)
        Assert.Equal({"Timer started !", "Insert point success to account : alice", "Timer stoped !"}, Lines())
        Assert.Equal(alice + 3, Point("alice"))
        Assert.Equal(0, Point("carol"))
    End Sub

    <Fact>
    Public Sub TickAwardsAgainAfterATickThatFailed()
        ' Raised straight through OnTick: Mono's timer never ticks again once a tick has thrown.
        Dim onTick = GetType(Windows.Forms.Timer).GetMethod("OnTick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim alice = Point("alice")
        Form.TextBox1.Text = "abc"
        ' A tick that throws with "abc" is expected first; the second call then shows that a later
        ' tick still awards the points.
        Assert.ThrowsAny(Of Exception)(Function() onTick.Invoke(Form.Timer1, {EventArgs.Empty}))
        Form.TextBox1.Text = "2"
        onTick.Invoke(Form.Timer1, {EventArgs.Empty})
        Assert.Equal(alice + 2, Point("alice"))
        Assert.Equal({"Insert point success to account : alice"}, Lines())
    End Sub

    <Fact>
    Public Sub TickClearsTheListOnceOverThirtyLinesWereListed()
        ' With the timer stopped, each of the 31 clicks adds one "Timer already stop !" line.
        ' Starting the timer adds "Timer started !", making 32, so the wait ends only once a tick
        ' has cleared the list and added its own line.
        For i = 1 To 31
            Form.Button2.PerformClick()
        Next
        Tick(Function(lines) lines.Length <> 32)
        Assert.Equal({"Insert point success to account : alice", "Timer stoped !"}, Lines())
    End Sub

End Class
