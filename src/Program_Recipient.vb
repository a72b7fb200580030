''' <summary>
''' Describes one program recipient: name, account number, person ID, program, service type,
''' coordinator email, address and mobility, all as strings.
''' </summary>
Public Class Program_Recipient
    Public Property ClientName As String
    Public Property AccountNo As String
    Public Property PersonId As String
    Public Property Program As String
    Public Property ServiceType As String
    Public Property Coordinator_Email As String
    Public Property Address As String
    Public Property Mobility As String
End Class
