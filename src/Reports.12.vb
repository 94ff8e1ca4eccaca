' Builds SQL text for several reports over reporting views, runs each one through
' clsDataAccessFunctions.GetData against "TCDataSource", and returns the resulting DataSet. Each
' method starts from a fixed SELECT that ends in "WHERE 1=1", so every optional filter can be
' appended as " AND ..." in any combination. Sentinel values (-1 or 0, depending on the method)
' mean "no filter". Date limits come from clsEnums.GetDateRangeFilteration and are appended after
' the other conditions and before GROUP BY or ORDER BY. The summary queries join the location
' table, qualified with msDataBaseName and DBUser, to attach names, and the CMC variants add
' zero-count rows from TempLocation with UNION.
Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports System.Text
Imports RALNETEC.DataAccess
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions

Partial Public Class Reports

#Region "Member variables/Properties"
#End Region

#Region "Get detail report "
    ''' <summary>
    ''' Returns detail rows from VW_Senioritylist. -1 on the first three parameters and 0 on the two
    ''' flags leave the matching condition out. piDocFlag 1 keeps rows whose SubDivisionLayoutDate
    ''' equals the fixed timestamp in the query, and 2 keeps later ones. Any other positive flag
    ''' adds nothing. If building or running the query throws, the error is logged and the function
    ''' returns Nothing, because no Return is reached.
    ''' </summary>
    Public Function GetDetailEfficiencyofFiles(Optional ByVal miTargetID As Integer = -1, _
        Optional ByVal miProposalstatus As Integer = -1, Optional ByVal miMsgType As Short = -1, Optional ByVal piDocFlag As Integer = 0, Optional ByVal piRejectFlag As Integer = 0) As DataSet

        Dim lstrQuery As New System.Text.StringBuilder

        Try
            ' "WHERE 1=1" is always true, so each later condition can begin with AND whether or
            ' not an earlier one was added.
            lstrQuery.Append(" SELECT  ProposalID, DocID, FlowID, WardID, OwnerFName ,ArchitectTypeName, OfficerName,  ") _
                .Append(" DesignationName , BCPNO, InwardDate, SubDivisionLayoutDate, ApprovalDate, ProposalStatus, SentDate, Remarks, DesignationID, SubDivisionLayoutDate,StatusReason ") _
                .Append(" FROM VW_Senioritylist  ") _
                .Append(" WHERE 1=1")

            ' Numeric parameters are appended as text, so miTargetID 7 gives " AND TargetID =7".
            If miTargetID <> -1 Then
                lstrQuery.Append(" AND TargetID =").Append(miTargetID)
            End If
            If miProposalstatus <> -1 Then
                lstrQuery.Append(" AND ProposalStatus =").Append(miProposalstatus)
            End If

            If miMsgType <> -1 Then
                lstrQuery.Append(" AND MsgSubTypID =").Append(miMsgType)
            End If

            ' The outer check skips zero and negative flags; inside it, only the values 1 and 2
            ' add a condition.
            If piDocFlag > 0 Then
                If piDocFlag = 1 Then
                    lstrQuery.Append(" AND SubDivisionLayoutDate =").Append("'1900-01-01 12:00:00.000'")
                ElseIf piDocFlag = 2 Then
                    lstrQuery.Append(" AND SubDivisionLayoutDate >").Append("'1900-01-01 12:00:00.000'")
                End If
            End If

            ' The flag value itself is the StatusReason matched; for example, 3 gives " AND
            ' StatusReason = 3".
            If piRejectFlag > 0 Then
                lstrQuery.Append(" AND StatusReason = ").Append(piRejectFlag)
            End If

            ' Runs the finished query against the TCDataSource connection and returns the DataSet
            ' from GetData.
            Return clsDataAccessFunctions.GetData(lstrQuery.ToString(), "", Nothing, "TCDataSource")

        Catch oExp As Exception
            ' Logs only the exception message. Execution then falls out of the function, so the
            ' caller receives Nothing and should check for it.
            ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetListofProposals", oExp.Message)
        End Try
    End Function

#End Region


#Region "Get Summary Report TCPmc"
    ''' <summary>
    ''' Sums vw_SummeryReport counts per ward and attaches each ward's zone, found two levels up the
    ''' location hierarchy (ward RL, its parent RL1, then RL1's parent RL2). The default pdtToDate
    ''' of 1/1/1900 is replaced with Now. A 0 for piZone or piWard leaves that filter out.
    ''' </summary>
    Public Function GetSummaryTHMC(Optional ByVal pdtFromDate As Date = #1/1/2004#, _
                       Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal piZone As Integer = 0, Optional ByVal piWard As Integer = 0) As DataSet
        Dim lstrsqlQuery As New System.Text.StringBuilder
        Try
            '   This is the new query to calculate report on the basis of Ward instead of Zone (Project Change)
            lstrsqlQuery.Append(" select  " + ControlChars.NewLine + _
                            " sum(totalInward) as TotalInward,sum(TotalNotApproved) as TotalNotApproved," + ControlChars.NewLine + _
                            " sum(TotalSendToLPA) as TotalSendToLPA ,sum(TotalFaild) as TotalFaild ,sum(TotalApproved) as TotalApproved," + ControlChars.NewLine + _
                            " sum(TotalInProcess) as TotalInProcess,sum(TotalSanctioned) as TotalSanctioned, VW.WardID as AreaCode, RL2.LocationID as ZoneID ,  " + ControlChars.NewLine + _
                            " sum(TotalNotInFormat) as TotalNotInFormat, sum(TotalOnHold) as TotalOnHold, sum(TotalDocreceive) as TotalDocreceive, RL.LocationName as WardName, RL2.LocationName as ZoneName  " + ControlChars.NewLine + _
                            " From vw_SummeryReport VW Inner Join " & msDataBaseName & "." & DBUser & "Record$Location RL " + ControlChars.NewLine + _
                            " On RL.LocationID=VW.WardID Inner Join " & msDataBaseName & "." & DBUser & "Record$Location RL1 " + ControlChars.NewLine + _
                            " On RL1.LocationID=RL.ParentLocationID Inner Join " & msDataBaseName & "." & DBUser & "Record$Location RL2 " + ControlChars.NewLine + _
                            " On RL2.LocationID=RL1.ParentLocationID Where 1=1 ")

            ' This must run before the date range is appended, which uses pdtToDate. With all
            ' defaults, the range runs from 1/1/2004 to the current time.
            If pdtToDate = #1/1/1900# Then
                pdtToDate = Now
            End If
            ' piZone is compared with RL2, the grandparent of the ward. For example, 5 gives " AND
            ' RL2.LocationID = 5".
            If piZone <> 0 Then
                lstrsqlQuery.Append(" AND RL2.LocationID = ").Append(piZone)
            End If

            If piWard <> 0 Then
                lstrsqlQuery.Append(" AND VW.WardID = ").Append(piWard)
            End If

            ' Appended after the zone and ward conditions and before GROUP BY, since SQL requires
            ' WHERE conditions ahead of grouping.
            lstrsqlQuery.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))

            ' Every selected column that is not summed appears here, so each result row is one
            ' ward within its zone.
            lstrsqlQuery.Append(" Group by RL2.LocationID, RL2.LocationName,VW.WardID, RL.LocationName  ")
            lstrsqlQuery.Append(" order by RL2.LocationName , RL.LocationName ")
            Return clsDataAccessFunctions.GetData(lstrsqlQuery.ToString, "", Nothing, "TCDataSource")
        Catch oExp As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetDetailSummary", oExp.Message)
        Finally
            ' Runs after the return value has been computed, so clearing the local builder does
            ' not affect the DataSet returned.
            lstrsqlQuery = Nothing
        End Try
    End Function
