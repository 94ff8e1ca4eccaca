#Region "Imports"
Imports System.Data.OleDb
Imports RALNETEC.DataAccess
Imports System.Data.SqlClient
Imports System.Text

#End Region
Partial Public Class Reports

    ' The days a file may take at its desk by its CaseSubType (0, 1, 2); any other sub-type is given the days it has taken.
    Private Const DaysAllowedBySubType As String = "(case CaseSubType when 0 then 1 when 1 then 5 when 2 then 7 else abs(datediff(day,getdate(),MSG.StartDate)) end)"

    ''***************************************************************************************************************''
    ''****************************************Report By Sanctioning Time Frame*******************************************''
    ''***************************************************************************************************************''

    Public Function GetFileScrDetailInwardBU(Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal _
               pdtToDate As Date = #1/1/1900#, Optional ByVal psSortOnColumn As String = " InwardDate ", _
               Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING, Optional ByVal psCaseType As String = "ALL", _
               Optional ByVal psProposalType As String = "ALL", Optional ByVal psSactionedType As String = "ALL", _
               Optional ByVal psZone As String = "ALL", Optional ByVal psWard As String = "ALL", _
               Optional ByVal psPropStatus As String = "ALL", Optional ByVal psStatus As String = "ALL", _
               Optional ByVal psDwgSubStatus As String = "ALL", Optional ByVal psDocSubStatus As String = "ALL", _
               Optional ByVal psSiteSubStatus As String = "ALL", Optional ByVal piCurrentDesig As String = "-1", _
               Optional ByVal psMsgState As String = "ALL", Optional ByVal psArcID As String = "ALL", _
               Optional ByVal psSancTypeForInOut As String = "0", _
               Optional ByVal psNorReSub As String = "0", Optional ByVal psOffType As String = "1", _
               Optional ByVal PreFormat As String = "ALL", Optional ByVal psScrBA As String = "ALL", Optional ByVal BlnCurrDesgTemp As Boolean = False, Optional ByVal psOrgShortName As String = "IMC", Optional ByVal psDateFilterField As String = "BP.InwardDate", Optional ByVal mdInwardDateFlag As Boolean = True, Optional ByVal msMsgSubTypID As String = "", Optional ByVal miBillNo As Integer = 0, Optional ByVal mdTransactionArea As Double = 0, Optional ByVal msBillStatus As String = "") As DataSet
        ' Holds the result of GetData. It stays Nothing if any step in the Try block throws, so
        ' callers get Nothing back on failure.
        Dim dsReports As DataSet
        ' The SQL text is built in order: the base SELECT and its WHERE clause first, then each
        ' optional filter, then ORDER BY. Every filter starts with AND, so it must be appended
        ' after the base WHERE and before the ORDER BY.
        Dim lsQueries As StringBuilder = New Text.StringBuilder
        ' Starts as the per-row CASE expression, so each row is measured against its own
        ' sub-type's allowance. It is replaced by a literal only when the caller picks one
        ' sub-type, 0, 1 or 2, below.
        Dim days As String = DaysAllowedBySubType
        Try

            ' The base query joins each proposal to its message, flow targets, document, officer,
            ' designation and annexure/status rows. The WHERE keeps only the flow target with the
            ' highest FlowID per message, so each file is listed once with its current holder.
            ' SancArea1 falls back in turn from ProposedFloorArea to ProposalFloorArea to
            ' PlotArea, each step taken when the previous one is null or 0. For example, 0, 0 and
            ' 300 gives 300. The three approved-area subqueries split by case. SancAreaApproved
            ' applies when a positive TotalBuildUpArea exists, using ProposedFloorArea for
            ' CaseType '2'. BuiltAreaApproved applies when there is no positive built-up area but
            ' ProposalFloorArea is above 0. PlotAreaApproved applies when neither exists but
            ' PlotArea is above 0. Each is wrapped in Isnull, so no matching row yields 0.
            lsQueries.Append(" select Distinct BP.ProposalID,Msg.MsgSubTypID,BP.DocID,msg.MsgCreateDt,MFT.TargetID,MFT.FlowID,BP.WardID, Msg.BillNo, Msg.TransactionArea, Msg.BillDate, " & vbCrLf &
                             " BP.OwnerFName,BP.ArchitectTypeName,P.Name as OfficerName,Dsg.DesignationName,Dsg.DesignationID,BP.TempNO,  " & vbCrLf &
                             " BP.BCPNO as BCPNo,ReservationId, BP.InwardDate, BP.CaseTrack, BP.ApprovalDate,PreSanc.LastModified as LastModified,BPA1.SubDivisionLayoutDate, ProposalStatus, " & vbCrLf &
                             " case ProposalStatus when 1 then 'In Process' when 2 then 'Rejected' when 3 then 'Approved' when 50 then '-' else '-' end as Status, " & vbCrLf &
                             " MFT.SentDate,MD.Remarks,P.PostID, BPS.DocReceiveDate, " & vbCrLf &
                             " (select LocationName from Record$Location where LocationId=BP.AreaCode) as Zone,  " & vbCrLf &
                             " (select LocationName from Record$Location where LocationId=BP.WardId) as Ward,  " & vbCrLf &
                             " CaseSubType,case CaseSubType when 0 then '24 Hrs' when 1 then '30 Days' when 2 then '60 Days' else '-' End as SanctionedType , BPS.DwgSubStatus as DwgSubStatus , isnull(BPS.DwgRemark,'') as DwgRemark,isnull(BPS.Remark,'') as Remark,  " & vbCrLf &
                             " isnull(case BP.GutNo when 'other' then 'Other - '+BP.PlotNo else (select PlotName from BP_Colony_Plots where PlotId=BP.GutNo) End,'-')  as PlotNo,  " & vbCrLf &
                             " isnull((select ColonyName from BP_ColonyMaster where ColonyId=BP.Sector),'-') as ColonyName, " & vbCrLf &
                             " MD.IsCheckedOut as PreFormat, " & vbCrLf &
                             " case isnull(ProposedFloorArea,0) " & vbCrLf &
                             " when 0 then " & vbCrLf &
                             " case isnull(ProposalFloorArea,0) when 0 then BP.PlotArea else ProposalFloorArea " & vbCrLf &
                             " End " & vbCrLf &
                             " else ProposedFloorArea " & vbCrLf &
                             " end as SancArea1, " & vbCrLf &
                             " isnull(PreSanc.TotalBuildUpArea,0) as SancArea, " & vbCrLf &
                             " Isnull(PreSanc.GrossPlotAreaMini,0) as GrossPlotAreaMini, " & vbCrLf &
                             " Isnull(PreSanc.ExistingFloorArea ,0) as ExistingFloorArea, " & vbCrLf &
                             " 0 as TotalSlab, " & vbCrLf &
                             " Isnull((select case when PROP.CaseType='2' Then PreSanc.ProposedFloorArea Else PreSanc.TotalBuildUpArea End from BPPMC_TemplateProposals PROP " & vbCrLf &
                             " Inner join BP_Proposal_Status BPS on PROP.ProposalId=BPS.ProposalId " & vbCrLf &
                             " inner join BPPMC_PrevSanctionData PreSanc on PROP.ProposalId=PreSanc.ProposalId " & vbCrLf &
                             " Inner Join BPPMC_SANCTIONBUILDINGFLR BLF On BLF.PrevSanctionID=PreSanc.PrevSanctionID " & vbCrLf &
                             " where PROP.ProposalId=BP.ProposalId And PreSanc.TotalBuildUpArea > 0 " & vbCrLf &
                             " Group By BLF.PrevSanctionID ,PreSanc.TotalBuildUpArea,PreSanc.ProposedFloorArea,PROP.CaseType ),0) as SancAreaApproved, " & vbCrLf &
                             " Isnull((Select isnull(BPA22.ProposalFloorArea,0) from BPPMC_TemplateProposals PROP " & vbCrLf &
                             " Inner join BP_Proposal_Status BPS on PROP.ProposalId=BPS.ProposalId " & vbCrLf &
                             " Inner join BP_Proposal_AnnexureA2 BPA22 on PROP.ProposalId=BPA22.ProposalId " & vbCrLf &
                             " Left Outer join BPPMC_PrevSanctionData PreSanc on PROP.ProposalId = PreSanc.ProposalId " & vbCrLf &
                             " Left Join BPPMC_SANCTIONBUILDINGFLR BLF On BLF.PrevSanctionID=PreSanc.PrevSanctionID " & vbCrLf &
                             " where ProposalFloorArea > 0 AND (PreSanc.TotalBuildUpArea IS NULL or PreSanc.TotalBuildUpArea <=0) " & vbCrLf &
                             " AND PROP.ProposalId=BP.ProposalId Group By BLF.PrevSanctionID ,BPA22.ProposalFloorArea " & vbCrLf &
                             " ),0) as BuiltAreaApproved, " & vbCrLf &
                             " Isnull((Select isnull(Sum(TotalSlab),0)  from BPPMC_TemplateProposals PROP  " & vbCrLf &
                             " Inner join BP_Proposal_Status BPS on PROP.ProposalId=BPS.ProposalId " & vbCrLf &
                             " Left Outer join BPPMC_PrevSanctionData PreSanc on PROP.ProposalId = PreSanc.ProposalId " & vbCrLf &
                             " Left Join BPPMC_SANCTIONBUILDINGFLR BLF On BLF.PrevSanctionID=PreSanc.PrevSanctionID " & vbCrLf &
                             " where PROP.ProposalId=BP.ProposalId  " & vbCrLf &
                             " ),0) as TotalSlabArea, " & vbCrLf &
                             " Isnull((Select isnull(PROP.PlotArea,0)  from BPPMC_TemplateProposals PROP " & vbCrLf &
                             " Inner join BP_Proposal_Status BPS on PROP.ProposalId=BPS.ProposalId " & vbCrLf &
                             " Inner join BP_Proposal_AnnexureA2 BPA2 on PROP.ProposalId=BPA2.ProposalId " & vbCrLf &
                             " Left Outer join BPPMC_PrevSanctionData PreSanc on PROP.ProposalId = PreSanc.ProposalId " & vbCrLf &
                             " Left Join BPPMC_SANCTIONBUILDINGFLR BLF On BLF.PrevSanctionID=PreSanc.PrevSanctionID " & vbCrLf &
                             " where ProposalFloorArea <= 0 AND PROP.PlotArea > 0 AND " & vbCrLf &
                             " (PreSanc.TotalBuildUpArea IS NULL or PreSanc.TotalBuildUpArea <=0)  " & vbCrLf &
                             " AND PROP.ProposalId=BP.ProposalId Group By BLF.PrevSanctionID ,PROP.PlotArea ),0) as PlotAreaApproved " & vbCrLf &
                             " from BPPMC_TemplateProposals BP " & vbCrLf &
                             " Inner Join Message Msg on msg.MSGID=BP.DOCID  " & vbCrLf &
                             " Inner Join Message_Flow_Target MFT on MSG.MSGID=MFT.MSGID  " & vbCrLf &
                             " Inner Join Message$Document MD  on MD.DOCID=MSG.MSGID  " & vbCrLf &
                             " Inner Join Person P on P.PersonID=MFT.TargetID  " & vbCrLf &
                             " Inner Join Designation Dsg On Dsg.DesignationID=P.DesignID  " & vbCrLf &
                             " Inner Join BP_Proposal_AnnexureA1 BPA1 On BPA1.ProposalID=BP.ProposalID  " & vbCrLf &
                             " Inner Join BP_Proposal_Status BPS On BPA1.ProposalID=BPS.ProposalID  " & vbCrLf &
                             " left join BPPMC_PrevSanctionData PreSanc on BP.ProposalId=PreSanc.ProposalId " & vbCrLf &
                             " inner join BP_Proposal_AnnexureA2 BPA2 on BP.ProposalId=BPA2.ProposalId " & vbCrLf &
                             " Where MFT.FLOWID IN  " & vbCrLf &
                             " (select Top 1 (FlowID) From Message_Flow_Target MT Where MT.MSGID=msg.MSGID Order By FlowID DESC)  ")

            ' The default ToDate is a sentinel meaning "no upper bound supplied". It is swapped
            ' for the current time before the date range filter is appended.
            If pdtToDate = #1/1/1900# Then pdtToDate = Now
            ' "ALL" skips the filter. Any other value is passed through SqlIdList and placed
            ' inside an IN list, so a comma-separated set of case types can be given.
            If psCaseType <> "ALL" Then lsQueries.Append(" AND BP.CaseType IN (").Append(SqlIdList(psCaseType)).Append(")")
            If psSactionedType <> "ALL" Then
                ' "3" keeps files still within their allowance. The allowance is the CASE days for
                ' the row's sub-type plus the holidays from the message StartDate to now. Example:
                ' sub-type 2 started 9 days ago with 2 holidays gives 9 <= 7 + 2, so the row is
                ' kept. For sub-types outside 0–2, the ELSE branch makes the allowance equal to
                ' the elapsed days, so such rows always pass.
                If psSactionedType = "3" Then
                    lsQueries.Append(" AND abs(datediff(day,getdate(),MSG.StartDate)) <= " & _
                       "(case CaseSubType when 0 then 1 when 1 then 5 when 2 then 7 else abs(datediff(day,getdate(),MSG.StartDate)) end + (select count(*) from Record$Holiday where HoliDayDate between MSG.StartDate and GetDate()))")
                ElseIf psSactionedType = "4" Then
                    ' "4" is the opposite test: elapsed days greater than the allowance. With the
                    ' same example, 9 > 9 fails, so the row is dropped. Sub-types outside 0–2 can
                    ' never pass here, because their allowance is never less than the elapsed
                    ' days.
                    lsQueries.Append(" AND abs(datediff(day,getdate(),MSG.StartDate)) > " & _
                       "(case CaseSubType when 0 then 1 when 1 then 5 when 2 then 7 else abs(datediff(day,getdate(),MSG.StartDate)) end + (select count(*) from Record$Holiday where HoliDayDate between MSG.StartDate and GetDate()))")
                Else
                    ' Any other value is treated as a single CaseSubType to match. Its day
                    ' allowance is then fixed below, so the later inward/outward filter compares
                    ' against a constant rather than the per-row CASE.
                    lsQueries.Append(" AND casesubtype = ").Append(SqlIdList(psSactionedType))
                    ' Only 0, 1 and 2 have fixed allowances of 1, 5 and 7 days. For any other
                    ' sub-type value, days keeps the per-row CASE expression.
                    Select Case psSactionedType
                        Case "0"
                            days = "1"
                        Case "1"
                            days = "5"
                        Case "2"
                            days = "7"
                    End Select
                End If
            End If
            'MsgSubTypID filter
            If Trim(msMsgSubTypID) <> "" Then lsQueries.Append(" AND Msg.MsgSubTypID In (").Append(SqlIdList(msMsgSubTypID)).Append(")")

            ' Only a positive bill number filters. Zero, the default, leaves bills unrestricted.
            ' The integer is appended directly, without SqlIdList.
            If miBillNo > 0 Then lsQueries.Append(" AND Msg.BillNo =").Append(miBillNo)
            ' Only a positive area filters. The Double is appended as a single value inside the IN
            ' list, so the match is on that exact area.
            If mdTransactionArea > 0 Then lsQueries.Append(" AND Msg.TransactionArea In (").Append(mdTransactionArea).Append(")")
            ' A blank or whitespace-only status is ignored. Otherwise the value goes through
            ' SqlIdList into an IN list, like the sub-type filter above.
            If Trim(msBillStatus) <> "" Then lsQueries.Append(" AND Msg.BillStatus In (").Append(SqlIdList(msBillStatus)).Append(")")
            ' Zone, ward and proposal type use "=" instead of IN. Each is compared against the
            ' value as SqlIdList returns it.
            If psZone <> "ALL" Then lsQueries.Append(" AND AreaCode = ").Append(SqlIdList(psZone))
            If psWard <> "ALL" Then lsQueries.Append(" AND WardId = ").Append(SqlIdList(psWard))
            If psProposalType <> "ALL" Then lsQueries.Append(" AND ProposalType = ").Append(SqlIdList(psProposalType))
            ' Applied on top of the psOffType condition further down. A row must satisfy both, so
            ' conflicting choices can return no rows.
            If psPropStatus <> "ALL" Then lsQueries.Append(" AND BP.ProposalStatus in (").Append(SqlIdList(psPropStatus)).Append(")")

            ' Each drawing, document and site sub-status filter is independent. Each is skipped on
            ' "ALL" and otherwise restricts BPS to the given list.
            If psDwgSubStatus <> "ALL" Then lsQueries.Append(" And BPS.DwgSubStatus in(").Append(SqlIdList(psDwgSubStatus)).Append(")")
            If psDocSubStatus <> "ALL" Then lsQueries.Append(" And BPS.DocSubStatus in(").Append(SqlIdList(psDocSubStatus)).Append(")")
            If psSiteSubStatus <> "ALL" Then lsQueries.Append(" And BPS.SiteSubStatus in(").Append(SqlIdList(psSiteSubStatus)).Append(")")

            ' The sentinel for "any designation" here is "-1", not "ALL".
            If piCurrentDesig <> "-1" Then lsQueries.Append(" AND Msg.CurrentDesignationId in (").Append(SqlIdList(piCurrentDesig)).Append(")")

            ' Filters on the message's own state, which is separate from the proposal's status
            ' checked at 127 and 138.
            If psMsgState <> "ALL" Then lsQueries.Append(" AND Msg.state  in (").Append(SqlIdList(psMsgState)).Append(")")
            ' The architect filter takes a list through SqlIdList, so several architects can be
            ' selected at once.
            If psArcID <> "ALL" Then lsQueries.Append(" AND BP.ArchitectId  in (").Append(SqlIdList(psArcID)).Append(")")

            ' The default "1" keeps proposals and messages in status 1 or 50. "2" narrows both to
            ' status 1 only. Any other value adds no status condition.
            If psOffType = "1" Then
                lsQueries.Append(" AND BP.ProposalStatus in (1,50) AND Msg.State in (1,50)")
            ElseIf psOffType = "2" Then
                lsQueries.Append(" AND BP.ProposalStatus=1 AND Msg.State=1")
            End If

            ' PreFormat is matched against the document's IsCheckedOut flag, which the SELECT also
            ' returns as the PreFormat column.
            If PreFormat <> "ALL" Then lsQueries.Append(" AND IsCheckedOut = ").Append(SqlIdList(PreFormat))

            ''If currDesgTempStage is checked then fetch file in particular status only 
            If (BlnCurrDesgTemp) Then
                ' UCase makes the organisation match case-insensitive. Each organisation keeps
                ' either files at DocSubStatus 1 held by one designation, or files held by any of
                ' its listed designations. An unrecognised organisation falls through to the Else
                ' list.
                If UCase(psOrgShortName) = "GMC" Then
                    lsQueries.Append(" And ((BPS.DocSubStatus in(1) AND Msg.CurrentDesignationId in(8)) or Msg.CurrentDesignationId in(1,2,4,5,6))")
                ElseIf UCase(psOrgShortName) = "UMC" Then
                    lsQueries.Append(" And ((BPS.DocSubStatus in(1) AND Msg.CurrentDesignationId in(4)) or Msg.CurrentDesignationId in(6,8,9,10,11))")
                ElseIf UCase(psOrgShortName) = "IMC" Then
                    lsQueries.Append(" And ((BPS.DocSubStatus in(1) AND Msg.CurrentDesignationId in(4)) or Msg.CurrentDesignationId in(7,6,23,9,8,12, 24, 25))")
                ElseIf UCase(psOrgShortName) = "MH_AMT" Then
                    lsQueries.Append(" And ((BPS.DocSubStatus in(1) AND Msg.CurrentDesignationId in(6)) or Msg.CurrentDesignationId in(4,5,7))")
                Else
                    lsQueries.Append(" And ((BPS.DocSubStatus in(1) AND Msg.CurrentDesignationId in(4)) or Msg.CurrentDesignationId in(7,6,23,9,8,12))")
                End If
            End If


            '======================Inward/Outward selection==========================
            ''29-07-2011 need to apply common inwarddate logic for orders not apply for permissions 
            If mdInwardDateFlag = True Then
                ' Applied only when mdInwardDateFlag is True. "1" keeps files inwarded before a
                ' fixed cutoff, and "2" keeps files inwarded from that cutoff onward. "ALL" or any
                ' other value adds nothing.
                If psScrBA <> "ALL" Then
                    If psScrBA = "1" Then
                        lsQueries.Append(" AND BP.InwardDate < '01/27/2011 00:00:00'")


                    ElseIf psScrBA = "2" Then
                        lsQueries.Append(" AND BP.InwardDate >= '01/26/2011 23:59:59'")
                    End If
                End If

            End If

            'EXECUTING QUERIES BASED ON DATE FILTERATION
            lsQueries.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, psDateFilterField, " AND ", " BETWEEN "))

            'BASED ON Sancation TYPE  
            If psSactionedType <> "ALL" Then
                ' Runs only when a sanction type was chosen, and uses whatever days holds at this
                ' point: a literal from the sub-type switch, or the per-row CASE for "3", "4" or
                ' other values. "1" keeps files whose elapsed days are at most the allowance plus
                ' the holidays since the message StartDate. Example: days "5", 6 elapsed and 1
                ' holiday gives 6 <= 6, so the row is kept.
                If psSancTypeForInOut = "1" Then
                    'Inward Select query for file type
                    lsQueries.Append(" AND abs(datediff(day,getdate(),MSG.StartDate)) <= " & _
                    "(" & days & "+(select count(*) from Record$Holiday where HoliDayDate between MSG.StartDate and GetDate()))")
                ElseIf psSancTypeForInOut = "2" Then
                    ' The outward branch keeps files past their allowance plus holidays.
                    ' psNorReSub then narrows further: "1" adds ReservationId <= 0, "2" adds
                    ' ReservationId > 0, and any other value leaves the reservation unrestricted.
                    If psNorReSub = "1" Then
                        'Outward Select query for file type
                        lsQueries.Append(" AND abs(datediff(day,getdate(),MSG.StartDate)) > " & _
                         "(" & days & "+ (select count(*) from Record$Holiday where HolidayDate between MSG.StartDate and GetDate())" & ")")
                        lsQueries.Append(" AND (BP.ReservationId <= 0) ")
                    ElseIf psNorReSub = "2" Then
                        lsQueries.Append(" AND abs(datediff(day,getdate(),MSG.StartDate)) > " & _
                       "(" & days & "+ (select count(*) from Record$Holiday where HolidayDate between MSG.StartDate and GetDate())" & ")")
                        lsQueries.Append(" AND (BP.ReservationId > 0) ")
                    Else
                        lsQueries.Append(" AND abs(datediff(day,getdate(),MSG.StartDate)) > " & _
                       "(" & days & "+ (select count(*) from Record$Holiday where HolidayDate between MSG.StartDate and GetDate())" & ")")
                    End If
                End If

            End If
            ' The sort column is passed through SqlSortColumn before being appended. It defaults
            ' to InwardDate.
            lsQueries.Append(" Order by ").Append(SqlSortColumn(psSortOnColumn))
            ' Any SortBy other than ASCENDING produces a descending sort.
            If SortBy <> SortOrd.ASCENDING Then lsQueries.Append(" DESC")

            ' The finished SQL string runs against the "TCDataSource" source, with an empty second
            ' argument and Nothing as the third.
            dsReports = clsDataAccessFunctions.GetData(lsQueries.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            ' Only the exception message is logged, under the fixed labels given here. The
            ' exception is not rethrown, so dsReports stays Nothing.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetSummary", ex.Message)
        Finally
            ' Runs on both success and failure. The query text is no longer needed once GetData
            ' has run or failed.
            lsQueries = Nothing
        End Try
        ' Returns the filled DataSet, or Nothing when building or running the query threw.
        Return dsReports
    End Function

End Class
