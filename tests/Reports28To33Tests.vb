' The jobs of Reports.28.vb … Reports.33.vb on rows of their own.
Public Class Reports28To33Tests

    ''' <summary>
    ''' xUnit builds a new class instance for each test, so this Reports object is not shared
    ''' between tests. The tables are shared, which is why every test first resets and fills the
    ''' ones it reads.
    ''' </summary>
    Private ReadOnly moReports As New Reports
    Private Shared ReadOnly D0 As Date = #1/1/1900#

    ''' <summary>
    ''' Inserts each array as one row of psTable, in the order given. Each array must list its
    ''' values in the order of psColumns and hold as many values as that list names.
    ''' </summary>
    Private Shared Sub Rows(ByVal psTable As String, ByVal psColumns As String, ParamArray poRows As Object()())
        For Each loRow As Object() In poRows
            Insert(psTable, psColumns, loRow)
        Next
    End Sub

    ' Two proposals (1: file B1 of architect 501, in process; 2: file B2 of architect 502, approved, hard copy not
    ' received), their annexures, documents, flows, buildings and challans.
    Private Shared Sub Seed()
        ' Clears the tables Seed fills, plus record$holiday, which stays empty. Rows added by an
        ' earlier test, such as the extra flow GetEmployeeEfficiency inserts, therefore do not
        ' carry over.
        Reset("record$location", "bppmc_templateproposals", "bp_proposal_annexurea1", "bp_proposal_annexurea2", "bp_proposal_annexureb",
              "message", "message$document", "message_flow", "message_flow_target", "message_flow_attachments", "person", "exp_servicedetails",
              "designation", "bppmc_prevsanctiondata", "bp_sanctiondetails", "bptmc_plotdetails", "bptmc_buildinghead", "bptmc_buildingdetails",
              "bptmc_templatechallan", "bptmc_reconcilchallan", "bptmc_challanbudgetdetails", "bptmc_budgetmaster", "bp_proposalstages", "record$holiday")
        ' The locations form one chain: North (type 2) is the parent of Ward 5 (type 4), which is
        ' the parent of Mouza M1 (type 5). Both proposals point at Mouza M1 through areacode 3 and
        ' at Ward 5 through wardid 2.
        Rows("record$location", "locationid, parentlocationid, locationname, locationtype", {1, Nothing, "North", 2}, {2, 1, "Ward 5", 4}, {3, 2, "Mouza M1", 5})
        ' pahlname holds the hard-copy received date as text: "01/10/2024" for proposal 1 and ""
        ' for proposal 2. The tests expect the empty text to read as 1 Jan 1900. pincode2 is the
        ' value GetDailyCollection shows as ReceivedDate.
        Dim lsCols As String = "proposalid, docid, bcpno, tempno, applicantname, ownerfname, pincode2, architecttypename, plotno, inwarddate, areacode, wardid, casetype, proposaltype, proposedproject, proposalstatus, architectid, casedept, pahmname, pahlname, approvaldate, currentstageid, pahaddress, applicantaddress, ownerpeth, plotarea, revno, sector, casesubtype"
        ' Proposal 1 is B1: case New, status 1, architect 501. Proposal 2 has an empty BCP no., so
        ' reports show T2; it is case Old, status 3, approved 1 Mar, architect 502. The plotarea
        ' values 100 and 200 differ from the annexure areas 150 and 250, which
        ' GetAllSanctionProposal reports.
        Rows("bppmc_templateproposals", lsCols,
             {1, 101, "B1", "T1", "Asha", "Own1", "01/12/2024", "Arch A", "P1", #1/5/2024#, 3, 2, "New", "R", "Res", 1, 501, "G", "2", "01/10/2024", Nothing, 4, "Addr1", "AppAddr1", "999", 100D, 0, 7, 1},
             {2, 102, "", "T2", "", "Own2", "02/12/2024", "Arch B", "P2", #2/5/2024#, 3, 2, "Old", "C", "Com", 3, 502, "G", "1", "", #3/1/2024#, 9, "Addr2", "AppAddr2", "888", 200D, 1, Nothing, Nothing})
        ' The annexure plot areas are 150 and 250. GetAllSanctionProposal shows 150 for B1, and
        ' its "> 200" filter keeps T2 with 250.
        Rows("bp_proposal_annexurea1", "proposalid, plotactualarea, plotzone, howmanytrees, fststreetpescribedwidth, existingwidthstreet", {1, 150D, 80D, 120D, 1.5D, 9D}, {2, 250D, 90D, 220D, 2D, 12D})
        Rows("bp_proposal_annexurea2", "proposalid, totalnooftenements, heightofbuilding", {1, 4, 10D}, {2, 6, 15D})
        Rows("bp_proposal_annexureb", "proposalid", {1}, {2})
        Rows("bppmc_prevsanctiondata", "proposalid, grossplotareamini, consumedfsi, zonename", {1, 0D, 0D, ""})
        ' Only proposal 2 has sanction details. Its ccno CC2 and totalresi_nonresi 230 come back
        ' as CCNo and BuiltupArea.
        Rows("bp_sanctiondetails", "proposalid, plintharea, totalresi_nonresi, ccno, ccdate", {2, 95D, 230D, "CC2", #3/5/2024#})
        ' Proposal 1 has two plot-detail actions. RoadWidthAsperSite is expected as 7, the value
        ' of action 2, not 6.
        Rows("bptmc_plotdetails", "proposalid, actionid, roadwidth", {1, 1, 6D}, {1, 2, 7D}, {2, 1, 0D})
        Rows("bptmc_buildinghead", "buildingheadid, proposalid, areazone", {1, 1, "Residential"}, {2, 2, "Commercial"})
        ' Building head 1 (proposal 1) has two rows. The expected metrics are height 12 and floors
        ' 4, both from the second row, and flats 6, the sum 4 + 2. Head 2 belongs to proposal 2,
        ' with 6 floors and use Comm.
        Rows("bptmc_buildingdetails", "buildingheadid, buildinguse, buildingheight, nooffloors, noofflats", {1, "Resi", 9.5D, 3, 4}, {1, "Resi", 12D, 4, 2}, {2, "Comm", 20D, 6, 0})
        ' Each msgid equals a proposal's docid (101, 102), and msgsrcid is its architect (501,
        ' 502). This links files, flows and architects.
        Rows("message", "msgid, msgclsid, msgsubclsid, msgtypid, msgsubtypid, msgsrcid, state", {101, 6, 1, 3, 0, 501, 1}, {102, 6, 1, 3, 0, 502, 2})
        Rows("message$document", "docid", {101}, {102})
        ' Message 101 has two .dwg files and one .pdf, and Dwgcount is expected as 2.
        Rows("message_flow_attachments", "msgid, attachedfilename", {101, "a.dwg"}, {101, "b.dwg"}, {101, "c.pdf"})
        ' The $ in names and addresses is expected as a space in some reports ("Arch One", "Lane
        ' 1"). It is dropped in the GetArchitectWiseProposal address ("Lane1"). Officers 601 and
        ' 602 sit on posts 61 and 62.
        Rows("person", "personid, postid, personsubclsid, designid, name, address, mobile, registrationno, pannumber",
             {501, 0, 6, 0, "Arch$One", "Lane$1", "111", "REG1", "PAN1"}, {502, 0, 7, 0, "Arch$Two", "Lane$2", "222", "REG2", "PAN2"},
             {601, 61, 2, 14, "Officer$FI", "", "", "", ""}, {602, 62, 2, 8, "Officer$PC", "", "", "", ""})
        ' relievingdate comes back as the architect's ValidityDate.
        Rows("exp_servicedetails", "expid, relievingdate", {501, #12/31/2025#}, {502, #12/31/2026#})
        Rows("designation", "designationid", {14}, {8}, {0})
        ' File 101: with FI (post 61) 10-15 Jan, then with PC (post 62) since 15 Jan. File 102: with FI 6-20 Feb,
        ' back with the architect since 20 Feb, closed on its approval (1 Mar).
        Rows("message_flow", "flowid, msgid, inwarddate, outwarddate", {1, 101, #1/10/2024#, #1/15/2024#}, {2, 101, #1/15/2024#, #1/1/1900 12:00:00 PM#},
             {3, 102, #2/6/2024#, #2/20/2024#}, {4, 102, #2/20/2024#, Nothing})
        ' Flows 1 and 3 go to officer 601 on post 61, and flow 2 goes to 602 on post 62. Flow 4
        ' goes back to architect 502 with post 0.
        Rows("message_flow_target", "msgid, flowid, targetid, targetpostid", {101, 1, 601, 61}, {101, 2, 602, 62}, {102, 3, 601, 61}, {102, 4, 502, 0})
        ' Head 1 (Fees, parentid 0) is the parent of head 2 (Scrutiny Fee, type C) and head 3
        ' (Sanction Fee, type D). Fees itself is type C.
        Rows("bptmc_budgetmaster", "id, parentid, description, budgethead, type", {1, 0, "Fees", "BH1", "C"}, {2, 1, "Scrutiny Fee", "BH2", "C"}, {3, 1, "Sanction Fee", "BH3", "D"})
        ' Challan 11: proposal 1, no. 1001, status 1, verified 8 Jan, 500, head 2, SBI. Challan
        ' 12: proposal 2, no. 1002, status 0, no verification date, 300, head 3, HDFC.
        Rows("bptmc_templatechallan", "challanid, proposalid, challanno, challandate, verificationdate, challanstatus, challantype, totalchallanamount, challanbudgetheadid, paymentmode, payorderno, bankname, branchname",
             {11, 1, 1001, #1/6/2024#, #1/8/2024#, 1, 1, 500D, 2, 1, "PO1", "SBI", "Main"},
             {12, 2, 1002, #2/6/2024#, Nothing, 0, 2, 300D, 3, 2, "", "HDFC", "East"})
        ' Challan 11 splits into 200 on head 2 and 300 on head 3, adding up to its 500. Challan 12
        ' puts 300 on head 2. Head 2 therefore totals 200 + 300 = 500, with area 50 + 60 = 110.
        Rows("bptmc_challanbudgetdetails", "challanid, budgetid, amount, area, helplogic", {11, 2, 200D, 50D, "2x100"}, {11, 3, 300D, 0D, "flat"}, {12, 2, 300D, 60D, "3x100"})
        ' Both challans are reconciled: 11 on 9 Jan with 500, and 12 on 7 Feb with 0.
        Rows("bptmc_reconcilchallan", "challanid, receiptno, challanamount, paymentmode, payorderno, bankname, reconciledate", {11, "R11", 500D, 1, "PO1", "SBI", #1/9/2024#}, {12, "R12", 0D, 2, "", "HDFC", #2/7/2024#})
        ' Proposal 1 has two stages of type 3 (11 and 12 Jan), two of type 2 (13 and 14 Jan) and
        ' one of type 11. Proposal 2 has one stage, of type 3.
        Rows("bp_proposalstages", "stageid, proposalid, stagetype, createdon, remarks", {1, 1, 3, #1/11/2024#, "obj 1"}, {2, 1, 3, #1/12/2024#, "obj 2"},
             {3, 1, 2, #1/13/2024#, "sc 1"}, {4, 1, 2, #1/14/2024#, "sc 2"}, {5, 1, 11, #1/16/2024#, "s11"}, {6, 2, 3, #2/7/2024#, "other"})
    End Sub

    <Fact>
    Public Sub GetDetailScrutinyRevenue_ListsTheHeadLinesOfPaidChallans()
        Seed()
        ' The call asks for budget 2, status 1, January. Challan 12 has status 0 and a February
        ' date, so only challan 11 remains. Only its 200 line on head 2 counts, not its 500 total.
        ' LocationName comes from areacode 3.
        Dim loRows = Db.Rows(moReports.GetDetailScrutinyRevenue(2, 1, #1/1/2024#, #1/31/2024#))
        Assert.Equal("B1", loRows.Single()("BCPNO"))
        Assert.Equal(200D, CDec(loRows(0)("Amount")))
        Assert.Equal("Mouza M1", loRows(0)("LocationName"))
    End Sub

    <Fact>
    Public Sub GetScrutinyRevenue_TotalsAllStatuses()
        Seed()
        ' Status -1 takes both challans. Head 2's lines give Amount 200 + 300 = 500 and Area 50 +
        ' 60 = 110, over two proposals.
        Dim loTotal = Db.Rows(moReports.GetScrutinyRevenue(2, -1, #1/1/2024#, #2/29/2024#)).Single()
        Assert.Equal(2, CInt(loTotal("TotalInward")))
        Assert.Equal(500D, CDec(loTotal("Amount")))
        Assert.Equal(110D, CDec(loTotal("Area")))
    End Sub

    <Fact>
    Public Sub GetDailyCollection_SumsVerifiedChallansPerParentHead()
        Seed()
        ' Status "1" keeps only challan 11. Its lines on heads 2 and 3 roll up to their parent
        ' Fees as 200 + 300 = 500. The "C" filter passes because Fees is type C, even though head
        ' 3 is type D.
        Dim loRows = Db.Rows(moReports.GetDailyCollection("1", #1/1/2024#, #1/31/2024#, "C"))
        Dim loRow = loRows.Single()
        Assert.Equal("B1", loRow("FileNo"))
        Assert.Equal("Fees", loRow("Description"))
        Assert.Equal(500D, CDec(loRow("TotAmount")))
        Assert.Equal("01/12/2024", loRow("ReceivedDate"))
        Assert.Equal("R11", loRow("ReceiptNo"))
        ' With no status the head type still filters: no head of type D is booked.
        Assert.Empty(Db.Rows(moReports.GetDailyCollection(pdtFromDate:=#1/1/2024#, pdtToDate:=#1/31/2024#, msType:="D")))
    End Sub

    <Fact>
    Public Sub GetDailyCollection_KeepsTheWholeNumbersOfTheStatusList()
        Seed()
        ' The non-numeric item in each status list is dropped. "x, 1" keeps status 1 and finds B1.
        ' "0 ,y" keeps 0, whose only challan, 12, has no verification date, and the result is
        ' expected empty.
        Assert.Equal({"B1"}, Col(moReports.GetDailyCollection("x, 1", #1/1/2024#, #12/31/2024#), "FileNo"))
        Assert.Empty(Db.Rows(moReports.GetDailyCollection("0 ,y", #1/1/2024#, #12/31/2024#)))
        ' The head type filters too: no challan head of type D is booked on a parent of type D.
        Assert.Empty(Db.Rows(moReports.GetDailyCollection("0,1", #1/1/2024#, #12/31/2024#, "D")))
    End Sub

    <Fact>
    Public Sub GetBudgetsDynamic_ReadsThePivotOfEitherHeadType()
        ' The pivot views are read as they stand, so this test fills them directly instead of
        ' calling Seed.
        Reset("vw_pivotrevenuereport", "vw_pivotrevenuereportwithparent")
        Dim lsCols As String = "bcpno, challanno, challandate, totalchallanamount, inwarddate, challanstatus, paymentdate, receiptno, ownername, challantype, areacode, scrutinyfees, sanctionfees"
        Rows("vw_pivotrevenuereport", lsCols, {"B1", 1001, #1/6/2024#, 500D, #1/5/2024#, 1, #1/9/2024#, "R11", "Own1", 1, 3, 200D, 300D},
             {"B2", 1002, #2/6/2024#, 300D, #2/5/2024#, 1, #2/9/2024#, "R12", "Own2", 1, 3, 0D, 0D},
             {"B3", 1003, #3/6/2024#, 100D, #3/5/2024#, 0, #5/9/2024#, "R13", "Own3", 1, 4, 100D, 0D})
        Rows("vw_pivotrevenuereportwithparent", lsCols, {"B9", 1009, #1/6/2024#, 500D, #1/5/2024#, 1, #1/9/2024#, "R19", "Own9", 1, 3, 0D, 900D})
        ' B3 fails both PAID (status 0) and area "3" (it is area 4). B2 differs from B1 only in
        ' having 0 in both listed fee columns, yet it is expected out. B1 keeps its SanctionFees
        ' of 300.
        Dim loData = moReports.GetBudgetsDynamic(#1/1/2024#, #3/31/2024#, "ScrutinyFees,SanctionFees", Reports.BudgetHeadType.WithChild, Reports.ChallanPaymentStatus.PAID, "3", "BCPNO", Reports.SortOrd.DESCENDING)
        Assert.Equal({"B1"}, Col(loData, "BCPNO"))
        Assert.Equal(300D, CDec(Db.Rows(loData)(0)("SanctionFees")))
        ' Without budget-head columns (the default) and on the parent heads.
        Assert.Equal({"B9"}, Col(moReports.GetBudgetsDynamic(menBudgetHeadType:=Reports.BudgetHeadType.WithoutChild), "BCPNO"))
        ' With every filter at its default, all three rows of the child-head view come back. This
        ' includes B3 from March with status 0 and area 4. They are sorted by ChallanNo: 1003,
        ' 1002, 1001.
        Assert.Equal({"B3", "B2", "B1"}, Col(moReports.GetBudgetsDynamic(psSortOnColumn:="ChallanNo", SortBy:=Reports.SortOrd.DESCENDING), "BCPNO"))
    End Sub

    <Fact>
    Public Sub GetBudgetHeadDetails_ChildAndParentHeads()
        Seed()
        ' Case New, paid and January leave only challan 11. Its two head lines come back as one
        ' row each, sorted 200 then 300. Dates are shown day first, so inward date 5 Jan reads
        ' "05/01/2024". Zone and ward names come from areacode 3 and wardid 2.
        Dim loData = moReports.GetBudgetHeadDetails(sCaseType:="New", iPaymentStatus:=Reports.ChallanPaymentStatus.PAID, pdtFromDate:=#1/1/2024#, pdtToDate:=#1/31/2024#, psSortOnColumn:="BudgetAmount")
        Assert.Equal({"200", "300"}, Col(loData, "BudgetAmount"))
        Dim loRow = Db.Rows(loData)(0)
        Assert.Equal("B1", loRow("BCPNO"))
        Assert.Equal("05/01/2024", loRow("InwardDate"))
        Assert.Equal("Mouza M1", loRow("ZoneName"))
        Assert.Equal("Ward 5", loRow("WardName"))
        ' Parent heads: the file without a BCP no. shows its temporary no.; budget 1 is the parent of 2 and 3.
        Dim loParent = moReports.GetBudgetHeadDetails(sCaseType:="New,Old", psBudgetID:="1", menBudgetHeadType:=Reports.BudgetHeadType.WithoutChild, psSortOnColumn:="ChallanNo", SortBy:=Reports.SortOrd.DESCENDING)
        ' No payment-status filter applies here, so both challans count. In descending order 1002
        ' (T2) comes first, then 1001 twice for its two lines. Each line is reported under its
        ' parent head 1.
        Assert.Equal({"T2", "B1", "B1"}, Col(loParent, "BCPNO"))
        Assert.Equal({"1", "1", "1"}, Col(loParent, "BudgetID"))
    End Sub

    <Fact>
    Public Sub GetAllSanctionProposal_ListsProposalsWithTheirMetrics()
        Seed()
        ' Only B1 falls in 2024, with its received date taken from pahlname "01/10/2024". Proposal
        ' 2 has no hard copy and so a 1900 date.
        Dim loData = moReports.GetAllSanctionProposal(#1/1/2024#, #12/31/2024#, msOrderBy:="FileNo")
        Assert.Equal({"B1"}, Col(loData, "FileNo"))
        Dim loRow = Db.Rows(loData)(0)
        Assert.Equal(#1/10/2024#, CDate(loRow("ReceivedDate")))
        Assert.Equal("Resi", loRow("BuildingUse"))
        Assert.Equal("4", loRow("NoOfFloors"))
        Assert.Equal(12D, CDec(loRow("BuildingHeight")))
        Assert.Equal(7D, CDec(loRow("RoadWidthAsperSite")))
        Assert.Equal(6, CInt(loRow("NoOfFlats")))
        Assert.Equal("Residential", loRow("Landuse"))
        Assert.Equal(150D, CDec(loRow("PlotArea")))
        ' Hard copy not received: its received date is 1900 (an empty string to T-SQL), so only the default range finds it.
        Dim loOld = moReports.GetAllSanctionProposal(#1/1/1900#, #1/1/1900#, menHardCopyReceived:=Reports.HardCoprReceived.NotReceived, msPlotArea:="> 200", msNoofFloors:="= 6", msBuildingUse:="'Comm'")
        ' Each filter argument carries its own operator or quotes, and all match proposal 2:
        ' annexure area 250 > 200, 6 floors, use 'Comm'.
        Assert.Equal({"T2"}, Col(loOld, "FileNo"))
        Assert.Equal("CC2", Db.Rows(loOld)(0)("CCNo"))
        Assert.Equal(230D, CDec(Db.Rows(loOld)(0)("BuiltupArea")))
    End Sub

    <Fact>
    Public Sub GetBDARejectedFileNo_TakesTheLatestActionDetail()
        Reset("bp_proposalactions", "bp_proposalactiondetails")
        Rows("bp_proposalactions", "proposalactionid, proposalid, stagetype", {1, 7, 6}, {2, 7, 5}, {3, 8, 6})
        Rows("bp_proposalactiondetails", "detailid, proposalactionid, startdate, enddate, fileno", {1, 1, #1/1/2024#, #1/2/2024#, "F1"}, {2, 1, #1/3/2024#, #1/4/2024#, "F2"}, {3, 2, #1/5/2024#, #1/6/2024#, "F3"}, {4, 3, #1/5/2024#, #1/6/2024#, "F4"})
        ' Proposal 7 with stage type 6 matches only action 1; action 2 is type 5 and action 3
        ' belongs to proposal 8. Of action 1's two details, the later one (detail 2, starting 3
        ' Jan) is expected.
        Dim loRow = Db.Rows(moReports.GetBDARejectedFileNo(7, 6)).Single()
        Assert.Equal("F2", loRow("FileNo"))
        Assert.Equal(#1/3/2024#, CDate(loRow("StartDate")))
    End Sub

    <Fact>
    Public Sub GetAmountByBudgetHead_SumsTheChallansOfAHead()
        Seed()
        ' Challan 11 names head 2 as its own budget head and totals 500. So head 2 gives Scrutiny
        ' Fee with 500, plus SBI and PO1 from the challan. Head 3 carries a 300 line on challan
        ' 11, yet the call for it is expected empty.
        Dim loHead = Db.Rows(moReports.GetAmountByBudgetHead(1, "2", "1")).Single()
        Assert.Equal("Scrutiny Fee", loHead("Description"))
        Assert.Equal(500D, CDec(loHead("Amount")))
        Assert.Equal("SBI", loHead("BankCode"))
        Assert.Equal("PO1", loHead("ScrollNo"))
        Assert.Empty(Db.Rows(moReports.GetAmountByBudgetHead(1, "3")))
    End Sub

    <Fact>
    Public Sub GetAmountByParentBudgetHead_SumsPerParentHead()
        Seed()
        ' Head 1 is the parent of challan 11's head 2, giving Fees with 500. No head has id 0, so
        ' "0" finds nothing.
        Dim loParent = Db.Rows(moReports.GetAmountByParentBudgetHead(1, "1")).Single()
        Assert.Equal("Fees", loParent("Description"))
        Assert.Equal(500D, CDec(loParent("Amount")))
        Assert.Empty(Db.Rows(moReports.GetAmountByParentBudgetHead(1, "0")))
    End Sub

    <Fact>
    Public Sub GetAmountByBudgetId_SumsPerBudgetId()
        Seed()
        ' Each of challan 11's two heads gives its own line amount. The test sorts by BudgetId
        ' because row order is not part of the expectation.
        Dim loById = moReports.GetAmountByBudgetId(1, "All", "2,3")
        Assert.Equal({"200", "300"}, Db.Rows(loById).OrderBy(Function(r) CInt(r("BudgetId"))).Select(Function(r) CDec(r("Amount")).ToString()).ToArray())
    End Sub

    <Fact>
    Public Sub GetChallanDetailsTMC_ListsReconciledChallansOfThePeriod()
        Seed()
        ' Only challan 1001 is dated and reconciled in January; 1002 belongs to February.
        ' OwnerName shows applicantname "Asha" rather than ownerfname.
        Dim loRow = Db.Rows(moReports.GetChallanDetailsTMC(#1/1/2024#, #1/31/2024#, "1001,1002")).Single()
        Assert.Equal("B1", loRow("BCPNo"))
        Assert.Equal("Asha", loRow("OwnerName"))
        Assert.Equal(500D, CDec(loRow("PaidAmount")))
        ' Without an applicant name the owner is shown.
        Assert.Equal("Own2", Db.Rows(moReports.GetChallanDetailsTMC(#2/1/2024#, #2/29/2024#)).Single()("OwnerName"))
    End Sub

    <Fact>
    Public Sub GetAmountByBudgetIdAMC_ShowsHeadsWithTheirParents()
        Seed()
        ' Both head lines of challan 11 come back with their parent's description and their own
        ' area and helplogic. Ordered by BudgetId, row 0 is head 2 with area 50.
        Dim loRows = Db.Rows(moReports.GetAmountByBudgetIdAMC(1, "1", "-1", "C,D", 11)).OrderBy(Function(r) CInt(r("BudgetId"))).ToArray()
        Assert.Equal(2, loRows.Length)
        Assert.Equal("Fees", loRows(0)("ParentDescription"))
        Assert.Equal(50D, CDec(loRows(0)("Area")))
        Assert.Equal("2x100", loRows(0)("HelpLogic"))
        ' msBudgetTyp "D" keeps only head 3, Sanction Fee.
        Assert.Equal("Sanction Fee", Db.Rows(moReports.GetAmountByBudgetIdAMC(1, msBudgetTyp:="D")).Single()("Description"))
    End Sub

    <Fact>
    Public Sub GetEmployeeEfficiency_ListsFlowsPerOfficer()
        Seed()
        ' B1 comes back to FI (post 61) on 20 Jan, 5 days after it went to PC.
        Insert("message_flow", "flowid, msgid, inwarddate, outwarddate", 5, 101, #1/20/2024#, #1/22/2024#)
        Insert("message_flow_target", "msgid, flowid, targetid, targetpostid", 101, 5, 601, 61)
        ' File 101 now has three January flows: flow 1 (FI, 10-15 Jan), flow 2 (PC, from 15 Jan)
        ' and flow 5 (FI, 20-22 Jan). Sorted by post they read 61, 61, 62.
        Dim loData = moReports.GetEmployeeEfficiency(#1/1/2024#, #1/31/2024#, msCaseType:="'New'")
        Assert.Equal({"61", "61", "62"}, Col(loData, "TARGETPOSTID"))
        ' Sorted by inward date, the rows are flows 1, 2 and 5.
        Dim loRows = Db.Rows(loData).OrderBy(Function(r) CDate(r("InwardDate"))).ToArray()
        Assert.Equal("Officer FI", loRows(0)("Name"))
        ' Flow 1 was disposed after 15 - 10 = 5 days and is closed, so it has no pending days. Its
        ' ComplianceDate is flow 5's inward date, 20 Jan, when the file came back to the same
        ' post.
        Assert.Equal(5, CInt(loRows(0)("DisposeDays")))
        Assert.True(IsDBNull(loRows(0)("PendingDays")))
        Assert.Equal(#1/20/2024#, CDate(loRows(0)("ComplianceDate")))
        Assert.Equal("Officer PC", loRows(1)("PresentPosition"))
        ' Flow 2 has a 1 Jan 1900 outward date and is expected to count as open. It has no dispose
        ' days, and its pending days run from 15 Jan to the current date, well over 300.
        Assert.True(IsDBNull(loRows(1)("DisposeDays")))
        Assert.True(CInt(loRows(1)("PendingDays")) > 300)
        Assert.Equal(#1/20/2024#, CDate(loRows(1)("ReturnedDate")))
        ' PresentPosition follows the flows: row 1 shows the PC officer and row 2 the FI officer.
        Assert.Equal("Officer FI", loRows(2)("PresentPosition"))
        Assert.Equal("Resi", loRows(0)("BuildingUse"))
        ' The day and count filters.
        Assert.Equal({"61", "61"}, Col(moReports.GetEmployeeEfficiency(#1/1/2024#, #1/31/2024#, msDisposeDays:="> 0", msNoOfObjections:="= 2", msNoOfShowCouse:="= 2"), "TARGETPOSTID"))
        ' Only the open PC flow has pending days, and proposal 1's 4 floors pass "> 3".
        Assert.Equal({"62"}, Col(moReports.GetEmployeeEfficiency(#1/1/2024#, #1/31/2024#, msPendingDays:="> 0", msNoofFloors:="> 3"), "TARGETPOSTID"))
    End Sub

    <Fact>
    Public Sub GetProposalMouza_ListsTheMouzasOfThePeriod()
        SeedMouzaWise()
        ' The M2 row is dated June, so a January range finds only M1.
        Assert.Equal({"M1"}, Col(moReports.GetProposalMouza(#1/1/2024#, #1/31/2024#), "Mouza"))
        Assert.Equal({"M1", "M2"}, Col(moReports.GetProposalMouza(#1/1/2024#, #12/31/2024#), "Mouza"))
    End Sub

    Private Shared Sub SeedMouzaWise()
        Reset("vw_genrptmouzawise")
        Dim lsCols As String = "areacode, mouza, casetype, buildinguse, proposaltype, proposedproject, nooffloors, noofflats, floorcount, totalreceived, totalapproved, totalobjection, totalshowcause, totalrejected, totalpending, proposaldate, inwarddate, architectid, pahlname, division, proposalstatus"
        Rows("vw_genrptmouzawise", lsCols, {3, "M1", "New", "Resi", "R", "Res", "G+2", 4, 3, 1, 0, 1, 0, 0, 1, #1/5/2024#, #1/5/2024#, 501, "01/10/2024", 2, 1},
             {3, "M1", "New", "Resi", "R", "Res", "G+2", 2, 3, 1, 1, 0, 0, 0, 0, #1/7/2024#, #1/7/2024#, 502, "", 2, 3},
             {4, "M2", "Old", "Comm", "C", "Com", "G+1", 1, 2, 1, 0, 0, 0, 1, 0, #6/7/2024#, #6/7/2024#, 502, "", 2, 2})
    End Sub

    <Fact>
    Public Sub GetProposalDeatilsByMouza_CountsPerMouza()
        SeedMouzaWise()
        ' Case New leaves the two M1 rows, both with floorcount 3 > 2. They give dwellings 4 + 2 =
        ' 6, received 1 + 1 = 2 and approved 0 + 1 = 1. With hard copy received, only the first
        ' row (its pahlname holds a date) stays, giving 4.
        Dim loRow = Db.Rows(moReports.GetProposalDeatilsByMouza(#1/1/2024#, #12/31/2024#, msCaseType:="'New'", msNoofFloors:="> 2")).Single()
        Assert.Equal(6, CInt(loRow("Totaldwelling")))
        Assert.Equal(2, CInt(loRow("TotalReceived")))
        Assert.Equal(1, CInt(loRow("TotalApproved")))
        ' Hard copy received, and the status filter.
        Assert.Equal(4, CInt(Db.Rows(moReports.GetProposalDeatilsByMouza(#1/1/2024#, #12/31/2024#, menHardCopyReceived:=Reports.HardCoprReceived.Received)).Single()("Totaldwelling")))
        ' Only the M2 row has proposalstatus 2.
        Assert.Equal({"M2"}, Col(moReports.GetProposalDeatilsByMouza(#1/1/2024#, #12/31/2024#, psProposalStatus:="2"), "Mouza"))
    End Sub

    <Fact>
    Public Sub GetProposalDeatilsByArchitect_CountsPerArchitect()
        Seed()
        ' Seed supplies the person and service rows that give the architect's name, address and
        ' validity date.
        Reset("vw_genrptarchitectwise")
        Dim lsCols As String = "architectid, areacode, casetype, buildinguse, proposaltype, proposedproject, nooffloors, noofflats, floorcount, totalreceived, totalapproved, totalobjection, totalshowcause, totalrejected, totalpending, proposaldate, pahlname, division, proposalstatus"
        Rows("vw_genrptarchitectwise", lsCols, {501, 3, "New", "Resi", "R", "Res", "G+2", 4, 3, 1, 0, 1, 0, 0, 1, #1/5/2024#, "x", 2, 1},
             {501, 3, "New", "Resi", "R", "Res", "G+2", 2, 3, 1, 1, 0, 0, 0, 0, #1/8/2024#, "x", 2, 3},
             {502, 3, "New", "Resi", "R", "Res", "G+2", 1, 3, 1, 1, 0, 0, 0, 0, #1/8/2024#, "", 2, 3})
        ' Architect 501's two rows have 4 and 2 flats, both above 1. Architect 502's single row
        ' has 1 flat. So only 501 remains, with 2 received.
        Dim loData = moReports.GetProposalDeatilsByArchitect(#1/1/2024#, #1/31/2024#, msNoofDewelling:="> 1", msMouza:="3")
        Dim loRow = Db.Rows(loData).Single()
        Assert.Equal("Arch One", loRow("Name"))
        Assert.Equal("Lane 1", loRow("Address"))
        Assert.Equal(2, CInt(loRow("TotalReceived")))
        Assert.Equal(#12/31/2025#, CDate(loRow("ValidityDate")))
        ' Only 502's row has an empty pahlname, so it alone counts as hard copy not received.
        Assert.Equal({"502"}, Col(moReports.GetProposalDeatilsByArchitect(#1/1/2024#, #1/31/2024#, menHardCopyReceived:=Reports.HardCoprReceived.NotReceived), "ArchitectId"))
    End Sub

    <Fact>
    Public Sub GetChallanAmountByBank_SumsPerBankAndHead()
        Seed()
        ' Challan 11 passes every filter: area 3, building height 12 > 10 and a plot area above
        ' 100. DepositDate is its verification date, 8 Jan, shown day first. The amount rolls up
        ' to Fees, and the mouza name comes from areacode 3.
        Dim loRow = Db.Rows(moReports.GetChallanAmountByBank(#1/1/2024#, #1/31/2024#, msMouza:="3", msPlotArea:="> 100", msBuildingHeight:="> 10")).Single()
        Assert.Equal("SBI", loRow("BankName"))
        Assert.Equal("08/01/2024", loRow("DepositDate"))
        Assert.Equal(500D, CDec(loRow("Amount")))
        Assert.Equal("Fees", loRow("Description"))
        Assert.Equal("Mouza M1", loRow("Mouza"))
        ' The Old case is proposal 2, whose challan falls in February.
        Assert.Empty(Db.Rows(moReports.GetChallanAmountByBank(#1/1/2024#, #1/31/2024#, msCaseType:="'Old'")))
    End Sub

    <Fact>
    Public Sub GetAmountByMouza_SumsPerParentHeadAndStatus()
        Seed()
        ' Proposal 2's received date is 1900, outside 2024, so only challan 11 is summed: 500
        ' under Fees, with status 1.
        Dim loRows = Db.Rows(moReports.GetAmountByMouza("3", "'New','Old'", "All", "-1", #1/1/2024#, #12/31/2024#, "501,502"))
        Dim loRow = loRows.Single()
        Assert.Equal("Fees", loRow("Description"))
        Assert.Equal(500D, CDec(loRow("Amount")))
        Assert.Equal(1, CInt(loRow("ChallanStatus")))
        ' The file without a hard copy (received 1900) is found with the whole range.
        Assert.Equal(300D, CDec(Db.Rows(moReports.GetAmountByMouza(psChallanStatus:="0", pdtFromDate:=#1/1/1900#, pdtToDate:=#12/31/2024#)).Single()("Amount")))
    End Sub

    <Fact>
    Public Sub GetBankwiseFee_SumsFeesPerBankAndDay()
        Reset("vw_sumrevenuereport")
        Dim lsCols As String = "banknm, branchnm, depositdate, countscrutiny, scrutinyfees, countsanctionfees, sanctionfees, proposalstatus, casetype, plotarea, wardid"
        ' The rows are two SBI lines on 8 Jan with plot areas 150 and 120, one HDFC line with area
        ' 50, and one SBI line in March.
        Rows("vw_sumrevenuereport", lsCols, {"SBI", "Main", #1/8/2024#, 1, 100D, 0, 0D, 1, "New", 150D, 2}, {"SBI", "Main", #1/8/2024#, 1, 50D, 1, 70D, 1, "New", 120D, 2},
             {"HDFC", "East", #1/9/2024#, 1, 10D, 0, 0D, 1, "Old", 50D, 2}, {"SBI", "Main", #3/8/2024#, 1, 99D, 0, 0D, 1, "New", 150D, 2})
        ' The plot-area filter drops the HDFC line and the range drops March. The two SBI lines of
        ' 8 Jan then merge: count 1 + 1 = 2, scrutiny 100 + 50 = 150, sanction 0 + 70 = 70.
        Dim loData = moReports.GetBankwiseFee(pdtFromDate:=#1/1/2024#, pdtToDate:=#1/31/2024#, msCaseType:="'New','Old'", msPlotArea:="> 100", msDivisionId:="2")
        Dim loRow = Db.Rows(loData).Single()
        Assert.Equal("SBI", loRow("BankName"))
        Assert.Equal("08/01/2024", loRow("DepositDate"))
        Assert.Equal(2, CInt(loRow("countScrutiny")))
        Assert.Equal(150D, CDec(loRow("ScrutinyFees")))
        Assert.Equal(70D, CDec(loRow("SanctionFees")))
    End Sub

    <Fact>
    Public Sub GetArchitectWiseProposal_ListsFilesOfEmpanelledArchitects()
        Seed()
        ' The address joins address, mobile and registration no., each followed by a carriage
        ' return. AfterDays is 5: the hard copy on 10 Jan less the inward date of 5 Jan.
        Dim loData = moReports.GetArchitectWiseProposal(#1/1/2024#, #1/31/2024#, msBuildingUse:="'Resi'", msNoofFloors:="= 4")
        Dim loRow = Db.Rows(loData).Single()
        Assert.Equal("Arch One", loRow("ArchitectName"))
        Assert.Equal("Lane1" & vbCr & "111" & vbCr & "REG1" & vbCr, loRow("Address"))
        Assert.Equal(5, CInt(loRow("AfterDays")))
        Assert.Equal(2, CInt(loRow("Dwgcount")))
        Assert.Equal("B1", loRow("FileNo"))
        Assert.Equal("4", loRow("NoOfFloors"))
        ' The file without a hard copy: its received date is 1900 and it stays out of a 2024 range.
        Assert.Equal({"T2"}, Col(moReports.GetArchitectWiseProposal(#1/1/1900#, #12/31/2024#, psArchitectID:="502"), "FileNo"))
    End Sub

    <Fact>
    Public Sub GetObjectDetailsByProposalId_FirstObjectionLastShowCauseAndStage11()
        Seed()
        ' The remarks come from proposal 1's stages, in this order: the first type-3 remark, the
        ' last type-2 remark, then the type-11 remark.
        Assert.Equal({"obj 1", "sc 2", "s11"}, Col(moReports.GetObjectDetailsByProposalId(1), "Remarks"))
    End Sub

    <Fact>
    Public Sub GetDivisionById_NamesTheAreaOrTheParent()
        Seed()
        ' The second argument picks which ancestor of location 3 to name. The ancestor of type 2
        ' is North, and the one of type 4 is Ward 5.
        Assert.Equal("North", moReports.GetDivisionById("3", 2))
        Assert.Equal("Ward 5", moReports.GetDivisionById("3", 4))
    End Sub

    <Fact>
    Public Sub GetArchitectHistory_SumsAndAveragesPerArchitect()
        SeedArchitectSummary()
        ' The May row of 501 falls outside January, leaving two rows for 501. Days to submit
        ' average (4 + 8) / 2 = 6, and 1 approved out of 2 gives 50.
        Dim loData = moReports.GetArchitectHistory(#1/1/2024#, #1/31/2024#, msCaseType:="'New','Old'")
        Assert.Equal({"Arch One", "Arch Two"}, Col(loData, "ArchitectName"))
        Dim loRow = Db.Rows(loData)(0)
        Assert.Equal(2, CInt(loRow("TOTALINWARD")))
        Assert.Equal(6, CInt(loRow("AvgDaystoDocSubmit")))
        Assert.Equal(50, CInt(loRow("AvgPropApproved")))
    End Sub

    <Fact>
    Public Sub GetArchitectFileCount_AveragesTheUndeliveredDocuments()
        SeedArchitectSummary()
        ' Of 501's January rows, only the second has an undelivered document. Its 10 days is the
        ' expected value, rather than (0 + 10) / 2 = 5.
        Dim loCount = Db.Rows(moReports.GetArchitectFileCount(#1/1/2024#, #1/31/2024#, "501")).Single()
        Assert.Equal(2, CInt(loCount("TOTALINWARD")))
        Assert.Equal(10, CInt(loCount("NoofDaysDocNotSubmitted")))
    End Sub

    ''' <summary>
    ''' Four rows: architect 501 twice in January and once in May, and 502 once in January with case
    ''' Old.
    ''' </summary>
    Private Shared Sub SeedArchitectSummary()
        Reset("vw_architectsummary")
        Dim lsCols As String = "architectid, architectname, registrationno, pannumber, personclsid, personsubclsid, totalinward, docsubmitted, noofdaysdocsubmitted, docnotsubmitted, noofdaysdocnotsubmitted, totalobjection, totalapproved, totalrejected, areacode, casetype, receiveddate, inwarddate"
        Rows("vw_architectsummary", lsCols, {501, "Arch$One", "REG1", "PAN1", 1, 6, 1, 1, 4, 0, 0, 1, 1, 0, 3, "New", #1/10/2024#, #1/5/2024#},
             {501, "Arch$One", "REG1", "PAN1", 1, 6, 1, 1, 8, 1, 10, 0, 0, 0, 3, "New", #1/12/2024#, #1/6/2024#},
             {502, "Arch$Two", "REG2", "PAN2", 1, 6, 1, 0, 0, 1, 30, 0, 0, 1, 3, "Old", #1/12/2024#, #1/6/2024#},
             {501, "Arch$One", "REG1", "PAN1", 1, 6, 1, 1, 99, 0, 0, 0, 0, 0, 3, "New", #5/12/2024#, #5/6/2024#})
    End Sub

    <Fact>
    Public Sub GetOfficerWiseProposalDetail_SumsPerPost()
        Reset("vw_genrptofficerwise")
        Dim lsCols As String = "targetpostid, name, areacode, casetype, buildinguse, proposaltype, totalreceived, totalapproved, totalobjection, totalshowcause, totalrejected, totalsentforward, totalreturnedback, totalpending, floorcount, disposedays, pendingdays, approveddays, plotarea, proposalstatus, inwarddate"
        Rows("vw_genrptofficerwise", lsCols, {61, "FI", 3, "New", "Resi", "R", 1, 1, 1, 0, 0, 1, 0, 0, 3, 5, 0, 20, 150D, 3, #1/5/2024#},
             {61, "FI", 3, "New", "Resi", "R", 1, 0, 0, 1, 0, 0, 1, 1, 3, 0, 7, 0, 120D, 1, #1/9/2024#},
             {62, "PC", 3, "New", "Resi", "R", 1, 0, 0, 0, 0, 0, 0, 1, 3, 0, 9, 0, 90D, 1, #1/9/2024#})
        ' Post 61 has two rows, with plot areas 150 and 120, both above 100. TotalcasesWorkedon 5
        ' matches approved + objection + show cause + rejected + sent forward + returned back over
        ' both rows (3 + 2). PendingDays 7 comes from the second row.
        Dim loRow = Db.Rows(moReports.GetOfficerWiseProposalDetail(#1/1/2024#, #1/31/2024#, msTargetPostId:="61", msPlotArea:="> 100")).Single()
        Assert.Equal(2, CInt(loRow("TotalReceived")))
        Assert.Equal(5, CInt(loRow("TotalcasesWorkedon")))
        Assert.Equal(7, CInt(loRow("PendingDays")))
        ' Without filters there is one row per post.
        Assert.Equal({"61", "62"}, Col(moReports.GetOfficerWiseProposalDetail(#1/1/2024#, #1/31/2024#), "TARGETPOSTID"))
    End Sub

    <Fact>
    Public Sub GetFilePendancyDetail_CountsDaysAtEachDesk()
        Seed()
        ' getOrderBy("61") gives "FITotalDays DESC". The range starts in 1900, so proposal 2,
        ' whose received date is 1900, is included.
        Dim loData = moReports.GetFilePendancyDetail(#1/1/1900#, #12/31/2024#, msOrderBy:=moReports.getOrderBy("61"))
        ' Ordered for the FI desk (post 61): T2 was 14 days there, B1 5.
        Assert.Equal({"T2", "B1"}, Col(loData, "FileNo"))
        Dim loRows = Db.Rows(loData)
        ' B1 is with the PC desk (post 62) since 15 Jan, counted from the hard copy (10 Jan).
        Assert.Equal("Officer PC", loRows(1)("OfficerName"))
        ' B1 was at FI from 10 to 15 Jan, which is 5 days.
        Assert.Equal("5", loRows(1)("FIDays"))
        ' B1's PC flow is still open, so its PC days run from 15 Jan to today.
        Assert.Equal((Today - #1/15/2024#).Days, CInt(loRows(1)("PCTotalDays")))
        ' T2: closed on approval; 14 days at FI, 10 with the architect; no hard copy, so no PC days.
        Assert.Equal("Architect", loRows(0)("Architect"))
        ' T2 spent 6-20 Feb at FI (14 days), then 20 Feb to its approval on 1 Mar with the
        ' architect (10 days). The total is 14 + 10 = 24, and status 3 reads Approved.
        Assert.Equal(14, CInt(loRows(0)("FITotalDays")))
        Assert.Equal("0", loRows(0)("PCDays"))
        Assert.Equal(10, CInt(loRows(0)("ArcTotalDays")))
        Assert.Equal(24, CInt(loRows(0)("GrandTotal")))
        Assert.Equal("Approved", loRows(0)("FileStatus"))
        ' B1 belongs to architect 501, so only T2 passes msArchitect "502".
        Assert.Equal({"T2"}, Col(moReports.GetFilePendancyDetail(#1/1/1900#, #12/31/2024#, msPendingDays:="< 100", msArchitect:="502"), "FileNo"))
    End Sub

    <Fact>
    Public Sub GetOrderBy_NamesTheColumnOfThePostsDesk()
        Seed()
        ' Post 62, held by officer 602, maps to the PC column, and post 61, held by officer 601,
        ' maps to FI. Post 0 maps to GrandTotal.
        Assert.Equal("PCTotalDays DESC", moReports.getOrderBy("62"))
        Assert.Equal("FITotalDays DESC", moReports.getOrderBy("61"))
        Assert.Equal("GrandTotal DESC", moReports.getOrderBy("0"))
    End Sub

    <Fact>
    Public Sub GetSummaryPendancy_SumsTheStates()
        Reset("vw_filependancy")
        Rows("vw_filependancy", "totalinprocess, totalobjection, totalshowcause, totalrejected, totalapproved, proposalstatus, areacode, receivedate",
             {1, 0, 0, 0, 0, 1, 3, #1/5/2024#}, {0, 1, 0, 0, 0, 1, 3, #1/6/2024#}, {0, 0, 0, 0, 1, 3, 3, #1/7/2024#}, {1, 0, 0, 0, 0, 1, 4, #1/7/2024#}, {1, 0, 0, 0, 0, 1, 3, #3/7/2024#})
        ' The filters are area "3", statuses 1 or 3, and January. The three area-3 January rows
        ' give one in process, one objection and one approved. The area-4 row and the March row
        ' drop out.
        Dim loRow = Db.Rows(moReports.GetSummaryPendancy(#1/1/2024#, #1/31/2024#, "1,3", "3")).Single()
        Assert.Equal(1, CInt(loRow("TotalInProcess")))
        Assert.Equal(1, CInt(loRow("TotalObjection")))
        Assert.Equal(1, CInt(loRow("TotalApproved")))
    End Sub

    <Fact>
    Public Sub GetIssueRegister_ListsLettersByTypeAndNumber()
        Seed()
        Reset("bp_inwardoutward")
        Dim lsCols As String = "id, proposalid, fileno, notype, category, inwardoutwardno, inwardoutwarddate, remarks, version, issuedby"
        Rows("bp_inwardoutward", lsCols, {1, 1, 5, 1, "Out", "O-1", #1/8/2024#, "r1", 1, 601}, {2, 2, 9, 1, "Out", "O-2", #1/9/2024#, "r2", 1, 601},
             {3, 1, 7, 2, "In", "I-1", #1/9/2024#, "r3", 1, 601}, {4, 1, 6, 1, "Out", "O-3", #5/9/2024#, "r4", 1, 601})
        ' The filters are letter type 1, file nos 4 to 10, and January. That leaves ids 1 (file 5)
        ' and 2 (file 9); id 3 is type 2 and id 4 is dated May. Mouza comes from proposal 1's
        ' areacode.
        Dim loData = moReports.GetIssueRegister(#1/1/2024#, #1/31/2024#, "1", 4, 10, 601)
        Assert.Equal({"1", "2"}, Col(loData, "ID"))
        Assert.Equal("Mouza M1", Db.Rows(loData)(0)("Mouza"))
        ' piToNo -1 is expected to leave no upper bound. So from file 7 upward with type 2, the
        ' result is id 3.
        Assert.Equal({"3"}, Col(moReports.GetIssueRegister(#1/1/2024#, #1/31/2024#, piFromNo:=7, piToNo:=-1, psLetterType:="2"), "ID"))
        ' With only an upper bound of 8, ids 1 (file 5) and 3 (file 7) remain, across both letter
        ' types. Id 2 has file 9.
        Assert.Equal({"1", "3"}, Col(moReports.GetIssueRegister(#1/1/2024#, #1/31/2024#, piToNo:=8), "ID"))
    End Sub

    <Fact>
    Public Sub GetBudgetHeadWiseFeeCollection_CountsPerHead()
        SeedBudgetHeads()
        ' The only paid challan in January is challan 1, with Scrutiny 100 and Sanction 50;
        ' challan 3 is unpaid. Rows are sorted by description.
        Dim loData = moReports.GetBudgetHeadWiseFeeCollection(#1/1/2024#, #1/31/2024#, "2,3", Reports.ChallanPaymentStatus.PAID)
        Assert.Equal({"Sanction", "Scrutiny"}, Col(loData, "Description"))
        Assert.Equal(100D, CDec(Db.Rows(loData)(1)("TotAmount")))
        ' By challan date over 2024 and challan type 1, challans 1 and 2 qualify. Their three
        ' lines on heads under parent 1 give 100 + 50 + 70 = 220. Challan 3 is type 2 and stays
        ' out.
        Dim loParent = Db.Rows(moReports.GetBudgetHeadWiseFeeCollection(#1/1/2024#, #12/31/2024#, "1", msFilterOn:=Reports.DateType.ChallanDate, menBudgetHeadType:=Reports.BudgetHeadType.WithoutChild, psChallanType:="1")).Single()
        Assert.Equal(3, CInt(loParent("NoOfRec")))
        Assert.Equal(220D, CDec(loParent("TotAmount")))
        ' A line charged to the listed parent head itself counts too.
        Rows("b_proposalchallanheads", "challanid, budgetid, amountbyauthority", {1, 1, 30D})
        ' Challan 1's extra 30 on head 1 itself raises the total to 220 + 30 = 250.
        Assert.Equal(250D, CDec(Db.Rows(moReports.GetBudgetHeadWiseFeeCollection(#1/1/2024#, #12/31/2024#, "1", msFilterOn:=Reports.DateType.ChallanDate, menBudgetHeadType:=Reports.BudgetHeadType.WithoutChild, psChallanType:="1")).Single()("TotAmount")))
    End Sub

    Private Shared Sub SeedBudgetHeads()
        ' Minimal tables for budget-head collection: proposal 1 inward 2 Jan, proposal 2 inward 2
        ' Mar, and three challans with their head lines and receipts.
        Reset("b_proposalchallans", "b_proposalchallanheads", "b_proposalchallanreceipt", "b_mstbudgetheads", "bppmc_templateproposals")
        Rows("bppmc_templateproposals", "proposalid, inwarddate", {1, #1/2/2024#}, {2, #3/2/2024#})
        Rows("b_mstbudgetheads", "id, parentid, description, budgethead", {1, 0, "Fees", "BH1"}, {2, 1, "Scrutiny", "BH2"}, {3, 1, "Sanction", "BH3"})
        ' Challan 1: proposal 1, type 1, paid, dated 3 Jan, approved 4 Jan, sanctioned 5 Jan.
        ' Challan 2: proposal 2, the same pattern in March. Challan 3: proposal 1, type 2, unpaid,
        ' with no approval or sanction date.
        Rows("b_proposalchallans", "challanid, proposalid, challantype, paymentstatus, challandate, approveddate, sanctiondate", {1, 1, 1, 1, #1/3/2024#, #1/4/2024#, #1/5/2024#}, {2, 2, 1, 1, #3/3/2024#, #3/4/2024#, #3/5/2024#}, {3, 1, 2, 0, #1/3/2024#, Nothing, Nothing})
        Rows("b_proposalchallanheads", "challanid, budgetid, amountbyauthority", {1, 2, 100D}, {1, 3, 50D}, {2, 2, 70D}, {3, 2, 5D})
        Rows("b_proposalchallanreceipt", "challanid, paymentdate", {1, #1/6/2024#}, {2, #3/6/2024#})
    End Sub

    <Fact>
    Public Sub GetBudgetHeadWiseFeeCollection_FiltersOnEachDateType()
        SeedBudgetHeads()
        ' Only challan 2 was approved in March, and its single line is on Scrutiny.
        Assert.Equal({"Scrutiny"}, Col(moReports.GetBudgetHeadWiseFeeCollection(#3/1/2024#, #3/31/2024#, msFilterOn:=Reports.DateType.ApprovedDate), "Description"))
        ' Challan 1 is the one sanctioned on 5 Jan, with lines on both heads.
        Assert.Equal({"Sanction", "Scrutiny"}, Col(moReports.GetBudgetHeadWiseFeeCollection(#1/5/2024#, #1/5/2024#, msFilterOn:=Reports.DateType.SanctionDate, piProposalId:=1), "Description"))
        ' Proposal 1 is January's only inward file. Its challans 1 and 3 carry heads 2 and 3,
        ' giving two rows.
        Assert.Equal(2, Db.Rows(moReports.GetBudgetHeadWiseFeeCollection(#1/1/2024#, #1/31/2024#, msFilterOn:=Reports.DateType.InwardDate)).Length)
    End Sub

    <Fact>
    Public Sub ErrorPaths_LogAndReturnNothing()
        Seed()
        ' Each call uses bad input: an unknown fee column, a letter type that is not a valid list,
        ' and an unknown sort column. Each is expected to return Nothing rather than throw.
        Assert.Null(moReports.GetBudgetsDynamic(msQueryString:="NoSuchHead"))
        Assert.Null(moReports.GetIssueRegister(psLetterType:="'x' 'y'"))
        Assert.Null(moReports.GetAllSanctionProposal(msOrderBy:="NoSuchColumn"))
    End Sub

End Class
