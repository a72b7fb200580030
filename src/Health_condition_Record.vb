' Pairs a record number with a description, both held as strings and returned unchanged; this is
' the element type of the condition and medication lists.
Imports System.Web.Script.Serialization
Public Class Health_condition_Record

    Private _RecordNo As String
    Public Property RecordNo() As String
        Get
            Return _RecordNo
        End Get
        Set(ByVal Value As String)
            _RecordNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Description is backed by _Desctiontion, so use the property name in any binding.
    ''' </summary>
    Private _Desctiontion As String
    Public Property Description() As String
        Get
            Return _Desctiontion
        End Get
        Set(ByVal Value As String)
            _Desctiontion = Value
        End Set
    End Property

End Class
