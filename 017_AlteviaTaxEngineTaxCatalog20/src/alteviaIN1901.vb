' Builds one state's withholding catalog plus a set of county income taxes, and lowers county
' taxable wages by the state allowance prompts. Init sets the rates and then calls InitWH and
' InitOtherTaxes in that order, so the W/H description comes before the county description in the
' shared employee collection. Each county is a flat-percent definition with one zero-based
' bracket, and an <Other> entry with its own rate prompt covers areas not listed. For county taxes
' only, the two overrides annualize the base taxable amount and subtract the Per Allows and
' Children counts times their allowances before de-annualizing. The Desc variant also records each
' step in the tax's CalcDesc.
Option Compare Text
Option Explicit On
Option Strict On

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

Partial Public NotInheritable Class alteviaIN1901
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
	''' GetTaxableEarnings and GetTaxableEarningsDesc multiply these annual amounts by the counts
	''' entered in the W/H Per Allows and Children prompts.
	''' </summary>
	Private Const mPerAllow As Double = 1000		' Personal allowance ($).
	Private Const mDepAllow As Double = 1500		' Dependent allowance ($).
	''' <summary>
	''' This field is never assigned in this class, so it keeps its default of False when the demo
	''' constructor copies it to the base.
	''' </summary>
	Private Shared mFedTaxAmtsNeeded As Boolean

	''' <summary>
	''' Runs before first use, so the collections and rates are already set when an instance copies
	''' them.
	''' </summary>
	Shared Sub New()
		Call Init()

	End Sub

	''' <summary>
	''' The rates must be set before InitWH, which reads mDeftSupRate into the definition, the
	''' bracket and the Flat % default.
	''' </summary>
	Private Shared Sub Init()
		mTaxObjId = pbTaxObjId.pbIN
		mTaxObjName = "Indiana"
		mEffectiveDate = DateChange.ChangeDate("1-1-2019")
		mImplementationDate = DateChange.ChangeDate("1-1-2019")
		' The 2019 Indiana rate; InitWH makes it the "N" bracket rate and the Flat % default.
		mDeftSupRate = 0.0323
		mBonusRate = 0.0323
		InitWH()
		InitOtherTaxes()
	End Sub

    Private Shared Sub InitWH()
        Dim lPrompt As alteviaPrompt
        Dim lTaxTable As alteviaTaxTable
        Dim lTypeP As alteviaPrompt
        Dim lPickList As alteviaPickList

        Dim lSupTaxDef As New alteviaTaxDefinition With { _
         .TaxRateType = pbTaxRateType.FixedPercent, _
         .Name = "W/H", _
         .ReqWholeDollarRound = False, _
         .DeftRate = mDeftSupRate}
        ' Only the Custom2 and Custom3 plan types are switched on here, on top of the recognizer's
        ' own setting.
        lSupTaxDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
        lSupTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.Custom2) = True
        lSupTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.Custom3) = True
        ' Table N has one bracket with a zero threshold and base, at the state rate.
        lTaxTable = lSupTaxDef.TaxTables.Add("N")
        lTaxTable.Add(0, 0, mDeftSupRate)

        Dim lTaxDesc As New alteviaTaxDescription With {.ExcludeCode = pbExclude.WH, .ShortName = "W/H"}
        mEmpTaxDecs.Add(lTaxDesc)
        lTaxDesc.LongName = "Withholding Tax"
        lTaxDesc.TaxDefinitions = New alteviaTaxDefinitions
        lTaxDesc.TaxType = pbTaxType.StateWithholding
        lTaxDesc.TaxDefinitions.Add(lSupTaxDef)

        lPickList = New alteviaPickList
        lPickList.Add("N", "Normal")
        lPickList.Add("L", "L-Flat %")
        lPickList.Add("X", "Exempt")

        ' Prompt order matters. Status is index 0, Per Allows is 1 and Children is 2. Both
        ' overrides read PromptValues and UIPrompts by these indexes, so inserting a prompt ahead
        ' of them changes which values the county calculation uses.
        lTypeP = New alteviaPrompt
        With lTypeP
            .PickList = lPickList
            .Desc = "Status"
            .Type = pbPromptType.PickList
            .ValueType = pbPromptValueType.Alphanumeric
            .DeftValue = "N"
            lTaxDesc.UIPrompts.Add(lTypeP)
        End With

        lPrompt = New alteviaPrompt
        With lPrompt
            .Desc = "Per Allows"
            .Type = pbPromptType.Assoc
            .SubType = pbPromptSubType.Deduction
            .ValueType = pbPromptValueType.MonetaryAmount
            .DeftValue = 0
            .AssocValue = mPerAllow
            .PromptWhen = pbPromptWhen.ValueSelected
            .DependentsOnPrompt = lTypeP
            .DependentsOnValuesArray = New ArrayList(2)
            .DependentsOnValuesArray.Add("X")
            .DependentsOnValuesArray.Add("L")
            lTaxDesc.UIPrompts.Add(lPrompt)
        End With

        lPrompt = New alteviaPrompt
        With lPrompt
            .Desc = "Children"
            .Type = pbPromptType.Assoc
            .SubType = pbPromptSubType.Deduction
            .ValueType = pbPromptValueType.MonetaryAmount
            .DeftValue = 0
            .AssocValue = mDepAllow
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

        ' This prompt has no Status dependency.
        lPrompt = New alteviaPrompt
        With lPrompt
            .Desc = "Added W/H"
            .Type = pbPromptType.pbAddedWh
            .ValueType = pbPromptValueType.Numeric
            .DeftValue = 0
            lTaxDesc.UIPrompts.Add(lPrompt)
        End With

    End Sub


    ' Local Income Taxes
    Private Shared Sub InitOtherTaxes()
        ' Builds the county description. Because Init calls this after InitWH, the county
        ' description sits after W/H in mEmpTaxDecs.
        Dim lPrompt As alteviaPrompt
        Dim lTypeP As alteviaPrompt
        Dim lPreTax As alteviaPreTaxRecognizer
        Dim lTaxTable As alteviaTaxTable
        Dim lTaxDef As alteviaTaxDefinition
        Dim lTaxBracket As alteviaTaxBracket

        ' County Income Tax
        Dim lTaxDesc As New alteviaTaxDescription With {.ExcludeCode = pbExclude.CountyWH, .ShortName = "Cnty Tx"}
        lTaxDesc.LongName = "County Income Tax"
        lTaxDesc.TaxDefinitions = New alteviaTaxDefinitions
        lTaxDesc.TaxType = pbTaxType.CountyIncome
        ' The area prompt's default, <Other>, is the same text as the placeholder definition's
        ' Name and as the value the rate prompt depends on.
        lTypeP = New alteviaPrompt
        ' The area prompt is kept in lPrompt because lTypeP is reused for the rate prompt, and
        ' that prompt's dependency must point back at the area prompt.
        lPrompt = lTypeP
        With lTypeP
            .Desc = lTaxDesc.ShortName
            .Type = pbPromptType.AreaString
            .ValueType = pbPromptValueType.Alphanumeric
            .DeftValue = "<Other>"
            lTaxDesc.UIPrompts.Add(lTypeP)
        End With
        mEmpTaxDecs.Add(lTaxDesc)

        ' Under the Exists rule, this rate prompt is tied to the area value <Other>, and its
        ' default is 0.
        lTypeP = New alteviaPrompt
        With lTypeP
            .Desc = "Cnty Tax %"
            .Type = pbPromptType.CountyTaxRate
            .ValueType = pbPromptValueType.Rate
            .DeftValue = 0.0
            .PromptWhen = pbPromptWhen.Exists
            .DependentsOnPrompt = lPrompt
            .DependentsOnValuesArray = New ArrayList(1)
            .DependentsOnValuesArray.Add("<Other>")
            lTaxDesc.UIPrompts.Add(lTypeP)
        End With

        ' Each county definition below is given this same lPreTax, and no plan types are switched
        ' on for it.
        lPreTax = New alteviaPreTaxRecognizer(True)

        ' Place Holder
        lTaxDef = New alteviaTaxDefinition
        ' Each county table uses the empty key and a single bracket at 0, so every county, this
        ' placeholder included, has one flat rate. The placeholder's rate is 0.
        lTaxTable = lTaxDef.TaxTables.Add("")
        lTaxDef.Name = "<Other>"
        lTaxDef.PreTaxRec = lPreTax
        lTaxDef.TaxRateType = pbTaxRateType.FixedPercent
        lTaxBracket = lTaxTable.Add(0, 0, 0)
        lTaxDesc.TaxDefinitions.Add(lTaxDef)

        ' Fort Wayne (FIP) 
        lTaxDef = New alteviaTaxDefinition
        lTaxTable = lTaxDef.TaxTables.Add("")
        lTaxDef.PreTaxRec = lPreTax
        lTaxDef.TaxRateType = pbTaxRateType.FixedPercent
        lTaxDef.Name = "Fort Wayne"
        lTaxBracket = lTaxTable.Add(0, 0, 0.01)
        lTaxDesc.TaxDefinitions.Add(lTaxDef)

        ' Lake (FIP) 
        lTaxDef = New alteviaTaxDefinition
        lTaxTable = lTaxDef.TaxTables.Add("")
        lTaxDef.PreTaxRec = lPreTax
        lTaxDef.TaxRateType = pbTaxRateType.FixedPercent
        lTaxDef.Name = "Lake"
        lTaxBracket = lTaxTable.Add(0, 0, 0.015)
        lTaxDesc.TaxDefinitions.Add(lTaxDef)

        ' Lake (NR)
        lTaxDef = New alteviaTaxDefinition
        lTaxTable = lTaxDef.TaxTables.Add("")
        lTaxDef.PreTaxRec = lPreTax
        lTaxDef.TaxRateType = pbTaxRateType.FixedPercent
        lTaxDef.Name = "Lake (NR)"
        lTaxBracket = lTaxTable.Add(0, 0, 0.005)
        lTaxDesc.TaxDefinitions.Add(lTaxDef)

        ' Marion (FIP) 
        lTaxDef = New alteviaTaxDefinition
        lTaxTable = lTaxDef.TaxTables.Add("")
        lTaxDef.PreTaxRec = lPreTax
        lTaxDef.TaxRateType = pbTaxRateType.FixedPercent
        lTaxDef.Name = "Marion"
        lTaxBracket = lTaxTable.Add(0, 0, 0.0177)
        lTaxDesc.TaxDefinitions.Add(lTaxDef)

        ' Marion (NR)
        lTaxDef = New alteviaTaxDefinition
        lTaxTable = lTaxDef.TaxTables.Add("")
        lTaxDef.PreTaxRec = lPreTax
        lTaxDef.TaxRateType = pbTaxRateType.FixedPercent
        lTaxDef.Name = "Marion (NR)"
        lTaxBracket = lTaxTable.Add(0, 0, 0.004425)
        lTaxDesc.TaxDefinitions.Add(lTaxDef)

        ' Vanderburgh (FIP) 
        lTaxDef = New alteviaTaxDefinition
        lTaxTable = lTaxDef.TaxTables.Add("")
        lTaxDef.PreTaxRec = lPreTax
        lTaxDef.TaxRateType = pbTaxRateType.FixedPercent
        lTaxDef.Name = "Vanderburgh"
        lTaxBracket = lTaxTable.Add(0, 0, 0.01)
        lTaxDesc.TaxDefinitions.Add(lTaxDef)

        ' Wayne (FIP) 
        lTaxDef = New alteviaTaxDefinition
        lTaxTable = lTaxDef.TaxTables.Add("")
        lTaxDef.PreTaxRec = lPreTax
        lTaxDef.TaxRateType = pbTaxRateType.FixedPercent
        lTaxDef.Name = "Wayne"
        lTaxBracket = lTaxTable.Add(0, 0, 0.015)
        lTaxDesc.TaxDefinitions.Add(lTaxDef)

        ' Wayne(NR)
        lTaxDef = New alteviaTaxDefinition
        lTaxTable = lTaxDef.TaxTables.Add("")
        lTaxDef.PreTaxRec = lPreTax
        lTaxDef.TaxRateType = pbTaxRateType.FixedPercent
        lTaxDef.Name = "Wayne (NR)"
        lTaxBracket = lTaxTable.Add(0, 0, 0.005)
        lTaxDesc.TaxDefinitions.Add(lTaxDef)

    End Sub


    ' Demo Constructor
    Friend Sub New(ByVal IsDemo As Boolean)
        ' mDemoStatus starts at N, which is the Status prompt's default.
        mIsDemo = IsDemo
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
        MyBase.mFedTaxAmtsNeeded = mFedTaxAmtsNeeded

        mW4Link = "https://forms.in.gov/Download.aspx?id=2702"
        mW4Name = "WH-4"
        mTaxGuideLink = "http://www.in.gov/dor/reference/files/dn01.pdf"
        mTaxGuideName = "DN #1"

        ' Runs last, after the base fields above have been assigned.
        Call InitEmpTaxes()
        Call InitEmperTaxes()

    End Sub


    ''' <summary>
    ''' Any tax other than county income gets the base amount unchanged. For county income, the base
    ''' per-period amount is annualized, the allowance counts from the first employee tax's prompts
    ''' are subtracted, and the result is converted back to a period amount. For example, an
    ''' annualized 52,000 with 1 Per Allows and 2 Children becomes 52,000 − 1,000 − 3,000 = 48,000
    ''' before de-annualizing.
    ''' </summary>
    Protected Overrides Function GetTaxableEarnings(ByVal TheTax As alteviaTax, _
     ByVal SD As alteviaTaxDefinition, ByRef Neg As Boolean) As Double
        Dim lAmt As Double
        Dim lDoubleValue As Double

        If TheTax.TaxDescription.ExcludeCode <> pbExclude.CountyWH Then
            Return MyBase.GetTaxableEarnings(TheTax, SD, Neg)
        End If

        lAmt = MyBase.GetTaxableEarnings(TheTax, SD, Neg)
        ' The allowances are annual figures, so the subtraction happens on the annualized amount.
        lAmt = Annualize(lAmt)

        'Tax param "Per Allows". 
        lDoubleValue = CDbl(mEmpTaxes.Item(0).PromptValues(1))
        ' Prompt index 1 of the first employee tax is read as a count and multiplied by the
        ' per-person amount.
        lAmt -= lDoubleValue * mPerAllow

        'Tax param "Children". 
        lDoubleValue = CDbl(mEmpTaxes.Item(0).PromptValues(2))
        lAmt -= lDoubleValue * mDepAllow

        ' Nothing here floors the amount at zero, so counts large enough can leave a negative
        ' result. Neg keeps whatever value the base call gave it.
        lAmt = DeAnnualize(lAmt)
        Return lAmt

    End Function


    ''' <summary>
    ''' Same arithmetic as GetTaxableEarnings, in the same order, with a CalcDesc line added for
    ''' each step that changes the amount. Any change to one method must be made in the other, or
    ''' the explanation and the amount will disagree.
    ''' </summary>
    Protected Overrides Function GetTaxableEarningsDesc(ByVal TheTax As alteviaTax, _
     ByVal SD As alteviaTaxDefinition, ByRef Neg As Boolean) As Double
        Dim lAmt As Double
        Dim lTempAmt As Double
        Dim lStr As String
        Dim lDoubleValue As Double
        Dim lName As String

        If TheTax.TaxDescription.ExcludeCode <> pbExclude.CountyWH Then
            Return MyBase.GetTaxableEarningsDesc(TheTax, SD, Neg)
        End If

        lAmt = MyBase.GetTaxableEarningsDesc(TheTax, SD, Neg)

        ' lTempAmt keeps each pre-step amount so that every message shows the value before and
        ' after the step.
        lTempAmt = lAmt
        lAmt = Annualize(lAmt)
        If mPayPeriodMgr.AnnualizationFactor <> 1 Then
            lStr = String.Format("{0:C} annualized is {1:C}", lTempAmt, lAmt)
            TheTax.CalcDesc.Add(lStr)
        End If

        'Tax param "Per Allows". 
        lDoubleValue = CDbl(mEmpTaxes.Item(0).PromptValues(1))
        ' The label is taken from the same prompt index as the count, so the text names the prompt
        ' whose value was used. A resulting line reads like "52,000 reduced by 1(Per Allows=1,000)
        ' is 51,000", with currency formatted for the current culture.
        lName = mEmpTaxes.Item(0).TaxDescription.UIPrompts.Item(1).Desc
        lTempAmt = lAmt
        lAmt -= lDoubleValue * mPerAllow
        ' A count of zero subtracts nothing and adds no line.
        If lDoubleValue > 0 Then
            lStr = String.Format("{0:C} reduced by {1:N0}({2}={3:N0}) is {4:C}", lTempAmt,
            lDoubleValue, lName, mPerAllow, lAmt)
            TheTax.CalcDesc.Add(lStr)
        End If

        'Tax param "Children".
        lDoubleValue = CDbl(mEmpTaxes.Item(0).PromptValues(2))
        lName = mEmpTaxes.Item(0).TaxDescription.UIPrompts.Item(2).Desc
        lTempAmt = lAmt
        lAmt -= lDoubleValue * mDepAllow
        If lDoubleValue > 0 Then
            lStr = String.Format("{0:C} reduced by {1:N0}({2}={3:N0}) is {4:C}", lTempAmt, _
            lDoubleValue, lName, mDepAllow, lAmt)
            TheTax.CalcDesc.Add(lStr)
        End If

        lTempAmt = lAmt
        lAmt = DeAnnualize(lAmt)
        ' This uses the same factor check as the annualizing step, so the two messages appear
        ' together or not at all.
        If mPayPeriodMgr.AnnualizationFactor <> 1 Then
            lStr = String.Format("{0:C} de-annualized is {1:C}", lTempAmt, lAmt)
            TheTax.CalcDesc.Add(lStr)
        End If

        Return lAmt

    End Function

End Class
