Imports System.Reflection
Imports System.Threading
Imports Microsoft.Win32
Imports J2_Health_Controller

''' <summary>
''' The board the tests run on: its settings in the registry, its chip registers (set through the
''' inpout32 stand-in's ports) and the controller's board monitors.
''' </summary>
Module Board
    Sub ClearSettings()
        Registry.CurrentUser.DeleteSubKeyTree("software\NORVORA Health", False)
    End Sub

    ''' <summary>A stored value as text, or Nothing.</summary>
    Function Setting(ByVal name As String) As String
        Dim key = Registry.CurrentUser.OpenSubKey("software\NORVORA Health")
        Return If(key Is Nothing, Nothing, key.GetValue(name)?.ToString())
    End Function

    Function Settings(ByVal ParamArray names As String()) As String()
        Return names.Select(AddressOf Setting).ToArray()
    End Function

    Sub SetRegister(ByVal indexPort As Integer, ByVal dataPort As Integer, ByVal index As Integer, ByVal value As Integer)
        Module1.Outp(indexPort, index)
        Module1.Outp(dataPort, value)
    End Sub

    ''' <summary>The hardware monitor's registers at &amp;H295/&amp;H296, from the first index on.</summary>
    Sub SetMonitor(ByVal first As Integer, ByVal ParamArray values As Integer())
        For i = 0 To values.Length - 1
            SetRegister(&H295, &H296, first + i, values(i))
        Next
    End Sub

    Sub WaitUntil(ByVal done As Func(Of Boolean), Optional ByVal seconds As Integer = 15)
        Dim limit = Now.AddSeconds(seconds)
        Do Until done()
            If Now > limit Then Throw New TimeoutException()
            Thread.Sleep(100)
            Windows.Forms.Application.DoEvents()
        Loop
    End Sub

    ''' <summary>Starts the monitor of the model DMI reports, as Main does, and waits for its first pass.</summary>
    Sub StartMonitor()
        Module1.StartUp()
        WaitUntil(Function() Setting("LastUpdate") IsNot Nothing)
    End Sub

    ''' <summary>Waits for the running monitor's next pass.</summary>
    Sub NextPass()
        Registry.CurrentUser.CreateSubKey("software\NORVORA Health").DeleteValue("LastUpdate", False)
        WaitUntil(Function() Setting("LastUpdate") IsNot Nothing)
    End Sub

    ''' <summary>Stops every board monitor's timers, so that no pass runs into the next test.</summary>
    Sub StopMonitors()
        For Each type In GetType(Module1).Assembly.GetTypes()
            For Each field In type.GetFields(BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic)
                If field.FieldType Is GetType(Timer) Then CType(field.GetValue(Nothing), Timer)?.Dispose()
            Next
        Next
        Thread.Sleep(1000)
    End Sub
End Module
