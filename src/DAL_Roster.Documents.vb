Imports System.Data.SqlClient
Imports System.Web

Partial Public Class DAL_Roster

    ''' <summary>
    ''' Resolves the caller's token to a person id, then returns that person's published,
    ''' non-deleted documents, optionally limited to one DocumentGroup. Each row gets a web path
    ''' under /WebDocs/ and a source path built from the shared folder or from the document's own
    ''' location. Returns Nothing when authentication fails, but an empty or partial list when the
    ''' query fails, so callers must handle both.
    ''' </summary>
    Public Function getClientDocuments(ByVal PersonId As String, ByVal DocumentGroup As String) As List(Of Document)
        Dim vToken As Security_Token = Nothing
        ' PersonId arrives as a token, not an id. Only when Authenticate_Security_Token accepts
        ' the token's user and p is the argument replaced with Parameter_Value, and every later
        ' query uses that replaced value.
        vToken = Check_Security_Token(PersonId)
        If Authenticate_Security_Token(vToken.User, vToken.p) Then
            PersonId = vToken.Parameter_Value
        Else
            ' Nothing, rather than an empty list, tells the caller that the token was rejected.
            Return Nothing
        End If
        Dim SqlStmt As String
        Dim ServicePath As String
        ' Declared outside the Try so that rows read before an exception are still returned by the
        ' final Return.
        Dim DocumentsList As New List(Of Document)
        Dim currentDocuments As Document
        ' filePath feeds only the error log entries below, so a logged failure shows which source
        ' path was being built.
        Dim filePath As String = ""
        Try
            'PublishToApp added here to get only the files which is allowed to send to the app - added on 07/01/2020
            SqlStmt = "select Doc_ID,[Title],Created,[status],'' CareDomian,'' Disciplne, '' Program,Classification,Category,modified,FileName,OriginalLocation,DocumentType,DocumentGroup," &
                        "isnull((select top 1 SharedDocumentPath from Registration ),'') as SharedDocumentPath " &
                        " from documents  where PersonId=@PersonId and [DeletedRecord]=0 and isnull(PublishToApp,0)=1 and (@DocumentGroup='' or DocumentGroup=@DocumentGroup)"
            ' CareDomian, Disciplne and Program are empty literals in the select, not table
            ' columns. SharedDocumentPath comes from the first Registration row, so it is the same
            ' on every row and is '' when Registration has no row.
            Using SQLConn As SqlConnection = GetConnection()
                Using SQLComm As New SqlCommand(SqlStmt, SQLConn)

                    SQLComm.Parameters.AddWithValue("@PersonId", PersonId)
                    ' A Nothing group becomes '', which makes the (@DocumentGroup='' or ...) test
                    ' true for every row, so all groups are returned. Any other value must match
                    ' DocumentGroup exactly.
                    SQLComm.Parameters.AddWithValue("@DocumentGroup", If(DocumentGroup, ""))
                    SQLConn.Open()
                    Dim reader As SqlDataReader = SQLComm.ExecuteReader()
                    Dim SharedDocumentPath As String = ""
                    While reader.Read
                        currentDocuments = New Document
                        currentDocuments.Doc_ID = NullToStr(reader("Doc_ID"))
                        currentDocuments.Title = NullToStr(reader("Title"))
                        currentDocuments.Created = NullToStr(reader("Created"))
                        currentDocuments.Status = NullToStr(reader("status"))
                        ' Only these four text fields pass "-" as NullToStr's last argument; the
                        ' other fields use its defaults.
                        currentDocuments.CareDomian = NullToStr(reader("CareDomian"), , , , "-")
                        currentDocuments.Disciplne = NullToStr(reader("Disciplne"), , , , "-")
                        currentDocuments.Classification = NullToStr(reader("Classification"), , , , "-")
                        currentDocuments.Category = NullToStr(reader("Category"), , , , "-")
                        currentDocuments.modified = NullToStr(reader("modified"))
                        currentDocuments.FileName = NullToStr(reader("FileName"))
                        currentDocuments.OriginalLocation = NullToStr(reader("OriginalLocation"))
                        currentDocuments.DocumentType = NullToStr(reader("DocumentType"))
                        currentDocuments.DocumentGroup = NullToStr(reader("DocumentGroup"))
                        currentDocuments.SahredLocation = ""
                        SharedDocumentPath = NullToStr(reader("SharedDocumentPath"), , , , "")
                        ' Set before the inner Try so that each document still carries its
                        ' /WebDocs/ path even if building the source path below throws. For
                        ' example, FileName "a.pdf" gives "/WebDocs/a.pdf".
                        currentDocuments.NewLocation = "/WebDocs/" & NullToStr(reader("FileName").ToString)
                        Try
                            ' The WebDocs folder sits under the application's base directory and
                            ' is created for the first row that finds it missing.
                            ServicePath = AppDomain.CurrentDomain.BaseDirectory & "WebDocs"
                            If Not System.IO.Directory.Exists(ServicePath) Then
                                System.IO.Directory.CreateDirectory(ServicePath)
                            End If
                            Dim toCopy As String = NullToStr(reader("FileName").ToString)
                            ' The shared folder from Registration wins over the row's
                            ' OriginalLocation. Either way a backslash is inserted only when the
                            ' folder lacks one, so "D:\Share" and "D:\Share\" both give
                            ' "D:\Share\a.pdf" for FileName "a.pdf".
                            If SharedDocumentPath <> "" Then
                                If SharedDocumentPath.Substring(SharedDocumentPath.Length - 1, 1) = "\" Then
                                    filePath = SharedDocumentPath & NullToStr(reader("FileName"))
                                Else
                                    filePath = SharedDocumentPath & "\" & NullToStr(reader("FileName"))
                                End If
                            Else
                                ' An empty OriginalLocation gives Substring a start index of -1,
                                ' which throws ArgumentOutOfRangeException. The inner Catch logs
                                ' it, and the document is still added with its web path.
                                If currentDocuments.OriginalLocation.Substring(currentDocuments.OriginalLocation.Length - 1, 1) = "\" Then
                                    filePath = currentDocuments.OriginalLocation & NullToStr(reader("FileName"))
                                Else
                                    filePath = currentDocuments.OriginalLocation & "\" & NullToStr(reader("FileName"))
                                End If
                            End If
                            currentDocuments.NewLocation = "/WebDocs/" & toCopy

                            Try
                                If (IO.File.Exists(toCopy)) Then

                                End If
                            Catch ex As Exception
                                gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "LoadClientDocuments", filePath & vbNewLine & ex.ToString)
                            End Try
                            Try
                                If (IO.File.Exists(toCopy)) Then

                                End If
                            Catch ex As Exception
                                gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "LoadClientDocuments", filePath & vbNewLine & ex.ToString)
                            End Try
                        Catch ex As Exception
                            ' Errors in the per-row block are logged and swallowed, so one bad row
                            ' does not stop the loop.
                            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "LoadClientDocuments", filePath & vbNewLine & ex.ToString)
                        End Try

                        DocumentsList.Add(currentDocuments)

                    End While
                    If Not reader.IsClosed Then
                        reader.Close()
                    End If

                End Using
                SQLConn.Close()
                SQLConn.Dispose()
            End Using
        Catch ex As Exception
            ' A connection or query failure ends the read early; the list returned holds whatever
            ' rows were collected before it.
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "LoadClientDocuments", vbNewLine & ex.ToString)
        End Try


        Return DocumentsList
    End Function

    ''' <summary>
    ''' Runs the same query and path building as getClientDocuments, but with no token step and no
    ''' DocumentGroup filter, so PersonId is used exactly as passed. Failures are logged, and the
    ''' possibly partial list is returned, never Nothing.
    ''' </summary>
    Public Function getDocumentlists(ByVal PersonId As String) As List(Of Document)

        Dim SqlStmt As String
        Dim ServicePath As String
        Dim DocumentsList As New List(Of Document)
        Dim currentDocuments As Document
        Dim filePath As String = ""
        Try
            'PublishToApp added here to get only the files which is allowed to send to the app - added on 07/01/2020
            SqlStmt = "select Doc_ID,[Title],Created,[status],'' CareDomian,'' Disciplne, '' Program,Classification,Category,modified,FileName,OriginalLocation,DocumentType,DocumentGroup," &
                        "isnull((select top 1 SharedDocumentPath from Registration ),'') as SharedDocumentPath " &
                        " from documents  where PersonId=@PersonId and [DeletedRecord]=0 and isnull(PublishToApp,0)=1"
            Using SQLConn As SqlConnection = GetConnection()
                Using SQLComm As New SqlCommand(SqlStmt, SQLConn)

                    SQLComm.Parameters.AddWithValue("@PersonId", PersonId)
                    SQLConn.Open()
                    Dim reader As SqlDataReader = SQLComm.ExecuteReader()
                    Dim SharedDocumentPath As String = ""
                    While reader.Read
                        currentDocuments = New Document
                        currentDocuments.Doc_ID = NullToStr(reader("Doc_ID"))
                        currentDocuments.Title = NullToStr(reader("Title"))
                        currentDocuments.Created = NullToStr(reader("Created"))
                        currentDocuments.Status = NullToStr(reader("status"))
                        currentDocuments.CareDomian = NullToStr(reader("CareDomian"), , , , "-")
                        currentDocuments.Disciplne = NullToStr(reader("Disciplne"), , , , "-")
                        currentDocuments.Classification = NullToStr(reader("Classification"), , , , "-")
                        currentDocuments.Category = NullToStr(reader("Category"), , , , "-")
                        currentDocuments.modified = NullToStr(reader("modified"))
                        currentDocuments.FileName = NullToStr(reader("FileName"))
                        currentDocuments.OriginalLocation = NullToStr(reader("OriginalLocation"))
                        currentDocuments.DocumentType = NullToStr(reader("DocumentType"))
                        currentDocuments.DocumentGroup = NullToStr(reader("DocumentGroup"))
                        currentDocuments.SahredLocation = ""
                        SharedDocumentPath = NullToStr(reader("SharedDocumentPath"), , , , "")
                        currentDocuments.NewLocation = "/WebDocs/" & NullToStr(reader("FileName").ToString)
                        Try
                            ServicePath = AppDomain.CurrentDomain.BaseDirectory & "WebDocs"
                            If Not System.IO.Directory.Exists(ServicePath) Then
                                System.IO.Directory.CreateDirectory(ServicePath)
                            End If
                            Dim toCopy As String = NullToStr(reader("FileName").ToString)
                            ' Same rule as in getClientDocuments: the Registration shared folder
                            ' comes first, else OriginalLocation, with a backslash added only when
                            ' missing. An empty OriginalLocation throws here and is logged by the
                            ' Catch below.
                            If SharedDocumentPath <> "" Then
                                If SharedDocumentPath.Substring(SharedDocumentPath.Length - 1, 1) = "\" Then
                                    filePath = SharedDocumentPath & NullToStr(reader("FileName"))
                                Else
                                    filePath = SharedDocumentPath & "\" & NullToStr(reader("FileName"))
                                End If
                            Else
                                If currentDocuments.OriginalLocation.Substring(currentDocuments.OriginalLocation.Length - 1, 1) = "\" Then
                                    filePath = currentDocuments.OriginalLocation & NullToStr(reader("FileName"))
                                Else
                                    filePath = currentDocuments.OriginalLocation & "\" & NullToStr(reader("FileName"))
                                End If
                            End If
                            currentDocuments.NewLocation = "/WebDocs/" & toCopy

                        Catch ex As Exception
                            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getDocumentsList", filePath & vbNewLine & ex.ToString)
                        End Try

                        DocumentsList.Add(currentDocuments)

                    End While
                    If Not reader.IsClosed Then
                        reader.Close()
                    End If

                End Using
                SQLConn.Close()
                SQLConn.Dispose()
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getDocumentsList", vbNewLine & ex.ToString)
        End Try


        Return DocumentsList
    End Function


