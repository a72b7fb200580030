''' <summary>
''' Holds one checklist entry: record number, item, email flag, note, and check date and time, all
''' as strings.
''' </summary>
Public Class DailyCheckItem
    Public Property RecordNumber As String
    Public Property ListItem As String
    Public Property EmailSupervisorAllowed As String
    Public Property InfoNote As String
    Public Property DateChecked As String
    Public Property Timechecked As String
End Class
