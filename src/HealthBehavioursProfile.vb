''' <summary>
''' Carries a set of health behaviour answers as text: health checks (a flag, the last one and a
''' list), smoking and quitting, alcohol use with drink and binge counts, and malnutrition
''' indicators with a score. Each property simply stores and returns its own String field, with no
''' parsing and no link between fields. All values start as Nothing, and nothing is derived when
''' another field is set.
''' </summary>
Public Class HealthBehavioursProfile
    Private _HBP_HealthChecks As String
    Public Property HBP_HealthChecks() As String
        Get
            Return _HBP_HealthChecks
        End Get
        Set(ByVal Value As String)
            _HBP_HealthChecks = Value
        End Set
    End Property


    Private _HBP_HealthChecks_Last As String
    Public Property HBP_HealthChecks_Last() As String
        Get
            Return _HBP_HealthChecks_Last
        End Get
        Set(ByVal Value As String)
            _HBP_HealthChecks_Last = Value
        End Set
    End Property

    ''' <summary>
    ''' HBP_HealthChecks_List is a single string, not a collection; any separator inside it is up to
    ''' the code that fills it, and this class neither splits nor validates it.
    ''' </summary>
    Private _HBP_HealthChecks_List As String
    Public Property HBP_HealthChecks_List() As String
        Get
            Return _HBP_HealthChecks_List
        End Get
        Set(ByVal Value As String)
            _HBP_HealthChecks_List = Value
        End Set
    End Property

    Private _HBP_Smoking As String
    Public Property HBP_Smoking() As String
        Get
            Return _HBP_Smoking
        End Get
        Set(ByVal Value As String)
            _HBP_Smoking = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting HBP_Smoking does not clear or require HBP_Smoking_Quit. The two are stored
    ''' independently, so contradictory answers are kept exactly as given.
    ''' </summary>
    Private _HBP_Smoking_Quit As String
    Public Property HBP_Smoking_Quit() As String
        Get
            Return _HBP_Smoking_Quit
        End Get
        Set(ByVal Value As String)
            _HBP_Smoking_Quit = Value
        End Set
    End Property

    Private _HBP_Alchohol As String
    Public Property HBP_Alchohol() As String
        Get
            Return _HBP_Alchohol
        End Get
        Set(ByVal Value As String)
            _HBP_Alchohol = Value
        End Set
    End Property

    ''' <summary>
    ''' The drink and binge counts are text, so "3" and "03" are different strings here, and numeric
    ''' comparison needs parsing first.
    ''' </summary>
    Private _HBP_Alchohol_NoDrinks As String
    Public Property HBP_Alchohol_NoDrinks() As String
        Get
            Return _HBP_Alchohol_NoDrinks
        End Get
        Set(ByVal Value As String)
            _HBP_Alchohol_NoDrinks = Value
        End Set
    End Property

    Private _HBP_Alchohol_BingeNo As String
    Public Property HBP_Alchohol_BingeNo() As String
        Get
            Return _HBP_Alchohol_BingeNo
        End Get
        Set(ByVal Value As String)
            _HBP_Alchohol_BingeNo = Value
        End Set
    End Property

    Private _HBP_Malnutrition_LostWeight As String
    Public Property HBP_Malnutrition_LostWeight() As String
        Get
            Return _HBP_Malnutrition_LostWeight
        End Get
        Set(ByVal Value As String)
            _HBP_Malnutrition_LostWeight = Value
        End Set
    End Property

    Private _HBP_Malnutrition_PoorEating As String
    Public Property HBP_Malnutrition_PoorEating() As String
        Get
            Return _HBP_Malnutrition_PoorEating
        End Get
        Set(ByVal Value As String)
            _HBP_Malnutrition_PoorEating = Value
        End Set
    End Property

    Private _HBP_Malnutrition_LostWeightAmount As String
    Public Property HBP_Malnutrition_LostWeightAmount() As String
        Get
            Return _HBP_Malnutrition_LostWeightAmount
        End Get
        Set(ByVal Value As String)
            _HBP_Malnutrition_LostWeightAmount = Value
        End Set
    End Property

    ''' <summary>
    ''' HBP_Malnutrition_Score is not computed from the lost-weight, poor-eating or amount fields.
    ''' Changing those leaves the score at whatever was last assigned, so a caller that updates the
    ''' answers must also set the score.
    ''' </summary>
    Private _HBP_Malnutrition_Score As String
    Public Property HBP_Malnutrition_Score() As String
        Get
            Return _HBP_Malnutrition_Score
        End Get
        Set(ByVal Value As String)
            _HBP_Malnutrition_Score = Value
        End Set
    End Property

End Class
