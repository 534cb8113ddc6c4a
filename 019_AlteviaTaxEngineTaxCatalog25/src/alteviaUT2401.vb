' Defines Utah withholding as a sealed tax object with a flat 4.55% W/H rate in two one-row tables
' keyed "S" and "M". PostTaxCredits then lowers the tax by a credit that phases out as earnings
' rise. The shared constructor runs Init, which sets the identity and dates; Init then calls
' InitWH, which builds the definition and the Status, Flat % and Added W/H prompts. Each instance
' copies the shared values into the base and sets guide and form details before the base tax setup
' runs. PostTaxCreditsDesc repeats the credit arithmetic while writing each step to CalcDesc.
' Option Compare Text makes the Select Case checks on status codes case-insensitive.
Option Compare Text

Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2

Public NotInheritable Class alteviaUT2401
  Inherits alteviaTaxObject
  Private Shared mTaxObjId As pbTaxObjId
  Private Shared mTaxObjName As String
  Private Shared mEffectiveDate As Date
  Private Shared mImplementationDate As Date

  Private Shared mEmpTaxDecs As alteviaTaxDescriptions = New alteviaTaxDescriptions
  Private Shared mEmperTaxDecs As alteviaTaxDescriptions = New alteviaTaxDescriptions

  Private Shared mDeftSupRate As Double
  Private Shared mBonusRate As Double
  Private Shared mBonusRateTip As String = ""

  Shared Sub New()
    Init()
  End Sub

  Private Shared Sub InitWH()
    Dim W As alteviaTaxDefinition
    Dim Tb As alteviaTaxTable
    Dim Br As alteviaTaxBracket

    W = New alteviaTaxDefinition
    W.TaxRateType = pbTaxRateType.TtlWagesHours
    W.Name = "W/H"
    W.ReqWholeDollarRound = False
    W.DeftRate = mDeftSupRate

    'Taxable Preketax plans
    W.PreTaxRec = New alteviaPreTaxRecognizer(True)
    W.PreTaxRec.RecognizePlan(pbPreTaxType.Deductible125) = True
    W.PreTaxRec.RecognizePlan(pbPreTaxType.Deductible401k) = True

    ' The single and married tables hold the same one row, 0.0455 from 0; the two statuses differ
    ' in PostTaxCredits.
    Tb = W.TaxTables.Add("S")
    Br = Tb.Add(0, 0.0, 0.0455)

    Tb = W.TaxTables.Add("M")
    Br = Tb.Add(0, 0.0, 0.0455)

    Dim D As New alteviaTaxDescription
    D.ExcludeCode = pbExclude.Income
    D.ShortName = "W/H"
    mEmpTaxDecs.Add(D)

    D.LongName = "Withholding Tax"
    D.TaxDefinitions = New alteviaTaxDefinitions
    D.TaxType = pbTaxType.WithHolding
    D.TaxDefinitions.Add(W)

    Dim P As New alteviaPickList
    P.Add("S", "Single")
    P.Add("M", "Married")
    P.Add("L", "L-Flat %")
    P.Add("X", "Exempt")

    Dim Status As New alteviaPrompt
    Status.PickList = P
    Status.Desc = "Status"
    Status.Type = pbPromptType.SelectFromList
    Status.ValueType = pbPromptValueType.Text
    ' Married is the default status, which selects the larger 880 credit in PostTaxCredits.
    Status.DeftValue = "M"

    D.UIPrompts.Add(Status)

    Dim FlatRat As New alteviaPrompt
    FlatRat = New alteviaPrompt
    FlatRat.Desc = "Flat %"
    FlatRat.Type = pbPromptType.PercentOfTaxableEarnings
    FlatRat.ValueType = pbPromptValueType.Percent
    FlatRat.DeftValue = mDeftSupRate
    FlatRat.PromptWhen = pbPromptWhen.Postfica
    FlatRat.DependentsOnPrompt = Status
    FlatRat.DependentsOnValuesArray = New ArrayList(1)
    FlatRat.DependentsOnValuesArray.Add("L")

    D.UIPrompts.Add(FlatRat)

    Dim Addtnl As New alteviaPrompt
    Addtnl.Desc = "Added W/H"
    Addtnl.Type = pbPromptType.EveryFrequency
    Addtnl.ValueType = pbPromptValueType.Money
    Addtnl.DeftValue = 0

    D.UIPrompts.Add(Addtnl)

  End Sub

  Private Shared Sub InitOtherTaxes()
  End Sub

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

    mTaxGuideLink = "http://tax.utah.gov/forms/pubs/pub-14.pdf"
    mTaxGuideName = "Publication 14"
    mW4Name = "W-4"
    mW4Link = "http://www.irs.gov/pub/irs-pdf/fw4.pdf"

    Me.InitEmpTaxes()
    Me.InitEmperTaxes()
  End Sub

  Private Shared Sub Init()

    mTaxObjId = pbTaxObjId.Utah
    mTaxObjName = "Utah"
    mEffectiveDate = DateChange.ChangeDate("1-1-2008")
    mImplementationDate = DateChange.ChangeDate("1-1-2009")
    InitWH()
    InitOtherTaxes()

  End Sub


  Protected Overrides Sub PostTaxCredits(ByVal TheTax As alteviaTax)
    Dim BaseCredit As Double
    Dim TxblEarnLimit As Double
    Dim CreditReduction As Double
    Dim CreditWithReduction As Double
    Dim BaseTax As Double = 0.013
    Dim Exem As Double
    Dim ExemVal As alteviaCodeDescPair
    Dim Status As String

    With TheTax
      Exem = .PromptValues(1)
      ' The status code comes from the pick-list entry selected on the prompt at MaritalIndex, not
      ' from a prompt value.
      ExemVal = .TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)


      Status = ExemVal.Code
      ' Any code other than the four listed leaves the limit and base credit at 0, so the credit
      ' is 0 and the tax is unchanged.
      Select Case Status
        Case "X"
          'exempt
          Exit Sub
        ' Flat-percent filers, like exempt ones, get no credit.
        Case "L"
          Exit Sub
        Case "S"
          TxblEarnLimit = 8826
          BaseCredit = 440
        Case "M"
          TxblEarnLimit = 17652
          BaseCredit = 880
      End Select

      'Taxable Earnings more then base limit
      CreditReduction = Math.Max(0, .TaxableEarnings - TxblEarnLimit)
      ' Example for Single with 30,000 taxable: the excess is 21,174, and 21,174 × 0.013 =
      ' 275.262, rounded to 275.26, so the credit is 440 − 275.26 = 164.74. The credit reaches 0
      ' near 42,672 taxable for Single and near 85,344 for Married.
      CreditReduction *= BaseTax
      ' Rounding to cents before subtracting keeps this result equal to the figure
      ' PostTaxCreditsDesc prints.
      CreditReduction = Math.Round(CreditReduction, 2, MidpointRounding.AwayFromZero)
      CreditWithReduction = Math.Max(0, BaseCredit - CreditReduction)

      .Tax -= CreditWithReduction

      ' A credit larger than the tax never turns the tax negative.
      If .Tax < 0 Then .Tax = 0
    End With
  End Sub

  '12/16/2009
  Protected Overrides Sub PostTaxCreditsDesc(ByVal TheTax As alteviaTax)
    Dim BaseCredit As Double
    Dim TxblEarnLimit As Double
    Dim CreditReduction As Double
    Dim CreditWithReduction As Double
    Dim S As String
    Dim BaseTax As Double = 0.013
    Dim ExemVal As alteviaCodeDescPair
    Dim Status As String
    Dim OriginalTax As Double

    With TheTax
      ' Reads the status the same way as PostTaxCredits. The limits and base credits below have to
      ' match those there, or the description will not match the tax.
      ExemVal = .TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)

      Status = ExemVal.Code
      Select Case Status
        Case "X"
          'exempt
          Exit Sub
        Case "L"
          Exit Sub
        Case "S"
          TxblEarnLimit = 8826
          BaseCredit = 440
        Case "M"
          TxblEarnLimit = 17652
          BaseCredit = 880
      End Select
      S = String.Format("Post tax base credit for {0} is {1:C}", ExemVal.Desc, BaseCredit)
      .CalcDesc.Add(S)

      'Taxable Earnings more then base limit
      CreditReduction = Math.Max(0, .TaxableEarnings - TxblEarnLimit)
      ' At or under the limit the full base credit applies, for example 440 for Single at 8,000
      ' taxable.
      If (CreditReduction <= 0) Then
        'Taxable not more then base limit
        S = String.Format("TaxableEarnings earnings of {0:C} is below wage base of {1:C}. Post tax credit is {2:C}",
          .TaxableEarnings, TxblEarnLimit, BaseCredit)
        .CalcDesc.Add(S)
        CreditWithReduction = BaseCredit
      Else
        CreditReduction = Math.Max(0.0, .TaxableEarnings - TxblEarnLimit)
        CreditReduction *= BaseTax
        CreditReduction = Math.Round(CreditReduction, 2, MidpointRounding.AwayFromZero)

        S = String.Format("Reduction to credit is 1.3% of ({0:C} - {1:C}) is {2:C}",
                                    .TaxableEarnings, TxblEarnLimit, CreditReduction)
        .CalcDesc.Add(S)

        CreditWithReduction = Math.Max(0D, BaseCredit - CreditReduction)
        S = String.Format("Credit of {0:C} reduced by {1:C} is {2:C}", BaseCredit, CreditReduction, CreditWithReduction)
        .CalcDesc.Add(S)
      End If

      ' The tax line is written only when some credit remains. Like PostTaxCredits, this method
      ' itself lowers .Tax and floors it at 0.
      If CreditWithReduction > 0 Then
        OriginalTax = .Tax
        .Tax -= CreditWithReduction
        If .Tax < 0 Then .Tax = 0
        S = String.Format("Tax of {0:C} reduced by credit of {1:C} is {2:C}", OriginalTax, CreditWithReduction, .Tax)

        .CalcDesc.Add(S)
      End If


    End With
  End Sub

End Class
