Option Compare Text

Imports System.Math
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

''' <summary>
''' Utah rules with the same effective date as the bracket version but implemented 5-17-2008.
''' Withholding is a flat 5% for both statuses, then a credit that phases out as earnings rise.
''' </summary>
Public NotInheritable Class alteviaUT0802
	Inherits alteviaTaxObject

#Region "Shared Variables"
    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date

    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions  ' Employment
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions  ' Unemployment

    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    Private Const mStdAllow As Double = 125
  
#End Region

	Shared Sub New()
        Init()
    End Sub

	Private Shared Sub Init()

		mTaxObjId = pbTaxObjId.UT
        mTaxObjName = "Utah"
        mEffectiveDate = ChangeDate("1-1-2008")
        mImplementationDate = ChangeDate("5-17-2008")

        mDeftSupRate = 0.05
        mBonusRate = 0.05
        mBonusRateTip = ""

        '===================
        InitWH()
        InitOtherTaxes()
        '===================

    End Sub

	Private Shared Sub InitWH()
		'WH

		Dim mTaxDef As New alteviaTaxDefinition
		' Each status table has a single bracket starting at zero at 5%.
		mTaxDef.TaxRateType = pbTaxRateType.Percent
		mTaxDef.Name = "W/H"
		mTaxDef.ReqWholeDollarRound = False

		mTaxDef.DeftRate = mDeftSupRate

		mTaxDef.PreTaxRec = New alteviaPreTaxRecognizer(True)

		'Single 
		Dim mTaxTable As alteviaTaxTable = mTaxDef.TaxTables.Add("S")
		Dim mBracket As alteviaTaxBracket = mTaxTable.Add(0, 0, 0.05)

		'Married
		mTaxTable = mTaxDef.TaxTables.Add("M")
		mBracket = mTaxTable.Add(0, 0, 0.05)


		Dim mTaxDecs As New alteviaTaxDescription
		mTaxDecs.ExcludeCode = pbExclude.IncludeAsW2WageAndTaxWH
		mTaxDecs.ShortName = "W/H"
		mEmpTaxDecs.Add(mTaxDecs)

		'Employee taxes
		mTaxDecs.LongName = "Withholding Tax"
		mTaxDecs.TaxDefinitions = New alteviaTaxDefinitions
		mTaxDecs.TaxType = pbTaxType.WH

		mTaxDecs.TaxDefinitions.Add(mTaxDef)

		Dim mPickList As New alteviaPickList

		mPickList.Add("S", "Single")
		mPickList.Add("M", "Married")
		mPickList.Add("L", "L-Flat %")
		mPickList.Add("X", "Exempt")

		Dim mUIPrompt As New alteviaPrompt
		mUIPrompt.PickList = mPickList
		mUIPrompt.Desc = "Status"
		mUIPrompt.Type = pbPromptType.Options
		mUIPrompt.ValueType = pbPromptValueType.String_Renamed
		mUIPrompt.DeftValue = "M"

		Dim mMaritalPrompt As alteviaPrompt = mUIPrompt
		mTaxDecs.UIPrompts.Add(mUIPrompt)

		' Added second, so it sits at index 1, where both credit routines read PromptValues(1).
		' Keep the prompt order.
		Dim mDepPrompt As New alteviaPrompt
		mDepPrompt.Desc = "Allowances"
		mDepPrompt.Type = pbPromptType.Units
		mDepPrompt.SubType = pbPromptSubType.NumberOfWithholdingAllowances
		mDepPrompt.ValueType = pbPromptValueType.Decimal_Renamed
		mDepPrompt.DeftValue = 0
		mDepPrompt.AssocValue = mStdAllow
		mDepPrompt.PromptWhen = pbPromptWhen.WhenPositiveTrueValue

		'Dep when marital not 'x'
		mDepPrompt.DependentsOnPrompt = mMaritalPrompt
		mDepPrompt.DependentsOnValuesArray = New ArrayList(2)
		mDepPrompt.DependentsOnValuesArray.Add("X")
		mDepPrompt.DependentsOnValuesArray.Add("L")
		mTaxDecs.UIPrompts.Add(mDepPrompt)

		mDepPrompt = New alteviaPrompt
		mDepPrompt.Desc = "Flat %"
		mDepPrompt.Type = pbPromptType.CustomRate
		mDepPrompt.ValueType = pbPromptValueType.Rate
		mDepPrompt.DeftValue = mDeftSupRate
		mDepPrompt.PromptWhen = pbPromptWhen.WhenValueMatch

		'dep when marital = 'L'
		mDepPrompt.DependentsOnPrompt = mMaritalPrompt
		mDepPrompt.DependentsOnValuesArray = New ArrayList(1)
		mDepPrompt.DependentsOnValuesArray.Add("L")
		mTaxDecs.UIPrompts.Add(mDepPrompt)

		'Added withholding
		mDepPrompt = New alteviaPrompt
		mDepPrompt.Desc = "Added W/H"
		mDepPrompt.Type = pbPromptType.FixedDollars
		mDepPrompt.ValueType = pbPromptValueType.Currency
		mDepPrompt.DeftValue = 0
		mTaxDecs.UIPrompts.Add(mDepPrompt)

	End Sub

    Private Shared Sub InitOtherTaxes()
		'For future

    End Sub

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

		Me.mTaxGuideLink = "http://tax.utah.gov/forms/pubs/pub-14.pdf"
		Me.mTaxGuideName = "Publication 14"
		Me.mW4Name = "W-4"
		Me.mW4Link = "http://www.irs.gov/pub/irs-pdf/fw4.pdf"

		Me.InitEmpTaxes()
		Me.InitEmperTaxes()
    End Sub

    ''' <summary>
    ''' The credit is a base (250 single, 375 married) plus allowances × 125, less 1.3% of earnings
    ''' above 12000 single or 18000 married. It is floored at zero and then taken off tax, which is
    ''' also floored at zero. Example: single, 2 allowances, earnings 20000 gives 500 - 104 = 396.
    ''' </summary>
    Protected Overrides Sub PostTaxCredits(ByVal TheTax As alteviaTax)
		Dim base As Double = 0
		Dim AdditionalBase As Double = 0

		With TheTax

			' Unlike the bracket version, zero allowances still earns the base credit.
			Dim mExemptionsClaimed As Double = .PromptValues(1)

			Dim mMaritalStatus As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
			Select Case mMaritalStatus.Code
				Case "X" 'No-Op
					Exit Sub
				Case "L" 'No-Op
					Exit Sub

				Case "S"
					AdditionalBase = 12000
					base = 250
				Case "M"
					AdditionalBase = 18000
					base = 375
			End Select
			Dim temp As Double = base + mExemptionsClaimed * mStdAllow

			' Does someone's tax only base credits get reduced
			'   to zero if their earnings are more that a certain base?
			'   if so, does this reduction also effect the extra credits
			'   you get for claiming exemption(s)
			'	I'll assume both the base and sum of addl. credits
			'	get reduced by the same amount
			Dim reduction As Double = Math.Max(0, .TaxableEarnings - AdditionalBase)
			'	reduce by 1.3%
			reduction *= 0.013
			' Rounded to cents, midpoint away from zero, before it is compared with the credit.
			reduction = Math.Round(reduction, 2, MidpointRounding.AwayFromZero)

			'	reduce the credit
			temp = Math.Max(0, temp - reduction)

			.Tax -= temp

			'Never allow a credit amount > tax liability so we don't get negative tax
			If .Tax < 0 Then .Tax = 0

		End With
	End Sub

    ''' <summary>
    ''' Mirrors PostTaxCredits step by step, writing a note for each, and also changes .Tax. The
    ''' bases and the 1.3% rate must stay in step with it.
    ''' </summary>
    Protected Overrides Sub PostTaxCreditsDesc(ByVal TheTax As alteviaTax)
        Dim base As Double = 0
		Dim AdditionalBase As Double = 0
		With TheTax

			Dim ItemDesc As String = ""


			Dim mExemptionsClaimed As Double = .PromptValues(1)


			Dim mMaritalStatus As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
			Select Case mMaritalStatus.Code
				Case "X" 'No-Op
					Exit Sub
				Case "L" 'No-Op
					Exit Sub

				Case "S"
					AdditionalBase = 12000
					base = 250
				Case "M"
					AdditionalBase = 18000
					base = 375
			End Select
			ItemDesc = String.Format("Calculating Utah post-tax credit for '{0}'", mMaritalStatus.Desc)
			.CalcDesc.Add(ItemDesc)
			Dim OrigCredit As Double = base + mExemptionsClaimed * mStdAllow
			ItemDesc = String.Format("Base credit is {0:C} plus {1:N0}({2}=${3:N0}) is {4:C}", _
									 base, mExemptionsClaimed, "Allowance", mStdAllow, OrigCredit)
			.CalcDesc.Add(ItemDesc)

			' Does someone's tax only base credits get reduced
			'   to zero if their earnings are more that a certain base?
			'   if so, does this reduction also effect the extra credits
			'   you get for claiming exemption(s)
			'	I'll assume both the base and sum of addl. credits
			'	get reduced by the same amount
			Dim reduction As Double = Math.Max(0, .TaxableEarnings - AdditionalBase)
			'	reduce by 1.3%
			reduction *= 0.013
			reduction = Math.Round(reduction, 2, MidpointRounding.AwayFromZero)

			' Below the threshold the note still shows the subtraction, but Math.Max makes the
			' reduction 0.
			ItemDesc = String.Format("Reduction to credit is 1.3% of ({0:C} - {1:C}) is {2:C}", _
									 .TaxableEarnings, AdditionalBase, reduction)
			.CalcDesc.Add(ItemDesc)

			'	reduce the credit
			Dim PreReduction As Double = OrigCredit
			OrigCredit = Math.Max(0, OrigCredit - reduction)
			ItemDesc = String.Format("Credit of {0:C} reduced by {1:C} is {2:C}", _
									 PreReduction, reduction, OrigCredit)
			.CalcDesc.Add(ItemDesc)

			' A zero credit leaves .Tax untouched and writes no tax note.
			If OrigCredit > 0 Then
				PreReduction = .Tax
				.Tax -= OrigCredit
				If .Tax < 0 Then .Tax = 0
				ItemDesc = String.Format("Tax of {0:C} reduced by credit of {1:C} is {2:C}", _
										 PreReduction, OrigCredit, .Tax)
				.CalcDesc.Add(ItemDesc)
			End If


		End With

	End Sub
End Class
