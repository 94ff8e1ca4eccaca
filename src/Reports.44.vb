Imports System.Data.SqlClient
Imports System.Data.OracleClient
Imports RALNETEC.Verification
Imports RALNETEC.DataAccess
Imports RALNETEC.Utility
Imports RALNETEC.BPAMS.DL
Imports RALNETEC.BPAMS.BL

Partial Public Class Reports

#Region "Sub GetDetailMouzaSummary"
    ''' <summary>
    ''' Returns one row per proposal, paired with the officer who received the proposal's message
    ''' most recently. The correlated Top 1 subquery, ordered by FlowID DESC, keeps only the latest
    ''' Message_Flow_Target row for each message. Distinct removes duplicate rows that the joins
    ''' produce. Proposals whose ProposalStatus is 0 or 50 are left out. The Case expression turns
    ''' statuses 1, 2 and 3 into text, and any other status gives a NULL Status. If the query
    ''' throws, the error is logged and the function returns Nothing.
    ''' </summary>
    Public Function GetDetailMouzaSummary(Optional ByVal pdtFromDate As DateTime = #1/1/2004#, Optional ByVal pdtToDate As DateTime = #1/1/1900#, Optional ByVal psWhereQuery As String = "") As DataSet

        Dim sSqlQuery As String
        Try
            sSqlQuery = " Select Distinct BP.ProposalID,Msg.MsgSubTypID,BP.DocID,msg.MsgCreateDt," & _
                       "BP.WardID, " & _
                       " BP.OwnerFName,BP.ArchitectTypeName,P.Name as OfficerName,Dsg.DesignationName,Dsg.DesignationID," & _
                       "BP.TempNO, BP.BCPNO, BP.InwardDate, BP.CaseTrack, BP.ApprovalDate, BPA1.SubDivisionLayoutDate, ProposalStatus," & _
                       "Case ProposalStatus when 1 then 'In Process' when 2 then 'Rejected' when 3 then 'Approved' end as Status," & _
                       " P.PostID, RL.LocationName, CaseSubType,BPS.DwgSubStatus as DwgSubStatus , " & _
                       "isnull(BPS.DwgRemark,'') as DwgRemark,BPS.DocReceiveDate as DocReceiveDate , " & _
                       "DBO.getPropertyAddress(BP.ProposalID) as Address, " & _
                       "DBO.getCaseType(BP.ProposalID) as CaseType " & _
                       "From BPPMC_TemplateProposals BP " & _
                       " Inner Join Message Msg on msg.MSGID=BP.DOCID" & _
                       " Inner Join Message_Flow_Target MFT on MSG.MSGID=MFT.MSGID " & _
                       " Inner Join Person P on P.PersonID=MFT.TargetID" & _
                       " Inner Join Designation Dsg On Dsg.DesignationID=P.DesignID" & _
                       " Inner Join BP_Proposal_AnnexureA1 BPA1 On BPA1.ProposalID=BP.ProposalID " & _
                       " Inner Join BP_Proposal_Status BPS On BPA1.ProposalID=BPS.ProposalID " & _
                       " Inner join Record$Location RL On RL.LocationID=BP.AreaCode " & _
                       " Where MFT.FLOWID IN (select Top 1 (FlowID) From Message_Flow_Target MT Where " & _
                       "MT.MSGID=msg.MSGID Order By FlowID DESC) " & _
                       " And BP.ProposalStatus Not in (0,50) "


            ' psWhereQuery is added word for word after " And ". It must be a complete SQL
            ' predicate written with this query's aliases (BP, Msg, MFT, P, Dsg, BPA1, BPS, RL).
            ' An empty or blank value adds no condition.
            If Trim(psWhereQuery) <> "" Then
                sSqlQuery = sSqlQuery & " And " & psWhereQuery
            End If
            ' The date range is applied to the status row's DocReceiveDate and is added after the
            ' caller's predicate, so both conditions end up in the WHERE clause ahead of the ORDER
            ' BY.
            sSqlQuery = sSqlQuery & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "BPS.DocReceiveDate", " AND ", " BETWEEN ")

            sSqlQuery = sSqlQuery & " Order By BP.ProposalID "

            ' The finished SQL text runs against the "TCDataSource" connection with no parameters.
            Return clsDataAccessFunctions.GetData(sSqlQuery.ToString(), "", Nothing, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "Reports", "GetDetailMouzaSummary", ex.Message)
        Finally
            ' The Return value has already been worked out when this Finally block runs, so
            ' clearing the string does not change the result.
            sSqlQuery = Nothing
        End Try
    End Function
