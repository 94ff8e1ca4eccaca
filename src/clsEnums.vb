Imports RALNETEC.DataAccess
''' <summary>
''' Shared helpers that build SQL fragments by joining strings: sort clauses, date-range filters and
''' quoted literals.
''' </summary>
Public Class clsEnums

    ''' <summary>
    ''' Returns Nothing when psSortCols is blank or when a step throws, because the exception is
    ''' caught and those paths have no Return.
    ''' </summary>
    Public Shared Function MkSortClause(ByVal psSortCols As String, Optional ByVal pbAscending As Boolean = True) As String

        Try
            If psSortCols.Trim <> "" Then
                Dim lsOrderBy As String
                Dim lsOrder As String = IIf(pbAscending, " ASC ", " DESC ")

                ' The direction goes before each comma and after the last column, so a mapped list
                ' "A,B" in ascending order becomes "A ASC , B ASC ".
                lsOrderBy = Replace(Reports.SqlSortColumn(psSortCols), ",", lsOrder & ", ") & lsOrder

                Return " Order By " & lsOrderBy
            End If
        Catch oExp As Exception

        Finally

        End Try

    End Function

    Public Shared Function GetDateRangeFilteration(ByVal pdtStartDate As Date _
                                    , ByVal pdtEndDate As Date _
                                    , ByVal psDatabaseFieldName As String _
                                    , Optional ByVal psOperator As String = " AND " _
                                    , Optional ByVal psRangeOperator As String = " BETWEEN ") As String

        ' This is never assigned, so it holds Date.MinValue. A start equal to it is sent as the
        ' literal 1-1-1900, and an end equal to it becomes the server's current date.
        Dim pdtDefaultMinValue As Date 'To filter out the missing values from whereclause.

        Dim lsWhereCriteria As String = String.Empty

        ' The data source type is upper-cased before matching. In every branch the result stays
        ' empty when both dates equal 1/1/1900.
        Select Case UCase(clsDataAccessFunctions.GetDataSourceType)
            Case "DB2"
                If pdtStartDate <> #1/1/1900# Or pdtEndDate <> #1/1/1900# Then
                    ' psOperator leads so the fragment can be appended to an existing WHERE
                    ' clause. The start is padded to 00:00:00 and the end to 23:59:59, so whole
                    ' days are included.
                    lsWhereCriteria &= " " & psOperator _
                        & " BpamsPmcDate(Replace(" & psDatabaseFieldName & ",'1/1/1900 12:00:00','1/1/1900 12:00:00 PM'))>= " _
                        & " " & "TO_DATE(" & GetQuote(IIf(pdtStartDate = pdtDefaultMinValue, " 1-1-1900", pdtStartDate.ToString("MM-dd-yyyy 00:00:00"))) & ",'mm-dd-yyyy HH24:MI:SS')" _
                        & " AND BpamsPmcDate(Replace(" & psDatabaseFieldName & ",'1/1/1900 12:00:00','1/1/1900 12:00:00 PM'))<= " _
                        & "TO_DATE(" & IIf(pdtEndDate = pdtDefaultMinValue, " Date(GetDate()) ", GetQuote(pdtEndDate.ToString("MM-dd-yyyy 23:59:59"))) & ",'mm-dd-yyyy HH24:MI:SS')" & vbNewLine
                End If
            Case "ORACLE"
                If pdtStartDate <> #1/1/1900# Or pdtEndDate <> #1/1/1900# Then
                    lsWhereCriteria &= " " & psOperator _
                        & psDatabaseFieldName & " " _
                        & psRangeOperator & " " _
                        & "TO_DATE(" & GetQuote(IIf(pdtStartDate = pdtDefaultMinValue, " 1-1-1900", pdtStartDate.ToString("MM-dd-yyyy 00:00:00"))) & ",'mm-dd-yyyy HH24:MI:SS')" _
                        & " AND " _
                        & "TO_DATE(" & IIf(pdtEndDate = pdtDefaultMinValue, " Date(GetDate()) ", GetQuote(pdtEndDate.ToString("MM-dd-yyyy 23:59:59"))) & ",'mm-dd-yyyy HH24:MI:SS')" & vbNewLine
                End If
            Case Else
                If pdtStartDate <> #1/1/1900# Or pdtEndDate <> #1/1/1900# Then
                    ' Dates go out as quoted MM-dd-yyyy text with milliseconds, and GetDate() is
                    ' used as the open end.
                    lsWhereCriteria &= " " & psOperator & psDatabaseFieldName & " " & psRangeOperator & " " _
                            & GetQuote(IIf(pdtStartDate = pdtDefaultMinValue, " 1-1-1900", pdtStartDate.ToString("MM-dd-yyyy 00:00:00.000"))) & " AND " _
                            & IIf(pdtEndDate = pdtDefaultMinValue, " GetDate() ", GetQuote(pdtEndDate.ToString("MM-dd-yyyy 23:59:59.000"))) & vbNewLine
                End If
        End Select

        Return lsWhereCriteria

    End Function

    ''' <summary>
    ''' Trims the text, doubles any embedded quotes and wraps it in single quotes, so O'Neil becomes
    ''' 'O''Neil'. A % goes inside the closing quote on request. Blank input gives '', and Nothing
    ''' throws inside the Try and returns Nothing.
    ''' </summary>
    Public Shared Function GetQuote(ByVal psInputString As String _
                                        , Optional ByVal pbIncludeWildCard As Boolean = False) As String
        Dim arlWordBuilder As New System.Text.StringBuilder
        Try

            psInputString = psInputString.Trim
            If psInputString.Length > 0 Then
                arlWordBuilder.Append("'").Append(Replace(psInputString, "'", "''")).Append(IIf(pbIncludeWildCard, "%", "")).Append("'")
            Else : arlWordBuilder.Append("''")
            End If

            Return arlWordBuilder.ToString
        Catch oExp As Exception

        Finally

        End Try
    End Function

    ''' <summary>
    ''' Quotes a comma list for IN: "a, b" becomes 'a, b', then 'a,b', then 'a', 'b'. Blank input
    ''' comes back unchanged.
    ''' </summary>
    Public Shared Function GetQuoteForIn(ByVal psVal As String)
        If Trim(psVal) <> "" Then
            psVal = GetQuote(psVal)
            psVal = Replace(psVal, ", ", ",")
            psVal = Replace(psVal, ",", "', '")
        End If
        Return psVal
    End Function
End Class
