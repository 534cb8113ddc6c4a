' Builds Montana's withholding setup once for the type and passes it to each instance's base
' class. The shared constructor calls Init, which sets the identity fields and rates and then runs
' InitWH. InitWH creates three step-rate tables named S, M and H, a status picklist using the same
' codes, and the dependent prompts. InitOtherTaxes is empty here. The instance constructor also
' sets mDemoStatus and the form and guide fields before calling InitEmpTaxes and InitEmperTaxes.
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2

Partial Public NotInheritable Class alteviaMT2501
	Inherits alteviaTaxObject

	''' <summary>
	''' These Shared fields are filled once by Init and then assigned to the base fields of every
	''' instance.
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

	''' <summary>
	''' Runs Init once, before the type is first used, so the three tables are built a single time.
	''' </summary>
	Shared Sub New()
		Init()
	End Sub

	Private Shared Sub Init()
		mTaxObjId = pbTaxObjId.MT
		mTaxObjName = "Montana"
		mEffectiveDate = DateChange.ChangeDate("1-1-2025")
		mImplementationDate = DateChange.ChangeDate("1-1-2025")
		' The top bracket rate of the S, M and H tables.
		mDeftSupRate = 0.059
		' mDeftSupRate is set before InitWH, which reads it for DeftRate and the Flat % default.
		mBonusRate = mDeftSupRate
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

		TaxDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
		TaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.Section125) = True
		TaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.Section401k_Traditional) = True

		TaxTable = TaxDef.TaxTables.Add("S")
		' The middle figure is the rounded tax on the 4.7% band beneath: (36100 − 15000) × 0.047 =
		' 991.7, stored as 992. The first 15000 carries a rate of 0.
		TaxRate = TaxTable.Add(36100, 992, 0.059)
		TaxRate = TaxTable.Add(15000, 0, 0.047)
		TaxRate = TaxTable.Add(0, 0, 0)

		TaxTable = TaxDef.TaxTables.Add("M")
		' Same pattern as S: (72200 − 30000) × 0.047 = 1983.4, stored as 1983. The zero band runs
		' to 30000.
		TaxRate = TaxTable.Add(72200, 1983, 0.059)
		TaxRate = TaxTable.Add(30000, 0, 0.047)
		TaxRate = TaxTable.Add(0, 0, 0)

		TaxTable = TaxDef.TaxTables.Add("H")
		' (54200 − 22500) × 0.047 = 1489.9, stored as 1490. The zero band runs to 22500.
		TaxRate = TaxTable.Add(54200, 1490, 0.059)
		TaxRate = TaxTable.Add(22500, 0, 0.047)
		TaxRate = TaxTable.Add(0, 0, 0)

		Dim TaxDesc As New alteviaTaxDescription
		TaxDesc.ExcludeCode = pbExclude.Withholding
		TaxDesc.ShortName = "W/H"
		mEmpTaxDecs.Add(TaxDesc)
		TaxDesc.LongName = "Withholding Tax"
		TaxDesc.TaxDefinitions = New alteviaTaxDefinitions
		TaxDesc.TaxType = pbTaxType.Withholding
		TaxDesc.TaxDefinitions.Add(TaxDef)

		PickList = New alteviaPickList
		' The codes S, M and H share their names with the three tables. Unlike other states'
		' picklists, these entries pass no amount or table argument.
		PickList.Add("S", "Single/Married-2 working")
		PickList.Add("M", "Married Joint-1 working")
		PickList.Add("H", "Head of Household")
		PickList.Add("L", "L-Flat %")
           PickList.Add("X", "Exempt")

		Prompt2 = New alteviaPrompt
		Prompt2.PickList = PickList
		Prompt2.Desc = "Status"
		Prompt2.Type = pbPromptType.pbMarital
		Prompt2.ValueType = pbPromptValueType.Text
		Prompt2.DeftValue = "M"
		TaxDesc.UIPrompts.Add(Prompt2)

		Prompt = New alteviaPrompt
		' The Exemptions prompt takes an integer count with the AllowPct subtype. It is linked to
		' Status under DifferentTypeSelected with the values X and L.
		Prompt.Desc = "Exemptions"
		Prompt.Type = pbPromptType.pbAllowance
		Prompt.SubType = pbPromptSubType.AllowPct
		Prompt.ValueType = pbPromptValueType.Integer
		Prompt.DeftValue = 0
           Prompt.PromptWhen = pbPromptWhen.DifferentTypeSelected
           Prompt.DependentsOnPrompt = Prompt2
		Prompt.DependentsOnValuesArray = New ArrayList(2)
		Prompt.DependentsOnValuesArray.Add("X")
		Prompt.DependentsOnValuesArray.Add("L")
		TaxDesc.UIPrompts.Add(Prompt)

		Prompt = New alteviaPrompt
		Prompt.Desc = "Flat %"
		Prompt.Type = pbPromptType.SelectionAmount
		Prompt.ValueType = pbPromptValueType.MultiType
		Prompt.DeftValue = mDeftSupRate
           ' The Flat % prompt is linked to Status through "L" under SameTypeSelected, with
           ' mDeftSupRate (0.059) as its default.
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

	End Sub

	Friend Sub New(ByVal IsDemo As Boolean)

		mIsDemo = IsDemo

		'Used by the Payroll class to create the 
		'Demo Department's Employees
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

		' The form and guide fields are set after the shared values and before InitEmpTaxes and
		' InitEmperTaxes run.
		mTaxGuideLink = "https://mtrevenue.gov/wp-content/uploads/dlm_uploads/2023/11/Employer_and_Information_Agent_Guide.pdf"
		mTaxGuideName = "Employer's Tax Guide"
		mW4Name = "W-4"
		mW4Link = "https://mtrevenue.gov/wp-content/uploads/dlm_uploads/2023/12/MW-4.pdf"

		InitEmpTaxes()
		InitEmperTaxes()

	End Sub

End Class
