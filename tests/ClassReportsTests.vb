Imports RALNETEC.BPAMS.Reports.clsReports

' The jobs of clsReports and clsCommonReports, and the helpers of clsEnums that they rest on.
Public Class ClassReportsTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for each Fact, so each test gets its own clsReports
    ''' and clsCommonReports.
    ''' </summary>
    Private ReadOnly moReports As New clsReports
    Private ReadOnly moCommon As New clsCommonReports
    ''' <summary>
    ''' The March 2024 range that most tests pass; rows dated in February, April, May or June sit
    ''' just outside it and must drop out.
    ''' </summary>
    Private Shared ReadOnly March1 As New Date(2024, 3, 1), March31 As New Date(2024, 3, 31)

    ''' <summary>
    ''' The short name is the first letter of the name ("North" gives "N"), so an empty name would
    ''' throw on Substring.
    ''' </summary>
    Private Shared Sub Location(ByVal piId As Integer, ByVal psName As String)
        Insert("vw_recordlocation", "locationid, locationname, locationshortname", piId, psName, psName.Substring(0, 1))
    End Sub

    ' A row of vw_GenRptSectorWise: proposal, sector, ward, case type, CC no, CC date, approved date, plot area.
    Private Shared Sub SectorWise(ByVal piId As Integer, ByVal piSector As Integer, ByVal piWard As Integer, ByVal piCaseType As Integer, ByVal psCCNo As String, ByVal pdtCC As Date, ByVal pdtApproved As Date, ByVal pdPlotArea As Decimal)
        ' Derived columns: docid is 100 + id, the msgid the sanction tests give their message
        ' rows; inwarddate is five days before approval; no_of_daysccdate counts days from the CC
        ' date to today at insert time; totalresi_nonresi is 10 × id, so proposal 1 carries 10 and
        ' proposals 1 and 2 together 30; every row has sanactioncase 1, proposalstatus 2 and
        ' proposal type "R".
        Insert("vw_genrptsectorwise", "proposalid, docid, vpno, bcpno, casetype, sector, wardid, ccno, ccdate, approveddate, inwarddate, plotarea, no_of_daysccdate, locatedat, sanactioncase, totalresi_nonresi, plintharea, gutno, sanctiontype, proposaltype, proposalstatus, applicantname",
               piId, 100 + piId, "VP" & piId, "B" & piId, piCaseType, piSector, piWard, psCCNo, pdtCC, pdtApproved, pdtApproved.AddDays(-5), pdPlotArea, (Date.Today - pdtCC).Days, "Zone" & piSector, 1, 10D * piId, 5D, piId, 1, "R", 2, "App" & piId)
    End Sub

    ''' <summary>
    ''' Five challans, of which only C1 and C2 match every filter: C3 has challanstatus 0 with
    ''' nothing paid, C4 lies in sector 5 and C5 is dated in April.
    ''' </summary>
    <Fact>
    Public Sub GetChallanReport_ReturnsPaidChallansOfTheSectorInTheRange()
        Reset("vw_challanreport", "vw_recordlocation")
        Location(4, "North")
        Location(5, "South")
        Dim lsCols = "challanno, challandate, bcpno, challanamount, paidamount, challanstatus, sector, casetype, wardid"
        Insert("vw_challanreport", lsCols, "C2", New Date(2024, 3, 20), "B2", 500D, 500D, 1, 4, "New", 9)
        Insert("vw_challanreport", lsCols, "C1", New Date(2024, 3, 5), "B1", 300D, 300D, 1, 4, "New", 9)
        Insert("vw_challanreport", lsCols, "C3", New Date(2024, 3, 6), "B3", 100D, 0D, 0, 4, "New", 9)
        Insert("vw_challanreport", lsCols, "C4", New Date(2024, 3, 6), "B4", 100D, 100D, 1, 5, "New", 9)
        Insert("vw_challanreport", lsCols, "C5", New Date(2024, 4, 6), "B5", 100D, 100D, 1, 4, "New", 9)

        Dim loRows = Rows(moReports.GetChallanReport(sCaseType:="New", pdtFromDate:=March1, pdtToDate:=March31, sSector:="4", iPaymentStatus:=ChallanPaymentStatus.PAID, sWardNo:="9", psSortOnColumn:="ChallanNo"))

        ' Ascending on ChallanNo puts C1 (300) before C2 (500), hence PaidAmount 500 on the second
        ' row; the location name is sector 4's "North".
        Assert.Equal({"C1", "C2"}, Col(loRows, "ChallanNo"))
        Assert.Equal(500D, CDec(loRows(1)("PaidAmount")))
        Assert.Equal("North", loRows(0)("locationname"))
        ' Dropping the case and ward filters changes nothing here, as all five rows share them;
        ' DESCENDING only reverses the order to C2, C1.
        Assert.Equal({"C2", "C1"}, Col(Rows(moReports.GetChallanReport(iPaymentStatus:=ChallanPaymentStatus.PAID, sSector:="4", pdtFromDate:=March1, pdtToDate:=March31, psSortOnColumn:="ChallanNo", SortBy:=SortOrd.DESCENDING)), "ChallanNo"))
    End Sub

    ''' <summary>
    ''' Messages 11 and 12 start in March and 13 on 13 April; person 7 is the target of flows 1
    ''' (message 11), 3 (message 12) and 4 (message 13), while flow 2 of message 12 targets person
    ''' 8.
    ''' </summary>
    <Fact>
    Public Sub GetSiteVisiteReport_ReturnsTheTargetsSiteVisitsWithTheLastRemark()
        Reset("message", "message$actionitem", "message_flow", "message_flow_target", "bppmc_templateproposals", "person")
        For Each liId As Integer In {11, 12, 13}
            Insert("message", "msgid, msgclsid, msgsubclsid, msgtypid, msgsubtypid", liId, 6, 1, 6, 0)
            Insert("message$actionitem", "actionid, details, startdate, enddate", liId, "Delay " & liId, If(liId = 13, New Date(2024, 4, 13), New Date(2024, 3, liId)), New Date(2024, 4, 1))
            Insert("bppmc_templateproposals", "proposalid, actionid, bcpno, plotno, pahlname", liId, liId, "VP" & liId, "P" & liId, "Peth")
        Next
        Insert("person", "personid, name", 7, "Site$Engineer")
        Insert("person", "personid, name", 8, "Other")
        For Each loFlow In {({1, 11, 7}), ({2, 12, 8}), ({3, 12, 7}), ({4, 13, 7})}
            Insert("message_flow", "flowid, msgid, remarks", loFlow(0), loFlow(1), "remark " & loFlow(0))
            Insert("message_flow_target", "flowid, targetid", loFlow(0), loFlow(2))
        Next

        ' Ordering by MsgId fixes the row order before the positional asserts below.
        Dim loRows = Rows(moReports.GetSiteVisiteReport(lMsID:=7, pdtFromDate:=March1, pdtToDate:=March31)).OrderBy(Function(r) r("MsgId")).ToArray()

        ' Message 13 falls out by its April start; message 12 keeps flow 3's remark, not flow 2's,
        ' as only flow 3 targets person 7.
        Assert.Equal({"VP11", "VP12"}, Col(loRows, "VPNo"))
        Assert.Equal({"remark 1", "remark 3"}, Col(loRows, "Remarks"))
        ' The stored name "Site$Engineer" comes back with the dollar sign turned into a space.
        Assert.Equal("Site Engineer", loRows(0)("MSName"))
        ' Reason for delay and due date come from message 12's action item: details "Delay 12" and
        ' start date 12 March.
        Assert.Equal("Delay 12", loRows(1)("ReasonForDelay"))
        Assert.Equal(New Date(2024, 3, 12), CDate(loRows(1)("SiteVisitDueDate")))
    End Sub

    ''' <summary>
    ''' Only CC-1 passes all filters: CC-2's message has subtype 5 where the call asks for 6, and
    ''' its plot area of 1500 is the only one above the size of 1000; CC-3 has its CC on 14 March
    ''' against the asked 15th; CC-4 is case type 2.
    ''' </summary>
    <Fact>
    Public Sub GetSanctionReport_ListsSanctionedProposalsOfTheMessageType()
        Reset("vw_genrptsectorwise", "vw_recordlocation", "message")
        Location(4, "North")
        SectorWise(1, 4, 9, 1, "CC-1", New Date(2024, 3, 15), New Date(2024, 3, 16), 800D)
        SectorWise(2, 4, 9, 1, "CC-2", New Date(2024, 3, 15), New Date(2024, 3, 17), 1500D)
        SectorWise(3, 4, 9, 1, "CC-3", New Date(2024, 3, 14), New Date(2024, 3, 17), 900D)
        SectorWise(4, 4, 9, 2, "CC-4", New Date(2024, 3, 15), New Date(2024, 3, 17), 900D)
        For liId As Integer = 1 To 4
            Insert("message", "msgid, msgtypid, msgsubtypid", 100 + liId, 3, If(liId = 2, 5, 6))
        Next

        Dim loRows = Rows(moReports.GetSanctionReport(sCaseType:="1", sCCNo:="CC", pdtCCData:=New Date(2024, 3, 15), pdtFromDate:=March1, pdtToDate:=March31, sSector:="4", iReportID:=6, sWardNo:="9", piMsgTypeID:=3, piMsgSubTypeID:=6, piPlotArea:=1, piPlotSize:=1000))

        Assert.Equal({"CC-1"}, Col(loRows, "CCno"))
        Assert.Equal("North", loRows(0)("SectorName"))
        ' FSI 10 is CC-1's totalresi_nonresi, 10 × proposal id 1.
        Assert.Equal(10D, CDec(loRows(0)("FSI")))
    End Sub

    <Fact>
    Public Sub GetSanctionReport_ReportTypesLapsedAndSectorSummaries()
        ' Proposal 1's CC is 1200 days old, past the 1095 lapse days; proposals 2 and 3 are ten
        ' days old. Sector 4 holds wards 9 and 8, sector 5 ward 9.
        Reset("vw_genrptsectorwise", "vw_recordlocation")
        Location(4, "North")
        Location(5, "South")
        Dim ldtOld As Date = Date.Today.AddDays(-1200)
        SectorWise(1, 4, 9, 1, "CC-1", ldtOld, ldtOld, 800D)
        SectorWise(2, 4, 8, 1, "CC-2", Date.Today.AddDays(-10), Date.Today, 700D)
        SectorWise(3, 5, 9, 1, "CC-3", Date.Today.AddDays(-10), Date.Today, 600D)

        ' 2: CCs older than the lapse days, with the date they run to.
        Dim loLapsed = Rows(moReports.GetSanctionReport(iReportID:=2, miLapseDays:=1095, psSortOnColumn:="VPNo"))
        Assert.Equal({"VP1"}, Col(loLapsed, "VPNo"))
        ' The lapsed row runs to its CC date plus exactly the lapse days.
        Assert.Equal(ldtOld.AddDays(1095), CDate(loLapsed(0)("ExtendedUpTo")))
        ' 3: sums by sector and ward; 4: by sector only.
        Dim loWards = Rows(moReports.GetSanctionReport(iReportID:=3, sSector:="4,5", psSortOnColumn:="Sector, WardID"))
        ' Sorting on "Sector, WardID" gives 4/8, 4/9, 5/9.
        Assert.Equal({"4", "4", "5"}, Col(loWards, "Sector"))
        Assert.Equal({"8", "9", "9"}, Col(loWards, "WardID"))
        Dim loSectors = Rows(moReports.GetSanctionReport(iReportID:=4, sSector:="4,5", psSortOnColumn:="Sector", SortBy:=SortOrd.DESCENDING))
        ' Descending sector puts 5 (South) first; North's plot area is 800 + 700 = 1500 and its
        ' FSI 10 + 20 = 30 from proposals 1 and 2.
        Assert.Equal({"South", "North"}, Col(loSectors, "SectorName"))
        Assert.Equal({600D, 1500D}, loSectors.Select(Function(r) CDec(r("PlotArea"))).ToArray())
        Assert.Equal(30D, CDec(loSectors(1)("TotalFSI")))
        ' No other report type.
        Assert.Null(moReports.GetSanctionReport(iReportID:=5))
    End Sub

    ''' <summary>
    ''' Floor areas are 900, 1800 and 2700 for proposals 1 to 3, while all three have the same
    ''' sector-wise plot area of 800; with size 1000 only 2 and 3 are expected, so proposal 1 at 900
    ''' drops.
    ''' </summary>
    <Fact>
    Public Sub GetSanctionReport_TORDAVEX_FiltersOnTheProposalFloorArea()
        Reset("vw_genrptsectorwise", "vw_recordlocation", "message", "bp_proposal_annexurea2")
        Location(4, "North")
        For liId As Integer = 1 To 3
            SectorWise(liId, 4, 9, 1, "CC-" & liId, New Date(2024, 3, 15), New Date(2024, 3, 16), 800D)
            Insert("message", "msgid, msgtypid, msgsubtypid", 100 + liId, 3, 6)
            Insert("bp_proposal_annexurea2", "proposalid, proposalfloorarea", liId, 900D * liId)
        Next

        Dim loRows = Rows(moReports.GetSanctionReport_TORDAVEX(iReportID:=6, pdtFromDate:=March1, pdtToDate:=March31, piMsgTypeID:=3, piMsgSubTypeID:=6, piPlotArea:=2, piPlotSize:=1000, sPropTyp:="R"))

        ' Sorted here, since the call gives no sort column.
        Assert.Equal({"2", "3"}, Col(loRows, "ProposalID").OrderBy(Function(s) s).ToArray())
        Assert.Equal("R", loRows(0)("ProposalType"))
        ' Report type 3 folds the three ward-9 rows into one, whose SanactionCase sums the 1 each
        ' row carries.
        Dim loWards = Rows(moReports.GetSanctionReport_TORDAVEX(iReportID:=3, psSortOnColumn:="WardID"))
        Assert.Equal(3, CInt(loWards.Single()("SanactionCase")))
    End Sub

    ''' <summary>
    ''' Rows 1 to 3 are case type 1 and row 4 type 2; plots 1 and 4 have land use 20, plot 3 has 21,
    ''' and row 2 has no colony plot but a bp_misc row 2 under parent 20.
    ''' </summary>
    <Fact>
    Public Sub GetSanctionReport_ZALVERO_SectorSummaryByCaseLandUseAndSanctionType()
        Reset("vw_genrptsectorwise", "vw_recordlocation", "message", "bp_colony_plots", "bp_misc")
        Location(4, "North")
        SectorWise(1, 4, 9, 1, "CC-1", New Date(2024, 3, 15), New Date(2024, 3, 16), 800D)
        SectorWise(2, 4, 9, 1, "CC-2", New Date(2024, 3, 15), New Date(2024, 3, 16), 700D)
        SectorWise(3, 4, 9, 1, "CC-3", New Date(2024, 3, 15), New Date(2024, 3, 16), 600D)
        SectorWise(4, 4, 9, 2, "CC-4", New Date(2024, 3, 15), New Date(2024, 3, 16), 500D)
        Insert("bp_colony_plots", "plotid, landuse", 1, 20)
        Insert("bp_misc", "id, parentid", 2, 20)
        Insert("bp_colony_plots", "plotid, landuse", 3, 21)
        Insert("bp_colony_plots", "plotid, landuse", 4, 20)
        Insert("message", "msgid, msgtypid, msgsubtypid", 101, 3, 6)
        Insert("message", "msgid, msgtypid, msgsubtypid", 104, 3, 6)

        Dim loRow = Rows(moReports.GetSanctionReport_ZALVERO(iReportID:=3, sCaseType:="1", sProposalType:="20", sSanctionedType:="1", pdtFromDate:=March1, pdtToDate:=March31)).Single()

        ' Rows 1 and 2 count, 800 + 700 = 1500: row 3's land use is 21 and row 4's case type is 2.
        Assert.Equal(2, CInt(loRow("SanactionCase")))
        Assert.Equal(1500D, CDec(loRow("PlotArea")))
        ' The CC list "CC-1,CC-4" picks both, each with a type 3 subtype 6 message (101 and 104),
        ' across their two case types.
        Dim loList = Rows(moReports.GetSanctionReport_ZALVERO(iReportID:=6, sCCNo:="CC-1,CC-4", pdtFromDate:=March1, pdtToDate:=March31, piMsgTypeID:=3, piMsgSubTypeID:=6))
        Assert.Equal({"CC-1", "CC-4"}, Col(loList, "CCno").OrderBy(Function(s) s).ToArray())
    End Sub

    <Fact>
    Public Sub SummaryReports_SumTheInwardsByMonthAndByWard()
        ' Rows 1 to 3 are in March, 4 in May; their time spent is 5, 20 and 70 days, the first two
        ' inwarded on 4 March and the third on 9 March.
        Reset("vw_gensummaryreport")
        Dim lsCols = "proposalid, inwarddate, inwardyearint, monthyear, ward, timespend, totalinward, totalsanctioned, totalinprocess, totalapproved, totalnotapproved"
        Insert("vw_gensummaryreport", lsCols, 1, New Date(2024, 3, 4), 2024, "MAR 2024", "North", 5, 1, 1, 0, 1, 0)
        Insert("vw_gensummaryreport", lsCols, 2, New Date(2024, 3, 4), 2024, "MAR 2024", "South", 20, 1, 0, 1, 0, 1)
        Insert("vw_gensummaryreport", lsCols, 3, New Date(2024, 3, 9), 2024, "MAR 2024", "North", 70, 1, 0, 1, 0, 0)
        Insert("vw_gensummaryreport", lsCols, 4, New Date(2024, 5, 9), 2024, "MAY 2024", "North", 1, 1, 0, 1, 0, 0)

        Dim loMonth = Rows(moReports.GetSummaryReport(March1, March31)).Single()
        Assert.Equal("MAR 2024", loMonth("MonthYear"))
        ' The May row drops out: 3 inwards, in process 0 + 1 + 1 = 2, not approved 0 + 1 + 0 = 1
        ' (the view column is totalnotapproved, the report's TotalNoApproved).
        Assert.Equal(3, CInt(loMonth("TotalInward")))
        Assert.Equal(2, CInt(loMonth("TotalInProcess")))
        Assert.Equal(1, CInt(loMonth("TotalNoApproved")))

        Dim loWards = Rows(moReports.GetAreaWiseSummaryReport(March1, March31)).OrderBy(Function(r) r("Ward")).ToArray()
        Assert.Equal({"North", "South"}, Col(loWards, "Ward"))
        ' North holds rows 1 and 3, South row 2.
        Assert.Equal({2, 1}, loWards.Select(Function(r) CInt(r("TotalInward"))).ToArray())

        Dim loLapse = Rows(moReports.getTimeLapseReport(March1, March31)).OrderBy(Function(r) r("InwardDate")).ToArray()
        ' One row per inward date: 4 March holds 5 days (under 7) and 20 days (under 21), 9 March
        ' holds 70 days, over two months.
        Assert.Equal(2, loLapse.Length)
        Assert.Equal({1, 0}, loLapse.Select(Function(r) CInt(r("A7Days"))).ToArray())
        Assert.Equal(1, CInt(loLapse(0)("A21Days")))
        Assert.Equal(1, CInt(loLapse(1)("Above2Month")))
    End Sub

    <Fact>
    Public Sub WeeklyAndResubmitReports_SumByWardAndArea()
        ' Both views get the same four rows: two in area 5 and one in area 4 in March, one in area
        ' 3 in April.
        For Each lsView As String In {"vw_weeklyreport", "vw_resubmissionreport"}
            Reset(lsView)
            Dim lsCols = "wardid, areacode, inwarddate, totalinward, totalinprocess, totalrejected, totalscrutinized, totalapproved, totalresubmit, totalnotinformat"
            Insert(lsView, lsCols, 9, 5, New Date(2024, 3, 4), 1, 1, 0, 1, 0, 1, 0)
            Insert(lsView, lsCols, 9, 5, New Date(2024, 3, 5), 1, 0, 1, 0, 1, 0, 1)
            Insert(lsView, lsCols, 9, 4, New Date(2024, 3, 5), 1, 0, 1, 0, 1, 0, 1)
            Insert(lsView, lsCols, 9, 3, New Date(2024, 4, 5), 1, 0, 1, 0, 1, 0, 1)
        Next

        For Each loData In {moReports.GetWeeklyReport(March1, March31), moReports.GetResubmitReport(March1, March31)}
            Dim loRows = Rows(loData)
            ' Area 3's April row drops; area 4 sorts before 5, and area 5's two inwards carry
            ' resubmits 1 + 0 = 1.
            Assert.Equal({"4", "5"}, Col(loRows, "AREACODE"))
            Assert.Equal({1, 2}, loRows.Select(Function(r) CInt(r("TotalInward"))).ToArray())
            Assert.Equal(1, CInt(loRows(1)("TotalResubmit")))
        Next
    End Sub

    <Fact>
    Public Sub GetRevenueBudgetSummary_SumsTheFirstFiveHeadsOfReceiptedChallans()
        ' Three March rows and one in February; the third March row has receiptgenerated "N" and
        ' the second no id2 value.
        Reset("vw_revenuesummaryreport")
        Dim lsCols = "monthyear, monthyearint, id1, id2, id5, receiptgenerated, casetype, sector, wardid, verificationdate"
        Insert("vw_revenuesummaryreport", lsCols, "MAR 2024", 202403, 100D, 10D, 1D, "R1", "New", 4, 9, New Date(2024, 3, 3))
        Insert("vw_revenuesummaryreport", lsCols, "MAR 2024", 202403, 50D, Nothing, 2D, "R2", "New", 4, 9, New Date(2024, 3, 9))
        Insert("vw_revenuesummaryreport", lsCols, "MAR 2024", 202403, 70D, 10D, 1D, "N", "New", 4, 9, New Date(2024, 3, 9))
        Insert("vw_revenuesummaryreport", lsCols, "FEB 2024", 202402, 70D, 10D, 1D, "R3", "New", 4, 9, New Date(2024, 2, 9))

        Dim loRow = Rows(moReports.GetRevenueBudgetSummary(sCaseType:="New", pdtFromDate:=March1, pdtToDate:=March31, sSector:="4", sWardNo:="9")).Single()

        Assert.Equal(202403, CInt(loRow("MonthYearInt")))
        ' ID1 is 100 + 50, so the "N" row's 70 and February's row stay out; ID2 is 10 with the
        ' empty value adding nothing, ID3 is 0 though no id3 was given, and ID5 is 1 + 2.
        Assert.Equal(150D, CDec(loRow("ID1")))
        Assert.Equal(10D, CDec(loRow("ID2")))
        Assert.Equal(0D, CDec(loRow("ID3")))
        Assert.Equal(3D, CDec(loRow("ID5")))
    End Sub

    <Fact>
    Public Sub GetRevenue_SumsTheChosenHeadsByMonth()
        ' Same shape over March and April, with the "N" row again left out.
        Reset("vw_revenuereport")
        Dim lsCols = "monthyear, monthyearint, id1, id62, receiptgenerated, casetype, sector, verificationdate"
        Insert("vw_revenuereport", lsCols, "MAR 2024", 202403, 100D, 1D, "R1", "New", 4, New Date(2024, 3, 10))
        Insert("vw_revenuereport", lsCols, "MAR 2024", 202403, 200D, 1D, "R2", "New", 4, New Date(2024, 3, 11))
        Insert("vw_revenuereport", lsCols, "MAR 2024", 202403, 400D, 1D, "N", "New", 4, New Date(2024, 3, 11))
        Insert("vw_revenuereport", lsCols, "APR 2024", 202404, 300D, 1D, "R3", "New", 4, New Date(2024, 4, 10))

        Dim loRows = Rows(moReports.GetRevenue(pdtFromDate:=March1, pdtToDate:=New Date(2024, 4, 30), psbudgethead:="1,3,62", sCaseType:="New"))

        Assert.Equal({"MAR 2024", "APR 2024"}, Col(loRows, "MonthYear"))
        ' March is 100 + 200 (the 400 of the "N" row not counted) and April 300; ID62 is 1 + 1,
        ' and head 3, with no values, gives 0.
        Assert.Equal({300D, 300D}, loRows.Select(Function(r) CDec(r("ID1"))).ToArray())
        Assert.Equal(0D, CDec(loRows(0)("ID3")))
        Assert.Equal(2D, CDec(loRows(0)("ID62")))
        ' No head chosen: the months alone.
        Dim loMonths = Rows(moReports.GetRevenue(pdtFromDate:=March1, pdtToDate:=March31))
        ' With March alone and no heads chosen, one month row of two columns remains.
        Assert.Equal({202403}, loMonths.Select(Function(r) CInt(r("MonthYearInt"))).ToArray())
        Assert.Equal(2, loMonths(0).Table.Columns.Count)
    End Sub

    <Fact>
    Public Sub CreateViewForRevenue_ZALVERO_ReplacesTheViewThatGetRevenueReads()
        ' Only proposal 1 matches the arguments; challan 5 is also proposal 1's but has no
        ' reconciled receipt, and challan 1 carries a second budget 1 amount of 50 and 7 under
        ' head 62.
        Reset("bppmc_templateproposals", "bptmc_templatechallan", "bptmc_challanbudgetdetails", "bptmc_reconcilchallan")
        Dim lsCols = "proposalid, casetype, areacode, wardid, inwarddate, proposaltype"
        Insert("bppmc_templateproposals", lsCols, 1, "1", 4, 9, New Date(2024, 1, 5), "R")
        Insert("bppmc_templateproposals", lsCols, 2, "2", 4, 9, New Date(2024, 1, 5), "R")  ' other case type
        Insert("bppmc_templateproposals", lsCols, 3, "1", 5, 9, New Date(2024, 1, 5), "R")  ' other zone
        Insert("bppmc_templateproposals", lsCols, 4, "1", 4, 9, New Date(2009, 1, 5), "R")  ' inward before June 2010
        For liId As Integer = 1 To 5
            Insert("bptmc_templatechallan", "challanid, proposalid, verificationdate", liId, If(liId = 5, 1, liId), New Date(2024, 3, 10))
            Insert("bptmc_challanbudgetdetails", "challanid, budgetid, amount", liId, 1, 100D)
            If liId <> 5 Then Insert("bptmc_reconcilchallan", "challanid, receiptno", liId, "R" & liId)  ' challan 5: no receipt
        Next
        Insert("bptmc_challanbudgetdetails", "challanid, budgetid, amount", 1, 1, 50D)
        Insert("bptmc_challanbudgetdetails", "challanid, budgetid, amount", 1, 62, 7D)
        Try
            moReports.CreateViewForRevenue_ZALVERO("1", "-1", "-1", "4", "-1")

            ' GetRevenue now reads the view just built: ID1 is challan 1's 100 + 50, without
            ' challan 5's 100.
            Dim loRow = Rows(moReports.GetRevenue(pdtFromDate:=March1, pdtToDate:=March31, psbudgethead:="1,62")).Single()
            Assert.Equal("MAR 2024", loRow("MonthYear"))
            Assert.Equal(150D, CDec(loRow("ID1")))
            Assert.Equal(7D, CDec(loRow("ID62")))
        Finally
            ' Puts vw_revenuereport back over the revenuereport table even when an assertion
            ' fails, so later tests that write and read that view find it as before.
            Execute("DROP VIEW dbo.vw_revenuereport; CREATE VIEW dbo.vw_revenuereport AS SELECT * FROM dbo.revenuereport")
        End Try
    End Sub

    <Fact>
    Public Sub GetAbstract_SumsTheTopLevelHeads()
        ' Heads 1 and 7 have parent 0, head 2 has parent 1; rows 1 and 2 are sector 4, row 3
        ' sector 5.
        Reset("bptmc_budgetmaster", "vw_abstractreport")
        Insert("bptmc_budgetmaster", "budgetcode, parentid", 1, 0)
        Insert("bptmc_budgetmaster", "budgetcode, parentid", 7, 0)
        Insert("bptmc_budgetmaster", "budgetcode, parentid", 2, 1)
        Dim lsCols = "monthyear, monthyearint, id1, id2, id7, receiptgenerated, sector, verificationdate"
        Insert("vw_abstractreport", lsCols, "MAR 2024", 202403, 100D, 5D, 7D, "R1", 4, New Date(2024, 3, 3))
        Insert("vw_abstractreport", lsCols, "MAR 2024", 202403, 50D, 5D, Nothing, "R2", 4, New Date(2024, 3, 4))
        Insert("vw_abstractreport", lsCols, "MAR 2024", 202403, 50D, 5D, 1D, "R3", 5, New Date(2024, 3, 4))

        Dim loRow = Rows(moReports.GetAbstract(pdtFromDate:=March1, pdtToDate:=March31, sSector:="4")).Single()

        ' ID1 is 100 + 50 and ID7 is 7 with row 2's empty value; head 2, a child of 1, gets no
        ' column though the rows carry id2.
        Assert.Equal(150D, CDec(loRow("ID1")))
        Assert.Equal(7D, CDec(loRow("ID7")))
        Assert.False(loRow.Table.Columns.Contains("ID2"))
    End Sub

    <Fact>
    Public Sub GetEfficiencyReport_ListsTheTargetsTimeOnTheProposals()
        ' Message 1 has flows to target 7 with sequence 1 (1 day) and 2 (3 days) and one to target
        ' 8; message 2's proposal came in on 1 February and message 3's has an empty bcpno.
        Reset("vw_efficencyreport", "vw_proposalinfo")
        Dim lsCols = "msgid, msgcreatedt, inwarddate, outwarddate, targetdesignationid, targetid, timetakenindays, flowsequenceno, inwardno"
        Insert("vw_efficencyreport", lsCols, 1, New Date(2024, 3, 1), New Date(2024, 3, 2), New Date(2024, 3, 5), 30, 7, 3, 2, "I1")
        Insert("vw_efficencyreport", lsCols, 1, New Date(2024, 3, 1), New Date(2024, 3, 5), New Date(2024, 3, 9), 30, 8, 4, 3, "I1")
        Insert("vw_efficencyreport", lsCols, 1, New Date(2024, 3, 1), New Date(2024, 3, 1), New Date(2024, 3, 2), 30, 7, 1, 1, "I1")
        Insert("vw_efficencyreport", lsCols, 2, New Date(2024, 3, 1), New Date(2024, 3, 2), New Date(2024, 3, 12), 30, 7, 10, 2, "I2")
        Insert("vw_efficencyreport", lsCols, 3, New Date(2024, 3, 1), New Date(2024, 3, 2), New Date(2024, 3, 12), 30, 7, 10, 2, "I3")
        lsCols = "docid, bcpno, casetype, revno, proposalstatus, proposaltype, sector, wardid, proposalinwarddate"
        Insert("vw_proposalinfo", lsCols, 1, "B1", "New", 0, "Approved", "R", 4, 9, New Date(2024, 3, 1))
        Insert("vw_proposalinfo", lsCols, 2, "B2", "New", 1, "Approved", "R", 4, 9, New Date(2024, 2, 1))
        Insert("vw_proposalinfo", lsCols, 3, "", "New", 1, "Approved", "R", 4, 9, New Date(2024, 3, 1))

        Dim loRows = Rows(moReports.getEfficiencyReport(sCaseType:="New", pdtFromDate:=March1, pdtToDate:=March31, sSector:="4", mlDesignationID:="30", mlTargetID:="7", psSortOnColumn:="EFF.MsgId"))

        Dim loRow = loRows.Single()
        ' InwardNo holds the proposal's bcpno "B1", not the view's "I1"; of message 1's two flows
        ' to target 7 the row kept is the 3-day one.
        Assert.Equal("B1", loRow("InwardNo"))
        Assert.Equal(3, CInt(loRow("TimeTakenInDays")))
        Assert.Equal("Approved", loRow("ProposalStatus"))
    End Sub

    <Fact>
    Public Sub GetProposalSectionReport_ListsEveryStatusByDefaultAndFiltersOnOne()
        ' Rows 1 and 2 are ward 9, row 3 ward 8; B4 is a bare row with status 3 in ward 9, while
        ' the SectorWise rows have status 2.
        Reset("vw_genrptsectorwise")
        SectorWise(1, 4, 9, 1, "CC-1", New Date(2024, 3, 15), New Date(2024, 3, 16), 800D)
        SectorWise(2, 4, 9, 1, "CC-2", New Date(2024, 3, 15), New Date(2024, 3, 16), 700D)
        SectorWise(3, 4, 8, 1, "CC-3", New Date(2024, 3, 15), New Date(2024, 3, 16), 600D)
        Insert("vw_genrptsectorwise", "bcpno, casetype, wardid, inwarddate, proposalstatus", "B4", 1, 9, New Date(2024, 3, 1), 3)

        Dim loRows = Rows(moReports.GetProposalSectionReport(sCaseType:="1", pdtFromDate:=March1, pdtToDate:=March31, sDistrictID:="9"))
        ' sDistrictID "9" leaves the ward 9 rows B1, B2 and B4.
        Assert.Equal({"B1", "B2", "B4"}, Col(loRows, "BCPNO").OrderBy(Function(s) s).ToArray())
        Assert.Equal("App1", loRows.First(Function(r) CStr(r("BCPNO")) = "B1")("ApplicantName"))

        ' With only a status given and no dates, B4's status 3 alone matches.
        Dim loStatus = Rows(moReports.GetProposalSectionReport(msProposalStatusID:="3"))
        Assert.Equal({"B4"}, Col(loStatus, "BCPNO"))
    End Sub

    <Fact>
    Public Sub GetLegalInformation_ReturnsTheCasesOfTheNumberFiledInTheRange()
        ' LC-1 is filed twice, in March and May; LC-3's number contains a quote and parentheses.
        Reset("c_casedetails")
        Dim lsCols = "caseid, caseno, casetype, petitionername, filedon, demandtype, amount, status"
        Insert("c_casedetails", lsCols, 1, "LC-1", "Civil", "Shah", New Date(2024, 3, 4), "N1", 1000D, "Open")
        Insert("c_casedetails", lsCols, 2, "LC-1", "Civil", "Shah", New Date(2024, 5, 4), "N1", 500D, "Open")
        Insert("c_casedetails", lsCols, 3, "LC-2", "Civil", "Rao", New Date(2024, 3, 4), "N1", 700D, "Open")
        Insert("c_casedetails", lsCols, 4, "LC-3 (D'Souza)", "Civil", "D'Souza", New Date(2024, 3, 6), "N1", 900D, "Open")

        Dim loRow = Rows(moReports.GetLegalInformation("LC-1", "N1", March1, March31)).Single()

        ' Only the March LC-1 row falls in the range; the quoted number in the last call is found
        ' as it stands.
        Assert.Equal(1, CInt(loRow("CaseId")))
        Assert.Equal("Shah", loRow("PetitionerName"))
        Assert.Equal(1000D, CDec(loRow("Amount")))
        Assert.Equal(4, CInt(Rows(moReports.GetLegalInformation("LC-3 (D'Souza)", "N1", March1, March31)).Single()("CaseId")))
    End Sub

    <Fact>
    Public Sub GetGisReport_ReturnsTheProposalsOfTheAreaWithCCInTheRange()
        ' VP2 is area 6 and VP3 has its CC in June, leaving VP1.
        Reset("vw_gisreport")
        Dim lsCols = "proposalid, vpno, casetype, areacode, areaname, wardid, sector, plotarea, permissiblefsi, ccdate, proposaltype"
        Insert("vw_gisreport", lsCols, 1, "VP1", "New", 5, "Kothrud", 9, 4, 800D, 1.5D, New Date(2024, 3, 4), "R")
        Insert("vw_gisreport", lsCols, 2, "VP2", "New", 6, "Aundh", 9, 4, 700D, 1.5D, New Date(2024, 3, 4), "R")
        Insert("vw_gisreport", lsCols, 3, "VP3", "New", 5, "Kothrud", 9, 4, 600D, 1.5D, New Date(2024, 6, 4), "R")

        Dim loRow = Rows(moReports.GetGisReport(sCaseType:="New", sPropTyp:="R", pdtFromDate:=March1, pdtToDate:=March31, AreaCode:="5", WardID:="9", Sector:="4")).Single()

        Assert.Equal("VP1", loRow("VPNO"))
        Assert.Equal("Kothrud", loRow("AreaName"))
        Assert.Equal(1.5D, CDec(loRow("PERMISSIBLEFSI")))
    End Sub

    <Fact>
    Public Sub GetFlatDetails_ReturnsTheFlatsOfTheProposal()
        Reset("bp_flatdetails")
        Insert("bp_flatdetails", "proposalid, flatno, flatarea", 1, "F1", 50D)
        Insert("bp_flatdetails", "proposalid, flatno, flatarea", 1, "F2", 60D)
        Insert("bp_flatdetails", "proposalid, flatno, flatarea", 2, "F3", 70D)

        Dim loRows = Rows(moReports.GetFlatDetails(1))

        Assert.Equal({"F1", "F2"}, Col(loRows, "flatno").OrderBy(Function(s) s).ToArray())
    End Sub

    <Fact>
    Public Sub GetStatusReport_ListsTheProposalMessagesWithTheArchitect()
        ' Proposal 2 has no bcpno; proposal 3 lies in area 6 with a subtype 4 message; message 4,
        ' proposal 1's second, has state 2.
        Reset("message", "bp_proposalmessages", "bppmc_templateproposals", "record$location", "person")
        Insert("record$location", "locationid, locationname", 5, "Kothrud")
        Insert("person", "personid, name, email, mobile", 7, "Arch", "a@x.in", "98")
        Dim lsCols = "proposalid, bcpno, tempno, casetype, architecttypename, applicantname, areacode, architectid"
        Insert("bppmc_templateproposals", lsCols, 1, "B1", "T1", "New", "Arch", "Shah", 5, 7)
        Insert("bppmc_templateproposals", lsCols, 2, "", "T2", "New", "Arch", "Rao", 5, 7)
        Insert("bppmc_templateproposals", lsCols, 3, "B3", "T3", "New", "Arch", "Rao", 6, 7)
        For liId As Integer = 1 To 3
            Insert("message", "msgid, msgtypid, msgsubtypid, state, msgcreatedt", liId, 3, If(liId = 3, 4, 3), 1, New Date(2024, 3, 10 - liId))
            Insert("bp_proposalmessages", "messageid, proposalid", liId, liId)
        Next
        Insert("message", "msgid, msgtypid, msgsubtypid, state, msgcreatedt", 4, 3, 3, 2, New Date(2024, 3, 5))
        Insert("bp_proposalmessages", "messageid, proposalid", 4, 1)

        Dim loRows = Rows(moReports.GetStatusReport(March1, March31, "3,4", "1", 5))

        ' File no falls back to the temp no for proposal 2; the expected order matches the
        ' creation dates, message 2 on 8 March before message 1 on 9 March, and message 4 adds no
        ' second B1 row.
        Assert.Equal({"T2", "B1"}, Col(loRows, "FileNo"))
        Assert.Equal("Kothrud", loRows(0)("LocationName"))
        ' Email comes from person 7, the architect of both rows.
        Assert.Equal("a@x.in", loRows(1)("Email"))
    End Sub

    <Fact>
    Public Sub GetApproveTimeLimits_CountsTheDaysToApprovalAndTheBuildingUse()
        ' Message 1 (subtype 4) runs from 1 to 15 March, message 2 (subtype 6) has no status date,
        ' message 3 starts in April; only proposal 1 has building details, use "11" and subuse 21.
        Reset("message", "bp_proposalmessages", "bppmc_templateproposals", "record$location", "person", "bp_misc", "bptmc_buildinghead", "bptmc_buildingdetails")
        Insert("record$location", "locationid, locationname", 5, "Ward 5")
        Insert("record$location", "locationid, locationname", 9, "Zone 9")
        Insert("person", "personid, name", 7, "Arch")
        Insert("bp_misc", "type, code, description", 1, 11, "Residential")
        Insert("bp_misc", "type, code, description", 2, 21, "Row House")
        Insert("bptmc_buildinghead", "buildingheadid, proposalid", 50, 1)
        Insert("bptmc_buildingdetails", "buildingheadid, buildinguse, buildingsubuse", 50, "11", 21)
        For liId As Integer = 1 To 3
            Insert("bppmc_templateproposals", "proposalid, bcpno, tempno, areacode, wardid, architectid", liId, If(liId = 2, "", "B" & liId), "T" & liId, 5, 9, 7)
            Insert("bp_proposalmessages", "messageid, proposalid", liId, liId)
        Next
        Insert("message", "msgid, msgtypid, msgsubtypid, state, startdate, statusdate", 1, 3, 4, 3, New Date(2024, 3, 1), New Date(2024, 3, 15))
        Insert("message", "msgid, msgtypid, msgsubtypid, state, startdate, statusdate", 2, 3, 6, 1, New Date(2024, 3, 2), Nothing)
        Insert("message", "msgid, msgtypid, msgsubtypid, state, startdate, statusdate", 3, 3, 4, 3, New Date(2024, 4, 2), New Date(2024, 4, 9))

        Dim loRows = Rows(moReports.GetApproveTimeLimits(March1, March31, "4,6"))

        ' Proposal 2's file no falls back to T2; subtype 4 reads as stage "Scrutiny" and 6 as
        ' "CC".
        Assert.Equal({"B1", "T2"}, Col(loRows, "FileNo"))
        Assert.Equal({"Scrutiny", "CC"}, Col(loRows, "Stage"))
        ' 15 March less 1 March is 14 days.
        Assert.Equal(14, CInt(loRows(0)("TotalApproveRejectDays")))
        Assert.Equal(3, CInt(loRows(0)("Holidays")))
        ' Use "11" and subuse 21 resolve through bp_misc types 1 and 2 to their descriptions.
        Assert.Equal("Residential", loRows(0)("Buildinguse"))
        Assert.Equal("Row House", loRows(0)("BuildingSubuse"))
        ' Proposal 2's zone comes from its wardid 9 through record$location 9.
        Assert.Equal("Zone 9", loRows(1)("Zone"))
    End Sub

    ' b_projectdetails rows 1..3 of office 5 (3 out of the range), 4 of office 6; messages 11..14 in process but 12 approved.
    Private Shared Sub ProjectRows()
        Reset("b_projectdetails", "message", "bp_proposal_status", "record$location", "b_colony_plots", "b_project_annexurea1", "person", "b_sanctionplots", "b_siteinformation", "bp_colony_plots", "bp_misc", "message_flow", "message_flow_target")
        Insert("record$location", "locationid, locationname, locationtype", 5, "Kothrud", 2)
        Insert("record$location", "locationid, locationname, locationtype", 6, "Aundh", 2)
        Insert("person", "personid, name", 7, "Shah$Co")
        Insert("person", "personid, name", 8, "Clerk")
        Insert("bp_misc", "id, description", 20, "Residential")
        For liId As Integer = 1 To 4
            ' Proposal 1 is type 2, the rest type 1, all case track "RT"; proposal 2 has no file
            ' no, proposal 3's date is in May and proposal 4 belongs to office 6.
            Insert("b_projectdetails", "proposalid, docid, title, fileno, tempno, proposaldate, createdofficeid, applicantid, casetype, applicationtype, projecttype, proposaltype, casetrack",
                   liId, 10 + liId, "T" & liId, If(liId = 2, "", "F" & liId), "TMP" & liId, New Date(2024, If(liId = 3, 5, 3), liId), If(liId = 4, 6, 5), 7, "New", "Online", "Building", If(liId = 1, 2, 1), "RT")
            ' Only message 12 has state 3; start dates lie 10 × id days back and status dates
            ' yesterday, so message ages are 10, 20, 30 and 40 days whatever day the tests run.
            Insert("message", "msgid, state, startdate, statusdate, msgcreatedt", 10 + liId, If(liId = 2, 3, 1), Date.Today.AddDays(-10 * liId), Date.Today.AddDays(-1), New Date(2024, 3, liId))
            Insert("bp_proposal_status", "proposalid, docstatus, docreceivedate, docsubstatus, remark", liId, 1, New Date(2024, 3, 20), 1, "ok " & liId)
            Insert("b_colony_plots", "proposalid, plotarea", liId, 100D * liId)
            ' Gross area is 200 × id with no net area; proposal 1's plot has ischeckby 0, the rest
            ' 1.
            Insert("b_sanctionplots", "proposalid, plotid, plotsubuse, grossplotarea, netplotarea, ischeckby", liId, 30 + liId, liId, 200D * liId, Nothing, If(liId = 1, 0, 1))
            Insert("bp_colony_plots", "plotid, landuse", 30 + liId, 20)
            ' field3 is left empty for every proposal.
            Insert("b_siteinformation", "proposalid, field2, field3, field6", liId, "P" & liId, Nothing, "C" & liId)
        Next
        ' Message 11's only flow targets person 8, "Clerk".
        Insert("message_flow", "flowid, msgid", 1, 11)
        Insert("message_flow_target", "flowid, targetid", 1, 8)
    End Sub

    <Fact>
    Public Sub InwardCaseReport_ListsTheOfficesProposalsWithTheirState()
        ProjectRows()

        ' Office 5 by proposal date in March leaves 1 and 2: 3 is dated May and 4 is office 6.
        Dim loRows = Rows(moCommon.InwardCaseReport(March1, March31, clsCommonReports.DateType.ProposalDate, "BP.CreatedOfficeId = 5"))

        Assert.Equal({"1", "2"}, Col(loRows, "ProposalID"))
        ' Proposal 2's empty file no gives its temp no.
        Assert.Equal({"F1", "TMP2"}, Col(loRows, "Fileno"))
        Assert.Equal({"In Process", "Approved"}, Col(loRows, "ProposalStatus"))
        ' Proposal 1's status row holds "ok 1", yet only approved proposal 2 shows its remark.
        Assert.Equal({"", "ok 2"}, Col(loRows, "ApprovalRemark"))
        ' Here "Shah$Co" gives "Shah Co"; the use-wise and PELMEZA reports give "ShahCo".
        Assert.Equal("Shah Co", loRows(0)("ApplicantName"))
        Assert.Equal("New", loRows(0)("CaseType"))
        Assert.Equal("Online", loRows(0)("ApplicationType"))
        Assert.Equal("Building", loRows(0)("ProjectType"))
        Assert.Equal(New Date(2024, 3, 1), CDate(loRows(0)("ProposalEnteredDate")))
        ' In-process proposal 1 counts today less its start, 10 days; approved proposal 2 counts
        ' from start to status date, 20 − 1 = 19.
        Assert.Equal({10, 19}, loRows.Select(Function(r) CInt(r("TotalPendingDays"))).ToArray())
        Assert.Equal("Clerk", loRows(0)("Layingwith"))
        ' field2 and field6 are joined by ", "; the empty field3 leaves no gap.
        Assert.Equal("P1, C1", loRows(0)("PropertyAddress"))
        ' Plot area comes from b_colony_plots (100 × 2), not the sanctioned gross area of 400.
        Assert.Equal(200D, CDec(loRows(1)("PlotArea")))
        Assert.Equal("Kothrud", loRows(0)("LocationName"))
    End Sub

    <Fact>
    Public Sub InwardCaseReport_DateTypesAndDefaultRange()
        ProjectRows()
        ' A second status row for proposal 3, received 21 March.
        Insert("bp_proposal_status", "proposalid, docreceivedate", 3, New Date(2024, 3, 21))

        ' Received in March: only 3 comes in twice (its second status row); by approval date nothing is approved.
        Dim loReceived = Rows(moCommon.InwardCaseReport(March1, March31, clsCommonReports.DateType.DocReceiveDate, "", " Order by BP.ProposalID DESC"))
        ' The office filter is empty, so 4 is in; every status row is dated in March.
        Assert.Equal({"4", "3", "3", "2", "1"}, Col(loReceived, "ProposalID"))
        Assert.Empty(Rows(moCommon.InwardCaseReport(March1, March31, clsCommonReports.DateType.ApprovedOn)))
        ' No dates: from 1900 up to now.
        Assert.Equal(5, Rows(moCommon.InwardCaseReport()).Length)
        Assert.Equal(5, Rows(moCommon.InwardCaseReportPELMEZA()).Length)
    End Sub

    <Fact>
    Public Sub UseWisePlotAreaReport_ListsTheCheckedPlotsWithTheirUse()
        ProjectRows()

        ' Proposal 1's plot has ischeckby 0 and 3's date is in May, leaving 2 and 4.
        Dim loRows = Rows(moCommon.UseWisePlotAreaReport(March1, March31, clsCommonReports.DateType.ProposalDate, "", " Order by BP.ProposalID"))

        Assert.Equal({"2", "4"}, Col(loRows, "ProposalID"))
        Assert.Equal("Residential", loRows(0)("PlotUse"))
        Assert.Equal(2, CInt(loRows(0)("PlotSubUse")))
        ' The empty field3 gives "-", and field6 gives CTS "C2".
        Assert.Equal("-", loRows(0)("ServeyNo"))
        Assert.Equal("C2", loRows(0)("CTSNo"))
        ' Gross 200 × 2 = 400; the empty net area reads 0.
        Assert.Equal(400D, CDec(loRows(0)("GrossPlotArea")))
        Assert.Equal(0D, CDec(loRows(0)("NetPlotArea")))
        Assert.Equal("ShahCo", loRows(0)("ApplicantName"))
    End Sub

    <Fact>
    Public Sub InwardCaseReportPELMEZA_ListsTheProposalsOfTheRange()
        ProjectRows()

        Dim loRows = Rows(moCommon.InwardCaseReportPELMEZA(March1, March31))

        ' No office filter here, so 4 of office 6 (Aundh) is in; only May's 3 drops.
        Assert.Equal({"1", "2", "4"}, Col(loRows, "ProposalID"))
        Assert.Equal("TMP2", loRows(1)("Fileno"))
        Assert.Equal("Approved", loRows(1)("ProposalStatus"))
        Assert.Equal("Aundh", loRows(2)("LocationName"))
        Assert.Equal("ShahCo", loRows(0)("ApplicantName"))
    End Sub

    <Fact>
    Public Sub Pro_ProposalSummary_CountsTheLocationsProposalsInEveryArgumentShape()
        ProjectRows()

        ' Office 5 in March holds 1 (in process) and 2 (approved).
        Dim loRow = Rows(moCommon.Pro_ProposalSummary(5, March1, March31)).Single()
        Assert.Equal("Kothrud", loRow("locationname"))
        Assert.Equal({2, 1, 1, 0}, {"totalproposals", "inprocess", "approved", "rejected"}.Select(Function(c) CInt(loRow(c))).ToArray())
        ' Type 2 is proposal 1 only; type 1 with "RT" is proposal 2; "RT" alone matches both.
        Assert.Equal(1, CInt(Rows(moCommon.Pro_ProposalSummary(5, March1, March31, psProposalType:=2)).Single()("totalproposals")))
        Assert.Equal(1, CInt(Rows(moCommon.Pro_ProposalSummary(5, March1, March31, psProposalType:=1, piCaseTrack:="RT")).Single()("totalproposals")))
        Assert.Equal(2, CInt(Rows(moCommon.Pro_ProposalSummary(5, March1, March31, piCaseTrack:="RT")).Single()("totalproposals")))
        ' A case track holding a quote still runs and matches nothing.
        Assert.Empty(Rows(moCommon.Pro_ProposalSummary(5, March1, March31, piCaseTrack:="O'X")))
        ' psProposalTypeNew "1" matches proposal 2, and "2" with "RT" matches proposal 1.
        Assert.Equal(1, CInt(Rows(moCommon.Pro_ProposalSummary(5, March1, March31, psProposalTypeNew:="1")).Single()("totalproposals")))
        Assert.Equal(1, CInt(Rows(moCommon.Pro_ProposalSummary(5, March1, March31, piCaseTrack:="RT", psProposalTypeNew:="2")).Single()("totalproposals")))
        ' Without dates: every proposal up to now.
        Assert.Equal(3, CInt(Rows(moCommon.Pro_ProposalSummary(5, isDateApplicable:=False)).Single()("totalproposals")))
        ' The default dates go as a time alone, which is 1 January 1900: an empty range.
        Assert.Empty(Rows(moCommon.Pro_ProposalSummary(5)))
    End Sub

    <Fact>
    Public Sub Pro_AreaWisePendency_CountsTheLocationsProposalsInProcess()
        ProjectRows()

        ' Only proposal 1 is in process in March, pending 10 days.
        Dim loRow = Rows(moCommon.Pro_AreaWisePendency(5, March1, March31)).Single()
        Assert.Equal(1, CInt(loRow("pendingcases")))
        Assert.Equal(10, CInt(loRow("maxpendingdays")))
        ' Without dates, type 1 and "RT" give proposals 2 and 3, of which only 3 is still in
        ' process.
        Assert.Equal(1, CInt(Rows(moCommon.Pro_AreaWisePendency(5, isDateApplicable:=False, psProposalType:=1, piCaseTrack:="RT")).Single()("pendingcases")))
        ' In March, type 1 is proposal 2 alone, and it is approved.
        Assert.Empty(Rows(moCommon.Pro_AreaWisePendency(5, March1, March31, psProposalType:=1)))
        ' The default dates make an empty range, as with Pro_ProposalSummary.
        Assert.Empty(Rows(moCommon.Pro_AreaWisePendency(5)))
    End Sub

    <Fact>
    Public Sub PendencyAbstract_Pro_CountsPendingProposalsBeyondTheDays()
        ProjectRows()

        ' Kothrud has 1 (10 days) and 3 (30 days) in process, Aundh 4 (40 days); past 15 days that
        ' leaves 3 and 4, one per location.
        Dim loRows = Rows(moCommon.PendencyAbstract_Pro(15, 2, "5,6"))

        Assert.Equal({"Kothrud", "Aundh"}, Col(loRows, "locationname"))
        Assert.Equal({2, 1}, loRows.Select(Function(r) CInt(r("pendingcases"))).ToArray())
        Assert.Equal({1, 1}, loRows.Select(Function(r) CInt(r("pendingbeyond"))).ToArray())
    End Sub

    <Fact>
    Public Sub FilterLists_QuoteEachItemAndDoubleQuotes()
        Reset("vw_challanreport", "vw_recordlocation")
        Location(4, "North")
        ' C1's case type holds a quote; C2 is proposal type C, C1 and C3 are R.
        Dim lsCols = "challanno, challandate, sector, casetype, proposaltype"
        Insert("vw_challanreport", lsCols, "C1", New Date(2024, 3, 5), 4, "O'Neil", "R")
        Insert("vw_challanreport", lsCols, "C2", New Date(2024, 3, 5), 4, "New", "C")
        Insert("vw_challanreport", lsCols, "C3", New Date(2024, 3, 5), 4, "Old", "R")

        ' Each list item is quoted on its own, so "O'Neil" with its quote doubled matches C1
        ' alongside New.
        Assert.Equal({"C1", "C2"}, Col(Rows(moReports.GetChallanReport(sCaseType:="O'Neil,New", psSortOnColumn:="ChallanNo")), "ChallanNo"))
        Assert.Equal({"C1"}, Col(Rows(moReports.GetChallanReport(sCaseType:="O'Neil")), "ChallanNo"))
        ' The repeated "new,New" still yields C2 once.
        Assert.Equal({"C2"}, Col(Rows(moReports.GetChallanReport(sCaseType:="new,New", sPropTyp:="C")), "ChallanNo"))
        ' "X" matches nothing, and the empty sProposedProject leaves both R rows in.
        Assert.Equal({"C1", "C3"}, Col(Rows(moReports.GetChallanReport(sPropTyp:="R,X", sProposedProject:="", psSortOnColumn:="ChallanNo")), "ChallanNo"))
    End Sub

    <Fact>
    Public Sub MkSortClause_GetQuote_GetQuoteForIn()
        ' Each comma item is preceded by a space and followed by " ASC " or " DESC "; " b" keeps
        ' its own leading space, hence two spaces before it.
        Assert.Equal(" Order By a ASC ,  b ASC ", clsEnums.MkSortClause("a, b"))
        Assert.Equal(" Order By a DESC ", clsEnums.MkSortClause("a", False))
        ' Whitespace alone gives Nothing, not an empty string.
        Assert.Null(clsEnums.MkSortClause("  "))
        ' Trimmed, the inner quote doubled, then wrapped; True appends % inside the quotes; ""
        ' gives '' and Nothing stays Nothing.
        Assert.Equal("'O''Neil'", clsEnums.GetQuote(" O'Neil "))
        Assert.Equal("'ab%'", clsEnums.GetQuote("ab", True))
        Assert.Equal("''", clsEnums.GetQuote(""))
        Assert.Null(clsEnums.GetQuote(Nothing))
        ' Items are split at commas, trimmed, quoted each and joined by ", "; an empty list gives
        ' "".
        Assert.Equal("'a', 'b', 'c'", clsEnums.GetQuoteForIn("a, b,c"))
        Assert.Equal("", clsEnums.GetQuoteForIn(""))
    End Sub

    <Fact>
    Public Sub GetDateRangeFilteration_BoundsAndDataSourceBranches()
        ' The from date carries 10:00 to show that its time is dropped.
        Dim ldtFrom As New Date(2024, 3, 5, 10, 0, 0), ldtTo As New Date(2024, 3, 9)
        ' Dates go out month first, from at 00:00:00.000 and to at 23:59:59.000, ending in a new
        ' line.
        Assert.Equal("  AND X  BETWEEN  '03-05-2024 00:00:00.000' AND '03-09-2024 23:59:59.000'" & vbNewLine, clsEnums.GetDateRangeFilteration(ldtFrom, ldtTo, "X"))
        ' 1/1/1900 on both ends gives no clause at all, but as the to date alone it stays in as
        ' is.
        Assert.Equal("", clsEnums.GetDateRangeFilteration(#1/1/1900#, #1/1/1900#, "X"))
        Assert.Contains("'03-05-2024 00:00:00.000' AND '01-01-1900 23:59:59.000'", clsEnums.GetDateRangeFilteration(ldtFrom, #1/1/1900#, "X"))
        ' An unset date: from 1900, up to now; the clause runs on the database.
        Dim lsOpen = clsEnums.GetDateRangeFilteration(Date.MinValue, Date.MinValue, "d", " WHERE ")
        ' Date.MinValue on both ends opens the range from 1900 to the database's GetDate(), with
        ' the given " WHERE " in place of AND.
        Assert.Equal("  WHERE d  BETWEEN  '1-1-1900' AND  GetDate() " & vbNewLine, lsOpen)
        ' Appended to a query whose d is a day old, the clause keeps that one row.
        Assert.Equal(1, Rows(RALNETEC.DataAccess.clsDataAccessFunctions.GetData("SELECT 1 AS n FROM (SELECT getdate() - interval '1 day' AS d) t" & lsOpen)).Length)

        ' The ORACLE and DB2 branches, in a domain whose .config names that data-source type.
        Assert.Equal("  AND X  BETWEEN  TO_DATE('03-05-2024 00:00:00','mm-dd-yyyy HH24:MI:SS') AND TO_DATE('03-09-2024 23:59:59','mm-dd-yyyy HH24:MI:SS')" & vbNewLine, RangeOn("ORACLE"))
        ' DB2 wraps the column in BpamsPmcDate, with the 1900 midnight text given PM, and compares
        ' with >= and <= instead of BETWEEN.
        Dim lsDb2 = RangeOn("DB2")
        Assert.StartsWith("  AND  BpamsPmcDate(Replace(X,'1/1/1900 12:00:00','1/1/1900 12:00:00 PM'))>=  TO_DATE('03-05-2024 00:00:00'", lsDb2)
        Assert.EndsWith("<= TO_DATE('03-09-2024 23:59:59','mm-dd-yyyy HH24:MI:SS')" & vbNewLine, lsDb2)
    End Sub

    ''' <summary>
    ''' The copy of this domain's .config swaps DataSourceType "SQL" for psType; if the config lacks
    ''' that exact text, the copy is unchanged.
    ''' </summary>
    Private Shared Function RangeOn(ByVal psType As String) As String
        Dim lsFile = IO.Path.GetTempFileName()
        IO.File.WriteAllText(lsFile, IO.File.ReadAllText(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile).Replace("""DataSourceType"" value=""SQL""", """DataSourceType"" value=""" & psType & """"))
        ' .NET Framework reads a domain's configuration once and caches it, so a fresh domain over
        ' the copy sees the other type without touching this one; it shares this base directory so
        ' the same assemblies load.
        Dim loDomain = AppDomain.CreateDomain(psType, Nothing, New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = lsFile})
        Try
            ' DoCallBack returns nothing, so RangeInDomain leaves its result in the domain's data
            ' slot "range" for GetData to read back.
            loDomain.DoCallBack(AddressOf RangeInDomain)
            Return CStr(loDomain.GetData("range"))
        Finally
            ' The domain is unloaded before its configuration file is deleted, and both steps run
            ' even when the callback throws.
            AppDomain.Unload(loDomain)
            IO.File.Delete(lsFile)
        End Try
    End Function

    Private Shared Sub RangeInDomain()
        ' Runs inside the new domain, with the same dates and column as the default-type assertion
        ' above, so only the data-source type differs.
        AppDomain.CurrentDomain.SetData("range", clsEnums.GetDateRangeFilteration(New Date(2024, 3, 5, 10, 0, 0), New Date(2024, 3, 9), "X"))
    End Sub

End Class
