#Region "Imports Directives"

Imports System
Imports System.Data
Imports RALNETEC.DataAccess.clsDataAccessFunctions

#End Region

''' <summary>
''' Report queries over building proposals. Each method builds one SQL text, runs it through
''' clsDataAccessFunctions.GetData against "TCDataSource" and returns the DataSet. Any exception is
''' written to the error log and the method returns Nothing, so callers must check for Nothing
''' before reading tables.
''' </summary>
Public Class clsCommonReports

    ''' <summary>
    ''' Selects which date column the report methods filter on. The methods below have branches for
    ''' ProposalDate, ApprovedOn and DocReceiveDate only, so PaymentDate adds no date condition and
    ''' leaves the range unfiltered.
    ''' </summary>
    Public Enum DateType
        ProposalDate = 1
        ApprovedOn = 2
        DocReceiveDate = 3
        PaymentDate = 4
    End Enum

    ''' <summary>
    ''' Builds the inward case listing in the SQL dialect reported by GetDataSourceType. It adds the
    ''' caller's extra condition, then one date range on the chosen column, then the ordering. All
    ''' three dialect branches follow the same steps and differ only in the query text.
    ''' </summary>
    Public Function InwardCaseReport(Optional ByVal pdtFromDate As Date = #12:00:00 AM#, Optional ByVal pdtToDate As Date = #12:00:00 AM#, Optional ByVal msFilterOn As DateType = DateType.ProposalDate, Optional ByVal msQueryString As String = "", Optional ByVal msOrderBy As String = "") As DataSet
        Dim lsSql As String
        Dim lds As DataSet = Nothing
        Try
            ' UCase makes the match case-insensitive. Any value other than SQL, ORACLE or DB2
            ' leaves lsSql unset. The ToString call below then throws, the catch logs it and the
            ' method returns Nothing.
            Dim lsDataSourceType As String = UCase(GetDataSourceType())
            Select Case lsDataSourceType
                Case "SQL"
                    ' SQL Server form, with the scalar functions qualified by dbo. A blank Fileno
                    ' is replaced by TEMPNO. ApprovalRemark holds BPS.Remark only when Msg.State
                    ' is 3 and is an empty string otherwise. PlotArea falls back to 0 when no
                    ' colony plot row matches. "Where 1=1" lets every later condition begin with "
                    ' And ".
                    lsSql = "Select BP.ProposalID,BP.Title,dbo.GetCaseType(BP.ProposalId) as CaseType,BP.RevisionNo," & _
                    "CASE BP.Fileno WHEN '' THEN TEMPNO ELSE BP.Fileno END AS Fileno, DBO.GetProposalStatus(BP.ProposalId) as ProposalStatus,dbo.GetApplicationType(BP.ProposalId) as ApplicationType, " & _
                    "Replace(P.Name,'$',' ') as ApplicantName, dbo.GetProposalEnteredDate(BP.DocId) as ProposalEnteredDate,dbo.GetTotalPendingDaysByMsgId(BP.DocId) as TotalPendingDays,dbo.ProposalPendingConsole(BP.DocId) as Layingwith , " & _
                    "dbo.GetProjectType(BP.ProposalId) as ProjectType,BP.ProposalDate as ProposalDate,  " & _
                    "BP.ApprovedOn,BP.ApprovedByID, BP.CreatedOfficeId,BP.DeveloperName,BP.DeveloperAddress,BP.OwnerName,BP.OwnerAddress,dbo.getPropertyAddress(BP.ProposalID) as PropertyAddress,BPS.DocStatus , Msg.MsgSubTypId, Msg.State, BPS.DocReceiveDate,BPS.DocSubStatus,Case Msg.State when  3 then BPs.Remark Else '' END as ApprovalRemark,  " & _
                    " Isnull(BC.PlotArea,0) as PlotArea, RL.LocationName as LocationName " & _
                    "From B_ProjectDetails BP " & _
                    "Inner join Message Msg ON Msg.MsgId=BP.DocId " & _
                    "Inner Join BP_Proposal_Status BPS on BPS.ProposalID = BP.ProposalId " & _
                   "Inner join Record$Location RL On RL.LocationID=BP.CreatedOfficeId " & _
                    "Left Outer Join B_Colony_plots BC On BC.ProposalId=BP.ProposalId " & _
                    "Left Outer Join B_Project_AnnexureA1 BA On BA.ProposalId=BP.ProposalId  " & _
                    "Left Outer Join Person P On P.PersonId=BP.ApplicantId  " & _
                    "Where 1=1 "
                    ' msQueryString is added as a raw SQL condition after " And ". The caller
                    ' therefore passes a bare boolean expression with no leading AND, written with
                    ' the aliases used here (BP, BPS, Msg, RL, BC, P).
                    If Not Trim(msQueryString) = "" Then
                        lsSql = lsSql & " And " & msQueryString
                    End If

                    If Len(Trim(pdtFromDate)) = 0 Then
                        pdtFromDate = New Date
                    End If
                    If Len(Trim(pdtToDate)) = 0 Then
                        pdtToDate = Now()
                    End If
                    ' An omitted end date arrives as the default Date value (midnight of the
                    ' earliest date), so it is replaced by the current time. An omitted start date
                    ' keeps the default value, so the range runs from the earliest date up to now.
                    If pdtToDate = New Date Then
                        pdtToDate = Now()
                    End If
                    ' Only one date condition is ever added. The column name is passed
                    ' unqualified, so it must resolve to a single column among the joined tables.
                    Select Case msFilterOn
                        Case DateType.ProposalDate
                            ' The helper receives the bounds, the column name, the joining keyword
                            ' " AND " and the operator " BETWEEN ", and its result is appended
                            ' straight after the earlier conditions.
                            lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ProposalDate", " AND ", " BETWEEN ")
                        Case DateType.DocReceiveDate
                            lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "DocReceiveDate", " AND ", " BETWEEN ")
                        Case DateType.ApprovedOn
                            lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovedOn", " AND ", " BETWEEN ")
                    End Select
                    ' msOrderBy is appended as is, so the caller must include the ORDER BY
                    ' keywords and a leading space, for example " Order by ApplicantName".
                    If Not Trim(msOrderBy) = "" Then
                        lsSql = lsSql & msOrderBy
                    Else
                        ' Fileno here refers to the select-list alias, so the TEMPNO fallback
                        ' takes part in the sort.
                        lsSql = lsSql & " Order by BP.ProposalID, Fileno "
                    End If

                ' Oracle form: function names lack the dbo prefix, NVL replaces Isnull, and the
                ' B_Project_AnnexureA1 join is not included. The filter, date and ordering steps
                ' match the SQL branch.
                Case "ORACLE"
                    lsSql = "Select BP.ProposalID,BP.Title,GetCaseType(BP.ProposalId) as CaseType,BP.RevisionNo," & _
                  "CASE BP.Fileno WHEN '' THEN TEMPNO ELSE BP.Fileno END AS Fileno, GetProposalStatus(BP.ProposalId) as ProposalStatus,GetApplicationType(BP.ProposalId) as ApplicationType, " & _
                  "Replace(P.Name,'$',' ') as ApplicantName, GetProposalEnteredDate(BP.DocId) as ProposalEnteredDate,GetTotalPendingDaysByMsgId(BP.DocId) as TotalPendingDays,ProposalPendingConsole(BP.DocId) as Layingwith , " & _
                  "GetProjectType(BP.ProposalId) as ProjectType,BP.ProposalDate as ProposalDate,  " & _
                  "BP.ApprovedOn,BP.ApprovedByID, BP.CreatedOfficeId,BP.DeveloperName,BP.DeveloperAddress,BP.OwnerName,BP.OwnerAddress,getPropertyAddress(BP.ProposalID) as PropertyAddress,BPS.DocStatus , Msg.MsgSubTypId, Msg.State, BPS.DocReceiveDate,BPS.DocSubStatus,Case Msg.State when  3 then BPs.Remark Else '' END as ApprovalRemark,  " & _
                  " NVL(BC.PlotArea,0) as PlotArea, RL.LocationName as LocationName " & _
                  "From B_ProjectDetails BP " & _
                  "Inner join Message Msg ON Msg.MsgId=BP.DocId " & _
                  "Inner Join BP_Proposal_Status BPS on BPS.ProposalID = BP.ProposalId " & _
                  "Inner join Record$Location RL On RL.LocationID=BP.CreatedOfficeId " & _
                  "Left Outer Join B_Colony_plots BC On BC.ProposalId=BP.ProposalId " & _
                   "Left Outer Join Person P On P.PersonId=BP.ApplicantId  " & _
                  "Where 1=1 "

                    If Not Trim(msQueryString) = "" Then
                        lsSql = lsSql & " And " & msQueryString
                    End If

                    If Len(Trim(pdtFromDate)) = 0 Then
                        pdtFromDate = New Date
                    End If
                    If Len(Trim(pdtToDate)) = 0 Then
                        pdtToDate = Now()
                    End If
                    If pdtToDate = New Date Then
                        pdtToDate = Now()
                    End If
                    Select Case msFilterOn
                        Case DateType.ProposalDate
                            lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ProposalDate", " AND ", " BETWEEN ")
                        Case DateType.DocReceiveDate
                            lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "DocReceiveDate", " AND ", " BETWEEN ")
                        Case DateType.ApprovedOn
                            lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovedOn", " AND ", " BETWEEN ")
                    End Select
                    If Not Trim(msOrderBy) = "" Then
                        lsSql = lsSql & msOrderBy
                    Else
                        lsSql = lsSql & " Order by BP.ProposalID, Fileno "
                    End If

                ' DB2 form: it uses the searched CASE WHEN BP.Fileno='' syntax for the file number
                ' fallback. Otherwise it matches the Oracle text, including the omitted annexure
                ' join.
                Case "DB2"
                    lsSql = "Select BP.ProposalID,BP.Title,GetCaseType(BP.ProposalId) as CaseType,BP.RevisionNo," & _
                   "CASE  WHEN BP.Fileno='' THEN TEMPNO ELSE BP.Fileno END AS Fileno, GetProposalStatus(BP.ProposalId) as ProposalStatus,GetApplicationType(BP.ProposalId) as ApplicationType, " & _
                   "Replace(P.Name,'$',' ') as ApplicantName, GetProposalEnteredDate(BP.DocId) as ProposalEnteredDate,GetTotalPendingDaysByMsgId(BP.DocId) as TotalPendingDays,ProposalPendingConsole(BP.DocId) as Layingwith , " & _
                   "GetProjectType(BP.ProposalId) as ProjectType,BP.ProposalDate as ProposalDate,  " & _
                   "BP.ApprovedOn,BP.ApprovedByID, BP.CreatedOfficeId,BP.DeveloperName,BP.DeveloperAddress,BP.OwnerName,BP.OwnerAddress,getPropertyAddress(BP.ProposalID) as PropertyAddress,BPS.DocStatus , Msg.MsgSubTypId, Msg.State, BPS.DocReceiveDate,BPS.DocSubStatus,Case Msg.State when  3 then BPs.Remark Else '' END as ApprovalRemark,  " & _
                   " Isnull(BC.PlotArea,0) as PlotArea, RL.LocationName as LocationName " & _
                   "From B_ProjectDetails BP " & _
                   "Inner join Message Msg ON Msg.MsgId=BP.DocId " & _
                   "Inner Join BP_Proposal_Status BPS on BPS.ProposalID = BP.ProposalId " & _
                   "Inner join Record$Location RL On RL.LocationID=BP.CreatedOfficeId " & _
                   "Left Outer Join B_Colony_plots BC On BC.ProposalId=BP.ProposalId " & _
                    "Left Outer Join Person P On P.PersonId=BP.ApplicantId  " & _
                   "Where 1=1 "

                    If Not Trim(msQueryString) = "" Then
                        lsSql = lsSql & " And " & msQueryString
                    End If

                    If Len(Trim(pdtFromDate)) = 0 Then
                        pdtFromDate = New Date
                    End If
                    If Len(Trim(pdtToDate)) = 0 Then
                        pdtToDate = Now()
                    End If
                    If pdtToDate = New Date Then
                        pdtToDate = Now()
                    End If
                    Select Case msFilterOn
                        Case DateType.ProposalDate
                            lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ProposalDate", " AND ", " BETWEEN ")
                        Case DateType.DocReceiveDate
                            lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "DocReceiveDate", " AND ", " BETWEEN ")
                        Case DateType.ApprovedOn
                            lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovedOn", " AND ", " BETWEEN ")
                    End Select
                    If Not Trim(msOrderBy) = "" Then
                        lsSql = lsSql & msOrderBy
                    Else
                        lsSql = lsSql & " Order by BP.ProposalID, Fileno "
                    End If

            End Select

            ' Every branch ends here. The query text is run once, and the result becomes the
            ' return value.
            lds = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lsSql.ToString(), "", Nothing, "TCDataSource")
        Catch ex As Exception
            ' The exception is swallowed after logging. lds stays Nothing when the failure occurs
            ' before or inside GetData.
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "Reports", "InwardCaseReport", ex.Message())
        Finally
            lsSql = Nothing
        End Try
        Return lds
    End Function
    ''' <summary>
    ''' Lists sanctioned plot areas per proposal, by default grouped visually by plot use. It has no
    ''' dialect switch, so the text is always SQL Server syntax. Otherwise it follows the same
    ''' filter, date and order steps as InwardCaseReport.
    ''' </summary>
    Public Function UseWisePlotAreaReport(Optional ByVal pdtFromDate As Date = #12:00:00 AM#, Optional ByVal pdtToDate As Date = #12:00:00 AM#, Optional ByVal msFilterOn As DateType = DateType.ProposalDate, Optional ByVal msQueryString As String = "", Optional ByVal msOrderBy As String = "") As DataSet
        Dim lsSql As String
        Dim lds As DataSet
        Try
            ' The condition SP.IsCheckBy=1 sits in WHERE, so proposals without a matching
            ' B_sanctionPlots row drop out, even though that join is written as left outer.
            ' Missing site fields show '-', missing plot areas show 0, and GetPlotUse receives 0
            ' when there is no plot id.
            lsSql = " Select BP.ProposalID,BP.FileNo,Replace(P.Name,'$','') as ApplicantName, dbo.GetCaseType(BP.ProposalId) as CaseType, DBO.GetPlotUse(Isnull(SP.PlotId,0)) as PlotUse ,  Isnull(SP.PlotSubUse,'') as PlotSubUse, IsNull(BS.Field3,'-') as ServeyNo,   IsNull(BS.Field6,'-') as CTSNo,IsNull(BS.Field2,'-') as PlotNo,  Isnull(SP.GrossPlotArea,0) as GrossPlotArea,ISnull(SP.NetPlotArea,0) as NetPlotArea , RL.LocationName as LocationName   From B_ProjectDetails BP   Inner join Message Msg ON Msg.MsgId=BP.DocId Left Outer Join BP_Proposal_Status BPS ON BPS.ProposalId=BP.ProposalId  Left Outer Join B_Colony_plots CP On CP.ProposalId=BP.ProposalId  Left Outer Join B_sanctionPlots SP ON SP.ProposalId=BP.ProposalId  Left Outer Join Person P On P.PersonId=BP.ApplicantId   left outer join B_SiteInformation BS on BS.ProposalID =BP.ProposalId  Inner join Record$Location RL On RL.LocationID=BP.CreatedOfficeId  Where 1=1 And SP.IsCheckBy=1  "
            If Not Trim(msQueryString) = "" Then
                lsSql = lsSql & " And " & msQueryString
            End If
            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = New Date
            End If
            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now()
            End If
            If pdtToDate = New Date Then
                pdtToDate = Now()
            End If
            ' ProposalDate comes from BP and DocReceiveDate from BPS. The ApprovedOn choice relies
            ' on the name resolving within this join set.
            Select Case msFilterOn
                Case DateType.ProposalDate
                    lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ProposalDate", " AND ", " BETWEEN ")
                Case DateType.DocReceiveDate
                    lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "DocReceiveDate", " AND ", " BETWEEN ")
                Case DateType.ApprovedOn
                    lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovedOn", " AND ", " BETWEEN ")
            End Select
            If Not Trim(msOrderBy) = "" Then
                lsSql = lsSql & msOrderBy
            Else
                ' Sorts descending on the PlotUse alias, so rows with the same use appear
                ' together.
                lsSql = lsSql & " Order by plotuse DESC "
            End If
            lds = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lsSql.ToString(), "", Nothing, "TCDataSource")
        Catch ex As Exception
            ' Logs and returns Nothing, as in the other report methods.
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "Reports", "InwardCaseReport", ex.Message())
        Finally
            lsSql = Nothing
        End Try
        Return lds
    End Function

    ''' <summary>
    ''' A reduced SQL Server-only variant of InwardCaseReport. It omits the application type,
    ''' pending days, current holder, approver and approval remark columns. It applies the same
    ''' filter, date range and ordering rules.
    ''' </summary>
    Public Function InwardCaseReportPELMEZA(Optional ByVal pdtFromDate As Date = #12:00:00 AM#, Optional ByVal pdtToDate As Date = #12:00:00 AM#, Optional ByVal msFilterOn As DateType = DateType.ProposalDate, Optional ByVal msQueryString As String = "", Optional ByVal msOrderBy As String = "") As DataSet
        Dim lsSql As String
        Dim lds As DataSet
        Try
            ' Unlike InwardCaseReport, '$' in the applicant name is removed rather than turned
            ' into a space. Fileno still falls back to TEMPNO when blank.
            lsSql = "select BP.ProposalID,BP.Title,dbo.GetCaseType(BP.ProposalId) as CaseType,BP.RevisionNo," & _
        "CASE BP.Fileno WHEN '' THEN TEMPNO ELSE BP.Fileno END AS Fileno, DBO.GetProposalStatus(BP.ProposalId) as ProposalStatus," & _
        "Replace(P.Name,'$','') as ApplicantName,  dbo.GetProjectType(BP.ProposalId) as ProjectType,BP.ProposalDate as ProposalDate,  " & _
        "BP.ApprovedOn, BP.CreatedOfficeId,BP.DeveloperName,BP.DeveloperAddress,BP.OwnerName,BP.OwnerAddress,dbo.getPropertyAddress(BP.ProposalID) as PropertyAddress,BPS.DocStatus , Msg.MsgSubTypId, Msg.State, BPS.DocReceiveDate,BPS.DocSubStatus," & _
        " Isnull(BC.PlotArea,0) as PlotArea, RL.LocationName as LocationName " & _
        "From B_ProjectDetails BP " & _
        "Inner join Message Msg ON Msg.MsgId=BP.DocId " & _
        "Inner Join BP_Proposal_Status BPS on BPS.ProposalID = BP.ProposalId " & _
        "Inner join Record$Location RL On RL.LocationID=BP.CreatedOfficeId " & _
        "Left Outer Join B_Colony_plots BC On BC.ProposalId=BP.ProposalId " & _
        "Left Outer Join Person P On P.PersonId=BP.ApplicantId  " & _
        "Where 1=1 "

            If Not Trim(msQueryString) = "" Then
                lsSql = lsSql & " And " & msQueryString
            End If

            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = New Date
            End If
            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now()
            End If
            If pdtToDate = New Date Then
                pdtToDate = Now()
            End If
            Select Case msFilterOn
                Case DateType.ProposalDate
                    lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ProposalDate", " AND ", " BETWEEN ")
                Case DateType.DocReceiveDate
                    lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "DocReceiveDate", " AND ", " BETWEEN ")
                Case DateType.ApprovedOn
                    lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovedOn", " AND ", " BETWEEN ")
            End Select
            If Not Trim(msOrderBy) = "" Then
                lsSql = lsSql & msOrderBy
            Else
                ' Same default order as InwardCaseReport, using the Fileno alias.
                lsSql = lsSql & " Order by BP.ProposalID, Fileno "
            End If
            lds = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lsSql.ToString(), "", Nothing, "TCDataSource")
        Catch ex As Exception
            ' Failures are logged under this method's own name, and Nothing is returned.
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "Reports", "InwardCaseReportPELMEZA", ex.Message())
        Finally
            lsSql = Nothing
        End Try
        Return lds
    End Function

    'Proposal Summary

    Public Function Pro_ProposalSummary(ByVal iLocationID As Integer, Optional ByVal pdtFromDate As Date = #12:00:00 AM#, Optional ByVal pdtToDate As Date = #12:00:00 AM#, Optional ByVal isDateApplicable As Boolean = True, Optional ByVal psProposalType As Integer = -1, Optional ByVal piCaseTrack As String = "", Optional ByVal psProposalTypeNew As String = "") As DataSet

        Dim lsSql As String
        Dim lblnTranStarted As Boolean = False
        Dim lds As DataSet
        Try
            ' Builds an EXEC of the stored procedure Pro_ProposalSummary, with three to five
            ' positional arguments chosen by the nested branches. Single quotes in piCaseTrack are
            ' doubled first so it can sit inside a quoted literal; for example, A'B becomes
            ' 'A''B'.
            piCaseTrack = Replace(piCaseTrack, "'", "''")
            ' When dates apply, pdtFromDate and pdtToDate are converted to text implicitly and
            ' quoted. Their format therefore follows the current culture settings, and the
            ' procedure must be able to parse it.
            If isDateApplicable = True Then
                ' A value of -1 means no integer proposal type was given. The string
                ' psProposalTypeNew is consulted only in that case.
                If Not psProposalType = -1 Then
                    If Not Trim(piCaseTrack) = "" Then
                        ' A trimmed non-empty case track produces five arguments. Without it, the
                        ' call stops after the integer type.
                        lsSql = " EXEC DBO.Pro_ProposalSummary " & iLocationID & ",'" & pdtFromDate & "','" & pdtToDate & "', " & psProposalType & ",'" & piCaseTrack & "'"
                    Else
                        lsSql = " EXEC DBO.Pro_ProposalSummary " & iLocationID & ",'" & pdtFromDate & "','" & pdtToDate & "', " & psProposalType
                    End If
                Else
                    If Not Trim(piCaseTrack) = "" Then
                        If Not Trim(psProposalTypeNew) = "" Then
                            lsSql = " EXEC DBO.Pro_ProposalSummary " & iLocationID & ",'" & pdtFromDate & "','" & pdtToDate & "'," & psProposalTypeNew & ",'" & piCaseTrack & "'"
                        Else
                            ' This branch still sends -1 as the fourth argument. For example,
                            ' location 5, type -1, case track A'B and empty psProposalTypeNew give
                            ' EXEC DBO.Pro_ProposalSummary 5,'from','to', -1,'A''B'.
                            lsSql = " EXEC DBO.Pro_ProposalSummary " & iLocationID & ",'" & pdtFromDate & "','" & pdtToDate & "', " & psProposalType & ",'" & piCaseTrack & "'"
                        End If
                    Else
                        If Not Trim(psProposalTypeNew) = "" Then
                            ' psProposalTypeNew is inserted without quotes, so it must already be
                            ' valid SQL for that argument, such as a number or a quoted literal.
                            lsSql = " EXEC DBO.Pro_ProposalSummary " & iLocationID & ",'" & pdtFromDate & "','" & pdtToDate & "'," & psProposalTypeNew & ""
                        Else
                            ' With neither type nor case track, only the location and the two
                            ' dates are passed, and the procedure's own defaults apply to the
                            ' rest.
                            lsSql = " EXEC DBO.Pro_ProposalSummary " & iLocationID & ",'" & pdtFromDate & "','" & pdtToDate & "'"
                        End If

                    End If

                End If
            Else

                ' When dates do not apply, the caller's dates are ignored. A fixed early lower
                ' bound and the current time are sent instead.
                If Not psProposalType = -1 Then
                    If Not Trim(piCaseTrack) = "" Then
                        ' Both branches of this test build the same text, so an empty case track
                        ' is sent as '' rather than being left out.
                        lsSql = " EXEC DBO.Pro_ProposalSummary " & iLocationID & ",'1900-01-01 00:00:00.000','" & Now() & "', " & psProposalType & ",'" & piCaseTrack & "'"
                    Else
                        lsSql = " EXEC DBO.Pro_ProposalSummary " & iLocationID & ",'1900-01-01 00:00:00.000','" & Now() & "', " & psProposalType & ",'" & piCaseTrack & "'"
                    End If
                Else

                    If Not Trim(piCaseTrack) = "" Then
                        If Not Trim(psProposalTypeNew) = "" Then
                            lsSql = " EXEC DBO.Pro_ProposalSummary " & iLocationID & ",'1900-01-01 00:00:00.000','" & Now() & "'," & psProposalTypeNew & ",'" & piCaseTrack & "'"
                        Else
                            lsSql = " EXEC DBO.Pro_ProposalSummary " & iLocationID & ",'1900-01-01 00:00:00.000','" & Now() & "', " & psProposalType & ",'" & piCaseTrack & "'"
                        End If
                    Else

                        If Not Trim(psProposalTypeNew) = "" Then
                            lsSql = " EXEC DBO.Pro_ProposalSummary " & iLocationID & ",'1900-01-01 00:00:00.000','" & Now() & "'," & psProposalTypeNew & ""
                        Else
                            lsSql = " EXEC DBO.Pro_ProposalSummary " & iLocationID & ",'1900-01-01 00:00:00.000','" & Now() & "'"
                        End If


                    End If

                End If
            End If


            ' Runs the EXEC text. A failure leaves lds as Nothing.
            lds = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lsSql.ToString(), "", Nothing, "TCDataSource")
        Catch ex As Exception
            ' Logs the exception and returns Nothing to the caller.
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today(), "calleDor", "clsCommonReports", "Pro_ProposalSummary", ex.Message())
        End Try
        Return lds
    End Function

    ''' <summary>
    ''' Builds an EXEC of Pro_AreaWisePendency with the same location, date and type branching as
    ''' Pro_ProposalSummary, but without the string type alternative.
    ''' </summary>
    Public Function Pro_AreaWisePendency(ByVal iLocationID As Integer, Optional ByVal pdtFromDate As Date = #12:00:00 AM#, Optional ByVal pdtToDate As Date = #12:00:00 AM#, Optional ByVal isDateApplicable As Boolean = True, Optional ByVal psProposalType As Integer = -1, Optional ByVal piCaseTrack As String = "") As DataSet

        Dim lsSql As String
        Dim lblnTranStarted As Boolean = False
        Dim lds As DataSet
        Try
            ' Quotes in the case track are doubled before it is placed inside a quoted literal.
            piCaseTrack = Replace(piCaseTrack, "'", "''")
            If isDateApplicable = True Then
                If Not psProposalType = -1 Then
                    If Not Trim(piCaseTrack) = "" Then
                        lsSql = " EXEC DBO.Pro_AreaWisePendency " & iLocationID & ",'" & pdtFromDate & "','" & pdtToDate & "', " & psProposalType & ",'" & piCaseTrack & "'"
                    Else
                        lsSql = " EXEC DBO.Pro_AreaWisePendency " & iLocationID & ",'" & pdtFromDate & "','" & pdtToDate & "', " & psProposalType
                    End If
                Else
                    If Not Trim(piCaseTrack) = "" Then
                        ' Reached only when psProposalType is -1, so -1 is passed explicitly as
                        ' the fourth argument to reach the fifth case-track argument.
                        lsSql = " EXEC DBO.Pro_AreaWisePendency " & iLocationID & ",'" & pdtFromDate & "','" & pdtToDate & "', " & psProposalType & ",'" & piCaseTrack & "'"
                    Else
                        lsSql = " EXEC DBO.Pro_AreaWisePendency " & iLocationID & ",'" & pdtFromDate & "','" & pdtToDate & "'"
                    End If
                End If
            Else
                ' With dates not applicable, the range becomes a fixed early lower bound up to the
                ' current time, and the caller's dates are ignored.
                If Not psProposalType = -1 Then
                    If Not Trim(piCaseTrack) = "" Then
                        lsSql = " EXEC DBO.Pro_AreaWisePendency " & iLocationID & ",'1900-01-01 00:00:00.000','" & Now() & "', " & psProposalType & ",'" & piCaseTrack & "'"
                    Else
                        lsSql = " EXEC DBO.Pro_AreaWisePendency " & iLocationID & ",'1900-01-01 00:00:00.000','" & Now() & "', " & psProposalType
                    End If
                Else
                    If Not Trim(piCaseTrack) = "" Then
                        lsSql = " EXEC DBO.Pro_AreaWisePendency " & iLocationID & ",'1900-01-01 00:00:00.000','" & Now() & "', " & psProposalType & ",'" & piCaseTrack & "'"
                    Else
                        ' With no type and no case track, three arguments are passed.
                        lsSql = " EXEC DBO.Pro_AreaWisePendency " & iLocationID & ",'1900-01-01 00:00:00.000','" & Now() & "' "
                    End If
                End If
            End If

            ' Runs the EXEC text. A failure leaves lds as Nothing.
            lds = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lsSql.ToString(), "", Nothing, "TCDataSource")
        Catch ex As Exception
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today(), "calleDor", "clsCommonReports", "Pro_AreaWisePendency", ex.Message())
        End Try
        Return lds
    End Function

    ''' <summary>
    ''' Runs the stored procedure PendencyAbstract_Pro with a duration in days, a location type and
    ''' a location id string, and returns its result set. Any failure is logged, and Nothing is
    ''' returned.
    ''' </summary>
    Public Function PendencyAbstract_Pro(ByVal iDurationDays As Integer, ByVal iLocationType As Integer, ByVal iLocationIDs As String) As DataSet
        Dim lsSql As String
        Dim lds As DataSet
        Try
            ' The two integers are inserted as numbers. iLocationIDs is trimmed, has its quotes
            ' doubled and is sent as one quoted string, so " 3,7 " arrives as '3,7'.
            lsSql = " EXEC DBO.PendencyAbstract_Pro " & iDurationDays & "," & iLocationType & ",'" & Replace(Trim(iLocationIDs), "'", "''") & "'"
            lds = RALNETEC.DataAccess.clsDataAccessFunctions.GetData(lsSql.ToString(), "", Nothing, "TCDataSource")
        Catch ex As Exception
            ' Logs under this method's name. lds is Nothing after a failure.
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today(), "calleDor", "clsCommonReports", "PendencyAbstract_Pro", ex.Message())
        End Try
        Return lds
    End Function

End Class
