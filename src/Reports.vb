Imports System.Text

Imports RALNETEC.DataAccess.clsDataAccessFunctions


Partial Public Class Reports
#Region "Declaration"
    ''' <summary>
    ''' Resolved once per instance from the "DataSource" setting. It is the database prefix for the
    ''' message, action-item, flow and location objects, which lets one query join across databases.
    ''' </summary>
    Private msDataBaseName As String = RALNETEC.DataAccess.clsFunctions.GetDatabaseName("DataSource")
    ''' <summary>
    ''' Resolved from the "TCDataSource" setting and used as the prefix for the proposal and
    ''' efficiency objects. Every query here runs on the TCDataSource connection, so these prefixes
    ''' are what let the site-visit and efficiency queries reach the other database.
    ''' </summary>
    Private msTCDataBaseName As String = RALNETEC.DataAccess.clsFunctions.GetDatabaseName("TCDataSource")
    ''' <summary>
    ''' Shared, so one value is seen by every Reports instance in the process.
    ''' </summary>
    Public Shared isBudgetHead As Boolean

#End Region

#Region "Constructor and Destructor"

#End Region

#Region "Properties"

#End Region

#Region "Procedures and Functions"

#Region "Site Visit Report"

    ''' <summary>
    ''' Returns site-visit action items joined to their proposals. Each string filter treats "ALL"
    ''' (any case) as no filter, a value containing a comma as an IN list, and anything else as one
    ''' quoted equality. On any exception the error is logged and the function ends without a
    ''' Return, so the caller receives Nothing rather than an empty DataSet.
    ''' </summary>
    Public Function GetSiteVisiteReport(Optional ByVal sDeptNm As String = "BP", _
                               Optional ByVal sPropTyp As String = "ALL", _
                               Optional ByVal sCaseTrack As String = "RT", _
                               Optional ByVal sInwardType As String = "ALL", _
                               Optional ByVal lBIID As Long = -1, _
                               Optional ByVal sArea As String = "ALL", _
                               Optional ByVal iDateType As DateType = DateType.SiteVisitDate, _
                               Optional ByVal pdtFromDate As Date = #1/1/1900#, _
                               Optional ByVal pdtToDate As Date = #1/1/1900#, _
                              Optional ByVal psSortOnColumn As String = " SiteVisitDueDate ", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING, _
                              Optional ByVal piPlotArea As Integer = 0) As DataSet

        Dim sSQL As New StringBuilder
        Try
            sSQL.Append(" SELECT ")
            sSQL.Append(" M1.MsgId, ")
            ' ISNULL turns missing proposal fields into empty strings, so callers see no DBNull in
            ' these text columns.
            sSQL.Append(" ISNULL(PROP.BCPNo, '') AS BcpNo, ")
            sSQL.Append(" ISNULL(PROP.TempNo, '') AS TempNo, ")
            sSQL.Append(" ISNULL(PROP.PlotNo, '') AS PlotNo,  ")
            sSQL.Append(" ISNULL(PROP.HissaNo, '') AS HissaNo, ")
            sSQL.Append(" ISNULL(PROP.TikaNo, '') AS SurveyNo, ")
            sSQL.Append(" ISNULL(PROP.GutNo, '') AS SocietyName, ")
            sSQL.Append(" ISNULL(PROP.CTSNo, '') AS CTSNo, ")
            sSQL.Append(" ISNULL(PROP.FinalPlotNo, '') AS FinalPlotNo, ")
            sSQL.Append(" ISNULL(PROP.DEId, '') AS BIId, ")
            sSQL.Append(" ISNULL(PROP.DEName, '') AS BIName, ")
            sSQL.Append(" ISNULL(PROP.EEId, '') AS AEId, ")
            sSQL.Append(" ISNULL(PROP.EEName, '') AS AEName, ")
            sSQL.Append(" ISNULL(MA.Details, '') AS ReasonForDelay," & vbTab)
            ' A missing inward date is reported as 1/1/1900, the same value the date parameters
            ' use to mean "not supplied".
            sSQL.Append(" isnull(PROP.InwardDate,'01/01/1900') as InwardDate, ")
            sSQL.Append(" MA.StartDate as SiteVisitDueDate , ")
            sSQL.Append(" MA.EndDate as SiteVisitCompetedOn ")
            ' Correlated subquery: each action item shows the Remarks of its newest Message_FLow
            ' row (highest FlowID), or an empty string when it has no flow rows.
            sSQL.Append(" ,isNull((SELECT top 1 Remarks FROM ").Append(msDataBaseName).Append("." & DBUser & "Message_FLow MF WHERE MF.Msgid = MA.ActionID order by FlowID Desc ),'') as Remarks ")
            sSQL.Append(" FROM ")
            ' These are comma joins, and the WHERE conditions that follow supply the join keys.
            ' Dropping either of the first two conditions would turn the query into a cross
            ' product.
            sSQL.Append(msDataBaseName).Append("." & DBUser & "Message M1, ")
            sSQL.Append(msTCDataBaseName).Append("." & DBUser & "BPPMC_TemplateProposals PROP, ")
            sSQL.Append(msDataBaseName).Append("." & DBUser & "Message$ActionItem MA ")
            sSQL.Append(" WHERE ")
            sSQL.Append(" M1.MsgId = PROP.ActionID And ")
            sSQL.Append(" MA.ActionID = M1.MsgId ")
            ' These fixed class, subclass, type and subtype values together select the one message
            ' kind this report covers; ActionStatus is further limited to 1 and 2.
            sSQL.Append(" AND M1.MsgClsId = 6 ")
            sSQL.Append(" AND M1.MsgSubClsId = 1 ")
            sSQL.Append(" AND M1.MsgTypId = 6 ")
            sSQL.Append(" AND M1.MsgSubTypId = 0 ")
            sSQL.Append(" AND MA.ActionStatus in (1,2) ")
            ' Multi-value input goes through GetComma and is placed inside IN (...). A single
            ' value has each apostrophe doubled so it stays inside its quoted literal, e.g.
            ' O'Brien becomes 'O''Brien'. The same pattern repeats for case track, area, case type
            ' and proposal type.
            If UCase(sDeptNm) <> "ALL" Then
                If InStr(1, sDeptNm, ",") > 0 Then
                    sDeptNm = GetComma(sDeptNm)
                    sSQL.Append(" AND PROP.CaseDept in (").Append(sDeptNm).Append(")")
                Else
                    sSQL.Append(" AND PROP.CaseDept ='").Append(Replace(sDeptNm, "'", "''")).Append("'")
                End If
            End If
            If UCase(sCaseTrack) <> "ALL" Then
                If InStr(1, sCaseTrack, ",") > 0 Then
                    sCaseTrack = GetComma(sCaseTrack)
                    sSQL.Append(" AND PROP.CaseTrack in (").Append(sCaseTrack).Append(")")
                Else
                    sSQL.Append(" AND PROP.CaseTrack ='").Append(Replace(sCaseTrack, "'", "''")).Append("'")
                End If
            End If
            If UCase(sArea) <> "ALL" Then
                If InStr(1, sArea, ",") > 0 Then
                    sArea = GetComma(sArea)
                    sSQL.Append(" AND PROP.AreaCode in (").Append(sArea).Append(")")
                Else
                    sSQL.Append(" AND PROP.AreaCode ='").Append(Replace(sArea, "'", "''")).Append("'")
                End If
            End If
            If UCase(sInwardType) <> "ALL" Then
                If InStr(1, sInwardType, ",") > 0 Then
                    sInwardType = GetComma(sInwardType)
                    sSQL.Append(" AND PROP.CaseType  in (").Append(sInwardType).Append(")")
                Else
                    sSQL.Append(" AND PROP.CaseType ='").Append(Replace(sInwardType, "'", "''")).Append("'")
                End If
            End If
            ' Both 0 and -1 mean no filter. Any other id adds an equality on PROP.DEID, the column
            ' returned as BIId.
            If lBIID <> 0 And lBIID <> -1 Then
                sSQL.Append(" AND PROP.DEID =").Append(lBIID)
            End If
            If UCase(sPropTyp) <> "ALL" Then
                If InStr(1, sPropTyp, ",") > 0 Then
                    sPropTyp = GetComma(sPropTyp)
                    sSQL.Append(" AND PROP.ProposalType  in (").Append(sPropTyp).Append(")")
                Else
                    sSQL.Append(" AND PROP.ProposalType ='").Append(Replace(sPropTyp, "'", "''")).Append("'")
                End If
            End If

            If Len(Trim(pdtFromDate)) = 0 Then pdtFromDate = #1/1/1900#
            If Len(Trim(pdtToDate)) = 0 Then pdtToDate = Now()
            ' A To date left at the 1/1/1900 default is replaced with the current time, so a call
            ' with no dates covers 1/1/1900 through now.
            If pdtToDate = #1/1/1900# Then pdtToDate = Now()
            ' Only the two listed date types add a filter; any other DateType value leaves the
            ' query with no date restriction. Site-visit dates filter on the action item's
            ' StartDate, which is the column reported as SiteVisitDueDate.
            Select Case iDateType
                Case DateType.SiteVisitDate
                    sSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "MA.StartDate", " AND ", " BETWEEN "))
                Case DateType.InwardDate
                    sSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))

            End Select
            ' An empty sort, or one rejected by IsSortColumnList, is replaced with due date then
            ' BCPNO. This query therefore always gets an ORDER BY, and caller text is appended
            ' only after passing that check.
            If Len(Trim(psSortOnColumn)) = 0 OrElse Not IsSortColumnList(psSortOnColumn) Then
                psSortOnColumn = " SiteVisitDueDate,BCPNO "
            End If
            If Len(Trim(psSortOnColumn)) > 0 Then
                If SortBy = SortOrd.ASCENDING Then
                    sSQL.Append(" order by " & psSortOnColumn & " ASC ")
                Else
                    sSQL.Append(" order by  " & psSortOnColumn & " DESC ")
                End If
            End If
            ' The query runs on the TCDataSource connection; the tables of both databases are
            ' reached through the name prefixes built above.
            Return GetData(sSQL.ToString, "", Nothing, "TCDataSource")

        Catch ex As Exception
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetSiteVisitReport", ex.Message)
        End Try
    End Function
