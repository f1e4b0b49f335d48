Imports System.IO
Imports J2_Health_Controller

''' <summary>
''' The tray menu's items, clicked as a user clicks them.
''' </summary>
Public Class MenuTests
    ''' <summary>
    ''' Runs once for the class: the install folder is set before the tray menu is built and before
    ''' any item starts a program from it.
    ''' </summary>
    Shared Sub New()
        ' The install folder that build.sh fills, under the checkout.
        Module1.path = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../c:/program files/j2 retail systems/health"))
        Module1.CreateMenu()
    End Sub

    Public Sub New()
        ClearSettings()
    End Sub

    ''' <summary>A click on a menu item, as the tray menu reports it.</summary>
    Private Sub Choose(ByVal index As Integer)
        ' Calls ToolStrip's protected OnItemClicked through reflection, which raises ItemClicked
        ' as a real click does without showing the menu. The items used are 1 ChangeInterval, 2
        ' DisplayHealth, 3 log file location, 4 logging and 6 about.
        GetType(ToolStrip).GetMethod("OnItemClicked", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic) _
            .Invoke(ContextMenuStrip1, {New ToolStripItemClickedEventArgs(ContextMenuStrip1.Items(index))})
    End Sub

    <Fact>
    Public Sub LoggingItemSwitchesItsTextAndTheFlag()
        Dim item = ContextMenuStrip1.Items(4)
        ' The first click turns logging on and makes the item offer to stop it; the second click
        ' turns it off again.
        Choose(4)
        Assert.Equal({"Stop Logging to File", "On"}, {item.Text, Setting("File Logging")})
        Choose(4)
        Assert.Equal({"Start Logging to File", "Off"}, {item.Text, Setting("File Logging")})
    End Sub

    <Theory>
    <InlineData(1, "ChangeInterval.exe")>
    <InlineData(2, "DisplayHealth.exe")>
    Public Sub ItemStartsItsProgramFromTheInstallFolder(ByVal index As Integer, ByVal program As String)
        UseTable("POS", "X", "CPU")
        RegWrite("interval", 5)
        Dim running = Process.GetProcesses().Select(Function(p) p.Id).ToList()
        Choose(index)
        Dim started As Process = Nothing
        WaitUntil(Function()
                      started = Process.GetProcesses().FirstOrDefault(Function(p) Not running.Contains(p.Id) AndAlso CommandLine(p).Contains("j2 retail systems/health/" & program))
                      Return started IsNot Nothing
                  End Function)
        ' Killed so that the program does not outlive the test.
        started.Kill()
    End Sub

    Private Function CommandLine(ByVal p As Process) As String
        ' A process may end between the listing and this read; its command line then counts as
        ' empty.
        Try
            Return File.ReadAllText("/proc/" & p.Id & "/cmdline")
        Catch
            Return ""
        End Try
    End Function

    <Theory>
    <InlineData("Save", True)>
    <InlineData("Cancel", False)>
    Public Sub ChangeLogFileLocationStoresTheChosenFileUnlessCancelled(ByVal button As String, ByVal stored As Boolean)
        Dim old = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".csv")
        Dim chosen = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".csv")
        RegWrite("LogFileLoc", old)
        ' Choose(3) shows a modal dialog and returns only once it closes; this timer ticks inside
        ' that dialog's message loop and answers it.
        Dim answer As New Timer With {.Interval = 500}
        AddHandler answer.Tick, Sub()
                                    Dim dialog = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal)
                                    If dialog Is Nothing Then Return
                                    answer.Stop()
                                    Dim controls = AllControls(dialog)
                                    ' The dialog opens on the stored file's name, and the button
                                    ' is found by its text with the & mnemonic removed.
                                    controls.OfType(Of ComboBox)().Single(Function(c) c.Text = Path.GetFileName(old)).Text = chosen
                                    controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = button).PerformClick()
                                End Sub
        answer.Start()
        Choose(3)
        ' Cancel must leave the old location stored.
        Assert.Equal(If(stored, chosen, old), Setting("LogFileLoc"))
    End Sub

    Private Function AllControls(ByVal parent As Control) As List(Of Control)
        Dim all As New List(Of Control)
        For Each c As Control In parent.Controls
            all.Add(c)
            all.AddRange(AllControls(c))
        Next
        Return all
    End Function

    <Fact>
    Public Sub AboutOpensTheAboutBox()
        Choose(6)
        Dim about = OpenForm(Of AboutBox1)()
        Assert.Contains(about.Controls.OfType(Of Label)(), Function(l) l.Text = "NORVORA Health v2.2")
        Press(about, "OK")
        Assert.Empty(Application.OpenForms.OfType(Of AboutBox1)())
    End Sub
End Class
