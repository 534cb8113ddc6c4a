''' <summary>
''' Builds the Pennsylvania tax catalog object: the shared constructor fills the shared descriptions
''' once, and each instance copies them into the base class. Init sets the identity, the dates and
''' the 0.0307 default and bonus rate. InitWH then adds a flat-rate withholding description with
''' Status, Flat % and Added W/H prompts. InitOtherTaxes adds unemployment, local earned income with
''' a rate per locality, and local services tax. The employee list gets all four descriptions, and
''' the employer list gets only unemployment. The Friend constructor gives these shared lists and
''' rates to the base fields before calling InitEmpTaxes and InitEmperTaxes, and the shared
''' constructor has always run by then.
''' </summary>
Public NotInheritable Class alteviaPA0802
    Inherits TaxObjects.alteviaTaxObject

    Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    ''' <summary>
    ''' Employee-side descriptions, filled in call order: withholding first, then unemployment,
    ''' local earned income and local services tax.
    ''' </summary>
    Private Shared mEmpTaxDecs As New TaxObjects.alteviaTaxDescriptions
    ''' <summary>
    ''' Employer-side descriptions; the only thing passed to it is the unemployment description,
    ''' which is also passed to mEmpTaxDecs.
    ''' </summary>
    Private Shared mEmperTaxDecs As New TaxObjects.alteviaTaxDescriptions
    ''' <summary>
    ''' Feeds the withholding definition's DeftRate, its single bracket rate and the Flat % prompt
    ''' default, so changing it moves all three.
    ''' </summary>
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    Private Shared mFedTaxAmtsNeeded As Boolean
    ''' <summary>
    ''' Rate for the single unemployment bracket; it is a Const, so it is fixed at compile time
    ''' rather than set in Init like the other rates.
    ''' </summary>
    Private Const mUIRate As Double = 0.0006

    ''' <summary>
    ''' Runs Init once, before the first instance is built, so every instance copies the same shared
    ''' lists, already filled.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub

    Private Overloads Shared Sub Init()
        mTaxObjId = pbInterfaces2.pbTaxObjId.PA
        mTaxObjName = "Pennsylvania"
        mEffectiveDate = ChangeDate("7-1-2008")
        mImplementationDate = ChangeDate("7-1-2008")
        mDeftSupRate = 0.0307
        mBonusRate = 0.0307
        ' InitWH must run before InitOtherTaxes so that the withholding description is the first
        ' entry in mEmpTaxDecs.
        InitWH()
        InitOtherTaxes()
    End Sub

    Private Overloads Shared Sub InitWH()
        Dim tmpPrompt, tmpRatesPrompt As TaxObjects.alteviaPrompt
        Dim tmpPickList As TaxObjects.alteviaPickList
        Dim tmpTaxTable As TaxObjects.alteviaTaxTable

        Dim FITTaxDefinition As New TaxObjects.alteviaTaxDefinition
        ' One flat rate: the table below has a single bracket starting at 0 with no base amount.
        FITTaxDefinition.TaxRateType = pbInterfaces2.pbTaxRateType.SpecifiedRate
        FITTaxDefinition.Name = "W/H"
        FITTaxDefinition.ReqWholeDollarRound = False
        FITTaxDefinition.DeftRate = mDeftSupRate

        FITTaxDefinition.PreTaxRec = New TaxObjects.alteviaPreTaxRecognizer(True)
        ' Built with True, then the ALL plan type is switched off; most local earned income
        ' definitions share a recognizer built the same way.
        FITTaxDefinition.PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.ALL) = False

        ''single status bracket
        tmpTaxTable = FITTaxDefinition.TaxTables.Add("N")
        'temp How do you know the order they need go in ?? by StartAmt in descending order 
        tmpTaxTable.Add(0, 0, mDeftSupRate)

        Dim tmpTaxDesc As New TaxObjects.alteviaTaxDescription
        tmpTaxDesc.ExcludeCode = pbInterfaces2.pbExclude.TaxExclude1
        tmpTaxDesc.ShortName = "W/H"
        mEmpTaxDecs.Add(tmpTaxDesc)
        tmpTaxDesc.LongName = "Withholding Tax"
        tmpTaxDesc.TaxDefinitions = New TaxObjects.alteviaTaxDefinitions

        'set tax type
        tmpTaxDesc.TaxType = pbInterfaces2.pbTaxType.Withhold
        tmpTaxDesc.TaxDefinitions.Add(FITTaxDefinition)

        tmpPickList = New TaxObjects.alteviaPickList
        ' 'N' matches the key of the only tax table above; 'L' is the value that reveals the Flat
        ' % prompt below.
        tmpPickList.Add("N", "Normal")
        tmpPickList.Add("L", "L-Flat %")
        tmpPickList.Add("X", "Exempt")

        tmpPrompt = New TaxObjects.alteviaPrompt
        tmpPrompt.PickList = tmpPickList
        tmpPrompt.Desc = "Status"
        tmpPrompt.Type = pbInterfaces2.pbPromptType.PickList
        tmpPrompt.ValueType = pbInterfaces2.pbPromptValueType.Descriptive
        tmpPrompt.DeftValue = "N"
        tmpTaxDesc.UIPrompts.Add(tmpPrompt)

        tmpRatesPrompt = New TaxObjects.alteviaPrompt
        tmpRatesPrompt.Desc = "Flat %"
        tmpRatesPrompt.Type = pbInterfaces2.pbPromptType.Rate
        tmpRatesPrompt.ValueType = pbInterfaces2.pbPromptValueType.Rate
        tmpRatesPrompt.DeftValue = mDeftSupRate
        tmpRatesPrompt.PromptWhen = pbInterfaces2.pbPromptWhen.When_value_of_prior_prompt
        ' Links to the Status prompt object; tmpPrompt is reassigned for Added W/H only after this
        ' reference is stored, so the link survives.
        tmpRatesPrompt.DependentsOnPrompt = tmpPrompt
        tmpRatesPrompt.DependentsOnValuesArray = New ArrayList(1)
        tmpRatesPrompt.DependentsOnValuesArray.Add("L")
        tmpTaxDesc.UIPrompts.Add(tmpRatesPrompt)

        ' No PromptWhen or dependency is set here, unlike the Flat % prompt.
        tmpPrompt = New TaxObjects.alteviaPrompt
        tmpPrompt.Desc = "Added W/H"
        tmpPrompt.Type = pbInterfaces2.pbPromptType.AddedWithholding
        tmpPrompt.ValueType = pbInterfaces2.pbPromptValueType.Dollar
        tmpPrompt.DeftValue = 0
        tmpTaxDesc.UIPrompts.Add(tmpPrompt)
    End Sub

    Private Overloads Shared Sub InitOtherTaxes()

        Dim tmpPrompt As TaxObjects.alteviaPrompt
        Dim tmpPrePrompt As TaxObjects.alteviaPrompt
        Dim tmpPreTaxRec As TaxObjects.alteviaPreTaxRecognizer
        Dim tmpPostPrompt As TaxObjects.alteviaPrompt
        Dim tmpTaxBracket As TaxObjects.alteviaTaxBracket
        Dim tmpTaxDefinition As TaxObjects.alteviaTaxDefinition
        Dim tmpTaxTable As TaxObjects.alteviaTaxTable

        Dim UITaxDefinition As New TaxObjects.alteviaTaxDefinition
        ' Gets a fresh TaxTables collection before the table is added; the table key is empty
        ' because there is only one table.
        UITaxDefinition.TaxTables = New TaxObjects.alteviaTaxTables
        UITaxDefinition.Name = "SUI"
        UITaxDefinition.PreTaxRec = New TaxObjects.alteviaPreTaxRecognizer(False)
        UITaxDefinition.TaxRateType = pbInterfaces2.pbTaxRateType.SpecifiedRate

        tmpTaxTable = UITaxDefinition.TaxTables.Add("")
        'temp How do you know the order they need go in ?? by StartAmt in descending order 
        tmpTaxTable.Add(0, 0, mUIRate)

        Dim tmpTaxDesc As New TaxObjects.alteviaTaxDescription
        ' Exclude codes differ per description: 1 for withholding, 3 for unemployment, 4 for local
        ' earned income, 5 for local services.
        tmpTaxDesc.ExcludeCode = pbInterfaces2.pbExclude.TaxExclude3
        tmpTaxDesc.ShortName = "SUI"
        tmpTaxDesc.LongName = "Unemployement Insurance"

        tmpTaxDesc.TaxDefinitions = New TaxObjects.alteviaTaxDefinitions
        tmpTaxDesc.TaxDefinitions.Add(UITaxDefinition)

        tmpTaxDesc.TaxType = pbInterfaces2.pbTaxType.UnempIns
        mEmpTaxDecs.Add(tmpTaxDesc)
        ' The same description object is passed to both lists, employee first, then employer.
        mEmperTaxDecs.Add(tmpTaxDesc)

        tmpTaxDesc = New TaxObjects.alteviaTaxDescription
        tmpTaxDesc.ExcludeCode = pbInterfaces2.pbExclude.TaxExclude4
        tmpTaxDesc.ShortName = "LEI Tax"
        tmpTaxDesc.LongName = "Local Earned Income Tax"

        tmpTaxDesc.TaxDefinitions = New TaxObjects.alteviaTaxDefinitions

        tmpTaxDesc.TaxType = pbInterfaces2.pbTaxType.LocalTax
        tmpPrompt = New TaxObjects.alteviaPrompt
        ' tmpPrePrompt keeps this locality prompt so that Local % can depend on it after tmpPrompt
        ' is reassigned below.
        tmpPrePrompt = tmpPrompt
        tmpPrompt.Desc = tmpTaxDesc.ShortName
        tmpPrompt.Type = pbInterfaces2.pbPromptType.State_ZipCode
        tmpPrompt.ValueType = pbInterfaces2.pbPromptValueType.Descriptive
        ' The default '<Other>' equals the Name of the first definition below and is the value
        ' that reveals the Local % prompt.
        tmpPrompt.DeftValue = "<Other>"
        tmpTaxDesc.UIPrompts.Add(tmpPrompt)

        mEmpTaxDecs.Add(tmpTaxDesc)

        tmpPrompt = New TaxObjects.alteviaPrompt
        tmpPrompt.Desc = "Local %"
        tmpPrompt.Type = pbInterfaces2.pbPromptType.LocalTaxOnPrior
        tmpPrompt.ValueType = pbInterfaces2.pbPromptValueType.Rate
        tmpPrompt.DeftValue = 0
        ' Shown only while the locality prompt holds '<Other>'; its default of 0 matches the
        ' zero-rate bracket of the '<Other>' definition.
        tmpPrompt.PromptWhen = pbInterfaces2.pbPromptWhen.When_value_of_prior_prompt
        tmpPrompt.DependentsOnPrompt = tmpPrePrompt
        tmpPrompt.DependentsOnValuesArray = New ArrayList(1)
        tmpPrompt.DependentsOnValuesArray.Add("<Other>")
        tmpTaxDesc.UIPrompts.Add(tmpPrompt)
        ' This one recognizer object is assigned to <Other>, Akron, Pittsburg, both Scranton
        ' definitions and the LST definition, so changing it affects all of them; the two
        ' Philadelphia definitions each get their own, built with False.
        tmpPreTaxRec = New TaxObjects.alteviaPreTaxRecognizer(True)
        tmpPreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.ALL) = False
        tmpTaxDefinition = New TaxObjects.alteviaTaxDefinition

        'every location has one default preTax group so this should be different for each locale
        tmpTaxDefinition = New TaxObjects.alteviaTaxDefinition
        tmpTaxTable = tmpTaxDefinition.TaxTables.Add("")
        tmpTaxDefinition.Name = "<Other>"
        tmpTaxDefinition.PreTaxRec = tmpPreTaxRec
        tmpTaxDefinition.TaxRateType = pbInterfaces2.pbTaxRateType.SpecifiedRate
        ' Zero-rate bracket, unlike the named localities below.
        tmpTaxBracket = tmpTaxTable.Add(0, 0, 0)
        tmpTaxDesc.TaxDefinitions.Add(tmpTaxDefinition)

        tmpTaxDefinition = New TaxObjects.alteviaTaxDefinition
        tmpTaxDefinition.Name = "Akron"
        tmpTaxDefinition.PreTaxRec = tmpPreTaxRec
        tmpTaxDefinition.TaxRateType = pbInterfaces2.pbTaxRateType.SpecifiedRate
        tmpTaxTable = tmpTaxDefinition.TaxTables.Add("")
        ' Each named locality is one definition with a single bracket from 0; Akron's rate is
        ' 0.02.
        tmpTaxBracket = tmpTaxTable.Add(0, 0, 0.02)
        tmpTaxDesc.TaxDefinitions.Add(tmpTaxDefinition)

        tmpTaxDefinition = New TaxObjects.alteviaTaxDefinition
        tmpTaxDefinition.Name = "Philadelphia(R)"
        tmpTaxDefinition.PreTaxRec = New TaxObjects.alteviaPreTaxRecognizer(False)
        tmpTaxDefinition.TaxRateType = pbInterfaces2.pbTaxRateType.SpecifiedRate
        '*** Philadelphia (R) resident 3.98% Residential 
        tmpTaxTable = tmpTaxDefinition.TaxTables.Add("")
        tmpTaxBracket = tmpTaxTable.Add(0, 0, 0.0398)
        tmpTaxDesc.TaxDefinitions.Add(tmpTaxDefinition)

        tmpTaxDefinition = New TaxObjects.alteviaTaxDefinition
        tmpTaxDefinition.Name = "Philadelphia(NR)"
        tmpTaxDefinition.PreTaxRec = New TaxObjects.alteviaPreTaxRecognizer(False)
        tmpTaxDefinition.TaxRateType = pbInterfaces2.pbTaxRateType.SpecifiedRate
        '*** Philadelphia (N) Non-resident 3.5392
        tmpTaxTable = tmpTaxDefinition.TaxTables.Add("")
        tmpTaxBracket = tmpTaxTable.Add(0, 0, 0.035392)
        tmpTaxDesc.TaxDefinitions.Add(tmpTaxDefinition)

        tmpTaxDefinition = New TaxObjects.alteviaTaxDefinition
        tmpTaxDefinition.Name = "Pittsburg"
        tmpTaxDefinition.PreTaxRec = tmpPreTaxRec
        tmpTaxDefinition.TaxRateType = pbInterfaces2.pbTaxRateType.SpecifiedRate
        '*** Pittsburg 3.00% Residential
        tmpTaxTable = tmpTaxDefinition.TaxTables.Add("")
        tmpTaxBracket = tmpTaxTable.Add(0, 0, 0.03)
        tmpTaxDesc.TaxDefinitions.Add(tmpTaxDefinition)

        tmpTaxDefinition = New TaxObjects.alteviaTaxDefinition
        tmpTaxDefinition.Name = "Scranton(R)"
        tmpTaxDefinition.PreTaxRec = tmpPreTaxRec
        tmpTaxDefinition.TaxRateType = pbInterfaces2.pbTaxRateType.SpecifiedRate
        '*** Scranton (R) resident 3.40% Residential
        tmpTaxTable = tmpTaxDefinition.TaxTables.Add("")
        tmpTaxBracket = tmpTaxTable.Add(0, 0, 0.034)
        tmpTaxDesc.TaxDefinitions.Add(tmpTaxDefinition)

        tmpTaxDefinition = New TaxObjects.alteviaTaxDefinition
        tmpTaxDefinition.Name = "Scranton(NR)"
        tmpTaxDefinition.PreTaxRec = tmpPreTaxRec
        tmpTaxDefinition.TaxRateType = pbInterfaces2.pbTaxRateType.SpecifiedRate
        '*** Scranton (N) resident 1.00% Non-residential 
        tmpTaxTable = tmpTaxDefinition.TaxTables.Add("")
        tmpTaxBracket = tmpTaxTable.Add(0, 0, 0.01)
        tmpTaxDesc.TaxDefinitions.Add(tmpTaxDefinition)


        '7. LST => described on pdf page 3
        tmpTaxDesc = New TaxObjects.alteviaTaxDescription
        tmpTaxDesc.ExcludeCode = pbInterfaces2.pbExclude.TaxExclude5
        tmpTaxDesc.ShortName = "LST"
        tmpTaxDesc.LongName = "Local Services Tax"
        tmpTaxDesc.TaxDefinitions = New TaxObjects.alteviaTaxDefinitions
        tmpTaxDesc.TaxType = pbInterfaces2.pbTaxType.LocalTax
        ' A single dollar prompt with default 0 and no dependency, so LST takes an amount rather
        ' than a locality choice.
        tmpPrompt = New TaxObjects.alteviaPrompt
        tmpPrompt.Desc = "$ Amount"
        tmpPrompt.Type = pbInterfaces2.pbPromptType.LocalTax
        tmpPrompt.ValueType = pbInterfaces2.pbPromptValueType.Dollar
        tmpPrompt.DeftValue = 0
        tmpTaxDesc.UIPrompts.Add(tmpPrompt)
        mEmpTaxDecs.Add(tmpTaxDesc)

        tmpTaxDefinition = New TaxObjects.alteviaTaxDefinition
        tmpTaxTable = tmpTaxDefinition.TaxTables.Add("")

        tmpTaxDefinition.Name = "Other"
        tmpTaxDefinition.PreTaxRec = tmpPreTaxRec
        ' CustomRate, unlike every other definition in this file, which uses SpecifiedRate; its
        ' only bracket has rate 0.
        tmpTaxDefinition.TaxRateType = pbInterfaces2.pbTaxRateType.CustomRate
        tmpTaxBracket = tmpTaxTable.Add(0, 0, 0)
        tmpTaxDesc.TaxDefinitions.Add(tmpTaxDefinition)

    End Sub

    ''' <summary>
    ''' Copies the shared catalog into the base class fields and only then calls InitEmpTaxes and
    ''' InitEmperTaxes, so those calls see this file's lists and rates; the shared lists are
    ''' assigned per instance, not rebuilt.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)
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
        InitEmpTaxes()
        InitEmperTaxes()
    End Sub

End Class
