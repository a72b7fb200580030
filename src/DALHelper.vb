Imports System.Configuration
Imports System.Web

Public Class DALHelper
    ''' <summary>
    ''' Read once when DALHelper is first used and fails unless a "conStr" entry exists;
    ''' setConnectionString replaces it.
    ''' </summary>
    Public Shared ConnectionString As String = ConfigurationManager.ConnectionStrings("conStr").ToString

    Public Sub New()

    End Sub
    Public Sub m()
        ConfigurationManager.ConnectionStrings("conStr").ToString()
    End Sub

    Public Sub setConnectionString(newConnectionString)
        ConnectionString = newConnectionString
    End Sub

    ''' <summary>
    ''' Reads the config entry again on every call.
    ''' </summary>
    Public Function getConnectionString() As String
        Return ConfigurationManager.ConnectionStrings("conStr").ToString()
    End Function


End Class
