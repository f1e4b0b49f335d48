''' <summary>
''' Status window Main opens when hardware tables report model 580.
''' </summary>
Public Class Form580
#Region "Variables"
    Dim model As String
    Dim serial As String
    Dim Biosrev As String
    Dim lineread As String
    Dim interval As String
    Dim contents As String
    Dim baseSMBusAddr As Integer = &H500
    Dim v1, v2, v3, v4, v5, v6, v7, vcorea, vcoreb As Long
    Dim cputemp, systemp As Integer
    Dim fanspeed As Long

#End Region
#Region "Changes"

#End Region
#Region "Subs"
    Private Sub Form580_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Text = Text & " 580 v" & version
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

    Private Sub godoit()
        Label13.Show()
        Application.DoEvents()
        Get580Voltages()
        GetTemps()
        DisplayData()
        Label13.Hide()
        ' Timer1 restarts only here, so the interval counts from the end of a read.
        Timer1.Start()
    End Sub

    ''' <summary>
    ''' As Module580: register &amp;H4E picks the bank, then successive reads of &amp;H296 take
    ''' consecutive registers from &amp;H60 (bank 0) and &amp;H50 (bank 5).
    ''' </summary>
    Private Sub Get580Voltages()
        Outp(&H295, &H4E)
        Outp(&H296, 0)
        Outp(&H295, &H60)
        vcorea = Inp(&H296)
        vcoreb = Inp(&H296)
        v1 = Inp(&H296)
        v2 = Inp(&H296)
        v3 = Inp(&H296)
        v4 = Inp(&H296)
        v5 = Inp(&H296)
        Outp(&H295, &H4E)
        Outp(&H296, 5)
        Outp(&H295, &H50)
        v6 = Inp(&H296)
        v7 = Inp(&H296)
    End Sub

    Private Sub GetTemps()
        cputemp = SendCommand(&H30)
        systemp = SendCommand(&H1)
        fanspeed = SendCommand(&H21)
    End Sub

    ''' <summary>
    ''' One SMBus read, as Module580 sends it: waits for the bus, sends the command, polls the status
    ''' until it settles, repeats on an error bit (&amp;HC), three times at most, and returns the data
    ''' register.
    ''' </summary>
    Private Function SendCommand(ByVal Command As Integer) As Integer
        Dim status As Integer
        Dim BusyLoop As Integer = 0
        Do
            status = Inp(baseSMBusAddr + 0)
        Loop While (status And 1) = 1
        Do
            Outp(baseSMBusAddr + 0, &HBF)
            Outp(baseSMBusAddr + 4, &H7B)
            Outp(baseSMBusAddr + 3, Command)
            Outp(baseSMBusAddr + 2, &H48)
            Do
                System.Threading.Thread.Sleep(100)
                status = Inp(baseSMBusAddr + 0)
            Loop While status = 0 OrElse (status And 1) <> 0
            BusyLoop += 1
        Loop While (status And &HC) <> 0 AndAlso BusyLoop < 3
        Return Inp(baseSMBusAddr + 5)
    End Function

    Private Sub DisplayData()
        ' The same scaling and formats as the values Module580 stores.
        TextBox1.Text = Format(v1 * 0.016, "#.#0")
        TextBox2.Text = Format(v2 * 0.02672, "#.#0")
        TextBox3.Text = Format(v3 * 0.0608, "##.#0")
        TextBox4.Text = Format(v4 * 0.3445, "-##.#0")
        TextBox5.Text = Format(v5 * 0.0228, "-#.#0")
        TextBox6.Text = Format(v6 * 0.02455, "#.#0")
        TextBox7.Text = Format(v7 * 0.016, "#.#0")
        TextBox8.Text = Format(vcorea * 0.016, "#.#0")
        TextBox9.Text = cputemp
        TextBox10.Text = systemp
        TextBox11.Text = Math.Truncate(491520 / fanspeed)
        Button2.Focus()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Timer1.Stop()
        godoit()
    End Sub

    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        ' Polls the registry so a new interval saved by the keypad window takes effect.
        Try
            interval = RegRead("interval")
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
        Timer1.Stop()
        Timer2.Stop()
        ft = 580
        My.Forms.FormKeyPad2.Show()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Timer1.Stop()
        Timer2.Stop()
        End
    End Sub

    Private Sub Form580_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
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
