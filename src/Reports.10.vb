' Builds and runs the reporting queries behind the Reports class and returns each result as a
' DataSet or DataTable. Most methods assemble SQL text by concatenation, prefixing table names
' with msDataBaseName or msTCDataBaseName plus DBUser, and pass it to GetData under the
' "TCDataSource" or "DataSource" configuration name. Strings spliced into that text go through
' RequireColumnName or RequireNumberList first, and DateTime values go through SqlDateText. The
' two NOC pendency methods branch on GetDataSourceType: SQL calls a stored procedure with nullable
' parameters, while ORACLE runs the procedure and then reads tmpProposalSummaryReports. Each query
' runs inside a Try whose Catch writes the message through ErrorLog, so a failure makes the
' function return Nothing instead of throwing.
Imports System.Data.OracleClient
Imports System.Data.SqlClient
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
Imports System.Configuration
Imports System.Text.RegularExpressions
Partial Public Class Reports

    ''' <summary>
    ''' Returns the trimmed name only if it is a plain identifier or a single dot-qualified one, so
    ''' "INWARDDATE" and "Prop.ProposalID" pass but "INWARDDATE DESC" or anything with spaces,
    ''' quotes or a second dot throws.
    ''' </summary>
    Private Shared Function RequireColumnName(ByVal psName As String) As String
        Dim lsName As String = Trim(psName)
        If Not Regex.IsMatch(lsName, "^[A-Za-z_][A-Za-z0-9_]*(\.[A-Za-z_][A-Za-z0-9_]*)?$") Then
            ' The parameter name in the exception is always "psSortOnColumn", whichever caller
            ' supplied the value.
            Throw New ArgumentException("Invalid column name.", "psSortOnColumn")
        End If
        Return lsName
    End Function

    ''' <summary>
    ''' Accepts one or more optionally negative integers separated by commas, with whitespace
    ''' allowed around them. For example, " 3, -1,7 " passes, while "3;1", an empty string or
    ''' Nothing throws. The input is returned unchanged, spaces included.
    ''' </summary>
    Private Shared Function RequireNumberList(ByVal psValues As String, ByVal psParamName As String) As String
        If psValues Is Nothing OrElse Not Regex.IsMatch(psValues, "^\s*-?\d+(\s*,\s*-?\d+)*\s*$") Then
            Throw New ArgumentException("Invalid numeric value.", psParamName)
        End If
        Return psValues
    End Function

    ''' <summary>
    ''' Formats with the invariant culture so the text does not depend on the server's regional
    ''' settings, for example #1/1/1900# becomes "19000101 00:00:00".
    ''' </summary>
    Friend Shared Function SqlDateText(ByVal pdtValue As DateTime) As String
        Return pdtValue.ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' This function will be used to get Plinth Nad Occupancy Details between two selected date with respect to certificate type.
    ''' </summary>
    ''' <param name="piIsCCGenerated">-1: Ignore  1: Generated 0:Pending</param>
    ''' <param name="piDateFlag">0: INWARDDATE 1: PCCDate</param>
    Public Function getPlinthAndOccupancyDetails(ByVal piCertificateType As String, Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psSortOnColumn As String = "INWARDDATE", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING, Optional ByVal piIsCCGenerated As Int16 = -1, Optional piDateFlag As Int16 = 0) As DataSet
        ' The date filter column is PCCDate when piDateFlag is 1 and INWARDDATE for any other
        ' value. A failed validation inside the Try is caught and logged like any other error, so
        ' the caller gets Nothing.
        Dim lcSQLQuery As New System.Text.StringBuilder()
        Try
            lcSQLQuery.Append(" select BCPNO,INWARDDATE,Prop.ProposalID as ProposalID,ParentProposalID, PCCNo, PCCDate, CertificateType, ApplicationType, PartNo, PartDesc, ")
            lcSQLQuery.Append(" ArchitectTypeName,PlotArea,OwnerFName,OwnerMName,OwnerLName,TempNo,PlotNo,FinalPlotNo,HissaNo,CTSNO,TikaNO,GutNo, ApplicantName, ")
            lcSQLQuery.Append(" Prop.TotalFSI as  FSI,Sanc.Tenaments,Sanc.ResidentialArea,Sanc.NonResidentialArea,Sanc.ProfOffices,Sanc.Offices,Sanc.Shops,Sanc.Units,LOCATIONNAME,LOCATIONSHORTNAME,CERT.PlinthArea ")
            ' Locations are matched through the WHERE clause on AREACODE = LOCATIONID. Sanctions
            ' are outer-joined on the parent proposal, so proposals without a sanction still
            ' appear with null Sanc columns.
            lcSQLQuery.Append(" From ").Append(msDataBaseName).Append("." & DBUser & "Record$Location REL, ").Append(msTCDataBaseName).Append("." & DBUser & "BPPMC_TEMPLATEPROPOSALS PROP ").Append("  INNER JOIN ").Append(msTCDataBaseName).Append("." & DBUser & "BPPMC_PlintCertificate CERT ON PROP.ProposalID = CERT.ProposalID ").Append(" LEFT OUTER JOIN ").Append(msTCDataBaseName).Append("." & DBUser & "BPPMC_TemplateSanctions SANC on PROP.ParentProposalID = SANC.ProposalID ").Append(" Where PROP.AREACODE = REL.LOCATIONID AND CertificateType = ").Append(RequireNumberList(piCertificateType, "piCertificateType"))

            If Len(Trim(pdtFromDate)) = 0 Then pdtFromDate = #1/1/1900#

            If Len(Trim(pdtToDate)) = 0 Then pdtToDate = Now()

            ' #1/1/1900# is the default for pdtToDate and means "up to now". A caller wanting an
            ' explicit end date must pass something else.
            If pdtToDate = #1/1/1900# Then pdtToDate = Now()

            ' -1 adds no filter. 1 keeps rows whose trimmed PCCNo is non-empty, and any other
            ' value, such as 0, keeps rows whose trimmed PCCNo is empty.
            If piIsCCGenerated <> -1 Then
                If piIsCCGenerated = 1 Then
                    lcSQLQuery.Append(" AND LTRIM(RTRIM(PCCNo)) <> '' ")
                Else
                    lcSQLQuery.Append(" AND LTRIM(RTRIM(PCCNo)) = '' ")
                End If
            End If

            If piDateFlag = 1 Then
                lcSQLQuery.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "PCCDate", " AND ", " BETWEEN "))
            Else
                lcSQLQuery.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "INWARDDATE", " AND ", " BETWEEN "))
            End If

            ' A blank sort column skips ORDER BY entirely. Otherwise the name is validated before
            ' it is spliced, since it cannot be passed as a parameter.
            If Len(Trim(psSortOnColumn)) > 0 Then
                Dim lsSortColumn As String = RequireColumnName(psSortOnColumn)
                ' Any SortBy other than ASCENDING produces DESC.
                If SortBy = SortOrd.ASCENDING Then
                    lcSQLQuery.Append(" order by " & lsSortColumn & " ASC ")
                Else
                    lcSQLQuery.Append(" order by  " & lsSortColumn & " DESC ")
                End If
            End If

            ' Reads from the "TCDataSource" connection, because the template tables live in
            ' msTCDataBaseName.
            Return GetData(lcSQLQuery.ToString(), "", Nothing, "TCDataSource")

        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "getPlinthAndOccupancyDetails", ex.Message)
        Finally
            lcSQLQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Empty date strings mean "no bound". On SQL they become DBNull parameters. On ORACLE they are
    ''' replaced by 1/1/1900 and today's date before the call. Any data source type other than SQL
    ''' or ORACLE matches no Case, and the function returns Nothing.
    ''' </summary>
    Public Function NocPendencyReport(ByVal fromDt As String, ByVal ToDt As String) As DataSet

        Dim dsProAbstractReport As New DataSet
        Dim lcDataAccessFun As clsDataAccessFunctions
        Dim parameters() As SqlParameter
        Dim lcSQLQuery As String
        Dim lcOracleCommand As OracleCommand
        Dim lcOracleConnection As OracleConnection

        Select Case UCase(clsDataAccessFunctions.GetDataSourceType())

            Case "SQL"
                lcDataAccessFun = New clsDataAccessFunctions
                Dim SQLParams(1) As SqlParameter

                ' IIf evaluates both branches, so both SqlParameter objects are built and only the
                ' chosen one is kept.
                SQLParams(0) = IIf(fromDt = "", New SqlParameter("@frmDt", DBNull.Value), New SqlParameter("@frmDt", fromDt))
                SQLParams(1) = IIf(ToDt = "", New SqlParameter("@ToDt", DBNull.Value), New SqlParameter("@ToDt", ToDt))

                parameters = SQLParams
                Try
                    NocPendencyReport = lcDataAccessFun.GetProcedureResult("USP_GetNOCPendencyReport", parameters, "TCDataSource")

                Catch Excep As Exception
                    ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "NocPendencyReport", Excep.Message)
                End Try

            Case "ORACLE"
                lcOracleConnection = New OracleConnection()
                lcOracleCommand = New OracleCommand()
                Dim da As OracleDataAdapter = New OracleDataAdapter()
                Dim lcDate As String()


                Try

                    ' The Oracle procedure takes the dates as VarChar text, so defaults are
                    ' substituted here as strings rather than nulls.
                    If fromDt = "" Then
                        fromDt = "1/1/1900"
                    End If

                    ' Builds today's date as month/day/year with no zero padding, since the
                    ' integer parts are converted to strings and joined with String.Concat.
                    If ToDt = "" Then
                        lcDate = New String(4) {}
                        lcDate(0) = Date.Now.Month
                        lcDate(1) = "/"
                        lcDate(2) = Date.Now.Day
                        lcDate(3) = "/"
                        lcDate(4) = Date.Now.Year

                        ToDt = String.Concat(lcDate)
                    End If
                    Dim dt As DataTable = New DataTable()
                    ' The connection string is read from the "ConnectionString" entry of the
                    ' "TCDataSource" configuration section. Fill opens and closes the connection
                    ' itself because it is left closed here.
                    lcOracleConnection.ConnectionString = ConfigurationSettings.GetConfig("TCDataSource")("ConnectionString")
                    Dim lccmd As OracleCommand = New OracleCommand()

                    lccmd.Connection = lcOracleConnection
                    lccmd.CommandText = "USP_GetNOCPendencyReport"
                    lccmd.CommandType = CommandType.StoredProcedure

                    lccmd.Parameters.Add(New OracleParameter("ifrmDt", OracleType.VarChar)).Value = fromDt
                    lccmd.Parameters.Add(New OracleParameter("iToDt", OracleType.VarChar)).Value = ToDt

                    da.SelectCommand = lccmd
                    da.Fill(dt)

                    ' The returned report comes from tmpProposalSummaryReports, ordered by its
                    ' first column, not from the table the adapter filled.
                    lcSQLQuery = "Select * From tmpProposalSummaryReports Order by 1"
                    NocPendencyReport = GetData(lcSQLQuery.ToString(), "", Nothing, "TCDataSource")

                Catch Excep As Exception
                    ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "NocPendencyReport", Excep.Message)
                End Try
        End Select

    End Function

    ''' <summary>
    ''' Follows the same SQL and ORACLE branching and date defaults as NocPendencyReport but returns
    ''' only the first table. On ORACLE it reads the same tmpProposalSummaryReports table as that
    ''' method.
    ''' </summary>
    Public Function NocPendencyAbstractReport(ByVal fromDt As String, ByVal ToDt As String) As DataTable

        Dim dsProAbstractReport As New DataSet
        Dim lcDataAccessFun As clsDataAccessFunctions
        Dim parameters() As SqlParameter
        Dim lcSQLQuery As String
        Dim lcOracleCommand As OracleCommand
        Dim lcOracleConnection As OracleConnection

        Select Case UCase(clsDataAccessFunctions.GetDataSourceType())

            Case "SQL"
                lcDataAccessFun = New clsDataAccessFunctions
                Dim SQLParams(1) As SqlParameter

                SQLParams(0) = IIf(fromDt = "", New SqlParameter("@frmDt", DBNull.Value), New SqlParameter("@frmDt", fromDt))
                SQLParams(1) = IIf(ToDt = "", New SqlParameter("@ToDt", DBNull.Value), New SqlParameter("@ToDt", ToDt))

                parameters = SQLParams
                Try
                    NocPendencyAbstractReport = lcDataAccessFun.GetProcedureResult("USP_NocPendencyAbstract", parameters, "TCDataSource").Tables(0)
                Catch Excep As Exception
                    ' Errors here are logged under the method name "NocPendencyReport", so log
                    ' entries from both NOC methods share that name.
                    ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "NocPendencyReport", Excep.Message)
                End Try

            Case "ORACLE"
                lcOracleConnection = New OracleConnection()
                lcOracleCommand = New OracleCommand()
                Dim da As OracleDataAdapter = New OracleDataAdapter()
                Dim lcDate As String()

                Try

                    If fromDt = "" Then
                        fromDt = "1/1/1900"
                    End If

                    If ToDt = "" Then
                        lcDate = New String(4) {}
                        lcDate(0) = Date.Now.Month
                        lcDate(1) = "/"
                        lcDate(2) = Date.Now.Day
                        lcDate(3) = "/"
                        lcDate(4) = Date.Now.Year

                        ToDt = String.Concat(lcDate)
                    End If
                    Dim dt As DataTable = New DataTable()
                    lcOracleConnection.ConnectionString = ConfigurationSettings.GetConfig("TCDataSource")("ConnectionString")
                    Dim lccmd As OracleCommand = New OracleCommand()

                    lccmd.Connection = lcOracleConnection
                    lccmd.CommandText = "USP_NocPendencyAbstract"
                    lccmd.CommandType = CommandType.StoredProcedure

                    lccmd.Parameters.Add(New OracleParameter("ifrmDt", OracleType.VarChar)).Value = fromDt
                    lccmd.Parameters.Add(New OracleParameter("iToDt", OracleType.VarChar)).Value = ToDt

                    da.SelectCommand = lccmd
                    da.Fill(dt)

                    lcSQLQuery = "Select * From tmpProposalSummaryReports Order by 1"
                    NocPendencyAbstractReport = GetData(lcSQLQuery.ToString(), "", Nothing, "TCDataSource").Tables(0)
                Catch Excep As Exception
                    ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "NocPendencyReport", Excep.Message)
                End Try
        End Select

    End Function

    ''' <summary>
    ''' Gives one row per LocationName and AreaCode with per-designation counts summed over
    ''' VW_PendingProposals. Total is the sum of the seven sums, so a location with CLERK 2, AEJE 1
    ''' and zeros elsewhere gets Total 3.
    ''' </summary>
    Public Function GetPendingProposalReport() As DataSet
        Dim lcSQLQuery As New System.Text.StringBuilder()
        Try

            ' No date or area filter is applied here, so every row of the view is aggregated.
            lcSQLQuery.Append(" SELECT  LocationName, AreaCode , ").Append(" sum(CLERK) as CLERK , ").Append(" sum(AEJE) as AEJE , ").Append(" sum(DCRCell) as DCRCell , ").Append(" sum(ATPO) as ATPO , ").Append(" sum(TPO) as TPO ,").Append(" sum(AC) as AC ,").Append(" sum(COMM) as COMM ,").Append(" (sum(TPO) + sum(CLERK) + sum(AEJE) + sum(DCRCell) + sum(ATPO) + sum(AC) + sum(COMM)) as Total  ").Append(" FROM VW_PendingProposals where 1=1 ")
            lcSQLQuery.Append(" GROUP BY LocationName, AREACODE ORDER BY AREACODE ")

            Return GetData(lcSQLQuery.ToString(), "", Nothing, "DataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetPendingProposalReport", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A value of -1 for area or ward means no filter on it. piBuiltupArea is applied only for
    ''' TORDAVEX.
    ''' </summary>
    Public Function GetPendencyProposal(Optional ByVal pdtFromDate As DateTime = #1/1/1900#, Optional ByVal pdtToDate As DateTime = #1/1/1900#, Optional ByVal psOrgShortName As String = "", Optional ByVal piAreaCode As Integer = -1, Optional ByVal piWardID As Integer = -1, Optional ByVal piBuiltupArea As Integer = 0) As DataSet

        ' The INWARDDATE range is always applied. With both defaults left at #1/1/1900#, the range
        ' is "19000101 00:00:00" to the same instant.
        Dim lcSQLQuery As New System.Text.StringBuilder()
        Try
            ' TALVALIX gets a five-designation layout. Every other organisation gets the
            ' ten-designation layout with WardID, so the columns returned depend on this name.
            If psOrgShortName = "TALVALIX" Then
                lcSQLQuery.Append(" SELECT  LocationName, AreaCode ,CLERKID, JEID, DEID, DYCEID, CEID , ").Append(" sum(CLERK) as CLERK , ").Append(" sum(JE) as JE , ").Append(" sum(DE) as DE , ").Append(" sum(DYCE) as DYCE ,").Append(" sum(CE) as CE ,").Append(" (sum(CLERK) + sum(JE) + sum(DE) + sum(DYCE) +  sum(CE)) as Total  ").Append(" FROM VW_PendingProposals where 1=1 ")
                ' Dates are inserted as the fixed "yyyyMMdd HH:mm:ss" text from SqlDateText inside
                ' quotes.
                lcSQLQuery.Append(" AND INWARDDATE BETWEEN '" & SqlDateText(pdtFromDate) & "' AND '" & SqlDateText(pdtToDate) & "' ")
                ' Only values above -1 filter, so 0 is a real area code while -1, or any lower
                ' value, means no filter. The same rule holds for ward.
                If piAreaCode > -1 Then
                    lcSQLQuery.Append(" AND AreaCode = " & piAreaCode & " ")
                End If
                If piWardID > -1 Then
                    lcSQLQuery.Append(" AND WardID =" & piWardID & " ")
                End If
                lcSQLQuery.Append(" GROUP BY LocationName, AREACODE , CLERKID, JEID, DEID,  DYCEID, CEID ORDER BY AREACODE ")
            Else
                lcSQLQuery.Append(" SELECT  LocationName, AreaCode, WardID, CLERKID, MSID ,JEID, AEID, DYCPID, DYCEID, ATPOID, DYCOID, CEID, COID, ").Append(" sum(CLERK) as CLERK , ").Append(" sum(MS) as MS , ").Append(" sum(JE) as JE , ").Append(" sum(AE) as AE , ").Append(" sum(DYCP) as DYCP ,").Append(" sum(DYCE) as DYCE ,").Append(" sum(ATPO) as ATPO ,").Append(" sum(DYCO) as DYCO ,").Append(" sum(CE) as CE ,").Append(" sum(CO) as CO ,").Append(" (sum(CLERK) + sum(MS) + sum(JE) + sum(AE) + sum(DYCP) + sum(DYCO) + sum(ATPO) + sum(CE) + sum(CO) + sum(DYCE)) as Total  ").Append(" FROM VW_PendingProposals where 1=1 ")
                lcSQLQuery.Append(" AND INWARDDATE BETWEEN '" & SqlDateText(pdtFromDate) & "' AND '" & SqlDateText(pdtToDate) & "' ")
                If piAreaCode > -1 Then
                    lcSQLQuery.Append(" AND AreaCode = " & piAreaCode & " ")
                End If
                If piWardID > -1 Then
                    lcSQLQuery.Append(" AND WardID =" & piWardID & " ")
                End If

                ' Built-up area is filtered only for TORDAVEX: 1 keeps rows with BuiltUpArea up to
                ' 200, 2 keeps rows above 200, and any other value adds nothing.
                If psOrgShortName = "TORDAVEX" Then
                    If piBuiltupArea > 0 Then
                        If piBuiltupArea = 1 Then
                            lcSQLQuery.Append(" AND BuiltUpArea <= 200  ")
                        ElseIf piBuiltupArea = 2 Then
                            lcSQLQuery.Append(" AND BuiltUpArea > 200  ")
                        End If
                    End If
                End If

                ' Grouping includes every designation ID column and locatedAt, so one location can
                ' yield several rows, ordered by ward and then locatedAt.
                lcSQLQuery.Append(" GROUP BY WardID, LocationName, AREACODE , CLERKID, MSID ,JEID, AEID, DYCPID, DYCEID, ATPOID, DYCOID, CEID, COID,locatedAt ORDER BY WardID,locatedAt ")
            End If

            Return GetData(lcSQLQuery.ToString(), "", Nothing, "DataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetPendencyProposal", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Lists proposals currently held by one designation in one area, with the person targeted at
    ''' the message's latest flow step. Unlike GetPendencyProposal, -1 is not treated as "no
    ''' filter": the designation and area comparisons are always added. miWardID is compared with
    ''' PROP.AreaCode.
    ''' </summary>
    Public Function GetDesignationWisePendencyProposal(Optional ByVal pdtFromDate As DateTime = #1/1/1900#, Optional ByVal pdtToDate As DateTime = #1/1/1900#, Optional ByVal miDesgID As Integer = -1, Optional ByVal miWardID As Integer = -1, Optional ByVal msProposalStatus As String = "3") As DataSet

        Dim lcSQLQuery As New System.Text.StringBuilder()
        Try

            ' The subquery keeps only Message_Flow_Target rows whose FlowID is the highest for
            ' that message. TargetPostId > 0 drops rows without a post, and msProposalStatus is
            ' validated as a number list before it fills the NOT IN clause.
            lcSQLQuery.Append(" SELECT  MFT.TargetPostID, Msg.MsgID, p.Name, PROP.PlotNo, PROP.ApplicantName, PROP.ProposalType, InwardDate, TempNo, BCPNo ,ArchitectTypeName, CaseType, RevNo, Dsg.DesignationName ") _
              .Append(" From " & msTCDataBaseName & "." & DBUser & "BPPMC_TEMPLATEPROPOSALS PROP ") _
              .Append(" Inner Join " & msDataBaseName & "." & DBUser & "Message Msg On PROP.DOCID=Msg.MsgID  ") _
              .Append(" Inner Join " & msDataBaseName & "." & DBUser & "Designation Dsg On Dsg.DesignationID=Msg.CurrentDesignationID  ") _
              .Append(" Inner Join " & msDataBaseName & "." & DBUser & "Message_Flow_Target MFT on MSG.MSGID=MFT.MSGID  ") _
              .Append(" Inner Join " & msDataBaseName & "." & DBUser & "Person P On P.PostID = MFT.TargetPostID  ") _
              .Append(" Where MFT.FLOWID IN ( select Top 1 (FlowID) From " & msDataBaseName & "." & DBUser & "Message_Flow_Target MT ") _
              .Append(" Where MT.MSGID=msg.MSGID Order By FlowID DESC) ") _
              .Append(" And  TargetPostId > 0 And Msg.CurrentDesignationID=" & miDesgID & " And PROP.AreaCode=" & miWardID & " And Proposalstatus not in (").Append(RequireNumberList(msProposalStatus, "msProposalStatus")).Append(")")
            ' Results are ordered by inward date, oldest first, and run against the "DataSource"
            ' connection.
            lcSQLQuery.Append(" AND PROP.INWARDDATE BETWEEN '" & SqlDateText(pdtFromDate) & "' AND '" & SqlDateText(pdtToDate) & "' Order By INWARDDATE ")

            Return GetData(lcSQLQuery.ToString(), "", Nothing, "DataSource")
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.Reports", "clsReports", "GetDesignationWisePendencyProposal", ex.Message)
        End Try
    End Function

End Class
