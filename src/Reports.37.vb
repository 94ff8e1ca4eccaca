Imports RALNETEC.DataAccess
Partial Public Class Reports

    ''' <summary>
    ''' Builds a budget and challan report query as text for the database kind that
    ''' clsDataAccessFunctions reports, runs it, and returns the DataSet. Every filter has an "all"
    ''' value that skips its condition: "ALL" in any letter case for the three type lists, exactly
    ''' "ALL" for the file number, exactly "All" for budget IDs, 0 for proposal status and
    ''' ChallanPaymentStatus.ALL for payment status. menBudgetHeadType chooses between one row per
    ''' challan head line (WithChild) and rows rolled up to the parent head with summed amounts.
    ''' Failures inside the Try are logged, and the method then returns Nothing instead of throwing.
    ''' </summary>
    Public Function B_GetBudgetDetailsNew(Optional ByVal sApplicationTyp As String = "ALL", Optional ByVal sCaseType As String = "ALL", Optional ByVal psProjectType As String = "ALL", Optional ByVal sFileNo As String = "ALL", Optional ByVal piProposalStatus As Integer = 0, Optional ByVal iPaymentStatus As ChallanPaymentStatus = ChallanPaymentStatus.ALL, Optional ByVal psBudgetID As String = "All", Optional ByVal pdtFromDate As DateTime = #1/1/1900#, Optional ByVal pdtToDate As DateTime = #1/1/1900#, Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING, Optional ByVal msFilterOn As DateType = DateType.PaymentDate, Optional ByVal menBudgetHeadType As BudgetHeadType = BudgetHeadType.WithChild) As DataSet

        ' Exactly one of the six query builders below sets this. It stays Nothing when the data
        ' source is not SQL, ORACLE or DB2.
        Dim sSqlString As String
        ' This stays Nothing unless GetData completes, and that is what a caller receives after a
        ' logged failure.
        Dim dSet As DataSet
        ' The Catch clause below binds the caught exception to this local variable.
        Dim Ex As Exception

        ' All work that can throw is inside this block, including the budget ID and sort column
        ' checks. Bad input therefore ends in the error log and a Nothing result, not in an
        ' exception at the caller.
        Try
            ' Upper-casing makes the branch tests ignore how the configured type is written, so
            ' "Sql" matches "SQL". Any other value builds no query, so the ToString call before
            ' GetData fails on the unset string, and that failure is logged.
            Dim sDataSource As String = UCase(clsDataAccessFunctions.GetDataSourceType())
            ' This match is exact and case-sensitive. "All" skips the budget filter, but "ALL" or
            ' "all" goes to ToIdList, fails number parsing and ends in the logged-error path.
            If psBudgetID <> "All" Then
                ' The list is normalised once here so that every branch can paste it directly into
                ' an IN ( ... ) list. For example, " 12, 7" becomes "12,7".
                psBudgetID = ToIdList(psBudgetID)
            End If
            ' A column list containing characters outside the allowed set throws here, before any
            ' SQL text is built. Nothing comes back as an empty string.
            psSortOnColumn = ToSortColumns(psSortOnColumn)
            ' This is the SQL Server dialect: dbo-qualified scalar functions, Convert style 103
            ' for dd/mm/yyyy text, and Isnull for default values.
            If sDataSource = "SQL" Then
                ' WithChild returns one row per challan head line, carrying that head's own
                ' BudgetID. The Else branch maps each head to its parent and sums the amounts.
                If menBudgetHeadType = BudgetHeadType.WithChild Then
                    ' The CASE shows TEMPNO when Fileno is an empty string; a NULL Fileno does not
                    ' match '' and gives NULL. Locality and Location both come from
                    ' Record$Location, once through the creating office (RL) and once through the
                    ' proposal location (RL1). When there is no sanction row, CCNO is '' and
                    ' CCDate reads 01/01/1900. "Where 1 = 1" lets every later condition start with
                    ' " AND " whichever filters are present, and AmountByAuthority > 0 drops head
                    ' lines with a zero authority amount.
                    sSqlString = "SELECT CASE Prop.Fileno WHEN '' THEN TEMPNO ELSE Prop.Fileno END AS Fileno,RevisionNo, " & _
                                  "RL.LocationName as Locality, A.Description," & _
                                  "RL1.LocationName as Location, dbo.GetCaseType(Prop.ProposalId) as CaseType, " & _
                                  "dbo.GetApplicationType(Prop.ProposalId) as ProposalType, " & _
                                  "dbo.GetProjectType(Prop.ProposalId) as ProposedProject, " & _
                                  " Convert(varchar(11), proposaldate,103) as InwardDate, DeveloperName, " & _
                                  " PROP.OwnerName as OWNERNAME , ChallanNo , Prop.CreatedOfficeId, " & _
                                  "Isnull(SP.CCNO,'') as CCNO, Convert(varchar(11), Isnull(SP.CCDate,'01/01/1900'),103) as CCDate, " & _
                                  " Convert(varchar(11), ChallanDate,103) as ChallanDate,TotalAmountBySystem,TotalAmountByAuthority, " & _
                                  "AmountBySystem ,dbo.getPropertyAddress(Prop.ProposalID) as PropertyAddress, " & _
                                  " AmountByAuthority ,ChallanStatus,Prop.ProposalID as ProposalID,TC.ChallanID as ChallanID,BudgetID, " & _
                                  "PaymentMode, Isnull(Replace(P.Name,'$',' '),'') as ApplicantName, PaymentStatus  " & _
                                  "From B_ProposalChallans as TC Inner Join " & _
                                  "B_ProposalChallanHeads as BD On  " & _
                                  "TC.ChallanID = BD.ChallanID  Inner join B_MstBudgetHeads A ON A.Id=BD.BudgetId  " & _
                                  "Left Outer Join B_ProposalChallanReceipt as RC On " & _
                                  " RC.ChallanID = BD.ChallanID  Left Outer Join B_ProjectDetails as Prop On " & _
                                  "Prop.ProposalID = TC.ProposalID  " & _
                                  " Left Outer Join Record$Location as RL On RL.LocationId = Prop.CreatedOfficeId  " & _
                                  " Left Outer Join Record$Location as RL1 On RL1.LocationId = Prop.LocationId  " & _
                                  " Left Outer Join BP_SanctionDetails as SP On Prop.ProposalID = SP.ProposalID  " & _
                                  " Left Outer Join Person as P On P.PersonId = PROP.ApplicantId  " & _
                                  " Left Outer Join Message as Msg On Msg.MsgId = Prop.DocId " & _
                                  " Where 1 = 1 AND AmountByAuthority > 0 "
                    ' UCase makes "all", "All" and "ALL" all skip this filter. A comma marks a
                    ' list: the value goes through GetComma and its result is placed inside the IN
                    ' parentheses as returned. A single value is quoted with embedded apostrophes
                    ' doubled, so O'Neil becomes 'O''Neil'.
                    If UCase(sApplicationTyp) <> "ALL" Then
                        If InStr(1, sApplicationTyp, ",") > 0 Then
                            sApplicationTyp = GetComma(sApplicationTyp)
                            sSqlString = sSqlString & " AND PROP.ApplicationType  in (" & sApplicationTyp & ")"
                        Else
                            sSqlString = sSqlString & " AND PROP.ApplicationType ='" & Replace(sApplicationTyp, "'", "''") & "'"
                        End If
                    End If
                    ' Case type follows the same single-or-list rule as application type.
                    ' GetComma's result replaces sCaseType itself.
                    If UCase(sCaseType) <> "ALL" Then
                        If InStr(1, sCaseType, ",") > 0 Then
                            sCaseType = GetComma(sCaseType)
                            sSqlString = sSqlString & " AND PROP.CaseType  in (" & sCaseType & ")"
                        Else
                            sSqlString = sSqlString & " AND PROP.CaseType ='" & Replace(sCaseType, "'", "''") & "'"
                        End If
                    End If
                    ' Project type follows the same rule. Any value containing a comma, such as
                    ' "A,B", is treated as a list of two values.
                    If UCase(psProjectType) <> "ALL" Then
                        If InStr(1, psProjectType, ",") > 0 Then
                            psProjectType = GetComma(psProjectType)
                            sSqlString = sSqlString & " AND PROP.ProjectType in (" & psProjectType & ")"
                        Else
                            sSqlString = sSqlString & " AND PROP.ProjectType ='" & Replace(psProjectType, "'", "''") & "'"
                        End If
                    End If
                    ' This test is case-sensitive, unlike the type filters. A row qualifies if
                    ' either the permanent FileNo or the TempNo matches, which mirrors the CASE in
                    ' the select list.
                    If sFileNo <> "ALL" Then
                        sSqlString = sSqlString & " AND (Prop.FileNo='" & Replace(sFileNo, "'", "''") & "' OR TempNo='" & Replace(sFileNo, "'", "''") & "')"
                    End If
                    ' 0 means no status filter. A non-zero value is written as decimal text and
                    ' compared with the message state joined through Prop.DocId. Rows with no
                    ' Message row therefore drop out whenever this filter is set.
                    If piProposalStatus <> 0 Then
                        sSqlString = sSqlString & " AND Msg.State = " & piProposalStatus
                    End If
                    ' The enum is concatenated as its underlying number, so the comparison is
                    ' against numeric status codes.
                    If iPaymentStatus <> ChallanPaymentStatus.ALL Then
                        sSqlString = sSqlString & " AND PaymentStatus  = " & iPaymentStatus
                    End If
                    ' In this branch the budget filter targets the head each challan line was
                    ' booked against, not that head's parent.
                    If psBudgetID <> "All" Then
                        sSqlString = sSqlString & " AND BudgetID In ( " & psBudgetID & ")"
                    End If
                    If Len(Trim(pdtFromDate)) = 0 Then
                        pdtFromDate = #1/1/1900#
                    End If
                    If Len(Trim(pdtToDate)) = 0 Then
                        pdtToDate = Now()
                    End If
                    ' A to-date left at the 1/1/1900 default becomes the current moment, so a call
                    ' with only a from-date covers everything up to now. The from-date keeps
                    ' 1/1/1900 as an open lower bound.
                    If pdtToDate = #1/1/1900# Then pdtToDate = Now()
                    ' msFilterOn picks the date column the range applies to; PaymentDate is the
                    ' default. The fragment from GetDateRangeFilteration is appended as is after
                    ' the other WHERE conditions, and an enum value not listed here adds no date
                    ' condition.
                    Select Case msFilterOn
                        Case DateType.ApprovedDate
                            sSqlString = sSqlString + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovedDate", " AND ", " BETWEEN ")
                        Case DateType.InwardDate
                            sSqlString = sSqlString + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN ")
                        Case DateType.SanctionDate
                            sSqlString = sSqlString + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "SanctionDate", " AND ", " BETWEEN ")
                        Case DateType.ChallanDate
                            sSqlString = sSqlString + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ")
                        Case DateType.PaymentDate
                            sSqlString = sSqlString + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "PaymentDate", " AND ", " BETWEEN ")
                    End Select
                    ' A blank sort column is turned into a single space. That still trims to zero
                    ' length, so the next test appends no ORDER BY and row order is left to the
                    ' database.
                    If Len(Trim(psSortOnColumn)) = 0 Then
                        psSortOnColumn = " "
                    End If
                    ' A non-blank list, already checked by ToSortColumns, is inserted verbatim
                    ' with ASC or DESC after the last entry only. With "Fileno, ChallanDate" and
                    ' DESC, Fileno still sorts ascending and only ChallanDate sorts descending.
                    If Len(Trim(psSortOnColumn)) > 0 Then
                        ' Any SortBy value other than ASCENDING gives descending order.
                        If SortBy = SortOrd.ASCENDING Then
                            sSqlString = sSqlString + " order by " + psSortOnColumn + " ASC "
                        Else
                            sSqlString = sSqlString + "  order by  " + psSortOnColumn + " DESC "
                        End If
                    End If
                Else
                    ' Each head line is joined to Mst1, which is its parent head, or the head
                    ' itself when ParentID is 0, and amounts are summed per challan and parent.
                    ' For example, child heads 5 and 6 under parent 2 on one challan, with
                    ' authority amounts 100 and 50, give a single row with BudgetID 2 and
                    ' AmountByAuthority 150. This variant has no Locality, Location or Description
                    ' columns and names the type column ApplicationType instead of ProposalType.
                    sSqlString = "SELECT CASE Prop.Fileno WHEN '' THEN TEMPNO ELSE Prop.Fileno END AS Fileno,RevisionNo, " & _
                                  "dbo.GetCaseType(Prop.ProposalId) as CaseType, " & _
                                  "dbo.GetApplicationType(Prop.ProposalId) as ApplicationType, " & _
                                  "dbo.GetProjectType(Prop.ProposalId) as ProposedProject, " & _
                                  " Convert(varchar(11), proposaldate,103) as InwardDate, DeveloperName, " & _
                                  "Isnull(SP.CCNO,'') as CCNO, Convert(varchar(11), Isnull(SP.CCDate,'01/01/1900'),103) as CCDate, " & _
                                  " PROP.OwnerName as OWNERNAME , ChallanNo ,  Prop.CreatedOfficeId, " & _
                                  " Convert(varchar(11), ChallanDate,103) as ChallanDate,TotalAmountBySystem,TotalAmountByAuthority, " & _
                                  "sum(AmountBySystem) as AmountBySystem ,dbo.getPropertyAddress(Prop.ProposalID) as PropertyAddress, " & _
                                  " sum(AmountByAuthority) as AmountByAuthority ,ChallanStatus,Prop.ProposalID as ProposalID," & _
                                  "TC.ChallanID as ChallanID,Mst1.Id as BudgetID, PaymentMode, Isnull(Replace(P.Name,'$',' '),'') as ApplicantName, PaymentStatus   " & _
                                  "From B_ProposalChallans as TC Inner Join " & _
                                  "B_ProposalChallanHeads as BD On  " & _
                                  "TC.ChallanID = BD.ChallanID  inner join B_MstBudgetHeads A ON A.Id=BD.BudgetId  " & _
                                  " Left Outer Join B_MstBudgetHeads Mst1 On Mst1.Id = Case A.ParentID WHEN 0 THEN " & _
                                  " A.ID ELSE A.ParentID  END " & _
                                  " Left Outer Join B_ProposalChallanReceipt as RC On " & _
                                  " RC.ChallanID = BD.ChallanID  Left Outer Join B_ProjectDetails as Prop On " & _
                                  "Prop.ProposalID = TC.ProposalID  " & _
                                  " Left Outer Join BP_SanctionDetails as SP On Prop.ProposalID = SP.ProposalID  " & _
                                  " Left Outer Join Person as P On P.PersonId = PROP.ApplicantId Left Outer Join Message as Msg On Msg.MsgId = Prop.DocId " & _
                                  " Where 1 = 1 AND AmountByAuthority > 0 "
                    ' These filters match the WithChild branch. Because they sit in the WHERE
                    ' clause, they act on individual head lines before the sums are taken.
                    If UCase(sApplicationTyp) <> "ALL" Then
                        If InStr(1, sApplicationTyp, ",") > 0 Then
                            sApplicationTyp = GetComma(sApplicationTyp)
                            sSqlString = sSqlString & " AND PROP.ApplicationType  in (" & sApplicationTyp & ")"
                        Else
                            sSqlString = sSqlString & " AND PROP.ApplicationType ='" & Replace(sApplicationTyp, "'", "''") & "'"
                        End If
                    End If
                    If UCase(sCaseType) <> "ALL" Then
                        If InStr(1, sCaseType, ",") > 0 Then
                            sCaseType = GetComma(sCaseType)
                            sSqlString = sSqlString & " AND PROP.CaseType  in (" & sCaseType & ")"
                        Else
                            sSqlString = sSqlString & " AND PROP.CaseType ='" & Replace(sCaseType, "'", "''") & "'"
                        End If
                    End If
                    If UCase(psProjectType) <> "ALL" Then
                        If InStr(1, psProjectType, ",") > 0 Then
                            psProjectType = GetComma(psProjectType)
                            sSqlString = sSqlString & " AND PROP.ProjectType in (" & psProjectType & ")"
                        Else
                            sSqlString = sSqlString & " AND PROP.ProjectType ='" & Replace(psProjectType, "'", "''") & "'"
                        End If
                    End If
                    ' The file number can be either the permanent or the temporary number, exactly
                    ' as in the WithChild query.
                    If sFileNo <> "ALL" Then
                        sSqlString = sSqlString & " AND (Prop.FileNo='" & Replace(sFileNo, "'", "''") & "' OR TempNo='" & Replace(sFileNo, "'", "''") & "')"
                    End If
                    ' Rows lacking a Message row are excluded whenever a status is requested.
                    If piProposalStatus <> 0 Then
                        sSqlString = sSqlString & " AND Msg.State = " & piProposalStatus
                    End If
                    If iPaymentStatus <> ChallanPaymentStatus.ALL Then
                        sSqlString = sSqlString & " AND PaymentStatus  = " & iPaymentStatus
                    End If
                    ' Here budget IDs are matched against the parent head Mst1.Id. Passing a
                    ' parent ID returns the rolled-up totals of the heads under it, and passing a
                    ' child ID matches only if that head has ParentID 0.
                    If psBudgetID <> "All" Then
                        sSqlString = sSqlString & " AND Mst1.Id In ( " & psBudgetID & ")"
                    End If
                    If Len(Trim(pdtFromDate)) = 0 Then
                        pdtFromDate = #1/1/1900#
                    End If
                    If Len(Trim(pdtToDate)) = 0 Then
                        pdtToDate = Now()
                    End If
                    ' An untouched to-date again means up to the current moment.
                    If pdtToDate = #1/1/1900# Then pdtToDate = Now()
                    ' The date condition must be appended before the GROUP BY below, because WHERE
                    ' text cannot follow grouping.
                    Select Case msFilterOn
                        Case DateType.ApprovedDate
                            sSqlString = sSqlString + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovedDate", " AND ", " BETWEEN ")
                        Case DateType.InwardDate
                            sSqlString = sSqlString + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN ")
                        Case DateType.SanctionDate
                            sSqlString = sSqlString + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "SanctionDate", " AND ", " BETWEEN ")
                        Case DateType.ChallanDate
                            sSqlString = sSqlString + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ")
                        Case DateType.PaymentDate
                            sSqlString = sSqlString + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "PaymentDate", " AND ", " BETWEEN ")
                    End Select
                    ' Every non-aggregated select column, or the column it is computed from, is
                    ' listed here. TEMPNO and proposaldate appear because the CASE and Convert
                    ' expressions use them. A new plain column added to the select must be added
                    ' here too, and grouping on a column that differs between head lines splits
                    ' the sums into more rows.
                    sSqlString = sSqlString + " Group By Prop.Fileno, TEMPNO, RevisionNo,proposaldate,DeveloperName,Prop.OwnerName,ChallanNo,Prop.CreatedOfficeId," & _
                    "ChallanDate, TotalAmountBySystem,TotalAmountByAuthority," & _
                    "ChallanStatus,Prop.ProposalID, TC.ChallanID ,Mst1.Id , PaymentMode, P.Name, PaymentStatus, CCNO, CCDate "
                    ' ORDER BY follows GROUP BY, so a sort column here has to name a grouped
                    ' column, an aggregate or an output alias.
                    If Len(Trim(psSortOnColumn)) = 0 Then
                        psSortOnColumn = " "
                    End If
                    If Len(Trim(psSortOnColumn)) > 0 Then
                        If SortBy = SortOrd.ASCENDING Then
                            sSqlString = sSqlString + " order by " + psSortOnColumn + " ASC "
                        Else
                            sSqlString = sSqlString + "  order by  " + psSortOnColumn + " DESC "
                        End If
                    End If
                End If

            ElseIf sDataSource = "ORACLE" Then

                ' The Oracle texts repeat the SQL Server functions and Convert formatting. They
                ' leave out the Locality, Location, Description and CC columns along with the
                ' Record$Location and BP_SanctionDetails joins.
                If menBudgetHeadType = BudgetHeadType.WithChild Then
                    ' Apart from those columns, the row shape matches the SQL Server WithChild
                    ' query: one row per head line, with zero authority amounts excluded.
                    sSqlString = "SELECT CASE Prop.Fileno WHEN '' THEN TEMPNO ELSE Prop.Fileno END AS Fileno,RevisionNo, " & _
                                   "dbo.GetCaseType(Prop.ProposalId) as CaseType, " & _
                                   "dbo.GetApplicationType(Prop.ProposalId) as ProposalType, " & _
                                   "dbo.GetProjectType(Prop.ProposalId) as ProposedProject, " & _
                                   " Convert(varchar(11), proposaldate,103) as InwardDate, DeveloperName, " & _
                                   " PROP.OwnerName as OWNERNAME , ChallanNo , Prop.CreatedOfficeId, " & _
                                   " Convert(varchar(11), ChallanDate,103) as ChallanDate,TotalAmountBySystem,TotalAmountByAuthority, " & _
                                   "AmountBySystem ,dbo.getPropertyAddress(Prop.ProposalID) as PropertyAddress, " & _
                                   " AmountByAuthority ,ChallanStatus,Prop.ProposalID as ProposalID,TC.ChallanID as ChallanID,BudgetID, " & _
                                   "PaymentMode, Isnull(Replace(P.Name,'$',' '),'') as ApplicantName, PaymentStatus  " & _
                                   "From B_ProposalChallans as TC Inner Join " & _
                                   "B_ProposalChallanHeads as BD On  " & _
                                   "TC.ChallanID = BD.ChallanID  Inner join B_MstBudgetHeads A ON A.Id=BD.BudgetId  " & _
                                   "Left Outer Join B_ProposalChallanReceipt as RC On " & _
                                   " RC.ChallanID = BD.ChallanID  Left Outer Join B_ProjectDetails as Prop On " & _
                                   "Prop.ProposalID = TC.ProposalID  " & _
                                   " Left Outer Join Person as P On P.PersonId = PROP.ApplicantId  " & _
                                   " Left Outer Join Message as Msg On Msg.MsgId = Prop.DocId " & _
                                   " Where 1 = 1 AND AmountByAuthority > 0 "
                    ' The filter clauses here match the SQL Server branches word for word, so a
                    ' change to one filter rule has to be made in all six builders.
                    If UCase(sApplicationTyp) <> "ALL" Then
                        If InStr(1, sApplicationTyp, ",") > 0 Then
                            sApplicationTyp = GetComma(sApplicationTyp)
                            sSqlString = sSqlString & " AND PROP.ApplicationType  in (" & sApplicationTyp & ")"
                        Else
                            sSqlString = sSqlString & " AND PROP.ApplicationType ='" & Replace(sApplicationTyp, "'", "''") & "'"
                        End If
                    End If
                    If UCase(sCaseType) <> "ALL" Then
                        If InStr(1, sCaseType, ",") > 0 Then
                            sCaseType = GetComma(sCaseType)
                            sSqlString = sSqlString & " AND PROP.CaseType  in (" & sCaseType & ")"
                        Else
                            sSqlString = sSqlString & " AND PROP.CaseType ='" & Replace(sCaseType, "'", "''") & "'"
                        End If
                    End If
                    If UCase(psProjectType) <> "ALL" Then
                        If InStr(1, psProjectType, ",") > 0 Then
                            psProjectType = GetComma(psProjectType)
                            sSqlString = sSqlString & " AND PROP.ProjectType in (" & psProjectType & ")"
                        Else
                            sSqlString = sSqlString & " AND PROP.ProjectType ='" & Replace(psProjectType, "'", "''") & "'"
                        End If
                    End If
                    ' The file number matches either FileNo or TempNo, and an exact "ALL" skips
                    ' it.
                    If sFileNo <> "ALL" Then
                        sSqlString = sSqlString & " AND (Prop.FileNo='" & Replace(sFileNo, "'", "''") & "' OR TempNo='" & Replace(sFileNo, "'", "''") & "')"
                    End If
                    If piProposalStatus <> 0 Then
                        sSqlString = sSqlString & " AND Msg.State = " & piProposalStatus
                    End If
                    If iPaymentStatus <> ChallanPaymentStatus.ALL Then
                        sSqlString = sSqlString & " AND PaymentStatus  = " & iPaymentStatus
                    End If
                    ' The budget filter acts on the booked head, as in the other WithChild
                    ' branches.
                    If psBudgetID <> "All" Then
                        sSqlString = sSqlString & " AND BudgetID In ( " & psBudgetID & ")"
                    End If
                    If Len(Trim(pdtFromDate)) = 0 Then
                        pdtFromDate = #1/1/1900#
                    End If
                    If Len(Trim(pdtToDate)) = 0 Then
                        pdtToDate = Now()
                    End If
                    ' A to-date still at 1/1/1900 becomes now.
                    If pdtToDate = #1/1/1900# Then pdtToDate = Now()
                    Select Case msFilterOn
                        Case DateType.ApprovedDate
                            sSqlString = sSqlString + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovedDate", " AND ", " BETWEEN ")
                        Case DateType.InwardDate
                            sSqlString = sSqlString + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN ")
                        Case DateType.SanctionDate
                            sSqlString = sSqlString + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "SanctionDate", " AND ", " BETWEEN ")
                        Case DateType.ChallanDate
                            sSqlString = sSqlString + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ")
                        Case DateType.PaymentDate
                            sSqlString = sSqlString + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "PaymentDate", " AND ", " BETWEEN ")
                    End Select
                    ' As before, a blank sort column ends up with no ORDER BY.
                    If Len(Trim(psSortOnColumn)) = 0 Then
                        psSortOnColumn = " "
                    End If
                    If Len(Trim(psSortOnColumn)) > 0 Then
                        If SortBy = SortOrd.ASCENDING Then
                            sSqlString = sSqlString + " order by " + psSortOnColumn + " ASC "
                        Else
                            sSqlString = sSqlString + "  order by  " + psSortOnColumn + " DESC "
                        End If
                    End If
                Else
                    ' This is the parent roll-up, as in the SQL Server grouped query, but without
                    ' the CC columns or the sanction join.
                    sSqlString = "SELECT CASE Prop.Fileno WHEN '' THEN TEMPNO ELSE Prop.Fileno END AS Fileno,RevisionNo, " & _
                                  "dbo.GetCaseType(Prop.ProposalId) as CaseType, " & _
                                  "dbo.GetApplicationType(Prop.ProposalId) as ApplicationType, " & _
                                  "dbo.GetProjectType(Prop.ProposalId) as ProposedProject, " & _
                                  " Convert(varchar(11), proposaldate,103) as InwardDate, DeveloperName, " & _
                                  " PROP.OwnerName as OWNERNAME , ChallanNo ,  Prop.CreatedOfficeId, " & _
                                  " Convert(varchar(11), ChallanDate,103) as ChallanDate,TotalAmountBySystem,TotalAmountByAuthority, " & _
                                  "sum(AmountBySystem) as AmountBySystem ,dbo.getPropertyAddress(Prop.ProposalID) as PropertyAddress, " & _
                                  " sum(AmountByAuthority) as AmountByAuthority ,ChallanStatus,Prop.ProposalID as ProposalID," & _
                                  "TC.ChallanID as ChallanID,Mst1.Id as BudgetID, PaymentMode, Isnull(Replace(P.Name,'$',' '),'') as ApplicantName, PaymentStatus   " & _
                                  "From B_ProposalChallans as TC Inner Join " & _
                                  "B_ProposalChallanHeads as BD On  " & _
                                  "TC.ChallanID = BD.ChallanID  inner join B_MstBudgetHeads A ON A.Id=BD.BudgetId  " & _
                                  " Left Outer Join B_MstBudgetHeads Mst1 On Mst1.Id = Case A.ParentID WHEN 0 THEN " & _
                                  " A.ID ELSE A.ParentID  END " & _
                                  " Left Outer Join B_ProposalChallanReceipt as RC On " & _
                                  " RC.ChallanID = BD.ChallanID  Left Outer Join B_ProjectDetails as Prop On " & _
                                  "Prop.ProposalID = TC.ProposalID  " & _
                                  " Left Outer Join Person as P On P.PersonId = PROP.ApplicantId Left Outer Join Message as Msg On Msg.MsgId = Prop.DocId " & _
                                  " Where 1 = 1 AND AmountByAuthority > 0 "
                    If UCase(sApplicationTyp) <> "ALL" Then
                        If InStr(1, sApplicationTyp, ",") > 0 Then
                            sApplicationTyp = GetComma(sApplicationTyp)
                            sSqlString = sSqlString & " AND PROP.ApplicationType  in (" & sApplicationTyp & ")"
                        Else
                            sSqlString = sSqlString & " AND PROP.ApplicationType ='" & Replace(sApplicationTyp, "'", "''") & "'"
                        End If
                    End If
                    If UCase(sCaseType) <> "ALL" Then
                        If InStr(1, sCaseType, ",") > 0 Then
                            sCaseType = GetComma(sCaseType)
                            sSqlString = sSqlString & " AND PROP.CaseType  in (" & sCaseType & ")"
                        Else
                            sSqlString = sSqlString & " AND PROP.CaseType ='" & Replace(sCaseType, "'", "''") & "'"
                        End If
                    End If
                    If UCase(psProjectType) <> "ALL" Then
                        If InStr(1, psProjectType, ",") > 0 Then
                            psProjectType = GetComma(psProjectType)
                            sSqlString = sSqlString & " AND PROP.ProjectType in (" & psProjectType & ")"
                        Else
                            sSqlString = sSqlString & " AND PROP.ProjectType ='" & Replace(psProjectType, "'", "''") & "'"
                        End If
                    End If
                    If sFileNo <> "ALL" Then
                        sSqlString = sSqlString & " AND (Prop.FileNo='" & Replace(sFileNo, "'", "''") & "' OR TempNo='" & Replace(sFileNo, "'", "''") & "')"
                    End If
                    If piProposalStatus <> 0 Then
                        sSqlString = sSqlString & " AND Msg.State = " & piProposalStatus
                    End If
                    If iPaymentStatus <> ChallanPaymentStatus.ALL Then
                        sSqlString = sSqlString & " AND PaymentStatus  = " & iPaymentStatus
                    End If
                    ' The budget filter is on the parent head Mst1.Id, as in the other grouped
                    ' branches.
                    If psBudgetID <> "All" Then
                        sSqlString = sSqlString & " AND Mst1.Id In ( " & psBudgetID & ")"
                    End If
                    If Len(Trim(pdtFromDate)) = 0 Then
                        pdtFromDate = #1/1/1900#
                    End If
                    If Len(Trim(pdtToDate)) = 0 Then
                        pdtToDate = Now()
                    End If
                    If pdtToDate = #1/1/1900# Then pdtToDate = Now()
                    Select Case msFilterOn
                        Case DateType.ApprovedDate
                            sSqlString = sSqlString + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovedDate", " AND ", " BETWEEN ")
                        Case DateType.InwardDate
                            sSqlString = sSqlString + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN ")
                        Case DateType.SanctionDate
                            sSqlString = sSqlString + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "SanctionDate", " AND ", " BETWEEN ")
                        Case DateType.ChallanDate
                            sSqlString = sSqlString + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ")
                        Case DateType.PaymentDate
                            sSqlString = sSqlString + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "PaymentDate", " AND ", " BETWEEN ")
                    End Select
                    ' This GROUP BY differs from the SQL Server one only in leaving out CCNO and
                    ' CCDate, which this select does not return.
                    sSqlString = sSqlString + " Group By Prop.Fileno, TEMPNO, RevisionNo,proposaldate,DeveloperName,Prop.OwnerName,ChallanNo,Prop.CreatedOfficeId," & _
                    "ChallanDate, TotalAmountBySystem,TotalAmountByAuthority," & _
                    "ChallanStatus,Prop.ProposalID, TC.ChallanID ,Mst1.Id , PaymentMode, P.Name, PaymentStatus "
                    If Len(Trim(psSortOnColumn)) = 0 Then
                        psSortOnColumn = " "
                    End If
                    If Len(Trim(psSortOnColumn)) > 0 Then
                        If SortBy = SortOrd.ASCENDING Then
                            sSqlString = sSqlString + " order by " + psSortOnColumn + " ASC "
                        Else
                            sSqlString = sSqlString + "  order by  " + psSortOnColumn + " DESC "
                        End If
                    End If
                End If

            ElseIf sDataSource = "DB2" Then


                ' The DB2 texts call the same scalar functions without the dbo prefix. They format
                ' dates as dd/mm/yyyy with dt_format over BpamsPmcDate instead of Convert, and
                ' their column set matches the Oracle queries.
                If menBudgetHeadType = BudgetHeadType.WithChild Then
                    ' There is one row per head line with its own BudgetID, and AmountByAuthority
                    ' > 0 is applied as in every other builder.
                    sSqlString = "SELECT CASE Prop.Fileno WHEN '' THEN TEMPNO ELSE Prop.Fileno END AS Fileno,RevisionNo, " & _
                                   "GetCaseType(Prop.ProposalId) as CaseType, " & _
                                   "GetApplicationType(Prop.ProposalId) as ProposalType, " & _
                                   "GetProjectType(Prop.ProposalId) as ProposedProject, " & _
                                   " dt_format(BpamsPmcDate(proposaldate),'dd/mm/yyyy') as InwardDate , DeveloperName, " & _
                                   " PROP.OwnerName as OWNERNAME , ChallanNo , Prop.CreatedOfficeId, " & _
                                   " dt_format(BpamsPmcDate(ChallanDate),'dd/mm/yyyy') as ChallanDate,TotalAmountBySystem,TotalAmountByAuthority, " & _
                                   "AmountBySystem ,getPropertyAddress(Prop.ProposalID) as PropertyAddress, " & _
                                   " AmountByAuthority ,ChallanStatus,Prop.ProposalID as ProposalID,TC.ChallanID as ChallanID,BudgetID, " & _
                                   "PaymentMode, Isnull(Replace(P.Name,'$',' '),'') as ApplicantName, PaymentStatus  " & _
                                   "From B_ProposalChallans as TC Inner Join " & _
                                   "B_ProposalChallanHeads as BD On  " & _
                                   "TC.ChallanID = BD.ChallanID  Inner join B_MstBudgetHeads A ON A.Id=BD.BudgetId  " & _
                                   "Left Outer Join B_ProposalChallanReceipt as RC On " & _
                                   " RC.ChallanID = BD.ChallanID  Left Outer Join B_ProjectDetails as Prop On " & _
                                   "Prop.ProposalID = TC.ProposalID  " & _
                                   " Left Outer Join Person as P On P.PersonId = PROP.ApplicantId  " & _
                                   " Left Outer Join Message as Msg On Msg.MsgId = Prop.DocId " & _
                                   " Where 1 = 1 AND AmountByAuthority > 0 "
                    ' The list-or-single-value handling is unchanged, so a comma-separated input
                    ' still goes through GetComma.
                    If UCase(sApplicationTyp) <> "ALL" Then
                        If InStr(1, sApplicationTyp, ",") > 0 Then
                            sApplicationTyp = GetComma(sApplicationTyp)
                            sSqlString = sSqlString & " AND PROP.ApplicationType  in (" & sApplicationTyp & ")"
                        Else
                            sSqlString = sSqlString & " AND PROP.ApplicationType ='" & Replace(sApplicationTyp, "'", "''") & "'"
                        End If
                    End If
                    If UCase(sCaseType) <> "ALL" Then
                        If InStr(1, sCaseType, ",") > 0 Then
                            sCaseType = GetComma(sCaseType)
                            sSqlString = sSqlString & " AND PROP.CaseType  in (" & sCaseType & ")"
                        Else
                            sSqlString = sSqlString & " AND PROP.CaseType ='" & Replace(sCaseType, "'", "''") & "'"
                        End If
                    End If
                    If UCase(psProjectType) <> "ALL" Then
                        If InStr(1, psProjectType, ",") > 0 Then
                            psProjectType = GetComma(psProjectType)
                            sSqlString = sSqlString & " AND PROP.ProjectType in (" & psProjectType & ")"
                        Else
                            sSqlString = sSqlString & " AND PROP.ProjectType ='" & Replace(psProjectType, "'", "''") & "'"
                        End If
                    End If
                    ' A non-"ALL" file number matches either the permanent or the temporary
                    ' number.
                    If sFileNo <> "ALL" Then
                        sSqlString = sSqlString & " AND (Prop.FileNo='" & Replace(sFileNo, "'", "''") & "' OR TempNo='" & Replace(sFileNo, "'", "''") & "')"
                    End If
                    If piProposalStatus <> 0 Then
                        sSqlString = sSqlString & " AND Msg.State = " & piProposalStatus
                    End If
                    If iPaymentStatus <> ChallanPaymentStatus.ALL Then
                        sSqlString = sSqlString & " AND PaymentStatus  = " & iPaymentStatus
                    End If
                    ' The budget filter acts on the booked head's ID in this WithChild variant.
                    If psBudgetID <> "All" Then
                        sSqlString = sSqlString & " AND BudgetID In ( " & psBudgetID & ")"
                    End If
                    If Len(Trim(pdtFromDate)) = 0 Then
                        pdtFromDate = #1/1/1900#
                    End If
                    If Len(Trim(pdtToDate)) = 0 Then
                        pdtToDate = Now()
                    End If
                    ' Leaving the to-date at the 1/1/1900 default extends the range to the current
                    ' moment.
                    If pdtToDate = #1/1/1900# Then pdtToDate = Now()
                    Select Case msFilterOn
                        Case DateType.ApprovedDate
                            sSqlString = sSqlString + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovedDate", " AND ", " BETWEEN ")
                        Case DateType.InwardDate
                            sSqlString = sSqlString + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN ")
                        Case DateType.SanctionDate
                            sSqlString = sSqlString + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "SanctionDate", " AND ", " BETWEEN ")
                        Case DateType.ChallanDate
                            sSqlString = sSqlString + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ")
                        Case DateType.PaymentDate
                            sSqlString = sSqlString + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "PaymentDate", " AND ", " BETWEEN ")
                    End Select
                    ' A blank or all-space sort column leaves the result without an ORDER BY.
                    If Len(Trim(psSortOnColumn)) = 0 Then
                        psSortOnColumn = " "
                    End If
                    If Len(Trim(psSortOnColumn)) > 0 Then
                        If SortBy = SortOrd.ASCENDING Then
                            sSqlString = sSqlString + " order by " + psSortOnColumn + " ASC "
                        Else
                            sSqlString = sSqlString + "  order by  " + psSortOnColumn + " DESC "
                        End If
                    End If
                Else
                    ' The DB2 parent roll-up sums AmountBySystem and AmountByAuthority per challan
                    ' and parent head, using dt_format for the two date columns.
                    sSqlString = "SELECT CASE Prop.Fileno WHEN '' THEN TEMPNO ELSE Prop.Fileno END AS Fileno,RevisionNo, " & _
                                  "GetCaseType(Prop.ProposalId) as CaseType, " & _
                                  "GetApplicationType(Prop.ProposalId) as ApplicationType, " & _
                                  "GetProjectType(Prop.ProposalId) as ProposedProject, " & _
                                  " dt_format(BpamsPmcDate(proposaldate),'dd/mm/yyyy') as InwardDate, DeveloperName, " & _
                                  " PROP.OwnerName as OWNERNAME , ChallanNo ,  Prop.CreatedOfficeId, " & _
                                  " dt_format(BpamsPmcDate(ChallanDate),'dd/mm/yyyy') as ChallanDate,TotalAmountBySystem,TotalAmountByAuthority, " & _
                                  "sum(AmountBySystem) as AmountBySystem ,getPropertyAddress(Prop.ProposalID) as PropertyAddress, " & _
                                  " sum(AmountByAuthority) as AmountByAuthority ,ChallanStatus,Prop.ProposalID as ProposalID," & _
                                  "TC.ChallanID as ChallanID,Mst1.Id as BudgetID, PaymentMode, Isnull(Replace(P.Name,'$',' '),'') as ApplicantName, PaymentStatus   " & _
                                  "From B_ProposalChallans as TC Inner Join " & _
                                  "B_ProposalChallanHeads as BD On  " & _
                                  "TC.ChallanID = BD.ChallanID  inner join B_MstBudgetHeads A ON A.Id=BD.BudgetId  " & _
                                  " Left Outer Join B_MstBudgetHeads Mst1 On Mst1.Id = Case A.ParentID WHEN 0 THEN " & _
                                  " A.ID ELSE A.ParentID  END " & _
                                  " Left Outer Join B_ProposalChallanReceipt as RC On " & _
                                  " RC.ChallanID = BD.ChallanID  Left Outer Join B_ProjectDetails as Prop On " & _
                                  "Prop.ProposalID = TC.ProposalID  " & _
                                  " Left Outer Join Person as P On P.PersonId = PROP.ApplicantId Left Outer Join Message as Msg On Msg.MsgId = Prop.DocId " & _
                                  " Where 1 = 1 AND AmountByAuthority > 0 "
                    ' These filters are placed in WHERE, so they select head lines before the sums
                    ' are formed.
                    If UCase(sApplicationTyp) <> "ALL" Then
                        If InStr(1, sApplicationTyp, ",") > 0 Then
                            sApplicationTyp = GetComma(sApplicationTyp)
                            sSqlString = sSqlString & " AND PROP.ApplicationType  in (" & sApplicationTyp & ")"
                        Else
                            sSqlString = sSqlString & " AND PROP.ApplicationType ='" & Replace(sApplicationTyp, "'", "''") & "'"
                        End If
                    End If
                    If UCase(sCaseType) <> "ALL" Then
                        If InStr(1, sCaseType, ",") > 0 Then
                            sCaseType = GetComma(sCaseType)
                            sSqlString = sSqlString & " AND PROP.CaseType  in (" & sCaseType & ")"
                        Else
                            sSqlString = sSqlString & " AND PROP.CaseType ='" & Replace(sCaseType, "'", "''") & "'"
                        End If
                    End If
                    If UCase(psProjectType) <> "ALL" Then
                        If InStr(1, psProjectType, ",") > 0 Then
                            psProjectType = GetComma(psProjectType)
                            sSqlString = sSqlString & " AND PROP.ProjectType in (" & psProjectType & ")"
                        Else
                            sSqlString = sSqlString & " AND PROP.ProjectType ='" & Replace(psProjectType, "'", "''") & "'"
                        End If
                    End If
                    If sFileNo <> "ALL" Then
                        sSqlString = sSqlString & " AND (Prop.FileNo='" & Replace(sFileNo, "'", "''") & "' OR TempNo='" & Replace(sFileNo, "'", "''") & "')"
                    End If
                    If piProposalStatus <> 0 Then
                        sSqlString = sSqlString & " AND Msg.State = " & piProposalStatus
                    End If
                    If iPaymentStatus <> ChallanPaymentStatus.ALL Then
                        sSqlString = sSqlString & " AND PaymentStatus  = " & iPaymentStatus
                    End If
                    ' Matching on Mst1.Id selects by parent head, so the returned BudgetID is
                    ' always the parent's ID or the head's own ID when it has no parent.
                    If psBudgetID <> "All" Then
                        sSqlString = sSqlString & " AND Mst1.Id In ( " & psBudgetID & ")"
                    End If
                    If Len(Trim(pdtFromDate)) = 0 Then
                        pdtFromDate = #1/1/1900#
                    End If
                    If Len(Trim(pdtToDate)) = 0 Then
                        pdtToDate = Now()
                    End If
                    ' The to-date default is replaced with now, as in the other builders.
                    If pdtToDate = #1/1/1900# Then pdtToDate = Now()
                    Select Case msFilterOn
                        Case DateType.ApprovedDate
                            sSqlString = sSqlString + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovedDate", " AND ", " BETWEEN ")
                        Case DateType.InwardDate
                            sSqlString = sSqlString + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN ")
                        Case DateType.SanctionDate
                            sSqlString = sSqlString + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "SanctionDate", " AND ", " BETWEEN ")
                        Case DateType.ChallanDate
                            sSqlString = sSqlString + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ")
                        Case DateType.PaymentDate
                            sSqlString = sSqlString + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "PaymentDate", " AND ", " BETWEEN ")
                    End Select
                    ' The grouping columns match the Oracle grouped query. Any new non-aggregated
                    ' select column must be added here as well.
                    sSqlString = sSqlString + " Group By Prop.Fileno, TEMPNO, RevisionNo,proposaldate,DeveloperName,Prop.OwnerName,ChallanNo,Prop.CreatedOfficeId," & _
                    "ChallanDate, TotalAmountBySystem,TotalAmountByAuthority," & _
                    "ChallanStatus,Prop.ProposalID, TC.ChallanID ,Mst1.Id , PaymentMode, P.Name,PaymentStatus "
                    ' A sort column here must be valid after grouping, such as a grouped column or
                    ' an output alias.
                    If Len(Trim(psSortOnColumn)) = 0 Then
                        psSortOnColumn = " "
                    End If
                    If Len(Trim(psSortOnColumn)) > 0 Then
                        If SortBy = SortOrd.ASCENDING Then
                            sSqlString = sSqlString + " order by " + psSortOnColumn + " ASC "
                        Else
                            sSqlString = sSqlString + "  order by  " + psSortOnColumn + " DESC "
                        End If
                    End If
                End If
            End If
            ' The finished text goes to clsDataAccessFunctions.GetData together with the
            ' "TCDataSource" name. Whatever DataSet it returns is passed back unchanged.
            dSet = clsDataAccessFunctions.GetData(sSqlString.ToString, "", Nothing, "TCDataSource")
        Catch Ex
            ' The exception is logged with today's date, the class and method names and its
            ' message, and then swallowed. A caller therefore has to test the result for Nothing
            ' instead of catching anything.
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "Reports", "B_GetBudgetDetailsNew", Ex.Message)
        Finally
            ' This runs on both the success and failure paths. Only the query text is cleared;
            ' dSet keeps whatever GetData gave it.
            sSqlString = Nothing
        End Try
        ' The result is Nothing after any logged failure, including rejected budget IDs or sort
        ' columns.
        Return dSet
    End Function

    ''' <summary>
    ''' Turns a comma-separated list of budget IDs into plain whole numbers that can be placed in an
    ''' IN list. Each piece is trimmed, parsed as a Long with invariant culture and printed back, so
    ''' "007, 12" becomes "7,12" and " -3" becomes "-3". An empty piece, as in "5,,6", a non-numeric
    ''' piece such as "1.5", or a number outside the Long range throws. A Nothing argument fails at
    ''' Split.
    ''' </summary>
    Private Shared Function ToIdList(ByVal psIds As String) As String
        Dim sParts() As String = psIds.Split(","c)
        ' Each piece is replaced in place, so the output keeps the input order and any duplicate
        ' IDs.
        For i As Integer = 0 To sParts.Length - 1
            ' Parsing and printing with InvariantCulture keep the digits plain whatever the server
            ' locale. Because the printed value comes from the parsed number, no text from the
            ' caller reaches the SQL.
            sParts(i) = Long.Parse(sParts(i).Trim(), System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture)
        Next
        ' The pieces are rejoined with bare commas and no spaces, ready for the IN ( ... ) clauses
        ' built by the caller.
        Return String.Join(",", sParts)
    End Function

    ''' <summary>
    ''' Checks a caller-supplied ORDER BY column list against a set of allowed characters: letters,
    ''' digits, underscore, dot, comma, dollar and whitespace. "Prop.Fileno, ChallanDate" is
    ''' accepted, but a parenthesis, quote, hyphen or semicolon is rejected. The text is returned
    ''' unchanged, not trimmed or rewritten.
    ''' </summary>
    Private Shared Function ToSortColumns(ByVal psColumns As String) As String
        ' Nothing becomes an empty string, which the caller's blank-sort handling treats as no
        ' ORDER BY.
        If psColumns Is Nothing Then Return ""
        ' The * quantifier lets an empty or all-space string pass. Including $ in the class allows
        ' names such as Record$Location, and the ^ and $ anchors make every character of the input
        ' subject to the check.
        If Not System.Text.RegularExpressions.Regex.IsMatch(psColumns, "^[A-Za-z0-9_.,$\s]*$") Then
            ' The parameter name given is the caller's psSortOnColumn, not this method's
            ' psColumns, so the logged message refers to the argument the report caller supplied.
            Throw New System.ArgumentException("Invalid sort column.", "psSortOnColumn")
        End If
        ' The value comes back exactly as passed, including any surrounding spaces, and the caller
        ' then adds ASC or DESC after it.
        Return psColumns
    End Function

End Class
