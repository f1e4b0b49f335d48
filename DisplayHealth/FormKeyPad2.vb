''' <summary>
''' On-screen numeric keypad for the refresh interval, shared by DisplayHealth and ChangeInterval.
''' OK with a whole number of seconds, 1 or more, stores it as the registry value interval; Cancel,
''' or OK on an empty entry, stores nothing. Either way the keypad closes and RestartTimers runs,
''' which DisplayHealth gives a body of its own.
''' </summary>
Public Class FormKeyPad2
    Inherits System.Windows.Forms.Form

    Friend WithEvents TextBox1 As New TextBox
    Friend WithEvents ClearButton As New Button
    Friend WithEvents OKButton As New Button
    Friend WithEvents CancelKeyButton As New Button

    Public Sub New()
        TextBox1.ReadOnly = True
        TextBox1.TextAlign = HorizontalAlignment.Right
        TextBox1.SetBounds(10, 10, 170, 20)
        Controls.Add(TextBox1)
        ' Digits 1 to 9 in three rows, then Clear, 0; OK and Cancel below.
        For digit As Integer = 0 To 9
            Dim key As New Button
            Dim place As Integer = IIf(digit = 0, 10, digit - 1)
            key.Text = digit
            key.SetBounds(10 + (place Mod 3) * 60, 40 + (place \ 3) * 40, 50, 32)
            AddHandler key.Click, AddressOf Digit_Click
            Controls.Add(key)
        Next
        ClearButton.Text = "Clear"
        ClearButton.SetBounds(10, 160, 50, 32)
        OKButton.Text = "OK"
        OKButton.SetBounds(10, 200, 80, 32)
        CancelKeyButton.Text = "Cancel"
        CancelKeyButton.SetBounds(100, 200, 80, 32)
        Controls.AddRange(New Control() {ClearButton, OKButton, CancelKeyButton})
        ClientSize = New Size(190, 242)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        TopMost = True
        Text = "Refresh Interval in Seconds"
    End Sub

    Private Sub Digit_Click(ByVal sender As Object, ByVal e As EventArgs)
        TextBox1.Text &= CType(sender, Button).Text
    End Sub

    Private Sub ClearButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ClearButton.Click
        TextBox1.Text = ""
    End Sub

    Private Sub OKButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OKButton.Click
        If TextBox1.Text <> "" AndAlso CLng(TextBox1.Text) >= 1 Then RegWrite("interval", CInt(TextBox1.Text))
        Close()
    End Sub

    Private Sub CancelKeyButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CancelKeyButton.Click
        Close()
    End Sub

    Private Sub FormKeyPad2_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        RestartTimers()
    End Sub

    Partial Private Sub RestartTimers()
    End Sub
End Class
