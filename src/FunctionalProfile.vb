''' <summary>
''' Holds nine numbered pairs of strings, each an FPn_* item followed by a matching ONIFProfilen
''' value, for n from 1 to 9 (Housework, WalkingDistance, Shopping, Medicine, Money, Walking,
''' Bathing, Memory, Behaviour). The pairing exists only in the names and the declaration order:
''' there is no array or indexer, and no setter touches the other member of its pair. All eighteen
''' members store and return strings unchanged, and read as Nothing until assigned.
''' </summary>
Public Class FunctionalProfile
    ''' <summary>
    ''' Pair 1: FP1_Housework goes with ONIFProfile1 below. The shared digit is what keeps the two
    ''' matched, so renumbering an item means changing both names.
    ''' </summary>
    Dim _FP1_Housework As String
    Public Property FP1_Housework() As String
        Get
            Return _FP1_Housework
        End Get
        Set(ByVal Value As String)
            _FP1_Housework = Value
        End Set
    End Property
    ''' <summary>
    ''' ONIFProfile1 is filled independently: setting FP1_Housework neither derives nor clears this
    ''' value.
    ''' </summary>
    Dim _ONIFProfile1 As String
    Public Property ONIFProfile1() As String
        Get
            Return _ONIFProfile1
        End Get
        Set(ByVal Value As String)
            _ONIFProfile1 = Value
        End Set
    End Property

    ''' <summary>
    ''' FP2_WalkingDistance and FP6_Walking are distinct fields in different pairs, and neither
    ''' setter affects the other.
    ''' </summary>
    Dim _FP2_WalkingDistance As String
    Public Property FP2_WalkingDistance() As String
        Get
            Return _FP2_WalkingDistance
        End Get
        Set(ByVal Value As String)
            _FP2_WalkingDistance = Value
        End Set
    End Property
    Dim _ONIFProfile2 As String
    Public Property ONIFProfile2() As String
        Get
            Return _ONIFProfile2
        End Get
        Set(ByVal Value As String)
            _ONIFProfile2 = Value
        End Set
    End Property

    Dim _FP3_Shopping As String
    Public Property FP3_Shopping() As String
        Get
            Return _FP3_Shopping
        End Get
        Set(ByVal Value As String)
            _FP3_Shopping = Value
        End Set
    End Property
    Dim _ONIFProfile3 As String
    Public Property ONIFProfile3() As String
        Get
            Return _ONIFProfile3
        End Get
        Set(ByVal Value As String)
            _ONIFProfile3 = Value
        End Set
    End Property
    Dim _FP4_Medicine As String
    Public Property FP4_Medicine() As String
        Get
            Return _FP4_Medicine
        End Get
        Set(ByVal Value As String)
            _FP4_Medicine = Value
        End Set
    End Property
    Dim _ONIFProfile4 As String
    Public Property ONIFProfile4() As String
        Get
            Return _ONIFProfile4
        End Get
        Set(ByVal Value As String)
            _ONIFProfile4 = Value
        End Set
    End Property
    Dim _FP5_Money As String
    Public Property FP5_Money() As String
        Get
            Return _FP5_Money
        End Get
        Set(ByVal Value As String)
            _FP5_Money = Value
        End Set
    End Property
    Dim _ONIFProfile5 As String
    Public Property ONIFProfile5() As String
        Get
            Return _ONIFProfile5
        End Get
        Set(ByVal Value As String)
            _ONIFProfile5 = Value
        End Set
    End Property
    Dim _FP6_Walking As String
    Public Property FP6_Walking() As String
        Get
            Return _FP6_Walking
        End Get
        Set(ByVal Value As String)
            _FP6_Walking = Value
        End Set
    End Property
    Dim _ONIFProfile6 As String
    Public Property ONIFProfile6() As String
        Get
            Return _ONIFProfile6
        End Get
        Set(ByVal Value As String)
            _ONIFProfile6 = Value
        End Set
    End Property
    Dim _FP7_Bathing As String
    Public Property FP7_Bathing() As String
        Get
            Return _FP7_Bathing
        End Get
        Set(ByVal Value As String)
            _FP7_Bathing = Value
        End Set
    End Property
    Dim _ONIFProfile7 As String
    Public Property ONIFProfile7() As String
        Get
            Return _ONIFProfile7
        End Get
        Set(ByVal Value As String)
            _ONIFProfile7 = Value
        End Set
    End Property
    ''' <summary>
    ''' FP8_Memory is grouped with ONIFProfile8. The FPn numbering is the only record of which
    ''' ONIFProfile value belongs to which item.
    ''' </summary>
    Dim _FP8_Memory As String
    Public Property FP8_Memory() As String
        Get
            Return _FP8_Memory
        End Get
        Set(ByVal Value As String)
            _FP8_Memory = Value
        End Set
    End Property
    Dim _ONIFProfile8 As String
    Public Property ONIFProfile8() As String
        Get
            Return _ONIFProfile8
        End Get
        Set(ByVal Value As String)
            _ONIFProfile8 = Value
        End Set
    End Property
    ''' <summary>
    ''' Pair 9, the last, is FP9_Behaviour with ONIFProfile9. A tenth pair would need two more
    ''' fields and two more properties declared after this one.
    ''' </summary>
    Dim _FP9_Behaviour As String
    Public Property FP9_Behaviour() As String
        Get
            Return _FP9_Behaviour
        End Get
        Set(ByVal Value As String)
            _FP9_Behaviour = Value
        End Set
    End Property
    ''' <summary>
    ''' As with the other ONIFProfile values, an unset ONIFProfile9 returns Nothing rather than an
    ''' empty string, so callers must allow for Nothing.
    ''' </summary>
    Dim _ONIFProfile9 As String
    Public Property ONIFProfile9() As String
        Get
            Return _ONIFProfile9
        End Get
        Set(ByVal Value As String)
            _ONIFProfile9 = Value
        End Set
    End Property
End Class
