''' <summary>
''' Polls the board's voltage, fan and temperature tables on a timer, copies each recognised reading
''' into registry values, flags readings outside their limits, and can append a CSV log row. Load680
''' must run first: when no interval is stored yet, it writes the interval, model, limit and logging
''' defaults, then starts two timers. Timer1 fires every Interval seconds and, under ReadingLock,
''' re-reads the tables and runs WriteRegValues, which hands each matched record to CheckWrite.
''' Timer2 rereads the stored interval every ten seconds and rebuilds Timer1 when it changes.
''' </summary>
Module Module680
    Dim vin0 As Long
    Dim vin1 As Long
    Dim vin2 As Long
    Dim vcc As Long
    Dim avcc As Long
    Dim cpucore As Long
    Dim cputemp0 As Integer
    Dim cputemp1 As Integer
    Dim heading As String
    Dim LogFile As String
    Sub Load680()
        Type26 = DMI_.GetVoltage()
        Type27 = DMI_.GetFanSpeed()
        Type28 = DMI_.GetTemperature()

        Try
            ' Interval is zeroed before the read so that a missing or unreadable value leaves it
            ' at 0, which triggers the first-run defaults below.
            Interval = 0
            Interval = RegRead("interval")
        Catch
        End Try
        If Interval = 0 Then
            Dim A As Integer

            Dim X As Integer
            Interval = 5
            RegWrite("interval", 5)
            RegWrite("Model", "680/480/485")
            ' Voltage records are four values wide: an id, then the minimum and maximum limits,
            ' then the current reading; only the limits are copied here.
            For A = 0 To Type26.Count - 1 Step 4
                If Type26(A) = 57 Or Type26(A) = 13 Then
                    RegWrite("Voltage Core MIN", Type26(A + 1))
                    RegWrite("Voltage Core MAX", Type26(A + 2))
                End If
                If Type26(A) = 74 Or Type26(A) = 22 Then
                    RegWrite("Voltage 3.3v MIN", Type26(A + 1))
                    RegWrite("Voltage 3.3v MAX", Type26(A + 2))
                End If
                If Type26(A) = 16 Then
                    RegWrite("Voltage 3.3vSB MIN", Type26(A + 1))
                    RegWrite("Voltage 3.3vSB MAX", Type26(A + 2))
                End If
                If Type26(A) = 77 Or Type26(A) = 19 Then
                    RegWrite("Voltage 12v MIN", Type26(A + 1))
                    RegWrite("Voltage 12v MAX", Type26(A + 2))
                End If
            Next
            ' Temperature records use the same four-value layout as voltages.
            For X = 0 To Type28.Count - 1 Step 4
                If Type28(X) = 60 Or Type28(X) = 25 Then

                    RegWrite("Temperature CPU Core °C MIN", Type28(X + 1))
                    RegWrite("Temperature CPU Core °C MAX", Type28(X + 2))
                End If
                If Type28(X) = 86 Or Type28(X) = 31 Then

                    RegWrite("Temperature System °C MIN", Type28(X + 1))
                    RegWrite("Temperature System °C MAX", Type28(X + 2))
                End If
            Next
            RegWrite("File Logging", "Off")
            RegWrite("LogFileLoc", Myfolder & "\Health Log File " & Environment.UserName & ".csv")
        End If
        Timer1Delegate = New Threading.TimerCallback(AddressOf Timer1Handler)
        Timer2Delegate = New Threading.TimerCallback(AddressOf Timer2Handler)
        ' A due time of 0 makes both timers fire at once; Timer1's period is Interval seconds, so
        ' the default of 5 gives 5000 ms.
        Timer1 = New Threading.Timer(Timer1Delegate, Nothing, 0, Interval * 1000)
        Timer2 = New Threading.Timer(Timer2Delegate, Nothing, 0, 10000)
    End Sub
    Sub WriteLogFile()
        LogFile = RegRead("LogFileLoc")
        ' The heading row is written only when the file is first created, so appended rows never
        ' repeat it.
        If IO.File.Exists(LogFile) Then
            heading = ""
        Else
            heading = "Date, Time, Vcore, +3.3v, +3.3vSB, +12v, Fan1 RPM, Fan2 RPM, CPU Core temp °C, System temp °C"
        End If
        ' The True argument opens the file in append mode, and the writer is closed after each
        ' row.
        Dim logger As New IO.StreamWriter(LogFile, True)
        If heading <> "" Then logger.WriteLine(heading)
        ' Date and time parts are written without zero padding, so five past nine and three
        ' seconds is written 9:5:3.
        logger.Write(Now.Month & "/" & Now.Day & "/" & Now.Year)
        logger.Write(",")
        logger.Write(Now.Hour & ":" & Now.Minute & ":" & Now.Second)
        logger.Write(",")
        ' Columns come from the registry values that WriteRegValues has just stored, in the
        ' heading's order, not from the tables directly.
        logger.Write(RegRead("Voltage Core") & ",")
        logger.Write(RegRead("Voltage +3.3v") & ",")
        logger.Write(RegRead("Voltage +3.3vSB") & ",")
        logger.Write(RegRead("Voltage +12v") & ",")
        logger.Write(RegRead("Fan1 RPM") & ",")
        logger.Write(RegRead("Fan2 RPM") & ",")
        logger.Write(RegRead("Temperature CPU Core °C") & ",")
        logger.Write(RegRead("Temperature System °C"))
        logger.Write(vbCrLf)

        logger.Close()
    End Sub
    Private Sub godoit()
        Try
            Type26 = DMI_.GetVoltage()
            Type27 = DMI_.GetFanSpeed()
            Type28 = DMI_.GetTemperature()
            WriteRegValues()
            ' Logging runs after WriteRegValues because the log row reads those registry values
            ' back.
            If RegRead("File Logging") = "On" Then WriteLogFile()
        Catch ex As Exception
            ' Any failure while reading or writing ends the timers, disposes the tray icon and
            ' restarts the application.
            Timer1.Dispose()
            Timer2.Dispose()
            notifyicon1.Dispose()
            mutex.Close()
            Windows.Forms.Application.Restart()
        End Try
    End Sub


    Private Sub WriteRegValues()
        ' The flag is reset on every pass and set back to yes by CheckWrite when any reading is
        ' out of range, so it reflects only the latest poll; the per-reading Out of Range entries
        ' are not cleared here.
        RegWrite("Out of Range", "no")
        Dim a As Integer
        Dim c As Integer
        Dim d As Integer
        For a = 0 To Type26.Count - 1 Step 4
            If Type26(a) = 57 Or Type26(a) = 13 Then
                CheckWrite("Voltage Core", a, "v", "Voltage Core")
            End If
            If Type26(a) = 74 Or Type26(a) = 22 Then
                CheckWrite("Voltage +3.3v", a, "v", "+3.3v")
            End If
            If Type26(a) = 16 Then
                CheckWrite("Voltage +3.3vSB", a, "v", "+3.3vSB")
            End If
            If Type26(a) = 77 Or Type26(a) = 19 Then
                CheckWrite("Voltage +12v", a, "v", "+12v")
            End If
        Next
        ' Fan records are two values wide, an id then the RPM, so the step is 2.
        For c = 0 To Type27.Count - 1 Step 2
            If Type27(c) = 63 Or Type27(c) = 28 Then
                CheckWrite("Fan1 RPM", c, "f", "Fan1")
            End If
            If Type27(c) = 66 Or Type27(c) = 34 Then
                CheckWrite("Fan2 RPM", c, "f", "Fan2")
            End If
        Next
        For d = 0 To Type28.Count - 1 Step 4

            If Type28(d) = 60 Or Type28(d) = 25 Then

                CheckWrite("Temperature CPU Core °C", d, "t", "CPU Core Temperature")
            End If
            If Type28(d) = 86 Or Type28(d) = 31 Then

                CheckWrite("Temperature System °C", d, "t", "System Temperature")
            End If

        Next
        RegWrite("LastUpdate", Now)
    End Sub
    ''' <summary>
    ''' index is the record's start position in its table; offsets +1, +2 and +3 address the
    ''' minimum, maximum and current reading for voltages and temperatures, and +1 is the RPM for
    ''' fans.
    ''' </summary>
    Private Sub CheckWrite(ByVal key As String, ByVal index As String, ByVal type As String, ByVal desc As String)
        Select Case type
            Case "v"
                ' The value is written only when it differs from the stored one. For example, with
                ' a minimum of 1.0, a maximum of 1.5 and a reading of 1.6, the reading is above
                ' the maximum, so it is stored with the time under Out of Range plus desc.
                If RegRead(key) <> Type26(index + 3) Then RegWrite(key, Type26(index + 3))
                If Type26(index + 3) < Type26(index + 1) Or Type26(index + 3) > Type26(index + 2) Then
                    RegWrite("Out of Range " & desc, Type26(index + 3) & "  " & Now)
                    RegWrite("Out of Range", "yes")
                End If
            Case "f"
                If RegRead(key) <> Type27(index + 1) Then RegWrite(key, Type27(index + 1))
            Case "t"
                If RegRead(key) <> Type28(index + 3) Then RegWrite(key, Type28(index + 3))
                ' Temperatures are checked against the maximum only.
                If Type28(index + 3) > Type28(index + 2) Then
                    RegWrite("Out of Range " & desc, Type28(index + 3) & "  " & Now)
                    RegWrite("Out of Range", "yes")
                End If
        End Select
    End Sub
    Private Sub Timer1Handler(ByVal state As Object)
        ' The lock prevents this poll from running while other code holds ReadingLock.
        SyncLock ReadingLock
            godoit()
        End SyncLock
    End Sub
    Private Sub Timer2Handler(ByVal state As Object)
        ' Because this runs every ten seconds, an interval changed in the registry takes effect
        ' without a restart, and the rebuilt Timer1 fires immediately.
        Dim t As Integer = RegRead("interval")
        If t <> Interval Then
            Interval = t
            Timer1.Dispose()
            Timer1 = New Threading.Timer(Timer1Delegate, Nothing, 0, Interval * 1000)
        End If
    End Sub

End Module
