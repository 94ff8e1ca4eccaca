Imports RALNETEC.DataAccess

Partial Public Class Reports

    ''' <summary>
    ''' Returns one row for each plot, building, building use and floor in a proposal's sanction
    ''' data, with the header read from B_ProjectDetails. The joins from project to plots to
    ''' buildings are inner joins, so a proposal with no matching sanction plot, or a plot with no
    ''' building, adds no rows. The left joins keep a building that has no use rows, or a use that
    ''' has no floors, with nulls in those columns. When the query throws, the error is logged and
    ''' swallowed, and the caller receives Nothing.
    ''' </summary>
    Public Function B_GetSanctionDetailsByPropsoalId(ByVal piProposalId As Integer, ByVal piAuthorutyFlag As Integer) As DataSet
        ' loDs is assigned only inside the Try. If GetData throws, it stays Nothing, and that is
        ' the value returned after End Try.
        Dim loDs As DataSet
        Dim lsSql As String
        Try
            ' Every '$' in the person name is replaced with empty text, while the officer reports
            ' below replace '$' with a space. FloorCount and ProposalStatus come from database
            ' functions keyed on the proposal, so they repeat unchanged on every row. BuildingUse
            ' maps a null BuildingUseId to 0 before the lookup.
            lsSql = "select BP.ProposalID,BP.Title,BP.RevisionNo,BP.TempNo,BP.FileNo,Replace(P.Name,'$','') as ApplicantName, BP.ProposalDate as InwardDate, BP.ApprovedOn, BP.CreatedOfficeId,BP.DeveloperName,BP.DeveloperAddress,BP.OwnerName,BP.OwnerAddress, BP.ParentProposalID,SP.PlotId,SP.PlotNo,SP.GrossPlotArea,SP.NetPlotArea,SP.NetPlotArea_Plus_Addition,SP.Average_PlotWidth,SP.Average_PlotDepth,SP.Internal_RoadArea,SP.Excess_Coverage,SP.Excess_Tenement,SP.ClubHouse_Area,SP.Slum_TDRArea,SP.Amenity_TDRArea,SP.Existing_StructureArea,SP.Surrendered_Area,SP.TemporaryConstArea,SP.ExtraFSI,SP.AdditionalFSI,PB.FrontMargin,PB.RearMargin,PB.Side1Margin,PB.Side2Margin,SP.SubStructure_No,SP.SubStructure_Area,SP.Podium,SP.IndUnit_No,SP.ReadyRecknorRate,SP.IsCheckBy,SP.IsthereAnyBasement,SP.Radarodacolumn,SP.Radarodabasement,SP.BalancePlotArea,SP.Excess_Balacony,SP.TotalCoverage,SP.ScrutinyDate,SF.FloorName,SF.SlabArea as FloorArea,SF.FloorID,SF.NoofUnits as UnitNo,PB.BuildingID,BSU.FSI as FSI,PB.Name as UnitName,PB.BuildingHeight, DBO.getNoOfFloorsCount(BP.ProposalID) as FloorCount, DBO.GetBuildingUse(Isnull(BSU.BuildingUseId,0)) as BuildingUse,BSU.BuildingSubUse,DBO.GetProposalStatus(BP.ProposalId) as ProposalStatus From B_ProjectDetails BP "
            lsSql = lsSql & "Inner join B_sanctionPlots SP ON SP.ProposalId=BP.ProposalId Inner join B_sanctionBuildings PB ON PB.PlotID=SP.PlotID "
            lsSql = lsSql & "Left Outer Join B_SanctionBuildingUse BSU On BSU.BuildingID=PB.BuildingID "
            lsSql = lsSql & "Left Outer Join Person P On P.PersonId=BP.ApplicantId "
            lsSql = lsSql & "Left Outer Join B_sanctionfloors SF ON SF.BuildingUseId=BSU.BuildingUseId Where 1=1 "
            ' Both integers are appended as decimal text, so proposal 125 with flag 1 gives "And
            ' SP.ProposalId=125 And SP.IsCheckBy=1". Only plots whose IsCheckBy equals the flag
            ' are read.
            lsSql = lsSql & " And SP.ProposalId=" & piProposalId
            lsSql = lsSql & " And SP.IsCheckBy=" & piAuthorutyFlag
            ' The sort nests rows by plot, then building, then use, then floor. A consumer can
            ' therefore tell when a new plot or building starts by watching for a change in its id
            ' from one row to the next.
            lsSql = lsSql & " Order by PB.PlotID, PB.BuildingID ,BSU.BuildingUseId , SF.FloorId "
            loDs = clsDataAccessFunctions.GetData(lsSql.ToString(), "", Nothing, "TCDataSource")

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "B_GetSanctionDetailsByPropsoalId", ex.Message)
        Finally
            ' Clearing lsSql only drops the local string. The Return after End Try still hands
            ' back loDs.
            lsSql = Nothing
        End Try
        Return loDs
    End Function

    ''' <summary>
    ''' Has the same joins, filters and sort as B_GetSanctionDetailsByPropsoalId, but the proposal
    ''' header comes from BPPMC_TemplateProposals. FileNo is read from BCPNO, and OwnerFName is the
    ''' only owner field. ApplicantName is the name of the person linked through ArchitectId rather
    ''' than ApplicantId. Title, RevisionNo, ApprovedOn and the developer and owner addresses are
    ''' not returned. On failure the error is logged and Nothing is returned.
    ''' </summary>
    Public Function GetSanctionDetailsByPropsoalId(ByVal piProposalId As Integer, ByVal piAuthorutyFlag As Integer) As DataSet
        Dim loDs As DataSet
        Dim lsSql As String
        Try
            lsSql = "select BP.ProposalID,BP.TempNo,BP.BCPNO as FileNo,Replace(P.Name,'$','') as ApplicantName, BP.InwardDate as InwardDate, BP.OwnerFName as OwnerFName,BP.ParentProposalID,SP.PlotId,SP.PlotNo,SP.GrossPlotArea,SP.NetPlotArea,SP.NetPlotArea_Plus_Addition,SP.Average_PlotWidth,SP.Average_PlotDepth,SP.Internal_RoadArea,SP.Excess_Coverage,SP.Excess_Tenement,SP.ClubHouse_Area,SP.Slum_TDRArea,SP.Amenity_TDRArea,SP.Existing_StructureArea,SP.Surrendered_Area,SP.TemporaryConstArea,SP.ExtraFSI,SP.AdditionalFSI,PB.FrontMargin,PB.RearMargin,PB.Side1Margin,PB.Side2Margin,SP.SubStructure_No,SP.SubStructure_Area,SP.Podium,SP.IndUnit_No,SP.ReadyRecknorRate,SP.IsCheckBy,SP.IsthereAnyBasement,SP.Radarodacolumn,SP.Radarodabasement,SP.BalancePlotArea,SP.Excess_Balacony,SP.TotalCoverage,SP.ScrutinyDate,SF.FloorName,SF.SlabArea as FloorArea,SF.FloorID,SF.NoofUnits as UnitNo,PB.BuildingID,BSU.FSI as FSI,PB.Name as UnitName,PB.BuildingHeight, DBO.getNoOfFloorsCount(BP.ProposalID) as FloorCount, DBO.GetBuildingUse(Isnull(BSU.BuildingUseId,0)) as BuildingUse,BSU.BuildingSubUse,DBO.GetProposalStatus(BP.ProposalId) as ProposalStatus From BPPMC_TemplateProposals BP "
            lsSql = lsSql & "Inner join B_sanctionPlots SP ON SP.ProposalId=BP.ProposalId Inner join B_sanctionBuildings PB ON PB.PlotID=SP.PlotID "
            lsSql = lsSql & "Left Outer Join B_SanctionBuildingUse BSU On BSU.BuildingID=PB.BuildingID "
            lsSql = lsSql & "Left Outer Join Person P On P.PersonId=BP.ArchitectId "
            lsSql = lsSql & "Left Outer Join B_sanctionfloors SF ON SF.BuildingUseId=BSU.BuildingUseId Where 1=1 "
            ' As in the method above, only plots with a matching ProposalId and IsCheckBy value
            ' are read.
            lsSql = lsSql & " And SP.ProposalId=" & piProposalId
            lsSql = lsSql & " And SP.IsCheckBy=" & piAuthorutyFlag
            lsSql = lsSql & " Order by PB.PlotID, PB.BuildingID ,BSU.BuildingUseId , SF.FloorId "
            loDs = clsDataAccessFunctions.GetData(lsSql.ToString(), "", Nothing, "TCDataSource")

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetSanctionDetailsByPropsoalId", ex.Message)
        Finally
            lsSql = Nothing
        End Try
        Return loDs
    End Function

    ''' <summary>
    ''' Lists inward cases from BPPMC_TemplateProposals together with their message, location,
    ''' status and plinth-certificate data, oldest inward date first. The location is resolved
    ''' through three levels of Record$location: the area, its parent and its grandparent. These are
    ''' inner joins, so a proposal whose area lacks two ancestor levels is left out. Extra
    ''' conditions come from msQueryString and the date range. If anything throws, the error is
    ''' logged and the function returns Nothing.
    ''' </summary>
    Public Function CaseWiseInwardReport(Optional ByVal pdtFromDate As Date = #1/1/1900#, _
                                            Optional ByVal pdtToDate As Date = #1/1/1900#, _
                                            Optional ByVal msFilterOn As DateType = DateType.InwardDate, _
                                             Optional ByVal msQueryString As String = "") As DataSet
        Dim lsSql As String

        Try
            ' The case number falls back in order: BCPNo if it is not empty, otherwise TEMPNO,
            ' otherwise AutoDCRRunKey. For example, a proposal with an empty BCPNo and TEMPNO
            ' 'T12' shows 'T12'. A NULL BCPNo does not match '' and takes the ELSE branch. Style
            ' 103 renders the inward date as dd/mm/yyyy text.
            lsSql = "SELECT " & _
                     " CASE BCPNo WHEN '' THEN Case TEMPNO When '' Then AutoDCRRunKey Else TEMPNO End ELSE BCPNO END AS BCPNO," & _
                     " convert(varchar(50),INWARDDATE,103) as INWARDDATE," & _
                     "dbo.GetProposalType(PROP.ProposalId) as ProposalType,dbo.GetCaseType(PROP.ProposalId) as CaseType, Isnull(ApplicationType,0) as ApplicationType,DBO.GetProposalStatus(PROP.ProposalId) as ProposalStatus, dbo.GetProposedProject(PROP.ProposalId) as CaseSubType,REL.LOCATIONNAME,AREACODE,AutoDCRRunKey, REL.LOCATIONSHORTNAME, MsgSubTypID,CaseTrack, ARCHITECTTYPENAME"

            ' SQL Server ignores trailing spaces when comparing strings. So when the first, middle
            ' and last names are all empty, the concatenation '  ' equals '' and APPLICANTNAME is
            ' shown instead. BPS and PC are left joins, so a proposal without a status or
            ' plinth-certificate row still appears.
            lsSql = lsSql & ",dbo.getPropertyAddress(PROP.ProposalID) as PropertyAddress, " & _
                     " CASE (OWNERFNAME +' '+ OWNERMNAME +' '+ OWNERLNAME)" & _
                     " WHEN '' THEN APPLICANTNAME" & _
                     " ELSE (OWNERFNAME +' '+ OWNERMNAME +' '+ OWNERLNAME) END as OWNERNAME , PLOTNO,TIKANO,HISSANO,CTSNO,FINALPLOTNO,GUTNO, DEName, EEName, PLOTAREA,PROP.ProposalID, Msg.StatusReason" & _
                     " From BPPMC_TEMPLATEPROPOSALS PROP INNER Join Message MSG ON PROP.DOCID = MSG.MSGID " & _
                     " Left Outer Join BP_Proposal_Status BPS  On BPS.ProposalId = PROP.ProposalId " & _
                     " Inner Join Record$location REL " & _
                     " On PROP.AREACODE = REL.LOCATIONID " & _
                     " Inner Join Record$location REL1 On REL1.LOCATIONID =REL.ParentLocationId   Inner Join Record$location REL2 On REL2.LOCATIONID =REL1.ParentLocationId " & _
                     " LEFT Outer Join BPPMC_PlintCertificate PC On PC.ProposalID =PROP.ProposalID " & _
                     " Where 1 = 1  "

            ' msQueryString is pasted verbatim after " And ". It must be a complete SQL predicate
            ' written against this query's aliases, such as PROP, MSG, REL, REL1, REL2, BPS and
            ' PC.
            If Trim(msQueryString) <> "" Then lsSql = lsSql & " And " & msQueryString
            If Len(Trim(pdtFromDate)) = 0 Then pdtFromDate = #1/1/1900#
            If Len(Trim(pdtToDate)) = 0 Then pdtToDate = Now
            ' Both date parameters default to 1/1/1900. A to-date left at that value is replaced
            ' by the current time, so passing only a from-date gives a range from that date up to
            ' now.
            If pdtToDate = #1/1/1900# Then pdtToDate = Now

            ' Only DateType.InwardDate adds a date condition; any other value leaves the query
            ' without a date filter. The helper receives the INWARDDATE column, the " AND " joiner
            ' and the " BETWEEN " operator. Its text is appended after all other conditions.
            Select Case msFilterOn
                Case DateType.InwardDate
                    lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "INWARDDATE", " AND ", " BETWEEN ")
            End Select
            ' ORDER BY has to follow every optional condition, so it is appended only after the
            ' filters.
            lsSql = lsSql & " order by PROP.INWARDDATE ASC "
            ' The Return sits inside Try. On an exception, control passes through Catch and
            ' Finally and the function ends without a Return, so VB yields Nothing.
            Return clsDataAccessFunctions.GetData(lsSql.ToString(), "", Nothing, "TCDataSource")

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "CaseWiseInwardReport", ex.Message)
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists inward cases with the officer who currently holds each one, found through
    ''' Message_Flow_Target, Person and Designation. The WHERE clause keeps only the flow row with
    ''' the highest FlowID for each message, so each proposal is paired with the target of its
    ''' latest flow step. A target person without a matching Designation row removes the case.
    ''' piMsgSubType is appended as is, so the default -1 matches only messages whose MsgSubTypId is
    ''' -1. Date handling, ordering and failure behaviour match CaseWiseInwardReport.
    ''' </summary>
    Public Function OfficerWiseInwardReport(Optional ByVal pdtFromDate As Date = #1/1/1900#, _
                                            Optional ByVal pdtToDate As Date = #1/1/1900#, _
                                            Optional ByVal msFilterOn As DateType = DateType.InwardDate, _
                                            Optional ByVal msQueryString As String = "", _
                                            Optional ByVal piMsgSubType As Int32 = -1) As DataSet

        Dim lsSql As String
        Try
            lsSql = "SELECT " & _
                    " CASE BCPNo WHEN '' THEN Case TEMPNO When '' Then AutoDCRRunKey Else TEMPNO End ELSE BCPNO END AS BCPNO," & _
                    " convert(varchar(50),INWARDDATE,103) as INWARDDATE," & _
                    "dbo.GetProposalType(PROP.ProposalId) as ProposalType,dbo.GetCaseType(PROP.ProposalId) as CaseType, DBO.GetProposalStatus(PROP.ProposalId) as ProposalStatus, dbo.GetProposedProject(PROP.ProposalId) as CaseSubType,REL.LOCATIONNAME,AREACODE,AutoDCRRunKey, REL.LOCATIONSHORTNAME, MsgSubTypID,CaseTrack, ARCHITECTTYPENAME"

            lsSql = lsSql & ",dbo.getPropertyAddress(PROP.ProposalID) as PropertyAddress, " & _
                    " CASE (OWNERFNAME +' '+ OWNERMNAME +' '+ OWNERLNAME)" & _
                    " WHEN '' THEN APPLICANTNAME" & _
                    " ELSE (OWNERFNAME +' '+ OWNERMNAME +' '+ OWNERLNAME) END as OWNERNAME , PLOTNO,TIKANO,HISSANO,CTSNO,FINALPLOTNO,GUTNO, DEName, EEName, PLOTAREA,PROP.ProposalID, Msg.StatusReason, Replace(P.Name,'$',' ') as OfficerName,PROP.OwnerAddrress, Dsg.DesignationName" & _
                    " From BPPMC_TEMPLATEPROPOSALS PROP INNER Join Message MSG ON PROP.DOCID = MSG.MSGID " & _
                    " Inner Join Record$location REL " & _
                    " On PROP.AREACODE = REL.LOCATIONID " & _
                    " Inner Join Record$location REL1 On REL1.LOCATIONID =REL.ParentLocationId   Inner Join Record$location REL2 On REL2.LOCATIONID =REL1.ParentLocationId " & _
                    " Inner Join Message_Flow_Target MFT on MSG.MSGID=MFT.MSGID " & _
                    " Inner Join Person P on P.PersonID=MFT.TargetID " & _
                    " Inner Join Designation Dsg On Dsg.DesignationID=P.DesignID " & _
                    " "
            ' Subtype 0 also requires a BP_Proposal_Status row with SanctionStatus 2. That join
            ' must come before WHERE, so each branch writes its own WHERE clause, and the optional
            ' conditions below are appended after it.
            If piMsgSubType = 0 Then
                lsSql = lsSql & " Inner Join BP_Proposal_Status BPS On BPS.ProposalId=PROP.ProposalId " & _
                        "Where MFT.FLOWID IN ( select Top 1 (FlowID) From Message_Flow_Target MT Where MT.MSGID=msg.MSGID Order By FlowID DESC) And BPS.SanctionStatus=2 And Msg.MsgSubTypId =" & piMsgSubType
            Else
                ' For example, piMsgSubType 3 adds "Msg.MsgSubTypId = 3" without the status join.
                lsSql = lsSql & "Where MFT.FLOWID IN ( select Top 1 (FlowID) From Message_Flow_Target MT Where MT.MSGID=msg.MSGID Order By FlowID DESC) And Msg.MsgSubTypId = " & piMsgSubType
            End If

            If Trim(msQueryString) <> "" Then lsSql = lsSql & " And " & msQueryString
            If Len(Trim(pdtFromDate)) = 0 Then pdtFromDate = #1/1/1900#
            If Len(Trim(pdtToDate)) = 0 Then pdtToDate = Now
            If pdtToDate = #1/1/1900# Then pdtToDate = Now

            Select Case msFilterOn
                Case DateType.InwardDate
                    lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "INWARDDATE", " AND ", " BETWEEN ")
            End Select
            lsSql = lsSql & " order by PROP.INWARDDATE ASC "
            Return clsDataAccessFunctions.GetData(lsSql.ToString(), "", Nothing, "TCDataSource")

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "OfficerWiseInwardReport", ex.Message)
        Finally
            lsSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Produces pending-case counts for each officer and area at one sanction stage, summing rows
    ''' from a view chosen by stage. Commencement uses vw_AreaPendency, Plinth uses
    ''' vw_AreaPendencyPCC and Occupency uses vw_AreaPendencyOCC. An officer is linked to an area
    ''' through Mst_PostArea and Mst_Post, and is counted only for view rows whose TargetPostId is
    ''' that officer's post. Each numeric filter applies only when it is greater than zero, so 0
    ''' means all. If SanctionType matches none of the three stages, lsSql stays Nothing, the
    ''' ToString call throws, and the function logs the error and returns Nothing.
    ''' </summary>
    Public Function FileStatusByArea(Optional ByVal pdtFromDate As Date = #1/1/1900#, _
                                Optional ByVal pdtToDate As Date = #1/1/1900#, _
                                Optional ByVal miArea As Int32 = 0, Optional ByVal miZone As Int32 = 0, Optional ByVal miDeptId As Integer = 0, Optional ByVal DesignId As Int32 = 0 _
                                , Optional ByVal SanctionType As enSanctionType = enSanctionType.Commencement _
                                , Optional ByVal msCaseType As String = "") As DataSet

        Dim lsSql As String = Nothing
        Try
            If SanctionType = enSanctionType.Commencement Then
                ' The Commencement branch splits its totals into DCR-cell pending, in process,
                ' plan approved, approved and two rejection counts. The Plinth and Occupency
                ' branches return a single Rejected count instead.
                lsSql = "Select Replace(P.Name,'$',' ') as OfficerName,P.PersonId,P.PostId, RL.LocationName as Area, RL.LocationId, Sum(TotalInward) as Total,Sum(DCRCellPending) as DCRCellPending, Sum(InProcess) as InProcess,Sum(PlanApprove) as PlanApprove, Sum(Approved) as Approved, Sum(RejectedByBI) as RejectedByBI,Sum(RejectedByDCRCell) as RejectedByDCRCell" & _
                 " From vw_AreaPendency AP" & _
                " Inner Join Record$Location RL On AP.AreaCode=RL.LocationId" & _
                " Inner Join Record$location REL1 On REL1.LOCATIONID =RL.ParentLocationId   Inner Join Record$location REL2 On REL2.LOCATIONID =REL1.ParentLocationId " & _
                " Inner Join Mst_PostArea MPA On MPA.LocationId=RL.LocationId" & _
                " Inner Join Mst_Post MP On MP.Id=MPA.PostId" & _
                " Inner Join Person P On P.PostId=MP.Id" & _
                " Where 1 = 1 And AP.TargetPostId=P.PostId "
                ' Each id is placed inside IN (...) as decimal text, so miArea 14 gives "And
                ' RL.LocationId IN (14)".
                If miArea > 0 Then lsSql = lsSql & " And RL.LocationId IN (" & miArea & ")"
                If miZone > 0 Then lsSql = lsSql & " And REL2.LOCATIONID IN (" & miZone & ")"
                If miDeptId > 0 Then lsSql = lsSql & " And P.DeptId IN (" & miDeptId & ")"
                If DesignId > 0 Then lsSql = lsSql & " And P.DesignId IN (" & DesignId & ")"
                ' msCaseType goes into the IN list verbatim, so it can carry several
                ' comma-separated values such as "1,2". An empty or blank string adds no
                ' condition.
                If Trim(msCaseType) <> "" Then lsSql = lsSql & " And AP.CaseType IN (" & msCaseType & ")"


                If Len(Trim(pdtFromDate)) = 0 Then pdtFromDate = #1/1/1900#
                If Len(Trim(pdtToDate)) = 0 Then pdtToDate = Now
                If pdtToDate = #1/1/1900# Then pdtToDate = Now
                ' The date range is always applied here, with no filter-type switch. The from and
                ' to defaults behave as in the inward reports.
                lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "INWARDDATE", " AND ", " BETWEEN ")

                ' Grouping by officer name, person, post and area gives one row per officer per
                ' area. An officer who covers two areas therefore gets two rows, sorted by name.
                lsSql = lsSql & " Group By RL.LocationName,RL.LocationId, P.Name,P.PersonId,P.PostId "
                lsSql = lsSql & " Order By P.Name "
            ElseIf SanctionType = enSanctionType.Plinth Then
                lsSql = "Select Replace(P.Name,'$',' ') as OfficerName,P.PersonId,P.PostId, RL.LocationName as Area, RL.LocationId, Sum(TotalInward) as Total,Sum(InProcess) as InProcess, Sum(Rejected) as Rejected,Sum(Approved) as Approved" & _
                 " From vw_AreaPendencyPCC AP" & _
                " Inner Join Record$Location RL On AP.AreaCode=RL.LocationId" & _
                " Inner Join Record$location REL1 On REL1.LOCATIONID =RL.ParentLocationId   Inner Join Record$location REL2 On REL2.LOCATIONID =REL1.ParentLocationId" & _
                " Inner Join Mst_PostArea MPA On MPA.LocationId=RL.LocationId" & _
                " Inner Join Mst_Post MP On MP.Id=MPA.PostId" & _
                " Inner Join Person P On P.PostId=MP.Id" & _
                " Where 1 = 1 And AP.TargetPostId=P.PostId "
                ' The filters follow the same rules as in the Commencement branch, applied to the
                ' plinth view.
                If miArea > 0 Then lsSql = lsSql & " And RL.LocationId IN (" & miArea & ")"
                If miZone > 0 Then lsSql = lsSql & " And REL2.LOCATIONID IN (" & miZone & ")"
                If miDeptId > 0 Then lsSql = lsSql & " And P.DeptId IN (" & miDeptId & ")"
                If DesignId > 0 Then lsSql = lsSql & " And P.DesignId IN (" & DesignId & ")"
                If Trim(msCaseType) <> "" Then lsSql = lsSql & " And AP.CaseType IN (" & msCaseType & ")"

                If Len(Trim(pdtFromDate)) = 0 Then pdtFromDate = #1/1/1900#
                If Len(Trim(pdtToDate)) = 0 Then pdtToDate = Now
                If pdtToDate = #1/1/1900# Then pdtToDate = Now
                lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "INWARDDATE", " AND ", " BETWEEN ")

                lsSql = lsSql & " Group By RL.LocationName,RL.LocationId, P.Name,P.PersonId,P.PostId "
                lsSql = lsSql & " Order By P.Name "
            ElseIf SanctionType = enSanctionType.Occupency Then
                lsSql = "Select Replace(P.Name,'$',' ') as OfficerName,P.PersonId,P.PostId, RL.LocationName as Area, RL.LocationId, Sum(TotalInward) as Total,Sum(InProcess) as InProcess, Sum(Rejected) as Rejected,Sum(Approved) as Approved" & _
                 " From vw_AreaPendencyOCC AP" & _
                " Inner Join Record$Location RL On AP.AreaCode=RL.LocationId" & _
                " Inner Join Record$location REL1 On REL1.LOCATIONID =RL.ParentLocationId   Inner Join Record$location REL2 On REL2.LOCATIONID =REL1.ParentLocationId" & _
                " Inner Join Mst_PostArea MPA On MPA.LocationId=RL.LocationId" & _
                " Inner Join Mst_Post MP On MP.Id=MPA.PostId" & _
                " Inner Join Person P On P.PostId=MP.Id" & _
                " Where 1 = 1 And AP.TargetPostId=P.PostId "
                ' The filters follow the same rules again, applied to the occupancy view.
                If miArea > 0 Then lsSql = lsSql & " And RL.LocationId IN (" & miArea & ")"
                If miZone > 0 Then lsSql = lsSql & " And REL2.LOCATIONID IN (" & miZone & ")"
                If miDeptId > 0 Then lsSql = lsSql & " And P.DeptId IN (" & miDeptId & ")"
                If DesignId > 0 Then lsSql = lsSql & " And P.DesignId IN (" & DesignId & ")"
                If Trim(msCaseType) <> "" Then lsSql = lsSql & " And AP.CaseType IN (" & msCaseType & ")"

                If Len(Trim(pdtFromDate)) = 0 Then pdtFromDate = #1/1/1900#
                If Len(Trim(pdtToDate)) = 0 Then pdtToDate = Now
                If pdtToDate = #1/1/1900# Then pdtToDate = Now
                lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "INWARDDATE", " AND ", " BETWEEN ")

                lsSql = lsSql & " Group By RL.LocationName,RL.LocationId, P.Name,P.PersonId,P.PostId "
                lsSql = lsSql & " Order By P.Name "
            End If
            Return clsDataAccessFunctions.GetData(lsSql.ToString(), "", Nothing, "TCDataSource")

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "FileStatusByArea", ex.Message)
        Finally
            lsSql = Nothing
        End Try
    End Function

End Class
