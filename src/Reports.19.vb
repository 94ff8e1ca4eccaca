Imports System.Text
Imports RALNETEC.DataAccess
Imports System.Data.SqlClient
Partial Public Class Reports

    ''' <summary>
    ''' Builds and runs one grouped SQL query over VWSummAuthority. It returns sums per zone and per
    ''' CaseSubType, and psOrgShortName decides which columns are summed. Each argument left at its
    ''' "ALL" (or "0") default adds no filter. Filters are appended in a fixed order after the WHERE
    ''' head and before the GROUP BY/ORDER BY tail, so any new filter must go in before that tail.
    ''' On any exception the message is logged and Nothing is returned instead of a DataSet.
    ''' </summary>
    Public Function GetSummAuthority( _
        Optional ByVal psCaseType As String = "ALL", _
        Optional ByVal psProposalType As String = "ALL", _
        Optional ByVal psSanctioned As String = "ALL", _
        Optional ByVal psZone As String = "ALL", _
        Optional ByVal psWard As String = "ALL", _
        Optional ByVal pdtFromDate As Date = #1/1/2005#, _
        Optional ByVal pdtToDate As Date = #1/1/1900#, _
        Optional ByVal RptTpye As String = "0", _
        Optional ByVal SancTpye As String = "1", _
        Optional ByVal psNorReSub As String = "0", _
        Optional ByVal psOffType As String = "0", _
        Optional ByVal ScruBA As String = "ALL", _
        Optional ByVal psSancLimit As SanctionLimit = SanctionLimit.ALL, _
        Optional ByVal psOrgShortName As String = "IMC", _
        Optional ByVal menDateBetween As enFiterDateType = enFiterDateType.Consultant_submitted, _
         Optional ByVal menFilterBy As enFiterType = enFiterType.SubDivisionLayoutDate, _
         Optional ByVal msIncludeSrcNull As enMessageScrInclude = enMessageScrInclude.Yes _
    ) As DataSet

        Dim objStr As New StringBuilder
        Dim objDs As DataSet
        ' liSancDays stays 0 unless psSanctioned is 0, 1 or 2. It is the allowed day count used by
        ' the SancTpye comparisons further down.
        Dim liSancDays As Integer

        Try

            ' The SELECT head is built only when RptTpye is "0". The filters that follow are
            ' appended either way.
            If RptTpye = "0" Then
                ' Upper-casing makes the organisation match case-insensitive, so "gmc" gets the
                ' GMC columns. Any unlisted name falls to Case Else, whose column list is the same
                ' as IMC's. Every head ends with "where 1=1" so each later filter can begin with
                ' AND, whichever filters are present.
                Select Case UCase(psOrgShortName)
                    Case "IMC"
                        objStr.Append(" select ZoneId,ZoneName,CaseSubType, ")
                        objStr.Append(" sum(TotRecFiles) as TotRecFiles, ")
                        objStr.Append(" sum(TotScrDoneDCR) as TotScrDoneDCR, ")
                        objStr.Append(" sum(TotScrDnForDCR) as TotScrDnForDCR, ")
                        objStr.Append(" sum(TotForDCR) as TotForDCR, ")
                        objStr.Append(" sum(TotScrCantDnDCR) as TotScrCantDnDCR, ")
                        objStr.Append(" sum(TotDrNotAttDCR) as TotDrNotAttDCR, ")
                        objStr.Append(" sum(TotFailInRules) as TotFailInRules, ")
                        objStr.Append(" sum(TotScrDnNtSub) as TotScrDnNtSub,")
                        objStr.Append(" sum(TotForSW) as TotForSW, ")
                        objStr.Append(" sum(TotDocRecSW) as TotDocRecSW, ")
                        objStr.Append(" sum(TotDocNotRecSW) as TotDocNotRecSW, ")
                        objStr.Append(" sum(TotForBC) as TotForBC, ")
                        objStr.Append(" sum(TotForBI) as TotForBI, ")
                        objStr.Append(" sum(DocumentVerifiedPendingBI) as DocumentVerifiedPendingBI,	")
                        objStr.Append(" sum(SiteVisitPendingBI) as SiteVisitPendingBI, ")
                        objStr.Append(" sum(DrawingVerifiedPendingBI) as DrawingVerifiedPendingBI, ")
                        objStr.Append(" sum(AllVerBI) as AllVerBI, ")
                        objStr.Append(" sum(TotForAE) as TotForAE, ")
                        objStr.Append(" sum(TotForBO) as TotForBO, ")
                        objStr.Append(" sum(TotForCE) as TotForCE, ")
                        objStr.Append(" sum(TotForCMT) as TotForCMT, ")
                        objStr.Append(" sum(TotalApproved) as TotalApproved, ")
                        objStr.Append(" sum(Totalrejected) as Totalrejected  ")
                        objStr.Append(" from VWSummAuthority where 1=1 ")


                    ' GMC and UMC share the DM and BO columns and differ only in summing TotForEE
                    ' (GMC) versus TotForCE (UMC).
                    Case "GMC"
                        objStr.Append(" select ZoneId,ZoneName,CaseSubType, ")
                        objStr.Append(" sum(TotRecFiles) as TotRecFiles, ")

                        objStr.Append(" sum(TotScrDnNtSub) as TotScrDnNtSub, ")
                        objStr.Append(" sum(TotDocNotRecDM) as TotDocNotRecDM, ")
                        objStr.Append(" sum(TotDocRecDM) as TotDocRecDM, ")
                        objStr.Append(" sum(TotForBI) as TotForBI, ")
                        objStr.Append(" sum(TotForBO) as TotForBO, ")
                        objStr.Append(" sum(TotForBOBefScr) as TotForBOBefScr, ")
                        objStr.Append(" sum(TotForBOAftScr) as TotForBOAftScr,")
                        objStr.Append(" sum(TotForEE) as TotForEE, ")
                        objStr.Append(" sum(TotForAC) as TotForAC, ")
                        objStr.Append(" sum(TotForComm) as TotForComm, ")
                        objStr.Append(" sum(TotalApproved) as TotalApproved, ")
                        objStr.Append(" sum(Totalrejected) as TotalRejected ")


                        objStr.Append(" from VWSummAuthority where 1=1 ")
                        ' Only the GMC head looks at msIncludeSrcNull. Any value other than Yes
                        ' drops rows whose MsgSrcPostId is zero or below; for other organisations
                        ' the argument has no effect.
                        If msIncludeSrcNull <> enMessageScrInclude.Yes Then
                            objStr.Append(" And MsgSrcPostId > 0 ")
                        End If
                    Case "UMC"
                        objStr.Append(" select ZoneId,ZoneName,CaseSubType, ")
                        objStr.Append(" sum(TotRecFiles) as TotRecFiles, ")

                        objStr.Append(" sum(TotScrDnNtSub) as TotScrDnNtSub, ")
                        objStr.Append(" sum(TotDocNotRecDM) as TotDocNotRecDM, ")
                        objStr.Append(" sum(TotDocRecDM) as TotDocRecDM, ")
                        objStr.Append(" sum(TotForBI) as TotForBI, ")
                        objStr.Append(" sum(TotForBO) as TotForBO, ")
                        objStr.Append(" sum(TotForBOBefScr) as TotForBOBefScr, ")
                        objStr.Append(" sum(TotForBOAftScr) as TotForBOAftScr,")
                        objStr.Append(" sum(TotForCE) as TotForCE, ")
                        objStr.Append(" sum(TotForAC) as TotForAC, ")
                        objStr.Append(" sum(TotForComm) as TotForComm, ")
                        objStr.Append(" sum(TotalApproved) as TotalApproved, ")
                        objStr.Append(" sum(Totalrejected) as TotalRejected ")


                        objStr.Append(" from VWSummAuthority where 1=1 ")

                    ' MH_NGMC sums a separate, shorter column set instead of the DCR/SW/BI columns
                    ' used by IMC.
                    Case "MH_NGMC"
                        objStr.Append(" select ZoneId,ZoneName,CaseSubType, ")
                        objStr.Append(" sum(TotRecFiles) as TotRecFiles, ")

                        objStr.Append(" sum(TotInward) as TotInward, ")
                        objStr.Append(" sum(TotJE) as TotJE, ")
                        objStr.Append(" sum(TotDE) as TotDE, ")
                        objStr.Append(" sum(TotTP) as TotTP, ")
                        objStr.Append(" sum(TotADTP) as TotADTP, ")
                        objStr.Append(" sum(TotComm) as TotComm ")

                        objStr.Append(" from VWSummAuthority where 1=1 ")
                    Case Else

                        objStr.Append(" select ZoneId,ZoneName,CaseSubType, ")
                        objStr.Append(" sum(TotRecFiles) as TotRecFiles, ")
                        objStr.Append(" sum(TotScrDoneDCR) as TotScrDoneDCR, ")
                        objStr.Append(" sum(TotScrDnForDCR) as TotScrDnForDCR, ")
                        objStr.Append(" sum(TotForDCR) as TotForDCR, ")
                        objStr.Append(" sum(TotScrCantDnDCR) as TotScrCantDnDCR, ")
                        objStr.Append(" sum(TotDrNotAttDCR) as TotDrNotAttDCR, ")
                        objStr.Append(" sum(TotFailInRules) as TotFailInRules, ")
                        objStr.Append(" sum(TotScrDnNtSub) as TotScrDnNtSub,")
                        objStr.Append(" sum(TotForSW) as TotForSW, ")
                        objStr.Append(" sum(TotDocRecSW) as TotDocRecSW, ")
                        objStr.Append(" sum(TotDocNotRecSW) as TotDocNotRecSW, ")
                        objStr.Append(" sum(TotForBC) as TotForBC, ")
                        objStr.Append(" sum(TotForBI) as TotForBI, ")
                        objStr.Append(" sum(DocumentVerifiedPendingBI) as DocumentVerifiedPendingBI,	")
                        objStr.Append(" sum(SiteVisitPendingBI) as SiteVisitPendingBI, ")
                        objStr.Append(" sum(DrawingVerifiedPendingBI) as DrawingVerifiedPendingBI, ")
                        objStr.Append(" sum(AllVerBI) as AllVerBI, ")
                        objStr.Append(" sum(TotForAE) as TotForAE, ")
                        objStr.Append(" sum(TotForBO) as TotForBO, ")
                        objStr.Append(" sum(TotForCE) as TotForCE, ")
                        objStr.Append(" sum(TotForCMT) as TotForCMT, ")
                        objStr.Append(" sum(TotalApproved) as TotalApproved, ")
                        objStr.Append(" sum(Totalrejected) as Totalrejected  ")
                        objStr.Append(" from VWSummAuthority where 1=1 ")
                End Select

            End If


            ' Each filter below is skipped when its argument is "ALL". Otherwise the result of
            ' RequireNumberList, given the raw value and the parameter name, is appended directly
            ' into the SQL text.
            If psCaseType <> "ALL" Then
                objStr.Append(" And CaseType=").Append(RequireNumberList(psCaseType, "psCaseType"))
            End If

            If psProposalType <> "ALL" Then
                objStr.Append(" And ProposalType=").Append(RequireNumberList(psProposalType, "psProposalType"))
            End If

            If psSanctioned <> "ALL" Then
                objStr.Append(" And CaseSubType=").Append(RequireNumberList(psSanctioned, "psSanctioned"))
                ' Day limits per CaseSubType: 0 allows 3 days, 1 allows 30 and 2 allows 60. Any
                ' other value leaves liSancDays at 0, so the later day comparison starts from
                ' zero.
                Select Case psSanctioned
                    Case 0
                        liSancDays = 3
                    Case 1
                        liSancDays = 30
                    Case 2

                        liSancDays = 60
                End Select
            End If

            If psZone <> "ALL" Then
                objStr.Append(" And ZoneId IN (").Append(RequireNumberList(psZone, "psZone")).Append(")")
            End If

            If psWard <> "ALL" Then
                objStr.Append(" And WardId IN (").Append(RequireNumberList(psWard, "psWard")).Append(")")
            End If

            ' psOffType "1" keeps rows whose ProposalStatus and state are each 1 or 50, and "2"
            ' keeps only status and state 1. The default "0" adds no status filter.
            If psOffType = "1" Then
                objStr.Append(" And ProposalStatus in (1,50) AND state in (1,50)")
            ElseIf psOffType = "2" Then
                objStr.Append(" And ProposalStatus= 1 AND state = 1")

            End If

            ' The default end date acts as a marker for "up to now" and is replaced with the
            ' current time. The default start date still applies, so leaving out both dates covers
            ' everything from the default start until now.
            If pdtToDate = #1/1/1900# Then
                pdtToDate = Now()
            End If

            ' For IMC, Consultant_submitted filters on InwardDate. Document_receive_in_corporation
            ' filters on SubDivisionLayoutDate when menFilterBy is SubDivisionLayoutDate, and on
            ' DocReceiveDate otherwise. Any other menDateBetween adds no date filter for IMC.
            ' Other organisations use InwardDate under SubDivisionLayoutDate filtering and
            ' DocReceiveDate otherwise.
            If menFilterBy = enFiterType.SubDivisionLayoutDate Then
                ' This test trims but does not upper-case, unlike the column selection above. So
                ' "imc" gets the IMC columns yet takes the non-IMC date branch.
                If Trim(psOrgShortName) = "IMC" Then
                    If menDateBetween = enFiterDateType.Consultant_submitted Then
                        ' GetDateRangeFilteration receives the two bounds, the column name, the "
                        ' AND " connector and the " BETWEEN " operator. Its returned text is
                        ' appended as it is.
                        objStr.Append(GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))
                    ElseIf menDateBetween = enFiterDateType.Document_receive_in_corporation Then
                        objStr.Append(GetDateRangeFilteration(pdtFromDate, pdtToDate, "SubDivisionLayoutDate", " AND ", " BETWEEN "))
                    End If
                Else
                    objStr.Append(GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))
                End If

            Else

                If Trim(psOrgShortName) = "IMC" Then

                    If menDateBetween = enFiterDateType.Consultant_submitted Then
                        objStr.Append(GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))
                    ElseIf menDateBetween = enFiterDateType.Document_receive_in_corporation Then
                        objStr.Append(GetDateRangeFilteration(pdtFromDate, pdtToDate, "DocReceiveDate", " AND ", " BETWEEN "))
                    End If

                Else
                    objStr.Append(GetDateRangeFilteration(pdtFromDate, pdtToDate, "DocReceiveDate", " AND ", " BETWEEN "))
                End If

            End If

            ' These sanction-day filters apply only when psSanctioned names a subtype, and
            ' SancTpye picks which side of the limit to keep. "1" keeps cases whose days since
            ' StartDate are within liSancDays plus the Record$Holiday rows between StartDate and
            ' today. Example: psSanctioned "1" with a start 35 days ago and 6 holidays since gives
            ' 35 <= 30 + 6, so the row is kept.
            If SancTpye = "1" Then

                If psSanctioned <> "ALL" Then
                    objStr.Append(" And abs(datediff(day,getdate(),StartDate)) <= (").Append(liSancDays).Append("+ (select count(*) from Record$Holiday where HolidayDate between StartDate and GetDate())").Append(")")

                End If

            ElseIf SancTpye = "2" Then
                'Check whether Normal/Resubmitted type of proposal
                If psSanctioned <> "ALL" Then
                    ' SancTpye "2" keeps cases past the limit instead. psNorReSub then narrows
                    ' them by ReservationId: "1" keeps zero or below, "2" keeps above zero.
                    If psNorReSub = "1" Then
                        'Normal proposals
                        objStr.Append(" And abs(datediff(day,getdate(),StartDate)) > (").Append(liSancDays).Append("+ (select count(*) from Record$Holiday where HolidayDate between StartDate and GetDate())").Append(")")
                        objStr.Append(" AND (ReservationId <= 0) ")


                    ElseIf psNorReSub = "2" Then
                        'Resubmitted proposals
                        objStr.Append(" And abs(datediff(day,getdate(),StartDate)) > (").Append(liSancDays).Append("+ (select count(*) from Record$Holiday where HolidayDate between StartDate and GetDate())").Append(")")
                        objStr.Append(" AND (ReservationId > 0) ")

                    Else
                        ' When psNorReSub is neither "1" nor "2", both normal and resubmitted
                        ' proposals past the limit are returned.
                        objStr.Append(" And abs(datediff(day,getdate(),StartDate)) > (").Append(liSancDays).Append("+ (select count(*) from Record$Holiday where HolidayDate between StartDate and GetDate())").Append(")")

                    End If

                End If

            End If

            ' ScruBA splits records at a fixed InwardDate cutoff: "1" keeps inward dates before it
            ' and "2" keeps those from it onward. The string is compared with the numbers 1 and 2,
            ' so it goes through numeric conversion, and other numbers add nothing.
            If ScruBA <> "ALL" Then
                If ScruBA = 1 Then
                    'Scrutiny
                    objStr.Append(" AND InwardDate < '01/27/2011 00:00:00'")

                ElseIf ScruBA = 2 Then
                    'BA
                    objStr.Append(" AND InwardDate >= '01/26/2011 23:59:59'")
                End If
            End If

            ''Pending or Approved Case Sanction Limit [Normal/Deviated]
            If psSancLimit <> SanctionLimit.ALL Then

                ' Unlike the SancTpye filter, these limits are worked out per row from CaseSubType
                ' inside SQL, so they also apply when psSanctioned is "ALL". The ELSE branch sets
                ' the limit to the row's own day count. For other subtypes Normal therefore always
                ' keeps the row (days <= days + holidays), and Deviated never does.
                Select Case psSancLimit
                    Case SanctionLimit.Normal
                        ' Example: a CaseSubType 2 case started 50 days ago with 4 holidays since
                        ' gives 50 <= 60 + 4, so it counts as Normal.
                        objStr.Append(" AND abs(DateDiff(day,getdate(),StartDate)) <= (case CaseSubType when 0 then 3 when 1 then 30 when 2 then 60 else abs(DateDiff(day,getdate(),StartDate)) end + (select count(*) from Record$Holiday where HolidayDate between StartDate and getdate())) ")

                    Case SanctionLimit.Deviated
                        ' For subtypes 0, 1 and 2, Deviated is the exact complement of Normal.
                        objStr.Append(" AND abs(DateDiff(day,getdate(),StartDate)) > (case CaseSubType when 0 then 3 when 1 then 30 when 2 then 60 else abs(DateDiff(day,getdate(),StartDate)) end + (select count(*) from Record$Holiday where HolidayDate between StartDate and getdate())) ")

                    Case SanctionLimit.DeliberatelyDeviated
                        ' Applies tighter 1-, 5- and 7-day limits per subtype, with the same
                        ' holiday allowance, keeping only rows inside those shorter windows.
                        objStr.Append(" AND abs(DateDiff(day,getdate(),StartDate)) <= (case CaseSubType when 0 then 1 when 1 then 5 when 2 then 7 else abs(DateDiff(day,getdate(),StartDate)) end + (select count(*) from Record$Holiday where HolidayDate between StartDate and getdate())) ")

                End Select
            End If
            ' ZoneShName is in the grouping so results can be ordered by it. Each CaseSubType's
            ' zones are then listed in short-name order.
            objStr.Append(" group by CaseSubType,ZoneShName,ZoneId,ZoneName order by CaseSubType,ZoneShName ")
            ' The finished SQL text goes to clsDataAccessFunctions.GetData with Nothing as its
            ' parameter argument, since every filter value has already been written into the text.
            objDs = clsDataAccessFunctions.GetData(objStr.ToString(), "", Nothing, "TCDataSource")


        Catch ex As Exception
            ' The exception is swallowed after logging, so objDs stays unassigned and the caller
            ' gets Nothing. Callers must check for it.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetListofProposals", ex.Message)
        End Try

        Return objDs

    End Function
 

    ''' <summary>
    ''' Builds a per-zone pending summary from vwPendingIMCLevel1. It sums received counts and the
    ''' in-time, out-of-time and resubmitted buckets for the 24-hour, 30-day and 60-day columns.
    ''' Filters follow the same rule as GetSummAuthority, where "ALL" means no filter. The date
    ''' range is always on InwardDate, and OffType defaults to "1". If anything throws, it logs the
    ''' error and returns Nothing.
    ''' </summary>
    Public Function GetPendingReportLevel1IMC( _
           Optional ByVal psCaseType As String = "ALL", _
           Optional ByVal psProposalType As String = "ALL", _
           Optional ByVal psSanctioned As String = "ALL", _
           Optional ByVal psZone As String = "ALL", _
           Optional ByVal psWard As String = "ALL", _
           Optional ByVal pdtFromDate As Date = #1/1/2005#, _
           Optional ByVal pdtToDate As Date = #1/1/1900#, _
           Optional ByVal RptTpye As String = "0", _
            Optional ByVal OffType As String = "1", _
            Optional ByVal PreFormat As String = "ALL", _
            Optional ByVal DCRCellAllPen As String = "ALL", _
             Optional ByVal ProposalStatus As String = "ALL" _
    ) As DataSet
        Dim objStr As New StringBuilder
        Dim objDs As DataSet
        Try
            ' The SELECT head and the GROUP BY tail both depend on RptTpye being "0". Keep them
            ' paired, because the summed columns need the grouping.
            If RptTpye = "0" Then
                objStr.Append(" select ZoneId,ZoneName,sum(TotRec) as TotRec,sum(Tot24Hrs) ")
                objStr.Append(" as Tot24Hrs,sum(Tot30Days) as Tot30Days, ")
                objStr.Append(" sum(Tot60Days) as Tot60Days,sum(InTimeFor24Hrs) as InTimeFor24Hrs, ")
                objStr.Append(" sum(OutTimeFor24Hrs) as OutTimeFor24Hrs, ")
                objStr.Append(" sum(OutReSubFor24Hrs) as OutReSubFor24Hrs, ")
                objStr.Append(" sum(InTimeFor30Days) as InTimeFor30Days,sum(OutTimeFor30Days) as OutTimeFor30Days, ")
                objStr.Append(" sum(OutReSubFor30Days) as OutReSubFor30Days, ")
                objStr.Append(" sum(InTimeFor60Days) as InTimeFor60Days,sum(OutTimeFor60Days) as OutTimeFor60Days, ")
                objStr.Append(" sum(OutReSubFor60Days) as OutReSubFor60Days, ")
                objStr.Append(" sum(TotOutTimeFor24Hrs) as TotOutTimeFor24Hrs, ")
                objStr.Append(" sum(TotOutTimeFor30Days) as TotOutTimeFor30Days, ")
                objStr.Append(" sum(TotOutTimeFor60Days) as TotOutTimeFor60Days ")
                objStr.Append(" from vwPendingIMCLevel1 where 1=1")
            End If


            If psCaseType <> "ALL" Then
                objStr.Append(" And CaseType=").Append(RequireNumberList(psCaseType, "psCaseType"))
            End If

            If psProposalType <> "ALL" Then
                objStr.Append(" And ProposalType=").Append(RequireNumberList(psProposalType, "psProposalType"))
            End If

            If psSanctioned <> "ALL" Then
                objStr.Append(" And CaseSubType=").Append(RequireNumberList(psSanctioned, "psSanctioned"))
            End If

            If psZone <> "ALL" Then
                objStr.Append(" And ZoneId IN (").Append(RequireNumberList(psZone, "psZone")).Append(")")
            End If

            If psWard <> "ALL" Then
                objStr.Append(" And WardId IN (").Append(RequireNumberList(psWard, "psWard")).Append(")")
            End If

            ' PreFormat is matched with equality, while DCRCellAllPen and ProposalStatus go into
            ' IN lists.
            If PreFormat <> "ALL" Then
                objStr.Append(" And PreFormatted=").Append(RequireNumberList(PreFormat, "PreFormat"))
            End If

            If DCRCellAllPen <> "ALL" Then
                objStr.Append(" And DwgSubStatus in(").Append(RequireNumberList(DCRCellAllPen, "DCRCellAllPen")).Append(")")
            End If

            If ProposalStatus <> "ALL" Then
                ' An explicit ProposalStatus list is ANDed with the OffType status filter below,
                ' so rows must satisfy both.
                objStr.Append(" And ProposalStatus in(").Append(RequireNumberList(ProposalStatus, "ProposalStatus")).Append(")")
            End If

            If pdtToDate = #1/1/1900# Then
                pdtToDate = Now()
            End If

            objStr.Append(GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))

            ' OffType "1" (the default) keeps rows with status and State 1 or 50, and "2" keeps
            ' only 1. Any other value adds no status restriction.
            If OffType = "1" Then
                objStr.Append(" And ProposalStatus in (1,50) AND State in (1,50)")
            ElseIf OffType = "2" Then
                objStr.Append(" And ProposalStatus=1 AND State=1")

            End If
            If RptTpye = "0" Then
                ' ZoneShortName must be in the GROUP BY for the ORDER BY to use it, even though it
                ' is not selected.
                objStr.Append(" group by ZoneId,ZoneShortName,ZoneName Order by ZoneShortName")
            End If


            objDs = clsDataAccessFunctions.GetData(objStr.ToString(), "", Nothing, "TCDataSource")

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetPendingReportLevel1IMC", ex.Message)

        End Try

        Return objDs
    End Function

    ''' <summary>
    ''' Lists challan receipts reconciled within a date range, joined to their proposals, with the
    ''' payment mode code also shown as a label. Results are sorted by a column the caller chooses.
    ''' ChkSqlColumn checks SortField and allows an ASC/DESC suffix. An invalid value throws, gets
    ''' logged, and the method returns Nothing.
    ''' </summary>
    Public Function GetReceiptCollection(Optional ByVal pdtFromDate As Date = #1/1/2005#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal SortField As String = "ReconcileDate") As DataSet

        Dim objStr As New StringBuilder
        Dim objDs As DataSet
        Try
            ' The CASE maps PaymentMode '0' to Cash, '1' to PayOrder and '2' to Draft. Any other
            ' code gives NULL in PayMode, while PayModeId still holds the raw value. The inner
            ' join leaves out proposals without a reconciled challan.
            objStr.Append(" select Prop.TempNo as TmpNo,Prop.BCPNO as AppNo, 
 BPRec.ReceiptNo as RecNo,Prop.ArchitectTypeName as ArcName,  
 BPRec.ReconcileDate as RecDate,BPRec.ChallanAmount as Amount,BPRec.PaymentMode as PayModeId,  
 case BPRec.PaymentMode when '0' then 'Cash' when '1' then 'PayOrder' when '2' then 'Draft' End  as PayMode 
 from BPPMC_TemplateProposals Prop 
 Inner Join BPTMC_ReconcilChallan BPRec 
 ON Prop.ProposalId=BPRec.ProposalId 
 where 1=1 ")
            If pdtToDate = #1/1/1900# Then
                pdtToDate = Now()
            End If
            ' The range is applied to ReconcileDate, the same column used as the default sort.
            objStr.Append(GetDateRangeFilteration(pdtFromDate, pdtToDate, "ReconcileDate", " AND ", " BETWEEN "))
            ' Example: "ReconcileDate DESC" passes. A value holding a semicolon or a second clause
            ' raises ArgumentException before the query runs.
            objStr.Append("Order By ").Append(ChkSqlColumn(SortField, True))
            objDs = clsDataAccessFunctions.GetData(objStr.ToString(), "", Nothing, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetDCRCellStatus", ex.Message)
        Finally
            objStr = Nothing
        End Try

        Return objDs
    End Function 

   ''' <summary>
   ''' Returns one row per Record$Location of type piLocationType. Each row carries TotCnt, a
   ''' correlated count of proposals whose AreaCode is that location. Every filter except psZone is
   ''' appended inside the subquery, so it narrows the count, not the list of locations. psZone is
   ''' appended after the subquery closes and limits which locations appear. Locations with no
   ''' matching proposals still appear with a count of 0.
   ''' </summary>
   Public Function GetZoneWiseScruRpt( _
        Optional ByVal pdtFromDate As Date = #1/1/2005#, _
        Optional ByVal pdtToDate As Date = #1/1/1900#, _
        Optional ByVal sCaseTrack As String = "RT", _
        Optional ByVal psSortOnColumn As String = " MonthYear ", _
        Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING, _
        Optional ByVal psCaseType As String = "ALL", _
        Optional ByVal psProposalStatus As String = "ALL", _
        Optional ByVal psSactionedType As String = "ALL", _
        Optional ByVal psZone As String = "ALL", _
        Optional ByVal psWard As String = "ALL", _
        Optional ByVal psDwgSubStatus As String = "ALL", _
        Optional ByVal psDateFilter As String = "InwardDate", _
        Optional ByVal piLocationType As Integer = 9 _
   ) As DataSet
       Dim objStr As New System.Text.StringBuilder
       Dim objDs As DataSet
       Try
            ' The subquery joins each proposal to its message, flow targets, person, designation,
            ' annexure and status rows. The FLOWID condition keeps only flow-target rows carrying
            ' the message's highest FlowID. Because the joins are inner, a proposal missing any of
            ' those rows is not counted. Only the previous-sanction data is optional.
            objStr.Append("  select 
 RL.LocationName as Zone, 
 RL.LocationShortName as ZoneSN,RL.LocationId as ZoneId , 
 (select COUNT(BP.ProposalID)  From 
 BPPMC_TemplateProposals BP 
 Inner Join Message Msg on msg.MSGID=BP.DOCID 
 Inner Join Message_Flow_Target MFT on MSG.MSGID=MFT.MSGID 
 Inner Join Message$Document MD  on MD.DOCID=MSG.MSGID 
 Inner Join Person P on P.PersonID=MFT.TargetID 
 Inner Join Designation Dsg On Dsg.DesignationID=P.DesignID 
 Inner Join BP_Proposal_AnnexureA1 BPA1 On BPA1.ProposalID=BP.ProposalID 
 Inner Join BP_Proposal_Status BPS On BPA1.ProposalID=BPS.ProposalID 
 left join BPPMC_PrevSanctionData PreSanc on BP.ProposalId=PreSanc.ProposalId 
 inner join BP_Proposal_AnnexureA2 BPA2 on BP.ProposalId=BPA2.ProposalId 
 Where MFT.FLOWID IN  
 (select Top 1 (FlowID) From Message_Flow_Target MT Where MT.MSGID=msg.MSGID Order By FlowID DESC) 
 AND RL.LocationID=BP.AreaCode ")
            ' The default end date stands for "up to now" and is replaced with the current time.
            If pdtToDate = #1/1/1900# Then pdtToDate = Now
            If pdtToDate = #1/1/1900# Then
                pdtToDate = Now()
            End If
            ' psDateFilter names the date column and is checked by ChkSqlColumn without a sort
            ' direction. A bare or qualified name such as "BP.InwardDate" passes, and anything
            ' else throws.
            objStr.Append(GetDateRangeFilteration(pdtFromDate, pdtToDate, ChkSqlColumn(psDateFilter), " AND ", " BETWEEN "))

            If psCaseType <> "ALL" Then
                objStr.Append(" AND BP.CaseType IN ( ").Append(RequireNumberList(psCaseType, "psCaseType")).Append(")")
            End If

            If psProposalStatus <> "ALL" Then
                objStr.Append(" AND ProposalStatus in (").Append(RequireNumberList(psProposalStatus, "psProposalStatus")).Append(")")
            End If

            If psSactionedType <> "ALL" Then
                ' casesubtype is compared with =, unlike the IN filters around it.
                objStr.Append(" AND casesubtype = ").Append(RequireNumberList(psSactionedType, "psSactionedType"))
            End If

            If psWard <> "ALL" Then
                objStr.Append(" AND WardId IN ( ").Append(RequireNumberList(psWard, "psWard")).Append(")")
            End If

            If psDwgSubStatus <> "ALL" Then
                objStr.Append(" AND BPS.DwgSubStatus in (").Append(RequireNumberList(psDwgSubStatus, "psDwgSubStatus")).Append(")")
            End If

            ' This closes the count subquery, so filters appended after this point act on
            ' locations, not proposals.
            objStr.Append(") as TotCnt")
            ' piLocationType picks which kind of Record$Location rows make up the report, and it
            ' is appended as a number.
            objStr.Append(" from Record$Location RL where LocationType = ").Append(piLocationType)

            If psZone <> "ALL" Then
                objStr.Append(" AND LocationId IN ( ").Append(RequireNumberList(psZone, "psZone")).Append(")")
            End If

            ' Grouping on the location columns gives one row per location. The ORDER BY uses the
            ' ZoneSN alias from the select list.
            objStr.Append(" group by LocationName,LocationShortName ,LocationID ")
            objStr.Append(" Order by ZoneSN ")


           objDs = clsDataAccessFunctions.GetData(objStr.ToString(), "", Nothing, "TCDataSource")
       Catch ex As Exception
           clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetZoneWiseScruRpt", ex.Message)
       Finally
           objStr = Nothing
       End Try
       Return objDs
   End Function

    ''' <summary>
    ''' Accepts psValue only if it is a single column identifier: a letter or underscore, then
    ''' letters, digits, underscores, dots or dollar signs, with whitespace allowed around it. When
    ''' pbAllowDirection is True, an ASC or DESC suffix is also accepted, in any letter case. The
    ''' value is returned unchanged, whitespace included. Nothing, or any other shape, throws
    ''' ArgumentException.
    ''' </summary>
    Private Function ChkSqlColumn(ByVal psValue As String, Optional ByVal pbAllowDirection As Boolean = False) As String
        Dim lsPattern As String = "^\s*[A-Za-z_][A-Za-z0-9_.$]*"
        If pbAllowDirection Then lsPattern &= "(\s+(ASC|DESC))?"
        ' The "\s*$" anchor makes the pattern cover the whole string, so "Name, Other" or "Name
        ' DESC extra" is rejected. Example: "  ReconcileDate desc " passes only with
        ' pbAllowDirection True, and "1Date" fails because it starts with a digit.
        If psValue Is Nothing OrElse Not Regex.IsMatch(psValue, lsPattern & "\s*$", RegexOptions.IgnoreCase) Then
            Throw New ArgumentException("Invalid column name.")
        End If
        Return psValue
    End Function

End Class
