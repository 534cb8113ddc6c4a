' Builds the Louisiana withholding tax object. A shared constructor runs once and sets up a
' withholding definition with single and married bracket tables, its tax description, and four
' prompts: status, exemptions, flat percent and added withholding. Each instance constructor
' copies that shared state into the base tax object's fields and sets the L-4 form names. After
' the bracket tax is figured, PostTaxCredits subtracts a two-part credit built from personal and
' dependent allowances. PostTaxCreditsDesc follows the same status cases and writes each step to
' the calculation description.
Option Compare Text

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects 'Everything inherits from TaxObject

Partial Public NotInheritable Class alteviaLA1801
    Inherits alteviaTaxObject

#Region "Properties"
    ''' <summary>
    ''' These shared fields are filled once by Init and copied into the base-class fields of every
    ''' instance, so all instances use the same description objects.
    ''' </summary>
    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Private Shared mDeftSupRate, mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    Private Shared mFedTaxAmtsNeeded As Boolean
    ''' <summary>
    ''' Dependent allowance per exemption entered on the Exemptions prompt. The credit methods
    ''' multiply the exemption count by this value.
    ''' </summary>
    Private Const mStdAllow As Double = 1000
    ''' <summary>
    ''' Personal allowance added for status S. Status M adds the literal 9,000 instead, which the
    ''' description method shows as 2 * 4,500.
    ''' </summary>
    Private Const mPerAllow As Double = 4500
