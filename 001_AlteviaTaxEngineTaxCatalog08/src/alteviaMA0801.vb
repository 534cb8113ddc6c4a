' Sets up, once per type, a flat-percent withholding for the tax object named Massachusetts, along
' with its FICA credit, standard exemption and low-income check. The shared constructor fills
' mEmpTaxDecs with a single-row table and a status prompt followed by five more prompts. Each
' instance copies the shared values to the base fields and turns on the low-income exemption.
' OtherPreTaxCredit lowers taxable earnings by a credit drawn from the federal object's FICA
' taxes, StandardExemption subtracts a status and count based amount, and CheckLowIncomeExemption
' can zero the tax when annualized earnings are at or below 8000. Each Desc variant follows its
' partner's path and appends messages to CalcDesc.
Option Compare Text
#Region " Option Statements "
Option Explicit On
Option Strict On
#End Region

#Region " Imports "
Imports System.Math

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects
#End Region

''' <summary>
''' Massachusetts
''' </summary>
''' <remarks>
''' Standard Exemption
'''     Any N Claiming 1 or more exemption 3400 
'''     Any N Claiming 0 max entry 2400 for HOH 
''' </remarks>
Public NotInheritable Class alteviaMA0801 : Inherits alteviaTaxObject
    '
    ' Static elements
    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    Private Shared mFedTaxAmtsNeeded As Boolean
    '
    Private Const mStdAllow = 1000.0#
    ''' <summary>
    ''' mStdAllow and mBlindAllow serve only as the associated values of the Exemptions and Blind
    ''' prompts; no arithmetic in this class uses them.
    ''' </summary>
    Private Const mBlindAllow = 2200.0#
    '
    Private Const MAStdDed = 3400.0#
    Private Const MAHeadDed = 2400.0#
    '
    Private Const mLowIncomeExemption = 8000.0#
    Private Const MAMaxWg = 26143.79#
    '
    Shared Sub New()
        Init()
    End Sub
    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.MA08
        mTaxObjName = "Massachusetts"
        mEffectiveDate = ChangeDate("1-1-2008")
        mImplementationDate = ChangeDate("1-1-2008")
        mFedTaxAmtsNeeded = True
        mDeftSupRate = 0.0#
        mBonusRate = 0.0#
        mBonusRateTip = ""

        InitWH()
        InitOtherTaxes()
    End Sub
    Private Shared Sub InitWH()

        Dim TaxDef As New alteviaTaxDefinition
        Dim TaxTable As alteviaTaxTable
        '
        TaxDef.TaxRateType = pbTaxRateType.FlatPct
        TaxDef.Name = "W/H"
        TaxDef.ReqWholeDollarRound = False
        TaxDef.DeftRate = mDeftSupRate
        TaxDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
        ' Two pre-tax plan types are also marked as recognized on this definition.
        TaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.RetirementPlan50) = True
        TaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.FlexPlan990) = True
        '
        TaxTable = TaxDef.TaxTables.Add("N")
        ' Table N has one row, starting at 0, at 5.3%.
        TaxTable.Add(0, 0.0#, 0.053)
        '
        Dim TaxDesc As New alteviaTaxDescription
        Dim Picklist As alteviaPickList
        '
        TaxDesc.ExcludeCode = pbExclude.Withholding
        TaxDesc.ShortName = "W/H"
        mEmpTaxDecs.Add(TaxDesc)
        '
        TaxDesc.LongName = "Withholding Tax"
        TaxDesc.TaxDefinitions = New alteviaTaxDefinitions
        TaxDesc.TaxType = pbTaxType.WH
        TaxDesc.TaxDefinitions.Add(TaxDef)
        ' Picklist 
        Picklist = New alteviaPickList
        ' S, M and H all pass N as their table, so the status does not pick a rate. In this class
        ' the status is read only by the standard exemption methods, which check for H.
        Picklist.Add("S", "Single", 0, "N")
        Picklist.Add("M", "Married", 0, "N")
        Picklist.Add("H", "Head-of-Household", 0, "N")
        Picklist.Add("L", "L-Flat %")
        Picklist.Add("X", "Exempt")

        Dim StatusPrompt As New alteviaPrompt
        StatusPrompt.PickList = Picklist
        StatusPrompt.Desc = "Status"
        StatusPrompt.Type = pbPromptType.PickList
        StatusPrompt.ValueType = pbPromptValueType.String
        StatusPrompt.DeftValue = "M"
        TaxDesc.UIPrompts.Add(StatusPrompt)

        ' Prompts follow Status in this order: Exemptions, Blind, Prorate FICA, Flat % and Added
        ' W/H. The methods below read PromptValues(1) as the exemption count and PromptValues(3)
        ' as the prorate flag, so reordering the prompts changes what they read.
        Dim Prompt As New alteviaPrompt
        Prompt.Desc = "Exemptions"
        Prompt.Type = pbPromptType.TransactionAmount
        Prompt.SubType = pbPromptSubType.NumberOfExemptions
        Prompt.ValueType = pbPromptValueType.Number
        Prompt.AssocValue = mStdAllow
        Prompt.PromptWhen = pbPromptWhen.Both
        Prompt.DependentsOnPrompt = StatusPrompt
        Prompt.DependentsOnValuesArray = New System.Collections.ArrayList(2)
        ' Exemptions, Blind and Prorate FICA each list codes X and L against the status prompt.
        ' Flat % lists only L.
        Prompt.DependentsOnValuesArray.Add("X")
        Prompt.DependentsOnValuesArray.Add("L")

        TaxDesc.UIPrompts.Add(Prompt)

        ' Blind Allowance
        Prompt = New alteviaPrompt
        Prompt.Desc = "Blind"
        Prompt.Type = pbPromptType.TransactionAmount
        Prompt.SubType = pbPromptSubType.NumberOfExemptions
        Prompt.ValueType = pbPromptValueType.Number
        Prompt.AssocValue = mBlindAllow
        Prompt.PromptWhen = pbPromptWhen.Both
        Prompt.DependentsOnPrompt = StatusPrompt
        Prompt.DependentsOnValuesArray = New System.Collections.ArrayList(2)
        Prompt.DependentsOnValuesArray.Add("X")
        Prompt.DependentsOnValuesArray.Add("L")
        TaxDesc.UIPrompts.Add(Prompt)

        ' is Tax Prorated? - always allow
        Prompt = New alteviaPrompt
        Prompt.Desc = "Prorate FICA ?"
        Prompt.Type = pbPromptType.ProrateIdicator
        Prompt.ValueType = pbPromptValueType.Boolean
        Prompt.DeftValue = False
        Prompt.PromptWhen = pbPromptWhen.Both
        Prompt.DependentsOnPrompt = StatusPrompt
        Prompt.DependentsOnValuesArray = New System.Collections.ArrayList(2)
        Prompt.DependentsOnValuesArray.Add("X")
        Prompt.DependentsOnValuesArray.Add("L")
        TaxDesc.UIPrompts.Add(Prompt)

        ' Flat % - always offer
        Prompt = New alteviaPrompt
        Prompt.Desc = "Flat %"
        Prompt.Type = pbPromptType.TransactionRatePct
        Prompt.ValueType = pbPromptValueType.PctRate
        Prompt.DeftValue = mDeftSupRate
        Prompt.PromptWhen = pbPromptWhen.Calc
        Prompt.DependentsOnPrompt = StatusPrompt
        Prompt.DependentsOnValuesArray = New System.Collections.ArrayList(1)
        Prompt.DependentsOnValuesArray.Add("L")
        TaxDesc.UIPrompts.Add(Prompt)

        ' Additional One-time amount
        Prompt = New alteviaPrompt
        Prompt.Desc = "Added W/H"
        Prompt.Type = pbPromptType.AdditionalAmount
        Prompt.ValueType = pbPromptValueType.DollarAmount
        Prompt.DeftValue = 0
        TaxDesc.UIPrompts.Add(Prompt)


    End Sub
    Private Shared Sub InitOtherTaxes()
    End Sub

    '
    ' Dynamic elements
    '
    Friend Sub New(ByVal IsDemo As Boolean)

        mIsDemo = IsDemo
        ' mDemoStatus is set to S alongside the demo flag, before the base fields are filled.
        mDemoStatus = "S"
        '
        MyBase.mImplementationDate = mImplementationDate
        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate
        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs
        MyBase.mDeftSupRate = mDeftSupRate
        MyBase.mBonusRate = mBonusRate
        MyBase.mBonusRateTip = mBonusRateTip
        '
        mHasLowIncomeExemption = True
        '
        MyBase.mFedTaxAmtsNeeded = mFedTaxAmtsNeeded
        '
        InitEmpTaxes()
        InitEmperTaxes()
    End Sub
    '
    '
    Protected Overrides Sub OtherPreTaxCredit(ByVal TheTax As alteviaTax)
        ' The method computes a per-period FICA credit from the federal object's employee taxes
        ' and removes it from the annualized taxable earnings.
        With TheTax
            ' calculate the FICA Credit
            Dim Credit As Double
            Dim ProrateFICACredit As Boolean


            Credit = 0
            ' Index 3 is the Prorate FICA prompt, so CBool turns its stored value into the branch
            ' flag below.
            ProrateFICACredit = CBool(.PromptValues(3)) ' use UI values as it's been normalized for us
            With mFedTaxObj.EmployeeTaxes
                Dim SSMCTaxes As Double
                Dim SSMCIndex As Integer

                ' When the federal object's first employee tax is of type EE, the two FICA taxes
                ' are items 2 and 3; otherwise they are items 1 and 2. Abs makes their sum
                ' positive whatever sign the taxes carry.
                If .Item(1).TaxDescription.TaxType = pbTaxType.EE Then
                    SSMCIndex = 2
                Else
                    SSMCIndex = 1
                End If
                SSMCTaxes = Abs(.Item(SSMCIndex).Tax + .Item(SSMCIndex + 1).Tax)

                ' In the prorated branch, the period's FICA is annualized. Above 2000, the credit
                ' becomes 2000 brought back to one period; otherwise it is the period's FICA
                ' itself. For example, an annualized 2600 gives DeAnnualize(2000).
                If ProrateFICACredit Then
                    Credit = Annualize(SSMCTaxes)
                    If Credit > 2000 Then
                        Credit = DeAnnualize(2000)
                    Else
                        Credit = SSMCTaxes
                    End If
                Else
                    Dim FedTax As IFedTaxObj = CType(mFedTaxObj, IFedTaxObj)
                    Dim WorkTax As Double

                    ' In the non-prorated branch, the credit is the combined federal SS and MC
                    ' rate applied to the wages left below MAMaxWg, rounded half away from zero
                    ' and capped at the period's FICA. For example, 25000 year to date leaves
                    ' 1143.79 of wages. At or above MAMaxWg the credit stays 0.
                    If .Item(SSMCIndex).YearToDateEarnings < MAMaxWg Then

                        WorkTax = FedTax.FedSSRate + FedTax.FedMCRate
                        Credit = Math.Round((MAMaxWg - .Item(SSMCIndex).YearToDateEarnings) * WorkTax, 2, MidpointRounding.AwayFromZero)
                        Credit = Math.Min(SSMCTaxes, Credit)
                    End If
                End If

            End With
            ' Finally, adjust the Taxable Earnings amount 
            .TaxableEarnings = DeAnnualize(.TaxableEarnings)
            ' Earnings are taken to a period amount so the per-period credit can be subtracted,
            ' then annualized again. This method runs the round trip even when Credit is 0.
            .TaxableEarnings -= Credit
            .TaxableEarnings = Annualize(.TaxableEarnings)
        End With

    End Sub
    '
    Protected Overrides Sub OtherPreTaxCreditDesc(ByVal TheTax As alteviaTax)
        Dim Msg As String
        Dim WorkAmt As Double = 0
        Dim Credit As Double = 0

        With TheTax
            ' calculate the FICA Credit
            Credit = 0
            ' This method follows OtherPreTaxCredit's branches, adding one CalcDesc line for each
            ' outcome. The earnings adjustment runs only for a positive credit, and the de- and
            ' re-annualize steps are logged only when the annualization factor is not 1.
            Dim ProrateFICACredit As Boolean
            ProrateFICACredit = CBool(.PromptValues(3)) ' use UI values as it's been normalized for us
            With mFedTaxObj.EmployeeTaxes
                Dim SSMCTaxes As Double
                Dim SSMCIndex As Integer
                If .Item(1).TaxDescription.TaxType = pbTaxType.EE Then
                    SSMCIndex = 2
                Else
                    SSMCIndex = 1
                End If
                SSMCTaxes = Abs(.Item(SSMCIndex).Tax + .Item(SSMCIndex + 1).Tax)
                '
                If ProrateFICACredit Then
                    Credit = Annualize(SSMCTaxes)
                    If Credit > 2000 Then
                        Credit = DeAnnualize(2000)
                        Msg = String.Format("Prorating FICA annual credit of $2,000; Credit is {0:C}", _
                                            Credit)
                        TheTax.CalcDesc.Add(Msg)
                    Else
                        Credit = SSMCTaxes
                        Msg = String.Format("FICA credit is current FICA taxes of {0:C}", _
                                            SSMCTaxes)
                        TheTax.CalcDesc.Add(Msg)
                    End If
                Else
                    Dim FedTax As IFedTaxObj = CType(mFedTaxObj, IFedTaxObj)
                    Dim WorkTax As Double

                    If .Item(SSMCIndex).YearToDateEarnings < MAMaxWg Then

                        WorkTax = FedTax.FedSSRate + FedTax.FedMCRate
                        WorkAmt = MAMaxWg - .Item(SSMCIndex).YearToDateEarnings
                        Credit = Math.Round((MAMaxWg - .Item(SSMCIndex).YearToDateEarnings) * WorkTax, 2, MidpointRounding.AwayFromZero)
                        Credit = Math.Min(SSMCTaxes, Credit)
                        ' A rounded credit below the period's FICA keeps the remaining-wage figure
                        ' in the message.
                        If Credit < SSMCTaxes Then
                            Msg = String.Format("FICA credit based on remaining available wages of {0:C} at {1:F}% is {2:C}", _
                                                WorkAmt, _
                                                WorkTax * 100, _
                                                Credit)
                        Else
                            ' When the remaining-wage credit reaches the period's FICA, this
                            ' branch takes the FICA itself and limits it to 2000.
                            Credit = SSMCTaxes
                            If Credit > 2000 Then
                                Credit = 2000
                                Msg = String.Format("FICA credit is maximum of {0:C}", Credit)
                            Else
                                Msg = String.Format("FICA credit is current FICA taxes of {0:C}", Credit)
                            End If
                        End If
                        TheTax.CalcDesc.Add(Msg)

                    Else
                        Msg = String.Format("Y-T-D wages of {0:C} exceed {1:C}, FICA credit is $0.00", _
                                            TheTax.YearToDateEarnings, MAMaxWg)
                        TheTax.CalcDesc.Add(Msg)
                    End If
                End If
            End With
            ' Finally, adjust the Taxable Earnings amount
            If Credit > 0 Then
                With TheTax
                    ' annualize if specified
                    If mPayPeriodMgr.AnnualizationFactor <> 1 Then
                        WorkAmt = .TaxableEarnings
                        .TaxableEarnings = DeAnnualize(.TaxableEarnings)
                        Msg = String.Format("{0:C} de-annualized is {1:C}", _
                                            WorkAmt, _
                                            .TaxableEarnings)
                        .CalcDesc.Add(Msg)
                    End If
                    '
                    WorkAmt = .TaxableEarnings
                    .TaxableEarnings -= Credit
                    Msg = String.Format("{0:C} reduced by FICA credit of {1:C} is {2:C}", _
                                        WorkAmt, _
                                        Credit, _
                                        .TaxableEarnings)
                    .CalcDesc.Add(Msg)
                    If mPayPeriodMgr.AnnualizationFactor <> 1 Then
                        WorkAmt = .TaxableEarnings
                        .TaxableEarnings = Annualize(.TaxableEarnings)
                        Msg = String.Format("{0:C} re-annualized is {1:C}", _
                                            WorkAmt, _
                                            .TaxableEarnings)
                        .CalcDesc.Add(Msg)
                    End If

                End With
            End If

        End With

    End Sub
    '
    Protected Overrides Sub StandardExemption(ByVal TheTax As alteviaTax)
        With TheTax

            ' see what our status is
            Dim oPP As alteviaCodeDescPair
            Dim StdDeduction As Double
            Dim ExemptionCount As Double
            '
            oPP = .TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            ' The standard deduction is 3400 when the exemption count is nonzero and 0 when it is
            ' zero, with 2400 added for H. So H with 0 gives 2400, H with 1 gives 5800, and S with
            ' 2 gives 3400.
            StdDeduction = MAStdDed
            ' The count only switches the 3400 on or off here; it is not multiplied by any
            ' allowance in this method.
            ExemptionCount = CDbl(.PromptValues(1))
            If ExemptionCount = 0 Then
                StdDeduction = 0
            End If
            If oPP.Code = "H" Then StdDeduction += MAHeadDed
            .TaxableEarnings -= StdDeduction
        End With
    End Sub
    '
    Protected Overrides Sub StandardExemptionDesc(ByVal TheTax As alteviaTax)
        Dim Msg As String = ""
        '
        With TheTax
            ' see what our status is
            Dim oPP As alteviaCodeDescPair
            Dim StdDeduction As Double
            Dim ExemptionCount As Double
            Dim WorkAmt As Double
            '
            oPP = .TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            ' The deduction amounts match StandardExemption, with one message for each pairing of
            ' H or not with a zero or positive count.
            StdDeduction = MAStdDed
            ExemptionCount = CDbl(.PromptValues(1))
            If ExemptionCount > 0 Then
                If oPP.Code = "H" Then
                    StdDeduction += MAHeadDed
                    Msg = String.Format("Standard Exemption for HofH and claiming 1 or more exemptions is {0:C}", _
                                        StdDeduction)
                Else
                    Msg = String.Format("Standard Exemption when claiming 1 or more exemptions is {0:C}", _
                                        StdDeduction)
                End If
                .CalcDesc.Add(Msg)
            Else
                If oPP.Code = "H" Then
                    StdDeduction = MAHeadDed
                    Msg = String.Format("Standard Exemption for HofH and claiming 0 exemptions is {0:C}", _
                                        StdDeduction)
                Else
                    StdDeduction = 0
                    Msg = String.Format("Standard Exemption when claiming 0 exemptions is {0:C}", _
                                        StdDeduction)
                End If
                .CalcDesc.Add(Msg)
            End If
            ' Earnings are reduced and logged only for a positive amount, so S or M with 0
            ' exemptions leaves them unchanged and writes one message.
            If StdDeduction > 0 Then
                WorkAmt = .TaxableEarnings
                .TaxableEarnings -= StdDeduction
                Msg = String.Format("{0:C} reduced by Standard Exemption of {1:C} is {2:C}", _
                                    WorkAmt, StdDeduction, _
                                    .TaxableEarnings)
                .CalcDesc.Add(Msg)
            End If

        End With

    End Sub
    '
    Protected Overrides Sub CheckLowIncomeExemption(ByVal TheTax As alteviaTax)
        With TheTax
            ' The method sets the inherited mAmtBelowExemption and its message. A tax already at 0
            ' clears both and stops, so no earnings are read.
            If .Tax = 0 Then
                mAmtBelowExemption = False
                mAmtBelowExemptionMsg = ""
                Exit Sub
            End If

            Dim TaxableAmount As Double

            TaxableAmount = 0
            ' Earnings for withholding are the absolute total earnings for this tax object minus
            ' the absolute amount excluded from withholding.
            TaxableAmount = Abs(mEarningsWrapper.GetTotalEarnings(mTaxObjId))
            TaxableAmount -= Abs(mEarningsWrapper.GetExcludedAmt(mTaxObjId, pbExclude.Withholding))

            ' Compare that to the exemption amount
            TaxableAmount = Annualize(TaxableAmount)
            ' Annualized earnings over 8000 clear the flag. At 8000 or below the flag is set, for
            ' example with 7800 annualized.
            If TaxableAmount > mLowIncomeExemption Then
                mAmtBelowExemption = False
                mAmtBelowExemptionMsg = ""
            Else
                mAmtBelowExemption = True
                '  If our setting permits, overpower any previously calculated tax...
                If ApplyLowIncomeExemption Then
                    ' Only when ApplyLowIncomeExemption is true is the tax forced to 0. Otherwise
                    ' the tax stands and the message says it may be 0.
                    .Tax = 0
                    mAmtBelowExemptionMsg = String.Format("Earnings below MA low income exclusion of {0:C}; tax is $0.00", _
                                                            mLowIncomeExemption)
                Else
                    mAmtBelowExemptionMsg = String.Format("Earnings below MA low income exclusionof {0:C}; tax may be $0.00", _
                                                                mLowIncomeExemption)
                End If
            End If
        End With
    End Sub
    '
    Protected Overrides Sub CheckLowIncomeExemptionDesc(ByVal TheTax As alteviaTax)
        ' The check is run again here, so it may zero the tax. The message is logged only when the
        ' flag is set.
        CheckLowIncomeExemption(TheTax)
        If mAmtBelowExemption Then
            TheTax.CalcDesc.Add(mAmtBelowExemptionMsg)
        End If
    End Sub
    '
End Class
