' Defines the South Carolina tax object. A shared constructor builds one withholding description a
' single time, before the class is first used. That description has one bracket table keyed "N", a
' Status picklist, and three prompts whose visibility follows the chosen status. Each instance
' copies the shared values into the base class fields and then runs InitEmpTaxes and
' InitEmperTaxes. During a calculation, StandardExemption lowers taxable earnings by a capped 10%
' standard deduction. StandardExemptionDesc repeats the same steps while writing each one to
' CalcDesc, so the two methods must change together.
Imports Altevia.TaxEngine.TaxObjects

Partial Public NotInheritable Class alteviaSC2001
    Inherits Altevia.TaxEngine.TaxObjects.alteviaTaxObject

    ''' <summary>
    ''' These shared fields hold one configuration for the whole class, and every instance passes
    ''' the same values to its base fields in the constructor.
    ''' </summary>
    Private Shared mTaxObjId As Altevia.TaxEngine.pbInterfaces2.pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New Altevia.TaxEngine.TaxObjects.alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New Altevia.TaxEngine.TaxObjects.alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    ''' <summary>
    ''' This field is never assigned in this class, so it keeps the Boolean default False when the
    ''' constructor passes it to the base.
    ''' </summary>
    Private Shared mFedTaxAmtsNeeded As Boolean
    ''' <summary>
    ''' It is used only as the AssocValue of the Exemptions prompt; no calculation here reads it.
    ''' </summary>
    Private Const mStdAllow As Double = 2590
    ''' <summary>
    ''' This is the cap on the standard deduction: StandardExemption takes 10% of taxable earnings
    ''' but never more than this.
    ''' </summary>
    Private Const mStdExempt As Double = 3820

    Shared Sub New()
        Call Init()
    End Sub

    ''' <summary>
    ''' The rates must be set before InitWH runs, because InitWH copies mDeftSupRate into the
    ''' definition's DeftRate and into the Flat % default; running InitWH first would leave both at
    ''' 0.
    ''' </summary>
    Private Shared Sub Init()
        mTaxObjId = pbInterfaces2.pbTaxObjId.pbSC
        mTaxObjName = "South Carolina"
        mEffectiveDate = DateChange.ChangeDate("1-1-2020")
        mImplementationDate = DateChange.ChangeDate("1-1-2020")
        ' The top bracket rate of the table in InitWH.
        mDeftSupRate = 0.07
        mBonusRate = 0.07
        InitWH()
        InitOtherTaxes()
    End Sub

    Private Shared Sub InitWH()
        Dim TaxDefinition As New Altevia.TaxEngine.TaxObjects.alteviaTaxDefinition
        Dim UIPrompt As Altevia.TaxEngine.TaxObjects.alteviaPrompt
        Dim MaritalPrompt As Altevia.TaxEngine.TaxObjects.alteviaPrompt
        Dim PicklistStatus As Altevia.TaxEngine.TaxObjects.alteviaPickList
        Dim TaxBracket As Altevia.TaxEngine.TaxObjects.alteviaTaxBracket
        Dim TaxTable As Altevia.TaxEngine.TaxObjects.alteviaTaxTable
        Dim TaxDescription As alteviaTaxDescription

        TaxDefinition.TaxRateType = pbInterfaces2.pbTaxRateType.OneTable
        TaxDefinition.Name = "W/H"
        TaxDefinition.ReqWholeDollarRound = False
        TaxDefinition.DeftRate = mDeftSupRate

        'Pre-Tax Deductions
        TaxDefinition.PreTaxRec = New Altevia.TaxEngine.TaxObjects.alteviaPreTaxRecognizer(True)
        TaxDefinition.PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.ERCafeteria) = True
        TaxDefinition.PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.ERPreTax) = True

        ' Each bracket is (floor, tax at floor, rate), and each middle figure is the tax built up
        ' below its floor: 14 = 2800 × 0.5%, and 98.3 = 14 + 2810 × 3%. Read this way, 10,000
        ' falls in the 8410 row and gives 210.3 + 1590 × 5% = 289.8. The key "N" matches the
        ' Normal picklist code.
        TaxTable = TaxDefinition.TaxTables.Add("N")
        TaxBracket = TaxTable.Add(14030, 519.4, 0.07)
        TaxBracket = TaxTable.Add(11220, 350.8, 0.06)
        TaxBracket = TaxTable.Add(8410, 210.3, 0.05)
        TaxBracket = TaxTable.Add(5610, 98.3, 0.04)
        TaxBracket = TaxTable.Add(2800, 14, 0.03)
        TaxBracket = TaxTable.Add(0, 0, 0.005)

        TaxDescription = New alteviaTaxDescription
        TaxDescription.ExcludeCode = pbInterfaces2.pbExclude.EESocSecMedicare
        TaxDescription.ShortName = "W/H"
        mEmpTaxDecs.Add(TaxDescription)

        TaxDescription.LongName = "Withholding Tax"
        TaxDescription.TaxDefinitions = New TaxObjects.alteviaTaxDefinitions
        TaxDescription.TaxType = pbInterfaces2.pbTaxType.W2
        TaxDescription.TaxDefinitions.Add(TaxDefinition)

        ' The prompts below test these one-character codes as literal strings ("X", "L"), so
        ' renaming a code means changing those strings as well.
        PicklistStatus = New Altevia.TaxEngine.TaxObjects.alteviaPickList
        PicklistStatus.Add("N", "Normal")
        PicklistStatus.Add("L", "L-Flat %") '<<Tip: When adding, Code is one char, and must be unique>>
        PicklistStatus.Add("X", "Exempt")

        MaritalPrompt = New Altevia.TaxEngine.TaxObjects.alteviaPrompt
        MaritalPrompt.PickList = PicklistStatus
        MaritalPrompt.Desc = "Status" '<<Tip: When adding, Marital Prompt must be of type "Picklist">>
        MaritalPrompt.Type = pbInterfaces2.pbPromptType.Picklist
        MaritalPrompt.ValueType = pbInterfaces2.pbPromptValueType.Char
        MaritalPrompt.DeftValue = "N" '<<Tip: When adding, Marital Prompt deft value must be code of picklist>>

        TaxDescription.UIPrompts.Add(MaritalPrompt)

        'Std allow
        UIPrompt = New alteviaPrompt
        ' This prompt is shown unless the status is X or L; it is added second, right after
        ' Status.
        UIPrompt.Desc = "Exemptions"
        UIPrompt.Type = pbInterfaces2.pbPromptType.FldAndInc
        UIPrompt.SubType = pbInterfaces2.pbPromptSubType.Increment
        UIPrompt.ValueType = pbInterfaces2.pbPromptValueType.Decimal0
        UIPrompt.DeftValue = 0
        UIPrompt.AssocValue = mStdAllow
        UIPrompt.PromptWhen = pbInterfaces2.pbPromptWhen.WhenNotDependentsOn
        UIPrompt.DependentsOnPrompt = MaritalPrompt
        UIPrompt.DependentsOnValuesArray = New ArrayList(2)
        UIPrompt.DependentsOnValuesArray.Add("X")
        UIPrompt.DependentsOnValuesArray.Add("L")
        TaxDescription.UIPrompts.Add(UIPrompt)


        'Flat percent
        UIPrompt = New alteviaPrompt
        ' This prompt is shown only when the status is L, and it starts at the 7% default rate.
        UIPrompt.Desc = "Flat %"
        UIPrompt.Type = pbInterfaces2.pbPromptType.Fld
        UIPrompt.ValueType = pbInterfaces2.pbPromptValueType.Per
        UIPrompt.DeftValue = mDeftSupRate
        UIPrompt.PromptWhen = pbInterfaces2.pbPromptWhen.WhenDependentsOn
        UIPrompt.DependentsOnPrompt = MaritalPrompt
        UIPrompt.DependentsOnValuesArray = New ArrayList(1)
        UIPrompt.DependentsOnValuesArray.Add("L")
        TaxDescription.UIPrompts.Add(UIPrompt)

        UIPrompt = New alteviaPrompt
        ' This dollar prompt has no status dependency, so it applies to every status and starts at
        ' 0.
        UIPrompt.Desc = "Added W/H"
        UIPrompt.Type = pbInterfaces2.pbPromptType.Inc
        UIPrompt.ValueType = pbInterfaces2.pbPromptValueType.Dollar
        UIPrompt.DeftValue = 0
        TaxDescription.UIPrompts.Add(UIPrompt)

    End Sub

    ''' <summary>
    ''' Nothing is added here; withholding is the only description this class builds.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()

    End Sub

    ''' <summary>
    ''' The constructor sets the demo status to the Normal code "N", copies the shared configuration
    ''' into the base fields, and stores the guide and W-4 form names and links.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo
        mDemoStatus = "N"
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
        mTaxGuideLink = "https://dor.sc.gov/forms-site/Forms/WH1603F_2021.pdf"
        mTaxGuideName = "Withholding Guide"
        mW4Name = "SCW4"
        mW4Link = "https://dor.sc.gov/forms-site/Forms/SCW4_2021.pdf"
        ' These calls run only after every base field above is assigned; moving them earlier would
        ' run them before this class has filled in the base fields.
        Call InitEmpTaxes()
        Call InitEmperTaxes()

    End Sub

    ''' <summary>
    ''' The method deducts 10% of taxable earnings, capped at mStdExempt, unless the exemption
    ''' prompt is 0, in which case nothing is deducted. For example, 24,000 gives 2,400 and leaves
    ''' 21,600, while 50,000 gives 5,000, which is capped to 3,820 and leaves 46,180. CDbl throws if
    ''' the prompt value is text that is not a number.
    ''' </summary>
    Protected Overrides Sub StandardExemption(ByVal TheTax As TaxObjects.alteviaTax)
        With TheTax
            Dim Allowance As Double = mStdExempt
            Dim StdAmt As Double
            Dim Exempts As Double
            ' Only zero versus non-zero matters here; any positive count gets the same deduction.
            Exempts = CDbl(.PromptValues(1))
            StdAmt = 0.1 * .TaxableEarnings

            If Exempts = 0 Then
                StdAmt = 0.0
            ElseIf StdAmt > Allowance Then
                StdAmt = Allowance
            End If

            .TaxableEarnings -= StdAmt
        End With
    End Sub

    ''' <summary>
    ''' This applies the same deduction as StandardExemption and adds one CalcDesc line per step.
    ''' With 0 exemptions it writes one line and returns before TaxableEarnings changes, which
    ''' matches the zero deduction in StandardExemption.
    ''' </summary>
    Protected Overrides Sub StandardExemptionDesc(ByVal TheTax As TaxObjects.alteviaTax)
        With TheTax
            Dim Allowance As Double = mStdExempt
            Dim StdAmt As Double
            Dim Taxable As Double
            Dim Exempts As Double
            Dim Temp As String

            Exempts = CDbl(.PromptValues(1))
            StdAmt = 0.1 * .TaxableEarnings

            If Exempts = 0 Then
                Temp = "Claiming 0 exemptions, standard deduction is $0.00"
                .CalcDesc.Add(Temp)
                Exit Sub
            ElseIf StdAmt > Allowance Then
                StdAmt = Allowance
                '10% of annualized earnings is greater then 3820, standard deduction is 3820
                Temp = String.Format("10% of annualized earnings is greater then {0:C}, standard deduction is {1:C}", Allowance, Allowance)
                .CalcDesc.Add(Temp)
            Else
                'Standard deduction is 10% of annualized earnings; 382
                Temp = String.Format("Standard deduction is 10% of annualized earnings; {0:C}", StdAmt)
                .CalcDesc.Add(Temp)
            End If

            ' A zero deduction, as when taxable earnings are 0, leaves earnings unchanged and
            ' writes no reduction line.
            If StdAmt <> 0 Then
                Taxable = .TaxableEarnings
                .TaxableEarnings -= StdAmt
                'TaxableEarnings of 24,000.00 reduced by standard deduction of 3,820.00 is 20,180.00
                Temp = String.Format("{0:N2} reduced by standard deduction of {1:N2} is {2:C}", Taxable, StdAmt, .TaxableEarnings)
                .CalcDesc.Add(Temp)
            End If
        End With
    End Sub

End Class
