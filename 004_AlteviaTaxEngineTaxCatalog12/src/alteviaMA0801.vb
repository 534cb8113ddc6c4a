' Defines the Massachusetts state withholding tax object. A shared constructor builds, once per
' type, a flat-rate W/H definition with one 5.3% table that recognizes Section 125 and 401(k)
' pre-tax plans. It also builds the employee description with status, exemptions, blind,
' FICA-proration, flat-percent and added-withholding prompts. Each instance assigns those shared
' values to its base-class fields, marks the low-income exemption and builds its taxes. The
' overrides adjust the calculation: OtherPreTaxCredit lowers annual taxable earnings by a
' per-period credit taken from the federal object's FICA taxes, StandardExemption subtracts a
' status-dependent standard deduction, and CheckLowIncomeExemption can zero the tax when
' annualized earnings stay at or under 8,000. Each Desc variant repeats its step while writing its
' figures to CalcDesc.
#Region " Option Statements "

Option Compare Text
Option Explicit On
Option Strict On

#End Region

#Region " Imports "

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

#End Region

Public NotInheritable Class alteviaMA0801
    Inherits alteviaTaxObject

#Region " Variable Declarations "

    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String

    Private Shared mEffectiveDate As Date                    '  Will likely have to change for each year.
    Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions        '  These will hold the employee and employer 
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions      '  tax descriptions (alteviaTaxDescription)
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    Private Shared mFedTaxAmtsNeeded As Boolean

    ''' <summary>
    ''' The allowance per exemption
    ''' </summary>
    Private Const mStdAllow As Double = 1000
    ''' <summary>
    ''' Blind allowance. In this file it is referenced only as the Blind prompt's AssocValue.
    ''' </summary>
    Private Const mBlindAllow As Double = 2200

    ''' <summary>
    ''' Standard deduction given when at least one exemption is claimed. Head-of-Household adds
    ''' MAHeadDed on top: 3,400 + 2,400 = 5,800.
    ''' </summary>
    Private Const MAStdDed As Double = 3400
    Private Const MAHeadDed As Double = 2400

    ''' <summary>
    ''' Annualized earnings at or below this amount mark the pay as under the low-income exemption
    ''' in CheckLowIncomeExemption.
    ''' </summary>
    Private Const mLowIncomeExemption As Double = 8000.0#

    ''' <summary>
    ''' Year-to-date wage ceiling for the non-prorated FICA credit. Only wages still below it earn
    ''' credit, at the combined federal SS and Medicare rate.
    ''' </summary>
    Private Const MAMaxWg As Double = 26143.79#

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Runs Init once per type; every instance then shares the descriptions it builds.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub

#End Region

