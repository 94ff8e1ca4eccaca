' Jobs of Reports.14.vb to Reports.20.vb, each called as a caller would on rows of its own.
Public Class Reports14To20Tests

    ''' <summary>
    ''' One Reports object serves every call in a test; xUnit builds a new instance of the class for
    ''' each Fact, so nothing carries from one test to the next through this field.
    ''' </summary>
    Private ReadOnly moReports As New Reports

    ''' <summary>
    ''' Column order for the rows AddJnnurm writes: the three dates are, in turn, sanction, approved
    ''' and proposal date, and plot area comes last; the date-type and plot-size tests below depend
    ''' on this order.
    ''' </summary>
    Private Const JnnurmCols As String = "proposalid, bcpno, area, casedept, casetrack, sanctiondate, approveddate, proposaldate, ownername, plotarea"

    <Fact>
    Public Sub GetBudgetWiseDetails_ListsPaidBudgetHeadsOfChallansInTheRange()
        ' Reset is given all six tables the budget report reads, so rows from other tests cannot
        ' reach the result.
        Reset("bppmc_templatechallan", "bppmc_challanbudgetdetail", "record$location", "bppmc_templateproposals", "message", "bppmc_templatesanctions")
        Insert("record$location", "locationid, locationname, locationshortname", 5, "North", "N")
        ' Proposals 1 and 2 each get a message, a proposal row and one challan. The challan id is
        ' ten times the proposal id (10 and 20), and the payment date is 10 February of 2023 plus
        ' the id: 2024 for challan 10 and 2025 for challan 20.
        For Each liId As Integer In {1, 2}
            Insert("message", "msgid, msgsubtypid", liId, 0)
            Insert("bppmc_templateproposals", "proposalid, docid, areacode, casedept, casetrack, bcpno, tempno, ownerfname, ownermname, ownerlname, inwarddate, plotarea", liId, liId, 5, "BP", "RT", "B" & liId, "T" & liId, "Ram", "K", "Rao", New Date(2024, 1, 15), 900)
            Insert("bppmc_templatechallan", "proposalid, challanid, challanno, challandate, totalchallanamount, challanstatus, paymentdate", liId, liId * 10, "C" & liId, New Date(2024, 2, 1), 700, 1, New Date(2023 + liId, 2, 10))
        Next
        ' Only proposal 2 has a sanction, and it supplies the CCDate checked on the first row.
        Insert("bppmc_templatesanctions", "proposalid, ccno, ccdate", 2, "CC2", New Date(2025, 3, 5))
        ' Challan 20 is split over heads 3, 4 and 5 with 500, 0 and 200; challan 10 puts 900 on
        ' head 3 but was paid in 2024.
        Insert("bppmc_challanbudgetdetail", "challanid, budgetid, amount", 20, 3, 500)
        Insert("bppmc_challanbudgetdetail", "challanid, budgetid, amount", 20, 4, 0)
        Insert("bppmc_challanbudgetdetail", "challanid, budgetid, amount", 20, 5, 200)
        Insert("bppmc_challanbudgetdetail", "challanid, budgetid, amount", 10, 3, 900)

        ' Without piBudgetID every head counts; challan 10 was paid in 2024, outside the range.
        Dim loRows = Rows(moReports.GetBudgetWiseDetails(pdtFromDate:=New Date(2025, 1, 1), pdtToDate:=New Date(2025, 12, 31), psSortOnColumn:="BudgetID", SortBy:=Reports.SortOrd.DESCENDING))

        ' Head 4 is expected to be absent because its amount is 0. The two remaining heads come
        ' sorted by BudgetID descending, 5 before 3, and their amounts follow in that order at 200
        ' and 500.
        Assert.Equal({"5", "3"}, Col(loRows, "BudgetID"))
        Assert.Equal({200D, 500D}, loRows.Select(Function(r) CDec(r("BudgetAmount"))).ToArray())
        Assert.Equal("B2", loRows(0)("BCPNO"))
        ' The owner name is expected as first, middle and last name joined by single spaces. Both
        ' dates are expected in day/month/year form, so 15 January 2024 reads "15/01/2024".
        Assert.Equal("Ram K Rao", loRows(0)("OWNERNAME"))
        Assert.Equal("15/01/2024", loRows(0)("InwardDate"))
        Assert.Equal("05/03/2025", loRows(0)("CCDate"))
        Assert.Equal("North", loRows(0)("LOCATIONNAME"))
        ' Passing piBudgetID 3 leaves one head. Challan 10's own head-3 row of 900 still stays out
        ' because it was paid in 2024.
        Assert.Equal({"3"}, Col(Rows(moReports.GetBudgetWiseDetails(piBudgetID:=3, pdtFromDate:=New Date(2025, 1, 1), pdtToDate:=New Date(2025, 12, 31))), "BudgetID"))
    End Sub

    ''' <summary>
    ''' Fills the given JNNURM view with four proposals, all in location 4 ("East", written to both
    ''' location tables). J1 has sanction 10 March 2024, plot 800 and department BP. J2 was
    ''' sanctioned in 2023 but approved and proposed in 2024, with plot 1500. J3 has department
    ''' "O'Neil" with a quote and was sanctioned in 2024. J4 has department XX and was sanctioned in
    ''' 2024.
    ''' </summary>
    Private Sub AddJnnurm(ByVal psView As String)
        Reset(psView, "vw_recordlocation", "bppmc_templateproposals", "record$location")
        Insert("vw_recordlocation", "locationid, locationname, locationshortname", 4, "East", "E")
        Insert("record$location", "locationid, locationname", 4, "East")
        Insert(psView, JnnurmCols, 1, "J1", 4, "BP", "RT", New Date(2024, 3, 10), New Date(2023, 5, 1), New Date(2023, 1, 2), "Asha", 800)
        Insert(psView, JnnurmCols, 2, "J2", 4, "BP", "RT", New Date(2023, 1, 1), New Date(2024, 5, 1), New Date(2024, 1, 2), "Bina", 1500)
        Insert(psView, JnnurmCols, 3, "J3", 4, "O'Neil", "RT", New Date(2024, 4, 10), New Date(2023, 5, 1), New Date(2023, 1, 2), "Chetan", 700)
        Insert(psView, JnnurmCols, 4, "J4", 4, "XX", "RT", New Date(2024, 4, 11), New Date(2023, 5, 1), New Date(2023, 1, 2), "Dev", 700)
        ' Only proposal 1 has a proposal row, which gives plot number 12 and an empty CTS number
        ' for the address.
        Insert("bppmc_templateproposals", "proposalid, plotno, ctsno, areacode", 1, "12", "", 4)
    End Sub

    <Fact>
    Public Sub GetJnnurmSanction_ListsSanctionedProposalsOfTheDepartments()
        AddJnnurm("vw_jnnurm")

        ' Departments "BP,O'Neil" keep J1 and J3 and drop J4 (XX); J2's 2023 sanction date is
        ' outside 2024. Descending BCPNo gives J3 then J1, and the quote inside O'Neil must still
        ' match.
        Dim loRows = Rows(moReports.GetJnnurmSanction(sDeptNm:="BP,O'Neil", pdtFromDate:=New Date(2024, 1, 1), pdtToDate:=New Date(2024, 12, 31), iReportType:=Reports.ReportType.SanctionedList, psSortOnColumn:="BCPNo", SortBy:=Reports.SortOrd.DESCENDING))

        Assert.Equal({"J3", "J1"}, Col(loRows, "BCPNo"))
        ' loRows(1) is J1. Its address is expected as plot number then location name, with nothing
        ' for the empty CTS number, and AutoDCRKey is expected as an empty string.
        Assert.Equal("12, East", loRows(1)("PropertyAddress"))
        Assert.Equal("East", loRows(1)("LocationName"))
        Assert.Equal("", loRows(1)("AutoDCRKey"))
        Assert.Equal(New Date(2024, 3, 10), CDate(loRows(1)("SanctionDate")))
        ' The default, month-wise report type groups by every selected column.
        Assert.Equal({"J1"}, Col(Rows(moReports.GetJnnurmSanction(pdtFromDate:=New Date(2024, 1, 1), pdtToDate:=New Date(2024, 12, 31))), "BCPNo"))
    End Sub

    <Fact>
    Public Sub GetNewJnnurmSanction_ListsSanctionedProposals()
        AddJnnurm("vw_newjnnurm")

        ' J1 is the only row expected, both in this call and in the default call below. J2's
        ' sanction date is in 2023, and J3 and J4 are not returned when no department is passed.
        Dim loRows = Rows(moReports.GetNewJnnurmSanction(pdtFromDate:=New Date(2024, 1, 1), pdtToDate:=New Date(2024, 12, 31), iReportType:=Reports.ReportType.AllApplicationCardTypeMonthWiseREport, psSortOnColumn:="BCPNo"))

        Assert.Equal({"J1"}, Col(loRows, "BCPNo"))
        Assert.Equal("Asha", loRows(0)("OwnerName"))
        ' No floor rows exist in this test, and the basement count is expected as 0.
        Assert.Equal(0, CInt(loRows(0)("NoOfBasement")))
        Assert.Equal("12, East", loRows(0)("PropertyAddress"))
        Assert.Equal({"J1"}, Col(Rows(moReports.GetNewJnnurmSanction(pdtFromDate:=New Date(2024, 1, 1), pdtToDate:=New Date(2024, 12, 31))), "BCPNo"))
    End Sub

    <Fact>
    Public Sub GetJnnurmSanction_IMC_CountsFloorsAndBasement()
        AddJnnurm("vw_jnnurm")
        ' Proposal 1 links to previous sanction 70, whose one unit 700 has floor numbers -1, 0, 1
        ' and 2.
        Reset("bppmc_prevsanctiondata", "bppmc_sanctionbuildingflr")
        Insert("bppmc_prevsanctiondata", "proposalid, prevsanctionid", 1, 70)
        For Each liFloor As Integer In {-1, 0, 1, 2}
            Insert("bppmc_sanctionbuildingflr", "prevsanctionid, unitid, floorno", 70, 700, liFloor)
        Next

        Dim loRows = Rows(moReports.GetJnnurmSanction_IMC(pdtFromDate:=New Date(2024, 1, 1), pdtToDate:=New Date(2024, 12, 31), iReportType:=Reports.ReportType.OverAllReport, psSortOnColumn:="BCPNo"))

        Assert.Equal({"J1"}, Col(loRows, "BCPNo"))
        ' From those four floor numbers the report is expected to count 3 floors and mark a
        ' basement; -1 is the only negative floor number.
        Assert.Equal(3, CInt(loRows(0)("FloorCount")))
        Assert.Equal("Yes", loRows(0)("IsBasement"))
        Assert.Equal({"J1"}, Col(Rows(moReports.GetJnnurmSanction_IMC(pdtFromDate:=New Date(2024, 1, 1), pdtToDate:=New Date(2024, 12, 31))), "BCPNo"))
    End Sub

    <Fact>
    Public Sub JnnurmReports_FilterOnTheChosenDateAndPlotSize()
        AddJnnurm("vw_jnnurm")
        ' CommencementDate filters on ApprovedDate; plot area 2 keeps plots above the size.
        Assert.Equal({"J2"}, Col(Rows(moReports.GetJnnurmSanction(iDateType:=Reports.DateType.CommencementDate, pdtFromDate:=New Date(2024, 1, 1), pdtToDate:=New Date(2024, 12, 31), iReportType:=Reports.ReportType.SanctionedList)), "BCPNo"))
        ' The same CommencementDate filter with plot-area choice 1 leaves nothing, because J2, the
        ' only row approved in 2024, has a plot of 1500.
        Assert.Empty(Rows(moReports.GetJnnurmSanction(iDateType:=Reports.DateType.CommencementDate, pdtFromDate:=New Date(2024, 1, 1), pdtToDate:=New Date(2024, 12, 31), iReportType:=Reports.ReportType.SanctionedList, piPlotArea:=1)))
        ' ProposedDated picks J2, the only proposal date in 2024; the other three were proposed on
        ' 2 January 2023.
        Assert.Equal({"J2"}, Col(Rows(moReports.GetJnnurmSanction_IMC(iDateType:=Reports.DateType.ProposedDated, pdtFromDate:=New Date(2024, 1, 1), pdtToDate:=New Date(2024, 12, 31), iReportType:=Reports.ReportType.OverAllReport)), "BCPNo"))
        ' AddJnnurm writes the same four proposals into the new view.
        AddJnnurm("vw_newjnnurm")
        ' ProposalDate again selects J2 alone, and plot-area choice 2 keeps its plot of 1500.
        Assert.Equal({"J2"}, Col(Rows(moReports.GetNewJnnurmSanction(iDateType:=Reports.DateType.ProposalDate, pdtFromDate:=New Date(2024, 1, 1), pdtToDate:=New Date(2024, 12, 31), iReportType:=Reports.ReportType.AllApplicationCardTypeMonthWiseREport, piPlotArea:=2)), "BCPNo"))
    End Sub

    <Fact>
    Public Sub GetDCRCellStatus_SumsPendingCountsInTheRange()
        Reset("vw_dcrcellstatus")
        Dim lsCols As String = "inwarddate, dwgnotattach, convesionpending, scrutinypending, dwgnotinformat"
        ' Rows on 1 and 28 February lie inside the range ending 29 February 2024, a leap year; the
        ' 1 March row of 100s does not.
        Insert("vw_dcrcellstatus", lsCols, New Date(2024, 2, 1), 1, 2, 3, 4)
        Insert("vw_dcrcellstatus", lsCols, New Date(2024, 2, 28), 10, 20, 30, 40)
        Insert("vw_dcrcellstatus", lsCols, New Date(2024, 3, 1), 100, 100, 100, 100)

        ' A single row is expected, holding the sums 1+10, 2+20, 3+30 and 4+40.
        Dim loRow = Rows(moReports.GetDCRCellStatus(New Date(2024, 2, 1), New Date(2024, 2, 29))).Single()

        Assert.Equal({11, 22, 33, 44}, {"DwgNotAttach", "ConvesionPending", "ScrutinyPending", "DwgNotInFormat"}.Select(Function(c) CInt(loRow(c))).ToArray())
    End Sub

    <Fact>
    Public Sub GetChallanListByHeadId_ListsTheProposalsChallansOfTheHeads()
        Reset("bptmc_templatechallan", "bptmc_challanbudgetdetails", "bptmc_budgetmaster", "bppmc_templateproposals")
        ' Proposal 7 has an empty BCP number and temporary number T7; proposal 8 has both numbers.
        Insert("bppmc_templateproposals", "proposalid, docid, bcpno, tempno", 7, 70, "", "T7")
        Insert("bppmc_templateproposals", "proposalid, docid, bcpno, tempno", 8, 80, "B8", "T8")
        Dim lsCols As String = "challanid, proposalid, challanno, challanstatus, totalchallanamount, ownername"
        ' Challans 1 to 3 belong to proposal 7, with challan 3 at status 0; challan 4 belongs to
        ' proposal 8.
        Insert("bptmc_templatechallan", lsCols, 1, 7, "C1", 1, 100, "Asha")
        Insert("bptmc_templatechallan", lsCols, 2, 7, "C2", 1, 200, "Asha")
        Insert("bptmc_templatechallan", lsCols, 3, 7, "C3", 0, 300, "Asha")
        Insert("bptmc_templatechallan", lsCols, 4, 8, "C4", 1, 400, "Bina")
        ' Each pair is a challan id and its budget head: challans 1, 3 and 4 are on head 3, and
        ' challan 2 is on head 4.
        For Each loPair In {({1, 3}), ({2, 4}), ({3, 3}), ({4, 3})}
            Insert("bptmc_challanbudgetdetails", "challanid, budgetid", loPair(0), loPair(1))
        Next
        ' The budget master lists head 3 only, so head 5 in the filter below has no match.
        Insert("bptmc_budgetmaster", "id", 3)

        ' With proposal 7, heads "3,5" and status "1", challan 2 drops out on head 4, challan 3 on
        ' status 0 and challan 4 on its proposal. That leaves C1 alone.
        Dim loRow = Rows(moReports.GetChallanListByHeadId(7, "3,5", "1", True)).Single()

        Assert.Equal("C1", loRow("ChallanNo"))
        Assert.Equal(3, CInt(loRow("BudgetID")))
        Assert.Equal(70, CInt(loRow("DOCID")))
        Assert.Equal("Asha", loRow("OwnerName"))
        Assert.Equal("T7", loRow("BCPNO"))  ' no file number yet: the temporary one
        ' With only the proposal and head given, C3 at status 0 is expected too. The names are
        ' sorted first because their order is not asserted.
        Assert.Equal({"C1", "C3"}, Col(Rows(moReports.GetChallanListByHeadId(7, "3")), "ChallanNo").OrderBy(Function(s) s).ToArray())
    End Sub

    <Fact>
    Public Sub GetDetailofFiles_ListsProposalsOfTheDrawingStatuses()
        Reset("bppmc_templateproposals", "bp_proposal_status")
        ' Column order for the proposals; the last two values set proposal status 1 and case type
        ' "1" on all four rows.
        Dim lsCols As String = "proposalid, docid, areacode, ownerfname, bcpno, inwarddate, proposalstatus, casetype"
        Insert("bppmc_templateproposals", lsCols, 1, 11, 4, "Asha", "B1", New Date(2024, 5, 1), 1, "1")
        Insert("bppmc_templateproposals", lsCols, 2, 12, 4, "Bina", "B2", New Date(2024, 5, 2), 1, "1")
        Insert("bppmc_templateproposals", lsCols, 3, 13, 4, "Dev", "B3", New Date(2023, 5, 2), 1, "1")
        Insert("bppmc_templateproposals", lsCols, 4, 14, 4, "Eka", "B4", New Date(2024, 5, 3), 1, "1")
        ' Drawing status and sub-status per proposal are 2/5 for proposal 1, 1/6 for proposal 2,
        ' 1/6 for proposal 3 and 3/6 for proposal 4.
        Insert("bp_proposal_status", "proposalid, dwgstatus, dwgsubstatus", 1, 2, 5)
        Insert("bp_proposal_status", "proposalid, dwgstatus, dwgsubstatus", 2, 1, 6)
        Insert("bp_proposal_status", "proposalid, dwgstatus, dwgsubstatus", 3, 1, 6)
        Insert("bp_proposal_status", "proposalid, dwgstatus, dwgsubstatus", 4, 3, 6)

        ' Statuses "1,2" with sub-status "-1" keep proposals 1 and 2 whatever their sub-status.
        ' Proposal 3 fails on its 2023 inward date and proposal 4 on drawing status 3. B2 is
        ' expected before B1.
        Dim loRows = Rows(moReports.GetDetailofFiles("1,2", "-1", New Date(2024, 1, 1), New Date(2024, 12, 31)))

        Assert.Equal({"B2", "B1"}, Col(loRows, "BCPNO"))
        Assert.Equal("Bina", loRows(0)("OwnerFName"))
        ' Sub-status "6" drops proposal 1, which has sub-status 5, leaving B2.
        Assert.Equal({"B2"}, Col(Rows(moReports.GetDetailofFiles("1,2", "6", New Date(2024, 1, 1), New Date(2024, 12, 31))), "BCPNO"))
    End Sub

    ''' <summary>
    ''' Column order of the pendency view rows. After the zone come case sub-type, case type, ward,
    ''' proposal status and state, then the inward and start dates, and last the counts TotRecFiles,
    ''' TotForBI and TotalApproved.
    ''' </summary>
    Private Const PendCols As String = "zoneid, zonename, zoneshname, casesubtype, casetype, wardid, proposalstatus, state, inwarddate, startdate, reservationid, totrecfiles, totforbi, totalapproved"

    <Fact>
    Public Sub GetZoneWisePendency_SumsStagesPerZone()
        Reset("vwzonewisepend", "record$holiday")
        ' North has two January case-type-1 rows (2 and 3 files, one approved) and South one (5
        ' files). North's case-type-2 row of 7 and its 2023 row of 9 fall outside the filter.
        Insert("vwzonewisepend", PendCols, 1, "North", "N", 0, 1, 11, 1, 1, New Date(2024, 1, 5), Now.AddDays(-1), 0, 2, 1, 0)
        Insert("vwzonewisepend", PendCols, 1, "North", "N", 0, 1, 11, 1, 1, New Date(2024, 1, 6), Now.AddDays(-2), 0, 3, 0, 1)
        Insert("vwzonewisepend", PendCols, 2, "South", "S", 0, 1, 12, 1, 1, New Date(2024, 1, 7), Now.AddDays(-10), 0, 5, 1, 0)
        Insert("vwzonewisepend", PendCols, 1, "North", "N", 0, 2, 11, 1, 1, New Date(2024, 1, 7), Now.AddDays(-1), 0, 7, 1, 0)
        Insert("vwzonewisepend", PendCols, 1, "North", "N", 0, 1, 11, 1, 1, New Date(2023, 1, 7), Now.AddDays(-1), 0, 9, 1, 0)

        ' Sorted by ZoneId so the checks do not depend on the order in which rows come back.
        Dim loRows = Rows(moReports.GetZoneWisePendency(psCaseType:="1", pdtFromDate:=New Date(2024, 1, 1), pdtToDate:=New Date(2024, 1, 31))).OrderBy(Function(r) CInt(r("ZoneId"))).ToArray()

        Assert.Equal({"North", "South"}, Col(loRows, "ZoneName"))
        ' North sums 2+3 to 5, South has its single 5, and North's approvals come to 0+1.
        Assert.Equal({5, 5}, loRows.Select(Function(r) CInt(r("TotRecFiles"))).ToArray())
        Assert.Equal(1, CInt(loRows(0)("TotalApproved")))
    End Sub

    <Fact>
    Public Sub PendencyReports_BranchOnSanctionDaysArchitectsAndBadInput()
        Reset("vwzonewisepend", "vwarcwisepend", "record$holiday")
        ' North started 2 days ago and South 10 days ago; both are case sub-type 0.
        Insert("vwzonewisepend", PendCols, 1, "North", "N", 0, 1, 11, 1, 1, New Date(2024, 1, 5), Now.AddDays(-2), 0, 2, 1, 0)
        Insert("vwzonewisepend", PendCols, 2, "South", "S", 0, 1, 12, 1, 1, New Date(2024, 1, 7), Now.AddDays(-10), 0, 5, 1, 0)
        ' Within the 3 days of a case of sub-type 0 (SancTpyeInOut 1), or past them (2).
        Assert.Equal({"North"}, Col(Rows(moReports.GetZoneWisePendency(psSanctioned:="0", pdtFromDate:=New Date(2024, 1, 1), pdtToDate:=New Date(2024, 1, 31))), "ZoneName"))
        ' SancTpyeInOut "2" keeps South, whose ten days are past the three.
        Assert.Equal({"South"}, Col(Rows(moReports.GetZoneWisePendency(psSanctioned:="0", SancTpyeInOut:="2", pdtFromDate:=New Date(2024, 1, 1), pdtToDate:=New Date(2024, 1, 31))), "ZoneName"))
        ' Holidays since a file's start extend its days: seven bring South's ten within 3 + 7.
        For liDay As Integer = 3 To 9
            ' Seven holidays, 3 to 9 days back, all fall after South's start 10 days ago.
            Insert("record$holiday", "holidaydate", Today.AddDays(-liDay))
        Next
        ' With South now within its extended days and North within three, no row is past its
        ' limit.
        Assert.Empty(Rows(moReports.GetZoneWisePendency(psSanctioned:="0", SancTpyeInOut:="2", pdtFromDate:=New Date(2024, 1, 1), pdtToDate:=New Date(2024, 1, 31))))

        Dim lsCols As String = "architectid, architecttypename, architecttype, casetype, inwarddate, totrecfiles, totfor24hrs, totfordm"
        ' Architect 9 has two case-type-1 rows with 2 and 3 files and 4 each for DM; architect 8's
        ' row is case type 2.
        Insert("vwarcwisepend", lsCols, 9, "Arc Nine", 1, 1, New Date(2024, 1, 5), 2, 1, 4)
        Insert("vwarcwisepend", lsCols, 9, "Arc Nine", 1, 1, New Date(2024, 1, 6), 3, 1, 4)
        Insert("vwarcwisepend", lsCols, 8, "Arc Eight", 1, 2, New Date(2024, 1, 6), 3, 1, 4)
        ' RptTpye "1" with organisation "GMC" reads the architect-wise rows. Case type "1" leaves
        ' architect 9 alone, with 2+3 = 5 files and 4+4 = 8 for DM.
        Dim loRow = Rows(moReports.GetZoneWisePendency(psCaseType:="1", pdtFromDate:=New Date(2024, 1, 1), pdtToDate:=New Date(2024, 1, 31), RptTpye:="1", psORGShortName:="GMC")).Single()
        Assert.Equal("Arc Nine", loRow("ArchitectTypeName"))
        Assert.Equal(5, CInt(loRow("TotRecFiles")))
        Assert.Equal(8, CInt(loRow("TotForDM")))

        ' A case type that is no number is logged and gives Nothing.
        Assert.Null(moReports.GetZoneWisePendency(psCaseType:="new"))
    End Sub

    ''' <summary>
    ''' Column order of the authority summary rows. After the inward date come the subdivision
    ''' layout date, document receive date and start date, then TotRecFiles, TotForAE and TotForAC.
    ''' </summary>
    Private Const SummCols As String = "zoneid, zonename, zoneshname, casesubtype, casetype, wardid, inwarddate, subdivisionlayoutdate, docreceivedate, startdate, totrecfiles, totforae, totforac"

    <Fact>
    Public Sub GetSummAuthority_SumsFilesPerZoneAndSubType()
        Reset("vwsummauthority", "record$holiday")
        ' South ward 21 has 1 file. North ward 11 (sub-type 0) has 2 and ward 12 (sub-type 1) has
        ' 4, with none for AE. North ward 13 and West fall outside the ward and zone lists.
        Insert("vwsummauthority", SummCols, 2, "South", "S", 0, 1, 21, New Date(2024, 1, 5), New Date(2023, 1, 1), New Date(2023, 1, 1), Now, 1, 1, 1)
        Insert("vwsummauthority", SummCols, 1, "North", "N", 0, 1, 11, New Date(2024, 1, 6), New Date(2023, 1, 1), New Date(2023, 1, 1), Now, 2, 1, 1)
        Insert("vwsummauthority", SummCols, 1, "North", "N", 1, 1, 12, New Date(2024, 1, 7), New Date(2023, 1, 1), New Date(2023, 1, 1), Now, 4, 0, 1)
        Insert("vwsummauthority", SummCols, 1, "North", "N", 0, 1, 13, New Date(2024, 1, 8), New Date(2023, 1, 1), New Date(2023, 1, 1), Now, 8, 1, 1)
        Insert("vwsummauthority", SummCols, 3, "West", "W", 0, 1, 31, New Date(2024, 1, 8), New Date(2023, 1, 1), New Date(2023, 1, 1), Now, 8, 1, 1)

        ' Zones "1,2" and wards "11,12,21" leave three rows, each its own zone and sub-type group.
        Dim loRows = Rows(moReports.GetSummAuthority(psZone:="1,2", psWard:="11,12,21", pdtFromDate:=New Date(2024, 1, 1), pdtToDate:=New Date(2024, 1, 31)))

        ' Both sub-type 0 rows, North then South, are expected before North's sub-type 1 row.
        Assert.Equal({"North", "South", "North"}, Col(loRows, "ZoneName"))
        Assert.Equal({2, 1, 4}, loRows.Select(Function(r) CInt(r("TotRecFiles"))).ToArray())
        Assert.Equal(1, CInt(loRows(0)("TotForAE")))
    End Sub

    <Fact>
    Public Sub GetSummAuthority_BranchesOnOrganisationDateAndSanctionLimit()
        Reset("vwsummauthority", "record$holiday")
        ' Row A: inward 2023, layout date January 2024, document received 2023, started a day ago,
        ' 2 files and 3 for AC. Row B: inward and document received January 2024, layout date
        ' 2023, started nine days ago, 4 files and 5 for AC.
        Insert("vwsummauthority", SummCols, 1, "North", "N", 0, 1, 11, New Date(2023, 1, 5), New Date(2024, 1, 5), New Date(2023, 1, 1), Now.AddDays(-1), 2, 1, 3)
        Insert("vwsummauthority", SummCols, 1, "North", "N", 0, 1, 11, New Date(2024, 1, 6), New Date(2023, 1, 1), New Date(2024, 1, 6), Now.AddDays(-9), 4, 1, 5)
        ' January 2024 holds row B's inward and doc-receive dates and row A's layout date. Each
        ' date choice below therefore finds exactly one row.
        Dim ldFrom As New Date(2024, 1, 1), ldTo As New Date(2024, 1, 31)
        ' IMC: the document date filters on SubDivisionLayoutDate; others on DocReceiveDate.
        Assert.Equal(2, CInt(Rows(moReports.GetSummAuthority(pdtFromDate:=ldFrom, pdtToDate:=ldTo, menDateBetween:=Reports.enFiterDateType.Document_receive_in_corporation)).Single()("TotRecFiles")))
        ' For "GMC" row B is expected, since both its doc-receive and inward dates fall in January
        ' 2024.
        Assert.Equal(5, CInt(Rows(moReports.GetSummAuthority(pdtFromDate:=ldFrom, pdtToDate:=ldTo, psOrgShortName:="GMC")).Single()("TotForAC")))
        ' Normal: within 3 days of a sub-type 0 case since its start; Deviated: past them.
        Assert.Equal(2, CInt(Rows(moReports.GetSummAuthority(pdtFromDate:=New Date(2023, 1, 1), pdtToDate:=ldTo, psSancLimit:=Reports.SanctionLimit.Normal)).Single()("TotRecFiles")))
        ' From 1 January 2023 both rows pass the inward date, so the sanction limit alone decides.
        ' Normal keeps row A, started a day ago, with 2 files. Deviated keeps row B, nine days
        ' past its start, with 4.
        Assert.Equal(4, CInt(Rows(moReports.GetSummAuthority(pdtFromDate:=New Date(2023, 1, 1), pdtToDate:=ldTo, psSancLimit:=Reports.SanctionLimit.Deviated)).Single()("TotRecFiles")))
    End Sub

    <Fact>
    Public Sub GetPendingReportLevel1IMC_SumsPendencyPerZone()
        Reset("vwpendingimclevel1")
        ' Column order: zone, case type, ward, drawing sub-status, proposal status, state and
        ' inward date, then TotRec, Tot24Hrs and OutTimeFor60Days.
        Dim lsCols As String = "zoneid, zonename, zoneshortname, casetype, wardid, dwgsubstatus, proposalstatus, state, inwarddate, totrec, tot24hrs, outtimefor60days"
        Insert("vwpendingimclevel1", lsCols, 2, "South", "S", 1, 21, 5, 1, 1, New Date(2024, 1, 5), 3, 1, 1)
        ' Of North's four rows, only this one, at status and state 50, is expected to count. The
        ' sub-status 6 row fails DCRCellAllPen "5", the 2023 row falls before the range, and the
        ' status 3 row is left out as well.
        Insert("vwpendingimclevel1", lsCols, 1, "North", "N", 1, 11, 5, 50, 50, New Date(2024, 1, 6), 2, 0, 2)
        Insert("vwpendingimclevel1", lsCols, 1, "North", "N", 1, 11, 6, 1, 1, New Date(2024, 1, 6), 4, 0, 2)
        Insert("vwpendingimclevel1", lsCols, 1, "North", "N", 1, 11, 5, 3, 3, New Date(2024, 1, 6), 8, 0, 2)
        Insert("vwpendingimclevel1", lsCols, 1, "North", "N", 1, 11, 5, 1, 1, New Date(2023, 1, 6), 16, 0, 2)

        Dim loRows = Rows(moReports.GetPendingReportLevel1IMC(psCaseType:="1", pdtFromDate:=New Date(2024, 1, 1), pdtToDate:=New Date(2024, 1, 31), DCRCellAllPen:="5"))

        ' North is expected first with 2 records, and South second with 3 and its 1 for 24 hours.
        ' North's 60-day count is that single row's 2.
        Assert.Equal({"North", "South"}, Col(loRows, "ZoneName"))
        Assert.Equal({2, 3}, loRows.Select(Function(r) CInt(r("TotRec"))).ToArray())
        Assert.Equal(1, CInt(loRows(1)("Tot24Hrs")))
        Assert.Equal(2, CInt(loRows(0)("OutTimeFor60Days")))
    End Sub

    <Fact>
    Public Sub GetReceiptCollection_ListsReconciledReceiptsInTheRange()
        Reset("bppmc_templateproposals", "bptmc_reconcilchallan")
        Insert("bppmc_templateproposals", "proposalid, tempno, bcpno, architecttypename", 1, "T1", "B1", "Arc")
        Insert("bppmc_templateproposals", "proposalid, tempno, bcpno, architecttypename", 2, "T2", "B2", "Arc")
        Dim lsCols As String = "proposalid, receiptno, reconciledate, challanamount, paymentmode"
        ' Receipt R1 falls on 9 February with mode 1 and R2 on 3 February with mode 0; R3 in March
        ' is outside the range.
        Insert("bptmc_reconcilchallan", lsCols, 1, "R1", New Date(2024, 2, 9), 100, 1)
        Insert("bptmc_reconcilchallan", lsCols, 2, "R2", New Date(2024, 2, 3), 200, 0)
        Insert("bptmc_reconcilchallan", lsCols, 2, "R3", New Date(2024, 3, 3), 300, 2)

        Dim loRows = Rows(moReports.GetReceiptCollection(New Date(2024, 2, 1), New Date(2024, 2, 29)))

        ' Rows come by reconcile date, R2 before R1. Mode 0 reads "Cash" and mode 1 "PayOrder",
        ' and the application number shown is the BCP number.
        Assert.Equal({"R2", "R1"}, Col(loRows, "RecNo"))
        Assert.Equal({"Cash", "PayOrder"}, Col(loRows, "PayMode"))
        Assert.Equal({"B2", "B1"}, Col(loRows, "AppNo"))
        Assert.Equal(200D, CDec(loRows(0)("Amount")))
    End Sub

    ' A proposal on file with its message, latest flow step, officer and annexures.
    Private Sub AddFiledProposal(ByVal piId As Integer, ByVal piArea As Integer, ByVal piWard As Integer, ByVal pdtInward As Date, ByVal piDesignation As Integer, ByVal piDwgSubStatus As Integer)
        ' Every filed proposal has case type "1", proposal type "2", sub-type 0, status 1, gut
        ' number "other", sector 1 and plot number "P" with its id. Its document id is ten times
        ' its id.
        Insert("bppmc_templateproposals", "proposalid, docid, bcpno, ownerfname, architecttypename, areacode, wardid, inwarddate, casetype, proposaltype, casesubtype, proposalstatus, gutno, plotno, sector", piId, piId * 10, "B" & piId, "Owner" & piId, "Arc", piArea, piWard, pdtInward, "1", "2", 0, 1, "other", "P" & piId, 1)
        ' The message id is the proposal's document id, and the message carries piDesignation as
        ' its current designation.
        Insert("message", "msgid, msgsubtypid, msgcreatedt, state, currentdesignationid", piId * 10, 0, pdtInward, 1, piDesignation)
        ' There are two flow steps: to desk person 99 on the inward date, then a day later to
        ' person piId. The latest step is therefore the officer's.
        Insert("message_flow_target", "flowid, msgid, targetid, sentdate", piId * 100, piId * 10, 99, pdtInward)
        Insert("message_flow_target", "flowid, msgid, targetid, sentdate", piId * 100 + 1, piId * 10, piId, pdtInward.AddDays(1))
        Insert("message$document", "docid, remarks", piId * 10, "Remark " & piId)
        ' The officer's person id equals the proposal id, and the officer holds the designation
        ' the message carries.
        Insert("person", "personid, name, designid, postid", piId, "Officer " & piId, piDesignation, 7)
        Insert("bp_proposal_annexurea1", "proposalid", piId)
        Insert("bp_proposal_annexurea2", "proposalid", piId)
        ' The drawing sub-status varies by case. The document sub-status is 2 for every case, and
        ' the drawing remark is "dwg" with the id.
        Insert("bp_proposal_status", "proposalid, dwgsubstatus, docsubstatus, dwgremark", piId, piDwgSubStatus, 2, "dwg " & piId)
    End Sub

    ''' <summary>
    ''' Clears every table the filed-proposal reports read. It then seeds the shared masters:
    ''' designations 4, 2 and 99, desk person 99, zones 1 and 2 (location type 9), ward 11 (type 10)
    ''' and colony 1.
    ''' </summary>
    Private Sub ResetFiled()
        Reset("bppmc_templateproposals", "message", "message_flow_target", "message$document", "person", "designation", "bp_proposal_annexurea1", "bp_proposal_annexurea2",
              "bp_proposal_status", "bppmc_prevsanctiondata", "record$location", "bp_colony_plots", "bp_colonymaster")
        Insert("designation", "designationid, designationname", 4, "Engineer")
        Insert("designation", "designationid, designationname", 2, "Clerk")
        Insert("designation", "designationid, designationname", 99, "Inward")
        Insert("person", "personid, name, designid, postid", 99, "Desk", 99, 1)
        Insert("record$location", "locationid, locationname, locationshortname, locationtype", 1, "North", "N", 9)
        Insert("record$location", "locationid, locationname, locationshortname, locationtype", 2, "South", "S", 9)
        Insert("record$location", "locationid, locationname, locationshortname, locationtype", 11, "Ward 11", "W11", 10)
        Insert("bp_colonymaster", "colonyid, colonyname", 1, "Green Park")
    End Sub

    <Fact>
    Public Sub GetZoneWiseScruRpt_CountsProposalsPerZoneAtTheirLatestStep()
        ResetFiled()
        ' Proposals 1 and 2 are in zone 1 and proposal 3 in zone 2; proposal 4 is in zone 2 but
        ' was inwarded in 2023.
        AddFiledProposal(1, 1, 11, New Date(2024, 1, 5), 4, 5)
        AddFiledProposal(2, 1, 11, New Date(2024, 1, 6), 4, 6)
        AddFiledProposal(3, 2, 11, New Date(2024, 1, 7), 4, 5)
        AddFiledProposal(4, 2, 11, New Date(2023, 1, 7), 4, 5)

        Dim loRows = Rows(moReports.GetZoneWiseScruRpt(pdtFromDate:=New Date(2024, 1, 1), pdtToDate:=New Date(2024, 1, 31), psCaseType:="1"))

        ' Zones are reported by short name, with counts of 2 for North and 1 for South.
        Assert.Equal({"N", "S"}, Col(loRows, "ZoneSN"))
        Assert.Equal({2, 1}, loRows.Select(Function(r) CInt(r("TotCnt"))).ToArray())
        ' Sub-status "5" keeps proposal 1 in North and proposal 3 in South, one each.
        Assert.Equal({1, 1}, Rows(moReports.GetZoneWiseScruRpt(pdtFromDate:=New Date(2024, 1, 1), pdtToDate:=New Date(2024, 1, 31), psDwgSubStatus:="5")).Select(Function(r) CInt(r("TotCnt"))).ToArray())
        ' Without a to-date every proposal up to now counts.
        Assert.Equal({2, 2}, Rows(moReports.GetZoneWiseScruRpt(pdtFromDate:=New Date(2023, 1, 1))).Select(Function(r) CInt(r("TotCnt"))).ToArray())
    End Sub

    <Fact>
    Public Sub GetSummaryDetailIMC_ListsProposalsWithTheirOfficer()
        ResetFiled()
        AddFiledProposal(1, 1, 11, New Date(2024, 1, 5), 4, 5)
        ' Proposal 2's officer holds designation 2.
        AddFiledProposal(2, 1, 11, New Date(2024, 1, 6), 2, 6)
        AddFiledProposal(3, 2, 11, New Date(2024, 1, 7), 4, 6)
        AddFiledProposal(4, 2, 11, New Date(2023, 1, 7), 4, 5)

        ' Case type "1" and proposal type "2" match every proposal. Proposal 4 falls out on its
        ' 2023 date and proposal 2 on its officer's designation.
        Dim loRows = Rows(moReports.GetSummaryDetailIMC(New Date(2024, 1, 1), New Date(2024, 1, 31), psSortOnColumn:="BP.BCPNO", psCaseType:="1", psProposalType:="2"))

        ' Designation 2 is left out for IMC.
        Assert.Equal({"B1", "B3"}, Col(loRows, "BCPNO"))
        Assert.Equal("Officer 1", loRows(0)("OfficerName"))
        Assert.Equal("Engineer", loRows(0)("DesignationName"))
        Assert.Equal("North", loRows(0)("Zone"))
        Assert.Equal("Ward 11", loRows(0)("Ward"))
        ' The plot number is expected as the gut number, capitalised, then " - " and the plot
        ' number. Colony 1 gives the colony name, status 1 reads "In Process", and the remark
        ' comes from the message document.
        Assert.Equal("Other - P1", loRows(0)("PlotNo"))
        Assert.Equal("Green Park", loRows(0)("ColonyName"))
        Assert.Equal("In Process", loRows(0)("Status"))
        Assert.Equal("Remark 1", loRows(0)("Remarks"))
        ' The drawing committee filters on the drawing sub-status.
        Assert.Equal({"B3"}, Col(Rows(moReports.GetSummaryDetailIMC(New Date(2024, 1, 1), New Date(2024, 1, 31), psSortOnColumn:="BP.BCPNO", psStatus:="1", psDwgSubStatus:="6")), "BCPNO"))
        ' Without a sort column, the same two rows come back in the same order.
        Assert.Equal({"B1", "B3"}, Col(Rows(moReports.GetSummaryDetailIMC(New Date(2024, 1, 1), New Date(2024, 1, 31), psCaseType:="1", psProposalType:="2")), "BCPNO"))
    End Sub

    <Fact>
    Public Sub GetSummaryIMC_SumsStatusPerWard()
        Reset("vw_statusreportimc", "record$location")
        Insert("record$location", "locationid, locationname, locationshortname", 1, "North", "N")
        Insert("record$location", "locationid, locationname, locationshortname", 2, "South", "S")
        Insert("record$location", "locationid, locationname, locationshortname", 11, "Ward 11", "W11")
        Insert("record$location", "locationid, locationname, locationshortname", 21, "Ward 21", "W21")
        Dim lsCols As String = "areacode, wardid, casetype, inwarddate, totalinward, withofficer, totalapproved"
        ' Ward 21 in zone 2 has 1 inward file. Ward 11 in zone 1 has two case-type-1 January rows
        ' of 2 and 3 inward files, each with one approval. Its case-type-2 row and its 2023 row
        ' fall outside.
        Insert("vw_statusreportimc", lsCols, 2, 21, 1, New Date(2024, 1, 5), 1, 1, 0)
        Insert("vw_statusreportimc", lsCols, 1, 11, 1, New Date(2024, 1, 6), 2, 1, 1)
        Insert("vw_statusreportimc", lsCols, 1, 11, 1, New Date(2024, 1, 7), 3, 0, 1)
        Insert("vw_statusreportimc", lsCols, 1, 11, 2, New Date(2024, 1, 7), 4, 0, 1)
        Insert("vw_statusreportimc", lsCols, 1, 11, 1, New Date(2023, 1, 7), 8, 0, 1)

        Dim loRows = Rows(moReports.GetSummaryIMC(New Date(2024, 1, 1), New Date(2024, 1, 31), psCaseType:="1"))

        ' One row comes back per ward, North's ward 11 first, with 2+3 = 5 files received online
        ' and 1+1 approved.
        Assert.Equal({"North", "South"}, Col(loRows, "Zone"))
        Assert.Equal({"Ward 11", "Ward 21"}, Col(loRows, "Ward"))
        Assert.Equal({5, 1}, loRows.Select(Function(r) CInt(r("OnlineFileRec"))).ToArray())
        Assert.Equal(2, CInt(loRows(0)("Approved")))
    End Sub

    Private Sub AddSanctionCase(ByVal piId As Integer, ByVal psGutNo As String, ByVal pdtInward As Date)
        ' Each case has approval date 1 January 1900, case type "New", sub-type 1, status 3, an
        ' empty developer name, self-use flag 0 and plot number "P" with its id; its gut number is
        ' passed in.
        Insert("bppmc_templateproposals", "proposalid, docid, bcpno, ownerfname, applicantname, areacode, wardid, inwarddate, approvaldate, casetype, casesubtype, proposalstatus, gutno, sector, developername, isthisforselfuse, licenseno, plotno", piId, piId * 10, "B" & piId, "Owner" & piId, "App" & piId, 1, 11, pdtInward, New Date(1900, 1, 1), "New", 1, 3, psGutNo, 1, "", 0, "L" & piId, "P" & piId)
        Insert("message", "msgid, msgsubtypid", piId * 10, 0)
        ' The previous sanction id is 100 times the case id.
        Insert("bppmc_prevsanctiondata", "proposalid, prevsanctionid, grossplotareamini", piId, piId * 100, 500)
        ' Two floor rows of one unit "Wing A": floor 0 at height 12 with a slab area of 100, and
        ' floor 1 at height 15 with 80.
        Insert("bppmc_sanctionbuildingflr", "prevsanctionid, unitid, unittype, unitname, buildingheight, floorno, slabarea", piId * 100, piId, 1, "Wing A", 12, 0, 100)
        Insert("bppmc_sanctionbuildingflr", "prevsanctionid, unitid, unittype, unitname, buildingheight, floorno, slabarea", piId * 100, piId, 1, "Wing A", 15, 1, 80)
    End Sub

    <Fact>
    Public Sub GetSanctionCasesIMC_ListsCasesWithBuildingsAndCC()
        ResetFiled()
        ' Adds the floor and sanction-detail tables, which ResetFiled does not list.
        Reset("bppmc_sanctionbuildingflr", "bp_sanctiondetails")
        AddSanctionCase(1, "33", New Date(2024, 1, 5))
        AddSanctionCase(2, "other", New Date(2024, 1, 6))
        AddSanctionCase(3, "other", New Date(2023, 1, 6))
        ' Colony plot 33 matches case 1's gut number "33" and has a rear side of 3; case 2's
        ' "other" matches no plot.
        Insert("bp_colony_plots", "plotid, plotname, rear, side1", 33, "Plot 33", 3, 2)
        ' Only case 1 has a CC.
        Insert("bp_sanctiondetails", "proposalid, ccno, ccdate", 1, "CC1", New Date(2024, 2, 3))

        Dim loRows = Rows(moReports.GetSanctionCasesIMC(New Date(2024, 1, 1), New Date(2024, 1, 31)))

        ' Case 3 falls out on its 2023 inward date. The other two cases appear once per floor row,
        ' so two rows each.
        Assert.Equal({"B1", "B1", "B2", "B2"}, Col(loRows, "BCPNo"))
        Dim loRow = loRows(0)
        Assert.Equal("New", loRow("CaseType"))
        ' Status 3 reads "Approved" and sub-type 1 reads "30 Days".
        Assert.Equal("Approved", loRow("ProposalStatus"))
        Assert.Equal("30 Days", loRow("SanctionedType"))
        Assert.Equal("05/01/2024", loRow("InwardDate"))
        Assert.Equal("CC1", loRow("CCNO"))
        Assert.Equal("03/02/2024", loRow("CCDate"))
        ' Case 2 has no CC, so it shows "-" for its CC date and 0 for the rear side.
        Assert.Equal("-", loRows(2)("CCDate"))
        Assert.Equal("Green Park", loRow("ColonyName"))
        Assert.Equal(3D, CDec(loRow("PlotRearSide")))
        Assert.Equal(0D, CDec(loRows(2)("PlotRearSide")))
        ' Height is the larger of 12 and 15, and slab area is the sum 100 + 80. Self-use flag 0
        ' reads "Self Use", and the empty developer name shows as "-".
        Assert.Equal(15D, CDec(loRow("MaxBuildHeight")))
        Assert.Equal(180D, CDec(loRow("TotalSlabArea")))
        Assert.Equal("Self Use", loRow("BuildingPurpose"))
        Assert.Equal("-", loRow("DeveloperName"))
        ' The address joins plot number P1 and zone North.
        Assert.Equal("P1, North", loRow("PropertyAddress"))
        Assert.Equal("North", loRow("Zone"))
        Assert.Equal("Ward 11", loRow("Ward"))
        ' Query type 0 leaves the buildings out: one row a case.
        Assert.Equal({"B1", "B2"}, Col(Rows(moReports.GetSanctionCasesIMC(New Date(2024, 1, 1), New Date(2024, 1, 31), miQueryType:=0)), "BCPNo"))
        ' Filtered on the approval date instead, and without a to-date (up to now).
        Assert.Empty(Rows(moReports.GetSanctionCasesIMC(New Date(2024, 1, 1), New Date(2024, 1, 31), msFilterOn:=Reports.DateType.ApprovalDate)))
        ' With no to-date and query type 0, the range runs from 1 January 2024 on. Case 3,
        ' inwarded in 2023, still drops out.
        Assert.Equal({"B1", "B2"}, Col(Rows(moReports.GetSanctionCasesIMC(New Date(2024, 1, 1), miQueryType:=0)), "BCPNo"))
    End Sub

End Class
