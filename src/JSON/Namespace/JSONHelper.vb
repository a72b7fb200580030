' Serializes any object to JSON with JavaScriptSerializer, raising its length limit so large
' payloads do not throw.
Imports System.Web.Script.Serialization


Namespace JSON.Namespace
Public Class JSONHelper

    Public Shared Function ToJSON(ByVal obj As Object) As String
        'increase the max
        Dim Serializer = New JavaScriptSerializer()
        Serializer.MaxJsonLength = Int32.MaxValue
        Return Serializer.Serialize(obj)
    End Function

End Class


End Namespace
