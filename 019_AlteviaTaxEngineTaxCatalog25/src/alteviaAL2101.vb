' Builds a shared catalog of Alabama employee taxes: a bracketed withholding tax with single and
' married rate tables, a filing-status pick list with its dependent prompts, and a city or county
' license fee made of flat-rate locality definitions. The shared constructor runs Init once to
' fill the shared fields and description collections. Each instance copies them into its
' base-class fields and then calls InitEmpTaxes and InitEmperTaxes. OtherPreTaxCredit and
' PreTaxAllowances lower TheTax.TaxableEarnings by a banded standard deduction, prorated
' annualized federal withholding and a per-dependent allowance; their Desc variants repeat the
' arithmetic and log it to CalcDesc, and StandardExemptionDesc subtracts the status's personal
' exemption while logging it. Option Compare Text makes the string comparisons here
' case-insensitive, including the Select Case on status codes.
Option Compare Text
Imports Altevia
Imports Altevia.TaxEngine
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

Partial Public NotInheritable Class alteviaAL2101
    Inherits alteviaTaxObject
    '**********************************************************************************************
    '*** Must add above line that gives object name, mTaxObjName.  Should also be in Constants.vb
    '	As well as object as of Control.  SelectedTaxModule selects that based on Element prompt.
    '** May want for any to have lower case flat percent possible.  Can save on affect in tables.
    'Syntax Checks:
    '1,  Tax description shortname short
    '2.  Tax Description MaritalIndex <doesn't apply to other taxes>
    '***********************************************************************************************
    Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    '
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    ''' <summary>
    ''' Init adds nothing to this employer collection, so the instance constructor passes it to the
    ''' base as created.
    ''' </summary>
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    '** Rates
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    Private Shared mFedTaxAmtsNeeded As Boolean
    Private Shared mTaxGuideLink As String
    Private Shared mTaxGuideName As String
    Private Shared mW4Name As String 'Sometimes there is a tax wksht other than W4 to get exemptions
    Private Shared mW4Link As String

    ''' <summary>
    ''' Personal exemption unit: the pick-list value for "S" and "M1", doubled for "H" and "M2", and
    ''' the basis of the 3000 and 6000 table breakpoints.
    ''' </summary>
    Const mPerExemptAmt As Double = 1500
    ''' <summary>
    ''' Used three ways: as the mid-band dependent allowance in PreTaxAllowances, as the step width
    ''' of most standard-deduction bands in GetStdDeduction, and as the AssocValue of the Dependents
    ''' prompt; doubled, it gives the "M" table's 1000 breakpoint.
    ''' </summary>
    Const mStdAllow As Double = 500

    ''' <summary>
    ''' Runs once, before the class is first used, so Init builds the collections a single time and
    ''' every instance shares them.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub
    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.AL
        mTaxObjName = "Alabama"
        mEffectiveDate = DateChange.ChangeDate("1-1-2021")
        mImplementationDate = DateChange.ChangeDate("1-1-2021")
        ' The top bracket rate. InitWH copies it into DeftRate and the Flat % default, so it is
        ' set first.
        mDeftSupRate = 0.05
        mBonusRate = 0.05
        ' The W/H subtracts the federal withholding (OtherPreTaxCredit).
        mFedTaxAmtsNeeded = True
        ' InitWH first, so W/H is item 0 of mEmpTaxDecs and the licence fee follows it.
        InitWH()
        InitOtherTaxes()
    End Sub
    '*******************************************************************
    '***   Employer Tax Block
    '*******************************************************************
    Private Shared Sub InitWH()
        '** This should have the "S", "M" numbers.
        Dim dtd As New alteviaTaxDefinition
        Dim tbl As alteviaTaxTable
        dtd.TaxRateType = pbTaxRateType.Bracket
        dtd.Name = "W/H"
        dtd.ReqWholeDollarRound = False
        dtd.DeftRate = mDeftSupRate
        ' This recognizer marks both Section 125 plan types and is what PreTaxAllowances passes to
        ' TaxableEarnings through SelectedDefinition when this definition is selected.
        dtd.PreTaxRec = New alteviaPreTaxRecognizer(True)
        dtd.PreTaxRec.RecognizePlan(pbPreTaxType.Sec125Cafeteria) = True
        dtd.PreTaxRec.RecognizePlan(pbPreTaxType.Sec125nonCafeteria) = True
        ' Entries are added from the highest breakpoint down. The figures fit a reading of (lower
        ' bound, tax accrued below it, rate): 2% of 500 is 10, and 10 plus 4% of the 2500 between
        ' 500 and 3000 is 110.
        tbl = dtd.TaxTables.Add("S")
        tbl.Add(mPerExemptAmt * 2, 110, 0.05)
        tbl.Add(mStdAllow, 10, 0.04)
        tbl.Add(0, 0, 0.02)
        ' The married table doubles the single breakpoints; under the same reading, 2% of 1000 is
        ' 20, and 20 plus 4% of 5000 is 220.
        tbl = dtd.TaxTables.Add("M")
        tbl.Add(mPerExemptAmt * 4, 220, 0.05)
        tbl.Add(mStdAllow * 2, 20, 0.04)
        tbl.Add(0, 0, 0.02)

        ' StateIn is also the exclusion PreTaxAllowances passes when it reads earnings for the
        ' dependent allowance.
        Dim td As New alteviaTaxDescription
        td.ExcludeCode = pbInterfaces2.pbExclude.StateIn
        td.ShortName = dtd.Name
        mEmpTaxDecs.Add(td)
        td.LongName = "Withholding Tax"
        td.TaxDefinitions = New alteviaTaxDefinitions
        td.TaxType = pbTaxType.Withholding
        td.TaxDefinitions.Add(dtd)
        Dim pl As New alteviaPickList()
        ' The third argument is the amount StandardExemptionDesc reads as cdPr.Value and
        ' subtracts, and the fourth matches the table keys above, so "M2" pairs with "M" and the
        ' others with "S". Codes "0", "L" and "X" carry 0, so no exemption is taken for them.
        pl.Add("0", "No Exemption", 0, "S") '0
        pl.Add("S", "Single Exemption", mPerExemptAmt, "S") 'S
        pl.Add("H", "Head of Family", mPerExemptAmt * 2, "S") 'H
        pl.Add("M1", "Married Filing Seperate", mPerExemptAmt, "S") 'M1
        pl.Add("M2", "Married Filing Joint", mPerExemptAmt * 2, "M") 'M2
        pl.Add("L", "L-Flat %", 0, "L")
        pl.Add("X", "Exempt", 0, "X")
        '******
        Dim pmt1, pmt2 As alteviaPrompt
        ' Status prompt. The deduction and allowance methods find the selected entry through
        ' MaritalIndex and SelectedStatus. It defaults to "M2".
        pmt1 = New alteviaPrompt
        pmt1.PickList = pl
        pmt1.Desc = "Status"
        pmt1.DeftValue = "M2"
        pmt1.Type = pbPromptType.pbMarital
        pmt1.ValueType = pbPromptValueType.pbString
        td.UIPrompts.Add(pmt1)

        ' Added second, so its value is PromptValues(1), the dependent count PreTaxAllowances
        ' multiplies by the allowance.
        pmt2 = New alteviaPrompt
        pmt2.Desc = "Dependents"
        pmt2.Type = pbPromptType.Integer
        pmt2.SubType = pbPromptSubType.Dependents
        pmt2.ValueType = pbPromptValueType.pbInteger
        pmt2.AssocValue = mStdAllow
        ' Hidden while the status prompt holds "X" or "L".
        pmt2.PromptWhen = pbPromptWhen.pbHideWhenValue
        pmt2.DependentsOnPrompt = pmt1
        pmt2.DependentsOnValuesArray = New ArrayList(2)
        pmt2.DependentsOnValuesArray.Add("X")
        pmt2.DependentsOnValuesArray.Add("L")
        td.UIPrompts.Add(pmt2)

        pmt2 = New alteviaPrompt
        pmt2.Desc = "Flat %"
        pmt2.Type = pbPromptType.PercentFlat
        pmt2.ValueType = pbPromptValueType.DollarOrDecimal
        pmt2.DeftValue = mDeftSupRate
        ' Shown only while the status is "L", defaulting to the 0.05 top bracket rate.
        pmt2.PromptWhen = pbPromptWhen.pbHideWhenNotValue
        pmt2.DependentsOnPrompt = pmt1
        pmt2.DependentsOnValuesArray = New ArrayList(1)
        pmt2.DependentsOnValuesArray.Add("L")
        td.UIPrompts.Add(pmt2)

        pmt2 = New alteviaPrompt 'Always comes last
        pmt2.Desc = "Added W/H"
        pmt2.Type = pbPromptType.Dollar
        pmt2.ValueType = pbPromptValueType.pbDouble
        pmt2.DeftValue = CInt(0)
        td.UIPrompts.Add(pmt2)
    End Sub

    ''' <summary>
    ''' Builds one license-fee description whose locality picker chooses among flat-rate
    ''' definitions; it becomes the second entry in mEmpTaxDecs, after W/H.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()
        Dim pmt1, pmt2 As alteviaPrompt
        Dim dtd As alteviaTaxDefinition
        Dim tbl As alteviaTaxTable
        Dim tr As alteviaTaxBracket, prtx As alteviaPreTaxRecognizer
        Dim td As New alteviaTaxDescription
        '**** Gen Lic/Excise Fee
        td.ExcludeCode = pbInterfaces2.pbExclude.LicenseFee
        td.ShortName = "Local Lic Fee"
        td.LongName = "City/Cnty Lic Fee"
        td.TaxDefinitions = New alteviaTaxDefinitions
        td.TaxType = pbTaxType.Other

        pmt1 = New alteviaPrompt
        With pmt1
            .Desc = td.ShortName
            .Type = pbPromptType.pbPickLocality
            .ValueType = pbPromptValueType.pbString
            .DeftValue = "<Other>"
        End With
        td.UIPrompts.Add(pmt1)
        mEmpTaxDecs.Add(td)
        '** % Flat Prompt
        pmt2 = New alteviaPrompt
        With pmt2
            .Desc = "Local Lic %"
            .Type = pbPromptType.PercentFlat
            .ValueType = pbPromptValueType.DollarOrDecimal
            .DeftValue = CDbl(0)
            .PromptWhen = pbPromptWhen.pbHideWhenNotValue
            .DependentsOnPrompt = pmt1
            .DependentsOnValuesArray = New ArrayList(1)
            .DependentsOnValuesArray.Add("<Other>")
        End With
        td.UIPrompts.Add(pmt2)

        ' One recognizer, built with False and given no RecognizePlan calls here, is shared by
        ' every locality definition below.
        prtx = New alteviaPreTaxRecognizer(False)
        '** Other should come first
        dtd = New alteviaTaxDefinition
        ' Each locality gets a single table keyed "" that holds one bracket from zero at its flat
        ' rate.
        tbl = dtd.TaxTables.Add("")
        '** Throw away shared W/H info.
        dtd.Name = "<Other>"
        dtd.PreTaxRec = prtx
        dtd.TaxRateType = pbTaxRateType.NonStandard_Flat
        tr = tbl.Add(0, 0, 0) 'Add says is in %
        td.TaxDefinitions.Add(dtd)

        ' Every named locality repeats the same steps with a new definition and table; only Name
        ' and the rate differ, for example 0.02 for Attalla, 0.015 for Opelika, 0.0075 for
        ' Goodwater and 0.005 for Red Bay.
        dtd = New alteviaTaxDefinition
        tbl = dtd.TaxTables.Add("")
        dtd.PreTaxRec = prtx
        dtd.TaxRateType = pbTaxRateType.NonStandard_Flat
        dtd.Name = "Attalla"
        tr = tbl.Add(0, 0, 0.02)
        td.TaxDefinitions.Add(dtd)

        dtd = New alteviaTaxDefinition
        tbl = dtd.TaxTables.Add("")
        dtd.PreTaxRec = prtx
        dtd.TaxRateType = pbTaxRateType.NonStandard_Flat
        dtd.Name = "Auburn"
        tr = tbl.Add(0, 0, 0.01)
        td.TaxDefinitions.Add(dtd)

        dtd = New alteviaTaxDefinition
        tbl = dtd.TaxTables.Add("")
        dtd.PreTaxRec = prtx
        dtd.TaxRateType = pbTaxRateType.NonStandard_Flat
        dtd.Name = "Bear Creek"
        tr = tbl.Add(0, 0, 0.01)
        td.TaxDefinitions.Add(dtd)

        dtd = New alteviaTaxDefinition
        tbl = dtd.TaxTables.Add("")
        dtd.PreTaxRec = prtx
        dtd.TaxRateType = pbTaxRateType.NonStandard_Flat
        dtd.Name = "Beaverton"
        tr = tbl.Add(0, 0, 0.01)
        td.TaxDefinitions.Add(dtd)

        dtd = New alteviaTaxDefinition
        tbl = dtd.TaxTables.Add("")
        dtd.PreTaxRec = prtx
        dtd.TaxRateType = pbTaxRateType.NonStandard_Flat
        dtd.Name = "Bessemer"
        tr = tbl.Add(0, 0, 0.01)
        td.TaxDefinitions.Add(dtd)

        dtd = New alteviaTaxDefinition
        tbl = dtd.TaxTables.Add("")
        dtd.PreTaxRec = prtx
        dtd.TaxRateType = pbTaxRateType.NonStandard_Flat
        dtd.Name = "Birmingham"
        tr = tbl.Add(0, 0, 0.01)
        td.TaxDefinitions.Add(dtd)

        dtd = New alteviaTaxDefinition
        tbl = dtd.TaxTables.Add("")
        dtd.PreTaxRec = prtx
        dtd.TaxRateType = pbTaxRateType.NonStandard_Flat
        dtd.Name = "Brilliant"
        tr = tbl.Add(0, 0, 0.01)
        td.TaxDefinitions.Add(dtd)

        dtd = New alteviaTaxDefinition
        tbl = dtd.TaxTables.Add("")
        dtd.PreTaxRec = prtx
        dtd.TaxRateType = pbTaxRateType.NonStandard_Flat
        dtd.Name = "Gadsden"
        tr = tbl.Add(0, 0, 0.02)
        td.TaxDefinitions.Add(dtd)

        dtd = New alteviaTaxDefinition
        tbl = dtd.TaxTables.Add("")
        dtd.PreTaxRec = prtx
        dtd.TaxRateType = pbTaxRateType.NonStandard_Flat
        dtd.Name = "Glencoe"
        tr = tbl.Add(0, 0, 0.02)
        td.TaxDefinitions.Add(dtd)

        dtd = New alteviaTaxDefinition
        tbl = dtd.TaxTables.Add("")
        dtd.PreTaxRec = prtx
        dtd.TaxRateType = pbTaxRateType.NonStandard_Flat
        dtd.Name = "Goodwater"
        tr = tbl.Add(0, 0, 0.0075)
        td.TaxDefinitions.Add(dtd)

        dtd = New alteviaTaxDefinition
        tbl = dtd.TaxTables.Add("")
        dtd.PreTaxRec = prtx
        dtd.TaxRateType = pbTaxRateType.NonStandard_Flat
        dtd.Name = "Guin"
        tr = tbl.Add(0, 0, 0.01)
        td.TaxDefinitions.Add(dtd)

        dtd = New alteviaTaxDefinition
        tbl = dtd.TaxTables.Add("")
        dtd.PreTaxRec = prtx
        dtd.TaxRateType = pbTaxRateType.NonStandard_Flat
        dtd.Name = "Hackleburg"
        tr = tbl.Add(0, 0, 0.01)
        td.TaxDefinitions.Add(dtd)

        dtd = New alteviaTaxDefinition
        tbl = dtd.TaxTables.Add("")
        dtd.PreTaxRec = prtx
        dtd.TaxRateType = pbTaxRateType.NonStandard_Flat
        dtd.Name = "Haleyville"
        tr = tbl.Add(0, 0, 0.01)
        td.TaxDefinitions.Add(dtd)

        dtd = New alteviaTaxDefinition
        tbl = dtd.TaxTables.Add("")
        dtd.PreTaxRec = prtx
        dtd.TaxRateType = pbTaxRateType.NonStandard_Flat
        dtd.Name = "Hamilton"
        tr = tbl.Add(0, 0, 0.01)
        td.TaxDefinitions.Add(dtd)

        dtd = New alteviaTaxDefinition
        tbl = dtd.TaxTables.Add("")
        dtd.PreTaxRec = prtx
        dtd.TaxRateType = pbTaxRateType.NonStandard_Flat
        dtd.Name = "Leeds"
        tr = tbl.Add(0, 0, 0.01)
        td.TaxDefinitions.Add(dtd)

        dtd = New alteviaTaxDefinition
        tbl = dtd.TaxTables.Add("")
        dtd.PreTaxRec = prtx
        dtd.TaxRateType = pbTaxRateType.NonStandard_Flat
        dtd.Name = "Lynn"
        tr = tbl.Add(0, 0, 0.01)
        td.TaxDefinitions.Add(dtd)

        dtd = New alteviaTaxDefinition
        tbl = dtd.TaxTables.Add("")
        dtd.PreTaxRec = prtx
        dtd.TaxRateType = pbTaxRateType.NonStandard_Flat
        dtd.Name = "Macon County"
        tr = tbl.Add(0, 0, 0.01)
        td.TaxDefinitions.Add(dtd)

        dtd = New alteviaTaxDefinition
        tbl = dtd.TaxTables.Add("")
        dtd.PreTaxRec = prtx
        dtd.TaxRateType = pbTaxRateType.NonStandard_Flat
        dtd.Name = "Mossess"
        tr = tbl.Add(0, 0, 0.01)
        td.TaxDefinitions.Add(dtd)

        dtd = New alteviaTaxDefinition
        tbl = dtd.TaxTables.Add("")
        dtd.PreTaxRec = prtx
        dtd.TaxRateType = pbTaxRateType.NonStandard_Flat
        dtd.Name = "Opelika"
        tr = tbl.Add(0, 0, 0.015)
        td.TaxDefinitions.Add(dtd)

        dtd = New alteviaTaxDefinition
        tbl = dtd.TaxTables.Add("")
        dtd.PreTaxRec = prtx
        dtd.TaxRateType = pbTaxRateType.NonStandard_Flat
        dtd.Name = "Rainbow City"
        tr = tbl.Add(0, 0, 0.02)
        td.TaxDefinitions.Add(dtd)

        dtd = New alteviaTaxDefinition
        tbl = dtd.TaxTables.Add("")
        dtd.PreTaxRec = prtx
        dtd.TaxRateType = pbTaxRateType.NonStandard_Flat
        dtd.Name = "Red Bay"
        tr = tbl.Add(0, 0, 0.005)
        td.TaxDefinitions.Add(dtd)

        dtd = New alteviaTaxDefinition
        tbl = dtd.TaxTables.Add("")
        dtd.PreTaxRec = prtx
        dtd.TaxRateType = pbTaxRateType.NonStandard_Flat
        dtd.Name = "Shorter"
        tr = tbl.Add(0, 0, 0.01)
        td.TaxDefinitions.Add(dtd)

        dtd = New alteviaTaxDefinition
        tbl = dtd.TaxTables.Add("")
        dtd.PreTaxRec = prtx
        dtd.TaxRateType = pbTaxRateType.NonStandard_Flat
        dtd.Name = "Southside"
        tr = tbl.Add(0, 0, 0.02)
        td.TaxDefinitions.Add(dtd)

        dtd = New alteviaTaxDefinition
        tbl = dtd.TaxTables.Add("")
        dtd.PreTaxRec = prtx
        dtd.TaxRateType = pbTaxRateType.NonStandard_Flat
        dtd.Name = "Sulligent"
        tr = tbl.Add(0, 0, 0.01)
        td.TaxDefinitions.Add(dtd)

        dtd = New alteviaTaxDefinition
        tbl = dtd.TaxTables.Add("")
        dtd.PreTaxRec = prtx
        dtd.TaxRateType = pbTaxRateType.NonStandard_Flat
        dtd.Name = "Tuskegee"
        tr = tbl.Add(0, 0, 0.02)
        td.TaxDefinitions.Add(dtd)
    End Sub

    ''' <summary>
    ''' Fills every base-class field from the shared settings and collections first, so InitEmpTaxes
    ''' and InitEmperTaxes start with the Alabama catalog in place.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo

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

        MyBase.mW4Name = mW4Name
        MyBase.mW4Link = mW4Link
        MyBase.mTaxGuideName = mTaxGuideName
        MyBase.mTaxGuideLink = mTaxGuideLink
        '******************************************************
        InitEmpTaxes()
        InitEmperTaxes()
    End Sub
    ''' <summary>
    ''' Federal withholding credit, applied after the standard deduction. It takes the first
    ''' employee tax of the federal object, makes it positive, annualizes it and prorates it by this
    ''' tax object's share of the employee's total earnings. Ratio stays 1 when total earnings are
    ''' zero, which avoids a division by zero. Example: 30000 of 40000 gives 0.75, so 2000 of
    ''' annualized federal withholding removes 1500.
    ''' </summary>
    Protected Overrides Sub OtherPreTaxCredit(ByVal TheTax As alteviaTax)
        Dim AnnualizedFedWH, TotEar, WorkSiteEarnings, Ratio As Double
        With TheTax
            '*** Applied against the total earnings
            .TaxableEarnings -= GetStdDeduction(TheTax)
            TotEar = mEarningsWrapper.GetTotalEarnings(pbInterfaces2.pbTaxObjId.Individual)
            WorkSiteEarnings = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
            Ratio = 1
            If TotEar <> 0 Then
                Ratio = WorkSiteEarnings / TotEar
            End If
            AnnualizedFedWH = mFedTaxObj.EmployeeTaxes(0).Tax
            If AnnualizedFedWH < 0 Then AnnualizedFedWH = -1 * AnnualizedFedWH
            AnnualizedFedWH = Annualize(AnnualizedFedWH)
            ' Rounded to cents away from zero, the same way OtherPreTaxCreditDesc computes the
            ' figure it reports. The floor below also covers a standard deduction larger than the
            ' earnings.
            .TaxableEarnings -= System.Math.Round(AnnualizedFedWH * Ratio, 2, MidpointRounding.AwayFromZero)
            If TheTax.TaxableEarnings < 0 Then
                TheTax.TaxableEarnings = 0
            End If
        End With
    End Sub
    '*************************************************************************************************
    Protected Overrides Sub OtherPreTaxCreditDesc(ByVal TheTax As alteviaTax)
        ' Mirrors OtherPreTaxCredit step by step and logs each stage; the local variables are
        ' reused for different figures from one message to the next.
        Dim AnnualizedFedWH, Deduction, TotEar, PrevEarnings, WorkSiteEarnings, Ratio As Double
        Dim s As String = ""
        Deduction = GetStdDeduction(TheTax)
        With TheTax
            PrevEarnings = TheTax.TaxableEarnings
            TheTax.TaxableEarnings -= Deduction
            Dim cdPr As alteviaCodeDescPair
            ' Finds the selected status entry so the message can name it.
            cdPr = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            s = String.Format("Standard Deduction for {0} and earnings of {1:C} is {2:C}", cdPr.Desc, PrevEarnings, Deduction)
            .CalcDesc.Add(s)
            s = String.Format("{0:C} reduced by {1:C} is {2:C}", PrevEarnings, Deduction, .TaxableEarnings)
            .CalcDesc.Add(s)
            '******
            '*** Can't use dependency property Annualized Fed Income Tax because at this point it is not prorated
            TotEar = mEarningsWrapper.GetTotalEarnings(pbInterfaces2.pbTaxObjId.Individual)
            WorkSiteEarnings = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
            Ratio = 1
            If TotEar <> 0 Then
                Ratio = WorkSiteEarnings / TotEar
            End If
            AnnualizedFedWH = mFedTaxObj.EmployeeTaxes(0).Tax
            If AnnualizedFedWH < 0 Then AnnualizedFedWH = -1 * AnnualizedFedWH
            ' This per-period prorated amount appears only in the messages; the amount actually
            ' subtracted is computed separately below.
            Deduction = System.Math.Round(AnnualizedFedWH * Ratio, 2, MidpointRounding.AwayFromZero)
            If Ratio <> 1 Then
                s = String.Format("Prorated ({0:F}%) of Federal W/H of {1:C} is {2:C}", Ratio * 100, AnnualizedFedWH, Deduction)
                .CalcDesc.Add(s)
            End If
            ' PrevEarnings now holds the annualized, prorated and rounded withholding, the same
            ' figure OtherPreTaxCredit subtracts.
            PrevEarnings = System.Math.Round(Annualize(AnnualizedFedWH) * Ratio, 2, MidpointRounding.AwayFromZero)
            s = String.Format("Federal witholding of {0:C} annualized is {1:C}", Deduction, PrevEarnings)
            .CalcDesc.Add(s)
            '******
            Deduction = .TaxableEarnings
            .TaxableEarnings -= PrevEarnings
            If .TaxableEarnings < 0 Then .TaxableEarnings = 0
            s = String.Format("{0:C} reduced by {1:C} is {2:C}", Deduction, PrevEarnings, .TaxableEarnings)
            .CalcDesc.Add(s)
        End With
    End Sub
    '*******************************************************************************************
    Private Function GetStdDeduction(ByVal TheTax As alteviaTax) As Double
        '****** Used in computation
        'dependent allowance      $ 500
        'single personal allowance    $ 1,500

        Dim deduction As Double
        ' Each status sets a band. At or below lowRange the full deductBkt1 applies, and at or
        ' above hiRange deductBktMin applies. In between, the deduction drops by baseBusFactor for
        ' each started bktSize step.
        Dim bktFactor As Integer
        Dim hiRange, lowRange, bktSize, deductBkt1, deductBktMin, baseBusFactor As Double
        ' These band defaults serve every code but "M1", which narrows the band to 10750 -
        ' 15500 with 250 steps.
        lowRange = 23500
        hiRange = 33000
        deductBkt1 = 0
        bktSize = mStdAllow
        deductBktMin = 0
        baseBusFactor = 0

        With TheTax
            Dim cdPr As alteviaCodeDescPair
            cdPr = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            ' A code that matches no Case keeps deductBkt1 and deductBktMin at 0, so it gets no
            ' deduction at any level of earnings.
            Select Case cdPr.Code
                Case "0"
                    baseBusFactor = 25
                    deductBkt1 = 2500
                    deductBktMin = 2000
                Case "X"
                    ' "X" and "L" skip the bands entirely and get no standard deduction.
                    Return 0
                Case "L"
                    Return 0
                Case "S"
                    baseBusFactor = 25
                    deductBkt1 = 2500
                    deductBktMin = 2000
                Case "M1"
                    lowRange = 10750
                    hiRange = 15500
                    baseBusFactor = 88
                    bktSize = 250
                    deductBkt1 = 3750

                    deductBktMin = 2000 'Should be 0 but Alabama thought our request to change to 0 was funny.
                ' "M2" keeps the default 23500 to 33000 band with 500 steps. At 28000: (28000 -
                ' 23500) \ 500 = 9, plus 1 is 10, so 7500 - 10 * 175 = 5750. At 32999 it is 4175,
                ' and at 33000 it falls to 4000.
                Case "M2"
                    deductBkt1 = 7500
                    baseBusFactor = 175
                    deductBktMin = 4000 'Should be 0, but Alabama didn't make that change after numerous requests.
                ' "H" at 30000: 6500 \ 500 = 13, plus 1 is 14, so 4700 - 14 * 135 = 2810.
                Case "H"
                    baseBusFactor = 135
                    deductBkt1 = 4700
                    deductBktMin = 2000
            End Select
            ' Both endpoints are inclusive: earnings of exactly lowRange get deductBkt1, and
            ' exactly hiRange get deductBktMin.
            Select Case .TaxableEarnings
                Case Is <= lowRange
                    deduction = deductBkt1
                Case Is >= hiRange
                    deduction = deductBktMin
                Case Else
                    ' CInt rounds the difference to a whole number (half to even) before the
                    ' integer division truncates. Because of the added 1, any amount above
                    ' lowRange already loses one step: "S" at 23500.40 gives 0 plus 1, so 2475.
                    bktFactor = CInt(TheTax.TaxableEarnings - lowRange) \ CInt(bktSize)
                    bktFactor += 1
                    ' Math.Max keeps the result from dropping under deductBktMin. For "S" at
                    ' 25000: (25000 - 23500) \ 500 = 3, plus 1 is 4, so 2500 - 4 * 25 = 2400.
                    ' For "M1" at 12000: (12000 - 10750) \ 250 = 5, plus 1 is 6, so 3750 - 6 *
                    ' 88 = 3222.
                    deduction = Math.Max(deductBkt1 - bktFactor * baseBusFactor, deductBktMin)
            End Select
        End With
        Return deduction
    End Function

    ''' <summary>
    ''' Subtracts the selected status's pick-list value as the personal exemption and logs it,
    ''' flooring at zero. A value of 0 (codes "0", "L" and "X") only logs a line and leaves earnings
    ''' unchanged. Example: "H" takes 3000 from 20000, leaving 17000.
    ''' </summary>
    Protected Overrides Sub StandardExemptionDesc(TheTax As alteviaTax)
        Dim Deduction As Double
        Dim s As String = ""
        With TheTax
            Dim cdPr As alteviaCodeDescPair
            cdPr = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            If cdPr.Value = 0 Then 'No exemption, assume no dependents
                s = String.Format("Status '0'; Personal Exemption is $0.00")
                .CalcDesc.Add(s)
            Else
                Deduction = .TaxableEarnings
                .TaxableEarnings -= cdPr.Value
                If .TaxableEarnings < 0 Then .TaxableEarnings = 0
                s = String.Format("{0:N2} reduced by Personal Exemption of {1:N2} is {2:C}", _
                                  Deduction, cdPr.Value, .TaxableEarnings)
                .CalcDesc.Add(s)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Dependent allowance. It annualizes this tax object's earnings under the StateIn exclusion
    ''' and the selected definition's recognizer, takes the absolute value, and picks a
    ''' per-dependent amount from that gross: 1000 up to 20000, 500 from there through 100000, and
    ''' 300 above 100000. Example: 2 dependents at 50000 remove 1000.
    ''' </summary>
    Protected Overrides Sub PreTaxAllowances(ByVal TheTax As alteviaTax)
        Dim Deduction, GrossIncome, DepAllow As Double
        '** Note this has no effect on annual gross
        '* Can't use mAnnualGross because of heirarchy
        GrossIncome = Annualize(mEarningsWrapper.TaxableEarnings(mTaxObjId, _
                                                    pbInterfaces2.pbExclude.StateIn, TheTax.SelectedDefinition.PreTaxRec))
        If GrossIncome < 0 Then GrossIncome = -1 * GrossIncome
        With TheTax
            ' PromptValues(1) is the Dependents prompt, the second one InitWH adds; a count of
            ' zero leaves earnings unchanged.
            Deduction = .PromptValues(1)
            If Deduction = 0 Then Exit Sub
            Dim cdPr As alteviaCodeDescPair
            cdPr = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            If cdPr.Code = "0" Then 'No exemption, assume no dependents
                ' Exiting here leaves TaxableEarnings untouched, so status "0" ignores any
                ' dependents entered.
                Deduction = 0
                Exit Sub
            End If
            Select Case GrossIncome
                Case Is <= 20000
                    DepAllow = 1000
                Case Is > 100000
                    DepAllow = 300
                Case Else
                    DepAllow = mStdAllow
            End Select
            ' Floored at zero, so a large dependent count cannot push earnings negative.
            .TaxableEarnings -= .PromptValues(1) * DepAllow
            If .TaxableEarnings < 0 Then .TaxableEarnings = 0
        End With
    End Sub
    '*************************************************************************************************
    Protected Overrides Sub PreTaxAllowancesDesc(ByVal TheTax As alteviaTax)
        ' Same steps and thresholds as PreTaxAllowances, with explanation lines added; the two
        ' must change together so the text matches the amount taken.
        Dim Deduction, GrossIncome, DepAllow As Double
        Dim s As String = ""
        '** Note this has no effect on annual gross
        '* Can't use mAnnualGross because of heirarchy
        GrossIncome = Annualize(mEarningsWrapper.TaxableEarnings(mTaxObjId, _
                                                    pbInterfaces2.pbExclude.StateIn, TheTax.SelectedDefinition.PreTaxRec))
        If GrossIncome < 0 Then GrossIncome = -1 * GrossIncome
        With TheTax
            Deduction = .PromptValues(1)
            If Deduction = 0 Then Exit Sub
            Dim cdPr As alteviaCodeDescPair
            cdPr = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            If cdPr.Code = "0" Then 'No exemption, assume no dependents
                ' Only a message is written here; earnings are not changed, matching
                ' PreTaxAllowances.
                s = String.Format("Marital code of '0', Number of dependents changed to 0")
                .CalcDesc.Add(s)
                Exit Sub
            End If
            Select Case GrossIncome
                Case Is <= 20000
                    DepAllow = 1000
                Case Is > 100000
                    DepAllow = 300
                Case Else
                    DepAllow = mStdAllow
            End Select
            s = String.Format("Gross income of {0:C}; the value of a dependent is {1:C}", GrossIncome, DepAllow)
            .CalcDesc.Add(s)
            ' Deduction is reused to hold the earnings before the subtraction, for the message
            ' below.
            Deduction = .TaxableEarnings
            .TaxableEarnings -= .PromptValues(1) * DepAllow
            If .TaxableEarnings < 0 Then .TaxableEarnings = 0
            s = String.Format("{0:C} reduced by {1:N0}({2}={3:N0}) is {4:C}", _
              Deduction, .PromptValues(1), "Dependents", DepAllow, .TaxableEarnings)
            .CalcDesc.Add(s)
        End With
    End Sub
End Class
