Option Explicit On

Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Text

Partial Public Class Reports
    ''' <summary>
    ''' Areawise Detail Report
    ''' </summary>
    Function ArewiseDetailReport(Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal msFilterOn As DateType = DateType.InwardDate, Optional ByVal msWardId As String = "", Optional ByVal piProposalStatus As String = "", Optional ByVal piDwgSubStatus As String = "", Optional ByVal piSanctionStatus As String = "", Optional ByVal piPostId As String = "", Optional ByVal SanctionType As enSanctionType = enSanctionType.Commencement, Optional ByVal msCaseType As String = "") As DataSet
        Dim lsSql As String
        ' Every SQL statement below is built as one string and run once through GetData at the
        ' end; on any exception the Catch logs the message and the function returns Nothing.
        Try
            ' Only the Commencement, Plinth and Occupency branches build a query; each keeps
            ' proposals with a non-empty BCPNO and picks messages by MsgSubTypId 0, 1 or 2
            ' respectively.
            If (SanctionType = enSanctionType.Commencement) Then
                ' BCPNO falls back to TEMPNO and then to AutoDCRRunKey when the earlier value is
                ' an empty string; for example, BCPNo '' and TEMPNO 'T12' gives 'T12'. Style 103
                ' renders INWARDDATE as dd/mm/yyyy text.
                lsSql = "SELECT  Distinct PROP.ProposalId, CASE BCPNo WHEN '' THEN Case TEMPNO When '' Then AutoDCRRunKey Else TEMPNO End ELSE BCPNO END AS BCPNO, convert(varchar(50),INWARDDATE,103) as INWARDDATE,dbo.GetProposalType(PROP.ProposalId) as ProposalType,"
                lsSql += "dbo.GetCaseType(PROP.ProposalId) as CaseType, DBO.GetProposalStatus(PROP.ProposalId) as ProposalStatus, dbo.GetProposedProject(PROP.ProposalId) as CaseSubType,"
                ' OWNERNAME joins the three owner name parts with single spaces; SQL Server
                ' ignores trailing spaces when comparing strings, so three empty parts ('  ')
                ' equal '' and APPLICANTNAME is used instead. OfficerName replaces each '$' in the
                ' person's name with a space.
                lsSql += "REL.LOCATIONNAME,AREACODE,AutoDCRRunKey, REL.LOCATIONSHORTNAME, MsgSubTypID,CaseTrack, ARCHITECTTYPENAME,dbo.getPropertyAddress(PROP.ProposalID) as PropertyAddress,  CASE (OWNERFNAME +' '+ OWNERMNAME +' '+ OWNERLNAME) WHEN '' THEN APPLICANTNAME ELSE (OWNERFNAME +' '+ OWNERMNAME +' '+ OWNERLNAME) END as OWNERNAME , PLOTNO,TIKANO,HISSANO,CTSNO,FINALPLOTNO,GUTNO, DEName, EEName, PLOTAREA,PROP.ProposalID, Msg.StatusReason, Replace(P.Name,'$',' ') as OfficerName,PROP.OwnerAddrress, Dsg.DesignationName "
                ' REL1 and REL2 add no columns, but as inner joins they drop every proposal whose
                ' area lacks both a parent and a grandparent location. The Person and Designation
                ' joins supply the officer and designation for each flow target.
                lsSql += "From BPPMC_TEMPLATEPROPOSALS PROP " _
                & "INNER Join Message MSG ON PROP.DOCID = MSG.MSGID " _
                & " Inner Join Record$location REL " _
                & " On PROP.AREACODE = REL.LOCATIONID " _
                & " Inner Join Record$location REL1" _
                & " On REL1.LOCATIONID =REL.ParentLocationId " _
                & "  Inner Join Record$location REL2" _
                & " On REL2.LOCATIONID =REL1.ParentLocationId " _
                & " Inner Join Message_Flow_Target MFT on MSG.MSGID=MFT.MSGID " _
                & " Inner Join Person P on P.PostId=MFT.TargetPostId " _
                & " Inner Join Designation Dsg On Dsg.DesignationID=P.DesignID  "

                ' For each message only the two highest FlowIDs among targets with ResponderActive
                ' 1 or 2 are kept, so a proposal can yield two rows (one per officer), because
                ' DISTINCT removes only fully identical rows. This branch alone joins
                ' BP_Proposal_Status, which the drawing and sanction status filters need.
                lsSql += " Inner Join BP_Proposal_Status BPS On BPS.ProposalId=PROP.ProposalId Where MFT.FLOWID IN ( select Top 2 (FlowID) From Message_Flow_Target MT Where MT.MSGID=msg.MSGID And MT.ResponderActive IN ('1','2') Order By FlowID DESC) And PROP.BCPNO<>'' And MSg.MsgSubTypId=0 "
                If (Len(Trim(pdtFromDate)) = 0) Then
                    pdtFromDate = Microsoft.VisualBasic.DateSerial(1900, 1, 1)
                End If
                If (Len(Trim(pdtToDate)) = 0) Then
                    pdtToDate = Now
                End If
                ' The default #1/1/1900# for the end date means no upper bound was given, so the
                ' range runs to the current time; a call with only a from date of 1/4/2020 then
                ' covers 1/4/2020 up to now.
                If pdtToDate = Microsoft.VisualBasic.DateSerial(1900, 1, 1) Then
                    pdtToDate = Now
                End If
                ' Each optional filter is appended only when its argument is non-blank after
                ' trimming; an empty string leaves that column unfiltered.
                If Trim(msWardId) <> "" Then
                    lsSql += " And REL.LOCATIONID IN (" + SafeInList(msWardId) + ")"
                End If
                If Trim(piProposalStatus) <> "" Then
                    lsSql += " And PROP.ProposalStatus IN (" + SafeInList(piProposalStatus) + ")"
                End If
                If Trim(piDwgSubStatus) <> "" Then
                    lsSql += " And BPS.DwgSubStatus IN (" + SafeInList(piDwgSubStatus) + ")"
                End If
                If Trim(piSanctionStatus) <> "" Then
                    lsSql += " And BPS.SanctionStatus IN (" + SafeInList(piSanctionStatus) + ")"
                End If
                If Trim(piPostId) <> "" Then
                    lsSql += " And MFT.TargetPostId IN (" + SafeInList(piPostId) + ")"
                End If
                If Trim(msCaseType) <> "" Then
                    lsSql += " And PROP.CaseType IN (" + SafeInList(msCaseType) + ")"
                End If
                ' Only DateType.InwardDate adds a date condition here; any other msFilterOn value
                ' returns rows of every inward date.
                Select Case msFilterOn
                    Case DateType.InwardDate
                        lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "INWARDDATE", " AND ", " BETWEEN ")
                End Select
                lsSql = lsSql & " order by INWARDDATE ASC "
            ElseIf (SanctionType = enSanctionType.Plinth) Then
                lsSql = "SELECT  Distinct PROP.ProposalId, CASE BCPNo WHEN '' THEN Case TEMPNO When '' Then AutoDCRRunKey Else TEMPNO End ELSE BCPNO END AS BCPNO,convert(varchar(50),INWARDDATE,103) as INWARDDATE,dbo.GetProposalType(PROP.ProposalId) as ProposalType,"
                lsSql += "dbo.GetCaseType(PROP.ProposalId) as CaseType, DBO.GetProposalStatus(PROP.ProposalId) as ProposalStatus, dbo.GetProposedProject(PROP.ProposalId) as CaseSubType,"
                lsSql += "REL.LOCATIONNAME,AREACODE,AutoDCRRunKey, REL.LOCATIONSHORTNAME, MsgSubTypID,CaseTrack, ARCHITECTTYPENAME,dbo.getPropertyAddress(PROP.ProposalID) as PropertyAddress,  CASE (OWNERFNAME +' '+ OWNERMNAME +' '+ OWNERLNAME) WHEN '' THEN APPLICANTNAME ELSE (OWNERFNAME +' '+ OWNERMNAME +' '+ OWNERLNAME) END as OWNERNAME ,PLOTNO,TIKANO,HISSANO,CTSNO,FINALPLOTNO,GUTNO, DEName, EEName, PLOTAREA,PROP.ProposalID, Msg.StatusReason, Replace(P.Name,'$',' ') as OfficerName,PROP.OwnerAddrress, Dsg.DesignationName "
                lsSql += "From BPPMC_TEMPLATEPROPOSALS PROP " _
                & "INNER Join Message MSG ON PROP.DOCID = MSG.MSGID " _
                & " Inner Join Record$location REL " _
                & " On PROP.AREACODE = REL.LOCATIONID " _
                & " Inner Join Record$location REL1" _
                & " On REL1.LOCATIONID =REL.ParentLocationId " _
                & "  Inner Join Record$location REL2" _
                & " On REL2.LOCATIONID =REL1.ParentLocationId " _
                & " Inner Join Message_Flow_Target MFT on MSG.MSGID=MFT.MSGID " _
                & " Inner Join Person P on P.PostId=MFT.TargetPostId " _
                & " Inner Join Designation Dsg On Dsg.DesignationID=P.DesignID  "
                lsSql += "Where MFT.FLOWID IN ( select Top 2 (FlowID) From Message_Flow_Target MT " _
                & " Where MT.MSGID=msg.MSGID And MT.ResponderActive IN ('1','2') Order By FlowID DESC) And PROP.BCPNO<>'' And MSg.MsgSubTypId=1 "
                If (Len(Trim(pdtFromDate)) = 0) Then
                    pdtFromDate = Microsoft.VisualBasic.DateSerial(1900, 1, 1)
                End If
                If (Len(Trim(pdtToDate)) = 0) Then
                    pdtToDate = Now
                End If
                If pdtToDate = Microsoft.VisualBasic.DateSerial(1900, 1, 1) Then
                    pdtToDate = Now
                End If

                ' The same ward, proposal status, post and case type filters as the Commencement
                ' branch, with the same skip-on-blank rule.
                If Trim(msWardId) <> "" Then
                    lsSql += " And REL.LOCATIONID IN (" + SafeInList(msWardId) + ")"
                End If
                If Trim(piProposalStatus) <> "" Then
                    lsSql += " And PROP.ProposalStatus IN (" + SafeInList(piProposalStatus) + ")"
                End If
                If Trim(piPostId) <> "" Then
                    lsSql += " And MFT.TargetPostId IN (" + SafeInList(piPostId) + ")"
                End If
                If Trim(msCaseType) <> "" Then
                    lsSql += " And PROP.CaseType IN (" + SafeInList(msCaseType) + ")"
                End If
                Select Case msFilterOn
                    Case DateType.InwardDate
                        lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "INWARDDATE", " AND ", " BETWEEN ")
                End Select
                lsSql = lsSql & " order by INWARDDATE ASC "
            ElseIf SanctionType = enSanctionType.Occupency Then
                lsSql = "SELECT  Distinct PROP.ProposalId, CASE BCPNo WHEN '' THEN Case TEMPNO When '' Then AutoDCRRunKey Else TEMPNO End ELSE BCPNO END AS BCPNO,convert(varchar(50),INWARDDATE,103) as INWARDDATE,dbo.GetProposalType(PROP.ProposalId) as ProposalType,"
                lsSql += "dbo.GetCaseType(PROP.ProposalId) as CaseType, DBO.GetProposalStatus(PROP.ProposalId) as ProposalStatus, dbo.GetProposedProject(PROP.ProposalId) as CaseSubType,"
                lsSql += "REL.LOCATIONNAME,AREACODE,AutoDCRRunKey, REL.LOCATIONSHORTNAME, MsgSubTypID,CaseTrack, ARCHITECTTYPENAME,dbo.getPropertyAddress(PROP.ProposalID) as PropertyAddress,  CASE (OWNERFNAME +' '+ OWNERMNAME +' '+ OWNERLNAME) WHEN '' THEN APPLICANTNAME ELSE (OWNERFNAME +' '+ OWNERMNAME +' '+ OWNERLNAME) END as OWNERNAME ,PLOTNO,TIKANO,HISSANO,CTSNO,FINALPLOTNO,GUTNO, DEName, EEName, PLOTAREA,PROP.ProposalID, Msg.StatusReason, Replace(P.Name,'$',' ') as OfficerName,PROP.OwnerAddrress, Dsg.DesignationName "
                lsSql += "From BPPMC_TEMPLATEPROPOSALS PROP " _
                & "INNER Join Message MSG ON PROP.DOCID = MSG.MSGID " _
                & " Inner Join Record$location REL " _
                & " On PROP.AREACODE = REL.LOCATIONID " _
                & " Inner Join Record$location REL1" _
                & " On REL1.LOCATIONID =REL.ParentLocationId " _
                & "  Inner Join Record$location REL2" _
                & " On REL2.LOCATIONID =REL1.ParentLocationId " _
                & " Inner Join Message_Flow_Target MFT on MSG.MSGID=MFT.MSGID " _
                & " Inner Join Person P on P.PostId=MFT.TargetPostId " _
                & " Inner Join Designation Dsg On Dsg.DesignationID=P.DesignID  "
                lsSql += "Where MFT.FLOWID IN ( select Top 2 (FlowID) From Message_Flow_Target MT " _
                & " Where MT.MSGID=msg.MSGID And MT.ResponderActive IN ('1','2') Order By FlowID DESC) And PROP.BCPNO<>'' And MSg.MsgSubTypId=2"
                If (Len(Trim(pdtFromDate)) = 0) Then
                    pdtFromDate = Microsoft.VisualBasic.DateSerial(1900, 1, 1)
                End If
                If (Len(Trim(pdtToDate)) = 0) Then
                    pdtToDate = Now
                End If
                If pdtToDate = Microsoft.VisualBasic.DateSerial(1900, 1, 1) Then
                    pdtToDate = Now
                End If

                If Trim(msWardId) <> "" Then
                    lsSql += " And REL.LOCATIONID IN (" + SafeInList(msWardId) + ")"
                End If
                If Trim(piProposalStatus) <> "" Then
                    lsSql += " And PROP.ProposalStatus IN (" + SafeInList(piProposalStatus) + ")"
                End If
                If Trim(piPostId) <> "" Then
                    lsSql += " And MFT.TargetPostId IN (" + SafeInList(piPostId) + ")"
                End If
                If Trim(msCaseType) <> "" Then
                    lsSql += " And PROP.CaseType IN (" + SafeInList(msCaseType) + ")"
                End If
                Select Case msFilterOn
                    Case DateType.InwardDate
                        lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "INWARDDATE", " AND ", " BETWEEN ")
                End Select
                lsSql = lsSql & " order by INWARDDATE ASC "
            End If
            ' GetData receives no parameters, so all filter values are already embedded in the SQL
            ' text.
            Return GetData(lsSql.ToString(), "", Nothing, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "ArewiseDetailReport", ex.Message())
        Finally
            ' Runs after the return value has been produced, so clearing lsSql does not affect the
            ' DataSet returned.
            lsSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Totals the Inward column of VW_ZoneWiseBudgetAmt per LocationName, with optional extra
    ''' budget columns and zone, status and date filters; it returns Nothing if building or running
    ''' the query fails.
    ''' </summary>
    Function ZoneWiseBudgetAmount(Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal msFilterOn As DateType = DateType.InwardDate, Optional ByVal msBudgetHead As String = "", Optional ByVal msZoneId As String = "", Optional ByVal msProposalStatus As String = "") As DataSet
        Dim lsSql As String
        Try
            ' Because the query groups by LocationName alone, every extra item in msBudgetHead
            ' must be an aggregate such as SUM(X), or LocationName itself, or SQL Server rejects
            ' the statement.
            lsSql = "Select LocationName, " & _
                    " SUM(Inward) as Inward "
            If Trim(msBudgetHead) <> "" Then
                ' SafeSelectList throws ArgumentException for a list it does not accept; the Catch
                ' logs it and the function returns Nothing. The list is otherwise inserted
                ' unchanged after SUM(Inward).
                lsSql = lsSql & "," & SafeSelectList(msBudgetHead) & " From VW_ZoneWiseBudgetAmt Where 1=1 "
            Else
                ' "Where 1=1" lets every later condition begin with " And", whichever filters are
                ' present.
                lsSql = lsSql & " From VW_ZoneWiseBudgetAmt Where 1=1"
            End If

            If Trim(msZoneId) <> "" Then
                lsSql += " And LocationId In (" & SafeInList(msZoneId) & ")"
            End If
            If Trim(msProposalStatus) <> "" Then
                lsSql += " And ProposalStatus In (" & SafeInList(msProposalStatus) & ")"
            End If
            If (Len(Trim(pdtFromDate)) = 0) Then
                pdtFromDate = Microsoft.VisualBasic.DateSerial(1900, 1, 1)
            End If
            If (Len(Trim(pdtToDate)) = 0) Then
                pdtToDate = Now
            End If
            If pdtToDate = Microsoft.VisualBasic.DateSerial(1900, 1, 1) Then
                pdtToDate = Now
            End If
            ' InwardDate filters on INWARDDATE; any other DateType filters on ApprovalDate
            ' instead.
            Select Case msFilterOn
                Case DateType.InwardDate
                    lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "INWARDDATE", " AND ", " BETWEEN ")
                Case Else
                    lsSql = lsSql & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovalDate", " AND ", " BETWEEN ")
            End Select
            ' GROUP BY must come after all WHERE conditions, so it is appended only once the date
            ' clause has been added.
            lsSql = lsSql & " Group BY LocationName "

            lsSql = lsSql & " order by LocationName ASC "

            Return GetData(lsSql.ToString(), "", Nothing, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "ZoneWiseBudgetAmount", ex.Message())
        Finally
            lsSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the summed AmountByAuthority for the given budget heads as an untyped value,
    ''' optionally narrowed to proposals, challans or one payment status; it returns Nothing if the
    ''' query fails.
    ''' </summary>
    Public Function GetTotalAmountOfHeadByProposalID(ByVal piBudgetId As String, Optional ByVal piProposalId As String = "", Optional ByVal piChallanId As String = "", Optional ByVal iPaymentStatus As ChallanPaymentStatus = ChallanPaymentStatus.ALL)
        Dim lsSql As String
        Dim lodtResultSet As DataSet
        Try
            ' An aggregate without GROUP BY always yields exactly one row, and IsNull turns the
            ' NULL sum of no matching rows into 0, so Rows(0) below always exists when the query
            ' runs.
            lsSql = "Select " & _
                    " Isnull(Sum(AmountByAuthority),0) as Amount" & _
                    " From B_ProposalChallanHeads CH" & _
                    " Inner Join B_MstBudgetHeads BH On BH.Id=CH.BudgetId" & _
                    " Inner Join B_ProposalChallans PC On PC.ChallanId=CH.ChallanId" & _
                    " Where CH.BudgetId In (" & SafeInList(piBudgetId) & ")"

            If Trim(piProposalId) <> "" Then lsSql = lsSql & "And PC.ProposalId In (" & SafeInList(piProposalId) & ") "
            If Trim(piChallanId) <> "" Then lsSql = lsSql & "And PC.ChallanId IN (" & SafeInList(piChallanId) & ") "
            ' ChallanPaymentStatus.ALL adds no condition; any other value is concatenated as its
            ' numeric value and compared to PaymentStatus.
            If iPaymentStatus <> ChallanPaymentStatus.ALL Then lsSql = lsSql & " AND PaymentStatus  = " & iPaymentStatus
            lodtResultSet = GetData(lsSql.ToString(), "", Nothing, "TCDataSource")
            ' Assigning to the function name sets the return value; the Catch leaves it as
            ' Nothing.
            GetTotalAmountOfHeadByProposalID = lodtResultSet.Tables(0).Rows(0)("Amount")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetTotalAmountOfHeadByProposalID", ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Lists proposals that have a plinth-type certificate of the given CertificateType, together
    ''' with parent-proposal and sanctioned-plot figures, filtered by date, certificate number
    ''' presence and an optional extra condition, then sorted.
    ''' </summary>
    Public Function getPlinthAndOccupancy(ByVal piCertificateType As String, Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psSortOnColumn As String = "PROP.INWARDDATE", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING, Optional ByVal piIsCCGenerated As Short = -1, Optional ByVal piDateFlag As Short = 0, Optional ByVal msQueryString As String = "") As DataSet

        ' A StringBuilder accumulates the statement; every Append returns the same builder.
        Dim lsSql As New System.Text.StringBuilder
        Try
            ' FileNO is the BCPNO of the parent proposal, or '' when there is no parent, because
            ' PROP1 is left-joined.
            lsSql.Append(" Select Isnull(PROP1.BCPNO,'') as FileNO, PROP.BCPNO,PROP.INWARDDATE,Prop.ProposalID as ProposalID,PROP.ParentProposalID,PlinthCertificateID, PCCNo, PCCDate, CertificateType, ")
            lsSql.Append(" ApplicationType, PROP.ApplicantName, PartNo, PartDesc,  PROP.ArchitectTypeName,PROP.PlotArea,PROP.OwnerFName,PROP.OwnerMName,PROP.OwnerLName,PROP.TempNo,PROP.ApprovalDate, ")
            lsSql.Append(" PROP.PlotNo,PROP.FinalPlotNo,PROP.HissaNo,PROP.CTSNO,PROP.TikaNO,PROP.GutNo,REL.LOCATIONNAME,REL.LOCATIONSHORTNAME, ")
            lsSql.Append(" Isnull(SP.IsCheckBy,0) as IsCheckBy  ,  Isnull(SP.PlotId,0) as PlotId, ")
            ' The Isnull wrappers make the B_SanctionPlots figures 0 when no sanctioned plot row
            ' matches the parent proposal.
            lsSql.Append(" Isnull(Sp.GrossPlotArea,0) as GrossPlotArea, Isnull(SP.NetPlotArea,0) as NetPlotArea, ")
            lsSql.Append(" Isnull(SP.Consume_FSI,0) as Consume_FSI,Isnull(SP.Perm_FSI,0) as Perm_FSI, ")
            lsSql.Append(" Isnull(SP.Perm_FSI_Area,0) as Perm_FSI_Area,Isnull(SP.Existing_FSI,0) as Existing_FSI ")


            lsSql.Append(" From BPPMC_TEMPLATEPROPOSALS PROP INNER JOIN Record$Location REL On PROP.AREACODE = REL.LOCATIONID  ")
            lsSql.Append(" LEFT OUTER JOIN BPPMC_TEMPLATEPROPOSALS PROP1 On PROP1.ProposalId =PROP.ParentProposalID ")

            lsSql.Append(" INNER JOIN Record$location REL1 On REL1.LOCATIONID =REL.ParentLocationId ")
            lsSql.Append(" INNER JOIN Record$location REL2 On REL2.LOCATIONID =REL1.ParentLocationId ")
            lsSql.Append(" INNER JOIN BPPMC_PlintCertificate CERT ON PROP.ProposalID = CERT.ProposalID ")
            lsSql.Append(" LEFT OUTER JOIN BPPMC_TemplateSanctions SANC on PROP.ParentProposalID = SANC.ProposalID ")
            ' IsCheckBy 2 or NULL keeps plots checked at level 2 as well as proposals with no plot
            ' row at all, which the left join leaves NULL. CertificateType is compared with =, so
            ' piCertificateType should hold a single value.
            lsSql.Append(" LEFT OUTER JOIN B_SanctionPlots SP On SP.ProposalId =PROP.ParentProposalID ").Append(" Where PROP.AREACODE = REL.LOCATIONID AND (SP.IsCheckBy IN (2) OR (SP.IsCheckBy is NULL)) And CertificateType = ").Append(SafeInList(piCertificateType))
            If (Len(Trim(pdtFromDate)) = 0) Then pdtFromDate = Microsoft.VisualBasic.DateSerial(1900, 1, 1)
            If (Len(Trim(pdtToDate)) = 0) Then pdtToDate = Now
            If pdtToDate = Microsoft.VisualBasic.DateSerial(1900, 1, 1) Then pdtToDate = Now
            ' -1 applies no certificate-number filter; 1 keeps rows with a non-blank PCCNo; any
            ' other value keeps blank ones. A NULL PCCNo fails both comparisons, so such rows
            ' appear only when the value is -1.
            If piIsCCGenerated <> -1 Then
                If piIsCCGenerated = 1 Then
                    lsSql.Append(" AND LTRIM(RTRIM(PCCNo)) <> '' ")
                Else
                    lsSql.Append(" AND LTRIM(RTRIM(PCCNo)) = '' ")
                End If

            End If
            ' msQueryString is added verbatim after " And ", so it must be a complete SQL
            ' predicate on the joined tables.
            If Trim(msQueryString) <> "" Then lsSql = lsSql.Append(" And ").Append(msQueryString)

            ' A piDateFlag of 1 filters on the certificate date PCCDate; any other value filters
            ' on the proposal's inward date. The default from date here is 1/1/2004 rather than
            ' 1900.
            If (piDateFlag = 1) Then
                lsSql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "PCCDate", " AND ", " BETWEEN "))
            Else
                lsSql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "PROP.INWARDDATE", " AND ", " BETWEEN "))
            End If
            ' A blank sort column becomes a single space, and the following trimmed-length check
            ' is then 0, so no ORDER BY is added; for example, "" becomes " ", then Len(Trim(" "))
            ' = 0.
            If Len(Trim(psSortOnColumn)) = 0 Then
                psSortOnColumn = " "
            End If
            If Len(Trim(psSortOnColumn)) > 0 Then
                If SortBy = SortOrd.ASCENDING Then
                    ' The column name passes through SqlSortColumn before it is placed in the
                    ' ORDER BY clause.
                    lsSql.Append(" order by " & SqlSortColumn(psSortOnColumn) & " ASC ")
                Else
                    lsSql.Append(" order by  " & SqlSortColumn(psSortOnColumn) & " DESC ")
                End If
            End If
            Return GetData(lsSql.ToString(), "", Nothing, "TCDataSource")
        Catch ex As Exception
            ' Errors are logged under the name getPlinthAndOccupancyDetails, not the method's own
            ' name.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "getPlinthAndOccupancyDetails", ex.Message())
        Finally
            lsSql = Nothing
        End Try
    End Function

    'Accepts a comma separated list of columns, each alone or inside one aggregate and with an optional alias, such as "SUM(A) as A"
    Private Shared Function SafeSelectList(ByVal psList As String) As String
        ' An item is optional whitespace, then either one call with a single identifier argument,
        ' such as SUM(A), or a bare identifier made of word characters, dots and brackets,
        ' followed by an optional "as" alias. "SUM(A) as A, [T].B" matches, while "SUM(A+B)" fails
        ' because "+" is outside the allowed characters.
        Const sItem As String = "\s*(?:\w+\s*\(\s*[\w.\[\]]+\s*\)|[\w.\[\]]+)(?:\s+as\s+[\w\[\]]+)?\s*"
        ' The anchors force the whole string to be a comma-separated run of such items; IgnoreCase
        ' allows "AS" or "As" for the alias keyword.
        If Not Regex.IsMatch(psList, "^" & sItem & "(?:," & sItem & ")*$", RegexOptions.IgnoreCase) Then
            Throw New ArgumentException("Invalid column list.")
        End If
        ' Valid input is returned unchanged, so the caller inserts exactly the text it passed in.
        Return psList
    End Function
End Class