#Region "Shared Functions"

    ''' <summary>
    ''' Looks up the claim codes named in the delimited list s_Services, in NDIAItems when s_Funding
    ''' is "NDIA" and in ItemTypes otherwise. For each code it loads the agency services of
    ''' vPersonId through LoadAgencyServices. CPID, GOID and STID are only copied into the node
    ''' strings of each result.
    ''' </summary>
    Private Function LoadClaimCodes(ByVal s_CPID As String, ByVal s_GOID As String, ByVal s_STID As String, ByVal s_Services As String, _
                                    ByVal s_Delimiter As String, ByVal s_Funding As String, ByVal vPersonId As String) As List(Of ClaimCodes)

        Dim SqlStmt As String
        Dim DataList As New List(Of ClaimCodes)
        Dim currentData As ClaimCodes
        ' An empty delimiter falls back to "|". CChar keeps only the first character, so a longer
        ' delimiter splits on its first character only.
        If s_Delimiter = "" Then
            s_Delimiter = "|"
        End If
        ' This Split runs before the Try, so a Nothing s_Services throws to the caller instead of
        ' being logged. An empty s_Services yields one empty item, and so one parameter bound to
        ' ''.
        Dim vArr() As String = s_Services.Split(CChar(s_Delimiter))
        Dim vItem As String
        Dim vList As String = ""
        Dim i As Int16 = 0
        Try
            ' Builds one placeholder per item so the IN list can be parameterised. For example,
            ' "A|B|C" gives "(@Item0,@Item1,@Item2)", and the loop below binds @Item0 to A, @Item1
            ' to B and @Item2 to C, so both loops must use the same numbering.
            For i = 0 To vArr.Length - 1
                vItem = "@Item" & i
                vList = IIf(vList = "", "(" & vItem, vList & "," & vItem)
            Next
            vList = vList & ")"

            Select Case s_Funding

                Case "NDIA"
                    ' NDIA rows show as "Support Item <number> [Registration Group]". In the other
                    ' branch ClaimItem and ClaimText are both HACCType, which LoadAgencyServices
                    ' relies on when it uses the text as the code.
                    SqlStmt = "SELECT [New Support Item Number] AS ClaimItem, ([Support Item] + ' <' + [New Support Item Number] + '>' + ' [' + [Registration Group] + ']') AS ClaimText " & _
                              "FROM NDIAItems WHERE [New Support Item Number] IN " & vList & " ORDER BY [New Support Item Number]"
                Case Else
                    SqlStmt = "SELECT [HACCType] AS ClaimItem, [HACCType] AS ClaimText, DatasetGroup FROM ItemTypes " & _
                              "WHERE [HACCType] IN " & vList & " ORDER BY [HACCType]"
            End Select

            Using SQLConn As SqlConnection = GetConnection()
                Using SQLComm As New SqlCommand(SqlStmt, SQLConn)

                    For i = 0 To vArr.Length - 1
                        SQLComm.Parameters.AddWithValue("@Item" & i, vArr(i))
                    Next
                    SQLConn.Open()
                    Dim reader As SqlDataReader = SQLComm.ExecuteReader()

                    While reader.Read
                        currentData = New ClaimCodes
                        currentData.RecordNumber = 0
                        currentData.ClaimItem = reader("ClaimItem")
                        currentData.ClaimText = reader("ClaimText")
                        ' Wrap builds tag pairs, so CPID 1, GOID 2, STID 3 and item X give
                        ' "<CPID>1<CPID/><GOID>2<GOID/><STID>3<STID/><DSID>X<DSID/>".
                        ' AgencyServiceNode is the same string followed by "AGENCY SERVICES".
                        currentData.ClaimNode = Wrap("CPID", s_CPID) & Wrap("GOID", s_GOID) & Wrap("STID", s_STID) & Wrap("DSID", reader("ClaimItem"))
                        currentData.AgencyServiceNode = Wrap("CPID", s_CPID) & Wrap("GOID", s_GOID) & Wrap("STID", s_STID) & Wrap("DSID", reader("ClaimItem")) & "AGENCY SERVICES"
                        ' Called while this reader is still open. LoadAgencyServices opens its own
                        ' connection, so each claim row costs one extra query.
                        currentData.AgencyServices = LoadAgencyServices(reader("ClaimText"), s_CPID, s_GOID, s_STID, reader("ClaimItem"), s_Funding, vPersonId)
                        DataList.Add(currentData)
                    End While

                    If Not reader.IsClosed Then
                        reader.Close()
                    End If
                End Using
                SQLConn.Close()
                SQLConn.Dispose()
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getStrategyPlans", vbNewLine & ex.ToString)
        End Try
        Return DataList
    End Function


    ''' <summary>
    ''' Returns the OUTPUT-class service types of vPersonId from ServiceOverview that map to one
    ''' claim code. For NDIA the code is s_DSID, matched against NDIA_ID; otherwise it is NodeText,
    ''' matched against HACCType. Errors are logged, and the list gathered so far is returned.
    ''' </summary>
    Private Function LoadAgencyServices(ByVal NodeText As String, ByVal s_CPID As String, ByVal s_GOID As String, ByVal s_STID As String, ByVal s_DSID As String, ByVal s_Funding As String, ByVal vPersonId As String) As List(Of AgencyServices)
        Dim SqlStmt As String
        Dim s_DS_Code As String
        Dim DataList As New List(Of AgencyServices)
        Dim currentData As AgencyServices
        Try
            Select Case s_Funding

                Case "NDIA"
                    NodeText = NodeText.Replace("<", "")
                    s_DS_Code = s_DSID
                    SqlStmt = "SELECT RecordNumber, [Service Type] AS AgencyService FROM ServiceOverview SO " & _
                              " INNER JOIN Itemtypes IT ON SO.[Service Type] = IT.Title AND ProcessClassification = 'OUTPUT'" & _
                              " WHERE PersonID = @PersonId AND IT.NDIA_ID =@s_DS_Code"
                Case Else
                    ' Outside NDIA, LoadClaimCodes passes ClaimText, which equals HACCType there,
                    ' so the display text doubles as the code.
                    s_DS_Code = NodeText
                    SqlStmt = "SELECT RecordNumber, [Service Type] AS AgencyService FROM ServiceOverview SO " & _
                              "INNER JOIN Itemtypes IT ON SO.[Service Type] = IT.Title AND ProcessClassification = 'OUTPUT' " & _
                              "WHERE PersonID = @PersonId " & _
                              " AND IT.HACCType = @s_DS_Code"
            End Select

            Using SQLConn As SqlConnection = GetConnection()
                Using SQLComm As New SqlCommand(SqlStmt, SQLConn)
                    SQLComm.Parameters.AddWithValue("@PersonID", vPersonId)
                    SQLComm.Parameters.AddWithValue("@s_DS_Code", s_DS_Code)
                    SQLConn.Open()
                    Dim reader As SqlDataReader = SQLComm.ExecuteReader()

                    While reader.Read
                        currentData = New AgencyServices
                        currentData.RecordNumber = NullToStr(reader("RecordNumber"))
                        currentData.AgencyService = NullToStr(reader("AgencyService"))
                        DataList.Add(currentData)
                    End While

                    If Not reader.IsClosed Then
                        reader.Close()
                    End If
                End Using
                SQLConn.Close()
                SQLConn.Dispose()
            End Using
        Catch ex As Exception
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getAgencyServices", vbNewLine & ex.ToString)
        End Try
        Return DataList
    End Function

    ''' <summary>
    ''' The parameters are Object so reader values can be passed straight in, and &amp; turns them
    ''' into text. Wrap("DSID", "X") returns "&lt;DSID&gt;X&lt;DSID/&gt;", with the slash after the
    ''' label in the closing tag.
    ''' </summary>
    Private Function Wrap(ByVal s_Label As Object, ByVal s_Text As Object) As String
        Return "<" & s_Label & ">" & s_Text & "<" & s_Label & "/>"
    End Function

    ''' <summary>
    ''' Strips every "&lt;", "&gt;" and "/" from the whole string, including any slash inside the
    ''' text, so "&lt;CPID&gt;7&lt;CPID/&gt;" becomes "CPID7CPID".
    ''' </summary>
    Private Function UnWrap(ByVal s_WrappedString As String, ByVal s_Label As String) As String
        Return s_WrappedString.Replace("<", "").Replace(">", "").Replace("/", "")
    End Function

