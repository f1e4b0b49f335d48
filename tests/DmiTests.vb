Public Class DmiTests
    <Theory>
    <InlineData("POS", "C94-A", "CPU", "225")>
    <InlineData("POS", "C92-A", "CPU", "680")>
    <InlineData("POS", "i852GM", "CPU", "580")>
    <InlineData("POS", "CN700-8237", "CPU", "520")>
    <InlineData("POS", "945GSE", "CPU", "615")>
    <InlineData("POS 680", "X", "CPU", "680")>
    <InlineData("POS 480", "X", "CPU", "680")>
    <InlineData("POS 485", "X", "CPU", "680")>
    <InlineData("POS 225", "X", "CPU", "225")>
    <InlineData("LC POS", "X", "CPU", "225")>
    <InlineData("POS 425", "X", "CPU", "225")>
    <InlineData("POS 625", "X", "CPU", "225")>
    <InlineData("POS", "X", "Intel(R) Atom(TM)", "630")>
    <InlineData("POS", "X", "CPU", "650")>
    <InlineData("POS 680", "C94", "Atom", "225")>
    Public Sub ModelFollowsBoardThenSystemThenProcessor(ByVal system As String, ByVal board As String, ByVal processor As String, ByVal model As String)
        UseTable(system, board, processor)
        Assert.Equal(model, New DMI.DMI().GetModel())
    End Sub

    <Fact>
    Public Sub ProbesListIdMinimumMaximumReading()
        UseTable("POS", "X", "CPU", Probe(26, 5, 800, 1500, 1200), Fan(63, 3000), Probe(28, 9, 0, 900, 455), Probe(26, 7, 3135, 3465, 3312))
        Dim dmi As New DMI.DMI()
        Assert.Equal(New Object() {CByte(5), 0.8, 1.5, 1.2, CByte(7), 3.135, 3.465, 3.312}, dmi.GetVoltage().ToArray())
        Assert.Equal(New Object() {CByte(63), 3000.0}, dmi.GetFanSpeed().ToArray())
        Assert.Equal(New Object() {CByte(9), 0D, 90D, 45.5D}, dmi.GetTemperature().ToArray())
    End Sub
End Class
