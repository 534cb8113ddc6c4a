' Builds the Wisconsin withholding entry once, in shared state, and assigns it to each instance.
' Init sets the identity, dates and zero rates. InitWH then creates one definition with Single and
' Married bracket tables, turns off the H401Trad plan type, and adds the Status, Exemptions, Flat
' % and Added W/H prompts under a W/H description in mEmpTaxDecs. The instance constructor assigns
' these shared values to the base fields before calling InitEmpTaxes and InitEmperTaxes.
Option Compare Text
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2

Public NotInheritable Class alteviaWI0301
	Inherits alteviaTaxObject
	Private Shared mTaxObjId As pbTaxObjId
	Private Shared mTaxObjName As String
	Private Shared mEffectiveDate, mImplementationDate As Date
	Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
	Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
	Private Shared mDeftSupRate, mBonusRate As Double
	Private Shared mBonusRateTip As String = ""
	''' <summary>
	''' Used as the AssocValue of the Exemptions prompt, which here uses CustomField3 instead of
	''' CustomField1.
	''' </summary>
	Private Const mStdAllow As Double = 22

	Shared Sub New()
		Init()
	End Sub

	Private Shared Sub Init()
		'Wisconsin corrected as of 7/12
		mTaxObjId = pbTaxObjId.WI
		mTaxObjName = "Wisconsin"
		mEffectiveDate = DateChange.ChangeDate("1-1-2003")
		mImplementationDate = DateChange.ChangeDate("1-1-2003")

		'Employer Params
		mDeftSupRate = 0
		mBonusRate = 0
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
           ' The recognizer is created with True, and then only the H401Trad plan type is switched
           ' off.
           lTD.PreTaxRec.RecognizePlan(pbPreTaxType.H401Trad) = False

		Dim lTT As alteviaTaxTable
		Dim lTB As alteviaTaxBracket
		' The keys S and M match the Single and Married pick list codes; L and X get no table.
		lTT = lTD.TaxTables.Add("S")
		lTB = lTT.Add(115140, 7307, 0.0675)
		lTB = lTT.Add(43953, 2680, 0.065)
		lTB = lTT.Add(18629, 836, 0.0728)
		lTB = lTT.Add(11825, 367, 0.06888)
		lTB = lTT.Add(10620, 305, 0.05154)
		' The second values build up in whole dollars. 6620 above 4000 at 4.6% is 304.52, listed
		' as 305. Adding 1205 at 5.154% (62.11) gives the 367 at 11825.
		lTB = lTT.Add(4000, 0, 0.046)
		lTB = lTT.Add(0, 0, 0)
		lTT = lTD.TaxTables.Add("M")
		' The top bracket is the same for both statuses: 115140 with a base of 7307 at 6.75%.
		lTB = lTT.Add(115140, 7307, 0.0675)
		lTB = lTT.Add(42450, 2582, 0.065)
		lTB = lTT.Add(20067, 836, 0.078)
		lTB = lTT.Add(14950, 458, 0.0738)
		lTB = lTT.Add(13470, 367, 0.0615)
		' Married income is taxed only above 5500: 7970 at 4.6% is 366.62, listed as 367 at 13470.
		lTB = lTT.Add(5500, 0, 0.046)
		lTB = lTT.Add(0, 0, 0)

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
		lPick.Add("S", "Single")
		lPick.Add("M", "Married")
		lPick.Add("L", "L-Flat %")
		lPick.Add("X", "Exempt")
		lStatusPrompt = New alteviaPrompt
		lStatusPrompt.PickList = lPick
		lStatusPrompt.Desc = "Status"
		lStatusPrompt.Type = pbPromptType.List
		lStatusPrompt.ValueType = pbPromptValueType.String
           ' Married is the default status.
           lStatusPrompt.DeftValue = "M"
		lTaxDesc.UIPrompts.Add(lStatusPrompt)
		lPrompt = New alteviaPrompt
		lPrompt.Desc = "Exemptions"
           lPrompt.Type = pbPromptType.CustomField
           lPrompt.SubType = pbPromptSubType.CustomField3
		lPrompt.ValueType = pbPromptValueType.CInt
		lPrompt.DeftValue = 0
		lPrompt.AssocValue = mStdAllow
		lPrompt.PromptWhen = pbPromptWhen.demog
		' Exemptions is tied to the X and L status values, the two choices that have no bracket
		' table.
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
	''' Assigns the shared values to the base fields first, so InitEmpTaxes and InitEmperTaxes run
	''' after all of them are set.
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

		InitEmpTaxes()
		InitEmperTaxes()
	End Sub

End Class
