' Builds a North Dakota step-rate withholding setup once per type and hands it to every new
' instance. The shared constructor runs Init, which fills the shared fields. Init then calls
' InitWH, which builds one withholding definition with S, M and H bracket tables, wraps it in a
' tax description, and attaches the status, flat-percent and added-withholding prompts. The
' instance constructor passes that shared state to the base class. No employer taxes are defined.
Option Strict On
Option Explicit On

Imports Altevia.TaxEngine.TaxObjects

Partial Public NotInheritable Class alteviaND2501
   Inherits alteviaTaxObject

#Region " Internal Constructors "
   ''' <summary>
   ''' Copies the state that Init built once into the base fields. The base InitEmpTaxes and
   ''' InitEmperTaxes calls come last, after all of it is assigned.
   ''' </summary>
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
      MyBase.mTaxGuideName = mTaxGuideName
      MyBase.mTaxGuideLink = mTaxGuideLink
      InitEmpTaxes()
      InitEmperTaxes()

   End Sub
#End Region

#Region " Private Members "
   Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
   Private Shared mTaxObjName As String
   Private Shared mEffectiveDate As Date
   Private Shared mImplementationDate As Date
   Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
   Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
   Private Shared mDeftSupRate As Double
   Private Shared mBonusRate As Double
   Private Shared mBonusRateTip As String = ""
   Private Shared mTaxGuideLink As String
   Private Shared mTaxGuideName As String
   Private Shared mW4Name As String
   Private Shared mW4Link As String
   Private Shared mUsesFedW4 As Boolean
#End Region

#Region " Init functions "
   ''' <summary>
   ''' VB runs the shared field initializers before this body, so mEmpTaxDecs already exists when
   ''' InitWH adds to it. The runtime runs this once per type, before any instance or shared member
   ''' is used.
   ''' </summary>
   Shared Sub New()
      Init()
   End Sub

   Private Shared Sub Init()
      mTaxObjId = pbInterfaces2.pbTaxObjId.ND
      mTaxObjName = "North Dakota"
      mEffectiveDate = DateChange.ChangeDate("1-1-2025")
      mImplementationDate = DateChange.ChangeDate("1-1-2025")
      ' The top bracket rate of the S, M and H tables.
      mDeftSupRate = 0.025
      ' The bonus rate, the definition's default rate and the Flat % prompt's default all reuse
      ' this top bracket rate.
      mBonusRate = mDeftSupRate
      mTaxGuideLink = "http://www.nd.gov/tax/indwithhold/pubs/withholdingbooklet2012.pdf"
      mTaxGuideName = "Rates & Instructions"
      InitWH()
      InitOtherTaxes()
   End Sub

   Private Shared Sub InitWH()
      Dim Prompt As alteviaPrompt
      Dim StatusPrompt As alteviaPrompt
      Dim pl As alteviaPickList
      Dim TaxTable As alteviaTaxTable

      'Withholding Tax----------------------------------
      Dim wh As New alteviaTaxDefinition
      wh.TaxRateType = pbInterfaces2.pbTaxRateType.pbStepRateTax
      wh.Name = "W/H"
      wh.ReqWholeDollarRound = False
      wh.DeftRate = mDeftSupRate
      wh.PreTaxRec = New alteviaPreTaxRecognizer(True)
      wh.PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.IRC125) = True
      wh.PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.Section401k) = True

      ' Each row gives a starting amount, the tax accumulated below it and the rate above it. Each
      ' base must equal the lower row's span times its rate. For S: (252,325 − 55,975) × 0.0195 =
      ' 3,828.825, which is stored as 3,828.83.
      TaxTable = wh.TaxTables.Add("S")
      TaxTable.Add(252325D, 3828.83, 0.025D)
      TaxTable.Add(55975D, 0D, 0.0195D)
      TaxTable.Add(0D, 0D, 0D)
      TaxTable = wh.TaxTables.Add("M")
      TaxTable.Add(164038D, 2116.73, 0.025D)
      TaxTable.Add(55488D, 0D, 0.0195D)
      TaxTable.Add(0D, 0D, 0D)
      TaxTable = wh.TaxTables.Add("H")
      TaxTable.Add(282700D, 4026.75, 0.025D)
      TaxTable.Add(76200D, 0D, 0.0195D)
      TaxTable.Add(0D, 0D, 0D)

      Dim td As New alteviaTaxDescription()
      td.ExcludeCode = pbInterfaces2.pbExclude.NetPay
      td.ShortName = "W/H"
      mEmpTaxDecs.Add(td)
      td.LongName = "Withholding Tax"
      td.TaxDefinitions = New alteviaTaxDefinitions()
      td.TaxType = pbInterfaces2.pbTaxType.WH
      td.TaxDefinitions.Add(wh)

      ' S, H and M match the table keys above. L selects a flat percentage and X means exempt.
      pl = New alteviaPickList
      pl.Add("S", "Single")
      pl.Add("H", "HoH")
      pl.Add("M", "Married")
      pl.Add("L", "L-Flat %")
      pl.Add("X", "Exempt")
      StatusPrompt = New alteviaPrompt
      StatusPrompt.PickList = pl
      StatusPrompt.Desc = "Status"
      StatusPrompt.Type = pbInterfaces2.pbPromptType.PickOne
      StatusPrompt.ValueType = pbInterfaces2.pbPromptValueType.Txt
      StatusPrompt.DeftValue = "M"
      td.UIPrompts.Add(StatusPrompt)

      Prompt = New alteviaPrompt
      Prompt = New alteviaPrompt
      ' This prompt appears only when the status is L.
      Prompt.Desc = "Flat %"
      Prompt.Type = pbInterfaces2.pbPromptType.FlatPercent
      Prompt.ValueType = pbInterfaces2.pbPromptValueType.Percent
      Prompt.DeftValue = mDeftSupRate
      Prompt.PromptWhen = pbInterfaces2.pbPromptWhen.DependsOnValue
      Prompt.DependentsOnPrompt = StatusPrompt
      Prompt.DependentsOnValuesArray = New ArrayList(1)
      Prompt.DependentsOnValuesArray.Add("L")
      td.UIPrompts.Add(Prompt)

      Prompt = New alteviaPrompt
      Prompt.Desc = "Added W/H"
      Prompt.Type = pbInterfaces2.pbPromptType.Override
      Prompt.ValueType = pbInterfaces2.pbPromptValueType.DolAmt
      Prompt.DeftValue = 0
      td.UIPrompts.Add(Prompt)


   End Sub

   ''' <summary>
   ''' Left empty, so nothing is added to mEmperTaxDecs.
   ''' </summary>
   Private Shared Sub InitOtherTaxes()
   End Sub
#End Region

End Class
