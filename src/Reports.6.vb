' Builds and runs SQL text for two reports: a challan reconciliation list and a monthly summary of
' inward cases. Each public function starts from a fixed SELECT ending in "where 1=1" so that
' every optional filter can be appended as " AND ...", then passes the finished text to GetData
' against "TCDataSource". "ALL" or 0 in a parameter means that filter is left out. Text values
' have single quotes doubled before being quoted, and numbers are appended as digits. IsColumnList
' screens a caller's sort list and GetInList builds an IN body; on any exception the error is
' logged and the function returns Nothing.
Imports System.Text
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.BPAMS
Partial Public Class Reports

#Region " Functions "

    ''' <summary>
    ''' Lists reconciled challans filtered by department type, reconcile date range, proposal and
    ''' challan number. The default sTtype "BP" filters DeptType; only the exact text "ALL" skips
    ''' that filter, while sChallanNo is trimmed and upper-cased before its "ALL" test.
    ''' </summary>
    Public Function GetReconcilation(Optional ByVal mlProposalIDc As Long = 0, Optional ByVal sChallanNo As String = "ALL", Optional ByVal sTtype As String = "BP", Optional ByVal stxtfrdate As DateTime = #1/1/1900#, Optional ByVal stxttodate As DateTime = #1/1/1900#, Optional ByVal SortOrder As String = "", Optional ByVal Orderby As SortOrd = SortOrd.ASCENDING) As DataSet
        Dim sBuilder As New System.Text.StringBuilder
        Try
            sBuilder.Append(" SELECT SrNo,ChallanId, ProposalID, ChallanNo,  PaymentMode, " & vbCrLf & _
                    " DraftChqNo, BankName, BranchName, ChallanAmount, PaymentDate, " & vbCrLf & _
                    " ReconcileDate, DeptType " & vbCrLf & _
                    " From BPPMC_RECONCILCHALLAN where 1=1 ")

            If sTtype <> "ALL" Then
                sBuilder.Append(" AND DeptType = '" & Replace(sTtype, "'", "''") & "' ")
            End If

            If Len(Trim(stxtfrdate)) = 0 Then stxtfrdate = #1/1/1900#
            If Len(Trim(stxttodate)) = 0 Then stxttodate = Now
            ' The 1/1/1900 default to-date becomes the current moment, so with both dates
            ' defaulted the range covers everything reconciled up to now.
            If stxttodate = #1/1/1900# Then stxttodate = Now
            ' The date clause text comes from clsEnums.GetDateRangeFilteration, given
            ' ReconcileDate as the column and " AND " and " BETWEEN " as the connectors.
            sBuilder.Append(clsEnums.GetDateRangeFilteration(stxtfrdate, stxttodate, "ReconcileDate", " AND ", " BETWEEN "))

            ' The Long is compared as text, so 0 means no proposal filter. Any other value is
            ' appended as bare digits, which needs no quoting.
            If Trim(mlProposalIDc) <> "0" Then
                sBuilder.Append(" AND  ProposalID = " & mlProposalIDc)
            End If

            If UCase(Trim(sChallanNo)) <> "ALL" Then
                ' Doubling quotes keeps the value inside the literal, e.g. O'Neil becomes
                ' 'O''Neil'.
                sBuilder.Append(" AND  ChallanNo = '" & Replace(sChallanNo, "'", "''") & "'")
            End If

            ' SortOrder goes into the SQL unquoted, so it is used only when IsColumnList accepts
            ' it; otherwise the default order applies. The direction is appended after the whole
            ' list, so it binds only to the last column: "ProposalID, PaymentDate" with DESCENDING
            ' gives "order by ProposalID, PaymentDate DESC".
            If Len(Trim(SortOrder)) > 0 AndAlso IsColumnList(SortOrder) Then
                If Orderby = SortOrd.ASCENDING Then
                    sBuilder.Append(" order by " & SortOrder & " ASC ")
                Else
                    sBuilder.Append(" order by " & SortOrder & " DESC ")
                End If
            Else
                If Orderby = SortOrd.ASCENDING Then
                    ' In the default order the direction applies only to ChallanId, and ProposalID
                    ' stays ascending.
                    sBuilder.Append(" ORDER BY ProposalID, ChallanId ASC ")
                Else
                    sBuilder.Append(" ORDER BY ProposalID, ChallanId DESC ")
                End If
            End If

            Return RALNETEC.DataAccess.clsDataAccessFunctions.GetData(sBuilder.ToString(), "", Nothing, "TCDataSource")
        Catch ex As Exception
            ' After logging, the function falls through without a Return and yields Nothing, so
            ' callers must test the result.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "getReconcilation", ex.Message)
        Finally
            sBuilder = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Sums the case counters of vw_SummeryReport per calendar month of InwardDate, from 1 Jan 2004
    ''' up to now by default. Plot area, case subtype, ward, department and proposed project filters
    ''' are added before grouping.
    ''' </summary>
    Public Function GetSummary(Optional ByVal pdtFromDate As DateTime = #1/1/2004#, _
                        Optional ByVal pdtToDate As DateTime = #1/1/1900#, Optional ByVal sCaseTrack As String = "RT", Optional ByVal psSortOnColumn As String = " MonthYear ", _
                        Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING, _
                        Optional ByVal piPlotArea As Double = 0, Optional ByVal sDeptNm As String = "BP", _
                        Optional ByVal piPlotSize As Double = 1000, Optional ByVal piCategoryOfCase As Integer = 0, _
                        Optional ByVal piZone As Integer = 0, Optional ByVal psProposedProject As String = "ALL", _
                        Optional ByVal psInwardType As String = "ALL") As DataSet

        Dim sBuilder As New System.Text.StringBuilder

        Try
            Dim sDBUsedForDB As String = UCase(GetDataSourceType())
            ' Chooses the SQL dialect. "ORACLE" gets To_Char and || concatenation; any other
            ' source type gets DATENAME, + and CONVERT. Only the second branch returns
            ' TotalNotInFormat, TotalOnHold and MsgSubTypID and applies psInwardType, so the two
            ' result sets have different columns.
            If sDBUsedForDB = "ORACLE" Then

                sBuilder.Append(" select  " & vbCrLf &
                                " sum(totalInward) as TotalInward,sum(TotalNotApproved) as TotalNotApproved," & vbCrLf &
                                " sum(TotalSendToLPA) as TotalSendToLPA,sum(TotalApproved) as TotalApproved," & vbCrLf &
                                " sum(TotalInProcess) as TotalInProcess,sum(TotalSanctioned) as TotalSanctioned,  " & vbCrLf &
                                " Upper(substring(To_Char(InwardDate,'month'),1,3)) || ' ' || DATEPART('yyyy',InwardDate)  as MonthYear, " & vbCrLf &
                                " TO_NUMBER (DATEPART('yyyy',InwardDate) * 100 + DATEPART('m',InwardDate)) AS MonthYearInt " & vbCrLf &
                                " From vw_SummeryReport  Where 1=1 ")
                If pdtToDate = #1/1/1900# Then pdtToDate = Now
                If UCase(Trim(sCaseTrack)) <> "ALL" Then sBuilder.Append(" AND CaseTrack = '" & Replace(sCaseTrack, "'", "''") & "'")
                ' piPlotArea picks the comparison: 1 keeps PlotArea <= piPlotSize and 2 keeps
                ' PlotArea > piPlotSize. With the default size of 1000, a value of 2 adds
                ' "PlotArea > 1000"; 0 or any other value adds nothing.
                If piPlotArea <> 0 Then
                    If piPlotArea = 1 Then
                        sBuilder.Append(" AND PlotArea <= " & piPlotSize)
                    ElseIf piPlotArea = 2 Then
                        sBuilder.Append(" AND PlotArea > " & piPlotSize)
                    End If
                End If


                If piCategoryOfCase <> 0 Then
                    sBuilder.Append(" AND casesubtype = " & piCategoryOfCase)
                End If
                If piZone <> 0 Then
                    sBuilder.Append(" AND WardID = " & piZone)
                End If

                If UCase(sDeptNm) <> "ALL" Then
                    ' A comma in the value hands the list to GetComma to build the IN body. A
                    ' single value is compared as an escaped literal, and UCase is applied without
                    ' Trim, so " ALL" is treated as a department name.
                    If InStr(1, sDeptNm, ",") > 0 Then
                        sDeptNm = GetComma(sDeptNm)
                        sBuilder.Append(" AND CaseDept in (" & sDeptNm & ")")
                    Else
                        sBuilder.Append(" AND CaseDept ='" & Replace(sDeptNm, "'", "''") & "'")
                    End If
                End If

                If UCase(psProposedProject) <> "ALL" Then
                    If InStr(1, psProposedProject, ",") > 0 Then
                        psProposedProject = GetComma(psProposedProject)
                        sBuilder.Append(" AND ProposedProject in (" & psProposedProject & ")")
                    Else
                        sBuilder.Append(" AND ProposedProject ='" & Replace(psProposedProject, "'", "''") & "'")
                    End If
                End If

                sBuilder.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))
                ' The GROUP BY repeats the SELECT's month expressions exactly, because an
                ' aggregate query may select only grouped expressions.
                sBuilder.Append(" group by Upper(substring(to_char(InwardDate,'month'),1,3)) || ' ' || DATEPART('yyyy',InwardDate), " &
                                "TO_NUMBER (DATEPART('yyyy',InwardDate) * 100 + DATEPART('m',InwardDate)) ")
                sBuilder.Append(" order by TO_NUMBER (DATEPART('yyyy',InwardDate) * 100 + DATEPART('m',InwardDate))")
            Else
                sBuilder.Append(" select  " & vbCrLf &
                                " sum(totalInward) as TotalInward,sum(TotalNotApproved) as TotalNotApproved," & vbCrLf &
                                " sum(TotalSendToLPA) as TotalSendToLPA,sum(TotalApproved) as TotalApproved," & vbCrLf &
                                " sum(TotalInProcess) as TotalInProcess,sum(TotalSanctioned) as TotalSanctioned,  " & vbCrLf &
                                " sum(TotalNotInFormat) as TotalNotInFormat,  " & vbCrLf &
                                " sum(TotalOnHold) as TotalOnHold,  " & vbCrLf &
                                " Upper(substring(DATENAME(month,InwardDate),1,3)) + ' ' + DATENAME(year,InwardDate)  as MonthYear, " & vbCrLf &
                                " CONVERT(int, DATEPART(yyyy,InwardDate) * 100 + DATEPART(m,InwardDate)) AS MonthYearInt, " & vbCrLf &
                                " MsgSubTypID as MsgSubTypID " & vbCrLf &
                                " From vw_SummeryReport  Where 1=1 ")

                If pdtToDate = #1/1/1900# Then pdtToDate = Now
                If UCase(Trim(sCaseTrack)) <> "ALL" Then sBuilder.Append(" AND CaseTrack = '" & Replace(sCaseTrack, "'", "''") & "'")
            If piPlotArea <> 0 Then
                If piPlotArea = 1 Then
                    sBuilder.Append(" AND PlotArea <= " & piPlotSize)
                ElseIf piPlotArea = 2 Then
                    sBuilder.Append(" AND PlotArea > " & piPlotSize)
                End If
            End If


            If piCategoryOfCase <> 0 Then
                sBuilder.Append(" AND casesubtype = " & piCategoryOfCase)
            End If
            If piZone <> 0 Then
                sBuilder.Append(" AND WardID = " & piZone)
            End If

            If UCase(sDeptNm) <> "ALL" Then
                If InStr(1, sDeptNm, ",") > 0 Then
                    sDeptNm = GetComma(sDeptNm)
                    sBuilder.Append(" AND CaseDept in (" & sDeptNm & ")")
                Else
                    sBuilder.Append(" AND CaseDept ='" & Replace(sDeptNm, "'", "''") & "'")
                End If
            End If

            If UCase(psProposedProject) <> "ALL" Then
                If InStr(1, psProposedProject, ",") > 0 Then
                    psProposedProject = GetComma(psProposedProject)
                    sBuilder.Append(" AND ProposedProject in (" & psProposedProject & ")")
                Else
                    sBuilder.Append(" AND ProposedProject ='" & Replace(psProposedProject, "'", "''") & "'")
                End If
            End If

            'Inward Type Condition
            If UCase(psInwardType) <> "ALL" Then
                sBuilder.Append(" AND  MsgSubTypID in (" & GetInList(psInwardType) & ")")
            End If

            sBuilder.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))
                ' Grouping also by MsgSubTypID yields one row per month and inward subtype, so a
                ' month's total means adding its rows together.
                sBuilder.Append(" group by Upper(substring(DATENAME(month,InwardDate),1,3)) + ' ' + DATENAME(year,InwardDate), " & _
                                "CONVERT(int, DATEPART(yyyy,InwardDate) * 100 + DATEPART(m,InwardDate)),MsgSubTypID ")
                sBuilder.Append(" order by CONVERT(int, DATEPART(yyyy,InwardDate) * 100 + DATEPART(m,InwardDate))")
            End If
            ' Both dialect branches end here with the same GetData call.
            Return RALNETEC.DataAccess.clsDataAccessFunctions.GetData(sBuilder.ToString(), "", Nothing, "TCDataSource")

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetSummary", ex.Message)
        Finally
            sBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Accepts a comma list only if every part, once trimmed, is an identifier (letters, digits,
    ''' underscore, dots, not starting with a digit or dot) with an optional ASC or DESC. "a.Name
    ''' DESC, Id" passes, while "Id;" or a trailing comma as in "Id," fails because an empty part
    ''' does not match.
    ''' </summary>
    Private Shared Function IsColumnList(ByVal sColumns As String) As Boolean
        For Each sPart As String In sColumns.Split(","c)
            If Not Regex.IsMatch(sPart.Trim(), "^[A-Za-z_][A-Za-z0-9_\.]*(\s+(ASC|DESC))?$", RegexOptions.IgnoreCase) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Each comma part is trimmed. A part that parses as Long is rewritten in invariant form, and
    ''' anything else is quoted with its quotes doubled. For example "3, 007 ,A'B" becomes
    ''' 3,7,'A''B'.
    ''' </summary>
    Private Shared Function GetInList(ByVal sValues As String) As String
        Dim sItems As New List(Of String)
        For Each sPart As String In sValues.Split(","c)
            Dim sItem As String = sPart.Trim()
            Dim lValue As Long
            If Long.TryParse(sItem, lValue) Then
                sItems.Add(lValue.ToString(System.Globalization.CultureInfo.InvariantCulture))
            Else
                sItems.Add("'" & Replace(sItem, "'", "''") & "'")
            End If
        Next
        Return String.Join(",", sItems)
    End Function

#End Region

End Class
