' Carries one recipient's identity, contact, alert and note values as string properties, each
' storing and returning its own private field. The class is marked Serializable and every field is
' a String, so the whole object can go through .NET binary serialization as is. No value is
' validated or derived from another here.
Imports Microsoft.VisualBasic


''' <summary>
''' Summary description for Recipient
''' </summary>
<Serializable> Public Class Recipient

    Private _First_Name As String
    Public Property FirstName() As String
        Get
            Return _First_Name
        End Get
        Set(ByVal value As String)
            _First_Name = value
        End Set
    End Property

    Private _LastName As String
    Public Property LastName() As String
        Get
            Return _LastName
        End Get
        Set(ByVal value As String)
            _LastName = value
        End Set
    End Property

    ''' <summary>
    ''' AccountNo and Personid are separate identifiers; the billing code matches Recipients on the
    ''' account code and other tables on the value from GetRecipientUniqueID.
    ''' </summary>
    Private _AccountNo As String
    Public Property AccountNo() As String
        Get
            Return _AccountNo
        End Get
        Set(ByVal value As String)
            _AccountNo = value
        End Set
    End Property

    Private _Personid As String
    Public Property Personid() As String
        Get
            Return _Personid
        End Get
        Set(ByVal value As String)
            _Personid = value
        End Set
    End Property

    ''' <summary>
    ''' Addresses, PrimaryAddress and Simple_Address are independent strings, and setting one never
    ''' updates the others.
    ''' </summary>
    Private _address As String
    Public Property Addresses() As String
        Get
            Return _address
        End Get
        Set(ByVal value As String)
            _address = value
        End Set
    End Property

    Private _PrimaryAddress As String
    Public Property PrimaryAddress() As String
        Get
            Return _PrimaryAddress
        End Get
        Set(ByVal value As String)
            _PrimaryAddress = value
        End Set
    End Property

    Private _Phone_Numbers As String
    Public Property Phone_Numbers() As String
        Get
            Return _Phone_Numbers
        End Get
        Set(ByVal value As String)
            _Phone_Numbers = value
        End Set
    End Property

    ''' <summary>
    ''' Roster_Alerts and Runsheet_Alerts are separate texts; filling one leaves the other Nothing.
    ''' </summary>
    Private _Roster_alerts As String
    Public Property Roster_Alerts() As String
        Get
            Return _Roster_alerts
        End Get
        Set(ByVal value As String)
            _Roster_alerts = value
        End Set
    End Property

    Private _runsheet_alerts As String
    Public Property Runsheet_Alerts() As String
        Get
            Return _runsheet_alerts
        End Get
        Set(ByVal value As String)
            _runsheet_alerts = value
        End Set
    End Property

    Private _Notes As String
    Public Property Notes() As String
        Get
            Return _Notes
        End Get
        Set(ByVal value As String)
            _Notes = value
        End Set
    End Property

    ''' <summary>
    ''' PinCode is held as text, so leading zeros are kept as entered.
    ''' </summary>
    Private _PinCode As String
    Public Property PinCode() As String
        Get
            Return _PinCode
        End Get
        Set(ByVal value As String)
            _PinCode = value
        End Set
    End Property

    Private _Simple_Address As String

    Public Property Simple_Address() As String
        Get
            Return _Simple_Address
        End Get
        Set(ByVal value As String)
            _Simple_Address = value
        End Set
    End Property

    Private _Email As String
    Public Property Email() As String
        Get
            Return _Email
        End Get
        Set(ByVal value As String)
            _Email = value
        End Set
    End Property

    ''' <summary>
    ''' ACCOUNTINGIDENTIFIER is another stored string, independent of AccountNo and Personid.
    ''' </summary>
    Private _ACCOUNTINGIDENTIFIER As String
    Public Property ACCOUNTINGIDENTIFIER() As String
        Get
            Return _ACCOUNTINGIDENTIFIER
        End Get
        Set(ByVal value As String)
            _ACCOUNTINGIDENTIFIER = value
        End Set
    End Property

    Private _DateOfBirth As String
    Public Property DateOfBirth() As String
        Get
            Return _DateOfBirth
        End Get
        Set(ByVal value As String)
            _DateOfBirth = value
        End Set
    End Property

    ''' <summary>
    ''' Age is not computed from DateOfBirth; both are set separately and can disagree if only one
    ''' is updated.
    ''' </summary>
    Private _age As String
    Public Property Age() As String
        Get
            Return _age
        End Get
        Set(ByVal value As String)
            _age = value
        End Set
    End Property

    ''' <summary>
    ''' Shift_Goal is free text with no length or format limit in this class.
    ''' </summary>
    Private _Shift_Goal As String
    Public Property Shift_Goal() As String
        Get
            Return _Shift_Goal
        End Get
        Set(ByVal value As String)
            _Shift_Goal = value
        End Set
    End Property


End Class
