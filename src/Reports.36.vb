' Builds and runs two report queries for the Reports class. Each returns a DataSet from GetData,
' or Nothing after the error is logged. B_GetMonthwiseRevenue reads per-budget amounts from one of
' two database functions given twelve dates, then filters by budget id and optional project, case
' and application types. B_GetBudgetHeadWiseFeeCollection totals challan amounts per budget head,
' either per head as stored or rolled up to the parent head, with optional proposal, payment
' status, budget list, initial-fee and date filters. Both assemble SQL text in a fixed order
' (select, filters, grouping, ordering), so any new filter must be appended before the GROUP BY
' text.
Imports System.Data
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
Imports System.Data.OracleClient
Imports System.Text.RegularExpressions


Partial Public Class Reports

    ''' <summary>
    ''' Returns budget-wise amounts with six MonthYear columns for one budget id. RptType "1"
    ''' selects from DBO.MyFunc and "2" from DBO.MyFuncForYear, each given the same twelve dates.
    ''' Leaving a type argument at its "ALL" default skips that filter. Any exception is logged and
    ''' the function then returns Nothing.
    ''' </summary>
    Public Function B_GetMonthwiseRevenue(ByVal pdtDate1 As Date, ByVal pdtDate2 As Date, _
    ByVal pdtDate3 As Date, ByVal pdtDate4 As Date, ByVal pdtDate5 As Date, ByVal pdtDate6 As Date, _
     ByVal pdtDate7 As Date, ByVal pdtDate8 As Date, ByVal pdtDate9 As Date, ByVal pdtDate10 As Date, _
      ByVal pdtDate11 As Date, ByVal pdtDate12 As Date, ByVal iBudgetID As Integer, _
     Optional ByVal ProjType As String = "ALL", Optional ByVal CaseType As String = "ALL", _
      Optional ByVal PropType As String = "ALL", Optional ByVal RptType As String = "1") As DataSet

        Dim strSql As String
        Dim dsUser As DataSet
        Try


            ' The two branches differ only in the database function named; the dates go through
            ' GetQuote in order from pdtDate1 to pdtDate12.
            If RptType = "1" Then
                ' isnull turns missing month values into 0, so each MonthYear column always holds
                ' a number.
                strSql = "select BudgetID, Description, sum(Amount)as Amount , " & _
              "isnull (MonthYear1,0) as MonthYear1 , isnull(MonthYear2,0) as MonthYear2, " & _
               "isnull(MonthYear3,0) as MonthYear3,  isnull(MonthYear4, 0) as MonthYear4, " & _
               "isnull(MonthYear5,0) as MonthYear5, isnull(MonthYear6,0) as MonthYear6,  " & _
               "BudgetHead from DBO.MyFunc(" & GetQuote(pdtDate1) & "," & GetQuote(pdtDate2) & _
               "," & GetQuote(pdtDate3) & "," & GetQuote(pdtDate4) & "," & GetQuote(pdtDate5) & _
               "," & GetQuote(pdtDate6) & "," & GetQuote(pdtDate7) & _
               "," & GetQuote(pdtDate8) & "," & GetQuote(pdtDate9) & _
               "," & GetQuote(pdtDate10) & "," & GetQuote(pdtDate11) & "," & GetQuote(pdtDate12) & ")"
            ElseIf RptType = "2" Then

                strSql = "select BudgetID, Description, sum(Amount)as Amount , " & _
              "isnull (MonthYear1,0) as MonthYear1 , isnull(MonthYear2,0) as MonthYear2, " & _
               "isnull(MonthYear3,0) as MonthYear3,  isnull(MonthYear4, 0) as MonthYear4, " & _
               "isnull(MonthYear5,0) as MonthYear5, isnull(MonthYear6,0) as MonthYear6,  " & _
               "BudgetHead from DBO.MyFuncForYear(" & GetQuote(pdtDate1) & "," & GetQuote(pdtDate2) & _
               "," & GetQuote(pdtDate3) & "," & GetQuote(pdtDate4) & "," & GetQuote(pdtDate5) & _
               "," & GetQuote(pdtDate6) & "," & GetQuote(pdtDate7) & _
               "," & GetQuote(pdtDate8) & "," & GetQuote(pdtDate9) & _
               "," & GetQuote(pdtDate10) & "," & GetQuote(pdtDate11) & "," & GetQuote(pdtDate12) & ")"

            End If

            ' The WHERE clause starts after the function call, so each optional filter below is
            ' joined with And.
            strSql = strSql & " Where BudgetID=" & iBudgetID

            If ProjType <> "ALL" Then

                strSql = strSql & " And ProjectType=" & GetQuote(ProjType)

            End If

            If CaseType <> "ALL" Then

                strSql = strSql & " And CaseType=" & GetQuote(CaseType)

            End If

            If PropType <> "ALL" Then
                strSql = strSql & " And ApplicationType=" & GetQuote(PropType)

            End If

            ' Rows are grouped on every non-summed column, so Amount adds up rows that share
            ' budget, description, head and the same six month values; the result is ordered by
            ' description first.
            strSql = strSql & " GROUP BY BudgetID, Description, BudgetHead, MonthYear1 , MonthYear2, MonthYear3 , MonthYear4, " _
                & "MonthYear5, MonthYear6 ORDER BY Description,BudgetID,  MonthYear1 , MonthYear2, MonthYear3 , MonthYear4, MonthYear5, MonthYear6"

            dsUser = GetData(strSql.ToString, , Nothing)
            Return dsUser

        Catch ex As Exception
            ' Nothing is rethrown, so callers see a Nothing result on any failure, including
            ' database errors.
            ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "B_GetMonthwiseRevenue", ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Counts challan lines and sums AmountbyAuthority per budget head. msBudgetID is a comma list
    ''' of ids or "All". Leaving pdtToDate at #1/1/1900# means up to now. WithChild reports each
    ''' head as stored, while any other BudgetHeadType rolls heads up to their parent.
    ''' psSortOnColumn replaces the default order by description.
    ''' </summary>
    Public Function B_GetBudgetHeadWiseFeeCollection(Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal msBudgetID As String = "All", Optional ByVal iPaymentStatus As ChallanPaymentStatus = ChallanPaymentStatus.ALL, Optional ByVal msFilterOn As DateType = DateType.PaymentDate, Optional ByVal menBudgetHeadType As BudgetHeadType = BudgetHeadType.WithChild, Optional ByVal iProposalId As Integer = 0, Optional ByVal pbIsLeaveIntialFee As Boolean = False, Optional ByVal psSortOnColumn As String = "") As DataSet

        Dim lsStrSql As String = Nothing
        Try
            '------------------Changes to entertain enum value passed from presentation layer instead of a string

            If msBudgetID <> "All" AndAlso Not Regex.IsMatch(If(msBudgetID, ""), "^[\d\s,\-]*$") Then
                ' This throw is inside the Try, so it lands in the Catch below, where it is logged
                ' and the caller gets Nothing. For example, "3, 7,12" or "4-9" passes the pattern,
                ' while "3;7" does not.
                Throw New ArgumentException("Invalid budget id list.", "msBudgetID")
            End If
            ' Sort text with anything other than word characters, spaces, dots, commas and square
            ' brackets is dropped without error. For example, "Mst1.Description DESC" is kept,
            ' while "TotAmount;" falls back to ordering by description.
            If psSortOnColumn <> "" AndAlso Not Regex.IsMatch(psSortOnColumn, "^[\w\s\.,\[\]]+$") Then
                psSortOnColumn = ""
            End If

            If menBudgetHeadType = BudgetHeadType.WithChild Then

                ' "where 1=1" lets every later filter begin with AND, whichever ones apply. Lines
                ' with AmountbyAuthority of zero or less are never counted, and NoOfRec counts
                ' joined rows per head.
                lsStrSql = " SELECT  A.ID,A.Description, A.Id, count(BT.ChallanId) as NoOfRec,sum(AmountbyAuthority) as TotAmount " & _
                            " from B_ProposalChallanHeads CB " & _
                            " inner join B_MstBudgetHeads A ON A.Id=CB.BudgetId " & _
                            " inner join B_ProposalChallans BT ON CB.ChallanId=BT.ChallanId " & _
                            " Left Outer Join B_ProposalChallanReceipt RT On RT.ChallanId=BT.ChallanId Left Outer Join B_ProjectDetails as Prop On Prop.ProposalID = BT.ProposalID " & _
                            " where 1=1 " & _
                            " And AmountbyAuthority > 0 "

                If iProposalId > 0 Then
                    lsStrSql = lsStrSql + " AND BT.ProposalID  = " & iProposalId
                End If

                If iPaymentStatus <> ChallanPaymentStatus.ALL Then
                    lsStrSql = lsStrSql + " AND PaymentStatus  = " & iPaymentStatus
                End If

                If msBudgetID <> "All" Then
                    lsStrSql = lsStrSql + " And A.ID In (" & msBudgetID & ")"
                End If
                If pbIsLeaveIntialFee Then
                    ' Lines with ChallanType 0 are left out only when pbIsLeaveIntialFee is True.
                    lsStrSql = lsStrSql + " AND BT.ChallanType<>0"

                End If

                ' The #1/1/1900# default acts as "no end date" and is replaced by the current date
                ' and time before the range filter is built.
                If pdtToDate = #1/1/1900# Then
                    pdtToDate = Now
                End If

                ' Each case passes the matching column name to clsEnums.GetDateRangeFilteration,
                ' with " AND " and " BETWEEN " as joining words. A DateType value not listed here
                ' adds no date filter at all.
                Select Case msFilterOn
                    Case DateType.ApprovedDate
                        lsStrSql = lsStrSql + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovedDate", " AND ", " BETWEEN ")
                    Case DateType.InwardDate
                        lsStrSql = lsStrSql + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN ")
                    Case DateType.SanctionDate
                        lsStrSql = lsStrSql + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "SanctionDate", " AND ", " BETWEEN ")
                    Case DateType.ChallanDate
                        lsStrSql = lsStrSql + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ")
                    Case DateType.PaymentDate
                        lsStrSql = lsStrSql + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "PaymentDate", " AND ", " BETWEEN ")
                End Select
                ' SortID is a grouping column, so a caller's sort text can name it.
                lsStrSql = lsStrSql + "  group by A.Id,A.Description,A.SortID  "

                If psSortOnColumn <> "" Then
                    lsStrSql = lsStrSql + "  order by " & psSortOnColumn & " "
                Else
                    lsStrSql = lsStrSql + "  order by A.Description"
                End If

            Else
                'WithOut Child head condition
                lsStrSql = " SELECT  Mst1.ID,Mst1.Description, Mst1.Id, count(BT.ChallanId) as NoOfRec,sum(AmountbyAuthority) as TotAmount  " & _
                           " from B_ProposalChallanHeads CB " & _
                            " inner join B_MstBudgetHeads A ON A.Id=CB.BudgetId  " & _
                            " Left Outer Join B_MstBudgetHeads Mst1 On Mst1.Id = Case A.ParentID WHEN 0 THEN  A.ID ELSE A.ParentID  END   " & _
                            " inner join B_ProposalChallans BT ON CB.ChallanId=BT.ChallanId  " & _
                            " Left Outer Join B_ProposalChallanReceipt RT On RT.ChallanId=BT.ChallanId  Left Outer Join B_ProjectDetails as Prop On Prop.ProposalID = BT.ProposalID " & _
                            " where 1=1 " & _
                            " And AmountbyAuthority > 0  "

                If iProposalId > 0 Then
                    lsStrSql = lsStrSql + " AND BT.ProposalID  = " & iProposalId
                End If
                If iPaymentStatus <> ChallanPaymentStatus.ALL Then
                    lsStrSql = lsStrSql + " AND PaymentStatus  = " & iPaymentStatus
                End If
                If pbIsLeaveIntialFee Then
                    lsStrSql = lsStrSql + " AND BT.ChallanType<>0"
                End If


                ' With a budget list, challan lines are counted when their top-level head is
                ' in that list, so lines on child heads count toward their parent.
                If msBudgetID <> "All" Then
                    lsStrSql = lsStrSql + " AND Mst1.Id In ( " + msBudgetID + ")"
                End If
                If pdtToDate = #1/1/1900# Then
                    pdtToDate = Now
                End If

                Select Case msFilterOn
                    Case DateType.ApprovedDate
                        lsStrSql = lsStrSql + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovedDate", " AND ", " BETWEEN ")
                    Case DateType.InwardDate
                        lsStrSql = lsStrSql + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN ")
                    Case DateType.ChallanDate
                        lsStrSql = lsStrSql + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ")
                    Case DateType.SanctionDate
                        lsStrSql = lsStrSql + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "SanctionDate", " AND ", " BETWEEN ")
                    Case DateType.PaymentDate
                        lsStrSql = lsStrSql + clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "PaymentDate", " AND ", " BETWEEN ")
                End Select


                ' Grouping on Mst1 keeps a head with ParentID 0 as itself and merges a child into
                ' its direct parent. For example, head 15 with ParentID 4 adds to the row of head
                ' 4. Only one level is climbed.
                lsStrSql = lsStrSql + "  group by Mst1.Id,Mst1.Description,Mst1.SortID  "
                If psSortOnColumn <> "" Then
                    lsStrSql = lsStrSql + "  order by " & psSortOnColumn & " "
                Else
                    lsStrSql = lsStrSql + "  order by Mst1.Description "

                End If

            End If

            ' The Finally below runs after the return value has been taken, so clearing lsStrSql
            ' does not affect the result.
            Return GetData(lsStrSql.ToString, , Nothing)

        Catch ex As Exception
            ' As in the other method, the error is logged and the function returns Nothing.
            ErrorLog(Today, "SeBPAMS.Reports", "Reports", "B_GetBudgetHeadWiseFeeCollection", ex.Message)
        Finally
            lsStrSql = Nothing
        End Try
    End Function
End Class
