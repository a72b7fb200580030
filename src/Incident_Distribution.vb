''' <summary>
''' Pairs a staff value with a default assignee, both kept as strings.
''' </summary>
Public Class Incident_Distribution
    Public Property Staff As String
    Public Property DefaultAssignee As String
End Class
