''' <summary>
''' Shows live voltage, fan and temperature readings for the 680/480/485 models. Load reads the
''' refresh interval in seconds from the registry, starts both timers and takes a first reading.
''' godoit fetches the DMI voltage, fan and temperature lists into the shared Type26, Type27 and
''' Type28 and copies chosen values into text boxes. Timer1 stops on each tick and godoit restarts
''' it, while Timer2 polls the registry and retimes Timer1 when the stored value changes. Clicking
''' the interval box halts both timers and opens the keypad form with ft set to 680.
''' </summary>
Public Class Form680
#Region "Variables"
    Dim model As String
    Dim serial As String
    Dim Biosrev As String
    Dim lineread As String
    Dim interval As String
    Dim contents As String


#End Region
#Region "Changes"
    'Adding Yes/no bypass to message when shutting down.

#End Region
#Region "Subs"
    Private Sub Form680_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Text = Text & " 680/480/485 v" & version
        Try
            interval = RegRead("interval")
        Catch
            interval = 5
        End Try
        TextBox12.Text = interval
        TextBox12.SelectionStart = 99
        Timer1.Start()
        Timer2.Start()
        Button2.Focus()
        godoit()
    End Sub

    ''' <summary>
    ''' Reads the probes through DMI as Module680 does; each sensor can be reported under either of
    ''' two ids. Voltage and temperature records are id, minimum, maximum, reading; fan records
    ''' are id, RPM.
    ''' </summary>
    Private Sub godoit()
        Label13.Show()
        Application.DoEvents()
        Type26 = DMI_.GetVoltage()
        Type27 = DMI_.GetFanSpeed()
        Type28 = DMI_.GetTemperature()
        For counter As Integer = 0 To Type26.Count - 1 Step 4
            Select Case Type26(counter)
                ' Either id of a pair fills the same box; if both appear, the later record in the
                ' list wins.
                Case 57, 13 : TextBox1.Text = Format(Type26(counter + 3), "0.00")
                Case 74, 22 : TextBox2.Text = Format(Type26(counter + 3), "0.00")
                Case 16 : TextBox3.Text = Format(Type26(counter + 3), "0.00")
                Case 77, 19 : TextBox4.Text = Format(Type26(counter + 3), "0.00")
            End Select
        Next
        ' Fan records are two entries, id then RPM, so the walk steps by 2 and shows the RPM
        ' unformatted; for example [63, 2400] puts 2400 in TextBox5.
        For counter As Integer = 0 To Type27.Count - 1 Step 2
            Select Case Type27(counter)
                Case 63, 28 : TextBox5.Text = Type27(counter + 1)
                Case 66, 34 : TextBox6.Text = Type27(counter + 1)
            End Select
        Next
        For counter As Integer = 0 To Type28.Count - 1 Step 4
            Select Case Type28(counter)
                Case 60, 25 : TextBox7.Text = Format(Type28(counter + 3), "0.0")
                Case 86, 31 : TextBox8.Text = Format(Type28(counter + 3), "0.0")
            End Select
        Next
        Label13.Hide()
        Button2.Focus()
        ' Timer1 restarts only here, so the interval counts from the end of a read.
        Timer1.Start()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Timer1.Stop()
        godoit()
    End Sub

    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        Try
            interval = RegRead("interval")
            ' interval comes back as a string and is converted for the multiplication, so a stored
            ' "7" becomes 7000 ms; Timer1 is touched only when this differs from its current
            ' interval.
            If interval * 1000 <> Timer1.Interval Then
                Timer1.Interval = interval * 1000
                TextBox12.Text = interval
                ' Stopping and starting restarts the countdown, so the new interval counts from
                ' now.
                Timer1.Stop()
                Timer1.Start()
            End If
        Catch          'if the registry read fails, keep the current interval
        End Try
    End Sub

    Private Sub TextBox12_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TextBox12.MouseDown
        Timer1.Stop()
        Timer2.Stop()
        ft = 680
        My.Forms.FormKeyPad2.Show()
    End Sub

    ''' <summary>
    ''' Stops both timers, then End ends the whole process at once.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Timer1.Stop()
        Timer2.Stop()
        End
    End Sub

    Private Sub Form680_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If Me.WindowState = FormWindowState.Minimized Then
            Me.Visible = False
            Application.DoEvents()
        End If
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        My.Forms.AboutBox1.Show()
    End Sub

#End Region

End Class
