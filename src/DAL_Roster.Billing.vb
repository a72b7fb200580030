' Works out the billing rate, unit and dataset type for one recipient's activity, returning them
' through ByRef strings and a success flag. The activity is first looked up in ItemTypes. When
' ServiceOverview forces a special price for this recipient, program and activity, the rate comes
' from that agreement. Otherwise a billing type is read, from RecipientPrograms under program
' billing or else from Recipients, and it picks which ItemTypes price column, percentage or fixed
' zero applies. One Finally block closes every reader, the connection and the adapter.
Imports System.Data.SqlClient
Imports System.Data
Imports System.Net.Mail
Imports System.Web

Imports Microsoft.VisualBasic
Imports System.Web.Script.Serialization.JavaScriptSerializer
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.Script.Serialization
Imports System.Security.Cryptography


Partial Public Class DAL_Roster

#Region "Billing Module"
    ''' <summary>
    ''' Returns True when a rate was settled or the activity needs none, and False when the activity
    ''' is unknown or any step throws; exceptions are logged, not rethrown. With its empty default,
    ''' s_Program only matches ServiceOverview and RecipientPrograms rows whose program is empty.
    ''' </summary>
    Public Function GetBillingRate(ByRef s_RecipientCode As String, ByRef s_ActivityCode As String, _
                                   ByRef s_NewBillingRate As String, ByRef s_NewBillingUnit As String, ByRef s_NewDatasetType As String, _
                                   Optional ByVal s_Program As String = "", Optional ByVal s_Status As String = "", Optional ByVal s_NewBiller As String = "") As Boolean


        Dim blnResult As Boolean = False
        '9th Feb 2020 - Reading type from system settigns. if 'program billing' then reading billing from RecipientPrograms instead of Recipieents table.
        Dim strBillingType As String = ""
        ' Set only for the PERCENTAGE type; Val reads it later, so an empty value gives a zero
        ' rate.
        Dim strPercantage As String = ""
        Dim dtbBillingType As SqlDataReader = Nothing

        Dim dtbItem As DataTableReader = Nothing
        Dim dtbServiceAgr As DataTableReader = Nothing
        Dim dtrBillingType As SqlDataReader = Nothing
        Dim Cmd As SqlCommand
        Dim blnGetSetting As Boolean = False
        Dim da As System.Data.SqlClient.SqlDataAdapter = Nothing
        Dim ds As System.Data.DataSet
        Dim conn As New SqlConnection

        conn = GetConnection()
        Try


            'get the price code and
            'service setting
            da = New SqlDataAdapter("SELECT Amount, Price2, Price3, Price4, Price5, Price6, Unit, HACCType FROM ItemTypes where ProcessClassification IN ('OUTPUT', 'EVENT') And Title = @Title", conn)
            ' If(..., "") passes an empty string rather than Nothing, because ADO.NET treats a
            ' parameter whose value is Nothing as not supplied and the query fails.
            da.SelectCommand.Parameters.AddWithValue("@Title", If(s_ActivityCode, ""))
            ds = New DataSet()
            da.Fill(ds)

            ' Only the first matching ItemTypes row is read, and its columns feed every branch
            ' below, including the special-price fallback.
            dtbItem = ds.Tables(0).CreateDataReader


            ' The special-price test below compares the lookup result with the text "True", so a
            ' missing ServiceOverview row and a false flag both fall through to the billing-type
            ' path.
            If dtbItem.Read Then

                'need a way to decide which service price code to choose ?
                'decide if service price code or user based billing rate
                'normal service price code will overwrite user ()

                If getValue("Select isnull(ForceSpecialPrice,0) from ServiceOverview where PersonID = '" & Replace(GetRecipientUniqueID(s_RecipientCode), "'", "''") & "' AND  ServiceProgram = '" & Replace(s_Program, "'", "''") & "' AND [Service Type] = '" & Replace(s_ActivityCode, "'", "''") & "'") = "True" Then
                    'get it from carer service
                    strBillingType = "SPECIALPRICE"

                    ' The agreement's rate is copied as stored, without the "$0.0000" formatting
                    ' used in the billing-type path, and its unit replaces the item's unit.
                    da = New SqlDataAdapter("SELECT UnitType, isnull([Unit Bill Rate],0) as [Unit Bill Rate], ServiceBiller FROM ServiceOverview where PersonID = @PersonID AND ServiceProgram = @Program AND [Service Type] = @ServiceType", conn)
                    da.SelectCommand.Parameters.AddWithValue("@PersonID", If(GetRecipientUniqueID(s_RecipientCode), ""))
                    da.SelectCommand.Parameters.AddWithValue("@Program", If(s_Program, ""))
                    da.SelectCommand.Parameters.AddWithValue("@ServiceType", If(s_ActivityCode, ""))
                    ds = New DataSet()
                    da.Fill(ds)

                    dtbServiceAgr = ds.Tables(0).CreateDataReader
                    If dtbServiceAgr.Read Then
                        s_NewBillingRate = dtbServiceAgr("Unit Bill Rate")
                        s_NewBillingUnit = dtbServiceAgr("UnitType")
                        s_NewDatasetType = NullToStr(dtbItem("HACCType"))
                        s_NewBiller = dtbServiceAgr("ServiceBiller")
                    Else
                        'nothing found
                        s_NewBillingRate = NullToStr(dtbItem("amount"))
                        s_NewBillingUnit = NullToStr(dtbItem("Unit"))
                        s_NewDatasetType = NullToStr(dtbItem("HACCType"))
                    End If
                Else
                    '20200209 - Check if Program based billing.
                    'IF yes then read billing type and persentage from Recipintsprogram table.
                    'In not then use existing procedure
                    If getValue("select BillingMethod from Registration") = "PROGRAM BILLING" Then

                        cmd = New SqlCommand
                        cmd.CommandType = CommandType.Text
                        ' Only program rows with a non-empty Billing value count; when none
                        ' matches, the type falls back to COMMERCIAL below.
                        cmd.CommandText = "SELECT Billing, isnull(Percentage,0) as Percentage FROM RecipientPrograms where isnull(Billing,'')<>'' and PersonID = @PersonID AND Program = @Program"
                        cmd.Parameters.AddWithValue("@PersonID", If(GetRecipientUniqueID(s_RecipientCode), ""))
                        cmd.Parameters.AddWithValue("@Program", If(s_Program, ""))
                        ' Fill opens and closes the connection itself and leaves it closed, so it
                        ' must be opened here before ExecuteReader.
                        If conn.State = ConnectionState.Closed Then conn.Open()
                        cmd.Connection = conn
                        dtrBillingType = cmd.ExecuteReader

                        If dtrBillingType.Read = True Then
                            strBillingType = dtrBillingType("Billing")

                            If strBillingType = "PERCENTAGE" Then
                                strPercantage = dtrBillingType("Percentage")
                            End If
                        Else
                            strBillingType = "COMMERCIAL"
                        End If

                    Else
                        Dim cmdBillingType As New SqlCommand
                        If conn.State = ConnectionState.Closed Then conn.Open()
                        cmdBillingType.Connection = conn
                        cmdBillingType.CommandType = CommandType.Text
                        ' Recipients is matched on the account code passed in, while the other
                        ' tables use the value from GetRecipientUniqueID. If no row is found,
                        ' strBillingType stays empty and Case Else prices at the item's Amount.
                        cmdBillingType.CommandText = "SELECT BillingMethod, PercentageRate FROM Recipients where AccountNo = @AccountNo"
                        cmdBillingType.Parameters.AddWithValue("@AccountNo", If(s_RecipientCode, ""))
                        dtbBillingType = cmdBillingType.ExecuteReader

                        If dtbBillingType.Read Then
                            strBillingType = NullToStr(dtbBillingType("BillingMethod"), False, False, 0, "COMMERCIAL")
                            If strBillingType = "PERCENTAGE" Then
                                strPercantage = NullToStr(dtbBillingType("PercentageRate"), False, False, 0, "100")
                            End If
                        End If
                    End If

                    'check if empty item price
                    If NullToStr(dtbItem("amount"), False, False, 0, "") <> "" Then

                        '20200209 - Code for Program Billing start here.
                        Select Case strBillingType
                            ' LEVEL1 to LEVEL5 select Price2 to Price6, FIXED gives zero, and
                            ' COMMERCIAL or any unknown type uses Amount. This Select runs only
                            ' when Amount is not empty; otherwise the rate is zero even for LEVEL
                            ' types.
                            Case "FIXED" : s_NewBillingRate = "$0.0000"
                            ' Example: Amount 120 with Percentage 25 gives 120 * (25 / 100) = 30,
                            ' formatted as "$30.0000".
                            Case "PERCENTAGE" : s_NewBillingRate = Format(dtbItem("amount") * (Val(strPercantage) / 100), "$0.0000")
                            Case "COMMERCIAL" : s_NewBillingRate = Format(NullToStr(dtbItem("amount"), False, False, 0, "0"), "$0.0000")
                            Case "LEVEL1" : s_NewBillingRate = Format(NullToStr(dtbItem("Price2"), False, False, 0, "0"), "$0.0000")
                            Case "LEVEL2" : s_NewBillingRate = Format(NullToStr(dtbItem("Price3"), False, False, 0, "0"), "$0.0000")
                            Case "LEVEL3" : s_NewBillingRate = Format(NullToStr(dtbItem("Price4"), False, False, 0, "0"), "$0.0000")
                            Case "LEVEL4" : s_NewBillingRate = Format(NullToStr(dtbItem("Price5"), False, False, 0, "0"), "$0.0000")
                            Case "LEVEL5" : s_NewBillingRate = Format(NullToStr(dtbItem("Price6"), False, False, 0, "0"), "$0.0000")
                            Case Else : s_NewBillingRate = Format(NullToStr(dtbItem("amount"), False, False, 0, "0"), "$0.0000")
                        End Select

                    Else
                        'default
                        s_NewBillingRate = "$0.0000"
                    End If

                    'item's unit
                    s_NewBillingUnit = NullToStr(dtbItem("Unit"), False, False, 0, "")

                    'HACCType for finances
                    s_NewDatasetType = NullToStr(dtbItem("HACCType"), False, False, 0, "")
                End If

                ' The item exists, so the call succeeds even when the rate comes out as zero.
                blnResult = True
            Else

                'go to default unit rate
                'this might not needed because all default 'event' are setup
                'in the service price code

                '11/07/2014
                'additional line for unavailable
                Select Case s_ActivityCode
                    ' UNAVAILABLE is not in ItemTypes; it gets a zero hourly rate and its own
                    ' dataset type.
                    Case "UNAVAILABLE"
                        s_NewBillingRate = "$0.0000"
                        s_NewBillingUnit = "HOUR"
                        s_NewDatasetType = "UNAVAILABLE"
                        blnResult = True

                    ' Contributions succeed without setting any output, so the caller's rate, unit
                    ' and type arguments keep the values they came in with.
                    Case "CONTRIBUTION AS AGREED", "CONTRIBUTION"
                        'contributions have no billing rate of their own; the validation check only processes
                        ' one day at a time and would otherwise send contribution unsent cancellations
                        ' not meant for contribution.
                        blnResult = True

                    ' Any other activity missing from ItemTypes leaves the outputs untouched and
                    ' the result False.
                    Case Else

                        'if not event
                        'means we have a problem
                        s_Status = "Unable to locate activity to allocate billing rate"

                End Select

            End If


            blnGetSetting = True

        Catch ex As Exception
            ' The caller learns of the failure only through the False result.
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "GetBillingRate", ex.ToString())
            blnResult = False
        Finally

            ' A reader is still Nothing if the exception came before it was created, so each one
            ' is checked before closing.
            If Not IsNothing(dtrBillingType) Then
                If Not dtrBillingType.IsClosed Then
                    dtrBillingType.Close()
                End If
            End If

            If Not IsNothing(dtbItem) Then
                If Not dtbItem.IsClosed Then
                    dtbItem.Close()

                End If
            End If

            If Not IsNothing(dtbServiceAgr) Then
                If Not dtbServiceAgr.IsClosed Then
                    dtbServiceAgr.Close()

                End If
            End If

            If Not IsNothing(dtbBillingType) Then
                If Not dtbBillingType.IsClosed Then
                    dtbBillingType.Close()
                End If
            End If

            ' The connection is open here only if a reader path opened it; adapter fills leave it
            ' closed.
            If conn.State = ConnectionState.Open Then conn.Close()

            If Not IsNothing(da) Then da.Dispose()


        End Try

        Return blnResult

    End Function

#End Region

End Class
