' Builds the Missouri withholding catalog once per process. The shared constructor runs Init,
' which sets the identity, dates and 0.054 supplemental and bonus rates. Init then has InitWH
' build the bracket table and employee prompts, and InitOtherTaxes add the city-tax choices. Both
' helpers append to the shared mEmpTaxDecs list, and InitOtherTaxes reads back the first entry, so
' the two calls cannot be swapped. Each instance made through the Friend constructor copies these
' shared values into its base tax object and calls InitEmpTaxes and InitEmperTaxes.
Option Compare Text

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

Public NotInheritable Class alteviaMO1901
    Inherits alteviaTaxObject

    'http://dor.mo.gov/forms/FormWT-6_062018.pdf
    '(earned income withholding rate table) MOGov.pdf
    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    ''' <summary>
    ''' Field initializers run before the shared constructor body, so this list already exists when
    ''' Init appends to it. It ends up with W/H at index 0 and City Tax at index 1.
    ''' </summary>
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    ''' <summary>
    ''' Nothing in this class adds to this list, so it reaches the base class empty.
    ''' </summary>
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    Private Shared mFedTaxAmtsNeeded As Boolean
    Private Shared mTaxGuideLink As String
    Private Shared mTaxGuideName As String
    Private Shared mW4Name As String
    Private Shared mW4Link As String

    ''' <summary>
    ''' Runs once, before the first instance is created or a shared member is used, so every
    ''' instance sees the catalog built here.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub

    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.pbMO
        mTaxObjName = "Missouri"
        mEffectiveDate = DateChange.ChangeDate("1-1-2019")
        mImplementationDate = DateChange.ChangeDate("1-1-2019")
        ' The top bracket rate of the table in InitWH.
        mDeftSupRate = 0.054
        mBonusRate = 0.054
        InitWH()
        ' Must follow InitWH, because it takes its pre-tax recognizer from the first description
        ' InitWH adds.
        InitOtherTaxes()
    End Sub


    Private Shared Sub InitWH()

        Dim lWHTaxDef As New alteviaTaxDefinition
        With lWHTaxDef
            .TaxRateType = pbTaxRateType.Percentage
            .Name = "W/H"
            .ReqWholeDollarRound = True
            .DeftRate = mDeftSupRate
            ' The city-tax definitions in InitOtherTaxes are given this same recognizer, so Plan A
            ' and Plan B are recognized there too.
            .PreTaxRec = New alteviaPreTaxRecognizer(True)
            .PreTaxRec.RecognizePlan(pbPreTaxType.PlanA) = True
            .PreTaxRec.RecognizePlan(pbPreTaxType.PlanB) = True

            'Begin Norm-------------------------
            Dim lTaxTable As alteviaTaxTable
            ' The Status pick-list entries name this key "N" as their fourth argument.
            lTaxTable = .TaxTables.Add("N")

            Dim lBracket As alteviaTaxBracket

            ' Rows run from the highest threshold down to a zero row, 1053 apart. Each second
            ' argument is the rounded tax built up below its threshold: 16 ≈ 1053 × 0.015, 37 ≈ 16
            ' + 1053 × 0.02. Read that way, 5000 taxable falls in the 4212 row: 95 + 788 × 0.035 =
            ' 122.58.
            lBracket = lTaxTable.Add(8424, 274, 0.054)
            lBracket = lTaxTable.Add(7371, 221, 0.05)
            lBracket = lTaxTable.Add(6318, 174, 0.045)
            lBracket = lTaxTable.Add(5265, 132, 0.04)
            lBracket = lTaxTable.Add(4212, 95, 0.035)
            lBracket = lTaxTable.Add(3159, 63, 0.03)
            lBracket = lTaxTable.Add(2106, 37, 0.025)
            lBracket = lTaxTable.Add(1053, 16, 0.02)
            lBracket = lTaxTable.Add(0, 0, 0.015)

        End With

        Dim lTaxDesc As New alteviaTaxDescription
        With lTaxDesc
            .ExcludeCode = pbExclude.Withholding
            .ShortName = "W/H"
            ' This description must be the first entry, since InitOtherTaxes reads
            ' mEmpTaxDecs(0).TaxDefinitions(0).
            mEmpTaxDecs.Add(lTaxDesc)

            .LongName = "Withholding Tax"
            .TaxDefinitions = New alteviaTaxDefinitions
            .TaxType = pbTaxType.Withholding
            .TaxDefinitions.Add(lWHTaxDef)

            Dim lPickList As New alteviaPickList
            With lPickList
                ' The amount and table arguments are given only for S, H, M1 and M2. M1 carries
                ' twice the S amount (24400 = 2 × 12200), and M2 the same as S.
                .Add("S", "Single Exemption", 12200, "N")
                .Add("H", "Head-of-Household", 18350, "N")
                .Add("M1", "Married, Jnt. Retn/1 wking", 24400, "N")
                .Add("M2", "Married, Sep. Retn/2 wking", 12200, "N")
                .Add("X", "Exempt")
                .Add("L", "% of Gross")
            End With
            Dim lStatusPrompt As New alteviaPrompt
            With lStatusPrompt
                .PickList = lPickList
                .Desc = "Status"
                .Type = pbPromptType.UserEntry
                .ValueType = pbPromptValueType.String
                .DeftValue = "M1"
            End With
            .UIPrompts.Add(lStatusPrompt)

            Dim lPrompt As alteviaPrompt
            lPrompt = New alteviaPrompt
            lPrompt = New alteviaPrompt
            With lPrompt
                .Desc = "Flat %"
                .Type = pbPromptType.Dependent
                .ValueType = pbPromptValueType.Percentage
                .DeftValue = mDeftSupRate
                .PromptWhen = pbPromptWhen.AtEmployeeMaint
                ' Tied to Status through the single value "L", the "% of Gross" code.
                .DependentsOnPrompt = lStatusPrompt
                .DependentsOnValuesArray = New ArrayList(1)
                .DependentsOnValuesArray.Add("L")
            End With
            .UIPrompts.Add(lPrompt)

            lPrompt = New alteviaPrompt
            With lPrompt
                .Desc = "Added W/H"
                .Type = pbPromptType.AmountOrPercent
                .ValueType = pbPromptValueType.Amount
                .DeftValue = 0
            End With
            .UIPrompts.Add(lPrompt)
        End With
    End Sub


    Private Shared Sub InitOtherTaxes()
        Dim lTaxDesc As New alteviaTaxDescription
        With lTaxDesc
            .ExcludeCode = pbExclude.OtherTax
            .ShortName = "City Tax"
            .LongName = "City Income Tax"
            .TaxDefinitions = New alteviaTaxDefinitions
            .TaxType = pbTaxType.OtherTax

            Dim lPrompt As New alteviaPrompt
            With lPrompt
                ' The default "None" matches the name of the first definition added below.
                .Desc = lTaxDesc.ShortName
                .Type = pbPromptType.Pick_One_From_PickList
                .ValueType = pbPromptValueType.String
                .DeftValue = "None"
            End With
            .UIPrompts.Add(lPrompt)
            mEmpTaxDecs.Add(lTaxDesc)

            ' Reuses the W/H recognizer. This needs InitWH to have run, or index 0 would not
            ' exist.
            Dim lPreTaxRec As alteviaPreTaxRecognizer = _
                mEmpTaxDecs(0).TaxDefinitions(0).PreTaxRec

            Dim lTaxTable As alteviaTaxTable
            Dim lTaxDef As alteviaTaxDefinition

            lTaxDef = New alteviaTaxDefinition
            lTaxTable = lTaxDef.TaxTables.Add("")
            With lTaxDef
                .Name = "None"
                .PreTaxRec = lPreTaxRec
                .TaxRateType = pbTaxRateType.Amount
                Dim lBracket As alteviaTaxBracket
                lBracket = lTaxTable.Add(0, 0, 0)
            End With
            lTaxDesc.TaxDefinitions.Add(lTaxDef)

            lTaxDef = New alteviaTaxDefinition
            With lTaxDef
                .Name = "Kansas City"
                .PreTaxRec = lPreTaxRec
                .TaxRateType = pbTaxRateType.Amount
                lTaxTable = lTaxDef.TaxTables.Add("")
                Dim lBracket As alteviaTaxBracket
                ' A single row from zero at 0.01, with rate type Amount. St. Louis below gets an
                ' identical row.
                lBracket = lTaxTable.Add(0, 0, 0.01)
            End With
            lTaxDesc.TaxDefinitions.Add(lTaxDef)

            lTaxDef = New alteviaTaxDefinition
            With lTaxDef
                .Name = "St. Louis"
                .PreTaxRec = lPreTaxRec
                .TaxRateType = pbTaxRateType.Amount
                lTaxTable = lTaxDef.TaxTables.Add("")
                Dim lBracket As alteviaTaxBracket
                lBracket = lTaxTable.Add(0, 0, 0.01)
            End With
            lTaxDesc.TaxDefinitions.Add(lTaxDef)
        End With
    End Sub

    ''' <summary>
    ''' InitEmpTaxes and InitEmperTaxes run after the tax lists and rates are copied, but before the
    ''' W-4 and guide fields are.
    ''' </summary>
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
        InitEmpTaxes()
        InitEmperTaxes()
        MyBase.mW4Name = mW4Name
        MyBase.mW4Link = mW4Link
        MyBase.mTaxGuideName = mTaxGuideName
        MyBase.mTaxGuideLink = mTaxGuideLink
    End Sub


End Class
