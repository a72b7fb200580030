''' <summary>
''' Collects the disability-related fields of one profile as plain strings: an interpreter entry and
''' a communication entry, a disability group with its primary description, a run of CSTDA_Other*
''' entries, a further set of named conditions, and an SQLId. Every property is a thin read/write
''' wrapper around a private field, with no validation, defaulting or cross-checking. The class is
''' therefore only as consistent as the code that fills it, and any field left unassigned reads back
''' as Nothing.
''' </summary>
Public Class DisabilityProfile
    ''' <summary>
    ''' The trailing 1 is part of the name; this class declares no CSTDA_Interpreter2.
    ''' </summary>
    Dim _CSTDA_Interpreter1 As String
    Public Property CSTDA_Interpreter1() As String
        Get
            Return _CSTDA_Interpreter1
        End Get
        Set(ByVal Value As String)
            _CSTDA_Interpreter1 = Value
        End Set
    End Property
    ''' <summary>
    ''' CSTDA_Communication is independent of CSTDA_Interpreter1; neither setter reads or changes
    ''' the other.
    ''' </summary>
    Dim _CSTDA_Communication As String
    Public Property CSTDA_Communication() As String
        Get
            Return _CSTDA_Communication
        End Get
        Set(ByVal Value As String)
            _CSTDA_Communication = Value
        End Set
    End Property
    ''' <summary>
    ''' CSTDA_DisabilityGroup and CSTDA_PrimaryDisabilityDescription are stored apart. Changing the
    ''' group does not clear or update the description, so callers that edit one must decide what to
    ''' do with the other.
    ''' </summary>
    Dim _CSTDA_DisabilityGroup As String
    Public Property CSTDA_DisabilityGroup() As String
        Get
            Return _CSTDA_DisabilityGroup
        End Get
        Set(ByVal Value As String)
            _CSTDA_DisabilityGroup = Value
        End Set
    End Property
    Dim _CSTDA_PrimaryDisabilityDescription As String
    Public Property CSTDA_PrimaryDisabilityDescription() As String
        Get
            Return _CSTDA_PrimaryDisabilityDescription
        End Get
        Set(ByVal Value As String)
            _CSTDA_PrimaryDisabilityDescription = Value
        End Set
    End Property
    ''' <summary>
    ''' Start of the CSTDA_Other* block: eleven properties, from CSTDA_OtherIntellectual to
    ''' CSTDA_OtherPsychiatric, each stored as its own string with no shared collection. Adding one
    ''' means adding both a field and a property here.
    ''' </summary>
    Dim _CSTDA_OtherIntellectual As String
    Public Property CSTDA_OtherIntellectual() As String
        Get
            Return _CSTDA_OtherIntellectual
        End Get
        Set(ByVal Value As String)
            _CSTDA_OtherIntellectual = Value
        End Set
    End Property
    Dim _CSTDA_OtherADD As String
    Public Property CSTDA_OtherADD() As String
        Get
            Return _CSTDA_OtherADD
        End Get
        Set(ByVal Value As String)
            _CSTDA_OtherADD = Value
        End Set
    End Property
    Dim _CSTDA_OtherAutism As String
    Public Property CSTDA_OtherAutism() As String
        Get
            Return _CSTDA_OtherAutism
        End Get
        Set(ByVal Value As String)
            _CSTDA_OtherAutism = Value
        End Set
    End Property
    Dim _CSTDA_OtherAcquiredBrain As String
    Public Property CSTDA_OtherAcquiredBrain() As String
        Get
            Return _CSTDA_OtherAcquiredBrain
        End Get
        Set(ByVal Value As String)
            _CSTDA_OtherAcquiredBrain = Value
        End Set
    End Property
    Dim _CSTDA_OtherNeurological As String
    Public Property CSTDA_OtherNeurological() As String
        Get
            Return _CSTDA_OtherNeurological
        End Get
        Set(ByVal Value As String)
            _CSTDA_OtherNeurological = Value
        End Set
    End Property
    Dim _CSTDA_OtherDeafBlind As String
    Public Property CSTDA_OtherDeafBlind() As String
        Get
            Return _CSTDA_OtherDeafBlind
        End Get
        Set(ByVal Value As String)
            _CSTDA_OtherDeafBlind = Value
        End Set
    End Property
    Dim _CSTDA_OtherVision As String
    Public Property CSTDA_OtherVision() As String
        Get
            Return _CSTDA_OtherVision
        End Get
        Set(ByVal Value As String)
            _CSTDA_OtherVision = Value
        End Set
    End Property
    Dim _CSTDA_OtherHearing As String
    Public Property CSTDA_OtherHearing() As String
        Get
            Return _CSTDA_OtherHearing
        End Get
        Set(ByVal Value As String)
            _CSTDA_OtherHearing = Value
        End Set
    End Property
    Dim _CSTDA_OtherSpeech As String
    Public Property CSTDA_OtherSpeech() As String
        Get
            Return _CSTDA_OtherSpeech
        End Get
        Set(ByVal Value As String)
            _CSTDA_OtherSpeech = Value
        End Set
    End Property
    Dim _CSTDA_OtherPhysical As String
    Public Property CSTDA_OtherPhysical() As String
        Get
            Return _CSTDA_OtherPhysical
        End Get
        Set(ByVal Value As String)
            _CSTDA_OtherPhysical = Value
        End Set
    End Property
    Dim _CSTDA_OtherPsychiatric As String
    Public Property CSTDA_OtherPsychiatric() As String
        Get
            Return _CSTDA_OtherPsychiatric
        End Get
        Set(ByVal Value As String)
            _CSTDA_OtherPsychiatric = Value
        End Set
    End Property
    ''' <summary>
    ''' From here the properties drop the Other prefix. The eight members from CSTDA_SpinaBifida to
    ''' CSTDA_DevelopDelay are separate fields, and none is tied in code to a CSTDA_Other* entry.
    ''' </summary>
    Dim _CSTDA_SpinaBifida As String
    Public Property CSTDA_SpinaBifida() As String
        Get
            Return _CSTDA_SpinaBifida
        End Get
        Set(ByVal Value As String)
            _CSTDA_SpinaBifida = Value
        End Set
    End Property
    ''' <summary>
    ''' CSTDA_ADDHyper is separate from CSTDA_OtherADD, and this class never keeps the two in step.
    ''' </summary>
    Dim _CSTDA_ADDHyper As String
    Public Property CSTDA_ADDHyper() As String
        Get
            Return _CSTDA_ADDHyper
        End Get
        Set(ByVal Value As String)
            _CSTDA_ADDHyper = Value
        End Set
    End Property
    Dim _CSTDA_CerebralPalsy As String
    Public Property CSTDA_CerebralPalsy() As String
        Get
            Return _CSTDA_CerebralPalsy
        End Get
        Set(ByVal Value As String)
            _CSTDA_CerebralPalsy = Value
        End Set
    End Property
    Dim _CSTDA_MotorNeurone As String
    Public Property CSTDA_MotorNeurone() As String
        Get
            Return _CSTDA_MotorNeurone
        End Get
        Set(ByVal Value As String)
            _CSTDA_MotorNeurone = Value
        End Set
    End Property
    Dim _CSTDA_MuscularDystrophy As String
    Public Property CSTDA_MuscularDystrophy() As String
        Get
            Return _CSTDA_MuscularDystrophy
        End Get
        Set(ByVal Value As String)
            _CSTDA_MuscularDystrophy = Value
        End Set
    End Property
    Dim _CSTDA_ParaQuad As String
    Public Property CSTDA_ParaQuad() As String
        Get
            Return _CSTDA_ParaQuad
        End Get
        Set(ByVal Value As String)
            _CSTDA_ParaQuad = Value
        End Set
    End Property
    ''' <summary>
    ''' CSTDA_Psychiatric and CSTDA_OtherPsychiatric are two different fields. Writing one leaves
    ''' the other as it was, so code that treats them as one value must set both.
    ''' </summary>
    Dim _CSTDA_Psychiatric As String
    Public Property CSTDA_Psychiatric() As String
        Get
            Return _CSTDA_Psychiatric
        End Get
        Set(ByVal Value As String)
            _CSTDA_Psychiatric = Value
        End Set
    End Property
    Dim _CSTDA_DevelopDelay As String
    Public Property CSTDA_DevelopDelay() As String
        Get
            Return _CSTDA_DevelopDelay
        End Get
        Set(ByVal Value As String)
            _CSTDA_DevelopDelay = Value
        End Set
    End Property
    ''' <summary>
    ''' SQLId is held as a String like every other member, so no numeric parsing or range check
    ''' happens here. An unset SQLId reads as Nothing, which callers must handle before relying on
    ''' it.
    ''' </summary>
    Dim _SQLId As String
    Public Property SQLId() As String
        Get
            Return _SQLId
        End Get
        Set(ByVal Value As String)
            _SQLId = Value
        End Set
    End Property
End Class
