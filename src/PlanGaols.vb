' Holds a care plan: its number, name, start date, a quote header record number and a list of Goal
' items. All values are strings apart from the list.
Imports System.Web.Script.Serialization
Public Class PlanGaols

    Private _PlanNumber As String
    Public Property PlanNumber() As String
        Get
            Return _PlanNumber
        End Get
        Set(ByVal Value As String)
            _PlanNumber = Value
        End Set
    End Property


    Private _Careplan_Name As String
    Public Property Careplan_Name() As String
        Get
            Return _Careplan_Name
        End Get
        Set(ByVal Value As String)
            _Careplan_Name = Value
        End Set
    End Property


    ''' <summary>
    ''' Goals is backed by _gaol and is not created here, so it is Nothing until assigned. Adding a
    ''' goal before then throws NullReferenceException.
    ''' </summary>
    Private _gaol As List(Of Goal)
    Public Property Goals() As List(Of Goal)
        Get
            Return _gaol
        End Get
        Set(ByVal Value As List(Of Goal))
            _gaol = Value
        End Set
    End Property

    ''' <summary>
    ''' DocStartDate is unparsed text, so its format is set by the caller, and string order is not
    ''' date order.
    ''' </summary>
    Private _DocStartDate As String
    Public Property DocStartDate() As String
        Get
            Return _DocStartDate
        End Get
        Set(ByVal Value As String)
            _DocStartDate = Value
        End Set
    End Property


    Private _QteHdrRecordNo As String
    Public Property QteHdrRecordNo() As String
        Get
            Return _QteHdrRecordNo
        End Get
        Set(ByVal Value As String)
            _QteHdrRecordNo = Value
        End Set
    End Property
End Class
