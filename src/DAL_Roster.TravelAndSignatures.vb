Imports System.Data.SqlClient
Imports System.Drawing.Imaging

Imports System.IO
Imports System.Drawing
Imports System.Web

Partial Public Class DAL_Roster


    ''' <summary>
    ''' Records a travel claim as a new roster row derived from an existing roster entry, then
    ''' audits it and may auto-approve it. The incoming RecordNo is a token that resolves to the
    ''' source record. A first query on that record picks an activity code for GetBillingRate.
    ''' Travel_Type, Charge_Type and the returned bill rate then choose one of six INSERT…SELECT
    ''' statements that copy and transform the source row. The new identity feeds an audit insert
    ''' and an auto-approve update. The new record number comes back as text, or "0" when the try
    ''' block fails; SqlStmt is the class-level statement field and is reused here.
    ''' </summary>
    Public Function Add_Travel_Roster(ByVal RecordNo As String, ByVal distance As String, ByVal Travel_Type As String, ByVal Charge_Type As String, ByVal StartKm As String, ByVal EndKM As String, ByVal Notes As String, Optional OwnVehicle As Boolean = True, Optional Mobile_Device As String = "MTA-User") As String
        Dim unit_pay_Rate As String = "0"
        ' Starts at "0" so that a failed insert, a DBNull identity or a caught exception all
        ' return "0".
        Dim recordNumber As String = "0"
        Dim token As Security_Token = Nothing
        ' RecordNo arrives as a token; only after authentication does Parameter_Value replace it
        ' with the real source roster record number used by every query below.
        token = Check_Security_Token(RecordNo)
        If Authenticate_Security_Token(token.User, token.p) Then
            RecordNo = token.Parameter_Value
        Else
            Return False
        End If
        Dim user As String = token.User
        ' Computed before the Try, so non-numeric kilometre text throws to the caller rather than
        ' being logged. Example: StartKm "120", EndKM "145.5" gives 25.5, which is concatenated
        ' into the INSERT as the km column.
        Dim TotalKM As Double = Convert.ToDouble(EndKM) - Convert.ToDouble(StartKm)
        Dim ChargesRule As New TravelInfo
        ' Stays 0 for non-chargeable claims; the chargeable branches set it to 1 before it is
        ' written into the charge column.
        Dim charge As Integer = 0


        Dim service_description As String = ""
        Dim client_code As String = ""
        Dim program As String = ""
        ' Starts at "0" so that, if GetBillingRate leaves it unchanged, Val gives 0 and the branch
        ' that reads the bill rate from ITEMTYPES is used.
        Dim bill_rate As String = "0"
        Dim bill_unit As String = ""

        Dim pay_unit As String = ""
        Dim pay_rate As String = ""

        Dim mbw_sleepover_shift As String = ""
        Dim mbw_sleepover_shfit_units As String = ""

        Dim servicetype As String = ""
        ' Concatenated into the SQL both as the OwnVehicle column value and into CASE expressions,
        ' where "0" turns the pay type into 'NOPAY'.
        Dim shift_type As String = "0"
        Dim activity_code As String = ""
        Dim lookup_serice_type_field_name As String = ""
        Try
            ' A missing Mobile_Device, or an empty one on a chargeable claim, forces OwnVehicle to
            ' True whatever the caller passed, which then makes shift_type "1".
            If IsNothing(Mobile_Device) Or (Mobile_Device = "" And Charge_Type = "Chargeable") Then
                OwnVehicle = True
            ElseIf IsNothing(OwnVehicle) Then
                OwnVehicle = True
            End If
            If OwnVehicle Then
                shift_type = "1"
            End If
            Dim SqlStmt1 As String
            ' Picks the column name holding the default activity for this travel and charge
            ' combination. Any Charge_Type other than exactly "Chargeable" counts as
            ' non-chargeable, e.g. "TRAVEL BETWEEN" with "NC" gives
            ' DefaultNCTravelBetweenActivity. Other Travel_Type values leave the name empty.
            Select Case Travel_Type
                Case "TRAVEL WITHIN"
                    If Charge_Type = "Chargeable" Then
                        lookup_serice_type_field_name = "DefaultCHGTravelWithinActivity"
                    Else
                        lookup_serice_type_field_name = "DefaultNCTravelWithinActivity"
                    End If
                Case "TRAVEL BETWEEN"
                    If Charge_Type = "Chargeable" Then
                        lookup_serice_type_field_name = "DefaultCHGTravelBetweenActivity"
                    Else
                        lookup_serice_type_field_name = "DefaultNCTravelBetweenActivity"
                    End If
            End Select



            ' Non-chargeable lookup uses the program's default activity and falls back in SQL to
            ' the source row's own service type.
            SqlStmt = "select [service type],  isnull((select  " & lookup_serice_type_field_name & "  from humanresourcetypes where [Group] ='PROGRAMS' and name=r.Program),[service type]) as [Service_Type] ,[Client Code],program from roster r where RecordNo=@RecordNo"
            If Charge_Type = "Chargeable" Then
                ' Chargeable lookup prefers the recipient's default activity and then the
                ' program's. It has no SQL fallback to the service type, which is why the checks
                ' below fall back in code.
                SqlStmt = " select [service type],[Client Code],program,  isnull((select " & lookup_serice_type_field_name & "  from Recipients where AccountNo =r.[Client Code]) ,  ((select  " & lookup_serice_type_field_name & "  from humanresourcetypes where [Group] ='PROGRAMS' and name=r.Program))) as [Service_Type]  from roster r where RecordNo=@RecordNo"
            End If
            Using MyCON As SqlConnection = GetConnection()
                Using MyCMD As New SqlCommand(SqlStmt, MyCON)
                    MyCON.Open()
                    MyCMD.Parameters.AddWithValue("@RecordNo", If(RecordNo, ""))
                    Dim MyREAD1 As SqlDataReader = MyCMD.ExecuteReader
                    ' With no matching source row every lookup value stays empty.
                    If MyREAD1.Read Then
                        servicetype = MyREAD1.Item("Service Type")
                        client_code = MyREAD1.Item("Client Code")

                        program = MyREAD1.Item("program")
                        activity_code = NullToStr(MyREAD1.Item("Service_Type"))
                    End If
                    ' An empty or NULL activity (NullToStr) falls back to the source row's service
                    ' type before the billing rate is looked up.
                    If activity_code = "" Then
                        activity_code = servicetype
                    End If
                    If Not MyREAD1.IsClosed Then MyREAD1.Close()
                End Using
                MyCON.Close()
                MyCON.Dispose()
            End Using
            If activity_code = "" Then
                activity_code = servicetype
            End If
            ' Receives the client, the resolved activity and the program; bill_rate is read
            ' afterwards only through Val to choose between the rate branches.
            GetBillingRate(client_code, activity_code, bill_rate, pay_unit, pay_rate, program, mbw_sleepover_shift, mbw_sleepover_shfit_units)
            ' All six statements share one shape. The inner travel_entry query reads the source
            ' row and places the new entry at the end of that shift: start time plus duration*5
            ' minutes, BlockNo plus duration*5, and duration 0. Example: start 09:00, duration 12,
            ' BlockNo 108 gives 10:00 and BlockNo 168. The outer SELECT * appends pay rate, bill
            ' rate, OwnVehicle, tax and group. The columns are matched to the INSERT list by
            ' position, so their order must stay aligned.
            Select Case Travel_Type
                Case "TRAVEL WITHIN"
                    If Charge_Type = "Chargeable" Then
                        charge = 1
                        If Val(bill_rate) > 0 Then
                            ' Chargeable with a positive rate: the bill rate is the literal from
                            ' GetBillingRate. Tax is the program's GSTRATE when GST=1, otherwise
                            ' 0. Service type is the ITEMTYPES ALT_AppKmWithinActivity override,
                            ' then the recipient default, then the program default. Pay type is
                            ' the staff default, then the program default. Both BillQty and PayQty
                            ' are the distance.
                            SqlStmt = "Insert into Roster ([Client Code],[Carer Code],Program,[date],[Start Time],Duration,YearNo,MonthNo,DayNo,BlockNo,[Service Type],[Service Description],BillQty,CostQty,CostUnit,BillTo,StartKm,EndKM,KM, charge,Notes,[type],[status],[Date Entered],[Date Last Mod],ServiceSetting,[BillUnit],[Unit Pay Rate],[Unit Bill Rate],[OwnVehicle],TaxPercent,[Anal] ) " _
                          & "select *  , isnull((SELECT  AMOUNT FROM ITEMTYPES WHERE TITLE = [Service_Description] AND PROCESSCLASSIFICATION = 'INPUT'),0) as Unit_Pay_Rate," & bill_rate & " as Unit_Bill_Rate, " & shift_type _
                        & ",isnull((SELECT GSTRATE FROM HumanResourceTypes WHERE [GROUP] = 'PROGRAMS' AND GST = 1 AND [NAME] = program),0)  as TaxPercent ,(select isnull(AgencyDefinedGroup,'') from Recipients where [AccountNo]=[Client Code]) as AgencyDefinedGroup  " _
                            & "From ( Select [Client Code],[Carer Code]    ,isnull((select DefaultCHGTravelWithinProgram from humanresourcetypes where [Group] ='PROGRAMS' and name=r.Program),r.Program) as Program,r.Date ,left(DATEADD(MINUTE,duration*5,convert(time,[Start Time])),5) As start_time,'0' as duration,r.YearNo,r.MonthNo,r.DayNo,(BlockNo+duration*5) as BlockNo " _
                              & ", isnull((SELECT  ALT_AppKmWithinActivity FROM ITEMTYPES WHERE TITLE =r.[service Type] AND isnull(ALT_AppKmWithinActivity,'')<>''),
                            isnull((select DefaultCHGTravelWithinActivity  from Recipients where AccountNo =r.[Client Code]) ,((select DefaultCHGTravelWithinActivity from humanresourcetypes where [Group] ='PROGRAMS' and name=r.Program)))) as [Service_Type] ,isnull((select case " _
                            & " when " & shift_type & "=0 then 'NOPAY' else DefaultCHGTravelWithinPayType end from Staff where AccountNo =r.[Carer Code]) ,((select case  when " & shift_type & "=0 then 'NOPAY' else DefaultCHGTravelWithinPayType end  from humanresourcetypes where [Group] ='PROGRAMS' and name=r.Program))) as [Service_Description], @distance as BillQty, @distance as PayQty,'SERVICE' as CostUnit ,dbo.getBillTo([Client Code], isnull((select DefaultCHGTravelWithinActivity  from Recipients where AccountNo =r.[Client Code]) ,((select DefaultCHGTravelWithinActivity from humanresourcetypes where [Group] ='PROGRAMS'" _
                            & " and name=r.Program)))) as BillTo ,@StartKm as StartKm , @EndKM as EndKM," & TotalKM & " as km," & charge & "  as charge,@Notes as Notes ,9 as type,1 as status,getdate() as DateEntered,getDate() as DateModify,ServiceSetting,'SERVICE' as BillUnit   from Roster r where recordNo= @RecordNo) as travel_entry" _
                            & " where [Service_Type] Is Not null And [Service_Description] Is Not null and program is not null and [Service_Type]<>'' And [Service_Description]<>'' and program<>''"
                        Else
                            ' Same as the positive-rate case, except the bill rate is the
                            ' ITEMTYPES amount of the resolved service type classified OUTPUT or
                            ' EVENT, or 0 when there is none.
                            SqlStmt = "Insert into Roster ([Client Code],[Carer Code],Program,[date],[Start Time],Duration,YearNo,MonthNo,DayNo,BlockNo,[Service Type],[Service Description],BillQty,CostQty,CostUnit,BillTo,StartKm,EndKM,KM, charge,Notes,[type],[status],[Date Entered],[Date Last Mod],ServiceSetting,[BillUnit],[Unit Pay Rate],[Unit Bill Rate],[OwnVehicle],TaxPercent,[Anal]) " _
                         & "select *  , isnull((SELECT AMOUNT FROM ITEMTYPES WHERE TITLE = [Service_Description] AND PROCESSCLASSIFICATION = 'INPUT'),0) as Unit_Pay_Rate, isnull((SELECT AMOUNT FROM ITEMTYPES WHERE TITLE = [Service_Type] AND PROCESSCLASSIFICATION IN ('OUTPUT','EVENT')),0) as Unit_Bill_Rate," & shift_type _
                        & ",isnull((SELECT GSTRATE FROM HumanResourceTypes WHERE [GROUP] = 'PROGRAMS' AND GST = 1 AND [NAME] = program),0)  as TaxPercent ,(select isnull(AgencyDefinedGroup,'') from Recipients where [AccountNo]=[Client Code]) as AgencyDefinedGroup  " _
                            & "From ( select [Client Code],[Carer Code]    ,isnull((select DefaultCHGTravelWithinProgram from humanresourcetypes where [Group] ='PROGRAMS' and name=r.Program),r.Program) as Program,r.date ,left(DATEADD(MINUTE,duration*5,convert(time,[Start Time])),5) as start_time,'0' as duration,r.YearNo,r.MonthNo,r.DayNo,(BlockNo+duration*5) as BlockNo " _
                              & ", isnull((SELECT  ALT_AppKmWithinActivity FROM ITEMTYPES WHERE TITLE =r.[service Type] AND isnull(ALT_AppKmWithinActivity,'')<>''),
                            isnull((select DefaultCHGTravelWithinActivity  from Recipients where AccountNo =r.[Client Code]) ,((select DefaultCHGTravelWithinActivity from humanresourcetypes where [Group] ='PROGRAMS' and name=r.Program)))) as [Service_Type] ,isnull((select case " _
                            & " when " & shift_type & "=0 then 'NOPAY' else DefaultCHGTravelWithinPayType end from Staff where AccountNo =r.[Carer Code]) ,((select case  when " & shift_type & "=0 then 'NOPAY' else DefaultCHGTravelWithinPayType end  from humanresourcetypes where [Group] ='PROGRAMS' and name=r.Program))) as [Service_Description], @distance as BillQty, @distance as PayQty,'SERVICE' as CostUnit ,dbo.getBillTo([Client Code], isnull((select DefaultCHGTravelWithinActivity  from Recipients where AccountNo =r.[Client Code]) ,((select DefaultCHGTravelWithinActivity from humanresourcetypes where [Group] ='PROGRAMS'" _
                            & " and name=r.Program)))) as BillTo ,@StartKm as StartKm , @EndKM as EndKM," & TotalKM & " as km," & charge & "  as charge,@Notes as Notes ,9 as type,1 as status,getdate() as DateEntered,getDate() as DateModify,ServiceSetting,'SERVICE' as BillUnit   from Roster r where recordNo= @RecordNo) as travel_entry" _
                            & " where [Service_Type] Is Not null And [Service_Description] Is Not null and program is not null and [Service_Type]<>'' And [Service_Description]<>'' and program<>''"
                        End If
                    Else
                        ' Non-chargeable: the client becomes '!INTERNAL'. Program and activity
                        ' come from the staff record, then the program defaults. BillQty, bill
                        ' rate and tax are 0, while PayQty is still the distance, so only the pay
                        ' side carries a value.
                        SqlStmt = "Insert into Roster ([Client Code],[Carer Code],Program,[date],[Start Time],Duration,YearNo,MonthNo,DayNo,BlockNo,[Service Type],[Service Description],BillQty,CostQty,CostUnit,BillTo,StartKm,EndKM,KM, charge,Notes,[type],[status],[Date Entered],[Date Last Mod],ServiceSetting,[BillUnit],[Unit Pay Rate],[Unit Bill Rate],[OwnVehicle],TaxPercent,[Anal]) " _
                      & "select *  , isnull((SELECT AMOUNT FROM ITEMTYPES WHERE TITLE = [Service_Description] AND PROCESSCLASSIFICATION = 'INPUT'),0) as Unit_Pay_Rate, 0 as Unit_Bill_Rate," & shift_type _
                        & ",0 as TaxPercent ,(select isnull(AgencyDefinedGroup,'') from Recipients where [AccountNo]=[Client Code]) as AgencyDefinedGroup  " _
                        & "From  ( select  '!INTERNAL' as [Client Code],[Carer Code]    ,isnull((select DefaultNCTravelWithinProgram  from Staff where AccountNo =r.[Carer Code] ), " _
                        & "((select DefaultNCTravelWithinProgram   from humanresourcetypes where [Group] ='PROGRAMS' and name=r.Program))) as Program,r.date,left(DATEADD(MINUTE,duration*5,convert(time,[Start Time])),5) as start_time,'0' as duration,r.YearNo,r.MonthNo,r.DayNo,(BlockNo+duration*5) as BlockNo " _
                        & ", isnull((SELECT  ALT_AppKmWithinActivity FROM ITEMTYPES WHERE TITLE =r.[service Type] AND isnull(ALT_AppKmWithinActivity,'')<>''),  isnull((select DefaultNCTravelWithinActivity   from Staff where AccountNo =r.[Carer Code]) ,((select DefaultNCTravelWithinActivity  from humanresourcetypes where [Group] ='PROGRAMS' and name=r.Program)))) as [Service_Type] " _
                        & ",isnull((select case  when " & shift_type & "=0 then 'NOPAY' else DefaultNCTravelWithinPayType end  from Staff where AccountNo =r.[Carer Code]) ,((select case  when " & shift_type & "=0 then 'NOPAY' else DefaultNCTravelWithinPayType end from humanresourcetypes where [Group] ='PROGRAMS' and name=r.Program))) as [Service_Description], 0 as BillQty, @distance as PayQty,'SERVICE' as CostUnit,dbo.getBillTo([Client Code],isnull((select DefaultNCTravelWithinActivity   from Staff where AccountNo =r.[Carer Code]) ,((select DefaultNCTravelWithinActivity  from humanresourcetypes where [Group] ='PROGRAMS' and name=r.Program)))) as BillTo ,@StartKm as StartKm , @EndKM as EndKM," & TotalKM & " as km," & charge & "  as charge,@Notes as Notes ,9 as type,1 as status,getdate() as DateEntered,getDate() as DateModify,ServiceSetting,'SERVICE' as BillUnit   from Roster r where recordNo= @RecordNo) as travel_entry" _
                            & " where [Service_Type] Is Not null And [Service_Description] Is Not null and program is not null and [Service_Type]<>'' And [Service_Description]<>'' and program<>''"
                    End If
                ' The between variants mirror the within ones but have no ALT_AppKmWithinActivity
                ' override; the service type comes straight from the recipient or staff default,
                ' then the program default.
                Case "TRAVEL BETWEEN"
                    If Charge_Type = "Chargeable" Then
                        charge = 1
                        If Val(bill_rate) > 0 Then
                            ' The trailing WHERE inserts nothing when the service type, pay type
                            ' or program resolves to NULL or empty.
                            SqlStmt = "Insert into Roster ([Client Code],[Carer Code],Program,[date],[Start Time],Duration,YearNo,MonthNo,DayNo,BlockNo,[Service Type],[Service Description],BillQty,CostQty,CostUnit,BillTo,StartKm,EndKM,KM, charge,Notes,[type],[status],[Date Entered],[Date Last Mod],ServiceSetting,[BillUnit],[Unit Pay Rate],[Unit Bill Rate],[OwnVehicle],TaxPercent,[Anal]) " _
                            & "select *  , isnull((SELECT AMOUNT FROM ITEMTYPES WHERE TITLE = [Service_Description] AND PROCESSCLASSIFICATION = 'INPUT'),0) as Unit_Pay_Rate," & bill_rate & " as Unit_Bill_Rate," & shift_type _
                            & ",isnull((SELECT GSTRATE FROM HumanResourceTypes WHERE [GROUP] = 'PROGRAMS' AND GST = 1 AND [NAME] = program),0)  as TaxPercent ,(select isnull(AgencyDefinedGroup,'') from Recipients where [AccountNo]=[Client Code]) as AgencyDefinedGroup  " _
                        & "From  ( select [Client Code],[Carer Code]    ,isnull((select DefaultCHGTravelBetweenProgram from humanresourcetypes where [Group] ='PROGRAMS' and name=r.Program),r.Program) as Program,r.date ,left(DATEADD(MINUTE,duration*5,convert(time,[Start Time])),5) as start_time,'0' as duration,r.YearNo,r.MonthNo,r.DayNo,(BlockNo+duration*5) as BlockNo" _
                            & ", isnull((select DefaultCHGTravelBetweenActivity from Recipients where AccountNo =r.[Client Code]) ,((select DefaultCHGTravelBetweenActivity from humanresourcetypes where [Group] ='PROGRAMS' and name=r.Program))) as [Service_Type] ,isnull((select case  when " & shift_type & "=0 then 'NOPAY' else DefaultCHGTravelBetweenPayType end from Staff where AccountNo =r.[Carer Code]) ,((select case  when " & shift_type & "=0 then 'NOPAY' else DefaultCHGTravelBetweenPayType end from humanresourcetypes where [Group] ='PROGRAMS' and name=r.Program))) as [Service_Description], @distance as BillQty, @distance as PayQty,'SERVICE' as CostUnit ,dbo.getBillTo([Client Code], isnull((select DefaultCHGTravelBetweenActivity from Recipients where AccountNo =r.[Client Code]) ,((select DefaultCHGTravelBetweenActivity from humanresourcetypes where [Group] ='PROGRAMS' and name=r.Program)))) as BillTo ,@StartKm as StartKm , @EndKM as EndKM," & TotalKM & " as km," & charge & "  as charge,@Notes as Notes,9 as type,1 as status,getdate() as DateEntered,getDate() as DateModify,ServiceSetting,'SERVICE' as BillUnit   from Roster r where  recordNo= @RecordNo) as travel_entry" _
                            & " where [Service_Type] Is Not null And [Service_Description] Is Not null and program is not null and [Service_Type]<>'' And [Service_Description]<>'' and program<>''"
                        Else
                            SqlStmt = "Insert into Roster ([Client Code],[Carer Code],Program,[date],[Start Time],Duration,YearNo,MonthNo,DayNo,BlockNo,[Service Type],[Service Description],BillQty,CostQty,CostUnit,BillTo,StartKm,EndKM,KM, charge,Notes,[type],[status],[Date Entered],[Date Last Mod],ServiceSetting,[BillUnit],[Unit Pay Rate],[Unit Bill Rate],[OwnVehicle],TaxPercent,[Anal]) " _
                         & "select *  , isnull((SELECT AMOUNT FROM ITEMTYPES WHERE TITLE = [Service_Description] AND PROCESSCLASSIFICATION = 'INPUT'),0) as Unit_Pay_Rate, isnull((SELECT AMOUNT FROM ITEMTYPES WHERE TITLE = [Service_Type] AND PROCESSCLASSIFICATION IN ('OUTPUT','EVENT')),0) as Unit_Bill_Rate," & shift_type _
                         & ",isnull((SELECT GSTRATE FROM HumanResourceTypes WHERE [GROUP] = 'PROGRAMS' AND GST = 1 AND [NAME] = program),0)  as TaxPercent ,(select isnull(AgencyDefinedGroup,'') from Recipients where [AccountNo]=[Client Code]) as AgencyDefinedGroup  " _
                       & "From  ( select [Client Code],[Carer Code]    ,isnull((select DefaultCHGTravelBetweenProgram from humanresourcetypes where [Group] ='PROGRAMS' and name=r.Program),r.Program) as Program,r.date ,left(DATEADD(MINUTE,duration*5,convert(time,[Start Time])),5) as start_time,'0' as duration,r.YearNo,r.MonthNo,r.DayNo,(BlockNo+duration*5) as BlockNo" _
                           & ", isnull((select DefaultCHGTravelBetweenActivity from Recipients where AccountNo =r.[Client Code]) ,((select DefaultCHGTravelBetweenActivity from humanresourcetypes where [Group] ='PROGRAMS' and name=r.Program))) as [Service_Type] ,isnull((select case  when " & shift_type & "=0 then 'NOPAY' else DefaultCHGTravelBetweenPayType end from Staff where AccountNo =r.[Carer Code]) ,((select case  when " & shift_type & "=0 then 'NOPAY' else DefaultCHGTravelBetweenPayType end from humanresourcetypes where [Group] ='PROGRAMS' and name=r.Program))) as [Service_Description], @distance as BillQty, @distance as PayQty,'SERVICE' as CostUnit ,dbo.getBillTo([Client Code],isnull((select DefaultCHGTravelBetweenActivity from Recipients where AccountNo =r.[Client Code]) ,((select DefaultCHGTravelBetweenActivity from humanresourcetypes where [Group] ='PROGRAMS' and name=r.Program)))) as BillTo ,@StartKm as StartKm , @EndKM as EndKM," & TotalKM & " as km," & charge & "  as charge,@Notes as Notes,9 as type,1 as status,getdate() as DateEntered,getDate() as DateModify,ServiceSetting,'SERVICE' as BillUnit   from Roster r where recordNo= @RecordNo) as travel_entry" _
                         & " where [Service_Type] Is Not null And [Service_Description] Is Not null and program is not null and [Service_Type]<>'' And [Service_Description]<>'' and program<>''"
                        End If
                    Else
                        ' Non-chargeable between: internal client, staff-then-program defaults for
                        ' program and activity, and zero billing as in the non-chargeable within
                        ' case.
                        SqlStmt = "Insert into Roster ([Client Code],[Carer Code],Program,[date],[Start Time],Duration,YearNo,MonthNo,DayNo,BlockNo,[Service Type],[Service Description],BillQty,CostQty,CostUnit,BillTo,StartKm,EndKM,KM, charge,Notes,[type],[status],[Date Entered],[Date Last Mod],ServiceSetting,[BillUnit],[Unit Pay Rate],[Unit Bill Rate],[OwnVehicle],TaxPercent,[Anal]) " _
                            & "select *  ,isnull((SELECT AMOUNT FROM ITEMTYPES WHERE TITLE = [Service_Description] AND PROCESSCLASSIFICATION = 'INPUT'),0) as Unit_Pay_Rate, 0 as Unit_Bill_Rate," & shift_type _
                            & ",0  as TaxPercent ,(select isnull(AgencyDefinedGroup,'') from Recipients where [AccountNo]=[Client Code] ) as AgencyDefinedGroup  " _
                       & "From  ( select '!INTERNAL' as [Client Code],[Carer Code]    ,isnull((select  DefaultNCTravelBetweenProgram  from Staff where AccountNo =r.[Carer Code] ), ((select DefaultNCTravelBetweenProgram  from humanresourcetypes where [Group] ='PROGRAMS' and name=r.Program))) as Program ,r.date ,left(DATEADD(MINUTE,duration*5,convert(time,[Start Time])),5) as start_time,'0' as duration,r.YearNo,r.MonthNo,r.DayNo,(BlockNo+duration*5) as BlockNo " _
                            & ", isnull((select DefaultNCTravelBetweenActivity from Staff where AccountNo =r.[Carer Code]) ,((select DefaultNCTravelBetweenActivity  from humanresourcetypes where [Group] ='PROGRAMS' and name=r.Program))) as [Service_Type] ,isnull((select case " _
                            & " when " & shift_type & "=0 then 'NOPAY' else [DefaultNCTravelBetweenPayType] end from Staff where AccountNo =r.[Carer Code]) ,((select case  " _
                            & "when " & shift_type & "=0 then 'NOPAY' else [DefaultNCTravelBetweenPayType] end from humanresourcetypes where [Group] ='PROGRAMS' and name=r.Program))) as [Service_Description], 0 as BillQty, @distance as PayQty,'SERVICE' as CostUnit,dbo.getBillTo([Client Code],isnull((select DefaultNCTravelBetweenActivity from Staff where AccountNo =r.[Carer Code]) ,((select DefaultNCTravelBetweenActivity  from humanresourcetypes where [Group] ='PROGRAMS' and name=r.Program)))) as BillTo ,@StartKm as StartKm , @EndKM as EndKM," & TotalKM & " as km," & charge & "  as charge,@Notes as Notes ,9 as type,1 as status,getdate() as DateEntered,getDate() as DateModify,ServiceSetting,'SERVICE' as BillUnit   from Roster r where recordNo= @RecordNo) as travel_entry" _
                            & " where [Service_Type] Is Not null And [Service_Description] Is Not null and program is not null and [Service_Type]<>'' And [Service_Description]<>'' and program<>''"
                    End If
            End Select
            ' Appended to the same batch so the reader below returns the identity value from this
            ' session's insert.
            SqlStmt = SqlStmt & ";select @@identity"
            Using MyCON1 As SqlConnection = GetConnection()
                Using MyCMD1 As New SqlCommand(SqlStmt, MyCON1)
                    MyCON1.Open()
                    ' Kilometre values go in as strings; SQL Server converts them when the INSERT
                    ' stores them.
                    MyCMD1.Parameters.AddWithValue("@distance", If(distance, ""))
                    MyCMD1.Parameters.AddWithValue("@StartKm", If(StartKm, ""))
                    MyCMD1.Parameters.AddWithValue("@EndKM", If(EndKM, ""))
                    MyCMD1.Parameters.AddWithValue("@Notes", If(Notes, ""))
                    MyCMD1.Parameters.AddWithValue("@RecordNo", If(RecordNo, ""))
                    ' The INSERT produces no result set, so the first row read is the identity
                    ' from the appended SELECT.
                    Dim MyREAD As SqlDataReader = MyCMD1.ExecuteReader
                    If MyREAD.Read Then
                        If Not IsDBNull(MyREAD(0)) Then
                            recordNumber = MyREAD(0).ToString
                        End If
                    End If
                    ' The reader must be closed before the same command and connection run the
                    ' audit insert.
                    If Not MyREAD.IsClosed Then MyREAD.Close()
                    ' The audit row is written with recordNumber concatenated in, including when
                    ' it is still "0" because no roster row was inserted.
                    SqlStmt1 = "Insert into [Audit] (Operator,ActionDate,ActionOn,WhoWhatCode,TraccsUser,AuditDescription) " & _
                    "values( @Mobile_Device,getDate(),'MTA-ROSTER'," & recordNumber & ",@user,'Trave Claim Roster Added from Mobile App MTA') "
                    ' Added to a command that still holds the insert's parameters; the audit text
                    ' only references these two.
                    MyCMD1.Parameters.AddWithValue("@Mobile_Device", If(Mobile_Device, ""))
                    MyCMD1.Parameters.AddWithValue("@user", If(user, ""))
                    MyCMD1.CommandText = SqlStmt1
                    MyCMD1.ExecuteNonQuery()
                End Using
                MyCON1.Close()
                MyCON1.Dispose()
            End Using
            If recordNumber <> "" Then
                ' Moves the new entry from status 1 to 2 only when it is type 9 and its service
                ' type's ItemTypes row has AutoApprove set; otherwise the update touches no rows.
                Dim approveStmtSQL As String = "Update Roster set Status=2  from Roster r inner join ItemTypes  i on i.title=r.[Service Type]  where RecordNo=" & recordNumber & " and type=9 and isnull(i.AutoApprove,0)=1"
                Using MyCON1 As SqlConnection = GetConnection()
                    ' The command is created with the previous statement and then given
                    ' approveStmtSQL before it runs.
                    Using MyCMD1 As New SqlCommand(SqlStmt, MyCON1)
                        MyCON1.Open()
                        MyCMD1.CommandText = approveStmtSQL
                        MyCMD1.ExecuteNonQuery()
                    End Using
                    MyCON1.Close()
                    MyCON1.Dispose()
                End Using
            End If
        Catch ex As Exception
            ' Any failure after the token check, including in the audit or approve steps, is
            ' logged under the token's user and turns the result into "0", even when the roster
            ' row was already inserted.
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "Add_Travel_Roster", "User:" & token.User & vbNewLine & ex.ToString)
            recordNumber = "0"
        End Try
        Return recordNumber
    End Function

    ''' <summary>
    ''' Resolves the user name from a security token, then stores the signature bytes on the
    ''' matching UserInfo row. Returns True only when at least one row was updated; it returns False
    ''' for a failed authentication, for no matching name, or for a logged exception.
    ''' </summary>
    Public Function Save_User_Signature(ByVal Signature As Byte(), ByVal User As String) As Boolean
        Dim token As Security_Token = Nothing
        token = Check_Security_Token(User)
        If Authenticate_Security_Token(token.User, token.p) Then
            User = token.Parameter_Value
        Else
            Return False
        End If
        Try
            SqlStmt = "Update UserInfo set Signature=@img where Name=@Name"
            Using MyCON As SqlConnection = GetConnection()
                Using MyCMD As New SqlCommand(SqlStmt, MyCON)
                    MyCON.Open()
                    MyCMD.Parameters.AddWithValue("@img", Signature)
                    MyCMD.Parameters.AddWithValue("@Name", If(User, ""))
                    ' Returning inside the Using blocks still disposes the command and connection,
                    ' so the Close and Dispose lines after them are never reached on this path.
                    If MyCMD.ExecuteNonQuery > 0 Then
                        Return True
                    Else
                        Return False
                    End If
                End Using
                MyCON.Close()
                MyCON.Dispose()
            End Using

        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "Save_User_Signature", "User:" & token.User & vbNewLine & ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Re-encodes any image as JPEG into memory and returns the bytes; the stream is never written
    ''' to disk.
    ''' </summary>
    Public Function imageToByteArray(imageIn As Image) As Byte()

        Dim ms = New MemoryStream()
        imageIn.Save(ms, Imaging.ImageFormat.Jpeg)
        Return ms.ToArray()
    End Function
    Public Function byteArrayToImage(byteArrayIn() As Byte) As Image

        ' The stream is left open because an Image built by Image.FromStream needs its stream for
        ' as long as the image is used.
        Dim ms = New MemoryStream(byteArrayIn)
        Return Image.FromStream(ms)
    End Function

    ''' <summary>
    ''' Decodes the incoming signature, scales it to a 64×32 JPEG, writes a copy under the
    ''' application root and stores the scaled bytes on the roster row. Resizing and saving sit in
    ''' separate Try blocks, so an image failure is logged and the database update is still
    ''' attempted. Returns True only when a Roster row matched RecordNo.
    ''' </summary>
    Public Function Save_Roster_Signature(ByVal Signature As Byte(), ByVal RecordNo As String) As Boolean
        Dim ResizedSignature As Byte()
        Try
            Dim bmpOrg As Bitmap = byteArrayToImage(Signature)
            ' Scales to exactly 64×32 regardless of aspect ratio: a 400×200 signature keeps its
            ' proportions, while a 300×300 one is squashed horizontally.
            Dim bmpResized As New Bitmap(bmpOrg, New Size(64, 32))
            ' The original can be released once the scaled copy exists, and that also frees the
            ' stream held by byteArrayToImage.
            bmpOrg.Dispose()
            ResizedSignature = imageToByteArray(bmpResized)
            ' Each call writes to the same fixed path, so only the most recent signature remains
            ' on disk there.
            bmpResized.Save(HttpContext.Current.Server.MapPath("~") & "\WebDocs\f1.jpeg")
            bmpResized.Dispose()
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "Save_Roster_Signature", ex.ToString)
        End Try

        ' Runs even if the resize block failed, in which case ResizedSignature was never assigned
        ' from a scaled image.
        Try
            SqlStmt = "Update Roster set Recipient_Signature=@img where RecordNo=@RecordNo"
            Using MyCON As SqlConnection = GetConnection()
                Using MyCMD As New SqlCommand(SqlStmt, MyCON)
                    MyCON.Open()
                    MyCMD.Parameters.AddWithValue("@img", ResizedSignature)
                    MyCMD.Parameters.AddWithValue("@RecordNo", If(RecordNo, ""))
                    ' Success means at least one Roster row matched RecordNo; RecordNo is used as
                    ' given, with no token resolution in this method.
                    If MyCMD.ExecuteNonQuery > 0 Then
                        Return True
                    Else
                        Return False
                    End If
                End Using
                MyCON.Close()
                MyCON.Dispose()
            End Using

        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "Save_Roster_Signature", ex.ToString)
            Return False
        End Try
    End Function

End Class
