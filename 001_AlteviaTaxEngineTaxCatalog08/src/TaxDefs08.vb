' Defines payroll withholding setups for Idaho, at two sets of rates, and for Illinois, each as a
' sealed subclass of alteviaTaxObject. In each class a shared constructor calls Init once. Init
' sets the identity and the default supplemental and bonus rates, then builds one withholding
' description into shared collections, with its tax definition, rate tables and user prompts. The
' Friend instance constructor copies those shared values into the base-class fields and only then
' calls InitEmpTaxes and InitEmperTaxes, so the shared setup is finished before any instance
' exists. Because of Option Compare Text, string comparisons written in this file ignore case.
Option Compare Text

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

'OPID - 0009 , Id - 13 , Idaho
Public NotInheritable Class alteviaID0501
    Inherits alteviaTaxObject

    ''' <summary>
    ''' These shared fields hold the setup once for the whole type, and each instance copies them
    ''' into the same-named fields of the base class.
    ''' </summary>
    Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    ''' <summary>
    ''' The definition's DeftRate and the Flat % prompt default both read this rate, and Init gives
    ''' it the same value as mBonusRate.
    ''' </summary>
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    'Tile: IDAHO
    Private Const mStdAllow As Double = 3200

    ''' <summary>
    ''' The shared constructor runs Init once, before the first instance or shared member is used,
    ''' so InitWH adds its description to mEmpTaxDecs once rather than once per instance.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub

    Private Shared Sub Init()
        '----------------------------------
        'Set tax object specific values...
        '----------------------------------
        'The W/H bracket table supports both Single and Married Status types.
        mTaxObjId = pbTaxObjId.s10001270
        mTaxObjName = "Idaho"
        mEffectiveDate = ChangeDate("1-1-2005")
        mImplementationDate = ChangeDate("1-1-2005")
        ' The default supplemental rate and the bonus rate equal the top bracket rate of both
        ' tables, 0.078.
        mDeftSupRate = 0.078R
        mBonusRate = 0.078R
        mBonusRateTip = ""

        ' InitWH has to run after the rates are set because it reads mDeftSupRate for TD.DeftRate
        ' and for the Flat % default. Called earlier, it would see the Double default of 0.
        InitWH()
        InitOtherTaxes()
    End Sub

    Private Shared Sub InitWH()
        Dim Status As alteviaPickList
        Dim Exemptions As alteviaPrompt
        Dim StatusPrompt As alteviaPrompt
        Dim Tbl As alteviaTaxTable
        Dim Brkt As alteviaTaxBracket

        Dim TD As New alteviaTaxDefinition
        ' The bracket tables are keyed "S" and "M", the same codes as the Single and Married
        ' picklist entries. L and X have no table of their own.
        TD.TaxRateType = pbTaxRateType.BracketTable
        TD.Name = "W/H"
        TD.ReqWholeDollarRound = False
        TD.DeftRate = mDeftSupRate
        TD.PreTaxRec = New alteviaPreTaxRecognizer(True)

        '- BEGIN Single ---------------------------------------------------------------------------------------
        Tbl = TD.TaxTables.Add("S")
        ' The brackets run from the highest threshold down to a zero row. The second value builds
        ' up bracket by bracket: the one below plus the lower bracket's span times its rate,
        ' rounded. For example, (2959 − 1800) × 0.016 = 18.54 gives 19, and 19 + (4118 − 2959) ×
        ' 0.036 = 60.72 gives 61. Changing one threshold or rate means recomputing every second
        ' value above it to keep this pattern.
        Brkt = Tbl.Add(24978, 1517, 0.078R)
        Brkt = Tbl.Add(10492, 445, 0.074R)
        Brkt = Tbl.Add(7594, 239, 0.071R)
        Brkt = Tbl.Add(6436, 168, 0.061R)
        Brkt = Tbl.Add(5277, 109, 0.051R)
        Brkt = Tbl.Add(4118, 61, 0.041R)
        Brkt = Tbl.Add(2959, 19, 0.036R)
        Brkt = Tbl.Add(1800, 0, 0.016R)
        ' The all-zero row closes the Single table at the bottom, as the Married table is closed
        ' below.
        Brkt = Tbl.Add(0, 0, 0)

        '- BEGIN Married ---------------------------------------------------------------------------------------
        Tbl = TD.TaxTables.Add("M")
        ' The Married figures follow the same pattern: (9118 − 6800) × 0.016 = 37.09 gives 37.
        Brkt = Tbl.Add(53156, 3030, 0.078R)
        Brkt = Tbl.Add(24184, 886, 0.074R)
        Brkt = Tbl.Add(18388, 474, 0.071R)
        Brkt = Tbl.Add(16072, 333, 0.061R)
        Brkt = Tbl.Add(13754, 215, 0.051R)
        Brkt = Tbl.Add(11436, 120, 0.041R)
        Brkt = Tbl.Add(9118, 37, 0.036R)
        Brkt = Tbl.Add(6800, 0, 0.016R)
        Brkt = Tbl.Add(0, 0, 0)

        'Define the Tax...
        '-----------------
        Dim TaxDesc As New alteviaTaxDescription
        TaxDesc.ExcludeCode = pbExclude.StWh
        TaxDesc.ShortName = "W/H"
        ' The description goes into the shared employee collection before its LongName,
        ' definitions and prompts are assigned. All of these are set before Init returns, and so
        ' before any constructor reads the collection.
        mEmpTaxDecs.Add(TaxDesc)
        TaxDesc.LongName = "Withholding Tax"
        ' A fresh definitions collection is made here, and TD from above becomes its only entry.
        TaxDesc.TaxDefinitions = New alteviaTaxDefinitions
        TaxDesc.TaxType = pbTaxType.Withholding
        TaxDesc.TaxDefinitions.Add(TD)


        ' S and M match the table keys above. L is the one status code that the Flat % prompt
        ' depends on.
        Status = New alteviaPickList
        Status.Add("S", "Single")
        Status.Add("M", "Married")
        Status.Add("L", "L-Flat %")
        Status.Add("X", "Exempt")

        '---------------
        'Define Prompts
        '---------------
        StatusPrompt = New alteviaPrompt
        StatusPrompt.PickList = Status
        StatusPrompt.Desc = "Status"
        StatusPrompt.Type = pbPromptType.HeaderPrompt
        StatusPrompt.ValueType = pbPromptValueType.ListItem
        ' A new employee defaults to Married.
        StatusPrompt.DeftValue = "M"
        TaxDesc.UIPrompts.Add(StatusPrompt)

        Exemptions = New alteviaPrompt
        Exemptions.Desc = "Exemptions"
        Exemptions.Type = pbPromptType.InputPrompt
        Exemptions.SubType = pbPromptSubType.Allowance
        Exemptions.ValueType = pbPromptValueType.Number
        Exemptions.DeftValue = 0
        ' AssocValue carries mStdAllow, which is 3200 in this class and 3500 in the later Idaho
        ' class.
        Exemptions.AssocValue = mStdAllow
        Exemptions.PromptWhen = pbPromptWhen.AllDates
        ' This prompt is linked to the status prompt through the codes X and L. The Flat % prompt
        ' is linked through L alone, so the two differ only by X.
        Exemptions.DependentsOnPrompt = StatusPrompt
        Exemptions.DependentsOnValuesArray = New ArrayList(2)
        Exemptions.DependentsOnValuesArray.Add("X")
        Exemptions.DependentsOnValuesArray.Add("L")
        TaxDesc.UIPrompts.Add(Exemptions)

        Exemptions = New alteviaPrompt
        Exemptions.Desc = "Flat %"
        Exemptions.Type = pbPromptType.OverridePrompt
        Exemptions.ValueType = pbPromptValueType.Rate
        ' The Flat % override starts at the same 0.078 default supplemental rate.
        Exemptions.DeftValue = mDeftSupRate
        ' The override uses CurrentOnly, while the Exemptions prompt uses AllDates.
        Exemptions.PromptWhen = pbPromptWhen.CurrentOnly
        Exemptions.DependentsOnPrompt = StatusPrompt
        Exemptions.DependentsOnValuesArray = New ArrayList(1)
        Exemptions.DependentsOnValuesArray.Add("L")
        TaxDesc.UIPrompts.Add(Exemptions)

        'Added amount...
        Exemptions = New alteviaPrompt
        Exemptions.Desc = "Added W/H"
        ' The added withholding is an AugmentPrompt in money and starts at 0.
        Exemptions.Type = pbPromptType.AugmentPrompt
        Exemptions.ValueType = pbPromptValueType.Money
        Exemptions.DeftValue = 0
        TaxDesc.UIPrompts.Add(Exemptions)

    End Sub

    ''' <summary>
    ''' Nothing is added here, so mEmperTaxDecs stays an empty collection for this class.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()
    End Sub

    ''' <summary>
    ''' Every base field is assigned from the shared copies before InitEmpTaxes and InitEmperTaxes
    ''' are called, so those two calls come last. mIsDemo is inherited, since no declaration of it
    ''' appears here.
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
        InitEmpTaxes()
        InitEmperTaxes()
    End Sub

End Class

'OPID - 0009 , Id - 13 , Idaho
Public NotInheritable Class alteviaID0801
    Inherits alteviaTaxObject

    ''' <summary>
    ''' This class is laid out like alteviaID0501 and differs only in its figures: the thresholds,
    ''' the cumulative amounts, the dates and mStdAllow.
    ''' </summary>
    Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    'Tile: IDAHO
    Private Const mStdAllow As Double = 3500

    Shared Sub New()
        Init()
    End Sub

    Private Shared Sub Init()
        '----------------------------------
        'Set tax object specific values...
        '----------------------------------
        'The W/H bracket table supports both Single and Married Status types.
        mTaxObjId = pbTaxObjId.s10001270
        mTaxObjName = "Idaho"
        ' Here the implementation date is later than the effective date, while in the earlier
        ' Idaho class the two are equal.
        mEffectiveDate = ChangeDate("1-1-2008")
        mImplementationDate = ChangeDate("5-17-2008")
        mDeftSupRate = 0.078R
        mBonusRate = 0.078R
        mBonusRateTip = ""

        InitWH()
        InitOtherTaxes()
    End Sub

    Private Shared Sub InitWH()
        Dim Status As alteviaPickList
        Dim Exemptions As alteviaPrompt
        Dim StatusPrompt As alteviaPrompt
        Dim Tbl As alteviaTaxTable
        Dim Brkt As alteviaTaxBracket

        Dim TD As New alteviaTaxDefinition
        TD.TaxRateType = pbTaxRateType.BracketTable
        TD.Name = "W/H"
        TD.ReqWholeDollarRound = False
        TD.DeftRate = mDeftSupRate
        TD.PreTaxRec = New alteviaPreTaxRecognizer(True)

        '- BEGIN Single ---------------------------------------------------------------------------------------
        Tbl = TD.TaxTables.Add("S")
        ' The same cumulative pattern holds: (3222 − 1950) × 0.016 = 20.35 gives 20, and 20 +
        ' (4494 − 3222) × 0.036 = 65.79 gives 66.
        Brkt = Tbl.Add(27391, 1664, 0.078R)
        Brkt = Tbl.Add(11490, 487, 0.074R)
        Brkt = Tbl.Add(8310, 261, 0.071R)
        Brkt = Tbl.Add(7038, 183, 0.061R)
        Brkt = Tbl.Add(5766, 118, 0.051R)
        Brkt = Tbl.Add(4494, 66, 0.041R)
        Brkt = Tbl.Add(3222, 20, 0.036R)
        Brkt = Tbl.Add(1950, 0, 0.016R)
        Brkt = Tbl.Add(0, 0, 0)

        '- BEGIN Married ---------------------------------------------------------------------------------------
        Tbl = TD.TaxTables.Add("M")
        ' Married check: (9944 − 7400) × 0.016 = 40.70 gives 41.
        Brkt = Tbl.Add(58282, 3327, 0.078R)
        Brkt = Tbl.Add(26480, 974, 0.074R)
        Brkt = Tbl.Add(20120, 522, 0.071R)
        Brkt = Tbl.Add(17576, 367, 0.061R)
        Brkt = Tbl.Add(15032, 237, 0.051R)
        Brkt = Tbl.Add(12488, 133, 0.041R)
        Brkt = Tbl.Add(9944, 41, 0.036R)
        Brkt = Tbl.Add(7400, 0, 0.016R)
        Brkt = Tbl.Add(0, 0, 0)

        'Define the Tax...
        '-----------------
        Dim TaxDesc As New alteviaTaxDescription
        TaxDesc.ExcludeCode = pbExclude.StWh
        TaxDesc.ShortName = "W/H"
        mEmpTaxDecs.Add(TaxDesc)
        TaxDesc.LongName = "Withholding Tax"
        TaxDesc.TaxDefinitions = New alteviaTaxDefinitions
        TaxDesc.TaxType = pbTaxType.Withholding
        TaxDesc.TaxDefinitions.Add(TD)


        Status = New alteviaPickList
        Status.Add("S", "Single")
        Status.Add("M", "Married")
        Status.Add("L", "L-Flat %")
        Status.Add("X", "Exempt")

        '---------------
        'Define Prompts
        '---------------
        StatusPrompt = New alteviaPrompt
        StatusPrompt.PickList = Status
        StatusPrompt.Desc = "Status"
        StatusPrompt.Type = pbPromptType.HeaderPrompt
        StatusPrompt.ValueType = pbPromptValueType.ListItem
        StatusPrompt.DeftValue = "M"
        TaxDesc.UIPrompts.Add(StatusPrompt)

        Exemptions = New alteviaPrompt
        Exemptions.Desc = "Exemptions"
        Exemptions.Type = pbPromptType.InputPrompt
        Exemptions.SubType = pbPromptSubType.Allowance
        Exemptions.ValueType = pbPromptValueType.Number
        Exemptions.DeftValue = 0
        ' Each exemption is associated with 3500 here, against 3200 in the earlier Idaho class.
        Exemptions.AssocValue = mStdAllow
        Exemptions.PromptWhen = pbPromptWhen.AllDates
        Exemptions.DependentsOnPrompt = StatusPrompt
        Exemptions.DependentsOnValuesArray = New ArrayList(2)
        Exemptions.DependentsOnValuesArray.Add("X")
        Exemptions.DependentsOnValuesArray.Add("L")
        TaxDesc.UIPrompts.Add(Exemptions)

        Exemptions = New alteviaPrompt
        Exemptions.Desc = "Flat %"
        Exemptions.Type = pbPromptType.OverridePrompt
        Exemptions.ValueType = pbPromptValueType.Rate
        Exemptions.DeftValue = mDeftSupRate
        Exemptions.PromptWhen = pbPromptWhen.CurrentOnly
        Exemptions.DependentsOnPrompt = StatusPrompt
        Exemptions.DependentsOnValuesArray = New ArrayList(1)
        Exemptions.DependentsOnValuesArray.Add("L")
        TaxDesc.UIPrompts.Add(Exemptions)

        'Added amount...
        Exemptions = New alteviaPrompt
        Exemptions.Desc = "Added W/H"
        Exemptions.Type = pbPromptType.AugmentPrompt
        Exemptions.ValueType = pbPromptValueType.Money
        Exemptions.DeftValue = 0
        TaxDesc.UIPrompts.Add(Exemptions)

    End Sub

    ''' <summary>
    ''' As in the earlier class, nothing is added here, so the employer collection stays empty.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()
    End Sub

    ''' <summary>
    ''' The order matches the earlier Idaho class: all base fields are copied before the two Init
    ''' calls.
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
        InitEmpTaxes()
        InitEmperTaxes()
    End Sub

