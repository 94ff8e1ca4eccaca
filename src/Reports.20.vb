Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.Text
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.Utility.ConversionFunctions
Imports System.Data.OracleClient
Imports RALNETEC.BPAMS.clsEnums

Partial Public Class Reports

#Region "IMC Reports"

    ''' <summary>
    ''' Builds SQL text for IMC building-proposal reports and returns the results of running it
    ''' against "TCDataSource". There are three reports: a per-ward summary of counts from
    ''' vw_StatusReportIMC, a sanction-case listing with separate SQL Server and Oracle query text,
    ''' and a per-proposal detail listing that shows the officer holding each file at its latest
    ''' flow step. Filters follow one convention: an argument equal to "ALL" adds no condition, and
    ''' any other text value is quoted through QuoteImcText or QuoteImcList before it is appended. A
    ''' to-date of 1/1/1900 means "up to now" and is replaced before GetDateRangeFilteration builds
    ''' the date condition. Any exception is caught and passed to ErrorLog, and the caller then
    ''' receives Nothing instead of a result.
    ''' </summary>
    Public Function GetSummaryIMC(Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal sCaseTrack As String = "RT", Optional ByVal psSortOnColumn As String = " MonthYear ", Optional ByVal SortBy As Reports.SortOrd = Reports.SortOrd.ASCENDING, Optional ByVal piPlotArea As Double = 0, Optional ByVal sDeptNm As String = "BP", Optional ByVal piPlotSize As Double = 1000, Optional ByVal piCategoryOfCase As Integer = 0, Optional ByVal piZone As Integer = 0, Optional ByVal psProposedProject As String = "ALL", Optional ByVal psCaseType As String = "ALL", Optional ByVal psProposalType As String = "ALL", Optional ByVal psSactionedType As String = "ALL", Optional ByVal psZone As String = "ALL", Optional ByVal psWard As String = "ALL") As DataSet

        ' Stays Nothing if anything in the Try block throws, and that Nothing is what the caller
        ' gets back.
        Dim dtsResult As DataSet
        Dim sQuery As New System.Text.StringBuilder
        Try
            ' Each result row is one zone and ward pair. The zone name and short name come from
            ' correlated lookups on AreaCode, while the ward name comes from the join on WardId.
            ' "where 1=1" lets every later filter start with AND, whatever combination of filters
            ' is applied.
            sQuery.Append(" select " & vbCrLf & _
                " (select LocationName from Record$Location where LocationId=AreaCode) as Zone, " & vbCrLf & _
                " (select LocationShortName from Record$Location where LocationId=AreaCode) as ZoneShName, " & vbCrLf & _
                " LocationName as Ward," & vbCrLf & _
                " Sum(TotalInward) as OnlineFileRec, " & vbCrLf & _
                " sum(DwgNotattach) as DrwNotAtt, " & vbCrLf & _
                " sum(DwgverificationPending) as DrwVerPend, " & vbCrLf & _
                " Sum(TotalDocPending) as TotalDocPending, " & vbCrLf & _
                " sum(WithOfficer) as FileWithOff, " & vbCrLf & _
                " sum(Totalrejected) as Rejected, " & vbCrLf & _
                " sum(TotalApproved) as Approved " & vbCrLf & _
                " from vw_StatusReportIMC " & vbCrLf & _
                " inner join Record$Location on LocationId=WardId where 1=1 ")

            ' The 1/1/1900 default stands for "no end date". It must be replaced here, before the
            ' date condition is built below, so the range runs from pdtFromDate to the current
            ' moment.
            If pdtToDate = #1/1/1900# Then
                pdtToDate = Now
            End If
            ' Each optional filter is skipped when its argument is "ALL". Other values are quoted,
            ' so an input of it's is appended as 'it''s' and stays one SQL literal.
            If psSactionedType <> "ALL" Then
                sQuery.Append(" AND casesubtype = ").Append(QuoteImcText(psSactionedType))
            End If

            If psZone <> "ALL" Then
                sQuery.Append(" AND AreaCode = ").Append(QuoteImcText(psZone))
            End If
            If psWard <> "ALL" Then
                sQuery.Append(" AND WardId = ").Append(QuoteImcText(psWard))
            End If
            If psProposalType <> "ALL" Then
                sQuery.Append(" AND ProposalType = ").Append(QuoteImcText(psProposalType))
            End If
            If psCaseType <> "ALL" Then
                sQuery.Append(" AND CaseType = ").Append(QuoteImcText(psCaseType))
            End If

            ' The InwardDate condition is appended after the equality filters and before the group
            ' by, because a WHERE condition cannot follow GROUP BY.
            sQuery.Append(GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))

            ' Grouping on both AreaCode and LocationName gives one row per ward. Ordering on the
            ' ZoneShName alias keeps the wards of one zone together, sorted by the zone's short
            ' name.
            sQuery.Append(" group by AreaCode,LocationName")
            sQuery.Append(" Order by ZoneShName,AreaCode")

            ' The finished text is handed to GetData together with the "TCDataSource" name;
            ' whatever it returns becomes the result.
            dtsResult = GetData(sQuery.ToString, "", Nothing, "TCDataSource")

        Catch ex As Exception
            ' The exception is logged and not rethrown, so dtsResult is still Nothing when it is
            ' returned below.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetSummary", ex.Message)
        Finally
            sQuery = Nothing
        End Try
        Return dtsResult

    End Function

    ''' <summary>
    ''' Returns sanction case rows as an untyped result, choosing the query text by the configured
    ''' data source type. miQueryType picks between a building-level listing (1 or any other value)
    ''' and a proposal-level listing (0). msFilterOn chooses which date column the range applies to.
    ''' msQuery is extra SQL appended as written.
    ''' </summary>
    Public Function GetSanctionCasesIMC(Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal msFilterOn As DateType = DateType.InwardDate, Optional ByVal msQuery As String = "", Optional ByVal miQueryType As Integer = -1)
        Dim sQuery As String
        Dim sDataSource As String

        Try
            ' UCase makes the comparison below case-insensitive. A data source type other than SQL
            ' or ORACLE matches neither branch, and the function then ends without a Return and
            ' yields Nothing.
            sDataSource = UCase(GetDataSourceType())
            If pdtToDate = #1/1/1900# Then pdtToDate = Now

            If (sDataSource = "SQL") Then
                ' Type 1 inner-joins the previous-sanction and building-floor tables and requires
                ' Build.UnitType=1. As a result, only proposals with such building rows appear,
                ' and each appears once per matching building row along with its building columns.
                If miQueryType = 1 Then
                    ' CaseSubType 0, 1 and 2 are shown as '24 Hrs', '30 Days' and '60 Days', and
                    ' any other value as '-'. Style 103 formats dates as dd/mm/yyyy, and an
                    ' approval date of 1900-01-01 is shown as '-'.
                    sQuery = "SELECT   " _
                   & " Prop.ProposalId, " _
                   & " dbo.GetCaseType(Prop.ProposalId) as CaseType, " _
                   & " ApplicantName, " _
                   & " case Prop.CaseSubType when 0 then '24 Hrs' " _
                   & " when 1 then '30 Days' " _
                   & " when 2 then '60 Days' else '-' End as SanctionedType," _
                   & " DBO.GetProposalStatus(Prop.ProposalId) as ProposalStatus, " _
                   & " dbo.getPropertyAddress(Prop.ProposalID) as PropertyAddress,Prop.tempno, " _
                   & " prop.BCPNO as BCPNo,Prop.OwnerFName as OwnerName, " _
                   & " Prop.ArchitecttypeName as ArchitectName, " _
                   & " Prop.PlotNo as SurveyNo,Prop.HissaNo as HissaNo, " _
                   & " Prop.TikaNo as PlotNo, " _
                   & " Prop.GutNo  as SocietyName, " _
                   & " Prop.PlotArea as PlotArea, " _
                   & " CASE Prop.ApprovalDate WHEN '1900-01-01 12:00:00.000' THEN '-' ELSE convert(VARCHAR(10),Prop.ApprovalDate,103) END AS ApprovedDate, " _
                   & " Prop.AreaCode as ZoneId,Prop.WardId as WardId,RL.LocationName as Ward,RL1.LocationName as Zone,convert(VARCHAR(10),Prop.InwardDate,103) as InwardDate," _
                   & " Build.BuildingUse,Build.BuildingSubUse,Build.BuildingHeight, " _
                   & " Bp_Prev1.GrossPlotAreaMini, " _
                   & " DBO.getMaxBuldHeight(Prop.ProposalId) as MaxBuildHeight, " _
                   & " Isnull(CC.CCNO,'') as CCNO, " _
                   & " CASE Year(Isnull(CC.CCDate,'01/01/1900')) WHEN '1900' THEN '-' ELSE convert(VARCHAR(10),Isnull(CC.CCDate,'01/01/1900'),103) END AS CCDate, " _
                   & " Isnull(BCM.ColonyName,'') as ColonyName,OwnerAddrress, " _
                   & " Isnull(Build.FloorNo,'') as FloorNo, " _
                   & " Isnull(BCP.BuiltupArea,'') as PlotFrontSide,Isnull(BCP.Rear,'') as PlotRearSide,Isnull(BCP.Side1,'') as PlotSide1,Isnull(BCP.Side2,'') as PlotSide2, " _
                   & " Isnull(Build.MarginFrontSide,'') as SancFrontSide ,Isnull(Build.MarginRearSide,'')  as SancRearSide,Isnull(Build.MarginSide1,'') as SancSide1 ,Isnull(Build.Marginside2,'') as Sancside2," _
                   & " Build.UnitName as BuildingName," _
                   & " BP_Prev1.TotalBuildUpArea, " _
                   & " Build.Proposed_Floors , Build.Existing_Floors,dbo.getTotalSlabArea(Build.UnitID) as TotalSlabArea, " _
                   & " Case Prop.DeveloperName when '' then '-' else Prop.DeveloperName End as DeveloperName," _
                   & " Case Prop.IsThisForSelfUse when 0 then 'Self Use' when 1 then 'Selling' End as BuildingPurpose, " _
                   & " Case Prop.LicenseNo when '' then '-' else Prop.LicenseNo End as LicenseNo " _
                   & " From BPPMC_TemplateProposals Prop " _
                   & " Inner Join Message Msg  On Msg.MSgID = Prop.DocID  " _
                   & " Inner Join BPPMC_PrevSanctionData Bp_Prev1  On Bp_Prev1.ProposalID = Prop.ProposalID  " _
                   & " Inner Join BPPMC_SANCTIONBUILDINGFLR Build on Bp_Prev1.PrevSanctionID = Build.PrevSanctionID  " _
                   & " Inner Join record$location RL on RL.LocationID = Prop.WardId  " _
                   & " Inner Join record$location RL1 on RL1.LocationID = Prop.AreaCode  " _
                   & " Left Outer Join BP_SanctionDetails CC on CC.ProposalID = Prop.ProposalID  " _
                   & " Left Outer Join BP_ColonyMaster  BCM On BCM.ColonyID =Prop.Sector " _
                   & " Left Outer Join BP_Colony_Plots  BCP On BCP.PlotID  =Prop.GutNo " _
                   & " Where  MsgSubTypId = 0 And Build.UnitType=1 "

                Else
                    ' Type 0 drops the building joins and building columns, so proposals without
                    ' building rows are also listed, at roughly one row per proposal.
                    If miQueryType = 0 Then
                        sQuery = "SELECT   " _
                           & " Prop.ProposalId, " _
                           & " dbo.GetCaseType(Prop.ProposalId) as CaseType, " _
                           & " ApplicantName, " _
                            & " case Prop.CaseSubType when 0 then '24 Hrs' " _
                            & " when 1 then '30 Days' " _
                            & " when 2 then '60 Days' else '-' End as SanctionedType," _
                           & " DBO.GetProposalStatus(Prop.ProposalId) as ProposalStatus, " _
                           & " dbo.getPropertyAddress(Prop.ProposalID) as PropertyAddress,Prop.tempno, " _
                           & " prop.BCPNO as BCPNo,Prop.OwnerFName as OwnerName, " _
                           & " Prop.ArchitecttypeName as ArchitectName, " _
                           & " Prop.PlotNo as SurveyNo,Prop.HissaNo as HissaNo, " _
                           & " Prop.TikaNo as PlotNo, " _
                           & " Prop.GutNo  as SocietyName, " _
                           & " Prop.PlotArea as PlotArea, " _
                           & " CASE Prop.ApprovalDate WHEN '1900-01-01 12:00:00.000' THEN '-' ELSE convert(VARCHAR(10),Prop.ApprovalDate,103) END AS ApprovedDate, " _
                           & " Prop.AreaCode as ZoneId,Prop.WardId as WardId,RL.LocationName as Ward,RL1.LocationName as Zone,convert(VARCHAR(10),Prop.InwardDate,103) as InwardDate," _
                           & " Isnull(CC.CCNO,'') as CCNO, " _
                           & " CASE Year(Isnull(CC.CCDate,'01/01/1900')) WHEN '1900' THEN '-' ELSE convert(VARCHAR(10),Isnull(CC.CCDate,'01/01/1900'),103) END AS CCDate, " _
                           & " Isnull(BCM.ColonyName,'') as ColonyName,OwnerAddrress, " _
                           & " Case Prop.DeveloperName when '' then '-' else Prop.DeveloperName End as DeveloperName, " _
                           & " Isnull(BCP.BuiltupArea,'') as PlotFrontSide,Isnull(BCP.Rear,'') as PlotRearSide,Isnull(BCP.Side1,'') as PlotSide1,Isnull(BCP.Side2,'') as PlotSide2," _
                           & " Case Prop.IsThisForSelfUse when 0 then 'Self Use' when 1 then 'Selling' End as BuildingPurpose, " _
                           & " Case Prop.LicenseNo when '' then '-' else Prop.LicenseNo End as LicenseNo " _
                           & " From BPPMC_TemplateProposals Prop " _
                           & " Inner Join Message Msg  On Msg.MSgID = Prop.DocID  " _
                           & " Inner Join record$location RL on RL.LocationID = Prop.WardId  " _
                           & " Inner Join record$location RL1 on RL1.LocationID = Prop.AreaCode  " _
                           & " Left Outer Join BP_SanctionDetails CC on CC.ProposalID = Prop.ProposalID  " _
                           & " Left Outer Join BP_ColonyMaster  BCM On BCM.ColonyID =Prop.Sector " _
                           & " Left Outer Join BP_Colony_Plots  BCP On BCP.PlotID  =Prop.GutNo " _
                           & " Where  MsgSubTypId = 0 "

                    Else
                        ' Every other miQueryType, including the default -1, builds the same text
                        ' as type 1.
                        sQuery = "SELECT   " _
                         & " Prop.ProposalId, " _
                         & " dbo.GetCaseType(Prop.ProposalId) as CaseType, " _
                         & " ApplicantName, " _
                         & " case Prop.CaseSubType when 0 then '24 Hrs' " _
                         & " when 1 then '30 Days' " _
                         & " when 2 then '60 Days' else '-' End as SanctionedType," _
                         & " DBO.GetProposalStatus(Prop.ProposalId) as ProposalStatus, " _
                         & " dbo.getPropertyAddress(Prop.ProposalID) as PropertyAddress,Prop.tempno, " _
                         & " prop.BCPNO as BCPNo,Prop.OwnerFName as OwnerName, " _
                         & " Prop.ArchitecttypeName as ArchitectName, " _
                         & " Prop.PlotNo as SurveyNo,Prop.HissaNo as HissaNo, " _
                         & " Prop.TikaNo as PlotNo, " _
                         & " Prop.GutNo  as SocietyName, " _
                         & " Prop.PlotArea as PlotArea, " _
                         & " CASE Prop.ApprovalDate WHEN '1900-01-01 12:00:00.000' THEN '-' ELSE convert(VARCHAR(10),Prop.ApprovalDate,103) END AS ApprovedDate, " _
                         & " Prop.AreaCode as ZoneId,Prop.WardId as WardId,RL.LocationName as Ward,RL1.LocationName as Zone,convert(VARCHAR(10),Prop.InwardDate,103) as InwardDate," _
                         & " Build.BuildingUse,Build.BuildingSubUse,Build.BuildingHeight, " _
                         & " Bp_Prev1.GrossPlotAreaMini, " _
                         & " DBO.getMaxBuldHeight(Prop.ProposalId) as MaxBuildHeight, " _
                         & " Isnull(CC.CCNO,'') as CCNO, " _
                         & " CASE Year(Isnull(CC.CCDate,'01/01/1900')) WHEN '1900' THEN '-' ELSE convert(VARCHAR(10),Isnull(CC.CCDate,'01/01/1900'),103) END AS CCDate, " _
                         & " Isnull(BCM.ColonyName,'') as ColonyName,OwnerAddrress, " _
                         & " Isnull(Build.FloorNo,'') as FloorNo, " _
                         & " Isnull(BCP.BuiltupArea,'') as PlotFrontSide,Isnull(BCP.Rear,'') as PlotRearSide,Isnull(BCP.Side1,'') as PlotSide1,Isnull(BCP.Side2,'') as PlotSide2, " _
                         & " Isnull(Build.MarginFrontSide,'') as SancFrontSide ,Isnull(Build.MarginRearSide,'')  as SancRearSide,Isnull(Build.MarginSide1,'') as SancSide1 ,Isnull(Build.Marginside2,'') as Sancside2," _
                         & " Build.UnitName as BuildingName," _
                         & " BP_Prev1.TotalBuildUpArea, " _
                         & " Build.Proposed_Floors , Build.Existing_Floors,dbo.getTotalSlabArea(Build.UnitID) as TotalSlabArea, " _
                         & " Case Prop.DeveloperName when '' then '-' else Prop.DeveloperName End as DeveloperName," _
                         & " Case Prop.IsThisForSelfUse when 0 then 'Self Use' when 1 then 'Selling' End as BuildingPurpose, " _
                         & " Case Prop.LicenseNo when '' then '-' else Prop.LicenseNo End as LicenseNo " _
                         & " From BPPMC_TemplateProposals Prop " _
                         & " Inner Join Message Msg  On Msg.MSgID = Prop.DocID  " _
                         & " Inner Join BPPMC_PrevSanctionData Bp_Prev1  On Bp_Prev1.ProposalID = Prop.ProposalID  " _
                         & " Inner Join BPPMC_SANCTIONBUILDINGFLR Build on Bp_Prev1.PrevSanctionID = Build.PrevSanctionID  " _
                         & " Inner Join record$location RL on RL.LocationID = Prop.WardId  " _
                         & " Inner Join record$location RL1 on RL1.LocationID = Prop.AreaCode  " _
                         & " Left Outer Join BP_SanctionDetails CC on CC.ProposalID = Prop.ProposalID  " _
                         & " Left Outer Join BP_ColonyMaster  BCM On BCM.ColonyID =Prop.Sector " _
                         & " Left Outer Join BP_Colony_Plots  BCP On BCP.PlotID  =Prop.GutNo " _
                         & " Where  MsgSubTypId = 0 And Build.UnitType=1 "
                    End If

                End If

                ' There is no Case Else, so any other DateType value adds no date condition and
                ' cases from all dates are returned.
                Select Case msFilterOn

                    Case DateType.ApprovalDate
                        sQuery = sQuery & GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovalDate", " AND ", " BETWEEN ")

                    Case DateType.InwardDate
                        sQuery = sQuery & GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN ")

                    Case DateType.SanctionDate
                        sQuery = sQuery & GetDateRangeFilteration(pdtFromDate, pdtToDate, "SanctionDate", " AND ", " BETWEEN ")

                End Select

                ' msQuery is appended verbatim after the date condition and before Order By, so it
                ' must bring its own leading connective such as AND. Blank or whitespace-only text
                ' is ignored.
                If Trim(msQuery) <> "" Then
                    sQuery = sQuery & msQuery
                End If

                ' Rows are always ordered by BCP number; no caller-supplied sort is applied in
                ' this method.
                sQuery = sQuery & " Order By prop.BCPNO "

                Return GetData(sQuery.ToString, "", Nothing, "TCDataSource")

            ElseIf (sDataSource = "ORACLE") Then

                ' The Oracle text always keeps the building joins and the UnitType=1 condition,
                ' whatever miQueryType is. It uses Distinct and formats dates with to_char as
                ' dd/mm/yyyy. It returns SanctionedType as the raw CaseSubType number, not a text
                ' label.
                sQuery = " SELECT  Distinct Prop.ProposalId, GetCaseType(Prop.ProposalId) as CaseType,Prop.CaseSubType as SanctionedType, ApplicantName, GetProposalStatus(Prop.ProposalId) as ProposalStatus, getPropertyAddress(Prop.ProposalID) as PropertyAddress,Prop.tempno,prop.BCPNO as BCPNo,Prop.ApplicantName as OwnerName,Prop.ArchitecttypeName as ArchitectName, " _
                & " Prop.PlotNo as SurveyNo,Prop.HissaNo as HissaNo,Prop.TikaNo as PlotNo,Prop.GutNo  as SocietyName,Prop.PlotArea as PlotArea,to_char( Prop.ApprovalDate,'dd/mm/yyyy') as ApprovedDate,Prop.WardId as ZoneId,Prop.AreaCode as WardId,RL.LocationName as Ward" _
                & ",RL1.LocationName as Zone,to_char( Prop.InwardDate,'dd/mm/yyyy') as InwardDate ,Build.BuildingUse,Build.BuildingSubUse" _
                & ",Build.BuildingHeight, Bp_Prev1.GrossPlotAreaMini, DBO.getMaxBuldHeight(Prop.ProposalId) as MaxBuildHeight, Case Prop.IsThisForSelfUse when 0 then 'Self Use' when 1 then 'Selling' End as BuildingPurpose, " _
                & " Case Prop.LicenseNo when '' then '-' else Prop.LicenseNo End as LicenseNo, Case Prop.DeveloperName when '' then '-' else Prop.DeveloperName End as DeveloperName, " _
                & " Isnull(CC.CCNO,'') as CCNO, " _
                & " CASE Year(Isnull(CC.CCDate,'01/01/1900')) WHEN '1900' THEN '-' ELSE convert(VARCHAR(10),Isnull(CC.CCDate,'01/01/1900'),103) END AS CCDate " _
                & " From BPPMC_TemplateProposals Prop " _
                & " Inner Join Message Msg  On Msg.MSgID = Prop.DocID " _
                & " Inner Join BPPMC_PrevSanctionData Bp_Prev1  On Bp_Prev1.ProposalID = Prop.ProposalID " _
                & " Inner Join BPPMC_SANCTIONBUILDINGFLR Build on Bp_Prev1.PrevSanctionID = Build.PrevSanctionID " _
                & " Inner Join record$location RL on RL.LocationID = Prop.AreaCode " _
                & " Inner Join record$location RL1 on RL1.LocationID = Prop.WardId " _
                & " Left Outer Join BP_SanctionDetails CC on CC.ProposalID = Prop.ProposalID " _
                & " Where  MsgSubTypId = 0 And Build.UnitType=1 "

                ' Date column selection is the same as in the SQL branch, and other DateType
                ' values again add no date condition.
                Select Case msFilterOn

                    Case DateType.ApprovalDate
                        sQuery = sQuery & GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovalDate", " AND ", " BETWEEN ")

                    Case DateType.InwardDate
                        sQuery = sQuery & GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN ")

                    Case DateType.SanctionDate
                        sQuery = sQuery & GetDateRangeFilteration(pdtFromDate, pdtToDate, "SanctionDate", " AND ", " BETWEEN ")

                End Select

                ' The same verbatim rule for msQuery applies here: it needs its own leading
                ' connective.
                If Trim(msQuery) <> "" Then
                    sQuery = sQuery & msQuery
                End If

                sQuery = sQuery & " Order By prop.BCPNO "

                ' Calling ToString on a String returns the same text, so this matches the SQL
                ' branch's call.
                Return GetData(sQuery.ToString(), "", Nothing, "TCDataSource")

            End If

        Catch ex As Exception
            ' The exception is swallowed after logging, so the caller receives Nothing.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetSummary", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Lists proposals with their current officer and designation, status labels, plot and colony
    ''' names, and drawing and document sub-status. Filters are added in a fixed order: designation
    ''' exclusions, equality filters, status lists, message filters, caller SQL and the date range.
    ''' The ORDER BY is added last, using a validated sort column.
    ''' </summary>
    Public Function GetSummaryDetailIMC(Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psSortOnColumn As String = " InwardDate ", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING, Optional ByVal psCaseType As String = "ALL", Optional ByVal psProposalType As String = "ALL", Optional ByVal psSactionedType As String = "ALL", Optional ByVal psZone As String = "ALL", Optional ByVal psWard As String = "ALL", Optional ByVal psPropStatus As String = "ALL", Optional ByVal psStatus As String = "ALL", Optional ByVal psDwgSubStatus As String = "ALL", Optional ByVal psDocSubStatus As String = "ALL", Optional ByVal piCurrentDesig As Integer = -1, Optional ByVal psMsgState As String = "ALL", Optional ByVal psOrgShortName As String = "IMC", Optional ByVal psQuery As String = "", Optional ByVal psDateFilter As String = "BP.InwardDate", Optional ByVal msDesignationId As String = "") As DataSet

        Dim dtsResult As DataSet
        Dim sQuery As New System.Text.StringBuilder
        Try

            ' The Message_Flow_Target rows are limited to the one with the highest FlowID for each
            ' message, so each proposal shows only its latest target person. Distinct removes
            ' duplicates caused by the other joins. Proposals with an empty BCPNO are excluded.
            ' PlotNo shows 'Other - ' followed by BP.PlotNo when GutNo is 'other'; otherwise it
            ' looks up the plot name, and falls back to '-'.
            sQuery.Append(" select Distinct BP.ProposalID,Msg.MsgSubTypID,BP.DocID,msg.MsgCreateDt,MFT.TargetID,MFT.FlowID,BP.WardID,  " & vbCrLf & _
                " BP.OwnerFName,BP.ArchitectTypeName,P.Name as OfficerName,Dsg.DesignationName,Dsg.DesignationID,BP.TempNO,  " & vbCrLf & _
                " BP.BCPNO, BP.InwardDate, BP.CaseTrack, BP.ApprovalDate, BPA1.SubDivisionLayoutDate, ProposalStatus, " & vbCrLf & _
                " case ProposalStatus when 1 then 'In Process' when 2 then 'Rejected' when 3 then 'Approved' end as Status, " & vbCrLf & _
                " MFT.SentDate,MD.Remarks,P.PostID,  " & vbCrLf & _
                " (select LocationName from Record$Location where LocationId=BP.AreaCode) as Zone,  " & vbCrLf & _
                " (select LocationName from Record$Location where LocationId=BP.WardId) as Ward,  " & vbCrLf & _
                " CaseSubType,case CaseSubType when 0 then '24 Hrs' when 1 then '30 Days' when 2 then '60 Days' else '-' End as SanctionedType, BPS.DwgSubStatus as DwgSubStatus , isnull(BPS.DwgRemark,'') as DwgRemark, BPS.DocReceiveDate,  " & vbCrLf & _
                " isnull(case BP.GutNo when 'other' then 'Other - '+BP.PlotNo else (select PlotName from BP_Colony_Plots where PlotId=BP.GutNo) End,'-')  as PlotNo,  " & vbCrLf & _
                " isnull((select ColonyName from BP_ColonyMaster where ColonyId=BP.Sector),'-') as ColonyName " & vbCrLf & _
                " from BPPMC_TemplateProposals BP  " & vbCrLf & _
                " Inner Join Message Msg on msg.MSGID=BP.DOCID  " & vbCrLf & _
                " Inner Join Message_Flow_Target MFT on MSG.MSGID=MFT.MSGID  " & vbCrLf & _
                " Inner Join Message$Document MD  on MD.DOCID=MSG.MSGID  " & vbCrLf & _
                " Inner Join Person P on P.PersonID=MFT.TargetID  " & vbCrLf & _
                " Inner Join Designation Dsg On Dsg.DesignationID=P.DesignID  " & vbCrLf & _
                " Inner Join BP_Proposal_AnnexureA1 BPA1 On BPA1.ProposalID=BP.ProposalID  " & vbCrLf & _
                " Inner Join BP_Proposal_Status BPS On BPA1.ProposalID=BPS.ProposalID  " & vbCrLf & _
                " Where MFT.FLOWID IN  " & vbCrLf & _
                " (select Top 1 (FlowID) From Message_Flow_Target MT Where MT.MSGID=msg.MSGID Order By FlowID DESC)  " & vbCrLf & _
                " And BP.BCPNO<>'' ")

            ' Each organisation short name selects a fixed list of excluded designations. IMC, UMC
            ' and the fallback all use the same list.
            If psOrgShortName = "IMC" Then
                sQuery.Append(" And Dsg.DesignationID Not In (1,2,3,5) ")
            ElseIf psOrgShortName = "GMC" Then
                sQuery.Append(" And Dsg.DesignationID Not In (9,11,12,13) ")
            ElseIf psOrgShortName = "UMC" Then
                sQuery.Append(" And Dsg.DesignationID Not In (1,2,3,5) ")
            Else
                ' For other organisations, msDesignationId is placed unquoted inside NOT IN, so it
                ' must already be a valid comma-separated list, such as 4,6.
                If Trim(msDesignationId) <> "" Then
                    sQuery.Append(" And Dsg.DesignationID Not In (").Append(msDesignationId).Append(")")
                Else
                    sQuery.Append(" And Dsg.DesignationID Not In (1,2,3,5) ")
                End If
            End If

            ' This 1/1/1900 replacement must happen before the date condition is appended further
            ' down.
            If pdtToDate = #1/1/1900# Then
                pdtToDate = Now
            End If
            If psCaseType <> "ALL" Then
                sQuery.Append(" AND BP.CaseType = ").Append(QuoteImcText(psCaseType))
            End If
            If psSactionedType <> "ALL" Then
                sQuery.Append(" AND casesubtype = ").Append(QuoteImcText(psSactionedType))
            End If

            If psZone <> "ALL" Then
                sQuery.Append(" AND AreaCode = ").Append(QuoteImcText(psZone))
            End If
            If psWard <> "ALL" Then
                sQuery.Append(" AND WardId = ").Append(QuoteImcText(psWard))
            End If
            If psProposalType <> "ALL" Then
                sQuery.Append(" AND ProposalType = ").Append(QuoteImcText(psProposalType))
            End If
            ' The status codes are shifted by one: "0" filters ProposalStatus 1 (shown as In
            ' Process), "1" filters 2 (Rejected) and "2" filters 3 (Approved). Any other value
            ' adds no condition.
            If psPropStatus <> "ALL" Then
                Select Case psPropStatus
                    Case "0"
                        sQuery.Append(" AND BP.ProposalStatus = 1 ")
                    Case "1"
                        sQuery.Append(" AND BP.ProposalStatus = 2 ")
                    Case "2"
                        sQuery.Append(" AND BP.ProposalStatus = 3 ")
                End Select
            End If
            ' psStatus is compared with the text form of the DocRewerCommittee values. Drawing
            ' filters on DwgSubStatus, Document filters on DocSubStatus, and Common requires both.
            ' For example, psDwgSubStatus "2, 5" becomes in('2','5'). An unmatched psStatus adds
            ' nothing.
            If psStatus <> "ALL" Then
                Select Case psStatus
                    Case CStr(DocRewerCommittee.Drawing)
                        sQuery.Append("  And BPS.DwgSubStatus in(").Append(QuoteImcList(psDwgSubStatus)).Append(")")

                    Case CStr(DocRewerCommittee.Document)
                        sQuery.Append("  And BPS.DocSubStatus in(").Append(QuoteImcList(psDocSubStatus)).Append(")")

                    Case CStr(DocRewerCommittee.Common)
                        sQuery.Append("  And BPS.DocSubStatus in(").Append(QuoteImcList(psDocSubStatus)).Append(")").Append(" AND BPS.DwgSubStatus in(").Append(QuoteImcList(psDwgSubStatus)).Append(")")
                End Select
            End If


            ' -1 means no filter. The value is an Integer, so it is appended as a number without
            ' quotes.
            If piCurrentDesig <> -1 Then
                sQuery.Append(" AND Msg.CurrentDesignationId = ").Append(piCurrentDesig)
            End If
            ' psMsgState may hold several comma-separated states; each one is quoted separately.
            If psMsgState <> "ALL" Then
                sQuery.Append(" AND Msg.state in (").Append(QuoteImcList(psMsgState)).Append(")")
            End If
            ' Unlike msQuery in GetSanctionCasesIMC, psQuery is prefixed with AND here, so callers
            ' pass a bare condition.
            If Trim(psQuery) <> "" Then
                sQuery.Append(" AND ").Append(psQuery)
            End If
            ' psDateFilter is used as the column name exactly as given, defaulting to
            ' BP.InwardDate.
            sQuery.Append(GetDateRangeFilteration(pdtFromDate, pdtToDate, psDateFilter, " AND ", " BETWEEN "))

            ' If the sort column is rejected, the ArgumentException is caught by the Catch below
            ' and logged, and Nothing is returned. Any SortBy other than ASCENDING adds DESC.
            sQuery.Append(" Order by ").Append(SafeImcSortColumn(psSortOnColumn))
            If SortBy <> SortOrd.ASCENDING Then sQuery.Append(" DESC")


            dtsResult = GetData(sQuery.ToString, "", Nothing, "TCDataSource")

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetSummary", ex.Message)
        Finally
            sQuery = Nothing
        End Try
        Return dtsResult

    End Function

    ''' <summary>
    ''' Doubles every single quote and wraps the result in quotes. For example, it's becomes
    ''' 'it''s', and an empty string becomes ''.
    ''' </summary>
    Private Function QuoteImcText(ByVal psValue As String) As String
        Return "'" & Replace(psValue, "'", "''") & "'"
    End Function

    ''' <summary>
    ''' Splits on commas, trims each item and quotes it, then rejoins them. For example, "A, B"
    ''' becomes 'A','B'. An empty list yields one '' item, so the IN condition then matches only
    ''' empty values.
    ''' </summary>
    Private Function QuoteImcList(ByVal psList As String) As String
        Dim sItems() As String = Split(psList, ",")
        For i As Integer = 0 To UBound(sItems)
            sItems(i) = QuoteImcText(Trim(sItems(i)))
        Next
        Return Join(sItems, ",")
    End Function

    ''' <summary>
    ''' Returns the column text unchanged when IsSortExpression accepts it, and otherwise throws; it
    ''' never rewrites the text.
    ''' </summary>
    Private Function SafeImcSortColumn(ByVal psSortOnColumn As String) As String
        If Not IsSortExpression(psSortOnColumn) Then
            Throw New ArgumentException("Invalid sort column.")
        End If
        Return psSortOnColumn
    End Function

#End Region

End Class
