''' <summary>
''' A goal of a care plan with its strategies, built like Strategy.
''' </summary>
Public Class Goal
    Public Property GoalId As String
    Public Property GoalName As String
    Public Property Strategies As List(Of Strategy)
    Public Sub New()
    End Sub
    Public Sub New(ByVal id As String, ByVal Name As String)
        GoalId = id
        GoalName = Name
    End Sub
End Class