End Class

'OPID - 0007 , Id - 14 , Illinois
Public NotInheritable Class alteviaIL0301
    Inherits alteviaTaxObject

    ''' <summary>
    ''' Illinois withholds at a flat percentage and has two allowance amounts, personal and
    ''' dependent, instead of bracket tables.
    ''' </summary>
    Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    'Tile: ILLINOIS
    Private Const mPerAllow As Double = 2000
    ''' <summary>
    ''' mPerAllow (2000) goes with the Basic Allows prompt, and mDepAllow (1000) goes with the Added
    ''' Allows prompt.
    ''' </summary>
    Private Const mDepAllow As Double = 1000

    Shared Sub New()
        Init()
    End Sub

    Private Shared Sub Init()
        '----------------------------------
        'Set tax object specific values...
        '----------------------------------
        mTaxObjId = pbTaxObjId.s10001271
        mTaxObjName = "Illinois"
        mEffectiveDate = ChangeDate("1-1-2003")
        mImplementationDate = ChangeDate("1-1-2003")
        ' The flat table, DeftRate and the Flat % default all take their rate from 0.03, and the
        ' bonus rate has the same value.
        mDeftSupRate = 0.03R
        mBonusRate = 0.03R
        mBonusRateTip = ""

        InitWH()
        InitOtherTaxes()
    End Sub

    Private Shared Sub InitWH()
        Dim Status As alteviaPickList
        Dim Tbl As alteviaTaxTable
        Dim Brkt As alteviaTaxBracket

        Dim TD As New alteviaTaxDefinition
        ' FlatPct with a single table keyed "N" that holds one bracket at mDeftSupRate. The table
        ' rate and DeftRate are therefore both 0.03.
        TD.TaxRateType = pbTaxRateType.FlatPct
        TD.Name = "W/H"
        TD.ReqWholeDollarRound = False
        TD.DeftRate = mDeftSupRate
        TD.PreTaxRec = New alteviaPreTaxRecognizer(True)

        ' Here the tables collection is created explicitly before its first Add.
        TD.TaxTables = New alteviaTaxTables
        Tbl = TD.TaxTables.Add("N")
        Brkt = Tbl.Add(0, 0, mDeftSupRate)

        'Define the Tax...
        '-----------------
        Dim TaxDesc As New alteviaTaxDescription
        TaxDesc.ExcludeCode = pbExclude.StWh
        TaxDesc.ShortName = "W/H"
        mEmpTaxDecs.Add(TaxDesc)
        TaxDesc.LongName = "Withholding Tax"
        TaxDesc.TaxDefinitions = New alteviaTaxDefinitions
        TaxDesc.TaxType = pbTaxType.Withholding
        TaxDesc.TaxDefinitions.Add(TD)


        Status = New alteviaPickList
        ' N matches the key of the only table, so the default status selects it. L and X have no
        ' table.
        Status.Add("N", "Normal")
        Status.Add("L", "L-Flat %")
        Status.Add("X", "Exempt")

        '---------------
        'Define Prompts
        '---------------
        Dim StatusPrompt1 As New alteviaPrompt
        ' StatusPrompt2 keeps a reference to the status prompt, because StatusPrompt1 is
        ' reassigned to each new prompt below. The dependent prompts link through StatusPrompt2 so
        ' that they point at the status prompt and not at themselves.
        Dim StatusPrompt2 As alteviaPrompt = StatusPrompt1
        StatusPrompt1.PickList = Status
        StatusPrompt1.Desc = "Status"
        StatusPrompt1.DeftValue = "N"
        StatusPrompt1.Type = pbPromptType.HeaderPrompt
        StatusPrompt1.ValueType = pbPromptValueType.ListItem
        TaxDesc.UIPrompts.Add(StatusPrompt1)

        StatusPrompt1 = New alteviaPrompt
        StatusPrompt1.Desc = "Basic Allows"
        StatusPrompt1.Type = pbPromptType.InputPrompt
        StatusPrompt1.SubType = pbPromptSubType.Allowance
        StatusPrompt1.ValueType = pbPromptValueType.Number
        ' Unlike the Idaho Exemptions prompt, Basic Allows gets no DeftValue, only its associated
        ' amount.
        StatusPrompt1.AssocValue = mPerAllow
        StatusPrompt1.PromptWhen = pbPromptWhen.AllDates
        StatusPrompt1.DependentsOnPrompt = StatusPrompt2
        StatusPrompt1.DependentsOnValuesArray = New ArrayList(2)
        StatusPrompt1.DependentsOnValuesArray.Add("X")
        StatusPrompt1.DependentsOnValuesArray.Add("L")
        TaxDesc.UIPrompts.Add(StatusPrompt1)

        StatusPrompt1 = New alteviaPrompt
        StatusPrompt1.Desc = "Added Allows"
        StatusPrompt1.Type = pbPromptType.InputPrompt
        StatusPrompt1.SubType = pbPromptSubType.Allowance
        StatusPrompt1.ValueType = pbPromptValueType.Number
        ' Added Allows has the same dependency on X and L as Basic Allows, but carries the
        ' dependent amount of 1000.
        StatusPrompt1.AssocValue = mDepAllow
        StatusPrompt1.PromptWhen = pbPromptWhen.AllDates
        StatusPrompt1.DependentsOnPrompt = StatusPrompt2
        StatusPrompt1.DependentsOnValuesArray = New ArrayList(2)
        StatusPrompt1.DependentsOnValuesArray.Add("X")
        StatusPrompt1.DependentsOnValuesArray.Add("L")
        TaxDesc.UIPrompts.Add(StatusPrompt1)


        StatusPrompt1 = New alteviaPrompt
        StatusPrompt1.Desc = "Flat %"
        StatusPrompt1.Type = pbPromptType.OverridePrompt
        StatusPrompt1.ValueType = pbPromptValueType.Rate
        ' The override starts at the 0.03 flat rate and, as with Idaho, depends only on status L.
        StatusPrompt1.DeftValue = mDeftSupRate
        StatusPrompt1.PromptWhen = pbPromptWhen.CurrentOnly
        StatusPrompt1.DependentsOnPrompt = StatusPrompt2
        StatusPrompt1.DependentsOnValuesArray = New ArrayList(1)
        StatusPrompt1.DependentsOnValuesArray.Add("L")
        TaxDesc.UIPrompts.Add(StatusPrompt1)

        'Added amount...
        StatusPrompt1 = New alteviaPrompt
        StatusPrompt1.Desc = "Added W/H"
        StatusPrompt1.Type = pbPromptType.AugmentPrompt
        StatusPrompt1.ValueType = pbPromptValueType.Money
        ' The added withholding amount starts at 0 and has no status dependency.
        StatusPrompt1.DeftValue = 0
        TaxDesc.UIPrompts.Add(StatusPrompt1)

    End Sub

    ''' <summary>
    ''' No employer taxes are defined, so mEmperTaxDecs remains empty.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()
    End Sub

    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo
        ' mDemoStatus is set to N, the same code as the status prompt default and the only table
        ' key.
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
        ' InitEmpTaxes and InitEmperTaxes run only after all base fields, including mDemoStatus,
        ' are assigned.
        InitEmpTaxes()
        InitEmperTaxes()
    End Sub

End Class
