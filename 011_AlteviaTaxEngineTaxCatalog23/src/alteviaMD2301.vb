' Builds a state withholding and county income tax catalogue, and computes county tax with a
' standard deduction, an exemption allowance and a low-income check. A shared constructor fills
' the shared fields once. Init sets identity and rates, InitWH adds the withholding description as
' item 0 of the employee list, and InitOtherTaxes then adds the county description, whose
' definitions all reuse item 0's pre-tax recognizer, so that order must hold. Each instance copies
' the shared fields into its base class. At calculation time the county path annualizes earnings,
' subtracts the deduction and exemptions, and de-annualizes, while the Desc twins repeat each step
' and write lines to CalcDesc.
Option Compare Text
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects
Public NotInheritable Class alteviaMD2301
    Inherits alteviaTaxObject

    ''' <summary>
    ''' Runs once for the type before its first use, so every instance shares the catalogue Init
    ''' builds instead of rebuilding it.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub

    ''' <summary>
    ''' Identity, dates and rates are set before the descriptions are built, because InitWH reads
    ''' mDeftSupRate for the withholding definition's default rate and for the flat-rate prompt's
    ''' default.
    ''' </summary>
    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.alteviaMD_28494
        mTaxObjName = "MaryLand"

        mEffectiveDate = ChangeDate("1-1-2023")
        mImplementationDate = ChangeDate("3-8-2023")

        ' 0.0575 equals the top rate in both withholding tables below.
        mDeftSupRate = 0.0575
        mBonusRate = 0.0575
        mBonusRateTip = ""

        ' InitWH must run first: InitOtherTaxes takes item 0 of mEmpTaxDecs as the withholding
        ' description and borrows its pre-tax recognizer.
        InitWH()
        InitOtherTaxes()
    End Sub
    ''' <summary>
    ''' Builds the withholding description: one bracket definition with a single table and a married
    ''' table, then four prompts. The order in which the prompts are added fixes their indexes, with
    ''' status at 0 and exemptions at 1, and later code reads them by those indexes.
    ''' </summary>
    Private Shared Sub InitWH()
        Dim SD As New alteviaTaxDefinition
        Dim StatusPrm As alteviaPrompt
        Dim PL As alteviaPickList
        Dim TB As alteviaTaxBracket
        Dim TT As alteviaTaxTable

        SD.TaxRateType = pbInterfaces2.pbTaxRateType.Bracket
        SD.Name = "W/H"
        SD.ReqWholeDollarRound = False
        SD.DeftRate = mDeftSupRate
        ' The recognizer marks HSA and FSA medical plans. Every county definition shares this same
        ' object, so changing the plans here changes them for the county tax as well.
        SD.PreTaxRec = New alteviaPreTaxRecognizer(True)
        SD.PreTaxRec.RecognizePlan(pbPreTaxType.HSA) = True
        SD.PreTaxRec.RecognizePlan(pbPreTaxType.FSA_Medic) = True

        SD.TaxTables = New alteviaTaxTables

        ' Rows are added from the highest threshold down. Each row's second value equals the tax
        ' the rows below give up to its first value: 100000 × 0.0475 = 4750, 4750 + 25000 × 0.05 =
        ' 6000, 6000 + 25000 × 0.0525 = 7312.5, 7312.5 + 100000 × 0.055 = 12812.5. Keep this chain
        ' intact when a rate or threshold changes.
        TT = SD.TaxTables.Add("S")
        TB = TT.Add(250000.0, 12812.5, 0.0575)
        TB = TT.Add(150000.0, 7312.5, 0.055)
        TB = TT.Add(125000.0, 6000.0, 0.0525)
        TB = TT.Add(100000.0, 4750.0, 0.05)
        TB = TT.Add(0.0, 0.0, 0.0475)

        TT = SD.TaxTables.Add("M")

        ' Same chain for married: 150000 × 0.0475 = 7125, plus 25000 × 0.05 = 8375, plus 50000 ×
        ' 0.0525 = 11000, plus 75000 × 0.055 = 15125.
        TB = TT.Add(300000.0, 15125.0, 0.0575)
        TB = TT.Add(225000.0, 11000.0, 0.055)
        TB = TT.Add(175000.0, 8375.0, 0.0525)
        TB = TT.Add(150000.0, 7125.0, 0.05)
        TB = TT.Add(0.0, 0.0, 0.0475)

        Dim TD As New alteviaTaxDescription
        TD.ExcludeCode = pbInterfaces2.pbExclude.Withholding
        TD.ShortName = "W/H" 'or mEmperWHName for RIT tax

        ' Added as the first employee description, which later code reaches as mEmpTaxDecs(0),
        ' EmployeeTaxes(0) and mEmpTaxes(0).
        mEmpTaxDecs.Add(TD) 'Or mEmperTaxDecs.Add(TD) for RIT Tax

        TD.LongName = "Withholding Tax"

        TD.TaxDefinitions = New alteviaTaxDefinitions
        TD.TaxType = pbInterfaces2.pbTaxType.Withholding

        TD.TaxDefinitions.Add(SD)

        ' The fourth value of each entry matches a table key here. H carries "M", the married
        ' table's key, while S and M carry their own keys.
        PL = New alteviaPickList()
        PL.Add("S", "Single", 0, "S")
        PL.Add("M", "Married", 0, "M")
        PL.Add("H", "HofH", 0, "M")
        PL.Add("L", "L-Flat %", 0, "L")
        PL.Add("X", "Exempt", 0, "X")

        ' Added first, so it sits at index 0 of UIPrompts. It defaults to married.
        StatusPrm = New alteviaPrompt
        With StatusPrm
            .PickList = PL
            .Desc = "Status"
            .Type = pbInterfaces2.pbPromptType.SelectList
            .ValueType = pbInterfaces2.pbPromptValueType.String
            .DeftValue = "M"
        End With

        TD.UIPrompts.Add(StatusPrm)

        ' Lands at UIPrompts index 1, which gCountyPromptValues.Exemptions reads. Each exemption
        ' is worth mStdAllow (3200) in the county calculation. The prompt is tied to the status
        ' prompt through the values X and L.
        Dim ExemptionPrm As New alteviaPrompt
        With ExemptionPrm
            .Desc = "Exemptions"
            .Type = pbInterfaces2.pbPromptType.Numeric
            .SubType = pbInterfaces2.pbPromptSubType.Number
            .ValueType = pbInterfaces2.pbPromptValueType.NumericInteger
            .DeftValue = 0
            .AssocValue = mStdAllow
            .PromptWhen = pbInterfaces2.pbPromptWhen.ProfileOnly
            .DependentsOnPrompt = StatusPrm
            .DependentsOnValuesArray = New ArrayList(2)
            .DependentsOnValuesArray.Add("X")
            .DependentsOnValuesArray.Add("L")
        End With
        TD.UIPrompts.Add(ExemptionPrm)


        'Prompt: Flat rate
        Dim FlatPrm As New alteviaPrompt
        ' Tied to status L only, and defaults to mDeftSupRate, 0.0575.
        With FlatPrm
            .Desc = "Flat %"
            .Type = pbInterfaces2.pbPromptType.FlatTaxRate
            .ValueType = pbInterfaces2.pbPromptValueType.NumericDecimal4
            .DeftValue = mDeftSupRate
            .PromptWhen = pbInterfaces2.pbPromptWhen.PayEntryOnly
            .DependentsOnPrompt = StatusPrm
            .DependentsOnValuesArray = New ArrayList(1)
            .DependentsOnValuesArray.Add("L")
        End With
        TD.UIPrompts.Add(FlatPrm)


        'Prompt: Flat Added W/H
        Dim FlatWH As New alteviaPrompt
        ' A currency amount with default 0 and no dependency on the status prompt.
        With FlatWH
            .Desc = "Added W/H"
            .Type = pbInterfaces2.pbPromptType.FlatTaxWH
            .ValueType = pbInterfaces2.pbPromptValueType.NumericCurrency
            .DeftValue = 0
        End With

        TD.UIPrompts.Add(FlatWH)


    End Sub

    ''' <summary>
    ''' Builds the county income tax description: a "&lt;None&gt;" display prompt, a rate-type
    ''' choice, and one definition per county. Each definition has an "E" table and a "B" table
    ''' whose keys match the rate-type pick list codes.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()
        Dim TD As New alteviaTaxDescription
        TD.ExcludeCode = pbExclude.CountyIncomeTax
        TD.ShortName = "Cnty Tx"
        TD.LongName = "County Income Tax"
        TD.TaxDefinitions = New alteviaTaxDefinitions
        TD.TaxType = pbTaxType.CountyIncomeTax

        ' Its default "<None>" is the same text as the first definition's name and as the value
        ' PrmRateType depends on.
        Dim PrmNone As New alteviaPrompt
        PrmNone.Desc = TD.ShortName
        PrmNone.Type = pbPromptType.None
        PrmNone.ValueType = pbPromptValueType.String
        PrmNone.DeftValue = "<None>"
        TD.UIPrompts.Add(PrmNone)
        ' Added as the second employee description, after withholding.
        mEmpTaxDecs.Add(TD)

        ' Defaults to "E". The codes "E" and "B" are the keys of each county's two tables, and "E"
        ' is also the value the Frederick branch compares against the county tax's SelectedStatus.
        Dim PrmRateType As New alteviaPrompt
        PrmRateType.Desc = "Which Rate?"
        PrmRateType.Type = pbPromptType.SelectList
        PrmRateType.ValueType = pbPromptValueType.String
        PrmRateType.DeftValue = "E"
        Dim PL As New alteviaPickList
        PL.Add("B", "Bucketed")
        PL.Add("E", "Exact")
        PrmRateType.PickList = PL
        PrmRateType.PromptWhen = pbInterfaces2.pbPromptWhen.ProfileOnly
        PrmRateType.DependentsOnPrompt = PrmNone 'Use local PrmNone

        TD.UIPrompts.Add(PrmRateType)

        PrmRateType.DependentsOnValuesArray = New ArrayList(1)
        PrmRateType.DependentsOnValuesArray.Add("<None>")

        'Use withholding PreTaxRec for all of these
        Dim PreRec As alteviaPreTaxRecognizer = mEmpTaxDecs(0).TaxDefinitions(0).PreTaxRec
        Dim SD As alteviaTaxDefinition
        Dim BT As alteviaTaxBracket
        Dim TT As alteviaTaxTable

        'None
        SD = New alteviaTaxDefinition
        ' Every county definition points at this one recognizer, so each county recognizes the
        ' same pre-tax plans as withholding.
        SD.PreTaxRec = PreRec
        SD.TaxRateType = pbTaxRateType.Exact
        TT = SD.TaxTables.Add("E")
        ' Zero rate in both tables; its name matches the prompt default "<None>".
        SD.Name = "<None>"
        BT = TT.Add(0.0, 0.0, 0.0)
        TT = SD.TaxTables.Add("B")
        BT = TT.Add(0.0, 0.0, 0.0)
        TD.TaxDefinitions.Add(SD)

        'Allegany County (3.03% Local Rate) (3.1% Local Surtax from 10-1-2020 to 1-1-2026)
        SD = New alteviaTaxDefinition
        ' Exact counties hold a single row at threshold 0. The E and B rows can differ, as here
        ' with 0.0303 against 0.031.
        SD.PreTaxRec = PreRec
        SD.TaxRateType = pbTaxRateType.Exact
        SD.Name = "Allegany"
        TT = SD.TaxTables.Add("E")
        BT = TT.Add(0.0, 0.0, 0.0303)
        TT = SD.TaxTables.Add("B")
        BT = TT.Add(0.0, 0.0, 0.031)
        TD.TaxDefinitions.Add(SD)

        'Anne Arundel County 
        '(7/1/22 – 12/31/22; 2.7% Local Rate on taxable income ≤$50,000 and 2.81% on taxable income > $50,000; 2.85% Local Surtax. On and after 1/1/23; 2.7% Local Rate on taxable income ≤$50,000 and 2.81% on taxable income > $50,000; 2.75% Local Surtax
        SD = New alteviaTaxDefinition
        SD.PreTaxRec = PreRec
        ' The only Bracket county here. Its rows keep the same chain as withholding: 50000 × 0.027
        ' = 1350 in E and 50000 × 0.0275 = 1375 in B.
        SD.TaxRateType = pbTaxRateType.Bracket
        SD.Name = "Anne Arundel"
        TT = SD.TaxTables.Add("E")
        BT = TT.Add(50000.0, 1350.0, 0.0281)
        BT = TT.Add(0.0, 0.0, 0.027)

        TT = SD.TaxTables.Add("B")
        BT = TT.Add(50000.0, 1375.0, 0.0285)
        BT = TT.Add(0.0, 0.0, 0.0275)

        TD.TaxDefinitions.Add(SD)

        'Baltimore City (3.2% Local Rate)
        SD = New alteviaTaxDefinition
        SD.PreTaxRec = PreRec
        SD.TaxRateType = pbTaxRateType.Exact
        SD.Name = "Baltimore"
        TT = SD.TaxTables.Add("E")
        BT = TT.Add(0.0, 0.0, 0.032)
        TT = SD.TaxTables.Add("B")
        BT = TT.Add(0.0, 0.0, 0.032)
        TD.TaxDefinitions.Add(SD)


        'Baltimore City - same as above but different name. 
        'May not want to have two with same name; set one aside and put on as "add back" for omitted code
        SD = New alteviaTaxDefinition
        ' Same rates as "Baltimore" under a different Name; definitions are told apart only by
        ' Name in this code.
        SD.PreTaxRec = PreRec
        SD.TaxRateType = pbTaxRateType.Exact
        SD.Name = "Baltimore City"
        TT = SD.TaxTables.Add("E")
        BT = TT.Add(0.0, 0.0, 0.032)
        TT = SD.TaxTables.Add("B")
        BT = TT.Add(0.0, 0.0, 0.032)

        TD.TaxDefinitions.Add(SD)

        'Calvert County (3% Local Rate)
        SD = New alteviaTaxDefinition
        SD.PreTaxRec = PreRec
        SD.TaxRateType = pbTaxRateType.Exact
        SD.Name = "Calvert"
        TT = SD.TaxTables.Add("E")
        BT = TT.Add(0.0, 0.0, 0.03)
        TT = SD.TaxTables.Add("B")
        BT = TT.Add(0.0, 0.0, 0.03)
        TD.TaxDefinitions.Add(SD)

        'Caroline County (2.73% Local Rate) (2.8% Local Surtax from 10-1-2020 to 1-1-2026)
        SD = New alteviaTaxDefinition
        SD.PreTaxRec = PreRec
        SD.TaxRateType = pbTaxRateType.Exact
        SD.Name = "Caroline"
        TT = SD.TaxTables.Add("E")
        BT = TT.Add(0.0, 0.0, 0.0273)
        TT = SD.TaxTables.Add("B")
        BT = TT.Add(0.0, 0.0, 0.028)
        TD.TaxDefinitions.Add(SD)

        'Carroll County (3.03% Local Rate) (3.1% Local Surtax from 10-1-2020 to 1-1-2026)
        SD = New alteviaTaxDefinition
        SD.PreTaxRec = PreRec
        SD.TaxRateType = pbTaxRateType.Exact
        SD.Name = "Carroll"
        TT = SD.TaxTables.Add("E")
        BT = TT.Add(0.0, 0.0, 0.0303)
        TT = SD.TaxTables.Add("B")
        BT = TT.Add(0.0, 0.0, 0.031)
        TD.TaxDefinitions.Add(SD)

        'Cecil County (2.8% Local Rate) (2.85% Local Surtax from 10-1-2020 to 1-1-2026)
        SD = New alteviaTaxDefinition
        SD.PreTaxRec = PreRec
        SD.TaxRateType = pbTaxRateType.Exact
        SD.Name = "Cecil"
        TT = SD.TaxTables.Add("E")
        BT = TT.Add(0.0, 0.0, 0.028)
        TT = SD.TaxTables.Add("B")
        BT = TT.Add(0.0, 0.0, 0.0285)
        TD.TaxDefinitions.Add(SD)

        'Charles County (3.03% Local Rate) (3.1% Local Surtax from 10-1-2020 to 1-1-2026)
        SD = New alteviaTaxDefinition
        SD.PreTaxRec = PreRec
        SD.TaxRateType = pbTaxRateType.Exact
        SD.Name = "Charles"
        TT = SD.TaxTables.Add("E")
        BT = TT.Add(0.0, 0.0, 0.0303)
        TT = SD.TaxTables.Add("B")
        BT = TT.Add(0.0, 0.0, 0.031)
        TD.TaxDefinitions.Add(SD)

        'Dorchester County (3.2% Local Rate)
        SD = New alteviaTaxDefinition
        SD.PreTaxRec = PreRec
        SD.TaxRateType = pbTaxRateType.Exact
        SD.Name = "Dorchester"
        TT = SD.TaxTables.Add("E")
        BT = TT.Add(0.0, 0.0, 0.032)
        TT = SD.TaxTables.Add("B")
        BT = TT.Add(0.0, 0.0, 0.032)
        TD.TaxDefinitions.Add(SD)

        'Frederick County (2.75% Local Rate) 
        'On an after 1/1/23 (2.7% Rate if taxable income is ≤$100,000. 2.91% rate if taxable income exceeds $100,000 (or married or HofH) $50,000 single and identifies as “head of household” Other screenshots of the worksheet show if married, divorced, separated,  single, widowed for the $100,000 or $50,000, respectively. )
        SD = New alteviaTaxDefinition
        ' Both tables hold 0.0275. The higher rates come from OverRideRate, set in
        ' CalcEmployeeLocalTax and CalcEmployeeLocalTaxDesc, which find this definition by the
        ' name "Frederick", so renaming it here turns that branch off.
        SD.PreTaxRec = PreRec
        SD.TaxRateType = pbTaxRateType.Exact
        SD.Name = "Frederick"
        TT = SD.TaxTables.Add("E")
        BT = TT.Add(0.0, 0.0, 0.0275)
        TT = SD.TaxTables.Add("B")
        BT = TT.Add(0.0, 0.0, 0.0275)
        TD.TaxDefinitions.Add(SD)

        'Garrett County (2.65% Local Rate)
        SD = New alteviaTaxDefinition
        SD.PreTaxRec = PreRec
        SD.TaxRateType = pbTaxRateType.Exact
        SD.Name = "Garrett"
        TT = SD.TaxTables.Add("E")
        BT = TT.Add(0.0, 0.0, 0.0265)
        TT = SD.TaxTables.Add("B")
        BT = TT.Add(0.0, 0.0, 0.0265)
        TD.TaxDefinitions.Add(SD)

        'Harford County (3.06% Local Rate) (3.1% Local Surtax from 10-1-2020 to 1-1-2023) On and after 1-1-2023 (3.06% Local Rate and no Surtax)
        SD = New alteviaTaxDefinition
        SD.PreTaxRec = PreRec
        SD.TaxRateType = pbTaxRateType.Exact
        SD.Name = "Harford"
        TT = SD.TaxTables.Add("E")
        BT = TT.Add(0.0, 0.0, 0.0306)
        TT = SD.TaxTables.Add("B")
        BT = TT.Add(0.0, 0.0, 0.0306)
        TD.TaxDefinitions.Add(SD)

        'Howard County (3.2% Local Rate)
        SD = New alteviaTaxDefinition
        SD.PreTaxRec = PreRec
        SD.TaxRateType = pbTaxRateType.Exact
        SD.Name = "Howard"
        TT = SD.TaxTables.Add("E")
        BT = TT.Add(0.0, 0.0, 0.032)
        TT = SD.TaxTables.Add("B")
        BT = TT.Add(0.0, 0.0, 0.032)
        TD.TaxDefinitions.Add(SD)

        'Kent County (3.2% Local Rate)
        SD = New alteviaTaxDefinition
        SD.PreTaxRec = PreRec
        SD.TaxRateType = pbTaxRateType.Exact
        SD.Name = "Kent"
        TT = SD.TaxTables.Add("E")
        BT = TT.Add(0.0, 0.0, 0.032)
        TT = SD.TaxTables.Add("B")
        BT = TT.Add(0.0, 0.0, 0.032)
        TD.TaxDefinitions.Add(SD)

        'Montgomery County (3.2% Local Rate) no tax rate change listed in statutory authority or in 2022 Comptroller guide
        SD = New alteviaTaxDefinition
        SD.PreTaxRec = PreRec
        SD.TaxRateType = pbTaxRateType.Exact
        SD.Name = "Montgomery"
        TT = SD.TaxTables.Add("E")
        BT = TT.Add(0.0, 0.0, 0.032)
        TT = SD.TaxTables.Add("B")
        BT = TT.Add(0.0, 0.0, 0.032)
        TD.TaxDefinitions.Add(SD)

        'Non-residents of Maryland working in the county (3.2% Local Rate)
        SD = New alteviaTaxDefinition
        SD.PreTaxRec = PreRec
        SD.TaxRateType = pbTaxRateType.Exact
        SD.Name = "Non-Resident"
        TT = SD.TaxTables.Add("E")
        BT = TT.Add(0.0, 0.0, 0.032)
        TT = SD.TaxTables.Add("B")
        BT = TT.Add(0.0, 0.0, 0.032)
        TD.TaxDefinitions.Add(SD)

        'Prince George's County (3.2% Local Rate)
        SD = New alteviaTaxDefinition
        SD.PreTaxRec = PreRec
        SD.TaxRateType = pbTaxRateType.Exact
        SD.Name = "Prince George's"
        TT = SD.TaxTables.Add("E")
        BT = TT.Add(0.0, 0.0, 0.032)
        TT = SD.TaxTables.Add("B")
        BT = TT.Add(0.0, 0.0, 0.032)
        TD.TaxDefinitions.Add(SD)

        'Queen Anne's County (3.2% Local Rate)
        SD = New alteviaTaxDefinition
        SD.PreTaxRec = PreRec
        SD.TaxRateType = pbTaxRateType.Exact
        SD.Name = "Queen Anne's"
        TT = SD.TaxTables.Add("E")
        BT = TT.Add(0.0, 0.0, 0.032)
        TT = SD.TaxTables.Add("B")
        BT = TT.Add(0.0, 0.0, 0.032)
        TD.TaxDefinitions.Add(SD)

        'St. Mary's County (3% Local Rate)
        SD = New alteviaTaxDefinition
        SD.PreTaxRec = PreRec
        SD.TaxRateType = pbTaxRateType.Exact
        SD.Name = "St.Mary's"
        TT = SD.TaxTables.Add("E")
        BT = TT.Add(0.0, 0.0, 0.03)
        TT = SD.TaxTables.Add("B")
        BT = TT.Add(0.0, 0.0, 0.03)
        TD.TaxDefinitions.Add(SD)

        'Somerset County (3.2% Local Rate)
        SD = New alteviaTaxDefinition
        SD.PreTaxRec = PreRec
        SD.TaxRateType = pbTaxRateType.Exact
        SD.Name = "Somerset"
        TT = SD.TaxTables.Add("E")
        BT = TT.Add(0.0, 0.0, 0.032)
        TT = SD.TaxTables.Add("B")
        BT = TT.Add(0.0, 0.0, 0.032)
        TD.TaxDefinitions.Add(SD)

        'Talbot County (2.4% Local Rate) - no tax rate change listed in statutory authority or in 2022 Comptroller guide; single rate table is for 2022 
        'Worksheet indicates rate by $ range - there is no provision for that.
        SD = New alteviaTaxDefinition
        SD.PreTaxRec = PreRec
        SD.TaxRateType = pbTaxRateType.Exact
        SD.Name = "Talbot"
        TT = SD.TaxTables.Add("E")
        BT = TT.Add(0.0, 0.0, 0.024)
        TT = SD.TaxTables.Add("B")
        BT = TT.Add(0.0, 0.0, 0.024)
        TD.TaxDefinitions.Add(SD)

        'Washington County (2.95% Local Rate) (3% Local Surtax from 10-1-2020 to 1-1-2026)
        SD = New alteviaTaxDefinition
        SD.PreTaxRec = PreRec
        SD.TaxRateType = pbTaxRateType.Exact
        SD.Name = "Washington"
        TT = SD.TaxTables.Add("E")
        BT = TT.Add(0.0, 0.0, 0.0295)
        TT = SD.TaxTables.Add("B")
        BT = TT.Add(0.0, 0.0, 0.03)
        TD.TaxDefinitions.Add(SD)

        'Wicomico County (3.2% Local Rate)
        SD = New alteviaTaxDefinition
        SD.PreTaxRec = PreRec
        SD.TaxRateType = pbTaxRateType.Exact
        SD.Name = "Wicomico"
        TT = SD.TaxTables.Add("E")
        BT = TT.Add(0.0, 0.0, 0.032)
        TT = SD.TaxTables.Add("B")
        BT = TT.Add(0.0, 0.0, 0.032)
        TD.TaxDefinitions.Add(SD)

        'Worcester County (2.25% Local Rate)
        SD = New alteviaTaxDefinition
        SD.PreTaxRec = PreRec
        SD.TaxRateType = pbTaxRateType.Exact
        SD.Name = "Worcester"
        TT = SD.TaxTables.Add("E")
        BT = TT.Add(0.0, 0.0, 0.0225)
        TT = SD.TaxTables.Add("B")
        BT = TT.Add(0.0, 0.0, 0.0225)
        TD.TaxDefinitions.Add(SD)


    End Sub
    ''' <summary>
    ''' Copies the shared values into the base class fields, then sets the demo flag and the guide
    ''' and form names. InitEmpTaxes and InitEmperTaxes are called last, after every base field
    ''' above has been assigned.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo
        MyBase.mImplementationDate = mImplementationDate
        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate

        ' Both lists were filled by the shared constructor before any instance could exist.
        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs

        MyBase.mDeftSupRate = mDeftSupRate
        MyBase.mBonusRate = mBonusRate
        MyBase.mBonusRateTip = mBonusRateTip

        mTaxGuideLink = "https://www.marylandtaxes.gov/forms/23_forms/Withholding_Guide.pdf"
        mTaxGuideName = "Withholding Guide"
        mW4Name = "MW507"
        mW4Link = "http://forms.marylandtaxes.com/current_forms/mw507.pdf"

        InitEmpTaxes()
        InitEmperTaxes()

    End Sub
    ''' <summary>
    ''' Lowers the tax's taxable earnings by the county standard deduction from GetDeduction.
    ''' </summary>
    Protected Overrides Sub OtherPreTaxCredit(ByVal TheTax As alteviaTax)
        TheTax.TaxableEarnings -= GetDeduction(TheTax)
    End Sub
    ''' <summary>
    ''' Takes total earnings, subtracts excluded and non-taxable amounts, flips a negative sign,
    ''' annualizes, takes 15%, rounds to cents away from zero, and holds the result between 1700 and
    ''' 2550. For example, 10000 annualized gives 1500, raised to 1700; 15000 gives 2250, kept;
    ''' 20000 gives 3000, cut to 2550. The floor binds below about 11333 and the cap above 17000.
    ''' </summary>
    Private Function GetDeduction(ByVal TheTax As alteviaTax) As Double
        Dim Ded As Double
        Dim Earnings As Double = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
        Dim Excluded As Double = mEarningsWrapper.GetExcludedAmt(mTaxObjId, TheTax.TaxDescription.ExcludeCode)
        Earnings -= Excluded

        Dim NonTax As Double = mEarningsWrapper.GetNonTaxableEarnings(mTaxObjId)
        Earnings -= NonTax

        ' A net reversal such as -4000 becomes 4000, so the deduction is figured on a positive
        ' amount and the floor still applies.
        If Earnings < 0 Then Earnings *= -1
        Earnings = Annualize(Earnings)
        Ded = Math.Round(Earnings * mStdDedRate, 2, MidpointRounding.AwayFromZero)
        ' The cap is tested before the floor. Since 1700 is below 2550, at most one of the two
        ' tests can change Ded.
        If Ded > mMaxAllow Then Ded = mMaxAllow
        If Ded < mMinAllow Then Ded = mMinAllow

        Return Ded

    End Function
    ''' <summary>
    ''' Same reduction as OtherPreTaxCredit, and it also logs the old value, the deduction and the
    ''' new value.
    ''' </summary>
    Protected Overrides Sub OtherPreTaxCreditDesc(ByVal TheTax As alteviaTax)
        Dim Deduction As Double = GetDeductionDesc(TheTax)

        With TheTax
            Dim OldValue As Double = .TaxableEarnings
            .TaxableEarnings -= Deduction
            Dim Msg As String = String.Format("{0:C} reduced by {1:C} is {2:C}", OldValue, Deduction, .TaxableEarnings)
            .CalcDesc.Add(Msg)
        End With
    End Sub
    ''' <summary>
    ''' Mirrors GetDeduction step by step, so both paths return the same amount. It logs each
    ''' nonzero subtraction, any sign reversal and the rule applied at the end. Change both
    ''' functions together.
    ''' </summary>
    Private Function GetDeductionDesc(ByVal TheTax As alteviaTax) As Double
        Dim Ded As Double
        Dim Msg As String
        Dim Earnings As Double = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
        Dim Excluded As Double = mEarningsWrapper.GetExcludedAmt(mTaxObjId, TheTax.TaxDescription.ExcludeCode)

        Dim OldValue As Double
        If Excluded <> 0 Then
            OldValue = Earnings
            Earnings -= Excluded
            Msg = String.Format("Total earnings of {0:C} less excluded earnings of {1:C} is {2:C}", OldValue, Excluded, Earnings)
            TheTax.CalcDesc.Add(Msg)
        End If

        Excluded = mEarningsWrapper.GetNonTaxableEarnings(mTaxObjId)
        If Excluded <> 0 Then
            OldValue = Earnings
            Earnings -= Excluded
            Msg = String.Format("Total earnings of {0:C} less non-taxable earnings of {1:C} is {2:C}", OldValue, Excluded, Earnings)
            TheTax.CalcDesc.Add(Msg)
        End If

        If Earnings < 0 Then
            Earnings *= -1
            Msg = "Earnings is negative, reversing sign"
            TheTax.CalcDesc.Add(Msg)
        End If

        Earnings = Annualize(Earnings)
        Ded = Math.Round(Earnings * mStdDedRate, 2, MidpointRounding.AwayFromZero)

        ' The cap is checked first; a value cannot be over 2550 and under 1700 at once, so at most
        ' one clamp runs.
        Select Case Ded
            Case Is > mMaxAllow
                Ded = mMaxAllow
                Msg = String.Format("Standard Deduction:{0:F}% of annualized earnings of {1:C} is > {2:C}; {2:C} used", mStdDedRate * 100, Earnings, mMaxAllow)
            Case Is < mMinAllow
                Ded = mMinAllow
                Msg = String.Format("Standard Deduction:{0:F}% of annualized earnings of {1:C} is < {2:C}; {2:C} used", mStdDedRate * 100, Earnings, mMinAllow)
            Case Else
                Msg = String.Format("Standard Deduction:{0:F}% of annualized earnings of {1:C} is {2:C}", mStdDedRate * 100, Earnings, Ded)
        End Select

        TheTax.CalcDesc.Add(Msg)
        Return Ded

    End Function
    ''' <summary>
    ''' Delegates to the describing version when mDescCalc is set. A locked tax is left unchanged.
    ''' The tax is zero when annualized total earnings are 5000 or less, or when no county is
    ''' selected. For Frederick, OverRideRate is set before TaxDefCalc runs.
    ''' </summary>
    Protected Overrides Sub CalcEmployeeLocalTax(ByVal TheTax As alteviaTax)
        If mDescCalc Then
            CalcEmployeeLocalTaxDesc(TheTax)
            Exit Sub
        End If

        With TheTax
            If .Locked Then Exit Sub

            Dim Earnings As Double = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
            If Earnings < 0 Then Earnings *= -1

            'Test for under $5,000 (or shoud that be total earnings???)

            Earnings = Annualize(Earnings)
            ' The test uses <=, so exactly 5000 annualized gives no tax. It uses total earnings
            ' before exclusions, not the taxable base.
            If Earnings <= mBaseWage Then
                .Tax = 0
                Exit Sub
            End If


            If .SelectedDefinition Is Nothing Then
                .Tax = 0
                Exit Sub
            End If

            ' The Name comparison is case-insensitive under Option Compare Text. The rate starts
            ' at 0.0275, and the withholding tax's selected status is looked up in its status pick
            ' list. M and H raise the rate above 100000 annualized, S above 50000, and any other
            ' status such as L or X always raises it. The raised rate is 0.0291 when this tax's
            ' SelectedStatus is "E" and 0.03 otherwise. Example: S at 60000 with "E" gives 0.0291;
            ' S at 40000 keeps 0.0275.
            If .SelectedDefinition.Name = "Frederick" Then
                'Frederick Rate is 2.75 2.91
                .OverRideRate = 0.0275

                Dim StrTax As alteviaTax = EmployeeTaxes(0)
                Dim Status As alteviaCodeDescPair = StrTax.TaxDescription.UIPrompts(StrTax.TaxDescription.MaritalIndex).PickList(StrTax.SelectedStatus)

                Select Case Status.Code
                    Case "M", "H"
                        If Earnings > 100000 Then
                            If .SelectedStatus = "E" Then
                                .OverRideRate = 0.0291
                            Else
                                .OverRideRate = 0.03
                            End If
                        End If
                    Case "S"
                        If Earnings > 50000 Then
                            If .SelectedStatus = "E" Then
                                .OverRideRate = 0.0291
                            Else
                                .OverRideRate = 0.03
                            End If
                        End If
                    Case Else
                        If .SelectedStatus = "E" Then
                            .OverRideRate = 0.0291
                        Else
                            .OverRideRate = 0.03
                        End If
                End Select
            End If
            .Tax = TaxDefCalc(.SelectedDefinition, TheTax)
        End With

    End Sub
    ''' <summary>
    ''' Applies only to county income tax; other taxes get the base result unchanged, with Neg
    ''' passed through. The base taxable earnings are annualized, reduced by GetDeduction (which
    ''' works from total earnings, not from this base) and by exemptions × 3200, floored at 0, then
    ''' de-annualized. Example: 60000 annualized with a 2550 deduction and 2 exemptions gives 60000
    ''' − 2550 − 6400 = 51050 before de-annualizing.
    ''' </summary>
    Protected Overrides Function GetTaxableEarnings(ByVal TheTax As alteviaTax, ByVal SD As alteviaTaxDefinition, ByRef Neg As Boolean) As Double
        'County income taxes exempt certain wage
        'Set Neg = TRUE to get back ALL negative earnings;
        'Optional argument false to not return negative earnings (unless taxatxcode = Withholding)
        If TheTax.TaxDescription.ExcludeCode <> pbExclude.CountyIncomeTax Then Return MyBase.GetTaxableEarnings(TheTax, SD, Neg)

        'Annualize, get deductin for annualized earnings, the deann earnings
        Dim Earnings As Double = MyBase.GetTaxableEarnings(TheTax, SD, Neg)
        Earnings = Annualize(Earnings)
        Earnings -= GetDeduction(TheTax)

        'Deduct exeptions
        Dim Exemp As Double = mEmpTaxes(0).PromptValues(gCountyPromptValues.Exemptions)
        ' The exemption count comes from the withholding tax (employee tax 0), not from the county
        ' tax, so one count serves both.
        Earnings -= Exemp * mStdAllow

        'Cannot go below $0
        If Earnings < 0 Then Return 0

        'Deannualize
        Earnings = DeAnnualize(Earnings)

        Return Earnings

    End Function

    ''' <summary>
    ''' Describing twin of CalcEmployeeLocalTax with the same tests and the same Frederick rate. It
    ''' clears CalcDesc first and writes a line at each exit and when the Frederick rate changes.
    ''' </summary>
    Protected Overrides Sub CalcEmployeeLocalTaxDesc(ByVal TheTax As alteviaTax)
        Dim Msg As String = ""
        With TheTax
            .CalcDesc.Clear()
            If .Locked Then
                Msg = String.Format("Tax is locked at {0:C}", .Tax)
                .CalcDesc.Add(Msg)
                Exit Sub
            End If

            Dim Earnings As Double = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
            If Earnings < 0 Then Earnings *= -1

            'Test for under $5,000 (or shoud that be total earnings???)

            Earnings = Annualize(Earnings)
            If Earnings <= mBaseWage Then
                Msg = String.Format("Annualized Total Earnings of {0:C} not over {1:C}; tax is $0.00", Earnings, mBaseWage)
                TheTax.CalcDesc.Add(Msg)
                TheTax.Tax = 0
                Exit Sub
            End If

            ' Cleared again once past the base-wage test, so the log starts with the tax name
            ' line.
            .CalcDesc.Clear()
            Msg = mTaxObjName & ": " & .TaxDescription.LongName
            .CalcDesc.Add(Msg)

            If .SelectedDefinition Is Nothing Then
                Msg = "No selectyed definition; Tax is $0.00"
                .CalcDesc.Add(Msg)
                .Tax = 0
                Exit Sub
            End If

            If .SelectedDefinition.Name = "Frederick" Then
                'For interal anwhatever reaons, local tax name can be "W/H" or "County Income Tax" or Emp.ReportCode.  One can defined here to limit
                'Local tax in late Frederick code.
                'From catalog: Frederick 2.75 2.91
                'For state staff's convenience, a taxCOde for every county can be added.  If not, will use WH taxcode
                'Just an example of some local county code; More agressive DB code can be added to use each county's local taxcode for lookup.
                '
                'Example: bette local to get W/H taxtypecode
                .OverRideRate = 0.0275

                Dim StrTax As alteviaTax = EmployeeTaxes(0)
                Dim Status As alteviaCodeDescPair = StrTax.TaxDescription.UIPrompts(StrTax.TaxDescription.MaritalIndex).PickList(StrTax.SelectedStatus)
                ' The rate is reset to 0.0275 before the status tests; the rules below match the
                ' non-describing branch.
                .OverRideRate = 0.0275
                Select Case Status.Code
                    Case "M", "H"
                        If Earnings > 100000 Then
                            If .SelectedStatus = "E" Then
                                .OverRideRate = 0.0291
                            Else
                                .OverRideRate = 0.03
                            End If
                        End If
                    Case "S"
                        If Earnings > 50000 Then
                            If .SelectedStatus = "E" Then
                                .OverRideRate = 0.0291
                            Else
                                .OverRideRate = 0.03
                            End If
                        End If
                    Case Else
                        If .SelectedStatus = "E" Then
                            .OverRideRate = 0.0291
                        Else
                            .OverRideRate = 0.03
                        End If
                End Select
            End If

            ' Logs only when the rate moved away from 0.0275, meaning one of the raised rates
            ' applied.
            If .SelectedDefinition.Name = "Frederick" AndAlso .OverRideRate <> 0.0275 Then
                Msg = String.Format("Based on income and filling status changing county rate from {0:F}% to {1:F}.", 2.75, .OverRideRate * 100)
                .CalcDesc.Add(Msg)
            End If

            .Tax = TaxDefCalcDesc(.SelectedDefinition, TheTax)

        End With

    End Sub
    ''' <summary>
    ''' Describing twin of GetTaxableEarnings with the same steps. The annualize and de-annualize
    ''' lines are written only when the annualization factor is not 1; the deduction and exemption
    ''' lines are always written. A negative result here is set to 0 and still de-annualized rather
    ''' than returned at once.
    ''' </summary>
    Protected Overrides Function GetTaxableEarningsDesc(ByVal TheTax As alteviaTax, ByVal SD As alteviaTaxDefinition, ByRef Neg As Boolean) As Double
        'County income taxes exempt certain wage
        'Set Neg = TRUE to get back ALL negative earnings;
        'Optional argument false to not return negative earnings (unless taxatxcode = Withholding)
        If TheTax.TaxDescription.ExcludeCode <> pbExclude.CountyIncomeTax Then Return MyBase.GetTaxableEarningsDesc(TheTax, SD, Neg)

        'Annualize, get deductin for annualized earnings, the deann earnings
        Dim Earnings As Double = MyBase.GetTaxableEarningsDesc(TheTax, SD, Neg)
        Dim OldValue As Double = Earnings
        Earnings = Annualize(Earnings)
        If mPayPeriodMgr.AnnualizationFactor <> 1 Then
            Dim Msg1 As String = String.Format("{0:C} annualized is {1:C}", OldValue, Earnings)
            TheTax.CalcDesc.Add(Msg1)
        End If

        OldValue = Earnings
        ' GetDeductionDesc writes its own lines before the summary line below.
        Dim Deduction As Double = GetDeductionDesc(TheTax)
        Earnings -= Deduction
        Dim Msg As String = String.Format("{0:C} less {1:C} is {2:C}", OldValue, Deduction, Earnings)
        TheTax.CalcDesc.Add(Msg)

        'Deduct exeptions
        Dim Exemp As Double = mEmpTaxes(0).PromptValues(gCountyPromptValues.Exemptions)
        OldValue = Earnings
        ' Example: 51050 before exemptions? No: 57450 less 2 × 3200 = 51050; a result below 0 is
        ' set to 0 on the next step.
        Earnings -= Exemp * mStdAllow
        'Cannot go below 0
        If Earnings < 0 Then Earnings = 0
        Msg = String.Format("{0:C} reduced by {1:N0}({2}={3:N0}) is {4:C}", OldValue, Exemp, "Exemptions", mStdAllow, Earnings)
        TheTax.CalcDesc.Add(Msg)

        'Deannualize
        OldValue = Earnings
        Earnings = DeAnnualize(Earnings)

        If mPayPeriodMgr.AnnualizationFactor <> 1 Then
            Msg = String.Format("{0:C} de-annualized is {1:C}", OldValue, Earnings)
            TheTax.CalcDesc.Add(Msg)
        End If
        Return Earnings

    End Function

    ''' <summary>
    ''' A zero tax clears the flag and message and stops. Otherwise absolute total earnings less
    ''' absolute withholding exclusions are annualized. The flag is cleared if that amount is above
    ''' 12950 or this tax's exemption prompt is 0; otherwise it is set. When set, the tax is zeroed
    ''' only if ApplyLowIncomeExemption is true, and the message states which case applied. Example:
    ''' 12000 annualized with 1 exemption sets the flag.
    ''' </summary>
    Protected Overrides Sub CheckLowIncomeExemption(ByVal TheTax As alteviaTax)

        Dim Tot As Double = 0
        With TheTax

            If .Tax = 0 Then
                'do not do "locked" and "0" tax imply "opt out" 
                'no info in Common Profile as to whether low-income opt out desired.
                'under MW-507 for employee state tarflowcode is MD or MD2301 pr whatever and employer portion is MDEMPLR with same countycode...
                'tax code for MD2301 is 28469
                mAmtBelowExemption = False
                mAmtBelowExemptionMsg = ""
                Exit Sub
            End If

            Tot = Math.Abs(mEarningsWrapper.GetTotalEarnings(mTaxObjId))
            Tot -= Math.Abs(mEarningsWrapper.GetExcludedAmt(mTaxObjId, pbExclude.Withholding))
            Tot = Annualize(Tot)

            ' Reads the exemption prompt at index 1 of the tax passed in, not of employee tax 0.
            If Tot > mLowIncomeExemption OrElse CDbl(.PromptValues(gCountyPromptValues.Exemptions)) = 0 Then
                mAmtBelowExemption = False
                mAmtBelowExemptionMsg = ""
            Else
                mAmtBelowExemption = True
                If ApplyLowIncomeExemption Then
                    .Tax = 0
                    mAmtBelowExemptionMsg = String.Format("Earnings below MA low income exclusion of {0:C}; tax is $0.00", mLowIncomeExemption)
                Else
                    mAmtBelowExemptionMsg = String.Format("Earnings below MA low income exclusionof {0:C}; tax may be $0.00", mLowIncomeExemption)
                End If
            End If

        End With

    End Sub
    ''' <summary>
    ''' Runs the same check, then logs its message only when the flag is set.
    ''' </summary>
    Protected Overrides Sub CheckLowIncomeExemptionDesc(ByVal TheTax As alteviaTax)
        CheckLowIncomeExemption(TheTax)
        If mAmtBelowExemption Then TheTax.CalcDesc.Add(mAmtBelowExemptionMsg)
    End Sub

#Region " Constants/Members "
    ''' <summary>
    ''' Set once by Init and copied into the base class by each instance.
    ''' </summary>
    Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date


    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions

    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""

    ''' <summary>
    ''' GetDeduction and GetDeductionDesc hold the 15% result between mMinAllow and mMaxAllow.
    ''' </summary>
    Private Const mMaxAllow As Double = 2550
    Private Const mMinAllow As Double = 1700
    ''' <summary>
    ''' Amount per exemption subtracted from annualized county earnings; it is also the exemptions
    ''' prompt's AssocValue.
    ''' </summary>
    Private Const mStdAllow As Double = 3200
    ''' <summary>
    ''' Annualized total earnings at or below this amount give no county tax.
    ''' </summary>
    Private Const mBaseWage As Double = 5000D
    Private Const mStdDedRate As Double = 0.15
    ''' <summary>
    ''' Annualized earnings above this amount clear the low-income flag in CheckLowIncomeExemption.
    ''' </summary>
    Private Const mLowIncomeExemption As Double = 12950.0
    ' Prompt indexes of the withholding tax (employee tax 0): Status is 0, Exemptions 1.
    Private Enum gCountyPromptValues
        Exemptions = 1
    End Enum
#End Region
End Class
