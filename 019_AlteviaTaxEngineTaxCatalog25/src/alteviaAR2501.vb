' Builds a state withholding setup once per type: one bracket table keyed "N", a Status,
' Allowances, Flat % and Added W/H prompt set, and rate defaults, all held in shared fields by the
' shared constructor. Each instance copies those shared values into its base fields and then calls
' the base initializers. TaxCalc uses the selected status item's Tag to choose the table, finds
' the bracket for the taxable earnings, and takes earnings times the bracket rate minus the
' bracket's subtracted amount. TaxCalcDesc repeats that sum and records a text trace of it, and
' ViewTaxTables prints the brackets as "over ... but not over ..." lines.
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

Partial Public NotInheritable Class alteviaAR2501

  Inherits alteviaTaxObject

#Region "Static Components"
  Private Shared mTaxObjId As pbTaxObjId
  Private Shared mTaxObjName As String
  Private Shared mEffectiveDate As DateTime
  Private Shared mImplementationDate As DateTime
  ''' <summary>
  ''' Built once by the shared constructor and assigned to every instance in New. Only the employee
  ''' collection receives a description here; the employer one stays empty.
  ''' </summary>
  Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
  Private Shared mEmperTaxDecs As New alteviaTaxDescriptions

  Private Shared mDeftSupRate As Double
  Private Shared mBonusRate As Double
  Private Shared mBonusRateTip As String = ""

  ''' <summary>
  ''' Runs once, before the type is first used, so every instance is handed the single set of
  ''' descriptions that Init builds.
  ''' </summary>
  Shared Sub New()
    Init()
  End Sub

  Private Shared Sub Init()
    mTaxObjId = pbTaxObjId.AR
    mTaxObjName = "Arkansas"
    mEffectiveDate = DateChange.ChangeDate("1-1-2025")
    mImplementationDate = DateChange.ChangeDate("1-1-2025")
    ' The top rate of the W/H table. InitWH copies it into DeftRate and the Flat % default, so it
    ' is set first.
    mDeftSupRate = 0.039
    mBonusRate = 0.039
    InitWH()
    InitOtherTaxes()
  End Sub
#End Region

