''' <summary>
''' About window of both programs (this file is compiled into each): the product name and the
''' program's version, closed by OK.
''' </summary>
Public Class AboutBox1
    Inherits System.Windows.Forms.Form

    Friend WithEvents OKButton As New Button

    Public Sub New()
        Dim title As New Label
        title.Text = "NORVORA Health " & version
        title.SetBounds(20, 20, 220, 20)
        OKButton.Text = "OK"
        OKButton.SetBounds(90, 60, 75, 23)
        Controls.Add(title)
        Controls.Add(OKButton)
        AcceptButton = OKButton
        ClientSize = New Size(260, 100)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        Text = "About NORVORA Health"
    End Sub

    Private Sub OKButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OKButton.Click
        Close()
    End Sub
End Class
