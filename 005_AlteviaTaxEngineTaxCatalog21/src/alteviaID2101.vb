' Builds a withholding tax object whose shared setup runs once, from the shared constructor, and
' produces one W/H tax description with two bracket tables (S and M) and four prompts. Each
' instance copies that shared setup into the base class fields, then calls the base initializers.
' During a calculation, the overridden pre-tax hook raises taxable earnings for status N by an
' amount chosen from the pay period. In description mode the hook also records a sentence
' explaining that change. Option Compare Text makes the status-code tests such as Code = "N"
' case-insensitive.
Option Compare Text

Imports Altevia.TaxEngine.TaxObjects

Partial Public NotInheritable Class alteviaID2101
  Inherits alteviaTaxObject

#Region " Tax Object Initialization "

#Region " Common Tax Object Initialization "

  ''' <summary>
  ''' Init fills these shared fields once, and each instance constructor copies them into the
  ''' same-named base fields.
  ''' </summary>
  Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
  Private Shared mTaxObjName As String
  Private Shared mEffectiveDate As Date
  Private Shared mImplementationDate As Date
  Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
  Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
  Private Shared mDeftSupRate As Double
  Private Shared mBonusRate As Double
  Private Shared mBonusRateTip As String = ""

#End Region

#Region " Init Statements  "

  ''' <summary>
  ''' Passed as AssocValue of the Qualifying Children prompt.
  ''' </summary>
  Private Const mStdAllow As Double = 3154
  ''' <summary>
  ''' Fallback adjustment for every pay period other than biweekly (884) and semimonthly (858);
  ''' GetNRAWageAdjustment makes that choice.
  ''' </summary>
  Private Const NRAWageAdjustment As Double = 864

  Private Shared Sub Init()
    mTaxObjId = pbInterfaces2.pbTaxObjId.pbID
    mTaxObjName = "Idaho"
    ' Revision 2021-B of Selector21: Idaho W/H tables from 7/1/2021.
    mEffectiveDate = DateChange.ChangeDate("7-1-2021")
    mImplementationDate = DateChange.ChangeDate("7-1-2021")
    ' The top rate of both tables; also the definition's DeftRate and the Flat % default.
    mDeftSupRate = 0.065
    mBonusRate = 0.065
    mBonusRateTip = ""
    ' InitWH reads mDeftSupRate for the definition's DeftRate and the Flat % default. The rates
    ' must be set first, or both would stay 0.
    InitWH()
    InitOtherTaxes()
  End Sub

#End Region 'Init Statements

#Region " Taxes and Prompts "

#Region " W/H "

  Private Shared Sub InitWH()
    Dim wh As New alteviaTaxDefinition
    With wh
      .TaxRateType = pbInterfaces2.pbTaxRateType.Regular
      .Name = "W/H"
      .ReqWholeDollarRound = True
      .DeftRate = mDeftSupRate
      .PreTaxRec = New alteviaPreTaxRecognizer(True)
      .PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.RothFringe) = True
      .PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.Fringe) = True
      Dim t As alteviaTaxTable
      Dim b As alteviaTaxBracket
      t = .TaxTables.Add("S")
      ' The figures chain from the bottom up: each bracket's second value is the one below plus
      ' that bracket's rate times the gap. For example, 16 + 0.031 × (17313 − 14138) ≈ 114, and
      ' 114 + 0.045 × (18901 − 17313) ≈ 185.
      b = t.Add(20489, 272, 0.065)
      b = t.Add(18901, 185, 0.055)
      b = t.Add(17313, 114, 0.045)
      b = t.Add(14138, 16, 0.031)
      b = t.Add(12550, 0, 0.01)
      b = t.Add(0, 0, 0)

      t = .TaxTables.Add("M")
      ' The Married bounds are twice the Single ones (25100 = 2 × 12550, 40978 = 2 × 20489), and
      ' the second values are about double as well.
      b = t.Add(40978, 547, 0.065)
      b = t.Add(37802, 372, 0.055)
      b = t.Add(34626, 229, 0.045)
      b = t.Add(28276, 32, 0.031)
      b = t.Add(25100, 0, 0.01)
      b = t.Add(0, 0, 0)
    End With
    Dim taxDesc As New alteviaTaxDescription
    With taxDesc
      .ExcludeCode = pbInterfaces2.pbExclude.Tax
      .ShortName = "W/H"
      mEmpTaxDecs.Add(taxDesc)
      .LongName = "Withholding Tax"
      .TaxDefinitions = New alteviaTaxDefinitions
      .TaxType = pbInterfaces2.pbTaxType.WH
      .TaxDefinitions.Add(wh)

      Dim pl As New alteviaPickList
      pl.Add("S", "Single/HofH")
      pl.Add("M", "Married")
      ' Only S and M get tables. The N entry passes 0 and "S" as extra arguments.
      pl.Add("N", "NR-Alien", 0, "S")
      pl.Add("L", "L-Flat %")
      pl.Add("X", "Exempt")
      Dim p As New alteviaPrompt
      ' Keeps a handle on the Status prompt after p is reused, so that the later prompts can name
      ' it as DependentsOnPrompt.
      Dim taxStatusPrompt As alteviaPrompt = p
      With p
        .PickList = pl
        .Desc = "Status"
        .Type = pbInterfaces2.pbPromptType.SingleChoice
        .ValueType = pbInterfaces2.pbPromptValueType.CodeOnly
        .DeftValue = "M"
      End With
      .UIPrompts.Add(p)

      p = New alteviaPrompt
      .UIPrompts.Add(p)
      With p
        .Desc = "Qualifying Children"
        .Type = pbInterfaces2.pbPromptType.YesOrNo
        .SubType = pbInterfaces2.pbPromptSubType.Check
        .ValueType = pbInterfaces2.pbPromptValueType.DolSep
        .DeftValue = 0
        ' The check prompt carries the 3154 amount and is tied to the Status prompt through the
        ' codes X, N and L.
        .AssocValue = mStdAllow
        .PromptWhen = pbInterfaces2.pbPromptWhen.Other
        .DependentsOnPrompt = taxStatusPrompt
        .DependentsOnValuesArray = New ArrayList(3)
        .DependentsOnValuesArray.Add("X")
        .DependentsOnValuesArray.Add("N")
        .DependentsOnValuesArray.Add("L")
      End With

      p = New alteviaPrompt
      .UIPrompts.Add(p)
      With p
        .Desc = "Flat %"
        .Type = pbInterfaces2.pbPromptType.TextData
        .ValueType = pbInterfaces2.pbPromptValueType.Percent
        .DeftValue = mDeftSupRate
        ' The default equals the 0.065 top rate, and the prompt is tied only to status L.
        .PromptWhen = pbInterfaces2.pbPromptWhen.AllOtherTax
        .DependentsOnPrompt = taxStatusPrompt
        .DependentsOnValuesArray = New ArrayList(1)
        .DependentsOnValuesArray.Add("L")
      End With

      p = New alteviaPrompt
      .UIPrompts.Add(p)
      With p
        .Desc = "Added W/H"
        .Type = pbInterfaces2.pbPromptType.NumericData
        .ValueType = pbInterfaces2.pbPromptValueType.Dollars
        .DeftValue = 0
      End With

    End With
  End Sub
#End Region

  Private Shared Sub InitOtherTaxes()
  End Sub

#End Region

#End Region

#Region " Constructors "

  Shared Sub New()
    Init()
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
    mTaxGuideLink = "https://tax.idaho.gov/pubs/EPB00006_04-27-2018.pdf"
    mTaxGuideName = "Withholding Tax Guide"
    mW4Name = "W-4"
    mW4Link = "http://www.irs.gov/pub/irs-pdf/fw4.pdf"
    Me.InitEmpTaxes()
    Me.InitEmperTaxes()
  End Sub

#End Region

#Region " Methods "

  Protected Overrides Sub OtherPreTaxCredit(ByVal TheTax As alteviaTax)
    ' In description mode the Desc variant applies the adjustment itself. Exiting here keeps the
    ' amount from being added twice.
    If mDescCalc Then
      Me.OtherPreTaxCreditDesc(TheTax)
      Exit Sub
    End If
    With TheTax
      Dim p As alteviaPrompt = .TaxDescription.UIPrompts(.TaxDescription.MaritalIndex)
      ' The code comes from the pick list of the prompt at MaritalIndex, picked by SelectedStatus.
      ' Any status other than N leaves TaxableEarnings unchanged.
      Dim statusCode As alteviaCodeDescPair = p.PickList(.SelectedStatus)
      If statusCode.Code = "N" Then
        .TaxableEarnings += Me.GetNRAWageAdjustment
      End If
    End With
  End Sub

  Protected Overrides Sub OtherPreTaxCreditDesc(ByVal TheTax As alteviaTax)
    Dim amountDesc As String = ""
    Dim WagesWereIncreased As Double = 0
    With TheTax
      Dim p As alteviaPrompt = .TaxDescription.UIPrompts(.TaxDescription.MaritalIndex)
      Dim statusCode As alteviaCodeDescPair = p.PickList(.SelectedStatus)
      If statusCode.Code = "N" Then
        ' Captured before the increment so that the message can show the earnings both before and
        ' after.
        Dim wagesPriorToInc As Double = .TaxableEarnings
        WagesWereIncreased = Me.GetNRAWageAdjustment
        .TaxableEarnings += Me.GetNRAWageAdjustment
        ' {0:C} formats with the current culture's currency. For example, 1,000 semimonthly
        ' becomes 1,858.
        amountDesc = String.Format("For NR-Alien: adding {0:C} to adjusted earnings of {1:C} to get total taxable earnings of {2:C}.", _
          WagesWereIncreased, wagesPriorToInc, .TaxableEarnings)
        .CalcDesc.Add(amountDesc)
      End If
    End With

  End Sub

  Private Function GetNRAWageAdjustment() As Double
    ' The amount depends only on the pay period, so the two calls in the Desc method return the
    ' same value. Biweekly gives 884, semimonthly gives 858, and any other period gives 864.
    Select Case mPayPeriodMgr.Period
      Case pbInterfaces2.pbPeriodWorked.Biweekly
        Return 884
      Case pbInterfaces2.pbPeriodWorked.Semimonthly
        Return 858
      Case Else
        Return NRAWageAdjustment
    End Select
  End Function

#End Region 'Methods

End Class
