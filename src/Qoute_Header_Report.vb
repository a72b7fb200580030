' Carries the name and address details reported with a quote: preferred, first, middle and last
' names, title, two address lines, suburb, Stat, postcode, a primary address, an order number and
' a description. Fields declared with Dim at class level are Private. Each property returns its
' own field unchanged, so every value is Nothing until set.
Imports System.Web.Script.Serialization

Public Class Qoute_Header_Report

    ''' <summary>
    ''' No full name is assembled here. PreferredName is held apart from FirstName, and choosing
    ''' between them or joining them with MiddleNames and LastName is left to the caller.
    ''' </summary>
    Dim _PreferredName As String
    Public Property PreferredName() As String
        Get
            Return _PreferredName
        End Get
        Set(ByVal value As String)
            _PreferredName = value
        End Set
    End Property

    Dim _FirstName As String
    Public Property FirstName() As String
        Get
            Return _FirstName
        End Get
        Set(ByVal value As String)
            _FirstName = value
        End Set
    End Property

    Dim _MiddleNames As String
    Public Property MiddleNames() As String
        Get
            Return _MiddleNames
        End Get
        Set(ByVal value As String)
            _MiddleNames = value
        End Set
    End Property

    Dim _LastName As String
    Public Property LastName() As String
        Get
            Return _LastName
        End Get
        Set(ByVal value As String)
            _LastName = value
        End Set
    End Property

    Dim _Title As String
    Public Property Title() As String
        Get
            Return _Title
        End Get
        Set(ByVal value As String)
            _Title = value
        End Set
    End Property

    Dim _Address1 As String
    Public Property Address1() As String
        Get
            Return _Address1
        End Get
        Set(ByVal Value As String)
            _Address1 = Value
        End Set
    End Property

    ''' <summary>
    ''' The OrderNo property is backed by _Order, so use OrderNo when binding.
    ''' </summary>
    Dim _Order As String
    Public Property OrderNo() As String
        Get
            Return _Order
        End Get
        Set(ByVal Value As String)
            _Order = Value
        End Set
    End Property


    Dim _Address2 As String
    Public Property Address2() As String
        Get
            Return _Address2
        End Get
        Set(ByVal Value As String)
            _Address2 = Value
        End Set
    End Property

    Dim _Suburb As String
    Public Property Suburb() As String
        Get
            Return _Suburb
        End Get
        Set(ByVal Value As String)
            _Suburb = Value
        End Set
    End Property

    Dim _Stat As String
    Public Property Stat() As String
        Get
            Return _Stat
        End Get
        Set(ByVal Value As String)
            _Stat = Value
        End Set
    End Property

    ''' <summary>
    ''' PostCode is text, which keeps any leading zero that a numeric type would drop.
    ''' </summary>
    Dim _PostCode As String
    Public Property PostCode() As String
        Get
            Return _PostCode
        End Get
        Set(ByVal Value As String)
            _PostCode = Value
        End Set
    End Property

    ''' <summary>
    ''' PrimaryAddress is its own string, not built from Address1, Address2, Suburb, Stat and
    ''' PostCode, so changing those does not update it.
    ''' </summary>
    Dim _PrimaryAddress As String
    Public Property PrimaryAddress() As String
        Get
            Return _PrimaryAddress
        End Get
        Set(ByVal Value As String)
            _PrimaryAddress = Value
        End Set
    End Property

    Dim _Description As String
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property


End Class
