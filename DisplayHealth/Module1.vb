' Starts the program and holds state the forms share: the version shown in titles, the ft code set
' before the keypad opens, the DMI reader and its result lists, and port read and write calls
' bound from a native library.
Imports DMI

Module Module1
#Region "Variables"
    Public model, Biosrev As String
    Public lineread As String
    Public interval As Integer
    Public version As String = "2.2"
    Public ft As Short
    Public BBIType2, PIType4, SIType1 As String
    Private contents As String = ""

    Public Type26, Type27, Type28 As New ArrayList

    Public DMI_ As New DMI.DMI

    Public Declare Sub Outp Lib "inpout32.dll" Alias "Out32" (ByVal PortAddress As Integer, ByVal Value As Integer)

    Public Declare Function Inp Lib "inpout32.dll" Alias "Inp32" (ByVal PortAddress As Integer) As Integer

#End Region
    Sub Main()
        ' An unmatched model string runs no form, so Main returns and the program exits.
        Select Case DMI_.GetModel
            Case "680"
                Application.Run(Form680)
            Case "225"
                Application.Run(Form225)
            Case "580"
                Application.Run(Form580)
            Case "615"
                Application.Run(Form615)
            Case "630"
                Application.Run(Form630)
            Case "560", "520"
                Application.Run(Form560)
            Case "650"
                Application.Run(Form650)
        End Select
    End Sub
End Module
