''' <summary>
''' Exercises the Reports class against seeded tables and views and checks the DataTables and
''' DataSets its report methods return. Each test first prepares its tables with Reset and Insert,
''' either directly or through SeedProposals, SeedChallans, SeedDcrCell or SeedGenSummary. It then
''' calls one report with named filter arguments and reads the result through Rows and Col. Every
''' expected count, sum and order is worked out by hand from the seeded rows, so changing a seed
''' value or date changes the assertions that depend on it. Dates are built in 2024 through D unless
''' a test constructs another year explicitly.
''' </summary>
Public Class Reports21To27Tests

    ''' <summary>
    ''' xUnit creates a new test-class instance for each Fact, so each test gets its own Reports
    ''' object. What carries over between tests is the database, which is why each test passes its
    ''' tables to Reset before inserting.
    ''' </summary>
    Private ReadOnly moReports As New Reports

    ''' <summary>
    ''' Fixes the year to 2024, so D(3, 5) is 5 March 2024. The month and day must form a valid date
    ''' or the Date constructor throws ArgumentOutOfRangeException.
    ''' </summary>
    Private Shared Function D(ByVal piMonth As Integer, ByVal piDay As Integer) As Date
        Return New Date(2024, piMonth, piDay)
    End Function

    ' Proposals at their latest flow target (person 21, a JE), with status, drawing, sanction and bill rows:
    ' 1 in process in zone 1 on plot 70 of colony 7, 2 approved on an "other" plot in zone 2,
    ' 3 in process but inwarded in 2023.
    Private Sub SeedProposals()
        ' record$holiday is reset but given no rows, so the reports read an empty holiday table
        ' while these proposal tests run.
        Reset("bppmc_templateproposals", "message", "message_flow_target", "message$document", "person", "designation",
              "bp_proposal_annexurea1", "bp_proposal_status", "bp_proposal_annexurea2", "bppmc_prevsanctiondata",
              "bppmc_sanctionbuildingflr", "record$location", "bp_colony_plots", "bp_colonymaster", "record$holiday")
        ' Designation 4 is the one named JE. Every seeded message carries it as
        ' currentdesignationid, which the designation-list filter in the approved-files test
        ' relies on.
        Insert("designation", "designationid, designationname", 4, "JE")
        Insert("person", "personid, name, postid, designid, deptid", 21, "Amit", 31, 4, 1)
        ' Person 22 holds post 32 and is only the first flow target of each message. Flow 2 to
        ' person 21 supersedes it, so "Old" must never appear as OfficerName.
        Insert("person", "personid, name, postid, designid, deptid", 22, "Old", 32, 4, 1)
        Insert("record$location", "locationid, locationname, locationshortname", 1, "North", "N")
        Insert("record$location", "locationid, locationname, locationshortname", 2, "South", "S")
        ' Every proposal uses wardid 11, so the expected Ward is "Ward A", while areacode 1 or 2
        ' picks "North" or "South" as Zone.
        Insert("record$location", "locationid, locationname, locationshortname", 11, "Ward A", "WA")
        Insert("bp_colonymaster", "colonyid, colonyname", 7, "Green Park")
        ' Proposals 1 and 3 carry gutno "70", which resolves to plot "P-70" of colony "Green
        ' Park". Proposal 2 carries "other", so the expected PlotNo for it is built from plotno
        ' instead: "Other - 12A".
        Insert("bp_colony_plots", "plotid, colonyid, plotname", 70, 7, "P-70")
        ' Proposal 1 (in process, zone 1, bill 9) and proposal 2 (status 3, zone 2, bill 8) fall
        ' in March 2024. Proposal 3 copies proposal 1 but was inwarded in 2023, so March windows
        ' drop it and only open-ended date ranges see it.
        For Each loP In {New With {.Id = 1, .Inward = D(3, 5), .Status = 1, .Zone = 1, .Gut = "70", .Bill = 9},
                         New With {.Id = 2, .Inward = D(3, 10), .Status = 3, .Zone = 2, .Gut = "other", .Bill = 8},
                         New With {.Id = 3, .Inward = New Date(2023, 3, 5), .Status = 1, .Zone = 1, .Gut = "70", .Bill = 9}}
            ' docid 100 + Id links the proposal to its message, flow targets and message$document
            ' row. Proposal 1 therefore maps to 101, which is the docid the approved-files test
            ' updates.
            Dim liDoc As Integer = 100 + loP.Id
            ' bcpno is "B" plus Id, the key most assertions read back. casesubtype 1 is expected
            ' to surface as SanctionedType "30 Days", and plotarea 500 is the expected PlotArea of
            ' the approved file.
            Insert("bppmc_templateproposals", "proposalid, docid, wardid, areacode, bcpno, tempno, inwarddate, casetrack, gutno, plotno, sector, casetype, proposaltype, plotarea, proposalstatus, casesubtype, reservationid, ownerfname, architectid",
                   loP.Id, liDoc, 11, loP.Zone, "B" & loP.Id, "T" & loP.Id, loP.Inward, "RT", loP.Gut, "12A", 7, "1", "1", 500D, loP.Status, 1, 0, "Owner" & loP.Id, 5)
            ' Message state mirrors the proposal status, and startdate equals the inward date.
            ' billno is what the bill filters of the BU and transaction reports compare against: 9
            ' for proposals 1 and 3, 8 for proposal 2.
            Insert("message", "msgid, msgtypid, msgsubtypid, msgcreatedt, state, currentdesignationid, startdate, billno, transactionarea, billstatus",
                   liDoc, 3, 0, loP.Inward, loP.Status, 4, loP.Inward, loP.Bill, 120D, 1)
            Insert("message_flow_target", "msgid, flowid, targetid, targetpostid, sentdate", liDoc, 1, 22, 32, loP.Inward)
            ' The second target is sent one day after the first, so flow 2 (person 21, "Amit") is
            ' the latest target. The tests expect OfficerName "Amit" and FlowID 2 from it.
            Insert("message_flow_target", "msgid, flowid, targetid, targetpostid, sentdate", liDoc, 2, 21, 31, loP.Inward.AddDays(1))
            ' ischeckedout starts at 1 for each document. The approved-files test flips document
            ' 101 to 0 to change what the PreFormat "1" call returns.
            Insert("message$document", "docid, remarks, ischeckedout", liDoc, "Doc " & loP.Id, 1)
            ' subdivisionlayoutdate is inward + 20 days: 25 March for proposal 1, 30 March for
            ' proposal 2 and 25 March 2023 for proposal 3. These dates decide the document-receive
            ' date-type filter in the sort test.
            Insert("bp_proposal_annexurea1", "proposalid, subdivisionlayoutdate", loP.Id, loP.Inward.AddDays(20))
            ' docreceivedate is inward + 2 days: 7 March for proposal 1, 12 March for proposal 2.
            ' These are the single days the DocReceiveDate and BPS.DocReceiveDate filters select
            ' on.
            Insert("bp_proposal_status", "proposalid, dwgsubstatus, dwgremark, docreceivedate, docsubstatus, sitesubstatus", loP.Id, 2, "fine", loP.Inward.AddDays(2), 1, 0)
            Insert("bp_proposal_annexurea2", "proposalid, proposalfloorarea", loP.Id, 300D)
            ' The distinct values let each expected column be traced to one source. 250 is
            ' expected as SancArea and SancAreaApproved, 260 as SancArea1, 480 as
            ' GrossPlotAreaMini, 40 as ExistingFloorArea and 1.5 as ConsumedFSI.
            Insert("bppmc_prevsanctiondata", "prevsanctionid, proposalid, totalbuilduparea, proposedfloorarea, grossplotareamini, existingfloorarea, consumedfsi, openparking", 500 + loP.Id, loP.Id, 250D, 260D, 480D, 40D, 1.5D, 3D)
            ' Joined to the sanction row through prevsanctionid 500 + Id, with a slab total of
            ' zero for each proposal.
            Insert("bppmc_sanctionbuildingflr", "prevsanctionid, totalslab", 500 + loP.Id, 0D)
        Next
    End Sub

    <Fact>
    Public Sub GetInwardDetailIMC_ListsInProcessFilesAtTheirLatestTarget()
        SeedProposals()

        ' From 1 to 31 March only B1 and B2 qualify, since B3 is from 2023. B2, with status 3, is
        ' also absent from the default-argument call in the sort test, so only the in-process B1
        ' is expected even with zones "1,2".
        Dim loRows = Rows(moReports.GetInwardDetailIMC(pdtFromDate:=D(3, 1), pdtToDate:=D(3, 31), psSortOnColumn:="BCPNO", psZone:="1,2", psOffType:="1"))

        ' Single fails the test if the report returns zero rows or more than one.
        Dim loRow = loRows.Single()
        Assert.Equal("B1", loRow("BCPNO"))
        Assert.Equal("Amit", loRow("OfficerName"))
        ' FlowID 2 shows the row is taken from the latest flow target, not the first one that went
        ' to person 22.
        Assert.Equal(2, CInt(loRow("FlowID")))
        Assert.Equal("North", loRow("Zone"))
        Assert.Equal("Ward A", loRow("Ward"))
        Assert.Equal("P-70", loRow("PlotNo"))
        Assert.Equal("Green Park", loRow("ColonyName"))
        Assert.Equal("In Process", loRow("Status"))
        Assert.Equal("30 Days", loRow("SanctionedType"))
    End Sub

    <Fact>
    Public Sub GetFileScrDetailInward_AddsSanctionedAreas()
        SeedProposals()

        ' With psOffType "0" both March files come back whatever their status, sorted on BCPNo:
        ' B1, then B2. B3 is excluded by its 2023 inward date.
        Dim loRows = Rows(moReports.GetFileScrDetailInward(pdtFromDate:=D(3, 1), pdtToDate:=D(3, 31), psSortOnColumn:="BCPNo", psOffType:="0"))

        Assert.Equal({"B1", "B2"}, Col(loRows, "BCPNo"))
        ' loRows(1) is B2, the proposal seeded with gutno "other" and plotno "12A".
        Assert.Equal("Other - 12A", loRows(1)("PlotNo"))
        Assert.Equal("Approved", loRows(1)("Status"))
        ' SancArea1 takes proposedfloorarea (260), while SancArea and SancAreaApproved both take
        ' totalbuilduparea (250).
        Assert.Equal(260D, CDec(loRows(0)("SancArea1")))
        Assert.Equal(250D, CDec(loRows(0)("SancArea")))
        Assert.Equal(250D, CDec(loRows(0)("SancAreaApproved")))
        Assert.Equal(0D, CDec(loRows(0)("BuiltAreaApproved")))
    End Sub

    <Fact>
    Public Sub GetFileScrDetailInwardBU_FiltersOnTheBill()
        SeedProposals()

        ' Only proposal 2 has billno 8, so miBillNo 8 narrows the March files to B2.
        Dim loRows = Rows(moReports.GetFileScrDetailInwardBU(pdtFromDate:=D(3, 1), pdtToDate:=D(3, 31), psSortOnColumn:="BCPNo", psOffType:="0", miBillNo:=8))

        Dim loRow = loRows.Single()
        Assert.Equal("B2", loRow("BCPNo"))
        Assert.Equal(8, CInt(loRow("BillNo")))
        ' 480 is the grossplotareamini seeded in B2's earlier-sanction row.
        Assert.Equal(480D, CDec(loRow("GrossPlotAreaMini")))
        Assert.Equal(250D, CDec(loRow("SancAreaApproved")))
    End Sub

    <Fact>
    Public Sub GetTransactionFileDetail_ReturnsBilledFilesWithFsi()
        SeedProposals()

        ' Bill 9 and zone 1 fit both proposal 1 and proposal 3. Proposal 3's 2023 inward date
        ' leaves B1 as the single row.
        Dim loRows = Rows(moReports.GetTransactionFileDetail(pdtFromDate:=D(3, 1), pdtToDate:=D(3, 31), psSortOnColumn:="BCPNo", psOffType:="0", miBillNo:=9, psZone:="1"))

        Dim loRow = loRows.Single()
        Assert.Equal("B1", loRow("BCPNo"))
        Assert.Equal(1.5D, CDec(loRow("ConsumedFSI")))
        Assert.Equal(40D, CDec(loRow("ExistingFloorArea")))
        ' The officer comes from the latest flow target, as in the IMC inward report.
        Assert.Equal("Amit", loRow("OfficerName"))
    End Sub

    <Fact>
    Public Sub GetFileApprovedDetail_ReturnsApprovedFiles()
        SeedProposals()

        ' psPropStatus "3" keeps only proposal 2, the one seeded with status 3.
        Dim loRows = Rows(moReports.GetFileApprovedDetail(pdtFromDate:=D(3, 1), pdtToDate:=D(3, 31), psSortOnColumn:="BCPNo", psOffType:="0", psPropStatus:="3"))

        Dim loRow = loRows.Single()
        Assert.Equal("B2", loRow("BCPNo"))
        Assert.Equal(500D, CDec(loRow("PlotArea")))
        Assert.Equal(250D, CDec(loRow("SancArea")))
        ' B2 has areacode 2, which record$location names "South".
        Assert.Equal("South", loRow("Zone"))
        ' Document 101 belongs to proposal 1. Clearing its ischeckedout flag changes only B1's
        ' data for the two calls that follow.
        Execute("UPDATE dbo.message$document SET ischeckedout = 0 WHERE docid = 101")
        ' Neither this call nor the next passes pdtToDate, so the window runs open-ended from 1
        ' March. B3 (2023) stays out, and the expected result is just B2, whose document still has
        ' ischeckedout 1.
        Assert.Equal({"B2"}, Col(Rows(moReports.GetFileApprovedDetail(pdtFromDate:=D(3, 1), psOffType:="0", PreFormat:="1")), "BCPNo"))
        ' Both March messages carry currentdesignationid 4, which is in the list "4, 6" (written
        ' with a space after the comma), so both files are expected.
        Assert.Equal({"B1", "B2"}, Col(Rows(moReports.GetFileApprovedDetail(pdtFromDate:=D(3, 1), psOffType:="0", piCurrentDesig:="4, 6")), "BCPNo"))
    End Sub

    <Fact>
    Public Sub DetailReports_SortByDefaultAndFilterOnTheChosenDate()
        SeedProposals()

        ' The default sort column is one of the selected ones (inward date).
        Assert.Equal({"B3", "B1", "B2"}, Col(Rows(moReports.GetFileScrDetailInward(pdtFromDate:=#1/1/1900#, psOffType:="0")), "BCPNo"))
        ' From 1900 with no end date every inward date qualifies, so the default inward-date order
        ' puts B3 (March 2023) first. The IMC report again omits approved B2.
        Assert.Equal({"B3", "B1"}, Col(Rows(moReports.GetInwardDetailIMC(pdtFromDate:=#1/1/1900#)), "BCPNO"))
        ' Without psPropStatus both March files are expected, unlike the status-3 call in the
        ' approved-files test.
        Assert.Equal({"B1", "B2"}, Col(Rows(moReports.GetFileApprovedDetail(pdtFromDate:=D(3, 1), psOffType:="0")), "BCPNo"))
        ' Without a zone filter, bill 8 matches only proposal 2.
        Assert.Equal({"B2"}, Col(Rows(moReports.GetTransactionFileDetail(pdtFromDate:=D(3, 1), psOffType:="0", miBillNo:=8)), "BCPNo"))
        ' Bill 9 matches proposals 1 and 3, and the 1 March start removes 2023's B3.
        Assert.Equal({"B1"}, Col(Rows(moReports.GetFileScrDetailInwardBU(pdtFromDate:=D(3, 1), psOffType:="0", miBillNo:=9)), "BCPNo"))
        ' Document receive date: 20 days after inward for the layout date, 2 for the receive date.
        Assert.Equal({"B1"}, Col(Rows(moReports.GetInwardDetailIMC(pdtFromDate:=D(3, 24), pdtToDate:=D(3, 26), psOffType:="0", menDateBetween:=Reports.enFiterDateType.Document_receive_in_corporation)), "BCPNO"))
        ' Adding the DocReceiveDate filter moves the test to docreceivedate: proposal 2's 10 March
        ' + 2 = 12 March is the only match for a one-day window on the 12th.
        Assert.Equal({"B2"}, Col(Rows(moReports.GetInwardDetailIMC(pdtFromDate:=D(3, 12), pdtToDate:=D(3, 12), psOffType:="0", menDateBetween:=Reports.enFiterDateType.Document_receive_in_corporation, menFilterBy:=Reports.enFiterType.DocReceiveDate)), "BCPNO"))
        ' Here the date column is named directly through psDateFilterField. Proposal 1's 5 March +
        ' 2 = 7 March is the only match.
        Assert.Equal({"B1"}, Col(Rows(moReports.GetFileScrDetailInward(pdtFromDate:=D(3, 7), pdtToDate:=D(3, 7), psOffType:="0", psDateFilterField:="BPS.DocReceiveDate")), "BCPNo"))
        ' Sanctioned type 1 (5 days) out of time: both March files started long ago.
        Assert.Equal({"B1", "B2"}, Col(Rows(moReports.GetInwardDetailIMC(pdtFromDate:=D(3, 1), pdtToDate:=D(3, 31), psSortOnColumn:="BCPNO", psOffType:="0", psSactionedType:="1", psSancTypeForInOut:="2")), "BCPNO"))
        ' Switching psSancTypeForInOut to "1" with the same five-day type gives no rows. The two
        ' March files therefore count only on the "2" side.
        Assert.Empty(Rows(moReports.GetInwardDetailIMC(pdtFromDate:=D(3, 1), pdtToDate:=D(3, 31), psOffType:="0", psSactionedType:="1", psSancTypeForInOut:="1")))
    End Sub

    ' Budget heads 1 (fee) and 2 (charges) with 3, a child of 2; paid challans 1 and 2 in March, 3 unpaid.
    Private Sub SeedChallans()
        ' bppmc_templateproposals is reset again and given only areacode and casetype. These are
        ' the columns the zone and case-type filters of the fee reports read.
        Reset("bptmc_challanbudgetdetails", "bptmc_budgetmaster", "bptmc_templatechallan", "bppmc_templateproposals")
        Insert("bptmc_budgetmaster", "id, description, parentid", 1, "Development Fee", 0)
        Insert("bptmc_budgetmaster", "id, description, parentid", 2, "Scrutiny Charges", 0)
        Insert("bptmc_budgetmaster", "id, description, parentid", 3, "Scrutiny Sub Fee", 2)
        ' Proposal 1 is zone 1 and case type "1", and proposal 2 is zone 2 and case type "2".
        ' Challans reach these values through proposalid.
        Insert("bppmc_templateproposals", "proposalid, areacode, casetype", 1, 1, "1")
        Insert("bppmc_templateproposals", "proposalid, areacode, casetype", 2, 2, "2")
        ' Challan 1 (paid, January) and challan 2 (paid, February) are the only ones with
        ' challanstatus 1. Challan 3 is unpaid, so its 999 should only show up when no status
        ' filter is given.
        Insert("bptmc_templatechallan", "challanid, proposalid, challanstatus, challantype, paymentmode, verificationdate", 1, 1, 1, 1, 0, D(1, 5))
        Insert("bptmc_templatechallan", "challanid, proposalid, challanstatus, challantype, paymentmode, verificationdate", 2, 2, 1, 1, 0, D(2, 6))
        Insert("bptmc_templatechallan", "challanid, proposalid, challanstatus, challantype, paymentmode, verificationdate", 3, 1, 0, 1, 0, D(1, 7))
        Insert("bptmc_challanbudgetdetails", "challanid, budgetid, amount, area", 1, 1, 100D, 10D)
        Insert("bptmc_challanbudgetdetails", "challanid, budgetid, amount, area", 2, 1, 30D, 3D)
        ' Challan 2 splits into 30 on head 1 and 50 on head 3, the child of head 2. This split is
        ' what separates the per-head and grouped-under-parent results.
        Insert("bptmc_challanbudgetdetails", "challanid, budgetid, amount, area", 2, 3, 50D, 5D)
        Insert("bptmc_challanbudgetdetails", "challanid, budgetid, amount, area", 3, 1, 999D, 1D)
    End Sub

    <Fact>
    Public Sub GetHeadWiseFeeCollection_SumsPaidChallansPerHead()
        SeedChallans()

        ' Paid challans from 1 January to 1 March give head 1 two records: 100 + 30 = 130 amount
        ' and 10 + 3 = 13 area. Head 3 gets 50. Head 2 has no detail rows of its own, so it is not
        ' expected to appear.
        Dim loRows = Rows(moReports.GetHeadWiseFeeCollection(pdtFromDate:=D(1, 1), pdtToDate:=D(3, 1), ChallanStatus:=Reports.ChallanPaymentStatus.PAID))

        Assert.Equal({"Development Fee", "Scrutiny Sub Fee"}, Col(loRows, "Description"))
        Assert.Equal(2, CInt(loRows(0)("NoOfRec")))
        Assert.Equal(130D, CDec(loRows(0)("TotAmount")))
        Assert.Equal(13D, CDec(loRows(0)("ChallanArea")))
        Assert.Equal(50D, CDec(loRows(1)("TotAmount")))
    End Sub

    <Fact>
    Public Sub GetHeadWiseFeeCollection_GroupsUnderParentsAndFilters()
        SeedChallans()

        ' WithoutChild folds head 3's 50 into its parent, so the second row is "Scrutiny Charges"
        ' rather than "Scrutiny Sub Fee".
        Dim loRows = Rows(moReports.GetHeadWiseFeeCollection(pdtFromDate:=D(1, 1), pdtToDate:=D(3, 1), ChallanStatus:=Reports.ChallanPaymentStatus.PAID, menBudgetHeadType:=Reports.BudgetHeadType.WithoutChild))
        Assert.Equal({"Development Fee", "Scrutiny Charges"}, Col(loRows, "Description"))
        Assert.Equal(50D, CDec(loRows(1)("TotAmount")))

        ' No end date: every date; all statuses; one zone; one budget head.
        Assert.Equal(1129D, CDec(Rows(moReports.GetHeadWiseFeeCollection(msBudgetID:="1")).Single()("TotAmount")))
        ' Zone 1 limits the challans to proposal 1's. Of those, only challan 1 is paid, giving
        ' 100.
        Assert.Equal(100D, CDec(Rows(moReports.GetHeadWiseFeeCollection(psZoneId:="1", ChallanStatus:=Reports.ChallanPaymentStatus.PAID)).Single()("TotAmount")))
        ' Budget head 2 has no direct rows, yet WithoutChild is expected to report its child's 50.
        Assert.Equal(50D, CDec(Rows(moReports.GetHeadWiseFeeCollection(msBudgetID:="2", menBudgetHeadType:=Reports.BudgetHeadType.WithoutChild)).Single()("TotAmount")))
    End Sub

    <Fact>
    Public Sub GetFileStatus_CountsPendingFilesPerZone()
        Reset("vw_filestatus", "record$location")
        Insert("record$location", "locationid, locationname", 1, "North")
        Insert("record$location", "locationid, locationname", 2, "East")
        Insert("record$location", "locationid, locationname", 11, "Ward A")
        Dim lsCols As String = "totalinward, dwgscrutinypending, documentpending, documentverifiedpending, sitevisitpending, drawingverifiedpending, areacode, wardid, casetype, proposaltype, casesubtype, inwarddate"
        ' Columns follow lsCols in order. Rows 1 and 2 are zone 1 in March; row 3 is zone 2, case
        ' type 1; row 4 is zone 2, case type 2; row 5 is zone 1 in April.
        Insert("vw_filestatus", lsCols, 1, 1, 0, 0, 1, 0, 1, 11, 1, 1, 0, D(3, 5))
        Insert("vw_filestatus", lsCols, 1, 0, 1, 0, 1, 0, 1, 11, 1, 1, 0, D(3, 6))
        Insert("vw_filestatus", lsCols, 1, 1, 0, 0, 0, 0, 2, 11, 1, 1, 0, D(3, 7))
        Insert("vw_filestatus", lsCols, 1, 1, 0, 0, 0, 0, 2, 11, 2, 1, 0, D(3, 7))
        Insert("vw_filestatus", lsCols, 1, 1, 0, 0, 0, 0, 1, 11, 1, 1, 0, D(4, 7))

        ' March and case type "1" keep rows 1–3: one inward for East (zone 2) and two for North.
        ' North's pending counts are 1 + 0 = 1 for drawing scrutiny and 1 + 1 = 2 for site visit.
        Dim loRows = Rows(moReports.GetFileStatus(pdtFromDate:=D(3, 1), pdtToDate:=D(3, 31), psCaseType:="1"))

        ' The rows are expected ordered by zone name, East before North.
        Assert.Equal({"East", "North"}, Col(loRows, "ZoneName"))
        Assert.Equal(1, CInt(loRows(0)("TotalInward")))
        Assert.Equal(2, CInt(loRows(1)("TotalInward")))
        Assert.Equal(1, CInt(loRows(1)("DwgScrutinyPending")))
        Assert.Equal(2, CInt(loRows(1)("SiteVisitPending")))
    End Sub

    ''' <summary>
    ''' These 23 columns match, position for position, the values of each vw_dcrcell Insert in
    ''' SeedDcrCell. A value added or removed here must be added or removed in every seeded row too.
    ''' </summary>
    Private Const DcrCols As String = "totalinward, dwgnotattach, convesionpending, scrutinypending, dwgnotinformat, scrutinydone, dwgverified, failedinrules, verifiedbyofficer, scrutinynotdone, printingdone, conversionnotdone, printingverify, areacode, wardid, preformat, dwgsubstatus, casetype, proposaltype, casesubtype, reservationid, startdate, inwarddate"

    Private Sub SeedDcrCell()
        Reset("vw_dcrcell", "record$location", "record$holiday")
        Insert("record$location", "locationid, locationname, locationshortname", 1, "North", "N")
        Insert("record$location", "locationid, locationname, locationshortname", 2, "East", "E")
        Insert("record$location", "locationid, locationname, locationshortname", 11, "Ward A", "WA")
        ' The rows are: North 2 March (pre-formatted); North 5 March (not pre-formatted, failed in
        ' rules, drawing sub-status 3); East 28 February; North 20 March; and North 2 April with
        ' case type 2.
        Insert("vw_dcrcell", DcrCols, 1, 0, 1, 1, 0, 0, 0, 0, 0, 0, 1, 0, 0, 1, 11, 1, 2, 1, 1, 0, 0, D(3, 2), D(3, 2))
        Insert("vw_dcrcell", DcrCols, 1, 0, 0, 0, 1, 1, 0, 1, 0, 0, 0, 0, 0, 1, 11, 0, 3, 1, 1, 0, 0, D(3, 5), D(3, 5))
        Insert("vw_dcrcell", DcrCols, 1, 1, 0, 0, 0, 0, 0, 0, 0, 1, 0, 1, 0, 2, 11, 1, 2, 1, 1, 0, 0, D(2, 28), D(2, 28))
        Insert("vw_dcrcell", DcrCols, 1, 0, 0, 1, 0, 0, 0, 0, 0, 0, 0, 0, 0, 1, 11, 1, 2, 1, 1, 0, 0, D(3, 20), D(3, 20))
        Insert("vw_dcrcell", DcrCols, 1, 0, 0, 1, 0, 0, 0, 0, 0, 0, 0, 0, 0, 1, 11, 1, 2, 2, 1, 0, 0, D(4, 2), D(4, 2))
    End Sub

    <Fact>
    Public Sub GetDCRStatus_CountsDcrCellStatusPerZone()
        SeedDcrCell()

        ' February–March with case type 1 keeps the first four rows. North counts 3 inward, with
        ' scrutiny pending 1 + 1 = 2 from 2 and 20 March. East's one file has a drawing not
        ' attached.
        Dim loRows = Rows(moReports.GetDCRStatus(pdtFromDate:=D(2, 1), pdtToDate:=D(3, 31), psCaseType:="1"))

        ' The order is by LocationShortName, "E" then "N".
        Assert.Equal({"E", "N"}, Col(loRows, "LocationShortName"))
        Assert.Equal(3, CInt(loRows(1)("TotalInward")))
        Assert.Equal(2, CInt(loRows(1)("ScrutinyPending")))
        Assert.Equal(1, CInt(loRows(0)("DwgNotAttach")))
        Assert.Equal("North", loRows(1)("ZoneName"))

        ' Zone list, pre-format and drawing sub-status filters.
        Assert.Equal(2, CInt(Rows(moReports.GetDCRStatus(pdtFromDate:=D(2, 1), pdtToDate:=D(3, 31), piZone:="1", psPreFormat:="1", DCRCellStatus:="2,4")).Single()("TotalInward")))
    End Sub

    <Fact>
    Public Sub GetDCRStatusWithDate_CountsPerDayLatestFirst()
        SeedDcrCell()

        Dim loRows = Rows(moReports.GetDCRStatusWithDate(pdtFromDate:=D(2, 1), pdtToDate:=D(3, 31)))

        ' One row per inward day in dd/MM/yyyy form, newest first. The 2 April row is outside the
        ' range.
        Assert.Equal({"20/03/2024", "05/03/2024", "02/03/2024", "28/02/2024"}, Col(loRows, "FileDate"))
        ' loRows(1) is 5 March, the only seeded row that failed in rules.
        Assert.Equal(1, CInt(loRows(1)("FailedInRules")))
        ' piZone 2 keeps only East's 28 February file.
        Assert.Equal({"28/02/2024"}, Col(Rows(moReports.GetDCRStatusWithDate(pdtFromDate:=D(2, 1), pdtToDate:=D(3, 31), piZone:=2)), "FileDate"))
    End Sub

    ''' <summary>
    ''' Thirteen columns in the order the summary-view Inserts supply them. Both auto-rejection
    ''' views share the same shape.
    ''' </summary>
    Private Const SummCols As String = "totrec, passinrules, sancareapassinrules, failedinrules, scrpending, scrntdn, approved, sancareaapproved, casesubtype, areacode, inwarddate, subdivisionlayoutdate, docreceivedate"

    <Fact>
    Public Sub GetFileScrutinyStatus_ReturnsTotalsBeforeAndAfterAutoRejection()
        Reset("vwsancsummbeforeautorej", "vwsancsummafterautorej")
        For Each lsView In {"vwsancsummbeforeautorej", "vwsancsummafterautorej"}
            ' The same three rows go into both views: zone 1 on 2 March (passed, sanctioned 100,
            ' approved 90), zone 2 on 3 March (failed) and zone 1 in May (scrutiny pending). Each
            ' has its own layout and document-receive dates.
            Insert(lsView, SummCols, 1, 1, 100D, 0, 0, 0, 1, 90D, 1, 1, D(3, 2), D(3, 20), D(4, 1))
            Insert(lsView, SummCols, 1, 0, 0D, 1, 0, 0, 0, 0D, 1, 2, D(3, 3), D(3, 21), D(4, 2))
            Insert(lsView, SummCols, 1, 0, 0D, 0, 1, 0, 0, 0D, 1, 1, D(5, 3), D(5, 21), D(5, 2))
        Next
        ' This extra passed row exists only in the after view. It is what makes Tbl2's totals
        ' differ from Tbl1's.
        Insert("vwsancsummafterautorej", SummCols, 1, 1, 40D, 0, 0, 0, 0, 0D, 1, 1, D(3, 9), D(3, 9), D(3, 9))

        Dim loData = moReports.GetFileScrutinyStatus(pdtFromDate:=D(3, 1), pdtToDate:=D(3, 31), CaseSubType:="1")

        ' Tbl1 is expected to hold the before-auto-rejection totals and Tbl2 the after totals, in
        ' that order.
        Assert.Equal({"Tbl1", "Tbl2"}, loData.Tables.Cast(Of DataTable)().Select(Function(t) t.TableName).ToArray())
        Dim loBefore = loData.Tables("Tbl1").Rows(0), loAfter = loData.Tables("Tbl2").Rows(0)
        ' Before: the two March rows give TotRec 2, with only the 2 March row contributing its 100
        ' and 90. PlotAreaRejected is 0 because no seeded column feeds it.
        Assert.Equal(2, CInt(loBefore("TotRec")))
        Assert.Equal(100D, CDec(loBefore("SancAreaPassInRules")))
        Assert.Equal(90D, CDec(loBefore("SancAreaApproved")))
        Assert.Equal(0D, CDec(loBefore("PlotAreaRejected")))
        ' After: the extra 9 March row adds one record and 40 of area, giving 3 and 100 + 40 =
        ' 140.
        Assert.Equal(3, CInt(loAfter("TotRec")))
        Assert.Equal(140D, CDec(loAfter("SancAreaPassInRules")))

        ' Zone list; document receive date.
        Assert.Equal(1, CInt(moReports.GetFileScrutinyStatus(pdtFromDate:=D(3, 1), pdtToDate:=D(3, 31), AreaCode:="2").Tables(0).Rows(0)("FailedInRules")))
        ' Filtering on docreceivedate in April matches 1 and 2 April, giving TotRec 2. The May row
        ' and the extra after-view row (9 March) fall outside.
        Assert.Equal(2, CInt(moReports.GetFileScrutinyStatus(pdtFromDate:=D(4, 1), pdtToDate:=D(4, 30), menDateBetween:=Reports.enFiterDateType.Document_receive_in_corporation, menFilterBy:=Reports.enFiterType.DocReceiveDate).Tables(0).Rows(0)("TotRec")))
    End Sub

    ' The columns of the scrutinized-area views (vwArea… and vwAreaBU…) that the area reports read.
    Private Const PassCols As String = "totrec, passinrules, sancareapassinrules, builtareapassinrules, plotareapassinrules, totalslabpassinrule, casesubtype, areacode, inwarddate"
    ''' <summary>
    ''' Compared with PassCols, approved rows also carry approvaldate, so they can be filtered on
    ''' either the inward date or the approval date.
    ''' </summary>
    Private Const ApprovedCols As String = "totrec, approved, sancareaapproved, builtareaapproved, plotareaapproved, totalslab, casesubtype, areacode, inwarddate, approvaldate"

    <Fact>
    Public Sub GetScrutinizedArea_SumsAreasPassedOrApproved()
        Reset("vwareapassinrules", "vwareaapproved")
        Insert("vwareapassinrules", PassCols, 1, 1, 100D, 80D, 500D, 2D, 1, 1, D(3, 2))
        Insert("vwareapassinrules", PassCols, 1, 1, 50D, 40D, 300D, 1D, 1, 1, D(3, 9))
        Insert("vwareapassinrules", PassCols, 1, 1, 70D, 70D, 70D, 1D, 1, 2, D(3, 9))
        Insert("vwareapassinrules", PassCols, 1, 1, 70D, 70D, 70D, 1D, 1, 1, D(5, 9))
        Insert("vwareaapproved", ApprovedCols, 1, 1, 90D, 60D, 400D, 3D, 1, 1, D(1, 2), D(3, 3))
        Insert("vwareaapproved", ApprovedCols, 1, 1, 90D, 60D, 400D, 3D, 1, 1, D(3, 2), D(5, 3))

        ' Zone 1 in March keeps the 2 and 9 March rows. The zone 2 row and the May row drop out,
        ' giving 100 + 50 = 150 sanctioned, 500 + 300 = 800 plot area and 2 + 1 = 3 slabs.
        Dim loRow = Rows(moReports.GetScrutinizedArea(pdtFromDate:=D(3, 1), pdtToDate:=D(3, 31), AreaCode:="1")).Single()

        Assert.Equal(2, CInt(loRow("TotRec")))
        Assert.Equal(150D, CDec(loRow("SancAreaPassInRules")))
        Assert.Equal(800D, CDec(loRow("PlotAreaPassInRules")))
        Assert.Equal(3D, CDec(loRow("TotalSlabPassInRule")))

        ' Another date column reads the approved areas.
        loRow = Rows(moReports.GetScrutinizedArea(pdtFromDate:=D(3, 1), pdtToDate:=D(3, 31), CaseSubType:="1", msCondition:="ApprovalDate")).Single()
        ' On approval date, the first approved row counts: inwarded in January but approved on 3
        ' March. The second, inwarded 2 March but approved 3 May, does not.
        Assert.Equal(1, CInt(loRow("Approved")))
        Assert.Equal(400D, CDec(loRow("PlotAreaApproved")))
    End Sub

    <Fact>
    Public Sub GetScrutinizedBuiltupArea_SumsBuiltUpAreasPassedOrApproved()
        Reset("vwareabupassinrules", "vwareabuapproved")
        Insert("vwareabupassinrules", PassCols, 1, 1, 100D, 80D, 500D, 2D, 1, 1, D(3, 2))
        Insert("vwareabupassinrules", PassCols, 1, 1, 50D, 40D, 300D, 1D, 2, 1, D(3, 9))
        Insert("vwareabupassinrules", PassCols, 1, 1, 50D, 45D, 300D, 1D, 1, 1, D(6, 9))
        Insert("vwareabuapproved", ApprovedCols, 1, 1, 90D, 60D, 400D, 3D, 1, 1, D(1, 2), D(3, 3))
        Insert("vwareabuapproved", ApprovedCols, 1, 1, 90D, 65D, 400D, 3D, 1, 2, D(1, 2), D(3, 4))

        ' Case subtypes "1,2" keep both March rows (80 + 40 = 120 built area). The June row is
        ' excluded.
        Dim loRow = Rows(moReports.GetScrutinizedBuiltupArea(pdtFromDate:=D(3, 1), pdtToDate:=D(3, 31), CaseSubType:="1,2")).Single()

        Assert.Equal(2, CInt(loRow("PassInRules")))
        Assert.Equal(120D, CDec(loRow("BuiltAreaPassInRules")))

        ' Zone 2 by approval date keeps only the row approved on 4 March, with built area 65.
        loRow = Rows(moReports.GetScrutinizedBuiltupArea(pdtFromDate:=D(3, 1), pdtToDate:=D(3, 31), AreaCode:="2", msCondition:="ApprovalDate")).Single()
        Assert.Equal(65D, CDec(loRow("BuiltAreaApproved")))
    End Sub

    <Fact>
    Public Sub GetWeeklyReport_CountsFilesPerWeekOfTheMonth()
        SeedDcrCell()

        ' March keeps the dcr rows of 2, 5 and 20 March. The expected labels match seven-day
        ' blocks from the first of the month: 2 and 5 March in week "1", 20 March in week "3".
        Dim loRows = Rows(moReports.GetWeeklyReport(D(3, 1), D(3, 31)))

        Assert.Equal({"1", "3"}, Col(loRows, "week"))
        Assert.Equal(2, CInt(loRows(0)("Total Files")))
        ' Of the week-1 files, 2 March is pre-formatted and 5 March is not, giving one of each.
        Assert.Equal(1, CInt(loRows(0)("Not Formated")))
        Assert.Equal(1, CInt(loRows(0)("Pre Formated")))
        Assert.Equal(1, CInt(loRows(1)("Total Files")))
    End Sub

    <Fact>
    Public Sub GetApprovalInMonth_CountsScrutinyResultsPerWeek()
        Reset("vwsancsummbeforeautorej")
        Insert("vwsancsummbeforeautorej", SummCols, 1, 1, 0D, 0, 0, 0, 0, 0D, 1, 1, D(3, 2), D(3, 2), D(3, 2))
        Insert("vwsancsummbeforeautorej", SummCols, 1, 0, 0D, 1, 0, 0, 0, 0D, 1, 1, D(3, 4), D(3, 4), D(3, 4))
        Insert("vwsancsummbeforeautorej", SummCols, 1, 0, 0D, 0, 1, 0, 0, 0D, 1, 1, D(3, 15), D(3, 15), D(3, 15))
        Insert("vwsancsummbeforeautorej", SummCols, 1, 0, 0D, 0, 0, 1, 0, 0D, 1, 1, D(4, 15), D(4, 15), D(4, 15))

        ' March keeps 2 March (passed), 4 March (failed) and 15 March (pending). The April row,
        ' the only one that cannot be done, is outside, so week 3 expects zero for it.
        Dim loRows = Rows(moReports.GetApprovalInMonth(D(3, 1), D(3, 31)))

        Assert.Equal({"1", "3"}, Col(loRows, "week"))
        Assert.Equal(2, CInt(loRows(0)("Total Files")))
        Assert.Equal(1, CInt(loRows(0)("Pass In Rules")))
        Assert.Equal(1, CInt(loRows(0)("Failed In Rules")))
        Assert.Equal(1, CInt(loRows(1)("Scrutiny Pending")))
        Assert.Equal(0, CInt(loRows(1)("Scrutiny Can Not Done")))
    End Sub

    <Fact>
    Public Sub GetSummaryReportForAuthority_SumsPerZone()
        Reset("vwsummaryforauthority", "record$holiday")
        Dim lsCols As String = "zoneid, zonename, zoneshortname, totrec, tot30days, overfor30days, intimefor30days, casetype, proposaltype, casesubtype, wardid, preformatted, dwgsubstatus, inwarddate, proposalstatus, state, startdate"
        ' Columns follow lsCols. The two North rows are one overdue and one in time, and the
        ' second has proposalstatus 50. Of the East rows, one has status 3 and state 3, and one
        ' has case type 2.
        Insert("vwsummaryforauthority", lsCols, 1, "North", "N", 1, 1, 1, 0, 1, 1, 1, 11, 1, 2, D(3, 2), 1, 1, D(3, 2))
        Insert("vwsummaryforauthority", lsCols, 1, "North", "N", 1, 1, 0, 1, 1, 1, 1, 11, 1, 2, D(3, 3), 50, 1, D(3, 3))
        Insert("vwsummaryforauthority", lsCols, 2, "East", "E", 1, 1, 0, 1, 1, 1, 1, 12, 1, 2, D(3, 4), 1, 1, D(3, 4))
        Insert("vwsummaryforauthority", lsCols, 2, "East", "E", 1, 1, 0, 1, 1, 1, 1, 12, 1, 2, D(3, 4), 3, 3, D(3, 4))
        Insert("vwsummaryforauthority", lsCols, 2, "East", "E", 1, 1, 0, 1, 2, 1, 1, 12, 1, 2, D(3, 4), 1, 1, D(3, 4))

        ' With case type "1", East is expected to count one record, which leaves out both its
        ' status-3/state-3 row and its case-type-2 row. North counts both of its rows, including
        ' the status-50 one.
        Dim loRows = Rows(moReports.GetSummaryReportForAuthority(psCaseType:="1", pdtFromDate:=D(3, 1), pdtToDate:=D(3, 31)))

        Assert.Equal({"East", "North"}, Col(loRows, "ZoneName"))
        Assert.Equal(1, CInt(loRows(0)("TotRec")))
        Assert.Equal(2, CInt(loRows(1)("TotRec")))
        Assert.Equal(1, CInt(loRows(1)("OverFor30Days")))
        Assert.Equal(1, CInt(loRows(1)("InTimeFor30Days")))

        ' Overdue beyond the limit of subtype 1 (30 days): every March 2024 case is.
        Assert.Equal(2, CInt(Rows(moReports.GetSummaryReportForAuthority(psZone:="1", pdtFromDate:=D(3, 1), pdtToDate:=D(3, 31), psSancLimit:=Reports.SanctionLimit.NonImc)).Single()("TotRec")))
        ' The IMC limit yields no rows at all for zone 1, not a row of zeros.
        Assert.Empty(Rows(moReports.GetSummaryReportForAuthority(psZone:="1", pdtFromDate:=D(3, 1), pdtToDate:=D(3, 31), psSancLimit:=Reports.SanctionLimit.IMC)))
    End Sub

    <Fact>
    Public Sub CaseWiseDurationTALVALIX_ListsLatestFlowPerDesignation()
        Reset("bppmc_templateproposals", "message", "person", "message_flow_target", "message_flow", "message_flow_attachments",
              "bppmc_prevsanctiondata", "bppmc_templatesanctions")
        ' Proposal 1 has an empty bcpno, case type "2", revno 1 and an approval date. Proposal 2
        ' shares areacode 1 and a March inward date, but has status 1, no approval date and
        ' message designation 9.
        Insert("bppmc_templateproposals", "proposalid, docid, bcpno, tempno, casetype, revno, plotarea, inwarddate, ownerlname, casetrack, areacode, approvaldate, proposalstatus", 1, 101, "", "T1", "2", 1, 500D, D(3, 1), "Desk", "RT", 1, D(3, 17), 3)
        Insert("bppmc_templateproposals", "proposalid, docid, bcpno, tempno, casetype, revno, plotarea, inwarddate, ownerlname, casetrack, areacode, approvaldate, proposalstatus", 2, 102, "B2", "T2", "1", 0, 400D, D(3, 2), "Desk", "RT", 1, Nothing, 1)
        Insert("message", "msgid, msgtypid, msgsubtypid, currentdesignationid", 101, 3, 0, 4)
        Insert("message", "msgid, msgtypid, msgsubtypid, currentdesignationid", 102, 3, 0, 9)
        Insert("person", "personid, name, postid, designid, deptid", 21, "Amit", 31, 4, 1)
        For Each liMsg In {101, 102}
            ' Both messages target post 31, which person 21 holds.
            Insert("message_flow_target", "msgid, flowid, targetpostid", liMsg, 1, 31)
        Next
        Insert("message_flow", "flowid, msgid, inwarddate, remarks, targetdesignationid", 1, 101, D(3, 4), "je first", 4)
        ' Flows 1 and 2 both go to designation 4. The later one, 6 March with remarks "je ok", is
        ' the one expected under ReceivedByJE.
        Insert("message_flow", "flowid, msgid, inwarddate, remarks, targetdesignationid", 2, 101, D(3, 6), "je ok", 4)
        ' The flow to designation 3 on 8 March is what the test expects as ReceivedByDE.
        Insert("message_flow", "flowid, msgid, inwarddate, remarks, targetdesignationid", 3, 101, D(3, 8), "de ok", 3)
        Insert("message_flow_attachments", "msgid, attachedon, attachedfilename", 101, D(3, 7), "plan.DWG")
        ' Only the .DWG attachment of 7 March is expected as LatestDrwAttDate. The later PDF of 9
        ' March is not.
        Insert("message_flow_attachments", "msgid, attachedon, attachedfilename", 101, D(3, 9), "note.pdf")
        Insert("bppmc_prevsanctiondata", "proposalid, totalbuilduparea", 1, 250D)
        Insert("bppmc_templatesanctions", "proposalid, tenaments", 1, 4)

        ' psVillage "1" matches both proposals' areacode, yet only T1 is expected.
        Dim loRow = Rows(moReports.CaseWiseDurationTALVALIX(pdtFromDate:=D(3, 1), pdtToDate:=D(3, 31), psVillage:="1")).Single()

        ' With bcpno empty, the case number is expected to fall back to tempno.
        Assert.Equal("T1", loRow("CaseNo"))
        Assert.Equal("Revised(1)", loRow("SCaseType"))
        Assert.Equal(D(3, 6), CDate(loRow("ReceivedByJE")))
        Assert.Equal("je ok", loRow("RemarksBYJE"))
        Assert.Equal(D(3, 8), CDate(loRow("ReceivedByDE")))
        Assert.Equal(D(3, 7), CDate(loRow("LatestDrwAttDate")))
        ' No flow reaches the CE column, so the expected fallback is 1 January 1900 and an empty
        ' remark.
        Assert.Equal(#1/1/1900#, CDate(loRow("ReceivedByCE")))
        Assert.Equal("", loRow("RemarksBYCE"))
        Assert.Equal(D(3, 17), CDate(loRow("ApprovedOn")))
        Assert.Equal(10, CInt(loRow("NoOfDays")))
        ' BUArea comes from the earlier-sanction totalbuilduparea and TotalUnits from the
        ' sanction's tenaments.
        Assert.Equal(250D, CDec(loRow("BUArea")))
        Assert.Equal(4, CInt(loRow("TotalUnits")))
    End Sub

    <Fact>
    Public Sub FileStatusReport_TALVALIX_ListsFilesOfTheStatus()
        Reset("bppmc_templateproposals")
        Dim lsCols As String = "proposalid, bcpno, tempno, inwarddate, proposalstatus"
        Insert("bppmc_templateproposals", lsCols, 1, "B1", "T1", D(3, 5), 1)
        ' Inwarded at 15:00 on 31 March, this proposal checks that a 31 March end date still
        ' covers the whole day.
        Insert("bppmc_templateproposals", lsCols, 2, "", "T2", D(3, 31).AddHours(15), 1)
        Insert("bppmc_templateproposals", lsCols, 3, "B3", "T3", D(3, 6), 3)
        Insert("bppmc_templateproposals", lsCols, 4, "B4", "T4", D(4, 1), 1)

        ' In-process files in March are proposals 1 and 2. Proposal 3 has status 3, and proposal 4
        ' falls in April.
        Dim loRows = Rows(moReports.FileStatusReport_TALVALIX(D(3, 1), D(3, 31), Reports.ProposalStatus.InProcess))

        ' T2 appears by its tempno because its bcpno is empty.
        Assert.Equal({"B1", "T2"}, Col(loRows, "CaseNo"))
        Assert.Equal("In Process", loRows(0)("Status"))
        ' Without a status, every March proposal (1, 2 and 3) is expected.
        Assert.Equal(3, Rows(moReports.FileStatusReport_TALVALIX(D(3, 1), D(3, 31))).Length)
    End Sub

    Private Sub SeedGenSummary()
        Reset("vw_gensummaryreport")
        Dim lsCols As String = "inwardyearint, monthyear, totalinward, totalsanctioned, totalinprocess, totalapproved, totalnotapproved, totccgen, totplinthgen, totcompcerti, totchallan, currentdesignationid, fromdate, todate, inwarddate"
        ' Columns follow lsCols. There are two March 2024 rows (designations 4 and 5), one
        ' December 2023 row (designation 7, not approved, one completion certificate) and one May
        ' 2024 row (designation 4).
        Insert("vw_gensummaryreport", lsCols, 2024, "MAR 2024", 1, 1, 0, 1, 0, 1, 0, 0, 2, 4, D(3, 1), D(3, 31), D(3, 5))
        Insert("vw_gensummaryreport", lsCols, 2024, "MAR 2024", 1, 0, 1, 0, 0, 0, 0, 0, 1, 5, D(3, 1), D(3, 31), D(3, 9))
        Insert("vw_gensummaryreport", lsCols, 2023, "DEC 2023", 1, 0, 0, 0, 1, 0, 0, 1, 0, 7, New Date(2023, 12, 1), New Date(2023, 12, 31), New Date(2023, 12, 9))
        Insert("vw_gensummaryreport", lsCols, 2024, "MAY 2024", 1, 0, 0, 0, 1, 0, 0, 1, 0, 4, D(5, 1), D(5, 31), D(5, 9))
    End Sub

    <Fact>
    Public Sub GetFileStatusSummary_TALVALIX_TotalsOneRow()
        SeedGenSummary()

        ' December–March with designations "4,7" keeps the first March row and the December row.
        ' The March row gives approved 1 and challans 2; the December row gives rejected 1 and
        ' completion certificate 1.
        Dim loRow = Rows(moReports.GetFileStatusSummary_TALVALIX(pdtFromDate:=New Date(2023, 12, 1), pdtToDate:=D(3, 31), psCurrentDesigID:="4,7")).Single()

        Assert.Equal(2, CInt(loRow("TotalInward")))
        Assert.Equal(1, CInt(loRow("TotalApproved")))
        Assert.Equal(1, CInt(loRow("TotRejected")))
        Assert.Equal(2, CInt(loRow("TotChallan")))
        Assert.Equal(1, CInt(loRow("TotCompCerti")))
    End Sub

    <Fact>
    Public Sub GetSummaryReport_TALVALIX_TotalsPerMonth()
        SeedGenSummary()

        ' December 2023 to March 2024 gives one row per month. March sums two inward files, one in
        ' process and 2 + 1 = 3 challans.
        Dim loRows = Rows(moReports.GetSummaryReport_TALVALIX(pdtFromDate:=New Date(2023, 12, 1), pdtToDate:=D(3, 31)))

        Assert.Equal({"DEC 2023", "MAR 2024"}, Col(loRows, "MonthYear"))
        Assert.Equal(2, CInt(loRows(1)("TotalInward")))
        Assert.Equal(1, CInt(loRows(1)("TotalInProcess")))
        Assert.Equal(3, CInt(loRows(1)("TotChallan")))
        ' ToDate is expected to carry the month's seeded todate, 31 March.
        Assert.Equal(D(3, 31), CDate(loRows(1)("ToDate")))
    End Sub

    <Fact>
    Public Sub GetSummaryReport_CALRERA_TotalsPerMonth()
        SeedGenSummary()

        ' January–May 2024 leaves out December 2023. May's single not-approved row is expected as
        ' TotRejected 1.
        Dim loRows = Rows(moReports.GetSummaryReport_CALRERA(pdtFromDate:=D(1, 1), pdtToDate:=D(5, 31)))

        Assert.Equal({"MAR 2024", "MAY 2024"}, Col(loRows, "MonthYear"))
        Assert.Equal(1, CInt(loRows(0)("TotalSanctioned")))
        Assert.Equal(1, CInt(loRows(1)("TotRejected")))
        ' Unlike the TALVALIX variant, this report is expected to have no FromDate column.
        Assert.False(loRows(0).Table.Columns.Contains("FromDate"))
    End Sub

    <Fact>
    Public Sub OfficerWisePendency_TALVALIX_CountsCasesPerOfficer()
        Reset("person", "mst_post", "designation", "bppmc_templateproposals", "message", "message_flow_target")
        Insert("designation", "designationid, designationname", 4, "JE")
        Insert("designation", "designationid, designationname", 5, "EE")
        ' sequenceno 1 for the EE post and 2 for the JE post matches the expected order: Vijay
        ' before Amit Rao.
        Insert("mst_post", "id, postname, sequenceno", 31, "JE North", 2)
        Insert("mst_post", "id, postname, sequenceno", 32, "EE City", 1)
        Insert("person", "personid, name, postid, designid, deptid", 21, "Amit$Rao", 31, 4, 1)
        Insert("person", "personid, name, postid, designid, deptid", 22, "Vijay", 32, 5, 1)
        ' The clerk's post 33 and designation 9 have no seeded rows, and the clerk is not expected
        ' among the officers.
        Insert("person", "personid, name, postid, designid, deptid", 23, "Clerk", 33, 9, 1)
        Dim lsCols As String = "proposalid, docid, proposalstatus, inwarddate, casetrack"
        Insert("bppmc_templateproposals", lsCols, 1, 101, 1, D(3, 2), "RT")
        Insert("bppmc_templateproposals", lsCols, 2, 102, 3, D(3, 3), "RT")
        Insert("bppmc_templateproposals", lsCols, 3, 103, 1, D(3, 4), "OC")
        ' Among RT cases, proposal 1 is in process, proposal 2 has status 3 and proposal 4 has
        ' status 2. Proposal 3 is in process but on casetrack "OC".
        Insert("bppmc_templateproposals", lsCols, 4, 104, 2, D(3, 5), "RT")
        For Each liMsg In {101, 102, 103, 104}
            Insert("message", "msgid, msgtypid, msgsubtypid, statechngebypostid", liMsg, 3, 0, 32)
            Insert("message_flow_target", "msgid, flowid, targetpostid, responderactive", liMsg, 1, 32, 4)
            ' Each message goes first to post 32 and then to post 31. Every state change is
            ' recorded against post 32.
            Insert("message_flow_target", "msgid, flowid, targetpostid, responderactive", liMsg, 2, 31, 1)
        Next

        Dim loRows = Rows(moReports.OfficerWisePendency_TALVALIX(D(3, 1), D(3, 31)))

        ' The "$" in "Amit$Rao" is expected to come back as a space.
        Assert.Equal({"Vijay", "Amit Rao"}, Col(loRows, "EmployeeName"))
        Assert.Equal("JE North", loRows(1)("Post"))
        Assert.Equal("JE", loRows(1)("DesigName"))
        ' Amit's single in-process case is proposal 1. Proposal 3 is also in process but runs on
        ' casetrack "OC".
        Assert.Equal(1, CInt(loRows(1)("totInProcess")))
        Assert.Equal(0, CInt(loRows(0)("totInProcess")))
        ' Vijay's post is expected to count proposal 2 as approved and proposal 4 as rejected. His
        ' outward total of 2 equals those two.
        Assert.Equal(1, CInt(loRows(0)("totApproved")))
        Assert.Equal(1, CInt(loRows(0)("totRejected")))
        Assert.Equal(2, CInt(loRows(0)("totOutward")))
    End Sub

    <Fact>
    Public Sub Application_Status_TALVALIX_SumsPerMonth()
        Reset("vwapplicationstatus")
        Dim lsCols As String = "monthyear, totinward, below2000, above2000, ccgen, plinthcerti, compcerti, totchallan, idate, inwarddate"
        ' Columns follow lsCols. March has two rows, one below 2000 and one above, with 2 + 1
        ' challans. February has one plinth certificate. January lies outside the range.
        Insert("vwapplicationstatus", lsCols, "MAR 2024", 1, 1, 0, 1, 0, 0, 2, D(3, 1), D(3, 5))
        Insert("vwapplicationstatus", lsCols, "MAR 2024", 1, 0, 1, 0, 0, 0, 1, D(3, 1), D(3, 9))
        Insert("vwapplicationstatus", lsCols, "FEB 2024", 1, 1, 0, 0, 1, 0, 0, D(2, 1), D(2, 9))
        Insert("vwapplicationstatus", lsCols, "JAN 2024", 1, 1, 0, 0, 1, 0, 0, D(1, 1), D(1, 9))

        ' February–March gives one row per month, ordered FEB then MAR.
        Dim loRows = Rows(moReports.Application_Status_TALVALIX(D(2, 1), D(3, 31)))

        Assert.Equal({"FEB 2024", "MAR 2024"}, Col(loRows, "MonthYear"))
        Assert.Equal(2, CInt(loRows(1)("TotApproved")))
        Assert.Equal(1, CInt(loRows(1)("TotAbove2000")))
        Assert.Equal(3, CInt(loRows(1)("TotChallan")))
        Assert.Equal(1, CInt(loRows(0)("TotPlinthCerti")))
    End Sub

    <Fact>
    Public Sub GetApprovaInDays_TALVALIX_BucketsPerMonth()
        Reset("vw_dayscount", "message")
        Dim lsCols As String = "totalinward, totinprocess, totalin10days, totaln15days, totaln30days, totaln45days, totaln60days, totalnabove60days, docid, wardid, inwarddate"
        ' Columns follow lsCols. Messages 101–103 match message type 3, subtype 0 and ward 11.
        ' Message 104 has type 5, and 105 is ward 12, although both fall in the over-60-days
        ' bucket.
        Insert("vw_dayscount", lsCols, 1, 0, 1, 0, 0, 0, 0, 0, 101, 11, D(1, 20))
        Insert("vw_dayscount", lsCols, 1, 0, 0, 1, 0, 0, 0, 0, 102, 11, D(3, 5))
        Insert("vw_dayscount", lsCols, 1, 1, 0, 0, 0, 0, 0, 0, 103, 11, D(3, 9))
        Insert("vw_dayscount", lsCols, 1, 0, 0, 0, 0, 0, 0, 1, 104, 11, D(3, 9))
        Insert("vw_dayscount", lsCols, 1, 0, 0, 0, 0, 0, 0, 1, 105, 12, D(3, 9))
        Insert("message", "msgid, msgtypid, msgsubtypid", 101, 3, 0)
        Insert("message", "msgid, msgtypid, msgsubtypid", 102, 3, 0)
        Insert("message", "msgid, msgtypid, msgsubtypid", 103, 3, 0)
        Insert("message", "msgid, msgtypid, msgsubtypid", 104, 5, 0)
        Insert("message", "msgid, msgtypid, msgsubtypid", 105, 3, 0)

        ' piZone 11 is compared with wardid here. With type "3" and subtype "0", January keeps 101
        ' and March keeps 102 and 103.
        Dim loRows = Rows(moReports.GetApprovaInDays_TALVALIX(D(1, 1), D(3, 31), piZone:=11, piMsgTypeID:="3", piMsgSubTypeID:="0"))

        Assert.Equal({"JAN 2024", "MAR 2024"}, Col(loRows, "MonthYear"))
        ' MonthYearInt is expected as year and month digits, 202401 and 202403.
        Assert.Equal({"202401", "202403"}, Col(loRows, "MonthYearInt"))
        Assert.Equal(2, CInt(loRows(1)("TotalInward")))
        Assert.Equal(1, CInt(loRows(1)("TotalN15Days")))
        ' Both over-60-days rows are filtered out, by message type and by ward.
        Assert.Equal(0, CInt(loRows(1)("TotalNAbove60Days")))
    End Sub

    Private Function MonthwiseRevenue(ByVal psRptType As String, ByVal psCaseType As String) As DataRow()
        ' Builds twelve dates as six first/last-of-month pairs, January to June. D(m + 1,
        ' 1).AddDays(-1) gives each month's last day, e.g. 29 February in leap-year 2024 and, for
        ' m = 6, 30 June from D(7, 1).
        Dim ldt As Date() = Enumerable.Range(1, 6).SelectMany(Function(m) {D(m, 1), D(m + 1, 1).AddDays(-1)}).ToArray()
        ' The twelve dates go positionally as the six from/to period pairs, followed by 1, then
        ' the case type and report type by name.
        Return Rows(moReports.GetMonthwiseRevenue(ldt(0), ldt(1), ldt(2), ldt(3), ldt(4), ldt(5), ldt(6), ldt(7), ldt(8), ldt(9), ldt(10), ldt(11), 1, CaseType:=psCaseType, RptType:=psRptType))
    End Function

    <Fact>
    Public Sub GetMonthwiseRevenue_GivesTheHeadsAmountPerMonth()
        SeedChallans()

        ' Paid challans give head 1 a total of 100 + 30 = 130, split January 100, February 30 and
        ' March 0. Only one row, Development Fee, is expected, even though challan 2 also carries
        ' 50 on head 3.
        Dim loRow = MonthwiseRevenue("1", "ALL").Single()

        Assert.Equal("Development Fee", loRow("Description"))
        Assert.Equal(130D, CDec(loRow("Amount")))
        Assert.Equal(100D, CDec(loRow("MonthYear1")))
        Assert.Equal(30D, CDec(loRow("MonthYear2")))
        Assert.Equal(0D, CDec(loRow("MonthYear3")))

        ' Case type filter; the year variant (all six periods widen to 2024, so the first takes all).
        Assert.Equal(30D, CDec(MonthwiseRevenue("1", "2").Single()("Amount")))
        loRow = MonthwiseRevenue("2", "ALL").Single()
        ' January's 100 and February's 30 both fall in the first period, 100 + 30 = 130, so the
        ' second period is zero.
        Assert.Equal(130D, CDec(loRow("MonthYear1")))
        Assert.Equal(0D, CDec(loRow("MonthYear2")))
    End Sub

    <Fact>
    Public Sub GetColonyMaster_ListsPlotsWithLandUse()
        Reset("bp_colony_plots", "bp_misc")
        Insert("bp_misc", "id, description", 1, "Residential")
        Insert("bp_misc", "id, description", 2, "Row House")
        Dim lsCols As String = "plotid, colonyid, plotname, builtuparea, plottype, landuse, landsubuse"
        ' landuse 1 and landsubuse 2 are bp_misc ids, expected to resolve to "Residential" and
        ' "Row House".
        Insert("bp_colony_plots", lsCols, 70, 7, "P-70", 120D, 2, 1, 2)
        Insert("bp_colony_plots", lsCols, 71, 7, "Road", 0D, 1, 1, 2)
        Insert("bp_colony_plots", lsCols, 80, 8, "P-80", 90D, 2, 1, 2)

        ' Colony 7 has two plots, yet one row is expected. The excluded plot is "Road", the one
        ' with plottype 1 and zero built-up area.
        Dim loRow = Rows(moReports.getColonyMaster("7")).Single()

        Assert.Equal("P-70", loRow("PlotName"))
        Assert.Equal("Residential", loRow("LandUse"))
        Assert.Equal("Row House", loRow("LandSubUse"))
        Assert.Equal(120D, CDec(loRow("BuiltUpArea")))
        ' A colony id that is no number is logged and gives Nothing.
        Assert.Null(moReports.getColonyMaster("x"))
    End Sub

End Class