#End Region
#Region "Init"
    ''' <summary>
    ''' A shared constructor runs once before the type is first used, so the tables and prompts are
    ''' built a single time for all instances.
    ''' </summary>
    Shared Sub New()
        'Shared because it can be initialized one time
        Init()
        Return
    End Sub

    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.pbLA
        mTaxObjName = "Louisiana"
        mEffectiveDate = DateChange.ChangeDate("1-1-2018")
        mImplementationDate = DateChange.ChangeDate("1-1-2018")
        ' InitWH runs after the id, name and dates are set and fills mEmpTaxDecs, which the
        ' instance constructor later hands to the base class.
        InitWH()
        InitOtherTaxes()
    End Sub

    Private Shared Sub InitWH()
        'Code Manager Generated for Catalog Maintenance; please carefully review: 9/10/2009 15:46:47

        '*********************************************
        'Taxes at taxing tax level
        '*********************************************
        Dim Prompt, StatusPrompt As alteviaPrompt
        Dim Values As alteviaPickList
        Dim Bracket As alteviaTaxBracket
        Dim TaxTable As alteviaTaxTable

        'Louisiana Withholding (L-4)
        Dim WHTaxDef As New alteviaTaxDefinition
        WHTaxDef.TaxRateType = pbTaxRateType.Fixed
        WHTaxDef.Name = "W/H"
        WHTaxDef.ReqWholeDollarRound = False
        WHTaxDef.DeftRate = mDeftSupRate

        ' Marks 401(k) and section 125 plan types as recognized by this definition's pretax
        ' recognizer.
        WHTaxDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
        WHTaxDef.PreTaxRec.SetRecognizePlan(pbPreTaxType.Pretax401k, True)
        WHTaxDef.PreTaxRec.SetRecognizePlan(pbPreTaxType.Pretax125, True)

        'Single
        TaxTable = WHTaxDef.TaxTables.Add("S")
        ' Brackets are added from the highest floor down to zero. Each base amount equals the tax
        ' accumulated below its floor: 12,500 * 0.021 = 262.50, and 262.50 + (50,000 - 12,500) *
        ' 0.039 = 1,725.
        Bracket = TaxTable.Add(50000, 1725, 0.0555)
        Bracket = TaxTable.Add(12500, 262.5, 0.039)
        Bracket = TaxTable.Add(0, 0, 0.021)

        'Married
        TaxTable = WHTaxDef.TaxTables.Add("M")
        ' The married base amounts follow the same rule: 25,000 * 0.022 = 550, and 550 + 75,000 *
        ' 0.0395 = 3,512.50.
        Bracket = TaxTable.Add(100000, 3512.5, 0.0564)
        Bracket = TaxTable.Add(25000, 550, 0.0395)
        Bracket = TaxTable.Add(0, 0, 0.022)

        'Louisiana Withholding
        Dim EmpTaxDesc As New alteviaTaxDescription
        EmpTaxDesc.ExcludeCode = pbExclude.LASUTA
        EmpTaxDesc.ShortName = "W/H"
        mEmpTaxDecs.Add(EmpTaxDesc)
        EmpTaxDesc.LongName = "Withholding Tax"
        EmpTaxDesc.TaxDefinitions = New alteviaTaxDefinitions
        EmpTaxDesc.TaxType = pbTaxType.Withholding
        EmpTaxDesc.TaxDefinitions.Add(WHTaxDef)

        '******************************************
        'UIPrompts
        '******************************************
        'Picklist
        Values = New alteviaPickList
        ' These codes are the ones the credit methods branch on: 0 gives no credit, S and M get
        ' allowance credits, L is flat percent and X is exempt. Option Compare Text makes those
        ' code matches case-insensitive.
        Values.Add("0", "0-No Exemption", , "S")
        Values.Add("S", "Single/Mar; 1 Exemption")
        Values.Add("M", "Married; 2 Exemptions")
        Values.Add("L", "L-Flat %")
        Values.Add("X", "Exempt")

        'Prompts
        StatusPrompt = New alteviaPrompt()
        ' The post-tax credit methods find this prompt through MaritalIndex and use the chosen
        ' entry's code to pick the credit case.
        StatusPrompt.PickList = Values
        StatusPrompt.Desc = "Status"
        StatusPrompt.Type = pbPromptType.pbMarital
        StatusPrompt.ValueType = pbPromptValueType.Character
        StatusPrompt.DeftValue = "M"
        EmpTaxDesc.UIPrompts.Add(StatusPrompt)

        ' Added second after Status, this is the prompt whose value the credit methods read as
        ' PromptValues(1), the exemption count.
        Prompt = New alteviaPrompt
        Prompt.Desc = "Exemptions"
        Prompt.Type = pbPromptType.pbAllowance
        Prompt.SubType = pbPromptSubType.SInt
        Prompt.ValueType = pbPromptValueType.Numeric
        Prompt.DeftValue = 0
        Prompt.AssocValue = mStdAllow
        ' Shown only for statuses S and M, the only codes whose credit uses the exemption count.
        Prompt.PromptWhen = pbPromptWhen.Dependent
        Prompt.DependentsOnPrompt = StatusPrompt
        Prompt.DependentsOnValuesArray = New ArrayList(2)
        Prompt.DependentsOnValuesArray.Add("S")
        Prompt.DependentsOnValuesArray.Add("M")
        EmpTaxDesc.UIPrompts.Add(Prompt)

        ' Shown only for status L, where both credit methods return without changing the tax.
        Prompt = New alteviaPrompt
        Prompt.Desc = "Flat %"
        Prompt.Type = pbPromptType.pbSuplemental
        Prompt.ValueType = pbPromptValueType.Percent
        Prompt.DeftValue = mDeftSupRate
        Prompt.PromptWhen = pbPromptWhen.Dependent
        Prompt.DependentsOnPrompt = StatusPrompt
        Prompt.DependentsOnValuesArray = New ArrayList(1)
        Prompt.DependentsOnValuesArray.Add("L")
        EmpTaxDesc.UIPrompts.Add(Prompt)

        Prompt = New alteviaPrompt
        Prompt.Desc = "Added W/H"
        Prompt.Type = pbPromptType.AddedTax
        Prompt.ValueType = pbPromptValueType.UnLimitedAmount
        Prompt.DeftValue = 0
        EmpTaxDesc.UIPrompts.Add(Prompt)        'Added W/H

        '*********************************************
        'Will assume all other state taxes are correctly
        'inherited from proper state
        '*********************************************
    End Sub

    Private Shared Sub InitOtherTaxes()
    End Sub
    ''' <summary>
    ''' Copies the shared definitions into the base fields, so every instance refers to the same
    ''' description collections.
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

        'Version Specific
        mTaxGuideLink = "http://www.revenue.louisiana.gov/forms/publications/1306(1_12)TF.pdf"
        mTaxGuideName = "Tax Guide"
        mW4Name = "L-4"
        mW4Link = "http://revenue.louisiana.gov/forms/taxforms/1300(4_11)F.pdf"

        ' Both base setup calls run after the shared values have been assigned to the base fields.
        InitEmpTaxes()
        InitEmperTaxes()
    End Sub
#End Region
#Region "Tax Calculations"
    ''' <summary>
    ''' Runs after the bracket tax is figured. It reduces that tax by a credit of part A plus part
    ''' B, rounded once to cents, and never lets the tax go below zero.
    ''' </summary>
    Protected Overrides Sub PostTaxCredits(ByVal TheTax As alteviaTax)
        Dim PTCA As Double = 0
        Dim PTCB As Double = 0
        Dim PerAllowTot As Double = 0
        Dim StatusCP As alteviaCodeDescPair

        With TheTax
            ' Turns the selected status index into its picklist entry, so the branch below depends
            ' on the entry's code and not on its position.
            StatusCP = .TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList(.SelectedStatus)
            ' Starts the allowance total as exemptions * 1,000. Each status case then adds its
            ' personal allowance or clears the total.
            PerAllowTot = CDbl(.PromptValues(1)) * mStdAllow
            Select Case StatusCP.Code
                ' Exempt and flat-rate statuses return here with the tax unchanged.
                Case "X"
                    'Exempt (no tax)
                    Exit Sub
                Case "L"
                    'Flat Tax Rate
                    Exit Sub
                ' With no allowances, PTCA stays at its initial 0 and PTCB is 0, so the tax is
                ' left as it is.
                Case "0"
                    'No Allowances
                    PerAllowTot = 0
                    PTCB = 0
                Case "S"
                    'Single or Married with 1 Exemptions
                    PerAllowTot += mPerAllow
                    PTCA = 0.021 * PerAllowTot
                    PTCB = 0.018 * (PerAllowTot - 12500)
                Case "M"
                    'Married with 2 Exemptions
                    PerAllowTot += 9000
                    PTCA = 0.021 * PerAllowTot
                    PTCB = 0.0175 * (PerAllowTot - 25000)
            End Select

            ' Part B only counts allowances above the threshold, so totals under 12,500 (S) or
            ' 25,000 (M) give a negative value that is clamped to zero.
            If PTCB < 0 Then
                PTCB = 0
            End If

            .Tax -= Math.Round(PTCA + PTCB, 2, MidpointRounding.AwayFromZero)
            If .Tax < 0 Then
                .Tax = 0
            End If
        End With
    End Sub
    ''' <summary>
    ''' Follows the same cases as PostTaxCredits and writes each step to CalcDesc. It rounds parts A
    ''' and B to cents separately and then subtracts their unrounded sum.
    ''' </summary>
    Protected Overrides Sub PostTaxCreditsDesc(ByVal TheTax As alteviaTax)
        'Following the Louisiana L-4 guidance
        Dim PTCTot, PTCA, PTCB, PTCTotCoded, StateExempt, DependAllowTot, PerAllowTot, PerAllow, DependAllow, ExemptionCalType As Double
        Dim FullDesc, StepDesc, SubStepDesc As String
        FullDesc = ""
        StepDesc = ""
        SubStepDesc = ""
        StateExempt = 0
        DependAllowTot = 0
        PTCB = 0
        PTCA = 0
        PerAllow = 0
        DependAllow = 0
        PerAllowTot = 0
        Dim StatusCP As alteviaCodeDescPair
        With TheTax
            StatusCP = .TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList(.SelectedStatus)
            FullDesc = "Figuring Louisiana Post Tax Credit"
            ' The heading is logged before the status is checked, so for X and L it is the only
            ' line written.
            .CalcDesc.Add(FullDesc)
            StateExempt = .PromptValues(1)
            ' The dependent allowance is rounded to cents here. It then serves both as the
            ' starting total and as the figure shown on the dependent-allowance line.
            DependAllow = Math.Round(StateExempt * mStdAllow, 2, MidpointRounding.AwayFromZero)
            PerAllowTot = DependAllow
            Select Case StatusCP.Code
                Case "X"
                    'Exempt (no tax)
                    Exit Sub
                Case "L"
                    'Flat Tax Rate
                    Exit Sub
                Case "0"
                    'No Allowances
                    PerAllowTot = 0
                    DependAllow = 0
                    ExemptionCalType = 0
                    StateExempt = 0
                    PTCB = 0
                    PerAllow = 0
                    SubStepDesc = "Status of '0'; Post Tax Credit is 0.00"
                    .CalcDesc.Add(SubStepDesc)
                    ' Status 0 returns after its note, before the allowance and total lines, and
                    ' leaves the tax unchanged.
                    Exit Sub
                Case "S"
                    'Single or Married with 1 Exemptions
                    ExemptionCalType = 1
                    PerAllow = mPerAllow
                    PerAllowTot += PerAllow
                    'Part A finds 2.1% of the total amount of allowances
                    PTCA = Math.Round(0.021 * PerAllowTot, 2, MidpointRounding.AwayFromZero)
                    StepDesc = String.Format("Post Tax Credit 'A'; .021 * {0:N0} = {1:C}", PerAllowTot, PTCA)
                    'Part B finds 1.8% of the amount of allowances above $12,500 (if there are any allowances above that)
                    PTCB = Math.Round(0.018 * (PerAllowTot - 12500), 2, MidpointRounding.AwayFromZero)
                    SubStepDesc = String.Format("Post Tax Credit 'B' for Single/Married(1 personal exemption) = .018 * ({0:N0} - 12,500) is {1:C}", PerAllowTot, PTCB)
                Case "M"
                    'Married with 2 Exemptions
                    ExemptionCalType = 2
                    PerAllow = 9000
                    PerAllowTot += PerAllow
                    'Part A finds 2.1% of the total amount of allowances
                    PTCA = Math.Round(0.021 * PerAllowTot, 2, MidpointRounding.AwayFromZero)
                    StepDesc = String.Format("Post Tax Credit 'A'; .021 * {0:N0} = {1:C}", PerAllowTot, PTCA)
                    'Part B finds 1.75% of the amount of allowances above $25,000 (if there are any allowances above that)
                    PTCB = Math.Round(0.0175 * (PerAllowTot - 25000), 2, MidpointRounding.AwayFromZero)
                    SubStepDesc = String.Format("Post Tax Credit 'B' for Married(2 personal exemptions) = .0175 * ({0:N0} - 25,000) is {1:C}", PerAllowTot, PTCB)
            End Select
            ' Shows the personal allowance as a count times 4,500. For M, 2 * 4,500 matches the
            ' 9,000 added above.
            FullDesc = String.Format("Personal Allowances of {0:N0} * {1:C} is {2:C}", ExemptionCalType, mPerAllow, PerAllow)
            .CalcDesc.Add(FullDesc)
            FullDesc = String.Format("Dependent Allowances of {0:N0} * {1:C} is {2:C}", StateExempt, mStdAllow, DependAllow)
            .CalcDesc.Add(FullDesc)
            FullDesc = String.Format("Total Allowances; {0:C} + {1:C} is {2:C}", PerAllow, DependAllow, PerAllowTot)
            .CalcDesc.Add(FullDesc)
            'Calculate Tax based on Part A & Part B
            .CalcDesc.Add(StepDesc)
            .CalcDesc.Add(SubStepDesc)
            If PTCA < 0 Then
                'if Part A is negative then it is changed to 0
                PTCA = 0
                FullDesc = "Post Tax Credit 'A' is negative, making it 0"
                .CalcDesc.Add(FullDesc)
            End If
            If PTCB < 0 Then
                'if Part B is negative then it is changed to 0
                PTCB = 0
                FullDesc = "Post Tax Credit 'B' is negative, making it 0"
                .CalcDesc.Add(FullDesc)
            End If
            'The sum of A and B is total Post Tax Credit

            PTCTot = PTCA + PTCB
            FullDesc = String.Format("Total Post Tax Credit ('A' + 'B') is {0:C} + {1:C} = {2:C}", PTCA, PTCB, PTCTot)
            .CalcDesc.Add(FullDesc)

            ' Keeps the tax before the credit so the final line can show the before and after
            ' amounts.
            PTCTotCoded = .Tax
            .Tax -= PTCTot
            If .Tax < 0 Then
                .Tax = 0
            End If
            FullDesc = String.Format("Tax: {0:C} less credit of {1:c} is {2:C}", PTCTotCoded, PTCTot, .Tax)
            .CalcDesc.Add(FullDesc)
        End With
    End Sub

#End Region


End Class
