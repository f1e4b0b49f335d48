''' <summary>
''' Status window Main opens when hardware tables report model 225.
''' </summary>
Public Class Form225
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

#End Region
#Region "Subs"

#End Region

End Class
