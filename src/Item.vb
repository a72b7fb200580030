''' <summary>
''' An activity of a strategy, built like Strategy.
''' </summary>
Public Class Item
    Public Property ItemId As String
    Public Property Activity As String
    Public Sub New()
    End Sub
    Public Sub New(ByVal id As String, ByVal Activity As String)
        ItemId = id
        Me.Activity = Activity
    End Sub
End Class
