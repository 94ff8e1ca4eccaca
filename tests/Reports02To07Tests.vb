''' <summary>
''' Tests the report methods of Reports against a real PostgreSQL database: each test seeds its own
''' rows through the Db module, calls one report and checks the returned rows through Rows and Col.
''' Seeding must come first, because a test's first Reset truncates every dbo table and later Resets
''' in the same test empty only the tables they name. Tests share that one database, which is why
''' the assembly turns off parallel runs. The helpers fill related tables in step, with ids, dates
''' and areas chosen so each expected value can be worked out by hand.
''' </summary>
Public Class Reports02To07Tests

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so every test gets its own Reports
    ''' object.
    ''' </summary>
    Private ReadOnly moReports As New Reports

    ''' <summary>
    ''' Area code 4 matches the "North" location row that the callers add, and plot area is four
    ''' times the residential area, so 100 gives 400. The UPDATE has no WHERE and rewrites every
    ''' row, but each value comes from the row's own sanctiondate, so repeating it changes nothing:
    ''' 2024-01-05 gives "JAN 2024" and 202401.
    ''' </summary>
    Private Shared Sub AddSanction(ByVal psTable As String, ByVal piId As Integer, ByVal pdtSanction As Date, ByVal psDept As String, ByVal pdResidential As Decimal)
        Insert(psTable, "proposalid, bcpno, ccno, sanctiondate, area, casedept, casetrack, residentialarea, nonresidentialarea, fsi, casetype, plotarea", piId, "B" & piId, "CC" & piId, pdtSanction, 4, psDept, "RT", pdResidential, 10D, 1.5D, 2, pdResidential * 4)
        If psTable <> "vw_printcell" Then Execute("UPDATE dbo." & psTable & " SET sanactioncase = 1, monthyear = upper(to_char(sanctiondate, 'Mon YYYY')), sanctionyearint = to_char(sanctiondate, 'YYYYMM')::int")
    End Sub

    ''' <summary>
    ''' Seeds two BP sanctions in January 2024 (100 and 50), one BP and one TP in February 2024, and
    ''' a February 2023 row that lies outside the 2024 ranges the tests ask for.
    ''' </summary>
    Private Shared Sub AddMonthSanctions()
        Reset("vw_rptmonthwisesancation", "vw_printcell", "vw_recordlocation")
        Insert("vw_recordlocation", "locationid, locationname, locationshortname", 4, "North", "N")
        AddSanction("vw_rptmonthwisesancation", 1, New Date(2024, 1, 5), "BP", 100D)
        AddSanction("vw_rptmonthwisesancation", 2, New Date(2024, 1, 20), "BP", 50D)
        AddSanction("vw_rptmonthwisesancation", 3, New Date(2024, 2, 2), "BP", 30D)
        AddSanction("vw_rptmonthwisesancation", 4, New Date(2024, 2, 3), "TP", 70D)
        AddSanction("vw_rptmonthwisesancation", 5, New Date(2023, 2, 3), "BP", 70D)
    End Sub

    <Fact>
    Public Sub GetMonthWiseSanction_SumsSanctionsPerMonth()
        AddMonthSanctions()

        ' January's totals work out as 150 residential + 2 × 10 non-residential = 170 area and 1.5
        ' + 1.5 = 3 FSI. The February count of 1 shows that the TP row is not counted.
        Dim loRows = Rows(moReports.GetMonthWiseSanction(pdtFromDate:=New Date(2024, 1, 1), pdtToDate:=New Date(2024, 12, 31), psSortOnColumn:="SanctionYearInt"))

        Assert.Equal({"JAN 2024", "FEB 2024"}, loRows.Select(Function(r) CStr(r("MonthYear"))).ToArray())
        Assert.Equal({2, 1}, loRows.Select(Function(r) CInt(r("TotalSanctionedCase"))).ToArray())
        Assert.Equal(170D, CDec(loRows(0)("TotalArea")))
        Assert.Equal(3D, CDec(loRows(0)("TotalFSI")))
        Assert.Equal(150D, CDec(loRows(0)("ResidentialArea")))
        ' February's FSI of 1.5 is below January's 3, so an ascending sort on TotalFSI puts
        ' February first.
        Assert.Equal({"FEB 2024", "JAN 2024"}, Col(Rows(moReports.GetMonthWiseSanction(pdtFromDate:=New Date(2024, 1, 1), pdtToDate:=New Date(2024, 12, 31), psSortOnColumn:="TotalFSI")), "MonthYear"))
    End Sub

    <Fact>
    Public Sub GetMonthWiseSanction_ListReportsReadTheirOwnViewAndFilterOnTheFileNumber()
        AddMonthSanctions()
        AddSanction("vw_rptmonthwisesancation", 11, New Date(2024, 1, 5), "BP", 1D)
        ' Row 12 goes only into vw_printcell, so the print report can find it only if it reads
        ' that view.
        AddSanction("vw_printcell", 12, New Date(2024, 1, 7), "BP", 1D)

        ' The bcpno filter alone picks out row 11 among six rows. The expected "" shows that the
        ' report returns empty text for AutoDCRKey, which no seed row sets.
        Dim loIllegal = Rows(moReports.GetMonthWiseSanction(sBCPNO:="B11", iReportType:=Reports.ReportType.IllegalConstructionSummary))
        Dim loPrint = Rows(moReports.GetMonthWiseSanction(iReportType:=Reports.ReportType.PrintCellReport, psSortOnColumn:="BCPNo"))

        Assert.Equal("B11", loIllegal.Single()("BCPNo"))
        Assert.Equal("", loIllegal.Single()("AutoDCRKey"))
        Assert.Equal("North", loIllegal.Single()("LocationName"))
        Assert.Equal("B12", loPrint.Single()("BCPNo"))
    End Sub

    ''' <summary>
    ''' docid is 100 + id, which links each proposal to its message row. The layout date falls 2
    ''' days after inward and the approval date 9 days after, so each date type selects a different
    ''' day.
    ''' </summary>
    Private Shared Sub AddInward(ByVal piId As Integer, ByVal psBcp As String, ByVal pdtInward As Date, ByVal pdFloorArea As Decimal, ByVal piDesignation As Integer)
        Insert("bppmc_templateproposals", "proposalid, docid, bcpno, tempno, inwarddate, areacode, casedept, casetrack, ownerfname, ownermname, ownerlname, applicantname, approvaldate",
               piId, 100 + piId, psBcp, "T" & piId, pdtInward, 4, "BP", "RT", "Ravi", "K", "Rao" & piId, "App", pdtInward.AddDays(9))
        Insert("message", "msgid, msgsubtypid, statusreason, currentdesignationid", 100 + piId, 0, "Reason" & piId, piDesignation)
        Insert("bp_proposal_annexurea1", "proposalid, subdivisionlayoutdate", piId, pdtInward.AddDays(2))
        Insert("bp_proposal_annexurea2", "proposalid, proposalfloorarea", piId, pdFloorArea)
    End Sub

    ''' <summary>
    ''' Proposal 2 has an empty bcpno, and proposal 4 falls in May, outside the March ranges the
    ''' tests use. Designations are 3, 4, 4 and 3.
    ''' </summary>
    Private Shared Sub ResetInward()
        Reset("bppmc_templateproposals", "message", "bp_proposal_annexurea1", "bp_proposal_annexurea2", "record$location")
        Insert("record$location", "locationid, locationname, locationshortname", 4, "North", "N")
        AddInward(1, "B1", New Date(2024, 3, 2), 300D, 3)
        AddInward(2, "", New Date(2024, 3, 9), 450D, 4)
        AddInward(3, "B3", New Date(2024, 3, 10), 900D, 4)
        AddInward(4, "B4", New Date(2024, 5, 1), 100D, 3)
    End Sub

    <Fact>
    Public Sub GetMonthWiseInwardCases_ListsInwardProposalsWithOwnerAndLocation()
        ResetInward()

        ' Sorted descending by inward date: March 10 (B3), March 9, then March 2 (B1). Proposal 2
        ' appears as "T2" because its empty BCP number gives way to the template number.
        Dim loRows = Rows(moReports.GetMonthWiseInwardCases(pdtFromDate:=New Date(2024, 3, 1), pdtToDate:=New Date(2024, 3, 31), psSortOnColumn:="INWARDDATE", SortBy:=Reports.SortOrd.DESCENDING))

        Assert.Equal({"B3", "T2", "B1"}, loRows.Select(Function(r) CStr(r("BCPNO"))).ToArray())
        Assert.Equal("Ravi K Rao3", loRows(0)("OWNERNAME"))
        Assert.Equal("North", loRows(0)("LOCATIONNAME"))
        Assert.Equal("Reason3", loRows(0)("StatusReason"))
    End Sub

    <Fact>
    Public Sub GetMonthWiseInwardCases_DateTypesPickTheirColumn()
        ResetInward()

        ' The layout date for proposal 2 is March 9 + 2 = March 11. Proposal 1's approval date is
        ' also March 11, so the single row shows that only the layout column is filtered.
        Dim loLayout = Rows(moReports.GetMonthWiseInwardCases(pdtFromDate:=New Date(2024, 3, 11), pdtToDate:=New Date(2024, 3, 11), iDateType:=Reports.DateType.SubDivisionLayoutDate))
        ' The approval date for proposal 3 is March 10 + 9 = March 19, and no other approval date
        ' falls on that day.
        Dim loApproval = Rows(moReports.GetMonthWiseInwardCases(pdtFromDate:=New Date(2024, 3, 19), pdtToDate:=New Date(2024, 3, 19), iDateType:=Reports.DateType.ApprovalDate))

        Assert.Equal("T2", loLayout.Single()("BCPNO"))
        Assert.Equal("B3", loApproval.Single()("BCPNO"))
    End Sub

    <Fact>
    Public Sub GetMonthWiseInwardCases_TORDAVEX_FiltersFloorAreaAndDesignation()
        ResetInward()

        ' Among the March proposals, proposal 1 drops out on designation 3 and proposal 3 on floor
        ' area 900 above 500. That leaves proposal 2 (450, designation 4).
        Dim loRows = Rows(moReports.GetMonthWiseInwardCases_TORDAVEX(piPlotArea:=1, piPlotSize:=500, pdtFromDate:=New Date(2024, 3, 1), pdtToDate:=New Date(2024, 3, 31), piCurrentDesigID:="4, 5", psSortOnColumn:="BCPNO"))

        Assert.Equal("T2", loRows.Single()("BCPNO"))
        Assert.Equal("Ravi K Rao2", loRows.Single()("OWNERNAME"))
        ' A designation list holding more than numbers and commas makes the method return Nothing
        ' instead of a table.
        Assert.Null(moReports.GetMonthWiseInwardCases_TORDAVEX(piCurrentDesigID:="4 or 1=1"))
    End Sub

    <Fact>
    Public Sub GetMonthWiseSanction_IMC_SumsPerAreaAndListsApprovedCases()
        AddMonthSanctions()

        ' Counts the three 2024 BP sanctions under area 4. The TP row is left out, so one North
        ' row remains.
        Dim loArea = Rows(moReports.GetMonthWiseSanction_IMC(iReportType:=Reports.ReportType.case4, pdtFromDate:=New Date(2024, 1, 1), pdtToDate:=New Date(2024, 12, 31), psSortOnColumn:="Area"))
        ' No dates are given, so the 2023 row B5 is kept while TP row B4 is not. The plot areas of
        ' 400, 200, 120 and 280 all fall within "<= 500".
        Dim loCases = Rows(moReports.GetMonthWiseSanction_IMC(iReportType:=Reports.ReportType.AllApprovedCaseReport, sCaseType:="2", piPlotArea:="<= 500", psSortOnColumn:="BCPNo"))

        Assert.Equal(3, CInt(loArea.Single()("TotalSanctionedCase")))
        Assert.Equal("North", loArea.Single()("LocationName"))
        Assert.Equal({"B1", "B2", "B3", "B5"}, loCases.Select(Function(r) CStr(r("BCPNo"))).ToArray())
    End Sub

    <Fact>
    Public Sub GetChallanReport_FiltersTheDateColumnThatTheDateTypeNames()
        Reset("vw_challanreport", "vw_recordlocation")
        Insert("vw_recordlocation", "locationid, locationname, locationshortname", 4, "North", "N")
        ' A has its challan date in the March range, C has its inward date there, and B has both.
        ' Only C is unpaid.
        Insert("vw_challanreport", "bcpno, area, casedept, casetrack, challandate, inwarddate, paymentstatusint, challanamount", "A", 4, "BP", "RT", New Date(2024, 3, 5), New Date(2023, 1, 5), 1, 500D)
        Insert("vw_challanreport", "bcpno, area, casedept, casetrack, challandate, inwarddate, paymentstatusint, challanamount", "B", 4, "BP", "RT", New Date(2024, 3, 6), New Date(2024, 3, 6), 1, 700D)
        Insert("vw_challanreport", "bcpno, area, casedept, casetrack, challandate, inwarddate, paymentstatusint, challanamount", "C", 4, "BP", "RT", New Date(2023, 3, 6), New Date(2024, 3, 7), 0, 900D)

        Dim ldtFrom As New Date(2024, 3, 1), ldtTo As New Date(2024, 3, 31)
        ' Without a date type the challan date is filtered, which gives A and B.
        Dim loByChallan = Rows(moReports.GetChallanReport(pdtFromDate:=ldtFrom, pdtToDate:=ldtTo, psSortOnColumn:="BCPNo"))
        Dim loByInward = Rows(moReports.GetChallanReport(iDateType:=Reports.DateType.InwardDate, pdtFromDate:=ldtFrom, pdtToDate:=ldtTo, psSortOnColumn:="BCPNo"))
        ' Filtering on inward date keeps B and C, and the paid status then leaves only B.
        Dim loPaid = Rows(moReports.GetChallanReport(iDateType:=Reports.DateType.InwardDate, pdtFromDate:=ldtFrom, pdtToDate:=ldtTo, iPaymentStatus:=Reports.ChallanPaymentStatus.PAID, mdFromChallanAmt:=600, mdToChallanAmt:=1))

        Assert.Equal({"A", "B"}, loByChallan.Select(Function(r) CStr(r("BCPNo"))).ToArray())
        Assert.Equal({"B", "C"}, loByInward.Select(Function(r) CStr(r("BCPNo"))).ToArray())
        Assert.Equal("North", loByChallan(0)("LocationName"))
        Assert.Equal("B", loPaid.Single()("BCPNo"))
    End Sub

    <Fact>
    Public Sub GetReconcilation_ListsReconciledChallansOfTheDepartment()
        Reset("bppmc_reconcilchallan")
        ' Rows 1 and 2 are BP in April 2024. Row 3 is TP and row 4 is from 2023, so each of those
        ' fails one filter.
        Insert("bppmc_reconcilchallan", "srno, challanid, proposalid, challanno, challanamount, reconciledate, depttype", 1, 10, 7, "CH-1", 100D, New Date(2024, 4, 2), "BP")
        Insert("bppmc_reconcilchallan", "srno, challanid, proposalid, challanno, challanamount, reconciledate, depttype", 2, 11, 7, "CH-2", 200D, New Date(2024, 4, 3), "BP")
        Insert("bppmc_reconcilchallan", "srno, challanid, proposalid, challanno, challanamount, reconciledate, depttype", 3, 12, 7, "CH-3", 300D, New Date(2024, 4, 3), "TP")
        Insert("bppmc_reconcilchallan", "srno, challanid, proposalid, challanno, challanamount, reconciledate, depttype", 4, 13, 7, "CH-4", 400D, New Date(2023, 4, 3), "BP")

        Dim loRows = Rows(moReports.GetReconcilation(mlProposalIDc:=7, stxtfrdate:=New Date(2024, 4, 1), stxttodate:=New Date(2024, 4, 30), SortOrder:="ChallanNo", Orderby:=Reports.SortOrd.DESCENDING))
        ' A sort text carrying more than a column name must still run the query. The challan
        ' number alone then selects CH-1, whose challan id is 10.
        Dim loOne = Rows(moReports.GetReconcilation(sChallanNo:="CH-1", SortOrder:="ChallanNo DESC; x"))

        Assert.Equal({"CH-2", "CH-1"}, loRows.Select(Function(r) CStr(r("ChallanNo"))).ToArray())
        Assert.Equal(200D, CDec(loRows(0)("ChallanAmount")))
        Assert.Equal(10, CInt(loOne.Single()("ChallanId")))
    End Sub

    <Fact>
    Public Sub GetSummary_CountsPerMonthAndInwardType()
        Reset("vw_summeryreport")
        ' Each array holds inward date, message subtype, total inward and total approved. The
        ' subtype-1 row and the 2023 row fall outside the filters.
        For Each loRow In {New Object() {New Date(2024, 1, 3), 0, 2, 1}, New Object() {New Date(2024, 1, 9), 0, 3, 2}, New Object() {New Date(2024, 1, 9), 1, 4, 0}, New Object() {New Date(2024, 2, 1), 0, 5, 5}, New Object() {New Date(2023, 2, 1), 0, 9, 9}}
            Insert("vw_summeryreport", "inwarddate, msgsubtypid, totalinward, totalapproved, casetrack, casedept", loRow(0), loRow(1), loRow(2), loRow(3), "RT", "BP")
        Next

        ' January totals 2 + 3 = 5 inward and 1 + 2 = 3 approved over the two subtype-0 rows. The
        ' subtype-1 row's 4 would have raised the inward count to 9.
        Dim loRows = Rows(moReports.GetSummary(pdtFromDate:=New Date(2024, 1, 1), pdtToDate:=New Date(2024, 2, 29), psInwardType:="0"))

        Assert.Equal({"JAN 2024", "FEB 2024"}, loRows.Select(Function(r) CStr(r("MonthYear"))).ToArray())
        Assert.Equal({202401, 202402}, loRows.Select(Function(r) CInt(r("MonthYearInt"))).ToArray())
        Assert.Equal({5, 5}, loRows.Select(Function(r) CInt(r("TotalInward"))).ToArray())
        Assert.Equal(3, CInt(loRows(0)("TotalApproved")))
    End Sub

    <Fact>
    Public Sub GetRevenue_SumsTheChosenHeadsPerMonth()
        Reset("vw_revenuereport")
        ' Nothing in the compound column becomes DBNull through Insert, so January's compound
        ' total comes to 1 from the first row alone.
        For Each loRow In {New Object() {New Date(2024, 1, 3), 10D, 1D}, New Object() {New Date(2024, 1, 9), 20D, Nothing}, New Object() {New Date(2024, 2, 1), 5D, 2D}, New Object() {New Date(2022, 2, 1), 7D, 7D}}
            Dim ldtChallan As Date = CDate(loRow(0))
            ' The month number is year × 100 + month, so January 2024 gives 202401.
            Insert("vw_revenuereport", "monthyear, monthyearint, challandate, paymentdate, certifyfees, compoundfees, casedept, casetrack", MonthName(ldtChallan.Month, True) & ldtChallan.Year, ldtChallan.Year * 100 + ldtChallan.Month, ldtChallan, ldtChallan, loRow(1), loRow(2), "BP", "RT")
        Next

        Dim loRows = Rows(moReports.GetRevenue(pdtFromDate:=New Date(2024, 1, 1), pdtToDate:=New Date(2024, 12, 31), psbudgethead:="1,2"))
        ' With no dates, all three distinct months are kept, including February 2022.
        Dim loDefault = Rows(moReports.GetRevenue(psbudgethead:="NA"))

        Assert.Equal({202401, 202402}, loRows.Select(Function(r) CInt(r("MonthYearInt"))).ToArray())
        Assert.Equal({30D, 5D}, loRows.Select(Function(r) CDec(r("CertifyFees"))).ToArray())
        Assert.Equal(1D, CDec(loRows(0)("CompoundFees")))
        Assert.Equal(3, loDefault.Length)
    End Sub

End Class
