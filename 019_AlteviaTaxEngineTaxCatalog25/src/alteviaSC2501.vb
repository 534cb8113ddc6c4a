' Defines South Carolina withholding as a sealed tax object. The shared constructor sets the
' identity, the dates and the 6.2% default and bonus rates. It then has InitWH build one W/H
' definition with a three-row table keyed "N", plus prompts for status (N, L or X), exemptions,
' flat percent and added withholding. Each instance copies these values into the base and sets
' guide and form details before the base tax setup runs. StandardExemption trims taxable earnings
' by a capped 10%, and StandardExemptionDesc repeats that arithmetic in words.
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2

Partial Public NotInheritable Class alteviaSC2501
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
  Private Shared mFedTaxAmtsNeeded As Boolean


  Shared Sub New()
    Init()
  End Sub

  Private Shared Sub Init()
    mTaxObjId = pbTaxObjId.pbSC
    mTaxObjName = "South Carolina"
    mEffectiveDate = DateChange.ChangeDate("1-1-2025")
    mImplementationDate = DateChange.ChangeDate("1-1-2025")
    ' The default flat rate is the top bracket rate of the W/H table; InitWH reads it.
    mDeftSupRate = 0.062
    mBonusRate = 0.062
    mBonusRateTip = ""
    ' If these calls came before the two rate assignments, DeftRate and the Flat % default would
    ' both be built from 0.
    InitWH()
    InitOtherTaxes()
  End Sub

  Private Shared Sub InitWH()
    Dim W As alteviaTaxDefinition
    Dim Tb As alteviaTaxTable
    Dim Br As alteviaTaxBracket

    W = New alteviaTaxDefinition
    W.TaxRateType = pbTaxRateType.PercentOfTaxableEarnings
    W.Name = "W/H"
    W.ReqWholeDollarRound = False
    W.DeftRate = mDeftSupRate

    'Taxable Preketax plans
    W.PreTaxRec = New alteviaPreTaxRecognizer(True)
    W.PreTaxRec.RecognizePlan(pbPreTaxType.Deductible125) = True
    W.PreTaxRec.RecognizePlan(pbPreTaxType.Deductible401k) = True

    'For SC W-4 filers
    Tb = W.TaxTables.Add("N")
    ' Thresholds are listed highest first. 428.1 equals 3% of the 14,270 span between 3,560 and
    ' 17,830, which is what the 3% row below yields in full.
    Br = Tb.Add(17830, 428.1, 0.062)
    Br = Tb.Add(3560, 0.0, 0.03)
    Br = Tb.Add(0, 0, 0)

    Dim D As New alteviaTaxDescription
    D.ExcludeCode = pbExclude.Income
    D.ShortName = "W/H"
    mEmpTaxDecs.Add(D)

    D.LongName = "Withholding Tax"
    D.TaxDefinitions = New alteviaTaxDefinitions
    D.TaxType = pbTaxType.WithHolding
    D.TaxDefinitions.Add(W)

    Dim P As New alteviaPickList
    P.Add("N", "Normal")
    P.Add("L", "L-Flat %")
    P.Add("X", "Exempt")

    Dim Status As New alteviaPrompt
    Status.PickList = P
    Status.Desc = "Status"
    Status.Type = pbPromptType.SelectFromList
    Status.ValueType = pbPromptValueType.Text
    Status.DeftValue = "N"

    D.UIPrompts.Add(Status)

    Dim Exem As New alteviaPrompt
    Exem.Desc = "Exemptions"
    Exem.Type = pbPromptType.NonBlankExceptionText
    Exem.SubType = pbPromptSubType.noLessThan
    Exem.ValueType = pbPromptValueType.Int
    Exem.DeftValue = 0
    ' mStdAllow is a class constant declared further down. It is used only here, as this prompt's
    ' associated value, and takes no part in StandardExemption.
    Exem.AssocValue = mStdAllow
    Exem.PromptWhen = pbPromptWhen.StandardExemption
    Exem.DependentsOnPrompt = Status
    ' The Exemptions prompt is tied to Status for the codes X and L; Flat % below is tied to L
    ' alone.
    Exem.DependentsOnValuesArray = New ArrayList(2)
    Exem.DependentsOnValuesArray.Add("X")
    Exem.DependentsOnValuesArray.Add("L")

    D.UIPrompts.Add(Exem)

    Dim FlatRat As New alteviaPrompt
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
    MyBase.mFedTaxAmtsNeeded = mFedTaxAmtsNeeded

    mTaxGuideLink = "https://dor.sc.gov/forms-site/Forms/WH1603F_2023.pdf"
    mTaxGuideName = "Withholding Guide"
    mW4Name = "SCW4"
    mW4Link = "https://dor.sc.gov/forms-site/Forms/SCW4_2023.pdf"

    Me.InitEmpTaxes()
    Me.InitEmperTaxes()

  End Sub


  Private Const mStdAllow As Double = 4860
  ''' <summary>
  ''' Caps the standard deduction in both StandardExemption and StandardExemptionDesc.
  ''' </summary>
  Private Const mMaxStdExempt As Double = 7300

  Protected Overrides Sub StandardExemption(ByVal TheTax As alteviaTax)
    Dim StdDed As Double
    Dim MaxStdDed As Double = mMaxStdExempt
    Dim Exem As Double

    With TheTax
      ' Only whether the exemptions value is zero matters, so 1 and 5 give the same deduction.
      ' With 50,000 taxable the deduction is 5,000, leaving 45,000; with 90,000 it is 9,000,
      ' capped to 7,300, leaving 82,700.
      Exem = .PromptValues(1)
      StdDed = 0.1 * .TaxableEarnings
      If Exem = 0 Then
        StdDed = 0
      ElseIf StdDed > MaxStdDed Then
        StdDed = MaxStdDed
      End If
      .TaxableEarnings -= StdDed
    End With

  End Sub

  Protected Overrides Sub StandardExemptionDesc(ByVal TheTax As alteviaTax)
    Dim S As String

    Dim StdDed As Double
    Dim MaxStdDed As Double = mMaxStdExempt
    Dim Exem As Double
    Dim Te As Double

    With TheTax
      ' Same arithmetic as StandardExemption, plus a CalcDesc line for each branch, so a change to
      ' one has to be made to the other.
      Exem = .PromptValues(1)
      StdDed = 0.1 * .TaxableEarnings
      If Exem = 0 Then
        S = "Claiming 0 exemptions, standard deduction is $0.00"
        .CalcDesc.Add(S)
      Else
        If StdDed > MaxStdDed Then
          StdDed = MaxStdDed
          S = String.Format("10% of annualized earnings is greater then {0:C}, standard deduction is {1:C}", MaxStdDed, MaxStdDed)
          .CalcDesc.Add(S)
        Else
          S = String.Format("Standard deduction is 10% of annualized earnings; {0:C}", StdDed)
          .CalcDesc.Add(S)
        End If

        ' A Double used as a condition is true when it is nonzero, so the reduction line is
        ' written only when the deduction is above 0, which excludes zero earnings.
        If StdDed Then
          Te = .TaxableEarnings
          .TaxableEarnings -= StdDed
          S = String.Format("{0:N2} reduced by standard deduction of {1:N2} is {2:C}", Te, StdDed, .TaxableEarnings)
          .CalcDesc.Add(S)
        End If

      End If
    End With
  End Sub

End Class
