' Builds Idaho withholding at a single 5.695% rate above a per-status threshold, plus a wage
' adjustment for nonresident aliens. The shared constructor runs Init, which fills identity and
' rates and builds the withholding description with its S and M bracket tables and prompts;
' InitOtherTaxes adds nothing. Each instance copies the shared values into the base and calls
' InitEmpTaxes and InitEmperTaxes. During a calculation, the overridden pre-tax credit hook looks
' up the chosen status code. For code N it adds a pay-period amount from GetNRAWageAdjustment to
' taxable earnings, and it writes an explanatory line when a description run is active.
Option Compare Text
Option Explicit On
Option Strict On

Imports System.Math
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.TaxCalc

Partial Public NotInheritable Class alteviaID2402
    Inherits alteviaTaxObject

#Region "Module Level Declares"
    ''' <summary>
    ''' Amount per qualifying child, given to that prompt as its AssocValue.
    ''' </summary>
    Private Const mStdAllow As Double = 3534
    Private Const NRAWageAdjustment As Double = 806 'reversal of fed standard deduction

    Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions()
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions()
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
#End Region

    Shared Sub New()
        Init()
    End Sub

    Private Shared Sub Init()
        mTaxObjId = pbInterfaces2.pbTaxObjId.pbID
        mTaxObjName = "Idaho"
        mEffectiveDate = ChangeDate("1-1-2024")
        mImplementationDate = ChangeDate("1-1-2024")
        ' 5.695%, the one rate of the W/H tables. InitWH reads it for DeftRate and Flat %.
        mDeftSupRate = 0.05695
        mBonusRate = 0.05695
        InitWH()
        InitOtherTaxes()
    End Sub


#Region "Initialize Withholding and Other Taxes"

    Private Shared Sub InitWH()
        Dim Prompt As alteviaPrompt
        Dim PrePrompt As alteviaPrompt
        Dim PickList As alteviaPickList
        Dim TaxBracket As alteviaTaxBracket
        Dim TaxTable As alteviaTaxTable

        Dim TaxDef As New alteviaTaxDefinition()
        ' Cumulative tables of two rows each: zero tax up to the threshold, then 5.695% of the
        ' excess with no base. Single example: 20000 − 14600 = 5400, and 5400 × 0.05695 = 307.53,
        ' before the whole-dollar rounding this definition requests.
        TaxDef.TaxRateType = pbInterfaces2.pbTaxRateType.Cumulative
        TaxDef.Name = "W/H"
        TaxDef.ReqWholeDollarRound = True
        TaxDef.DeftRate = mDeftSupRate
        TaxDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
        TaxDef.PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.PreTax125PctPost) = True
        TaxDef.PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.PreTax125AmtPost) = True

        TaxTable = TaxDef.TaxTables.Add("S")
        TaxBracket = TaxTable.Add(14600, 0.0#, 0.05695)
        TaxBracket = TaxTable.Add(0, 0.0#, 0.0#)

        ' The married threshold of 29200 is exactly twice the single 14600.
        TaxTable = TaxDef.TaxTables.Add("M")
        TaxBracket = TaxTable.Add(29200, 0.0#, 0.05695)
        TaxBracket = TaxTable.Add(0, 0.0#, 0.0#)

        Dim TaxDesc As New alteviaTaxDescription()
        TaxDesc.ExcludeCode = pbInterfaces2.pbExclude.ExcludeFromWH
        TaxDesc.ShortName = "W/H"
        mEmpTaxDecs.Add(TaxDesc)
        TaxDesc.LongName = "Withholding Tax"
        TaxDesc.TaxDefinitions = New alteviaTaxDefinitions()
        TaxDesc.TaxType = pbInterfaces2.pbTaxType.WithholdingTax
        TaxDesc.TaxDefinitions.Add(TaxDef)


        ' S and M carry no table argument. N carries amount 0 and table S, so nonresident aliens
        ' use the single brackets. Its code N is also what OtherPreTaxCredit tests for the wage
        ' adjustment.
        PickList = New alteviaPickList()
        PickList.Add("S", "Single/HofH")
        PickList.Add("M", "Married")
        PickList.Add("N", "NR-Alien", 0.0#, "S")
        PickList.Add("L", "L-Flat %")
        PickList.Add("X", "Exempt")

        PrePrompt = New alteviaPrompt()
        PrePrompt.PickList = PickList
        PrePrompt.Desc = "Status"
        PrePrompt.Type = pbInterfaces2.pbPromptType.LabelOrPickList
        PrePrompt.ValueType = pbInterfaces2.pbPromptValueType.Alphanumeric
        PrePrompt.DeftValue = "M"
        TaxDesc.UIPrompts.Add(PrePrompt)

        ' Qualifying children count with 3534 each as AssocValue. It uses PromptWhen
        ' AlwaysValidate and is tied to status through X, N and L.
        Prompt = New alteviaPrompt()
        Prompt.Desc = "Qualifying Children"
        Prompt.Type = pbInterfaces2.pbPromptType.Exemptions
        Prompt.SubType = pbInterfaces2.pbPromptSubType.MultiplyExemption
        Prompt.ValueType = pbInterfaces2.pbPromptValueType.Integer
        Prompt.DeftValue = 0
        Prompt.AssocValue = mStdAllow
        Prompt.PromptWhen = pbInterfaces2.pbPromptWhen.AlwaysValidate

        Prompt.DependentsOnPrompt = PrePrompt
        Prompt.DependentsOnValuesArray = New ArrayList(3)
        Prompt.DependentsOnValuesArray.Add("X")
        Prompt.DependentsOnValuesArray.Add("N")
        Prompt.DependentsOnValuesArray.Add("L")
        TaxDesc.UIPrompts.Add(Prompt)

        ' Flat-percent prompt tied to status L, defaulting to the same 5.695% rate.
        Prompt = New alteviaPrompt()
        Prompt.Desc = "Flat %"
        Prompt.Type = pbInterfaces2.pbPromptType.ExtraWHFixedPct
        Prompt.ValueType = pbInterfaces2.pbPromptValueType.Percent
        Prompt.DeftValue = mDeftSupRate
        Prompt.PromptWhen = pbInterfaces2.pbPromptWhen.NotOptional
        Prompt.DependentsOnPrompt = PrePrompt
        Prompt.DependentsOnValuesArray = New ArrayList(1)
        Prompt.DependentsOnValuesArray.Add("L")
        TaxDesc.UIPrompts.Add(Prompt)

        Prompt = New alteviaPrompt()
        Prompt.Desc = "Added W/H"
        Prompt.Type = pbInterfaces2.pbPromptType.ExtraWHAmt
        Prompt.ValueType = pbInterfaces2.pbPromptValueType.Dollar
        Prompt.DeftValue = 0
        TaxDesc.UIPrompts.Add(Prompt)

    End Sub


#Region "InitOtherTaxes"

    Private Shared Sub InitOtherTaxes()

    End Sub

#End Region

#End Region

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


        mTaxGuideLink = "https://tax.idaho.gov/taxes/income-tax/withholding/computing/"
        mTaxGuideName = "Withholding Tax Guide"
        mW4Name = "W-4"
        mW4Link = "https://tax.idaho.gov/wp-content/uploads/forms/EFO00307/EFO00307_12-18-2023.pdf"
        InitEmpTaxes()
        InitEmperTaxes()
    End Sub

#Region "TaxCredits"
    ''' <summary>
    ''' Pre-tax credit hook for a calculation. When a description run is on, the Desc variant both
    ''' adjusts and logs, and Exit Sub keeps the adjustment from being added a second time here.
    ''' </summary>
    Protected Overrides Sub OtherPreTaxCredit(ByVal TheTax As alteviaTax)
        If mDescCalc Then
            OtherPreTaxCreditDesc(TheTax)
            Exit Sub

        End If

        With TheTax
            ' Reads the status code from the pick list of the prompt at MaritalIndex, indexed by
            ' the selected status, so the test below is on the code N and not on a list position.
            Dim CodeDesc As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)


            If CodeDesc.Code = "N" Then
                ' Weekly example: 1000 of taxable earnings becomes 1000 + 806 = 1806.
                .TaxableEarnings += GetNRAWageAdjustment()

            End If
        End With


    End Sub


    ''' <summary>
    ''' Makes the same adjustment as OtherPreTaxCredit and adds one CalcDesc line. Any status other
    ''' than N leaves both the earnings and the description unchanged.
    ''' </summary>
    Protected Overrides Sub OtherPreTaxCreditDesc(ByVal TheTax As alteviaTax)


        With TheTax
            Dim sMsg As String = ""
            Dim TaxEarn As Double = 0

            Dim CodeDesc As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)

            If CodeDesc.Code = "N" Then
                ' Earnings are captured before the addition so the message can show both the
                ' before and after figures.
                Dim TaxEarn2 As Double = .TaxableEarnings
                TaxEarn = GetNRAWageAdjustment()
                .TaxableEarnings += GetNRAWageAdjustment()

                ' For weekly pay and 1000 of earnings, the message shows 806, 1000 and 1806 in
                ' currency format.
                sMsg = String.Format("For NR-Alien: adding {0:C} to adjusted earnings of {1:C} to get total taxable earnings of {2:C}.", TaxEarn, TaxEarn2, .TaxableEarnings)
                .CalcDesc.Add(sMsg)

            End If
        End With


    End Sub
#End Region

#Region "NRA Wage Reduction"

    ''' <summary>
    ''' Returns a flat amount chosen by pay period: 780 for biweekly, 804 for monthly, and the 806
    ''' constant for weekly and any other period. No period's amount is derived from another's.
    ''' </summary>
    Private Function GetNRAWageAdjustment() As Double

        Select Case mPayPeriodMgr.Period
            Case pbPeriodWorked.BiWeekly
                Return 780
            Case pbPeriodWorked.Weekly
                Return NRAWageAdjustment
            Case pbPeriodWorked.Monthly
                Return 804
            Case Else
                Return NRAWageAdjustment
        End Select


    End Function

#End Region

End Class
