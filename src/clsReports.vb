Imports RALNETEC.DataAccess
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports System.Text

''' <summary>
''' Builds report queries for the building-proposal workflow as SQL text, runs each through GetData
''' and returns the resulting DataSet. Filter parameters follow one convention. The string "ALL", in
''' any letter case, or a sentinel value means no filter. A value containing a comma goes through
''' GetComma and becomes an IN list. A single value becomes a quoted equality with embedded quotes
''' doubled. Failures inside a Try block are written to clsFunctions.ErrorLog, and the function then
''' ends without a Return, so callers receive Nothing rather than an exception.
''' </summary>
Public Class clsReports
    ''' <summary>
    ''' Database name behind the "DataSource" setting, read once per instance when the class is
    ''' constructed. Queries prefix objects such as vw_RecordLocation, Message and Person as name
    ''' &amp; "." &amp; DBUser &amp; object. That qualification lets a statement sent over the
    ''' TCDataSource connection also read this second database.
    ''' </summary>
    Private msDataBaseName As String = clsFunctions.GetDatabaseName("DataSource")
    ''' <summary>
    ''' Database name behind the "TCDataSource" setting, used the same way. It qualifies
    ''' proposal-side objects such as vw_ChallanReport, BPPMC_TemplateProposals and vw_ProposalInfo
    ''' whenever a query joins objects from both databases.
    ''' </summary>
    Private msTCDataBaseName As String = clsFunctions.GetDatabaseName("TCDataSource")

    ' Challan payment status.
    Public Enum ChallanPaymentStatus
        UNPAID = 0
        PAID = 1
        ALL = -1
    End Enum
    'Report Sort Order.
    Public Enum SortOrd
        ASCENDING = 1
        DESCENDING = -1
    End Enum


    ''' <summary>
    ''' Challan listing that joins the challan view in the TC database to the record-location view
    ''' in the other database on Sector = LocationID, so a challan whose sector has no location row
    ''' is dropped. Filters are appended after the join condition in a fixed order. The ChallanDate
    ''' range comes next, and the sort clause must stay last because it closes the statement.
    ''' </summary>
    Public Function GetChallanReport(Optional ByVal sCaseType As String = "ALL", Optional ByVal sPropTyp As String = "ALL", Optional ByVal sProposedProject As String = "ALL", Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal sSector As String = "ALL", Optional ByVal iPaymentStatus As ChallanPaymentStatus = ChallanPaymentStatus.ALL, Optional ByVal sWardNo As String = "ALL", Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING, Optional ByVal piCategoryOfCase As Integer = 0) As DataSet

        ' One builder holds the whole statement. Every filter starts with " AND " because the base
        ' WHERE already contains the join condition.
        Dim ssql As New StringBuilder

        Try
            ssql.Append(" SELECT ChallanNo, ChallanDate, ReceiptNo, ReconcileDate, BCPNo, InwardDate, PlotNo, ").Append( _
                        " FinalPlotNo, HissaNo, CTSNo, TikaNo, GutNo, OwnerName,OwnerFName,PahLName,ArchitectName, ChallanAmount,PaidAmount, ").Append( _
                        " ChallanStatus ,VerificationDate, RL.* FROM ").Append(msTCDataBaseName).Append("." & DBUser & "vw_ChallanReport PROP, ").Append( _
                        msDataBaseName).Append("." & DBUser & "vw_RecordLocation RL ").Append(" Where PROP.Sector = RL.LocationID ")
            'PROPOSAL TYPE
            If UCase(sCaseType) <> "ALL" Then
                ' A comma marks a multi-value list. The raw list goes through GetComma and its
                ' result is placed between "in (" and ")", without the quote doubling applied to
                ' single values.
                If InStr(1, sCaseType, ",") > 0 Then
                    sCaseType = GetComma(sCaseType)
                    ssql.Append(" AND PROP.CaseType  in (").Append(sCaseType).Append(")")
                Else
                    ' A single value is wrapped in quotes after any quote inside it is doubled, so
                    ' A'B becomes CaseType ='A''B' and the literal stays closed.
                    ssql.Append(" AND PROP.CaseType ='").Append(Replace(sCaseType, "'", "''")).Append("'")
                End If
            End If

            ' Proposal type uses the same three-way rule. Because the test upper-cases first,
            ' "all", "All" and "ALL" all skip the filter.
            If UCase(sPropTyp) <> "ALL" Then
                If InStr(1, sPropTyp, ",") > 0 Then
                    sPropTyp = GetComma(sPropTyp)
                    ssql.Append(" AND PROP.ProposalType  in (").Append(sPropTyp).Append(")")
                Else
                    ssql.Append(" AND PROP.ProposalType ='").Append(Replace(sPropTyp, "'", "''")).Append("'")
                End If
            End If
            ' Unlike the other filters, ProposedProject is also skipped when the value is empty or
            ' only spaces. An empty string therefore means no filter here, instead of producing
            ' ProposedProject =''.
            If UCase(sProposedProject) <> "ALL" And Len(Trim(sProposedProject)) <> 0 Then
                If InStr(1, sProposedProject, ",") > 0 Then
                    sProposedProject = GetComma(sProposedProject)
                    ssql.Append(" AND PROP.ProposedProject in (").Append(sProposedProject).Append(")")
                Else
                    ssql.Append(" AND PROP.ProposedProject ='").Append(Replace(sProposedProject, "'", "''")).Append("'")
                End If
            End If
            ' PROP.Sector is the same column the join compares with RL.LocationID, so a sector
            ' filter also decides which location rows, and therefore which RL columns, come back.
            If UCase(sSector) <> "ALL" Then
                If InStr(1, sSector, ",") > 0 Then
                    sSector = GetComma(sSector)
                    ssql.Append(" AND PROP.Sector in (").Append(sSector).Append(")")
                Else
                    ssql.Append(" AND PROP.Sector  ='").Append(Replace(sSector, "'", "''")).Append("'")
                End If
            End If
            ' The ward filter tests PROP.WardID. A list such as "3,4" goes through GetComma into
            ' an IN list, while a single "3" becomes WardID ='3'.
            If UCase(sWardNo) <> "ALL" Then
                If InStr(1, sWardNo, ",") > 0 Then
                    sWardNo = GetComma(sWardNo)
                    ssql.Append(" AND PROP.WardID in (").Append(sWardNo).Append(")")
                Else
                    ssql.Append(" AND PROP.WardID ='").Append(Replace(sWardNo, "'", "''")).Append("'")
                End If
            End If
            ' Zero is the no-filter value for the case category. Any other integer is appended
            ' unquoted as casesubtype = n, for example casesubtype = 2.
            If piCategoryOfCase <> 0 Then
                ssql.Append(" AND casesubtype = ").Append(piCategoryOfCase)
            End If
            ' Only PAID or UNPAID adds a condition, for example ChallanStatus = 1 for PAID.
            If iPaymentStatus <> ChallanPaymentStatus.ALL Then
                ssql.Append(" AND ChallanStatus  = " & iPaymentStatus & "  ")
            End If

            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = #1/1/1900#
            End If
            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now
            End If
            ' The default end date is the same sentinel as the default start date. It is replaced
            ' with the current moment so that a caller who supplies only a start date gets
            ' everything from that date up to now.
            If pdtToDate = #1/1/1900# Then
                pdtToDate = CDate(Now)
            End If
            ' The range is applied to ChallanDate. The helper receives " AND " as the joiner
            ' because conditions already precede it, and " BETWEEN " as the operator.
            ssql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN "))
            ' The sort clause is built last so it follows every WHERE condition. The Boolean tells
            ' the helper whether ascending order was requested.
            ssql.Append(" " & clsEnums.MkSortClause(psSortOnColumn, SortBy = SortOrd.ASCENDING))

            ' The query runs on the TCDataSource connection. The cross-database prefixes above are
            ' what let this one connection read both databases.
            Return GetData(ssql.ToString, "", Nothing, "TCDataSource")

        Catch ex As Exception
            ' If an error occurs.
            ' Log the error and stop execution.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetChallanReport", ex.Message)
        Finally
            ' Clears the builder reference on every exit path. The Return value has already been
            ' evaluated by then, so this does not change what the caller receives.
            ssql = Nothing
        End Try

    End Function
    '***********************************************************
    'Name:  GetSiteVisiteReport              
    'Purpose: Report of Site visite Date                   
    'Tables used: BPTMC_TemplateChallan, BPPMC_TemplateProposals, RData$Location
    '***********************************************************
    Public Function GetSiteVisiteReport(Optional ByVal lMsID As Long = -1, Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING) As DataSet
        ' Site-visit listing with one row per qualifying message. Each message is joined to its
        ' proposal, its action item, every flow of the message, each flow's targets and the target
        ' person. The action item's StartDate and EndDate are reported as the due date and the
        ' completion date. A message whose flows have several targets therefore appears once per
        ' target.
        Dim ssql As New StringBuilder
        Try
            ' The provider type read from configuration selects one of two SELECT texts. They
            ' differ only in how the latest flow's Remarks is fetched. The value is upper-cased,
            ' so "oracle" and "Oracle" both match the first branch.
            Dim strDataSourceType As String = UCase(clsDataAccessFunctions.GetDataSourceType())
            If strDataSourceType = "ORACLE" Then

                ' This branch gets the latest remark through a correlated lookup of the message's
                ' MAX(FlowID), and falls back to a single space when the message has no flow.
                ssql.Append(" SELECT  M1.MsgId,  ISNULL(PROP.BCPNo, '') AS VPNo, ").Append(" PlotNo, " & _
                            " FinalPlotNo, HissaNo, CTSNo, TikaNo, GutNo, ").Append(" ISNULL(PahLName, '') AS PahLName,ISNULL(MA.Details, '') AS ReasonForDelay," & _
                            vbTab & " ").Append( _
                           " isnull(PROP.InwardDate,'01/01/1900') as InwardDate,   ").Append(" MA.StartDate as SiteVisitDueDate ,  ").Append( _
                           " MA.EndDate as SiteVisitCompetedOn  , ").Append( _
                           " isNull((SELECT Remarks FROM ").Append(msDataBaseName).Append( _
                           "." & DBUser & "Message_FLow MF WHERE FlowID= (Select max(FlowID) from ").Append(msDataBaseName).Append( _
                           "." & DBUser & "Message_FLow WHERE Msgid = MA.ActionID) And  MF.Msgid = MA.ActionID ), ' ') as Remarks , ").Append(" MFT.TargetID, ").Append( _
                           " replace(P.Name,'$',' ') as MSName ").Append(" FROM ").Append(msDataBaseName).Append("." & DBUser & "Message M1, ").Append( _
                           msTCDataBaseName).Append("." & DBUser & "BPPMC_TemplateProposals PROP, ").Append(" ").Append(msDataBaseName).Append("." & DBUser & "Message$ActionItem MA , ").Append( _
                           " ").Append(msDataBaseName).Append("." & DBUser & "Message_Flow MF, ").Append(" ").Append(msDataBaseName).Append("." & DBUser & "Message_Flow_Target MFT, ").Append( _
                           " ").Append(msDataBaseName).Append("." & DBUser & "Person P ").Append(" WHERE(M1.MsgId = PROP.ActionID And MA.ActionID = M1.MsgId And M1.MsgClsId = 6 And M1.MsgSubClsId = 1) ").Append( _
                           " AND M1.MsgTypId = 6  AND M1.MsgSubTypId = 0  ").Append(" AND M1.MsgId = mf.Msgid and MF.FlowID = MFT.FlowID ").Append( _
                           " AND MFT.TargetID = P.PersonID ")


            Else
                ' This branch reaches the same remark with TOP 1 ordered by FlowID descending, and
                ' falls back to an empty string. For flows 10, 11 and 12 of one message, both
                ' branches return the remark of flow 12.
                ssql.Append(" SELECT  M1.MsgId,  ISNULL(PROP.BCPNo, '') AS VPNo, ").Append(" PlotNo, " & _
                            " FinalPlotNo, HissaNo, CTSNo, TikaNo, GutNo, ").Append(" ISNULL(PahLName, '') AS PahLName,ISNULL(MA.Details, '') AS ReasonForDelay," & _
                            vbTab & " ").Append( _
                           " isnull(PROP.InwardDate,'01/01/1900') as InwardDate,   ").Append(" MA.StartDate as SiteVisitDueDate ,  ").Append( _
                           " MA.EndDate as SiteVisitCompetedOn  , ").Append( _
                           " isNull((SELECT top 1 Remarks FROM ").Append(msDataBaseName).Append( _
                           "." & DBUser & "Message_FLow MF WHERE MF.Msgid = MA.ActionID order by FlowID Desc ),'') as Remarks , ").Append(" MFT.TargetID, ").Append( _
                           " replace(P.Name,'$',' ') as MSName ").Append(" FROM ").Append(msDataBaseName).Append("." & DBUser & "Message M1, ").Append( _
                           msTCDataBaseName).Append("." & DBUser & "BPPMC_TemplateProposals PROP, ").Append(" ").Append(msDataBaseName).Append("." & DBUser & "Message$ActionItem MA , ").Append( _
                           " ").Append(msDataBaseName).Append("." & DBUser & "Message_Flow MF, ").Append(" ").Append(msDataBaseName).Append("." & DBUser & "Message_Flow_Target MFT, ").Append( _
                           " ").Append(msDataBaseName).Append("." & DBUser & "Person P ").Append(" WHERE(M1.MsgId = PROP.ActionID And MA.ActionID = M1.MsgId And M1.MsgClsId = 6 And M1.MsgSubClsId = 1) ").Append( _
                           " AND M1.MsgTypId = 6  AND M1.MsgSubTypId = 0  ").Append(" AND M1.MsgId = mf.Msgid and MF.FlowID = MFT.FlowID ").Append( _
                           " AND MFT.TargetID = P.PersonID ")


            End If

            ' Both 0 and -1 mean every target. Any other id, for example 42, appends MFT.TargetID
            ' =42 and keeps only the rows for that person.
            If lMsID <> 0 And lMsID <> -1 Then
                ssql.Append(" AND MFT.TargetID =").Append(lMsID)
            End If
            ' Dates are normalized after the target filter but before the range is appended, which
            ' is the only order that matters here.
            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = #1/1/1900#
            End If
            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now
            End If
            If pdtToDate = #1/1/1900# Then
                pdtToDate = CDate(Now)
            End If
            ' The range is tested on the action item's StartDate, the reported due date. A visit
            ' whose due date is in range is listed even if it was completed, or is still open,
            ' outside the range.
            ssql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "MA.StartDate", " AND ", " BETWEEN "))

            ' No ORDER BY is added, so row order is whatever the database returns. On failure the
            ' catch below logs the error and the caller receives Nothing.
            Return GetData(ssql.ToString, "", Nothing, "TCDataSource")


        Catch ex As Exception
            ' If an error occurs.
            ' Log the error and stop execution.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetSiteVisitReport", ex.Message)
        End Try

    End Function
    '***********************************************************
    'Name:  GetSanctionReport              
    'Purpose: Report of Sanction Only                  
    'Tables used: BPTMC_TemplateChallan, BPPMC_TemplateProposals, RData$Location
    '***********************************************************
    Public Function GetSanctionReport(Optional ByVal sCaseType As String = "ALL", Optional ByVal sCCNo As String = "ALL", Optional ByVal pdtCCData As Date = #1/1/1900#, Optional ByVal sPropTyp As String = "ALL", Optional ByVal sProposedProject As String = "ALL", Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal sSector As String = "ALL", Optional ByVal iReportID As Integer = 2, Optional ByVal miLapseDays As Integer = 1095, Optional ByVal sWardNo As String = "ALL", Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING, Optional ByVal piMsgTypeID As Integer = 0, Optional ByVal piMsgSubTypeID As Integer = 0, Optional ByVal sVillage As String = "ALL", Optional ByVal piPlotArea As Double = 0, Optional ByVal piPlotSize As Double = 1000) As DataSet
        ' Sanction reports selected by iReportID. Id 2 lists commencement certificates older than
        ' the lapse period. Ids 3 and 4 sum area and unit figures per sector, with 3 also
        ' splitting by ward. Id 6 lists individual sanctions tied to a message of a given type and
        ' subtype. Any other id matches no Case, so the function returns Nothing without logging.
        ' Parameters that the chosen case does not read are ignored.
        Dim ssql As New StringBuilder

        Try
            ' Dates are normalized once, before the Select, because every case appends a date
            ' range.
            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = #1/1/1900#
            End If
            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now
            End If
            If pdtToDate = #1/1/1900# Then
                pdtToDate = CDate(Now)
            End If

            Select Case iReportID
                Case 2
                    'Commencement Certificate: Lapsed Proposal

                    ssql.Append(" SELECT VPNo, PlotNo, FinalPlotNo, HissaNo, CTSNo, TikaNo, CaseType, RevNo, GutNo, ArchitectName, Sector, ")
                    ' ExtendedUpTo is CCDate plus miLapseDays days. With the default of 1095, a
                    ' certificate dated on day D shows D + 1095.
                    ssql.Append(" CCDate, RL.LocationName as LocationName ,  DATEADD(day, " & miLapseDays & " , CCDate)  as ExtendedUpTo FROM vw_GenRptSectorWise PROP , ").Append(msDataBaseName).Append("." & DBUser & "vw_RecordLocation RL where RL.LocationID = Sector ")
                    ' Rows qualify only when no_of_daysccdate exceeds miLapseDays + 1. With the
                    ' default 1095, a count of 1097 qualifies and 1096 does not.
                    Dim miDays As Integer = miLapseDays + 1
                    ssql.Append(" AND PROP.no_of_daysccdate > ").Append(miDays)
                    ' The CCDate range and the lapse test are joined with AND, so a certificate
                    ' must fall inside the range and also be past the lapse threshold.
                    ssql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "CCDate", " AND ", " BETWEEN "))
                    ' An empty sort column is set to one space, but the next test trims it away
                    ' again. A blank column therefore leaves the query with no ORDER BY, and only
                    ' a non-blank column adds one.
                    If Len(Trim(psSortOnColumn)) = 0 Then
                        psSortOnColumn = " "
                    End If
                    If Len(Trim(psSortOnColumn)) > 0 Then
                        ' The requested column is passed through Reports.SqlSortColumn. ASC is
                        ' written only for ASCENDING, and every other SortBy value writes DESC.
                        If SortBy = SortOrd.ASCENDING Then
                            ssql.Append(" order by " & Reports.SqlSortColumn(psSortOnColumn) & " ASC ")
                        Else
                            ssql.Append(" order by  " & Reports.SqlSortColumn(psSortOnColumn) & " DESC ")
                        End If
                    End If
                    ' Case 2 returns here. None of the list filters (case type, sector, ward,
                    ' village and the rest) are read for this report.
                    Return GetData(ssql.ToString, "", Nothing, "TCDataSource")

                ' Case 3 produces totals per sector and ward. Each figure is a SUM over the
                ' sector-wise view. The GROUP BY lists every non-aggregated selected column
                ' (locatedAt, WardID, Sector and LocationName), so any plain column added to the
                ' SELECT must also be added to the GROUP BY.
                Case 3
                    'Sector wise Summary
                    ssql.Append(" SELECT Sector, WardID, locatedAt,RL.LocationName as SectorName,  sum(SanactionCase) as SanactionCase, ").Append(" sum(TotalResi_NonResi) as TotalFSI, sum(FSIResidential) as ResidentialArea, ").Append(" sum(FSINonResidential) as NonResidentialArea, sum(ResiTenaments) as Tenements, ").Append(" sum(NonResiOffices) as Offices, sum(NonResiShops) as Shops , sum(NonResiUnits) as Basements , ").Append(" sum(PlinthArea) as PlinthArea , sum(OpenSpaceArea) as OpenSpaceArea, Sum(PlotArea) as PlotArea  FROM vw_GenRptSectorWise PROP , ").Append(" ").Append(msDataBaseName).Append("." & DBUser & "vw_RecordLocation RL  ").Append(" Where RL.LocationID = Sector ")
                    ' Sector, ward and village filters follow the shared ALL, list and
                    ' single-value rule and are combined with AND.
                    If UCase(sSector) <> "ALL" Then
                        If InStr(1, sSector, ",") > 0 Then
                            sSector = GetComma(sSector)
                            ssql.Append(" AND PROP.Sector in (").Append(sSector).Append(")")
                        Else
                            ssql.Append(" AND PROP.Sector  ='").Append(Replace(sSector, "'", "''")).Append("'")
                        End If
                    End If

                    If UCase(sWardNo) <> "ALL" Then
                        If InStr(1, sWardNo, ",") > 0 Then
                            sWardNo = GetComma(sWardNo)
                            ssql.Append(" AND PROP.WardID in (").Append(sWardNo).Append(")")
                        Else
                            ssql.Append(" AND PROP.WardID ='").Append(Replace(sWardNo, "'", "''")).Append("'")
                        End If
                    End If
                    ' The village filter tests SectorVillage, for example "V1" becomes
                    ' SectorVillage ='V1'.
                    If UCase(sVillage) <> "ALL" Then
                        If InStr(1, sVillage, ",") > 0 Then
                            sVillage = GetComma(sVillage)
                            ssql.Append(" AND PROP.SectorVillage in (").Append(sVillage).Append(")")
                        Else
                            ssql.Append(" AND PROP.SectorVillage ='").Append(Replace(sVillage, "'", "''")).Append("'")
                        End If
                    End If

                    ' The date range is a WHERE condition, so it must be appended before the GROUP
                    ' BY text. Placed after the grouping, it would produce an invalid statement.
                    ssql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "CCDate", " AND ", " BETWEEN "))
                    ssql.Append(" Group by locatedAt,WardID, Sector,RL.LocationName ")
                    If Len(Trim(psSortOnColumn)) = 0 Then
                        psSortOnColumn = " "
                    End If
                    If Len(Trim(psSortOnColumn)) > 0 Then
                        If SortBy = SortOrd.ASCENDING Then
                            ssql.Append(" order by " & Reports.SqlSortColumn(psSortOnColumn) & " ASC ")
                        Else
                            ssql.Append(" order by  " & Reports.SqlSortColumn(psSortOnColumn) & " DESC ")
                        End If
                    End If

                    ' The grouped result comes back with one row per sector, ward, locatedAt and
                    ' location-name combination.
                    Return GetData(ssql.ToString, "", Nothing, "TCDataSource")

                ' Case 4 is case 3 without WardID, so a sector spanning several wards collapses
                ' into one row. For example, two wards with 5 and 7 sanctioned cases give a single
                ' row with SanactionCase 12.
                Case 4
                    'sector Summary
                    ssql.Append(" SELECT Sector, locatedAt,RL.LocationName as SectorName,  sum(SanactionCase) as SanactionCase, ").Append(" sum(TotalResi_NonResi) as TotalFSI, sum(FSIResidential) as ResidentialArea, ").Append(" sum(FSINonResidential) as NonResidentialArea, sum(ResiTenaments) as Tenements, ").Append(" sum(NonResiOffices) as Offices, sum(NonResiShops) as Shops , sum(NonResiUnits) as Basements , ").Append(" sum(PlinthArea) as PlinthArea , sum(OpenSpaceArea) as OpenSpaceArea, Sum(PlotArea) as PlotArea  FROM vw_GenRptSectorWise PROP , ").Append(" ").Append(msDataBaseName).Append("." & DBUser & "vw_RecordLocation RL  ").Append(" Where RL.LocationID = Sector ")
                    If UCase(sSector) <> "ALL" Then
                        If InStr(1, sSector, ",") > 0 Then
                            sSector = GetComma(sSector)
                            ssql.Append(" AND PROP.Sector in (").Append(sSector).Append(")")
                        Else
                            ssql.Append(" AND PROP.Sector  ='").Append(Replace(sSector, "'", "''")).Append("'")
                        End If
                    End If

                    If UCase(sWardNo) <> "ALL" Then
                        If InStr(1, sWardNo, ",") > 0 Then
                            sWardNo = GetComma(sWardNo)
                            ssql.Append(" AND PROP.WardID in (").Append(sWardNo).Append(")")
                        Else
                            ssql.Append(" AND PROP.WardID ='").Append(Replace(sWardNo, "'", "''")).Append("'")
                        End If
                    End If
                    If UCase(sVillage) <> "ALL" Then
                        If InStr(1, sVillage, ",") > 0 Then
                            sVillage = GetComma(sVillage)
                            ssql.Append(" AND PROP.SectorVillage in (").Append(sVillage).Append(")")
                        Else
                            ssql.Append(" AND PROP.SectorVillage ='").Append(Replace(sVillage, "'", "''")).Append("'")
                        End If
                    End If
                    ssql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "CCDate", " AND ", " BETWEEN "))
                    ' WardID is missing from both this GROUP BY and the select list above, which
                    ' is what merges the wards.
                    ssql.Append(" Group by locatedAt,Sector,RL.LocationName ")
                    If Len(Trim(psSortOnColumn)) = 0 Then
                        psSortOnColumn = " "
                    End If
                    If Len(Trim(psSortOnColumn)) > 0 Then
                        If SortBy = SortOrd.ASCENDING Then
                            ssql.Append(" order by " & Reports.SqlSortColumn(psSortOnColumn) & " ASC ")
                        Else
                            ssql.Append(" order by  " & Reports.SqlSortColumn(psSortOnColumn) & " DESC ")
                        End If
                    End If

                    Return GetData(ssql.ToString, "", Nothing, "TCDataSource")

                ' Case 6 joins the message table on DOCID = MSGID and keeps only messages whose
                ' type and subtype equal piMsgTypeID and piMsgSubTypeID. With the defaults, only
                ' messages of type 0 and subtype 0 match.
                Case 6

                    ' The location view and the sector-wise view are listed with a comma, while
                    ' Message is attached with INNER JOIN. The join therefore binds to PROP, and
                    ' the RL condition sits in the WHERE.
                    ssql.Append(" SELECT ProposalID, DOCID, CCno, CCDate, ApprovedDate, VPNo,CC_Pemit_Flag, CaseType, RevNo, InwardDate, Sector,RL.LocationName as SectorName, ").Append(" PlotNo,FinalPlotNo,HissaNo, CTSNo, TikaNo, GutNo, OwnerName,PahLName, ArchitectName, PlotArea, TotalResi_NonResi as FSI ").Append(" FROM ").Append(msDataBaseName).Append("." & DBUser & "vw_RecordLocation RL,vw_GenRptSectorWise PROP ").Append("INNER Join ").Append(msDataBaseName).Append("." & DBUser & "Message MSG ON PROP.DOCID = MSG.MSGID ").Append(" where RL.LocationID = Sector AND MsgTypID = ").Append(piMsgTypeID).Append(" AND MsgSubTypID = ").Append(piMsgSubTypeID)

                    If UCase(sCaseType) <> "ALL" Then
                        If InStr(1, sCaseType, ",") > 0 Then
                            sCaseType = GetComma(sCaseType)
                            ssql.Append(" AND PROP.CaseType  in (").Append(sCaseType).Append(")")
                        Else
                            ssql.Append(" AND PROP.CaseType ='").Append(Replace(sCaseType, "'", "''")).Append("'")
                        End If
                    End If

                    ' A single certificate number is a prefix match: "CC12" keeps CC12, CC120 and
                    ' CC12A through LIKE 'CC12%'. A comma list goes through GetComma into an IN
                    ' list instead.
                    If UCase(sCCNo) <> "ALL" Then
                        If InStr(1, sCCNo, ",") > 0 Then
                            sCCNo = GetComma(sCCNo)
                            ssql.Append(" AND PROP.CCNo in (").Append(sCCNo).Append(")")
                        Else
                            ssql.Append(" AND PROP.CCNo LIKE '").Append(Replace(sCCNo, "'", "''")).Append("%'")
                        End If
                    End If

                    ' piPlotArea 1 keeps PlotArea <= piPlotSize, 2 keeps PlotArea > piPlotSize,
                    ' and 0 or any other value adds nothing. With the default size of 1000, band 1
                    ' keeps 1000 and below, and band 2 keeps values such as 1000.5 and above.
                    If piPlotArea <> 0 Then
                        If piPlotArea = 1 Then
                            ssql.Append(" AND PlotArea <= ").Append(piPlotSize)

                        ElseIf piPlotArea = 2 Then
                            ssql.Append(" AND PlotArea > ").Append(piPlotSize)
                        End If
                    End If


                    ' A certificate date other than the sentinel adds a same-day match on CCDate.
                    ' The text is written per provider because date handling differs between them.
                    If pdtCCData <> #1/1/1900# Then

                        Dim sDataSourceType As String = UCase(clsDataAccessFunctions.GetDataSourceType)

                        If sDataSourceType = "ORACLE" Then
                            ' The date is formatted with the invariant culture, so the MM-dd-yyyy
                            ' text is the same whatever culture the application runs under.
                            ssql.Append(" AND TO_CHAR(PROP.CCDate,'MM-dd-yyyy') = TO_Date('" & pdtCCData.ToString("MM-dd-yyyy", System.Globalization.CultureInfo.InvariantCulture) & "' ,'MM-dd-yyyy')")
                        Else
                            ' Both sides are converted to varchar(11). In SQL Server's default
                            ' style this keeps the month, day and year and drops the time, so any
                            ' CCDate on that calendar day matches.
                            ssql.Append(" AND Convert(varchar(11), PROP.CCDate) = Convert(varchar(11), Convert(DateTime,'" & Reports.SqlDateText(pdtCCData) & "'))")

                        End If
                    End If
                    ' Proposal type, project, sector, ward and village repeat the shared filter
                    ' rule. For this case they are appended after the certificate-date test, all
                    ' joined with AND.
                    If UCase(sPropTyp) <> "ALL" Then
                        If InStr(1, sPropTyp, ",") > 0 Then
                            sPropTyp = GetComma(sPropTyp)
                            ssql.Append(" AND PROP.ProposalType  in (").Append(sPropTyp).Append(")")
                        Else
                            ssql.Append(" AND PROP.ProposalType ='").Append(Replace(sPropTyp, "'", "''")).Append("'")
                        End If
                    End If
                    If UCase(sProposedProject) <> "ALL" And Len(Trim(sProposedProject)) <> 0 Then
                        If InStr(1, sProposedProject, ",") > 0 Then
                            sProposedProject = GetComma(sProposedProject)
                            ssql.Append(" AND PROP.ProposedProject in (").Append(sProposedProject).Append(")")
                        Else
                            ssql.Append(" AND PROP.ProposedProject ='").Append(Replace(sProposedProject, "'", "''")).Append("'")
                        End If
                    End If
                    If UCase(sSector) <> "ALL" Then
                        If InStr(1, sSector, ",") > 0 Then
                            sSector = GetComma(sSector)
                            ssql.Append(" AND PROP.Sector in (").Append(sSector).Append(")")
                        Else
                            ssql.Append(" AND PROP.Sector  ='").Append(Replace(sSector, "'", "''")).Append("'")
                        End If
                    End If
                    If UCase(sWardNo) <> "ALL" Then
                        If InStr(1, sWardNo, ",") > 0 Then
                            sWardNo = GetComma(sWardNo)
                            ssql.Append(" AND PROP.WardID in (").Append(sWardNo).Append(")")
                        Else
                            ssql.Append(" AND PROP.WardID ='").Append(Replace(sWardNo, "'", "''")).Append("'")
                        End If
                    End If
                    If UCase(sVillage) <> "ALL" Then
                        If InStr(1, sVillage, ",") > 0 Then
                            sVillage = GetComma(sVillage)
                            ssql.Append(" AND PROP.SectorVillage in (").Append(sVillage).Append(")")
                        Else
                            ssql.Append(" AND PROP.SectorVillage ='").Append(Replace(sVillage, "'", "''")).Append("'")
                        End If
                    End If
                    ' Case 6 applies the range to ApprovedDate, whereas cases 2 to 4 use CCDate.
                    ' The same from and to pair therefore selects different rows depending on
                    ' iReportID.
                    ssql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovedDate", " AND ", " BETWEEN "))

                    Return GetData(ssql.ToString, "", Nothing, "TCDataSource")
            End Select


        Catch ex As Exception
            ' If an error occurs.
            ' Log the error and stop execution.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetSanctionReport", ex.Message)
        End Try

    End Function
    '***********************************************************
    'Name:  GetSanctionReport_TORDAVEX              
    'Purpose: Report of Sanction Only                  
    'Tables used: BPTMC_TemplateChallan, BPPMC_TemplateProposals, RData$Location
    '***********************************************************
    Public Function GetSanctionReport_TORDAVEX(Optional ByVal sCaseType As String = "ALL", Optional ByVal sCCNo As String = "ALL", Optional ByVal pdtCCData As Date = #1/1/1900#, Optional ByVal sPropTyp As String = "ALL", Optional ByVal sProposedProject As String = "ALL", Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal sSector As String = "ALL", Optional ByVal iReportID As Integer = 2, Optional ByVal miLapseDays As Integer = 1095, Optional ByVal sWardNo As String = "ALL", Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING, Optional ByVal piMsgTypeID As Integer = 0, Optional ByVal piMsgSubTypeID As Integer = 0, Optional ByVal sVillage As String = "ALL", Optional ByVal piPlotArea As Double = 0, Optional ByVal piPlotSize As Double = 1000) As DataSet

        ' Variant of GetSanctionReport with the same parameters but only ids 2, 3 and 6. Id 4, or
        ' any other id, falls through and returns Nothing. Case 2 is identical to the base report.
        ' Case 3 omits the PlotArea total. Case 6 also joins the annexure table and measures its
        ' plot-size band against proposal floor area instead of PlotArea.
        Dim ssql As New StringBuilder

        Try
            ' Normalization runs before the Select for the same reason as in the base report:
            ' every case uses the range.
            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = #1/1/1900#
            End If
            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now
            End If
            If pdtToDate = #1/1/1900# Then
                pdtToDate = CDate(Now)
            End If

            Select Case iReportID
                Case 2
                    'Commencement Certificate: Lapsed Proposal

                    ssql.Append(" SELECT VPNo, PlotNo, FinalPlotNo, HissaNo, CTSNo, TikaNo, CaseType, RevNo, GutNo, ArchitectName, Sector, ")
                    ' ExtendedUpTo and the lapse threshold behave exactly as in the base report.
                    ' With miLapseDays 30, certificates older than 31 days qualify and show CCDate
                    ' + 30.
                    ssql.Append(" CCDate, RL.LocationName as LocationName ,  DATEADD(day, " & miLapseDays & " , CCDate)  as ExtendedUpTo FROM vw_GenRptSectorWise PROP , ").Append(msDataBaseName).Append("." & DBUser & "vw_RecordLocation RL where RL.LocationID = Sector ")
                    Dim miDays As Integer = miLapseDays + 1
                    ssql.Append(" AND PROP.no_of_daysccdate > ").Append(miDays)
                    ssql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "CCDate", " AND ", " BETWEEN "))
                    If Len(Trim(psSortOnColumn)) = 0 Then
                        psSortOnColumn = " "
                    End If
                    If Len(Trim(psSortOnColumn)) > 0 Then
                        If SortBy = SortOrd.ASCENDING Then
                            ssql.Append(" order by " & Reports.SqlSortColumn(psSortOnColumn) & " ASC ")
                        Else
                            ssql.Append(" order by  " & Reports.SqlSortColumn(psSortOnColumn) & " DESC ")
                        End If
                    End If
                    Return GetData(ssql.ToString, "", Nothing, "TCDataSource")

                ' Case 3 here returns the same sums as the base report's case 3 except PlotArea. A
                ' report bound to a PlotArea column finds no such column in this result.
                Case 3
                    'Sector wise Summary
                    ssql.Append(" SELECT Sector, WardID, locatedAt,RL.LocationName as SectorName,  sum(SanactionCase) as SanactionCase, ").Append(" sum(TotalResi_NonResi) as TotalFSI, sum(FSIResidential) as ResidentialArea, ").Append(" sum(FSINonResidential) as NonResidentialArea, sum(ResiTenaments) as Tenements, ").Append(" sum(NonResiOffices) as Offices, sum(NonResiShops) as Shops , sum(NonResiUnits) as Basements , ").Append(" sum(PlinthArea) as PlinthArea , sum(OpenSpaceArea) as OpenSpaceArea FROM vw_GenRptSectorWise PROP , ").Append(" ").Append(msDataBaseName).Append("." & DBUser & "vw_RecordLocation RL  ").Append(" Where RL.LocationID = Sector ")
                    If UCase(sSector) <> "ALL" Then
                        If InStr(1, sSector, ",") > 0 Then
                            sSector = GetComma(sSector)
                            ssql.Append(" AND PROP.Sector in (").Append(sSector).Append(")")
                        Else
                            ssql.Append(" AND PROP.Sector  ='").Append(Replace(sSector, "'", "''")).Append("'")
                        End If
                    End If

                    If UCase(sWardNo) <> "ALL" Then
                        If InStr(1, sWardNo, ",") > 0 Then
                            sWardNo = GetComma(sWardNo)
                            ssql.Append(" AND PROP.WardID in (").Append(sWardNo).Append(")")
                        Else
                            ssql.Append(" AND PROP.WardID ='").Append(Replace(sWardNo, "'", "''")).Append("'")
                        End If
                    End If
                    If UCase(sVillage) <> "ALL" Then
                        If InStr(1, sVillage, ",") > 0 Then
                            sVillage = GetComma(sVillage)
                            ssql.Append(" AND PROP.SectorVillage in (").Append(sVillage).Append(")")
                        Else
                            ssql.Append(" AND PROP.SectorVillage ='").Append(Replace(sVillage, "'", "''")).Append("'")
                        End If
                    End If

                    ssql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "CCDate", " AND ", " BETWEEN "))
                    ' The GROUP BY matches the non-aggregated columns of this select, and the
                    ' range has already been appended before it.
                    ssql.Append(" Group by locatedAt,WardID, Sector,RL.LocationName ")
                    If Len(Trim(psSortOnColumn)) = 0 Then
                        psSortOnColumn = " "
                    End If
                    If Len(Trim(psSortOnColumn)) > 0 Then
                        If SortBy = SortOrd.ASCENDING Then
                            ssql.Append(" order by " & Reports.SqlSortColumn(psSortOnColumn) & " ASC ")
                        Else
                            ssql.Append(" order by  " & Reports.SqlSortColumn(psSortOnColumn) & " DESC ")
                        End If
                    End If

                    Return GetData(ssql.ToString, "", Nothing, "TCDataSource")

                Case 6

                    ' The extra INNER JOIN to BP_Proposal_AnnexureA2 drops proposals that have no
                    ' annexure row and adds ProposalType to the output. ProposalID is qualified
                    ' with PROP because more than one joined source has a column of that name.
                    ssql.Append(" SELECT PROP.ProposalID as ProposalID, DOCID, CCno, CCDate, ApprovedDate, VPNo,CC_Pemit_Flag, CaseType, RevNo, InwardDate, Sector,RL.LocationName as SectorName, ").Append(" PlotNo,FinalPlotNo,HissaNo, CTSNo, TikaNo, GutNo, OwnerName,PahLName, ArchitectName, PlotArea, TotalResi_NonResi as FSI,ProposalType ").Append(" FROM ").Append(msDataBaseName).Append("." & DBUser & "vw_RecordLocation RL,vw_GenRptSectorWise PROP ").Append("INNER Join ").Append(msDataBaseName).Append("." & DBUser & "BP_Proposal_AnnexureA2 PROPA2 ON PROP.ProposalID = PROPA2.ProposalID ").Append("INNER Join ").Append(msDataBaseName).Append("." & DBUser & "Message MSG ON PROP.DOCID = MSG.MSGID ").Append(" where RL.LocationID = Sector AND MsgTypID = ").Append(piMsgTypeID).Append(" AND MsgSubTypID = ").Append(piMsgSubTypeID)

                    If UCase(sCaseType) <> "ALL" Then
                        If InStr(1, sCaseType, ",") > 0 Then
                            sCaseType = GetComma(sCaseType)
                            ssql.Append(" AND PROP.CaseType  in (").Append(sCaseType).Append(")")
                        Else
                            ssql.Append(" AND PROP.CaseType ='").Append(Replace(sCaseType, "'", "''")).Append("'")
                        End If
                    End If

                    ' The certificate-number rule matches the base report: a single value is a
                    ' prefix LIKE, a list is an IN.
                    If UCase(sCCNo) <> "ALL" Then
                        If InStr(1, sCCNo, ",") > 0 Then
                            sCCNo = GetComma(sCCNo)
                            ssql.Append(" AND PROP.CCNo in (").Append(sCCNo).Append(")")
                        Else
                            ssql.Append(" AND PROP.CCNo LIKE '").Append(Replace(sCCNo, "'", "''")).Append("%'")
                        End If
                    End If


                    ' Same banding as the base report but measured against
                    ' PROPA2.ProposalFloorArea. Band 2 with size 1000 keeps proposals whose floor
                    ' area exceeds 1000, whatever their plot area.
                    If piPlotArea <> 0 Then
                        If piPlotArea = 1 Then
                            ssql.Append(" AND PROPA2.ProposalFloorArea <= ").Append(piPlotSize)

                        ElseIf piPlotArea = 2 Then
                            ssql.Append(" AND PROPA2.ProposalFloorArea > ").Append(piPlotSize)
                        End If
                    End If

                    ' Same-day certificate match written per provider, as in the base report.
                    If pdtCCData <> #1/1/1900# Then

                        Dim sDataSourceType As String = UCase(clsDataAccessFunctions.GetDataSourceType)

                        If sDataSourceType = "ORACLE" Then
                            ssql.Append(" AND TO_CHAR(PROP.CCDate,'MM-dd-yyyy') = TO_Date('" & pdtCCData.ToString("MM-dd-yyyy", System.Globalization.CultureInfo.InvariantCulture) & "' ,'MM-dd-yyyy')")
                        Else
                            ssql.Append(" AND Convert(varchar(11), PROP.CCDate) = Convert(varchar(11), Convert(DateTime,'" & Reports.SqlDateText(pdtCCData) & "'))")

                        End If
                    End If
                    If UCase(sPropTyp) <> "ALL" Then
                        If InStr(1, sPropTyp, ",") > 0 Then
                            sPropTyp = GetComma(sPropTyp)
                            ssql.Append(" AND PROP.ProposalType  in (").Append(sPropTyp).Append(")")
                        Else
                            ssql.Append(" AND PROP.ProposalType ='").Append(Replace(sPropTyp, "'", "''")).Append("'")
                        End If
                    End If
                    If UCase(sProposedProject) <> "ALL" And Len(Trim(sProposedProject)) <> 0 Then
                        If InStr(1, sProposedProject, ",") > 0 Then
                            sProposedProject = GetComma(sProposedProject)
                            ssql.Append(" AND PROP.ProposedProject in (").Append(sProposedProject).Append(")")
                        Else
                            ssql.Append(" AND PROP.ProposedProject ='").Append(Replace(sProposedProject, "'", "''")).Append("'")
                        End If
                    End If
                    If UCase(sSector) <> "ALL" Then
                        If InStr(1, sSector, ",") > 0 Then
                            sSector = GetComma(sSector)
                            ssql.Append(" AND PROP.Sector in (").Append(sSector).Append(")")
                        Else
                            ssql.Append(" AND PROP.Sector  ='").Append(Replace(sSector, "'", "''")).Append("'")
                        End If
                    End If
                    If UCase(sWardNo) <> "ALL" Then
                        If InStr(1, sWardNo, ",") > 0 Then
                            sWardNo = GetComma(sWardNo)
                            ssql.Append(" AND PROP.WardID in (").Append(sWardNo).Append(")")
                        Else
                            ssql.Append(" AND PROP.WardID ='").Append(Replace(sWardNo, "'", "''")).Append("'")
                        End If
                    End If
                    If UCase(sVillage) <> "ALL" Then
                        If InStr(1, sVillage, ",") > 0 Then
                            sVillage = GetComma(sVillage)
                            ssql.Append(" AND PROP.SectorVillage in (").Append(sVillage).Append(")")
                        Else
                            ssql.Append(" AND PROP.SectorVillage ='").Append(Replace(sVillage, "'", "''")).Append("'")
                        End If
                    End If
                    ' The range is tested on ApprovedDate, like case 6 of the base report.
                    ssql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovedDate", " AND ", " BETWEEN "))

                    Return GetData(ssql.ToString, "", Nothing, "TCDataSource")
            End Select


        Catch ex As Exception
            ' If an error occurs.
            ' Log the error and stop execution.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetSanctionReport", ex.Message)
        End Try

    End Function
    '***********************************************************
    'Name:  GetSummaryReport              
    'Purpose: Report of Summary by Year. Month                 
    'Tables used:  vw_GenSummaryReport
    '***********************************************************
    Public Function GetSummaryReport(Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psSortOnColumn As String = " InwardYearInt ", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING) As DataSet
        ' Monthly intake summary. It sums the status counters of vw_GenSummaryReport per MonthYear
        ' and InwardYearInt for proposals whose InwardDate lies in the range. No ORDER BY is
        ' appended, so group order is left to the database.
        Dim ssql As New StringBuilder

        Try
            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = #1/1/1900#
            End If
            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now
            End If
            If pdtToDate = #1/1/1900# Then
                pdtToDate = CDate(Now)
            End If

            ' TotalNotApproved is returned under the alias TotalNoApproved, so a consumer must
            ' bind to that spelling.
            ssql.Append(" SELECT  InwardYearInt , MonthYear, sum(TotalInward) AS TotalInward , ").Append( _
                        " sum(TotalSanctioned) AS TotalSanctioned, sum(TotalInProcess) as TotalInProcess , ").Append( _
                        " sum(TotalApproved) as TotalApproved, sum(TotalNotApproved) as TotalNoApproved  ").Append(" FROM vw_GenSummaryReport where 1=1 ")

            ' The range is tested on InwardDate and must precede the GROUP BY that follows.
            ssql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))
            ssql.Append(" GROUP BY MonthYear , InwardYearInt ")
            Return GetData(ssql.ToString, "", Nothing, "TCDataSource")

        Catch ex As Exception
            ' If an error occurs.
            ' Log the error and stop execution.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetSummaryReport", ex.Message)
        End Try

    End Function
    '***********************************************************
    'Name:   GetAreaWiseSummaryReport              
    'Purpose: Report of Area wise Summary by Year. Month of     
    'Tables used:  vw_GenSummaryReport, RData$Location
    '***********************************************************
    Public Function GetAreaWiseSummaryReport(Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psSortOnColumn As String = " InwardYearInt ", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING) As DataSet
        ' Same counters as the monthly summary, but grouped per Ward and year instead of per
        ' month. A ward with 3 intakes in one month and 4 in another shows one row with
        ' TotalInward 7 for that year.
        Dim ssql As New StringBuilder

        Try
            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = #1/1/1900#
            End If
            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now
            End If
            If pdtToDate = #1/1/1900# Then
                pdtToDate = CDate(Now)
            End If

            ssql.Append(" SELECT  InwardYearInt, Ward, sum(TotalInward) AS TotalInward , ").Append( _
                        " sum(TotalSanctioned) AS TotalSanctioned, sum(TotalInProcess) as TotalInProcess , ").Append( _
                        " sum(TotalApproved) as TotalApproved, sum(TotalNotApproved) as TotalNoApproved  ").Append(" FROM vw_GenSummaryReport where 1=1 ")

            ' The InwardDate range is appended before grouping, as in the monthly summary.
            ssql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))
            ssql.Append(" GROUP BY Ward, InwardYearInt ")
            Return GetData(ssql.ToString, "", Nothing, "TCDataSource")

        Catch ex As Exception
            ' If an error occurs.
            ' Log the error and stop execution.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetAreaWiseSummaryReport", ex.Message)
        End Try

    End Function
    '***********************************************************
    'Name:   GetWeeklyReport              
    'Purpose: Report of Weekly Report of         
    'Tables used: vw_GenSummaryReport, RData$Location
    '***********************************************************
    Public Function GetWeeklyReport(Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psSortOnColumn As String = " InwardYearInt ", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING) As DataSet
        ' Per-ward and per-area counts of intake, processing, rejection, scrutiny, approval,
        ' resubmission and format status from VW_WEEKLYREPORT over the InwardDate range.
        Dim ssql As New StringBuilder
        Try
            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = #1/1/1900#
            End If
            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now
            End If
            If pdtToDate = #1/1/1900# Then
                pdtToDate = CDate(Now)
            End If

            ' Each SUM totals one status counter of the view, so a row's columns are totals over
            ' every proposal in that ward and area code.
            ssql.Append(" SELECT  WARDID, AREACODE, sum(TotalInward) AS TotalInward , ").Append( _
                        " sum(TotalInProcess) as TotalInProcess , ").Append( _
                        " sum(TotalRejected) as TotalRejected , ").Append( _
                        " sum(Totalscrutinized) as Totalscrutinized , ").Append( _
                        " sum(TotalApproved) as TotalApproved , ").Append( _
                        " sum(TotalResubmit) as TotalResubmit , ").Append( _
                        " sum(TotalNotinformat) as TotalNotinformat ").Append( _
                        " FROM VW_WEEKLYREPORT where 1=1 ")

            ssql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))
            ' GROUP BY and ORDER BY are appended together, so anything else must be added before
            ' this text. Rows come back ordered by area code.
            ssql.Append(" GROUP BY WARDID, AREACODE ORDER BY AREACODE ")
            Return GetData(ssql.ToString, "", Nothing, "TCDataSource")

        Catch ex As Exception
            ' If an error occurs.
            ' Log the error and stop execution.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetWeeklyReport", ex.Message)
        End Try

    End Function
    '***********************************************************
    'Name:   GetResubmitReport              
    'Purpose: Report of Re-Submitted Report of         
    'Tables used: vw_GenSummaryReport, RData$Location
    '***********************************************************
    Public Function GetResubmitReport(Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psSortOnColumn As String = " InwardYearInt ", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING) As DataSet
        ' Same shape and column names as the weekly report, read from VW_ResubmissionReport. A
        ' consumer can bind both results with one layout.
        Dim ssql As New StringBuilder
        Try
            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = #1/1/1900#
            End If
            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now
            End If
            If pdtToDate = #1/1/1900# Then
                pdtToDate = CDate(Now)
            End If

            ' The column list is identical to the weekly report's, so both results carry the same
            ' seven totals per ward and area code.
            ssql.Append(" SELECT  WARDID, AREACODE, sum(TotalInward) AS TotalInward , ").Append( _
                        " sum(TotalInProcess) as TotalInProcess , ").Append( _
                        " sum(TotalRejected) as TotalRejected , ").Append( _
                        " sum(Totalscrutinized) as Totalscrutinized , ").Append( _
                        " sum(TotalApproved) as TotalApproved , ").Append( _
                        " sum(TotalResubmit) as TotalResubmit , ").Append( _
                        " sum(TotalNotinformat) as TotalNotinformat ").Append( _
                        " FROM VW_ResubmissionReport where 1=1 ")

            ssql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))
            ' Grouping and ordering match the weekly report. The catch below logs under the weekly
            ' report's method name.
            ssql.Append(" GROUP BY WARDID, AREACODE ORDER BY AREACODE ")
            Return GetData(ssql.ToString, "", Nothing, "TCDataSource")

        Catch ex As Exception
            ' If an error occurs.
            ' Log the error and stop execution.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetWeeklyReport", ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Monthly revenue totals for budget heads 1 to 5 from vw_RevenueSummaryReport, filtered by
    ''' verification date. ISNULL around each SUM turns a month with no amount for a head into 0
    ''' instead of NULL. Grouping by both MonthYear and MonthYearInt and ordering by the integer
    ''' keeps the months chronological, which the text label alone would not (APR would sort before
    ''' JAN).
    ''' </summary>
    Public Function GetRevenueBudgetSummary(Optional ByVal sCaseType As String = "ALL", Optional ByVal sPropTyp As String = "ALL", Optional ByVal sProposedProject As String = "ALL", Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal sSector As String = "ALL", Optional ByVal sWardNo As String = "ALL", Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING) As DataSet
        Dim ssql As New StringBuilder
        Try
            ' Only ID1 to ID5 are selected here. Other heads are available through GetRevenue,
            ' which builds its column list from the caller's choice.
            ssql.Append(" Select MonthYear,MonthYearInt,").Append( _
                        " isnull(sum(ID1),0) as ID1, isnull(sum(ID2),0) as ID2,  isnull(sum(ID3),0) as ID3," _
                        ).Append("isnull(sum(ID4),0) as ID4 ,isnull(sum(ID5),0) as ID5 ")
            ' Only rows whose ReceiptGenerated is not 'N' are counted, and every following filter
            ' starts with AND after this condition.
            ssql.Append(" FROM vw_RevenueSummaryReport Prop where  Prop.ReceiptGenerated <> 'N' ")
            'PROPOSAL TYPE
            If UCase(sCaseType) <> "ALL" Then
                If InStr(1, sCaseType, ",") > 0 Then
                    sCaseType = GetComma(sCaseType)
                    ssql.Append(" AND PROP.CaseType  in (").Append(sCaseType).Append(")")
                Else
                    ssql.Append(" AND PROP.CaseType ='").Append(Replace(sCaseType, "'", "''")).Append("'")
                End If
            End If
            If UCase(sPropTyp) <> "ALL" Then
                If InStr(1, sPropTyp, ",") > 0 Then
                    sPropTyp = GetComma(sPropTyp)
                    ssql.Append(" AND PROP.ProposalType  in (").Append(sPropTyp).Append(")")
                Else
                    ssql.Append(" AND PROP.ProposalType ='").Append(Replace(sPropTyp, "'", "''")).Append("'")
                End If
            End If
            ' As elsewhere, an empty or blank project value is treated the same as "ALL".
            If UCase(sProposedProject) <> "ALL" And Len(Trim(sProposedProject)) <> 0 Then
                If InStr(1, sProposedProject, ",") > 0 Then
                    sProposedProject = GetComma(sProposedProject)
                    ssql.Append(" AND PROP.ProposedProject in (").Append(sProposedProject).Append(")")
                Else
                    ssql.Append(" AND PROP.ProposedProject ='").Append(Replace(sProposedProject, "'", "''")).Append("'")
                End If
            End If
            If UCase(sSector) <> "ALL" Then
                If InStr(1, sSector, ",") > 0 Then
                    sSector = GetComma(sSector)
                    ssql.Append(" AND PROP.Sector in (").Append(sSector).Append(")")
                Else
                    ssql.Append(" AND PROP.Sector  ='").Append(Replace(sSector, "'", "''")).Append("'")
                End If
            End If
            If UCase(sWardNo) <> "ALL" Then
                If InStr(1, sWardNo, ",") > 0 Then
                    sWardNo = GetComma(sWardNo)
                    ssql.Append(" AND PROP.WardID in (").Append(sWardNo).Append(")")
                Else
                    ssql.Append(" AND PROP.WardID ='").Append(Replace(sWardNo, "'", "''")).Append("'")
                End If
            End If
            ' Dates are normalized after the list filters but before the range is appended. Only
            ' their position relative to the range matters.
            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = #1/1/1900#
            End If
            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now
            End If
            If pdtToDate = #1/1/1900# Then
                pdtToDate = CDate(Now)
            End If
            ' The range is tested on VerificationDate, the same date the month columns are built
            ' from, so every returned month lies inside the range.
            ssql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "VerificationDate", " AND ", " BETWEEN "))
            ' MonthYear sits in the GROUP BY beside MonthYearInt only so it can be selected. The
            ' ORDER BY uses the integer.
            ssql.Append(" Group By MonthYear, MonthYearInt ").Append(" Order by MonthYearInt")

            Return GetData(ssql.ToString, "", Nothing, "TCDataSource")

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetRevenueBudgetSummary", ex.Message)
        Finally
            ssql = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Monthly revenue with a caller-chosen set of budget-head columns read from vw_RevenueReport.
    ''' psbudgethead is a comma list of head numbers. Each number from 1 to 62 adds one summed
    ''' column, other numbers are skipped, and "NA" adds none. The list filters, the
    ''' VerificationDate range and the month grouping then follow the same order as in
    ''' GetRevenueBudgetSummary.
    ''' </summary>
    Public Function GetRevenue(Optional ByVal sCaseType As String = "ALL", Optional ByVal sPropTyp As String = "ALL", Optional ByVal sProposedProject As String = "ALL", Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal sSector As String = "ALL", Optional ByVal psbudgethead As String = "NA", Optional ByVal sWardNo As String = "ALL", Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING) As DataSet

        Dim ssql As New StringBuilder

        Try

            ' The trailing space after the comma matters: if no column is added, the trim below
            ' removes both and leaves "MonthYearInt".
            ssql.Append(" Select MonthYear,MonthYearInt, ")
            ' "NA" is compared case-sensitively, so only that exact text skips the loop.
            If psbudgethead <> "NA" Then
                ' Split returns a String array held in an Object. UBound gives its last index, so
                ' "1,4,9" loops i from 0 to 2.
                Dim ar As Object = Split(psbudgethead, ",")
                For i As Integer = 0 To UBound(ar)
                    ' Each token is a String compared with Integer cases, so it is converted to a
                    ' number for the test. A non-numeric token raises a conversion error, which
                    ' the catch logs before the function returns Nothing.
                    Select Case CStr(ar(i))
                        Case 1
                            ' Each case appends "isnull(sum(IDn),0) as IDn, " because
                            ' GetBudgetHeadName(n) returns "ID" & n. The separator left after the
                            ' last column is removed once the loop ends.
                            ssql.Append(" isnull(sum(ID1),0) as " & GetBudgetHeadName(1) & ", ")
                        Case 2
                            ssql.Append(" isnull(sum(ID2),0) as " & GetBudgetHeadName(2) & ", ")
                        Case 3
                            ssql.Append(" isnull(sum(ID3),0) as " & GetBudgetHeadName(3) & ", ")
                        Case 4
                            ssql.Append(" isnull(sum(ID4),0) as " & GetBudgetHeadName(4) & ", ")
                        Case 5
                            ssql.Append(" isnull(sum(ID5),0) as " & GetBudgetHeadName(5) & ", ")
                        Case 6
                            ssql.Append(" isnull(sum(ID6),0) as " & GetBudgetHeadName(6) & ", ")
                        Case 7
                            ssql.Append(" isnull(sum(ID7),0) as " & GetBudgetHeadName(7) & ", ")
                        Case 8
                            ssql.Append(" isnull(sum(ID8),0) as " & GetBudgetHeadName(8) & ", ")
                        Case 9
                            ssql.Append(" isnull(sum(ID9),0) as " & GetBudgetHeadName(9) & ", ")
                        Case 10
                            ssql.Append(" isnull(sum(ID10),0) as " & GetBudgetHeadName(10) & ", ")
                        Case 11
                            ssql.Append(" isnull(sum(ID11),0) as " & GetBudgetHeadName(11) & ", ")
                        Case 12
                            ssql.Append(" isnull(sum(ID12),0) as " & GetBudgetHeadName(12) & ", ")
                        Case 13
                            ssql.Append(" isnull(sum(ID13),0) as " & GetBudgetHeadName(13) & ", ")
                        Case 14
                            ssql.Append(" isnull(sum(ID14),0) as " & GetBudgetHeadName(14) & ", ")
                        Case 15
                            ssql.Append(" isnull(sum(ID15),0) as " & GetBudgetHeadName(15) & ", ")

                        Case 16
                            ssql.Append(" isnull(sum(ID16),0) as " & GetBudgetHeadName(16) & ", ")
                        Case 17
                            ssql.Append(" isnull(sum(ID17),0) as " & GetBudgetHeadName(17) & ", ")
                        Case 18
                            ssql.Append(" isnull(sum(ID18),0) as " & GetBudgetHeadName(18) & ", ")
                        Case 19
                            ssql.Append(" isnull(sum(ID19),0) as " & GetBudgetHeadName(19) & ", ")
                        Case 20
                            ssql.Append(" isnull(sum(ID20),0) as " & GetBudgetHeadName(20) & ", ")
                        Case 21
                            ssql.Append(" isnull(sum(ID21),0) as " & GetBudgetHeadName(21) & ", ")
                        Case 22
                            ssql.Append(" isnull(sum(ID22),0) as " & GetBudgetHeadName(22) & ", ")
                        Case 23
                            ssql.Append(" isnull(sum(ID23),0) as " & GetBudgetHeadName(23) & ", ")
                        Case 24
                            ssql.Append(" isnull(sum(ID24),0) as " & GetBudgetHeadName(24) & ", ")


                        Case 25
                            ssql.Append(" isnull(sum(ID25),0) as " & GetBudgetHeadName(25) & ", ")
                        Case 26
                            ssql.Append(" isnull(sum(ID26),0) as " & GetBudgetHeadName(26) & ", ")
                        Case 27
                            ssql.Append(" isnull(sum(ID27),0) as " & GetBudgetHeadName(27) & ", ")
                        Case 28
                            ssql.Append(" isnull(sum(ID28),0) as " & GetBudgetHeadName(28) & ", ")
                        Case 29
                            ssql.Append(" isnull(sum(ID29),0) as " & GetBudgetHeadName(29) & ", ")
                        Case 30
                            ssql.Append(" isnull(sum(ID30),0) as " & GetBudgetHeadName(30) & ", ")
                        Case 31
                            ssql.Append(" isnull(sum(ID31),0) as " & GetBudgetHeadName(31) & ", ")
                        Case 32
                            ssql.Append(" isnull(sum(ID32),0) as " & GetBudgetHeadName(32) & ", ")
                        Case 33
                            ssql.Append(" isnull(sum(ID33),0) as " & GetBudgetHeadName(33) & ", ")
                        Case 34
                            ssql.Append(" isnull(sum(ID34),0) as " & GetBudgetHeadName(34) & ", ")
                        Case 35
                            ssql.Append(" isnull(sum(ID35),0) as " & GetBudgetHeadName(35) & ", ")
                        Case 36
                            ssql.Append(" isnull(sum(ID36),0) as " & GetBudgetHeadName(36) & ", ")
                        Case 37
                            ssql.Append(" isnull(sum(ID37),0) as " & GetBudgetHeadName(37) & ", ")
                        Case 38
                            ssql.Append(" isnull(sum(ID38),0) as " & GetBudgetHeadName(38) & ", ")
                        Case 39
                            ssql.Append(" isnull(sum(ID39),0) as " & GetBudgetHeadName(39) & ", ")
                        Case 40
                            ssql.Append(" isnull(sum(ID40),0) as " & GetBudgetHeadName(40) & ", ")


                        Case 41
                            ssql.Append(" isnull(sum(ID41),0) as " & GetBudgetHeadName(41) & ", ")
                        Case 42
                            ssql.Append(" isnull(sum(ID42),0) as " & GetBudgetHeadName(42) & ", ")
                        Case 43
                            ssql.Append(" isnull(sum(ID43),0) as " & GetBudgetHeadName(43) & ", ")
                        Case 44
                            ssql.Append(" isnull(sum(ID44),0) as " & GetBudgetHeadName(44) & ", ")
                        Case 45
                            ssql.Append(" isnull(sum(ID45),0) as " & GetBudgetHeadName(45) & ", ")

                        Case 46
                            ssql.Append(" isnull(sum(ID46),0) as " & GetBudgetHeadName(46) & ", ")
                        Case 47
                            ssql.Append(" isnull(sum(ID47),0) as " & GetBudgetHeadName(47) & ", ")
                        Case 48
                            ssql.Append(" isnull(sum(ID48),0) as " & GetBudgetHeadName(48) & ", ")
                        Case 49
                            ssql.Append(" isnull(sum(ID49),0) as " & GetBudgetHeadName(49) & ", ")
                        Case 50
                            ssql.Append(" isnull(sum(ID50),0) as " & GetBudgetHeadName(50) & ", ")

                        Case 51
                            ssql.Append(" isnull(sum(ID51),0) as " & GetBudgetHeadName(51) & ", ")
                        Case 52
                            ssql.Append(" isnull(sum(ID52),0) as " & GetBudgetHeadName(52) & ", ")
                        Case 53
                            ssql.Append(" isnull(sum(ID53),0) as " & GetBudgetHeadName(53) & ", ")
                        Case 54
                            ssql.Append(" isnull(sum(ID54),0) as " & GetBudgetHeadName(54) & ", ")
                        Case 55
                            ssql.Append(" isnull(sum(ID55),0) as " & GetBudgetHeadName(55) & ", ")

                        Case 56
                            ssql.Append(" isnull(sum(ID56),0) as " & GetBudgetHeadName(56) & ", ")
                        Case 57
                            ssql.Append(" isnull(sum(ID57),0) as " & GetBudgetHeadName(57) & ", ")
                        Case 58
                            ssql.Append(" isnull(sum(ID58),0) as " & GetBudgetHeadName(58) & ", ")
                        Case 59
                            ssql.Append(" isnull(sum(ID59),0) as " & GetBudgetHeadName(59) & ", ")
                        Case 60
                            ssql.Append(" isnull(sum(ID60),0) as " & GetBudgetHeadName(60) & ", ")

                        Case 61
                            ssql.Append(" isnull(sum(ID61),0) as " & GetBudgetHeadName(61) & ", ")
                        Case 62
                            ssql.Append(" isnull(sum(ID62),0) as " & GetBudgetHeadName(62) & ", ")
                    End Select
                Next
            End If
            ' Trim drops the trailing space so the comma becomes the last character, and
            ' TrimEnd(",") removes it. "... as ID2, " becomes "... as ID2". With "NA" the text
            ' "Select MonthYear,MonthYearInt," becomes "Select MonthYear,MonthYearInt".
            Dim str As String = ssql.ToString().Trim()
            str = str.TrimEnd(",")
            ' A fresh builder is seeded with the trimmed text so the FROM clause and filters can
            ' keep being appended.
            ssql = New StringBuilder()
            ssql.Append(str)
            ' vw_RevenueReport is the view that CreateViewForRevenue at the end of this class
            ' redefines. There, ReceiptGenerated is ISNULL(ReceiptNo,'N'), so this condition keeps
            ' only challans with a reconciled receipt. The filters baked into that view when it
            ' was last altered also shape this result.
            ssql.Append(" FROM vw_RevenueReport Prop where  Prop.ReceiptGenerated <> 'N' ")
            'PROPOSAL TYPE
            If UCase(sCaseType) <> "ALL" Then
                If InStr(1, sCaseType, ",") > 0 Then
                    sCaseType = GetComma(sCaseType)
                    ssql.Append(" AND PROP.CaseType  in (").Append(sCaseType).Append(")")
                Else
                    ssql.Append(" AND PROP.CaseType ='").Append(Replace(sCaseType, "'", "''")).Append("'")
                End If
            End If
            If UCase(sPropTyp) <> "ALL" Then
                If InStr(1, sPropTyp, ",") > 0 Then
                    sPropTyp = GetComma(sPropTyp)
                    ssql.Append(" AND PROP.ProposalType  in (").Append(sPropTyp).Append(")")
                Else
                    ssql.Append(" AND PROP.ProposalType ='").Append(Replace(sPropTyp, "'", "''")).Append("'")
                End If
            End If
            If UCase(sProposedProject) <> "ALL" And Len(Trim(sProposedProject)) <> 0 Then
                If InStr(1, sProposedProject, ",") > 0 Then
                    sProposedProject = GetComma(sProposedProject)
                    ssql.Append(" AND PROP.ProposedProject in (").Append(sProposedProject).Append(")")
                Else
                    ssql.Append(" AND PROP.ProposedProject ='").Append(Replace(sProposedProject, "'", "''")).Append("'")
                End If
            End If
            If UCase(sSector) <> "ALL" Then
                If InStr(1, sSector, ",") > 0 Then
                    sSector = GetComma(sSector)
                    ssql.Append(" AND PROP.Sector in (").Append(sSector).Append(")")
                Else
                    ssql.Append(" AND PROP.Sector  ='").Append(Replace(sSector, "'", "''")).Append("'")
                End If
            End If
            If UCase(sWardNo) <> "ALL" Then
                If InStr(1, sWardNo, ",") > 0 Then
                    sWardNo = GetComma(sWardNo)
                    ssql.Append(" AND PROP.WardID in (").Append(sWardNo).Append(")")
                Else
                    ssql.Append(" AND PROP.WardID ='").Append(Replace(sWardNo, "'", "''")).Append("'")
                End If
            End If
            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = #1/1/1900#
            End If
            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now
            End If
            If pdtToDate = #1/1/1900# Then
                pdtToDate = CDate(Now)
            End If
            ' The VerificationDate range is appended after the list filters and before grouping.
            ssql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "VerificationDate", " AND ", " BETWEEN "))
            ' Ordering by MonthYearInt lists months chronologically, with one row per month that
            ' has at least one receipted challan in range.
            ssql.Append(" Group By MonthYear, MonthYearInt ").Append(" Order by MonthYearInt")

            Return GetData(ssql.ToString, "", Nothing, "TCDataSource")

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetRevenue", ex.Message)
        Finally
            ssql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Abstract revenue report whose budget-head columns are not passed in but read at run time. It
    ''' takes the BudgetCode values of BPTMC_BudgetMaster rows whose ParentID is 0 and keeps only
    ''' codes 1, 2, 3, 7, 12, 17 and 22 among them. Two round trips are made: one for the head list,
    ''' then one for the report from vw_AbstractReport.
    ''' </summary>
    Public Function GetAbstract(Optional ByVal sCaseType As String = "ALL", Optional ByVal sPropTyp As String = "ALL", Optional ByVal sProposedProject As String = "ALL", Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal sSector As String = "ALL", Optional ByVal sWardNo As String = "ALL", Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING) As DataSet
        Dim ssql As New StringBuilder

        Try

            ssql.Append(" Select MonthYear,MonthYearInt, ")
            Dim sQuery As String
            ' The head lookup ignores every caller filter. If it returns no rows, the select list
            ' is left with only MonthYear and MonthYearInt after trimming.
            sQuery = " SELECT BudgetCode From BPTMC_BudgetMaster where ParentID=0"
            Dim drBudgetHead As DataSet = GetData(sQuery.ToString, "", Nothing, "TCDataSource")
            For i As Integer = 0 To drBudgetHead.Tables(0).Rows.Count - 1
                ' The BudgetCode value is assigned to a String and compared with Integer cases, so
                ' it is converted to a number at the comparison. "7" matches Case 7.
                Dim s As String = drBudgetHead.Tables(0).Rows(i).Item("BudgetCode")
                ' Codes other than the seven listed are skipped. Rows with codes 1, 5 and 7
                ' produce the columns ID1 and ID7 only.
                Select Case s

                    Case 1
                        ssql.Append(" isnull(sum(ID1),0) as " & GetBudgetHeadName(1) & ", ")
                    Case 2
                        ssql.Append(" isnull(sum(ID2),0) as " & GetBudgetHeadName(2) & ", ")
                    Case 3
                        ssql.Append(" isnull(sum(ID3),0) as " & GetBudgetHeadName(3) & ", ")
                    Case 7
                        ssql.Append(" isnull(sum(ID7),0) as " & GetBudgetHeadName(7) & ", ")
                    Case 12
                        ssql.Append(" isnull(sum(ID12),0) as " & GetBudgetHeadName(12) & ", ")
                    Case 17
                        ssql.Append(" isnull(sum(ID17),0) as " & GetBudgetHeadName(17) & ", ")
                    Case 22
                        ssql.Append(" isnull(sum(ID22),0) as " & GetBudgetHeadName(22) & ", ")
                End Select
            Next
            ' The trailing separator is removed the same way as in GetRevenue before the FROM
            ' clause is added.
            Dim str As String = ssql.ToString().Trim()
            str = str.TrimEnd(",")
            ssql = New StringBuilder()
            ssql.Append(str)
            ' The receipt condition follows the same rule as the revenue reports: rows whose
            ' ReceiptGenerated is 'N' are excluded.
            ssql.Append(" FROM vw_AbstractReport Prop where  Prop.ReceiptGenerated <> 'N' ")
            'PROPOSAL TYPE
            If UCase(sCaseType) <> "ALL" Then
                If InStr(1, sCaseType, ",") > 0 Then
                    sCaseType = GetComma(sCaseType)
                    ssql.Append(" AND PROP.CaseType  in (").Append(sCaseType).Append(")")
                Else
                    ssql.Append(" AND PROP.CaseType ='").Append(Replace(sCaseType, "'", "''")).Append("'")
                End If
            End If
            If UCase(sPropTyp) <> "ALL" Then
                If InStr(1, sPropTyp, ",") > 0 Then
                    sPropTyp = GetComma(sPropTyp)
                    ssql.Append(" AND PROP.ProposalType  in (").Append(sPropTyp).Append(")")
                Else
                    ssql.Append(" AND PROP.ProposalType ='").Append(Replace(sPropTyp, "'", "''")).Append("'")
                End If
            End If
            If UCase(sProposedProject) <> "ALL" And Len(Trim(sProposedProject)) <> 0 Then
                If InStr(1, sProposedProject, ",") > 0 Then
                    sProposedProject = GetComma(sProposedProject)
                    ssql.Append(" AND PROP.ProposedProject in (").Append(sProposedProject).Append(")")
                Else
                    ssql.Append(" AND PROP.ProposedProject ='").Append(Replace(sProposedProject, "'", "''")).Append("'")
                End If
            End If
            If UCase(sSector) <> "ALL" Then
                If InStr(1, sSector, ",") > 0 Then
                    sSector = GetComma(sSector)
                    ssql.Append(" AND PROP.Sector in (").Append(sSector).Append(")")
                Else
                    ssql.Append(" AND PROP.Sector  ='").Append(Replace(sSector, "'", "''")).Append("'")
                End If
            End If
            If UCase(sWardNo) <> "ALL" Then
                If InStr(1, sWardNo, ",") > 0 Then
                    sWardNo = GetComma(sWardNo)
                    ssql.Append(" AND PROP.WardID in (").Append(sWardNo).Append(")")
                Else
                    ssql.Append(" AND PROP.WardID ='").Append(Replace(sWardNo, "'", "''")).Append("'")
                End If
            End If
            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = #1/1/1900#
            End If
            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now
            End If
            If pdtToDate = #1/1/1900# Then
                pdtToDate = CDate(Now)
            End If
            ' The range and month grouping match GetRevenue, so the two reports line up month by
            ' month for the same inputs.
            ssql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "VerificationDate", " AND ", " BETWEEN "))
            ssql.Append(" Group By MonthYear, MonthYearInt ").Append(" Order by MonthYearInt")

            Return GetData(ssql.ToString, "", Nothing, "TCDataSource")

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetAbstract", ex.Message)
        Finally
            ssql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Column alias for a budget head: "ID" followed by the number, so 12 gives "ID12". Each alias
    ''' therefore equals the source column name in the revenue views, and report layouts bind to it
    ''' by that name.
    ''' </summary>
    Private Function GetBudgetHeadName(ByVal piBudgetID As Integer) As String
        Dim strFieldName As String = Nothing


        Try

            strFieldName = "ID" & piBudgetID

        Catch ex As Exception

        End Try
        Return strFieldName
    End Function
    ''' <summary>
    ''' Turnaround buckets per inward date. For each InwardDate in range, seven correlated
    ''' subqueries count the proposals of vw_GenSummaryReport by TimeSpend band: up to 7, over 7 to
    ''' 15, over 15 to 21, over 21 to 30, over 30 to 45, over 45 to 60, and over 60. TimeSpend 15
    ''' falls in A15Days, 16 in A21Days, 60 in A2Month and 61 in Above2Month.
    ''' </summary>
    Public Function getTimeLapseReport(Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psSortOnColumn As String = " InwardYearInt ", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING) As DataSet
        Dim ssql As New StringBuilder
        Try
            ' Each subquery is correlated on A.InwardDate = PROP.InwardDate, so a count covers
            ' every row of the view with that same inward date.
            ssql.Append("SELECT InwardDate ,  ").Append( _
                        " (SELECT Count(ProposalID) FROM vw_GenSummaryReport A WHERE A.InwardDate = PROP.InwardDate AND TimeSpend <=7 ) ").Append( _
                        " as A7Days, ").Append( _
                        " (SELECT Count(ProposalID) FROM vw_GenSummaryReport A WHERE A.InwardDate = PROP.InwardDate AND ").Append( _
                        " TimeSpend > 7 AND TimeSpend <=15   ) as A15Days, ").Append( _
                        " (SELECT Count(ProposalID) FROM vw_GenSummaryReport A WHERE A.InwardDate = PROP.InwardDate AND ").Append( _
                        " TimeSpend > 15 AND TimeSpend <=21   ) as A21Days, ").Append( _
                        " (SELECT Count(ProposalID) FROM vw_GenSummaryReport A WHERE A.InwardDate = PROP.InwardDate AND ").Append( _
                        " TimeSpend > 21 AND TimeSpend <=30   ) as A1Month, ").Append( _
                        " (SELECT Count(ProposalID) FROM vw_GenSummaryReport A WHERE A.InwardDate = PROP.InwardDate AND ").Append( _
                        " TimeSpend > 30 AND TimeSpend <=45   ) as A15Month, ").Append( _
                        " (SELECT Count(ProposalID) FROM vw_GenSummaryReport A WHERE A.InwardDate = PROP.InwardDate AND ").Append( _
                        " TimeSpend > 45 AND TimeSpend <=60   ) as A2Month, ").Append( _
                        " (SELECT Count(ProposalID) FROM vw_GenSummaryReport A WHERE A.InwardDate = PROP.InwardDate AND ").Append( _
                        " TimeSpend > 60 ) as Above2Month ").Append(" FROM vw_GenSummaryReport PROP ")

            ' The statement has no WHERE yet, so the helper gets " WHERE " as its joiner. The
            ' dates are passed as given, without the default-end-date replacement the other
            ' reports perform.
            ssql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " WHERE ", " BETWEEN "))
            ' Grouping by InwardDate yields one row per date. The seven counts are repeated from
            ' the subqueries rather than aggregated over the group.
            ssql.Append(" GROUP BY InwardDate ")

            Return GetData(ssql.ToString, "", Nothing, "TCDataSource")

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "getTimeLapseReport", ex.Message)
        End Try
    End Function
    '*************************************************************************************
    'Function name  : getEfficiencyReport
    'Created Date   : 14 mar 2011
    '*************************************************************************************
    Public Function getEfficiencyReport(Optional ByVal sCaseType As String = "ALL", Optional ByVal sPropTyp As String = "ALL", Optional ByVal sProposedProject As String = "ALL", Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal sSector As String = "ALL", Optional ByVal sWardNo As String = "ALL", Optional ByVal mlDesignationID As String = "ALL", Optional ByVal mlTargetID As String = "ALL", Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING, Optional ByVal pbChild As Boolean = False) As DataSet
        ' Per-step processing times. Rows of the efficiency view in the "DataSource" database are
        ' joined to proposal info in the TC database on MsgId = DocId. Steps with FlowSequenceNo 1
        ' are excluded, as are proposals whose BCPNO is empty (a NULL BCPNO also fails that test).
        ' Designation and target filters apply to the outer rows. Proposal filters and the
        ' inward-date range go inside an IN subquery on DocID, which is then closed before
        ' grouping and sorting.
        Dim ssql As New StringBuilder

        Try
            ssql.Append(" SELECT  ").Append(" EFF.MsgId,Prop.BCPNO as InwardNo,EFF.MsgCreateDt,EFF.InwardDate,EFF.OutWardDate,EFF.TargetDesignationId,EFF.TimeTakenInDays,Prop.CaseType,prop.RevNo ").Append(",prop.ProposalStatus FROM ").Append(msDataBaseName).Append("." & DBUser & "vw_EfficencyReport EFF ").Append(" Inner Join ").Append(msTCDataBaseName).Append("." & DBUser & "vw_ProposalInfo prop ").Append(" On EFF.MsgId=prop.DocId WHERE (EFF.FlowSequenceNo <> 1) AND (Prop.BCPNO <> '')  ")

            ' The designation filter follows the shared rule. A single id is quoted, so
            ' TargetDesignationId ='5'.
            If UCase(mlDesignationID) <> "ALL" Then
                If InStr(1, mlDesignationID, ",") > 0 Then
                    mlDesignationID = GetComma(mlDesignationID)
                    ssql.Append(" AND EFF.TargetDesignationId  in (").Append(mlDesignationID).Append(")")
                Else
                    ssql.Append(" AND EFF.TargetDesignationId ='").Append(Replace(mlDesignationID, "'", "''")).Append("'")
                End If
            End If

            ' The target filter tests EFF.TargetId, a column used in the GROUP BY but not in the
            ' select list.
            If UCase(mlTargetID) <> "ALL" Then
                If InStr(1, mlTargetID, ",") > 0 Then
                    mlTargetID = GetComma(mlTargetID)
                    ssql.Append(" AND EFF.TargetId  in (").Append(mlTargetID).Append(")")
                Else
                    ssql.Append(" AND EFF.TargetId ='").Append(Replace(mlTargetID, "'", "''")).Append("'")
                End If
            End If

            ' Everything appended from here until the closing parenthesis lands inside this
            ' subquery. The date range must therefore be appended before ") Group by"; moving it
            ' after would take it out of the subquery and break the statement.
            ssql.Append(" AND  EFF.MsgId IN ( Select DocID from DBO.vw_ProposalInfo prop Where 1=1 ")
            'CASE TYPE
            If UCase(sCaseType) <> "ALL" Then
                If InStr(1, sCaseType, ",") > 0 Then
                    sCaseType = GetComma(sCaseType)
                    ssql.Append(" AND PROP.CaseType  in (").Append(sCaseType).Append(")")
                Else
                    ssql.Append(" AND PROP.CaseType ='").Append(Replace(sCaseType, "'", "''")).Append("'")
                End If
            End If
            'PROPOSAL TYPE
            If UCase(sPropTyp) <> "ALL" Then
                If InStr(1, sPropTyp, ",") > 0 Then
                    sPropTyp = GetComma(sPropTyp)
                    ssql.Append(" AND PROP.ProposalType  in (").Append(sPropTyp).Append(")")
                Else
                    ssql.Append(" AND PROP.ProposalType ='").Append(Replace(sPropTyp, "'", "''")).Append("'")
                End If
            End If
            ' PROPOSAL PROJECT
            If UCase(sProposedProject) <> "ALL" And Len(Trim(sProposedProject)) <> 0 Then
                If InStr(1, sProposedProject, ",") > 0 Then
                    sProposedProject = GetComma(sProposedProject)
                    ssql.Append(" AND PROP.ProposedProject in (").Append(sProposedProject).Append(")")
                Else
                    ssql.Append(" AND PROP.ProposedProject ='").Append(Replace(sProposedProject, "'", "''")).Append("'")
                End If
            End If
            'SECTOR
            If UCase(sSector) <> "ALL" Then
                If InStr(1, sSector, ",") > 0 Then
                    sSector = GetComma(sSector)
                    ssql.Append(" AND PROP.Sector in (").Append(sSector).Append(")")
                Else
                    ssql.Append(" AND PROP.Sector  ='").Append(Replace(sSector, "'", "''")).Append("'")
                End If
            End If
            'WARD NO
            If UCase(sWardNo) <> "ALL" Then
                If InStr(1, sWardNo, ",") > 0 Then
                    sWardNo = GetComma(sWardNo)
                    ssql.Append(" AND PROP.WardID in (").Append(sWardNo).Append(")")
                Else
                    ssql.Append(" AND PROP.WardID ='").Append(Replace(sWardNo, "'", "''")).Append("'")
                End If
            End If
            'PROPOSAL DATE
            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = #1/1/1900#
            End If
            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now
            End If
            If pdtToDate = #1/1/1900# Then
                pdtToDate = CDate(Now)
            End If
            ' The range is tested on the proposal's inward date, not on the step's own dates, so a
            ' step can fall outside the range while its proposal is inside it.
            ssql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "PROP.ProposalInwardDate", " AND ", " BETWEEN "))
            ' The leading parenthesis closes the IN subquery. The GROUP BY lists every selected
            ' non-aggregate column plus TargetId and InwardNo, so rows that differ only in those
            ' columns stay separate.
            ssql.Append(" ) Group by EFF.TargetId, EFF.TargetDesignationID,EFF.TimeTakenInDays,prop.RevNo,Prop.BCPNO, Prop.CaseType,EFF.MsgId,EFF.InwardNo,EFF.MsgCreateDt,EFF.InwardDate,EFF.OutWardDate,prop.ProposalStatus ")
            ' The sort clause comes last, after the grouping, with the Boolean telling the helper
            ' whether ascending order was requested.
            ssql.Append(" " & clsEnums.MkSortClause(psSortOnColumn, SortBy = SortOrd.ASCENDING))


            Return GetData(ssql.ToString, "", Nothing, "TCDataSource")

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "getEfficiencyReport", ex.Message)
        Finally
            ssql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Proposal listing from vw_GenRptSectorWise whose parameters test other columns than their
    ''' names suggest. sProposedProject filters ProposalType, sDistrictID filters WardID, sSPAID
    ''' filters AreaCode, sIndusAreaID filters Pahpeth, and msProposalStatusID filters
    ''' ProposalStatus. Unlike the other reports, an empty sProposedProject is not treated as "ALL"
    ''' and yields ProposalType =''.
    ''' </summary>
    Public Function GetProposalSectionReport(Optional ByVal sCaseType As String = "ALL", Optional ByVal sProposedProject As String = "ALL", Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal sDistrictID As String = "ALL", Optional ByVal sSPAID As String = "ALL", Optional ByVal sIndusAreaID As String = "ALL", Optional ByVal msProposalStatusID As String = "ALL") As DataSet
        Dim ssql As New StringBuilder
        Try
            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = #1/1/1900#
            End If
            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now
            End If
            If pdtToDate = #1/1/1900# Then
                pdtToDate = CDate(Now)
            End If

            ' "Where 1=1" lets every filter, and the date helper, open with AND.
            ssql.Append(" SELECT CaseType, ProposalType, InwardDate, BCPNO, District ,SPA,IndusArea, ").Append( _
                        " PlotArea, ApplicantName ,PahFName, ArchitectTypeName , ApplicantAddress, WardID, AreaCode, Pahpeth , ProposalStatus").Append( _
                        " FROM vw_GenRptSectorWise PROP Where 1=1 ")
            If UCase(sCaseType) <> "ALL" Then
                If InStr(1, sCaseType, ",") > 0 Then
                    sCaseType = GetComma(sCaseType)
                    ssql.Append(" AND PROP.CaseType  in (").Append(sCaseType).Append(")")
                Else
                    ssql.Append(" AND PROP.CaseType ='").Append(Replace(sCaseType, "'", "''")).Append("'")
                End If
            End If
            ' sProposedProject is applied to PROP.ProposalType here, as the code is written.
            If UCase(sProposedProject) <> "ALL" Then
                If InStr(1, sProposedProject, ",") > 0 Then
                    sProposedProject = GetComma(sProposedProject)
                    ssql.Append(" AND PROP.ProposalType  in (").Append(sProposedProject).Append(")")
                Else
                    ssql.Append(" AND PROP.ProposalType ='").Append(Replace(sProposedProject, "'", "''")).Append("'")
                End If
            End If
            If UCase(sDistrictID) <> "ALL" Then
                If InStr(1, sDistrictID, ",") > 0 Then
                    sDistrictID = GetComma(sDistrictID)
                    ssql.Append(" AND PROP.WardID in (").Append(sDistrictID).Append(")")
                Else
                    ssql.Append(" AND PROP.WardID  ='").Append(Replace(sDistrictID, "'", "''")).Append("'")
                End If
            End If
            If UCase(sSPAID) <> "ALL" Then
                If InStr(1, sSPAID, ",") > 0 Then
                    sSPAID = GetComma(sSPAID)
                    ssql.Append(" AND PROP.AreaCode in (").Append(sSPAID).Append(")")
                Else
                    ssql.Append(" AND PROP.AreaCode ='").Append(Replace(sSPAID, "'", "''")).Append("'")
                End If
            End If
            If UCase(sIndusAreaID) <> "ALL" Then
                If InStr(1, sIndusAreaID, ",") > 0 Then
                    sIndusAreaID = GetComma(sIndusAreaID)
                    ssql.Append(" AND PROP.Pahpeth in (").Append(sIndusAreaID).Append(")")
                Else
                    ssql.Append(" AND PROP.Pahpeth ='").Append(Replace(sIndusAreaID, "'", "''")).Append("'")
                End If
            End If
            If UCase(msProposalStatusID) <> "ALL" Then
                If InStr(1, msProposalStatusID, ",") > 0 Then
                    msProposalStatusID = GetComma(msProposalStatusID)
                    ssql.Append(" AND PROP.ProposalStatus in (").Append(msProposalStatusID).Append(")")
                Else
                    ssql.Append(" AND PROP.ProposalStatus ='").Append(Replace(msProposalStatusID, "'", "''")).Append("'")
                End If
            End If
            ' The InwardDate range is appended last. No ORDER BY follows, so row order is left to
            ' the database.
            ssql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))
            Return GetData(ssql.ToString, "", Nothing, "TCDataSource")

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetProposalSectionReport", ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Legal case listing from C_CaseDetails on the "DataSource" connection. There is no Try block,
    ''' so a failure reaches the caller as an exception rather than a logged Nothing. The "ALL" test
    ''' is case-sensitive here. Each value is wrapped as a one-item quoted IN list, so "A,B" matches
    ''' a CaseNo that is literally A,B. Dates reach the range helper without sentinel replacement.
    ''' </summary>
    Public Function GetLegalInformation _
        (Optional ByVal sVPNo As String = "ALL", Optional ByVal sNoticeNo As String = "ALL", Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#) As DataSet


        Dim sSql As String
        sSql = "SELECT CaseId,CaseNo,CaseType,PetitionerType,PetitionerId,PetitionerName, "
        sSql = sSql & " RespondentType,RespondentId,RespondentName,Reason,FiledOn,"
        sSql = sSql & " DemandType,Amount,CaseAgainst,caseOnOfficeId, "
        sSql = sSql & " WorkName,EmpId,FinancialYear,Status,Remarks,CreatedOfficeId "
        sSql = sSql & " FROM C_CaseDetails "
        sSql = sSql & " WHERE(1=1) "

        ' sVPNo is matched against CaseNo, with quotes doubled, for example CaseNo IN ('X''1') for
        ' X'1.
        If sVPNo <> "ALL" Then
            sSql = sSql & " AND  CaseNo IN ('" & Replace(sVPNo, "'", "''") & "')"
        End If
        ' sNoticeNo is matched against DemandType in the same one-item form.
        If sNoticeNo <> "ALL" Then
            sSql = sSql & " AND  DemandType IN ('" & Replace(sNoticeNo, "'", "''") & "')"
        End If

        ' The range is tested on FiledOn, and "WHERE(1=1)" above allows the helper's AND joiner.
        sSql = sSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "FiledOn", " AND ", " BETWEEN ")

        Return GetData(sSql.ToString, "", Nothing, "DataSource")

    End Function
    ''' <summary>
    ''' GIS export from VW_GISReport with the shared list filters on case type, proposal type,
    ''' proposed project, area code, ward and sector, followed by a CCDate range. The dates are
    ''' passed without sentinel replacement, so the default end date reaches the helper unchanged.
    ''' </summary>
    Public Function GetGisReport(Optional ByVal sCaseType As String = "ALL", Optional ByVal sPropTyp As String = "ALL", Optional ByVal sProposedProject As String = "ALL", Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal AreaCode As String = "ALL", Optional ByVal WardID As String = "ALL", Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING, Optional ByVal piMsgTypeID As Integer = 0, Optional ByVal piMsgSubTypeID As Integer = 0, Optional ByVal Sector As String = "ALL") As DataSet

        Dim ssql As New StringBuilder
        Try
            ssql.Append(" SELECT ProposalID, VPNO, DOCID, CaseType, RevNo, InwardDate, AreaCode, AreaName, WardName, DPAName , ").Append(" TotalNoOfTenements , HeightOfBuilding, PlotNo,FinalPlotNo,HissaNo, CTSNo, ").Append(" TikaNo, GutNo, OwnerName,PahLName, ArchitectName, PlotArea, TOTALBUILDUPAREA, BUILDINGUSEGROUP, PERMISSIBLEFSI , PlinthArea").Append(" FROM VW_GISReport PROP Where 1=1 ")
            'CASE TYPE
            If UCase(sCaseType) <> "ALL" Then
                If InStr(1, sCaseType, ",") > 0 Then
                    sCaseType = GetComma(sCaseType)
                    ssql.Append(" AND PROP.CaseType  in (").Append(sCaseType).Append(")")
                Else
                    ssql.Append(" AND PROP.CaseType ='").Append(Replace(sCaseType, "'", "''")).Append("'")
                End If
            End If
            If UCase(sPropTyp) <> "ALL" Then
                If InStr(1, sPropTyp, ",") > 0 Then
                    sPropTyp = GetComma(sPropTyp)
                    ssql.Append(" AND PROP.ProposalType  in (").Append(sPropTyp).Append(")")
                Else
                    ssql.Append(" AND PROP.ProposalType ='").Append(Replace(sPropTyp, "'", "''")).Append("'")
                End If
            End If
            If UCase(sProposedProject) <> "ALL" And Len(Trim(sProposedProject)) <> 0 Then
                If InStr(1, sProposedProject, ",") > 0 Then
                    sProposedProject = GetComma(sProposedProject)
                    ssql.Append(" AND PROP.ProposedProject in (").Append(sProposedProject).Append(")")
                Else
                    ssql.Append(" AND PROP.ProposedProject ='").Append(Replace(sProposedProject, "'", "''")).Append("'")
                End If
            End If
            ' AreaCode and WardID are separate filters here and combine with AND, so both must
            ' match when both are given.
            If UCase(AreaCode) <> "ALL" Then
                If InStr(1, AreaCode, ",") > 0 Then
                    AreaCode = GetComma(AreaCode)
                    ssql.Append(" AND PROP.AreaCode in (").Append(AreaCode).Append(")")
                Else
                    ssql.Append(" AND PROP.AreaCode  ='").Append(Replace(AreaCode, "'", "''")).Append("'")
                End If
            End If
            If UCase(WardID) <> "ALL" Then
                If InStr(1, WardID, ",") > 0 Then
                    WardID = GetComma(WardID)
                    ssql.Append(" AND PROP.WardID in (").Append(WardID).Append(")")
                Else
                    ssql.Append(" AND PROP.WardID ='").Append(Replace(WardID, "'", "''")).Append("'")
                End If
            End If

            If UCase(Sector) <> "ALL" Then
                If InStr(1, Sector, ",") > 0 Then
                    Sector = GetComma(Sector)
                    ssql.Append(" AND PROP.Sector in (").Append(Sector).Append(")")
                Else
                    ssql.Append(" AND PROP.Sector ='").Append(Replace(Sector, "'", "''")).Append("'")
                End If
            End If
            ' The range is tested on CCDate, so only proposals with a commencement date in range
            ' appear.
            ssql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "CCDate", " AND ", " BETWEEN "))

            Return GetData(ssql.ToString, "", Nothing, "TCDataSource")


        Catch ex As Exception
            ' If an error occurs.
            ' Log the error and stop execution.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetGisReport", ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' All flat rows for one proposal. The id is an Integer, so it is written as plain digits with
    ''' no quoting; 57 gives ProposalID =57.
    ''' </summary>
    Public Function GetFlatDetails(ByVal miProposalID As Integer) As DataSet
        Dim ssql As String
        Try
            ssql = " Select * from BP_FLATDETAILS Where ProposalID =" & miProposalID
            Return GetData(ssql.ToString, "", Nothing, "TCDataSource")


        Catch ex As Exception
            ' If an error occurs.
            ' Log the error and stop execution.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetGisReport", ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Status listing that joins each message to its proposal through BP_ProposalMessages, then to
    ''' the location by AreaCode and to the architect's person row. Being inner joins, they drop any
    ''' message that lacks one of these rows. Rows are ordered by message creation time, oldest
    ''' first.
    ''' </summary>
    Public Function GetStatusReport(Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal CaesType As String = "ALL", Optional ByVal Status As String = "ALL", Optional ByVal Ward As Integer = -1) As DataSet
        Dim ssql As New StringBuilder
        Try
            ' FileNo shows TempNo when BCPNo is exactly one space, and BCPNo otherwise.
            ssql.Append(" Select ").Append("CASE (BP.BCPNo) WHEN ' ' THEN BP.TempNo ELSE (BP.BCPNo) END As FileNo ,BP.CaseType, BP.ArchitectTypeName As ArchitectName, RL.LocationName, BP.ApplicantName, BP.ApplicantAddress, BP.PlotArea, ").Append(" BP.InwardDate as InwardDate, Msg.MsgCreatedt as IODCreatedDate,BP.DEName as SEName, BP.EEName as EEName, Msg.State, P.Email, P.Mobile,Msg.LastModified  from Message Msg Inner Join BP_ProposalMessages BPM On BPM.MessageID=MSG.MsgID ").Append(" Inner Join BPPMC_TemplateProposals BP On BP.ProposalID=BPM.ProposalID ").Append(" Inner Join Record$Location RL On BP.AreaCode = RL.LocationID ").Append(" Inner Join Person P On P.Personid = BP.ArchitectID").Append(" Where 1=1 ")
            ' Choosing any case type filters the message subtype and also fixes MsgTYPID to 3.
            ' With "ALL", messages of every type are kept.
            If UCase(CaesType) <> "ALL" Then
                If InStr(1, CaesType, ",") > 0 Then
                    CaesType = GetComma(CaesType)
                    ssql.Append(" AND Msg.MsgTYPID=3 And Msg.MsgsubTypID  in (").Append(CaesType).Append(")")
                Else
                    ssql.Append(" AND Msg.MsgTYPID=3 And Msg.MsgsubTypID ='").Append(Replace(CaesType, "'", "''")).Append("'")
                End If
            End If

            ' Status passes through GetComma and is compared with =, not IN.
            If UCase(Status) <> "ALL" Then
                ssql.Append(" AND Msg.State=").Append(GetComma(Status))
            End If


            ' Trim turns the Integer ward into text, which is then compared numerically with -1.
            ' -1 means every ward; any other value, for example 4, adds BP.AreaCode=4.
            If Trim(Ward) <> -1 Then
                ssql.Append(" AND BP.AreaCode=").Append(Ward)
            End If


            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = #1/1/1900#
            End If
            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now
            End If
            If pdtToDate = #1/1/1900# Then
                pdtToDate = CDate(Now)
            End If
            ' The range is tested on the message creation date, the same column the result is
            ' ordered by.
            ssql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "MSG.MsgCreatedt", " AND ", " BETWEEN "))

            ssql.Append(" ORDER BY MsgCreatedt ASC")
            Return GetData(ssql.ToString, "", Nothing, "TCDataSource")

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetStatusReport", ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Approval-time listing per message with stage, status, day counts and referback details. It
    ''' joins proposal, area location, ward location and architect, filters by process and status,
    ''' and orders by message start date. Server-side functions receive the report's end date as
    ''' text, so the to-date is normalized before the statement is built.
    ''' </summary>
    Public Function GetApproveTimeLimits(Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal Process As String = "ALL", Optional ByVal Status As String = "ALL") As DataSet
        Dim ssql As New StringBuilder
        Try
            ' Normalization has to come first here, because pdtToDate is also embedded inside the
            ' SELECT text. A default end date must already be replaced by the current moment when
            ' those parts are written.
            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = #1/1/1900#
            End If
            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now
            End If
            If pdtToDate = #1/1/1900# Then
                pdtToDate = CDate(Now)
            End If


            ' FileNo falls back to TempNo when BCPNo is a single space, as in the status report.
            ssql.Append(" Select ").Append("CASE (BP.BCPNo) WHEN ' ' THEN BP.TempNo ELSE (BP.BCPNo) END As FileNo ,RL1.LocationName as Zone, ")
            ssql.Append(" RL.LocationName as Ward,")

            ssql.Append(" Msg.StartDate as InwardDate,")
            ssql.Append("  'Online' as Applied, BP.ApplicantAddress,   ")

            ' Stage and status labels are decoded in SQL. Subtype 3 is IOD, 4 Scrutiny, 2 OCC, 6
            ' CC and anything else BCC. State 1 is In Process, 2 Rejected, 3 Approved and anything
            ' else '--'.
            ssql.Append(" CASE (Msg.MsgSubTypId) WHEN 3 THEN 'IOD' WHEN 4 THEN 'Scrutiny' WHEN 2 THEN 'OCC' WHEN 6 THEN 'CC' ELSE 'BCC' END  as Stage,  ")
            ' RejectionDate and, further down, ApprovedDate show StatusDate only for state 2 and
            ' state 3 respectively, and are NULL otherwise.
            ssql.Append("  CASE (Msg.State) WHEN 2 THEN msg.StatusDate END  as RejectionDate,")

            ssql.Append("   CASE (Msg.State) WHEN 1 THEN 'In Process' WHEN 2 THEN 'Rejected' WHEN 3 THEN 'Approved' ELSE '--' END   as status , ")
            ssql.Append("  CASE (Msg.State) WHEN 3 THEN msg.StatusDate END as ApprovedDate ,")
            ' Building use and sub-use descriptions come from bp_misc types 1 and 2. ROWNUM <= 1
            ' at each level makes every lookup return at most one row, so a proposal with several
            ' buildings still gets a single description.
            ssql.Append("  (select   Description from bp_misc where type =1 AND ROWNUM <=1 AND  code in (select  buildinguse from BPTMC_BuildingDetails where ROWNUM <=1 AND  BUILDINGHEADID in ")
            ssql.Append("  (SELECT  BUILDINGHEADID  FROM BPTMC_BuildingHead bpbh where ProposalID = BP.PROPOSALID )))  as Buildinguse ,")
            ssql.Append("  (select   Description from bp_misc where type =2 AND ROWNUM <=1 AND  code in (select  BuildingSubUse from BPTMC_BuildingDetails where ROWNUM <=1 AND  BUILDINGHEADID in ")
            ssql.Append("  (SELECT  BUILDINGHEADID  FROM BPTMC_BuildingHead bpbh where ProposalID = BP.PROPOSALID ))) ")
            ssql.Append("  as BuildingSubuse ,  BP.ProposalType,  ")
            ' TotalApproveRejectDays is the day count from StartDate to StatusDate for rejected or
            ' approved messages, and 0 while a message is in process.
            ssql.Append("  CASE (Msg.State) WHEN 1 THEN 0 WHEN 2 THEN DATEDIFF('day',Msg.StartDate,msg.StatusDate)  ")
            ssql.Append("  WHEN 3 THEN DATEDIFF('day',Msg.StartDate,msg.StatusDate) ELSE 0 END    as TotalApproveRejectDays ,   ")

            ' Estimated holidays: for spans of 7 days or more, the number of weeks times 1.5,
            ' truncated. 14 days gives 3, 21 days gives 4 (4.5 truncated), and anything under 7
            ' gives 0.
            ssql.Append(" CASE WHEN DATEDIFF('day',Msg.StartDate,msg.StatusDate)>= 7  THEN  TRUNC( ((DATEDIFF('day',Msg.StartDate,msg.StatusDate)/7 ) * 1.5) )ELSE 0 END AS Holidays,")
            ' pdtToDate is written in its default Date-to-text form for the current culture.
            ' PendinDaysCount, ReferbackMailFile, ReferbackProcess and the MarkApproved test all
            ' receive that text, so the database must be able to read that format.
            ssql.Append(" CASE (Msg.State) WHEN 1 THEN PendinDaysCount(1, Msg.State,  Msg.StartDate, '" & pdtToDate & "' ) ELSE 0 END As PendingDays ,")
            ssql.Append("    '--' as REASON, ReferbackMailFile(BP.ProposalID, Msg.StartDate,'" & pdtToDate & "') as Referback,")
            ssql.Append("  ReferbackProcess(BP.ProposalID, Msg.StartDate,'" & pdtToDate & "') as ReferbackProcess,")
            ' Totaldays is a constant 0 column.
            ssql.Append("   0 as Totaldays,")
            ' MarkApproved is '1' when the status changed after the report's end date, so a
            ' decision taken after the period is flagged even when the message started inside it.
            ssql.Append("  CASE WHEN msg.StatusDate  >'" & pdtToDate & "' THEN '1' ELSE '0' END As MarkApproved ")
            ssql.Append("  from Message Msg Inner Join BP_ProposalMessages BPM On BPM.MessageID=MSG.MsgID ")
            ssql.Append(" Inner Join BPPMC_TemplateProposals BP On BP.ProposalID=BPM.ProposalID ")
            ssql.Append(" Inner Join Record$Location RL On BP.AreaCode = RL.LocationID ")
            ' Record$Location is joined twice: RL by AreaCode supplies the Ward column, and RL1 by
            ' WardId supplies Zone.
            ssql.Append(" Inner Join Record$Location RL1 On BP.WardId = RL1.LocationID ")
            ssql.Append(" Inner Join Person P On P.Personid = BP.ArchitectID")
            ssql.Append("             Where(1 = 1)")

            ' Any process choice fixes MsgTYPID to 3 and filters the subtype, with a list going
            ' through GetComma into an IN list.
            If UCase(Process) <> "ALL" Then
                If InStr(1, Process, ",") > 0 Then
                    Process = GetComma(Process)
                    ssql.Append(" AND Msg.MsgTYPID=3 And Msg.MsgsubTypID  in (").Append(Process).Append(") ")
                Else
                    ssql.Append(" AND Msg.MsgTYPID=3 And Msg.MsgsubTypID ='").Append(Replace(Process, "'", "''")).Append("' ")
                End If
            End If

            ' Status is an IN list here, so "1,3" keeps in-process and approved messages.
            If UCase(Status) <> "ALL" Then
                ssql.Append(" AND Msg.State in (").Append(GetComma(Status)).Append(") ")
            End If
            ' The range is tested on the message start date, which is also the reported InwardDate
            ' and the sort key.
            ssql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "MSG.StartDate", " AND ", " BETWEEN "))

            ssql.Append(" ORDER BY  Msg.StartDate ASC")
            Return GetData(ssql.ToString, "", Nothing, "TCDataSource")

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetApproveTimeLimits", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Variant of GetSanctionReport with ids 2, 3 and 6 and extra filters; id 4 or any other id
    ''' returns Nothing. Case 2 is identical to the base report. Case 3 adds numeric case-type,
    ''' land-use and sanction-type filters. Case 6 adds a sanction-type filter on CaseSubType and
    ''' returns fewer columns than the base report.
    ''' </summary>
    Public Function GetSanctionReport_ZALVERO(Optional ByVal sCaseType As String = "ALL", Optional ByVal sCCNo As String = "ALL", _
                                      Optional ByVal pdtCCData As Date = #1/1/1900#, _
                                       Optional ByVal sPropTyp As String = "ALL", Optional ByVal sProposedProject As String = "ALL", _
                                       Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, _
                                     Optional ByVal sSector As String = "ALL", _
                                     Optional ByVal iReportID As Integer = 2, Optional ByVal miLapseDays As Integer = 1095, _
                                        Optional ByVal sWardNo As String = "ALL", Optional ByVal psSortOnColumn As String = "", _
                                       Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING, _
                                       Optional ByVal piMsgTypeID As Integer = 0, Optional ByVal piMsgSubTypeID As Integer = 0, _
                                      Optional ByVal sVillage As String = "ALL", Optional ByVal piPlotArea As Double = 0, _
                                      Optional ByVal piPlotSize As Double = 1000, Optional ByVal piZone As Integer = -1, _
                                     Optional ByVal sProposalType As String = "ALL", Optional ByVal sSanctionedType As String = "ALL") As DataSet
        Dim ssql As New StringBuilder

        Try


            ' Dates are normalized once before the Select, since each case appends a range.
            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = #1/1/1900#
            End If
            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now
            End If
            If pdtToDate = #1/1/1900# Then
                pdtToDate = CDate(Now)
            End If

            Select Case iReportID
                Case 2
                    'Commencement Certificate: Lapsed Proposal

                    ssql.Append(" SELECT VPNo, PlotNo, FinalPlotNo, HissaNo, CTSNo, TikaNo, CaseType, RevNo, GutNo, ArchitectName, Sector, ")
                    ssql.Append(" CCDate, RL.LocationName as LocationName ,  DATEADD(day, " & miLapseDays & " , CCDate)  as ExtendedUpTo FROM vw_GenRptSectorWise PROP , ").Append(msDataBaseName).Append("." & DBUser & "vw_RecordLocation RL where RL.LocationID = Sector ")
                    Dim miDays As Integer = miLapseDays + 1
                    ssql.Append(" AND PROP.no_of_daysccdate > ").Append(miDays)
                    ssql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "CCDate", " AND ", " BETWEEN "))
                    If Len(Trim(psSortOnColumn)) = 0 Then
                        psSortOnColumn = " "
                    End If
                    If Len(Trim(psSortOnColumn)) > 0 Then
                        If SortBy = SortOrd.ASCENDING Then
                            ssql.Append(" order by " & Reports.SqlSortColumn(psSortOnColumn) & " ASC ")
                        Else
                            ssql.Append(" order by  " & Reports.SqlSortColumn(psSortOnColumn) & " DESC ")
                        End If
                    End If
                    Return GetData(ssql.ToString, "", Nothing, "TCDataSource")
                Case 3
                    'Sector wise Summary
                    ssql.Append(" SELECT Sector, WardID, locatedAt,RL.LocationName as SectorName,  sum(SanactionCase) as SanactionCase, ").Append(" sum(TotalResi_NonResi) as TotalFSI, sum(FSIResidential) as ResidentialArea, ").Append(" sum(FSINonResidential) as NonResidentialArea, sum(ResiTenaments) as Tenements, ").Append(" sum(NonResiOffices) as Offices, sum(NonResiShops) as Shops , sum(NonResiUnits) as Basements , ").Append(" sum(PlinthArea) as PlinthArea , sum(OpenSpaceArea) as OpenSpaceArea, Sum(PlotArea) as PlotArea  FROM vw_GenRptSectorWise PROP , ").Append(" ").Append(msDataBaseName).Append("." & DBUser & "vw_RecordLocation RL  ").Append(" Where RL.LocationID = Sector ")
                    If UCase(sSector) <> "ALL" Then
                        If InStr(1, sSector, ",") > 0 Then
                            sSector = GetComma(sSector)
                            ssql.Append(" AND PROP.Sector in (").Append(sSector).Append(")")
                        Else
                            ssql.Append(" AND PROP.Sector  ='").Append(Replace(sSector, "'", "''")).Append("'")
                        End If
                    End If

                    If UCase(sWardNo) <> "ALL" Then
                        If InStr(1, sWardNo, ",") > 0 Then
                            sWardNo = GetComma(sWardNo)
                            ssql.Append(" AND PROP.WardID in (").Append(sWardNo).Append(")")
                        Else
                            ssql.Append(" AND PROP.WardID ='").Append(Replace(sWardNo, "'", "''")).Append("'")
                        End If
                    End If
                    If UCase(sVillage) <> "ALL" Then
                        If InStr(1, sVillage, ",") > 0 Then
                            sVillage = GetComma(sVillage)
                            ssql.Append(" AND PROP.SectorVillage in (").Append(sVillage).Append(")")
                        Else
                            ssql.Append(" AND PROP.SectorVillage ='").Append(Replace(sVillage, "'", "''")).Append("'")
                        End If
                    End If
                    ' CInt requires a numeric case type. A value such as "X" raises a conversion
                    ' error, which the catch logs before returning Nothing.
                    If UCase(sCaseType) <> "ALL" Then
                        ssql.Append(" AND CaseType =" & CInt(sCaseType))
                    End If
                    ' Land-use filter: GutNo must be among the colony plots with that land use, or
                    ' among the BP_Misc entries whose ParentId is that value. Both alternatives
                    ' sit inside one parenthesis so the OR does not escape the surrounding AND
                    ' chain.
                    If UCase(sProposalType) <> "ALL" Then
                        ssql.Append(" And (GutNo in ")
                        ssql.Append("(select PlotId from BP_colony_Plots where landuse=" & GetComma(sProposalType) & ")")
                        ssql.Append(" or GutNo in")
                        ssql.Append("(select Id from BP_Misc where ParentId=" & GetComma(sProposalType) & "))")
                    End If
                    ' The sanctioned type must also be numeric and is tested against SanctionType.
                    If UCase(sSanctionedType) <> "ALL" Then
                        ssql.Append(" AND SanctionType =" & CInt(sSanctionedType))
                    End If
                    ' The CCDate range goes before the GROUP BY, as in the other grouped cases.
                    ssql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "CCDate", " AND ", " BETWEEN "))
                    ssql.Append(" Group by locatedAt,WardID, Sector,RL.LocationName ")
                    If Len(Trim(psSortOnColumn)) = 0 Then
                        psSortOnColumn = " "
                    End If
                    If Len(Trim(psSortOnColumn)) > 0 Then
                        If SortBy = SortOrd.ASCENDING Then
                            ssql.Append(" order by " & Reports.SqlSortColumn(psSortOnColumn) & " ASC ")
                        Else
                            ssql.Append(" order by  " & Reports.SqlSortColumn(psSortOnColumn) & " DESC ")
                        End If
                    End If

                    Return GetData(ssql.ToString, "", Nothing, "TCDataSource")

                Case 6

                    ' This select leaves out DOCID, RevNo, PahLName and CC_Pemit_Flag compared
                    ' with the base report's case 6, so layouts bound to those columns find
                    ' nothing.
                    ssql.Append(" SELECT ProposalID,  CCno, CCDate, ApprovedDate, VPNo, CaseType,  InwardDate, Sector,RL.LocationName as SectorName, ").Append(" PlotNo,FinalPlotNo,HissaNo, CTSNo, TikaNo, GutNo, OwnerName, ArchitectName, PlotArea, TotalResi_NonResi as FSI ").Append(" FROM ").Append(msDataBaseName).Append("." & DBUser & "vw_RecordLocation RL,vw_GenRptSectorWise PROP ").Append("INNER Join ").Append(msDataBaseName).Append("." & DBUser & "Message MSG ON PROP.DOCID = MSG.MSGID ").Append(" where RL.LocationID = Sector AND MsgTypID = ").Append(piMsgTypeID).Append(" AND MsgSubTypID = ").Append(piMsgSubTypeID)

                    If UCase(sCaseType) <> "ALL" Then
                        If InStr(1, sCaseType, ",") > 0 Then
                            sCaseType = GetComma(sCaseType)
                            ssql.Append(" AND PROP.CaseType  in (").Append(sCaseType).Append(")")
                        Else
                            ssql.Append(" AND PROP.CaseType ='").Append(Replace(sCaseType, "'", "''")).Append("'")
                        End If
                    End If

                    If UCase(sCCNo) <> "ALL" Then
                        If InStr(1, sCCNo, ",") > 0 Then
                            sCCNo = GetComma(sCCNo)
                            ssql.Append(" AND PROP.CCNo in (").Append(sCCNo).Append(")")
                        Else
                            ssql.Append(" AND PROP.CCNo LIKE '").Append(Replace(sCCNo, "'", "''")).Append("%'")
                        End If
                    End If


                    ' Plot-size banding follows the base report: 1 keeps PlotArea up to the size,
                    ' 2 keeps PlotArea above it.
                    If piPlotArea <> 0 Then
                        If piPlotArea = 1 Then
                            ssql.Append(" AND PlotArea <= ").Append(piPlotSize)

                        ElseIf piPlotArea = 2 Then
                            ssql.Append(" AND PlotArea > ").Append(piPlotSize)
                        End If
                    End If

                    If pdtCCData <> #1/1/1900# Then

                        Dim sDataSourceType As String = UCase(clsDataAccessFunctions.GetDataSourceType)

                        If sDataSourceType = "ORACLE" Then
                            ssql.Append(" AND TO_CHAR(PROP.CCDate,'MM-dd-yyyy') = TO_Date('" & pdtCCData.ToString("MM-dd-yyyy", System.Globalization.CultureInfo.InvariantCulture) & "' ,'MM-dd-yyyy')")
                        Else
                            ssql.Append(" AND Convert(varchar(11), PROP.CCDate) = Convert(varchar(11), Convert(DateTime,'" & Reports.SqlDateText(pdtCCData) & "'))")

                        End If
                    End If

                    If UCase(sPropTyp) <> "ALL" Then
                        If InStr(1, sPropTyp, ",") > 0 Then
                            sPropTyp = GetComma(sPropTyp)
                            ssql.Append(" AND PROP.ProposalType  in (").Append(sPropTyp).Append(")")
                        Else
                            ssql.Append(" AND PROP.ProposalType ='").Append(Replace(sPropTyp, "'", "''")).Append("'")
                        End If
                    End If
                    If UCase(sProposedProject) <> "ALL" And Len(Trim(sProposedProject)) <> 0 Then
                        If InStr(1, sProposedProject, ",") > 0 Then
                            sProposedProject = GetComma(sProposedProject)
                            ssql.Append(" AND PROP.ProposedProject in (").Append(sProposedProject).Append(")")
                        Else
                            ssql.Append(" AND PROP.ProposedProject ='").Append(Replace(sProposedProject, "'", "''")).Append("'")
                        End If
                    End If
                    If UCase(sSector) <> "ALL" Then
                        If InStr(1, sSector, ",") > 0 Then
                            sSector = GetComma(sSector)
                            ssql.Append(" AND PROP.Sector in (").Append(sSector).Append(")")
                        Else
                            ssql.Append(" AND PROP.Sector  ='").Append(Replace(sSector, "'", "''")).Append("'")
                        End If
                    End If
                    If UCase(sWardNo) <> "ALL" Then
                        If InStr(1, sWardNo, ",") > 0 Then
                            sWardNo = GetComma(sWardNo)
                            ssql.Append(" AND PROP.WardID in (").Append(sWardNo).Append(")")
                        Else
                            ssql.Append(" AND PROP.WardID ='").Append(Replace(sWardNo, "'", "''")).Append("'")
                        End If
                    End If
                    If UCase(sVillage) <> "ALL" Then
                        If InStr(1, sVillage, ",") > 0 Then
                            sVillage = GetComma(sVillage)
                            ssql.Append(" AND PROP.SectorVillage in (").Append(sVillage).Append(")")
                        Else
                            ssql.Append(" AND PROP.SectorVillage ='").Append(Replace(sVillage, "'", "''")).Append("'")
                        End If
                    End If
                    ' In case 6 the sanctioned type passes through GetComma and is compared with
                    ' CaseSubType using =, not against SanctionType as in case 3.
                    If UCase(sSanctionedType) <> "ALL" Then
                        ssql.Append(" AND PROP.CaseSubType =").Append(GetComma(sSanctionedType)).Append("")
                    End If
                    ' The range is tested on ApprovedDate, as in the base report's case 6.
                    ssql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovedDate", " AND ", " BETWEEN "))

                    Return GetData(ssql.ToString, "", Nothing, "TCDataSource")
            End Select


        Catch ex As Exception
            ' If an error occurs.
            ' Log the error and stop execution.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetSanctionReport", ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Redefines vw_RevenueReport with ALTER VIEW, baking the given filters into the view. The
    ''' statement is executed through UpdateData on TCDataSource and its text is returned.
    ''' GetRevenue reads this view, so this call must run before GetRevenue for the filters to
    ''' apply, and the change stays in force for every later reader until the next call. Each
    ''' argument is a numeric string where -1 means no filter. There is no Try, so a non-numeric
    ''' argument raises a conversion error to the caller before anything is executed.
    ''' </summary>
    Public Function CreateViewForRevenue_ZALVERO(ByVal CaseType As String, ByVal ProposalType As String, ByVal SanctionType As String, ByVal Zone As String, ByVal Ward As String) As String


        Dim ssql As New StringBuilder
        Dim sql As String = Nothing
        Dim ds = New DataSet()
        ' ALTER VIEW only succeeds when the view already exists, and it replaces the whole
        ' definition each time.
        ssql.Append("Alter View vw_RevenueReport as")
        ' MonthYear is the upper-cased first three letters of the verification month's name, a
        ' space, and the year.
        ssql.Append(" SELECT A.Challandate, A.ChallanId, UPPER(SUBSTRING(DATENAME(month, A.VerificationDate), 1, 3)) + ' ' + DATENAME(year, A.VerificationDate) AS MonthYear, ")
        ' MonthYearInt is year * 100 + month. December of year Y gives Y*100+12 and the following
        ' January gives (Y+1)*100+1, which keeps numeric order chronological for the revenue
        ' reports' ORDER BY.
        ssql.Append(" CONVERT(int, DATEPART(yyyy, A.VerificationDate) * 100 + DATEPART(m, A.VerificationDate)) AS MonthYearInt, PROP.InwardDate,  PROP.AreaCode AS Sector, Prop.WardId as WardID,")
        ssql.Append(" PROP.ProposalType, PROP.CaseType,  PROP.ProposedProject as ProposedProject,GutNo,")
        ' Each IDn column sums Amount over the challan's budget detail rows with BudgetID n. A
        ' challan with no row for a head gets NULL, which the reports turn into 0 through ISNULL.
        ' Columns ID1 to ID62 match the head numbers GetRevenue accepts.
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 1) AS ID1,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 2) AS ID2,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 3) AS ID3,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 4) AS ID4,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 5) AS ID5,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 6) AS ID6,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 7) AS ID7,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 8) AS ID8,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 9) AS ID9,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 10) AS ID10,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 11) AS ID11,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 12) AS ID12,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 13) AS ID13,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 14) AS ID14,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 15) AS ID15,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 16) AS ID16,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 17) AS ID17,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 18) AS ID18,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 19) AS ID19,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 20) AS ID20,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 21) AS ID21,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 22) AS ID22,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 23) AS ID23,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 24) AS ID24,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 25) AS ID25,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 26) AS ID26,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 27) AS ID27,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 28) AS ID28,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 29) AS ID29,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 30) AS ID30,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 31) AS ID31,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 32) AS ID32,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 33) AS ID33,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 34) AS ID34,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 35) AS ID35,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 36) AS ID36,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 37) AS ID37,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 38) AS ID38,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 39) AS ID39,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 40) AS ID40,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 41) AS ID41,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 42) AS ID42,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 43) AS ID43,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 44) AS ID44,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 45) AS ID45,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 46) AS ID46,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 47) AS ID47,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 48) AS ID48,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 49) AS ID49,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 50) AS ID50,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 51) AS ID51,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 52) AS ID52,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 53) AS ID53,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 54) AS ID54,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 55) AS ID55,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 56) AS ID56,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 57) AS ID57,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 58) AS ID58,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 59) AS ID59,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 60) AS ID60,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 61) AS ID61,")
        ssql.Append(" (SELECT     SUM(Amount)")
        ssql.Append(" FROM          BPTMC_ChallanBudgetDetails B")
        ssql.Append(" WHERE      B.challanID = A.ChallanID AND BudgetID = 62) AS ID62,")
        ' The comma after ID62 above is required because VerificationDate continues the select
        ' list. Removing a head column must keep the separators consistent.
        ssql.Append(" A.VerificationDate, ")
        ' The LEFT OUTER JOIN keeps challans without a reconciled receipt, leaving ReceiptNo NULL,
        ' and ISNULL turns that into 'N', the marker the revenue reports exclude.
        ssql.Append(" RC.ReceiptNo, RC.ReconcileDate, ISNULL(RC.ReceiptNo, 'N') AS ReceiptGenerated")
        ssql.Append(" FROM dbo.BPTMC_TemplateChallan A INNER JOIN")
        ssql.Append(" dbo.BPPMC_TemplateProposals PROP ON A.ProposalID = PROP.ProposalID LEFT OUTER JOIN")
        ssql.Append(" dbo.BPTMC_ReconcilChallan RC ON A.ChallanId = RC.ChallanId")
        ' The view always keeps a fixed lower bound on InwardDate, independent of the arguments,
        ' and the optional conditions below are added to it with And.
        ssql.Append(" where InwardDate  >  '06-1-2010 00:00:00.000'")


        ' Case type -1 means every type. Any other number adds Prop.CaseType equal to that number.
        If CInt(CaseType) <> -1 Then
            ssql.Append(" And Prop.CaseType  =" & CInt(CaseType))
        End If

        ' This is the same land-use test as in the sanction report's case 3, with GutNo matched
        ' against colony plots or BP_Misc children, both alternatives wrapped in one parenthesis.
        If CInt(ProposalType) <> -1 Then
            ssql.Append(" And (GutNo in ")
            ssql.Append("(select PlotId from BP_colony_Plots where landuse=" & CInt(ProposalType) & ")")
            ssql.Append(" or GutNo in")
            ssql.Append("(select Id from BP_Misc where ParentId=" & CInt(ProposalType) & "))")

        End If
        ' The sanction type is tested against CaseSubType. Zone and ward below test AreaCode and
        ' WardId, each skipped when given -1.
        If CInt(SanctionType) <> -1 Then
            ssql.Append(" And Prop.CaseSubType  =" & CInt(SanctionType))
        End If

        If CInt(Zone) <> -1 Then
            ssql.Append(" And Prop.AreaCode  =" & CInt(Zone))
        End If
        If CInt(Ward) <> -1 Then
            ssql.Append(" And Prop.WardId  =" & CInt(Ward))
        End If

        ' The statement runs as a non-query on TCDataSource. Its text is returned so the caller
        ' can see exactly which filters the view now carries.
        clsDataAccessFunctions.UpdateData(ssql.ToString, "TCDataSource")
        Return ssql.ToString
    End Function


End Class
