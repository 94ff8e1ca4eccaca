' The jobs of src/Reports.8.vb to Reports.13.vb, each called as a caller would on rows of its own.
Public Class Reports08To13Tests

    ''' <summary>
    ''' One Reports object serves every call in a test. xUnit builds a fresh instance of this class
    ''' for each Fact, so no report state carries from one test to the next.
    ''' </summary>
    Private ReadOnly moReports As New Reports
    ''' <summary>
    ''' D1 and D2 bound a whole calendar year. Every seed marked "before the range" sits in the year
    ''' before, so it must drop out whenever these two are the from and to dates.
    ''' </summary>
    Private Shared ReadOnly D1 As New Date(2024, 1, 1), D2 As New Date(2024, 12, 31)

    ' One proposal message for GetStatus: its flow (source, dates) and flow target.
    Private Shared Sub StatusMsg(ByVal id As Integer, ByVal piState As Integer, ByVal psTrack As String, ByVal piSrc As Integer, ByVal piTarget As Integer, ByVal piActive As Integer, ByVal pdInward As Date, ByVal pdOutward As Date, ByVal pdApproval As Date)
        ' Fixed class, subclass, type and subtype values give every seeded message the same kind.
        ' Only state, track, flow source, flow target and dates tell the six cases apart.
        Insert("message", "msgid, msgclsid, msgsubclsid, msgtypid, msgsubtypid, state", id, 6, 1, 3, 0, piState)
        ' The document id equals the message id, and the proposal below uses the same id as its
        ' docid. One id therefore ties message, document, proposal, flow and flow target together.
        Insert("message$document", "docid", id)
        Insert("bppmc_templateproposals", "proposalid, docid, casedept, casetrack, approvaldate", id, id, "BP", psTrack, pdApproval)
        ' The flow id reuses the message id, and msgflowsrcid records who sent the case on. The
        ' target row below records who received it and whether they are still active on it.
        Insert("message_flow", "flowid, msgid, inwarddate, outwarddate, msgflowsrcid", id, id, pdInward, pdOutward, piSrc)
        Insert("message_flow_target", "msgid, flowid, targetid, responderactive", id, id, piTarget, piActive)
    End Sub

    ''' <summary>
    ''' This test uses person 7 and the March range. Of six messages, the first two are 7's own
    ''' in-process cases and the third belongs to person 8. The fourth came in before March, the
    ''' fifth was sent on by 7, and the sixth was approved in March.
    ''' </summary>
    <Fact>
    Public Sub GetStatus_CountsThePersonsCasesPerTrack()
        ' Reset is given every table the seeds below write to, so each count can come only from
        ' these six messages.
        Reset("orgperson__info", "message", "message$document", "bppmc_templateproposals", "message_flow", "message_flow_target")
        Insert("orgperson__info", "id", 7)
        Insert("orgperson__info", "id", 8)
        ' ldM lies inside the requested month and ldOld before it. ldOld also serves as the
        ' approval date of the unapproved cases, so they stay out of the approval counts.
        Dim ldM As New Date(2024, 3, 5), ldOld As New Date(2023, 1, 1)
        StatusMsg(1, 1, "RT", 9, 7, 1, ldM, ldM, ldOld)
        StatusMsg(2, 2, "FT", 9, 7, 2, ldM, ldM, ldOld)
        StatusMsg(3, 1, "RT", 9, 8, 1, ldM, ldM, ldOld)      ' another person's case
        StatusMsg(4, 1, "RT", 9, 7, 1, ldOld, ldOld, ldOld)  ' inward before the range
        StatusMsg(5, 1, "RT", 7, 8, 0, ldM, ldM, ldOld)      ' sent on by the person
        StatusMsg(6, 3, "OC", 7, 8, 1, ldM, ldM, ldM)        ' approved

        ' Single also asserts that the report gives exactly one row for the person, not one row
        ' per track.
        Dim loRow = Rows(moReports.GetStatus(7, "BP", New Date(2024, 3, 1), New Date(2024, 3, 31))).Single()

        ' Message 1 gives regular in-process 1 and message 2 gives fast in-process 1. Message 5
        ' gives regular outward 1, and message 6 gives both approval counts. The approved old case
        ' adds nothing to OldCaseOutWard, even though person 7 is its flow source.
        Assert.Equal({1, 1, 0, 1, 0, 0, 1, 1}, {"RegularTrackInProcess", "FastTrackInProcess", "OldCaseInProcess", "RegularTrackOutWard", "FastTrackOutWard", "OldCaseOutWard", "Approved", "AllApproved"}.Select(Function(c) CInt(loRow(c))).ToArray())
    End Sub

    ' Rows of vw_ChallanRevenueReport: month, heads RI23/RI23A, track, area, challan and payment dates, CC no. and date.
    Private Shared Sub Challan(ByVal piMonth As Integer, ByVal pdRI23 As Decimal, ByVal pdRI23A As Object, ByVal psTrack As String, ByVal piArea As Integer, ByVal pdChallan As Date, ByVal pdPaid As Date, Optional ByVal psCCNo As String = "", Optional ByVal piArchitect As Integer = 1)
        ' Month numbers 1 to 3 pick the JAN, FEB or MAR label and give monthyearint 202401 to
        ' 202403; any other number throws. The label ignores the challan date, so a row can carry
        ' a 2024 label yet be dated outside the range. RI23B and RI23C are always 1 and 2, and the
        ' inward date is the challan date. A row without a CC number gets the 1900 placeholder as
        ' its CC date.
        Insert("vw_challanrevenuereport", "monthyear, monthyearint, ri23, ri23a, ri23b, ri23c, architectid, casedept, casetrack, areacode, challandate, inwarddate, paymentdate, ccno, ccdate",
               {"JAN", "FEB", "MAR"}(piMonth - 1) & " 2024", 202400 + piMonth, pdRI23, pdRI23A, 1D, 2D, piArchitect, "BP", psTrack, piArea, pdChallan, pdChallan, pdPaid, psCCNo, If(psCCNo = "", New Date(1900, 1, 1), pdChallan))
    End Sub

    ''' <summary>
    ''' The filters are department BP, track RT, areas 5 and 6, challan date in the year, and heads
    ''' 1 and 2. Four of the seven rows pass, and each of the other three breaks exactly one filter.
    ''' </summary>
    <Fact>
    Public Sub GetChallanRevenue_SumsTheHeadsPerMonth()
        Reset("vw_challanrevenuereport")
        Challan(1, 100, 10D, "RT", 5, New Date(2024, 1, 10), New Date(2024, 1, 11))
        Challan(1, 50, 5D, "RT", 5, New Date(2024, 1, 20), New Date(2024, 1, 21))
        ' Nothing goes into ri23a as a database null. FEB's expected RI23A of 0 shows the report
        ' totals a null head as zero.
        Challan(2, 70, Nothing, "RT", 6, New Date(2024, 2, 3), New Date(2024, 2, 3))
        ' A payment date of 1900 marks an unpaid challan. This row is left out although it matches
        ' every other filter.
        Challan(2, 900, 9D, "RT", 5, New Date(2024, 2, 3), New Date(1900, 1, 1))  ' not paid
        Challan(2, 900, 9D, "FT", 5, New Date(2024, 2, 3), New Date(2024, 2, 3))  ' other track
        Challan(3, 900, 9D, "RT", 7, New Date(2024, 3, 3), New Date(2024, 3, 3))  ' other area
        ' The helper labels this row JAN 2024 but dates it in the previous year. Its absence shows
        ' the range is applied to the challan date, not the month label.
        Challan(1, 900, 9D, "RT", 5, New Date(2023, 1, 3), New Date(2023, 1, 3))  ' before the range

        ' The head list "1,2" is expected to yield the RI23 and RI23A columns, one row per month.
        Dim loRows = Rows(moReports.GetChallanRevenue(sDeptNm:="BP", sCaseTrack:="RT", sArea:="5,6", iDateType:=Reports.DateType.ChallanDate, pdtFromDate:=D1, pdtToDate:=D2, psbudgethead:="1,2"))

        Assert.Equal({"JAN 2024", "FEB 2024"}, Col(loRows, "MonthYear"))
        ' JAN gives 100 + 50 = 150 for RI23 and 10 + 5 = 15 for RI23A. FEB keeps only the area-6
        ' row, with 70 and a null.
        Assert.Equal({150D, 70D}, loRows.Select(Function(r) CDec(r("RI23"))).ToArray())
        Assert.Equal({15D, 0D}, loRows.Select(Function(r) CDec(r("RI23A"))).ToArray())
    End Sub

    ''' <summary>
    ''' Only the first row has a CC number. The third row's challan and inward date fall in the
    ''' earlier year, although its label says FEB 2024.
    ''' </summary>
    <Fact>
    Public Sub GetChallanRevenue_DateTypesAndHeadLists()
        Reset("vw_challanrevenuereport")
        Challan(1, 100, 10D, "RT", 5, New Date(2024, 1, 10), New Date(2024, 1, 11), "CC-1")
        Challan(1, 40, 4D, "RT", 5, New Date(2024, 1, 12), New Date(2024, 1, 12))
        Challan(2, 30, 3D, "RT", 5, New Date(2023, 2, 12), New Date(2024, 2, 12))

        ' CC date: only challans with a CC number and date count; RI23C may stand anywhere in the head list.
        Dim loCC = Rows(moReports.GetChallanRevenue(iDateType:=Reports.DateType.CCDate, pdtFromDate:=D1, pdtToDate:=D2, psbudgethead:="4,3")).Single()
        ' The lone CC row gives the helper's fixed 1 and 2 for RI23B and RI23C. The reversed head
        ' list "4,3" still yields both.
        Assert.Equal(1D, CDec(loCC("RI23B")))
        Assert.Equal(2D, CDec(loCC("RI23C")))
        ' "NA" gives the months alone.
        Dim loNA = Rows(moReports.GetChallanRevenue(iDateType:=Reports.DateType.InwardDate, pdtFromDate:=D1, pdtToDate:=D2))
        ' With psbudgethead left out, the head columns drop. The inward-date range keeps the two
        ' January rows and drops the third row, whose inward date is in the earlier year.
        Assert.Equal({"JAN 2024"}, Col(loNA, "MonthYear"))
        ' Two columns remain, none of them a head total. The unknown date type below keeps all
        ' three rows, which group into JAN and FEB, hence a length of two.
        Assert.Equal(2, loNA(0).Table.Columns.Count)
        ' A date type the report does not know adds no date condition.
        Assert.Equal(2, Rows(moReports.GetChallanRevenue(iDateType:=Reports.DateType.SiteVisitDate, pdtFromDate:=D1, pdtToDate:=D2)).Length)
    End Sub

    ''' <summary>
    ''' Architect 1 has two area-5 rows. Architect 2 has one area-6 row and one area-7 row, which
    ''' the area list "5,6" must drop.
    ''' </summary>
    <Fact>
    Public Sub GetArchitectRevenue_SumsTheHeadsPerArchitect()
        Reset("vw_challanrevenuereport", "person")
        Insert("person", "personid, name", 1, "Borkar")
        Insert("person", "personid, name", 2, "Apte")
        Challan(1, 100, 10D, "RT", 5, New Date(2024, 1, 10), New Date(2024, 1, 11), piArchitect:=1)
        Challan(2, 60, 6D, "RT", 5, New Date(2024, 2, 10), New Date(2024, 2, 11), piArchitect:=1)
        Challan(2, 20, 2D, "RT", 6, New Date(2024, 2, 10), New Date(2024, 2, 11), piArchitect:=2)
        Challan(2, 900, 9D, "RT", 7, New Date(2024, 2, 10), New Date(2024, 2, 11), piArchitect:=2)  ' other area

        ' The head list "4,1" asks for RI23C and RI23, grouped per architect and named from the
        ' person table.
        Dim loRows = Rows(moReports.GetArchitectRevenue(sArea:="5,6", iDateType:=Reports.DateType.InwardDate, pdtFromDate:=D1, pdtToDate:=D2, psbudgethead:="4,1"))

        ' Rows come back in name order, so architect 2's name sorts first.
        Assert.Equal({"Apte", "Borkar"}, Col(loRows, "Name"))
        ' Architect 1 gets RI23 100 + 60 = 160 and RI23C 2 + 2 = 4, from the helper's fixed 2 per
        ' row. Architect 2 keeps only its area-6 row, giving 20 and 2.
        Assert.Equal({20D, 160D}, loRows.Select(Function(r) CDec(r("RI23"))).ToArray())
        Assert.Equal({2D, 4D}, loRows.Select(Function(r) CDec(r("RI23C"))).ToArray())
    End Sub

    ''' <summary>
    ''' This seeds one row of the architect summary view with bcpno "B" &amp; id, plot "P" &amp; id,
    ''' DE name "DE " &amp; piDE, proposal type "R", status 1 and a fixed EE id of 21. The ward goes
    ''' into wardid and the area into areacode, which the tracking test filters as zone and ward.
    ''' </summary>
    Private Shared Sub ArchitectProposal(ByVal id As Integer, ByVal piArchitect As Integer, ByVal psName As String, ByVal piType As Integer, ByVal pdInward As Date, Optional ByVal piWard As Integer = 1, Optional ByVal piArea As Integer = 5, Optional ByVal piDE As Integer = 11)
        Insert("vw_architectwisesummaryreport", "proposalid, bcpno, inwarddate, locationname, applicantname, architectid, architectname, architecttype, proposalstatus, wardid, areacode, proposaltype, casetype, plotno, deid, dename, eeid, eename",
               id, "B" & id, pdInward, "North", "Owner " & id, piArchitect, psName, piType, 1, piWard, piArea, "R", "New", "P" & id, piDE, "DE " & piDE, 21, "EE")
    End Sub

    ''' <summary>
    ''' This uses architect 3, type 1 and month-first date strings. Only proposal 1 passes; the
    ''' others are another architect, another type or the earlier year.
    ''' </summary>
    <Fact>
    Public Sub GetArchitectSummaryReport_ListsTheArchitectsProposals()
        Reset("vw_architectwisesummaryreport")
        ArchitectProposal(1, 3, "Kale", 1, New Date(2024, 1, 15))
        ArchitectProposal(2, 4, "Apte", 1, New Date(2024, 2, 1))
        ArchitectProposal(3, 3, "Kale", 2, New Date(2024, 2, 1))  ' other type
        ArchitectProposal(4, 3, "Kale", 1, New Date(2023, 2, 1))  ' before the range

        Dim loRow = Rows(moReports.GetArchitectSummaryReport(3, 1, "1/1/2024", "12/31/2024")).Single()
        ' BCPNoInDt joins the bcp number, a space and a slash, and the inward date as day, month
        ' and two-digit year. TrimEnd removes any trailing padding the column carries.
        Assert.Equal("B1 /15/01/24", CStr(loRow("BCPNoInDt")).TrimEnd())
        Assert.Equal("Owner 1", loRow("ApplicantName"))
        ' Architect 0 lists every architect of the type.
        Assert.Equal({"Apte", "Kale"}, Col(Rows(moReports.GetArchitectSummaryReport(0, 1, "1/1/2024", "12/31/2024")), "ArchitectName"))
    End Sub

    ''' <summary>
    ''' The filters are names containing "arc" and person subclass 2. Only the first two rows pass;
    ''' the last row is from the earlier year.
    ''' </summary>
    <Fact>
    Public Sub GetArchitectSummary_TotalsPerArchitect()
        Reset("vw_architectwisesummary")
        Dim lsCols = "architectid, architectname, registrationno, personclsid, personsubclsid, totalinbox, totalpending, totalscrutinized, totaldwgverified, totaldwgnotinformat, totaldwgrejected, totalinprocess, totalrejected, totalplanapproved, totalapproved, inwarddate"
        ' After the name come the registration number, class 5, subclass 2, then ten counters from
        ' inbox to approved, then the inward date.
        Insert("vw_architectwisesummary", lsCols, 1, "Archana", "R1", 5, 2, 1, 1, 1, 1, 1, 1, 2, 0, 0, 1, New Date(2024, 3, 1))
        Insert("vw_architectwisesummary", lsCols, 1, "Archana", "R1", 5, 2, 2, 0, 0, 0, 0, 0, 0, 1, 0, 0, New Date(2024, 4, 1))
        Insert("vw_architectwisesummary", lsCols, 2, "Archit", "R2", 5, 3, 9, 9, 9, 9, 9, 9, 9, 9, 9, 9, New Date(2024, 4, 1))      ' other type
        Insert("vw_architectwisesummary", lsCols, 3, "Bhave", "R3", 5, 2, 9, 9, 9, 9, 9, 9, 9, 9, 9, 9, New Date(2024, 4, 1))       ' other name
        Insert("vw_architectwisesummary", lsCols, 1, "Archana", "R1", 5, 2, 9, 9, 9, 9, 9, 9, 9, 9, 9, 9, New Date(2023, 4, 1))    ' before the range

        ' The lower-case "arc" must still match a name that starts with a capital A. The two rows
        ' of architect 1 fold into one.
        Dim loRow = Rows(moReports.GetArchitectSummary("arc", 2, D1, D2)).Single()

        Assert.Equal("R1", loRow("RegistrationNo"))
        ' Over the two rows, the ten counters total 12. The six from inbox to drawing rejected
        ' come to 3+1+1+1+1+1 = 8, and the four from in-process to approved come to 2+1+0+1 = 4.
        ' These are the two asserted values.
        Assert.Equal(8, CInt(loRow("PreeApproval")))
        Assert.Equal(4, CInt(loRow("ConvertToMRTP")))
    End Sub

    ''' <summary>
    ''' Architect 3's rows are inserted out of order, so the assertion checks that the report sorts
    ''' them. Architect 4's proposal and the earlier-year one drop out.
    ''' </summary>
    <Fact>
    Public Sub GetArchitectDetail_ListsTheArchitectsProposalsWithArea()
        Reset("ellano_templateproposals", "record$location")
        Insert("record$location", "locationid, locationname", 5, "North")
        Insert("ellano_templateproposals", "proposalid, bcpno, areacode, architectid, inwarddate", 2, "B2", 5, 3, New Date(2024, 2, 1))
        Insert("ellano_templateproposals", "proposalid, bcpno, areacode, architectid, inwarddate", 1, "B1", 5, 3, New Date(2024, 1, 1))
        Insert("ellano_templateproposals", "proposalid, bcpno, areacode, architectid, inwarddate", 3, "B3", 5, 4, New Date(2024, 1, 1))  ' other architect
        Insert("ellano_templateproposals", "proposalid, bcpno, areacode, architectid, inwarddate", 4, "B4", 5, 3, New Date(2023, 1, 1))  ' before the range

        Dim loRows = Rows(moReports.GetArchitectDetail(3, D1, D2))

        Assert.Equal({"B1", "B2"}, Col(loRows, "BCPNo"))
        ' AreaName is looked up from record$location by area code 5.
        Assert.Equal("North", loRows(0)("AreaName"))
    End Sub

    ' A proposal of area piArea whose message went to person piTarget.
    Private Shared Sub PendingProposal(ByVal id As Integer, ByVal piArea As Integer, ByVal piStatus As Integer, ByVal pdInward As Date, Optional ByVal piTarget As Integer = 7)
        ' Each proposal's docid equals its id and becomes the msgid of its flow target row. The
        ' target person defaults to 7, and every such row uses flowid 1.
        Insert("bppmc_templateproposals", "proposalid, docid, bcpno, areacode, proposalstatus, inwarddate, applicantname", id, id, "B" & id, piArea, piStatus, pdInward, "Owner " & id)
        Insert("message_flow_target", "msgid, flowid, targetid", id, 1, piTarget)
    End Sub

    ''' <summary>
    ''' This uses person 7, area "5" and month-first strings for the range. Proposals 1 and 2 count;
    ''' the others are area 6, person 8 or the earlier year.
    ''' </summary>
    <Fact>
    Public Sub GetProposalSummaryReport_CountsThePersonsProposalsByStatus()
        Reset("bppmc_templateproposals", "message_flow_target", "record$location")
        Insert("record$location", "locationid, locationname", 5, "North")
        PendingProposal(1, 5, 1, New Date(2024, 2, 1))
        PendingProposal(2, 5, 3, New Date(2024, 3, 1))
        PendingProposal(3, 6, 1, New Date(2024, 3, 1))           ' other area
        PendingProposal(4, 5, 1, New Date(2024, 3, 1), 8)        ' other person
        PendingProposal(5, 5, 1, New Date(2023, 3, 1))           ' before the range

        Dim loRow = Rows(moReports.GetProposalSummaryReport("5", "1/1/2024", "12/31/2024", 7)).Single()

        Assert.Equal("North", loRow("LocationName"))
        ' Status 1 counts as in process and status 3 as approved. So the two inward proposals
        ' split 1 and 1, with no rejection.
        Assert.Equal({2, 1, 0, 1}, {"TotalInward", "TotalInProcess", "TotalRejected", "TotalApproved"}.Select(Function(c) CInt(loRow(c))).ToArray())
    End Sub

    ''' <summary>
    ''' sZone is matched against the seeded wardid, which is 1 for every row, and sWard against
    ''' areacode, so area 7 is the other ward here. DE "11" drops proposal 4, and the range drops
    ''' proposal 5.
    ''' </summary>
    <Fact>
    Public Sub GetProposalTracking_FiltersWardTypeAndDE()
        Reset("vw_architectwisesummaryreport")
        ArchitectProposal(1, 3, "Kale", 1, New Date(2024, 1, 15), piArea:=5)
        ArchitectProposal(2, 3, "Kale", 1, New Date(2024, 2, 15), piArea:=6)
        ArchitectProposal(3, 3, "Kale", 1, New Date(2024, 2, 15), piArea:=7)           ' other ward
        ArchitectProposal(4, 3, "Kale", 1, New Date(2024, 2, 15), piArea:=5, piDE:=12)  ' other DE
        ArchitectProposal(5, 3, "Kale", 1, New Date(2023, 2, 15), piArea:=5)           ' before the range

        Dim loRows = Rows(moReports.GetProposalTracking(DEID:="11", sPropTyp:="R", sZone:="1", sWard:="5,6", pdtFromDate:=D1, pdtToDate:=D2, DEOREDFlag:=1))

        ' The report's order is not asserted, so the numbers are sorted before the compare.
        Assert.Equal({"B1", "B2"}, Col(loRows, "BCPNo").OrderBy(Function(s) s).ToArray())
        Assert.Equal("DE 11", loRows(0)("DEName"))
    End Sub

    ''' <summary>
    ''' The proposal's parent id is 100 + id, which is the key a sanction row is looked up by. The
    ''' certificate is dated 9 days after inward, and its plinth area is 80 + id.
    ''' </summary>
    Private Shared Sub Plinth(ByVal id As Integer, ByVal piType As Integer, ByVal psPCCNo As String, ByVal pdInward As Date)
        Insert("bppmc_templateproposals", "proposalid, parentproposalid, bcpno, areacode, inwarddate, totalfsi, plotno", id, 100 + id, "B" & id, 5, pdInward, 1.5D, "P" & id)
        Insert("bppmc_plintcertificate", "proposalid, pccno, pccdate, certificatetype, plintharea", id, psPCCNo, pdInward.AddDays(9), piType, 80D + id)
    End Sub

    ''' <summary>
    ''' The filter is certificate type "1", sorted on BCPNO descending. Proposals 1 and 2 pass; 3 is
    ''' type 2, 4 has only a blank number, and 5 is in the earlier year.
    ''' </summary>
    <Fact>
    Public Sub GetPlinthAndOccupancyDetails_ListsCertificatesOfTheType()
        Reset("bppmc_templateproposals", "bppmc_plintcertificate", "bppmc_templatesanctions", "record$location")
        Insert("record$location", "locationid, locationname, locationshortname", 5, "North", "N")
        Plinth(1, 1, "PCC1", New Date(2024, 1, 5))
        Plinth(2, 1, "PCC2", New Date(2024, 2, 5))
        Plinth(3, 2, "PCC3", New Date(2024, 2, 5))   ' other certificate type
        Plinth(4, 1, " ", New Date(2024, 2, 5))      ' no certificate number yet
        Plinth(5, 1, "PCC5", New Date(2023, 2, 5))   ' before the range
        ' Only parent 101, proposal 1's parent, gets a sanction row. Proposal 2 therefore shows
        ' how a missing sanction comes back.
        Insert("bppmc_templatesanctions", "proposalid, tenaments", 101, 4)

        Dim loRows = Rows(moReports.getPlinthAndOccupancyDetails("1", D1, D2, "BCPNO", Reports.SortOrd.DESCENDING, 1))

        ' The descending sort puts B2 first, so loRows(1) is proposal 1.
        Assert.Equal({"B2", "B1"}, Col(loRows, "BCPNO"))
        Assert.Equal("PCC1", loRows(1)("PCCNo"))
        ' Tenaments 4 comes through parent 101. Proposal 2's parent 102 has no sanction, so its
        ' value is DBNull. Plinth area 81 is 80 + 1.
        Assert.Equal(4, CInt(loRows(1)("Tenaments")))
        Assert.Equal(DBNull.Value, loRows(0)("Tenaments"))
        Assert.Equal(81D, CDec(loRows(1)("PlinthArea")))
        Assert.Equal("N", loRows(1)("LOCATIONSHORTNAME"))
    End Sub

    <Fact>
    Public Sub GetPlinthAndOccupancyDetails_BadInputLogsAndReturnsNothing()
        Reset("bppmc_templateproposals", "bppmc_plintcertificate", "bppmc_templatesanctions", "record$location")
        Insert("record$location", "locationid, locationname", 5, "North")
        ' An empty certificate number marks a pending certificate. An inward date on day 5 of
        ' January gives a certificate date of day 14.
        Plinth(1, 1, "", New Date(2024, 1, 5))
        ' Pending certificates, filtered on the certificate date.
        Assert.Equal({"B1"}, Col(Rows(moReports.getPlinthAndOccupancyDetails("1", D1, D2, piIsCCGenerated:=0, piDateFlag:=1)), "BCPNO"))
        ' A range ending on day 10 holds inward day 5 but not certificate day 14, so no row comes
        ' back. This shows that piDateFlag 1 moves the range to the certificate date.
        Assert.Empty(Rows(moReports.getPlinthAndOccupancyDetails("1", New Date(2024, 1, 1), New Date(2024, 1, 10), piDateFlag:=1)))
        ' Two inputs make the method return Nothing instead of a table: a certificate type that is
        ' not a plain number list, and, below, a sort column carrying more than a column name.
        Assert.Null(moReports.getPlinthAndOccupancyDetails("1 or 1=1"))
        Assert.Null(moReports.getPlinthAndOccupancyDetails("1", psSortOnColumn:="BCPNO; drop"))
    End Sub

    ''' <summary>
    ''' The rows are inserted out of order. Proposal 3 (status 3) and proposal 4 (earlier year) must
    ''' not appear.
    ''' </summary>
    <Fact>
    Public Sub NocPendencyReport_ListsProposalsStillInProcess()
        Reset("bppmc_templateproposals", "message_flow_target", "record$location")
        Insert("record$location", "locationid, locationname", 5, "North")
        PendingProposal(2, 5, 1, New Date(2024, 3, 1))
        PendingProposal(1, 5, 1, New Date(2024, 2, 1))
        PendingProposal(3, 5, 3, New Date(2024, 3, 1))   ' approved
        PendingProposal(4, 5, 1, New Date(2023, 3, 1))   ' before the range

        ' An empty to-date string still returns both in-process proposals dated from the from date
        ' onward.
        Dim loRows = Rows(moReports.NocPendencyReport("1/1/2024", ""))

        Assert.Equal({"B1", "B2"}, Col(loRows, "BCPNo"))
        Assert.Equal("North", loRows(0)("LocationName"))
        ' DaysPending is the inward date subtracted from today, in whole days. The test recomputes
        ' it from Today, so it holds on any run day.
        Assert.Equal((Today - New Date(2024, 2, 1)).Days, CInt(loRows(0)("DaysPending")))
    End Sub

    ''' <summary>
    ''' Ages of 10, 45 and 100 days put one area-5 proposal in each band. Area 6 has one proposal
    ''' pending for 5 days and one approved proposal, which drops out.
    ''' </summary>
    <Fact>
    Public Sub NocPendencyAbstractReport_CountsPendingProposalsPerAreaByAge()
        Reset("bppmc_templateproposals", "message_flow_target", "record$location")
        Insert("record$location", "locationid, locationname", 5, "North")
        Insert("record$location", "locationid, locationname", 6, "South")
        PendingProposal(1, 5, 1, Today.AddDays(-10))
        PendingProposal(2, 5, 1, Today.AddDays(-45))
        PendingProposal(3, 5, 1, Today.AddDays(-100))
        PendingProposal(4, 6, 1, Today.AddDays(-5))
        PendingProposal(5, 6, 3, Today.AddDays(-5))   ' approved

        ' With both date strings empty, every pending proposal is still returned. The method
        ' returns the DataTable itself, so the test checks it is not Nothing before reading rows.
        Dim loTable = moReports.NocPendencyAbstractReport("", "")

        Assert.NotNull(loTable)
        Dim loRows = loTable.Rows.Cast(Of DataRow)().ToArray()
        Assert.Equal({"North", "South"}, Col(loRows, "LocationName"))
        ' 10 days falls in Upto30Days, 45 in Days31To60 and 100 in Above60Days, for a total of 3.
        Assert.Equal({3, 1, 1, 1}, {"TotalPending", "Upto30Days", "Days31To60", "Above60Days"}.Select(Function(c) CInt(loRows(0)(c))).ToArray())
        Assert.Equal(1, CInt(loRows(1)("TotalPending")))
    End Sub

    Private Shared Sub Pending(ByVal piArea As Integer, ByVal psName As String, ByVal pdInward As Date, ByVal piCount As Integer, Optional ByVal piWard As Integer = 1, Optional ByVal pdBuiltUp As Decimal = 100)
        ' Each row fills the eleven id columns with 1 to 11. Clerk, je and aeje take piCount; ae,
        ' dycp, dyco and co are 0; the other nine designation columns are 1. Built-up area
        ' defaults to 100, and areabelow2000 and areaabove2000 are fixed at 3 and 4.
        Insert("vw_pendingproposals", "areacode, locationname, wardid, locatedat, inwarddate, builtuparea, areabelow2000, areaabove2000, clerkid, jeid, deid, dyceid, ceid, msid, aeid, dycpid, atpoid, dycoid, coid, clerk, ms, je, ae, aeje, de, dcrcell, dycp, dyce, atpo, tpo, dyco, ac, ce, co, comm",
               piArea, psName, piWard, 1, pdInward, pdBuiltUp, 3, 4, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, piCount, 1, piCount, 0, piCount, 1, 1, 0, 1, 1, 1, 0, 1, 1, 0, 1)
    End Sub

    ''' <summary>
    ''' With no filters, the two North rows (counts 2 and 3) fold into one row, sorted ahead of
    ''' South.
    ''' </summary>
    <Fact>
    Public Sub GetPendingProposalReport_SumsPerArea()
        Reset("vw_pendingproposals")
        Pending(6, "South", New Date(2024, 1, 1), 5)
        Pending(5, "North", New Date(2024, 1, 1), 2)
        Pending(5, "North", New Date(2024, 2, 1), 3)

        Dim loRows = Rows(moReports.GetPendingProposalReport())

        Assert.Equal({"North", "South"}, Col(loRows, "LocationName"))
        Assert.Equal(5, CInt(loRows(0)("CLERK")))
        Assert.Equal(5, CInt(loRows(0)("AEJE")))
        ' For North, each piCount column comes to 2 + 3 = 5, and each one-valued column to 1 + 1 =
        ' 2. The expected total adds two columns of the first kind and five of the second.
        Assert.Equal(5 + 5 + 2 + 2 + 2 + 2 + 2, CInt(loRows(0)("Total")))
    End Sub

    ''' <summary>
    ''' The earlier-year row and the ward-2 row drop out. The call passes "" as the organisation,
    ''' then -1 and 1.
    ''' </summary>
    <Fact>
    Public Sub GetPendencyProposal_SumsPerWardInTheRange()
        Reset("vw_pendingproposals")
        Pending(5, "North", New Date(2024, 1, 10), 2)
        Pending(5, "North", New Date(2024, 2, 10), 3)
        Pending(6, "South", New Date(2024, 2, 10), 4, piWard:=2)     ' other ward
        Pending(5, "North", New Date(2023, 2, 10), 9)                ' before the range

        Dim loRow = Rows(moReports.GetPendencyProposal(D1, D2, "", -1, 1)).Single()

        Assert.Equal("North", loRow("LocationName"))
        Assert.Equal(5, CInt(loRow("CLERK")))
        ' The ten expected terms are two columns at 5, four at 2 and four at 0, matching the North
        ' sums of the seeded columns.
        Assert.Equal(5 + 2 + 5 + 0 + 0 + 0 + 2 + 2 + 0 + 2, CInt(loRow("Total")))
        ' A day-first culture leaves the range as it is.
        Dim loCulture = Threading.Thread.CurrentThread.CurrentCulture
        ' Under a day-first culture the year bounds must not be reread with day and month swapped.
        ' The same North row must still come back.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-GB")
        Try
            Assert.Equal(5, CInt(Rows(moReports.GetPendencyProposal(D1, D2, "", -1, 1)).Single()("CLERK")))
        Finally
            ' The culture is restored in Finally, so a failed assert cannot leave later tests on
            ' this thread running under en-GB.
            Threading.Thread.CurrentThread.CurrentCulture = loCulture
        End Try
    End Sub

    ''' <summary>
    ''' North has built-up area 150 and count 2; South has 250 and count 3.
    ''' </summary>
    <Fact>
    Public Sub GetPendencyProposal_OrganisationLayouts()
        Reset("vw_pendingproposals")
        Pending(5, "North", New Date(2024, 1, 10), 2, pdBuiltUp:=150)
        Pending(6, "South", New Date(2024, 1, 10), 3, pdBuiltUp:=250)

        ' TALVALIX: five designations, no ward column.
        Dim loTal = Rows(moReports.GetPendencyProposal(D1, D2, "TALVALIX", 6))
        ' The argument 6 leaves only the area-6 South row, so CLERK is its count of 3.
        Assert.Equal(3, CInt(loTal.Single()("CLERK")))
        Assert.False(loTal(0).Table.Columns.Contains("WardID"))
        ' The total covers five designation columns: two carrying the count 3 and three carrying
        ' 1.
        Assert.Equal(3 + 3 + 1 + 1 + 1, CInt(loTal(0)("Total")))
        ' TORDAVEX: built-up area up to 200, then above it.
        Assert.Equal({"North"}, Col(Rows(moReports.GetPendencyProposal(D1, D2, "TORDAVEX", piBuiltupArea:=1)), "LocationName"))
        ' Built-up flag 1 keeps the 150 row (up to 200), and flag 2 keeps the 250 row (above it).
        Assert.Equal({"South"}, Col(Rows(moReports.GetPendencyProposal(D1, D2, "TORDAVEX", piBuiltupArea:=2)), "LocationName"))
    End Sub

    ' Proposals at designation 3 in ward 5: the latest flow target's post holder is listed.
    Private Shared Sub SeedDesignationPendency()
        ' Each proposal gets two flow targets: post 20 at flow 1 and post 21 at flow 2. The latest
        ' flow's post is therefore always 21, whose holder is person 2. Designation 3 is the only
        ' designation given a name.
        Reset("bppmc_templateproposals", "message", "designation", "message_flow_target", "person")
        Insert("designation", "designationid, designationname", 3, "JE")
        Insert("person", "personid, name, postid", 1, "Old", 20)
        Insert("person", "personid, name, postid", 2, "Ravi", 21)
        DesignationProposal(1, 5, 1, 3, New Date(2024, 2, 1))
        DesignationProposal(2, 5, 2, 3, New Date(2024, 1, 1))
        DesignationProposal(3, 5, 3, 3, New Date(2024, 1, 1))   ' approved
        DesignationProposal(4, 6, 1, 3, New Date(2024, 1, 1))   ' other ward
        DesignationProposal(5, 5, 1, 4, New Date(2024, 1, 1))   ' other designation
        DesignationProposal(6, 5, 1, 3, New Date(2023, 1, 1))   ' before the range
    End Sub

    ''' <summary>
    ''' The message id equals the proposal's docid and carries the current designation. Both flow
    ''' targets name posts, not persons.
    ''' </summary>
    Private Shared Sub DesignationProposal(ByVal id As Integer, ByVal piArea As Integer, ByVal piStatus As Integer, ByVal piDesg As Integer, ByVal pdInward As Date)
        Insert("bppmc_templateproposals", "proposalid, docid, bcpno, areacode, proposalstatus, inwarddate, plotno", id, id, "B" & id, piArea, piStatus, pdInward, "P" & id)
        Insert("message", "msgid, currentdesignationid", id, piDesg)
        Insert("message_flow_target", "msgid, flowid, targetpostid", id, 1, 20)
        Insert("message_flow_target", "msgid, flowid, targetpostid", id, 2, 21)
    End Sub

    ''' <summary>
    ''' With designation 3 and ward 5, proposals 1 (status 1) and 2 (status 2) come back. The
    ''' approved, other-ward, other-designation and earlier-year proposals drop out.
    ''' </summary>
    <Fact>
    Public Sub GetDesignationWisePendencyProposal_ListsTheLatestHolder()
        SeedDesignationPendency()

        Dim loRows = Rows(moReports.GetDesignationWisePendencyProposal(D1, D2, 3, 5, "3"))

        ' Proposal 2 has the earlier inward date and is listed first.
        Assert.Equal({"B2", "B1"}, Col(loRows, "BCPNo"))
        Assert.Equal({"Ravi", "Ravi"}, Col(loRows, "Name"))
        ' TargetPostID 21 comes from the flow with the higher flow id.
        Assert.Equal(21, CInt(loRows(0)("TargetPostID")))
        Assert.Equal("JE", loRows(0)("DesignationName"))
    End Sub

    ''' <summary>
    ''' Same seeds, but the KMC form keeps only status 1, so proposal 2 drops.
    ''' </summary>
    <Fact>
    Public Sub GetDesignationWisePendencyProposal_KMC_ListsInProcessOnly()
        SeedDesignationPendency()

        Dim loRow = Rows(moReports.GetDesignationWisePendencyProposal_KMC(D1, D2, 3, 5)).Single()

        Assert.Equal("B1", loRow("BCPNo"))
        Assert.Equal("Ravi", loRow("Name"))
    End Sub

    ''' <summary>
    ''' Land use 7 reaches case types through two lookups: plot 70's land use in bp_colony_plots,
    ''' and item 71's parent in bp_misc. Type 99 has neither.
    ''' </summary>
    <Fact>
    Public Sub GetMonthWiseInwardCases_IMC_FiltersAndSorts()
        Reset("viewinwardcaseimc", "bp_colony_plots", "bp_misc")
        Insert("bp_colony_plots", "plotid, landuse", 70, 7)
        Insert("bp_misc", "id, parentid", 71, 7)
        Dim lsCols = "proposalid, bcpno, inwarddate, areaname, casetypeid, proposaltype, zone, ward, sanctiontype, status"
        ' Inward dates here are stored as day-first text, yet the year range still keeps the rows
        ' of that year and drops proposal 7.
        Insert("viewinwardcaseimc", lsCols, 1, "B1", "15/01/2024", "North", 2, 70, 1, 5, 1, "In process")
        Insert("viewinwardcaseimc", lsCols, 2, "B2", "20/03/2024", "North", 2, 71, 1, 5, 1, "Approved")
        Insert("viewinwardcaseimc", lsCols, 3, "B3", "20/03/2024", "North", 2, 99, 1, 5, 1, "x")   ' other use
        Insert("viewinwardcaseimc", lsCols, 4, "B4", "20/03/2024", "North", 3, 70, 1, 5, 1, "x")   ' other case type
        Insert("viewinwardcaseimc", lsCols, 5, "B5", "20/03/2024", "North", 2, 70, 2, 5, 1, "x")   ' other zone
        Insert("viewinwardcaseimc", lsCols, 6, "B6", "20/03/2024", "North", 2, 70, 1, 5, 2, "x")   ' other sanction type
        Insert("viewinwardcaseimc", lsCols, 7, "B7", "20/03/2023", "North", 2, 70, 1, 5, 1, "x")   ' before the range

        ' The filters are case type 2, zone 1, ward 5 and sanction type "1", sorted on BCPNo
        ' descending.
        Dim loRows = Rows(moReports.GetMonthWiseInwardCases_IMC(sPropTyp:="7", sCaseType:="2", pdtFromDate:=D1, pdtToDate:=D2, psSortOnColumn:="BCPNo", SortBy:=Reports.SortOrd.DESCENDING, piZone:=1, piWard:=5, psSantionedType:="1"))

        Assert.Equal({"B2", "B1"}, Col(loRows, "BCPNo"))
        Assert.Equal("Approved", loRows(0)("Status"))
        ' Case types and land uses may be comma lists.
        Assert.Equal({"B4", "B2", "B1"}, Col(Rows(moReports.GetMonthWiseInwardCases_IMC(sPropTyp:="7,8", sCaseType:="2,3", pdtFromDate:=D1, pdtToDate:=D2, psSortOnColumn:="BCPNo", SortBy:=Reports.SortOrd.DESCENDING, piZone:=1, piWard:=5, psSantionedType:="1")), "BCPNo"))
    End Sub

    ' A ward (10 or 11) under sector 20 under zone 30 ("East Zone"), and zone 31.
    Private Shared Sub SeedLocations()
        ' Locations form a tree through parentlocationid. Ward 10 sits under sector 20 under zone
        ' 30, ward 11 under sector 21 under zone 31, and the zones under 0.
        Reset("record$location")
        Dim lsCols = "locationid, locationname, parentlocationid"
        Insert("record$location", lsCols, 30, "East Zone", 0)
        Insert("record$location", lsCols, 31, "West Zone", 0)
        Insert("record$location", lsCols, 20, "Sector 1", 30)
        Insert("record$location", lsCols, 21, "Sector 2", 31)
        Insert("record$location", lsCols, 10, "Ward A", 20)
        Insert("record$location", lsCols, 11, "Ward B", 21)
    End Sub

    ''' <summary>
    ''' The filters are owner names containing "j", zone text "east", statuses 1 and 2, post 4, and
    ''' sent more than 5 days ago. Proposals 1 and 2 pass, and each other row breaks one filter.
    ''' </summary>
    <Fact>
    Public Sub GetListofProposals_FiltersStatusPostDaysAndZone()
        SeedLocations()
        Reset("vw_senioritylist")
        Dim lsCols = "proposalid, bcpno, wardid, proposalstatus, postid, sentdate, inwarddate, msgcreatedt, ownerfname"
        Insert("vw_senioritylist", lsCols, 1, "B1", 10, 1, 4, Today.AddDays(-10), New Date(2024, 2, 1), New Date(2024, 2, 2), "Joshi")
        Insert("vw_senioritylist", lsCols, 2, "B2", 10, 2, 4, Today.AddDays(-20), New Date(2024, 2, 1), New Date(2024, 2, 5), "Jadhav")
        Insert("vw_senioritylist", lsCols, 3, "B3", 10, 3, 4, Today.AddDays(-20), New Date(2024, 2, 1), New Date(2024, 2, 5), "Joshi")   ' other status
        Insert("vw_senioritylist", lsCols, 4, "B4", 10, 1, 5, Today.AddDays(-20), New Date(2024, 2, 1), New Date(2024, 2, 5), "Joshi")   ' other post
        ' This row was sent a day ago, which is under the 5-day threshold of miDays.
        Insert("vw_senioritylist", lsCols, 5, "B5", 10, 1, 4, Today.AddDays(-1), New Date(2024, 2, 1), New Date(2024, 2, 5), "Joshi")    ' sent recently
        ' Ward 11 rolls up to the West zone, so the lower-case "east" must not match it.
        Insert("vw_senioritylist", lsCols, 6, "B6", 11, 1, 4, Today.AddDays(-20), New Date(2024, 2, 1), New Date(2024, 2, 5), "Joshi")   ' other zone
        Insert("vw_senioritylist", lsCols, 7, "B7", 10, 1, 4, Today.AddDays(-20), New Date(2023, 2, 1), New Date(2024, 2, 5), "Joshi")   ' before the range

        Dim loRows = Rows(moReports.GetListofProposals(msOwnerName:="j", msZone:="east", msProposalStatus:="1,2", pdtFromDate:=D1, pdtToDate:=D2, msPostID:="4", miDays:=5))

        Assert.Equal({"B2", "B1"}, Col(loRows, "BCPNO"))
        ' The zone, sector and ward names come from walking ward 10 up the location tree.
        Assert.Equal("East Zone", loRows(0)("ZoneName"))
        Assert.Equal("Sector 1", loRows(0)("SectorName"))
        Assert.Equal("Ward A", loRows(0)("WardName"))
    End Sub

    ''' <summary>
    ''' Each row puts piN in totalinward and totalinprocess and 1 in the nine other counters. Plot
    ''' area defaults to 100.
    ''' </summary>
    Private Shared Sub Completing(ByVal piPerson As Integer, ByVal psName As String, ByVal piDesg As Integer, ByVal piSubType As Integer, ByVal piN As Integer, Optional ByVal pdPlot As Decimal = 100, Optional ByVal pdInward As Date = #2/1/2024#)
        Insert("vw_completingfilesreport", "personid, name, designationid, designationname, areacode, locationname, msgsubtypid, plotarea, inwarddate, totalinward, totalinprocess, totalrejected, totalscrutinized, totscrutinypending, totaldwgverified, totalfaild, docnotreceive, totalapproved, totalnotinformat, totalonhold",
               piPerson, psName, piDesg, "D" & piDesg, 5, "North", piSubType, pdPlot, pdInward, piN, piN, 1, 1, 1, 1, 1, 1, 1, 1, 1)
    End Sub

    ''' <summary>
    ''' The filters are designations "3,4" and message subtype 0. Person 3 (designation 5) and the
    ''' subtype-1 row drop out, and person 1's two rows fold into one.
    ''' </summary>
    <Fact>
    Public Sub GetEfficiencyofFiles_TotalsPerPerson()
        Reset("vw_completingfilesreport")
        Completing(1, "Ajay", 3, 0, 2)
        Completing(1, "Ajay", 3, 0, 3)
        Completing(2, "Bina", 4, 0, 1)
        Completing(3, "Chetan", 5, 0, 9)   ' other designation
        Completing(1, "Ajay", 3, 1, 9)     ' other message type

        ' The report's row order is not asserted; the rows are sorted on Name first.
        Dim loRows = Rows(moReports.GetEfficiencyofFiles("3,4", 0)).OrderBy(Function(r) CStr(r("Name"))).ToArray()

        Assert.Equal({"Ajay", "Bina"}, Col(loRows, "Name"))
        Assert.Equal(5, CInt(loRows(0)("TotalInProcess")))
        ' Person 1 gets in-process 2 + 3 = 5, plus seven of the one-valued counters at 1 + 1 = 2
        ' each.
        Assert.Equal(5 + 2 * 7, CInt(loRows(0)("Total")))
    End Sub

    ''' <summary>
    ''' Message subtype and status reason are fixed at 0. The hissa and final plot numbers are "H"
    ''' &amp; id and "F" &amp; id.
    ''' </summary>
    Private Shared Sub Seniority(ByVal id As Integer, ByVal piTarget As Integer, ByVal piStatus As Integer, ByVal pdLayout As Date, Optional ByVal piArea As Integer = 5, Optional ByVal pdInward As Date = #2/1/2024#)
        Insert("vw_senioritylist", "proposalid, bcpno, targetid, proposalstatus, msgsubtypid, areacode, subdivisionlayoutdate, inwarddate, statusreason, hissano, finalplotno",
               id, "B" & id, piTarget, piStatus, 0, piArea, pdLayout, pdInward, 0, "H" & id, "F" & id)
    End Sub

    <Fact>
    Public Sub GetDetailEfficiencyofFiles_ListsTheTargetsFiles()
        Reset("vw_senioritylist")
        ' The 1900 layout date carries a noon time, so the report's check for it must hold when
        ' the value is not midnight.
        Dim ld1900 As New Date(1900, 1, 1, 12, 0, 0)
        Seniority(1, 7, 1, New Date(2024, 1, 5))
        Seniority(2, 7, 1, ld1900)                 ' documents not in
        Seniority(3, 8, 1, New Date(2024, 1, 5))   ' other target
        Seniority(4, 7, 2, New Date(2024, 1, 5))   ' other status

        ' With target 7, status 1, subtype 0 and doc flag 2, only the file with a real layout date
        ' passes.
        Dim loRow = Rows(moReports.GetDetailEfficiencyofFiles(7, 1, 0, 2)).Single()
        Assert.Equal("B1", loRow("BCPNO"))
        ' Doc flag 1 keeps the files whose layout date is still the 1900 value.
        Assert.Equal({"B2"}, Col(Rows(moReports.GetDetailEfficiencyofFiles(7, 1, 0, 1)), "BCPNO"))
    End Sub

    ''' <summary>
    ''' Summary puts piZone in the wardid column and piWard in areacode. The summary view gets piN
    ''' in totalinward and 1 in every other counter. The file view dates its rows by
    ''' subdivisionlayoutdate instead of inward date.
    ''' </summary>
    Private Shared Sub Summary(ByVal psView As String, ByVal piZone As Integer, ByVal piWard As Integer, ByVal pdDate As Date, ByVal piN As Integer)
        If psView = "vw_summeryreport" Then
            Insert(psView, "wardid, areacode, inwarddate, totalinward, totalnotapproved, totalsendtolpa, totalfaild, totalapproved, totalinprocess, totalsanctioned, totalnotinformat, totalonhold, totaldocreceive", piZone, piWard, pdDate, piN, 1, 1, 1, 1, 1, 1, 1, 1, 1)
        Else
            Insert(psView, "wardid, areacode, subdivisionlayoutdate, totalinward, totalnotapproved, totalapproved, totaldocreceive", piZone, piWard, pdDate, piN, 1, 1, 1)
        End If
    End Sub

    ''' <summary>
    ''' Each row carries ward 10 or 11 in wardid and 0 as area, so zone 30 is reached only through
    ''' the location tree. Ward 11 belongs to zone 31.
    ''' </summary>
    <Fact>
    Public Sub GetSummaryTHMC_TotalsPerWardOfTheZone()
        SeedLocations()
        Reset("vw_summeryreport")
        Summary("vw_summeryreport", 10, 0, New Date(2024, 1, 5), 2)
        Summary("vw_summeryreport", 10, 0, New Date(2024, 2, 5), 3)
        Summary("vw_summeryreport", 11, 0, New Date(2024, 2, 5), 9)   ' ward of another zone
        Summary("vw_summeryreport", 10, 0, New Date(2023, 2, 5), 9)   ' before the range

        Dim loRow = Rows(moReports.GetSummaryTHMC(D1, D2, 30)).Single()

        ' Ward 10's two rows give inward 2 + 3 = 5 and on-hold 1 + 1 = 2.
        Assert.Equal(5, CInt(loRow("TotalInward")))
        Assert.Equal(2, CInt(loRow("TotalOnHold")))
        Assert.Equal("Ward A", loRow("WardName"))
        Assert.Equal("East Zone", loRow("ZoneName"))
    End Sub

    <Fact>
    Public Sub GetPendingProposals_ListsPostHoldersPerArea()
        ' Area 5 has pending rows in the range and three posts. Area 6's only pending row is from
        ' the earlier year.
        Reset("vw_pendingproposals", "mst_postarea", "mst_post", "person", "designation")
        Pending(5, "North", New Date(2024, 1, 10), 1)
        Pending(5, "North", New Date(2024, 2, 10), 2)
        Pending(6, "South", New Date(2023, 2, 10), 2)    ' before the range
        Insert("mst_postarea", "locationid, postid", 5, 1)
        Insert("mst_postarea", "locationid, postid", 5, 2)
        Insert("mst_postarea", "locationid, postid", 5, 3)
        Insert("mst_postarea", "locationid, postid", 6, 1)
        Dim lsCols = "id, postname, orderreferance, designationid, status"
        Insert("mst_post", lsCols, 1, "JE North", 1, 1, 1)
        ' Post 2 has designation 3 and status 2. Post 3, with designation 2, is the one left out.
        Insert("mst_post", lsCols, 2, "DE North", 2, 3, 2)
        Insert("mst_post", lsCols, 3, "Clerk", 1, 2, 1)   ' other designation
        Insert("person", "personid, name, postid", 1, "Asha", 1)
        Insert("person", "personid, name, postid", 2, "Bala", 2)
        Insert("person", "personid, name, postid", 3, "Chitra", 3)
        Insert("designation", "designationid, designationname", 1, "JE")
        Insert("designation", "designationid, designationname", 3, "DE")
        Insert("designation", "designationid, designationname", 2, "Clerk")

        Dim loRows = Rows(moReports.GetPendingProposals(D1, D2))

        ' Post status 2 comes back as "Above 2000" and status 1 as "Below 2000", each with the
        ' post holder and designation name.
        Assert.Equal({"Above 2000", "Below 2000"}, Col(loRows, "Status"))
        Assert.Equal({"Bala", "Asha"}, Col(loRows, "Name"))
        Assert.Equal("DE", loRows(0)("DesignationName"))
    End Sub

    ''' <summary>
    ''' The filters are designation 3, subtype 0, and plot area up to 200 with flag 1. Plots 150,
    ''' 200 and 120 pass; the 250 plot, designation 4 and the earlier-year row do not.
    ''' </summary>
    <Fact>
    Public Sub GetPreApprovalFiles_TotalsPerOfficerAndArea()
        Reset("vw_completingfilesreport")
        Completing(1, "Ajay", 3, 0, 2, 150)
        Completing(1, "Ajay", 3, 0, 3, 200)
        Completing(2, "Bina", 3, 0, 1, 120)
        Completing(3, "Chetan", 3, 0, 9, 250)                           ' larger plot
        Completing(4, "Deepa", 4, 0, 9, 100)                            ' other designation
        Completing(5, "Esha", 3, 0, 9, 100, New Date(2023, 1, 1))       ' before the range

        Dim loRows = Rows(moReports.GetPreApprovalFiles(3, 0, D1, D2, 200, 1))

        Assert.Equal({"Ajay", "Bina"}, Col(loRows, "Name"))
        ' Person 1's inward count is 2 + 3 = 5, and the plot of exactly 200 is included.
        Assert.Equal(5, CInt(loRows(0)("TotalInward")))
        Assert.Equal(10, CInt(loRows(0)("Total")))
    End Sub

    ''' <summary>
    ''' The filters are target 7, status list "1, 2" with a space after the comma, area 5 and
    ''' subtype 0. Proposals 1 and 2 pass.
    ''' </summary>
    <Fact>
    Public Sub GetDetailPreApproval_FiltersTargetStatusListAndArea()
        Reset("vw_senioritylist")
        Seniority(1, 7, 1, New Date(2024, 1, 5))
        Seniority(2, 7, 2, New Date(2024, 1, 5))
        Seniority(3, 7, 3, New Date(2024, 1, 5))                                 ' other status
        Seniority(4, 7, 1, New Date(2024, 1, 5), piArea:=6)                       ' other area
        Seniority(5, 7, 1, New Date(2024, 1, 5), pdInward:=New Date(2023, 1, 5))  ' before the range

        Dim loRows = Rows(moReports.GetDetailPreApproval(7, "1, 2", D1, D2, 0, 5))

        Assert.Equal({"B1", "B2"}, Col(loRows, "BCPNO").OrderBy(Function(s) s).ToArray())
        ' The final plot number is read from the proposal 1 row, since the report's row order is
        ' not asserted.
        Assert.Equal("F1", loRows.First(Function(r) CStr(r("BCPNO")) = "B1")("FinalPlotNo"))
    End Sub

    ''' <summary>
    ''' Here the helper's zone value 30 lands in wardid and the ward in areacode. Ward 11 is counted
    ''' for zone 30 although the tree puts it under zone 31, so the zone comes from the row.
    ''' </summary>
    <Fact>
    Public Sub GetDetailSummary_TotalsPerZoneAndWard()
        SeedLocations()
        Reset("vw_summeryreport")
        Summary("vw_summeryreport", 30, 11, New Date(2024, 1, 5), 4)
        Summary("vw_summeryreport", 30, 10, New Date(2024, 1, 5), 2)
        Summary("vw_summeryreport", 30, 10, New Date(2024, 2, 5), 3)
        Summary("vw_summeryreport", 31, 10, New Date(2024, 2, 5), 9)   ' other zone
        Summary("vw_summeryreport", 30, 10, New Date(2023, 2, 5), 9)   ' before the range

        Dim loRows = Rows(moReports.GetDetailSummary(D1, D2, 30))

        Assert.Equal({"Ward A", "Ward B"}, Col(loRows, "WardName"))
        ' Ward 10 totals 2 + 3 = 5, and ward 11 totals 4.
        Assert.Equal({5, 4}, loRows.Select(Function(r) CInt(r("TotalInward"))).ToArray())
        Assert.Equal("East Zone", loRows(0)("ZoneName"))
    End Sub

    ''' <summary>
    ''' templocation lists zone 30's wards 10 and 12 and zone 31's ward 13. Ward 12 has no
    ''' record$location entry, so among these seeds its name appears only here.
    ''' </summary>
    Private Shared Sub SeedTempLocations()
        Reset("templocation")
        Dim lsCols = "zoneid, wardid, zonename, wardname"
        Insert("templocation", lsCols, 30, 10, "East Zone", "Ward A")
        Insert("templocation", lsCols, 30, 12, "East Zone", "Ward C")
        Insert("templocation", lsCols, 31, 13, "West Zone", "Ward D")
    End Sub

    ''' <summary>
    ''' Ward C of zone 30 has no rows, yet the report must still list it with zero totals. Ward 13
    ''' under zone 31 stays out.
    ''' </summary>
    <Fact>
    Public Sub GetDetailSummaryCMC_AddsZeroRowsForWardsWithoutCases()
        SeedLocations()
        SeedTempLocations()
        Reset("vw_summeryreport")
        Summary("vw_summeryreport", 30, 11, New Date(2024, 1, 5), 4)
        Summary("vw_summeryreport", 30, 10, New Date(2024, 1, 5), 2)

        Dim loRows = Rows(moReports.GetDetailSummaryCMC(D1, D2, 30))

        Assert.Equal({"Ward A", "Ward B", "Ward C"}, Col(loRows, "WardName"))
        ' Ward B appears through its case row, though templocation does not list it under zone 30.
        Assert.Equal({2, 4, 0}, loRows.Select(Function(r) CInt(r("TotalInward"))).ToArray())
    End Sub

    ''' <summary>
    ''' The file summary filters on layout date. Ward 10's rows give 2 + 3 = 5, and
    ''' document-received gives 1 + 1 = 2.
    ''' </summary>
    <Fact>
    Public Sub GetFileSummary_TotalsPerZoneAndWardByLayoutDate()
        SeedLocations()
        Reset("vw_filesummeryreport")
        Summary("vw_filesummeryreport", 30, 10, New Date(2024, 1, 5), 2)
        Summary("vw_filesummeryreport", 30, 10, New Date(2024, 3, 5), 3)
        Summary("vw_filesummeryreport", 30, 11, New Date(2024, 3, 5), 9)   ' other ward
        Summary("vw_filesummeryreport", 30, 10, New Date(2023, 3, 5), 9)   ' before the range

        Dim loRow = Rows(moReports.GetFileSummary(D1, D2, 30, 10)).Single()

        Assert.Equal(5, CInt(loRow("TotalInward")))
        Assert.Equal(2, CInt(loRow("TotalDocreceive")))
        Assert.Equal("Ward A", loRow("WardName"))
        ' The default zone and ward 0 filter on neither.
        Assert.Equal({"Ward A", "Ward B"}, Col(Rows(moReports.GetFileSummary(D1, D2)), "WardName").OrderBy(Function(s) s).ToArray())
    End Sub

    <Fact>
    Public Sub GetFileSummaryCMC_AddsZeroRowsForWardsWithoutFiles()
        SeedLocations()
        SeedTempLocations()
        Reset("vw_filesummeryreport")
        Summary("vw_filesummeryreport", 30, 10, New Date(2024, 1, 5), 2)
        Summary("vw_filesummeryreport", 30, 11, New Date(2024, 3, 5), 3)

        ' Ward -1 asks for all wards of zone 30, each case row plus the zero row for ward C.
        Dim loRows = Rows(moReports.GetFileSummaryCMC(D1, D2, 30, -1))

        Assert.Equal({"Ward A", "Ward B", "Ward C"}, Col(loRows, "WardName"))
        Assert.Equal({2, 3, 0}, loRows.Select(Function(r) CInt(r("TotalInward"))).ToArray())
    End Sub

    ''' <summary>
    ''' The message is created on the inward date with status reason 0, and an annexure row holds
    ''' the layout date. The wardid and area code 5 feed the location filters.
    ''' </summary>
    Private Shared Sub Detail(ByVal id As Integer, ByVal psTrack As String, ByVal piStatus As Integer, ByVal pdInward As Date, ByVal pdLayout As Date, Optional ByVal piWard As Integer = 1)
        Insert("bppmc_templateproposals", "proposalid, docid, bcpno, casetrack, proposalstatus, inwarddate, wardid, areacode, plotno, finalplotno, hissano", id, id, "B" & id, psTrack, piStatus, pdInward, piWard, 5, "P" & id, "F" & id, "H" & id)
        Insert("message", "msgid, msgcreatedt, statusreason", id, pdInward, 0)
        Insert("bp_proposal_annexurea1", "proposalid, subdivisionlayoutdate", id, pdLayout)
    End Sub

    ''' <summary>
    ''' Track is not among the filters passed, so the FT proposal 3 is listed. Status 3, ward 2, the
    ''' 1900 layout and the earlier year drop out.
    ''' </summary>
    <Fact>
    Public Sub GetDetailProposals_ListsProposalsWithTheirPlotNumbers()
        Reset("bppmc_templateproposals", "message", "bp_proposal_annexurea1")
        Detail(1, "RT", 1, New Date(2024, 3, 1), New Date(2024, 3, 9))
        Detail(2, "RT", 2, New Date(2024, 2, 1), New Date(2024, 2, 9))
        Detail(3, "FT", 1, New Date(2024, 4, 1), New Date(2024, 4, 9))
        Detail(4, "RT", 3, New Date(2024, 2, 1), New Date(2024, 2, 9))                ' other status
        Detail(5, "RT", 1, New Date(2024, 2, 1), New Date(2024, 2, 9), piWard:=2)     ' other zone
        Detail(6, "RT", 1, New Date(2024, 2, 1), New Date(1900, 1, 1, 12, 0, 0))      ' documents not in
        Detail(7, "RT", 1, New Date(2023, 2, 1), New Date(2023, 2, 9))                ' before the range

        Dim loRows = Rows(moReports.GetDetailProposals(D1, D2, 1, 0, "1,2", 2))

        ' The expected order is descending by proposal number, not by inward date, since proposal
        ' 1 came in after proposal 2.
        Assert.Equal({"B3", "B2", "B1"}, Col(loRows, "BCPNo"))
        Assert.Equal("F3", loRows(0)("FinalPlotNo"))
        Assert.Equal("H3", loRows(0)("HissaNo"))
    End Sub

    ''' <summary>
    ''' Proposal 1 has an earlier-year inward date but a layout date in the range, and proposal 2
    ''' the reverse. Proposal 3 has the 1900 layout.
    ''' </summary>
    <Fact>
    Public Sub GetDetailProposals_DocFlagAndLayoutDateRange()
        Reset("bppmc_templateproposals", "message", "bp_proposal_annexurea1")
        Detail(1, "RT", 1, New Date(2023, 3, 1), New Date(2024, 3, 9))
        Detail(2, "RT", 1, New Date(2024, 3, 1), New Date(2023, 3, 9))
        Detail(3, "RT", 1, New Date(2024, 3, 1), New Date(1900, 1, 1, 12, 0, 0))

        ' piFlag other than 0 takes the range on the layout date.
        Assert.Equal({"B1"}, Col(Rows(moReports.GetDetailProposals(D1, D2, piFlag:=1)), "BCPNo"))
        ' Doc flag 1 keeps only the 1900 layout row, with the range back on the inward date.
        Assert.Equal({"B3"}, Col(Rows(moReports.GetDetailProposals(D1, D2, piDocFlag:=1)), "BCPNo"))
    End Sub

    ''' <summary>
    ''' Proposal 2 has an empty bcp number and a temporary number starting with B. Only proposal 1
    ''' has previous-sanction, sanction and template proposal rows. Here areacode holds the ward id.
    ''' </summary>
    Private Shared Sub SeedProposalsList()
        SeedLocations()
        Reset("vw_senioritylist", "bppmc_prevsanctiondata", "bppmc_templatesanctions", "bppmc_templateproposals")
        Dim lsCols = "proposalid, bcpno, tempno, areacode, proposalstatus, inwarddate, approvaldate, msgcreatedt"
        Insert("vw_senioritylist", lsCols, 1, "B1", "T1", 10, 1, New Date(2024, 2, 1), New Date(2024, 6, 1), New Date(2024, 2, 3))
        Insert("vw_senioritylist", lsCols, 2, "", "B-T2", 10, 1, New Date(2024, 2, 1), New Date(2023, 6, 1), New Date(2024, 2, 4))
        Insert("vw_senioritylist", lsCols, 3, "B3", "T3", 10, 2, New Date(2024, 2, 1), New Date(2024, 6, 1), New Date(2024, 2, 5))   ' other status
        Insert("vw_senioritylist", lsCols, 4, "X4", "T4", 10, 1, New Date(2024, 2, 1), New Date(2024, 6, 1), New Date(2024, 2, 6))   ' other number
        Insert("vw_senioritylist", lsCols, 5, "B5", "T5", 11, 1, New Date(2024, 2, 1), New Date(2024, 6, 1), New Date(2024, 2, 7))   ' other zone
        Insert("vw_senioritylist", lsCols, 6, "B6", "T6", 10, 1, New Date(2023, 2, 1), New Date(2023, 6, 1), New Date(2024, 2, 8))   ' before the range
        Insert("bppmc_prevsanctiondata", "proposalid, prevsanctionid, totalbuilduparea", 1, 9, 120.5D)
        Insert("bppmc_templatesanctions", "proposalid, ccno", 1, "CC-1")
        Insert("bppmc_templateproposals", "proposalid, plotno, ctsno, areacode", 1, "12", "34", 10)
    End Sub

    <Fact>
    Public Sub GetProposalsList_ListsProposalsWithAddressSanctionAndCC()
        SeedProposalsList()

        ' The filters are number "B", status "1", zone 20 (a sector in the tree) and the inward
        ' range. Proposals 1 and 2 pass.
        Dim loRows = Rows(moReports.GetProposalsList(msBCPNo:="B", msProposalStatus:="1", pdtFromDate:=D1, pdtToDate:=D2, miZone:=20))

        ' BCPNO falls back to the temporary number when the bcp number is empty, so "B-T2" matches
        ' "B". BCPNO1 keeps the empty original.
        Assert.Equal({"B-T2", "B1"}, Col(loRows, "BCPNO"))
        Assert.Equal({"", "B1"}, Col(loRows, "BCPNO1"))
        Assert.Equal("12, 34, Ward A", loRows(1)("PropertyAddress"))
        ' Proposal 2 has no template proposal row, so its address is DBNull. Proposal 1's address
        ' joins plot, CTS and ward name.
        Assert.Equal(DBNull.Value, loRows(0)("PropertyAddress"))
        Assert.Equal({"", "CC-1"}, Col(loRows, "CCNO"))
        ' A missing previous-sanction row gives 0 for both the area and the id.
        Assert.Equal({0D, 120.5D}, loRows.Select(Function(r) CDec(r("ResidentialArea"))).ToArray())
        Assert.Equal({0, 9}, loRows.Select(Function(r) CInt(r("PrevSanctionID"))).ToArray())
        ' ZoneName holds the name of the sector above ward 10.
        Assert.Equal("Sector 1", loRows(0)("ZoneName"))
    End Sub

    <Fact>
    Public Sub GetProposalsList_DateTypesAndCCNumber()
        SeedProposalsList()

        ' The approval-date type keeps proposals 1, 3, 4 and 5 and ignores the inward date. Their
        ' order matches descending message creation dates.
        Assert.Equal({"B5", "X4", "B3", "B1"}, Col(Rows(moReports.GetProposalsList(pdtFromDate:=D1, pdtToDate:=D2, iDateType:=Reports.DateType.ApprovalDate)), "BCPNO"))
        ' The CC filter "cc-" matches "CC-1" regardless of case.
        Assert.Equal({"B1"}, Col(Rows(moReports.GetProposalsList(msCCNO:="cc-", pdtFromDate:=D1, pdtToDate:=D2)), "BCPNO"))
    End Sub

    ''' <summary>
    ''' The filters are zone 30, message type 3 and subtype 0. Docid 2 points to a type-4 message
    ''' and drops out, along with the other-zone and earlier-year rows.
    ''' </summary>
    <Fact>
    Public Sub GetApprovaInDays_TotalsPerInwardMonth()
        Reset("vw_dayscount", "message")
        Insert("message", "msgid, msgtypid, msgsubtypid", 1, 3, 0)
        Insert("message", "msgid, msgtypid, msgsubtypid", 2, 4, 0)
        Dim lsCols = "docid, wardid, inwarddate, totalinward, totinprocess, totalin10days, totaln15days, totaln30days, totaln45days, totaln60days, totalnabove60days"
        Insert("vw_dayscount", lsCols, 1, 30, New Date(2024, 2, 3), 1, 0, 1, 0, 0, 0, 0, 0)
        Insert("vw_dayscount", lsCols, 1, 30, New Date(2024, 1, 20), 2, 1, 0, 1, 0, 0, 0, 0)
        Insert("vw_dayscount", lsCols, 1, 30, New Date(2024, 1, 5), 3, 0, 2, 0, 0, 0, 0, 1)
        Insert("vw_dayscount", lsCols, 2, 30, New Date(2024, 1, 5), 9, 9, 9, 9, 9, 9, 9, 9)   ' other message type
        Insert("vw_dayscount", lsCols, 1, 31, New Date(2024, 1, 5), 9, 9, 9, 9, 9, 9, 9, 9)   ' other zone
        Insert("vw_dayscount", lsCols, 1, 30, New Date(2023, 1, 5), 9, 9, 9, 9, 9, 9, 9, 9)   ' before the range

        ' Rows group by inward month in ascending order.
        Dim loRows = Rows(moReports.GetApprovaInDays(D1, D2, 30, 3, 0))

        Assert.Equal({"JAN 2024", "FEB 2024"}, Col(loRows, "MonthYear"))
        Assert.Equal({202401, 202402}, loRows.Select(Function(r) CInt(r("MonthYearInt"))).ToArray())
        ' JAN folds two rows: inward 2 + 3 = 5, within-10-days 0 + 2 = 2 and above-60 0 + 1 = 1.
        ' FEB has one row.
        Assert.Equal({5, 1}, loRows.Select(Function(r) CInt(r("TotalInward"))).ToArray())
        Assert.Equal({2, 1}, loRows.Select(Function(r) CInt(r("TotalIN10Days"))).ToArray())
        Assert.Equal({1, 0}, loRows.Select(Function(r) CInt(r("TotalNAbove60Days"))).ToArray())
    End Sub

End Class