#End Region
#Region "Sub GetDetailOfficerSummary"
    ''' <summary>
    ''' Same columns and joins as GetDetailMouzaSummary, but the subquery takes the two most recent
    ''' flow targets of each message. Msg.CurrentDesignationID=P.DesignID then keeps only the target
    ''' whose designation matches the message's current designation. Because of this, a proposal
    ''' drops out when neither of its last two recipients holds that designation.
    ''' </summary>
    Public Function GetDetailOfficerSummary(Optional ByVal pdtFromDate As DateTime = #1/1/2004#, Optional ByVal pdtToDate As DateTime = #1/1/1900#, Optional ByVal psWhereQuery As String = "") As DataSet

        Dim sSqlQuery As String
        Try
            sSqlQuery = " Select Distinct BP.ProposalID,Msg.MsgSubTypID,BP.DocID,msg.MsgCreateDt," & _
                       "BP.WardID, " & _
                       " BP.OwnerFName,BP.ArchitectTypeName,P.Name as OfficerName,Dsg.DesignationName,Dsg.DesignationID," & _
                       "BP.TempNO, BP.BCPNO, BP.InwardDate, BP.CaseTrack, BP.ApprovalDate, BPA1.SubDivisionLayoutDate, ProposalStatus," & _
                       "Case ProposalStatus when 1 then 'In Process' when 2 then 'Rejected' when 3 then 'Approved' end as Status," & _
                       " P.PostID, RL.LocationName, CaseSubType,BPS.DwgSubStatus as DwgSubStatus , " & _
                       "isnull(BPS.DwgRemark,'') as DwgRemark,BPS.DocReceiveDate as DocReceiveDate , " & _
                       "DBO.getPropertyAddress(BP.ProposalID) as Address, " & _
                       "DBO.getCaseType(BP.ProposalID) as CaseType " & _
                       "From BPPMC_TemplateProposals BP " & _
                       " Inner Join Message Msg on msg.MSGID=BP.DOCID" & _
                       " Inner Join Message_Flow_Target MFT on MSG.MSGID=MFT.MSGID " & _
                       " Inner Join Person P on P.PersonID=MFT.TargetID" & _
                       " Inner Join Designation Dsg On Dsg.DesignationID=P.DesignID" & _
                       " Inner Join BP_Proposal_AnnexureA1 BPA1 On BPA1.ProposalID=BP.ProposalID " & _
                       " Inner Join BP_Proposal_Status BPS On BPA1.ProposalID=BPS.ProposalID " & _
                       " Inner join Record$Location RL On RL.LocationID=BP.AreaCode " & _
                       " Where MFT.FLOWID IN (select Top 2 (FlowID) From Message_Flow_Target MT Where " & _
                       "MT.MSGID=msg.MSGID Order By FlowID DESC) " & _
                       " And BP.ProposalStatus Not in (0,50) And Msg.CurrentDesignationID=P.DesignID "

            ' As in GetDetailMouzaSummary, the predicate is added as it stands and must use this
            ' query's table aliases.
            If Trim(psWhereQuery) <> "" Then
                sSqlQuery = sSqlQuery & " And " & psWhereQuery
            End If
            sSqlQuery = sSqlQuery & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "BPS.DocReceiveDate", " AND ", " BETWEEN ")

            sSqlQuery = sSqlQuery & " Order By BP.ProposalID "

            Return clsDataAccessFunctions.GetData(sSqlQuery.ToString(), "", Nothing, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "Reports", "GetDetailMouzaSummary", ex.Message)
        Finally
            sSqlQuery = Nothing
        End Try
    End Function
