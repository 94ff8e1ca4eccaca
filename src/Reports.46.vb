Imports RALNETEC.DataAccess
Imports System.Data.OleDb
Imports System.Data.SqlClient


Partial Public Class Reports

#Region "Updated"

    ' Get Proposal duration

    Public Function GetProposalDuration(Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal penDateTypeFilterOn As Reports.DateType = Reports.DateType.DocReceivedDate, Optional ByVal psArchitectId As String = "", Optional ByVal psCaseType As String = "", Optional ByVal psZoneId As String = "", Optional ByVal psWardId As String = "", Optional ByVal psProposalStatus As String = "", Optional ByVal psDwgSubStatus As String = "", Optional ByVal miMsgSubTypId As Integer = 0) As DataSet
        ' lsSQL is declared outside the Try so that the Finally block can still reach it after a
        ' Return or an exception.
        Dim lsSQL As String

        Try
            Dim lsCaseType As String
            If Trim(psCaseType) <> "" Then
                If InStr(1, psCaseType, ",") > 0 Then
                    lsCaseType = GetComma(psCaseType)
                Else
                    lsCaseType = psCaseType

                End If
            End If

            ' Each In*Days column is a duration bucket taken from vw_ProposalDuration and summed
            ' per zone. The "Where 1=1" lets every optional filter below be appended as " And ..."
            ' without checking whether it is the first condition.
            lsSQL = "Select ZoneId, ZoneName, SUM(TotalInward) as TotalInward, SUM(In7Days) as In7Days, SUM(In15Days) as In15Days,SUM(In21Days) as In21Days,SUM(In30Days) as In30Days, SUM(In60Days) as In60Days, SUM(In61Days) as In61Days From vw_ProposalDuration V Where 1=1 "

            ' Only one date column is filtered. A DocReceivedDate report uses DocReceiveDate when
            ' miMsgSubTypId is 0 and InwardDate for any other value. An ApprovalDate report uses
            ' ApprovalDate. Any other DateType value adds no date condition at all.
            If penDateTypeFilterOn = Reports.DateType.DocReceivedDate Then

                ' Check Date Type Filteration
                If miMsgSubTypId = 0 Then
                    lsSQL &= clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "DocReceiveDate", " AND ", " BETWEEN ")
                Else
                    lsSQL &= clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN ")
                End If

            ElseIf penDateTypeFilterOn = Reports.DateType.ApprovalDate Then
                lsSQL &= clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovalDate", " AND ", " BETWEEN ")
            End If

            ' The ID lists are spliced in as they are, so callers must pass a ready-made SQL list
            ' such as "3,7,12". An empty or blank string skips the filter rather than matching
            ' nothing.
            If Trim(psArchitectId) <> "" Then
                lsSQL &= " And ArchitectId IN (" & psArchitectId & ")"
            End If


            If Trim(psZoneId) <> "" Then
                lsSQL &= " And ZoneId IN (" & psZoneId & ")"
            End If


            If Trim(psWardId) <> "" Then
                lsSQL &= " And AreaCode IN (" & psWardId & ")"
            End If

            If Trim(psProposalStatus) <> "" Then
                lsSQL &= " And ProposalStatus IN (" & psProposalStatus & ")"
            End If

            If Trim(psDwgSubStatus) <> "" Then
                lsSQL &= " And DwgSubStatus IN (" & psDwgSubStatus & ")"
            End If

            ' A list containing a comma is passed through GetComma and becomes an IN clause. A
            ' single value is compared with "=" and no quotes, so it must be a bare number, e.g.
            ' "4" gives " And CaseType =4".
            If Trim(psCaseType) <> "" Then
                If InStr(1, psCaseType, ",") > 0 Then
                    psCaseType = GetComma(psCaseType)
                    lsSQL &= " And CaseType IN (" & psCaseType & ")"
                Else
                    lsSQL &= " And CaseType =" & psCaseType
                End If
            End If

            ' Every non-aggregated selected column (ZoneId, ZoneName) must appear here for the
            ' GROUP BY to be valid. The ORDER BY has to stay the last clause, so new filters
            ' belong above this line.
            lsSQL &= " Group By ZoneId, ZoneName  Order By ZoneName "

            ' When the query or the logging path throws, execution leaves through the Catch with
            ' no Return, so the function returns Nothing. Callers must check for that before using
            ' the DataSet.
            Return clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource")


        Catch myErr As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetProposalDuration", myErr.Message)

        Finally
            ' Finally runs after the Return expression has already been evaluated, so clearing
            ' lsSQL here does not affect the DataSet handed back.
            lsSQL = Nothing
        End Try
    End Function

    Public Function GetArchitectProposalDetails(Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psZoneId As String = "", Optional ByVal psWardId As String = "", Optional ByVal psProposalStatus As String = "", Optional ByVal penDateTypeFilterOn As Reports.DateType = Reports.DateType.DocReceivedDate, Optional ByVal psCaseType As String = "", Optional ByVal miMsgSubTypId As Integer = 0, Optional ByVal psDwgSubStatus As String = "", Optional ByVal psArchitectId As String = "", Optional ByVal miDurationFrom As Integer = -1, Optional ByVal miDurationTo As Integer = -1) As DataSet
        Dim lsSQL As String

        Try
            ' The three Record$Location joins climb from the proposal's area (RL) to its parent
            ' (RL1) to the grandparent (RL2), which is reported as the zone. The
            ' Message_Flow_Target subquery keeps only the row with the highest FlowID per message,
            ' so each proposal appears once with its latest target person. Person and Designation
            ' are outer-joined, so a proposal still appears when that target has no matching
            ' person. YEAR(DocReceiveDate)>1900 drops rows that still carry the 1900 placeholder
            ' date.
            lsSQL = "Select PROP.ProposalID, PROP.BCPNO, Replace(P.Name,'$',' ') as OfficerName , Dsg.DesignationName, RL.LocationName as Area, RL2.LocationName as ZoneName, DocReceiveDate,PROP.ApprovalDate, MSG.MsgCreateDt, PROP.OwnerFName, ArchitectTypeName, RL2.LocationID as ZoneId, PROP.AreaCode, DBO.getCaseType(PROP.ProposalID) as CaseType, DBO.GetProposalStatus(PROP.ProposalID) as ProposalStatus, PROP.ProposalStatus as Status, PS.DwgSubStatus, DBO.GetProposalType(PROP.ProposalID) as ProposalType, DBO.getPropertyAddress(PROP.ProposalID) as Address, PROP.PlotArea, Msg.StartDate, DBO.getBuildingFSI(PROP.ProposalId) as FSI, PROP.ReservationID as ResubCount, DBO.GetDCRCellOfficerName(PROP.ProposalID) as DCRCellOfficerName, PROP.CaseType as CaseTypeId, Dsg.DesignationID " & _
            "FROM dbo.BPPMC_TemplateProposals PROP " & _
            "Inner Join Record$Location RL On RL.LocationID=PROP.AreaCode " & _
            "Inner Join Record$Location RL1 On RL1.LocationID=RL.ParentLocationID " & _
            "Inner Join Record$Location RL2 On RL2.LocationID=RL1.ParentLocationID " & _
            "Inner Join BP_Proposal_Status PS On PROP.ProposalID=PS.ProposalID " & _
            "Inner Join Message Msg On PROP.DocID=Msg.MsgID " & _
            "Inner Join Message_Flow_Target MFT on MSG.MSGID=MFT.MSGID Left Outer join Person P On P.PersonId=MFT.TargetId " & _
            "Left Outer Join Designation Dsg On Dsg.DesignationID=P.DesignID " & _
            "Where MFT.FLOWID IN ( select Top 1 (FlowID) From Message_Flow_Target MT Where MT.MSGID=msg.MSGID Order By FlowID DESC) " & _
            "And (PROP.ProposalID <> - 1) And MSg.MsgSubTypId=0 And YEAR(DocReceiveDate)>1900 "

            ' These filters are plain string splices of caller-supplied lists, just as in
            ' GetProposalDuration. Here the zone filter targets RL2.LocationID because the zone
            ' comes from the join chain rather than a view column.
            If Trim(psArchitectId) <> "" Then
                lsSQL &= " And ArchitectId IN (" & psArchitectId & ")"
            End If


            If Trim(psZoneId) <> "" Then
                lsSQL &= " And RL2.LocationID IN (" & psZoneId & ")"
            End If


            If Trim(psWardId) <> "" Then
                lsSQL &= " And AreaCode IN (" & psWardId & ")"
            End If

            If Trim(psProposalStatus) <> "" Then
                lsSQL &= " And ProposalStatus IN (" & psProposalStatus & ")"
            End If

            If Trim(psDwgSubStatus) <> "" Then
                lsSQL &= " And PS.DwgSubStatus IN (" & psDwgSubStatus & ")"
            End If

            ' A value of -1 means no bound, so either limit may be used alone. Both together give
            ' an inclusive range; for example, 10 and 30 keep proposals whose CountTotalDays
            ' result is from 10 to 30.
            If miDurationFrom <> -1 Then
                lsSQL &= " And DBO.CountTotalDays(PS.ProposalID,PS.DocReceiveDate,ProposalStatus,PS.DwgSubStatus,ApprovalDate) >= " & miDurationFrom
            End If

            If miDurationTo <> -1 Then
                lsSQL &= " And DBO.CountTotalDays(PS.ProposalID,PS.DocReceiveDate,ProposalStatus,PS.DwgSubStatus,ApprovalDate) <= " & miDurationTo
            End If

            ' The case-type branch mirrors GetProposalDuration: a comma list becomes IN after
            ' GetComma, and a single value is compared numerically with "=".
            If Trim(psCaseType) <> "" Then
                If InStr(1, psCaseType, ",") > 0 Then
                    psCaseType = GetComma(psCaseType)
                    lsSQL &= " And CaseType IN (" & psCaseType & ")"
                Else
                    lsSQL &= " And CaseType =" & psCaseType
                End If
            End If

            ' The date condition is appended after the other filters. That order is harmless
            ' because every condition is joined with AND, as long as it still comes before the
            ' ORDER BY at the end.
            If penDateTypeFilterOn = Reports.DateType.DocReceivedDate Then

                ' Check Date Type Filteration
                If miMsgSubTypId = 0 Then
                    lsSQL &= clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "DocReceiveDate", " AND ", " BETWEEN ")
                Else
                    ' The InwardDate column is qualified with PROP here because this query joins
                    ' several tables, unlike the single-view query above.
                    lsSQL &= clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "PROP.InwardDate", " AND ", " BETWEEN ")
                End If

            ElseIf penDateTypeFilterOn = Reports.DateType.ApprovalDate Then
                lsSQL &= clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovalDate", " AND ", " BETWEEN ")
            End If

            ' Ordering by ZoneName then Area groups the detail rows the same way the zone summary
            ' in GetProposalDuration is ordered.
            lsSQL &= " Order By ZoneName, Area "

            Return clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource")
        Catch myErr As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetAreawiseDetails", myErr.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function

    Public Function GetPremiumCharges(Optional ByVal pdtPaymentFromDate As Date = #1/1/1900#, Optional ByVal pdtPaymentToDate As Date = #1/1/1900#, Optional ByVal msQueryString As String = "", Optional ByVal msTotalIdSum As String = "", Optional ByVal iPaymentStatus As ChallanPaymentStatus = ChallanPaymentStatus.ALL, Optional ByVal psZoneId As String = "", Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING, Optional ByVal msQryWhere As String = "") As DataSet
        Dim psSQL As String
        Dim lsHaving As String

        Try
            If Trim(msTotalIdSum) <> "" Then
                ' Turns a comma list of column names into an arithmetic sum, e.g. "Col1,Col2"
                ' becomes "Col1+Col2". This lets the later filter keep only rows where those
                ' columns together are positive.
                msTotalIdSum = Replace(msTotalIdSum, ",", "+")
            End If


            psSQL = "Select ProposalId, BCPNO,Challandate,ChallanNo ,InwardDate, PaymentDate,ReceiptNo ,ChallanType,DBO.getFSI(ProposalId) as FSI, ArchitectTypeName as ArchitectName, OwnerFName as OwnerName, ApplicantName, DBO.getCaseType(ProposalID) as CaseType, "

            ' msQueryString supplies extra select columns. TrimEnd strips every trailing comma and
            ' space, so when msQueryString is empty the dangling ", " after CaseType is removed.
            ' Given "[A], [B], " the select list ends at "[B]".
            psSQL = (psSQL & msQueryString).TrimEnd(", ".ToCharArray)
            psSQL &= " From vw_PivotPremiumRevenueReport " & _
                     "Where 1 = 1"

            If Trim(msTotalIdSum) <> "" Then
                ' Produces for example " And (Col1+Col2) > 0 ", which excludes challans where the
                ' chosen premium columns total zero or less.
                psSQL &= " And (" & msTotalIdSum & ") > 0 "
            End If

            ' ChallanPaymentStatus.ALL skips the filter. Any other member is appended as its
            ' underlying integer value.
            If iPaymentStatus <> ChallanPaymentStatus.ALL Then
                psSQL &= " And ChallanStatus=" & iPaymentStatus
            End If

            If Trim(psZoneId) <> "" Then
                ' Despite its name, psZoneId is matched against AreaCode, so the caller must pass
                ' area codes in SQL list form.
                psSQL &= " And AreaCode In (" & psZoneId & ")"

            End If

            ' msQryWhere is appended verbatim with no connector, so a caller's fragment must start
            ' with its own " And ..." to form valid SQL.
            If Trim(msQryWhere) <> "" Then
                psSQL &= msQryWhere
            End If

            If Len(Trim(pdtPaymentFromDate)) = 0 Then
                pdtPaymentFromDate = #1/1/1900#
            End If

            If Len(Trim(pdtPaymentToDate)) = 0 Then
                pdtPaymentToDate = Now
            End If


            ' The 1/1/1900 default for the end date means "up to now", so it is replaced with the
            ' current time before the range is built.
            If pdtPaymentToDate = #1/1/1900# Then
                pdtPaymentToDate = Now
            End If


            ' The payment-date filter is only added when the start date is later than 1900. With
            ' the default start of 1/1/1900 the report covers every payment date, and the end date
            ' is then unused.
            If pdtPaymentFromDate.Year > 1900 And pdtPaymentFromDate.Year > 1900 Then

                psSQL &= clsEnums.GetDateRangeFilteration(pdtPaymentFromDate, pdtPaymentToDate, "PaymentDate", " AND ", " BETWEEN ")
            End If

            ' Sorting by BCPNO then ChallanNo keeps all challans of one proposal together in
            ' challan-number order.
            psSQL &= " Order by BCPNO, ChallanNo ASC "

            Return clsDataAccessFunctions.GetData(psSQL.ToString, "", Nothing, "TCDataSource")

        Catch myErr As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetPremiumCharges", myErr.Message)
        Finally
            psSQL = Nothing
        End Try
    End Function

    Public Function GetMonthlyPendency(Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#) As DataSet
        Dim lsSQL As String

        Try
            ' Each Days* column is a pending-age bucket from vw_MonthlyPending, summed per month.
            ' Days61 is relabelled Above60 for the report.
            lsSQL = "Select MonthYear, Years, Months, SUM(TotalInward) as TotalInward, SUM(Days15) as Days15, SUM(Days21) as Days21, SUM(Days30) as Days30, SUM(Days45) as Days45,SUM(Days60) as Days60,  SUM(Days61) as Above60 " & _
                    "From vw_MonthlyPending  " & _
                    "Where 1=1  "

            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = #1/1/1900#
            End If

            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now
            End If


            ' As in GetPremiumCharges, a 1/1/1900 end date is widened to Now. Unlike there, the
            ' range filter is always applied, so the default call covers 1900 through the present.
            If pdtToDate = #1/1/1900# Then
                pdtToDate = Now
            End If
            ' Check Date Type Filteration
            lsSQL &= clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "DocReceiveDate", " AND ", " BETWEEN ")

            ' The report is sorted by Years then Months rather than by the MonthYear text, which
            ' keeps the months in calendar order.
            lsSQL &= " Group By MonthYear, Years, Months  Order By Years, Months "

            Return clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource")


        Catch myErr As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetMonthlyPendency", myErr.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function

    Public Function GetDetailsOfficerWisePendency(Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal miFromDays As Integer = -1, Optional ByVal miTodays As Integer = -1, Optional ByVal miTargetPostId As Integer = 0, Optional ByVal msCaseType As String = "") As DataSet
        Dim lsSQL As String

        Try
            ' BCPNO falls back to TEMPNO when empty, and then to AutoDCRRunKey when TEMPNO is also
            ' empty. OWNERNAME falls back to APPLICANTNAME when the joined owner name is ''. The
            ' four *Days columns call CountTotalWorkingDays with the same message and receive date
            ' but a different second argument. Person and Designation are inner-joined here, so
            ' messages whose latest target has no matching person are dropped. The fixed message
            ' type, proposal status and DwgSubStatus values restrict every run to one set of
            ' files.
            lsSQL = "SELECT  PROP.ProposalID, PROP.DOCID,CASE BCPNo WHEN '' THEN Case TEMPNO When '' Then AutoDCRRunKey Else TEMPNO End ELSE BCPNO END AS BCPNO, convert(varchar(50),INWARDDATE,103) as INWARDDATE,convert(varchar(50),DocReceiveDate,103) as DocReceiveDate,dbo.GetProposalType(PROP.ProposalId) as ProposalType,dbo.GetCaseType(PROP.ProposalId) as CaseType,DBO.GetProposalStatus(PROP.ProposalId) as ProposalStatus, REL.LOCATIONNAME,AREACODE,REL2.LOCATIONNAME as ZoneName,REL.LOCATIONSHORTNAME, " & _
                 "ARCHITECTTYPENAME,dbo.getPropertyAddress(PROP.ProposalID) as PropertyAddress,CASE (OWNERFNAME +' '+ OWNERMNAME +' '+ OWNERLNAME) WHEN '' THEN APPLICANTNAME ELSE (OWNERFNAME +' '+ OWNERMNAME +' '+ OWNERLNAME) END as OWNERNAME ,PLOTAREA,Replace(P.Name,'$',' ') as OfficerName," & _
                 "PROP.OwnerAddrress, Dsg.DesignationName,Dsg.DesignationId,PROP.ReservationID as ResubCount,DBO.GetDCRCellOfficerName(PROP.ProposalID) as DCRCellOfficerName, PROP.CaseType as CaseTypeId, DBO.CountTotalWorkingDays(Msg.MsgId,8, BPS.DocReceiveDate) as SWDays,DBO.CountTotalWorkingDays(Msg.MsgId,1, BPS.DocReceiveDate) as JEDays,DBO.CountTotalWorkingDays(Msg.MsgId,3, BPS.DocReceiveDate) as DEDays,DBO.CountTotalWorkingDays(Msg.MsgId,4, BPS.DocReceiveDate) as EEDays, DBO.GetCurrentDEName(PROP.AreaCode) as CurrentDEName From BPPMC_TEMPLATEPROPOSALS PROP Inner Join Message MSG ON PROP.DOCID = MSG.MSGID " & _
                 "Inner Join Record$location REL  On PROP.AREACODE = REL.LOCATIONID " & _
                 "Inner Join Record$location REL1 On REL1.LOCATIONID =REL.ParentLocationId " & _
                 "Inner Join Record$location REL2 On REL2.LOCATIONID =REL1.ParentLocationId " & _
                 "Inner Join Message_Flow_Target MFT on MSG.MSGID=MFT.MSGID " & _
                 "Inner Join Person P on P.PersonID=MFT.TargetID " & _
                 "Inner Join Designation Dsg On Dsg.DesignationID=P.DesignID  " & _
                 "Inner Join BP_Proposal_Status BPS On BPS.ProposalId=PROP.ProposalId " & _
                 "Where MFT.FLOWID IN ( select Top 1 (FlowID) From Message_Flow_Target MT Where MT.MSGID=msg.MSGID Order By FlowID DESC) " & _
                 "And Msg.MsgTypId =3 And Msg.MsgSubTypId =0  And PROP.ProposalStatus IN (1) And BPS.DwgSubStatus=5 "

            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = #1/1/1900#
            End If

            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now
            End If


            If pdtToDate = #1/1/1900# Then
                pdtToDate = Now
            End If
            ' Check Date Type Filteration
            lsSQL &= clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "DocReceiveDate", " AND ", " BETWEEN ")

            ' As with the duration limits above, -1 disables each bound, and the two together form
            ' an inclusive range on the GetPendingFiles result.
            If miFromDays <> -1 Then
                lsSQL &= " And DBO.GetPendingFiles(Msg.MsgId, BPS.DocReceiveDate)>=" & miFromDays
            End If

            If miTodays <> -1 Then
                lsSQL &= " And DBO.GetPendingFiles(Msg.MsgId, BPS.DocReceiveDate)<=" & miTodays
            End If

            ' A positive post ID selects that one post. Otherwise the comparison becomes "greater
            ' than" the passed value, so the default 0 yields "TargetPostId >0", which keeps any
            ' positive post.
            If miTargetPostId > 0 Then
                lsSQL &= " And MFT.TargetPostId=" & miTargetPostId
            Else
                lsSQL &= " And MFT.TargetPostId >" & miTargetPostId
            End If

            If Trim(msCaseType) <> "" Then
                ' msCaseType is spliced straight into an IN list with no GetComma step, so the
                ' caller must pass it in SQL list form already.
                lsSQL &= " And PROP.CaseType In (" & msCaseType & ")"
            End If

            lsSQL &= " Order By REL2.LOCATIONNAME, DocReceiveDate "


            Return clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource")


        Catch myErr As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetDetailsOfficerWisePendency", myErr.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function

    Public Function GetOfficerPendency(Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal PsZoneId As String = "") As DataSet
        Dim lsSQL As String

        Try
            ' The same three-level Record$Location climb used in GetArchitectProposalDetails maps
            ' each row's AreaCode up to its zone (RL2). Counts from vw_OfficerWisePendency are
            ' then summed per zone and officer post.
            lsSQL = "Select RL2.LocationID,RL2.LocationName, DesignId,Dsg.DesignationName,Name,PostId, SUM(TotalInward) as TotalInward, " & _
                    " SUM(Below30Days) as Below30Days, SUM(Above30Days) as Above30Days " & _
                    "From vw_OfficerWisePendency OP " & _
                    "Inner Join Designation Dsg On OP.DesignId=Dsg.DesignationID  " & _
                    "Inner Join Record$Location RL On RL.LocationID=OP.AreaCode " & _
                    "Inner Join Record$Location RL1 On RL1.LocationID=RL.ParentLocationID " & _
                    "Inner Join Record$Location RL2 On RL2.LocationID=RL1.ParentLocationID " & _
                    "Where 1=1  "

            ' The zone list filters on the grandparent location, so passing area codes here would
            ' match nothing.
            If Trim(PsZoneId) <> "" Then
                lsSQL &= " And RL2.LocationId In (" & PsZoneId & ")"
            End If

            If Len(Trim(pdtFromDate)) = 0 Then
                pdtFromDate = #1/1/1900#
            End If

            If Len(Trim(pdtToDate)) = 0 Then
                pdtToDate = Now
            End If


            If pdtToDate = #1/1/1900# Then
                pdtToDate = Now
            End If
            ' Check Date Type Filteration
            lsSQL &= clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "DocReceiveDate", " AND ", " BETWEEN ")

            ' DesignationName must be in the GROUP BY because it is selected without an aggregate.
            ' Ordering by DesignId first groups officers of the same designation together across
            ' zones.
            lsSQL &= " Group By RL2.LocationID,RL2.locationname, DesignId, Name,PostId, DesignationName  Order By DesignId, RL2.locationname, Name "

            Return clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource")


        Catch myErr As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetOfficerPendency", myErr.Message)
        Finally
            lsSQL = Nothing
        End Try
    End Function

#End Region
End Class
