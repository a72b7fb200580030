Imports Microsoft.VisualBasic


''' <summary>
''' Summary description for Recipient_ONI
''' </summary>
Public Class Recipient_ONI

    ''' <summary>
    ''' Unlike Recipient, this class is not marked Serializable. It holds nested Address,
    ''' ContactDetail, Person_detail and LetterOfName objects.
    ''' </summary>
    Private _Personid As String
    ''' <summary>
    ''' Holds one recipient's details as plain data, with no behaviour beyond storing and returning
    ''' values. Every property is a simple Get/Set over its own private field, with no validation,
    ''' trimming or conversion, so whatever a caller assigns is exactly what later reads return. The
    ''' fields fall into groups: identity and name text, birth data, three separate Address slots,
    ''' and five contact channels that each pair a ContactDetail with an ONI_*Message string.
    ''' Further groups hold two Person_detail entries plus ONIDoctor, admission and discharge text,
    ''' type, state and status strings, and a LetterOfName. Filling the object and reading it back,
    ''' including any order of assignment, is left to calling code.
    ''' </summary>
    Public Property PersonId() As String
        Get
            Return _Personid
        End Get
        Set(ByVal value As String)
            _Personid = value
        End Set
    End Property

    ''' <summary>
    ''' Title and the name fields that follow are independent strings, and a fresh instance returns
    ''' Nothing for each, so callers building a display name should test them with
    ''' String.IsNullOrEmpty rather than comparing to a literal.
    ''' </summary>
    Private _Title As String
    Public Property Title() As String
        Get
            Return _Title
        End Get
        Set(ByVal value As String)
            _Title = value
        End Set
    End Property

    Private _Surname As String
    Public Property Surname() As String
        Get
            Return _Surname
        End Get
        Set(ByVal value As String)
            _Surname = value
        End Set
    End Property

    ''' <summary>
    ''' FirstName, MiddleNames and PreferredName are stored separately; MiddleNames is a single
    ''' string, so several middle names share one value in whatever form the caller supplies.
    ''' </summary>
    Private _FirstName As String
    Public Property FirstName() As String
        Get
            Return _FirstName
        End Get
        Set(ByVal value As String)
            _FirstName = value
        End Set
    End Property

    Private _MiddleNames As String
    Public Property MiddleNames() As String
        Get
            Return _MiddleNames
        End Get
        Set(ByVal value As String)
            _MiddleNames = value
        End Set
    End Property

    Private _PreferredName As String
    Public Property PreferredName() As String
        Get
            Return _PreferredName
        End Get
        Set(ByVal value As String)
            _PreferredName = value
        End Set
    End Property

    ''' <summary>
    ''' Gender accepts any string; no fixed set of codes is checked here, so comparisons elsewhere
    ''' must match the exact text and case that was assigned.
    ''' </summary>
    Private _Gender As String
    Public Property Gender() As String
        Get
            Return _Gender
        End Get
        Set(ByVal value As String)
            _Gender = value
        End Set
    End Property


    ''' <summary>
    ''' DateOfBirth and BirthDateEstimate are both strings. Nothing here ties the estimate to the
    ''' date.
    ''' </summary>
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
    ''' BirthDateEstimate is kept as its own string and is returned exactly as set, whatever
    ''' DateOfBirth holds.
    ''' </summary>
    Private _BirthDateEstimate As String
    Public Property BirthDateEstimate() As String
        Get
            Return _BirthDateEstimate
        End Get
        Set(ByVal value As String)
            _BirthDateEstimate = value
        End Set
    End Property

    ''' <summary>
    ''' ContactIssues is free text with no structure imposed by this class; the setter stores it
    ''' unchanged, including any leading or trailing spaces.
    ''' </summary>
    Private _ContactIssues As String
    Public Property ContactIssues() As String
        Get
            Return _ContactIssues
        End Get
        Set(ByVal value As String)
            _ContactIssues = value
        End Set
    End Property

    ''' <summary>
    ''' Object-valued properties start as Nothing until set, so callers must check before reading
    ''' their members.
    ''' </summary>
    Private _UsualAddress As Address
    ''' <summary>
    ''' The getter returns the same object the setter received, so changing a member of the returned
    ''' Address changes what this recipient holds.
    ''' </summary>
    Public Property UsualAddress() As Address
        Get
            Return _UsualAddress
        End Get
        Set(ByVal value As Address)
            _UsualAddress = value
        End Set
    End Property

    Private _ContactAddress As Address
    ''' <summary>
    ''' ContactAddress is stored independently of UsualAddress, so assigning one leaves the other at
    ''' whatever value it already held, possibly Nothing.
    ''' </summary>
    Public Property ContactAddress() As Address
        Get
            Return _ContactAddress
        End Get
        Set(ByVal value As Address)
            _ContactAddress = value
        End Set
    End Property

    ''' <summary>
    ''' Each contact channel has a ContactDetail and a separate ONI_*Message string. Setting one
    ''' does not set the other.
    ''' </summary>
    Private _ONI_HomeMessage As String
    ''' <summary>
    ''' The ONI_*Message strings are plain text; none of the five message properties reads or
    ''' validates the ContactDetail of the same channel.
    ''' </summary>
    Public Property ONI_HomeMessage() As String
        Get
            Return _ONI_HomeMessage
        End Get
        Set(ByVal value As String)
            _ONI_HomeMessage = value
        End Set
    End Property

    Private _contact_Home As ContactDetail
    ''' <summary>
    ''' Contact_Home and the other ContactDetail properties default to Nothing; reading a member of
    ''' one that was never assigned raises a NullReferenceException.
    ''' </summary>
    Public Property Contact_Home() As ContactDetail
        Get
            Return _contact_Home
        End Get
        Set(ByVal value As ContactDetail)
            _contact_Home = value
        End Set
    End Property

    Private _ONI_WorkMessage As String
    Public Property ONI_WorkMessage() As String
        Get
            Return _ONI_WorkMessage
        End Get
        Set(ByVal value As String)
            _ONI_WorkMessage = value
        End Set
    End Property

    Private _contact_work As ContactDetail
    ''' <summary>
    ''' The backing field _contact_work differs in case from the property name Contact_Work; Visual
    ''' Basic ignores case in identifiers, so the field name must stay distinct from the property
    ''' name in more than case.
    ''' </summary>
    Public Property Contact_Work() As ContactDetail
        Get
            Return _contact_work
        End Get
        Set(ByVal value As ContactDetail)
            _contact_work = value
        End Set
    End Property


    ''' <summary>
    ''' The public name is Contact_MOBILE, backed by _MOBILE. Likewise Contact_FAX is backed by
    ''' _Fax.
    ''' </summary>
    Private _MOBILE As ContactDetail
    Public Property Contact_MOBILE() As ContactDetail
        Get
            Return _MOBILE
        End Get
        Set(ByVal value As ContactDetail)
            _MOBILE = value
        End Set
    End Property

    Private _ONI_MobileMessage As String
    Public Property ONI_MobileMessage() As String
        Get
            Return _ONI_MobileMessage
        End Get
        Set(ByVal value As String)
            _ONI_MobileMessage = value
        End Set
    End Property

    Private _Fax As ContactDetail
    ''' <summary>
    ''' The property name Contact_FAX and its field _Fax differ beyond case, so searching for either
    ''' name alone misses the other when renaming.
    ''' </summary>
    Public Property Contact_FAX() As ContactDetail
        Get
            Return _Fax
        End Get
        Set(ByVal value As ContactDetail)
            _Fax = value
        End Set
    End Property

    Private _ONI_FaxMessage As String
    Public Property ONI_FaxMessage() As String
        Get
            Return _ONI_FaxMessage
        End Get
        Set(ByVal value As String)
            _ONI_FaxMessage = value
        End Set
    End Property

    Private _Contact_EMAIL As ContactDetail
    ''' <summary>
    ''' Contact_EMAIL is the last of the five ContactDetail channels; like the others it holds a
    ''' reference, so sharing one ContactDetail between two channels links their contents.
    ''' </summary>
    Public Property Contact_EMAIL() As ContactDetail
        Get
            Return _Contact_EMAIL
        End Get
        Set(ByVal value As ContactDetail)
            _Contact_EMAIL = value
        End Set
    End Property


    Private _ONI_EmailMessage As String
    Public Property ONI_EmailMessage() As String
        Get
            Return _ONI_EmailMessage
        End Get
        Set(ByVal value As String)
            _ONI_EmailMessage = value
        End Set
    End Property


    Private _Recipient_type As String
    ''' <summary>
    ''' Recipient_Type is an unchecked string; any value, including Nothing, is stored, and no other
    ''' property here changes with it.
    ''' </summary>
    Public Property Recipient_Type() As String
        Get
            Return _Recipient_type
        End Get
        Set(ByVal value As String)
            _Recipient_type = value
        End Set
    End Property


    ''' <summary>
    ''' Person1, Person2 and ONIDoctor reuse Person_detail. The same instance may be assigned to
    ''' more than one of them, and a change through one would then show in the others.
    ''' </summary>
    Private _person1 As Person_detail
    Public Property Person1() As Person_detail
        Get
            Return _person1
        End Get
        Set(ByVal value As Person_detail)
            _person1 = value
        End Set
    End Property

    Private _person2 As Person_detail
    ''' <summary>
    ''' Person2 is independent of Person1; setting it does not require Person1 to be set first, so
    ''' code reading Person2 cannot assume Person1 is present.
    ''' </summary>
    Public Property Person2() As Person_detail
        Get
            Return _person2
        End Get
        Set(ByVal value As Person_detail)
            _person2 = value
        End Set
    End Property


    Private _ONIDoctor As Person_detail
    ''' <summary>
    ''' ONIDoctor uses the same Person_detail type as Person1 and Person2, so nothing in the type
    ''' itself distinguishes a doctor entry from a person entry.
    ''' </summary>
    Public Property ONIDoctor() As Person_detail
        Get
            Return _ONIDoctor
        End Get
        Set(ByVal value As Person_detail)
            _ONIDoctor = value
        End Set
    End Property

    Private _state As String
    ''' <summary>
    ''' State and Status are two separate strings with no link between them; updating one never
    ''' updates the other.
    ''' </summary>
    Public Property State() As String
        Get
            Return _state
        End Get
        Set(ByVal value As String)
            _state = value
        End Set
    End Property

    ''' <summary>
    ''' AdmissionDate and DischargeDate are unparsed text. No order between them is enforced.
    ''' </summary>
    Private _AdmissionDate As String
    Public Property AdmissionDate() As String
        Get
            Return _AdmissionDate
        End Get
        Set(ByVal value As String)
            _AdmissionDate = value
        End Set
    End Property


    Private _DischargeDate As String
    ''' <summary>
    ''' DischargeDate may be set while AdmissionDate is still Nothing, or the reverse, so each must
    ''' be checked on its own before use.
    ''' </summary>
    Public Property DischargeDate() As String
        Get
            Return _DischargeDate
        End Get
        Set(ByVal value As String)
            _DischargeDate = value
        End Set
    End Property

    Private _status As String
    Public Property Status() As String
        Get
            Return _status
        End Get
        Set(ByVal value As String)
            _status = value
        End Set
    End Property

    Private _LetterOfName As LetterOfName
    ''' <summary>
    ''' The property has the same name as its type; Visual Basic allows this, and inside this class
    ''' the bare name may refer to the property, so references meant for the type can need
    ''' qualifying.
    ''' </summary>
    Public Property LetterOfName() As LetterOfName
        Get
            Return _LetterOfName
        End Get
        Set(ByVal value As LetterOfName)
            _LetterOfName = value
        End Set
    End Property

    ''' <summary>
    ''' Primary_Address is separate from UsualAddress and ContactAddress. Nothing copies between the
    ''' three.
    ''' </summary>
    Private _Primary_address As Address
    ''' <summary>
    ''' Primary_Address defaults to Nothing like the other Address properties, and the getter hands
    ''' back the stored reference directly.
    ''' </summary>
    Public Property Primary_Address() As Address
        Get
            Return _Primary_address
        End Get
        Set(ByVal value As Address)
            _Primary_address = value
        End Set
    End Property

End Class