#End Region
#Region "Sub GetDailyCollectionReportAMC"
    ''' <summary>
    ''' Returns collection rows from vw_DailyCollection. A payment-status filter and a payment-date
    ''' filter are optional, and the sort column and direction come from the caller. On error it
    ''' logs and returns Nothing.
    ''' </summary>
    Public Function GetDailyCollectionReportAMC(Optional ByVal pdtPaymentFromDate As DateTime = #1/1/1900#, Optional ByVal pdtPaymentToDate As DateTime = #1/1/1900#, Optional ByVal iPaymentStatus As Reports.ChallanPaymentStatus = Reports.ChallanPaymentStatus.ALL, Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As Reports.SortOrd = Reports.SortOrd.ASCENDING) As DataSet
        Dim sSqlQuery As String
        Try

            ' Where 1 = 1 lets each optional clause below start with And. The sum test drops rows
            ' whose head amounts A to K add up to zero or less. Under SQL rules, a NULL in any of
            ' those columns makes the sum NULL, so that row is dropped too.
            sSqlQuery = "Select BCPNO,Challandate,ChallanNo ,TotalChallanAmount, InwardDate, ChallanStatus, PaymentDate,ReceiptNo , OwnerName,ChallanType, A,B,C,D,E,F,G,H,I,J, K" & _
                        " From vw_DailyCollection Where 1 = 1 And (A + B + C + D + E + F + G + H + I + J + K) > 0 "

            ' ALL means no status condition. Any other enum value is written into the SQL as its
            ' integer value, for example " And ChallanStatus=2" for a member whose value is 2.
            If iPaymentStatus <> Reports.ChallanPaymentStatus.ALL Then

                sSqlQuery = sSqlQuery + " And ChallanStatus=" & CInt(iPaymentStatus)

            End If

            If Len(Trim(pdtPaymentFromDate)) = 0 Then pdtPaymentFromDate = #1/1/1900#
            If Len(Trim(pdtPaymentToDate)) = 0 Then pdtPaymentToDate = Now()

            ' A to-date left at the 1900 default is replaced with the current time. For example, a
            ' from-date of 1 Apr 2015 with no to-date gives a range from 1 Apr 2015 up to now.
            If pdtPaymentToDate = #1/1/1900# Then pdtPaymentToDate = Now()
            ' The date condition is added only when the from-date's year is after 1900. With the
            ' default from-date, no payment-date filter is applied, whatever the to-date is.
            If pdtPaymentFromDate.Year > 1900 And pdtPaymentFromDate.Year > 1900 Then
                sSqlQuery = sSqlQuery + clsEnums.GetDateRangeFilteration(pdtPaymentFromDate, pdtPaymentToDate, "PaymentDate", " AND ", " BETWEEN ")
            End If

            ' A blank sort column becomes a single space. The check below trims it again, so a
            ' blank sort column still leads to no Order By clause.
            If Len(Trim(psSortOnColumn)) = 0 Then
                psSortOnColumn = " "
            End If
            If Len(Trim(psSortOnColumn)) > 0 Then
                If SortBy = Reports.SortOrd.ASCENDING Then
                    ' The column name goes through SqlSortColumn before it is placed in the ORDER
                    ' BY. The direction word is chosen only from the SortBy enum.
                    sSqlQuery = sSqlQuery + " Order by " & SqlSortColumn(psSortOnColumn) & " ASC "
                Else
                    sSqlQuery = sSqlQuery + " Order by  " & SqlSortColumn(psSortOnColumn) & " DESC "
                End If

            End If

            Return clsDataAccessFunctions.GetData(sSqlQuery.ToString(), "", Nothing, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "Reports", "GetDailyCollectionReportAMC", ex.Message)
        Finally
            sSqlQuery = Nothing
        End Try
    End Function


#End Region
#Region "GetOfficerPendencySummary"
    ''' <summary>
    ''' Adds up the inward, in-process, rejected and approved counts from vw_OfficerPendency, giving
    ''' one row per officer, post and designation, sorted by DesignationId. Returns Nothing after
    ''' logging if the query fails.
    ''' </summary>
    Public Function GetOfficerPendencySummary(Optional ByVal pdtFromDate As DateTime = #1/1/2004#, Optional ByVal pdtToDate As DateTime = #1/1/1900#, Optional ByVal psDesignationId As String = "") As DataSet
        Dim sSqlQuery As String
        Try
            sSqlQuery = " Select OfficerName,PostId, DesignationId, DesignationName, Sum(TotalInward) as TotalInward, " & _
                        "SUM(InProcess) as InProcess, SUM(Rejected) as Rejected, SUM(Approved) as Approved " & _
                        "From vw_OfficerPendency  Where 1=1  "

            ' The date range uses the view's DocReceiveDate and is added before the optional
            ' predicate. Both must come before the Group by clause added below.
            sSqlQuery = sSqlQuery & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "DocReceiveDate", " AND ", " BETWEEN ")
            ' psDesignationId is added after " And " as a complete predicate, not compared with a
            ' column. The caller must pass a condition such as a DesignationId comparison.
            If Trim(psDesignationId) <> "" Then
                sSqlQuery = sSqlQuery & " And " & psDesignationId
            End If
            ' Every column in the select that is not an aggregate appears here, which the SUM
            ' aggregates need. This produces one row per OfficerName, PostId, DesignationId and
            ' DesignationName combination.
            sSqlQuery = sSqlQuery & " Group by  DesignationId,DesignationName,OfficerName, PostId "

            sSqlQuery = sSqlQuery & " Order By DesignationId "
            Return clsDataAccessFunctions.GetData(sSqlQuery.ToString(), "", Nothing, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "Reports", "GetOfficerPendencySummary", ex.Message)
        Finally
            sSqlQuery = Nothing
        End Try
    End Function
