' Defines the South Carolina withholding tax object. The shared constructor runs Init once. Init
' fills the shared fields and builds one withholding description, which holds a six-step bracket
' table keyed "N" and four prompts. Each instance constructor copies those shared values into the
' base fields, so all instances hand the base the same description collections. The two overrides
' cut taxable earnings by 10% of themselves, capped at mStdExempt and zero when no exemptions are
' claimed. The Desc variant does the same arithmetic while writing each step to CalcDesc.
Option Compare Text
Imports System.collections.generic
Imports Altevia.taxengine.pbInterfaces2
Imports Altevia.Taxengine.taxobjects
Imports Altevia.taxengine.std.alteviaTaxObject

Public NotInheritable class alteviaSC0301
	Inherits Altevia.taxengine.taxObjects.alteviaTaxObject

	Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
	Private Shared mTaxObjName As String
	Private Shared mEffectiveDate As Date
	Private Shared mImplementationDate As Date
	Private Shared mEmpTaxDecs As New taxObjects.alteviaTaxDescriptions
	Private Shared mEmperTaxDecs As New taxObjects.alteviaTaxDescriptions
	Private Shared mDeftSupRate As Double
	Private Shared mBonusRate As Double
	Private Shared mBonusRateTip As String = ""
	Private Shared mFedTaxAmtsNeeded As Boolean
	''' <summary>
	''' Per-exemption figure attached to the Exemptions prompt as its AssocValue. The deduction
	''' overrides below do not read it.
	''' </summary>
	Private Const mStdAllow As Double = 2300
	''' <summary>
	''' Ceiling on the standard deduction in both overrides. At 10% of earnings it binds once
	''' taxable earnings exceed 26000.
	''' </summary>
	Private Const mStdExempt As Double = 2600
	Shared Sub New()
		Init()
	End Sub

	Private Shared Sub Init()
		mTaxObjId = pbInterfaces2.pbTaxObjId.SC
		mTaxObjName = "South Carolina"
		mEffectiveDate = DateChange.ChangeDate("1-1-2003")
           mImplementationDate = DateChange.ChangeDate("1-1-2003")
		mDeftSupRate = 0
		mBonusRate = 0
		mBonusRateTip = ""
		mFedTaxAmtsNeeded = True
		' InitWH must run after the rates above are set, because it copies mDeftSupRate into the
		' definition's DeftRate and into the Flat % prompt default.
		InitWH()

		InitOtherTaxes()
	End Sub

	Private Shared Sub InitWH()
		Dim FT2 As taxObjects.alteviaTaxBracket     'Bracket
		Dim FT3 As taxObjects.alteviaTaxTable       'Table
		Dim FT4 As taxObjects.alteviaTaxDefinition  'TaxDefinition with no supplemental rate
		Dim FT5 As taxObjects.alteviaTaxDescription 'This is the 1 tax definition for This tax (can be a combo of many)
		Dim FT6 As New taxObjects.alteviaPickList       'Canned list we will be using
		Dim FT8 As taxObjects.alteviaPrompt
		Dim FT9 As New taxObjects.alteviaPrompt
		FT4 = New taxObjects.alteviaTaxDefinition
		FT4.TaxRateType = pbInterfaces2.pbTaxRateType.Bracket
		FT4.Name = "W/H"
		FT4.ReqWholeDollarRound = False
		FT4.DeftRate = mDeftSupRate
		FT4.PreTaxRec = New alteviaPreTaxRecognizer(True)
		' Only one table exists, keyed "N", which matches the Normal code of the Status pick list
		' built below.
		FT3 = FT4.TaxTables.Add("N")
		' Brackets are listed from the highest threshold down. The middle figures equal the
		' cumulative tax at each threshold: 40 = 2% of 2000, 100 = 40 + 3% of 2000, and so on up
		' to 400 = 280 + 6% of 2000.
		FT2 = FT3.Add(10000, 400, 0.07)
		FT2 = FT3.Add(8000, 280, 0.06)
		FT2 = FT3.Add(6000, 180, 0.05)
		FT2 = FT3.Add(4000, 100, 0.04)
		FT2 = FT3.Add(2000, 40, 0.03)
		FT2 = FT3.Add(0, 0, 0.02)

		FT5 = New taxObjects.alteviaTaxDescription
		FT5.ExcludeCode = pbInterfaces2.pbExclude.WH
		FT5.ShortName = "W/H"
		' The description joins the shared employee collection before its remaining properties are
		' filled in. Nothing in this class adds to mEmperTaxDecs, so it stays empty.
		mEmpTaxDecs.Add(FT5)
		FT5.LongName = "Withholding Tax"
		FT5.TaxDefinitions = New taxObjects.alteviaTaxDefinitions
		FT5.TaxType = pbInterfaces2.pbTaxType.Withholding
		FT5.TaxDefinitions.Add(FT4)
		FT6.Add("N", "Normal")
           FT6.Add("L", "L-Flat %")
           FT6.Add("X", "Exempt")
           ' Prompts are added in the order Status, Exemptions, Flat %, Added W/H. The overrides
           ' take the exemption count from PromptValues(1).
           FT9.PickList = FT6
           FT9.Desc = "Status"
           FT9.Type = pbPromptType.PickList
           FT9.ValueType = pbInterfaces2.pbPromptValueType.Other
           FT9.DeftValue = "N"
           FT5.UIPrompts.Add(FT9)

           FT8 = New taxObjects.alteviaPrompt
           FT8.Desc = "Exemptions"
           FT8.Type = pbInterfaces2.pbPromptType.pbAllowance
           FT8.SubType = pbInterfaces2.pbPromptSubType.Allowance
           FT8.ValueType = pbInterfaces2.pbPromptValueType.Integer
           FT8.DeftValue = 0
           FT8.AssocValue = mStdAllow
           FT8.PromptWhen = pbPromptWhen.Employee
           ' Links Exemptions to the Status prompt through the codes X and L added next. Flat %
           ' below is linked the same way to L alone.
           FT8.DependentsOnPrompt = FT9
           FT8.DependentsOnValuesArray = New ArrayList(2)
           FT8.DependentsOnValuesArray.Add("X")
           FT8.DependentsOnValuesArray.Add("L")

           FT5.UIPrompts.Add(FT8)

           FT8 = New taxObjects.alteviaPrompt
           FT8.Desc = "Flat %"
           FT8.Type = pbInterfaces2.pbPromptType.Percent
           FT8.ValueType = pbInterfaces2.pbPromptValueType.Decimal
           FT8.DeftValue = mDeftSupRate
           FT8.PromptWhen = pbPromptWhen.Employer
           FT8.DependentsOnPrompt = FT9
           FT8.DependentsOnValuesArray = New ArrayList(1)
           FT8.DependentsOnValuesArray.Add("L")
           FT5.UIPrompts.Add(FT8)

		FT8 = New taxObjects.alteviaPrompt
		FT8.Desc = "Added W/H"
		FT8.Type = pbInterfaces2.pbPromptType.Money
		FT8.ValueType = pbInterfaces2.pbPromptValueType.Money
		FT8.DeftValue = 0
		FT5.UIPrompts.Add(FT8)
	End Sub

	Private Shared Sub InitOtherTaxes()
		'SouthCarolina has NO these taxes that we know of

	End Sub

	''' <summary>
	''' Each instance starts with demo status "N", the Normal code, and receives the shared values
	''' built once by Init.
	''' </summary>
	Friend Sub New(ByVal IsDemo As Boolean)
		MyBase.New()
		mIsDemo = IsDemo
		mDemoStatus = "N"
           MyBase.mImplementationDate = mImplementationDate
           MyBase.mTaxObjId = mTaxObjId : MyBase.mTaxObjName = mTaxObjName : MyBase.mEffectiveDate = mEffectiveDate
		MyBase.mEmpTaxDecs = mEmpTaxDecs : MyBase.mEmperTaxDecs = mEmperTaxDecs
		MyBase.mDeftSupRate = mDeftSupRate : MyBase.mBonusRate = mBonusRate
		MyBase.mBonusRateTip = mBonusRateTip : MyBase.mFedTaxAmtsNeeded = mFedTaxAmtsNeeded
		mTaxGuideLink = "http://www.sctax.org/Forms+and+Instructions/2012/withholding/default.htm"
		mTaxGuideName = "Withholding Guide"
		mW4Name = "W-4"
		mW4Link = "http://www.irs.gov/pub/irs-pdf/fw4.pdf"
		' These run last, after every base field above holds this state's values.
		InitEmpTaxes()
		InitEmperTaxes()

	End Sub
	''' <summary>
	''' Reduces TaxableEarnings by 10% of itself, capped at mStdExempt, and by nothing when the
	''' exemption count is 0. Example: earnings of 20000 with 1 exemption give 2000, under the cap,
	''' so 18000 remains. Earnings of 40000 give 4000, capped to 2600, leaving 37400.
	''' </summary>
	Protected Overrides Sub StandardExemption(ByVal TheTax As alteviaTax)
		Dim lMaxAmount As Double = mStdExempt 'Max amount of Exemption
		Dim lExemptions As Double
		Dim lTmpStdDeduction As Double
		With TheTax
			lExemptions = .PromptValues(1)  '<-- Number of Exemptions
			lTmpStdDeduction = 0.1 * .TaxableEarnings
			' A zero count drops the cap to 0, so for non-negative earnings the test below leaves
			' no deduction.
			If lExemptions = 0 Then
				lMaxAmount = 0
			End If
			If lTmpStdDeduction > lMaxAmount Then
				lTmpStdDeduction = lMaxAmount
			End If
			.TaxableEarnings -= lTmpStdDeduction
		End With
	End Sub

	''' <summary>
	''' Same arithmetic as StandardExemption, but each step is appended to CalcDesc as text. With 0
	''' exemptions it records one line and returns without touching TaxableEarnings, which matches
	''' the zero deduction above.
	''' </summary>
	Protected Overrides Sub StandardExemptionDesc(ByVal TheTax As alteviaTax)
		Dim lMaxAmount As Double = mStdExempt 'Max amount of Exemption
		Dim lExemptions As Double
		Dim lTmpStdDeduction As Double
		Dim lTmpString As String
		Dim lSavedEarnings As Double
		With TheTax
			lExemptions = .PromptValues(1) '<--Number of Exemptions
			lTmpStdDeduction = 0.1 * .TaxableEarnings
			If lExemptions = 0 Then
				lMaxAmount = 0
				lTmpString = "Claiming 0 exemptions, standard deduction is $0.00"
				.CalcDesc.Add(lTmpString)
				Exit Sub
			Else
				If lTmpStdDeduction > lMaxAmount Then
					lTmpStdDeduction = lMaxAmount
					lTmpString = String.Format("1% of annualized earnings is greater then {0:C}, standard deduction is {1:C}", lMaxAmount, lMaxAmount)
					.CalcDesc.Add(lTmpString)
				Else
					lTmpString = String.Format("Standard deduction is 1% of annualized earnings; {0:C}", lTmpStdDeduction)
					.CalcDesc.Add(lTmpString)
				End If
			End If
			' The reduction line is written only when a deduction was taken, that is, when
			' exemptions are claimed and earnings are not zero.
			If lTmpStdDeduction <> 0 Then
				lSavedEarnings = .TaxableEarnings
				.TaxableEarnings -= lTmpStdDeduction
				lTmpString = String.Format("{0:N2} reduced by standard deduction of {1:N2} is {2:C}", lSavedEarnings, lTmpStdDeduction, .TaxableEarnings)
				.CalcDesc.Add(lTmpString)
			End If
		End With
	End Sub

End Class
