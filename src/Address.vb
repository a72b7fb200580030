''' <summary>
''' Used only as the type of a property; the code sets none of its members.
''' </summary>
Public Class Address
End Class
