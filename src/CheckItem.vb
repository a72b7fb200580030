''' <summary>
''' Pairs an item identifier with its item name, both held as strings.
''' </summary>
Public Class CheckItem
    Public Property ItemId As String
    Public Property ItemName As String
End Class
