''' <summary>
''' Holds the remaining health behaviour answers as text: two hydration answers, weight, physical
''' activity, fitness and free-text comments. Each property passes its own String field through
''' unchanged, so values start as Nothing and no field affects another.
''' </summary>
Public Class HealthBehavioursProfile2

    Private _HBP_Hydration_AdequateFluid As String
    Public Property HBP_Hydration_AdequateFluid() As String
        Get
            Return _HBP_Hydration_AdequateFluid
        End Get
        Set(ByVal Value As String)
            _HBP_Hydration_AdequateFluid = Value
        End Set
    End Property

    ''' <summary>
    ''' The adequate-fluid and decreased-fluid answers are separate fields. Nothing stops both being
    ''' set, and neither is derived from the other.
    ''' </summary>
    Private _HBP_Hydration_DecreasedFluid As String
    Public Property HBP_Hydration_DecreasedFluid() As String
        Get
            Return _HBP_Hydration_DecreasedFluid
        End Get
        Set(ByVal Value As String)
            _HBP_Hydration_DecreasedFluid = Value
        End Set
    End Property

    Private _HBP_Weight As String
    Public Property HBP_Weight() As String
        Get
            Return _HBP_Weight
        End Get
        Set(ByVal Value As String)
            _HBP_Weight = Value
        End Set
    End Property

    Private _HBP_PhysicalActivity As String
    Public Property HBP_PhysicalActivity() As String
        Get
            Return _HBP_PhysicalActivity
        End Get
        Set(ByVal Value As String)
            _HBP_PhysicalActivity = Value
        End Set
    End Property

    Private _HBP_PhysicalFitness As String
    Public Property HBP_PhysicalFitness() As String
        Get
            Return _HBP_PhysicalFitness
        End Get
        Set(ByVal Value As String)
            _HBP_PhysicalFitness = Value
        End Set
    End Property

    ''' <summary>
    ''' HBP_Comments accepts any text, including an empty string or Nothing, with no length limit
    ''' imposed here.
    ''' </summary>
    Private _HBP_Comments As String
    Public Property HBP_Comments() As String
        Get
            Return _HBP_Comments
        End Get
        Set(ByVal Value As String)
            _HBP_Comments = Value
        End Set
    End Property


End Class
