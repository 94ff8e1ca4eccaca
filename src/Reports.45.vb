Option Strict Off
Option Explicit On

Imports System
Imports RALNETEC.DataAccess
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
Imports System.Data.OracleClient

Partial Public Class Reports
    ''' <summary>
    ''' Used to get data in case type wise
    ''' </summary>
    ''' <param name="pdtFromDate">Date</param>
    ''' <param name="pdtToDate">Date</param>
    ''' <param name="psZoneId">String</param>
    ''' <param name="psWardId">String</param>
    ''' <param name="psCaseType">String</param>
    ''' <returns>DataSet</returns>
    ''' <remarks></remarks>
    Public Function GetAreawiseSummary(Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#, _
                            Optional ByVal psZoneId As String = "", Optional ByVal psWardId As String = "", Optional ByVal psCaseType As String = "", _
                            Optional ByVal miMsgSubTypId As Integer = 0) As DataSet
        ' Each report method in this class builds its query as one SQL string in lsSql, passes it
        ' to GetData on the "TCDataSource" source and returns the DataSet. On an exception the
        ' Catch block only logs, so the function ends without a Return and the caller gets
        ' Nothing.
        Dim lsSql As String
        Dim lsCaseType As String
        Try
            ' The case-type list is prepared once, before the query text exists, because it is
            ' needed inside the correlated CumalativeApproved subquery. Input "2,4" contains a
            ' comma and goes through GetComma; input "2" goes through SqlIdList. When psCaseType
            ' is blank, lsCaseType stays unset, but only the branches without a case-type clause
            ' run then.
            If Trim(psCaseType) <> "" Then
                'If more than one case type get then function to get comma separated case types
                If InStr(1, psCaseType, ",") > 0 Then
                    lsCaseType = GetComma(psCaseType)
                Else
                    lsCaseType = SqlIdList(psCaseType)
                End If
            End If

            ' miMsgSubTypId selects the source view and the date column behind the cumulative
            ' count. 0 uses vw_AreawiseSummary and BPS.DocReceiveDate and adds a DocRejected
            ' column. 1 uses vw_AreawiseSummaryPCC and 2 uses vw_AreawiseSummaryOCC, both with
            ' B.InwardDate. Only these three values are handled.
            If miMsgSubTypId = 0 Then

                ' The text ends inside an open correlated subquery. Whichever branch follows must
                ' append its Where clause and the closing ") as CumalativeApproved From ..." so
                ' that every view row gets a count of its own area's proposals.
                lsSql = "Select ZoneName, ZoneId, AreaName,AreaCode,SUM(TotalInward) as TotalInward, SUM(InProcess) as InProcess, SUM(PlanApprove) as PlanApprove, SUM(Approved) as Approved,SUM(Rejected) as Rejected, SUM(DocRejected) as DocRejected,(Select COUNT(B.ProposalID) From BPPMC_TemplateProposals B Inner Join BP_Proposal_Status BPS On B.ProposalID=BPS.ProposalID Inner Join Message Msg On B.DocID=Msg.MsgID "

                'If Case type selected then get propsosal case type wise
                If Trim(psCaseType) <> "" Then
                    ' The subquery is tied to the outer row by AreaCode=V.AreaCode. It is limited
                    ' by the ApprovalDate range, while the outer rows are later limited by
                    ' DocReceiveDate. So with the same From/To dates, CumalativeApproved counts
                    ' approvals in the period, whatever their receive date.
                    lsSql = lsSql & "Where AreaCode=V.AreaCode And YEAR(BPS.DocReceiveDate) >1900 And (B.ProposalID <> - 1) And MSg.MsgSubTypId=0 And CaseType IN (" & lsCaseType & ") " & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovalDate", " AND ", " BETWEEN ") & ") as CumalativeApproved From vw_AreawiseSummary V Where 1=1 "
                Else
                    lsSql = lsSql & "Where AreaCode=V.AreaCode And YEAR(BPS.DocReceiveDate) >1900 And (B.ProposalID <> - 1) And MSg.MsgSubTypId=0 " & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovalDate", " AND ", " BETWEEN ") & ") as CumalativeApproved From vw_AreawiseSummary V Where 1=1 "
                End If
            ElseIf miMsgSubTypId = 1 Then
                ' This variant has no BP_Proposal_Status join and no DocRejected sum, so callers
                ' reading that column get it only when miMsgSubTypId is 0.
                lsSql = "Select ZoneName, ZoneId, AreaName,AreaCode,SUM(TotalInward) as TotalInward, SUM(InProcess) as InProcess, SUM(PlanApprove) as PlanApprove, SUM(Approved) as Approved,SUM(Rejected) as Rejected, (Select COUNT(B.ProposalID) From BPPMC_TemplateProposals B Inner Join Message Msg On B.DocID=Msg.MsgID "
                'If Case type selected then get propsosal case type wise
                If Trim(psCaseType) <> "" Then
                    lsSql = lsSql & "Where AreaCode=V.AreaCode And YEAR(B.InwardDate) >1900 And (B.ProposalID <> - 1) And MSg.MsgSubTypId=1 And CaseType IN (" & lsCaseType & ") " & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovalDate", " AND ", " BETWEEN ") & ") as CumalativeApproved From vw_AreawiseSummaryPCC V Where 1=1 "
                Else
                    lsSql = lsSql & "Where AreaCode=V.AreaCode And YEAR(B.InwardDate) >1900 And (B.ProposalID <> - 1) And MSg.MsgSubTypId=1 " & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovalDate", " AND ", " BETWEEN ") & ") as CumalativeApproved From vw_AreawiseSummaryPCC V Where 1=1 "
                End If
            ElseIf miMsgSubTypId = 2 Then
                ' Same shape as subtype 1 but reads the OCC view and counts messages with
                ' MsgSubTypId=2.
                lsSql = "Select ZoneName, ZoneId, AreaName,AreaCode,SUM(TotalInward) as TotalInward, SUM(InProcess) as InProcess, SUM(PlanApprove) as PlanApprove, SUM(Approved) as Approved,SUM(Rejected) as Rejected, (Select COUNT(B.ProposalID) From BPPMC_TemplateProposals B Inner Join Message Msg On B.DocID=Msg.MsgID "
                'If Case type selected then get propsosal case type wise
                If Trim(psCaseType) <> "" Then
                    lsSql = lsSql & "Where AreaCode=V.AreaCode And YEAR(B.InwardDate) >1900 And (B.ProposalID <> - 1) And MSg.MsgSubTypId=2 And CaseType IN (" & lsCaseType & ") " & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovalDate", " AND ", " BETWEEN ") & ") as CumalativeApproved From vw_AreawiseSummaryOCC V Where 1=1 "
                Else
                    lsSql = lsSql & "Where AreaCode=V.AreaCode And YEAR(B.InwardDate) >1900 And (B.ProposalID <> - 1) And MSg.MsgSubTypId=2 " & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovalDate", " AND ", " BETWEEN ") & ") as CumalativeApproved From vw_AreawiseSummaryOCC V Where 1=1 "
                End If
            End If

            'Date filtered on DocReceiveDate
            lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "DocReceiveDate", " AND ", " BETWEEN ")


            'Add Zone Filter
            If Trim(psZoneId) <> "" Then
                ' The zone filter goes on the outer view only. The CumalativeApproved subquery
                ' stays per area and does not see this filter.
                lsSql = lsSql & " And ZoneId IN (" & SqlIdList(psZoneId) & ")"
            End If

            'Add Ward Filter
            If Trim(psWardId) <> "" Then
                ' The ward list is matched against AreaCode, the same column the subquery
                ' correlates on.
                lsSql = lsSql & " And AreaCode IN (" & SqlIdList(psWardId) & ")"
            End If

            'Add Case Type Filter
            If Trim(psCaseType) <> "" Then
                'If more than one case type get then function to get comma separated case types
                If InStr(1, psCaseType, ",") > 0 Then
                    ' Reassigning psCaseType only changes the local copy, because the parameter is
                    ' ByVal. The caller's value is untouched.
                    psCaseType = GetComma(psCaseType)
                    lsSql = lsSql & " And CaseType IN (" & psCaseType & ")"
                Else
                    ' A single case type is compared with "=" rather than IN. This relies on
                    ' SqlIdList yielding one SQL literal for input without a comma.
                    lsSql = lsSql & " And CaseType =" & SqlIdList(psCaseType)
                End If
            End If


            'Add Group BY And Order BY Clause
            lsSql = lsSql & " Group By ZoneName, AreaName, Zoneid, AreaCode "
            ' The Group By just above lists exactly the four non-aggregated columns of the Select.
            ' A column added to the Select without being added there makes the query fail, and the
            ' failure is only logged.
            lsSql = lsSql & " Order By ZoneName, AreaName "

            'Get data
            Return clsDataAccessFunctions.GetData(lsSql.ToString(), "", Nothing, "TCDataSource")
        Catch oExcep As Exception
            ' The message goes to ErrorLog with the method name. No exception reaches the caller,
            ' so a Nothing result is the only sign of failure.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetAreawiseSummary", oExcep.Message)
        Finally
            ' Finally runs after the Return expression has been evaluated, so clearing lsSql
            ' cannot affect the query already sent.
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Used on Proposal TC login
    ''' To get proposal count wise
    ''' </summary>
    ''' <param name="pdtFromDate">Date</param>
    ''' <param name="pdtToDate">Date</param>
    ''' <param name="psZoneId">String</param>
    ''' <param name="psWardId">String</param>
    ''' <param name="psProposalStatus">String</param>
    ''' <param name="penDateTypeFilterOn">String</param>
    ''' <param name="psCaseType">String</param>
    ''' <returns>DataSet</returns>
    ''' <remarks></remarks>
    Public Function GetAreawiseDetails(Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#, _
                            Optional ByVal psZoneId As String = "", Optional ByVal psWardId As String = "", Optional ByVal psProposalStatus As String = "", _
                            Optional ByVal penDateTypeFilterOn As DateType = DateType.DocReceivedDate, _
                            Optional ByVal psCaseType As String = "", _
                            Optional ByVal miMsgSubTypId As Integer = 0, _
                            Optional ByVal psDwgSubStatus As String = "") As DataSet
        ' lsSql is filled by one of three subtype branches; the common filters, the date filter
        ' and Order By are then appended to it.
        Dim lsSql As String
        Try

            ' Subtype 0 joins BP_Proposal_Status and returns its DocReceiveDate, Status and
            ' DwgSubStatus. Subtypes 1 and 2 alias PROP.InwardDate as DocReceiveDate, so the grid
            ' column name stays the same, but they return no Status or DwgSubStatus columns.
            If miMsgSubTypId = 0 Then
                ' RL is the proposal's area, RL1 its parent and RL2 the grandparent, which is
                ' reported as the zone. The FlowID subquery keeps only the flow target with the
                ' highest FlowID for each message, so each proposal yields its latest holder. The
                ' left joins keep the row even when that target has no Person or Designation
                ' match, and '$' in the person name is shown as a space.
                lsSql = "Select PROP.ProposalID, PROP.BCPNO, Replace(P.Name,'$',' ') as OfficerName , Dsg.DesignationName, " & _
                    "RL.LocationName as Area, RL2.LocationName as ZoneName, DocReceiveDate,PROP.ApprovalDate, " & _
                    "MSG.MsgCreateDt, PROP.OwnerFName, ArchitectTypeName, RL2.LocationID as ZoneId, " & _
                    "PROP.AreaCode, DBO.getCaseType(PROP.ProposalID) as CaseType, DBO.GetProposalStatus(PROP.ProposalID) as ProposalStatus, " & _
                    "PROP.ProposalStatus as Status, PS.DwgSubStatus, " & _
                    "DBO.GetProposalType(PROP.ProposalID) as ProposalType, DBO.getPropertyAddress(PROP.ProposalID) as Address, PROP.PlotArea, " & _
                    "Msg.StartDate, DBO.getBuildingFSI(PROP.ProposalId) as FSI, PROP.ReservationID as ResubCount, DBO.GetDCRCellOfficerName(PROP.ProposalID) as DCRCellOfficerName, " & _
                    "PROP.CaseType as CaseTypeId, Dsg.DesignationID " & _
                    "FROM dbo.BPPMC_TemplateProposals PROP " & _
                    "Inner Join Record$Location RL On RL.LocationID=PROP.AreaCode " & _
                    "Inner Join Record$Location RL1 On RL1.LocationID=RL.ParentLocationID " & _
                    "Inner Join Record$Location RL2 On RL2.LocationID=RL1.ParentLocationID " & _
                    "Inner Join BP_Proposal_Status PS On PROP.ProposalID=PS.ProposalID " & _
                    "Inner Join Message Msg On PROP.DocID=Msg.MsgID " & _
                    "Inner Join Message_Flow_Target MFT on MSG.MSGID=MFT.MSGID " & _
                    "Left Outer join Person P On P.PersonId=MFT.TargetId Left Outer Join Designation Dsg On Dsg.DesignationID=P.DesignID " & _
                    "Where MFT.FLOWID IN ( select Top 1 (FlowID) From Message_Flow_Target MT Where MT.MSGID=msg.MSGID Order By FlowID DESC) " & _
                    "And (PROP.ProposalID <> - 1) And MSg.MsgSubTypId=0 And YEAR(DocReceiveDate)>1900 "
            ElseIf miMsgSubTypId = 1 Then
                ' Identical to the subtype 0 text except that PROP.InwardDate replaces
                ' DocReceiveDate, the Status join is absent, and the subtype filter is
                ' MsgSubTypId=1.
                lsSql = "Select PROP.ProposalID, PROP.BCPNO, Replace(P.Name,'$',' ') as OfficerName , Dsg.DesignationName, " & _
                    "RL.LocationName as Area, RL2.LocationName as ZoneName, PROP.InwardDate as DocReceiveDate,PROP.ApprovalDate, " & _
                    "MSG.MsgCreateDt, PROP.OwnerFName, ArchitectTypeName, RL2.LocationID as ZoneId, " & _
                    "PROP.AreaCode, DBO.getCaseType(PROP.ProposalID) as CaseType, DBO.GetProposalStatus(PROP.ProposalID) as ProposalStatus, " & _
                    "DBO.GetProposalType(PROP.ProposalID) as ProposalType, DBO.getPropertyAddress(PROP.ProposalID) as Address, PROP.PlotArea, " & _
                    "Msg.StartDate, DBO.getBuildingFSI(PROP.ProposalId) as FSI, PROP.ReservationID as ResubCount, " & _
                    "DBO.GetDCRCellOfficerName(PROP.ProposalID) as DCRCellOfficerName, PROP.CaseType as CaseTypeId, " & _
                    "Dsg.DesignationID " & _
                    "FROM dbo.BPPMC_TemplateProposals PROP " & _
                    "Inner Join Record$Location RL On RL.LocationID=PROP.AreaCode " & _
                    "Inner Join Record$Location RL1 On RL1.LocationID=RL.ParentLocationID " & _
                    "Inner Join Record$Location RL2 On RL2.LocationID=RL1.ParentLocationID " & _
                    "Inner Join Message Msg On PROP.DocID=Msg.MsgID " & _
                    "Inner Join Message_Flow_Target MFT on MSG.MSGID=MFT.MSGID " & _
                    "Left Outer join Person P On P.PersonId=MFT.TargetId Left Outer Join Designation Dsg On Dsg.DesignationID=P.DesignID " & _
                    "Where MFT.FLOWID IN ( select Top 1 (FlowID) From Message_Flow_Target MT Where MT.MSGID=msg.MSGID Order By FlowID DESC) " & _
                    "And (PROP.ProposalID <> - 1) And MSg.MsgSubTypId=1 And YEAR(Prop.InwardDate)>1900 "
            ElseIf miMsgSubTypId = 2 Then
                ' Same as the subtype 1 text, apart from filtering on MsgSubTypId=2.
                lsSql = "Select PROP.ProposalID, PROP.BCPNO, Replace(P.Name,'$',' ') as OfficerName , Dsg.DesignationName, " & _
                    "RL.LocationName as Area, RL2.LocationName as ZoneName, PROP.InwardDate as DocReceiveDate,PROP.ApprovalDate, " & _
                    "MSG.MsgCreateDt, PROP.OwnerFName, ArchitectTypeName, RL2.LocationID as ZoneId, " & _
                    "PROP.AreaCode, DBO.getCaseType(PROP.ProposalID) as CaseType, DBO.GetProposalStatus(PROP.ProposalID) as ProposalStatus, " & _
                    "DBO.GetProposalType(PROP.ProposalID) as ProposalType, DBO.getPropertyAddress(PROP.ProposalID) as Address, PROP.PlotArea, " & _
                    "Msg.StartDate, DBO.getBuildingFSI(PROP.ProposalId) as FSI, PROP.ReservationID as ResubCount, " & _
                    "DBO.GetDCRCellOfficerName(PROP.ProposalID) as DCRCellOfficerName, PROP.CaseType as CaseTypeId, " & _
                    "Dsg.DesignationID " & _
                    "FROM dbo.BPPMC_TemplateProposals PROP " & _
                    "Inner Join Record$Location RL On RL.LocationID=PROP.AreaCode " & _
                    "Inner Join Record$Location RL1 On RL1.LocationID=RL.ParentLocationID " & _
                    "Inner Join Record$Location RL2 On RL2.LocationID=RL1.ParentLocationID " & _
                    "Inner Join Message Msg On PROP.DocID=Msg.MsgID " & _
                    "Inner Join Message_Flow_Target MFT on MSG.MSGID=MFT.MSGID " & _
                    "Left Outer join Person P On P.PersonId=MFT.TargetId Left Outer Join Designation Dsg On Dsg.DesignationID=P.DesignID " & _
                    "Where MFT.FLOWID IN ( select Top 1 (FlowID) From Message_Flow_Target MT Where MT.MSGID=msg.MSGID Order By FlowID DESC) " & _
                    "And (PROP.ProposalID <> - 1) And MSg.MsgSubTypId=2 And YEAR(Prop.InwardDate)>1900 "
            End If

            'filter on zone is selected
            If Trim(psZoneId) <> "" Then
                ' The zone is filtered on RL2.LocationID, the grandparent location, because there
                ' is no zone column on the proposal itself.
                lsSql = lsSql & " And RL2.LocationID IN (" & SqlIdList(psZoneId) & ")"
            End If

            'filter on Ward is selected
            If Trim(psWardId) <> "" Then
                ' The ward list is matched directly against the proposal's AreaCode.
                lsSql = lsSql & " And AreaCode IN (" & SqlIdList(psWardId) & ")"
            End If

            'filter on proposal status is selected
            If Trim(psProposalStatus) <> "" Then
                lsSql = lsSql & " And ProposalStatus IN (" & SqlIdList(psProposalStatus) & ")"
            End If

            'filter on dwg sub status is selected
            If Trim(psDwgSubStatus) <> "" Then
                ' DwgSubStatus is tested through a subquery on BP_Proposal_Status instead of the
                ' PS alias. This lets the filter work for subtypes 1 and 2, whose queries do not
                ' join that table.
                lsSql = lsSql & " And PROP.ProposalID IN (Select ProposalID From BP_Proposal_Status PS Where PS.DwgSubStatus IN (" & SqlIdList(psDwgSubStatus) & "))"
            End If

            'Add Case Type Filter
            If Trim(psCaseType) <> "" Then
                'If more than one case type get then function to get comma separated case types
                If InStr(1, psCaseType, ",") > 0 Then
                    ' The case-type filter is built here, after the other filters, using the same
                    ' comma rule as the summary reports. "3,6" becomes an IN list; "3" becomes
                    ' "CaseType =" followed by a single value.
                    psCaseType = GetComma(psCaseType)
                    lsSql = lsSql & " And CaseType IN (" & psCaseType & ")"
                Else
                    lsSql = lsSql & " And CaseType =" & SqlIdList(psCaseType)
                End If
            End If


            'Date filtered on DocReceived Or ApprovalDate As per selection
            If penDateTypeFilterOn = DateType.DocReceivedDate Then
                ' The receive-date filter must use the column each branch actually selects from:
                ' DocReceiveDate for subtype 0 and PROP.InwardDate for 1 and 2. A DateType other
                ' than the two tested here adds no date filter at all.
                If miMsgSubTypId = 0 Then
                    lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "DocReceiveDate", " AND ", " BETWEEN ")
                Else
                    lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "PROP.InwardDate", " AND ", " BETWEEN ")
                End If
            ElseIf penDateTypeFilterOn = DateType.ApprovalDate Then
                ' ApprovalDate comes from PROP in every branch, so no subtype switch is needed.
                lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovalDate", " AND ", " BETWEEN ")
            End If

            'Add Order BY Clause
            lsSql = lsSql & " Order By ZoneName, Area "

            'Get data
            Return clsDataAccessFunctions.GetData(lsSql.ToString(), "", Nothing, "TCDataSource")
        Catch oExcep As Exception
            ' Logged under the same form name as the other reports; the caller receives Nothing.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetAreawiseDetails", oExcep.Message)
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Used on DCR Cell TC login
    ''' To get proposal count wise to performance of officer count
    ''' for login officers 
    ''' </summary>
    ''' <param name="pdtFromDate">Date</param>
    ''' <param name="pdtToDate">Date</param>
    ''' <returns>DataSet</returns>
    ''' <remarks></remarks>
    Public Function DCRCellOfficerSummary(Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#) As DataSet
        ' This report has no zone, ward or case-type inputs; only the InwardDate range narrows the
        ' view.
        Dim lsSql As String
        Try

            ' Pendency counts per location, summed from VW_OfficerDCRCellPendency; the Group By
            ' appended below matches the three non-aggregated columns.
            lsSql = "Select LocationName, LocationId, AreaCode, SUM(PlotPending) as PlotPending, SUM(PlotReject) as PlotReject, " & _
                            "SUM(PlotVerify) as PlotVerify, SUM(ScrutinyPending) as ScrutinyPending, SUM(FaildInRules) as FaildInRules, " & _
                            "SUM(ScrutinyCanNotDone) as ScrutinyCanNotDone,  SUM(SE) as SE, SUM(BC) as BC, SUM(BO) as BO, SUM(TotalRejected) as TotalRejected, " & _
                            "SUM(TotalApproved) as TotalApproved, SUM(Consultant) as Consultant " & _
                            "From  VW_OfficerDCRCellPendency Where 1=1 "

            ' The From date keeps the 1/1/1900 default unless the caller supplies one.
            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = #1/1/1900#
            End If

            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now()
            End If

            ' The default To date of 1/1/1900 is replaced by Now. For example, a call with no
            ' arguments covers everything from 1/1/1900 up to the moment of the call.
            If pdtToDate = #1/1/1900# Then
                pdtToDate = Now()
            End If

            'Date filtered on InwardDate
            lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN ")

            'Add Group BY And Order BY Clause
            lsSql = lsSql & " Group BY LocationName,LocationId, AreaCode Order By LocationId "

            'Get data
            Return clsDataAccessFunctions.GetData(lsSql.ToString(), "", Nothing, "TCDataSource")
        Catch oExcep As Exception
            ' Failure is logged and the function returns Nothing.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "DCRCellOfficerSummary", oExcep.Message)
        Finally
            lsSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Used on DCR Cell TC login
    ''' To get  TC wise proposal count which are over due
    ''' </summary>
    ''' <param name="pdtFromDate">Date</param>
    ''' <param name="pdtToDate">Date</param>
    ''' <returns>DataSet</returns>
    ''' <remarks></remarks>
    Public Function OverDueProposalSummary(Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, _
                                           Optional msFilter As String = "") As DataSet
        ' The query is a Union of two halves, and both halves must get the same filter text and
        ' date range.
        Dim lsSql As String
        Try

            ' Hrs, Days1 and Days2 from vwOverdueProposal are summed per location and reported as
            ' Total24Hrs, Total30Days and Total60Days.
            lsSql = "Select AreaCode, LocationName,LocationShortName, SUM(Hrs) as Total24Hrs, SUM(Days1) as Total30Days, " & _
                    "SUM(Days2) as Total60Days From vwOverdueProposal Where 1=1  "

            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = #1/1/1900#
            End If
            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now()
            End If
            ' As in DCRCellOfficerSummary, an unspecified To date of 1/1/1900 becomes Now before
            ' the range is applied.
            If pdtToDate = #1/1/1900# Then
                pdtToDate = Now()
            End If
            ' msFilter is inserted as SQL text after "And", so callers must pass a complete
            ' predicate over the view's columns. Because it is appended again in the second half,
            ' it must also be valid inside the Not In subquery.
            If Trim(msFilter) <> "" Then
                lsSql = lsSql & " And " & msFilter
            End If
            'Date filtered on DocReceiveDate
            lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "DocReceiveDate", " AND ", " BETWEEN ")

            'Add Group BY Clause
            lsSql = lsSql & " Group By AreaCode, LocationName, LocationShortName "

            'Add the zones having no overdue proposals in the date range
            lsSql = lsSql & "Union Select Zoneid, ZoneName as LocationName, WardName as LocationShortName, 0 as Total24Hrs, " & _
                            "0 as Total30Days, 0 as Total60Days From TempLocation  Where ZoneId Not In (Select  AreaCode " & _
                            "From [vwOverdueProposal] Where 1=1 "

            ' These checks repeat the earlier normalization. The dates were already adjusted
            ' above, so the second half receives the same range as the first.
            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = #1/1/1900#
            End If

            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now()
            End If

            If pdtToDate = #1/1/1900# Then
                pdtToDate = Now()
            End If

            ' The same caller filter is applied inside Not In. This keeps the zero rows to exactly
            ' the locations the first half found nothing for. For example, if location 7 has
            ' overdue rows in range, it comes only from the first half; otherwise TempLocation
            ' supplies it with all three counts at 0.
            If Trim(msFilter) <> "" Then
                lsSql = lsSql & " And " & msFilter
            End If

            'Date filtered on DocReceiveDate
            lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "DocReceiveDate", " AND ", " BETWEEN ")
            ' The parenthesis closes the Not In subquery opened in the Union text. Order By then
            ' sorts the combined result by LocationShortName, which is WardName in the zero rows.
            lsSql = lsSql & " ) Order by LocationShortName "

            'Get data
            Return clsDataAccessFunctions.GetData(lsSql.ToString(), "", Nothing, "TCDataSource")
        Catch oExcep As Exception
            ' Logged like the other reports; no exception reaches the caller.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "OverDueProposalSummary", oExcep.Message)
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Used on Proposal TC login
    ''' To get proposal count Architect wise
    ''' </summary>
    ''' <param name="pdtFromDate">Date</param>
    ''' <param name="pdtToDate">Date</param>
    ''' <param name="psArchitectId">String</param>
    ''' <param name="psCaseType">String</param>
    ''' <param name="psZoneId">String</param>
    ''' <param name="psWardId">String</param>
    ''' <returns>DataSet</returns>
    ''' <remarks></remarks>
    Public Function GetArchitectProposalSummary(Optional ByVal pdtFromDate As Date = #1/1/2004#, _
                                                Optional ByVal pdtToDate As Date = #1/1/1900#, _
                                                Optional ByVal psArchitectId As String = "", _
                                                Optional ByVal psCaseType As String = "", _
                                                Optional ByVal psZoneId As String = "", _
                                                Optional ByVal psWardId As String = "", _
                                                Optional ByVal miMsgSubTypId As Integer = 0) As DataSet
        ' This report follows the GetAreawiseSummary pattern but groups by architect, and its
        ' cumulative subquery is fixed to MsgSubTypId=0.
        Dim lsSql As String
        Dim lsCaseType As String
        Try
            ' The case-type list is prepared once for the correlated subquery, using the same
            ' rule: a comma sends the input through GetComma, otherwise through SqlIdList.
            If Trim(psCaseType) <> "" Then
                'If more than one case type get then function to get comma separated case types
                If InStr(1, psCaseType, ",") > 0 Then
                    lsCaseType = GetComma(psCaseType)
                Else
                    lsCaseType = SqlIdList(psCaseType)
                End If
            End If
            ' The open subquery counts approved proposals per architect and is closed by the next
            ' append with ") as CumalativeApproved". It joins BP_Proposal_Status so that only
            ' proposals with a real receive year are counted.
            lsSql = "Select ArchitectId, ArchitectName,SUM(TotalInward) as TotalInward, SUM(InProcess) as InProcess, SUM(PlanApprove) as PlanApprove, SUM(Approved) as Approved,SUM(Rejected) as Rejected, SUM(DocRejected) as DocRejected,(Select COUNT(B.ProposalID) From BPPMC_TemplateProposals B Inner Join BP_Proposal_Status BPS On B.ProposalID=BPS.ProposalID Inner Join Message Msg On B.DocID=Msg.MsgID "

            'If Case type selected then get propsosal case type wise
            If Trim(psCaseType) <> "" Then
                ' The correlation is ArchitectId=V.ArchitectId. The ApprovalDate range applies
                ' inside the subquery, while the DocReceiveDate range appended next applies to the
                ' view's rows.
                lsSql = lsSql & "Where ArchitectId=V.ArchitectId And YEAR(BPS.DocReceiveDate) >1900 And (B.ProposalID <> - 1) And MSg.MsgSubTypId=0 And CaseType IN (" & lsCaseType & ") " & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovalDate", " AND ", " BETWEEN ") & ") as CumalativeApproved From vw_ArchitectProposalSummary V Where 1=1 "
            Else
                lsSql = lsSql & "Where ArchitectId=V.ArchitectId And YEAR(BPS.DocReceiveDate) >1900 And (B.ProposalID <> - 1) And MSg.MsgSubTypId=0 " & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovalDate", " AND ", " BETWEEN ") & ") as CumalativeApproved From vw_ArchitectProposalSummary V Where 1=1 "
            End If

            'Date filtered on DocReceiveDate
            lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "DocReceiveDate", " AND ", " BETWEEN ")

            'Add Architect Filter
            If Trim(psArchitectId) <> "" Then
                ' Architect, zone and ward filters restrict only the outer rows. The cumulative
                ' count for a shown architect still spans every zone and ward.
                lsSql = lsSql & " And ArchitectId IN (" & SqlIdList(psArchitectId) & ")"
            End If

            'Add Zone Filter
            If Trim(psZoneId) <> "" Then
                lsSql = lsSql & " And ZoneId IN (" & SqlIdList(psZoneId) & ")"
            End If

            'Add Ward Filter
            If Trim(psWardId) <> "" Then
                lsSql = lsSql & " And AreaCode IN (" & SqlIdList(psWardId) & ")"
            End If

            'Add Case Type Filter
            If Trim(psCaseType) <> "" Then
                'If more than one case type get then function to get comma separated case types
                If InStr(1, psCaseType, ",") > 0 Then
                    ' ByVal makes this reassignment local; the IN list repeats the case types
                    ' already used inside the subquery, so both parts see the same selection.
                    psCaseType = GetComma(psCaseType)
                    lsSql = lsSql & " And CaseType IN (" & psCaseType & ")"
                Else
                    lsSql = lsSql & " And CaseType =" & SqlIdList(psCaseType)
                End If
            End If

            'Add Group BY And Order BY Clause
            lsSql = lsSql & " Group By ArchitectId, ArchitectName  Order By ArchitectName "

            'Get data
            Return clsDataAccessFunctions.GetData(lsSql.ToString(), "", Nothing, "TCDataSource")
        Catch oExcep As Exception
            ' Failure is logged and Nothing is returned to the caller.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetArchitectProposalSummary", oExcep.Message)
        Finally
            ' Finally clears the string after the Return value has already been produced.
            lsSql = Nothing
        End Try
    End Function

End Class
