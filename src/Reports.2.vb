Imports System.Data
Imports System.Text
Imports System.Text.RegularExpressions
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess
Imports RALNETEC.Common.Utility
Imports System.Data.OracleClient
Partial Public Class Reports

#Region "EXTERNAL for Transfer Charges"

#Region "Reports for EXTERNAL System "

#Region "Monthwise, AreaWise, CaseWise, Illegal Construction Reports"
    Function GetMonthWiseSanction(Optional ByVal sDeptNm As String = "BP", _
                  Optional ByVal sPropTyp As String = "ALL", _
                 Optional ByVal sCaseTrack As String = "RT", _
                 Optional ByVal sCaseType As String = "ALL", _
                 Optional ByVal sBCPNO As String = "ALL", _
                 Optional ByVal sArea As String = "ALL", _
                 Optional ByVal lBIID As Long = -1, _
                 Optional ByVal lAEIID As Long = -1, _
                Optional ByVal iDateType As DateType = DateType.SanctionedDate, _
                 Optional ByVal pdtFromDate As Date = #1/1/1900#, _
                 Optional ByVal pdtToDate As Date = #1/1/1900#, _
                Optional ByVal iReportType As ReportType = ReportType.MonthWiseSanctionReport, _
                Optional ByVal psSortOnColumn As String = "", _
                 Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING, _
                 Optional ByVal piPlotArea As Double = 0, _
                 Optional ByVal piPlotSize As Double = 1000, _
                 Optional ByVal psProposedProject As String = "ALL") As DataSet
        ' Preset return value, so when the Catch block runs the function ends with Nothing rather
        ' than a partial result, and callers have to handle Nothing.
        GetMonthWiseSanction = Nothing
        Dim objReturnDS As DataSet
        Dim sSQL As New Text.StringBuilder()
        Dim sDBType As String
        Try
            sSQL = New Text.StringBuilder()
            ' The data source type is upper-cased before the test, so "oracle" and "Oracle" both
            ' take the first branch; any other value takes the Else branch, whose detail queries
            ' use isnull.
            sDBType = UCase(clsDataAccessFunctions.GetDataSourceType())
            If sDBType = "ORACLE" Then

                ' The three aggregate report types share one SELECT body and differ only in their
                ' leading group columns; the columns chosen here must match the GROUP BY added
                ' near the end, or the database rejects the statement.
                Select Case iReportType
                    Case ReportType.MonthWiseSanctionReport, ReportType.AreaWiseSanactionReport, ReportType.case4
                        ' MonthWise starts with MonthYear only, while AreaWise starts with Area
                        ' and MonthYear, so AreaWise rows are split per area within each month.
                        If iReportType = ReportType.MonthWiseSanctionReport Then
                            sSQL.Append(" Select MonthYear, ")
                        ElseIf iReportType = ReportType.AreaWiseSanactionReport Then
                            sSQL.Append(" Select  Area, MonthYear, ")
                        End If
                        ' case4 starts with Area alone, giving one row per area over the whole
                        ' date range rather than per month.
                        If iReportType = ReportType.case4 Then
                            sSQL.Append(" Select  Area, ")
                        End If
                        ' TotalArea is built from the two area sums, e.g. residential 1200 and
                        ' non-residential 300 summed over a group give TotalArea 1500, alongside
                        ' the separate ResidentialArea and NonResidentialArea columns.
                        sSQL.Append(" sum(SanactionCase) as TotalSanctionedCase,  " & vbCrLf & _
                                    " sum(ResidentialArea) + sum(NonResidentialArea) as  TotalArea,  " & vbCrLf & _
                                    " sum(Tenaments) as Tenaments ,  " & vbCrLf & _
                                    " sum(ResidentialArea) as ResidentialArea,  " & vbCrLf & _
                                    " sum(NonResidentialArea) as  NonResidentialArea,  " & vbCrLf & _
                                    " sum(ProfOffices) as ProfOffices,  " & vbCrLf & _
                                    " sum(Offices) as Offices,  " & vbCrLf & _
                                    " sum(Shops) as Shops,  " & vbCrLf & _
                                    " sum(Units) as Units,  " & vbCrLf & _
                                    " sum(BuildingHeight) As BuildingHeight  " & vbCrLf)
                        ' The location names come from the RL join and are not aggregated, so they
                        ' are selected only for the two area-based types, which also list them in
                        ' their GROUP BY.
                        If iReportType = ReportType.case4 Or iReportType = ReportType.AreaWiseSanactionReport Then
                            sSQL.Append(", LocationShortName, LocationName")
                        End If
                        ' Appended after the optional location columns, so TotalFSI is the last
                        ' column of every aggregate query.
                        sSQL.Append(", sum(FSI) as TotalFSI  ")
                        ' PROP is joined to RL by a WHERE condition, which leaves the statement
                        ' with an open WHERE clause; every filter added later relies on this and
                        ' begins with " AND ". The two views are read from different databases,
                        ' msTCDataBaseName and msDataBaseName, each name followed by DBUser.
                        sSQL.Append(" From ").Append(msTCDataBaseName).Append("." & DBUser & "vw_RptMonthWiseSancation PROP, ").Append(msDataBaseName).Append("." & DBUser & "vw_RecordLocation RL ").Append(" Where PROP.Area = RL.LocationID ")
                    ' Detail report: unaggregated rows carrying owner, architect, plot and BI/AE
                    ' fields, so no GROUP BY is added for it later.
                    Case ReportType.IllegalConstructionSummary
                        sSQL.Append(" SELECT  ProposalID, " & vbCrLf & _
                                        " CCno,  " & vbCrLf & _
                                        " SanctionDate,   " & vbCrLf & _
                                        " BCPNo,   " & vbCrLf & _
                                        " CaseType,   " & vbCrLf & _
                                        " ProposalDate,   " & vbCrLf & _
                                        " Area,   " & vbCrLf & _
                                        " OwnerName,   " & vbCrLf & _
                                        " ArchitectName ,   " & vbCrLf & _
                                        " SurveyNo,   " & vbCrLf & _
                                        " PlotNo,   " & vbCrLf & _
                                        " HissaNo,   " & vbCrLf & _
                                        " CTSNo,   " & vbCrLf & _
                                        " FinalPlotNo,   " & vbCrLf & _
                                        " SocietyName,   " & vbCrLf & _
                                        " PlotArea,   " & vbCrLf & _
                                        " BIID,   " & vbCrLf & _
                                        " BIName,   " & vbCrLf & _
                                        " AEID,   " & vbCrLf & _
                                        " AEName,LocationShortName, LocationName,AutoDCRKey,NoOfSheet, " & vbCrLf & _
                                        " FSI, Tenaments, ResidentialArea, NonResidentialArea, ProfOffices, Offices, Shops, Units, BuildingHeight ")
                        sSQL.Append(" From ").Append(msTCDataBaseName).Append("." & DBUser & "vw_RptMonthWiseSancation PROP, ").Append(msDataBaseName).Append("." & DBUser & "vw_RecordLocation RL ").Append(" Where PROP.Area = RL.LocationID ")
                        ' The BCP number filter is a prefix match, e.g. "AB" becomes BCPNo LIKE
                        ' 'AB%'. Apostrophes are doubled so a value such as O'X stays inside the
                        ' quoted literal.
                        If Not sBCPNO = "ALL" Then
                            sSQL.Append(" AND BCPNo LIKE '" & Replace(sBCPNO, "'", "''") & "%'")
                        End If
                    ' Same columns as the detail query above, with CaseType moved next to
                    ' ProposalID, but this type gets no GROUP BY either.
                    Case ReportType.PrintCellReport
                        sSQL.Append(" SELECT  ProposalID,CaseType, " & vbCrLf & _
                                        " CCno,  " & vbCrLf & _
                                        " SanctionDate,   " & vbCrLf & _
                                        " BCPNo,   " & vbCrLf & _
                                        " ProposalDate,   " & vbCrLf & _
                                        " Area,   " & vbCrLf & _
                                        " OwnerName,   " & vbCrLf & _
                                        " ArchitectName ,   " & vbCrLf & _
                                        " SurveyNo,   " & vbCrLf & _
                                        " PlotNo,   " & vbCrLf & _
                                        " HissaNo,   " & vbCrLf & _
                                        " CTSNo,   " & vbCrLf & _
                                        " FinalPlotNo,   " & vbCrLf & _
                                        " SocietyName,   " & vbCrLf & _
                                        " PlotArea,   " & vbCrLf & _
                                        " BIID,   " & vbCrLf & _
                                        " BIName,   " & vbCrLf & _
                                        " AEID,   " & vbCrLf & _
                                        " AEName,LocationShortName, LocationName,AutoDCRKey,NoOfSheet, " & vbCrLf & _
                                        " FSI, Tenaments, ResidentialArea, NonResidentialArea, ProfOffices, Offices, Shops, Units, BuildingHeight ")
                        ' The only source difference from the illegal construction query is the
                        ' vw_PrintCell view; the RL join and the BCP prefix filter are the same.
                        sSQL.Append(" From ").Append(msTCDataBaseName).Append("." & DBUser & "vw_PrintCell PROP, ").Append(msDataBaseName).Append("." & DBUser & "vw_RecordLocation RL ").Append(" Where PROP.Area = RL.LocationID ")
                        If Not sBCPNO = "ALL" Then
                            sSQL.Append(" AND BCPNo LIKE '" & Replace(sBCPNO, "'", "''") & "%'")
                        End If
                End Select
                ' Plot size filter: 0 disables it, 1 keeps plots up to piPlotSize and 2 keeps
                ' plots above it, while any other value adds nothing. With piPlotArea 1 and the
                ' default size 1000 the clause is " AND PlotArea <= 1000".
                If Not piPlotArea = 0 Then
                    If piPlotArea = 1 Then
                        sSQL.Append(" AND PlotArea <= ").Append(piPlotSize)
                    ElseIf piPlotArea = 2 Then
                        sSQL.Append(" AND PlotArea > ").Append(piPlotSize)
                    End If
                End If

                ' Each list filter below follows one pattern. "ALL" in any letter case skips it. A
                ' value containing a comma is passed to GetComma, and its result goes unchanged
                ' inside IN ( ). A single value is compared with = after apostrophes are doubled,
                ' e.g. the default sDeptNm "BP" gives " AND PROP.CaseDept ='BP'".
                If UCase(sDeptNm) <> "ALL" Then
                    ' On the comma path, quoting is left to GetComma; whatever text it returns is
                    ' inserted as the IN list.
                    If InStr(1, sDeptNm, ",") > 0 Then
                        sDeptNm = GetComma(sDeptNm)
                        sSQL.Append(" AND PROP.CaseDept in (").Append(sDeptNm).Append(")")
                    Else
                        sSQL.Append(" AND PROP.CaseDept ='").Append(Replace(sDeptNm, "'", "''")).Append("'")
                    End If
                End If
                ' Proposed project filter, with the same rules; its default "ALL" leaves it off.
                If UCase(psProposedProject) <> "ALL" Then
                    If InStr(1, psProposedProject, ",") > 0 Then
                        psProposedProject = GetComma(psProposedProject)
                        sSQL.Append(" AND PROP.ProposedProject in (").Append(psProposedProject).Append(")")
                    Else
                        sSQL.Append(" AND PROP.ProposedProject ='").Append(Replace(psProposedProject, "'", "''")).Append("'")
                    End If
                End If
                ' Case track filter; its default "RT" is not "ALL", so it is applied unless the
                ' caller passes "ALL" explicitly.
                If UCase(sCaseTrack) <> "ALL" Then
                    If InStr(1, sCaseTrack, ",") > 0 Then
                        sCaseTrack = GetComma(sCaseTrack)
                        sSQL.Append(" AND PROP.CaseTrack in (").Append(sCaseTrack).Append(")")
                    Else
                        sSQL.Append(" AND PROP.CaseTrack ='").Append(Replace(sCaseTrack, "'", "''")).Append("'")
                    End If
                End If
                ' The area filter tests PROP.Area, the same column used in the RL join, so it also
                ' limits which location names appear.
                If UCase(sArea) <> "ALL" Then
                    If InStr(1, sArea, ",") > 0 Then
                        sArea = GetComma(sArea)
                        sSQL.Append(" AND PROP.Area in (").Append(sArea).Append(")")
                    Else
                        sSQL.Append(" AND PROP.Area ='").Append(Replace(sArea, "'", "''")).Append("'")
                    End If
                End If
                ' The BI ID has two "off" values, 0 and -1; any other number, negatives included,
                ' filters on equality, e.g. lBIID 25 gives " AND PROP.BIID =25".
                If Not lBIID = 0 And Not lBIID = -1 Then
                    sSQL.Append(" AND PROP.BIID =").Append(lBIID)
                End If
                ' Same rule for the AE ID; when both IDs are set the two conditions are joined by
                ' AND, so a row must match both.
                If Not lAEIID = 0 And Not lAEIID = -1 Then
                    sSQL.Append(" AND PROP.AEID=").Append(lAEIID)
                End If
                ' Proposal type and case type filters follow the same ALL, comma-list and
                ' single-value pattern as the filters above.
                If UCase(sPropTyp) <> "ALL" Then
                    If InStr(1, sPropTyp, ",") > 0 Then
                        sPropTyp = GetComma(sPropTyp)
                        sSQL.Append(" AND PROP.ProposalType  in (").Append(sPropTyp).Append(")")
                    Else
                        sSQL.Append(" AND PROP.ProposalType ='").Append(Replace(sPropTyp, "'", "''")).Append("'")
                    End If
                End If
                If UCase(sCaseType) <> "ALL" Then
                    If InStr(1, sCaseType, ",") > 0 Then
                        sCaseType = GetComma(sCaseType)
                        sSQL.Append(" AND PROP.CaseType  in (").Append(sCaseType).Append(")")
                    Else
                        sSQL.Append(" AND PROP.CaseType ='").Append(Replace(sCaseType, "'", "''")).Append("'")
                    End If
                End If
                If Len(Trim(pdtFromDate)) = 0 Then pdtFromDate = #1/1/1900#
                If Len(Trim(pdtToDate)) = 0 Then pdtToDate = Now()

                ' A to-date left at its 1/1/1900 default is treated as having no upper limit and
                ' replaced by the current time, while the from-date default stays 1/1/1900; a call
                ' that passes neither date therefore covers 1/1/1900 through now.
                If pdtToDate = #1/1/1900# Then pdtToDate = Now()
                ' iDateType picks which date column the range applies to. GetDateRangeFilteration
                ' receives " AND " as the joiner and " BETWEEN " as the operator, and its fragment
                ' is appended after all other filters. A DateType outside these three adds no date
                ' condition.
                Select Case iDateType
                    Case DateType.ApprovedDate
                        sSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovedDate", " AND ", " BETWEEN "))
                    Case DateType.ProposalDate
                        sSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ProposalDate", " AND ", " BETWEEN "))
                    Case DateType.SanctionedDate
                        sSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "SanctionDate", " AND ", " BETWEEN "))

                End Select

                ' The GROUP BY columns mirror the non-aggregated SELECT columns chosen at the top.
                ' MonthWise also groups on SanctionYearInt, which is not selected, so rows are
                ' split by it as well as by MonthYear even though only MonthYear is returned.
                Select Case iReportType
                    Case ReportType.MonthWiseSanctionReport
                        sSQL.Append(" GROUP BY MonthYear,SanctionYearInt ")
                    Case ReportType.AreaWiseSanactionReport
                        sSQL.Append(" GROUP BY MonthYear,SanctionYearInt, Area , LocationShortName, LocationName ")
                    ' Detail rows are returned ungrouped; PrintCellReport has no case here and is
                    ' ungrouped for the same reason.
                    Case ReportType.IllegalConstructionSummary

                    Case ReportType.case4
                        sSQL.Append(" GROUP BY Area, LocationShortName, LocationName ")
                End Select
            Else
                ' This branch repeats the Oracle branch step for step and differs only in the
                ' detail queries, which wrap SanctionDate and AutoDCRKey in isnull; a change to
                ' one branch needs the matching change in the other.
                Select Case iReportType
                    Case ReportType.MonthWiseSanctionReport, ReportType.AreaWiseSanactionReport, ReportType.case4
                        If iReportType = ReportType.MonthWiseSanctionReport Then
                            sSQL.Append(" Select MonthYear, ")
                        ElseIf iReportType = ReportType.AreaWiseSanactionReport Then
                            sSQL.Append(" Select  Area, MonthYear, ")
                        End If
                        If iReportType = ReportType.case4 Then
                            sSQL.Append(" Select  Area, ")
                        End If
                        sSQL.Append(" sum(SanactionCase) as TotalSanctionedCase,  " & vbCrLf & _
                                    " sum(ResidentialArea) + sum(NonResidentialArea) as  TotalArea,  " & vbCrLf & _
                                    " sum(Tenaments) as Tenaments ,  " & vbCrLf & _
                                    " sum(ResidentialArea) as ResidentialArea,  " & vbCrLf & _
                                    " sum(NonResidentialArea) as  NonResidentialArea,  " & vbCrLf & _
                                    " sum(ProfOffices) as ProfOffices,  " & vbCrLf & _
                                    " sum(Offices) as Offices,  " & vbCrLf & _
                                    " sum(Shops) as Shops,  " & vbCrLf & _
                                    " sum(Units) as Units,  " & vbCrLf & _
                                    " sum(BuildingHeight) As BuildingHeight  " & vbCrLf)
                        If iReportType = ReportType.case4 Or iReportType = ReportType.AreaWiseSanactionReport Then
                            sSQL.Append(", LocationShortName, LocationName")
                        End If
                        sSQL.Append(", sum(FSI) as TotalFSI  ")
                        sSQL.Append(" From ").Append(msTCDataBaseName).Append("." & DBUser & "vw_RptMonthWiseSancation PROP, ").Append(msDataBaseName).Append("." & DBUser & "vw_RecordLocation RL ").Append(" Where PROP.Area = RL.LocationID ")
                    Case ReportType.IllegalConstructionSummary
                        ' isnull turns a missing SanctionDate into '01/01/1900' and a missing
                        ' AutoDCRKey into an empty string, so in this branch those columns come
                        ' back without nulls, unlike the Oracle branch.
                        sSQL.Append(" SELECT  ProposalID, " & vbCrLf & _
                                        " CCno,  " & vbCrLf & _
                                        " isnull(SanctionDate,'01/01/1900') as SanctionDate,   " & vbCrLf & _
                                        " BCPNo,   " & vbCrLf & _
                                        " CaseType,   " & vbCrLf & _
                                        " ProposalDate,   " & vbCrLf & _
                                        " Area,   " & vbCrLf & _
                                        " OwnerName,   " & vbCrLf & _
                                        " ArchitectName ,   " & vbCrLf & _
                                        " SurveyNo,   " & vbCrLf & _
                                        " PlotNo,   " & vbCrLf & _
                                        " HissaNo,   " & vbCrLf & _
                                        " CTSNo,   " & vbCrLf & _
                                        " FinalPlotNo,   " & vbCrLf & _
                                        " SocietyName,   " & vbCrLf & _
                                        " PlotArea,   " & vbCrLf & _
                                        " BIID,   " & vbCrLf & _
                                        " BIName,   " & vbCrLf & _
                                        " AEID,   " & vbCrLf & _
                                        " AEName,LocationShortName, LocationName,isnull(AutoDCRKey,'') as AutoDCRKey,NoOfSheet," & vbCrLf & _
                                        " FSI, Tenaments, ResidentialArea, NonResidentialArea, ProfOffices, Offices, Shops, Units, BuildingHeight ")
                        sSQL.Append(" From ").Append(msTCDataBaseName).Append("." & DBUser & "vw_RptMonthWiseSancation PROP, ").Append(msDataBaseName).Append("." & DBUser & "vw_RecordLocation RL ").Append(" Where PROP.Area = RL.LocationID ")
                        If Not sBCPNO = "ALL" Then
                            sSQL.Append(" AND BCPNo LIKE '" & Replace(sBCPNO, "'", "''") & "%'")
                        End If
                    Case ReportType.PrintCellReport


                        ' Same null replacement as the detail query above, applied to rows from
                        ' the vw_PrintCell view.
                        sSQL.Append(" SELECT  ProposalID,CaseType, " & vbCrLf & _
                                        " CCno,  " & vbCrLf & _
                                        " isnull(SanctionDate,'01/01/1900') as SanctionDate,   " & vbCrLf & _
                                        " BCPNo,   " & vbCrLf & _
                                        " ProposalDate,   " & vbCrLf & _
                                        " Area,   " & vbCrLf & _
                                        " OwnerName,   " & vbCrLf & _
                                        " ArchitectName ,   " & vbCrLf & _
                                        " SurveyNo,   " & vbCrLf & _
                                        " PlotNo,   " & vbCrLf & _
                                        " HissaNo,   " & vbCrLf & _
                                        " CTSNo,   " & vbCrLf & _
                                        " FinalPlotNo,   " & vbCrLf & _
                                        " SocietyName,   " & vbCrLf & _
                                        " PlotArea,   " & vbCrLf & _
                                        " BIID,   " & vbCrLf & _
                                        " BIName,   " & vbCrLf & _
                                        " AEID,   " & vbCrLf & _
                                        " AEName,LocationShortName, LocationName,isnull(AutoDCRKey,'') as AutoDCRKey,NoOfSheet, " & vbCrLf & _
                                        " FSI, Tenaments, ResidentialArea, NonResidentialArea, ProfOffices, Offices, Shops, Units, BuildingHeight ")
                        sSQL.Append(" From ").Append(msTCDataBaseName).Append("." & DBUser & "vw_PrintCell PROP, ").Append(msDataBaseName).Append("." & DBUser & "vw_RecordLocation RL ").Append(" Where PROP.Area = RL.LocationID ")
                        If Not sBCPNO = "ALL" Then
                            sSQL.Append(" AND BCPNo LIKE '" & Replace(sBCPNO, "'", "''") & "%'")
                        End If
                End Select
                If Not piPlotArea = 0 Then
                    If piPlotArea = 1 Then
                        sSQL.Append(" AND PlotArea <= ").Append(piPlotSize)
                    ElseIf piPlotArea = 2 Then
                        sSQL.Append(" AND PlotArea > ").Append(piPlotSize)
                    End If
                End If

                If UCase(sDeptNm) <> "ALL" Then
                    If InStr(1, sDeptNm, ",") > 0 Then
                        sDeptNm = GetComma(sDeptNm)
                        sSQL.Append(" AND PROP.CaseDept in (").Append(sDeptNm).Append(")")
                    Else
                        sSQL.Append(" AND PROP.CaseDept ='").Append(Replace(sDeptNm, "'", "''")).Append("'")
                    End If
                End If
                If UCase(psProposedProject) <> "ALL" Then
                    If InStr(1, psProposedProject, ",") > 0 Then
                        psProposedProject = GetComma(psProposedProject)
                        sSQL.Append(" AND PROP.ProposedProject in (").Append(psProposedProject).Append(")")
                    Else
                        sSQL.Append(" AND PROP.ProposedProject ='").Append(Replace(psProposedProject, "'", "''")).Append("'")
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
                        sSQL.Append(" AND PROP.Area in (").Append(sArea).Append(")")
                    Else
                        sSQL.Append(" AND PROP.Area ='").Append(Replace(sArea, "'", "''")).Append("'")
                    End If
                End If
                If Not lBIID = 0 And Not lBIID = -1 Then
                    sSQL.Append(" AND PROP.BIID =").Append(lBIID)
                End If
                If Not lAEIID = 0 And Not lAEIID = -1 Then
                    sSQL.Append(" AND PROP.AEID=").Append(lAEIID)
                End If
                If UCase(sPropTyp) <> "ALL" Then
                    If InStr(1, sPropTyp, ",") > 0 Then
                        sPropTyp = GetComma(sPropTyp)
                        sSQL.Append(" AND PROP.ProposalType  in (").Append(sPropTyp).Append(")")
                    Else
                        sSQL.Append(" AND PROP.ProposalType ='").Append(Replace(sPropTyp, "'", "''")).Append("'")
                    End If
                End If
                If UCase(sCaseType) <> "ALL" Then
                    If InStr(1, sCaseType, ",") > 0 Then
                        sCaseType = GetComma(sCaseType)
                        sSQL.Append(" AND PROP.CaseType  in (").Append(sCaseType).Append(")")
                    Else
                        sSQL.Append(" AND PROP.CaseType ='").Append(Replace(sCaseType, "'", "''")).Append("'")
                    End If
                End If

                If Len(Trim(pdtFromDate)) = 0 Then pdtFromDate = #1/1/1900#
                If Len(Trim(pdtToDate)) = 0 Then pdtToDate = Now()

                If pdtToDate = #1/1/1900# Then pdtToDate = Now()
                Select Case iDateType
                    Case DateType.ApprovedDate
                        sSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovedDate", " AND ", " BETWEEN "))
                    Case DateType.ProposalDate
                        sSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ProposalDate", " AND ", " BETWEEN "))
                    Case DateType.SanctionedDate
                        sSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "SanctionDate", " AND ", " BETWEEN "))

                End Select

                Select Case iReportType
                    Case ReportType.MonthWiseSanctionReport
                        sSQL.Append(" GROUP BY MonthYear,SanctionYearInt ")
                    Case ReportType.AreaWiseSanactionReport
                        sSQL.Append(" GROUP BY MonthYear,SanctionYearInt, Area , LocationShortName, LocationName ")
                    Case ReportType.IllegalConstructionSummary

                    Case ReportType.case4
                        sSQL.Append(" GROUP BY Area, LocationShortName, LocationName ")
                End Select
            End If
            ' A blank sort column becomes a single space, which the trimmed-length test below
            ' still sees as empty, so no ORDER BY is written and row order is left to the
            ' database.
            If Len(Trim(psSortOnColumn)) = 0 Then psSortOnColumn = " "
            ' The sort text is placed into the SQL as written, so it is used only when
            ' IsSortExpression accepts it; text that fails the check is dropped without error and
            ' the query runs unsorted. The SortBy direction is then appended after the whole
            ' expression.
            If Len(Trim(psSortOnColumn)) > 0 AndAlso IsSortExpression(psSortOnColumn) Then
                If SortBy = SortOrd.ASCENDING Then
                    sSQL.Append(" order by " & psSortOnColumn & " ASC ")
                Else
                    sSQL.Append(" order by  " & psSortOnColumn & " DESC ")
                End If
            End If
            ' The finished statement is run through GetData with an empty second argument, Nothing
            ' as the third and the "TCDataSource" name, and the DataSet it yields is returned as
            ' is.
            objReturnDS = GetData(sSQL.ToString(), "", Nothing, "TCDataSource")
            Return objReturnDS
        Catch ex As Exception
            ' Any failure while building or running the query is logged with today's date and this
            ' method's name. The exception is not rethrown, so the caller receives the Nothing set
            ' at the start.
            ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "Reports", "GetMonthWiseSanction", ex.Message)
        Finally
            ' Runs after the Return value has already been taken, so clearing the builder does not
            ' affect the returned DataSet.
            sSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Accepts a sort expression only when it is a comma-separated list of names. Each name is made
    ''' of word characters, dots and square brackets, and may be followed by ASC or DESC in any
    ''' letter case. Spaces are allowed around commas and at either end. Blank or all-space text
    ''' fails because the pattern needs at least one name character.
    ''' </summary>
    Private Shared Function IsSortExpression(ByVal psSortExpression As String) As Boolean
        ' For example "[Area] desc, MonthYear" passes. "Area)" and "Area + 1" fail, because
        ' parentheses, plus signs and bare spaces between two names are not in the pattern.
        Return Regex.IsMatch(psSortExpression, "^\s*[\w\.\[\]]+(\s+(ASC|DESC))?(\s*,\s*[\w\.\[\]]+(\s+(ASC|DESC))?)*\s*$", RegexOptions.IgnoreCase)
    End Function

#End Region

#End Region

#End Region
End Class
