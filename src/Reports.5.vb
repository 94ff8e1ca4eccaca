Imports RALNETEC.DataAccess
Imports System.Text
Imports RALNETEC.BPAMS


Partial Public Class Reports

    ''' <summary>
    ''' Builds one SQL query for one of four sanction reports, runs it against the "TCDataSource"
    ''' connection and returns the DataSet. Any filter argument left at "ALL" (checked
    ''' case-insensitively), or an ID left at -1, adds no condition. sDeptNm defaults to "BP" and
    ''' sCaseTrack to "RT", so those two filters apply unless the caller passes "ALL". If an
    ''' exception occurs, it is logged and the function returns Nothing.
    ''' </summary>
    Public Function GetMonthWiseSanction_IMC(Optional ByVal sDeptNm As String = "BP", Optional ByVal sPropTyp As String = "ALL", Optional ByVal sCaseTrack As String = "RT", Optional ByVal sCaseType As String = "ALL", Optional ByVal sBCPNO As String = "ALL", Optional ByVal sArea As String = "ALL", Optional ByVal lBIID As Long = -1, Optional ByVal lAEIID As Long = -1, Optional ByVal iDateType As DateType = DateType.SanctionedDate, Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal iReportType As ReportType = ReportType.MonthWiseSanctionReport, Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING, Optional ByVal piPlotArea As String = "ALL", Optional ByVal piPlotSize As Double = 1000, Optional ByVal psProposedProject As String = "ALL", Optional ByVal psSanctionedType As String = "ALL", Optional ByVal piWard As Integer = -1, Optional ByVal piZone As Integer = -1, Optional ByVal psProposalType As String = "ALL", Optional ByVal psColony As String = "ALL", Optional ByVal psBuildHeight As String = "ALL", Optional ByVal psBuiltUpArea As String = "ALL", Optional ByVal psCarpetArea As String = "ALL") As DataSet
        Dim osq As New StringBuilder
        Dim sDataSource As String

        Try
            osq = New StringBuilder

            sDataSource = UCase(clsDataAccessFunctions.GetDataSourceType)

            If sDataSource = "ORACLE" Then
            Else
                ' Only this branch builds a query. The report type decides the leading select
                ' columns here and the matching GROUP BY further down, so a new report type needs
                ' a case in both places.
                Select Case iReportType
                    Case ReportType.MonthWiseSanctionReport, ReportType.AreaWiseSanactionReport, ReportType.case4
                        ' Month-wise reports group by MonthYear and area-wise reports by Area and
                        ' MonthYear. These leading columns must be the same ones named in the
                        ' GROUP BY chosen for each type.
                        If iReportType = ReportType.MonthWiseSanctionReport Then
                            osq.Append(" Select MonthYear, ")
                        ElseIf iReportType = ReportType.AreaWiseSanactionReport Then
                            osq.Append(" Select  Area, MonthYear, ")
                        End If
                        ' case4 leads with Area alone and is grouped only by area and location
                        ' names, so each location gets a single row covering the whole date range.
                        If iReportType = ReportType.case4 Then
                            osq.Append(" Select  Area, ")
                        End If
                        ' Each aggregate fragment ends with a comma, so TotalFSI can close the
                        ' list without a trailing comma. The BuildingHeight fragment starts with
                        ' "--", which makes it a SQL line comment. The vbCrLf after it ends that
                        ' comment, so the text appended next is live SQL again. TotalArea is
                        ' residential plus non-residential area.
                        osq.Append(" sum(SanactionCase) as TotalSanctionedCase,  " & vbCrLf & " sum(ResidentialArea) + sum(NonResidentialArea) as  TotalArea,  " & vbCrLf & " sum(Tenaments) as Tenaments ,  " & vbCrLf & " sum(ResidentialArea) as ResidentialArea,  " & vbCrLf & " sum(NonResidentialArea) as  NonResidentialArea,  " & vbCrLf & " sum(ProfOffices) as ProfOffices,  " & vbCrLf & " sum(Offices) as Offices,  " & vbCrLf & " sum(Shops) as Shops,  " & vbCrLf & " sum(Units) as Units,  " & vbCrLf & " --sum(BuildingHeight) As BuildingHeight  " & vbCrLf & "")
                        ' Location names are not aggregated, so they appear in the GROUP BY for
                        ' both area-based report types.
                        If iReportType = ReportType.case4 Or iReportType = ReportType.AreaWiseSanactionReport Then
                            osq.Append(" LocationShortName, LocationName,")
                        End If
                        osq.Append(" sum(FSI) as TotalFSI  ")
                        osq.Append(" From ")
                        ' Joins two views that live in different databases, named by the class
                        ' fields msTCDataBaseName and msDataBaseName. The join condition is put in
                        ' the WHERE clause here so that every later filter can simply start with
                        ' AND.
                        osq.Append(msTCDataBaseName).Append("." & clsDataAccessFunctions.DBUser & "vw_RptMonthWiseSancation PROP, ")
                        osq.Append(msDataBaseName).Append("." & clsDataAccessFunctions.DBUser & "vw_RecordLocation RL ")
                        osq.Append(" Where PROP.Area = RL.LocationID ")
                    Case ReportType.AllApprovedCaseReport
                        ' Each row is one case, with no grouping. A null SanctionDate is shown as
                        ' 01/01/1900. The text after "--" on the AEName line is commented out up
                        ' to its vbCrLf, so AutoDCRKey and NoOfSheet are not selected, but FSI and
                        ' the columns after it on the next line are.
                        osq.Append(" SELECT  ProposalID, " & vbCrLf & " CCno,  " & vbCrLf & " isnull(SanctionDate,'01/01/1900') as SanctionDate,   " & vbCrLf & " BCPNo,   " & vbCrLf & " CaseType,   " & vbCrLf & " ProposalDate,   " & vbCrLf & " Area,   " & vbCrLf & " OwnerName,   " & vbCrLf & " ArchitectName ,   " & vbCrLf & " SurveyNo,   " & vbCrLf & " PlotNo,   " & vbCrLf & " HissaNo,   " & vbCrLf & " CTSNo,   " & vbCrLf & " FinalPlotNo, " & vbCrLf & " SocietyName, " & vbCrLf & " PlotArea, " & vbCrLf & " BIID,  " & vbCrLf & " BIName, " & vbCrLf & " AEID, " & vbCrLf & " ColonyID, " & vbCrLf & " BuildingHeight, " & vbCrLf & " BuildUpArea, " & vbCrLf & " CarpetArea, " & vbCrLf & " AEName,LocationShortName, LocationName,--isnull(AutoDCRKey,'') as AutoDCRKey,NoOfSheet," & vbCrLf & " FSI, Tenaments, ResidentialArea, NonResidentialArea, ProfOffices, Offices, Shops, Units ")
                        osq.Append(" From ")
                        osq.Append(msTCDataBaseName).Append("." & clsDataAccessFunctions.DBUser & "vw_RptMonthWiseSancation PROP, ")
                        osq.Append(msDataBaseName).Append("." & clsDataAccessFunctions.DBUser & "vw_RecordLocation RL ")
                        osq.Append(" Where PROP.Area = RL.LocationID ")

                        ' Applies only to this report type and is a prefix match. For example,
                        ' "AB1" becomes LIKE 'AB1%'. Embedded single quotes are doubled.
                        If sBCPNO <> "ALL" Then
                            osq.Append(" AND BCPNo LIKE '" & Replace(sBCPNO, "'", "''") & "%'")
                        End If

                End Select

                ' The value is appended verbatim after the column name, so the caller supplies
                ' both the operator and the number. For example, "> 500" yields " AND PlotArea  >
                ' 500".
                If piPlotArea <> "ALL" Then
                    osq.Append(" AND PlotArea  ").Append(piPlotArea)
                End If

                ' Text filters follow one pattern. A comma-separated value is turned into an IN
                ' list by GetComma. A single value becomes a quoted equality with its single
                ' quotes doubled.
                If UCase(sDeptNm) <> "ALL" Then
                    If InStr(1, sDeptNm, ",") > 0 Then
                        sDeptNm = GetComma(sDeptNm)
                        osq.Append(" AND PROP.CaseDept in (").Append(sDeptNm).Append(")")
                    Else
                        osq.Append(" AND PROP.CaseDept ='").Append(Replace(sDeptNm, "'", "''")).Append("'")
                    End If
                End If

                If UCase(psProposedProject) <> "ALL" Then
                    If InStr(1, psProposedProject, ",") > 0 Then
                        psProposedProject = GetComma(psProposedProject)
                        osq.Append(" AND PROP.ProposedProject in (").Append(psProposedProject).Append(")")
                    Else
                        osq.Append(" AND PROP.ProposedProject ='").Append(Replace(psProposedProject, "'", "''")).Append("'")
                    End If
                End If

                If UCase(sCaseTrack) <> "ALL" Then
                    If InStr(1, sCaseTrack, ",") > 0 Then
                        sCaseTrack = GetComma(sCaseTrack)
                        osq.Append(" AND PROP.CaseTrack in (").Append(sCaseTrack).Append(")")
                    Else
                        osq.Append(" AND PROP.CaseTrack ='").Append(Replace(sCaseTrack, "'", "''")).Append("'")
                    End If
                End If

                If UCase(sArea) <> "ALL" Then
                    If InStr(1, sArea, ",") > 0 Then
                        sArea = GetComma(sArea)
                        osq.Append(" AND PROP.Area in (").Append(sArea).Append(")")
                    Else
                        osq.Append(" AND PROP.Area ='").Append(Replace(sArea, "'", "''")).Append("'")
                    End If
                End If

                ' Both 0 and -1 mean no inspector filter. The same rule applies to lAEIID below.
                If lBIID <> 0 And lBIID <> -1 Then
                    osq.Append(" AND PROP.BIID =").Append(lBIID)
                End If

                If lAEIID <> 0 And lAEIID <> -1 Then
                    osq.Append(" AND PROP.AEID=").Append(lAEIID)
                End If

                If UCase(sPropTyp) <> "ALL" Then
                    If InStr(1, sPropTyp, ",") > 0 Then
                        sPropTyp = GetComma(sPropTyp)
                        osq.Append(" AND PROP.ProposalType  in (").Append(sPropTyp).Append(")")
                    Else
                        osq.Append(" AND PROP.ProposalType ='").Append(Replace(sPropTyp, "'", "''")).Append("'")
                    End If
                End If

                If UCase(sCaseType) <> "ALL" Then
                    ' The case type must be numeric. A non-numeric value raises a conversion
                    ' error, which goes to the Catch, so the function returns Nothing.
                    osq.Append(" AND PROP.CaseType =" & CInt(sCaseType))
                End If

                ' -1, the default, means no ward filter. Zone below uses the same rule.
                If UCase(piWard) <> -1 Then
                    osq.Append(" AND PROP.WardId =").Append(piWard).Append("")
                End If

                If UCase(piZone) <> -1 Then
                    osq.Append(" AND PROP.ZoneId =").Append(piZone).Append("")
                End If

                If UCase(psSanctionedType) <> "ALL" Then
                    ' This value is appended without quotes, so it must already be a valid SQL
                    ' literal, such as a number.
                    osq.Append(" AND PROP.CaseSubType =").Append(psSanctionedType).Append("")
                End If

                ' psProposalType must be numeric. A row is kept when its SocietyName matches a
                ' plot of that land use in BP_colony_Plots, or a BP_Misc entry whose parent is
                ' that value. These two table names are unqualified, so they resolve against the
                ' connection's default database.
                If UCase(psProposalType) <> "ALL" Then
                    osq.Append(" And (SocietyName in ")
                    osq.Append("(select PlotId from BP_colony_Plots where landuse=" & CInt(psProposalType) & ")")
                    osq.Append(" or SocietyName in")
                    osq.Append("(select Id from BP_Misc where ParentId=" & CInt(psProposalType) & "))")
                End If

                If UCase(psColony) <> "ALL" Then
                    osq.Append(" AND PROP.ColonyId =").Append(psColony).Append("")
                End If

                ' As with PlotArea, each of these three filters takes an operator-and-value text
                ' from the caller, such as ">= 15".
                If UCase(psBuildHeight) <> "ALL" Then
                    osq.Append(" AND PROP.BuildingHeight ").Append(psBuildHeight).Append("")
                End If

                If UCase(psBuiltUpArea) <> "ALL" Then
                    osq.Append(" AND PROP.BuildUpArea ").Append(psBuiltUpArea).Append("")
                End If

                If UCase(psCarpetArea) <> "ALL" Then
                    osq.Append(" AND PROP.CarpetArea ").Append(psCarpetArea).Append("")
                End If

                If Len(Trim(pdtFromDate)) = 0 Then
                    pdtFromDate = #1/1/1900#
                End If

                If Len(Trim(pdtToDate)) = 0 Then
                    pdtToDate = Now
                End If
                ' The default #1/1/1900# end date is treated as open-ended and replaced with the
                ' current time. With neither date passed, the range runs from 1/1/1900 to now.
                If pdtToDate = #1/1/1900# Then
                    pdtToDate = Now
                End If
                ' Each date type selects the column that GetDateRangeFilteration restricts, joined
                ' with AND and a BETWEEN test. Any other date type adds no date condition.
                Select Case iDateType
                    Case DateType.ApproveDate
                        osq.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovedDate", " AND ", " BETWEEN "))
                    Case DateType.ProposalDate
                        osq.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ProposalDate", " AND ", " BETWEEN "))
                    Case DateType.SanctionedDate
                        osq.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "SanctionDate", " AND ", " BETWEEN "))
                    Case Else

                End Select

                ' The GROUP BY must list every non-aggregated select column for its report type.
                ' SanctionYearInt is also grouped but not selected, which keeps months of
                ' different years apart. The all-approved listing adds no grouping.
                Select Case iReportType
                    Case ReportType.MonthWiseSanctionReport
                        osq.Append(" GROUP BY MonthYear,SanctionYearInt ")
                    Case ReportType.AreaWiseSanactionReport
                        osq.Append(" GROUP BY MonthYear,SanctionYearInt,Area,LocationShortName,LocationName ")
                    Case ReportType.AllApprovedCaseReport

                    Case ReportType.case4
                        osq.Append(" GROUP BY Area, LocationShortName, LocationName ")
                End Select
            End If

            ' A blank sort column becomes a single space. Trimming that still gives length 0, so
            ' no ORDER BY is added, and the rows come back in the order the database returns them.
            If Len(Trim(psSortOnColumn)) = 0 Then
                psSortOnColumn = " "

            End If
            If Len(Trim(psSortOnColumn)) > 0 Then
                If SortBy = SortOrd.ASCENDING Then
                    ' SqlSortColumn converts the caller's column name into the text used in the
                    ' ORDER BY clause.
                    osq.Append(" order by " & SqlSortColumn(psSortOnColumn) & " ASC ")
                Else
                    osq.Append(" order by  " & SqlSortColumn(psSortOnColumn) & " DESC ")
                End If
            End If
            ' The query is sent to GetData under the "TCDataSource" connection key.
            Return clsDataAccessFunctions.GetData(osq.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            ' The exception is logged with the date, a module label, the class name, the method
            ' name and the message. It is not re-thrown, so the caller receives Nothing instead of
            ' an error.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetMonthWiseSanction_IMC", ex.Message)
        Finally
            osq = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns every column of the challan report view joined to record locations, filtered like
    ''' the sanction reports. Several arguments here act as mode codes rather than plain values:
    ''' piPlotArea chooses the plot-size comparison, and mdToChallanAmt chooses the amount
    ''' comparison. sDeptNm defaults to "BP" and sCaseTrack to "RT". Unlike the sanction method,
    ''' CaseType here accepts a text or list value.
    ''' </summary>
    Public Function GetChallanReport(Optional ByVal sDeptNm As String = "BP", Optional ByVal sPropTyp As String = "ALL", Optional ByVal sCaseTrack As String = "RT", Optional ByVal sCaseType As String = "ALL", Optional ByVal sBCPNO As String = "ALL", Optional ByVal sArea As String = "ALL", Optional ByVal lBIID As Long = -1, Optional ByVal lAEIID As Long = -1, Optional ByVal iDateType As DateType = DateType.ChallanDate, Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal iPaymentStatus As ChallanPaymentStatus = ChallanPaymentStatus.ALL, Optional ByVal mdFromChallanAmt As Double = 0, Optional ByVal mdToChallanAmt As Double = 2, Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING, Optional ByVal mdFromRadaRodaAmt As Double = 0, Optional ByVal piPlotArea As Integer = 0, Optional ByVal piPlotSize As Integer = 1000, Optional ByVal psProposedProject As String = "ALL", Optional ByVal sWard As String = "ALL") As DataSet
        Dim osq As New StringBuilder

        Try


            osq.Append(" Select * ")
            osq.Append(" From ")
            osq.Append(msTCDataBaseName).Append("." & clsDataAccessFunctions.DBUser & "vw_ChallanReport PROP, ")
            osq.Append(msDataBaseName).Append("." & clsDataAccessFunctions.DBUser & "vw_RecordLocation RL ")
            ' The join sits in the WHERE clause so that every filter below can start with AND.
            osq.Append(" Where PROP.Area = RL.LocationID ")

            If UCase(sDeptNm) <> "ALL" Then
                If InStr(1, sDeptNm, ",") > 0 Then
                    sDeptNm = GetComma(sDeptNm)
                    osq.Append(" AND PROP.CaseDept in (").Append(sDeptNm).Append(")")
                Else
                    osq.Append(" AND PROP.CaseDept ='").Append(Replace(sDeptNm, "'", "''")).Append("'")
                End If
            End If

            If UCase(psProposedProject) <> "ALL" Then
                If InStr(1, psProposedProject, ",") > 0 Then
                    psProposedProject = GetComma(psProposedProject)
                    osq.Append(" AND PROP.ProposedProject in (").Append(psProposedProject).Append(")")
                Else
                    osq.Append(" AND PROP.ProposedProject ='").Append(Replace(psProposedProject, "'", "''")).Append("'")
                End If
            End If

            If UCase(sCaseTrack) <> "ALL" Then
                If InStr(1, sCaseTrack, ",") > 0 Then
                    sCaseTrack = GetComma(sCaseTrack)
                    osq.Append(" AND PROP.CaseTrack in (").Append(sCaseTrack).Append(")")
                Else
                    osq.Append(" AND PROP.CaseTrack ='").Append(Replace(sCaseTrack, "'", "''")).Append("'")
                End If
            End If

            ' Here the case type is compared as quoted text, or as a GetComma IN list, so no
            ' numeric conversion is needed.
            If UCase(sCaseType) <> "ALL" Then
                If InStr(1, sCaseType, ",") > 0 Then
                    sCaseType = GetComma(sCaseType)
                    osq.Append(" AND PROP.CaseType  in (").Append(sCaseType).Append(")")
                Else
                    osq.Append(" AND PROP.CaseType ='").Append(Replace(sCaseType, "'", "''")).Append("'")
                End If
            End If

            ' A blank BCPNO is ignored like "ALL". A list gives exact matches through IN, and a
            ' single value gives a prefix match. For example, "X12" becomes LIKE 'X12%'.
            If UCase(sBCPNO) <> "ALL" And Len(Trim(sBCPNO)) <> 0 Then

                If InStr(1, sBCPNO, ",") > 0 Then
                    sBCPNO = GetComma(sBCPNO)
                    osq.Append(" AND PROP.BCPNo in (").Append(sBCPNO).Append(")")
                Else
                    osq.Append(" AND PROP.BCPNo LIKE '").Append(Replace(sBCPNO, "'", "''")).Append("%'")
                End If

            End If

            If UCase(sPropTyp) <> "ALL" Then
                If InStr(1, sPropTyp, ",") > 0 Then
                    sPropTyp = GetComma(sPropTyp)
                    osq.Append(" AND PROP.ProposalType  in (").Append(sPropTyp).Append(")")
                Else
                    osq.Append(" AND PROP.ProposalType ='").Append(Replace(sPropTyp, "'", "''")).Append("'")
                End If
            End If

            If UCase(sArea) <> "ALL" Then
                If InStr(1, sArea, ",") > 0 Then
                    sArea = GetComma(sArea)
                    osq.Append(" AND PROP.Area  in (").Append(sArea).Append(")")
                Else
                    osq.Append(" AND PROP.Area  ='").Append(Replace(sArea, "'", "''")).Append("'")
                End If
            End If
            ' The ward is given as text, so "ALL" rather than -1 means no ward filter. A single
            ' ward is compared as a quoted value.
            If UCase(sWard) <> "ALL" Then
                If InStr(1, sWard, ",") > 0 Then
                    sWard = GetComma(sWard)
                    osq.Append(" AND PROP.WardId  in (").Append(sWard).Append(")")
                Else
                    osq.Append(" AND PROP.WardId  ='").Append(Replace(sWard, "'", "''")).Append("'")
                End If
            End If


            If lBIID <> 0 And lBIID <> -1 Then
                osq.Append(" AND PROP.BIID =").Append(lBIID)
            End If

            If lAEIID <> 0 And lAEIID <> -1 Then
                osq.Append(" AND PROP.AEID=").Append(lAEIID)
            End If
            ' The enum is compared by its integer value against PaymentStatusInt.
            If iPaymentStatus <> ChallanPaymentStatus.ALL Then
                osq.Append(" AND PaymentStatusInt  = " & CInt(iPaymentStatus) & "  ")
            End If

            ' piPlotArea is a mode code. 0 means no filter, 1 means at most piPlotSize, and 2
            ' means above it. For example, mode 1 with the default size gives PlotArea <= 1000.
            ' Any other code adds nothing.
            If piPlotArea <> 0 Then
                If piPlotArea = 1 Then ' LESS
                    osq.Append(" AND PlotArea <= ").Append(piPlotSize)
                ElseIf piPlotArea = 2 Then ' GREATER
                    osq.Append(" AND PlotArea > ").Append(piPlotSize)
                End If
            End If

            ' mdToChallanAmt is both the mode and the upper bound. -1, 0 and 1 compare against the
            ' "from" amounts, and a row passes if either the challan amount or the rada-roda
            ' amount matches. 2, the default, adds nothing. Any other value is the shared upper
            ' bound of a range. For example, froms of 100 and 50 with a to-amount of 500 keep rows
            ' where ChallanAmount is 100–500 or RadaRodaAmount is 50–500.
            Select Case mdToChallanAmt
                Case -1 ' LESS
                    osq.Append(" AND (ChallanAmount < " & mdFromChallanAmt & " OR RadaRodaAmount < " & mdFromRadaRodaAmt & ")  ")
                Case 0 ' EQUAL
                    osq.Append(" AND (ChallanAmount = " & mdFromChallanAmt & " OR RadaRodaAmount = " & mdFromRadaRodaAmt & ")  ")
                Case 1 ' GREATER
                    osq.Append(" AND (ChallanAmount > " & mdFromChallanAmt & " OR RadaRodaAmount > " & mdFromRadaRodaAmt & ")  ")
                Case 2

                ' Because -1, 0, 1 and 2 are mode codes, none of them can serve as the upper end
                ' of a range.
                Case Else ' BETWEEN
                    osq.Append(" AND ((ChallanAmount >=" & mdFromChallanAmt & "  AND ChallanAmount <=  " _
                    & mdToChallanAmt & ") OR  (RadaRodaAmount >=" & mdFromRadaRodaAmt & "  AND RadaRodaAmount <=  " _
                    & mdToChallanAmt & "))  ")

            End Select

            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = #1/1/1900#
            End If

            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now
            End If
            ' An end date left at its 1/1/1900 default means up to now.
            If pdtToDate = #1/1/1900# Then
                pdtToDate = Now
            End If
            ' The default date type is ChallanDate. Date types not listed here, such as
            ' ProposalDate, add no date condition.
            Select Case iDateType
                Case DateType.ApproveDate
                    osq.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovedDate", " AND ", " BETWEEN "))
                Case DateType.ChallanDate
                    osq.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN "))
                Case DateType.SanctionedDate
                    osq.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "SanctionDate", " AND ", " BETWEEN "))
                Case DateType.InwardDate
                    osq.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))
                Case DateType.PaymentDate
                    osq.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "PaymentDate", " AND ", " BETWEEN "))

            End Select

            ' A blank sort column ends up adding no ORDER BY, because the single space trims to
            ' length 0.
            If Len(Trim(psSortOnColumn)) = 0 Then
                psSortOnColumn = " "

            End If
            If Len(Trim(psSortOnColumn)) > 0 Then
                If SortBy = SortOrd.ASCENDING Then
                    osq.Append(" order by " & SqlSortColumn(psSortOnColumn) & " ASC ")

                Else

                    osq.Append(" order by  " & SqlSortColumn(psSortOnColumn) & " DESC ")
                End If
            End If
            ' The query runs on the same "TCDataSource" connection key as the sanction reports.
            Return clsDataAccessFunctions.GetData(osq.ToString, "", Nothing, "TCDataSource")


        Catch ex As Exception
            ' The exception is logged and not re-thrown, so the function returns Nothing.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetChallanReport", ex.Message)
        Finally
            osq = Nothing

        End Try

    End Function
End Class
