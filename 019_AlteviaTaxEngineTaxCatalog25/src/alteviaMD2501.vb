' Defines a state tax object. A shared constructor builds the employee tax descriptions once:
' withholding with bracket tables and prompts, then a county income tax with one definition per
' county. Each instance copies those shared settings into its base fields. The base class drives
' calculation through the hooks overridden here: OtherPreTaxCredit takes a standard deduction off
' taxable earnings, GetTaxableEarnings turns county earnings into an annual figure less the
' deduction and exemptions, and CalcEmployeeLocalTax zeroes the county tax at low annual earnings.
' Each calculation routine has a Desc twin that repeats the arithmetic while writing lines to
' CalcDesc, so a change to one must be made to both.
Imports Altevia
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2
Public NotInheritable Class alteviaMD2501
	Inherits alteviaTaxObject

	''' <summary>
	''' Shared state filled once by Init and copied into each instance's base fields by the instance
	''' constructor, so all instances start from the same settings.
	''' </summary>
	Private Shared mTaxObjId As pbTaxObjId
	Private Shared mTaxObjName As String
	Private Shared mEffectiveDate As Date
	Private Shared mImplementationDate As Date
	''' <summary>
	''' Employee tax descriptions in build order: the withholding description is added first (index
	''' 0) and the county tax second, and InitOtherTaxes depends on that order.
	''' </summary>
	Private Shared mEmpTaxDecs As New alteviaTaxDescriptions()
	''' <summary>
	''' Employer descriptions; no code in this class adds to it.
	''' </summary>
	Private Shared mEmperTaxDecs As New alteviaTaxDescriptions()
	''' <summary>
	''' Default supplemental rate, used both as the withholding definition's default rate and as the
	''' default of the Flat % prompt.
	''' </summary>
	Private Shared mDeftSupRate As Double
	Private Shared mBonusRate As Double
	Private Shared mBonusRateTip As String = ""
	''' <summary>
	''' Cap and floor, in annual dollars, on the standard deduction; 15% of annualized earnings is
	''' clamped into 1,850..2,800.
	''' </summary>
	Private Const mMaxAllow As Double = 2800
	Private Const mMinAllow As Double = 1850
	''' <summary>
	''' Annual amount subtracted per exemption from county taxable earnings, also attached to the
	''' Exemptions prompt as its associated value.
	''' </summary>
	Private Const mStdAllow As Double = 3200
	''' <summary>
	''' Annualized total earnings at or below this amount give a county tax of zero.
	''' </summary>
	Private Const mBaseWage As Double = 5000
	Private Const mStdDedRate As Double = 0.15

	''' <summary>
	''' Runs once before the class is first used, so every instance finds the tables already built.
	''' </summary>
	Shared Sub New()
		Init()
	End Sub

	''' <summary>
	''' Sets identity and rates, then builds the descriptions; InitWH must run before InitOtherTaxes
	''' because the county definitions reuse the pre-tax recognizer of the withholding definition at
	''' index 0.
	''' </summary>
	Private Shared Sub Init()
		mTaxObjId = pbTaxObjId.MD
		mTaxObjName = "MaryLand"
		mEffectiveDate = DateChange.ChangeDate("1-1-2025")
		mImplementationDate = DateChange.ChangeDate("1-1-2025")

		mDeftSupRate = 0.0575
		mBonusRate = 0.0575
		mBonusRateTip = ""

		'--WH--
		InitWH()
		InitOtherTaxes()
	End Sub

	''' <summary>
	''' Builds the withholding description: one percent-based definition with bracket tables keyed
	''' by status, plus the UI prompts that feed it.
	''' </summary>
	Private Shared Sub InitWH()
		Dim Exemption As alteviaPrompt
		Dim Status As alteviaPrompt
		Dim PickList As alteviaPickList
		Dim TaxTable As alteviaTaxTable
		Dim WHDef As New alteviaTaxDefinition()

		WHDef.TaxRateType = pbTaxRateType.Percent
		WHDef.Name = "W/H"
		WHDef.ReqWholeDollarRound = False

		WHDef.DeftRate = mDeftSupRate
		' 401(k) and section 125 plans are flagged as recognized pre-tax plans; the county
		' definitions reuse this same recognizer.
		WHDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
		WHDef.PreTaxRec.RecognizePlan(pbPreTaxType._401K) = True
		WHDef.PreTaxRec.RecognizePlan(pbPreTaxType._125) = True

		WHDef.TaxTables = New alteviaTaxTables()

		' Rows run from the highest threshold down, and each row's second value is the tax
		' accumulated at its threshold: 100,000 x 4.75% = 4,750, then 4,750 + 25,000 x 5% = 6,000
		' at 125,000. With the band above a threshold taxed at its rate, 130,000 would come to
		' 6,000 + 5,000 x 5.25% = 6,262.50.
		TaxTable = WHDef.TaxTables.Add("S")
		TaxTable.Add(250000, 12812.5, 0.0575)
		TaxTable.Add(150000, 7312.5, 0.055)
		TaxTable.Add(125000, 6000, 0.0525)
		TaxTable.Add(100000, 4750, 0.05)
		TaxTable.Add(0, 0, 0.0475)

		' Married table built the same way: 150,000 x 4.75% = 7,125, plus 25,000 x 5% gives 8,375
		' at 175,000, plus 50,000 x 5.25% gives 11,000 at 225,000.
		TaxTable = WHDef.TaxTables.Add("M")
		TaxTable.Add(300000, 15125, 0.0575)
		TaxTable.Add(225000, 11000, 0.055)
		TaxTable.Add(175000, 8375, 0.0525)
		TaxTable.Add(150000, 7125, 0.05)
		TaxTable.Add(0, 0, 0.0475)

		Dim WH As New alteviaTaxDescription()
		WH.ExcludeCode = pbExclude.WHtax
		WH.ShortName = "W/H"
		mEmpTaxDecs.Add(WH)
		WH.LongName = "Withholding Tax"
		WH.TaxDefinitions = New alteviaTaxDefinitions()
		WH.TaxType = pbTaxType.Withholding
		WH.TaxDefinitions.Add(WHDef)

		' Status keys S and M match the two table names above; L and X have no table here.
		PickList = New alteviaPickList()
		PickList.Add("S", "Single", , "S")
		PickList.Add("M", "Married/HofH", , "M")
		PickList.Add("L", "L-Flat %", , "L")
		PickList.Add("X", "Exempt", , "X")

		Status = New alteviaPrompt()
		Status.PickList = PickList
		Status.Desc = "Status"
		Status.Type = pbPromptType.dropdown
		Status.ValueType = pbPromptValueType.String
		' Default status is M, so the married table applies until the status is changed.
		Status.DeftValue = "M"
		WH.UIPrompts.Add(Status)

		' Exemptions prompt, tied to Status through the values X and L under UserDependent rules;
		' GetTaxableEarnings reads this count by the Exemptions sub-type and multiplies it by
		' 3,200.
		Exemption = New alteviaPrompt()
		Exemption.Desc = "Exemptions"
		Exemption.Type = pbPromptType.count
		Exemption.SubType = pbPromptSubType.Exemptions
		Exemption.ValueType = pbPromptValueType.alteviaNumber
		Exemption.DeftValue = 0
		Exemption.AssocValue = mStdAllow
		Exemption.PromptWhen = pbPromptWhen.UserDependent
		Exemption.DependentsOnPrompt = Status

		Exemption.DependentsOnValuesArray = New ArrayList(2)
		Exemption.DependentsOnValuesArray.Add("X")
		Exemption.DependentsOnValuesArray.Add("L")
		WH.UIPrompts.Add(Exemption)

		' Flat % prompt, linked to the Status value L and defaulting to the 5.75% supplemental
		' rate.
		Exemption = New alteviaPrompt()
		Exemption.Desc = "Flat %"
		Exemption.Type = pbPromptType.pbSuplemental
		Exemption.ValueType = pbPromptValueType.PercentValue
		Exemption.DeftValue = mDeftSupRate
		Exemption.PromptWhen = pbPromptWhen.TaxDependent
		Exemption.DependentsOnPrompt = Status

		Exemption.DependentsOnValuesArray = New ArrayList(1)
		Exemption.DependentsOnValuesArray.Add("L")
		WH.UIPrompts.Add(Exemption)

		' Fixed extra withholding amount, default zero, with no dependency on Status.
		Exemption = New alteviaPrompt()
		Exemption.Desc = "Added W/H"
		Exemption.Type = pbPromptType.money
		Exemption.ValueType = pbPromptValueType.alteviaCurrency
		Exemption.DeftValue = 0
		WH.UIPrompts.Add(Exemption)
	End Sub

	''' <summary>
	''' Builds the county income tax description: a county chooser, a rate-style chooser, and one
	''' definition per county. Each definition has an exact table E and a bucketed table B that
	''' match the chooser's keys.
	''' </summary>
	Private Shared Sub InitOtherTaxes()
		Dim DeftPreTaxRec As alteviaPreTaxRecognizer
		Dim Prompt As alteviaPrompt
		Dim TT As alteviaTaxTable
		Dim DeftTaxBktsIdx As alteviaTaxBracket
		Dim County As New alteviaTaxDescription()

		' This exclude code is what GetTaxableEarnings and GetTaxableEarningsDesc test before
		' applying the county-only annual deduction and exemptions.
		County.ExcludeCode = pbExclude.CountyTax
		County.ShortName = "Cnty Tx"
		County.LongName = "County Income Tax"
		County.TaxDefinitions = New alteviaTaxDefinitions()
		County.TaxType = pbTaxType.LocalTax

		Prompt = New alteviaPrompt()
		Prompt.Desc = County.ShortName
		Prompt.Type = pbPromptType.User
		Prompt.ValueType = pbPromptValueType.String
		' The <None> default matches the name of the first definition, which has zero rates.
		Prompt.DeftValue = "<None>"
		County.UIPrompts.Add(Prompt)

		mEmpTaxDecs.Add(County)

		' Rate-style chooser whose keys B and E are the table names every county definition
		' carries; the default is E.
		Dim Prompt2 As New alteviaPrompt()
		Prompt2.Desc = "Which Rate?"
		Prompt2.Type = pbPromptType.dropdown
		Prompt2.ValueType = pbPromptValueType.String
		Prompt2.DeftValue = "E"
		Dim PickList As New alteviaPickList()
		PickList.Add("B", "'Bucketed'")
		PickList.Add("E", "Exact")
		Prompt2.PickList = PickList
		Prompt2.PromptWhen = pbPromptWhen.UserDependent
		Prompt2.DependentsOnPrompt = Prompt


		County.UIPrompts.Add(Prompt2)
		' The dependency list is filled after the prompt is added to UIPrompts and links it to the
		' county prompt's <None> value.
		Prompt2.DependentsOnValuesArray = New ArrayList(1)
		Prompt2.DependentsOnValuesArray.Add("<None>")

		' Taken from the withholding definition built in InitWH, so the county tax recognizes the
		' same pre-tax plans.
		DeftPreTaxRec = mEmpTaxDecs(0).TaxDefinitions(0).PreTaxRec
		Dim DeftTaxDef As New alteviaTaxDefinition()
		' Zero-rate fallback definition named <None>; it has both E and B tables, so either rate
		' style resolves.
		TT = DeftTaxDef.TaxTables.Add("E")
		DeftTaxDef.Name = "<None>"
		DeftTaxDef.PreTaxRec = DeftPreTaxRec
		DeftTaxDef.TaxRateType = pbTaxRateType.Percent
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.0)
		TT = DeftTaxDef.TaxTables.Add("B")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.0)
		County.TaxDefinitions.Add(DeftTaxDef)

		DeftTaxDef = New alteviaTaxDefinition()
		DeftTaxDef.PreTaxRec = DeftPreTaxRec
		DeftTaxDef.TaxRateType = pbTaxRateType.Percent

		' Each county gets one flat row starting at zero earnings, and its E and B rates can
		' differ, here 3.03% exact against 3.10% bucketed.
		DeftTaxDef.Name = "Allegany"
		TT = DeftTaxDef.TaxTables.Add("E")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.0303)
		TT = DeftTaxDef.TaxTables.Add("B")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.031)
		County.TaxDefinitions.Add(DeftTaxDef)

		DeftTaxDef = New alteviaTaxDefinition()
		DeftTaxDef.PreTaxRec = DeftPreTaxRec
		DeftTaxDef.TaxRateType = pbTaxRateType.Percent

		DeftTaxDef.Name = "Anne Arundel"
		TT = DeftTaxDef.TaxTables.Add("E")
		' The exact table has two bands: 2.70% up to 50,000, then 2.81% above it. The second
		' value, 1,350, is the tax at the threshold (50,000 x 2.7%). The bucketed table is a flat
		' 2.85%.
		DeftTaxBktsIdx = TT.Add(50000, 1350, 0.0281)
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.027)
		TT = DeftTaxDef.TaxTables.Add("B")
		DeftTaxBktsIdx = TT.Add(0, 0, 0.0285)
		County.TaxDefinitions.Add(DeftTaxDef)

		DeftTaxDef = New alteviaTaxDefinition()
		DeftTaxDef.PreTaxRec = DeftPreTaxRec
		DeftTaxDef.TaxRateType = pbTaxRateType.Percent

		DeftTaxDef.Name = "Baltimore"
		TT = DeftTaxDef.TaxTables.Add("E")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.032)
		TT = DeftTaxDef.TaxTables.Add("B")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.032)
		County.TaxDefinitions.Add(DeftTaxDef)

		DeftTaxDef = New alteviaTaxDefinition()
		DeftTaxDef.PreTaxRec = DeftPreTaxRec
		DeftTaxDef.TaxRateType = pbTaxRateType.Percent

		DeftTaxDef.Name = "Baltimore City"
		TT = DeftTaxDef.TaxTables.Add("E")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.032)
		TT = DeftTaxDef.TaxTables.Add("B")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.032)
		County.TaxDefinitions.Add(DeftTaxDef)

		DeftTaxDef = New alteviaTaxDefinition()
		DeftTaxDef.PreTaxRec = DeftPreTaxRec
		DeftTaxDef.TaxRateType = pbTaxRateType.Percent

		DeftTaxDef.Name = "Calvert"
		TT = DeftTaxDef.TaxTables.Add("E")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.03)
		TT = DeftTaxDef.TaxTables.Add("B")
		DeftTaxBktsIdx = TT.Add(0.0, 0.0, 0.03)
		County.TaxDefinitions.Add(DeftTaxDef)

		DeftTaxDef = New alteviaTaxDefinition()
		DeftTaxDef.PreTaxRec = DeftPreTaxRec
		DeftTaxDef.TaxRateType = pbTaxRateType.Percent

		DeftTaxDef.Name = "Caroline"
		TT = DeftTaxDef.TaxTables.Add("E")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.03)
		TT = DeftTaxDef.TaxTables.Add("B")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.03)
		County.TaxDefinitions.Add(DeftTaxDef)

		DeftTaxDef = New alteviaTaxDefinition()
		DeftTaxDef.PreTaxRec = DeftPreTaxRec
		DeftTaxDef.TaxRateType = pbTaxRateType.Percent

		DeftTaxDef.Name = "Carroll"
		TT = DeftTaxDef.TaxTables.Add("E")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.0303)
		TT = DeftTaxDef.TaxTables.Add("B")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.031)
		County.TaxDefinitions.Add(DeftTaxDef)

		DeftTaxDef = New alteviaTaxDefinition()
		DeftTaxDef.PreTaxRec = DeftPreTaxRec
		DeftTaxDef.TaxRateType = pbTaxRateType.Percent

		DeftTaxDef.Name = "Cecil"
		TT = DeftTaxDef.TaxTables.Add("E")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.028)
		TT = DeftTaxDef.TaxTables.Add("B")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.03)
		County.TaxDefinitions.Add(DeftTaxDef)

		DeftTaxDef = New alteviaTaxDefinition()
		DeftTaxDef.PreTaxRec = DeftPreTaxRec
		DeftTaxDef.TaxRateType = pbTaxRateType.Percent
		DeftTaxDef.Name = "Charles"
		TT = DeftTaxDef.TaxTables.Add("E")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.0303)
		TT = DeftTaxDef.TaxTables.Add("B")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.031)

		County.TaxDefinitions.Add(DeftTaxDef)

		DeftTaxDef = New alteviaTaxDefinition()
		DeftTaxDef.PreTaxRec = DeftPreTaxRec
		DeftTaxDef.TaxRateType = pbTaxRateType.Percent

		DeftTaxDef.Name = "Dorchester"
		TT = DeftTaxDef.TaxTables.Add("E")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.032)
		TT = DeftTaxDef.TaxTables.Add("B")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.032)
		County.TaxDefinitions.Add(DeftTaxDef)

		DeftTaxDef = New alteviaTaxDefinition()
		DeftTaxDef.PreTaxRec = DeftPreTaxRec
		DeftTaxDef.TaxRateType = pbTaxRateType.Percent
		DeftTaxDef.Name = "Frederick"
		TT = DeftTaxDef.TaxTables.Add("E")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.0296)
		TT = DeftTaxDef.TaxTables.Add("B")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.03)
		County.TaxDefinitions.Add(DeftTaxDef)

		DeftTaxDef = New alteviaTaxDefinition()
		DeftTaxDef.PreTaxRec = DeftPreTaxRec
		DeftTaxDef.TaxRateType = pbTaxRateType.Percent
		DeftTaxDef.Name = "Garrett"
		TT = DeftTaxDef.TaxTables.Add("E")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.0265)
		TT = DeftTaxDef.TaxTables.Add("B")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.0265)
		County.TaxDefinitions.Add(DeftTaxDef)

		DeftTaxDef = New alteviaTaxDefinition()
		DeftTaxDef.PreTaxRec = DeftPreTaxRec
		DeftTaxDef.TaxRateType = pbTaxRateType.Percent

		DeftTaxDef.Name = "Harford"
		TT = DeftTaxDef.TaxTables.Add("E")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.0306)
		TT = DeftTaxDef.TaxTables.Add("B")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.031)
		County.TaxDefinitions.Add(DeftTaxDef)

		DeftTaxDef = New alteviaTaxDefinition()
		DeftTaxDef.PreTaxRec = DeftPreTaxRec
		DeftTaxDef.TaxRateType = pbTaxRateType.Percent

		DeftTaxDef.Name = "Howard"
		TT = DeftTaxDef.TaxTables.Add("E")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.032)
		TT = DeftTaxDef.TaxTables.Add("B")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.032)
		County.TaxDefinitions.Add(DeftTaxDef)

		DeftTaxDef = New alteviaTaxDefinition()
		DeftTaxDef.PreTaxRec = DeftPreTaxRec
		DeftTaxDef.TaxRateType = pbTaxRateType.Percent

		DeftTaxDef.Name = "Kent"
		TT = DeftTaxDef.TaxTables.Add("E")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.032)
		TT = DeftTaxDef.TaxTables.Add("B")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.032)
		County.TaxDefinitions.Add(DeftTaxDef)

		DeftTaxDef = New alteviaTaxDefinition()
		DeftTaxDef.PreTaxRec = DeftPreTaxRec
		DeftTaxDef.TaxRateType = pbTaxRateType.Percent
		DeftTaxDef.Name = "Montgomery"
		TT = DeftTaxDef.TaxTables.Add("E")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.032)
		TT = DeftTaxDef.TaxTables.Add("B")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.032)
		County.TaxDefinitions.Add(DeftTaxDef)

		DeftTaxDef = New alteviaTaxDefinition()
		DeftTaxDef.PreTaxRec = DeftPreTaxRec
		DeftTaxDef.TaxRateType = pbTaxRateType.Percent
		' Non-resident is one more entry in the county list, at a flat 2.25% in both tables.
		DeftTaxDef.Name = "Non-Resident"
		TT = DeftTaxDef.TaxTables.Add("E")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.0225)
		TT = DeftTaxDef.TaxTables.Add("B")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.0225)
		County.TaxDefinitions.Add(DeftTaxDef)

		DeftTaxDef = New alteviaTaxDefinition()
		DeftTaxDef.PreTaxRec = DeftPreTaxRec
		DeftTaxDef.TaxRateType = pbTaxRateType.Percent

		DeftTaxDef.Name = "Prince George's"
		TT = DeftTaxDef.TaxTables.Add("E")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.032)
		TT = DeftTaxDef.TaxTables.Add("B")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.032)
		County.TaxDefinitions.Add(DeftTaxDef)


		DeftTaxDef = New alteviaTaxDefinition()
		DeftTaxDef.PreTaxRec = DeftPreTaxRec
		DeftTaxDef.TaxRateType = pbTaxRateType.Percent
		DeftTaxDef.Name = "Queen Anne's"
		TT = DeftTaxDef.TaxTables.Add("E")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.032)
		TT = DeftTaxDef.TaxTables.Add("B")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.032)
		County.TaxDefinitions.Add(DeftTaxDef)

		DeftTaxDef = New alteviaTaxDefinition()
		DeftTaxDef.PreTaxRec = DeftPreTaxRec
		DeftTaxDef.TaxRateType = pbTaxRateType.Percent

		DeftTaxDef.Name = "St.Mary's"
		TT = DeftTaxDef.TaxTables.Add("E")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.0317)
		TT = DeftTaxDef.TaxTables.Add("B")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.032)
		County.TaxDefinitions.Add(DeftTaxDef)

		DeftTaxDef = New alteviaTaxDefinition()
		DeftTaxDef.PreTaxRec = DeftPreTaxRec
		DeftTaxDef.TaxRateType = pbTaxRateType.Percent

		DeftTaxDef.Name = "Somerset"
		TT = DeftTaxDef.TaxTables.Add("E")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.032)
		TT = DeftTaxDef.TaxTables.Add("B")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.032)
		County.TaxDefinitions.Add(DeftTaxDef)

		DeftTaxDef = New alteviaTaxDefinition()
		DeftTaxDef.PreTaxRec = DeftPreTaxRec
		DeftTaxDef.TaxRateType = pbTaxRateType.Percent
		DeftTaxDef.Name = "Talbot"
		TT = DeftTaxDef.TaxTables.Add("E")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.024)
		TT = DeftTaxDef.TaxTables.Add("B")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.024)
		County.TaxDefinitions.Add(DeftTaxDef)

		DeftTaxDef = New alteviaTaxDefinition()
		DeftTaxDef.PreTaxRec = DeftPreTaxRec
		DeftTaxDef.TaxRateType = pbTaxRateType.Percent

		DeftTaxDef.Name = "Washington"
		TT = DeftTaxDef.TaxTables.Add("E")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.032)
		TT = DeftTaxDef.TaxTables.Add("B")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.032)
		County.TaxDefinitions.Add(DeftTaxDef)

		DeftTaxDef = New alteviaTaxDefinition()
		DeftTaxDef.PreTaxRec = DeftPreTaxRec
		DeftTaxDef.TaxRateType = pbTaxRateType.Percent

		DeftTaxDef.Name = "Wicomico"
		TT = DeftTaxDef.TaxTables.Add("E")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.032)
		TT = DeftTaxDef.TaxTables.Add("B")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.032)
		County.TaxDefinitions.Add(DeftTaxDef)

		DeftTaxDef = New alteviaTaxDefinition()
		DeftTaxDef.PreTaxRec = DeftPreTaxRec
		DeftTaxDef.TaxRateType = pbTaxRateType.Percent
		DeftTaxDef.Name = "Worcester"
		TT = DeftTaxDef.TaxTables.Add("E")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.0225)
		TT = DeftTaxDef.TaxTables.Add("B")
		DeftTaxBktsIdx = TT.Add(0.0, 0, 0.0225)
		County.TaxDefinitions.Add(DeftTaxDef)
	End Sub

	''' <summary>
	''' Copies the shared, already-built settings into the base fields, then sets guide and form
	''' labels, and only after that builds the employee and employer tax lists.
	''' </summary>
	Friend Sub New(ByVal IsDemo As Boolean)
		'--establish characteristics of this tax object--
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
		mTaxGuideLink = "https://marylandtaxes.gov/forms/25-forms/Withholding-Guide.pdf"
		mTaxGuideName = "Withholding Guide"
		mW4Name = "MW507"
		mW4Link = "http://forms.marylandtaxes.com/current_forms/mw507.pdf"

		'--set up the taxes(employee & employer) applicable for this object--
		InitEmpTaxes()
		InitEmperTaxes()
	End Sub

	''' <summary>
	''' Takes the annual standard deduction from GetDeduction off the tax's taxable earnings; this
	''' path writes no CalcDesc lines.
	''' </summary>
	Protected Overrides Sub OtherPreTaxCredit(ByVal TheTax As alteviaTax)
		TheTax.TaxableEarnings -= GetDeduction(TheTax)
	End Sub

	''' <summary>
	''' Starts from total earnings for this tax object, less earnings excluded under this tax's
	''' exclude code and less non-taxable earnings. The result is made positive if negative and
	''' annualized; 15% of it, rounded to cents half away from zero, is clamped to 1,850..2,800. For
	''' example, 15,000 gives 2,250; 10,000 gives 1,500, raised to 1,850; 20,000 gives 3,000, capped
	''' at 2,800.
	''' </summary>
	Private Function GetDeduction(ByVal TheTax As alteviaTax) As Double
		Dim earnings As Double = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
		Dim amt As Double = mEarningsWrapper.GetExcludedAmt(mTaxObjId, TheTax.TaxDescription.ExcludeCode)
		earnings -= amt
		amt = mEarningsWrapper.GetNonTaxableEarnings(mTaxObjId)
		earnings -= amt
		If earnings < 0 Then earnings *= -1
		earnings = Annualize(earnings)
		Dim deduction As Double = CDbl(Math.Round(earnings * mStdDedRate, 2, MidpointRounding.AwayFromZero))
		' The cap is tested before the floor; because the floor is below the cap, the result
		' always lies in 1,850..2,800.
		If deduction > mMaxAllow Then deduction = mMaxAllow
		If deduction < mMinAllow Then deduction = mMinAllow
		Return deduction
	End Function

	''' <summary>
	''' Desc twin of OtherPreTaxCredit: the same subtraction, plus a before-and-after line in
	''' CalcDesc.
	''' </summary>
	Protected Overrides Sub OtherPreTaxCreditDesc(ByVal TheTax As alteviaTax)
		Dim deduction As Double = GetDeductionDesc(TheTax)
		With TheTax
			Dim orgTE As Double = .TaxableEarnings
			.TaxableEarnings -= deduction
			Dim s As String = String.Format("{0:C} reduced by {1:C} is {2:C}", orgTE, deduction, .TaxableEarnings)
			.CalcDesc.Add(s)
		End With
	End Sub

	''' <summary>
	''' Same arithmetic as GetDeduction, but each nonzero adjustment, any sign flip and the clamping
	''' outcome are written to CalcDesc; keep the two in step.
	''' </summary>
	Private Function GetDeductionDesc(ByVal TheTax As alteviaTax) As Double
		Dim earnings As Double = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
		Dim amt As Double = mEarningsWrapper.GetExcludedAmt(mTaxObjId, TheTax.TaxDescription.ExcludeCode)
		If amt <> 0 Then
			Dim orgBal As Double = earnings
			earnings -= amt
			Dim s As String = String.Format("Total earnings of {0:C} less excluded earnings of {1:C} is {2:C}", orgBal, amt, earnings)
			TheTax.CalcDesc.Add(s)
		End If
		amt = mEarningsWrapper.GetNonTaxableEarnings(mTaxObjId)
		If amt <> 0 Then
			Dim orgBal As Double = earnings
			earnings -= amt
			Dim s As String = String.Format("Total earnings of {0:C} less non-taxable earnings of {1:C} is {2:C}", orgBal, amt, earnings)
			TheTax.CalcDesc.Add(s)
		End If
		If earnings < 0 Then
			earnings *= -1
			Dim s As String = "Earnings is negative, reversing sign"
			TheTax.CalcDesc.Add(s)
		End If
		earnings = Annualize(earnings)
		Dim deduction As Double = CDbl(Math.Round(earnings * mStdDedRate, 2, MidpointRounding.AwayFromZero))
		' Tests the cap first, matching GetDeduction's order.
		Select Case deduction
			Case Is > mMaxAllow
				deduction = mMaxAllow
				' {0:F} prints the rate as 15.00.
				Dim s As String = String.Format("Standard Deduction:{0:F}% of annualized earnings of {1:C} is > {2:C}; {2:C} used", mStdDedRate * 100, earnings, mMaxAllow)
				TheTax.CalcDesc.Add(s)
			Case Is < mMinAllow
				deduction = mMinAllow
				Dim s As String = String.Format("Standard Deduction:{0:F}% of annualized earnings of {1:C} is < {2:C}; {2:C} used", mStdDedRate * 100, earnings, mMinAllow)
				TheTax.CalcDesc.Add(s)
			Case Else
				Dim s As String = String.Format("Standard Deduction:{0:F}% of annualized earnings of {1:C} is {2:C}", mStdDedRate * 100, earnings, deduction)
				TheTax.CalcDesc.Add(s)
		End Select
		Return deduction
	End Function

	''' <summary>
	''' County tax for the employee. In explanation mode it hands off to the Desc twin, and a locked
	''' tax keeps its amount. Annualized absolute total earnings of 5,000 or less, or no selected
	''' county definition, give zero. Otherwise the selected definition is computed by TaxDefCalc.
	''' </summary>
	Protected Overrides Sub CalcEmployeeLocalTax(ByVal TheTax As alteviaTax)
		If mDescCalc Then
			CalcEmployeeLocalTaxDesc(TheTax)
			Exit Sub
		End If
		With TheTax
			If .Locked Then Exit Sub
			' determine total gross -- if negative abs out and annualize
			Dim viEmpGross As Double = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
			If viEmpGross < 0 Then viEmpGross *= -1
			viEmpGross = Annualize(viEmpGross)
			' The threshold test uses total earnings before exclusions or the standard deduction,
			' not taxable earnings.
			If viEmpGross <= mBaseWage Then
				' if annual gross less than limit then no tax--exit sub
				.Tax = 0
				Exit Sub
			End If
			If .SelectedDefinition Is Nothing Then
				' no WHLocal definition selected--exit sub
				.Tax = 0
				Exit Sub
			End If
			.Tax = TaxDefCalc(.SelectedDefinition, TheTax)
		End With
	End Sub

	''' <summary>
	''' For county tax only, converts the base taxable earnings to an annual figure, subtracts the
	''' standard deduction and 3,200 per exemption, floors at zero, and converts back to the pay
	''' period. For example, 40,000 annual with the deduction at its 2,800 cap and 2 exemptions
	''' gives 40,000 - 2,800 - 6,400 = 30,800 before de-annualizing. Other taxes pass straight to
	''' the base.
	''' </summary>
	Protected Overrides Function GetTaxableEarnings(ByVal TheTax As alteviaTax, ByVal SD As alteviaTaxDefinition, ByRef Neg As Boolean) As Double
		' 1st check to see if tax code is NOT countyTax
		If TheTax.TaxDescription.ExcludeCode <> pbExclude.CountyTax Then
			Return MyBase.GetTaxableEarnings(TheTax, SD, Neg)
		End If
		Dim taxableEarnings As Double = MyBase.GetTaxableEarnings(TheTax, SD, Neg)
		' must annualize since deduction is always annual
		taxableEarnings = Annualize(taxableEarnings)
		' GetDeduction works from total earnings rather than from the taxable figure here, so the
		' two bases can differ.
		taxableEarnings -= GetDeduction(TheTax)
		' The exemption count is read from the prompt values of the first employee tax; InitWH
		' adds the withholding description first.
		Dim exempt As Double = mEmpTaxes(0).PromptValues(pbPromptSubType.Exemptions)
		taxableEarnings -= (exempt * mStdAllow)
		' if annual taxable earnings negative, then taxable earnings = 0
		If taxableEarnings < 0 Then Return 0
		' de-annualize taxable earnings
		taxableEarnings = DeAnnualize(taxableEarnings)
		Return taxableEarnings
	End Function

	''' <summary>
	''' Explanation version of CalcEmployeeLocalTax, with the same gates and result, each recorded
	''' in CalcDesc, which is cleared on entry.
	''' </summary>
	Protected Overrides Sub CalcEmployeeLocalTaxDesc(ByVal TheTax As alteviaTax)
		Dim s As String = ""
		With TheTax
			.CalcDesc.Clear()
			If .Locked Then
				s = String.Format("Tax is locked at {0:C}", .Tax)
				.CalcDesc.Add(s)
				Exit Sub
			End If
			' determine total gross -- if negative abs out and annualize
			Dim EmpGross As Double = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
			' All taxes use absolute value of earnings
			If EmpGross < 0 Then
				EmpGross *= -1
			End If
			' Converting Earnings to Annualized (if applicable) for comparison to the annualized base wage
			EmpGross = Annualize(EmpGross)
			' if annual gross less than limit then no tax--exit sub
			If EmpGross <= mBaseWage Then
				s = String.Format("Annualized Total Earnings of {0:C} not over {1:C}; tax is $0.00", EmpGross, mBaseWage)
				TheTax.CalcDesc.Add(s)
				TheTax.Tax = 0
				Exit Sub
			End If


			' Cleared again so the list starts with the tax-name heading; nothing has been added
			' since the first clear on this path.
			.CalcDesc.Clear()
			s = mTaxObjName & ": " & .TaxDescription.LongName
			.CalcDesc.Add(s)
			If .SelectedDefinition Is Nothing Then
				' no WHLocal definition selected--exit sub
				s = "No selectyed definition; Tax is $0.00"
				.CalcDesc.Add(s)
				.Tax = 0
				Exit Sub
			End If
			.Tax = TaxDefCalcDesc(.SelectedDefinition, TheTax)
		End With
	End Sub

	''' <summary>
	''' Explanation twin of GetTaxableEarnings. Here a negative annual figure is set to zero and
	''' still goes through the exemption line and DeAnnualize, rather than returning early, so the
	''' log shows each step.
	''' </summary>
	Protected Overrides Function GetTaxableEarningsDesc(ByVal TheTax As alteviaTax, ByVal SD As alteviaTaxDefinition, ByRef Neg As Boolean) As Double
		' 1st check to see if tax code is NOT countyTax
		If TheTax.TaxDescription.ExcludeCode <> pbExclude.CountyTax Then
			Return MyBase.GetTaxableEarningsDesc(TheTax, SD, Neg)
		End If
		Dim s As String
		Dim taxableEarnings As Double = MyBase.GetTaxableEarningsDesc(TheTax, SD, Neg)
		' must annualize since deduction is always annual
		Dim orgAmt As Double = taxableEarnings
		taxableEarnings = Annualize(taxableEarnings)
		' The annualizing line is written only when the pay-period factor is not 1.
		If mPayPeriodMgr.AnnualizationFactor <> 1 Then
			s = String.Format("{0:C} annualized is {1:C}", orgAmt, taxableEarnings)
			TheTax.CalcDesc.Add(s)
		End If
		' reduce by Standard Deduction
		orgAmt = taxableEarnings
		' GetDeductionDesc writes its own lines first, so its detail appears before this
		' subtraction line.
		Dim deduction As Double = GetDeductionDesc(TheTax)
		taxableEarnings -= deduction
		s = String.Format("{0:C} less {1:C} is {2:C}", orgAmt, deduction, taxableEarnings)
		TheTax.CalcDesc.Add(s)
		' subtract employee exemptions (3200 each) from taxable earnings
		Dim exempt As Double = mEmpTaxes(0).PromptValues(pbPromptSubType.Exemptions)
		orgAmt = taxableEarnings
		taxableEarnings -= (exempt * mStdAllow)
		' if annual taxable earnings negative, then taxable earnings = 0
		If taxableEarnings < 0 Then
			taxableEarnings = 0
		End If
		' Produces, for example, "$37,200.00 reduced by 2(Exemptions=3,200) is $30,800.00".
		s = String.Format("{0:C} reduced by {1:N0}({2}={3:N0}) is {4:C}", orgAmt, exempt, "Exemptions", mStdAllow, taxableEarnings)
		TheTax.CalcDesc.Add(s)
		' de-annualize taxable earnings
		orgAmt = taxableEarnings
		taxableEarnings = DeAnnualize(taxableEarnings)
		If mPayPeriodMgr.AnnualizationFactor <> 1 Then
			s = String.Format("{0:C} de-annualized is {1:C}", orgAmt, taxableEarnings)
			TheTax.CalcDesc.Add(s)
		End If
		Return taxableEarnings
	End Function
End Class
