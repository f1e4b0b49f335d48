' Takes periodic voltage and temperature readings for the 225 model family, stores them as
' registry values and, when file logging is on, appends them to a CSV file. Load225 seeds defaults
' and limits on a first run, then starts two timers. Timer1 takes a reading every Interval seconds
' under ReadingLock, and Timer2 checks the registry every ten seconds for a changed interval.
' Readings arrive as flat lists with four entries per sensor: an id, a minimum, a maximum and the
' current value. Any failure while reading restarts the whole application.
Option Explicit On

Imports System.Threading

Module Module225
    Dim cputemp0 As Integer
    Dim cputemp1 As Integer
    Dim heading As String
    Dim LogFile As String

    Public Sub Load225()


        Type26 = DMI_.GetVoltage()
        Type28 = DMI_.GetTemperature()
        Dim counter As Integer
        Try
            ' A missing or unreadable interval leaves Interval at 0, which is treated as a first
            ' run. A stored 0 is handled the same way and rewrites every default and limit.
            Interval = 0
            Interval = RegRead("interval")
        Catch
        End Try
        If Interval = 0 Then
            Interval = 5
            RegWrite("interval", 5)
            RegWrite("Model", "225/425/625")

            ' Each sensor takes four slots, so the loop steps by 4 and reads the limits at offsets
            ' 1 and 2. The id at offset 0 selects the registry name.
            For counter = 0 To Type26.Count - 1 Step 4

                If Type26(counter) = 5 Then
                    RegWrite("Voltage Core MIN", Type26(counter + 1))
                    RegWrite("Voltage Core MAX", Type26(counter + 2))

                End If

                If Type26(counter) = 7 Then
                    RegWrite("Voltage 3.3v MIN", Type26(counter + 1))
                    RegWrite("Voltage 3.3v MAX", Type26(counter + 2))

                End If

                If Type26(counter) = 8 Then
                    RegWrite("Voltage +5v MIN", Type26(counter + 1))
                    RegWrite("Voltage +5v MAX", Type26(counter + 2))

                End If

                If Type26(counter) = 6 Then
                    RegWrite("Voltage 12v MIN", Type26(counter + 1))
                    RegWrite("Voltage 12v MAX", Type26(counter + 2))

                End If

            Next

            For counter = 0 To Type28.Count - 1 Step 4

                If Type28(counter) = 9 Then
                    RegWrite("Temperature CPU Core °C MIN", Type28(counter + 1))
                    RegWrite("Temperature CPU Core °C MAX", Type28(counter + 2))
                End If

                If Type28(counter) = 10 Then
                    RegWrite("Temperature System °C MIN", Type28(counter + 1))
                    RegWrite("Temperature System °C MAX", Type28(counter + 2))

                End If

            Next

            RegWrite("File Logging", "Off")
            ' The default log name is built from the Documents folder and the current user name.
            RegWrite("LogFileLoc", Myfolder & "\Health Log File " & Environment.UserName & ".csv")

        End If

        Timer1Delegate = New TimerCallback(AddressOf Timer1Handler)
        Timer2Delegate = New TimerCallback(AddressOf Timer2Handler)
        ' Both timers use due time 0, so the first reading and the first interval check happen
        ' right after loading. With the default interval of 5, Timer1 repeats every 5000 ms.
        Timer1 = New System.Threading.Timer(Timer1Delegate, Nothing, 0, Interval * 1000)
        Timer2 = New System.Threading.Timer(Timer2Delegate, Nothing, 0, 10000)


    End Sub

