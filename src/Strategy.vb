''' <summary>
''' Holds a strategy's id, name and a List(Of Item). The two-argument constructor sets id and name
''' through the properties. Neither constructor creates the list, so Items is Nothing until a caller
''' assigns one.
''' </summary>
Public Class Strategy
    Private _strategyID As String
    Private _Strategy As String
    Private _Items As List(Of Item)
    Public Property StrategyID() As String
        Get
            Return _strategyID
        End Get
        Set(ByVal value As String)
            _strategyID = value
        End Set
    End Property
    Public Property StrategyName() As String
        Get
            Return _Strategy
        End Get
        Set(ByVal value As String)
            _Strategy = value
        End Set
    End Property
    Public Property Items() As List(Of Item)
        Get
            Return _Items
        End Get
        Set(ByVal value As List(Of Item))
            _Items = value
        End Set
    End Property
    Public Sub New()
    End Sub
    Public Sub New(ByVal id As String, ByVal Name As String)
        StrategyID = id
        StrategyName = Name
    End Sub

End Class
