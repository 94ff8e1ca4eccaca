Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.BPAMS.clsEnums
Imports System.Text
Imports RALNETEC.BPAMS.SLA

Partial Public Class Reports

#Region "Pendancy Reports"

    ''' <summary>
    ''' Returns one row per pending proposal and target officer for the latest message flow. The
    ''' query and its columns depend on the data source type. The SQL Server and Oracle branches
    ''' give different column sets. Neither branch wraps its work in a Try block, so database errors
    ''' reach the caller.
    ''' </summary>
    Public Function GetCommonPandencyReportMP(Optional ByVal pdtFromDate As DateTime = #1/1/2004#, Optional ByVal pdtToDate As DateTime = #01/01/1900#, Optional ByVal psDateFilter As String = "Msg.MSGCREATEDT", Optional ByVal msQuery As String = "", Optional ByVal msFilter As String = "", Optional ByVal msOrderBy As String = "") As DataSet
        Dim lsSQL As String
        Dim ldsList As DataSet

        ' The source type is compared in upper case. Any value other than SQL or ORACLE matches no
        ' branch, so ldsList is never assigned and the function returns Nothing.
        Select Case UCase(GetDataSourceType)
            Case "SQL"
                ' BCPNO falls back to Tempno when it is an empty string. Each date column is
                ' converted with style 103 (dd/mm/yyyy), and a null or the 1900 sentinel is shown
                ' as '-'. TotalResubmit is read from MsgPriority. RejectedByOrganisation counts
                ' the status history rows with EventType 1.
                lsSQL = "Select Distinct BP.ProposalId, RL.LocationName as ZoneName,RL.LocationShortName as ZoneShortName, RLW.LocationName as WardName, RLW.LocationShortName as WardShortName, BCM.ColonyName,BCP.PlotName, CASE BP.BCPNO  WHEN '' THEN BP.Tempno  ELSE BP.BCPNO END AS BCPNO, DBO.getCaseSubType(BP.ProposalId) As CaseSubType,DBO.getCaseType(BP.ProposalId) As CaseType, dbo.getPropertyAddress(BP.ProposalId) as Address , Case convert(varchar, IsNull(ApprovalDate ,'01/01/1900'),103) when '01/01/1900' then '-' else convert(varchar, IsNull(ApprovalDate ,'01/01/1900'),103) end  as ApprovalDate,Case convert(varchar, IsNull(DocReceiveDate ,'01/01/1900'),103) when '01/01/1900' then '-' else convert(varchar, IsNull(DocReceiveDate ,'01/01/1900'),103) end  as DocReceiveDate,ArchitectTypeName, OwnerFName, OwnerAddrress, DBO.getMaxBuldingHeight(BP.ProposalId) as MaxBuildHeight, msg.MsgPriority as TotalResubmit, (Select COUNT(*) From BP_Proposal_StatusHistory Where ProposalId=BP.ProposalID AND EventType=1) as RejectedByOrganisation, Case convert(varchar, IsNull(Msg.StartDate ,'01/01/1900'),103) when '01/01/1900' then '-' else convert(varchar, IsNull(Msg.StartDate ,'01/01/1900'),103) end  as LastResubmissionDate,P.DesignId,DBO.GetProposalStatus(BP.ProposalId) As FileStatus, Dsg.DesignationName, Bp_Prev1 .GrossPlotAreaMini, Bp_Prev1.TotalBuildUpArea,  Case convert(varchar, IsNull(Msg.LastModified ,'01/01/1900'),103) when '01/01/1900' then '-' else convert(varchar, IsNull(Msg.LastModified ,'01/01/1900'),103) end  as LastModified, Case convert(varchar, IsNull(BSD.LastSignedOn ,'01/01/1900'),103) when '01/01/1900' then '-' else convert(varchar, IsNull(BSD.LastSignedOn ,'01/01/1900'),103) end  as LastSignedOn"
                ' msQuery is added after a comma at the end of the select list. It must be one or
                ' more column expressions without a leading comma.
                If Trim(msQuery) <> "" Then
                    lsSQL = lsSQL & "," & msQuery
                End If

                ' The subquery picks the single highest FlowId for each message, so only the
                ' targets of the most recent flow are joined. Msg.State is limited to 25, 1 and 3.
                ' Several targets on that flow can still give several rows. Distinct removes only
                ' rows that are identical.
                lsSQL = lsSQL & "  From BPPMC_TemplateProposals as BP INNER JOIN  " & _
                    "Message as Msg  on Msg.MsgId =BP.DocId INNER JOIN BP_Proposal_Status BPS on BPS.ProposalID =BP.ProposalId " & _
                    "Inner Join Record$Location RL On RL.LocationID=BP.AreaCode Inner Join Record$Location RLW On RLW.LocationID=BP.WardID " & _
                    "Left Outer Join BP_ColonyMaster  BCM On BCM.ColonyID =BP.Sector Left Outer Join BP_Colony_Plots  BCP On BCP.PlotID  =BP.GutNo " & _
                    "INNER JOIN Message_Flow MF ON Msg.MsgID = MF.MsgID INNER JOIN Message_Flow_Target MT ON MF.FlowId = MT.FlowId " & _
                    "INNER JOIN Person P ON P.personID=MT.TargetID " & _
                    "INNER JOIN Designation Dsg On Dsg.DesignationID=P.DesignID Left Outer Join BP_SanctionDetails BSD On BSD.ProposalID =BP.ProposalID " & _
                    "Left Outer Join  BPPMC_PrevSanctionData Bp_Prev1  On Bp_Prev1.ProposalID = BP.ProposalID " & _
                    "Where MF.FLOWID IN ( select TOP 1 Flowid From Message_Flow_Target MT1 Where  MT1.MsgId=MF.MsgId order by Flowid DESC ) AND Msg.State in (25,1,3)"

                ' msFilter is placed after AND as it is. The caller must pass a complete predicate
                ' that uses the aliases above, such as BP or Msg.
                If Trim(msFilter) <> "" Then
                    lsSQL = lsSQL & " And " & msFilter
                End If
                ' Both years must be later than 1900. With the default To date the year is 1900,
                ' so a call that only sets the From date gets no date filter at all. psDateFilter
                ' names the column to filter, which is Msg.MSGCREATEDT by default.
                If pdtFromDate.Year > 1900 And pdtToDate.Year > 1900 Then
                    lsSQL = lsSQL & GetDateRangeFilteration(pdtFromDate, pdtToDate, psDateFilter, " AND ", " BETWEEN ")
                End If
                ' msOrderBy is appended with no keyword in front of it. A custom sort must
                ' therefore include its own " Order By " text.
                If Trim(msOrderBy) = "" Then
                    lsSQL = lsSQL & " Order By BCPNO ASC "
                Else
                    lsSQL = lsSQL & msOrderBy
                End If
                ' The finished SQL runs against the connection named TCDataSource.
                ldsList = GetData(lsSQL.ToString, "", Nothing, "TCDataSource")


            ' This branch returns FileNo, ReceivedDate, Ward, OfficerName and a FileStatus text,
            ' not the SQL Server columns. Callers that switch database must expect the different
            ' names.
            Case "ORACLE"
                ' Here a blank BCPNO is a single space, not an empty string. States 1, 4 and 8 map
                ' to In Process, 2 and 6 to Rejected, 3 to Approved and 5 to Draft Approval. Any
                ' other state maps to NA. OfficerName is filled only when PersonSubClsId is 2.
                ' Otherwise the Architect column reads 'Architect'.
                lsSQL = "select   Distinct BP.ProposalId,  Msg.MsgId, " & _
                    "Case when BP.BCPNO=' ' Then BP.TempNo Else BP.BCPNO End as FileNo,BP.ApplicantName,to_char(Msg.MSGCREATEDT,'dd/mm/YYYY') as ReceivedDate,RL.LocationName as Ward, BP.PlotNo, BP.ArchitectTypeName," & _
                    "getAppProcessType(Msg.MsgSubtypId, Msg.CategoryId) as ApplicationType, Case when P.PersonSubClsId =2 then Replace(P.Name,'$',' ') else '-' end as OfficerName, P.DesignId," & _
                    "Case when P.PersonSubClsId =2 then '-' else 'Architect' end as Architect," & _
                    "CASE msg.State WHEN 1 THEN 'In Process' WHEN 2 THEN 'Rejected' WHEN 4 THEN 'In Process' " & _
                    "WHEN 3 THEN 'Approved' WHEN 5 THEN 'Draft Approval'WHEN 6 THEN 'Rejected' WHEN 8 THEN 'In Process' ELSE 'NA'END AS FileStatus, " & _
                    "BP.CurrentStageID, BP.ProposalStatus "
                If Trim(msQuery) <> "" Then
                    lsSQL = lsSQL & "," & msQuery
                End If
                ' Proposals reach their messages through BP_ProposalMessages, not BP.DocId. The
                ' latest flow is chosen with Max(FlowID) for each message.
                lsSQL = lsSQL & " From BPPMC_TemplateProposals BP Inner Join " & _
                    "BP_ProposalMessages PM On BP.ProposalId=PM.ProposalId " & _
                    "Inner Join Message Msg on msg.MSGID=PM.MessageId Inner Join Record$Location Rl On RL.LocationId=BP.AreaCode " & _
                    "Inner Join Message_Flow_Target MFT on MSG.MSGID=MFT.MSGID Inner Join Message$Document MD  on MD.DOCID=MSG.MSGID " & _
                    "Inner Join Person P on P.PersonID=MFT.TargetID Inner Join Designation Dsg On Dsg.DesignationID=P.DesignID Left Outer Join BP_SanctionDetails Sac On Sac.ProposalID=BP.ProposalID " & _
                    "Where MFT.FLOWID IN ( select Max(FlowID) From Message_Flow_Target MT Where MT.MSGID=msg.MSGID ) "
                If Trim(msFilter) <> "" Then
                    lsSQL = lsSQL & " And " & msFilter
                End If
                ' This branch appends the date range without the year check used in the SQL
                ' branch. The default dates are passed on to GetDateRangeFilteration as they are.
                lsSQL = lsSQL & GetDateRangeFilteration(pdtFromDate, pdtToDate, psDateFilter, " AND ", " BETWEEN ")
                ' The sort order is fixed to ProposalId, so this branch does not use msOrderBy.
                lsSQL = lsSQL & " Order By BP.ProposalId ASC"
                ldsList = GetData(lsSQL.ToString, "", Nothing, "TCDataSource")

        End Select


        ' This is Nothing when the data source type matched neither branch.
        Return ldsList

    End Function

    ''' <summary>
    ''' SQL Server only. It lists each proposal with the designation of its latest flow target. The
    ''' person must match the target on both PersonId and PostId. Failures are logged, and the
    ''' function then returns Nothing.
    ''' </summary>
    Public Function GetCommonPandencyReportOld(Optional ByVal pdtFromDate As DateTime = #1/1/2004#, Optional ByVal pdtToDate As DateTime = #01/01/1900#, Optional ByVal psDateFilter As String = "BP.InwardDate", Optional ByVal msQuery As String = "", Optional ByVal msFilter As String = "") As DataSet
        Dim ldsList As DataSet
        Dim lsSQL As String
        Try
            ' FileNo falls back to Tempno when BCPNO is empty. AttachedDwg comes from
            ' DBO.LastAttacthed for the message.
            lsSQL = "Select  Distinct BP.ProposalId,Msg.MsgId,BP.ArchitectTypeName as ArchitectName,msg.State,CASE BP.BCPNO  WHEN '' THEN BP.Tempno  ELSE BP.BCPNO END AS FileNo,BP.ApplicantName,BP.PlotArea,Isnull(RL.LocationName,'-') as Ward,BP.ApprovalDate, Dsg.DesignationName,P.DesignId,DBO.GetProposalStatus(BP.ProposalId) As FileStatus , DBO.getCaseType(BP.ProposalID) as CaseType, BP.ProposalType, DBO.LastAttacthed(Msg.MsgId) as AttachedDwg "
            If Trim(msQuery) <> "" Then
                lsSQL = lsSQL & "," & msQuery
            End If
            ' The location is a left join, so proposals without a matching area still appear, with
            ' '-' as the Ward. Each message is kept only for its highest FlowID.
            lsSQL = lsSQL & "  From  BPPMC_TemplateProposals as BP INNER JOIN  " & _
               "Message as Msg  on Msg.MsgId =BP.DocId LEFT OUTER JOIN Record$Location RL On RL.LocationId=BP.AreaCode INNER JOIN Message$Document MsgDocument ON Msg.MsgId = MsgDocument.DocId " & _
               "INNER JOIN Message_Flow MF ON Msg.MsgID = MF.MsgID INNER JOIN Message_Flow_Target MT ON MF.FlowId = MT.FlowId " & _
               "INNER JOIN Person P ON P.personID=MT.TargetId AND P.PostId=MT.TargetPostID " & _
               "INNER JOIN Designation Dsg On Dsg.DesignationID=P.DesignID Where MT.FLOWID IN ( select Max(MTF.FlowID) From Message_Flow_Target MTF Where  MTF.MsgId=MT.MsgId )"
            If Trim(msFilter) <> "" Then
                lsSQL = lsSQL & " And " & msFilter
            End If
            ' The date filter on BP.InwardDate is added only when both years are later than 1900.
            ' With the default To date it is skipped.
            If pdtFromDate.Year > 1900 And pdtToDate.Year > 1900 Then
                lsSQL = lsSQL & GetDateRangeFilteration(pdtFromDate, pdtToDate, psDateFilter, " AND ", " BETWEEN ")
            End If

            ' The sort order is always ProposalId. This method has no parameter to change it.
            lsSQL = lsSQL & " Order By BP.ProposalId ASC "
            ldsList = GetData(lsSQL.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            ' After logging, execution falls through to Return. If the failure came before GetData
            ' finished, ldsList is still Nothing.
            ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetCommonPandencyReportOld", ex.Message)
        End Try
        Return ldsList

    End Function

#End Region

    ''' <summary>
    ''' Returns from date excluding holiday range
    ''' </summary>
    ''' <param name="pdtFromDate">Date</param>
    ''' <param name="pdtToDate">Date</param>
    ''' <returns>Date</returns>
    Public Function GetFromDateExcludeHolidays(ByVal pdtFromDate As DateTime, ByVal pdtToDate As DateTime) As DateTime
        ' Moves the From date back by the holiday count that dbo.getHoliday returns, then does one
        ' more pass for the days just added. For example, with From on day 10 and To on day 20 and
        ' a count of 2, From becomes day 8. If the second query then returns 1, From becomes day
        ' 7. There are only two passes.
        Dim lsSQL As String
        Dim ldtDate As DateTime
        Dim lidtlist As DataSet
        Try
            Dim liHoliday As Integer

            ' SqlDateText renders each date for the query text. The scalar result is read through
            ' GetValue from the connection named DataSource, not TCDataSource.
            lsSQL = "Select dbo.getHoliday('" & SqlDateText(pdtFromDate) & "','" & SqlDateText(pdtToDate) & "')"
            liHoliday = GetValue(lsSQL, "DataSource")

            ' A count of zero or less leaves the From date unchanged.
            If liHoliday > 0 Then
                ldtDate = pdtFromDate
                ' ldtDate keeps the original From date so the second query can count the span just
                ' added. The original date is passed first and the shifted date second.
                pdtFromDate = DateAdd(DateInterval.Day, 0 - liHoliday, ldtDate)

                lsSQL = ""
                lsSQL = "Select dbo.getHoliday('" & SqlDateText(ldtDate) & "','" & SqlDateText(pdtFromDate) & "')"
                liHoliday = GetValue(lsSQL, "DataSource")
                If liHoliday > 0 Then
                    pdtFromDate = DateAdd(DateInterval.Day, 0 - liHoliday, pdtFromDate)
                End If

            End If

            ' The result is set through the function name. If a query throws, this line is skipped
            ' and the caller gets the default DateTime value.
            GetFromDateExcludeHolidays = pdtFromDate

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetFromDateExcludeHolidays", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns bill area data
    ''' </summary>
    ''' <param name="pdtFromDate">Date</param>
    ''' <param name="pdtToDate">Date</param>
    ''' <param name="miZoneInclude">Integer</param>
    ''' <param name="msZone">String</param>
    ''' <returns>Dataset</returns>
    Public Function GetApprovedBillArea(Optional ByVal pdtFromDate As DateTime = #01/01/1900#, _
                                                    Optional ByVal pdtToDate As DateTime = #01/01/1900#, _
                                                    Optional ByVal CaseType As String = "ALL", _
                                                    Optional ByVal miZoneInclude As Integer = 1, _
                                                    Optional ByVal msZone As String = "ALL", _
                                                    Optional ByVal psSortOnColumn As String = "", _
                                                    Optional ByVal menBillType As enBillType = enBillType.WithoutBill) As DataSet
        ' Totals files and floor areas from the approved-bill views. With miZoneInclude 1 it
        ' returns one row per zone. Any other value gives one grand-total row. WithoutBill reads
        ' vwApproveBillArea by ApprovalDate. Any other bill type reads vwApproveBillAreaSubmitted
        ' by BillDate.
        Dim lsSQL As New StringBuilder
        Dim ldsList As DataSet

        ' Per-zone output comes from a grouped select joined by UNION to zero rows for the zones
        ' that had no data.
        If miZoneInclude = 1 Then

            If menBillType = enBillType.WithoutBill Then

                ' 'Where 1=1' lets each optional filter below start with AND.
                lsSQL.Append("  Select  AreaCode as ZoneID, LocationName, LocationShortName,  SUM(Isnull(ToTRec,0)) as TotalFiles,  SUM(Isnull(Approved,0)) as Approved, SUM(Isnull(TotalBuildUpArea,0)) as TotalBuildUpArea, " & vbCrLf & _
                             " SUM(Isnull(ExistingFloorArea,0)) as ExistingFloorArea, " & vbCrLf & _
                             " Sum(Isnull(ProposedFloorArea,0)) as ProposedFloorArea, Sum(Isnull(GrossPlotAreaMini,0)) as GrossPlotAreaMini, " & vbCrLf & _
                             " SUM(Isnull(ProposalFloorArea,0)) as ProposalFloorArea  " & vbCrLf & _
                             " From vwApproveBillArea " & vbCrLf & _
                             " Where 1=1")
                ' CaseType is a comma-separated list placed inside IN( ) as it is. For example,
                ' "1,2" gives AND CaseType in(1,2). The value "ALL" skips the filter.
                If CaseType <> "ALL" Then
                    lsSQL.Append(" AND CaseType in(").Append(CaseType).Append(")")
                End If
                If msZone <> "ALL" Then
                    lsSQL.Append(" AND AreaCode in(").Append(msZone).Append(")")
                End If
                ' The date range is added without checking for the 1900 sentinel, so the default
                ' dates are passed on unchanged.
                lsSQL.Append(GetDateRangeFilteration(pdtFromDate, pdtToDate, " ApprovalDate", " AND ", " BETWEEN "))
                lsSQL.Append(" Group By LocationName, LocationShortName, AreaCode ")

                ' Adds one zero-valued row for each TempLocation zone that has no rows in the
                ' view. Its columns must match the first select in order, so ZoneName fills
                ' LocationName and WardName fills LocationShortName. UNION also removes duplicate
                ' rows.
                lsSQL.Append(" Union Select Zoneid, ZoneName as LocationName, WardName as LocationShortName, 0 as TotalFiles, 0 as Approved, 0 as TotalBuildUpArea, ")
                lsSQL.Append("0 as ExistingFloorArea, 0 as ProposedFloorArea, 0 as GrossPlotAreaMini, 0 as ProposalFloorArea From TempLocation ")
                ' The NOT IN subquery repeats the date, case-type and zone filters. A zone counts
                ' as missing only when it has no rows under those same filters. The zone list is
                ' applied through ZoneID here.
                lsSQL.Append("Where ZoneId Not In (Select Distinct AreaCode From vwApproveBillArea Where 1=1")
                lsSQL.Append(GetDateRangeFilteration(pdtFromDate, pdtToDate, " ApprovalDate", " AND ", " BETWEEN "))
                If CaseType <> "ALL" Then
                    lsSQL.Append(" AND CaseType in(").Append(CaseType).Append(")")
                End If
                If msZone <> "ALL" Then
                    lsSQL.Append(" AND ZoneID in(").Append(msZone).Append(")")
                End If

                ' This closes the NOT IN subquery. The ORDER BY that follows sorts the whole
                ' union.
                lsSQL.Append(" ) ")

                ' A caller's column goes through SqlSortColumn. Without one, rows sort by
                ' LocationShortName.
                If Len(Trim(psSortOnColumn)) > 0 Then
                    lsSQL.Append(" order by ").Append(SqlSortColumn(psSortOnColumn))
                Else
                    lsSQL.Append(" order by LocationShortName ")
                End If

            Else

                ' This has the same shape as the WithoutBill branch, but reads the submitted view.
                ' Its dates are filtered on BillDate, both here and in the zero-row subquery.
                lsSQL.Append("  Select  AreaCode as ZoneID, LocationName, LocationShortName,  SUM(Isnull(ToTRec,0)) as TotalFiles,  SUM(Isnull(Approved,0)) as Approved, SUM(Isnull(TotalBuildUpArea,0)) as TotalBuildUpArea, " & vbCrLf & _
                             " SUM(Isnull(ExistingFloorArea,0)) as ExistingFloorArea, " & vbCrLf & _
                             " Sum(Isnull(ProposedFloorArea,0)) as ProposedFloorArea, Sum(Isnull(GrossPlotAreaMini,0)) as GrossPlotAreaMini, " & vbCrLf & _
                             " SUM(Isnull(ProposalFloorArea,0)) as ProposalFloorArea  " & vbCrLf & _
                             " From vwApproveBillAreaSubmitted " & vbCrLf & _
                             " Where 1=1")
                If CaseType <> "ALL" Then
                    lsSQL.Append(" AND CaseType in(").Append(CaseType).Append(")")
                End If
                If msZone <> "ALL" Then
                    lsSQL.Append(" AND AreaCode in(").Append(msZone).Append(")")
                End If
                lsSQL.Append(GetDateRangeFilteration(pdtFromDate, pdtToDate, " BillDate", " AND ", " BETWEEN "))
                lsSQL.Append(" Group By LocationName, LocationShortName, AreaCode ")

                lsSQL.Append(" Union Select Zoneid, ZoneName as LocationName, WardName as LocationShortName, 0 as TotalFiles, 0 as Approved, 0 as TotalBuildUpArea, ")
                lsSQL.Append("0 as ExistingFloorArea, 0 as ProposedFloorArea, 0 as GrossPlotAreaMini, 0 as ProposalFloorArea From TempLocation ")
                lsSQL.Append("Where ZoneId Not In (Select Distinct AreaCode From vwApproveBillAreaSubmitted Where 1=1")
                lsSQL.Append(GetDateRangeFilteration(pdtFromDate, pdtToDate, " BillDate", " AND ", " BETWEEN "))
                If CaseType <> "ALL" Then
                    lsSQL.Append(" AND CaseType in(").Append(CaseType).Append(")")
                End If
                If msZone <> "ALL" Then
                    lsSQL.Append(" AND ZoneID in(").Append(msZone).Append(")")
                End If

                lsSQL.Append(" ) ")

                If Len(Trim(psSortOnColumn)) > 0 Then
                    lsSQL.Append(" order by ").Append(SqlSortColumn(psSortOnColumn))
                Else
                    lsSQL.Append(" order by LocationShortName ")
                End If

            End If

        Else

            ' The grand-total branch has no grouping and no zero rows. It does not use msZone or
            ' psSortOnColumn.
            If menBillType = enBillType.WithoutBill Then

                ' All aggregates wrap ISNULL inside SUM. When no rows match, SUM over an empty set
                ' returns NULL, so every column of the single row is NULL.
                lsSQL.Append(" Select   SUM(ToTRec) as TotalFiles,  SUM(Isnull(Approved,0)) as Approved, SUM(Isnull(TotalBuildUpArea,0)) as TotalBuildUpArea, " & vbCrLf & _
                             " SUM(Isnull(ExistingFloorArea,0)) as ExistingFloorArea, " & vbCrLf & _
                             " Sum(Isnull(ProposedFloorArea,0)) as ProposedFloorArea, Sum(Isnull(GrossPlotAreaMini,0)) as GrossPlotAreaMini, " & vbCrLf & _
                             " SUM(Isnull(ProposalFloorArea,0)) as ProposalFloorArea  " & vbCrLf & _
                             " From vwApproveBillArea " & vbCrLf & _
                             " Where 1=1")
                If CaseType <> "ALL" Then
                    lsSQL.Append(" AND CaseType in(").Append(CaseType).Append(")")
                End If
                lsSQL.Append(GetDateRangeFilteration(pdtFromDate, pdtToDate, " ApprovalDate", " AND ", " BETWEEN "))

            Else

                lsSQL.Append(" Select   SUM(ToTRec) as TotalFiles,  SUM(Isnull(Approved,0)) as Approved, SUM(Isnull(TotalBuildUpArea,0)) as TotalBuildUpArea, " & vbCrLf & _
                             " SUM(Isnull(ExistingFloorArea,0)) as ExistingFloorArea, " & vbCrLf & _
                             " Sum(Isnull(ProposedFloorArea,0)) as ProposedFloorArea, Sum(Isnull(GrossPlotAreaMini,0)) as GrossPlotAreaMini, " & vbCrLf & _
                             " SUM(Isnull(ProposalFloorArea,0)) as ProposalFloorArea  " & vbCrLf & _
                             " From vwApproveBillAreaSubmitted " & vbCrLf & _
                             " Where 1=1")
                If CaseType <> "ALL" Then
                    lsSQL.Append(" AND CaseType in(").Append(CaseType).Append(")")
                End If
                lsSQL.Append(GetDateRangeFilteration(pdtFromDate, pdtToDate, " BillDate", " AND ", " BETWEEN "))

            End If

        End If
        ' All four query shapes run through this one call. With no Try block here, database errors
        ' reach the caller.
        ldsList = GetData(lsSQL.ToString, "", Nothing, "TCDataSource")

        Return ldsList

    End Function
    ''' <summary>
    ''' Returns one row of totals from vw_DCRCellPendancy. ISNULL sits outside each SUM, so a range
    ''' with no rows gives zeros, not NULL. Errors are logged and Nothing is returned.
    ''' </summary>
    Public Function PMCDCRCellSummary(Optional ByVal pdtFromDate As DateTime = #01/01/1900#, Optional ByVal pdtToDate As DateTime = #01/01/1900#, Optional ByVal msQuery As String = "") As DataSet
        Dim lsSQL As String
        Dim ldsList As DataSet
        Try
            lsSQL = "Select Isnull(SUM(TotalInward),0) As TotalFiles, Isnull(SUM(TotalInProcess),0) As TotalInProcess, Isnull(SUM(TotalIRejected),0) As TotalIRejected," & _
                        "  ISnull(SUM(TotalApproved),0) as TotalApproved " & _
                    "FROM vw_DCRCellPendancy " & _
                    "Where 1=1 "

            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = #01/01/1900#
            End If

            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now
            End If

            ' A To date still at the 1900 sentinel becomes Now. A call with no arguments therefore
            ' covers everything from the sentinel date up to the current time.
            If pdtToDate = #01/01/1900# Then
                pdtToDate = Now
            End If

            ' Here msQuery is a WHERE predicate added with AND, not extra select columns as in the
            ' report methods above.
            If Trim(msQuery) <> "" Then
                lsSQL = lsSQL & " And " & msQuery
            End If
            ' The date range is applied to InwardDate.
            lsSQL = lsSQL & GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN ")
            ldsList = GetData(lsSQL.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "PMCDCRCellSummary", ex.Message)
        Finally
            ' Clearing lsSQL does not affect the returned DataSet, which is Nothing if the query
            ' failed.
            lsSQL = Nothing
        End Try
        Return ldsList
    End Function

    ''' <summary>
    ''' Lists proposals with one row per status-history entry. The history join is a left join, so a
    ''' proposal with no history appears once, with NULL history columns. -1 and empty strings mean
    ''' no filter for the matching argument.
    ''' </summary>
    Public Function RejectFilesHistory(Optional ByVal pdtFromDate As DateTime = #01/01/1900#, Optional ByVal pdtToDate As DateTime = #01/01/1900#, Optional ByVal miMsgTypId As Integer = -1, Optional ByVal miMsgSubTypId As Integer = -1, Optional ByVal msProposalStatus As String = "", Optional ByVal msDwgSubStatus As String = "", Optional ByVal msQuery As String = "") As DataSet
        Dim lsSQL As String
        Dim ldsList As DataSet
        Try
            ' The name parts are joined with + and no separator. Under SQL Server's default null
            ' handling, one NULL part makes the whole name NULL. RL1 and RL2 are inner joins, so a
            ' proposal is kept only if its location has a parent and a grandparent.
            lsSQL = "Select BP.ProposalId, BCPNO, TempNo, AutoDCRRunkey, ArchitectTypeName, DBO.getCaseType(BP.ProposalId) As CaseType, " & _
                    "(OwnerFName + OwnerMName + OwnerLName) as OwnerName, " & _
                    " (PahFName + PahMName + PahLName) as PahName, DBO.getPropertyAddress(BP.ProposalId) as Address," & _
                    " RL.LocationName as Area, BPH.DwgSubStatus, BPH.DwgRemarks, BPH.RejectionDate, Replace(P.Name,'$',' ') as OfficeName," & _
                    " BPH.DwgScrutinyDate, BPH.ProcessType, BPH.EventType, BPH.SubmissionCount, MsgCreateDt as InwardDate From BPPMC_TemplateProposals BP" & _
                    " Inner Join Message Msg On Msg.MsgId=BP.DocID Inner join Record$Location RL On RL.LocationID=BP.AreaCode" & _
                    " Inner Join Record$location RL1 On RL1.LOCATIONID =RL.ParentLocationId  " & _
                    " Inner Join Record$location RL2 On RL2.LOCATIONID =RL1.ParentLocationId " & _
                    " Inner Join BP_Proposal_Status BPS On BPS.ProposalID=BP.ProposalID" & _
                    " Left Outer Join BP_Proposal_StatusHistory BPH On BPH.ProposalId=BP.ProposalID" & _
                    " Left Outer Join Person P On P.PersonId=BPH.RejectedBy" & _
                    " Where 1=1 "

            If Trim(msQuery) <> "" Then
                lsSQL = lsSQL & " And " & msQuery
            End If

            ' The type and subtype ids are appended as plain numbers, and -1 leaves them out.
            If miMsgTypId <> -1 Then
                lsSQL = lsSQL & " And Msg.MsgTypId=" & miMsgTypId
            End If

            If miMsgSubTypId <> -1 Then
                lsSQL = lsSQL & " And Msg.MsgSubTypId=" & miMsgSubTypId
            End If

            ' msProposalStatus is a comma-separated list placed inside IN( ). It filters
            ' BP.ProposalStatus.
            If Trim(msProposalStatus) <> "" Then
                lsSQL = lsSQL & " And BP.ProposalStatus IN (" & msProposalStatus & ")"
            End If

            ' This filters the current status row in BPS, not the history rows, so every history
            ' row of a matching proposal is kept.
            If Trim(msDwgSubStatus) <> "" Then
                lsSQL = lsSQL & " And BPS.DwgSubStatus IN (" & msDwgSubStatus & ")"
            End If

            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = #01/01/1900#
            End If

            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now
            End If

            ' As in PMCDCRCellSummary, a sentinel To date becomes Now before the range on
            ' MsgCreateDt is built.
            If pdtToDate = #01/01/1900# Then
                pdtToDate = Now
            End If

            lsSQL = lsSQL & GetDateRangeFilteration(pdtFromDate, pdtToDate, "MsgCreateDt", " AND ", " BETWEEN ")
            ' The sort keeps each proposal's history together, ordered by submission count and
            ' then by event type.
            lsSQL = lsSQL & " Order By BP.ProposalID, SubmissionCount, EventType "

            ldsList = GetData(lsSQL.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "PMCDCRCellSummary", ex.Message)
        Finally
            lsSQL = Nothing
        End Try
        Return ldsList
    End Function

    ''' <summary>
    ''' Groups vw_MouzaWiseSummaryReport by PersonId, LocationName and LocationId, with a
    ''' DocReceiveDate range that is always added. Callers supply their own aggregate columns and
    ''' extra conditions. Errors are logged and Nothing is returned.
    ''' </summary>
    Public Function GetMouzawiseSummary(Optional ByVal pdtFromDate As DateTime = #1/1/2004#, Optional ByVal pdtToDate As DateTime = #01/01/1900#, Optional ByVal psSelectQuery As String = "", Optional ByVal psWhereQuery As String = "") As DataSet
        Dim lsSQL As String
        Dim ldsList As DataSet
        Try
            lsSQL = " select PersonId, LocationName, LocationId "
            If Trim(psSelectQuery) <> "" Then
                ' psSelectQuery follows a comma. Because of the fixed GROUP BY, each extra column
                ' must be an aggregate or one of the three grouped columns, or SQL rejects the
                ' query.
                lsSQL = lsSQL & "," & psSelectQuery
            End If
            lsSQL = lsSQL & " From vw_MouzaWiseSummaryReport Where 1=1 "
            lsSQL = lsSQL & GetDateRangeFilteration(pdtFromDate, pdtToDate, "DocReceiveDate", " AND ", " BETWEEN ")
            ' psWhereQuery comes after the date fragment. Since both are joined with AND, their
            ' order does not change the result.
            If Trim(psWhereQuery) <> "" Then
                lsSQL = lsSQL & " And " & psWhereQuery
            End If
            ' The grouping and sort are fixed, so the rows come out per person and then by
            ' location name.
            lsSQL = lsSQL & " Group BY PersonId, LocationName, LocationId "
            lsSQL = lsSQL & " Order By PersonId, LocationName "
            ldsList = GetData(lsSQL.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetMouzawiseSummary", ex.Message)
        Finally
            lsSQL = Nothing
        End Try

        Return ldsList
    End Function

End Class
