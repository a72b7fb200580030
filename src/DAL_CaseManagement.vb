''' <summary>
''' Empty class with only a parameterless constructor and no state.
''' </summary>
Public Class DAL_CaseManagement
     Public Sub New()

    End Sub

End Class
