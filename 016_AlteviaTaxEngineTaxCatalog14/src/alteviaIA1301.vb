' Builds and applies the withholding setup for one state tax object. The shared constructor runs
' Init once per type, and Init builds a single withholding definition with a nine-row lookup table
' keyed "N", a pre-tax recognizer that also accepts two retirement plan types, and four
' status-driven UI prompts. Each instance copies those shared settings into the like-named base
' members, sets demo and form text, and then calls InitEmpTaxes and InitEmperTaxes. Two pairs of
' overrides reduce an alteviaTax's TaxableEarnings: one pair subtracts a standard deduction chosen
' by exemption count, and the other subtracts annualized federal withholding prorated by the
' state's share of earnings. In each pair the Desc method repeats the same arithmetic while
' appending lines to CalcDesc, so a change to one must be mirrored in the other.
Option Compare Text

Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2
Imports System.Math
Imports Altevia.TaxEngine.TaxObjects.TaxCalculation


Public NotInheritable Class alteviaIA1301
	Inherits Altevia.TaxEngine.TaxObjects.alteviaTaxObject

	#Region "Constants and Variables"

	''' <summary>
	''' These shared fields shadow the base members of the same names. That is why the instance
	''' constructor writes MyBase.m... explicitly, and why unqualified uses in this class, such as
	''' mTaxObjId in OtherPreTaxCredit, read the shared copies.
	''' </summary>
	Private Shared mTaxObjId As pbTaxObjId
	Private Shared mTaxObjName As String
	Private Shared mEffectiveDate As DateTime
	Private Shared mImplementationDate As DateTime
	Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
	Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
	Private Shared mDeftSupRate As Double
	Private Shared mBonusRate As Double
	Private Shared mBonusRateTip As String = ""
	Private Shared mFedTaxAmtsNeeded As Boolean 
	''' <summary>
	''' Its only use here is as the AssocValue of the exemptions prompt.
	''' </summary>
	Private Const mStdAllow As Double = 40.0

	#End Region

	#Region " Tax Initialization "

	''' <summary>
	''' Runs once per type, before first use, so the table and prompts are built a single time and
	''' every instance refers to the same shared collections.
	''' </summary>
	Shared Sub New()

		Init()

	End Sub

	Private Shared Sub Init()

		mTaxObjId = Altevia.TaxEngine.pbInterfaces2.pbTaxObjId.alteviaTaxObjIA
		mTaxObjName = "Iowa"
		mEffectiveDate = DateChange.ChangeDate("1-1-2013")
		mImplementationDate = DateChange.ChangeDate("9-15-2013")

		' The same 0.06 becomes the definition's DeftRate and the Flat % prompt's default. The
		' bonus rate is set separately to the same value.
		mDeftSupRate = 0.06 

		mBonusRate = 0.06
		mBonusRateTip = ""
		' Set to True and copied to the base. The OtherPreTaxCredit overrides below read results
		' from mFedTaxObj.
		mFedTaxAmtsNeeded = true

		'Employee Taxes
		InitWH

		'taxes other than withholding
		InitOtherTaxes()

	End Sub

    Private Shared Sub InitWH()

        Dim TaxDef As New alteviaTaxDefinition
        With TaxDef
            .TaxRateType = pbTaxRateType.alteviaOneVariableLookup
            .Name = "W/H"
            .ReqWholeDollarRound = False
            .DeftRate = mDeftSupRate
			' Built with True, and then the two retirement plan types are switched on by name.
			.PreTaxRec = New alteviaPreTaxRecognizer(true)
			.PreTaxRec.RecognizePlan(pbPreTaxType.Accum_Retirement) = true
			.PreTaxRec.RecognizePlan(pbPreTaxType.Retirement) = true

			Dim taxtable As alteviaTaxTable
			Dim TaxBracket As alteviaTaxBracket

			' This is the only table, and its key "N" matches the Normal status code and the
			' prompt default. Rows are added from the highest threshold down to 0. Each row's
			' middle value equals the next lower row's middle value plus that lower row's rate
			' times the gap between thresholds, e.g. 4.68 + (2600 − 1300) × 0.0072 = 14.04.
			taxtable = .taxtables.Add("N")
				TaxBracket = taxtable.Add(58500.0, 3696.68, 0.0898)
				TaxBracket = taxtable.Add(39000.0, 2152.28, 0.0792)
				TaxBracket = taxtable.Add(26000.0, 1268.28, 0.0680)
				TaxBracket = taxtable.Add(19500.0, 847.08, 0.0648)
				TaxBracket = taxtable.Add(11700.0, 369.72, 0.0612)
				TaxBracket = taxtable.Add(5200.0, 77.22, 0.0450)
				TaxBracket = taxtable.Add(2600.0, 14.04, 0.0243)
				TaxBracket = taxtable.Add(1300.0, 4.68, 0.0072)
				TaxBracket = taxtable.Add(0.0, 0.0, 0.0036)

        End With

        'Withholding description
        Dim emptaxdesc As New alteviaTaxDescription
        With emptaxdesc
            .ExcludeCode = pbExclude.alteviaExcludeWH
            .ShortName = "W/H"
            mEmpTaxDecs.Add(emptaxdesc)
            .LongName = "Withholding Tax"
            .TaxDefinitions = New alteviaTaxDefinitions
            .TaxType = pbTaxType.alteviaTaxTypeW
            .TaxDefinitions.Add(TaxDef)

            'Select Marital Status
            Dim pklStatusW As New alteviaPickList
                pklStatusW.Add("N", "Normal")
                pklStatusW.Add("L", "L-Flat %")
                pklStatusW.Add("X", "Exempt")
            Dim prmStatusW As New alteviaPrompt
                prmStatusW.PickList = pklStatusW
                prmStatusW.Desc = "Status"
                prmStatusW.Type = pbPromptType.alteviaPromptTypePickList
                prmStatusW.ValueType = pbPromptValueType.alteviaPromptValueTypeString
                prmStatusW.DeftValue = "N"
            .UIPrompts.Add(prmStatusW)

            'Get Allowances
            Dim prmAllow As New alteviaPrompt
                prmAllow.Desc = "Exemptions"
                prmAllow.Type = pbPromptType.alteviaPromptTypeVal
                prmAllow.SubType = pbPromptSubType.alteviaPromptSubTypeETSExemption
                prmAllow.ValueType = pbPromptValueType.alteviaPromptValueTypeInteger
                prmAllow.DeftValue = 0
                prmAllow.AssocValue = mStdAllow
	            prmAllow.PromptWhen = pbPromptWhen.alteviaPromptWhenAlways	'needed for exemption amount in demo
                prmAllow.DependentsOnPrompt = prmStatusW
                prmAllow.DependentsOnValuesArray = New ArrayList(2)
                prmAllow.DependentsOnValuesArray.Add("X")
                prmAllow.DependentsOnValuesArray.Add("L")
            .UIPrompts.Add(prmAllow)

            ' Tied to status "L" through PromptWhenDependents, and it defaults to the same 0.06 as
            ' DeftRate.
            Dim prmWB As New alteviaPrompt
                prmWB.Desc = "Flat %"
                prmWB.Type = pbPromptType.alteviaPromptTypePercent
                prmWB.ValueType = pbPromptValueType.alteviaPromptValueTypeDouble
                prmWB.DeftValue = mDeftSupRate
                prmWB.PromptWhen = pbPromptWhen.alteviaPromptWhenDependents
                prmWB.DependentsOnPrompt = prmStatusW
                prmWB.DependentsOnValuesArray = New ArrayList(1)
                prmWB.DependentsOnValuesArray.Add("L")
            .UIPrompts.Add(prmWB)

            Dim prmAddWH As New alteviaPrompt
                prmAddWH.Desc = "Added W/H"
                prmAddWH.Type = pbPromptType.alteviaPromptTypeAmt
                prmAddWH.ValueType = pbPromptValueType.alteviaPromptValueTypeDouble
                prmAddWH.DeftValue = 0
            .UIPrompts.Add(prmAddWH)

        End With
	End Sub

	Private Shared Sub InitOtherTaxes()


	End Sub

	#End Region

	#Region " Instance "

	Friend Sub New(ByVal IsDemo as boolean)

		mIsDemo = IsDemo
		' "N" is the only table key and the default status code.
		mDemoStatus = "N"
		'set all properties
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

		mW4Link = "http://www.iowa.gov/tax/forms/1344019.pdf"
		mW4Name = "IA W-4"

		'initialize all descriptions
		mTaxGuideLink = "http://www.iowa.gov/tax/forms/44001.pdf"
			mTaxGuideName = "Withholding Tax Guide"

		' These are called only after every base field has been assigned from the shared values.
		InitEmpTaxes()
		InitEmperTaxes()

	End Sub

	#End Region

	#Region " OverRides " 

	''' <summary>
	''' The deduction is 4060 when PromptValues(1) is greater than 1, and 1650 for anything else,
	''' including 0. For example, 30000 with 2 exemptions leaves 25940, while 1000 with 1 exemption
	''' goes to −650 and is clamped to 0.
	''' </summary>
	Protected Overrides Sub StandardExemption(ByVal TheTax as alteviaTax)
	
			Dim stdexmp as double = 0.0

			With TheTax
				if .PromptValues(1) > 1 then stdexmp = 4060.0 else stdexmp = 1650.0
				.TaxableEarnings -= stdexmp
				If .TaxableEarnings < 0 Then .TaxableEarnings = 0.0
			End With

	End Sub

	''' <summary>
	''' Applies the same deduction as StandardExemption and also records the rule chosen and the
	''' before/after amounts in CalcDesc.
	''' </summary>
	Protected Overrides Sub StandardExemptionDesc(ByVal TheTax as alteviaTax)

		Dim desc as string = ""
		Dim taxableearnings as double
		Dim stdexmp as double

		With TheTax

			If .PromptValues(1) > 1 then
				stdexmp = 4060.0
				desc = "Claiming 2 or more exemptions; Standard deduction is $4,060"
			else
				stdexmp = 1650.0
				desc = "Claiming 1 or less exemptions; Standard deduction is $1,650"
			end if
			.CalcDesc.Add(desc)

			' The pre-deduction amount is kept only so the message can show it.
			taxableearnings = .TaxableEarnings

			 .TaxableEarnings -= stdexmp
			If .TaxableEarnings < 0 Then .TaxableEarnings = 0.0
			desc = string.Format("{0:C} reduced by Standard deduction of {1:N2} is {2:C}", taxableearnings, stdexmp, .TaxableEarnings)
			.CalcDesc.Add(desc)
		End With

	End Sub

	Protected Overrides Sub OtherPreTaxCredit(ByVal TheTax as alteviaTax)

		' wfact is the state's share of federal earnings. For example, state 1500 over federal
		' 2000 gives 0.75. If federal earnings are 0, wfact stays 1.0 and avoids a division by
		' zero.
		dim totearnings as double = mEarningsWrapper.GetTotalEarnings(pbTaxObjId.alteviaTaxObjFed)
		dim totstateearnings as double = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
		dim wfact as double = 1.0
		Dim fedtax as double
		if totearnings <> 0 then
			wfact = totstateearnings / totearnings
		end if

		'Federal tax objects will have been requested by alteviaTaxEngine
		fedtax = mFedTaxObj.EmployeeTaxes(0).Tax

		'turn result into a positive number
		If fedtax < 0 Then fedtax *= -1.0

		'get annual amount
		fedtax = Annualize(fedtax)

		'Reduce the state's taxable wages by the IRS's Fed/MFJ value.
		With TheTax
			' Rounds to cents, with a half cent going away from zero rather than to even. An
			' annualized 5200 with wfact 0.75 removes 3900.00. Taxable earnings never go below 0.
			.TaxableEarnings -= Round((fedtax * wfact), 2, MidpointRounding.AwayFromZero)
			If TheTax.TaxableEarnings < 0 Then TheTax.TaxableEarnings = 0.0
		End With

	End Sub		

	''' <summary>
	''' Subtracts exactly the amount OtherPreTaxCredit subtracts and explains each step in CalcDesc.
	''' </summary>
	Protected Overrides Sub OtherPreTaxCreditDesc(ByVal TheTax as alteviaTax)

		dim desc as string = ""
		dim annualfedtax as double
		dim proratedtax as double
		Dim totearnings as double
		dim totstateearnings as double
		dim wfact as double
		Dim fedtax as double
		Dim tempTE as Double
		
		With TheTax
			totearnings = mEarningsWrapper.GetTotalEarnings(pbTaxObjId.alteviaTaxObjFed)
			totstateearnings = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
			wfact = 1.0
			If totearnings <> 0 Then wfact = totstateearnings / totearnings
 
			fedtax = mFedTaxObj.EmployeeTaxes(0).Tax
			If fedtax < 0 Then fedtax = fedtax * -1.0
			
			' This per-period prorated amount is only displayed and never subtracted.
			proratedtax = Round(fedtax * wfact, 2, MidpointRounding.AwayFromZero)
			' When all earnings are state earnings (wfact 1.0), the prorating line is omitted.
			If wfact <> 1.0 Then
				desc = String.Format("Prorated ({0:F}%) of Federal W/H of {1:C} is {2:C}", wfact * 100.0, fedtax, proratedtax)
				.CalcDesc.Add(desc)
			End If
			
			
			' This matches OtherPreTaxCredit's Round(Annualize(fedtax) * wfact, 2), so the
			' reported reduction equals the applied one.
			annualfedtax = Round(Annualize(fedtax) * wfact, 2, MidpointRounding.AwayFromZero)

			desc = String.Format("Federal witholding of {0:C} annualized is {1:C}", proratedtax, annualfedtax)
			.CalcDesc.Add(desc)

			tempTE = .TaxableEarnings
			.TaxableEarnings -= annualfedtax
			If .TaxableEarnings < 0 Then .TaxableEarnings = 0.0
			desc = string.Format("{0:C} reduced by {1:C} is {2:C}", tempTE, annualfedtax, .TaxableEarnings)
			.CalcDesc.Add(desc)
		
		End With

	End sub

	#End Region

End Class
