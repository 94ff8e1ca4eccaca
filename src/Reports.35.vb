Option Strict Off
Imports System.Text
Imports RALNETEC.DAL
Imports RALNETEC.BPAMS.Utils
Imports RALNETEC.Verification
Imports RALNETEC.DataAccess


Partial Public Class Reports
    ''' <summary>
    ''' Builds SQL reports over building-proposal records and runs each one through
    ''' clsDataAccessFunctions.GetData against the "TCDataSource" connection name, returning the
    ''' resulting DataSet. Each method starts from a fixed SELECT whose WHERE clause opens with 1=1
    ''' or a fixed condition. It then appends " AND ..." fragments chosen by its optional arguments
    ''' and finishes with an ORDER BY, so every filter must be appended before the ORDER BY. Each
    ''' method keeps its query text in a local, so no state is shared between them. On any exception
    ''' a method logs the message through clsFunctions.ErrorLog under "Reports" and returns Nothing
    ''' rather than rethrowing, so callers must test for Nothing.
    ''' </summary>
    Function GetSanctionFileDetails(Optional ByVal pdtSanctionFromDate As DateTime = #1/1/1900#, Optional ByVal pdtSanctionToDate As DateTime = #1/1/1900#, Optional ByVal msQueryString As String = "", Optional ByVal msFilterOn As DateType = DateType.ApprovalDate, Optional ByVal msOrgShortName As String = "") As DataSet

        Dim mstrSQLQuery As String
        Try

            ' Left joins run from proposal to sanction plot, then building, then building use,
            ' then floor. That gives one row per floor of each building use, and a proposal with
            ' no plot still yields a single row. The ISNULL wrappers turn missing levels into 0,
            ' '' or 01/01/1900 instead of NULL. The sanction row joins on ProposalId alone, and
            ' its CC date is formatted with style 103, which is dd/mm/yyyy.
            mstrSQLQuery = "select BP.ProposalID,BP.Title,dbo.GetCaseType(BP.ProposalId) as CaseType,BP.RevNo,BP.TempNo,BP.BCPNO,dbo.GetProposalType(BP.ProposalId) as ProposalType,dbo.GetProposedProject(BP.ProposalId) as ProposedProject,BP.InwardDate, BP.AreaCode,BP.DEID,BP.DEName,BP.EEID,BP.EEName,BP.PlotNo,BP.FinalPlotNo,BP.HissaNo,BP.CTSNo,BP.TikaNo,BP.GutNo,BP.ApplicantName,BP.ApplicantAddress,BP.ArchitectType,BP.ArchitectID,BP.ArchitectTypeName,BP.PlotArea,BP.ApprovalDate,BP.ActionID,BP.CaseTrack,BP.CaseDept,BP.WardID,BP.CaseSubType,BP.PahFName,BP.PahMName,BP.PahLName,BP.PahAddress,BP.PahPeth,BP.OwnerPeth,BP.OwnerFName,BP.OwnerMName,BP.OwnerLName,BP.OwnerAddrress,BP.TotalFSI,BP.ProposalRemarks,BP.BIAECheck,BP.ProposalOtherType,BP.PrintingFlag,BP.ReservationID,BP.ParentProposalID,BP.AutoDCRRunKey,BP.CurrentStageID,BP.PropUniqueID,BP.Sector,BP.FolderName,BP.PinCode1,BP.PinCode2,Isnull(SP.PlotId,0) as PlotId,Isnull(SP.PlotNo,'') as PlotNo" &
                     " ,DBO.GetPlotUse(Isnull(SP.PlotId,0)) as PlotUse ,Isnull(SP.PlotSubUse,0) as PlotSubUse,Isnull(SP.GrossPlotArea,0) as GrossPlotArea,Isnull(SP.NetPlotArea,0) as NetPlotArea, DBO.BuildingFSI(BP.ProposalId) as BuildingFSI, Isnull(SP.NetPlotArea_Plus_Addition,0) as NetPlotArea_Plus_Addition,Isnull(SP.Average_PlotWidth,0) as Average_PlotWidth " &
                     ",Isnull(SP.Average_PlotDepth,0) as Average_PlotDepth,Isnull(SP.Internal_RoadArea,0) as Internal_RoadArea ,Isnull(SP.Excess_Coverage,0) as Excess_Coverage , Isnull(SP.Excess_Tenement,0) as Excess_Tenement ,Isnull(SP.ClubHouse_Area,0) as ClubHouse_Area " &
                     ",Isnull(SP.Slum_TDRArea,0) as Slum_TDRArea ,Isnull(SP.Amenity_TDRArea,0) as Amenity_TDRArea,Isnull(SP.Existing_StructureArea,0) as Existing_StructureArea ,Isnull(SP.Surrendered_Area,0) as Surrendered_Area, Isnull(SP.TemporaryConstArea,0) as TemporaryConstArea,Isnull(SP.ExtraFSI,0) as ExtraFSI,Isnull(SP.AdditionalFSI,0) as AdditionalFSI" &
                     " ,Isnull(PB.FrontMargin,0) as FrontMargin,Isnull(PB.RearMargin,0) as RearMargin,Isnull(PB.Side1Margin,0) as Side1Margin,Isnull(PB.Side2Margin,0) as Side2Margin,Isnull(SP.SubStructure_No,0) as SubStructure_No,Isnull(SP.SubStructure_Area,0) as SubStructure_Area, Isnull(SP.Podium,0) as Podium,Isnull(SP.IndUnit_No,0) as IndUnit_No,Isnull(SP.ReadyRecknorRate,0) as ReadyRecknorRate,Isnull(SP.IsCheckBy,0) as IsCheckBy,Isnull(SP.IsthereAnyBasement,0) as IsthereAnyBasement,Isnull(SP.Amenity_Area,0) as Amenity_Area,Isnull(SP.Openspace_Area,0) as Openspace_Area," &
                     " Isnull(SP.Radarodacolumn,0) as Radarodacolumn,Isnull(SP.Radarodabasement,0) as Radarodabasement,Isnull(SP.BalancePlotArea,0) as BalancePlotArea,Isnull(SP.Excess_Balacony,0) as Excess_Balacony,Isnull(SP.TotalCoverage,0) as TotalCoverage,Isnull(SP.ScrutinyDate,'01/01/1900') as ScrutinyDate,Isnull(SF.FloorName,'') as FloorName ,Isnull(SF.SlabArea,0) as FloorArea,dbo.getPropertyAddress(BP.ProposalID) as PropertyAddress," &
                     " Isnull(SF.FloorID,0) as FloorId,Isnull(SF.NoofUnits,0) as UnitNo,Isnull(PB.BuildingID,0) as BuildingID,Isnull(BSU.FSI,0) as FSI,Isnull(PB.Name,'') as UnitName,Isnull(PB.BuildingHeight,0) as BuildingHeight," &
                     " DBO.getNoOfFloorsCount(BP.ProposalID) as FloorCount, DBO.getFlatsCount(BP.ProposalId) as TotalFlats, DBO.GetBuildingUse(Isnull(BSU.BuildingUseId,0)) as BuildingUse,DBO.GetProposalStatus(BP.ProposalId) as ProposalStatus, Isnull(Sac.CCNO,'') as CCNo, Convert(varchar(11), Isnull(Sac.CCDate,'01/01/1900'),103) as CCDate, DBO.getFlatDetail(Isnull(SF.FloorID,0)) as TotalFlats From BPPmc_TemplateProposals BP Left join B_sanctionPlots SP ON SP.ProposalId=BP.ProposalId Left join B_sanctionBuildings PB ON PB.PlotID=SP.PlotID Left Outer Join B_SanctionBuildingUse BSU On BSU.BuildingID=PB.BuildingID  Left Outer Join B_sanctionfloors SF ON SF.BuildingUseId=BSU.BuildingUseId" &
                     " Left Outer Join BPPMC_TemplateSanctions Sac On Sac.ProposalId=BP.ProposalId "


            ' For "PMC", AreaCode must resolve through Record$location to a location that has both
            ' a parent and a grandparent. These are inner joins and none of their columns are
            ' selected, so they only filter: a proposal whose AreaCode breaks that chain drops out
            ' of the report.
            If msOrgShortName = "PMC" Then
                mstrSQLQuery += " Inner Join Record$location REL  On BP.AREACODE = REL.LOCATIONID Inner Join Record$location REL1 On REL1.LOCATIONID =REL.ParentLocationId Inner Join Record$location REL2 On REL2.LOCATIONID =REL1.ParentLocationId Where 1=1 "
            Else
                ' The 1=1 lets every later filter begin with " And ", whether or not any condition
                ' came before it.
                mstrSQLQuery += " Where 1=1 "
            End If


            ' The caller's text is appended verbatim after " And ". It must therefore be valid SQL
            ' against the aliases BP, SP, PB, BSU, SF and Sac, and also REL, REL1 and REL2 when
            ' the organisation is "PMC".
            If Trim(msQueryString) <> "" Then
                mstrSQLQuery = mstrSQLQuery & " And " & msQueryString
            End If

            If Len(Trim(pdtSanctionFromDate)) = 0 Then pdtSanctionFromDate = #1/1/1900#
            If Len(Trim(pdtSanctionToDate)) = 0 Then pdtSanctionToDate = Now()

            ' A to-date left at its 1/1/1900 default means "up to now". The from-date keeps
            ' 1/1/1900, so with both defaults the range runs from 1900 to the current moment.
            If pdtSanctionToDate = #1/1/1900# Then pdtSanctionToDate = Now()

            ' The DateType picks the column that the date range applies to. BetweenScrutiny,
            ' BetweenPreSub and any value without a Case add no date condition at all, so only the
            ' other filters apply.
            Select Case msFilterOn

                Case DateType.ApprovalDate
                    mstrSQLQuery += clsEnums.GetDateRangeFilteration(pdtSanctionFromDate, pdtSanctionToDate, "ApprovalDate", " AND ", " BETWEEN ")
                Case DateType.InwardDate
                    mstrSQLQuery += clsEnums.GetDateRangeFilteration(pdtSanctionFromDate, pdtSanctionToDate, "InwardDate", " AND ", " BETWEEN ")
                Case DateType.CCDate
                    mstrSQLQuery += clsEnums.GetDateRangeFilteration(pdtSanctionFromDate, pdtSanctionToDate, "CCDate", " AND ", " BETWEEN ")
                Case DateType.BetweenScrutiny
                Case DateType.BetweenPreSub

            End Select
            ' Ordering by plot, building, building use and then floor follows the nesting of the
            ' joins and keeps each building's floors together in the output.
            mstrSQLQuery &= " Order by PB.PlotID, PB.BuildingID ,BSU.BuildingUseId , SF.FloorId "

            ' GetData's DataSet becomes the function result. If any earlier step or this call
            ' throws, the result is never assigned and the function returns Nothing.
            GetSanctionFileDetails = clsDataAccessFunctions.GetData(mstrSQLQuery.ToString(), "", Nothing, "TCDataSource")

        Catch ex As Exception

            Dim msModuleName As String = "GetDynamicBudgets", msErrorDescription As String = ex.Message
            ' The failure is only logged, so the caller sees just a Nothing result and no
            ' exception.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", msModuleName, msErrorDescription)
        Finally

            ' Clearing the local query string does not affect the DataSet already assigned as the
            ' result.
            mstrSQLQuery = Nothing
        End Try

    End Function
    ''' <summary>
    ''' This variant inner joins plots and buildings, so proposals without a sanctioned plot and
    ''' building are left out. Floors link straight to the building with no building-use level.
    ''' Per-category FSI columns come from the building row, and the plot and floor columns have no
    ''' ISNULL defaults.
    ''' </summary>
    Function GetSanctionFileDetails_Old(Optional ByVal pdtSanctionFromDate As DateTime = #1/1/1900#, Optional ByVal pdtSanctionToDate As DateTime = #1/1/1900#, Optional ByVal msQueryString As String = "") As DataSet

        Dim mstrSQLQuery As String
        Try

            mstrSQLQuery = "select BP.ProposalID,BP.Title,dbo.GetCaseType(BP.ProposalId) as CaseType,BP.RevNo,BP.TempNo,BP.BCPNO,dbo.GetProposalType(BP.ProposalId) as ProposalType,dbo.GetProposedProject(BP.ProposalId) as ProposedProject,BP.InwardDate,BP.AreaCode,BP.DEID,BP.DEName,BP.EEID,BP.EEName,BP.PlotNo,BP.FinalPlotNo,BP.HissaNo" &
            ",BP.CTSNo,BP.TikaNo,BP.GutNo,BP.ApplicantName,BP.ApplicantAddress,BP.ArchitectType,BP.ArchitectID,BP.ArchitectTypeName,BP.PlotArea,BP.ApprovalDate,BP.ActionID,BP.CaseTrack,BP.CaseDept,BP.WardID" &
            ",BP.CaseSubType,BP.PahFName,BP.PahMName,BP.PahLName,BP.PahAddress,BP.PahPeth,BP.OwnerPeth,BP.OwnerFName,BP.OwnerMName,BP.OwnerLName,BP.OwnerAddrress,BP.TotalFSI,BP.ProposalRemarks,BP.BIAECheck" &
            ",BP.ProposalOtherType,BP.PrintingFlag,BP.ReservationID,BP.ParentProposalID,BP.AutoDCRRunKey,BP.CurrentStageID,BP.PropUniqueID,BP.Sector,BP.FolderName,BP.PinCode1,BP.PinCode2,SP.PlotId,SP.PlotNo,DBO.GetPlotUse(SP.PlotId) as PlotUse " &
            ",SP.PlotSubUse,SP.GrossPlotArea,SP.NetPlotArea,SP.NetPlotArea_Plus_Addition,SP.Average_PlotWidth,SP.Average_PlotDepth,SP.Internal_RoadArea,SP.Excess_Coverage,SP.Excess_Tenement,SP.ClubHouse_Area,SP.Slum_TDRArea,SP.Amenity_TDRArea,SP.Existing_StructureArea,SP.Surrendered_Area,SP.TemporaryConstArea,SP.ExtraFSI,SP.AdditionalFSI" &
            ",SP.SubStructure_No,SP.SubStructure_Area,SP.Podium,SP.IndUnit_No,SP.ReadyRecknorRate,SP.IsCheckBy,SP.IsthereAnyBasement,SP.Radarodacolumn,SP.Radarodabasement,SP.BalancePlotArea,SP.Excess_Balacony,SP.TotalCoverage,SP.ScrutinyDate,SF.FloorName,SF.SlabArea as FloorArea,dbo.getPropertyAddress(BP.ProposalID) as PropertyAddress,SF.FloorID,SF.NoofUnits as UnitNo" &
            ",PB.BuildingID,PB.Resi_FSI as Resi_FSI,PB.Comm_FSI as Comm_FSI,PB.Ind_FSI as Ind_FSI,PB.Prof_Off as Prof_Off,PB.Special_FSI as Special_FSI,PB.Name as UnitName,PB.BuildingHeight, DBO.getNoOfFloorsCount(BP.ProposalID) as FloorCount, DBO.GetBuildingUse(Isnull(PB.BuildingId,0)) as BuildingUse,DBO.GetProposalStatus(BP.ProposalId) as ProposalStatus" &
            " From BPPmc_TemplateProposals BP Inner join B_sanctionPlots SP ON SP.ProposalId=BP.ProposalId Inner join B_sanctionBuildings PB ON PB.PlotID=SP.PlotID Left Outer Join B_sanctionfloors SF ON SF.BuildingId=PB.BuildingId" &
            " Where 1=1 "


            ' The caller's condition is appended verbatim, as in GetSanctionFileDetails, but here
            ' only the aliases BP, SP, PB and SF exist.
            If Trim(msQueryString) <> "" Then
                mstrSQLQuery = mstrSQLQuery & " And " & msQueryString
            End If

            If Len(Trim(pdtSanctionFromDate)) = 0 Then pdtSanctionFromDate = #1/1/1900#
            If Len(Trim(pdtSanctionToDate)) = 0 Then pdtSanctionToDate = Now()

            If pdtSanctionToDate = #1/1/1900# Then pdtSanctionToDate = Now()

            ' The ApprovalDate range is added only when both years are after 1900. A 1900 to-date
            ' has just been replaced by the current time, so in practice the test depends on the
            ' from-date. With the default 1/1/1900 no date condition is added; with a from-date in
            ' any later year, the range from that date to the to-date is applied.
            If pdtSanctionFromDate.Year > 1900 And pdtSanctionToDate.Year > 1900 Then
                mstrSQLQuery += clsEnums.GetDateRangeFilteration(pdtSanctionFromDate, pdtSanctionToDate, "ApprovalDate", " AND ", " BETWEEN ")
            End If

            ' There is no building-use level here, so rows are ordered by plot, building and floor
            ' only.
            mstrSQLQuery &= " Order by PB.PlotID, PB.BuildingID , SF.FloorId "

            GetSanctionFileDetails_Old = clsDataAccessFunctions.GetData(mstrSQLQuery.ToString(), "", Nothing, "TCDataSource")

        Catch ex As Exception

            Dim msModuleName As String = "GetSanctionFileDetails_Old", msErrorDescription As String = ex.Message
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", msModuleName, msErrorDescription)
        Finally

            mstrSQLQuery = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Lists proposals together with the message target that has the highest FlowID for each
    ''' document message; DISTINCT removes repeated rows. Every string filter treats "ALL" as "no
    ''' filter", except piCurrentDesig, which uses "-1", and psSancTypeForInOut, psNorReSub and
    ''' psOffType, which act only on specific codes. Values are passed through RequireNumberList
    ''' before being placed in the SQL, and all conditions are combined with AND.
    ''' </summary>
    Function GetInwardDetailNGMC(Optional ByVal pdtFromDate As DateTime = #1/1/2004#, Optional ByVal pdtToDate As DateTime = #1/1/1900#, Optional ByVal psSortOnColumn As String = " InwardDate ", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING, Optional ByVal psCaseType As String = "ALL", Optional ByVal psProposalType As String = "ALL", Optional ByVal psSactionedType As String = "ALL", Optional ByVal psZone As String = "ALL", Optional ByVal psWard As String = "ALL", Optional ByVal psPropStatus As String = "ALL", Optional ByVal psStatus As String = "ALL", Optional ByVal psDwgSubStatus As String = "ALL", Optional ByVal psDocSubStatus As String = "ALL", Optional ByVal psSiteSubStatus As String = "ALL", Optional ByVal piCurrentDesig As String = "-1", Optional ByVal psMsgState As String = "ALL", Optional ByVal psArcID As String = "ALL", Optional ByVal psSancTypeForInOut As String = "0", Optional ByVal psNorReSub As String = "0", Optional ByVal psOffType As String = "1", Optional ByVal PreFormat As String = "ALL", Optional ByVal menDateBetween As enFiterDateType = enFiterDateType.Consultant_submitted, Optional ByVal menFilterBy As enFiterType = enFiterType.SubDivisionLayoutDate, Optional ByVal blWithPayment As Boolean = False) As DataSet
        Dim msSQLQuery As New StringBuilder
        Dim mstrSactypeId As String

        Try

            ' Every join is an inner join, so a proposal appears only if it has a message, a flow
            ' target, a Message$Document row, a person and designation, both annexure rows and a
            ' BP_Proposal_Status row. ProposalStatus 1, 2 and 3 map to In Process, Rejected and
            ' Approved, and any other value gives NULL. CaseSubType 0, 1 and 2 map to the sanction
            ' labels, and anything else gives '-'. PlotNo shows 'Other - ' plus BP.PlotNo when
            ' GutNo is 'other'; otherwise it shows the colony plot name looked up by GutNo, or '-'
            ' if none is found.
            msSQLQuery.Append(" select Distinct BP.ProposalID,Msg.MsgSubTypID,BP.DocID,msg.MsgCreateDt,MFT.TargetID,MFT.FlowID,BP.WardID,  
 BP.OwnerFName,BP.ArchitectTypeName,P.Name as OfficerName,Dsg.DesignationName,Dsg.DesignationID,BP.TempNO,  
 BP.BCPNO, BP.InwardDate, BP.CaseTrack, BP.ApprovalDate, BPA1.SubDivisionLayoutDate, ProposalStatus, BP.Sector as ZoneId, 
 case ProposalStatus when 1 then 'In Process' when 2 then 'Rejected' when 3 then 'Approved' end as Status, 
 MFT.SentDate,MD.Remarks,P.PostID,  
 (select LocationName from Record$Location where LocationId=BP.AreaCode) as Zone,  
 (select LocationName from Record$Location where LocationId=BP.WardId) as Ward,  
 CaseSubType,case CaseSubType when 0 then '24 Hrs' when 1 then '30 Days' when 2 then '60 Days' else '-' End as SanctionedType , BPS.DwgSubStatus as DwgSubStatus , isnull(BPS.DwgRemark,'') as DwgRemark,  
 isnull(case BP.GutNo when 'other' then 'Other - '+BP.PlotNo else (select PlotName from BP_Colony_Plots where PlotId=BP.GutNo) End,'-')  as PlotNo,  
 isnull((select ColonyName from BP_ColonyMaster where ColonyId=BP.Sector),'-') as ColonyName, 
 MD.IsCheckedOut as PreFormat, BPS.DocReceiveDate as DocReceiveDate 
 from BPPMC_TemplateProposals BP  
 Inner Join Message Msg on msg.MSGID=BP.DOCID  
 Inner Join Message_Flow_Target MFT on MSG.MSGID=MFT.MSGID  
 Inner Join Message$Document MD  on MD.DOCID=MSG.MSGID  
 Inner Join Person P on P.PersonID=MFT.TargetID  
 Inner Join Designation Dsg On Dsg.DesignationID=P.DesignID  
 Inner Join BP_Proposal_AnnexureA1 BPA1 On BPA1.ProposalID=BP.ProposalID  
 Inner Join BP_Proposal_AnnexureA2 BPA2 On BPA2.ProposalID=BP.ProposalID  
 Inner Join BP_Proposal_Status BPS On BPA1.ProposalID=BPS.ProposalID  
 Where MFT.FLOWID IN  
 (select Top 1 (FlowID) From Message_Flow_Target MT Where MT.MSGID=msg.MSGID Order By FlowID DESC)  ")

            ' When payment is requested, only proposals with at least one challan of ChallanType 1
            ' and PaymentStatus 0 are kept.
            If blWithPayment Then
                msSQLQuery.Append("And BP.ProposalId IN (Select PC.ProposalId From B_ProposalChallans PC Where PC.ProposalId=BP.ProposalId 
And ChallanType=1 And PaymentStatus=0) ")
            End If

            ' Only the to-date has a special default: 1/1/1900 becomes the current time. The
            ' from-date default of 1/1/2004 is used exactly as given.
            If pdtToDate = #1/1/1900# Then pdtToDate = Now()

            ' psSactionedType filters CaseSubType and also sets the day allowance used by the
            ' sanction-time test further down: "0" gives 1, "1" gives 5 and "2" gives 7. That test
            ' reads the allowance only under this same "not ALL" condition.
            If psSactionedType <> "ALL" Then
                msSQLQuery.Append(" AND casesubtype = ").Append(RequireNumberList(psSactionedType, "psSactionedType"))
                Select Case psSactionedType
                    Case "0"
                        mstrSactypeId = 1
                    Case "1"
                        mstrSactypeId = 5
                    Case "2"
                        mstrSactypeId = 7
                End Select
            End If

            If psZone <> "ALL" Then

                ' A zone of "-1" does not filter on Sector at all. It selects rows whose
                ' DepthOfInnerChowk is at least 500 instead.
                If psZone = "-1" Then
                    msSQLQuery.Append(" AND DepthOfInnerChowk >=500 ")
                Else
                    msSQLQuery.Append(" AND Sector = ").Append(RequireNumberList(psZone, "psZone"))
                End If

            End If

            If psCaseType <> "ALL" Then
                msSQLQuery.Append(" AND BP.CaseType = ").Append(RequireNumberList(psCaseType, "psCaseType"))
            End If

            If psWard <> "ALL" Then
                msSQLQuery.Append(" AND WardId = ").Append(RequireNumberList(psWard, "psWard"))
            End If

            If psProposalType <> "ALL" Then
                msSQLQuery.Append(" AND ProposalType = ").Append(RequireNumberList(psProposalType, "psProposalType"))
            End If

            If psPropStatus <> "ALL" Then
                ' From here on, the status, sub-status, designation, message-state and architect
                ' filters use IN (...), so each one can take a comma-separated list. The filters
                ' above them use = and so match a single value.
                msSQLQuery.Append(" AND BP.ProposalStatus in (").Append(RequireNumberList(psPropStatus, "psPropStatus")).Append(")")
            End If

            If psDwgSubStatus <> "ALL" Then
                msSQLQuery.Append(" And BPS.DwgSubStatus in(").Append(RequireNumberList(psDwgSubStatus, "psDwgSubStatus")).Append(")")
            End If
            If psDocSubStatus <> "ALL" Then
                msSQLQuery.Append(" And BPS.DocSubStatus in(").Append(RequireNumberList(psDocSubStatus, "psDocSubStatus")).Append(")")
            End If
            If psSiteSubStatus <> "ALL" Then
                msSQLQuery.Append(" And BPS.SiteSubStatus in(").Append(RequireNumberList(psSiteSubStatus, "psSiteSubStatus")).Append(")")
            End If
            If piCurrentDesig <> "-1" Then
                msSQLQuery.Append(" AND Msg.CurrentDesignationId in( ").Append(RequireNumberList(piCurrentDesig, "piCurrentDesig")).Append(")")
            End If
            If psMsgState <> "ALL" Then
                msSQLQuery.Append(" AND Msg.state  in (").Append(RequireNumberList(psMsgState, "psMsgState")).Append(")")
            End If
            If psArcID <> "ALL" Then
                msSQLQuery.Append(" AND BP.ArchitectId  in (").Append(RequireNumberList(psArcID, "psArcID")).Append(")")
            End If

            ' Diplaying the Pending Proposals at initial survey 
            If psOffType = "1" Then
                ' With the default psOffType of "1", the report is limited to ProposalStatus 1 and
                ' message state 1. Because all conditions are combined with AND, psPropStatus and
                ' psMsgState can only narrow this set further, never widen it.
                msSQLQuery.Append(" AND BP.ProposalStatus in (1) AND Msg.State in (1)")
            Else
                ' "2" applies the same two conditions written as equalities. Any other psOffType
                ' value adds neither condition.
                If psOffType = "2" Then
                    ' Diplaying the Pending Proposals at Scooting
                    msSQLQuery.Append(" AND BP.ProposalStatus=1 AND Msg.State=1")
                End If
            End If

            ' PreFormat is compared with Message$Document.IsCheckedOut, which the SELECT also
            ' returns under the PreFormat alias.
            If PreFormat <> "ALL" Then
                msSQLQuery.Append(" AND IsCheckedOut = ").Append(RequireNumberList(PreFormat, "PreFormat"))
            End If

            ' The date column depends on both enums. Consultant_submitted always uses
            ' BP.InwardDate. Document_receive_in_corporation uses BPA1.SubDivisionLayoutDate when
            ' filtering by SubDivisionLayoutDate, and BPS.DocReceiveDate otherwise. Any other
            ' menDateBetween value adds no date condition.
            If menFilterBy = enFiterType.SubDivisionLayoutDate Then
                If menDateBetween = enFiterDateType.Consultant_submitted Then

                    msSQLQuery.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "BP.InwardDate", " AND ", " BETWEEN "))

                ElseIf menDateBetween = enFiterDateType.Document_receive_in_corporation Then

                    msSQLQuery.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "BPA1.SubDivisionLayoutDate", " AND ", " BETWEEN "))

                End If
            Else

                If menDateBetween = enFiterDateType.Consultant_submitted Then

                    msSQLQuery.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "BP.InwardDate", " AND ", " BETWEEN "))

                ElseIf menDateBetween = enFiterDateType.Document_receive_in_corporation Then

                    msSQLQuery.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "BPS.DocReceiveDate", " AND ", " BETWEEN "))

                End If

            End If


            ''Scotiny Tyne 
            If psSactionedType <> "ALL" Then
                ' The test compares the absolute number of days between the message StartDate and
                ' now with the allowance plus the count of Record$Holiday dates in that span. For
                ' example, psSactionedType "1" gives an allowance of 5; a message started 8 days
                ' ago with 2 holidays since then compares 8 with 7, so it fails "1" (within time)
                ' and matches "2". Other psSancTypeForInOut values, including the default "0", add
                ' no time condition.
                If psSancTypeForInOut = "1" Then
                    'Within Sanction Time 

                    msSQLQuery.Append(" AND abs(datediff(day,getdate(),MSG.StartDate)) <= (").Append(mstrSactypeId).Append("+ (select count(*) from Record$Holiday where HolidayDate between MSG.StartDate and GetDate())").Append(")")

                ElseIf psSancTypeForInOut = "2" Then
                    'Outof Scrutiny Tyme

                    If psNorReSub = "1" Then
                        'Normal Scrutiny

                        msSQLQuery.Append(" AND abs(datediff(day,getdate(),MSG.StartDate)) > (").Append(mstrSactypeId).Append("+ (select count(*) from Record$Holiday where HolidayDate between MSG.StartDate and GetDate())").Append(")")

                        ' Besides the shared out-of-time condition, psNorReSub "1" keeps only
                        ' proposals whose ReservationId is zero or less.
                        msSQLQuery.Append(" AND (BP.ReservationId <= 0) ")
                    ElseIf psNorReSub = "2" Then
                        'Resubmission 

                        msSQLQuery.Append(" AND abs(datediff(day,getdate(),MSG.StartDate)) > (").Append(mstrSactypeId).Append("+ (select count(*) from Record$Holiday where HolidayDate between MSG.StartDate and GetDate())").Append(")")

                        ' psNorReSub "2" keeps only proposals with a positive ReservationId, the
                        ' complement of the "1" case.
                        msSQLQuery.Append(" AND (BP.ReservationId > 0) ")
                    Else

                        ' Any other psNorReSub value applies the out-of-time condition alone, so
                        ' both ReservationId groups are included.
                        msSQLQuery.Append(" AND abs(datediff(day,getdate(),MSG.StartDate)) > (").Append(mstrSactypeId).Append("+ (select count(*) from Record$Holiday where HolidayDate between MSG.StartDate and GetDate())").Append(")")

                    End If


                End If
            End If
            ' The ORDER BY column is whatever SqlSortColumn returns for psSortOnColumn. DESC is
            ' added for any SortBy other than ASCENDING.
            msSQLQuery.Append(" Order by ").Append(SqlSortColumn(psSortOnColumn))
            If SortBy <> SortOrd.ASCENDING Then msSQLQuery.Append(" DESC")


            ' If building or running the query throws, this assignment never happens and the
            ' function returns Nothing.
            GetInwardDetailNGMC = clsDataAccessFunctions.GetData(msSQLQuery.ToString(), "", Nothing, "TCDataSource")

        Catch ex As Exception

            Dim msModuleName As String = "GetSummary", msErrorDescription As String = ex.Message
            ' The failure is only logged and not rethrown, so the caller receives Nothing.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", msModuleName, msErrorDescription)
        Finally

            ' Releasing the StringBuilder does not affect the DataSet already assigned as the
            ' result.
            msSQLQuery = Nothing
        End Try

    End Function

    ''' <summary>
    ''' This method is used to find financial amount.
    ''' </summary>
    ''' <param name="piProposalId"></param>
    ''' <param name="ChallanType"></param>
    ''' <param name="miPaymentType"></param>
    ''' <returns>DataSet object</returns>
    ''' <remarks></remarks>
    Function GetDCRCellPaymentPendingBudgetHead(ByVal piProposalId As Integer, ByVal ChallanType As String, ByVal miPaymentType As Integer) As DataSet
        Dim msSQLQuery As String
        Dim ldsLoadData As DataSet
        Try
            ' Sums AmountByAuthority over the challan heads of one proposal whose challans have a
            ' type in the ChallanType list and a PaymentStatus equal to miPaymentType. Heads with
            ' an amount of zero or less are excluded before summing. For example, budget head 3
            ' with 100 on one matching challan and 50 on another gives a single row with Id 3 and
            ' Amount 150.
            msSQLQuery = "Select BH.Id, Description, " & _
                         " Sum(AmountByAuthority) as Amount From " & _
                         "B_ProposalChallanHeads CH Inner Join B_MstBudgetHeads BH On BH.Id=CH.BudgetId Inner Join B_ProposalChallans PC On PC.ChallanId=CH.ChallanId Where " & _
                         "AmountbyAuthority > 0 And PC.ProposalId=" & piProposalId & _
                         " And PC.ChallanType IN (" & RequireNumberList(ChallanType, "ChallanType") & ") And PC.PaymentStatus=" & miPaymentType
            ' Grouping by Description and BH.Id together gives one row per pair, ordered by Id.
            ' Budget heads with no positive matching amount do not appear at all, rather than
            ' appearing as zero.
            msSQLQuery = msSQLQuery & " Group By Description, BH.Id Order By BH.Id "

            ' The DataSet is returned directly. On an exception the Catch only logs and falls
            ' through to End Function, so the caller gets Nothing.
            ldsLoadData = clsDataAccessFunctions.GetData(msSQLQuery.ToString(), "", Nothing, "TCDataSource")
            Return ldsLoadData


        Catch ex As Exception
            Dim msModuleName As String, msErrorDescription As String
            msModuleName = "GetDCRCellPaymentPendingBudgetHead"
            msErrorDescription = ex.Message
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", msModuleName, msErrorDescription)
        End Try
    End Function

End Class
