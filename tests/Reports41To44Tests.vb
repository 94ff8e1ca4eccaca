' Jobs of Reports.41.vb to Reports.44.vb.
Public Class Reports41To44Tests

    ''' <summary>
    ''' A fresh Reports instance per test class instance; the tests share no report state, only the
    ''' tables each one resets and seeds.
    ''' </summary>
    Private ReadOnly moReports As New Reports
    ''' <summary>
    ''' Most queries run over this March range, and most tests seed at least one row just outside it
    ''' (usually in April) so the date filter is exercised.
    ''' </summary>
    Private Shared ReadOnly D1 As New Date(2024, 3, 1), D31 As New Date(2024, 3, 31)

    ' Ward 3 in circle 2 in zone 1.
    Private Shared Sub Wards()
        ' Builds a three-level chain through parentlocationid: zone 1 is the root (parent 0),
        ' circle 2 sits under it and ward 3 under the circle. Proposals use area code and ward id
        ' 3, so reports resolve them to the ward's name and short name.
        Insert("record$location", "locationid, locationname, locationshortname, parentlocationid", 1, "Zone East", "ZE", 0)
        Insert("record$location", "locationid, locationname, locationshortname, parentlocationid", 2, "Circle", "C", 1)
        Insert("record$location", "locationid, locationname, locationshortname, parentlocationid", 3, "Ward Three", "W3", 2)
    End Sub

    ''' <summary>
    ''' The person's id is always the post plus 100, which is the targetid that Target writes, so a
    ''' flow target at a post joins back to this person and designation. Each call also adds a
    ''' designation row, so every officer in a test is given a distinct designation id.
    ''' </summary>
    Private Shared Sub Officer(ByVal piPost As Integer, ByVal psName As String, ByVal piDesig As Integer, ByVal psDesig As String)
        Insert("person", "personid, postid, name, designid", piPost + 100, piPost, psName, piDesig)
        Insert("designation", "designationid, designationname", piDesig, psDesig)
    End Sub

    ''' <summary>
    ''' One id keys the proposal, its document and its message together. The temp number is "T" plus
    ''' the id, the plot "P" plus the id, and the approval date is the inward date plus 9 days. For
    ''' example, an inward date on the 2nd gives an approval date on the 11th. The owner parts
    ''' always make the same owner, which some reports join with spaces and others without.
    ''' </summary>
    Private Shared Sub Proposal(ByVal piId As Integer, ByVal psBcpNo As String, ByVal pdInward As Date, ByVal piSubType As Integer, Optional ByVal piState As Integer = 1, Optional ByVal piStatus As Integer = 1, Optional ByVal piDesig As Integer = 5)
        Insert("bppmc_templateproposals", "proposalid, docid, bcpno, tempno, inwarddate, areacode, wardid, casetype, proposaltype, proposalstatus, ownerfname, ownermname, ownerlname, plotno, ctsno, architecttypename, approvaldate, owneraddrress",
               piId, piId, psBcpNo, "T" & piId, pdInward, 3, 3, "New", "Residential", piStatus, "Ram", "K", "Rao", "P" & piId, "", "Arch", pdInward.AddDays(9), "Addr")
        Insert("message", "msgid, msgsubtypid, msgtypid, state, msgcreatedt, msgpriority, currentdesignationid", piId, piSubType, 3, piState, pdInward, 2, piDesig)
    End Sub

    ''' <summary>
    ''' targetid is the post plus 100, matching the person row that Officer creates. A
    ''' responderactive of 0 marks a step whose target is inactive.
    ''' </summary>
    Private Shared Sub Target(ByVal piMsg As Integer, ByVal piFlow As Integer, ByVal piPost As Integer, Optional ByVal piActive As Integer = 1)
        Insert("message_flow_target", "msgid, flowid, targetpostid, targetid, responderactive", piMsg, piFlow, piPost, piPost + 100, piActive)
    End Sub

    ''' <summary>
    ''' The outward date is an Object so that Nothing can be passed, which leaves the step open.
    ''' Open steps are what the pending-day and "-" disposal values below depend on.
    ''' </summary>
    Private Shared Sub Flow(ByVal piMsg As Integer, ByVal piFlow As Integer, ByVal piPost As Integer, ByVal pdIn As Date, ByVal poOut As Object)
        Insert("message_flow", "msgid, flowid, inwarddate, outwarddate", piMsg, piFlow, pdIn, poOut)
        Target(piMsg, piFlow, piPost)
    End Sub

    ''' <summary>
    ''' Clears every table the proposal-based helpers write to, so rows from another test cannot
    ''' reach a report. A new helper that writes to a further table must add it here.
    ''' </summary>
    Private Shared Sub ResetProposals()
        Reset("bppmc_templateproposals", "message", "record$location", "message_flow", "message_flow_target", "person", "designation",
              "bp_proposal_status", "message$document", "bp_proposal_annexurea1", "bp_proposal_statushistory", "bp_sanctiondetails",
              "bppmc_prevsanctiondata", "bp_colonymaster", "bp_colony_plots", "b_colony_plots", "b_projectdetails", "message_flow_attachments",
              "b_sanctionplots", "b_sanctionbuildings", "b_sanctionbuildinguse", "b_sanctionfloors", "record$holiday", "bppmc_plintcertificate", "bppmc_templatesanctions")
    End Sub

    ' Proposals 1 to 3 for commencement, 4 for plinth, 5 for occupancy, each with three steps.
    Private Shared Sub AreaProposals()
        ' Proposal 2 is received in April and proposal 3 has drawing sub-status 2, so only
        ' proposal 1 survives the commencement filters. Proposals 4 and 5 use message subtypes 1
        ' and 2.
        ResetProposals()
        Wards()
        Officer(10, "Old$Officer", 5, "JE")
        Officer(20, "Amit$Shah", 6, "AE")
        Officer(30, "Ravi$Kumar", 7, "EE")
        Proposal(1, "B1", New Date(2024, 3, 5), 0)
        Proposal(2, "B2", New Date(2024, 4, 5), 0)
        Proposal(3, "B3", New Date(2024, 3, 6), 0)
        Proposal(4, "B4", New Date(2024, 3, 7), 1)
        Proposal(5, "B5", New Date(2024, 3, 8), 2)
        ' Flow ids are id*10+1 to id*10+3 at posts 10, 20 and 30, so for each proposal the post 30
        ' step has the highest flow id.
        For Each liId As Integer In {1, 2, 3, 4, 5}
            Insert("bp_proposal_status", "proposalid, dwgsubstatus, sanctionstatus", liId, If(liId = 3, 2, 1), 1)
            Target(liId, liId * 10 + 1, 10)
            Target(liId, liId * 10 + 2, 20)
            Target(liId, liId * 10 + 3, 30)
        Next
        ' A fourth, inactive step for proposal 1 at post 10 with the highest flow id (14). The
        ' officer of post 10 must not appear, so the last two officers are still posts 20 and 30.
        Target(1, 14, 10, 0)
    End Sub

    <Fact>
    Public Sub ArewiseDetailReport_ListsCommencementProposalsWithTheirLastTwoOfficers()
        AreaProposals()

        ' Ward 3, sub-status 1, sanction status 1 and case type New over March keep only proposal
        ' 1. It gives one row per officer of its last two active steps.
        Dim loRows = Rows(moReports.ArewiseDetailReport(D1, D31, Reports.DateType.InwardDate, msWardId:="3", piDwgSubStatus:="1", piSanctionStatus:="1", msCaseType:="'New'"))

        Assert.Equal({"B1", "B1"}, Col(loRows, "BCPNO"))
        ' The two officer rows come back in no asserted order, so the names are sorted before
        ' comparing. The "$" in the stored names is expected as a space.
        Assert.Equal({"Amit Shah", "Ravi Kumar"}, Col(loRows, "OfficerName").OrderBy(Function(s) s).ToArray())
        ' Dates come back as dd/MM/yyyy text. The address joins the plot number and the ward name
        ' with ", ".
        Assert.Equal("05/03/2024", loRows(0)("INWARDDATE"))
        Assert.Equal("Ram K Rao", loRows(0)("OWNERNAME"))
        Assert.Equal("Residential", loRows(0)("ProposalType"))
        Assert.Equal("New", loRows(0)("CaseType"))
        Assert.Equal("In Process", loRows(0)("ProposalStatus"))
        Assert.Equal("P1, Ward Three", loRows(0)("PropertyAddress"))
        Assert.Equal("Ward Three", loRows(0)("LOCATIONNAME"))
    End Sub

    <Fact>
    Public Sub ArewiseDetailReport_PlinthAndOccupancyTakeTheirOwnMessages()
        AreaProposals()

        ' Plinth takes only the subtype-1 message (proposal 4). Posts 20 and 30 each match one of
        ' its steps, so B4 appears once per officer.
        Assert.Equal({"B4", "B4"}, Col(Rows(moReports.ArewiseDetailReport(D1, D31, SanctionType:=Reports.enSanctionType.Plinth, piPostId:="20,30")), "BCPNO"))
        ' Occupancy takes the subtype-2 message of proposal 5. Restricting to post 30 leaves a
        ' single row.
        Assert.Equal({"B5"}, Col(Rows(moReports.ArewiseDetailReport(D1, D31, SanctionType:=Reports.enSanctionType.Occupency, piPostId:="30", msWardId:="3")), "BCPNO"))
        ' Proposal 5 is received on the 8th, one day after this range ends, so nothing is listed.
        Assert.Empty(Rows(moReports.ArewiseDetailReport(D1, New Date(2024, 3, 7), SanctionType:=Reports.enSanctionType.Occupency)))
    End Sub

    <Fact>
    Public Sub ZoneWiseBudgetAmount_SumsInwardAndTheChosenHeadsPerZone()
        Reset("vw_zonewisebudgetamt")
        ' Each tuple is location id, name, proposal status, day of March and head amount A. The
        ' North row (location 4) and the status-1 row are there to be filtered out.
        For Each r In {({1, "East", 3, 5, 100}), ({1, "East", 3, 10, 200}), ({1, "East", 1, 10, 400}), ({2, "West", 3, 12, 50}), ({4, "North", 3, 12, 70})}
            Insert("vw_zonewisebudgetamt", "locationid, locationname, proposalstatus, inward, a, inwarddate, approvaldate", r(0), r(1), r(2), 1, r(4), New Date(2024, 3, CInt(r(3))), New Date(2024, 5, 1))
        Next
        ' A West row received in April, with no approval date. Only the date filter keeps its 900
        ' out of West's total.
        Insert("vw_zonewisebudgetamt", "locationid, locationname, proposalstatus, inward, a, inwarddate", 2, "West", 3, 1, 900, New Date(2024, 4, 2))

        ' Locations 1 and 2 with status 3 leave East's two rows (100 + 200 = 300, Inward 2) and
        ' West's March row (50, Inward 1). The head expression is passed in as SQL text.
        Dim loRows = Rows(moReports.ZoneWiseBudgetAmount(D1, D31, Reports.DateType.InwardDate, "SUM(A) as A", "1,2", "3"))

        Assert.Equal({"East", "West"}, Col(loRows, "LocationName"))
        ' Inward is compared as text, so the counts are expected as the strings "2" and "1".
        Assert.Equal({"2", "1"}, Col(loRows, "Inward"))
        Assert.Equal({300D, 50D}, loRows.Select(Function(r) CDec(r("A"))).ToArray())
        ' Any other date type filters the approval date: none in March.
        Assert.Empty(Rows(moReports.ZoneWiseBudgetAmount(D1, D31, Reports.DateType.ApprovalDate, "SUM(A) as A", "1,2", "3")))
    End Sub

    <Fact>
    Public Sub GetTotalAmountOfHeadByProposalID_SumsTheHeadsOfThePaidChallans()
        ' Challans 1 and 2 belong to proposal 7 (only challan 1 is paid) and challan 3 to proposal
        ' 8. The heads below spread amounts across them.
        Reset("b_proposalchallanheads", "b_mstbudgetheads", "b_proposalchallans")
        For Each liHead As Integer In {1, 2, 3}
            Insert("b_mstbudgetheads", "id, description", liHead, "Head " & liHead)
        Next
        Insert("b_proposalchallans", "challanid, proposalid, paymentstatus", 1, 7, 1)
        Insert("b_proposalchallans", "challanid, proposalid, paymentstatus", 2, 7, 0)
        Insert("b_proposalchallans", "challanid, proposalid, paymentstatus", 3, 8, 1)
        ' Each tuple is challan id, budget head id and amount. Head 3's 5000 sits on the paid
        ' challan so that the head list must exclude it.
        For Each r In {({1, 1, 100}), ({1, 2, 20}), ({1, 3, 5000}), ({2, 1, 300}), ({3, 1, 700})}
            Insert("b_proposalchallanheads", "challanid, budgetid, amountbyauthority", r(0), r(1), CDec(r(2)))
        Next

        ' Paid only: challan 1's heads 1 and 2, so 100 + 20 = 120.
        Assert.Equal(120D, CDec(moReports.GetTotalAmountOfHeadByProposalID("1,2", "7", iPaymentStatus:=Reports.ChallanPaymentStatus.PAID)))
        ' Without a payment status, challan 2's unpaid 300 is added as well: 100 + 20 + 300 = 420.
        Assert.Equal(420D, CDec(moReports.GetTotalAmountOfHeadByProposalID("1,2", "7")))
        ' Proposal 8 has no amount on head 2, and the result is expected as 0 rather than an empty
        ' value.
        Assert.Equal(0D, CDec(moReports.GetTotalAmountOfHeadByProposalID("2", "8")))
    End Sub

    <Fact>
    Public Sub GetPlinthAndOccupancy_ListsCertificatesWithParentFileAndPlot()
        ResetProposals()
        Wards()
        ' Proposal 100 is received before the range and serves only as the parent file of proposal
        ' 5.
        Proposal(100, "P100", New Date(2023, 1, 1), 0)
        Proposal(1, "B1", New Date(2024, 3, 2), 1)
        Proposal(2, "B2", New Date(2024, 3, 3), 1)
        Proposal(3, "B3", New Date(2024, 3, 4), 1)
        Insert("bppmc_templateproposals", "proposalid, bcpno, inwarddate, areacode", 4, "B4", New Date(2024, 3, 4), 3)
        ' Each tuple is certificate id, proposal, certificate type, certificate number and day
        ' offset from the 1st. Proposal 1's certificate falls in April, proposal 3 has a type-2
        ' certificate and a type-1 certificate whose number is blank.
        For Each r In {({1, 1, 1, "PC1", 40}), ({2, 2, 1, "PC2", 8}), ({3, 3, 2, "PC3", 8}), ({4, 3, 1, " ", 8})}
            Insert("bppmc_plintcertificate", "plinthcertificateid, proposalid, certificatetype, pccno, pccdate", r(0), r(1), r(2), r(3), D1.AddDays(CInt(r(4))))
        Next
        Insert("bppmc_plintcertificate", "plinthcertificateid, proposalid, certificatetype, pccno, pccdate", 5, 4, 1, "PC5", New Date(2024, 3, 9))
        ' Proposal 5 points at proposal 100 through parentproposalid. Its certificate row below is
        ' in range.
        Insert("bppmc_templateproposals", "proposalid, bcpno, inwarddate, areacode, parentproposalid", 5, "B5", New Date(2024, 3, 4), 3, 100)
        Insert("bppmc_plintcertificate", "plinthcertificateid, proposalid, certificatetype, pccno, pccdate", 6, 5, 1, "PC6", New Date(2024, 3, 20))
        ' The plot belongs to the parent proposal 100. The test expects its gross area on proposal
        ' 5's row.
        Insert("b_sanctionplots", "plotid, proposalid, ischeckby, grossplotarea, netplotarea", 9, 100, 2, 500D, 450D)

        ' Type 1, sorted by BCPNO descending. B1 drops out by its April certificate, and B3 drops
        ' out because its only type-1 certificate has a blank number.
        Dim loRows = Rows(moReports.getPlinthAndOccupancy("1", D1, D31, "PROP.BCPNO", Reports.SortOrd.DESCENDING, 1, 1))

        Assert.Equal({"B5", "B4", "B2"}, Col(loRows, "BCPNO"))
        Assert.Equal({"PC6", "PC5", "PC2"}, Col(loRows, "PCCNo"))
        ' FileNO and GrossPlotArea come from the parent proposal and its plot. B4 has no parent,
        ' so its row is expected to show "" and 0.
        Assert.Equal("P100", loRows(0)("FileNO"))
        Assert.Equal(500D, CDec(loRows(0)("GrossPlotArea")))
        Assert.Equal("", loRows(1)("FileNO"))
        Assert.Equal(0D, CDec(loRows(1)("GrossPlotArea")))
        ' By inward date, certificates not yet numbered.
        Assert.Equal({"B3"}, Col(Rows(moReports.getPlinthAndOccupancy("1", D1, D31, piIsCCGenerated:=0)), "BCPNO"))
    End Sub

    <Fact>
    Public Sub GetFeeCollection_ListsPaidHeadsOfTheDepartmentsInThePaymentRange()
        Reset("b_proposalchallanheads", "b_mstbudgetheads", "b_proposalchallans", "b_proposalchallanreceipt", "b_projectdetails")
        Insert("b_mstbudgetheads", "id, description, budgethead", 1, "Scrutiny fee", "A")
        Insert("b_mstbudgetheads", "id, description, budgethead", 2, "Premium", "B")
        ' Each tuple is challan id, payment status, department and day offset of the payment date.
        ' Challan 3 is unpaid, challan 4 has department XX and challan 5 is paid in April.
        For Each r In {({1, 1, "BP", 5}), ({2, 1, "TP", 6}), ({3, 0, "BP", 7}), ({4, 1, "XX", 8}), ({5, 1, "BP", 40})}
            Insert("b_proposalchallans", "challanid, proposalid, challanno, paymentstatus, depttype, challandate, challanstatus", r(0), 7, "C" & r(0), r(1), r(2), New Date(2024, 3, 1), 1)
            Insert("b_proposalchallanreceipt", "challanid, paymentdate", r(0), New Date(2024, 3, 1).AddDays(CInt(r(3))))
            ' Every challan gets head 1 with 100 times its id and head 2 with 1, so the amounts
            ' show which challan a row came from.
            Insert("b_proposalchallanheads", "challanid, budgetid, amountbyauthority, area", r(0), 1, CDec(100 * r(0)), 10D)
            Insert("b_proposalchallanheads", "challanid, budgetid, amountbyauthority, area", r(0), 2, CDec(1), 10D)
        Next
        ' A second, zero-amount head-1 row for challan 1. The assertions below expect it never to
        ' be listed.
        Insert("b_proposalchallanheads", "challanid, budgetid, amountbyauthority, area", 1, 1, 0D, 10D)

        ' Head 1, paid, BP or TP, by payment date in March leaves C1 (100) and C2 (200).
        Dim loRows = Rows(moReports.GetFeeCollection(D1, D31, "1", Reports.ChallanPaymentStatus.PAID, psDeptType:="BP,TP"))

        Assert.Equal({"C1", "C2"}, Col(loRows, "ChallanNo"))
        Assert.Equal({100D, 200D}, loRows.Select(Function(r) CDec(r("AmountbyAuthority"))).ToArray())
        Assert.Equal("Scrutiny fee", loRows(0)("Description"))
        ' By challan date (all on the 1st) and department TP with no head filter, C2 appears once
        ' for each of its two heads.
        Assert.Equal({"C2", "C2"}, Col(Rows(moReports.GetFeeCollection(D1, D31, msFilterOn:=Reports.DateType.ChallanDate, psDeptType:="TP")), "ChallanNo"))
        ' Received date: the proposal's inward date.
        Insert("b_projectdetails", "proposalid, inwarddate", 7, New Date(2024, 4, 2))
        ' By received date in April, head 1 of all five challans is listed once each (five rows).
        ' Challan 1's zero-amount row is again left out.
        Assert.Equal(5, Rows(moReports.GetFeeCollection(New Date(2024, 4, 1), New Date(2024, 4, 30), "1", msFilterOn:=Reports.DateType.ReceivedDate)).Length)
        ' The proposal's inward date is in April, so March by received date gives nothing.
        Assert.Empty(Rows(moReports.GetFeeCollection(D1, D31, "1", msFilterOn:=Reports.DateType.ReceivedDate)))
    End Sub

    <Fact>
    Public Sub GetFilesReceivedVsDispatched_SumsTheBandsPerLocation()
        Reset("vw_receivevsdispatched")
        ' One East row carries only a received date and the other only an approval date. The
        ' expected sums need both, so a row matches on either date.
        Insert("vw_receivevsdispatched", "locationname, locationshortname, docreceivedate, tweentyfourdays_receivedbo, sixtydays_dispatchedcomm", "East", "E", New Date(2024, 3, 3), 2, 1)
        Insert("vw_receivevsdispatched", "locationname, locationshortname, approvaldate, tweentyfourdays_receivedbo, sixtydays_dispatchedcomm", "East", "E", New Date(2024, 3, 9), 3, 4)
        Insert("vw_receivevsdispatched", "locationname, locationshortname, docreceivedate, tweentyfourdays_receivedbo, sixtydays_dispatchedcomm", "West", "W", New Date(2024, 4, 3), 7, 7)

        ' Only the East rows fall in March: 2 + 3 = 5 for the first band and 1 + 4 = 5 for the
        ' second. West's April row is out.
        Dim loRows = Rows(moReports.GetFilesReceivedVsDispatched(D1, D31))

        Assert.Equal({"East"}, Col(loRows, "LocationName"))
        Assert.Equal(5, CInt(loRows(0)("TweentyFourdays_ReceivedBO")))
        Assert.Equal(5, CInt(loRows(0)("Sixtydays_DispatchedComm")))
        ' Without an end date the range runs to today.
        Assert.Equal({"East", "West"}, Col(Rows(moReports.GetFilesReceivedVsDispatched(D1)), "LocationName").OrderBy(Function(s) s).ToArray())
    End Sub

    <Fact>
    Public Sub GetOfficerDetails_GivesDisposalAndPendingDaysPerStep()
        ResetProposals()
        Officer(10, "Amit$Shah", 5, "JE")
        Officer(20, "Ravi$Kumar", 6, "AE")
        ' Taken relative to today so that the pending days stay fixed whenever the test runs.
        Dim ldReceived As Date = Date.Today.AddDays(-20)
        For Each liId As Integer In {1, 2}
            Insert("message", "msgid, msgsrcid", liId, 4)
            Insert("message$document", "docid", liId)
            ' Project 1 has an empty file number, so the report is expected to fall back to its
            ' temp number "T1". Project 2 has "F2".
            Insert("b_projectdetails", "proposalid, docid, fileno, tempno, createdofficeid, casetype, projecttype", liId, liId, If(liId = 1, "", "F2"), "T" & liId, 3, "New", "Housing")
            ' Project 2's received date is in 2020, outside the queried range, so only message 1's
            ' steps are listed.
            Insert("bp_proposal_status", "proposalid, docreceivedate", liId, If(liId = 1, ldReceived, New Date(2020, 1, 1)))
        Next
        Insert("b_colony_plots", "proposalid, plotarea", 1, 250D)
        Insert("b_sanctionplots", "plotid, proposalid, netplotarea, ischeckby", 9, 1, 200D, 1)
        Insert("b_sanctionbuildings", "buildingid, plotid, buildingheight", 9, 9, 12D)
        ' GetBuildingUse is given the building's id here: building 9 and building use 9 coincide.
        Insert("b_sanctionbuildinguse", "buildinguseid, buildinguse", 9, "Residential")
        ' Two floor rows on building 9 give a floor count of 2.
        Insert("b_sanctionfloors", "floorid, buildingid", 1, 9)
        Insert("b_sanctionfloors", "floorid, buildingid", 2, 9)
        ' Message 1 has a closed first step at post 10 (outward 4 days after its inward, hence
        ' DisposeDays 4) and an open second step at post 20.
        Flow(1, 1, 10, New Date(2024, 3, 1), New Date(2024, 3, 5))
        Flow(1, 2, 20, New Date(2024, 3, 5), Nothing)
        Flow(2, 3, 10, New Date(2020, 1, 1), Nothing)
        ' A holiday on the day after the received date. The 19 pending days match the 20 days from
        ' the received date to today, less this holiday.
        Insert("record$holiday", "holidaydate", ldReceived.AddDays(1))

        ' Runs from the day before the received date to today, filtered on created office 3. This
        ' gives one row per step of message 1.
        Dim loRows = Rows(moReports.GetOfficerDetails(ldReceived.AddDays(-1), Date.Today, msFilter:="BP.CreatedOfficeId = 3"))

        Assert.Equal({"10", "20"}, Col(loRows, "TARGETPOSTID"))
        ' ApplicantName carries each step's officer, with the stored "$" expected as a space.
        Assert.Equal({"Amit Shah", "Ravi Kumar"}, Col(loRows, "ApplicantName"))
        Assert.Equal({"05/03/2024", "-"}, Col(loRows, "DisposalDate"))
        Assert.Equal({"4", "-"}, Col(loRows, "DisposeDays"))
        Assert.Equal({"-", "19"}, Col(loRows, "PendingDays"))
        ' Both rows report the designation of the latest step (post 20, AE) as the present
        ' position, not the step's own officer.
        Assert.Equal({"AE", "AE"}, Col(loRows, "PresentPosition"))
        Assert.Equal("T1", loRows(0)("FileNo"))
        Assert.Equal("Residential", loRows(0)("BuildingUse"))
        Assert.Equal(250D, CDec(loRows(0)("PlotArea")))
        Assert.Equal(200D, CDec(loRows(0)("NetPlotArea")))
        Assert.Equal("Housing", loRows(0)("ProjectType"))
        Assert.Equal("New", loRows(0)("CaseType"))
        Assert.Equal(2, CInt(loRows(0)("getNoOfFloorsCount")))
        Assert.Equal(ldReceived.ToString("dd/MM/yyyy"), loRows(0)("ReceivedDate"))
        ' The same data with a flag value of 2 is expected to return no rows.
        Assert.Empty(Rows(moReports.GetOfficerDetails(ldReceived.AddDays(-1), Date.Today, miAuthorutyFlag:=2)))
    End Sub

    <Fact>
    Public Sub GetOfficerWiseSummary_SumsPerOfficerAndCaseType()
        Reset("vw_getsummarydetails")
        ' Each tuple is post, name, designation, case type, building use and day offset. Sam's row
        ' falls in April, and Ravi's has designation 6.
        For Each r In {({10, "Amit", 5, "New", Nothing, 4}), ({10, "Amit", 5, "New", Nothing, 5}), ({10, "Amit", 5, "Old", "Shop", 6}), ({20, "Ravi", 6, "New", Nothing, 7}), ({30, "Sam", 5, "New", Nothing, 40})}
            Insert("vw_getsummarydetails", "targetpostid, name, designationid, casetype, buildinguse, projecttype, docreceivedate, totalreceived, totalapproved, totalrejected, totalsentforward, totalpending, pendingdays, disposedays, approveddays",
                   r(0), r(1), r(2), r(3), r(4), "Housing", New Date(2024, 3, 1).AddDays(CInt(r(5))), 1, 1, 0, 0, 1, 2, 3, 4)
        Next

        ' Designation 5 in March leaves three of Amit's rows, grouped by case type and building
        ' use into New (two rows) and Old/Shop (one row).
        Dim loRows = Rows(moReports.GetOfficerWiseSummary(D1, D31, "DesignationID = 5"))

        ' A missing building use is expected as "-".
        Assert.Equal({"Amit|New|-", "Amit|Old|Shop"}, loRows.Select(Function(r) r("Name") & "|" & r("CaseType") & "|" & r("BuildingUse")).ToArray())
        Assert.Equal({2, 1}, loRows.Select(Function(r) CInt(r("TotalReceived"))).ToArray())
        ' Per row approved 1 + rejected 0 + sent forward 0 + pending 1 = 2 cases worked on, so the
        ' two New rows give 4. Their dispose days 3 + 3 give 6.
        Assert.Equal(4, CInt(loRows(0)("TotalcasesWorkedon")))
        Assert.Equal(6, CInt(loRows(0)("DisposeDays")))
    End Sub

    ' Projects 1 (latest step at the AE) and 2 (back at the JE) received in March; project 3 in May, with no message.
    Private Shared Sub PendingFiles()
        ResetProposals()
        Wards()
        Officer(10, "Amit$Shah", 5, "JE")
        Officer(20, "Ravi$Kumar", 6, "AE")
        ' Both projects get a closed step at post 10 and then an open one: at post 20 (designation
        ' 6) for project 1 and back at post 10 (designation 5) for project 2.
        For Each liId As Integer In {1, 2}
            Insert("b_projectdetails", "proposalid, docid, fileno, tempno, createdofficeid", liId, liId, If(liId = 1, "", "F2"), "T" & liId, 3)
            Insert("message", "msgid, state, msgcreatedt", liId, 1, New Date(2024, 3, liId))
            Insert("message$document", "docid", liId)
            ' Received dates on the 4th and 8th.
            Insert("bp_proposal_status", "proposalid, docreceivedate", liId, New Date(2024, 3, 4 * liId))
            Flow(liId, liId * 10 + 1, 10, New Date(2024, 3, 1), New Date(2024, 3, 2))
            Flow(liId, liId * 10 + 2, If(liId = 1, 20, 10), New Date(2024, 3, 2), Nothing)
        Next
        Insert("b_colony_plots", "proposalid, plotname", 1, "Plot 7")
        Insert("b_projectdetails", "proposalid, docid, fileno, tempno, createdofficeid", 3, 3, "F3", "T3", 3)
        Insert("bp_proposal_status", "proposalid, docreceivedate", 3, New Date(2024, 5, 1))
    End Sub

    <Fact>
    Public Sub GetCommonPandencyReport_ListsNewProjectsAtTheirLatestStep()
        PendingFiles()

        ' Designation 6 at the latest step keeps only project 1. The officer's name appears as
        ' ArchitectName and the empty file number falls back to "T1".
        Dim loRows = Rows(moReports.GetCommonPandencyReport(D1, D31, msFilter:="P.DesignId = 6"))

        Assert.Equal({1}, loRows.Select(Function(r) CInt(r("ProposalId"))).ToArray())
        Assert.Equal("Ravi Kumar", loRows(0)("ArchitectName"))
        Assert.Equal("T1", loRows(0)("FileNo"))
        Assert.Equal("Plot 7", loRows(0)("PlotNo"))
        Assert.Equal("Ward Three", loRows(0)("Ward"))
        Assert.Equal("04/03/2024", loRows(0)("ReceivedDate"))
        Assert.Equal("In Process", loRows(0)("FileStatus"))
        ' With no filter both March projects are listed. Project 3, received in May and with no
        ' message, is not.
        Assert.Equal(2, Rows(moReports.GetCommonPandencyReport(D1, D31)).Length)
    End Sub

    ' Template proposals 1 to 4 at ward 3, each with the AE at its latest step: 3 rejected (state 2); 4 approved, with a
    ' colony plot, previous sanction, history and building; 1 with drawings attached.
    Private Shared Sub PendingTemplates()
        ResetProposals()
        Wards()
        Officer(10, "Amit$Shah", 5, "JE")
        Officer(20, "Ravi$Kumar", 6, "AE")
        For Each liId As Integer In {1, 2, 3}
            ' Proposal 1 gets an empty BCPNO so that reports must fall back to "T1". Proposal 3's
            ' message state 2 makes it Rejected. The inward and received dates are the 2nd, 4th
            ' and 6th.
            Proposal(liId, If(liId = 1, "", "B" & liId), New Date(2024, 3, liId * 2), 0, If(liId = 3, 2, 1))
            Insert("bp_proposal_status", "proposalid, docreceivedate", liId, New Date(2024, 3, liId * 2))
            Insert("bp_proposal_annexurea1", "proposalid, subdivisionlayoutdate", liId, New Date(2024, 2, 28))
            Insert("message$document", "docid", liId)
            Flow(liId, liId * 10 + 1, 10, New Date(2024, 3, 1), New Date(2024, 3, 2))
            Flow(liId, liId * 10 + 2, 20, New Date(2024, 3, 2), Nothing)
        Next
        ' Proposal 4's sector (4) and gut number ("12") are the keys that lead to this colony and
        ' plot name.
        Insert("bp_colonymaster", "colonyid, colonyname", 4, "Green Park")
        Insert("bp_colony_plots", "plotid, plotname", "12", "Plot 12")
        Insert("bppmc_templateproposals", "proposalid, docid, bcpno, tempno, inwarddate, areacode, wardid, sector, gutno", 4, 4, "B4", "T4", New Date(2024, 3, 3), 3, 3, 4, "12")
        ' Message state 3 is expected to show as Approved. Its start date is expected as the last
        ' resubmission date.
        Insert("message", "msgid, state, startdate", 4, 3, New Date(2024, 3, 20))
        Insert("bp_proposal_status", "proposalid, docreceivedate", 4, New Date(2024, 3, 3))
        Insert("bp_proposal_annexurea1", "proposalid, subdivisionlayoutdate", 4, New Date(2024, 3, 1))
        Insert("message$document", "docid", 4)
        Flow(4, 41, 20, New Date(2024, 3, 2), Nothing)
        Insert("bppmc_prevsanctiondata", "proposalid, grossplotareamini, totalbuilduparea", 4, 300D, 120D)
        Insert("bp_sanctiondetails", "proposalid, lastsignedon", 4, New Date(2024, 3, 25))
        ' Two history rows, with event types 1 and 2. From these, this test class expects 2
        ' rejections in one report and 1 in the MP report.
        Insert("bp_proposal_statushistory", "proposalid, eventtype", 4, 1)
        Insert("bp_proposal_statushistory", "proposalid, eventtype", 4, 2)
        Insert("b_sanctionplots", "plotid, proposalid", 9, 4)
        Insert("b_sanctionbuildings", "buildingid, plotid, buildingheight", 9, 9, 15.5D)
        ' Two drawing files with differently cased extensions and a later PDF. Only a drawing
        ' counts, so the later PDF must not win.
        Insert("message_flow_attachments", "msgid, attachedfilename, attachedon", 1, "plan1.dwg", New Date(2024, 3, 1))
        Insert("message_flow_attachments", "msgid, attachedfilename, attachedon", 1, "plan2.DWG", New Date(2024, 3, 3))
        Insert("message_flow_attachments", "msgid, attachedfilename, attachedon", 1, "letter.pdf", New Date(2024, 3, 4))
    End Sub

    <Fact>
    Public Sub GetCommonPandencyReport_OldProjectsComeFromTheTemplateProposals()
        PendingTemplates()

        ' Old projects come from the template proposals. Excluding proposal 2 leaves 1, 3 and 4,
        ' with proposal 1's empty BCPNO shown as "T1".
        Dim loRows = Rows(moReports.GetCommonPandencyReport(D1, D31, "BPS.DocReceiveDate", msFilter:="BP.ProposalId <> 2", menProjectType:=Reports.ProjectType.OldProject))

        Assert.Equal({"T1", "B3", "B4"}, Col(loRows, "BCPNO"))
        Assert.Equal("12", loRows(0)("TotalDays"))
        Assert.Equal("28/02/2024", loRows(0)("SubDivisionLayoutDate"))
        Assert.Equal("P1, Ward Three", loRows(0)("Address"))
        Assert.Equal("Rejected", loRows(1)("FileStatus"))
        ' Columns of proposal 4's row, compared as text. Colony and plot come through sector and
        ' gut number, height from the sanctioned building, built-up area from the previous
        ' sanction data, and the designation from the latest step at post 20.
        Assert.Equal({"Green Park", "Plot 12", "2", "15.5", "120", "AE"}, {"ColonyName", "PlotName", "RejectedByOrganisation", "MaxBuildHeight", "TotalBuildUpArea", "DesignationName"}.Select(Function(c) CStr(loRows(2)(c))).ToArray())
    End Sub

    <Fact>
    Public Sub GetCommonPandencyReportMP_ListsPendingProposalsByFileNumber()
        PendingTemplates()

        ' Designation 6 matches every latest step, but rejected proposal 3 is not listed. The rest
        ' come in BCPNO text order: B2, B4, T1.
        Dim loRows = Rows(moReports.GetCommonPandencyReportMP(D1, D31, "BPS.DocReceiveDate", msFilter:="Dsg.DesignationID = 6"))

        Assert.Equal({"B2", "B4", "T1"}, Col(loRows, "BCPNO"))
        Dim loRow = loRows(1)
        Assert.Equal("Green Park", loRow("ColonyName"))
        Assert.Equal("Plot 12", loRow("PlotName"))
        Assert.Equal("W3", loRow("WardShortName"))
        Assert.Equal(15.5D, CDec(loRow("MaxBuildHeight")))
        Assert.Equal(1, CInt(loRow("RejectedByOrganisation")))
        Assert.Equal("20/03/2024", loRow("LastResubmissionDate"))
        Assert.Equal("25/03/2024", loRow("LastSignedOn"))
        Assert.Equal("Approved", loRow("FileStatus"))
        Assert.Equal(300D, CDec(loRow("GrossPlotAreaMini")))
        ' Proposal 4 was inserted directly without an approval date, so "-" is expected.
        Assert.Equal("-", loRow("ApprovalDate"))
        ' The order clause is passed as raw SQL text and reverses the list.
        loRows = Rows(moReports.GetCommonPandencyReportMP(D1, D31, "BPS.DocReceiveDate", msFilter:="Dsg.DesignationID = 6", msOrderBy:=" Order By BCPNO DESC"))
        Assert.Equal({"T1", "B4", "B2"}, Col(loRows, "BCPNO"))
        ' "T1" is proposal 1, whose approval date the Proposal helper set to its inward date plus
        ' 9 days: the 2nd + 9 = the 11th.
        Assert.Equal("11/03/2024", loRows(0)("ApprovalDate"))
    End Sub

    <Fact>
    Public Sub GetCommonPandencyReportOld_ListsTheOfficerAndLastDrawing()
        PendingTemplates()

        ' Proposals 1 to 3 all sit at post 20 (AE) at their latest step. Proposal 3 keeps its
        ' Rejected status here too.
        Dim loRows = Rows(moReports.GetCommonPandencyReportOld(D1, D31, msFilter:="BP.ProposalId <> 4"))

        Assert.Equal({1, 2, 3}, loRows.Select(Function(r) CInt(r("ProposalId"))).ToArray())
        Assert.Equal({"AE", "AE", "AE"}, Col(loRows, "DesignationName"))
        Assert.Equal({"T1", "B2", "B3"}, Col(loRows, "FileNo"))
        ' Of proposal 1's attachments, the latest drawing is expected regardless of extension
        ' case. The later PDF is ignored, and the others have no attachment and show "".
        Assert.Equal({"plan2.DWG", "", ""}, Col(loRows, "AttachedDwg"))
        Assert.Equal({"In Process", "In Process", "Rejected"}, Col(loRows, "FileStatus"))
        Assert.Equal("New", loRows(0)("CaseType"))
    End Sub

    <Fact>
    Public Sub GetFromDateExcludeHolidays_MovesTheFromDateBackByTheHolidays()
        Reset("record$holiday")
        ' Holidays on the 19th, 22nd, 25th and 28th of May, plus one in June outside both ranges.
        For Each liDay As Integer In {19, 22, 25, 28}
            Insert("record$holiday", "holidaydate", New Date(2024, 5, liDay))
        Next
        Insert("record$holiday", "holidaydate", New Date(2024, 6, 2))

        ' The 22nd and 25th lie in the range, and the 19th, reached while moving back, is a
        ' holiday too. The start therefore moves back three days, from the 20th to the 17th.
        Assert.Equal(New Date(2024, 5, 17), moReports.GetFromDateExcludeHolidays(New Date(2024, 5, 20), New Date(2024, 5, 26)))
        ' No holiday falls between the 2nd and 18th, so the start date is returned unchanged.
        Assert.Equal(New Date(2024, 5, 2), moReports.GetFromDateExcludeHolidays(New Date(2024, 5, 2), New Date(2024, 5, 18)))
    End Sub

    ''' <summary>
    ''' Seeds either the plain or the "submitted" view under the same column list. The submitted
    ''' view also gets a bill date 20 days after approval.
    ''' </summary>
    Private Shared Sub BillAreas(ByVal psView As String)
        Reset("vwapprovebillarea", "vwapprovebillareasubmitted", "templocation")
        Insert("templocation", "zoneid, zonename, wardname", 1, "East", "E")
        Insert("templocation", "zoneid, zonename, wardname", 2, "West", "W")
        ' Each tuple is zone, approval day offset, built-up area and case type. Zone 2's only row
        ' is approved in April.
        For Each r In {({1, 5, 2, "New"}), ({1, 12, 3, "New"}), ({1, 9, 30, "Old"}), ({2, 40, 50, "New"})}
            ' Take keeps 9 values for the plain view and 10 for the submitted one, so the values
            ' line up with the column list in both cases.
            Insert(psView, "areacode, locationname, locationshortname, casetype, approvaldate, totrec, approved, totalbuilduparea, proposalfloorarea" & If(psView.EndsWith("submitted"), ", billdate", ""),
                   {r(0), If(CInt(r(0)) = 1, "East", "West"), If(CInt(r(0)) = 1, "E", "W"), r(3), D1.AddDays(CInt(r(1))), 1, 1, CDec(r(2)), 1D, D1.AddDays(CInt(r(1)) + 20)}.Take(If(psView.EndsWith("submitted"), 10, 9)).ToArray())
        Next
    End Sub

    <Fact>
    Public Sub GetApprovedBillArea_SumsPerZoneAndListsTheOthersWithZeros()
        BillAreas("vwapprovebillarea")

        ' New cases in March give East 2 approved with 2 + 3 = 5 area. West has none but is still
        ' listed with zeros, sorted by name descending.
        Dim loRows = Rows(moReports.GetApprovedBillArea(D1, D31, "'New'", psSortOnColumn:="LocationName DESC"))

        Assert.Equal({"West", "East"}, Col(loRows, "LocationName"))
        Assert.Equal({"0", "2"}, Col(loRows, "Approved"))
        Assert.Equal({0D, 5D}, loRows.Select(Function(r) CDec(r("TotalBuildUpArea"))).ToArray())
        ' With 0 as the fourth argument the report collapses to one total row.
        Dim loAll = Rows(moReports.GetApprovedBillArea(D1, D31, "'New'", 0)).Single()
        Assert.Equal({2D, 2D, 5D}, {"TotalFiles", "Approved", "TotalBuildUpArea"}.Select(Function(c) CDec(loAll(c))).ToArray())
    End Sub

    <Fact>
    Public Sub GetApprovedBillArea_WithBillFiltersTheBillDate()
        BillAreas("vwapprovebillareasubmitted")

        ' The bill dates land on the 26th, in April, on the 30th and in April. Only East's first
        ' New row (area 2) is left.
        Dim loRows = Rows(moReports.GetApprovedBillArea(D1, D31, "'New'", menBillType:=Reports.enBillType.WithBill))

        Assert.Equal({"E", "W"}, Col(loRows, "LocationShortName"))
        Assert.Equal({"1", "0"}, Col(loRows, "Approved"))
        Assert.Equal({2D, 0D}, loRows.Select(Function(r) CDec(r("TotalBuildUpArea"))).ToArray())
        ' With all case types, the Old row (bill date on the 30th, area 30) is added: two files, 2
        ' + 30 = 32.
        Dim loAll = Rows(moReports.GetApprovedBillArea(D1, D31, "ALL", 0, menBillType:=Reports.enBillType.WithBill)).Single()
        Assert.Equal({2D, 32D}, {"TotalFiles", "TotalBuildUpArea"}.Select(Function(c) CDec(loAll(c))).ToArray())
    End Sub

    <Fact>
    Public Sub PMCDCRCellSummary_TotalsTheCellInTheRange()
        Reset("vw_dcrcellpendancy")
        For Each liDay As Integer In {3, 9, 40}
            ' Each row's TotalInward equals its day offset (3, 9, 40), so the total shows which
            ' rows survived.
            Insert("vw_dcrcellpendancy", "inwarddate, totalinward, totalinprocess, totalirejected, totalapproved", New Date(2024, 3, 1).AddDays(liDay), liDay, 1, 2, 3)
        Next

        ' The filter drops day 3, and day 40 is in April, so only the day-9 row is totalled.
        Dim loRow = Rows(moReports.PMCDCRCellSummary(D1, D31, "TotalInward > 3")).Single()

        Assert.Equal(9, CInt(loRow("TotalFiles")))
        Assert.Equal(1, CInt(loRow("TotalInProcess")))
        Assert.Equal(3, CInt(loRow("TotalApproved")))
        ' A range with no rows still returns one row, with a total of 0.
        Assert.Equal(0, CInt(Rows(moReports.PMCDCRCellSummary(New Date(2025, 1, 1), New Date(2025, 1, 2)))(0)("TotalFiles")))
    End Sub

    <Fact>
    Public Sub RejectFilesHistory_ListsEachRejectionWithItsOfficer()
        ResetProposals()
        Wards()
        Officer(10, "Amit$Shah", 5, "JE")
        For Each liId As Integer In {1, 2, 3}
            ' Inward dates are 14, 28 and 42 days after the 1st, so proposal 3 falls in April.
            Proposal(liId, "B" & liId, D1.AddDays(liId * 14), 0)
            Insert("bp_proposal_status", "proposalid, dwgsubstatus", liId, If(liId = 2, 9, 1))
        Next
        ' An extra proposal with no inward date or message and no history. It is not expected in
        ' the result.
        Insert("bppmc_templateproposals", "proposalid, docid, bcpno, areacode, pahfname, pahmname, pahlname", 4, 4, "B4", 3, "A", "B", "C")
        For Each r In {({1, 2, 1}), ({1, 1, 1}), ({2, 1, 1}), ({3, 1, 1})}
            ' Each tuple is proposal, submission count and event type. rejectedby 110 is the
            ' person that Officer created for post 10.
            Insert("bp_proposal_statushistory", "proposalid, submissioncount, eventtype, dwgremarks, rejectedby, rejectiondate", r(0), r(1), r(2), "Fix " & r(1), 110, New Date(2024, 3, 5))
        Next

        ' Only proposal 1 is expected: proposal 2 has drawing sub-status 9 and proposal 3 was
        ' received in April. Its two rejections come back by submission count, though they were
        ' inserted in reverse.
        Dim loRows = Rows(moReports.RejectFilesHistory(D1, D31, 3, 0, "1", "1"))

        Assert.Equal({"B1", "B1"}, Col(loRows, "BCPNO"))
        Assert.Equal({"Fix 1", "Fix 2"}, Col(loRows, "DwgRemarks"))
        Assert.Equal("Amit Shah", loRows(0)("OfficeName"))
        ' This report joins the owner name parts without spaces.
        Assert.Equal("RamKRao", loRows(0)("OwnerName"))
        Assert.Equal("Ward Three", loRows(0)("Area"))
        Assert.Equal(New Date(2024, 3, 15), CDate(loRows(0)("InwardDate")))
    End Sub

    <Fact>
    Public Sub GetMouzawiseSummary_GroupsPerPersonAndLocation()
        Reset("vw_mouzawisesummaryreport")
        For Each r In {({1, 3, 4}), ({1, 3, 5}), ({1, 4, 6}), ({2, 3, 7}), ({1, 3, 40})}
            ' Each tuple is person, location and day offset, and TotalInward equals the offset, so
            ' sums identify the rows.
            Insert("vw_mouzawisesummaryreport", "personid, locationid, locationname, docreceivedate, totalinward", r(0), r(1), "L" & r(1), New Date(2024, 3, 1).AddDays(CInt(r(2))), r(2))
        Next

        ' Person 1 in March gives location 3 4 + 5 = 9 and location 4 6. The day-40 row is in
        ' April.
        Dim loRows = Rows(moReports.GetMouzawiseSummary(D1, D31, "SUM(TotalInward) as TotalInward", "PersonId = 1"))

        Assert.Equal({"L3", "L4"}, Col(loRows, "LocationName"))
        Assert.Equal({"9", "6"}, Col(loRows, "TotalInward"))
    End Sub

    ' Proposals 1 to 4 with three steps each: 3 received in April, 4 closed (status 0); the message of 1 is at
    ' designation 6 (the AE of its middle step), the others at 5 (the JE of their first step).
    Private Shared Sub LiveProposals()
        ResetProposals()
        Wards()
        Officer(10, "Amit$Shah", 5, "JE")
        Officer(20, "Ravi$Kumar", 6, "AE")
        Officer(30, "Sam$Roy", 7, "EE")
        For Each liId As Integer In {1, 2, 3, 4}
            Proposal(liId, "B" & liId, New Date(2024, 3, liId), 0, piStatus:=If(liId = 4, 0, 1), piDesig:=If(liId = 1, 6, 5))
            Insert("bp_proposal_annexurea1", "proposalid", liId)
            Insert("bp_proposal_status", "proposalid, docreceivedate, dwgsubstatus", liId, D1.AddDays(If(liId = 3, 35, liId * 2 - 1)), 4)
            Target(liId, liId * 10 + 1, 10)
            Target(liId, liId * 10 + 2, 20)
            Target(liId, liId * 10 + 3, 30)
        Next
    End Sub

    <Fact>
    Public Sub GetDetailMouzaSummary_ListsLiveProposalsWithTheirLatestOfficer()
        LiveProposals()

        ' Proposal 3 is received in April and proposal 4 is closed (status 0), leaving 1 and 2.
        Dim loRows = Rows(moReports.GetDetailMouzaSummary(D1, D31, "BPS.DwgSubStatus = 4"))

        Assert.Equal({1, 2}, loRows.Select(Function(r) CInt(r("ProposalID"))).ToArray())
        ' The officer of the highest-numbered step (post 30) is expected, with the "$" kept as
        ' stored.
        Assert.Equal({"Sam$Roy", "Sam$Roy"}, Col(loRows, "OfficerName"))
        Assert.Equal("In Process", loRows(0)("Status"))
        Assert.Equal("", loRows(0)("DwgRemark"))
        Assert.Equal("P1, Ward Three", loRows(0)("Address"))
        Assert.Equal("New", loRows(0)("CaseType"))
    End Sub

    <Fact>
    Public Sub GetDetailOfficerSummary_KeepsTheOfficerOfTheCurrentDesignation()
        LiveProposals()

        ' Of the last two steps, the officer whose designation is the message's current one.
        Dim loRows = Rows(moReports.GetDetailOfficerSummary(D1, D31, "BPS.DwgSubStatus = 4"))

        ' Only proposal 1's current designation (6) belongs to one of its last two steps (posts 20
        ' and 30). The others are at designation 5, which is post 10's first step, and drop out.
        Assert.Equal({1}, loRows.Select(Function(r) CInt(r("ProposalID"))).ToArray())
        Assert.Equal("Ravi$Kumar", loRows(0)("OfficerName"))
    End Sub

    <Fact>
    Public Sub GetDailyCollectionReportAMC_ListsPaidCollectionsSorted()
        Reset("vw_dailycollection")
        ' Each tuple is BCPNO, challan status, day offset and amount A. B3 has status 0, B5 is
        ' paid in April, and B4's heads sum to zero (A 0, B 1, K −1).
        For Each r In {({"B1", 1, 5, 10}), ({"B2", 1, 6, 20}), ({"B3", 0, 7, 30}), ({"B4", 1, 8, 0}), ({"B5", 1, 40, 50})}
            Insert("vw_dailycollection", "bcpno, challanno, challanstatus, paymentdate, ownername, a, b, c, d, e, f, g, h, i, j, k",
                   r(0), "C" & r(0), r(1), New Date(2024, 3, 1).AddDays(CInt(r(2))), "Owner", CDec(r(3)), 1D, 0D, 0D, 0D, 0D, 0D, 0D, 0D, 0D, If(CInt(r(3)) = 0, -1D, 0D))
        Next

        ' B1 and B2 remain, sorted by BCPNO descending.
        Dim loRows = Rows(moReports.GetDailyCollectionReportAMC(D1, D31, Reports.ChallanPaymentStatus.PAID, "BCPNO", Reports.SortOrd.DESCENDING))

        Assert.Equal({"B2", "B1"}, Col(loRows, "BCPNO"))
        Assert.Equal(20D, CDec(loRows(0)("A")))
    End Sub

    <Fact>
    Public Sub GetOfficerPendencySummary_SumsPerOfficer()
        Reset("vw_officerpendency")
        For Each r In {({"Amit", 10, 5, 4}), ({"Amit", 10, 5, 6}), ({"Ravi", 20, 6, 7}), ({"Amit", 10, 5, 40}), ({"Sam", 30, 7, 8})}
            Insert("vw_officerpendency", "officername, postid, designationid, designationname, docreceivedate, totalinward, inprocess, rejected, approved", r(0), r(1), r(2), "D" & r(2), New Date(2024, 3, 1).AddDays(CInt(r(3))), 2, 1, 0, 1)
        Next

        Dim loRows = Rows(moReports.GetOfficerPendencySummary(D1, D31, "DesignationId In (5,6)"))

        Assert.Equal({"Amit", "Ravi"}, Col(loRows, "OfficerName"))
        Assert.Equal({"4", "2"}, Col(loRows, "TotalInward"))
        Assert.Equal({"2", "1"}, Col(loRows, "Approved"))
    End Sub

    <Fact>
    Public Sub GetChallanSummary_TotalsByChallanOrPaymentDate()
        Reset("vw_reconcilreport")
        ' Challan dated in March and paid in April. It counts only when filtering by challan date.
        Insert("vw_reconcilreport", "challandate, paymentdate, totalinward, notpaid, totalpaid, totalreconcile, totalpaidnotreconcile", New Date(2024, 3, 5), New Date(2024, 4, 5), 1, 0, 1, 1, 0)
        ' Challan dated in February and paid in March. It counts only when filtering by payment
        ' date.
        Insert("vw_reconcilreport", "challandate, paymentdate, totalinward, notpaid, totalpaid, totalreconcile, totalpaidnotreconcile", New Date(2024, 2, 5), New Date(2024, 3, 5), 1, 0, 1, 0, 1)
        Insert("vw_reconcilreport", "challandate, totalinward, notpaid, totalpaid, totalreconcile, totalpaidnotreconcile", New Date(2024, 3, 9), 1, 1, 0, 0, 0)

        ' By challan date the first and third rows are summed: inward 1 + 1 = 2 and not paid 0 + 1
        ' = 1.
        Dim loRow = Rows(moReports.GetChallanSummary(D1, D31)).Single()
        Assert.Equal({2, 1, 1, 1, 0}, {"TotalInward", "NotPaid", "TotalPaid", "TotalReconcile", "TotalPaidNotReconcile"}.Select(Function(c) CInt(loRow(c))).ToArray())

        loRow = Rows(moReports.GetChallanSummary(D1, D31, Reports.ChallanDateType.PaymentDate)).Single()
        Assert.Equal({1, 0, 1, 0, 1}, {"TotalInward", "NotPaid", "TotalPaid", "TotalReconcile", "TotalPaidNotReconcile"}.Select(Function(c) CInt(loRow(c))).ToArray())
    End Sub

    <Fact>
    Public Sub GetDetailChallanSummary_ListsRaisedChallansWithPaymentDates()
        Reset("b_proposalchallans", "bppmc_templateproposals", "b_proposalchallanreceipt")
        Insert("bppmc_templateproposals", "proposalid, bcpno, inwarddate", 7, "B7", New Date(2024, 1, 2))
        ' Each tuple is challan id, day offset, payment status and challan status. C3 has challan
        ' status 0, C4 is in April and C5 has payment status 2.
        For Each r In {({1, 9, 1, 1}), ({2, 5, 0, 1}), ({3, 7, 1, 0}), ({4, 40, 1, 1}), ({5, 6, 2, 1})}
            Insert("b_proposalchallans", "challanid, proposalid, challanno, challandate, paymentstatus, challanstatus, totalamountbyauthority", r(0), 7, "C" & r(0), New Date(2024, 3, 1).AddDays(CInt(r(1))), r(2), r(3), 100D)
        Next
        ' Challan id −1 with no amount, dated in range. The test expects it not to be listed.
        Insert("b_proposalchallans", "challanid, proposalid, challanno, challandate, paymentstatus, challanstatus", -1, 7, "C-1", New Date(2024, 3, 3), 1, 1)
        Insert("b_proposalchallanreceipt", "challanid, paymentdate, reconciledate", 1, New Date(2024, 3, 12), New Date(2024, 3, 14))

        ' Payment statuses 0 and 1 leave C2 (the 6th) and C1 (the 10th), in challan-date order.
        Dim loRows = Rows(moReports.GetDetailChallanSummary(D1, D31, psPaymentStatus:="0,1"))

        Assert.Equal({"C2", "C1"}, Col(loRows, "ChallanNo"))
        ' C2 has no receipt, so a fixed early placeholder date is expected in place of a payment
        ' date.
        Assert.Equal(New Date(1900, 1, 1, 12, 0, 0), CDate(loRows(0)("PaymentDate")))
        Assert.Equal(New Date(2024, 3, 14), CDate(loRows(1)("ReconcileDate")))
        Assert.Equal("B7", loRows(1)("BCPNO"))
        ' Only C1 has a receipt, paid on the 12th, so filtering by payment date leaves it alone.
        Assert.Equal({"C1"}, Col(Rows(moReports.GetDetailChallanSummary(D1, D31, Reports.ChallanDateType.PaymentDate)), "ChallanNo"))
    End Sub

    <Fact>
    Public Sub GetAllProposalSanctionDetails_ListsTheSanctionsOfThePeriod()
        Reset("bp_sanctiondetails", "bppmc_templateproposals")
        For Each liId As Integer In {1, 2, 3}
            Insert("bppmc_templateproposals", "proposalid, bcpno", liId, "B" & liId)
            ' Sanction dates on the 11th, 21st and 31st of March.
            Insert("bp_sanctiondetails", "proposalid, ccno, ccdate", liId, "CC" & liId, New Date(2024, 3, 1).AddDays(liId * 10))
        Next

        ' The bounds are month-first strings. The 21st is included as the end date, the 31st is
        ' not.
        Assert.Equal({"CC1", "CC2"}, Col(Rows(moReports.GetAllProposalSanctionDetails("03/01/2024", "03/21/2024")), "ccno"))
        ' With both bounds empty, the test expects every sanction.
        Assert.Equal({"CC1", "CC2", "CC3"}, Col(Rows(moReports.GetAllProposalSanctionDetails("", "")), "ccno"))
    End Sub

    <Fact>
    Public Sub GetAllFirmDetails_ListsTheFirmsCreatedInThePeriod()
        Reset("b_firmdetails")
        ' Each tuple is firm id, day offset and status. Firm 2 has status 0 and firm 3 is created
        ' in April.
        For Each r In {({1, 5, 1}), ({2, 9, 0}), ({3, 40, 1}), ({4, 7, 1})}
            Insert("b_firmdetails", "firmid, firmname, firmstatus, createdon, mobileno", r(0), "Firm " & r(0), r(2), New Date(2024, 3, 1).AddDays(CInt(r(1))), "98" & r(0))
        Next

        Dim loRows = Rows(moReports.GetAllFirmDetails(D1, D31, "FirmStatus = 1"))

        ' Firms 1 and 4 remain, in id order. The mobile number comes back as text.
        Assert.Equal({"Firm 1", "Firm 4"}, Col(loRows, "FirmName"))
        Assert.Equal("984", loRows(1)("MobileNo"))
    End Sub

    <Fact>
    Public Sub GetBudgetCollectionReport_TotalsEveryHead()
        Reset("vw_dailycollection")
        Insert("vw_dailycollection", "paymentdate, a, q", New Date(2024, 3, 5), 10D, 1D)
        ' A row with no Q value. The sum of Q for March must ignore it and give 1.
        Insert("vw_dailycollection", "paymentdate, a, q", New Date(2024, 3, 9), 20D, Nothing)
        Insert("vw_dailycollection", "paymentdate, a, q", New Date(2024, 4, 9), 40D, 4D)

        ' March's two rows give A = 10 + 20 = 30. B has no values and is expected as 0.
        Dim loRow = Rows(moReports.GetBudgetCollectionReport(D1, D31)).Single()

        Assert.Equal(30D, CDec(loRow("A")))
        Assert.Equal(1D, CDec(loRow("Q")))
        Assert.Equal(0D, CDec(loRow("B")))
        ' Without arguments all rows count, so A = 10 + 20 + 40 = 70.
        Assert.Equal(70D, CDec(Rows(moReports.GetBudgetCollectionReport())(0)("A")))
    End Sub

End Class
