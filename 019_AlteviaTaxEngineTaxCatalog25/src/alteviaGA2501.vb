' Builds the Georgia tax object. A shared constructor runs Init once; Init sets the flat rate and
' builds one withholding description in the shared employee collection, with a single-rate table
' and its input prompts, and leaves the employer collection empty. Each instance copies the shared
' values into its base fields and then runs InitEmpTaxes and InitEmperTaxes.
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects
Partial Public NotInheritable Class alteviaGA2501
   Inherits alteviaTaxObject

   Private Shared mTaxObjId As pbTaxObjId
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
   ''' <summary>
   ''' This value is passed as the Dependents prompt's associated value.
   ''' </summary>
   Private Const mDepAllow As Double = 4000.0
   Shared Sub New()
      Init()
   End Sub
   Private Shared Sub Init()
      mTaxObjId = pbTaxObjId.pbGA
      mTaxObjName = "Georgia"
      mEffectiveDate = ChangeDate("1-1-2025")
      mImplementationDate = ChangeDate("1-1-2025")
      ' The state's 2025 flat rate, which is also the rate of table N.
      mDeftSupRate = 0.0539
      ' The bonus rate is the same flat rate, so the base receives 0.0539 for both.
      mBonusRate = mDeftSupRate
      ' InitWH reads mDeftSupRate for the table rate, DeftRate and the Flat % default, so the rate
      ' must be set before this call.
      InitWH()
      InitOtherTaxes()
   End Sub

   Private Shared Sub InitWH()
      Dim tPickList As alteviaPickList
      Dim tPrompt As alteviaPrompt
      Dim tPrompt2 As alteviaPrompt
      Dim mTable As alteviaTaxTable
      '   Withholding
      Dim mtaxDefinitionWH As New alteviaTaxDefinition
      mtaxDefinitionWH.TaxRateType = pbTaxRateType.IRS20xxPub15T_Percentage
      mtaxDefinitionWH.Name = "W/H"
      mtaxDefinitionWH.ReqWholeDollarRound = False
      mtaxDefinitionWH.DeftRate = mDeftSupRate
      mtaxDefinitionWH.PreTaxRec = New alteviaPreTaxRecognizer(True)
      mtaxDefinitionWH.PreTaxRec.RecognizePlan(pbPreTaxType.g125) = True
      mtaxDefinitionWH.PreTaxRec.RecognizePlan(pbPreTaxType.H125) = True
      mtaxDefinitionWH.TaxTables = New alteviaTaxTables
      ' One table, keyed N, with one row from zero at the flat rate; the S, M and H statuses all
      ' point to it.
      mTable = mtaxDefinitionWH.TaxTables.Add("N")
      mTable.Add(0.0, 0.0, mDeftSupRate)
      Dim tTaxDesc As New alteviaTaxDescription
      ' Uses the APWT exclude code rather than the federal FWT one.
      tTaxDesc.ExcludeCode = pbExclude.APWT
      tTaxDesc.ShortName = "W/H"
      mEmpTaxDecs.Add(tTaxDesc)
      tTaxDesc.LongName = "Withholding Tax"
      tTaxDesc.TaxDefinitions = New alteviaTaxDefinitions
      tTaxDesc.TaxType = pbTaxType.Withholding
      tTaxDesc.TaxDefinitions.Add(mtaxDefinitionWH)

      tPickList = New alteviaPickList
      ' Each status carries an amount, 12,000 for single and head of household and 24,000 for
      ' married joint, together with table N; L and X are added with only a code and a label.
      tPickList.Add("S", "Single", 12000.0, "N")
      tPickList.Add("M", "Married Joint", 24000.0, "N")
      tPickList.Add("H", "Head of Household", 12000.0, "N")
      tPickList.Add("L", "L-Flat %")
      tPickList.Add("X", "Exempt")
      tPrompt2 = New alteviaPrompt
      tPrompt2.PickList = tPickList
      tPrompt2.Desc = "Status"
      tPrompt2.Type = pbPromptType.RBL
      tPrompt2.ValueType = pbPromptValueType.Str
      tPrompt2.DeftValue = "M"
      tTaxDesc.UIPrompts.Add(tPrompt2)
      tPrompt = New alteviaPrompt
      tPrompt = New alteviaPrompt
      tPrompt.Desc = "Dependents"
      tPrompt.Type = pbPromptType.EditBox
      tPrompt.SubType = pbPromptSubType.Numeric
      tPrompt.ValueType = pbPromptValueType.WholeNumber
      tPrompt.AssocValue = mDepAllow
      ' Dependents is shown unless the status is X or L.
      tPrompt.PromptWhen = pbPromptWhen.StatusIsNot
      tPrompt.DependentsOnPrompt = tPrompt2
      tPrompt.DependentsOnValuesArray = New ArrayList(2)
      tPrompt.DependentsOnValuesArray.Add("X")
      tPrompt.DependentsOnValuesArray.Add("L")
      tTaxDesc.UIPrompts.Add(tPrompt)
      tPrompt = New alteviaPrompt
      tPrompt.Desc = "Flat %"
      tPrompt.Type = pbPromptType.PercentEditBox
      tPrompt.ValueType = pbPromptValueType.Percentage
      tPrompt.DeftValue = mDeftSupRate
      ' Flat % is shown only for status L, and it defaults to the 0.0539 flat rate.
      tPrompt.PromptWhen = pbPromptWhen.StatusIs
      tPrompt.DependentsOnPrompt = tPrompt2
      tPrompt.DependentsOnValuesArray = New ArrayList(1)
      tPrompt.DependentsOnValuesArray.Add("L")
      tTaxDesc.UIPrompts.Add(tPrompt)
      tPrompt = New alteviaPrompt
      tPrompt.Desc = "Added W/H"
      tPrompt.Type = pbPromptType.DollarEditBox
      tPrompt.ValueType = pbPromptValueType.DollarAmount
      tPrompt.DeftValue = 0
      tTaxDesc.UIPrompts.Add(tPrompt)
   End Sub
   ''' <summary>
   ''' Left empty, so the employer collection receives nothing.
   ''' </summary>
   Private Shared Sub InitOtherTaxes()
   End Sub
   ''' <summary>
   ''' Copies the shared values into the base fields, then runs InitEmpTaxes and InitEmperTaxes.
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
      MyBase.mW4Name = mW4Name
      MyBase.mW4Link = mW4Link
      MyBase.mTaxGuideName = mTaxGuideName
      MyBase.mTaxGuideLink = mTaxGuideLink
      InitEmpTaxes()
      InitEmperTaxes()
   End Sub
End Class
