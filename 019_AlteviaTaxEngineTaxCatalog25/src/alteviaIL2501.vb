' Builds the Illinois withholding catalog once per type. The shared constructor calls Init, which
' sets the identity, the effective and implementation dates and the default supplemental and bonus
' rates. InitWH then adds one employee withholding description with its rate table and input
' prompts. InitOtherTaxes adds nothing and no employer tax is defined, so the employer description
' pool stays empty. Each instance made through the Friend constructor pushes these shared values
' into the base fields before calling the base initializers, and the shared constructor ensures
' the shared setup finishes before any instance exists.
Option Compare Text
Option Strict On
Option Explicit On 

Public NotInheritable Class alteviaIL2501
  Inherits TaxObjects.alteviaTaxObject
#Region " Tax Object, Tax Authority and Tax Definition"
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
  ''' Amount carried by each Line #1 allowance through the prompt's AssocValue; two allowances pair
  ''' with 2 × 2,850 = 5,700.
  ''' </summary>
  Private Const mPerAllow As Double = 2850.0#
  Private Const mDepAllow As Double = 1000.0#
#End Region
  Shared Sub New()
    Init()
  End Sub
  Private Shared Sub Init()
    mTaxObjId = pbInterfaces2.pbTaxObjId.Illinois
    mTaxObjName = "Illinois"
    mEffectiveDate = DateChange.ChangeDate("1-1-2025")
    mImplementationDate = DateChange.ChangeDate("1-13-2025")

    ' The default rate also becomes the table N rate and the Flat % prompt default, so changing it
    ' moves all three; mBonusRate is a separate literal and must be changed on its own.
    mDeftSupRate = 0.0495
    mBonusRate = 0.0495
    mBonusRateTip = ""

    InitWH()
    InitOtherTaxes()
  End Sub

#Region " Withholding "
  Private Shared Sub InitWH()
    Dim LinkPrompt As TaxObjects.alteviaPrompt
    Dim NewPrompt As TaxObjects.alteviaPrompt
    Dim AvailableStatus As TaxObjects.alteviaPickList

    '
    'Add Withholding tax to the pool of employee paid taxes
    Dim TaxDef As New TaxObjects.alteviaTaxDefinition()
    TaxDef.TaxRateType = pbInterfaces2.pbTaxRateType.Table ' Wage Bracket Table Rate Specification
    TaxDef.Name = "W/H"
    TaxDef.ReqWholeDollarRound = False
    TaxDef.DeftRate = mDeftSupRate
    ' Marks the 401(k), 403(b), 457 and 414 plan types as recognized for this withholding tax.
    TaxDef.PreTaxRec = New TaxObjects.alteviaPreTaxRecognizer(True)
    With TaxDef.PreTaxRec
      .RecognizePlan(pbInterfaces2.pbPreTaxType.IRC401k) = True
      .RecognizePlan(pbInterfaces2.pbPreTaxType.IRC403b) = True
      .RecognizePlan(pbInterfaces2.pbPreTaxType.IRC457) = True
      .RecognizePlan(pbInterfaces2.pbPreTaxType.IRC414) = True
    End With
    TaxDef.TaxTables = New TaxObjects.alteviaTaxTables
    ' Table key N matches the Normal status code in the pick list below, and it holds one bracket
    ' carrying the default rate.
    With TaxDef.TaxTables.Add("N")
      .Add(0D, 0D, mDeftSupRate)
    End With
    '
    Dim TaxDec As New TaxObjects.alteviaTaxDescription()
    TaxDec.ExcludeCode = pbInterfaces2.pbExclude.WH
    TaxDec.ShortName = "W/H"
    ' The description joins the shared pool while still empty; the With block below fills in that
    ' same object.
    mEmpTaxDecs.Add(TaxDec)
    With TaxDec
      .LongName = "Withholding Tax"
      .TaxDefinitions = New TaxObjects.alteviaTaxDefinitions
      .TaxType = pbInterfaces2.pbTaxType.WH
      .TaxDefinitions.Add(TaxDef)
      '
      'now default tax table stuff
      '
      AvailableStatus = New TaxObjects.alteviaPickList
      ' The status code decides which prompts appear: N shows the allowance prompts, L shows Flat
      ' %, and X shows neither.
      With AvailableStatus
        .Add("N", "Normal")
        .Add("L", "L-Flat %")
        .Add("X", "Exempt")
      End With
      LinkPrompt = New TaxObjects.alteviaPrompt
      With LinkPrompt
        .PickList = AvailableStatus
        .Desc = "Status"
        .DeftValue = "N"
        .Type = pbInterfaces2.pbPromptType.PickList
        .ValueType = pbInterfaces2.pbPromptValueType.AlphaNumeric
      End With
      .UIPrompts.Add(LinkPrompt)
      '
      'add a per allow
      NewPrompt = New TaxObjects.alteviaPrompt
      With NewPrompt
        .Desc = "Line #1 Allows"
        .Type = pbInterfaces2.pbPromptType.UserPrompt
        .SubType = pbInterfaces2.pbPromptSubType.AllowCount
        .ValueType = pbInterfaces2.pbPromptValueType.Quantity
        .AssocValue = mPerAllow
        ' NotOnDependentValue with X and L means this count is asked only when Status is neither
        ' Exempt nor Flat %, which leaves only N.
        .PromptWhen = pbInterfaces2.pbPromptWhen.NotOnDependentValue
        .DependentsOnPrompt = LinkPrompt
        .DependentsOnValuesArray = New ArrayList(2)
        .DependentsOnValuesArray.Add("X")
        .DependentsOnValuesArray.Add("L")
      End With
      .UIPrompts.Add(NewPrompt)
      '
      'Add a Dep Allow
      NewPrompt = New TaxObjects.alteviaPrompt
      With NewPrompt
        .Desc = "Line #2 Allows"
        .Type = pbInterfaces2.pbPromptType.UserPrompt
        .SubType = pbInterfaces2.pbPromptSubType.AllowCount
        .ValueType = pbInterfaces2.pbPromptValueType.Quantity
        .AssocValue = mDepAllow
        .PromptWhen = pbInterfaces2.pbPromptWhen.NotOnDependentValue
        .DependentsOnPrompt = LinkPrompt
        .DependentsOnValuesArray = New ArrayList(2)
        .DependentsOnValuesArray.Add("X")
        .DependentsOnValuesArray.Add("L")
      End With
      .UIPrompts.Add(NewPrompt)
      '
      '
      'Add a Flat % prompt
      NewPrompt = New TaxObjects.alteviaPrompt
      With NewPrompt
        .Desc = "Flat %"
        .Type = pbInterfaces2.pbPromptType.FlatRate
        .ValueType = pbInterfaces2.pbPromptValueType.Rate
        .DeftValue = mDeftSupRate
        .PromptWhen = pbInterfaces2.pbPromptWhen.OnDependentValue
        .DependentsOnPrompt = LinkPrompt
        .DependentsOnValuesArray = New ArrayList(1)
        .DependentsOnValuesArray.Add("L")
      End With
      .UIPrompts.Add(NewPrompt)
      '
      'Add W/H prompt
      NewPrompt = New TaxObjects.alteviaPrompt
      With NewPrompt
        .Desc = "Added W/H"
        .Type = pbInterfaces2.pbPromptType.InfoAddedWH
        .ValueType = pbInterfaces2.pbPromptValueType.Amount
        .DeftValue = 0
      End With
      .UIPrompts.Add(NewPrompt)
    End With
  End Sub
#End Region
#Region " Retirement"
#End Region
#Region " Other Taxes"
  Private Shared Sub InitOtherTaxes()
  End Sub
#End Region
#Region " Public Methods "

  ''' <summary>
  ''' Copies the shared catalog into the base fields for this instance, sets demo status N, and
  ''' records the form and guide names. It then builds the employee and employer tax lists, which
  ''' must come after the copies because they read those base fields.
  ''' </summary>
  Friend Sub New(ByVal IsDemo As Boolean)
    mIsDemo = IsDemo
    mDemoStatus = "N"

    'Shared value through propegation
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
    mTaxGuideLink = "https://tax.illinois.gov/content/dam/soi/en/web/tax/forms/withholding/documents/currentyear/2025_il_700_t.pdf"
    mTaxGuideName = "Booklet IL-700-T"

    InitEmpTaxes()
    InitEmperTaxes()
  End Sub

#End Region
End Class
