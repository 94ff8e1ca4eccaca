Imports System.Text
Imports RALNETEC.DataAccess


Partial Public Class Reports


    ''' <summary>
    ''' Builds one SQL statement over vw_DCRCell that sums the DCR cell counters per zone, then runs
    ''' it and returns the DataSet. Each filter is skipped at its "ALL" or "0" default. A call with
    ''' no arguments therefore counts every case inwarded from 1/1/2004 up to the current time, one
    ''' row per zone.
    ''' </summary>
    Public Function GetDCRStatus(Optional ByVal pdtFromDate As DateTime = #1/1/2004#, _
                                     Optional ByVal pdtToDate As DateTime = #1/1/1900#, _
                                        Optional ByVal piZone As String = "0", _
                                            Optional ByVal piWard As String = "0", _
                                                Optional ByVal psCaseType As String = "ALL", _
                                                    Optional ByVal psProposalType As String = "ALL", _
                                                            Optional ByVal psSanctioned As String = "ALL", _
                                                                    Optional ByVal psSancInOver As String = "0", _
                                                                            Optional ByVal psNorReSub As String = "0", _
                                                                                        Optional ByVal psPreFormat As String = "ALL", _
                                                Optional ByVal DCRCellStatus As String = "ALL", _
                                                                   Optional ByVal psSortOnColumn As String = "") As DataSet


        ' TimeLimitForSancTime stays 0 unless psSanctioned is "0", "1" or "2". It is read only by
        ' the psSancInOver conditions further down.
        Dim lsCommand As StringBuilder = New StringBuilder()
        Dim TimeLimitForSancTime As Integer

        Try

            ' VW is joined to the location table twice. RL, joined through AreaCode, supplies the
            ' zone name columns in the output. RL1, joined through WardID, only keeps rows whose
            ' ward has a location record, because inner joins drop unmatched rows. "Where 1=1"
            ' lets every later filter start with AND whether or not earlier filters were added.
            lsCommand.Append(" select  " & vbCrLf & _
                            " sum(TotalInward) as TotalInward,sum(DwgNotAttach) as DwgNotAttach," & vbCrLf & _
                            " sum(ConvesionPending) as ConvesionPending ,sum(ScrutinyPending) as ScrutinyPending ,sum(DwgNotInFormat) as DwgNotInFormat," & vbCrLf & _
                            " sum(ScrutinyDone) as ScrutinyDone, sum(DwgVerified) as DwgVerified, sum(FailedInRules) as FailedInRules, sum(VerifiedbyOfficer) as VerifiedbyOfficer, " & vbCrLf & _
                            " sum(ScrutinyNotDone) as ScrutinyNotDone, AreaCode, RL.LocationName as ZoneName, RL.LocationShortName, " & vbCrLf & _
                            " sum(PrintingDone) as PrintingDone, sum(ConversionNotDone) as ConversionNotDone, " & vbCrLf & _
                            " sum(PrintingVerify) as PrintingVerify From vw_DCRCell VW Inner Join ")
            ' The location table name is built from msDataBaseName, a dot and
            ' clsDataAccessFunctions.DBUser placed in front of "Record$Location". The second join
            ' repeats the same prefix.
            lsCommand.Append(msDataBaseName).Append(".").Append(clsDataAccessFunctions.DBUser)
            lsCommand.Append("Record$Location RL " & vbCrLf & _
                            " On RL.LocationID=VW.AreaCode Inner Join ")
            lsCommand.Append(msDataBaseName).Append(".").Append(clsDataAccessFunctions.DBUser)
            lsCommand.Append("Record$Location RL1 " & vbCrLf & _
                            " On RL1.LocationID=VW.WardID  Where 1=1 ")


            ' #1/1/1900# is the default for pdtToDate and stands for "no end date given". It is
            ' replaced by the current time before the date range is built, so an omitted end date
            ' reports up to now.
            If pdtToDate = #1/1/1900# Then pdtToDate = Now()

            'Get Case Type       
            If psCaseType <> "ALL" Then
                ' Each text filter value goes through SqlIdList before it is placed in the SQL
                ' text. Case type is compared with "=", unlike the zone and ward filters, which
                ' use IN.
                lsCommand.Append(" And CaseType=").Append(SqlIdList(psCaseType))
            End If


            'Get Proposal Type
            If psProposalType <> "ALL" Then
                lsCommand.Append(" And ProposalType=").Append(SqlIdList(psProposalType))
            End If


            'Get Sanctioned/ Not Sanctioned

            If psSanctioned <> "ALL" Then
                ' psSanctioned serves both as the CaseSubType filter and as the key that picks the
                ' time allowance below.
                lsCommand.Append(" And CaseSubType=").Append(SqlIdList(psSanctioned))

                ' Maps the subtype to a day allowance: "0" gives 1 day, "1" gives 5 and "2" gives
                ' 7. Any other non-ALL value still filters CaseSubType but leaves the allowance at
                ' 0.
                Select Case psSanctioned

                    Case "0"
                        TimeLimitForSancTime = 1

                    Case "1"
                        TimeLimitForSancTime = 5

                    Case "2"
                        TimeLimitForSancTime = 7

                End Select
            End If

            'Get Zone Name
            If Trim(piZone) <> "" Then
                ' A blank or "0" zone means all zones; otherwise the SqlIdList result is wrapped
                ' in IN ( ). The ward filter below follows the same rule on WardID.
                If Trim(piZone) <> "0" Then
                    lsCommand.Append(" AND VW.AreaCode IN ( ").Append(SqlIdList(piZone)).Append(")")
                End If
            End If

            'Get Ward Name   

            If Trim(piWard) <> "" Then
                If Trim(piWard) <> "0" Then
                    lsCommand.Append(" AND VW.WardID IN ( ").Append(SqlIdList(piWard)).Append(")")
                End If
            End If

            ' psSancInOver "1" keeps cases whose age in days since StartDate is within the
            ' allowance plus the Record$Holiday rows between StartDate and today; "2" keeps those
            ' beyond it. Example: psSanctioned "1" gives 5 days, so a case started 7 days ago with
            ' 2 holidays in that span has age 7 against a limit of 7. It counts as within time
            ' under "1" and is excluded under "2". Both branches add nothing when psSanctioned is
            ' "ALL", and any other psSancInOver value adds no time condition.
            If psSancInOver = "1" Then
                If psSanctioned <> "ALL" Then
                    lsCommand.Append(" And abs(datediff(day,getdate(),StartDate)) <= (").Append(TimeLimitForSancTime).Append("+ (select count(*) from Record$Holiday where HolidayDate between StartDate and GetDate()))")
                End If
            ElseIf psSancInOver = "2" Then
                If psSanctioned <> "ALL" Then
                    ' For over-time cases, psNorReSub splits further on ReservationId. "1" keeps
                    ' rows with ReservationId zero or below, "2" keeps rows above zero, and any
                    ' other value applies only the over-time condition.
                    If psNorReSub = "1" Then
                        lsCommand.Append(" And abs(datediff(day,getdate(),StartDate)) > (").Append(TimeLimitForSancTime).Append("+ (select count(*) from Record$Holiday where HolidayDate between StartDate and GetDate()))")
                        lsCommand.Append(" AND (ReservationId <= 0) ")
                    ElseIf psNorReSub = "2" Then
                        lsCommand.Append(" And abs(datediff(day,getdate(),StartDate)) > (").Append(TimeLimitForSancTime).Append("+ (select count(*) from Record$Holiday where HolidayDate between StartDate and GetDate()))")
                        lsCommand.Append(" AND (ReservationId > 0) ")
                    Else
                        lsCommand.Append(" And abs(datediff(day,getdate(),StartDate)) > (").Append(TimeLimitForSancTime).Append("+ (select count(*) from Record$Holiday where HolidayDate between StartDate and GetDate()))")
                    End If


                End If
            End If
            'Get Pre Format Type

            If psPreFormat <> "ALL" Then
                ' Pre-format is matched with "=" against VW.PreFormat and skipped at "ALL".
                lsCommand.Append(" AND VW.PreFormat = ").Append(SqlIdList(psPreFormat))
            End If

            'Get case by DCR Cell Status
            If DCRCellStatus <> "ALL" Then
                ' DCRCellStatus is matched with IN against DwgSubStatus and skipped at "ALL".
                lsCommand.Append(" AND VW.DwgSubStatus in(").Append(SqlIdList(DCRCellStatus)).Append(")")
            End If
            'Get Date Range

            lsCommand.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))

            ' The InwardDate range condition is appended just before this GROUP BY, because every
            ' WHERE condition must precede it. Grouping on RL.LocationID and VW.AreaCode together
            ' with the two name columns yields one row per zone, and lets those name columns
            ' appear in the select list without aggregation.
            lsCommand.Append(" Group by RL.LocationID, VW.AreaCode, RL.LocationName, RL.LocationShortName  ")

            ' A non-blank psSortOnColumn goes through SqlSortColumn and becomes the ORDER BY.
            ' Otherwise rows come back ordered by the zone short name.
            If Len(Trim(psSortOnColumn)) > 0 Then
                lsCommand.Append(" order by ").Append(SqlSortColumn(psSortOnColumn))
            Else
                lsCommand.Append(" order by RL.LocationShortName ")
            End If

            Return clsDataAccessFunctions.GetData(lsCommand.ToString(), "", Nothing, "TCDataSource")

        Catch ex As Exception

            ' On any exception the message is written to the error log and control leaves the Try
            ' without reaching a Return, so the function returns Nothing. Callers must check for
            ' Nothing rather than expect an empty DataSet.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetDCRStatus", ex.Message)

        Finally

            ' Runs on both the normal return and the error path.
            lsCommand = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Per-day version of the DCR counters: the same vw_DCRCell sums without the location joins,
    ''' filtered only by zone, ward and inward date, with one row per calendar day.
    ''' </summary>
    Public Function GetDCRStatusWithDate(Optional ByVal pdtFromDate As DateTime = #1/1/2004#, _
                                     Optional ByVal pdtToDate As DateTime = #1/1/1900#, _
                                                        Optional ByVal piZone As Integer = 0, _
                                            Optional ByVal piWard As Integer = 0) As DataSet


        Dim lsCommand As StringBuilder = New StringBuilder()


        Try


            lsCommand.Append(" select  " & vbCrLf & _
                            " sum(TotalInward) as TotalInward,sum(DwgNotAttach) as DwgNotAttach," & vbCrLf & _
                            " sum(ConvesionPending) as ConvesionPending ,sum(ScrutinyPending) as ScrutinyPending ,sum(DwgNotInFormat) as DwgNotInFormat," & vbCrLf & _
                            " sum(ScrutinyDone) as ScrutinyDone, sum(DwgVerified) as DwgVerified, " & vbCrLf & _
                            " sum(FailedInRules) as FailedInRules, sum(VerifiedbyOfficer) as VerifiedbyOfficer, " & vbCrLf & _
                            " sum(ScrutinyNotDone) as ScrutinyNotDone, Convert(varchar,InwardDate,103) as FileDate," & _
                            "sum(PrintingDone) as PrintingDone " & vbCrLf & _
                            " From vw_DCRCell Where 1=1 ")


            If pdtToDate = #1/1/1900# Then pdtToDate = Now()
            ' Zone and ward are integers here, so they are appended as numbers with "=", and 0
            ' means no filter. Only a single zone or ward can be selected.
            If piZone <> 0 Then lsCommand.Append(" AND AreaCode = ").Append(piZone)
            If piWard <> 0 Then lsCommand.Append(" AND WardID = ").Append(piWard)


            'Get Date Range

            lsCommand.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))

            ' Convert style 103 renders InwardDate as dd/mm/yyyy text. All times on the same day
            ' therefore fall into one group, and the FileDate column holds that text.
            lsCommand.Append(" Group by Convert(varchar,InwardDate,103)  ")

            ' Ordering uses max(InwardDate) rather than the FileDate text, because dd/mm/yyyy
            ' strings do not sort by date. As text, "02/01/2024" sorts before "31/12/2023", while
            ' the max of each group puts the newest day first.
            lsCommand.Append(" order by max(InwardDate) DESC")

            Return clsDataAccessFunctions.GetData(lsCommand.ToString(), "", Nothing, "TCDataSource")

        Catch ex As Exception

            ' Failure handling matches GetDCRStatus: the message is logged and Nothing is
            ' returned.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetDCRStatusWithDate", ex.Message)

        Finally

            lsCommand = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns a DataSet holding two single-row tables of scrutiny totals for the same filters:
    ''' Tbl1 from vwSancSummBeforeAutoRej and Tbl2 from vwSancSummAfterAutoRej. Each table has
    ''' counts plus sanctioned, built and plot areas per status. The two queries are built
    ''' separately but carry identical filters, so the before and after figures describe the same
    ''' cases.
    ''' </summary>
    Public Function GetFileScrutinyStatus(Optional ByVal pdtFromDate As DateTime = #1/1/1900#, _
                                      Optional ByVal pdtToDate As DateTime = #1/1/1900#, _
                                        Optional ByVal CaseSubType As String = "ALL", _
                                            Optional ByVal AreaCode As String = "-1", _
                                                    Optional ByVal menDateBetween As enFiterDateType = enFiterDateType.Consultant_submitted, _
                                                    Optional ByVal menFilterBy As enFiterType = enFiterType.SubDivisionLayoutDate) As DataSet
        Dim lsCommand As StringBuilder = New StringBuilder()
        Dim lsCommand1 As StringBuilder = New StringBuilder()
        Try


            Dim ldsTable1, ldsTable2 As DataSet
            Dim ldtTbl1, ldtTbl2, ldtTblUnion As DataTable
            ldsTable1 = New DataSet
            ldsTable2 = New DataSet
            ldtTbl1 = New DataTable
            ldtTbl2 = New DataTable
            ldtTblUnion = New DataTable


            ' Every sum is wrapped in isnull(...,0), and an aggregate without GROUP BY always
            ' returns one row. A filter that matches nothing therefore still yields a row of zeros
            ' rather than nulls or an empty table.
            lsCommand.Append(" select isnull(Sum(TotRec),0) as TotRec, " & vbCrLf & _
                            " isnull(sum(PassInRules),0) as PassInRules, " & vbCrLf & _
                            " isnull(sum(SancAreaPassInRules),0) as SancAreaPassInRules,isnull(sum(BuiltAreaPassInRules),0) as BuiltAreaPassInRules,isnull(sum(PlotAreaPassInRules),0) as PlotAreaPassInRules, " & vbCrLf & _
                            " isnull(sum(FailedInRules),0) as FailedInRules, " & vbCrLf & _
                            " isnull(sum(SancAreaFailedInRules),0) as SancAreaFailedInRules,isnull(sum(BuiltAreaFailedInRules),0) as BuiltAreaFailedInRules,isnull(sum(PlotAreaFailedInRules),0) as PlotAreaFailedInRules, " & vbCrLf & _
                            " isnull(sum(ScrDnNotVerByOff),0) as ScrDnNotVerByOff, " & vbCrLf & _
                            " isnull(sum(SancAreaScrDnNotVerByOff),0) as SancAreaScrDnNotVerByOff,isnull(sum(BuiltAreaScrDnNotVerByOff),0) as BuiltAreaScrDnNotVerByOff,isnull(sum(PlotAreaScrDnNotVerByOff),0) as PlotAreaScrDnNotVerByOff, " & vbCrLf & _
                            " isnull(sum(ScrPending),0) as ScrPending, " & vbCrLf & _
                            " isnull(sum(SancAreaScrPending),0) as SancAreaScrPending, " & vbCrLf & _
                            " isnull(sum(BuiltAreaScrPending),0) as BuiltAreaScrPending, " & vbCrLf & _
                            " isnull(sum(PlotAreaScrPending),0) as PlotAreaScrPending, " & vbCrLf & _
                            " isnull(sum(ScruPendingInTime),0) as ScruPendingInTime, " & vbCrLf & _
                            " isnull(sum(ScruPendingOverTime),0) as ScruPendingOverTime, " & vbCrLf & _
                            " isnull(sum(ScrNtDn),0) as ScrNtDn, " & vbCrLf & _
                            " isnull(sum(SancAreaScrNtDn),0) as SancAreaScrNtDn, " & vbCrLf & _
                            " isnull(sum(BuiltAreaScrNtDn),0) as BuiltAreaScrNtDn, " & vbCrLf & _
                            " isnull(sum(PlotAreaScrNtDn),0) as PlotAreaScrNtDn, " & vbCrLf & _
                            " isnull(sum(Rejected),0) as Rejected, " & vbCrLf & _
                            " isnull(sum(SancAreaRejected),0) as SancAreaRejected, " & vbCrLf & _
                            " isnull(sum(BuiltAreaRejected),0) as BuiltAreaRejected, " & vbCrLf & _
                            " isnull(sum(PlotAreaRejected),0) as PlotAreaRejected, " & vbCrLf & _
                            " isnull(sum(Approved),0) as Approved, " & vbCrLf & _
                            " isnull(sum(SancAreaApproved),0) as SancAreaApproved, " & vbCrLf & _
                            " isnull(sum(BuiltAreaApproved),0) as BuiltAreaApproved, " & vbCrLf & _
                            " isnull(sum(PlotAreaApproved),0) as PlotAreaApproved " & vbCrLf & _
                            " from vwSancSummBeforeAutoRej where 1=1")


            If CaseSubType <> "ALL" Then
                lsCommand.Append(" AND CaseSubType in(").Append(SqlIdList(CaseSubType)).Append(")")
            End If

            ' Here a blank AreaCode or "-1" means all areas. "0" gets no special treatment and is
            ' passed on as an area id.
            If Trim(AreaCode) <> "" Then
                If AreaCode <> "-1" Then
                    lsCommand.Append(" AND AreaCode in(").Append(SqlIdList(AreaCode)).Append(")")
                End If
            End If


            ' Only the end date is defaulted to now; the 1/1/1900 default for pdtFromDate is
            ' handed to GetDateRangeFilteration as it is. This runs before the second query is
            ' built, so both queries see the same end date.
            If pdtToDate = #1/1/1900# Then pdtToDate = Now()

            ' Consultant_submitted always filters on InwardDate. Document_receive_in_corporation
            ' filters on SubDivisionLayoutDate when menFilterBy is SubDivisionLayoutDate, and on
            ' DocReceiveDate otherwise. Any other menDateBetween value adds no date condition at
            ' all.
            If menFilterBy = enFiterType.SubDivisionLayoutDate Then
                If menDateBetween = enFiterDateType.Consultant_submitted Then
                    lsCommand.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))
                ElseIf menDateBetween = enFiterDateType.Document_receive_in_corporation Then
                    lsCommand.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "SubDivisionLayoutDate", " AND ", " BETWEEN "))
                End If

            Else
                If menDateBetween = enFiterDateType.Consultant_submitted Then
                    lsCommand.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))
                ElseIf menDateBetween = enFiterDateType.Document_receive_in_corporation Then
                    lsCommand.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "DocReceiveDate", " AND ", " BETWEEN "))
                End If
            End If

            ' Only the first table of the DataSet returned by GetData is kept.
            ldtTbl1 = clsDataAccessFunctions.GetData(lsCommand.ToString(), "", Nothing, "TCDataSource").Tables(0)
            ldtTbl1.TableName = "Tbl1"

            lsCommand1.Append(" select isnull(Sum(TotRec),0) as TotRec, " & vbCrLf & _
                           " isnull(sum(PassInRules),0) as PassInRules, " & vbCrLf & _
                           " isnull(sum(SancAreaPassInRules),0) as SancAreaPassInRules,isnull(sum(BuiltAreaPassInRules),0) as BuiltAreaPassInRules,isnull(sum(PlotAreaPassInRules),0) as PlotAreaPassInRules, " & vbCrLf & _
                           " isnull(sum(FailedInRules),0) as FailedInRules, " & vbCrLf & _
                           " isnull(sum(SancAreaFailedInRules),0) as SancAreaFailedInRules,isnull(sum(BuiltAreaFailedInRules),0) as BuiltAreaFailedInRules,isnull(sum(PlotAreaFailedInRules),0) as PlotAreaFailedInRules, " & vbCrLf & _
                           " isnull(sum(ScrDnNotVerByOff),0) as ScrDnNotVerByOff, " & vbCrLf & _
                           " isnull(sum(SancAreaScrDnNotVerByOff),0) as SancAreaScrDnNotVerByOff,isnull(sum(BuiltAreaScrDnNotVerByOff),0) as BuiltAreaScrDnNotVerByOff,isnull(sum(PlotAreaScrDnNotVerByOff),0) as PlotAreaScrDnNotVerByOff, " & vbCrLf & _
                           " isnull(sum(ScrPending),0) as ScrPending, " & vbCrLf & _
                           " isnull(sum(SancAreaScrPending),0) as SancAreaScrPending, " & vbCrLf & _
                           " isnull(sum(BuiltAreaScrPending),0) as BuiltAreaScrPending, " & vbCrLf & _
                           " isnull(sum(PlotAreaScrPending),0) as PlotAreaScrPending, " & vbCrLf & _
                           " isnull(sum(ScruPendingInTime),0) as ScruPendingInTime, " & vbCrLf & _
                           " isnull(sum(ScruPendingOverTime),0) as ScruPendingOverTime, " & vbCrLf & _
                           " isnull(sum(ScrNtDn),0) as ScrNtDn, " & vbCrLf & _
                           " isnull(sum(SancAreaScrNtDn),0) as SancAreaScrNtDn, " & vbCrLf & _
                           " isnull(sum(BuiltAreaScrNtDn),0) as BuiltAreaScrNtDn, " & vbCrLf & _
                           " isnull(sum(PlotAreaScrNtDn),0) as PlotAreaScrNtDn, " & vbCrLf & _
                           " isnull(sum(Rejected),0) as Rejected, " & vbCrLf & _
                           " isnull(sum(SancAreaRejected),0) as SancAreaRejected, " & vbCrLf & _
                           " isnull(sum(BuiltAreaRejected),0) as BuiltAreaRejected, " & vbCrLf & _
                           " isnull(sum(PlotAreaRejected),0) as PlotAreaRejected, " & vbCrLf & _
                           " isnull(sum(Approved),0) as Approved, " & vbCrLf & _
                           " isnull(sum(SancAreaApproved),0) as SancAreaApproved, " & vbCrLf & _
                           " isnull(sum(BuiltAreaApproved),0) as BuiltAreaApproved, " & vbCrLf & _
                           " isnull(sum(PlotAreaApproved),0) as PlotAreaApproved " & vbCrLf & _
                           " from vwSancSummAfterAutoRej where 1=1")


            ' The case subtype and area filters repeat those of the first query, with the same
            ' skip values.
            If CaseSubType <> "ALL" Then
                lsCommand1.Append(" AND CaseSubType in(").Append(SqlIdList(CaseSubType)).Append(")")
            End If

            If Trim(AreaCode) <> "" Then
                If AreaCode <> "-1" Then
                    lsCommand1.Append(" AND AreaCode in(").Append(SqlIdList(AreaCode)).Append(")")
                End If
            End If


            ' Mirrors the date choice made for the first query, so a change to one block has to be
            ' made to the other as well.
            If menFilterBy = enFiterType.SubDivisionLayoutDate Then
                If menDateBetween = enFiterDateType.Consultant_submitted Then
                    lsCommand1.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))
                ElseIf menDateBetween = enFiterDateType.Document_receive_in_corporation Then
                    lsCommand1.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "SubDivisionLayoutDate", " AND ", " BETWEEN "))
                End If

            Else
                If menDateBetween = enFiterDateType.Consultant_submitted Then
                    lsCommand1.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))
                ElseIf menDateBetween = enFiterDateType.Document_receive_in_corporation Then
                    lsCommand1.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "DocReceiveDate", " AND ", " BETWEEN "))
                End If
            End If

            ldtTbl2.TableName = "Tbl2"
            ldtTbl2 = clsDataAccessFunctions.GetData(lsCommand1.ToString(), "", Nothing, "TCDataSource").Tables(0)

            ' The name Tbl2 on the returned second table comes from this copy.
            ldtTblUnion = ldtTbl2.Copy
            ldtTblUnion.TableName = "Tbl2"

            ' Both tables are added as copies because a DataTable can belong to only one DataSet
            ' at a time, and the originals still belong to the DataSets returned by GetData.
            ' Callers can read them as Tables(0) or "Tbl1" and Tables(1) or "Tbl2".
            ldsTable1.Tables.Add(ldtTbl1.Copy)
            ldsTable1.Tables.Add(ldtTblUnion)

            Return ldsTable1

        Catch ex As Exception

            ' Errors from either query land here and are logged under the method label
            ' GetDCRStatusWithDate. The function then returns Nothing.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetDCRStatusWithDate", ex.Message)

        Finally

            lsCommand = Nothing
            lsCommand1 = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Totals for cases that passed the rules or were approved, with sanctioned, built and plot
    ''' area and slab sums. msCondition does two jobs. The exact value "InwardDate" picks
    ''' vwAreaPassInRules and any other value picks vwAreaApproved. In both cases msCondition is
    ''' also the column name given to the date range filter, so it must name a date column present
    ''' in the chosen view.
    ''' </summary>
    Public Function GetScrutinizedArea(Optional ByVal pdtFromDate As DateTime = #1/1/1900#, _
                                      Optional ByVal pdtToDate As DateTime = #1/1/1900#, _
                                        Optional ByVal CaseSubType As String = "ALL", _
                                            Optional ByVal AreaCode As String = "-1", _
                                            Optional ByVal msCondition As String = "InwardDate") As DataSet
        ' There is no Try block, so query or connection errors reach the caller instead of being
        ' logged. The 1/1/1900 end-date default is also passed on unchanged rather than replaced
        ' with the current time.
        Dim lsCommand As StringBuilder = New StringBuilder()
        If msCondition = "InwardDate" Then
            lsCommand.Append(" select isnull(Sum(TotRec),0) as TotRec, IsNull(Sum(PassInRules),0) as PassInRules, " & vbCrLf & _
                         " isnull(sum(SancAreaPassInRules),0) as SancAreaPassInRules, " & vbCrLf & _
                         " isnull(sum(BuiltAreaPassInRules),0) as BuiltAreaPassInRules, " & vbCrLf & _
                         " isnull(sum(PlotAreaPassInRules),0) as PlotAreaPassInRules, " & vbCrLf & _
                         " isnull(sum(TotalSlabPassInRule),0) as TotalSlabPassInRule " & vbCrLf & _
                         " from vwAreaPassInRules where 1=1")

            If CaseSubType <> "ALL" Then
                lsCommand.Append(" AND CaseSubType in(").Append(SqlIdList(CaseSubType)).Append(")")
            End If

            ' After trimming, "-1" and "0" both mean all areas, while a blank AreaCode is not
            ' skipped and goes to SqlIdList.
            If Trim(AreaCode) <> "-1" Then
                If Trim(AreaCode) <> "0" Then
                    lsCommand.Append(" AND AreaCode in (").Append(SqlIdList(AreaCode)).Append(")")
                End If
            End If
            lsCommand.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, msCondition, " AND ", " BETWEEN "))

        Else
            ' The approved branch returns Approved and TotalSlab instead of PassInRules and
            ' TotalSlabPassInRule. A caller reading columns by name must know which msCondition it
            ' passed.
            lsCommand.Append(" select isnull(Sum(TotRec),0) as TotRec, IsNull(Sum(Approved),0) as Approved , " & vbCrLf & _
                        " isnull(sum(SancAreaApproved),0) as SancAreaApproved, " & vbCrLf & _
                        " isnull(sum(BuiltAreaApproved),0) as BuiltAreaApproved, " & vbCrLf & _
                        " isnull(sum(PlotAreaApproved),0) as PlotAreaApproved, " & vbCrLf & _
                        " isnull(sum(TotalSlab),0) as TotalSlab " & vbCrLf & _
                        " from vwAreaApproved where 1=1")

            If CaseSubType <> "ALL" Then
                lsCommand.Append(" AND CaseSubType in(").Append(SqlIdList(CaseSubType)).Append(")")
            End If

            If Trim(AreaCode) <> "-1" Then
                If Trim(AreaCode) <> "0" Then
                    lsCommand.Append(" AND AreaCode in (").Append(SqlIdList(AreaCode)).Append(")")
                End If
            End If
            lsCommand.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, msCondition, " AND ", " BETWEEN "))

        End If

        Return clsDataAccessFunctions.GetData(lsCommand.ToString(), "", Nothing, "TCDataSource")

    End Function

    ''' <summary>
    ''' Same structure and filter rules as GetScrutinizedArea, but reading the built-up views
    ''' vwAreaBUPassInRules and vwAreaBUApproved. The column names match GetScrutinizedArea's for
    ''' each msCondition, so callers can consume both alike.
    ''' </summary>
    Public Function GetScrutinizedBuiltupArea(Optional ByVal pdtFromDate As DateTime = #1/1/1900#, _
                                      Optional ByVal pdtToDate As DateTime = #1/1/1900#, _
                                        Optional ByVal CaseSubType As String = "ALL", _
                                            Optional ByVal AreaCode As String = "-1", _
                                            Optional ByVal msCondition As String = "InwardDate") As DataSet
        Dim lsCommand As StringBuilder = New StringBuilder()
        If msCondition = "InwardDate" Then
            lsCommand.Append(" select isnull(Sum(TotRec),0) as TotRec, IsNull(Sum(PassInRules),0) as PassInRules, " & vbCrLf & _
                         " isnull(sum(SancAreaPassInRules),0) as SancAreaPassInRules, " & vbCrLf & _
                         " isnull(sum(BuiltAreaPassInRules),0) as BuiltAreaPassInRules, " & vbCrLf & _
                         " isnull(sum(PlotAreaPassInRules),0) as PlotAreaPassInRules, " & vbCrLf & _
                         " isnull(sum(TotalSlabPassInRule),0) as TotalSlabPassInRule " & vbCrLf & _
                         " from vwAreaBUPassInRules where 1=1")

            If CaseSubType <> "ALL" Then
                lsCommand.Append(" AND CaseSubType in(").Append(SqlIdList(CaseSubType)).Append(")")
            End If

            If Trim(AreaCode) <> "-1" Then
                If Trim(AreaCode) <> "0" Then
                    lsCommand.Append(" AND AreaCode in (").Append(SqlIdList(AreaCode)).Append(")")
                End If
            End If
            lsCommand.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, msCondition, " AND ", " BETWEEN "))

        Else
            lsCommand.Append(" select isnull(Sum(TotRec),0) as TotRec, IsNull(Sum(Approved),0) as Approved , " & vbCrLf & _
                        " isnull(sum(SancAreaApproved),0) as SancAreaApproved, " & vbCrLf & _
                        " isnull(sum(BuiltAreaApproved),0) as BuiltAreaApproved, " & vbCrLf & _
                        " isnull(sum(PlotAreaApproved),0) as PlotAreaApproved, " & vbCrLf & _
                        " isnull(sum(TotalSlab),0) as TotalSlab " & vbCrLf & _
                        " from vwAreaBUApproved where 1=1")

            If CaseSubType <> "ALL" Then
                lsCommand.Append(" AND CaseSubType in(").Append(SqlIdList(CaseSubType)).Append(")")
            End If

            If Trim(AreaCode) <> "-1" Then
                If Trim(AreaCode) <> "0" Then
                    lsCommand.Append(" AND AreaCode in (").Append(SqlIdList(AreaCode)).Append(")")
                End If
            End If
            lsCommand.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, msCondition, " AND ", " BETWEEN "))

        End If

        Return clsDataAccessFunctions.GetData(lsCommand.ToString(), "", Nothing, "TCDataSource")

    End Function
    ''' <summary>
    ''' Weekly file counts between two dates, computed by the database function
    ''' DBO.GetAllWeeksInMonth and summed per week.
    ''' </summary>
    Public Function GetWeeklyReport(ByVal dFromDate As Date, ByVal ToDate As Date) As DataSet
        Dim lsCommand As String
        Dim lsCondition As String
        Try
            ' Bracketed aliases allow spaces in the column names. Callers must refer to "Total
            ' Files", "Not Formated" and "Pre Formated" exactly as spelled.
            lsCommand = " Select week, Sum (Total) as [Total Files], Sum (NotCheck) as [Not Formated] , Sum (Correct) as [Pre Formated] "
            ' Both dates are turned into SQL literals by clsEnums.GetQuote with False as its
            ' second argument and passed as the function's two arguments. Rows are grouped and
            ' ordered by the week column it returns.
            lsCommand = lsCommand & " From DBO.GetAllWeeksInMonth(" & clsEnums.GetQuote(dFromDate, False) & "," & clsEnums.GetQuote(ToDate, False) & ") Group By week Order By Week "
            Return clsDataAccessFunctions.GetData(lsCommand.ToString(), "", Nothing, "TCDataSource")
        Catch ex As Exception
            ' This method logs through clsFunctions.ErrorLog under the RALNETEC.BPAMS.Report
            ' label, and after logging it returns Nothing.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetWeeklyReport", ex.Message)
        End Try

    End Function

End Class
