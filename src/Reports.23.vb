Imports RALNETEC.BPAMS.clsEnums
Imports RALNETEC.DataAccess

Partial Public Class Reports

    ''' <summary>
    ''' Builds one SQL SELECT over proposals and their workflow messages, runs it against
    ''' "TCDataSource" and returns the DataSet. For each filter whose argument differs from its
    ''' default ("ALL", "-1", empty or zero), it adds an AND clause. Most string filters go through
    ''' SqlIdList before being placed in the text, while miBillNo and mdTransactionArea are written
    ''' in as numbers. On any exception the error is logged and the function ends without a Return,
    ''' so the caller gets Nothing instead of a DataSet.
    ''' </summary>
    Public Function GetTransactionFileDetail(Optional ByVal pdtFromDate As DateTime = #1/1/2004#, Optional ByVal pdtToDate As DateTime = #1/1/1900#, Optional ByVal psSortOnColumn As String = " InwardDate ", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING, Optional ByVal psCaseType As String = "ALL", Optional ByVal psProposalType As String = "ALL", Optional ByVal psSactionedType As String = "ALL", Optional ByVal psZone As String = "ALL", Optional ByVal psWard As String = "ALL", Optional ByVal psPropStatus As String = "ALL", Optional ByVal psStatus As String = "ALL", Optional ByVal psDwgSubStatus As String = "ALL",
    Optional ByVal psDocSubStatus As String = "ALL", Optional ByVal psSiteSubStatus As String = "ALL", _
     Optional ByVal piCurrentDesig As String = "-1", Optional ByVal psMsgState As String = "ALL", _
    Optional ByVal psArcID As String = "ALL", Optional ByVal psSancTypeForInOut As String = "0", Optional ByVal psNorReSub As String = "0", Optional ByVal psOffType As String = "1", Optional ByVal PreFormat As String = "ALL", _
    Optional ByVal psScrBA As String = "ALL", _
  Optional ByVal BlnCurrDesgTemp As Boolean = False, Optional ByVal psOrgShortName As String = "IMC", Optional ByVal psDateFilterField As String = "BP.InwardDate", Optional ByVal mdInwardDateFlag As Boolean = True, Optional ByVal msMsgSubTypID As String = "", Optional ByVal miBillNo As Integer = 0, Optional ByVal mdTransactionArea As Double = 0, Optional ByVal msBillStatus As String = "") As DataSet
        Dim strSQL As New System.Text.StringBuilder
        ' Day allowance used by the in-time and delayed clauses near the end. It starts from
        ' DaysAllowedBySubType and is replaced only when psSactionedType picks subtype 0, 1 or 2.
        Dim strDaysFilter As String = DaysAllowedBySubType
        Try

            ' The WHERE subquery keeps, for each message, only the Message_Flow_Target row with
            ' the highest FlowID, so each file is paired with the officer and designation of its
            ' latest flow step. SancArea1 falls back in order: ProposedFloorArea when non-zero,
            ' else ProposalFloorArea when non-zero, else PlotArea; for example null, 120 and 500
            ' give 120. PreSanc is a left join, so its area columns read 0 when no previous
            ' sanction row exists. The inner join to BPA2 drops proposals with no AnnexureA2 row.
            strSQL.Append(" select Distinct BP.ProposalID,Msg.MsgSubTypID,BP.DocID,msg.MsgCreateDt,MFT.TargetID,MFT.FlowID,BP.WardID, Msg.BillNo, Msg.TransactionArea, Msg.BillDate, " & vbCrLf & _
" BP.OwnerFName,BP.ArchitectTypeName,P.Name as OfficerName,Dsg.DesignationName,Dsg.DesignationID,BP.TempNO,  " & vbCrLf & _
" BP.BCPNO as BCPNo,ReservationId, BP.InwardDate, BP.CaseTrack, BP.ApprovalDate,PreSanc.LastModified as LastModified, ProposalStatus, " & vbCrLf & _
" case ProposalStatus when 1 then 'In Process' when 2 then 'Rejected' when 3 then 'Approved' when 50 then '-' else '-' end as Status, " & vbCrLf & _
" MFT.SentDate,MD.Remarks,P.PostID, BPS.DocReceiveDate, " & vbCrLf & _
" (select LocationName from Record$Location where LocationId=BP.AreaCode) as Zone,  " & vbCrLf & _
" (select LocationName from Record$Location where LocationId=BP.WardId) as Ward,  " & vbCrLf & _
" CaseSubType,case CaseSubType when 0 then '24 Hrs' when 1 then '30 Days' when 2 then '60 Days' else '-' End as SanctionedType , BPS.DwgSubStatus as DwgSubStatus , isnull(BPS.DwgRemark,'') as DwgRemark,isnull(BPS.Remark,'') as Remark,  " & vbCrLf & _
" isnull(case BP.GutNo when 'other' then 'Other - '+BP.PlotNo else (select PlotName from BP_Colony_Plots where PlotId=BP.GutNo) End,'-')  as PlotNo,  " & vbCrLf & _
" isnull((select ColonyName from BP_ColonyMaster where ColonyId=BP.Sector),'-') as ColonyName, " & vbCrLf & _
" MD.IsCheckedOut as PreFormat, " & vbCrLf & _
" case isnull(ProposedFloorArea,0) " & vbCrLf & _
" when 0 then " & vbCrLf & _
" case isnull(ProposalFloorArea,0) when 0 then BP.PlotArea else ProposalFloorArea " & vbCrLf & _
" End " & vbCrLf & _
" else ProposedFloorArea " & vbCrLf & _
" end as SancArea1, " & vbCrLf & _
" isnull(PreSanc.TotalBuildUpArea,0) as SancArea, " & vbCrLf & _
" Isnull(PreSanc.GrossPlotAreaMini,0) as GrossPlotAreaMini, " & vbCrLf & _
" Isnull(PreSanc.ExistingFloorArea ,0) as ExistingFloorArea, " & vbCrLf & _
" 0 as TotalSlab, ResidentailFSIArea , CommercialFSIArea , IndustrialFSIArea , ConsumedFSI, OpenParking," & vbCrLf & _
" 0 as SancAreaApproved, " & vbCrLf & _
" 0 as BuiltAreaApproved, " & vbCrLf & _
" 0 as TotalSlabArea, " & vbCrLf & _
" 0 as PlotAreaApproved " & vbCrLf & _
" from BPPMC_TemplateProposals BP " & vbCrLf & _
" Inner Join Message Msg on msg.MSGID=BP.DOCID  " & vbCrLf & _
" Inner Join Message_Flow_Target MFT on MSG.MSGID=MFT.MSGID  " & vbCrLf & _
" Inner Join Message$Document MD  on MD.DOCID=MSG.MSGID  " & vbCrLf & _
" Inner Join Person P on P.PersonID=MFT.TargetID  " & vbCrLf & _
" Inner Join Designation Dsg On Dsg.DesignationID=P.DesignID  " & vbCrLf & _
" Inner Join BP_Proposal_Status BPS On BP.ProposalID=BPS.ProposalID  " & vbCrLf & _
" left join BPPMC_PrevSanctionData PreSanc on BP.ProposalId=PreSanc.ProposalId " & vbCrLf & _
" inner join BP_Proposal_AnnexureA2 BPA2 on BP.ProposalId=BPA2.ProposalId " & vbCrLf & _
" Where MFT.FLOWID IN  " & vbCrLf & _
" (select Top 1 (FlowID) From Message_Flow_Target MT Where MT.MSGID=msg.MSGID Order By FlowID DESC)  ")


            ' #1/1/1900# is the "no end date" value. It is replaced with the current time before
            ' the date range clause is built, so the default range runs from the start date up to
            ' now.
            If DateTime.Compare(pdtToDate, #1/1/1900#) = 0 Then
                pdtToDate = Now
            End If

            If Not psCaseType = "ALL" Then
                strSQL.Append(" AND BP.CaseType IN (").Append(SqlIdList(psCaseType)).Append(")")
            End If

            If Not psSactionedType = "ALL" Then
                ' Mode "3" keeps files still within their allowance and "4" keeps those beyond it.
                ' The allowance is 1, 5 or 7 days for CaseSubType 0, 1 or 2, plus the number of
                ' holidays since MSG.StartDate. For example, CaseSubType 1 started 8 days ago with
                ' 2 holidays compares 8 against 5 + 2 = 7, so "3" drops the row and "4" keeps it.
                ' For any other CaseSubType the allowance is the elapsed days themselves, so such
                ' rows always pass "3" and never pass "4".
                If psSactionedType = "3" Then
                    strSQL.Append(" AND abs(datediff(day,getdate(),MSG.StartDate)) <= (case CaseSubType when 0 then 1 when 1 then 5 when 2 then 7 else abs(datediff(day,getdate(),MSG.StartDate)) end + (select count(*) from Record$Holiday where HoliDayDate between MSG.StartDate and GetDate()))")
                ElseIf psSactionedType = "4" Then
                    strSQL.Append(" AND abs(datediff(day,getdate(),MSG.StartDate)) > (case CaseSubType when 0 then 1 when 1 then 5 when 2 then 7 else abs(datediff(day,getdate(),MSG.StartDate)) end + (select count(*) from Record$Holiday where HoliDayDate between MSG.StartDate and GetDate()))")
                Else
                    ' Any other value is taken as a subtype to match. For 0, 1 and 2 the allowance
                    ' is also set here, so the in-time and delayed clauses below use the same day
                    ' counts as modes "3" and "4".
                    strSQL.Append(" AND casesubtype = ").Append(SqlIdList(psSactionedType))
                    Select Case psSactionedType
                        Case "0"
                            strDaysFilter = "1"
                        Case "1"
                            strDaysFilter = "5"
                        Case "2"
                            strDaysFilter = "7"
                    End Select
                End If
            End If

            ' These four message filters exist only in this function. A blank subtype or bill
            ' status, or a bill number or area of zero or less, leaves that column unfiltered.
            If Trim(msMsgSubTypID) <> "" Then
                strSQL.Append(" AND Msg.MsgSubTypID In (").Append(SqlIdList(msMsgSubTypID)).Append(")")
            End If
            If miBillNo > 0 Then
                strSQL.Append(" AND Msg.BillNo =").Append(miBillNo)
            End If
            If mdTransactionArea > 0 Then
                ' The area is appended straight from the Double, so rows match only when the
                ' stored value equals its text form exactly.
                strSQL.Append(" AND Msg.TransactionArea In (").Append(mdTransactionArea).Append(")")
            End If
            If Trim(msBillStatus) <> "" Then
                strSQL.Append(" AND Msg.BillStatus In (").Append(SqlIdList(msBillStatus)).Append(")")
            End If
            If Not psZone = "ALL" Then
                strSQL.Append(" AND AreaCode = ").Append(SqlIdList(psZone))
            End If

            If Not psWard = "ALL" Then
                strSQL.Append(" AND WardId = ").Append(SqlIdList(psWard))
            End If

            If Not psProposalType = "ALL" Then
                strSQL.Append(" AND ProposalType = ").Append(SqlIdList(psProposalType))
            End If

            If Not psPropStatus = "ALL" Then
                strSQL.Append(" AND BP.ProposalStatus in (").Append(SqlIdList(psPropStatus)).Append(")")
            End If

            If Not psDwgSubStatus = "ALL" Then
                strSQL.Append(" And BPS.DwgSubStatus in(").Append(SqlIdList(psDwgSubStatus)).Append(")")
            End If

            If Not psDocSubStatus = "ALL" Then
                strSQL.Append(" And BPS.DocSubStatus in(").Append(SqlIdList(psDocSubStatus)).Append(")")
            End If

            If Not psSiteSubStatus = "ALL" Then
                strSQL.Append(" And BPS.SiteSubStatus in(").Append(SqlIdList(psSiteSubStatus)).Append(")")
            End If

            ' "-1" is the no-filter value for designation here, unlike the "ALL" used by the other
            ' string filters.
            If piCurrentDesig <> "-1" Then
                strSQL.Append(" AND Msg.CurrentDesignationId in (").Append(SqlIdList(piCurrentDesig)).Append(")")
            End If

            If Not psMsgState = "ALL" Then
                strSQL.Append(" AND Msg.state  in (").Append(SqlIdList(psMsgState)).Append(")")
            End If

            If Not psArcID = "ALL" Then
                strSQL.Append(" AND BP.ArchitectId  in (").Append(SqlIdList(psArcID)).Append(")")
            End If

            ' With the default psOffType of "1", results are limited to proposals and messages in
            ' state 1 or 50 even when no other filter is given. "2" narrows this to state 1 only,
            ' and any other value adds no state clause. These clauses are ANDed with psPropStatus
            ' and psMsgState, so conflicting values yield no rows.
            If psOffType = "1" Then 'Official Approval Status 'file should also be updated
                strSQL.Append(" AND BP.ProposalStatus in (1,50) AND Msg.State in (1,50)")
            ElseIf psOffType = "2" Then 'on file pending status
                strSQL.Append(" AND BP.ProposalStatus=1 AND Msg.State=1")
            End If

            If Not PreFormat = "ALL" Then
                strSQL.Append(" AND IsCheckedOut = ").Append(SqlIdList(PreFormat))
            End If

            ' Adds an organisation-specific set of current designations. A row passes when its
            ' document sub-status is 1 at one designation, or when the file sits at any
            ' designation in the second list. The short name is compared in upper case, and an
            ' unrecognised name gets the last set, which is the IMC set without 24 and 25.
            If BlnCurrDesgTemp Then
                If UCase(psOrgShortName) = "GMC" Then
                    strSQL.Append(" And ((BPS.DocSubStatus in(1) AND Msg.CurrentDesignationId in(8)) or Msg.CurrentDesignationId in(1,2,4,5,6))")
                ElseIf UCase(psOrgShortName) = "UMC" Then
                    strSQL.Append(" And ((BPS.DocSubStatus in(1) AND Msg.CurrentDesignationId in(4)) or Msg.CurrentDesignationId in(6,8,9,10,11))")
                ElseIf UCase(psOrgShortName) = "IMC" Then
                    strSQL.Append(" And ((BPS.DocSubStatus in(1) AND Msg.CurrentDesignationId in(4)) or Msg.CurrentDesignationId in(7,6,23,9,8,12, 24, 25))")
                ElseIf UCase(psOrgShortName) = "MH_AMT" Then
                    strSQL.Append(" And ((BPS.DocSubStatus in(1) AND Msg.CurrentDesignationId in(6)) or Msg.CurrentDesignationId in(4,5,7))")
                Else
                    strSQL.Append(" And ((BPS.DocSubStatus in(1) AND Msg.CurrentDesignationId in(4)) or Msg.CurrentDesignationId in(7,6,23,9,8,12))")
                End If
            End If

            ' psScrBA splits files around a fixed inward-date cutoff: "1" keeps those inwarded
            ' before it and "2" those from it onward. It is ignored when mdInwardDateFlag is False
            ' or psScrBA holds any other value.
            If mdInwardDateFlag = True Then
                If Not psScrBA = "ALL" Then
                    If psScrBA = "1" Then
                        strSQL.Append(" AND BP.InwardDate < '01/27/2011 00:00:00'")
                    ElseIf psScrBA = "2" Then
                        strSQL.Append(" AND BP.InwardDate >= '01/26/2011 23:59:59'")
                    End If
                End If
            End If

            ' The date range applies to the column named by psDateFilterField, so callers can
            ' filter on a field other than the inward date. By this point pdtToDate has already
            ' been resolved from the no-end-date value.
            strSQL.Append(GetDateRangeFilteration(pdtFromDate, pdtToDate, psDateFilterField, " AND ", " BETWEEN "))


            ' These clauses run only when a subtype filter was given, and they compare elapsed
            ' days with strDaysFilter plus the holidays since MSG.StartDate. For instance,
            ' psSactionedType "1" gives an allowance of 5, so a file started 6 days ago with one
            ' holiday has 6 <= 5 + 1 and counts as in time under "1". When psSactionedType is "3"
            ' or "4", strDaysFilter stays at DaysAllowedBySubType.
            If Not psSactionedType = "ALL" Then
                If psSancTypeForInOut = "1" Then
                    strSQL.Append(" AND abs(datediff(day,getdate(),MSG.StartDate)) <= (").Append(strDaysFilter).Append("+(select count(*) from Record$Holiday where HoliDayDate between MSG.StartDate and GetDate()))")
                ElseIf psSancTypeForInOut = "2" Then       'file delayed'
                    ' The delayed set is split on ReservationId: "1" keeps rows with a
                    ' ReservationId of zero or less, "2" keeps those above zero, and any other
                    ' value keeps both.
                    If psNorReSub = "1" Then           'Without resubmission'
                        strSQL.Append(" AND abs(datediff(day,getdate(),MSG.StartDate)) > (").Append(strDaysFilter).Append("+ (select count(*) from Record$Holiday where HolidayDate between MSG.StartDate and GetDate())").Append(")")
                        strSQL.Append(" AND (BP.ReservationId <= 0) ")
                    ElseIf psNorReSub = "2" Then       'resubmmitted'
                        strSQL.Append(" AND abs(datediff(day,getdate(),MSG.StartDate)) > (").Append(strDaysFilter).Append("+ (select count(*) from Record$Holiday where HolidayDate between MSG.StartDate and GetDate())").Append(")")
                        strSQL.Append(" AND (BP.ReservationId > 0) ")
                    Else
                        strSQL.Append(" AND abs(datediff(day,getdate(),MSG.StartDate)) > (").Append(strDaysFilter).Append("+ (select count(*) from Record$Holiday where HolidayDate between MSG.StartDate and GetDate())").Append(")")
                    End If
                End If
            End If

            ' psSortOnColumn passes through SqlSortColumn before being placed after ORDER BY.
            ' Every SortOrd value other than ASCENDING produces descending order.
            strSQL.Append(" Order by ").Append(SqlSortColumn(psSortOnColumn))
            If SortBy <> SortOrd.ASCENDING Then strSQL.Append(" DESC")
            Return clsDataAccessFunctions.GetData(strSQL.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            ' Only the exception message is logged and nothing is rethrown, so callers see a
            ' failed query as a Nothing result.
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "Reports", "GetTransactionFileDetail", ex.Message)
        Finally
            strSQL = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Builds an approved-file listing from the same filter arguments as GetTransactionFileDetail,
    ''' minus the message subtype, bill and area filters. It returns the DataSet from
    ''' "TCDataSource", or Nothing after logging an error. It does not join the message flow, person
    ''' or designation tables, so rows are not tied to the latest flow target. Otherwise the filter
    ''' order and meaning match the transaction query step for step.
    ''' </summary>
    Public Function GetFileApprovedDetail(Optional ByVal pdtFromDate As DateTime = #1/1/2004#, Optional ByVal pdtToDate As DateTime = #1/1/1900#, Optional ByVal psSortOnColumn As String = " InwardDate ", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING, Optional ByVal psCaseType As String = "ALL", Optional ByVal psProposalType As String = "ALL", Optional ByVal psSactionedType As String = "ALL", Optional ByVal psZone As String = "ALL", Optional ByVal psWard As String = "ALL", Optional ByVal psPropStatus As String = "ALL", Optional ByVal psStatus As String = "ALL", Optional ByVal psDwgSubStatus As String = "ALL",
Optional ByVal psDocSubStatus As String = "ALL", Optional ByVal psSiteSubStatus As String = "ALL", _
  Optional ByVal piCurrentDesig As String = "-1", Optional ByVal psMsgState As String = "ALL", _
 Optional ByVal psArcID As String = "ALL", Optional ByVal psSancTypeForInOut As String = "0", Optional ByVal psNorReSub As String = "0", Optional ByVal psOffType As String = "1", Optional ByVal PreFormat As String = "ALL", _
Optional ByVal psScrBA As String = "ALL", _
Optional ByVal BlnCurrDesgTemp As Boolean = False, Optional ByVal psOrgShortName As String = "IMC", Optional ByVal psDateFilterField As String = "BP.InwardDate", Optional ByVal mdInwardDateFlag As Boolean = True) As DataSet
        Dim strSQL As New System.Text.StringBuilder
        Dim strDaysFilter As String = DaysAllowedBySubType
        Try

            ' The inner joins to AnnexureA1, BP_Proposal_Status and AnnexureA2 drop proposals
            ' lacking any of those rows, and the A1 join adds SubDivisionLayoutDate to the output.
            ' PlotArea is returned as stored. SancArea is TotalBuildUpArea from the previous
            ' sanction data, or 0 when there is none. The trailing "Where 1=1" lets every later
            ' filter begin with AND.
            strSQL.Append(" select Distinct BP.ProposalID,Msg.MsgSubTypID,BP.DocID,msg.MsgCreateDt,BP.WardID,  " & vbCrLf & _
" BP.OwnerFName,BP.ArchitectTypeName,BP.TempNO,  " & vbCrLf & _
" BP.BCPNO as BCPNo,ReservationId, BP.InwardDate, BP.CaseTrack, BP.ApprovalDate, BPA1.SubDivisionLayoutDate, ProposalStatus, " & vbCrLf & _
" case ProposalStatus when 1 then 'In Process' when 2 then 'Rejected' when 3 then 'Approved' when 50 then '-' else '-' end as Status, " & vbCrLf & _
" (select LocationName from Record$Location where LocationId=BP.AreaCode) as Zone,  " & vbCrLf & _
" (select LocationName from Record$Location where LocationId=BP.WardId) as Ward,  " & vbCrLf & _
" CaseSubType,case CaseSubType when 0 then '24 Hrs' when 1 then '30 Days' when 2 then '60 Days' else '-' End as SanctionedType , BPS.DwgSubStatus as DwgSubStatus , isnull(BPS.DwgRemark,'') as DwgRemark,isnull(BPS.Remark,'') as Remark,  " & vbCrLf & _
" isnull(case BP.GutNo when 'other' then 'Other - '+BP.PlotNo else (select PlotName from BP_Colony_Plots where PlotId=BP.GutNo) End,'-')  as PlotNo,  " & vbCrLf & _
" isnull((select ColonyName from BP_ColonyMaster where ColonyId=BP.Sector),'-') as ColonyName, " & vbCrLf & _
"  BP.PlotArea as PlotArea, " & vbCrLf & _
" isnull(PreSanc.TotalBuildUpArea,0) as SancArea " & vbCrLf & _
" from BPPMC_TemplateProposals BP " & vbCrLf & _
" Inner Join Message Msg on msg.MSGID=BP.DOCID  " & vbCrLf & _
" Inner Join Message$Document MD  on MD.DOCID=MSG.MSGID  " & vbCrLf & _
" Inner Join BP_Proposal_AnnexureA1 BPA1 On BPA1.ProposalID=BP.ProposalID  " & vbCrLf & _
" Inner Join BP_Proposal_Status BPS On BPA1.ProposalID=BPS.ProposalID  " & vbCrLf & _
" left join BPPMC_PrevSanctionData PreSanc on BP.ProposalId=PreSanc.ProposalId " & vbCrLf & _
" inner join BP_Proposal_AnnexureA2 BPA2 on BP.ProposalId=BPA2.ProposalId " & vbCrLf & _
" Where 1=1 ")

            ' Same no-end-date handling as the transaction query: the 1900 value becomes the
            ' current time before GetDateRangeFilteration sees it.
            If DateTime.Compare(pdtToDate, #1/1/1900#) = 0 Then
                pdtToDate = Now
            End If

            If Not psCaseType = "ALL" Then
                strSQL.Append(" AND BP.CaseType IN (").Append(SqlIdList(psCaseType)).Append(")")
            End If

            ' Same rules as the transaction query. "3" and "4" test the per-subtype allowance plus
            ' holidays, and a plain subtype also sets strDaysFilter for the clauses near the end.
            If Not psSactionedType = "ALL" Then
                If psSactionedType = "3" Then
                    strSQL.Append(" AND abs(datediff(day,getdate(),MSG.StartDate)) <= (case CaseSubType when 0 then 1 when 1 then 5 when 2 then 7 else abs(datediff(day,getdate(),MSG.StartDate)) end + (select count(*) from Record$Holiday where HoliDayDate between MSG.StartDate and GetDate()))")
                ElseIf psSactionedType = "4" Then
                    strSQL.Append(" AND abs(datediff(day,getdate(),MSG.StartDate)) > (case CaseSubType when 0 then 1 when 1 then 5 when 2 then 7 else abs(datediff(day,getdate(),MSG.StartDate)) end + (select count(*) from Record$Holiday where HoliDayDate between MSG.StartDate and GetDate()))")
                Else
                    strSQL.Append(" AND casesubtype = ").Append(SqlIdList(psSactionedType))
                    Select Case psSactionedType
                        Case "0"
                            strDaysFilter = "1"
                        Case "1"
                            strDaysFilter = "5"
                        Case "2"
                            strDaysFilter = "7"
                    End Select
                End If
            End If

            If Not psZone = "ALL" Then
                strSQL.Append(" AND AreaCode = ").Append(SqlIdList(psZone))
            End If

            If Not psWard = "ALL" Then
                strSQL.Append(" AND WardId = ").Append(SqlIdList(psWard))
            End If
            If Not psProposalType = "ALL" Then
                strSQL.Append(" AND ProposalType = ").Append(SqlIdList(psProposalType))
            End If


            If Not psPropStatus = "ALL" Then
                strSQL.Append(" AND BP.ProposalStatus in (").Append(SqlIdList(psPropStatus)).Append(")")
            End If

            If Not psDwgSubStatus = "ALL" Then
                strSQL.Append(" And BPS.DwgSubStatus in(").Append(SqlIdList(psDwgSubStatus)).Append(")")
            End If

            If Not psDocSubStatus = "ALL" Then
                strSQL.Append(" And BPS.DocSubStatus in(").Append(SqlIdList(psDocSubStatus)).Append(")")
            End If

            If Not psSiteSubStatus = "ALL" Then
                strSQL.Append(" And BPS.SiteSubStatus in(").Append(SqlIdList(psSiteSubStatus)).Append(")")
            End If

            If piCurrentDesig <> "-1" Then
                strSQL.Append(" AND Msg.CurrentDesignationId in (").Append(SqlIdList(piCurrentDesig)).Append(")")
            End If

            If Not psMsgState = "ALL" Then
                strSQL.Append(" AND Msg.state  in (").Append(SqlIdList(psMsgState)).Append(")")
            End If

            If Not psArcID = "ALL" Then
                strSQL.Append(" AND BP.ArchitectId  in (").Append(SqlIdList(psArcID)).Append(")")
            End If

            ' As in the transaction query, the default psOffType of "1" restricts rows to state 1
            ' or 50 unless the caller passes another value.
            If psOffType = "1" Then 'Official Approval Status 'file should also be updated
                strSQL.Append(" AND BP.ProposalStatus in (1,50) AND Msg.State in (1,50)")
            ElseIf psOffType = "2" Then 'on file pending status
                strSQL.Append(" AND BP.ProposalStatus=1 AND Msg.State=1")
            End If


            If Not PreFormat = "ALL" Then
                strSQL.Append(" AND IsCheckedOut = ").Append(SqlIdList(PreFormat))
            End If

            ' These are the same organisation sets as in GetTransactionFileDetail. Each function
            ' holds its own copy, so a change to one list does not reach the other.
            If BlnCurrDesgTemp Then
                If UCase(psOrgShortName) = "GMC" Then
                    strSQL.Append(" And ((BPS.DocSubStatus in(1) AND Msg.CurrentDesignationId in(8)) or Msg.CurrentDesignationId in(1,2,4,5,6))")
                ElseIf UCase(psOrgShortName) = "UMC" Then
                    strSQL.Append(" And ((BPS.DocSubStatus in(1) AND Msg.CurrentDesignationId in(4)) or Msg.CurrentDesignationId in(6,8,9,10,11))")
                ElseIf UCase(psOrgShortName) = "IMC" Then
                    strSQL.Append(" And ((BPS.DocSubStatus in(1) AND Msg.CurrentDesignationId in(4)) or Msg.CurrentDesignationId in(7,6,23,9,8,12, 24, 25))")
                ElseIf UCase(psOrgShortName) = "MH_AMT" Then
                    strSQL.Append(" And ((BPS.DocSubStatus in(1) AND Msg.CurrentDesignationId in(6)) or Msg.CurrentDesignationId in(4,5,7))")
                Else
                    strSQL.Append(" And ((BPS.DocSubStatus in(1) AND Msg.CurrentDesignationId in(4)) or Msg.CurrentDesignationId in(7,6,23,9,8,12))")
                End If
            End If

            If mdInwardDateFlag = True Then
                If Not psScrBA = "ALL" Then
                    If psScrBA = "1" Then
                        strSQL.Append(" AND BP.InwardDate < '01/27/2011 00:00:00'")
                    ElseIf psScrBA = "2" Then
                        strSQL.Append(" AND BP.InwardDate >= '01/26/2011 23:59:59'")
                    End If
                End If
            End If

            ' The range is built on psDateFilterField, which defaults to BP.InwardDate, and is
            ' ANDed after all the status and designation clauses.
            strSQL.Append(GetDateRangeFilteration(pdtFromDate, pdtToDate, psDateFilterField, " AND ", " BETWEEN "))

            ' The in-time and delayed split applies only with a subtype filter. With "3" or "4"
            ' the allowance used here is DaysAllowedBySubType.
            If Not psSactionedType = "ALL" Then
                If psSancTypeForInOut = "1" Then
                    strSQL.Append(" AND abs(datediff(day,getdate(),MSG.StartDate)) <= (").Append(strDaysFilter).Append("+(select count(*) from Record$Holiday where HoliDayDate between MSG.StartDate and GetDate()))")
                ElseIf psSancTypeForInOut = "2" Then       'file delayed'
                    If psNorReSub = "1" Then           'Without resubmission'
                        strSQL.Append(" AND abs(datediff(day,getdate(),MSG.StartDate)) > (").Append(strDaysFilter).Append("+ (select count(*) from Record$Holiday where HolidayDate between MSG.StartDate and GetDate())").Append(")")
                        strSQL.Append(" AND (BP.ReservationId <= 0) ")
                    ElseIf psNorReSub = "2" Then       'resubmmitted'
                        strSQL.Append(" AND abs(datediff(day,getdate(),MSG.StartDate)) > (").Append(strDaysFilter).Append("+ (select count(*) from Record$Holiday where HolidayDate between MSG.StartDate and GetDate())").Append(")")
                        strSQL.Append(" AND (BP.ReservationId > 0) ")
                    Else
                        strSQL.Append(" AND abs(datediff(day,getdate(),MSG.StartDate)) > (").Append(strDaysFilter).Append("+ (select count(*) from Record$Holiday where HolidayDate between MSG.StartDate and GetDate())").Append(")")
                    End If
                End If
            End If

            ' Sorting follows the same rules as the transaction query; any SortOrd other than
            ' ASCENDING appends DESC.
            strSQL.Append(" Order by ").Append(SqlSortColumn(psSortOnColumn))
            If SortBy <> SortOrd.ASCENDING Then strSQL.Append(" DESC")
            Return clsDataAccessFunctions.GetData(strSQL.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            ' The error is logged under the method name "GetSummary", so entries from this
            ' function appear under that name. Nothing is rethrown, and the caller receives
            ' Nothing.
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "Reports", "GetSummary", ex.Message)
        Finally
            strSQL = Nothing

        End Try
    End Function


End Class
