Partial Class FormKeyPad2
    ''' <summary>
    ''' Starts again the timers of the status window that set ft before it opened the keypad; its
    ''' Timer2 poll then applies the stored interval.
    ''' </summary>
    Private Sub RestartTimers()
        Select Case ft
            Case 225 : My.Forms.Form225.Timer1.Start() : My.Forms.Form225.Timer2.Start()
            Case 560 : My.Forms.Form560.Timer1.Start() : My.Forms.Form560.Timer2.Start()
            Case 580 : My.Forms.Form580.Timer1.Start() : My.Forms.Form580.Timer2.Start()
            Case 615 : My.Forms.Form615.Timer1.Start() : My.Forms.Form615.Timer2.Start()
            Case 630 : My.Forms.Form630.Timer1.Start() : My.Forms.Form630.Timer2.Start()
            Case 650 : My.Forms.Form650.Timer1.Start() : My.Forms.Form650.Timer2.Start()
            Case 680 : My.Forms.Form680.Timer1.Start() : My.Forms.Form680.Timer2.Start()
        End Select
    End Sub
End Class
