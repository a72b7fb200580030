''' <summary>
''' Holds seven CSTDA_SupportNeeds_* strings, one per area from SelfCare through Community, each as
''' a read/write property over a private field. The class does no checking or conversion, so
''' whatever a caller assigns is returned unchanged. An area that was never assigned returns
''' Nothing.
''' </summary>
Public Class DisabilityProfile2
    ''' <summary>
    ''' The SupportNeeds areas continue in DisabilityProfile3 with Domestic and Employment. This
    ''' class holds only the first seven, so code that covers every area needs both objects.
    ''' </summary>
    Dim _CSTDA_SupportNeeds_SelfCare As String
    Public Property CSTDA_SupportNeeds_SelfCare() As String
        Get
            Return _CSTDA_SupportNeeds_SelfCare
        End Get
        Set(ByVal Value As String)
            _CSTDA_SupportNeeds_SelfCare = Value
        End Set
    End Property
    Dim _CSTDA_SupportNeeds_Mobility As String
    Public Property CSTDA_SupportNeeds_Mobility() As String
        Get
            Return _CSTDA_SupportNeeds_Mobility
        End Get
        Set(ByVal Value As String)
            _CSTDA_SupportNeeds_Mobility = Value
        End Set
    End Property
    Dim _CSTDA_SupportNeeds_Communication As String
    Public Property CSTDA_SupportNeeds_Communication() As String
        Get
            Return _CSTDA_SupportNeeds_Communication
        End Get
        Set(ByVal Value As String)
            _CSTDA_SupportNeeds_Communication = Value
        End Set
    End Property
    Dim _CSTDA_SupportNeeds_Relationships As String
    Public Property CSTDA_SupportNeeds_Relationships() As String
        Get
            Return _CSTDA_SupportNeeds_Relationships
        End Get
        Set(ByVal Value As String)
            _CSTDA_SupportNeeds_Relationships = Value
        End Set
    End Property
    Dim _CSTDA_SupportNeeds_Learning As String
    Public Property CSTDA_SupportNeeds_Learning() As String
        Get
            Return _CSTDA_SupportNeeds_Learning
        End Get
        Set(ByVal Value As String)
            _CSTDA_SupportNeeds_Learning = Value
        End Set
    End Property
    Dim _CSTDA_SupportNeeds_Education As String
    Public Property CSTDA_SupportNeeds_Education() As String
        Get
            Return _CSTDA_SupportNeeds_Education
        End Get
        Set(ByVal Value As String)
            _CSTDA_SupportNeeds_Education = Value
        End Set
    End Property
    ''' <summary>
    ''' Last area in this class. The setter stores the value exactly as given, including an empty
    ''' string, without trimming.
    ''' </summary>
    Dim _CSTDA_SupportNeeds_Community As String
    Public Property CSTDA_SupportNeeds_Community() As String
        Get
            Return _CSTDA_SupportNeeds_Community
        End Get
        Set(ByVal Value As String)
            _CSTDA_SupportNeeds_Community = Value
        End Set
    End Property

End Class
