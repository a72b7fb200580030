' Describes one person linked to another, holding record number, relationship, group, address,
' phone, email and detail values as plain strings. Each property just stores and returns its
' backing field, so no value is trimmed, validated or formatted, and an unset one returns Nothing.
' Several public names differ from their fields, which matters when tracing a property back to its
' field.
Imports Microsoft.VisualBasic


''' <summary>
''' Summary description for Person_detail
''' </summary>
Public Class Person_detail

    ''' <summary>
    ''' Stored in _recordNo but exposed as RecordNumber; being text, leading zeros or non-numeric
    ''' values survive unchanged.
    ''' </summary>
    Private _recordNo As String
    Public Property RecordNumber() As String
        Get
            Return _recordNo
        End Get
        Set(ByVal value As String)
            _recordNo = value
        End Set
    End Property

    Private _person As String
    Public Property Person() As String
        Get
            Return _person
        End Get
        Set(ByVal value As String)
            _person = value
        End Set
    End Property

    Private _Name As String
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property


    ''' <summary>
    ''' _Relationship is exposed as Relationship_Type and pairs with Relationship_Sub_Type; nothing
    ''' checks that a sub type belongs to its type.
    ''' </summary>
    Private _Relationship As String
    Public Property Relationship_Type() As String
        Get
            Return _Relationship
        End Get
        Set(ByVal value As String)
            _Relationship = value
        End Set
    End Property

    Private _Relationship_Sub_Type As String
    Public Property Relationship_Sub_Type() As String
        Get
            Return _Relationship_Sub_Type
        End Get
        Set(ByVal value As String)
            _Relationship_Sub_Type = value
        End Set
    End Property

    ''' <summary>
    ''' The brackets let Group serve as a property name although it is a Visual Basic keyword;
    ''' callers write .Group without them.
    ''' </summary>
    Private _Group As String
    Public Property [Group]() As String
        Get
            Return _Group
        End Get
        Set(ByVal value As String)
            _Group = value
        End Set
    End Property

    Private _suberb As String
    Public Property Suberb() As String
        Get
            Return _suberb
        End Get
        Set(ByVal value As String)
            _suberb = value
        End Set
    End Property

    Private _postcode As String
    Public Property Postcode() As String
        Get
            Return _postcode
        End Get
        Set(ByVal value As String)
            _postcode = value
        End Set
    End Property

    ''' <summary>
    ''' _Address1 backs Address while _Address2 backs Address2, so the first address line has no
    ''' number in its public name.
    ''' </summary>
    Private _Address1 As String
    Public Property Address() As String
        Get
            Return _Address1
        End Get
        Set(ByVal value As String)
            _Address1 = value
        End Set
    End Property

    Private _Address2 As String
    Public Property Address2() As String
        Get
            Return _Address2
        End Get
        Set(ByVal value As String)
            _Address2 = value
        End Set
    End Property

    ''' <summary>
    ''' Likewise _Phone backs Phone1; Phone2, Fax and Mobile are separate free-text numbers.
    ''' </summary>
    Private _Phone As String
    Public Property Phone1() As String
        Get
            Return _Phone
        End Get
        Set(ByVal value As String)
            _Phone = value
        End Set
    End Property

    Private _phone2 As String
    Public Property Phone2() As String
        Get
            Return _phone2
        End Get
        Set(ByVal value As String)
            _phone2 = value
        End Set
    End Property


    Private _fax As String
    Public Property Fax() As String
        Get
            Return _fax
        End Get
        Set(ByVal value As String)
            _fax = value
        End Set
    End Property

    Private _mobile As String
    Public Property Mobile() As String
        Get
            Return _mobile
        End Get
        Set(ByVal value As String)
            _mobile = value
        End Set
    End Property

    ''' <summary>
    ''' Email is stored as given, with no format check here.
    ''' </summary>
    Private _email As String
    Public Property Email() As String
        Get
            Return _email
        End Get
        Set(ByVal value As String)
            _email = value
        End Set
    End Property

    Private _detail As String
    Public Property Detail() As String
        Get
            Return _detail
        End Get
        Set(ByVal value As String)
            _detail = value
        End Set
    End Property


End Class
