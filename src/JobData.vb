' Carries one roster job as seven string properties, identifying the staff member and the client
' each by unique ID and by code, along with the job's date, start time and duration. Values pass
' through unchanged, and an unset property returns Nothing.
Imports Microsoft.VisualBasic


''' <summary>
''' Summary description for JobData
''' </summary>
Public Class JobData

    Private _StaffUID As String
    Public Property StaffUID() As String
        Get
            Return _StaffUID
        End Get
        Set(ByVal value As String)
            _StaffUID = value
        End Set
    End Property

    Private _Carer_Code As String
    Public Property Carer_Code() As String
        Get
            Return _Carer_Code
        End Get
        Set(ByVal value As String)
            _Carer_Code = value
        End Set
    End Property

    Private _ClientUID As String
    Public Property ClientUID() As String
        Get
            Return _ClientUID
        End Get
        Set(ByVal value As String)
            _ClientUID = value
        End Set
    End Property

    Private _Client_Code As String
    Public Property Client_Code() As String
        Get
            Return _Client_Code
        End Get
        Set(ByVal value As String)
            _Client_Code = value
        End Set
    End Property

    ''' <summary>
    ''' The backing field is _Date but the public name is rosterDate, which is the name callers and
    ''' serializers see.
    ''' </summary>
    Private _Date As String
    Public Property rosterDate() As String
        Get
            Return _Date
        End Get
        Set(ByVal value As String)
            _Date = value
        End Set
    End Property


    Private _Start_Time As String
    Public Property Start_Time() As String
        Get
            Return _Start_Time
        End Get
        Set(ByVal value As String)
            _Start_Time = value
        End Set
    End Property

    ''' <summary>
    ''' Duration is text with no unit fixed here, so callers must agree on what it counts.
    ''' </summary>
    Private _Duration As String
    Public Property Duration() As String
        Get
            Return _Duration
        End Get
        Set(ByVal value As String)
            _Duration = value
        End Set
    End Property


End Class
