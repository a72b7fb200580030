''' <summary>
''' Records one functional assessment as thirteen strings: four FA_* areas (Domestic, SelfCare,
''' Cognition, Behaviour), seven Aids_* categories, a free list of other aids, and comments. Each is
''' a private field behind a read/write property. The class does no validation and enforces no rule
''' between fields, so every value is stored exactly as assigned and reads back as Nothing if it was
''' never set.
''' </summary>
Public Class FunctionalAssesment
    Dim _FA_Domestic As String
    Public Property FA_Domestic() As String
        Get
            Return _FA_Domestic
        End Get
        Set(ByVal Value As String)
            _FA_Domestic = Value
        End Set
    End Property
    Dim _FA_SelfCare As String
    Public Property FA_SelfCare() As String
        Get
            Return _FA_SelfCare
        End Get
        Set(ByVal Value As String)
            _FA_SelfCare = Value
        End Set
    End Property
    Dim _FA_Cognition As String
    Public Property FA_Cognition() As String
        Get
            Return _FA_Cognition
        End Get
        Set(ByVal Value As String)
            _FA_Cognition = Value
        End Set
    End Property
    Dim _FA_Behaviour As String
    Public Property FA_Behaviour() As String
        Get
            Return _FA_Behaviour
        End Get
        Set(ByVal Value As String)
            _FA_Behaviour = Value
        End Set
    End Property
    ''' <summary>
    ''' Aids_SelfCare and FA_SelfCare are two separate fields; assigning one leaves the other
    ''' untouched.
    ''' </summary>
    Dim _Aids_SelfCare As String
    Public Property Aids_SelfCare() As String
        Get
            Return _Aids_SelfCare
        End Get
        Set(ByVal Value As String)
            _Aids_SelfCare = Value
        End Set
    End Property
    Dim _Aids_SupportAndMobility As String
    Public Property Aids_SupportAndMobility() As String
        Get
            Return _Aids_SupportAndMobility
        End Get
        Set(ByVal Value As String)
            _Aids_SupportAndMobility = Value
        End Set
    End Property
    Dim _Aids_CommunicationAids As String
    Public Property Aids_CommunicationAids() As String
        Get
            Return _Aids_CommunicationAids
        End Get
        Set(ByVal Value As String)
            _Aids_CommunicationAids = Value
        End Set
    End Property
    Dim _Aids_Reading As String
    Public Property Aids_Reading() As String
        Get
            Return _Aids_Reading
        End Get
        Set(ByVal Value As String)
            _Aids_Reading = Value
        End Set
    End Property
    Dim _Aids_MedicalCare As String
    Public Property Aids_MedicalCare() As String
        Get
            Return _Aids_MedicalCare
        End Get
        Set(ByVal Value As String)
            _Aids_MedicalCare = Value
        End Set
    End Property
    Dim _Aids_CarModifications As String
    Public Property Aids_CarModifications() As String
        Get
            Return _Aids_CarModifications
        End Get
        Set(ByVal Value As String)
            _Aids_CarModifications = Value
        End Set
    End Property
    ''' <summary>
    ''' Aids_Other and AidsOtherList are separate. Setting Aids_Other does not fill or clear
    ''' AidsOtherList, so callers that pair them must keep both in step.
    ''' </summary>
    Dim _Aids_Other As String
    Public Property Aids_Other() As String
        Get
            Return _Aids_Other
        End Get
        Set(ByVal Value As String)
            _Aids_Other = Value
        End Set
    End Property
    ''' <summary>
    ''' AidsOtherList is a single String, not a collection, so any splitting into several entries is
    ''' left to the code that reads it.
    ''' </summary>
    Dim _AidsOtherList As String
    Public Property AidsOtherList() As String
        Get
            Return _AidsOtherList
        End Get
        Set(ByVal Value As String)
            _AidsOtherList = Value
        End Set
    End Property
    ''' <summary>
    ''' The comments property carries the FP_ prefix although the other members use FA_ and Aids_,
    ''' and binding by name must use FP_Comments.
    ''' </summary>
    Dim _FP_Comments As String
    Public Property FP_Comments() As String
        Get
            Return _FP_Comments
        End Get
        Set(ByVal Value As String)
            _FP_Comments = Value
        End Set
    End Property
End Class
