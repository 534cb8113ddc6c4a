' Builds Mississippi's withholding setup once for the type and passes it to each instance's base
' class. The shared constructor calls Init, which sets the identity fields and rates and then runs
' InitWH. InitWH builds a single step-rate table, a filing-status picklist and the dependent
' prompts. InitOtherTaxes is empty here. The instance constructor assigns the shared fields to the
' base, sets the form and guide fields, then calls InitEmpTaxes and InitEmperTaxes.
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2

Partial Public NotInheritable Class alteviaMS2501
    Inherits alteviaTaxObject

    ''' <summary>
    ''' These Shared fields are filled once by Init and then assigned to the base fields of every
    ''' instance.
    ''' </summary>
    Shared mTaxObjId As pbTaxObjId
    Shared mTaxObjName As String
    Shared mEffectiveDate As Date
    Shared mImplementationDate As Date

    Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Shared mDeftSupRate As Double
    Shared mBonusRate As Double
    Shared mBonusRateTip As String = ""
    Shared mFedTaxAmtsNeeded As Boolean

    ''' <summary>
    ''' Runs Init once, before the type is first used, so all instances receive the same description
    ''' collections.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub

    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.MS
        mTaxObjName = "Mississippi"
        mEffectiveDate = DateChange.ChangeDate("1-1-2025")
        mImplementationDate = DateChange.ChangeDate("1-1-2025")
        ' The top bracket rate of table N.
        mDeftSupRate = 0.044
        ' The bonus rate equals the default rate. Both must be set before InitWH, which reads
        ' mDeftSupRate for DeftRate and the Flat % default.
        mBonusRate = mDeftSupRate
        InitWH()
        InitOtherTaxes()
    End Sub

    Private Shared Sub InitWH()

        Dim Prompt, Prompt2 As alteviaPrompt
        Dim PickList As alteviaPickList
        Dim TaxRate As alteviaTaxBracket
        Dim TaxTable As alteviaTaxTable

        Dim TaxDef As alteviaTaxDefinition
        TaxDef = New alteviaTaxDefinition
        TaxDef.TaxRateType = pbTaxRateType.pbStepRateTax
        TaxDef.Name = "W/H"
        TaxDef.ReqWholeDollarRound = True
        TaxDef.DeftRate = mDeftSupRate

        ' Section 125 and traditional 401(k) plans are recognized for this definition.
        TaxDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
        TaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.Section125) = True
        TaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.Section401k_Traditional) = True

        TaxTable = TaxDef.TaxTables.Add("N")
        ' One taxed band starts at 10000 with a base of 0 and a rate of 0.044. The zero row below
        ' it leaves the first 10000 untaxed.
        TaxRate = TaxTable.Add(10000, 0, 0.044)
        TaxRate = TaxTable.Add(0, 0, 0)

        Dim TaxDesc As New alteviaTaxDescription
        TaxDesc.ExcludeCode = pbExclude.Withholding
        TaxDesc.ShortName = "W/H"
        ' The description is added to mEmpTaxDecs before its remaining properties are set.
        mEmpTaxDecs.Add(TaxDesc)
        TaxDesc.LongName = "Withholding Tax"
        TaxDesc.TaxDefinitions = New alteviaTaxDefinitions
        TaxDesc.TaxType = pbTaxType.Withholding
        TaxDesc.TaxDefinitions.Add(TaxDef)

        PickList = New alteviaPickList
        ' Every status points at table N. Married with one working, at 4600, is twice the single
        ' and married-two-working figure of 2300, and head of household is 3400.
        PickList.Add("S", "Single Exemption", 2300, "N")
        PickList.Add("M1", "Married, 1 Working", 4600, "N")
        PickList.Add("M2", "Married, 2 Working", 2300, "N")
        PickList.Add("H", "Head-of-Household", 3400, "N")
        ' L and X carry no amount and no table.
        PickList.Add("L", "L-Flat %")
        PickList.Add("X", "Exempt")
        Prompt2 = New alteviaPrompt
        Prompt2.PickList = PickList
        Prompt2.Desc = "Status"
        Prompt2.Type = pbPromptType.pbMarital
        Prompt2.ValueType = pbPromptValueType.Text
        ' The default status is M2, which has the same 2300 amount as S.
        Prompt2.DeftValue = "M2"
        TaxDesc.UIPrompts.Add(Prompt2)

        Prompt = New alteviaPrompt
        Prompt.Desc = "Exempt Amount"
        Prompt.Type = pbPromptType.pbAllowance
        Prompt.SubType = pbPromptSubType.pbPreTaxAmount
        Prompt.ValueType = pbPromptValueType.pbDouble
        Prompt.AssocValue = 0
        ' Exempt Amount is linked to Status with the values X and L under DifferentTypeSelected.
        ' Its SubType marks it as a pre-tax amount, and its AssocValue is 0.
        Prompt.PromptWhen = pbPromptWhen.DifferentTypeSelected
        Prompt.DependentsOnPrompt = Prompt2
        Prompt.DependentsOnValuesArray = New ArrayList(2)
        Prompt.DependentsOnValuesArray.Add("X")
        Prompt.DependentsOnValuesArray.Add("L")
        TaxDesc.UIPrompts.Add(Prompt)

        Prompt = New alteviaPrompt
        Prompt.Desc = "Flat %"
        Prompt.Type = pbPromptType.SelectionAmount
        Prompt.ValueType = pbPromptValueType.MultiType
        Prompt.DeftValue = mDeftSupRate
        ' The Flat % prompt is linked to Status with the single value L under SameTypeSelected,
        ' and its default is mDeftSupRate (0.044).
        Prompt.PromptWhen = pbPromptWhen.SameTypeSelected
        Prompt.DependentsOnPrompt = Prompt2
        Prompt.DependentsOnValuesArray = New ArrayList(1)
        Prompt.DependentsOnValuesArray.Add("L")
        TaxDesc.UIPrompts.Add(Prompt)

        Prompt = New alteviaPrompt
        Prompt.Desc = "Added W/H"
        Prompt.Type = pbPromptType.AddAmount
        Prompt.ValueType = pbPromptValueType.pbDouble
        Prompt.DeftValue = 0
        TaxDesc.UIPrompts.Add(Prompt)
    End Sub

    Private Shared Sub InitOtherTaxes()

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
        MyBase.mFedTaxAmtsNeeded = mFedTaxAmtsNeeded

        ' The form and guide fields are set after the shared values and before InitEmpTaxes and
        ' InitEmperTaxes run.
        mW4Link = "https://www.dor.ms.gov/Documents/89-350-19.pdf"
        mW4Name = "Form 89-350"
        mTaxGuideLink = "https://www.dor.ms.gov/sites/default/files/Forms/Business/Withholding/2024/Computer%20Payroll%20Flowchart%20-%20updated%209-26-24.pdf"
        mTaxGuideName = "Witholding Information"

        InitEmpTaxes()
        InitEmperTaxes()

    End Sub

End Class