#End Region


    ''' <summary>
    ''' Resolves the carer's token and returns that carer's tasks from the getAllTaskList stored
    ''' procedure, each linked to its roster record and client. Returns Nothing when the token is
    ''' rejected, and a possibly partial list after a logged failure.
    ''' </summary>
    Public Function getAllTaskList(ByVal carer_code As String) As List(Of Task)
        Dim vToken As Security_Token = Nothing
        vToken = Check_Security_Token(carer_code)
        If Authenticate_Security_Token(vToken.User, vToken.p) Then
            carer_code = vToken.Parameter_Value
        Else
            Return Nothing
        End If
        Dim TaskLists As New List(Of Task)
        Dim currentTask As Task
        Try
            ' SqlStmt is not declared in this method, so this writes a member of the class that
            ' other methods here also assign before use.
            SqlStmt = "[getAllTaskList]"

            Using SQLConn As SqlConnection = GetConnection()
                Using SQLComm As New SqlCommand(SqlStmt, SQLConn)
                    SQLComm.CommandType = Data.CommandType.StoredProcedure
                    SQLComm.Parameters.AddWithValue("@carer_code", carer_code)
                    SQLConn.Open()
                    Dim reader As SqlDataReader = SQLComm.ExecuteReader()
                    While reader.Read
                        currentTask = New Task
                        currentTask.RosterRecordNo = NullToStr(reader("RosterID"))
                        currentTask.RecordNo = NullToStr(reader("RecordNo"))
                        currentTask.TaskCOmplete = NullToStr(reader("TaskCOmplete"))
                        currentTask.TaskDetail = NullToStr(reader("TaskDetail"))
                        currentTask.client_code = NullToStr(reader("Client code"))

                        TaskLists.Add(currentTask)

                    End While
                    If Not reader.IsClosed Then
                        reader.Close()
                    End If

                End Using
                SQLConn.Close()
                SQLConn.Dispose()
            End Using
        Catch ex As Exception
            ' The log includes the token's user so that a failure can be traced to the caller.
            gen_seting.Error_Log("Time & Attendance", "DAL_Roster", "getAllTaskList", "User:" & vToken.User & vbNewLine & ex.ToString)
        End Try

        Return TaskLists
    End Function


End Class
