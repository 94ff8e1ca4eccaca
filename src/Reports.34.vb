Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports System.Data.OracleClient
Partial Public Class Reports

    ''' <summary>
    ''' Builds one SQL query over challans, their budget heads, receipts and proposals, and returns
    ''' the rows from GetData as a DataSet. Every optional filter left at its default adds no
    ''' condition, so a call with no arguments returns every challan head whose AmountByAuthority is
    ''' positive. The menBudgetHeadType argument chooses between one row per challan head and rows
    ''' summed under each parent head.
    ''' </summary>
    Public Function GetBudgetDetailsNew(Optional ByVal sPropTyp As String = "ALL", Optional ByVal sCaseType As String = "ALL", Optional ByVal psProposedProject As String = "ALL", Optional ByVal sBCPNO As String = "ALL", Optional ByVal piPlotArea As Double = 0, Optional ByVal piPlotSize As Double = 1000, Optional ByVal piProposalStatus As Integer = 0, Optional ByVal iPaymentStatus As ChallanPaymentStatus = ChallanPaymentStatus.ALL, Optional ByVal psBudgetID As String = "All", Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING, Optional ByVal msFilterOn As DateType = DateType.PaymentDate, Optional ByVal menBudgetHeadType As BudgetHeadType = BudgetHeadType.WithChild, Optional ByVal msOrgShortName As String = "", Optional ByVal msZoneId As String = "") As DataSet
        Dim mstrSQL As String
        Try
            ' In this branch each challan head gives its own row, and BudgetID is the head that
            ' was charged. The Else branch below regroups heads under their parents and sums the
            ' amounts.
            If menBudgetHeadType = BudgetHeadType.WithChild Then
                ' When BCPNo is an empty string, TEMPNO is shown in its place. InwardDate is shown
                ' as '-' for the 01/01/1900 value and otherwise as dd/mm/yyyy (style 103). Left
                ' outer joins keep challans that have no receipt, and those rows show '-' as
                ' PaymentDate.
                mstrSQL = "SELECT CASE BCPNo WHEN '' THEN TEMPNO ELSE BCPNO END AS BCPNO,RevNo, dbo.GetCaseType(Prop.ProposalId) as CaseType, dbo.GetProposalType(Prop.ProposalId) as ProposalType, dbo.GetProposedProject(Prop.ProposalId) as ProposedProject, " & _
                     " Case when InwardDate= '01/01/1900' then '-' else Convert(varchar(11), InwardDate,103) end AS InwardDate, " & _
                     " PLOTNO, TIKANO, HISSANO, CTSNO, FINALPLOTNO, GUTNO, ArchitectTypeName, " & _
                     " OWNERFNAME + ' ' + OWNERMNAME + ' ' + OWNERLNAME as OWNERNAME , APPLICANTNAME ," & _
                     " Isnull(Sector,0) as Sector , PlotNo, WardId,ChallanNo , Prop.AreaCode, Isnull(Convert(varchar(11), RC.PaymentDate,103),'-') as PaymentDate, " & _
                     " Convert(varchar(11), ChallanDate,103) as ChallanDate,TotalAmountBySystem,TotalAmountByAuthority, AmountBySystem ," & _
                     "dbo.getPropertyAddress(Prop.ProposalID) as PropertyAddress, " & _
                     " AmountByAuthority ,ChallanStatus,PLOTAREA,Prop.ProposalID as ProposalID,TC.ChallanID as ChallanID,BudgetID, PaymentMode " & _
                     " From B_ProposalChallans as TC Inner Join B_ProposalChallanHeads as BD On " & _
                     " TC.ChallanID = BD.ChallanID " & _
                     " Inner join B_MstBudgetHeads A ON A.Id=BD.BudgetId " & _
                     " Left Outer Join B_ProposalChallanReceipt as RC On " & _
                     " RC.ChallanID = BD.ChallanID " & _
                     " Left Outer Join BPPMC_TemplateProposals as Prop On Prop.ProposalID = TC.ProposalID " & _
                     " "

                ' Only for this org short name, the query walks three levels of Record$Location up
                ' from the proposal's AreaCode. This lets msZoneId match the grandparent location.
                ' The Else branch skips the location joins, so msZoneId is ignored there, and the
                ' parent-head branch ignores it too.
                If msOrgShortName = "LORRETOR" Then
                    mstrSQL = mstrSQL + "Left Outer Join Record$Location RL On RL.LocationId=Prop.AReaCode Left Outer Join Record$Location RL1 On RL1.LocationId=RL.ParentLocationId Left Outer Join Record$Location RL2 On RL2.LocationId=RL1.ParentLocationId Where 1 = 1 AND AmountByAuthority > 0 "
                    ' msZoneId goes through SqlIdList and is used in an IN list against RL2, the
                    ' location two levels above the proposal's area.
                    If Trim(msZoneId) <> "" Then mstrSQL = mstrSQL & " AND RL2.LocationId In ( " & SqlIdList(msZoneId) & ")"
                Else
                    ' "1 = 1" lets every later filter start with " AND ", whichever filters are
                    ' present. The AmountByAuthority > 0 condition is applied to each challan head
                    ' row.
                    mstrSQL += " Where 1 = 1 AND AmountByAuthority > 0 "
                End If

                ' UCase makes the "ALL" check case-insensitive for proposal type, case type and
                ' proposed project. The sBCPNO and psBudgetID checks below compare exact text
                ' instead.
                If UCase(sPropTyp) <> "ALL" Then
                    ' A comma means a list of values: GetComma reformats it for an IN clause. A
                    ' single value is quoted instead.
                    If InStr(1, sPropTyp, ",", CompareMethod.Binary) > 0 Then
                        sPropTyp = GetComma(sPropTyp)
                        mstrSQL = mstrSQL & " AND PROP.ProposalType  in (" & sPropTyp & ")"
                    Else
                        ' Doubling single quotes keeps a quote inside the value from ending the
                        ' SQL literal. For example, O'Neil becomes 'O''Neil'.
                        mstrSQL = mstrSQL & " AND PROP.ProposalType ='" & Replace(sPropTyp, "'", "''") & "'"
                    End If
                End If
                If UCase(sCaseType) <> "ALL" Then
                    If InStr(1, sCaseType, ",", CompareMethod.Binary) > 0 Then
                        sCaseType = GetComma(sCaseType)
                        mstrSQL = mstrSQL & " AND PROP.CaseType  in (" & sCaseType & ")"
                    Else
                        mstrSQL = mstrSQL & " AND PROP.CaseType ='" & Replace(sCaseType, "'", "''") & "'"
                    End If
                End If
                If UCase(psProposedProject) <> "ALL" Then
                    If InStr(1, psProposedProject, ",", CompareMethod.Binary) > 0 Then
                        psProposedProject = GetComma(psProposedProject)
                        mstrSQL = mstrSQL & " AND PROP.ProposedProject in (" & psProposedProject & ")"
                    Else
                        mstrSQL = mstrSQL & " AND PROP.ProposedProject ='" & Replace(psProposedProject, "'", "''") & "'"
                    End If
                End If
                ' One number matches either the permanent BCPNo or the TempNo. This mirrors the
                ' CASE in the select list, which shows TEMPNO when BCPNo is empty.
                If sBCPNO <> "ALL" Then
                    mstrSQL = mstrSQL & " AND (BCPNo='" + Replace(sBCPNO, "'", "''") + "' OR TempNo='" + Replace(sBCPNO, "'", "''") + "')"
                End If
                ' piPlotArea picks the comparison, and piPlotSize is the threshold. With the
                ' default size of 1000, a value of 1 keeps plots of 1000 or less, and 2 keeps
                ' plots above 1000. A value of 0, or any value besides 1 and 2, adds no plot-area
                ' condition.
                If piPlotArea <> 0 Then
                    If piPlotArea = 1 Then
                        mstrSQL = mstrSQL & " AND PlotArea <= " & piPlotSize
                    ElseIf piPlotArea = 2 Then
                        mstrSQL = mstrSQL & " AND PlotArea > " & piPlotSize
                    End If
                End If
                ' A status of 0 means no filter. Any other value is appended as a number.
                If piProposalStatus <> 0 Then
                    mstrSQL = mstrSQL & " AND ProposalStatus = " & piProposalStatus
                End If
                ' The enum value is appended directly into the SQL. ChallanPaymentStatus.ALL adds
                ' no condition.
                If iPaymentStatus <> ChallanPaymentStatus.ALL Then
                    mstrSQL = mstrSQL & " AND PaymentStatus  = " & iPaymentStatus
                End If

                ' Only the exact text "All" skips this filter, and the default matches it. Any
                ' other text goes through SqlIdList into an IN list against the charged head's
                ' BudgetID.
                If psBudgetID <> "All" Then
                    mstrSQL = mstrSQL & " AND BudgetID In ( " & SqlIdList(psBudgetID) & ")"
                End If
                If Len(Trim(pdtFromDate)) = 0 Then
                    pdtFromDate = #1/1/1900#
                End If
                If Len(Trim(pdtToDate)) = 0 Then
                    pdtToDate = Now
                End If
                ' A to-date left at the 1900-01-01 default becomes Now, so the range runs from the
                ' from-date up to the current moment. The from-date is not replaced, so its
                ' default of 1900-01-01 leaves the start of the range open.
                If pdtToDate = #1/1/1900# Then
                    pdtToDate = Now
                End If

                ' msFilterOn picks which date column the range applies to. A DateType value not
                ' listed here adds no date condition at all.
                Select Case msFilterOn
                    Case DateType.ApprovedDate
                        mstrSQL = mstrSQL & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovedDate", " AND ", " BETWEEN ")
                    Case DateType.InwardDate
                        mstrSQL = mstrSQL & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN ")
                    Case DateType.SanctionDate
                        mstrSQL = mstrSQL & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "SanctionDate", " AND ", " BETWEEN ")
                    Case DateType.ChallanDate
                        mstrSQL = mstrSQL & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ")
                    Case DateType.PaymentDate
                        mstrSQL = mstrSQL & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "PaymentDate", " AND ", " BETWEEN ")
                End Select

                ' An empty sort column becomes a single space. Trim then reduces it back to length
                ' 0, so the check below adds no ORDER BY. For example, "" becomes " ", which trims
                ' to "", so no ordering is added.
                If Len(Trim(psSortOnColumn)) = 0 Then
                    psSortOnColumn = " "
                End If

                ' A non-blank column name passes through SqlSortColumn before it is placed after
                ' ORDER BY.
                If Len(Trim(psSortOnColumn)) > 0 Then
                    If SortBy = SortOrd.ASCENDING Then
                        mstrSQL = mstrSQL & " order by " & SqlSortColumn(psSortOnColumn) & " ASC "
                    Else
                        mstrSQL = mstrSQL & "  order by  " & SqlSortColumn(psSortOnColumn) & " DESC "
                    End If
                End If
            Else
                ' Each charged head is mapped to its parent: Mst1 is A itself when ParentID is 0,
                ' and otherwise the parent. AmountBySystem and AmountByAuthority are summed per
                ' challan and parent head. For example, child heads with 100 and 50 under parent 5
                ' on one challan give a single row with BudgetID 5 and AmountByAuthority 150. The
                ' AmountByAuthority > 0 filter applies per head before this summing.
                mstrSQL = "SELECT CASE BCPNo WHEN '' THEN TEMPNO ELSE BCPNO END AS BCPNO,RevNo, dbo.GetCaseType(Prop.ProposalId) as CaseType, dbo.GetProposalType(Prop.ProposalId) as ProposalType, dbo.GetProposedProject(Prop.ProposalId) as ProposedProject, " & _
                    " Convert(varchar(11), InwardDate,103) as InwardDate, PLOTNO, TIKANO, HISSANO, CTSNO, " & _
                     "FINALPLOTNO, GUTNO, ArchitectTypeName, " & _
                     " OWNERFNAME + ' ' + OWNERMNAME + ' ' + OWNERLNAME as OWNERNAME ," & _
                     " APPLICANTNAME , Isnull(Sector,0) as Sector , PlotNo, WardId,ChallanNo ," & _
                      " Prop.AreaCode, Isnull(Convert(varchar(11), RC.PaymentDate,103),'-') as PaymentDate, " & _
                     " Convert(varchar(11), ChallanDate,103) as ChallanDate,TotalAmountBySystem," & _
                     "TotalAmountByAuthority, sum(AmountBySystem) as AmountBySystem ,dbo.getPropertyAddress(Prop.ProposalID) as PropertyAddress, " & _
                     " sum(AmountByAuthority) as AmountByAuthority ,ChallanStatus,PLOTAREA,Prop.ProposalID as ProposalID,TC.ChallanID as ChallanID,Mst1.Id as BudgetID, PaymentMode  " & _
                     " From B_ProposalChallans as TC Inner Join B_ProposalChallanHeads as BD On " & _
                     " TC.ChallanID = BD.ChallanID " & _
                     " Inner join B_MstBudgetHeads A ON A.Id=BD.BudgetId " & _
                     " " & _
                     " Left Outer Join B_MstBudgetHeads Mst1 On Mst1.Id = Case A.ParentID WHEN 0 THEN  A.ID ELSE A.ParentID  END " & _
                     " Left Outer Join B_ProposalChallanReceipt as RC On " & _
                     " RC.ChallanID = BD.ChallanID " & _
                     " Left Outer Join BPPMC_TemplateProposals as Prop On Prop.ProposalID = TC.ProposalID " & _
                     " Where 1 = 1 AND AmountByAuthority > 0 "

                ' The filters from here on match the first branch, with two exceptions. The budget
                ' filter tests the parent head Mst1.Id, and no zone filter is applied.
                If UCase(sPropTyp) <> "ALL" Then
                    If InStr(1, sPropTyp, ",", CompareMethod.Binary) > 0 Then
                        sPropTyp = GetComma(sPropTyp)
                        mstrSQL = mstrSQL & " AND PROP.ProposalType  in (" & sPropTyp & ")"
                    Else
                        mstrSQL = mstrSQL & " AND PROP.ProposalType ='" & Replace(sPropTyp, "'", "''") & "'"
                    End If
                End If

                If UCase(sCaseType) <> "ALL" Then
                    If InStr(1, sCaseType, ",", CompareMethod.Binary) > 0 Then
                        sCaseType = GetComma(sCaseType)
                        mstrSQL = mstrSQL & " AND PROP.CaseType  in (" & sCaseType & ")"
                    Else
                        mstrSQL = mstrSQL & " AND PROP.CaseType ='" & Replace(sCaseType, "'", "''") & "'"
                    End If
                End If
                If UCase(psProposedProject) <> "ALL" Then
                    If InStr(1, psProposedProject, ",", CompareMethod.Binary) > 0 Then
                        psProposedProject = GetComma(psProposedProject)
                        mstrSQL = mstrSQL & " AND PROP.ProposedProject in (" & psProposedProject & ")"
                    Else
                        mstrSQL = mstrSQL & " AND PROP.ProposedProject ='" & Replace(psProposedProject, "'", "''") & "'"
                    End If
                End If
                If sBCPNO <> "ALL" Then
                    mstrSQL = mstrSQL & " AND (BCPNo='" + Replace(sBCPNO, "'", "''") + "' OR TempNo='" + Replace(sBCPNO, "'", "''") + "')"
                End If
                If piPlotArea <> 0 Then
                    If piPlotArea = 1 Then
                        mstrSQL = mstrSQL & " AND PlotArea <= " & piPlotSize
                    ElseIf piPlotArea = 2 Then
                        mstrSQL = mstrSQL & " AND PlotArea > " & piPlotSize
                    End If
                End If
                If piProposalStatus <> 0 Then
                    mstrSQL = mstrSQL & " AND ProposalStatus = " & piProposalStatus
                End If
                If iPaymentStatus <> ChallanPaymentStatus.ALL Then
                    mstrSQL = mstrSQL & " AND PaymentStatus  = " & iPaymentStatus

                End If

                ' Selecting a parent head here returns the summed amounts of all its children on
                ' each challan.
                If psBudgetID <> "All" Then
                    mstrSQL = mstrSQL & " AND Mst1.Id In ( " & SqlIdList(psBudgetID) & ")"
                End If
                If Len(Trim(pdtFromDate)) = 0 Then
                    pdtFromDate = #1/1/1900#
                End If
                If Len(Trim(pdtToDate)) = 0 Then
                    pdtToDate = Now

                End If
                If pdtToDate = #1/1/1900# Then
                    pdtToDate = Now
                End If

                Select Case msFilterOn
                    Case DateType.ApprovedDate
                        mstrSQL = mstrSQL & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovedDate", " AND ", " BETWEEN ")
                    Case DateType.InwardDate
                        mstrSQL = mstrSQL & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN ")
                    Case DateType.SanctionDate
                        mstrSQL = mstrSQL & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "SanctionDate", " AND ", " BETWEEN ")
                    Case DateType.ChallanDate
                        mstrSQL = mstrSQL & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ")
                    Case DateType.PaymentDate
                        mstrSQL = mstrSQL & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "PaymentDate", " AND ", " BETWEEN ")
                End Select
                ' Every column in the select list that is not summed must appear here, or SQL
                ' Server rejects the query. Any column added above must also be added here. BCPNO
                ' and TEMPNO are both listed because the CASE uses them. RC.PaymentDate is listed
                ' too, so a challan with several receipts yields one summed row per payment date.
                ' GROUP BY has to come after the WHERE conditions and before ORDER BY, which is
                ' why it is appended at this point.
                mstrSQL = mstrSQL & " Group By BCPNO,TEMPNO, RevNo,InwardDate,PLOTNO, TIKANO, HISSANO, CTSNO, FINALPLOTNO, GUTNO, ArchitectTypeName,OWNERFNAME,OWNERMNAME,OWNERLNAME,APPLICANTNAME,Sector,PlotNo, WardId,ChallanNo , Prop.AreaCode,ChallanDate,TotalAmountBySystem,TotalAmountByAuthority,ChallanStatus,PLOTAREA,Prop.ProposalID,TC.ChallanID,Mst1.Id,PaymentMode,RC.PaymentDate "

                ' As in the first branch, a blank sort column ends up adding no ORDER BY.
                If Len(Trim(psSortOnColumn)) = 0 Then
                    psSortOnColumn = " "
                End If

                If Len(Trim(psSortOnColumn)) > 0 Then
                    If SortBy = SortOrd.ASCENDING Then
                        mstrSQL = mstrSQL & " order by " & SqlSortColumn(psSortOnColumn) & " ASC "
                    Else
                        mstrSQL = mstrSQL & " order by  " & SqlSortColumn(psSortOnColumn) & " DESC "
                    End If
                End If
            End If

            ' The finished SQL is passed to GetData under the "TCDataSource" name. If anything
            ' throws, the Catch logs the message, and the function returns Nothing because no
            ' value is assigned.
            Return GetData(mstrSQL.ToString, , , "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetBudgetDetailsNew", ex.Message)
        Finally
            mstrSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns a pivot-style revenue listing in which the caller chooses the budget columns. The
    ''' fixed challan columns are followed by the column names given in msQueryString.
    ''' </summary>
    Public Function GetDynamicBudgets(Optional ByVal pdtPaymentFromDate As Date = #1/1/1900#, Optional ByVal pdtPaymentToDate As Date = #1/1/1900#, Optional ByVal msQueryString As String = "", Optional ByVal menBudgetHeadType As BudgetHeadType = BudgetHeadType.WithChild) As DataSet
        Dim mstrSQL As String
        Try

            ' Holds the same column list joined with "+" so that the row total can be tested. When
            ' msQueryString is blank it stays Nothing, Trim turns that into "", and the total
            ' filter is skipped.
            Dim msColumns As String
            If Trim(msQueryString) <> "" Then
                ' For example, "H1,H2" becomes "H1+H2", so the filter below keeps rows where H1
                ' plus H2 is greater than 0.
                msColumns = Replace(msQueryString, ",", "+")
            End If

            ' The WithChild setting reads vw_PivotRevenueReport. The other setting reads
            ' vw_PivotRevenueReportWithParent. Apart from the view name, the two branches build
            ' the same query.
            If menBudgetHeadType = BudgetHeadType.WithChild Then
                mstrSQL = "Select BCPNO,Challandate,ChallanNo ,TotalAmountBySystem, InwardDate, PaymentStatus,DBO.getChallanType(ChallanId) as ChallanType, "
                ' TrimEnd removes trailing commas and spaces from the end of the whole string.
                ' With an empty msQueryString, this drops the ", " after ChallanType. With
                ' "H1,H2," it removes the final comma.
                mstrSQL = (mstrSQL + msQueryString).TrimEnd(", ".ToCharArray)
                mstrSQL = mstrSQL + " From vw_PivotRevenueReport Where 1 = 1 "
                ' A row is kept only if the sum of the chosen columns is positive, so rows with
                ' nothing in the selected heads are dropped.
                If Trim(msColumns) <> "" Then mstrSQL = mstrSQL + " And (" + msColumns + ") > 0 "
                If Len(Trim(pdtPaymentFromDate)) = 0 Then
                    pdtPaymentFromDate = #1/1/1900#
                End If
                If Len(Trim(pdtPaymentToDate)) = 0 Then
                    pdtPaymentToDate = Now
                End If
                ' A to-date left at the 1900-01-01 default becomes Now, which makes the range
                ' open-ended at the top.
                If pdtPaymentToDate = #1/1/1900# Then
                    pdtPaymentToDate = Now
                End If
                ' The payment-date range is added only when the from-date's year is after 1900, so
                ' the default from-date returns all dates. Both sides of the And test the
                ' from-date, so the to-date does not affect whether the range is applied.
                If pdtPaymentFromDate.Year > 1900 And pdtPaymentFromDate.Year > 1900 Then
                    mstrSQL = mstrSQL & clsEnums.GetDateRangeFilteration(pdtPaymentFromDate, pdtPaymentToDate, "PaymentDate", " AND ", " BETWEEN ")
                End If
            Else
                mstrSQL = "Select BCPNO,Challandate,ChallanNo ,TotalAmountBySystem, InwardDate, PaymentStatus, DBO.getChallanType(ChallanId) as ChallanType, "
                mstrSQL = (mstrSQL + msQueryString).TrimEnd(", ".ToCharArray)
                ' This view has the same column layout as vw_PivotRevenueReport, so the column
                ' list in msQueryString must name columns that exist in it.
                mstrSQL = mstrSQL + " From vw_PivotRevenueReportWithParent Where 1 = 1 "
                If Trim(msColumns) <> "" Then mstrSQL = mstrSQL + " And (" + msColumns + ") > 0 "
                If Len(Trim(pdtPaymentFromDate)) = 0 Then
                    pdtPaymentFromDate = #1/1/1900#
                End If
                If Len(Trim(pdtPaymentToDate)) = 0 Then
                    pdtPaymentToDate = Now

                End If
                If pdtPaymentToDate = #1/1/1900# Then
                    pdtPaymentToDate = Now
                End If
                If pdtPaymentFromDate.Year > 1900 And pdtPaymentFromDate.Year > 1900 Then
                    mstrSQL = mstrSQL & clsEnums.GetDateRangeFilteration(pdtPaymentFromDate, pdtPaymentToDate, "PaymentDate", " AND ", " BETWEEN ")
                End If
            End If

            ' If an error occurs, the Catch logs it and the function returns Nothing rather than
            ' an empty DataSet.
            Return GetData(mstrSQL.ToString, , , "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetDynamicBudgets", ex.Message)
        Finally
            mstrSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the lookup rows in Mst_ProposalMaster for one EnumType, appended as an integer. Each
    ''' row carries Id, EnumId and Name.
    ''' </summary>
    Public Function GetObjectValues(ByVal menType As Integer) As DataSet
        Dim mstrSQL As String
        Try
            ' An EnumType with no rows gives an empty table, not an error.
            mstrSQL = "Select Id, EnumType, EnumId, Name From Mst_ProposalMaster Where  EnumType=" & menType

            Return GetData(mstrSQL.ToString, , , "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetObjectValues", ex.Message)
        Finally
            mstrSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns a single row of sanction figures for one proposal. The values are computed by
    ''' database scalar functions that take the proposal id.
    ''' </summary>
    Public Function GetSanctionData(ByVal miProposalId As Integer) As DataSet
        Dim mstrSQL As String
        Try

            ' The SELECT has no FROM clause, so it always yields exactly one row. Only TotalFloor
            ' and FloorArea are wrapped in Isnull, becoming ' ' and 0 when missing. TotalFlats and
            ' MaxBuildingHeight can come back NULL.
            mstrSQL = "Select DBO.getNoOfFlats(" & miProposalId & ") as TotalFlats , " & _
                    "Isnull(DBO.getNoOfFloors(" & miProposalId & "),' ') as TotalFloor, DBO.getMaxBuldHeight(" & miProposalId & ") as MaxBuildingHeight, " & _
                    "Isnull(DBO.getFloorArea(" & miProposalId & "),0) as FloorArea "

            ' On failure, the error is logged and Nothing is returned, so callers must check for
            ' Nothing before reading the row.
            Return GetData(mstrSQL.ToString, , , "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetSanctionData", ex.Message)
        Finally
            mstrSQL = Nothing
        End Try
    End Function
End Class
