' Builds the Virginia withholding entry once, in shared state, and hands it to each new instance.
' Init sets the identity, dates and rates in shared fields. InitWH then builds one withholding
' definition with a single "N" bracket table and the employee prompts, and adds it to mEmpTaxDecs.
' The instance constructor assigns those shared values to the base class fields and only then
' calls InitEmpTaxes and InitEmperTaxes. Option Compare Text makes every string comparison in the
' file case-insensitive.
Option Compare Text
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2

Public NotInheritable Class alteviaVA0801
	Inherits alteviaTaxObject
	Private Shared mTaxObjId As pbTaxObjId
	Private Shared mTaxObjName As String
	Private Shared mEffectiveDate, mImplementationDate As Date
	Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
	Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
	Private Shared mDeftSupRate, mBonusRate As Double
	Private Shared mBonusRateTip As String = ""
	''' <summary>
	''' mStdAllow and mBlindAllow become the AssocValue of the Exemptions and Blind/65 prompts.
	''' mStdExemption is both the third bracket floor and the value passed with the "N" pick list
	''' entry.
	''' </summary>
	Private Const mStdAllow As Double = 930
	Private Const mBlindAllow As Double = 800
       Private Const mStdExemption As Double = 3000

	''' <summary>
	''' VB runs this shared constructor once, before the first instance is created or any shared
	''' member is read, so the instance constructor always finds the shared fields filled.
	''' </summary>
	Shared Sub New()
		Init()
	End Sub

	Private Shared Sub Init()
		mTaxObjId = pbTaxObjId.VA
		mTaxObjName = "Virginia"
		mEffectiveDate = DateChange.ChangeDate("1-1-2008")
		mImplementationDate = DateChange.ChangeDate("1-1-2008")
		'Employee Params
		mDeftSupRate = 0.0575
		mBonusRate = 0.0575
		mBonusRateTip = ""

		InitWH()
		InitOtherTaxes()
	End Sub

	Private Shared Sub InitWH()
		'W/H TAX
           Dim lPrompt, lStatusPrompt As alteviaPrompt
           Dim lPick As alteviaPickList
		Dim lTD As New alteviaTaxDefinition
		lTD.TaxRateType = pbTaxRateType.WH
		lTD.Name = "W/H"
		lTD.ReqWholeDollarRound = False
		lTD.DeftRate = mDeftSupRate
           lTD.PreTaxRec = New alteviaPreTaxRecognizer(True)

		Dim lTT As alteviaTaxTable
           Dim lTB As alteviaTaxBracket
           lTD.TaxTables = New alteviaTaxTables
           ' There is only one table, keyed "N", which matches the single Normal status in the
           ' pick list; the L and X statuses get no table.
           lTT = lTD.TaxTables.Add("N")
           ' Brackets run from the highest floor down. Each second value equals the tax built up
           ' by the rows below it: 3000 at 2% gives 60, adding 2000 at 3% gives 120, and adding
           ' 12000 at 5% gives 720.
           lTB = lTT.Add(17000, 720, 0.0575)
           lTB = lTT.Add(5000, 120, 0.05)
           lTB = lTT.Add(mStdExemption, 60, 0.03)
           lTB = lTT.Add(0, 0, 0.02)

		Dim lTaxDesc As New alteviaTaxDescription
		lTaxDesc.ExcludeCode = pbExclude.All
		lTaxDesc.ShortName = "W/H"
		mEmpTaxDecs.Add(lTaxDesc)
		lTaxDesc.LongName = "Withholding Tax"
		lTaxDesc.TaxDefinitions = New alteviaTaxDefinitions
		lTaxDesc.TaxType = pbTaxType.WH
		lTaxDesc.TaxDefinitions.Add(lTD)
		'Add prompt
		lPick = New alteviaPickList
           lPick.Add("N", "Normal", mStdExemption, "N")
		lPick.Add("L", "L-Flat %")
		lPick.Add("X", "Exempt")
		lPrompt = New alteviaPrompt
           lPrompt.PickList = lPick
		lPrompt.Desc = "Status"
           lPrompt.DeftValue = "N"
		lPrompt.Type = pbPromptType.List
		lPrompt.ValueType = pbPromptValueType.String
		lTaxDesc.UIPrompts.Add(lPrompt)
           ' Kept so the prompts that follow can name Status as the prompt they depend on.
           lStatusPrompt = lPrompt

		lPrompt = New alteviaPrompt
		lPrompt.Desc = "Exemptions"
		lPrompt.Type = pbPromptType.CustomField
		lPrompt.SubType = pbPromptSubType.CustomField1
		lPrompt.ValueType = pbPromptValueType.CInt
		lPrompt.AssocValue = mStdAllow
           lPrompt.PromptWhen = pbPromptWhen.demog
           ' Ties Exemptions to the Status prompt's X and L values, which are the two choices with
           ' no bracket table.
           lPrompt.DependentsOnPrompt = lStatusPrompt
           lPrompt.DependentsOnValuesArray = New ArrayList(2)
           lPrompt.DependentsOnValuesArray.Add("X")
           lPrompt.DependentsOnValuesArray.Add("L")
		lTaxDesc.UIPrompts.Add(lPrompt)

           lPrompt = New alteviaPrompt
           lPrompt.Desc = "Blind/65"
           lPrompt.Type = pbPromptType.CustomField
           lPrompt.SubType = pbPromptSubType.CustomField2
           lPrompt.ValueType = pbPromptValueType.CInt
           lPrompt.AssocValue = mBlindAllow
           lPrompt.PromptWhen = pbPromptWhen.demog
           lPrompt.DependentsOnPrompt = lStatusPrompt
           lPrompt.DependentsOnValuesArray = New ArrayList(2)
           lPrompt.DependentsOnValuesArray.Add("X")
           lPrompt.DependentsOnValuesArray.Add("L")
           lTaxDesc.UIPrompts.Add(lPrompt)

		'Add flat % Prompt if State has Flat %
		lPrompt = New alteviaPrompt
		lPrompt.Desc = "Flat %"
           lPrompt.Type = pbPromptType.InputValue
           lPrompt.ValueType = pbPromptValueType.Percent
           lPrompt.DeftValue = mDeftSupRate
           ' This prompt is tied only to the L status value, and it uses the demitr timing instead
           ' of demog.
           lPrompt.PromptWhen = pbPromptWhen.demitr
           lPrompt.DependentsOnPrompt = lStatusPrompt
           lPrompt.DependentsOnValuesArray = New ArrayList(1)
           lPrompt.DependentsOnValuesArray.Add("L")
           lTaxDesc.UIPrompts.Add(lPrompt)

		'Add Added W/H as input
		lPrompt = New alteviaPrompt
		lPrompt.Desc = "Added W/H"
		lPrompt.Type = pbPromptType.InputTax
		lPrompt.ValueType = pbPromptValueType.CCur
           lPrompt.DeftValue = 0
		lTaxDesc.UIPrompts.Add(lPrompt)

	End Sub

	Private Shared Sub InitOtherTaxes()
	End Sub
	''' <summary>
	''' Each instance receives the values built once by the shared initialization, and mDemoStatus
	''' is fixed to the Normal code "N".
	''' </summary>
	Friend Sub New(ByVal IsDemo As Boolean)
		mIsDemo = IsDemo
		mDemoStatus = "N"
		MyBase.mImplementationDate = mImplementationDate
		MyBase.mTaxObjId = mTaxObjId
		MyBase.mTaxObjName = mTaxObjName
		MyBase.mEffectiveDate = mEffectiveDate
		MyBase.mEmpTaxDecs = mEmpTaxDecs
		MyBase.mEmperTaxDecs = mEmperTaxDecs

		MyBase.mDeftSupRate = mDeftSupRate
		MyBase.mBonusRate = mBonusRate
		MyBase.mBonusRateTip = mBonusRateTip

		MyBase.mDeftSupRate = mDeftSupRate
		MyBase.mBonusRate = mBonusRate
		MyBase.mBonusRateTip = mBonusRateTip


		mTaxGuideLink = "http://www.tax.virginia.gov/taxforms/Business/Withholding%20Tax/Employer%20Withholding%20Instructions.pdf"
		mTaxGuideName = "Witholding Guide"
		mW4Name = "VA-4"
		mW4Link = "http://www.tax.virginia.gov/documents/VA-4%20%20final.pdf"

		' Runs only after every base field above has been assigned.
		InitEmpTaxes()
		InitEmperTaxes()
	End Sub

End Class
