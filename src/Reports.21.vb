Imports System.text
Imports System.Data
Imports System.Data.OracleClient
Imports RALNETEC.Grievance.BO
Imports RALNETEC.DataAccess

Partial Public Class Reports

    ''' <summary>
    ''' Builds one SQL report query over building proposals and returns its rows as a DataSet. The
    ''' fixed SELECT joins each proposal to its message, its latest flow target, the officer and
    ''' designation, and the annexure and status rows. Each optional argument left at its default
    ''' ("ALL", "-1", "0" or blank) adds nothing; any other value appends an AND clause. Id-list
    ''' arguments go through SqlIdList and the sort column through SqlSortColumn before they are
    ''' appended. A rejected argument or a query failure is logged and Nothing is returned.
    ''' </summary>
    Public Function GetInwardDetailIMC(Optional ByVal pdtFromDate As DateTime = #1/1/2004#, Optional ByVal pdtToDate As DateTime = #1/1/1900#, Optional ByVal psSortOnColumn As String = " InwardDate ", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING, Optional ByVal psCaseType As String = "ALL", Optional ByVal psProposalType As String = "ALL", Optional ByVal psSactionedType As String = "ALL", Optional ByVal psZone As String = "ALL", Optional ByVal psWard As String = "ALL", Optional ByVal psPropStatus As String = "ALL", Optional ByVal psStatus As String = "ALL", Optional ByVal psDwgSubStatus As String = "ALL", Optional ByVal psDocSubStatus As String = "ALL", Optional ByVal psSiteSubStatus As String = "ALL", Optional ByVal piCurrentDesig As String = "-1", Optional ByVal psMsgState As String = "ALL", Optional ByVal psArcID As String = "ALL", Optional ByVal psSancTypeForInOut As String = "0", Optional ByVal psNorReSub As String = "0", Optional ByVal psOffType As String = "1", Optional ByVal PreFormat As String = "ALL", Optional ByVal menDateBetween As enFiterDateType = enFiterDateType.Consultant_submitted, Optional ByVal menFilterBy As enFiterType = enFiterType.SubDivisionLayoutDate, Optional ByVal piIsPlotVerified As String = "", Optional ByVal msMsgSubTyp As String = "") As DataSet


        Dim objException As Exception
        Dim sbSQL As New StringBuilder
        ' Stays Nothing unless GetData completes, so a validation or query failure makes the
        ' function return Nothing instead of a DataSet.
        Dim dsReport As DataSet


        ' Starts as the class-level DaysAllowedBySubType value and is changed only when a known
        ' sanctioned sub-type is given; it is later spliced into SQL as the allowed day count.
        Dim sSanctionedNumDate As String = DaysAllowedBySubType ' For Sanctioned Type (In)

        Try
            ' The WHERE subquery keeps only the flow row with the highest FlowID for each message,
            ' so every proposal joins to the person currently holding it. DISTINCT removes rows
            ' repeated by the other joins. All later filters begin with AND because this WHERE is
            ' already open.
            sbSQL.Append(" select Distinct BP.ProposalID,Msg.MsgSubTypID,BP.DocID,msg.MsgCreateDt,MFT.TargetID,MFT.FlowID,BP.WardID,  " & vbCrLf & _
          " BP.OwnerFName,BP.ArchitectTypeName,P.Name as OfficerName,Dsg.DesignationName,Dsg.DesignationID,BP.TempNO,  " & vbCrLf & _
          " BP.BCPNO, BP.InwardDate, BP.CaseTrack, BP.ApprovalDate, BPA1.SubDivisionLayoutDate, ProposalStatus, " & vbCrLf & _
          " case ProposalStatus when 1 then 'In Process' when 2 then 'Rejected' when 3 then 'Approved' When 50 then 'PreScrutiny' else '-' end as Status, " & vbCrLf & _
          " MFT.SentDate,MD.Remarks,P.PostID,  " & vbCrLf & _
          " (select LocationName from Record$Location where LocationId=BP.AreaCode) as Zone,  " & vbCrLf & _
          " (select LocationName from Record$Location where LocationId=BP.WardId) as Ward,  " & vbCrLf & _
          " CaseSubType,case CaseSubType when 0 then '24 Hrs' when 1 then '30 Days' when 2 then '60 Days' else '-' End as SanctionedType , BPS.DwgSubStatus as DwgSubStatus , isnull(BPS.DwgRemark,'') as DwgRemark,  " & vbCrLf & _
          " isnull(case BP.GutNo when 'other' then 'Other - '+BP.PlotNo else (select PlotName from BP_Colony_Plots where PlotId=BP.GutNo) End,'-')  as PlotNo,  " & vbCrLf & _
          " isnull((select ColonyName from BP_ColonyMaster where ColonyId=BP.Sector),'-') as ColonyName, " & vbCrLf & _
          " MD.IsCheckedOut as PreFormat, BPS.DocReceiveDate as DocReceiveDate " & vbCrLf & _
          " from BPPMC_TemplateProposals BP  " & vbCrLf & _
          " Inner Join Message Msg on msg.MSGID=BP.DOCID  " & vbCrLf & _
          " Inner Join Message_Flow_Target MFT on MSG.MSGID=MFT.MSGID  " & vbCrLf & _
          " Inner Join Message$Document MD  on MD.DOCID=MSG.MSGID  " & vbCrLf & _
          " Inner Join Person P on P.PersonID=MFT.TargetID  " & vbCrLf & _
          " Inner Join Designation Dsg On Dsg.DesignationID=P.DesignID  " & vbCrLf & _
          " Inner Join BP_Proposal_AnnexureA1 BPA1 On BPA1.ProposalID=BP.ProposalID  " & vbCrLf & _
          " Inner Join BP_Proposal_Status BPS On BPA1.ProposalID=BPS.ProposalID  " & vbCrLf & _
          " Where MFT.FLOWID IN  " & vbCrLf & _
          " (select Top 1 (FlowID) From Message_Flow_Target MT Where MT.MSGID=msg.MSGID Order By FlowID DESC)  ")

            ' The to-date default is a sentinel, not a real bound, so it is swapped for the
            ' current time before the date range is built.
            If pdtToDate = #1/1/1900# Then pdtToDate = Now
            ' A specific sub-type both filters rows and fixes the day allowance used by the
            ' in-time/out-of-time test further down. For example, "1" filters casesubtype = 1 and
            ' sets the allowance to 5. A value other than 0, 1 or 2 still filters but keeps the
            ' default allowance.
            If psSactionedType <> "ALL" Then
                sbSQL.Append(" AND casesubtype = " & psSactionedType)
                Select Case psSactionedType
                    Case "0"
                        sSanctionedNumDate = "1"
                    Case "1"
                        sSanctionedNumDate = "5"
                    Case "2"
                        sSanctionedNumDate = "7"
                End Select
            End If

            ' Trim makes an all-whitespace value count as no filter.
            If Trim(msMsgSubTyp) <> "" Then
                sbSQL.Append(" AND Msg.MsgSubTypId IN ( " & SqlIdList(msMsgSubTyp) & ")")
            End If
            If psZone <> "ALL" Then sbSQL.Append(" AND AreaCode IN ( " & SqlIdList(psZone) & ")")

            ' This compares with "=", so only a single case-type id gives a valid predicate. A
            ' list would pass validation but make the query fail, which ends in the Catch.
            If psCaseType <> "ALL" Then sbSQL.Append(" AND BP.CaseType = " & SqlIdList(psCaseType))
            If psWard <> "ALL" Then sbSQL.Append(" AND WardId IN (" & SqlIdList(psWard) & ")")
            If psProposalType <> "ALL" Then sbSQL.Append(" AND ProposalType = " & SqlIdList(psProposalType))
            ' psPropStatus and psStatus both restrict BP.ProposalStatus. When both are given, a
            ' row must match both lists, so only ids common to the two survive.
            If psPropStatus <> "ALL" Then sbSQL.Append(" AND BP.ProposalStatus in (" & SqlIdList(psPropStatus) & ")") ' Approved, Rejected, In Process etc
            If psStatus <> "ALL" Then sbSQL.Append(" AND BP.ProposalStatus in (" & SqlIdList(psStatus) & ")") ' Approved, Reject etc

            If Trim(piIsPlotVerified) <> "" Then sbSQL.Append(" AND BPS.IsPlotVerified in (" & SqlIdList(piIsPlotVerified) & ")") ' Plot Verified Or Not

            If psDwgSubStatus <> "ALL" Then sbSQL.Append(" And BPS.DwgSubStatus in(" & SqlIdList(psDwgSubStatus) & ")") ' Drawing Sub-Status
            If psDocSubStatus <> "ALL" Then sbSQL.Append(" And BPS.DocSubStatus in(" & SqlIdList(psDocSubStatus) & ")") ' Document Sub-Status
            If psSiteSubStatus <> "ALL" Then sbSQL.Append(" And BPS.SiteSubStatus in(" & SqlIdList(psSiteSubStatus) & ")") ' Site Sub-Status

            ' This filter uses "-1" rather than "ALL" as its no-filter value.
            If piCurrentDesig <> "-1" Then sbSQL.Append(" AND Msg.CurrentDesignationId in( " & SqlIdList(piCurrentDesig) & ")")
            If psMsgState <> "ALL" Then sbSQL.Append(" AND Msg.state  in (" & SqlIdList(psMsgState) & ")")
            If psArcID <> "ALL" Then sbSQL.Append(" AND BP.ArchitectId  in (" & SqlIdList(psArcID) & ")")
            ' The office type also limits status. "1" keeps proposal and message state 1 or 50,
            ' "2" keeps only 1, and any other value adds nothing. Because the default is "1",
            ' callers who want other statuses through psPropStatus must pass a different
            ' psOffType.
            If psOffType = "1" Then ' In Process Proposals
                sbSQL.Append(" AND BP.ProposalStatus in (1,50) AND Msg.State in (1,50)")
            ElseIf psOffType = "2" Then 'Actual In Process
                sbSQL.Append(" AND BP.ProposalStatus=1 AND Msg.State=1")
            Else
                ' All Proposals
            End If

            If PreFormat <> "ALL" Then
                ' PreFormat is compared as a bare value, without quotes, against the checked-out
                ' flag of the document.
                sbSQL.Append(" AND IsCheckedOut = " & PreFormat)
            End If

            ' In both filter modes, Consultant_submitted ranges on InwardDate. Only the
            ' document-received choice differs by mode: SubDivisionLayoutDate for that mode,
            ' DocReceiveDate otherwise. Any other enum value adds no date range at all.
            If menFilterBy = enFiterType.SubDivisionLayoutDate Then
                If menDateBetween = enFiterDateType.Consultant_submitted Then
                    sbSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "BP.InwardDate", " AND ", " BETWEEN "))
                ElseIf menDateBetween = enFiterDateType.Document_receive_in_corporation Then
                    sbSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "BPA1.SubDivisionLayoutDate", " AND ", " BETWEEN "))
                End If
            Else
                If menDateBetween = enFiterDateType.Consultant_submitted Then
                    sbSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "BP.InwardDate", " AND ", " BETWEEN "))
                ElseIf menDateBetween = enFiterDateType.Document_receive_in_corporation Then
                    sbSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "BPS.DocReceiveDate", " AND ", " BETWEEN "))
                End If
            End If

            ' The elapsed days since the message started are compared with the allowance plus the
            ' holidays between then and now. For example, with allowance 5, 8 elapsed days and 2
            ' holidays, 8 > 7, so the row is out of time. It is dropped when psSancTypeForInOut is
            ' "1" and kept when it is "2". This test runs only when a sanctioned type was chosen.
            If psSactionedType <> "ALL" Then
                If psSancTypeForInOut = "1" Then
                    sbSQL.Append(" AND abs(datediff(day,getdate(),MSG.StartDate)) <= (" & sSanctionedNumDate & "+ (select count(*) from Record$Holiday where HolidayDate between MSG.StartDate and GetDate())" & ")")
                ElseIf psSancTypeForInOut = "2" Then
                    ' Among out-of-time rows, psNorReSub "1" keeps proposals with ReservationId <=
                    ' 0 and "2" keeps those with ReservationId > 0. Any other value keeps both.
                    If psNorReSub = "1" Then
                        sbSQL.Append(" AND abs(datediff(day,getdate(),MSG.StartDate)) > (" & sSanctionedNumDate & "+ (select count(*) from Record$Holiday where HolidayDate between MSG.StartDate and GetDate())" & ")")
                        sbSQL.Append(" AND (BP.ReservationId <= 0) ")
                    ElseIf psNorReSub = "2" Then
                        sbSQL.Append(" AND abs(datediff(day,getdate(),MSG.StartDate)) > (" & sSanctionedNumDate & "+ (select count(*) from Record$Holiday where HolidayDate between MSG.StartDate and GetDate())" & ")")
                        sbSQL.Append(" AND (BP.ReservationId > 0) ")
                    Else
                        sbSQL.Append(" AND abs(datediff(day,getdate(),MSG.StartDate)) > (" & sSanctionedNumDate & "+ (select count(*) from Record$Holiday where HolidayDate between MSG.StartDate and GetDate())" & ")")
                    End If
                End If
            End If

            ' The sort text is validated before being appended. A trailing DESC binds only to the
            ' last column in a multi-column sort list.
            sbSQL.Append(" Order by " & SqlSortColumn(psSortOnColumn))
            If SortBy <> SortOrd.ASCENDING Then sbSQL.Append(" DESC")

            ' Runs the finished query text through the shared data-access helper with
            ' "TCDataSource" as the source name.
            dsReport = clsDataAccessFunctions.GetData(sbSQL.ToString, "", Nothing, "TCDataSource")

        Catch objException
            ' The logged method label reads GetSummary, so log entries from this method appear
            ' under that name.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetSummary", objException.Message)
        Finally
            ' Only drops the local reference; the query text has already been passed on.
            sbSQL = Nothing
        End Try
        Return dsReport

    End Function



    ''' <summary>
    ''' Builds the detailed inward scrutiny report query and returns its rows as a DataSet. It
    ''' follows the same filter pattern as GetInwardDetailIMC but adds area and slab columns,
    ''' in-time/out-of-time choices inside the sanctioned type, an organisation-specific designation
    ''' filter and a caller-chosen date column. Failures are logged and Nothing is returned.
    ''' </summary>
    Public Function GetFileScrDetailInward(Optional ByVal pdtFromDate As DateTime = #1/1/2004#, Optional ByVal pdtToDate As DateTime = #1/1/1900#, Optional ByVal psSortOnColumn As String = " InwardDate ", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING, Optional ByVal psCaseType As String = "ALL", Optional ByVal psProposalType As String = "ALL", Optional ByVal psSactionedType As String = "ALL", Optional ByVal psZone As String = "ALL", Optional ByVal psWard As String = "ALL", Optional ByVal psPropStatus As String = "ALL", Optional ByVal psStatus As String = "ALL", Optional ByVal psDwgSubStatus As String = "ALL", Optional ByVal psDocSubStatus As String = "ALL", Optional ByVal psSiteSubStatus As String = "ALL", Optional ByVal piCurrentDesig As String = "-1", Optional ByVal psMsgState As String = "ALL", Optional ByVal psArcID As String = "ALL", Optional ByVal psSancTypeForInOut As String = "0", Optional ByVal psNorReSub As String = "0", Optional ByVal psOffType As String = "1", Optional ByVal PreFormat As String = "ALL", Optional ByVal psScrBA As String = "ALL", Optional ByVal BlnCurrDesgTemp As Boolean = False, Optional ByVal psOrgShortName As String = "IMC", Optional ByVal psDateFilterField As String = "BP.InwardDate", Optional ByVal mdInwardDateFlag As Boolean = True) As DataSet

        Dim objException As Exception
        Dim sbSQL As New StringBuilder
        Dim dsReport As DataSet
        ' Used only by the psSancTypeForInOut test near the end; sanctioned types "3" and "4"
        ' never change it.
        Dim sSanctionedNumDate As String = DaysAllowedBySubType ' For Sanctioned Type (In)

        Try
            ' SancArea1 falls back in order: ProposedFloorArea if nonzero, else ProposalFloorArea
            ' if nonzero, else PlotArea. For example, 0 and 120 give 120. TotalSlab sums slabs
            ' over all sanction floors of the proposal. The three *Approved columns are filtered
            ' so a proposal yields a positive value in at most one of them. Prior built-up area
            ' counts when it is positive, floor area when there is no positive prior area, and
            ' plot area when floor area is also not positive. Each applies only while the summed
            ' slabs are not positive. Because annexure A2 is an inner join, proposals without an
            ' A2 row are excluded.
            sbSQL.Append(" select Distinct BP.ProposalID,Msg.MsgSubTypID,BP.DocID,msg.MsgCreateDt,MFT.TargetID,MFT.FlowID,BP.WardID,  " & vbCrLf & _
          " BP.OwnerFName,BP.ArchitectTypeName,P.Name as OfficerName,Dsg.DesignationName,Dsg.DesignationID,BP.TempNO,  " & vbCrLf & _
          " BP.BCPNO as BCPNo,ReservationId, BP.InwardDate, BP.CaseTrack, BP.ApprovalDate, BPA1.SubDivisionLayoutDate, BPS.DocReceiveDate, ProposalStatus, " & vbCrLf & _
          " case ProposalStatus when 1 then 'In Process' when 2 then 'Rejected' when 3 then 'Approved' when 50 then '-' else '-' end as Status, " & vbCrLf & _
          " MFT.SentDate,MD.Remarks,P.PostID,  " & vbCrLf & _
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
          " Isnull((select Sum(TotalSlab) from BPPMC_TemplateProposals PROP " & vbCrLf & _
          " Inner join BP_Proposal_Status BPS on PROP.ProposalId=BPS.ProposalId " & vbCrLf & _
          " Inner join BPPMC_PrevSanctionData PreSanc on PROP.ProposalId=PreSanc.ProposalId " & vbCrLf & _
          " Inner Join BPPMC_SANCTIONBUILDINGFLR BLF On BLF.PrevSanctionID=PreSanc.PrevSanctionID " & vbCrLf & _
          " where PROP.ProposalId=BP.ProposalId ),0) as TotalSlab, " & vbCrLf & _
          " Isnull((select Isnull(PreSanc.TotalBuildUpArea,0) from BPPMC_TemplateProposals PROP " & vbCrLf & _
          " Inner join BP_Proposal_Status BPS on PROP.ProposalId=BPS.ProposalId " & vbCrLf & _
          " inner join BPPMC_PrevSanctionData PreSanc on PROP.ProposalId=PreSanc.ProposalId " & vbCrLf & _
          " Inner Join BPPMC_SANCTIONBUILDINGFLR BLF On BLF.PrevSanctionID=PreSanc.PrevSanctionID " & vbCrLf & _
          " where PROP.ProposalId=BP.ProposalId And PreSanc.TotalBuildUpArea > 0 " & vbCrLf & _
          " Group By BLF.PrevSanctionID ,PreSanc.TotalBuildUpArea Having Isnull(SUM(TotalSlab),0)<=0 ),0) as SancAreaApproved, " & vbCrLf & _
          " Isnull((Select isnull(BPA22.ProposalFloorArea,0)  from BPPMC_TemplateProposals PROP " & vbCrLf & _
          " Inner join BP_Proposal_Status BPS on PROP.ProposalId=BPS.ProposalId " & vbCrLf & _
          " Inner join BP_Proposal_AnnexureA2 BPA22 on PROP.ProposalId=BPA22.ProposalId " & vbCrLf & _
          " Left Outer join BPPMC_PrevSanctionData PreSanc on PROP.ProposalId = PreSanc.ProposalId " & vbCrLf & _
          " Left Join BPPMC_SANCTIONBUILDINGFLR BLF On BLF.PrevSanctionID=PreSanc.PrevSanctionID " & vbCrLf & _
          " where ProposalFloorArea > 0 AND (PreSanc.TotalBuildUpArea IS NULL or PreSanc.TotalBuildUpArea <=0) " & vbCrLf & _
          " AND PROP.ProposalId=BP.ProposalId Group By BLF.PrevSanctionID ,BPA22.ProposalFloorArea " & vbCrLf & _
          " Having Isnull(SUM(TotalSlab),0)<=0 ),0) as BuiltAreaApproved, " & vbCrLf & _
          " Isnull((Select isnull(PROP.PlotArea,0)  from BPPMC_TemplateProposals PROP " & vbCrLf & _
          " Inner join BP_Proposal_Status BPS on PROP.ProposalId=BPS.ProposalId " & vbCrLf & _
          " Inner join BP_Proposal_AnnexureA2 BPA2 on PROP.ProposalId=BPA2.ProposalId " & vbCrLf & _
          " Left Outer join BPPMC_PrevSanctionData PreSanc on PROP.ProposalId = PreSanc.ProposalId " & vbCrLf & _
          " Left Join BPPMC_SANCTIONBUILDINGFLR BLF On BLF.PrevSanctionID=PreSanc.PrevSanctionID " & vbCrLf & _
          " where ProposalFloorArea <= 0 AND PROP.PlotArea > 0 AND " & vbCrLf & _
          " (PreSanc.TotalBuildUpArea IS NULL or PreSanc.TotalBuildUpArea <=0)  " & vbCrLf & _
          " AND PROP.ProposalId=BP.ProposalId Group By BLF.PrevSanctionID ,PROP.PlotArea Having Isnull(SUM(TotalSlab),0)<=0 ),0) as PlotAreaApproved " & vbCrLf & _
          " from BPPMC_TemplateProposals BP " & vbCrLf & _
          " Inner Join Message Msg on msg.MSGID=BP.DOCID  " & vbCrLf & _
          " Inner Join Message_Flow_Target MFT on MSG.MSGID=MFT.MSGID  " & vbCrLf & _
          " Inner Join Message$Document MD  on MD.DOCID=MSG.MSGID  " & vbCrLf & _
          " Inner Join Person P on P.PersonID=MFT.TargetID  " & vbCrLf & _
          " Inner Join Designation Dsg On Dsg.DesignationID=P.DesignID  " & vbCrLf & _
          " Inner Join BP_Proposal_AnnexureA1 BPA1 On BPA1.ProposalID=BP.ProposalID  " & vbCrLf & _
          " Inner Join BP_Proposal_Status BPS On BPA1.ProposalID=BPS.ProposalID  " & vbCrLf & _
          " left join BPPMC_PrevSanctionData PreSanc on BP.ProposalId=PreSanc.ProposalId " & vbCrLf & _
          " inner join BP_Proposal_AnnexureA2 BPA2 on BP.ProposalId=BPA2.ProposalId " & vbCrLf & _
          " Where MFT.FLOWID IN  " & vbCrLf & _
          " (select Top 1 (FlowID) From Message_Flow_Target MT Where MT.MSGID=msg.MSGID Order By FlowID DESC)  ")


            If pdtToDate = #1/1/1900# Then pdtToDate = Now
            ' Here CaseType is matched with IN, so several comma-separated case types may be
            ' given.
            If psCaseType <> "ALL" Then sbSQL.Append(" AND BP.CaseType IN (" & psCaseType & ")") 'Commercial, Residential, Curative

            If psSactionedType <> "ALL" Then
                ' Types "3" and "4" take the allowance per row from CaseSubType: 0 → 1, 1 → 5, 2 →
                ' 7, plus holidays. For any other sub-type the allowance is the elapsed days
                ' themselves, so such rows always count as in time for "3" and never for "4".
                ' These two types add no casesubtype filter.
                If psSactionedType = "3" Then
                    'In Time - 24 Hrs (In Time)
                    sbSQL.Append(" AND abs(datediff(day,getdate(),MSG.StartDate)) <= (case CaseSubType when 0 then 1 when 1 then 5 when 2 then 7 else abs(datediff(day,getdate(),MSG.StartDate)) end + (select count(*) from Record$Holiday where HoliDayDate between MSG.StartDate and GetDate()))")
                ElseIf psSactionedType = "4" Then
                    'Out Time - 24 Hrs (Out Of Time)
                    sbSQL.Append(" AND abs(datediff(day,getdate(),MSG.StartDate)) > (case CaseSubType when 0 then 1 when 1 then 5 when 2 then 7 else abs(datediff(day,getdate(),MSG.StartDate)) end + (select count(*) from Record$Holiday where HoliDayDate between MSG.StartDate and GetDate()))")
                Else
                    ' For other values the behaviour matches the first method: filter on
                    ' casesubtype and fix the allowance (0 → 1, 1 → 5, 2 → 7).
                    sbSQL.Append(" AND casesubtype = " & psSactionedType)
                    Select Case psSactionedType
                        Case "0"
                            sSanctionedNumDate = "1"
                        Case "1"
                            sSanctionedNumDate = "5"
                        Case "2"
                            sSanctionedNumDate = "7"
                    End Select
                End If
            End If

            If psZone <> "ALL" Then sbSQL.Append(" AND AreaCode IN ( " & SqlIdList(psZone) & ")")
            If psWard <> "ALL" Then sbSQL.Append(" AND WardId IN ( " & SqlIdList(psWard) & ")")
            If psProposalType <> "ALL" Then sbSQL.Append(" AND ProposalType = " & SqlIdList(psProposalType))
            If psPropStatus <> "ALL" Then sbSQL.Append(" AND BP.ProposalStatus in (" & SqlIdList(psPropStatus) & ")") ' Approved, Rejected, In Process etc 

            If psDwgSubStatus <> "ALL" Then sbSQL.Append(" And BPS.DwgSubStatus in(" & SqlIdList(psDwgSubStatus) & ")") ' Drawing Sub-Status
            If psDocSubStatus <> "ALL" Then sbSQL.Append(" And BPS.DocSubStatus in(" & SqlIdList(psDocSubStatus) & ")") ' Document Sub-Status
            If psSiteSubStatus <> "ALL" Then sbSQL.Append(" And BPS.SiteSubStatus in(" & SqlIdList(psSiteSubStatus) & ")") ' Site Sub-Status

            If piCurrentDesig <> "-1" Then sbSQL.Append(" AND Msg.CurrentDesignationId in (" & SqlIdList(piCurrentDesig) & ")")
            If psMsgState <> "ALL" Then sbSQL.Append(" AND Msg.state  in (" & SqlIdList(psMsgState) & ")")
            If psArcID <> "ALL" Then sbSQL.Append(" AND BP.ArchitectId  in (" & SqlIdList(psArcID) & ")")
            If psOffType = "1" Then ' In Process Proposals
                sbSQL.Append(" AND BP.ProposalStatus in (1,50) AND Msg.State in (1,50)")
            ElseIf psOffType = "2" Then 'Actual In Process
                sbSQL.Append(" AND BP.ProposalStatus=1 AND Msg.State=1")
            Else
                ' All Proposals
            End If

            If PreFormat <> "ALL" Then
                sbSQL.Append(" AND IsCheckedOut = " & PreFormat)
            End If

            ' When requested, rows are limited to a set of current designations chosen by
            ' organisation short name, compared case-insensitively. A row also passes when its
            ' document sub-status is 1 and it sits at the one designation given first in each
            ' clause. Any name not listed falls to the last branch.
            If BlnCurrDesgTemp Then
                If (UCase(psOrgShortName) = "GMC") Then
                    sbSQL.Append(" And ((BPS.DocSubStatus in(1) AND Msg.CurrentDesignationId in(8)) or Msg.CurrentDesignationId in(1,2,4,5,6))")
                ElseIf (UCase(psOrgShortName) = "UMC") Then
                    sbSQL.Append(" And ((BPS.DocSubStatus in(1) AND Msg.CurrentDesignationId in(4)) or Msg.CurrentDesignationId in(6,8,9,10,11))")
                ElseIf (UCase(psOrgShortName) = "IMC") Then
                    sbSQL.Append(" And ((BPS.DocSubStatus in(1) AND Msg.CurrentDesignationId in(4)) or Msg.CurrentDesignationId in(7,6,23,9,8,12, 24, 25))")
                ElseIf (UCase(psOrgShortName) = "MH_AMT") Then
                    sbSQL.Append(" And ((BPS.DocSubStatus in(1) AND Msg.CurrentDesignationId in(6)) or Msg.CurrentDesignationId in(4,5,7))")
                Else
                    sbSQL.Append(" And ((BPS.DocSubStatus in(1) AND Msg.CurrentDesignationId in(4)) or Msg.CurrentDesignationId in(7,6,23,9,8,12))")
                End If
            End If

            ' psScrBA splits proposals at a fixed inward cutoff: "1" keeps those before it and "2"
            ' those after it. This is applied only while mdInwardDateFlag is True, and any other
            ' psScrBA value adds nothing.
            If mdInwardDateFlag Then
                If psScrBA <> "ALL" Then
                    If psScrBA = "1" Then
                        sbSQL.Append(" AND BP.InwardDate < '01/27/2011 00:00:00'")
                    ElseIf psScrBA = "2" Then
                        sbSQL.Append(" AND BP.InwardDate >= '01/26/2011 23:59:59'")
                    End If
                End If
            End If

            ' The date range is always applied, on whatever column expression the caller passes in
            ' psDateFilterField.
            sbSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, psDateFilterField, " AND ", " BETWEEN "))

            ' This is the same holiday-adjusted elapsed-day test as in GetInwardDetailIMC. After a
            ' "3" or "4" sanctioned type it uses the unchanged default allowance, so it adds a
            ' second elapsed-time condition on top of the per-row one.
            If psSactionedType <> "ALL" Then
                If psSancTypeForInOut = "1" Then
                    sbSQL.Append(" AND abs(datediff(day,getdate(),MSG.StartDate)) <= (" & sSanctionedNumDate & "+(select count(*) from Record$Holiday where HoliDayDate between MSG.StartDate and GetDate()))")
                ElseIf psSancTypeForInOut = "2" Then
                    If psNorReSub = "1" Then
                        sbSQL.Append(" AND abs(datediff(day,getdate(),MSG.StartDate)) > (" & sSanctionedNumDate & "+ (select count(*) from Record$Holiday where HolidayDate between MSG.StartDate and GetDate())" & ")")
                        sbSQL.Append(" AND (BP.ReservationId <= 0) ")
                    ElseIf psNorReSub = "2" Then
                        sbSQL.Append(" AND abs(datediff(day,getdate(),MSG.StartDate)) > (" & sSanctionedNumDate & "+ (select count(*) from Record$Holiday where HolidayDate between MSG.StartDate and GetDate())" & ")")
                        sbSQL.Append(" AND (BP.ReservationId > 0) ")
                    Else
                        sbSQL.Append(" AND abs(datediff(day,getdate(),MSG.StartDate)) > (" & sSanctionedNumDate & "+ (select count(*) from Record$Holiday where HolidayDate between MSG.StartDate and GetDate())" & ")")
                    End If
                End If
            End If

            ' The sort text is validated first; a non-ascending order appends DESC, which applies
            ' to the last sort column only.
            sbSQL.Append(" Order by " & SqlSortColumn(psSortOnColumn))
            If SortBy <> SortOrd.ASCENDING Then sbSQL.Append(" DESC")

            ' Runs the query text through the same data-access helper and source name as the first
            ' report.
            dsReport = clsDataAccessFunctions.GetData(sbSQL.ToString, "", Nothing, "TCDataSource")

        Catch objException
            ' This method also logs under the label GetSummary.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetSummary", objException.Message)
        Finally
            sbSQL = Nothing
        End Try
        Return dsReport

    End Function

    ''' <summary>
    ''' Accepts only comma-separated integers, each optionally negative and optionally wrapped in
    ''' single quotes, with spaces allowed around commas and at the ends. For example, "1, -2,'3'"
    ''' passes, while "", "1;2" or "a" throw. The input is returned unchanged. The exception is
    ''' raised inside the callers' Try, so their Catch logs it and the report comes back as Nothing.
    ''' </summary>
    Private Shared Function SqlIdList(ByVal psList As String) As String
        If psList Is Nothing OrElse Not Regex.IsMatch(psList, "^\s*'?-?\d+'?(\s*,\s*'?-?\d+'?)*\s*$") Then
            Throw New ArgumentException("Filter value must be a list of numbers.")
        End If
        Return psList
    End Function

    ''' <summary>
    ''' Each item may be a bracketed name, an identifier that can contain dots, digits, underscores
    ''' and $, or a column ordinal. Each item may be followed by ASC or DESC in any case, and items
    ''' are separated by commas. For example, " InwardDate " and "BP.InwardDate desc, 2" pass, while
    ''' "InwardDate; x" throws. The input is returned unchanged.
    ''' </summary>
    Friend Shared Function SqlSortColumn(ByVal psColumn As String) As String
        Const sItem As String = "(\[[^\]]+\]|[A-Za-z_][\w.$]*|\d+)(\s+(ASC|DESC))?"
        If psColumn Is Nothing OrElse Not Regex.IsMatch(psColumn, "^\s*" & sItem & "(\s*,\s*" & sItem & ")*\s*$", RegexOptions.IgnoreCase) Then
            Throw New ArgumentException("Sort column is not valid.")
        End If
        Return psColumn
    End Function

End Class
