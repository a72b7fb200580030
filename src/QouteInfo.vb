''' <summary>
''' Carries quote data in two classes, Qoute_Info and Qoute_Info_Report, each made of private fields
''' behind plain get/set properties. Qoute_Info_Report repeats many of the amount fields of
''' Qoute_Info and adds CompanyInfo and Qoute_Header_Report references. Both classes hold amounts
''' such as BaseQoute_Amt, Admin_Total and TotalQoute as text and keep them as assigned, and no
''' property computes one from another. Line items travel as a List(Of Qoute_Line). Its reference is
''' stored and returned as is, so adding to the list read from Qoute_Lines changes the object's own
''' list.
''' </summary>
Public Class Qoute_Info
    Private _PlanType As String
    Public Property PlanType() As String
        Get
            Return _PlanType
        End Get
        Set(ByVal value As String)
            _PlanType = value
        End Set
    End Property
    ''' <summary>
    ''' fromDate and ToDate are plain strings. Nothing checks that they hold dates or that fromDate
    ''' comes before ToDate.
    ''' </summary>
    Private _fromDate As String
    Public Property fromDate() As String
        Get
            Return _fromDate
        End Get
        Set(ByVal value As String)
            _fromDate = value
        End Set
    End Property
    Private _toDate As String
    Public Property ToDate() As String
        Get
            Return _toDate
        End Get
        Set(ByVal value As String)
            _toDate = value
        End Set
    End Property
    Private _QouteBase As String
    Public Property QouteBase() As String
        Get
            Return _QouteBase
        End Get
        Set(ByVal value As String)
            _QouteBase = value
        End Set
    End Property
    ''' <summary>
    ''' The list stays Nothing until one is assigned. Code that calls Qoute_Lines.Add on a new
    ''' Qoute_Info must assign a list first.
    ''' </summary>
    Private _Qoute_Line As List(Of Qoute_Line)
    Public Property Qoute_Lines() As List(Of Qoute_Line)
        Get
            Return _Qoute_Line
        End Get
        Set(ByVal value As List(Of Qoute_Line))
            _Qoute_Line = value
        End Set
    End Property
    Private _GovtContribution As String
    Public Property GovtContribution() As String
        Get
            Return _GovtContribution
        End Get
        Set(ByVal value As String)
            _GovtContribution = value
        End Set
    End Property
    ''' <summary>
    ''' _contigency backs Contigency. It is a separate field from _Contingency, which backs
    ''' Contingency further down, so writing one leaves the other unchanged. The same spelling must
    ''' be used to store and to read a value.
    ''' </summary>
    Private _contigency As String
    Public Property Contigency() As String
        Get
            Return _contigency
        End Get
        Set(ByVal value As String)
            _contigency = value
        End Set
    End Property
    Private _billingTo As String
    Public Property BillingTo() As String
        Get
            Return _billingTo
        End Get
        Set(ByVal value As String)
            _billingTo = value
        End Set
    End Property
    ''' <summary>
    ''' BaseQoute_Amt, Admin_Total and TotalQoute are stored independently. For example, setting
    ''' BaseQoute_Amt to "100" and Admin_Total to "10" leaves TotalQoute at whatever was last
    ''' assigned, which is Nothing on a new object.
    ''' </summary>
    Private _BaseQoute_Amt As String
    Public Property BaseQoute_Amt() As String
        Get
            Return _BaseQoute_Amt
        End Get
        Set(ByVal value As String)
            _BaseQoute_Amt = value
        End Set
    End Property
    Private _admin_total As String
    Public Property Admin_Total() As String
        Get
            Return _admin_total
        End Get
        Set(ByVal value As String)
            _admin_total = value
        End Set
    End Property
    Private _TotalQoute As String
    Public Property TotalQoute() As String
        Get
            Return _TotalQoute
        End Get
        Set(ByVal value As String)
            _TotalQoute = value
        End Set
    End Property
    Private _AccountNo As String
    Public Property AccountNo() As String
        Get
            Return _AccountNo
        End Get
        Set(ByVal value As String)
            _AccountNo = value
        End Set
    End Property
    Private _docNo As String
    Public Property DocNo() As String
        Get
            Return _docNo
        End Get
        Set(ByVal value As String)
            _docNo = value
        End Set
    End Property
    Private _Basis As String
    Public Property Basis() As String
        Get
            Return _Basis
        End Get
        Set(ByVal value As String)
            _Basis = value
        End Set
    End Property
    Private _Contingency As String
    Public Property Contingency() As String
        Get
            Return _Contingency
        End Get
        Set(ByVal value As String)
            _Contingency = value
        End Set
    End Property
    Private _RecordNumber As String
    Public Property RecordNumber() As String
        Get
            Return _RecordNumber
        End Get
        Set(ByVal value As String)
            _RecordNumber = value
        End Set
    End Property
    Private _Budget As String
    Public Property Budget() As String
        Get
            Return _Budget
        End Get
        Set(ByVal value As String)
            _Budget = value
        End Set
    End Property
    ''' <summary>
    ''' AdminAmount_Perc is also text, so any percentage arithmetic needs the caller to parse it and
    ''' to handle Nothing or non-numeric text.
    ''' </summary>
    Private _AdminAmount_Perc As String
    Public Property AdminAmount_Perc() As String
        Get
            Return _AdminAmount_Perc
        End Get
        Set(ByVal value As String)
            _AdminAmount_Perc = value
        End Set
    End Property
    Private _Contribution As String
    Public Property Contribution() As String
        Get
            Return _Contribution
        End Get
        Set(ByVal value As String)
            _Contribution = value
        End Set
    End Property
    ''' <summary>
    ''' The backing field here is _s_CPID and the property is CPID. Qoute_Info_Report keeps its own
    ''' _s_CPID under the name S_CPID, so mapping between the two classes must pair CPID with
    ''' S_CPID.
    ''' </summary>
    Private _s_CPID As String
    Public Property CPID() As String
        Get
            Return _s_CPID
        End Get
        Set(ByVal value As String)
            _s_CPID = value
        End Set
    End Property
    ''' <summary>
    ''' iCategory is a String here, on Qoute_Info_Report and on Qoute_Line, and nothing keeps the
    ''' three copies in step.
    ''' </summary>
    Private _iCategory As String
    Public Property iCategory() As String
        Get
            Return _iCategory
        End Get
        Set(ByVal value As String)
            _iCategory = value
        End Set
    End Property

