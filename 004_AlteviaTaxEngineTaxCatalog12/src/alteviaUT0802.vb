' Defines the Utah withholding tax object: a flat 5% rate for Single and Married status, followed
' by a post-tax credit that shrinks as earnings rise. The shared constructor runs Init once. Init
' sets the rates and then builds one withholding description, with two rate tables and four
' prompts, in the shared employee collection. Each instance copies these shared values into base
' fields before calling InitEmpTaxes and InitEmperTaxes. PostTaxCredits computes the credit and
' subtracts it from the tax; PostTaxCreditsDesc repeats the same arithmetic while writing every
' step to CalcDesc.
Option Compare Text
Imports System.collections.generic
Imports Altevia.taxengine.pbInterfaces2
Imports Altevia.Taxengine.taxobjects
Imports Altevia.taxengine.std.alteviaTaxObject


Public NotInheritable class alteviaUT0802
Inherits Altevia.taxengine.taxObjects.alteviaTaxObject

Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
Private Shared mTaxObjName As String
Private Shared mEffectiveDate As Date
Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New taxObjects.alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New taxObjects.alteviaTaxDescriptions
Private Shared mDeftSupRate As Double
Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
        ''' <summary>
        ''' Credit per allowance, used by both credit overrides and as the AssocValue of the
        ''' Allowances prompt. For example, 3 allowances add 375 to the base credit.
        ''' </summary>
        Private Const mStdAllow As Double = 125

    Shared Sub New()
Init()
End Sub

Private Shared Sub Init()
        mTaxObjId = pbInterfaces2.pbTaxObjId.UT
        mTaxObjName = "Utah"
        mEffectiveDate = DateChange.ChangeDate("1-1-2008")
        mImplementationDate = DateChange.ChangeDate("5-17-2008")
        ' Both rates are set before InitWH, which copies mDeftSupRate into the definition's
        ' DeftRate and into the Flat % prompt default.
        mDeftSupRate = 0.05
        mBonusRate = 0.05

        mBonusRateTip = ""

        InitWH()
        InitOtherTaxes()
End Sub

    Private Shared Sub InitWH()

        Dim FT2 As taxObjects.alteviaTaxBracket     'Bracket
        Dim FT3 As taxObjects.alteviaTaxTable       'Table
        Dim FT4 As taxObjects.alteviaTaxDefinition  'TaxDefinition with no supplemental rate
        Dim FT5 As taxObjects.alteviaTaxDescription 'This is the 1 tax definition for This tax (can be a combo of many)
        Dim FT6 As New taxObjects.alteviaPickList       'Canned list we will be using
        Dim FT8 As taxObjects.alteviaPrompt
        Dim FT9 As New taxObjects.alteviaPrompt

        FT4 = New taxObjects.alteviaTaxDefinition
        FT4.TaxRateType = pbInterfaces2.pbTaxRateType.FlatPercent
        FT4.Name = "W/H"
        FT4.ReqWholeDollarRound = False
        FT4.DeftRate = mDeftSupRate      'This will be used for the supplemental rate, and the rate prompt min/max test
        FT4.PreTaxRec = New alteviaPreTaxRecognizer(True)
        ' Table keys S and M match the Single and Married pick list codes. Both hold a single 5%
        ' bracket from zero, so the two statuses differ only in the credit.
        FT3 = FT4.TaxTables.Add("S")
        FT2 = FT3.Add(0, 0, 0.05)
        FT3 = FT4.TaxTables.Add("M")        'add table
        FT2 = FT3.Add(0, 0, 0.05)

        FT5 = New taxObjects.alteviaTaxDescription
        FT5.ExcludeCode = pbInterfaces2.pbExclude.WH
        FT5.ShortName = "W/H"
        mEmpTaxDecs.Add(FT5)
        FT5.LongName = "Withholding Tax"
        FT5.TaxDefinitions = New taxObjects.alteviaTaxDefinitions
        FT5.TaxType = pbInterfaces2.pbTaxType.Withholding
        FT5.TaxDefinitions.Add(FT4)


        FT6.Add("S", "Single")
        FT6.Add("M", "Married")
        FT6.Add("L", "L-Flat %")
        FT6.Add("X", "Exempt")
        FT9.PickList = FT6
        FT9.Desc = "Status"
        FT9.Type = PromptType.PickList
        FT9.ValueType = pbInterfaces2.pbPromptValueType.Other
        ' Married is the default status, so unless changed the credit uses the 18000 threshold and
        ' the 375 base credit.
        FT9.DeftValue = "M"
        FT5.UIPrompts.Add(FT9)

        FT8 = New taxObjects.alteviaPrompt
        FT8.Desc = "Allowances"
        FT8.Type = pbInterfaces2.pbPromptType.TextBox
        FT8.SubType = pbInterfaces2.pbPromptSubType.Dependent
        FT8.ValueType = pbInterfaces2.pbPromptValueType.Integer
        FT8.DeftValue = 0
        FT8.AssocValue = mStdAllow
        FT8.PromptWhen = PromptWhenType.Employee
        FT8.DependentsOnPrompt = FT9
        ' Allowances is tied to the Status prompt through codes X and L. These are the same codes
        ' for which the credit overrides exit without a credit.
        FT8.DependentsOnValuesArray = New ArrayList(2)
        FT8.DependentsOnValuesArray.Add("X")
        FT8.DependentsOnValuesArray.Add("L")

        FT5.UIPrompts.Add(FT8)

        FT8 = New taxObjects.alteviaPrompt
        FT8.Desc = "Flat %"
        FT8.Type = pbInterfaces2.pbPromptType.Percent
        FT8.ValueType = pbInterfaces2.pbPromptValueType.Decimal
        FT8.DeftValue = mDeftSupRate
        FT8.PromptWhen = PromptWhenType.Employer
        FT8.DependentsOnPrompt = FT9
        FT8.DependentsOnValuesArray = New ArrayList(1)
        FT8.DependentsOnValuesArray.Add("L")
        FT5.UIPrompts.Add(FT8)

        FT8 = New taxObjects.alteviaPrompt
        FT8.Desc = "Added W/H"
        FT8.Type = pbInterfaces2.pbPromptType.Money
        FT8.ValueType = pbInterfaces2.pbPromptValueType.Money
        FT8.DeftValue = 0
        FT5.UIPrompts.Add(FT8)

    End Sub


    Private Shared Sub InitOtherTaxes()
