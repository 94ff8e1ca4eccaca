Partial Public Class Reports

    ''' <summary>
    ''' Builds a SELECT over one of two pivot views and returns its rows; on any exception it logs
    ''' the message and returns Nothing.
    ''' </summary>
    Function B_GetDynamicBudgets( _
      Optional ByVal pdtPaymentFromDate As Date = #1/1/1900#, _
      Optional ByVal pdtPaymentToDate As Date = #1/1/1900#, _
      Optional ByVal msQueryString As String = "", _
      Optional ByVal menBudgetHeadType As BudgetHeadType = BudgetHeadType.WithChild) As DataSet

        Dim ssql As String

        Try

            Dim selectedItemID As String

            If (Trim(msQueryString) <> "") Then
                ' The comma-separated column list becomes a sum, so "A,B" turns into "A+B" for the
                ' budget-head filter below.
                selectedItemID = Replace(msQueryString, ",", "+")
            End If

            ' WithChild reads vw_PivotRevenueReport; any other head type reads
            ' vw_PivotRevenueReportWithParent, with the same columns and filters.
            If (menBudgetHeadType = BudgetHeadType.WithChild) Then
                ssql = "Select FileNo,Challandate,ChallanNo ,TotalAmountBySystem, ProposalDate as InwardDate, PaymentStatus,ChallanType,ProposalType , "
                ' TrimEnd strips trailing commas and spaces, so an empty column list leaves the
                ' select ending at ProposalType, and "A,B," ends at B.
                ssql = (ssql & msQueryString).TrimEnd(", ".ToCharArray)

                ssql = ssql + " From vw_PivotRevenueReport Where 1 = 1 "

                'If the budget head filteration is selectd, select the budget heads filterated from txtSearchBudgetHead text box.proadd
                'START
                If (Trim(selectedItemID) <> "") Then
                    ' Keeps only rows whose selected budget-head columns sum above zero, such as "
                    ' And (A+B) > 0 ".
                    ssql = ssql & " And (" & selectedItemID & ") > 0 "
                End If
                'END

                If Len(Trim(pdtPaymentFromDate)) = 0 Then
                    pdtPaymentFromDate = #1/1/1900#
                End If

                If Len(Trim(pdtPaymentToDate)) = 0 Then
                    pdtPaymentToDate = Now
                End If

                ' The 1/1/1900 default means no end date, so the range runs up to the current
                ' moment.
                If pdtPaymentToDate = #1/1/1900# Then
                    pdtPaymentToDate = Now
                End If

                ' The date filter on PaymentDate applies only when the from-date year is after
                ' 1900, and the isBudgetHead flag is set only then.
                If pdtPaymentFromDate.Year > 1900 And pdtPaymentFromDate.Year > 1900 Then
                    isBudgetHead = True
                    ssql = ssql + clsEnums.GetDateRangeFilteration(pdtPaymentFromDate, pdtPaymentToDate, "PaymentDate", " AND ", " BETWEEN ")
                End If
            Else

                ssql = "Select FileNo,Challandate,ChallanNo ,TotalAmountBySystem, proposaldate as InwardDate, PaymentStatus,ChallanType, ProposalType ,"
                ssql = (ssql & msQueryString).TrimEnd(", ".ToCharArray)

                ssql = ssql + " From vw_PivotRevenueReportWithParent Where 1 = 1 "

                'If the budget head filteration is selectd, select the budget heads filterated from txtSearchBudgetHead text box.proadd
                'START
                If (Trim(selectedItemID) <> "") Then
                    ssql = ssql & " And (" & selectedItemID & ") > 0 "
                End If
                'END

                If Len(Trim(pdtPaymentFromDate)) = 0 Then
                    pdtPaymentFromDate = #1/1/1900#
                End If

                If Len(Trim(pdtPaymentToDate)) = 0 Then
                    pdtPaymentToDate = Now
                End If

                If pdtPaymentToDate = #1/1/1900# Then
                    pdtPaymentToDate = Now
                End If

                If pdtPaymentFromDate.Year > 1900 And pdtPaymentFromDate.Year > 1900 Then
                    isBudgetHead = True
                    ssql = ssql + clsEnums.GetDateRangeFilteration(pdtPaymentFromDate, pdtPaymentToDate, "PaymentDate", " AND ", " BETWEEN ")
                End If

            End If
            ' The finished SQL runs against the "TCDataSource" connection.
            Return RALNETEC.DataAccess.clsDataAccessFunctions.GetData(ssql.ToString, "", Nothing, "TCDataSource")

        Catch ex As Exception
            ' The error is recorded with today's date and this method's name, and the Catch block
            ' ends without returning a DataSet.
            RALNETEC.DataAccess.clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "B_GetDynamicBudgets", ex.Message)
        Finally
            ssql = Nothing
        End Try

    End Function


End Class
