' Builds another New Mexico withholding object with its own dates. It adds a Head of Household
' table and a matching H status choice. A shared constructor builds, once, the three bracket
' tables, the status, flat-rate and added-withholding prompts, and the fixed workers' comp fee.
' Each instance constructor copies those class-level values into the inherited fields, sets the
' W-4 and guide references, and calls the base routines that build the employee and employer tax
' lists.
Option Compare Text
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2

Public NotInheritable Class alteviaNM2001
	Inherits alteviaTaxObject

	''' <summary>
	''' These fields hide the inherited fields with the same names, so the base copies are set
	''' through MyBase.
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
	''' Runs Init once per class, before the first instance or shared access.
	''' </summary>
	Shared Sub New()
		Init()
	End Sub

	Private Shared Sub Init()
		mTaxObjId = 32
		mTaxObjName = "New Mexico"
		mEffectiveDate = DateChange.ChangeDate("1-1-2020")
		mImplementationDate = DateChange.ChangeDate("5-21-2020")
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
			' Only 401(k) and section 125 plans reduce wages for withholding.
			.PreTaxRec = New alteviaPreTaxRecognizer(True)
			.PreTaxRec.RecognizePlan(pbPreTaxType.PreTax401k) = True
			.PreTaxRec.RecognizePlan(pbPreTaxType.PreTax125) = True
			'Brackets
			newTable = .TaxTables.Add("S")
			' Single rows step the same way as before: 93.5 = (11700 - 6200) * 0.017 and 269.5 =
			' 93.5 + 5500 * 0.032.
			newBkt = newTable.Add(22200, 504.5, 0.049)
			newBkt = newTable.Add(17200, 269.5, 0.047)
			newBkt = newTable.Add(11700, 93.5, 0.032)
			newBkt = newTable.Add(6200, 0, 0.017)
			newBkt = newTable.Add(0, 0, 0)
			newTable = .TaxTables.Add("M")
			' Married base amounts come from 8000-wide steps, for example 136 = (20400 - 12400) *
			' 0.017.
			newBkt = newTable.Add(36400.0#, 768.0#, 0.049)
			newBkt = newTable.Add(28400.0#, 392.0#, 0.047)
			newBkt = newTable.Add(20400.0#, 136.0#, 0.032)
			newBkt = newTable.Add(12400.0#, 0, 0.017)
			newBkt = newTable.Add(0, 0, 0)
			newTable = .TaxTables.Add("H")
			' Head of Household has the same base amounts and rates as Married but lower
			' thresholds. For example, 136 = (17325 - 9325) * 0.017.
			newBkt = newTable.Add(33325.0#, 768.0#, 0.049)
			newBkt = newTable.Add(25325.0#, 392.0#, 0.047)
			newBkt = newTable.Add(17325.0#, 136.0#, 0.032)
			newBkt = newTable.Add(9325.0#, 0, 0.017)
			newBkt = newTable.Add(0, 0, 0)
		End With
		'Withholding
		Desc = New alteviaTaxDescription
		With Desc
			.ExcludeCode = pbExclude.WithHolding
			.ShortName = "W/H"
		End With
		' Added to the employee list before the rest of the description is set.
		mEmpTaxDecs.Add(Desc)
		With Desc
			.LongName = "Withholding Tax"
			.TaxDefinitions = New alteviaTaxDefinitions
			.TaxType = pbTaxType.WithHolding
			.TaxDefinitions.Add(newDef)
			'Prompts
			newPL = New alteviaPickList
			newPL.Add("S", "Single", 0, "S")
			newPL.Add("M", "Married", 0, "M")
			' The S, M and H codes match the three table names, and L and X have no table.
			newPL.Add("H", "Head of Household", 0, "H")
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
			' A single unnamed table whose only row yields a fixed 2.0 at a zero rate, with no
			' pre-tax plans recognized.
			newTable = newDef.TaxTables.Add("")
			newDef.Name = "Yes"
			newDef.PreTaxRec = New alteviaPreTaxRecognizer(False)
			newDef.TaxRateType = pbTaxRateType.Other
			newBkt = newTable.Add(0, 2.0#, 0)
			Desc.TaxDefinitions.Add(newDef)
		End With
	End Sub

	''' <summary>
	''' Copies the shared values into the base fields and sets the form and guide references before
	''' the base list builders run.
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
