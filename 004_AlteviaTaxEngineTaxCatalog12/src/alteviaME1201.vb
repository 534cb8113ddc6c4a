' Builds one shared catalog for the Maine withholding tax and passes it to each instance through
' the base class. The shared constructor calls Init, which sets the identity, the dates and the
' default rates, then builds the W/H definition with single and married bracket tables, a status
' pick list and UI prompts. Each instance copies these shared values into the same-named base
' fields and turns on the low income check. The overrides adjust a tax during calculation:
' nonresident alien status adds a fixed amount to taxable earnings, and small tax amounts are
' flagged and may be zeroed. Option Compare Text makes string comparisons such as the status code
' checks case-insensitive.
Option Compare Text

Public NotInheritable Class alteviaME1201
    Inherits TaxObjects.alteviaTaxObject


    Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date

    ''' <summary>
    ''' Employee and employer description lists are built once and shared by every instance. Each
    ''' instance only stores a reference to them in its base fields.
    ''' </summary>
    Private Shared mEmpTaxDecs As New TaxObjects.alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New TaxObjects.alteviaTaxDescriptions

    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""

    ''' <summary>
    ''' Used as the associated value of the Exemptions prompt.
    ''' </summary>
    Private Const mStdAllow As Double = 2850
    ''' <summary>
    ''' A tax at or below this amount counts as below the low income exclusion. The limit is
    ''' inclusive, so 40.00 qualifies and 40.01 does not.
    ''' </summary>
    Private Const mLowIncomeAmt As Double = 40.0R

    ''' <summary>
    ''' The amount added to taxable earnings when the selected status code is N.
    ''' </summary>
    Private Const NRAWageAdjustment As Double = 5950.0R


