Imports System.Text
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.BPAMS.CLS
Imports RALNETEC.DataAccess


Partial Public Class Reports


    ''' <summary>
    ''' Builds and runs report queries over proposal records and returns the rows as DataSets. The
    ''' sanction report picks one of two column lists depending on the data source type, then
    ''' appends optional filters, a date-range clause and an optional ORDER BY to one StringBuilder
    ''' before passing the text to GetData. The file-status listing joins template proposals to
    ''' their drawing status and filters by status lists and inward date. Sentinel values such as
    ''' "ALL", -1, 0 or 1/1/1900 mean "no filter" or "use the default". Both methods log any
    ''' exception through ErrorLog and return Nothing rather than rethrowing.
    ''' </summary>
    Public Function GetJnnurmSanction_IMC(Optional ByVal sDeptNm As String = "BP", Optional ByVal sPropTyp As String = "ALL", Optional ByVal sCaseTrack As String = "RT", Optional ByVal sCaseType As String = "ALL", Optional ByVal sBCPNO As String = "ALL", Optional ByVal sArea As String = "ALL", Optional ByVal lBIID As Long = -1, Optional ByVal lAEIID As Long = -1, Optional ByVal iDateType As DateType = DateType.SanctionedDate, Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal iReportType As ReportType = ReportType.MonthWiseSanctionReport, Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING, Optional ByVal piPlotArea As Double = 0, Optional ByVal piPlotSize As Double = 1000, Optional ByVal psProposedProject As String = "ALL") As DataSet
        Dim strSqlString As New StringBuilder
        Try
            Dim dsJnnurmSanction As DataSet
            strSqlString = New StringBuilder
            ' The source type is upper-cased, so "oracle" and "Oracle" also take the first branch;
            ' any other value uses the second column list, which calls dbo functions.
            Dim strSQLForDataBase As String = UCase(GetDataSourceType())
            If strSQLForDataBase = "ORACLE" Then
                ' The Oracle column list has no null substitution and no floor or basement
                ' columns, so callers that bind FloorCount or IsBasement get those fields only
                ' from the other branch.
                strSqlString.Append(" SELECT  ProposalID, " & ControlChars.CrLf & _
                                        " CCno,  " & ControlChars.CrLf & _
                                        " SanctionDate,   " & ControlChars.CrLf & _
                                        " BCPNo,   " & ControlChars.CrLf & _
                                        " CaseType,   " & ControlChars.CrLf & _
                                        " ProposalDate,   " & ControlChars.CrLf & _
                                        " Area,   " & ControlChars.CrLf & _
                                        " OwnerName,   " & ControlChars.CrLf & _
                                        " ArchitectName ,   " & ControlChars.CrLf & _
                                        " SurveyNo,   " & ControlChars.CrLf & _
                                        " PlotNo,   " & ControlChars.CrLf & _
                                        " HissaNo,   " & ControlChars.CrLf & _
                                        " CTSNo,   " & ControlChars.CrLf & _
                                        " FinalPlotNo,   " & ControlChars.CrLf & _
                                        " SocietyName,   " & ControlChars.CrLf & _
                                        " PlotArea,   " & ControlChars.CrLf & _
                                        " BIID,   " & ControlChars.CrLf & _
                                        " BIName,   " & ControlChars.CrLf & _
                                        " AEID,   " & ControlChars.CrLf & _
                                        " ProposalType,   " & ControlChars.CrLf & _
                                        " PinCode1,   " & ControlChars.CrLf & _
                                        " PinCode2,   " & ControlChars.CrLf & _
                                        " Ward,   " & ControlChars.CrLf & _
                                        " RevNo,   " & ControlChars.CrLf & _
                                        " CurrentActive,   " & ControlChars.CrLf & _
                                        " PrevSanctionID,   " & ControlChars.CrLf & _
                                        " AEName,LocationShortName, LocationName,AutoDCRKey,NoOfSheet, " & ControlChars.CrLf & _
                                        " FSI, Tenaments, ResidentialArea, NonResidentialArea, ProfOffices, Offices, Shops, Units, BuildingHeight,ColonyName,PlotName ")
                ' Joins the JNNURM view to the location view on Area = LocationID, with each view
                ' qualified by its own database name and DBUser. The WHERE clause is opened here,
                ' so every later filter can start with AND.
                strSqlString.Append(" From ").Append(msTCDataBaseName).Append("." & DBUser & "vw_JNNURM PROP, ").Append(msDataBaseName).Append("." & DBUser & "vw_RecordLocation RL ").Append(" Where PROP.Area = RL.LocationID ")
                ' The sentinel check is case-sensitive here, unlike the other filters. Lowercase
                ' "all" becomes a prefix filter: "ABC" matches every BCPNo starting with ABC,
                ' because the trailing % is added after doubling the apostrophes.
                If Not sBCPNO = "ALL" Then
                    strSqlString.Append(" AND BCPNo LIKE '" + Replace(sBCPNO, "'", "''") + "%'")
                End If
                ' piPlotArea selects the size band. 0 means no filter, 1 means plots up to
                ' piPlotSize, and 2 means plots above it; any other value adds nothing. With the
                ' default size of 1000 and piPlotArea = 2, the clause is " AND PlotArea > 1000".
                If Not piPlotArea = 0 Then
                    If piPlotArea = 1 Then
                        strSqlString.Append(" AND PlotArea <= ").Append(piPlotSize)
                    ElseIf piPlotArea = 2 Then
                        strSqlString.Append(" AND PlotArea > ").Append(piPlotSize)
                    End If
                End If
                ' Each text filter follows the same rule. "ALL" in any case skips it. A value
                ' containing a comma goes through GetComma, and the result is placed verbatim
                ' inside IN (...). A single value is quoted, with embedded apostrophes doubled.
                If Not UCase(sDeptNm) = "ALL" Then
                    If InStr(1, sDeptNm, ",") > 0 Then
                        sDeptNm = GetComma(sDeptNm)
                        strSqlString.Append(" AND PROP.CaseDept in (").Append(sDeptNm).Append(")")
                    Else
                        strSqlString.Append(" AND PROP.CaseDept ='").Append(Replace(sDeptNm, "'", "''")).Append("'")
                    End If
                End If
                If Not UCase(psProposedProject) = "ALL" Then
                    If InStr(1, psProposedProject, ",") > 0 Then
                        psProposedProject = GetComma(psProposedProject)
                        strSqlString.Append(" AND PROP.ProposedProject in (").Append(psProposedProject).Append(")")
                    Else
                        strSqlString.Append(" AND PROP.ProposedProject ='").Append(Replace(psProposedProject, "'", "''")).Append("'")
                    End If
                End If
                ' The default sCaseTrack of "RT" means this filter is applied unless the caller
                ' passes "ALL" explicitly, so by default only that track is returned.
                If Not UCase(sCaseTrack) = "ALL" Then
                    If InStr(1, sCaseTrack, ",") > 0 Then
                        sCaseTrack = GetComma(sCaseTrack)
                        strSqlString.Append(" AND PROP.CaseTrack in (").Append(sCaseTrack).Append(")")
                    Else
                        strSqlString.Append(" AND PROP.CaseTrack ='").Append(Replace(sCaseTrack, "'", "''")).Append("'")
                    End If
                End If
                If Not UCase(sArea) = "ALL" Then
                    If InStr(1, sArea, ",") > 0 Then
                        sArea = GetComma(sArea)
                        strSqlString.Append(" AND PROP.Area in (").Append(sArea).Append(")")
                    Else
                        strSqlString.Append(" AND PROP.Area ='").Append(Replace(sArea, "'", "''")).Append("'")
                    End If
                End If
                ' Both 0 and -1 mean "any inspector"; any other id is appended as a number without
                ' quotes. For example, 25 gives " AND PROP.BIID =25".
                If lBIID <> 0 And lBIID <> -1 Then
                    strSqlString.Append(" AND PROP.BIID =").Append(lBIID)
                End If
                ' AEID uses the same 0/-1 "no filter" rule as BIID.
                If lAEIID <> 0 And lAEIID <> -1 Then
                    strSqlString.Append(" AND PROP.AEID=").Append(lAEIID)
                End If
                If Not UCase(sPropTyp) = "ALL" Then
                    If InStr(1, sPropTyp, ",") > 0 Then
                        sPropTyp = GetComma(sPropTyp)
                        strSqlString.Append(" AND PROP.ProposalType  in (").Append(sPropTyp).Append(")")
                    Else
                        strSqlString.Append(" AND PROP.ProposalType ='").Append(Replace(sPropTyp, "'", "''")).Append("'")
                    End If
                End If
                If Not UCase(sCaseType) = "ALL" Then
                    If InStr(1, sCaseType, ",") > 0 Then
                        sCaseType = GetComma(sCaseType)
                        strSqlString.Append(" AND PROP.CaseType  in (").Append(sCaseType).Append(")")
                    Else
                        strSqlString.Append(" AND PROP.CaseType ='").Append(Replace(sCaseType, "'", "''")).Append("'")
                    End If
                End If
                If Len(Trim(pdtFromDate)) = 0 Then
                    pdtFromDate = #1/1/1900#
                End If
                If Len(Trim(pdtToDate)) = 0 Then
                    pdtToDate = Now
                End If
                ' The default to-date of 1/1/1900 is replaced with the current moment, so an
                ' open-ended range runs up to now. The from-date keeps 1/1/1900, which takes in
                ' all earlier records.
                If pdtToDate = #1/1/1900# Then
                    pdtToDate = Now
                End If
                ' The date-range clause comes from clsEnums.GetDateRangeFilteration using the
                ' chosen column, " AND " as the joiner and " BETWEEN " as the operator. A DateType
                ' other than these three adds no date filter.
                Select Case iDateType
                    Case DateType.ApprovedDate
                        strSqlString.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovedDate", " AND ", " BETWEEN "))
                    Case DateType.ProposedDated
                        strSqlString.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ProposalDate", " AND ", " BETWEEN "))
                    Case DateType.SanctionedDate
                        strSqlString.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "SanctionDate", " AND ", " BETWEEN "))
                End Select
            Else
                ' This list substitutes '01/01/1900' for a null SanctionDate and an empty string
                ' for a null AutoDCRKey. It also adds FloorCount and IsBasement from dbo functions
                ' per ProposalID. IsBasement reads 'No' for 0 and 'Yes' for 1; any other result
                ' becomes NULL, since the CASE has no ELSE.
                strSqlString.Append(" SELECT  ProposalID, " & ControlChars.CrLf & _
                                        " CCno,  " & ControlChars.CrLf & _
                                        " isnull(SanctionDate,'01/01/1900') as SanctionDate,   " & ControlChars.CrLf & _
                                        " BCPNo,   " & ControlChars.CrLf & _
                                        " CaseType,   " & ControlChars.CrLf & _
                                        " ProposalDate,   " & ControlChars.CrLf & _
                                        " Area,   " & ControlChars.CrLf & _
                                        " OwnerName,   " & ControlChars.CrLf & _
                                        " ArchitectName ,   " & ControlChars.CrLf & _
                                        " SurveyNo,   " & ControlChars.CrLf & _
                                        " PlotNo,   " & ControlChars.CrLf & _
                                        " HissaNo,   " & ControlChars.CrLf & _
                                        " CTSNo,   " & ControlChars.CrLf & _
                                        " FinalPlotNo,   " & ControlChars.CrLf & _
                                        " SocietyName,   " & ControlChars.CrLf & _
                                        " PlotArea,   " & ControlChars.CrLf & _
                                        " BIID,   " & ControlChars.CrLf & _
                                        " BIName,   " & ControlChars.CrLf & _
                                        " AEID,   " & ControlChars.CrLf & _
                                        " ProposalType,   " & ControlChars.CrLf & _
                                        " PinCode1,   " & ControlChars.CrLf & _
                                        " PinCode2,   " & ControlChars.CrLf & _
                                        " Ward,   " & ControlChars.CrLf & _
                                        " RevNo,   " & ControlChars.CrLf & _
                                        " CurrentActive,   " & ControlChars.CrLf & _
                                        " PrevSanctionID,   " & ControlChars.CrLf & _
                                        " AEName,LocationShortName, LocationName,isnull(AutoDCRKey,'') as AutoDCRKey,NoOfSheet," & ControlChars.CrLf & _
                                        " FSI, Tenaments, ResidentialArea, NonResidentialArea, ProfOffices, Offices, Shops, Units, BuildingHeight,ColonyName,PlotName, " & ControlChars.CrLf & _
                                        " dbo.getNoOfFloors(ProposalID) as FloorCount,Case dbo.getBasment(ProposalID) when 0 then 'No' when 1 then 'Yes' end  as IsBasement ")
                ' The FROM clause, join and filter sequence below match the Oracle branch clause
                ' for clause, so a change to one branch needs the same change in the other.
                strSqlString.Append(" From ").Append(msTCDataBaseName).Append("." & DBUser & "vw_JNNURM PROP, ").Append(msDataBaseName).Append("." & DBUser & "vw_RecordLocation RL ").Append(" Where PROP.Area = RL.LocationID ")
                If Not sBCPNO = "ALL" Then
                    strSqlString.Append(" AND BCPNo LIKE '" + Replace(sBCPNO, "'", "''") + "%'")
                End If
                ' Same size banding as above: 1 means up to piPlotSize, 2 means above it, and 0 or
                ' other values mean no filter.
                If Not piPlotArea = 0 Then
                    If piPlotArea = 1 Then
                        strSqlString.Append(" AND PlotArea <= ").Append(piPlotSize)
                    ElseIf piPlotArea = 2 Then
                        strSqlString.Append(" AND PlotArea > ").Append(piPlotSize)
                    End If
                End If
                If Not UCase(sDeptNm) = "ALL" Then
                    If InStr(1, sDeptNm, ",") > 0 Then
                        sDeptNm = GetComma(sDeptNm)
                        strSqlString.Append(" AND PROP.CaseDept in (").Append(sDeptNm).Append(")")
                    Else
                        strSqlString.Append(" AND PROP.CaseDept ='").Append(Replace(sDeptNm, "'", "''")).Append("'")
                    End If
                End If
                If Not UCase(psProposedProject) = "ALL" Then
                    If InStr(1, psProposedProject, ",") > 0 Then
                        psProposedProject = GetComma(psProposedProject)
                        strSqlString.Append(" AND PROP.ProposedProject in (").Append(psProposedProject).Append(")")
                    Else
                        strSqlString.Append(" AND PROP.ProposedProject ='").Append(Replace(psProposedProject, "'", "''")).Append("'")
                    End If
                End If
                If Not UCase(sCaseTrack) = "ALL" Then
                    If InStr(1, sCaseTrack, ",") > 0 Then
                        sCaseTrack = GetComma(sCaseTrack)
                        strSqlString.Append(" AND PROP.CaseTrack in (").Append(sCaseTrack).Append(")")
                    Else
                        strSqlString.Append(" AND PROP.CaseTrack ='").Append(Replace(sCaseTrack, "'", "''")).Append("'")
                    End If
                End If
                If Not UCase(sArea) = "ALL" Then
                    If InStr(1, sArea, ",") > 0 Then
                        sArea = GetComma(sArea)
                        strSqlString.Append(" AND PROP.Area in (").Append(sArea).Append(")")
                    Else
                        strSqlString.Append(" AND PROP.Area ='").Append(Replace(sArea, "'", "''")).Append("'")
                    End If
                End If
                ' The 0/-1 sentinels skip the BIID and AEID filters exactly as in the Oracle
                ' branch.
                If lBIID <> 0 And lBIID <> -1 Then
                    strSqlString.Append(" AND PROP.BIID =").Append(lBIID)
                End If
                If lAEIID <> 0 And lAEIID <> -1 Then
                    strSqlString.Append(" AND PROP.AEID=").Append(lAEIID)
                End If
                If Not UCase(sPropTyp) = "ALL" Then
                    If InStr(1, sPropTyp, ",") > 0 Then
                        sPropTyp = GetComma(sPropTyp)
                        strSqlString.Append(" AND PROP.ProposalType  in (").Append(sPropTyp).Append(")")
                    Else
                        strSqlString.Append(" AND PROP.ProposalType ='").Append(Replace(sPropTyp, "'", "''")).Append("'")
                    End If
                End If
                If Not UCase(sCaseType) = "ALL" Then
                    If InStr(1, sCaseType, ",") > 0 Then
                        sCaseType = GetComma(sCaseType)
                        strSqlString.Append(" AND PROP.CaseType  in (").Append(sCaseType).Append(")")
                    Else
                        strSqlString.Append(" AND PROP.CaseType ='").Append(Replace(sCaseType, "'", "''")).Append("'")
                    End If
                End If
                If Len(Trim(pdtFromDate)) = 0 Then
                    pdtFromDate = #1/1/1900#
                End If
                If Len(Trim(pdtToDate)) = 0 Then
                    pdtToDate = Now
                End If
                If pdtToDate = #1/1/1900# Then
                    pdtToDate = Now
                End If
                ' The date column is chosen the same way as in the Oracle branch; with
                ' SanctionedDate, rows whose SanctionDate is null fall outside the range.
                Select Case iDateType
                    Case DateType.ApprovedDate
                        strSqlString.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovedDate", " AND ", " BETWEEN "))
                    Case DateType.ProposedDated
                        strSqlString.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ProposalDate", " AND ", " BETWEEN "))
                    Case DateType.SanctionedDate
                        strSqlString.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "SanctionDate", " AND ", " BETWEEN "))
                End Select
            End If
            ' A blank or whitespace-only sort column becomes a single space. The next test trims
            ' it back to empty, so no ORDER BY is added and the row order is left to the database.
            If Len(Trim(psSortOnColumn)) = 0 Then
                psSortOnColumn = " "
            End If
            ' The column name goes through SqlSortColumn before it is inserted, and SortBy picks
            ' ASC or DESC. For example, "CCno" with DESCENDING appends " order by <result of
            ' SqlSortColumn> DESC ".
            If Len(Trim(psSortOnColumn)) > 0 Then
                If SortBy = SortOrd.ASCENDING Then
                    strSqlString.Append(" order by " + SqlSortColumn(psSortOnColumn) + " ASC ")
                Else
                    strSqlString.Append(" order by  " + SqlSortColumn(psSortOnColumn) + " DESC ")
                End If
            End If
            ' The finished text is run through GetData with "TCDataSource" as the last argument;
            ' that DataSet is the method's only successful result.
            dsJnnurmSanction = GetData(strSqlString.ToString, "", Nothing, "TCDataSource")
            Return dsJnnurmSanction
        Catch ex As Exception
            ' Any failure while building or running the query is logged with the exception
            ' message, and control then reaches the Return Nothing below, so callers must check
            ' for Nothing.
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetMonthWiseSanction", ex.Message)
        Finally
            ' Runs on every exit, including the successful Return, and drops the builder
            ' reference.
            strSqlString = Nothing
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Lists proposals with their drawing status and sub-status for a range of inward dates. Status
    ''' arguments are comma-separated lists such as "1,2", or "-1" for no filter. The default
    ''' from-date is 1/1/2004, and the to-date defaults to now.
    ''' </summary>
    Public Function GetDetailofFiles(Optional ByVal msDwgStatus As String = "-1", Optional ByVal msDwgSubStatus As String = "-1", Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#) As DataSet
        Dim strSqlString As New StringBuilder
        Try
            ' The inner join keeps only proposals that have a status row. WHERE 1=1 lets every
            ' optional filter be appended uniformly with AND.
            strSqlString.Append(" SELECT  BP.ProposalID, DocID, AreaCode, OwnerFName ,ArchitectTypeName,  ").Append("  BCPNO, InwardDate, ProposalStatus, PS.DwgStatus, PS.DwgSubStatus, CaseType  ").Append(" FROM BPPMC_TemplateProposals BP Inner Join  BP_Proposal_Status PS On BP.ProposalID=PS.ProposalID ").Append(" WHERE 1=1")
            ' The 1/1/1900 sentinel stands for "no upper bound" and becomes the current moment.
            If pdtToDate = #1/1/1900# Then
                pdtToDate = Now
            End If
            If Not msDwgStatus = "-1" Then
                ' The status list is placed inside IN (...) exactly as passed, with no quoting, so
                ' it must already be valid SQL list syntax, such as "3" or "3,4".
                strSqlString.Append(" AND PS.DwgStatus In (").Append(msDwgStatus).Append(")")
            End If

            ' The sub-status filter is independent of the status filter; either, both or neither
            ' may be applied.
            If Not msDwgSubStatus = "-1" Then
                strSqlString.Append(" AND PS.DwgSubStatus In (").Append(msDwgSubStatus).Append(")")
            End If
            ' The inward-date range is always applied; with the defaults it covers 1/1/2004 up to
            ' now.
            strSqlString.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))
            ' Rows are grouped by status and then by sub-status within each status; ASC applies to
            ' the sub-status, and the status column uses the default ascending order.
            strSqlString.Append(" order by PS.DwgStatus  , PS.DwgSubStatus  ASC ")
            Return GetData(strSqlString.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            ' Errors are logged with the message only and not rethrown, so the method returns
            ' Nothing on any failure.
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetListofProposals", ex.Message)
        End Try
        Return Nothing
    End Function
End Class
