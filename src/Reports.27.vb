' Builds reporting queries for proposals, applications, revenue and colony plots as SQL text, and
' returns the DataSet that GetData produces for the "TCDataSource" source. Each public function
' works on its own: it assembles one SQL string from its arguments, runs it once and returns the
' result, with no state shared between calls. Date windows on InwardDate come from
' clsEnums.GetDateRangeFilteration, which is passed " AND " as the connector so its fragment joins
' an existing WHERE clause. When anything throws, the message goes to ErrorLog and execution
' leaves the Try block, so the function returns Nothing and callers must allow for that.
Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions

Partial Public Class Reports

    ''' <summary>
    ''' Returns one row per person whose DesignId is 3, 4, 5, 7 or 8, whose PostId is positive and
    ''' whose DeptId is 1, with four proposal counts worked out per row by correlated subqueries on
    ''' P.PostId. The default start date is 1/1/2004, and the 1/1/1900 default for the end date is a
    ''' sentinel.
    ''' </summary>
    Public Function OfficerWisePendency_TALVALIX(Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#) As DataSet
        Dim sbSQL As New System.Text.StringBuilder()
        Try
            If Len(Trim(pdtFromDate)) = 0 Then pdtFromDate = #1/1/1900#

            If Len(Trim(pdtToDate)) = 0 Then pdtToDate = Now

            ' An end date left at the 1/1/1900 sentinel becomes the current moment, so leaving out
            ' pdtToDate gives a window that runs up to now.
            If pdtToDate = #1/1/1900# Then pdtToDate = Now

            sbSQL.Append(" select PostId, PersonId,")
            sbSQL.Append(" (select PostName from Mst_Post where ID=PostId) as Post, ")
            ' Any '$' characters stored in the name come out as spaces, and the ORDER BY sorts on
            ' this cleaned value.
            sbSQL.Append(" replace([Name],'$',' ') as EmployeeName, ")
            sbSQL.Append(" DesignId, ")
            sbSQL.Append(" (select DesignationName from Designation where DesignationId=DesignId) as DesigName, (")

            ' totInProcess counts status-1 proposals whose latest flow target is this person's
            ' post, where latest means the Message_Flow_Target row with the highest FlowId for the
            ' message. The result is the number of cases that currently sit with the officer.
            sbSQL.Append(" select count(ProposalId) from BPPMC_Templateproposals BP ")
            sbSQL.Append(" Inner Join Message M On BP.DocId=M.MsgId ")
            sbSQL.Append(" where P.PostId= ")
            sbSQL.Append(" (select top 1 TargetPostId from Message_Flow_Target MFT where M.MsgId=MFT.MsgId order by FlowId desc) ")
            sbSQL.Append(" AND ProposalStatus=1 ")
            ' The same date fragment is appended inside every subquery, so all four counts use the
            ' same InwardDate window.
            sbSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))
            ' Each of the four counts leaves out CaseTrack 'OC' and only takes messages of type 3.
            sbSQL.Append(" AND CaseTrack<>'OC' AND M.MsgTypId=3 ")
            sbSQL.Append(" ) as totInProcess,")

            sbSQL.Append(" (select count(ProposalId) from BPPMC_Templateproposals BP ")
            sbSQL.Append(" Inner Join Message M On BP.DocId=M.MsgId ")
            ' Rejected (status 2) and approved (status 3) counts credit the post stored in
            ' M.StateChngeByPostId, not the post that currently holds the case.
            sbSQL.Append(" where P.PostId=M.StateChngeByPostId ")
            sbSQL.Append(" AND ProposalStatus=2 ")
            sbSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))
            sbSQL.Append(" AND CaseTrack<>'OC' AND M.MsgTypId=3 ")
            sbSQL.Append(" ) as totRejected,")

            sbSQL.Append(" (select count(ProposalId) from BPPMC_Templateproposals BP ")
            sbSQL.Append(" Inner Join Message M On BP.DocId=M.MsgId ")
            sbSQL.Append(" where P.PostId=M.StateChngeByPostId ")
            sbSQL.Append(" AND ProposalStatus=3 ")
            sbSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))
            sbSQL.Append(" AND CaseTrack<>'OC' AND M.MsgTypId=3 ")
            sbSQL.Append("  ) as totApproved,")

            sbSQL.Append(" (select count(ProposalId) from BPPMC_Templateproposals BP ")
            sbSQL.Append(" Inner Join Message M On BP.DocId=M.MsgId ")
            sbSQL.Append(" where P.PostId= ")
            ' totOutward looks only at flow rows whose ResponderActive is '4', takes the one with
            ' the highest FlowId, and counts every proposal that is not approved and has message
            ' subtype 0.
            sbSQL.Append(" (select top 1 TargetPostId from Message_Flow_Target MFT where M.MsgId=MFT.MsgId AND MFT.ResponderActive IN ('4') order by FlowId desc) ")
            sbSQL.Append(" AND ProposalStatus<>3 ")
            sbSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))
            sbSQL.Append(" AND CaseTrack<>'OC' AND M.MsgTypId=3 AND M.MsgSubTypId=0 ")
            sbSQL.Append(" ) as totOutward,")

            ' Maps DesignId to a rank: 5→0, 4→1, 3→2, 7→3, 8→4. The WHERE clause admits only these
            ' five ids, so the CASE never yields NULL. For example, a person with DesignId 7 is
            ' listed after everyone with DesignId 3.
            sbSQL.Append(" case DesignId when 5 then 0 when 4 then 1 when 3 then 2 when 7 then 3 when 8 then 4 END as SortOrder ")

            sbSQL.Append(" from Person P ")
            sbSQL.Append(" where DesignId in(3,4,5,7,8) ")
            sbSQL.Append(" AND PostId>0 AND P.DeptId=1 ")
            ' Within one rank, rows follow the post's SequenceNo from Mst_Post and then the
            ' cleaned employee name.
            sbSQL.Append(" order by SortOrder,(select SequenceNo from Mst_Post where ID=PostId),EmployeeName ")

            Return GetData(sbSQL.ToString(), , , "TCDataSource")


        Catch ex As Exception
            ' The log call records the literal strings shown here, whichever report failed.
            ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetListofProposals", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns monthly totals from vwApplicationStatus, with one row per MonthYear and IDate pair,
    ''' in IDate order. The view's TotInward column is summed and returned under the name
    ''' TotApproved.
    ''' </summary>
    Public Function Application_Status_TALVALIX(Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#) As DataSet
        Dim sbSQL As New System.Text.StringBuilder()
        Try
            If Len(Trim(pdtFromDate)) = 0 Then pdtFromDate = #1/1/1900#

            If Len(Trim(pdtToDate)) = 0 Then pdtToDate = Now

            ' As in the officer report, the 1/1/1900 end-date sentinel turns into the current
            ' moment.
            If pdtToDate = #1/1/1900# Then pdtToDate = Now

            sbSQL.Append(" select MonthYear as MonthYear,sum(TotInward) as TotApproved,sum(Below2000) as TotBelow2000,sum(Above2000) as TotAbove2000, ")
            sbSQL.Append(" sum(CCGen) as TotCCGen, sum(PlinthCerti) as TotPlinthCerti, sum(CompCerti) as TotCompCerti,sum(TotChallan) as TotChallan,IDate ")
            sbSQL.Append(" from vwApplicationStatus ")
            ' The always-true condition gives the date fragment's leading AND something to attach
            ' to, even when no other filter exists.
            sbSQL.Append(" where 1=1 ")
            sbSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))
            sbSQL.Append("Group By MonthYear,IDate order by  IDate")
            Return GetData(sbSQL.ToString(), , , "TCDataSource")

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetListofProposals", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts inward cases and their day-count buckets from vw_DaysCount per calendar month. It
    ''' joins to the Message table named through msDataBaseName and DBUser, and can optionally
    ''' narrow the rows by message type, subtype and ward.
    ''' </summary>
    Public Function GetApprovaInDays_TALVALIX(Optional ByVal pdtFromDate As Date = #1/1/2004#, _
                            Optional ByVal pdtToDate As Date = #1/1/1900#, _
                            Optional ByVal piZone As Integer = 0, _
                            Optional ByVal piMsgTypeID As String = "ALL", _
                            Optional ByVal piMsgSubTypeID As String = "ALL") As DataSet

        Dim sbSQL As New System.Text.StringBuilder()
        Try
            ' For an inward date in March of year Y, MonthYear is "MAR Y" and MonthYearInt is
            ' Y*100+3. The integer form sorts in calendar order, while the text label would sort
            ' alphabetically.
            sbSQL.Append(" select  " & vbCrLf & _
            " sum(totalInward) as TotalInward,sum(TotInProcess) as TotalInProcess,sum(TotalIN10Days) as TotalIN10Days," & vbCrLf & _
            " sum(TotalN15Days) as TotalN15Days, sum(TotalN30Days) as TotalN30Days," & vbCrLf & _
            " sum(TotalN45Days) as TotalN45Days, sum(TotalN60Days) as TotalN60Days,  " & vbCrLf & _
            " sum(TotalNAbove60Days) as TotalNAbove60Days,  " & vbCrLf & _
            " Upper(substring(DATENAME(month,InwardDate),1,3)) + ' ' + DATENAME(year,InwardDate)  as MonthYear, " & vbCrLf & _
            " CONVERT(int, DATEPART(yyyy,InwardDate) * 100 + DATEPART(m,InwardDate)) AS MonthYearInt " & vbCrLf & _
            " From vw_DaysCount PROP  INNER Join " & msDataBaseName & "." & DBUser & "Message MSG ON PROP.DOCID = MSG.MSGID " & vbCrLf & _
            " where 1=1 ")
            ' "ALL" skips the filter. Any other value goes through CLng, so only a number reaches
            ' the SQL, and non-numeric text throws, is logged and makes the function return
            ' Nothing.
            If piMsgTypeID <> "ALL" Then
                sbSQL.Append(" AND  MsgTypID = " & CLng(piMsgTypeID))
            End If
            If piMsgSubTypeID <> "ALL" Then
                sbSQL.Append(" And MsgSubTypID = " & CLng(piMsgSubTypeID))
            End If

            ' This method has no empty-string check on the start date, but it keeps the same
            ' 1/1/1900 end-date sentinel.
            If pdtToDate = #1/1/1900# Then pdtToDate = Now

            ' A zone of 0 means all wards, so no WardID condition is added.
            If piZone <> 0 Then sbSQL.Append(" AND WardID = ").Append(piZone)

            sbSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))

            ' SQL Server does not accept SELECT aliases in GROUP BY, so both month expressions are
            ' repeated here word for word. The result is one row per calendar month.
            sbSQL.Append(" group by Upper(substring(DATENAME(month,InwardDate),1,3)) + ' ' + DATENAME(year,InwardDate), " _
            & "CONVERT(int, DATEPART(yyyy,InwardDate) * 100 + DATEPART(m,InwardDate)) ")
            sbSQL.Append(" order by CONVERT(int, DATEPART(yyyy,InwardDate) * 100 + DATEPART(m,InwardDate))")

            Return GetData(sbSQL.ToString(), , , "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetApprovaInDays", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Passes twelve dates to a table-valued function, MyFunc for report type "1" or MyFuncForYear
    ''' for "2". It then filters the result by budget and the optional criteria, and sums Amount per
    ''' budget head across the six MonthYear columns the function returns.
    ''' </summary>
    Public Function GetMonthwiseRevenue(ByVal pdtDate1 As DateTime, ByVal pdtDate2 As DateTime, _
                                        ByVal pdtDate3 As DateTime, ByVal pdtDate4 As DateTime, _
                                        ByVal pdtDate5 As DateTime, ByVal pdtDate6 As DateTime, _
                                        ByVal pdtDate7 As DateTime, ByVal pdtDate8 As DateTime, _
                                        ByVal pdtDate9 As DateTime, ByVal pdtDate10 As DateTime, _
                                        ByVal pdtDate11 As DateTime, ByVal pdtDate12 As DateTime, _
                                        ByVal iBudgetID As Integer, Optional ByVal ProjType As String = "ALL", _
                                        Optional ByVal CaseType As String = "ALL", Optional ByVal PropType As String = "ALL", _
                                        Optional ByVal PlotArea As String = "ALL", Optional ByVal Zone As String = "ALL", _
                                        Optional ByVal OffLoc As String = "ALL", Optional ByVal CaseTrack As String = "ALL", _
                                        Optional ByVal RptType As String = "1") As DataSet

        Dim sSQL, strProcString As String
        Try
            ' The call syntax depends on the configured data source type. The SQL and ORACLE
            ' branches call the function with a DBO. prefix, and the DB2 branch wraps the call in
            ' table(...). Only RptType "1" and "2" choose a query text.
            Dim iDataSource As String = UCase(GetDataSourceType())
            If iDataSource = "SQL" Then
                If RptType = "1" Then
                    strProcString = "select BudgetID, Description, sum(Amount)as Amount , isnull (MonthYear1,0) as MonthYear1 , " & _
                                    "isnull(MonthYear2,0) as MonthYear2, isnull(MonthYear3,0) as MonthYear3,  " & _
                                    "isnull(MonthYear4, 0) as MonthYear4, isnull(MonthYear5,0)" & _
                                    " as MonthYear5, isnull(MonthYear6,0) as MonthYear6, " & _
                                    "BudgetHead from DBO.MyFunc(" & GetQuote(pdtDate1) & "," & GetQuote(pdtDate2) & _
                                    "," & GetQuote(pdtDate3) & "," & GetQuote(pdtDate4) & "," & GetQuote(pdtDate5) & _
                                    "," & GetQuote(pdtDate6) & "," & GetQuote(pdtDate7) & "," & GetQuote(pdtDate8) & _
                                    "," & GetQuote(pdtDate9) & "," & GetQuote(pdtDate10) & "," & GetQuote(pdtDate11) & _
                                    "," & GetQuote(pdtDate12) & ")"
                ElseIf RptType = "2" Then
                    strProcString = "select BudgetID, Description, sum(Amount)as Amount , isnull (MonthYear1,0) as MonthYear1 , " & _
                                    "isnull(MonthYear2,0) as MonthYear2, isnull(MonthYear3,0) as MonthYear3,  " & _
                                    "isnull(MonthYear4, 0) as MonthYear4, isnull(MonthYear5,0)" & _
                                    " as MonthYear5, isnull(MonthYear6,0) as MonthYear6, " & _
                                    "BudgetHead from DBO.MyFuncForYear(" & GetQuote(pdtDate1) & "," & GetQuote(pdtDate2) & _
                                    "," & GetQuote(pdtDate3) & "," & GetQuote(pdtDate4) & "," & GetQuote(pdtDate5) & _
                                    "," & GetQuote(pdtDate6) & "," & GetQuote(pdtDate7) & "," & GetQuote(pdtDate8) & _
                                    "," & GetQuote(pdtDate9) & "," & GetQuote(pdtDate10) & "," & GetQuote(pdtDate11) & _
                                    "," & GetQuote(pdtDate12) & ")"
                End If
            ElseIf iDataSource = "ORACLE" Then
                If RptType = "1" Then
                    strProcString = "select BudgetID, Description, sum(Amount)as Amount , isnull (MonthYear1,0) as MonthYear1 , " & _
                                    "isnull(MonthYear2,0) as MonthYear2, isnull(MonthYear3,0) as MonthYear3,  " & _
                                    "isnull(MonthYear4, 0) as MonthYear4, isnull(MonthYear5,0)" & _
                                    " as MonthYear5, isnull(MonthYear6,0) as MonthYear6, " & _
                                    "BudgetHead from DBO.MyFunc(" & GetQuote(pdtDate1) & "," & GetQuote(pdtDate2) & _
                                    "," & GetQuote(pdtDate3) & "," & GetQuote(pdtDate4) & "," & GetQuote(pdtDate5) & _
                                    "," & GetQuote(pdtDate6) & "," & GetQuote(pdtDate7) & "," & GetQuote(pdtDate8) & _
                                    "," & GetQuote(pdtDate9) & "," & GetQuote(pdtDate10) & "," & GetQuote(pdtDate11) & _
                                    "," & GetQuote(pdtDate12) & ")"
                ElseIf RptType = "2" Then
                    strProcString = "select BudgetID, Description, sum(Amount)as Amount , isnull (MonthYear1,0) as MonthYear1 , " & _
                                    "isnull(MonthYear2,0) as MonthYear2, isnull(MonthYear3,0) as MonthYear3,  " & _
                                    "isnull(MonthYear4, 0) as MonthYear4, isnull(MonthYear5,0)" & _
                                    " as MonthYear5, isnull(MonthYear6,0) as MonthYear6, " & _
                                    "BudgetHead from DBO.MyFuncForYear(" & GetQuote(pdtDate1) & "," & GetQuote(pdtDate2) & _
                                    "," & GetQuote(pdtDate3) & "," & GetQuote(pdtDate4) & "," & GetQuote(pdtDate5) & _
                                    "," & GetQuote(pdtDate6) & "," & GetQuote(pdtDate7) & "," & GetQuote(pdtDate8) & _
                                    "," & GetQuote(pdtDate9) & "," & GetQuote(pdtDate10) & "," & GetQuote(pdtDate11) & _
                                    "," & GetQuote(pdtDate12) & ")"
                End If

            ElseIf iDataSource = "DB2" Then
                If RptType = "1" Then
                    strProcString = "select BudgetID, Description, sum(Amount)as Amount , isnull (MonthYear1,0) as MonthYear1 , " & _
                                    "isnull(MonthYear2,0) as MonthYear2, isnull(MonthYear3,0) as MonthYear3,  " & _
                                    "isnull(MonthYear4, 0) as MonthYear4, isnull(MonthYear5,0)" & _
                                    " as MonthYear5, isnull(MonthYear6,0) as MonthYear6, " & _
                                    "BudgetHead from table(MyFunc(" & GetQuote(pdtDate1) & "," & GetQuote(pdtDate2) & _
                                    "," & GetQuote(pdtDate3) & "," & GetQuote(pdtDate4) & "," & GetQuote(pdtDate5) & _
                                    "," & GetQuote(pdtDate6) & "," & GetQuote(pdtDate7) & "," & GetQuote(pdtDate8) & _
                                    "," & GetQuote(pdtDate9) & "," & GetQuote(pdtDate10) & "," & GetQuote(pdtDate11) & _
                                    "," & GetQuote(pdtDate12) & ")) as T "
                ElseIf RptType = "2" Then
                    strProcString = "select BudgetID, Description, sum(Amount)as Amount , isnull (MonthYear1,0) as MonthYear1 , " & _
                                    "isnull(MonthYear2,0) as MonthYear2, isnull(MonthYear3,0) as MonthYear3,  " & _
                                    "isnull(MonthYear4, 0) as MonthYear4, isnull(MonthYear5,0)" & _
                                    " as MonthYear5, isnull(MonthYear6,0) as MonthYear6, " & _
                                    "BudgetHead from table(MyFuncForYear(" & GetQuote(pdtDate1) & "," & GetQuote(pdtDate2) & _
                                    "," & GetQuote(pdtDate3) & "," & GetQuote(pdtDate4) & "," & GetQuote(pdtDate5) & _
                                    "," & GetQuote(pdtDate6) & "," & GetQuote(pdtDate7) & "," & GetQuote(pdtDate8) & _
                                    "," & GetQuote(pdtDate9) & "," & GetQuote(pdtDate10) & "," & GetQuote(pdtDate11) & _
                                    "," & GetQuote(pdtDate12) & "))"
                End If
            End If
            ' The integer budget id is concatenated directly. Text criteria below go through
            ' GetQuote before they are added.
            sSQL = strProcString & " Where BudgetID=" & iBudgetID
            If ProjType <> "ALL" Then
                sSQL = sSQL & " And ProposedProject=" & GetQuote(ProjType)
            End If
            If CaseType <> "ALL" Then
                sSQL = sSQL & " And CaseType=" & GetQuote(CaseType)
            End If
            If PropType <> "ALL" Then
                sSQL = sSQL & " And ProposalType=" & GetQuote(PropType)
            End If
            If PlotArea <> "ALL" Then
                ' PlotArea "1" keeps plots of 2000 or less and "2" keeps plots above 2000, so a
                ' plot of exactly 2000 falls under "1". Any other code adds no area condition.
                Select Case PlotArea
                    Case "1"
                        sSQL = sSQL & " And PlotArea <= 2000"
                    Case "2"
                        sSQL = sSQL & " And PlotArea > 2000"
                End Select
            End If
            ' A specific office location takes priority, and Zone is ignored whenever OffLoc is
            ' given.
            If OffLoc <> "ALL" Then
                sSQL = sSQL & " And AreaCode = " & GetQuote(OffLoc)
            Else
                If Zone <> "ALL" Then
                    ' A comma-separated zone list is handed to GetComma to build the IN list. A
                    ' single zone is quoted inline with any single quote doubled, so O'X becomes
                    ' 'O''X'.
                    If InStr(1, Zone, ",") > 0 Then
                        Zone = GetComma(Zone)
                        sSQL = sSQL & " And AreaCode in (" & Zone & ")"
                    Else
                        sSQL = sSQL & " And AreaCode in ('" & Replace(Zone, "'", "''") & "')"
                    End If
                End If
            End If
            If CaseTrack <> "ALL" Then
                sSQL = sSQL & " And CaseTrack = " & GetQuote(CaseTrack)
            End If
            ' All six month columns are in the GROUP BY, so SUM(Amount) totals each distinct
            ' combination of budget, head and monthly values.
            sSQL = sSQL & " GROUP BY BudgetID, Description, BudgetHead, MonthYear1 , MonthYear2, MonthYear3 , MonthYear4, MonthYear5, MonthYear6" & _
                    " ORDER BY Description,BudgetID,  MonthYear1 , MonthYear2, MonthYear3 , MonthYear4, MonthYear5, MonthYear6"

            Return GetData(sSQL.ToString(), , , "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetMonthwiseRevenue", ex.Message)
        End Try
    End Function

#Region " Get Colony master "
    ''' <summary>
    ''' Lists the plots of one colony, leaving out PlotType 1. The LandUse and LandSubUse ids are
    ''' replaced by their BP_Misc descriptions through correlated subqueries.
    ''' </summary>
    Public Function getColonyMaster(ByVal ColonyID As String) As DataSet

        Try
            ' CLng makes sure only a number is concatenated as the colony id. A non-numeric
            ' ColonyID throws, is logged below, and makes the function return Nothing.
            Dim strSql As String = " SELECT PlotID, ColonyID, PlotName, FloorAreaRatio, FAR, BuiltUpArea, Rear, Side1, " & _
              "Side2, GroundCoverage, HeightOfBuildings, AreaOfRoad, GroundArea,  " & _
              "AmenityArea, MeansofAccess, NetPlotArea, ExistingBuiltUpArea, PlotType, " & _
              "(SELECT Description FROM  dbo.BP_Misc WHERE (ID = dbo.BP_Colony_Plots.LandSubUse)) AS LandSubUse, " & _
              "(SELECT Description FROM dbo.BP_Misc AS BP_Misc_1 WHERE (ID = dbo.BP_Colony_Plots.LandUse)) AS LandUse ," & _
              " VerifiedFlag,IsTypeDesignPlot,isAdditionalParkingCheckReq " & _
              " FROM dbo.BP_Colony_Plots " & _
              "WHERE(PlotType <> 1) and ColonyID = " & CLng(ColonyID)

            Return GetData(strSql, , , "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "getColonyMaster", ex.Message)
        End Try
    End Function
#End Region

End Class
