''' <summary>
''' Holds one user's account details and per-user settings as auto-implemented properties with no
''' validation or behaviour of its own, so each value stays whatever a caller last assigned.
''' </summary>
Public Class UserInfo
    Public Property UserId As String
    Public Property UserName As String
    Public Property Password As String
    Public Property Receipient As String
    Public Property TimeSheet As String
    Public Property Staffcode As String
    ''' <summary>
    ''' Login is a Boolean, so it reads False until a caller sets it.
    ''' </summary>
    Public Property Login As Boolean
    Public Property TMMode As String
    Public Property RecipientDocFolder As String
    Public Property TAMode As String
    ''' <summary>
    ''' AllowSetTime and most of the switches below are Strings, not Booleans, so they start as
    ''' Nothing and hold whatever text the caller stores; only Login and AllowPicUpload are typed
    ''' Boolean.
    ''' </summary>
    Public Property AllowSetTime As String
    Public Property MobileFutureLimit As Integer
    Public Property AllowPicUpload As Boolean
    ''' <summary>
    ''' Both counts are Long and start at 0, and nothing here keeps Connected_Users at or below
    ''' Total_No_of_Usrs.
    ''' </summary>
    Public Property Total_No_of_Usrs As Long
    Public Property Connected_Users As Long
    Public Property StaffLocationUpdateInterval As String
    Public Property MobileIncident As String
    Public Property mobilegeocodelimit As String
    Public Property Security_Token As String
    Public Property Apply_Goe_Location_Setting As String
    Public Property UserSessionLimit As String
    Public Property Enable_Shift_End_Alarm As String
    Public Property ShowClientPhoneInApp As String
    Public Property CheckAlertInterval As String
    Public Property RosterRequested As String
    Public Property EnableRosterDelivery As String
    Public Property MinimumInternetSpeedForOnline As String
    Public Property AllowLeaveEntry As String
    Public Property GeolocateEnabled As String
    Public Property AllowViewBookings As String
    Public Property EnableViewNoteCases As String
    Public Property MTAAutRefreshOnLogin As String
    Public Property Enable_Shift_Start_Alarm As String
    Public Property AcceptBookings As String
    Public Property AllowMTASaveUserPass As String
End Class
