#Region "Imports"

Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Math

Imports RALNETEC.Verification
Imports RALNETEC.DataAccess

#End Region

Partial Public Class Reports

#Region "mis"

    ''' <summary>
    ''' Returns one row per record from the ScrutinyRevenue table function for the budget, challan
    ''' status and date range. The two dates are passed through clsEnums.GetQuote before being put
    ''' into the SQL text. On any exception the message goes to clsFunctions.ErrorLog and the
    ''' function falls through, returning Nothing.
    ''' </summary>
    Public Function GetDetailScrutinyRevenue(ByVal iBudgetID As Integer, ByVal ChallanStatus As Integer, ByVal pdtFromDate As Date, ByVal pdtToDate As Date) As System.Data.DataSet
        Dim msSelectQuery As String
        Try

            msSelectQuery = "select ProposalID , TotalInward, CaseType , BCPNO , ProposalType , ProposedProject ," & _
                        " WardID , Amount , Area, ChallanDate, VerificationDate, TempNo, LocationName from " & _
                        "DBO.ScrutinyRevenue(" & iBudgetID & "," & ChallanStatus & "," & clsEnums.GetQuote(pdtFromDate, False) & "," & clsEnums.GetQuote(pdtToDate, False) & ")"

            Return clsDataAccessFunctions.GetData(msSelectQuery.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetDetailScrutinyRevenue", ex.Message)
        End Try
    End Function

    Public Function GetScrutinyRevenue(ByVal iBudgetID As Integer, ByVal ChallanStatus As Integer, ByVal pdtFromDate As Date, ByVal pdtToDate As Date) As System.Data.DataSet
        Dim msSelectQuery As String
        Try

            ' Calls the same table function with the same arguments as GetDetailScrutinyRevenue
            ' but sums TotalInward, Amount and Area, so the result is a single totals row that
            ' matches the detail report.
            msSelectQuery = "select Sum(TotalInward) As TotalInward , Sum(Amount) as Amount  , Sum(Area) As Area from " & _
                        "DBO.ScrutinyRevenue(" & iBudgetID & "," & ChallanStatus & "," & clsEnums.GetQuote(pdtFromDate, False) & "," & clsEnums.GetQuote(pdtToDate, False) & ")"

            Return clsDataAccessFunctions.GetData(msSelectQuery.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetScrutinyRevenue", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The 1/1/1900 defaults on both dates mean "not given", "-1" for ChallanStatus means every
    ''' status, and msType defaults to "C". Like the other reports, it logs the exception and
    ''' returns Nothing on failure.
    ''' </summary>
    Public Function GetDailyCollection(Optional ByVal ChallanStatus As String = "-1", Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal msType As String = "C") As System.Data.DataSet
        Dim msSelectQuery As String
        Try
            ' The self-join on BPTMC_BudgetMaster maps each budget head to its parent, or to
            ' itself when ParentID is 0. The amounts are therefore summed under top-level heads,
            ' one row per proposal, head, challan and receipt.
            msSelectQuery = "Select BP.ProposalID as ProposalID, Pincode2 as ReceivedDate,BP.BCPNO as FileNo,BP.TempNo, BP.ApplicantName as ApplicantName , BP.OwnerFname," & _
                  " Mst1.ID,Mst1.Description, Mst1.Id, sum(Amount) as TotAmount, BT.ChallanNo, BT.ChallanDate, RT.ReceiptNo, BT.VerificationDate " & _
                  "From BPPMC_TemplateProposals BP " & _
                  "Inner Join BP_Proposal_AnnexureA1 A1 On A1.ProposalID=BP.ProposalID " & _
                  "Inner Join BP_Proposal_AnnexureA2 A2 On A2.ProposalID=BP.ProposalID " & _
                  "Inner Join BP_Proposal_AnnexureB B On B.ProposalID=BP.ProposalID " & _
                  "Inner Join Message Msg On Msg.MsgId=BP.DocID " & _
                  "Inner Join BPTMC_TemplateChallan BT On BT.ProposalId=BP.ProposalId " & _
                  "Inner Join BPTMC_ReconcilChallan RT On RT.ChallanId=BT.ChallanId " & _
                  "Inner Join BPTMC_ChallanBudgetDetails CB On CB.ChallanId=BT.ChallanId " & _
                  "Inner join BPTMC_BudgetMaster A ON A.Id=CB.BudgetId  Left Outer Join BPTMC_BudgetMaster Mst1 On Mst1.Id = Case A.ParentID WHEN 0 THEN  A.ID ELSE A.ParentID  END " & _
                  "where 1=1 "
            If ChallanStatus <> "-1" Then
                ' ChallanStatus may be a comma-separated list. Only the entries that parse as
                ' integers reach the IN list.
                msSelectQuery += " And ChallanStatus In(" & GetIntegerList(ChallanStatus) & ") "
            End If
            ' An unset to-date becomes the current time. An unset from-date stays at 1/1/1900 and
            ' is passed to the range filter as it is.
            If pdtToDate = #1/1/1900# Then
                pdtToDate = Now()
            End If
            ' A blank msType drops the budget-type filter, so every head type is reported.
            If Trim(msType) <> "" Then
                msSelectQuery += " And Mst1.Type In(" & clsEnums.GetQuote(msType, False) & ") "
            End If
            msSelectQuery += clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "BT.VerificationDate", " AND ", " BETWEEN ")

            ' The GROUP BY has to repeat every non-aggregated column of the select list, or the
            ' Sum(Amount) query fails.
            msSelectQuery += " Group by BP.ProposalID , Pincode2 ,BP.BCPNO ,BP.TempNo, BP.ApplicantName , BP.OwnerFname, Mst1.Id,Mst1.Description ,BT.ChallanNo, BT.ChallanDate, RT.ReceiptNo, BT.VerificationDate Order by BP.BCPNO, BP.ProposalID "

            Return clsDataAccessFunctions.GetData(msSelectQuery.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetDailyCollection", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds a comma-separated list from the entries that parse as integers and drops the rest.
    ''' For example, "1, x,3" gives "1,3". Input with no valid integers gives an empty string.
    ''' </summary>
    Private Function GetIntegerList(ByVal psValues As String) As String
        Dim lsResult As New StringBuilder
        Dim liValue As Integer
        For Each lsItem As String In Split(psValues, ",")
            If Integer.TryParse(Trim(lsItem), liValue) Then
                ' The separator goes in only before the second and later values, so the list never
                ' starts or ends with a comma.
                If lsResult.Length > 0 Then
                    lsResult.Append(",")
                End If
                lsResult.Append(liValue)
            End If
        Next
        Return lsResult.ToString
    End Function

    ''' <summary>
    ''' msQueryString is a comma-separated list of extra pivot columns. It is added to the select
    ''' list and also used as a row filter. menBudgetHeadType picks the pivot view. The other
    ''' parameters add optional status, zone, payment-date and sort clauses.
    ''' </summary>
    Public Function GetBudgetsDynamic(Optional ByVal pdtPaymentFromDate As Date = #1/1/1900#, Optional ByVal pdtPaymentToDate As Date = #1/1/1900#, Optional ByVal msQueryString As String = "", Optional ByVal menBudgetHeadType As BudgetHeadType = BudgetHeadType.WithChild, Optional ByVal iPaymentStatus As ChallanPaymentStatus = ChallanPaymentStatus.ALL, Optional ByVal psZoneId As String = "", Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING) As DataSet
        Dim LsWhereSearchClause As String
        Dim lsTrimmedQuote As String
        Try
            If Trim(msQueryString) <> "" Then
                ' Turns "ColA,ColB" into "ColA+ColB" for the "> 0" filter, which keeps only rows
                ' where the chosen columns add up to more than zero. When msQueryString is blank
                ' this stays Nothing, and Trim of Nothing is "", so no filter is added.
                lsTrimmedQuote = Replace(msQueryString, ",", "+")
            End If
            If menBudgetHeadType = BudgetHeadType.WithChild Then
                LsWhereSearchClause = "Select BCPNO,Challandate,ChallanNo ,TotalChallanAmount, InwardDate, ChallanStatus,PaymentDate,ReceiptNo ,OwnerName,ChallanType"
                ' Putting a comma in front and then trimming trailing commas means that an empty
                ' msQueryString leaves the select list unchanged. For example, "A,B," becomes
                ' ",A,B".
                LsWhereSearchClause = LsWhereSearchClause & ("," & msQueryString).TrimEnd(","c)
                LsWhereSearchClause = LsWhereSearchClause & " From vw_PivotRevenueReport Where 1 = 1"
                If Trim(lsTrimmedQuote) <> "" Then
                    LsWhereSearchClause = LsWhereSearchClause & " And (" & lsTrimmedQuote & ") > 0 "
                End If
                ' ChallanPaymentStatus.ALL skips the status filter. Any other value is compared by
                ' its numeric value.
                If iPaymentStatus <> ChallanPaymentStatus.ALL Then
                    LsWhereSearchClause = LsWhereSearchClause & " And ChallanStatus=" & iPaymentStatus
                End If
                If Trim(psZoneId) <> "" Then
                    ' psZoneId is passed through SqlIdList before it goes into the AreaCode IN
                    ' list.
                    LsWhereSearchClause = LsWhereSearchClause & " And AreaCode In (" & SqlIdList(psZoneId) & ")"
                End If

                If Len(Trim(pdtPaymentFromDate)) = 0 Then
                    pdtPaymentFromDate = #1/1/1900#
                End If

                If Len(Trim(pdtPaymentToDate)) = 0 Then
                    pdtPaymentToDate = Now()
                End If

                If pdtPaymentToDate = #1/1/1900# Then
                    pdtPaymentToDate = Now()
                End If

                ' The payment-date range is added only when the from-date's year is later than
                ' 1900. Leaving the from-date at its default therefore returns all payment dates,
                ' even though the to-date was set to Now.
                If pdtPaymentFromDate.Year > 1900 And pdtPaymentFromDate.Year > 1900 Then
                    LsWhereSearchClause += clsEnums.GetDateRangeFilteration(pdtPaymentFromDate, pdtPaymentToDate, "PaymentDate", " AND ", " BETWEEN ")
                End If
                ' A blank sort column is replaced by a single space, which still trims to zero
                ' length. As a result, no ORDER BY is added unless a column is given.
                If Len(Trim(psSortOnColumn)) = 0 Then
                    psSortOnColumn = " "
                End If
                If Len(Trim(psSortOnColumn)) > 0 Then
                    If SortBy = SortOrd.ASCENDING Then
                        ' The column name goes through SqlSortColumn before it is appended, and
                        ' SortBy picks ASC or DESC.
                        LsWhereSearchClause += " Order by " & SqlSortColumn(psSortOnColumn) & " ASC "
                    Else
                        LsWhereSearchClause += " Order by  " & SqlSortColumn(psSortOnColumn) & " DESC "
                    End If
                End If
            Else
                ' Every head type other than WithChild reads from vw_PivotRevenueReportWithParent.
                ' The filter, date and sort steps below repeat those of the WithChild branch
                ' clause for clause.
                LsWhereSearchClause = "Select BCPNO,Challandate,ChallanNo ,TotalChallanAmount, InwardDate, ChallanStatus, PaymentDate,ReceiptNo ,OwnerName,ChallanType"
                LsWhereSearchClause = LsWhereSearchClause & ("," & msQueryString).TrimEnd(","c)
                LsWhereSearchClause = LsWhereSearchClause & " From vw_PivotRevenueReportWithParent Where 1 = 1 "
                If Trim(lsTrimmedQuote) <> "" Then
                    LsWhereSearchClause = LsWhereSearchClause & " And (" & lsTrimmedQuote & ") > 0 "
                End If
                If iPaymentStatus <> ChallanPaymentStatus.ALL Then
                    LsWhereSearchClause = LsWhereSearchClause & " And ChallanStatus=" & iPaymentStatus
                End If
                If Trim(psZoneId) <> "" Then
                    LsWhereSearchClause = LsWhereSearchClause & " And AreaCode In (" & SqlIdList(psZoneId) & ")"
                End If

                If Len(Trim(pdtPaymentFromDate)) = 0 Then
                    pdtPaymentFromDate = #1/1/1900#
                End If

                If Len(Trim(pdtPaymentToDate)) = 0 Then
                    pdtPaymentToDate = Now()
                End If

                If pdtPaymentToDate = #1/1/1900# Then
                    pdtPaymentToDate = Now()
                End If

                If pdtPaymentFromDate.Year > 1900 And pdtPaymentFromDate.Year > 1900 Then
                    LsWhereSearchClause += clsEnums.GetDateRangeFilteration(pdtPaymentFromDate, pdtPaymentToDate, "PaymentDate", " AND ", " BETWEEN ")
                End If

                If Len(Trim(psSortOnColumn)) = 0 Then
                    psSortOnColumn = " "
                End If
                If Len(Trim(psSortOnColumn)) > 0 Then
                    If SortBy = SortOrd.ASCENDING Then
                        LsWhereSearchClause += " Order by " & SqlSortColumn(psSortOnColumn) & " ASC "
                    Else
                        LsWhereSearchClause += " Order by  " & SqlSortColumn(psSortOnColumn) & " DESC "
                    End If
                End If
            End If

            ' The Finally block clears the local variable only after this return value has been
            ' built.
            Return (clsDataAccessFunctions.GetData(LsWhereSearchClause.ToString, "", Nothing, "TCDataSource"))

        Catch ex As Exception
            ' On failure the message is logged under the name GetDynamicBudgets, and the function
            ' returns Nothing.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetDynamicBudgets", ex.Message)
        Finally
            LsWhereSearchClause = Nothing
        End Try
    End Function

#End Region

End Class
