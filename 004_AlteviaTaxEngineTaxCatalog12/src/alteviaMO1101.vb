' Builds the Missouri tax object. The shared constructor runs once and sets up the static setup:
' the withholding bracket table, the status pick list with its dependent prompts, and the city tax
' definitions. Each instance constructor copies that setup into the base-class fields and then
' calls InitEmpTaxes and InitEmperTaxes. The overrides change a tax's TaxableEarnings in two
' steps. One subtracts prorated, annualized and capped federal withholding, and the other
' subtracts dependent allowances. Each Desc variant repeats the same arithmetic and also writes
' worksheet lines to CalcDesc, so any change to one method must be made to its partner too.
Option Compare Text
Option Explicit On
Option Strict On
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

Public NotInheritable Class alteviaMO1101
	Inherits alteviaTaxObject

	'These variables define the basic properties of the taxobject - 
	Private Shared mTaxObjId As pbTaxObjId
	Private Shared mTaxObjName As String
	Private Shared mEffectiveDate, mImplementationDate As Date

	'This variable defines the default supplemental tax rate 
	Private Shared mDeftSupRate As Double

	'This variable defines the Employee Taxes, with their UI prompts
	Private Shared mEmpTaxDecs As New alteviaTaxDescriptions()
	'This variable defines the Employer Taxes, with their UI prompts
	Private Shared mEmperTaxDecs As New alteviaTaxDescriptions()
	Private Shared mBonusRate As Double
	Private Shared mBonusRateTip As String = ""

	Private Shared mFedTaxAmtsNeeded As Boolean

	''' <summary>
	''' Amount given for each dependent beyond the first (or beyond the first two for M1). It is
	''' also the AssocValue of the Dependents prompt.
	''' </summary>
	Private Const mStdAllow As Double = 1200


	''' <summary>
	''' Runs once, before the type is first used, so every instance starts from the same shared
	''' definitions.
	''' </summary>
	Shared Sub New()
		Init()
	End Sub

	Private Shared Sub Init()
		mTaxObjId = pbTaxObjId.Missouri
		mTaxObjName = "Missouri"

		mEffectiveDate = DateChange.ChangeDate("1-1-2011")
		mImplementationDate = DateChange.ChangeDate("2-1-2011")

		mDeftSupRate = 0.06
		mBonusRate = 0.06
		mFedTaxAmtsNeeded = True

		' InitWH must run first because InitOtherTaxes reads the withholding definition's pre-tax
		' recognizer through mEmpTaxDecs(0).
		InitWH()
		InitOtherTaxes()

	End Sub

	Private Shared Sub InitWH()
		Dim Prompt As alteviaPrompt

		'Variable for holding the tax definition and being able to add it to the stax
		Dim WHTax As New alteviaTaxDefinition()
		Dim WHMiss As alteviaTaxDescription
		Dim WHTaxPrompt As alteviaPrompt
		Dim TT As alteviaTaxTable
		Dim PickList As alteviaPickList

		'Setup the defaults for the new tax 
		WHTax.TaxRateType = pbTaxRateType.Bracket
		WHTax.Name = "W/H"
		WHTax.ReqWholeDollarRound = True		'no cents, so must round to whole dollar
		WHTax.DeftRate = mDeftSupRate
		WHTax.PreTaxRec = New alteviaPreTaxRecognizer(True)
		' All pick-list statuses below name table "N", so every filing status uses this single
		' bracket table.
		TT = WHTax.TaxTables.Add("N")

		' The rows go from the highest floor down. The figures fit the pattern (floor, tax on
		' floor, rate on the excess), because each base is the previous base plus 1,000 at the
		' previous rate, e.g. 60 = 35 + 1,000 × 0.025. Under that reading, 9,500 gives 315 + 500 ×
		' 0.06 = 345.
		TT.Add(9000, 315, 0.06)
		TT.Add(8000, 260, 0.055)
		TT.Add(7000, 210, 0.05)
		TT.Add(6000, 165, 0.045)
		TT.Add(5000, 125, 0.04)
		TT.Add(4000, 90, 0.035)
		TT.Add(3000, 60, 0.03)
		TT.Add(2000, 35, 0.025)
		TT.Add(1000, 15, 0.02)
		TT.Add(0, 0, 0.015)

		'===================================
		'Detail the W/H
		WHMiss = New alteviaTaxDescription
		WHMiss.ExcludeCode = pbExclude.MO
		WHMiss.ShortName = "W/H"
		' This is the first entry added, so withholding sits at index 0 of mEmpTaxDecs.
		mEmpTaxDecs.Add(WHMiss)
		'Add the default W/H definition to the tax 
		WHMiss.LongName = "Withholding Tax"
		WHMiss.TaxDefinitions = New alteviaTaxDefinitions
		WHMiss.TaxType = pbTaxType.Withholding
		WHMiss.TaxDefinitions.Add(WHTax)

		'Create the UI prompt for the STAX and add it to the STAX
		PickList = New alteviaPickList
		' Item order sets the pick-list index that SelectedStatus refers to later. The overrides
		' only recognise the codes S, H, M1 and M2, so X and L get no federal cap and no base
		' allowance.
		PickList.Add("S", "Single Exemption", 5800, "N")
		PickList.Add("H", "Head-of-Household", 8500, "N")
		PickList.Add("M1", "Married, Jnt. Retn/1 wking", 11600, "N")
		PickList.Add("M2", "Married, Sep. Retn/2 wking", 5800, "N")
		PickList.Add("X", "Exempt")
		PickList.Add("L", "% of Gross")

		WHTaxPrompt = New alteviaPrompt
		WHTaxPrompt.PickList = PickList
		WHTaxPrompt.Desc = "Status"
		WHTaxPrompt.Type = pbPromptType.Combo
		WHTaxPrompt.ValueType = pbPromptValueType.AlphaCode
		WHTaxPrompt.DeftValue = "M1"
		' Prompt order matters: Status is added first and Dependents second, and the allowance
		' overrides read Dependents as PromptValues(1).
		WHMiss.UIPrompts.Add(WHTaxPrompt)

		Prompt = New alteviaPrompt
		Prompt.Desc = "Dependents"
		Prompt.Type = pbPromptType.Edit
		Prompt.SubType = pbPromptSubType.ValueIsQty
		Prompt.ValueType = pbPromptValueType.Dollar
		Prompt.DeftValue = 0
		Prompt.AssocValue = mStdAllow
		' Dependents is shown only when the status is neither Exempt (X) nor % of Gross (L).
		Prompt.PromptWhen = pbPromptWhen.ValuesNotEqualsDependentsOn
		Prompt.DependentsOnPrompt = WHTaxPrompt
		Prompt.DependentsOnValuesArray = New System.Collections.ArrayList(2)
		Prompt.DependentsOnValuesArray.Add("X")
		Prompt.DependentsOnValuesArray.Add("L")
		WHMiss.UIPrompts.Add(Prompt)

		Prompt = New alteviaPrompt
		Prompt.Desc = "Flat %"
		Prompt.Type = pbPromptType.EditPercent
		Prompt.ValueType = pbPromptValueType.Percent
		Prompt.DeftValue = mDeftSupRate
		' Flat % is shown only for status L and defaults to the 6% supplemental rate.
		Prompt.PromptWhen = pbPromptWhen.ValuesEqualsDependentsOn
		Prompt.DependentsOnPrompt = WHTaxPrompt
		Prompt.DependentsOnValuesArray = New System.Collections.ArrayList(1)
		Prompt.DependentsOnValuesArray.Add("L")
		WHMiss.UIPrompts.Add(Prompt)

		Prompt = New alteviaPrompt
		Prompt.Desc = "Added W/H"
		Prompt.Type = pbPromptType.Hidden
		Prompt.ValueType = pbPromptValueType.Amount
		Prompt.DeftValue = 0
		WHMiss.UIPrompts.Add(Prompt)

	End Sub

	Private Shared Sub InitOtherTaxes()
		Dim Prompt As alteviaPrompt
		Dim PTR As alteviaPreTaxRecognizer
		Dim Bracket As alteviaTaxBracket
		Dim td As alteviaTaxDefinition
		Dim tt As alteviaTaxTable

		' The city tax becomes the second employee tax description, after withholding.
		Dim TaxDesc As New alteviaTaxDescription()
		TaxDesc.ExcludeCode = pbExclude.MOCity
		TaxDesc.ShortName = "City Tax"
		TaxDesc.LongName = "City Income Tax"
		TaxDesc.TaxDefinitions = New alteviaTaxDefinitions

		TaxDesc.TaxType = pbTaxType.City

		Prompt = New alteviaPrompt
		Prompt.Desc = TaxDesc.ShortName
		Prompt.Type = pbPromptType.pbPickLocality
		Prompt.ValueType = pbPromptValueType.AlphaCode
		' The default "None" matches the name of the zero-rate definition added first below.
		Prompt.DeftValue = "None"
		TaxDesc.UIPrompts.Add(Prompt)
		mEmpTaxDecs.Add(TaxDesc)

		'===TaxDefinitions===
		'Addtl PreTaxers can be added 

		PTR = mEmpTaxDecs(0).TaxDefinitions.Item(0).PreTaxRec
		td = New alteviaTaxDefinition
		tt = td.TaxTables.Add("") ' tt is the same as TaxBrackets for Rate  brackets, like Oregon FLIT 
		td.Name = "None"
		td.PreTaxRec = PTR
		td.TaxRateType = pbTaxRateType.Rate
		' A Rate tax gets a single bracket from zero, which makes it a flat rate: 0% for None and
		' 1% for each named city.
		Bracket = tt.Add(0, 0, 0)
		TaxDesc.TaxDefinitions.Add(td)

		td = New alteviaTaxDefinition
		td.Name = "Kansas City"
		td.PreTaxRec = PTR
		td.TaxRateType = pbTaxRateType.Rate
		tt = td.TaxTables.Add("")
		Bracket = tt.Add(0, 0, 0.01)
		TaxDesc.TaxDefinitions.Add(td)

		td = New alteviaTaxDefinition
		td.Name = "St. Louis"
		td.PreTaxRec = PTR
		td.TaxRateType = pbTaxRateType.Rate
		tt = td.TaxTables.Add("")
		Bracket = tt.Add(0, 0, 0.01)
		TaxDesc.TaxDefinitions.Add(td)

	End Sub

	'===================================
	'The purpose of this Friend constructor is to have the classes instance counter incremented - it is defined 
	'in the base class with Friend access. The INCOMPLETE class has to have a Friend constructor else the constructor is 
	'called automatically to initialize the base class. 
	Friend Sub New(ByVal IsDemo As Boolean)
		'Set the demo flag, so this object knows what mode its running in - real or demo
		mIsDemo = IsDemo

		' Copies the shared settings into the base fields so each instance carries the Missouri
		' values.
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
	End Sub

	Protected Overrides Sub OtherPreTaxCredit(ByVal TheTax As TaxObjects.alteviaTax)
		Dim FedWH, LimitFedWH As Double
		Dim CodeDesc As alteviaCodeDescPair
		Dim Tax As TaxObjects.alteviaTax = TheTax
		Dim AllTaxableEarnings, StateTaxableEarnings, ratio As Double

		' The ratio is the state share of federal earnings; for example, 30,000 of 40,000 gives
		' 0.75. If federal earnings are zero, the ratio stays 1 and no division happens.
		AllTaxableEarnings = mEarningsWrapper.GetTotalEarnings(pbTaxObjId.Federal)
		StateTaxableEarnings = mEarningsWrapper.GetTotalEarnings(mTaxObjId)

		ratio = 1
		If AllTaxableEarnings <> 0 Then
			ratio = StateTaxableEarnings / AllTaxableEarnings
		End If


		' Uses the first federal employee tax and takes its absolute value, because the amount may
		' be stored as negative.
		FedWH = (mFedTaxObj.EmployeeTaxes(0).Tax)
		If FedWH < 0 Then FedWH = -1 * FedWH

		' The prorated amount is annualized so it can be compared with the annual caps below.
		FedWH = Annualize(FedWH * ratio)

		CodeDesc = Tax.TaxDescription.UIPrompts.Item(Tax.TaxDescription.MaritalIndex).PickList.Item(Tax.SelectedStatus)

		LimitFedWH = 0
		' Caps are 10,000 for M1 and 5,000 for S, M2 and H. Any other code keeps a cap of 0, so
		' nothing is deducted. For example, 12,000 annualized under M1 is cut to 10,000.
		Select Case CodeDesc.Code
			Case "S"
				LimitFedWH = 5000
			Case "M1"
				LimitFedWH = 10000
			Case "M2"
				LimitFedWH = 5000
			Case "H"
				LimitFedWH = 5000
		End Select

		If FedWH > LimitFedWH Then FedWH = LimitFedWH

		Tax.TaxableEarnings = Tax.TaxableEarnings - FedWH
		' Taxable earnings are floored at zero so the deduction never makes them negative.
		If Tax.TaxableEarnings < 0 Then Tax.TaxableEarnings = 0

	End Sub

	Protected Overrides Sub OtherPreTaxCreditDesc(ByVal TheTax As TaxObjects.alteviaTax)
		Dim CalcDesc As String = ""
		Dim FedWH, FedWHHalf, LimitFedWH As Double
		Dim CodeDesc As alteviaCodeDescPair
		Dim Tax As TaxObjects.alteviaTax = TheTax

		Dim FedTaxableEarnings, StateTaxableEarnings, ratio As Double


		'==This function affords 1 or more pretaxers
		'For each preTax credit/recognized add a record to the tax calculation worksheet
		FedTaxableEarnings = mEarningsWrapper.GetTotalEarnings(pbTaxObjId.Federal)
		StateTaxableEarnings = mEarningsWrapper.GetTotalEarnings(mTaxObjId)

		ratio = 1
		If FedTaxableEarnings <> 0 Then
			ratio = StateTaxableEarnings / FedTaxableEarnings
		End If


		FedWH = (mFedTaxObj.EmployeeTaxes(0).Tax)
		' With no federal withholding, this method writes no worksheet lines at all.
		If FedWH = 0 Then Exit Sub
		If FedWH < 0 Then FedWH = -1 * FedWH
		' The amount is rounded to cents for the worksheet only.
		FedWHHalf = System.Math.Round(FedWH * ratio, 2, MidpointRounding.AwayFromZero)
		' The proration line is written only when state and federal earnings differ.
		If ratio <> 1 Then
			CalcDesc = String.Format("Prorated ({0:F}%) of Federal W/H of {1:C} is {2:C}", ratio * 100, FedWH, FedWHHalf)
			Tax.CalcDesc.Add(CalcDesc)
		End If

		FedWH = Annualize(FedWH * ratio)

		CodeDesc = Tax.TaxDescription.UIPrompts.Item(Tax.TaxDescription.MaritalIndex).PickList.Item(Tax.SelectedStatus)

		LimitFedWH = 0
		Select Case CodeDesc.Code
			Case "S"
				LimitFedWH = 5000
			Case "M1"
				LimitFedWH = 10000
			Case "M2"
				LimitFedWH = 5000
			Case "H"
				LimitFedWH = 5000
		End Select

		' The branch chosen records either the cap that was applied or the plain annualized
		' amount, while FedWH ends up with the same value the calculating method uses.
		If FedWH > LimitFedWH Then
			CalcDesc = String.Format("Annualized Federal W/H reduced to maximum of {0:C} for status {1}", LimitFedWH, CodeDesc.Desc)
			FedWH = LimitFedWH
		Else
			CalcDesc = String.Format("Federal witholding of {0:C} annualized is {1:C}", FedWHHalf, FedWH)
		End If
		Tax.CalcDesc.Add(CalcDesc)
		' FedWHHalf is reused to hold the earnings before the deduction, for the message that
		' follows.
		FedWHHalf = Tax.TaxableEarnings
		Tax.TaxableEarnings = Tax.TaxableEarnings - FedWH
		If Tax.TaxableEarnings < 0 Then Tax.TaxableEarnings = 0
		CalcDesc = String.Format("{0:C} reduced by {1:C} is {2:C}", FedWHHalf, FedWH, Tax.TaxableEarnings)
		Tax.CalcDesc.Add(CalcDesc)

	End Sub

	Protected Overrides Sub PreTaxAllowances(ByVal TheTax As TaxObjects.alteviaTax)
		Dim NumDependents As Double
		Dim Allowance As Double = 0
		Dim CodeDesc As alteviaCodeDescPair

		'PreTaxAllowance is defined any UIPrompts except Status
		'Eg if 3 prompts then 2 pretaxallows are defined.
		Dim Tax As TaxObjects.alteviaTax = TheTax

		' PromptValues(1) holds the Dependents count; with zero dependents no allowance is taken.
		NumDependents = CDbl(Tax.PromptValues(1))
		If NumDependents = 0 Then Exit Sub


		CodeDesc = Tax.TaxDescription.UIPrompts.Item(Tax.TaxDescription.MaritalIndex).PickList.Item(Tax.SelectedStatus)

		' The first dependent is used up here. For example, M1 with 3 dependents leaves 2, then
		' takes a second one to reach 4,200, and the last one adds 1,200, for 5,400 in total. H
		' with 2 dependents gives 3,500 + 1,200 = 4,700.
		NumDependents -= 1
		Select Case CodeDesc.Code
			Case "H"
				Allowance = 3500
			Case "S", "M2"
				Allowance = 2100
			Case "M1"
				Allowance = 2100
				If NumDependents >= 1 Then
					NumDependents -= 1
					Allowance = 4200
				End If
		End Select

		If NumDependents > 0 Then Allowance += (NumDependents * mStdAllow)

		' The allowance is subtracted from earnings already reduced by any earlier steps, then
		' floored at zero.
		Tax.TaxableEarnings = Tax.TaxableEarnings - Allowance

		If Tax.TaxableEarnings < 0 Then Tax.TaxableEarnings = 0

	End Sub

	'==== -Allowance ====
	Protected Overrides Sub PreTaxAllowancesDesc(ByVal TheTax As TaxObjects.alteviaTax)
		Dim NumDependents As Double
		Dim CalcDesc As String = ""
		Dim Allowance As Double = 0
		Dim TaxableEarningsBefore As Double
		Dim CodeDesc As alteviaCodeDescPair

		Dim Tax As TaxObjects.alteviaTax = TheTax

		NumDependents = CDbl(Tax.PromptValues(1))
		If NumDependents = 0 Then Exit Sub

		CodeDesc = Tax.TaxDescription.UIPrompts.Item(Tax.TaxDescription.MaritalIndex).PickList.Item(Tax.SelectedStatus)
		NumDependents -= 1
		Select Case CodeDesc.Code
			Case "H"
				Allowance = 3500
				CalcDesc = "For status HofH; first Dependent is worth $3,500"
				Allowance = 3500
			Case "S", "M2"
				Allowance = 2100
				CalcDesc = "First Dependent is worth $2,100"
			Case "M1"
				'First two dependants = 4200
				If NumDependents = 0 Then
					CalcDesc = "First Dependent is worth $2,100"
					Allowance = 2100
				Else
					CalcDesc = "First Two Dependents are worth $4,200"
					Allowance = 4200
					NumDependents -= 1
				End If
		End Select

		If NumDependents > 0 Then
			Allowance += (NumDependents * mStdAllow)
			' The placeholders are appended to the status text and filled in a single Format call,
			' so the status text must not contain braces.
			CalcDesc += " and remaining Dependents={0:N0} at {1:C} each for a total of {2:C}"
			CalcDesc = String.Format(CalcDesc, NumDependents, mStdAllow, Allowance)
			Tax.CalcDesc.Add(CalcDesc)
		Else
			Tax.CalcDesc.Add(CalcDesc)
		End If

		' The earnings are captured before the deduction so the worksheet line can show the before
		' and after values.
		TaxableEarningsBefore = Tax.TaxableEarnings
		Tax.TaxableEarnings = Tax.TaxableEarnings - Allowance

		If Tax.TaxableEarnings < 0 Then Tax.TaxableEarnings = 0
		CalcDesc = String.Format("{0:C} reduced by {1:C} is {2:C}", TaxableEarningsBefore, Allowance, Tax.TaxableEarnings)
		Tax.CalcDesc.Add(CalcDesc)

	End Sub

End Class
