' Reads roster data: transport legs for a carer, a staff member's unacknowledged alert messages
' for one day, a roster's task checklist, and care-plan goals with their strategies. The first
' four readers take a security token in place of their key argument, check it, and swap in the
' real value before querying. If the token fails they return Nothing. If the query throws, they
' log the error and return whatever list was built so far. getLocalGoalPlans and LoadStrategyPlans
' skip the token step and build a goal, strategy and claim-code tree, where each level opens its
' own connection while the parent reader is still open.
Imports System.Data.SqlClient
Imports System.Linq
Imports System.Web.Configuration
Partial Public Class DAL_Roster
    ''' <summary>
    ''' Returns the transport-linked roster entries for one carer, within a day window around today.
    ''' </summary>
    Public Function getTransport_Detail(Carer_Code As String) As List(Of Transport_Detail)
        Dim token As Security_Token = Nothing
        ' The argument arrives as a token, not a carer code. Only after
        ' Authenticate_Security_Token accepts the token's User and p is it replaced by
        ' token.Parameter_Value. Callers can therefore tell a rejected token (Nothing) from a
        ' carer with no rows (an empty list).
        token = Check_Security_Token(Carer_Code)
        If Authenticate_Security_Token(token.User, token.p) Then
            Carer_Code = token.Parameter_Value
        Else
            Return Nothing
        End If

        Dim TList As New List(Of Transport_Detail)
        Try
            ' SqlStmt is not declared in this method, so this writes to a variable shared outside
            ' it; getGoalPlans and the later readers declare a local one instead.
            SqlStmt = "SELECT ro.recordNo, ro.[Client Code],ro.[Carer Code], re.UniqueId as Personid, IsNull(re.FirstName, '') + ' ' + Isnull(re.[Surname/Organisation], '') AS ClientName,ro.status,isnull(t.PickUpAddress1,'-') as PickUpAddress1,re.AccountNo,ro.[type] as RosterType" & _
                        " ,isnull(DropOffAddress1,'-') as DropOffAddress1, isnull(VehicleCode,'0') as VehicleCode, isnull(StartODO,0) as StartODO " & _
                        ", isnull(EndODO,0) as EndODO, ro.date, ro.[Start Time] appointmentTime ,isnull(dbo.getCoordinator_Email(re.AccountNo,'RECIPIENT'),'Coordinator') as Coordinator_Email,isnull(RECIPIENT_COOrdinator,'-') as RECIPIENT_COOrdinator,ro.[Start Time],re.mobility " & _
                        " FROM Roster ro  " & _
                        " INNER JOIN Recipients re ON ro.[Client Code] = re.[AccountNo] " & _
                        " INNER join UserInfo u on ro.[carer code]=u.staffCode  " & _
                        " INNER join transportdetail t on ro.recordno = t.rosterid  WHERE ro.[Carer Code]=@Carer_Code" & _
                        " and abs(datediff(DY,date,getDate()))<= isnull(MobileFutureLimit,10)  " & _
                        " Group by ro.recordNo, ro.[Client Code],ro.[Carer Code], re.UniqueId , IsNull(re.FirstName, '') + ' ' + Isnull(re.[Surname/Organisation], '') ,ro.status, " & _
                        " isnull(t.PickUpAddress1,'-') ,re.AccountNo,ro.[type]     , isnull(DropOffAddress1,'-') , isnull(VehicleCode,'0') , isnull(StartODO,0)  , isnull(EndODO,0) , ro.date, ro.[Start Time]  , isnull(RECIPIENT_COOrdinator,'-')    , ro.[Start Time], re.mobility order by ro.[Carer Code],ro.RecordNo "

            Dim c_Detail As Transport_Detail

            Using SQLconn As SqlConnection = GetConnection()
                Using cmd As New SqlCommand(SqlStmt, SQLconn)
                    cmd.Parameters.AddWithValue("@Carer_Code", Carer_Code)
                    SQLconn.Open()
                    Dim ObjDR As SqlDataReader = cmd.ExecuteReader()
                    ' Only some of the selected columns are copied onto Transport_Detail. Each
                    ' value passes through NullToStr, so the object holds strings, including the
                    ' date and odometer readings.
                    While ObjDR.Read()
                        c_Detail = New Transport_Detail
                        c_Detail.RecordNo = NullToStr(ObjDR("RecordNo"))
                        c_Detail.Client_Name = NullToStr(ObjDR("ClientName"))
                        c_Detail.PickUpAddress1 = NullToStr(ObjDR("PickUpAddress1"))
                        c_Detail.DropOffAddress1 = NullToStr(ObjDR("DropOffAddress1"))
                        c_Detail.VehicleCode = NullToStr(ObjDR("VehicleCode"))
                        c_Detail.StartODO = NullToStr(ObjDR("StartODO"))
                        c_Detail.EndODO = NullToStr(ObjDR("EndODO"))
                        c_Detail.Roster_Date = NullToStr(ObjDR("date"))
                        c_Detail.appointmentTime = NullToStr(ObjDR("appointmentTime"))
                        c_Detail.Carer_Code = NullToStr(ObjDR("Carer Code"))
                        c_Detail.Client_Code = NullToStr(ObjDR("Client Code"))
                        c_Detail.Mobility = NullToStr(ObjDR("Mobility"))
                        TList.Add(c_Detail)
                    End While
                End Using
                SQLconn.Close()
                SQLconn.Dispose()
            End Using
        Catch ex As Exception
            ' The log text uses token.User, so it relies on the token object from the check above.
            Call gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getTransport_Detail", "User:" & token.User & vbNewLine & ex.ToString())
        End Try
        ' Rows added before an exception stay in TList, so a failure midway returns a partial list
        ' rather than Nothing.
        Return TList
    End Function


    ''' <summary>
    ''' Returns alert messages for one staff member whose Acknowledged date falls on roster_date and
    ''' that the worker has not yet acknowledged.
    ''' </summary>
    Public Function getStaffAlert_Messages(Staff As String, roster_date As String) As List(Of Alert_Message)
        Dim token As Security_Token = Nothing
        ' As in the other token-based readers, Staff is a token until validation replaces it with
        ' the staff AccountNo.
        token = Check_Security_Token(Staff)
        If Authenticate_Security_Token(token.User, token.p) Then
            Staff = token.Parameter_Value
        Else
            Return Nothing
        End If

        Dim TList As New List(Of Alert_Message)
        Dim c_Message As Alert_Message
        Try
            ' Style 111 renders Acknowledged as yyyy/mm/dd, so roster_date must use that exact
            ' text form to match. A null WorkerAcknowledged counts as not acknowledged.
            SqlStmt = " SELECT * from messages m, Staff s where m.staffId=s.UniqueId and s.[AccountNo] =@Staff and convert(varchar,Acknowledged,111)=@roster_date and isnull(WorkerAcknowledged,0)=0"
            Using SQLconn As SqlConnection = GetConnection()
                Using cmd As New SqlCommand(SqlStmt, SQLconn)
                    cmd.Parameters.AddWithValue("@Staff", Staff)
                    cmd.Parameters.AddWithValue("@roster_date", roster_date)
                    SQLconn.Open()
                    Dim ObjDR As SqlDataReader = cmd.ExecuteReader()
                    While ObjDR.Read()
                        c_Message = New Alert_Message
                        c_Message.Recordno = NullToStr(ObjDR("Recordno"))
                        c_Message.Type = NullToStr(ObjDR("type"))
                        c_Message.Recipient = NullToStr(ObjDR("Recipient"))
                        c_Message.Message_Content = NullToStr(ObjDR("Message Content"))
                        c_Message.Sent = NullToStr(ObjDR("Sent"))
                        c_Message.Acknowledged = NullToStr(ObjDR("Acknowledged"))
                        c_Message.StaffID = NullToStr(ObjDR("StaffID"))
                        ' Unlike the other columns, WorkerAcknowledged is read with "False" as
                        ' NullToStr's fifth argument.
                        c_Message.WorkerAcknowledged = NullToStr(ObjDR("WorkerAcknowledged"), , , , "False")
                        c_Message.WorkerAcknowledgedDate = NullToStr(ObjDR("WorkerAcknowledgedDate"))
                        TList.Add(c_Message)
                    End While
                End Using
                SQLconn.Close()
                SQLconn.Dispose()
            End Using
        Catch ex As Exception
            Call gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getStaffAlert_Messages", "User:" & token.User & vbNewLine & ex.ToString())
        End Try
        Return TList
    End Function

    ''' <summary>
    ''' Returns the task checklist for one roster entry, identified by the token-wrapped roster
    ''' record number.
    ''' </summary>
    Public Function getTaskList(RecordNo As String) As List(Of Task)
        Dim token As Security_Token = Nothing
        token = Check_Security_Token(RecordNo)
        If Authenticate_Security_Token(token.User, token.p) Then
            RecordNo = token.Parameter_Value
        Else
            Return Nothing
        End If

        Dim TList As New List(Of Task)
        Dim c_Task As Task
        Try
            ' TaskComplete = 1 becomes 'U' and any other value, including null, becomes '-'. The
            ' join is limited to DataDomains rows in the TASK domain, so a task id with no
            ' description there is dropped.
            SqlStmt = " SELECT roTA.RecordNo,roTA.RosterID, CASE WHEN roTA.TaskComplete = 1 THEN 'U' ELSE '-' END AS TaskCOmplete, ddTA.Description AS TaskDetail FROM Roster_TaskList roTA INNER JOIN DataDomains ddTA ON roTA.TaskID = ddTA.Recordnumber and Domain = 'TASK' WHERE RosterID =@RecordNo"
            Using SQLconn As SqlConnection = GetConnection()
                Using cmd As New SqlCommand(SqlStmt, SQLconn)
                    cmd.Parameters.AddWithValue("@RecordNo", RecordNo)
                    SQLconn.Open()
                    Dim ObjDR As SqlDataReader = cmd.ExecuteReader()
                    While ObjDR.Read()
                        c_Task = New Task
                        c_Task.RosterRecordNo = NullToStr(ObjDR("RosterID"))
                        c_Task.RecordNo = NullToStr(ObjDR("RecordNo"))
                        c_Task.TaskCOmplete = NullToStr(ObjDR("TaskCOmplete"))
                        c_Task.TaskDetail = NullToStr(ObjDR("TaskDetail"))
                        ' The query carries no client, so every task gets "-" as its client code.
                        c_Task.client_code = "-"
                        TList.Add(c_Task)
                    End While
                End Using
                SQLconn.Close()
                SQLconn.Dispose()
            End Using
        Catch ex As Exception
            Call gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getTaskList", "User:" & token.User & vbNewLine & ex.ToString())
        End Try
        Return TList
    End Function

    ''' <summary>
    ''' Rebuilds a plan, goal, strategy and item tree from the flat rows of the
    ''' GetPlanGoalStrategies stored procedure.
    ''' </summary>
    Public Function getGoalPlans(PersonId As String) As List(Of PlanGaols)
        ' This local SqlStmt shadows the shared one used by the methods above.
        Dim SqlStmt As String
        Dim token As Security_Token = Nothing
        token = Check_Security_Token(PersonId)
        If Authenticate_Security_Token(token.User, token.p) Then
            PersonId = token.Parameter_Value
        Else
            Return Nothing
        End If

        Dim list As New List(Of PlanGaols)
        Dim plan As PlanGaols
        Try
            SqlStmt = "[GetPlanGoalStrategies]"
            Using SQLconn As SqlConnection = GetConnection()
                Using cmd As New SqlCommand(SqlStmt, SQLconn)
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.Parameters.AddWithValue("@PersonID", PersonId)
                    SQLconn.Open()
                    Dim ObjDR As SqlDataReader = cmd.ExecuteReader()
                    While ObjDR.Read()
                        ' Grouping compares each row only with the last plan, goal, strategy and
                        ' item created, so the procedure must return the rows of each group next
                        ' to each other. For example, rows (P1,G1,S1,I1), (P1,G1,S1,I2) and
                        ' (P1,G2,S3,I4) give one plan: G1 holding S1 with items I1 and I2, and G2
                        ' holding S3 with I4. If P1 reappeared after a P2 row, a second P1 plan
                        ' would be added.
                        If IsNothing(plan) Then
                            plan = New PlanGaols
                            list.Add(plan)
                        ElseIf plan.PlanNumber <> ObjDR("PlanNumber") Then
                            plan = New PlanGaols
                            list.Add(plan)
                        End If
                        ' Plan-level fields are rewritten on every row of the group, so they end
                        ' up holding the values of the group's last row.
                        plan.PlanNumber = NullToStr(ObjDR("PlanNumber"))
                        plan.Careplan_Name = NullToStr(ObjDR("Careplan Name"))
                        plan.QteHdrRecordNo = NullToStr(ObjDR("QteHdrRecordNo"))
                        plan.DocStartDate = NullToStr(ObjDR("DocStartDate"))
                        'set Goals
                        If IsNothing(plan.Goals) Then
                            plan.Goals = New List(Of Goal)
                            plan.Goals.Add(New Goal(NullToStr(ObjDR("GoalId")), NullToStr(ObjDR("Goal"))))
                        ElseIf plan.Goals.Last.GoalId <> NullToStr(ObjDR("GoalId")) Then
                            plan.Goals.Add(New Goal(NullToStr(ObjDR("GoalId")), NullToStr(ObjDR("Goal"))))
                        End If
                        'set strategy
                        If IsNothing(plan.Goals.Last.Strategies) Then
                            plan.Goals.Last.Strategies = New List(Of Strategy)
                            plan.Goals.Last.Strategies.Add(New Strategy(NullToStr(ObjDR("StrategyId")), NullToStr(ObjDR("Strategy"))))
                        ElseIf plan.Goals.Last.Strategies.Last.StrategyID <> NullToStr(ObjDR("StrategyId")) Then
                            plan.Goals.Last.Strategies.Add(New Strategy(NullToStr(ObjDR("StrategyId")), NullToStr(ObjDR("Strategy"))))
                        End If
                        'set items 
                        If IsNothing(plan.Goals.Last.Strategies.Last.Items) Then
                            plan.Goals.Last.Strategies.Last.Items = New List(Of Item)
                            plan.Goals.Last.Strategies.Last.Items.Add(New Item(NullToStr(ObjDR("ItemId")), NullToStr(ObjDR("Activity"))))
                        ElseIf plan.Goals.Last.Strategies.Last.Items.Last.ItemId <> NullToStr(ObjDR("ItemId")) Then
                            plan.Goals.Last.Strategies.Last.Items.Add(New Item(NullToStr(ObjDR("ItemId")), NullToStr(ObjDR("Activity"))))
                        End If
                    End While
                End Using
                SQLconn.Close()
                SQLconn.Dispose()
            End Using
        Catch ex As Exception
            Call gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getGoalPlans", "User:" & token.User & vbNewLine & ex.ToString())
        End Try
        Return list
    End Function

    ''' <summary>
    ''' Builds the locally stored goals for a person, each with its strategies and their claim
    ''' codes. It takes plain values and does no token check.
    ''' </summary>
    Public Function getLocalGoalPlans(PersonId As String, s_Funding As String, vPersonId As String) As List(Of Local_GoalPlans)
        Dim SqlStmt As String
        Dim GoalPlan_List As New List(Of Local_GoalPlans)
        Dim GoalPlanItem As Local_GoalPlans

        Try
            ' Goals are HumanResources rows of Type CAREPLANGOALS owned by the person and ordered
            ' by Name, with the goal text held in User1.
            SqlStmt = "SELECT RecordNumber, User1 AS Goal FROM HumanResources WHERE PersonID=@PersonId AND [Type] = 'CAREPLANGOALS' ORDER BY Name"

            Using SQLconn As SqlConnection = GetConnection()
                Using cmd As New SqlCommand(SqlStmt, SQLconn)
                    cmd.Parameters.AddWithValue("@PersonId", PersonId)
                    SQLconn.Open()
                    Dim ObjDR As SqlDataReader = cmd.ExecuteReader()
                    While ObjDR.Read()
                        GoalPlanItem = New Local_GoalPlans
                        GoalPlanItem.RecordNumber = NullToStr(ObjDR("RecordNumber"))
                        GoalPlanItem.Goal = NullToStr(ObjDR("Goal"))
                        ' LoadStrategyPlans runs while this reader is still open. It works because
                        ' that call opens its own connection. A person with N goals costs N+1
                        ' queries here, plus one per strategy further down.
                        GoalPlanItem.StrategyNodes = LoadStrategyPlans(PersonId, GoalPlanItem.RecordNumber, s_Funding, vPersonId)
                        GoalPlan_List.Add(GoalPlanItem)

                    End While
                End Using
                SQLconn.Close()
                SQLconn.Dispose()

            End Using
        Catch ex As Exception
            ' LoadStrategyPlans catches its own errors, so a failure there leaves that goal with a
            ' partial strategy list, and this catch only sees failures of the goal query itself.
            Call gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "geLocalGoalPlans", ex.ToString())
        End Try
        Return GoalPlan_List
    End Function

    ''' <summary>
    ''' Loads the strategies under one goal and, for each one, its claim-code nodes.
    ''' </summary>
    Public Function LoadStrategyPlans(s_CPID As String, s_GOID As String, s_Funding As String, vPersonId As String) As List(Of StrategyPlan)
        Dim SqlStmt As String
        Dim StrategyList As New List(Of StrategyPlan)
        'Loads Strategy Nodes for the selected Goal
        Dim StrategyItem As StrategyPlan
        Try
            ' Strategies are keyed by the goal's RecordNumber stored in PersonID and filtered on
            ' GROUP rather than Type. Notes holds the strategy text and User1 holds the claim
            ' codes as a comma-separated string.
            SqlStmt = "SELECT RecordNumber, Notes AS Strategy, User1 AS ClaimCodes FROM HumanResources WHERE PersonID =@s_GOID AND [GROUP] = 'PLANSTRATEGY' ORDER BY Name"
            Using SQLconn As SqlConnection = GetConnection()
                Using cmd As New SqlCommand(SqlStmt, SQLconn)
                    cmd.Parameters.AddWithValue("@s_GOID", s_GOID)
                    SQLconn.Open()
                    Dim ObjDR As SqlDataReader = cmd.ExecuteReader()
                    While ObjDR.Read()
                        StrategyItem = New StrategyPlan
                        StrategyItem.RecordNumber = NullToStr(ObjDR("RecordNumber"))
                        StrategyItem.Strategy = NullToStr(ObjDR("Strategy"))
                        StrategyItem.ClaimCodes = NullToStr(ObjDR("ClaimCodes"))
                        ' The comma is the separator LoadClaimCodes is given for splitting
                        ' ClaimCodes. s_CPID is not used by this query and is only passed on.
                        StrategyItem.Claim_Nodes = LoadClaimCodes(s_CPID, s_GOID, StrategyItem.RecordNumber, StrategyItem.ClaimCodes, ",", s_Funding, vPersonId)

                        StrategyList.Add(StrategyItem)
                    End While
                End Using
                SQLconn.Close()
                SQLconn.Dispose()
            End Using
        Catch ex As Exception
            ' On failure the strategies read so far are still returned to getLocalGoalPlans.
            Call gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getStrategyPlans", vbNewLine & ex.ToString())
        End Try
        Return StrategyList
    End Function

End Class