#Region "Demo/Testing"
#Region "W/H"
  ''' <summary>
  ''' mStdDed is the associated amount of the Normal status item and mStdAllow is the associated
  ''' value of the Allowances prompt. Neither is read by the calculation in this class.
  ''' </summary>
  Const mStdDed As Double = 2410
  Const mStdAllow As Double = 29

  Private Shared Sub InitWH()
    '****************************************************************
    '  For Withholding:
    '  State W/H is computed from a single W/H Table
    '****************************************************************

    Dim lpSingleAllowance As alteviaPrompt

    '****************************************************************
    '  State Definitions
    '****************************************************************
    Dim stateWHTaxDef As New alteviaTaxDefinition
    Dim stateWHTaxTable As alteviaTaxTable

    With stateWHTaxDef
      ' The bracket is computed, not read as a fixed amount: TaxCalc subtracts BaseTax from
      ' earnings times the bracket rate.
      .TaxRateType = pbTaxRateType.rtComputeBracket
      .Name = "W/H"
      .ReqWholeDollarRound = False                          '  VERY IMPORTANT
      .DeftRate = mDeftSupRate

      .PreTaxRec = New alteviaPreTaxRecognizer(True)
      .PreTaxRec.RecognizePlan(pbPreTaxType.HealthContribution) = True
      .PreTaxRec.RecognizePlan(pbPreTaxType.RetirementContribution) = True

      ' The key "N" must equal the Tag of the Normal status item, because TaxCalc fetches the
      ' table by that Tag.
      stateWHTaxTable = .TaxTables.Add("N")
      With stateWHTaxTable
        ' Rows go in from the highest starting amount down, and ViewTaxTables treats Item(j-1) as
        ' the upper limit of Item(j), so the order must stay descending. Every row from 92301 up
        ' uses 3.9%, and the subtracted amount drops by 10 for each row higher.
        .Add(95501, 87.4, 0.039)
        .Add(95401, 97.4, 0.039)
        .Add(95301, 107.4, 0.039)
        .Add(95201, 117.4, 0.039)
        .Add(95101, 127.4, 0.039)
        .Add(95001, 137.4, 0.039)
        .Add(94901, 147.4, 0.039)
        .Add(94801, 157.4, 0.039)
        .Add(94701, 167.4, 0.039)
        .Add(94601, 177.4, 0.039)
        .Add(94501, 187.4, 0.039)
        .Add(94301, 197.4, 0.039)
        .Add(94201, 207.4, 0.039)
        .Add(94101, 217.4, 0.039)
        .Add(94001, 227.4, 0.039)
        .Add(93901, 237.4, 0.039)
        .Add(93801, 247.4, 0.039)
        .Add(93701, 257.4, 0.039)
        .Add(93601, 267.4, 0.039)
        .Add(93501, 277.4, 0.039)
        .Add(93401, 287.4, 0.039)
        .Add(93301, 297.4, 0.039)
        .Add(93201, 307.4, 0.039)
        .Add(93101, 317.4, 0.039)
        .Add(93001, 327.4, 0.039)
        .Add(92901, 337.4, 0.039)
        .Add(92801, 347.4, 0.039)
        .Add(92701, 357.4, 0.039)
        .Add(92601, 367.4, 0.039)
        .Add(92501, 377.4, 0.039)
        .Add(92401, 387.4, 0.039)
        .Add(92301, 397.4, 0.039)
        ' At 25,700 this row gives 25,700 × 0.039 − 409.86 = 592.44. The 15,600 row gives 25,700 ×
        ' 0.034 − 281.37 = 592.43, so the two nearly meet at the boundary.
        .Add(25700, 409.86, 0.039)
        ' For 20,000 of taxable earnings in this bracket, the tax is 20,000 × 0.034 − 281.37 =
        ' 398.63.
        .Add(15600, 281.37, 0.034)
        .Add(10900, 218.97, 0.03)
        .Add(5500, 109.98, 0.02)

        ' The floor row: when the lookup lands here, the result is earnings × 0 − 0 = 0.
        .Add(0, 0, 0)
      End With
    End With

    '****************************************************************
    '  Employee Taxes
    '****************************************************************
    Dim stateWHEmpTaxDec As New alteviaTaxDescription

    With stateWHEmpTaxDec
      .ExcludeCode = pbExclude.WhStateTax
      .ShortName = "W/H"
      mEmpTaxDecs.Add(stateWHEmpTaxDec)
      .LongName = "Withholding Tax"
      .TaxDefinitions = New alteviaTaxDefinitions

      .TaxType = pbTaxType.W_H
      .TaxDefinitions.Add(stateWHTaxDef)

      Dim UIPromptsinTablePick As New alteviaPickList
      With UIPromptsinTablePick
        ' Tag "N" ties this choice to the table above. The L and X items get no tag.
        .Add("N", "Normal", mStdDed, "N")
        .Add("L", "L-Flat %")
        .Add("X", "Exempt")
      End With

      Dim UIPromptsinTable As New alteviaPrompt
      With UIPromptsinTable
        .PickList = UIPromptsinTablePick
        .Desc = "Status"
        .Type = pbPromptType.cpComboBox
        .ValueType = pbPromptValueType.vpString
        .DeftValue = "N"
      End With
      stateWHEmpTaxDec.UIPrompts.Add(UIPromptsinTable)

      lpSingleAllowance = New alteviaPrompt
      With lpSingleAllowance
        .Desc = "Allowances"
        .Type = pbPromptType.cpNumeric
        .SubType = pbPromptSubType.stNone
        .ValueType = pbPromptValueType.vpInteger
        .DeftValue = 0
        .AssocValue = mStdAllow
        ' The listed values X and L link Allowances to the Exempt and Flat % choices through the
        ' pwExcludeDependant rule.
        .PromptWhen = pbPromptWhen.pwExcludeDependant
        .DependentsOnPrompt = UIPromptsinTable
        .DependentsOnValuesArray = New ArrayList(2)
        .DependentsOnValuesArray.Add("X")
        .DependentsOnValuesArray.Add("L")
      End With
      stateWHEmpTaxDec.UIPrompts.Add(lpSingleAllowance)

      lpSingleAllowance = New alteviaPrompt
      With lpSingleAllowance
        .Desc = "Flat %"
        .Type = pbPromptType.cpPercentBox
        .ValueType = pbPromptValueType.vpRate
        ' Defaults to the same 3.9% top rate, and this prompt depends only on the L status.
        .DeftValue = mDeftSupRate
        .PromptWhen = pbPromptWhen.pwDependant
        .DependentsOnPrompt = UIPromptsinTable
        .DependentsOnValuesArray = New ArrayList(1)
        .DependentsOnValuesArray.Add("L")
      End With
      stateWHEmpTaxDec.UIPrompts.Add(lpSingleAllowance)

      lpSingleAllowance = New alteviaPrompt
      With lpSingleAllowance
        .Desc = "Added W/H"
        .Type = pbPromptType.cpInputBox
        .ValueType = pbPromptValueType.vpAmount
        .DeftValue = 0
      End With
      stateWHEmpTaxDec.UIPrompts.Add(lpSingleAllowance)

    End With

  End Sub

  Private Shared Sub InitOtherTaxes()

  End Sub
