' Builds the New Mexico withholding tax object. A shared constructor runs once and fills the
' class-level fields. It creates the withholding definition with Single and Married bracket
' tables, the prompts for status, exemptions, flat rate and added withholding, and a fixed
' workers' comp fee. InitWH runs before InitOtherTaxes, so withholding is the first entry in the
' employee description list. Each instance constructor copies the shared values into the
' base-class fields, sets the W-4 and tax-guide references, and then calls the base routines that
' build the employee and employer tax lists.
Option Compare Text
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2

Public NotInheritable Class alteviaNM1701
	Inherits alteviaTaxObject

	''' <summary>
	''' These private shared fields have the same names as inherited fields, so unqualified names in
	''' this class mean these fields and the base copies have to be reached through MyBase.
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
	Private Const mStdAllow As Double = 4050.0#

	''' <summary>
	''' Runs once, before first use of the class, so every instance gets tables and prompts that are
	''' already built.
	''' </summary>
	Shared Sub New()
		Init()
	End Sub

	Private Shared Sub Init()
		mTaxObjId = 32
		mTaxObjName = "New Mexico"
		mEffectiveDate = DateChange.ChangeDate("1-1-2017")
		mImplementationDate = DateChange.ChangeDate("1-1-2017")
		' The same rate is used as the definition's default rate and as the default for the Flat %
		' prompt.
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
			' Only 401(k) and section 125 pre-tax plans are marked as recognized for withholding.
			.PreTaxRec = New alteviaPreTaxRecognizer(True)
			.PreTaxRec.RecognizePlan(pbPreTaxType.PreTax401k) = True
			.PreTaxRec.RecognizePlan(pbPreTaxType.PreTax125) = True
			'Brackets
			newTable = .TaxTables.Add("S")
			' Rows run from the highest threshold down to a zero row with no rate. Each row's
			' second value is the tax accumulated below it. For example, 93.5 = (7800 - 2300) *
			' 0.017 and 269.5 = 93.5 + (13300 - 7800) * 0.032.
			newBkt = newTable.Add(18300, 504.5, 0.049)
			newBkt = newTable.Add(13300, 269.5, 0.047)
			newBkt = newTable.Add(7800, 93.5, 0.032)
			newBkt = newTable.Add(2300, 0, 0.017)
			newBkt = newTable.Add(0, 0, 0)
			newTable = .TaxTables.Add("M")
			' Same layout for Married with 8000-wide steps: 136 = 8000 * 0.017, 392 = 136 + 8000 *
			' 0.032, and 768 = 392 + 8000 * 0.047.
			newBkt = newTable.Add(32650.0#, 768.0#, 0.049)
			newBkt = newTable.Add(24650.0#, 392.0#, 0.047)
			newBkt = newTable.Add(16650.0#, 136.0#, 0.032)
			newBkt = newTable.Add(8650.0#, 0, 0.017)
			newBkt = newTable.Add(0, 0, 0)
		End With
		'Withholding
		Desc = New alteviaTaxDescription
		With Desc
			.ExcludeCode = pbExclude.WithHolding
			.ShortName = "W/H"
		End With
		' The description is added once its exclude code and short name are set, and the rest of
		' it is filled in afterwards.
		mEmpTaxDecs.Add(Desc)
		With Desc
			.LongName = "Withholding Tax"
			.TaxDefinitions = New alteviaTaxDefinitions
			.TaxType = pbTaxType.WithHolding
			.TaxDefinitions.Add(newDef)
			'Prompts
			newPL = New alteviaPickList
			' The S and M codes are the same strings as the two table names above, while L and X
			' have no table of their own.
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
			' The tip is built from the long name plus two lines that state the fixed $2.00
			' employee amount.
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
			' A single unnamed table with one row: a base amount of 2.0 at a zero rate, matching
			' the $2.00 in the tip. No pre-tax plans are recognized for this fee.
			newTable = newDef.TaxTables.Add("")
			newDef.Name = "Yes"
			newDef.PreTaxRec = New alteviaPreTaxRecognizer(False)
			newDef.TaxRateType = pbTaxRateType.Other
			newBkt = newTable.Add(0, 2.0#, 0)
			Desc.TaxDefinitions.Add(newDef)
		End With
	End Sub

	''' <summary>
	''' Copies the class-level values into the base fields. The description collections are handed
	''' over as they were built by the shared constructor.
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
		mTaxGuideLink = "https://s3.amazonaws.com/realFile34821a95-73ca-43e7-b06d-fad20f5183fd/735c7e0a-3b41-4723-a017-7c1fe0ce5885?response-content-disposition=filename%3DFYI-104+-+New+Mexico+Withholding+Tax.pdf&response-content-type=application%2Fpdf&AWSAccessKeyId=YOUR_AWS_ACCESS_KEY_ID&Signature=YOUR_SIGNATURE&Expires=1449691894"
		mTaxGuideName = "FYI-104"
		'Some taxes like SUI have tax objects that have different display names in different states,
		'So we initialize the EmpTaxes and EmperTaxes collections in each state tax object (except NoStateTaxObject)
		InitEmpTaxes()
		InitEmperTaxes()
	End Sub
End Class
