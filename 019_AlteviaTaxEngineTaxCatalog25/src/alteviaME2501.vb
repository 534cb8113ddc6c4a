' Defines one state's tax object: a shared constructor builds, once, a graduated withholding
' definition with Single and Married tables, its status, exemption, flat-rate and
' added-withholding prompts, plus a flat paid family medical leave tax. Each instance copies those
' shared values into its base-class fields, then runs InitEmpTaxes and InitEmperTaxes. At
' calculation time the exemption overrides annualize taxable earnings, choose a standard deduction
' by filing status that phases out linearly above a threshold, and subtract it. The description
' variant also logs each step. Text comparison makes status-code matching case-insensitive.
Option Compare Text

Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2

Public NotInheritable Class alteviaME2501
    Inherits alteviaTaxObject

#Region "Local Variables"
    ''' <summary>
    ''' Shared fields are filled once by Init and then read by every instance instead of being
    ''' rebuilt.
    ''' </summary>
    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As alteviaTaxDescriptions = New alteviaTaxDescriptions
    ''' <summary>
    ''' Nothing in this class adds to the employer collection, so instances receive it empty.
    ''' </summary>
    Private Shared mEmperTaxDecs As alteviaTaxDescriptions = New alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
#End Region
#Region "Constants"
    ''' <summary>
    ''' Used only as the associated value of the Exemptions prompt, not in the phase-out arithmetic.
    ''' </summary>
    Private Const mStdAllow As Double = 5150
    ''' <summary>
    ''' Each phase-out ends at start plus length: 100000 + 75000 = 175000 for Single, and 200050 +
    ''' 150000 = 350050 for Married. Those sums are written as literals in both exemption methods,
    ''' so changing a constant here means changing them too.
    ''' </summary>
    Private Const mSinglePhaseoutStart As Double = 100000
    Private Const mSinglePhaseoutLength As Double = 75000
    Private Const mMarriedPhaseoutStart As Double = 200050
    Private Const mMarriedPhaseoutLength As Double = 150000
    Private Const mSingleStdDeduction As Double = 12150
    Private Const mMarriedStdDeduction As Double = 27150
    Private Const mPFMLRate As Double = 0.005

#End Region
#Region "Shared Initializer"
    ''' <summary>
    ''' The shared constructor runs before the type is first used, so every instance finds the
    ''' shared definitions already built.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub
    Private Shared Sub Init()


        'Overall tax object info
        mTaxObjId = pbTaxObjId.Maine
        mTaxObjName = "Maine"
        mEffectiveDate = DateChange.ChangeDate("1-1-2025")
        mImplementationDate = DateChange.ChangeDate("1-1-2025")
        ' Must be set before InitWH, which copies it into the definition's default rate and the
        ' Flat % prompt's default.
        mDeftSupRate = 0.05
        'state bonus pay %
        mBonusRate = 0.05

        mBonusRateTip = ""

        ' Withholding is built before the other taxes, so it is the first entry in the employee
        ' descriptions.
        InitWH()

        InitOtherTaxes()


    End Sub
    Private Shared Sub InitWH()

        'Withholdings
        Dim MeTax As alteviaTaxDefinition = New alteviaTaxDefinition
        MeTax.TaxRateType = pbInterfaces2.pbTaxRateType.Graduated

        MeTax.Name = "W/H"

        MeTax.ReqWholeDollarRound = True
        MeTax.DeftRate = mDeftSupRate

        MeTax.PreTaxRec = New alteviaPreTaxRecognizer
        MeTax.PreTaxRec.RecognizePlan(pbPreTaxType.Pretax125) = True
        MeTax.PreTaxRec.RecognizePlan(pbPreTaxType.Pretax401K) = True

        Dim MeTable As alteviaTaxTable
        Dim MeBracket As alteviaTaxBracket

        ' The middle figure of each row equals the tax on all lower bands: 26800 × 0.058 ≈ 1554,
        ' and 1554 + (63450 − 26800) × 0.0675 ≈ 4028.
        MeTable = MeTax.TaxTables.Add("S")
        MeBracket = MeTable.Add(63450, 4028.0, 0.0715)
        MeBracket = MeTable.Add(26800, 1554.0, 0.0675)
        MeTable.Add(0, 0.0, 0.058)
        MeTable = MeTax.TaxTables.Add("M")
        ' Same structure for Married: 53600 × 0.058 ≈ 3109, and 3109 + 73300 × 0.0675 ≈ 8057.
        MeBracket = MeTable.Add(126900, 8057.0, 0.0715)
        MeBracket = MeTable.Add(53600, 3109.0, 0.0675)
        MeBracket = MeTable.Add(0, 0.0, 0.058)

        Dim MeTd = New alteviaTaxDescription

        MeTd.ExcludeCode = pbExclude.WithholdingTaxes
        MeTd.ShortName = "W/H"
        mEmpTaxDecs.Add(MeTd)
        MeTd.LongName = "Withholding Tax"
        MeTd.TaxDefinitions = New alteviaTaxDefinitions()


        MeTd.TaxType = pbInterfaces2.pbTaxType.Withholding
        MeTd.TaxDefinitions.Add(MeTax)

        'Status
        Dim oPL As alteviaPickList = New alteviaPickList
        ' These codes are what StandardExemption switches on; L and X match no case there, so they
        ' get no standard deduction.
        oPL.Add("S", "Single")
        oPL.Add("M", "Married")
        oPL.Add("L", "L-Flat %")
        oPL.Add("X", "Exempt")

        Dim mStatus As alteviaPrompt = New alteviaPrompt
        mStatus.PickList = oPL

        mStatus.Desc = "Status"
        mStatus.Type = pbPromptType.PickList
        mStatus.ValueType = pbPromptValueType.String
        mStatus.DeftValue = "M"
        MeTd.UIPrompts.Add(mStatus)

        Dim pr As alteviaPrompt = New alteviaPrompt

        'Exemptions
        pr = New alteviaPrompt()
        pr.Desc = "Exemptions"
        pr.Type = pbPromptType.pbAllowance
        pr.SubType = pbPromptSubType.NoDollarSign_Or_Percent_Sign
        pr.ValueType = pbPromptValueType.Decimal_Place
        pr.DeftValue = 0
        pr.AssocValue = mStdAllow
        ' Hidden while the status is X or L, since exempt and flat-rate employees have no
        ' exemptions.
        pr.PromptWhen = pbPromptWhen.pbHideWhenValue
        pr.DependentsOnPrompt = mStatus
        pr.DependentsOnValuesArray = New ArrayList(2)
        pr.DependentsOnValuesArray.Add("X")
        pr.DependentsOnValuesArray.Add("L")
        MeTd.UIPrompts.Add(pr)

        pr = New alteviaPrompt()
        pr.Desc = "Flat %"
        pr.Type = pbPromptType.pbSuplemental
        pr.ValueType = pbPromptValueType.Rate
        pr.DeftValue = mDeftSupRate
        ' Shown only for status L, defaulting to the same rate as the definition's DeftRate.
        pr.PromptWhen = pbPromptWhen.pbHideWhenNotValue
        pr.DependentsOnPrompt = mStatus
        pr.DependentsOnValuesArray = New ArrayList(1)
        pr.DependentsOnValuesArray.Add("L")
        MeTd.UIPrompts.Add(pr)


        pr = New alteviaPrompt()
        pr.Desc = "Added W/H"
        pr.Type = pbPromptType.pbAddedWh
        pr.ValueType = pbPromptValueType.Whole_Dollar
        pr.DeftValue = 0
        MeTd.UIPrompts.Add(pr)

    End Sub

    Private Shared Sub InitOtherTaxes()

        Dim PFMLTax As alteviaTaxDefinition = New alteviaTaxDefinition
        Dim MeTd = New alteviaTaxDescription
        Dim pr As alteviaPrompt
        pr = New alteviaPrompt
        Dim MeTable As alteviaTaxTable

        PFMLTax.Name = "PFML"
        PFMLTax.PreTaxRec = New alteviaPreTaxRecognizer(False)
        PFMLTax.TaxRateType = pbInterfaces2.pbTaxRateType.Flat
        ' One row starting at zero, so the flat rate applies to all earnings the definition sees.
        MeTable = PFMLTax.TaxTables.Add("PFML")
        MeTable.Add(0, 0, mPFMLRate)
        MeTd = New alteviaTaxDescription
        MeTd.TaxDefinitions = New alteviaTaxDefinitions()
        MeTd.TaxDefinitions.Add(PFMLTax)

        MeTd.ExcludeCode = pbExclude.Paid_Family_Med_Leave
        MeTd.ShortName = "PFML"
        MeTd.LongName = "Paid Family Medical Leave"
        MeTd.TaxType = pbTaxType.PFML

        pr = New alteviaPrompt()
        pr.Desc = "PFML %"
        pr.Type = pbPromptType.pbRate
        pr.ValueType = pbPromptValueType.Rate
        pr.DeftValue = mPFMLRate
        MeTd.UIPrompts.Add(pr)
        mEmpTaxDecs.Add(MeTd)
    End Sub