#End Region
#End Region

#Region "   New()"
  ''' <summary>
  ''' Copies the shared, once-built values into this instance's base fields. mDemoStatus "N" matches
  ''' the Status default.
  ''' </summary>
  Friend Sub New(ByVal IsDemo As Boolean)
    mIsDemo = IsDemo
    mDemoStatus = "N"

    MyBase.mImplementationDate = mImplementationDate
    MyBase.mTaxObjId = mTaxObjId
    MyBase.mTaxObjName = mTaxObjName
    MyBase.mEffectiveDate = mEffectiveDate

    MyBase.mEmpTaxDecs = mEmpTaxDecs
    MyBase.mEmperTaxDecs = mEmperTaxDecs
    MyBase.mDeftSupRate = mDeftSupRate

    MyBase.mBonusRate = mBonusRate
    MyBase.mBonusRateTip = mBonusRateTip

    mW4Link = "http://www.dfa.arkansas.gov/offices/incomeTax/withholding/Documents/AR4EC.pdf"
    mW4Name = "AR4EC"
    mTaxGuideLink = "http://www.dfa.arkansas.gov/offices/incomeTax/withholding/Documents/withholdTaxTables.pdf"
    mTaxGuideName = "Withholding Instructions"
    ' These run last, after every base field above is assigned. Moving them earlier would run them
    ' before those fields hold this state's values.
    InitEmpTaxes()
    InitEmperTaxes()
  End Sub
#End Region

