' Builds the SQL text for several building-permission reports, runs each query through GetData
' against the "TCDataSource" source and returns the resulting DataSet. Each public function starts
' from a fixed SELECT and appends an AND clause only for each optional argument that is non-blank
' (or, for dates, only when both dates fall after 1900). Text values are put into the SQL
' directly, so single quotes are doubled first, either inline or through ToSqlQuotedList. No state
' is shared between calls, since each function builds its own string. A failure is written to
' ErrorLog, and the function then returns Nothing.
Imports RALNETEC.Security.clsSecurity
Imports RALNETEC.Verification.ClsCommon
Imports RALNETEC.DataAccess
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions


Partial Public Class Reports
#Region " TDR Utilization Summary "


#Region " Get TDR Utilization Details"

    ''' <summary>
    ''' Lists approved utilization rows (ApplicationType 2, TrStatus 3) with developer, area and
    ''' location. Any argument left at its default adds no filter. The result is sorted by location
    ''' short name, then approval date.
    ''' </summary>
    Public Function GetTDRUtilizationSummary(Optional ByVal pdtTransactionFromDate As Date = #1/1/1900#, _
                                             Optional ByVal pdtTransactionToDate As Date = #1/1/1900#, _
                                                 Optional ByVal psDRCType As String = "", _
                                                 Optional ByVal psDRCNO As String = "", _
                                                 Optional ByVal psSectorId As String = "") As DataSet

        Dim lsSQL As New System.Text.StringBuilder

        Try

            ' Distinct collapses rows that the left joins below duplicate into identical copies.
            ' ABS reports TrArea as a positive figure whatever its stored sign, and ISNULL turns a
            ' missing firm name into empty text.
            lsSQL.Append(" Select Distinct BP.ProposalId, TD.DRCNo, BCPNO as UtilizationNo, ISNULL(FD.FirmName,'') as DeveloperName, ABS(TrArea) as Area,  ")
            lsSQL.Append(" Isnull(CCNO,'') as ApprovalNo, BP.CaseType, BP.ApprovalDate,  RL.LocationName , RL.LocationShortName,  ")
            ' Maps DRCTYPE codes 1, 2 and 3 to readable names; any other code, including null,
            ' shows as '-'.
            lsSQL.Append(" CASE TD.DRCTYPE WHEN 1 THEN 'Reservation'	WHEN 2 THEN 'Road' WHEN 3 THEN 'BuiltUp' ELSE '-' END AS DRCTypeName ")
            lsSQL.Append(" From BPPMC_TemplateProposals BP ")
            lsSQL.Append(" Inner Join TDR_TransactionSummary TD On TD.ProposalID=BP.ProposalID ")
            lsSQL.Append(" Inner Join Record$Location RL On RL.LocationID=BP.AreaCode ")
            ' The CC_Pemit_Flag=1 condition sits in the ON clause rather than in WHERE, so
            ' proposals without a flagged sanction row are still returned, just with null sanction
            ' columns.
            lsSQL.Append(" Left Outer Join BP_SanctionDetails SD On SD.ProposalID=BP.ProposalID and CC_Pemit_Flag=1 ")
            lsSQL.Append(" Left Outer Join B_FirmDetails FD On FD.FirmId=TD.FirmID  ")
            lsSQL.Append(" Where BP.ProposalStatus=3 ANd TD.ApplicationType=2 And TD.TrStatus=3 ")

            If (Trim(psDRCType) <> "") Then
                ' ToSqlInList keeps whole numbers and quotes every other token.
                lsSQL.Append(" AND TD.DRCTYPE  in (").Append(ToSqlInList(psDRCType)).Append(")")
            End If
            If (Trim(psDRCNO) <> "") Then
                ' Doubling each single quote keeps a DRC number such as O'1 inside the quoted
                ' literal as 'O''1'.
                lsSQL.Append(" AND TD.DRCNo ='").Append(psDRCNO.Replace("'", "''")).Append("'")
            End If
            If (Trim(psSectorId) <> "") Then
                lsSQL.Append(" AND BP.AreaCode  in (").Append(ToSqlInList(psSectorId)).Append(")")
            End If

            ' The date filter needs both dates. A single date left at its #1/1/1900# default has
            ' year 1900 and fails the test, so passing only one of the two dates leaves the range
            ' unfiltered.
            If pdtTransactionFromDate.Year > 1900 And pdtTransactionToDate.Year > 1900 Then
                lsSQL.Append(clsEnums.GetDateRangeFilteration(pdtTransactionFromDate, pdtTransactionToDate, "TD.TrDate", " AND ", " BETWEEN "))
            End If
            lsSQL.Append(" order by RL.LocationShortName, BP.ApprovalDate ")

            ' Assigning to the function name sets the return value. When an exception occurs this
            ' line is skipped and the DataSet is Nothing.
            GetTDRUtilizationSummary = GetData(lsSQL.ToString, "", Nothing, "TCDataSource")

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetTDRUtilizationSummary", ex.Message)
        End Try

    End Function

#End Region

#End Region

#Region " TDR Transection Summary "


#Region " Get TDR Transection Details"

    ''' <summary>
    ''' Lists transfer rows with developer, receiving name and location, sorted by location and then
    ''' DRC number. It uses the same filter arguments and the same default-means-no-filter rule as
    ''' the utilization report.
    ''' </summary>
    Public Function GetTDRTransectionSummary(Optional ByVal pdtTransactionFromDate As Date = #1/1/1900#, _
                                             Optional ByVal pdtTransactionToDate As Date = #1/1/1900#, _
                                                 Optional ByVal psDRCType As String = "", _
                                                 Optional ByVal psDRCNO As String = "", _
                                                 Optional ByVal psSectorId As String = "") As DataSet

        Dim lsSQL As New System.Text.StringBuilder

        Try

            lsSQL.Append(" Select Distinct  BP.ProposalID, TD.DRCNo, TD.TrNo , ISNULL(FD.FirmName,'') as DeveloperName, ABS(TD.TrArea) as Area ,  ")
            ' getDeveloperName is a database scalar function called once for each row, and a null
            ' result becomes empty text.
            lsSQL.Append(" Isnull(DBO.getDeveloperName(BP.ProposalID, TD.DRCNo),'') as ToName, RL.LocationName , RL.LocationShortName, ")
            lsSQL.Append(" CASE TD.DRCTYPE WHEN 1 THEN 'Reservation'	WHEN 2 THEN 'Road' WHEN 3 THEN 'BuiltUp' ELSE '-' END AS DRCTypeName ")
            lsSQL.Append(" From BPPMC_TemplateProposals BP ")
            lsSQL.Append(" Inner Join Record$Location RL On RL.LocationID=BP.AreaCode ")
            lsSQL.Append(" Inner Join TDR_TransactionSummary TD On TD.ProposalID=BP.ProposalID ")
            lsSQL.Append(" Left Outer Join B_FirmDetails FD On FD.FirmId=TD.FirmID ")
            ' TD.IsBaseline<>1 also drops rows whose IsBaseline is null, because a comparison with
            ' null is never true in SQL. Unlike the utilization query, there is no proposal status
            ' condition.
            lsSQL.Append(" Where TD.ApplicationType=1 And  TD.IsBaseline<>1 And TD.TrStatus=3 And TD.TrType=1 ")

            If (Trim(psDRCType) <> "") Then
                lsSQL.Append(" AND TD.DRCTYPE  in (").Append(ToSqlInList(psDRCType)).Append(")")
            End If
            If (Trim(psDRCNO) <> "") Then
                lsSQL.Append(" AND TD.DRCNo ='").Append(psDRCNO.Replace("'", "''")).Append("'")
            End If
            If (Trim(psSectorId) <> "") Then
                lsSQL.Append(" AND BP.AreaCode  in (").Append(ToSqlInList(psSectorId)).Append(")")
            End If

            If pdtTransactionFromDate.Year > 1900 And pdtTransactionToDate.Year > 1900 Then
                lsSQL.Append(clsEnums.GetDateRangeFilteration(pdtTransactionFromDate, pdtTransactionToDate, "TD.TrDate", " AND ", " BETWEEN "))
            End If

            lsSQL.Append(" Order By RL.LocationShortName, TD.DRCNO ")

            GetTDRTransectionSummary = GetData(lsSQL.ToString, "", Nothing, "TCDataSource")

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetTDRTransectionSummary", ex.Message)
        End Try

    End Function

