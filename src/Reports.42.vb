Imports System.Text
Imports RALNETEC.DataAccess

Partial Public Class Reports

    ''' <summary>
    ''' following method returns detail of feee colletion
    ''' </summary>
    ''' <param name="pdtFromDate">date from which the applications are to be restricted</param>
    ''' <param name="pdtToDate">date from which the applications are to be restricted</param>
    ''' <param name="msBudgetID">head of the fee</param>
    ''' <param name="iPaymentStatus">wetheer amount is actually paid or not</param>
    ''' <param name="menBudgetHeadType">by using which budgethead paarent-child relation is calculated</param>
    ''' <param name="piProposalId">ProposalId for which fees are paid</param>
    ''' <returns>Collection of applications and fees paid by each of them</returns>
    ''' <remarks></remarks>
    Public Function GetFeeCollection(Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal msBudgetID As String = "All", Optional ByVal iPaymentStatus As ChallanPaymentStatus = ChallanPaymentStatus.ALL, Optional ByVal msFilterOn As DateType = DateType.PaymentDate, Optional ByVal menBudgetHeadType As BudgetHeadType = BudgetHeadType.WithChild, Optional ByVal piProposalId As Integer = 0, Optional ByVal psChallanType As String = "", Optional ByVal psDeptType As String = "", Optional ByVal psChallanId_Not_IN As String = "") As DataSet
        ' The query text is built up step by step in this local and then run once through
        ' clsDataAccessFunctions.GetData against the "TCDataSource" connection.
        Dim lsSql As String
        Try
            ' The challan heads are the driving rows, so each row is one budget head on one
            ' challan. Only heads with AmountbyAuthority above zero are kept. The receipt and
            ' project joins are outer joins, so challans without a receipt or project still
            ' appear. The "Where 1=1" lets every later filter start with AND.
            lsSql = " SELECT  A.ID,A.Description, A.BudgetHead, AmountbyAuthority, " & _
                    "BT.ChallanNo, BT.Area as ChallanArea,   CB.Area, BT.PaymentStatus, BT.ChallanId, BT.ChallanDate, BT.ChallanStatus" & _
                    " From B_ProposalChallanHeads CB  Inner Join B_MstBudgetHeads A ON A.Id=CB.BudgetId  Inner Join B_ProposalChallans BT " & _
                    "ON CB.ChallanId=BT.ChallanId  Left Outer Join B_ProposalChallanReceipt RT On RT.ChallanId=BT.ChallanId " & _
                    "Left Outer Join B_ProjectDetails as Prop On Prop.ProposalID = BT.ProposalID " & _
                    " Where 1=1 " & _
                    " And AmountbyAuthority > 0 "
            ' This excludes the given challan ids. The text goes through SqlIdList before being
            ' placed inside NOT IN (...). A blank or all-space value adds no clause.
            If Trim(psChallanId_Not_IN) <> "" Then lsSql = lsSql & " AND BT.ChallanId Not IN (" & SqlIdList(psChallanId_Not_IN) & ")"
            ' Concatenating the enum puts its numeric value into the SQL. ChallanPaymentStatus.ALL
            ' is the only value that leaves payment status unfiltered.
            If iPaymentStatus <> ChallanPaymentStatus.ALL Then lsSql = lsSql & " AND PaymentStatus  = " & iPaymentStatus
            ' "All" is the only budget id value that skips this filter, and the comparison is
            ' case-sensitive. Any other text, including an empty string, is passed through
            ' SqlIdList into an IN list on A.ID.
            If msBudgetID <> "All" Then lsSql = lsSql & " And A.ID In (" & SqlIdList(msBudgetID) & ")"
            ' Prop comes from a left outer join, but this test is in the WHERE clause. With a
            ' positive proposal id, challans that have no matching project row drop out. Zero or a
            ' negative value skips the filter.
            If piProposalId > 0 Then lsSql = lsSql & " And Prop.ProposalID=" & piProposalId
            If Trim(psChallanType) <> "" Then lsSql = lsSql & " And BT.ChallanType IN (" & SqlIdList(psChallanType) & ")"
            ' Department type accepts either a comma-separated list or a single value, and each
            ' form produces a different clause.
            If Trim(psDeptType) <> "" Then
                ' A comma anywhere in the text sends it down the list path, even when it holds
                ' only one real item.
                If InStr(1, psDeptType, ",") > 0 Then
                    ' The list form is rewritten by GetComma, and its result is placed unchanged
                    ' inside the IN (...) clause.
                    psDeptType = GetComma(psDeptType)
                    lsSql = lsSql & " And BT.DeptType IN (" & psDeptType & ")"
                Else
                    ' A single value is quoted with any embedded single quotes doubled. For
                    ' example, AB'C becomes 'AB''C', so the literal stays closed.
                    lsSql = lsSql & " And BT.DeptType ='" & Replace(psDeptType, "'", "''") & "'"
                End If
            End If

            ' #1/1/1900# is the default for pdtToDate and is never used as a real end date. If the
            ' caller leaves it, the range runs up to the current moment. This must happen before
            ' the date filter below is built.
            If pdtToDate = #1/1/1900# Then pdtToDate = Now

            ' msFilterOn chooses which date column the From/To range applies to. Each case passes
            ' a different column name to the same range builder. A DateType not listed here adds
            ' no date condition.
            Select Case msFilterOn
                Case DateType.ApprovalDate
                    lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovedDate", " AND ", " BETWEEN ")
                Case DateType.ReceivedDate
                    lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN ")
                Case DateType.SanctionDate
                    lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "SanctionDate", " AND ", " BETWEEN ")
                Case DateType.ChallanDate
                    lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ")
                Case DateType.PaymentDate
                    lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "PaymentDate", " AND ", " BETWEEN ")
            End Select

            ' The ascending sort on ChallanId keeps all head rows of one challan next to each
            ' other in the result.
            lsSql = lsSql & "  order by BT.ChallanId ASC"

            ' The assignment sets the function's return value. If anything above throws, this line
            ' is skipped and the function returns Nothing.
            GetFeeCollection = clsDataAccessFunctions.GetData(lsSql.ToString(), "", Nothing, "TCDataSource")
        Catch Ex As Exception
            ' A failure is only written to the error log with the exception message. The exception
            ' is not rethrown, so callers must check for a Nothing result.
            clsFunctions.ErrorLog(Today, "SeBPAMS.Reports", "Reports", "GetFeeCollection", Ex.Message)
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Retur dataset of file movements
    ''' </summary>
    ''' <param name="pdtFromDate">date from which the applications are to be restricted</param>
    ''' <param name="pdtToDate">date from which the applications are to be restricted</param>
    ''' <param name="psDateFilter">use to select data from table</param>
    ''' <returns>Counts of files received and dispatched by location</returns>
    ''' <remarks></remarks>
    Public Function GetFilesReceivedVsDispatched(Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psDateFilter As String = "DocReceiveDate") As DataSet
        ' A StringBuilder is used here, and each filter is appended to it in place.
        Dim lsSql As New StringBuilder
        Try
            ' The view already holds the received and dispatched counts per bucket (24, 30 and 60
            ' days; BO, CE and Comm). This query only sums them per location.
            lsSql.Append(" SELECT  " & vbCrLf & _
                         " LocationName, " & vbCrLf & _
                         " SUM(TweentyFourdays_ReceivedBO) as TweentyFourdays_ReceivedBO, " & vbCrLf & _
                         " SUM(TweentyFourdays_ReceivedCE) as TweentyFourdays_ReceivedCE,sum(TweentyFourdays_ReceivedComm) as TweentyFourdays_ReceivedComm, " & vbCrLf & _
                         " SUM(Thirtydays_ReceivedBO) as Thirtydays_ReceivedBO,SUM(Thirtydays_ReceivedCE) as Thirtydays_ReceivedCE ," & vbCrLf & _
                         " SUM(Thirtydays_ReceivedComm) as Thirtydays_ReceivedComm,SUM(Sixtydays_ReceivedBO) as Sixtydays_ReceivedBO, " & vbCrLf & _
                         " SUM(Sixtydays_ReceivedCE) as Sixtydays_ReceivedCE,SUM(Sixtydays_ReceivedComm) as Sixtydays_ReceivedComm, " & vbCrLf & _
                         " SUM(TweentyFourdays_DispatchedBO) as TweentyFourdays_DispatchedBO,SUM(TweentyFourdays_DispatchedCE) as TweentyFourdays_DispatchedCE, " & vbCrLf & _
                         " SUM(TweentyFourdays_DispatchedComm) as TweentyFourdays_DispatchedComm,SUM(Thirtydays_DispatchedBO) as Thirtydays_DispatchedBO, " & vbCrLf & _
                         " SUM(Thirtydays_DispatchedCE) as Thirtydays_DispatchedCE,SUM(Thirtydays_DispatchedComm) as Thirtydays_DispatchedComm ," & vbCrLf & _
                         " SUM(Sixtydays_DispatchedBO) as Sixtydays_DispatchedBO,SUM(Sixtydays_DispatchedCE) as Sixtydays_DispatchedCE ," & vbCrLf & _
                         " SUM(Sixtydays_DispatchedComm) as Sixtydays_DispatchedComm " & vbCrLf & _
                         " FROM  vw_ReceiveVsDispatched where 1=1 ")

            ' The #1/1/1900# default end date is replaced with Now, so omitting the end date means
            ' "up to now".
            If pdtToDate = #1/1/1900# Then pdtToDate = Now
            ' Both dates are formatted with the invariant culture as yyyyMMdd HH:mm:ss. For
            ' example, 5 March 2004 at midnight becomes 20040305 00:00:00, so the server's
            ' regional settings do not change the text.
            Dim lsFromDate As String = pdtFromDate.ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)
            Dim lsToDate As String = pdtToDate.ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)
            ' A row qualifies if either its receive date or its approval date falls in the range.
            ' BETWEEN includes both ends, and the psDateFilter parameter plays no part here.
            lsSql.Append(" And ((DocReceiveDate BETWEEN '").Append(lsFromDate).Append("' And '").Append(lsToDate).Append("') Or (ApprovalDate BETWEEN '").Append(lsFromDate).Append("' And '").Append(lsToDate).Append("'))")

            ' Grouping also uses locationshortname. Two shortnames under the same LocationName
            ' therefore give two output rows with the same name.
            lsSql.Append("  group by LocationName,locationshortname ")

            ' On an exception this is skipped, the error is logged below, and the caller gets
            ' Nothing.
            GetFilesReceivedVsDispatched = clsDataAccessFunctions.GetData(lsSql.ToString(), "", Nothing, "TCDataSource")
        Catch Ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetFilesReceivedVsDispatched", Ex.Message)
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns dataset of Officer detail
    ''' </summary>
    ''' <param name="pdtFromDate">date from which the applications are to be restricted</param>
    ''' <param name="pdtToDate">date from which the applications are to be restricted</param>
    ''' <param name="psDateFilter">use to select data from table</param>
    ''' <returns>Collection of officer detail</returns>
    ''' <remarks></remarks>
    Public Function GetOfficerDetails(Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psDateFilter As String = "DocReceiveDate", Optional ByVal msFilter As String = "", Optional ByVal miAuthorutyFlag As Integer = -1) As DataSet
        ' The query is assembled in this builder, then executed once near the end of the try
        ' block.
        Dim lsSql As New StringBuilder
        Try
            ' DISTINCT applies to the whole selected row, not just MsgId. The same message can
            ' repeat when its target post, dates or other columns differ. Null dates are turned
            ' into '01/01/1900' and compared in style 103 (dd/mm/yyyy), so a missing outward or
            ' received date shows as '-'. PendingDays is only computed for files with no outward
            ' date: the days from DocReceiveDate to now, minus dbo.getHoliday for that span.
            lsSql.Append(" Select  " & vbCrLf & _
                         " distinct(Msg.MsgId),MT.TARGETPOSTID,BP.CreatedOfficeId as CreatedOfficeId, Msg.MsgSrcId as MsgSrcId, Replace(P.Name,'$',' ') as ApplicantName ,Desig.DesignationName, " & vbCrLf & _
                         " CASE BP.FileNo  WHEN '' THEN BP.Tempno  ELSE BP.FileNo END AS FileNo,DBO.GetBuildingUse(BS.BuildingId ) as BuildingUse, " & vbCrLf & _
                         " IsNull(BCP.PlotArea,'0') as PlotArea,CASE  convert(varchar,IsNull(MF.OutwardDate,'01/01/1900'),103)  WHEN '01/01/1900' THEN '-' ELSE  convert(varchar,MF.OutwardDate ,103) END AS DisposalDate, " & vbCrLf & _
                         " CASE convert(varchar,IsNull(MF.OutwardDate,'01/01/1900'),103) WHEN '01/01/1900' THEN '-'  ELSE convert(varchar,DATEDIFF(D,MF.InwardDate,MF.OutwardDate)) END as DisposeDays," & vbCrLf & _
                         " CASE convert(varchar,IsNull(MF.OutwardDate,'01/01/1900'),103) WHEN '01/01/1900' THEN convert(varchar,DATEDIFF(D,convert(datetime, BPs.DocReceiveDate),GETDATE()) - dbo.getHoliday(convert(datetime, BPS.DocReceiveDate  ),GETDATE()))  ELSE '-' END as PendingDays , " & vbCrLf & _
                         " DBO.GetFilePosition(MF.MsgId,MF.FlowId, MT.TargetPostId,MF.OutwardDate) AS PresentPosition,dbo.GetProjectType(BP.ProposalId) as ProjectType, " & vbCrLf & _
                         " dbo.GetCaseType(BP.ProposalId) as CaseType,Case convert(varchar, IsNull(BPS.DocReceiveDate ,'01/01/1900'),103) when  '01/01/1900' then '-' else convert(varchar, IsNull(BPS.DocReceiveDate ,'01/01/1900'),103) end  as ReceivedDate, dbo.getNoOfFloorsCount(BP.ProposalId) as getNoOfFloorsCount , IsNull(BSTP.NetPlotArea,'0') as NetPlotArea ,BP.ProposalDate as InwardDate" & vbCrLf & _
                         " From Message as Msg " & vbCrLf & _
                         " INNER JOIN  B_ProjectDetails as BP on Msg.MsgId =BP.DocId " & vbCrLf & _
                         " INNER JOIN BP_Proposal_Status BPS on BPS.ProposalID =BP.ProposalId " & vbCrLf & _
                         " INNER JOIN Message$Document MsgDocument ON Msg.MsgId = MsgDocument.DocId " & vbCrLf & _
                         " LEFT OUTER JOIN B_Colony_Plots BCP on BCP.ProposalId =BP.ProposalId  " & vbCrLf & _
                         " LEFT OUTER JOIN B_SanctionPlots BSTP on BSTP.ProposalID =BP.ProposalId " & vbCrLf & _
                         " LEFT OUTER JOIN B_SanctionBuildings  BS on BS.PlotId= BSTP.PlotId " & vbCrLf & _
                         " LEFT OUTER JOIN Message_Flow MF ON Msg.MsgID = MF.MsgID " & vbCrLf & _
                         " LEFT OUTER JOIN Message_Flow_Target MT ON Msg.MsgID = MT.MsgID AND MF.FlowId = MT.FlowId " & vbCrLf & _
                         " INNER JOIN Person P ON P.PostId=MT.TargetPostID " & vbCrLf & _
                         " INNER JOIN Designation Desig on Desig.DesignationID =P.DesignID where 1=1 ")
            ' Append returns the same builder, so the reassignment leaves lsSql unchanged. Any
            ' flag other than -1 restricts BSTP.IsCheckBy to that number. Because this test is in
            ' the WHERE clause, rows without a sanction plot are dropped.
            If Trim(miAuthorutyFlag) <> -1 Then lsSql = lsSql.Append(" And BSTP.IsCheckBy = ").Append(miAuthorutyFlag)
            ' msFilter is added verbatim after AND, so it must be a complete SQL condition written
            ' against the aliases used above.
            If Trim(msFilter) <> "" Then lsSql = lsSql.Append(" And ").Append(msFilter)
            ' The range is applied to whatever column name psDateFilter holds. pdtToDate is passed
            ' on as received, so the #1/1/1900# default reaches the range builder unchanged.
            lsSql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, psDateFilter, " AND ", " BETWEEN "))
            ' The ordering groups rows by the target officer's post, then by designation name.
            lsSql.Append(" Order by MT.TargetPostID,Desig.DesignationName ")

            ' The result is only assigned on success. A failure leaves the return value as Nothing
            ' after logging.
            GetOfficerDetails = clsDataAccessFunctions.GetData(lsSql.ToString(), "", Nothing, "TCDataSource")
        Catch Ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetOfficerDetails", Ex.Message)
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns dataset of Officer Wise Summary
    ''' </summary>
    ''' <param name="pdtFromDate">date from which the applications are to be restricted</param>
    ''' <param name="pdtToDate">date from which the applications are to be restricted</param>
    ''' <param name="msFilter">Filter apply on report</param>
    ''' <param name="psDateFilter">use to select data from table</param>
    ''' <returns>Collection of officer detail</returns>
    ''' <remarks></remarks>
    Public Function GetOfficerWiseSummary(Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal msFilter As String = "", Optional ByVal psDateFilter As String = "DocReceiveDate") As DataSet
        ' The query is built as a plain string and run once at the end of the try block.
        Dim lsSql As String
        Try
            ' TotalcasesWorkedon adds approved, rejected and pending, but not TotalSentForward.
            ' For example, 5 approved, 2 rejected and 3 pending give 10, whatever the forwarded
            ' count is. A missing BuildingUse is shown as '-'.
            lsSql = "SELECT  TARGETPOSTID,Name,CaseType as CaseType,IsNull(BuildingUse,'-') as  BuildingUse,  ProjectType as ProjectType, sum(TotalReceived) as TotalReceived,sum(TotalApproved) as TotalApproved,  sum(TotalRejected) as TotalRejected, sum(TotalSentForward) as TotalSentForward, sum(TotalPending) as  TotalPending ,(sum(TotalApproved)+sum(TotalRejected)+sum(TotalPending)) as TotalcasesWorkedon , Sum(PendingDays) As PendingDays, Sum(DisposeDays) as DisposeDays, Sum(PendingDays) As PendingDays,sum(ApprovedDays) as ApprovedDays FROM vw_GetSummaryDetails Where 1=1  "
            ' The caller's filter text is added after AND exactly as given, before the date
            ' condition and GROUP BY.
            If Trim(msFilter) <> "" Then lsSql = lsSql & " And " & msFilter
            ' The date range is only added when both years are after 1900. With the default
            ' #1/1/1900# end date, the year is 1900, so no date condition is added and all dates
            ' are summarised. The And operator evaluates both tests; it does not short-circuit.
            If pdtFromDate.Year > 1900 And pdtToDate.Year > 1900 Then
                lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, psDateFilter, " AND ", " BETWEEN ")
            End If
            ' DesignationID is in the grouping even though it is not selected. That allows the
            ' ORDER BY below to sort officers by designation first.
            lsSql = lsSql & " GROUP BY  DesignationID, TARGETPOSTID, Name,CaseType,ProjectType,BuildingUse"
            ' Rows come out ordered by designation, then post, officer name and case type, then
            ' project type and building use.
            lsSql = lsSql & " Order BY DesignationID, TARGETPOSTID,Name,CaseType,ProjectType, BuildingUse ASC  "

            GetOfficerWiseSummary = clsDataAccessFunctions.GetData(lsSql.ToString(), "", Nothing, "TCDataSource")
        Catch Ex As Exception
            ' Errors are logged and swallowed, so a failed call returns Nothing.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetOfficerWiseSummary", Ex.Message)
        Finally
            lsSql = Nothing
        End Try
    End Function
    'Comoon Pandancy Report

    Public Function GetCommonPandencyReport(Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psDateFilter As String = "Msg.MSGCREATEDT", Optional ByVal msQuery As String = "", Optional ByVal msFilter As String = "", Optional ByVal menProjectType As ProjectType = ProjectType.NewProject) As DataSet
        ' Unlike the other reports, this method has no Try block. An exception from building or
        ' running the query reaches the caller.
        Dim lsSql As String
        ' The source type is upper-cased before the comparisons below, so "sql" or "Oracle" select
        ' the same branches as "SQL" and "ORACLE". For any other type, no branch runs and the
        ' function returns Nothing.
        Dim sDataSourceType As String = UCase(clsDataAccessFunctions.GetDataSourceType())

        If sDataSourceType = "SQL" Then
            ' ProjectType.NewProject reads from B_ProjectDetails. Every other project type uses
            ' the BPPMC_TemplateProposals branch below.
            If menProjectType = ProjectType.NewProject Then
                ' A missing DocReceiveDate becomes '01/01/1900' and is then shown as '-'.
                ' FileStatus comes from dbo.GetProposalStatus for each proposal.
                lsSql = "Select  Distinct BP.ProposalId,Msg.MsgId,Replace(P.Name,'$',' ') as ArchitectName,msg.State,CASE BP.FileNo  WHEN '' THEN BP.Tempno  ELSE BP.FileNo END AS FileNo, Isnull(BCP.PlotName,'') as PlotNo ,Isnull(RL.LocationName,'-') as Ward,Case convert(varchar, IsNull(BPS.DocReceiveDate ,'01/01/1900'),103) when  '01/01/1900' then '-' else convert(varchar, IsNull(BPS.DocReceiveDate ,'01/01/1900'),103) end  as ReceivedDate,P.DesignId,DBO.GetProposalStatus(BP.ProposalId) As FileStatus "
                ' msQuery adds extra select-list expressions after a comma, so it must be valid
                ' column expressions over the aliases joined below.
                If Trim(msQuery) <> "" Then lsSql = lsSql & "," & msQuery

                ' The subquery on FLOWID keeps only the highest FlowID per message. Each file is
                ' therefore reported against its latest routing target, and P is the person who
                ' currently holds it.
                lsSql = lsSql & _
                              "  From  B_ProjectDetails as BP INNER JOIN  Message as Msg  on Msg.MsgId =BP.DocId " & _
                              "INNER JOIN BP_Proposal_Status BPS on BPS.ProposalID =BP.ProposalId LEFT OUTER JOIN  B_Colony_Plots BCP on BCP.ProposalId =BP.ProposalId " & _
                              "LEFT OUTER JOIN Record$Location RL On RL.LocationId=BP.CreatedOfficeId " & _
                              "INNER JOIN Message$Document MsgDocument ON Msg.MsgId = MsgDocument.DocId " & _
                              "INNER JOIN Message_Flow MF ON Msg.MsgID = MF.MsgID " & _
                              "INNER JOIN Message_Flow_Target MT ON Msg.MsgID = MT.MsgID AND MF.FlowId = MT.FlowId " & _
                              "INNER JOIN Person P ON P.personID=MT.TargetID " & _
                              "INNER JOIN Designation Dsg On Dsg.DesignationID=P.DesignID " & _
                              "Left Outer Join BP_SanctionDetails BSD On BSD.ProposalID =BP.ProposalID " & _
                              "Where MF.FLOWID IN ( select Max(FlowID) From Message_Flow_Target MT1 Where  MT1.MsgId=MF.MsgId )"

                ' The caller's condition is added verbatim after AND, following the latest-flow
                ' condition.
                If Trim(msFilter) <> "" Then lsSql = lsSql & " And " & msFilter
                ' As in the officer summary, the date range on psDateFilter applies only when both
                ' years are after 1900. The default end date therefore leaves dates unfiltered.
                If pdtFromDate.Year > 1900 And pdtToDate.Year > 1900 Then lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, psDateFilter, " AND ", " BETWEEN ")
                ' Rows are ordered by ascending ProposalId.
                lsSql = lsSql & " Order By BP.ProposalId ASC "

                GetCommonPandencyReport = clsDataAccessFunctions.GetData(lsSql.ToString(), "", Nothing, "TCDataSource")
            Else
                ' TotalDays counts the days from the sub-division layout date to the approval
                ' date. RejectedByOrganisation counts every status-history row for the proposal.
                ' Null dates are again shown as '-'.
                lsSql = "Select Distinct BP.ProposalId, RL.LocationName as ZoneName,RLW.LocationName as WardName,BCM.ColonyName,BCP.PlotName, CASE BP.BCPNO  WHEN '' THEN BP.Tempno  ELSE BP.BCPNO END AS BCPNO, DBO.getCaseSubType(BP.ProposalId) As CaseSubType,DBO.getCaseType(BP.ProposalId) As CaseType, dbo.getPropertyAddress(BP.ProposalId) as Address , Case convert(varchar, IsNull(BPA.SubDivisionLayoutDate ,'01/01/1900'),103) when '01/01/1900' then '-' else convert(varchar, IsNull(BPA.SubDivisionLayoutDate ,'01/01/1900'),103) end  as SubDivisionLayoutDate,Case convert(varchar, IsNull(ApprovalDate ,'01/01/1900'),103) when '01/01/1900' then '-' else convert(varchar, IsNull(ApprovalDate ,'01/01/1900'),103) end  as ApprovalDate,Case convert(varchar, IsNull(DocReceiveDate ,'01/01/1900'),103) when '01/01/1900' then '-' else convert(varchar, IsNull(DocReceiveDate ,'01/01/1900'),103) end  as DocReceiveDate,ArchitectTypeName, OwnerFName, OwnerAddrress, DBO.getMaxBuldHeight(BP.ProposalId) as MaxBuildHeight, DATEDIFF(D,convert(datetime, BPA.SubDivisionLayoutDate),BP.ApprovalDate) as TotalDays, msg.MsgPriority as TotalResubmit, (Select COUNT(*) From BP_Proposal_StatusHistory Where ProposalId=BP.ProposalID) as RejectedByOrganisation, P.DesignId,DBO.GetProposalStatus(BP.ProposalId) As FileStatus, Dsg.DesignationName, Bp_Prev1 .GrossPlotAreaMini, Bp_Prev1.TotalBuildUpArea,  Case convert(varchar, IsNull(Msg.LastModified ,'01/01/1900'),103) when '01/01/1900' then '-' else convert(varchar, IsNull(Msg.LastModified ,'01/01/1900'),103) end  as LastModified "

                ' Extra caller-supplied columns are added to this branch's select list as well.
                If Trim(msQuery) <> "" Then lsSql = lsSql & "," & msQuery

                ' Zone and ward both use inner joins to Record$Location. A proposal with a missing
                ' AreaCode or WardID location is left out. The MAX(FlowID) condition again keeps
                ' only the latest routing target.
                lsSql = lsSql & _
                                "  From BPPMC_TemplateProposals as BP INNER JOIN  Message as Msg  on Msg.MsgId =BP.DocId " & _
                                "INNER JOIN BP_Proposal_Status BPS on BPS.ProposalID =BP.ProposalId " & _
                                "Inner Join BP_Proposal_AnnexureA1 BPA On BP.ProposalID=BPA.ProposalID " & _
                                "Inner Join Record$Location RL On RL.LocationID=BP.AreaCode " & _
                                "Inner Join Record$Location RLW On RLW.LocationID=BP.WardID " & _
                                "Left Outer Join BP_ColonyMaster  BCM On BCM.ColonyID =BP.Sector Left Outer Join BP_Colony_Plots  BCP On BCP.PlotID  =BP.GutNo " & _
                                "INNER JOIN Message_Flow MF ON Msg.MsgID = MF.MsgID " & _
                                "INNER JOIN Message_Flow_Target MT ON Msg.MsgID = MT.MsgID AND MF.FlowId = MT.FlowId " & _
                                "INNER JOIN Person P ON P.personID=MT.TargetID " & _
                                "INNER JOIN Designation Dsg On Dsg.DesignationID=P.DesignID " & _
                                "Left Outer Join BP_SanctionDetails BSD On BSD.ProposalID =BP.ProposalID " & _
                                "Left Outer Join  BPPMC_PrevSanctionData Bp_Prev1  On Bp_Prev1.ProposalID = BP.ProposalID " & _
                                "Where MF.FLOWID IN ( select Max(FlowID) From Message_Flow_Target MT1 Where  MT1.MsgId=MF.MsgId )"

                ' The caller's condition is placed after the latest-flow condition with AND.
                If Trim(msFilter) <> "" Then lsSql = lsSql & " And " & msFilter
                ' The date range is skipped when either year is 1900 or earlier, the default end
                ' date included.
                If pdtFromDate.Year > 1900 And pdtToDate.Year > 1900 Then lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, psDateFilter, " AND ", " BETWEEN ")
                ' Rows are ordered by ascending ProposalId.
                lsSql = lsSql & " Order By BP.ProposalId ASC "

                GetCommonPandencyReport = clsDataAccessFunctions.GetData(lsSql.ToString(), "", Nothing, "TCDataSource")
            End If
        ElseIf sDataSourceType = "ORACLE" Then
            ' Oracle syntax is used here (to_char, CASE WHEN). FileNo falls back to TempNo when
            ' BCPNO is a single space. Person sub-class 2 gets the officer's name, and anyone else
            ' is shown as 'Architect'. Message states 1, 4 and 8 map to In Process; 2 and 6 map to
            ' Rejected; 3 maps to Approved; 5 maps to Draft Approval; anything else is 'NA'.
            lsSql = "select   Distinct BP.ProposalId, " & _
                    " Msg.MsgId, " & _
                    " Case when BP.BCPNO=' ' Then BP.TempNo Else BP.BCPNO End as FileNo," & _
                    "BP.ApplicantName," & _
                    "to_char(Msg.MSGCREATEDT,'dd/mm/YYYY') as ReceivedDate,RL.LocationName as Ward, BP.PlotNo, BP.ArchitectTypeName," & _
                    "getAppProcessType(Msg.MsgSubtypId, Msg.CategoryId) as ApplicationType," & _
                    " Case when P.PersonSubClsId =2 then Replace(P.Name,'$',' ') else '-' end as OfficerName," & _
                    " P.DesignId,Case when P.PersonSubClsId =2 then '-' else 'Architect' end as Architect," & _
                    "CASE msg.State WHEN 1 THEN 'In Process' WHEN 2 THEN 'Rejected' WHEN 4 THEN 'In Process' WHEN 3 THEN 'Approved'" & _
                    " WHEN 5 THEN 'Draft Approval'WHEN 6 THEN 'Rejected' WHEN 8 THEN 'In Process' ELSE 'NA'END AS FileStatus, BP.CurrentStageID, BP.ProposalStatus "
            ' Extra select-list expressions from the caller are joined with a comma, as in the SQL
            ' branches.
            If Trim(msQuery) <> "" Then lsSql = lsSql & "," & msQuery

            ' Messages are reached through BP_ProposalMessages. The subquery keeps only each
            ' message's highest FlowID, so the person shown is the latest target.
            lsSql = lsSql & " From BPPMC_TemplateProposals BP " & _
                        "Inner Join BP_ProposalMessages PM On BP.ProposalId=PM.ProposalId " & _
                        "Inner Join Message Msg on msg.MSGID=PM.MessageId " & _
                        "Inner Join Record$Location Rl On RL.LocationId=BP.AreaCode " & _
                        "Inner Join Message_Flow_Target MFT on MSG.MSGID=MFT.MSGID " & _
                        "Inner Join Message$Document MD  on MD.DOCID=MSG.MSGID " & _
                        "Inner Join Person P on P.PersonID=MFT.TargetID " & _
                        "Inner Join Designation Dsg On Dsg.DesignationID=P.DesignID " & _
                        "Left Outer Join BP_SanctionDetails Sac On Sac.ProposalID=BP.ProposalID " & _
                        "Where MFT.FLOWID IN ( select Max(FlowID) From Message_Flow_Target MT Where MT.MSGID=msg.MSGID ) "

            ' The caller's condition is added verbatim after AND.
            If Trim(msFilter) <> "" Then lsSql = lsSql & " And " & msFilter
            ' This branch has no year check. The range on psDateFilter is always added, even with
            ' the #1/1/1900# default end date.
            lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, psDateFilter, " AND ", " BETWEEN ")
            ' Rows are ordered by ascending ProposalId.
            lsSql = lsSql & " Order By BP.ProposalId ASC"

            ' The result is returned directly. There is no Try here, so a database error reaches
            ' the caller.
            GetCommonPandencyReport = clsDataAccessFunctions.GetData(lsSql.ToString(), "", Nothing, "TCDataSource")
        End If

    End Function

End Class
