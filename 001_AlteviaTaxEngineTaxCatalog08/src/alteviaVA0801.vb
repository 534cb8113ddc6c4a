' Defines Virginia state withholding as one step-rate table (code N) with four bracket rows. It
' also sets up a status pick list and prompts for exemptions, blind/65 exemptions, a flat rate and
' added withholding. The shared constructor builds all of this once per type, and each instance
' constructor copies the shared values into the base fields before building its employee and
' employer taxes. No credit override is defined here, so within this class the exemption counts
' link to dollar amounts only through the AssocValue on each prompt.
Option Compare Text

Imports System.Math
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

Public NotInheritable Class alteviaVA0801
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
    ''' Per-unit values attached as AssocValue to the Exemptions prompt (930) and the Blind/65
    ''' prompt (800).
    ''' </summary>
    Private Const mStdAllow As Double = 930
    Private Const mBlindAllow As Double = 800
    ''' <summary>
    ''' Used both as the lower threshold of the 3% row and as a value on the N pick-list entry, so
    ''' changing it moves both together.
    ''' </summary>
    Private Const mStdExemption As Double = 3000
#End Region

    Shared Sub New()
        Init()
    End Sub

    Private Shared Sub Init()

		mTaxObjId = pbTaxObjId.VA
        mTaxObjName = "Virginia"
        mEffectiveDate = ChangeDate("1-1-2008")
        mImplementationDate = ChangeDate("1-1-2008")

        ' Must be set before InitWH, which copies it into the default rate and into the Flat %
        ' prompt's default.
        mDeftSupRate = 0.0575
        mBonusRate = 0.0575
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

        'Normal
		mTaxDef.TaxTables = New alteviaTaxTables
		Dim mTaxTable As alteviaTaxTable = mTaxDef.TaxTables.Add("N")
		' Rows run from the highest threshold down to 0, and each second value is the running
		' total of the rows below it: 3000 × 0.02 = 60, 60 + 2000 × 0.03 = 120, and 120 + 12000 ×
		' 0.05 = 720.
		Dim mBracket As alteviaTaxBracket = mTaxTable.Add(17000, 720, 0.0575)
		mBracket = mTaxTable.Add(5000, 120, 0.05)
		mBracket = mTaxTable.Add(mStdExemption, 60, 0.03)
		mBracket = mTaxTable.Add(0, 0, 0.02)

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

		' The fourth argument matches the name of the only table added above, N.
		mPickList.Add("N", "Normal", mStdExemption, "N")
		mPickList.Add("L", "L-Flat %")
		mPickList.Add("X", "Exempt")

		Dim mUIPrompt As New alteviaPrompt
		mUIPrompt.PickList = mPickList
		mUIPrompt.Desc = "Status"
		mUIPrompt.DeftValue = "N"
		mUIPrompt.Type = pbPromptType.Options
		mUIPrompt.ValueType = pbPromptValueType.String_Renamed

		Dim mMaritalPrompt As alteviaPrompt = mUIPrompt
		' Prompts are added in the order status, Exemptions, Blind/65, Flat %, Added W/H. Both
		' count prompts depend on this status prompt through the same X and L values.
		mTaxDecs.UIPrompts.Add(mUIPrompt)

		Dim mDepPrompt As New alteviaPrompt
		mDepPrompt.Desc = "Exemptions"
		mDepPrompt.Type = pbPromptType.Units
		mDepPrompt.SubType = pbPromptSubType.NumberOfExemptions
		mDepPrompt.ValueType = pbPromptValueType.Decimal_Renamed
		mDepPrompt.AssocValue = mStdAllow
		mDepPrompt.PromptWhen = pbPromptWhen.WhenPositiveTrueValue

		'Dep when marital not 'x'
		mDepPrompt.DependentsOnPrompt = mMaritalPrompt
		mDepPrompt.DependentsOnValuesArray = New ArrayList(2)
		mDepPrompt.DependentsOnValuesArray.Add("X")
		mDepPrompt.DependentsOnValuesArray.Add("L")
		mTaxDecs.UIPrompts.Add(mDepPrompt)

		mDepPrompt = New alteviaPrompt
		mDepPrompt.Desc = "Blind/65"
		mDepPrompt.Type = pbPromptType.Units
		mDepPrompt.SubType = pbPromptSubType.NumberOfExemptions
		mDepPrompt.ValueType = pbPromptValueType.Decimal_Renamed
		mDepPrompt.AssocValue = mBlindAllow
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
        'For Future

    End Sub

    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo
        ' Sets the demo status to N, the only status in the pick list that has a bracket table.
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

        Me.mTaxGuideLink = "http://www.tax.virginia.gov/taxforms/Business/Withholding%20Tax/Employer%20Withholding%20Instructions.pdf"
        Me.mTaxGuideName = "Witholding Guide"
        Me.mW4Name = "VA-4"
        Me.mW4Link = "http://www.tax.virginia.gov/documents/VA-4%20%20final.pdf"

        ' Called last, after all base fields are filled.
        Me.InitEmpTaxes()
        Me.InitEmperTaxes()
    End Sub

End Class
