''' <summary>
''' Reads six hardware voltage channels through I/O ports and shows them, scaled to volts, in text
''' boxes that refresh periodically. Load sends a setup sequence to ports 78 and 79, loads the
''' refresh interval from the registry and runs the first read. Each reading selects a channel by
''' writing its index to port 661, then reads the value back from port 662 into shared Long fields
''' that the display step scales. Timer1 drives the refresh and is restarted after each read, while
''' Timer2 watches the registry and retimes Timer1 when the stored interval changes.
''' </summary>
Public Class Form615
#Region "Variables"
    Dim model As String
    Dim serial As String
    Dim Biosrev As String
    Dim lineread As String
    Dim interval As String
    Dim contents As String

#End Region
#Region "Changes"

#End Region
#Region "Subs"

#End Region

    ''' <summary>
    ''' Raw readings are filled by Get615_630Voltages and used by Display615_630Data, so the read
    ''' must run before the display.
    ''' </summary>
    Dim vin0 As Long, vin1 As Long, vin2 As Long, vcc As Long, avcc As Long, cpucore As Long

    Private Sub Form615_630_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = Me.Text + " 615 v" + version
        Show()
        Dim port As Byte
        port = 78
        Outp(port, 135)
        Outp(port, 135)
        Outp(port, 7)
        Outp(port + 1, 11)
        Outp(port, 170)
        Try
            ' RegRead returns text, and any failure falls back to 5 seconds.
            interval = RegRead("interval")
        Catch          'if registry read fails, go with defaults
            interval = 5
        End Try
        TextBox12.Text = interval
        TextBox12.SelectionStart = 99
        Button2.Focus()
        Timer1.Start()
        Timer2.Start()
        godoit()
    End Sub

    Private Sub Get615_630Voltages()
        ' Indexes 32 through 37 select the six channels in turn, and each Inp must directly follow
        ' the Outp that picks its channel.
        Outp(661, 32)
        cpucore = Inp(662)
        Outp(661, 33)
        vin0 = Inp(662)
        Outp(661, 34)
        avcc = Inp(662)
        Outp(661, 35)
        vcc = Inp(662)
        Outp(661, 36)
        vin1 = Inp(662)
        Outp(661, 37)
        vin2 = Inp(662)
    End Sub

    Private Sub Display615_630Data()
        ' Each raw count is multiplied by a per-channel factor; for example, a core reading of 150
        ' gives 150 × 0.008 = 1.2, shown as "1.20".
        TextBox1.Text = Format(cpucore * 0.008, "0.#0")
        TextBox2.Text = Format(vin0 * 0.13043, "##.#0")
        TextBox3.Text = Format(avcc * 0.03311, "#.#0")
        TextBox4.Text = Format(vcc * 0.03378, "#.#0")
        TextBox5.Text = Format(vin1 * 0.02845, "#.#0")
        TextBox6.Text = Format(vin2 * 0.0119, "#.#0")
        Refresh()
        Button2.Focus()         'remove focus from timer
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Timer1.Stop()
        Timer2.Stop()
        End
    End Sub

    Private Sub godoit()
        Label13.Show()
        Get615_630Voltages()
        Display615_630Data()
        Label13.Hide()
        Timer1.Start()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Stopping here keeps ticks from piling up during a read; godoit restarts the timer, so
        ' the period counts from the end of each refresh.
        Timer1.Stop()
        godoit()
    End Sub

    Private Sub Form615_630_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If Me.WindowState = FormWindowState.Minimized Then
            Me.Visible = False
            Application.DoEvents()
        End If
    End Sub

    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        Try
            interval = RegRead("interval")
            ' The registry value is in seconds and Timer1.Interval is in milliseconds, so 5
            ' becomes 5000. A non-numeric value throws here and leaves the timer unchanged, and
            ' the Stop and Start that follow reset the countdown.
            If interval * 1000 <> Timer1.Interval Then
                Timer1.Interval = interval * 1000
                TextBox12.Text = interval
                Timer1.Stop()
                Timer1.Start()
            End If
        Catch          'if the registry read fails, keep the current interval
        End Try
    End Sub

    Private Sub TextBox12_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TextBox12.MouseDown
        ' Both timers pause while the keypad form is open.
        Timer1.Stop()
        Timer2.Stop()
        ft = 615
        My.Forms.FormKeyPad2.Show()
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        My.Forms.AboutBox1.Show()
    End Sub

End Class