#End Region

#Region "Scrutiny Due Rpt"
    ''' <summary>
    ''' Lists proposals that have no CCNo yet, together with a computed scrutiny due date. It uses
    ''' the same "ALL" / comma list / single value filter rules as the site-visit report. As there,
    ''' an exception is logged and Nothing is returned.
    ''' </summary>
    Public Function GetScrutinyDue(Optional ByVal sDeptNm As String = "BP", _
                            Optional ByVal sPropTyp As String = "ALL", _
                               Optional ByVal sCaseTrack As String = "RT", _
                            Optional ByVal sInwardType As String = "ALL", _
                            Optional ByVal lBIID As Long = 0, _
                            Optional ByVal sArea As String = "ALL", _
                            Optional ByVal iDateType As DateType = DateType.InwardDate, _
                            Optional ByVal pdtFromDate As Date = #1/1/1900#, _
                            Optional ByVal pdtToDate As Date = #1/1/1900#, _
                            Optional ByVal psSortOnColumn As String = " BCPNO ", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING, Optional ByVal sBCPNO As String = "ALL", Optional ByVal piPlotArea As Integer = 0, Optional ByVal pdMinPlotSize As Double = 0, Optional ByVal pdMaxPlotSize As Double = 1000, Optional ByVal pbMaxPlotValue As Boolean = False) As DataSet
        Dim sSQL As New StringBuilder
        Try
            sSQL.Append(" SELECT  ")
            sSQL.Append(" PROP.ProposalID,PROP.DocId,    ")
            sSQL.Append(" PROP.BCPNo,PROP.TempNo,PROP.InwardDate,     ")
            ' The due date is the inward date plus 16 days, moved forward by dbo.getHoliday's
            ' count for the span from the inward date to that day, and the result is passed
            ' through dbo.isWorkingDay. Example: inward 1 March gives 17 March; if getHoliday
            ' returns 2, then 19 March goes to isWorkingDay.
            sSQL.Append(" dbo.isWorkingDay(dateadd(d,dbo.getHoliday(InwardDate,DATEADD(d, 16, PROP.InwardDate)),DATEADD(d, 16, PROP.InwardDate))) as ScrutinyDueDate ,   ")
            sSQL.Append(" PROP.DEId as BIId, PROP.DEName as BIName,")
            sSQL.Append(" PROP.EEId as AEId, PROP.EEName as AEName,")
            sSQL.Append(" PROP.PlotNo as SurveyNo, PROP.HissaNo,")
            sSQL.Append(" PROP.TikaNo as PlotNo, PROP.GutNo as SocietyName,")
            sSQL.Append(" PROP.CTSNo, PROP.FinalPlotNo,")
            ' The three intermediate steps of the due-date calculation are also returned, so the
            ' way ScrutinyDueDate was reached can be checked row by row.
            sSQL.Append(" DATEADD(d, 16, PROP.InwardDate) AS ScrutinyDueDateAdded16,   ")
            sSQL.Append(" dbo.getHoliday(InwardDate,DATEADD(d, 16, PROP.InwardDate)) as HolidayCount,    ")
            sSQL.Append(" dateadd(d,dbo.getHoliday(InwardDate,DATEADD(d, 16, PROP.InwardDate)),DATEADD(d, 16, PROP.InwardDate)) as ScrutinyDateAdded16AddHoliday ,    ")
            sSQL.Append(" PROP.CaseDept, PROP.CaseTrack,    ")
            sSQL.Append(" PROP.AreaCode, PROP.CaseType,    ")
            sSQL.Append(" PROP.ProposalType, isNull(Sanct.CCNo,'') as CCNo   ")
            sSQL.Append(" FROM  ")
            ' Unlike the other two reports, these table names carry no database prefix, so they
            ' resolve in the default database of the TCDataSource connection.
            sSQL.Append(" BPPMC_TemplateProposals PROP LEFT OUTER JOIN   ")
            sSQL.Append(" BPPMC_TemplateSanctions Sanct ON PROP.ProposalID = Sanct.ProposalID   ")
            sSQL.Append(" WHERE   ")
            ' The outer join keeps proposals that have no sanction row. With the CCNo test, a
            ' proposal is listed when it has no sanction row at all or its sanction has a null or
            ' empty CCNo.
            sSQL.Append(" PROP.ProposalID <> -1  AND   ")
            sSQL.Append(" isNull(Sanct.CCNo,'') = ''   ")

            If UCase(sDeptNm) <> "ALL" Then
                If InStr(1, sDeptNm, ",") > 0 Then
                    sDeptNm = GetComma(sDeptNm)
                    sSQL.Append(" AND PROP.CaseDept in (").Append(sDeptNm).Append(")")
                Else
                    sSQL.Append(" AND PROP.CaseDept ='").Append(Replace(sDeptNm, "'", "''")).Append("'")
                End If
            End If
            If UCase(sCaseTrack) <> "ALL" Then
                If InStr(1, sCaseTrack, ",") > 0 Then
                    sCaseTrack = GetComma(sCaseTrack)
                    sSQL.Append(" AND PROP.CaseTrack in (").Append(sCaseTrack).Append(")")
                Else
                    sSQL.Append(" AND PROP.CaseTrack ='").Append(Replace(sCaseTrack, "'", "''")).Append("'")
                End If
            End If
            If UCase(sArea) <> "ALL" Then
                If InStr(1, sArea, ",") > 0 Then
                    sArea = GetComma(sArea)
                    sSQL.Append(" AND PROP.AreaCode in (").Append(sArea).Append(")")
                Else
                    sSQL.Append(" AND PROP.AreaCode ='").Append(Replace(sArea, "'", "''")).Append("'")
                End If
            End If
            If UCase(sInwardType) <> "ALL" Then
                If InStr(1, sInwardType, ",") > 0 Then
                    sInwardType = GetComma(sInwardType)
                    sSQL.Append(" AND PROP.CaseType  in (").Append(sInwardType).Append(")")
                Else
                    sSQL.Append(" AND PROP.CaseType ='").Append(Replace(sInwardType, "'", "''")).Append("'")
                End If
            End If
            ' Here the default is 0 and only 0 means "any", so a -1 passed in adds PROP.BIID = -1.
            ' This report filters on BIID, while the other two filter on DEID.
            If lBIID <> 0 Then
                sSQL.Append(" AND PROP.BIID =").Append(lBIID)
            End If
            If UCase(sPropTyp) <> "ALL" Then
                If InStr(1, sPropTyp, ",") > 0 Then
                    sPropTyp = GetComma(sPropTyp)
                    sSQL.Append(" AND PROP.ProposalType  in (").Append(sPropTyp).Append(")")
                Else
                    sSQL.Append(" AND PROP.ProposalType ='").Append(Replace(sPropTyp, "'", "''")).Append("'")
                End If
            End If
            ' The plot-area filter applies only when piPlotArea is non-zero. With pbMaxPlotValue
            ' set, only the lower bound is used and it is inclusive. Otherwise the range is
            ' exclusive at the bottom and inclusive at the top: min 100 and max 200 keep 150 and
            ' 200 but drop 100.
            If piPlotArea <> 0 Then
                If pbMaxPlotValue Then
                    sSQL.Append(" AND PlotArea >= ").Append(pdMinPlotSize)
                Else
                    sSQL.Append(" AND PlotArea > ").Append(pdMinPlotSize).Append(" AND PlotArea <= ").Append(pdMaxPlotSize)
                End If
            End If
            If Len(Trim(pdtFromDate)) = 0 Then pdtFromDate = #1/1/1900#
            If Len(Trim(pdtToDate)) = 0 Then pdtToDate = Now()
            If pdtToDate = #1/1/1900# Then pdtToDate = Now()
            Select Case iDateType
                ' WHERE cannot refer to the SELECT alias ScrutinyDueDate, so the full due-date
                ' expression is repeated here. Any change to the calculation above must be made in
                ' both places.
                Case DateType.ScrutinyDueDate
                    sSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "dbo.isWorkingDay(dateadd(d,dbo.getHoliday(InwardDate,DATEADD(d, 16, PROP.InwardDate)),DATEADD(d, 16, PROP.InwardDate)))", " AND ", " BETWEEN "))
                Case DateType.InwardDate
                    sSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))
            End Select

            ' A blank value is treated like "ALL". A list gives exact matches through IN. A single
            ' value is a prefix match against either BCPNo or TempNo, so "BP12" also finds "BP123"
            ' and any temporary number starting with BP12.
            If UCase(sBCPNO) <> "ALL" And Len(Trim(sBCPNO)) <> 0 Then
                If InStr(1, sBCPNO, ",") > 0 Then
                    sBCPNO = GetComma(sBCPNO)
                    sSQL.Append(" AND PROP.BCPNo in (").Append(sBCPNO).Append(")")
                Else
                    sBCPNO = Replace(sBCPNO, "'", "''")
                    sSQL.Append(" AND ( PROP.BCPNo Like '").Append(sBCPNO).Append("%' OR PROP.TempNo Like '").Append(sBCPNO).Append("%')")
                End If
            End If

            ' Falls back to due date then BCPNO. ORDER BY may use the ScrutinyDueDate alias even
            ' though WHERE cannot.
            If Len(Trim(psSortOnColumn)) = 0 OrElse Not IsSortColumnList(psSortOnColumn) Then
                psSortOnColumn = " ScrutinyDueDate,BCPNO "
            End If
            If Len(Trim(psSortOnColumn)) > 0 Then
                If SortBy = SortOrd.ASCENDING Then
                    sSQL.Append(" order by " & psSortOnColumn & " ASC ")
                Else
                    sSQL.Append(" order by  " & psSortOnColumn & " DESC ")
                End If
            End If
            Return GetData(sSQL.ToString, "", Nothing, "TCDataSource")

        Catch ex As Exception
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetScrutinyDue", ex.Message)
        Finally
            sSQL = Nothing
        End Try

    End Function
#End Region

#Region "Efficiency Report"
    ''' <summary>
    ''' Returns approval-time efficiency from vw_Efficiency joined to record locations. With
    ''' blnDetails False the rows are grouped per area, engineers, track and department; with
    ''' blnDetails True there is one row per case. Filter rules match the other reports, and both 0
    ''' and -1 mean "any" for the two ids. Errors are logged and Nothing is returned.
    ''' </summary>
    Public Function GetEfficiency(Optional ByVal sDeptNm As String = "BP", _
                                 Optional ByVal sPropTyp As String = "ALL", _
                                 Optional ByVal sCaseTrack As String = "RT", _
                               Optional ByVal sSector As String = "ALL", _
                               Optional ByVal lBIID As Long = -1, _
                               Optional ByVal lAEIID As Long = -1, _
                               Optional ByVal iDateType As DateType = DateType.InwardDate, _
                               Optional ByVal pdtFromDate As Date = #1/1/1900#, _
                               Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal blnDetails As Boolean = False, _
                               Optional ByVal psSortOnColumn As String = " AREA ", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING) As DataSet

        Dim sbSQL As New StringBuilder
        Dim dsBudget As New DataSet
        Dim dsTmp As New DataSet
        Try
            sbSQL = New StringBuilder
            If blnDetails = False Then
                sbSQL.Append(" Select ")
                sbSQL.Append(" Area, DEName, EEName,  ")
                sbSQL.Append(" sum(TotalCasesApproved) as TotalApproved ,  ")
                ' The average time is the group's total approval time divided by its total
                ' approved cases.
                sbSQL.Append(" convert(float(53),sum(TimeTakenForApproval)/sum(TotalCasesApproved)) as AverageTimeTaken,  ")
                ' Efficiency is 25 divided by the average time, times 100. An average of 25 scores
                ' 100, and an average of 50 scores 50 (e.g. 10 cases taking 500 in total). A group
                ' whose total time is 0 gets the fixed score 2500 instead of dividing by the
                ' average.
                sbSQL.Append(" Efficiency = case sum(TimeTakenForApproval) WHEN 0 then 25 * 100  ")
                sbSQL.Append(" Else  ")
                sbSQL.Append(" (25/ convert(float(24), (sum(TimeTakenForApproval) / sum(TotalCasesApproved) ))) * 100 END ,  ")
                sbSQL.Append(" sum(TimeTakenForApproval) as TotalAppTime ,  ")
                sbSQL.Append(" CaseTrack,  ")
                sbSQL.Append(" CaseDept, DEID, EEID, LocationName, LocationShortName, sum(Holidays) as Holidays , sum(TimeTakenForApprovalIncHoliday) as  TimeTakenForApprovalIncHoliday   ")
                ' The efficiency view comes from the TCDataSource database and the location view
                ' from the DataSource database; the WHERE clause joins them on area equal to
                ' location id.
                sbSQL.Append(" From ").Append(msTCDataBaseName).Append("." & DBUser & "vw_Efficiency PROP, ").Append(msDataBaseName).Append("." & DBUser & "vw_RecordLocation RL ")
                sbSQL.Append(" Where PROP.Area = RL.LocationID ")
            Else
                sbSQL.Append(" Select ")
                sbSQL.Append(" Area, BcpNo, DEName, EEName, ApprovedDate , ProposalInwardDate, ")
                sbSQL.Append(" TimeTakenForApproval, ")
                sbSQL.Append(" CaseTrack, ")
                sbSQL.Append(" CaseDept, DEID, EEID, LocationName, LocationShortName ")
                sbSQL.Append(" From ").Append(msTCDataBaseName).Append("." & DBUser & "vw_Efficiency PROP, ").Append(msDataBaseName).Append("." & DBUser & "vw_RecordLocation RL ")
                sbSQL.Append(" Where PROP.Area = RL.LocationID ")
            End If

            If UCase(sDeptNm) <> "ALL" Then
                If InStr(1, sDeptNm, ",") > 0 Then
                    sDeptNm = GetComma(sDeptNm)
                    sbSQL.Append(" AND PROP.CaseDept in (").Append(sDeptNm).Append(")")
                Else
                    sbSQL.Append(" AND PROP.CaseDept ='").Append(Replace(sDeptNm, "'", "''")).Append("'")
                End If
            End If
            If UCase(sCaseTrack) <> "ALL" Then
                If InStr(1, sCaseTrack, ",") > 0 Then
                    sCaseTrack = GetComma(sCaseTrack)
                    sbSQL.Append(" AND PROP.CaseTrack in (").Append(sCaseTrack).Append(")")
                Else
                    sbSQL.Append(" AND PROP.CaseTrack ='").Append(Replace(sCaseTrack, "'", "''")).Append("'")
                End If
            End If
            ' The sector filter is applied to PROP.Area, the same column used for the location
            ' join.
            If UCase(sSector) <> "ALL" Then
                If InStr(1, sSector, ",") > 0 Then
                    sSector = GetComma(sSector)
                    sbSQL.Append(" AND PROP.Area in (").Append(sSector).Append(")")
                Else
                    sbSQL.Append(" AND PROP.Area  ='").Append(Replace(sSector, "'", "''")).Append("'")
                End If
            End If

            If lBIID <> 0 And lBIID <> -1 Then
                sbSQL.Append(" AND PROP.DEID =").Append(lBIID)
            End If
            If lAEIID <> 0 And lAEIID <> -1 Then
                sbSQL.Append(" AND PROP.EEID=").Append(lAEIID)
            End If
            If UCase(sPropTyp) <> "ALL" Then
                If InStr(1, sPropTyp, ",") > 0 Then
                    sPropTyp = GetComma(sPropTyp)
                    sbSQL.Append(" AND PROP.ProposalType  in (").Append(sPropTyp).Append(")")
                Else
                    sbSQL.Append(" AND PROP.ProposalType ='").Append(Replace(sPropTyp, "'", "''")).Append("'")
                End If
            End If

            If Len(Trim(pdtFromDate)) = 0 Then pdtFromDate = #1/1/1900#
            If Len(Trim(pdtToDate)) = 0 Then pdtToDate = Now()
            If pdtToDate = #1/1/1900# Then pdtToDate = Now()
            ' Approved, inward and sanction dates map to view columns; any other DateType adds no
            ' date filter.
            Select Case iDateType
                Case DateType.ApprovedDate
                    sbSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovedDate", " AND ", " BETWEEN "))
                Case DateType.InwardDate
                    sbSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ProposalInwardDate", " AND ", " BETWEEN "))
                Case DateType.SanctionDate
                    sbSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "SanctionDate", " AND ", " BETWEEN "))
            End Select
            ' GROUP BY is needed only in summary mode, where the select list mixes sums with plain
            ' columns. It must follow all WHERE filters and precede ORDER BY, which is why it is
            ' appended here. Every non-aggregated column selected in the summary branch must stay
            ' in this list.
            If blnDetails = False Then
                sbSQL.Append("  Group by AREA,DEName, EEName, CaseTrack, CaseDept, DEID, EEID ,  LocationName, LocationShortName")
            End If
            ' Unlike the other two reports there is no fallback sort, so an empty or rejected
            ' column list returns rows in no guaranteed order. In summary mode the sort column
            ' must be a grouped column or a select alias.
            If Len(Trim(psSortOnColumn)) > 0 AndAlso IsSortColumnList(psSortOnColumn) Then
                If SortBy = SortOrd.ASCENDING Then
                    sbSQL.Append(" order by " & psSortOnColumn & " ASC ")
                Else
                    sbSQL.Append(" order by  " & psSortOnColumn & " DESC ")
                End If
            End If
            Return GetData(sbSQL.ToString, "", Nothing, "TCDataSource")


        Catch ex As Exception
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetEfficiency", ex.Message)
        Finally
            sbSQL = Nothing
        End Try
    End Function
#End Region

#End Region

End Class
