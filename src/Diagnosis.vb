''' <summary>
''' Stores one diagnosis entry as four independent strings: a record number under the property
''' RecrodNo, a description, an ICDCode and a Code. The class keeps no link between ICDCode and
''' Code, so setting one leaves the other unchanged.
''' </summary>
Public Class Diagnosis
    Dim _RecrodNo As String
    Public Property RecrodNo() As String
        Get
            Return _RecrodNo
        End Get
        Set(ByVal Value As String)
            _RecrodNo = Value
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
    Dim _ICDCode As String
    Public Property ICDCode() As String
        Get
            Return _ICDCode
        End Get
        Set(ByVal Value As String)
            _ICDCode = Value
        End Set
    End Property
    Dim _Code As String
    Public Property Code() As String
        Get
            Return _Code
        End Get
        Set(ByVal Value As String)
            _Code = Value
        End Set
    End Property
End Class
