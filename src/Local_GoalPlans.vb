''' <summary>
''' Holds one goal with its record number and a list of StrategyPlan nodes beneath it. The
''' StrategyNodes list is not created here, so it stays Nothing until assigned and must be set
''' before strategies are added. The other two values are plain strings.
''' </summary>
Public Class Local_GoalPlans
    Private _RecordNumber As String
    Public Property RecordNumber() As String
        Get
            Return _RecordNumber
        End Get
        Set(ByVal Value As String)
            _RecordNumber = Value
        End Set
    End Property


    Private _Goal As String
    Public Property Goal() As String
        Get
            Return _Goal
        End Get
        Set(ByVal Value As String)
            _Goal = Value
        End Set
    End Property


    Private _strategyNodes As List(Of StrategyPlan)
    Public Property StrategyNodes() As List(Of StrategyPlan)
        Get
            Return _strategyNodes
        End Get
        Set(ByVal Value As List(Of StrategyPlan))
            _strategyNodes = Value
        End Set
    End Property

End Class