End Class

''' <summary>
''' Qoute_Info_Report shares many property names with Qoute_Info, but no public member of it returns
''' a Qoute_Info. Every value wanted here must be copied across property by property.
''' </summary>
Public Class Qoute_Info_Report


    Private _docNo As String
    Public Property DocNo() As String
        Get
            Return _docNo
        End Get
        Set(ByVal value As String)
            _docNo = value
        End Set
    End Property

    Private _s_CPID As String
    Public Property S_CPID() As String
        Get
            Return _s_CPID
        End Get
        Set(ByVal value As String)
            _s_CPID = value
        End Set
    End Property

    Private _qoute_info As Qoute_Info

    ''' <summary>
    ''' The setter keeps the list reference it receives. If the same list is also assigned to a
    ''' Qoute_Info, both objects see any later change to it.
    ''' </summary>
    Private _Qoute_Line As List(Of Qoute_Line)
    Public Property Qoute_Lines() As List(Of Qoute_Line)
        Get
            Return _Qoute_Line
        End Get
        Set(ByVal value As List(Of Qoute_Line))
            _Qoute_Line = value
        End Set
    End Property

    ''' <summary>
    ''' CompanyInfo starts as Nothing and is never created by this class, so a reader must check for
    ''' Nothing before using its members.
    ''' </summary>
    Private _companyinfo As CompanyInfo
    Public Property CompanyInfo() As CompanyInfo
        Get
            Return _companyinfo
        End Get
        Set(ByVal value As CompanyInfo)
            _companyinfo = value
        End Set
    End Property

    Private _Provider As String
    Public Property Provider() As String
        Get
            Return _Provider
        End Get
        Set(ByVal value As String)
            _Provider = value
        End Set
    End Property

    ''' <summary>
    ''' Qoute_Header_Report is another reference that starts as Nothing and is only set by a caller.
    ''' </summary>
    Private _Qoute_Header_Report As Qoute_Header_Report
    Public Property Qoute_Header_Report() As Qoute_Header_Report
        Get
            Return _Qoute_Header_Report
        End Get
        Set(ByVal value As Qoute_Header_Report)
            _Qoute_Header_Report = value
        End Set
    End Property


    Private _iCategory As String
    Public Property iCategory() As String
        Get
            Return _iCategory
        End Get
        Set(ByVal value As String)
            _iCategory = value
        End Set
    End Property

    Private _MainGroup As String
    Public Property MainGroup() As String
        Get
            Return _MainGroup
        End Get
        Set(ByVal value As String)
            _MainGroup = value
        End Set
    End Property

    ''' <summary>
    ''' Only one contingency field exists here, spelled Contingency. Copying from Qoute_Info
    ''' therefore means choosing between that class's Contigency and Contingency.
    ''' </summary>
    Private _Contingency As String
    Public Property Contingency() As String
        Get
            Return _Contingency
        End Get
        Set(ByVal value As String)
            _Contingency = value
        End Set
    End Property

    Private _QouteBase As String
    Public Property QouteBase() As String
        Get
            Return _QouteBase
        End Get
        Set(ByVal value As String)
            _QouteBase = value
        End Set
    End Property

    Private _Basis As String
    Public Property Basis() As String
        Get
            Return _Basis
        End Get
        Set(ByVal value As String)
            _Basis = value
        End Set
    End Property

    Private _RecordNumber As String
    Public Property RecordNumber() As String
        Get
            Return _RecordNumber
        End Get
        Set(ByVal value As String)
            _RecordNumber = value
        End Set
    End Property

    Private _Budget As String
    Public Property Budget() As String
        Get
            Return _Budget
        End Get
        Set(ByVal value As String)
            _Budget = value
        End Set
    End Property

    Private _AdminAmount_Perc As String
    Public Property AdminAmount_Perc() As String
        Get
            Return _AdminAmount_Perc
        End Get
        Set(ByVal value As String)
            _AdminAmount_Perc = value
        End Set
    End Property

    Private _Contribution As String
    Public Property Contribution() As String
        Get
            Return _Contribution
        End Get
        Set(ByVal value As String)
            _Contribution = value
        End Set
    End Property

    Private _GovtContribution As String
    Public Property GovtContribution() As String
        Get
            Return _GovtContribution
        End Get
        Set(ByVal value As String)
            _GovtContribution = value
        End Set
    End Property

    ''' <summary>
    ''' As in Qoute_Info, the amounts are text and no total is derived from them. TotalQoute holds
    ''' only what a caller assigns.
    ''' </summary>
    Private _BaseQoute_Amt As String
    Public Property BaseQoute_Amt() As String
        Get
            Return _BaseQoute_Amt
        End Get
        Set(ByVal value As String)
            _BaseQoute_Amt = value
        End Set
    End Property

    Private _admin_total As String
    Public Property Admin_Total() As String
        Get
            Return _admin_total
        End Get
        Set(ByVal value As String)
            _admin_total = value
        End Set
    End Property

    Private _TotalQoute As String
    Public Property TotalQoute() As String
        Get
            Return _TotalQoute
        End Get
        Set(ByVal value As String)
            _TotalQoute = value
        End Set
    End Property

End Class
