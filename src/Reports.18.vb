#Region "   Namespace Import"

Imports System.Text
Imports System.Math

Imports RALNETEC.DataAccess
Imports RALNETEC.DataAccess.ProjectCommon
Imports RALNETEC.DataAccess.DBUtility

Imports System.Data
Imports System.Data.OleDb
Imports System.DateTime
Imports Microsoft.VisualBasic
Imports System.Data.OracleClient

Imports RALNETEC.BPAMS.Common.CommonFunctions
Imports RALNETEC.BPAMS.Common.ServiceExecutor
Imports RALNETEC.BPAMS.Common.PersonalDetails

#End Region


Partial Public Class Reports

#Region "Zone Wise Pendency Report"

    ''' <summary>
    ''' Builds a T-SQL aggregate query as text, runs it and returns a DataSet of summed pendency
    ''' counters. RptTpye picks the shape: "0" sums vwZonewisePend per zone and case subtype, and
    ''' "1" sums vwArcWisePend per architect with a column set chosen by psORGShortName. The
    ''' optional filters are then appended in a fixed order as AND clauses, followed by the optional
    ''' ageing condition, the caller's raw MsQuery fragment and finally the GROUP BY, which must
    ''' stay last. Any failure, including a non-numeric id passed to CLng, is logged and the
    ''' function returns Nothing.
    ''' </summary>
    Public Function GetZoneWisePendency(Optional ByVal psCaseType As String = "ALL", Optional ByVal psProposalType As String = "ALL", _
                                        Optional ByVal psSanctioned As String = "ALL", Optional ByVal psZone As String = "ALL", _
                                        Optional ByVal psWard As String = "ALL", _
                                        Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#, _
                                        Optional ByVal RptTpye As String = "0", Optional ByVal SancTpyeInOut As String = "1", _
                                        Optional ByVal psNorReSub As String = "0", Optional ByVal psOffType As String = "0", _
                                        Optional ByVal psORGShortName As String = "IMC", Optional ByVal MsQuery As String = "") As DataSet

        'SancTpyeInOut= Inside or Outside A/c Sanction Days.
        'psNorReSub=Normal, Resubmitted, All

        Dim lstrSQL As New StringBuilder
        ' Allowed sanction days for the chosen CaseSubType; it is set only for subtypes 0, 1 and
        ' 2, so any other numeric subtype leaves it at 0 and the ageing window then consists of
        ' holidays alone, while with "ALL" it is never read.
        Dim lintSancDays As Integer

        ' Both building the SQL and executing it sit inside this Try, so a failure at any step
        ' ends in a logged error and a Nothing result rather than an exception reaching the
        ' caller.
        Try
            '-------------For Zone Wise Pending Report 
            If RptTpye = "0" Then
                ' The zone report gives one row per zone and case subtype. The trailing "where
                ' 1=1" lets every later filter be appended the same way with a leading And. Unlike
                ' the architect report it has no TotFor24Hrs, TotFor30Days, TotFor60Days or
                ' TotForNotKn columns, and it adds AllVerBI.
                lstrSQL.Append(" select ZoneId,ZoneName,CaseSubType, ") _
                    .Append(" sum(TotRecFiles) as TotRecFiles, ") _
                    .Append(" sum(TotScrDoneDCR) as TotScrDoneDCR, ") _
                    .Append(" sum(TotScrDnForDCR) as TotScrDnForDCR, ") _
                    .Append(" sum(TotForDCR) as TotForDCR, ") _
                    .Append(" sum(TotScrCantDnDCR) as TotScrCantDnDCR, ") _
                    .Append(" sum(TotDrNotAttDCR) as TotDrNotAttDCR, ") _
                    .Append(" sum(TotFailInRules) as TotFailInRules, ") _
                    .Append(" sum(TotForSW) as TotForSW, ") _
                    .Append(" sum(TotDocRecSW) as TotDocRecSW, ") _
                    .Append(" sum(TotDocNotRecSW) as TotDocNotRecSW, ") _
                    .Append(" sum(TotForBC) as TotForBC, ") _
                    .Append(" sum(TotForBI) as TotForBI, ") _
                    .Append(" sum(DocumentVerifiedPendingBI) as DocumentVerifiedPendingBI," & vbTab) _
                    .Append(" sum(SiteVisitPendingBI) as SiteVisitPendingBI, ") _
                    .Append(" sum(DrawingVerifiedPendingBI) as DrawingVerifiedPendingBI, ") _
                    .Append(" sum(AllVerBI) as AllVerBI, ") _
                    .Append(" sum(TotForBO) as TotForBO, ") _
                    .Append(" sum(TotForCE) as TotForCE, ") _
                    .Append(" sum(TotForCMT) as TotForCMT, ") _
                    .Append(" sum(TotalApproved) as TotalApproved, ") _
                    .Append(" sum(Totalrejected) as Totalrejected  ") _
                    .Append(" from vwZonewisePend where 1=1 ")
            ElseIf RptTpye = "1" Then
                ' UCase makes the match case-insensitive, so "gmc" selects the GMC branch; the
                ' branch decides which counter columns the architect report returns, and callers
                ' that bind columns by name depend on that set.
                Select Case UCase(psORGShortName)
                    Case "IMC"
                        ' The IMC column list is the same as the Case Else list further down.
                        lstrSQL.Append(" select ArchitectID,ArchitectTypeName,ArchitectType, ") _
                            .Append(" sum(TotRecFiles) as TotRecFiles, ") _
                            .Append(" sum(TotFor24Hrs) as TotFor24Hrs, ") _
                            .Append(" sum(TotFor30Days) as TotFor30Days, ") _
                            .Append(" sum(TotFor60Days)as TotFor60Days, ") _
                            .Append(" sum(TotForNotKn) as TotForNotKn, ") _
                            .Append(" sum(TotScrDoneDCR) as TotScrDoneDCR, ") _
                            .Append(" sum(TotScrDnForDCR) as TotScrDnForDCR, ") _
                            .Append(" sum(TotForDCR) as TotForDCR, ") _
                            .Append(" sum(TotScrCantDnDCR) as TotScrCantDnDCR, ") _
                            .Append(" sum(TotDrNotAttDCR) as TotDrNotAttDCR, ") _
                            .Append(" sum(TotFailInRules) as TotFailInRules, ") _
                            .Append(" sum(TotForSW) as TotForSW, ") _
                            .Append(" sum(TotDocRecSW) as TotDocRecSW, ") _
                            .Append(" sum(TotDocNotRecSW) as TotDocNotRecSW, ") _
                            .Append(" sum(TotForBC) as TotForBC, ") _
                            .Append(" sum(TotForBI) as TotForBI, ") _
                            .Append(" sum(DocumentVerifiedPendingBI) as DocumentVerifiedPendingBI," & vbTab) _
                            .Append(" sum(SiteVisitPendingBI) as SiteVisitPendingBI, ") _
                            .Append(" sum(DrawingVerifiedPendingBI) as DrawingVerifiedPendingBI, ") _
                            .Append(" sum(TotForBO) as TotForBO, ") _
                            .Append(" sum(TotForCE) as TotForCE, ") _
                            .Append(" sum(TotForCMT) as TotForCMT, ") _
                            .Append(" sum(TotalApproved) as TotalApproved, ") _
                            .Append(" sum(Totalrejected) as Totalrejected  ") _
                            .Append(" from vwArcWisePend where 1=1 ")
                    ' GMC swaps the SW counters for DM ones, swaps TotForCE and TotForCMT for
                    ' TotForEE, TotForADCOMM and TotForCOMM, and adds DwgVerified.
                    Case "GMC"
                        lstrSQL.Append(" select ArchitectID,ArchitectTypeName,ArchitectType, ") _
                            .Append(" sum(TotRecFiles) as TotRecFiles, ") _
                            .Append(" sum(TotFor24Hrs) as TotFor24Hrs, ") _
                            .Append(" sum(TotFor30Days) as TotFor30Days, ") _
                            .Append(" sum(TotFor60Days)as TotFor60Days, ") _
                            .Append(" sum(TotForNotKn) as TotForNotKn, ") _
                            .Append(" sum(TotScrDoneDCR) as TotScrDoneDCR, ") _
                            .Append(" sum(TotScrDnForDCR) as TotScrDnForDCR, ") _
                            .Append(" sum(TotForDCR) as TotForDCR, ") _
                            .Append(" sum(TotScrCantDnDCR) as TotScrCantDnDCR, ") _
                            .Append(" sum(TotDrNotAttDCR) as TotDrNotAttDCR, ") _
                            .Append(" sum(TotFailInRules) as TotFailInRules, ") _
                            .Append(" sum(TotForDM) as TotForDM, ") _
                            .Append(" sum(TotDocRecDM) as TotDocRecDM, ") _
                            .Append(" sum(TotDocNotRecDM) as TotDocNotRecDM, ") _
                            .Append(" sum(TotForBC) as TotForBC, ") _
                            .Append(" sum(TotForBI) as TotForBI, ") _
                            .Append(" sum(DocumentVerifiedPendingBI) as DocumentVerifiedPendingBI," & vbTab) _
                            .Append(" sum(SiteVisitPendingBI) as SiteVisitPendingBI, ") _
                            .Append(" sum(DrawingVerifiedPendingBI) as DrawingVerifiedPendingBI, ") _
                            .Append(" sum(DwgVerified) as DwgVerified, ") _
                            .Append(" sum(TotForBO) as TotForBO, ") _
                            .Append(" sum(TotForEE) as TotForEE, ") _
                            .Append(" sum(TotForADCOMM) as TotForADCOMM, ") _
                            .Append(" sum(TotForCOMM) as TotForCOMM, ") _
                            .Append(" sum(TotalApproved) as TotalApproved, ") _
                            .Append(" sum(Totalrejected) as Totalrejected  ") _
                            .Append(" from vwArcWisePend where 1=1 ")
                    ' UMC drops TotFor24Hrs, keeps the SW counters and TotForCE, and has
                    ' TotForADCOMM and TotForCOMM in place of TotForCMT.
                    Case "UMC"
                        lstrSQL.Append(" select ArchitectID,ArchitectTypeName,ArchitectType, ") _
                            .Append(" sum(TotRecFiles) as TotRecFiles, ") _
                            .Append(" sum(TotFor30Days) as TotFor30Days, ") _
                            .Append(" sum(TotFor60Days)as TotFor60Days, ") _
                            .Append(" sum(TotForNotKn) as TotForNotKn, ") _
                            .Append(" sum(TotScrDoneDCR) as TotScrDoneDCR, ") _
                            .Append(" sum(TotScrDnForDCR) as TotScrDnForDCR, ") _
                            .Append(" sum(TotForDCR) as TotForDCR, ") _
                            .Append(" sum(TotScrCantDnDCR) as TotScrCantDnDCR, ") _
                            .Append(" sum(TotDrNotAttDCR) as TotDrNotAttDCR, ") _
                            .Append(" sum(TotFailInRules) as TotFailInRules, ") _
                            .Append(" sum(TotForSW) as TotForSW, ") _
                            .Append(" sum(TotDocRecSW) as TotDocRecSW, ") _
                            .Append(" sum(TotDocNotRecSW) as TotDocNotRecSW, ") _
                            .Append(" sum(TotForBC) as TotForBC, ") _
                            .Append(" sum(TotForBI) as TotForBI, ") _
                            .Append(" sum(DocumentVerifiedPendingBI) as DocumentVerifiedPendingBI," & vbTab) _
                            .Append(" sum(SiteVisitPendingBI) as SiteVisitPendingBI, ") _
                            .Append(" sum(DrawingVerifiedPendingBI) as DrawingVerifiedPendingBI, ") _
                            .Append(" sum(TotForBO) as TotForBO, ") _
                            .Append(" sum(TotForCE) as TotForCE, ") _
                            .Append(" sum(TotForADCOMM) as TotForADCOMM, ") _
                            .Append(" sum(TotForCOMM) as TotForCOMM, ") _
                            .Append(" sum(TotalApproved) as TotalApproved, ") _
                            .Append(" sum(Totalrejected) as Totalrejected  ") _
                            .Append(" from vwArcWisePend where 1=1 ")
                    ' Any other organisation name falls back to the same columns as IMC.
                    Case Else
                        lstrSQL.Append(" select ArchitectID,ArchitectTypeName,ArchitectType, ") _
                            .Append(" sum(TotRecFiles) as TotRecFiles, ") _
                            .Append(" sum(TotFor24Hrs) as TotFor24Hrs, ") _
                            .Append(" sum(TotFor30Days) as TotFor30Days, ") _
                            .Append(" sum(TotFor60Days)as TotFor60Days, ") _
                            .Append(" sum(TotForNotKn) as TotForNotKn, ") _
                            .Append(" sum(TotScrDoneDCR) as TotScrDoneDCR, ") _
                            .Append(" sum(TotScrDnForDCR) as TotScrDnForDCR, ") _
                            .Append(" sum(TotForDCR) as TotForDCR, ") _
                            .Append(" sum(TotScrCantDnDCR) as TotScrCantDnDCR, ") _
                            .Append(" sum(TotDrNotAttDCR) as TotDrNotAttDCR, ") _
                            .Append(" sum(TotFailInRules) as TotFailInRules, ") _
                            .Append(" sum(TotForSW) as TotForSW, ") _
                            .Append(" sum(TotDocRecSW) as TotDocRecSW, ") _
                            .Append(" sum(TotDocNotRecSW) as TotDocNotRecSW, ") _
                            .Append(" sum(TotForBC) as TotForBC, ") _
                            .Append(" sum(TotForBI) as TotForBI, ") _
                            .Append(" sum(DocumentVerifiedPendingBI) as DocumentVerifiedPendingBI," & vbTab) _
                            .Append(" sum(SiteVisitPendingBI) as SiteVisitPendingBI, ") _
                            .Append(" sum(DrawingVerifiedPendingBI) as DrawingVerifiedPendingBI, ") _
                            .Append(" sum(TotForBO) as TotForBO, ") _
                            .Append(" sum(TotForCE) as TotForCE, ") _
                            .Append(" sum(TotForCMT) as TotForCMT, ") _
                            .Append(" sum(TotalApproved) as TotalApproved, ") _
                            .Append(" sum(Totalrejected) as Totalrejected  ") _
                            .Append(" from vwArcWisePend where 1=1 ")
                End Select
            End If
            ' Ids go into the SQL as numbers through CLng, so only numeric text reaches the query;
            ' a value such as "abc" throws, is caught below, and the method returns Nothing. "ALL"
            ' skips the filter.
            If psCaseType <> "ALL" Then lstrSQL.Append(" And CaseType=").Append(CLng(psCaseType))
            If psProposalType <> "ALL" Then lstrSQL.Append(" And ProposalType=").Append(CLng(psProposalType))
            ' Besides filtering on CaseSubType, this choice also sets the sanction-day limit that
            ' the ageing clause further down uses.
            If psSanctioned <> "ALL" Then
                lstrSQL.Append(" And CaseSubType=").Append(CLng(psSanctioned))
                ' psSanctioned is a String tested against Integer cases, so the match relies on
                ' implicit numeric conversion: "1" matches Case 1 and gives 30 days.
                Select Case psSanctioned
                    Case 0 'For LOP
                        lintSancDays = 3
                    Case 1 'For DEMO
                        lintSancDays = 30
                    Case 2 'For Sanctioned
                        lintSancDays = 60
                End Select
            End If
            ' Zone and ward filters follow the same CLng rule, so non-numeric text fails the whole
            ' call.
            If psZone <> "ALL" Then lstrSQL.Append(" And ZoneId=").Append(CLng(psZone))
            If psWard <> "ALL" Then lstrSQL.Append(" And WardId=").Append(CLng(psWard))
            ' psOffType "1" accepts status 1 or 50 on both ProposalStatus and state, and "2"
            ' accepts only 1; any other value, including the default "0", adds no status filter.
            If psOffType = "1" Then
                lstrSQL.Append(" And ProposalStatus in (1,50) AND state in (1,50)")
            ElseIf psOffType = "2" Then
                lstrSQL.Append(" And ProposalStatus= 1 AND state = 1")
            End If
            ' The default end date acts as a "no end date" sentinel and is replaced by Now, so the
            ' InwardDate range runs up to the present moment.
            If pdtToDate = #1/1/1900# Then pdtToDate = Now
            ' The InwardDate range clause comes from clsEnums.GetDateRangeFilteration, which is
            ' given the connector " AND " and the operator " BETWEEN ", and its text is appended
            ' as is.
            lstrSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))
            ' The ageing test applies only when a specific subtype is chosen. Inside mode keeps
            ' rows whose StartDate lies within the sanction days plus the count of Record$Holiday
            ' dates between StartDate and today, and abs makes the sign of datediff irrelevant.
            ' Example: subtype 1 gives 30; with 4 holidays since StartDate, a row started 33 days
            ' ago passes (33 <= 34) and one started 35 days ago does not.
            If SancTpyeInOut = "1" Then
                If psSanctioned <> "ALL" Then
                    lstrSQL.Append(" And abs(datediff(day,getdate(),StartDate)) <= (").Append(lintSancDays) _
                            .Append("+ (select count(*) from Record$Holiday where HolidayDate between StartDate and GetDate())") _
                            .Append(")")
                End If
            ElseIf SancTpyeInOut = "2" Then
                ' Outside mode uses > where inside mode uses <=, so for the same inputs modes "1"
                ' and "2" split the rows between them; the 35-day row from the example above lands
                ' here.
                If psSanctioned <> "ALL" Then
                    ' psNorReSub "1" adds ReservationId <= 0 and "2" adds ReservationId > 0, while
                    ' any other value leaves ReservationId unfiltered; the ageing clause is
                    ' identical in all three branches.
                    If psNorReSub = "1" Then
                        lstrSQL.Append(" And abs(datediff(day,getdate(),StartDate)) > (").Append(lintSancDays) _
                        .Append("+ (select count(*) from Record$Holiday where HolidayDate between StartDate and GetDate())") _
                        .Append(")")
                        lstrSQL.Append(" AND (ReservationId <= 0) ")
                    ElseIf psNorReSub = "2" Then
                        lstrSQL.Append(" And abs(datediff(day,getdate(),StartDate)) > (").Append(lintSancDays) _
                        .Append("+ (select count(*) from Record$Holiday where HolidayDate between StartDate and GetDate())") _
                        .Append(")")
                        lstrSQL.Append(" AND (ReservationId > 0) ")
                    Else
                        lstrSQL.Append(" And abs(datediff(day,getdate(),StartDate)) > (").Append(lintSancDays) _
                        .Append("+ (select count(*) from Record$Holiday where HolidayDate between StartDate and GetDate())") _
                        .Append(")")
                    End If
                End If
            End If

            ' MsQuery is appended verbatim as one more AND condition, so it must be a complete SQL
            ' predicate over columns of the chosen view; blank or whitespace-only text adds
            ' nothing. It has to come before the GROUP BY appended below.
            If Not Trim(MsQuery) = "" Then lstrSQL.Append(" And ").Append(MsQuery)
            ' GROUP BY must be appended last because every filter above belongs to the WHERE
            ' clause. The zone grouping also includes ZoneShName, which is not selected, so two
            ' rows can share ZoneId, ZoneName and CaseSubType if their short names differ; zone
            ' rows carry no ORDER BY.
            If RptTpye = "0" Then
                lstrSQL.Append(" group by CaseSubType,ZoneShName,ZoneId,ZoneName ")
            ElseIf RptTpye = "1" Then

                ' Architect rows are ordered by ArchitectType and then by ArchitectTypeName.
                lstrSQL.Append(" group by ArchitectID,ArchitectTypeName,ArchitectType order by ArchitectType,ArchitectTypeName")
            End If
            ' The finished text runs through clsDataAccessFunctions.GetData against "TCDataSource"
            ' with no parameters, and assigning to the function name sets the return value.
            GetZoneWisePendency = clsDataAccessFunctions.GetData(lstrSQL.ToString, "", Nothing, "TCDataSource")
        Catch objException As Exception
            ' Only the exception message is logged, under the labels given here. Execution then
            ' leaves the function with the return value unassigned, so the caller receives Nothing
            ' and must check for it.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetListofProposals", objException.Message)
        End Try


    End Function

#End Region

End Class