#End Region
#End Region

#Region "Ward/Zone wise Monthly Revenue Report"


#Region " Get Ward Wise Revenue Details"

    ''' <summary>
    ''' Sums the East, West, North, South and Central revenue columns for each month, with one row
    ''' per Monthyear/MonthyearInt pair.
    ''' </summary>
    Public Function GetWardWiseRevenueDetails(Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, _
                                                  Optional ByVal msCaseType As String = "All", Optional ByVal msZone As String = "", Optional ByVal msWard As String = "", _
                                                  Optional ByVal sAppType As String = "", Optional ByVal msProposalType As String = "") As DataSet

        Dim lsSQL As New System.Text.StringBuilder

        Try
            lsSQL.Append(" select Monthyear, MonthyearInt, SUM(East) as East, SUM(West) as West, SUM(North) as North, SUM(South) as South, SUM(Central) as Central,  ")
            ' Total adds the five group sums. If any zone's SUM is null, because that zone has no
            ' non-null values in the month, the Total for that month is null as well.
            lsSQL.Append(" (SUM(East) + SUM(West) + SUM(North) + SUM(South) + SUM(Central) ) as Total ")
            lsSQL.Append(" From vw_MonthlyRevenueZoneWise Where 1=1 ")
            If (Trim(msProposalType) <> "") Then
                ' The caller's text goes between the quotes supplied here. Several values must be
                ' separated by ',' so that the list becomes ('A','B').
                lsSQL.Append(" AND ProposalType in ('" + ToSqlQuotedList(msProposalType) + "')")
            End If
            ' Only the text All, after trimming, skips this filter. Any other text, an empty
            ' string included, is turned into a CaseType IN list.
            If (Trim(msCaseType) <> "All") Then
                lsSQL.Append(" AND CaseType in ('" + ToSqlQuotedList(msCaseType) + "')")
            End If
            If (Trim(msZone) <> "") Then
                ' The msZone argument filters WardID, and msWard further down filters Sector.
                lsSQL.Append(" AND WardID in (" + ToSqlInList(msZone) + ")")
            End If
            If pdtFromDate.Year > 1900 And pdtToDate.Year > 1900 Then
                lsSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "VerificationDate", " AND ", " BETWEEN "))
            End If
            If (Trim(msWard) <> "") Then
                lsSQL.Append(" AND Sector in (" + ToSqlInList(msWard) + ")")
            End If
            If (Trim(sAppType) <> "") Then
                lsSQL.Append(" AND OwnerPeth in ('" + ToSqlQuotedList(sAppType) + "')")
            End If
            ' Rows are ordered by MonthyearInt, not by the Monthyear label, so the sort follows
            ' the integer column.
            lsSQL.Append(" Group By Monthyear, MonthyearInt Order By MonthyearInt")

            GetWardWiseRevenueDetails = GetData(lsSQL.ToString, "", Nothing, "TCDataSource")

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetWardWiseRevenueDetails", ex.Message)
        End Try

    End Function

