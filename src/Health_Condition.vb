' Groups health condition answers as text: overall health with pain and interference, reading and
' long-distance vision, hearing, and oral and speech sections that each have a not-applicable
' flag, an answer and comments. Every property is a direct get/set over its own private String, so
' values start as Nothing and are returned unchanged. A not-applicable flag is stored like any
' other value. It neither clears nor hides the matching answer and comments, so callers decide
' which fields to honour.
Imports System.Web.Script.Serialization
Imports System.Xml.Serialization

Public Class Health_Condition
    ''' <summary>
    ''' HC_Overall_NotApplicable is independent of the three overall answers below; setting it
    ''' leaves HC_Overall_General, HC_Overall_Pain and HC_Overall_Interfere untouched.
    ''' </summary>
    Private _HC_Overall_NotApplicable As String
    Public Property HC_Overall_NotApplicable() As String
        Get
            Return _HC_Overall_NotApplicable
        End Get
        Set(ByVal Value As String)
            _HC_Overall_NotApplicable = Value
        End Set
    End Property

    Private _HC_Overall_General As String
    Public Property HC_Overall_General() As String
        Get
            Return _HC_Overall_General
        End Get
        Set(ByVal Value As String)
            _HC_Overall_General = Value
        End Set
    End Property


    Private _HC_Overall_Pain As String
    Public Property HC_Overall_Pain() As String
        Get
            Return _HC_Overall_Pain
        End Get
        Set(ByVal Value As String)
            _HC_Overall_Pain = Value
        End Set
    End Property

    Private _HC_Overall_Interfere As String
    Public Property HC_Overall_Interfere() As String
        Get
            Return _HC_Overall_Interfere
        End Get
        Set(ByVal Value As String)
            _HC_Overall_Interfere = Value
        End Set
    End Property


    ''' <summary>
    ''' Reading and long-distance vision are separate fields, while hearing has a single field with
    ''' no comments field alongside it.
    ''' </summary>
    Private _HC_Vision_Reading As String
    Public Property HC_Vision_Reading() As String
        Get
            Return _HC_Vision_Reading
        End Get
        Set(ByVal Value As String)
            _HC_Vision_Reading = Value
        End Set
    End Property


    Private _HC_Vision_Long As String
    Public Property HC_Vision_Long() As String
        Get
            Return _HC_Vision_Long
        End Get
        Set(ByVal Value As String)
            _HC_Vision_Long = Value
        End Set
    End Property


    Private _HC_Hearing As String
    Public Property HC_Hearing() As String
        Get
            Return _HC_Hearing
        End Get
        Set(ByVal Value As String)
            _HC_Hearing = Value
        End Set
    End Property


    ''' <summary>
    ''' The oral section uses a flag, answer and comments pattern that the speech section repeats.
    ''' Keep the three members in step when adding or renaming them.
    ''' </summary>
    Private _HC_Oral_NotApplicable As String
    Public Property HC_Oral_NotApplicable() As String
        Get
            Return _HC_Oral_NotApplicable
        End Get
        Set(ByVal Value As String)
            _HC_Oral_NotApplicable = Value
        End Set
    End Property


    Private _HC_Oral As String
    Public Property HC_Oral() As String
        Get
            Return _HC_Oral
        End Get
        Set(ByVal Value As String)
            _HC_Oral = Value
        End Set
    End Property


    Private _HC_OralComments As String
    Public Property HC_OralComments() As String
        Get
            Return _HC_OralComments
        End Get
        Set(ByVal Value As String)
            _HC_OralComments = Value
        End Set
    End Property


    Private _HC_Speech_NotApplicable As String
    Public Property HC_Speech_NotApplicable() As String
        Get
            Return _HC_Speech_NotApplicable
        End Get
        Set(ByVal Value As String)
            _HC_Speech_NotApplicable = Value
        End Set
    End Property

    Private _HC_Speech As String
    Public Property HC_Speech() As String
        Get
            Return _HC_Speech
        End Get
        Set(ByVal Value As String)
            _HC_Speech = Value
        End Set
    End Property

    Private _HC_SpeechComments As String
    Public Property HC_SpeechComments() As String
        Get
            Return _HC_SpeechComments
        End Get
        Set(ByVal Value As String)
            _HC_SpeechComments = Value
        End Set
    End Property

End Class
