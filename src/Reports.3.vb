Option Explicit On
Imports System.Text
Imports RALNETEC.CommonUtilities
Imports RALNETEC.DataAccess
Imports RALNETEC.DataAccess.clsFunctions

Partial Public Class Reports

#Region " Global Variable Declarations "
#End Region


    ''' <summary>
    ''' Builds one SQL query listing inward building-proposal cases with their location, owner, plot
    ''' and approval details, runs it against the "TCDataSource" connection, and returns the
    ''' resulting DataSet. The SQL dialect is picked from the configured data source type: an Oracle
    ''' branch and a default branch build the same column list and joins, but differ in how a
    ''' missing case number and the owner name are worked out, and in how message sub-types are
    ''' filtered. Each optional argument either keeps its "no filter" value ("ALL", 0 or -1) or adds
    ''' one AND condition. On any exception the message is logged and Nothing is returned.
    ''' </summary>
    Public Function GetMonthWiseInwardCases(Optional ByVal sDeptNm As String = "BP", Optional ByVal sPropTyp As String = "ALL", Optional ByVal sCaseTrack As String = "RT", Optional ByVal sCaseType As String = "ALL", Optional ByVal sBCPNO As String = "ALL", Optional ByVal piPlotArea As Double = 0, Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING, Optional ByVal piPlotSize As Double = 1000, Optional ByVal piProposalStatus As Integer = 0, Optional ByVal piCaseSubType As Integer = 0, Optional ByVal piZone As Integer = -1, Optional ByVal piWard As Integer = -1, Optional ByVal psProposedProject As String = "ALL", Optional ByVal piMsgSubTypeID As Integer = 0, Optional ByVal psReservationID As String = "ALL", Optional ByVal iDateType As DateType = DateType.InwardDate) As DataSet

        Dim dsTypes As DataSet
        Dim oSB As New StringBuilder()
        Try
            oSB = New StringBuilder()
            ' The data source type is upper-cased before matching, so "oracle" and "ORACLE" both
            ' take the Oracle branch; every other value takes the Case Else branch.
            Select Case UCase(clsDataAccessFunctions.GetDataSourceType())
                Case "ORACLE"


                    ' In Oracle a NULL BCPNO falls back to TEMPNO. The owner name is the applicant
                    ' name unless that is a single space, in which case the three owner name parts
                    ' are joined with || and spaces.
                    oSB.Append(" SELECT  CASE WHEN BCPNo IS NULL THEN TEMPNO ELSE BCPNO END AS BCPNO, " _
                                 & vbCrLf & " INWARDDATE,ProposalType,CaseType,ProposalStatus,CaseSubType," _
                                 & vbCrLf & " LOCATIONNAME,AutoDCRRunKey, " _
                                 & vbCrLf & " LOCATIONSHORTNAME, " _
                                 & vbCrLf & " CASE (APPLICANTNAME) WHEN ' ' THEN OWNERFNAME ||' '|| OWNERMNAME ||' '|| OWNERLNAME ELSE (APPLICANTNAME) END as OWNERNAME ," _
                                 & vbCrLf & " ARCHITECTTYPENAME,  " _
                                 & vbCrLf & " PLOTNO,TIKANO,HISSANO,CTSNO,FINALPLOTNO,GUTNO, DEName, EEName, " _
                                 & vbCrLf & " PLOTAREA,PROP.ProposalID , Msg.StatusReason, PROPA1.SubDivisionLayoutDate,ApprovalDate ")

                    ' Location rows are paired with proposals through the WHERE condition AREACODE
                    ' = LOCATIONID. The Message and AnnexureA1 tables are inner joins, so a
                    ' proposal with no matching message or annexure row is left out. "Where 1 = 1"
                    ' lets every later filter start with " AND". Here MsgSubTypID always equals
                    ' piMsgSubTypeID, including its default of 0.
                    oSB.Append(" From ").Append(msDataBaseName).Append("." & clsDataAccessFunctions.DBUser & "Record$Location REL, ").Append(msTCDataBaseName).Append("." & clsDataAccessFunctions.DBUser & "BPPMC_TEMPLATEPROPOSALS PROP ").Append("INNER Join ").Append(msDataBaseName).Append("." & clsDataAccessFunctions.DBUser & "Message MSG ON PROP.DOCID = MSG.MSGID ").Append("INNER Join ").Append(msTCDataBaseName).Append("." & clsDataAccessFunctions.DBUser & "BP_Proposal_AnnexureA1 PROPA1 ON PROP.ProposalID = PROPA1.ProposalID ").Append(" Where 1 = 1 AND PROP.AREACODE = REL.LOCATIONID AND MsgSubTypID = ").Append(piMsgSubTypeID)

                    ' This is compared with "ALL" exactly as given, with no UCase as the list
                    ' filters below use. Apostrophes are doubled so a value such as O'B stays one
                    ' SQL literal.
                    If sBCPNO <> "ALL" Then
                        oSB.Append(" AND BCPNo='" & Replace(sBCPNO, "'", "''") & "'")
                    End If
                    ' A value of 0 for the sub-type or the status means no filter; any other value
                    ' is appended as a bare number.
                    If piCaseSubType <> 0 Then
                        oSB.Append(" AND CaseSubType = ").Append(piCaseSubType)
                    End If
                    If piProposalStatus <> 0 Then
                        oSB.Append(" AND ProposalStatus = ").Append(piProposalStatus)
                    End If
                    ' piZone is matched against WardId and piWard against AreaCode. -1 turns
                    ' either filter off, so 0 is still a real value to filter on.
                    If piZone <> -1 Then
                        oSB.Append(" AND WardId = ").Append(piZone)
                    End If
                    If piWard <> -1 Then
                        oSB.Append(" AND AreaCode = ").Append(piWard)
                    End If
                    ' piPlotArea picks the comparison and piPlotSize the limit. For example, 1
                    ' with the default size of 1000 appends " AND PlotArea <= 1000", and 2 appends
                    ' " AND PlotArea > 1000". Any other non-zero value adds nothing.
                    If piPlotArea <> 0 Then
                        If piPlotArea = 1 Then
                            oSB.Append(" AND PlotArea <= ").Append(piPlotSize)
                        ElseIf piPlotArea = 2 Then
                            oSB.Append(" AND PlotArea > ").Append(piPlotSize)
                        End If
                    End If
                    ' The six text filters below follow one pattern. "ALL" in any letter case
                    ' skips the filter. A value containing a comma goes through GetComma and is
                    ' placed inside IN (...) as returned. Any other value becomes one quoted
                    ' equality.
                    If UCase(sDeptNm) <> "ALL" Then
                        ' With the default "BP" there is no comma, so the result is " AND
                        ' PROP.CaseDept ='BP'".
                        If InStr(1, sDeptNm, ",", vbBinaryCompare) > 0 Then
                            sDeptNm = GetComma(sDeptNm)
                            oSB.Append(" AND PROP.CaseDept in (").Append(sDeptNm).Append(")")
                        Else
                            oSB.Append(" AND PROP.CaseDept ='").Append(Replace(sDeptNm, "'", "''")).Append("'")
                        End If
                    End If
                    ' The value is reassigned only on the list path. It is a ByVal parameter, so
                    ' the caller's copy stays unchanged.
                    If UCase(psProposedProject) <> "ALL" Then
                        If InStr(1, psProposedProject, ",", vbBinaryCompare) > 0 Then
                            psProposedProject = GetComma(psProposedProject)
                            oSB.Append(" AND PROP.ProposedProject in (").Append(psProposedProject).Append(")")
                        Else
                            oSB.Append(" AND PROP.ProposedProject ='").Append(Replace(psProposedProject, "'", "''")).Append("'")

                        End If
                    End If
                    ' The default "RT" restricts the report to CaseTrack 'RT' unless the caller
                    ' passes "ALL".
                    If UCase(sCaseTrack) <> "ALL" Then
                        If InStr(1, sCaseTrack, ",", vbBinaryCompare) > 0 Then
                            sCaseTrack = GetComma(sCaseTrack)
                            oSB.Append(" AND PROP.CaseTrack in (").Append(sCaseTrack).Append(")")
                        Else
                            oSB.Append(" AND PROP.CaseTrack ='").Append(Replace(sCaseTrack, "'", "''")).Append("'")
                        End If
                    End If

                    ' The sPropTyp and sCaseType defaults are "ALL", so with no arguments neither
                    ' adds a condition.
                    If UCase(sPropTyp) <> "ALL" Then
                        If InStr(1, sPropTyp, ",", vbBinaryCompare) > 0 Then
                            sPropTyp = GetComma(sPropTyp)
                            oSB.Append(" AND PROP.ProposalType  in (").Append(sPropTyp).Append(")")
                        Else
                            oSB.Append(" AND PROP.ProposalType ='").Append(Replace(sPropTyp, "'", "''")).Append("'")
                        End If
                    End If

                    If UCase(sCaseType) <> "ALL" Then
                        If InStr(1, sCaseType, ",", vbBinaryCompare) > 0 Then
                            sCaseType = GetComma(sCaseType)
                            oSB.Append(" AND PROP.CaseType  in (").Append(sCaseType).Append(")")
                        Else
                            oSB.Append(" AND PROP.CaseType ='").Append(Replace(sCaseType, "'", "''")).Append("'")
                        End If
                    End If
                    ' psReservationID defaults to "ALL", which leaves reservations unfiltered.
                    If UCase(psReservationID) <> "ALL" Then
                        If InStr(1, psReservationID, ",", vbBinaryCompare) > 0 Then
                            psReservationID = GetComma(psReservationID)
                            oSB.Append(" AND PROP.ReservationID  in (").Append(psReservationID).Append(")")
                        Else
                            oSB.Append(" AND PROP.ReservationID ='").Append(Replace(psReservationID, "'", "''")).Append("'")
                        End If
                    End If

                    If Len(Trim(pdtFromDate)) = 0 Then pdtFromDate = #1/1/1900#
                    If Len(Trim(pdtToDate)) = 0 Then pdtToDate = Date.Now
                    ' The default end date of 1/1/1900 is replaced by the current time. Left at
                    ' both defaults, the range therefore runs from 1900 up to now.
                    If pdtToDate = #1/1/1900# Then
                        pdtToDate = Date.Now
                    End If


                    ' The clause for the chosen date column comes from
                    ' clsEnums.GetDateRangeFilteration. A DateType not listed here adds no date
                    ' condition.
                    Select Case iDateType
                        Case DateType.ApprovalDate
                            oSB.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovalDate", " AND ", " BETWEEN "))
                        Case DateType.InwardDate
                            oSB.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "INWARDDATE", " AND ", " BETWEEN "))
                        Case DateType.ServiceDate
                            oSB.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovalDate", " AND ", " BETWEEN "))
                        Case DateType.SubDivisionLayoutDate
                            oSB.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "SubDivisionLayoutDate", " AND ", " BETWEEN "))
                    End Select

                    ' Trim of " " is empty, so an empty or blank sort column adds no ORDER BY.
                    ' Otherwise the name goes through SqlSortColumn before it is appended.
                    If Len(Trim(psSortOnColumn)) = 0 Then psSortOnColumn = " "
                    If Len(Trim(psSortOnColumn)) > 0 Then
                        ' Any SortOrd value other than ASCENDING sorts descending.
                        If SortBy = SortOrd.ASCENDING Then
                            oSB.Append(" order by " & SqlSortColumn(psSortOnColumn) & " ASC ")
                        Else
                            oSB.Append(" order by  " & SqlSortColumn(psSortOnColumn) & " DESC ")
                        End If

                    End If


                ' In the default branch, TEMPNO replaces BCPNO only when BCPNO is an empty string.
                ' The owner name is built with the + operator, and APPLICANTNAME is used when that
                ' joined name is empty.
                Case Else

                    oSB.Append(" SELECT  CASE BCPNo WHEN '' THEN TEMPNO ELSE BCPNO END AS BCPNO, " _
                                     & vbCrLf & " INWARDDATE,ProposalType,CaseType,ProposalStatus,CaseSubType," _
                                     & vbCrLf & " LOCATIONNAME,AutoDCRRunKey, " _
                                     & vbCrLf & " LOCATIONSHORTNAME, " _
                                     & vbCrLf & " CASE (OWNERFNAME +' '+ OWNERMNAME +' '+ OWNERLNAME) WHEN '' THEN APPLICANTNAME ELSE (OWNERFNAME +' '+ OWNERMNAME +' '+ OWNERLNAME) END as OWNERNAME ," _
                                     & vbCrLf & " ARCHITECTTYPENAME,  " _
                                     & vbCrLf & " PLOTNO,TIKANO,HISSANO,CTSNO,FINALPLOTNO,GUTNO, DEName, EEName, " _
                                     & vbCrLf & " PLOTAREA,PROP.ProposalID, Msg.StatusReason, PROPA1.SubDivisionLayoutDate, ApprovalDate  ")

                    ' The FROM and WHERE text matches the Oracle branch except for the lower-case
                    ' record$location name. It ends with a space, so the next Append can start
                    ' straight with "AND".
                    oSB.Append(" From ").Append(msDataBaseName).Append("." & clsDataAccessFunctions.DBUser & "record$location REL, ").Append(msTCDataBaseName).Append("." & clsDataAccessFunctions.DBUser & "BPPMC_TEMPLATEPROPOSALS PROP ").Append("INNER Join ").Append(msDataBaseName).Append("." & clsDataAccessFunctions.DBUser & "Message MSG ON PROP.DOCID = MSG.MSGID ").Append("INNER Join ").Append(msTCDataBaseName).Append("." & clsDataAccessFunctions.DBUser & "BP_Proposal_AnnexureA1 PROPA1 ON PROP.ProposalID = PROPA1.ProposalID ").Append(" Where 1 = 1 AND PROP.AREACODE = REL.LOCATIONID ")
                    ' A sub-type of 3 does not match MsgSubTypID 3. It selects rows with an
                    ' AutoDCRRunKey, blank BCPNO and TempNo, and MsgSubTypID 0. Every other value
                    ' requires at least one of the two numbers and an exact MsgSubTypID match.
                    If piMsgSubTypeID = 3 Then
                        oSB.Append(" AND AutoDCRRunKey <> '' AND (LTRIM(RTRIM(BCPNO)) = '' and LTRIM(RTRIM(TempNo)) = '') AND MsgSubTypID = 0")
                    Else
                        oSB.Append("AND (BCPNO <> '' or TempNo <> '') AND MsgSubTypID = ").Append(piMsgSubTypeID)
                    End If

                    ' The filters from here to the sort clause repeat the Oracle branch one for
                    ' one, so a change to a filter rule has to be made in both branches.
                    If sBCPNO <> "ALL" Then
                        oSB.Append(" AND BCPNo='" & Replace(sBCPNO, "'", "''") & "'")
                    End If
                    If piCaseSubType <> 0 Then
                        oSB.Append(" AND CaseSubType = ").Append(piCaseSubType)
                    End If
                    If piProposalStatus <> 0 Then
                        oSB.Append(" AND ProposalStatus = ").Append(piProposalStatus)
                    End If
                    If piZone <> -1 Then
                        oSB.Append(" AND WardId = ").Append(piZone)
                    End If
                    If piWard <> -1 Then
                        oSB.Append(" AND AreaCode = ").Append(piWard)
                    End If
                    ' This is the same plot-area rule as above: 1 means at most piPlotSize, 2
                    ' means above it.
                    If piPlotArea <> 0 Then
                        If piPlotArea = 1 Then
                            oSB.Append(" AND PlotArea <= ").Append(piPlotSize)
                        ElseIf piPlotArea = 2 Then
                            oSB.Append(" AND PlotArea > ").Append(piPlotSize)
                        End If
                    End If
                    ' Department filtering works the same way as the Oracle branch: "ALL" skips
                    ' it, a comma list goes into IN, and a single value is quoted.
                    If UCase(sDeptNm) <> "ALL" Then
                        If InStr(1, sDeptNm, ",", vbBinaryCompare) > 0 Then
                            sDeptNm = GetComma(sDeptNm)
                            oSB.Append(" AND PROP.CaseDept in (").Append(sDeptNm).Append(")")
                        Else
                            oSB.Append(" AND PROP.CaseDept ='").Append(Replace(sDeptNm, "'", "''")).Append("'")
                        End If
                    End If
                    If UCase(psProposedProject) <> "ALL" Then
                        If InStr(1, psProposedProject, ",", vbBinaryCompare) > 0 Then
                            psProposedProject = GetComma(psProposedProject)
                            oSB.Append(" AND PROP.ProposedProject in (").Append(psProposedProject).Append(")")
                        Else
                            oSB.Append(" AND PROP.ProposedProject ='").Append(Replace(psProposedProject, "'", "''")).Append("'")
                        End If
                    End If
                    ' The case-track default "RT" also applies in this branch.
                    If UCase(sCaseTrack) <> "ALL" Then
                        If InStr(1, sCaseTrack, ",", vbBinaryCompare) > 0 Then
                            sCaseTrack = GetComma(sCaseTrack)
                            oSB.Append(" AND PROP.CaseTrack in (").Append(sCaseTrack).Append(")")
                        Else
                            oSB.Append(" AND PROP.CaseTrack ='").Append(Replace(sCaseTrack, "'", "''")).Append("'")
                        End If
                    End If

                    If UCase(sPropTyp) <> "ALL" Then
                        If InStr(1, sPropTyp, ",", vbBinaryCompare) > 0 Then
                            sPropTyp = GetComma(sPropTyp)
                            oSB.Append(" AND PROP.ProposalType  in (").Append(sPropTyp).Append(")")
                        Else
                            oSB.Append(" AND PROP.ProposalType ='").Append(Replace(sPropTyp, "'", "''")).Append("'")
                        End If
                    End If

                    If UCase(sCaseType) <> "ALL" Then
                        If InStr(1, sCaseType, ",", vbBinaryCompare) > 0 Then
                            sCaseType = GetComma(sCaseType)
                            oSB.Append(" AND PROP.CaseType  in (").Append(sCaseType).Append(")")
                        Else
                            oSB.Append(" AND PROP.CaseType ='").Append(Replace(sCaseType, "'", "''")).Append("'")
                        End If
                    End If

                    ' The reservation filter is the last text condition, so the date clause and
                    ' the ORDER BY always come after every text filter.
                    If UCase(psReservationID) <> "ALL" Then
                        If InStr(1, psReservationID, ",", vbBinaryCompare) > 0 Then
                            psReservationID = GetComma(psReservationID)
                            oSB.Append(" AND PROP.ReservationID  in (").Append(psReservationID).Append(")")
                        Else
                            oSB.Append(" AND PROP.ReservationID ='").Append(Replace(psReservationID, "'", "''")).Append("'")
                        End If
                    End If

                    If Len(Trim(pdtFromDate)) = 0 Then pdtFromDate = #1/1/1900#
                    If Len(Trim(pdtToDate)) = 0 Then pdtToDate = Date.Now

                    ' The default end date is swapped for the current time before the range clause
                    ' is built.
                    If pdtToDate = #1/1/1900# Then
                        pdtToDate = Date.Now
                    End If
                    ' The same column choice as the Oracle branch: SubDivisionLayoutDate comes
                    ' from the AnnexureA1 join, and INWARDDATE is used by default.
                    Select Case iDateType
                        Case DateType.ApprovalDate
                            oSB.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovalDate", " AND ", " BETWEEN "))
                        Case DateType.InwardDate
                            oSB.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "INWARDDATE", " AND ", " BETWEEN "))
                        Case DateType.ServiceDate
                            oSB.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovalDate", " AND ", " BETWEEN "))
                        Case DateType.SubDivisionLayoutDate
                            oSB.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "SubDivisionLayoutDate", " AND ", " BETWEEN "))
                    End Select
                    ' As above, a blank sort column leaves the rows unordered.
                    If Len(Trim(psSortOnColumn)) = 0 Then psSortOnColumn = " "
                    If Len(Trim(psSortOnColumn)) > 0 Then
                        If SortBy = SortOrd.ASCENDING Then
                            oSB.Append(" order by " & SqlSortColumn(psSortOnColumn) & " ASC ")
                        Else
                            oSB.Append(" order by  " & SqlSortColumn(psSortOnColumn) & " DESC ")
                        End If

                    End If
            End Select
            ' Both branches send the finished query to the same "TCDataSource" connection. The ""
            ' and Nothing arguments go through as given.
            dsTypes = clsDataAccessFunctions.GetData(oSB.ToString, "", Nothing, "TCDataSource")
            Return dsTypes

        Catch ex As Exception
            ' The error is only logged and not rethrown, so callers get Nothing and must check for
            ' it before using the DataSet.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetMonthWiseInwardCases", ex.Message)
        Finally
            ' The Finally block runs on both the success and the error path, after the return
            ' value has been set.
            oSB = Nothing
        End Try
    End Function

End Class
