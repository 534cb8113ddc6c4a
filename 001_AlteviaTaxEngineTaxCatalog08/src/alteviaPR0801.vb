' Defines the PR tax catalog object. A shared constructor builds, once, a bracketed withholding
' tax and a wage-capped disability insurance tax, and each instance copies those shared lists and
' rates into the base class before calling InitEmpTaxes and InitEmperTaxes. Withholding has two
' tables, 'N' and 'MS', and a status pick list whose entries name one of those tables or 'L'/'X',
' plus Dependents and Exemptions allowance prompts. PreTaxAllowances reads those two prompt values
' by position and subtracts their allowances from the tax's taxable earnings, and
' PreTaxAllowancesDesc does the same arithmetic while recording each step as text. Option Compare
' Text makes this file's operator and Select Case string comparisons case-insensitive, including
' the status code match.
Option Compare Text

Public NotInheritable Class alteviaPR0801
    Inherits TaxObjects.alteviaTaxObject

    Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New TaxObjects.alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New TaxObjects.alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    ''' <summary>
    ''' 9000 × 0.0030 = 27, so mMaxSdiTax is exactly the rate applied to the wage cap.
    ''' </summary>
    Private Const mSdiRate As Double = 0.0030
    Private Const mMaxSdiWages As Double = 9000
    Private Const mMaxSdiTax As Double = 27
    ''' <summary>
    ''' Per-exemption amount subtracted in PreTaxAllowances; mDepAllow is the per-dependent amount,
    ''' halved to 1250 for splitting statuses.
    ''' </summary>
    Private Const mStdAllow As Double = 500
    Private Const mDepAllow As Double = 2500
    Shared Sub New()
        Init()
    End Sub

    Private Overloads Shared Sub Init()
        mTaxObjId = pbInterfaces2.pbTaxObjId.PR
        mTaxObjName = "Puerto Rikco"
        mEffectiveDate = ChangeDate("1-1-2008")
        mImplementationDate = ChangeDate("1-1-2008")
        ' Zero default and bonus rate, so the Flat % prompt starts at 0.
        mDeftSupRate = 0.0000
        mBonusRate = 0.0000
        mBonusRateTip = ""
        InitWH()
        InitOtherTaxes()
    End Sub

    Private Overloads Shared Sub InitWH()
        Dim tmpPrompt, tmpRatesPrompt As TaxObjects.alteviaPrompt
        Dim tmpPickList As TaxObjects.alteviaPickList
        Dim tmpTaxTable As TaxObjects.alteviaTaxTable

        Dim FITTaxDefinition As New TaxObjects.alteviaTaxDefinition
        FITTaxDefinition.TaxRateType = pbInterfaces2.pbTaxRateType.RangeWithLowExemption
        FITTaxDefinition.Name = "W/H"
        FITTaxDefinition.ReqWholeDollarRound = False
        FITTaxDefinition.DeftRate = mDeftSupRate

        FITTaxDefinition.PreTaxRec = New TaxObjects.alteviaPreTaxRecognizer(True)
        ' Only the OccTax plan type is switched off here, unlike the Pennsylvania object, which
        ' switches off ALL.
        FITTaxDefinition.PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.OccTax) = False

        ''single status bracket
        tmpTaxTable = FITTaxDefinition.TaxTables.Add("N")
        'temp How do you know the order they need go in ?? by StartAmt in descending order 
        tmpTaxTable.Add(50000, 8010, 0.33)
        tmpTaxTable.Add(30000, 3010, 0.25)
        ' Each base amount chains from the bracket below: 17000 × 0.07 = 1190, 1190 + 13000 × 0.14
        ' = 3010, 3010 + 20000 × 0.25 = 8010.
        tmpTaxTable.Add(17000, 1190, 0.14)
        tmpTaxTable.Add(0, 0, 0.07)

        'this temporarily added here to elim res 708
        tmpTaxTable = FITTaxDefinition.TaxTables.Add("MS")
        'temp How do you know the order they need go in ?? by StartAmt in descending order 
        tmpTaxTable.Add(25000, 4005, 0.33)
        ' 'MS' halves every 'N' start amount and base: 8500 × 0.07 = 595, 595 + 6500 × 0.14 =
        ' 1505, 1505 + 10000 × 0.25 = 4005.
        tmpTaxTable.Add(15000, 1505, 0.25)
        tmpTaxTable.Add(8500, 595, 0.14)
        tmpTaxTable.Add(0, 0, 0.07)

        Dim tmpTaxDesc As New TaxObjects.alteviaTaxDescription
        tmpTaxDesc.ExcludeCode = pbInterfaces2.pbExclude.TaxExclude1
        tmpTaxDesc.ShortName = "W/H"
        mEmpTaxDecs.Add(tmpTaxDesc)
        tmpTaxDesc.LongName = "Withholding Tax"
        tmpTaxDesc.TaxDefinitions = New TaxObjects.alteviaTaxDefinitions

        'set tax type
        tmpTaxDesc.TaxType = pbInterfaces2.pbTaxType.Withhold
        tmpTaxDesc.TaxDefinitions.Add(FITTaxDefinition)

        tmpPickList = New TaxObjects.alteviaPickList
        ' The fourth argument is 'N' or 'MS' for the filing statuses, matching the two table keys
        ' above, and 'L' or 'X' for flat and exempt; M3, M4 and M5 are the only statuses mapped to
        ' 'MS'.
        tmpPickList.Add("N", "No Exemption", 0, "N")
        tmpPickList.Add("S", "Single/Mar Live Sep", 1300, "N")
        tmpPickList.Add("H", "Head-of-Household", 3000, "N")
        tmpPickList.Add("M1", "Married-Half", 1500, "N")
        tmpPickList.Add("M2", "Married-Full", 3000, "N")
        tmpPickList.Add("M3", "Married/Sep-Full", 1500, "MS")
        tmpPickList.Add("M4", "Married/Sep-None", 0, "MS")
        tmpPickList.Add("M5", "Married-None;Splitting", 0, "MS")
        tmpPickList.Add("M6", "Married-Half;Splitting", 1500, "N")
        tmpPickList.Add("M7", "Married-Full;Splitting", 3000, "N")
        tmpPickList.Add("L", "L-Flat %", 0, "L")
        tmpPickList.Add("X", "Exempt", 0, "X")

        tmpPrompt = New TaxObjects.alteviaPrompt
        tmpPrompt.PickList = tmpPickList
        tmpPrompt.Desc = "Status"
        tmpPrompt.Type = pbInterfaces2.pbPromptType.PickList
        tmpPrompt.ValueType = pbInterfaces2.pbPromptValueType.Descriptive
        ' The default status M1 is mapped to the 'N' table.
        tmpPrompt.DeftValue = "M1"
        tmpTaxDesc.UIPrompts.Add(tmpPrompt)

        tmpRatesPrompt = New TaxObjects.alteviaPrompt
        ' Prompt order matters: Dependents must stay at UIPrompts index 1 and Exemptions at index
        ' 2, because both allowance methods read PromptValues(cnt) and UIPrompts.Item(cnt) for cnt
        ' 1 and 2.
        tmpRatesPrompt.Desc = "Dependents"
        tmpRatesPrompt.Type = pbInterfaces2.pbPromptType.Allowance
        tmpRatesPrompt.SubType = pbInterfaces2.pbPromptSubType.Dependents 'needed for countofallowance    
        tmpRatesPrompt.ValueType = pbInterfaces2.pbPromptValueType.Allowance
        ' The allowance methods use mDepAllow directly, not this AssocValue; both come from the
        ' same constant.
        tmpRatesPrompt.AssocValue = mDepAllow
        tmpRatesPrompt.PromptWhen = pbInterfaces2.pbPromptWhen.When_not_value_of_prior_prompt
        tmpRatesPrompt.DependentsOnPrompt = tmpPrompt
        tmpRatesPrompt.DependentsOnValuesArray = New ArrayList(2)
        ' Hidden when the status is 'X' or 'L'.
        tmpRatesPrompt.DependentsOnValuesArray.Add("X")
        tmpRatesPrompt.DependentsOnValuesArray.Add("L")
        tmpTaxDesc.UIPrompts.Add(tmpRatesPrompt)

        tmpRatesPrompt = New TaxObjects.alteviaPrompt
        tmpRatesPrompt.Desc = "Exemptions"
        tmpRatesPrompt.Type = pbInterfaces2.pbPromptType.Allowance
        tmpRatesPrompt.SubType = pbInterfaces2.pbPromptSubType.StdExemptions
        tmpRatesPrompt.ValueType = pbInterfaces2.pbPromptValueType.Allowance
        tmpRatesPrompt.AssocValue = mStdAllow
        tmpRatesPrompt.PromptWhen = pbInterfaces2.pbPromptWhen.When_not_value_of_prior_prompt
        tmpRatesPrompt.DependentsOnPrompt = tmpPrompt
        tmpRatesPrompt.DependentsOnValuesArray = New ArrayList(2)
        tmpRatesPrompt.DependentsOnValuesArray.Add("X")
        tmpRatesPrompt.DependentsOnValuesArray.Add("L")
        tmpTaxDesc.UIPrompts.Add(tmpRatesPrompt)

        tmpRatesPrompt = New TaxObjects.alteviaPrompt
        tmpRatesPrompt.Desc = "Flat %"
        tmpRatesPrompt.Type = pbInterfaces2.pbPromptType.Rate
        tmpRatesPrompt.ValueType = pbInterfaces2.pbPromptValueType.Rate
        tmpRatesPrompt.DeftValue = mDeftSupRate
        tmpRatesPrompt.PromptWhen = pbInterfaces2.pbPromptWhen.When_value_of_prior_prompt
        tmpRatesPrompt.DependentsOnPrompt = tmpPrompt
        tmpRatesPrompt.DependentsOnValuesArray = New ArrayList(1)
        tmpRatesPrompt.DependentsOnValuesArray.Add("L")
        tmpTaxDesc.UIPrompts.Add(tmpRatesPrompt)

        tmpRatesPrompt = New TaxObjects.alteviaPrompt
        tmpRatesPrompt.Desc = "Added W/H"
        tmpRatesPrompt.Type = pbInterfaces2.pbPromptType.AddedWithholding
        tmpRatesPrompt.ValueType = pbInterfaces2.pbPromptValueType.Dollar
        tmpRatesPrompt.DeftValue = 0
        tmpTaxDesc.UIPrompts.Add(tmpRatesPrompt)
    End Sub

    Private Overloads Shared Sub InitOtherTaxes()

        Dim tmpPrompt As TaxObjects.alteviaPrompt
        Dim tmpTaxTable As TaxObjects.alteviaTaxTable
        Dim SDITaxDefinition As New TaxObjects.alteviaTaxDefinition
        SDITaxDefinition.Name = "SDI"
        SDITaxDefinition.PreTaxRec = New TaxObjects.alteviaPreTaxRecognizer(False)
        SDITaxDefinition.TaxRateType = pbInterfaces2.pbTaxRateType.CapOnWageAmt

        tmpTaxTable = SDITaxDefinition.TaxTables.Add("SDI")
        ' A cap bracket (9000 wages, 27 tax, rate 0) is listed first, then the 0.0030 rate bracket
        ' starting from 0.
        tmpTaxTable.Add(mMaxSdiWages, mMaxSdiTax, 0)
        tmpTaxTable.Add(0, 0, mSdiRate)

        Dim tmpTaxDesc As New TaxObjects.alteviaTaxDescription
        tmpTaxDesc.ExcludeCode = pbInterfaces2.pbExclude.TaxExclude3
        tmpTaxDesc.ShortName = "SDI"
        tmpTaxDesc.LongName = "Disability Insurance"

        tmpTaxDesc.TaxDefinitions = New TaxObjects.alteviaTaxDefinitions
        tmpTaxDesc.TaxDefinitions.Add(SDITaxDefinition)

        tmpTaxDesc.TaxType = pbInterfaces2.pbTaxType.UnempIns

        tmpPrompt = New TaxObjects.alteviaPrompt
        tmpPrompt.Desc = "SDI %"
        tmpPrompt.Type = pbInterfaces2.pbPromptType.LocalTaxOnPrior
        tmpPrompt.ValueType = pbInterfaces2.pbPromptValueType.Rate
        ' A rate prompt defaulting to mSdiRate, with no PromptWhen or dependency, so it is not
        ' tied to the status prompt.
        tmpPrompt.DeftValue = mSdiRate
        tmpTaxDesc.UIPrompts.Add(tmpPrompt)

        ' Only the employee list gets SDI; nothing in this file adds to mEmperTaxDecs, so it stays
        ' empty.
        mEmpTaxDecs.Add(tmpTaxDesc)

    End Sub
    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo
        mDemoStatus = "S"
        MyBase.mImplementationDate = mImplementationDate
        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate
        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs
        MyBase.mDeftSupRate = mDeftSupRate
        MyBase.mBonusRate = mBonusRate
        MyBase.mBonusRateTip = mBonusRateTip
        ' Set before InitEmpTaxes and InitEmperTaxes run, matching the RangeWithLowExemption rate
        ' type of the withholding definition.
        mHasLowIncomeExemption = True
        InitEmpTaxes()
        InitEmperTaxes()
    End Sub

    'this will be rough for the std exemption because we are reducing amounts from lower bracket taxable amts into upper bracket
    'so we need to figure out which comes first hi or low
    Protected Overrides Sub PreTaxAllowances(ByVal TheTax As TaxObjects.alteviaTax)
        Dim cnt As Integer
        Dim PromptValue As Double
        Dim AllowanceAmt As Double = 0
        With TheTax
            'allowance1 is the Dependents and AllowanceAmt2 is the StdExemptions
            For cnt = 1 To 2
                ' CDbl throws InvalidCastException if the prompt value cannot be converted to a
                ' number.
                PromptValue = CDbl(.PromptValues(cnt))
                If PromptValue = 0 Then Continue For
                If cnt = 1 Then
                    Dim pl As TaxObjects.alteviaCodeDescPair
                    ' Reads the selected pick list entry from the status prompt; Option Compare
                    ' Text makes the code match below case-insensitive.
                    pl = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
                    Select Case pl.Code
                        Case "M5", "M6", "M7"
                            ' Integer division: 2500 \ 2 = 1250, so the splitting statuses M5, M6
                            ' and M7 halve the per-dependent amount.
                            AllowanceAmt = mDepAllow \ 2
                        Case Else
                            AllowanceAmt = mDepAllow
                    End Select
                Else
                    AllowanceAmt = mStdAllow
                End If
                ' Allowance times count; for example, 3 exemptions remove 1500.
                .TaxableEarnings -= (AllowanceAmt * PromptValue)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Repeats PreTaxAllowances step for step while adding text to CalcDesc, so the two must be
    ''' changed together; a splitting status adds one extra line before the dependents line.
    ''' </summary>
    Protected Overrides Sub PreTaxAllowancesDesc(ByVal TheTax As TaxObjects.alteviaTax)
        Dim cnt As Integer
        Dim PromptValue As Double
        Dim AllowanceAmt As Double = 0
        Dim TmpCalcDesc As String = ""
        Dim TmpPrompt As TaxObjects.alteviaPrompt
        Dim PreviousAmt As Double = 0
        With TheTax
            'allowance1 is the Dependents and AllowanceAmt2 is the StdExemptions
            For cnt = 1 To 2
                PromptValue = CDbl(.PromptValues(cnt))
                If PromptValue = 0 Then Continue For
                ' The lookup by position gives the prompt's Desc, 'Dependents' or 'Exemptions',
                ' for the message.
                TmpPrompt = .TaxDescription.UIPrompts.Item(cnt)

                If cnt = 1 Then
                    Dim pl As TaxObjects.alteviaCodeDescPair
                    pl = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
                    Select Case pl.Code
                        Case "M5", "M6", "M7"
                            AllowanceAmt = mDepAllow \ 2
                            TmpCalcDesc = String.Format("'Splitting' status selected; dependent allowance reduced from {0} to {1}", mDepAllow.ToString, _
                                                        AllowanceAmt.ToString)
                            .CalcDesc.Add(TmpCalcDesc)
                        Case Else
                            AllowanceAmt = mDepAllow
                    End Select
                Else
                    AllowanceAmt = mStdAllow
                End If
                ' Kept so the message can show earnings before and after; for example, '$20,000.00
                ' reduced by 2(Dependents=1,250) is $17,500.00' under a US culture.
                PreviousAmt = .TaxableEarnings
                .TaxableEarnings -= (AllowanceAmt * PromptValue)
                TmpCalcDesc = String.Format("{0:C} reduced by {1:N0}({2}={3:N0}) is {4:C}", PreviousAmt, PromptValue, TmpPrompt.Desc, AllowanceAmt, _
                    .TaxableEarnings)
                .CalcDesc.Add(TmpCalcDesc)
            Next
        End With

    End Sub
End Class
