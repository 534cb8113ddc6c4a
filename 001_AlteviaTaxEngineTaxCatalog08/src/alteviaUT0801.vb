' Defines Utah state withholding as a step-rate tax with single and married bracket tables, then
' subtracts a flat per-allowance credit after the tax is computed. The shared constructor builds
' the tax definition, the status pick list and the prompts once per type. Each instance
' constructor copies those shared values into the base fields before building its employee and
' employer taxes. PostTaxCredits and PostTaxCreditsDesc apply the same credit rule, and the second
' also writes each step to CalcDesc, so a change to one must be made in the other.
Option Compare Text

Imports System.Math
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

Public NotInheritable Class alteviaUT0801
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
    ''' <summary>
    ''' Credit per allowance claimed. It is subtracted in both credit methods and is also attached
    ''' to the Allowances prompt as its AssocValue, so 2 allowances give a 250 credit.
    ''' </summary>
    Private Const mStdAllow As Double = 125
  
#End Region

	Shared Sub New()
        Init()
    End Sub

	Private Shared Sub Init()

		mTaxObjId = pbTaxObjId.UT
        mTaxObjName = "Utah"
        mEffectiveDate = ChangeDate("1-1-2008")
        mImplementationDate = ChangeDate("1-1-2008")

        ' Set before InitWH runs, because InitWH copies this rate into the definition's default
        ' rate and into the Flat % prompt's default.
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
		mTaxDef.TaxRateType = pbTaxRateType.pbStepRateTax
		mTaxDef.Name = "W/H"
		mTaxDef.ReqWholeDollarRound = False

		mTaxDef.DeftRate = mDeftSupRate

		mTaxDef.PreTaxRec = New alteviaPreTaxRecognizer(True)

		'Single 
		Dim mTaxTable As alteviaTaxTable = mTaxDef.TaxTables.Add("S")
		' Rows go from the highest threshold down to 0. In each row the second value equals the
		' first times the rate, for example 21100 × 0.05 = 1055 and 6600 × 0.01 = 66.
		Dim mBracket As alteviaTaxBracket = mTaxTable.Add(21100, 1055, 0.05)
        
		mBracket = mTaxTable.Add(14700, 588, 0.04)
        
		mBracket = mTaxTable.Add(11000, 330, 0.03)
        
		mBracket = mTaxTable.Add(8200, 164, 0.02)
        
		mBracket = mTaxTable.Add(6600, 66, 0.01)
        
		mBracket = mTaxTable.Add(0, 0, 0)
        
		'Married
		mTaxTable = mTaxDef.TaxTables.Add("M")
		' Married thresholds are exactly double the single ones, and the second value again equals
		' threshold times rate, for example 42200 × 0.05 = 2110.
		mBracket = mTaxTable.Add(42200, 2110, 0.05)
		
		mBracket = mTaxTable.Add(29400, 1176, 0.04)
		
		mBracket = mTaxTable.Add(22000, 660, 0.03)
        
		mBracket = mTaxTable.Add(16400, 328, 0.02)
		
		mBracket = mTaxTable.Add(13200, 132, 0.01)        
		
		mBracket = mTaxTable.Add(0, 0, 0)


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
		' The status prompt is added first and the Allowances prompt second, so the allowance
		' count sits at index 1, where both credit methods read it; changing this order breaks
		' them.
		mTaxDecs.UIPrompts.Add(mUIPrompt)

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

		' Called last, once every base field above has been filled from the shared values.
		Me.InitEmpTaxes()
		Me.InitEmperTaxes()
    End Sub

    ''' <summary>
    ''' Subtracts 125 per allowance from the computed tax. No credit is taken when no allowances are
    ''' claimed, when the status is X or L, or when taxable earnings exceed 39800 (single) or 79600
    ''' (married). Example: single, 2 allowances, earnings 30000 and tax 400 give 400 − 250 = 150;
    ''' with earnings 40000 no credit is taken.
    ''' </summary>
    Protected Overrides Sub PostTaxCredits(ByVal TheTax As alteviaTax)
		Dim AllowValue As Double = mStdAllow

		With TheTax

			'No Exemptions claimed, so we don't allow the credit
			Dim mExemptionsClaimed As Double = .PromptValues(1)
			If mExemptionsClaimed = 0 Then Exit Sub

			Dim mMaritalStatus As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
			' Option Compare Text makes these code matches case-insensitive. A code other than S,
			' M, X or L keeps the full 125 per allowance with no earnings limit.
			Select Case mMaritalStatus.Code
				Case "X" 'No-Op
					Exit Sub
				Case "L" 'No-Op
					Exit Sub

				Case "S"
					If .TaxableEarnings > 39800 Then AllowValue = 0
				Case "M"
					If .TaxableEarnings > 79600 Then AllowValue = 0
			End Select

			If AllowValue = 0 Then Exit Sub

			' With 3 allowances against a tax of 200, this gives 200 − 375 = −175, which the next
			' step raises to 0.
			.Tax -= mExemptionsClaimed * AllowValue

			'Never allow a credit amount > tax liability so we don't get negative tax
			If .Tax < 0 Then .Tax = 0

		End With
	End Sub

    ''' <summary>
    ''' Repeats the PostTaxCredits rule while adding text lines to CalcDesc. It writes one line when
    ''' earnings pass the status limit. Otherwise it writes one line with the tax before and after,
    ''' such as "$400.00 reduced by credit for 2(Allowances=$125) is $150.00" in the current
    ''' culture's currency format.
    ''' </summary>
    Protected Overrides Sub PostTaxCreditsDesc(ByVal TheTax As alteviaTax)
		Dim AllowValue As Double = mStdAllow
		Dim ItemDesc As String
		Dim PreCredit As Double
		Dim MaxEarnings As Double
		With TheTax

			'No Exemptions claimed, so we don't allow the credit
			Dim mExemptionsClaimed As Double = .PromptValues(1)
			If mExemptionsClaimed = 0 Then Exit Sub

			Dim mMaritalStatus As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
			Select Case mMaritalStatus.Code
				Case "X" 'No-Op
					Exit Sub
				Case "L" 'No-Op
					Exit Sub

				Case "S"
					MaxEarnings = 39800
				Case "M"
					MaxEarnings = 79600
			End Select

			If .TaxableEarnings > MaxEarnings Then
				ItemDesc = String.Format("Taxable earnings > '{0}' maximum of {1:C}; value of an allowance is 0", _
										 mMaritalStatus.Desc, MaxEarnings)
				.CalcDesc.Add(ItemDesc)
				Exit Sub
			End If

			' Item 1 is the Allowances prompt, used here only for its Desc text in the output
			' line.
			Dim mAllowPrompt As alteviaPrompt = .TaxDescription.UIPrompts.Item(1)
			PreCredit = .Tax
			.Tax -= mExemptionsClaimed * AllowValue

			'Never allow a credit amount > tax liability so we don't get negative tax
			If .Tax < 0 Then .Tax = 0

			ItemDesc = String.Format("{0:C} reduced by credit for {1:N0}({2}=${3:N0}) is {4:C}", _
									 PreCredit, mExemptionsClaimed, mAllowPrompt.Desc, AllowValue, .Tax)
			.CalcDesc.Add(ItemDesc)

		End With

	End Sub
End Class
