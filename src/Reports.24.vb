Imports RALNETEC.DataAccess

Partial Public Class Reports

#Region "/***Zone Wise Fee Collection ***/"
    ''' <summary>
    ''' Builds and runs two report queries, each returning a DataSet from
    ''' clsDataAccessFunctions.GetData against "TCDataSource". GetHeadWiseFeeCollection totals
    ''' positive budget-detail amounts, record counts and challan area per budget head. Its SQL text
    ''' depends on the data source type (SQL or ORACLE), on whether child heads are reported
    ''' separately or rolled up under their parent, and, on Oracle, on whether only paid challans
    ''' are wanted. GetFileStatus sums pending-work counters from vw_FileStatus per zone within an
    ''' inward-date range. Both methods log any exception through clsFunctions.ErrorLog and then
    ''' return Nothing instead of rethrowing.
    ''' </summary>
    Public Function GetHeadWiseFeeCollection(Optional ByVal pdtFromDate As DateTime = #1/1/2004#, Optional ByVal pdtToDate As DateTime = #1/1/1900#, Optional ByVal msBudgetID As String = "All", Optional ByVal msFilterOn As String = "VerificationDate", Optional ByVal ChallanStatus As ChallanPaymentStatus = ChallanPaymentStatus.ALL, Optional ByVal menBudgetHeadType As BudgetHeadType = BudgetHeadType.WithChild, Optional ByVal psPaymentMode As String = "", Optional ByVal psZoneId As String = "", Optional ByVal piChallanId As Integer = 0, Optional ByVal msChallanType As String = "", Optional ByVal pimsQuery As String = "") As DataSet
        Dim lsSQL As New Text.StringBuilder
        Try
            ' The upper-cased data source type picks the SQL dialect. A type other than SQL or
            ' ORACLE matches no Case, so the function ends without a Return and yields Nothing.
            Select Case UCase(clsDataAccessFunctions.GetDataSourceType())
                Case "SQL"
                    If menBudgetHeadType = BudgetHeadType.WithChild Then
                        ' WithChild reports each budget head on its own row. The "where Amount >
                        ' 0" clause stays first so every later filter can start with " And", and
                        ' zero or negative detail rows are never counted. count(BT.ChallanId)
                        ' counts joined detail rows, so a challan with two heads adds one to each
                        ' head's NoOfRec.
                        lsSQL.Append(" SELECT  A.ID,A.Description, A.Id, count(BT.ChallanId) as NoOfRec, Sum(Area) as ChallanArea, " & vbCrLf & _
                                     " sum(Amount) as TotAmount " & vbCrLf & _
                                     " from BPTMC_ChallanBudgetDetails CB " & vbCrLf & _
                                     " inner join BPTMC_BudgetMaster A ON A.Id=CB.BudgetId " & vbCrLf & _
                                     " inner join BPTMC_TemplateChallan BT ON CB.ChallanId=BT.ChallanId " & vbCrLf & _
                                     " Left Outer join BPPMC_TemplateProposals Prop ON Prop.ProposalId=BT.ProposalId " & vbCrLf & _
                                     " where Amount > 0 ")

                        ' The status filter compares one integer, the enum's underlying value. ALL
                        ' leaves out the clause, so challans in every status are included.
                        If Not ChallanStatus = ChallanPaymentStatus.ALL Then
                            lsSQL.Append(" And BT.ChallanStatus In (" & CInt(ChallanStatus) & ")")
                        End If

                        ' Only the challan type has its single quotes doubled, which lets a value
                        ' containing an apostrophe survive inside the quoted literal.
                        If Not Trim(msChallanType) = "" Then
                            lsSQL.Append(" And BT.ChallanType ='" & msChallanType.Replace("'", "''") & "'")
                        End If
                        ' Zero or a negative value means no challan filter, because only a
                        ' positive id adds the equality.
                        If piChallanId > 0 Then
                            lsSQL.Append(" And BT.ChallanId =" & piChallanId & "")
                        End If
                        If Not Trim(psPaymentMode) = "" Then
                            ' psPaymentMode goes inside IN (...) exactly as passed. The caller
                            ' must supply a ready list, with quotes if the column holds text.
                            lsSQL.Append(" And BT.PaymentMode In (" & psPaymentMode & ")")
                        End If
                        If Not Trim(psZoneId) = "" Then
                            ' psZoneId is a comma-separated list matched against the proposal's
                            ' AreaCode. Proposals come from a left join, so with this filter set,
                            ' challans without a proposal have a NULL AreaCode and drop out.
                            lsSQL.Append(" And Prop.AreaCode In (" & psZoneId & ")")
                        End If
                        ' pimsQuery is appended raw after the other conditions, so it must begin
                        ' with its own connector such as " And ..." to keep the WHERE clause
                        ' valid.
                        If Not Trim(pimsQuery) = "" Then
                            lsSQL.Append(pimsQuery).Append(" ")
                        End If
                        ' "All" is compared case-sensitively. Any other text is treated as an id
                        ' list for IN, so the caller must not pass an empty string here.
                        If Not msBudgetID = "All" Then
                            lsSQL.Append(" And A.ID In (" & msBudgetID & ")")
                        End If
                        ' 1/1/1900 is the "no date range" sentinel, and the empty Then branch
                        ' skips the filter. With the default from-date of 1/1/2004, any real
                        ' to-date yields BETWEEN that start and the to-date, inclusive at both
                        ' ends.
                        If pdtToDate = #1/1/1900# Then
                        Else
                            lsSQL.Append(" AND BT." & msFilterOn & " Between '" & SqlDateText(pdtFromDate) & "' AND '" & SqlDateText(pdtToDate) & "'")
                        End If
                        ' Grouping by Id and Description gives one row per head, with rows ordered
                        ' alphabetically for the report.
                        lsSQL.Append(" group by A.Id,A.Description order by A.Description")
                    Else
                        ' This rolled-up variant maps each head to a group through Mst1. If
                        ' ParentID is 0, the head is its own group; otherwise it is grouped under
                        ' ParentID. For example, head 12 with ParentID 5 and head 5 with ParentID
                        ' 0 both total under Mst1.Id 5.
                        lsSQL.Append(" SELECT  Mst1.ID,Mst1.Description, Mst1.Id, count(BT.ChallanId) as NoOfRec, Sum(Area) as ChallanArea," & vbCrLf & _
                                     " sum(Amount) as TotAmount " & vbCrLf & _
                                     " from BPTMC_ChallanBudgetDetails CB " & vbCrLf & _
                                     " inner join BPTMC_BudgetMaster A ON A.Id=CB.BudgetId " & vbCrLf & _
                                     " Left Outer Join BPTMC_BudgetMaster Mst1 On Mst1.Id = Case A.ParentID WHEN 0 THEN  A.ID ELSE A.ParentID  END " & vbCrLf & _
                                     " inner join BPTMC_TemplateChallan BT ON CB.ChallanId=BT.ChallanId " & vbCrLf & _
                                     " Left Outer join BPPMC_TemplateProposals Prop ON Prop.ProposalId=BT.ProposalId " & vbCrLf & _
                                     " Where Amount > 0 ")

                        If Not ChallanStatus = ChallanPaymentStatus.ALL Then
                            lsSQL.Append(" And BT.ChallanStatus In (" & CInt(ChallanStatus) & ")")
                        End If

                        If Not Trim(msChallanType) = "" Then
                            lsSQL.Append(" And BT.ChallanType ='" & msChallanType.Replace("'", "''") & "'")
                        End If
                        If piChallanId > 0 Then
                            lsSQL.Append(" And BT.ChallanId =" & piChallanId & "")
                        End If
                        ' In the rolled-up mode the id list is matched against ParentId, so
                        ' passing 5 selects the children of head 5. A top-level head, whose
                        ' ParentID is 0, matches only if 0 is in the list.
                        If Not msBudgetID = "All" Then
                            lsSQL.Append(" And A.ParentId In (" & msBudgetID & ")")
                        End If
                        If Not Trim(psPaymentMode) = "" Then
                            lsSQL.Append(" And BT.PaymentMode In (" & psPaymentMode & ")")
                        End If
                        If Not Trim(psZoneId) = "" Then
                            lsSQL.Append(" And Prop.AreaCode In (" & psZoneId & ")")
                        End If
                        If Not Trim(pimsQuery) = "" Then
                            lsSQL.Append(pimsQuery).Append(" ")
                        End If
                        ' This date filter is the same as in the WithChild branch. msFilterOn must
                        ' name a column of BT, since it is spliced directly after "BT.".
                        If pdtToDate = #1/1/1900# Then
                        Else
                            lsSQL.Append(" AND BT." & msFilterOn & " Between '" & SqlDateText(pdtFromDate) & "' AND '" & SqlDateText(pdtToDate) & "'")
                        End If
                        ' Grouping uses the mapped parent (Mst1) rather than A, which merges all
                        ' children of one parent into a single row.
                        lsSQL.Append(" group by Mst1.Id,Mst1.Description order by Mst1.Description")
                    End If
                    ' GetData receives the finished text; its two middle arguments are left at
                    ' their defaults.
                    Return clsDataAccessFunctions.GetData(lsSQL.ToString, , , "TCDataSource")
                Case "ORACLE"
                    If menBudgetHeadType = BudgetHeadType.WithChild Then
                        ' On Oracle, the paid case gets its own query that inner-joins
                        ' BPTMC_RECONCILCHALLAN, so only challans with a reconciliation row are
                        ' counted. Every other status uses the query without that join.
                        If ChallanStatus = ChallanPaymentStatus.PAID Then
                            lsSQL.Append(" SELECT  A.ID,A.Description, A.Id, count(BT.ChallanId) as NoOfRec, Sum(Area) as ChallanArea," & vbCrLf & _
                                         " sum(Amount) as TotAmount " & vbCrLf & _
                                         " from BPTMC_ChallanBudgetDetails CB " & vbCrLf & _
                                         " inner join BPTMC_BudgetMaster A ON A.Id=CB.BudgetId " & vbCrLf & _
                                         " inner join BPTMC_TemplateChallan BT ON CB.ChallanId=BT.ChallanId " & vbCrLf & _
                                         " inner join BPTMC_RECONCILCHALLAN RC ON RC.ChallanId=BT.ChallanId " & vbCrLf & _
                                         " Left Outer join BPPMC_TemplateProposals Prop ON Prop.ProposalId=BT.ProposalId " & vbCrLf & _
                                         " where Amount > 0 ")
                            ' In this branch ChallanStatus is PAID, so the status clause is always
                            ' added.
                            If Not ChallanStatus = ChallanPaymentStatus.ALL Then
                                lsSQL.Append(" And BT.ChallanStatus In (" & CInt(ChallanStatus) & ")")
                            End If
                            If piChallanId > 0 Then
                                lsSQL.Append(" And BT.ChallanId =" & piChallanId & "")
                            End If
                            If Not Trim(psPaymentMode) = "" Then
                                ' A trimmed value longer than one character is taken as a ready IN
                                ' list and appended verbatim. A single character is wrapped in
                                ' quotes with apostrophes doubled, so "C" becomes In ('C').
                                If Trim(psPaymentMode).Length > 1 Then
                                    lsSQL.Append(" And PaymentMode In (" & psPaymentMode & ")")
                                Else
                                    lsSQL.Append(" And PaymentMode In ('" & psPaymentMode.Replace("'", "''") & "')")
                                End If
                            End If
                            If Not msBudgetID = "All" Then
                                lsSQL.Append(" And A.ID In (" & msBudgetID & ")")
                            End If
                            If Not Trim(psZoneId) = "" Then
                                lsSQL.Append(" And Prop.AreaCode In (" & psZoneId & ")")
                            End If
                            If Not Trim(pimsQuery) = "" Then
                                lsSQL.Append(pimsQuery).Append(" ")
                            End If
                            'PayOrder Table Column
                            msFilterOn = " ReconcileDate "
                            ' The caller's msFilterOn is replaced just above, so paid Oracle
                            ' queries always range over BT. ReconcileDate, whatever column was
                            ' requested.
                            If pdtToDate = #1/1/1900# Then
                            Else
                                ' Oracle needs explicit TO_DATE conversion. Both bounds are
                                ' formatted with the invariant culture as yyyy-MM-dd HH:mm:ss to
                                ' match the 'YYYY-MM-DD HH24:MI:SS' mask regardless of the
                                ' server's regional settings. Because the time part is kept, a
                                ' to-date at midnight excludes later times on that day.
                                lsSQL.Append(" AND BT." & msFilterOn & " Between TO_DATE('" & pdtFromDate.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "','YYYY-MM-DD HH24:MI:SS') AND TO_DATE('" & pdtToDate.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "','YYYY-MM-DD HH24:MI:SS')")
                            End If
                            lsSQL.Append(" group by A.Id,A.Description order by A.Description")
                        Else
                            ' For non-paid statuses the query has no reconciliation join, and the
                            ' caller's msFilterOn column is used unchanged.
                            lsSQL.Append(" SELECT  A.ID,A.Description, A.Id, count(BT.ChallanId) as NoOfRec, Sum(Area) as ChallanArea," & vbCrLf & _
                                         " sum(Amount) as TotAmount " & vbCrLf & _
                                         " from BPTMC_ChallanBudgetDetails CB " & vbCrLf & _
                                         " inner join BPTMC_BudgetMaster A ON A.Id=CB.BudgetId " & vbCrLf & _
                                         " inner join BPTMC_TemplateChallan BT ON CB.ChallanId=BT.ChallanId " & vbCrLf & _
                                         " Left Outer join BPPMC_TemplateProposals Prop ON Prop.ProposalId=BT.ProposalId " & vbCrLf & _
                                         " where Amount > 0 ")
                            If Not ChallanStatus = ChallanPaymentStatus.ALL Then
                                lsSQL.Append(" And BT.ChallanStatus In (" & CInt(ChallanStatus) & ")")
                            End If
                            If piChallanId > 0 Then
                                lsSQL.Append(" And BT.ChallanId =" & piChallanId & "")
                            End If
                            If Not Trim(psPaymentMode) = "" Then
                                If Trim(psPaymentMode).Length > 1 Then
                                    lsSQL.Append(" And PaymentMode In (" & psPaymentMode & ")")
                                Else
                                    lsSQL.Append(" And PaymentMode In ('" & psPaymentMode.Replace("'", "''") & "')")
                                End If
                            End If
                            If Not msBudgetID = "All" Then
                                lsSQL.Append(" And A.ID In (" & msBudgetID & ")")
                            End If
                            If Not Trim(psZoneId) = "" Then
                                lsSQL.Append(" And Prop.AreaCode In (" & psZoneId & ")")
                            End If
                            If Not Trim(pimsQuery) = "" Then
                                lsSQL.Append(pimsQuery).Append(" ")
                            End If
                            If pdtToDate = #1/1/1900# Then
                            Else
                                lsSQL.Append(" AND BT." & msFilterOn & " Between TO_DATE('" & pdtFromDate.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "','YYYY-MM-DD HH24:MI:SS') AND TO_DATE('" & pdtToDate.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "','YYYY-MM-DD HH24:MI:SS')")
                            End If
                            lsSQL.Append(" group by A.Id,A.Description order by A.Description")
                        End If
                    Else
                        If ChallanStatus = ChallanPaymentStatus.PAID Then
                            ' This is the rolled-up, paid-only Oracle query. It combines the
                            ' parent mapping through Mst1 with the reconciliation inner join, so
                            ' results are grouped by parent head and limited to reconciled
                            ' challans.
                            lsSQL.Append(" SELECT  Mst1.ID,Mst1.Description, Mst1.Id, count(BT.ChallanId) as NoOfRec, Sum(Area) as ChallanArea," & vbCrLf & _
                                         " sum(Amount) as TotAmount " & vbCrLf & _
                                         " from BPTMC_ChallanBudgetDetails CB " & vbCrLf & _
                                         " inner join BPTMC_BudgetMaster A ON A.Id=CB.BudgetId " & vbCrLf & _
                                         " Left Outer Join BPTMC_BudgetMaster Mst1 On Mst1.Id = Case A.ParentID WHEN 0 THEN  A.ID ELSE A.ParentID  END " & vbCrLf & _
                                         " inner join BPTMC_TemplateChallan BT ON CB.ChallanId=BT.ChallanId " & vbCrLf & _
                                         " inner join BPTMC_RECONCILCHALLAN RC ON RC.ChallanId=BT.ChallanId " & vbCrLf & _
                                         " Left Outer join BPPMC_TemplateProposals Prop ON Prop.ProposalId=BT.ProposalId " & vbCrLf & _
                                         " Where Amount > 0 ")
                            If Not ChallanStatus = ChallanPaymentStatus.ALL Then
                                lsSQL.Append(" And BT.ChallanStatus In (" & CInt(ChallanStatus) & ")")
                            End If
                            If piChallanId > 0 Then
                                lsSQL.Append(" And BT.ChallanId =" & piChallanId & "")
                            End If
                            ' As in the SQL rolled-up branch, the budget list filters on ParentId,
                            ' not on the head's own id.
                            If Not msBudgetID = "All" Then
                                lsSQL.Append(" And A.ParentId In (" & msBudgetID & ")")
                            End If
                            If Not Trim(psZoneId) = "" Then
                                lsSQL.Append(" And Prop.AreaCode In (" & psZoneId & ")")
                            End If
                            ' Payment-mode handling is the same as in the WithChild branches. It
                            ' is placed after the zone filter here, which changes only the text
                            ' order, not the result, because all conditions are joined with AND.
                            If Not Trim(psPaymentMode) = "" Then
                                If Trim(psPaymentMode).Length > 1 Then
                                    lsSQL.Append(" And PaymentMode In (" & psPaymentMode & ")")
                                Else
                                    lsSQL.Append(" And PaymentMode In ('" & psPaymentMode.Replace("'", "''") & "')")
                                End If
                            End If
                            If Not Trim(pimsQuery) = "" Then
                                lsSQL.Append(pimsQuery).Append(" ")
                            End If
                            'PayOrder Table Column
                            msFilterOn = " ReconcileDate "
                            If pdtToDate = #1/1/1900# Then
                            Else
                                lsSQL.Append(" AND BT." & msFilterOn & " Between TO_DATE('" & pdtFromDate.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "','YYYY-MM-DD HH24:MI:SS') AND TO_DATE('" & pdtToDate.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "','YYYY-MM-DD HH24:MI:SS')")
                            End If
                            lsSQL.Append(" group by Mst1.Id,Mst1.Description order by Mst1.Description")
                        Else
                            ' This is the rolled-up Oracle query for any status other than paid.
                            ' It keeps the caller's date column and has no reconciliation join.
                            lsSQL.Append(" SELECT  Mst1.ID,Mst1.Description, Mst1.Id, count(BT.ChallanId) as NoOfRec, Sum(Area) as ChallanArea," & vbCrLf & _
                                         " sum(Amount) as TotAmount " & vbCrLf & _
                                         " from BPTMC_ChallanBudgetDetails CB " & vbCrLf & _
                                         " inner join BPTMC_BudgetMaster A ON A.Id=CB.BudgetId " & vbCrLf & _
                                         " Left Outer Join BPTMC_BudgetMaster Mst1 On Mst1.Id = Case A.ParentID WHEN 0 THEN  A.ID ELSE A.ParentID  END " & vbCrLf & _
                                         " inner join BPTMC_TemplateChallan BT ON CB.ChallanId=BT.ChallanId " & vbCrLf & _
                                         " Left Outer join BPPMC_TemplateProposals Prop ON Prop.ProposalId=BT.ProposalId " & vbCrLf & _
                                         " Where Amount > 0 ")
                            If Not ChallanStatus = ChallanPaymentStatus.ALL Then
                                lsSQL.Append(" And BT.ChallanStatus In (" & CInt(ChallanStatus) & ")")
                            End If
                            If piChallanId > 0 Then
                                lsSQL.Append(" And BT.ChallanId =" & piChallanId & "")
                            End If
                            If Not msBudgetID = "All" Then
                                lsSQL.Append(" And A.ParentId In (" & msBudgetID & ")")
                            End If
                            If Not Trim(psZoneId) = "" Then
                                lsSQL.Append(" And Prop.AreaCode In (" & psZoneId & ")")
                            End If
                            If Not Trim(psPaymentMode) = "" Then
                                If Trim(psPaymentMode).Length > 1 Then
                                    lsSQL.Append(" And PaymentMode In (" & psPaymentMode & ")")
                                Else
                                    lsSQL.Append(" And PaymentMode In ('" & psPaymentMode.Replace("'", "''") & "')")
                                End If
                            End If
                            If Not Trim(pimsQuery) = "" Then
                                lsSQL.Append(pimsQuery).Append(" ")
                            End If
                            If pdtToDate = #1/1/1900# Then
                            Else
                                ' Here the range uses the caller's msFilterOn, because the
                                ' ReconcileDate override happens only in the paid branches.
                                lsSQL.Append(" AND BT." & msFilterOn & " Between TO_DATE('" & pdtFromDate.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "','YYYY-MM-DD HH24:MI:SS') AND TO_DATE('" & pdtToDate.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "','YYYY-MM-DD HH24:MI:SS')")
                            End If
                            lsSQL.Append(" group by Mst1.Id,Mst1.Description order by Mst1.Description")
                        End If
                    End If
                    ' Oracle and SQL share the same GetData call. The dialect matters only in the
                    ' SQL text built above.
                    Return clsDataAccessFunctions.GetData(lsSQL.ToString, , , "TCDataSource")
            End Select
        Catch ex As Exception
            ' On any exception the message is logged with today's date. Execution then falls out
            ' of the function, so callers receive Nothing and must check for it.
            clsFunctions.ErrorLog(Today(), "SeBPAMS.Reports", "Reports", "GetHeadWiseFeeCollection", ex.Message)
        Finally
            ' Return has already evaluated GetData before Finally runs, so clearing the builder
            ' here does not affect the returned DataSet.
            lsSQL = Nothing
        End Try
    End Function
#End Region

#Region "/***FileStatusReport ***/"
    ''' <summary>
    ''' Sums the file-status counters per zone for files inwarded in a date range. Numeric filters
    ''' are zero-means-all, and the string filters use "ALL" for no filter.
    ''' </summary>
    Public Function GetFileStatus(Optional ByVal pdtFromDate As DateTime = #1/1/2004#, Optional ByVal pdtToDate As DateTime = #1/1/1900#, Optional ByVal piZone As Integer = Nothing, Optional ByVal piWard As Integer = Nothing, Optional ByVal psCaseType As String = "ALL", Optional ByVal psProposalType As String = "ALL", Optional ByVal psSanctioned As String = "ALL", Optional ByVal psZone As String = "ALL", Optional ByVal psWard As String = "ALL", Optional ByVal psNorReSub As String = "0") As DataSet
        Dim lsSQL As New Text.StringBuilder
        Try
            ' The location table is qualified with msDataBaseName and DBUser. It is joined twice:
            ' RL supplies the zone name, and RL1 by WardID is an inner join, so rows whose ward
            ' has no location entry drop out. "Where 1=1" lets every later filter start with AND.
            lsSQL.Append(" select  " & vbCrLf & _
                         " sum(TotalInward) as TotalInward,sum(DwgScrutinyPending) as DwgScrutinyPending," & vbCrLf & _
                         " sum(DocumentPending) as DocumentPending ,sum(DocumentVerifiedPending) as DocumentVerifiedPending ,sum(SiteVisitPending) as SiteVisitPending," & vbCrLf & _
                         " sum(DrawingVerifiedPending) as DrawingVerifiedPending, AreaCode, RL.LocationName as ZoneName " & vbCrLf & _
                         " From vw_FileStatus VW Inner Join " & msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Record$Location RL " & vbCrLf & _
                         " On RL.LocationID=VW.AreaCode Inner Join " & msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Record$Location RL1 " & vbCrLf & _
                         " On RL1.LocationID=VW.WardID  Where 1=1 ")

            Dim ilDays As Integer

            ' Unlike the fee report, the 1900 sentinel does not skip the date range here. It is
            ' replaced by the current time, so the range filter always runs, from 1/1/2004 up to
            ' now by default.
            If pdtToDate = #1/1/1900# Then
                pdtToDate = Now
            End If


            ' piZone defaults to Nothing, which is 0 for Integer, so zero means no zone filter.
            ' This check is separate from psZone, and both can apply together.
            If Not piZone = 0 Then
                lsSQL.Append(" AND VW.AreaCode = ").Append(piZone)
            End If

            If Not piWard = 0 Then
                lsSQL.Append(" AND VW.WardID = ").Append(piWard)
            End If

            ' Case type, proposal type, sub-type, zone and ward strings are appended without
            ' quotes, so each must be numeric text.
            If Not psCaseType = "ALL" Then
                lsSQL.Append(" And CaseType=").Append(psCaseType)
            End If

            If Not psProposalType = "ALL" Then
                lsSQL.Append(" And ProposalType=").Append(psProposalType)
            End If

            ' psSanctioned filters CaseSubType and also sets ilDays.
            If Not psSanctioned = "ALL" Then
                lsSQL.Append(" And CaseSubType=").Append(psSanctioned)
                ' Select Case compares the string with integer cases, so "0", "1" and "2" give 3,
                ' 30 and 60 days. Any other numeric text leaves ilDays at 0. Non-numeric text
                ' other than "ALL" raises a cast error, which the Catch logs before the method
                ' returns Nothing.
                Select Case psSanctioned
                    Case 0
                        ilDays = 3
                    Case 1
                        ilDays = 30
                    Case 2
                        ilDays = 60
                End Select
            End If

            If Not psZone = "ALL" Then
                lsSQL.Append(" And AreaCode=").Append(psZone)
            End If

            If Not psWard = "ALL" Then
                lsSQL.Append(" And WardId=").Append(psWard)
            End If

            ' clsEnums.GetDateRangeFilteration supplies the InwardDate range condition, with " AND
            ' " as its connector and " BETWEEN " as its operator.
            lsSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))
            ' Grouping by AreaCode and zone name gives one summed row per zone. Ward filters only
            ' narrow which rows feed the sums.
            lsSQL.Append(" Group by VW.AreaCode, RL.LocationName  ")
            lsSQL.Append(" order by RL.LocationName ")

            ' As in the fee report, GetData runs the text against "TCDataSource".
            Return clsDataAccessFunctions.GetData(lsSQL.ToString, , , "TCDataSource")

        Catch ex As Exception
            ' Errors are logged under this method's name. Control then falls through, so the
            ' function returns Nothing.
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "Reports", "GetFileStatus", ex.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function
#End Region

End Class
