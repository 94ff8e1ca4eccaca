Imports System.Data.OracleClient
Imports RALNETEC.DataAccess

Partial Public Class Reports
#Region "Member Declerations"
#End Region

    Public Function GetArchitectRevenue(Optional ByVal sDeptNm As String = "BP", Optional ByVal sCaseTrack As String = "RT", Optional ByVal sCaseType As String = "ALL", Optional ByVal sArea As String = "ALL", Optional ByVal sProposalType As String = "ALL", Optional ByVal iDateType As DateType = DateType.ChallanDate, Optional ByVal pdtFromDate As DateTime = #1/1/2004#, Optional ByVal pdtToDate As DateTime = #1/1/1900#, Optional ByVal psbudgethead As String = "NA", Optional ByVal piPlotArea As Integer = 0, Optional ByVal psProposedProject As String = "ALL") As DataSet
        Dim sSQL As New System.Text.StringBuilder
        Dim sPrevQuery As String
        Try
            ' When psbudgethead is not "NA", it is a comma list of codes 1 to 4, each adding a
            ' summed, null-to-zero column: 1 RI23, 2 RI23A, 3 RI23B, 4 RI23C. Other codes add
            ' nothing, and a repeated code adds its column twice. For example, "1,3" yields "
            ' Select p.Name,  isnull(sum(RI23),0) as RI23 ,  isnull(sum(RI23B),0) as RI23B, ".
            If psbudgethead <> "NA" Then
                sSQL.Append(" Select p.Name, ")
                Dim sHeead As String
                Dim i As Integer
                Dim sProperties As Object
                ' Split returns a string array, so UBound covers every code, including an empty
                ' one from a trailing comma, which matches no branch.
                sProperties = Split(psbudgethead, ",")
                For i = 0 To UBound(sProperties)
                    sHeead = sProperties(i)
                    If sHeead = "1" Then
                        sSQL.Append(" isnull(sum(RI23),0) as RI23 , ")
                    ElseIf sHeead = "2" Then
                        sSQL.Append(" isnull(sum(RI23A),0) as RI23A, ")
                    ElseIf sHeead = "3" Then
                        sSQL.Append(" isnull(sum(RI23B),0) as RI23B, ")
                    ElseIf sHeead = "4" Then
                        sSQL.Append(" isnull(sum(RI23C),0) as RI23C, ")
                    End If
                Next

            Else
                sSQL.Append(" Select p.Name, ")
            End If

            ' Both branches leave a trailing comma after the last select item. Trim removes the
            ' surrounding spaces so that TrimEnd(",") can reach the comma, and the list then runs
            ' straight into FROM. For example, " Select p.Name, " becomes "Select p.Name".
            sPrevQuery = sSQL.ToString.Trim
            sSQL = New System.Text.StringBuilder
            sSQL.Append(sPrevQuery.TrimEnd(","))


            ' There is no WHERE clause, so every filter below begins with " AND " and extends the
            ' inner join's ON condition, which keeps only matching rows. The Person table name is
            ' prefixed with msDataBaseName and DBUser as given.
            sSQL.Append(" FROM vw_ChallanRevenueReport Prop  Inner JOIN ").Append(msDataBaseName).Append("." & clsDataAccessFunctions.DBUser & "Person p ON Prop.ArchitectID=p.PersonId")
            ' The string filters share one pattern. "ALL", in any case, skips the filter. A value
            ' containing a comma goes through GetComma into an IN list. A single value is quoted
            ' with its apostrophes doubled. The default "BP" adds " AND PROP.CaseDept ='BP'".
            If Not UCase(sDeptNm) = "ALL" Then
                If InStr(1, sDeptNm, ",") > 0 Then
                    sDeptNm = GetComma(sDeptNm)
                    sSQL.Append(" AND PROP.CaseDept in (").Append(sDeptNm).Append(")")
                Else
                    sSQL.Append(" AND PROP.CaseDept ='").Append(Replace(sDeptNm, "'", "''")).Append("'")
                End If
            End If
            If Not UCase(psProposedProject) = "ALL" Then
                If InStr(1, psProposedProject, ",") > 0 Then
                    psProposedProject = GetComma(psProposedProject)
                    sSQL.Append(" AND PROP.ProposedProject in (").Append(psProposedProject).Append(")")
                Else
                    sSQL.Append(" AND PROP.ProposedProject ='").Append(Replace(psProposedProject, "'", "''")).Append("'")
                End If
            End If

            ' piPlotArea 1 keeps PlotArea up to 1000 and 2 keeps PlotArea above 1000; 0 or any
            ' other number adds no area filter.
            If Not piPlotArea = 0 Then
                If piPlotArea = 1 Then
                    sSQL.Append(" AND PlotArea <= 1000 ")
                ElseIf piPlotArea = 2 Then
                    sSQL.Append(" AND PlotArea > 1000 ")
                End If
            End If


            ' The default "RT" means the case-track filter applies unless the caller passes "ALL".
            If Not UCase(sCaseTrack) = "ALL" Then
                If InStr(1, sCaseTrack, ",") > 0 Then
                    sCaseTrack = GetComma(sCaseTrack)
                    sSQL.Append(" AND PROP.CaseTrack in (").Append(sCaseTrack).Append(")")
                Else
                    sSQL.Append(" AND PROP.CaseTrack ='").Append(Replace(sCaseTrack, "'", "''")).Append("'")
                End If
            End If
            If Not UCase(sCaseType) = "ALL" Then
                If InStr(1, sCaseType, ",") > 0 Then
                    sCaseType = GetComma(sCaseType)
                    sSQL.Append(" AND PROP.CaseType  in (").Append(sCaseType).Append(")")
                Else
                    sSQL.Append(" AND PROP.CaseType ='").Append(Replace(sCaseType, "'", "''")).Append("'")
                End If
            End If
            If Not UCase(sArea) = "ALL" Then
                If InStr(1, sArea, ",") > 0 Then
                    sArea = GetComma(sArea)
                    sSQL.Append(" AND PROP.AreaCode in (").Append(sArea).Append(")")
                Else
                    sSQL.Append(" AND PROP.AreaCode ='").Append(Replace(sArea, "'", "''")).Append("'")
                End If
            End If
            If Not UCase(sProposalType) = "ALL" Then
                If InStr(1, sProposalType, ",") > 0 Then
                    sProposalType = GetComma(sProposalType)
                    sSQL.Append(" AND PROP.ProposalType  in (").Append(sProposalType).Append(")")
                Else
                    sSQL.Append(" AND PROP.ProposalType ='").Append(Replace(sProposalType, "'", "''")).Append("'")
                End If
            End If
            ' The date column is chosen by iDateType, and every case also excludes rows whose
            ' PaymentDate equals '01/01/1900'. The CCDate case additionally requires a non-empty
            ' CCNo and a CCDATE other than '01/01/1900'. A DateType outside these four cases adds
            ' no date filter at all.
            Select Case iDateType
                Case DateType.ApprovalDate
                    sSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovalDate", " AND ", " BETWEEN ") & "  AND PaymentDate <> '01/01/1900' ")
                Case DateType.InwardDate
                    sSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN ") & "  AND PaymentDate <> '01/01/1900' ")
                Case DateType.CCDate
                    sSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "CCDate", " AND ", " BETWEEN ") & "    AND CCNo <> ''  AND CCDATE <>'01/01/1900'  AND PaymentDate <> '01/01/1900' ")
                Case DateType.ChallanDate
                    sSQL.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ") & " AND PaymentDate <> '01/01/1900'")
            End Select

            ' Grouping by p.Name is needed because every other select item is an aggregate; it
            ' gives one row per architect name, sorted by name.
            sSQL.Append(" Group By p.Name ").Append(" Order by p.Name")

            ' If building or running the query throws, the Catch logs the message and the function
            ' ends without a Return, so the caller receives Nothing.
            Return clsDataAccessFunctions.GetData(sSQL.ToString, , , "TCDataSource")

        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetArchitectRevenue", ex.Message)
        Finally
            sSQL = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Lists proposal rows from vw_ArchitectWiseSummaryReport for one architect type within an
    ''' inward-date range, optionally narrowed to one architect. The SQL text is built in the
    ''' dialect of the configured data source.
    ''' </summary>
    Public Function GetArchitectSummaryReport(ByVal Aid As Long, ByVal AType As Long, ByVal fromDt As String, ByVal ToDt As String) As DataSet
        Dim sSQL As String
        Try
            ' An empty fromDt becomes "1/1/1900". An empty ToDt becomes today's date as
            ' month/day/year without zero padding; for example, the fifth of March gives "3/5/"
            ' followed by the year.
            If fromDt = "" Then
                fromDt = "1/1/1900"
            End If
            If ToDt = "" Then
                ToDt = CStr(DateTime.Now.Month) + "/" + CStr(DateTime.Now.Day) + "/" + CStr(DateTime.Now.Year)
            End If
            ' The dates are placed inside single quotes in the SQL, so any apostrophe is doubled
            ' to stay part of the literal.
            fromDt = Replace(fromDt, "'", "''")
            ToDt = Replace(ToDt, "'", "''")
            Dim sDBType As String
            sDBType = UCase(DataAccess.clsDataAccessFunctions.GetDataSourceType)
            ' The Oracle text joins BCPNo and the inward date with || and TO_CHAR as DD/mm/YYYY.
            ' The other branch uses + and convert style 3 (dd/mm/yy). Otherwise both branches
            ' build the same query.
            If sDBType = "ORACLE" Then
                sSQL = "SELECT ProposalID, BCPNo||' /'||TO_CHAR(InwardDate,'DD/mm/YYYY') AS BCPNoInDt ,LocationName,ApplicantName,ArchitectName, ProposalStatus,AreaCode,"
                sSQL = sSQL & "PlotNo,FinalPlotNo,HissaNo, CTSNo, TikaNo, GutNo, CaseType "
                sSQL = sSQL & " FROM  vw_ArchitectWiseSummaryReport  WHERE  "
                ' Aid 0 returns every architect of type AType. Any other value adds an ArchitectID
                ' condition ahead of the date range.
                If Aid = 0 Then
                    sSQL = sSQL & "InwardDate between  '" & fromDt & "'  AND  '" & ToDt & "'  AND ArchitectType=" & AType & "  ORDER BY ArchitectName"
                Else
                    sSQL = sSQL & " ArchitectID=" & Aid & " AND  "
                    sSQL = sSQL & "InwardDate between  '" & fromDt & "'  AND  '" & ToDt & "'  AND ArchitectType=" & AType & "  ORDER BY ArchitectName"
                End If

                Return DataAccess.clsDataAccessFunctions.GetData(sSQL, , , "TCDataSource")
            Else
                sSQL = "SELECT ProposalID, BCPNo+' /'+convert(char(20),InwardDate,3) AS BCPNoInDt ,LocationName,ApplicantName,ArchitectName, ProposalStatus,AreaCode,"
                sSQL = sSQL & "PlotNo,FinalPlotNo,HissaNo, CTSNo, TikaNo, GutNo , CaseType "
                sSQL = sSQL & " FROM  vw_ArchitectWiseSummaryReport  WHERE  "
                If Aid = 0 Then
                    sSQL = sSQL & "InwardDate between  '" & fromDt & "'  AND  '" & ToDt & "'  AND ArchitectType=" & AType & "  ORDER BY ArchitectName"
                Else
                    sSQL = sSQL & " ArchitectID=" & Aid & " AND  "
                    sSQL = sSQL & "InwardDate between  '" & fromDt & "'  AND  '" & ToDt & "'  AND ArchitectType=" & AType & "  ORDER BY ArchitectName"
                End If

                Return DataAccess.clsDataAccessFunctions.GetData(sSQL, , , "TCDataSource")

            End If
        Catch ex As Exception
            ' On failure the message is logged and Nothing is returned.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetArchitectSummaryReport", ex.Message)
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Sums per-architect workload counters from VW_ArchitectWiseSummary. PreeApproval adds six
    ''' pre-approval totals and ConvertToMRTP adds four later-stage totals.
    ''' </summary>
    Public Function GetArchitectSummary(Optional ByVal ArchName As String = "", Optional ByVal ArchType As Long = -1, Optional ByVal pdtFromDate As DateTime = #1/1/1900#, Optional ByVal pdtToDate As DateTime = #1/1/1900#) As DataSet
        Dim sSQL As String
        Try
            ' "Where 1=1" lets each optional filter below start with "And" whether or not an
            ' earlier filter was added.
            sSQL = "Select ArchitectName, ArchitectID,RegistrationNo, RelievingDate, PersonClsID, PersonSubClsID, Sum (TotalInBox + TotalPending + Totalscrutinized + TotalDwgVerified + TotalDwgNotInFormat + TotalDwgRejected ) as PreeApproval, "
            sSQL = sSQL & " Sum (TotalInProcess + TotalRejected + TotalPlanApproved + TotalApproved ) as ConvertToMRTP "
            sSQL = sSQL & " From VW_ArchitectWiseSummary Where 1=1 "
            ' A non-blank name matches as a prefix, with the name trimmed and apostrophes doubled,
            ' for example "Ra" becomes LIKE 'Ra%'.
            If Not Trim(ArchName) = "" Then sSQL = sSQL & "And ArchitectName Like '" & Replace(ArchName.Trim, "'", "''") & "%' "
            ' ArchType -1 means no type filter. Any other value also requires PersonClsID 5
            ' together with that sub-class.
            If Not Trim(ArchType) = -1 Then sSQL = sSQL & " And PersonClsID=5 And PersonSubClsID=" & ArchType
            sSQL = sSQL & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN ")
            ' Every non-aggregated select column is listed in the GROUP BY so the sums are
            ' computed per architect record.
            sSQL = sSQL & " Group By ArchitectName, ArchitectID,RegistrationNo,RelievingDate,PersonClsID, PersonSubClsID  Order By ArchitectName"
            Return DataAccess.clsDataAccessFunctions.GetData(sSQL, , , "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetArchitectSummaryReport", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns every ELLANO_TemplateProposals column for one architect, adding the matching
    ''' Record$Location name as AreaName through AreaCode. The date filter applies to InwardDate,
    ''' and rows are ordered by ProposalID.
    ''' </summary>
    Public Function GetArchitectDetail(ByVal ArchID As Integer, Optional ByVal pdtFromDate As DateTime = #1/1/1900#, Optional ByVal pdtToDate As DateTime = #1/1/1900#) As DataSet
        Dim sSQL As String

        Try
            sSQL = "Select BP.* , RL.LocationName as AreaName from ELLANO_TemplateProposals BP Inner Join " & msDataBaseName & "." & DataAccess.clsDataAccessFunctions.DBUser & "Record$Location RL "
            ' ArchID is an Integer, so the IN list always holds exactly one value.
            sSQL = sSQL & "On RL.LocationID=BP.AreaCode Where ArchitectID in (" & ArchID & ")"
            sSQL = sSQL & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN ") & " Order By ProposalID"

            Return DataAccess.clsDataAccessFunctions.GetData(sSQL, , , "TCDataSource")
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetArchitectDetail", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs USP_TempJESummaryReport in the form suited to the configured data source. For a source
    ''' type other than SQL or ORACLE, neither case runs and the result is Nothing.
    ''' </summary>
    Public Function GetProposalSummaryReport(ByVal AreaCode As String, ByVal fromDt As String, ByVal ToDt As String, ByVal ipersonId As Integer) As DataSet

        Dim sSQL As String
        Dim dsSummary As DataSet = New DataSet
        Dim objdb As DataAccess.clsDataAccessFunctions
        Dim costParam As System.Data.SqlClient.SqlParameter

        Dim dbCmd As OracleCommand
        Dim objconn As OracleConnection
        Dim odReader As OracleDataReader

        Dim objDA As OracleDataAdapter
        Dim objDT As DataTable
        Dim objCmd As OracleCommand

        ' A VB array declared with (3) has four slots, 0 to 3, which are filled with PersonID,
        ' Areacode, frmDt and ToDt in that order.
        Dim costParamArray(3) As System.Data.SqlClient.SqlParameter
        Select Case UCase(DataAccess.clsDataAccessFunctions.GetDataSourceType)
            Case "SQL"
                objdb = New DataAccess.clsDataAccessFunctions
                costParam = New System.Data.SqlClient.SqlParameter("@PersonID", CType(ipersonId, Integer))
                costParamArray(0) = costParam
                costParam = New System.Data.SqlClient.SqlParameter("@Areacode", CType(AreaCode, String))
                costParamArray(1) = costParam
                ' An empty date string is sent as DBNull rather than as an empty string.
                costParam = IIf(fromDt = "", New System.Data.SqlClient.SqlParameter("@frmDt", DBNull.Value), New System.Data.SqlClient.SqlParameter("@frmDt", CType(fromDt, String)))
                costParamArray(2) = costParam
                costParam = IIf(ToDt = "", New System.Data.SqlClient.SqlParameter("@ToDt", DBNull.Value), New System.Data.SqlClient.SqlParameter("@ToDt", CType(ToDt, String)))
                costParamArray(3) = costParam
                Try
                    ' The result is assigned to the function name, so it is returned when the
                    ' Select Case ends. After a logged exception, Nothing is returned instead.
                    GetProposalSummaryReport = objdb.GetProcedureResult("USP_TempJESummaryReport", costParamArray, "TCDataSource")
                Catch ex As Exception
                    clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetArchitectSummaryReport", ex.Message)

                End Try

            Case "ORACLE"
                objconn = New OracleConnection
                dbCmd = New OracleCommand
                objDA = New OracleDataAdapter
                Try
                    ' The Oracle path substitutes the same defaults as GetArchitectSummaryReport,
                    ' so empty dates become "1/1/1900" and today as month/day/year.
                    If fromDt = "" Then
                        fromDt = "1/1/1900"
                    End If
                    If ToDt = "" Then
                        ToDt = CStr(DateTime.Now.Month) + "/" + CStr(DateTime.Now.Day) + "/" + CStr(DateTime.Now.Year)
                    End If
                    objDT = New DataTable
                    ' The connection string comes from the "ConnectionString" entry of the
                    ' TCDataSource configuration section, the same source name passed to GetData.
                    objconn.ConnectionString = System.Configuration.ConfigurationSettings.GetConfig("TCDataSource")("ConnectionString")

                    'Creating OracleCommands
                    objCmd = New OracleCommand
                    objCmd.Connection = objconn
                    objCmd.CommandText = "USP_TempJESummaryReport"
                    objCmd.CommandType = CommandType.StoredProcedure
                    ' The Oracle call passes only area code and dates, while the SQL path also
                    ' passes the person id.
                    objCmd.Parameters.Add(New OracleParameter("iAreacode", OracleType.VarChar)).Value = AreaCode
                    objCmd.Parameters.Add(New OracleParameter("ifrmDt", OracleType.VarChar)).Value = fromDt
                    objCmd.Parameters.Add(New OracleParameter("iToDt", OracleType.VarChar)).Value = ToDt

                    'Executing CommandObjects
                    objDA.SelectCommand = objCmd
                    ' Fill executes the procedure, opening and closing the connection itself
                    ' because it was left closed. This must finish before the separate query below
                    ' reads tmpProposalSummaryReports.
                    objDA.Fill(objDT)

                    ' "Order by 1" sorts on the first column of the table, whatever that column
                    ' is.
                    sSQL = "Select * From tmpProposalSummaryReports Order by 1"

                    Return DataAccess.clsDataAccessFunctions.GetData(sSQL.ToString, , , "TCDataSource")

                Catch ex As Exception
                    clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetArchitectSummaryReport", ex.Message)

                End Try
        End Select
    End Function

    ''' <summary>
    ''' Lists proposals from vw_ArchitectWiseSummaryReport with optional filters, where "ALL" or
    ''' "-1" disables a filter. Zone filters on WardID and ward filters on AreaCode, and list-valued
    ''' filters go through ToInListValues.
    ''' </summary>
    Public Function GetProposalTracking(Optional ByVal EEID As String = "-1", Optional ByVal DEID As String = "-1", Optional ByVal sPropTyp As String = "ALL", Optional ByVal sZone As String = "ALL", Optional ByVal sWard As String = "ALL", Optional ByVal pdtFromDate As DateTime = #1/1/1900#, Optional ByVal pdtToDate As DateTime = #1/1/1900#, Optional ByVal sBCPNO As String = "ALL", Optional ByVal DEOREDFlag As Integer = 0, Optional ByVal sCaseType As String = "ALL") As DataSet
        Dim DataSet As DataSet
        Dim sSQL As String
        Try

            sSQL = " Select proposalID, BCPNo, INWARDDATE, WARDID, AREACODE, PROPOSALTYPE, APPLICANTNAME, ArchitectName, LocationName, ProposalStatus, DEID, DEName, EEID, EENAME, CaseType" & _
                   " FROM  vw_ArchitectWiseSummaryReport  WHERE 1=1 "
            ' The date range is applied first; each later filter then starts with AND after "1=1".
            sSQL = sSQL & clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN ")
            If Not sZone = "ALL" Then sSQL = sSQL & " AND WardID IN (" & ToInListValues(sZone) & ")"
            If Not sWard = "ALL" Then sSQL = sSQL & " AND AreaCode IN (" & ToInListValues(sWard) & ")"
            If Not sPropTyp = "ALL" Then sSQL = sSQL & " AND PROPOSALTYPE='" & Replace(sPropTyp, "'", "''") & "'"
            If Not sCaseType = "ALL" Then sSQL = sSQL & " AND CaseType='" & Replace(sCaseType, "'", "''") & "'"
            If Not sBCPNO = "ALL" Then sSQL = sSQL & " AND BCPNo='" & Replace(sBCPNO, "'", "''") & "'"
            ' DEOREDFlag selects which officer list applies: 1 filters by DEID, 2 by EEID, and any
            ' other value applies neither, even when IDs are passed.
            If DEOREDFlag = 1 Then
                If Not DEID = "-1" Then sSQL = sSQL & " AND DEID IN (" & ToInListValues(DEID) & ")"
            End If
            If DEOREDFlag = 2 Then
                If Not EEID = "-1" Then sSQL = sSQL & " AND EEID In (" & ToInListValues(EEID) & ")"
            End If
            DataSet = DataAccess.clsDataAccessFunctions.GetData(sSQL.ToString, , , "TCDataSource")
            Return DataSet
        Catch ex As Exception
            ' On failure the message is logged and Nothing is returned.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.Report", "Reports", "GetProposalTracking", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Turns a comma list into SQL IN-list items. Each item is trimmed. Whole numbers with an
    ''' optional sign are kept bare. An item already wrapped in quotes whose inside holds only
    ''' doubled apostrophes is kept as is. Anything else is wrapped in quotes with its apostrophes
    ''' doubled. For example, "3, -7, A1, O'Neil, 'B''C'" becomes "3,-7,'A1','O''Neil','B''C'".
    ''' </summary>
    Private Shared Function ToInListValues(ByVal sList As String) As String
        Dim sItems As New System.Text.StringBuilder
        For Each sPart As String In sList.Split(","c)
            Dim sItem As String = sPart.Trim
            Dim lValue As Long
            ' The separator is added before every item except the first, so the result never has a
            ' leading or trailing comma.
            If sItems.Length > 0 Then sItems.Append(",")
            ' The invariant culture with only a leading sign allowed means "1.5", "1 000" or "+5 "
            ' are not bare numbers; the first two are quoted, while "+5" passes after trimming.
            If Long.TryParse(sItem, Globalization.NumberStyles.AllowLeadingSign, Globalization.CultureInfo.InvariantCulture, lValue) Then
                sItems.Append(sItem)
            ElseIf sItem.Length >= 2 AndAlso sItem.StartsWith("'") AndAlso sItem.EndsWith("'") AndAlso Not sItem.Substring(1, sItem.Length - 2).Replace("''", "").Contains("'") Then
                sItems.Append(sItem)
            Else
                ' An empty item, such as the one from an empty list or a doubled comma, ends up
                ' here and becomes ''.
                sItems.Append("'").Append(sItem.Replace("'", "''")).Append("'")
            End If
        Next
        Return sItems.ToString
    End Function

End Class
