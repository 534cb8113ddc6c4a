' Builds one state's withholding catalog once per process and gives it to each instance of the
' class. The shared constructor runs Init, which sets the identity, the dates and the supplemental
' and bonus rates. InitWH then reads those rates into a flat-percent W/H definition, its single
' bracket and the prompt defaults, and adds one W/H description to the shared employee collection.
' Nothing here adds to the employer collection. The demo constructor copies the shared fields onto
' the base and then has the base build its employee and employer taxes.
Option Compare Text
Option Explicit On
Option Strict On

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

Public NotInheritable Class alteviaIL2001
	Inherits alteviaTaxObject

	''' <summary>
	''' Shared by all instances. The shared constructor fills these once, and afterwards the demo
	''' constructor only reads them.
	''' </summary>
	Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
	Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
	Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
	Private Shared mEmperTaxDecs As New alteviaTaxDescriptions

	''' <summary>
	''' InitWH uses this one rate in three places: as the definition's DeftRate, as the rate of
	''' table N's only bracket, and as the Flat % prompt default.
	''' </summary>
	Private Shared mDeftSupRate As Double
	Private Shared mBonusRate As Double
	Private Shared mBonusRateTip As String = ""
	''' <summary>
	''' Each allowance is attached to an allowance prompt through AssocValue. Nothing else in this
	''' class reads these constants.
	''' </summary>
	Private Const mPerAllow As Double = 2325		' Personal allowance ($).
	Private Const mDepAllow As Double = 1000		' Dependent allowance ($).

	''' <summary>
	''' Runs before the first instance is built or any shared member is used, so the collections are
	''' already filled when the demo constructor copies them.
	''' </summary>
	Shared Sub New()
		Call Init()

	End Sub

	Private Shared Sub Init()

		mTaxObjId = pbTaxObjId.IL
        mTaxObjName = "Illinois"
        mEffectiveDate = DateChange.ChangeDate("1-1-2020")
        mImplementationDate = DateChange.ChangeDate("1-1-2020")

		' This rate must be set before InitWH runs. Otherwise the definition, the bracket and the
		' Flat % default would all pick up 0.
		mDeftSupRate = 0.0495
		mBonusRate = 0.0495
		mBonusRateTip = ""

		Call InitWH()
		Call InitOtherTaxes()

	End Sub

	Private Shared Sub InitWH()
		Dim lPrompt As alteviaPrompt
        Dim lTaxTable As alteviaTaxTable
		Dim lTypeP As alteviaPrompt
		Dim lPickList As alteviaPickList
		Dim lTaxBracket As alteviaTaxBracket

		Dim lSupTaxDef As New alteviaTaxDefinition With { _
		 .TaxRateType = pbTaxRateType.FixedPercent, _
		 .Name = "W/H", _
		 .ReqWholeDollarRound = False, _
		 .DeftRate = mDeftSupRate}
		' Besides the recognizer's own setting, the W/H definition recognizes cafeteria plans and
		' the three custom plan types.
		lSupTaxDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
		lSupTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.Cafeteria) = True
		lSupTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.Custom1) = True
		lSupTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.Custom2) = True
		lSupTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.Custom3) = True
		' The table collection is created before the N table is added to it.
		lSupTaxDef.TaxTables = New alteviaTaxTables

		lTaxTable = lSupTaxDef.TaxTables.Add("N")
		' Both the threshold and the base are 0, and the type is FixedPercent, so the rate does
		' not change with the amount.
		lTaxBracket = lTaxTable.Add(0, 0, mDeftSupRate)

		Dim lTaxDesc As New alteviaTaxDescription With {.ExcludeCode = pbExclude.WH, .ShortName = "W/H"}
		mEmpTaxDecs.Add(lTaxDesc)
		lTaxDesc.LongName = "Withholding Tax"
		lTaxDesc.TaxDefinitions = New alteviaTaxDefinitions
		lTaxDesc.TaxType = pbTaxType.StateWithholding
		lTaxDesc.TaxDefinitions.Add(lSupTaxDef)

		' Key N matches the name of the only tax table. L is the value the Flat % prompt depends
		' on. X and L together are the values both allowance prompts depend on.
		lPickList = New alteviaPickList
        lPickList.Add("N", "Normal")
        lPickList.Add("L", "L-Flat %")
        lPickList.Add("X", "Exempt")

		lTypeP = New alteviaPrompt
		With lTypeP
			.PickList = lPickList
			.Desc = "Status"
			.DeftValue = "N"
			.Type = pbPromptType.PickList
			.ValueType = pbPromptValueType.Alphanumeric
            lTaxDesc.UIPrompts.Add(lTypeP)
        End With

        ' Both allowance prompts depend on Status through the ValueSelected rule with X and L.
        ' Flat % uses the Exists rule with L alone. When adding status codes, keep each value list
        ' with its own rule.
        Dim lAllowP As New alteviaPrompt
        With lAllowP
            .Desc = "Basic Allows"
            .Type = pbPromptType.Assoc
            .SubType = pbPromptSubType.Deduction
            .ValueType = pbPromptValueType.MonetaryAmount
            .AssocValue = mPerAllow
            .PromptWhen = pbPromptWhen.ValueSelected
            .DependentsOnPrompt = lTypeP
            .DependentsOnValuesArray = New ArrayList(2)
            .DependentsOnValuesArray.Add("X")
            .DependentsOnValuesArray.Add("L")
            lTaxDesc.UIPrompts.Add(lAllowP)
        End With

        lAllowP = New alteviaPrompt
        With lAllowP
            .Desc = "Added Allows"
            .Type = pbPromptType.Assoc
            .SubType = pbPromptSubType.Deduction
            .ValueType = pbPromptValueType.MonetaryAmount
            .AssocValue = mDepAllow
            .PromptWhen = pbPromptWhen.ValueSelected
            .DependentsOnPrompt = lTypeP
            .DependentsOnValuesArray = New ArrayList(2)
            .DependentsOnValuesArray.Add("X")
            .DependentsOnValuesArray.Add("L")
            lTaxDesc.UIPrompts.Add(lAllowP)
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

        ' This prompt has no dependency on Status.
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
		' mDemoStatus starts at N, which is also the Status prompt's default.
		mIsDemo = IsDemo
		mDemoStatus = "N"

        ' The shared fields hide the base's fields of the same name inside this class, so MyBase
        ' is needed to assign the base copies.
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

		mW4Link = "http://tax.illinois.gov/taxforms/withholding/il-w-4.pdf"
		mW4Name = "IL-W-4"
		mTaxGuideLink = "http://tax.illinois.gov/TaxForms/Withholding/2018-IL-700-T.pdf"
		mTaxGuideName = "Booklet IL-700-T"

		' These run last, after every base field above has been assigned.
		Call InitEmpTaxes()
		Call InitEmperTaxes()


	End Sub

End Class
