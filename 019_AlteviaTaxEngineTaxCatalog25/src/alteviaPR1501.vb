' Sets up the withholding and SDI tax descriptions for this tax object once, through the shared
' constructor, and hands them to its base class. It then overrides the base calculation hooks to
' apply local credits and allowances. Init fills the shared fields and calls InitWH before
' InitOtherTaxes, so W/H comes before SDI in the employee list. Each instance copies those shared
' values into the base fields before calling InitEmpTaxes and InitEmperTaxes. During a
' calculation, the veteran credit and the dependent, joint-custody and exemption allowances lower
' TheTax.TaxableEarnings. The Desc variants repeat the same arithmetic while logging each step to
' CalcDesc.
Option Compare Text

Partial Public NotInheritable Class alteviaPR1501
    Inherits TaxObjects.alteviaTaxObject

#Region "Tax-Independent Variables Required by base class instance methods"

    ''' <summary>
    ''' Shared values are filled once by Init and copied into each instance's base fields by the
    ''' instance constructor, so every instance starts from the same settings.
    ''' </summary>
    Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    ''' <summary>
    ''' Receives W/H first and SDI second, matching the order in which Init calls the two builders.
    ''' </summary>
    Private Shared mEmpTaxDecs As New TaxObjects.alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New TaxObjects.alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""

#End Region

#Region " PR Specific"

#Region "   Constants"

    ''' <summary>
    ''' SDI is a flat 0.3% capped at 9,000 of wages; 9,000 × 0.003 = 27, which is the capped tax, so
    ''' these three constants must change together.
    ''' </summary>
    Private Const mSdiRate As Double = 0.003
    ''' <summary>
    ''' Also used as the floor of the 7% withholding bracket in InitWH, so changing the SDI cap
    ''' moves that bracket too.
    ''' </summary>
    Private Const mMaxSdiWages As Double = 9000.0#
    Private Const mMaxSdiTax As Double = 27.0#
    ''' <summary>
    ''' This is the per-exemption amount for prompt index 5, while mDepAllow is the per-dependent
    ''' amount for prompt index 3 unless the status is M3 or M4, which use 1,250.
    ''' </summary>
    Private Const mStdAllow As Double = 500.0#
    Private Const mDepAllow As Double = 2500.0#
#End Region

#End Region 'PR Specific

    ''' <summary>
    ''' Runs Init once before the class is first used, so the shared descriptions exist before any
    ''' instance constructor copies them.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub

    Private Shared Sub Init()
        mTaxObjId = pbInterfaces2.pbTaxObjId.pbPR
        mTaxObjName = "Puerto Rico"
        mEffectiveDate = DateChange.ChangeDate("1-1-2015")
        mImplementationDate = DateChange.ChangeDate("1-1-2015")
        ' The default flat rate is the top bracket rate of the W/H table; InitWH reads it.
        mDeftSupRate = 0.33
        ' The bonus rate matches the default supplemental rate and the 0.33 top bracket rate.
        mBonusRate = 0.33
        mBonusRateTip = ""
        ' InitWH must run after mDeftSupRate is set, because it copies that rate into DeftRate and
        ' into the Flat % prompt default.
        InitWH()
        InitOtherTaxes()
    End Sub

    Private Shared Sub InitWH()
        Dim TheTaxDef As New TaxObjects.alteviaTaxDefinition
        TheTaxDef.TaxRateType = pbInterfaces2.pbTaxRateType.Progressive
        TheTaxDef.Name = "W/H"
        TheTaxDef.ReqWholeDollarRound = False
        TheTaxDef.DeftRate = mDeftSupRate

        'Define Pre - Tax Recognition
        TheTaxDef.PreTaxRec = New TaxObjects.alteviaPreTaxRecognizer(True) 'Idenitfied
        ' IRS125 plans are recognized for W/H while HSA plans are explicitly not.
        TheTaxDef.PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.PlanHSA) = False
        TheTaxDef.PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.IRS125) = True

        'Set Progressive Tax Table
        Dim TaxTable As TaxObjects.alteviaTaxTable = TheTaxDef.TaxTables.Add("N")
        'Taxable Comp	 	3rd Level Rate    2nd Level Amt   1st Level Amt
        TaxTable.Add(61500.0#, 8430.0#, 0.33)
        ' The amount column equals the tax accrued up to each floor: 0.07 × (25,000 − 9,000) =
        ' 1,120 and 1,120 + 0.14 × 16,500 = 3,430, so 50,000 of wages gives 3,430 + 0.25 × 8,500 =
        ' 5,555.
        TaxTable.Add(41500.0#, 3430.0#, 0.25)
        TaxTable.Add(25000.0#, 1120.0#, 0.14)
        TaxTable.Add(mMaxSdiWages, 0.0#, 0.07)
        ' A zero-rate row at floor 0 leaves wages up to 9,000 with no tax from this table.
        TaxTable.Add(0.0#, 0.0#, 0.0#)

        Dim TheTaxDesc As New TaxObjects.alteviaTaxDescription
        TheTaxDesc.ExcludeCode = pbInterfaces2.pbExclude.EmpFit
        TheTaxDesc.ShortName = "W/H"
        ' The description is added before its remaining fields are set; because InitWH runs before
        ' InitOtherTaxes, W/H sits ahead of SDI in the list.
        mEmpTaxDecs.Add(TheTaxDesc)

        TheTaxDesc.LongName = "Withholding Tax"
        TheTaxDesc.TaxDefinitions = New TaxObjects.alteviaTaxDefinitions
        TheTaxDesc.TaxType = pbInterfaces2.pbTaxType.Withholding
        TheTaxDesc.TaxDefinitions.Add(TheTaxDef)

        ' Each status carries a code, a label, an amount and a method code of N, L or X; the
        ' prompts below link to the L and X codes.
        Dim MaritalPickList As New TaxObjects.alteviaPickList
        MaritalPickList.Add("N", "No Exemption", 0.0#, "N")
        MaritalPickList.Add("S", "Single/Mar Live Sep", 3500.0#, "N")
        MaritalPickList.Add("M1", "Married-Half", 3500.0#, "N")
        MaritalPickList.Add("M2", "Married-Full", 7000.0#, "N")
        MaritalPickList.Add("M3", "Married-OptMethod(Full)", 3500.0#, "N")
        MaritalPickList.Add("M4", "Married-OptMethod(None)", 0.0#, "N")
        MaritalPickList.Add("L", "L-Flat %", 0.0#, "L")
        MaritalPickList.Add("X", "Exempt", 0.0#, "X")

        'Marital Status
        Dim MaritalPrompt As New TaxObjects.alteviaPrompt
        ' The status prompt is UIPrompts(0), and the order of the Add calls below fixes indexes 1
        ' to 7, which the calculation overrides read from PromptValues, so inserting or reordering
        ' prompts would shift those reads.
        MaritalPrompt.PickList = MaritalPickList
        MaritalPrompt.Desc = "Status"
    MaritalPrompt.Type = pbInterfaces2.pbPromptType.MaritalStatus
        MaritalPrompt.ValueType = pbInterfaces2.pbPromptValueType.String
        MaritalPrompt.DeftValue = "M1"
        TheTaxDesc.UIPrompts.Add(MaritalPrompt)

        Dim thePrompt As New TaxObjects.alteviaPrompt
        thePrompt = New TaxObjects.alteviaPrompt
        thePrompt.Desc = "Veteran?"
        thePrompt.Type = pbInterfaces2.pbPromptType.CheckBox
        thePrompt.ValueType = pbInterfaces2.pbPromptValueType.Boolean
        thePrompt.DeftValue = False
        thePrompt.PromptWhen = pbInterfaces2.pbPromptWhen.Setup
        ' Index 1, read as a Boolean by OtherPreTaxCredit and OtherPreTaxCreditDesc.
        thePrompt.DependentsOnPrompt = MaritalPrompt
        thePrompt.DependentsOnValuesArray = New ArrayList(2)
        thePrompt.DependentsOnValuesArray.Add("X")
        thePrompt.DependentsOnValuesArray.Add("L")
        TheTaxDesc.UIPrompts.Add(thePrompt)

        thePrompt = New TaxObjects.alteviaPrompt
        ' Index 2; when checked, PreTaxAllowances adds wage-tiered special allowances to the
        ' exemption count.
        thePrompt.Desc = "Special Deduction?"
        thePrompt.Type = pbInterfaces2.pbPromptType.CheckBox
        thePrompt.ValueType = pbInterfaces2.pbPromptValueType.Boolean
        thePrompt.DeftValue = False
        thePrompt.PromptWhen = pbInterfaces2.pbPromptWhen.Setup
        thePrompt.DependentsOnPrompt = MaritalPrompt
        thePrompt.DependentsOnValuesArray = New ArrayList(2)
        thePrompt.DependentsOnValuesArray.Add("X")
        thePrompt.DependentsOnValuesArray.Add("L")
        TheTaxDesc.UIPrompts.Add(thePrompt)

        'Number Of Dependents
        thePrompt = New TaxObjects.alteviaPrompt
        ' Index 3, where each dependent is worth 2,500 except under M3 or M4, for which
        ' PreTaxAllowances uses 1,250 instead of this AssocValue.
        thePrompt.Desc = "Dependents"
        thePrompt.Type = pbInterfaces2.pbPromptType.Unknown
        thePrompt.SubType = pbInterfaces2.pbPromptSubType.Allowances
        thePrompt.ValueType = pbInterfaces2.pbPromptValueType.Double
        thePrompt.AssocValue = mDepAllow
        thePrompt.PromptWhen = pbInterfaces2.pbPromptWhen.Setup
        thePrompt.DependentsOnPrompt = MaritalPrompt
        thePrompt.DependentsOnValuesArray = New ArrayList(2)
        thePrompt.DependentsOnValuesArray.Add("X")
        thePrompt.DependentsOnValuesArray.Add("L")
        TheTaxDesc.UIPrompts.Add(thePrompt)

        thePrompt = New TaxObjects.alteviaPrompt
        ' Index 4, at 1,250 per joint-custody dependent, the same figure PreTaxAllowances
        ' hard-codes for case 4.
        thePrompt.Desc = "Joint Cust Deps"
        thePrompt.Type = pbInterfaces2.pbPromptType.Unknown
        thePrompt.SubType = pbInterfaces2.pbPromptSubType.Allowances
        thePrompt.ValueType = pbInterfaces2.pbPromptValueType.Double
        thePrompt.AssocValue = 1250.0#
        thePrompt.PromptWhen = pbInterfaces2.pbPromptWhen.Setup
        thePrompt.DependentsOnPrompt = MaritalPrompt
        thePrompt.DependentsOnValuesArray = New ArrayList(2)
        thePrompt.DependentsOnValuesArray.Add("X")
        thePrompt.DependentsOnValuesArray.Add("L")
        TheTaxDesc.UIPrompts.Add(thePrompt)

        thePrompt = New TaxObjects.alteviaPrompt
        ' Index 5, at 500 per exemption, with any special allowances added to the count.
        thePrompt.Desc = "Exemptions"
        thePrompt.Type = pbInterfaces2.pbPromptType.Unknown
        thePrompt.SubType = pbInterfaces2.pbPromptSubType.Allowances
        thePrompt.ValueType = pbInterfaces2.pbPromptValueType.Double
        thePrompt.AssocValue = mStdAllow
        thePrompt.PromptWhen = pbInterfaces2.pbPromptWhen.Setup
        thePrompt.DependentsOnPrompt = MaritalPrompt
        thePrompt.DependentsOnValuesArray = New ArrayList(2)
        thePrompt.DependentsOnValuesArray.Add("X")
        thePrompt.DependentsOnValuesArray.Add("L")
        TheTaxDesc.UIPrompts.Add(thePrompt)

        'Flat %
        thePrompt = New TaxObjects.alteviaPrompt
        ' Index 6, linked only to the L status; it defaults to the 0.33 top bracket rate.
        thePrompt.Desc = "Flat %"
        thePrompt.Type = pbInterfaces2.pbPromptType.FlatPercent
        thePrompt.ValueType = pbInterfaces2.pbPromptValueType.Percent
        thePrompt.DeftValue = mDeftSupRate
        thePrompt.PromptWhen = pbInterfaces2.pbPromptWhen.Runtime
        thePrompt.DependentsOnPrompt = MaritalPrompt
        thePrompt.DependentsOnValuesArray = New ArrayList(1)
        thePrompt.DependentsOnValuesArray.Add("L")
        TheTaxDesc.UIPrompts.Add(thePrompt)

        thePrompt = New TaxObjects.alteviaPrompt
        ' Index 7, a dollar amount with no link to the status prompt.
        thePrompt.Desc = "Added W/H"
        thePrompt.Type = pbInterfaces2.pbPromptType.AddedDollar
        thePrompt.ValueType = pbInterfaces2.pbPromptValueType.Dollar
        thePrompt.DeftValue = 0
        TheTaxDesc.UIPrompts.Add(thePrompt)

    End Sub

    ''' <summary>
    ''' Builds the SDI description as a capped flat tax whose recognizer is created with False and
    ''' has no plans set, and appends it to the employee list after W/H.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()

        Dim TheTaxDef As New TaxObjects.alteviaTaxDefinition
        TheTaxDef.Name = "SDI"
        TheTaxDef.PreTaxRec = New TaxObjects.alteviaPreTaxRecognizer(False)
        TheTaxDef.TaxRateType = pbInterfaces2.pbTaxRateType.Cap_Flat
        Dim TaxTable As TaxObjects.alteviaTaxTable = TheTaxDef.TaxTables.Add("SDI")
        'Taxable Comp	    Tax    Rate 
        '--------------------------------------
        TaxTable.Add(mMaxSdiWages, mMaxSdiTax, 0.0)
        ' Row one holds the wage cap and the capped tax, row two the 0.3% rate; 5,000 × 0.003 =
        ' 15, and the rate reaches the 27 cap exactly at 9,000.
        TaxTable.Add(0.0, 0.0, mSdiRate)

        Dim TheTaxDesc As New TaxObjects.alteviaTaxDescription
        TheTaxDesc.ExcludeCode = pbInterfaces2.pbExclude.EmpSdi
        TheTaxDesc.ShortName = "SDI"
        TheTaxDesc.LongName = "Disability Insurance"
        TheTaxDesc.TaxDefinitions = New TaxObjects.alteviaTaxDefinitions
        TheTaxDesc.TaxDefinitions.Add(TheTaxDef)
        TheTaxDesc.TaxType = pbInterfaces2.pbTaxType.Sdi

        Dim thePrompt As New TaxObjects.alteviaPrompt
        thePrompt.Desc = "SDI %"
        thePrompt.Type = pbInterfaces2.pbPromptType.SdiSui
        thePrompt.ValueType = pbInterfaces2.pbPromptValueType.Percent
        thePrompt.DeftValue = mSdiRate
        TheTaxDesc.UIPrompts.Add(thePrompt)

        mEmpTaxDecs.Add(TheTaxDesc)

    End Sub

    'Used to create an instance of this TaxObject
    Friend Sub New(ByVal IsDemo As Boolean)
        ' Copies the shared, Init-built settings into the base fields and sets the guide and form
        ' details; InitEmpTaxes and InitEmperTaxes are called last, after every base field has
        ' been assigned.
        mIsDemo = IsDemo
    mDemoStatus = "S"

        'Tax-Independent
        MyBase.mImplementationDate = mImplementationDate

        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate
        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs
        MyBase.mDeftSupRate = mDeftSupRate
        MyBase.mBonusRate = mBonusRate
        MyBase.mBonusRateTip = mBonusRateTip
    mHasLowIncomeExemption = True
    mTaxGuideLink = "http://www.hacienda.gobierno.pr/downloads/pdf/publicaciones/TABLAS_RETENCION_2014.pdf"
    mTaxGuideName = "Employer's Guide"
    mW4Link = "http://www.hacienda.gobierno.pr/downloads/pdf/formularios/499%20r-4.1.pdf"
    mW4Name = "Form 499 R-4.1"

    InitEmpTaxes()
        InitEmperTaxes()
    End Sub

#Region "Calculate Methods"


    Protected Overrides Sub OtherPreTaxCredit(ByVal TheTax As TaxObjects.alteviaTax)
        ' The veteran credit subtracts 1,500 from TaxableEarnings when prompt 1 is checked; no
        ' floor is applied, so earnings under 1,500 end up negative.
        If CType(TheTax.PromptValues(1), Boolean) = True Then TheTax.TaxableEarnings -= 1500.0
    End Sub

    Protected Overrides Sub OtherPreTaxCreditDesc(ByVal TheTax As TaxObjects.alteviaTax)
        ' Applies the same 1,500 reduction and logs it, e.g. "$20,000.00 minus $1,500 is
        ' $18,500.00"; it changes TaxableEarnings itself rather than only describing the change.
        If CType(TheTax.PromptValues(1), Boolean) = True Then
            Dim Msg As String
            Dim TE As Double = TheTax.TaxableEarnings
            TheTax.TaxableEarnings -= 1500.0
            Msg = String.Format("Veteran status; {0:C} minus $1,500 is {1:C}", TE, TheTax.TaxableEarnings)
            TheTax.CalcDesc.Add(Msg)
        End If
    End Sub

    ''' <summary>
    ''' Implements the states special allowance
    ''' </summary>
    ''' <param name="TheTax"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub PreTaxAllowances(ByVal TheTax As TaxObjects.alteviaTax)
        ' Walks prompts 3 to 5 (dependents, joint-custody dependents, exemptions), multiplying
        ' each entered count by its per-unit amount and subtracting the product. For example, M1
        ' with 2 dependents and 1 exemption removes 2 × 2,500 + 1 × 500 = 5,500.
        Dim StateAllowance As Double
        Dim allowance As Double = 0.0#
        With TheTax
            For I As Integer = 3 To 5 'Get statutory allowance (on exemptions)
                StateAllowance = CType(.PromptValues(I), Double)
                ' A zero count skips the prompt, so special allowances are added only when the
                ' exemption count is nonzero.
                If StateAllowance = 0 Then Continue For
                Select Case I
                    Case 3
                        ' Reads the chosen status code from the status prompt's pick list to pick
                        ' the per-dependent amount.
                        Dim MarStatus As String = CType(.TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList(.SelectedStatus), TaxObjects.alteviaCodeDescPair).Code
                        If MarStatus = "M3" Or MarStatus = "M4" Then
                            allowance = 1250.0#
                        Else
                            allowance = mDepAllow
                        End If
                    Case 4
                        allowance = 1250.0#
                    Case Else
                        allowance = mStdAllow
                        ' When prompt 2 is checked the exemption count is raised; with annualized
                        ' wages of 30,000, GetAdditionalExemptions returns 2, so 1 exemption
                        ' becomes 3 and 1,500 is removed.
                        If .PromptValues(2) Then
                            StateAllowance += GetAdditionalExemptions(TheTax) 'Add (or subtract) special allowances
                        End If
                End Select

                .TaxableEarnings -= allowance * StateAllowance

            Next 'I
        End With
    End Sub


    ''' <summary>
    ''' Implements the states special allowance
    ''' </summary>
    ''' <param name="TheTax"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub PreTaxAllowancesDesc(ByVal TheTax As TaxObjects.alteviaTax)
        ' Uses the same arithmetic as PreTaxAllowances, subtracting from TaxableEarnings while
        ' adding CalcDesc lines; UIPrompts(I) supplies the label, so prompt and value indexes must
        ' stay aligned.
        Dim StateAllowance As Double
        Dim allowance As Double = 0.0#
        Dim Msg As String = ""
        With TheTax
            For I As Integer = 3 To 5 'Get statutory allowance (on exemptions)
                StateAllowance = CType(.PromptValues(I), Double)
                If StateAllowance = 0 Then Continue For
                Dim P As TaxObjects.alteviaPrompt = .TaxDescription.UIPrompts(I)
                Dim S As String
                Select Case I
                    Case 3
                        S = CType(.TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList(.SelectedStatus), TaxObjects.alteviaCodeDescPair).Code
                        If S = "M3" Or S = "M4" Then
                            allowance = 1250.0#
                            ' Logged only for M3 or M4, e.g. "dependent allowance reduced from
                            ' 2500 to 1250".
                            Msg = "'Splitting' status selected; dependent allowance reduced from {0} to {1}"
                            Msg = String.Format(Msg, mDepAllow.ToString, allowance.ToString)
                            .CalcDesc.Add(Msg)
                        Else
                            allowance = mDepAllow
                        End If
                    Case 4
                        allowance = 1250.0#
                    Case Else
                        allowance = mStdAllow
                        If .PromptValues(2) Then
                            Dim AddValue As Double = GetAdditionalExemptions(TheTax) 'Add (or subtract) special allowances
                            ' Logs the count before the addition, e.g. "Adding 'special
                            ' allowances' of 2 to 1 = 3 Exemptions".
                            Msg = String.Format("Adding 'special allowances' of {0} to {1} = {2} Exemptions", AddValue, StateAllowance, AddValue + StateAllowance)
                            .CalcDesc.Add(Msg)
                            StateAllowance += AddValue
                        End If
                End Select

                Dim PriorEarnings As Double = .TaxableEarnings
                .TaxableEarnings -= allowance * StateAllowance
                ' Produces lines such as "$30,000.00 reduced by 2(Dependents=2,500) is
                ' $25,000.00".
                Msg = "{0:C} reduced by {1:N0}({2}={3:N0}) is {4:C}"
                Msg = String.Format(Msg, PriorEarnings, StateAllowance, P.Desc, allowance, .TaxableEarnings)
                .CalcDesc.Add(Msg)
            Next 'I
        End With
    End Sub

#End Region 'Calc Methods

    ''' <summary>
    ''' Maps annualized total earnings to a special allowance count from 0 to 5, where the first
    ''' SpecAllows floor the wages exceed wins, so 40,000 gives 0, 30,000 gives 2 and 21,000 gives
    ''' 4. The wages come from the earnings wrapper rather than from TheTax.TaxableEarnings, so
    ''' reductions already applied don't change the tier.
    ''' </summary>
    Private Function GetAdditionalExemptions(ByVal TheTax As TaxObjects.alteviaTax) As Double
        Dim Wages As Double = mEarningsWrapper.GetTotalEarnings(pbInterfaces2.pbTaxObjId.PR1501)
        Wages = Annualize(Wages)

        For I As Integer = 0 To SpecAllows.Length - 1
            If Wages > SpecAllows(I) Then Return I 'Return number of allowances earned
        Next
        ' Reached when annualized wages are 20,000 or less, which returns the largest count, 5.
        Return SpecAllows.Length 'Assume negative exemptions (shouldn't get this far, but, leaving just in case)
    End Function

    ''' <summary>
    ''' This instance array must stay in descending order for the early return in
    ''' GetAdditionalExemptions to choose the right tier.
    ''' </summary>
    Private SpecAllows() As Double = {36500.0#, 32500.0#, 28500.0#, 24500.0#, 20000.0#}

End Class
