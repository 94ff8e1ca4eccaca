Imports System.Data.SqlClient
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.BPAMS

Partial Public Class Reports

#Region "Activity Done"
    ''' <summary>
    ''' Builds one SELECT over the challan, budget-detail, location, proposal, message and sanction
    ''' tables in the SQL dialect chosen by GetDataSourceType, then runs it on "TCDataSource". Each
    ''' optional argument left at its default adds no filter, except sDeptNm ("BP") and sCaseTrack
    ''' ("RT"), which filter by default. piMsgSubTypeID defaults to Nothing, which is 0 for an
    ''' Integer. On any exception the error is logged and Nothing is returned.
    ''' </summary>
    Public Function GetBudgetWiseDetails(Optional ByVal sDeptNm As String = "BP", Optional ByVal sPropTyp As String = "ALL", Optional ByVal sCaseTrack As String = "RT", Optional ByVal sCaseType As String = "ALL", Optional ByVal psProposedProject As String = "ALL", Optional ByVal sBCPNO As String = "ALL", Optional ByVal piPlotArea As Double = Nothing, Optional ByVal piPlotSize As Double = 1000, Optional ByVal piProposalStatus As Integer = 0, Optional ByVal iPaymentStatus As ChallanPaymentStatus = ChallanPaymentStatus.ALL, Optional ByVal psWard As String = "ALL", Optional piMsgSubTypeID As Integer = Nothing, Optional piBudgetID As Integer = -1, Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING) As DataSet
        Dim dsData As DataSet
        Dim strSQL As New System.Text.StringBuilder
        Try
            strSQL = New System.Text.StringBuilder
            ' Only the text "ORACLE" (in any case) picks the first branch; every other source type
            ' gets the SQL Server syntax below, with Convert(...) and + for string joining.
            Select Case UCase(GetDataSourceType)
                Case "ORACLE"
                    ' BCPNO falls back to TEMPNO when it is empty. OWNERNAME is the applicant name
                    ' unless that is a single space, in which case the three owner name parts are
                    ' joined with || and spaces.
                    strSQL.Append(" SELECT  CASE BCPNo WHEN '' THEN TEMPNO ELSE BCPNO END AS BCPNO, " & vbCrLf &
                        " CaseType,RevNo,ProposalType,ProposedProject,InwardDate,LOCATIONNAME," & vbCrLf &
                        " LOCATIONSHORTNAME,PLOTNO,TIKANO,HISSANO,CTSNO,FINALPLOTNO,GUTNO,ArchitectTypeName," & vbCrLf &
                        " CASE (APPLICANTNAME) WHEN ' ' THEN OWNERFNAME ||' '|| OWNERMNAME ||' '|| OWNERLNAME ELSE (APPLICANTNAME) END as OWNERNAME ," & vbCrLf &
                        " ChallanNo,ChallanDate,TotalChallanAmount,TotalRadaRodaCharges,Amount as BudgetAmount,ChallanStatus, " & vbCrLf &
                        " CCNo,CCDate,PlotArea,Prop.ProposalID as ProposalID,TC.ChallanID as ChallanID,BudgetID ")
                    ' The challan, budget and proposal tables are qualified with msTCDataBaseName,
                    ' and the location, message and sanction tables with msDataBaseName, each
                    ' followed by DBUser. "Where 1 = 1" lets every later filter start with " AND
                    ' ". Only budget lines with Amount > 0 are kept.
                    strSQL.Append(" From ").Append(msTCDataBaseName).Append("." & DBUser & "BPPMC_TemplateChallan AS TC, ").Append(msTCDataBaseName).Append("." & DBUser & "BPPMC_CHALLANBUDGETDETAIL as BD, ").Append(msDataBaseName).Append("." & DBUser & "Record$Location REL, ").Append(msTCDataBaseName).Append("." & DBUser & "BPPMC_TEMPLATEPROPOSALS PROP ").Append("INNER JOIN ").Append(msDataBaseName).Append("." & DBUser & "Message MSG ON PROP.DOCID = MSG.MSGID ").Append("LEFT OUTER JOIN ").Append(msDataBaseName).Append("." & DBUser & " BPPMC_TemplateSanctions as Sanc ON Prop.ProposalID = Sanc.ProposalID ").Append(" Where 1 = 1 AND Amount > 0 AND PROP.AREACODE = REL.LOCATIONID AND MsgSubTypID = ").Append(piMsgSubTypeID)

                    ' Each text filter follows the same pattern. "ALL" in any case skips it. A
                    ' value containing a comma is passed through GetComma, and the result is put
                    ' inside IN (...) as returned. A single value is quoted with any apostrophe
                    ' doubled, so O'Brien becomes 'O''Brien'.
                    If UCase(sDeptNm) <> "ALL" Then
                        If InStr(1, sDeptNm, ",") > 0 Then
                            sDeptNm = GetComma(sDeptNm)
                            strSQL.Append(" AND PROP.CaseDept in (").Append(sDeptNm).Append(")")
                        Else
                            strSQL.Append(" AND PROP.CaseDept ='").Append(Replace(sDeptNm, "'", "''")).Append("'")
                        End If
                    End If

                    If UCase(sPropTyp) <> "ALL" Then
                        If InStr(1, sPropTyp, ",") > 0 Then
                            sPropTyp = GetComma(sPropTyp)
                            strSQL.Append(" AND PROP.ProposalType  in (").Append(sPropTyp).Append(")")
                        Else
                            strSQL.Append(" AND PROP.ProposalType ='").Append(Replace(sPropTyp, "'", "''")).Append("'")
                        End If
                    End If

                    If UCase(sCaseTrack) <> "ALL" Then
                        If InStr(1, sCaseTrack, ",") > 0 Then
                            sCaseTrack = GetComma(sCaseTrack)
                            strSQL.Append(" AND PROP.CaseTrack in (").Append(sCaseTrack).Append(")")
                        Else
                            strSQL.Append(" AND PROP.CaseTrack ='").Append(Replace(sCaseTrack, "'", "''")).Append("'")
                        End If
                    End If

                    If UCase(sCaseType) <> "ALL" Then
                        If InStr(1, sCaseType, ",") > 0 Then
                            sCaseType = GetComma(sCaseType)
                            strSQL.Append(" AND PROP.CaseType  in (").Append(sCaseType).Append(")")
                        Else
                            strSQL.Append(" AND PROP.CaseType ='").Append(Replace(sCaseType, "'", "''")).Append("'")
                        End If
                    End If

                    If UCase(psProposedProject) <> "ALL" Then
                        If InStr(1, psProposedProject, ",") > 0 Then
                            psProposedProject = GetComma(psProposedProject)
                            strSQL.Append(" AND PROP.ProposedProject in (").Append(psProposedProject).Append(")")
                        Else
                            strSQL.Append(" AND PROP.ProposedProject ='").Append(Replace(psProposedProject, "'", "''")).Append("'")
                        End If
                    End If


                    ' In this branch the number is matched against BCPNo only. Unlike the other
                    ' text filters, "ALL" is compared case-sensitively here.
                    If sBCPNO <> "ALL" Then strSQL.Append(" AND BCPNo='" & Replace(sBCPNO, "'", "''") & "'")
                    ' For a Double, Nothing is 0, so 0 means no plot-area filter. 1 keeps plots up
                    ' to piPlotSize, so 1 with the default 1000 appends " AND PlotArea <= 1000". 2
                    ' keeps larger plots, and any other value adds nothing.
                    If piPlotArea <> Nothing Then
                        If piPlotArea = 1 Then
                            strSQL.Append(" AND PlotArea <= ").Append(piPlotSize)
                        ElseIf piPlotArea = 2 Then
                            strSQL.Append(" AND PlotArea > ").Append(piPlotSize)
                        End If
                    End If
                    ' A status of 0 means every proposal status is included.
                    If piProposalStatus <> 0 Then
                        strSQL.Append(" AND ProposalStatus = ").Append(piProposalStatus)
                    End If
                    ' The enum's numeric value is written straight into the SQL.
                    If iPaymentStatus <> ChallanPaymentStatus.ALL Then strSQL.Append(" AND ChallanStatus  = " & iPaymentStatus & "  ")
                    If UCase(psWard) <> "ALL" Then
                        If InStr(1, psWard, ",") > 0 Then
                            psWard = GetComma(psWard)
                            strSQL.Append(" AND PROP.AreaCode in (").Append(psWard).Append(")")
                        Else
                            strSQL.Append(" AND PROP.AreaCode ='").Append(Replace(psWard, "'", "''")).Append("'")
                        End If
                    End If
                    ' -1 means every budget.
                    If piBudgetID <> -1 Then strSQL.Append(" AND BudgetID = ").Append(piBudgetID)
                    If Len(Trim(pdtFromDate)) = 0 Then pdtFromDate = #1/1/1900#
                    If Len(Trim(pdtToDate)) = 0 Then pdtToDate = Now
                    ' A To date left at the 1900-01-01 default is replaced by Now, so an open
                    ' range ends at the current moment.
                    If pdtToDate = #1/1/1900# Then pdtToDate = Now
                    ' The PAYMENTDATE range is added only when both years are after 1900. A From
                    ' date left at its default therefore drops the date filter, even though the To
                    ' date has just become Now.
                    If pdtFromDate.Year > 1900 And pdtToDate.Year > 1900 Then
                        strSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "PAYMENTDATE", " AND ", " BETWEEN "))
                    End If
                    ' A blank column becomes one space, which still trims to empty, so the check
                    ' below fails and no ORDER BY is added. Only a non-blank column is mapped
                    ' through SqlSortColumn and sorted.
                    If Len(Trim(psSortOnColumn)) = 0 Then psSortOnColumn = " "
                    If Len(Trim(psSortOnColumn)) > 0 Then
                        If SortBy = SortOrd.ASCENDING Then
                            strSQL.Append(" order by " & SqlSortColumn(psSortOnColumn) & " ASC ")
                        Else
                            strSQL.Append(" order by  " & SqlSortColumn(psSortOnColumn) & " DESC ")
                        End If
                    End If

                Case Else
                    ' Dates are returned as text in style 103 (dd/mm/yyyy). OWNERNAME is the
                    ' joined owner name parts, falling back to APPLICANTNAME only when that join
                    ' compares equal to ''.
                    strSQL.Append("SELECT CASE BCPNo WHEN '' THEN TEMPNO ELSE BCPNO END AS BCPNO,CaseType,RevNo,ProposalType,ProposedProject, " & vbCrLf &
                        " Convert(varchar(11), InwardDate,103) as InwardDate,LOCATIONNAME,LOCATIONSHORTNAME, PLOTNO, TIKANO, HISSANO, CTSNO, FINALPLOTNO, GUTNO, ArchitectTypeName, " & vbCrLf &
                        " CASE (OWNERFNAME +' '+ OWNERMNAME +' '+ OWNERLNAME) WHEN '' THEN APPLICANTNAME ELSE (OWNERFNAME +' '+ OWNERMNAME +' '+ OWNERLNAME) END as OWNERNAME ," & vbCrLf &
                        " ChallanNo,Convert(varchar(11), ChallanDate,103) as ChallanDate,TotalChallanAmount,TotalRadaRodaCharges,Amount as BudgetAmount,ChallanStatus," & vbCrLf &
                        " CCNo,Convert(varchar(11), CCDate,103) as  CCDate,PLOTAREA,Prop.ProposalID as ProposalID,TC.ChallanID as ChallanID,BudgetID ")
                    ' In this branch the WHERE clause also links each proposal to its challans by
                    ' ProposalID, and each challan to its budget lines by ChallanID.
                    strSQL.Append(" From ").Append(msTCDataBaseName).Append("." & DBUser & " BPPMC_TemplateChallan as TC, ").Append(msTCDataBaseName).Append("." & DBUser & " BPPMC_CHALLANBUDGETDETAIL as BD, ").Append(msDataBaseName).Append("." & DBUser & " RECORD$LOCATION REL, ").Append(msTCDataBaseName).Append("." & DBUser & " BPPMC_TemplateProposals as Prop ").Append("INNER Join ").Append(msDataBaseName).Append("." & DBUser & "Message MSG ON PROP.DOCID = MSG.MSGID ").Append("LEFT OUTER Join ").Append(msDataBaseName).Append("." & DBUser & "BPPMC_TemplateSanctions as Sanc ON Prop.ProposalID = Sanc.ProposalID ").Append(" Where 1 = 1 AND Amount > 0 AND PROP.AREACODE = REL.LOCATIONID and Prop.ProposalID = TC.ProposalID And TC.ChallanID = BD.ChallanID ")
                    ' Subtype 3 is not matched literally. It selects rows with a non-blank
                    ' AutoDCRRunKey, both BCPNO and TempNo blank after trimming, and MsgSubTypID =
                    ' 0. Every other value, including the default 0, requires BCPNO or TempNo to
                    ' be non-empty and matches MsgSubTypID to the given value.
                    If piMsgSubTypeID = 3 Then
                        strSQL.Append(" AND AutoDCRRunKey <> '' AND (LTRIM(RTRIM(BCPNO)) = '' and LTRIM(RTRIM(TempNo)) = '') AND MsgSubTypID = 0")
                    Else
                        strSQL.Append("AND (BCPNO <> '' or TempNo <> '') AND MsgSubTypID = ").Append(piMsgSubTypeID)
                    End If

                    ' The department, proposal-type, case-track, case-type, project and ward
                    ' filters below use the same "ALL" / GetComma / quoted-value rules as the
                    ' ORACLE branch.
                    If UCase(sDeptNm) <> "ALL" Then
                        If InStr(1, sDeptNm, ",") > 0 Then
                            sDeptNm = GetComma(sDeptNm)
                            strSQL.Append(" AND PROP.CaseDept in (").Append(sDeptNm).Append(")")
                        Else
                            strSQL.Append(" AND PROP.CaseDept ='").Append(Replace(sDeptNm, "'", "''")).Append("'")
                        End If
                    End If

                    If UCase(sPropTyp) <> "ALL" Then
                        If InStr(1, sPropTyp, ",") > 0 Then
                            sPropTyp = GetComma(sPropTyp)
                            strSQL.Append(" AND PROP.ProposalType  in (").Append(sPropTyp).Append(")")
                        Else
                            strSQL.Append(" AND PROP.ProposalType ='").Append(Replace(sPropTyp, "'", "''")).Append("'")
                        End If
                    End If

                    If UCase(sCaseTrack) <> "ALL" Then
                        If InStr(1, sCaseTrack, ",") > 0 Then
                            sCaseTrack = GetComma(sCaseTrack)
                            strSQL.Append(" AND PROP.CaseTrack in (").Append(sCaseTrack).Append(")")
                        Else
                            strSQL.Append(" AND PROP.CaseTrack ='").Append(Replace(sCaseTrack, "'", "''")).Append("'")
                        End If
                    End If

                    If UCase(sCaseType) <> "ALL" Then
                        If InStr(1, sCaseType, ",") > 0 Then
                            sCaseType = GetComma(sCaseType)
                            strSQL.Append(" AND PROP.CaseType  in (").Append(sCaseType).Append(")")
                        Else
                            strSQL.Append(" AND PROP.CaseType ='").Append(Replace(sCaseType, "'", "''")).Append("'")
                        End If
                    End If


                    If UCase(psProposedProject) <> "ALL" Then
                        If InStr(1, psProposedProject, ",") > 0 Then
                            psProposedProject = GetComma(psProposedProject)
                            strSQL.Append(" AND PROP.ProposedProject in (").Append(psProposedProject).Append(")")
                        Else
                            strSQL.Append(" AND PROP.ProposedProject ='").Append(Replace(psProposedProject, "'", "''")).Append("'")
                        End If
                    End If

                    ' Here one number matches either BCPNo or TempNo, so a temporary number finds
                    ' its row too.
                    If sBCPNO <> "ALL" Then strSQL.Append(" AND (BCPNo='" & Replace(sBCPNO, "'", "''") & "' OR TempNo='" & Replace(sBCPNO, "'", "''") & "')")
                    ' 0 (Nothing) skips the filter, 1 means at or below piPlotSize, 2 means above
                    ' it.
                    If piPlotArea <> Nothing Then
                        If piPlotArea = 1 Then
                            strSQL.Append(" AND PlotArea <= ").Append(piPlotSize)
                        ElseIf piPlotArea = 2 Then
                            strSQL.Append(" AND PlotArea > ").Append(piPlotSize)
                        End If
                    End If
                    If piProposalStatus <> 0 Then
                        strSQL.Append(" AND ProposalStatus = ").Append(piProposalStatus)
                    End If
                    ' The payment status goes into the SQL as the enum's integer value.
                    If iPaymentStatus <> ChallanPaymentStatus.ALL Then strSQL.Append(" AND ChallanStatus  = " & iPaymentStatus & "  ")
                    ' Ward codes are compared against PROP.AreaCode, the same column that links
                    ' each proposal to its location row.
                    If UCase(psWard) <> "ALL" Then
                        If InStr(1, psWard, ",") > 0 Then
                            psWard = GetComma(psWard)
                            strSQL.Append(" AND PROP.AreaCode in (").Append(psWard).Append(")")
                        Else
                            strSQL.Append(" AND PROP.AreaCode ='").Append(Replace(psWard, "'", "''")).Append("'")
                        End If
                    End If

                    If piBudgetID <> -1 Then strSQL.Append(" AND BudgetID = ").Append(piBudgetID)

                    If Len(Trim(pdtFromDate)) = 0 Then pdtFromDate = #1/1/1900#
                    If Len(Trim(pdtToDate)) = 0 Then pdtToDate = Now
                    ' As in the other branch, the default To date becomes Now.
                    If pdtToDate = #1/1/1900# Then pdtToDate = Now
                    ' The date filter needs both years after 1900, so supplying only a To date
                    ' adds no date condition.
                    If pdtFromDate.Year > 1900 And pdtToDate.Year > 1900 Then
                        strSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "PAYMENTDATE", " AND ", " BETWEEN "))
                    End If

                    ' Only a non-blank sort column produces an ORDER BY; a blank one leaves the
                    ' row order to the database.
                    If Len(Trim(psSortOnColumn)) = 0 Then psSortOnColumn = " "
                    If Len(Trim(psSortOnColumn)) > 0 Then
                        If SortBy = SortOrd.ASCENDING Then
                            strSQL.Append(" order by " & SqlSortColumn(psSortOnColumn) & " ASC ")
                        Else
                            strSQL.Append(" order by  " & SqlSortColumn(psSortOnColumn) & " DESC ")
                        End If
                    End If
            End Select

            ' The finished text is run on the "TCDataSource" connection, whichever dialect was
            ' built.
            dsData = GetData(strSQL.ToString, , , "TCDataSource")
        Catch ex As Exception
            ' The exception is logged with today's date and this method's name and is not
            ' rethrown. dsData then stays unassigned, so the caller receives Nothing.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetBudgetWiseDetails", ex.Message)
        Finally
            strSQL = Nothing
        End Try
        Return dsData

    End Function
#End Region
End Class
