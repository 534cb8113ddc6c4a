' Builds the withholding catalog for one state tax object. The shared constructor runs Init once,
' which sets the identity and the flat rate. Init then fills the shared employee description list
' with the W/H description, followed by a county and a city license-fee description. Each
' description holds named definitions made of rate tables, brackets and, for some, nested
' definitions. The instance constructor hands these shared fields to the base alteviaTaxObject and
' then calls InitEmpTaxes and InitEmperTaxes. Option Compare Text makes string comparisons in this
' file case-insensitive.
Option Compare Text

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

''' <summary>
''' alteviaKY2501
''' </summary>
Partial Public NotInheritable Class alteviaKY2501
    Inherits alteviaTaxObject

#Region " Item Unique Definitions "
    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    ''' <summary>
    ''' Init fills this in the order W/H, county fee, city fee; the constructor gives every
    ''' instance's base this same shared field.
    ''' </summary>
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    ''' <summary>
    ''' Nothing in Init adds to this collection, so the constructor passes it to the base exactly as
    ''' it was created.
    ''' </summary>
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    ''' <summary>
    ''' Never assigned in Init, so it keeps the Boolean default False when the constructor copies
    ''' it.
    ''' </summary>
    Private Shared mFedTaxAmtsNeeded As Boolean
    Private Shared mFedTaxObj As alteviaTaxObject
    ''' <summary>
    ''' Attached only to the Normal entry of the Status pick list in InitWH, not to the tax table or
    ''' bracket.
    ''' </summary>
    Private Const mStdDed As Double = 3270
    ''' <summary>
    ''' Used as the first-bracket threshold for several city definitions. Each paired amount equals
    ''' this value times that city's rate, for example 176100 × 0.0245 = 4314.45. If this changes,
    ''' those amounts no longer match.
    ''' </summary>
    Private Const mFicaMaxWage As Double = 176100

    ''' <summary>
    ''' Runs once per type before any instance is built, so every instance shares one catalog built
    ''' by Init.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub

    ''' <summary>
    ''' Order matters here. mDeftSupRate must be set before InitWH reads it for the definition's
    ''' default rate, the N bracket rate and the Flat % default; otherwise all three would be 0.
    ''' </summary>
    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.pbKY
        mTaxObjName = "Kentucky"
        mEffectiveDate = DateChange.ChangeDate("1-1-2025")
        mImplementationDate = DateChange.ChangeDate("1-1-2025")
        ' The state's 2025 flat rate, which is also the rate of table N.
        mDeftSupRate = 0.04
        ' The bonus rate is copied from the flat rate, so editing mDeftSupRate moves both.
        mBonusRate = mDeftSupRate
        ' InitWH runs first, so W/H is employee tax 0, then the county and city license fees.
        InitWH()
        InitOtherTaxes()
    End Sub

    ''' <summary>
    ''' Builds one definition whose single table, keyed "N", has one bracket starting at 0 at the
    ''' flat rate. It wraps that definition in the W/H description and adds three prompts: Status,
    ''' Flat % (shown only for status L) and an Added W/H amount.
    ''' </summary>
    Private Shared Sub InitWH()
        Dim xDef As New alteviaTaxDefinition()
        xDef.TaxRateType = 2
        xDef.Name = "W/H"
        xDef.ReqWholeDollarRound = False
        xDef.DeftRate = mDeftSupRate
        ' Constructed with True here, while every local fee definition below uses a recognizer
        ' constructed with False.
        xDef.PreTaxRec = New alteviaPreTaxRecognizer(True)

        Dim pTbl As alteviaTaxTable = xDef.TaxTables.Add("N")
        Dim Bracket As alteviaTaxBracket = pTbl.Add(0, 0, mDeftSupRate)
        Dim td As New alteviaTaxDescription

        td.ExcludeCode = pbExclude.Withholding
        td.ShortName = "W/H"
        mEmpTaxDecs.Add(td)
        td.LongName = "Withholding Tax"
        td.TaxDefinitions = New alteviaTaxDefinitions()
        td.TaxType = 1
        td.TaxDefinitions.Add(xDef)

        Dim Prompt As alteviaPrompt
        Dim FlatPctPrompt As alteviaPrompt
        Dim pl As New alteviaPickList()
        ' The fourth argument matches the "N" table key added above. The standard deduction rides
        ' only on this entry; L and X carry neither a deduction nor a table key.
        pl.Add("N", "Normal", mStdDed, "N")
        pl.Add("L", "% of Gross")
        pl.Add("X", "Exempt")
        Prompt = New alteviaPrompt
        Prompt.PickList = pl
        Prompt.Desc = "Status"
        Prompt.Type = 0
        Prompt.ValueType = 0
        ' The default matches the "N" that the constructor sets in mDemoStatus.
        Prompt.DeftValue = "N"
        td.UIPrompts.Add(Prompt)

        FlatPctPrompt = New alteviaPrompt
        FlatPctPrompt = New alteviaPrompt
        FlatPctPrompt.Desc = "Flat %" 'DEVNOTE: Won't be saved to DB.  This type of prompt is saved in tp table (pyacttaxPlan)
        FlatPctPrompt.Type = 2
        FlatPctPrompt.ValueType = 2
        FlatPctPrompt.DeftValue = mDeftSupRate
        FlatPctPrompt.PromptWhen = pbPromptWhen.WhenStatusEquals
        ' Holds the Status prompt. Prompt is later pointed at a new object, but this dependency
        ' already stores the Status reference, so it is unaffected.
        FlatPctPrompt.DependentsOnPrompt = Prompt
        FlatPctPrompt.DependentsOnValuesArray = New ArrayList(1)
        ' Flat % is shown only when Status equals "L"; with Option Compare Text, a lowercase "l"
        ' also compares equal.
        FlatPctPrompt.DependentsOnValuesArray.Add("L")
        td.UIPrompts.Add(FlatPctPrompt)

        Prompt = New alteviaPrompt
        Prompt.Desc = "Added W/H" 'DEVNOTE: Won't be saved to DB.  This type of prompt is saved in tp table (pyacttaxable)
        Prompt.Type = 3
        Prompt.ValueType = 1
        Prompt.DeftValue = 0
        td.UIPrompts.Add(Prompt)

    End Sub

    Private Shared Sub InitOtherTaxes()
        Dim SomePrompt As alteviaPrompt
        Dim Wh, WC, ut As alteviaTaxDefinition
        Dim Prompt As alteviaPrompt
        Dim Pt As alteviaPreTaxRecognizer

        Dim pTbl As alteviaTaxTable
        Dim pBr As alteviaTaxBracket

        Dim td As New alteviaTaxDescription
        td.ExcludeCode = pbExclude.CountyLicenseFee
        td.ShortName = "Cnty Lic Fee"
        td.LongName = "County License Fee"
        td.TaxDefinitions = New alteviaTaxDefinitions()
        td.TaxType = pbTaxType.LocalOccupation

        SomePrompt = New alteviaPrompt()
        ' Prompt keeps the county selector so the Cnty Lic % prompt below can depend on it.
        Prompt = SomePrompt
        SomePrompt.Desc = td.ShortName
        SomePrompt.Type = 4
        SomePrompt.ValueType = 0
        ' The default selection names the <Other> definition added below, whose only bracket has
        ' rate 0. The same text is the value that reveals Cnty Lic %.
        SomePrompt.DeftValue = "<Other>"
        td.UIPrompts.Add(SomePrompt)

        mEmpTaxDecs.Add(td)

        SomePrompt = New alteviaPrompt()
        SomePrompt.Desc = "Cnty Lic %"
        SomePrompt.Type = 6
        SomePrompt.ValueType = 2
        SomePrompt.DeftValue = 0.0
        SomePrompt.PromptWhen = pbPromptWhen.WhenStatusEquals
        SomePrompt.DependentsOnPrompt = Prompt
        SomePrompt.DependentsOnValuesArray = New ArrayList(1)
        SomePrompt.DependentsOnValuesArray.Add("<Other>")
        td.UIPrompts.Add(SomePrompt)


        ' One recognizer object is assigned to every county definition, to their nested
        ' definitions and to the city definitions, Russel excepted.
        Pt = New alteviaPreTaxRecognizer(False)

        Wh = New alteviaTaxDefinition()
        pTbl = Wh.TaxTables.Add("")
        Wh.Name = "<Other>"
        Wh.PreTaxRec = Pt
        Wh.TaxRateType = 2
        pBr = pTbl.Add(0, 0, 0)
        td.TaxDefinitions.Add(Wh)

        Wh = New alteviaTaxDefinition()
        pTbl = Wh.TaxTables.Add("")
        Wh.PreTaxRec = Pt
        Wh.TaxRateType = 3
        Wh.Name = "Boone(R)"
        ' Brackets are added highest threshold first and end with a 0 threshold. The first amount
        ' equals its threshold times the open bracket's rate: 67179 × 0.008 = 537.432, stored as
        ' 537.43.
        pBr = pTbl.Add(67179, 537.43, 0)
        pBr = pTbl.Add(0, 0, 0.008)
        td.TaxDefinitions.Add(Wh)
        ' Boone(R) nests SCMH (33333 × 0.0015 ≈ 50) and OLT For Schools at 0.5% under itself
        ' rather than in the description's top-level list.
        Wh.NestedDefinitions = New alteviaTaxDefinitions()

        WC = New alteviaTaxDefinition()
        WC.Name = "SCMH Tax"
        WC.TaxRateType = 3
        WC.PreTaxRec = Pt
        pTbl = WC.TaxTables.Add("")
        pBr = pTbl.Add(33333, 50, 0)
        pBr = pTbl.Add(0, 0, 0.0015)
        Wh.NestedDefinitions.Add(WC)

        ut = New alteviaTaxDefinition
        ut.Name = "OLT For Schools"
        ut.TaxRateType = 2
        ut.PreTaxRec = Pt
        pTbl = ut.TaxTables.Add
        pBr = pTbl.Add(0, 0, 0.005)
        Wh.NestedDefinitions.Add(ut)

        Wh = New alteviaTaxDefinition()
        pTbl = Wh.TaxTables.Add("")
        Wh.PreTaxRec = Pt
        Wh.TaxRateType = 3
        Wh.Name = "Boone(NR)"
        pBr = pTbl.Add(58727, 469.82, 0)
        pBr = pTbl.Add(0, 0, 0.008)
        td.TaxDefinitions.Add(Wh)
        ' The nonresident Boone definition nests only SCMH; OLT For Schools is not added to it.
        Wh.NestedDefinitions = New alteviaTaxDefinitions()

        WC = New alteviaTaxDefinition()
        WC.Name = "SCMH Tax"
        WC.TaxRateType = 3
        WC.PreTaxRec = Pt
        pTbl = WC.TaxTables.Add("")
        pBr = pTbl.Add(33333, 50, 0)
        pBr = pTbl.Add(0, 0, 0.0015)
        Wh.NestedDefinitions.Add(WC)

        Wh = New alteviaTaxDefinition()
        pTbl = Wh.TaxTables.Add("")
        Wh.PreTaxRec = Pt
        Wh.TaxRateType = 3
        Wh.Name = "Campbell"
        ' 35500 × 0.0105 = 372.75, the same threshold-times-rate pairing as Boone.
        pBr = pTbl.Add(35500, 372.75, 0)
        pBr = pTbl.Add(0, 0, 0.0105)
        td.TaxDefinitions.Add(Wh)

        Wh = New alteviaTaxDefinition()
        pTbl = Wh.TaxTables.Add("")
        Wh.PreTaxRec = Pt
        Wh.TaxRateType = 1
        Wh.Name = "Carroll"
        ' Unlike the others, the rate sits on the 5000 bracket and the 0 bracket has rate 0; the
        ' definition also uses TaxRateType 1 instead of 3.
        pBr = pTbl.Add(5000, 0, 0.01)
        pBr = pTbl.Add(0, 0, 0)
        td.TaxDefinitions.Add(Wh)

        Wh = New alteviaTaxDefinition()
        pTbl = Wh.TaxTables.Add("")
        Wh.PreTaxRec = Pt
        Wh.TaxRateType = 2
        ' The resident and nonresident Jefferson entries differ only in rate: 0.0095 versus 0.002.
        Wh.Name = "Jefferson(R)"
        pBr = pTbl.Add(0, 0, 0.0095)
        td.TaxDefinitions.Add(Wh)

        Wh = New alteviaTaxDefinition()
        pTbl = Wh.TaxTables.Add("")
        Wh.PreTaxRec = Pt
        Wh.TaxRateType = 2
        Wh.Name = "Jefferson(NR)"
        pBr = pTbl.Add(0, 0, 0.002)
        td.TaxDefinitions.Add(Wh)

        Wh = New alteviaTaxDefinition()
        pTbl = Wh.TaxTables.Add("")
        Wh.PreTaxRec = Pt
        Wh.TaxRateType = 1
        Wh.Name = "Kenton"
        ' 147000 × 0.007097 = 1043.259, stored as 1043.26.
        pBr = pTbl.Add(147000, 1043.26, 0)
        pBr = pTbl.Add(0, 0, 0.007097)
        td.TaxDefinitions.Add(Wh)

        Wh = New alteviaTaxDefinition()
        pTbl = Wh.TaxTables.Add("")
        Wh.PreTaxRec = Pt
        Wh.TaxRateType = 3
        Wh.Name = "McLean"
        pBr = pTbl.Add(50000, 500, 0)
        pBr = pTbl.Add(0, 0, 0.01)
        td.TaxDefinitions.Add(Wh)

        Wh = New alteviaTaxDefinition()
        pTbl = Wh.TaxTables.Add("")
        Wh.PreTaxRec = Pt
        Wh.TaxRateType = 3
        Wh.Name = "Nelson"
        pBr = pTbl.Add(15000, 75, 0)
        pBr = pTbl.Add(0, 0, 0.005)
        td.TaxDefinitions.Add(Wh)

        Wh = New alteviaTaxDefinition()
        pTbl = Wh.TaxTables.Add("")
        Wh.PreTaxRec = Pt
        Wh.TaxRateType = 2
        Wh.Name = "Taylor"
        pBr = pTbl.Add(0, 0, 0.01)
        td.TaxDefinitions.Add(Wh)

        Wh = New alteviaTaxDefinition()
        pTbl = Wh.TaxTables.Add("")
        Wh.PreTaxRec = Pt
        Wh.TaxRateType = 3
        Wh.Name = "Toyota Boone(R)"
        ' This pair copies the Boone layout at half the SCMH and OLT rates (0.00075 and 0.0025,
        ' with an SCMH amount of 25). Here 93208.5 × 0.0040945 ≈ 381.64.
        pBr = pTbl.Add(93208.5, 381.64, 0)
        pBr = pTbl.Add(0, 0, 0.0040945)
        td.TaxDefinitions.Add(Wh)
        Wh.NestedDefinitions = New alteviaTaxDefinitions()

        WC = New alteviaTaxDefinition()
        WC.Name = "SCMH Tax"
        WC.TaxRateType = 3
        WC.PreTaxRec = Pt
        pTbl = WC.TaxTables.Add("")
        pBr = pTbl.Add(33333, 25, 0)
        pBr = pTbl.Add(0, 0, 0.00075)
        Wh.NestedDefinitions.Add(WC)

        ut = New alteviaTaxDefinition
        ut.Name = "OLT For Schools"
        ut.TaxRateType = 2
        ut.PreTaxRec = Pt
        pTbl = ut.TaxTables.Add
        pBr = pTbl.Add(0, 0, 0.0025)
        Wh.NestedDefinitions.Add(ut)

        ' Only the resident variant nests OLT For Schools; both variants nest City Of Erlanger at
        ' 0.75%.
        ut = New alteviaTaxDefinition
        ut.Name = "City Of Erlanger"
        ut.TaxRateType = 2
        ut.PreTaxRec = Pt
        pTbl = ut.TaxTables.Add
        pBr = pTbl.Add(0, 0, 0.0075)
        Wh.NestedDefinitions.Add(ut)

        Wh = New alteviaTaxDefinition()
        pTbl = Wh.TaxTables.Add("")
        Wh.PreTaxRec = Pt
        Wh.TaxRateType = 3
        Wh.Name = "Toyota Boone(NR)"
        pBr = pTbl.Add(93208.5, 381.64, 0)
        pBr = pTbl.Add(0, 0, 0.0040945)
        td.TaxDefinitions.Add(Wh)
        Wh.NestedDefinitions = New alteviaTaxDefinitions()

        WC = New alteviaTaxDefinition()
        WC.Name = "SCMH Tax"
        WC.TaxRateType = 3
        WC.PreTaxRec = Pt
        pTbl = WC.TaxTables.Add("")
        pBr = pTbl.Add(33333, 25, 0)
        pBr = pTbl.Add(0, 0, 0.00075)
        Wh.NestedDefinitions.Add(WC)

        ut = New alteviaTaxDefinition
        ut.Name = "City Of Erlanger"
        ut.TaxRateType = 2
        ut.PreTaxRec = Pt
        pTbl = ut.TaxTables.Add
        pBr = pTbl.Add(0, 0, 0.0075)
        Wh.NestedDefinitions.Add(ut)

        Wh = New alteviaTaxDefinition()
        pTbl = Wh.TaxTables.Add("")
        Wh.PreTaxRec = Pt
        Wh.TaxRateType = 2
        Wh.Name = "Warren"
        pBr = pTbl.Add(0, 0, 0.005)
        td.TaxDefinitions.Add(Wh)

        ' td is reused for the city description only after the county one is complete. Changes to
        ' td from here on affect only the city description.
        td = New alteviaTaxDescription
        td.ExcludeCode = pbExclude.CityLicenseFee
        td.ShortName = "City Lic Fee"
        td.LongName = "City License Fee"
        td.TaxDefinitions = New alteviaTaxDefinitions()
        td.TaxType = pbTaxType.LocalOccupation

        SomePrompt = New alteviaPrompt()
        ' Prompt now holds the city selector, so City Lic % depends on this prompt and not on the
        ' county one.
        Prompt = SomePrompt
        SomePrompt.Desc = td.ShortName
        SomePrompt.Type = 4
        SomePrompt.ValueType = 0
        SomePrompt.DeftValue = "<Other>"
        td.UIPrompts.Add(SomePrompt)

        mEmpTaxDecs.Add(td)

        SomePrompt = New alteviaPrompt()
        SomePrompt.Desc = "City Lic %"
        SomePrompt.Type = 6
        SomePrompt.ValueType = 2
        SomePrompt.DeftValue = 0.0
        SomePrompt.PromptWhen = pbPromptWhen.WhenStatusEquals
        SomePrompt.DependentsOnPrompt = Prompt
        SomePrompt.DependentsOnValuesArray = New ArrayList(1)
        SomePrompt.DependentsOnValuesArray.Add("<Other>")
        td.UIPrompts.Add(SomePrompt)

        Wh = New alteviaTaxDefinition()
        pTbl = Wh.TaxTables.Add("")
        Wh.Name = "<Other>"
        ' Reuses the same Pt object that the county section assigned.
        Wh.PreTaxRec = Pt
        Wh.TaxRateType = 2
        pBr = pTbl.Add(0, 0, 0)
        td.TaxDefinitions.Add(Wh)

        Wh = New alteviaTaxDefinition()
        pTbl = Wh.TaxTables.Add("")
        Wh.Name = "Berea"
        Wh.PreTaxRec = Pt
        Wh.TaxRateType = 2
        pBr = pTbl.Add(0, 0, 0.02)
        td.TaxDefinitions.Add(Wh)

        Wh = New alteviaTaxDefinition()
        pTbl = Wh.TaxTables.Add("")
        Wh.Name = "Brooksville"
        Wh.PreTaxRec = Pt
        Wh.TaxRateType = 3
        ' 51428.57 × 0.0175 ≈ 900, keeping the threshold-times-rate pairing.
        pBr = pTbl.Add(51428.57, 900, 0)
        pBr = pTbl.Add(0, 0, 0.0175)
        td.TaxDefinitions.Add(Wh)

        Wh = New alteviaTaxDefinition()
        pTbl = Wh.TaxTables.Add("")
        Wh.Name = "Burkesville"
        Wh.PreTaxRec = Pt
        Wh.TaxRateType = 3
        pBr = pTbl.Add(20000, 200, 0)
        pBr = pTbl.Add(0, 0, 0.01)
        td.TaxDefinitions.Add(Wh)

        Wh = New alteviaTaxDefinition()
        pTbl = Wh.TaxTables.Add("")
        Wh.Name = "Cold Spring"
        Wh.PreTaxRec = Pt
        Wh.TaxRateType = 3
        pBr = pTbl.Add(100000, 500, 0)
        pBr = pTbl.Add(0, 0, 0.005)
        td.TaxDefinitions.Add(Wh)

        Wh = New alteviaTaxDefinition()
        pTbl = Wh.TaxTables.Add("")
        Wh.Name = "Covington"
        Wh.PreTaxRec = Pt
        Wh.TaxRateType = 3
        ' Rounding to two places leaves these literal amounts unchanged. Each equals mFicaMaxWage
        ' times the open rate, so an edit to either must be matched in the other.
        pBr = pTbl.Add(mFicaMaxWage, Math.Round(4314.45, 2, MidpointRounding.AwayFromZero), 0)
        pBr = pTbl.Add(0, 0, 0.0245)
        td.TaxDefinitions.Add(Wh)

        Wh = New alteviaTaxDefinition()
        pTbl = Wh.TaxTables.Add("")
        Wh.Name = "Crestview Hills"
        Wh.PreTaxRec = Pt
        Wh.TaxRateType = 3
        pBr = pTbl.Add(mFicaMaxWage, Math.Round(1761.0, 2, MidpointRounding.AwayFromZero), 0)
        pBr = pTbl.Add(0, 0, 0.01)
        td.TaxDefinitions.Add(Wh)

        Wh = New alteviaTaxDefinition()
        pTbl = Wh.TaxTables.Add("")
        Wh.Name = "Edmonton"
        Wh.PreTaxRec = Pt
        Wh.TaxRateType = 3
        pBr = pTbl.Add(mFicaMaxWage, Math.Round(2641.5, 2, MidpointRounding.AwayFromZero), 0)
        pBr = pTbl.Add(0, 0, 0.015)
        td.TaxDefinitions.Add(Wh)

        Wh = New alteviaTaxDefinition()
        pTbl = Wh.TaxTables.Add("")
        Wh.Name = "Florence"
        Wh.PreTaxRec = Pt
        Wh.TaxRateType = 3
        pBr = pTbl.Add(mFicaMaxWage, Math.Round(3522.0, 2, MidpointRounding.AwayFromZero), 0)
        pBr = pTbl.Add(0, 0, 0.02)
        td.TaxDefinitions.Add(Wh)

        Wh = New alteviaTaxDefinition()
        pTbl = Wh.TaxTables.Add("")
        Wh.Name = "Franklin"
        Wh.PreTaxRec = Pt
        Wh.TaxRateType = 3
        pBr = pTbl.Add(mFicaMaxWage, Math.Round(1761.0, 2, MidpointRounding.AwayFromZero), 0)
        pBr = pTbl.Add(0, 0, 0.01)
        td.TaxDefinitions.Add(Wh)

        Wh = New alteviaTaxDefinition()
        pTbl = Wh.TaxTables.Add("")
        Wh.Name = "Jamestown"
        Wh.PreTaxRec = Pt
        Wh.TaxRateType = 3
        pBr = pTbl.Add(40000, 400, 0)
        pBr = pTbl.Add(0, 0, 0.01)
        td.TaxDefinitions.Add(Wh)

        Wh = New alteviaTaxDefinition()
        pTbl = Wh.TaxTables.Add("")
        Wh.Name = "Louisville"
        Wh.PreTaxRec = Pt
        Wh.TaxRateType = 2
        pBr = pTbl.Add(0, 0, 0.0125)
        td.TaxDefinitions.Add(Wh)

        Wh = New alteviaTaxDefinition()
        pTbl = Wh.TaxTables.Add("")
        Wh.Name = "MayField"
        Wh.PreTaxRec = Pt
        Wh.TaxRateType = 1
        ' Three brackets: 50000 × 0.02 = 1000, and 1000 + (500000 − 50000) × 0.01 = 5500, so each
        ' amount builds on the rates below it.
        pBr = pTbl.Add(500000, 5500, 0.005)
        pBr = pTbl.Add(50000, 1000, 0.01)
        pBr = pTbl.Add(0, 0, 0.02)
        td.TaxDefinitions.Add(Wh)

        Wh = New alteviaTaxDefinition()
        pTbl = Wh.TaxTables.Add("")
        Wh.Name = "Newport"
        Wh.PreTaxRec = Pt
        Wh.TaxRateType = 3
        pBr = pTbl.Add(mFicaMaxWage, Math.Round(4402.5, 2, MidpointRounding.AwayFromZero), 0)
        pBr = pTbl.Add(0, 0, 0.025)
        td.TaxDefinitions.Add(Wh)

        Wh = New alteviaTaxDefinition()
        pTbl = Wh.TaxTables.Add("")
        Wh.Name = "Russel"
        ' Gets its own recognizer with Cafeteria plans recognized, so this setting is not applied
        ' to the shared Pt.
        Wh.PreTaxRec = New alteviaPreTaxRecognizer(False)
        Wh.PreTaxRec.RecognizePlan(pbPreTaxType.Cafeteria) = True
        Wh.TaxRateType = 2
        pBr = pTbl.Add(0, 0, 0.0075)
        td.TaxDefinitions.Add(Wh)


    End Sub

