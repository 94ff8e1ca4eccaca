' Builds SQL report queries over proposal, message-flow and summary views and returns each result
' as a DataSet from clsDataAccessFunctions.GetData on the "TCDataSource" source. Each function
' follows the same path: start from a fixed select list, then add a filter for each optional
' argument that differs from its "ALL", zero or -1 default, then add an InwardDate range, then run
' the text. Many list-like arguments pass through the shared SafeSqlList helper before they are
' spliced into the SQL. The functions that build their range with clsEnums.GetDateRangeFilteration
' first replace a To date of 1/1/1900 with the current time. Any exception is logged through
' clsFunctions.ErrorLog and is not rethrown, so the caller then receives the result variable as it
' was left, which is Nothing if GetData never returned.
#Region "Imports"

Imports System
Imports System.Data
Imports System.Data.OracleClient
Imports System.Text
Imports RALNETEC.DataAccess
Imports RALNETEC.Verification
#End Region

Partial Public Class Reports

#Region "Right Auth Chawadi Type Index Start"

#Region "Get Summary All Ward"
    ''' <summary>
    ''' Reads the table-valued function DBO.GetAllApprovalInMonth for the two dates and adds up its
    ''' counts per week, one row per week in ascending week order.
    ''' </summary>
    Function GetApprovalInMonth(ByVal dFromDate As Date, ByVal ToDate As Date) As DataSet
        Dim strQ As String
        Dim dsReport As DataSet
        Try
            ' The bracketed aliases contain spaces, so the DataTable columns are named "Total
            ' Files", "Pass In Rules" and so on, and callers must use those exact names.
            strQ = " Select week, Sum (Total) as [Total Files], Sum (ScrutinyCanNotDone) as [Scrutiny Can Not Done], Sum (PassInRules) as [Pass In Rules] ,   "
            strQ += " Sum (FailedInRules) as [Failed In Rules], Sum (ScrutinyPending) as [Scrutiny Pending]  "
            ' Both dates go through clsEnums.GetQuote before they are concatenated, so their text
            ' form is whatever that helper produces.
            strQ += " From DBO.GetAllApprovalInMonth(" & clsEnums.GetQuote(dFromDate, False) & "," & clsEnums.GetQuote(ToDate, False) & ") Group By week Order By Week "
            dsReport = clsDataAccessFunctions.GetData(strQ.ToString, "", Nothing, "TCDataSource")

        Catch ex As Exception
            ' dsReport is only assigned by GetData, so when that call throws, the function logs
            ' the message and returns Nothing.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetApprovalInMonth", ex.Message)
        End Try
        Return dsReport
    End Function

    ''' <summary>
    ''' Returns per-zone totals from vwSummaryForAuthority for the 24 hour, 30 day and 60 day
    ''' buckets. Each optional argument adds one filter only when it differs from its default. A To
    ''' date of 1/1/1900 means "up to now", and the From default is 12/31/2003.
    ''' </summary>
    Function GetSummaryReportForAuthority(Optional ByVal psCaseType As String = "ALL", Optional ByVal psProposalType As String = "ALL", Optional ByVal psSanctioned As String = "ALL", Optional ByVal psZone As String = "ALL", Optional ByVal psWard As String = "ALL", Optional ByVal pdtFromDate As Date = #12/31/2003#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal RptTpye As String = "0", Optional ByVal OffType As String = "1", Optional ByVal PreFormat As String = "ALL", Optional ByVal DCRCellAllPen As String = "ALL", Optional ByVal psSancLimit As SanctionLimit = SanctionLimit.ALL) As DataSet
        Dim strQ As New StringBuilder
        Dim ds As DataSet
        Dim filterVal As Integer
        Try
            ' Only the columns listed here are aggregated, so every other view column must appear
            ' in the GROUP BY added near the end.
            strQ.Append(" select ZoneId,ZoneName, ")
            strQ.Append(" sum(TotRec) as TotRec, ")

            strQ.Append(" sum(Tot24Hrs) as Tot24Hrs, ")
            strQ.Append(" sum(Tot30Days) as Tot30Days, ")
            strQ.Append(" sum(Tot60Days) as Tot60Days, ")

            strQ.Append(" sum(OverFor24Hrs) as OverFor24Hrs, ")
            strQ.Append(" sum(OverFor30Days) as OverFor30Days, ")
            strQ.Append(" sum(OverFor60Days) as OverFor60Days, ")

            strQ.Append(" sum(WarnFor24Hrs) as WarnFor24Hrs, ")
            strQ.Append(" sum(WarnFor30Days) as WarnFor30Days, ")
            strQ.Append(" sum(WarnFor60Days) as WarnFor60Days, ")

            strQ.Append(" sum(InTimeFor24Hrs) as InTimeFor24Hrs, ")
            strQ.Append(" sum(InTimeFor30Days) as InTimeFor30Days, ")
            strQ.Append(" sum(InTimeFor60Days) as InTimeFor60Days ")

            ' "where 1=1" lets every later filter start with " And ", whichever of them are
            ' present.
            strQ.Append(" from vwSummaryForAuthority where 1=1 ")
            If psCaseType <> "ALL" Then strQ.Append(" And CaseType=").Append(SafeSqlList(psCaseType))
            If psProposalType <> "ALL" Then strQ.Append(" And ProposalType=").Append(SafeSqlList(psProposalType))
            If psSanctioned <> "ALL" Then strQ.Append(" And CaseSubType=").Append(SafeSqlList(psSanctioned))
            If psSancLimit <> SanctionLimit.ALL Then
                Select Case psSancLimit
                    Case SanctionLimit.IMC
                        Select Case psSanctioned
                            Case "0" : filterVal = 3
                            Case "1" : filterVal = 30
                            Case "2" : filterVal = 60

                        End Select
                    Case SanctionLimit.NonImc
                        Select Case psSanctioned
                            Case "0" : filterVal = 3
                            Case "1" : filterVal = 30
                            Case "2" : filterVal = 60

                        End Select

                    Case SanctionLimit.SPL
                        Select Case psSanctioned
                            Case "0" : filterVal = 1
                            Case "1" : filterVal = 5
                            Case "2" : filterVal = 7

                        End Select
                End Select
            End If
            If psZone <> "ALL" Then strQ.Append(" And ZoneId=").Append(SafeSqlList(psZone))
            If psWard <> "ALL" Then strQ.Append(" And WardId=").Append(SafeSqlList(psWard))
            If PreFormat <> "ALL" Then strQ.Append(" And PreFormatted=").Append(SafeSqlList(PreFormat))
            ' DwgSubStatus takes a comma-separated list. SafeSqlList keeps its commas, so "2,3"
            ' becomes "in(2,3)".
            If DCRCellAllPen <> "ALL" Then strQ.Append(" And DwgSubStatus in(").Append(SafeSqlList(DCRCellAllPen)).Append(")")

            ' The sentinel must be replaced before the range is built. Otherwise a default call
            ' would ask for InwardDate between 12/31/2003 and 1/1/1900.
            If pdtToDate = #1/1/1900# Then pdtToDate = Now()
            strQ.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))

            ' OffType "1" accepts status 1 or 50 in both columns, "2" accepts only 1, and any
            ' other value adds no status filter.
            If OffType = "1" Then
                strQ.Append(" And ProposalStatus in (1,50) AND State in (1,50)")
            ElseIf OffType = "2" Then
                strQ.Append(" And ProposalStatus=1 AND State=1")
            End If

            ' This block adds the time-limit rule. The allowed days depend on CaseSubType, and the
            ' number of Record$Holiday dates between StartDate and now is added on top.
            If psSancLimit <> SanctionLimit.ALL Then
                Select Case psSancLimit
                    Case SanctionLimit.IMC
                        ' Example: CaseSubType 1, StartDate 32 days ago and 3 holidays in between
                        ' gives 32 <= 30 + 3, so the row is kept. For any other CaseSubType the
                        ' limit equals the elapsed days, so the test always passes.
                        strQ.Append(" AND abs(DateDiff(day,getdate(),StartDate)) <= (case CaseSubType when 0 then 3 when 1 then 30 when 2 then 60 else abs(DateDiff(day,getdate(),StartDate)) end + (select count(*) from Record$Holiday where HolidayDate between StartDate and getdate())) ")

                    Case SanctionLimit.NonImc
                        ' This is the reverse of the IMC test, keeping rows past their limit. With
                        ' the same example, 32 > 33 fails and the row is dropped. For other
                        ' CaseSubType values, elapsed > elapsed + holidays never holds, so those
                        ' rows are always excluded.
                        strQ.Append(" AND abs(DateDiff(day,getdate(),StartDate)) > (case CaseSubType when 0 then 3 when 1 then 30 when 2 then 60 else abs(DateDiff(day,getdate(),StartDate)) end + (select count(*) from Record$Holiday where HolidayDate between StartDate and getdate())) ")
                    Case SanctionLimit.SPL
                        ' The same shape as the IMC test with limits of 1, 5 and 7 days for
                        ' CaseSubType 0, 1 and 2.
                        strQ.Append(" AND abs(DateDiff(day,getdate(),StartDate)) <= (case CaseSubType when 0 then 1 when 1 then 5 when 2 then 7 else abs(DateDiff(day,getdate(),StartDate)) end + (select count(*) from Record$Holiday where HolidayDate between StartDate and getdate())) ")
                End Select
            End If

            ' The zone ordering is added only when RptTpye is "0"; grouping by zone is always added.
            If RptTpye = "0" Then strQ.Append(" group by ZoneId,ZoneShortName,ZoneName Order by ZoneShortName") Else strQ.Append(" group by ZoneId,ZoneName")

            ' The text is sent as built. The GROUP BY added last is what makes the sums above
            ' valid.
            ds = clsDataAccessFunctions.GetData(strQ.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetPendingReportLevel1IMC", ex.Message)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Lists one row per proposal message with its latest receipt date and remarks at several
    ''' designation levels. Boolean, area and day-range arguments each add a sub-select restriction
    ''' only when they are set away from their defaults.
    ''' </summary>
    Function CaseWiseDurationTALVALIX(Optional ByVal pdtFromDate As Date = #12/31/2003#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psVillage As String = "ALL", Optional ByVal psProposalType As String = "ALL", Optional ByVal psProposalUSe As String = "ALL", Optional ByVal psProposalStatus As String = "ALL", Optional ByVal psWardId As String = "ALL", Optional ByVal psCurrentDesigId As String = "ALL", Optional ByVal psEmpId As String = "ALL", Optional ByVal psStateChngeByPostId As String = "ALL", Optional ByVal blnNeedOfPerson As Boolean = True, Optional ByVal psMsgTypeID As String = "3", Optional ByVal psMsgSubTypeID As String = "ALL", Optional ByVal blnCCRec As Boolean = False, Optional ByVal blnPlinthRec As Boolean = False, Optional ByVal blnCompCertiRec As Boolean = False, Optional ByVal PlotAreaBelow As Double = 0, Optional ByVal PlotAreaAbove As Double = 0, Optional ByVal DaysLL As Double = -1, Optional ByVal DaysUL As Double = -1) As DataSet
        Dim strQ As New StringBuilder
        Dim ds As DataSet
        Try
            ' When BCPNo is empty its length is 0, so CaseNo falls back to TempNo.
            strQ.Append(" select ProposalId,DocId,case len(BCPNo) when 0 then TempNo else BCPNo end as CaseNo,CaseType,PlotArea, ")

            ' CaseType 1 shows 'New' and 2 shows 'Revised(n)' with the revision number. Any other
            ' value gives NULL.
            strQ.Append(" case CaseType when 1 then 'New' when 2 then 'Revised' + '(' + convert(varchar(100),Prop.RevNo) +')' end as SCaseType, ")

            strQ.Append(" InwardDate as ProposalInwardDate, ")


            strQ.Append(" isnull(OwnerLName,'') as RecByCFC, ")

            ' Each of these paired sub-selects takes the Message_Flow row with the highest FlowId
            ' for one target designation id (4, 3, 7, 8). That is the latest hand-off to that
            ' level, and isnull turns "never reached" into an empty value.
            strQ.Append(" isnull((select top 1 MF.InwardDate from Message_Flow MF where MF.MsgId=Prop.DocId ")
            strQ.Append(" AND MF.TargetDesignationId=4 order by MF.FlowId desc),'') as ReceivedByJE, ")

            strQ.Append(" isnull((select max(AttachedOn) from Message_Flow_Attachments where MsgId=Prop.DocId And AttachedFileName Like'%.DWG'),'') as LatestDrwAttDate, ")

            strQ.Append(" isnull((select top 1 Remarks from Message_Flow MF where MF.MsgId=Prop.DocId ")
            strQ.Append(" AND MF.TargetDesignationId=4 order by MF.FlowId desc),'') as RemarksBYJE, ")

            ' A stored InwardDate of 01/01/1900 is treated as "no date" and blanked, as
            ' ApprovalDate is below.
            strQ.Append(" isnull((select top 1 case MF.InwardDate when '01/01/1900' then '' else MF.InwardDate end  from Message_Flow MF where MF.MsgId=Prop.DocId ")
            strQ.Append(" AND MF.TargetDesignationId=3 order by MF.FlowId desc),'') as ReceivedByDE, ")

            strQ.Append(" isnull((select top 1 Remarks from Message_Flow MF where MF.MsgId=Prop.DocId ")
            strQ.Append(" AND MF.TargetDesignationId=3 order by MF.FlowId desc),'') as RemarksBYDE, ")

            strQ.Append(" isnull((select top 1 case MF.InwardDate when '01/01/1900' then '' else MF.InwardDate end from Message_Flow MF where MF.MsgId=Prop.DocId ")
            strQ.Append(" AND MF.TargetDesignationId=7 order by MF.FlowId desc),'') as ReceivedByDYCE, ")

            strQ.Append(" isnull((select top 1 Remarks from Message_Flow MF where MF.MsgId=Prop.DocId ")
            strQ.Append(" AND MF.TargetDesignationId=7 order by MF.FlowId desc),'') as RemarksBYDYCE, ")

            strQ.Append(" isnull((select top 1 case MF.InwardDate when '01/01/1900' then '' else MF.InwardDate end from Message_Flow MF where MF.MsgId=Prop.DocId ")
            strQ.Append(" AND MF.TargetDesignationId=8 order by MF.FlowId desc),'') as ReceivedByCE, ")

            strQ.Append(" isnull((select top 1 Remarks from Message_Flow MF where MF.MsgId=Prop.DocId ")
            strQ.Append(" AND MF.TargetDesignationId=8 order by MF.FlowId desc),'') as RemarksBYCE, ")


            strQ.Append(" case Prop.ApprovalDate when '01/01/1900' then '' else Prop.ApprovalDate end as ApprovedOn, ")


            strQ.Append(" DBO.LastAttacthedDwg(Prop.DocId,Prop.ApprovalDate, M.MsgSubTypId) as NoOfDays,")
            strQ.Append(" Prop.ProposalStatus as ProposalStatus, DBO.getTotalBUArea(Prop.ProposalId) as BUArea, ")
            strQ.Append(" DBO.getNoOfTenaments(Prop.ProposalId) as TotalUnits ")


            strQ.Append(" from BPPMC_TemplateProposals Prop ")
            strQ.Append(" inner join Message M on Prop.DocId=M.MsgId ")
            ' The person is found through the Message_Flow_Target row with the highest FlowId.
            ' Because this is an inner join, messages without a matching Person row drop out of
            ' the result.
            If blnNeedOfPerson Then
                strQ.Append(" Inner join Person P ON P.PostId=(select top 1 TargetPostId from Message_Flow_Target MFT where M.MsgId=MFT.MsgId order by FlowId desc) ")
            End If
            ' caseTrack 'OC' is always excluded and only current designation ids 3, 4, 5, 7 and 8
            ' are listed. psMsgTypeID defaults to "3".
            strQ.Append(" where caseTrack<>'OC' AND M.MsgTypId=" & SafeSqlList(psMsgTypeID) & " AND M.CurrentDesignationId in(3,4,5,7,8) ")


            ' These Person filters refer to alias P, so they are added only when the join above
            ' was made.
            If blnNeedOfPerson Then strQ.Append(" And P.PostId>0 AND P.DeptId=1 ")

            If psVillage <> "ALL" Then strQ.Append(" And AreaCode=").Append(SafeSqlList(psVillage))
            If psProposalType <> "ALL" Then strQ.Append(" And ProposalType=").Append(clsEnums.GetQuote(psProposalType, False))
            If psProposalUSe <> "ALL" Then strQ.Append(" And ProposedProject=").Append(clsEnums.GetQuote(psProposalUSe, False))
            If psProposalStatus <> "ALL" Then strQ.Append(" And ProposalStatus in(").Append(SafeSqlList(psProposalStatus)).Append(")")

            If psWardId <> "ALL" Then strQ.Append(" And WardId=").Append(clsEnums.GetQuote(psWardId, False))
            If psCurrentDesigId <> "ALL" Then strQ.Append(" And CurrentDesignationId=").Append(clsEnums.GetQuote(psCurrentDesigId, False))
            ' psEmpId is ignored when blnNeedOfPerson is False, because alias P does not exist
            ' then.
            If psEmpId <> "ALL" And blnNeedOfPerson Then strQ.Append(" And P.PersonId in(").Append(SafeSqlList(psEmpId)).Append(")")
            If psStateChngeByPostId <> "ALL" Then strQ.Append(" And StateChngeByPostId in(").Append(SafeSqlList(psStateChngeByPostId)).Append(")")
            If psMsgSubTypeID <> "ALL" Then strQ.Append(" And M.MsgSubTypId in(").Append(SafeSqlList(psMsgSubTypeID)).Append(")")

            ' Keeps proposals whose message subtype is 0 and that have at least one
            ' BP_SanctionDetails row.
            If blnCCRec Then
                strQ.Append(" And Prop.ProposalId in(select B.ProposalId from BPPMC_TemplateProposals B ")
                strQ.Append(" INNER Join Message M1 On B.DocId=M1.MsgId ")
                strQ.Append(" INNER Join BP_SanctionDetails Sanc On Sanc.ProposalId=B.ProposalId ")
                strQ.Append(" Where M1.MsgSubTypId=0) ")
            End If
            ' Keeps a proposal only if some child proposal (ParentProposalId = its id) has a
            ' message of subtype 1. The compound-certificate block below does the same for subtype
            ' 2.
            If blnPlinthRec Then
                strQ.Append(" And Prop.ProposalId in(select B.ProposalId from BPPMC_TemplateProposals B ")
                strQ.Append(" where B.ProposalId= ")
                strQ.Append(" (select Top 1 TmpBP.ParentProposalId from BPPMC_TemplateProposals TmpBP ")
                strQ.Append(" Inner Join Message M1 On M1.MsgId=TmpBP.DocId where M1.MsgSubTypId=1 And TmpBp.ParentProposalId=Prop.ProposalId)) ")
            End If
            If blnCompCertiRec Then
                strQ.Append(" And Prop.ProposalId in(select B.ProposalId from BPPMC_TemplateProposals B ")
                strQ.Append(" where B.ProposalId= ")
                strQ.Append(" (select Top 1 TmpBP.ParentProposalId from BPPMC_TemplateProposals TmpBP ")
                strQ.Append(" Inner Join Message M1 On M1.MsgId=TmpBP.DocId where M1.MsgSubTypId=2 And TmpBp.ParentProposalId=Prop.ProposalId)) ")
            End If

            ' Despite the argument names, both bounds compare FstStreetExitingWidth from
            ' BP_Proposal_AnnexureA1. A value of 0 disables each bound.
            If PlotAreaBelow <> 0 Then strQ.Append(" And Prop.ProposalId in(select A.ProposalId from BP_Proposal_AnnexureA1 A where FstStreetExitingWidth <").Append(PlotAreaBelow).Append(")")
            If PlotAreaAbove <> 0 Then strQ.Append(" And Prop.ProposalId in(select A.ProposalId from BP_Proposal_AnnexureA1 A where FstStreetExitingWidth >=").Append(PlotAreaAbove).Append(")")

            ' Duration_Days is summed per message. For example, DaysLL 10 with DaysUL 20 keeps
            ' messages whose total lies from 10 to 20 inclusive, and -1 disables either side.
            If DaysLL <> -1 Then strQ.Append(" AND M.MsgId in (select MessageId from Message_FlowGroupDuration group by MessageId having sum(Duration_Days)>=").Append(DaysLL).Append(")")
            If DaysUL <> -1 Then strQ.Append(" AND M.MsgId in (select MessageId from Message_FlowGroupDuration group by MessageId having sum(Duration_Days)<=").Append(DaysUL).Append(")")


            ' The range is added last, after every optional filter, and uses the proposal's
            ' InwardDate.
            If pdtToDate = #1/1/1900# Then pdtToDate = Now()
            strQ.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))

            ds = clsDataAccessFunctions.GetData(strQ.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetListofProposals", ex.Message)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Runs the stored procedure sp_FileStatus with the two dates and the integer value of the
    ''' status enum, each sent as a quoted string.
    ''' </summary>
    Function FileStatusReport_TALVALIX(Optional ByVal pdtFromDate As Date = #12/31/2003#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psProposalType As ProposalStatus = ProposalStatus.ALL) As DataSet
        Dim strQ As New StringBuilder
        Dim ds As DataSet
        Try
            ' Both dates are appended as text in a culture-independent format, and the proposal
            ' status is passed as its integer value.
            strQ.Append(" EXEC sp_FileStatus").Append("'").Append(pdtFromDate.ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)).Append("','").Append(pdtToDate.ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)).Append("','").Append(CInt(psProposalType)).Append("'")
            ' Whatever result sets the procedure returns come back in the DataSet unchanged.
            ds = clsDataAccessFunctions.GetData(strQ.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetListofProposals", ex.Message)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Returns a single totals row from vw_GenSummaryReport for the date range, optionally narrowed
    ''' to a comma-separated list of current designation ids.
    ''' </summary>
    Function GetFileStatusSummary_TALVALIX(Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psCurrentDesigID As String = "ALL", Optional ByVal psSortOnColumn As String = " InwardYearInt ", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING) As DataSet

        Dim strSQL As New StringBuilder

        Dim ds As DataSet

        Try
            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = #1/1/1900#
            End If

            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now()
            End If

            ' Both dates default to 1/1/1900, so a call with no arguments covers 1/1/1900 up to
            ' now.
            If pdtToDate = #1/1/1900# Then pdtToDate = Now()

            ' Without a GROUP BY this yields exactly one row. The first five totals become 0 when
            ' nothing matches, but the last four sums stay NULL in that case.
            strSQL.Append(" SELECT  isnull(sum(TotalInward),0) AS TotalInward , ")
            strSQL.Append(" isnull(sum(TotalSanctioned),0) AS TotalSanctioned, isnull(sum(TotalInProcess),0) as TotalInProcess , ")
            strSQL.Append(" isnull(sum(TotalApproved),0) as TotalApproved, isnull(sum(TotalNotApproved),0) as TotRejected,  ")
            strSQL.Append(" sum(TotCCGen) as TotCCGen,sum(TotPlinthGen) as TotPlinthGen,sum(TotCompCerti) as TotCompCerti,sum(TotChallan) as TotChallan ")
            strSQL.Append(" FROM vw_GenSummaryReport where 1=1 ")

            ' The list is passed through SafeSqlList, so "3, 4" becomes "3,4" inside the IN
            ' clause.
            If psCurrentDesigID <> "ALL" Then
                strSQL.Append(" AND CurrentDesignationId in (").Append(SafeSqlList(psCurrentDesigID)).Append(")")
            End If
            strSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))


            ds = clsDataAccessFunctions.GetData(strSQL.ToString, "", Nothing, "TCDataSource")


        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetSummaryReport", ex.Message)
        End Try

        Return ds

    End Function

    ''' <summary>
    ''' Returns monthly totals from vw_GenSummaryReport for the range, one row per MonthYear,
    ''' InwardYearInt, FromDate and ToDate combination.
    ''' </summary>
    Function GetSummaryReport_TALVALIX(Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psSortOnColumn As String = " InwardYearInt ", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING) As DataSet

        Dim strSQL As New StringBuilder

        Dim ds As DataSet

        Try
            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = #1/1/1900#
            End If

            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now()
            End If

            ' This has the same defaulting as the summary above, so a call with no arguments spans
            ' 1/1/1900 to the current time.
            If pdtToDate = #1/1/1900# Then pdtToDate = Now()

            strSQL.Append(" SELECT   InwardYearInt , MonthYear, isnull(sum(TotalInward),0) AS TotalInward , ")
            strSQL.Append(" isnull(sum(TotalSanctioned),0) AS TotalSanctioned, isnull(sum(TotalInProcess),0) as TotalInProcess , ")
            strSQL.Append(" isnull(sum(TotalApproved),0) as TotalApproved, isnull(sum(TotalNotApproved),0) as TotRejected,  ")
            strSQL.Append(" sum(TotCCGen) as TotCCGen,sum(TotPlinthGen) as TotPlinthGen,sum(TotCompCerti) as TotCompCerti,sum(TotChallan) as TotChallan, FromDate, ToDate ")
            strSQL.Append(" FROM vw_GenSummaryReport where 1=1 ")


            strSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))
            ' FromDate and ToDate are selected without aggregation, so they must be grouped as
            ' well. A month with two different FromDate values therefore yields two rows.
            strSQL.Append(" GROUP BY MonthYear , InwardYearInt, FromDate, ToDate ")
            ' Ordering is by InwardYearInt only. The rows for months within one year have no
            ' further ORDER BY.
            strSQL.Append(" Order BY InwardYearInt ")

            ds = clsDataAccessFunctions.GetData(strSQL.ToString, "", Nothing, "TCDataSource")


        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetSummaryReport_TALVALIX", ex.Message)
        End Try

        Return ds

    End Function

    ''' <summary>
    ''' Same monthly totals as the TALVALIX summary, but without the FromDate and ToDate columns.
    ''' </summary>
    Function GetSummaryReport_CALRERA(Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psSortOnColumn As String = " InwardYearInt ", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING) As DataSet

        ' Because FromDate and ToDate are left out, each MonthYear and InwardYearInt pair gives
        ' exactly one row, unlike the variant above.
        Dim strSQL As New StringBuilder

        Dim ds As DataSet

        Try
            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = #1/1/1900#
            End If

            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now()
            End If

            If pdtToDate = #1/1/1900# Then pdtToDate = Now()

            strSQL.Append(" SELECT   InwardYearInt , MonthYear, isnull(sum(TotalInward),0) AS TotalInward , ")
            strSQL.Append(" isnull(sum(TotalSanctioned),0) AS TotalSanctioned, isnull(sum(TotalInProcess),0) as TotalInProcess , ")
            strSQL.Append(" isnull(sum(TotalApproved),0) as TotalApproved, isnull(sum(TotalNotApproved),0) as TotRejected,  ")
            strSQL.Append(" sum(TotCCGen) as TotCCGen,sum(TotPlinthGen) as TotPlinthGen,sum(TotCompCerti) as TotCompCerti,sum(TotChallan) as TotChallan ")
            strSQL.Append(" FROM vw_GenSummaryReport where 1=1 ")

            ' The range clause is added before GROUP BY, so it filters rows before they are
            ' summed.
            strSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))
            strSQL.Append(" GROUP BY MonthYear , InwardYearInt ")
            strSQL.Append(" Order BY InwardYearInt ")

            ds = clsDataAccessFunctions.GetData(strSQL.ToString, "", Nothing, "TCDataSource")


        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetSummaryReport_TALVALIX", ex.Message)
        End Try

        Return ds

    End Function
#End Region

#End Region

    'Keeps only characters that can form a plain value or a comma separated list of values
    Private Shared Function SafeSqlList(ByVal psValue As String) As String
        ' A Nothing argument is returned as Nothing, while an empty string yields an empty string.
        If psValue Is Nothing Then Return psValue
        Dim sbValue As New StringBuilder
        For Each chValue As Char In psValue
            ' Spaces, quotes, semicolons and dashes are dropped. For example, "1, 2;--" becomes
            ' "1,2". Char.IsLetterOrDigit also accepts non-ASCII letters and digits.
            If Char.IsLetterOrDigit(chValue) OrElse chValue = ","c OrElse chValue = "."c OrElse chValue = "_"c Then sbValue.Append(chValue)
        Next
        Return sbValue.ToString
    End Function

End Class
