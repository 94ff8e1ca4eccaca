' Builds SQL text for three proposal reports and runs each through GetData on the "TCDataSource"
' source, returning the resulting DataSet. Each report method starts from a fixed SELECT with a
' "Where 1=1" or fixed WHERE clause, then appends " AND ..." filters only for arguments that
' differ from their defaults. Comma-separated filter values go through FormatInList, and free-text
' values have their single quotes doubled before they are placed into the SQL. The date range
' clause comes from clsEnums.GetDateRangeFilteration. Any exception is passed to ErrorLog instead
' of being rethrown, so callers then get Nothing back.
Imports System.Data.OleDb
Imports System.Globalization
Imports System.Text
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions


Partial Public Class Reports


    ''' <summary>
    ''' Turns a comma-separated string into the body of a SQL IN list, for example "1, 2.50,abc"
    ''' becomes "1,2.50,'abc'" and "'O''Brien'" becomes "'O''Brien'". Numeric items are re-emitted
    ''' in invariant form so a culture's decimal separator never enters the SQL. An empty input
    ''' yields a single "''" item.
    ''' </summary>
    Private Shared Function FormatInList(ByVal psValues As String) As String
        Dim lsbList As New StringBuilder
        Dim ldValue As Decimal
        For Each lsRaw As String In psValues.Split(","c)
            Dim lsItem As String = lsRaw.Trim()
            If lsbList.Length > 0 Then lsbList.Append(",")
            ' InvariantCulture with NumberStyles.Number accepts signs, surrounding spaces and a
            ' "." decimal point no matter what the thread culture is.
            If Decimal.TryParse(lsItem, NumberStyles.Number, CultureInfo.InvariantCulture, ldValue) Then
                lsbList.Append(ldValue.ToString(CultureInfo.InvariantCulture))
            Else
                ' An item that is already quoted loses one outer pair and has its doubled quotes
                ' undone first, so re-escaping on the next line does not double them a second
                ' time.
                If lsItem.Length >= 2 AndAlso lsItem.StartsWith("'") AndAlso lsItem.EndsWith("'") Then
                    lsItem = lsItem.Substring(1, lsItem.Length - 2).Replace("''", "'")
                End If
                lsbList.Append("'").Append(lsItem.Replace("'", "''")).Append("'")
            End If
        Next
        Return lsbList.ToString()
    End Function


    ''' <summary>
    ''' Lists proposals joined to their message and annexure rows, ordered by CaseTrack then
    ''' InwardDate. A string argument of "0" and an integer argument of 0 both mean the filter is
    ''' not applied.
    ''' </summary>
    Public Function GetDetailProposals(Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal piZone As Integer = 0, Optional ByVal piWard As Integer = 0, Optional ByVal piStatus As String = "0", Optional ByVal piDocFlag As Integer = 0, Optional ByVal piRejectFlag As String = "0", Optional ByVal piFlag As Integer = 0) As DataSet

        Dim lsbSQL As New StringBuilder
        Dim ldsList As DataSet
        Try
            lsbSQL.Append(" select  " & vbCrLf & _
   " BP.ProposalID, Msg.MsgCreatedt, BCPNo, TempNo, OwnerFName, OwnerAddrress, ProposalStatus, PlotNo, FinalPlotNo," & vbCrLf & _
   " HissaNo, CTSNo, GutNo, TikaNo, ArchitectTypeName, CaseTrack, ApprovalDate,SubDivisionLayoutDate, LastModified From BPPMC_TemplateProposals BP " & vbCrLf & _
   " Inner Join " & msDataBaseName & "." & DBUser & "Message Msg On Msg.MsgID=BP.DocID " & vbCrLf & _
   " Inner Join BP_Proposal_AnnexureA1 A On BP.ProposalID=A.ProposalID Where 1=1 ")

            ' 1900-01-01 is the "no end date" default, so the range runs up to the current moment.
            If pdtToDate = #1/1/1900# Then
                pdtToDate = Now
            End If
            If Trim(piStatus) <> "0" Then
                lsbSQL.Append(" AND ProposalStatus IN ( ").Append(FormatInList(piStatus)).Append(")")
            End If
            ' piZone is compared with WardID and piWard with AreaCode, which is how these columns
            ' are matched here.
            If piZone <> 0 Then
                lsbSQL.Append(" AND WardID = ").Append(piZone)
            End If
            If piWard <> 0 Then
                lsbSQL.Append(" AND AreaCode = ").Append(piWard)
            End If
            ' piDocFlag 1 keeps rows whose SubDivisionLayoutDate equals the 1900-01-01 12:00
            ' value, and 2 keeps rows later than it. Any other positive value adds no filter.
            If piDocFlag > 0 Then
                If piDocFlag = 1 Then
                    lsbSQL.Append(" AND SubDivisionLayoutDate =").Append("'1900-01-01 12:00:00.000'")
                ElseIf piDocFlag = 2 Then
                    lsbSQL.Append(" AND SubDivisionLayoutDate >").Append("'1900-01-01 12:00:00.000'")
                End If
            End If
            If Trim(piRejectFlag) <> "0" Then
                lsbSQL.Append(" AND Msg.StatusReason IN ( ").Append(FormatInList(piRejectFlag)).Append(")")
            End If
            ' piFlag 0 applies the date range to InwardDate, and any other value applies it to
            ' SubDivisionLayoutDate.
            If piFlag = 0 Then
                lsbSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))
            Else
                lsbSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "SubDivisionLayoutDate", " AND ", " BETWEEN "))
            End If
            lsbSQL.Append(" order by CaseTrack , Inwarddate ")

            ldsList = GetData(lsbSQL.ToString, "", Nothing, "TCDataSource")

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetDetailProposals", ex.Message)
        End Try

        ' If GetData or the SQL building threw an exception, ldsList was never assigned and
        ' Nothing is returned.
        Return ldsList

    End Function


    ''' <summary>
    ''' Search behind the proposal list, using the VW_Senioritylist view with ward and parent zone
    ''' location names. Text filters match by prefix, and "All", "" or 0 means the filter is
    ''' skipped. Results are newest message first.
    ''' </summary>
    Public Function GetProposalsList(Optional ByVal msBCPNo As String = "", Optional ByVal msOwnerName As String = "", Optional ByVal msArchitectName As String = "", Optional ByVal msZone As String = "", Optional ByVal msProposalStatus As String = "All", Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal msCaseTrack As String = "All", Optional ByVal miZone As Integer = 0, Optional ByVal msPostID As String = "All", Optional ByVal miDays As Integer = 0, Optional ByVal miWard As Integer = 0, Optional ByVal iAppType As Integer = 0, Optional ByVal iDateType As DateType = DateType.InwardDate, Optional ByVal miProposalType As Integer = 0, Optional ByVal msCCNO As String = "") As DataSet
        Dim lsbSQL As New StringBuilder
        Dim ldsList As DataSet
        Try
            ' The BCPNO column falls back to TempNo when BCPNO is empty, while BCPNO1 always
            ' carries the raw value. Distinct collapses duplicates that the two left joins can
            ' produce.
            lsbSQL.Append(" SELECT  Distinct VWS.ProposalID, DocID, FlowID, WardID, StatusReason, CaseTrack, OwnerFName ,ArchitectTypeName, OfficerName, VWS.DesignationID, ") _
                  .Append(" DesignationName , case when BCPNO <> '' then BCPNO else TempNo end as BCPNO, TempNo, BCPNO as BCPNO1, InwardDate, MsgCreateDt, SubDivisionLayoutDate, ApprovalDate, ProposalStatus, SentDate, RL1.LocationID as ZoneID, ") _
                  .Append(" RL1.Locationname as ZoneName,  RL.Locationname as WardName, Remarks, OwnerPeth, dbo.getPropertyAddress(VWS.ProposalID) as PropertyAddress, ") _
                  .Append(" Isnull(PrevSanctionID,0) as PrevSanctionID , Isnull(Psac.TotalBuildupArea,0) as  ResidentialArea, Isnull(SC.CCNO,'') as CCNO ") _
                  .Append(" FROM VW_Senioritylist VWS Inner Join  ") _
                  .Append(" " & msDataBaseName & "." & DBUser & "Record$Location RL On RL.LocationID= VWS.AreaCode  ") _
                  .Append(" Inner Join  " & msDataBaseName & "." & DBUser & "Record$Location RL1 On RL1.LocationID= RL.ParentLocationID  ") _
                  .Append(" Left Outer Join  BPPMC_PrevSanctionData Psac On Psac.ProposalId=VWS.ProposalId ") _
                  .Append(" Left Outer Join  BPPMC_TemplateSanctions SC On SC.ProposalId=VWS.ProposalId ") _
                  .Append(" WHERE 1=1 ")
            If Trim(msBCPNo) <> "" Then
                ' One search value is matched as a prefix of either BCPNo or TempNo, so either
                ' number finds the proposal.
                lsbSQL.Append(" AND (UPPER(BCPNo) Like '" & Replace(msBCPNo, "'", "''") & "%' OR UPPER(TempNo) Like '" & Replace(msBCPNo, "'", "''") & "%')")
            End If
            If msOwnerName <> "" Then
                ' Owner, architect and zone inputs are trimmed and upper-cased so they compare
                ' against UPPER of the column.
                lsbSQL.Append(" AND UPPER(OwnerFName) Like '" & Replace(msOwnerName.Trim.ToUpper, "'", "''") & "%'")
            End If

            If Trim(msArchitectName) <> "" Then
                lsbSQL.Append(" AND UPPER(ArchitectTypeName) Like '" & Replace(msArchitectName.Trim.ToUpper, "'", "''") & "%'")
            End If
            If Trim(msZone) <> "" Then
                lsbSQL.Append(" AND UPPER(RL1.Locationname) Like '" & Replace(msZone.Trim.ToUpper, "'", "''") & "%'")
            End If
            If Trim(msProposalStatus) <> "All" Then
                lsbSQL.Append(" AND ProposalStatus in (" & FormatInList(msProposalStatus) & ")")
            End If
            If miProposalType <> 0 Then
                lsbSQL.Append(" AND ProposalType in (" & miProposalType & ")")
            End If
            If Trim(msCaseTrack) <> "All" Then
                ' CaseTrack is treated as one quoted value, not split on commas like the status
                ' and post lists.
                lsbSQL.Append(" AND CaseTrack in ('" & Replace(msCaseTrack, "'", "''") & "')")
            End If
            If miZone <> 0 Then
                lsbSQL.Append(" AND RL1.LocationID in (" & miZone & ")")
            End If
            If msPostID <> "All" Then
                lsbSQL.Append(" AND PostID in (" & FormatInList(msPostID) & ")")
            End If

            If miDays <> 0 Then
                ' Keeps only rows whose SentDate is at least miDays days before the database
                ' server's current date.
                lsbSQL.Append(" AND DateDiff(""d"",SentDate, GETDATE()) >=" & miDays & "")
            End If

            If Trim(msCCNO) <> "" Then
                lsbSQL.Append(" AND (UPPER(SC.CCNO) Like '" & Replace(msCCNO, "'", "''") & "%')")
            End If

            ' Picks which date column the range applies to. A DateType value outside these three
            ' cases adds no date filter. pdtToDate is passed on unchanged here, with no
            ' replacement of the 1900 default.
            Select Case iDateType
                Case DateType.ApprovalDate
                    lsbSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovalDate", " AND ", " BETWEEN "))
                Case DateType.InwardDate
                    lsbSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))
                Case DateType.SubDivisionLayoutDate
                    lsbSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "SubDivisionLayoutDate", " AND ", " BETWEEN "))
            End Select
            If miWard <> 0 Then
                lsbSQL.Append(" AND RL.LocationID in (" & miWard & ")")
            End If
            If iAppType <> 0 Then
                lsbSQL.Append(" AND OwnerPeth in (" & iAppType & ")")
            End If
            lsbSQL.Append(" Order By MsgCreateDt DESC")

            ldsList = GetData(lsbSQL.ToString, "", Nothing, "TCDataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetProposalsList", ex.Message)
        End Try
        Return ldsList
    End Function

    ''' <summary>
    ''' Monthly summary of inward counts and day-bucket totals from vw_DaysCount for one message
    ''' type and subtype, optionally limited to one ward, with one row per inward month.
    ''' </summary>
    Public Function GetApprovaInDays(Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal piZone As Integer = 0, Optional ByVal piMsgTypeID As Integer = 0, Optional ByVal piMsgSubTypeID As Integer = 0) As DataSet

        Dim lsbSQL As New StringBuilder
        Dim ldsList As DataSet
        Try

            ' MonthYear is the label, such as the upper-case three-letter month name plus the
            ' year. MonthYearInt is the year times 100 plus the month, so month 3 of a year gives
            ' year*100+3, a key that sorts months in time order.
            lsbSQL.Append(" select  " & vbCrLf & _
   " sum(totalInward) as TotalInward,sum(TotInProcess) as TotalInProcess,sum(TotalIN10Days) as TotalIN10Days," & vbCrLf & _
   " sum(TotalN15Days) as TotalN15Days, sum(TotalN30Days) as TotalN30Days," & vbCrLf & _
   " sum(TotalN45Days) as TotalN45Days, sum(TotalN60Days) as TotalN60Days,  " & vbCrLf & _
   " sum(TotalNAbove60Days) as TotalNAbove60Days,  " & vbCrLf & _
   " Upper(substring(DATENAME(month,InwardDate),1,3)) + ' ' + DATENAME(year,InwardDate)  as MonthYear, " & vbCrLf & _
   " CONVERT(int, DATEPART(yyyy,InwardDate) * 100 + DATEPART(m,InwardDate)) AS MonthYearInt " & vbCrLf & _
   " From vw_DaysCount PROP  INNER Join " & msDataBaseName & "." & DBUser & "Message MSG ON PROP.DOCID = MSG.MSGID " & vbCrLf & _
   " where MsgTypID = " & piMsgTypeID & " AND MsgSubTypID =" & piMsgSubTypeID & "")


            ' The 1900-01-01 default again stands for "until now".
            If pdtToDate = #1/1/1900# Then
                pdtToDate = Now
            End If

            If piZone <> 0 Then
                lsbSQL.Append(" AND WardID = ").Append(piZone)
            End If

            lsbSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))


            ' The GROUP BY repeats the full expressions because SQL Server cannot group by a
            ' SELECT alias. Any change to the label or key expression must be made in all three
            ' places.
            lsbSQL.Append(" group by Upper(substring(DATENAME(month,InwardDate),1,3)) + ' ' + DATENAME(year,InwardDate), CONVERT(int, DATEPART(yyyy,InwardDate) * 100 + DATEPART(m,InwardDate)) ")

            ' Sorting by the numeric key keeps months in time order, where sorting the MonthYear
            ' text would sort them alphabetically.
            lsbSQL.Append(" order by CONVERT(int, DATEPART(yyyy,InwardDate) * 100 + DATEPART(m,InwardDate))")

            ldsList = GetData(lsbSQL.ToString, "", Nothing, "TCDataSource")

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetApprovaInDays", ex.Message)
        End Try

        ' If an exception was logged, Nothing is returned in place of a DataSet.
        Return ldsList

    End Function


End Class