#Region "Logging to File"

    ''' <summary>
    ''' A reading first refreshes both lists and writes the registry values. Only then is the log
    ''' written, so the log row reads back this tick's values.
    ''' </summary>
    Private Sub godoit()
        Try

            Type26 = DMI_.GetVoltage()
            Type28 = DMI_.GetTemperature()

            WriteRegValues()
            If RegRead("File Logging") = "On" Then
                WriteLogFile()
            End If
        Catch ex As Exception
            ' On any failure the timers and icon are released and the mutex is closed, so the
            ' restarted instance passes the single-instance check.
            Timer1.Dispose()
            Timer2.Dispose()
            notifyicon1.Dispose()
            mutex.Close()
            Application.Restart()

        End Try
    End Sub

    Public Sub WriteLogFile()
        LogFile = (RegRead("LogFileLoc"))

        ' The header is written only when the file does not exist yet; every call appends one data
        ' row.
        If System.IO.File.Exists(LogFile) Then
            heading = ""
        Else
            ' Create and write header line to file
            heading = "Date, Time, Vcore, +3.3v, +5v, +12v, CPU Core temp °C, System temp °C"
        End If


        ' Write the values to the file
        Dim myFile As New IO.StreamWriter(LogFile, True)

        ' Write header line to file
        If Not (heading = "") Then
            myFile.WriteLine(heading)
        End If


        ' Write date and time
        myFile.Write(Now.Month & "/" & Now.Day & "/" & Now.Year)
        myFile.Write(",")
        ' The parts are not zero padded. For example, 9:05:07 is written as 9:5:7, and the date
        ' follows the same month/day/year pattern.
        myFile.Write(Now.Hour & ":" & Now.Minute & ":" & Now.Second)
        myFile.Write(",")


        ' Write each row
        myFile.Write(RegRead("Voltage Core") & ",")
        myFile.Write(RegRead("Voltage +3.3v") & ",")
        myFile.Write(RegRead("Voltage +5v") & ",")
        myFile.Write(RegRead("Voltage +12v") & ",")
        myFile.Write(RegRead("Temperature CPU Core °C") & ",")
        myFile.Write(RegRead("Temperature System °C"))

        myFile.Write(vbNewLine)

        ' Close the file
        myFile.Close()
    End Sub

    Private Sub WriteRegValues()
        Dim counter As Integer
        ' The overall flag is cleared on each pass and set again by CheckWrite, so it reflects
        ' only the latest reading. Per-sensor out-of-range entries are never cleared here, so they
        ' keep the last time each limit was crossed.
        RegWrite("Out of Range", "no")

        For counter = 0 To Type26.Count - 1 Step 4
            If Type26(counter) = 5 Then
                CheckWrite("Voltage Core", counter, "v", "Voltage Core")

            End If

            If Type26(counter) = 7 Then
                CheckWrite("Voltage +3.3v", counter, "v", "+3.3v")
            End If

            If Type26(counter) = 8 Then
                CheckWrite("Voltage +5v", counter, "v", "+5v")
            End If

            If Type26(counter) = 6 Then
                CheckWrite("Voltage +12v", counter, "v", "+12v")
            End If

        Next

        For counter = 0 To Type28.Count - 1 Step 4
            If Type28(counter) = 9 Then
                CheckWrite("Temperature CPU Core °C", counter, "t", "CPU Core Temperature")
            End If

            If Type28(counter) = 10 Then
                CheckWrite("Temperature System °C", counter, "t", "System Temperature")
            End If


        Next

        RegWrite("LastUpdate", Now)

    End Sub


    ''' <summary>
    ''' Offset 3 holds the current value, and the registry is written only when it differs from the
    ''' stored one. Voltages are checked against both limits, temperatures only against the maximum.
    ''' For example, a voltage with minimum 1.0, maximum 1.5 and value 1.6 stores the value with the
    ''' time and sets the overall flag to yes.
    ''' </summary>
    Private Sub CheckWrite(ByVal key As String, ByVal index As String, ByVal type As String, ByVal desc As String)
        Select Case type

            Case "v"
                'This case is for Voltages

                If Not (RegRead(key) = Type26(index + 3)) Then
                    RegWrite(key, Type26(index + 3))
                End If

                If (Type26(index + 3) < Type26(index + 1)) Or (Type26(index + 3) > Type26(index + 2)) Then
                    RegWrite("Out of Range " & desc, Type26(index + 3) & "  " & Now)
                    RegWrite("Out of Range", "yes")
                End If


            Case "t"
                ' This case is for Temperatures

                If Not (RegRead(key) = Type28(index + 3)) Then
                    RegWrite(key, Type28(index + 3))
                End If

                If Type28(index + 3) > Type28(index + 2) Then
                    RegWrite("Out of Range " & desc, Type28(index + 3) & "  " & Now)
                    RegWrite("Out of Range", "yes")
                End If

        End Select

    End Sub

#End Region

#Region "Function Handlers"
    Private Sub Timer1Handler(ByVal state As Object)
        SyncLock ReadingLock
            godoit()
        End SyncLock
    End Sub
    Private Sub Timer2Handler(ByVal state As Object)
        Dim res As Integer
        ' To take effect, a new interval only has to be stored in the registry; it is picked up
        ' within ten seconds.
        res = RegRead("interval")

        If Not (res = Interval) Then
            Interval = res
            ' The old timer is replaced by one with due time 0, so a reading runs at once at the
            ' new period. ReadingLock keeps that reading from overlapping one still in progress.
            Timer1.Dispose()
            Timer1 = New System.Threading.Timer(Timer1Delegate, Nothing, 0, Interval * 1000)
        End If


    End Sub
#End Region


End Module
