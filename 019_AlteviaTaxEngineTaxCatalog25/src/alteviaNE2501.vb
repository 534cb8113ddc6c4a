' Defines two withholding setups, Nebraska and North Dakota. Each is built once into shared fields
' by a shared constructor and copied to the base by every instance constructor. Nebraska gets S
' and M step-rate tables and status, exemption, flat-percent and added-withholding prompts. Its
' TaxCalc and TaxCalcDesc add a floor for the two undocumented statuses: half the tax from the
' Single or Married table after one or two standard allowances. Both overrides repeat the same
' arithmetic and must change together. The North Dakota setup keeps only S and M tables and adds
' an allowances prompt.
Option Compare Text
Option Strict On
Option Explicit On

Imports Altevia.TaxEngine.TaxObjects

Partial Public NotInheritable Class alteviaNE2501
   Inherits alteviaTaxObject

#Region " Internal Constructors "
   ''' <summary>
   ''' Sets the demo status and the guide and W-4 names directly on the base. Everything else is
   ''' copied from the shared fields built by Init. All of this happens before the base InitEmpTaxes
   ''' and InitEmperTaxes run.
   ''' </summary>
   Friend Sub New(ByVal IsDemo As Boolean)
      mIsDemo = IsDemo
      mDemoStatus = "M"
      MyBase.mImplementationDate = mImplementationDate
      MyBase.mTaxObjId = mTaxObjId
      MyBase.mTaxObjName = mTaxObjName
      MyBase.mEffectiveDate = mEffectiveDate
      MyBase.mEmpTaxDecs = mEmpTaxDecs
      MyBase.mEmperTaxDecs = mEmperTaxDecs
      MyBase.mDeftSupRate = mDeftSupRate
      MyBase.mBonusRate = mBonusRate
      MyBase.mBonusRateTip = mBonusRateTip
      mTaxGuideLink = "https://revenue.nebraska.gov/sites/revenue.nebraska.gov/files/doc/2023_Circular_EN_Instructions.pdf"
      mTaxGuideName = "Circular EN"
      mW4Name = "W-4"
      mW4Link = "http://www.irs.gov/pub/irs-pdf/fw4.pdf"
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
   ''' <summary>
   ''' Per-exemption amount. It serves as the Exemptions prompt's associated value and as the one
   ''' allowance deducted for the US floor. The UM floor deducts twice this, 4,720.
   ''' </summary>
   Private Const mStdAllow As Double = 2360
#End Region

#Region " Init functions "
   ''' <summary>
   ''' Runs once per type, after the shared field initializers, so the description lists exist
   ''' before InitWH fills them.
   ''' </summary>
   Shared Sub New()
      Init()
   End Sub

   Private Shared Sub Init()
      mTaxObjId = pbInterfaces2.pbTaxObjId.NE
      mTaxObjName = "Nebraska"
      mEffectiveDate = DateChange.ChangeDate("1-1-2025")
      mImplementationDate = DateChange.ChangeDate("1-1-2025")
      ' The top bracket rate of the S and M tables.
      mDeftSupRate = 0.0537
      mBonusRate = mDeftSupRate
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
      ' TaxCalc and TaxCalcDesc pass this recognizer to TaxableEarnings when computing the
      ' undocumented floor.
      wh.PreTaxRec = New alteviaPreTaxRecognizer(True)
      wh.PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.IRC125) = True
      wh.PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.Section401k) = True

      ' Rows are starting amount, accumulated base tax and rate. Each base equals the tax on the
      ' rows beneath it. For example, (6,480 − 3,310) × 0.0226 = 71.64 for the second S row. Keep
      ' this relation when editing any bracket.
      TaxTable = wh.TaxTables.Add("S")
      TaxTable.Add(72750D, 3201.26, 0.0537D)
      TaxTable.Add(38740D, 1422.54, 0.0523D)
      TaxTable.Add(30510D, 1005.28, 0.0507D)
      TaxTable.Add(21050D, 540.79, 0.0491D)
      TaxTable.Add(6480D, 71.64, 0.0322D)
      TaxTable.Add(3310D, 0D, 0.0226D)
      TaxTable.Add(0D, 0D, 0D)
      TaxTable = wh.TaxTables.Add("M")
      TaxTable.Add(80040D, 3183.87, 0.0537D)
      TaxTable.Add(60360D, 2154.61, 0.0523D)
      TaxTable.Add(48650D, 1560.91, 0.0507D)
      TaxTable.Add(31270D, 707.55, 0.0491D)
      TaxTable.Add(12560D, 105.09, 0.0322D)
      TaxTable.Add(7910D, 0D, 0.0226D)
      TaxTable.Add(0D, 0D, 0D)

      Dim td As New alteviaTaxDescription()
      td.ExcludeCode = pbInterfaces2.pbExclude.NetPay
      td.ShortName = "W/H"
      mEmpTaxDecs.Add(td)
      td.LongName = "Withholding Tax"
      td.TaxDefinitions = New alteviaTaxDefinitions()
      td.TaxType = pbInterfaces2.pbTaxType.WH
      td.TaxDefinitions.Add(wh)

      ' US and UM carry the tag S or M. TaxCalc uses that tag to pick the table for their floor,
      ' so both statuses share the regular tables.
      pl = New alteviaPickList
      pl.Add("S", "Single")
      pl.Add("M", "Married")
      pl.Add("US", "Undocumented-Single", 0D, "S")
      pl.Add("UM", "Undocumented-Married", 0D, "M")
      pl.Add("L", "L-Flat %")
      pl.Add("X", "Exempt")
      StatusPrompt = New alteviaPrompt
      StatusPrompt.PickList = pl
      StatusPrompt.Desc = "Status"
      StatusPrompt.Type = pbInterfaces2.pbPromptType.PickOne
      StatusPrompt.ValueType = pbInterfaces2.pbPromptValueType.Txt
      StatusPrompt.DeftValue = "M"
      td.UIPrompts.Add(StatusPrompt)

      ' Hidden when the status is X or L. Each exemption claimed is worth mStdAllow.
      Prompt = New alteviaPrompt
      Prompt.Desc = "Exemptions"
      Prompt.Type = pbInterfaces2.pbPromptType.Number
      Prompt.SubType = pbInterfaces2.pbPromptSubType.Allowance
      Prompt.ValueType = pbInterfaces2.pbPromptValueType.Int
      Prompt.DeftValue = 0
      Prompt.AssocValue = mStdAllow
      Prompt.PromptWhen = pbInterfaces2.pbPromptWhen.DependsOnNotValue
      Prompt.DependentsOnPrompt = StatusPrompt
      Prompt.DependentsOnValuesArray = New ArrayList(2)
      Prompt.DependentsOnValuesArray.Add("X")
      Prompt.DependentsOnValuesArray.Add("L")
      td.UIPrompts.Add(Prompt)

      Prompt = New alteviaPrompt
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

   Private Shared Sub InitOtherTaxes()
   End Sub
#End Region

#Region " Tax calculation "
   ''' <summary>
   ''' Runs the base calculation first, then raises the result only for US and UM. Earnings are made
   ''' positive, passed through Annualize and reduced by one allowance (US) or two (UM). The result
   ''' is taxed on the tagged table, halved and rounded to cents away from zero, and the larger of
   ''' the floor and the base tax is kept. Example: US at 40,000 gives 37,640, which falls in the
   ''' 30,510 row: 1,005.28 + 7,130 × 0.0507 = 1,366.771, half is 683.39.
   ''' </summary>
   Protected Overrides Sub TaxCalc(ByVal TheTax As alteviaTax)
      MyBase.TaxCalc(TheTax)
      Dim Status As alteviaCodeDescPair
      Dim Wages As Double
      Dim Bracket As alteviaTaxBracket
      Dim TaxTable As alteviaTaxTable
      Dim SingleTax, MarriedTax As Double

      With TheTax
         Status = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
         ' S and M leave the base result unchanged. Only the inner US and UM cases alter the tax.
         Select Case Status.Code
            Case "S"
            Case "M"
               Exit Sub
            Case Else
               TaxTable = .SelectedDefinition.TaxTables(Status.Tag)
               Wages = mEarningsWrapper.TaxableEarnings(mTaxObjId, pbInterfaces2.pbExclude.NetPay, .SelectedDefinition.PreTaxRec)
               ' A negative amount has its sign flipped, so the floor is computed on the
               ' magnitude.
               If Wages < 0 Then Wages *= -1
               Wages = Annualize(Wages)
               Select Case Status.Code
                  Case "US"
                     Wages -= mStdAllow
                     Bracket = TaxTable.TaxBracket(Wages)
                     SingleTax = Math.Round((Bracket.BaseTax + (Wages - Bracket.StartingAmt) * Bracket.TaxRate) * 0.5, 2, MidpointRounding.AwayFromZero)
                     ' Math.Max keeps the base tax when it already meets the floor.
                     .Tax = Math.Max(.Tax, SingleTax)
                  Case "UM"
                     ' 4,720 is twice mStdAllow, the two allowances of the Married floor.
                     Wages -= 4720
                     Bracket = TaxTable.TaxBracket(Wages)
                     MarriedTax = Math.Round((Bracket.BaseTax + (Wages - Bracket.StartingAmt) * Bracket.TaxRate) * 0.5, 2, MidpointRounding.AwayFromZero)
                     .Tax = Math.Max(.Tax, MarriedTax)
               End Select
         End Select
      End With
   End Sub

   ''' <summary>
   ''' Repeats TaxCalc's floor arithmetic so the description matches the figure. It returns early
   ''' when the tax already meets the floor. Otherwise it sets the tax to the floor and appends a
   ''' line with the new amount, formatted as currency for the current culture.
   ''' </summary>
   Protected Overrides Sub TaxCalcDesc(ByVal TheTax As alteviaTax)
      MyBase.TaxCalcDesc(TheTax)
      Dim Status As alteviaCodeDescPair
      Dim Desc As String
      Dim Wages As Double
      Dim Bracket As alteviaTaxBracket
      Dim TaxTable As alteviaTaxTable
      Dim SingleTax, MarriedTax As Double

      With TheTax
         Status = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
         Select Case Status.Code
            Case "S"
            Case "M"
               Exit Sub
            Case Else
               TaxTable = .SelectedDefinition.TaxTables(Status.Tag)
               Wages = mEarningsWrapper.TaxableEarnings(mTaxObjId, pbInterfaces2.pbExclude.NetPay, .SelectedDefinition.PreTaxRec)
               If Wages < 0 Then Wages *= -1
               Wages = Annualize(Wages)
               Select Case Status.Code
                  Case "US"
                     Wages -= mStdAllow
                     Bracket = TaxTable.TaxBracket(Wages)
                     SingleTax = Math.Round((Bracket.BaseTax + (Wages - Bracket.StartingAmt) * Bracket.TaxRate) * 0.5, 2, MidpointRounding.AwayFromZero)
                     If .Tax >= SingleTax Then Exit Sub
                     .Tax = SingleTax
                     ' The message wording mirrors the floor: half the Single tax after one
                     ' allowance.
                     Desc = String.Format("Tax is less then 50% of 'Single' claiming 1; Tax is now {0:C}", .Tax)
                     .CalcDesc.Add(Desc)
                  Case "UM"
                     Wages -= 4720
                     Bracket = TaxTable.TaxBracket(Wages)
                     MarriedTax = Math.Round((Bracket.BaseTax + (Wages - Bracket.StartingAmt) * Bracket.TaxRate) * 0.5, 2, MidpointRounding.AwayFromZero)
                     If .Tax >= MarriedTax Then Exit Sub
                     .Tax = MarriedTax
                     Desc = String.Format("Tax is less then 50% of 'Married' claiming 2; Tax is now {0:C}", .Tax)
                     .CalcDesc.Add(Desc)
               End Select
         End Select
      End With
   End Sub
#End Region

End Class

Partial Public NotInheritable Class alteviaND2509
   Inherits alteviaTaxObject

#Region " Internal Constructors "
   ''' <summary>
   ''' Uses the same 'S' and 'M' brackets as alteviaND2501 and adds an Allowances prompt worth
   ''' mStdAllow each.
   ''' </summary>
   Friend Sub New(ByVal IsDemo As Boolean)

      ' Copies the state that Init built once, including the guide name, into the base before the
      ' base InitEmpTaxes and InitEmperTaxes run.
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
   ''' <summary>
   ''' Used only as the Allowances prompt's associated value. This class has no calculation override
   ''' that deducts it.
   ''' </summary>
   Private Const mStdAllow As Double = 5050
#End Region

#Region " Init functions "
   ''' <summary>
   ''' Runs once per type, after the shared field initializers have created the description lists.
   ''' </summary>
   Shared Sub New()
      Init()
   End Sub

   Private Shared Sub Init()
      mTaxObjId = pbInterfaces2.pbTaxObjId.ND
      mTaxObjName = "North Dakota"
      mEffectiveDate = DateChange.ChangeDate("1-1-2025")
      mImplementationDate = DateChange.ChangeDate("1-1-2025")
      ' The top bracket rate of the S and M tables.
      mDeftSupRate = 0.025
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

      ' Same figures as alteviaND2501's S and M tables. For example, the M base is (164,038 −
      ' 55,488) × 0.0195 = 2,116.725, stored as 2,116.73. Editing one class's tables leaves the
      ' other's unchanged.
      TaxTable = wh.TaxTables.Add("S")
      TaxTable.Add(252325D, 3828.83, 0.025D)
      TaxTable.Add(55975D, 0D, 0.0195D)
      TaxTable.Add(0D, 0D, 0D)
      TaxTable = wh.TaxTables.Add("M")
      TaxTable.Add(164038D, 2116.73, 0.025D)
      TaxTable.Add(55488D, 0D, 0.0195D)
      TaxTable.Add(0D, 0D, 0D)

      Dim td As New alteviaTaxDescription()
      td.ExcludeCode = pbInterfaces2.pbExclude.NetPay
      td.ShortName = "W/H"
      mEmpTaxDecs.Add(td)
      td.LongName = "Withholding Tax"
      td.TaxDefinitions = New alteviaTaxDefinitions()
      td.TaxType = pbInterfaces2.pbTaxType.WH
      td.TaxDefinitions.Add(wh)

      ' There is no H status because no H table exists here.
      pl = New alteviaPickList
      pl.Add("S", "Single")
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

      ' Hidden when the status is X or L.
      Prompt = New alteviaPrompt
      Prompt.Desc = "Allowances"
      Prompt.Type = pbInterfaces2.pbPromptType.Number
      Prompt.SubType = pbInterfaces2.pbPromptSubType.Allowance
      Prompt.ValueType = pbInterfaces2.pbPromptValueType.Int
      Prompt.DeftValue = 0
      Prompt.AssocValue = mStdAllow
      Prompt.PromptWhen = pbInterfaces2.pbPromptWhen.DependsOnNotValue
      Prompt.DependentsOnPrompt = StatusPrompt
      Prompt.DependentsOnValuesArray = New ArrayList(2)
      Prompt.DependentsOnValuesArray.Add("X")
      Prompt.DependentsOnValuesArray.Add("L")
      td.UIPrompts.Add(Prompt)

      Prompt = New alteviaPrompt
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
   ''' Left empty, so no employer taxes are added.
   ''' </summary>
   Private Shared Sub InitOtherTaxes()
   End Sub
#End Region

End Class