#Region " Tax Tables and Catalog Init "

    ''' <summary>
    ''' Do One Time Initialization of Ouside tables
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub

    ''' <summary>
    ''' The rates are set before InitWH runs because InitWH reads mDeftSupRate for DeftRate and for
    ''' the Flat % default.
    ''' </summary>
    Private Shared Sub Init()
        mTaxObjId = pbInterfaces2.pbTaxObjId.ME
        mTaxObjName = "Maine"
        mEffectiveDate = DateChange.ChangeDate("1-1-2012")
        mImplementationDate = DateChange.ChangeDate("1-1-2012")

        mDeftSupRate = 0.05
        mBonusRate = 0.05
        mBonusRateTip = ""

        InitWH()
        InitOtherTaxes()
    End Sub

    Private Shared Sub InitWH()
        Dim aTaxDef As New TaxObjects.alteviaTaxDefinition()
        aTaxDef.TaxRateType = pbInterfaces2.pbTaxRateType.Bracketed
        aTaxDef.Name = "W/H"            'Which taxDef this applies to
        aTaxDef.ReqWholeDollarRound = True

        aTaxDef.DeftRate = mDeftSupRate
        aTaxDef.PreTaxRec = New TaxObjects.alteviaPreTaxRecognizer
        aTaxDef.PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.Cafeteria) = False

        Dim Table As TaxObjects.alteviaTaxTable
        Dim Bracket As TaxObjects.alteviaTaxBracket

        ' Only S and M tables are built, so statuses N, L and X have no table under their own
        ' code. Rows run from the highest first value down to a zero row. Within each table, each
        ' row's second number matches the row below's second number plus the gap times the row
        ' below's rate. For example, 0 + (8200 - 3100) * 0.02 = 102, and 102 + (13250 - 8200) *
        ' 0.045 = 329.25, shown as 329.
        Table = aTaxDef.TaxTables.Add("S")                 'Single
        Bracket = Table.Add(23450.0R, 1043.0R, 0.085R)
        Bracket = Table.Add(13250.0R, 329.0R, 0.07R)
        Bracket = Table.Add(8200.0R, 102.0R, 0.045R)
        Bracket = Table.Add(3100.0R, 0R, 0.02R)
        Bracket = Table.Add(0.0R, 0R, 0R)

        Table = aTaxDef.TaxTables.Add("M")                 'Married
        Bracket = Table.Add(49750.0R, 2085.0R, 0.085R)
        Bracket = Table.Add(29400.0R, 661.0R, 0.07R)
        Bracket = Table.Add(19250.0R, 204.0R, 0.045R)
        Bracket = Table.Add(9050.0R, 0R, 0.02R)
        Bracket = Table.Add(0.0R, 0R, 0R)

        Dim aTaxDes As New TaxObjects.alteviaTaxDescription
        ' Both exclusion flags are combined with Or into a single code.
        aTaxDes.ExcludeCode = pbInterfaces2.pbExclude.NoSitus Or pbInterfaces2.pbExclude.NoResident
        aTaxDes.ShortName = "W/H"

        mEmpTaxDecs.Add(aTaxDes)

        aTaxDes.LongName = "Withholding Tax"
        aTaxDes.TaxDefinitions = New TaxObjects.alteviaTaxDefinitions()
        aTaxDes.TaxType = pbInterfaces2.pbTaxType.Withholding
        aTaxDes.TaxDefinitions.Add(aTaxDef)

        Dim aPL As New TaxObjects.alteviaPickList()
        aPL.Add("S", "Single")
        aPL.Add("M", "Married")
        aPL.Add("N", "Nonresident Alien", 0, "S")
        aPL.Add("L", "L-Flat %")
        aPL.Add("X", "Exempt")

        Dim aPrompt As TaxObjects.alteviaPrompt
        Dim aStatusPrompt As TaxObjects.alteviaPrompt

        ' The status prompt is the one the later prompts name as DependentsOnPrompt. Its default
        ' is M, married.
        aStatusPrompt = New TaxObjects.alteviaPrompt
        aStatusPrompt.PickList = aPL
        aStatusPrompt.Desc = "Status"
        aStatusPrompt.Type = pbInterfaces2.pbPromptType.List
        aStatusPrompt.ValueType = pbInterfaces2.pbPromptValueType.Str
        aStatusPrompt.DeftValue = "M"
        aTaxDes.UIPrompts.Add(aStatusPrompt)

        aPrompt = New TaxObjects.alteviaPrompt
        aPrompt.Desc = "Exemptions"
        aPrompt.Type = pbInterfaces2.pbPromptType.Dialog
        aPrompt.SubType = pbInterfaces2.pbPromptSubType.SumOfAssocWihtExemptions
        aPrompt.ValueType = pbInterfaces2.pbPromptValueType.Num
        aPrompt.DeftValue = 0
        ' Carries the 2850 allowance constant into the Exemptions prompt.
        aPrompt.AssocValue = mStdAllow
        aPrompt.PromptWhen = pbInterfaces2.pbPromptWhen.Always
        aPrompt.DependentsOnPrompt = aStatusPrompt
        ' Links this prompt to status values X and L. The prompt framework decides what that link
        ' does, since PromptWhen here is Always.
        aPrompt.DependentsOnValuesArray = New ArrayList(2)
        aPrompt.DependentsOnValuesArray.Add("X")
        aPrompt.DependentsOnValuesArray.Add("L")
        aTaxDes.UIPrompts.Add(aPrompt)

        aPrompt = New TaxObjects.alteviaPrompt
        aPrompt.Desc = "Flat %"
        aPrompt.Type = pbInterfaces2.pbPromptType.Text
        aPrompt.ValueType = pbInterfaces2.pbPromptValueType.Pct
        aPrompt.DeftValue = mDeftSupRate
        ' Tied to status L through WhenTrue, with mDeftSupRate (0.05) as its default.
        aPrompt.PromptWhen = pbInterfaces2.pbPromptWhen.WhenTrue
        aPrompt.DependentsOnPrompt = aStatusPrompt
        aPrompt.DependentsOnValuesArray = New ArrayList(1)
        aPrompt.DependentsOnValuesArray.Add("L")
        aTaxDes.UIPrompts.Add(aPrompt)

        aPrompt = New TaxObjects.alteviaPrompt
        aPrompt.Desc = "Added W/H"
        aPrompt.Type = pbInterfaces2.pbPromptType.Money
        aPrompt.ValueType = pbInterfaces2.pbPromptValueType.Mny
        aPrompt.DeftValue = 0
        aTaxDes.UIPrompts.Add(aPrompt)
    End Sub

    Private Shared Sub InitOtherTaxes()

    End Sub