#End Region

#Region "Get Pending Proposal On Date Wise"
    ''' <summary>
    ''' Lists pending proposal areas with the post, person and designation assigned to each area,
    ''' restricted to DesignationID 1 or 3 and post Status 1 or 2. The CASE labels OrderReferance 1
    ''' as 'Below 2000' and 2 as 'Above 2000'; any other value yields NULL.
    ''' </summary>
    Public Function GetPendingProposals(Optional ByVal pdtFromDate As Date = #1/1/1900#, _
                          Optional ByVal pdtToDate As Date = #1/1/1900#) As DataSet

        Dim lstrsqlQuery As New System.Text.StringBuilder

        Try
            ' DISTINCT applies to the whole selected row; the parentheses around AreaCode only
            ' group that one column expression.
            lstrsqlQuery.Append("  Select Distinct (AreaCode) , LocationName,  AreaBelow2000, AreaAbove2000, ").Append("  MP.PostName ,P.Name, Dsg.DesignationName, Case MP.OrderReferance ") _
                        .Append("  WHEN 1 THEN 'Below 2000' ") _
                        .Append("  WHEN 2 THEN 'Above 2000' ") _
                        .Append("  END AS Status ") _
                        .Append("  FROM VW_PendingProposals VW Inner Join mst_PostArea MST On MST.LocationID=VW.AreaCode ") _
                        .Append("  Inner Join MSt_Post MP on MP.ID=MST.PostID ") _
                        .Append("  Inner Join Person P On P.PostID=MP.ID ") _
                        .Append("  Inner Join Designation Dsg On Dsg.DesignationID=MP.DesignationID ") _
                        .Append("  Where MP.DesignationID in (1,3) And MP.Status in (1,2) ")

            If Len(Trim(CStr(pdtFromDate))) = 0 Then
                pdtFromDate = #1/1/1900#
            End If
            If Len(Trim(CStr(pdtToDate))) = 0 Then
                pdtToDate = Now
            End If

            ' Both date parameters default to 1/1/1900, so the default range is 1/1/1900 up to the
            ' current time.
            If pdtToDate = #1/1/1900# Then
                pdtToDate = Now
            End If

            lstrsqlQuery.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))

            ' Status here is the alias of the CASE expression, so rows sort by the 'Below 2000' /
            ' 'Above 2000' label within each location.
            lstrsqlQuery.Append(" Order By LocationName ,Status ")

            Return clsDataAccessFunctions.GetData(lstrsqlQuery.ToString, "", Nothing, "TCDataSource")

        Catch oExp As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetPendingProposals", oExp.Message)
        End Try
    End Function
#End Region

#Region "Get Completing Files Highlights in Detail Wise"
    ''' <summary>
    ''' Returns per-person counts from VW_CompletingFilesReport. -1 on miDesgID, miMsgType and
    ''' miPlotType leaves those filters out. Total adds five counts per row before summing; for
    ''' example, 1+2+3+4+5 gives 15. TotalInward is not part of Total.
    ''' </summary>
    Public Function GetPreApprovalFiles(Optional ByVal miDesgID As Integer = -1, Optional ByVal miMsgType As Short = -1, Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal miPlotArea As Double = 0, Optional ByVal miPlotType As Short = -1) As DataSet
        Dim lstrQuery As New System.Text.StringBuilder
        Try
            lstrQuery.Append(" Select  AreaCode, PersonID, Name, LocationName, DesignationName,DesignationID, ").Append(" sum(totalInward) as TotalInward, Sum (TotalRejected) as TotalRejected ,  ").Append(" Sum (Totalscrutinized) as Totalscrutinized, Sum (TotscrutinyPending) as TotscrutinyPending ,   ").Append(" Sum (TotalDwgVerified) as TotalDwgVerified, Sum (TotalNotinformat) as TotalNotinformat ,   ").Append(" Sum (TotalRejected + Totalscrutinized + TotscrutinyPending + TotalDwgVerified + TotalNotinformat) as Total ").Append(" FROM VW_CompletingFilesReport Where 1=1  ")


            If miDesgID <> -1 Then
                lstrQuery.Append(" AND DesignationID =").Append(miDesgID)
            End If

            If miMsgType <> -1 Then
                lstrQuery.Append(" AND MsgSubTypID =").Append(miMsgType)
            End If
            ' miPlotType 1 keeps PlotArea at or below miPlotArea, and 2 keeps larger areas. Other
            ' values add no plot condition. For example, type 1 with area 2000 gives " AND
            ' PlotArea <= 2000".
            If miPlotType <> -1 Then
                If miPlotType = 1 Then
                    lstrQuery.Append(" AND PlotArea <= ").Append(miPlotArea)
                ElseIf miPlotType = 2 Then
                    lstrQuery.Append(" AND PlotArea > ").Append(miPlotArea)
                End If
            End If

            ' The dates are passed through as given; this method does not replace a 1/1/1900 end
            ' date with Now.
            lstrQuery.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))

            ' The GROUP BY lists each non-summed selected column, so there is one row per person,
            ' area and designation, ordered by the person's name.
            lstrQuery.Append(" Group By AreaCode, LocationName, PersonID, Name, DesignationName ,DesignationID Order By Name")

            Return clsDataAccessFunctions.GetData(lstrQuery.ToString, "", Nothing, "TCDataSource")

        Catch oExp As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetListofProposals", oExp.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns detail rows from VW_Senioritylist with owner and plot identifiers. miProposalstatus
    ''' is a comma-separated list of status numbers rather than a single value. -1 on the integer
    ''' filters leaves them out. The dates go to the range filter unchanged.
    ''' </summary>
    Public Function GetDetailPreApproval(Optional ByVal miTargetID As Integer = -1, Optional ByVal miProposalstatus As String = "-1", Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal miMsgType As Short = -1, Optional ByVal miAreaCode As Integer = -1) As DataSet
        Dim lstrQuery As New System.Text.StringBuilder

        Try
            lstrQuery.Append(" SELECT  ProposalID, DocID, FlowID, AreaCode, OwnerFName ,ArchitectTypeName, OfficerName,  ").Append(" DesignationName , BCPNO, InwardDate, ProposalStatus, SentDate, Remarks, AutoDCRRunKey, ").Append(" TikaNo, HissaNo, PlotNo, FinalPlotNo, CTSNo, GutNo, OwnerAddrress ").Append(" FROM VW_Senioritylist  ").Append(" WHERE 1=1")

            ' For example, miTargetID 4 gives " AND TargetID =4".
            If miTargetID <> -1 Then
                lstrQuery.Append(" AND TargetID =").Append(miTargetID)
            End If
            ' Each comma-separated entry is trimmed and kept only if it parses as an Integer.
            ' For example, " 2, 5,x" becomes IN (2,5). The string "-1" skips the status
            ' condition.
            If Trim(miProposalstatus) <> "-1" Then
                Dim lstrStatusList As New System.Text.StringBuilder
                For Each lstrStatus As String In Split(miProposalstatus, ",")
                    Dim liStatus As Integer
                    If Integer.TryParse(Trim(lstrStatus), liStatus) Then
                        If lstrStatusList.Length > 0 Then lstrStatusList.Append(",")
                        lstrStatusList.Append(liStatus)
                    End If
                Next
                lstrQuery.Append(" AND ProposalStatus In (").Append(lstrStatusList.ToString()).Append(")")
            End If
            If miMsgType <> -1 Then
                lstrQuery.Append(" AND MsgSubTypID =").Append(miMsgType)
            End If
            ' miAreaCode is matched against the view's AreaCode column.
            If miAreaCode <> -1 Then
                lstrQuery.Append(" AND AreaCode =").Append(miAreaCode)
            End If
            ' Appended last, after all equality and IN conditions.
            lstrQuery.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))

            Return clsDataAccessFunctions.GetData(lstrQuery.ToString, "", Nothing, "TCDataSource")

        Catch oExp As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetListofProposals", oExp.Message)
        End Try
    End Function

#End Region

#Region "Get Detail Summary  Report--vw_SummeryReport"
    ''' <summary>
    ''' Sums vw_SummeryReport per (WardID, AreaCode) pair. In the result, VW.WardID is labelled
    ''' ZoneID and named through RL, while AreaCode is named through RL1. piZone filters VW.WardID
    ''' and piWard filters VW.AreaCode, with 0 meaning no filter.
    ''' </summary>
    Public Function GetDetailSummary(Optional ByVal pdtFromDate As Date = #1/1/2004#, _
                       Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal piZone As Integer = 0, Optional ByVal piWard As Integer = 0) As DataSet
        Dim lstrsqlQuery As New System.Text.StringBuilder
        Try
            lstrsqlQuery.Append(" select  " + ControlChars.NewLine + _
                            " sum(totalInward) as TotalInward,sum(TotalNotApproved) as TotalNotApproved," + ControlChars.NewLine + _
                            " sum(TotalSendToLPA) as TotalSendToLPA,sum(TotalFaild) as TotalFaild, sum(TotalApproved) as TotalApproved," + ControlChars.NewLine + _
                            " sum(TotalInProcess) as TotalInProcess,sum(TotalSanctioned) as TotalSanctioned, VW.WardID as ZoneID, VW.AreaCode as AreaCode ,  " + ControlChars.NewLine + _
                            " sum(TotalNotInFormat) as TotalNotInFormat, sum(TotalDocreceive) as TotalDocreceive, RL.LocationName as ZoneName, RL1.LocationName as WardName  " + ControlChars.NewLine + _
                            " From vw_SummeryReport VW Inner Join " & msDataBaseName & "." & DBUser & "Record$Location RL " + ControlChars.NewLine + _
                            " On RL.LocationID=VW.WardID Inner Join " & msDataBaseName & "." & DBUser & "Record$Location RL1 " + ControlChars.NewLine + _
                            " On RL1.LocationID=VW.AreaCode Where 1=1 ")

            ' Must come before the date range is built; the default end date becomes the current
            ' time.
            If pdtToDate = #1/1/1900# Then
                pdtToDate = Now
            End If
            If piZone <> 0 Then
                lstrsqlQuery.Append(" AND VW.WardID = ").Append(piZone)
            End If

            If piWard <> 0 Then
                lstrsqlQuery.Append(" AND VW.AreaCode = ").Append(piWard)
            End If

            lstrsqlQuery.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))

            ' Groups by both ids and both names, so each row is one area within its WardID group.
            lstrsqlQuery.Append(" Group by VW.WardID, RL.LocationName,VW.AreaCode, RL1.LocationName  ")
            lstrsqlQuery.Append(" order by RL.LocationName, RL1.LocationName ")
            Return clsDataAccessFunctions.GetData(lstrsqlQuery.ToString, "", Nothing, "TCDataSource")
        Catch oExp As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetDetailSummary", oExp.Message)
        Finally
            lstrsqlQuery = Nothing
        End Try
    End Function
