' Computes Connecticut income tax withholding and registers a paid family and medical leave
' deduction for the tax engine. The shared constructor builds the shared state once: the
' withholding definition with its three bracket tables, the status prompts, private credit and
' recapture tables, and the leave deduction. Each instance constructor then copies that state into
' the inherited fields. At calculation time CalcEmployeeWHTax, or CalcEmployeeWHTaxDesc when
' descriptions are requested, annualizes earnings and derives an exemption, credit rate, phase-out
' and recapture from the rounded annual amount. It then runs the inherited bracket calculation,
' adjusts and de-annualizes the result, and adds extra withholding. Option Compare Text makes the
' status-code comparisons in Select Case and = case-insensitive.
Option Compare Text
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

Public Class alteviaCT2501
    Inherits alteviaTaxObject

    ''' <summary>
    ''' Passed as the key when asking the earnings wrapper for taxable earnings and flat tax, so it
    ''' must match the id the wrapper uses for this object.
    ''' </summary>
    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date

    ''' <summary>
    ''' Employee tax descriptions; both the withholding and the leave deduction are added here,
    ''' while the employer list stays empty.
    ''' </summary>
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions

    ''' <summary>
    ''' 0.0699 is also the top bracket rate of every withholding table and the default of the Flat %
    ''' prompt.
    ''' </summary>
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    Private Shared mTaxGuideLink As String
    Private Shared mTaxGuideName As String
    Private Shared mW4Name As String
    Private Shared mW4Link As String

    Private Shared mFedTaxAmtsNeeded As Boolean


    ''' <summary>
    ''' Runs once, before any instance is built. VB runs shared field initializers ahead of this
    ''' body, so mCreditTables and mRecaptureTables, declared further down, already exist when
    ''' InitWH fills them.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub

    Private Shared Sub Init()
        mTaxObjId = 7
        mTaxObjName = "Connecticut"
        mEffectiveDate = DateChange.ChangeDate("1-1-2024")
        mImplementationDate = DateChange.ChangeDate("1-1-2024")
        mDeftSupRate = 0.0699
        mBonusRate = 0.0699
        mBonusRateTip = ""
        mFedTaxAmtsNeeded = True

        mTaxGuideLink = "https://portal.ct.gov/-/media/drs/publications/pubsip/2025/ip-2025-1.pdf"
        mTaxGuideName = "Circular CT"
        mW4Name = "CT-W4"
        mW4Link = "https://portal.ct.gov/-/media/drs/forms/2025/wth/2025-ct-w4fillable.pdf"
        InitWH()

        InitOtherTaxes()

    End Sub

    ''' <summary>
    ''' Private lookup tables keyed by status code; only GetCreditRate and FigureRecapture read
    ''' them, and they are never attached to a tax definition.
    ''' </summary>
    Private Shared mCreditTables As New alteviaTaxTables
    Private Shared mRecaptureTables As New alteviaTaxTables

    ''' <summary>
    ''' Builds the withholding definition, its status pick list and prompts, and fills the shared
    ''' credit and recapture tables used by the calculators below.
    ''' </summary>
    Private Shared Sub InitWH()
        Dim CodePair As alteviaCodeDescPair
        Dim Prompt As alteviaPrompt
        Dim AddedPrompt As alteviaPrompt
        Dim PickList As alteviaPickList
        Dim theBracket As alteviaTaxBracket
        Dim theNewTable As alteviaTaxTable
        Dim TaxDefinitionTemp As alteviaTaxDefinition
        TaxDefinitionTemp = New alteviaTaxDefinition

        TaxDefinitionTemp.TaxRateType = pbTaxRateType.Percent
        TaxDefinitionTemp.Name = "W/H"
        TaxDefinitionTemp.ReqWholeDollarRound = False
        TaxDefinitionTemp.DeftRate = mDeftSupRate
        ' These recognizer flags reach TaxableEarnings through SelectedDefinition.PreTaxRec at
        ' calculation time and decide which pre-tax plans reduce withholding wages.
        TaxDefinitionTemp.PreTaxRec = New alteviaPreTaxRecognizer(True)
        TaxDefinitionTemp.PreTaxRec.RecognizePlan(pbPreTaxType.Plan125_3) = True
        TaxDefinitionTemp.PreTaxRec.RecognizePlan(pbPreTaxType.Plan401k_3) = True
        TaxDefinitionTemp.TaxTables = New alteviaTaxTables


        ' The arguments read as start, base amount and rate, the same fields GetCreditRate and
        ' FigureRecapture read back. Each base is the cumulative tax of the lower brackets, e.g.
        ' 10000 × 0.02 = 200 and 200 + 40000 × 0.045 = 2000, so a changed rate or start means
        ' recomputing every base above it.
        theNewTable = TaxDefinitionTemp.TaxTables.Add("A")
        With theNewTable
            theBracket = .Add(500000, 31250, 0.0699)
            theBracket = .Add(250000, 14000, 0.069)
            theBracket = .Add(200000, 10750, 0.065)
            theBracket = .Add(100000, 4750, 0.06)
            theBracket = .Add(50000, 2000, 0.055)
            theBracket = .Add(10000, 200, 0.045)
            theBracket = .Add(0, 0, 0.02)
        End With

        ' Same rates as table A, with each start scaled by 1.6 (10000 becomes 16000), so the bases
        ' scale too (200 becomes 320).
        theNewTable = TaxDefinitionTemp.TaxTables.Add("B")
        With theNewTable
            theBracket = .Add(800000, 50000, 0.0699)
            theBracket = .Add(400000, 22400, 0.069)
            theBracket = .Add(320000, 17200, 0.065)
            theBracket = .Add(160000, 7600, 0.06)
            theBracket = .Add(80000, 3200, 0.055)
            theBracket = .Add(16000, 320, 0.045)
            theBracket = .Add(0, 0, 0.02)
        End With

        ' Same rates again, with starts doubled from table A (10000 becomes 20000, base 200
        ' becomes 400).
        theNewTable = TaxDefinitionTemp.TaxTables.Add("C")
        With theNewTable
            theBracket = .Add(1000000, 62500, 0.0699)
            theBracket = .Add(500000, 28000, 0.069)
            theBracket = .Add(400000, 21500, 0.065)
            theBracket = .Add(200000, 9500, 0.06)
            theBracket = .Add(100000, 4000, 0.055)
            theBracket = .Add(20000, 400, 0.045)
            theBracket = .Add(0, 0, 0.02)
        End With

        ' Registered in the employee list before its remaining properties are set.
        Dim TaxDescriptionTemp = New alteviaTaxDescription
        TaxDescriptionTemp.ExcludeCode = pbExclude.WH
        TaxDescriptionTemp.ShortName = "W/H"
        mEmpTaxDecs.Add(TaxDescriptionTemp)

        TaxDescriptionTemp.LongName = "Withholding Tax"
        TaxDescriptionTemp.TaxDefinitions = New alteviaTaxDefinitions
        TaxDescriptionTemp.TaxType = pbTaxType.WH
        TaxDescriptionTemp.TaxDefinitions.Add(TaxDefinitionTemp)

        PickList = New alteviaPickList
        ' These codes drive every Select Case in the calculators. X is shown as E-Exempt, L routes
        ' to the flat-rate branch, and the rest go through the annualized bracket path.
        CodePair = PickList.Add("A", "A-Married-Separate/under $100,500")
        CodePair = PickList.Add("B", "B-Head-Of-Household")
        CodePair = PickList.Add("C", "C-Married; 1 working")
        CodePair = PickList.Add("D", "D-Married; 2 working/over $100,500", 0, "A")
        CodePair = PickList.Add("F", "F-Single", 0, "A")
        CodePair = PickList.Add("L", "L-Flat %")
        CodePair = PickList.Add("X", "E-Exempt")

        Prompt = New alteviaPrompt
        Prompt.PickList = PickList
        Prompt.Desc = "Status"
        Prompt.Type = pbPromptType.PickList
        Prompt.ValueType = pbPromptValueType.CodeType
        ' Default status C when an employee has no other selection.
        Prompt.DeftValue = "C"
        TaxDescriptionTemp.UIPrompts.Add(Prompt)

        AddedPrompt = New alteviaPrompt
        AddedPrompt.Desc = "Flat %"
        AddedPrompt.Type = pbPromptType.FlatPercent
        AddedPrompt.ValueType = pbPromptValueType.FlatRate
        AddedPrompt.DeftValue = mDeftSupRate
        AddedPrompt.PromptWhen = pbPromptWhen.Always
        AddedPrompt.DependentsOnPrompt = Prompt
        ' The Flat % prompt is tied to the Status prompt and the single value L.
        AddedPrompt.DependentsOnValuesArray = New System.Collections.ArrayList(1)
        AddedPrompt.DependentsOnValuesArray.Add("L")
        TaxDescriptionTemp.UIPrompts.Add(AddedPrompt)

        AddedPrompt = New alteviaPrompt
        AddedPrompt.Desc = "Added W/H"
        AddedPrompt.Type = pbPromptType.Money
        AddedPrompt.ValueType = pbPromptValueType.Money
        AddedPrompt.DeftValue = 0
        ' Whatever ends up in .AddedTax is added by both calculators after de-annualizing, so it
        ' is a per-period amount.
        TaxDescriptionTemp.UIPrompts.Add(AddedPrompt)


        'CT Credit Withholding Tables
        theNewTable = mCreditTables.Add("A")
        ' Rows run from the highest start to the lowest and carry only a rate. GetCreditRate
        ' returns the rate of the first row whose start is below the annual amount: 50000 skips
        ' 52500 through 50000 and stops at 49500, giving 0.06. Annual earnings above 52500 get
        ' rate 0.
        With theNewTable
            theBracket = .Add(52500, 0, 0)
            theBracket = .Add(52000, 0, 0.01)
            theBracket = .Add(51500, 0, 0.02)
            theBracket = .Add(51000, 0, 0.03)
            theBracket = .Add(50500, 0, 0.04)
            theBracket = .Add(50000, 0, 0.05)
            theBracket = .Add(49500, 0, 0.06)
            theBracket = .Add(49000, 0, 0.07)
            theBracket = .Add(48500, 0, 0.08)
            theBracket = .Add(48000, 0, 0.09)
            theBracket = .Add(27000, 0, 0.1)
            theBracket = .Add(26500, 0, 0.11)
            theBracket = .Add(26000, 0, 0.12)
            theBracket = .Add(25500, 0, 0.13)
            theBracket = .Add(25000, 0, 0.14)
            theBracket = .Add(21500, 0, 0.15)
            theBracket = .Add(21000, 0, 0.2)
            theBracket = .Add(20500, 0, 0.25)
            theBracket = .Add(20000, 0, 0.3)
            theBracket = .Add(18500, 0, 0.35)
            theBracket = .Add(18000, 0, 0.4)
            theBracket = .Add(17500, 0, 0.45)
            theBracket = .Add(17000, 0, 0.5)
            theBracket = .Add(16500, 0, 0.55)
            theBracket = .Add(16000, 0, 0.6)
            theBracket = .Add(15500, 0, 0.65)
            theBracket = .Add(15000, 0, 0.7)
            theBracket = .Add(12000, 0, 0.75)
        End With

        theNewTable = mCreditTables.Add("B")
        With theNewTable
            theBracket = .Add(78500, 0, 0)
            theBracket = .Add(78000, 0, 0.01)
            theBracket = .Add(77500, 0, 0.02)
            theBracket = .Add(77000, 0, 0.03)
            theBracket = .Add(76500, 0, 0.04)
            theBracket = .Add(76000, 0, 0.05)
            theBracket = .Add(75500, 0, 0.06)
            theBracket = .Add(75000, 0, 0.07)
            theBracket = .Add(74500, 0, 0.08)
            theBracket = .Add(74000, 0, 0.09)
            theBracket = .Add(46000, 0, 0.1)
            theBracket = .Add(45500, 0, 0.11)
            theBracket = .Add(45000, 0, 0.12)
            theBracket = .Add(44500, 0, 0.13)
            theBracket = .Add(44000, 0, 0.14)
            theBracket = .Add(35500, 0, 0.15)
            theBracket = .Add(35000, 0, 0.2)
            theBracket = .Add(34500, 0, 0.25)
            theBracket = .Add(34000, 0, 0.3)
            theBracket = .Add(27500, 0, 0.35)
            theBracket = .Add(27000, 0, 0.4)
            theBracket = .Add(26500, 0, 0.45)
            theBracket = .Add(26000, 0, 0.5)
            theBracket = .Add(25500, 0, 0.55)
            theBracket = .Add(25000, 0, 0.6)
            theBracket = .Add(24500, 0, 0.65)
            theBracket = .Add(24000, 0, 0.7)
            theBracket = .Add(19000, 0, 0.75)
        End With

        theNewTable = mCreditTables.Add("C")
        With theNewTable
            theBracket = .Add(100500, 0, 0)
            theBracket = .Add(100000, 0, 0.01)
            theBracket = .Add(99500, 0, 0.02)
            theBracket = .Add(99000, 0, 0.03)
            theBracket = .Add(98500, 0, 0.04)
            theBracket = .Add(98000, 0, 0.05)
            theBracket = .Add(97500, 0, 0.06)
            theBracket = .Add(97000, 0, 0.07)
            theBracket = .Add(96500, 0, 0.08)
            theBracket = .Add(96000, 0, 0.09)
            theBracket = .Add(52000, 0, 0.1)
            theBracket = .Add(51500, 0, 0.11)
            theBracket = .Add(51000, 0, 0.12)
            theBracket = .Add(50500, 0, 0.13)
            theBracket = .Add(50000, 0, 0.14)
            theBracket = .Add(41500, 0, 0.15)
            theBracket = .Add(41000, 0, 0.2)
            theBracket = .Add(40500, 0, 0.25)
            theBracket = .Add(40000, 0, 0.3)
            theBracket = .Add(33500, 0, 0.35)
            theBracket = .Add(33000, 0, 0.4)
            theBracket = .Add(32500, 0, 0.45)
            theBracket = .Add(32000, 0, 0.5)
            theBracket = .Add(31500, 0, 0.55)
            theBracket = .Add(31000, 0, 0.6)
            theBracket = .Add(30500, 0, 0.65)
            theBracket = .Add(30000, 0, 0.7)
            theBracket = .Add(24000, 0, 0.75)
        End With

        ' No table exists for D because GetCreditRate returns 0 for D before any lookup.
        theNewTable = mCreditTables.Add("F")
        With theNewTable
            theBracket = .Add(64500, 0, 0)
            theBracket = .Add(64000, 0, 0.01)
            theBracket = .Add(63500, 0, 0.02)
            theBracket = .Add(63000, 0, 0.03)
            theBracket = .Add(62500, 0, 0.04)
            theBracket = .Add(62000, 0, 0.05)
            theBracket = .Add(61500, 0, 0.06)
            theBracket = .Add(61000, 0, 0.07)
            theBracket = .Add(60500, 0, 0.08)
            theBracket = .Add(60000, 0, 0.09)
            theBracket = .Add(33300, 0, 0.1)
            theBracket = .Add(32800, 0, 0.11)
            theBracket = .Add(32300, 0, 0.12)
            theBracket = .Add(31800, 0, 0.13)
            theBracket = .Add(31300, 0, 0.14)
            theBracket = .Add(26500, 0, 0.15)
            theBracket = .Add(26000, 0, 0.2)
            theBracket = .Add(25500, 0, 0.25)
            theBracket = .Add(25000, 0, 0.3)
            theBracket = .Add(22300, 0, 0.35)
            theBracket = .Add(21800, 0, 0.4)
            theBracket = .Add(21300, 0, 0.45)
            theBracket = .Add(20800, 0, 0.5)
            theBracket = .Add(20300, 0, 0.55)
            theBracket = .Add(19800, 0, 0.6)
            theBracket = .Add(19300, 0, 0.65)
            theBracket = .Add(18800, 0, 0.7)
            theBracket = .Add(15000, 0, 0.75)
        End With

        'CT Recapture Tables
        theNewTable = mRecaptureTables.Add("A")
        ' Every row has a zero rate, so only the base amount is used: FigureRecapture returns it
        ' as a flat annual addition. Statuses A, D and F all read this table.
        With theNewTable
            .Add(540000, 3400, 0)
            .Add(535000, 3350, 0)
            .Add(530000, 3300, 0)
            .Add(525000, 3250, 0)
            .Add(520000, 3200, 0)
            .Add(515000, 3150, 0)
            .Add(510000, 3100, 0)
            .Add(505000, 3050, 0)
            .Add(500000, 3000, 0)
            .Add(345000, 2950, 0)
            .Add(340000, 2860, 0)
            .Add(335000, 2770, 0)
            .Add(330000, 2680, 0)
            .Add(325000, 2590, 0)
            .Add(320000, 2500, 0)
            .Add(315000, 2410, 0)
            .Add(310000, 2320, 0)
            .Add(305000, 2230, 0)
            .Add(300000, 2140, 0)
            .Add(295000, 2050, 0)
            .Add(290000, 1960, 0)
            .Add(285000, 1870, 0)
            .Add(280000, 1780, 0)
            .Add(275000, 1690, 0)
            .Add(270000, 1600, 0)
            .Add(265000, 1510, 0)
            .Add(260000, 1420, 0)
            .Add(255000, 1330, 0)
            .Add(250000, 1240, 0)
            .Add(245000, 1150, 0)
            .Add(240000, 1060, 0)
            .Add(235000, 970, 0)
            .Add(230000, 880, 0)
            .Add(225000, 790, 0)
            .Add(220000, 700, 0)
            .Add(215000, 610, 0)
            .Add(210000, 520, 0)
            .Add(205000, 430, 0)
            .Add(200000, 340, 0)
            .Add(150000, 250, 0)
            .Add(145000, 225, 0)
            .Add(140000, 200, 0)
            .Add(135000, 175, 0)
            .Add(130000, 150, 0)
            .Add(125000, 125, 0)
            .Add(120000, 100, 0)
            .Add(115000, 75, 0)
            .Add(110000, 50, 0)
            .Add(105000, 25, 0)
            .Add(0, 0, 0)
        End With

        theNewTable = mRecaptureTables.Add("B")
        With theNewTable
            .Add(864000, 5320, 0)
            .Add(856000, 5240, 0)
            .Add(848000, 5160, 0)
            .Add(840000, 5080, 0)
            .Add(832000, 5000, 0)
            .Add(824000, 4920, 0)
            .Add(816000, 4840, 0)
            .Add(808000, 4760, 0)
            .Add(800000, 4680, 0)
            .Add(552000, 4600, 0)
            .Add(544000, 4460, 0)
            .Add(536000, 4320, 0)
            .Add(528000, 4180, 0)
            .Add(520000, 4040, 0)
            .Add(512000, 3900, 0)
            .Add(504000, 3760, 0)
            .Add(496000, 3620, 0)
            .Add(488000, 3480, 0)
            .Add(480000, 3340, 0)
            .Add(472000, 3200, 0)
            .Add(464000, 3060, 0)
            .Add(456000, 2920, 0)
            .Add(448000, 2780, 0)
            .Add(440000, 2640, 0)
            .Add(432000, 2500, 0)
            .Add(424000, 2360, 0)
            .Add(416000, 2220, 0)
            .Add(408000, 2080, 0)
            .Add(400000, 1940, 0)
            .Add(392000, 1800, 0)
            .Add(384000, 1660, 0)
            .Add(376000, 1520, 0)
            .Add(368000, 1380, 0)
            .Add(360000, 1240, 0)
            .Add(352000, 1100, 0)
            .Add(344000, 960, 0)
            .Add(336000, 820, 0)
            .Add(328000, 680, 0)
            .Add(320000, 540, 0)
            .Add(240000, 400, 0)
            .Add(232000, 360, 0)
            .Add(224000, 320, 0)
            .Add(216000, 280, 0)
            .Add(208000, 240, 0)
            .Add(200000, 200, 0)
            .Add(192000, 160, 0)
            .Add(184000, 120, 0)
            .Add(176000, 80, 0)
            .Add(168000, 40, 0)
            .Add(0, 0, 0)
        End With

        theNewTable = mRecaptureTables.Add("C")
        With theNewTable
            .Add(1080000, 6800, 0)
            .Add(1070000, 6700, 0)
            .Add(1060000, 6600, 0)
            .Add(1050000, 6500, 0)
            .Add(1040000, 6400, 0)
            .Add(1030000, 6300, 0)
            .Add(1020000, 6200, 0)
            .Add(1010000, 6100, 0)
            .Add(1000000, 6000, 0)
            .Add(690000, 5900, 0)
            .Add(680000, 5720, 0)
            .Add(670000, 5540, 0)
            .Add(660000, 5360, 0)
            .Add(650000, 5180, 0)
            .Add(640000, 5000, 0)
            .Add(630000, 4820, 0)
            .Add(620000, 4640, 0)
            .Add(610000, 4460, 0)
            .Add(600000, 4280, 0)
            .Add(590000, 4100, 0)
            .Add(580000, 3920, 0)
            .Add(570000, 3740, 0)
            .Add(560000, 3560, 0)
            .Add(550000, 3380, 0)
            .Add(540000, 3200, 0)
            .Add(530000, 3020, 0)
            .Add(520000, 2840, 0)
            .Add(510000, 2660, 0)
            .Add(500000, 2480, 0)
            .Add(490000, 2300, 0)
            .Add(480000, 2120, 0)
            .Add(470000, 1940, 0)
            .Add(460000, 1760, 0)
            .Add(450000, 1580, 0)
            .Add(440000, 1400, 0)
            .Add(430000, 1220, 0)
            .Add(420000, 1040, 0)
            .Add(410000, 860, 0)
            .Add(400000, 680, 0)
            .Add(300000, 500, 0)
            .Add(290000, 450, 0)
            .Add(280000, 400, 0)
            .Add(270000, 350, 0)
            .Add(260000, 300, 0)
            .Add(250000, 250, 0)
            .Add(240000, 200, 0)
            .Add(230000, 150, 0)
            .Add(220000, 100, 0)
            .Add(210000, 50, 0)
            .Add(0, 0, 0)
        End With

    End Sub

    ''' <summary>
    ''' The cap equals the wage maximum times the rate, 176100 × 0.005 = 880.5, so the three
    ''' constants must be changed together.
    ''' </summary>
    Private Const mFplRate As Double = 0.005
    Private Const mMaxFplwages As Double = 176100
    Private Const mMaxFplTax As Double = 880.5

    ''' <summary>
    ''' Builds the leave deduction as a capped percentage and adds it to the employee description
    ''' list.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()
        Dim oTaxPrompt As alteviaPrompt
        Dim oTaxTable As alteviaTaxTable
        Dim oTaxDefinition As New alteviaTaxDefinition
        Dim oTaxDescription = New alteviaTaxDescription

        oTaxTable = oTaxDefinition.TaxTables.Add("PFML")
        oTaxDefinition = New alteviaTaxDefinition
        oTaxDefinition.Name = "PFML"
        oTaxDefinition.PreTaxRec = New alteviaPreTaxRecognizer(True)
        oTaxDefinition.PreTaxRec.RecognizePlan(pbPreTaxType.Plan125) = False
        oTaxDefinition.PreTaxRec.RecognizePlan(pbPreTaxType.Plan125_3) = True
        oTaxDefinition.PreTaxRec.RecognizePlan(pbPreTaxType.Plan401k_3) = True
        ' Paired with the two-row table below: the zero-start row carries the 0.5% rate and the
        ' row at the wage maximum carries the capped tax amount.
        oTaxDefinition.TaxRateType = pbTaxRateType.PercentWithMax

        oTaxTable = oTaxDefinition.TaxTables.Add("PFML")
        oTaxTable.Add(mMaxFplwages, mMaxFplTax, 0)
        oTaxTable.Add(0, 0, mFplRate)

        oTaxDescription = New alteviaTaxDescription
        oTaxDescription.TaxDefinitions = New alteviaTaxDefinitions
        oTaxDescription.TaxDefinitions.Add(oTaxDefinition)
        oTaxDescription.ExcludeCode = pbExclude.PAFL
        oTaxDescription.ShortName = "FPML"
        oTaxDescription.LongName = "Family Paid Medical & Leave"
        ' Tagged with the UIEmyr tax type and the PAFL exclude code, and the FPML % prompt
        ' defaults to the same 0.5% rate.
        oTaxDescription.TaxType = pbTaxType.UIEmyr

        oTaxPrompt = New alteviaPrompt
        oTaxPrompt.Desc = "FPML %"
        oTaxPrompt.Type = pbPromptType.Percent
        oTaxPrompt.ValueType = pbPromptValueType.FlatRate
        oTaxPrompt.DeftValue = mFplRate
        oTaxDescription.UIPrompts.Add(oTaxPrompt)
        mEmpTaxDecs.Add(oTaxDescription)

    End Sub


    ''' <summary>
    ''' Runs per instance after the shared constructor. It copies the shared values into the
    ''' inherited fields so that the employee and employer lists, tables and prompts are shared by
    ''' every instance.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo
        mDemoStatus = "F"

        MyBase.mImplementationDate = mImplementationDate


        'Following must equal values set in Init
        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate
        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs
        MyBase.mDeftSupRate = mDeftSupRate
        MyBase.mBonusRate = mBonusRate
        MyBase.mBonusRateTip = mBonusRateTip
        MyBase.mW4Name = mW4Name
        MyBase.mW4Link = mW4Link
        MyBase.mTaxGuideName = mTaxGuideName
        MyBase.mTaxGuideLink = mTaxGuideLink

        ' Runs only after every inherited field above is assigned.
        InitEmpTaxes()
        InitEmperTaxes()

    End Sub

    ''' <summary>
    ''' Computes per-period withholding. Earnings are annualized, reduced by a status exemption,
    ''' taxed by brackets, increased by phase-out and recapture, reduced by the credit rate, then
    ''' de-annualized. Exempt and flat-rate statuses skip all of that. When descriptions are
    ''' requested the work is handed to CalcEmployeeWHTaxDesc, which must give the same result.
    ''' </summary>
    Protected Overrides Sub CalcEmployeeWHTax(ByVal TheTax As alteviaTax)
        If mDescCalc Then
            CalcEmployeeWHTaxDesc(TheTax)
            Exit Sub
        End If

        Dim Credit As Double = 0
        Dim Exemption As Double = 0
        Dim WorkTi As Double = 0
        Dim PhaseOut As Double = 0
        Dim Recapture As Double = 0

        Dim Negative As Boolean
        Dim CodePair As alteviaCodeDescPair
        With TheTax
            .CalcDesc.Clear()
            ' A locked tax keeps its existing amount, and CalcDesc has already been cleared.
            If .Locked Then Exit Sub
            .TaxableEarnings = mEarningsWrapper.TaxableEarnings(mTaxObjId, pbExclude.WH, .SelectedDefinition.PreTaxRec)
            ' The signed per-period value is kept so it can be restored after the annual figure
            ' has been overwritten.
            WorkTi = CDbl(.TaxableEarnings)
            ' Negative earnings are taxed as if positive and the sign is put back on the tax
            ' afterwards, so a reversal produces a matching negative withholding before the zero
            ' floor.
            If .TaxableEarnings < 0 Then
                Negative = True
                .TaxableEarnings = -1 * .TaxableEarnings
            End If
            ' The status is resolved through the marital prompt's pick list using the selected
            ' status as the key.
            CodePair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(CObj(.SelectedStatus))
            Select Case CodePair.Code
                Case "X"
                    .Tax = 0
                Case "L"
                    ' Flat rate uses per-period earnings with the sign removed, not annualized,
                    ' and leaves .TaxableEarnings in that state.
                    .Tax = CDbl(.TaxableEarnings) * .OverRideRate
                Case Else
                    ' Everything below works on annual amounts until DeAnnualize turns the tax
                    ' back into a per-period figure.
                    .TaxableEarnings = Annualize(.TaxableEarnings)
                    Select Case CodePair.Code
                        Case "A"
                            ' Exemption, credit, phase-out and recapture are all taken from the
                            ' rounded annual amount before the exemption is subtracted, so
                            ' reordering these steps would change every one of them.
                            Exemption = FigureExemption("A", Math.Round(.TaxableEarnings, 0), 12, 35000)
                        Case "B"
                            Exemption = FigureExemption("B", Math.Round(.TaxableEarnings, 0), 19, 56000)
                        Case "C"
                            Exemption = FigureExemption("C", Math.Round(.TaxableEarnings, 0), 24, 71000)
                        Case "D"
                            Exemption = 0
                        Case "F"
                            Exemption = FigureExemption("F", Math.Round(.TaxableEarnings, 0), 15, 44000)
                    End Select
                    Credit = GetCreditRate(CodePair.Code, Math.Round(.TaxableEarnings, 0))
                    PhaseOut = FigurePhaseOut(CodePair.Code, Math.Round(.TaxableEarnings, 0))
                    Recapture = FigureRecapture(CodePair.Code, Math.Round(.TaxableEarnings, 0))
                    ' The exemption can exceed the earnings, so the result is floored at zero
                    ' before the bracket calculation.
                    .TaxableEarnings -= Exemption
                    .TaxableEarnings = Math.Max(CDbl(0), CDbl(.TaxableEarnings))
            End Select
            Select Case CodePair.Code
                Case "X"
                Case "L"

                Case Else
                    ' The inherited TaxCalc receives the tax with .TaxableEarnings holding the
                    ' annual amount after exemption.
                    TaxCalc(TheTax)
                    .Tax += PhaseOut
                    .Tax += Recapture
                    ' Phase-out and recapture are added before the credit, so the credit reduces
                    ' them as well: an annual tax of 1000 plus 100 plus 25 at credit 0.06 becomes
                    ' 1125 × 0.94 = 1057.50.
                    .Tax *= 1 - Credit 'ct credits applied here
                    .Tax = DeAnnualize(.Tax)
                    ' Restores the signed per-period earnings so callers see the original wages
                    ' rather than the annual, exemption-reduced figure.
                    .TaxableEarnings = WorkTi
            End Select
            If Negative Then .Tax = -1 * .Tax
            .Tax += .AddedTax
            .AddedFlatTax = mEarningsWrapper.GetFlatTax(mTaxObjId)
            .Tax += .AddedFlatTax
            ' Applied after the added and flat amounts, so a negative result from reversed
            ' earnings can be offset by those amounts before being floored.
            If .Tax < 0 Then .Tax = 0
            If .WholeDollarRound Then .Tax = Math.Round(TheTax.Tax, 0, MidpointRounding.AwayFromZero)
        End With

    End Sub


    ''' <summary>
    ''' Starts at WorkMax and steps the threshold down by 1000 up to Limit times, adding 1000 for
    ''' each threshold that Amt does not exceed. For Amt 30000, WorkMax 35000 and Limit 12, the
    ''' thresholds 35000 through 30000 each add 1000 and 29000 stops the loop, so the result is
    ''' 6000. The result is 0 when Amt exceeds WorkMax, and at most Limit × 1000 (12000 for A).
    ''' </summary>
    Private Function FigureExemption(ByVal Code As String, ByVal Amt As Double, ByVal Limit As Integer, ByVal WorkMax As Integer) As Double
        Dim Count As Integer

        Dim TheExemption As Double = 0

        For Count = Limit To 1 Step -1
            If Amt > WorkMax Then
                Exit For
            End If
            WorkMax -= 1000
            TheExemption += 1000
        Next

        Return TheExemption

    End Function

    ''' <summary>
    ''' Returns the rate of the first bracket, in table order, whose start Amt exceeds. A start
    ''' equal to Amt does not match. If no start is below Amt, the result is 0.
    ''' </summary>
    Private Function GetCreditRate(ByVal Code As String, ByVal Amt As Double) As Double
        If Code = "D" Then Return 0
        Dim Tbl As alteviaTaxTable
        Tbl = mCreditTables.Item(CObj(Code))
        For Each Bkt As alteviaTaxBracket In Tbl
            If Amt > Bkt.StartingAmt Then Return Bkt.TaxRate
        Next
        Return 0
    End Function


    ''' <summary>
    ''' Adds Decrease for each Increase-sized step that Amt passes beyond Range1, while the stepped
    ''' start has not passed Range2. For A with Amt 60000, the starts 50250, 52750, 55250 and 57750
    ''' are passed and 60250 is not, giving 100. Every status allows ten steps, so the phase-out
    ''' caps at 250 for A, D and F, 400 for B and 500 for C. The pick list offers only these codes
    ''' plus X and L, which never call this method.
    ''' </summary>
    Private Function FigurePhaseOut(ByVal Code As String, ByVal Amt As Double) As Double
        Dim Range1 As Double = 0
        Dim Range2 As Double = 0
        Dim Increase As Double = 0
        Dim Decrease As Double = 0
        Dim Phase As Double = 0
        Select Case Code
            Case "A", "D"
                Range1 = 50250
                Range2 = 72750
                Increase = 2500
                Decrease = 25
            Case "B"
                Range1 = 78500
                Range2 = 114500
                Increase = 4000
                Decrease = 40
            Case "C"
                Range1 = 100500
                Range2 = 145500
                Increase = 5000
                Decrease = 50
            Case "F"
                Range1 = 56500
                Range2 = 101500
                Increase = 5000
                Decrease = 25
        End Select
        Do While Amt > Range1 AndAlso Range1 <= Range2
            Range1 += Increase
            Phase += Decrease
        Loop
        Return Phase 'pay more tax
    End Function

    ''' <summary>
    ''' Statuses D and F share table A. The bracket chosen by TaxBracket for the annual amount
    ''' supplies its base amount as the annual recapture, since every recapture row has a zero rate.
    ''' </summary>
    Private Function FigureRecapture(ByVal Code As String, ByVal Amt As Double) As Double
        Dim CT3 As New alteviaTaxTable
        Select Case Code
            Case "A", "D", "F"
                CT3 = mRecaptureTables.Item(CObj("A"))
            Case Else
                CT3 = mRecaptureTables.Item(CObj(Code))
        End Select
        Dim Bkt As alteviaTaxBracket = CT3.TaxBracket(Amt)
        Return Bkt.BaseTax
    End Function
    ''' <summary>
    ''' Mirrors CalcEmployeeWHTax step for step and appends a readable line to .CalcDesc for each
    ''' adjustment. Any change to the arithmetic here must also be made in the quiet version so both
    ''' paths produce the same tax.
    ''' </summary>
    Protected Overrides Sub CalcEmployeeWHTaxDesc(ByVal TheTax As alteviaTax)
        Dim Msg As String = ""
        Dim OldValue As Double
        Dim AnnualWorkTi As Double
        Dim Negative As Boolean
        Dim CodePair As alteviaCodeDescPair
        Dim Exemption As Double = 0
        Dim Credit As Double = 0
        Dim PhaseOut As Double = 0
        Dim Recapture As Double = 0

        With TheTax
            .CalcDesc.Clear()
            If .Locked Then
                Msg = String.Format("Tax is locked at {0:C}", .Tax)
                .CalcDesc.Add(Msg)
                Exit Sub
            Else
                Msg = "**" & mTaxObjName & ": " & .TaxDescription.LongName
                .CalcDesc.Add(Msg)
            End If

            If .Locked Then
                Msg = String.Format("Tax is locked at {0:C}", .Tax)
                .CalcDesc.Add(Msg)
                Exit Sub
            End If

            ' Passing .CalcDesc lets the earnings wrapper log how it arrived at taxable earnings.
            .TaxableEarnings = mEarningsWrapper.TaxableEarnings(mTaxObjId, pbExclude.WH, .SelectedDefinition.PreTaxRec, .CalcDesc)
            AnnualWorkTi = CDbl(.TaxableEarnings)

            If .TaxableEarnings < 0 Then
                Negative = True
                .TaxableEarnings = -1 * .TaxableEarnings
                Msg = "Taxable earnings is negative, reversing sign"
                .CalcDesc.Add(Msg)
            End If

            CodePair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(CObj(.SelectedStatus))

            Select Case CodePair.Code
                Case "X"
                    Msg = "Employee us exempt; computed tax is $0.00"
                    .CalcDesc.Add(Msg)
                    .Tax = 0
                Case "L"
                    .Tax = CDbl(.TaxableEarnings) * .OverRideRate
                    Msg = String.Format("Flat rate calculation; {0:C} * {1:F} = {2:C}", .TaxableEarnings, .OverRideRate, .Tax)
                    .CalcDesc.Add(Msg)
                Case Else
                    OldValue = .TaxableEarnings
                    'annualize if needed
                    .TaxableEarnings = Annualize(.TaxableEarnings)
                    ' The annualization line is logged only when the pay-period factor actually
                    ' changes the amount.
                    If mPayPeriodMgr.AnnualizationFactor <> 1 Then
                        Msg = String.Format("{0:C} annualized is {1:C}", OldValue, .TaxableEarnings)
                        .CalcDesc.Add(Msg)
                    End If

                    Select Case CodePair.Code
                        Case "A"
                            Exemption = FigureExemption("A", Math.Round(.TaxableEarnings, 0), 12, 35000)
                        Case "B"
                            Exemption = FigureExemption("B", Math.Round(.TaxableEarnings, 0), 19, 56000)
                        Case "C"
                            Exemption = FigureExemption("C", Math.Round(.TaxableEarnings, 0), 24, 71000)
                        Case "D"
                            Exemption = 0
                        Case "F"
                            Exemption = FigureExemption("F", Math.Round(.TaxableEarnings, 0), 15, 44000)
                    End Select

                    Credit = GetCreditRate(CodePair.Code, Math.Round(.TaxableEarnings, 0))
                    PhaseOut = FigurePhaseOut(CodePair.Code, Math.Round(.TaxableEarnings, 0))
                    Recapture = FigureRecapture(CodePair.Code, Math.Round(.TaxableEarnings, 0))

                    ' The pre-exemption annual amount is kept only for the message text. The
                    ' exemption itself was already used above to derive credit, phase-out and
                    ' recapture.
                    OldValue = .TaxableEarnings
                    .TaxableEarnings -= Exemption
                    .TaxableEarnings = Math.Max(CDbl(0), CDbl(.TaxableEarnings))
                    If Exemption = 0 Then
                        Msg = String.Format("Table A Exemption for status '{0}' is $0.00", CodePair.Code)
                    Else
                        Msg = String.Format("{0:C} less 'Table A Exemption' for status '{1}' of {2:C} is {3:C}", _
                                            OldValue, CodePair.Code, Exemption, .TaxableEarnings)
                    End If
                    .CalcDesc.Add(Msg)

            End Select

            Select Case CodePair.Code
                Case "X"
                    'included for code review reasons
                Case "L"

                Case Else
                    TaxCalcDesc(TheTax)
                    OldValue = .Tax
                    ' Adding a zero phase-out or recapture would not change the tax, so these
                    ' guards only suppress empty messages. OldValue is moved forward each time so
                    ' the next line shows the running total.
                    If PhaseOut > 0 Then
                        .Tax += PhaseOut
                        Msg = String.Format("{0:C} plus 'Table C - 2% Phase Out' of {1:C} is {2:C}", OldValue, PhaseOut, _
                                            .Tax)
                        .CalcDesc.Add(Msg)
                        OldValue = .Tax
                    End If
                    If Recapture > 0 Then
                        .Tax += Recapture
                        Msg = String.Format("{0:C} plus 'Table D - Additional Recapture Amount' of {1:C} is {2:C}", OldValue, Recapture, _
                                            .Tax)
                        .CalcDesc.Add(Msg)
                        OldValue = .Tax
                    End If
                    ' The message uses OldValue, the total after phase-out and recapture, so the
                    ' logged arithmetic matches the multiplication.
                    .Tax *= 1 - Credit
                    If Credit = 0 Then
                        Msg = String.Format("'Table E Credits' for status '{0}' is 0.0%", CodePair.Code)
                    Else
                        Msg = String.Format("{0:C} less 'Table B Credits' for status '{1}' of {2:F}% is {3:C}", OldValue, _
                                            CodePair.Code, Credit * 100, .Tax)
                    End If
                    .CalcDesc.Add(Msg)
                    OldValue = .Tax
                    .Tax = DeAnnualize(.Tax)
                    If mPayPeriodMgr.AnnualizationFactor <> 1 Then
                        Msg = String.Format("{0:C} de-annualized is {1:C}", OldValue, .Tax)
                        .CalcDesc.Add(Msg)
                    End If
                    ' Restores the signed per-period earnings, as the quiet version does.
                    .TaxableEarnings = AnnualWorkTi
            End Select

            If Negative Then .Tax = -1 * .Tax
            OldValue = .Tax

            ' The flat tax is added before the added W/H here but after it in the quiet version.
            ' Both are plain sums, so the final tax is the same. The separate OldValue snapshots
            ' keep each logged line accurate.
            .AddedFlatTax = mEarningsWrapper.GetFlatTax(mTaxObjId, .CalcDesc)
            .Tax += .AddedFlatTax
            If .AddedFlatTax <> 0 Then
                Msg = String.Format("{0:C} plus separate flat tax of {1:C} is {2:C}", OldValue, .AddedFlatTax, .Tax)
                .CalcDesc.Add(Msg)
            End If

            OldValue = .Tax

            .Tax += .AddedTax
            If .AddedTax <> 0 Then
                Msg = String.Format("{0:C} plus added W/H of {1:C} is {2:C}", OldValue, .AddedTax, .Tax)
                .CalcDesc.Add(Msg)
            End If

            If .Tax < 0 Then
                .Tax = 0
                Msg = String.Format("Tax less than 0, making it zero.")
                .CalcDesc.Add(Msg)
            End If

            ' Rounding uses MidpointRounding.AwayFromZero, so 12.50 becomes 13, not the
            ' banker's-rounding 12.
            If .WholeDollarRound Then
                .Tax = Math.Round(.Tax, 0, MidpointRounding.AwayFromZero)
                Msg = String.Format("Whole dollar rounding requested, tax is {0:C}", .Tax)
                .CalcDesc.Add(Msg)
            End If

        End With

    End Sub

End Class
