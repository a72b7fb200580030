''' <summary>
''' Holds a strategy plan's record number and strategy text, a ClaimCodes string and a Claim_Nodes
''' list of ClaimCodes objects, all behind plain get/set properties. The string and the list are
''' separate: setting ClaimCodes does not fill Claim_Nodes, which stays Nothing until a list is
''' assigned.
''' </summary>
Public Class StrategyPlan
    Private _RecordNumber As String
    Public Property RecordNumber() As String
        Get
            Return _RecordNumber
        End Get
        Set(ByVal value As String)
            _RecordNumber = value
        End Set
    End Property

    Private _Strategy As String
    Public Property Strategy() As String
        Get
            Return _Strategy
        End Get
        Set(ByVal value As String)
            _Strategy = value
        End Set
    End Property

    Private _ClaimCodes As String
    Public Property ClaimCodes() As String
        Get
            Return _ClaimCodes
        End Get
        Set(ByVal value As String)
            _ClaimCodes = value
        End Set
    End Property

    Private _calim_nodes As List(Of ClaimCodes)
    Public Property Claim_Nodes() As List(Of ClaimCodes)
        Get
            Return _calim_nodes
        End Get
        Set(ByVal value As List(Of ClaimCodes))
            _calim_nodes = value
        End Set
    End Property


End Class
