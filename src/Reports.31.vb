Imports RALNETEC.DataAccess
Partial Public Class Reports

#Region "Efficiency"
    ''' <summary>
    ''' Builds one row per message flow of building proposals, with received, disposal and
    ''' pending-day figures for each target post, and returns it as a DataSet. Each filter parameter
    ''' is skipped when it holds its sentinel after Trim, so " -1 " is skipped as well. The sentinel
    ''' is "-1" for status, architect and mouza, and an empty string for the rest. Any other value
    ''' adds one And clause. The objection and show-cause counts are compared with "" without Trim.
    ''' </summary>
    Public Function GetEmployeeEfficiency(Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psProposalStatus As String = "-1", Optional ByVal psArchitectID As String = "-1", Optional ByVal msMouza As String = "-1", Optional ByVal msCaseType As String = "", Optional ByVal msProposalType As String = "", Optional ByVal msProposedProject As String = "", Optional ByVal msTargetPostId As String = "", Optional ByVal msNoofFloors As String = "", Optional ByVal msDisposeDays As String = "", Optional ByVal msPendingDays As String = "", Optional ByVal msPlotArea As String = "", Optional ByVal msBuildingUse As String = "", Optional ByVal mdBuiltupArea As String = "", Optional ByVal msNoOfObjections As String = "", Optional ByVal msNoOfShowCouse As String = "") As DataSet
        Dim dsData As DataSet
        Dim sSQL As String
        Try
            ' PlotArea takes PRV.GrossPlotAreaMini when it is above zero, else A1.PlotActualArea.
            ' Prv is left-joined, so a proposal with no previous-sanction row gives NULL, Isnull
            ' turns it into 0, and the annexure value is used. BuiltupArea works the same way with
            ' Sac.TotalResi_NonResi and A1.HowManyTrees. BCPNO falls back to TEMPNO only for an
            ' empty string, because a NULL BCPNo matches no WHEN and yields NULL. Person is
            ' inner-joined on MT.TargetPostID, so a flow without a target row drops out despite
            ' the left join.
            sSQL = "SELECT Msg.MsgId,MT.TARGETPOSTID,Replace(P.Name,'$',' ') as Name ,convert(datetime, IsNull(PahLName,'01/01/1900')) as ReceivedDate,CASE Prop.BCPNo WHEN '' THEN Prop.TEMPNO ELSE Prop.BCPNO END AS BCPNO,Prop.ApplicantName as ApplicantName,Prop.CaseType as CaseType,Prop.ProposalType as ProposalType , DBO.getBldUse(Prop.ProposalId) as BuildingUse,Prop.ProposedProject as ProposedProject,CASE when Isnull(PRV.GrossPlotAreaMini,0) > 0 then Isnull(PRV.GrossPlotAreaMini,0) else A1.PlotActualArea end AS PlotArea,CASE when Isnull(Sac.TotalResi_NonResi,0) > 0 then Isnull(Sac.TotalResi_NonResi,0) else A1.HowManyTrees end AS BuiltupArea,CASE when Isnull(DBO.getNoOfFloors(PROP.ProposalID),0) > '0' then Isnull(DBO.getNoOfFloors(PROP.ProposalID),0) else PROP.CaseDept + '+' + PROP.PahMName end AS NoOfFloors,MF.InwardDate as InwardDate,MF.OutwardDate," & _
            "DBO.GetComplianceDate(MF.MsgId,MF.FlowId, MT.TargetPostId,MF.OutwardDate) as ComplianceDate, DBO.GetReturnedDate(Msg.MsgId,MF.FlowID) as ReturnedDate, DBO.GetFilePosition(MF.MsgId,MF.FlowId, MT.TargetPostId,MF.OutwardDate) AS PresentPosition,CASE convert(datetime, MF.OutwardDate) " & _
            " WHEN '01/01/1900' THEN NULL ELSE MF.OutwardDate  END AS DisposalDate,CASE MF.OutwardDate WHEN '1/1/1900 12:00:00 PM' THEN NULL  ELSE (DATEDIFF(D,MF.InwardDate,MF.OutwardDate)) END as DisposeDays,CASE MF.OutwardDate WHEN '1/1/1900 12:00:00 PM' THEN DATEDIFF(D,convert(datetime, Prop.PahLName),GETDATE()) - dbo.getHoliday(convert(datetime, Prop.PahLName),GETDATE())  ELSE NULL END as PendingDays FROM Message Msg" & _
            " INNER JOIN Message$Document MsgDocument ON Msg.MsgId = MsgDocument.DocId LEFT OUTER JOIN" & _
            " Message_Flow MF ON Msg.MsgID = MF.MsgID INNER JOIN" & _
            " BPPMC_TemplateProposals PROP ON Msg.MsgID = PROP.DocId Inner Join BP_Proposal_AnnexureA1 A1 On A1.ProposalID=PROP.ProposalID Inner Join BP_Proposal_AnnexureA2 A2 On A2.ProposalID=PROP.ProposalID LEFT OUTER JOIN Message_Flow_Target MT" & _
            " ON Msg.MsgID = MT.MsgID AND MF.FlowId = MT.FlowId Inner Join Person P ON P.PostId=MT.TargetPostID LEFT OUTER JOIN BPPMC_PrevSanctionData Prv On Prv.ProposalID = PROP.ProposalID INNER JOIN Record$Location RL on RL.LocationID = PROP.AreaCode LEFT OUTER JOIN BP_SanctionDetails Sac On Sac.ProposalID=PROP.ProposalID WHERE MsgClsId = 6 AND MsgSubClsId = 1 " & _
            " AND Msg.MsgTypId = 3 AND Msg.MsgSubTypId = 0 "
            ' Each filter begins with And because the base text already ends inside a WHERE
            ' clause. Filters must be appended before the date range and the Order By added at the
            ' end.
            If Not Trim(psProposalStatus) = "-1" Then
                sSQL += " And PROP.ProposalStatus In (" & SafeInList(psProposalStatus) & ")"
            End If
            If Not Trim(psArchitectID) = "-1" Then
                sSQL += " And PROP.ArchitectID In (" & SafeInList(psArchitectID) & ") "
            End If
            If Not Trim(msMouza) = "-1" Then
                sSQL += " And PROP.AreaCode In (" & SafeInList(msMouza) & ") "
            End If
            If Not Trim(msCaseType) = "" Then
                sSQL += " And PROP.CaseType In (" & SafeInList(msCaseType) & ") "
            End If
            If Not Trim(msProposalType) = "" Then
                sSQL += " And PROP.ProposalType In (" & SafeInList(msProposalType) & ") "
            End If
            If Not Trim(msProposedProject) = "" Then
                sSQL += " And PROP.ProposedProject In (" & SafeInList(msProposedProject) & ") "
            End If
            If Not Trim(msTargetPostId) = "" Then
                sSQL += " And MT.TARGETPOSTID In (" & SafeInList(msTargetPostId) & ") "
            End If
            If Not Trim(msNoofFloors) = "" Then
                ' The text from SafeCompare follows the expression directly, so it must carry its
                ' own comparison operator and value. The same holds for every SafeCompare use
                ' below. This filter uses getNoOfFloorsCount, not the getNoOfFloors shown in the
                ' NoOfFloors column.
                sSQL += " And " & "DBO.getNoOfFloorsCount(" & "Prop.ProposalID) " & SafeCompare(msNoofFloors)
            End If
            If Not Trim(msBuildingUse) = "" Then
                sSQL += " And DBO.getBldUse(PROP.ProposalId) In ( " & SafeInList(msBuildingUse) & ")"
            End If
            If Not Trim(mdBuiltupArea) = "" Then
                ' This repeats the BuiltupArea CASE from the select list, because a WHERE clause
                ' cannot refer to a select alias. Both copies must be kept in step.
                sSQL += " And case when Isnull(Sac.TotalResi_NonResi,0) > 0 then Isnull(Sac.TotalResi_NonResi,0) else A1.HowManyTrees end " & SafeCompare(mdBuiltupArea)
            End If
            If Not Trim(msPlotArea) = "" Then
                ' This is the same PlotArea fallback as the select list. For example,
                ' GrossPlotAreaMini 0 and PlotActualArea 250 means the comparison runs against
                ' 250.
                sSQL += " And case when Isnull(PRV.GrossPlotAreaMini,0) > 0 then Isnull(PRV.GrossPlotAreaMini,0) else A1.PlotActualArea end " & SafeCompare(msPlotArea)
            End If
            If Not Trim(msDisposeDays) = "" Then
                ' When OutwardDate equals the fixed literal, the expression is NULL and no
                ' comparison with NULL is true, so such rows drop out whenever this filter is set.
                ' Otherwise it counts days from PahLName to OutwardDate, so 1 March to 5 March
                ' gives 4.
                sSQL += " And " & "CASE MF.OutwardDate WHEN '1/1/1900 12:00:00 PM'   " & _
                               "THEN NULL  ELSE (DATEDIFF(D,convert(datetime, Prop.PahLName),MF.OutwardDate)) END " & SafeCompare(msDisposeDays)
            End If
            If Not Trim(msPendingDays) = "" Then
                ' Only rows whose OutwardDate equals the literal get a number here: days from
                ' PahLName to today minus getHoliday over the same span. For example, received 1
                ' March, today 11 March and getHoliday returning 2 gives 8. Every other row is
                ' NULL and is dropped when this filter is set.
                sSQL += " And " & "CASE MF.OutwardDate WHEN '1/1/1900 12:00:00 PM'   THEN DATEDIFF(D,convert(datetime, Prop.PahLName),GETDATE()) - dbo.getHoliday(convert(datetime, Prop.PahLName),GETDATE())  ELSE NULL END " & SafeCompare(msPendingDays)
            End If
            If Not (msNoOfObjections = "") Then
                ' The count comes from GetShowcouseObjectionCount for the flow's message, with the
                ' second argument telling the objection count apart from the show-cause count
                ' below.
                sSQL += " And DBO.GetShowcouseObjectionCount(MF.MsgId,3) " & SafeCompare(msNoOfObjections)
            End If
            If Not (msNoOfShowCouse = "") Then
                sSQL += " And DBO.GetShowcouseObjectionCount(MF.MsgId,2) " & SafeCompare(msNoOfShowCouse)
            End If
            ' The range is applied to the same expression shown as ReceivedDate, so a missing
            ' PahLName is treated as 01/01/1900. The default dates are passed on unchanged to
            ' GetDateRangeFilteration.
            sSQL &= clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "convert(datetime, IsNull(PahLName,'01/01/1900'))", " AND ", " BETWEEN ")
            ' Order By must stay the last clause, after every filter and the date range.
            sSQL += " Order By  MT.TARGETPOSTID"
            dsData = clsDataAccessFunctions.GetData(sSQL.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            ' On any failure the message is logged and dsData is never assigned, so the method
            ' returns Nothing instead of throwing. Callers must test for Nothing before reading
            ' tables.
            clsFunctions.ErrorLog(
            Today, "RALNETEC.BPAMS.Report", "Reports", "GetEmployeeEfficiency", ex.Message)
        Finally
            sSQL = Nothing
        End Try
        Return dsData
    End Function

#End Region

#Region "Proposal"
    ''' <summary>
    ''' Returns each distinct area code, mouza and case type from vw_GenRptMouzaWise whose
    ''' InwardDate lies in the given range.
    ''' </summary>
    Public Function GetProposalMouza(Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psProposalStatus As String = "-1", Optional ByVal psArchitectID As String = "-1", Optional ByVal msMouza As String = "-1", Optional ByVal msCaseType As String = "", Optional ByVal msProposalType As String = "", Optional ByVal msProposedProject As String = "", Optional ByVal msTargetPostId As String = "") As DataSet
        Dim dsData As DataSet
        Dim sSQL As String
        Try
            ' "Where 1=1" lets every appended condition start with AND, whether or not other
            ' conditions come before it.
            sSQL = "SELECT  AreaCode, Mouza, CaseType as CaseType  FROM vw_GenRptMouzaWise Where 1=1"
            sSQL &= clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN ")
            ' GROUP BY with no aggregates collapses repeated view rows, so each area, mouza and
            ' case type combination appears once.
            sSQL += " GROUP BY AreaCode, Mouza,CaseType "
            sSQL += " order by Mouza,CaseType  ASC "
            dsData = clsDataAccessFunctions.GetData(sSQL.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(
            Today, "RALNETEC.BPAMS.Report", "Reports", "GetProposalMouza", ex.Message)
        Finally
            sSQL = Nothing
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Sums the received, approved, objection, show-cause, rejected, pending and dwelling counts
    ''' from vw_GenRptArchitectWise. Each group is an architect with case type, proposal type,
    ''' building use and floors, joined with the architect's contact and validity details.
    ''' </summary>
    Public Function GetProposalDeatilsByArchitect(Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psProposalStatus As String = "-1", Optional ByVal psArchitectID As String = "-1", Optional ByVal msCaseType As String = "", Optional ByVal msProposalType As String = "", Optional ByVal msProposedProject As String = "", Optional ByVal msTargetPostId As String = "", Optional ByVal msNoofFloors As String = "", Optional ByVal menHardCopyReceived As Reports.HardCoprReceived = Reports.HardCoprReceived.All, Optional ByVal msDivisionId As String = "-1", Optional ByVal msBuildingUse As String = "", Optional ByVal msNoofDewelling As String = "", Optional ByVal msMouza As String = "-1") As DataSet
        Dim dsData As DataSet
        Dim sSQL As String
        Try
            ' Person and Exp_ServiceDetails are left-joined, so view rows whose ArchitectId has no
            ' Person match still appear, with NULL name, address and contact columns. A '$' in the
            ' stored name or address is shown as a space.
            sSQL = "SELECT ArchitectId, Replace(P.Name,'$',' ') as Name,  Replace(P.Address,'$',' ') as Address, CaseType, BuildingUse as BuildingUse, ProposalType as ProposalType,NoOfFloors as NoOfFloors,sum(NoOfFlats) AS Totaldwelling, sum(TotalReceived) as TotalReceived, sum(TotalApproved) as TotalApproved, sum(TotalObjection) as TotalObjection, sum(TotalShowcause) as TotalShowcause, sum(TotalRejected) as TotalRejected, sum(TotalPending) as TotalPending, FloorCount, P.Mobile as MobileNo ,P.RegistrationNo as RegistrationNo, P.PanNumber as EmpanelNo, Exp.RelievingDate as ValidityDate FROM vw_GenRptArchitectWise VW Left Outer Join Person P On P.PersonId=VW.ArchitectId Left Outer Join Exp_ServiceDetails Exp On P.PersonId=Exp.ExpId Where 1=1"
            ' The range here is on ProposalDate, while GetProposalMouza filters on InwardDate.
            sSQL &= clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ProposalDate", " AND ", " BETWEEN ")
            If Not Trim(msCaseType) = "" Then
                sSQL += " And CaseType In (" & SafeInList(msCaseType) & ") "
            End If
            If Not Trim(psArchitectID) = "-1" Then
                sSQL += " And ArchitectID In (" & SafeInList(psArchitectID) & ") "
            End If
            If Not Trim(msNoofFloors) = "" Then
                sSQL += " And FloorCount " & SafeCompare(msNoofFloors)
            End If
            ' All adds nothing, Received keeps rows with a non-empty PahLName, and NotReceived
            ' keeps rows with an empty one. A NULL PahLName satisfies neither comparison, so it
            ' appears only under All.
            Select Case menHardCopyReceived
                Case Reports.HardCoprReceived.All
                Case Reports.HardCoprReceived.Received
                    sSQL += " And PahLName<>'' "
                Case Reports.HardCoprReceived.NotReceived
                    sSQL += " And PahLName='' "
            End Select
            If Not Trim(msDivisionId) = "-1" Then
                sSQL += " And Division In ( " & SafeInList(msDivisionId) & ")"
            End If
            If Not Trim(msBuildingUse) = "" Then
                sSQL += " And BuildingUse In ( " & SafeInList(msBuildingUse) & ")"
            End If
            If Not Trim(msNoofDewelling) = "" Then
                ' The dwelling test runs on NoOfFlats in each view row before summing. It selects
                ' rows, not groups by their Totaldwelling total.
                sSQL += " And NoOfFlats  " & SafeCompare(msNoofDewelling)
            End If
            If Not Trim(msProposalType) = "" Then
                sSQL += " And ProposalType In (" & SafeInList(msProposalType) & ") "
            End If
            If Not Trim(msProposedProject) = "" Then
                sSQL += " And ProposedProject In (" & SafeInList(msProposedProject) & ") "
            End If
            If Not Trim(psProposalStatus) = "-1" Then
                sSQL += " And ProposalStatus In (" & SafeInList(psProposalStatus) & ")"
            End If
            If Not Trim(msMouza) = "-1" Then
                sSQL += " And AreaCode In (" & SafeInList(msMouza) & ") "
            End If
            ' Every non-aggregated column in the SELECT must be listed here. A new select column
            ' needs adding here too. Each distinct address, mobile, registration or validity date
            ' splits an architect into separate groups.
            sSQL += " GROUP BY ArchitectId, P.Name,CaseType, ProposalType, BuildingUse, NoOfFloors,FloorCount,P.Address,P.Mobile,P.RegistrationNo,P.PanNumber,Exp.RelievingDate "
            sSQL += " Order by P.Name,CaseType, ProposalType, BuildingUse, NoOfFloors, P.Address,P.Mobile,P.RegistrationNo,P.PanNumber,Exp.RelievingDate  ASC "
            dsData = clsDataAccessFunctions.GetData(sSQL.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            ' On failure the message is logged and the method returns Nothing.
            clsFunctions.ErrorLog(
            Today, "RALNETEC.BPAMS.Report", "Reports", "GetProposalMouza", ex.Message)
        Finally
            sSQL = Nothing
        End Try
        Return dsData
    End Function
    ''' <summary>
    ''' Gives the same summed counts as the architect report, grouped by area code, mouza, case
    ''' type, proposal type, building use and floors from vw_GenRptMouzaWise.
    ''' </summary>
    Public Function GetProposalDeatilsByMouza(Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psProposalStatus As String = "-1", Optional ByVal psArchitectID As String = "-1", Optional ByVal msMouza As String = "-1", Optional ByVal msCaseType As String = "", Optional ByVal msProposalType As String = "", Optional ByVal msProposedProject As String = "", Optional ByVal msTargetPostId As String = "", Optional ByVal msNoofFloors As String = "", Optional ByVal menHardCopyReceived As Reports.HardCoprReceived = Reports.HardCoprReceived.All, Optional ByVal msDivisionId As String = "-1", Optional ByVal msBuildingUse As String = "", Optional ByVal msNoofDewelling As String = "") As DataSet
        Dim dsData As DataSet
        Dim sSQL As String
        Try
            sSQL = "SELECT AreaCode, Mouza, CaseType, BuildingUse as BuildingUse, ProposalType as ProposalType,NoOfFloors as NoOfFloors, sum(NoOfFlats) AS Totaldwelling, sum(TotalReceived) as TotalReceived, sum(TotalApproved) as TotalApproved, sum(TotalObjection) as TotalObjection, sum(TotalShowcause) as TotalShowcause, sum(TotalRejected) as TotalRejected, sum(TotalPending) as TotalPending, FloorCount FROM vw_GenRptMouzaWise Where 1=1"
            ' The range applies to ProposalDate before any other filter. Later filters only add
            ' further And clauses.
            sSQL &= clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ProposalDate", " AND ", " BETWEEN ")
            If Not Trim(msCaseType) = "" Then
                sSQL += " And CaseType In (" & SafeInList(msCaseType) & ") "
            End If
            If Not Trim(msMouza) = "-1" Then
                sSQL += " And AreaCode In (" & SafeInList(msMouza) & ") "
            End If
            If Not Trim(psArchitectID) = "-1" Then
                sSQL += " And ArchitectId In (" & SafeInList(psArchitectID) & ") "
            End If
            If Not Trim(msNoofFloors) = "" Then
                sSQL += " And FloorCount " & SafeCompare(msNoofFloors)
            End If
            ' Hard-copy filtering matches the architect report: All adds nothing, and a NULL
            ' PahLName is kept only under All.
            Select Case menHardCopyReceived
                Case Reports.HardCoprReceived.All
                Case Reports.HardCoprReceived.Received
                    sSQL += " And PahLName<>'' "
                Case Reports.HardCoprReceived.NotReceived
                    sSQL += " And PahLName='' "
            End Select
            If Not Trim(msDivisionId) = "-1" Then
                sSQL += " And Division In ( " & SafeInList(msDivisionId) & ")"
            End If
            If Not Trim(msBuildingUse) = "" Then
                sSQL += " And BuildingUse In ( " & SafeInList(msBuildingUse) & ")"
            End If
            If Not Trim(msNoofDewelling) = "" Then
                ' NoOfFlats is tested per view row before summing into Totaldwelling.
                sSQL += " And NoOfFlats  " & SafeCompare(msNoofDewelling)
            End If
            If Not Trim(msProposalType) = "" Then
                sSQL += " And ProposalType In (" & SafeInList(msProposalType) & ") "
            End If
            If Not Trim(msProposedProject) = "" Then
                sSQL += " And ProposedProject In (" & SafeInList(msProposedProject) & ") "
            End If
            If Not Trim(psProposalStatus) = "-1" Then
                sSQL += " And ProposalStatus In (" & SafeInList(psProposalStatus) & ")"
            End If
            ' FloorCount is grouped along with NoOfFloors because it is selected without an
            ' aggregate. Rows with the same NoOfFloors but different FloorCount stay apart.
            sSQL += " GROUP BY AreaCode, Mouza, CaseType, ProposalType, BuildingUse, NoOfFloors,FloorCount "
            sSQL += " order by Mouza, CaseType, ProposalType, BuildingUse, NoOfFloors  ASC "
            dsData = clsDataAccessFunctions.GetData(sSQL.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(
            Today, "RALNETEC.BPAMS.Report", "Reports", "GetProposalMouza", ex.Message)
        Finally
            sSQL = Nothing
        End Try
        Return dsData
    End Function

#End Region

    ''' <summary>
    ''' Lists reconciled challan payments with positive budget-line amounts. Each row carries its
    ''' bank, payment details, top-level budget head and the proposal's number, applicant, mouza and
    ''' plot. Amounts are summed per group.
    ''' </summary>
    Public Function GetChallanAmountByBank(Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal msMouza As String = "-1", Optional ByVal msQueryType As String = "", Optional ByVal psProposalStatus As String = "-1", Optional ByVal msCaseType As String = "", Optional ByVal msProposalType As String = "", Optional ByVal msProposedProject As String = "", Optional ByVal msPlotArea As String = "", Optional ByVal msBuildingHeight As String = "", Optional ByVal mdBuiltupArea As String = "", Optional ByVal msDivisionId As String = "-1", Optional ByVal msPlinthArea As String = "") As DataSet
        Dim sSQL As String
        Dim dsData As DataSet
        Try

            ' Mst1 resolves each budget line to its top-level head. When Mst.ParentID is 0 the
            ' line's own row is used, otherwise its parent, so budget 15 with parent 4 reports row
            ' 4's description. The inner join to BPTMC_ReconcilChallan keeps only challans that
            ' have a reconcile row. DepositDate is formatted with SQL Server style 103
            ' (dd/mm/yyyy).
            sSQL = "Select TC.BankName,TC.BranchName, Convert(varchar,TC.VerificationDate,103) as DepositDate, " & _
                    "Sum(CB.Amount) as Amount,RC.PaymentMode as PaymentMode, RC.PayorderNo as PayorderNo,RC.ReconcileDate as ReconcileDate, RC.BankName as DDBank ,Mst1.Description as Description , BP.BCPNO as BCPNO, BP.ApplicantName as ApplicantName,RL1.LocationName as Mouza ," & _
                    "BP.AreaCode, BP.PlotNo as PlotNo From BPTMC_TemplateChallan TC " & _
                    "Inner Join BPPMC_TemplateProposals BP On BP.ProposalId=TC.ProposalId " & _
                    "Inner Join BP_Proposal_AnnexureA1 A1 On A1.ProposalID=BP.ProposalID " & _
                    "Inner Join BP_Proposal_AnnexureA2 A2 On A2.ProposalID=BP.ProposalID " & _
                    "Inner Join BP_Proposal_AnnexureB B On B.ProposalID=BP.ProposalID " & _
                    "Left Join BPPMC_PrevSanctionData Prv On Prv.ProposalID = BP.ProposalID " & _
                    "Inner Join Record$Location RL On RL.LocationID=BP.WardId " & _
                     "Inner Join Record$Location RL1 On RL1.LocationID=BP.AreaCode " & _
                     "Inner Join BPTMC_ChallanBudgetDetails CB On CB.ChallanId=TC.ChallanId  " & _
                      "Inner Join BPTMC_BudgetMaster Mst On Mst.Id=CB.BudgetId " & _
                        "Left Outer Join BPTMC_BudgetMaster Mst1 On Mst1.Id = Case Mst.ParentID WHEN 0 THEN  Mst.ID ELSE Mst.ParentID  END " & _
                     "Left Outer Join BP_SanctionDetails Sac On Sac.ProposalID=BP.ProposalID " & _
                    "Inner join BPTMC_ReconcilChallan RC On RC.ChallanId=TC.ChallanId " & _
                    " Where CB.Amount > 0 "

            ' The date range is applied to TC.VerificationDate before the caller's own fragment is
            ' appended.
            sSQL &= clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "TC.VerificationDate", " AND ", " BETWEEN ")
            If Not Trim(msQueryType) = "" Then
                ' msQueryType is concatenated as-is with no connector. It must start with its own
                ' AND or OR and be valid SQL in this position.
                sSQL = sSQL & msQueryType
            End If
            If Not Trim(msMouza) = "-1" Then
                sSQL += " And AreaCode In (" & SafeInList(msMouza) & ") "
            End If
            If Not Trim(psProposalStatus) = "-1" Then
                sSQL += " And BP.ProposalStatus In (" & SafeInList(psProposalStatus) & ") "
            End If
            If Not Trim(msCaseType) = "" Then
                sSQL += " And BP.CaseType In (" & SafeInList(msCaseType) & ") "
            End If
            If Not Trim(msProposalType) = "" Then
                sSQL += " And BP.ProposalType In (" & SafeInList(msProposalType) & ") "
            End If
            If Not Trim(msProposedProject) = "" Then
                sSQL += " And BP.ProposedProject In (" & SafeInList(msProposedProject) & ") "
            End If
            If Not Trim(msPlotArea) = "" Then
                ' Same plot-area fallback as elsewhere: a missing or zero previous-sanction area
                ' falls back to A1.PlotActualArea.
                sSQL += " And case when Isnull(PRV.GrossPlotAreaMini,0) > 0 then Isnull(PRV.GrossPlotAreaMini,0) else A1.PlotActualArea end " & SafeCompare(msPlotArea)
            End If
            If Not Trim(msPlinthArea) = "" Then
                ' A missing or zero Sac.PlinthArea falls back to A1.PlotZone.
                sSQL += " And case when Isnull(Sac.PlinthArea,0) > 0 then Isnull(Sac.PlinthArea,0) else A1.PlotZone  end " & SafeCompare(msPlinthArea)
            End If
            If Not Trim(msBuildingHeight) = "" Then
                ' getMaxBuldHeight is used when it returns above zero; otherwise HeightofBuilding
                ' is compared.
                sSQL += " And case when Isnull(DBO.getMaxBuldHeight(BP.ProposalID),0) > 0 then Isnull(DBO.getMaxBuldHeight(BP.ProposalID),0) else HeightofBuilding end " & SafeCompare(msBuildingHeight)

            End If
            If Not Trim(mdBuiltupArea) = "" Then
                ' A missing or zero sanctioned total falls back to A1.HowManyTrees.
                sSQL += " And case when Isnull(Sac.TotalResi_NonResi,0) > 0 then Isnull(Sac.TotalResi_NonResi,0) else A1.HowManyTrees end " & SafeCompare(mdBuiltupArea)
            End If
            If Not Trim(msDivisionId) = "-1" Then
                ' Here the division list is matched against BP.WardId, the same column that joins
                ' RL.
                sSQL += " And BP.WardId In ( " & SafeInList(msDivisionId) & ")"
            End If
            ' Grouping uses TC.VerificationDate itself rather than the formatted DepositDate text.
            ' Sum(CB.Amount) therefore totals the budget lines that share a deposit timestamp and
            ' the other grouped values.
            sSQL += " Group By TC.BankName,TC.BranchName, TC.VerificationDate,RC.PaymentMode, RC.PayorderNo,RC.ReconcileDate,RC.BankName ,Mst1.Description,BP.BCPNO ,BP.ApplicantName,RL1.LocationName ,BP.AreaCode, BP.PlotNo "
            ' Ordering by the date column keeps deposits chronological within each bank, which
            ' sorting the dd/mm/yyyy text would not.
            sSQL += " Order By TC.BankName, TC.VerificationDate"
            dsData = clsDataAccessFunctions.GetData(sSQL.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            ' On failure the message is logged and dsData is returned unassigned, which is
            ' Nothing.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetAmountByParentBudgetHead", ex.Message)
        End Try
        Return dsData
    End Function

End Class
