''' <summary>
''' Holds one alert group for a person, as filled by getAlertGroups and getAllAlertGroups, with the
''' person's special considerations.
''' </summary>
Public Class Alert_Group
    Public Property RecordNo As String
    Public Property Group As String
    Public Property Notes As String
    Public Property PersonId As String
    Public Property SpecialConsiderations As String
End Class
