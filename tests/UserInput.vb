Imports System.Reflection

''' <summary>
''' A user's touches and clicks on the programs' windows.
''' </summary>
Module UserInput
    ''' <summary>Clicks the buttons of a window by their text, in order.</summary>
    Sub Press(ByVal window As Form, ByVal ParamArray keys As String())
        For Each key In keys
            window.Controls.OfType(Of Button)().Single(Function(b) b.Text = key).PerformClick()
        Next
    End Sub

    ''' <summary>A touch on a control: its MouseDown event.</summary>
    Sub Touch(ByVal control As Control)
        GetType(Control).GetMethod("OnMouseDown", BindingFlags.Instance Or BindingFlags.NonPublic) _
            .Invoke(control, {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)})
    End Sub

    Function OpenForm(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T)().Single()
    End Function
End Module
