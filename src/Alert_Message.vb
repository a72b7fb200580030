''' <summary>
''' Holds one alert message as strings only: its type, recipient and content, whether it was sent
''' and acknowledged, and the worker's acknowledgement flag and date.
''' </summary>
Public Class Alert_Message
    Public Property Recordno As String
    Public Property Type As String
    Public Property Recipient As String
    Public Property Message_Content As String
    Public Property Sent As String
    Public Property Acknowledged As String
    Public Property StaffID As String
    Public Property WorkerAcknowledged As String
    Public Property WorkerAcknowledgedDate As String
End Class
