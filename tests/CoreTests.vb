Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects
Imports Xunit

''' <summary>
''' The rules of part 003 that every tax object rests on.
''' </summary>
Public Class CoreTests

    ''' <summary>
    ''' The test fixes CantConvertArgumentToBoolean at 1027. It also shows that BadMaritalStatus and
    ''' InvalidMaritalStatus hold one value, so a code raised under either name matches both.
    ''' </summary>
    <Fact>
    Public Sub ErrorCodesKeepTheirNumbersBesideTheOtherNames()
        Assert.Equal(1027, CInt(pbError.CantConvertArgumentToBoolean))
        Assert.Equal(CInt(pbError.BadMaritalStatus), CInt(pbError.InvalidMaritalStatus))
    End Sub

    <Fact>
    Public Sub BracketTableFindsTheBracketAndTaxesTheExcess()
        ' Brackets are added highest first, yet the lookup still finds the bracket whose starting
        ' amount is the largest one not above the amount. 20000 lands in the bracket that starts
        ' at 10000.
        Dim tt As New alteviaTaxTable
        tt.Add(50000, 5000, 0.3)
        tt.Add(10000, 1000, 0.1)
        tt.Add(0, 0, 0.05)
        Assert.Equal(10000.0, tt.TaxBracket(20000).StartingAmt)
        ' Calculate adds the bracket's base tax to its rate times the excess over the start: 1000
        ' + (20000 − 10000) × 0.1 = 2000.
        Assert.Equal(2000.0, tt.Calculate(20000), 6)
        ' 10000 gives 1000 and not 0 + 10000 × 0.05 = 500, so a bracket includes its own starting
        ' amount. 60000 gives 5000 + 10000 × 0.3 = 8000.
        Assert.Equal(1000.0, tt.Calculate(10000), 6)
        Assert.Equal(8000.0, tt.Calculate(60000), 6)
        ' A negative amount falls below every bracket and yields 0.
        Assert.Equal(0.0, tt.Calculate(-5))
    End Sub

    ''' <summary>
    ''' Annualize multiplies by the period's count per year and DeAnnualize divides by it. For
    ''' example, 100 weekly becomes 5200 and comes back to 100.
    ''' </summary>
    <Theory>
    <InlineData(pbPeriodWorked.Daily, 260)>
    <InlineData(pbPeriodWorked.Weekly, 52)>
    <InlineData(pbPeriodWorked.BiWeekly, 26)>
    <InlineData(pbPeriodWorked.SemiMonthly, 24)>
    <InlineData(pbPeriodWorked.Monthly, 12)>
    <InlineData(pbPeriodWorked.Quarterly, 4)>
    <InlineData(pbPeriodWorked.SemiAnnually, 2)>
    <InlineData(pbPeriodWorked.Annually, 1)>
    <InlineData(pbPeriodWorked.FiftyThreeChecksPerYear, 53)>
    <InlineData(pbPeriodWorked.TwentySevenChecksPerYear, 27)>
    Public Sub EachPayPeriodAnnualizesByItsNumberOfPeriods(ByVal period As pbPeriodWorked, ByVal factor As Double)
        Dim pp As New alteviaPayPeriod
        pp.Period = period
        Assert.Equal(factor, pp.AnnualizationFactor)
        Assert.Equal(100 * factor, pp.Annualize(100), 6)
        Assert.Equal(100.0, pp.DeAnnualize(100 * factor), 6)
    End Sub

    ''' <summary>
    ''' SetOtherPeriod sets Period to Other and derives the factor from the length given: 260 / 10
    ''' days = 26, 52 / 4 weeks = 13 and 12 / 3 months = 4. A length of zero is refused with
    ''' ArgumentException.
    ''' </summary>
    <Theory>
    <InlineData(pbOtherPeriodUnits.Days, 10, 26)>
    <InlineData(pbOtherPeriodUnits.Weeks, 4, 13)>
    <InlineData(pbOtherPeriodUnits.Months, 3, 4)>
    Public Sub OtherPeriodsCountDaysWeeksOrMonths(ByVal unit As pbOtherPeriodUnits, ByVal units As Double, ByVal factor As Double)
        Dim pp As New alteviaPayPeriod
        pp.SetOtherPeriod(units, unit)
        Assert.Equal(pbPeriodWorked.Other, pp.Period)
        Assert.Equal(factor, pp.AnnualizationFactor, 6)
        Assert.Equal(1000.0, pp.DeAnnualize(pp.Annualize(1000)), 6)
        Assert.Throws(Of ArgumentException)(Sub() pp.SetOtherPeriod(0, unit))
    End Sub

    ''' <summary>
    ''' A lookup by code ignores case, so "h" finds "H". A lookup by Integer is zero-based, and 2 is
    ''' the third entry. The entry added without amount or tag reports "X" as its Tag. An unknown
    ''' code and index 3, which is past the last entry, both throw.
    ''' </summary>
    <Fact>
    Public Sub PickListFindsCodesAndPositionsAndRefusesOthers()
        Dim pl As New alteviaPickList
        pl.Add("S", "Single", 5540, "S")
        pl.Add("H", "Head-of-Household", 11080, "M")
        pl.Add("X", "Exempt")
        Assert.Equal("Head-of-Household", pl.Item("h").Desc)
        Assert.Equal("M", pl.Item("H").Tag)
        Assert.Equal("X", pl.Item(2).Tag)
        Assert.ThrowsAny(Of Exception)(Function() pl.Item("Q"))
        Assert.ThrowsAny(Of Exception)(Function() pl.Item(3))
    End Sub

    ''' <summary>
    ''' The constructor's argument sets the starting answer for every plan, and no argument starts
    ''' with none recognized. RecognizePlan and SetRecognizePlan switch one plan only. The default
    ''' indexer reads the same setting as RecognizePreTax.
    ''' </summary>
    <Fact>
    Public Sub PreTaxRecognizerStartsFromItsArgumentAndSwitchesSinglePlans()
        Dim all As New alteviaPreTaxRecognizer(True)
        all.RecognizePlan(pbPreTaxType.Plan401k) = False
        Assert.False(all.RecognizePreTax(pbPreTaxType.Plan401k))
        Assert.True(all.RecognizePreTax(pbPreTaxType.Plan125))
        Dim none As New alteviaPreTaxRecognizer()
        none.SetRecognizePlan(pbPreTaxType.PlanHSA, True)
        Assert.True(none(pbPreTaxType.PlanHSA))
        Assert.False(none.RecognizePreTax(pbPreTaxType.Plan401kCatchUp))
    End Sub
End Class
