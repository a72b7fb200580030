''' <summary>
''' Holds two lists of condition entries: Health_condition holds Diagnosis items and
''' Medical_condition holds Health_condition_Record items. Neither list is created here, so both are
''' Nothing until assigned. Adding to a list before it is assigned throws NullReferenceException.
''' </summary>
Public Class Health_Condition4
    Private _Health_condition As List(Of Diagnosis)
    Public Property Health_condition() As List(Of Diagnosis)
        Get
            Return _Health_condition
        End Get
        Set(ByVal Value As List(Of Diagnosis))
            _Health_condition = Value
        End Set
    End Property

    Private _Medical_condition As List(Of Health_condition_Record)
    Public Property Medical_condition() As List(Of Health_condition_Record)
        Get
            Return _Medical_condition
        End Get
        Set(ByVal Value As List(Of Health_condition_Record))
            _Medical_condition = Value
        End Set
    End Property


End Class
