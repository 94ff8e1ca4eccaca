Imports System
Imports System.Data
Imports RALNETEC.DataAccess
Imports System.Text.RegularExpressions

Partial Public Class Reports

    ''' <summary>
    ''' Function will return all details of a Proposal
    ''' </summary>
    ''' <returns>Dataset</returns>
    Public Function GetAllSanctionProposal(Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psProposalStatus As String = "-1", Optional ByVal psArchitectID As String = "-1", Optional ByVal msMouza As String = "-1", Optional ByVal msCaseType As String = "", Optional ByVal msProposalType As String = "", Optional ByVal msProposedProject As String = "", Optional ByVal msOrderBy As String = "", Optional ByVal msPlotArea As String = "", Optional ByVal msBuildingHeight As String = "", Optional ByVal msRoadWidth As String = "", Optional ByVal mdBuiltupArea As String = "", Optional ByVal msNoofFloors As String = "", Optional ByVal menHardCopyReceived As HardCoprReceived = HardCoprReceived.All, Optional ByVal msDivisionId As String = "-1", Optional ByVal msBuildingUse As String = "", Optional ByVal msNoofDewelling As String = "", Optional ByVal msFAR As String = "", Optional ByVal msCDPLandUse As String = "", Optional ByVal msPlinthArea As String = "", Optional ByVal msBudgetHead As String = "-1", Optional ByVal msQueryType As String = "", Optional ByVal sChallanStatus As String = "") As DataSet
        ' Holds the whole SELECT text. Each optional filter below appends one " And ..." clause to
        ' it. Because the base query ends in "Where 1=1" plus one more condition, every appended
        ' clause can start with And, whichever filters are supplied.
        Dim msFinalQuery As String   'Sql Query
        Try

            ' Most derived columns use the same pattern: take the stored sanction or
            ' previous-sanction value when it is above zero, otherwise fall back to an annexure or
            ' proposal column. For example, a proposal with no BPPMC_PrevSanctionData row gets
            ' NULL from the left join, which IsNull turns into 0, so PlotArea comes from
            ' A1.PlotActualArea. The final condition keeps only the BPTMC_PlotDetails row with the
            ' highest ActionId for each proposal. A proposal with no plot-detail row has a NULL
            ' PT.ActionId and is dropped, even though PT is an outer join.
            msFinalQuery = "Select Distinct " & _
                           "BP.ProposalID as ProposalID, convert(datetime, IsNull(PahLName,'01/01/1900')) as ReceivedDate, " & _
                           "case when BP.BCPNO <> '' then BP.BCPNO else BP.TempNo end as FileNo, " & _
                           "BP.ApplicantName as ApplicantName, BP.ApplicantAddress as ApplicantAddress, " & _
                           "BP.OwnerPeth as MobileNo, " & _
                           "BP.ArchitectTypeName as ArchitectName, " & _
                           "DBO.getBldUse(BP.ProposalId) as BuildingUse, " & _
                           "P.PanNumber as EmpanelmentNo , " & _
                           "BP.ArchitectID as ArchitectID , " & _
                           "BP.ProposalType as ProposalType , " & _
                           "BP.ProposedProject as ProposedProject , " & _
                           "BP.CaseType as CaseType, " & _
                           "RL.LocationName as Division, " & _
                           " RL1.LocationName as Mouza, " & _
                           "BP.PlotNo, " & _
                           "case when Isnull(PRV.GrossPlotAreaMini,0) > 0 then Isnull(PRV.GrossPlotAreaMini,0) else A1.PlotActualArea end AS PlotArea, " & _
                           "case when Isnull(Sac.PlinthArea,0) > 0 then Isnull(Sac.PlinthArea,0) else A1.PlotZone  end AS PlinthArea, " & _
                           "case when Isnull(Sac.TotalResi_NonResi,0) > 0 then Isnull(Sac.TotalResi_NonResi,0) else A1.HowManyTrees end AS BuiltupArea," & _
                           "case when Isnull(DBO.getNoOfFloors(BP.ProposalID),0) > '0' then Isnull(DBO.getNoOfFloors(BP.ProposalID),0) else BP.CaseDept + '+' + BP.PahMName end AS NoOfFloors, " & _
                           "case when Isnull(DBO.getMaxBuldHeight(BP.ProposalID),0) > 0 then Isnull(DBO.getMaxBuldHeight(BP.ProposalID),0) else HeightofBuilding end AS BuildingHeight, " & _
                           " case when Isnull(PT.RoadWidth,0) > 0 then Isnull(PT.RoadWidth,0) else Isnull(ExistingWidthStreet,0) end AS RoadWidthAsperSite, " & _
                                  "case when Isnull(PRV.ConsumedFSI,0) > 0 then Isnull(PRV.ConsumedFSI,0) else A1.FstStreetPescribedWidth end AS FAR," & _
                           "case when Isnull(DBO.getNoOfFlats(BP.ProposalID),0) > 0 then Isnull(DBO.getNoOfFlats(BP.ProposalID),0) else A2.TotalNoofTenements end AS NoOfFlats," & _
                           "BP.ProposalStatus as ProposalStatus, CURRENTSTAGEID, " & _
                           "Isnull(Sac.CCNo,'') as CCNo, Isnull(Sac.CCDate,'01/01/1900') as CCDate, case when Isnull(Prv.ZoneName,'')  <> '' then Isnull(Prv.ZoneName,'')  else IsNull(BH.AreaZone,0) end AS Landuse  " & _
                           "From BPPMC_TemplateProposals BP " & _
                            "Inner Join BP_Proposal_AnnexureA1 A1 On A1.ProposalID=BP.ProposalID " & _
                                    "Inner Join BP_Proposal_AnnexureA2 A2 On A2.ProposalID=BP.ProposalID " & _
                                "Inner Join BP_Proposal_AnnexureB B On B.ProposalID=BP.ProposalID " & _
                                "Left Join BPPMC_PrevSanctionData Prv On Prv.ProposalID = BP.ProposalID " & _
                                "Inner Join Record$Location RL On RL.LocationID=BP.WardId " & _
                                 "Inner Join Record$Location RL1 On RL1.LocationID=BP.AreaCode " & _
                                 "Inner Join Person P On P.PersonID=BP.ArchitectId " & _
                                 "Left Outer Join BPTMC_PlotDetails PT On PT.ProposalId=BP.ProposalID " & _
                                 "Left Outer Join BPTMC_BuildingHead BH On BH.ProposalId=BP.ProposalID " & _
                                "Left Outer Join BPTMC_TemplateChallan TC On TC.ProposalId=BP.ProposalId " & _
                                "Left Outer Join BP_SanctionDetails Sac On Sac.ProposalID=BP.ProposalID " & _
                           "Where 1=1 " & _
                           "And PT.ActionId IN ( " & _
                           "select Top 1 (ActionId) From BPTMC_PlotDetails PT1 " & _
                           "Where PT.ProposalId=PT1.ProposalId Order By ActionId DESC) "

            ' The multi-value filters use "-1" or an empty string to mean no filter. Each supplied
            ' list goes through SafeInList, which returns it unchanged or throws. A throw lands in
            ' the Catch below, so the caller gets Nothing instead of an unfiltered result.
            If Trim(psProposalStatus) <> "-1" Then
                msFinalQuery = msFinalQuery & " And BP.ProposalStatus In (" & SafeInList(psProposalStatus) & ") "
            End If


            If Trim(psArchitectID) <> "-1" Then
                msFinalQuery = msFinalQuery & " And BP.ArchitectID In (" & SafeInList(psArchitectID) & ") "
            End If

            If Trim(msMouza) <> "-1" Then
                msFinalQuery = msFinalQuery & " And BP.AreaCode In (" & SafeInList(msMouza) & ") "
            End If

            If Trim(msCaseType) <> "" Then
                msFinalQuery = msFinalQuery & " And BP.CaseType In (" & SafeInList(msCaseType) & ") "
            End If

            If Trim(msProposalType) <> "" Then
                msFinalQuery = msFinalQuery & " And BP.ProposalType In (" & SafeInList(msProposalType) & ") "
            End If

            If Trim(msProposedProject) <> "" Then
                msFinalQuery = msFinalQuery & " And BP.ProposedProject In (" & SafeInList(msProposedProject) & ") "
            End If


            ' Filters on the challan outer join. Because TC can match several rows for one
            ' proposal, the Distinct in the select list keeps each proposal to one output row, as
            ' long as the other selected columns agree.
            If Trim(sChallanStatus) <> "" Then
                msFinalQuery = msFinalQuery & " And TC.ChallanStatus In (" & SafeInList(sChallanStatus) & ") "
            End If


            ' The range filters repeat the exact CASE expression from the select list. That way a
            ' filter such as "> 500" tests the same value the report shows, including the fallback
            ' column. If the select expression changes, change the matching filter too.
            If Trim(msPlotArea) <> "" Then
                msFinalQuery = msFinalQuery & " And case when Isnull(PRV.GrossPlotAreaMini,0) > 0 then Isnull(PRV.GrossPlotAreaMini,0) else A1.PlotActualArea end " & SafeCompare(msPlotArea)
            End If

            If Trim(msPlinthArea) <> "" Then
                msFinalQuery = msFinalQuery & " And case when Isnull(Sac.PlinthArea,0) > 0 then Isnull(Sac.PlinthArea,0) else A1.PlotZone  end " & SafeCompare(msPlinthArea)
            End If


            If Trim(msBuildingHeight) <> "" Then
                msFinalQuery = msFinalQuery & " And case when Isnull(DBO.getMaxBuldHeight(BP.ProposalID),0) > 0 then Isnull(DBO.getMaxBuldHeight(BP.ProposalID),0) else HeightofBuilding end " & SafeCompare(msBuildingHeight)
            End If


            If Trim(msRoadWidth) <> "" Then
                msFinalQuery = msFinalQuery & " And case when Isnull(PT.RoadWidth,0) > 0 then Isnull(PT.RoadWidth,0) else Isnull(ExistingWidthStreet,0) end " & SafeCompare(msRoadWidth)
            End If

            If Trim(mdBuiltupArea) <> "" Then
                msFinalQuery = msFinalQuery & " And case when Isnull(Sac.TotalResi_NonResi,0) > 0 then Isnull(Sac.TotalResi_NonResi,0) else A1.HowManyTrees end " & SafeCompare(mdBuiltupArea)
            End If

            ' The floors filter compares DBO.getNoOfFloorsCount, not the NoOfFloors display
            ' column. That column can be text such as CaseDept + '+' + PahMName, so the numeric
            ' comparison is made against the count function.
            If Trim(msNoofFloors) <> "" Then
                msFinalQuery = msFinalQuery & " And DBO.getNoOfFloorsCount(BP.ProposalID) " & SafeCompare(msNoofFloors)
            End If

            ' HardCoprReceived.All adds nothing. Received keeps rows whose PahLName is non-empty,
            ' and NotReceived keeps rows where it is exactly empty. The same column is converted
            ' into the ReceivedDate shown in the report.
            If menHardCopyReceived = HardCoprReceived.All Then
            ElseIf menHardCopyReceived = HardCoprReceived.Received Then
                msFinalQuery = msFinalQuery & " And BP.PahLName<>'' "
            ElseIf menHardCopyReceived = HardCoprReceived.NotReceived Then
                msFinalQuery = msFinalQuery & " And BP.PahLName='' "
            End If


            If Trim(msDivisionId) <> "-1" Then
                msFinalQuery = msFinalQuery & " And BP.WardId In ( " & msDivisionId & ")"
            End If


            If Trim(msBuildingUse) <> "" Then
                msFinalQuery = msFinalQuery & " And DBO.getBldUse(BP.ProposalId) In ( " & msBuildingUse & ")"
            End If


            If Trim(msNoofDewelling) <> "" Then
                msFinalQuery = msFinalQuery & " And case when Isnull(DBO.getNoOfFlats(BP.ProposalID),0) > 0 then Isnull(DBO.getNoOfFlats(BP.ProposalID),0) else A2.TotalNoofTenements end  " & msNoofDewelling
            End If


            If Trim(msFAR) <> "" Then
                msFinalQuery = msFinalQuery & " And case when Isnull(PRV.ConsumedFSI,0) > 0 then Isnull(PRV.ConsumedFSI,0) else A1.FstStreetPescribedWidth end " & msFAR
            End If


            If Trim(msCDPLandUse) <> "" Then
                msFinalQuery = msFinalQuery & " And BH.AreaZone IN (" & msCDPLandUse & ")"
            End If

            If Trim(msBudgetHead) <> "-1" Then
                msFinalQuery = msFinalQuery & " And TC.ChallanStatus=1 And TC.ChallanBudgetHeadId In (" & msBudgetHead & ")"
            End If

            If Trim(msQueryType) <> "" Then
                msFinalQuery = msFinalQuery & msQueryType
            End If

            ' The date limits are passed to clsEnums.GetDateRangeFilteration together with the
            ' same converted PahLName expression used for ReceivedDate. Whatever that returns is
            ' appended after all other filters and before any ORDER BY, so the ORDER BY stays the
            ' last clause.
            msFinalQuery = msFinalQuery & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "convert(datetime, IsNull(PahLName,'01/01/1900'))", " AND ", " BETWEEN ")
            ' The sort text is passed through SqlSortColumn before being appended. No sort is
            ' added when msOrderBy is blank, so row order is then whatever the server returns.
            If Trim(msOrderBy) <> "" Then
                msFinalQuery = msFinalQuery & " Order By " & SqlSortColumn(msOrderBy)
            End If
            ' Runs the built text against the "TCDataSource" connection through
            ' clsDataAccessFunctions.GetData, with no parameters.
            Return clsDataAccessFunctions.GetData(msFinalQuery.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            ' Both SQL failures and the ArgumentException from SafeInList or SafeCompare are
            ' logged here. Nothing is returned, so the Function falls through and yields Nothing.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetAllSanctionProposal", ex.Message)
        Finally
            msFinalQuery = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns at most one row: the detail with the highest DetailID among the proposal's actions
    ''' of stage type miType. Both arguments are Integers, so only digits reach the query. If no
    ''' such action exists, an empty table is returned.
    ''' </summary>
    Public Function GetBDARejectedFileNo(ByVal piProposalID As Integer, ByVal miType As Integer) As DataSet
        Dim msFinalQuery As String   'Sql Query
        Try
            'On Action Getting FileNo
            msFinalQuery = "Select Top 1 PAD.DetailID,PAD.ProposalActionID, StartDate, EndDate, FileNo " & _
            "From BP_ProposalActionDetailS PAD Inner Join BP_PROPOSALACTIONS PA On PA.ProposalActionID=PAD.ProposalActionID " & _
            "Where PA.ProposalId=" & piProposalID & " And PA.StageType=" & miType & " Order BY PAD.DetailID DESC"

            Return clsDataAccessFunctions.GetData(msFinalQuery.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetBDARejectedFileNo", ex.Message)
        End Try
    End Function
    'Amount Paid By BudgetHead
    Public Function GetAmountByBudgetHead(ByVal piProposalID As Integer, Optional ByVal msBudgetId As String = "-1", Optional ByVal sChallanStatus As String = "") As DataSet
        ' Totals TotalChallanAmount per budget head, verification date, bank and pay-order number.
        ' For example, two unreconciled challans under the same head on the same date, for 100 and
        ' 50, give one row with Amount 150 and empty BankCode and ScrollNo, because the
        ' reconciliation join is outer.
        Dim msQuery As String
        Try
            msQuery = "Select Mst.Description as Description , Mst.Id, Sum(TC.TotalChallanAmount) as Amount, TC.VerificationDate as DepositDate, Isnull(RC.BankName,'') as BankCode, Isnull(RC.PayOrderNo,'') as ScrollNo " & _
                      "From BPTMC_TemplateChallan TC Inner Join BPTMC_BudgetMaster Mst On Mst.Id=TC.ChallanBudgetHeadID " & _
                        "Left Outer Join BPTMC_ReconcilChallan RC On RC.ChallanId=TC.ChallanId " & _
                      "Where TC.ProposalID=" & piProposalID & " And TC.TotalChallanAmount > 0 "

            ' An empty challan status means any status. A budget id of "-1" means all heads. Both
            ' lists are checked by SafeInList before they are appended.
            If Trim(sChallanStatus) <> "" Then
                msQuery = msQuery & " And TC.ChallanStatus In (" & SafeInList(sChallanStatus) & ") "
            End If

            If Trim(msBudgetId) <> "-1" Then
                msQuery = msQuery & " And Mst.Id In (" & SafeInList(msBudgetId) & ") "
            End If

            ' The GROUP BY must list every non-aggregated select column. The ones named here match
            ' the select list, so adding a column above needs a matching entry here.
            msQuery = msQuery & " Group By Mst.Id, Mst.Description, TC.VerificationDate, RC.BankName, RC.PayOrderNo "

            Return clsDataAccessFunctions.GetData(msQuery.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetAmountByBudgetHead", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rolls line amounts from BPTMC_ChallanBudgetDetails up to each head's parent. Mst1 is joined
    ''' on ParentID, or on the head itself when ParentID is 0. For example, a line on head 7 whose
    ''' ParentID is 3 is summed under head 3's description, and head 3 (ParentID 0) sums under its
    ''' own. "All" skips the status filter.
    ''' </summary>
    Public Function GetAmountByParentBudgetHead(ByVal piProposalID As Integer, Optional ByVal psChallanStatus As String = "All", Optional ByVal msBudgetId As String = "-1") As DataSet
        Dim msQuery As String
        Try
            msQuery = "Select Mst1.Description as Description , Sum(CB.Amount) as Amount, TC.ChallanStatus , TC.ChallanBudgetHeadID " & _
                          "From BPTMC_TemplateChallan TC Inner Join BPTMC_ChallanBudgetDetails CB On CB.ChallanId=TC.ChallanId Inner Join BPTMC_BudgetMaster Mst On Mst.Id=CB.BudgetId Left Outer Join BPTMC_BudgetMaster Mst1 On Mst1.Id = Case Mst.ParentID WHEN 0 THEN  Mst.ID ELSE Mst.ParentID  END " & _
                            "Left Join BPTMC_ReconcilChallan RC On RC.ChallanId=TC.ChallanId " & _
                          "Where TC.ProposalID=" & piProposalID & " And CB.Amount > 0 "

            If Trim(psChallanStatus) <> "All" Then
                msQuery = msQuery & " And TC.ChallanStatus In (" & psChallanStatus & ")"
            End If

            If Trim(msBudgetId) <> "-1" Then
                msQuery = msQuery & " And Mst.Id In (" & msBudgetId & ") "
            End If

            ' Grouping also by ChallanStatus and ChallanBudgetHeadID means one parent head can
            ' appear in several rows, one per status and challan header head.
            msQuery = msQuery & " Group By Mst1.Description, TC.ChallanStatus,TC.ChallanBudgetHeadID  "

            Return clsDataAccessFunctions.GetData(msQuery.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetAmountByParentBudgetHead", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Like the parent roll-up, but sums per individual BudgetId across all of the proposal's
    ''' challans, with "All" and "-1" again meaning no filter.
    ''' </summary>
    Public Function GetAmountByBudgetId(ByVal piProposalID As Integer, Optional ByVal psChallanStatus As String = "All", Optional ByVal msBudgetId As String = "-1") As DataSet
        Dim msQuery As String
        Try
            msQuery = "Select Mst.Description as Description , Sum(CB.Amount) as Amount, CB.BudgetId " & _
                          "From BPTMC_TemplateChallan TC Inner Join BPTMC_ChallanBudgetDetails CB On CB.ChallanId=TC.ChallanId Inner Join BPTMC_BudgetMaster Mst On Mst.Id=CB.BudgetId " & _
                            "Left Join BPTMC_ReconcilChallan RC On RC.ChallanId=TC.ChallanId " & _
                          "Where TC.ProposalID=" & piProposalID & " And CB.Amount > 0 "

            If Trim(psChallanStatus) <> "All" Then
                msQuery = msQuery & " And TC.ChallanStatus In (" & psChallanStatus & ")"
            End If

            If Trim(msBudgetId) <> "-1" Then
                msQuery = msQuery & " And Mst.Id In (" & msBudgetId & ") "
            End If

            msQuery = msQuery & " Group By Mst.Description, CB.BudgetId  "

            Return clsDataAccessFunctions.GetData(msQuery.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetAmountByBudgetId", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Lists challans with their proposal and reconciliation details. An empty challan number means
    ''' all challans, and the date range is applied to TC.Challandate.
    ''' </summary>
    Public Function GetChallanDetailsTMC(Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal piChallanNo As String = "") As DataSet
        Dim msFinalQuery As String
        Try
            ' The nested join joins TC to RC first, then attaches the pair to the proposal. Only
            ' challans that have a reconciliation row are listed. OwnerName falls back to
            ' OwnerFName only when ApplicantName is exactly empty; a NULL name takes the ELSE
            ' branch and stays NULL.
            msFinalQuery = "SELECT UPPER(Prop.BCPNO) AS BCPNo,Prop.InwardDate,TC.ChallanNo, TC.ChallanDate, CASE Prop.ApplicantName WHEN ''" & _
                           " THEN OwnerFName  ELSE Prop.ApplicantName END  AS OwnerName, Prop.ArchitectTypeName AS ArchitectName,TC.TotalChallanAmount" & _
                           " AS ChallanAmount,RC.ReceiptNo, TC.VerificationDate,TC.PaymentMode,ChallanAmount as PaidAmount,TC.ChallanStatus  " & _
                           " FROM dbo.BPPMC_TemplateProposals Prop " & _
                           "INNER JOIN dbo.BPTMC_TemplateChallan TC INNER JOIN  dbo.BPTMC_ReconcilChallan RC ON TC.ChallanId = RC.ChallanId " & _
                           "ON TC.ProposalId = Prop.ProposalId " & _
                           "Where 1=1 "
            ' The check is not trimmed, so an all-space value reaches SafeInList, fails its
            ' pattern and throws. The error is then logged and Nothing is returned.
            If piChallanNo <> "" Then
                msFinalQuery = msFinalQuery & " And TC.ChallanNo In (" & SafeInList(piChallanNo) & ")"
            End If

            ' Same date-range helper as the proposal report, here applied to the challan date
            ' column.
            msFinalQuery = msFinalQuery & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "TC.Challandate", " AND ", " BETWEEN ")
            Return clsDataAccessFunctions.GetData(msFinalQuery.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            ' Logged under the name "GetChallanByTMC", not the method's own name, so log searches
            ' need that string.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetChallanByTMC", ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Itemises budget lines per challan with summed amount and area. It can be narrowed to one
    ''' challan, to chosen heads and to budget types.
    ''' </summary>
    Public Function GetAmountByBudgetIdAMC(ByVal piProposalID As Integer, Optional ByVal psChallanStatus As String = "All", Optional ByVal msBudgetId As String = "-1", Optional ByVal msBudgetTyp As String = "", Optional ByVal piChallanId As Integer = 0) As DataSet
        Dim msQuery As String
        Try
            'Challan Details Report
            msQuery = "Select Mst.Description as Description , Mst.BudgetHead, Sum(CB.Amount) as Amount," & _
                      "IsNull(dbo.getParentBudgetName(ParentID),'') as ParentDescription, Sum(CB.Area) as Area, CB.BudgetId," & _
                      " TC.ChallanId, TC.ChallanNo, TC.ChallanDate, CB.HelpLogic From BPTMC_TemplateChallan TC" & _
                      " Inner Join BPTMC_ChallanBudgetDetails CB On CB.ChallanId=TC.ChallanId Inner Join BPTMC_BudgetMaster" & _
                      " Mst On Mst.Id=CB.BudgetId Left Join BPTMC_ReconcilChallan RC On RC.ChallanId=TC.ChallanId" & _
                      " Where TC.ProposalID=" & piProposalID & " And CB.Amount > 0 "

            If Trim(psChallanStatus) <> "All" Then
                msQuery = msQuery & " And TC.ChallanStatus In (" & psChallanStatus & ")"
            End If

            ' A challan id of 0 or less means all of the proposal's challans. An Integer is
            ' appended directly as digits.
            If piChallanId > 0 Then
                msQuery = msQuery & " And TC.ChallanId =" & piChallanId
            End If

            If Trim(msBudgetId) <> "-1" Then
                msQuery = msQuery & " And Mst.Id In (" & msBudgetId & ") "
            End If
            ' Any non-empty type filters on Mst.Type. Text containing a comma is rewritten by
            ' GetComma and used in an IN list. A single value is quoted with its apostrophes
            ' doubled, so A'B becomes 'A''B'.
            If UCase(msBudgetTyp) <> "" Then

                If InStr(1, msBudgetTyp, ",") > 0 Then
                    msBudgetTyp = GetComma(msBudgetTyp)
                    msQuery = msQuery & " And Mst.Type In (" & msBudgetTyp & ") "
                Else
                    msQuery = msQuery & " And Mst.Type ='" & Replace(msBudgetTyp, "'", "''") & "'"
                End If

            End If

            ' Mst.ParentID is grouped so that dbo.getParentBudgetName(ParentID) may appear in the
            ' select list. CB.HelpLogic is grouped so lines with different HelpLogic values stay
            ' separate.
            msQuery = msQuery & " Group By Mst.Description,Mst.BudgetHead, CB.BudgetId, TC.ChallanId, TC.ChallanNo, TC.ChallanDate ,Mst.ParentID,CB.HelpLogic  "

            Return clsDataAccessFunctions.GetData(msQuery.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetAmountByBudgetIdAMC", ex.Message)
        End Try
    End Function

    'Accepts a comma separated list of numbers or quoted literals
    Private Function SafeInList(ByVal psList As String) As String
        ' One list item is an optional minus sign, digits and an optional decimal part, or a
        ' single-quoted literal in which an embedded quote must be doubled. For example, "1, -2.5,
        ' 'A''B'" matches, while "1, x" does not, because x is neither a number nor quoted.
        Const sItem As String = "(?:-?\d+(?:\.\d+)?|'(?:[^']|'')*')"
        ' The whole string must be one or more items separated by commas, with spaces allowed
        ' around each. An empty or blank string therefore throws, which is why callers check for
        ' blank before calling.
        If Not Regex.IsMatch(psList, "^\s*" & sItem & "\s*(?:,\s*" & sItem & "\s*)*$") Then
            Throw New ArgumentException("Invalid list value.")
        End If
        ' Returns the input unchanged; nothing is added or removed.
        Return psList
    End Function

    'Accepts a numeric comparison such as "> 10" or "Between 10 And 20"
    Private Function SafeCompare(ByVal psExpr As String) As String
        ' The text must consist only of whitespace-separated tokens, ignoring case: one or two of
        ' the characters < > = !, the words BETWEEN or AND, or numbers. So "> 10", "<= 5.5" and
        ' "Between 10 And 20" pass, while "> 10 Or 1" throws because Or is not an allowed token.
        ' The input is returned unchanged.
        If Not Regex.IsMatch(psExpr, "^\s*(?:(?:[<>=!]{1,2}|BETWEEN|AND|-?\d+(?:\.\d+)?)\s*)+$", RegexOptions.IgnoreCase) Then
            Throw New ArgumentException("Invalid comparison value.")
        End If
        Return psExpr
    End Function

End Class