#End Region

#End Region

#Region " Get Reservation List"

    ''' <summary>
    ''' Lists reservations, with the TDR area acquired summed for each reservation.
    ''' </summary>
    Public Function GetReservationList(Optional ByVal psSectorId As String = "",
                                           Optional ByVal psReservationType As String = "") As DataSet

        Dim lsSQL As New System.Text.StringBuilder

        Try

            ' SUM(TDRArea) is null when a group has no non-null TDR area, and ISNULL turns that
            ' into 0. MAArea is returned under the name VPArea.
            lsSQL.Append(" Select LocationName, LocationShortName,ResNo, Reservation_Area, Isnull(SUM(TDRArea),0) as AcquireTDRArea , MAArea as VPArea, ")
            lsSQL.Append(" CRZ_Details, Development_Status FROM vw_ReservationAllotment ")
            lsSQL.Append("  Where 1=1 ")

            If (Trim(psSectorId) <> "") Then
                lsSQL.Append(" AND LocationId in (" + ToSqlInList(psSectorId) + ")")
            End If

            If (Trim(psReservationType) <> "") Then
                lsSQL.Append(" AND ReserVation_Type in (" + ToSqlInList(psReservationType) + ")")
            End If

            ' Every selected column that is not summed must appear here, so adding a column to the
            ' SELECT means adding it to this list too.
            lsSQL.Append(" Group By LocationName, LocationShortName, ResNo, Reservation_Area, CRZ_Details, Development_Status, MAArea Order By LocationShortName ")

            GetReservationList = GetData(lsSQL.ToString, "", Nothing, "TCDataSource")

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetReservationList", ex.Message)
        End Try

    End Function

#End Region


#Region " APBAS - Summary Sheet "

    ''' <summary>
    ''' Runs the APBASSummaryProcedure stored procedure for one location and returns its DataSet.
    ''' </summary>
    Public Function APBASSummaryProcedure(ByVal iLocationID As Integer, Optional ByVal pdtFromDate As Date = #1/1/1900#, _
                                          Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal isDateApplicable As Boolean = True) As DataSet

        Dim lsSql As String
        Dim lbIsOverduePorposals As Boolean = False

        Try

            ' With the defaults (isDateApplicable True and both dates at #1/1/1900#), the
            ' procedure receives 19000101 00:00:00.000 to 19000101 23:59:59.000, a single day.
            If isDateApplicable = True Then
                ' The range covers whole days, from midnight of pdtFromDate to 23:59:59 of
                ' pdtToDate. The dates are joined in as yyyyMMdd text, whatever the current
                ' culture.
                lsSql = " EXEC DBO.APBASSummaryProcedure " & iLocationID & ",'" & pdtFromDate.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & " 00:00:00.000','" & pdtToDate.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & " 23:59:59.000'"
            Else
                ' When dates do not apply, the range runs from the start of 1900 to the current
                ' time, formatted by SqlDateText.
                lsSql = " EXEC DBO.APBASSummaryProcedure " & iLocationID & ",'1900-01-01 00:00:00.000','" & SqlDateText(Now) & "'"
            End If


            APBASSummaryProcedure = GetData(lsSql.ToString, "", Nothing, "TCDataSource")

        Catch ex As Exception
            ErrorLog(Today, "seBPAMSReports", "Reports", "APBASSummaryProcedure", ex.Message)
        End Try

    End Function

