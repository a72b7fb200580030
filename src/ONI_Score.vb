''' <summary>
''' Collects a set of assessment results as text: a total score with 1to5, 6to7 and 8to9 part scores
''' and an i_2 score, a person id, carer and relationship answers, a PP_K10_Score, decision
''' capability, carer sustainability values and nine ONIFProfile slots. Every property is a direct
''' get/set over its own private String, so nothing is summed, parsed or validated here, and each
''' value is Nothing until assigned. No member reads another, so the object holds exactly what the
''' caller put in, whatever the order of assignment.
''' </summary>
Public Class ONI_Score

    ''' <summary>
    ''' l_TotalScore is not the sum of the part scores. With l_1to5Score "3", l_6to7Score "2" and
    ''' l_8to9Score "1", l_TotalScore stays Nothing or keeps its last value until the caller assigns
    ''' "6". Adding the raw strings with + concatenates them in VB, so "3" + "2" gives "32", not 5.
    ''' </summary>
    Private _l_TotalScore As String
    Public Property l_TotalScore() As String
        Get
            Return _l_TotalScore
        End Get
        Set(ByVal Value As String)
            _l_TotalScore = Value
        End Set
    End Property


    Private _l_1to5Score As String
    Public Property l_1to5Score() As String
        Get
            Return _l_1to5Score
        End Get
        Set(ByVal Value As String)
            _l_1to5Score = Value
        End Set
    End Property


    Private _l_6to7Score As String
    Public Property l_6to7Score() As String
        Get
            Return _l_6to7Score
        End Get
        Set(ByVal Value As String)
            _l_6to7Score = Value
        End Set
    End Property


    Private _l_8to9Score As String
    Public Property l_8to9Score() As String
        Get
            Return _l_8to9Score
        End Get
        Set(ByVal Value As String)
            _l_8to9Score = Value
        End Set
    End Property


    ''' <summary>
    ''' i_2Score sits apart from the l_ part scores and is neither included in nor taken from
    ''' l_TotalScore.
    ''' </summary>
    Private _i_2Score As String
    Public Property i_2Score() As String
        Get
            Return _i_2Score
        End Get
        Set(ByVal Value As String)
            _i_2Score = Value
        End Set
    End Property


    ''' <summary>
    ''' The property is PersonId while the field is _Personid. VB treats these names
    ''' case-insensitively, but reflection-based serializers and data binding use the property's
    ''' exact spelling.
    ''' </summary>
    Private _Personid As String
    Public Property PersonId() As String
        Get
            Return _Personid
        End Get
        Set(ByVal Value As String)
            _Personid = Value
        End Set
    End Property


    Private _CarerAvailability As String
    Public Property CarerAvailability() As String
        Get
            Return _CarerAvailability
        End Get
        Set(ByVal Value As String)
            _CarerAvailability = Value
        End Set
    End Property


    Private _PP_K10_Score As String
    Public Property PP_K10_Score() As String
        Get
            Return _PP_K10_Score
        End Get
        Set(ByVal Value As String)
            _PP_K10_Score = Value
        End Set
    End Property


    Private _PP_PersonalSupport As String
    Public Property PP_PersonalSupport() As String
        Get
            Return _PP_PersonalSupport
        End Get
        Set(ByVal Value As String)
            _PP_PersonalSupport = Value
        End Set
    End Property


    Private _PP_Relationships_KeepUp As String
    Public Property PP_Relationships_KeepUp() As String
        Get
            Return _PP_Relationships_KeepUp
        End Get
        Set(ByVal Value As String)
            _PP_Relationships_KeepUp = Value
        End Set
    End Property


    Private _PP_Relationships_Problem As String
    Public Property PP_Relationships_Problem() As String
        Get
            Return _PP_Relationships_Problem
        End Get
        Set(ByVal Value As String)
            _PP_Relationships_Problem = Value
        End Set
    End Property


    ''' <summary>
    ''' HC_Med_Coop also appears on Health_Condition5. The two are separate storage, and setting one
    ''' does not change the other.
    ''' </summary>
    Private _HC_Med_Coop As String
    Public Property HC_Med_Coop() As String
        Get
            Return _HC_Med_Coop
        End Get
        Set(ByVal Value As String)
            _HC_Med_Coop = Value
        End Set
    End Property


    Private _PP_Relationships_SP As String
    Public Property PP_Relationships_SP() As String
        Get
            Return _PP_Relationships_SP
        End Get
        Set(ByVal Value As String)
            _PP_Relationships_SP = Value
        End Set
    End Property


    ''' <summary>
    ''' DESCRIPTION is a single free-text value with no relation to the score fields.
    ''' </summary>
    Private _DESCRIPTION As String
    Public Property DESCRIPTION() As String
        Get
            Return _DESCRIPTION
        End Get
        Set(ByVal Value As String)
            _DESCRIPTION = Value
        End Set
    End Property


    Private _LAP_DecisionCapable As String
    Public Property LAP_DecisionCapable() As String
        Get
            Return _LAP_DecisionCapable
        End Get
        Set(ByVal Value As String)
            _LAP_DecisionCapable = Value
        End Set
    End Property


    Private _C_General_NeedForCarer As String
    Public Property C_General_NeedForCarer() As String
        Get
            Return _C_General_NeedForCarer
        End Get
        Set(ByVal Value As String)
            _C_General_NeedForCarer = Value
        End Set
    End Property


    Private _C_Issues_Sustainability As String
    Public Property C_Issues_Sustainability() As String
        Get
            Return _C_Issues_Sustainability
        End Get
        Set(ByVal Value As String)
            _C_Issues_Sustainability = Value
        End Set
    End Property


    ''' <summary>
    ''' CarerSustainabilityScore is not derived from C_Issues_Sustainability or
    ''' C_General_NeedForCarer; each value is kept as assigned.
    ''' </summary>
    Private _CarerSustainabilityScore As String
    Public Property CarerSustainabilityScore() As String
        Get
            Return _CarerSustainabilityScore
        End Get
        Set(ByVal Value As String)
            _CarerSustainabilityScore = Value
        End Set
    End Property


    ''' <summary>
    ''' The nine ONIFProfile fields are separate strings, not an array. Code that walks them must
    ''' name each of ONIFProfile1 to ONIFProfile9, and adding a tenth means adding another property.
    ''' </summary>
    Private _ONIFProfile1 As String
    Public Property ONIFProfile1() As String
        Get
            Return _ONIFProfile1
        End Get
        Set(ByVal Value As String)
            _ONIFProfile1 = Value
        End Set
    End Property


    Private _ONIFProfile2 As String
    Public Property ONIFProfile2() As String
        Get
            Return _ONIFProfile2
        End Get
        Set(ByVal Value As String)
            _ONIFProfile2 = Value
        End Set
    End Property


    Private _ONIFProfile3 As String
    Public Property ONIFProfile3() As String
        Get
            Return _ONIFProfile3
        End Get
        Set(ByVal Value As String)
            _ONIFProfile3 = Value
        End Set
    End Property


    Private _ONIFProfile4 As String
    Public Property ONIFProfile4() As String
        Get
            Return _ONIFProfile4
        End Get
        Set(ByVal Value As String)
            _ONIFProfile4 = Value
        End Set
    End Property


    Private _ONIFProfile5 As String
    Public Property ONIFProfile5() As String
        Get
            Return _ONIFProfile5
        End Get
        Set(ByVal Value As String)
            _ONIFProfile5 = Value
        End Set
    End Property


    Private _ONIFProfile6 As String
    Public Property ONIFProfile6() As String
        Get
            Return _ONIFProfile6
        End Get
        Set(ByVal Value As String)
            _ONIFProfile6 = Value
        End Set
    End Property


    Private _ONIFProfile7 As String
    Public Property ONIFProfile7() As String
        Get
            Return _ONIFProfile7
        End Get
        Set(ByVal Value As String)
            _ONIFProfile7 = Value
        End Set
    End Property


    Private _ONIFProfile8 As String
    Public Property ONIFProfile8() As String
        Get
            Return _ONIFProfile8
        End Get
        Set(ByVal Value As String)
            _ONIFProfile8 = Value
        End Set
    End Property

    Private _ONIFProfile9 As String
    Public Property ONIFProfile9() As String
        Get
            Return _ONIFProfile9
        End Get
        Set(ByVal Value As String)
            _ONIFProfile9 = Value
        End Set
    End Property

End Class
