' Builds a flat-rate withholding tax object. The shared constructor runs Init once; Init sets the
' 0.0495 rate and then builds one W/H description holding a single-bracket table and five prompts.
' Each instance copies those shared values into the base class fields, sets the demo status to N,
' and calls the base initializers. The class has no pre-tax override, so it makes no change to
' taxable earnings of its own.
Imports Altevia.TaxEngine.TaxObjects

Public NotInheritable Class alteviaIL2101
  Inherits alteviaTaxObject

#Region " Tax Object Initialization "

  ''' <summary>
  ''' Passed as the AssocValue of the Basic Allows (2375) and Added Allows (1000) check prompts.
  ''' </summary>
  Private Const mPerAllow As Double = 2375
  Private Const mDepAllow As Double = 1000

#Region " Common Tax Object Initialization "

  Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
  Private Shared mTaxObjName As String
  Private Shared mEffectiveDate As Date
  Private Shared mImplementationDate As Date
  Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
  Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
  Private Shared mDeftSupRate As Double
  Private Shared mBonusRate As Double
  Private Shared mBonusRateTip As String = ""

  Private Shared Sub Init()
    mTaxObjId = pbInterfaces2.pbTaxObjId.Illinois
    mTaxObjName = "Illinois"
    mEffectiveDate = DateChange.ChangeDate("1-1-2020")
    mImplementationDate = DateChange.ChangeDate("1-1-2020")
    mDeftSupRate = 0.0495
    mBonusRate = 0.0495
    mBonusRateTip = ""
    ' The rates are set before InitWH, because it reads mDeftSupRate for DeftRate, the only
    ' bracket's rate and the Flat % default.
    InitWH()
    InitOtherTaxes()
  End Sub

#End Region

#Region " Taxes and Prompts "

  Private Shared Sub InitWH()
    ' W/H
    ' ===
    Dim wh As New alteviaTaxDefinition
    With wh
      .TaxRateType = pbInterfaces2.pbTaxRateType.Flat
      .Name = "W/H"
      ' Unlike a whole-dollar-rounded table, this flat result keeps its cents.
      .ReqWholeDollarRound = False
      .DeftRate = mDeftSupRate
      .PreTaxRec = New alteviaPreTaxRecognizer(True)
      ' Four plan types are flagged here, including Health and Medical.
      .PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.Health) = True
      .PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.Medical) = True
      .PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.RothFringe) = True
      .PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.Fringe) = True
      ' Starts the table set from a new, empty collection before adding N.
      .TaxTables = New alteviaTaxTables
      Dim t As alteviaTaxTable
      Dim b As alteviaTaxBracket

      t = .TaxTables.Add("N")
      ' A single bracket from 0 at 0.0495, so every amount falls in it. For example, 1,000 at that
      ' rate gives 49.50.
      b = t.Add(0, 0, mDeftSupRate)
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

      ' Status
      Dim p As alteviaPrompt
      Dim pl As New alteviaPickList
      pl.Add("N", "Normal")
      pl.Add("L", "L-Flat %")
      pl.Add("X", "Exempt")
      p = New alteviaPrompt
      ' Alias for the Status prompt, kept because p is reassigned for each later prompt that
      ' depends on it.
      Dim taxStatusPrompt As alteviaPrompt = p
      .UIPrompts.Add(p)
      With p
        .PickList = pl
        .Desc = "Status"
        .Type = pbInterfaces2.pbPromptType.SingleChoice
        .ValueType = pbInterfaces2.pbPromptValueType.CodeOnly
        .DeftValue = "N"
      End With

      ' Basic Allows
      p = New alteviaPrompt
      .UIPrompts.Add(p)
      With p
        .Desc = "Basic Allows"
        .Type = pbInterfaces2.pbPromptType.YesOrNo
        .SubType = pbInterfaces2.pbPromptSubType.Check
        .ValueType = pbInterfaces2.pbPromptValueType.DolSep
        .AssocValue = mPerAllow
        .PromptWhen = pbInterfaces2.pbPromptWhen.Other
        ' Both allowance prompts name the Status prompt with the codes X and L. Flat % is tied
        ' only to L.
        .DependentsOnPrompt = taxStatusPrompt
        .DependentsOnValuesArray = New ArrayList(2)
        .DependentsOnValuesArray.Add("X")
        .DependentsOnValuesArray.Add("L")
      End With

      ' Added Allows
      p = New alteviaPrompt
      .UIPrompts.Add(p)
      With p
        .Desc = "Added Allows"
        .Type = pbInterfaces2.pbPromptType.YesOrNo
        .SubType = pbInterfaces2.pbPromptSubType.Check
        .ValueType = pbInterfaces2.pbPromptValueType.DolSep
        .AssocValue = mDepAllow
        .PromptWhen = pbInterfaces2.pbPromptWhen.Other
        .DependentsOnPrompt = taxStatusPrompt
        .DependentsOnValuesArray = New ArrayList(2)
        .DependentsOnValuesArray.Add("X")
        .DependentsOnValuesArray.Add("L")
      End With

      ' Flat %
      p = New alteviaPrompt
      .UIPrompts.Add(p)
      With p
        .Desc = "Flat %"
        .Type = pbInterfaces2.pbPromptType.TextData
        .ValueType = pbInterfaces2.pbPromptValueType.Percent
        .DeftValue = mDeftSupRate
        .PromptWhen = pbInterfaces2.pbPromptWhen.AllOtherTax
        .DependentsOnPrompt = taxStatusPrompt
        .DependentsOnValuesArray = New ArrayList(1)
        .DependentsOnValuesArray.Add("L")
      End With

      ' Added W/H
      p = New alteviaPrompt
      .UIPrompts.Add(p)
      With p
        .Desc = "Added W/H"
        .Type = pbInterfaces2.pbPromptType.NumericData
        .ValueType = pbInterfaces2.pbPromptValueType.Dollars
        ' Free-entry dollar amount with no dependency on Status.
        .DeftValue = 0
      End With

    End With

  End Sub

  Private Shared Sub InitOtherTaxes()
  End Sub

#End Region

#End Region

#Region  " Constructors "

  Shared Sub New()
    Init()
  End Sub

  Friend Sub New(ByVal IsDemo As Boolean)
    mIsDemo = IsDemo
    ' "N" matches both the Status prompt's default and the key of the only tax table.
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
    MyBase.mDeftSupRate = mDeftSupRate
    MyBase.mBonusRate = mBonusRate
    MyBase.mBonusRateTip = mBonusRateTip
    mW4Link = "http://tax.illinois.gov/taxforms/withholding/il-w-4.pdf"
    mW4Name = "IL-W-4"
    mTaxGuideLink = "http://tax.illinois.gov/TaxForms/Withholding/2018-IL-700-T.pdf"
    mTaxGuideName = "Booklet IL-700-T"
    ' Runs last, after every base field above has been filled from the shared values.
    Me.InitEmpTaxes()
    Me.InitEmperTaxes()
  End Sub

#End Region

End Class