#End Region
#Region "GetChallanSummary"
    ''' <summary>
    ''' Returns one row of reconciliation totals from vw_ReconcilReport, limited to a date range on
    ''' the date column the caller picks.
    ''' </summary>
    Public Function GetChallanSummary(Optional ByVal pdtFromDate As DateTime = #1/1/2004#, Optional ByVal pdtToDate As DateTime = #1/1/1900#, Optional ByVal penChallanDateType As Reports.ChallanDateType = Reports.ChallanDateType.ChallanDate) As DataSet
        Dim sSqlQuery As String
        Try
            sSqlQuery = "Select SUM(TotalInward) as TotalInward, SUM(NotPaid) as NotPaid, " & _
                        "SUM(TotalPaid) as TotalPaid,SUM(TotalReconcile) as TotalReconcile, " & _
                        "SUM(TotalPaidNotReconcile) as TotalPaidNotReconcile " & _
                        "From vw_ReconcilReport Where 1=1  "

            ' ChallanDate and PaymentDate choose the column to filter on. Any other
            ' ChallanDateType value falls back to ChallanDate, as the Else branch shows.
            If penChallanDateType = Reports.ChallanDateType.ChallanDate Then
                sSqlQuery = sSqlQuery & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ")
            ElseIf penChallanDateType = Reports.ChallanDateType.PaymentDate Then
                sSqlQuery = sSqlQuery & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "PaymentDate", " AND ", " BETWEEN ")
            Else
                sSqlQuery = sSqlQuery & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ")
            End If

            Return clsDataAccessFunctions.GetData(sSqlQuery.ToString(), "", Nothing, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "Reports", "GetChallanSummary", ex.Message)
        Finally
            sSqlQuery = Nothing
        End Try
    End Function
