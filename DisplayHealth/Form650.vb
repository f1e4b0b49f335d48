''' <summary>
''' Reads a set of registers from an embedded controller through two I/O ports and shows them as raw
''' counts, scaled voltages and fan speeds in text boxes. Read_WPC8763_EC does one handshake per
''' register. GoDoIt reads the fixed register set, formats each value and restarts both timers.
''' Timer1 repeats the read, and Timer2 rereads the interval from the registry and resets Timer1
''' when it changes. Touching the interval box stops both timers and opens a keypad form.
''' </summary>
Public Class Form650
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
    Private Sub Form650_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Me.Text = Me.Text & " 650 v" & version


        Try
            interval = RegRead("interval")
        Catch
            ' This is the fallback when RegRead throws; interval is a String, so it holds "5".
            ' Timer1's interval is only taken from the registry value later, in Timer2_Tick.
            interval = 5
        End Try
        TextBox12.Text = interval
        TextBox12.SelectionStart = 99
        GoDoIt()
        Timer1.Start()

        Button2.Focus()
        Application.DoEvents()


    End Sub

    Function Read_WPC8763_EC(ByVal index As Byte) As Byte
        ' Declare function and some variables
        Dim ByteRead As Byte
        Dim i As Integer
        Dim timeout As Integer


        ' Sends read command &H80 to port &H66, then polls status bit &H2 until it clears so the
        ' controller can accept the index. The wait gives up after more than 8912 polls.
        Call Outp(&H66, &H80) ' set command register to access index


        Do
            i = Inp(&H66) And &H2
            If i = 0 Then Exit Do
            timeout = timeout + 1
            If timeout > 8912 Then GoTo exit_from_function
        Loop


        ' write to I/O port to which controller chip is mapped
        Call Outp(&H62, index)


        ' The counter is reset so that the wait for status bit &H1 has its own budget before the
        ' byte is read from port &H62.
        timeout = 0
        Do

            ' wait for Output buffer full
            i = Inp(&H66) And &H1

            ' Read byte from I/O port
            If i = 1 Then ByteRead = Inp(&H62) : Exit Do


            timeout = timeout + 1
            If timeout > 8912 Then GoTo exit_from_function
        Loop


exit_from_function:
        ' ByteRead keeps its default of 0 when either wait gives up, so a timeout shows as a zero
        ' reading.
        Read_WPC8763_EC = ByteRead
    End Function

    Function Write_WPC8763_EC(ByVal index As Byte, ByVal data As Byte) As Byte
        ' Declare function and some variables
        Dim i As Integer
        Dim timeout As Integer


        ' Uses the same handshake with command &H81. The index and the data are each written only
        ' after bit &H2 clears, and the function leaves silently if the 8193 polls of a loop run
        ' out.
        Outp(&H66, &H81) ' set command register to access index

        For timeout = 0 To 8192
            If (Inp(&H66) And &H2) = 0 Then
                Outp(&H62, index)
                GoTo exit_timeout_for
            End If
        Next timeout
        Exit Function


exit_timeout_for:


        ' write data to I/O port to which controller chip is mapped
        For timeout = 0 To 8192
            If (Inp(&H66) And &H2) = 0 Then
                Outp(&H62, data)
                GoTo exit_timeout_for2
            End If
        Next timeout
        Exit Function


exit_timeout_for2:


        ' Waits for the controller to take the data byte; after 8192 busy polls, Label22 shows
        ' "Error".
        Do

            If (Inp(&H66) And &H2) <> 0 Then

                i = i + 1
                If i = 8192 Then
                    Label22.Text = "Error"
                    Exit Do
                End If
            Else
                Exit Do
            End If
        Loop

    End Function


    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        ' GoDoIt restarts Timer1, so a tick never overlaps a read and the next interval counts
        ' from its end. Timer2, the registry poll, runs on.
        Timer1.Stop()
        GoDoIt()
    End Sub

    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        Try
            interval = RegRead("interval")
            ' The registry value is in seconds and Timer1.Interval is in milliseconds, so "5"
            ' becomes 5000. Timer1 is restarted only on a change, so its countdown isn't reset on
            ' every poll.
            If interval * 1000 <> Timer1.Interval Then
                Timer1.Interval = interval * 1000
                TextBox12.Text = interval
                Timer1.Stop()
                Timer1.Start()
            End If
        Catch          'if the registry read fails, keep the current interval
        End Try
    End Sub

    Private Sub GoDoIt()
        Label13.Show()

        TextBox1.Text = CStr(Read_WPC8763_EC(&HB2))
        TextBox2.Text = CStr(Read_WPC8763_EC(&HB4))
        ' Each count is 0.008, so a reading of 125 shows as 1.000.
        TextBox5.Text = Format(CDec(Read_WPC8763_EC(&HB0) * 0.008), "#.##0")
        TextBox6.Text = Format(CDec(Read_WPC8763_EC(&HB1) * 0.008), "#.##0")
        ' Each count is 3.3/256. The &HA0 result is doubled and the &HA3 result is multiplied by
        ' 11, so a count of 128 gives 1.65, 3.30 and 18.15, shown as 18.2.
        TextBox7.Text = Format(CDec(Read_WPC8763_EC(&HA0) * 3.3 / 256) * 2, "#.#0")
        TextBox8.Text = Format(CDec(Read_WPC8763_EC(&HA1) * 3.3 / 256), "#.#0")
        TextBox9.Text = Format(CDec(Read_WPC8763_EC(&HA2) * 3.3 / 256), "#.#0")
        TextBox10.Text = Format(CDec(Read_WPC8763_EC(&HA3) * 3.3 / 256) * 11, "##.0")
        ' A count of 255 is shown as "Off". Otherwise the speed is 1350000/(2*count), so 135 gives
        ' 5000. The register is read a second time to get that value.
        If Read_WPC8763_EC(&HB3) = 255 Then
            TextBox3.Text = "Off"
        Else
            TextBox3.Text = Format(1350000 / (Read_WPC8763_EC(&HB3) * 2), "0")
        End If
        If Read_WPC8763_EC(&HB5) = 255 Then
            TextBox4.Text = "Off"
        Else
            TextBox4.Text = Format(1350000 / (Read_WPC8763_EC(&HB5) * 2), "0")
        End If
        Label13.Hide()
        ' Starting the timer here means the next Timer1 tick counts from the end of this read.
        Timer1.Start()
        Timer2.Start()

        Button2.Focus()
    End Sub

    Private Sub Button2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Button2.Click

        ' Stopping both timers before End keeps any tick from running while the application
        ' terminates.
        Timer1.Stop()
        Timer2.Stop()
        End
    End Sub
    Private Sub Form650_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If WindowState = FormWindowState.Minimized Then
            ' The window is hidden when minimized, and DoEvents lets that take effect at once.
            Me.Visible = False
            Application.DoEvents()
        End If

    End Sub

    Private Sub TextBox12_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TextBox12.MouseDown
        ' Both timers stay stopped while the keypad is open; within this form, only GoDoIt starts
        ' them again.
        Timer1.Stop()
        Timer2.Stop()
        ft = 650
        FormKeyPad2.Show()
    End Sub


    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        AboutBox1.Show()
    End Sub
End Class
