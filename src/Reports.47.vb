Option Explicit On

Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
Imports System.Text

Partial Public Class Reports

    ''' <summary>
    ''' Builds one row per proposal with drawing sub-status 5 and returns it as a DataSet read from
    ''' the "TCDataSource" connection. Each row carries the officer now holding the file and several
    ''' day counts worked out by database functions. If anything throws, the message goes to
    ''' ErrorLog and the function returns Nothing, because its return value is never assigned.
    ''' </summary>
    Public Function GetTotalPendingFiles(Optional ByVal pdtFromDate As DateTime = #1/1/1900#, Optional ByVal pdtToDate As DateTime = #1/1/1900#) As DataSet
        Dim lsSql As String
        Try
            ' The CASE on BCPNo picks the first non-empty identifier. For example, BCPNo = '' and
            ' TEMPNO = 'T12' gives 'T12', and if both are '' it falls back to AutoDCRRunKey. For
            ' the owner name, three empty parts join to two spaces. SQL Server ignores trailing
            ' blanks when comparing, so that still equals '' and APPLICANTNAME is used. REL is the
            ' area location, REL1 its parent and REL2 the grandparent, which is reported as
            ' ZoneName. The FlowID subquery keeps only the highest FlowID per message, so each
            ' proposal is joined to its latest flow target only. CountTotalWorkingDays is called
            ' four times, differing only in its second argument.
            lsSql = "SELECT  MFT.TargetPostId, PROP.ProposalID, PROP.DOCID,CASE BCPNo WHEN '' THEN " & _
                   "Case TEMPNO When '' Then AutoDCRRunKey Else TEMPNO End ELSE BCPNO END AS BCPNO, " & _
                   "convert(varchar(50),INWARDDATE,103) as INWARDDATE,convert(varchar(50),DocReceiveDate,103) as DocReceiveDate, " & _
                   "DBO.GetProposalType(PROP.ProposalId) as ProposalType,dbo.GetCaseType(PROP.ProposalId) as CaseType, " & _
                   "DBO.GetProposalStatus(PROP.ProposalId) as ProposalStatus, " & _
                   "REL.LOCATIONNAME,AREACODE,REL2.LOCATIONNAME as ZoneName, REL.LOCATIONSHORTNAME, " & _
                   "ARCHITECTTYPENAME,dbo.getPropertyAddress(PROP.ProposalID) as PropertyAddress, CASE (OWNERFNAME +' '+ OWNERMNAME +' '+ OWNERLNAME) WHEN '' THEN APPLICANTNAME ELSE (OWNERFNAME +' '+ OWNERMNAME +' '+ OWNERLNAME) END as OWNERNAME , " & _
                   "PLOTAREA,Replace(P.Name,'$',' ') as OfficerName,PROP.OwnerAddrress, Dsg.DesignationName, Dsg.DesignationId," & _
                   "PROP.ReservationID as ResubCount,DBO.GetDCRCellOfficerName(PROP.ProposalID) as DCRCellOfficerName, " & _
                   "PROP.CaseType as CaseTypeId, " & _
                   "DBO.CountTotalWorkingDays(Msg.MsgId,8, BPS.DocReceiveDate) as SWDays, " & _
                   "DBO.CountTotalWorkingDays(Msg.MsgId,1, BPS.DocReceiveDate) as JEDays, " & _
                   "DBO.CountTotalWorkingDays(Msg.MsgId,3, BPS.DocReceiveDate) as DEDays, " & _
                   "DBO.CountTotalWorkingDays(Msg.MsgId,4, BPS.DocReceiveDate) as EEDays, " & _
                   "DBO.GetPendingFiles(Msg.MsgId,BPS.DocReceiveDate) as TotalPendingDays, " & _
                   "DBO.GetCurrentDEName(PROP.AreaCode) as CurrentDEName " & _
                   "From BPPMC_TEMPLATEPROPOSALS PROP " & _
                   "Inner Join Message MSG ON PROP.DOCID = MSG.MSGID " & _
                   "Inner Join Record$location REL  On PROP.AREACODE = REL.LOCATIONID " & _
                   "Inner Join Record$location REL1 On REL1.LOCATIONID =REL.ParentLocationId " & _
                   "Inner Join Record$location REL2 On REL2.LOCATIONID =REL1.ParentLocationId " & _
                   "Inner Join Message_Flow_Target MFT on MSG.MSGID=MFT.MSGID " & _
                   "Inner Join Person P on P.PersonID=MFT.TargetID " & _
                   "Inner Join Designation Dsg On Dsg.DesignationID=P.DesignID " & _
                   "Inner Join BP_Proposal_Status BPS On BPS.ProposalId=PROP.ProposalId " & _
                   "Where MFT.FLOWID IN ( select Top 1 (FlowID) From Message_Flow_Target MT " & _
                   "Where MT.MSGID=msg.MSGID Order By FlowID DESC) And Msg.MsgTypId =3 And Msg.MsgSubTypId =0  " & _
                   "And PROP.ProposalStatus IN (1) And BPS.DwgSubStatus=5 " & _
                   " And P.DesignID Not IN (8) And TargetPostId>0 And YEAR(DocReceiveDate) >1900 "
            ' From here the date arguments are normalised. A To date still equal to the #1/1/1900#
            ' default is replaced by Now, so leaving it out means "up to the present".
            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = #1/1/1900#
            End If
            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now
            End If
            If pdtToDate = #1/1/1900# Then
                pdtToDate = Now
            End If
            ' The fragment from GetDateRangeFilteration is appended after the fixed WHERE
            ' conditions, and " AND " is passed as its joining keyword. It must come before ORDER
            ' BY, so the order of these appends matters.
            lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "DocReceiveDate", " AND ", " BETWEEN ")
            ' Rows are sorted by zone name, then by pending days with the largest first. The
            ' pending-days function is repeated here instead of using its alias.
            lsSql = lsSql & " Order By REL2.LOCATIONNAME, DBO.GetPendingFiles(Msg.MsgId,BPS.DocReceiveDate) DESC "
            GetTotalPendingFiles = GetData(lsSql.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetTotalPendingFiles", ex.Message)
        Finally
            ' Clears the local string. The function result has already been assigned, or was left
            ' as Nothing by the Catch.
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns per-officer, per-case-type pendency totals from vw_CaseWiseOfficerPendency, joined
    ''' to Designation for the title. Inward, below-30-day and above-30-day counts are summed over
    ''' the view rows that fall in the date range.
    ''' </summary>
    Public Function GetCaseWiseOfficerPendency(Optional ByVal pdtFromDate As DateTime = #1/1/1900#, Optional ByVal pdtToDate As DateTime = #1/1/1900#) As DataSet
        Dim lsSql As String
        Try
            ' "Where 1=1" lets the date filter fragment be appended with a leading " AND " without
            ' any check for whether other conditions exist.
            lsSql = "Select DesignId,Dsg.DesignationName,Name,PostId, CaseType,CaseTypeId,DCRCellOfficerName, SUM(TotalInward) as TotalInward," & _
                   " SUM(Below30Days) as Below30Days, SUM(Above30Days) as Above30Days From vw_CaseWiseOfficerPendency OP " & _
                   "Inner Join Designation Dsg On OP.DesignId=Dsg.DesignationID  " & _
                   "Where 1=1 "

            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = #1/1/1900#
            End If
            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now
            End If
            If pdtToDate = #1/1/1900# Then
                pdtToDate = Now
            End If
            ' Filters on DocReceiveDate. Placing it ahead of GROUP BY means only rows inside the
            ' range feed the sums.
            lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "DocReceiveDate", " AND ", " BETWEEN ")
            ' Each non-aggregated column in the SELECT is listed here, so every distinct officer,
            ' post and case-type combination becomes one row. Sorting by DesignId and then Name
            ' keeps each officer's case types together.
            lsSql = lsSql & " Group By DesignId, Name,PostId, DesignationName, CaseType,CaseTypeId, DCRCellOfficerName " & _
                            " Order By DesignId, Name , CaseTypeId ASC "
            GetCaseWiseOfficerPendency = GetData(lsSql.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetCaseWiseOfficerPendency", ex.Message)
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns a single row of totals from vw_SummeryReport: inward, in-process, rejected and
    ''' approved. Unlike the methods above, it has no Finally block, and on error it logs and
    ''' returns Nothing.
    ''' </summary>
    Public Function GetCorporationFilesSummary(Optional ByVal pdtFromDate As DateTime = #1/1/2004#, Optional ByVal pdtToDate As DateTime = #1/1/1900#, Optional ByVal sCaseType As String = "") As DataSet
        Dim lsSql As String
        Try
            lsSql = "Select Sum(TotalInward) as TotalInward, SUM(TotalInProcess) as TotalInProcess," & _
                    "SUM(TotalRejected) as TotalRejected,SUM(TotalApproved) as TotalApproved From vw_SummeryReport Where 1=1 "

            ' A non-blank sCaseType restricts rows on IsCornerPlot. Whatever RequireNumberList
            ' returns is placed inside the IN (...) list, so several comma-separated values can
            ' match. A blank value adds no condition.
            If Not Trim(sCaseType) = "" Then
                lsSql = lsSql & " And IsCornerPlot IN (" & RequireNumberList(sCaseType, "sCaseType") & ")"
            End If
            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = #1/1/1900#
            End If
            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now
            End If
            If pdtToDate = #1/1/1900# Then
                pdtToDate = Now
            End If
            ' The range here is applied to StartDate, not DocReceiveDate, so these totals count
            ' files by their start date.
            lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "StartDate", " AND ", " BETWEEN ")
            GetCorporationFilesSummary = GetData(lsSql.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetCorporationFilesSummary", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like GetCorporationFilesSummary but reads vw_DCRCellSummeryReport and sums nine stage
    ''' counters into one row. The same IsCornerPlot and StartDate filters apply.
    ''' </summary>
    Public Function GetDCRFilesSummary(Optional ByVal pdtFromDate As DateTime = #1/1/2004#, Optional ByVal pdtToDate As DateTime = #1/1/1900#, Optional ByVal sCaseType As String = "") As DataSet
        Dim lsSql As String
        Try
            lsSql = "Select Sum(TotalInward) as TotalInward, SUM(TotConversionPending) as TotConversionPending," & _
                    " SUM(TotSecrutinyPending) as TotSecrutinyPending,SUM(TotPassInRule) as TotPassInRule," & _
                    " SUM(TotPrintingPending) as TotPrintingPending, SUM(TotFailedInRules) as TotFailedInRules," & _
                    " SUM(TotSecrutinyCanNotDone) as TotSecrutinyCanNotDone,SUM(TotScrutinyDone) as TotScrutinyDone," & _
                    " SUM(TotPrintingDone) as TotPrintingDone From vw_DCRCellSummeryReport Where 1=1 "

            ' A blank sCaseType leaves IsCornerPlot unfiltered. Otherwise the value passed through
            ' RequireNumberList forms the IN list.
            If Not Trim(sCaseType) = "" Then
                lsSql = lsSql & " And IsCornerPlot IN (" & RequireNumberList(sCaseType, "sCaseType") & ")"
            End If
            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = #1/1/1900#
            End If
            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now
            End If
            If pdtToDate = #1/1/1900# Then
                pdtToDate = Now
            End If
            lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "StartDate", " AND ", " BETWEEN ")
            GetDCRFilesSummary = GetData(lsSql.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetDCRFilesSummary", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Gives one row per location, with pending counts per role column and a Total column. It reads
    ''' from the "DataSource" connection, while the other queries in this file use "TCDataSource".
    ''' </summary>
    Public Function GetOfficerPendingProposals(Optional ByVal pdtFromDate As DateTime = #1/1/2004#, Optional ByVal pdtToDate As DateTime = #1/1/1900#, Optional ByVal sCaseType As String = "") As DataSet
        Dim sSQL As New StringBuilder
        Try
            sSQL.Append(" SELECT  LocationName, CreatedOfficeId , sum(InwardClerk) as InwardClerk , ")
            sSQL.Append(" sum(DE) as DE , sum(JE) as JE ,sum(AE) as AE ,sum(CE) as CE ,sum(COMM) as COMM , ")
            ' Total is the sum of the six role sums. For example, sums of 2, 3, 0, 1, 0 and 0 give
            ' a Total of 6. Any role column added to the SELECT must also be added here for Total
            ' to include it.
            sSQL.Append(" (sum(InwardClerk) + sum(DE) + sum(JE) + sum(AE) + sum(CE) + sum(COMM)) as Total ")
            sSQL.Append(" FROM VW_OfficerPendingProposals where 1=1 ")
            If Not Trim(sCaseType) = "" Then
                ' StringBuilder.Append returns the builder, so the three chained calls write the
                ' condition, the list text and the closing bracket in order.
                sSQL.Append(" And IsCornerPlot In (").Append(RequireNumberList(sCaseType, "sCaseType")).Append(")")
            End If
            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = #1/1/1900#
            End If
            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now
            End If
            If pdtToDate = #1/1/1900# Then
                pdtToDate = Now
            End If
            ' The column is passed as " StartDate" with a leading space, so the space reaches
            ' whatever GetDateRangeFilteration builds.
            sSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, " StartDate", " AND ", " BETWEEN "))
            ' Groups by the two non-aggregated columns only, which gives one row per location and
            ' office id.
            sSQL.Append(" GROUP BY LocationName, CreatedOfficeId ORDER BY LocationName ")
            GetOfficerPendingProposals = GetData(sSQL.ToString, "", Nothing, "DataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetOfficerPendingProposals", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds a detailed file list from B_ProjectDetails and its related tables. Each optional
    ''' filter is added only when its argument differs from its sentinel, which is "ALL" or "-1".
    ''' The sort column and direction come from the caller.
    ''' </summary>
    Public Function GetFileInwardDetails(Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psSortOnColumn As String = " StartDate ", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING, Optional ByVal psCaseType As String = "ALL", Optional ByVal psCreatedOfficeId As String = "-1", Optional ByVal psStatus As String = "ALL", Optional ByVal psDwgSubStatus As String = "ALL", Optional ByVal psDocSubStatus As String = "ALL", Optional ByVal psSiteSubStatus As String = "ALL", Optional ByVal piCurrentDesig As String = "-1", Optional ByVal psMsgState As String = "ALL", Optional ByVal psArcID As String = "ALL", Optional ByVal menDateBetween As enFiterDateType = enFiterDateType.Consultant_submitted, Optional ByVal menFilterBy As enFiterType = enFiterType.SubDivisionLayoutDate, Optional ByVal blWithPayment As Boolean = False) As DataSet
        Dim sSQL As New StringBuilder
        Try
            ' DISTINCT removes duplicate rows that the joins can produce, for example several
            ' colony plot rows per proposal. The latest-FlowID subquery limits each message to its
            ' current target. Ward is looked up per row with a scalar subquery on CreatedOfficeId.
            sSQL.Append(" select Distinct BP.ProposalID,Msg.MsgSubTypID,BP.DocID,msg.MsgCreateDt,MFT.TargetID,MFT.FlowID,BP.CreatedOfficeId,    
 BP.OwnerName,Replace(P1.Name,'$',' ') as ArchitectTypeName,P.Name as OfficerName,Dsg.DesignationName,Dsg.DesignationID,BP.TempNO,  
 BP.FileNo, Msg.StartDate, BP.CaseTrack, BP.ApprovedOn, BPS.DocReceiveDate, Msg.State as ProposalStatus, 
 case Msg.State when 1 then 'In Process' when 2 then 'Rejected' when 3 then 'Approved' end as Status,   
 MFT.SentDate,MD.Remarks,P.PostID,   
 (select LocationName from Record$Location where LocationId=BP.CreatedOfficeId) as Ward,  
 BPS.DwgSubStatus as DwgSubStatus , isnull(BPS.DwgRemark,'') as DwgRemark, isnull(IsCornerPlot,0) as IsCornerPlot, 
 MD.IsCheckedOut as PreFormat, BPS.DocReceiveDate as DocReceiveDate 
 From B_ProjectDetails BP 
 Inner Join Message Msg on msg.MSGID=BP.DOCID 
 Inner Join Message_Flow_Target MFT on MSG.MSGID=MFT.MSGID  
 Inner Join Message$Document MD  on MD.DOCID=MSG.MSGID  
 Inner Join Person P on P.PersonID=MFT.TargetID  
 Inner Join Designation Dsg On Dsg.DesignationID=P.DesignID  
 Inner Join Person P1 On P1.PersonId=BP.ApplicantId 
 Inner Join B_Colony_Plots CP on CP.ProposalId=BP.ProposalId  
 Inner Join BP_Proposal_Status BPS On BP.ProposalID=BPS.ProposalID  
 Where MFT.FLOWID IN  
 (select Top 1 (FlowID) From Message_Flow_Target MT Where MT.MSGID=msg.MSGID Order By FlowID DESC)  ")
            ' When blWithPayment is True, only proposals that have a challan row with ChallanType
            ' 1 and PaymentStatus 0 are kept.
            If blWithPayment = True Then
                sSQL.Append("And BP.ProposalId IN (Select PC.ProposalId From B_ProposalChallans PC Where PC.ProposalId=BP.ProposalId 
And ChallanType=1 And PaymentStatus=0) ")
            End If

            ' Only the To date is normalised here: the #1/1/1900# default becomes Now. The From
            ' date is used as given.
            If pdtToDate = #1/1/1900# Then
                pdtToDate = Now
            End If
            ' Case type and office id are compared with "=", so unlike the IN filters below, they
            ' accept only a single value.
            If Not psCaseType = "ALL" Then
                sSQL.Append(" AND BP.CaseType = ").Append(RequireNumberList(psCaseType, "psCaseType"))
            End If
            If Not psCreatedOfficeId = "-1" Then
                sSQL.Append(" AND BP.CreatedOfficeId = ").Append(RequireNumberList(psCreatedOfficeId, "psCreatedOfficeId"))
            End If
            ' The status and ID filters below use IN (...). A comma-separated list from the caller
            ' matches any of its values.
            If Not psDwgSubStatus = "ALL" Then
                sSQL.Append(" And BPS.DwgSubStatus in(").Append(RequireNumberList(psDwgSubStatus, "psDwgSubStatus")).Append(")")
            End If
            If Not psDocSubStatus = "ALL" Then
                sSQL.Append(" And BPS.DocSubStatus in(").Append(RequireNumberList(psDocSubStatus, "psDocSubStatus")).Append(")")
            End If
            If Not psSiteSubStatus = "ALL" Then
                sSQL.Append(" And BPS.SiteSubStatus in(").Append(RequireNumberList(psSiteSubStatus, "psSiteSubStatus")).Append(")")
            End If
            If Not piCurrentDesig = "-1" Then
                sSQL.Append(" AND Msg.CurrentDesignationId in( ").Append(RequireNumberList(piCurrentDesig, "piCurrentDesig")).Append(")")
            End If
            If Not psMsgState = "ALL" Then
                sSQL.Append(" AND Msg.state  in (").Append(RequireNumberList(psMsgState, "psMsgState")).Append(")")
            End If
            If Not psArcID = "ALL" Then
                sSQL.Append(" AND BP.ApplicantId  in (").Append(RequireNumberList(psArcID, "psArcID")).Append(")")
            End If
            ' The date column depends only on menDateBetween. Consultant_submitted filters
            ' Msg.StartDate, and Document_receive_in_corporation filters BPS.DocReceiveDate. Any
            ' other value adds no date condition at all.
            If menFilterBy = enFiterType.SubDivisionLayoutDate Then
                If menDateBetween = enFiterDateType.Consultant_submitted Then
                    sSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "Msg.StartDate", " AND ", " BETWEEN "))
                ElseIf menDateBetween = enFiterDateType.Document_receive_in_corporation Then
                    sSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "BPS.DocReceiveDate", " AND ", " BETWEEN "))
                End If
            Else
                If menDateBetween = enFiterDateType.Consultant_submitted Then
                    sSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "Msg.StartDate", " AND ", " BETWEEN "))
                ElseIf menDateBetween = enFiterDateType.Document_receive_in_corporation Then
                    sSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "BPS.DocReceiveDate", " AND ", " BETWEEN "))
                End If
            End If
            ' The caller's column name goes through SqlSortColumn before it is placed after ORDER
            ' BY. DESC is added for any SortBy value other than ASCENDING.
            sSQL.Append(" Order by ").Append(SqlSortColumn(psSortOnColumn))
            If SortBy <> SortOrd.ASCENDING Then
                sSQL.Append(" DESC ")
            End If
            GetFileInwardDetails = GetData(sSQL.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetFileInwardDetails", ex.Message)
        Finally
            sSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns files from VW_Senioritylist received in the date range, oldest first by
    ''' DocReceiveDate.
    ''' </summary>
    Public Function GetFileReceiveDetails(Optional ByVal pdtFromDate As DateTime = #1/1/2004#, Optional ByVal pdtToDate As DateTime = #1/1/1900#) As DataSet
        Dim sSQL As New StringBuilder
        Try
            sSQL.Append(" Select ProposalId, FileNo, TempNo, DocReceiveDate, CaseType, OfficerName, DesignationName,CurrentLocation  ")
            sSQL.Append(" FROM VW_Senioritylist  ")
            sSQL.Append(" WHERE 1=1")
            ' The default To date becomes Now. The From date defaults to #1/1/2004# through the
            ' parameter itself.
            If pdtToDate = #1/1/1900# Then
                pdtToDate = Now
            End If
            sSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "DocReceiveDate", " AND ", " BETWEEN "))
            sSQL.Append(" Order by DocReceiveDate ")
            GetFileReceiveDetails = GetData(sSQL.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetFileReceiveDetails", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns per-console totals by status, plus TotalFiles as the sum of the five status columns.
    ''' TotalInward is summed separately and is not part of TotalFiles.
    ''' </summary>
    Public Function GetConsoleWiseList(Optional ByVal pdtFromDate As DateTime = #1/1/2004#, Optional ByVal pdtToDate As DateTime = #1/1/1900#) As DataSet
        Dim sSQL As New StringBuilder
        Try
            sSQL.Append(" Select ConsoleName, POSTID, DesignID, Sum(TotalInward) as TotalInward , SUM(HardCopyNotReceived) as HardCopyNotReceived, ")
            sSQL.Append(" SUM(InProcess) as InProcess, SUM(Rejected) as Rejected, SUM(Approved) as Approved, SUM(FinalApproved) as FinalApproved, ")
            sSQL.Append(" (SUM(HardCopyNotReceived) + SUM(InProcess) + SUM(Rejected) + SUM(Approved) + SUM(FinalApproved)) as TotalFiles   ")
            sSQL.Append(" From vw_ConsoleWiseDetail  ")
            sSQL.Append(" WHERE 1=1")
            If pdtToDate = #1/1/1900# Then
                pdtToDate = Now
            End If
            ' These bounds are built directly instead of through GetDateRangeFilteration. The From
            ' bound is the start of its day and the To bound is 23:59:59 of its day, so passing
            ' the same date for both still covers that whole day. Both are formatted month-first
            ' and wrapped by GetQuote.
            sSQL.Append(" And MsgCreateDt >=").Append(GetQuote(pdtFromDate.ToString("MM-dd-yyyy 00:00:00.000"), False))
            sSQL.Append(" And MsgCreateDt <=").Append(GetQuote(pdtToDate.ToString("MM-dd-yyyy 23:59:59.000"), False))
            ' Groups by console, post and designation, then sorts by DesignID so consoles of the
            ' same designation appear together.
            sSQL.Append(" Group By ConsoleName, DesignID, POSTID  Order By DesignID, ConsoleName ")
            GetConsoleWiseList = GetData(sSQL.ToString(), "", Nothing, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetConsoleWiseList", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns TDR area and sector totals per location, with no date or other filter.
    ''' </summary>
    Public Function GetTDRSummary() As DataSet
        Dim lsSql As New StringBuilder
        Try
            ' Each sector column treats NULL as 0 before summing and takes the absolute value of
            ' the sum. A location with sector values -5 and 2 therefore reports 3. TotalArea is
            ' summed as stored, without ISNULL or ABS.
            lsSql.Append(" Select LocationName,LocationShortName, SUM(TrArea) as TotalArea, abs(SUM(Isnull(Sector1,0))) as Sector1,  ")
            lsSql.Append(" abs(SUM(Isnull(Sector2,0))) as Sector2, abs(SUM(Isnull(Sector2C,0))) as Sector2C, abs(SUM(Isnull(Sector2P,0))) as Sector2P,")
            lsSql.Append("abs(SUM(Isnull(Sector3,0))) as Sector3, abs(SUM(Isnull(Sector4,0))) as Sector4, ")
            lsSql.Append(" abs(SUM(Isnull(Sector5,0))) as Sector5, abs(SUM(Isnull(Sector6,0))) as Sector6,")
            lsSql.Append("abs(SUM(Isnull(Sector7,0))) as Sector7, abs(SUM(Isnull(Sector8,0))) as Sector8,   ")
            lsSql.Append(" abs(SUM(Isnull(Sector9,0))) as Sector9, abs(SUM(Isnull(Sector10,0))) as Sector10, ")
            lsSql.Append(" abs(SUM(Isnull(Sector11,0))) as Sector11 From  vw_TDRSummary ")
            ' Groups by location name and short name, so one row is produced per location pair,
            ' ordered by short name.
            lsSql.Append(" Group By LocationName,LocationShortName  ").Append("Order By LocationShortName ")
            GetTDRSummary = GetData(lsSql.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetTDRSummary", ex.Message)
        End Try
    End Function
End Class
