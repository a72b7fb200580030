Imports System
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.Security
Imports System.Web.SessionState
Imports System.Threading
Imports System.Timers




''' <summary>
''' Application and session events. Also starts the 30-second job that prepares push notifications.
''' </summary>
Public Class Global_asax
    Inherits System.Web.HttpApplication

    Protected Shared Timer1 As Threading.Timer
    Dim workerThread As System.Threading.Thread

    ''' <summary>
    ''' The same list object is stored in Application("Sessions"), so changes made through either
    ''' reference are seen by both.
    ''' </summary>
    Public Shared Active_Sessions As New List(Of String)

    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the application is started
        HttpContext.Current.Application("visitors_online") = 0

        HttpContext.Current.Application("Sessions") = Active_Sessions

        ' This thread only creates the timer and then ends. The timer's Elapsed events run on the
        ' thread pool.
        workerThread = New Thread(New ThreadStart(AddressOf MTA_Stat_Timer))
        workerThread.IsBackground = True
        workerThread.Name = "MTA_Stat_Timer"
        workerThread.Start()

    End Sub
    Protected Sub MTA_Stat_Timer()

        Dim t As Timers.Timer = New Timers.Timer


        AddHandler t.Elapsed, AddressOf TimerWorker

        ' 30000 ms is 30 seconds. With AutoReset, Elapsed keeps firing on schedule even while an
        ' earlier run is still going, so runs can overlap.
        t.Interval = 30000
        t.Enabled = True
        t.AutoReset = True
        t.Start()

    End Sub

    Protected Sub TimerWorker(sender As Object, e As ElapsedEventArgs)
        'code to do something every 30 seconds or so
        Dim obj_DAL_Roster As New DAL_Roster()

        ' System.Timers.Timer swallows exceptions thrown from Elapsed handlers, so a failure here
        ' is silent and the next tick still runs.
        obj_DAL_Roster.Create_Pushups()

    End Sub

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the session is started
        Session.Timeout = 10
    End Sub

    Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires at the beginning of each request
    End Sub

    Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires upon attempting to authenticate the use
    End Sub

    Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when an error occurs

    End Sub

    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the session ends
        'Fix for biometrics sessions
        Try
            Try
                Active_Sessions = Application("Sessions")
                ' Both the user name and the session ID are removed because either may have been
                ' added. Removing an absent item does nothing.
                Active_Sessions.Remove(Session("user"))
                Active_Sessions.Remove(Session.SessionID)
                Application("Sessions") = Active_Sessions
            Catch ex As Exception

            End Try

            ' The lock covers the read, decrement and write of the visitor count. Session_End runs
            ' with no request, so HttpContext.Current is Nothing here and Application is used.
            Application.Lock()
            Application("visitors_online") = Convert.ToInt64(Application("visitors_online")) - 1
            Application.UnLock()
        Catch ex As Exception

        End Try

    End Sub

    Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
        'try to reset number of online users
        Try
            HttpContext.Current.Application.Lock()
            Application("visitors_online") = 0
            HttpContext.Current.Application.UnLock()
        Catch ex As Exception

        End Try

        ' Fires when the application ends
    End Sub

End Class
