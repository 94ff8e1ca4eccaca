''' <summary>
''' Checks the reporting queries of `Reports` against small seeded tables, one test per report or
''' per filter, by calling a method for a date range and checking the sums, counts, labels and order
''' of the rows it returns. The private helpers `Locations`, `People`, `ResetProposals`, `Proposal`
''' and `Flow` build a shared fixture. Two zones have wards 3, 4 and 7; persons have posts equal to
''' their id plus 100; proposals store their message under id plus 1000. Each test resets and seeds
''' its own tables before it queries them, so tests do not depend on their order.
''' </summary>
Public Class Reports45To48Tests

    ''' <summary>
    ''' One `Reports` instance serves every call in a test, and each test seeds the tables it reads
    ''' before calling.
    ''' </summary>
    Private ReadOnly moReports As New Reports
    ''' <summary>
    ''' Mar1 and Mar31 are the default reporting range; most seeded rows are placed just inside or
    ''' just outside these dates to show the range filter.
    ''' </summary>
    Private Shared ReadOnly Mar1 As New Date(2024, 3, 1)
    Private Shared ReadOnly Mar31 As New Date(2024, 3, 31)

    ' Zone 1 East > division 2 > wards 3 (Ward A) and 4 (Ward B); zone 5 West > division 6 > ward 7.
    Private Sub Locations()
        ' Every location row carries its parent id, so a ward is linked to its zone only through
        ' its division; zone-level filters depend on this two-step chain.
        Reset("record$location")
        For Each l As Object() In {New Object() {1, "East", "E", Nothing}, New Object() {2, "Div 2", "D2", 1}, New Object() {3, "Ward A", "WA", 2},
                                   New Object() {4, "Ward B", "WB", 2}, New Object() {5, "West", "W", Nothing}, New Object() {6, "Div 6", "D6", 5}, New Object() {7, "Ward C", "WC", 6}}
            ' Each object array gives the values in the same order as the column list: id, name,
            ' short name, parent.
            Insert("record$location", "locationid, locationname, locationshortname, parentlocationid", l)
        Next
    End Sub

    ' Persons 21 Ram (JE, designation 1), 22 Sita (DCR cell, 8), 23 Om (DE, 3), 41 the architect.
    Private Sub People()
        ' The designation table is reset together with person because the reports join a person's
        ' designid to a designation name.
        Reset("person", "designation")
        ' Names are stored with a dollar sign between the parts; most reports are expected to show
        ' it as a space ("Ram K"), while `GetFileInwardDetails` is expected to return it unchanged
        ' ("Om$P").
        For Each p As Object() In {New Object() {21, "Ram$K", 1}, New Object() {22, "Sita$D", 8}, New Object() {23, "Om$P", 3}, New Object() {41, "Arch$X", 9}}
            ' The post id is the person id plus 100, so person 23 holds post 123; `Flow` uses the
            ' same rule for targetpostid, and `GetTotalPendingFiles` is expected to return 123 for
            ' a file last sent to 23.
            Insert("person", "personid, postid, name, designid", p(0), CInt(p(0)) + 100, p(1), p(2))
        Next
        ' Designation 9 of the architect has no row here, so only the three officer designations
        ' can resolve to names.
        For Each d As Object() In {New Object() {1, "JE"}, New Object() {3, "DE"}, New Object() {8, "DCR Cell"}}
            Insert("designation", "designationid, designationname", d)
        Next
    End Sub

    ''' <summary>
    ''' Resets every table that `Proposal`, `Flow`, `PendingFiles` and the FSI test write to, so
    ''' proposal-based counts see only the rows of the current test.
    ''' </summary>
    Private Sub ResetProposals()
        Reset("bppmc_templateproposals", "message", "bp_proposal_status", "message_flow_target", "record$holiday",
              "b_sanctionplots", "b_sanctionbuildings", "b_sanctionbuildinguse")
    End Sub

    ' A proposal (file id + 1000) received on pdtReceived, with its file and its status row.
    Private Sub Proposal(ByVal id As Integer, ByVal area As Integer, ByVal pdtReceived As Date, Optional ByVal status As Integer = 1,
                         Optional ByVal caseType As String = "1", Optional ByVal approval As Object = Nothing, Optional ByVal subType As Integer = 0,
                         Optional ByVal dwgSub As Integer = 5, Optional ByVal architect As Integer = 31)
        ' The status value goes to proposalstatus here and to the message state below, so both
        ' sources agree. Approval defaults to Nothing, plotarea is 100, totalfsi is 1.5 and dename
        ' is "DE" plus the id. The defaults give case type "1" and architect 31.
        Insert("bppmc_templateproposals", "proposalid, docid, bcpno, tempno, autodcrrunkey, inwarddate, approvaldate, areacode, casetype, proposaltype, proposalstatus, " &
               "ownerfname, ownermname, ownerlname, applicantname, architecttypename, architectid, plotno, plotarea, reservationid, totalfsi, dename",
               id, id + 1000, "B" & id, "T" & id, "K" & id, pdtReceived, approval, area, caseType, "Residential", status,
               "Own", "M", "L", "App", "Arch", architect, "P" & id, 100, 0, 1.5, "DE" & id)
        ' The message type is fixed at 3, and subType separates plinth files (1) from ordinary
        ' ones (0); pdtReceived fills both the creation and start dates.
        Insert("message", "msgid, msgtypid, msgsubtypid, msgcreatedt, startdate, state", id + 1000, 3, subType, pdtReceived, pdtReceived, status)
        ' The drawing submission status defaults to 5; tests pass 4 to make a file fall outside
        ' the filters that require 5.
        Insert("bp_proposal_status", "proposalid, docreceivedate, dwgsubstatus", id, pdtReceived, dwgSub)
    End Sub

    ''' <summary>
    ''' Adds one hand-off of a proposal's message to a person; a higher flow number with a later
    ''' sentDate makes that person the file's latest holder.
    ''' </summary>
    Private Sub Flow(ByVal id As Integer, ByVal flow As Integer, ByVal person As Integer, ByVal pdtSent As Date)
        ' targetpostid is derived as person + 100 to match the post ids given by `People`.
        Insert("message_flow_target", "msgid, flowid, targetid, targetpostid, sentdate", id + 1000, flow, person, person + 100, pdtSent)
    End Sub

    <Fact>
    Public Sub GetAreawiseSummary_SumsTheWardRowsAndCountsApprovalsInTheRange()
        ' Proposals are seeded beside the view because the cumulative-approval column is counted
        ' from proposal approval dates, not from the view's approved column.
        ResetProposals()
        Reset("vw_areawisesummary")
        Const Cols As String = "zonename, zoneid, areaname, areacode, totalinward, inprocess, approved, rejected, docrejected, docreceivedate, casetype"
        Insert("vw_areawisesummary", Cols, "East", 1, "Ward A", 3, 2, 1, 1, 0, 0, New Date(2024, 3, 5), 1)
        Insert("vw_areawisesummary", Cols, "East", 1, "Ward A", 3, 3, 2, 0, 1, 1, New Date(2024, 3, 20), 1)
        ' Ward A case type 2 (5 inward) and Ward B dated December 2023 must both be dropped by the
        ' case-type and date filters.
        Insert("vw_areawisesummary", Cols, "East", 1, "Ward A", 3, 5, 5, 0, 0, 0, New Date(2024, 3, 20), 2)
        Insert("vw_areawisesummary", Cols, "East", 1, "Ward B", 4, 7, 7, 0, 0, 0, New Date(2023, 12, 1), 1)
        ' Of these three Ward A proposals, only 101 is case type 1 and approved inside March: 102
        ' is case type 2 and 103 is approved on 10 April.
        Proposal(101, 3, Mar1, 3, "1", New Date(2024, 3, 15))
        Proposal(102, 3, Mar1, 3, "2", New Date(2024, 3, 16))
        Proposal(103, 3, Mar1, 3, "1", New Date(2024, 4, 10))

        ' `Single` also checks that Ward B yields no row, since its only view row lies outside the
        ' range.
        Dim loRow = Rows(moReports.GetAreawiseSummary(Mar1, Mar31, psCaseType:="1")).Single()

        Assert.Equal("Ward A", loRow("AreaName"))
        ' 2 + 3 from the two March case-type-1 rows of Ward A; the case-type-2 row with 5 is
        ' excluded.
        Assert.Equal(5, CInt(loRow("TotalInward")))
        Assert.Equal(1, CInt(loRow("Approved")))
        ' The docrejected values 0 and 1 sum to 1, and approved gives 1 + 0.
        Assert.Equal(1, CInt(loRow("DocRejected")))
        ' Only proposal 101 counts, giving 1.
        Assert.Equal(1, CInt(loRow("CumalativeApproved")))
    End Sub

    <Fact>
    Public Sub GetAreawiseSummary_TakesACaseTypeListAndThePlinthView()
        ResetProposals()
        ' Plinth files are summed from vw_areawisesummarypcc, so that view is reset and seeded
        ' separately from the ordinary one.
        Reset("vw_areawisesummary", "vw_areawisesummarypcc")
        Const Cols As String = "zonename, zoneid, areaname, areacode, totalinward, docreceivedate, casetype"
        Insert("vw_areawisesummary", Cols, "East", 1, "Ward A", 3, 2, New Date(2024, 3, 5), 1)
        Insert("vw_areawisesummary", Cols, "East", 1, "Ward A", 3, 5, New Date(2024, 3, 20), 2)
        ' Case type 4 is left out of the list "1,2", so its 9 inward files must not reach the
        ' total.
        Insert("vw_areawisesummary", Cols, "East", 1, "Ward A", 3, 9, New Date(2024, 3, 20), 4)
        Insert("vw_areawisesummarypcc", Cols, "East", 1, "Ward B", 4, 6, New Date(2024, 3, 8), 1)
        Proposal(101, 3, Mar1, 3, "1", New Date(2024, 3, 15))
        Proposal(102, 3, Mar1, 3, "2", New Date(2024, 3, 16))
        ' 104 and 105 are both Ward B approvals in March, but only 104 is a plinth file (subType
        ' 1); 105 must not count in the plinth call.
        Proposal(104, 4, Mar1, 3, "1", New Date(2024, 3, 16), subType:=1)
        Proposal(105, 4, Mar1, 3, "1", New Date(2024, 3, 16))

        ' A comma-separated case-type string is accepted as a list.
        Dim loList = Rows(moReports.GetAreawiseSummary(Mar1, Mar31, psCaseType:="1,2")).Single()
        ' Passing miMsgSubTypId 1 switches the source to the plinth view, which has only the Ward
        ' B row.
        Dim loPlinth = Rows(moReports.GetAreawiseSummary(Mar1, Mar31, miMsgSubTypId:=1)).Single()

        ' 2 (case type 1) + 5 (case type 2) = 7.
        Assert.Equal(7, CInt(loList("TotalInward")))
        ' Proposals 101 and 102 in Ward A are both approved in March and both fall in the
        ' case-type list.
        Assert.Equal(2, CInt(loList("CumalativeApproved")))
        Assert.Equal("Ward B", loPlinth("AreaName"))
        Assert.Equal(6, CInt(loPlinth("TotalInward")))
        ' Only 104 counts: it is a Ward B plinth file approved on 16 March.
        Assert.Equal(1, CInt(loPlinth("CumalativeApproved")))
    End Sub

    <Fact>
    Public Sub GetAreawiseDetails_ListsTheZoneProposalsWithTheirLatestOfficer()
        ' The details report needs locations for zone and ward names and people for officer names,
        ' so all three helpers run first.
        Locations() : People() : ResetProposals()
        Proposal(101, 3, New Date(2024, 3, 5))
        Proposal(102, 7, New Date(2024, 3, 5))
        Proposal(103, 4, New Date(2023, 3, 5))
        ' Of the four files, only 101 passes every filter: 102 is in West ward 7, 103 was received
        ' in 2023, and 106 is case type 2.
        Proposal(106, 4, New Date(2024, 3, 5), caseType:="2")
        For Each liId As Integer In {101, 102, 103, 106}
            ' Every file goes first to Sita (the DCR cell, 22) and then to Ram (21); the report is
            ' expected to name Ram as the officer because his flow is later, and Sita as the DCR
            ' cell officer.
            Flow(liId, 1, 22, New Date(2024, 3, 5))
            Flow(liId, 2, 21, New Date(2024, 3, 8))
        Next
        ' The sanctioned buildings of 101 have FSI 1.2 + 0.3 = 1.5, which equals the proposal's
        ' totalfsi of 1.5, so the FSI check holds with either source.
        Insert("b_sanctionplots", "proposalid, plotid, plotno", 101, 1, "S1")
        Insert("b_sanctionbuildings", "plotid, buildingid", 1, 11)
        Insert("b_sanctionbuildings", "plotid, buildingid", 1, 12)
        Insert("b_sanctionbuildinguse", "buildingid, fsi", 11, 1.2)
        Insert("b_sanctionbuildinguse", "buildingid, fsi", 12, 0.3)

        ' psZoneId "1" selects East, which reaches wards 3 and 4 through division 2.
        Dim loRow = Rows(moReports.GetAreawiseDetails(Mar1, Mar31, psZoneId:="1", psCaseType:="1")).Single()

        Assert.Equal(101, CInt(loRow("ProposalID")))
        Assert.Equal("Ram K", loRow("OfficerName"))
        Assert.Equal("JE", loRow("DesignationName"))
        Assert.Equal("East", loRow("ZoneName"))
        Assert.Equal("Ward A", loRow("Area"))
        ' Case type "1" is expected to read as "New" and status 1 as "In Process".
        Assert.Equal("New", loRow("CaseType"))
        Assert.Equal("In Process", loRow("ProposalStatus"))
        Assert.Equal("Residential", loRow("ProposalType"))
        ' The address is the plot number followed by the ward name.
        Assert.Equal("P101, Ward A", loRow("Address"))
        Assert.Equal(1.5D, CDec(loRow("FSI")))
        Assert.Equal("Sita D", loRow("DCRCellOfficerName"))
    End Sub

    <Fact>
    Public Sub GetAreawiseDetails_PlinthFilesFilterOnDrawingStatusAndApprovalDate()
        Locations() : People() : ResetProposals()
        ' All four are plinth files received on 5 February and approved. 105 has drawing status 4,
        ' 106 is approved in May, and 107 is not a plinth file (subType 0).
        Proposal(104, 3, New Date(2024, 2, 5), 3, approval:=New Date(2024, 3, 20), subType:=1, dwgSub:=5)
        Proposal(105, 3, New Date(2024, 2, 5), 3, approval:=New Date(2024, 3, 20), subType:=1, dwgSub:=4)
        Proposal(106, 3, New Date(2024, 2, 5), 3, approval:=New Date(2024, 5, 20), subType:=1, dwgSub:=5)
        Proposal(107, 3, New Date(2024, 2, 5), 3, approval:=New Date(2024, 3, 20), subType:=0, dwgSub:=5)
        For Each liId As Integer In {104, 105, 106, 107}
            Flow(liId, 1, 21, New Date(2024, 2, 5))
        Next

        ' Filtering on approval date in March with drawing status "5" leaves only 104: 105 fails
        ' the drawing status and 106 the approval date.
        Dim loRows = Rows(moReports.GetAreawiseDetails(Mar1, Mar31, penDateTypeFilterOn:=Reports.DateType.ApprovalDate, miMsgSubTypId:=1, psDwgSubStatus:="5"))
        ' Filtering on receipt dates in February, the default date type, keeps every plinth file
        ' regardless of approval, so 107 is the only one dropped.
        Dim loInward = Rows(moReports.GetAreawiseDetails(New Date(2024, 2, 1), New Date(2024, 2, 29), miMsgSubTypId:=1))

        Assert.Equal({"104"}, Col(loRows, "ProposalID"))
        ' The order of rows is not fixed by this call, so the ids are sorted before they are
        ' compared.
        Assert.Equal({"104", "105", "106"}, Col(loInward, "ProposalID").OrderBy(Function(s) s).ToArray())
        Assert.Equal(New Date(2024, 2, 5), CDate(loInward(0)("DocReceiveDate")))
    End Sub

    <Fact>
    Public Sub DCRCellOfficerSummary_SumsPerLocationInTheRange()
        ' The pendency view already holds per-row counts; the report only sums them per location
        ' within the range.
        Reset("vw_officerdcrcellpendency")
        Const Cols As String = "locationname, locationid, areacode, plotpending, se, totalapproved, inwarddate"
        Insert("vw_officerdcrcellpendency", Cols, "Ward A", 3, 3, 1, 2, 0, New Date(2024, 3, 2))
        Insert("vw_officerdcrcellpendency", Cols, "Ward A", 3, 3, 2, 0, 1, New Date(2024, 3, 30))
        ' This row is dated 1 April, so its 9s must not reach Ward A's sums.
        Insert("vw_officerdcrcellpendency", Cols, "Ward A", 3, 3, 9, 9, 9, New Date(2024, 4, 1))
        Insert("vw_officerdcrcellpendency", Cols, "Ward B", 4, 4, 4, 0, 0, New Date(2024, 3, 3))

        Dim loRows = Rows(moReports.DCRCellOfficerSummary(Mar1, Mar31))

        ' Rows are expected in location-name order.
        Assert.Equal({"Ward A", "Ward B"}, Col(loRows, "LocationName"))
        ' Ward A sums: plotpending 1 + 2 = 3, se 2 + 0 = 2, totalapproved 0 + 1 = 1.
        Assert.Equal(3, CInt(loRows(0)("PlotPending")))
        Assert.Equal(2, CInt(loRows(0)("SE")))
        Assert.Equal(1, CInt(loRows(0)("TotalApproved")))
    End Sub

    <Fact>
    Public Sub OverDueProposalSummary_AddsZeroRowsForWardsWithoutOverdueFiles()
        ' templocation lists the wards that should appear even when they have no overdue file in
        ' the range.
        Reset("vwoverdueproposal", "templocation")
        Const Cols As String = "areacode, locationname, locationshortname, hrs, days1, days2, docreceivedate"
        Insert("vwoverdueproposal", Cols, 3, "Ward A", "WA", 1, 2, 0, New Date(2024, 3, 2))
        Insert("vwoverdueproposal", Cols, 3, "Ward A", "WA", 1, 0, 1, New Date(2024, 3, 9))
        ' Ward B's only overdue row is from 2023, so its result must come from the templocation
        ' fallback.
        Insert("vwoverdueproposal", Cols, 4, "Ward B", "WB", 5, 5, 5, New Date(2023, 1, 1))
        ' The wardname values match the location short names "WA" and "WB", and zoneid carries the
        ' area code, which is how the fallback rows line up with the wards.
        Insert("templocation", "zoneid, zonename, wardname", 3, "East", "WA")
        Insert("templocation", "zoneid, zonename, wardname", 4, "East", "WB")

        Dim loRows = Rows(moReports.OverDueProposalSummary(Mar1, Mar31))

        ' Both wards appear, in area-code order.
        Assert.Equal({"3", "4"}, Col(loRows, "AreaCode"))
        ' Ward A: hrs 1 + 1 = 2 and days1 2 + 0 = 2; Ward B has zeros in both.
        Assert.Equal({"2", "0"}, Col(loRows, "Total24Hrs"))
        Assert.Equal({"2", "0"}, Col(loRows, "Total30Days"))
        ' The zero row for Ward B is expected to carry the zone name "East" from templocation in
        ' place of a ward name.
        Assert.Equal({"Ward A", "East"}, Col(loRows, "LocationName"))
    End Sub

    <Fact>
    Public Sub GetArchitectProposalSummary_SumsTheArchitectAndCountsItsApprovals()
        ResetProposals()
        Reset("vw_architectproposalsummary")
        Const Cols As String = "architectid, architectname, totalinward, approved, docreceivedate, zoneid, areacode, casetype"
        Insert("vw_architectproposalsummary", Cols, 31, "Arch One", 2, 1, New Date(2024, 3, 4), 1, 3, 1)
        Insert("vw_architectproposalsummary", Cols, 31, "Arch One", 3, 0, New Date(2024, 3, 20), 1, 3, 1)
        ' Architect 31's row of 20 May must be left out of the range.
        Insert("vw_architectproposalsummary", Cols, 31, "Arch One", 8, 0, New Date(2024, 5, 20), 1, 3, 1)
        Insert("vw_architectproposalsummary", Cols, 32, "Arch Two", 4, 0, New Date(2024, 3, 5), 1, 3, 1)
        ' Only 101 counts for architect 31: 102 belongs to architect 32 and 103 is approved in
        ' April.
        Proposal(101, 3, Mar1, 3, approval:=New Date(2024, 3, 15), architect:=31)
        Proposal(102, 3, Mar1, 3, approval:=New Date(2024, 3, 15), architect:=32)
        Proposal(103, 3, Mar1, 3, approval:=New Date(2024, 4, 10), architect:=31)

        Dim loRow = Rows(moReports.GetArchitectProposalSummary(Mar1, Mar31, psArchitectId:="31", psZoneId:="1")).Single()

        Assert.Equal("Arch One", loRow("ArchitectName"))
        ' 2 + 3 from architect 31's two March rows; architect 32 is excluded by psArchitectId.
        Assert.Equal(5, CInt(loRow("TotalInward")))
        Assert.Equal(1, CInt(loRow("Approved")))
        Assert.Equal(1, CInt(loRow("CumalativeApproved")))
    End Sub

    <Fact>
    Public Sub GetProposalDuration_SumsTheDurationBandsPerZone()
        Reset("vw_proposalduration")
        Const Cols As String = "zoneid, zonename, totalinward, in7days, in61days, docreceivedate, inwarddate, approvaldate, areacode, casetype"
        ' The three dates differ on purpose: by receipt date (the default) both East rows fall in
        ' March, giving 2 + 3 = 5 inward; in7days gives 1 + 2 = 3 and in61days 0 + 1 = 1.
        Insert("vw_proposalduration", Cols, 1, "East", 2, 1, 0, New Date(2024, 3, 4), New Date(2024, 2, 4), New Date(2024, 3, 9), 3, 1)
        Insert("vw_proposalduration", Cols, 1, "East", 3, 2, 1, New Date(2024, 3, 10), New Date(2024, 3, 10), New Date(2024, 4, 9), 3, 1)
        ' The West row is excluded by psZoneId "1".
        Insert("vw_proposalduration", Cols, 5, "West", 4, 4, 0, New Date(2024, 3, 10), New Date(2024, 3, 10), New Date(2024, 3, 12), 7, 1)

        Dim loRow = Rows(moReports.GetProposalDuration(Mar1, Mar31, psZoneId:="1", psCaseType:="1")).Single()

        Assert.Equal("East", loRow("ZoneName"))
        Assert.Equal(5, CInt(loRow("TotalInward")))
        Assert.Equal(3, CInt(loRow("In7Days")))
        Assert.Equal(1, CInt(loRow("In61Days")))
    End Sub

    <Fact>
    Public Sub GetProposalDuration_FiltersOnTheDateTheCallerChooses()
        Reset("vw_proposalduration")
        Const Cols As String = "zoneid, zonename, totalinward, docreceivedate, inwarddate, approvaldate"
        Insert("vw_proposalduration", Cols, 1, "East", 2, New Date(2024, 3, 4), New Date(2024, 2, 4), New Date(2024, 3, 9))
        Insert("vw_proposalduration", Cols, 1, "East", 3, New Date(2024, 3, 10), New Date(2024, 3, 10), New Date(2024, 4, 9))

        ' With miMsgSubTypId 1 the filter uses inwarddate: 4 February is out and 10 March is in,
        ' giving 3.
        Dim loInward = Rows(moReports.GetProposalDuration(Mar1, Mar31, miMsgSubTypId:=1)).Single()
        ' The approval-date filter keeps 9 March and drops 9 April, giving 2.
        Dim loApproved = Rows(moReports.GetProposalDuration(Mar1, Mar31, penDateTypeFilterOn:=Reports.DateType.ApprovalDate)).Single()
        ' With no date type given, docreceivedate is used and both rows fall in March, giving 2 +
        ' 3 = 5.
        Dim loReceived = Rows(moReports.GetProposalDuration(Mar1, Mar31)).Single()

        Assert.Equal(3, CInt(loInward("TotalInward")))
        Assert.Equal(2, CInt(loApproved("TotalInward")))
        Assert.Equal(5, CInt(loReceived("TotalInward")))
    End Sub

    <Fact>
    Public Sub GetArchitectProposalDetails_KeepsTheArchitectFilesWithinTheDuration()
        Locations() : People() : ResetProposals()
        ' Days from receipt to approval: 101 has 10, 102 has 28 and 103 has 1. 104 also has 8 days
        ' but belongs to architect 32.
        Proposal(101, 3, New Date(2024, 3, 1), 3, approval:=New Date(2024, 3, 11), architect:=31)
        Proposal(102, 3, New Date(2024, 3, 2), 3, approval:=New Date(2024, 3, 30), architect:=31)
        Proposal(103, 3, New Date(2024, 3, 2), 3, approval:=New Date(2024, 3, 3), architect:=31)
        Proposal(104, 3, New Date(2024, 3, 3), 3, approval:=New Date(2024, 3, 11), architect:=32)
        For Each liId As Integer In {101, 102, 103, 104}
            ' Every file is sent to Om (23), who is then reported as the officer.
            Flow(liId, 1, 23, New Date(2024, 3, 5))
        Next

        ' Only 101 falls in the 5 to 20 day window for architect 31.
        Dim loRow = Rows(moReports.GetArchitectProposalDetails(Mar1, Mar31, psArchitectId:="31", miDurationFrom:=5, miDurationTo:=20)).Single()

        Assert.Equal(101, CInt(loRow("ProposalID")))
        Assert.Equal("Om P", loRow("OfficerName"))
        ' Status 3 is expected to read as "Approved".
        Assert.Equal("Approved", loRow("ProposalStatus"))
        Assert.Equal("East", loRow("ZoneName"))
    End Sub

    <Fact>
    Public Sub GetPremiumCharges_ListsPaidChallansWithTheChosenHeads()
        ResetProposals()
        Reset("vw_pivotpremiumrevenuereport")
        ' Column 4 is a pivoted charge head; it is quoted because the name is numeric, and it is
        ' chosen in the call by "[4]".
        Const Cols As String = "proposalid, bcpno, challanno, paymentdate, receiptno, challanstatus, areacode, ownerfname, ""4"""
        Insert("vw_pivotpremiumrevenuereport", Cols, 101, "B101", "C2", New Date(2024, 3, 5), "R2", 1, 3, "Own", 500)
        Insert("vw_pivotpremiumrevenuereport", Cols, 101, "B101", "C1", New Date(2024, 3, 6), "R1", 1, 3, "Own", 200)
        ' Proposal 102's paid challan has an amount of 0 under head 4; the filtered call drops it.
        Insert("vw_pivotpremiumrevenuereport", Cols, 102, "B102", "C3", New Date(2024, 3, 6), "R3", 1, 3, "Own", 0)
        ' 103 is unpaid (status 0), 104 is in area 7 and 105 is paid in April, so each fails a
        ' different filter.
        Insert("vw_pivotpremiumrevenuereport", Cols, 103, "B103", "C4", New Date(2024, 3, 7), "R4", 0, 3, "Own", 300)
        Insert("vw_pivotpremiumrevenuereport", Cols, 104, "B104", "C5", New Date(2024, 3, 7), "R5", 1, 7, "Own", 300)
        Insert("vw_pivotpremiumrevenuereport", Cols, 105, "B105", "C6", New Date(2024, 4, 7), "R6", 1, 3, "Own", 300)
        ' FSI and case type come from the proposal table, so only 101 is seeded; its case type "2"
        ' should read as "Revised".
        Proposal(101, 3, Mar1, caseType:="2")

        Dim loRows = Rows(moReports.GetPremiumCharges(Mar1, Mar31, msQueryString:="[4]", msTotalIdSum:="[4]", iPaymentStatus:=Reports.ChallanPaymentStatus.PAID, psZoneId:="3"))

        ' C1 is listed before C2 although C1 was paid later, so the rows follow challan number,
        ' not payment date.
        Assert.Equal({"C1", "C2"}, Col(loRows, "ChallanNo"))
        Assert.Equal({"200", "500"}, Col(loRows, "4"))
        Assert.Equal(1.5D, CDec(loRows(0)("FSI")))
        Assert.Equal("Revised", loRows(0)("CaseType"))
        Assert.Equal("Own", loRows(0)("OwnerName"))
        ' Without payment, head or zone filters, every March row is returned (C1 to C5); only the
        ' April row is dropped.
        Assert.Equal(5, Rows(moReports.GetPremiumCharges(Mar1, Mar31)).Length)
    End Sub

    <Fact>
    Public Sub GetMonthlyPendency_SumsEachMonthInTheRange()
        Reset("vw_monthlypending")
        Const Cols As String = "monthyear, years, months, totalinward, days15, days61, docreceivedate"
        Insert("vw_monthlypending", Cols, "Mar-2024", 2024, 3, 2, 1, 1, New Date(2024, 3, 5))
        Insert("vw_monthlypending", Cols, "Mar-2024", 2024, 3, 3, 0, 2, New Date(2024, 3, 20))
        ' The range starts on 1 February, so February is included and the 2023 row is not.
        Insert("vw_monthlypending", Cols, "Feb-2024", 2024, 2, 4, 4, 0, New Date(2024, 2, 10))
        Insert("vw_monthlypending", Cols, "Jan-2023", 2023, 1, 9, 9, 9, New Date(2023, 1, 10))

        Dim loRows = Rows(moReports.GetMonthlyPendency(New Date(2024, 2, 1), Mar31))

        Assert.Equal({"Feb-2024", "Mar-2024"}, Col(loRows, "MonthYear"))
        ' February has 4 inward files, and March has 2 + 3 = 5.
        Assert.Equal({"4", "5"}, Col(loRows, "TotalInward"))
        ' Above60 is the sum of days61: February 0, March 1 + 2 = 3.
        Assert.Equal({"0", "3"}, Col(loRows, "Above60"))
    End Sub

    ' Proposals 101 (with the DE), 102 (drawing not pending), 103 (case type 2), 104 (with the DCR cell).
    Private Sub PendingFiles()
        Locations() : People() : ResetProposals()
        Proposal(101, 3, New Date(2024, 3, 1))
        Proposal(102, 3, New Date(2024, 3, 2), dwgSub:=4)
        Proposal(103, 3, New Date(2024, 3, 3), caseType:="2")
        Proposal(104, 3, New Date(2024, 3, 4))
        For Each liId As Integer In {101, 102, 103, 104}
            Flow(liId, 1, 21, New Date(2024, 3, 1))
            ' 104 goes to the DCR cell (22) and the others to Om (23), so 104 is the file the
            ' DCR-cell filter removes.
            Flow(liId, 2, If(liId = 104, 22, 23), New Date(2024, 3, 6))
        Next
        ' The holiday falls between the two hand-offs, so day counts that skip holidays are one
        ' lower.
        Insert("record$holiday", "holidaydate", New Date(2024, 3, 4))
    End Sub

    <Fact>
    Public Sub GetDetailsOfficerWisePendency_ListsPendingScrutinyFilesWithRoleDays()
        PendingFiles()

        ' miFromDays 30 with case type "1" keeps 101 and 104. 102 fails the drawing status of 4,
        ' and 103 the case type.
        Dim loRows = Rows(moReports.GetDetailsOfficerWisePendency(Mar1, Mar31, miFromDays:=30, msCaseType:="1"))

        Assert.Equal({"101", "104"}, Col(loRows, "ProposalID").OrderBy(Function(s) s).ToArray())
        Dim loRow = loRows.Single(Function(r) CInt(r("ProposalID")) = 101)
        Assert.Equal("B101", loRow("BCPNO"))
        ' The receipt date is returned as day/month/year text.
        Assert.Equal("01/03/2024", loRow("DocReceiveDate"))
        Assert.Equal("Own M L", loRow("OWNERNAME"))
        Assert.Equal("Om P", loRow("OfficerName"))
        ' Ram held the file from 1 to 6 March, which is 5 days, less the 4 March holiday, giving
        ' 4.
        Assert.Equal(4, CInt(loRow("JEDays")))
        Assert.Equal(0, CInt(loRow("SWDays")))
        ' The expected DE name, "DE104", is proposal 104's dename, although this is the row for
        ' 101.
        Assert.Equal("DE104", loRow("CurrentDEName"))
        ' No file in the fixture passes the miTodays 10 filter.
        Assert.Empty(Rows(moReports.GetDetailsOfficerWisePendency(Mar1, Mar31, miTodays:=10)))
    End Sub

    <Fact>
    Public Sub GetOfficerPendency_SumsPerOfficerInTheZone()
        Locations() : People()
        Reset("vw_officerwisependency")
        Const Cols As String = "designid, name, postid, totalinward, below30days, above30days, areacode, docreceivedate"
        ' Om's rows in wards 3 and 4 both belong to East; Ram's row in ward 7 belongs to West and
        ' is excluded by zone "1".
        Insert("vw_officerwisependency", Cols, 3, "Om P", 123, 2, 1, 1, 3, New Date(2024, 3, 5))
        Insert("vw_officerwisependency", Cols, 3, "Om P", 123, 1, 1, 0, 4, New Date(2024, 3, 6))
        Insert("vw_officerwisependency", Cols, 1, "Ram K", 121, 5, 5, 0, 7, New Date(2024, 3, 6))

        Dim loRow = Rows(moReports.GetOfficerPendency(Mar1, Mar31, "1")).Single()

        Assert.Equal("East", loRow("LocationName"))
        ' The designation name comes from designid 3 through the designation table seeded by
        ' `People`.
        Assert.Equal("DE", loRow("DesignationName"))
        ' 2 + 1 inward; above30days gives 1 + 0.
        Assert.Equal(3, CInt(loRow("TotalInward")))
        Assert.Equal(1, CInt(loRow("Above30Days")))
    End Sub

    <Fact>
    Public Sub GetTotalPendingFiles_LeavesOutFilesWithTheDCRCell()
        PendingFiles()

        Dim loRows = Rows(moReports.GetTotalPendingFiles(Mar1, Mar31))

        ' 104 (with the DCR cell) and 102 (drawing status 4) are left out; case type is not
        ' filtered here, so 103 stays.
        Assert.Equal({"101", "103"}, Col(loRows, "ProposalID").OrderBy(Function(s) s).ToArray())
        Dim loRow = loRows.Single(Function(r) CInt(r("ProposalID")) = 101)
        ' Days pending run from receipt to today, less the one holiday on 4 March.
        Assert.Equal((Date.Today - New Date(2024, 3, 1)).Days - 1, CInt(loRow("TotalPendingDays")))
        Assert.Equal("Ward A", loRow("LOCATIONNAME"))
        Assert.Equal(123, CInt(loRow("TargetPostId")))
    End Sub

    <Fact>
    Public Sub GetCaseWiseOfficerPendency_SumsPerOfficerAndCaseType()
        People()
        Reset("vw_casewiseofficerpendency")
        Const Cols As String = "designid, name, postid, casetype, casetypeid, dcrcellofficername, totalinward, below30days, above30days, docreceivedate"
        Insert("vw_casewiseofficerpendency", Cols, 3, "Om P", 123, "New", 1, "Sita D", 2, 2, 0, New Date(2024, 3, 5))
        Insert("vw_casewiseofficerpendency", Cols, 3, "Om P", 123, "New", 1, "Sita D", 1, 0, 1, New Date(2024, 3, 6))
        Insert("vw_casewiseofficerpendency", Cols, 3, "Om P", 123, "Revised", 2, "Sita D", 4, 4, 0, New Date(2024, 3, 6))
        ' The January row is outside the range, so its 9 must not join the New total.
        Insert("vw_casewiseofficerpendency", Cols, 3, "Om P", 123, "New", 1, "Sita D", 9, 9, 0, New Date(2024, 1, 6))

        Dim loRows = Rows(moReports.GetCaseWiseOfficerPendency(Mar1, Mar31))

        Assert.Equal({"New", "Revised"}, Col(loRows, "CaseType"))
        ' New is 2 + 1 = 3 and Revised is 4, listed in case-type name order.
        Assert.Equal({"3", "4"}, Col(loRows, "TotalInward"))
        Assert.Equal("DE", loRows(0)("DesignationName"))
    End Sub

    <Fact>
    Public Sub GetCorporationFilesSummary_SumsTheChosenPlotsInTheRange()
        Reset("vw_summeryreport")
        Const Cols As String = "totalinward, totalinprocess, totalrejected, totalapproved, iscornerplot, startdate"
        Insert("vw_summeryreport", Cols, 2, 1, 0, 1, 1, New Date(2024, 3, 5))
        Insert("vw_summeryreport", Cols, 3, 1, 1, 1, 1, New Date(2024, 3, 6))
        ' The argument "1" selects corner plots, so this row with iscornerplot 0 is excluded, as
        ' is the 2023 row.
        Insert("vw_summeryreport", Cols, 10, 10, 0, 0, 0, New Date(2024, 3, 6))
        Insert("vw_summeryreport", Cols, 20, 20, 0, 0, 1, New Date(2023, 3, 6))

        Dim loRow = Rows(moReports.GetCorporationFilesSummary(Mar1, Mar31, "1")).Single()

        ' Inward 2 + 3 = 5, in process 1 + 1 = 2 and approved 1 + 1 = 2.
        Assert.Equal(5, CInt(loRow("TotalInward")))
        Assert.Equal(2, CInt(loRow("TotalInProcess")))
        Assert.Equal(2, CInt(loRow("TotalApproved")))
    End Sub

    <Fact>
    Public Sub GetDCRFilesSummary_SumsTheChosenPlotsInTheRange()
        Reset("vw_dcrcellsummeryreport")
        Const Cols As String = "totalinward, totconversionpending, totscrutinydone, totprintingdone, iscornerplot, startdate"
        Insert("vw_dcrcellsummeryreport", Cols, 2, 1, 1, 0, 0, New Date(2024, 3, 5))
        Insert("vw_dcrcellsummeryreport", Cols, 3, 0, 2, 1, 0, New Date(2024, 3, 6))
        Insert("vw_dcrcellsummeryreport", Cols, 10, 10, 0, 0, 1, New Date(2024, 3, 6))
        Insert("vw_dcrcellsummeryreport", Cols, 20, 20, 0, 0, 0, New Date(2024, 4, 6))

        ' "0" selects non-corner plots: the first two rows. The corner row and the April row are
        ' dropped.
        Dim loRow = Rows(moReports.GetDCRFilesSummary(Mar1, Mar31, "0")).Single()

        Assert.Equal(5, CInt(loRow("TotalInward")))
        Assert.Equal(1, CInt(loRow("TotConversionPending")))
        ' Scrutiny done is 1 + 2 = 3; conversion pending is 1 + 0 = 1 and printing done is 0 + 1 =
        ' 1.
        Assert.Equal(3, CInt(loRow("TotScrutinyDone")))
        Assert.Equal(1, CInt(loRow("TotPrintingDone")))
    End Sub

    <Fact>
    Public Sub GetOfficerPendingProposals_TotalsTheRolesPerLocation()
        Reset("vw_officerpendingproposals")
        Const Cols As String = "locationname, createdofficeid, inwardclerk, de, je, ae, ce, comm, iscornerplot, startdate"
        Insert("vw_officerpendingproposals", Cols, "Ward B", 4, 1, 1, 1, 1, 1, 1, 0, New Date(2024, 3, 5))
        Insert("vw_officerpendingproposals", Cols, "Ward A", 3, 1, 0, 2, 0, 0, 0, 0, New Date(2024, 3, 5))
        Insert("vw_officerpendingproposals", Cols, "Ward A", 3, 0, 1, 0, 0, 0, 1, 0, New Date(2024, 3, 9))
        ' This Ward A row is from May and lies outside the range.
        Insert("vw_officerpendingproposals", Cols, "Ward A", 3, 5, 5, 5, 5, 5, 5, 0, New Date(2024, 5, 9))

        Dim loRows = Rows(moReports.GetOfficerPendingProposals(Mar1, Mar31))

        Assert.Equal({"Ward A", "Ward B"}, Col(loRows, "LocationName"))
        ' Ward A has 3 + 2 = 5 across the roles; Ward B has its six roles of 1 each, giving 6.
        Assert.Equal({"5", "6"}, Col(loRows, "Total"))
        ' The JE column of Ward A is 2 + 0 = 2.
        Assert.Equal(2, CInt(loRows(0)("JE")))
    End Sub

    ' Project files 201 (started 10 Mar), 202 (5 Mar, unpaid scrutiny challan) and 203 (2023) of architect 41.
    Private Sub ProjectFiles()
        Locations() : People()
        ' These tables are reset separately from `ResetProposals` because project files use
        ' b_projectdetails and extra document, plot and challan tables.
        Reset("b_projectdetails", "message", "message_flow_target", "message$document", "b_colony_plots", "bp_proposal_status", "b_proposalchallans")
        For Each f As Object() In {New Object() {201, New Date(2024, 3, 10), 1}, New Object() {202, New Date(2024, 3, 5), 2}, New Object() {203, New Date(2023, 3, 5), 1}}
            Dim liId As Integer = CInt(f(0))
            ' The applicant is person 41, whose name is reported as the architect; the last value
            ' sets case type 1 for 201 and 203 and 2 for 202.
            Insert("b_projectdetails", "proposalid, docid, createdofficeid, ownername, tempno, fileno, casetrack, applicantid, casetype", liId, liId + 1000, 3, "Owner " & liId, "T" & liId, "F" & liId, "RT", 41, f(2))
            ' Every message has state 1 and current designation 3, which the `piCurrentDesig`
            ' filter below matches.
            Insert("message", "msgid, msgsubtypid, msgcreatedt, startdate, state, currentdesignationid", liId + 1000, 0, f(1), f(1), 1, 3)
            Flow(liId, 1, 21, CDate(f(1)))
            ' The second hand-off, to Om, comes a day later, so Om is each file's latest officer.
            Flow(liId, 2, 23, CDate(f(1)).AddDays(1))
            Insert("message$document", "docid, remarks, ischeckedout", liId + 1000, "Doc " & liId, 0)
            ' iscornerplot is stored as Nothing; the report is expected to return 0 for it.
            Insert("b_colony_plots", "proposalid, iscornerplot", liId, Nothing)
            Insert("bp_proposal_status", "proposalid, docreceivedate, dwgsubstatus, docsubstatus, sitesubstatus", liId, f(1), 5, 1, 1)
        Next
        ' 202 has an unpaid challan and 201 a paid one, so only 202 passes the payment filter.
        Insert("b_proposalchallans", "proposalid, challantype, paymentstatus", 202, 1, 0)
        Insert("b_proposalchallans", "proposalid, challantype, paymentstatus", 201, 1, 1)
    End Sub

    <Fact>
    Public Sub GetFileInwardDetails_ListsTheFilesStartedInTheRangeWithTheirOfficer()
        ProjectFiles()

        Dim loRows = Rows(moReports.GetFileInwardDetails(Mar1, Mar31))

        ' 203 started in 2023 and is excluded; 202 (5 March) comes before 201 (10 March).
        Assert.Equal({"202", "201"}, Col(loRows, "ProposalID"))
        Assert.Equal("Om$P", loRows(0)("OfficerName"))
        Assert.Equal("Arch X", loRows(0)("ArchitectTypeName"))
        ' The ward comes from createdofficeid 3, which is Ward A.
        Assert.Equal("Ward A", loRows(0)("Ward"))
        Assert.Equal("In Process", loRows(0)("Status"))
        Assert.Equal(0, CInt(loRows(0)("IsCornerPlot")))
        Assert.Equal("Doc 202", loRows(0)("Remarks"))
    End Sub

    <Fact>
    Public Sub GetFileInwardDetails_FiltersOnPaymentCaseTypeAndReceiptDate()
        ProjectFiles()

        ' blWithPayment keeps only 202, the file whose challan is unpaid.
        Dim loUnpaid = Rows(moReports.GetFileInwardDetails(Mar1, Mar31, "BP.FileNo", blWithPayment:=True))
        ' Case type 1 with drawing status 5 and current designation 3 leaves 201, since 202 is
        ' case type 2 and 203 started in 2023.
        Dim loCase = Rows(moReports.GetFileInwardDetails(Mar1, Mar31, "BP.FileNo", psCaseType:="1", psDwgSubStatus:="5", piCurrentDesig:="3"))
        ' Filtering on the date the document was received in the corporation, over March 2023,
        ' finds only 203.
        Dim loReceived = Rows(moReports.GetFileInwardDetails(New Date(2023, 3, 1), New Date(2023, 3, 31), "BP.FileNo", menDateBetween:=Reports.enFiterDateType.Document_receive_in_corporation))

        Assert.Equal({"202"}, Col(loUnpaid, "ProposalID"))
        Assert.Equal({"201"}, Col(loCase, "ProposalID"))
        Assert.Equal({"203"}, Col(loReceived, "ProposalID"))
    End Sub

    <Fact>
    Public Sub GetFileReceiveDetails_ListsTheSeniorityInReceiptOrder()
        Reset("vw_senioritylist")
        Const Cols As String = "proposalid, fileno, tempno, docreceivedate, casetype, officername, designationname, currentlocation"
        Insert("vw_senioritylist", Cols, 2, "F2", "T2", New Date(2024, 3, 9), "New", "Om P", "DE", "Ward A")
        Insert("vw_senioritylist", Cols, 1, "F1", "T1", New Date(2024, 3, 2), "New", "Ram K", "JE", "Ward B")
        ' The 2023 row must be dropped by the range.
        Insert("vw_senioritylist", Cols, 3, "F3", "T3", New Date(2023, 3, 2), "New", "Ram K", "JE", "Ward B")

        Dim loRows = Rows(moReports.GetFileReceiveDetails(Mar1, Mar31))

        ' F1, received on 2 March, is listed before F2 on 9 March.
        Assert.Equal({"F1", "F2"}, Col(loRows, "FileNo"))
        Assert.Equal("Ward B", loRows(0)("CurrentLocation"))
    End Sub

    <Fact>
    Public Sub GetConsoleWiseList_CountsTheConsoleFilesInTheRange()
        Reset("vw_consolewisedetail")
        Const Cols As String = "consolename, postid, designid, totalinward, hardcopynotreceived, inprocess, rejected, approved, finalapproved, msgcreatedt"
        Insert("vw_consolewisedetail", Cols, "DE Desk", 123, 3, 2, 1, 1, 0, 0, 0, New Date(2024, 1, 5))
        ' A time of 18:00 on 31 March still counts, so the range includes the whole of the end
        ' day.
        Insert("vw_consolewisedetail", Cols, "DE Desk", 123, 3, 3, 0, 1, 1, 1, 0, New Date(2024, 3, 31, 18, 0, 0))
        Insert("vw_consolewisedetail", Cols, "DE Desk", 123, 3, 9, 9, 9, 9, 9, 9, New Date(2024, 4, 1))
        ' JE Desk's only row is from February, so no JE Desk row is returned at all.
        Insert("vw_consolewisedetail", Cols, "JE Desk", 121, 1, 1, 0, 0, 0, 1, 0, New Date(2024, 2, 1))

        Dim loRows = Rows(moReports.GetConsoleWiseList(Mar1, Mar31))

        Assert.Equal({"DE Desk"}, Col(loRows, "ConsoleName"))
        Assert.Equal(3, CInt(loRows(0)("TotalInward")))
        ' Only the 31 March row falls in the range, so both totals are 3.
        Assert.Equal(3, CInt(loRows(0)("TotalFiles")))
    End Sub

    <Fact>
    Public Sub GetTDRSummary_SumsTheSectorAreasPerLocation()
        Reset("vw_tdrsummary")
        Const Cols As String = "locationname, locationshortname, trarea, sector1, sector2, sector11"
        Insert("vw_tdrsummary", Cols, "Ward B", "WB", 50, 10, Nothing, 0)
        ' Sector values are stored as negative numbers and Nothing; the report is expected to add
        ' them and return their absolute sums, with Nothing counted as zero.
        Insert("vw_tdrsummary", Cols, "Ward A", "WA", 100, -40, 5, 0)
        Insert("vw_tdrsummary", Cols, "Ward A", "WA", 20, -10, Nothing, 7)

        ' No arguments are given, so no date or location filter applies.
        Dim loRows = Rows(moReports.GetTDRSummary())

        Assert.Equal({"WA", "WB"}, Col(loRows, "LocationShortName"))
        ' Ward A's trarea is 100 + 20 = 120.
        Assert.Equal(120D, CDec(loRows(0)("TotalArea")))
        ' Sector1 is -40 + -10 = -50, returned as 50.
        Assert.Equal(50D, CDec(loRows(0)("Sector1")))
        Assert.Equal(5D, CDec(loRows(0)("Sector2")))
        ' Ward B's only sector2 value is Nothing, which is returned as 0.
        Assert.Equal(0D, CDec(loRows(1)("Sector2")))
    End Sub

    Private Sub TdrRows()
        Locations() : ResetProposals()
        Reset("tdr_transactionsummary", "bp_sanctiondetails", "b_firmdetails")
        Proposal(101, 3, Mar1, 3, approval:=New Date(2024, 3, 20))
        ' 102 stays in status 1 and is never approved, so its transactions do not count as
        ' utilisation.
        Proposal(102, 3, Mar1, 1)
        Insert("bp_sanctiondetails", "proposalid, cc_pemit_flag, ccno", 101, 1, "CC-101")
        Insert("b_firmdetails", "firmid, firmname", 51, "Firm A")
        Insert("b_firmdetails", "firmid, firmname", 52, "Firm B")
        Const Cols As String = "proposalid, drcno, trno, trarea, firmid, drctype, applicationtype, isbaseline, trstatus, trtype, trdate"
        ' Column meanings used below: a negative trarea is the area leaving the firm,
        ' applicationtype 2 marks utilisation and 1 marks transfer, and isbaseline 1 marks a
        ' baseline row. In the transfer rows, trtype 1 is the sending side and 2 the receiving
        ' side.
        Insert("tdr_transactionsummary", Cols, 101, "D1", "T1", -250, 51, 1, 2, 0, 3, 1, New Date(2024, 3, 5))
        Insert("tdr_transactionsummary", Cols, 101, "D2", "T2", -100, 51, 2, 1, 0, 3, 1, New Date(2024, 3, 6))
        ' T3 is the receiving half of transfer D2 and supplies Firm B as its recipient.
        Insert("tdr_transactionsummary", Cols, 101, "D2", "T3", 100, 52, 2, 1, 0, 3, 2, New Date(2024, 3, 6))
        ' D3 is a baseline row and is expected to be left out of the transfer listing.
        Insert("tdr_transactionsummary", Cols, 101, "D3", "T4", -80, 51, 2, 1, 1, 3, 1, New Date(2024, 3, 6))
        Insert("tdr_transactionsummary", Cols, 102, "D4", "T5", -90, 51, 1, 2, 0, 3, 1, New Date(2024, 3, 6))
    End Sub

    <Fact>
    Public Sub GetTDRUtilizationSummary_ListsTheUtilisationOfApprovedProposals()
        TdrRows()

        ' The utilisation rows are D1 (proposal 101) and D4 (proposal 102); only D1 belongs to a
        ' proposal approved in March.
        Dim loRow = Rows(moReports.GetTDRUtilizationSummary(Mar1, Mar31, "1", psSectorId:="3")).Single()

        Assert.Equal("D1", loRow("DRCNo"))
        Assert.Equal("B101", loRow("UtilizationNo"))
        Assert.Equal("Firm A", loRow("DeveloperName"))
        ' The stored -250 is reported as a positive area.
        Assert.Equal(250D, CDec(loRow("Area")))
        Assert.Equal("CC-101", loRow("ApprovalNo"))
        ' drctype 1 is expected to read as "Reservation" and 2 as "Road".
        Assert.Equal("Reservation", loRow("DRCTypeName"))
        ' In April the approval date of 101 is outside the range, so nothing is returned.
        Assert.Empty(Rows(moReports.GetTDRUtilizationSummary(New Date(2024, 4, 1), New Date(2024, 4, 30))))
    End Sub

    <Fact>
    Public Sub GetTDRTransectionSummary_ListsTransfersWithTheReceivingFirm()
        TdrRows()

        ' Filtering on D2 returns one row, the sending side T2, paired with its receiving firm.
        Dim loRow = Rows(moReports.GetTDRTransectionSummary(Mar1, Mar31, psDRCNO:="D2")).Single()

        Assert.Equal("T2", loRow("TrNo"))
        Assert.Equal("Firm A", loRow("DeveloperName"))
        Assert.Equal("Firm B", loRow("ToName"))
        Assert.Equal(100D, CDec(loRow("Area")))
        Assert.Equal("Road", loRow("DRCTypeName"))
        ' With no arguments, D2 is still the only transfer listed, because D3 is a baseline row.
        Assert.Equal({"D2"}, Col(Rows(moReports.GetTDRTransectionSummary()), "DRCNo"))
    End Sub

    <Fact>
    Public Sub GetWardWiseRevenueDetails_SumsTheZonesPerMonth()
        Reset("vw_monthlyrevenuezonewise")
        Const Cols As String = "monthyear, monthyearint, east, west, north, south, central, proposaltype, casetype, wardid, verificationdate, sector, ownerpeth"
        Insert("vw_monthlyrevenuezonewise", Cols, "Mar-2024", 202403, 100, 50, 0, 0, 0, "Residential", "New", 3, New Date(2024, 3, 5), 1, "Peth A")
        Insert("vw_monthlyrevenuezonewise", Cols, "Mar-2024", 202403, 20, 0, 5, 0, 0, "Residential", "New", 3, New Date(2024, 3, 9), 1, "Peth A")
        Insert("vw_monthlyrevenuezonewise", Cols, "Feb-2024", 202402, 10, 0, 0, 0, 0, "Residential", "New", 3, New Date(2024, 2, 9), 1, "Peth A")
        ' The Revised row and the ward 7 row each hold 900, so any leak through the case-type or
        ' ward filter would show in the totals.
        Insert("vw_monthlyrevenuezonewise", Cols, "Mar-2024", 202403, 900, 0, 0, 0, 0, "Residential", "Revised", 3, New Date(2024, 3, 9), 1, "Peth A")
        Insert("vw_monthlyrevenuezonewise", Cols, "Mar-2024", 202403, 900, 0, 0, 0, 0, "Residential", "New", 7, New Date(2024, 3, 9), 1, "Peth A")

        ' The arguments are case type, ward, sector, owner peth and proposal type, in that order.
        Dim loRows = Rows(moReports.GetWardWiseRevenueDetails(New Date(2024, 2, 1), Mar31, "New", "3", "1", "Peth A", "Residential"))

        Assert.Equal({"Feb-2024", "Mar-2024"}, Col(loRows, "Monthyear"))
        ' The March East column is 100 + 20 = 120.
        Assert.Equal(120D, CDec(loRows(1)("East")))
        ' The March total adds every zone column: 100 + 50 + 20 + 5 = 175.
        Assert.Equal(175D, CDec(loRows(1)("Total")))
    End Sub

    <Fact>
    Public Sub GetReservationList_SumsTheAcquiredTDRPerReservation()
        Reset("vw_reservationallotment")
        Const Cols As String = "locationname, locationshortname, resno, reservation_area, tdrarea, maarea, crz_details, development_status, locationid, reservation_type"
        Insert("vw_reservationallotment", Cols, "Ward A", "WA", "R1", 1000, 300, 50, "None", "Open", 3, 2)
        Insert("vw_reservationallotment", Cols, "Ward A", "WA", "R1", 1000, 200, 50, "None", "Open", 3, 2)
        Insert("vw_reservationallotment", Cols, "Ward A", "WA", "R2", 500, Nothing, 0, "None", "Open", 3, 2)
        Insert("vw_reservationallotment", Cols, "Ward A", "WA", "R3", 700, 70, 0, "None", "Open", 3, 1)
        Insert("vw_reservationallotment", Cols, "Ward C", "WC", "R4", 800, 80, 0, "None", "Open", 7, 2)

        ' The call filters on location "3" and reservation type "2"; rows are sorted by
        ' reservation number before they are checked.
        Dim loRows = Rows(moReports.GetReservationList("3", "2")).OrderBy(Function(r) r("ResNo")).ToArray()

        Assert.Equal({"R1", "R2"}, Col(loRows, "ResNo"))
        ' R1 adds 300 + 200 = 500 of TDR area; R2's only value is Nothing and is returned as 0.
        Assert.Equal({"500", "0"}, Col(loRows, "AcquireTDRArea"))
        ' Both R1 rows carry maarea 50, and the result is 50, not 100, so the MA area is not
        ' summed across rows.
        Assert.Equal(50D, CDec(loRows(0)("VPArea")))
    End Sub

    <Fact>
    Public Sub APBASSummaryProcedure_CountsTheZoneProposalsByStatus()
        Locations() : ResetProposals()
        Proposal(101, 3, New Date(2024, 3, 5), 1)
        Proposal(102, 3, New Date(2024, 3, 31), 3)
        ' The statuses 1, 3 and 2 map to in process, approved and rejected in the expected counts.
        Proposal(103, 4, New Date(2024, 3, 6), 2)
        Proposal(104, 7, New Date(2024, 3, 6), 1)
        ' 104 is in West and 105 was received in April, so only 101, 102 and 103 count for zone 1
        ' in March.
        Proposal(105, 4, New Date(2024, 4, 6), 1)

        Dim loRow = Rows(moReports.APBASSummaryProcedure(1, Mar1, Mar31)).Single()
        ' With isDateApplicable False, April's 105 joins the count, giving 4.
        Dim loAll = Rows(moReports.APBASSummaryProcedure(1, isDateApplicable:=False)).Single()

        Assert.Equal("East", loRow("LocationName"))
        ' Totals: 3 inward, with one file each in process, rejected and approved.
        Assert.Equal({3, 1, 1, 1}, {"TotalInward", "InProcess", "Rejected", "Approved"}.Select(Function(c) CInt(loRow(c))).ToArray())
        Assert.Equal(4, CInt(loAll("TotalInward")))
    End Sub

    <Fact>
    Public Sub GetDivisionWisePendency_SumsTheRolesPerWardWithinThePlotArea()
        Reset("vw_pendingproposals")
        ' plotarea is filtered by the last two arguments of the call.
        Const Cols As String = "division, ward, inwardclerk, munisurveyor, je, ae, dyce, atp, dycp, adtp, dmc, comm, proposaltype, casetype, wardid, inwarddate, areacode, plotarea"
        Insert("vw_pendingproposals", Cols, "Div 2", "Ward A", 1, 0, 2, 0, 0, 0, 0, 0, 0, 1, "Residential", 1, 2, New Date(2024, 3, 5), 3, 150)
        Insert("vw_pendingproposals", Cols, "Div 2", "Ward A", 0, 1, 1, 0, 0, 0, 0, 0, 0, 0, "Residential", 1, 2, New Date(2024, 3, 6), 3, 500)
        ' Plot area 600 is above the 100 to 500 range, so this row is dropped.
        Insert("vw_pendingproposals", Cols, "Div 2", "Ward A", 9, 9, 9, 9, 9, 9, 9, 9, 9, 9, "Residential", 1, 2, New Date(2024, 3, 6), 3, 600)
        ' This row is case type 2, and the call asks for case type "1".
        Insert("vw_pendingproposals", Cols, "Div 2", "Ward A", 9, 9, 9, 9, 9, 9, 9, 9, 9, 9, "Residential", 2, 2, New Date(2024, 3, 6), 3, 200)
        Insert("vw_pendingproposals", Cols, "Div 2", "Ward B", 9, 9, 9, 9, 9, 9, 9, 9, 9, 9, "Residential", 1, 2, New Date(2024, 4, 6), 4, 200)

        ' The arguments are case type, ward id, area code and proposal type, then the plot area
        ' bounds; the row with area 500 is kept, so the upper bound is inclusive.
        Dim loRow = Rows(moReports.GetDivisionWisePendency(Mar1, Mar31, "1", "2", "3", "Residential", 100, 500)).Single()

        Assert.Equal("Ward A", loRow("Ward"))
        Assert.Equal(3, CInt(loRow("JE")))
        ' The first row's roles add up to 1 + 2 + 1 = 4 and the second's to 1 + 1 = 2, giving 6;
        ' JE is 2 + 1 = 3.
        Assert.Equal(6, CInt(loRow("Total")))
    End Sub

End Class
