' Builds report SQL as text and runs it through GetData against the "TCDataSource" source,
' returning DataSets. GetStatus puts together one SELECT whose columns are scalar subqueries
' produced by GetSqlQuery. Those subqueries refer to the OrgPerson alias that only the outer query
' defines. GetChallanRevenue builds a month-grouped query over a view, adding optional filters,
' and GetComma turns comma lists into quoted IN lists. csMergeTable flattens child rows and their
' parent rows into one new table. On an exception the public methods log it with ErrorLog and
' return Nothing, because the function result is never assigned.
Imports RALNETEC.Verification
Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
Imports System.Data
Imports System.Text
Imports System.Data.OracleClient

Partial Public Class Reports

#Region "Class Level Variables"

#End Region

#Region "GetOtherReports"


#Region "Status Report"

    '*******************************************************************************************************
    'Added on	:25/05/2010
    'Overloads	:0
    'Arguments	:piPersonID:long
    ' msCaseDept: String
    ' mdFromDate: Date
    ' mdToDate : Date
    'Returns	:Dataset
    'Purpose	:Fetches the in-process, outward and approved case counts
    '*******************************************************************************************************
    Public Function GetStatus(ByVal piPersonID As Long, Optional ByVal msCaseDept As String = "BP", Optional ByVal mdFromDate As Date = #1/1/1900#, Optional ByVal mdToDate As Date = #1/1/1900#) As DataSet
        Dim lsb As New StringBuilder
        Try

            If Len("" & Trim(mdFromDate)) = 0 Then
                mdFromDate = #1/1/1900#
            End If

            If Len("" & Trim(mdToDate)) = 0 Then
                mdToDate = Now
            End If

            ' A 1/1/1900 end date, which is also the parameter default, means no end date was
            ' given, so the range is closed at the current time. A 1/1/1900 start date is passed
            ' through unchanged as an open start.
            If mdToDate = #1/1/1900# Then
                mdToDate = Now
            End If
            ' Each column is a subquery that counts messages for one mode and track. Modes 1 and 2
            ' run once for each of RT, FT and OC, and modes 3 and 4 ignore the track, so an empty
            ' string is passed for it. Every subquery is correlated through OrgPerson, so the
            ' outer FROM below is required for any of them to work.
            lsb.Append(" SELECT " & vbTab & "( ").Append(GetSqlQuery(1, "RT", msCaseDept, mdFromDate, mdToDate)).Append(") as RegularTrackInProcess ")
            lsb.Append(" , ( ").Append(GetSqlQuery(1, "FT", msCaseDept, mdFromDate, mdToDate)).Append(") as FastTrackInProcess ")
            lsb.Append(" , ( ").Append(GetSqlQuery(1, "OC", msCaseDept, mdFromDate, mdToDate)).Append(") as OldCaseInProcess ")

            lsb.Append(" , ( ").Append(GetSqlQuery(2, "RT", msCaseDept, mdFromDate, mdToDate)).Append(") as RegularTrackOutWard ")
            lsb.Append(" , ( ").Append(GetSqlQuery(2, "FT", msCaseDept, mdFromDate, mdToDate)).Append(") as FastTrackOutWard ")
            lsb.Append(" , ( ").Append(GetSqlQuery(2, "OC", msCaseDept, mdFromDate, mdToDate)).Append(") as OldCaseOutWard ")

            lsb.Append(" , ( ").Append(GetSqlQuery(3, "", msCaseDept, mdFromDate, mdToDate)).Append(") as Approved ")
            lsb.Append(" , ( ").Append(GetSqlQuery(4, "", msCaseDept, mdFromDate, mdToDate)).Append(") as AllApproved ")

            ' The person filter gives one row for a matching ID and no rows otherwise. piPersonID
            ' is a Long, so it is appended as a bare number without quotes.
            lsb.Append(" From ").Append(msDataBaseName & "." & DBUser & "OrgPerson__Info  OrgPerson ").Append(" WHERE ").Append(" OrgPerson.ID = ").Append(piPersonID)
            GetStatus = GetData(lsb.ToString, "", Nothing, "TCDataSource")
        Catch oException As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetStatus", oException.Message)
        Finally
            ' Setting the builder to Nothing only drops the local reference, and it runs on both
            ' the success and the error path.
            lsb = Nothing
        End Try
    End Function


    '*******************************************************************************************************
    'Added on	:3/7/2010
    'Overloads	:0
    'Arguments	:aiProcessOutwardApproved: byte
    ' psCaseTrack: String 
    ' msCaseDept: String
    ' mdFromDate: Date
    ' mdToDate : Date
    'Returns	:String
    'Purpose	: This function create sqlQuery to Get Status
    ' aiProcessOutwardApproved = 1 -> Process
    ' aiProcessOutwardApproved = 2 -> OutWard
    ' aiProcessOutwardApproved = 3 -> Approved
    ' aiProcessOutwardApproved = 4 -> OutWard + Approved
    '*******************************************************************************************************
    Private Function GetSqlQuery(ByVal aiProcessOutwardApproved As Byte, _
                            ByVal psCaseTrack As String, _
                            Optional ByVal msCaseDept As String = "BP", _
                            Optional ByVal mdFromDate As Date = #1/1/1900#, _
                            Optional ByVal mdToDate As Date = #1/1/1900#) As String

        Dim lsb As New StringBuilder
        Try
            ' The base query counts Msg.MsgId over the joined rows, so a message with several
            ' matching flow or target rows is counted once per row. Proposals are tied to messages
            ' by DocID, the department value has its quotes doubled, and the class, subclass, type
            ' and subtype ids are fixed. MT is joined on both MsgID and FlowId so that targets
            ' line up with their own flow. The returned text uses OrgPerson without defining it,
            ' so it only runs as a subquery inside GetStatus.
            lsb.Append("SELECT ").Append(" count(Msg.MsgId) ").Append(" FROM  ").Append(msTCDataBaseName & "." & DBUser & "BPPMC_TemplateProposals PROP, ").Append(msDataBaseName & "." & DBUser & "Message Msg  INNER JOIN " & msDataBaseName & "." & DBUser & "Message$Document MsgDocument ON Msg.MsgId = MsgDocument.DocId  ").Append(" LEFT OUTER JOIN  " & msDataBaseName & "." & DBUser & "Message_Flow MF ON Msg.MsgID = MF.MsgID ").Append(" LEFT OUTER JOIN  " & msDataBaseName & "." & DBUser & "OrgPerson__Info OrgP ON Msg.MsgSrcId = OrgP.Id  ").Append(" LEFT OUTER JOIN  " & msDataBaseName & "." & DBUser & "Message_Flow_Target MT ON Msg.MsgID = MT.MsgID  ").Append(" AND MF.FlowId = MT.FlowId  ").Append(" WHERE ").Append(" PROP.DocID = msg.msgID ").Append(" AND PROP.CaseDept = '" & Replace(msCaseDept, "'", "''") & "'").Append(" AND MsgClsId = 6  ").Append(" AND MsgSubClsId = 1   ").Append(" AND Msg.MsgTypId = 3 ").Append(" AND Msg.MsgSubTypId = 0 ")


            ' The mode blocks are separate Ifs, but the values never overlap, so at most one block
            ' applies. Any value other than 1 to 4 leaves only the base filters. Mode 1 counts
            ' in-process cases: state 1 or 2, an active responder, the person as target, and the
            ' inward date inside the range.
            If aiProcessOutwardApproved = 1 Then ' ProcessCase
                lsb.Append(" AND Msg.State IN (1,2)  ").Append(" AND MT.ResponderActive IN ('1', '2') ")
                lsb.Append(" AND PROP.CaseTrack = '").Append(Replace(psCaseTrack, "'", "''")).Append("' ")
                lsb.Append(" AND MT.TargetId = OrgPerson.ID ")
                lsb.Append(clsEnums.GetDateRangeFilteration(mdFromDate, mdToDate, " MF.InwardDate ", " AND ", " BETWEEN "))


            End If

            ' Mode 2 counts outward cases: any state except 3, the person as source of a flow, and
            ' the outward date inside the range.
            If aiProcessOutwardApproved = 2 Then  'OutWard
                lsb.Append(" AND Msg.State NOT IN (3)  ").Append(" AND MF.MsgFlowSrcId = OrgPerson.ID  ")
                lsb.Append(" AND PROP.CaseTrack = '").Append(Replace(psCaseTrack, "'", "''")).Append("' ")
                lsb.Append(clsEnums.GetDateRangeFilteration(mdFromDate, mdToDate, " MF.OutwardDate ", " AND ", " BETWEEN "))
            End If

            ' Mode 3 counts approved cases (state 3) whose flow the person sourced, filtered on
            ' the proposal approval date. It has no track condition.
            If aiProcessOutwardApproved = 3 Then  'Approved
                lsb.Append(" AND Msg.State IN (3)  ").Append(" AND MF.MsgFlowSrcId = OrgPerson.ID  ")
                lsb.Append(clsEnums.GetDateRangeFilteration(mdFromDate, mdToDate, " PROP.ApprovalDate ", " AND ", " BETWEEN "))
            End If

            ' Mode 4 has no OrgPerson condition, so AllApproved is the same for every person. It
            ' counts state 3 messages with an active responder in the approval date range.
            If aiProcessOutwardApproved = 4 Then  'OutWard(All) + Approved
                lsb.Append("  AND Msg.State IN (3)   ").Append(" AND MT.ResponderActive IN ('1', '2') ")
                lsb.Append(clsEnums.GetDateRangeFilteration(mdFromDate, mdToDate, " PROP.ApprovalDate ", " AND ", " BETWEEN "))
            End If

            Return lsb.ToString
        Catch oException As Exception
            ' This is logged under the name GetSqlQueryForStatus. On failure the function returns
            ' Nothing, and GetStatus then appends nothing in that column's place.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetSqlQueryForStatus", oException.Message)
        Finally
            lsb = Nothing
        End Try
    End Function

#End Region

#Region "Challan Revenue Report"
    '*******************************************************************************************************
    'Added on	:13/05/2013
    'Overloads	:0
    'Returns	:Dataset
    'Purpose	:GetChallanRevenue
    '*******************************************************************************************************

    Public Function GetChallanRevenue(Optional ByVal sDeptNm As String = "BP", Optional ByVal sCaseTrack As String = "RT", Optional ByVal sCaseType As String = "ALL", Optional ByVal sArea As String = "ALL", Optional ByVal sProposalType As String = "ALL", Optional ByVal iDateType As DateType = DateType.ChallanDate, Optional ByVal pdtFromDate As Date = #1/1/2004#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psbudgethead As String = "NA", Optional ByVal piPlotArea As Integer = 0, Optional ByVal piPlotSize As Integer = 1000, Optional ByVal psProposedProject As String = "ALL", Optional ByVal psChallanType As String = "ALL") As DataSet


        Dim lsb As New StringBuilder
        Try


            Dim sSql As String
            Dim i As Integer

            ' psbudgethead is a comma list of head codes, and "NA" means no revenue columns. Each
            ' code is compared against the integer value of a ChallanRevenueHead member. A
            ' matching code adds a summed column with nulls turned into 0, and an unknown code
            ' adds nothing. For example, the ForesAmount and OtherAmount codes give the RI23 and
            ' RI23C columns.
            If psbudgethead <> "NA" Then
                lsb.Append(" Select MonthYear,MonthYearInt, ")
                Dim arrsent
                arrsent = Split(psbudgethead, ",")
                For i = 0 To UBound(arrsent)

                    Select Case CStr(arrsent(i))
                        Case CInt(Verification.ChallanRevenueHead.ForesAmount)
                            lsb.Append(" isnull(sum(RI23),0) as RI23 , ")
                        Case CInt(Verification.ChallanRevenueHead.ARAMount)
                            lsb.Append(" isnull(sum(RI23A),0) as RI23A, ")
                        Case CInt(Verification.ChallanRevenueHead.DevelpomentChargesAmount)
                            lsb.Append(" isnull(sum(RI23B),0) as RI23B, ")
                        Case CInt(Verification.ChallanRevenueHead.OtherAmount)
                            lsb.Append(" isnull(sum(RI23C),0) as RI23C, ")
                    End Select

                Next
            Else
                lsb.Append(" Select MonthYear,MonthYearInt, ")
            End If

            ' Every appended column ends in a comma. Trim removes the trailing space first, and
            ' TrimEnd then removes the comma, so "Select MonthYear,MonthYearInt,
            ' isnull(sum(RI23),0) as RI23 ," ends at "as RI23" before FROM is added.
            sSql = lsb.ToString.Trim
            sSql = sSql.TrimEnd(",")

            ' The builder is started again from the trimmed text, because the cleaned select list
            ' has to come before the FROM clause.
            lsb = New StringBuilder
            lsb.Append(sSql)
            ' "where 1=1" lets every optional filter below begin with AND, whether or not an
            ' earlier one was added.
            lsb.Append(" FROM vw_ChallanRevenueReport Prop where 1=1 ")


            ' This pattern repeats for each list filter. "ALL" in any letter case skips the
            ' filter. A value containing a comma becomes an IN list through GetComma, so "BP,TP"
            ' gives CaseDept in ('BP','TP'). Any other value is compared for equality, with its
            ' quotes doubled.
            If UCase(sDeptNm) <> "ALL" Then
                If InStr(1, sDeptNm, ",") > 0 Then
                    sDeptNm = GetComma(sDeptNm)
                    lsb.Append(" AND PROP.CaseDept in (").Append(sDeptNm).Append(")")
                Else
                    lsb.Append(" AND PROP.CaseDept ='").Append(Replace(sDeptNm, "'", "''")).Append("'")
                End If
            End If

            If UCase(psProposedProject) <> "ALL" Then
                If InStr(1, psProposedProject, ",") > 0 Then
                    psProposedProject = GetComma(psProposedProject)
                    lsb.Append(" AND PROP.ProposedProject in (").Append(psProposedProject).Append(")")
                Else
                    lsb.Append(" AND PROP.ProposedProject ='").Append(Replace(psProposedProject, "'", "''")).Append("'")
                End If
            End If

            ' piPlotArea 1 keeps plots up to piPlotSize, and 2 keeps larger ones. With the default
            ' size of 1000, 1 gives PlotArea <= 1000 and 2 gives PlotArea > 1000. Any other value,
            ' including 0, adds no plot filter.
            If piPlotArea <> 0 Then
                If piPlotArea = 1 Then
                    lsb.Append(" AND PlotArea <= ").Append(piPlotSize)
                ElseIf piPlotArea = 2 Then
                    lsb.Append(" AND PlotArea > ").Append(piPlotSize)
                End If
            End If


            If UCase(sCaseTrack) <> "ALL" Then
                If InStr(1, sCaseTrack, ",") > 0 Then
                    sCaseTrack = GetComma(sCaseTrack)
                    lsb.Append(" AND PROP.CaseTrack in (").Append(sCaseTrack).Append(")")
                Else
                    lsb.Append(" AND PROP.CaseTrack ='").Append(Replace(sCaseTrack, "'", "''")).Append("'")
                End If
            End If

            If UCase(sCaseType) <> "ALL" Then
                If InStr(1, sCaseType, ",") > 0 Then
                    sCaseType = GetComma(sCaseType)
                    lsb.Append(" AND PROP.CaseType  in (").Append(sCaseType).Append(")")
                Else
                    lsb.Append(" AND PROP.CaseType ='").Append(Replace(sCaseType, "'", "''")).Append("'")
                End If
            End If

            If UCase(sArea) <> "ALL" Then
                If InStr(1, sArea, ",") > 0 Then
                    sArea = GetComma(sArea)
                    lsb.Append(" AND PROP.AreaCode in (").Append(sArea).Append(")")
                Else
                    lsb.Append(" AND PROP.AreaCode ='").Append(Replace(sArea, "'", "''")).Append("'")
                End If
            End If

            If UCase(sProposalType) <> "ALL" Then
                If InStr(1, sProposalType, ",") > 0 Then
                    sProposalType = GetComma(sProposalType)
                    lsb.Append(" AND PROP.ProposalType  in (").Append(sProposalType).Append(")")
                Else
                    lsb.Append(" AND PROP.ProposalType ='").Append(Replace(sProposalType, "'", "''")).Append("'")
                End If
            End If

            ' iDateType picks the date column that the range applies to. Every case also drops
            ' rows whose PaymentDate is the 01/01/1900 value. The CCDate case also requires a
            ' non-empty CCNo and a CCDATE other than 01/01/1900. A DateType outside these four
            ' cases adds no date or payment condition.
            Select Case iDateType
                Case DateType.ApprovalDate
                    lsb.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovalDate", " AND ", " BETWEEN ") & "  AND PaymentDate <> '01/01/1900' ")
                Case DateType.InwardDate
                    lsb.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN ") & "  AND PaymentDate <> '01/01/1900' ")
                Case DateType.CCDate
                    lsb.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "CCDate", " AND ", " BETWEEN ") & "    AND CCNo <> ''  AND CCDATE <>'01/01/1900'  AND PaymentDate <> '01/01/1900' ")
                Case DateType.ChallanDate
                    lsb.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ") & " AND PaymentDate <> '01/01/1900'")

            End Select


            If UCase(psChallanType) <> "ALL" Then
                If InStr(1, psChallanType, ",") > 0 Then
                    psChallanType = GetComma(psChallanType)
                    lsb.Append(" AND PROP.ChallanType  in (").Append(psChallanType).Append(")")
                Else
                    lsb.Append(" AND PROP.ChallanType ='").Append(Replace(psChallanType, "'", "''")).Append("'")
                End If
            End If

            ' The grouping makes one row per month. Rows are ordered by the integer MonthYearInt
            ' and not by the MonthYear text.
            lsb.Append(" Group By MonthYear, MonthYearInt ").Append(" Order by MonthYearInt")

            Return GetData(lsb.ToString, "", Nothing, "TCDataSource")
        Catch oException As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetChallanRevenue", oException.Message)
        Finally
            lsb = Nothing
        End Try
    End Function

#End Region


#Region "Merge Table"
    ''' <summary>
    ''' This builds one flat table with the child's columns first and then the parent's. Each child
    ''' row gets the values of its parent row, found through the named DataRelation. If a parent
    ''' column has the same name as a child column, Columns.Add throws a DuplicateNameException,
    ''' which the catch below handles.
    ''' </summary>
    Private Function csMergeTable(ByVal pyDataSet As DataSet, ByVal psParentTable As String, ByVal psChildTable As String, ByVal psRelation As String, ByVal pbParentToChild As Boolean) As DataSet
        Dim lDrParentRow As DataRow
        Dim lDsProduceDataSet As New DataSet
        Dim lDtProduceDataTable As New DataTable
        Dim liRowCount As Integer
        Dim liColumnCount As Integer
        Dim lsColumnName As String
        Dim ldcDataColumn As DataColumn
        Dim ldrDataRow As DataRow
        Try
            ' The new DataSet is replaced by the caller's DataSet, which is only read from here
            ' on.
            lDsProduceDataSet = pyDataSet
            For liColumnCount = 0 To lDsProduceDataSet.Tables(psChildTable).Columns.Count - 1
                ldcDataColumn = New DataColumn
                ldcDataColumn.DataType = lDsProduceDataSet.Tables(psChildTable).Columns(liColumnCount).DataType
                ldcDataColumn.ColumnName = lDsProduceDataSet.Tables(psChildTable).Columns(liColumnCount).ColumnName
                lDtProduceDataTable.Columns.Add(ldcDataColumn)
            Next
            For liColumnCount = 0 To lDsProduceDataSet.Tables(psParentTable).Columns.Count - 1
                ldcDataColumn = New DataColumn
                ldcDataColumn.DataType = lDsProduceDataSet.Tables(psParentTable).Columns(liColumnCount).DataType
                ldcDataColumn.ColumnName = lDsProduceDataSet.Tables(psParentTable).Columns(liColumnCount).ColumnName
                lDtProduceDataTable.Columns.Add(ldcDataColumn)
            Next
            ' There is one output row for each child row. The relation named psRelation must exist
            ' in the DataSet. A child with no parent makes GetParentRow return Nothing, and the
            ' indexing below then throws.
            For liRowCount = 0 To lDsProduceDataSet.Tables(psChildTable).Rows.Count - 1
                ldrDataRow = lDtProduceDataTable.NewRow
                For liColumnCount = 0 To lDsProduceDataSet.Tables(psChildTable).Columns.Count - 1
                    lsColumnName = lDsProduceDataSet.Tables(psChildTable).Columns(liColumnCount).ColumnName
                    ldrDataRow(lsColumnName) = lDsProduceDataSet.Tables(psChildTable).Rows(liRowCount)(lsColumnName)
                Next
                lDrParentRow = lDsProduceDataSet.Tables(psChildTable).Rows(liRowCount).GetParentRow(psRelation)
                lsColumnName = ""
                For liColumnCount = 0 To lDsProduceDataSet.Tables(psParentTable).Columns.Count - 1
                    lsColumnName = lDsProduceDataSet.Tables(psParentTable).Columns(liColumnCount).ColumnName
                    ldrDataRow(lsColumnName) = lDrParentRow(lsColumnName)
                Next
                lDtProduceDataTable.Rows.Add(ldrDataRow)
            Next
            ' A fresh DataSet holds only the merged table, so the returned set does not carry the
            ' input tables or relations.
            lDsProduceDataSet = New DataSet
            lDsProduceDataSet.Tables.Add(lDtProduceDataTable)
            Return lDsProduceDataSet
        Catch oExcept As Exception
            ' The error is shown in a message box, not logged, and the function then returns
            ' Nothing.
            MsgBox(oExcept.Message)
        End Try
    End Function
#End Region

#End Region

#Region "GetPOut"
    '*******************************************************************************************************
    'Added on	:24/11/2011
    'Overloads	:0
    'Arguments	:Comma delimited string
    'Returns	:String
    'Purpose	:Create and return String enclosed with single-quote as per requirements.
    '             Ex. If String Passed is 5,2,8, it returns '5','2','8'
    '                 If String Passed is 58, it returns '58'
    '*******************************************************************************************************
    Private Function GetComma(ByVal psInputString As String) As String
        ' Only the outer spaces are trimmed, so "5, 2" gives '5',' 2' with the inner space kept.
        psInputString = Trim(psInputString)
        ' Quotes are doubled before commas become "','", so a quote inside an item stays escaped:
        ' "A'B,C" gives 'A''B','C'. An empty input gives two quote characters, an empty SQL
        ' string.
        GetComma = "'" & Replace(Replace(psInputString, "'", "''"), ",", "','") & "'"
    End Function
#End Region




End Class
