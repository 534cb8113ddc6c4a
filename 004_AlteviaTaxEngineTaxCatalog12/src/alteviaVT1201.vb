' Builds the Vermont withholding entry once, in shared state, and assigns it to each instance.
' Init sets the identity, dates, supplemental rate and bonus rate. InitWH then creates a
' definition with pre-tax plan recognition, Single and Married bracket tables, and the Status,
' Exemptions, Flat % and Added W/H prompts, all under one W/H description in mEmpTaxDecs. The
' instance constructor assigns the shared values to the base class and then calls InitEmpTaxes and
' InitEmperTaxes.
Option Compare Text
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2

Public NotInheritable Class alteviaVT1201
	Inherits alteviaTaxObject
	Private Shared mTaxObjId As pbTaxObjId
	Private Shared mTaxObjName As String
	Private Shared mEffectiveDate, mImplementationDate As Date
	Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
	Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
       Private Shared mDeftSupRate, mBonusRate As Double 'Supplemental rate!
	Private Shared mBonusRateTip As String = ""
	''' <summary>
	''' Used as the AssocValue of the Exemptions prompt.
	''' </summary>
	Private Const mStdAllow As Double = 3800

	Shared Sub New()
		Init()
	End Sub

	Private Shared Sub Init()
		mTaxObjId = pbTaxObjId.VT
		mTaxObjName = "Vermont"
		mEffectiveDate = DateChange.ChangeDate("1-1-2012")
		mImplementationDate = DateChange.ChangeDate("2-1-2012")
		'Employer Params
           mDeftSupRate = 0.068
		mBonusRate = 0.0895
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
		' The H125 and Other plan types are switched on explicitly after the recognizer is
		' constructed with True.
		lTD.PreTaxRec.RecognizePlan(pbPreTaxType.H125) = True
           lTD.PreTaxRec.RecognizePlan(pbPreTaxType.Other) = True

		Dim lTT As alteviaTaxTable
		Dim lTB As alteviaTaxBracket
		' The table keys S and M match the Single and Married pick list codes; L and X have no
		' table.
		lTT = lTD.TaxTables.Add("S")
		lTB = lTT.Add(390500, 30365.18, 0.0895)
		lTB = lTT.Add(180800, 11911.58, 0.0880)
		lTB = lTT.Add(87800, 4657.58, 0.0780)
		' Each second value is the tax built up below that floor. (37500 - 2650) at 3.55% is
		' 1237.175, stored as 1237.18, and adding 50300 at 6.8% gives 4657.58.
		lTB = lTT.Add(37500, 1237.18, 0.0680)
		lTB = lTT.Add(2650, 0, 0.0355)
		lTB = lTT.Add(0, 0, 0)
		lTT = lTD.TaxTables.Add("M")
           lTB = lTT.Add(396450, 28701.6, 0.0895)
           lTB = lTT.Add(225550, 13662.4, 0.088)
		lTB = lTT.Add(150800, 7831.9, 0.078)
           lTB = lTT.Add(65800, 2051.9, 0.068)
		' Married income is taxed only above 8000: 57800 at 3.55% gives the 2051.9 listed at
		' 65800.
		lTB = lTT.Add(8000, 0, 0.0355)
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
           ' Married, not Single, is the default status.
           lStatusPrompt.DeftValue = "M"
		lTaxDesc.UIPrompts.Add(lStatusPrompt)
		lPrompt = New alteviaPrompt
		lPrompt.Desc = "Exemptions"
		lPrompt.Type = pbPromptType.CustomField
		lPrompt.SubType = pbPromptSubType.CustomField1
		lPrompt.ValueType = pbPromptValueType.CInt
		lPrompt.DeftValue = 0
		lPrompt.AssocValue = mStdAllow
		lPrompt.PromptWhen = pbPromptWhen.demog
		' Exemptions is tied to the X and L status values, the choices that have no bracket table.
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
	''' Assigns the shared values built by Init to the base fields before InitEmpTaxes and
	''' InitEmperTaxes run.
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