#Region " Inits "

    ''' <summary>
    ''' Initializes shared variables
    ''' </summary>
    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.MAState
        mTaxObjName = "Massachusetts"
        mEffectiveDate = DateChange.ChangeDate("1-1-2008")
        mImplementationDate = DateChange.ChangeDate("1-1-2008")
        mFedTaxAmtsNeeded = True

        mDeftSupRate = 0
        mBonusRate = 0
        mBonusRateTip = ""

        InitWH()
        InitOtherTaxes()
    End Sub

    Private Shared Sub InitWH()
        Dim aTaxDef As New alteviaTaxDefinition
        Dim aTaxDesc As New alteviaTaxDescription
        Dim aPickList As alteviaPickList
        Dim aTaxTable As alteviaTaxTable
        Dim aPrompt As alteviaPrompt
        Dim msStatusPrompt As alteviaPrompt

        '  The WitholdingTax for Massachusetts
        With aTaxDef
            ' Flat percentage: the single table, whose only bracket starts at zero, applies 5.3%
            ' to taxable earnings.
            .TaxRateType = pbTaxRateType.FlatPct
            .Name = "W/H"
            .ReqWholeDollarRound = False
            .DeftRate = mDeftSupRate

            .PreTaxRec = New alteviaPreTaxRecognizer(True)
            ' Section 125 and 401(k) deductions are recognized as pre-tax for this tax.
            .PreTaxRec.RecognizePlan(pbPreTaxType.Section125) = True
            .PreTaxRec.RecognizePlan(pbPreTaxType.Section401K) = True


            '  Add the Tax Tables
            aTaxTable = .TaxTables.Add("N")
            aTaxTable.Add(0.0#, 0.0#, 0.053)

        End With


        '  Define the Employee Description (alteviaTaxDescription) WithholdingTax object 
        With aTaxDesc
            'Add the Exclude type (if applicable)
            .ExcludeCode = pbExclude.StateWH        '  This represents the Exclude code to be used. Look at pbExclude definition.

            .ShortName = "W/H"                      '  This should match the above named TaxDefinition.
            mEmpTaxDecs.Add(aTaxDesc)

            '  Insert the rest of the TaxDescription prperties
            .LongName = "Withholding Tax"
            .TaxDefinitions = New alteviaTaxDefinitions
            .TaxType = pbTaxType.Withholding
            .TaxDefinitions.Add(aTaxDef)

            '  Display the Status pick list
            aPickList = New alteviaPickList
            ' Each taxed status points to table 'N', the only table defined above; L and X carry
            ' no table.
            aPickList.Add("S", "Single", 0, "N")
            aPickList.Add("M", "Married", 0, "N")
            aPickList.Add("H", "Head-of-Household", 0, "N")
            aPickList.Add("L", "L-Flat %")
            aPickList.Add("X", "Exempt")


            msStatusPrompt = New alteviaPrompt
            msStatusPrompt.PickList = aPickList
            msStatusPrompt.Desc = "Status"
            msStatusPrompt.Type = pbPromptType.DropDown
            msStatusPrompt.ValueType = pbPromptValueType.String
            msStatusPrompt.DeftValue = "M"
            ' The order of UIPrompts matters: Status, Exemptions, Blind, Prorate FICA, Flat %,
            ' Added W/H. That makes PromptValues(1) the exemption count and PromptValues(3) the
            ' FICA checkbox read in the overrides below.
            .UIPrompts.Add(msStatusPrompt)

            '  The # of Exemptions prompt
            '  This prompt will determine whether the employer marked that the employee claimed
            '  exemptions.
            aPrompt = New alteviaPrompt
            aPrompt.Desc = "Exemptions"
            aPrompt.Type = pbPromptType.TextBox
            aPrompt.SubType = pbPromptSubType.Exemptions
            aPrompt.ValueType = pbPromptValueType.Int32
            aPrompt.AssocValue = mStdAllow
            aPrompt.PromptWhen = pbPromptWhen.All
            aPrompt.DependentsOnPrompt = msStatusPrompt
            aPrompt.DependentsOnValuesArray = New ArrayList(2)
            aPrompt.DependentsOnValuesArray.Add("X")
            aPrompt.DependentsOnValuesArray.Add("L")
            .UIPrompts.Add(aPrompt)

            '  The Blind prompt
            aPrompt = New alteviaPrompt
            aPrompt.Desc = "Blind"
            aPrompt.Type = pbPromptType.TextBox
            aPrompt.SubType = pbPromptSubType.Exemptions
            aPrompt.ValueType = pbPromptValueType.Int32
            aPrompt.AssocValue = mBlindAllow
            aPrompt.PromptWhen = pbPromptWhen.All
            aPrompt.DependentsOnPrompt = msStatusPrompt
            aPrompt.DependentsOnValuesArray = New ArrayList(2)
            aPrompt.DependentsOnValuesArray.Add("X")
            aPrompt.DependentsOnValuesArray.Add("L")
            .UIPrompts.Add(aPrompt)

            'Do we need to prorate FICA
            aPrompt = New alteviaPrompt
            ' When checked, OtherPreTaxCredit takes the current FICA taxes, capped at an annual
            ' 2,000. When unchecked, it uses the wages remaining under MAMaxWg.
            aPrompt.Desc = "Prorate FICA ?"
            aPrompt.Type = pbPromptType.CheckBox
            aPrompt.ValueType = pbPromptValueType.Boolean
            aPrompt.DeftValue = False
            aPrompt.PromptWhen = pbPromptWhen.All
            aPrompt.DependentsOnPrompt = msStatusPrompt
            aPrompt.DependentsOnValuesArray = New ArrayList(2)
            aPrompt.DependentsOnValuesArray.Add("X")
            aPrompt.DependentsOnValuesArray.Add("L")
            .UIPrompts.Add(aPrompt)


            '  The Flat Percent Sup. Wh prompt
            aPrompt = New alteviaPrompt
            aPrompt.Desc = "Flat %"
            aPrompt.Type = pbPromptType.PercentTextBox
            aPrompt.ValueType = pbPromptValueType.Percent
            aPrompt.DeftValue = mDeftSupRate
            aPrompt.PromptWhen = pbPromptWhen.Enabled        '  This prompt will be enabled whem the employer uses the L status.
            aPrompt.DependentsOnPrompt = msStatusPrompt
            aPrompt.DependentsOnValuesArray = New ArrayList(1)
            aPrompt.DependentsOnValuesArray.Add("L")
            .UIPrompts.Add(aPrompt)


            '  The AddedWH prompt
            aPrompt = New alteviaPrompt
            aPrompt.Desc = "Added W/H"
            aPrompt.Type = pbPromptType.MoneyTextBox
            aPrompt.ValueType = pbPromptValueType.Money
            aPrompt.DeftValue = 0
            .UIPrompts.Add(aPrompt)

        End With

    End Sub

    Private Shared Sub InitOtherTaxes()

    End Sub

#End Region

    ''' <summary>
    ''' Assigns the shared settings to the base fields first; InitEmpTaxes and InitEmperTaxes must
    ''' come last.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo
        mDemoStatus = "S"

        '  Set the class proprties
        MyBase.mImplementationDate = alteviaMA0801.mImplementationDate
        MyBase.mTaxObjId = alteviaMA0801.mTaxObjId
        MyBase.mTaxObjName = alteviaMA0801.mTaxObjName
        MyBase.mEffectiveDate = alteviaMA0801.mEffectiveDate
        MyBase.mEmpTaxDecs = alteviaMA0801.mEmpTaxDecs
        MyBase.mEmperTaxDecs = alteviaMA0801.mEmperTaxDecs
        MyBase.mDeftSupRate = alteviaMA0801.mDeftSupRate
        MyBase.mBonusRate = alteviaMA0801.mBonusRate
        MyBase.mBonusRateTip = alteviaMA0801.mBonusRateTip
        ' Marks Massachusetts as having a low-income exemption, which the CheckLowIncomeExemption
        ' override below evaluates.
        mHasLowIncomeExemption = True
        MyBase.mFedTaxAmtsNeeded = alteviaMA0801.mFedTaxAmtsNeeded

        '  Should always call these after the shared vars are set
        InitEmpTaxes()
        InitEmperTaxes()
    End Sub

