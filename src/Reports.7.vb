' Builds and runs a month-by-month revenue summary query over the vw_RevenueReport view, returning
' a DataSet. GetRevenue first assembles the SELECT list from a comma-separated set of budget-head
' codes. It then appends WHERE filters for department, proposed project, plot area, case track,
' case type, area and proposal type, adds a date-range filter chosen by DateType, and groups by
' month. GetQuotedList is the shared helper that turns any comma-separated filter value into a
' quoted SQL IN list. The finished SQL string is passed to clsDataAccessFunctions.GetData, and its
' DataSet is returned, or Nothing if anything in the build or the call throws.
Imports System.Data
Imports System.Data.OracleClient
Imports System.Text
Imports RALNETEC.DataAccess
Partial Public Class Reports

    ''' <summary>
    ''' Returns one row per MonthYear holding the sums of the requested revenue columns, filtered by
    ''' the arguments. The string filters treat "ALL" in any letter case as no filter, but the
    ''' defaults still restrict the query to department "BP" and case track "RT". A psbudgethead of
    ''' "NA" selects only the two month columns. The year-1900 default of pdtToDate means the range
    ''' runs up to the current moment.
    ''' </summary>
    Public Function GetRevenue(Optional ByVal sDeptNm As String = "BP", _
                                       Optional ByVal sCaseTrack As String = "RT", _
                                       Optional ByVal sCaseType As String = "ALL", _
                                       Optional ByVal sArea As String = "ALL", _
                                       Optional ByVal sProposalType As String = "ALL", _
                                       Optional ByVal iDateType As DateType = DateType.ChallanDate, _
                                       Optional ByVal pdtFromDate As Date = #01/01/2004#, _
                                        Optional ByVal pdtToDate As Date = #01/01/1900#, _
                                        Optional ByVal psbudgethead As String = "NA", Optional ByVal piPlotArea As Integer = 0, Optional ByVal piPlotSize As Integer = 1000, _
                                        Optional ByVal psProposedProject As String = "ALL") As DataSet
        ' Stays Nothing unless GetData completes, so a failure anywhere in the Try block hands
        ' Nothing to the caller.
        Dim oDs As DataSet
        Dim oSB As New StringBuilder()
        Dim sSQL As String
        Try
            ' "NA" skips the budget-head columns entirely. Any other value is split on commas and
            ' each piece is matched against the numeric codes below.
            If psbudgethead <> "NA" Then

                ' The two month columns are always selected because the query groups by them at
                ' the end.
                oSB.Append(" Select MonthYear,MonthYearInt, ")

                Dim budgetheadtemp As Object
                Dim i As Integer
                ' Split yields a String array whose items are not trimmed, so "4, 1" gives " 1",
                ' which matches no code and adds no column.
                budgetheadtemp = Split(psbudgethead, ",")
                For i = 0 To UBound(budgetheadtemp)
                    Dim budgettemp As String
                    budgettemp = budgetheadtemp(i)
                    ' Each recognised code appends one summed column ending in a comma, which is
                    ' stripped after the loop. isnull turns a NULL sum into 0 for that month.
                    ' Columns appear in the order the codes were given, and a repeated code
                    ' appends the same column again.
                    If budgettemp = "1" Then
                        oSB.Append(" isnull(sum(CertifyFees),0) as CertifyFees , ")
                    ElseIf budgettemp = "2" Then
                        oSB.Append(" isnull(sum(CompoundFees),0) as CompoundFees, ")
                    ElseIf budgettemp = "3" Then
                        oSB.Append(" isnull(sum(ControlCabin),0) as ControlCabin, ")
                    ElseIf budgettemp = "4" Then
                        oSB.Append(" isnull(sum(Premium),0) as Premium, ")
                    ElseIf budgettemp = "5" Then
                        oSB.Append(" isnull(sum(CoveragePremium),0) as CoveragePremium, ")
                    ElseIf budgettemp = "6" Then
                        oSB.Append(" isnull(sum(Deposit),0) as Deposit, ")
                    ElseIf budgettemp = "7" Then
                        oSB.Append(" isnull(sum(DevelopementInt),0) as DevelopementInt, ")
                    ElseIf budgettemp = "8" Then
                        oSB.Append(" isnull(sum(Fire),0) as Fire, ")
                    ElseIf budgettemp = "9" Then
                        oSB.Append(" isnull(sum(ITPremium),0) as ITPremium, ")
                    ElseIf budgettemp = "10" Then
                        oSB.Append(" isnull(sum(LicensedEngineer),0) as LicensedEngineer, ")
                    ElseIf budgettemp = "11" Then
                        oSB.Append(" isnull(sum(Malmasala),0) as Malmasala, ")
                    ElseIf budgettemp = "12" Then
                        oSB.Append(" isnull(sum(PMCCharges),0) as PMCCharges, ")
                    ElseIf budgettemp = "13" Then
                        oSB.Append(" isnull(sum(RenewalFees),0) as RenewalFees, ")
                    ElseIf budgettemp = "14" Then
                        oSB.Append(" isnull(sum(TadjodFees),0) as TadjodFees, ")
                    ElseIf budgettemp = "15" Then
                        oSB.Append(" isnull(sum(TenamentPremium),0) as TenamentPremium, ")
                    ElseIf budgettemp = "16" Then
                        oSB.Append(" isnull(sum(TowerPremium),0) as TowerPremium, ")
                    ElseIf budgettemp = "17" Then
                        oSB.Append(" isnull(sum(ZoneCertificateFees),0) as ZoneCertificateFees, ")
                    ElseIf budgettemp = "18" Then
                        oSB.Append(" isnull(sum(ZoneConversion),0) as ZoneConversion, ")
                    ElseIf budgettemp = "19" Then
                        oSB.Append(" isnull(sum(SecurityDeposit),0) as SecurityDeposit, ")
                    ElseIf budgettemp = "20" Then
                        oSB.Append(" isnull(sum(SparePremium),0) as SparePremium, ")
                    ElseIf budgettemp = "21" Then
                        oSB.Append(" isnull(sum(StructualEngineer),0) as StructualEngineer, ")
                    ElseIf budgettemp = "22" Then
                        oSB.Append(" isnull(sum(TerracePremium),0) as TerracePremium, ")
                    ElseIf budgettemp = "23" Then
                        oSB.Append(" isnull(sum(RightInfoFee),0) as RightInfoFee, ")
                    ElseIf budgettemp = "24" Then
                        oSB.Append(" isnull(sum(Other),0) as Other, ")
                    ElseIf budgettemp = "25" Then
                        oSB.Append(" isnull(sum(ChallanLateFee),0) as ChallanLateFee, ")
                    ElseIf budgettemp = "26" Then
                        oSB.Append(" isnull(sum(BasementStore),0) as BasementStore, ")
                    ElseIf budgettemp = "27" Then
                        oSB.Append(" isnull(sum(InternalRoad),0) as InternalRoad, ")
                    ElseIf budgettemp = "28" Then
                        oSB.Append(" isnull(sum(LandDevelopment),0) as LandDevelopment, ")
                    ElseIf budgettemp = "29" Then
                        oSB.Append(" isnull(sum(ColumnExcavation),0) as ColumnExcavation, ")
                    ElseIf budgettemp = "30" Then
                        oSB.Append(" isnull(sum(BasementLowLevelPermanant),0) as BasementLowLevelPermanant, ")
                    ElseIf budgettemp = "31" Then
                        oSB.Append(" isnull(sum(MRTPFee),0) as MRTPFee, ")
                    ElseIf budgettemp = "32" Then
                    ElseIf budgettemp = "33" Then
                    ElseIf budgettemp = "34" Then
                    ElseIf budgettemp = "35" Then
                    ElseIf budgettemp = "36" Then
                    ElseIf budgettemp = "37" Then
                    ElseIf budgettemp = "37" Then
                    ElseIf budgettemp = "39" Then
                    ElseIf budgettemp = "40" Then
                    ElseIf budgettemp = "41" Then
                    ElseIf budgettemp = "42" Then
                    ElseIf budgettemp = "43" Then
                    ElseIf budgettemp = "44" Then
                    ElseIf budgettemp = "45" Then
                    ElseIf budgettemp = "46" Then
                    ElseIf budgettemp = "47" Then
                    ElseIf budgettemp = "48" Then
                    ElseIf budgettemp = "49" Then
                    ElseIf budgettemp = "50" Then
                    ElseIf budgettemp = "51" Then
                        ' Codes 32 to 50 match branches that append nothing, so they contribute no
                        ' column; code 51 is the one that selects ConversionCharges.
                        oSB.Append(" isnull(sum(ConversionCharges),0) as ConversionCharges, ")
                    ElseIf budgettemp = "53" Then
                        oSB.Append(" isnull(sum(ZoneDemarcationFees),0) as ZoneDemarcationFees, ")
                    ElseIf budgettemp = "55" Then
                        oSB.Append(" isnull(sum(DPSitePlan),0) as DPSitePlan, ")
                    ElseIf budgettemp = "57" Then
                        oSB.Append(" isnull(sum(TDRUtilization),0) as TDRUtilization, ")
                    ElseIf budgettemp = "59" Then
                        oSB.Append(" isnull(sum(BFormFee),0) as BFormFee, ")
                    ElseIf budgettemp = "61" Then
                        oSB.Append(" isnull(sum(TPSitePlan),0) as TPSitePlan, ")
                    ElseIf budgettemp = "63" Then
                        oSB.Append(" isnull(sum(PlanningUnit),0) as PlanningUnit, ")
                    ElseIf budgettemp = "66" Then
                        oSB.Append(" isnull(sum(DPPlanSet),0) as DPPlanSet, ")
                    ElseIf budgettemp = "67" Then
                        oSB.Append(" isnull(sum(DPReport),0) as DPReport, ")
                    ElseIf budgettemp = "69" Then
                        oSB.Append(" isnull(sum(ListofReservation),0) as ListofReservation, ")
                    ElseIf budgettemp = "71" Then
                        oSB.Append(" isnull(sum(TDRScrutiny),0) as TDRScrutiny, ")
                    ElseIf budgettemp = "73" Then
                        oSB.Append(" isnull(sum(DCRule),0) as DCRule, ")
                    ElseIf budgettemp = "75" Then
                        oSB.Append(" isnull(sum(ClubHouse),0) as ClubHouse, ")
                    ElseIf budgettemp = "77" Then
                        oSB.Append(" isnull(sum(GunthewariScrutinyFee),0) as GunthewariScrutinyFee, ")
                    ElseIf budgettemp = "78" Then
                        oSB.Append(" isnull(sum(GunthewariLandDevelopment),0) as GunthewariLandDevelopment, ")
                    ElseIf budgettemp = "79" Then
                        oSB.Append(" isnull(sum(GunthewariBuildingDevelopment),0) as GunthewariBuildingDevelopment, ")
                    ElseIf budgettemp = "80" Then
                        oSB.Append(" isnull(sum(GunthewariCompoundFee),0) as GunthewariCompoundFee, ")
                    ElseIf budgettemp = "81" Then
                        oSB.Append(" isnull(sum(GunthewariScrutinyFeeG),0) as GunthewariScrutinyFeeG, ")
                    ElseIf budgettemp = "82" Then
                        oSB.Append(" isnull(sum(GunthewariLandDevelopmentG),0) as GunthewariLandDevelopmentG, ")
                    ElseIf budgettemp = "83" Then
                        oSB.Append(" isnull(sum(GunthewariBuildingDevelopmentG),0) as GunthewariBuildingDevelopmentG, ")
                    ElseIf budgettemp = "84" Then
                        oSB.Append(" isnull(sum(GunthewariCompoundFeeG),0) as GunthewariCompoundFeeG, ")
                    ElseIf budgettemp = "85" Then
                        oSB.Append(" isnull(sum(TDRInfrastructuralcharges),0) as TDRInfrastructuralcharges, ")
                    ElseIf budgettemp = "86" Then
                        oSB.Append(" isnull(sum(TDRInfrastructuralchargesG),0) as TDRInfrastructuralchargesG, ")
                    ElseIf budgettemp = "87" Then
                        oSB.Append(" isnull(sum(WaterLineDvpcharges),0) as WaterLineDvpcharges, ")
                    ElseIf budgettemp = "88" Then
                        oSB.Append(" isnull(sum(WaterLineDvpchargesG),0) as WaterLineDvpchargesG, ")
                    ElseIf budgettemp = "89" Then
                        oSB.Append(" isnull(sum(BettermentchargesG),0) as BettermentchargesG, ")
                    ElseIf budgettemp = "90" Then
                        oSB.Append(" isnull(sum(Bettermentcharges),0) as Bettermentcharges, ")
                    ElseIf budgettemp = "91" Then
                        oSB.Append(" isnull(sum(PremiumforAddtnlFSIEducational),0) as PremiumforAddtnlFSIEducational, ")
                    ElseIf budgettemp = "92" Then
                        oSB.Append(" isnull(sum(PremiumforAddtnlFSIMedical),0) as PremiumforAddtnlFSIMedical, ")
                    ElseIf budgettemp = "93" Then
                        oSB.Append(" isnull(sum(PremiumforAddtnlFSIStarHotel),0) as PremiumforAddtnlFSIStarHotel, ")
                    ElseIf budgettemp = "94" Then
                        oSB.Append(" isnull(sum(PremiumforAddtnlFSIEducationalG),0) as PremiumforAddtnlFSIEducationalG, ")
                    ElseIf budgettemp = "95" Then
                        oSB.Append(" isnull(sum(PremiumforAddtnlFSIMedicalG),0) as PremiumforAddtnlFSIMedicalG, ")
                    ElseIf budgettemp = "96" Then
                        oSB.Append(" isnull(sum(PremiumforAddtnlFSIStarHotelG),0) as PremiumforAddtnlFSIStarHotelG, ")
                    ElseIf budgettemp = "97" Then
                        oSB.Append(" isnull(sum(Digitalsignaturefee),0) as Digitalsignaturefee, ")
                    ElseIf budgettemp = "98" Then
                        oSB.Append(" isnull(sum(UpakarG),0) as UpakarG, ")
                    ElseIf budgettemp = "99" Then
                        oSB.Append(" isnull(sum(Upakar),0) as Upakar, ")
                    ElseIf budgettemp = "1001" Then
                        oSB.Append(" isnull(sum(ScrutinyAmount),0) as ScrutinyAmount, ")
                    ElseIf budgettemp = "1002" Then
                        oSB.Append(" isnull(sum(DevelopmentCharges),0) as DevelopmentCharges, ")
                    ElseIf budgettemp = "1003" Then
                        oSB.Append(" isnull(sum(BalconyCharges),0) as BalconyCharges, ")
                    ElseIf budgettemp = "1004" Then
                        oSB.Append(" isnull(sum(StaircaseCharges),0) as StaircaseCharges, ")
                    ElseIf budgettemp = "1005" Then
                        oSB.Append(" isnull(sum(PassageCharges),0) as PassageCharges, ")
                    ElseIf budgettemp = "1006" Then
                        oSB.Append(" isnull(sum(HardShipCharges),0) as HardShipCharges, ")
                    ElseIf budgettemp = "1007" Then
                        oSB.Append(" isnull(sum(LiftMachineRoomCharges),0) as LiftMachineRoomCharges, ")
                    ElseIf budgettemp = "1008" Then
                        oSB.Append(" isnull(sum(RadaRodaChrges),0) as RadaRodaChrges, ")
                    ElseIf budgettemp = "1009" Then
                        oSB.Append(" isnull(sum(BasementChrges),0) as BasementChrges, ")
                    ElseIf budgettemp = "1111" Then
                        ' Codes 1111 and 1112 sit outside the 1001–1009 run. Any code not listed
                        ' in this chain, such as 52 or 100, falls through End If without adding a
                        ' column.
                        oSB.Append(" isnull(sum(ChallanAmount),0) as ChallanAmount, ")
                    ElseIf budgettemp = "1112" Then
                        oSB.Append(" isnull(sum(TotalRadaRodaCharges),0) as TotalRadaRodaCharges, ")
                    End If
                Next i
            Else
                ' Without budget heads the select list is only the two grouping columns, still
                ' followed by a comma that the trim below removes.
                oSB.Append(" Select MonthYear,MonthYearInt, ")
            End If
            ' For psbudgethead "4,1" the trimmed text is "Select MonthYear,MonthYearInt,
            ' isnull(sum(Premium),0) as Premium,  isnull(sum(CertifyFees),0) as CertifyFees,".
            ' TrimEnd then drops that final comma. Trim must run first, because the trailing space
            ' would otherwise stop TrimEnd from reaching the comma.
            sSQL = oSB.ToString().Trim()
            sSQL = sSQL.TrimEnd(","c)
            ' Rebuilding the builder from the cleaned text lets FROM and the filters be appended
            ' after a select list that no longer ends in a comma.
            oSB = New StringBuilder()
            oSB.Append(sSQL)
            ' The always-true "1=1" lets every later filter begin with " AND ", whichever of them
            ' are actually applied.
            oSB.Append(" FROM vw_RevenueReport Prop where 1=1 ")


            ' If the value contains a comma, it goes through GetQuotedList into an IN list, so
            ' "BP,TP" becomes CaseDept in ('BP','TP'). A single value becomes an equality test
            ' with any embedded single quotes doubled. UCase is used only for the ALL check, and
            ' the value itself is sent unchanged.
            If UCase(sDeptNm) <> "ALL" Then
                If InStr(1, sDeptNm, ",") > 0 Then
                    sDeptNm = GetQuotedList(sDeptNm)
                    oSB.Append(" AND PROP.CaseDept in (").Append(sDeptNm).Append(")")
                Else
                    oSB.Append(" AND PROP.CaseDept ='").Append(Replace(sDeptNm, "'", "''")).Append("'")
                End If
            End If

            ' ProposedProject follows the same ALL / list / single-value rule as the department
            ' filter.
            If UCase(psProposedProject) <> "ALL" Then
                If InStr(1, psProposedProject, ",") > 0 Then
                    psProposedProject = GetQuotedList(psProposedProject)
                    oSB.Append(" AND PROP.ProposedProject in (").Append(psProposedProject).Append(")")
                Else
                    oSB.Append(" AND PROP.ProposedProject ='").Append(Replace(psProposedProject, "'", "''")).Append("'")
                End If
            End If

            ' piPlotArea chooses the plot-size comparison: 0 adds no filter, 1 keeps PlotArea at
            ' or below piPlotSize, and 2 keeps it above. Any other value adds nothing. With the
            ' default size, 1 produces "PlotArea <= 1000".
            If piPlotArea <> 0 Then
                If piPlotArea = 1 Then
                    oSB.Append(" AND PlotArea <= ").Append(piPlotSize)
                ElseIf piPlotArea = 2 Then
                    oSB.Append(" AND PlotArea > ").Append(piPlotSize)
                End If
            End If

            ' Case track, case type, area code and proposal type repeat the department pattern,
            ' each against its own column of the view.
            If UCase(sCaseTrack) <> "ALL" Then
                If InStr(1, sCaseTrack, ",") > 0 Then
                    sCaseTrack = GetQuotedList(sCaseTrack)
                    oSB.Append(" AND PROP.CaseTrack in (").Append(sCaseTrack).Append(")")
                Else
                    oSB.Append(" AND PROP.CaseTrack ='").Append(Replace(sCaseTrack, "'", "''")).Append("'")
                End If

            End If

            If UCase(sCaseType) <> "ALL" Then
                If InStr(1, sCaseType, ",") > 0 Then
                    sCaseType = GetQuotedList(sCaseType)
                    oSB.Append(" AND PROP.CaseType  in (").Append(sCaseType).Append(")")
                Else
                    oSB.Append(" AND PROP.CaseType ='").Append(Replace(sCaseType, "'", "''")).Append("'")
                End If
            End If

            If UCase(sArea) <> "ALL" Then
                If InStr(1, sArea, ",") > 0 Then
                    sArea = GetQuotedList(sArea)
                    oSB.Append(" AND PROP.AreaCode in (").Append(sArea).Append(")")
                Else
                    oSB.Append(" AND PROP.AreaCode ='").Append(Replace(sArea, "'", "''")).Append("'")
                End If

            End If

            If UCase(sProposalType) <> "ALL" Then
                If InStr(1, sProposalType, ",") > 0 Then
                    sProposalType = GetQuotedList(sProposalType)
                    oSB.Append(" AND PROP.ProposalType  in (").Append(sProposalType).Append(")")
                Else
                    oSB.Append(" AND PROP.ProposalType ='").Append(Replace(sProposalType, "'", "''")).Append("'")
                End If
            End If


            ' The year-1900 default acts as "no end date" and is replaced by the current date and
            ' time before the range is built.
            If pdtToDate = #1/1/1900# Then pdtToDate = Now
            ' This chooses which date column the range applies to. Every case also excludes rows
            ' whose PaymentDate holds the year-1900 value. A DateType not listed here adds no date
            ' condition at all. The from and to dates, the column name, the " AND " prefix and the
            ' " BETWEEN " operator go to GetDateRangeFilteration, and its text is appended as
            ' returned.
            Select Case iDateType
                ' The PaymentDate option ranges over the ApprovalDate column, whereas
                ' PaymentDateonly below ranges over PaymentDate itself.
                Case DateType.PaymentDate
                    oSB.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ApprovalDate", " AND ", " BETWEEN ") + "  AND PaymentDate <> '01/01/1900' ")
                Case DateType.InwardDate
                    oSB.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "InwardDate", " AND ", " BETWEEN ") + "  AND PaymentDate <> '01/01/1900' ")
                ' The CCDate option also requires a non-empty CCNo and a CCDATE other than the
                ' year-1900 value.
                Case DateType.CCDate
                    oSB.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "CCDate", " AND ", " BETWEEN ") + "    AND CCNo <> ''  AND CCDATE <>'01/01/1900'  AND PaymentDate <> '01/01/1900' ")
                Case DateType.ChallanDate
                    oSB.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "ChallanDate", " AND ", " BETWEEN ") + " AND PaymentDate <> '01/01/1900'")
                Case DateType.PaymentDateonly
                    oSB.Append(clsEnums.GetDateRangeFilteration(pdtFromDate, pdtToDate, "PaymentDate", " AND ", " BETWEEN ") + " AND PaymentDate <> '01/01/1900'")
            End Select
            ' Grouping collapses the filtered rows to one row per month. Ordering by the integer
            ' MonthYearInt, rather than the MonthYear text, sorts the months by that number
            ' instead of alphabetically.
            oSB.Append(" Group By MonthYear, MonthYearInt ").Append(" Order by MonthYearInt")


            ' The finished SQL text goes to GetData along with the "TCDataSource" name, and the
            ' DataSet it returns becomes the method's result.
            oDs = clsDataAccessFunctions.GetData(oSB.ToString(), "", Nothing, "TCDataSource")

        Catch ex As Exception
            ' The exception message is logged with today's date and the method name, then
            ' swallowed. The caller sees only a Nothing result and no exception.
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "Reports", "GetRevenue", ex.Message)
        Finally
            ' This runs on both the success and failure paths. Clearing the builder does not touch
            ' oDs, so whatever oDs holds is still returned.
            oSB = Nothing
        End Try
        Return oDs
    End Function

    ''' <summary>
    ''' Turns a comma-separated string into a quoted SQL IN list, doubling any embedded single
    ''' quote, so "O'K,BP" becomes "'O''K','BP'". Items are not trimmed, and empty items become '',
    ''' so "BP," yields "'BP',''".
    ''' </summary>
    Private Shared Function GetQuotedList(ByVal sValues As String) As String
        Dim aValues() As String = Split(sValues, ",")
        For j As Integer = 0 To UBound(aValues)
            aValues(j) = "'" & Replace(aValues(j), "'", "''") & "'"
        Next j
        Return String.Join(",", aValues)
    End Function

End Class