#End Region
#Region "Get Detail Summary  Report--for all the AMC and TCP Completed and CMC Completed Query--vw_SummeryReport"
    ''' <summary>
    ''' Runs the same totals query as GetDetailSummary, then adds a UNION of zero-count rows from
    ''' TempLocation for every WardId that has no vw_SummeryReport row in the same date range. Areas
    ''' with no activity still appear in the report.
    ''' </summary>
    Public Function GetDetailSummaryCMC(Optional ByVal pdtFromDate As Date = #1/1/2004#, _
                       Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal piZone As Integer = 0, Optional ByVal piWard As Integer = 0) As DataSet
        Dim lstrsqlQuery As New System.Text.StringBuilder
        Try
            lstrsqlQuery.Append(" select  " + ControlChars.NewLine + _
                            " sum(totalInward) as TotalInward,sum(TotalNotApproved) as TotalNotApproved," + ControlChars.NewLine + _
                            " sum(TotalSendToLPA) as TotalSendToLPA,sum(TotalFaild) as TotalFaild, sum(TotalApproved) as TotalApproved," + ControlChars.NewLine + _
                            " sum(TotalInProcess) as TotalInProcess,sum(TotalSanctioned) as TotalSanctioned, VW.WardID as ZoneID, VW.AreaCode as AreaCode ,  " + ControlChars.NewLine + _
                            " sum(TotalNotInFormat) as TotalNotInFormat, sum(TotalDocreceive) as TotalDocreceive, RL.LocationName as ZoneName, RL1.LocationName as WardName  " + ControlChars.NewLine + _
                            " From vw_SummeryReport VW Inner Join " & msDataBaseName & "." & DBUser & "Record$Location RL " + ControlChars.NewLine + _
                            " On RL.LocationID=VW.WardID Inner Join " & msDataBaseName & "." & DBUser & "Record$Location RL1 " + ControlChars.NewLine + _
                            " On RL1.LocationID=VW.AreaCode Where 1=1 ")

            If pdtToDate = #1/1/1900# Then
                pdtToDate = Now
            End If
            If piZone <> 0 Then
                lstrsqlQuery.Append(" AND VW.WardID = ").Append(piZone)
            End If

            If piWard <> 0 Then
                lstrsqlQuery.Append(" AND VW.AreaCode = ").Append(piWard)
            End If

            lstrsqlQuery.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))

            lstrsqlQuery.Append(" Group by VW.WardID, RL.LocationName,VW.AreaCode, RL1.LocationName  ")
            ' Each of the 13 values lines up by position with the first SELECT: seven zeros for
            ' the first seven sums, ZoneId and WardId for the two ids, two zeros for the last
            ' sums, then the two names. UNION without ALL also drops duplicate rows.
            lstrsqlQuery.Append(" Union Select 0,0,0,0,0,0,0,ZoneId,WardId,0,0,ZoneName,WardName From TempLocation ")
            ' The subquery uses the same date range, so "no activity" is judged over the same
            ' period as the totals.
            lstrsqlQuery.Append("Where WardId Not In (Select Distinct AreaCode From vw_SummeryReport Where 1=1 ")
            lstrsqlQuery.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))

            ' Either branch closes the subquery's parenthesis. This has to happen before the outer
            ' ZoneId condition is appended, so that condition applies to the TempLocation rows and
            ' not to the subquery.
            If piZone <> 0 Then
                lstrsqlQuery.Append(" AND ZoneId = ").Append(piZone).Append(")")
            Else
                lstrsqlQuery.Append(")")
            End If

            ' Only piZone narrows the TempLocation rows; piWard affects just the first part of the
            ' union.
            If piZone <> 0 Then
                lstrsqlQuery.Append(" AND ZoneId = ").Append(piZone)
            End If

            ' ORDER BY follows the last UNION part and applies to the combined result.
            lstrsqlQuery.Append(" order by RL.LocationName, RL1.LocationName ")

            Return clsDataAccessFunctions.GetData(lstrsqlQuery.ToString, "", Nothing, "TCDataSource")
        Catch oExp As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetDetailSummary", oExp.Message)
        Finally
            lstrsqlQuery = Nothing
        End Try
    End Function
#End Region

#Region "Get File Summary  Report--vw_FileSummeryReport"
    ''' <summary>
    ''' Sums vw_FileSummeryReport per (WardID, AreaCode) pair with fewer count columns than
    ''' GetDetailSummary. The date range is applied to SubDivisionLayoutDate instead of InwardDate.
    ''' </summary>
    Public Function GetFileSummary(Optional ByVal pdtFromDate As Date = #1/1/2004#, _
                       Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal piZone As Integer = 0, Optional ByVal piWard As Integer = 0) As DataSet
        Dim lstrsqlQuery As New System.Text.StringBuilder
        Try
            lstrsqlQuery.Append(" select  " + ControlChars.NewLine + _
                            " sum(totalInward) as TotalInward,sum(TotalNotApproved) as TotalNotApproved," + ControlChars.NewLine + _
                            " sum(TotalApproved) as TotalApproved," + ControlChars.NewLine + _
                            " VW.WardID as ZoneID, VW.AreaCode as AreaCode ,  " + ControlChars.NewLine + _
                            " sum(TotalDocreceive) as TotalDocreceive, RL.LocationName as ZoneName, RL1.LocationName as WardName  " + ControlChars.NewLine + _
                            " From vw_FileSummeryReport VW Inner Join " & msDataBaseName & "." & DBUser & "Record$Location RL " + ControlChars.NewLine + _
                            " On RL.LocationID=VW.WardID Inner Join " & msDataBaseName & "." & DBUser & "Record$Location RL1 " + ControlChars.NewLine + _
                            " On RL1.LocationID=VW.AreaCode Where 1=1 ")

            ' Replaces the default end date with Now before the range text is built.
            If pdtToDate = #1/1/1900# Then
                pdtToDate = Now
            End If

            ' Either -1 or the default 0 leaves out the zone or ward condition. Any other
            ' value is added to the query as it is.
            If piZone <> -1 AndAlso piZone <> 0 Then
                lstrsqlQuery.Append(" AND VW.WardID = ").Append(piZone)
            End If

            If piWard <> -1 AndAlso piWard <> 0 Then
                lstrsqlQuery.Append(" AND VW.AreaCode = ").Append(piWard)
            End If

            ' Filtering on SubDivisionLayoutDate means rows fall into the period by that date, not
            ' by inward date.
            lstrsqlQuery.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "SubDivisionLayoutDate", " AND ", " BETWEEN "))

            ' The GROUP BY lists every non-summed selected column, giving one row per area within
            ' its WardID group.
            lstrsqlQuery.Append(" Group by VW.WardID, RL.LocationName,VW.AreaCode, RL1.LocationName  ")
            lstrsqlQuery.Append(" order by RL.LocationName, RL1.LocationName ")
            Return clsDataAccessFunctions.GetData(lstrsqlQuery.ToString, "", Nothing, "TCDataSource")
        Catch oExp As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetFileSummary", oExp.Message)
        Finally
            lstrsqlQuery = Nothing
        End Try
    End Function
#End Region
#Region "Get File Summary  Report vw_FileSummeryReport--for all the AMC and TCP Completed and CMC Completed Query "
    ''' <summary>
    ''' Runs the same totals query as GetFileSummary, then adds zero-count rows from TempLocation
    ''' for WardIds with no vw_FileSummeryReport row whose SubDivisionLayoutDate falls in the range.
    ''' </summary>
    Public Function GetFileSummaryCMC(Optional ByVal pdtFromDate As Date = #1/1/2004#, _
                       Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal piZone As Integer = 0, Optional ByVal piWard As Integer = 0) As DataSet
        Dim lstrsqlQuery As New System.Text.StringBuilder
        Try
            lstrsqlQuery.Append(" select  " + ControlChars.NewLine + _
                            " sum(totalInward) as TotalInward,sum(TotalNotApproved) as TotalNotApproved," + ControlChars.NewLine + _
                            " sum(TotalApproved) as TotalApproved," + ControlChars.NewLine + _
                            " VW.WardID as ZoneID, VW.AreaCode as AreaCode ,  " + ControlChars.NewLine + _
                            " sum(TotalDocreceive) as TotalDocreceive, RL.LocationName as ZoneName, RL1.LocationName as WardName  " + ControlChars.NewLine + _
                            " From vw_FileSummeryReport VW Inner Join " & msDataBaseName & "." & DBUser & "Record$Location RL " + ControlChars.NewLine + _
                            " On RL.LocationID=VW.WardID Inner Join " & msDataBaseName & "." & DBUser & "Record$Location RL1 " + ControlChars.NewLine + _
                            " On RL1.LocationID=VW.AreaCode Where 1=1 ")

            If pdtToDate = #1/1/1900# Then
                pdtToDate = Now
            End If

            If piZone <> -1 AndAlso piZone <> 0 Then
                lstrsqlQuery.Append(" AND VW.WardID = ").Append(piZone)
            End If

            If piWard <> -1 AndAlso piWard <> 0 Then
                lstrsqlQuery.Append(" AND VW.AreaCode = ").Append(piWard)
            End If

            lstrsqlQuery.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "SubDivisionLayoutDate", " AND ", " BETWEEN "))

            lstrsqlQuery.Append(" Group by VW.WardID, RL.LocationName,VW.AreaCode, RL1.LocationName  ")
            ' The eight values match the first SELECT by position: three zeros for the first three
            ' sums, ZoneId and WardId for the ids, a zero for TotalDocreceive, then the two names.
            lstrsqlQuery.Append(" Union Select 0,0,0,ZoneId,WardId,0,ZoneName,WardName From TempLocation ")
            lstrsqlQuery.Append("Where WardId Not In (Select Distinct AreaCode From vw_FileSummeryReport Where 1=1 ")
            ' Reuses the same range on SubDivisionLayoutDate, so the subquery and the totals cover
            ' the same period.
            lstrsqlQuery.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "SubDivisionLayoutDate", " AND ", " BETWEEN "))

            ' The TempLocation part takes the zone condition only for a positive piZone. The
            ' first part takes it for any value except -1 and 0.
            If piZone > 0 Then
                lstrsqlQuery.Append(" AND ZoneId = ").Append(piZone).Append(")")
            Else
                lstrsqlQuery.Append(")")
            End If

            ' Applied after the subquery's parenthesis has closed, so this condition filters the
            ' TempLocation rows themselves.
            If piZone > 0 Then
                lstrsqlQuery.Append(" AND ZoneId = ").Append(piZone)
            End If
            ' Sorts the combined rows of both UNION parts.
            lstrsqlQuery.Append(" order by RL.LocationName, RL1.LocationName ")
            Return clsDataAccessFunctions.GetData(lstrsqlQuery.ToString, "", Nothing, "TCDataSource")
        Catch oExp As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetFileSummary", oExp.Message)
        Finally
            lstrsqlQuery = Nothing
        End Try
    End Function
#End Region


End Class
