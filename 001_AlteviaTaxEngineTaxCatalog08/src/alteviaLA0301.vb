' Builds, once per type, a bracket-based withholding setup for the tax object named Louisiana,
' with single and married tables, a status picklist and its prompts, and then reduces each figured
' tax by a status and exemption credit. The shared constructor runs Init, which sets identity and
' dates and has InitWH fill mEmpTaxDecs. Each instance copies those shared values into the base
' class fields before calling InitEmpTaxes and InitEmperTaxes. PostTaxCredits subtracts the credit
' quietly, and PostTaxCreditsDesc figures it the same way while writing each step to CalcDesc.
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

Public NotInheritable Class alteviaLA0301 : Inherits alteviaTaxObject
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
    ''' mPerExempt is the starting credit amount for status S. mDedMax is the first value of the
    ''' middle S row, and it is also the S and 0 limit above which the credit gains its 1.35% part.
    ''' </summary>
    Private Const mPerExempt = 4500.0#
    Private Const mDedMax = 12500.0#
    '
    Shared Sub New()
        ' A shared constructor runs once, before the type is first used, so every instance gets
        ' the tables and prompts built here.
        Init()
    End Sub
    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.LA03
        mTaxObjName = "Louisiana"
        mEffectiveDate = ChangeDate("1-1-2003")
        mImplementationDate = ChangeDate("1-1-2003")
        mDeftSupRate = 0
        mBonusRate = mDeftSupRate
        mFedTaxAmtsNeeded = True
        InitWH()
        InitOtherTaxes()
    End Sub
    Private Shared Sub InitWH()

        ' One definition holds bracket rates, no whole-dollar rounding, the default supplemental
        ' rate, a pre-tax recognizer and an S and an M table.
        Dim TaxDef As New alteviaTaxDefinition
        Dim TaxTable As alteviaTaxTable
        Dim TaxBracket As alteviaTaxBracket
        '
        TaxDef.TaxRateType = pbTaxRateType.Bracket
        TaxDef.Name = "W/H"
        TaxDef.ReqWholeDollarRound = False
        TaxDef.DeftRate = mDeftSupRate
        TaxDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
        '
        TaxTable = TaxDef.TaxTables.Add("S")
        ' Rows run from the highest first value down. Each row's middle value equals the lower
        ' rows' rates applied up to its first value: 12500 × 0.021 = 262.50, and 262.50 + 12500 ×
        ' 0.0345 = 693.75.
        TaxBracket = TaxTable.Add(25000, _
                                  693.75, _
                                  0.048)
        TaxBracket = TaxTable.Add(mDedMax, _
                                  262.5, _
                                  0.0345)
        TaxBracket = TaxTable.Add(0, _
                                  0, _
                                  0.021)
        '
        TaxTable = TaxDef.TaxTables.Add("M")
        ' The M rows double the S first and middle values: 25000 × 0.021 = 525, and 525 + 25000 ×
        ' 0.0345 = 1387.50.
        TaxBracket = TaxTable.Add(50000, _
                                  1387.5, _
                                  0.048)
        TaxBracket = TaxTable.Add(25000, _
                                  525, _
                                  0.0345)
        TaxBracket = TaxTable.Add(0, _
                                  0, _
                                  0.021)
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
        Picklist = New alteviaPickList
        ' Codes S and M match the table names above, and the 0 entry passes S as its last
        ' argument. The credit methods branch on these codes, so renaming a code changes which
        ' case they take.
        Picklist.Add("S", "Single/Mar; 1 Exemption")
        Picklist.Add("M", "Married; 2 Exemptions")
        Picklist.Add("0", "0-No Exemption", 0, "S")
        Picklist.Add("L", "L-Flat %")
        Picklist.Add("X", "Exempt")

        Dim StatusPrompt As New alteviaPrompt
        StatusPrompt.PickList = Picklist
        StatusPrompt.Desc = "Status"
        StatusPrompt.Type = pbPromptType.PickList
        StatusPrompt.ValueType = pbPromptValueType.String
        StatusPrompt.DeftValue = "M"
        TaxDesc.UIPrompts.Add(StatusPrompt)

        ' This prompt is added second, after Status, and the credit methods read it back as
        ' PromptValues(1). Moving it would change the value they read as the exemption count.
        Dim Prompt As New alteviaPrompt
        Prompt.Desc = "Exemptions"
        Prompt.Type = pbPromptType.TransactionAmount
        Prompt.SubType = pbPromptSubType.NumberOfDependents
        Prompt.ValueType = pbPromptValueType.Number
        Prompt.DeftValue = 0
        Prompt.AssocValue = mStdAllow
        Prompt.PromptWhen = pbPromptWhen.Calc
        Prompt.DependentsOnPrompt = StatusPrompt
        Prompt.DependentsOnValuesArray = New System.Collections.ArrayList(2)
        Prompt.DependentsOnValuesArray.Add("S")
        Prompt.DependentsOnValuesArray.Add("M")

        TaxDesc.UIPrompts.Add(Prompt)

        ' Flat % - always offer
        Prompt = New alteviaPrompt
        ' This prompt is tied to status L, and both credit methods leave the tax unchanged for L.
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

        InitEmpTaxes()
        InitEmperTaxes()
    End Sub
    '
    Protected Overrides Sub PostTaxCredits(ByVal TheTax As alteviaTax)
        ' The credit is built in three steps: the status sets a base amount and a limit, each
        ' exemption adds 1000, and the credit is 2.1% of the total plus 1.35% of any part over the
        ' limit. The rounded credit is subtracted and the tax is floored at zero.
        With TheTax
            ' see what our status is
            Dim oPP As alteviaCodeDescPair
            Dim Amount As Double
            Dim StdDed As Double
            Dim Tax As Double

            ' The selected status is mapped to its picklist entry so the cases can branch on its
            ' code. A code outside the five listed leaves Amount and StdDed at 0.
            oPP = .TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            Select Case oPP.Code
                Case "X"
                    Exit Sub
                Case "L"
                    ' L - this is % of fed
                    Exit Sub
                Case "0"
                    ' 0-No exemption
                    Amount = 0
                    StdDed = mDedMax
                Case "S"
                    ' Single
                    Amount = mPerExempt
                    StdDed = mDedMax
                Case "M"
                    ' Married
                    Amount = 9000
                    StdDed = 25000
            End Select
            ' add in exemptions other than the first
            Amount += CDbl(.PromptValues(1)) * mStdAllow
            '
            Tax = 0.021 * Amount
            '
            If Amount > StdDed Then
                ' Example for S with 10 exemptions: Amount = 4500 + 10000 = 14500, which is over
                ' 12500, so the credit is 304.50 + 0.0135 × 2000 = 331.50.
                Tax = Tax + 0.0135 * (Amount - StdDed)
            End If
            ' Only the summed credit is rounded, half away from zero. The floor keeps a large
            ' credit from turning the tax negative.
            .Tax -= Round(Tax, 2, MidpointRounding.AwayFromZero)
            If .Tax < 0 Then .Tax = 0

        End With
    End Sub
    '
    Protected Overrides Sub PostTaxCreditsDesc(ByVal TheTax As alteviaTax)
        ' This method figures the credit on the same path as PostTaxCredits and appends a CalcDesc
        ' line per step. Here the 2.1% part and the 1.35% part are each rounded before they are
        ' added.
        Dim Msg As String
        Dim Credit As Double
        Dim WorkCredit As Double
        '
        With TheTax
            ' see what our status is
            Dim oPP As alteviaCodeDescPair
            Dim ExemptionCount As Double
            Dim Amount As Double
            Dim StdDed As Double
            Dim Excess As Double

            oPP = .TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            Select Case oPP.Code
                Case "X"
                    Exit Sub
                Case "L"
                    ' L - this is % of fed
                    Exit Sub
                Case "0"
                    ' 0-No exemption
                    Amount = 0
                    StdDed = mDedMax
                Case "S"
                    ' Single
                    Amount = mPerExempt
                    StdDed = mDedMax
                Case "M"
                    ' Married
                    Amount = 9000
                    StdDed = 25000
            End Select
            Msg = String.Format("Figuring Louisiana Post Tax Credit; Personal exemption for status {0} is {1:C}", _
                                oPP.Code, _
                                Amount)
            .CalcDesc.Add(Msg)
            ' add in exemptions other than the first
            ExemptionCount = CDbl(.PromptValues(1))
            ' Exemptions are added only when the count is above zero, so a zero count writes no
            ' extra line.
            If ExemptionCount > 0 Then
                Amount += (ExemptionCount * mStdAllow)
                ' The label is taken from UIPrompts(1), the same prompt whose value fills
                ' ExemptionCount.
                Msg = String.Format("Plus credit for {0:N0}({1}=${2:N0}) is {3:C}", _
                                    ExemptionCount, _
                                    .TaxDescription.UIPrompts(1).Desc, _
                                    mStdAllow, _
                                    Amount)
                .CalcDesc.Add(Msg)
            End If
            '
            Credit = Round(0.021 * Amount, 2, MidpointRounding.AwayFromZero)
            '
            If Amount > StdDed Then
                Excess = Amount - StdDed
                Credit += Round(0.0135 * Excess, 2, MidpointRounding.AwayFromZero)
                '
                Msg = String.Format("Creidt: 2.1% of {0:C} plus 1.35% of {1:C} is {2:C}", _
                                    Amount, _
                                    Excess, _
                                    Credit)
                '
            Else
                Msg = String.Format("Creidt: 2.1% of {0:C} is {1:C}", _
                                    Amount, _
                                    Credit)
                '
            End If
            .CalcDesc.Add(Msg)
            ' WorkCredit keeps the tax before the credit so the final message can show both the
            ' before and after amounts.
            WorkCredit = .Tax
            .Tax -= Credit
            If .Tax < 0 Then .Tax = 0
            Msg = String.Format("Tax: {0:C} less credit of {1:c} is {2:C}", _
                                WorkCredit, _
                                Credit, _
                                .Tax)
            .CalcDesc.Add(Msg)

        End With
    End Sub
End Class
