' Builds North Carolina's flat-rate withholding setup once for the type and passes it to each
' instance's base class. The shared constructor calls Init, which sets the identity fields and the
' 4.25% rate and then runs InitWH. InitWH creates one flat-locked table, a status picklist
' pointing at that table, and prompts for exemptions, flat percent and added withholding.
' InitOtherTaxes is empty here. The instance constructor assigns the shared fields to the base,
' sets the form and guide fields, then calls InitEmpTaxes and InitEmperTaxes.
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2

Partial Public NotInheritable Class alteviaNC2501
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

    ''' <summary>
    ''' mStdAllow feeds only the Exemptions prompt's AssocValue, so changing the allowance means
    ''' editing this Const.
    ''' </summary>
    Private Const mStdAllow As Double = 2500

    ''' <summary>
    ''' Runs Init once, before the type is first used, so the single table and the prompts are built
    ''' one time.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub

    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.NC
        mTaxObjName = "North Carolina"
        mEffectiveDate = DateChange.ChangeDate("1-1-2025")
        mImplementationDate = DateChange.ChangeDate("1-1-2025")
        ' North Carolina's 2025 flat rate of 4.25%. InitWH reads it for the one bracket and the
        ' Flat % prompt, so it is set first.
        mDeftSupRate = 0.0425
        ' The bonus rate copies the flat rate, so one change to mDeftSupRate moves both.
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
        ' FlatLocked with a single row is used instead of step brackets, because every taxed
        ' dollar bears the same rate.
        TaxDef.TaxRateType = pbTaxRateType.FlatLocked
        TaxDef.Name = "W/H"
        TaxDef.ReqWholeDollarRound = True
        TaxDef.DeftRate = mDeftSupRate

        TaxDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
        TaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.Section125) = True
        TaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.Section401k_Traditional) = True

        TaxTable = TaxDef.TaxTables.Add("N")
        ' The single row starts at 0 with no base amount and reads its rate from mDeftSupRate, so
        ' a rate change needs only the Init line.
        TaxRate = TaxTable.Add(0, 0, mDeftSupRate)

        Dim TaxDesc As New alteviaTaxDescription
        TaxDesc.ExcludeCode = pbExclude.Withholding
        TaxDesc.ShortName = "W/H"
        mEmpTaxDecs.Add(TaxDesc)
        TaxDesc.LongName = "Withholding Tax"
        TaxDesc.TaxDefinitions = New alteviaTaxDefinitions
        TaxDesc.TaxType = pbTaxType.Withholding
        TaxDesc.TaxDefinitions.Add(TaxDef)

        PickList = New alteviaPickList
        ' Single and Married share 12750, Head-of-Household gets 19125 (1.5 × 12750), and NR-Alien
        ' gets 0. All four point at table N.
        PickList.Add("S", "Single", 12750, "N")
        PickList.Add("M", "Married", 12750, "N")
        PickList.Add("H", "Head-of-Household", 19125, "N")
        PickList.Add("N", "NR-Alien", 0, "N")
        ' L and X carry no amount and no table.
        PickList.Add("L", "L-Flat %")
        PickList.Add("X", "Exempt")

        Prompt2 = New alteviaPrompt
        Prompt2.PickList = PickList
        Prompt2.Desc = "Status"
        Prompt2.Type = pbPromptType.pbMarital
        Prompt2.ValueType = pbPromptValueType.Text
        Prompt2.DeftValue = "M"
        TaxDesc.UIPrompts.Add(Prompt2)

        Prompt = New alteviaPrompt
        Prompt.Desc = "Exemptions"
        Prompt.Type = pbPromptType.pbAllowance
        Prompt.SubType = pbPromptSubType.AllowPct
        Prompt.ValueType = pbPromptValueType.Integer
        Prompt.DeftValue = 0
        ' AssocValue carries mStdAllow (2500) for the AllowPct-subtype exemption count. The prompt
        ' is linked to Status with X and L under DifferentTypeSelected.
        Prompt.AssocValue = mStdAllow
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
        ' The Flat % prompt is linked to Status through "L" under SameTypeSelected, and its
        ' default equals the 0.0425 flat rate.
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

        ' The form and guide fields are set after the shared values and before InitEmpTaxes and
        ' InitEmperTaxes run.
        mW4Link = "http://www.dor.state.nc.us/downloads/nc4.pdf"
        mW4Name = "NC-4"
        mTaxGuideLink = "https://www.ncdor.gov/tax-forms/2024-nc-30/open"
        mTaxGuideName = "NC-30"

        InitEmpTaxes()
        InitEmperTaxes()

    End Sub

End Class
