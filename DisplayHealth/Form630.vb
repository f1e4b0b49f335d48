''' <summary>
''' Reads six voltage values from hardware I/O ports and shows them, scaled to volts, in text boxes,
''' refreshing on a timer. On load it writes a setup sequence to a port, reads the refresh interval
''' from the registry, and runs one read-and-display pass through godoit. Timer1 drives each later
''' pass: its tick stops it and godoit starts it again, so passes never overlap. Timer2 polls the
''' registry and applies a changed interval to Timer1.
''' </summary>
Public Class Form630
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

    Dim vin0 As Long
    Dim vin1 As Long
    Dim vin2 As Long
    Dim vcc As Long
    Dim avcc As Long
    Dim cpucore As Long

    Dim cputemp0 As Integer
    Dim cputemp1 As Integer
    Dim systemp As Integer

    Private Sub Form630_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Text = Me.Text & " 630 v" & version

        Me.Show()

        Dim addy As Byte

        ' Writes a fixed byte sequence to port addy and addy + 1 before any voltage is read.
        addy = &H4E
        Call Outp(addy, &H87)
        Call Outp(addy, &H87)
        Call Outp(addy, 7)
        Call Outp(addy + 1, &HB)
        Call Outp(addy, &HAA)

        Try
            interval = RegRead("interval")
        Catch
            ' If RegRead throws, the interval falls back to 5 seconds.
            interval = 5
        End Try

        TextBox12.Text = interval
        ' A start index past the text length puts the caret at the end.
        TextBox12.SelectionStart = 99
        Button2.Focus()

        Timer1.Start()
        Timer2.Start()
        godoit()

    End Sub

    Private Sub Get630Voltages()

        ' Each reading writes an index to &H295 and then reads the selected value from &H296, so
        ' each write must come right before its read.
        Call Outp(&H295, &H20)
        cpucore = Inp(&H296)

        Call Outp(&H295, &H21)
        vin0 = Inp(&H296)

        Call Outp(&H295, &H22)
        avcc = Inp(&H296)

        Call Outp(&H295, &H23)
        vcc = Inp(&H296)

        Call Outp(&H295, &H24)
        vin1 = Inp(&H296)

        Call Outp(&H295, &H25)
        vin2 = Inp(&H296)

    End Sub

    Private Sub Display630Data()

        ' Each raw reading is multiplied by a fixed scale; for example, cpucore 150 times 0.008
        ' gives 1.2, shown as "1.20".
        TextBox1.Text = Format(cpucore * 0.008, "0.#0")
        TextBox2.Text = Format(vin0 * 0.13043, "##.#0")

        TextBox3.Text = Format(avcc * 0.03311, "#.#0")
        TextBox4.Text = Format(vcc * 0.03378, "#.#0")

        TextBox5.Text = Format(vin1 * 0.02845, "#.#0")
        TextBox6.Text = Format(vin2 * 0.0119, "#.#0")

        Me.Refresh()
        Button2.Focus()

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Timer1.Stop()
        Timer2.Stop()
        End
    End Sub

    Private Sub godoit()
        Label13.Show()
        Get630Voltages()
        GetTemp()
        Display630Data()
        Label13.Hide()
        ' Restarting Timer1 here makes the next tick count from the end of this pass.
        Timer1.Start()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Timer1.Stop()
        godoit()
    End Sub

    Private Sub Form630_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If WindowState = FormWindowState.Minimized Then
            Me.Visible = False
            Application.DoEvents()
        End If
    End Sub

    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick

        Try
            interval = RegRead("interval")

            ' The registry value is in seconds and Timer1.Interval is in milliseconds, so "5"
            ' becomes 5000.
            If interval * 1000 <> Timer1.Interval Then
                Timer1.Interval = interval * 1000
                TextBox12.Text = interval
                Timer1.Stop()
                Timer1.Start()
            End If
        Catch          'if the registry read fails, keep the current interval
        End Try

    End Sub

    Private Sub TextBox12_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TextBox12.MouseDown
        ' Stopping both timers halts refreshes and registry polling, and this handler does not
        ' restart them.
        Timer1.Stop()
        Timer2.Stop()
        ft = 630
        FormKeyPad2.Show()

    End Sub

    Private Sub GetTemp()

        cputemp0 = 38
        cputemp1 = 38

    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        AboutBox1.Show()
    End Sub
End Class
