''' <summary>
''' Holds measurable health condition answers as text: urine and faecal continence with frequency,
''' score and comments, height, weight and BMI, blood pressure and pulse, and a further check field.
''' Each property is a direct get/set over its own String, so numeric readings are never parsed
''' here, start as Nothing, and are returned exactly as given. The applicable and not-applicable
''' flags only store a value; they do not gate or clear the readings beside them.
''' </summary>
Public Class Health_Condition3
    Private _HC_Continence_NotApplicable As String
    Public Property HC_Continence_NotApplicable() As String
        Get
            Return _HC_Continence_NotApplicable
        End Get
        Set(ByVal Value As String)
            _HC_Continence_NotApplicable = Value
        End Set
    End Property

    Private _HC_Continence_Urine As String
    Public Property HC_Continence_Urine() As String
        Get
            Return _HC_Continence_Urine
        End Get
        Set(ByVal Value As String)
            _HC_Continence_Urine = Value
        End Set
    End Property

    Private _HC_Continence_Urine_Frequency As String
    Public Property HC_Continence_Urine_Frequency() As String
        Get
            Return _HC_Continence_Urine_Frequency
        End Get
        Set(ByVal Value As String)
            _HC_Continence_Urine_Frequency = Value
        End Set
    End Property

    ''' <summary>
    ''' HC_Continence_Urine_Score is not computed from HC_Continence_Urine or its frequency, so
    ''' updating those leaves the score unchanged.
    ''' </summary>
    Private _HC_Continence_Urine_Score As String
    Public Property HC_Continence_Urine_Score() As String
        Get
            Return _HC_Continence_Urine_Score
        End Get
        Set(ByVal Value As String)
            _HC_Continence_Urine_Score = Value
        End Set
    End Property


    Private _HC_Continence_Faecal As String
    Public Property HC_Continence_Faecal() As String
        Get
            Return _HC_Continence_Faecal
        End Get
        Set(ByVal Value As String)
            _HC_Continence_Faecal = Value
        End Set
    End Property

    Private _HC_ContinenceComments As String
    Public Property HC_ContinenceComments() As String
        Get
            Return _HC_ContinenceComments
        End Get
        Set(ByVal Value As String)
            _HC_ContinenceComments = Value
        End Set
    End Property

    ''' <summary>
    ''' HC_HeightWeightApplicable does not control HC_Weight or HC_Height; both can be set whatever
    ''' the flag says.
    ''' </summary>
    Private _HC_HeightWeightApplicable As String
    Public Property HC_HeightWeightApplicable() As String
        Get
            Return _HC_HeightWeightApplicable
        End Get
        Set(ByVal Value As String)
            _HC_HeightWeightApplicable = Value
        End Set
    End Property


    Private _HC_Weight As String
    Public Property HC_Weight() As String
        Get
            Return _HC_Weight
        End Get
        Set(ByVal Value As String)
            _HC_Weight = Value
        End Set
    End Property

    Private _HC_Height As String
    Public Property HC_Height() As String
        Get
            Return _HC_Height
        End Get
        Set(ByVal Value As String)
            _HC_Height = Value
        End Set
    End Property

    ''' <summary>
    ''' HC_BMI is not derived from HC_Weight and HC_Height. Setting weight "80" and height "1.80"
    ''' leaves HC_BMI at its last value, or Nothing if it was never set. A BMI of about 24.7 appears
    ''' only if the caller computes it and assigns it.
    ''' </summary>
    Private _HC_BMI As String
    Public Property HC_BMI() As String
        Get
            Return _HC_BMI
        End Get
        Set(ByVal Value As String)
            _HC_BMI = Value
        End Set
    End Property


    Private _HC_BPPulseApplicable As String
    Public Property HC_BPPulseApplicable() As String
        Get
            Return _HC_BPPulseApplicable
        End Get
        Set(ByVal Value As String)
            _HC_BPPulseApplicable = Value
        End Set
    End Property


    ''' <summary>
    ''' The systolic and diastolic readings are separate strings, so "120" and "80" are not checked
    ''' against each other, and any comparison needs parsing.
    ''' </summary>
    Private _HC_BP_Systolic As String
    Public Property HC_BP_Systolic() As String
        Get
            Return _HC_BP_Systolic
        End Get
        Set(ByVal Value As String)
            _HC_BP_Systolic = Value
        End Set
    End Property

    Private _HC_BP_Diastolic As String
    Public Property HC_BP_Diastolic() As String
        Get
            Return _HC_BP_Diastolic
        End Get
        Set(ByVal Value As String)
            _HC_BP_Diastolic = Value
        End Set
    End Property

    ''' <summary>
    ''' HC_PulseRate and HC_Pulse are two distinct fields with no link between them; writing one
    ''' does not update the other.
    ''' </summary>
    Private _HC_PulseRate As String
    Public Property HC_PulseRate() As String
        Get
            Return _HC_PulseRate
        End Get
        Set(ByVal Value As String)
            _HC_PulseRate = Value
        End Set
    End Property

    Private _HC_Pulse As String
    Public Property HC_Pulse() As String
        Get
            Return _HC_Pulse
        End Get
        Set(ByVal Value As String)
            _HC_Pulse = Value
        End Set
    End Property

    Private _HC_PHCheck As String
    Public Property HC_PHCheck() As String
        Get
            Return _HC_PHCheck
        End Get
        Set(ByVal Value As String)
            _HC_PHCheck = Value
        End Set
    End Property


End Class