#End Region
#Region "GetDetailChallanSummary"
    ''' <summary>
    ''' Lists individual challans with their proposal's BCPNO and inward date, plus payment and
    ''' reconcile dates, ordered by challan date. The left joins keep challans that have no proposal
    ''' or no receipt. For those, ISNULL puts the 1900-01-01 12:00 value in place of a missing
    ''' PaymentDate or ReconcileDate.
    ''' </summary>
    Public Function GetDetailChallanSummary(Optional ByVal pdtFromDate As DateTime = #1/1/2004#, Optional ByVal pdtToDate As DateTime = #1/1/1900#, Optional ByVal penChallanDateType As Reports.ChallanDateType = Reports.ChallanDateType.ChallanDate, Optional ByVal psPaymentStatus As String = "") As DataSet
        Dim sSqlQuery As String
        Try
            ' The WHERE clause drops ChallanId -1, challans dated 1900-01-01 at midnight or noon,
            ' and rows with ChallanStatus 0, before any optional filters are added.
            sSqlQuery = "Select Distinct PC.ChallanId, PC.ChallanNo, " & _
                        "PC.Challandate, PC.PaymentStatus,PC.TotalAmountByAuthority, " & _
                        "PC.TotalAmountBySystem, Isnull(CR.PaymentDate,'1900-01-01 12:00:00.000') as PaymentDate , " & _
                        "PC.ChallanType, BP.BCPNO, BP.InwardDate, BP.ProposalId, " & _
                        "Isnull(CR.ReconcileDate,'1900-01-01 12:00:00.000') as ReconcileDate " & _
                        "From B_ProposalChallans PC " & _
                        "Left Outer Join BPPMC_TemplateProposals BP On BP.ProposalID=PC.ProposalID " & _
                        "Left Outer Join B_ProposalChallanReceipt CR On CR.ChallanId=PC.ChallanId " & _
                        "WHERE  (PC.ChallanId <> - 1) And Challandate Not IN ('1900-01-01 00:00:00.000', " & _
                        "'1900-01-01 12:00:00.000') And PC.ChallanStatus <>0 "
            ' psPaymentStatus is placed inside IN (...) as it stands, so it must be a
            ' comma-separated list. For example, "1,3" gives " And PC.PaymentStatus IN (1,3)".
            If Trim(psPaymentStatus) <> "" Then
                sSqlQuery = sSqlQuery & " And PC.PaymentStatus IN (" & psPaymentStatus & ")"
            End If

            ' The date column is chosen in the same way as in GetChallanSummary, with ChallanDate
            ' as the fallback for any value other than PaymentDate.
            If penChallanDateType = Reports.ChallanDateType.ChallanDate Then
                sSqlQuery = sSqlQuery & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ")
            ElseIf penChallanDateType = Reports.ChallanDateType.PaymentDate Then
                sSqlQuery = sSqlQuery & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "PaymentDate", " AND ", " BETWEEN ")
            Else
                sSqlQuery = sSqlQuery & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ")
            End If

            sSqlQuery = sSqlQuery & " Order By PC.Challandate ASC"

            Return clsDataAccessFunctions.GetData(sSqlQuery.ToString(), "", Nothing, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "Reports", "GetDetailChallanSummary", ex.Message)
        Finally
            sSqlQuery = Nothing
        End Try
    End Function
