' Builds a later New Mexico withholding object in the same way as the neighbouring classes. It has
' its own effective and implementation dates, and both are set separately. A shared constructor
' builds, once, the Single and Married bracket tables, the status and input prompts, and the fixed
' workers' comp fee. Each instance constructor copies those class-level values into the inherited
' fields, points to the W-4 and tax guide, and then calls the base routines that build the
' employee and employer tax lists.
Option Compare Text
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2

Public NotInheritable Class alteviaNM1801
	Inherits alteviaTaxObject

	''' <summary>
	''' These fields hide the base-class fields with the same names, which is why the instance
	''' constructor writes through MyBase.
	''' </summary>
	Private Shared mTaxObjId As pbTaxObjId
	Private Shared mTaxObjName As String
	Private Shared mEffectiveDate As Date
	Private Shared mImplementationDate As Date
	Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
	Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
	Private Shared mDeftSupRate As Double
	Private Shared mBonusRate As Double
	Private Shared mBonusRateTip As String = ""
	''' <summary>
	''' Attached to the Exemptions prompt as its associated amount.
	''' </summary>
	Private Const mStdAllow As Double = 4150.0#

	Shared Sub New()
		Init()
	End Sub

	Private Shared Sub Init()
		mTaxObjId = 32
		mTaxObjName = "New Mexico"
		mEffectiveDate = DateChange.ChangeDate("1-1-2018")
		' The implementation date is later than the effective date here, so the two are kept
		' apart.
		mImplementationDate = DateChange.ChangeDate("6-6-2018")
		mDeftSupRate = 0.049
		mBonusRate = 0.049
		mBonusRateTip = ""
		InitWH()
		InitOtherTaxes()
	End Sub

	Private Shared Sub InitWH()
		Dim Desc As alteviaTaxDescription
		Dim newDef As alteviaTaxDefinition
		Dim newTable As alteviaTaxTable
		Dim newBkt As alteviaTaxBracket
		Dim newPrmpt As alteviaPrompt
		Dim newStatusPrmpt As alteviaPrompt
		Dim newPL As alteviaPickList
		newDef = New alteviaTaxDefinition
		With newDef
			.TaxRateType = pbTaxRateType.UseTaxTable
			.Name = "W/H"
			.ReqWholeDollarRound = False
			.DeftRate = mDeftSupRate
			' Only 401(k) and section 125 plans are recognized as pre-tax for withholding.
			.PreTaxRec = New alteviaPreTaxRecognizer(True)
			.PreTaxRec.RecognizePlan(pbPreTaxType.PreTax401k) = True
			.PreTaxRec.RecognizePlan(pbPreTaxType.PreTax125) = True
			'Brackets
			newTable = .TaxTables.Add("S")
			' Each row's second value is the tax built up below its threshold. For example, 93.5 =
			' (9200 - 3700) * 0.017 and 504.5 = 269.5 + (19700 - 14700) * 0.047.
			newBkt = newTable.Add(19700, 504.5, 0.049)
			newBkt = newTable.Add(14700, 269.5, 0.047)
			newBkt = newTable.Add(9200, 93.5, 0.032)
			newBkt = newTable.Add(3700, 0, 0.017)
			newBkt = newTable.Add(0, 0, 0)
			newTable = .TaxTables.Add("M")
			' Married rows step by 8000. 136 = (19550 - 11550) * 0.017, and 392 and 768 add 8000
			' at 3.2% and 4.7%.
			newBkt = newTable.Add(35550.0#, 768.0#, 0.049)
			newBkt = newTable.Add(27550.0#, 392.0#, 0.047)
			newBkt = newTable.Add(19550.0#, 136.0#, 0.032)
			newBkt = newTable.Add(11550.0#, 0, 0.017)
			newBkt = newTable.Add(0, 0, 0)
		End With
		'Withholding
		Desc = New alteviaTaxDescription
		With Desc
			.ExcludeCode = pbExclude.WithHolding
			.ShortName = "W/H"
		End With
		' Added before LongName, the definitions and the prompts are set on it.
		mEmpTaxDecs.Add(Desc)
		With Desc
			.LongName = "Withholding Tax"
			.TaxDefinitions = New alteviaTaxDefinitions
			.TaxType = pbTaxType.WithHolding
			.TaxDefinitions.Add(newDef)
			'Prompts
			newPL = New alteviaPickList
			' The S and M codes match the table names, while L and X select flat-rate and exempt
			' handling through the prompts below.
			newPL.Add("S", "Single", 0, "S")
			newPL.Add("M", "Married", 0, "M")
			newPL.Add("L", "L-Flat %", 0, "L")
			newPL.Add("X", "Exempt", 0, "X")
			newStatusPrmpt = New alteviaPrompt
			newStatusPrmpt.PickList = newPL
			newStatusPrmpt.Desc = "Status"
			newStatusPrmpt.Type = pbPromptType.Choice
			newStatusPrmpt.ValueType = pbPromptValueType.PromptString
			newStatusPrmpt.DeftValue = "M"
			.UIPrompts.Add(newStatusPrmpt)
			newPrmpt = New alteviaPrompt
			newPrmpt.Desc = "Exemptions"
			newPrmpt.Type = pbPromptType.Quantity
			' Caps the exemption count at 3, and the tip states this limit to the user.
			newPrmpt.UpperBound = 3
			newPrmpt.Tip = "A maximum of 3 exemptions is allowed."
			newPrmpt.SubType = pbPromptSubType.QCarryForward
			newPrmpt.ValueType = pbPromptValueType.PromptCalculatedAmount
			newPrmpt.DeftValue = 0
			newPrmpt.AssocValue = mStdAllow
			' Exemptions are hidden when the status is X or L.
			newPrmpt.PromptWhen = pbPromptWhen.pbHideWhenValue
			newPrmpt.DependentsOnPrompt = newStatusPrmpt
			newPrmpt.DependentsOnValuesArray = New ArrayList(2)
			newPrmpt.DependentsOnValuesArray.Add("X")
			newPrmpt.DependentsOnValuesArray.Add("L")
			.UIPrompts.Add(newPrmpt)
			newPrmpt = New alteviaPrompt
			newPrmpt.Desc = "Flat %"
			newPrmpt.Type = pbPromptType.TaxRate
			newPrmpt.ValueType = pbPromptValueType.PromptPercent
			newPrmpt.DeftValue = mDeftSupRate
			' The flat rate is shown only when the status is L.
			newPrmpt.PromptWhen = pbPromptWhen.pbHideWhenNotValue
			newPrmpt.DependentsOnPrompt = newStatusPrmpt
			newPrmpt.DependentsOnValuesArray = New ArrayList(1)
			newPrmpt.DependentsOnValuesArray.Add("L")
			.UIPrompts.Add(newPrmpt)
			newPrmpt = New alteviaPrompt
			newPrmpt.Desc = "Added W/H"
			newPrmpt.Type = pbPromptType.AddedAmount
			newPrmpt.ValueType = pbPromptValueType.PromptNonNegativeAmount
			newPrmpt.DeftValue = 0.0#
			.UIPrompts.Add(newPrmpt)
		End With
	End Sub

	Private Shared Sub InitOtherTaxes()
		Dim Desc As alteviaTaxDescription
		Dim newDef As alteviaTaxDefinition
		Dim newTable As alteviaTaxTable
		Dim newBkt As alteviaTaxBracket
		Dim newPrmpt As alteviaPrompt
		Desc = New alteviaTaxDescription
		With Desc
			.ExcludeCode = pbExclude.WorkersCompAssmntFee
			.ShortName = "WrkComp Fee"
			.LongName = "Workers Comp Assessment Fee"
			.TaxDefinitions = New alteviaTaxDefinitions
			.TaxType = pbTaxType.pbOtherEntityTax
			'Prompt
			newPrmpt = New alteviaPrompt
			newPrmpt.Tip = .LongName & vbCrLf
			newPrmpt.Tip &= "Employee contribution of" & vbCrLf
			newPrmpt.Tip &= "$2.00 paid quarterly."
			newPrmpt.Desc = .ShortName
			newPrmpt.Type = pbPromptType.CheckBox
			newPrmpt.ValueType = pbPromptValueType.PromptBoolean
			newPrmpt.DeftValue = False
			.UIPrompts.Add(newPrmpt)
			mEmpTaxDecs.Add(Desc)
			'Tax Definition
			newDef = New alteviaTaxDefinition
			' One unnamed table with a single row gives a fixed 2.0 at a zero rate. The recognizer
			' is built with False and no plans are marked.
			newTable = newDef.TaxTables.Add("")
			newDef.Name = "Yes"
			newDef.PreTaxRec = New alteviaPreTaxRecognizer(False)
			newDef.TaxRateType = pbTaxRateType.Other
			newBkt = newTable.Add(0, 2.0#, 0)
			Desc.TaxDefinitions.Add(newDef)
		End With
	End Sub

	''' <summary>
	''' Copies the shared values into the base fields, then sets the form and guide references
	''' before the base list builders run.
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

		mW4Name = "W-4"
		mW4Link = "http://www.irs.gov/pub/irs-pdf/fw4.pdf"
		mTaxGuideLink = "http://www.tax.newmexico.gov/witholding-tax-historic-rates.aspx"
		mTaxGuideName = "FYI-104"

		'Some taxes like SUI have tax objects that have different display names in different states,
		'So we initialize the EmpTaxes and EmperTaxes collections in each state tax object (except NoStateTaxObject)
		InitEmpTaxes()
		InitEmperTaxes()
	End Sub
End Class
