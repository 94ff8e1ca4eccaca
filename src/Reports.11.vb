Imports System.Text
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions

Partial Public Class Reports

   ''' <summary>
   ''' Turns a comma-separated string into the body of a SQL IN list. Each item is trimmed. Items
   ''' that parse as a Long are written back in invariant form. Every other item has one pair of
   ''' surrounding quotes removed, its inner quotes doubled, and is then wrapped in single quotes.
   ''' Example: "12, 007, ab'c, 'x'" becomes "12,7,'ab''c','x'".
   ''' </summary>
   Private Shared Function ToSqlInList(ByVal psValues As String) As String
       ' Null or empty input is returned unchanged, so callers get Nothing or "" back rather than
       ' an empty quoted item.
       If String.IsNullOrEmpty(psValues) Then Return psValues
       Dim items As New System.Collections.Generic.List(Of String)
       ' Empty segments, as in "1,,2" or a trailing comma, fail to parse and become '' in the
       ' output. Input order and duplicates are kept.
       For Each sItem As String In psValues.Split(","c)
           Dim sValue As String = sItem.Trim()
           Dim lValue As Long
           ' TryParse accepts a leading sign, so "+5" is written as 5 and "-3" as -3.
           If Long.TryParse(sValue, lValue) Then
               items.Add(lValue.ToString(System.Globalization.CultureInfo.InvariantCulture))
           Else
               ' Only one outer pair of quotes is stripped. A lone "'" is shorter than two
               ' characters, is not stripped, and ends up as ''''.
               If sValue.Length >= 2 AndAlso sValue.StartsWith("'") AndAlso sValue.EndsWith("'") Then sValue = sValue.Substring(1, sValue.Length - 2)
               items.Add("'" & sValue.Replace("'", "''") & "'")
           End If
       Next
       Return String.Join(",", items.ToArray())
   End Function

   ''' <summary>
   ''' Reterived records of Designation Wise Pendency
   ''' </summary>
   ''' <param name="pdtFromDate">"from date"</param>
   ''' <param name="pdtToDate">"to date"</param>
   ''' <returns>
   '''   Dataset
   ''' </returns>
   Function GetDesignationWisePendencyProposal_KMC(Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal miDesgID As Integer = -1, Optional ByVal miWardID As Integer = -1) As DataSet
       ' Builds one query for pending proposals (Proposalstatus = 1) that sit at one designation
       ' in one ward, with the person at each target post of the latest flow step.
       Dim sb As New System.Text.StringBuilder
       Try
           sb.Append(" SELECT  MFT.TargetPostID, Msg.MsgID, p.Name, PROP.PlotNo, PROP.ApplicantName, PROP.ProposalType, InwardDate, TempNo, BCPNo ,ArchitectTypeName, CaseType, RevNo, Dsg.DesignationName ")
           sb.Append(" From " & msTCDataBaseName & "." & DBUser & "BPPMC_TEMPLATEPROPOSALS PROP ")
           sb.Append(" Inner Join " & msDataBaseName & "." & DBUser & "Message Msg On PROP.DOCID=Msg.MsgID  ")
           sb.Append(" Inner Join " & msDataBaseName & "." & DBUser & "Designation Dsg On Dsg.DesignationID=Msg.CurrentDesignationID  ")
           sb.Append(" Inner Join " & msDataBaseName & "." & DBUser & "Message_Flow_Target MFT on MSG.MSGID=MFT.MSGID  ")
           sb.Append(" Inner Join " & msDataBaseName & "." & DBUser & "Person P On P.PostID = MFT.TargetPostID  ")
           ' The subquery takes the highest FlowID per message, so only the targets of the latest
           ' flow step are joined. A message can still give several rows if that step has several
           ' target posts or a post has several persons. The designation and ward filters are
           ' always added and have no skip value.
           sb.Append(" Where MFT.FLOWID IN ( select Top 1 (FlowID) From " & msDataBaseName & "." & DBUser & "Message_Flow_Target MT ").Append(" Where MT.MSGID=msg.MSGID Order By FlowID DESC) ").Append(" And  Msg.CurrentDesignationID=" & miDesgID).Append(" And PROP.AreaCode=" & miWardID).Append(" And Proposalstatus = 1 ")
           ' Both bounds go through SqlDateText and are quoted. BETWEEN includes both ends, and
           ' rows are returned oldest inward date first.
           sb.Append(" AND PROP.INWARDDATE BETWEEN '" & SqlDateText(pdtFromDate) & "' AND '" & SqlDateText(pdtToDate) & "' Order By INWARDDATE ")
           GetDesignationWisePendencyProposal_KMC = GetData(sb.ToString)
       Catch ex As Exception
           ' On any exception the message is logged and the function returns Nothing, because its
           ' return value was never assigned.
           ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetDesignationWisePendencyProposal_KMC", ex.Message)
       End Try
   End Function


   ''' <summary>
   ''' Chooses one of two query shapes by data source type. The Oracle shape queries the template
   ''' proposals joined to locations, annexure A2 and messages, with many optional filters. Any
   ''' other source reads ViewInwardCaseIMC with fewer filters. "ALL", -1 or 0 skip a filter. Some
   ''' parameters are read by only one shape: psSantionedType only outside Oracle, and department,
   ''' BCP number, plot area, status and the other list filters only in Oracle.
   ''' </summary>
   Function GetMonthWiseInwardCases_IMC(Optional ByVal sDeptNm As String = "BP", Optional ByVal sPropTyp As String = "ALL", Optional ByVal sCaseTrack As String = "RT", Optional ByVal sCaseType As String = "ALL", Optional ByVal sBCPNO As String = "ALL", Optional ByVal piPlotArea As Double = 0, Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING, Optional ByVal piPlotSize As Double = 1000, Optional ByVal piProposalStatus As Integer = 0, Optional ByVal piCaseSubType As Integer = 0, Optional ByVal piZone As Integer = -1, Optional ByVal piWard As Integer = -1, Optional ByVal psProposedProject As String = "ALL", Optional ByVal piMsgSubTypeID As Integer = 0, Optional ByVal psReservationID As String = "ALL", Optional ByVal piCurrentDesigID As String = "ALL", Optional ByVal psSantionedType As String = "ALL") As DataSet
       Dim sb As New StringBuilder
       Try
           sb = New StringBuilder
           ' UCase makes the "ORACLE" match case-insensitive. Any other value falls to the
           ' view-based query.
           Select Case UCase(GetDataSourceType())
               Case "ORACLE"
                   ' BCPNO falls back to TEMPNO when blank. OWNERNAME is built from the three
                   ' owner name parts when APPLICANTNAME is a single space.
                   sb.Append(" SELECT  CASE BCPNo WHEN '' THEN TEMPNO ELSE BCPNO END AS BCPNO, " & vbCrLf & " INWARDDATE,ProposalType,CaseType,ProposalStatus,CaseSubType," & vbCrLf & " LOCATIONNAME,AutoDCRRunKey, " & vbCrLf & " LOCATIONSHORTNAME, " & vbCrLf & " CASE (APPLICANTNAME) WHEN ' ' THEN OWNERFNAME ||' '|| OWNERMNAME ||' '|| OWNERLNAME ELSE (APPLICANTNAME) END as OWNERNAME ," & vbCrLf & " ARCHITECTTYPENAME,  " & vbCrLf & " PLOTNO,TIKANO,HISSANO,CTSNO,FINALPLOTNO,GUTNO, DEName, EEName, " & vbCrLf & " PLOTAREA,ProposalID ")
                   ' Record$Location is joined comma-style, with its condition in the WHERE
                   ' clause. MsgSubTypID is always filtered, with 0 by default.
                   sb.Append(" From " & msDataBaseName & "." & DBUser & "Record$Location REL, " & msTCDataBaseName & "." & DBUser & "BPPMC_TEMPLATEPROPOSALS PROP ").Append("INNER Join " & msDataBaseName & "." & DBUser & "BP_Proposal_AnnexureA2 PROPA2 ON PROP.ProposalID = PROPA2.ProposalID ").Append("INNER Join " & msDataBaseName & "." & DBUser & "Message MSG ON PROP.DOCID = MSG.MSGID ").Append(" Where 1 = 1 AND PROP.AREACODE = REL.LOCATIONID AND MsgSubTypID = " & piMsgSubTypeID)

                   ' Unlike the list filters below, this compares to "ALL" without UCase, so "all"
                   ' is treated as a real BCP number.
                   If sBCPNO <> "ALL" Then
                       sb.Append(" AND BCPNo='" & Replace(sBCPNO, "'", "''") & "'")

                   End If
                   If piCaseSubType <> 0 Then
                       sb.Append(" AND CaseSubType = " & piCaseSubType)
                   End If
                   If piProposalStatus <> 0 Then
                       sb.Append(" AND ProposalStatus = " & piProposalStatus)
                   End If
                   ' piZone filters the WardId column and piWard filters AreaCode. -1 skips either
                   ' one.
                   If piZone <> -1 Then
                       sb.Append(" AND WardId = " & piZone)
                   End If
                   If piWard <> -1 Then
                       sb.Append(" AND AreaCode = " & piWard)
                   End If

                   ' piPlotArea acts as a selector. 1 keeps floor area up to piPlotSize and 2
                   ' keeps floor area above it; other non-zero values add nothing. With the
                   ' default size 1000 and selector 2, the filter is ProposalFloorArea > 1000.
                   If piPlotArea <> 0 Then
                       If piPlotArea = 1 Then
                           sb.Append(" AND PROPA2.ProposalFloorArea <= " & piPlotSize)
                       ElseIf piPlotArea = 2 Then
                           sb.Append(" AND PROPA2.ProposalFloorArea > " & piPlotSize)
                       End If
                   End If
                   ' A value containing a comma is passed through GetComma and used in an IN list.
                   ' A single value is quoted with its quotes doubled and compared with =, for
                   ' example "BP" becomes CaseDept ='BP'.
                   If UCase(sDeptNm) <> "ALL" Then
                       If InStr(1, sDeptNm, ",") > 0 Then
                           ' Overwriting the parameter only changes the local copy, since it is
                           ' passed ByVal.
                           sDeptNm = GetComma(sDeptNm)
                           sb.Append(" AND PROP.CaseDept in (" & sDeptNm & ")")
                       Else
                           sb.Append(" AND PROP.CaseDept ='" & Replace(sDeptNm, "'", "''") & "'")
                       End If
                   End If
                   If UCase(psProposedProject) <> "ALL" Then
                       If InStr(1, psProposedProject, ",") > 0 Then
                           psProposedProject = GetComma(psProposedProject)
                           sb.Append(" AND PROP.ProposedProject in (" & psProposedProject & ")")
                       Else
                           sb.Append(" AND PROP.ProposedProject ='" & Replace(psProposedProject, "'", "''") & "'")
                       End If
                   End If
                   If UCase(sCaseTrack) <> "ALL" Then
                       If InStr(1, sCaseTrack, ",") > 0 Then
                           sCaseTrack = GetComma(sCaseTrack)
                           sb.Append(" AND PROP.CaseTrack in (" & sCaseTrack & ")")
                       Else
                           sb.Append(" AND PROP.CaseTrack ='" & Replace(sCaseTrack, "'", "''") & "'")
                       End If
                   End If
                   If UCase(sPropTyp) <> "ALL" Then
                       If InStr(1, sPropTyp, ",") > 0 Then
                           sPropTyp = GetComma(sPropTyp)
                           sb.Append(" AND PROP.ProposalType  in (" & sPropTyp & ")")
                       Else
                           sb.Append(" AND PROP.ProposalType ='" & Replace(sPropTyp, "'", "''") & "'")
                       End If
                   End If

                   If UCase(sCaseType) <> "ALL" Then
                       If InStr(1, sCaseType, ",") > 0 Then
                           sCaseType = GetComma(sCaseType)
                           sb.Append(" AND PROP.CaseType  in (" & sCaseType & ")")
                       Else
                           sb.Append(" AND PROP.CaseType ='" & Replace(sCaseType, "'", "''") & "'")
                       End If
                   End If


                   If UCase(psReservationID) <> "ALL" Then
                       If InStr(1, psReservationID, ",") > 0 Then
                           psReservationID = GetComma(psReservationID)
                           sb.Append(" AND PROP.ReservationID  in (" & psReservationID & ")")
                       Else
                           sb.Append(" AND PROP.ReservationID ='" & Replace(psReservationID, "'", "''") & "'")
                       End If
                   End If
                   ' Though declared as String, this designation list goes through ToSqlInList, so
                   ' "1,2" gives In (1,2). The "ALL" check is case-sensitive.
                   If piCurrentDesigID <> "ALL" Then
                       sb.Append(" AND CurrentDesignationID In (" & ToSqlInList(piCurrentDesigID) & ")")
                   End If
                   If Len(Trim(pdtFromDate)) = 0 Then pdtFromDate = #1/1/1900#
                   If Len(Trim(pdtToDate)) = 0 Then pdtToDate = Now
                   ' A To date left at the 1/1/1900 default is replaced with the current time, so
                   ' the range runs from the From date up to now.
                   If pdtToDate = #1/1/1900# Then pdtToDate = Now

                   ' Both bounds use invariant culture and a 24-hour pattern that matches the
                   ' TO_DATE mask, so the machine's regional settings do not change the text. The
                   ' default From date is written as '1900-01-01 00:00:00'.
                   sb.Append(" AND TO_Date(INWARDDATE) BETWEEN TO_DATE('" & pdtFromDate.ToString("yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "','YYYY-MM-DD HH24:MI:SS') AND TO_DATE('" & pdtToDate.ToString("yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "','YYYY-MM-DD HH24:MI:SS') ")

                   ' If ToSortColumns gives a blank result, it is replaced by a single space. That
                   ' still trims to empty, so no ORDER BY is added.
                   psSortOnColumn = ToSortColumns(psSortOnColumn)
                   If Len(Trim(psSortOnColumn)) = 0 Then psSortOnColumn = " "
                   If Len(Trim(psSortOnColumn)) > 0 Then
                       ' Any SortBy other than ASCENDING sorts descending.
                       If SortBy = SortOrd.ASCENDING Then
                           sb.Append(" order by " & psSortOnColumn & " ASC ")
                       Else
                           sb.Append(" order by  " & psSortOnColumn & " DESC ")
                       End If
                   End If
               Case Else
                   sb.Append("select ProposalId,BCPNo,InwardDate,AreaName,OwnerName,ArchitectTypeName,PropAddr,Zone,Ward,CaseType,CaseTypeId,proposalType,PlotArea,ProposalStatus,Status from ViewInwardCaseIMC")

                   ' Same rule as the Oracle shape: a default To date becomes now.
                   If pdtToDate = #1/1/1900# Then pdtToDate = Now
                   If Len(Trim(pdtFromDate)) > 0 And Len(Trim(pdtToDate)) > 0 Then
                       ' Style 103 reads the stored InwardDate as day/month/year. The bounds are
                       ' written as yyyyMMdd HH:mm:ss, which SQL Server reads the same way
                       ' whatever its language setting.
                       sb.Append(" where Convert(datetime,InwardDate,103) between ")
                       sb.Append("convert(datetime,'" & pdtFromDate.ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "') And ")
                       sb.Append("convert(datetime,'" & pdtToDate.ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "')")
                   ElseIf Len(Trim(pdtFromDate)) > 0 And Len(Trim(pdtToDate)) = 0 Then
                       sb.Append(" where Convert(datetime,InwardDate,103) >= convert(datetime,'" & pdtFromDate & "')")
                   ElseIf Len(Trim(pdtFromDate)) = 0 And Len(Trim(pdtToDate)) > 0 Then
                       sb.Append(" where Convert(datetime,InwardDate,103) <= Convert(datetime,'" & pdtToDate & "')")
                   End If
                   ' The empty Then branch means "ALL", in any case, adds no filter. Otherwise
                   ' CaseTypeId must be in the parsed list.
                   If UCase(sCaseType) = "ALL" Then
                   Else
                       sb.Append(" And CaseTypeId in (" & ToSqlInList(sCaseType) & ")")
                   End If
                   If UCase(sPropTyp) = "ALL" Then
                   Else
                       ' A proposal type matches if it is a colony plot whose land use is in the
                       ' list, or a misc entry whose parent is in the list. The outer parentheses
                       ' keep the OR from escaping the filters added after it.
                       sb.Append(" And (ProposalType in ")
                       sb.Append("(select PlotId from BP_colony_Plots where landuse in (" & ToSqlInList(sPropTyp) & "))")
                       sb.Append(" or ProposalType in")
                       sb.Append("(select Id from BP_Misc where ParentId in (" & ToSqlInList(sPropTyp) & ")))")
                   End If
                   If piZone <> -1 Then
                       sb.Append(" AND Zone = " & piZone)
                   End If
                   If piWard <> -1 Then
                       sb.Append(" AND Ward = " & piWard)
                   End If
                   'psSantionedType
                   If UCase(psSantionedType) <> "ALL" Then
                       ' CInt throws on a non-numeric sanctioned type other than "ALL". The catch
                       ' below then logs it and the function returns Nothing.
                       sb.Append(" AND SanctionType = " & CInt(psSantionedType))
                   End If
                   psSortOnColumn = ToSortColumns(psSortOnColumn)
                   If Len(Trim(psSortOnColumn)) = 0 Then psSortOnColumn = " "
                   If Len(Trim(psSortOnColumn)) > 0 Then
                       If SortBy = SortOrd.ASCENDING Then
                           sb.Append(" order by " & psSortOnColumn & " ASC ")
                       Else
                           sb.Append(" order by  " & psSortOnColumn & " DESC ")
                       End If
                   End If
           End Select
           ' Both query shapes are run through GetData with "TCDataSource" passed as the fourth
           ' argument.
           GetMonthWiseInwardCases_IMC = GetData(sb.ToString, , , "TCDataSource")
       Catch ex As Exception
           ' The log entry names the method without the _IMC suffix. On failure the result is
           ' Nothing.
           ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetMonthWiseInwardCases", ex.Message)
       Finally
           sb = Nothing
       End Try
   End Function

   ''' <summary>
   ''' Reterived Filed Report(No Of files Under Process and Pendency for 1,2,3,>3 month)with Sorting and filter. The Report will displayed according to Designation Logged in 
   ''' </summary>
   ''' <param name="msOwnerName">OwnerName.</param>
   ''' <param name="pdtFromDate">"from date"</param>
   ''' <param name="pdtToDate">"to date"</param>
   ''' <returns>
   '''   Dataset
   ''' </returns>
   Function GetListofProposals(Optional ByVal msBCPNo As String = "", Optional ByVal msOwnerName As String = "", Optional ByVal msArchitectName As String = "", Optional ByVal msZone As String = "", Optional ByVal msProposalStatus As String = "All", Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal msCaseTrack As String = "All", Optional ByVal miZone As Integer = 0, Optional ByVal msPostID As String = "All", Optional ByVal miDays As Integer = 0, Optional ByVal msPlotNo As String = "All", Optional ByVal mdPlinthArea As Double = 0, Optional ByVal mdPlotArea As Double = 0, Optional ByVal msOccupancyType As String = "All", Optional ByVal miWardId As Integer = 0, Optional ByVal msWardName As String = "", Optional ByVal msCaseTypeType As String = "All", Optional ByVal miSectorId As Integer = 0, Optional ByVal msGutNo As String = "", Optional ByVal miColonyId As Integer = 0) As DataSet
       ' Lists proposals from VW_Senioritylist with optional filters. Empty text, "All" or 0 skips
       ' a filter, and most text filters match case-insensitively by prefix. Newest messages come
       ' first.
       Dim sb As New StringBuilder
       Try
           ' Record$Location is joined three times: RL is the ward, RL1 its parent (the sector),
           ' RL2 the grandparent (the zone). Inner joins drop any row whose ward lacks two
           ' ancestor levels.
           sb.Append(" SELECT  ProposalID, DocID, FlowID, WardID, CaseTrack, OwnerFName, StatusReason ,ArchitectTypeName, OfficerName, VWS.DesignationID, ").Append(" DesignationName , BCPNO, PahMName , PahPeth, InwardDate, MsgCreateDt, SubDivisionLayoutDate, ApprovalDate, ProposalStatus, SentDate, RL2.LocationID as ZoneID, RL2.Locationname as ZoneName,  ").Append(" RL1.Locationname as SectorName, Remarks, POSTID, PLotNo, PlinthArea, PlotArea, ProposedProject, RL.Locationname as WardName, OwnerAddrress, PahAddress, OwnerPeth, PahLName, CaseType ").Append(" FROM VW_Senioritylist VWS Inner Join  ").Append(" " & msDataBaseName & "." & DBUser & "Record$Location RL On RL.LocationID= VWS.WardID  ").Append("Inner Join  " & msDataBaseName & "." & DBUser & "Record$Location RL1 On RL1.LocationID= RL.ParentLocationID  ").Append("Inner Join  " & msDataBaseName & "." & DBUser & "Record$Location RL2 On RL2.LocationID= RL1.ParentLocationID  ").Append(" WHERE 1=1 ")

           ' Prefix match on the upper-cased value with quotes doubled, for example "ab" gives
           ' Like 'AB%'.
           If Trim(msBCPNo) <> "" Then
               sb.Append(" AND UPPER(BCPNO) Like '" & Replace(msBCPNo.Trim.ToUpper, "'", "''") & "%'")
           End If
           ' This check is made before trimming, so a name of only spaces still adds a filter.
           ' After trimming it becomes Like '%'. '$' is removed from the stored name before
           ' comparing.
           If msOwnerName <> "" Then
               sb.Append(" AND UPPER(replace(OwnerFName,'$','')) Like '" & Replace(msOwnerName.Trim.ToUpper, "'", "''") & "%'")
           End If
           If Trim(msArchitectName) <> "" Then
               ' Spaces are removed from both the stored architect name and the pattern, so "A B"
               ' matches a stored "AB…". '$' is also stripped from the stored value.
               sb.Append(" AND UPPER(Replace(replace(ArchitectTypeName,'$',''),' ','')) Like Replace( '" & Replace(msArchitectName.Trim.ToUpper, "'", "''") & "%' ,' ','')")
           End If
           If Trim(msZone) <> "" Then
               sb.Append(" AND UPPER(RL2.Locationname) Like '" & Replace(msZone.Trim.ToUpper, "'", "''") & "%'")
           End If
           ' The "All" test is case-sensitive. The value goes through ToSqlInList, for example
           ' "1,3" gives IN (1,3).
           If Trim(msProposalStatus) <> "All" Then
               sb.Append(" AND ProposalStatus in (" & ToSqlInList(msProposalStatus) & ")")
           End If
           ' Unlike ToSqlInList, the whole string is quoted as one literal, so "a,b" matches only
           ' the exact value 'a,b'. The CaseTrack, occupancy and case type filters below work the
           ' same way.
           If Trim(msGutNo) <> "" Then
               sb.Append(" AND GutNo in ('" & Replace(msGutNo, "'", "''") & "')")
           End If
           If Trim(msCaseTrack) <> "All" Then
               sb.Append(" AND CaseTrack in ('" & Replace(msCaseTrack, "'", "''") & "')")
           End If
           If miZone <> 0 Then
               sb.Append(" AND RL2.LocationID in (" & miZone & ")")
           End If
           If miSectorId <> 0 Then
               sb.Append(" AND RL1.LocationID in (" & miSectorId & ")")
           End If
           If msPostID <> "All" Then
               sb.Append(" AND PostID in (" & ToSqlInList(msPostID) & ")")
           End If
           ' Keeps rows whose SentDate is at least miDays days before the database's current date.
           If miDays <> 0 Then
               sb.Append(" AND DateDiff(""d"",SentDate, GETDATE()) >=" & miDays & "")
           End If
           If Trim(msPlotNo) <> "All" Then
               ' The plot number text is built by GetQuote and matched with Like.
               sb.Append(" AND PlotNo Like (" & GetQuote(msPlotNo) & ")")
           End If
           ' The area minimums include the limit itself. Zero or negative values skip the filter.
           If mdPlinthArea > 0 Then
               sb.Append(" AND PlinthArea >= " & mdPlinthArea)
           End If
           If mdPlotArea > 0 Then
               sb.Append(" AND PlotArea >=" & mdPlotArea)
           End If

           If Trim(msOccupancyType) <> "All" Then
               sb.Append(" AND ProposedProject in ('" & Replace(msOccupancyType, "'", "''") & "')")
           End If
           If miWardId <> 0 Then
               sb.Append(" AND RL.LocationID in (" & miWardId & ")")
           End If
           If Trim(msWardName) <> "" Then
               sb.Append(" AND UPPER(RL.Locationname) Like '" & Replace(msWardName.Trim.ToUpper, "'", "''") & "%'")
           End If
           If Trim(msCaseTypeType) <> "All" Then
               sb.Append(" AND CaseType in ('" & Replace(msCaseTypeType, "'", "''") & "')")
           End If
           ' The colony id filters the Sector column, and only positive ids apply.
           If miColonyId > 0 Then
               sb.Append(" AND Sector in (" & miColonyId & ")")
           End If
           ' The date range is added only when both years are after 1900. If either date is left
           ' at the default, there is no date filter at all.
           If pdtFromDate.Year() > 1900 And pdtToDate.Year > 1900 Then
               sb.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN "))
           End If
           ' Sorted by message creation time, newest first.
           sb.Append(" Order By MsgCreateDt DESC")
           GetListofProposals = GetData(sb.ToString, , , "TCDataSource")
       Catch ex As Exception
           ' On failure the message is logged and the function returns Nothing.
           ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetListofProposals", ex.Message)
       End Try
   End Function

   ''' <summary>
   ''' Sums the status counts in VW_CompletingFilesReport for each person and designation, with an
   ''' optional designation list and message subtype.
   ''' </summary>
   Function GetEfficiencyofFiles(Optional ByVal msDesgID As String = "-1", Optional ByVal miMsgType As Int16 = -1) As DataSet
       Dim sb As New StringBuilder
       Try
           ' The Total column adds the eight status counts on each row before summing them.
           sb.Append(" Select  PersonID, Name, DesignationName,DesignationID, Sum (TotalInProcess) as TotalInProcess, Sum (TotalRejected) as TotalRejected ,  ").Append(" Sum (Totalscrutinized) as Totalscrutinized, Sum (TotalFaild) as TotalFaild , Sum (DocNotReceive) as DocNotReceive, Sum (TotalApproved) as TotalApproved ,   ").Append(" Sum (TotalNotinformat) as TotalNotinformat, Sum (TotalOnHold) as TotalOnHold ,   ").Append(" Sum (TotalInProcess + TotalRejected + Totalscrutinized + TotalApproved + TotalNotinformat + TotalOnHold + TotalFaild + DocNotReceive ) as Total ").Append(" FROM VW_CompletingFilesReport Where 1=1  ")
           ' "-1" means all designations. Otherwise the text is parsed as a list, for example
           ' "4,5" gives IN (4,5).
           If Trim(msDesgID) <> "-1" Then
               sb.Append(" AND DesignationID IN (" & ToSqlInList(msDesgID) & ")")
           End If
           ' -1 skips the subtype filter. Any other value is compared exactly.
           If miMsgType <> -1 Then
               sb.Append(" AND MsgSubTypID =" & miMsgType)
           End If
           ' The group list matches the four columns that are not aggregated, so there is one row
           ' per person and designation pair.
           sb.Append(" Group By PersonID, Name, DesignationName ,DesignationID ")
           GetEfficiencyofFiles = GetData(sb.ToString, , , "TCDataSource")
       Catch ex As Exception
           ' On failure the message is logged and the function returns Nothing.
           ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetEfficiencyofFiles", ex.Message)
       End Try
   End Function
End Class