#End Region


#Region " Get Divisionwise pendency details"

    ''' <summary>
    ''' Gives pending proposal counts for each stage column per division and ward, plus a row total.
    ''' </summary>
    Public Function GetDivisionWisePendency(Optional ByVal pdtFromDate As Date = #1/1/1900#, _
                                           Optional ByVal pdtToDate As Date = #1/1/1900#, _
                                          Optional ByVal msCaseType As String = "", _
                                            Optional ByVal msDivision As String = "", _
                                             Optional ByVal msWard As String = "", _
                                             Optional ByVal msProposalType As String = "", _
                                             Optional ByVal mdPlotAreaFrom As Double = 0, _
                                             Optional ByVal mdPlotAreaTO As Double = 0) As DataSet

        Dim lsSQL As New System.Text.StringBuilder

        Try

            lsSQL.Append(" Select Division, Ward, SUM(InwardClerk) AS InwardClerk,SUM(MuniSurveyor) AS MuniSurveyor , SUM(JE) AS JE, SUM(AE) AS AE, ")
            lsSQL.Append(" SUM(DYCE) AS DYCE, SUM(ATP) AS ATP, SUM(DYCP) As DYCP, SUM(ADTP) AS ADTP, SUM(DMC) AS DMC, SUM(Comm) AS Comm, ")
            ' The stages are added within each row before summing. A row with a null stage column
            ' produces a null sum, and SUM then leaves that row out of Total, though its other
            ' columns still count in their own sums.
            lsSQL.Append(" SUM (InwardClerk + MuniSurveyor + JE + AE + DYCE + ATP + DYCP + ADTP + DMC + Comm) as Total ")
            lsSQL.Append(" From VW_PendingProposals ")
            lsSQL.Append("  Where 1=1 ")

            If (Trim(msProposalType) <> "") Then
                lsSQL.Append(" AND ProposalType in ('" + ToSqlQuotedList(msProposalType) + "')")
            End If

            If (Trim(msCaseType) <> "") Then
                ' Unlike the revenue report, CaseType here goes through ToSqlInList, so the caller
                ' passes plain separated values without quotes.
                lsSQL.Append(" AND CaseType in (" + ToSqlInList(msCaseType) + ")")
            End If

            If (Trim(msDivision) <> "") Then
                ' msDivision filters WardID, and msWard filters AreaCode.
                lsSQL.Append(" AND WardID in (" + ToSqlInList(msDivision) + ")")
            End If

            If pdtFromDate.Year > 1900 And pdtToDate.Year > 1900 Then
                lsSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))
            End If

            If (Trim(msWard) <> "") Then
                lsSQL.Append(" AND AreaCode in (" + ToSqlInList(msWard) + ")")
            End If

            ' Each plot area bound is applied on its own, and zero means no bound. For example,
            ' From 100 with To 0 adds only PlotArea >=100.
            If mdPlotAreaFrom > 0 Then

                lsSQL.Append(" AND PlotArea >=" & mdPlotAreaFrom)

            End If

            If mdPlotAreaTO > 0 Then

                lsSQL.Append(" AND PlotArea <=" & mdPlotAreaTO)


            End If

            lsSQL.Append(" GROUP BY Division,Ward ORDER BY  Division, Ward ")

            GetDivisionWisePendency = GetData(lsSQL.ToString, "", Nothing, "TCDataSource")

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetDivisionWisePendency", ex.Message)
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Treats the three characters ',' as the separator between values, doubles any single quotes
    ''' inside each value, and joins the values again with ','. For example, A','O'B becomes
    ''' A','O''B, and the caller wraps it as ('A','O''B'). An empty input gives one empty value.
    ''' </summary>
    Private Shared Function ToSqlQuotedList(ByVal psValues As String) As String
        Dim lsItems() As String = psValues.Split(New String() {"','"}, StringSplitOptions.None)
        For liIndex As Integer = 0 To lsItems.Length - 1
            lsItems(liIndex) = lsItems(liIndex).Replace("'", "''")
        Next
        Return String.Join("','", lsItems)
    End Function

