''' <summary>
''' Status window that Main opens when the hardware tables report model 680.
''' </summary>
Public Class Form680
#Region "Variables"
    Dim model As String
    Dim serial As String
    Dim Biosrev As String
    Dim lineread As String
    Dim interval As String
    Dim ft As Short
    Dim contents As String


#End Region
#Region "Changes"
    'Adding Yes/no bypass to message when shutting down.

#End Region
#Region "Subs"

#End Region

End Class