#End Region

#Region "Instance Initializers"
    ''' <summary>
    ''' Each instance points its base fields at the shared objects, so every instance uses the same
    ''' description collections.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo


        'Overall tax object info
        MyBase.mImplementationDate = mImplementationDate
        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate

        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs
        MyBase.mDeftSupRate = mDeftSupRate
        'state bonus pay %
        MyBase.mBonusRate = mBonusRate
        MyBase.mBonusRateTip = mBonusRateTip

        mHasLowIncomeExemption = False

        mW4Link = "http://www.maine.gov/revenue/forms/with/2014/14_w4me.pdf"

        mW4Name = "W-4ME"

        mTaxGuideLink = "http://www.maine.gov/revenue/forms/with/2019/19_wh_tabinstructionscor%20(2).pdf"
        mTaxGuideName = "Tax Guide"

        InitEmpTaxes()
        InitEmperTaxes()

    End Sub

#End Region
#Region "Exemptions"
    '5% flat withholding rate only to be used if employee 
    '   claims "L" on the W-4ME form. (Old W-4(Maine))

    Protected Overrides Sub StandardExemption(ByVal TheTax As alteviaTax)

        ' Starts at zero, so statuses other than S and M, and earnings at or above the phase-out
        ' end, subtract nothing.
        Dim mExemptionAmount As Double = 0

        With TheTax
            Dim pc = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            Dim IsPartialPeriod As Boolean = False
            ' Annualized before comparing so the annual thresholds apply whatever the pay
            ' frequency.
            Dim teapy As Double = GetTaxableEarnings(TheTax, .SelectedDefinition, IsPartialPeriod)

            teapy = Annualize(teapy) 'make teapy an annual number

            Select Case pc.Code
                Case "S"

                    If teapy <= mSinglePhaseoutStart Then
                        mExemptionAmount = mSingleStdDeduction
                    ElseIf teapy < 175000 Then
                        ' Linear phase-out toward zero: earnings 130000 give (175000 − 130000) ×
                        ' 12150 / 75000 = 7290.
                        mExemptionAmount = (175000 - teapy) * mSingleStdDeduction / mSinglePhaseoutLength
                    End If
                Case "M"

                    If teapy <= mMarriedPhaseoutStart Then
                        mExemptionAmount = mMarriedStdDeduction
                    ElseIf teapy < 350050 Then
                        ' Earnings 275050 give (350050 − 275050) × 27150 / 150000 = 13575.
                        mExemptionAmount = (350050 - teapy) * mMarriedStdDeduction / mMarriedPhaseoutLength
                    End If
            End Select

            ' Rounded to cents before subtracting so the result matches the figure shown by
            ' StandardExemptionDesc.
            mExemptionAmount = Math.Round(mExemptionAmount, 2)

            .TaxableEarnings -= mExemptionAmount

        End With
    End Sub
    ''' <summary>
    ''' Repeats StandardExemption's arithmetic while also writing explanation lines to CalcDesc. Any
    ''' change to thresholds or formulas must be made in both methods to keep them in step.
    ''' </summary>
    Protected Overrides Sub StandardExemptionDesc(ByVal TheTax As alteviaTax)
        Dim Desc = ""

        Dim StandardDeduction As Double
        Dim H0teapy As Double
        ' Holds the phase-out end for the chosen status; it is used only for the at-or-above
        ' comparison and that message.
        Dim MaxPts As Double = 0
        With TheTax
            Dim pc = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            Dim IsPartialPeriod As Boolean = False
            Dim teapy As Double = GetTaxableEarnings(TheTax, .SelectedDefinition, IsPartialPeriod)

            teapy = Annualize(teapy) 'make teapy an annual number

            Select Case pc.Code
                Case "S"
                    MaxPts = 175000

                    If teapy <= mSinglePhaseoutStart Then
                        StandardDeduction = mSingleStdDeduction
                    ElseIf teapy >= MaxPts Then
                        ' Above the phase-out end, only the reduction to zero is recorded;
                        ' StandardDeduction stays zero, so the subtraction step below is skipped.
                        Desc = String.Format("Earnings greater then {0:N2} for Single, Standard Deduction reduced from {1:C} to $0.00", MaxPts, mSingleStdDeduction)
                        .CalcDesc.Add(Desc)
                    Else
                        StandardDeduction = (175000 - teapy) * mSingleStdDeduction / mSinglePhaseoutLength
                        StandardDeduction = Math.Round(StandardDeduction, 2)
                        Desc = String.Format("Earnings greater then {0:N2} for Single, Standard Deduction reduced from {1:C} to {2:C}", mSinglePhaseoutStart, mSingleStdDeduction, StandardDeduction)
                        .CalcDesc.Add(Desc)
                    End If
                Case "M"
                    MaxPts = 350050

                    If teapy <= mMarriedPhaseoutStart Then
                        StandardDeduction = mMarriedStdDeduction
                    ElseIf teapy >= MaxPts Then
                        Desc = String.Format("Earnings greater then {0:N2} for Married, Standard Deduction reduced from {1:C} to $0.00", MaxPts, mMarriedStdDeduction)
                        .CalcDesc.Add(Desc)
                    Else
                        StandardDeduction = (350050 - teapy) * mMarriedStdDeduction / mMarriedPhaseoutLength
                        StandardDeduction = Math.Round(StandardDeduction, 2)
                        Desc = String.Format("Earnings greater then {0:N2} for Married, Standard Deduction reduced from {1:C} to {2:C}", mMarriedPhaseoutStart, mMarriedStdDeduction, StandardDeduction)
                        .CalcDesc.Add(Desc)
                    End If

            End Select

            ' Subtracts and logs only a positive deduction, so L, X and fully phased-out earnings
            ' leave TaxableEarnings unchanged.
            If StandardDeduction > 0 Then
                H0teapy = .TaxableEarnings
                .TaxableEarnings -= StandardDeduction
                Desc = String.Format("Earnings of {0:C} less Standard deduction of {1:C} is {2:C}.", H0teapy, StandardDeduction, .TaxableEarnings)
                .CalcDesc.Add(Desc)
            End If
        End With

    End Sub


#End Region
End Class