#Region " Enums "

    ''' <summary>
    ''' The enums below only give names to integer codes. Several declare an All member, but its
    ''' value differs: -1 in some, 0 in others.
    ''' </summary>
    Public Enum BudgetHeadType As Integer
        WithChild = 1
        WithoutChild = 2
    End Enum

    Public Enum ChallanDateType As Integer
        All = 0
        ChallanDate = 1
        PaymentDate = 2
    End Enum

    Public Enum ChallanPaymentStatus As Integer
        UNPAID = 0
        PAID = 1
        ALL = -1
    End Enum

    Public Enum DateType As Integer
        InwardDate = 1
        ApprovalDate = 2
        SanctionedDate = 3
        ScrutinyDueDate = 4
        ChallanDate = 5
        SiteVisitDate = 6
        PaymentDate = 7
        DocReceivedDate = 8
        ''' <summary>
        ''' ApprovedDate and SanctionDate are aliases for 2 and 3, so either name compares equal to
        ''' the name it copies.
        ''' </summary>
        ApprovedDate = ApprovalDate
        SanctionDate = SanctionedDate
        ProposalDate = 9
        ApproveDate = 10
        ServiceDate = 11
        SubDivisionLayoutDate = 12
        CCDate = 13
        PaymentDateonly = 14
        CommencementDate = 15
        ProposedDated = 16
        ReceivedDate = 17
        BetweenScrutiny = 18
        BetweenPreSub = 19
    End Enum

    Public Enum HardCoprReceived As Integer
        All = -1
        Received = 1
        NotReceived = 2
    End Enum

    Public Enum ProjectType As Integer
        NewProject = 1
        OldProject = 2
    End Enum

    Public Enum ProposalStatus As Integer
        ALL = 0
        InProcess = 1
        Rejected = 2
        Approved = 3
    End Enum

    Public Enum ReportType As Integer
        MonthWiseSanctionReport = 1
        AreaWiseSanactionReport = 2
        ProposalSanctionReport = 3
        case4 = 4
        PrintingCell = 5
        ''' <summary>
        ''' PrintCellReport equals PrintingCell (5), and AreaWiseSanctionReport equals
        ''' AreaWiseSanactionReport (2).
        ''' </summary>
        PrintCellReport = PrintingCell
        AreaWiseSanctionReport = AreaWiseSanactionReport
        IllegalConstructionSummary = 6
        AllApprovedCaseReport = 7
        MonthWiseAreaSanctionReprot = 8
        SanctionedList = 9
        ZoneWiseProposalReceivedSanctioned = 10
        MonthLandLocationWiseReport = 11
        AllApplicationCardTypeMonthWiseREport = 12
        LandLocationWiseReport = 13
        KeywiseSanctionReport = 14
        OverAllReport = 15
    End Enum

    Public Enum SanctionLimit As Integer
        ALL = 0
        Intime = 1
        Warning = 2
        Overdue = 3
        SPL = 4
        NonImc = 5
        IMC = 6
        Normal = 7
        Deviated = 8
        DeliberatelyDeviated = 9
    End Enum

    Public Enum SortOrd As Integer
        ASCENDING = 0
        DESCENDING = 1
    End Enum

    Public Enum enBillType As Integer
        WithoutBill = 0
        WithBill = 1
    End Enum

    Public Enum enFilterType As Integer
        All = -1
        ProposalData = 1
        PlotData = 2
        Building = 3
        Floor = 4
        Flat = 5
    End Enum

    Public Enum enFiterDateType As Integer
        Consultant_submitted = 0
        Document_receive_in_corporation = 1
    End Enum

    Public Enum enFiterType As Integer
        SubDivisionLayoutDate = 0
        DocReceiveDate = 1
    End Enum

    Public Enum enMessageScrInclude As Integer
        Yes = 1
        No = 2
    End Enum

    Public Enum enSanctionType As Integer
        All = -1
        ''' <summary>
        ''' The values do not follow declaration order: Plinth is 1 and Occupency is 2.
        ''' </summary>
        Commencement = 0
        Occupency = 2
        Plinth = 1
        IOD = 3
        Scrutiny = 4
    End Enum

#End Region


End Class
