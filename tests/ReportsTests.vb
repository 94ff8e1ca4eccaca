''' <summary>
''' Checks three Reports queries against seeded rows: open site visits with their last remark,
''' scrutiny due dates that skip holidays, and a per-area efficiency summary. Each test resets the
''' tables the query reads, inserts rows by column list, calls one Reports method with named
''' filters, and asserts on named columns of the returned rows. The seed data leaves one row per
''' test outside the expected result, which shows the condition that excludes it.
''' </summary>
Public Class ReportsTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for each Fact, so every test gets its own Reports.
    ''' </summary>
    Private ReadOnly moReports As New Reports

    <Fact>
    Public Sub GetSiteVisiteReport_ReturnsOpenSiteVisitsWithLastRemark()
        Reset("message", "message$actionitem", "message_flow", "bppmc_templateproposals")
        For Each liId As Integer In {11, 12, 13}
            Insert("message", "msgid, msgclsid, msgsubclsid, msgtypid, msgsubtypid", liId, 6, 1, 6, 0)
            ' Only message 13 gets action status 3, and it is the one visit missing from the
            ' result, so that status keeps a visit out of the open report.
            Insert("message$actionitem", "actionid, details, startdate, enddate, actionstatus", liId, "Delay " & liId, New Date(2024, 3, liId), New Date(2024, 4, 1), If(liId = 13, 3, 1))
            Insert("bppmc_templateproposals", "proposalid, actionid, bcpno, deid, inwarddate, casedept, casetrack, areacode, casetype, proposaltype", liId, liId, "B" & liId, 7, New Date(2024, 1, 1), "BP", "RT", 5, "New", "R")
        Next
        ' Message 12 has two remarks, and the later one with the higher flowid ("latest") is the
        ' one reported.
        Insert("message_flow", "flowid, msgid, remarks", 1, 12, "old")
        Insert("message_flow", "flowid, msgid, remarks", 2, 12, "latest")

        Dim loRows = Rows(moReports.GetSiteVisiteReport(sArea:="5", lBIID:=7, pdtFromDate:=New Date(2024, 3, 1), pdtToDate:=New Date(2024, 3, 31), psSortOnColumn:="BcpNo", SortBy:=Reports.SortOrd.DESCENDING))

        Assert.Equal({"B12", "B11"}, loRows.Select(Function(r) CStr(r("BcpNo"))).ToArray())
        Assert.Equal("latest", loRows(0)("Remarks"))
        ' Message 11 has no flow row, so its remark comes back as an empty string, not null.
        Assert.Equal("", loRows(1)("Remarks"))
        Assert.Equal("Delay 12", loRows(0)("ReasonForDelay"))
        Assert.Equal(7, CInt(loRows(0)("BIId")))
    End Sub

    <Fact>
    Public Sub GetScrutinyDue_AddsHolidaysToTheSixteenDays()
        Reset("bppmc_templateproposals", "bppmc_templatesanctions", "record$holiday")
        Insert("bppmc_templateproposals", "proposalid, bcpno, inwarddate, casedept, casetrack, areacode", 1, "B1", New Date(2024, 5, 1), "BP", "RT", 4)
        Insert("bppmc_templateproposals", "proposalid, bcpno, inwarddate, casedept, casetrack, areacode", 2, "B2", New Date(2024, 5, 2), "BP", "RT", 4)
        Insert("bppmc_templateproposals", "proposalid, bcpno, inwarddate, casedept, casetrack, areacode", 3, "B3", New Date(2024, 5, 3), "BP", "RT", 4)
        ' Only proposal 3 has a sanction row, and B3 is the one proposal missing from the due
        ' list.
        Insert("bppmc_templatesanctions", "proposalid, ccno", 3, "CC-3")
        Insert("record$holiday", "holidaydate", New Date(2024, 5, 10))
        Insert("record$holiday", "holidaydate", New Date(2024, 5, 18))

        Dim loRows = Rows(moReports.GetScrutinyDue(sArea:="4", pdtFromDate:=New Date(2024, 5, 1), pdtToDate:=New Date(2024, 5, 31)))

        Assert.Equal({"B1", "B2"}, loRows.Select(Function(r) CStr(r("BCPNo"))).ToArray())
        ' B1: 17 May plus one holiday (10 May) is 18 May, a holiday, so the due date is 19 May.
        Assert.Equal(1, CInt(loRows(0)("HolidayCount")))
        Assert.Equal(New Date(2024, 5, 19), CDate(loRows(0)("ScrutinyDueDate")))
        ' For B2, 2 May plus sixteen days is 18 May, and both 10 and 18 May fall in that span, so
        ' two days are added, which gives 20 May.
        Assert.Equal(2, CInt(loRows(1)("HolidayCount")))
        Assert.Equal(New Date(2024, 5, 20), CDate(loRows(1)("ScrutinyDueDate")))
        ' Filtering on ScrutinyDueDate for 19 May returns only B1, because its computed due date
        ' is 19 May and B2's is 20 May.
        Assert.Equal({"B1"}, Col(Rows(moReports.GetScrutinyDue(sArea:="4", iDateType:=Reports.DateType.ScrutinyDueDate, pdtFromDate:=New Date(2024, 5, 19), pdtToDate:=New Date(2024, 5, 19))), "BCPNo"))
    End Sub

    <Fact>
    Public Sub GetEfficiency_SumsApprovalTimePerArea()
        Reset("vw_efficiency", "vw_recordlocation")
        Insert("vw_recordlocation", "locationid, locationname, locationshortname", 4, "North", "N")
        Insert("vw_efficiency", "area, dename, eename, deid, eeid, casetrack, casedept, totalcasesapproved, timetakenforapproval, timetakenforapprovalincholiday, holidays, proposalinwarddate", 4, "D", "E", 1, 2, "RT", "BP", 1, 30, 32, 2, New Date(2024, 1, 5))
        Insert("vw_efficiency", "area, dename, eename, deid, eeid, casetrack, casedept, totalcasesapproved, timetakenforapproval, timetakenforapprovalincholiday, holidays, proposalinwarddate", 4, "D", "E", 1, 2, "RT", "BP", 1, 20, 20, 0, New Date(2024, 1, 9))
        ' This 2023 row lies outside the January 2024 range and is left out, so its 99 days do not
        ' enter the average.
        Insert("vw_efficiency", "area, dename, eename, deid, eeid, casetrack, casedept, totalcasesapproved, timetakenforapproval, timetakenforapprovalincholiday, holidays, proposalinwarddate", 4, "D", "E", 1, 2, "RT", "BP", 1, 99, 99, 0, New Date(2023, 1, 9))

        Dim loRow = Rows(moReports.GetEfficiency(sSector:="4", pdtFromDate:=New Date(2024, 1, 1), pdtToDate:=New Date(2024, 1, 31))).Single()

        Assert.Equal(2, CInt(loRow("TotalApproved")))
        ' The average uses timetakenforapproval: (30 + 20) / 2 = 25. The holiday-inclusive values
        ' 32 and 20 would give 26.
        Assert.Equal(25.0, CDbl(loRow("AverageTimeTaken")))
        Assert.Equal(100.0, CDbl(loRow("Efficiency")))
        Assert.Equal(2, CInt(loRow("Holidays")))
        Assert.Equal("North", loRow("LocationName"))
    End Sub

End Class
