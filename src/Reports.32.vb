#Region "Imports"
Imports System.Data.OracleClient
Imports RALNETEC.DataAccess
#End Region

Partial Public Class Reports

''' <summary>
''' Returns challan budget amounts totalled per top-level budget head and challan status. Each
''' string filter is skipped while it holds its sentinel ("-1", "All" or empty). Otherwise it is
''' pasted verbatim inside an IN (...) list, so callers pass a ready comma-separated list with any
''' quoting already applied. On any exception the error is logged and Nothing is returned, because
''' loDs is never assigned.
''' </summary>
Public Function GetAmountByMouza(Optional ByVal psAreaCode As String = "-1", Optional ByVal psCaseType As String = "", Optional ByVal psChallanStatus As String = "All", Optional ByVal msBudgetId As String = "-1", Optional ByVal pdtFromDate As DateTime = #1/1/2004#, Optional ByVal pdtToDate As DateTime = #1/1/1900#, Optional ByVal psArchiectId As String = "-1") As DataSet
    Dim lsSql As String
    Dim loDs As DataSet
    Try
        ' The self-join on BPTMC_BudgetMaster rolls a child head up to its parent. A head with
        ' ParentID 4 is reported under head 4's description, while a head with ParentID 0 is
        ' reported under its own. Only one level is climbed. Rows with CB.Amount of zero or less
        ' never contribute to the sums.
        lsSql = "Select Mst1.Description as Description , Sum(CB.Amount) as Amount, TC.ChallanStatus From BPTMC_TemplateChallan TC Inner Join BPPMC_TemplateProposals BP On BP.ProposalId=TC.ProposalId Inner Join BPTMC_ChallanBudgetDetails CB On CB.ChallanId=TC.ChallanId Inner Join BPTMC_BudgetMaster Mst On Mst.Id=CB.BudgetId Left Outer Join BPTMC_BudgetMaster Mst1 On Mst1.Id = Case Mst.ParentID WHEN 0 THEN  Mst.ID ELSE Mst.ParentID  END Left Join BPTMC_ReconcilChallan RC On RC.ChallanId=TC.ChallanId Where CB.Amount > 0 "


        ' Area, architect and case type filters test proposal columns. The challan status filter
        ' tests the challan itself.
        If Trim(psAreaCode) <> "-1" Then
            lsSql = lsSql & " And BP.AreaCode In (" & psAreaCode & ")"
        End If

        If Trim(psArchiectId) <> "-1" Then
            lsSql = lsSql & " And BP.ArchitectId In (" & psArchiectId & ")"
        End If

        If Trim(psChallanStatus) <> "All" Then
            lsSql = lsSql & " And TC.ChallanStatus In (" & psChallanStatus & ")"
        End If

        If Trim(psCaseType) <> "" Then
            lsSql = lsSql & " And BP.CaseType In (" & psCaseType & ")"
        End If

        ' This compares the budget filter with Mst.Id, the head on the budget line before roll-up.
        ' Selecting a child head keeps only that child's amounts, though they are still reported
        ' under the parent's description.
        If Trim(msBudgetId) <> "-1" Then
            lsSql = lsSql & " And Mst.Id In (" & msBudgetId & ") "
        End If

        ' The date range is checked against PahLName converted to datetime. A null PahLName
        ' becomes 01/01/1900 first, so undated proposals only match a range that reaches that
        ' date.
        lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "convert(datetime, IsNull(PahLName,'01/01/1900'))", " AND ", " BETWEEN ")

        ' The grouping must list exactly the non-aggregated SELECT columns, Mst1.Description and
        ' TC.ChallanStatus. Adding a displayed column means adding it here too.
        lsSql = lsSql & " Group By Mst1.Description, TC.ChallanStatus "
        loDs = clsDataAccessFunctions.GetData(lsSql.ToString, "", Nothing, "TCDataSource")
    Catch ex As Exception
        clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetAmountByParentBudgetHead", ex.Message)
    End Try
    Return loDs
End Function


''' <summary>
''' Builds a per-bank, per-branch, per-deposit-date fee summary from vw_SumRevenueReport. The IN
''' filters take a caller-built comma list, and "-1" or empty means no filter. PlotArea, PlinthArea,
''' BuildingHeight and BuiltupArea instead take a whole comparison fragment, so msPlotArea "&gt;
''' 500" yields " And PlotArea &gt; 500". As in the other report methods, a failure is logged and
''' Nothing is returned.
''' </summary>
Public Function GetBankwiseFee(Optional ByVal psAreaCode As String = "-1", Optional ByVal psCaseType As String = "", Optional ByVal pdtFromDate As DateTime = #1/1/2004#, Optional ByVal pdtToDate As DateTime = #1/1/1900#, Optional ByVal msQueryType As String = "", Optional ByVal psProposalStatus As String = "-1",Optional ByVal msCaseType As String = "",Optional ByVal msProposalType As String = "",Optional ByVal msProposedProject As String = "",Optional ByVal msPlotArea As String = "",Optional ByVal msBuildingHeight As String = "",Optional ByVal mdBuiltupArea As String = "",Optional ByVal msDivisionId As String = "-1",Optional ByVal msPlinthArea As String = "") As DataSet
        Dim lsSql As String
        Dim loDs As DataSet
        Try
            ' Each fee type has a count column and an amount column, both summed. The date is
            ' shown as dd/mm/yyyy text (style 103), while grouping and ordering use the raw
            ' DepositDate value.
            lsSql = "SELECT BankNM as BankName, BranchNM as BranchName ,Convert(varchar,DepositDate,103) as DepositDate,sum(countScrutiny) as countScrutiny, sum(ScrutinyFees) as ScrutinyFees, sum(countFeesdevelopmentland) as countFeesdevelopmentland,sum(Feesfordevelopmentofland) as Feesfordevelopmentofland,sum(countSanctionFees) as countSanctionFees,sum(SanctionFees) as SanctionFees,sum(countSecurityFees) as countSecurityFees,sum(SecurityDeposit) as SecurityDeposit,sum(countRetentionFees) as countRetentionFees,sum(RetentionFees) as RetentionFees,sum(countCompoundingFees) as countCompoundingFees,sum(CompoundingFees) as CompoundingFees,sum(countFormFees) as countFormFees,sum(FormFee) as FormFee,sum(countOtherFees) as countOtherFees,sum(Other) as Other, sum(countFireFightingFees) as countFireFightingFees,sum(FireFightingCharges) as FireFightingCharges, sum(countBalanceScrutinyFees) as countBalanceScrutinyFees,sum(BalanceScrutinyFees) as BalanceScrutinyFees FROM vw_SumRevenueReport Where 1=1 "


            ' The date range here is applied to DepositDate, not to a proposal date as in the
            ' other reports in this class.
            lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "DepositDate", " AND ", " BETWEEN ")

            If Trim(psProposalStatus) <> "-1" Then
                lsSql = lsSql & " And ProposalStatus In (" & psProposalStatus & ") "
            End If

            If Trim(msCaseType) <> "" Then
                lsSql = lsSql & " And CaseType In (" & msCaseType & ") "
            End If

            If Trim(msProposalType) <> "" Then
                lsSql = lsSql & " And ProposalType In (" & msProposalType & ") "
            End If

            If Trim(msProposedProject) <> "" Then
                lsSql = lsSql & " And ProposedProject In (" & msProposedProject & ") "
            End If

            ' No operator is added for these four filters. The argument must start with its own
            ' comparison, such as ">= 100" or "BETWEEN 100 AND 200".
            If Trim(msPlotArea) <> "" Then
                lsSql = lsSql & " And PlotArea " & msPlotArea
            End If

            If Trim(msPlinthArea) <> "" Then
                lsSql = lsSql & " And PlinthArea " & msPlinthArea
            End If

            If Trim(msBuildingHeight) <> "" Then
                lsSql = lsSql & " And BuildingHeight " & msBuildingHeight
            End If

            If Trim(mdBuiltupArea) <> "" Then
                lsSql = lsSql & " And BuiltupArea " & mdBuiltupArea
            End If

            If Trim(msDivisionId) <> "-1" Then
                ' msDivisionId filters the view's WardId column.
                lsSql = lsSql & " And WardId In ( " & msDivisionId & ")"
            End If

            ' msQueryType is appended as raw SQL after every other filter. It therefore has to
            ' begin with its own " And " and must not contain a GROUP BY or ORDER BY.
            If Trim(msQueryType) <> "" Then
                lsSql = lsSql & msQueryType
            End If


            lsSql = lsSql & " Group By BankNM, DepositDate,BranchNM "

            ' Ordering uses the raw DepositDate, so dates within a bank sort chronologically
            ' rather than as dd/mm/yyyy text.
            lsSql = lsSql & " order by BankNM,DepositDate,BranchNM ASC "

            loDs = clsDataAccessFunctions.GetData(lsSql.ToString, "", Nothing, "TCDataSource")


        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetBankwiseFee", ex.Message)
        End Try

        Return loDs
    End Function


    ''' <summary>
    ''' Lists proposals submitted by persons in PersonSubClsID 6 to 10, one row per proposal, with
    ''' contact details, derived areas, floors, day counts and drawing counts. The filter arguments
    ''' follow the same sentinel and verbatim-list rules as the methods above. Area and floor
    ''' filters take a comparison fragment such as "&gt; 200".
    ''' </summary>
    Public Function GetArchitectWiseProposal(Optional ByVal pdtFromDate As DateTime = #1/1/2004#, Optional ByVal pdtToDate As DateTime = #1/1/1900#,Optional ByVal psProposalStatus As String = "-1", Optional ByVal psArchitectID As String = "-1",Optional ByVal msMouza As String = "-1",Optional ByVal msCaseType As String = "",Optional ByVal msProposalType As String = "",Optional ByVal msProposedProject As String = "",Optional ByVal msPlotArea As String = "",Optional ByVal msBuildingUse As String = "",Optional ByVal mdBuiltupArea As String = "",Optional ByVal msNoofFloors As String = "") As DataSet
        Dim lsSql As String
        Dim loDs As DataSet
        Try

            ' P.Name has '$' swapped for a space. Address, mobile and registration number are then
            ' joined with char(13) so the report shows them on separate lines.
            lsSql = "Select Msg.MsgId,isNull(PROP.ProposalID,0) as ProposalID,Msg.MsgSrcId,Replace(P.Name,'$',' ')as ArchitectName,"
            lsSql = lsSql & "P.Mobile,(Replace(P.Address,'$','')+ char(13)+ P.Mobile + char(13) +''+ P.RegistrationNo + char(13))"
            lsSql = lsSql & " as Address,ExPT.RelievingDate as ValidUpto,P.PanNumber as EmpanelNo,"
            lsSql = lsSql & "PROP.InwardDate as ProposalInwardDate,"
            lsSql = lsSql & "IsNull(PahLName,'01/01/1900') as SubMissionDate,"
            ' AfterDays counts days from inward date to submission. When PahLName is null it is
            ' treated as 01/01/1900 and the count runs to today instead. Example: an inward date
            ' of 1 March with a submission on 11 March gives 10.
            lsSql = lsSql & "case convert(datetime, IsNull(Prop.PahLName,'01/01/1900'))WHEN '01/01/1900'   THEN DATEDIFF(D,convert(datetime, PROP.InwardDate),GETDATE()) ELSE (DATEDIFF(D,convert(datetime, PROP.InwardDate),Prop.PahLName))  END  as AfterDays,"
            ' FileNo falls back to TempNo only when BCPNO is an empty string.
            lsSql = lsSql & "Prop.AreaCode,CASE Prop.BCPNO  WHEN '' THEN Prop.TempNo  ELSE Prop.BCPNO END  AS FileNo ,"
            lsSql = lsSql & "PROP.CaseType,Prop.CaseType as CaseType,Prop.ProposalType as ProposalType,"

            lsSql = lsSql & "isnull(DBO.getBldUse(Prop.ProposalId),0) as BuildingUse,"

            ' PlotArea and BuiltupArea prefer the previous-sanction and sanction-detail values
            ' when they are positive. Otherwise they fall back to the AnnexureA1 columns, because
            ' the LEFT JOINs leave those sources null for proposals without such rows.
            lsSql = lsSql & "CASE when Isnull(PRV.GrossPlotAreaMini,0) > 0 then Isnull(PRV.GrossPlotAreaMini,0) else A1.PlotActualArea end AS PlotArea,"
            lsSql = lsSql & "CASE when Isnull(Sac.TotalResi_NonResi,0) > 0 then Isnull(Sac.TotalResi_NonResi,0) else A1.HowManyTrees end AS BuiltupArea,"
            ' NoOfFloors uses DBO.getNoOfFloors when its result is above '0'. Otherwise it shows
            ' CaseDept and PahMName joined by '+'.
            lsSql = lsSql & "CASE when Isnull(DBO.getNoOfFloors(PROP.ProposalID),0) > '0' then Isnull(DBO.getNoOfFloors(PROP.ProposalID),0) else PROP.CaseDept + '+' + PROP.PahMName end AS NoOfFloors,"

            lsSql = lsSql & "Prop.ProposalStatus,"
            ' Dwgcount is a per-message subquery that counts attachments whose file name ends in
            ' .dwg.
            lsSql = lsSql & "IsNull(Prop.Approvaldate,'01/01/1900') as ApprovalDate,(SELECT count(MFA.MsgID) FROM Message_Flow_Attachments MFA WHERE MFA.MsgID = Msg.MsgID AND (MFA.AttachedFileName LIKE '%.dwg')) AS Dwgcount FROM Message Msg INNER JOIN Message$Document MsgDocument "
            lsSql = lsSql & "ON Msg.MsgId = MsgDocument.DocId INNER JOIN BPPMC_TemplateProposals PROP ON Msg.MsgID = PROP.DocId Inner Join BP_Proposal_AnnexureA1 A1 On A1.ProposalID=PROP.ProposalID INNER JOIN Person P ON Msg.MsgSrcId = P.PersonID INNER JOIN   "
            ' The inner join to Exp_ServiceDetails drops persons with no service row. A person
            ' with several service rows repeats each proposal once per row.
            lsSql = lsSql & "Exp_ServiceDetails ExPT ON P.PersonID = ExPT.ExPID "
            lsSql = lsSql & "LEFT OUTER JOIN Record$Location RL on RL.LocationID = PROP.AreaCode "
            lsSql = lsSql & "LEFT OUTER JOIN BPPMC_PrevSanctionData Prv On Prv.ProposalID = PROP.ProposalID "
            lsSql = lsSql & "LEFT OUTER JOIN BP_SanctionDetails Sac On Sac.ProposalID=PROP.ProposalID "
            lsSql = lsSql & "WHERE MsgClsId = 6 AND MsgSubClsId = 1  AND Msg.MsgTypId = 3 AND Msg.MsgSubTypId = 0 "
            lsSql = lsSql & "AND Msg.MsgSrcId IN(Select PersonID from Person where PersonSubClsID IN (6,7,8,9,10)) "

            lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "convert(datetime, IsNull(PahLName,'01/01/1900'))", " AND ", " BETWEEN ")

            If Trim(psProposalStatus) <> "-1" Then
                lsSql = lsSql & " And PROP.ProposalStatus In (" & psProposalStatus & ") "
            End If

            If Trim(psArchitectID) <> "-1" Then
                lsSql = lsSql & " And PROP.ArchitectID In (" & psArchitectID & ") "
            End If

            If Trim(msMouza) <> "-1" Then
                lsSql = lsSql & " And PROP.AreaCode In (" & msMouza & ") "
            End If

            If Trim(msCaseType) <> "" Then
                lsSql = lsSql & " And PROP.CaseType In (" & msCaseType & ") "
            End If

            If Trim(msProposalType) <> "" Then
                lsSql = lsSql & " And PROP.ProposalType In (" & msProposalType & ") "
            End If

            If Trim(msProposedProject) <> "" Then
                lsSql = lsSql & " And PROP.ProposedProject In (" & msProposedProject & ") "
            End If

            ' SQL Server cannot use the SELECT aliases in WHERE, so the plot and built-up area
            ' CASE expressions are repeated here. Any change to the SELECT versions must be
            ' mirrored here.
            If Trim(msPlotArea) <> "" Then
                lsSql = lsSql & " And case when Isnull(PRV.GrossPlotAreaMini,0) > 0 then Isnull(PRV.GrossPlotAreaMini,0) else A1.PlotActualArea end " & msPlotArea
            End If

            If Trim(mdBuiltupArea) <> "" Then
                lsSql = lsSql & " And case when Isnull(Sac.TotalResi_NonResi,0) > 0 then Isnull(Sac.TotalResi_NonResi,0) else A1.HowManyTrees end " & mdBuiltupArea
            End If

            ' The floor filter calls DBO.getNoOfFloorsCount, not the getNoOfFloors function used
            ' for the displayed NoOfFloors column.
            If Trim(msNoofFloors) <> "" Then
                lsSql = lsSql & " And DBO.getNoOfFloorsCount(PROP.ProposalID) " & msNoofFloors
            End If

            If Trim(msBuildingUse) <> "" Then
                lsSql = lsSql & " And DBO.getBldUse(PROP.ProposalId) In ( " & msBuildingUse & ")"
            End If

            lsSql = lsSql & " Order By  ArchitectName,SubMissionDate ASC"

            loDs = clsDataAccessFunctions.GetData(lsSql.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetArchitectWiseProposal", ex.Message)
        End Try

        Return loDs
    End Function

    ''' <summary>
    ''' Returns up to four stage rows for one proposal: the earliest of StageType 3, the latest of
    ''' StageType 2, and the earliest and latest of StageType 11. A subquery that finds nothing
    ''' yields NULL and matches no row. When the first and last type-11 stage are the same row, IN
    ''' returns it once, so fewer than four rows can come back. piProposalId is untyped and is
    ''' pasted unquoted into each subquery, so it must render as a bare id.
    ''' </summary>
    Public Function GetObjectDetailsByProposalId (ByVal piProposalId)As DataSet
        Dim lsSql As String
        Dim loDs As DataSet
        Try
            lsSql = "Select ProposalID, createdOn as ObjectionDate,Remarks,StageID,StageType  "
            lsSql = lsSql & " From BP_ProposalStages  "
            lsSql = lsSql & " Where StageID In ((Select Min(StageID) from BP_ProposalStages Where StageType In (3) And ProposalID=" & piProposalId & "),"
            lsSql = lsSql & " (Select Max(StageID) from BP_ProposalStages Where StageType In (2) And ProposalID=" & piProposalId & "),"
            lsSql = lsSql & " (Select Min(StageID) from BP_ProposalStages Where StageType In (11) And ProposalID=" & piProposalId & "),"
            lsSql = lsSql & " (Select Max(StageID) from BP_ProposalStages Where StageType In (11) And ProposalID=" & piProposalId & ")) "
            ' Ordering by StageID lists the chosen stages in the order they were recorded.
            lsSql = lsSql & " ORDER BY StageID "


            loDs = clsDataAccessFunctions.GetData(lsSql.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetObjectDetailsByProposalId", ex.Message)
        End Try
        Return loDs
    End Function
    ''' <summary>
    ''' Returns the names of locations above the given ones, joined as "A, B". For
    ''' enumLocationType.AREA it walks two levels up from each id in piId (RL, the parent of RL1).
    ''' For any other type it walks one level up (RL1). In both cases the selected level must also
    ''' have LocationType equal to Type.
    ''' </summary>
    Public Function GetDivisionById(ByVal piId As String, ByVal Type As Short) As String
        Dim lsSql As String
        Dim lsOut As String
        Dim loDs As DataSet
        Try
            If Type = enumLocationType.AREA Then
                lsSql = "Select Distinct RL.LocationName from Record$Location RL Inner Join " & _
                        " Record$Location RL1 On RL.LocationId=RL1.ParentLocationID Inner Join" & _
                        " Record$Location RL2 On RL1.LocationId=RL2.ParentLocationID" & _
                        " Where RL2.LocationID In (" & piId & ") And RL.LocationType=" & Type
            Else
                lsSql = "Select Distinct RL1.LocationName from Record$Location RL Inner Join " & _
                        " Record$Location RL1 On RL.LocationId=RL1.ParentLocationID Inner Join" & _
                        " Record$Location RL2 On RL1.LocationId=RL2.ParentLocationID" & _
                        " Where RL2.LocationID In (" & piId & ") And RL1.LocationType=" & Type
            End If

            loDs = clsDataAccessFunctions.GetData(lsSql.ToString, "", Nothing, "TCDataSource")
            ' lsOut starts as Nothing, which compares equal to "". So no comma precedes the first
            ' name: rows "North" and "East" give "North, East". With no rows, Nothing is returned.
            If loDs.Tables(0).Rows.Count > 0 Then
                Dim i As Integer
                For i = 0 To loDs.Tables(0).Rows.Count - 1
                    If lsOut <> "" Then lsOut = lsOut & ", "
                    lsOut = lsOut & loDs.Tables(0).Rows(i).Item("LocationName")
                Next
            End If
            Return lsOut
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetDivisionById", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Produces one summary row per architect from VW_ArchitectSummary, summing counts and day
    ''' totals and deriving averages from them. Filters use the same sentinel and verbatim-fragment
    ''' rules as GetArchitectWiseProposal, but they apply to the view's own columns.
    ''' </summary>
    Public Function GetArchitectHistory(Optional ByVal pdtFromDate As DateTime = #1/1/2004#, Optional ByVal pdtToDate As DateTime = #1/1/1900#, Optional ByVal psArchitectID As String = "-1",Optional ByVal psProposalStatus As String = "-1",Optional ByVal msMouza As String = "-1",Optional ByVal msCaseType As String = "",Optional ByVal msProposalType As String = "",Optional ByVal msProposedProject As String = "",Optional ByVal msPlotArea As String = "",Optional ByVal mdBuiltupArea As String = "",Optional ByVal msNoofFloors As String = "",Optional ByVal msBuildingUse As String = "") As DataSet
        Dim lsSql As String
        Dim loDs As DataSet
        Try

            ' Every average is wrapped in CASE WHEN denominator = 0 THEN 0, which guards against
            ' division by zero. The AvgProp* columns multiply by 100 before dividing, making them
            ' percentages: 3 approved of 12 inward gives 300 / 12 = 25. AvgObjection, AvgShowCause
            ' and AvgDwgSubmit are plain per-inward ratios.
            lsSql = "Select ArchitectID, Replace(ArchitectName,'$',' ') as ArchitectName ,RegistrationNo, PanNumber, " & _
                    " PersonClsID, PersonSubClsID, Sum (TOTALINWARD) as TOTALINWARD, Sum (DocSubmitted) as DocSubmitted ," & _
                    " Sum (NoofDaysDocSubmitted) as NoofDaysDocSubmitted,Case when Sum(DocSubmitted)=0 then 0" & _
                    " Else (Sum(NoofDaysDocSubmitted)) / Sum(DocSubmitted) End as AvgDaystoDocSubmit," & _
                    " Sum(DocNotSubmitted) as DocNotSubmitted," & _
                    " Sum (NoofDaysDocNotSubmitted) as NoofDaysDocNotSubmitted," & _
                    " Case when Sum(DocNotSubmitted)=0 then 0 Else (Sum(NoofDaysDocNotSubmitted) /Sum (DocNotSubmitted)) End as AvgDaystoDocNotSubmit," & _
                    " Sum(TotalObjection) as TotalObjection,Case when Sum(TOTALINWARD)=0 then 0" & _
                    " Else Sum(TotalObjection) /Sum (TOTALINWARD) End as AvgObjection,Sum(TotalObjectionToComplied)" & _
                    " as TotalObjectionToComplied,Sum(NoofDaysToObjectionComplied) as NoofDaysToObjectionComplied,Case when Sum(TotalObjectionToComplied)=0" & _
                    " then 0 Else (Sum(NoofDaysToObjectionComplied) /Sum (TotalObjectionToComplied)) End as AvgDaystoObjComply,Sum(TotalObjectionCompliedPending)" & _
                    " as TotalObjectionCompliedPending ,Sum(NoofDaysPendingToComplied) as NoofDaysPendingToComplied,Case when Sum(TotalObjectionCompliedPending)=0" & _
                    " then 0" & _
                    " Else (Sum(NoofDaysPendingToComplied) /Sum (TotalObjectionCompliedPending)) End as AvgDaystoPendingObjComply,Sum(TotalShowCause)" & _
                    " as TotalShowCause, Case when Sum(TOTALINWARD)=0 then 0 Else (Sum(TotalShowCause) /Sum (TOTALINWARD)) End as AvgShowCause,Sum(TotalShowCauseToComplied)" & _
                    " as TotalShowCauseToComplied ,Sum(NoofDaysToShowCauseComplied) as NoofDaysToShowCauseComplied,Case when Sum(TotalShowCauseToComplied)=0" & _
                    " then 0 Else (Sum(NoofDaysToShowCauseComplied) /Sum (TotalShowCauseToComplied)) End as AvgDaystoShowCauseComply,Sum(TotalCauseCompliedPending)" & _
                    " as TotalCauseCompliedPending ,Case when Sum(TotalCauseCompliedPending)=0 then 0" & _
                    " Else (Sum(NoofDaysPendingToCauseComplied) /Sum (TotalCauseCompliedPending)) End as AvgDaystoPendingShowCauseComply,Sum(TotalDwgSubmitted)" & _
                    " as TotalDwgSubmitted,Case when Sum(TOTALINWARD)=0 then 0 Else (Sum (TotalDwgSubmitted) /Sum (TOTALINWARD)) End as AvgDwgSubmit,Sum(TotalApproved) as TotalApproved,Case when Sum(TOTALINWARD)=0" & _
                    " then 0 Else (Sum (TotalApproved)* 100 ) / Sum (TOTALINWARD)  End as AvgPropApproved,Sum(TotalRejected) as TotalRejected,Case when Sum(TOTALINWARD)=0" & _
                    " then 0" & _
                    " Else (Sum (TotalRejected)*100) / Sum (TOTALINWARD)  End as AvgPropReject,Sum(TotalApprovedWithoutObj) as TotalApprovedWithoutObj, Case when Sum(TOTALINWARD)=0" & _
                    " then 0 Else (Sum (TotalApprovedWithoutObj)*100 ) / Sum (TOTALINWARD)  End as AvgApproveWithoutObj" & _
                    " From VW_ArchitectSummary Where 1=1 "

            If Trim(psArchitectID) <> "-1" Then
                lsSql = lsSql & " And ArchitectID In (" & psArchitectID & ")"
            End If

            If Trim(psProposalStatus) <> "-1" Then
                lsSql = lsSql & " And ProposalStatus In (" & psProposalStatus & ") "
            End If


            If Trim(msMouza) <> "-1" Then
                lsSql = lsSql & " And AreaCode In (" & msMouza & ") "
            End If

            If Trim(msCaseType) <> "" Then
                lsSql = lsSql & " And CaseType In (" & msCaseType & ") "
            End If

            If Trim(msProposalType) <> "" Then
                lsSql = lsSql & " And ProposalType In (" & msProposalType & ") "
            End If

            If Trim(msProposedProject) <> "" Then
                lsSql = lsSql & " And ProposedProject In (" & msProposedProject & ") "
            End If

            If Trim(msPlotArea) <> "" Then
                lsSql = lsSql & " And PlotArea " & msPlotArea
            End If

            If Trim(mdBuiltupArea) <> "" Then
                lsSql = lsSql & " And BuiltupArea " & mdBuiltupArea
            End If

            If Trim(msNoofFloors) <> "" Then
                lsSql = lsSql & " And NoOfFloors " & msNoofFloors
            End If

            If Trim(msBuildingUse) <> "" Then
                lsSql = lsSql & " And BuildingUse In ( " & msBuildingUse & ") "
            End If

            ' The same range is handed to the helper for both ReceivedDate and INWARDDATE.
            ' Whatever condition it returns is applied to each column, so a row must pass both.
            lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ReceivedDate", " AND ", " BETWEEN ")

            lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "INWARDDATE", " AND ", " BETWEEN ")

            ' ArchitectName is grouped as stored, while the SELECT shows it with '$' replaced.
            ' PersonClsID and PersonSubClsID lead the ordering so architects are listed within
            ' their class.
            lsSql = lsSql & " Group By PersonClsID, PersonSubClsID, ArchitectID, ArchitectName,RegistrationNo, PanNumber"
            lsSql = lsSql & " Order By PersonClsID, PersonSubClsID, ArchitectName"


            loDs = clsDataAccessFunctions.GetData(lsSql.ToString, "", Nothing, "TCDataSource")


        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetArchitectHistory", ex.Message)
        End Try

        Return loDs
    End Function

    ''' <summary>
    ''' Returns a single totals row for one architect: the number of inward files, the files with
    ''' documents not submitted, and the average days those documents have been outstanding. Unlike
    ''' GetArchitectHistory there is no "-1" sentinel, so psArchitectID is always applied. It is
    ''' inserted unquoted and must be a single id.
    ''' </summary>
    Public Function GetArchitectFileCount(ByVal pdtFromDate As DateTime, ByVal pdtToDate As DateTime, ByVal psArchitectID As String) As DataSet
        Dim lsSql As String
        Dim loDs As DataSet
        Try

            ' If no documents are pending, NoofDaysDocNotSubmitted is reported as 0 rather than
            ' dividing by zero. With 4 pending files totalling 60 days it is 60 / 4 = 15.
            lsSql = "Select Sum (TOTALINWARD) as TOTALINWARD, Case when Sum(DocNotSubmitted)=0 then 0 Else Sum(NoofDaysDocNotSubmitted) / Sum (DocNotSubmitted) End as NoofDaysDocNotSubmitted, Sum(DocNotSubmitted) as DocNotSubmitted From VW_ArchitectSummary Where 1=1" & _
                    " And ArchitectID=" & psArchitectID

            lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "INWARDDate", " AND ", " BETWEEN ")

            loDs = clsDataAccessFunctions.GetData(lsSql.ToString, "", Nothing, "TCDataSource")


        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetArchitectFileCount", ex.Message)
        End Try

        Return loDs
    End Function

End Class
