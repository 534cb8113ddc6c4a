' Defines Kansas state withholding as a tax object. The shared constructor runs once per type and
' fills the shadowed shared fields with the tax identity, dates and one withholding definition.
' That definition holds status-keyed bracket tables and UI prompts. Each instance constructor
' copies those shared values into the base-class fields and then runs the base init routines. The
' shared setup is therefore built once and reused by every instance, whether demo or not.
Option Compare Text

Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2

#Region "Archive"
#End Region

Partial Public NotInheritable Class alteviaKS2401
  Inherits alteviaTaxObject

  ''' <summary>
  ''' The names without MyBase refer to this class's shadowed shared fields. The shared constructor
  ''' has already filled them before any instance exists, so the copies carry the Kansas values.
  ''' </summary>
  Friend Sub New(ByVal IsDemo As Boolean)
    MyBase.New()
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

    'Define the W-4 & Tax guide
    mW4Link = "http://www.ksrevenue.org/pdf/k-4.pdf"
    mW4Name = "K-4"

    mTaxGuideLink = "https://www.ksrevenue.org/pdf/kw100.pdf#search=KW100"
    mTaxGuideName = "KW 100"

    ' These calls come after the copies, so they run with this type's values already in the base
    ' fields.
    Me.InitEmpTaxes()
    Me.InitEmperTaxes()
  End Sub

#Region "Private Const's"

  ''' <summary>
  ''' Annual dollar amounts attached through AssocValue to the Per Allows and Depend. Allows
  ''' prompts.
  ''' </summary>
  Private Const mPerAllow As Double = 9160.0R
  Private Const mDepAllow As Double = 2320.0R

#End Region
#Region "Private Variable's"

  ''' <summary>
  ''' Shadows hides the base fields of the same names, which lets one shared set serve every
  ''' instance until the constructor copies it down.
  ''' </summary>
  Private Shared Shadows mTaxObjId As pbTaxObjId
  Private Shared Shadows mTaxObjName As String
  Private Shared Shadows mEffectiveDate As DateTime
  Private Shared Shadows mImplementationDate As DateTime
  Private Shared Shadows mEmpTaxDecs As New alteviaTaxDescriptions
  Private Shared Shadows mEmperTaxDecs As New alteviaTaxDescriptions
  Private Shared Shadows mDeftSupRate As Double
  Private Shared Shadows mBonusRate As Double
  Private Shared Shadows mBonusRateTip As String = ""

#End Region
#Region "Shared Contructor"
  ''' <summary>
  ''' Runs once, before the first instance or shared access. Init therefore completes before any
  ''' instance constructor reads the shared fields.
  ''' </summary>
  Shared Sub New()
    alteviaKS2401.Init()
  End Sub

  Private Shared Sub Init()
    mTaxObjId = pbTaxObjId.pbKS
    mTaxObjName = "Kansas"
    mEffectiveDate = DateChange.ChangeDate("1-1-2024")
    mImplementationDate = DateChange.ChangeDate("1-1-2024")
    InitWH()
    InitOtherTaxes()
  End Sub

#End Region

#Region "Shared Methods"

