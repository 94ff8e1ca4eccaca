' Builds and runs the query for the sanction report, selecting proposal rows from the JNNURM
' proposal view joined to the record-location view and returning them as a DataSet read from the
' TC data source. The data-source type chooses between two select lists, while the filter,
' date-range, grouping and sort steps are the same in both branches and are appended in SQL clause
' order. The private column-list check runs last and decides whether the caller's sort text is
' placed into the ORDER BY.
Imports RALNETEC.DataAccess
Imports System.Text
Imports System.Text.RegularExpressions

Partial Public Class Reports

#Region "JNNURMsanction Report"

    ''' <summary>
    ''' Each string filter is skipped when its value is "ALL", matched with IN when it holds a comma
    ''' and with equality otherwise; the defaults "BP" and "RT" filter by department and case track
    ''' unless the caller passes "ALL". On any exception the error is logged and the function
    ''' returns Nothing, because no value is assigned before the Catch.
    ''' </summary>
    Public Function GetJnnurmSanction(Optional ByVal sDeptNm As String = "BP", Optional ByVal sPropTyp As String = "ALL", Optional ByVal sCaseTrack As String = "RT", Optional ByVal sCaseType As String = "ALL", Optional ByVal sBCPNO As String = "ALL", Optional ByVal sArea As String = "ALL", Optional ByVal lBIID As Long = -1, Optional ByVal lAEIID As Long = -1, Optional ByVal iDateType As Reports.DateType = DateType.SanctionedDate, Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal iReportType As Reports.ReportType = Reports.ReportType.MonthWiseSanctionReport, Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As Reports.SortOrd = Reports.SortOrd.ASCENDING, Optional ByVal piPlotArea As Double = 0, Optional ByVal piPlotSize As Double = 1000, Optional ByVal psProposedProject As String = "ALL") As System.Data.DataSet
        Dim loStrBuilder As New System.Text.StringBuilder
        Dim ld As DataSet
        Try
            Dim lsDataSourceType As String        'Used to get the connection type
            ' Must list every column in both SELECT lists except the non-Oracle PropertyAddress
            ' expression. The select has no aggregates, so grouping on all of them merges
            ' identical rows instead of summing. A column added to a SELECT but not here makes the
            ' grouped report types fail.
            Dim lsGroupColumns As String = " ProposalID, CCno, SanctionDate, BCPNo, CaseType, ProposalDate, Area, OwnerName, ArchitectName, SurveyNo, PlotNo, HissaNo, CTSNo, FinalPlotNo, SocietyName, PlotArea, BIID, BIName, AEID, ProposalType, " &
                " PinCode1, PinCode2, Ward, RevNo, CurrentActive, PrevSanctionID, AEName, LocationShortName, LocationName, AutoDCRKey, NoOfSheet, FSI, Tenaments, ResidentialArea, NonResidentialArea, ProfOffices, Offices, Shops, Units, BuildingHeight, NoBasement "

            loStrBuilder = New System.Text.StringBuilder
            ' Upper-cased so the dialect test below does not depend on how the configuration
            ' spells the type.
            lsDataSourceType = UCase(clsDataAccessFunctions.GetDataSourceType)

            ' Only the Oracle branch leaves null SanctionDate and AutoDCRKey as they are and omits
            ' PropertyAddress, so callers that read PropertyAddress only get it from the other
            ' branch.
            If (lsDataSourceType = "ORACLE") Then

                loStrBuilder.Append(" SELECT  ProposalID, " & vbCrLf &
                    " CCno,  " & vbCrLf &
                    " SanctionDate,   " & vbCrLf &
                    " BCPNo,   " & vbCrLf &
                    " CaseType,   " & vbCrLf &
                    " ProposalDate,   " & vbCrLf &
                    " Area,   " & vbCrLf &
                    " OwnerName,   " & vbCrLf &
                    " ArchitectName ,   " & vbCrLf &
                    " SurveyNo,   " & vbCrLf &
                    " PlotNo,   " & vbCrLf &
                    " HissaNo,   " & vbCrLf &
                    " CTSNo,   " & vbCrLf &
                    " FinalPlotNo,   " & vbCrLf &
                    " SocietyName,   " & vbCrLf &
                    " PlotArea,   " & vbCrLf &
                    " BIID,   " & vbCrLf &
                    " BIName,   " & vbCrLf &
                    " AEID,   " & vbCrLf &
                    " ProposalType,   " & vbCrLf &
                    " PinCode1,   " & vbCrLf &
                    " PinCode2,   " & vbCrLf &
                    " Ward,   " & vbCrLf &
                    " RevNo,   " & vbCrLf &
                    " CurrentActive,   " & vbCrLf &
                    " PrevSanctionID,   " & vbCrLf &
                    " AEName,LocationShortName, LocationName,AutoDCRKey,NoOfSheet, " & vbCrLf &
                    " FSI, Tenaments, ResidentialArea, NonResidentialArea, ProfOffices, Offices, Shops, Units, BuildingHeight,NoBasement ")

                ' Both views are qualified with their own database name plus the DBUser prefix, so
                ' one statement sent to the TC data source can join across the two databases.
                loStrBuilder.Append(" From ").Append(msTCDataBaseName).Append("." & clsDataAccessFunctions.DBUser & "vw_JNNURM PROP, ").Append(msDataBaseName).Append("." & clsDataAccessFunctions.DBUser & "vw_RecordLocation RL ")
                ' The join condition is written first so that every later filter can begin with "
                ' AND ".
                loStrBuilder.Append(" Where PROP.Area = RL.LocationID ")

                ' This comparison is case-sensitive, unlike the others: only exactly "ALL" skips
                ' it. Any other value becomes a prefix match, e.g. "BP/12" gives BCPNo LIKE
                ' 'BP/12%'.
                If (sBCPNO <> "ALL") Then
                    loStrBuilder.Append(" AND BCPNo LIKE '" & Replace(sBCPNO, "'", "''") & "%'")
                End If

                ' Mode 0 adds no plot filter, 1 keeps plots up to the size and 2 keeps larger
                ' ones; any other value also adds nothing. With the default size, mode 1 appends
                ' "AND PlotArea <= 1000".
                If (piPlotArea <> 0) Then
                    If (piPlotArea = 1) Then
                        loStrBuilder.Append(" AND PlotArea <= ").Append(piPlotSize)
                    ElseIf (piPlotArea = 2) Then
                        loStrBuilder.Append(" AND PlotArea > ").Append(piPlotSize)
                    End If
                End If
                ' UCase makes "all" or "All" skip the filter as well.
                If (UCase(sDeptNm) <> "ALL") Then
                    ' GetComma doubles quotes and builds the IN list. Without a comma, the
                    ' value is compared with a single equality.
                    If (InStr(1, sDeptNm, ",") > 0) Then
                        sDeptNm = GetComma(sDeptNm)
                        loStrBuilder.Append(" AND PROP.CaseDept in (").Append(sDeptNm).Append(")")
                    Else
                        loStrBuilder.Append(" AND PROP.CaseDept ='").Append(Replace(sDeptNm, "'", "''")).Append("'")
                    End If
                End If
                If (UCase(psProposedProject) <> "ALL") Then
                    If (InStr(1, psProposedProject, ",") > 0) Then
                        psProposedProject = GetComma(psProposedProject)
                        loStrBuilder.Append(" AND PROP.ProposedProject in (").Append(psProposedProject).Append(")")
                    Else
                        loStrBuilder.Append(" AND PROP.ProposedProject ='").Append(Replace(psProposedProject, "'", "''")).Append("'")
                    End If
                End If
                If (UCase(sCaseTrack) <> "ALL") Then
                    If (InStr(1, sCaseTrack, ",") > 0) Then
                        sCaseTrack = GetComma(sCaseTrack)
                        loStrBuilder.Append(" AND PROP.CaseTrack in (").Append(sCaseTrack).Append(")")
                    Else
                        loStrBuilder.Append(" AND PROP.CaseTrack ='").Append(Replace(sCaseTrack, "'", "''")).Append("'")
                    End If
                End If

                If (UCase(sArea) <> "ALL") Then
                    If (InStr(1, sArea, ",") > 0) Then
                        sArea = GetComma(sArea)
                        loStrBuilder.Append(" AND PROP.Area in (").Append(sArea).Append(")")
                    Else
                        loStrBuilder.Append(" AND PROP.Area ='").Append(Replace(sArea, "'", "''")).Append("'")
                    End If
                End If

                ' Both 0 and -1 mean no inspector or engineer filter; the ids are numeric, so they
                ' are appended without quotes.
                If (lBIID <> 0 And lBIID <> -1) Then loStrBuilder.Append(" AND PROP.BIID =").Append(lBIID)
                If (lAEIID <> 0 And lAEIID <> -1) Then loStrBuilder.Append(" AND PROP.AEID=").Append(lAEIID)
                If (UCase(sPropTyp) <> "ALL") Then
                    If (InStr(1, sPropTyp, ",") > 0) Then
                        sPropTyp = GetComma(sPropTyp)
                        loStrBuilder.Append(" AND PROP.ProposalType  in (").Append(sPropTyp).Append(")")
                    Else
                        loStrBuilder.Append(" AND PROP.ProposalType ='").Append(Replace(sPropTyp, "'", "''")).Append("'")
                    End If
                End If

                If (UCase(sCaseType) <> "ALL") Then
                    If (InStr(1, sCaseType, ",") > 0) Then
                        sCaseType = GetComma(sCaseType)
                        loStrBuilder.Append(" AND PROP.CaseType  in (").Append(sCaseType).Append(")")
                    Else
                        loStrBuilder.Append(" AND PROP.CaseType ='").Append(Replace(sCaseType, "'", "''")).Append("'")
                    End If
                End If


                If Len(Trim(pdtFromDate)) = 0 Then
                    pdtFromDate = #1/1/1900#
                End If
                If Len(Trim(pdtToDate)) = 0 Then
                    pdtToDate = Now()
                End If
                ' 1/1/1900 is the "not given" value. An unset end date becomes the current time,
                ' so the default range runs from 1/1/1900 to now.
                If pdtToDate = #1/1/1900# Then
                    pdtToDate = Now()
                End If
                ' CommencementDate filters on the ApprovedDate column. A DateType value not listed
                ' here adds no date condition at all.
                Select Case iDateType
                    Case DateType.CommencementDate
                        loStrBuilder.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovedDate", " AND ", " BETWEEN "))
                    Case DateType.ProposalDate
                        loStrBuilder.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ProposalDate", " AND ", " BETWEEN "))
                    Case DateType.SanctionedDate
                        loStrBuilder.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "SanctionDate", " AND ", " BETWEEN "))

                End Select
                ' The two month-wise types also group by MonthYear and SanctionYearInt, so
                ' identical rows in different months stay separate. Report types not listed add no
                ' GROUP BY.
                Select Case iReportType
                    Case ReportType.MonthWiseSanctionReport
                        loStrBuilder.Append(" GROUP BY MonthYear,SanctionYearInt, " & lsGroupColumns)
                    Case ReportType.MonthWiseAreaSanctionReprot
                        loStrBuilder.Append(" GROUP BY MonthYear,SanctionYearInt, " & lsGroupColumns)
                    ' The sanctioned list has an empty case on purpose: it returns ungrouped rows,
                    ' so duplicates are kept.
                    Case ReportType.SanctionedList
                    Case ReportType.ZoneWiseProposalReceivedSanctioned
                        loStrBuilder.Append(" GROUP BY " & lsGroupColumns)
                End Select
            Else

                ' isnull maps a missing sanction date to 01/01/1900 and a missing AutoDCRKey to an
                ' empty string, so readers of the DataSet do not meet nulls in those two columns.
                loStrBuilder.Append(" SELECT  ProposalID, " & vbCrLf &
                    " CCno,  " & vbCrLf &
                    " isnull(SanctionDate,'01/01/1900') as SanctionDate,   " & vbCrLf &
                    " BCPNo,   " & vbCrLf &
                    " CaseType,   " & vbCrLf &
                    " ProposalDate,   " & vbCrLf &
                    " Area,   " & vbCrLf &
                    " OwnerName,   " & vbCrLf &
                    " ArchitectName ,   " & vbCrLf &
                    " SurveyNo,   " & vbCrLf &
                    " PlotNo,   " & vbCrLf &
                    " HissaNo,   " & vbCrLf &
                    " CTSNo,   " & vbCrLf &
                    " FinalPlotNo,   " & vbCrLf &
                    " SocietyName,   " & vbCrLf &
                    " PlotArea,   " & vbCrLf &
                    " BIID,   " & vbCrLf &
                    " BIName,   " & vbCrLf &
                    " AEID,   " & vbCrLf &
                    " ProposalType,   " & vbCrLf &
                    " PinCode1,   " & vbCrLf &
                    " PinCode2,   " & vbCrLf &
                    " Ward,   " & vbCrLf &
                    " RevNo,   " & vbCrLf &
                    " CurrentActive,   " & vbCrLf &
                    " PrevSanctionID,   " & vbCrLf &
                    " AEName,LocationShortName, LocationName,isnull(AutoDCRKey,'') as AutoDCRKey,NoOfSheet," & vbCrLf &
                    " FSI, Tenaments, ResidentialArea, NonResidentialArea, ProfOffices, Offices, Shops, Units, BuildingHeight, " & vbCrLf &
                    " dbo.getPropertyAddress(ProposalID) as PropertyAddress,NoBasement ")

                loStrBuilder.Append(" From ").Append(msTCDataBaseName).Append("." & clsDataAccessFunctions.DBUser & "vw_JNNURM PROP, ").Append(msDataBaseName).Append("." & clsDataAccessFunctions.DBUser & "vw_RecordLocation RL ")
                ' From here to the end of the branch the filters repeat the Oracle branch step for
                ' step. A change to one branch has to be made in the other too, or results will
                ' differ by database.
                loStrBuilder.Append(" Where PROP.Area = RL.LocationID ")

                If (sBCPNO <> "ALL") Then
                    loStrBuilder.Append(" AND BCPNo LIKE '" & Replace(sBCPNO, "'", "''") & "%'")
                End If

                If (piPlotArea <> 0) Then
                    If (piPlotArea = 1) Then
                        loStrBuilder.Append(" AND PlotArea <= ").Append(piPlotSize)
                    ElseIf (piPlotArea = 2) Then
                        loStrBuilder.Append(" AND PlotArea > ").Append(piPlotSize)
                    End If
                End If


                If (UCase(sDeptNm) <> "ALL") Then
                    If (InStr(1, sDeptNm, ",") > 0) Then
                        sDeptNm = GetComma(sDeptNm)
                        loStrBuilder.Append(" AND PROP.CaseDept in (").Append(sDeptNm).Append(")")
                    Else
                        loStrBuilder.Append(" AND PROP.CaseDept ='").Append(Replace(sDeptNm, "'", "''")).Append("'")
                    End If
                End If

                If (UCase(psProposedProject) <> "ALL") Then
                    If (InStr(1, psProposedProject, ",") > 0) Then
                        psProposedProject = GetComma(psProposedProject)
                        loStrBuilder.Append(" AND PROP.ProposedProject in (").Append(psProposedProject).Append(")")
                    Else
                        loStrBuilder.Append(" AND PROP.ProposedProject ='").Append(Replace(psProposedProject, "'", "''")).Append("'")
                    End If
                End If
                If (UCase(sCaseTrack) <> "ALL") Then
                    If (InStr(1, sCaseTrack, ",") > 0) Then
                        sCaseTrack = GetComma(sCaseTrack)
                        loStrBuilder.Append(" AND PROP.CaseTrack in (").Append(sCaseTrack).Append(")")
                    Else
                        loStrBuilder.Append(" AND PROP.CaseTrack ='").Append(Replace(sCaseTrack, "'", "''")).Append("'")
                    End If
                End If

                If (UCase(sArea) <> "ALL") Then
                    If (InStr(1, sArea, ",") > 0) Then
                        sArea = GetComma(sArea)
                        loStrBuilder.Append(" AND PROP.Area in (").Append(sArea).Append(")")
                    Else
                        loStrBuilder.Append(" AND PROP.Area ='").Append(Replace(sArea, "'", "''")).Append("'")
                    End If
                End If

                If (lBIID <> 0 And lBIID <> -1) Then loStrBuilder.Append(" AND PROP.BIID =").Append(lBIID)
                If (lAEIID <> 0 And lAEIID <> -1) Then loStrBuilder.Append(" AND PROP.AEID=").Append(lAEIID)
                If (UCase(sPropTyp) <> "ALL") Then
                    If (InStr(1, sPropTyp, ",") > 0) Then
                        sPropTyp = GetComma(sPropTyp)
                        loStrBuilder.Append(" AND PROP.ProposalType  in (").Append(sPropTyp).Append(")")
                    Else
                        loStrBuilder.Append(" AND PROP.ProposalType ='").Append(Replace(sPropTyp, "'", "''")).Append("'")
                    End If
                End If
                If (UCase(sCaseType) <> "ALL") Then
                    If (InStr(1, sCaseType, ",") > 0) Then
                        sCaseType = GetComma(sCaseType)
                        loStrBuilder.Append(" AND PROP.CaseType  in (").Append(sCaseType).Append(")")
                    Else
                        loStrBuilder.Append(" AND PROP.CaseType ='").Append(Replace(sCaseType, "'", "''")).Append("'")
                    End If
                End If

                ' Same sentinel handling as the Oracle branch; the range must be settled before
                ' the date filter is appended.
                If Len(Trim(pdtFromDate)) = 0 Then
                    pdtFromDate = #1/1/1900#
                End If
                If Len(Trim(pdtToDate)) = 0 Then
                    pdtToDate = Now()
                End If
                If pdtToDate = #1/1/1900# Then
                    pdtToDate = Now()
                End If
                Select Case iDateType
                    Case DateType.CommencementDate
                        loStrBuilder.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovedDate", " AND ", " BETWEEN "))
                    Case DateType.ProposalDate
                        loStrBuilder.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ProposalDate", " AND ", " BETWEEN "))
                    Case DateType.SanctionedDate
                        loStrBuilder.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "SanctionDate", " AND ", " BETWEEN "))
                End Select
                ' The grouping has to follow every WHERE condition and come before the ORDER BY
                ' appended after this block.
                Select Case iReportType
                    Case ReportType.MonthWiseSanctionReport
                        loStrBuilder.Append(" GROUP BY MonthYear,SanctionYearInt, " & lsGroupColumns)
                    Case ReportType.MonthWiseAreaSanctionReprot
                        loStrBuilder.Append(" GROUP BY MonthYear,SanctionYearInt, " & lsGroupColumns)
                    Case ReportType.SanctionedList
                    Case ReportType.ZoneWiseProposalReceivedSanctioned
                        loStrBuilder.Append(" GROUP BY " & lsGroupColumns)
                End Select
            End If

            ' A blank sort value becomes a single space, which still trims to zero length, so no
            ' ORDER BY is added and the row order is left to the database.
            If Len(Trim(psSortOnColumn)) = 0 Then
                psSortOnColumn = " "
            End If

            ' The sort text goes into the SQL unquoted, so it is used only when every
            ' comma-separated part passes IsSortColumnList. Something like "SanctionDate DESC"
            ' fails that check and drops the ORDER BY rather than the query. SortBy applies one
            ' direction to the whole list.
            If (Len(Trim(psSortOnColumn)) > 0) AndAlso IsSortColumnList(psSortOnColumn) Then
                If ((SortBy = SortOrd.ASCENDING)) Then
                    loStrBuilder.Append(" order by " & psSortOnColumn & " ASC ")
                Else
                    loStrBuilder.Append(" order by  " & psSortOnColumn & " DESC ")
                End If
            End If

            ' The empty string and Nothing are passed straight through to GetData; only the
            ' "TCDataSource" name selects the connection that runs the statement.
            ld = clsDataAccessFunctions.GetData(loStrBuilder.ToString, "", Nothing, "TCDataSource")

            Return ld

        Catch ex As Exception
            ' The logged method name does not match this function's name, so search the log by the
            ' message text as well.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetMonthWiseSanction", ex.Message)
        Finally
            ' Runs on both success and failure; the DataSet has already been handed back, so only
            ' the builder reference is released.
            loStrBuilder = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns True only when every comma-separated part is a bare, optionally dotted identifier
    ''' with surrounding spaces allowed. "SanctionDate, RL.LocationName" passes, while "SanctionDate
    ''' DESC", "1" or an empty string fail, because each part must start with a letter or underscore
    ''' and hold no inner space.
    ''' </summary>
    Private Shared Function IsSortColumnList(ByVal psColumns As String) As Boolean
        For Each lsColumn As String In psColumns.Split(","c)
            ' The ^ and $ anchors make the pattern cover the whole part, so one bad part rejects
            ' the entire list.
            If Not Regex.IsMatch(lsColumn, "^\s*[A-Za-z_][A-Za-z0-9_.]*\s*$") Then Return False
        Next
        Return True
    End Function

#End Region

End Class