#End Region

#Region " Employee Class Implementation "


    ''' <summary>
    ''' The shared data is initalized in the class constructor when ever this class is referanced on entry.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)
        ' Copies the shared values into the base class fields, so every instance sees the same
        ' description lists and rates.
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


        ' Turns on the base class low income check, which this class overrides below.
        mHasLowIncomeExemption = True

        InitEmpTaxes()
        InitEmperTaxes()
    End Sub


    ''' <summary>
    ''' Check Low Income Exemption
    ''' </summary>
    Protected Overrides Sub CheckLowIncomeExemption(ByVal TheTax As TaxObjects.alteviaTax)
        ' Three cases: a zero tax clears the flag and message. A tax from just above 0 up to 40
        ' sets the flag; only when ApplyLowIncomeExemption is true is the tax set to 0, and the
        ' message wording shows which branch ran. Anything above 40 clears the flag. For example,
        ' a tax of 35 with ApplyLowIncomeExemption false stays 35 but is flagged.
        Dim LowIncomeExemption As Double = 0

        ' If 0, do nothing
        With TheTax
            If .Tax = 0 Then
                mAmtBelowExemption = False
                mAmtBelowExemptionMsg = ""
                Exit Sub
            End If
            If .Tax <= mLowIncomeAmt Then
                mAmtBelowExemption = True
                If ApplyLowIncomeExemption Then
                    .Tax = 0
                    mAmtBelowExemptionMsg = "Tax below ME low income exclusion of $40.00; tax is $0.00"
                Else
                    mAmtBelowExemptionMsg = "Tax below ME low income exclusion of $40.00; tax may be $0.00"
                End If
            Else
                mAmtBelowExemption = False
                mAmtBelowExemptionMsg = ""
            End If
        End With

    End Sub

    Protected Overrides Sub CheckLowIncomeExemptionDesc(ByVal TheTax As TaxObjects.alteviaTax)
        ' Runs the same check, which can also zero the tax, then adds the message to the
        ' calculation description only when the tax was flagged.
        CheckLowIncomeExemption(TheTax)
        If mAmtBelowExemption = True Then
            TheTax.CalcDesc.Add(mAmtBelowExemptionMsg)
        End If
    End Sub


    Protected Overrides Sub OtherPreTaxCredit(ByVal TheTax As TaxObjects.alteviaTax)
        With TheTax
            ' Finds the selected status by looking up SelectedStatus in the pick list of the
            ' prompt at MaritalIndex. With Option Compare Text, a code of n also matches.
            Dim aCdP As TaxObjects.alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)

            'Special Case and Status not in Tax Table
            If aCdP.Code = "N" Then     'Non-resident alien 
                'Add 5950.00
                .TaxableEarnings += NRAWageAdjustment
            End If
        End With
    End Sub

    Protected Overrides Sub OtherPreTaxCreditDesc(ByVal TheTax As TaxObjects.alteviaTax)
        'Other (nontaxable) Earnings (non wage earnings)

        With TheTax
            ' Uses the same lookup as OtherPreTaxCredit. In addition, it records the earnings
            ' before and after the adjustment.
            Dim aCdP As TaxObjects.alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)

            'Special Case and Status not in Tax Table
            If aCdP.Code = "N" Then     'Non-resident alien
                Dim aMsg As String = ""
                Dim aTaxableEarnings As Double = .TaxableEarnings

                'Add 5950

                .TaxableEarnings += NRAWageAdjustment

                ' All three amounts use currency formatting. For example, earnings of 20000 become
                ' 25950, and the message shows both values.
                aMsg = String.Format("For NR-Alien: adding {0:C} to adjusted earnings of {1:C} to get total taxable earnings of {2:C}.", NRAWageAdjustment, aTaxableEarnings, .TaxableEarnings)
                .CalcDesc.Add(aMsg)

            End If

        End With
    End Sub


#End Region


End Class
