Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.Wrapper2
Imports Xunit

''' <summary>
''' The jobs of TaxWrapper as the host calls them, with catalog 2025 in demo mode. Expected
''' figures are worked by hand from the 2025 tables in the catalog files.
''' </summary>
Public Class WrapperTests

    ''' <summary>
    ''' The host's own start: the year/region/demo constructor, a pay date in 2025, a state and a
    ''' weekly pay of the amount given.
    ''' </summary>
    Friend Shared Function Engine(ByVal state As String, ByVal amount As Double) As TaxWrapper
        ' The constructor's arguments are year 2025, region 0 and demo on. The date then falls
        ' inside that year, and the date chooses which tax object version is loaded (see
        ' ChangingTheDateReselectsTheVersion).
        Dim w As New TaxWrapper(2025, 0, True)
        w.EffectiveDate = #6/15/2025#
        w.SelectState(state)
        w.PayPeriodMgr.Period = pbPeriodWorked.Weekly
        ' An amount of 0 adds no line, so tests that build their own earnings lines start with
        ' none.
        If amount <> 0 Then w.Earnings.Add(amount)
        Return w
    End Function

    <Fact>
    Public Sub OpensTheCatalogOfTheYear()
        Dim w As TaxWrapper = Engine("CA", 0)
        ' In demo mode the 2025 catalog opens at revision "2025-Y" with 8 revisions, and 2025 is
        ' the only available year. Asking for 2019 fails with a message that names the year.
        Assert.Equal("2025-Y", w.TaxCatalogRevision)
        Assert.Equal(8, w.CatalogRevisions.Length)
        Assert.Equal(New Integer() {2025}, TaxWrapper.AvailableYears)
        Assert.True(w.IsDemo)
        Assert.Equal(2025, w.CatalogYear)
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Function() New TaxWrapper(2019, 0, True))
        Assert.Contains("Catalog for the year 2019 was not found.", ex.Message)
    End Sub

    <Fact>
    Public Sub ChoosesTheStateByAbbreviation()
        ' The lower-case "ca" is accepted, so the abbreviation is matched without regard to case.
        ' An unknown "XX" leaves no state withholding and no local taxes.
        Dim w As TaxWrapper = Engine("ca", 0)
        Assert.Equal(53, w.ValidStates.Count)
        Assert.Equal(pbTaxObjId.pbCA, w.StateTaxObj.TaxObjId)
        Assert.Equal("Per Allows", w.StAllow1Name)
        Assert.Equal(2, w.StAllowFieldCount)
        Assert.Equal("Single", w.StMarStatusDescs.Item("S").Desc)
        Assert.Equal("DE-4", w.StateW4Name)
        Assert.Equal("DE-44", w.StateTaxGuide)
        w.SelectState("XX")
        Assert.False(w.StHasWHTax)
        Assert.Equal(0, w.StLocalTaxes.Count)
    End Sub

    <Fact>
    Public Sub PayPeriodsAnnualizeAndDeannualize()
        Dim w As TaxWrapper = Engine("TX", 0)
        w.PayPeriodMgr.Period = pbPeriodWorked.Monthly
        ' Monthly 1000 annualizes to 12 × 1000 = 12000. Two-week Other periods give 52 / 2 = 26
        ' periods, so 1000 annualizes to 26000.
        Assert.Equal(12000.0, w.Annual(1000))
        Assert.Equal(1000.0, w.Deannual(12000, 0))
        w.PayPeriodMgr.SetOtherPeriod(2, pbOtherPeriodUnits.Weeks)
        Assert.Equal(26000.0, w.Annual(1000))
    End Sub

    <Fact>
    Public Sub FederalAndStateTaxesOfAWeeklyPay()
        Dim w As TaxWrapper = Engine("CA", 1000)
        w.Calculate()
        ' Social security is 1000 × 0.062 = 62 and Medicare is 1000 × 0.0145 = 14.5. Net pay is
        ' the gross less every tax figure below.
        Assert.Equal(80.8, w.FedWH)
        Assert.Equal(62.0, w.FedSSTax)
        Assert.Equal(14.5, w.FedMediCareTax)
        Assert.Equal(0.0, w.FedMediCareSurTax)
        Assert.Equal(28.88, w.StWH)
        Assert.Equal(12.0, w.StLocTax1Tax)
        Assert.Equal(1000 - 80.8 - 62 - 14.5 - 28.88 - 12, w.NetPay, 6)
    End Sub

    <Fact>
    Public Sub SocialSecurityStopsAtTheWageBaseAndTheSurtaxStartsAt200000()
        Dim w As TaxWrapper = Engine("TX", 1000)
        ' Only 500 of this pay is under the wage base: 31 = 500 × 0.062. So the base sits 500
        ' above 175600.
        w.FedSSYrToDateEarn = 175600
        w.Calculate()
        Assert.Equal(31.0, w.FedSSTax)
        ' YrToDateEarnings at 199500 carries this pay to 200500. Social security drops to 0, and
        ' the surtax takes 500 × 0.009 = 4.5 on the part above 200000. The Medicare total becomes
        ' 14.5 + 4.5.
        w.YrToDateEarnings = 199500
        w.Calculate()
        Assert.Equal(0.0, w.FedSSTax)
        Assert.Equal(4.5, w.FedMediCareSurTax)
        Assert.Equal(14.5 + 4.5, w.FedMedicareTotalTax, 6)
    End Sub

    <Fact>
    Public Sub FederalInputsChangeTheWithholding()
        Dim w As TaxWrapper = Engine("TX", 1000)
        w.FedAddedWH = 10
        w.FedUseWholeDollarRounding = True
        w.Calculate()
        ' 80.8 plus the added 10 is 90.8, which whole-dollar rounding makes 91.
        Assert.Equal(91.0, w.FedWH)
        ' Assigning FedWH locks it, and Calculate then leaves the assigned 50 in place.
        w.FedWH = 50
        w.Calculate()
        Assert.True(w.FedWHLocked)
        Assert.Equal(50.0, w.FedWH)
    End Sub

    <Fact>
    Public Sub EarningsLinesCanBeExcludedFlatRatedOrImputed()
        Dim w As TaxWrapper = Engine("CA", 0)
        ' Excluding the line from social security leaves federal withholding at the unexcluded
        ' figure of 80.8.
        w.Earnings.AddExcluded(1000, pbExclude.IsFedXSs)
        w.Calculate()
        Assert.Equal(0.0, w.FedSSTax)
        Assert.Equal(80.8, w.FedWH)
        w.Earnings.RemoveAll()
        ' A flat line takes its own rates: 1000 × 0.22 = 220 federal and 1000 × 0.05 = 50 state.
        w.Earnings.AddFlat(1000, 0.22, 0.05)
        w.Calculate()
        Assert.Equal(220.0, w.FedWH)
        Assert.Equal(50.0, w.StWH)
        w.Earnings.RemoveAll()
        w.Earnings.Add(900)
        ' The imputed 100 counts in the taxable gross but is taken back out of net pay, as the
        ' next assertion works out.
        w.Earnings.Add(100).IsImputed = True
        w.Calculate()
        Assert.Equal(100.0, w.ImputedAmount)
        Assert.Equal(1000 - 100 - w.FedWH - w.FedSSTax - w.FedMediCareTax - w.StWH - w.StLocTax1Tax, w.NetPay, 6)
        w.Earnings.ZeroAll()
        w.Calculate()
        Assert.Equal(0.0, w.FedWH)
        Dim extra As IEarningsLine = w.Earnings.Add(300)
        w.Earnings.ClearLine(w.Earnings.EarningLines.Item(0))
        w.Earnings.RemoveLine(extra)
        w.Calculate()
        Assert.Equal(2, w.Earnings.EarningLines.Count)
        Assert.False(w.Earnings.EarningLines.Item(0).IsImputed)
        Assert.Equal(0.0, w.Earnings.TotalEarnings)
    End Sub

    <Fact>
    Public Sub PreTaxPlansReduceTheTaxesThatRecognizeThem()
        Dim w As TaxWrapper = Engine("TX", 1000)
        ' A 10% 401(k) on 1000 is 100. It lowers federal withholding from 80.8 to 68.8, but social
        ' security stays at 62 because that tax does not recognize the plan.
        w.PreTaxPlans.AddPlan("401(k)", 0.1, 0, pbPreTaxType.Plan401k)
        w.Calculate()
        Assert.Equal(100.0, w.PreTaxRetirementTotal)
        Assert.Equal(68.8, w.FedWH)
        Assert.Equal(62.0, w.FedSSTax)
        ' A 125 plan of 100 is recognized by social security: (1000 − 100) × 0.062 = 55.8.
        w.PreTaxPlans.AddPlan("Cafeteria", 0, 100, pbPreTaxType.Plan125)
        w.Calculate()
        Assert.Equal(100.0, w.PreTaxMedicalTotal)
        Assert.Equal(55.8, w.FedSSTax)
    End Sub

    <Fact>
    Public Sub The401kLimitCapsTheContributionUnlessItIsOff()
        Dim w As TaxWrapper = Engine("TX", 1000)
        ' With 23450 already contributed, the 100 asked for is held to the 50 left under the
        ' annual limit. Turning Apply401kLimits off restores the full 100.
        w.PreTaxPlans.YTDPlan401kContribution = 23450
        Dim plan As IPreTaxPlan = w.PreTaxPlans.AddPlan("401(k)", 0.1, 0, pbPreTaxType.Plan401k)
        w.Calculate()
        Assert.Equal(50.0, plan.Amount)
        w.Apply401kLimits = False
        w.Calculate()
        Assert.Equal(100.0, plan.Amount)
    End Sub

    <Fact>
    Public Sub StateInputsAllowancesAddedWithholdingAndLowIncome()
        Dim w As TaxWrapper = Engine("CA", 1000)
        ' One allowance lowers CA withholding from 28.88 to 25.73, and the added 5 goes on top of
        ' that.
        w.StAllow1 = 1
        w.StAddedWH = 5
        w.Calculate()
        Assert.Equal(25.73 + 5, w.StWH, 6)
        w = Engine("CA", 300)
        ' With the low-income exemption applied, 300 weekly falls below it, and withholding is 0.
        w.StApplyLowIncomeExemption = True
        w.Calculate()
        Assert.True(w.StCurCalcBelowExemption)
        Assert.Equal(0.0, w.StWH)
    End Sub

    <Fact>
    Public Sub OtherAndLocalTaxesTakeDefinitionsRatesAndLocks()
        ' NY's third local slot is the city tax. Selecting the NYC(R) definition with a marital
        ' status of "S" gives 32.62 on 1000.
        Dim w As TaxWrapper = Engine("NY", 1000)
        Assert.Equal("City Tax", w.StLocTax3ShortName)
        w.StLocTax3SelectDefinition("NYC(R)")
        w.NYCMaritalStatus = "S"
        w.Calculate()
        Assert.Equal("NYC(R)", w.StLocTax3Selected.Name)
        Assert.Equal(32.62, w.StLocTax3Tax)
        w = Engine("CA", 1000)
        ' A rate set directly replaces the definition's rate: 1000 × 0.011 = 11. Assigning the tax
        ' then locks it at 5.
        w.StLocTax1Rate = 0.011
        w.Calculate()
        Assert.Equal(11.0, w.StLocTax1Tax)
        w.StLocTax1Tax = 5
        w.Calculate()
        Assert.True(w.StLocTax1Locked)
        Assert.Equal(5.0, w.StLocTax1Tax)
        ' Two KY locals, one per slot, are calculated separately on the same pay: 10.5 and 25.
        w = Engine("KY", 1000)
        w.StLocTax1SelectDefinition("Campbell")
        w.StLocTax2SelectDefinition("Newport")
        w.Calculate()
        Assert.Equal(10.5, w.StLocTax1Tax)
        Assert.Equal(25.0, w.StLocTax2Tax)
        w = Engine("AL", 1000)
        w.StLocTax1SelectDefinition("Red Bay")
        w.Calculate()
        Assert.Equal(5.0, w.StLocTax1Tax)
    End Sub

    <Fact>
    Public Sub StateSpecificSettings()
        ' The AZ rate chosen applies to the whole pay: 1000 × 0.025 = 25. The later states only
        ' check that their settings read back as set.
        Dim w As TaxWrapper = Engine("AZ", 1000)
        w.AZRate = 0.025
        w.Calculate()
        Assert.Equal(25.0, w.StWH)
        w = Engine("CO", 1000)
        w.COOccPrivTax = "Denver"
        Assert.Equal("Denver", w.COOccPrivTax)
        w = Engine("DE", 1000)
        w.DEWilmingtonTax = True
        Assert.True(w.DEWilmingtonTax)
        w = Engine("MA", 1000)
        w.MAProRateFica = True
        Assert.True(w.MAProRateFica)
        w = Engine("OR", 1000)
        w.ORWBFHrs = 40
        Assert.Equal(40.0, w.ORWBFHrs)
        w = Engine("NY", 1000)
        w.NYCDependents = 2
        Assert.Equal(2, w.NYCDependents)
    End Sub

    <Fact>
    Public Sub CalculateRaisesCalcCompleted()
        Dim w As TaxWrapper = Engine("TX", 1000)
        Dim completed As Integer = 0
        ' CalcCompleted fires once for each Calculate.
        AddHandler w.CalcCompleted, Sub() completed += 1
        w.Calculate()
        Assert.Equal(1, completed)
    End Sub

    <Fact>
    Public Sub GrossUpFindsTheGrossForATargetNetPay()
        Dim w As TaxWrapper = Engine("CA", 1000)
        Dim assigned As Boolean = False
        AddHandler w.GrossUpLineAssigned, Sub() assigned = True
        ' Assigning NetPay asks Calculate to gross up. Calculate raises GrossUpLineAssigned, locks
        ' net pay at 900 and raises earnings above 1100 to reach it.
        w.NetPay = 900
        w.Calculate()
        Assert.True(assigned)
        Assert.True(w.NetPayLocked)
        Assert.Equal(900.0, w.NetPay, 2)
        w.NetPayLocked = False
        Assert.Equal(900.0, w.NetPay, 2)
        Assert.True(w.Earnings.TotalEarnings > 1100)
        ' Removing a line ahead of the gross-up line moves its index down, from 1 to 0.
        w.Earnings.GrossUpLine = 1
        w.Earnings.RemoveLine(w.Earnings.EarningLines.Item(0))
        Assert.Equal(0, w.Earnings.GrossUpLine)
    End Sub

    <Fact>
    Public Sub DescribesTheCalculation()
        Dim w As TaxWrapper = Engine("CA", 1000)
        ' Plans of 60 and 40 make the same 100 as the 10% plan, so federal withholding is again
        ' 68.8. With DescribeCalc on, each employee tax also records lines naming each plan and
        ' the annualized figure.
        w.PreTaxPlans.AddPlan("401(k)", 0, 60, pbPreTaxType.Plan401k)
        w.PreTaxPlans.AddPlan("Catch-up", 0, 40, pbPreTaxType.Plan401kCatchUp)
        w.DescribeCalc = True
        w.Calculate()
        Assert.Contains(w.FedTaxObj.EmployeeTaxes(0).CalcDesc, Function(l) l.Contains("(401(k) Plan)"))
        Assert.Contains(w.FedTaxObj.EmployeeTaxes(0).CalcDesc, Function(l) l.Contains("(Plan401kCatchUp)"))
        Assert.Contains(w.FedTaxObj.EmployeeTaxes(0).CalcDesc, Function(l) l.Contains("annualized is"))
        Assert.Contains(w.StateTaxObj.EmployeeTaxes(0).CalcDesc, Function(l) l.Contains("Standard Exemption"))
        Assert.StartsWith("Total Earnings is:", w.NetPayDesc(0))
        Assert.Equal(68.8, w.FedWH)
    End Sub

    <Fact>
    Public Sub ChangingTheDateReselectsTheVersion()
        Dim w As TaxWrapper = Engine("CO", 1000)
        ' The implementation date picks the tax object version, giving Fed2509 and CO2409 late in
        ' the year. ResetDates to June brings back 2501 and 2401. SwitchToDate reselects the state
        ' version for its date.
        w.ImplementationDate = #12/30/2025#
        Assert.Equal("alteviaFed2509", w.FedTaxObj.GetType.Name)
        Assert.Equal("alteviaCO2409", w.StateTaxObj.GetType.Name)
        w.ResetDates(#6/1/2025#, #6/1/2025#, False)
        Assert.Equal("alteviaFed2501", w.FedTaxObj.GetType.Name)
        Assert.Equal("alteviaCO2401", w.StateTaxObj.GetType.Name)
        w.ImplementationDate = #6/1/2025#
        w.SwitchToDate(#12/30/2025#)
        Assert.Equal("alteviaCO2409", w.StateTaxObj.GetType.Name)
    End Sub

    <Fact>
    Public Sub ResetEngineAndCloneKeepCopiesApart()
        Dim w As TaxWrapper = Engine("CA", 1000)
        w.Calculate()
        ' The clone owns its earnings, so adding 500 to it leaves the original at 1000 and 80.8.
        ' ResetEngine then clears the earnings, the results and the net pay lock.
        Dim c As TaxWrapper = CType(w.Clone, TaxWrapper)
        c.Earnings.Add(500)
        c.Calculate()
        Assert.Equal(1000.0, w.Earnings.TotalEarnings)
        Assert.Equal(80.8, w.FedWH)
        Assert.Equal(1500.0, c.Earnings.TotalEarnings)
        w.ResetEngine()
        Assert.Equal(0.0, w.FedWH)
        Assert.Equal(0.0, w.Earnings.TotalEarnings)
        Assert.False(w.NetPayLocked)
    End Sub

    <Fact>
    Public Sub ErrorsAreRaisedReadOnceAndDescribed()
        Dim w As TaxWrapper = Engine("CA", 1000)
        Dim raised As New List(Of Integer)
        ' ErrorOccured reports each bad input as it is set, in order. GetError returns the last
        ' code once and then 0.
        AddHandler w.ErrorOccured, Sub(code) raised.Add(code)
        w.StMaritalStatus = "Q"
        w.FedFlatRate = 5
        Assert.Equal(New Integer() {pbError.BadMaritalStatus, pbError.RateOutOfRange}, raised.ToArray)
        Assert.Equal(CInt(pbError.RateOutOfRange), w.GetError)
        Assert.Equal(0, w.GetError)
        Assert.Contains("Marital Status", w.GetErrorDesc(pbError.BadMaritalStatus))
        ' The test pins CkRate's answer for these two inputs: True for −1 and False for 1.5.
        Assert.True(w.CkRate(-1))
        Assert.False(w.CkRate(1.5))
    End Sub

    ''' <summary>
    ''' Describing the calculation only logs it: each case gives the same employee taxes described and
    ''' plain (a bracketed local tax, allowances below zero, a credit above the tax, an exemption
    ''' above the earnings, Oregon's 50,000 test on annual wages).
    ''' </summary>
    <Theory>
    <InlineData("MD", pbPeriodWorked.BiWeekly, 3456.78)>
    <InlineData("OR", pbPeriodWorked.Monthly, 150)>
    <InlineData("UT", pbPeriodWorked.Monthly, 300)>
    <InlineData("CT", pbPeriodWorked.Weekly, 150)>
    <InlineData("OR", pbPeriodWorked.BiWeekly, 2345.67)>
    Public Sub DescribingDoesNotChangeTheTaxes(ByVal state As String, ByVal period As pbPeriodWorked, ByVal amount As Double)
        Dim w As New TaxWrapper(2025, 0, True)
        w.EffectiveDate = #8/1/2025#
        w.SelectState(state)
        w.PayPeriodMgr.Period = period
        w.Earnings.Add(amount)
        ' Maryland's Allegany definition is the bracketed local tax among the cases. The CT case
        ' adds withholding so that a credit can exceed the tax.
        If state = "MD" Then w.StLocTax1SelectDefinition("Allegany")
        If state = "CT" Then w.StAddedWH = 5
        ' Only the Oregon biweekly case has this amount. It gets 3 allowances and a 50 cafeteria
        ' plan, for the 50000 test on annual wages.
        If amount = 2345.67 Then
            w.StAllow1 = 3
            w.PreTaxPlans.AddPlan("Medical", 0, 50, pbPreTaxType.Plan125)
        End If
        ' The lambda reads each state employee tax's Tax at the time it is called, so it is called
        ' once after each Calculate.
        Dim taxes = Function() Enumerable.Range(0, w.StateTaxObj.EmployeeTaxes.Count).Select(Function(i) w.StateTaxObj.EmployeeTaxes(i).Tax).ToArray
        ' Described first: a plain run before it leaves the taxable earnings on each tax, which
        ' would hide a described routine that reads them instead of working them out.
        w.DescribeCalc = True
        w.Calculate()
        Dim described() As Double = taxes()
        w.DescribeCalc = False
        w.Calculate()
        ' The plain run must reproduce every described figure, tax by tax.
        Assert.Equal(taxes(), described)
    End Sub
End Class
