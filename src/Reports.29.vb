Imports RALNETEC.DataAccess.clsDataAccessFunctions
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.BPAMS.clsPostProcessDAL
Imports RALNETEC.Verification

Partial Public Class Reports


    ''' <summary>
    ''' Builds one SELECT statement for the database type reported by GetDataSourceType and runs it.
    ''' The statement joins challans to their budget-detail rows and proposals. A WHERE condition is
    ''' added for each filter argument that differs from its "ALL", "All", zero, blank or 1/1/1900
    ''' default, followed by an optional date range and ORDER BY. The result comes back as a DataSet
    ''' from GetData. For BudgetHeadType.WithChild each row carries the budget ID stored on its
    ''' detail row; for any other type the ID is resolved one level up through BPTMC_BudgetMaster's
    ''' ParentID.
    ''' </summary>
    Public Function GetBudgetHeadDetails(Optional ByVal sPropTyp As String = "ALL", Optional ByVal sCaseType As String = "ALL", Optional ByVal psProposedProject As String = "ALL", Optional ByVal sBCPNO As String = "ALL", Optional ByVal piPlotArea As Double = 0, Optional ByVal piPlotSize As Double = 1000, Optional ByVal piProposalStatus As Integer = 0, Optional ByVal iPaymentStatus As ChallanPaymentStatus = ChallanPaymentStatus.ALL, Optional ByVal psBudgetID As String = "All", Optional ByVal pdtFromDate As Date = #1/1/1900#, Optional ByVal pdtToDate As Date = #1/1/1900#, Optional ByVal psSortOnColumn As String = "", Optional ByVal SortBy As SortOrd = SortOrd.ASCENDING, Optional ByVal msFilterOn As String = "VerificationDate", Optional ByVal menBudgetHeadType As BudgetHeadType = BudgetHeadType.WithChild, Optional ByVal psPaymentmode As String = "", Optional ByVal psSanctionedType As String = "", Optional ByVal psZoneId As String = "", Optional ByVal msChallanType As String = "", Optional ByVal psQuery As String = "") As DataSet
        Dim lsSql As New System.Text.StringBuilder
        ' ds is assigned only by the GetData call near the end, so it is still Nothing if an
        ' exception skips that call.
        Dim ds As DataSet
        Try
            lsSql = New System.Text.StringBuilder
            ' Only "SQL" and "ORACLE", in any letter case, have a branch. For any other value the
            ' builder stays empty and GetData is called with empty command text.
            Select Case UCase(GetDataSourceType)
                Case "SQL"
                    ' WithChild reports each budget-detail row under the BudgetID stored on it.
                    ' The Else branch joins BPTMC_BudgetMaster so that detail rows booked on a
                    ' child head are reported under that head's parent.
                    If menBudgetHeadType = BudgetHeadType.WithChild Then
                        ' BCPNO falls back to TEMPNO when BCPNo is an empty string. Convert style
                        ' 103 turns InwardDate and ChallanDate into dd/mm/yyyy text, so callers
                        ' get strings rather than dates for those columns. This column list is the
                        ' only one in the method that also returns PayOrderNo, BranchName and
                        ' BankName.
                        lsSql.Append("SELECT CASE BCPNo WHEN '' THEN TEMPNO ELSE BCPNO END AS BCPNO,CaseType,RevNo,ProposalType,ProposedProject, 
 Convert(varchar(11), InwardDate,103) as InwardDate, PLOTNO, TIKANO, HISSANO, CTSNO, FINALPLOTNO, GUTNO, ArchitectTypeName, 
 OWNERFNAME as OWNERNAME , APPLICANTNAME , Isnull(Sector,0) as Sector , PlotNo, WardId, 
 ChallanNo,Convert(varchar(11), ChallanDate,103) as ChallanDate,TotalChallanAmount, Amount as BudgetAmount,ChallanStatus,
 PLOTAREA,Prop.ProposalID as ProposalID,TC.ChallanID as ChallanID,BudgetID, PaymentMode, Isnull(CaseSubType,'') as CaseSubType,TC.PayOrderNo, 
 TC.BranchName, TC.BankName, BD.Area as ChallanArea,Isnull(RL.LocationName,'') as ZoneName,Isnull(RL1.LocationName,'') as WardName ")
                        ' Every table name is prefixed with msTCDataBaseName, a dot and DBUser.
                        ' The inner join keeps only challans that have budget-detail rows, giving
                        ' one output row per detail row. The left joins keep rows whose proposal
                        ' or location is missing; ZoneName and WardName then come out as empty
                        ' strings. "Where 1 = 1" lets every later condition begin with AND, and
                        ' Amount > 0 drops zero-value detail lines.
                        lsSql.Append(" From ").Append(msTCDataBaseName).Append("." & DBUser & " BPTMC_TemplateChallan as TC " & _
                                     "Inner Join ").Append(msTCDataBaseName).Append("." & DBUser & " BPTMC_ChallanBudgetDetails as BD On  TC.ChallanID = BD.ChallanID " & _
                                     "Left Outer Join ").Append(msTCDataBaseName).Append("." & DBUser & " BPPMC_TemplateProposals as Prop On Prop.ProposalID = TC.ProposalID " & _
                                     "Left Outer Join ").Append(msTCDataBaseName).Append("." & DBUser & " Record$Location RL on RL.LocationID =Prop.AreaCode " & _
                                     "Left Outer Join ").Append(msTCDataBaseName).Append("." & DBUser & " Record$Location RL1 on RL1.LocationID =Prop.WardId ").Append(" Where 1 = 1 AND Amount > 0 ")

                        ' "ALL" in any letter case skips the proposal-type filter. A value
                        ' containing a comma goes through GetComma and into an IN list; any other
                        ' value is compared as a single quoted literal.
                        If Not UCase(sPropTyp) = "ALL" Then
                            If InStr(1, sPropTyp, ",") > 0 Then
                                sPropTyp = GetComma(sPropTyp)
                                lsSql.Append(" AND PROP.ProposalType " & _
                             " in ("). _
                             Append(sPropTyp). _
                             Append(")")
                            Else
                                lsSql.Append(" AND PROP.ProposalType " & _
                                             "='").Append(sPropTyp).Append("'")
                            End If
                        End If

                        ' Case type follows the same rules as proposal type: "ALL" in any case
                        ' skips it, a comma selects the IN-list form, and otherwise it is one
                        ' quoted value.
                        If Not UCase(sCaseType) = "ALL" Then
                            If InStr(1, sCaseType, ",") > 0 Then
                                sCaseType = GetComma(sCaseType)
                                lsSql.Append(" AND PROP.CaseType " & _
                                             " in ("). _
                                             Append(sCaseType). _
                                             Append(")")
                            Else
                                lsSql.Append(" AND PROP.CaseType " & _
                                             "='").Append(sCaseType).Append("'")
                            End If
                        End If

                        ' Proposed project uses the same three-way rule. The variable is
                        ' overwritten with GetComma's result, so any later use of
                        ' psProposedProject in this call sees the converted text.
                        If Not UCase(psProposedProject) = "ALL" Then
                            If InStr(1, psProposedProject, ",") > 0 Then
                                psProposedProject = GetComma(psProposedProject)
                                lsSql.Append(" AND PROP.ProposedProject" & _
                                             " in ("). _
                                             Append(psProposedProject). _
                                             Append(")")
                            Else
                                lsSql.Append(" AND PROP.ProposedProject " & _
                                             "='").Append(psProposedProject).Append("'")
                            End If
                        End If

                        ' No UCase is applied here, so only the exact text "ALL" skips this
                        ' filter. The number is matched against either the BCPNo column or the
                        ' TempNo column. Single quotes inside it are doubled before it is placed
                        ' between quotes.
                        If Not sBCPNO = "ALL" Then
                            lsSql.Append(" AND (BCPNo='" & _
                            Replace(sBCPNO, "'", "''") & _
                            "' OR TempNo='" & _
                            Replace(sBCPNO, "'", "''") & _
                            "')")
                        End If


                        ' piPlotArea selects how PlotArea is compared with piPlotSize. A value of
                        ' 1 keeps plots up to and including that size, 2 keeps larger plots, and 0
                        ' or any other value adds nothing. With the default size of 1000,
                        ' piPlotArea = 1 appends AND PlotArea <= 1000.
                        If piPlotArea <> 0 Then
                            If piPlotArea = 1 Then
                                ' piPlotSize is a Double appended with its default string
                                ' conversion, so a fractional size such as 1000.5 reaches the SQL
                                ' as written.
                                lsSql.Append(" AND PlotArea <= ").Append(piPlotSize)
                            ElseIf piPlotArea = 2 Then
                                lsSql.Append(" AND PlotArea > ").Append(piPlotSize)
                            End If
                        End If

                        ' A proposal status of 0 means no status filter; any other integer is
                        ' compared directly with ProposalStatus.
                        If Not piProposalStatus = 0 Then
                            lsSql.Append(" AND ProposalStatus = ").Append(piProposalStatus)

                        End If

                        ' Concatenating the enum with & inserts its numeric value, so
                        ' ChallanStatus is compared with the number behind the selected
                        ' ChallanPaymentStatus member. ALL skips the filter.
                        If Not iPaymentStatus = ChallanPaymentStatus.ALL Then
                            lsSql.Append(" AND ChallanStatus  = " & iPaymentStatus & "  ")
                        End If

                        ' Challan type is matched as one quoted literal. Empty or whitespace-only
                        ' text skips the filter.
                        If Not Trim(msChallanType) = "" Then
                            lsSql.Append(" AND ChallanType  = '" & msChallanType & "'  ")
                        End If

                        ' The comparison with "All", the default, is case-sensitive. The text goes
                        ' inside IN ( ) unchanged, so it must already be a SQL list such as 3,7,
                        ' which produces AND BudgetID In ( 3,7).
                        If psBudgetID <> "All" Then
                            lsSql.Append(" AND BudgetID In ( ").Append(psBudgetID).Append(")")
                        End If

                        ' Payment modes go inside IN ( ) unchanged, so the caller supplies any
                        ' quotes the column needs.
                        If Not Trim(psPaymentmode) = "" Then
                            lsSql.Append(" AND TC.PaymentMode In ( ").Append(psPaymentmode).Append(")")
                        End If

                        ' Zone IDs are matched against the proposal's AreaCode, the same column
                        ' used in the join that produces ZoneName.
                        If Not Trim(psZoneId) = "" Then
                            lsSql.Append(" AND Prop.AreaCode In ( ").Append(psZoneId).Append(")")
                        End If
                        ' The text is wrapped in a single pair of quotes, so several subtypes must
                        ' arrive with their inner separators already in place. For example, A','B
                        ' becomes IN ( 'A','B').
                        If Not Trim(psSanctionedType) = "" Then
                            lsSql.Append(" AND CaseSubType In ( '").Append(psSanctionedType).Append("')")
                        End If

                        ' Each date is converted to text for the Len(Trim()) test. A date whose
                        ' text trims to nothing is given the same default as an unset one.
                        If Len(Trim(pdtFromDate)) = 0 Then pdtFromDate = #1/1/1900#
                        If Len(Trim(pdtToDate)) = 0 Then pdtToDate = Now()
                        ' A to-date still at the 1/1/1900 default becomes Now(). A caller that
                        ' supplies only a from-date therefore gets a range ending at the present
                        ' moment.
                        If pdtToDate = #1/1/1900# Then pdtToDate = Now()

                        ' psQuery is appended verbatim after the other conditions and before the
                        ' date range and ORDER BY. It must be WHERE-clause text that begins with
                        ' its own AND or OR. Only the two SQL Server branches append it.
                        If Not Trim(psQuery) = "" Then
                            lsSql.Append(psQuery).Append(" ")
                        End If

                        ' The from-date default stays in 1900, so no date condition is added
                        ' unless the caller passes a from-date later than 1900. By this point the
                        ' to-date has already been moved to Now() if it was left at its default.
                        If pdtFromDate.Year > 1900 And pdtToDate.Year > 1900 Then
                            ' clsEnums.GetDateRangeFilteration supplies the condition text. It is
                            ' called with msFilterOn as the column, " AND " as the joining word
                            ' and " BETWEEN " as the operator; msFilterOn defaults to
                            ' VerificationDate.
                            lsSql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, msFilterOn, " AND ", " BETWEEN "))
                        End If

                        ' A blank sort column becomes a single space, which trims back to length
                        ' 0. The next test then fails and no ORDER BY is added, so sorting happens
                        ' only when a real column name is passed.
                        If Len(Trim(psSortOnColumn)) = 0 Then psSortOnColumn = " "
                        If Len(Trim(psSortOnColumn)) > 0 Then
                            If SortBy = SortOrd.ASCENDING Then
                                ' SqlSortColumn turns the caller's column name into the text
                                ' placed after ORDER BY, and SortBy chooses between ASC and DESC.
                                lsSql.Append(" order by " & SqlSortColumn(psSortOnColumn) & " ASC ")
                            Else
                                lsSql.Append(" order by  " & SqlSortColumn(psSortOnColumn) & " DESC ")
                            End If
                        End If

                    Else
                        ' This query has the same shape as the WithChild one, with two
                        ' differences. The reported BudgetID is Mst1.Id, the resolved head.
                        ' PayOrderNo, BranchName and BankName are not returned, so screens bound
                        ' to this result must not expect them.
                        lsSql.Append("SELECT CASE BCPNo WHEN '' THEN TEMPNO ELSE BCPNO END AS BCPNO,CaseType,RevNo,ProposalType,ProposedProject, 
 Convert(varchar(11), InwardDate,103) as InwardDate, PLOTNO, TIKANO, HISSANO, CTSNO, FINALPLOTNO, GUTNO, ArchitectTypeName, 
 OWNERFNAME as OWNERNAME , APPLICANTNAME , Isnull(Sector,0) as Sector , PlotNo, WardId, BD.Area as ChallanArea, 
 ChallanNo,Convert(varchar(11), ChallanDate,103) as ChallanDate,TotalChallanAmount, Amount as BudgetAmount,ChallanStatus,
 PLOTAREA,Prop.ProposalID as ProposalID,TC.ChallanID as ChallanID,Mst1.Id as BudgetID, PaymentMode,  Isnull(CaseSubType,'') as CaseSubType ")
                        ' A is the head stored on the detail row. Mst1 is A itself when A.ParentID
                        ' is 0, and otherwise A's parent. Example: a detail row on head 7 whose
                        ' ParentID is 3 is reported as BudgetID 3, and a row on head 3 with
                        ' ParentID 0 is also reported as 3. Only one level is resolved, so a
                        ' grandchild head reports its immediate parent. Detail rows whose BudgetId
                        ' has no master row are dropped by the inner join to A.
                        lsSql.Append(" , Isnull(RL.LocationName,'') as ZoneName, Isnull(RL1.LocationName,'') as WardName From ").Append(msTCDataBaseName).Append("." & DBUser & " BPTMC_TemplateChallan as TC " & _
                                     "Inner Join ").Append(msTCDataBaseName).Append("." & DBUser & " BPTMC_ChallanBudgetDetails as BD On  TC.ChallanID = BD.ChallanID inner join ").Append(msTCDataBaseName).Append("." & DBUser & " BPTMC_BudgetMaster A ON A.Id=BD.BudgetId " & _
                                     "Left Outer Join ").Append(msTCDataBaseName).Append("." & DBUser & " BPTMC_BudgetMaster Mst1 On Mst1.Id = Case A.ParentID WHEN 0 THEN  A.ID ELSE A.ParentID  END " & _
                                     "Left Outer Join ").Append(msTCDataBaseName).Append("." & DBUser & " BPPMC_TemplateProposals as Prop On Prop.ProposalID = TC.ProposalID " & _
                                     "Left Outer Join ").Append(msTCDataBaseName).Append("." & DBUser & " Record$Location RL on RL.LocationID =Prop.AreaCode " & _
                                     "Left Outer Join ").Append(msTCDataBaseName).Append("." & DBUser & " Record$Location RL1 on RL1.LocationID =Prop.WardId ").Append(" Where 1 = 1 AND Amount > 0 ")

                        ' From here to the sort clause the filters mirror the WithChild branch.
                        ' Only the budget-ID column and the order of a few conditions differ.
                        If Not UCase(sPropTyp) = "ALL" Then
                            If InStr(1, sPropTyp, ",") > 0 Then
                                sPropTyp = GetComma(sPropTyp)
                                lsSql.Append(" AND PROP.ProposalType " & _
                             " in ("). _
                             Append(sPropTyp). _
                             Append(")")
                            Else
                                lsSql.Append(" AND PROP.ProposalType " & _
                                             "='").Append(sPropTyp).Append("'")
                            End If
                        End If

                        If Not UCase(sCaseType) = "ALL" Then
                            If InStr(1, sCaseType, ",") > 0 Then
                                sCaseType = GetComma(sCaseType)
                                lsSql.Append(" AND PROP.CaseType " & _
                                             " in ("). _
                                             Append(sCaseType). _
                                             Append(")")
                            Else
                                lsSql.Append(" AND PROP.CaseType " & _
                                             "='").Append(sCaseType).Append("'")
                            End If
                        End If

                        If Not UCase(psProposedProject) = "ALL" Then
                            If InStr(1, psProposedProject, ",") > 0 Then
                                psProposedProject = GetComma(psProposedProject)
                                lsSql.Append(" AND PROP.ProposedProject" & _
                                             " in ("). _
                                             Append(psProposedProject). _
                                             Append(")")
                            Else
                                lsSql.Append(" AND PROP.ProposedProject " & _
                                             "='").Append(psProposedProject).Append("'")
                            End If
                        End If

                        ' The number is matched against BCPNo or TempNo. In this branch the value
                        ' is placed between the quotes exactly as passed.
                        If Not sBCPNO = "ALL" Then
                            lsSql.Append(" AND (BCPNo='" & _
                            sBCPNO & _
                            "' OR TempNo='" & _
                            sBCPNO & _
                            "')")
                        End If


                        ' The plot-area codes work as above: 1 means at most piPlotSize, 2 means
                        ' above it, and anything else adds no condition.
                        If piPlotArea <> 0 Then
                            If piPlotArea = 1 Then
                                lsSql.Append(" AND PlotArea <= ").Append(piPlotSize)
                            ElseIf piPlotArea = 2 Then
                                lsSql.Append(" AND PlotArea > ").Append(piPlotSize)
                            End If
                        End If

                        If Not piProposalStatus = 0 Then
                            lsSql.Append(" AND ProposalStatus = ").Append(piProposalStatus)

                        End If

                        ' Here the challan-type condition comes before the payment-status
                        ' condition. The order of AND terms does not change which rows qualify.
                        If Not Trim(msChallanType) = "" Then
                            lsSql.Append(" AND ChallanType  = '" & msChallanType & "'  ")
                        End If

                        If Not iPaymentStatus = ChallanPaymentStatus.ALL Then
                            lsSql.Append(" AND ChallanStatus  = " & iPaymentStatus & "  ")
                        End If

                        If Not Trim(psZoneId) = "" Then
                            lsSql.Append(" AND Prop.AreaCode In ( ").Append(psZoneId).Append(")")
                        End If

                        ' This filter uses Mst1.Id, so passing a parent head's ID returns detail
                        ' rows booked on that head and on its direct children.
                        If psBudgetID <> "All" Then
                            lsSql.Append(" AND Mst1.Id In ( ").Append(psBudgetID).Append(")")
                        End If

                        If Not Trim(psPaymentmode) = "" Then
                            lsSql.Append(" AND TC.PaymentMode In ( ").Append(psPaymentmode).Append(")")
                        End If

                        If Not Trim(psSanctionedType) = "" Then
                            lsSql.Append(" AND CaseSubType In ( '").Append(psSanctionedType).Append("')")
                        End If

                        ' Same date defaults as the WithChild branch: an unset to-date is moved to
                        ' Now() so that a single from-date forms a usable range.
                        If Len(Trim(pdtFromDate)) = 0 Then pdtFromDate = #1/1/1900#
                        If Len(Trim(pdtToDate)) = 0 Then pdtToDate = Now()
                        If pdtToDate = #1/1/1900# Then pdtToDate = Now()

                        ' psQuery lands after the sanctioned-type filter, in the same position
                        ' relative to the date range and ORDER BY as in the WithChild branch.
                        If Not Trim(psQuery) = "" Then
                            lsSql.Append(psQuery).Append(" ")
                        End If

                        If pdtFromDate.Year > 1900 And pdtToDate.Year > 1900 Then
                            lsSql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, msFilterOn, " AND ", " BETWEEN "))
                        End If

                        ' As above, an empty sort column produces no ORDER BY, so rows then come
                        ' back in whatever order the server returns them.
                        If Len(Trim(psSortOnColumn)) = 0 Then psSortOnColumn = " "
                        If Len(Trim(psSortOnColumn)) > 0 Then
                            If SortBy = SortOrd.ASCENDING Then
                                lsSql.Append(" order by " & SqlSortColumn(psSortOnColumn) & " ASC ")
                            Else
                                lsSql.Append(" order by  " & SqlSortColumn(psSortOnColumn) & " DESC ")
                            End If
                        End If
                    End If

                ' The Oracle branches use to_char, NVL and IS NULL where the SQL Server ones use
                ' Convert, Isnull and an empty-string test. They also split on payment status:
                ' PAID adds a join to BPTMC_ReconcilChallan and filters dates on ReconcileDate,
                ' while every other status uses msFilterOn. None of the four Oracle variants
                ' applies msChallanType or psQuery.
                Case "ORACLE"
                    If menBudgetHeadType = BudgetHeadType.WithChild Then
                        ' This PAID variant is the only WithChild query that joins the reconcile
                        ' table, so that the date window can be judged by reconciliation rather
                        ' than by msFilterOn.
                        If iPaymentStatus = ChallanPaymentStatus.PAID Then
                            ' Oracle treats an empty string as NULL, so the IS NULL test here
                            ' takes the place of the empty-string test in the SQL Server query.
                            ' The dates become dd/mm/yyyy text through to_char.
                            lsSql.Append("SELECT CASE WHEN BCPNo IS NULL THEN TEMPNO ELSE BCPNO END AS BCPNO,CaseType,RevNo,ProposalType,ProposedProject, 
 to_char( InwardDate,'dd/mm/yyyy') as InwardDate, PLOTNO, TIKANO, HISSANO, CTSNO, FINALPLOTNO, GUTNO, ArchitectTypeName, 
 OWNERFNAME as OWNERNAME , APPLICANTNAME , NVL(Sector,0) as Sector , PlotNo, WardId, BD.Area as ChallanArea, 
 ChallanNo, to_char( ChallanDate,'dd/mm/yyyy') as ChallanDate,TotalChallanAmount, Amount as BudgetAmount,ChallanStatus,
 PLOTAREA,Prop.ProposalID as ProposalID,TC.ChallanID as ChallanID,BudgetID, PaymentMode, NVL(CaseSubType,'') as CaseSubType ")
                            ' Table aliases follow the table name without AS, which Oracle
                            ' requires for table aliases. The left join to BPTMC_ReconcilChallan
                            ' repeats a challan's detail row once for each matching reconcile row.
                            lsSql.Append(" From ").Append(msTCDataBaseName).Append("." & DBUser & " BPTMC_TemplateChallan TC " & _
                                         "Inner Join ").Append(msTCDataBaseName).Append("." & DBUser & " BPTMC_ChallanBudgetDetails BD On  TC.ChallanID = BD.ChallanID " & _
                                         "Left Outer Join ").Append(msTCDataBaseName).Append("." & DBUser & " BPTMC_ReconcilChallan RC On  RC.ChallanID = TC.ChallanID " & _
                                         "Left Outer Join ").Append(msTCDataBaseName).Append("." & DBUser & " BPPMC_TemplateProposals Prop On Prop.ProposalID = TC.ProposalID ").Append(" Where 1 = 1 AND Amount > 0 ")

                            ' The filters below build the same conditions as the SQL Server
                            ' branches. Only the surrounding SELECT and FROM text differ.
                            If Not UCase(sPropTyp) = "ALL" Then
                                If InStr(1, sPropTyp, ",") > 0 Then
                                    sPropTyp = GetComma(sPropTyp)
                                    lsSql.Append(" AND PROP.ProposalType " & _
                                 " in ("). _
                                 Append(sPropTyp). _
                                 Append(")")
                                Else
                                    lsSql.Append(" AND PROP.ProposalType " & _
                                                 "='").Append(sPropTyp).Append("'")
                                End If
                            End If

                            If Not UCase(sCaseType) = "ALL" Then
                                If InStr(1, sCaseType, ",") > 0 Then
                                    sCaseType = GetComma(sCaseType)
                                    lsSql.Append(" AND PROP.CaseType " & _
                                                 " in ("). _
                                                 Append(sCaseType). _
                                                 Append(")")
                                Else
                                    lsSql.Append(" AND PROP.CaseType " & _
                                                 "='").Append(sCaseType).Append("'")
                                End If
                            End If

                            If Not UCase(psProposedProject) = "ALL" Then
                                If InStr(1, psProposedProject, ",") > 0 Then
                                    psProposedProject = GetComma(psProposedProject)
                                    lsSql.Append(" AND PROP.ProposedProject" & _
                                                 " in ("). _
                                                 Append(psProposedProject). _
                                                 Append(")")
                                Else
                                    lsSql.Append(" AND PROP.ProposedProject " & _
                                                 "='").Append(psProposedProject).Append("'")
                                End If
                            End If

                            ' The number is matched against BCPNo or TempNo exactly as passed;
                            ' "ALL" in upper case is the only value that skips the filter.
                            If Not sBCPNO = "ALL" Then
                                lsSql.Append(" AND (BCPNo='" & _
                                sBCPNO & _
                                "' OR TempNo='" & _
                                sBCPNO & _
                                "')")
                            End If


                            ' Plot-area filtering is the same: 1 means at most piPlotSize, 2 means
                            ' above it.
                            If piPlotArea <> 0 Then
                                If piPlotArea = 1 Then
                                    lsSql.Append(" AND PlotArea <= ").Append(piPlotSize)
                                ElseIf piPlotArea = 2 Then
                                    lsSql.Append(" AND PlotArea > ").Append(piPlotSize)
                                End If
                            End If

                            If Not piProposalStatus = 0 Then
                                lsSql.Append(" AND ProposalStatus = ").Append(piProposalStatus)

                            End If

                            If Not iPaymentStatus = ChallanPaymentStatus.ALL Then
                                lsSql.Append(" AND ChallanStatus  = " & iPaymentStatus & "  ")
                            End If

                            If Not Trim(psZoneId) = "" Then
                                lsSql.Append(" AND Prop.AreaCode In ( ").Append(psZoneId).Append(")")
                            End If

                            If Not Trim(psSanctionedType) = "" Then
                                lsSql.Append(" AND CaseSubType In ( '").Append(psSanctionedType).Append("')")
                            End If

                            ' BudgetID here is the detail row's own head, because this is the
                            ' WithChild variant.
                            If psBudgetID <> "All" Then
                                lsSql.Append(" AND BudgetID In ( ").Append(psBudgetID).Append(")")
                            End If

                            If Not Trim(psPaymentmode) = "" Then
                                lsSql.Append(" AND PaymentMode In ( ").Append(psPaymentmode).Append(")")
                            End If

                            ' An unset to-date becomes Now() before the year test below.
                            If Len(Trim(pdtFromDate)) = 0 Then pdtFromDate = #1/1/1900#
                            If Len(Trim(pdtToDate)) = 0 Then pdtToDate = Now()
                            If pdtToDate = #1/1/1900# Then pdtToDate = Now()

                            ' The range requires both years to be after 1900, so a from-date left
                            ' at its default switches date filtering off even for paid challans.
                            If pdtFromDate.Year > 1900 And pdtToDate.Year > 1900 Then
                                ' The column is fixed to ReconcileDate from the reconcile join,
                                ' and msFilterOn is ignored for PAID queries.
                                lsSql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ReconcileDate", " AND ", " BETWEEN "))
                            End If

                            If Len(Trim(psSortOnColumn)) = 0 Then psSortOnColumn = " "
                            If Len(Trim(psSortOnColumn)) > 0 Then
                                If SortBy = SortOrd.ASCENDING Then
                                    lsSql.Append(" order by " & SqlSortColumn(psSortOnColumn) & " ASC ")
                                Else
                                    lsSql.Append(" order by  " & SqlSortColumn(psSortOnColumn) & " DESC ")
                                End If
                            End If
                        Else
                            ' This WithChild variant covers every payment status other than PAID.
                            ' It has the same columns but no reconcile join, and its date window
                            ' uses msFilterOn.
                            lsSql.Append("SELECT CASE WHEN BCPNo IS NULL THEN TEMPNO ELSE BCPNO END AS BCPNO,CaseType,RevNo,ProposalType,ProposedProject, 
 to_char( InwardDate,'dd/mm/yyyy') as InwardDate, PLOTNO, TIKANO, HISSANO, CTSNO, FINALPLOTNO, GUTNO, ArchitectTypeName, 
 OWNERFNAME as OWNERNAME , APPLICANTNAME , NVL(Sector,0) as Sector , PlotNo, WardId, BD.Area as ChallanArea, 
 ChallanNo, to_char( ChallanDate,'dd/mm/yyyy') as ChallanDate,TotalChallanAmount, Amount as BudgetAmount,ChallanStatus,
 PLOTAREA,Prop.ProposalID as ProposalID,TC.ChallanID as ChallanID,BudgetID, PaymentMode, NVL(CaseSubType,'') as CaseSubType ")
                            lsSql.Append(" From ").Append(msTCDataBaseName).Append("." & DBUser & " BPTMC_TemplateChallan TC " & _
                                         "Inner Join ").Append(msTCDataBaseName).Append("." & DBUser & " BPTMC_ChallanBudgetDetails BD On  TC.ChallanID = BD.ChallanID " & _
                                         "Left Outer Join ").Append(msTCDataBaseName).Append("." & DBUser & " BPPMC_TemplateProposals Prop On Prop.ProposalID = TC.ProposalID ").Append(" Where 1 = 1 AND Amount > 0 ")

                            ' The filter sequence matches the PAID variant, apart from the date
                            ' column chosen at the end.
                            If Not UCase(sPropTyp) = "ALL" Then
                                If InStr(1, sPropTyp, ",") > 0 Then
                                    sPropTyp = GetComma(sPropTyp)
                                    lsSql.Append(" AND PROP.ProposalType " & _
                                 " in ("). _
                                 Append(sPropTyp). _
                                 Append(")")
                                Else
                                    lsSql.Append(" AND PROP.ProposalType " & _
                                                 "='").Append(sPropTyp).Append("'")
                                End If
                            End If

                            If Not UCase(sCaseType) = "ALL" Then
                                If InStr(1, sCaseType, ",") > 0 Then
                                    sCaseType = GetComma(sCaseType)
                                    lsSql.Append(" AND PROP.CaseType " & _
                                                 " in ("). _
                                                 Append(sCaseType). _
                                                 Append(")")
                                Else
                                    lsSql.Append(" AND PROP.CaseType " & _
                                                 "='").Append(sCaseType).Append("'")
                                End If
                            End If

                            If Not UCase(psProposedProject) = "ALL" Then
                                If InStr(1, psProposedProject, ",") > 0 Then
                                    psProposedProject = GetComma(psProposedProject)
                                    lsSql.Append(" AND PROP.ProposedProject" & _
                                                 " in ("). _
                                                 Append(psProposedProject). _
                                                 Append(")")
                                Else
                                    lsSql.Append(" AND PROP.ProposedProject " & _
                                                 "='").Append(psProposedProject).Append("'")
                                End If
                            End If

                            ' The number is matched against BCPNo or TempNo exactly as passed.
                            If Not sBCPNO = "ALL" Then
                                lsSql.Append(" AND (BCPNo='" & _
                                sBCPNO & _
                                "' OR TempNo='" & _
                                sBCPNO & _
                                "')")
                            End If


                            If piPlotArea <> 0 Then
                                If piPlotArea = 1 Then
                                    lsSql.Append(" AND PlotArea <= ").Append(piPlotSize)
                                ElseIf piPlotArea = 2 Then
                                    lsSql.Append(" AND PlotArea > ").Append(piPlotSize)
                                End If
                            End If

                            If Not piProposalStatus = 0 Then
                                lsSql.Append(" AND ProposalStatus = ").Append(piProposalStatus)

                            End If

                            ' For ALL no status condition is added, so paid and unpaid challans
                            ' both appear. Any other non-PAID member narrows the result to that
                            ' status's number.
                            If Not iPaymentStatus = ChallanPaymentStatus.ALL Then
                                lsSql.Append(" AND ChallanStatus  = " & iPaymentStatus & "  ")
                            End If

                            If Not Trim(psZoneId) = "" Then
                                lsSql.Append(" AND Prop.AreaCode In ( ").Append(psZoneId).Append(")")
                            End If

                            If Not Trim(psSanctionedType) = "" Then
                                lsSql.Append(" AND CaseSubType In ( '").Append(psSanctionedType).Append("')")
                            End If

                            ' The budget-ID list goes into IN ( ) unchanged and is compared with
                            ' the detail row's BudgetID.
                            If psBudgetID <> "All" Then
                                lsSql.Append(" AND BudgetID In ( ").Append(psBudgetID).Append(")")
                            End If

                            If Not Trim(psPaymentmode) = "" Then
                                lsSql.Append(" AND TC.PaymentMode In ( ").Append(psPaymentmode).Append(")")
                            End If

                            If Len(Trim(pdtFromDate)) = 0 Then pdtFromDate = #1/1/1900#
                            If Len(Trim(pdtToDate)) = 0 Then pdtToDate = Now()
                            If pdtToDate = #1/1/1900# Then pdtToDate = Now()

                            If pdtFromDate.Year > 1900 And pdtToDate.Year > 1900 Then
                                ' Dates are filtered on the caller's msFilterOn column,
                                ' VerificationDate unless overridden.
                                lsSql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, msFilterOn, " AND ", " BETWEEN "))
                            End If

                            If Len(Trim(psSortOnColumn)) = 0 Then psSortOnColumn = " "
                            If Len(Trim(psSortOnColumn)) > 0 Then
                                If SortBy = SortOrd.ASCENDING Then
                                    lsSql.Append(" order by " & SqlSortColumn(psSortOnColumn) & " ASC ")
                                Else
                                    lsSql.Append(" order by  " & SqlSortColumn(psSortOnColumn) & " DESC ")
                                End If
                            End If
                        End If
                    Else

                        ' This is the parent-resolved variant for PAID challans. It combines the
                        ' BudgetMaster roll-up of the SQL Server Else branch with the reconcile
                        ' join and the ReconcileDate window.
                        If iPaymentStatus = ChallanPaymentStatus.PAID Then
                            lsSql.Append("SELECT CASE WHEN BCPNo IS NULL THEN TEMPNO ELSE BCPNO END AS BCPNO,CaseType,RevNo,ProposalType,ProposedProject, 
 to_char( InwardDate,'dd/mm/yyyy') as InwardDate, PLOTNO, TIKANO, HISSANO, CTSNO, FINALPLOTNO, GUTNO, ArchitectTypeName, 
 OWNERFNAME as OWNERNAME , APPLICANTNAME , NVL(Sector,0) as Sector , PlotNo, WardId, BD.Area as ChallanArea, 
 ChallanNo,to_char( ChallanDate,'dd/mm/yyyy') as ChallanDate,TotalChallanAmount, Amount as BudgetAmount,ChallanStatus,
 PLOTAREA,Prop.ProposalID as ProposalID,TC.ChallanID as ChallanID,Mst1.Id as BudgetID, PaymentMode, NVL(CaseSubType,'') as CaseSubType ")
                            ' The joins run in this order: detail rows, head A (inner), parent
                            ' Mst1, reconcile rows and then proposals. Dropping the inner join to
                            ' A would break the Mst1 lookup, which reads A.ParentID.
                            lsSql.Append(" From ").Append(msTCDataBaseName).Append("." & DBUser & " BPTMC_TemplateChallan TC " & _
                                         "Inner Join ").Append(msTCDataBaseName).Append("." & DBUser & " BPTMC_ChallanBudgetDetails BD On  TC.ChallanID = BD.ChallanID inner join ").Append(msTCDataBaseName).Append("." & DBUser & " BPTMC_BudgetMaster A ON A.Id=BD.BudgetId " & _
                                         "Left Outer Join ").Append(msTCDataBaseName).Append("." & DBUser & " BPTMC_BudgetMaster Mst1 On Mst1.Id = Case A.ParentID WHEN 0 THEN  A.ID ELSE A.ParentID  END " & _
                                         "Left Outer Join ").Append(msTCDataBaseName).Append("." & DBUser & " BPTMC_ReconcilChallan RC On  RC.ChallanID = TC.ChallanID " & _
                                         "Left Outer Join ").Append(msTCDataBaseName).Append("." & DBUser & " BPPMC_TemplateProposals Prop On Prop.ProposalID = TC.ProposalID ").Append(" Where 1 = 1 AND Amount > 0 ")

                            If Not UCase(sPropTyp) = "ALL" Then
                                If InStr(1, sPropTyp, ",") > 0 Then
                                    sPropTyp = GetComma(sPropTyp)
                                    lsSql.Append(" AND PROP.ProposalType " & _
                                 " in ("). _
                                 Append(sPropTyp). _
                                 Append(")")
                                Else
                                    lsSql.Append(" AND PROP.ProposalType " & _
                                                 "='").Append(sPropTyp).Append("'")
                                End If
                            End If

                            If Not UCase(sCaseType) = "ALL" Then
                                If InStr(1, sCaseType, ",") > 0 Then
                                    sCaseType = GetComma(sCaseType)
                                    lsSql.Append(" AND PROP.CaseType " & _
                                                 " in ("). _
                                                 Append(sCaseType). _
                                                 Append(")")
                                Else
                                    lsSql.Append(" AND PROP.CaseType " & _
                                                 "='").Append(sCaseType).Append("'")
                                End If
                            End If

                            If Not UCase(psProposedProject) = "ALL" Then
                                If InStr(1, psProposedProject, ",") > 0 Then
                                    psProposedProject = GetComma(psProposedProject)
                                    lsSql.Append(" AND PROP.ProposedProject" & _
                                                 " in ("). _
                                                 Append(psProposedProject). _
                                                 Append(")")
                                Else
                                    lsSql.Append(" AND PROP.ProposedProject " & _
                                                 "='").Append(psProposedProject).Append("'")
                                End If
                            End If

                            ' The number is matched against BCPNo or TempNo exactly as passed.
                            If Not sBCPNO = "ALL" Then
                                lsSql.Append(" AND (BCPNo='" & _
                                sBCPNO & _
                                "' OR TempNo='" & _
                                sBCPNO & _
                                "')")
                            End If


                            If piPlotArea <> 0 Then
                                If piPlotArea = 1 Then
                                    lsSql.Append(" AND PlotArea <= ").Append(piPlotSize)
                                ElseIf piPlotArea = 2 Then
                                    lsSql.Append(" AND PlotArea > ").Append(piPlotSize)
                                End If
                            End If

                            If Not piProposalStatus = 0 Then
                                lsSql.Append(" AND ProposalStatus = ").Append(piProposalStatus)

                            End If

                            If Not iPaymentStatus = ChallanPaymentStatus.ALL Then
                                lsSql.Append(" AND ChallanStatus  = " & iPaymentStatus & "  ")
                            End If

                            If Not Trim(psZoneId) = "" Then
                                lsSql.Append(" AND Prop.AreaCode In ( ").Append(psZoneId).Append(")")
                            End If

                            ' The filter is on Mst1.Id, so a parent head's ID also brings in
                            ' detail rows booked on its direct children.
                            If psBudgetID <> "All" Then
                                lsSql.Append(" AND Mst1.Id In ( ").Append(psBudgetID).Append(")")
                            End If

                            If Not Trim(psPaymentmode) = "" Then
                                lsSql.Append(" AND TC.PaymentMode In ( ").Append(psPaymentmode).Append(")")
                            End If

                            If Not Trim(psSanctionedType) = "" Then
                                lsSql.Append(" AND CaseSubType In ( '").Append(psSanctionedType).Append("')")
                            End If


                            ' Same date defaults as every other branch before the year test.
                            If Len(Trim(pdtFromDate)) = 0 Then pdtFromDate = #1/1/1900#
                            If Len(Trim(pdtToDate)) = 0 Then pdtToDate = Now()
                            If pdtToDate = #1/1/1900# Then pdtToDate = Now()

                            If pdtFromDate.Year > 1900 And pdtToDate.Year > 1900 Then
                                ' Paid challans in this variant are also windowed on ReconcileDate
                                ' rather than msFilterOn.
                                lsSql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ReconcileDate", " AND ", " BETWEEN "))
                            End If

                            If Len(Trim(psSortOnColumn)) = 0 Then psSortOnColumn = " "
                            If Len(Trim(psSortOnColumn)) > 0 Then
                                If SortBy = SortOrd.ASCENDING Then
                                    lsSql.Append(" order by " & SqlSortColumn(psSortOnColumn) & " ASC ")
                                Else
                                    lsSql.Append(" order by  " & SqlSortColumn(psSortOnColumn) & " DESC ")
                                End If
                            End If

                        Else

                            ' This is the parent-resolved variant for every status other than
                            ' PAID. It has no reconcile join, and its dates are filtered on
                            ' msFilterOn.
                            lsSql.Append("SELECT CASE WHEN BCPNo IS NULL THEN TEMPNO ELSE BCPNO END AS BCPNO,CaseType,RevNo,ProposalType,ProposedProject, 
 to_char( InwardDate,'dd/mm/yyyy') as InwardDate, PLOTNO, TIKANO, HISSANO, CTSNO, FINALPLOTNO, GUTNO, ArchitectTypeName, 
 OWNERFNAME as OWNERNAME , APPLICANTNAME , NVL(Sector,0) as Sector , PlotNo, WardId, BD.Area as ChallanArea, 
 ChallanNo,to_char( ChallanDate,'dd/mm/yyyy') as ChallanDate,TotalChallanAmount, Amount as BudgetAmount,ChallanStatus,
 PLOTAREA,Prop.ProposalID as ProposalID,TC.ChallanID as ChallanID,Mst1.Id as BudgetID, PaymentMode, NVL(CaseSubType,'') as CaseSubType ")
                            ' The FROM clause is the roll-up join chain without
                            ' BPTMC_ReconcilChallan, so each detail row appears once.
                            lsSql.Append(" From ").Append(msTCDataBaseName).Append("." & DBUser & " BPTMC_TemplateChallan TC " & _
                                         "Inner Join ").Append(msTCDataBaseName).Append("." & DBUser & " BPTMC_ChallanBudgetDetails BD On  TC.ChallanID = BD.ChallanID inner join ").Append(msTCDataBaseName).Append("." & DBUser & " BPTMC_BudgetMaster A ON A.Id=BD.BudgetId " & _
                                         "Left Outer Join ").Append(msTCDataBaseName).Append("." & DBUser & " BPTMC_BudgetMaster Mst1 On Mst1.Id = Case A.ParentID WHEN 0 THEN  A.ID ELSE A.ParentID  END " & _
                                         "Left Outer Join ").Append(msTCDataBaseName).Append("." & DBUser & " BPPMC_TemplateProposals Prop On Prop.ProposalID = TC.ProposalID ").Append(" Where 1 = 1 AND Amount > 0 ")

                            If Not UCase(sPropTyp) = "ALL" Then
                                If InStr(1, sPropTyp, ",") > 0 Then
                                    sPropTyp = GetComma(sPropTyp)
                                    lsSql.Append(" AND PROP.ProposalType " & _
                                 " in ("). _
                                 Append(sPropTyp). _
                                 Append(")")
                                Else
                                    lsSql.Append(" AND PROP.ProposalType " & _
                                                 "='").Append(sPropTyp).Append("'")
                                End If
                            End If

                            If Not UCase(sCaseType) = "ALL" Then
                                If InStr(1, sCaseType, ",") > 0 Then
                                    sCaseType = GetComma(sCaseType)
                                    lsSql.Append(" AND PROP.CaseType " & _
                                                 " in ("). _
                                                 Append(sCaseType). _
                                                 Append(")")
                                Else
                                    lsSql.Append(" AND PROP.CaseType " & _
                                                 "='").Append(sCaseType).Append("'")
                                End If
                            End If

                            If Not UCase(psProposedProject) = "ALL" Then
                                If InStr(1, psProposedProject, ",") > 0 Then
                                    psProposedProject = GetComma(psProposedProject)
                                    lsSql.Append(" AND PROP.ProposedProject" & _
                                                 " in ("). _
                                                 Append(psProposedProject). _
                                                 Append(")")
                                Else
                                    lsSql.Append(" AND PROP.ProposedProject " & _
                                                 "='").Append(psProposedProject).Append("'")
                                End If
                            End If

                            ' The number is matched against BCPNo or TempNo exactly as passed.
                            If Not sBCPNO = "ALL" Then
                                lsSql.Append(" AND (BCPNo='" & _
                                sBCPNO & _
                                "' OR TempNo='" & _
                                sBCPNO & _
                                "')")
                            End If


                            If piPlotArea <> 0 Then
                                If piPlotArea = 1 Then
                                    lsSql.Append(" AND PlotArea <= ").Append(piPlotSize)
                                ElseIf piPlotArea = 2 Then
                                    lsSql.Append(" AND PlotArea > ").Append(piPlotSize)
                                End If
                            End If

                            If Not piProposalStatus = 0 Then
                                lsSql.Append(" AND ProposalStatus = ").Append(piProposalStatus)

                            End If

                            If Not iPaymentStatus = ChallanPaymentStatus.ALL Then
                                lsSql.Append(" AND ChallanStatus  = " & iPaymentStatus & "  ")
                            End If

                            If Not Trim(psZoneId) = "" Then
                                lsSql.Append(" AND Prop.AreaCode In ( ").Append(psZoneId).Append(")")
                            End If

                            ' Passing a parent head's ID matches detail rows booked on that head
                            ' and on its direct children, as in the other roll-up branches.
                            If psBudgetID <> "All" Then
                                lsSql.Append(" AND Mst1.Id In ( ").Append(psBudgetID).Append(")")
                            End If

                            If Not Trim(psPaymentmode) = "" Then
                                lsSql.Append(" AND TC.PaymentMode In ( ").Append(psPaymentmode).Append(")")
                            End If

                            If Not Trim(psSanctionedType) = "" Then
                                lsSql.Append(" AND CaseSubType In ( '").Append(psSanctionedType).Append("')")
                            End If

                            If Len(Trim(pdtFromDate)) = 0 Then pdtFromDate = #1/1/1900#
                            If Len(Trim(pdtToDate)) = 0 Then pdtToDate = Now()
                            If pdtToDate = #1/1/1900# Then pdtToDate = Now()

                            If pdtFromDate.Year > 1900 And pdtToDate.Year > 1900 Then
                                ' The date window uses msFilterOn, as in every non-PAID branch.
                                lsSql.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, msFilterOn, " AND ", " BETWEEN "))
                            End If

                            ' No ORDER BY is added when the sort column is blank.
                            If Len(Trim(psSortOnColumn)) = 0 Then psSortOnColumn = " "
                            If Len(Trim(psSortOnColumn)) > 0 Then
                                If SortBy = SortOrd.ASCENDING Then
                                    lsSql.Append(" order by " & SqlSortColumn(psSortOnColumn) & " ASC ")
                                Else
                                    lsSql.Append(" order by  " & SqlSortColumn(psSortOnColumn) & " DESC ")
                                End If
                            End If

                        End If
                    End If


            End Select


            ' The finished text runs against the "TCDataSource" connection through GetData, and
            ' that call's DataSet becomes the return value.
            ds = GetData(lsSql.ToString, "", Nothing, "TCDataSource")


        Catch ex As Exception
            ' The exception is logged with today's date and its message and is not rethrown.
            ' Callers must therefore treat a Nothing return as a failed query.
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetBudgetWiseDetails", ex.Message)
        Finally
            ' This runs after both success and failure, dropping the builder before the method
            ' returns.
            lsSql = Nothing
        End Try
        ' Returns the DataSet from GetData, or Nothing if building or running the query threw an
        ' exception.
        Return ds
    End Function


End Class
