''' <summary>
''' Reads voltage and temperature values from a hardware chip through port I/O and shows them in
''' text boxes, refreshing on a timer. Load unlocks the chip once, then godoit runs GetData, which
''' fills the shared raw-reading fields, and DisplayData, which scales and formats them. Timer1
''' drives each refresh and is restarted by godoit after every read. Timer2 keeps polling the
''' registry "interval" value in seconds and resets Timer1 whenever that value changes.
''' </summary>
Public Class Form560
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
    ''' Raw register readings, written by GetData and read only by DisplayData.
    ''' </summary>
    Dim vin0 As Int64
    Dim vin1 As Int64
    Dim vin2 As Int64
    Dim vin3 As Int64
    Dim vin4 As Int64
    Dim vin7 As Int64
    Dim temp1 As Int64
    Dim temp2 As Int64

    Private Sub Form560_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Text = Text & " 520/560 v" & version
        Unlock()
        Try
            interval = RegRead("interval")
        Catch
            ' If the registry read fails, the refresh interval falls back to 5 seconds.
            interval = 5
        End Try
        TextBox12.Text = interval
        TextBox12.SelectionStart = 99
        Timer1.Start()
        Timer2.Start()
        Button2.Focus()
        godoit()
    End Sub

    Private Sub GetData()

        Outp(&H2E, &H7)
        Outp(&H2F, 4)

        Outp(&H2E, &H60)
        ' The base address is assembled high byte first, so reads of 2 and &H90 give 2*256 + &H90
        ' = &H290.
        Dim addr As Short = Inp(&H2F) * 256
        Outp(&H2E, &H61)
        addr += Inp(&H2F)

        ' Every value is read through GetData1 from the same base address, using register numbers
        ' 32 to 36, 39, 41 and 42.
        vin0 = GetData1(addr, 32)
        vin1 = GetData1(addr, 33)
        vin2 = GetData1(addr, 34)
        vin3 = GetData1(addr, 35)
        vin4 = GetData1(addr, 36)
        vin7 = GetData1(addr, 39)
        temp1 = GetData1(addr, 41)
        temp2 = GetData1(addr, 42)
    End Sub

    Private Function GetData1(ByVal addr As Object, ByVal reg As Object) As Int64
        ' Selects a register by writing its number to addr+5, then returns the byte read back from
        ' addr+6.
        Outp(addr + 5, reg)
        Return Inp(addr + 6)
    End Function

    Private Sub Unlock()
        ' Un Lock the LPC device
        Outp(&H2E, &H87)
        Outp(&H2E, &H1)
        Outp(&H2E, &H55)
        Outp(&H2E, &H55)
        Outp(&H2E, &H22)
        ' Waits 100 ms after the write sequence, then sets bit 128 of the selected register while
        ' keeping its other bits.
        System.Threading.Thread.Sleep(100)
        Outp(&H2F, Inp(&H2F) Or 128)

        ' Sets the low four bits (&HF) in each of the three registers that follow, keeping their
        ' other bits.
        Outp(&H2E, &H7)
        Outp(&H2F, &H7)
        Outp(&H2E, &H27)
        Outp(&H2F, Inp(&H2F) Or &HF)
        Outp(&H2E, &HBA)
        Outp(&H2F, Inp(&H2F) Or &HF)
        Outp(&H2E, &HC2)
        Outp(&H2F, Inp(&H2F) Or &HF)
    End Sub

    Private Sub Form560_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If Me.WindowState = FormWindowState.Minimized Then
            Me.Visible = False
            Application.DoEvents()
        End If
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        Timer1.Stop()
        Timer2.Stop()
        End
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Timer1 is stopped before reading so no tick fires mid-read; godoit starts it again, so
        ' each interval counts from the end of a read.
        Timer1.Stop()
        godoit()
    End Sub

    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        Try
            interval = RegRead("interval")
            ' The interval is in seconds and Timer1.Interval is in milliseconds, so 5 becomes
            ' 5000.
            If interval * 1000 <> Timer1.Interval Then
                Timer1.Interval = interval * 1000
                TextBox12.Text = interval
                Timer1.Stop()
                Timer1.Start()
            End If
        Catch          'if the registry read fails, keep the current interval
        End Try
    End Sub

    Private Sub TextBox12_MouseDown(ByVal sender As Object, _
                                              ByVal e As System.Windows.Forms.MouseEventArgs) Handles TextBox12.MouseDown
        ' Both timers stop while the keypad is open; nothing in this handler restarts them.
        Timer1.Stop()
        Timer2.Stop()
        FT = 560

        My.Forms.FormKeyPad2.Show()
    End Sub

    Private Sub godoit()
        Label13.Show()
        ' DoEvents lets Label13 paint before the blocking 500 ms sleep and the port reads.
        Application.DoEvents()
        System.Threading.Thread.Sleep(500)
        GetData()
        DisplayData()
        Application.DoEvents()
        Label13.Hide()
        Timer1.Start()
    End Sub

    Private Sub DisplayData()

        ' A raw reading of 200 gives 200*0.016 = 3.2, shown as "3.20". A reading of 0.5 shows as
        ' ".50" under "#.#0" but "0.50" under "0.#0".
        TextBox1.Text = Format(vin0 * 0.016, "#.#0") ' VTT
        TextBox2.Text = Format(vin1 * 0.016, "0.#0") ' VCORE
        TextBox3.Text = Format(vin2 * 0.016, "#.#0") ' +3.3v
        TextBox4.Text = Format(vin3 * 0.0268, "#.#0") ' +5v
        TextBox5.Text = Format(vin4 * 0.064, "##.#0") ' +12v
        TextBox6.Text = Format(vin7 * 0.0268, "#.#0") ' 5v_sb
        ' The temperatures are shown as raw readings, with no scaling applied.
        TextBox7.Text = Format(temp1, "") ' CPU temp
        TextBox8.Text = Format(temp2, "") ' Sys temp
        Button2.Focus()
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        My.Forms.AboutBox1.Show()
    End Sub

End Class
