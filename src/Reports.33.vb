Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions

Partial Public Class Reports

    ''' <summary>
    ''' Builds one grouped SQL query over vw_GenRptOfficerWise and returns the result as a DataSet.
    ''' Each string filter is spliced into the SQL exactly as given. List parameters must therefore
    ''' already be comma-separated, and quoted by the caller when the column holds text. An empty
    ''' string leaves a filter out, except for status and mouza, which use "-1" for that.
    ''' </summary>
    Public Function GetOfficerWiseProposalDetail(Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal msCaseType As String = "", Optional ByVal msProposalType As String = "", Optional ByVal msProposedProject As String = "", Optional ByVal msTargetPostId As String = "", Optional ByVal msNoofFloors As String = "", Optional ByVal msBuildingUse As String = "", Optional ByVal psProposalStatus As String = "-1", Optional ByVal msMouza As String = "-1", Optional ByVal msPlotArea As String = "", Optional ByVal mdBuiltupArea As String = "") As DataSet
        Dim lsSQL As String
        Try
            ' The "Where 1=1" anchor lets every optional filter below start with " And", whichever
            ' of them are present. TotalcasesWorkedon adds the six action sums but leaves out
            ' TotalReceived and TotalPending. For example, 3 approved, 1 objection and 2 sent
            ' forward, with nothing else, gives 6.
            lsSQL = "SELECT TARGETPOSTID, Name, CaseType as CaseType,BuildingUse as BuildingUse,ProposalType as ProposalType,sum(TotalReceived) as TotalReceived, sum(TotalApproved) as TotalApproved,sum(TotalObjection) as TotalObjection,sum(TotalShowcause) as TotalShowcause,sum(TotalRejected) as TotalRejected,sum(TotalSentForward) as TotalSentForward,sum(TotalReturnedBack) as TotalReturnedBack,sum(TotalPending) as TotalPending,(sum(TotalApproved)+ sum(TotalObjection)+ sum(TotalShowcause)+ sum(TotalRejected)+ sum(TotalSentForward)+ sum(TotalReturnedBack)) as TotalcasesWorkedon, Sum(FloorCount) as FloorCount, Sum(DisposeDays) as DisposeDays , Sum(PendingDays) As PendingDays, Sum(ApprovedDays) as ApprovedDays" & _
                      " FROM vw_GenRptOfficerWise Where 1=1 "
            If Trim(msCaseType) <> "" Then lsSQL = lsSQL & " And CaseType In (" & msCaseType & ") "
            If Trim(msProposalType) <> "" Then lsSQL = lsSQL & " And ProposalType In (" & msProposalType & ") "
            If Trim(msProposedProject) <> "" Then lsSQL = lsSQL & " And ProposedProject In (" & msProposedProject & ") "
            If Trim(msTargetPostId) <> "" Then lsSQL = lsSQL & " And TARGETPOSTID In (" & msTargetPostId & ") "
            ' Unlike the In filters, floor count, plot area and built-up area take the operator
            ' from the caller along with the value. A msNoofFloors of ">= 3" produces " And
            ' FloorCount >= 3", so a bare number would leave the condition without an operator.
            If Trim(msNoofFloors) <> "" Then lsSQL = lsSQL & " And FloorCount " & msNoofFloors
            If Trim(msBuildingUse) <> "" Then lsSQL = lsSQL & " And BuildingUse In ( " & msBuildingUse & ") "
            If Trim(msPlotArea) <> "" Then lsSQL = lsSQL & " And PlotArea " & msPlotArea
            If Trim(mdBuiltupArea) <> "" Then lsSQL = lsSQL & " And BuiltupArea " & mdBuiltupArea
            ' Status and mouza are skipped only when they equal "-1". Callers must pass "-1"
            ' rather than an empty string to turn them off, since anything else is placed inside
            ' "In ( )".
            If Trim(psProposalStatus) <> "-1" Then lsSQL = lsSQL & " And ProposalStatus In (" & psProposalStatus & ") "
            If Trim(msMouza) <> "-1" Then lsSQL = lsSQL & " And AreaCode In (" & msMouza & ") "
            ' The date clause comes from clsEnums.GetDateRangeFilteration for InwardDate and is
            ' appended exactly as returned, with " AND " and " BETWEEN " supplied as its connector
            ' and operator.
            lsSQL = lsSQL + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN ")
            ' Grouping yields one row per officer post, name, case type, proposal type and
            ' building use. The non-aggregated columns in the select list must stay in step with
            ' this list, or SQL Server rejects the query.
            lsSQL = lsSQL & " GROUP BY TARGETPOSTID, Name, CaseType, ProposalType, BuildingUse "
            lsSQL = lsSQL + " Order BY TARGETPOSTID,Name,CaseType,ProposalType, BuildingUse ASC  "
            Return GetData(lsSQL.ToString(), "", Nothing, "TCDataSource")
        Catch ex As Exception
            ' Only the exception message is logged and execution falls out of the function, so the
            ' caller receives Nothing instead of an exception.
            ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetEmployeeEfficiency", ex.Message)
        Finally
            ' This Finally runs after the return value has already been produced, so clearing the
            ' string does not affect the DataSet handed back.
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Lists individual files with the person holding each one and per-stage day counts computed by
    ''' database functions. It follows the same verbatim-splicing convention as the other report
    ''' methods. msPendingDays and msOrderBy are raw SQL fragments, for example "&gt; 30" and
    ''' "FileNo".
    ''' </summary>
    Public Function GetFilePendancyDetail(Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psProposalStatus As String = "-1", Optional ByVal msMouza As String = "-1", Optional ByVal msPendingDays As String = "", Optional ByVal msOrderBy As String = "", Optional ByVal msPendingWithOfficer As String = "", Optional ByVal msArchitect As String = "", Optional ByVal bDocumentRecevied As Boolean = True) As DataSet
        Dim lsSQL As String
        Try

            ' FileNo falls back to TempNo when BCPNO is empty. A missing PAHLNAME becomes
            ' 01/01/1900, which serves both as the displayed ReceivedDate and as the value that
            ' forces the PC columns to '0' instead of calling the PC functions. Each stage appears
            ' twice, as text from a ...String function and as a number. Total sums the seven
            ' numeric stage counts, and GrandTotal adds ArcTotalDays to that. The subquery keeps
            ' only the flow target row with the highest FlowID per message, so the person columns
            ' describe the latest target. DISTINCT then drops identical rows left by the joins.
            lsSQL = "select   Distinct BP.ProposalId,  Msg.MsgId, Case when BP.BCPNO='' Then BP.TempNo Else BP.BCPNO End as FileNo, BP.ApplicantName, convert(datetime, IsNull(BP.PAHLNAME,'01/01/1900')) as ReceivedDate, RL.LocationName as MouzaName, BP.PlotNo, BP.ArchitectTypeName,Case convert(datetime, IsNull(BP.PAHLNAME,'01/01/1900'))" & _
                    " When '01/01/1900'" & _
                    " Then '0'" & _
                    " Else DBO.CountDaysPCString(BP.DocId,'8',Getdate(), Msg.State, BP.ApprovalDate, convert(datetime, IsNull(BP.PAHLNAME,'01/01/1900')))" & _
                    " End as PCDays," & _
                    " Case convert(datetime, IsNull(BP.PAHLNAME,'01/01/1900'))" & _
                    " When '01/01/1900'" & _
                    " Then '0'" & _
                    " Else DBO.CountDaysPC(BP.DocId,'8',Getdate(), Msg.State,BP.ApprovalDate, convert(datetime, IsNull(BP.PAHLNAME,'01/01/1900')))" & _
                    " End as PCTotalDays," & _
                    " DBO.CountDaysString(BP.DocId,'14',Getdate(), Msg.State, BP.ApprovalDate) as FIDays," & _
                    " DBO.CountDays(BP.DocId,'14',Getdate(), Msg.State, BP.ApprovalDate) as FITotalDays, " & _
                    " DBO.CountDaysString(BP.DocId,'10',Getdate(), Msg.State, BP.ApprovalDate) as ATPDays," & _
                    " DBO.CountDays(BP.DocId,'10',Getdate(), Msg.State, BP.ApprovalDate) as ATPTotalDays," & _
                    " DBO.CountDaysString(BP.DocId,'19',Getdate(), Msg.State, BP.ApprovalDate) as JTPDays," & _
                    " DBO.CountDays(BP.DocId,'19',Getdate(), Msg.State, BP.ApprovalDate) as JTPTotalDays," & _
                    " DBO.CountDaysString(BP.DocId,'9',Getdate(), Msg.State, BP.ApprovalDate) as PMDays," & _
                    " DBO.CountDays(BP.DocId,'9',Getdate(), Msg.State, BP.ApprovalDate) as PMTotalDays, " & _
                    " DBO.CountDaysString(BP.DocId,'24',Getdate(), Msg.State, BP.ApprovalDate) as APDays," & _
                    " DBO.CountDays(BP.DocId,'24',Getdate(), Msg.State, BP.ApprovalDate) as APTotalDays," & _
                    " DBO.CountDaysString(BP.DocId,'20',Getdate(), Msg.State, BP.ApprovalDate) as DPBPDays," & _
                    " DBO.CountDays(BP.DocId,'20',Getdate(), Msg.State, BP.ApprovalDate) as DPBPTotalDays," & _
                    " Case when P.PersonSubClsId =2 then Replace(P.Name,'$',' ') else '-' end as OfficerName, P.DesignId,  Case when P.PersonSubClsId =2 then '-' else 'Architect' end as Architect, CASE BP.ProposalStatus WHEN 1 THEN 'In Process' WHEN 2 THEN 'Rejected'" & _
                    "WHEN 4 THEN 'In Process' WHEN 3 THEN 'Approved'" & _
                    " WHEN 5 THEN 'In Process'" & _
                    "WHEN 6 THEN 'Rejected' WHEN 8 THEN 'In Process'" & _
                    " ELSE 'NA'" & _
                    "END AS FileStatus, Isnull(Sac.CCNO,'') as CCNO, Isnull(Sac.CCDate,'01/01/1900') as CCDate, BP.CurrentStageID, BP.ProposalStatus," & _
                    " DBO.CountDaysArcString(BP.DocId,'0',Getdate(), Msg.State, BP.ApprovalDate,  convert(datetime, IsNull(BP.PAHLNAME,'01/01/1900'))) as ArcDays," & _
                    " DBO.CountDaysArc(BP.DocId,'0',Getdate(), Msg.State, BP.ApprovalDate,  convert(datetime, IsNull(BP.PAHLNAME,'01/01/1900'))) as ArcTotalDays," & _
                    " (DBO.CountDaysPC(BP.DocId,'8',Getdate(),Msg.State, BP.ApprovalDate,convert(datetime, IsNull(BP.PAHLNAME,'01/01/1900'))) +" & _
                    " DBO.CountDays(BP.DocId,'14',Getdate(),Msg.State, BP.ApprovalDate) +" & _
                    " DBO.CountDays(BP.DocId,'10',Getdate(),Msg.State, BP.ApprovalDate) +" & _
                    " DBO.CountDays(BP.DocId,'19',Getdate(),Msg.State, BP.ApprovalDate) +" & _
                    " DBO.CountDays(BP.DocId,'9',Getdate(),Msg.State, BP.ApprovalDate) +" & _
                    " DBO.CountDays(BP.DocId,'24',Getdate(),Msg.State, BP.ApprovalDate) +" & _
                    " DBO.CountDays(BP.DocId,'20',Getdate(),Msg.State, BP.ApprovalDate)) as Total," & _
                    " (DBO.CountDaysPC(BP.DocId,'8',Getdate(),Msg.State, BP.ApprovalDate,convert(datetime, IsNull(BP.PAHLNAME,'01/01/1900'))) +" & _
                    " DBO.CountDays(BP.DocId,'14',Getdate(),Msg.State, BP.ApprovalDate) +" & _
                    " DBO.CountDays(BP.DocId,'10',Getdate(),Msg.State, BP.ApprovalDate) +" & _
                    " DBO.CountDays(BP.DocId,'19',Getdate(),Msg.State, BP.ApprovalDate) +" & _
                    " DBO.CountDays(BP.DocId,'9',Getdate(),Msg.State, BP.ApprovalDate) +" & _
                    " DBO.CountDays(BP.DocId,'24',Getdate(),Msg.State, BP.ApprovalDate) +" & _
                    " DBO.CountDays(BP.DocId,'20',Getdate(),Msg.State, BP.ApprovalDate) + " & _
                    " DBO.CountDaysArc(BP.DocId,'0',Getdate(), Msg.State, BP.ApprovalDate, convert(datetime, IsNull(BP.PAHLNAME,'01/01/1900')))" & _
                    ") as GrandTotal" & _
                    " From BPPMC_TemplateProposals BP" & _
                    " Inner Join Message Msg on msg.MSGID=BP.DOCID" & _
                    " Inner Join Record$Location Rl On RL.LocationId=BP.AreaCode" & _
                    " Inner Join Message_Flow_Target MFT on MSG.MSGID=MFT.MSGID" & _
                    " Inner Join Message$Document MD  on MD.DOCID=MSG.MSGID" & _
                    " Inner Join Person P on P.PersonID=MFT.TargetID" & _
                    " Inner Join Designation Dsg On Dsg.DesignationID=P.DesignID" & _
                    " Left Outer Join BP_SanctionDetails Sac On Sac.ProposalID=BP.ProposalID" & _
                    " Where MFT.FLOWID IN ( select Top 1 (FlowID) From Message_Flow_Target MT Where MT.MSGID=msg.MSGID Order By FlowID DESC) "
            ' The mouza list is matched against BP.AreaCode, the same key joined to
            ' Record$Location for MouzaName. OfficerName is filled only when PersonSubClsId is 2;
            ' otherwise the Architect column reads 'Architect'.
            If Trim(psProposalStatus) <> "-1" Then lsSQL = lsSQL & " And ProposalStatus In (" & psProposalStatus & ") "
            If Trim(msMouza) <> "-1" Then lsSQL = lsSQL & " And BP.AreaCode In (" & msMouza & ") "
            ' The date range tests the same converted PAHLNAME expression used for ReceivedDate,
            ' so a file without PAHLNAME is filtered as if received on 01/01/1900.
            lsSQL = lsSQL & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "convert(datetime, IsNull(PahLName,'01/01/1900'))", " AND ", " BETWEEN ")
            ' This matches only the TargetPostId of the latest flow target chosen by the FlowID
            ' subquery, not any earlier holder of the file.
            If Trim(msPendingWithOfficer) <> "" Then lsSQL = lsSQL & " And MFT.TargetPostId In (" & msPendingWithOfficer & ") "
            If Trim(msArchitect) <> "" Then lsSQL = lsSQL & " And BP.ArchitectId In (" & msArchitect & ") "
            ' SQL Server cannot refer to the Total alias in WHERE, so the seven-stage sum is
            ' repeated here and must be kept identical to the Total expression. msPendingDays
            ' supplies the comparison; for example, "> 30" keeps files whose Total exceeds 30
            ' days. ArcTotalDays is not part of this test.
            If Trim(msPendingDays) <> "" Then
                lsSQL = lsSQL & " And (DBO.CountDaysPC(BP.DocId,'8',Getdate(),Msg.State, BP.ApprovalDate,convert(datetime, IsNull(BP.PAHLNAME,'01/01/1900'))) + DBO.CountDays(BP.DocId,'14',Getdate(),Msg.State, BP.ApprovalDate)  + DBO.CountDays(BP.DocId,'10',Getdate(),Msg.State, BP.ApprovalDate) + DBO.CountDays(BP.DocId,'19',Getdate(),Msg.State, BP.ApprovalDate) + " & _
                        " DBO.CountDays(BP.DocId,'9',Getdate(),Msg.State, BP.ApprovalDate) + DBO.CountDays(BP.DocId,'24',Getdate(),Msg.State, BP.ApprovalDate) +  DBO.CountDays(BP.DocId,'20',Getdate(),Msg.State, BP.ApprovalDate)) " & msPendingDays
            End If
            ' msOrderBy is inserted as raw SQL after "Order By". When it is empty, the rows come
            ' back in no guaranteed order.
            If Trim(msOrderBy) <> "" Then lsSQL = lsSQL & " Order By " & msOrderBy

            Return GetData(lsSQL.ToString(), "", Nothing, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetFilePendancyDetail", ex.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Runs the database function GetOrderBy for the given post id and returns the OrderBy value
    ''' from the first row.
    ''' </summary>
    Public Function getOrderBy(ByVal msPostId As String) As String
        Dim lsSQL As String
        Try
            ' Single quotes in msPostId are doubled so the id stays inside the SQL string literal.
            lsSQL = " Select DBO.GetOrderBy('" & Replace(msPostId, "'", "''") & "') as OrderBy"
            Dim ds As DataSet
            Dim lsRes As String
            ds = GetData(lsSQL.ToString(), "", Nothing, "TCDataSource")
            ' If the query returns no row, Rows(0) throws, the error is logged and the function
            ' returns Nothing. A NULL result would fail the conversion to String and end the same
            ' way.
            lsRes = ds.Tables(0).Rows(0).Item("OrderBy")
            Return lsRes
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "getOrderBy", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns summed counts from vw_FilePendancy, optionally narrowed by status, mouza and
    ''' ReceiveDate range, with "-1" skipping status or mouza. With no GROUP BY the aggregate always
    ''' yields exactly one row, whose sums are NULL when nothing matches.
    ''' </summary>
    Public Function GetSummaryPendancy(Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psProposalStatus As String = "-1", Optional ByVal msMouza As String = "-1", Optional ByVal msPendingDays As String = "") As DataSet
        Dim lsSQL As String
        Try
            lsSQL = "Select Sum(TotalInProcess) as TotalInProcess, Sum(TotalObjection) as TotalObjection, Sum(TotalShowcause) as TotalShowcause, Sum(TotalRejected) as TotalRejected, Sum(TotalApproved) as TotalApproved From vw_FilePendancy Where 1=1 "
            If Trim(psProposalStatus) <> "-1" Then lsSQL = lsSQL & " And ProposalStatus In (" & psProposalStatus & ") "
            If Trim(msMouza) <> "-1" Then lsSQL = lsSQL & " And AreaCode In (" & msMouza & ") "
            ' The date range here tests ReceiveDate in the view, appended from
            ' clsEnums.GetDateRangeFilteration as in the other reports.
            lsSQL = lsSQL & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ReceiveDate", " AND ", " BETWEEN ")
            Return GetData(lsSQL.ToString(), "", Nothing, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetSummaryPendancy", ex.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Lists BP_InwardOutward entries joined to their proposal and mouza, ordered by Id. A zero or
    ''' negative file number bound or issuer means no filter for that parameter. psLetterType is
    ''' spliced into an In list verbatim.
    ''' </summary>
    Public Function GetIssueRegister(Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psLetterType As String = "", Optional ByVal piFromNo As Integer = -1, Optional ByVal piToNo As Integer = -1, Optional ByVal miIssuedBy As Integer = 0) As DataSet
        Dim lsSQL As String
        Try
            lsSQL = "SELECT ID, IO.ProposalId, NoType, Category, InwardOutwardNo, InwardOutwardDate, Remarks, Version, IssuedBy, BP.BCPNO, RL.LocationName as Mouza,  BP.PlotNo, BP.ApplicantName, BP.PahAddress as Address, IO.FileNo" & _
                    " From BP_InwardOutward IO" & _
                    " Inner Join BPPMC_TemplateProposals BP On IO.ProposalId=BP.ProposalId" & _
                    " Inner Join Record$Location RL On BP.AreaCode=RL.LocationId "
            If Trim(psLetterType) <> "" Then lsSQL = lsSQL & " And NoType In (" & psLetterType & ") "
            ' Two positive bounds give an inclusive BETWEEN, and one positive bound gives an
            ' open-ended comparison. For example, piFromNo 10 with piToNo -1 adds "FileNo >=10",
            ' while the defaults add nothing.
            If piFromNo > 0 And piToNo > 0 Then
                lsSQL = lsSQL & " And FileNo Between " & piFromNo & " And " & piToNo
            ElseIf piFromNo > 0 Then
                lsSQL = lsSQL & " And FileNo >=" & piFromNo
            ElseIf piToNo > 0 Then
                lsSQL = lsSQL & " And FileNo <=" & piToNo
            End If
            ' Because miIssuedBy is an Integer, only a single issuer can be selected, and the In
            ' list holds just that value.
            If miIssuedBy > 0 Then lsSQL = lsSQL & " And IssuedBy In (" & miIssuedBy & ") "
            lsSQL = lsSQL & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardOutwardDate", " AND ", " BETWEEN ")
            ' Sorting by Id returns entries in the order of their Id values, independent of the
            ' date column used for filtering.
            lsSQL = lsSQL & " Order By Id ASC "
            Return GetData(lsSQL.ToString(), "", Nothing, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetIssueRegister", ex.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Totals challan head amounts per budget head, either per head as stored or rolled up to the
    ''' parent head, as chosen by menBudgetHeadType. Only rows with AmountbyAuthority above zero are
    ''' counted. msFilterOn chooses which date column the range tests, and a To date left at its
    ''' 01/01/1900 default becomes the current time first.
    ''' </summary>
    Public Function GetBudgetHeadWiseFeeCollection(Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal msBudgetID As String = "All", Optional ByVal iPaymentStatus As ChallanPaymentStatus = ChallanPaymentStatus.ALL, Optional ByVal msFilterOn As DateType = DateType.PaymentDate, Optional ByVal menBudgetHeadType As BudgetHeadType = BudgetHeadType.WithChild, Optional ByVal piProposalId As Integer = 0, Optional ByVal psChallanType As String = "") As DataSet
        Dim masSQL As String
        Try
            ' WithChild groups by each budget head itself (A), so child heads appear as rows of
            ' their own.
            If menBudgetHeadType = BudgetHeadType.WithChild Then
                masSQL = " SELECT  A.ID,A.Description, A.Id, A.BudgetHead, count(BT.ChallanId) as NoOfRec,sum(AmountbyAuthority) as TotAmount " & _
                        " From B_ProposalChallanHeads CB " & _
                        " Inner Join B_MstBudgetHeads A ON A.Id=CB.BudgetId " & _
                        " Inner Join B_ProposalChallans BT ON CB.ChallanId=BT.ChallanId " & _
                        " Left Outer Join B_ProposalChallanReceipt RT On RT.ChallanId=BT.ChallanId" & _
                        " Left Outer Join BPPMC_TemplateProposals as Prop On Prop.ProposalID = BT.ProposalID " & _
                        " where 1=1 " & _
                        " And AmountbyAuthority > 0 "
                ' ChallanPaymentStatus.ALL skips the payment status test; any other value is
                ' compared for equality.
                If iPaymentStatus <> ChallanPaymentStatus.ALL Then masSQL = masSQL & " AND PaymentStatus  = " & iPaymentStatus
                ' msBudgetID "All" skips the head filter; any other value must be a
                ' comma-separated id list.
                If msBudgetID <> "All" Then masSQL = masSQL & " And A.ID In (" & msBudgetID & ")"
                ' A ProposalID of zero or less means all proposals. A positive id narrows the
                ' report through the left-joined proposal, which also drops challans that have no
                ' matching proposal.
                If piProposalId > 0 Then masSQL = masSQL & " And Prop.ProposalID=" & piProposalId
                If Trim(psChallanType) <> "" Then masSQL = masSQL & " And BT.ChallanType IN (" & psChallanType & ")"
                ' Unlike the other methods in this class, this report replaces the 1900 sentinel
                ' with Now before building the date clause.
                If pdtToDate = #1/1/1900# Then pdtToDate = Now
                ' A DateType with no matching Case below adds no date filter at all.
                Select Case msFilterOn
                    Case DateType.ApprovedDate
                        masSQL = masSQL + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovedDate", " AND ", " BETWEEN ")
                    Case DateType.InwardDate
                        masSQL = masSQL + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN ")
                    Case DateType.SanctionDate
                        masSQL = masSQL + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "SanctionDate", " AND ", " BETWEEN ")
                    Case DateType.ChallanDate
                        masSQL = masSQL + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ")
                    Case DateType.PaymentDate
                        masSQL = masSQL + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "PaymentDate", " AND ", " BETWEEN ")
                End Select
                ' A.BudgetHead is grouped as well so it can appear in the select list, and rows
                ' are sorted by description.
                masSQL = masSQL & "  group by A.Id,A.Description, A.BudgetHead order by A.Description"
            Else
                ' Mst1 is the parent of each head, or the head itself when ParentID is 0, so
                ' amounts roll up one level. For example, a head with Id 12 and ParentID 5 is
                ' counted under head 5, while head 5 with ParentID 0 counts under itself. A
                ' grandchild lands under its direct parent, not the top head.
                masSQL = " SELECT  Mst1.ID,Mst1.Description, Mst1.Id, count(BT.ChallanId) as NoOfRec,sum(AmountbyAuthority) as TotAmount  " & _
                         " from B_ProposalChallanHeads CB " & _
                         " inner join B_MstBudgetHeads A ON A.Id=CB.BudgetId  " & _
                         " Left Outer Join B_MstBudgetHeads Mst1 On Mst1.Id = Case A.ParentID WHEN 0 THEN  A.ID ELSE A.ParentID  END   " & _
                         " inner join B_ProposalChallans BT ON CB.ChallanId=BT.ChallanId  " & _
                         " Left Outer Join B_ProposalChallanReceipt RT On RT.ChallanId=BT.ChallanId " & _
                         " Left Outer Join BPPMC_TemplateProposals as Prop On Prop.ProposalID = BT.ProposalID " & _
                         " where 1=1 " & _
                         " And AmountbyAuthority > 0  "
                If iPaymentStatus <> ChallanPaymentStatus.ALL Then masSQL = masSQL & " AND PaymentStatus  = " & iPaymentStatus
                ' In this branch the id filter applies to the rolled-up parent id, so passing a
                ' parent id takes in the amounts of all its direct children.
                If msBudgetID <> "All" Then masSQL = masSQL & " And Mst1.Id In (" & msBudgetID & ")"
                If piProposalId > 0 Then masSQL = masSQL & " And Prop.ProposalID=" & piProposalId
                If Trim(psChallanType) <> "" Then masSQL = masSQL & " And BT.ChallanType IN (" & psChallanType & ")"
                ' The same sentinel replacement as in the other branch happens here, before the
                ' date clause is chosen.
                If pdtToDate = #1/1/1900# Then pdtToDate = Now
                Select Case msFilterOn
                    Case DateType.ApprovedDate
                        masSQL = masSQL + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovedDate", " AND ", " BETWEEN ")
                    Case DateType.InwardDate
                        masSQL = masSQL + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN ")
                    Case DateType.SanctionDate
                        masSQL = masSQL + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "SanctionDate", " AND ", " BETWEEN ")
                    Case DateType.ChallanDate
                        masSQL = masSQL + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ")
                    Case DateType.PaymentDate
                        masSQL = masSQL + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "PaymentDate", " AND ", " BETWEEN ")
                End Select
                ' Grouping by Mst1 merges all children of a parent into one row, sorted by the
                ' parent description.
                masSQL = masSQL & "  group by Mst1.Id,Mst1.Description order by Mst1.Description "
            End If
            Dim ds As DataSet
            ' Both branches share this single execution. On failure the Catch logs the message and
            ' the function returns Nothing.
            ds = GetData(masSQL.ToString(), "", Nothing, "TCDataSource")
            Return ds
        Catch ex As Exception
            ErrorLog(Today, "SeBPAMS.Reports", "Reports", "GetBudgetHeadWiseFeeCollection", ex.Message)
        Finally
            masSQL = Nothing
        End Try
    End Function
End Class
