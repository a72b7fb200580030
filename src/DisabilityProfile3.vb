''' <summary>
''' Holds the remaining CSTDA strings for a profile. These are two further SupportNeeds areas,
''' Domestic and Employment, which follow the seven in DisabilityProfile2, then a group of carer
''' fields, labour status, main income and funding status. Every member is a private String behind a
''' read/write property, with no validation, cross-field rules or change events, so any mix of
''' values can be stored.
''' </summary>
Public Class DisabilityProfile3
    Dim _CSTDA_SupportNeeds_Domestic As String
    Public Property CSTDA_SupportNeeds_Domestic() As String
        Get
            Return _CSTDA_SupportNeeds_Domestic
        End Get
        Set(ByVal Value As String)
            _CSTDA_SupportNeeds_Domestic = Value
        End Set
    End Property
    Dim _CSTDA_SupportNeeds_Employment As String
    Public Property CSTDA_SupportNeeds_Employment() As String
        Get
            Return _CSTDA_SupportNeeds_Employment
        End Get
        Set(ByVal Value As String)
            _CSTDA_SupportNeeds_Employment = Value
        End Set
    End Property
    ''' <summary>
    ''' CSTDA_CarerExists is not consulted by the carer properties that follow. Status,
    ''' relationship, age group and allowance can all be set whatever this field holds, so any rule
    ''' linking them lies outside this class.
    ''' </summary>
    Dim _CSTDA_CarerExists As String
    Public Property CSTDA_CarerExists() As String
        Get
            Return _CSTDA_CarerExists
        End Get
        Set(ByVal Value As String)
            _CSTDA_CarerExists = Value
        End Set
    End Property
    Dim _CSTDA_CarerStatus As String
    Public Property CSTDA_CarerStatus() As String
        Get
            Return _CSTDA_CarerStatus
        End Get
        Set(ByVal Value As String)
            _CSTDA_CarerStatus = Value
        End Set
    End Property
    Dim _CSTDA_CarerRelationship As String
    Public Property CSTDA_CarerRelationship() As String
        Get
            Return _CSTDA_CarerRelationship
        End Get
        Set(ByVal Value As String)
            _CSTDA_CarerRelationship = Value
        End Set
    End Property
    Dim _CSTDA_CarerAgeGroup As String
    Public Property CSTDA_CarerAgeGroup() As String
        Get
            Return _CSTDA_CarerAgeGroup
        End Get
        Set(ByVal Value As String)
            _CSTDA_CarerAgeGroup = Value
        End Set
    End Property
    Dim _CSTDA_CarerAllowance As String
    Public Property CSTDA_CarerAllowance() As String
        Get
            Return _CSTDA_CarerAllowance
        End Get
        Set(ByVal Value As String)
            _CSTDA_CarerAllowance = Value
        End Set
    End Property
    ''' <summary>
    ''' The property is spelled CSTDA_LaborStatus, and code that binds by name must match that
    ''' spelling exactly.
    ''' </summary>
    Dim _CSTDA_LaborStatus As String
    Public Property CSTDA_LaborStatus() As String
        Get
            Return _CSTDA_LaborStatus
        End Get
        Set(ByVal Value As String)
            _CSTDA_LaborStatus = Value
        End Set
    End Property
    Dim _CSTDA_MainIncome As String
    Public Property CSTDA_MainIncome() As String
        Get
            Return _CSTDA_MainIncome
        End Get
        Set(ByVal Value As String)
            _CSTDA_MainIncome = Value
        End Set
    End Property
    ''' <summary>
    ''' Last CSTDA field across the three DisabilityProfile classes; like the others, it reads back
    ''' as Nothing until assigned.
    ''' </summary>
    Dim _CSTDA_FundingStatus As String
    Public Property CSTDA_FundingStatus() As String
        Get
            Return _CSTDA_FundingStatus
        End Get
        Set(ByVal Value As String)
            _CSTDA_FundingStatus = Value
        End Set
    End Property

End Class
