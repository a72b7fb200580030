''' <summary>
''' Holds one agency service name with its record number, both as strings.
''' </summary>
Public Class AgencyServices
    Public Property RecordNumber As String
    Public Property AgencyService As String
End Class
