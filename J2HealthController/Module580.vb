Imports System.IO
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports System.Threading

Module Module580

    Dim baseSMBusAddr As Integer = 1280 '' 500 in Hex

    Dim v1 As Long
    Dim v2 As Long
    Dim v3 As Long
    Dim v4 As Long
    Dim v5 As Long
    Dim v6 As Long
    Dim v7 As Long
    Dim vcorea As Long
    Dim vcoreb As Long

    Dim cputemp As Integer
    Dim systemp As Integer
    Dim fanspeed As Long


    Dim heading As String


    Dim LogFile As String

    ''''' SMBus stuff


    Sub Load580()
        Try
            Interval = 0
            ' A missing value throws and leaves Interval at 0, so the defaults below are written;
            ' a stored 0 also rewrites them.
            Interval = RegRead("interval")
        Catch
            '' Reg value does not exist so set the following
        End Try
        If Interval = 0 Then
            Interval = 5 ' Setting default value for loop
            RegWrite("Model", "580")
            RegWrite("interval", 5)
            RegWrite("Temperature CPU °C MAX", "90")
            RegWrite("Temperature System °C MAX", "85")
            RegWrite("Voltage Core MAX", "1.50")
            RegWrite("Voltage Core MIN", "0.95")
            RegWrite("Voltage Battery MIN", "2.50")

            RegWrite("File Logging", "Off")
            RegWrite("LogFileLoc", Myfolder & "\Health Log File " & Environment.UserName & ".csv")
        End If

        Timer1Delegate = AddressOf Timer1Handler
        Timer2Delegate = AddressOf Timer2Handler
        ' Due time 0 takes the first reading at once; with the default of 5 the period is 5000 ms.
        Timer1 = New Threading.Timer(Timer1Delegate, Nothing, 0, Interval * 1000) '' Milliseconds
        Timer2 = New Threading.Timer(Timer2Delegate, Nothing, 0, 10000) '' Milliseconds


    End Sub

    Private Sub Get580Voltages()
        '' Do core voltage first
        Outp(&H295, &H4E)
        ' Register &H4E is written through the &H295/&H296 index/data pair before each group, 0
        ' for the first group and 5 for the second.
        Outp(&H296, 0)
        Outp(&H295, &H60)
        ' Successive reads of &H296 are taken without reselecting a register; their order decides
        ' which variable gets which reading, so they must not be reordered.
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


    Private Sub WriteRegValues()
        ' Reset on every pass and set to "yes" by any failing check, so it reflects only this
        ' pass; the per-item alarm entries keep the last alarm.
        RegWrite("Out of Range", "no")
        CheckWrite("Voltage +3.3v", Format(v1 * 0.016, "#.#0"), "v", 3.3, "3.3v")
        CheckWrite("Voltage +5v", Format(v2 * 0.02672, "#.#0"), "v", 5.0, "5")
        CheckWrite("Voltage +12v", Format(v3 * 0.0608, "##.#0"), "v", 12, "12v")
        ' The format adds a literal minus sign: raw 35 gives 12.0575, stored as "-12.06".
        CheckWrite("Voltage -12v", Format(v4 * 0.3445, "-##.#0"), "-v", -12, "-12v")

        CheckWrite("Voltage -5v", Format(v5 * 0.0228, "-#.#0"), "-v", -5, "-5v")

        CheckWrite("Voltage +5vsb", Format(v6 * 0.02455, "#.#0"), "v", 5.0, "5vsb")
        CheckWrite("Voltage Battery", Format(v7 * 0.016, "#.#0"), "v", 3.3, "Battery")
        ' With limit 1.07 the accepted band is 1.0165 to 1.1235.
        CheckWrite("Voltage Core", Format(vcorea * 0.016, "#.#0"), "v", 1.07, "Core")

        ' The Integer readings are converted to String for the data parameter.
        CheckWrite("Temperature CPU Core °C", cputemp, "t", 90, "CPU Temperature")
        CheckWrite("Temperature System °C", systemp, "t", 85, "System temperature")


        ' Raw 200 gives 2457.6, truncated to 2457. A raw value of 246 or more gives under 2000 RPM
        ' and raises the alarm.
        CheckWrite("Fan1 RPM", Math.Truncate(491520 / fanspeed), "f", 2000, "Fan Speed")


        RegWrite("LastUpdate", Now)


    End Sub

    Public Sub WriteLogFile()

        LogFile = RegRead("LogFileLoc")
        ' The heading is written only for a new file; StreamWriter in append mode creates it.
        If File.Exists(LogFile) Then
            heading = ""
        Else
            heading = "Date, Time, V+3.3v, V+5v, V+12v, V-12v, V-5v, V5vsb, Vbattery, Vcore, CPU temp °C, System temp °C, Fan Speed RPM"
        End If
        Dim writer As System.IO.StreamWriter
        writer = New System.IO.StreamWriter(LogFile, True)
        If heading <> "" Then writer.WriteLine(heading)
        writer.Write(Now.Month & "/" & Now.Day & "/" & Now.Year)
        writer.Write(",")
        writer.Write(Now.Hour & ":" & Now.Minute & ":" & Now.Second)
        writer.Write(",")

        writer.Write(RegRead("Voltage +3.3v") & ",")
        writer.Write(RegRead("Voltage +5v") & ",")
        writer.Write(RegRead("Voltage +12v") & ",")
        writer.Write(RegRead("Voltage -12v") & ",")
        writer.Write(RegRead("Voltage -5v") & ",")
        writer.Write(RegRead("Voltage +5vsb") & ",")
        writer.Write(RegRead("Voltage Battery") & ",")
        writer.Write(RegRead("Voltage Core") & ",")
        writer.Write(RegRead("Temperature CPU Core °C") & ",")
        writer.Write(RegRead("Temperature System °C") & ",")
        writer.Write(RegRead("Fan1 RPM"))

        writer.Write(vbCrLf)
        writer.Close()

    End Sub


    Private Sub godoit()
        ' Both reads must come before WriteRegValues, which uses these module fields, and logging
        ' follows because it reads the values back from the registry.
        Get580Voltages()
        GetTemps()
        WriteRegValues()
        Try
            If RegRead("File Logging") = "On" Then WriteLogFile()
        Catch          ' a log file that cannot be written (locked, or its folder gone) misses this row
        End Try
    End Sub

    Private Sub Timer1Handler(ByVal state As Object)
        SyncLock ReadingLock
            godoit()
        End SyncLock
    End Sub

    Private Sub GetTemps()
        cputemp = SendCommand(&H30)
        systemp = SendCommand(&H1)
        fanspeed = SendCommand(&H21)
    End Sub

    Private Function SendCommand(ByVal Command As Integer) As Integer
        Dim status As Integer
        Dim BusyLoop As Integer = 0

        ''wait for the bus to be non-busy
        Do
            ' Bit 0 of the status register marks the bus busy; a new command starts only once it
            ' is clear.
            status = Inp(baseSMBusAddr + 0)
        Loop While (status And 1) = 1
        ' The whole transaction is repeated while status bit 2 or 3 (&HC) is set after it
        ' completes, three times at most, since a device that does not answer keeps bit 2 set.
        Do
            '' Clear the status register
            Outp(baseSMBusAddr + 0, &HBF)

            Outp(baseSMBusAddr + 4, &H7B)

            ''The command (SMBus calls it the Command) to send to the slave
            Outp(baseSMBusAddr + 3, Command)

            Outp(baseSMBusAddr + 2, &H48)

            ' Polls every 100 ms until the status is nonzero with the busy bit clear. Neither this
            ' loop nor the wait for the bus has a bound, so the call returns only once the status
            ' settles, and the timer thread waits meanwhile.
            Do
                System.Threading.Thread.Sleep(100)

                status = Inp(baseSMBusAddr + 0)


            Loop While status = 0 OrElse (status And 1) <> 0
            BusyLoop += 1
        Loop While (status And &HC) <> 0 AndAlso BusyLoop < 3


        '' Put the value of the Data Register into the return value
        Return Inp(baseSMBusAddr + 5)

    End Function

    Private Sub CheckWrite(ByVal key As String, ByVal data As String, ByVal type As String, ByVal limit As Decimal, ByVal desc As String)
        If RegRead(key) <> data Then
            RegWrite(key, data)
        End If

        ''make sure the current voltage is greater than 95% / less than 105% of the expected
        Select Case type
            Case "v"
                ' With limit 5.0 the accepted band is 4.75 to 5.25 inclusive. CDec throws if data
                ' is not a number.
                If CDec(data) > limit * 1.05# Or CDec(data) < limit * 0.95# Then
                    RegWrite("Out of Range " & desc, data & "  " & Now)
                    RegWrite("Out of Range", "yes")
                End If

            Case "-v"
                If CDec(data) < limit * 1.05# Or CDec(data) > limit * 0.95# Then
                    RegWrite("Out of Range " & desc, data & "  " & Now)
                    RegWrite("Out of Range", "yes")
                End If


            Case "t"
                ''make sure the current temperature is less than the limit
                If CDec(data) >= limit Then
                    RegWrite("Out of Range " & desc, data & "  " & Now)
                    RegWrite("Out of Range", "yes")
                End If

            Case "f"
                ''make sure the any fans are running
                If CDec(data) < limit Then
                    RegWrite("Out of Range " & desc, data & "  " & Now)
                    RegWrite("Out of Range", "yes")
                End If


        End Select

    End Sub
    Private Sub Timer2Handler(ByVal state As Object)
        Dim newSetting As Integer
        newSetting = RegRead("interval")
        If newSetting <> Interval Then ''see if the frequency has been changed
            Interval = newSetting
            ' The new timer has due time 0, so a changed interval triggers an immediate reading.
            Timer1.Dispose()
            Timer1 = New Threading.Timer(Timer1Delegate, Nothing, 0, Interval * 1000) '' Milliseconds
        End If

    End Sub

End Module
