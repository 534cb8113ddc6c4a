' Builds Missouri's withholding and city tax setup once for the type, then hands it to each new
' instance's base class. The shared constructor runs Init, which sets the identity fields and
' default rate, then calls InitWH and InitOtherTaxes; each of those appends a description to
' mEmpTaxDecs, in that order. InitWH must run first because InitOtherTaxes reuses the pre-tax
' recognizer held by the first description's first definition. The instance constructor then
' assigns the shared fields to the base fields and calls InitEmpTaxes and InitEmperTaxes.
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2

Partial Public NotInheritable Class alteviaMO2501
	Inherits alteviaTaxObject

	''' <summary>
	''' Shared fields hold the single Missouri setup; every instance constructor assigns these same
	''' values to its base fields.
	''' </summary>
	Shared mTaxObjId As pbTaxObjId
	Shared mTaxObjName As String
	Shared mEffectiveDate As Date
	Shared mImplementationDate As Date

	Shared mEmpTaxDecs As New alteviaTaxDescriptions
	Shared mEmperTaxDecs As New alteviaTaxDescriptions
	Shared mDeftSupRate As Double
	Shared mBonusRate As Double
	Shared mBonusRateTip As String = ""
	Shared mFedTaxAmtsNeeded As Boolean

	Shared mTaxGuideLink, mTaxGuideName, mW4Name, mW4Link As String

	''' <summary>
	''' Runs Init once, before the type is first used, so the tables, descriptions and prompts are
	''' built a single time rather than per instance.
	''' </summary>
	Shared Sub New()
		Init()
	End Sub

	Private Shared Sub Init()
		mTaxObjId = pbTaxObjId.MO
		mTaxObjName = "Missouri"
		mEffectiveDate = DateChange.ChangeDate("1-1-2025")
		mImplementationDate = DateChange.ChangeDate("1-1-2025")
		' The top bracket rate of table N.
		mDeftSupRate = 0.047
		' The bonus rate follows the default rate, so a change to mDeftSupRate also moves the
		' bonus rate, the definition's DeftRate and the Flat % prompt default.
		mBonusRate = mDeftSupRate
		mW4Name = "MO W-4"
		mW4Link = "http://dor.mo.gov/forms/MO-W-4_2012.pdf"
		mTaxGuideLink = "http://dor.mo.gov/forms/4282_2012.pdf"
		mTaxGuideName = "Employer's Tax Guide"
		' mDeftSupRate is set above because InitWH reads it. InitWH must precede InitOtherTaxes,
		' which indexes mEmpTaxDecs(0).TaxDefinitions(0); run the other way round, index 0 would
		' be the city description, whose definitions list is still empty.
		InitWH()
		InitOtherTaxes()
	End Sub

	Private Shared Sub InitWH()

		Dim Prompt, Prompt2 As alteviaPrompt
           Dim PickList As alteviaPickList
		Dim TaxRate As alteviaTaxBracket
		Dim TaxTable As alteviaTaxTable

		Dim TaxDef As alteviaTaxDefinition
		TaxDef = New alteviaTaxDefinition
		TaxDef.TaxRateType = pbTaxRateType.pbStepRateTax
		TaxDef.Name = "W/H"
		TaxDef.ReqWholeDollarRound = True
		TaxDef.DeftRate = mDeftSupRate

		' Only section 125 and traditional 401(k) plans are switched on here. This same recognizer
		' object is later given to all three city definitions.
		TaxDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
		TaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.Section125) = True
		TaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.Section401k_Traditional) = True

		' Rows run from the highest threshold down to zero. Each middle figure matches the rounded
		' sum of the full lower bands: 1313 × 0.02 gives 26, plus 1313 × 0.025 gives 59, and so on
		' up to 256 at 9191.
		TaxTable = TaxDef.TaxTables.Add("N")
		TaxTable.Add(9191, 256, 0.047)
		TaxTable.Add(7878, 197, 0.045)
		TaxTable.Add(6565, 144, 0.04)
		TaxTable.Add(5252, 98, 0.035)
		TaxTable.Add(3939, 59, 0.03)
		TaxTable.Add(2626, 26, 0.025)
		TaxTable.Add(1313, 0, 0.02)
		' The zero row gives incomes below 1313 a rate of 0.
		TaxTable.Add(0, 0, 0)

		Dim TaxDesc As New alteviaTaxDescription
		TaxDesc.ExcludeCode = pbExclude.Withholding
		TaxDesc.ShortName = "W/H"
		mEmpTaxDecs.Add(TaxDesc)
		TaxDesc.LongName = "Withholding Tax"
		TaxDesc.TaxDefinitions = New alteviaTaxDefinitions
		TaxDesc.TaxType = pbTaxType.Withholding
		TaxDesc.TaxDefinitions.Add(TaxDef)

		PickList = New alteviaPickList
		' The fourth argument points every filing status at table N, the only table defined. The
		' amounts scale from the single figure: head of household 22500 is 1.5 × 15000, and
		' married with one working 30000 is 2 × 15000.
		PickList.Add("S", "Single Exemption", 15000, "N")
		PickList.Add("H", "Head-of-Household", 22500, "N")
		PickList.Add("M1", "Married, Jnt. Retn/1 wking", 30000, "N")
		PickList.Add("M2", "Married, Sep. Retn/2 wking", 15000, "N")
           ' X and L carry no amount and no table.
           PickList.Add("X", "Exempt")
           PickList.Add("L", "% of Gross")

		Prompt2 = New alteviaPrompt
		Prompt2.PickList = PickList
		Prompt2.Desc = "Status"
		Prompt2.Type = pbPromptType.pbMarital
		Prompt2.ValueType = pbPromptValueType.Text
		Prompt2.DeftValue = "M1"
		TaxDesc.UIPrompts.Add(Prompt2)

		Prompt = New alteviaPrompt
		Prompt = New alteviaPrompt
		Prompt.Desc = "Flat %"
		Prompt.Type = pbPromptType.SelectionAmount
		Prompt.ValueType = pbPromptValueType.MultiType
		Prompt.DeftValue = mDeftSupRate
           ' The Flat % prompt is tied to Status through the value "L", the % of Gross code.
           ' Renaming that code in the picklist means changing it here too.
           Prompt.PromptWhen = pbPromptWhen.SameTypeSelected
           Prompt.DependentsOnPrompt = Prompt2
		Prompt.DependentsOnValuesArray = New ArrayList(1)
		Prompt.DependentsOnValuesArray.Add("L")
		TaxDesc.UIPrompts.Add(Prompt)

		Prompt = New alteviaPrompt
		Prompt.Desc = "Added W/H"
		Prompt.Type = pbPromptType.AddAmount
		Prompt.ValueType = pbPromptValueType.pbDouble
		Prompt.DeftValue = 0
		TaxDesc.UIPrompts.Add(Prompt)
	End Sub

	Private Shared Sub InitOtherTaxes()

		Dim TaxRate As alteviaTaxBracket
		Dim TaxTable As alteviaTaxTable
		Dim TaxDef As alteviaTaxDefinition
		Dim Prompt As alteviaPrompt

           Dim TaxDesc As alteviaTaxDescription
           Dim PreTaxRec As alteviaPreTaxRecognizer

           TaxDesc = New alteviaTaxDescription
           TaxDesc.ExcludeCode = pbInterfaces2.pbExclude.CityTax
           TaxDesc.ShortName = "City Tax"
           TaxDesc.LongName = "City Income Tax"
           TaxDesc.TaxDefinitions = New alteviaTaxDefinitions
           TaxDesc.TaxType = pbInterfaces2.pbTaxType.CityReportingOnly

           Prompt = New alteviaPrompt
           Prompt.Desc = TaxDesc.ShortName
           Prompt.Type = pbInterfaces2.pbPromptType.PreTaxRec
           Prompt.ValueType = pbInterfaces2.pbPromptValueType.Text
           Prompt.DeftValue = "None"
           TaxDesc.UIPrompts.Add(Prompt)

           mEmpTaxDecs.Add(TaxDesc)
           ' Takes the W/H definition's recognizer, so city tax sees the same pre-tax plans as
           ' withholding.
           PreTaxRec = mEmpTaxDecs(0).TaxDefinitions(0).PreTaxRec

           TaxDef = New alteviaTaxDefinition
           'Set the Tax Table
           TaxTable = TaxDef.TaxTables.Add("")
           ' The first definition is named "None", matching the prompt default set above. It has a
           ' single zero-rate row.
           TaxDef.Name = "None"
           TaxDef.PreTaxRec = PreTaxRec
           TaxDef.TaxRateType = pbInterfaces2.pbTaxRateType.FlatLocked
           TaxRate = TaxTable.Add(0, 0, 0)
           'Add to the collection of tax definitions
           TaxDesc.TaxDefinitions.Add(TaxDef)

           TaxDef = New alteviaTaxDefinition
           TaxDef.Name = "Kansas City"
           TaxDef.PreTaxRec = PreTaxRec
           TaxDef.TaxRateType = pbInterfaces2.pbTaxRateType.FlatLocked
           TaxTable = TaxDef.TaxTables.Add("")
           'Set the flat tax rate
           TaxRate = TaxTable.Add(0, 0, 0.01)
           TaxDesc.TaxDefinitions.Add(TaxDef)

           TaxDef = New alteviaTaxDefinition
           TaxDef.Name = "St. Louis"
           TaxDef.PreTaxRec = PreTaxRec
           TaxDef.TaxRateType = pbInterfaces2.pbTaxRateType.FlatLocked
           TaxTable = TaxDef.TaxTables.Add("")
           TaxRate = TaxTable.Add(0, 0, 0.01)
           TaxDesc.TaxDefinitions.Add(TaxDef)


       End Sub

       Friend Sub New(ByVal IsDemo As Boolean)

           ' The base fields are filled first, so anything InitEmpTaxes and InitEmperTaxes read
           ' from the base already holds Missouri's values.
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
           MyBase.mFedTaxAmtsNeeded = mFedTaxAmtsNeeded

           InitEmpTaxes()
           InitEmperTaxes()

           MyBase.mW4Name = mW4Name
           MyBase.mW4Link = mW4Link
           MyBase.mTaxGuideName = mTaxGuideName
           MyBase.mTaxGuideLink = mTaxGuideLink

       End Sub

End Class
