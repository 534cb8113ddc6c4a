' Builds one state's withholding catalog around graduated tables, one per filing status, and gives
' it to each instance. Init sets the identity, dates and rates. InitWH then creates a table-rate
' W/H definition holding S and M tables, plus a W/H description with Status, Exemptions, Flat %
' and Added W/H prompts. The demo constructor copies the shared fields to the base and has the
' base build its employee and employer taxes. No other taxes are defined.
Option Compare Text
Option Explicit On
Option Strict On

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

Imports DateChange

Public NotInheritable Class alteviaKS1701
	Inherits alteviaTaxObject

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
    ''' This is the AssocValue of the Exemptions prompt. Nothing else in this class reads it.
    ''' </summary>
    Private Const mStdAllow As Double = 2250		' Standard allowance ($).

	Shared Sub New()
		Call Init()

	End Sub

    Private Shared Sub Init()

        mTaxObjId = pbTaxObjId.KS
        mTaxObjName = "Kansas"
        mEffectiveDate = ChangeDate("1-1-2017")
        mImplementationDate = ChangeDate("1-1-2017")

		' The supplemental rate equals the top bracket rate and feeds both DeftRate and the Flat %
		' default. The bonus rate is a separate, lower value. Both must be set before InitWH.
		mDeftSupRate = 0.057
		mBonusRate = 0.0525

        Call InitWH()
		Call InitOtherTaxes()

	End Sub

	Private Shared Sub InitWH()
		Dim lPrompt As alteviaPrompt
		Dim lTaxTable As alteviaTaxTable
		Dim lTypeP As alteviaPrompt
		Dim lPickList As alteviaPickList
		Dim lTaxBracket As alteviaTaxBracket

		' Table rate type with whole-dollar rounding, unlike the single-rate definitions.
		Dim lSupTaxDef As New alteviaTaxDefinition With { _
		 .TaxRateType = pbTaxRateType.Table, _
		 .Name = "W/H", _
		 .ReqWholeDollarRound = True, _
		 .DeftRate = mDeftSupRate}
		lSupTaxDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
        lSupTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.Custom2) = True
        lSupTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.Custom3) = True

        ' Brackets are listed from the highest floor down to 0. Each middle value equals the tax
        ' the lower brackets give up to that floor: 465 = (18,000 − 3,000) × 0.031, and 1,252.5 =
        ' 465 + (33,000 − 18,000) × 0.0525. Read that way, 25,000 gives 465 + 7,000 × 0.0525 =
        ' 832.50.
        lTaxTable = lSupTaxDef.TaxTables.Add("S")
        lTaxBracket = lTaxTable.Add(33000, 1252.5, 0.057)
        lTaxBracket = lTaxTable.Add(18000, 465, 0.0525)
        lTaxBracket = lTaxTable.Add(3000, 0, 0.031)
        ' Below the lowest nonzero floor the rate is 0.
        lTaxBracket = lTaxTable.Add(0, 0, 0)

        lTaxTable = lSupTaxDef.TaxTables.Add("M")
        ' Same layout as S with higher floors: 930 = 30,000 × 0.031, and 2,505 = 930 + 30,000 ×
        ' 0.0525.
        lTaxBracket = lTaxTable.Add(67500, 2505, 0.057)
        lTaxBracket = lTaxTable.Add(37500, 930, 0.0525)
        lTaxBracket = lTaxTable.Add(7500, 0, 0.031)
        lTaxBracket = lTaxTable.Add(0, 0, 0)

		Dim lTaxDesc As New alteviaTaxDescription With {.ExcludeCode = pbExclude.WH, .ShortName = "W/H"}
		mEmpTaxDecs.Add(lTaxDesc)
		lTaxDesc.LongName = "Withholding Tax"
		lTaxDesc.TaxDefinitions = New alteviaTaxDefinitions
		lTaxDesc.TaxType = pbTaxType.StateWithholding
		lTaxDesc.TaxDefinitions.Add(lSupTaxDef)

		' Keys S and M match the table names added above. L is the value Flat % depends on, and X
		' and L together are the values Exemptions depends on.
		lPickList = New alteviaPickList
        lPickList.Add("S", "Single/Married, 2 working")
        lPickList.Add("M", "Married, 1 working (Joint)")
        lPickList.Add("L", "L-Flat %")
        lPickList.Add("X", "Exempt")

		lTypeP = New alteviaPrompt
		With lTypeP
			.PickList = lPickList
			.Desc = "Status"
			.Type = pbPromptType.PickList
			.ValueType = pbPromptValueType.Alphanumeric
            ' The default status is M, not S.
            .DeftValue = "M"
            lTaxDesc.UIPrompts.Add(lTypeP)
        End With

        ' This is a count prompt whose per-unit amount is mStdAllow. It depends on Status through
        ' the ValueSelected rule with X and L.
        lPrompt = New alteviaPrompt
        With lPrompt
            .Desc = "Exemptions"
            .Type = pbPromptType.Assoc
            .SubType = pbPromptSubType.Deduction
            .ValueType = pbPromptValueType.MonetaryAmount
            .DeftValue = 0
            .AssocValue = mStdAllow
            .PromptWhen = pbPromptWhen.ValueSelected
            .DependentsOnPrompt = lTypeP
            .DependentsOnValuesArray = New ArrayList(2)
            .DependentsOnValuesArray.Add("X")
            .DependentsOnValuesArray.Add("L")
            lTaxDesc.UIPrompts.Add(lPrompt)
        End With

        lPrompt = New alteviaPrompt
        With lPrompt
            .Desc = "Flat %"
            .Type = pbPromptType.Percentage
            .ValueType = pbPromptValueType.Rate
            .DeftValue = mDeftSupRate
            .PromptWhen = pbPromptWhen.Exists
            .DependentsOnPrompt = lTypeP
            .DependentsOnValuesArray = New ArrayList(1)
            .DependentsOnValuesArray.Add("L")
            lTaxDesc.UIPrompts.Add(lPrompt)
        End With

        lPrompt = New alteviaPrompt
        With lPrompt
            .Desc = "Added W/H"
            .Type = pbPromptType.pbAddedWh
            .ValueType = pbPromptValueType.Numeric
            .DeftValue = 0
            lTaxDesc.UIPrompts.Add(lPrompt)
        End With

	End Sub


	Private Shared Sub InitOtherTaxes()
		' There are no other taxes.

	End Sub


	' Demo Constructor.
	Friend Sub New(ByVal IsDemo As Boolean)
		mIsDemo = IsDemo

        ' The shared fields hide the base's fields of the same name, so MyBase is needed to assign
        ' the base copies.
        MyBase.mImplementationDate = mImplementationDate
        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate
        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs
        MyBase.mDeftSupRate = mDeftSupRate
        MyBase.mBonusRate = mBonusRate
        MyBase.mBonusRateTip = mBonusRateTip

        mW4Link = "http://www.ksrevenue.org/pdf/k-4.pdf"
        mW4Name = "K-4"
        mTaxGuideLink = "http://www.ksrevenue.org/pdf/kw1002017.pdf"
        mTaxGuideName = "KW 100"

		' Runs after every base field above has been set.
		Call InitEmpTaxes()
		Call InitEmperTaxes()


	End Sub

End Class
