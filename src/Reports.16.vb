Option Explicit On
Imports System
Imports System.Text

Imports RALNETEC.DataAccess
Imports System.Data
Imports System.Data.OracleClient
Imports System.Math
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.DateAndTime


Partial Public Class Reports

#Region "Reports"


    ''' <summary>
    ''' Builds one SQL SELECT over the vw_NEWJNNURM view joined to vw_RecordLocation and runs it
    ''' through GetData on the "TCDataSource" connection. Each filter argument left at its default
    ''' ("ALL", 0, -1 or the 1/1/1900 date) adds nothing, and every other value adds one AND clause.
    ''' A date-range clause and an optional ORDER BY follow. If any step throws, the Catch only logs
    ''' the message and the function ends without a Return, so the caller receives Nothing.
    ''' </summary>
    Public Function GetNewJnnurmSanction(Optional ByVal sDeptNm As String = "BP", Optional ByVal sPropTyp As String = "ALL", Optional ByVal sCaseTrack As String = "RT", Optional ByVal sCaseType As String = "ALL", Optional ByVal sBCPNO As String = "ALL", Optional ByVal sArea As String = "ALL", Optional ByVal lBIID As Long = -1, Optional ByVal lAEIID As Long = -1, Optional ByVal iDateType As DateType = DateType.SanctionedDate, Optional ByVal pdtFromDate As DateTime = #1/1/1900#, Optional ByVal pdtToDate As DateTime = #1/1/1900#, Optional ByVal iReportType As ReportType = ReportType.MonthWiseSanctionReport, Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING, Optional ByVal piPlotArea As Double = 0, Optional piPlotSize As Double = 1000, Optional ByVal psProposedProject As String = "ALL") As DataSet
        Dim dsReport As DataSet
        Dim sbSQL As StringBuilder = New StringBuilder
        Dim strDB As String

        Try
            sbSQL = New StringBuilder

            ' The upper-cased data source type picks one of two copies of the query, and any value
            ' other than "ORACLE" takes the Else branch. Both copies apply the same filters in the
            ' same order, so a filter change has to be made in both.
            strDB = UCase(RALNETEC.DataAccess.clsDataAccessFunctions.GetDataSourceType())
            If strDB = "ORACLE" Then
                sbSQL.Append(" SELECT  ProposalID, 
 CCno,  
 SanctionDate,   
 BCPNo,   
 CaseType,   
 ProposalDate,   
 Area,   
 OwnerName,   
 ArchitectName ,   
 SurveyNo,   
 PlotNo,   
 HissaNo,   
 CTSNo,   
 FinalPlotNo,   
 SocietyName,   
 PlotArea,   
 BIID,   
 BIName,   
 AEID,   
 ProposalType,   
 PinCode1,   
 PinCode2,   
 Ward,   
 RevNo,   
 PrevSanctionID,   
 AEName,LocationShortName, LocationName,AutoDCRKey,NoOfSheet, 
 NoOfFloors, FSI, BuidingHeight, 
 dbo.getPropertyAddress(ProposalID) as PropertyAddress ")
                ' The join is written in the WHERE clause, so proposals whose Area has no matching
                ' LocationID row are dropped. Each later filter starts with " AND ", which relies
                ' on this WHERE already being present. Both view names are qualified with
                ' msTCDataBaseName or msDataBaseName plus the DBUser prefix.
                sbSQL.Append(" From ").Append(msTCDataBaseName).Append("." & DBUser & "vw_NEWJNNURM PROP, ").Append(msDataBaseName).Append("." & DBUser & "vw_RecordLocation RL ").Append(" Where PROP.Area = RL.LocationID ")

                ' This is a prefix match with single quotes doubled. For example, sBCPNO = "BP/12"
                ' produces BCPNo LIKE 'BP/12%', which also matches "BP/123". The test against
                ' "ALL" here is case-sensitive, unlike the UCase tests below.
                If sBCPNO <> "ALL" Then
                    sbSQL.Append(" AND BCPNo LIKE '" & Replace(sBCPNO, "'", "''") & "%'")
                End If

                ' piPlotArea chooses the comparison against piPlotSize. With the default size of
                ' 1000, a value of 1 keeps plots of area 1000 or less and 2 keeps plots above
                ' 1000. Any other non-zero value adds no clause.
                If piPlotArea <> 0 Then
                    If piPlotArea = 1 Then
                        sbSQL.Append(" AND PlotArea <= ").Append(piPlotSize)
                    ElseIf piPlotArea = 2 Then
                        sbSQL.Append(" AND PlotArea > ").Append(piPlotSize)
                    End If
                End If

                ' The text filters below all follow the same pattern, and "ALL" is compared
                ' case-insensitively. A value containing a comma is treated as a list: it is
                ' rewritten by GetComma and the result is placed inside IN (...) unchanged. A
                ' single value is compared with = after its quotes are doubled.
                If UCase(sDeptNm) <> "ALL" Then
                    If InStr(1, sDeptNm, ",") > 0 Then
                        sDeptNm = GetComma(sDeptNm)
                        sbSQL.Append(" AND PROP.CaseDept in (").Append(sDeptNm).Append(")")
                    Else
                        sbSQL.Append(" AND PROP.CaseDept ='").Append(Replace(sDeptNm, "'", "''")).Append("'")
                    End If
                End If

                If UCase(psProposedProject) <> "ALL" Then
                    If InStr(1, psProposedProject, ",") > 0 Then
                        psProposedProject = GetComma(psProposedProject)
                        sbSQL.Append(" AND PROP.ProposedProject in (").Append(psProposedProject).Append(")")
                    Else
                        sbSQL.Append(" AND PROP.ProposedProject ='").Append(Replace(psProposedProject, "'", "''")).Append("'")
                    End If
                End If

                If UCase(sCaseTrack) <> "ALL" Then
                    If InStr(1, sCaseTrack, ",") > 0 Then
                        sCaseTrack = GetComma(sCaseTrack)
                        sbSQL.Append(" AND PROP.CaseTrack in (").Append(sCaseTrack).Append(")")
                    Else
                        sbSQL.Append(" AND PROP.CaseTrack ='").Append(Replace(sCaseTrack, "'", "''")).Append("'")
                    End If
                End If
                If UCase(sArea) <> "ALL" Then
                    If InStr(1, sArea, ",") > 0 Then
                        sArea = GetComma(sArea)
                        sbSQL.Append(" AND PROP.Area in (").Append(sArea).Append(")")
                    Else
                        sbSQL.Append(" AND PROP.Area ='").Append(Replace(sArea, "'", "''")).Append("'")
                    End If
                End If
                ' Both 0 and -1 mean no inspector filter. The numeric ID is appended without
                ' quotes.
                If lBIID <> 0 And lBIID <> -1 Then
                    sbSQL.Append(" AND PROP.BIID =").Append(lBIID)
                End If
                ' The AE filter uses the same 0 and -1 convention as BIID above.
                If lAEIID <> 0 And lAEIID <> -1 Then
                    sbSQL.Append(" AND PROP.AEID=").Append(lAEIID)
                End If

                If UCase(sPropTyp) <> "ALL" Then
                    If InStr(1, sPropTyp, ",") > 0 Then
                        sPropTyp = GetComma(sPropTyp)
                        sbSQL.Append(" AND PROP.ProposalType  in (").Append(sPropTyp).Append(")")
                    Else
                        sbSQL.Append(" AND PROP.ProposalType ='").Append(Replace(sPropTyp, "'", "''")).Append("'")
                    End If
                End If
                'sCaseType
                If UCase(sCaseType) <> "ALL" Then
                    If InStr(1, sCaseType, ",") > 0 Then
                        sCaseType = GetComma(sCaseType)
                        sbSQL.Append(" AND PROP.CaseType  in (").Append(sCaseType).Append(")")
                    Else
                        sbSQL.Append(" AND PROP.CaseType ='").Append(Replace(sCaseType, "'", "''")).Append("'")
                    End If
                End If
                If Len(Trim(pdtFromDate)) = 0 Then
                    pdtFromDate = #1/1/1900#
                End If


                If Len(Trim(pdtToDate)) = 0 Then
                    pdtToDate = DateAndTime.Now
                End If
                ' An end date left at the 1/1/1900 default is replaced by the current time, so a
                ' call with both defaults covers 1/1/1900 up to now.
                If pdtToDate = #1/1/1900# Then
                    pdtToDate = DateAndTime.Now
                End If

                ' iDateType chooses which column the range applies to. GetDateRangeFilteration
                ' builds the clause from the two dates, the column name, the " AND " joiner and
                ' the " BETWEEN " operator. A DateType value other than these three adds no date
                ' clause at all.
                Select Case iDateType
                    Case DateType.ApprovedDate
                        sbSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovedDate", " AND ", " BETWEEN "))
                    Case DateType.ProposalDate
                        sbSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ProposalDate", " AND ", " BETWEEN "))
                    Case DateType.SanctionedDate
                        sbSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "SanctionDate", " AND ", " BETWEEN "))

                End Select
            Else
                ' Unlike the Oracle column list, this one replaces a null SanctionDate with
                ' '01/01/1900', a null AutoDCRKey with '' and a null NoOfBasement with 0. It also
                ' adds BuildCount and NoOfFlats and leaves out PrevSanctionID, so the two branches
                ' return different column sets.
                sbSQL.Append(" SELECT  ProposalID, 
 CCno,  
 isnull(SanctionDate,'01/01/1900') as SanctionDate,   
 BCPNo,   
 CaseType,   
 ProposalDate,   
 Area,   
 OwnerName,   
 ArchitectName ,   
 SurveyNo,   
 PlotNo,   
 HissaNo,   
 CTSNo,   
 FinalPlotNo,   
 SocietyName,   
 PlotArea,   
 BIID,   
 BIName,   
 AEID,   
 ProposalType,   
 PinCode1,   
 PinCode2,   
 Ward,   
 RevNo,   
 AEName,LocationShortName, LocationName,isnull(AutoDCRKey,'') as AutoDCRKey,NoOfSheet,
 NoOfFloors, FSI, BuidingHeight,BuildCount, NoOfFlats, Isnull(NoOfBasement,0) as NoOfBasement, 
 dbo.getPropertyAddress(ProposalID) as PropertyAddress ")
                ' This has the same FROM/WHERE join as the Oracle branch, and the filters after it
                ' must stay in step with that branch.
                sbSQL.Append(" From ").Append(msTCDataBaseName).Append("." & DBUser & "vw_NEWJNNURM PROP, ").Append(msDataBaseName).Append("." & DBUser & "vw_RecordLocation RL ").Append(" Where PROP.Area = RL.LocationID ")

                If sBCPNO <> "ALL" Then
                    sbSQL.Append(" AND BCPNo LIKE '" & Replace(sBCPNO, "'", "''") & "%'")
                End If

                If piPlotArea <> 0 Then
                    If piPlotArea = 1 Then
                        sbSQL.Append(" AND PlotArea <= ").Append(piPlotSize)
                    ElseIf piPlotArea = 2 Then
                        sbSQL.Append(" AND PlotArea > ").Append(piPlotSize)
                    End If
                End If
                If UCase(sDeptNm) <> "ALL" Then
                    If InStr(1, sDeptNm, ",") > 0 Then
                        sDeptNm = GetComma(sDeptNm)
                        sbSQL.Append(" AND PROP.CaseDept in (").Append(sDeptNm).Append(")")
                    Else
                        sbSQL.Append(" AND PROP.CaseDept ='").Append(Replace(sDeptNm, "'", "''")).Append("'")
                    End If
                End If

                If UCase(psProposedProject) <> "ALL" Then
                    If InStr(1, psProposedProject, ",") > 0 Then
                        psProposedProject = GetComma(psProposedProject)
                        sbSQL.Append(" AND PROP.ProposedProject in (").Append(psProposedProject).Append(")")
                    Else
                        sbSQL.Append(" AND PROP.ProposedProject ='").Append(Replace(psProposedProject, "'", "''")).Append("'")
                    End If
                End If


                If UCase(sCaseTrack) <> "ALL" Then
                    If InStr(1, sCaseTrack, ",") > 0 Then
                        sCaseTrack = GetComma(sCaseTrack)
                        sbSQL.Append(" AND PROP.CaseTrack in (").Append(sCaseTrack).Append(")")
                    Else
                        sbSQL.Append(" AND PROP.CaseTrack ='").Append(Replace(sCaseTrack, "'", "''")).Append("'")
                    End If
                End If
                If UCase(sArea) <> "ALL" Then
                    If InStr(1, sArea, ",") > 0 Then
                        sArea = GetComma(sArea)
                        sbSQL.Append(" AND PROP.Area in (").Append(sArea).Append(")")
                    Else
                        sbSQL.Append(" AND PROP.Area ='").Append(Replace(sArea, "'", "''")).Append("'")
                    End If
                End If
                If lBIID <> 0 And lBIID <> -1 Then
                    sbSQL.Append(" AND PROP.BIID =").Append(lBIID)
                End If
                If lAEIID <> 0 And lAEIID <> -1 Then
                    sbSQL.Append(" AND PROP.AEID=").Append(lAEIID)
                End If

                If UCase(sPropTyp) <> "ALL" Then
                    If InStr(1, sPropTyp, ",") > 0 Then
                        sPropTyp = GetComma(sPropTyp)
                        sbSQL.Append(" AND PROP.ProposalType  in (").Append(sPropTyp).Append(")")
                    Else
                        sbSQL.Append(" AND PROP.ProposalType ='").Append(Replace(sPropTyp, "'", "''")).Append("'")
                    End If
                End If
                'sCaseType
                If UCase(sCaseType) <> "ALL" Then
                    If InStr(1, sCaseType, ",") > 0 Then
                        sCaseType = GetComma(sCaseType)
                        sbSQL.Append(" AND PROP.CaseType  in (").Append(sCaseType).Append(")")
                    Else
                        sbSQL.Append(" AND PROP.CaseType ='").Append(Replace(sCaseType, "'", "''")).Append("'")
                    End If
                End If
                If Len(Trim(pdtFromDate)) = 0 Then
                    pdtFromDate = #1/1/1900#
                End If


                If Len(Trim(pdtToDate)) = 0 Then
                    pdtToDate = DateAndTime.Now
                End If
                ' This applies the same end-date default as the Oracle branch, so the range
                ' becomes 1/1/1900 to now when no dates are given.
                If pdtToDate = #1/1/1900# Then
                    pdtToDate = DateAndTime.Now
                End If

                Select Case iDateType
                    Case DateType.ApprovedDate
                        sbSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovedDate", " AND ", " BETWEEN "))
                    Case DateType.ProposalDate
                        sbSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ProposalDate", " AND ", " BETWEEN "))
                    Case DateType.SanctionedDate
                        sbSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "SanctionDate", " AND ", " BETWEEN "))
                End Select

            End If


            ' A blank sort column becomes a single space, which still fails the Len(Trim) > 0 test
            ' below, so no ORDER BY is emitted and the row order is left to the database.
            If Len(Trim(psSortOnColumn)) = 0 Then
                psSortOnColumn = " "
            End If

            If Len(Trim(psSortOnColumn)) > 0 Then
                ' The sort list must pass IsSafeSortList before it is concatenated into the SQL.
                ' The ArgumentException thrown here is caught by the Catch below and only logged,
                ' so the caller sees Nothing rather than the exception.
                If Not IsSafeSortList(psSortOnColumn) Then
                    Throw New ArgumentException("Invalid sort column.", "psSortOnColumn")
                End If
                ' The direction is appended once after the whole list. For example, "BCPNo, Area"
                ' with descending order becomes "order by BCPNo, Area DESC", and in SQL the DESC
                ' applies only to Area.
                If SortBy = SortOrd.ASCENDING Then
                    sbSQL.Append(" order by " + psSortOnColumn + " ASC ")
                Else
                    sbSQL.Append(" order by  " + psSortOnColumn + " DESC ")

                End If
            End If
            ' The second and third GetData arguments are omitted, and the fourth names the
            ' connection to use.
            dsReport = GetData(sbSQL.ToString(), , , "TCDataSource")
            Return dsReport


        Catch ex As Exception
            ' The error is recorded with today's date, a module label, the class and method names
            ' and the exception message. It is not rethrown.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetNewJnnurmSanction", ex.Message)
        Finally
            sbSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns one row holding the four status counters summed over vw_DCRCellStatus rows whose
    ''' InwardDate falls in the range. The range defaults to 1/1/2004 up to now. "Where 1=1" lets
    ''' the date clause begin with " AND ".
    ''' </summary>
    Public Function GetDCRCellStatus(Optional ByVal pdtFromDate As DateTime = #1/1/2004#, Optional ByVal pdtToDate As DateTime = #1/1/1900#) As DataSet
        Dim dsDCRCellStatus As DataSet
        Dim sbSQL As StringBuilder = New StringBuilder
        Try
            sbSQL.Append(" select  
 sum(DwgNotAttach) as DwgNotAttach ,sum(ConvesionPending) as ConvesionPending,
 sum(ScrutinyPending) as ScrutinyPending ,sum(DwgNotInFormat) as DwgNotInFormat 
 From vw_DCRCellStatus  Where 1=1 ")


            ' The 1/1/1900 default end date means "up to now".
            If pdtToDate = #1/1/1900# Then
                pdtToDate = DateAndTime.Now
            End If
            sbSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))


            dsDCRCellStatus = GetData(sbSQL.ToString(), , , "TCDataSource")
            Return dsDCRCellStatus
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetDCRCellStatus", ex.Message)
        Finally
            sbSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the challans of one proposal that have budget detail rows whose BudgetID is in
    ''' msBudgetHeadId, optionally narrowed by status. A challan with no budget details is excluded
    ''' even though the join is a LEFT OUTER JOIN, because the CB.BudgetID IN test in WHERE rejects
    ''' nulls. The inner join to proposals also drops challans with no proposal row.
    ''' </summary>
    Public Function GetChallanListByHeadId(ByVal piProposalId As Integer, ByVal msBudgetHeadId As String, Optional ByVal psChallanStatus As String = "", Optional ByVal bIncludeBudgetHeads As Boolean = False) As DataSet
        Dim dsChallan As DataSet
        Dim sQuery As String
        Try
            ' DISTINCT collapses the repeated rows a challan gets from several matching budget
            ' heads. When bIncludeBudgetHeads adds CB.BudgetID, the result holds one row per
            ' matching head instead. The CASE falls back to TempNO when BCPNO is null or blank,
            ' because SQL Server ignores trailing spaces when it compares '' with ' '.
            sQuery = "SELECT Distinct TC.ChallanId," &
                " Isnull(TC.ProposalID,0) as ProposalID , " &
                "CreatedOn, LastModified, CreatorClsId, " &
                " CreatorId, ChallanNo, Challandate, ChallanType, TotalChallanAmount, Isnull(BP.DOCID,0) as DOCID , " &
                " CASE Isnull(BP.BCPNO,'')  WHEN ' ' THEN Isnull(BP.TempNO,'')  ELSE Isnull(BP.BCPNO,'') END " &
                " AS BCPNO , PaymentMode, PayOrderNo, BranchName, BankName, VerificationDate , " &
                "ChallanStatus, ChallanBudgetHeadID,TotalAmountBySystem, " &
                " PrevPaidAmount, PrevPaymentDate, PrevReceiptNo, FileNo, ArchitectName, OwnerName, OwnerAddress  "
            If bIncludeBudgetHeads Then
                sQuery = sQuery & " , CB.BudgetID "
            End If

            sQuery = sQuery & " FROM BPTMC_TemplateChallan TC " &
                " Left Outer Join BPTMC_ChallanBudgetDetails CB On TC.ChallanId=CB.ChallanID " &
                " Left Outer Join BPTMC_BudgetMaster BM On BM.ID=CB.BudgetID " &
                " Inner Join BPPMC_TemplateProposals BP On BP.ProposalID=TC.ProposalID  " &
                " Where 1=1  "
            ' piProposalId is an Integer, so it is appended as a plain number.
            sQuery = sQuery & " And TC.ProposalId=" & piProposalId
            ' The head list is required, because an empty string splits into one empty token,
            ' which fails IsSafeInList. Valid forms look like "3, 7" or "'A','B'". As in the
            ' methods above, a throw here is caught, logged, and produces Nothing.
            If Not IsSafeInList(msBudgetHeadId) Then
                Throw New ArgumentException("Invalid budget head list.", "msBudgetHeadId")
            End If
            sQuery = sQuery & " And CB.BudgetID IN (" & msBudgetHeadId & ")"
            ' The status filter is added only for non-blank input. It must pass the same list
            ' check as the budget heads.
            If Trim(psChallanStatus) <> "" Then
                If Not IsSafeInList(psChallanStatus) Then
                    Throw New ArgumentException("Invalid challan status list.", "psChallanStatus")
                End If
                sQuery = sQuery & "  AND ChallanStatus IN (" & psChallanStatus & ")"
            End If

            dsChallan = GetData(sQuery.ToString(), , , "TCDataSource")
            Return dsChallan
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetChallanListByHeadId", ex.Message)
        Finally
            ' This runs after the Return value has been taken, so clearing sQuery does not affect
            ' the returned DataSet.
            sQuery = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Accepts only letters, digits, underscore, dot, comma, space and square brackets. For
    ''' example, "[BCPNo] DESC, Area" passes, while "Area;" or anything containing a hyphen or quote
    ''' fails. An empty string returns True because the loop never runs.
    ''' </summary>
    Private Shared Function IsSafeSortList(ByVal psValue As String) As Boolean
        For Each c As Char In psValue
            If Not (Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "."c OrElse c = ","c OrElse c = " "c OrElse c = "["c OrElse c = "]"c) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Splits the list on commas and checks each trimmed token. A quoted token passes only if no
    ''' quote appears between its outer quotes, so "'O''Brien'" fails. An unquoted token may hold
    ''' only letters, digits and underscore, so "12" and "A_1" pass but "1.5" and "-3" fail. An
    ''' empty token, as in "1,,2" or a trailing comma, fails the whole list. A comma inside quotes
    ''' splits the token, so "'a,b'" fails.
    ''' </summary>
    Private Shared Function IsSafeInList(ByVal psList As String) As Boolean
        For Each sItem As String In psList.Split(","c)
            Dim sTok As String = Trim(sItem)
            ' A lone "'" has length 1, so it skips this branch and is rejected by the character
            ' loop below.
            If sTok.Length >= 2 AndAlso sTok.StartsWith("'") AndAlso sTok.EndsWith("'") Then
                If sTok.Substring(1, sTok.Length - 2).Contains("'") Then Return False
            ElseIf sTok.Length = 0 Then
                Return False
            Else
                For Each c As Char In sTok
                    If Not (Char.IsLetterOrDigit(c) OrElse c = "_"c) Then Return False
                Next
            End If
        Next
        Return True
    End Function



#End Region


End Class