#Region " Overridable sub and functions "

    ''' <summary>
    ''' Computes a per-period FICA credit and subtracts it from TheTax's annual taxable earnings by
    ''' de-annualizing, subtracting and re-annualizing. With proration on, the credit is the current
    ''' FICA taxes unless their annualized amount exceeds 2,000, in which case it is 2,000
    ''' de-annualized. Otherwise, while year-to-date earnings are under MAMaxWg, the credit is the
    ''' remaining wages times the SS plus Medicare rate, capped at the current FICA taxes; at or
    ''' above the ceiling it stays 0.
    ''' </summary>
    Protected Overrides Sub OtherPreTaxCredit(ByVal TheTax As alteviaTax)

        Dim mdblPreTaxCredit As Double = 0
        Dim mblnProrate62 As Boolean = CBool(TheTax.PromptValues(3)), mdblFica As Double
        Dim miIndexToFica As Integer, mdblTotalFicas As Double

        '  TheTax is the Withholding tax for this State
        With TheTax

            mdblPreTaxCredit = 0
            mblnProrate62 = CBool(.PromptValues(3))

            With mFedTaxObj.EmployeeTaxes
                '  Establish the index to the employee SS/Ft/Medicare taxes
                If .Item(1).TaxDescription.TaxType = pbTaxType.FedWithholding Then
                    ' Federal withholding in the first slot shifts the two FICA taxes to slots 2
                    ' and 3; otherwise they sit in slots 1 and 2.
                    miIndexToFica = 2
                Else
                    ' US FICA', FEDFT, SWH
                    miIndexToFica = 1
                End If
                ' Use the fica from the US(1) and FEDFT(2)
                mdblTotalFicas = System.Math.Abs(.Item(miIndexToFica).Tax + .Item(miIndexToFica + 1).Tax)
                ' Proration: annualized FICA above 2,000 is replaced by 2,000 spread back over the
                ' pay period. Abs above keeps the summed taxes positive whatever sign they are
                ' stored with.
                If mblnProrate62 Then
                    mdblPreTaxCredit = Annualize(mdblTotalFicas)
                    If mdblPreTaxCredit > 2000 Then
                        mdblPreTaxCredit = DeAnnualize(2000)
                    Else
                        mdblPreTaxCredit = mdblTotalFicas
                    End If
                ElseIf .Item(miIndexToFica).YearToDateEarnings < MAMaxWg Then
                    With CType(mFedTaxObj, IFedTaxObj)
                        '  Don't forget to add in the Med rate.
                        mdblFica = .FedSSRate + .FedMCRate
                    End With
                    ' Example: year-to-date earnings of 20,000 leave 6,143.79 of wages. At a
                    ' combined rate of 0.05 the credit is 307.19, which is then limited to this
                    ' period's FICA taxes.
                    mdblPreTaxCredit = System.Math.Round((MAMaxWg - .Item(miIndexToFica).YearToDateEarnings) * mdblFica, 2, MidpointRounding.AwayFromZero)
                    mdblPreTaxCredit = System.Math.Min(mdblTotalFicas, mdblPreTaxCredit)
                End If
            End With


            'Convert to the pay period
            .TaxableEarnings = DeAnnualize(.TaxableEarnings)
            'Perform the subtraction
            .TaxableEarnings -= mdblPreTaxCredit
            'Convert back to annual
            .TaxableEarnings = Annualize(.TaxableEarnings)

        End With

    End Sub
    ''' <summary>
    ''' Mirrors OtherPreTaxCredit and writes each figure to CalcDesc. In the year-to-date branch,
    ''' when the rate-based credit reaches the current FICA taxes, it also limits the credit to
    ''' 2,000. The taxable-earnings adjustment runs only for a positive credit.
    ''' </summary>
    Protected Overrides Sub OtherPreTaxCreditDesc(ByVal TheTax As alteviaTax)

        Dim mdblPreTaxCredit As Double = 0, msCalcDesc As String, mdblSavedTaxable As Double = 0
        Dim mblnProrate62 As Boolean = CBool(TheTax.PromptValues(3)), mdblFica As Double
        Dim miIndexToFica As Integer, mdblTotalFicas As Double


        '  TheTax is the Withholding tax for this State
        With mFedTaxObj.EmployeeTaxes
            '  Establish the index to the employee SS/Ft/Medicare taxes
            If .Item(1).TaxDescription.TaxType = pbTaxType.FedWithholding Then
                miIndexToFica = 2
            Else
                miIndexToFica = 1
            End If

            'Add the 2 fica contributions and make positive
            mdblTotalFicas = System.Math.Abs(.Item(miIndexToFica).Tax + .Item(miIndexToFica + 1).Tax)

            If mblnProrate62 Then
                mdblPreTaxCredit = Annualize(mdblTotalFicas)
                If mdblPreTaxCredit > 2000 Then
                    mdblPreTaxCredit = DeAnnualize(2000)

                    msCalcDesc = $"Prorating FICA annual credit of $2,000; Credit is {mdblPreTaxCredit:C}"
                    TheTax.CalcDesc.Add(msCalcDesc)
                Else
                    mdblPreTaxCredit = mdblTotalFicas

                    msCalcDesc = $"FICA credit is current FICA taxes of {mdblPreTaxCredit:C}"
                    TheTax.CalcDesc.Add(msCalcDesc)
                End If


            ElseIf .Item(miIndexToFica).YearToDateEarnings < MAMaxWg Then
                With CType(mFedTaxObj, IFedTaxObj)
                    '  Don't forget to add in the Med rate.
                    mdblFica = .FedSSRate + .FedMCRate
                End With
                'Calculates based on the remaining taxable earnings for the year
                mdblPreTaxCredit = System.Math.Round((MAMaxWg - .Item(miIndexToFica).YearToDateEarnings) * mdblFica, 2, MidpointRounding.AwayFromZero)
                mdblPreTaxCredit = System.Math.Min(mdblTotalFicas, mdblPreTaxCredit)
                'Need to test earnings to appropriate amount
                If mdblPreTaxCredit < mdblTotalFicas Then
                    ' The rate is multiplied by 100 so the trace prints it as a percent.
                    msCalcDesc = $"FICA credit based on remaining available wages of {MAMaxWg - .Item(miIndexToFica).YearToDateEarnings:C} at {mdblFica * 100:F}% is {mdblPreTaxCredit:C}"
                Else
                    mdblPreTaxCredit = mdblTotalFicas
                    'Did they reach the 2,000.00
                    If mdblPreTaxCredit > 2000 Then
                        mdblPreTaxCredit = 2000
                        msCalcDesc = $"FICA credit is maximum of {mdblPreTaxCredit:C}"
                    Else
                        msCalcDesc = $"FICA credit is current FICA taxes of {mdblPreTaxCredit:C}"
                    End If
                End If
                TheTax.CalcDesc.Add(msCalcDesc)
            Else
                ' At or above MAMaxWg year-to-date, no credit is given. The message quotes
                ' TheTax's own year-to-date earnings.
                mdblPreTaxCredit = 0
                msCalcDesc = $"Y-T-D wages of {TheTax.YearToDateEarnings:C} exceed {MAMaxWg:C}, FICA credit is $0.00"
                TheTax.CalcDesc.Add(msCalcDesc)
            End If
        End With

        ' A zero credit leaves taxable earnings and the trace untouched.
        If mdblPreTaxCredit > 0 Then

            '  TheTax is the Withholding tax for this State
            With TheTax
                ' The conversion and its trace line are skipped when the annualization factor is
                ' 1, since the amounts would not change.
                If mPayPeriodMgr.AnnualizationFactor <> 1 Then
                    mdblSavedTaxable = .TaxableEarnings
                    'Convert to the pay period
                    .TaxableEarnings = DeAnnualize(.TaxableEarnings)
                    msCalcDesc = $"{mdblSavedTaxable:C} de-annualized is {.TaxableEarnings:C}"
                    .CalcDesc.Add(msCalcDesc)
                End If
                mdblSavedTaxable = .TaxableEarnings
                'Perform the subtraction
                .TaxableEarnings -= mdblPreTaxCredit
                msCalcDesc = $"{mdblSavedTaxable:C} reduced by FICA credit of {mdblPreTaxCredit:C} is {.TaxableEarnings:C}"
                .CalcDesc.Add(msCalcDesc)
                If mPayPeriodMgr.AnnualizationFactor <> 1 Then
                    mdblSavedTaxable = .TaxableEarnings
                    'Convert back to annual
                    .TaxableEarnings = Annualize(.TaxableEarnings)
                    msCalcDesc = $"{mdblSavedTaxable:C} re-annualized is {.TaxableEarnings:C}"
                    .CalcDesc.Add(msCalcDesc)
                End If

            End With
        End If
    End Sub

    ''' <summary>
    ''' Subtracts the annual standard deduction from taxable earnings: 3,400 when one or more
    ''' exemptions are claimed, plus 2,400 for H. Example: H with 0 exemptions deducts 0 + 2,400 =
    ''' 2,400; S with 0 deducts nothing; H with 2 deducts 5,800.
    ''' </summary>
    Protected Overrides Sub StandardExemption(ByVal TheTax As alteviaTax)
        '  Calculate the Standard deduction exemption
        '  All taxes after this will normally need to remove the standard deduction

        Dim mblnChildTaxCredit As Boolean
        Dim mdblNumExemptions As Double, mdblTotalExemptions As Double
        Dim msStatusCodeDesc As alteviaCodeDescPair
        Dim mdblStdDed As Double

        With TheTax
            msStatusCodeDesc = CType(.TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList(.SelectedStatus), alteviaCodeDescPair)

            mdblStdDed = MAStdDed
            mdblNumExemptions = CDbl(.PromptValues(1))

            ' Zero exemptions drop only the base deduction; the H addition below still applies.
            If mdblNumExemptions = 0 Then mdblStdDed = 0
            Select Case msStatusCodeDesc.Code
                Case "H"
                    mdblStdDed += MAHeadDed

            End Select

            .TaxableEarnings -= mdblStdDed

        End With

    End Sub
    ''' <summary>
    ''' Gives the same amounts as StandardExemption, reached through separate branches for positive
    ''' and zero exemption counts so each gets its own trace text. The subtraction is logged only
    ''' when the deduction is above 0.
    ''' </summary>
    Protected Overrides Sub StandardExemptionDesc(ByVal TheTax As alteviaTax)
        '  Calculate the Standard deduction exemption
        '  All taxes after this will normally need to remove the standard deduction

        Dim msCalcDesc As String = ""
        Dim mdblSavedTaxable As Double, mdblNumExemptions As Double
        Dim msStatusCodeDesc As alteviaCodeDescPair
        Dim mdblStdDed As Double

        With TheTax
            msStatusCodeDesc = CType(.TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList(.SelectedStatus), alteviaCodeDescPair)

            mdblStdDed = MAStdDed
            mdblNumExemptions = CDbl(.PromptValues(1))

            If mdblNumExemptions > 0 Then
                Select Case msStatusCodeDesc.Code
                    Case "H"
                        mdblStdDed += MAHeadDed
                        msCalcDesc = $"Standard Exemption for HofH and claiming 1 or more exemptions is {mdblStdDed:C}"

                    Case Else
                        msCalcDesc = $"Standard Exemption when claiming 1 or more exemptions is {mdblStdDed:C}"

                End Select
                .CalcDesc.Add(msCalcDesc)
            Else
                Select Case msStatusCodeDesc.Code
                    Case "H"
                        mdblStdDed = MAHeadDed
                        msCalcDesc = $"Standard Exemption for HofH and claiming 0 exemptions is {mdblStdDed:C}"

                    Case Else
                        mdblStdDed = 0
                        msCalcDesc = $"Standard Exemption when claiming 0 exemptions is {mdblStdDed:C}"

                End Select
                .CalcDesc.Add(msCalcDesc)
            End If

            If mdblStdDed > 0 Then
                mdblSavedTaxable = .TaxableEarnings
                .TaxableEarnings -= mdblStdDed
                msCalcDesc = $"{mdblSavedTaxable:C} reduced by Standard Exemption of {mdblStdDed:C} is {.TaxableEarnings:C}"
                .CalcDesc.Add(msCalcDesc)
            End If

        End With

    End Sub

    ''' <summary>
    ''' Runs the test only when tax is owed. Total earnings less state-withholding exclusions, both
    ''' taken as absolute values, are annualized. At 8,000 or less, mAmtBelowExemption is set; if
    ''' ApplyLowIncomeExemption is on, the tax becomes 0, otherwise the message only warns. Example:
    ''' 150 per period with a factor of 52 annualizes to 7,800, under the limit.
    ''' </summary>
    Protected Overrides Sub CheckLowIncomeExemption(ByVal TheTax As alteviaTax)
        '  If user calculates an amount that is within the allowed low income exemption,
        '  don't collect the tax
        'MA has a low income exemption- if not used will get annual return
        'and missing 1099. If used, do not collect tax and no need of W2 and no local return
        With TheTax

            ' A zero tax clears the flag and the message, so values left from an earlier tax are
            ' reset.
            If .Tax = 0 Then
                mAmtBelowExemption = False
                mAmtBelowExemptionMsg = ""
                Exit Sub
            End If

            Dim mdblTotalEarnings As Double = 0
            mdblTotalEarnings = System.Math.Abs(mEarningsWrapper.GetTotalEarnings(mTaxObjId))
            mdblTotalEarnings -= System.Math.Abs(mEarningsWrapper.GetExcludedAmt(mTaxObjId, pbExclude.StateWH))
            mdblTotalEarnings = Annualize(mdblTotalEarnings)

            ' Only amounts strictly above the limit clear the flag; exactly 8,000 counts as below.
            If mdblTotalEarnings > mLowIncomeExemption Then
                mAmtBelowExemption = False
                mAmtBelowExemptionMsg = ""
            Else
                mAmtBelowExemption = True
                If ApplyLowIncomeExemption Then
                    .Tax = 0
                    mAmtBelowExemptionMsg = $"Earnings below MA low income exclusion of {mLowIncomeExemption:C}; tax is $0.00"
                Else
                    mAmtBelowExemptionMsg = $"Earnings below MA low income exclusionof {mLowIncomeExemption:C}; tax may be $0.00"
                End If

            End If
        End With

    End Sub

    ''' <summary>
    ''' Reuses CheckLowIncomeExemption so the decision and any zeroed tax match. It then adds the
    ''' message to the trace only when earnings fell under the limit.
    ''' </summary>
    Protected Overrides Sub CheckLowIncomeExemptionDesc(ByVal TheTax As alteviaTax)

        CheckLowIncomeExemption(TheTax)

        If mAmtBelowExemption Then
            TheTax.CalcDesc.Add(mAmtBelowExemptionMsg)
        End If

    End Sub


#End Region



End Class
