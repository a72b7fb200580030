''' <summary>
''' Carries one document's person and document IDs, title, type, file name, category, classification
''' and file content, all as strings.
''' </summary>
Public Class DocData
    Public Property PersonID As String
    Public Property Doc_ID As String
    Public Property Title As String
    Public Property DocType As String
    Public Property FileName As String
    Public Property Category As String
    Public Property Classification As String
    Public Property FileData As String
End Class
