' Defines the Ohio tax object: a shared constructor builds, once per type, the state withholding
' definition with its step-rate table and status, exemption, flat-percent and extra-amount
' prompts, plus work-city, school district and residence-city taxes. The city and school taxes are
' fixed-rate lookups, with a zero-rate "<Other>" entry paired with a user-entered percent. Each
' instance copies those shared values into its base-class members and then initializes its taxes.
' Overrides subtract an annual per-exemption allowance from school district earnings, scale the
' computed tax by 1.032 with rounding, and add a note about that factor to the table view. Each
' "Desc" override repeats its plain twin's arithmetic while logging every step to CalcDesc, so the
' two must change together.
Option Compare Text

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

Partial Public NotInheritable Class alteviaOH2001
   Inherits Altevia.TaxEngine.TaxObjects.alteviaTaxObject

   'For one object instance
   Private Shared mTaxObjId As pbTaxObjId
   Private Shared mTaxObjName As String
   Private Shared mEffectiveDate As Date
   Private Shared mImplementationDate As Date
   Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
   Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
   Private Shared mDeftSupRate As Double
   Private Shared mBonusRate As Double
   Private Shared mBonusRateTip As String = ""
   Private Shared mFedTaxAmtsNeeded As Boolean
   ''' <summary>
   ''' Per-exemption annual allowance; it becomes the Exemptions prompt's associated value and is
   ''' multiplied by the exemption count in the school district earnings overrides.
   ''' </summary>
   Private Const mStdAllow As Double = 650

   ''' <summary>
   ''' Runs once per type before first use, so the shared descriptions already exist when any
   ''' instance constructor copies them.
   ''' </summary>
   Shared Sub New()
      Call Init()
   End Sub

   Private Shared Sub Init()
      mTaxObjId = pbTaxObjId.pbOH
      mTaxObjName = "Ohio"
      mEffectiveDate = DateChange.ChangeDate("1-1-2020")
      mImplementationDate = DateChange.ChangeDate("1-1-2020")
      ' The Ohio supplemental rate of 3.5%.
      mDeftSupRate = 0.035
      ' Bonus rate is set equal to the supplemental rate.
      mBonusRate = 0.035
      InitWH()
      InitOtherTaxes()
   End Sub

   Private Shared Sub InitWH()
      '-------------------------------------------------------------
      'Withholding Tax
      '-------------------------------------------------------------
      Dim WH As New alteviaTaxDefinition
      WH.TaxRateType = pbTaxRateType.pbStepRateTax
      WH.Name = "W/H"
      WH.ReqWholeDollarRound = False
      ' The same supplemental rate is the default of the "Flat %" prompt, so both change together
      ' here.
      WH.DeftRate = mDeftSupRate
      WH.PreTaxRec = New alteviaPreTaxRecognizer(True)
      WH.PreTaxRec.RecognizePlan(pbPreTaxType.Section125) = True
      WH.PreTaxRec.RecognizePlan(pbPreTaxType.Section401k) = True
      ' The table key "N" matches the "Normal" code in the Status pick list below; no table is
      ' keyed to "L" or "X".
      Dim whTable As alteviaTaxTable = WH.TaxTables.Add("N")
      ' Brackets are listed from highest threshold down, and each base equals the tax built up at
      ' that threshold: 900 plus 3.5% of the 40,000 span from 40,000 to 80,000 gives 2,300, the
      ' next base up. Read as base plus rate on the excess, 50,000 gives 900 + 10,000 × 0.035 =
      ' 1,250.
      whTable.Add(100000, 3100, 0.05)
      whTable.Add(80000, 2300, 0.04)
      whTable.Add(40000, 900, 0.035)
      whTable.Add(20000, 300, 0.03)
      whTable.Add(15000, 175, 0.025)
      whTable.Add(10000, 75, 0.02)
      whTable.Add(5000, 25, 0.01)
      whTable.Add(0, 0, 0.005)

      Dim TD As New alteviaTaxDescription
      TD.ExcludeCode = pbExclude.Withholding
      TD.ShortName = "W/H"
      mEmpTaxDecs.Add(TD)
      TD.LongName = "Withholding Tax"
      TD.TaxDefinitions = New alteviaTaxDefinitions
      TD.TaxType = pbTaxType.Withholding
      TD.TaxDefinitions.Add(WH)

      Dim Prompt As alteviaPrompt
      Dim pl As New alteviaPickList
      pl.Add("N", "Normal")
      pl.Add("L", "% of Gross")
      pl.Add("X", "Exempt")
      Dim Status As New alteviaPrompt
      Status.PickList = pl
      Status.Desc = "Status"
      Status.Type = pbPromptType.Standard
      Status.ValueType = pbPromptValueType.Part
      ' Status defaults to Normal; the Exemptions and Flat % prompts below key their visibility
      ' off this prompt's value.
      Status.DeftValue = "N"
      TD.UIPrompts.Add(Status)

      '------------------------------------------------------------------------
      'Exemption
      'In Ohio you do not pay state state withholding taxes for the first $650
      'of every paycheck. This AllowanceAmt regardless of any exemptions you
      'may have filed on your W-4. So, if your gross pay for the pay period is
      '$350, you do not pay OH state taxes. If your pay is $750, you pay state
      'tax only on $100.
      '------------------------------------------------------------------------
      Prompt = New alteviaPrompt
      Prompt.Desc = "Exemptions"
      Prompt.Type = pbPromptType.ListEnd
      Prompt.SubType = pbPromptSubType.Allowances
      Prompt.ValueType = pbPromptValueType.Number
      Prompt.DeftValue = 0
      Prompt.AssocValue = mStdAllow
      ' Shown unless Status is "X" or "L", so exemptions are asked only for Normal status.
      Prompt.PromptWhen = pbPromptWhen.DependantValueNotEqual
      Prompt.DependentsOnPrompt = Status
      Prompt.DependentsOnValuesArray = New ArrayList(2)
      Prompt.DependentsOnValuesArray.Add("X")
      Prompt.DependentsOnValuesArray.Add("L")
      ' Exemptions is the second prompt added (index 1), which the earnings overrides read through
      ' PromptValues(1) and UIPrompts.Item(1); inserting a prompt before it shifts that index.
      TD.UIPrompts.Add(Prompt)

      Prompt = New alteviaPrompt
      Prompt.Desc = "Flat %"
      Prompt.Type = pbPromptType.CalculatedBasedOn
      Prompt.ValueType = pbPromptValueType.Percent
      Prompt.DeftValue = mDeftSupRate
      ' Shown only when Status is "L", the percent-of-gross choice.
      Prompt.PromptWhen = pbPromptWhen.DependantValueEqual
      Prompt.DependentsOnPrompt = Status
      Prompt.DependentsOnValuesArray = New ArrayList(1)
      Prompt.DependentsOnValuesArray.Add("L")
      TD.UIPrompts.Add(Prompt)

      '------------------------------------------------
      'Dynamic Field
      'Use this to let the user enter anything
      '------------------------------------------------
      Prompt = New alteviaPrompt
      Prompt.Desc = "Added W/H"
      ' Free amount the user can add to the withholding.
      Prompt.Type = pbPromptType.DynamicAmount
      Prompt.ValueType = pbPromptValueType.Amount
      Prompt.DeftValue = 0
      TD.UIPrompts.Add(Prompt)
   End Sub

   Private Shared Sub InitOtherTaxes()
      Dim TD As alteviaTaxDescription
      Dim TDef As alteviaTaxDefinition
      Dim TTable As alteviaTaxTable
      Dim TBracket As alteviaTaxBracket

      '-------------------------------------------------------------
      'City Tax
      '-------------------------------------------------------------
      TD = New alteviaTaxDescription
      TD.ExcludeCode = pbExclude.CityTax
      TD.ShortName = "City Tax"
      TD.LongName = "City Income Tax"
      TD.TaxDefinitions = New alteviaTaxDefinitions
      TD.TaxType = pbTaxType.LocalIncomeLiability

      Dim TheReferencedPrompt As alteviaPrompt
      TheReferencedPrompt = New alteviaPrompt
      With TheReferencedPrompt
         .Desc = TD.ShortName
         ' Looked-up rate prompt whose default "<Other>" matches the name of the zero-rate
         ' definition below; the City% prompt appears only while this value stays "<Other>".
         .Type = pbPromptType.CalculatedLookedupRate
         .ValueType = pbPromptValueType.Part
         .DeftValue = "<Other>"
      End With
      TD.UIPrompts.Add(TheReferencedPrompt)
      mEmpTaxDecs.Add(TD)

      Dim Prompt As alteviaPrompt
      Prompt = New alteviaPrompt
      Prompt.Desc = "City%"
      Prompt.Type = pbPromptType.Dynamic
      Prompt.ValueType = pbPromptValueType.Percent
      Prompt.DeftValue = 0
      Prompt.PromptWhen = pbPromptWhen.DependantValueEqual
      Prompt.DependentsOnPrompt = TheReferencedPrompt
      Prompt.DependentsOnValuesArray = New ArrayList(1)
      Prompt.DependentsOnValuesArray.Add("<Other>")
      TD.UIPrompts.Add(Prompt)

      ' One recognizer object is shared by the work-city and live-city definitions that are given
      ' CityPreTax, so any later change to it reaches all of them.
      Dim CityPreTax As New alteviaPreTaxRecognizer(True)

      ' Pre-tax plans of type Other are not recognized for these city taxes.
      CityPreTax.RecognizePlan(pbPreTaxType.Other) = False

      TDef = New alteviaTaxDefinition
      TDef = New alteviaTaxDefinition
      TTable = TDef.TaxTables.Add("")
      TDef.Name = "<Other>"
      TDef.PreTaxRec = CityPreTax
      TDef.TaxRateType = pbTaxRateType.UserEntry
      ' A zero-rate bracket from zero, so "<Other>" has no built-in rate and relies on the user's
      ' City% entry.
      TBracket = TTable.Add(0, 0, 0)
      TD.TaxDefinitions.Add(TDef)

      TDef = New alteviaTaxDefinition
      TDef.Name = "Akron"
      TDef.PreTaxRec = CityPreTax
      TDef.TaxRateType = pbTaxRateType.UserEntry
      TTable = TDef.TaxTables.Add("")
      ' A single bracket from zero with no base gives a flat rate on all taxable pay, here 2.5%.
      TBracket = TTable.Add(0, 0, 0.025)
      TD.TaxDefinitions.Add(TDef)

      TDef = New alteviaTaxDefinition
      TDef.Name = "Cincinnati"
      TDef.PreTaxRec = CityPreTax
      TDef.TaxRateType = pbTaxRateType.UserEntry
      TTable = TDef.TaxTables.Add("")
      TBracket = TTable.Add(0, 0, 0.021)
      TD.TaxDefinitions.Add(TDef)

      TDef = New alteviaTaxDefinition
      TDef.Name = "Cleveland"
      TDef.PreTaxRec = CityPreTax
      TDef.TaxRateType = pbTaxRateType.UserEntry
      TTable = TDef.TaxTables.Add("")
      TBracket = TTable.Add(0, 0, 0.025)
      TD.TaxDefinitions.Add(TDef)

      TDef = New alteviaTaxDefinition
      TDef.Name = "Columbus"
      TDef.PreTaxRec = CityPreTax
      TDef.TaxRateType = pbTaxRateType.UserEntry
      TTable = TDef.TaxTables.Add("")
      TBracket = TTable.Add(0, 0, 0.025)
      TD.TaxDefinitions.Add(TDef)

      TDef = New alteviaTaxDefinition
      TDef.Name = "Dayton"
      TDef.PreTaxRec = CityPreTax
      TDef.TaxRateType = pbTaxRateType.UserEntry
      TTable = TDef.TaxTables.Add("")
      TBracket = TTable.Add(0, 0, 0.025)
      TD.TaxDefinitions.Add(TDef)

      TDef = New alteviaTaxDefinition
      TDef.Name = "Toledo"
      TDef.PreTaxRec = CityPreTax
      TDef.TaxRateType = pbTaxRateType.UserEntry
      TTable = TDef.TaxTables.Add("")
      TBracket = TTable.Add(0, 0, 0.0225)
      TD.TaxDefinitions.Add(TDef)

      TDef = New alteviaTaxDefinition
      TTable = TDef.TaxTables.Add("")
      TDef.PreTaxRec = CityPreTax
      TDef.TaxRateType = pbTaxRateType.Combo
      TDef.Name = "Toyota Boone (NR)"
      ' Both brackets describe one capped flat rate: 93,208.50 × 0.0040945 is about 381.64, so pay
      ' above that threshold yields the fixed 381.64 and nothing more.
      TBracket = TTable.Add(93208.5, 381.64, 0)
      TBracket = TTable.Add(0, 0, 0.0040945)
      TD.TaxDefinitions.Add(TDef)

      ' Nested definitions hang under this combo definition rather than directly under the city
      ' tax description.
      TDef.NestedDefinitions = New alteviaTaxDefinitions

      Dim NestedTDef As New alteviaTaxDefinition

      NestedTDef.Name = "SCMH Tax"
      NestedTDef.TaxRateType = pbTaxRateType.Combo
      NestedTDef.PreTaxRec = CityPreTax
      TTable = NestedTDef.TaxTables.Add("")
      ' Another cap: 33,333 × 0.00075 is about 25, so the tax stops at 25 above that threshold.
      TBracket = TTable.Add(33333, 25, 0)
      TBracket = TTable.Add(0, 0, 0.00075)
      TDef.NestedDefinitions.Add(NestedTDef)

      NestedTDef = New alteviaTaxDefinition

      NestedTDef.Name = "City Of Erlanger"
      NestedTDef.TaxRateType = pbTaxRateType.UserEntry
      ' Unlike its siblings, this definition gets its own recognizer, so CityPreTax settings do
      ' not affect it.
      NestedTDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
      TTable = NestedTDef.TaxTables.Add("")
      TBracket = TTable.Add(0, 0, 0.0075)
      TDef.NestedDefinitions.Add(NestedTDef)

      TDef = New alteviaTaxDefinition
      TDef.Name = "Youngstown"
      TDef.PreTaxRec = CityPreTax
      TDef.TaxRateType = pbTaxRateType.UserEntry
      TTable = TDef.TaxTables.Add("")
      TBracket = TTable.Add(0, 0, 0.0275)
      TD.TaxDefinitions.Add(TDef)

      TDef = New alteviaTaxDefinition
      TDef.Name = "Wooster"
      TDef.PreTaxRec = CityPreTax
      TDef.TaxRateType = pbTaxRateType.UserEntry
      TTable = TDef.TaxTables.Add("")
      TBracket = TTable.Add(0, 0, 0.015)
      TD.TaxDefinitions.Add(TDef)


      '-------------------------------------------------------------------
      'School District Income Tax
      '-------------------------------------------------------------------
      TD = New alteviaTaxDescription
      TD.ExcludeCode = pbExclude.SDIT
      TD.ShortName = "SDIT"
      TD.LongName = "School District Income Tax"
      TD.TaxDefinitions = New alteviaTaxDefinitions
      TD.TaxType = pbTaxType.LocalIncomeLiability

      '---------------------------------------
      'School City Tax
      '---------------------------------------
      Prompt = New alteviaPrompt

      ' The only school district prompt has no dependency, so it is always shown; the single
      ' "<Other>" definition below carries a zero rate and leaves the rate to this entry.
      Prompt.Desc = "School Dist%"
      Prompt.Type = pbPromptType.Dynamic
      Prompt.ValueType = pbPromptValueType.Percent
      Prompt.DeftValue = 0R
      TD.UIPrompts.Add(Prompt)
      mEmpTaxDecs.Add(TD)

      '--------------------------------------------------------------------------
      'Local Tax Compliance Act (Ohio) employers are required to withhold a 
      'county, municipal, and school district tax based on where the employee
      ' works. If the employee lives in a different OH town than he works in,
      'the law also requires you to withhold the income tax for the town where
      'he/she works. If your employee lives outside of OH and works inside OH
      ' you must withhold for OH cities and school district taxes. If your 
      'business is located in OH, this includes employees wht do not work any 
      'place in the state or are working out of their homes.
      ' 
      ' This "trap" is put in to provide the ability following the above.
      '-------------------------------------------------------------------------
      CityPreTax.RecognizePlan(pbPreTaxType.Other) = False

      TDef = New alteviaTaxDefinition
      TTable = TDef.TaxTables.Add("")
      TDef.Name = "<Other>"
      TDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
      TDef.TaxRateType = pbTaxRateType.UserEntry
      TBracket = TTable.Add(0, 0, 0)
      TD.TaxDefinitions.Add(TDef)
      '----------------------------------------------------------------------

      '-------------------------------------------------------------
      'Live City Tax
      '-------------------------------------------------------------
      TD = New alteviaTaxDescription
      TD.ExcludeCode = pbExclude.CityTaxLive
      TD.ShortName = "City-Tax(Live)"
      TD.LongName = "City Income Tax (Live)"
      TD.TaxDefinitions = New alteviaTaxDefinitions
      TD.TaxType = pbTaxType.LocalIncomeLiability

      ' Same lookup-plus-"<Other>" arrangement as the work-city tax, but with its own prompt
      ' instance so the two selections stay independent.
      TheReferencedPrompt = New alteviaPrompt
      With TheReferencedPrompt
         .Desc = TD.ShortName
         .Type = pbPromptType.CalculatedLookedupRate
         .ValueType = pbPromptValueType.Part
         .DeftValue = "<Other>"
      End With
      TD.UIPrompts.Add(TheReferencedPrompt)
      mEmpTaxDecs.Add(TD)

      Prompt = New alteviaPrompt
      Prompt.Desc = "City-Tx(Live)%"
      Prompt.Type = pbPromptType.Dynamic
      Prompt.ValueType = pbPromptValueType.Percent
      Prompt.DeftValue = 0R
      Prompt.PromptWhen = pbPromptWhen.DependantValueEqual
      Prompt.DependentsOnPrompt = TheReferencedPrompt
      Prompt.DependentsOnValuesArray = New ArrayList(1)
      Prompt.DependentsOnValuesArray.Add("<Other>")
      TD.UIPrompts.Add(Prompt)

      TDef = New alteviaTaxDefinition
      TTable = TDef.TaxTables.Add("")
      TDef.Name = "<Other>"
      TDef.PreTaxRec = CityPreTax
      TDef.TaxRateType = pbTaxRateType.UserEntry
      TBracket = TTable.Add(0, 0, 0)
      TD.TaxDefinitions.Add(TDef)

      TDef = New alteviaTaxDefinition
      TDef.Name = "Akron"
      TDef.PreTaxRec = CityPreTax
      TDef.TaxRateType = pbTaxRateType.UserEntry
      TTable = TDef.TaxTables.Add("")
      ' Residence rates differ from the work-city list in places, e.g. Akron here is 2.25% against
      ' 2.5%, and Wooster is 1% against 1.5%.
      TBracket = TTable.Add(0, 0, 0.0225)
      TD.TaxDefinitions.Add(TDef)

      TDef = New alteviaTaxDefinition
      TDef.Name = "Cincinnati"
      TDef.PreTaxRec = CityPreTax
      TDef.TaxRateType = pbTaxRateType.UserEntry
      TTable = TDef.TaxTables.Add("")
      TBracket = TTable.Add(0, 0, 0.021)
      TD.TaxDefinitions.Add(TDef)

      TDef = New alteviaTaxDefinition
      TDef.Name = "Cleveland"
      TDef.PreTaxRec = CityPreTax
      TDef.TaxRateType = pbTaxRateType.UserEntry
      TTable = TDef.TaxTables.Add("")
      TBracket = TTable.Add(0, 0, 0.025)
      TD.TaxDefinitions.Add(TDef)

      TDef = New alteviaTaxDefinition
      TDef.Name = "Columbus"
      TDef.PreTaxRec = CityPreTax
      TDef.TaxRateType = pbTaxRateType.UserEntry
      TTable = TDef.TaxTables.Add("")
      TBracket = TTable.Add(0, 0, 0.025)
      TD.TaxDefinitions.Add(TDef)

      TDef = New alteviaTaxDefinition
      TDef.Name = "Dayton"
      TDef.PreTaxRec = CityPreTax
      TDef.TaxRateType = pbTaxRateType.UserEntry
      TTable = TDef.TaxTables.Add("")
      TBracket = TTable.Add(0, 0, 0.025)
      TD.TaxDefinitions.Add(TDef)

      TDef = New alteviaTaxDefinition
      TDef.Name = "Toledo"
      TDef.PreTaxRec = CityPreTax
      TDef.TaxRateType = pbTaxRateType.UserEntry
      TTable = TDef.TaxTables.Add("")
      TBracket = TTable.Add(0, 0, 0.0225)
      TD.TaxDefinitions.Add(TDef)

      TDef = New alteviaTaxDefinition
      TDef.Name = "Youngstown"
      TDef.PreTaxRec = CityPreTax
      TDef.TaxRateType = pbTaxRateType.UserEntry
      TTable = TDef.TaxTables.Add("")
      TBracket = TTable.Add(0, 0, 0.0275)
      TD.TaxDefinitions.Add(TDef)

      TDef = New alteviaTaxDefinition
      TDef.Name = "Wooster"
      TDef.PreTaxRec = CityPreTax
      TDef.TaxRateType = pbTaxRateType.UserEntry
      TTable = TDef.TaxTables.Add("")
      TBracket = TTable.Add(0, 0, 0.01)
      TD.TaxDefinitions.Add(TDef)
   End Sub

   ''' <summary>
   ''' Instance data comes from the shared members set by Init; the description collections are
   ''' assigned, not rebuilt, so every instance works from the objects built once per type.
   ''' </summary>
   Friend Sub New(ByVal IsDemo As Boolean)
      mIsDemo = IsDemo
      Me.mDemoStatus = "N"

      'Copy shared mbrs to instance mbrs
      MyBase.mImplementationDate = mImplementationDate
      MyBase.mTaxObjId = mTaxObjId
      MyBase.mTaxObjName = mTaxObjName
      MyBase.mEffectiveDate = mEffectiveDate
      MyBase.mEmpTaxDecs = mEmpTaxDecs
      MyBase.mEmperTaxDecs = mEmperTaxDecs
      MyBase.mDeftSupRate = mDeftSupRate
      MyBase.mBonusRate = mBonusRate
      MyBase.mBonusRateTip = mBonusRateTip

      'Init each instance (can touch only inst. mbrs)
      Me.InitEmpTaxes()
      Me.InitEmperTaxes()

      mTaxGuideLink = "http://www.tax.ohio.gov/Portals/0/employer_withholding/Instructions/2015%20Instructions/WTH_Instructions.pdf"
      mTaxGuideName = "Employer Withholding Instrctions"

      mW4Link = "http://www.tax.ohio.gov/portals/0/forms/employer_withholding/generic/wth_it4.pdf"
      mW4Name = "IT-4"
   End Sub

   Protected Overrides Function GetTaxableEarnings(ByVal TheTax As alteviaTax, ByVal SD As alteviaTaxDefinition, ByRef Neg As Boolean) As Double
      'Std allowance applies only to Sch Dist taxes
      If TheTax.TaxDescription.ExcludeCode <> pbExclude.SDIT Then
         Return MyBase.GetTaxableEarnings(TheTax, SD, Neg)
      End If

      Dim TaxablePay As Double = MyBase.GetTaxableEarnings(TheTax, SD, Neg)

      ' The allowance is an annual figure, so pay is annualized before it is subtracted and
      ' de-annualized afterward.
      TaxablePay = Annualize(TaxablePay)

      ' Reads the Exemptions value from the first employee tax; in the order Init adds
      ' descriptions, withholding comes first and Exemptions is its second prompt.
      Dim NumOfExemp As Double = mEmpTaxes(0).PromptValues(1)
      ' The allowance is applied once a year per exemption. For example, $500 weekly with a
      ' factor of 52 is $26,000; 2 exemptions remove $1,300, leaving $24,700, which
      ' de-annualizes to $475. The result is floored at zero, so a large exemption count gives
      ' no taxable amount.
      TaxablePay -= (NumOfExemp * mStdAllow)
      If TaxablePay < 0 Then TaxablePay = 0
      TaxablePay = DeAnnualize(TaxablePay)

      Return TaxablePay

   End Function
   ''' <summary>
   ''' Mirrors GetTaxableEarnings step for step while writing each step to CalcDesc; its numbers
   ''' must stay identical to that method's or the description will not match the amount withheld.
   ''' </summary>
   Protected Overrides Function GetTaxableEarningsDesc(ByVal TheTax As alteviaTax, ByVal SD As alteviaTaxDefinition, ByRef Neg As Boolean) As Double
      'Std allowance applies only to Sch Dist taxes
      If TheTax.TaxDescription.ExcludeCode <> pbExclude.SDIT Then
         Return MyBase.GetTaxableEarningsDesc(TheTax, SD, Neg)
      End If

      ' Returns zero earnings for the "<Other>" school district definition when the tax's override
      ' rate is -1; under Option Compare Text this name check ignores case.
      If SD.Name = "<Other>" AndAlso TheTax.OverRideRate = -1 Then Return 0

      Dim TaxablePay As Double = MyBase.GetTaxableEarningsDesc(TheTax, SD, Neg)
      Dim TP2 As Double = TaxablePay
      Dim CalcStr As String

      TaxablePay = Annualize(TaxablePay)
      ' A factor of 1 means per-period pay already equals annual pay, so the annualizing line is
      ' left out of the description.
      If Me.mPayPeriodMgr.AnnualizationFactor <> 1 Then
         CalcStr = String.Format("{0:C} annualized is {1:C}", TP2, TaxablePay)
         TheTax.CalcDesc.Add(CalcStr)
      End If

      Dim NumOfExemp As Double = mEmpTaxes(0).PromptValues(1)
      Dim PromptDesc As String = mEmpTaxes(0).TaxDescription.UIPrompts.Item(1).Desc
      TP2 = TaxablePay
      TaxablePay -= (NumOfExemp * mStdAllow)
      If TaxablePay < 0 Then TaxablePay = 0
      ' Logs the before amount, exemption count, prompt caption, allowance and floored result;
      ' with 26,000, 2 exemptions and 650 each, the result shown is 24,700.
      CalcStr = String.Format("{0:C} reduced by {1:N0}({2}={3:N0}) is {4:C}", _
                              TP2, _
                              NumOfExemp, _
                              PromptDesc, _
                              mStdAllow, _
                              TaxablePay)
      TheTax.CalcDesc.Add(CalcStr)

      TP2 = TaxablePay
      TaxablePay = DeAnnualize(TaxablePay)
      If Me.mPayPeriodMgr.AnnualizationFactor <> 1 Then
         CalcStr = String.Format("{0:C} de-annualized is {1:C}", TP2, TaxablePay)
         TheTax.CalcDesc.Add(CalcStr)
      End If

      Return TaxablePay

   End Function
   Protected Overrides Sub PostTaxCredits(ByVal TheTax As alteviaTax)
      'Withholding Retaining Reductions: 3.2% reduction is treated as 
      'an increase in withholding. Essentially allows both employer & 
      'employee to retain this amount as income.
      With TheTax
         ' Scales the computed tax by 1.032: 46.85 becomes 48.3492, which is rounded to 48.35 and,
         ' if whole-dollar rounding is on, to 48.
         .Tax = .Tax * 1.032
         ' Cents are rounded before whole dollars, so whole-dollar rounding starts from the
         ' scaled, cent-rounded tax.
         .Tax = Math.Round(.Tax, 2, MidpointRounding.AwayFromZero)
         If .WholeDollarRound Then
            .Tax = Math.Round(.Tax, 0, MidpointRounding.AwayFromZero)
         End If
      End With
   End Sub

   Protected Overrides Sub PostTaxCreditsDesc(ByVal TheTax As alteviaTax)
      Dim CalcStr As String = ""
      Dim Tax As Double = 0

      'Withholding Daw-Down: 3.2% reduction is treated as 
      'an increase in withholding. Essentially allows both employer & 
      'employee to retain this amount as income.
      With TheTax
         Tax = .Tax
         ' Same arithmetic and order as PostTaxCredits, with the multiplication and any
         ' whole-dollar step logged to CalcDesc.
         .Tax = .Tax * 1.032
         .Tax = Math.Round(.Tax, 2, MidpointRounding.AwayFromZero)
         ' The N3 format shows the factor as 1.032 instead of rounding it to two places.
         CalcStr = String.Format("{0:C} multiplied by {1:N3} is {2:C}", Tax, 1.032, .Tax)
         .CalcDesc.Add(CalcStr)
         If .WholeDollarRound Then
            .Tax = Math.Round(.Tax, 0, MidpointRounding.AwayFromZero)
            CalcStr = String.Format("Whole dollar rounding requested, tax is {0:C}", .Tax)
            .CalcDesc.Add(CalcStr)
         End If
      End With
   End Sub

   Protected Overrides Sub CalcEmployeeWHTax(ByVal TheTax As alteviaTax)
      'Save the value for whole dollar rounding & turn it off during
      'the original calculation and restore it after the calc has
      'occured. By doing this we ensure the .01's are preserved for
      'the level 2 calc done for this tax. Lame but has to be done
      '  because states may not do whole dollar rounding!
      '-----------------------------------------------------------
      Dim tmpWholeDollar As Boolean = TheTax.WholeDollarRound
      ' Keeps the caller's setting so it can be restored after the base calculation.
      If tmpWholeDollar Then
         TheTax.WholeDollarRound = False
      End If

      'Calc the original tax: no reductions - withhold for all gross
      MyBase.CalcEmployeeWHTax(TheTax)

      'Restore whole dollar value
      TheTax.WholeDollarRound = tmpWholeDollar
   End Sub

   Public Overrides ReadOnly Property ViewTaxTables() As String()
      Get
         Dim SD As String() = MyBase.ViewTaxTables
         ' ReDim takes an upper bound, so using the current length grows the array by exactly one
         ' slot for the note about the 1.032 factor.
         ReDim Preserve SD(SD.Length)
         SD(SD.Length - 1) = "These amounts are multiplied by 1.032"
         Return SD
      End Get
   End Property

End Class
