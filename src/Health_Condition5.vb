' Holds medication details: a list of Health_condition_Record items, plus text answers for taking
' medication, willingness, cooperation, HC_Med_Webster, a review and comments, several of which
' have a separate score. Every property stores and returns its own field unchanged. The Medication
' list is not created here, so it is Nothing until assigned and must be set before items are
' added.
Imports TRACCS_WebService.Qoute_Header
Imports System.Web.Script.Serialization

Public Class Health_Condition5

    Private _Medication As List(Of Health_condition_Record)
    Public Property Medication() As List(Of Health_condition_Record)
        Get
            Return _Medication
        End Get
        Set(ByVal Value As List(Of Health_condition_Record))
            _Medication = Value
        End Set
    End Property

    ''' <summary>
    ''' Each of these answers has a matching _Score string that is not computed from it. Updating
    ''' HC_Med_TakeOwn, HC_Med_Willing or HC_Med_Coop leaves the corresponding score as last
    ''' assigned.
    ''' </summary>
    Private _HC_Med_TakeOwn As String
    Public Property HC_Med_TakeOwn() As String
        Get
            Return _HC_Med_TakeOwn
        End Get
        Set(ByVal Value As String)
            _HC_Med_TakeOwn = Value
        End Set
    End Property

    Private _HC_Med_TakeOwn_Score As String
    Public Property HC_Med_TakeOwn_Score() As String
        Get
            Return _HC_Med_TakeOwn_Score
        End Get
        Set(ByVal Value As String)
            _HC_Med_TakeOwn_Score = Value
        End Set
    End Property

    Private _HC_Med_Willing As String
    Public Property HC_Med_Willing() As String
        Get
            Return _HC_Med_Willing
        End Get
        Set(ByVal Value As String)
            _HC_Med_Willing = Value
        End Set
    End Property

    Private _HC_Med_Willing_Score As String
    Public Property HC_Med_Willing_Score() As String
        Get
            Return _HC_Med_Willing_Score
        End Get
        Set(ByVal Value As String)
            _HC_Med_Willing_Score = Value
        End Set
    End Property

    Private _HC_Med_Coop As String
    Public Property HC_Med_Coop() As String
        Get
            Return _HC_Med_Coop
        End Get
        Set(ByVal Value As String)
            _HC_Med_Coop = Value
        End Set
    End Property

    Private _HC_Med_Coop_Score As String
    Public Property HC_Med_Coop_Score() As String
        Get
            Return _HC_Med_Coop_Score
        End Get
        Set(ByVal Value As String)
            _HC_Med_Coop_Score = Value
        End Set
    End Property

    ''' <summary>
    ''' HC_Med_Webster and HC_Med_Review have no score fields, unlike the three answers above, so
    ''' any scoring for them has nowhere to be stored in this class.
    ''' </summary>
    Private _HC_Med_Webster As String
    Public Property HC_Med_Webster() As String
        Get
            Return _HC_Med_Webster
        End Get
        Set(ByVal Value As String)
            _HC_Med_Webster = Value
        End Set
    End Property


    Private _HC_Med_Review As String
    Public Property HC_Med_Review() As String
        Get
            Return _HC_Med_Review
        End Get
        Set(ByVal Value As String)
            _HC_Med_Review = Value
        End Set
    End Property

    Private _HC_MedComments As String
    Public Property HC_MedComments() As String
        Get
            Return _HC_MedComments
        End Get
        Set(ByVal Value As String)
            _HC_MedComments = Value
        End Set
    End Property

End Class
