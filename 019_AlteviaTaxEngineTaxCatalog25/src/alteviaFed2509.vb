' Builds the federal tax object. A shared constructor runs Init once; Init sets names and rates,
' then calls InitWH and InitOtherTaxes to fill the shared employee and employer description
' collections with withholding, Social Security, Medicare and Medicare surtax definitions, their
' tables and the input prompts. Each instance copies these shared values into its base-class
' fields and then runs InitEmpTaxes and InitEmperTaxes. The OtherPreTaxCredit overrides add a
' fixed amount to taxable earnings for the NR-Alien status, and the read-only properties expose
' the constants and the computed Social Security and Medicare taxes through IFedTaxObj. Option
' Compare Text makes string comparisons here case-insensitive, so a status code of "n" matches
' "N".
Option Compare Text
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

Public NotInheritable Class alteviaFed2509
   Inherits alteviaTaxObject
   Implements IFedTaxObj

   Private Shared mTaxObjId As pbTaxObjId
   Private Shared mTaxObjName As String
   Private Shared mEffectiveDate As Date
   Private Shared mImplementationDate As Date
   Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
   Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
   Private Shared mDeftSupRate As Double
   Private Shared mBonusRate As Double
   Private Shared mBonusRateTip As String
   Private Shared mTaxGuideLink As String
   Private Shared mTaxGuideName As String
   Private Shared mW4Name As String
   Private Shared mW4Link As String
   ''' <summary>
   ''' The status prompt is kept as a field, and the Allowances and Flat % prompts name it as the
   ''' prompt whose value decides when they are shown.
   ''' </summary>
   Shared pwh As New alteviaPrompt
   Private Const mStdAllow As Double = 4300.0


   ''' <summary>
   ''' mMaxSSTax must equal this wage base times mFedSSRate: 176,100 × 0.062 = 10,918.20, so change
   ''' the three values together.
   ''' </summary>
   Private Const mMaxSSWages As Double = 176100.0
   ''' <summary>
   ''' Both standard deductions are zero, and in this class they are only returned by
   ''' FedMarriedStdDed and FedSingleStdDed.
   ''' </summary>
   Private Const mFedStdDeductionM As Double = 0.0
   Private Const mFedStdDeductionS As Double = 0.0
   Private Const mMaxFedEmp401Amt As Double = 23500 'this the max amount of bonus/supta employee can contribute to 401k
   Private Const mPlan401kCatchUpContributionLimit As Double = 7500 'this is for individuals >= 50yrs old
   Private Const mFedSSRate As Double = 0.062
   Private Const mMaxSSTax As Double = 10918.2
   Private Const mFedMCRate As Double = 0.0145
   Private Const mAEICMaxWageS As Double = 35463.0 ' as of 2015
   Private Const mAEICMaxWageM As Double = 38583.0 ' as of 2015
   ''' <summary>
   ''' Both OtherPreTaxCredit overrides add this to taxable earnings for status N, so 50,000 becomes
   ''' 60,700.
   ''' </summary>
   Private Const NRAWageAdjustment As Double = 10700.0

   ''' <summary>
   ''' Runs once before the class is first used, so every instance sees the same prebuilt shared
   ''' data.
   ''' </summary>
   Shared Sub New()
      Init()
   End Sub
   Private Shared Sub Init()
      mTaxObjId = pbTaxObjId.Fed
      mTaxObjName = "Federal"
      mEffectiveDate = ChangeDate("1-1-2025")
      mImplementationDate = ChangeDate("1-1-2025")
      ' Must be set before InitWH runs, because InitWH copies it into the withholding DeftRate and
      ' the Flat % prompt default; set later, both would stay at zero.
      mDeftSupRate = 0.22
      mBonusRate = 0.37
      mBonusRateTip = "If Y-T-D supplemental wages exceeds $1,000,000.00, use 37.0%."
      mW4Name = "W-4"
      mW4Link = "https://www.irs.gov/pub/irs-pdf/fw4.pdf"
      InitWH()
      InitOtherTaxes()
   End Sub

   Private Shared Sub InitWH()
      Dim tFedPickList As alteviaPickList
      Dim tFedPrompt As alteviaPrompt
      Dim mTable As alteviaTaxTable
      '   Withholding
      Dim mtaxDefinitionWH As New alteviaTaxDefinition
      mtaxDefinitionWH.TaxRateType = pbTaxRateType.IRS20xxPub15T_Percentage
      mtaxDefinitionWH.Name = "W/H"
      mtaxDefinitionWH.ReqWholeDollarRound = False
      mtaxDefinitionWH.DeftRate = mDeftSupRate
      ' The recognizer starts from its True setting, and then the g125 and H125 plans are marked
      ' as recognized for withholding.
      mtaxDefinitionWH.PreTaxRec = New alteviaPreTaxRecognizer(True)
      mtaxDefinitionWH.PreTaxRec.RecognizePlan(pbPreTaxType.g125) = True
      mtaxDefinitionWH.PreTaxRec.RecognizePlan(pbPreTaxType.H125) = True
      mtaxDefinitionWH.TaxTables = New alteviaTaxTables
      ' Rows go from the highest floor down to a zero row. Each middle value equals the previous
      ' row's middle value plus that row's rate times the span, e.g. married 2,385 + (114,050 −
      ' 40,950) × 0.12 = 11,157, so editing one bracket means recomputing every middle value above
      ' it.
      mTable = mtaxDefinitionWH.TaxTables.Add("M")
      mTable.Add(768700.0, 202154.5, 0.37)
      mTable.Add(518150.0, 114462.0, 0.35)
      mTable.Add(411700.0, 80398.0, 0.32)
      mTable.Add(223800.0, 35302.0, 0.24)
      mTable.Add(114050.0, 11157.0, 0.22)
      mTable.Add(40950.0, 2385.0, 0.12)
      mTable.Add(17100.0, 0.0, 0.1)
      mTable.Add(0.0, 0.0, 0.0)
      ' The single table follows the same rule: 1,192.5 + (54,875 − 18,325) × 0.12 = 5,578.5.
      mTable = mtaxDefinitionWH.TaxTables.Add("S")
      mTable.Add(632750.0, 188769.75, 0.37)
      mTable.Add(256925.0, 57231.0, 0.35)
      mTable.Add(203700.0, 40199.0, 0.32)
      mTable.Add(109750.0, 17651.0, 0.24)
      mTable.Add(54875.0, 5578.5, 0.22)
      mTable.Add(18325.0, 1192.5, 0.12)
      mTable.Add(6400.0, 0.0, 0.1)
      mTable.Add(0.0, 0.0, 0.0)
      Dim tTaxDesc As New alteviaTaxDescription
      tTaxDesc.ExcludeCode = pbExclude.FWT
      tTaxDesc.ShortName = "Fed W/H"
      mEmpTaxDecs.Add(tTaxDesc)
      tTaxDesc.LongName = "Withholding Tax"
      tTaxDesc.TaxDefinitions = New alteviaTaxDefinitions
      tTaxDesc.TaxType = pbTaxType.Withholding
      tTaxDesc.TaxDefinitions.Add(mtaxDefinitionWH)

      ' Each entry gives a code, a label, a value and a table key; NR-Alien uses the single table,
      ' and its extra earnings come from NRAWageAdjustment in the OtherPreTaxCredit overrides.
      tFedPickList = New alteviaPickList
      tFedPickList.Add("S", "Single", 0.0, "S")
      tFedPickList.Add("M", "Married", 0.0, "M")
      tFedPickList.Add("N", "NR-Alien", 0.0, "S")
      tFedPickList.Add("L", "L-Flat %", 0.0, "L")
      tFedPickList.Add("X", "Exempt", 0.0, "X")
      pwh.PickList = tFedPickList
      pwh.Desc = "Status"
      pwh.Type = pbPromptType.RBL
      pwh.ValueType = pbPromptValueType.Str
      pwh.DeftValue = "M"
      tTaxDesc.UIPrompts.Add(pwh)
      tFedPrompt = New alteviaPrompt
      tFedPrompt.Desc = "Allowances"
      tFedPrompt.Type = pbPromptType.EditBox
      tFedPrompt.SubType = pbPromptSubType.Numeric
      tFedPrompt.ValueType = pbPromptValueType.WholeNumber
      tFedPrompt.DeftValue = 0
      tFedPrompt.AssocValue = mStdAllow
      ' Shown unless the status prompt holds X or L, so exempt and flat-percentage employees skip
      ' it; mStdAllow is carried as the prompt's associated value.
      tFedPrompt.PromptWhen = pbPromptWhen.StatusIsNot
      tFedPrompt.DependentsOnPrompt = pwh
      tFedPrompt.DependentsOnValuesArray = New ArrayList(2)
      tFedPrompt.DependentsOnValuesArray.Add("X")
      tFedPrompt.DependentsOnValuesArray.Add("L")
      tTaxDesc.UIPrompts.Add(tFedPrompt)
      tFedPrompt = New alteviaPrompt
      tFedPrompt.Desc = "Flat %"
      tFedPrompt.Type = pbPromptType.PercentEditBox
      tFedPrompt.ValueType = pbPromptValueType.Percentage
      tFedPrompt.DeftValue = mDeftSupRate
      ' Shown only for status L, and it defaults to the 22% supplemental rate.
      tFedPrompt.PromptWhen = pbPromptWhen.StatusIs
      tFedPrompt.DependentsOnPrompt = pwh
      tFedPrompt.DependentsOnValuesArray = New ArrayList(1)
      tFedPrompt.DependentsOnValuesArray.Add("L")
      tTaxDesc.UIPrompts.Add(tFedPrompt)
      tFedPrompt = New alteviaPrompt
      ' No PromptWhen or dependency is set here, unlike the two prompts before it.
      tFedPrompt.Desc = "Added W/H"
      tFedPrompt.Type = pbPromptType.DollarEditBox
      tFedPrompt.ValueType = pbPromptValueType.DollarAmount
      tFedPrompt.DeftValue = 0
      tTaxDesc.UIPrompts.Add(tFedPrompt)

   End Sub
   Private Shared Sub InitOtherTaxes()
      Dim tTable As alteviaTaxTable
      Dim tDef As alteviaTaxDefinition
      Dim tTaxDesc As alteviaTaxDescription
      '   FICA social security
      tDef = New alteviaTaxDefinition
      tDef.TaxTables = New alteviaTaxTables
      tDef.Name = "SS"
      tDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
      ' NONE and Plan401kCatchUp are switched off and g125 and H125 switched on, over the
      ' recognizer's True starting setting; Medicare and the surtax repeat the same four settings.
      tDef.PreTaxRec.RecognizePlan(pbPreTaxType.NONE) = False
      tDef.PreTaxRec.RecognizePlan(pbPreTaxType.Plan401kCatchUp) = False
      tDef.PreTaxRec.RecognizePlan(pbPreTaxType.g125) = True
      tDef.PreTaxRec.RecognizePlan(pbPreTaxType.H125) = True
      ' Two rows: wages from zero at 6.2%, and at the wage base a zero rate with the fixed maximum
      ' tax as the second value.
      tDef.TaxRateType = pbTaxRateType.TableMaxedTotal
      tTable = tDef.TaxTables.Add("SS")
      tTable.Add(mMaxSSWages, mMaxSSTax, 0.0)
      tTable.Add(0.0, 0.0, mFedSSRate)
      tTaxDesc = New alteviaTaxDescription
      tTaxDesc.ExcludeCode = pbExclude.SSTax
      tTaxDesc.ShortName = "SS"
      tTaxDesc.LongName = "Social Security"
      tTaxDesc.TaxDefinitions = New alteviaTaxDefinitions
      tTaxDesc.TaxDefinitions.Add(tDef)
      tTaxDesc.TaxType = pbTaxType.TaxSelf
      mEmpTaxDecs.Add(tTaxDesc)
      ' The employer side is given this same Social Security description.
      mEmperTaxDecs.Add(tTaxDesc)
      '   FICA medicare
      tDef = New alteviaTaxDefinition
      tDef.TaxTables = New alteviaTaxTables
      tDef.Name = "MC"
      tDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
      tDef.PreTaxRec.RecognizePlan(pbPreTaxType.NONE) = False
      tDef.PreTaxRec.RecognizePlan(pbPreTaxType.Plan401kCatchUp) = False
      tDef.PreTaxRec.RecognizePlan(pbPreTaxType.g125) = True
      tDef.PreTaxRec.RecognizePlan(pbPreTaxType.H125) = True
      tDef.TaxRateType = pbTaxRateType.FlatRate
      tTable = tDef.TaxTables.Add("MC")
      tTable.Add(0.0, 0.0, mFedMCRate)
      tTaxDesc = New alteviaTaxDescription
      tTaxDesc.ExcludeCode = pbExclude.MCTax
      tTaxDesc.ShortName = "MC"
      tTaxDesc.LongName = "Medicare"
      tTaxDesc.TaxDefinitions = New alteviaTaxDefinitions
      tTaxDesc.TaxDefinitions.Add(tDef)
      tTaxDesc.TaxType = pbTaxType.TaxSelf
      mEmpTaxDecs.Add(tTaxDesc)
      mEmperTaxDecs.Add(tTaxDesc)
      '    Additional Medicare surtax
      tDef = New alteviaTaxDefinition
      tDef.TaxTables = New alteviaTaxTables
      tDef.Name = "MCST"
      tDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
      tDef.PreTaxRec.RecognizePlan(pbPreTaxType.NONE) = False
      tDef.PreTaxRec.RecognizePlan(pbPreTaxType.Plan401kCatchUp) = False
      tDef.PreTaxRec.RecognizePlan(pbPreTaxType.g125) = True
      tDef.PreTaxRec.RecognizePlan(pbPreTaxType.H125) = True
      ' A single row, under an empty table name, with 200,000 and a 0.009 rate, read by the
      ' TableFlatOverOver rate type.
      tDef.TaxRateType = pbTaxRateType.TableFlatOverOver
      tTable = tDef.TaxTables.Add("")
      tTable.Add(200000.0, 0.0, 0.009)
      tTaxDesc = New alteviaTaxDescription
      tTaxDesc.ExcludeCode = pbExclude.MCTax
      tTaxDesc.ShortName = "MCST"
      tTaxDesc.LongName = "Medicare Surtax"
      tTaxDesc.TaxDefinitions = New alteviaTaxDefinitions
      tTaxDesc.TaxDefinitions.Add(tDef)
      tTaxDesc.TaxType = pbTaxType.TaxSelf
      ' The surtax is added only to the employee collection; no employer entry follows.
      mEmpTaxDecs.Add(tTaxDesc)
   End Sub
   Friend Sub New(ByVal IsDemo As Boolean)
      ' The shared values are copied into the base fields first, and InitEmpTaxes and
      ' InitEmperTaxes run last, after every base field has been set.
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
   Protected Overrides Sub OtherPreTaxCredit(ByVal TheTax As alteviaTax)
      With TheTax
         ' Finds the selected status by indexing the status prompt's pick list, located through
         ' MaritalIndex, with SelectedStatus, then tests its code.
         Dim tStatusDesc As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
         If tStatusDesc.Code = "N" Then
            .TaxableEarnings = .TaxableEarnings + NRAWageAdjustment
         End If
      End With
   End Sub
   Protected Overrides Sub OtherPreTaxCreditDesc(ByVal TheTax As alteviaTax)
      With TheTax
         Dim tOrgWages As Double
         Dim tTaxDesc As String = ""
         ' Applies the same adjustment as OtherPreTaxCredit and also adds a CalcDesc line showing
         ' the original and adjusted earnings, so keep the two methods in step when changing the
         ' adjustment.
         Dim tStatusDesc As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
         If tStatusDesc.Code = "N" Then
             tOrgWages = .TaxableEarnings
             .TaxableEarnings = .TaxableEarnings + NRAWageAdjustment
             tTaxDesc = String.Format("For NR-Alien: adding {0:C} to adjusted earnings of {1:C} to get total taxable earnings of {2:C}.", NRAWageAdjustment, tOrgWages, .TaxableEarnings)
             .CalcDesc.Add(tTaxDesc)
         End If
      End With
   End Sub

   Public ReadOnly Property FedMarriedStdDed() As Double Implements IFedTaxObj.FedMarriedStdDed
      Get
         Return mFedStdDeductionM
      End Get
   End Property

   Public ReadOnly Property FedMCRate() As Double Implements IFedTaxObj.FedMCRate
      Get
         Return mFedMCRate
      End Get
   End Property

   Public ReadOnly Property FedSingleStdDed() As Double Implements IFedTaxObj.FedSingleStdDed
      Get
         Return mFedStdDeductionS
      End Get
   End Property

   Public ReadOnly Property FedSSMaxWages() As Double Implements IFedTaxObj.FedSSMaxWages
      Get
         Return mMaxSSWages
      End Get
   End Property

   Public ReadOnly Property FedSSRate() As Double Implements IFedTaxObj.FedSSRate
      Get
         Return mFedSSRate
      End Get
   End Property

   Public ReadOnly Property Plan401kContributionLimit() As Double Implements IFedTaxObj.Plan401kContributionLimit
      Get
         Return mMaxFedEmp401Amt
      End Get
   End Property

   Public ReadOnly Property FedMaxSSTax() As Double Implements IFedTaxObj.FedMaxSSTax
      Get
         Return mMaxSSTax
      End Get
   End Property


   Public ReadOnly Property AEICMaxWageM() As Double Implements IFedTaxObj.AEICMaxWageM
      Get
         Return mAEICMaxWageM
      End Get
   End Property

   Public ReadOnly Property AEICMaxWageS() As Double Implements IFedTaxObj.AEICMaxWageS
      Get
         Return mAEICMaxWageS
      End Get
   End Property

   Public ReadOnly Property Plan401kCatchUpContributionLimit() As Double Implements IFedTaxObj.Plan401kCatchUpContributionLimit
      Get
         Return mPlan401kCatchUpContributionLimit
      End Get
   End Property
   Public ReadOnly Property FedMCTax() As Double Implements IFedTaxObj.FedMCTax
      Get
         ' Index 2 lines up with Medicare's place in the order the descriptions are added to
         ' mEmpTaxDecs (W/H, SS, MC, MCST), so reordering those Add calls changes what this reads.
         Return mEmpTaxes(2).Tax
      End Get
   End Property

   Public ReadOnly Property FedSSTax() As Double Implements IFedTaxObj.FedSSTax
      Get
         ' Index 1 is Social Security under the same ordering.
         Return mEmpTaxes(1).Tax
      End Get
   End Property

End Class