#End Region
#Region "GetAllProposalSanctionDetails"
    ''' <summary>
    ''' Calls the stored procedure USP_GetAllSacntionDetails with optional from and to dates passed
    ''' as strings. Which branch runs depends on the data source type reported by
    ''' clsDataAccessFunctions, compared in upper case.
    ''' </summary>
    Public Function GetAllProposalSanctionDetails(ByVal fromDt As String, ByVal ToDt As String) As DataSet
        Dim DsDetails As DataSet
        Dim dsSanctions As DataSet = New DataSet
        Dim objDb As clsDataAccessFunctions
        Dim sqlParams() As SqlParameter
        Dim sSqlQuery As String
        Dim objDB1 As clsDataAccessFunctions

        Select Case UCase(clsDataAccessFunctions.GetDataSourceType())
            Case "SQL"
                objDb = New clsDataAccessFunctions
                ' ReDim sqlParams(1) makes an array of two elements, indexes 0 and 1, one for each
                ' date parameter.
                ReDim sqlParams(1)
                ' An empty date string is sent as DBNull.Value, so the procedure receives SQL NULL
                ' rather than an empty string. IIf evaluates both branches, so both SqlParameter
                ' objects are built either way, and only the chosen one is kept.
                sqlParams(0) = IIf(fromDt = "", New SqlParameter("@frmDt", DBNull.Value), New SqlParameter("@frmDt", fromDt))
                sqlParams(1) = IIf(ToDt = "", New SqlParameter("@ToDt", DBNull.Value), New SqlParameter("@ToDt", ToDt))
                Try
                    ' An exception here is logged and not rethrown, so DsDetails stays Nothing.
                    DsDetails = objDb.GetProcedureResult("USP_GetAllSacntionDetails", sqlParams, "TCDataSource")
                Catch ex As Exception
                    clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "Reports", "GetAllProposalSanctionDetails", ex.Message)
                End Try
            Case "ORACLE"

                Try
                    objDB1 = New clsDataAccessFunctions
                Catch ex As Exception
                    clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "Reports", "GetAllProposalSanctionDetails", ex.Message)
                End Try

        End Select
        ' DsDetails is set only when the SQL branch succeeds. In every other case, including any
        ' data source type other than SQL, the function returns Nothing.
        Return DsDetails
    End Function
#End Region
#Region "GetAllFirmDetails"
    ''' <summary>
    ''' Returns firm records from B_FirmDetails, filtered by CreatedOn and an optional caller
    ''' predicate, ordered by FirmId. Returns Nothing after logging on error.
    ''' </summary>
    Public Function GetAllFirmDetails(Optional ByVal pdtFromDate As DateTime = #1/1/2004#, Optional ByVal pdtToDate As DateTime = #1/1/1900#, Optional ByVal psWhereQuery As String = "") As DataSet

        Dim sSqlQuery As String
        Try
            sSqlQuery = "Select FirmId, FirmName, FirmType, Address, PinCode, MobileNo, EmailId, " & _
                        "PANCardNo, RegistrationNo, LicenseNo, TrustNo, TempNo, CertificateNo, " & _
                        "NoOfMember, AccountNo, BankName, BranchName, FirmStatus, CreatedOn, " & _
                        "ModifiedOn, AAdhaarCardNo,ValidUpTo, Qualification,  " & _
                        "TotalExperience, CertificateDate, ContactNo  " & _
                        "From B_FirmDetails Where 1=1 "

            ' The predicate is added as it stands and can refer to any B_FirmDetails column.
            If Trim(psWhereQuery) <> "" Then
                sSqlQuery = sSqlQuery & " And " & psWhereQuery
            End If
            sSqlQuery = sSqlQuery & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "CreatedOn", " AND ", " BETWEEN ")

            sSqlQuery = sSqlQuery & " Order By FirmId "

            Return clsDataAccessFunctions.GetData(sSqlQuery.ToString(), "", Nothing, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "Reports", "GetAllFirmDetails", ex.Message)
        Finally
            sSqlQuery = Nothing
        End Try
    End Function
#End Region

#Region "GetBudgetCollection"
    ''' <summary>
    ''' Returns a single row of totals for head columns A to Q from vw_DailyCollection, with the
    ''' same payment-date rules as GetDailyCollectionReportAMC. Unlike that method, it does not drop
    ''' rows whose amounts add up to zero.
    ''' </summary>
    Public Function GetBudgetCollectionReport(Optional ByVal pdtPaymentFromDate As DateTime = #1/1/1900#, Optional ByVal pdtPaymentToDate As DateTime = #1/1/1900#) As DataSet
        Dim sSqlQuery As String
        Try

            ' ISNULL around each SUM makes an empty result set give 0 rather than NULL for every
            ' head. This means a date range with no payments still returns one row of zeros.
            sSqlQuery = "Select ISnull(Sum(A),0) as A, Isnull(Sum(B),0) As B ,Isnull(Sum(C),0) as C, " & _
                        "Isnull(Sum(D),0) As D, Isnull(Sum(E),0) as E, Isnull(Sum(F),0) as F, " & _
                        "Isnull(Sum(G),0) as G, Isnull(Sum(H),0) as H, Isnull(Sum(I),0) as I, " & _
                        "Isnull(Sum(J),0) as J, Isnull(SUM(K),0) as K, Isnull(SUM(L),0) as L, " & _
                        "Isnull(SUM(M),0) as M , Isnull(SUM(N),0) as N, Isnull(SUM(O),0) as O , " & _
                        "Isnull(SUM(P),0) as P, Isnull(Sum(Q),0) as Q " & _
                        "From vw_DailyCollection Where 1 = 1 "

            If Len(Trim(pdtPaymentFromDate)) = 0 Then pdtPaymentFromDate = #1/1/1900#
            If Len(Trim(pdtPaymentToDate)) = 0 Then pdtPaymentToDate = Now()

            ' As in GetDailyCollectionReportAMC, a default to-date becomes now, and the filter
            ' below is added only when the from-date's year is after 1900.
            If pdtPaymentToDate = #1/1/1900# Then pdtPaymentToDate = Now()
            If pdtPaymentFromDate.Year > 1900 And pdtPaymentFromDate.Year > 1900 Then
                sSqlQuery = sSqlQuery + clsEnums.GetDateRangeFilteration(pdtPaymentFromDate, pdtPaymentToDate, "PaymentDate", " AND ", " BETWEEN ")
            End If

            Return clsDataAccessFunctions.GetData(sSqlQuery.ToString(), "", Nothing, "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today(), "RALNETEC.BPAMS.FormTemplates", "Reports", "GetBudgetCollectionReport", ex.Message)
        Finally
            sSqlQuery = Nothing
        End Try
    End Function
#End Region
End Class
