Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxCatalog
Imports Altevia.TaxEngine.TaxCatalog25
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.Wrapper2
Imports Xunit

''' <summary>
''' The catalog loader (part 002) and catalog 2025 (part 019): years, licence outcomes, selection
''' by date, every jurisdiction, and the state methods the engine joins.
''' </summary>
Public Class CatalogTests

    <Fact>
    Public Sub TheLoaderFindsTheCatalogsBesideIt()
        ' Only the 2025 catalog sits beside the loader, so asking for 2019 throws with this
        ' message.
        Assert.Equal(New Integer() {2025}, Catalog.AvailableYears)
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Function() New Catalog(#6/1/2019#))
        Assert.Equal("Catalog for the year 2019 was not found.", ex.Message)
        ' The first revision of the first year.
        Assert.Equal("2025-Y", Catalog.AllCatalogRevisions(0)(0).RevisionCode)
    End Sub

    <Fact>
    Public Sub TheLicenceIsCheckedOnTheDatePaths()
        ' With no licence file the 2025 catalog throws, and the message may sit in an inner
        ' exception, so the test checks either.
        Dim missing As Exception = Assert.ThrowsAny(Of Exception)(Function() New Catalog(#6/1/2025#))
        Assert.Contains("License file is missing", (If(missing.InnerException, missing)).Message)
        ' A licence path to a file that doesn't exist throws.
        Assert.ThrowsAny(Of Exception)(Function() New Selector25(IO.Path.Combine(IO.Path.GetTempPath, "none.altevia")))
        Dim bad As String = IO.Path.GetTempFileName
        ' A file that exists but is not a valid licence still builds a selector, in demo mode with
        ' all 53 jurisdictions.
        IO.File.WriteAllBytes(bad, New Byte(2200) {})
        Try
            Dim s As New Selector25(bad)
            Assert.True(s.IsDemo)
            Assert.Equal(53, s.LicensedObjects.Count)
        Finally
            IO.File.Delete(bad)
        End Try
    End Sub

    <Fact>
    Public Sub ALicenceRegionAllowsTheJurisdictionsThatShareItsBits()
        ' Lists the abbreviations of the licensed objects in the order the selector holds them.
        Dim abrs As Func(Of Selector25, List(Of String)) =
            Function(s) (From o As ITaxObjInfo In CType(s.LicensedObjects, IEnumerable) Select o.Abr).ToList
        ' Region 2 allows AK, CA and XX but not AL or CT; region -5 allows only CA and XX.
        Dim two As List(Of String) = abrs(New Selector25(False, 2))
        Assert.Contains("AK", two)
        Assert.Contains("CA", two)
        Assert.Contains("XX", two)
        Assert.DoesNotContain("AL", two)
        Assert.DoesNotContain("CT", two)
        Assert.Equal(New String() {"CA", "XX"}, abrs(New Selector25(False, -5)).ToArray)
        ' With True, region 0 still yields all 53 jurisdictions.
        Assert.Equal(53, New Selector25(True, 0).LicensedObjects.Count)
        Dim sel As New Selector25(False, 2)
        ' Selecting a jurisdiction the licence doesn't allow throws, while FED is still handed out
        ' under region 2.
        Assert.ThrowsAny(Of Exception)(Function() sel.SelectByEffectivityDate(pbTaxObjId.pbAL, #6/1/2025#))
        Assert.Equal(pbTaxObjId.pbFED, sel.SelectByEffectivityDate(pbTaxObjId.pbFED, #6/1/2025#).TaxObjId)
    End Sub

    ''' <summary>
    ''' Fed moves from 2501 to 2509 between 12/29 and 12/30. CO uses 2409 on 12/30 but 2401 on 12/31
    ''' and in June. ND uses 2509 on 12/30 and 2501 on 12/31.
    ''' </summary>
    <Theory>
    <InlineData(pbTaxObjId.pbFED, "12/29/2025", "alteviaFed2501")>
    <InlineData(pbTaxObjId.pbFED, "12/30/2025", "alteviaFed2509")>
    <InlineData(pbTaxObjId.pbCO, "12/30/2025", "alteviaCO2409")>
    <InlineData(pbTaxObjId.pbCO, "12/31/2025", "alteviaCO2401")>
    <InlineData(pbTaxObjId.pbCO, "06/01/2025", "alteviaCO2401")>
    <InlineData(pbTaxObjId.pbND, "12/30/2025", "alteviaND2509")>
    <InlineData(pbTaxObjId.pbND, "12/31/2025", "alteviaND2501")>
    Public Sub SelectsTheVersionByImplementationDate(ByVal id As pbTaxObjId, ByVal day As String, ByVal cls As String)
        Dim sel As New Selector25(True, 0)
        Dim d As Date = Date.Parse(day, Globalization.CultureInfo.InvariantCulture)
        Assert.Equal(cls, sel.SelectByImplementationDate(id, d).GetType.Name)
    End Sub

    ''' <summary>
    ''' Every jurisdiction the catalog names is built with its prompts' defaults and calculates,
    ''' with and without the description.
    ''' </summary>
    <Fact>
    Public Sub EveryJurisdictionBuildsAndCalculates()
        ' One engine, built for TX with pay of 1,000, is switched to each valid state in turn.
        Dim w As TaxWrapper = WrapperTests.Engine("TX", 1000)
        For Each o As ITaxObjInfo In w.ValidStates
            w.SelectState(o.Abr)
            w.DescribeCalc = False
            w.Calculate()
            w.DescribeCalc = True
            w.Calculate()
            ' A loose check: any taxes that leave net pay between 500 and 1,000 pass, and the
            ' message names the state and the net pay.
            Assert.True(w.NetPay > 500 AndAlso w.NetPay < 1000, o.Abr & " " & w.NetPay)
        Next
    End Sub

    <Fact>
    Public Sub PromptValuesAreCheckedByTheirPrompt()
        Dim w As TaxWrapper = WrapperTests.Engine("CA", 1000)
        Dim wh As ITax = w.StateTaxObj.EmployeeTaxes(0)
        ' Prompt 0 checks the marital code, prompt 9 is out of range and throws ArgumentException,
        ' and prompt 3 is a rate that must be below 1.
        Assert.Equal("Marital code not valid: Q", Assert.ThrowsAny(Of Exception)(Sub() wh.PromptValues(0) = "Q").Message)
        Assert.Throws(Of ArgumentException)(Sub() wh.PromptValues(9) = 1)
        Assert.Contains("Rate must be < 1", Assert.ThrowsAny(Of Exception)(Sub() wh.PromptValues(3) = 1.5).Message)
        ' A valid rate in prompt 3 becomes OverRideRate, and SelectDefinition(0) resets it to -1.
        wh.PromptValues(3) = 0.05
        Assert.Equal(0.05, wh.OverRideRate)
        wh.SelectDefinition(0)
        Assert.Equal(-1.0, wh.OverRideRate)
    End Sub

    <Theory>
    <InlineData("IL", 49.5)>
    <InlineData("PA", 30.7)>
    <InlineData("NY", 44.01)>
    <InlineData("MI", 42.5)>
    <InlineData("NJ", 29.37)>
    Public Sub StateWithholdingOfAWeeklyPay(ByVal state As String, ByVal expected As Double)
        Dim w As TaxWrapper = WrapperTests.Engine(state, 1000)
        w.Calculate()
        Assert.Equal(expected, w.StWH)
    End Sub

    <Fact>
    Public Sub YonkersResidentsPayAPercentOfTheStateWithholding()
        Dim w As TaxWrapper = WrapperTests.Engine("NY", 1000)
        w.StLocTax3SelectDefinition("Yonkers(R)")
        w.Calculate()
        ' Yonkers residents pay 16.75% of the state withholding: 0.1675 x 44.01 = 7.371675, which
        ' rounds to 7.37.
        Assert.Equal(Math.Round(0.1675 * 44.01, 2), w.StLocTax3Tax)
        ' A negative pay gives the same tax with the sign reversed, here with descriptions turned
        ' on.
        w = WrapperTests.Engine("NY", -1000)
        w.StLocTax3SelectDefinition("Yonkers(R)")
        w.DescribeCalc = True
        w.Calculate()
        Assert.Equal(-Math.Round(0.1675 * 44.01, 2), w.StLocTax3Tax)
    End Sub
End Class