#End Region

    ''' <summary>
    ''' Copies the shared identity and catalog into the base fields, then sets the form and guide
    ''' references. InitEmpTaxes and InitEmperTaxes run last, after the base already holds these
    ''' descriptions and rates.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)

        MyBase.New()
        mIsDemo = IsDemo
        mDemoStatus = "N"

        ' Each assignment copies a shared field into the same-named base field; the MyBase
        ' qualifier is what keeps the two apart.
        MyBase.mImplementationDate = mImplementationDate
        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate
        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs
        MyBase.mDeftSupRate = mDeftSupRate
        MyBase.mBonusRate = mBonusRate
        MyBase.mBonusRateTip = mBonusRateTip
        MyBase.mFedTaxAmtsNeeded = mFedTaxAmtsNeeded

        ' The form and guide references are set per instance in the constructor and are not part
        ' of the shared data that Init builds.
        mW4Link = "http://revenue.ky.gov/NR/rdonlyres/690434A9-D933-4F06-8228-6C70D441A8E0/0/42A8041110.pdf"
        mW4Name = "K-4"
        mTaxGuideLink = "https://revenue.ky.gov/Forms/42A003%20(TCF)%202018%20Withholding%20Tax%20Formula%20(Released%20May%202018).pdf"
        mTaxGuideName = "KY Computer Formula"
        ' Called after every base field above is assigned, so the base sees this class's
        ' descriptions when building taxes.
        InitEmpTaxes()
        InitEmperTaxes()

    End Sub

End Class
