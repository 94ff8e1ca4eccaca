Imports System.Text
Imports System
Imports System.Data

Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions

Partial Public Class Reports

#Region "    GET MONTH WISE INWARD CASES TORDAVEX "

    ''' <summary>
    ''' Builds and runs one parameterised report query over template proposals, each joined to its
    ''' location, both annexure records and its message, and returns the rows as a DataSet read
    ''' through the "TCDataSource" connection. The data source type picks one of two SQL dialects,
    ''' Oracle or the other branch, and each branch appends the same optional filters. A filter is
    ''' skipped when its argument holds its sentinel: "ALL" for text, 0 for status, subtype and
    ''' plot-area mode, and -1 for zone and ward. Designation ids and sort columns are checked by
    ''' NumericIdList and SortColumnList before they are spliced into the SQL. Any exception,
    ''' including those two checks rejecting input, is logged and the function returns Nothing.
    ''' </summary>
    Public Function GetMonthWiseInwardCases_TORDAVEX(Optional ByVal sDeptNm As String = "BP", _
                                           Optional ByVal sPropTyp As String = "ALL", _
                                           Optional ByVal sCaseTrack As String = "RT", _
                                           Optional ByVal sCaseType As String = "ALL", _
                                           Optional ByVal sBCPNO As String = "ALL", _
                                           Optional ByVal piPlotArea As Double = 0.0, _
                                           Optional ByVal pdtFromDate As Date = #01/01/1900#, _
                                           Optional ByVal pdtToDate As Date = #01/01/1900#, _
                                           Optional ByVal psSortOnColumn As String = "", _
                                           Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING, _
                                           Optional ByVal piPlotSize As Double = 1000, _
                                           Optional ByVal piProposalStatus As Integer = 0, _
                                           Optional ByVal piCaseSubType As Integer = 0, _
                                           Optional ByVal piZone As Integer = -1, _
                                           Optional ByVal piWard As Integer = -1, _
                                           Optional ByVal psProposedProject As String = "ALL", _
                                           Optional ByVal piMsgSubTypeID As Integer = 0, _
                                           Optional ByVal psReservationID As String = "ALL", _
                                           Optional ByVal piCurrentDesigID As String = "ALL") As DataSet
        Dim objDS As DataSet
        Dim sSql As New StringBuilder

        Try
            sSql = New StringBuilder

            ' Only a source type that upper-cases to "ORACLE" gets the Oracle syntax (|| joins and
            ' TO_DATE). Every other value falls to Case Else, which uses + joins and CONVERT.
            Select Case UCase(clsDataAccessFunctions.GetDataSourceType())
                Case "ORACLE"
                    ' BCPNO falls back to TEMPNO when BCPNo is empty. OWNERNAME is the applicant
                    ' name unless that is a single space, in which case the three owner name parts
                    ' are joined with spaces.
                    sSql.Append(" SELECT  CASE BCPNo WHEN '' THEN TEMPNO ELSE BCPNO END AS BCPNO, " & vbCrLf & _
                    " INWARDDATE,ProposalType,CaseType,ProposalStatus,CaseSubType," & vbCrLf & _
                    " LOCATIONNAME,AutoDCRRunKey, " & vbCrLf & _
                    " LOCATIONSHORTNAME, " & vbCrLf & _
                    " CASE (APPLICANTNAME) WHEN ' ' THEN OWNERFNAME ||' '|| OWNERMNAME ||' '|| OWNERLNAME ELSE (APPLICANTNAME) END as OWNERNAME ," & vbCrLf & _
                    " ARCHITECTTYPENAME,  " & vbCrLf & _
                    " PLOTNO,TIKANO,HISSANO,CTSNO,FINALPLOTNO,GUTNO, DEName, EEName, " & vbCrLf & _
                    " PLOTAREA,PROP.ProposalID , Msg.StatusReason, PROPA1.SubDivisionLayoutDate ")

                    ' Location and message tables are qualified with msDataBaseName and the
                    ' proposal and annexure tables with msTCDataBaseName, both under the DBUser
                    ' prefix. All of them run in one statement, so both databases must be
                    ' reachable from the TCDataSource connection.
                    sSql.Append(" From " & msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Record$Location REL, " & msTCDataBaseName & "." & clsDataAccessFunctions.DBUser & "BPPMC_TEMPLATEPROPOSALS PROP ")

                    ' These are inner joins, so a proposal missing its A2, A1 or message row is
                    ' dropped from the report rather than shown with blanks.
                    sSql.Append("INNER Join " & msTCDataBaseName & "." & clsDataAccessFunctions.DBUser & "BP_Proposal_AnnexureA2 PROPA2 ON PROP.ProposalID = PROPA2.ProposalID ")
                    sSql.Append("INNER Join " & msTCDataBaseName & "." & clsDataAccessFunctions.DBUser & "BP_Proposal_AnnexureA1 PROPA1 ON PROP.ProposalID = PROPA1.ProposalID ")
                    sSql.Append("INNER Join " & msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Message MSG ON PROP.DOCID = MSG.MSGID ")
                    ' "1 = 1" lets every later filter start with " AND". The location is linked by
                    ' the WHERE condition instead of a join. Here MsgSubTypID is matched directly,
                    ' and the value 3 gets none of the special handling found in the other branch.
                    sSql.Append(" Where 1 = 1 AND PROP.AREACODE = REL.LOCATIONID AND MsgSubTypID = " & piMsgSubTypeID)
                    ' This comparison with "ALL" is case-sensitive, unlike the UCase checks below.
                    ' Quotes are doubled, so A'B becomes 'A''B'.
                    If sBCPNO <> "ALL" Then
                        sSql.Append(" AND BCPNo='" & Replace(sBCPNO, "'", "''") & "'")
                    End If

                    ' Subtype and status are Integers, so they can be concatenated without
                    ' quoting. A value of 0 means no filter.
                    If (piCaseSubType <> 0) Then
                        sSql.Append(" AND CaseSubType = " & piCaseSubType)
                    End If

                    If (piProposalStatus <> 0) Then
                        sSql.Append(" AND ProposalStatus = " & piProposalStatus)
                    End If

                    ' piZone is matched against the WardId column and piWard against AreaCode, as
                    ' written. A value of -1 skips each filter.
                    If piZone <> -1 Then
                        sSql.Append(" AND WardId = " & piZone)
                    End If

                    If piWard <> -1 Then
                        sSql.Append(" AND AreaCode = " & piWard)
                    End If

                    ' Plot-area mode 1 keeps rows with floor area at or below piPlotSize, and mode
                    ' 2 keeps those above it. With the defaults, mode 1 adds
                    ' "PROPA2.ProposalFloorArea <= 1000". Any other non-zero mode adds nothing.
                    If piPlotArea <> 0 Then
                        If piPlotArea = 1 Then
                            sSql.Append(" AND PROPA2.ProposalFloorArea <= " & piPlotSize)

                        ElseIf piPlotArea = 2 Then
                            sSql.Append(" AND PROPA2.ProposalFloorArea > " & piPlotSize)
                        End If

                    End If

                    ' The same pattern repeats for department, project, track, proposal type, case
                    ' type and reservation. "all" in any letter case disables the filter.
                    If UCase(sDeptNm) <> "ALL" Then

                        ' A comma in the value means a list. It is passed through GetComma and
                        ' placed inside IN (...), and its quotes are not doubled here.
                        If InStr(1, sDeptNm, ",") > 0 Then
                            sDeptNm = GetComma(sDeptNm)
                            sSql.Append(" AND PROP.CaseDept in (" & sDeptNm & ")")
                        Else
                            ' For a single value, embedded quotes are doubled and the value
                            ' becomes a quoted equality test.
                            sSql.Append(" AND PROP.CaseDept ='" & Replace(sDeptNm, "'", "''") & "'")
                        End If
                    End If


                    If UCase(psProposedProject) <> "ALL" Then
                        If InStr(1, psProposedProject, ",") > 0 Then
                            psProposedProject = GetComma(psProposedProject)
                            sSql.Append(" AND PROP.ProposedProject in (" & psProposedProject & ")")
                        Else
                            sSql.Append(" AND PROP.ProposedProject ='" & Replace(psProposedProject, "'", "''") & "'")
                        End If
                    End If

                    If UCase(sCaseTrack) <> "ALL" Then
                        If InStr(1, sCaseTrack, ",") > 0 Then
                            sCaseTrack = GetComma(sCaseTrack)
                            sSql.Append(" AND PROP.CaseTrack in (" & sCaseTrack & ")")
                        Else

                            sSql.Append(" AND PROP.CaseTrack ='" & Replace(sCaseTrack, "'", "''") & "'")
                        End If
                    End If

                    If UCase(sPropTyp) <> "ALL" Then
                        If InStr(1, sPropTyp, ",") > 0 Then
                            sPropTyp = GetComma(sPropTyp)
                            sSql.Append(" AND PROP.ProposalType  in (" & sPropTyp & ")")
                        Else
                            sSql.Append(" AND PROP.ProposalType ='" & Replace(sPropTyp, "'", "''") & "'")
                        End If
                    End If

                    If UCase(sCaseType) <> "ALL" Then
                        If InStr(1, sCaseType, ",") > 0 Then
                            sCaseType = GetComma(sCaseType)
                            sSql.Append(" AND PROP.CaseType  in (" & sCaseType & ")")
                        Else
                            sSql.Append(" AND PROP.CaseType ='" & Replace(sCaseType, "'", "''") & "'")
                        End If
                    End If

                    If UCase(psReservationID) <> "ALL" Then
                        If InStr(1, psReservationID, ",") > 0 Then
                            psReservationID = GetComma(psReservationID)
                            sSql.Append(" AND PROP.ReservationID  in (" & psReservationID & ")")
                        Else
                            sSql.Append(" AND PROP.ReservationID ='" & Replace(psReservationID, "'", "''") & "'")
                        End If
                    End If

                    ' piCurrentDesigID is a String despite its prefix. Every comma-separated part
                    ' must parse as a whole number, or NumericIdList throws and the Catch turns
                    ' the report into Nothing.
                    If piCurrentDesigID <> "ALL" Then
                        sSql.Append(" AND CurrentDesignationID In (" & NumericIdList(piCurrentDesigID) & ")")
                    End If

                    If Len(Trim(pdtFromDate)) = Nothing Then
                        pdtFromDate = #01/01/1900#
                    End If
                    If Len(Trim(pdtToDate)) = Nothing Then
                        pdtToDate = Now()
                    End If
                    ' A to-date left at the 01/01/1900 default becomes Now(). With no dates given,
                    ' the range runs from 1900-01-01 00:00:00 up to the current moment.
                    If pdtToDate = #01/01/1900# Then
                        pdtToDate = Now()
                    End If

                    ' Both bounds are formatted with the invariant culture as yyyy-MM-dd HH:mm:ss,
                    ' which matches the TO_DATE mask, so server and client locale cannot reorder
                    ' day and month. BETWEEN includes both ends.
                    sSql.Append(" AND TO_Date(INWARDDATE) BETWEEN TO_DATE('" & pdtFromDate.ToString("yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "','YYYY-MM-DD HH24:MI:SS') AND TO_DATE('" & pdtToDate.ToString("yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "','YYYY-MM-DD HH24:MI:SS') ")

                    ' An empty sort string becomes " ". Its trimmed length is then 0, so no ORDER
                    ' BY is added: "" → " " → "" → skipped.
                    If Len(Trim(psSortOnColumn)) = Nothing Then
                        psSortOnColumn = " "
                    End If

                    ' SortColumnList returns the text unchanged once every part is validated. The
                    ' single ASC or DESC is appended after the whole list, so in SQL it binds only
                    ' to the last column, and earlier columns sort ascending.
                    If Len(Trim(psSortOnColumn)) > 0 Then
                        psSortOnColumn = SortColumnList(psSortOnColumn)
                        If SortBy = SortOrd.ASCENDING Then
                            sSql.Append(" order by " & psSortOnColumn & " ASC ")
                        Else
                            sSql.Append(" order by  " & psSortOnColumn & " DESC ")
                        End If
                    End If

                Case Else
                    ' This is the same column list for the non-Oracle syntax. OWNERNAME is the
                    ' applicant name only when the joined owner parts equal an empty string, which
                    ' reverses the Oracle branch's test.
                    sSql.Append(" SELECT  CASE BCPNo WHEN '' THEN TEMPNO ELSE BCPNO END AS BCPNO, " & vbCrLf & _
                    " INWARDDATE,ProposalType,CaseType,ProposalStatus,CaseSubType," & vbCrLf & _
                    " LOCATIONNAME,AutoDCRRunKey, " & vbCrLf & _
                    " LOCATIONSHORTNAME, " & vbCrLf & _
                    " CASE (OWNERFNAME +' '+ OWNERMNAME +' '+ OWNERLNAME) WHEN '' THEN APPLICANTNAME ELSE (OWNERFNAME +' '+ OWNERMNAME +' '+ OWNERLNAME) END as OWNERNAME ," & vbCrLf & _
                    " ARCHITECTTYPENAME,  " & vbCrLf & _
                    " PLOTNO,TIKANO,HISSANO,CTSNO,FINALPLOTNO,GUTNO, DEName, EEName, " & vbCrLf & _
                    " PLOTAREA,PROP.ProposalID, Msg.StatusReason, PROPA1.SubDivisionLayoutDate  ")

                    sSql.Append(" From " & msDataBaseName & "." & clsDataAccessFunctions.DBUser & "record$location REL, " & msTCDataBaseName & "." & clsDataAccessFunctions.DBUser & "BPPMC_TEMPLATEPROPOSALS PROP ")

                    sSql.Append("INNER Join " & msTCDataBaseName & "." & clsDataAccessFunctions.DBUser & "BP_Proposal_AnnexureA2 PROPA2 ON PROP.ProposalID = PROPA2.ProposalID ")
                    sSql.Append("INNER Join " & msTCDataBaseName & "." & clsDataAccessFunctions.DBUser & "BP_Proposal_AnnexureA1 PROPA1 ON PROP.ProposalID = PROPA1.ProposalID ")
                    sSql.Append("INNER Join " & msDataBaseName & "." & clsDataAccessFunctions.DBUser & "Message MSG ON PROP.DOCID = MSG.MSGID ")
                    sSql.Append(" Where 1 = 1 AND PROP.AREACODE = REL.LOCATIONID ")
                    ' MsgSubTypID 3 selects rows that have an AutoDCRRunKey but blank BCPNO and
                    ' TempNo, and it actually filters on MsgSubTypID = 0. Any other value requires
                    ' a BCPNO or TempNo and matches the given id.
                    If piMsgSubTypeID = 3 Then
                        sSql.Append(" AND AutoDCRRunKey <> '' AND (LTRIM(RTRIM(BCPNO)) = '' and LTRIM(RTRIM(TempNo)) = '') AND MsgSubTypID = 0")
                    Else
                        sSql.Append("AND (BCPNO <> '' or TempNo <> '') AND MsgSubTypID = " & piMsgSubTypeID)
                    End If
                    If sBCPNO <> "ALL" Then
                        sSql.Append(" AND BCPNo='" & Replace(sBCPNO, "'", "''") & "'")
                    End If

                    If (piCaseSubType <> 0) Then
                        sSql.Append(" AND CaseSubType = " & piCaseSubType)
                    End If

                    If (piProposalStatus <> 0) Then
                        sSql.Append(" AND ProposalStatus = " & piProposalStatus)
                    End If

                    If piZone <> -1 Then
                        sSql.Append(" AND WardId = " & piZone)
                    End If

                    If piWard <> -1 Then
                        sSql.Append(" AND AreaCode = " & piWard)
                    End If

                    If piPlotArea <> 0 Then
                        If piPlotArea = 1 Then
                            sSql.Append(" AND PROPA2.ProposalFloorArea <= " & piPlotSize)
                        ElseIf piPlotArea = 2 Then
                            sSql.Append(" AND PROPA2.ProposalFloorArea > " & piPlotSize)
                        End If

                    End If

                    ' These filters repeat the Oracle branch clause for clause, so any new filter
                    ' must be added to both branches to keep the two databases returning the same
                    ' rows.
                    If UCase(sDeptNm) <> "ALL" Then

                        If InStr(1, sDeptNm, ",") > 0 Then
                            sDeptNm = GetComma(sDeptNm)
                            sSql.Append(" AND PROP.CaseDept in (" & sDeptNm & ")")
                        Else
                            sSql.Append(" AND PROP.CaseDept ='" & Replace(sDeptNm, "'", "''") & "'")
                        End If
                    End If

                    If UCase(psProposedProject) <> "ALL" Then
                        If InStr(1, psProposedProject, ",") > 0 Then
                            psProposedProject = GetComma(psProposedProject)
                            sSql.Append(" AND PROP.ProposedProject in (" & psProposedProject & ")")
                        Else
                            sSql.Append(" AND PROP.ProposedProject ='" & Replace(psProposedProject, "'", "''") & "'")
                        End If
                    End If

                    If UCase(sCaseTrack) <> "ALL" Then
                        If InStr(1, sCaseTrack, ",") > 0 Then
                            sCaseTrack = GetComma(sCaseTrack)
                            sSql.Append(" AND PROP.CaseTrack in (" & sCaseTrack & ")")
                        Else

                            sSql.Append(" AND PROP.CaseTrack ='" & Replace(sCaseTrack, "'", "''") & "'")
                        End If
                    End If

                    If UCase(sPropTyp) <> "ALL" Then
                        If InStr(1, sPropTyp, ",") > 0 Then
                            sPropTyp = GetComma(sPropTyp)
                            sSql.Append(" AND PROP.ProposalType  in (" & sPropTyp & ")")
                        Else
                            sSql.Append(" AND PROP.ProposalType ='" & Replace(sPropTyp, "'", "''") & "'")
                        End If
                    End If

                    If UCase(sCaseType) <> "ALL" Then
                        If InStr(1, sCaseType, ",") > 0 Then
                            sCaseType = GetComma(sCaseType)
                            sSql.Append(" AND PROP.CaseType  in (" & sCaseType & ")")
                        Else
                            sSql.Append(" AND PROP.CaseType ='" & Replace(sCaseType, "'", "''") & "'")
                        End If
                    End If

                    If UCase(psReservationID) <> "ALL" Then
                        If InStr(1, psReservationID, ",") > 0 Then
                            psReservationID = GetComma(psReservationID)
                            sSql.Append(" AND PROP.ReservationID  in (" & psReservationID & ")")
                        Else
                            sSql.Append(" AND PROP.ReservationID ='" & Replace(psReservationID, "'", "''") & "'")
                        End If
                    End If

                    If piCurrentDesigID <> "ALL" Then
                        sSql.Append(" AND CurrentDesignationID In (" & NumericIdList(piCurrentDesigID) & ")")
                    End If

                    If Len(Trim(pdtFromDate)) = Nothing Then
                        pdtFromDate = #01/01/1900#
                    End If
                    If Len(Trim(pdtToDate)) = Nothing Then
                        pdtToDate = Now()
                    End If
                    If pdtToDate = #01/01/1900# Then
                        pdtToDate = Now()
                    End If

                    ' Here the bounds go through SqlDateText and are quoted as literals.
                    ' INWARDDATE is converted to datetime before the inclusive BETWEEN.
                    sSql.Append(" AND CONVERT(datetime,INWARDDATE) BETWEEN '" & SqlDateText(pdtFromDate) & "' AND '" & SqlDateText(pdtToDate) & "' ")

                    If Len(Trim(psSortOnColumn)) = Nothing Then
                        psSortOnColumn = " "
                    End If

                    ' Sorting follows the same rules as the Oracle branch: a blank sort string
                    ' adds no ORDER BY, and the direction follows the last column.
                    If Len(Trim(psSortOnColumn)) > 0 Then
                        psSortOnColumn = SortColumnList(psSortOnColumn)
                        If SortBy = SortOrd.ASCENDING Then
                            sSql.Append(" order by " & psSortOnColumn & " ASC ")
                        Else
                            sSql.Append(" order by  " & psSortOnColumn & " DESC ")
                        End If
                    End If


            End Select
            ' The finished SQL text is handed to GetData with the named data source
            ' "TCDataSource". Both branches use that same source.
            objDS = clsDataAccessFunctions.GetData(sSql.ToString(), , , "TCDataSource")
        Catch ex As Exception
            ' The exception is logged with today's date and its message and is not rethrown. objDS
            ' was never assigned, so callers must handle Nothing.
            ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "Reports", "GetMonthWiseInwardCases", ex.Message)
        Finally
            sSql = Nothing
        End Try
        Return objDS
    End Function

    ''' <summary>
    ''' Validates and normalises a comma-separated id list before it is spliced into an IN clause. "
    ''' 12, -3" returns "12,-3", while "12a" or "12," throws ArgumentException.
    ''' </summary>
    Private Shared Function NumericIdList(ByVal psIds As String) As String
        Dim sParts() As String = psIds.Split(","c)
        For i As Integer = 0 To sParts.Length - 1
            Dim lId As Long
            ' Only a leading sign is allowed, and parsing uses the invariant culture. Spaces
            ' inside a number, thousands separators and decimals are all rejected, and an empty
            ' part fails to parse.
            If Not Long.TryParse(sParts(i).Trim(), System.Globalization.NumberStyles.AllowLeadingSign, System.Globalization.CultureInfo.InvariantCulture, lId) Then
                Throw New ArgumentException("Invalid designation id list.", "piCurrentDesigID")
            End If
            ' Each part is replaced by the parsed number's canonical text, so "+007" is emitted as
            ' "7".
            sParts(i) = lId.ToString(System.Globalization.CultureInfo.InvariantCulture)
        Next
        Return String.Join(",", sParts)
    End Function

    ''' <summary>
    ''' Checks that each comma-separated sort name is built only from letters, digits and _ . $ #.
    ''' "INWARDDATE, BCPNO" passes, while "INWARDDATE DESC" fails on its inner space.
    ''' </summary>
    Private Shared Function SortColumnList(ByVal psColumns As String) As String
        For Each sPart As String In psColumns.Split(","c)
            Dim sName As String = sPart.Trim()
            ' An empty part, as in "A,,B" or a trailing comma, is rejected, so a malformed ORDER
            ' BY list never reaches the query.
            If sName.Length = 0 Then
                Throw New ArgumentException("Invalid sort column.", "psSortOnColumn")
            End If
            For Each c As Char In sName
                ' Char.IsLetterOrDigit accepts Unicode letters and digits as well as ASCII.
                ' Quotes, parentheses, spaces and operators all throw.
                If Not (Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "."c OrElse c = "$"c OrElse c = "#"c) Then
                    Throw New ArgumentException("Invalid sort column.", "psSortOnColumn")
                End If
            Next
        Next
        ' The original string is returned, not the trimmed parts, so spaces around names stay in
        ' the ORDER BY text.
        Return psColumns
    End Function

#End Region

End Class
