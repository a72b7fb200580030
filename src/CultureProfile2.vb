''' <summary>
''' Holds six free-form string fields for one profile record, each a private field exposed through a
''' read/write property with no validation, conversion or change notification. Callers can fill and
''' read the properties in any order. An unset property returns Nothing, because that is the default
''' value of a String field in Visual Basic.
''' </summary>
Public Class CultureProfile2
    Dim _CAL_Marital As String
    Public Property CAL_Marital() As String
        Get
            Return _CAL_Marital
        End Get
        Set(ByVal Value As String)
            _CAL_Marital = Value
        End Set
    End Property
    Dim _CAL_Religion As String
    Public Property CAL_Religion() As String
        Get
            Return _CAL_Religion
        End Get
        Set(ByVal Value As String)
            _CAL_Religion = Value
        End Set
    End Property
    Dim _CAL_EmploymentHistory As String
    Public Property CAL_EmploymentHistory() As String
        Get
            Return _CAL_EmploymentHistory
        End Get
        Set(ByVal Value As String)
            _CAL_EmploymentHistory = Value
        End Set
    End Property
    ''' <summary>
    ''' Kept separate from CAL_EmploymentHistory: neither setter copies into the other, so each
    ''' value must be assigned on its own.
    ''' </summary>
    Dim _CAL_EmploymentHistoryAust As String
    Public Property CAL_EmploymentHistoryAust() As String
        Get
            Return _CAL_EmploymentHistoryAust
        End Get
        Set(ByVal Value As String)
            _CAL_EmploymentHistoryAust = Value
        End Set
    End Property
    Dim _CAL_DietaryNeeds As String
    Public Property CAL_DietaryNeeds() As String
        Get
            Return _CAL_DietaryNeeds
        End Get
        Set(ByVal Value As String)
            _CAL_DietaryNeeds = Value
        End Set
    End Property
    Dim _CAL_SpecificCulturalNeeds As String
    Public Property CAL_SpecificCulturalNeeds() As String
        Get
            Return _CAL_SpecificCulturalNeeds
        End Get
        Set(ByVal Value As String)
            _CAL_SpecificCulturalNeeds = Value
        End Set
    End Property
End Class