#Region "Tax Calculation"
  Protected Overrides Sub TaxCalc(ByVal TheTax As alteviaTax)
    ' In description mode the work goes to CalcEmployeeWHTaxDesc, and no tax is computed here.
    If mDescCalc Then
      CalcEmployeeWHTaxDesc(TheTax)
      Return
    End If

    With TheTax
      ' The selected status item's Tag names the tax table; for Normal that is "N".
      Dim lpStatusPickListItem As alteviaCodeDescPair = .TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList.Item((.SelectedStatus))
      Dim lpTaxTable As alteviaTaxTable
      Dim lpTaxBracket As alteviaTaxBracket
      lpTaxTable = .SelectedDefinition.TaxTables(lpStatusPickListItem.Tag)
      lpTaxBracket = lpTaxTable.TaxBracket(.TaxableEarnings)
      ' Rounded to cents with halves away from zero. For example, 6,000 in the 2% bracket gives
      ' 120.00 − 109.98 = 10.02.
      .Tax = Math.Round((.TaxableEarnings * lpTaxBracket.TaxRate) - lpTaxBracket.BaseTax, 2, MidpointRounding.AwayFromZero)

    End With

  End Sub

  Protected Overrides Sub TaxCalcDesc(ByVal TheTax As alteviaTax)
    Dim lpCalcDesc As String = ""

    With TheTax
      Dim lpStatusPickListItem As alteviaCodeDescPair = .TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList.Item((.SelectedStatus))
      Dim lpTaxTable As alteviaTaxTable
      Dim lpTaxBracket As alteviaTaxBracket
      lpTaxTable = .SelectedDefinition.TaxTables(lpStatusPickListItem.Tag)
      lpTaxBracket = lpTaxTable.TaxBracket(.TaxableEarnings)
      ' kd1 is the product rounded on its own for display. .Tax is still computed from the
      ' unrounded product, so the printed subtraction can differ from .Tax by a cent.
      Dim kd1 As Double = Math.Round((.TaxableEarnings * lpTaxBracket.TaxRate), 2, MidpointRounding.AwayFromZero)

      .Tax = Math.Round((.TaxableEarnings * lpTaxBracket.TaxRate) - lpTaxBracket.BaseTax, 2, MidpointRounding.AwayFromZero)
      lpCalcDesc = String.Format("Tax: {0}% of {1:C} is {2:C} minus {3:C} is {4:C}", (lpTaxBracket.TaxRate * 100).ToString, .TaxableEarnings, kd1, lpTaxBracket.BaseTax, .Tax)
      .CalcDesc.Add(lpCalcDesc)
    End With

  End Sub
#End Region

#Region "Tax Tables"

  Public Overrides ReadOnly Property ViewTaxTables() As String()
    Get
      ' The output is the state name, then one line per adjacent pair of rows from lowest to
      ' highest, then one line for the top row.
      Dim lpCollection As New List(Of String)
      Dim lpTaxBracket1, lpTaxBracket2 As ITaxBracket
      Dim lpStr As String = "Arkansas"
      lpCollection.Add(lpStr)
      With EmployeeTaxes(0).SelectedDefinition.TaxTables
        Dim lpTaxTable As ITaxTable = .Item(0)
        ' With the 37 rows above, lc is 36, so the loop prints 36 ranged lines. The first is over
        ' 0 but not over 5,500.
        Dim lc As Integer = lpTaxTable.Count - 1
        Dim j As Integer
        For j = lc To 1 Step -1
          lpTaxBracket1 = lpTaxTable.Item(j)
          lpTaxBracket2 = lpTaxTable.Item(j - 1)
          lpStr = String.Format("Over-{0,13:C} but not over-{1,13:C} then the tax is {2,5}% of the amount minus {3,13:C}", lpTaxBracket1.StartingAmt, lpTaxBracket2.StartingAmt, lpTaxBracket1.TaxRate * 100, lpTaxBracket1.BaseTax)
          lpCollection.Add(lpStr)
        Next
        ' A space plus 26 dots spans the same 27 characters as " but not over-" plus a 13-wide
        ' amount, which keeps the columns aligned.
        Dim lps As String = StrDup(26, ".")
        lpTaxBracket1 = lpTaxTable.Item(0)
        lpStr = String.Format("Over-{0,13:C} {1} then the tax is {2,5}% of the amount minus {3,13:C}", lpTaxBracket1.StartingAmt, lps, lpTaxBracket1.TaxRate * 100, lpTaxBracket1.BaseTax)
        lpCollection.Add(lpStr)
      End With
      Return lpCollection.ToArray
    End Get
  End Property
#End Region

End Class