'Utah has NO these taxes that we know of

End Sub

''' <summary>
''' Copies the shared values, including the 5% supplemental and bonus rates, into the base fields.
''' It then sets the guide and form names, and calls the base initialisers last so they see this
''' state's values.
''' </summary>
Friend Sub New(ByVal IsDemo As Boolean)
MyBase.New()
mIsDemo = IsDemo
        MyBase.mImplementationDate = mImplementationDate
        MyBase.mTaxObjId = mTaxObjId : MyBase.mTaxObjName = mTaxObjName : MyBase.mEffectiveDate = mEffectiveDate
MyBase.mEmpTaxDecs = mEmpTaxDecs : MyBase.mEmperTaxDecs = mEmperTaxDecs
MyBase.mDeftSupRate = mDeftSupRate : MyBase.mBonusRate = mBonusRate
MyBase.mBonusRateTip = mBonusRateTip
mTaxGuideLink = "http://tax.utah.gov/forms/pubs/pub-14.pdf"
mTaxGuideName = "Publication 14"
mW4Name = "W-4"
mW4Link = "http://www.irs.gov/pub/irs-pdf/fw4.pdf"
InitEmpTaxes()
InitEmperTaxes()

End Sub

    ''' <summary>
    ''' The status is found by taking the pick list of the prompt at MaritalIndex and indexing it
    ''' with SelectedStatus; PromptValues(1) gives the allowance count. Example: Single with 2
    ''' allowances and taxable earnings of 20000 gives a credit of 250 + 2 × 125 = 500 and a
    ''' reduction of 1.3% of 8000 = 104, so 396 comes off the tax. Married with no allowances at
    ''' 50000 gives 375 less 416, which clamps to 0.
    ''' </summary>
    Protected Overrides Sub PostTaxCredits(ByVal TheTax As alteviaTax)
        Dim lBaseCredit, lMaxWage, lTotalCredit, lReduction, lNumallow As Double
        With TheTax
            lNumallow = .PromptValues(1)
            Dim lTmpPick As alteviaCodeDescPair = .TaxDescription.UIPrompts.item( _
                                    .TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            ' Under Option Compare Text these code matches ignore case. Any other code leaves the
            ' wage threshold and the base credit at 0, so the credit is allowances only and the
            ' reduction applies to all taxable earnings.
            Select Case lTmpPick.Code
                Case Is = "X"
                    Exit Sub
                Case Is = "L"
                    Exit Sub
                Case Is = "S"
                    lMaxWage = 12000
                    lBaseCredit = 250
                Case Is = "M"
                    lMaxWage = 18000
                    lBaseCredit = 375

                Case Else
                    Exit Select
            End Select
            lTotalCredit = lBaseCredit + (lNumallow * mStdAllow)
            lReduction = math.Max(0, .TaxableEarnings - lMaxWage)
            lReduction = lReduction * 0.013      '1.3% rate
            ' The reduction is rounded to cents before it is subtracted, with halves going away
            ' from zero. For example, 1.3% of 1234.50 is 16.0485, which becomes 16.05.
            lReduction = Math.Round(lReduction, 2, MidpointRounding.AwayFromZero)
            ' The credit cannot go below zero, and the tax is floored at zero afterwards, so a
            ' large credit never leaves a negative tax.
            lTotalCredit = math.Max(0, lTotalCredit - lReduction)
            .Tax -= lTotalCredit
            If .Tax < 0 Then .Tax = 0
        End With
End Sub

''' <summary>
''' Mirrors PostTaxCredits step for step, appending each figure to CalcDesc. The tax is changed only
''' when the net credit is above zero, which gives the same result, since a zero credit would
''' subtract nothing.
''' </summary>
Protected Overrides Sub PostTaxCreditsDesc(ByVal TheTax As alteviaTax)
        Dim lTmpString As String
        Dim lBaseCredit, lMaxWage, lTotalCredit, lReduction, lOrgTax, lNumallow As Double
With TheTax
            lNumallow = .PromptValues(1)
            Dim lTmpPick As alteviaCodeDescPair = .TaxDescription.UIPrompts.item( _
                                    .TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            Select Case lTmpPick.Code
                Case Is = "X"
                    Exit Sub
                Case Is = "L"
                    Exit Sub
                Case Is = "S"
                    lMaxWage = 12000
                    lBaseCredit = 250
                Case Is = "M"
                    lMaxWage = 18000
                    lBaseCredit = 375
                Case Else
                    Exit Select
            End Select
            Dim lTmpPrompt As alteviaPrompt = .TaxDescription.UIPrompts.Item(1)
            lTmpString = String.Format("Calculating Utah post-tax credit for '{0}'", lTmpPick.Desc)
.CalcDesc.Add(lTmpString)
            'Start with base credit
            lTotalCredit = lBaseCredit + (lNumallow * mStdAllow)
            lTmpString = String.Format("Base credit is {0:C} plus {1:N0}({2}=${3:N0}) is {4:C}", _
                        lBaseCredit, lNumallow, "Allowance", mStdAllow, lTotalCredit)
.CalcDesc.Add(lTmpString)
            lReduction = math.Max(0, .TaxableEarnings - lMaxWage)
            lReduction = lReduction * 0.013      '1.3% rate
            lReduction = Math.Round(lReduction, 2, MidpointRounding.AwayFromZero)
            lTmpString = String.Format("Reduction to credit is 1.3% of ({0:C} - {1:C}) is {2:C}", .TaxableEarnings, lMaxWage, lReduction)
            .CalcDesc.Add(lTmpString)
            lOrgTax = lTotalCredit
            lTotalCredit = math.Max(0, lTotalCredit - lReduction)
            lTmpString = String.Format("Credit of {0:C} reduced by {1:C} is {2:C}", lOrgTax, lReduction, lTotalCredit)
            .CalcDesc.Add(lTmpString)

            ' When the reduction wipes out the credit, no tax line is written and the tax stays as
            ' it was.
            If lTotalCredit > 0 Then
                lOrgTax = .Tax
                .Tax -= lTotalCredit       ' (Yes this SHOULD always be pos)
                If .Tax < 0 Then .Tax = 0
                lTmpString = String.Format("Tax of {0:C} reduced by credit of {1:C} is {2:C}", lOrgTax, lTotalCredit, .Tax)
                .CalcDesc.Add(lTmpString)
            End If
End With
End Sub


End Class
