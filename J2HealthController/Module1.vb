' Runs a single-instance tray application that reads the board model, builds a notification-area
' menu and hands off to a per-model loader that starts the reading timers. A named mutex taken in
' Main stops a second copy from running, and it stays held until a restart or exit. Menu clicks
' are dispatched by item position. The logging toggle, interval and log location are kept as
' registry values that the per-model timer code reads. On suspend, the timers are replaced and the
' process restarts, releasing the icon and mutex first.
Option Explicit On

Imports System.Threading
Imports Microsoft.Win32

Public Module Module1
    ''' <summary>
    ''' Shown in the title item of the tray menu.
    ''' </summary>
    Public version As String = "v2.2"
    Public notifyicon1 As New NotifyIcon
    Public ContextMenuStrip1 As New ContextMenuStrip
    Public SaveFileDialog1 As New SaveFileDialog
    Public Myfolder As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
    Public LogFileLoc As String
    Public model As String
    Public Type26 As New ArrayList
    Public Type27 As New ArrayList
    Public Type28 As New ArrayList
    Public DMI_ As New DMI.DMI
    Public path As String
    Public BBIType2 As String
    Public PIType4 As String
    Public SIType1 As String
    Public Interval As Integer
    ' The single-instance mutex, held here for the life of the app and closed before a restart.
    Public mutex As Threading.Mutex

    Public Declare Function Inp Lib "inpout32.dll" Alias "Inp32" (ByVal PortAddress As Integer) As Integer
    Public Declare Sub Outp Lib "inpout32.dll" Alias "Out32" (ByVal PortAddress As Integer, ByVal Value As Integer)

    Sub Main(ByVal args As String())


        mutex = New Threading.Mutex(False, "SINGLE_INSTANCE_APP_MUTEX")

        ' WaitOne with a zero timeout returns at once. False means another process holds the named
        ' mutex, so this copy releases its handle and ends before any icon is shown.
        If mutex.WaitOne(0, False) = False Then
            mutex.Close()
            mutex = Nothing
            End
        End If

        ' The handler restarts the process on suspend, so it is registered before any loader
        ' starts its timers.
        AddHandler SystemEvents.PowerModeChanged, AddressOf OnPowerChange

        ' The install path must be set before CreateMenu, because the icons are loaded from it.
        If System.IO.Directory.Exists("c:\program files (x86)") Then
            path = "c:\program files (x86)\j2 retail systems\health"
        Else : path = "c:\program files\j2 retail systems\health"
        End If

        Try
            Dim skip As Integer = 0
            Dim parameter As String

            ' Only the argument "skip" is recognised; any other argument is ignored.
            For Each parameter In args
                Select Case parameter

                    Case "skip"
                        skip = 1

                End Select
            Next parameter

            model = DMI_.GetModel()

            CreateMenu()
            StartUp()

            ' With no main form, this message loop keeps the tray icon and the menu events alive
            ' until End runs in Quit or the application restarts.
            Application.Run()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try


    End Sub

    Public Sub StartUp()

        Dim MB As String = DMI_.GetModel
        ' Both 560 and 520 share the 520 loader. A model string not listed here loads nothing, so
        ' no readings are ever taken.
        Select Case MB

            Case "560"
                Module520.Load520()
            Case "520"
                Module520.Load520()
            Case "650"
                Module650.Load650()

            Case "615"
                Module615.Load615()
            Case "630"
                Module630.Load630()
            Case "580"
                Module580.Load580()
            Case "680"
                Module680.Load680()
            Case "225"
                Module225.Load225()
        End Select

    End Sub
    Public Sub CreateMenu()

        notifyicon1.Text = "Right Click for Options"
        notifyicon1.ContextMenuStrip = ContextMenuStrip1
        ' The order of these Add calls fixes the indexes that ContextMenuStrip1_ItemClicked
        ' dispatches on: 0 title, 1 interval, 2 display, 3 log location, 4 logging toggle, 5 exit,
        ' 6 about. Inserting an item shifts every later case.
        ContextMenuStrip1.Items.Add("         NORVORA Health " & version)
        ContextMenuStrip1.Items.Add("Change Refresh Interval")
        ContextMenuStrip1.Items.Add("Display Health Values")
        ContextMenuStrip1.Items.Add("Change Log File Location")

        Try
            ' A missing value compares unequal to "On" and takes the Else branch. The Catch covers
            ' RegRead raising, as on a first run before the settings key exists, and gives the
            ' same not-logging state.
            If RegRead("File Logging") = "On" Then
                ContextMenuStrip1.Items.Add("Stop Logging to File")
                notifyicon1.Icon = New Icon(path & "\h.ico")
            Else
                ContextMenuStrip1.Items.Add("Start Logging to File")
                notifyicon1.Icon = New Icon(path & "\health.ico")
            End If

        Catch
            ContextMenuStrip1.Items.Add("Start Logging to File")
            notifyicon1.Icon = New Icon(path & "\health.ico")
        End Try

        ContextMenuStrip1.Items.Add("Stop and Exit")
        ContextMenuStrip1.Items.Add("About")
        AddHandler ContextMenuStrip1.ItemClicked, AddressOf ContextMenuStrip1_ItemClicked

        notifyicon1.Visible = True

    End Sub

    Private Sub ContextMenuStrip1_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs)

        ' Index 0, the title, matches no case, so clicking it does nothing.
        Select Case ContextMenuStrip1.Items.IndexOf(e.ClickedItem)
            Case 1
                ChangeInterval()
            Case 2
                DisplayHealth()
            Case 3
                ChangeLogFileLoc()
            Case 4
                ' The item's own text holds the current state, so the toggle reads it rather than
                ' the registry.
                If ContextMenuStrip1.Items(4).Text.StartsWith("Start") Then
                    StartLogging()
                    ContextMenuStrip1.Items(4).Text = "Stop Logging to File"
                    notifyicon1.Icon = New Icon(path & "\h.ico")
                Else
                    StopLogging()
                    ContextMenuStrip1.Items(4).Text = "Start Logging to File"
                    notifyicon1.Icon = New Icon(path & "\health.ico")
                End If
            Case 5
                Quit()
            Case 6
                My.Forms.AboutBox1.Show()
        End Select


    End Sub
    Public Sub StartLogging()
        RegWrite("File Logging", "On")
    End Sub
    Public Sub StopLogging()
        RegWrite("File Logging", "Off")
    End Sub
    Public Sub ChangeInterval()
        ' Shell starts the helper and returns without waiting for it to finish.
        Shell(path & "\ChangeInterval.exe", AppWinStyle.NormalFocus)
    End Sub
    Public Sub DisplayHealth()
        Shell(path & "\DisplayHealth.exe", AppWinStyle.NormalFocus)
    End Sub
    ''' <summary>
    ''' Logging is switched off while the modal save dialog is open, so timer ticks do not append
    ''' while the location changes. It is restored afterwards only if it had been on.
    ''' </summary>
    Public Sub ChangeLogFileLoc()

        Dim logging As String = RegRead("File Logging")


        If logging = "On" Then
            RegWrite("File Logging", "Off")
        End If

        ContextMenuStrip1.Hide()
        ContextMenuStrip1.Enabled = False

        LogFileLoc = (RegRead("logfileloc"))

        SaveFileDialog1.FileName = LogFileLoc
        SaveFileDialog1.Title = "Location for Log File"
        SaveFileDialog1.Filter = "Comma Seperated Value (*.csv) |*.csv;"
        SaveFileDialog1.InitialDirectory = Myfolder


        ' Cancel keeps the stored location; any other result saves the chosen file name.
        If SaveFileDialog1.ShowDialog() <> Windows.Forms.DialogResult.Cancel Then
            LogFileLoc = SaveFileDialog1.FileName
            RegWrite("LogFileLoc", LogFileLoc)
        End If

        If logging = "On" Then
            RegWrite("File Logging", "On")
        End If

        ContextMenuStrip1.Enabled = True
    End Sub

    Public Sub Quit()

        ' Disposing the icon first removes it from the notification area before End stops the
        ' process and its timer threads.
        notifyicon1.Dispose()
        End
    End Sub

#Region "When program is suspended or resumed"

    Public Timer1 As System.Threading.Timer
    Public Timer1Delegate As TimerCallback

    Public Timer2 As System.Threading.Timer
    Public Timer2Delegate As TimerCallback

    ' Held while a reading is taken, so the reading that a changed interval starts at once waits
    ' for the one still running.
    Public ReadingLock As New Object


    ''' <summary>
    ''' Resume needs no work here because the Suspend branch already restarts the process.
    ''' </summary>
    Private Sub OnPowerChange(ByVal sender As Object, ByVal e As Microsoft.Win32.PowerModeChangedEventArgs)
        Select Case e.Mode


            Case PowerModes.Resume


            Case PowerModes.Suspend
                ' A period of 0 makes each timer fire once, immediately, and never again. The
                ' fields then no longer point to the periodic timers before the restart. An unlisted
                ' model started no timers.
                If Timer1Delegate IsNot Nothing Then
                    Timer1 = New System.Threading.Timer(Timer1Delegate, Nothing, 0, 0)
                    Timer2 = New System.Threading.Timer(Timer2Delegate, Nothing, 0, 0)
                End If


                notifyicon1.Dispose()
                ' Closed so that the new instance passes the single-instance check.
                mutex.Close()
                Application.Restart()

        End Select

    End Sub
#End Region

End Module
