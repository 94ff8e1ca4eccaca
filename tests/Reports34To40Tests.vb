''' <summary>
''' Checks the report queries of Reports against small, fixed sets of rows. The shared fixture
''' methods (Locations, Challans, Proposals, Sanctions, Projects and Inward) each reset a group of
''' tables and fill them, and each Fact calls the ones its query joins before it calls moReports and
''' compares columns of the returned rows. Fixtures reset some of the same tables, so call order
''' matters: Projects resets bppmc_templateproposals and message, and Inward calls Proposals and
''' Locations itself before it resets message and person. Every expected value is traced from the
''' fixture rows, so editing one row can shift sums and row sets in several tests.
''' </summary>
Public Class Reports34To40Tests

    ''' <summary>
    ''' Each xUnit Fact runs on a fresh instance of the class, so every test gets its own Reports
    ''' object, but all tests share the tables that the fixtures refill.
    ''' </summary>
    Private ReadOnly moReports As New Reports

    ' Area 4 lies in ward 3 of zone 2; area 5 lies in ward 3 too.
    Private Shared Sub Locations()
        ' Everything in record$location is cleared first, so zone and ward lookups see only these
        ' four rows.
        Reset("record$location")
        ' Each row gives the id, the parent id, the name and the short name. Zone 2 has parent 0,
        ' which ends the chain, and an area climbs North or South, then Ward, then Zone.
        For Each loRow In {New Object() {2, 0, "Zone", "Z"}, New Object() {3, 2, "Ward", "W"}, New Object() {4, 3, "North", "N"}, New Object() {5, 3, "South", "S"}}
            Insert("record$location", "locationid, parentlocationid, locationname, locationshortname", loRow)
        Next
    End Sub

    ' Heads 10 (with child 11) and 20; challans 100 and 300 of proposal 1, 200 of proposal 2.
    Private Shared Sub Challans()
        ' The receipts table is reset together with the challans. Only a receipt row gives a
        ' challan a payment date, so challan 400 never falls inside a payment-date range.
        Reset("b_proposalchallans", "b_proposalchallanheads", "b_mstbudgetheads", "b_proposalchallanreceipt")
        Insert("b_mstbudgetheads", "id, parentid, description, sortid", 10, 0, "Scrutiny", 1)
        Insert("b_mstbudgetheads", "id, parentid, description, sortid", 11, 10, "Scrutiny Extra", 2)
        Insert("b_mstbudgetheads", "id, parentid, description, sortid", 20, 0, "Development", 3)
        Dim lsChallan = "challanid, proposalid, challanno, challandate, challantype, totalamountbysystem, totalamountbyauthority, challanstatus, paymentstatus, paymentmode"
        ' For challan 100, the system total of 75 and the authority total of 80 differ because
        ' head 11 carries 25 by system and 30 by authority. Tests that expect 30 or 80 are reading
        ' the authority column.
        Insert("b_proposalchallans", lsChallan, 100, 1, "C100", New Date(2024, 2, 1), 1, 75D, 80D, 1, 1, "Cash")
        Insert("b_proposalchallans", lsChallan, 200, 2, "C200", New Date(2024, 2, 2), 2, 70D, 70D, 1, 1, "DD")
        ' Challan 300 is dated 30 Nov 2023 but was paid on 1 Dec 2023 (see its receipt below).
        ' This lets tests tell a challan-date filter from a payment-date filter.
        Insert("b_proposalchallans", lsChallan, 300, 1, "C300", New Date(2023, 11, 30), 1, 5D, 5D, 1, 1, "Cash")
        ' Challan 400 has challan status 0 and payment status 0 and no receipt row. Paid-only
        ' queries drop it, along with its 9 on head 11.
        Insert("b_proposalchallans", lsChallan, 400, 1, "C400", New Date(2024, 2, 5), 1, 9D, 9D, 0, 0, "Cash")
        Dim lsHead = "challanid, budgetid, amountbysystem, amountbyauthority"
        Insert("b_proposalchallanheads", lsHead, 100, 10, 50D, 50D)
        Insert("b_proposalchallanheads", lsHead, 100, 11, 25D, 30D)
        Insert("b_proposalchallanheads", lsHead, 200, 20, 70D, 70D)
        Insert("b_proposalchallanheads", lsHead, 300, 10, 5D, 5D)
        Insert("b_proposalchallanheads", lsHead, 400, 11, 9D, 9D)
        Insert("b_proposalchallanreceipt", "challanid, paymentdate", 100, New Date(2024, 2, 3))
        Insert("b_proposalchallanreceipt", "challanid, paymentdate", 200, New Date(2024, 2, 10))
        Insert("b_proposalchallanreceipt", "challanid, paymentdate", 300, New Date(2023, 12, 1))
    End Sub

    ' Proposals 1 (B1, in area 4) and 2 (no BCP number, temp T2, in area 5) of BPPMC_TemplateProposals.
    Private Shared Sub Proposals()
        ' Proposal 1 is the New, R, Flats case with a plot area of 500 and an approval date of 1
        ' Mar 2024. Proposal 2 has a plot area of 1500 and was approved in 2023, so range and
        ' plot-size filters can keep one proposal and drop the other.
        Reset("bppmc_templateproposals")
        Dim lsCols = "proposalid, docid, bcpno, tempno, autodcrrunkey, revno, inwarddate, approvaldate, areacode, casetype, proposaltype, proposedproject, proposalstatus, casesubtype, ownerfname, ownermname, ownerlname, applicantname, plotno, ctsno, gutno, sector, wardid, plotarea, architectid, owneraddrress, dename, eename, casetrack"
        ' Gut number "other" and sector 7 are the values that the inward report turns into "Other
        ' - P7" and the colony Green Park. Architect 51 and area 4 link to the Sanctions and
        ' Locations fixtures.
        Insert("bppmc_templateproposals", lsCols, 1, 11, "B1", "T1", "K1", 0, New Date(2024, 2, 5), New Date(2024, 3, 1), 4, "New", "R", "Flats", 1, 0, "Asha", "B", "Rao", "Applicant1", "P7", "CTS9", "other", 7, 3, 500D, 51, "Lane 1", "De", "Ee", "RT")
        ' The empty BCP number makes reports show the temp number T2 instead. The empty owner
        ' names leave Applicant2 as the owner shown, and gut number "55" matches a row in
        ' bp_colony_plots.
        Insert("bppmc_templateproposals", lsCols, 2, 12, "", "T2", "K2", 1, New Date(2024, 1, 20), New Date(2023, 3, 1), 5, "Revised", "C", "Shop", 3, 1, "", "", "", "Applicant2", "P8", "", "55", 8, 3, 1500D, 51, "Lane 2", "De", "Ee", "RT")
    End Sub

    ' Proposal 1: plot 1 with buildings 1 (use 1, two floors) and 2 (use 2, one floor). Proposal 2: plot 2.
    Private Shared Sub Sanctions()
        ' Sanctions resets person too, so a test that needs persons 51 and 61 must call Sanctions
        ' after any other fixture that refills person.
        Reset("b_sanctionplots", "b_sanctionbuildings", "b_sanctionbuildinguse", "b_sanctionfloors", "person", "bppmc_templatesanctions", "bp_sanctiondetails")
        ' Only plot 1 has a scrutiny date. Plot 2 leaves it out, which is why reports show 1 Jan
        ' 1900 for proposal 2.
        Insert("b_sanctionplots", "proposalid, plotid, plotno, plotuse, grossplotarea, ischeckby, scrutinydate", 1, 1, "PL1", "Residential", 400D, 1, New Date(2024, 1, 2))
        Insert("b_sanctionplots", "proposalid, plotid, plotno, plotuse, grossplotarea, ischeckby", 2, 2, "PL2", "Commercial", 900D, 1)
        Insert("b_sanctionbuildings", "plotid, buildingid, name, frontmargin, buildingheight, resi_fsi", 1, 1, "Wing A", 3D, 15D, 1.1D)
        Insert("b_sanctionbuildings", "plotid, buildingid, name, frontmargin, buildingheight, resi_fsi", 1, 2, "Wing B", 4D, 21D, 0.5D)
        Insert("b_sanctionbuildings", "plotid, buildingid, name, frontmargin, buildingheight", 2, 3, "Shop", 5D, 9D)
        Insert("b_sanctionbuildinguse", "buildingid, buildinguseid, buildinguse, buildingsubuse, fsi", 1, 1, "Residential", "Flats", 1.2D)
        Insert("b_sanctionbuildinguse", "buildingid, buildinguseid, buildinguse, buildingsubuse, fsi", 2, 2, "Commercial", "Shops", 0.8D)
        Insert("b_sanctionbuildinguse", "buildingid, buildinguseid, buildinguse, fsi", 3, 3, "Commercial", 2D)
        ' The floor rows carry the slab area and the unit count. Plot 1's floors give 2 + 2 + 1 =
        ' 5 units and 100 + 100 + 80 = 280 of area, while plot 2's one floor has 6 units and 60 of
        ' area.
        Dim lsFloor = "buildinguseid, buildingid, floorid, floorname, slabarea, noofunits"
        Insert("b_sanctionfloors", lsFloor, 1, 1, 1, "Ground", 100D, 2)
        Insert("b_sanctionfloors", lsFloor, 1, 1, 2, "First", 100D, 2)
        Insert("b_sanctionfloors", lsFloor, 2, 2, 3, "Ground", 80D, 1)
        Insert("b_sanctionfloors", lsFloor, 3, 3, 4, "Ground", 60D, 6)
        ' The $ in the person names is how the sanction and inward reports are told apart: some
        ' turn it into a space ("Appl One"), some remove it ("ApplOne"), and some keep it
        ' ("Officer$Two").
        Insert("person", "personid, name, designid, postid, deptid", 51, "Arch$One", 1, 0, 0)
        Insert("person", "personid, name, designid, postid, deptid", 61, "Appl$One", 1, 0, 0)
        ' Only proposal 1 gets a CC number and date, in both sanction tables. Proposal 2's CC date
        ' therefore comes back empty or as 1 Jan 1900, depending on the report.
        Insert("bppmc_templatesanctions", "proposalid, ccno, ccdate", 1, "CC1", New Date(2024, 3, 5))
        Insert("bp_sanctiondetails", "proposalid, ccno, ccdate", 1, "CC1", New Date(2024, 3, 5))
    End Sub

    ' Proposals 1 and 2 of B_ProjectDetails, with messages 11 (state 1) and 12 (state 3).
    Private Shared Sub Projects()
        ' Projects resets bppmc_templateproposals as well, so a test that also needs the BPPMC
        ' proposal rows must call Proposals after Projects.
        Reset("b_projectdetails", "message", "bppmc_templateproposals")
        Dim lsCols = "proposalid, docid, title, revisionno, tempno, fileno, proposaldate, approvedon, createdofficeid, locationid, developername, ownername, applicantid, applicationtype, casetype, projecttype"
        ' Project 1 has project type 2, application type 1, office 4 (North) and location 5
        ' (South). Its file number F1 and proposal date of 10 Jan 2024 are the values the B_
        ' reports show as file number and inward date.
        Insert("b_projectdetails", lsCols, 1, 11, "House", 0, "T1", "F1", New Date(2024, 1, 10), New Date(2024, 3, 1), 4, 5, "Dev", "Owner1", 61, 1, 1, 2)
        ' Project 2 has an empty file number, so the budget detail report falls back to its temp
        ' number T2, while the sanction filter report leaves the file number empty.
        Insert("b_projectdetails", lsCols, 2, 12, "Mall", 0, "T2", "", New Date(2024, 1, 11), New Date(2023, 3, 1), 4, 5, "Dev", "Owner2", 61, 2, 2, 1)
        ' Message state 1 reads as "In Process" and state 3 as "Approved" in the status columns of
        ' the later tests.
        Insert("message", "msgid, state", 11, 1)
        Insert("message", "msgid, state", 12, 3)
    End Sub

    <Fact>
    Public Sub GetBudgetDetailsNew_ListsHeadLinesPaidInTheRange()
        Challans() : Proposals() : Sanctions()
        ' For February 2024, challans 100 and 200 have receipts in range; challan 300 was paid in
        ' December and challan 400 has no receipt. That leaves three head lines in ChallanNo then
        ' BudgetID order: C100/10, C100/11, C200/20.
        Dim loRows = Rows(moReports.GetBudgetDetailsNew(sPropTyp:="R,C", pdtFromDate:=New Date(2024, 2, 1), pdtToDate:=New Date(2024, 2, 29), psSortOnColumn:="ChallanNo, BudgetID"))

        ' Proposal 2 has no BCP number, so its line shows the temp number T2.
        Assert.Equal({"B1", "B1", "T2"}, Col(loRows, "BCPNO"))
        Assert.Equal({"10", "11", "20"}, Col(loRows, "BudgetID"))
        Assert.Equal({"50", "30", "70"}, Col(loRows, "AmountByAuthority"))
        ' The owner name joins first, middle and last name with spaces. Dates come back as
        ' dd/MM/yyyy text, so 3 Feb 2024 reads 03/02/2024.
        Assert.Equal("Asha B Rao", loRows(0)("OWNERNAME"))
        Assert.Equal("03/02/2024", loRows(0)("PaymentDate"))
        Assert.Equal("05/02/2024", loRows(0)("InwardDate"))
        Assert.Equal("New", loRows(0)("CaseType"))
        Assert.Equal("R", loRows(0)("ProposalType"))
        Assert.Equal("Flats", loRows(0)("ProposedProject"))
        ' The property address joins the plot number P7 and the CTS number CTS9 with a comma.
        Assert.Equal("P7, CTS9", loRows(0)("PropertyAddress"))

        ' WithOutChild rolls head 11 up into its parent 10.
        loRows = Rows(moReports.GetBudgetDetailsNew(pdtFromDate:=New Date(2024, 2, 1), pdtToDate:=New Date(2024, 2, 29), psSortOnColumn:="ChallanNo", menBudgetHeadType:=Reports.BudgetHeadType.WithOutChild))
        ' The rolled-up amount for head 10 is 50 from head 10 plus 30 from head 11, giving 80.
        Assert.Equal({"10", "20"}, Col(loRows, "BudgetID"))
        Assert.Equal({"80", "70"}, Col(loRows, "AmountByAuthority"))
        Assert.Equal("Asha B Rao", loRows(0)("OWNERNAME"))
        ' Choosing head 10 while rolling up still counts the line of its child head 11, so the one
        ' row totals 80 and not 50.
        Assert.Equal({"80"}, Col(Rows(moReports.GetBudgetDetailsNew(psBudgetID:="10", pdtFromDate:=New Date(2024, 2, 1), pdtToDate:=New Date(2024, 2, 29), psSortOnColumn:="ChallanNo", menBudgetHeadType:=Reports.BudgetHeadType.WithOutChild)), "AmountByAuthority"))
    End Sub

    <Fact>
    Public Sub GetBudgetDetailsNew_FiltersOnCaseTypePlotAreaStatusAndDateType()
        Challans() : Proposals() : Locations()
        ' A single case type, plot area up to 1000, paid challans, by challan date.
        Dim loRows = Rows(moReports.GetBudgetDetailsNew(sCaseType:="New", piPlotArea:=1, piPlotSize:=1000, iPaymentStatus:=Reports.ChallanPaymentStatus.PAID, pdtFromDate:=New Date(2024, 1, 1), pdtToDate:=New Date(2024, 2, 29), psSortOnColumn:="BudgetID", SortBy:=Reports.SortOrd.DESCENDING, msFilterOn:=Reports.DateType.ChallanDate))
        Assert.Equal({"11", "10"}, Col(loRows, "BudgetID"))
        ' The unpaid challan 400 comes back without a payment filter.
        loRows = Rows(moReports.GetBudgetDetailsNew(sBCPNO:="T1", pdtFromDate:=New Date(2024, 2, 5), pdtToDate:=New Date(2024, 2, 5), psSortOnColumn:="ChallanNo", msFilterOn:=Reports.DateType.ChallanDate))
        Assert.Equal({"C400"}, Col(loRows, "ChallanNo"))
        ' By inward date, in the zone of area 5.
        loRows = Rows(moReports.GetBudgetDetailsNew(psBudgetID:="20", pdtFromDate:=New Date(2024, 1, 1), pdtToDate:=New Date(2024, 1, 31), msFilterOn:=Reports.DateType.InwardDate, msOrgShortName:="LORRETOR", msZoneId:="2"))
        Assert.Equal({"C200"}, Col(loRows, "ChallanNo"))
    End Sub

    <Fact>
    Public Sub GetDynamicBudgets_ReadsThePivotOfTheChosenHeads()
        Challans()
        ' Both pivot views are filled with the same rows, so each head type reads the same data
        ' and the tests differ only in head choice and range.
        Reset("vw_pivotrevenuereport", "vw_pivotrevenuereportwithparent")
        ' The head columns are quoted because their names hold spaces. They match the bracketed
        ' head names passed to GetDynamicBudgets.
        Dim lsCols = "challanid, bcpno, challanno, challandate, inwarddate, totalamountbysystem, paymentstatus, paymentdate, ""scrutiny fee"", ""development charges"""
        For Each lsView In {"vw_pivotrevenuereport", "vw_pivotrevenuereportwithparent"}
            Insert(lsView, lsCols, 100, "B1", "C100", New Date(2024, 2, 1), New Date(2024, 1, 5), 75D, 1, New Date(2024, 2, 3), 80D, 0D)
            Insert(lsView, lsCols, 200, "B2", "C200", New Date(2024, 2, 2), New Date(2024, 1, 6), 70D, 1, New Date(2024, 2, 10), 0D, 70D)
            Insert(lsView, lsCols, 300, "B1", "C300", New Date(2023, 11, 30), New Date(2023, 1, 5), 5D, 1, New Date(2023, 12, 1), 5D, 0D)
        Next

        ' Challans 100 and 200 were both paid in February, but only C100 comes back when Scrutiny
        ' Fee is the chosen head, and challan 200 has 0 under that head.
        Dim loRows = Rows(moReports.GetDynamicBudgets(New Date(2024, 2, 1), New Date(2024, 2, 29), "[Scrutiny Fee]"))
        Assert.Equal({"C100"}, Col(loRows, "ChallanNo"))
        Assert.Equal(80D, CDec(loRows(0)("scrutiny fee")))
        ' The pivot rows carry no challan type, so the 1 here has to come from challan 100's row
        ' in b_proposalchallans, which Challans filled.
        Assert.Equal(1, CInt(loRows(0)("ChallanType")))

        ' With no head chosen, the rolled-up view gives every challan paid in the range.
        loRows = Rows(moReports.GetDynamicBudgets(New Date(2024, 2, 1), New Date(2024, 2, 29), "", Reports.BudgetHeadType.WithOutChild))
        ' The order of the rows is not fixed, so the challan numbers are sorted before they are
        ' compared.
        Assert.Equal({"C100", "C200"}, Col(loRows, "ChallanNo").OrderBy(Function(s) s).ToArray())
        Assert.Equal(2, CInt(loRows.Single(Function(r) CStr(r("ChallanNo")) = "C200")("ChallanType")))
    End Sub

    <Fact>
    Public Sub GetObjectValues_ReturnsTheValuesOfOneType()
        Reset("mst_proposalmaster")
        ' Rows 1 and 2 share enum type 2. Row 3 has type 5 and must stay out of the result.
        Insert("mst_proposalmaster", "id, enumtype, enumid, name", 1, 2, 1, "New")
        Insert("mst_proposalmaster", "id, enumtype, enumid, name", 2, 2, 2, "Revised")
        Insert("mst_proposalmaster", "id, enumtype, enumid, name", 3, 5, 1, "Residential")

        Dim loRows = Rows(moReports.GetObjectValues(2))

        Assert.Equal({"New", "Revised"}, Col(loRows, "Name").OrderBy(Function(s) s).ToArray())
    End Sub

    <Fact>
    Public Sub GetSanctionData_SumsFlatsFloorsHeightAndArea()
        Sanctions()

        ' GetSanctionData gives one summary row for proposal 1, built from plot 1's two buildings
        ' and three floors.
        Dim loRow = Rows(moReports.GetSanctionData(1)).Single()

        ' TotalFlats is 2 + 2 + 1 = 5 units, TotalFloor counts the three floor rows, the maximum
        ' height is Wing B's 21, and the floor area is 100 + 100 + 80 = 280.
        Assert.Equal(5, CInt(loRow("TotalFlats")))
        Assert.Equal("3", loRow("TotalFloor"))
        Assert.Equal(21D, CDec(loRow("MaxBuildingHeight")))
        Assert.Equal(280D, CDec(loRow("FloorArea")))
    End Sub

    <Fact>
    Public Sub GetSanctionFileDetails_ListsTheFloorsOfProposalsApprovedInTheRange()
        Proposals() : Sanctions() : Locations()

        ' The approval dates decide the range: proposal 1 was approved on 1 Mar 2024 and is kept,
        ' while proposal 2 was approved on 1 Mar 2023 and is dropped. Each of plot 1's three
        ' floors becomes one row.
        Dim loRows = Rows(moReports.GetSanctionFileDetails(New Date(2024, 2, 1), New Date(2024, 3, 31), msOrgShortName:="PMC"))

        Assert.Equal({"1", "2", "3"}, Col(loRows, "FloorId"))
        Assert.Equal({"Ground", "First", "Ground"}, Col(loRows, "FloorName"))
        Assert.Equal({"Residential", "Residential", "Commercial"}, Col(loRows, "BuildingUse"))
        Assert.Equal("Residential", loRows(0)("PlotUse"))
        ' BuildingFSI 2 equals the use FSIs 1.2 + 0.8 of plot 1's two buildings. FloorCount 3 and
        ' TotalFlats 5 are whole-proposal figures, while TotalFlats1 is the 2 units of this floor
        ' alone.
        Assert.Equal(2D, CDec(loRows(0)("BuildingFSI")))
        Assert.Equal(3, CInt(loRows(0)("FloorCount")))
        Assert.Equal(5, CInt(loRows(0)("TotalFlats")))
        Assert.Equal(2, CInt(loRows(0)("TotalFlats1")))
        Assert.Equal("In Process", loRows(0)("ProposalStatus"))
        Assert.Equal("05/03/2024", loRows(0)("CCDate"))
        Assert.Equal(New Date(2024, 1, 2), CDate(loRows(0)("ScrutinyDate")))

        ' By inward date, proposal 2 (in January) has no CC: its CCDate falls back to 1/1/1900.
        loRows = Rows(moReports.GetSanctionFileDetails(New Date(2024, 1, 1), New Date(2024, 1, 31), "BP.ProposalID = 2", Reports.DateType.InwardDate))
        Assert.Equal({"Shop"}, Col(loRows, "UnitName"))
        Assert.Equal("01/01/1900", loRows(0)("CCDate"))
        ' Plot 2 has no scrutiny date, so the 1 Jan 1900 fallback shows here as well.
        Assert.Equal(New Date(1900, 1, 1), CDate(loRows(0)("ScrutinyDate")))
    End Sub

    <Fact>
    Public Sub GetSanctionFileDetails_Old_ListsTheFloorsOfEachBuilding()
        Proposals() : Sanctions()

        ' The old variant gives one row per floor too, but it reports the building name and the
        ' resi_fsi of the sanction building (1.1 for Wing A) in place of the summed use FSI.
        Dim loRows = Rows(moReports.GetSanctionFileDetails_Old(New Date(2024, 2, 1), New Date(2024, 3, 31)))

        Assert.Equal({"1", "2", "3"}, Col(loRows, "FloorID"))
        Assert.Equal({"Wing A", "Wing A", "Wing B"}, Col(loRows, "UnitName"))
        Assert.Equal(1.1D, CDec(loRows(0)("Resi_FSI")))
        Assert.Equal("Residential", loRows(0)("PlotUse"))
    End Sub

    ' Proposal 1 is pending at officer 72 (the last flow), proposal 2 is approved.
    Private Shared Sub Inward()
        ' Inward refills the proposals and locations itself, then adds the message, flow, officer,
        ' annexure, status and colony rows that the inward reports join.
        Proposals() : Locations()
        Reset("message", "message_flow_target", "message$document", "person", "designation", "bp_proposal_annexurea1", "bp_proposal_annexurea2", "bp_proposal_status", "bp_colony_plots", "bp_colonymaster")
        ' Message 11 is pending (state 1) with status reason 4. Message 12 is approved (state 3)
        ' with status reason 5. Both have sub type 2.
        Insert("message", "msgid, msgsubtypid, state, statusreason, msgcreatedt", 11, 2, 1, 4, New Date(2024, 2, 5))
        Insert("message", "msgid, msgsubtypid, state, statusreason, msgcreatedt", 12, 2, 3, 5, New Date(2024, 1, 20))
        ' Message 11 has two flows and the later one, flow 2, goes to person 72. Message 12 has
        ' only flow 3, which goes to person 71. Reports pick the officer of the last flow.
        Insert("message_flow_target", "flowid, msgid, targetid, sentdate", 1, 11, 71, New Date(2024, 2, 5))
        Insert("message_flow_target", "flowid, msgid, targetid, sentdate", 2, 11, 72, New Date(2024, 2, 6))
        Insert("message_flow_target", "flowid, msgid, targetid, sentdate", 3, 12, 71, New Date(2024, 1, 21))
        Insert("person", "personid, name, designid", 71, "Clerk$One", 1)
        Insert("person", "personid, name, designid", 72, "Officer$Two", 2)
        Insert("designation", "designationid, designationname", 1, "Clerk")
        Insert("designation", "designationid, designationname", 2, "Engineer")
        Insert("message$document", "docid, remarks, ischeckedout", 11, "ok", 1)
        Insert("message$document", "docid, remarks, ischeckedout", 12, "done", 1)
        For Each liId In {1, 2}
            Insert("bp_proposal_annexurea1", "proposalid, subdivisionlayoutdate", liId, New Date(2024, 2, 7))
            Insert("bp_proposal_annexurea2", "proposalid, depthofinnerchowk", liId, 100D)
            ' The sanction status is set to the proposal id, so proposal 1 gets 1 and proposal 2
            ' gets 2. The sub-type 0 check in OfficerWiseInwardReport depends on this.
            Insert("bp_proposal_status", "proposalid, dwgsubstatus, dwgremark, docreceivedate, sanctionstatus", liId, 1, "fine", New Date(2024, 2, 8), liId)
        Next
        ' The plot id is the text "55", matching proposal 2's gut number, and colony 7 matches
        ' proposal 1's sector 7.
        Insert("bp_colony_plots", "plotid, plotname", "55", "Plot 55")
        Insert("bp_colonymaster", "colonyid, colonyname", 7, "Green Park")
    End Sub

    <Fact>
    Public Sub GetInwardDetailNGMC_ListsPendingProposalsAtTheirLastOfficer()
        Inward()

        ' By default only the pending proposal comes back, so Single() fails if proposal 2 ever
        ' slips in.
        Dim loRow = Rows(moReports.GetInwardDetailNGMC(pdtFromDate:=New Date(2024, 1, 1), pdtToDate:=New Date(2024, 2, 29))).Single()

        Assert.Equal("B1", loRow("BCPNO"))
        ' The officer name keeps the $ as stored, and the designation comes from person 72's
        ' designid 2.
        Assert.Equal("Officer$Two", loRow("OfficerName"))
        Assert.Equal("Engineer", loRow("DesignationName"))
        Assert.Equal("North", loRow("Zone"))
        Assert.Equal("Ward", loRow("Ward"))
        Assert.Equal("In Process", loRow("Status"))
        Assert.Equal("24 Hrs", loRow("SanctionedType"))
        ' Proposal 1's gut number is "other", so the plot shows as "Other - P7".
        Assert.Equal("Other - P7", loRow("PlotNo"))
        Assert.Equal("Green Park", loRow("ColonyName"))
        Assert.Equal("ok", loRow("Remarks"))

        ' All statuses, sorted by inward date: the colony plot of proposal 2 comes from BP_Colony_Plots.
        Dim loRows = Rows(moReports.GetInwardDetailNGMC(pdtFromDate:=New Date(2024, 1, 1), pdtToDate:=New Date(2024, 2, 29), psOffType:="0", psPropStatus:="1,3"))
        Assert.Equal({"T2", "T1"}, Col(loRows, "TempNO"))
        Assert.Equal("Plot 55", loRows(0)("PlotNo"))
        ' By the date the documents were received, with a payment pending.
        Reset("b_proposalchallans")
        Insert("b_proposalchallans", "challanid, proposalid, challantype, paymentstatus", 9, 2, 1, 0)
        loRows = Rows(moReports.GetInwardDetailNGMC(pdtFromDate:=New Date(2024, 2, 8), pdtToDate:=New Date(2024, 2, 8), psOffType:="0", menDateBetween:=Reports.enFiterDateType.Document_receive_in_corporation, menFilterBy:=Reports.enFiterType.DocReceiveDate, blWithPayment:=True))
        Assert.Equal({"T2"}, Col(loRows, "TempNO"))
        ' 24-hour cases within their sanction time (started today), inner chowk of at least 500.
        Reset("message")
        Insert("message", "msgid, msgsubtypid, state, startdate", 11, 2, 1, Date.Today)
        Insert("message", "msgid, msgsubtypid, state, startdate", 12, 2, 1, Date.Today.AddDays(-5))
        ' Proposal 1 now has two annexure-A2 rows, with depths 100 and 600. Exactly one T1 row
        ' comes back, because the 100 row fails the depth filter.
        Insert("bp_proposal_annexurea2", "proposalid, depthofinnerchowk", 1, 600D)
        ' Message 12 started five days before today and falls outside the time allowed, so only T1
        ' is kept. The dates are relative to Date.Today, so the result does not depend on when the
        ' test runs.
        loRows = Rows(moReports.GetInwardDetailNGMC(pdtFromDate:=New Date(2024, 1, 1), pdtToDate:=New Date(2024, 2, 29), psOffType:="0", psSactionedType:="0", psSancTypeForInOut:="1", psZone:="-1"))
        Assert.Equal({"T1"}, Col(loRows, "TempNO"))
    End Sub

    <Fact>
    Public Sub GetDCRCellPaymentPendingBudgetHead_SumsAHeadsAmountsForAProposal()
        Challans()

        ' For proposal 1, head 10 sums authority amounts 50 (challan 100) + 5 (challan 300) = 55.
        ' Head 11 gives 30 from challan 100, while challan 400, with both statuses 0, adds none of
        ' its 9.
        Dim loRows = Rows(moReports.GetDCRCellPaymentPendingBudgetHead(1, "1,2", 1))

        Assert.Equal({"10", "11"}, Col(loRows, "Id"))
        Assert.Equal({"55", "30"}, Col(loRows, "Amount"))
        Assert.Equal("Scrutiny", loRows(0)("Description"))
    End Sub

    <Fact>
    Public Sub B_GetMonthwiseRevenue_SplitsAHeadsRevenueByMonth()
        Challans() : Projects()
        ' The short lambda keeps the twelve from/to dates of the call readable.
        Dim d As Func(Of Integer, Integer, Integer, Date) = Function(y, m, dd) New Date(y, m, dd)

        ' The six from/to pairs are December 2023 through May 2024. Project type "2" keeps project
        ' 1 only, so head 10 gets 5 in December (challan 300, paid 1 Dec) and 50 in February
        ' (challan 100), 55 in all.
        Dim loRow = Rows(moReports.B_GetMonthwiseRevenue(d(2023, 12, 1), d(2023, 12, 31), d(2024, 1, 1), d(2024, 1, 31), d(2024, 2, 1), d(2024, 2, 29), d(2024, 3, 1), d(2024, 3, 31), d(2024, 4, 1), d(2024, 4, 30), d(2024, 5, 1), d(2024, 5, 31), 10, ProjType:="2")).Single()

        Assert.Equal("Scrutiny", loRow("Description"))
        Assert.Equal(55D, CDec(loRow("Amount")))
        ' December holds challan 300's 5 although the challan is dated 30 Nov, so the months are
        ' matched on the payment date.
        Assert.Equal(5D, CDec(loRow("MonthYear1")))
        Assert.Equal(0D, CDec(loRow("MonthYear2")))
        Assert.Equal(50D, CDec(loRow("MonthYear3")))
        Assert.Equal("Scrutiny", loRow("BudgetHead"))

        ' Yearwise: the periods 2023 and 2024; head 11 is charged under its parent head Scrutiny.
        loRow = Rows(moReports.B_GetMonthwiseRevenue(d(2023, 1, 1), d(2023, 1, 1), d(2024, 1, 1), d(2024, 1, 1), d(2030, 1, 1), d(2030, 1, 1), d(2030, 1, 1), d(2030, 1, 1), d(2030, 1, 1), d(2030, 1, 1), d(2030, 1, 1), d(2030, 1, 1), 11, RptType:="2")).Single()
        Assert.Equal(0D, CDec(loRow("MonthYear1")))
        ' Head 11 has only challan 100's 30 in 2024. Challan 400's 9 is unpaid and counts in
        ' neither year.
        Assert.Equal(30D, CDec(loRow("MonthYear2")))
        Assert.Equal("Scrutiny", loRow("BudgetHead"))
    End Sub

    <Fact>
    Public Sub B_GetBudgetHeadWiseFeeCollection_CountsAndTotalsEachHead()
        Challans() : Projects()

        ' February payments give one line each to heads 20 (70), 10 (50) and 11 (30), and by
        ' default they are ordered by description.
        Dim loRows = Rows(moReports.B_GetBudgetHeadWiseFeeCollection(New Date(2024, 2, 1), New Date(2024, 2, 29)))

        Assert.Equal({"Development", "Scrutiny", "Scrutiny Extra"}, Col(loRows, "Description"))
        Assert.Equal({"70", "50", "30"}, Col(loRows, "TotAmount"))
        Assert.Equal({"1", "1", "1"}, Col(loRows, "NoOfRec"))

        ' WithoutChild totals head 11 under head 10; one proposal, leaving out initial fees (type 0).
        loRows = Rows(moReports.B_GetBudgetHeadWiseFeeCollection(New Date(2023, 1, 1), New Date(2024, 2, 29), menBudgetHeadType:=Reports.BudgetHeadType.WithOutChild, iProposalId:=1, pbIsLeaveIntialFee:=True, psSortOnColumn:="Mst1.SortID"))
        Assert.Equal({"Scrutiny"}, Col(loRows, "Description"))
        Assert.Equal(85D, CDec(loRows(0)("TotAmount")))
        Assert.Equal(3, CInt(loRows(0)("NoOfRec")))
        ' A budget list names the top-level heads, whose child lines count toward them.
        Assert.Equal(85D, CDec(Rows(moReports.B_GetBudgetHeadWiseFeeCollection(New Date(2023, 1, 1), New Date(2024, 2, 29), msBudgetID:="10", menBudgetHeadType:=Reports.BudgetHeadType.WithOutChild, iProposalId:=1, pbIsLeaveIntialFee:=True)).Single()("TotAmount")))
        ' A budget list that is no list of numbers is refused.
        Assert.Null(moReports.B_GetBudgetHeadWiseFeeCollection(msBudgetID:="1;drop"))
    End Sub

    <Fact>
    Public Sub B_GetBudgetDetailsNew_ListsHeadLinesOfProjects()
        Challans() : Projects() : Sanctions() : Locations()

        ' Application types 1 and 2 keep both projects. Project 2 has no file number, so T2 shows
        ' in its place.
        Dim loRows = Rows(moReports.B_GetBudgetDetailsNew(sApplicationTyp:="1,2", pdtFromDate:=New Date(2024, 2, 1), pdtToDate:=New Date(2024, 2, 29), psSortOnColumn:="ChallanNo, BudgetID"))

        Assert.Equal({"F1", "F1", "T2"}, Col(loRows, "Fileno"))
        Assert.Equal({"Scrutiny", "Scrutiny Extra", "Development"}, Col(loRows, "Description"))
        ' The locality comes from the created office (4, North) and the location from the location
        ' id (5, South). The applicant name turns person 61's $ into a space.
        Assert.Equal("North", loRows(0)("Locality"))
        Assert.Equal("South", loRows(0)("Location"))
        Assert.Equal("Appl One", loRows(0)("ApplicantName"))
        Assert.Equal("CC1", loRows(0)("CCNO"))
        Assert.Equal("05/03/2024", loRows(0)("CCDate"))
        Assert.Equal("10/01/2024", loRows(0)("InwardDate"))
        Assert.Equal("New", loRows(0)("CaseType"))
        ' ProposedProject shows project type 2 as a number, and PropertyAddress shows the sanction
        ' plot number PL1 and not the proposal's plot number.
        Assert.Equal("2", loRows(0)("ProposedProject"))
        Assert.Equal("PL1", loRows(0)("PropertyAddress"))

        ' WithOutChild rolls up head 11 into 10, and filters the message state of the proposal.
        loRows = Rows(moReports.B_GetBudgetDetailsNew(piProposalStatus:=1, pdtFromDate:=New Date(2024, 2, 1), pdtToDate:=New Date(2024, 2, 29), menBudgetHeadType:=Reports.BudgetHeadType.WithOutChild))
        Assert.Equal({"10"}, Col(loRows, "BudgetID"))
        Assert.Equal(80D, CDec(loRows(0)("AmountByAuthority")))
        Assert.Equal(80D, CDec(Rows(moReports.B_GetBudgetDetailsNew(psBudgetID:="10", pdtFromDate:=New Date(2024, 2, 1), pdtToDate:=New Date(2024, 2, 29), menBudgetHeadType:=Reports.BudgetHeadType.WithOutChild)).Single()("AmountByAuthority")))
        ' Without dates, the file number T2 finds project 2's one rolled-up line. Project 2 has no
        ' sanction row, so its CC date shows as 01/01/1900.
        Assert.Equal("01/01/1900", Rows(moReports.B_GetBudgetDetailsNew(sFileNo:="T2", menBudgetHeadType:=Reports.BudgetHeadType.WithOutChild)).Single()("CCDate"))
    End Sub

    <Fact>
    Public Sub B_GetDynamicBudgets_ReadsThePivotByPaymentDate()
        Reset("vw_pivotrevenuereport", "vw_pivotrevenuereportwithparent")
        ' These views carry a file number and a proposal date in place of the BCP number and
        ' inward date that GetDynamicBudgets reads. No Challans call is made, so every value comes
        ' from the views.
        Dim lsCols = "fileno, challanno, challandate, proposaldate, totalamountbysystem, paymentstatus, challantype, proposaltype, paymentdate, ""scrutiny fee"", ""development charges"""
        For Each lsView In {"vw_pivotrevenuereport", "vw_pivotrevenuereportwithparent"}
            Insert(lsView, lsCols, "F1", "C100", New Date(2024, 2, 1), New Date(2024, 1, 10), 75D, 1, 1, "R", New Date(2024, 2, 3), 80D, 0D)
            Insert(lsView, lsCols, "F2", "C200", New Date(2024, 2, 2), New Date(2024, 1, 11), 70D, 1, 2, "C", New Date(2024, 2, 10), 0D, 70D)
            Insert(lsView, lsCols, "F1", "C300", New Date(2023, 11, 30), New Date(2023, 1, 5), 5D, 1, 1, "R", New Date(2023, 12, 1), 5D, 0D)
        Next

        ' Both February payments are kept when two heads are chosen, since each challan has a
        ' non-zero amount under one of them.
        Dim loRows = Rows(moReports.B_GetDynamicBudgets(New Date(2024, 2, 1), New Date(2024, 2, 29), "[Scrutiny Fee],[Development Charges]"))
        Assert.Equal({"C100", "C200"}, Col(loRows, "ChallanNo").OrderBy(Function(s) s).ToArray())
        ' The InwardDate column is the proposal date from the view, 10 Jan 2024 for C100.
        Assert.Equal(New Date(2024, 1, 10), CDate(loRows.Single(Function(r) CStr(r("ChallanNo")) = "C100")("InwardDate")))

        ' A single-day range on 1 Dec 2023 finds C300 although it is dated 30 Nov, so the range is
        ' matched on payment date.
        loRows = Rows(moReports.B_GetDynamicBudgets(New Date(2023, 12, 1), New Date(2023, 12, 1), "", Reports.BudgetHeadType.WithOutChild))
        Assert.Equal({"C300"}, Col(loRows, "ChallanNo"))
    End Sub

    <Fact>
    Public Sub B_GetSanctionFileDetails_ListsFloorsOfProjectsApprovedInTheRange()
        Projects() : Sanctions()
        ' b_colony_plots is emptied so that no colony plot row left over from an inward test can
        ' join here.
        Reset("b_colony_plots")

        ' Project 1's approval on 1 Mar 2024 is in range and project 2's in 2023 is not. Its three
        ' floors come back with applicant "Appl One" and the CC date of 5 Mar 2024.
        Dim loRows = Rows(moReports.B_GetSanctionFileDetails(New Date(2024, 2, 1), New Date(2024, 3, 31), AuthorutyFlag:=1))

        Assert.Equal({"1", "2", "3"}, Col(loRows, "FloorID"))
        Assert.Equal("Appl One", loRows(0)("ApplicantName"))
        Assert.Equal("05/03/2024", loRows(0)("CCDate"))
        Assert.Equal("Residential", loRows(0)("BuildingUse"))
        Assert.Equal(3, CInt(loRows(0)("FloorCount")))
        Assert.Equal("In Process", loRows(0)("ProposalStatus"))
    End Sub

    <Fact>
    Public Sub B_GetSanctionFileDetails_GivesEachLevelOfTheFilterType()
        Projects() : Sanctions()
        Reset("b_colony_plots")
        ' lfRows runs the same two-project query at a given filter type, so each level can be
        ' compared on the same data.
        Dim lfRows = Function(piType As Reports.enFilterType) Rows(moReports.B_GetSanctionFileDetails(msQueryString:="BP.ProposalID in (1,2)", miFilterTyp:=piType))

        Dim loRows = lfRows(Reports.enFilterType.ProposalData)
        ' At proposal level project 2's file number and CC date stay empty, and its message state
        ' 3 reads "Approved".
        Assert.Equal({"F1", ""}, Col(loRows, "FileNo"))
        Assert.Equal({"05/03/2024", ""}, Col(loRows, "CCDate"))
        Assert.Equal("Approved", loRows(1)("ProposalStatus"))
        loRows = lfRows(Reports.enFilterType.PlotData)
        Assert.Equal({"PL1", "PL2"}, Col(loRows, "PlotNo"))
        ' PlotSubUse was never inserted, so it comes back as 0.
        Assert.Equal(0, CInt(loRows(0)("PlotSubUse")))
        loRows = lfRows(Reports.enFilterType.Building)
        Assert.Equal({"Wing A", "Wing B", "Shop"}, Col(loRows, "UnitName"))
        loRows = lfRows(Reports.enFilterType.Floor)
        ' At floor level all four floors come back, including plot 2's, and UnitNo is the floor's
        ' unit count, 2 for floor 1.
        Assert.Equal({"1", "2", "3", "4"}, Col(loRows, "FloorID"))
        Assert.Equal(2, CInt(loRows(0)("UnitNo")))
    End Sub

    <Fact>
    Public Sub B_GetSanctionDetailsByPropsoalId_ListsTheFloorsOfOneProject()
        Projects() : Sanctions()

        ' Project 1's three floors come back with their building sub uses. Here the applicant name
        ' drops the $ from Appl$One with no space.
        Dim loRows = Rows(moReports.B_GetSanctionDetailsByPropsoalId(1, 1))

        Assert.Equal({"Ground", "First", "Ground"}, Col(loRows, "FloorName"))
        Assert.Equal({"Flats", "Flats", "Shops"}, Col(loRows, "BuildingSubUse"))
        Assert.Equal("ApplOne", loRows(0)("ApplicantName"))
        Assert.Equal("F1", loRows(0)("FileNo"))
        Assert.Equal(3, CInt(loRows(0)("FloorCount")))
        ' The same project with 2 as the second argument gives no rows.
        Assert.Empty(Rows(moReports.B_GetSanctionDetailsByPropsoalId(1, 2)))
    End Sub

    <Fact>
    Public Sub GetSanctionDetailsByPropsoalId_ListsTheFloorsOfOneProposal()
        Proposals() : Sanctions()

        ' Proposal 2 has one floor, in building 3. Its applicant name is architect 51 with the $
        ' removed, and it has no file number.
        Dim loRows = Rows(moReports.GetSanctionDetailsByPropsoalId(2, 1))

        Assert.Equal({"Ground"}, Col(loRows, "FloorName"))
        Assert.Equal("ArchOne", loRows(0)("ApplicantName"))
        Assert.Equal("", loRows(0)("FileNo"))
        Assert.Equal("Commercial", loRows(0)("BuildingUse"))
        ' UnitNo is the 6 units of floor 4, and proposal status 3 reads "Approved".
        Assert.Equal(6, CInt(loRows(0)("UnitNo")))
        Assert.Equal("Approved", loRows(0)("ProposalStatus"))
    End Sub

    <Fact>
    Public Sub CaseWiseInwardReport_ListsProposalsByInwardDate()
        Inward()
        Reset("bppmc_plintcertificate")
        ' Only proposal 2 gets a plinth certificate row, which supplies its application type 2.
        Insert("bppmc_plintcertificate", "proposalid, applicationtype", 2, 2)

        Dim loRows = Rows(moReports.CaseWiseInwardReport(New Date(2024, 1, 1), New Date(2024, 2, 29)))

        ' 20/01/2024 comes before 05/02/2024 although it sorts after it as text.
        Assert.Equal({"T2", "B1"}, Col(loRows, "BCPNO"))
        Assert.Equal({"20/01/2024", "05/02/2024"}, Col(loRows, "INWARDDATE"))
        ' Proposal 2 has empty owner names, so the owner shown is its applicant name. Proposal 1
        ' shows "Asha B Rao".
        Assert.Equal({"Applicant2", "Asha B Rao"}, Col(loRows, "OWNERNAME"))
        Assert.Equal("South", loRows(0)("LOCATIONNAME"))
        Assert.Equal("Approved", loRows(0)("ProposalStatus"))
        Assert.Equal(2, CInt(loRows(0)("ApplicationType")))
        Assert.Equal("Shop", loRows(0)("CaseSubType"))
        Assert.Equal("Revised", loRows(0)("CaseType"))

        ' The raw condition on MSG.StatusReason keeps message 11 (reason 4) and drops message 12
        ' (reason 5).
        Assert.Equal({"B1"}, Col(Rows(moReports.CaseWiseInwardReport(New Date(2024, 2, 1), New Date(2024, 2, 29), msQueryString:="MSG.StatusReason = 4")), "BCPNO"))
    End Sub

    <Fact>
    Public Sub OfficerWiseInwardReport_GivesTheOfficerOfTheLastFlow()
        Inward()

        ' Sub type 2 matches both messages. Each proposal gets the officer of its last flow with
        ' the $ turned into a space: Clerk One (person 71) for proposal 2 and Officer Two (person
        ' 72) for proposal 1.
        Dim loRows = Rows(moReports.OfficerWiseInwardReport(New Date(2024, 1, 1), New Date(2024, 2, 29), piMsgSubType:=2))

        Assert.Equal({"T2", "B1"}, Col(loRows, "BCPNO"))
        Assert.Equal({"Clerk One", "Officer Two"}, Col(loRows, "OfficerName"))
        Assert.Equal("Engineer", loRows(1)("DesignationName"))
        Assert.Equal("Lane 1", loRows(1)("OwnerAddrress"))

        ' Sub type 0 keeps proposals whose sanction status is 2.
        Dim lsCols = "msgid, msgsubtypid, state"
        ' The messages are replaced so that both have sub type 0 and state 1. Only the sanction
        ' status still tells the two proposals apart.
        Reset("message")
        Insert("message", lsCols, 11, 0, 1)
        Insert("message", lsCols, 12, 0, 1)
        Assert.Equal({"T2"}, Col(Rows(moReports.OfficerWiseInwardReport(New Date(2024, 1, 1), New Date(2024, 2, 29), piMsgSubType:=0)), "BCPNO"))
    End Sub

    <Fact>
    Public Sub FileStatusByArea_TotalsPendencyPerOfficerAndArea()
        Locations()
        ' FileStatusByArea reads pre-summed pendency views, so the test fills the views directly,
        ' together with the posts, areas and persons that name each officer.
        Reset("vw_areapendency", "vw_areapendencypcc", "vw_areapendencyocc", "mst_postarea", "mst_post", "person")
        Insert("mst_post", "id", 81)
        Insert("mst_post", "id", 82)
        Insert("mst_postarea", "locationid, postid", 4, 81)
        Insert("mst_postarea", "locationid, postid", 5, 82)
        ' Person 91 holds post 81, which covers area 4 (North). Person 92 holds post 82 for area 5
        ' (South). Both have dept 1 and designation 3.
        Insert("person", "personid, name, postid, deptid, designid", 91, "Ram$Rao", 81, 1, 3)
        Insert("person", "personid, name, postid, deptid, designid", 92, "Sam$Sen", 82, 1, 3)
        Dim lsCols = "areacode, targetpostid, casetype, inwarddate, totalinward, dcrcellpending, inprocess, planapprove, approved, rejectedbybi, rejectedbydcrcell"
        ' Area 4 has two New rows in February 2024 (totals 3 and 2) and a Revised row of 7. Area 5
        ' has one New row from 2023.
        Insert("vw_areapendency", lsCols, 4, 81, "New", New Date(2024, 2, 1), 3, 1, 1, 0, 1, 0, 0)
        Insert("vw_areapendency", lsCols, 4, 81, "New", New Date(2024, 2, 9), 2, 0, 1, 1, 0, 0, 0)
        Insert("vw_areapendency", lsCols, 4, 81, "Revised", New Date(2024, 2, 9), 7, 0, 0, 0, 0, 0, 0)
        Insert("vw_areapendency", lsCols, 5, 82, "New", New Date(2023, 2, 9), 4, 0, 0, 0, 0, 0, 0)
        Dim lsOther = "areacode, targetpostid, casetype, inwarddate, totalinward, inprocess, rejected, approved"
        Insert("vw_areapendencypcc", lsOther, 5, 82, "New", New Date(2024, 2, 3), 2, 1, 0, 1)
        Insert("vw_areapendencyocc", lsOther, 4, 81, "New", New Date(2024, 2, 3), 6, 2, 1, 3)
        ' The occupancy view has two rows for post 81, one in area 4 and one in area 5, so only
        ' the area filter keeps them apart.
        Insert("vw_areapendencyocc", lsOther, 5, 81, "New", New Date(2024, 2, 3), 6, 2, 1, 3)

        ' The case type is passed as a quoted SQL literal. The Revised row and area 5's 2023 row
        ' drop out, leaving Ram Rao alone with 3 + 2 = 5 in total, 1 + 1 = 2 in process and 0 + 1
        ' = 1 plan approved.
        Dim loRow = Rows(moReports.FileStatusByArea(New Date(2024, 2, 1), New Date(2024, 2, 29), miZone:=2, miDeptId:=1, DesignId:=3, msCaseType:="'New'")).Single()

        Assert.Equal("Ram Rao", loRow("OfficerName"))
        Assert.Equal("North", loRow("Area"))
        Assert.Equal(5, CInt(loRow("Total")))
        Assert.Equal(2, CInt(loRow("InProcess")))
        Assert.Equal(1, CInt(loRow("PlanApprove")))

        ' Plinth and occupancy read their own views.
        loRow = Rows(moReports.FileStatusByArea(New Date(2024, 2, 1), New Date(2024, 2, 29), SanctionType:=Reports.enSanctionType.Plinth)).Single()
        Assert.Equal("Sam Sen", loRow("OfficerName"))
        Assert.Equal(1, CInt(loRow("Approved")))
        ' Area 4 keeps only the first occupancy row, with 1 rejected out of 6.
        loRow = Rows(moReports.FileStatusByArea(New Date(2024, 2, 1), New Date(2024, 2, 29), miArea:=4, SanctionType:=Reports.enSanctionType.Occupency)).Single()
        Assert.Equal(1, CInt(loRow("Rejected")))
        Assert.Equal(6, CInt(loRow("Total")))
    End Sub

End Class
