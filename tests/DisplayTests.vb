Imports System.Text.RegularExpressions
Imports DisplayHealth

''' <summary>
''' DisplayHealth's status windows, opened by its Main on data of the tests' making.
''' </summary>
Public Class DisplayTests
    ''' <summary>
    ''' Each test starts with no stored settings and an interval of 5, which the windows take as
    ''' seconds: the keypad test below turns a stored 7 into a Timer1 interval of 7000.
    ''' </summary>
    Public Sub New()
        ClearSettings()
        RegWrite("interval", 5)
    End Sub

    ''' <summary>
    ''' Filled by Timer_Tick on the program thread: the window's name first, then its reading boxes'
    ''' texts in number order.
    ''' </summary>
    Private ReadOnly shown As New List(Of String)
    Private ReadOnly closed As New Threading.ManualResetEvent(False)
    ''' <summary>
    ''' An exception on the program thread, whether from window code or from inWindow's assertions,
    ''' would not fail the test there, so it is kept here and RunMain rethrows it.
    ''' </summary>
    Private failure As Exception
    Private inWindow As Action(Of Form)
    ''' <summary>
    ''' Created in StartMain on the program thread, so its ticks come through the message loop that
    ''' Main's window runs.
    ''' </summary>
    Private WithEvents timer As Timer

    ''' <summary>
    ''' Runs Main; once the window it opens is up, hands it to inWindow, then closes it. Returns the
    ''' window's name and its reading boxes, TextBox1 on (TextBox12 is the interval).
    ''' </summary>
    Private Function RunMain(Optional ByVal inWindow As Action(Of Form) = Nothing) As String()
        Me.inWindow = inWindow
        ' Main runs on a thread of its own, as in the program.
        Dim program As New Threading.Thread(AddressOf StartMain) With {.IsBackground = True}
        program.Start()
        ' Only Timer_Tick closes the window; if that has not happened within 60 seconds, the test
        ' fails rather than hanging.
        Assert.True(closed.WaitOne(60000))
        If failure IsNot Nothing Then Throw failure
        Return shown.ToArray()
    End Function

    Private Sub StartMain()
        AddHandler Application.ThreadException, Sub(sender, e) failure = e.Exception
        timer = New Timer With {.Interval = 200}
        timer.Start()
        Module1.Main()
    End Sub

    ''' <summary>
    ''' Ticks every 200 ms until the window is up. A tick raised from a DoEvents inside the window's
    ''' Load finds OnLoad on the stack, so it returns and waits for a later tick.
    ''' </summary>
    Private Sub Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timer.Tick
        ' The windows' Load lets events run (DoEvents): wait until it is over.
        If New StackTrace().GetFrames().Any(Function(f) f.GetMethod().Name = "OnLoad") Then Return
        timer.Stop()
        Dim window = Application.OpenForms(0)
        Try
            shown.Add(window.Name)
            ' The boxes are ordered by the number in their names, so TextBox10 follows TextBox9;
            ' sorted as text, it would come before TextBox2.
            shown.AddRange(window.Controls.OfType(Of TextBox)().Where(Function(box) box.Name <> "TextBox12") _
                           .OrderBy(Function(box) CInt(Regex.Match(box.Name, "\d+").Value)).Select(Function(box) box.Text))
            inWindow?.Invoke(window)
        Catch ex As Exception
            failure = ex
        End Try
        ' The window is closed even after a failure, so Main returns and its thread ends; closed
        ' is set last, after shown and failure are filled.
        window.Close()
        closed.Set()
    End Sub

    <Fact>
    Public Sub Window225ShowsDmiReadings()
        ' Voltages in thousandths show with two decimals (1200 as 1.20); temperatures in tenths
        ' show with one (450 as 45.0).
        UseTable("LC-225", "X", "CPU", Probe(26, 5, 800, 1500, 1200), Probe(26, 7, 3135, 3465, 3312), Probe(26, 8, 4750, 5250, 5040),
                 Probe(26, 6, 11400, 12600, 12100), Probe(28, 9, 0, 900, 450), Probe(28, 10, 0, 850, 385))
        Assert.Equal({"Form225", "1.20", "3.31", "5.04", "12.10", "45.0", "38.5"}, RunMain())
    End Sub

    <Fact>
    Public Sub Window560OpensForThe520BoardAndShowsItsHardwareMonitor()
        Use520Board()
        Assert.Equal({"Form560", "1.50", "0.85", "3.30", "5.01", "12.03", "4.98", "45", "38"}, RunMain())
    End Sub

    <Fact>
    Public Sub Window580ShowsTheHardwareMonitorAndSmbus()
        Use580Board(35, 47, 36, 200)
        ' Besides Use580Board's voltages, the -12v register 35 shows as -12.06 and the fan count
        ' 200 as 2457.
        Assert.Equal({"Form580", "3.30", "5.00", "12.04", "-12.06", "-4.99", "5.01", "3.30", "1.12", "47", "36", "2457"}, RunMain())
    End Sub

    <Theory>
    <InlineData("945GSE", "CPU", "Form615")>
    <InlineData("X", "Intel(R) Atom(TM)", "Form630")>
    Public Sub Windows615And630ShowTheHardwareMonitor(ByVal board As String, ByVal processor As String, ByVal window As String)
        UseTable("POS", board, processor)
        ' Both windows read the same monitor registers, from index 32 (&H20) on.
        SetMonitor(32, 150, 92, 151, 148, 116, 210)
        Assert.Equal({window, "1.20", "12.00", "5.00", "5.00", "3.30", "2.50"}, RunMain())
    End Sub

    <Fact>
    Public Sub Window650ShowsTheEmbeddedController()
        UseTable("POS", "X", "CPU")
        Assert.Equal({"Form650", "45", "38", "5000", "Off", "1.080", "1.200", "5.00", "3.29", "3.29", "21.3"}, RunMain())
    End Sub

    <Fact>
    Public Sub Window680ShowsDmiReadingsUnderEitherId()
        UseTable("POS 680", "X", "CPU", Probe(26, 57, 800, 1500, 1150), Probe(26, 22, 3135, 3465, 3300), Probe(26, 16, 3135, 3465, 3280),
                 Probe(26, 77, 11400, 12600, 12050), Fan(28, 3000), Fan(66, 2500), Probe(28, 25, 0, 900, 480), Probe(28, 86, 0, 850, 365))
        Assert.Equal({"Form680", "1.15", "3.30", "3.28", "12.05", "3000", "2500", "48.0", "36.5"}, RunMain())
    End Sub

    <Fact>
    Public Sub KeypadIntervalIsStoredAndReachesTheWindowTimer()
        UseTable("POS", "X", "CPU")
        ' The lambda takes the window as a Form650; if Main opened another window, the conversion
        ' throws and RunMain rethrows it.
        RunMain(Sub(window As Form650)
                    Touch(window.TextBox12)
                    ' Clear drops the 1, so only 7 is stored.
                    Press(OpenForm(Of FormKeyPad2)(), "1", "Clear", "7", "OK")
                    Assert.Equal("7", Setting("interval"))
                    ' The window's Timer2 poll, every 5 seconds, applies it.
                    WaitUntil(Function() window.Timer1.Interval = 7000, 8)
                    Assert.Equal("7", window.TextBox12.Text)
                End Sub)
    End Sub

    <Fact>
    Public Sub IntervalPollKeepsTheIntervalWhileNoSettingsAreStored()
        UseTable("POS", "945GSE", "CPU")
        RunMain(Sub(window As Form615)
                    ClearSettings()
                    ' The window's Timer2 poll runs every 5 seconds.
                    Dim polled = Now.AddSeconds(6)
                    WaitUntil(Function() Now > polled, 8)
                    ' With no interval stored, the poll leaves Timer1 at 5000 ms.
                    Assert.Equal(5000, window.Timer1.Interval)
                End Sub)
    End Sub

    <Fact>
    Public Sub KeypadEmptyEntryStoresNothingAndTheReadingsGoOn()
        UseTable("POS", "X", "Intel(R) Atom(TM)")
        RunMain(Sub(window As Form630)
                    Touch(window.TextBox12)
                    ' Touching the interval box stops Timer1 while the keypad is open; an empty OK
                    ' keeps the stored 5 and restarts both timers.
                    Assert.False(window.Timer1.Enabled)
                    Press(OpenForm(Of FormKeyPad2)(), "OK")
                    Assert.Equal("5", Setting("interval"))
                    Assert.True(window.Timer1.Enabled And window.Timer2.Enabled)
                End Sub)
    End Sub

    <Fact>
    Public Sub AboutMenuOpensTheAboutBox()
        UseTable("POS", "X", "CPU")
        RunMain(Sub(window As Form650)
                    window.AboutToolStripMenuItem.PerformClick()
                    Dim about = OpenForm(Of AboutBox1)()
                    Assert.Contains(about.Controls.OfType(Of Label)(), Function(l) l.Text = "NORVORA Health 2.2")
                    Press(about, "OK")
                End Sub)
    End Sub
End Class
