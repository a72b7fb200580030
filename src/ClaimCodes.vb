''' <summary>
''' Describes one claim code by its text, node and item strings, along with an agency service node
''' and a list of AgencyServices entries.
''' </summary>
Public Class ClaimCodes
    Public Property RecordNumber As String
    Public Property ClaimText As String
    Public Property ClaimNode As String
    Public Property ClaimItem As String
    Public Property AgencyServiceNode As String
    Public Property AgencyServices As List(Of AgencyServices)
End Class