#Region "    Init WH"
  Private Shared Sub InitWH()

    'Create our tax definitions
    Dim wTD As New alteviaTaxDefinition
    wTD.TaxRateType = pbTaxRateType.Percentage
    wTD.Name = "W/H"
    ' Computed tax is rounded to whole dollars.
    wTD.ReqWholeDollarRound = True 'Per Worksheet

    'Create our tables - One for each status
    Dim wTable As alteviaTaxTable 'One for each status
    Dim wBracket As alteviaTaxBracket
    Dim wTaxDesc As alteviaTaxDescription

    wTD.DeftRate = mDeftSupRate

    'New to 2021
    wTD.PreTaxRec = New alteviaPreTaxRecognizer(True)
    ' Section 125 and SEP contributions are marked as recognized pretax plans for this definition.
    wTD.PreTaxRec.RecognizePlan(pbPreTaxType.Sect125) = True
    wTD.PreTaxRec.RecognizePlan(pbPreTaxType.SEP) = True

    'Single
    wTable = wTD.TaxTables.Add("S")
    ' Each row is threshold, tax at that threshold and rate on the excess, listed highest first.
    ' The middle row starts at zero base tax, and the top base equals (26605 - 3605) * 0.052 =
    ' 1196. For annual wages of 30000: 1196 + (30000 - 26605) * 0.0558 = 1385.44. Below 3605 the
    ' zero row gives no tax.
    wBracket = wTable.Add(26605, 1196, 0.0558)
    wBracket = wTable.Add(3605, 0, 0.052)
    wBracket = wTable.Add(0, 0, 0)

    'Married / Joint
    wTable = wTD.TaxTables.Add("M")
    ' The married figures are double the single ones: (54240 - 8240) * 0.052 = 2392.
    wBracket = wTable.Add(54240, 2392, 0.0558)
    wBracket = wTable.Add(8240, 0, 0.052)
    wBracket = wTable.Add(0, 0, 0)
    '-------------------------------------------------------

    wTaxDesc = New alteviaTaxDescription With {.ExcludeCode = pbExclude.Exempt, .ShortName = "W/H", .LongName = ""}
    mEmpTaxDecs.Add(wTaxDesc)
    wTaxDesc.LongName = "Withholding Tax"
    wTaxDesc.TaxDefinitions = New alteviaTaxDefinitions

    wTaxDesc.TaxType = pbTaxType.Withholding
    wTaxDesc.TaxDefinitions.Add(wTD)

    '-------------------------------------
    Dim wPickList As New alteviaPickList
    ' Only S and M match a tax table key; L and X have no table.
    wPickList.Add("S", "Single/HofH/Married 2 working")
    wPickList.Add("M", "Married, 1 working (Joint)")
    wPickList.Add("L", "L-Flat %")
    wPickList.Add("X", "Exempt")


    'Add the info for the tax table selection
    Dim wPromptType As New alteviaPrompt
    wPromptType.PickList = wPickList
    wPromptType.Desc = "Status"
    wPromptType.Type = pbPromptType.DeductRule
    wPromptType.ValueType = pbPromptValueType.Char
    wPromptType.DeftValue = "M"
    wTaxDesc.UIPrompts.Add(wPromptType)

    'Per Allow
    Dim wPrompt As New alteviaPrompt
    wPrompt.Desc = "Per Allows"
    wPrompt.Type = pbPromptType.TaxablePeriodExemptions
    wPrompt.SubType = pbPromptSubType.PeriodicTaxBonusAllowance
    wPrompt.ValueType = pbPromptValueType.Numeric
    wPrompt.AssocValue = mPerAllow
    wPrompt.PromptWhen = pbPromptWhen.PreRun
    ' This prompt is tied to the Status prompt through the values X and L. The dependent-allowance
    ' prompt below uses the same link.
    wPrompt.DependentsOnPrompt = wPromptType
    wPrompt.DependentsOnValuesArray = New ArrayList(2)
    wPrompt.DependentsOnValuesArray.Add("X")
    wPrompt.DependentsOnValuesArray.Add("L")

    wTaxDesc.UIPrompts.Add(wPrompt)

    'Dep Allows
    wPrompt = New alteviaPrompt
    wPrompt.Desc = "Depend. Allows"
    wPrompt.Type = pbPromptType.TaxablePeriodExemptions
    wPrompt.SubType = pbPromptSubType.PeriodicTaxBonusAllowance
    wPrompt.ValueType = pbPromptValueType.Numeric
    wPrompt.AssocValue = mDepAllow
    wPrompt.PromptWhen = pbPromptWhen.PreRun
    wPrompt.DependentsOnPrompt = wPromptType
    wPrompt.DependentsOnValuesArray = New ArrayList(2)
    wPrompt.DependentsOnValuesArray.Add("X")
    wPrompt.DependentsOnValuesArray.Add("L")

    wTaxDesc.UIPrompts.Add(wPrompt)

    'Percent
    wPrompt = New alteviaPrompt
    wPrompt.Desc = "Flat %"
    wPrompt.Type = pbPromptType.TaxablePeriodTaxRate
    wPrompt.ValueType = pbPromptValueType.Percent
    wPrompt.DeftValue = mDeftSupRate
    ' Unlike the allowance prompts, which are PreRun, this one is PostRun and is tied to status L
    ' only.
    wPrompt.PromptWhen = pbPromptWhen.PostRun
    wPrompt.DependentsOnPrompt = wPromptType
    wPrompt.DependentsOnValuesArray = New ArrayList(1)
    wPrompt.DependentsOnValuesArray.Add("L")

    wTaxDesc.UIPrompts.Add(wPrompt)

    ' This prompt has no status dependency and defaults to 0.
    wPrompt = New alteviaPrompt
    wPrompt.Desc = "Added W/H"
    wPrompt.Type = pbPromptType.TaxablePeriodAdditionalTax
    wPrompt.ValueType = pbPromptValueType.Dollar
    wPrompt.DeftValue = 0
    wTaxDesc.UIPrompts.Add(wPrompt)


  End Sub

#End Region

#Region "    Init OtherTaxes"
  ''' <summary>
  ''' Adds nothing, so the employer description collection stays empty.
  ''' </summary>
  Private Shared Sub InitOtherTaxes()


  End Sub

#End Region
#End Region

#Region "Private Methods"

#End Region


End Class
