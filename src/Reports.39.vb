Imports RALNETEC.DataAccess
Imports RALNETEC.Utility
Imports RALNETEC.Verification
Imports System.Data.OleDb
Imports System.IO
Imports System.Net.Mail

Partial Public Class Reports
    '//*********************** For BuildUp Proposal Sql Query generation *********************************
    '//Following all Functions are used for BuildUp Proposal which are defined in Reports_BUP.vb file which is Partial with this class .//
#Region "Get Table Names for Sanction reports"
    'Sanction Reports
    ''' <summary>
    ''' For Sanction Reports, gets Sanction file data according to the conditions set by the user. 
    ''' </summary>
    ''' <returns>dataset containing sanction file data.</returns>
    ''' <remarks></remarks>
    Public Function B_GetSanctionFileDetails(Optional ByVal pdtSanctionFromDate As Date = #1/1/1900#, Optional ByVal pdtSanctionToDate As Date = #1/1/1900#, Optional ByVal msQueryString As String = "", Optional ByVal AuthorutyFlag As Integer = -1, Optional ByVal miFilterTyp As enFilterType = enFilterType.All) As DataSet
        'Date Created: 29/04/2009
        Dim msSqlStr As String
        ' Holds the DataSet that clsDataAccessFunctions.GetData returns. It is assigned only after
        ' one of the data-source cases has built a query string, and the function returns it as
        ' is.
        Dim mDsSanctionData As DataSet
        ' Any exception from building or running the query is caught below and logged. The
        ' function then reaches End Function without a Return, which in VB yields Nothing, so
        ' callers must test for Nothing rather than expect an empty DataSet.
        Try
            ' UCase makes the match case-insensitive, so "sql", "Sql" and "SQL" all select the
            ' first case. A type other than SQL, ORACLE or DB2 leaves msSqlStr as Nothing. The
            ' ToString call before GetData then throws, the Catch logs it, and the caller receives
            ' Nothing.
            Select Case UCase(clsDataAccessFunctions.GetDataSourceType())
                ' Inside each data-source case, the filter type picks one of five query shapes:
                ' proposal level, plot level, building level, floor level, and the Else shape used
                ' for enFilterType.All or any other value. Every shape appends its optional
                ' conditions in the same order (authority flag, caller fragment, date range) and
                ' then the ORDER BY.
                Case "SQL"
                    ' Proposal mode joins no plot, building or floor table, so AuthorutyFlag is
                    ' ignored here. A caller fragment may refer only to the aliases BP, Msg, CP,
                    ' SD and P; a fragment naming SP, PB, BSU or SF would fail when the query
                    ' runs.
                    If miFilterTyp = enFilterType.ProposalData Then
                        ' The inner join to Message drops any proposal whose DocId has no matching
                        ' MsgId. CP adds no selected column but can be used by caller conditions;
                        ' several CP or BP_SanctionDetails rows for one proposal repeat that
                        ' proposal's row. The constant zeros keep PlotID, BuildingID and FloorID
                        ' present, as in the detailed modes. CCDate is blank when null; otherwise
                        ' Convert style 103 formats it as dd/mm/yyyy, for example day 5 of month 3
                        ' in 2012 becomes '05/03/2012'. "Where 1=1" lets every optional condition
                        ' begin with " And ".
                        msSqlStr = "select BP.ProposalID,BP.Title,dbo.GetCaseType(BP.ProposalId) as CaseType,BP.RevisionNo,BP.TempNo,BP.FileNo,dbo.GetApplicationType(BP.ProposalId) as ApplicationType, Replace(P.Name,'$',' ') as ApplicantName, dbo.GetProjectType(BP.ProposalId) as ProjectType,BP.ProposalDate as InwardDate, BP.ApprovedOn, BP.CreatedOfficeId,BP.DeveloperName,BP.DeveloperAddress,BP.OwnerName,BP.OwnerAddress, BP.ParentProposalID, Isnull(SD.CCNO,'') as CCNo, CASE Isnull(SD.CCDate,'') WHEN '' THEN '' ELSE Convert(varchar(11), SD.CCDate,103) END AS CCDate , dbo.getPropertyAddress(BP.ProposalID) as PropertyAddress,DBO.GetProposalStatus(BP.ProposalId) as ProposalStatus, 0 as PlotID, 0 as BuildingID, 0 as FloorID From B_ProjectDetails BP Inner join Message Msg ON Msg.MsgId=BP.DocId Left Outer Join B_Colony_plots CP On CP.ProposalId=BP.ProposalId Left Outer Join BP_SanctionDetails SD On SD.ProposalId=BP.ProposalId Left Outer Join Person P On P.PersonId=BP.ApplicantId  Where 1=1 "
                        ' Trim makes a fragment of only spaces count as absent. Any other text
                        ' goes into the WHERE clause unchanged, so it must be a complete boolean
                        ' condition written with this query's aliases.
                        If Trim(msQueryString) <> "" Then
                            ' SQL gives AND higher precedence than OR, so a fragment such as "a OR
                            ' b" needs its own parentheses. Without them, b alone would satisfy
                            ' the WHERE clause and skip the 1=1, authority and date conditions
                            ' around it.
                            msSqlStr &= " And " & msQueryString
                        End If
                        ' The checks that follow settle the date range. A To date left at the
                        ' 1/1/1900 default becomes Now, and the filter is added only when both
                        ' years are after 1900. Calling with a From date in 2010 and no To date
                        ' bounds ApprovedOn from that day to the present moment. Calling with
                        ' neither date adds no condition, so every approval date qualifies.
                        If Len(Trim(pdtSanctionFromDate)) = 0 Then pdtSanctionFromDate = #1/1/1900#
                        If Len(Trim(pdtSanctionToDate)) = 0 Then pdtSanctionToDate = Now()
                        ' 1/1/1900 is the sentinel for "no end date". Replacing it with Now before
                        ' the year test lets a call that gives only a From date still pass that
                        ' test.
                        If pdtSanctionToDate = #1/1/1900# Then pdtSanctionToDate = Now()
                        ' The From year alone decides whether a range is applied. A From of
                        ' 1/1/1900 with a To date in 2012 adds nothing, so the To date is ignored
                        ' whenever From is left at its default or falls in 1900 or earlier. And,
                        ' unlike AndAlso, evaluates both sides, which only costs two property
                        ' reads here.
                        If pdtSanctionFromDate.Year > 1900 And pdtSanctionToDate.Year > 1900 Then
                            ' The helper receives the unqualified column name ApprovedOn, the "
                            ' AND " connector and the " BETWEEN " keyword. Its returned text is
                            ' appended as is, ahead of the ORDER BY.
                            msSqlStr += clsEnums.GetDateRangeFilteration(pdtSanctionFromDate, pdtSanctionToDate, "ApprovedOn", " AND ", " BETWEEN ")
                        End If
                        ' ORDER BY must stay the last text appended; a condition added after it
                        ' would make the statement invalid. Proposal rows come out in the order of
                        ' ProposalDate, which is also returned under the name InwardDate.
                        msSqlStr += " Order by BP.ProposalDate "
                    ElseIf miFilterTyp = enFilterType.PlotData Then
                        'added on 05/08/17
                        msSqlStr = "select BP.ProposalID,BP.Title,dbo.GetCaseType(BP.ProposalId) as CaseType,BP.RevisionNo,BP.TempNo,BP.FileNo,dbo.GetApplicationType(BP.ProposalId) as ApplicationType, Replace(P.Name,'$',' ') as ApplicantName, dbo.GetProjectType(BP.ProposalId) as ProjectType,BP.ProposalDate as InwardDate, BP.ApprovedOn, BP.CreatedOfficeId,BP.DeveloperName,BP.DeveloperAddress,BP.OwnerName,BP.OwnerAddress, BP.ParentProposalID,SP.PlotId,SP.PlotNo,DBO.GetPlotUse(Isnull(SP.PlotId,0)) as PlotUse ,Isnull(SP.PlotSubUse,'') as PlotSubUse,Isnull(SP.GrossPlotArea,0) as GrossPlotArea,ISnull(SP.NetPlotArea,0) as NetPlotArea,Isnull(SP.NetPlotArea_Plus_Addition,0) as NetPlotArea_Plus_Addition,Isnull(SP.Average_PlotWidth,0) as Average_PlotWidth,Isnull(SP.Average_PlotDepth,0) as Average_PlotDepth,Isnull(SP.Internal_RoadArea,0) as Internal_RoadArea,Isnull(SP.Excess_Coverage,0) as Excess_Coverage,Isnull(SP.Excess_Tenement,0) as Excess_Tenement,Isnull(SP.ClubHouse_Area,0) as ClubHouse_Area,Isnull(SP.Slum_TDRArea,0) as Slum_TDRArea,Isnull(SP.Existing_StructureArea,0) as Existing_StructureArea,Isnull(SP.Surrendered_Area,0) as Surrendered_Area,Isnull(SP.TemporaryConstArea,0) as TemporaryConstArea,Isnull(SP.ExtraFSI,0) as ExtraFSI,Isnull(SP.AdditionalFSI,0) as AdditionalFSI,Isnull(SP.SubStructure_Area,0) as SubStructure_Area,Isnull(SP.Podium,0) as Podium,Isnull(SP.IndUnit_No,0) as IndUnit_No,Isnull(SP.Amenity_TDRArea,0) as Amenity_TDRArea,Isnull(SP.ReadyRecknorRate,0) as ReadyRecknorRate,Isnull(SP.IsCheckBy,0) as IsCheckBy,Isnull(SP.IsthereAnyBasement,0) as IsthereAnyBasement,Isnull(SP.Radarodacolumn,0) as Radarodacolumn,Isnull(SP.Radarodabasement,0) as Radarodabasement,Isnull(SP.BalancePlotArea,0) as BalancePlotArea,Isnull(SP.Excess_Balacony,0) as Excess_Balacony,Isnull(SP.TotalCoverage,0) as TotalCoverage,Isnull(SP.ScrutinyDate,'01/01/1900') as ScrutinyDate,ISnull(SP.SubStructure_No,'') as SubStructure_No,dbo.getPropertyAddress(BP.ProposalID) as PropertyAddress,Isnull(SD.CCNO,'') as CCNo, CASE Isnull(SD.CCDate,'') WHEN '' THEN '' ELSE Convert(varchar(11), SD.CCDate,103) END AS CCDate , DBO.GetProposalStatus(BP.ProposalId) as ProposalStatus, 0 as BuildingID , 0 as FloorID From B_ProjectDetails BP Inner Join Message Msg ON Msg.MsgId=BP.DocId Left Outer Join B_Colony_plots CP On CP.ProposalId=BP.ProposalId Left Outer Join B_sanctionPlots SP ON SP.ProposalId=BP.ProposalId Left Outer Join BP_SanctionDetails SD On SD.ProposalId=BP.ProposalId Left Outer Join Person P On P.PersonId=BP.ApplicantId Where 1=1 "
                        ' Plot mode returns one row per sanction plot of each proposal. Plot
                        ' measures are wrapped in Isnull, so a proposal without plots appears once
                        ' with a null PlotId and 0 or '' in the other plot fields, and
                        ' ScrutinyDate defaults to '01/01/1900'. An AuthorutyFlag of -1, the
                        ' default, adds no authority condition.
                        If AuthorutyFlag <> -1 Then
                            ' SP is left-joined, so a proposal without a plot has a null
                            ' SP.IsCheckBy. The IS NULL alternative keeps such rows, and plots
                            ' with no IsCheckBy value, whenever an authority value is given. With
                            ' 2, plots checked with 2 or null stay and a plot with 1 is dropped.
                            ' The integer is concatenated straight into the text, so no quoting is
                            ' involved. The select list reports a null IsCheckBy as 0.
                            msSqlStr &= " And (SP.IsCheckBy=" & AuthorutyFlag & " OR (SP.IsCheckBy is NULL))"
                        End If
                        ' All pieces are joined with AND, so their order changes the text but not
                        ' the rows returned. In this mode a fragment may also refer to SP.
                        If Trim(msQueryString) <> "" Then
                            msSqlStr &= " And " & msQueryString
                        End If
                        ' Same normalisation as in proposal mode. A From date in 2015 paired with
                        ' a To date in 2016 passes the year test and is handed to the helper
                        ' unchanged. The same From with To left at 1/1/1900 becomes a range that
                        ' ends now.
                        If Len(Trim(pdtSanctionFromDate)) = 0 Then pdtSanctionFromDate = #1/1/1900#
                        If Len(Trim(pdtSanctionToDate)) = 0 Then pdtSanctionToDate = Now()
                        If pdtSanctionToDate = #1/1/1900# Then pdtSanctionToDate = Now()
                        If pdtSanctionFromDate.Year > 1900 And pdtSanctionToDate.Year > 1900 Then
                            msSqlStr += clsEnums.GetDateRangeFilteration(pdtSanctionFromDate, pdtSanctionToDate, "ApprovedOn", " AND ", " BETWEEN ")
                        End If


                        ' Ordering uses the plot id only, so plots of different proposals
                        ' interleave by id. On SQL Server, rows with a null PlotId (proposals
                        ' without plots) sort ahead of all others, because nulls come first in
                        ' ascending order.
                        msSqlStr += " Order by SP.PlotID"

                    ElseIf miFilterTyp = enFilterType.Building Then
                        'added on 05/08/17
                        msSqlStr = "select BP.ProposalID,BP.Title,dbo.GetCaseType(BP.ProposalId) as CaseType,BP.RevisionNo,BP.TempNo,BP.FileNo,dbo.GetApplicationType(BP.ProposalId) as ApplicationType, Replace(P.Name,'$',' ') as ApplicantName, dbo.GetProjectType(BP.ProposalId) as ProjectType,BP.ProposalDate as InwardDate, BP.ApprovedOn, BP.CreatedOfficeId,BP.DeveloperName,BP.DeveloperAddress,BP.OwnerName,BP.OwnerAddress, BP.ParentProposalID,SP.PlotId,SP.PlotNo,DBO.GetPlotUse(Isnull(SP.PlotId,0)) as PlotUse ,Isnull(SP.PlotSubUse,'') as PlotSubUse,Isnull(SP.GrossPlotArea,0) as GrossPlotArea,ISnull(SP.NetPlotArea,0) as NetPlotArea,Isnull(SP.NetPlotArea_Plus_Addition,0) as NetPlotArea_Plus_Addition,Isnull(SP.Average_PlotWidth,0) as Average_PlotWidth,Isnull(SP.Average_PlotDepth,0) as Average_PlotDepth,Isnull(SP.Internal_RoadArea,0) as Internal_RoadArea,Isnull(SP.Excess_Coverage,0) as Excess_Coverage,Isnull(SP.Excess_Tenement,0) as Excess_Tenement,Isnull(SP.ClubHouse_Area,0) as ClubHouse_Area,Isnull(SP.Slum_TDRArea,0) as Slum_TDRArea,Isnull(SP.Existing_StructureArea,0) as Existing_StructureArea,Isnull(SP.Surrendered_Area,0) as Surrendered_Area,Isnull(SP.TemporaryConstArea,0) as TemporaryConstArea,Isnull(SP.ExtraFSI,0) as ExtraFSI,Isnull(SP.AdditionalFSI,0) as AdditionalFSI,Isnull(SP.SubStructure_Area,0) as SubStructure_Area,Isnull(SP.Podium,0) as Podium,Isnull(SP.IndUnit_No,0) as IndUnit_No,Isnull(SP.Amenity_TDRArea,0) as Amenity_TDRArea,Isnull(SP.ReadyRecknorRate,0) as ReadyRecknorRate,Isnull(SP.IsCheckBy,0) as IsCheckBy,Isnull(SP.IsthereAnyBasement,0) as IsthereAnyBasement,Isnull(SP.Radarodacolumn,0) as Radarodacolumn,Isnull(SP.Radarodabasement,0) as Radarodabasement,Isnull(SP.BalancePlotArea,0) as BalancePlotArea,Isnull(SP.Excess_Balacony,0) as Excess_Balacony,Isnull(SP.TotalCoverage,0) as TotalCoverage,Isnull(SP.ScrutinyDate,'01/01/1900') as ScrutinyDate,ISnull(SP.SubStructure_No,'') as SubStructure_No,Isnull(PB.FrontMargin,0) as FrontMargin,Isnull(PB.RearMargin,0) as RearMargin,Isnull(PB.Side1Margin,0) as Side1Margin,Isnull(PB.Side2Margin,0) as Side2Margin,dbo.getPropertyAddress(BP.ProposalID) as PropertyAddress,Isnull(PB.BuildingID,0) as BuildingID,Isnull(BSU.FSI,0) as FSI,Isnull(PB.Name,'') as UnitName,Isnull(PB.BuildingHeight,0) as BuildingHeight, DBO.GetBuildingUse(Isnull(BSU.BuildingUseId,0)) as BuildingUse,Isnull(SD.CCNO,'') as CCNo, CASE Isnull(SD.CCDate,'') WHEN '' THEN '' ELSE Convert(varchar(11), SD.CCDate,103) END AS CCDate , DBO.GetProposalStatus(BP.ProposalId) as ProposalStatus, 0 as FloorID, 0 as  FloorCount From B_ProjectDetails BP Inner join Message Msg ON Msg.MsgId=BP.DocId Left Outer Join B_Colony_plots CP On CP.ProposalId=BP.ProposalId Left Outer Join B_sanctionPlots SP ON SP.ProposalId=BP.ProposalId Left Outer Join B_sanctionBuildings PB ON PB.PlotID=SP.PlotID Left Outer Join B_SanctionBuildingUse BSU On BSU.BuildingID=PB.BuildingID Left Outer Join BP_SanctionDetails SD On SD.ProposalId=BP.ProposalId Left Outer Join Person P On P.PersonId=BP.ApplicantId  Where 1=1 "
                        ' Building mode extends the plot query with left joins to
                        ' B_sanctionBuildings on PlotID and B_SanctionBuildingUse on BuildingID,
                        ' giving one row per building use. A building with two use rows therefore
                        ' appears twice with identical plot and building columns. Rows without a
                        ' building keep zeros through Isnull, and FloorID and FloorCount are fixed
                        ' at 0.
                        If AuthorutyFlag <> -1 Then
                            ' The authority test is on the plot. When a plot's IsCheckBy differs
                            ' from the given value, every building and use row beneath it is
                            ' excluded along with it.
                            msSqlStr &= " And (SP.IsCheckBy=" & AuthorutyFlag & " OR (SP.IsCheckBy is NULL))"
                        End If
                        ' Here a fragment may refer to PB and BSU as well as the plot and proposal
                        ' aliases.
                        If Trim(msQueryString) <> "" Then
                            msSqlStr &= " And " & msQueryString
                        End If
                        ' The year test is strict. A From date on 1/1/1901 enables the range,
                        ' while one on 31/12/1900 still counts as no range and leaves the result
                        ' unfiltered by date.
                        If Len(Trim(pdtSanctionFromDate)) = 0 Then pdtSanctionFromDate = #1/1/1900#
                        If Len(Trim(pdtSanctionToDate)) = 0 Then pdtSanctionToDate = Now()
                        If pdtSanctionToDate = #1/1/1900# Then pdtSanctionToDate = Now()
                        If pdtSanctionFromDate.Year > 1900 And pdtSanctionToDate.Year > 1900 Then
                            msSqlStr += clsEnums.GetDateRangeFilteration(pdtSanctionFromDate, pdtSanctionToDate, "ApprovedOn", " AND ", " BETWEEN ")
                        End If
                        ' Sorting by plot, then building, then building use keeps the use rows of
                        ' one building together and the buildings of one plot together. As a
                        ' result, repeated plot and building values sit on consecutive rows.
                        msSqlStr += " Order by PB.PlotID, PB.BuildingID ,BSU.BuildingUseId "

                    ElseIf miFilterTyp = enFilterType.Floor Then
                        'added on 05/08/17
                        msSqlStr = "select BP.ProposalID,BP.Title,dbo.GetCaseType(BP.ProposalId) as CaseType,BP.RevisionNo,BP.TempNo,BP.FileNo,dbo.GetApplicationType(BP.ProposalId) as ApplicationType, Replace(P.Name,'$',' ') as ApplicantName, dbo.GetProjectType(BP.ProposalId) as ProjectType,BP.ProposalDate as InwardDate, BP.ApprovedOn, BP.CreatedOfficeId,BP.DeveloperName,BP.DeveloperAddress,BP.OwnerName,BP.OwnerAddress, BP.ParentProposalID,SP.PlotId,SP.PlotNo,DBO.GetPlotUse(Isnull(SP.PlotId,0)) as PlotUse ,Isnull(SP.PlotSubUse,'') as PlotSubUse,Isnull(SP.GrossPlotArea,0) as GrossPlotArea,ISnull(SP.NetPlotArea,0) as NetPlotArea,Isnull(SP.NetPlotArea_Plus_Addition,0) as NetPlotArea_Plus_Addition,Isnull(SP.Average_PlotWidth,0) as Average_PlotWidth,Isnull(SP.Average_PlotDepth,0) as Average_PlotDepth,Isnull(SP.Internal_RoadArea,0) as Internal_RoadArea,Isnull(SP.Excess_Coverage,0) as Excess_Coverage,Isnull(SP.Excess_Tenement,0) as Excess_Tenement,Isnull(SP.ClubHouse_Area,0) as ClubHouse_Area,Isnull(SP.Slum_TDRArea,0) as Slum_TDRArea,Isnull(SP.Existing_StructureArea,0) as Existing_StructureArea,Isnull(SP.Surrendered_Area,0) as Surrendered_Area,Isnull(SP.TemporaryConstArea,0) as TemporaryConstArea,Isnull(SP.ExtraFSI,0) as ExtraFSI,Isnull(SP.AdditionalFSI,0) as AdditionalFSI,Isnull(SP.SubStructure_Area,0) as SubStructure_Area,Isnull(SP.Podium,0) as Podium,Isnull(SP.IndUnit_No,0) as IndUnit_No,Isnull(SP.Amenity_TDRArea,0) as Amenity_TDRArea,Isnull(SP.ReadyRecknorRate,0) as ReadyRecknorRate,Isnull(SP.IsCheckBy,0) as IsCheckBy,Isnull(SP.IsthereAnyBasement,0) as IsthereAnyBasement,Isnull(SP.Radarodacolumn,0) as Radarodacolumn,Isnull(SP.Radarodabasement,0) as Radarodabasement,Isnull(SP.BalancePlotArea,0) as BalancePlotArea,Isnull(SP.Excess_Balacony,0) as Excess_Balacony,Isnull(SP.TotalCoverage,0) as TotalCoverage,Isnull(SP.ScrutinyDate,'01/01/1900') as ScrutinyDate,ISnull(SP.SubStructure_No,'') as SubStructure_No,Isnull(PB.FrontMargin,0) as FrontMargin,Isnull(PB.RearMargin,0) as RearMargin,Isnull(PB.Side1Margin,0) as Side1Margin,Isnull(PB.Side2Margin,0) as Side2Margin,dbo.getPropertyAddress(BP.ProposalID) as PropertyAddress,Isnull(PB.BuildingID,0) as BuildingID,Isnull(BSU.FSI,0) as FSI,Isnull(PB.Name,'') as UnitName,Isnull(PB.BuildingHeight,0) as BuildingHeight, DBO.GetBuildingUse(Isnull(BSU.BuildingUseId,0)) as BuildingUse,DBO.GetProposalStatus(BP.ProposalId) as ProposalStatus, Isnull(SD.CCNO,'') as CCNo, CASE Isnull(SD.CCDate,'') WHEN '' THEN '' ELSE Convert(varchar(11), SD.CCDate,103) END AS CCDate , Isnull(SF.FloorName,'') as FloorName, Isnull(SF.SlabArea,0) as FloorArea,Isnull(SF.FloorID,0) as FloorID,Isnull(SF.NoofUnits,0) as UnitNo,DBO.getNoOfFloorsCount(SP.PlotId) as FloorCount From B_ProjectDetails BP Inner join Message Msg ON Msg.MsgId=BP.DocId Left Outer Join B_Colony_plots CP On CP.ProposalId=BP.ProposalId Left Outer Join B_sanctionPlots SP ON SP.ProposalId=BP.ProposalId Left Outer Join B_sanctionBuildings PB ON PB.PlotID=SP.PlotID Left Outer Join B_SanctionBuildingUse BSU On BSU.BuildingID=PB.BuildingID Left Outer Join BP_SanctionDetails SD On SD.ProposalId=BP.ProposalId Left Outer Join Person P On P.PersonId=BP.ApplicantId Left Outer Join B_sanctionfloors SF ON SF.BuildingUseId=BSU.BuildingUseId Where 1=1 "
                        ' Floor mode adds B_sanctionfloors joined on BuildingUseId, multiplying
                        ' rows again to one per floor under each building use. Floor fields
                        ' default to '' or 0 through Isnull. FloorCount comes from
                        ' getNoOfFloorsCount given the plot id, while the Else shape passes the
                        ' proposal id to the same function. ProposalStatus and the CC columns sit
                        ' in a different position than in building mode, which matters only to
                        ' code that reads columns by index.
                        If AuthorutyFlag <> -1 Then
                            ' The authority text matches the plot and building modes. With 0,
                            ' plots whose IsCheckBy is 0 and plots with no value are both kept,
                            ' and both show IsCheckBy as 0 in the output.
                            msSqlStr &= " And (SP.IsCheckBy=" & AuthorutyFlag & " OR (SP.IsCheckBy is NULL))"
                        End If
                        ' A fragment may also refer to SF here, for example to restrict the rows
                        ' to one floor name. It is combined with AND, so it can only narrow the
                        ' result.
                        If Trim(msQueryString) <> "" Then
                            msSqlStr &= " And " & msQueryString
                        End If
                        ' Both dates pass through unchanged when each year is after 1900. For
                        ' example, a From in early 2016 and a To in late 2016 go to the helper
                        ' exactly as given.
                        If Len(Trim(pdtSanctionFromDate)) = 0 Then pdtSanctionFromDate = #1/1/1900#
                        If Len(Trim(pdtSanctionToDate)) = 0 Then pdtSanctionToDate = Now()
                        If pdtSanctionToDate = #1/1/1900# Then pdtSanctionToDate = Now()
                        If pdtSanctionFromDate.Year > 1900 And pdtSanctionToDate.Year > 1900 Then
                            msSqlStr += clsEnums.GetDateRangeFilteration(pdtSanctionFromDate, pdtSanctionToDate, "ApprovedOn", " AND ", " BETWEEN ")
                        End If
                        ' This is the same four-level ordering as the Else shape, so the floors of
                        ' one building use appear consecutively in FloorId order.
                        msSqlStr += " Order by PB.PlotID, PB.BuildingID ,BSU.BuildingUseId , SF.FloorId "
                    Else
                        ' The Else shape serves enFilterType.All and any value not tested above.
                        ' Sanction plots and buildings are inner-joined, so only proposals with at
                        ' least one plot that has at least one building appear. Building use and
                        ' floors stay left-joined. Columns come back raw, without Isnull, so use
                        ' and floor fields can be null, and the plot key comes as SP.PlotId rather
                        ' than through a separate PlotID alias.
                        msSqlStr = "select BP.ProposalID,BP.Title,dbo.GetCaseType(BP.ProposalId) as CaseType,BP.RevisionNo,BP.TempNo,BP.FileNo,dbo.GetApplicationType(BP.ProposalId) as ApplicationType, Replace(P.Name,'$',' ') as ApplicantName, dbo.GetProjectType(BP.ProposalId) as ProjectType,BP.ProposalDate as InwardDate, BP.ApprovedOn, BP.CreatedOfficeId,BP.DeveloperName,BP.DeveloperAddress,BP.OwnerName,BP.OwnerAddress, BP.ParentProposalID,SP.PlotId,SP.PlotNo,DBO.GetPlotUse(SP.PlotId) as PlotUse ,SP.PlotSubUse,SP.GrossPlotArea,SP.NetPlotArea,SP.NetPlotArea_Plus_Addition,SP.Average_PlotWidth,SP.Average_PlotDepth,SP.Internal_RoadArea,SP.Excess_Coverage,SP.Excess_Tenement,SP.ClubHouse_Area,SP.Slum_TDRArea,SP.Amenity_TDRArea,SP.Existing_StructureArea,SP.Surrendered_Area,SP.TemporaryConstArea,SP.ExtraFSI,SP.AdditionalFSI,PB.FrontMargin,PB.RearMargin,PB.Side1Margin,PB.Side2Margin,SP.SubStructure_No,SP.SubStructure_Area,SP.Podium,SP.IndUnit_No,SP.ReadyRecknorRate,SP.IsCheckBy,SP.IsthereAnyBasement,SP.Radarodacolumn,SP.Radarodabasement,SP.BalancePlotArea,SP.Excess_Balacony,SP.TotalCoverage,SP.ScrutinyDate,SF.FloorName,SF.SlabArea as FloorArea,dbo.getPropertyAddress(BP.ProposalID) as PropertyAddress,SF.FloorID,SF.NoofUnits as UnitNo,PB.BuildingID,BSU.FSI as FSI,PB.Name as UnitName,PB.BuildingHeight, DBO.getNoOfFloorsCount(BP.ProposalID) as FloorCount, Isnull(SD.CCNO,'') as CCNo, CASE Isnull(SD.CCDate,'') WHEN '' THEN '' ELSE Convert(varchar(11), SD.CCDate,103) END AS CCDate , DBO.GetBuildingUse(Isnull(BSU.BuildingUseId,0)) as BuildingUse,DBO.GetProposalStatus(BP.ProposalId) as ProposalStatus From B_ProjectDetails BP Inner join Message Msg ON Msg.MsgId=BP.DocId Left Outer Join B_Colony_plots CP On CP.ProposalId=BP.ProposalId Inner join B_sanctionPlots SP ON SP.ProposalId=BP.ProposalId Inner join B_sanctionBuildings PB ON PB.PlotID=SP.PlotID Left Outer Join B_SanctionBuildingUse BSU On BSU.BuildingID=PB.BuildingID Left Outer Join BP_SanctionDetails SD On SD.ProposalId=BP.ProposalId Left Outer Join Person P On P.PersonId=BP.ApplicantId Left Outer Join B_sanctionfloors SF ON SF.BuildingUseId=BSU.BuildingUseId Where 1=1 "
                        ' Unlike the detailed modes, this is plain equality. A null IsCheckBy
                        ' never equals a value in SQL, so with 1 a plot whose IsCheckBy is null is
                        ' dropped here, although plot mode would keep it.
                        If AuthorutyFlag <> -1 Then
                            msSqlStr &= " And SP.IsCheckBy=" & AuthorutyFlag
                        End If
                        ' Every alias of this shape (BP, Msg, CP, SP, PB, BSU, SD, P and SF) may
                        ' appear in the fragment.
                        If Trim(msQueryString) <> "" Then
                            msSqlStr &= " And " & msQueryString
                        End If
                        ' Called with no date arguments at all, From stays 1/1/1900 and To becomes
                        ' Now. The year test then fails on From, so this shape returns every
                        ' matching approval whatever its date.
                        If Len(Trim(pdtSanctionFromDate)) = 0 Then pdtSanctionFromDate = #1/1/1900#
                        If Len(Trim(pdtSanctionToDate)) = 0 Then pdtSanctionToDate = Now()
                        If pdtSanctionToDate = #1/1/1900# Then pdtSanctionToDate = Now()
                        If pdtSanctionFromDate.Year > 1900 And pdtSanctionToDate.Year > 1900 Then
                            msSqlStr += clsEnums.GetDateRangeFilteration(pdtSanctionFromDate, pdtSanctionToDate, "ApprovedOn", " AND ", " BETWEEN ")
                        End If

                        ' The sort groups each plot's buildings, each building's use rows and each
                        ' use's floors. Rows from several proposals can interleave because the
                        ' proposal id is not part of the sort.
                        msSqlStr += " Order by PB.PlotID, PB.BuildingID ,BSU.BuildingUseId , SF.FloorId "

                    End If
                ' The ORACLE case repeats the SQL Server query text for all five modes, including
                ' the T-SQL functions Isnull and Convert and the dbo. prefixes. Any edit to one of
                ' these queries has to be made in both cases to keep the two paths returning the
                ' same columns.
                Case "ORACLE" 'Added for TC
                    ' Branching by filter type and the order of the appended conditions are the
                    ' same as in the SQL case.
                    If miFilterTyp = enFilterType.ProposalData Then
                        ' The select list matches the SQL Server proposal query: constant zero
                        ' keys, CCDate in style 103, and status and address values from the
                        ' database functions.
                        msSqlStr = "select BP.ProposalID,BP.Title,dbo.GetCaseType(BP.ProposalId) as CaseType,BP.RevisionNo,BP.TempNo,BP.FileNo,dbo.GetApplicationType(BP.ProposalId) as ApplicationType, Replace(P.Name,'$',' ') as ApplicantName, dbo.GetProjectType(BP.ProposalId) as ProjectType,BP.ProposalDate as InwardDate, BP.ApprovedOn, BP.CreatedOfficeId,BP.DeveloperName,BP.DeveloperAddress,BP.OwnerName,BP.OwnerAddress, BP.ParentProposalID, Isnull(SD.CCNO,'') as CCNo, CASE Isnull(SD.CCDate,'') WHEN '' THEN '' ELSE Convert(varchar(11), SD.CCDate,103) END AS CCDate , dbo.getPropertyAddress(BP.ProposalID) as PropertyAddress,DBO.GetProposalStatus(BP.ProposalId) as ProposalStatus, 0 as PlotID, 0 as BuildingID, 0 as FloorID From B_ProjectDetails BP Inner join Message Msg ON Msg.MsgId=BP.DocId Left Outer Join B_Colony_plots CP On CP.ProposalId=BP.ProposalId Left Outer Join BP_SanctionDetails SD On SD.ProposalId=BP.ProposalId Left Outer Join Person P On P.PersonId=BP.ApplicantId  Where 1=1 "
                        ' The fragment rules are as in the SQL case: only the proposal-level
                        ' aliases are joined here.
                        If Trim(msQueryString) <> "" Then
                            msSqlStr &= " And " & msQueryString
                        End If
                        ' The date handling is repeated verbatim. A From date in 2011 with the To
                        ' left at its default yields a range ending at the moment of the call,
                        ' because Now is read here.
                        If Len(Trim(pdtSanctionFromDate)) = 0 Then pdtSanctionFromDate = #1/1/1900#
                        If Len(Trim(pdtSanctionToDate)) = 0 Then pdtSanctionToDate = Now()
                        If pdtSanctionToDate = #1/1/1900# Then pdtSanctionToDate = Now()
                        If pdtSanctionFromDate.Year > 1900 And pdtSanctionToDate.Year > 1900 Then
                            msSqlStr += clsEnums.GetDateRangeFilteration(pdtSanctionFromDate, pdtSanctionToDate, "ApprovedOn", " AND ", " BETWEEN ")
                        End If
                        ' Ordered by proposal date, as in the SQL case.
                        msSqlStr += " Order by BP.ProposalDate "
                    ElseIf miFilterTyp = enFilterType.PlotData Then
                        msSqlStr = "select BP.ProposalID,BP.Title,dbo.GetCaseType(BP.ProposalId) as CaseType,BP.RevisionNo,BP.TempNo,BP.FileNo,dbo.GetApplicationType(BP.ProposalId) as ApplicationType, Replace(P.Name,'$',' ') as ApplicantName, dbo.GetProjectType(BP.ProposalId) as ProjectType,BP.ProposalDate as InwardDate, BP.ApprovedOn, BP.CreatedOfficeId,BP.DeveloperName,BP.DeveloperAddress,BP.OwnerName,BP.OwnerAddress, BP.ParentProposalID,SP.PlotId,SP.PlotNo,DBO.GetPlotUse(Isnull(SP.PlotId,0)) as PlotUse ,Isnull(SP.PlotSubUse,'') as PlotSubUse,Isnull(SP.GrossPlotArea,0) as GrossPlotArea,ISnull(SP.NetPlotArea,0) as NetPlotArea,Isnull(SP.NetPlotArea_Plus_Addition,0) as NetPlotArea_Plus_Addition,Isnull(SP.Average_PlotWidth,0) as Average_PlotWidth,Isnull(SP.Average_PlotDepth,0) as Average_PlotDepth,Isnull(SP.Internal_RoadArea,0) as Internal_RoadArea,Isnull(SP.Excess_Coverage,0) as Excess_Coverage,Isnull(SP.Excess_Tenement,0) as Excess_Tenement,Isnull(SP.ClubHouse_Area,0) as ClubHouse_Area,Isnull(SP.Slum_TDRArea,0) as Slum_TDRArea,Isnull(SP.Existing_StructureArea,0) as Existing_StructureArea,Isnull(SP.Surrendered_Area,0) as Surrendered_Area,Isnull(SP.TemporaryConstArea,0) as TemporaryConstArea,Isnull(SP.ExtraFSI,0) as ExtraFSI,Isnull(SP.AdditionalFSI,0) as AdditionalFSI,Isnull(SP.SubStructure_Area,0) as SubStructure_Area,Isnull(SP.Podium,0) as Podium,Isnull(SP.IndUnit_No,0) as IndUnit_No,Isnull(SP.Amenity_TDRArea,0) as Amenity_TDRArea,Isnull(SP.ReadyRecknorRate,0) as ReadyRecknorRate,Isnull(SP.IsCheckBy,0) as IsCheckBy,Isnull(SP.IsthereAnyBasement,0) as IsthereAnyBasement,Isnull(SP.Radarodacolumn,0) as Radarodacolumn,Isnull(SP.Radarodabasement,0) as Radarodabasement,Isnull(SP.BalancePlotArea,0) as BalancePlotArea,Isnull(SP.Excess_Balacony,0) as Excess_Balacony,Isnull(SP.TotalCoverage,0) as TotalCoverage,Isnull(SP.ScrutinyDate,'01/01/1900') as ScrutinyDate,ISnull(SP.SubStructure_No,'') as SubStructure_No,dbo.getPropertyAddress(BP.ProposalID) as PropertyAddress,Isnull(SD.CCNO,'') as CCNo, CASE Isnull(SD.CCDate,'') WHEN '' THEN '' ELSE Convert(varchar(11), SD.CCDate,103) END AS CCDate , DBO.GetProposalStatus(BP.ProposalId) as ProposalStatus, 0 as BuildingID , 0 as FloorID From B_ProjectDetails BP Inner Join Message Msg ON Msg.MsgId=BP.DocId Left Outer Join B_Colony_plots CP On CP.ProposalId=BP.ProposalId Left Outer Join B_sanctionPlots SP ON SP.ProposalId=BP.ProposalId Left Outer Join BP_SanctionDetails SD On SD.ProposalId=BP.ProposalId Left Outer Join Person P On P.PersonId=BP.ApplicantId Where 1=1 "
                        ' Plot-mode authority condition. With 3, plots whose IsCheckBy is 3 or
                        ' null remain, and proposals without any plot remain as single rows.
                        If AuthorutyFlag <> -1 Then
                            msSqlStr &= " And (SP.IsCheckBy=" & AuthorutyFlag & " OR (SP.IsCheckBy is NULL))"
                        End If
                        ' Conditions on SP may appear here because plot mode joins it.
                        If Trim(msQueryString) <> "" Then
                            msSqlStr &= " And " & msQueryString
                        End If
                        ' When From is left at 1/1/1900, any To date supplied here is overridden
                        ' only if it equals 1/1/1900. Otherwise it is kept, but the year test on
                        ' From still skips the range.
                        If Len(Trim(pdtSanctionFromDate)) = 0 Then pdtSanctionFromDate = #1/1/1900#
                        If Len(Trim(pdtSanctionToDate)) = 0 Then pdtSanctionToDate = Now()
                        If pdtSanctionToDate = #1/1/1900# Then pdtSanctionToDate = Now()
                        If pdtSanctionFromDate.Year > 1900 And pdtSanctionToDate.Year > 1900 Then
                            msSqlStr += clsEnums.GetDateRangeFilteration(pdtSanctionFromDate, pdtSanctionToDate, "ApprovedOn", " AND ", " BETWEEN ")
                        End If
                        ' Plot rows are ordered by plot id alone.
                        msSqlStr += " Order by SP.PlotID"
                    ElseIf miFilterTyp = enFilterType.Building Then
                        msSqlStr = "select BP.ProposalID,BP.Title,dbo.GetCaseType(BP.ProposalId) as CaseType,BP.RevisionNo,BP.TempNo,BP.FileNo,dbo.GetApplicationType(BP.ProposalId) as ApplicationType, Replace(P.Name,'$',' ') as ApplicantName, dbo.GetProjectType(BP.ProposalId) as ProjectType,BP.ProposalDate as InwardDate, BP.ApprovedOn, BP.CreatedOfficeId,BP.DeveloperName,BP.DeveloperAddress,BP.OwnerName,BP.OwnerAddress, BP.ParentProposalID,SP.PlotId,SP.PlotNo,DBO.GetPlotUse(Isnull(SP.PlotId,0)) as PlotUse ,Isnull(SP.PlotSubUse,'') as PlotSubUse,Isnull(SP.GrossPlotArea,0) as GrossPlotArea,ISnull(SP.NetPlotArea,0) as NetPlotArea,Isnull(SP.NetPlotArea_Plus_Addition,0) as NetPlotArea_Plus_Addition,Isnull(SP.Average_PlotWidth,0) as Average_PlotWidth,Isnull(SP.Average_PlotDepth,0) as Average_PlotDepth,Isnull(SP.Internal_RoadArea,0) as Internal_RoadArea,Isnull(SP.Excess_Coverage,0) as Excess_Coverage,Isnull(SP.Excess_Tenement,0) as Excess_Tenement,Isnull(SP.ClubHouse_Area,0) as ClubHouse_Area,Isnull(SP.Slum_TDRArea,0) as Slum_TDRArea,Isnull(SP.Existing_StructureArea,0) as Existing_StructureArea,Isnull(SP.Surrendered_Area,0) as Surrendered_Area,Isnull(SP.TemporaryConstArea,0) as TemporaryConstArea,Isnull(SP.ExtraFSI,0) as ExtraFSI,Isnull(SP.AdditionalFSI,0) as AdditionalFSI,Isnull(SP.SubStructure_Area,0) as SubStructure_Area,Isnull(SP.Podium,0) as Podium,Isnull(SP.IndUnit_No,0) as IndUnit_No,Isnull(SP.Amenity_TDRArea,0) as Amenity_TDRArea,Isnull(SP.ReadyRecknorRate,0) as ReadyRecknorRate,Isnull(SP.IsCheckBy,0) as IsCheckBy,Isnull(SP.IsthereAnyBasement,0) as IsthereAnyBasement,Isnull(SP.Radarodacolumn,0) as Radarodacolumn,Isnull(SP.Radarodabasement,0) as Radarodabasement,Isnull(SP.BalancePlotArea,0) as BalancePlotArea,Isnull(SP.Excess_Balacony,0) as Excess_Balacony,Isnull(SP.TotalCoverage,0) as TotalCoverage,Isnull(SP.ScrutinyDate,'01/01/1900') as ScrutinyDate,ISnull(SP.SubStructure_No,'') as SubStructure_No,Isnull(PB.FrontMargin,0) as FrontMargin,Isnull(PB.RearMargin,0) as RearMargin,Isnull(PB.Side1Margin,0) as Side1Margin,Isnull(PB.Side2Margin,0) as Side2Margin,dbo.getPropertyAddress(BP.ProposalID) as PropertyAddress,Isnull(PB.BuildingID,0) as BuildingID,Isnull(BSU.FSI,0) as FSI,Isnull(PB.Name,'') as UnitName,Isnull(PB.BuildingHeight,0) as BuildingHeight, DBO.GetBuildingUse(Isnull(BSU.BuildingUseId,0)) as BuildingUse,Isnull(SD.CCNO,'') as CCNo, CASE Isnull(SD.CCDate,'') WHEN '' THEN '' ELSE Convert(varchar(11), SD.CCDate,103) END AS CCDate , DBO.GetProposalStatus(BP.ProposalId) as ProposalStatus, 0 as FloorID, 0 as  FloorCount From B_ProjectDetails BP Inner join Message Msg ON Msg.MsgId=BP.DocId Left Outer Join B_Colony_plots CP On CP.ProposalId=BP.ProposalId Left Outer Join B_sanctionPlots SP ON SP.ProposalId=BP.ProposalId Left Outer Join B_sanctionBuildings PB ON PB.PlotID=SP.PlotID Left Outer Join B_SanctionBuildingUse BSU On BSU.BuildingID=PB.BuildingID Left Outer Join BP_SanctionDetails SD On SD.ProposalId=BP.ProposalId Left Outer Join Person P On P.PersonId=BP.ApplicantId  Where 1=1 "
                        ' Building-mode authority condition, identical to the plot mode's. It
                        ' removes whole plots together with their building and use rows.
                        If AuthorutyFlag <> -1 Then
                            msSqlStr &= " And (SP.IsCheckBy=" & AuthorutyFlag & " OR (SP.IsCheckBy is NULL))"
                        End If
                        ' Fragments may refer to PB and BSU in this mode.
                        If Trim(msQueryString) <> "" Then
                            msSqlStr &= " And " & msQueryString
                        End If
                        ' Date normalisation as in the other modes; only ApprovedOn is filtered,
                        ' never a plot, building or floor date.
                        If Len(Trim(pdtSanctionFromDate)) = 0 Then pdtSanctionFromDate = #1/1/1900#
                        If Len(Trim(pdtSanctionToDate)) = 0 Then pdtSanctionToDate = Now()
                        If pdtSanctionToDate = #1/1/1900# Then pdtSanctionToDate = Now()
                        If pdtSanctionFromDate.Year > 1900 And pdtSanctionToDate.Year > 1900 Then
                            msSqlStr += clsEnums.GetDateRangeFilteration(pdtSanctionFromDate, pdtSanctionToDate, "ApprovedOn", " AND ", " BETWEEN ")
                        End If
                        ' This ordering keeps the building-use rows of each building adjacent.
                        msSqlStr += " Order by PB.PlotID, PB.BuildingID ,BSU.BuildingUseId "
                    ElseIf miFilterTyp = enFilterType.Floor Then
                        msSqlStr = "select BP.ProposalID,BP.Title,dbo.GetCaseType(BP.ProposalId) as CaseType,BP.RevisionNo,BP.TempNo,BP.FileNo,dbo.GetApplicationType(BP.ProposalId) as ApplicationType, Replace(P.Name,'$',' ') as ApplicantName, dbo.GetProjectType(BP.ProposalId) as ProjectType,BP.ProposalDate as InwardDate, BP.ApprovedOn, BP.CreatedOfficeId,BP.DeveloperName,BP.DeveloperAddress,BP.OwnerName,BP.OwnerAddress, BP.ParentProposalID,SP.PlotId,SP.PlotNo,DBO.GetPlotUse(Isnull(SP.PlotId,0)) as PlotUse ,Isnull(SP.PlotSubUse,'') as PlotSubUse,Isnull(SP.GrossPlotArea,0) as GrossPlotArea,ISnull(SP.NetPlotArea,0) as NetPlotArea,Isnull(SP.NetPlotArea_Plus_Addition,0) as NetPlotArea_Plus_Addition,Isnull(SP.Average_PlotWidth,0) as Average_PlotWidth,Isnull(SP.Average_PlotDepth,0) as Average_PlotDepth,Isnull(SP.Internal_RoadArea,0) as Internal_RoadArea,Isnull(SP.Excess_Coverage,0) as Excess_Coverage,Isnull(SP.Excess_Tenement,0) as Excess_Tenement,Isnull(SP.ClubHouse_Area,0) as ClubHouse_Area,Isnull(SP.Slum_TDRArea,0) as Slum_TDRArea,Isnull(SP.Existing_StructureArea,0) as Existing_StructureArea,Isnull(SP.Surrendered_Area,0) as Surrendered_Area,Isnull(SP.TemporaryConstArea,0) as TemporaryConstArea,Isnull(SP.ExtraFSI,0) as ExtraFSI,Isnull(SP.AdditionalFSI,0) as AdditionalFSI,Isnull(SP.SubStructure_Area,0) as SubStructure_Area,Isnull(SP.Podium,0) as Podium,Isnull(SP.IndUnit_No,0) as IndUnit_No,Isnull(SP.Amenity_TDRArea,0) as Amenity_TDRArea,Isnull(SP.ReadyRecknorRate,0) as ReadyRecknorRate,Isnull(SP.IsCheckBy,0) as IsCheckBy,Isnull(SP.IsthereAnyBasement,0) as IsthereAnyBasement,Isnull(SP.Radarodacolumn,0) as Radarodacolumn,Isnull(SP.Radarodabasement,0) as Radarodabasement,Isnull(SP.BalancePlotArea,0) as BalancePlotArea,Isnull(SP.Excess_Balacony,0) as Excess_Balacony,Isnull(SP.TotalCoverage,0) as TotalCoverage,Isnull(SP.ScrutinyDate,'01/01/1900') as ScrutinyDate,ISnull(SP.SubStructure_No,'') as SubStructure_No,Isnull(PB.FrontMargin,0) as FrontMargin,Isnull(PB.RearMargin,0) as RearMargin,Isnull(PB.Side1Margin,0) as Side1Margin,Isnull(PB.Side2Margin,0) as Side2Margin,dbo.getPropertyAddress(BP.ProposalID) as PropertyAddress,Isnull(PB.BuildingID,0) as BuildingID,Isnull(BSU.FSI,0) as FSI,Isnull(PB.Name,'') as UnitName,Isnull(PB.BuildingHeight,0) as BuildingHeight, DBO.GetBuildingUse(Isnull(BSU.BuildingUseId,0)) as BuildingUse,DBO.GetProposalStatus(BP.ProposalId) as ProposalStatus, Isnull(SD.CCNO,'') as CCNo, CASE Isnull(SD.CCDate,'') WHEN '' THEN '' ELSE Convert(varchar(11), SD.CCDate,103) END AS CCDate , Isnull(SF.FloorName,'') as FloorName, Isnull(SF.SlabArea,0) as FloorArea,Isnull(SF.FloorID,0) as FloorID,Isnull(SF.NoofUnits,0) as UnitNo,DBO.getNoOfFloorsCount(SP.PlotId) as FloorCount From B_ProjectDetails BP Inner join Message Msg ON Msg.MsgId=BP.DocId Left Outer Join B_Colony_plots CP On CP.ProposalId=BP.ProposalId Left Outer Join B_sanctionPlots SP ON SP.ProposalId=BP.ProposalId Left Outer Join B_sanctionBuildings PB ON PB.PlotID=SP.PlotID Left Outer Join B_SanctionBuildingUse BSU On BSU.BuildingID=PB.BuildingID Left Outer Join BP_SanctionDetails SD On SD.ProposalId=BP.ProposalId Left Outer Join Person P On P.PersonId=BP.ApplicantId Left Outer Join B_sanctionfloors SF ON SF.BuildingUseId=BSU.BuildingUseId Where 1=1 "
                        ' Floor-mode authority condition, keeping plots with a matching or null
                        ' IsCheckBy.
                        If AuthorutyFlag <> -1 Then
                            msSqlStr &= " And (SP.IsCheckBy=" & AuthorutyFlag & " OR (SP.IsCheckBy is NULL))"
                        End If
                        ' SF columns may appear in the fragment here, as in the SQL floor mode.
                        If Trim(msQueryString) <> "" Then
                            msSqlStr &= " And " & msQueryString
                        End If
                        ' A To date earlier than From is passed on unchanged; the code does not
                        ' swap the two dates.
                        If Len(Trim(pdtSanctionFromDate)) = 0 Then pdtSanctionFromDate = #1/1/1900#
                        If Len(Trim(pdtSanctionToDate)) = 0 Then pdtSanctionToDate = Now()
                        If pdtSanctionToDate = #1/1/1900# Then pdtSanctionToDate = Now()
                        If pdtSanctionFromDate.Year > 1900 And pdtSanctionToDate.Year > 1900 Then
                            msSqlStr += clsEnums.GetDateRangeFilteration(pdtSanctionFromDate, pdtSanctionToDate, "ApprovedOn", " AND ", " BETWEEN ")
                        End If
                        ' The four-level sort matches the SQL floor mode.
                        msSqlStr += " Order by PB.PlotID, PB.BuildingID ,BSU.BuildingUseId , SF.FloorId "
                    Else
                        msSqlStr = "select BP.ProposalID,BP.Title,dbo.GetCaseType(BP.ProposalId) as CaseType,BP.RevisionNo,BP.TempNo,BP.FileNo,dbo.GetApplicationType(BP.ProposalId) as ApplicationType, Replace(P.Name,'$',' ') as ApplicantName, dbo.GetProjectType(BP.ProposalId) as ProjectType,BP.ProposalDate as InwardDate, BP.ApprovedOn, BP.CreatedOfficeId,BP.DeveloperName,BP.DeveloperAddress,BP.OwnerName,BP.OwnerAddress, BP.ParentProposalID,SP.PlotId,SP.PlotNo,DBO.GetPlotUse(SP.PlotId) as PlotUse ,SP.PlotSubUse,SP.GrossPlotArea,SP.NetPlotArea,SP.NetPlotArea_Plus_Addition,SP.Average_PlotWidth,SP.Average_PlotDepth,SP.Internal_RoadArea,SP.Excess_Coverage,SP.Excess_Tenement,SP.ClubHouse_Area,SP.Slum_TDRArea,SP.Amenity_TDRArea,SP.Existing_StructureArea,SP.Surrendered_Area,SP.TemporaryConstArea,SP.ExtraFSI,SP.AdditionalFSI,PB.FrontMargin,PB.RearMargin,PB.Side1Margin,PB.Side2Margin,SP.SubStructure_No,SP.SubStructure_Area,SP.Podium,SP.IndUnit_No,SP.ReadyRecknorRate,SP.IsCheckBy,SP.IsthereAnyBasement,SP.Radarodacolumn,SP.Radarodabasement,SP.BalancePlotArea,SP.Excess_Balacony,SP.TotalCoverage,SP.ScrutinyDate,SF.FloorName,SF.SlabArea as FloorArea,dbo.getPropertyAddress(BP.ProposalID) as PropertyAddress,SF.FloorID,SF.NoofUnits as UnitNo,PB.BuildingID,BSU.FSI as FSI,PB.Name as UnitName,PB.BuildingHeight, DBO.getNoOfFloorsCount(BP.ProposalID) as FloorCount, Isnull(SD.CCNO,'') as CCNo, CASE Isnull(SD.CCDate,'') WHEN '' THEN '' ELSE Convert(varchar(11), SD.CCDate,103) END AS CCDate , DBO.GetBuildingUse(Isnull(BSU.BuildingUseId,0)) as BuildingUse,DBO.GetProposalStatus(BP.ProposalId) as ProposalStatus From B_ProjectDetails BP Inner join Message Msg ON Msg.MsgId=BP.DocId Left Outer Join B_Colony_plots CP On CP.ProposalId=BP.ProposalId Inner join B_sanctionPlots SP ON SP.ProposalId=BP.ProposalId Inner join B_sanctionBuildings PB ON PB.PlotID=SP.PlotID Left Outer Join B_SanctionBuildingUse BSU On BSU.BuildingID=PB.BuildingID Left Outer Join BP_SanctionDetails SD On SD.ProposalId=BP.ProposalId Left Outer Join Person P On P.PersonId=BP.ApplicantId Left Outer Join B_sanctionfloors SF ON SF.BuildingUseId=BSU.BuildingUseId Where 1=1 "
                        ' Plain equality, as in the SQL Else shape, so plots with a null IsCheckBy
                        ' are dropped when an authority value is given.
                        If AuthorutyFlag <> -1 Then
                            msSqlStr &= " And SP.IsCheckBy=" & AuthorutyFlag
                        End If
                        ' All joined aliases may appear in the fragment.
                        If Trim(msQueryString) <> "" Then
                            msSqlStr &= " And " & msQueryString
                        End If
                        ' With From left at its default, no date condition is added regardless of
                        ' To.
                        If Len(Trim(pdtSanctionFromDate)) = 0 Then pdtSanctionFromDate = #1/1/1900#
                        If Len(Trim(pdtSanctionToDate)) = 0 Then pdtSanctionToDate = Now()
                        If pdtSanctionToDate = #1/1/1900# Then pdtSanctionToDate = Now()
                        If pdtSanctionFromDate.Year > 1900 And pdtSanctionToDate.Year > 1900 Then
                            msSqlStr += clsEnums.GetDateRangeFilteration(pdtSanctionFromDate, pdtSanctionToDate, "ApprovedOn", " AND ", " BETWEEN ")
                        End If
                        ' The four-level ordering matches the SQL Else shape.
                        msSqlStr += " Order by PB.PlotID, PB.BuildingID ,BSU.BuildingUseId , SF.FloorId "
                    End If
                ' The DB2 queries call the same database functions without the dbo. prefix and
                ' build CCDate differently. A null date or the value '1/1/1900 12:00:00' becomes
                ' '', and any other date is returned as SD.CCDate as stored, not formatted as a
                ' dd/mm/yyyy string.
                Case "DB2"

                    ' The DB2 case offers the same five shapes and the same append order as the
                    ' other two cases.
                    If miFilterTyp = enFilterType.ProposalData Then
                        ' The VB line continuations join the CASE pieces into one string. Each
                        ' piece begins with a space and "CASE " ends with one, so the keywords
                        ' stay separated once concatenated.
                        msSqlStr = "select BP.ProposalID,BP.Title,GetCaseType(BP.ProposalId) as CaseType,BP.RevisionNo,BP.TempNo,BP.FileNo,GetApplicationType(BP.ProposalId) as ApplicationType, Replace(P.Name,'$',' ') as ApplicantName, GetProjectType(BP.ProposalId) as ProjectType,BP.ProposalDate as InwardDate, BP.ApprovedOn, BP.CreatedOfficeId,BP.DeveloperName,BP.DeveloperAddress,BP.OwnerName,BP.OwnerAddress, BP.ParentProposalID, Isnull(SD.CCNO,'') as CCNo, CASE " & _
                    " WHEN Isnull(SD.CCDate,'')='' THEN ''" & _
                    " WHEN (CCDate='1/1/1900 12:00:00') THEN ''" & _
                    " ELSE SD.CCDate END AS CCDate, getPropertyAddress(BP.ProposalID) as PropertyAddress,GetProposalStatus(BP.ProposalId) as ProposalStatus, 0 as PlotID, 0 as BuildingID, 0 as FloorID From B_ProjectDetails BP Inner join Message Msg ON Msg.MsgId=BP.DocId Left Outer Join B_Colony_plots CP On CP.ProposalId=BP.ProposalId Left Outer Join BP_SanctionDetails SD On SD.ProposalId=BP.ProposalId Left Outer Join Person P On P.PersonId=BP.ApplicantId  Where 1=1 "
                        ' The same fragment rules as the other proposal-mode branches apply: only
                        ' BP, Msg, CP, SD and P are available.
                        If Trim(msQueryString) <> "" Then
                            msSqlStr &= " And " & msQueryString
                        End If
                        ' The date handling is repeated verbatim, so its behaviour is the same for
                        ' every data-source type.
                        If Len(Trim(pdtSanctionFromDate)) = 0 Then pdtSanctionFromDate = #1/1/1900#
                        If Len(Trim(pdtSanctionToDate)) = 0 Then pdtSanctionToDate = Now()
                        If pdtSanctionToDate = #1/1/1900# Then pdtSanctionToDate = Now()
                        If pdtSanctionFromDate.Year > 1900 And pdtSanctionToDate.Year > 1900 Then
                            msSqlStr += clsEnums.GetDateRangeFilteration(pdtSanctionFromDate, pdtSanctionToDate, "ApprovedOn", " AND ", " BETWEEN ")
                        End If
                        ' Proposal rows are ordered by ProposalDate.
                        msSqlStr += " Order by BP.ProposalDate "
                    ElseIf miFilterTyp = enFilterType.PlotData Then
                        'added on 05/08/17
                        msSqlStr = "select BP.ProposalID,BP.Title,GetCaseType(BP.ProposalId) as CaseType,BP.RevisionNo,BP.TempNo,BP.FileNo,GetApplicationType(BP.ProposalId) as ApplicationType, Replace(P.Name,'$',' ') as ApplicantName, GetProjectType(BP.ProposalId) as ProjectType,BP.ProposalDate as InwardDate, BP.ApprovedOn, BP.CreatedOfficeId,BP.DeveloperName,BP.DeveloperAddress,BP.OwnerName,BP.OwnerAddress, BP.ParentProposalID,SP.PlotId,SP.PlotNo,GetPlotUse(Isnull(SP.PlotId,0)) as PlotUse ,Isnull(SP.PlotSubUse,'') as PlotSubUse,Isnull(SP.GrossPlotArea,0) as GrossPlotArea,ISnull(SP.NetPlotArea,0) as NetPlotArea,Isnull(SP.NetPlotArea_Plus_Addition,0) as NetPlotArea_Plus_Addition,Isnull(SP.Average_PlotWidth,0) as Average_PlotWidth,Isnull(SP.Average_PlotDepth,0) as Average_PlotDepth,Isnull(SP.Internal_RoadArea,0) as Internal_RoadArea,Isnull(SP.Excess_Coverage,0) as Excess_Coverage,Isnull(SP.Excess_Tenement,0) as Excess_Tenement,Isnull(SP.ClubHouse_Area,0) as ClubHouse_Area,Isnull(SP.Slum_TDRArea,0) as Slum_TDRArea,Isnull(SP.Existing_StructureArea,0) as Existing_StructureArea,Isnull(SP.Surrendered_Area,0) as Surrendered_Area,Isnull(SP.TemporaryConstArea,0) as TemporaryConstArea,Isnull(SP.ExtraFSI,0) as ExtraFSI,Isnull(SP.AdditionalFSI,0) as AdditionalFSI,Isnull(SP.SubStructure_Area,0) as SubStructure_Area,Isnull(SP.Podium,0) as Podium,Isnull(SP.IndUnit_No,0) as IndUnit_No,Isnull(SP.Amenity_TDRArea,0) as Amenity_TDRArea,Isnull(SP.ReadyRecknorRate,0) as ReadyRecknorRate,Isnull(SP.IsCheckBy,0) as IsCheckBy,Isnull(SP.IsthereAnyBasement,0) as IsthereAnyBasement,Isnull(SP.Radarodacolumn,0) as Radarodacolumn,Isnull(SP.Radarodabasement,0) as Radarodabasement,Isnull(SP.BalancePlotArea,0) as BalancePlotArea,Isnull(SP.Excess_Balacony,0) as Excess_Balacony,Isnull(SP.TotalCoverage,0) as TotalCoverage,Isnull(SP.ScrutinyDate,'01/01/1900') as ScrutinyDate,ISnull(SP.SubStructure_No,'') as SubStructure_No,getPropertyAddress(BP.ProposalID) as PropertyAddress,Isnull(SD.CCNO,'') as CCNo, CASE " & _
                        " WHEN Isnull(SD.CCDate,'')='' THEN ''" & _
                        " WHEN (CCDate='1/1/1900 12:00:00') THEN ''" & _
                        " ELSE SD.CCDate END AS CCDate, GetProposalStatus(BP.ProposalId) as ProposalStatus, 0 as BuildingID , 0 as FloorID From B_ProjectDetails BP Inner Join Message Msg ON Msg.MsgId=BP.DocId Left Outer Join B_Colony_plots CP On CP.ProposalId=BP.ProposalId Left Outer Join B_sanctionPlots SP ON SP.ProposalId=BP.ProposalId Left Outer Join BP_SanctionDetails SD On SD.ProposalId=BP.ProposalId Left Outer Join Person P On P.PersonId=BP.ApplicantId Where 1=1 "
                        ' The DB2 plot query keeps the Isnull defaults of the other plot modes,
                        ' including '01/01/1900' for a missing ScrutinyDate, and differs only in
                        ' function prefixes and CCDate handling. The authority condition again
                        ' keeps null IsCheckBy rows.
                        If AuthorutyFlag <> -1 Then
                            msSqlStr &= " And (SP.IsCheckBy=" & AuthorutyFlag & " OR (SP.IsCheckBy is NULL))"
                        End If
                        ' Fragments may use SP here.
                        If Trim(msQueryString) <> "" Then
                            msSqlStr &= " And " & msQueryString
                        End If
                        ' A From date in 1900 itself still counts as no range, because the test
                        ' requires a year greater than 1900.
                        If Len(Trim(pdtSanctionFromDate)) = 0 Then pdtSanctionFromDate = #1/1/1900#
                        If Len(Trim(pdtSanctionToDate)) = 0 Then pdtSanctionToDate = Now()
                        If pdtSanctionToDate = #1/1/1900# Then pdtSanctionToDate = Now()
                        If pdtSanctionFromDate.Year > 1900 And pdtSanctionToDate.Year > 1900 Then
                            msSqlStr += clsEnums.GetDateRangeFilteration(pdtSanctionFromDate, pdtSanctionToDate, "ApprovedOn", " AND ", " BETWEEN ")
                        End If


                        ' Ordered by plot id only.
                        msSqlStr += " Order by SP.PlotID"

                    ElseIf miFilterTyp = enFilterType.Building Then
                        ' The DB2 building query: one row per building use, with zero FloorID and
                        ' FloorCount, as in the other building modes.
                        msSqlStr = "select BP.ProposalID,BP.Title,GetCaseType(BP.ProposalId) as CaseType,BP.RevisionNo,BP.TempNo,BP.FileNo,GetApplicationType(BP.ProposalId) as ApplicationType, Replace(P.Name,'$',' ') as ApplicantName, GetProjectType(BP.ProposalId) as ProjectType,BP.ProposalDate as InwardDate, BP.ApprovedOn, BP.CreatedOfficeId,BP.DeveloperName,BP.DeveloperAddress,BP.OwnerName,BP.OwnerAddress, BP.ParentProposalID,SP.PlotId,SP.PlotNo,GetPlotUse(Isnull(SP.PlotId,0)) as PlotUse ,Isnull(SP.PlotSubUse,'') as PlotSubUse,Isnull(SP.GrossPlotArea,0) as GrossPlotArea,ISnull(SP.NetPlotArea,0) as NetPlotArea,Isnull(SP.NetPlotArea_Plus_Addition,0) as NetPlotArea_Plus_Addition,Isnull(SP.Average_PlotWidth,0) as Average_PlotWidth,Isnull(SP.Average_PlotDepth,0) as Average_PlotDepth,Isnull(SP.Internal_RoadArea,0) as Internal_RoadArea,Isnull(SP.Excess_Coverage,0) as Excess_Coverage,Isnull(SP.Excess_Tenement,0) as Excess_Tenement,Isnull(SP.ClubHouse_Area,0) as ClubHouse_Area,Isnull(SP.Slum_TDRArea,0) as Slum_TDRArea,Isnull(SP.Existing_StructureArea,0) as Existing_StructureArea,Isnull(SP.Surrendered_Area,0) as Surrendered_Area,Isnull(SP.TemporaryConstArea,0) as TemporaryConstArea,Isnull(SP.ExtraFSI,0) as ExtraFSI,Isnull(SP.AdditionalFSI,0) as AdditionalFSI,Isnull(SP.SubStructure_Area,0) as SubStructure_Area,Isnull(SP.Podium,0) as Podium,Isnull(SP.IndUnit_No,0) as IndUnit_No,Isnull(SP.Amenity_TDRArea,0) as Amenity_TDRArea,Isnull(SP.ReadyRecknorRate,0) as ReadyRecknorRate,Isnull(SP.IsCheckBy,0) as IsCheckBy,Isnull(SP.IsthereAnyBasement,0) as IsthereAnyBasement,Isnull(SP.Radarodacolumn,0) as Radarodacolumn,Isnull(SP.Radarodabasement,0) as Radarodabasement,Isnull(SP.BalancePlotArea,0) as BalancePlotArea,Isnull(SP.Excess_Balacony,0) as Excess_Balacony,Isnull(SP.TotalCoverage,0) as TotalCoverage,Isnull(SP.ScrutinyDate,'01/01/1900') as ScrutinyDate,ISnull(SP.SubStructure_No,'') as SubStructure_No,Isnull(PB.FrontMargin,0) as FrontMargin,Isnull(PB.RearMargin,0) as RearMargin,Isnull(PB.Side1Margin,0) as Side1Margin,Isnull(PB.Side2Margin,0) as Side2Margin,getPropertyAddress(BP.ProposalID) as PropertyAddress,Isnull(PB.BuildingID,0) as BuildingID,Isnull(BSU.FSI,0) as FSI,Isnull(PB.Name,'') as UnitName,Isnull(PB.BuildingHeight,0) as BuildingHeight, GetBuildingUse(Isnull(BSU.BuildingUseId,0)) as BuildingUse,Isnull(SD.CCNO,'') as CCNo, CASE " & _
                        " WHEN Isnull(SD.CCDate,'')='' THEN ''" & _
                        " WHEN (CCDate='1/1/1900 12:00:00') THEN ''" & _
                        " ELSE SD.CCDate END AS CCDate, GetProposalStatus(BP.ProposalId) as ProposalStatus, 0 as FloorID, 0 as  FloorCount From B_ProjectDetails BP Inner join Message Msg ON Msg.MsgId=BP.DocId Left Outer Join B_Colony_plots CP On CP.ProposalId=BP.ProposalId Left Outer Join B_sanctionPlots SP ON SP.ProposalId=BP.ProposalId Left Outer Join B_sanctionBuildings PB ON PB.PlotID=SP.PlotID Left Outer Join B_SanctionBuildingUse BSU On BSU.BuildingID=PB.BuildingID Left Outer Join BP_SanctionDetails SD On SD.ProposalId=BP.ProposalId Left Outer Join Person P On P.PersonId=BP.ApplicantId  Where 1=1 "
                        ' The authority condition applies at plot level and keeps null IsCheckBy
                        ' rows.
                        If AuthorutyFlag <> -1 Then
                            msSqlStr &= " And (SP.IsCheckBy=" & AuthorutyFlag & " OR (SP.IsCheckBy is NULL))"
                        End If
                        If Trim(msQueryString) <> "" Then
                            msSqlStr &= " And " & msQueryString
                        End If
                        ' The date normalisation is identical to the other building modes.
                        If Len(Trim(pdtSanctionFromDate)) = 0 Then pdtSanctionFromDate = #1/1/1900#
                        If Len(Trim(pdtSanctionToDate)) = 0 Then pdtSanctionToDate = Now()
                        If pdtSanctionToDate = #1/1/1900# Then pdtSanctionToDate = Now()
                        If pdtSanctionFromDate.Year > 1900 And pdtSanctionToDate.Year > 1900 Then
                            msSqlStr += clsEnums.GetDateRangeFilteration(pdtSanctionFromDate, pdtSanctionToDate, "ApprovedOn", " AND ", " BETWEEN ")
                        End If
                        ' Ordering by plot, building and building use.
                        msSqlStr += " Order by PB.PlotID, PB.BuildingID ,BSU.BuildingUseId "

                    ElseIf miFilterTyp = enFilterType.Floor Then
                        'added on 05/08/17
                        msSqlStr = "select BP.ProposalID,BP.Title,GetCaseType(BP.ProposalId) as CaseType,BP.RevisionNo,BP.TempNo,BP.FileNo,GetApplicationType(BP.ProposalId) as ApplicationType, Replace(P.Name,'$',' ') as ApplicantName, GetProjectType(BP.ProposalId) as ProjectType,BP.ProposalDate as InwardDate, BP.ApprovedOn, BP.CreatedOfficeId,BP.DeveloperName,BP.DeveloperAddress,BP.OwnerName,BP.OwnerAddress, BP.ParentProposalID,SP.PlotId,SP.PlotNo,GetPlotUse(Isnull(SP.PlotId,0)) as PlotUse ,Isnull(SP.PlotSubUse,'') as PlotSubUse,Isnull(SP.GrossPlotArea,0) as GrossPlotArea,ISnull(SP.NetPlotArea,0) as NetPlotArea,Isnull(SP.NetPlotArea_Plus_Addition,0) as NetPlotArea_Plus_Addition,Isnull(SP.Average_PlotWidth,0) as Average_PlotWidth,Isnull(SP.Average_PlotDepth,0) as Average_PlotDepth,Isnull(SP.Internal_RoadArea,0) as Internal_RoadArea,Isnull(SP.Excess_Coverage,0) as Excess_Coverage,Isnull(SP.Excess_Tenement,0) as Excess_Tenement,Isnull(SP.ClubHouse_Area,0) as ClubHouse_Area,Isnull(SP.Slum_TDRArea,0) as Slum_TDRArea,Isnull(SP.Existing_StructureArea,0) as Existing_StructureArea,Isnull(SP.Surrendered_Area,0) as Surrendered_Area,Isnull(SP.TemporaryConstArea,0) as TemporaryConstArea,Isnull(SP.ExtraFSI,0) as ExtraFSI,Isnull(SP.AdditionalFSI,0) as AdditionalFSI,Isnull(SP.SubStructure_Area,0) as SubStructure_Area,Isnull(SP.Podium,0) as Podium,Isnull(SP.IndUnit_No,0) as IndUnit_No,Isnull(SP.Amenity_TDRArea,0) as Amenity_TDRArea,Isnull(SP.ReadyRecknorRate,0) as ReadyRecknorRate,Isnull(SP.IsCheckBy,0) as IsCheckBy,Isnull(SP.IsthereAnyBasement,0) as IsthereAnyBasement,Isnull(SP.Radarodacolumn,0) as Radarodacolumn,Isnull(SP.Radarodabasement,0) as Radarodabasement,Isnull(SP.BalancePlotArea,0) as BalancePlotArea,Isnull(SP.Excess_Balacony,0) as Excess_Balacony,Isnull(SP.TotalCoverage,0) as TotalCoverage,Isnull(SP.ScrutinyDate,'01/01/1900') as ScrutinyDate,ISnull(SP.SubStructure_No,'') as SubStructure_No,Isnull(PB.FrontMargin,0) as FrontMargin,Isnull(PB.RearMargin,0) as RearMargin,Isnull(PB.Side1Margin,0) as Side1Margin,Isnull(PB.Side2Margin,0) as Side2Margin,getPropertyAddress(BP.ProposalID) as PropertyAddress,Isnull(PB.BuildingID,0) as BuildingID,Isnull(BSU.FSI,0) as FSI,Isnull(PB.Name,'') as UnitName,Isnull(PB.BuildingHeight,0) as BuildingHeight, GetBuildingUse(Isnull(BSU.BuildingUseId,0)) as BuildingUse,GetProposalStatus(BP.ProposalId) as ProposalStatus, Isnull(SD.CCNO,'') as CCNo, CASE " & _
                        " WHEN Isnull(SD.CCDate,'')='' THEN ''" & _
                        " WHEN (CCDate='1/1/1900 12:00:00') THEN ''" & _
                        " ELSE SD.CCDate END AS CCDate, Isnull(SF.FloorName,'') as FloorName, Isnull(SF.SlabArea,0) as FloorArea,Isnull(SF.FloorID,0) as FloorID,Isnull(SF.NoofUnits,0) as UnitNo,getNoOfFloorsCount(SP.PlotId) as FloorCount From B_ProjectDetails BP Inner join Message Msg ON Msg.MsgId=BP.DocId Left Outer Join B_Colony_plots CP On CP.ProposalId=BP.ProposalId Left Outer Join B_sanctionPlots SP ON SP.ProposalId=BP.ProposalId Left Outer Join B_sanctionBuildings PB ON PB.PlotID=SP.PlotID Left Outer Join B_SanctionBuildingUse BSU On BSU.BuildingID=PB.BuildingID Left Outer Join BP_SanctionDetails SD On SD.ProposalId=BP.ProposalId Left Outer Join Person P On P.PersonId=BP.ApplicantId Left Outer Join B_sanctionfloors SF ON SF.BuildingUseId=BSU.BuildingUseId Where 1=1 "
                        ' The DB2 floor mode. getNoOfFloorsCount again receives the plot id, and
                        ' floor fields default to '' or 0.
                        If AuthorutyFlag <> -1 Then
                            msSqlStr &= " And (SP.IsCheckBy=" & AuthorutyFlag & " OR (SP.IsCheckBy is NULL))"
                        End If
                        ' Fragments may refer to SF in this mode.
                        If Trim(msQueryString) <> "" Then
                            msSqlStr &= " And " & msQueryString
                        End If
                        ' Passing Now explicitly as the To date gives the same result as leaving
                        ' it at the default.
                        If Len(Trim(pdtSanctionFromDate)) = 0 Then pdtSanctionFromDate = #1/1/1900#
                        If Len(Trim(pdtSanctionToDate)) = 0 Then pdtSanctionToDate = Now()
                        If pdtSanctionToDate = #1/1/1900# Then pdtSanctionToDate = Now()
                        If pdtSanctionFromDate.Year > 1900 And pdtSanctionToDate.Year > 1900 Then
                            msSqlStr += clsEnums.GetDateRangeFilteration(pdtSanctionFromDate, pdtSanctionToDate, "ApprovedOn", " AND ", " BETWEEN ")
                        End If
                        ' Floors are ordered by plot, building, use and FloorId.
                        msSqlStr += " Order by PB.PlotID, PB.BuildingID ,BSU.BuildingUseId , SF.FloorId "
                    Else
                        'added on 05/08/17
                        msSqlStr = "select BP.ProposalID,BP.Title,GetCaseType(BP.ProposalId) as CaseType,BP.RevisionNo,BP.TempNo,BP.FileNo,GetApplicationType(BP.ProposalId) as ApplicationType, Replace(P.Name,'$',' ') as ApplicantName, GetProjectType(BP.ProposalId) as ProjectType,BP.ProposalDate as InwardDate, BP.ApprovedOn, BP.CreatedOfficeId,BP.DeveloperName,BP.DeveloperAddress,BP.OwnerName,BP.OwnerAddress, BP.ParentProposalID,SP.PlotId,SP.PlotNo,GetPlotUse(SP.PlotId) as PlotUse ,SP.PlotSubUse,SP.GrossPlotArea,SP.NetPlotArea,SP.NetPlotArea_Plus_Addition,SP.Average_PlotWidth,SP.Average_PlotDepth,SP.Internal_RoadArea,SP.Excess_Coverage,SP.Excess_Tenement,SP.ClubHouse_Area,SP.Slum_TDRArea,SP.Amenity_TDRArea,SP.Existing_StructureArea,SP.Surrendered_Area,SP.TemporaryConstArea,SP.ExtraFSI,SP.AdditionalFSI,PB.FrontMargin,PB.RearMargin,PB.Side1Margin,PB.Side2Margin,SP.SubStructure_No,SP.SubStructure_Area,SP.Podium,SP.IndUnit_No,SP.ReadyRecknorRate,SP.IsCheckBy,SP.IsthereAnyBasement,SP.Radarodacolumn,SP.Radarodabasement,SP.BalancePlotArea,SP.Excess_Balacony,SP.TotalCoverage,SP.ScrutinyDate,SF.FloorName,SF.SlabArea as FloorArea,getPropertyAddress(BP.ProposalID) as PropertyAddress,SF.FloorID,SF.NoofUnits as UnitNo,PB.BuildingID,BSU.FSI as FSI,PB.Name as UnitName,PB.BuildingHeight, getNoOfFloorsCount(BP.ProposalID) as FloorCount, Isnull(SD.CCNO,'') as CCNo, CASE " & _
                        " WHEN Isnull(SD.CCDate,'')='' THEN ''" & _
                        " WHEN (CCDate='1/1/1900 12:00:00') THEN ''" & _
                        " ELSE SD.CCDate END AS CCDate , GetBuildingUse(Isnull(BSU.BuildingUseId,0)) as BuildingUse,GetProposalStatus(BP.ProposalId) as ProposalStatus From B_ProjectDetails BP Inner join Message Msg ON Msg.MsgId=BP.DocId Left Outer Join B_Colony_plots CP On CP.ProposalId=BP.ProposalId Inner join B_sanctionPlots SP ON SP.ProposalId=BP.ProposalId Inner join B_sanctionBuildings PB ON PB.PlotID=SP.PlotID Left Outer Join B_SanctionBuildingUse BSU On BSU.BuildingID=PB.BuildingID Left Outer Join BP_SanctionDetails SD On SD.ProposalId=BP.ProposalId Left Outer Join Person P On P.PersonId=BP.ApplicantId Left Outer Join B_sanctionfloors SF ON SF.BuildingUseId=BSU.BuildingUseId Where 1=1 "
                        ' The DB2 Else shape: inner joins to plots and buildings, raw columns, and
                        ' strict equality on IsCheckBy, so null values are excluded when an
                        ' authority value is given.
                        If AuthorutyFlag <> -1 Then
                            msSqlStr &= " And SP.IsCheckBy=" & AuthorutyFlag
                        End If
                        ' Every alias of this shape may appear in the fragment.
                        If Trim(msQueryString) <> "" Then
                            msSqlStr &= " And " & msQueryString
                        End If
                        ' Same date normalisation as the other Else shapes.
                        If Len(Trim(pdtSanctionFromDate)) = 0 Then pdtSanctionFromDate = #1/1/1900#
                        If Len(Trim(pdtSanctionToDate)) = 0 Then pdtSanctionToDate = Now()
                        If pdtSanctionToDate = #1/1/1900# Then pdtSanctionToDate = Now()
                        If pdtSanctionFromDate.Year > 1900 And pdtSanctionToDate.Year > 1900 Then
                            msSqlStr += clsEnums.GetDateRangeFilteration(pdtSanctionFromDate, pdtSanctionToDate, "ApprovedOn", " AND ", " BETWEEN ")
                        End If
                        ' Same four-level ordering as the other Else shapes.
                        msSqlStr += " Order by PB.PlotID, PB.BuildingID ,BSU.BuildingUseId , SF.FloorId "
                    End If

            End Select


            ' Every data-source type runs against the source named "TCDataSource", and the two
            ' skipped optional arguments keep GetData's defaults. ToString on a String returns the
            ' same text; when no case matched, msSqlStr is Nothing and this call throws.
            mDsSanctionData = clsDataAccessFunctions.GetData(msSqlStr.ToString, , , "TCDataSource")
            ' Finally still runs after this Return, but the DataSet reference has already been
            ' taken as the result.
            Return mDsSanctionData
        Catch ex As Exception

            ' Only the date, the identifying names and ex.Message are logged; the query text is
            ' not. The function then returns Nothing.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "B_GetSanctionFileDetails", ex.Message)
        Finally
            ' Clearing the local string has no effect on what the caller receives, because the
            ' return value was already evaluated.
            msSqlStr = Nothing
        End Try
    End Function

#End Region

End Class
