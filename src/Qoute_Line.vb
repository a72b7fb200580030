''' <summary>
''' Represents one quote line made of identifying text, quantities, numeric values and grouping
''' fields, all behind get/set properties that store what they receive. price, Amount, GST and Total
''' are Double and QouteQty is an Integer, all starting at 0. Every other member is a String
''' starting as Nothing. No member derives Amount or Total from the others, so the code that fills a
''' line must set each value itself.
''' </summary>
Public Class Qoute_Line
    Private _Doc_Hdr_ID As String
    Public Property Doc_Hdr_ID() As String
        Get
            Return _Doc_Hdr_ID
        End Get
        Set(ByVal value As String)
            _Doc_Hdr_ID = value
        End Set
    End Property
    Private _Recordno As String
    Public Property Recordno() As String
        Get
            Return _Recordno
        End Get
        Set(ByVal value As String)
            _Recordno = value
        End Set
    End Property
    Private _ItemCode As String
    Public Property ItemCode() As String
        Get
            Return _ItemCode
        End Get
        Set(ByVal value As String)
            _ItemCode = value
        End Set
    End Property
    Private _Description As String
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property
    ''' <summary>
    ''' QouteQty is numeric, while Qty further down is a separate string. Setting QouteQty to 3
    ''' leaves Qty as Nothing, so readers must know which of the two the filling code uses.
    ''' </summary>
    Private _qouteQty As Integer
    Public Property QouteQty() As Integer
        Get
            Return _qouteQty
        End Get
        Set(ByVal value As Integer)
            _qouteQty = value
        End Set
    End Property
    Private _billUnit As String
    Public Property BillUnit() As String
        Get
            Return _billUnit
        End Get
        Set(ByVal value As String)
            _billUnit = value
        End Set
    End Property
    ''' <summary>
    ''' Double values are binary, so a value such as 0.1 is not held exactly. Summing many lines can
    ''' differ from a decimal total in the last digits.
    ''' </summary>
    Private _price As Double
    Public Property price() As Double
        Get
            Return _price
        End Get
        Set(ByVal value As Double)
            _price = value
        End Set
    End Property
    Private _amount As Double
    Public Property Amount() As Double
        Get
            Return _amount
        End Get
        Set(ByVal value As Double)
            _amount = value
        End Set
    End Property
    Private _GSt As Double
    Public Property GST() As Double
        Get
            Return _GSt
        End Get
        Set(ByVal value As Double)
            _GSt = value
        End Set
    End Property
    ''' <summary>
    ''' Total is stored only as set. With Amount 100 and GST 10, Total stays 0 until the caller
    ''' assigns 110.
    ''' </summary>
    Private _total As Double
    Public Property Total() As Double
        Get
            Return _total
        End Get
        Set(ByVal value As Double)
            _total = value
        End Set
    End Property
    Private _icategory As String
    Public Property iCategory() As String
        Get
            Return _icategory
        End Get
        Set(ByVal value As String)
            _icategory = value
        End Set
    End Property
    Private _Frequency As String
    Public Property Frequency As String
        Get
            Return _Frequency
        End Get
        Set(ByVal value As String)
            _Frequency = value
        End Set
    End Property
    Private _qty As String
    Public Property Qty As String
        Get
            Return _qty
        End Get
        Set(ByVal value As String)
            _qty = value
        End Set
    End Property
    ''' <summary>
    ''' Rate and Tax are text fields that sit beside the Double price and GST. Each is independent,
    ''' so updating price does not change Rate.
    ''' </summary>
    Private _rate As String
    Public Property Rate As String
        Get
            Return _rate
        End Get
        Set(ByVal value As String)
            _rate = value
        End Set
    End Property
    Private _tax As String
    Public Property Tax As String
        Get
            Return _tax
        End Get
        Set(ByVal value As String)
            _tax = value
        End Set
    End Property
    Private _PriceType As String
    Public Property PriceType As String
        Get
            Return _PriceType
        End Get
        Set(ByVal value As String)
            _PriceType = value
        End Set
    End Property

    ''' <summary>
    ''' QuotePerc and BudgetPerc are text, so any percentage calculation must parse them and handle
    ''' Nothing.
    ''' </summary>
    Private _QuotePerc As String
    Public Property QuotePerc As String
        Get
            Return _QuotePerc
        End Get
        Set(ByVal value As String)
            _QuotePerc = value
        End Set
    End Property
    Private _BudgetPerc As String
    Public Property BudgetPerc As String
        Get
            Return _BudgetPerc
        End Get
        Set(ByVal value As String)
            _BudgetPerc = value
        End Set
    End Property
    Private _Notes As String
    Public Property Notes As String
        Get
            Return _Notes
        End Get
        Set(ByVal value As String)
            _Notes = value
        End Set
    End Property
    Private _RosterGroup As String
    Public Property RosterGroup As String
        Get
            Return _RosterGroup
        End Get
        Set(ByVal value As String)
            _RosterGroup = value
        End Set
    End Property
    ''' <summary>
    ''' Qoute_Info_Report has a property with the same name, MainGroup, but nothing copies the value
    ''' between the two classes.
    ''' </summary>
    Private _MainGroup As String
    Public Property MainGroup As String
        Get
            Return _MainGroup
        End Get
        Set(ByVal value As String)
            _MainGroup = value
        End Set
    End Property
End Class
