' Builds four catalog entries, two for Idaho and two for Illinois, each describing state
' withholding as one tax definition with its rate tables plus the input prompts an employee record
' needs. Each class fills its private Shared fields once, in its shared constructor, through Init,
' which sets identity, dates and rates and then calls InitWH to build a single W/H description in
' the shared employee collection. The Friend instance constructor copies those Shared values into
' the inherited base fields and then calls the base methods InitEmpTaxes and InitEmperTaxes. The
' Idaho entries use graduated Single and Married tables, and the Illinois entries use one
' flat-rate table. Option Compare Text makes string comparisons written in this file compare as
' text rather than as binary.
Option Compare Text

''' <summary>
''' Idaho withholding entry whose top bracket rate, 0.078, is the same value Init uses for the
''' default supplemental and bonus rate, so the Flat % default matches the top rate.
''' </summary>
Public NotInheritable Class alteviaID1201 : Inherits TaxObjects.alteviaTaxObject
#Region " Class Data "

    ''' <summary>
    ''' Shared fields are built once per type and read by every instance in its constructor, so
    ''' instances never rebuild the tables.
    ''' </summary>
    Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate, mImplementationDate As Date

    ''' <summary>
    ''' InitWH adds exactly one description, W/H, to this collection; the constructor hands it to
    ''' the base.
    ''' </summary>
    Private Shared mEmpTaxDecs As New TaxObjects.alteviaTaxDescriptions 'Employee Taxes on the Detail Tax Tab
    Private Shared mEmperTaxDecs As New TaxObjects.alteviaTaxDescriptions ' Employer Taxes on the Detail Tax Tab

    ''' <summary>
    ''' mDeftSupRate feeds InitWH in two places, the definition's DeftRate and the Flat % prompt
    ''' default, as well as the base field set in the constructor.
    ''' </summary>
    Private Shared mDeftSupRate, mBonusRate As Double
    Private Shared mBonusRateTip As String = ""

    ''' <summary>
    ''' Per-exemption amount, passed to the Exemptions prompt as its AssocValue. alteviaID1202 uses
    ''' 3800 in the same place.
    ''' </summary>
    Private Const mStdAllow As Double = 3700

#End Region
#Region " Constructors "

#Region " Private Shared Sub New() "

    ''' <summary>
    ''' Runs before the first instance is created or any Shared member is used, so the Shared fields
    ''' are complete when the Friend constructor copies them.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub

#End Region
#Region " Public Sub New(ByVal IsDemo As Boolean) "

    ''' <summary>
    ''' Friend, so only code in this assembly creates the entry. The copies come first so that
    ''' InitEmpTaxes and InitEmperTaxes, which the base defines, run with this entry's identity,
    ''' dates, rates and descriptions already set.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)

        MyBase.mIsDemo = IsDemo

        MyBase.mImplementationDate = mImplementationDate

        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate

        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs

        MyBase.mDeftSupRate = mDeftSupRate
        MyBase.mBonusRate = mBonusRate
        MyBase.mBonusRateTip = mBonusRateTip

        InitEmpTaxes() 'create the detail employee taxes for the registered object
        InitEmperTaxes() 'create the detail employer taxes for the registered object

    End Sub

#End Region

#End Region
#Region " Class Methods "

#Region " Private Shared Sub Init() "

    ''' <summary>
    ''' Order matters: the rates are assigned before InitWH because InitWH reads mDeftSupRate;
    ''' calling InitWH first would leave DeftRate and the Flat % default at the Double default of 0.
    ''' </summary>
    Private Shared Sub Init()

        mTaxObjId = pbInterfaces2.pbTaxObjId.Idaho
        mTaxObjName = "Idaho"
        mEffectiveDate = ChangeDate("1-1-2012")
        mImplementationDate = ChangeDate("1-1-2012")
        mDeftSupRate = 0.078
        mBonusRate = 0.078
        mBonusRateTip = ""
        InitWH()
        InitOtherTaxes()

    End Sub

#End Region
#Region " Private Shared Sub InitWH() "

    ''' <summary>
    ''' Builds one W/H definition holding the S and M tables, wraps it in a description added to
    ''' mEmpTaxDecs, and attaches the Status, Exemptions, Flat % and Added W/H prompts in that
    ''' order.
    ''' </summary>
    Private Shared Sub InitWH()

        Dim lPrompt As TaxObjects.alteviaPrompt
        Dim lpLevelOne As TaxObjects.alteviaPrompt
        Dim lPickList As TaxObjects.alteviaPickList
        Dim lTaxBracket As TaxObjects.alteviaTaxBracket
        Dim lTaxTable As TaxObjects.alteviaTaxTable

        Dim lTaxDefinition As New TaxObjects.alteviaTaxDefinition
        ' PctInc with one table per filing code, unlike the Illinois entries, which use FlatPct
        ' with a single row.
        lTaxDefinition.TaxRateType = pbInterfaces2.pbTaxRateType.PctInc
        lTaxDefinition.Name = "W/H"
        lTaxDefinition.ReqWholeDollarRound = False
        lTaxDefinition.DeftRate = mDeftSupRate
        lTaxDefinition.PreTaxRec = New TaxObjects.alteviaPreTaxRecognizer(True)

        ' Table keys S and M match the Single and Married pick codes below; L and X have no table.
        ' The top row follows from the one beneath it: 511 + (28860 − 12135) × 0.074 = 511 +
        ' 1237.65 = 1748.65, shown as 1749.
        lTaxTable = lTaxDefinition.TaxTables.Add("S")
        lTaxBracket = lTaxTable.Add(28860, 1749, 0.078)
        lTaxBracket = lTaxTable.Add(12135, 511, 0.074)
        lTaxBracket = lTaxTable.Add(8790, 274, 0.071)
        lTaxBracket = lTaxTable.Add(7452, 192, 0.061)
        lTaxBracket = lTaxTable.Add(6114, 124, 0.051)
        lTaxBracket = lTaxTable.Add(4776, 69, 0.041)
        lTaxBracket = lTaxTable.Add(3438, 21, 0.036)
        lTaxBracket = lTaxTable.Add(2100, 0, 0.016)
        lTaxBracket = lTaxTable.Add(0, 0, 0)

        ' Married bands are twice as wide as Single: 10576 − 7900 = 2676 is twice 3438 − 2100 =
        ' 1338, and the floor sits 5800 above Single's. The running sum gives 43 + 2676 × 0.036 =
        ' 139.336, shown as 139.
        lTaxTable = lTaxDefinition.TaxTables.Add("M")
        lTaxBracket = lTaxTable.Add(61420, 3498, 0.078)
        lTaxBracket = lTaxTable.Add(27970, 1023, 0.074)
        lTaxBracket = lTaxTable.Add(21280, 548, 0.071)
        lTaxBracket = lTaxTable.Add(18604, 385, 0.061)
        lTaxBracket = lTaxTable.Add(15928, 249, 0.051)
        lTaxBracket = lTaxTable.Add(13252, 139, 0.041)
        lTaxBracket = lTaxTable.Add(10576, 43, 0.036)
        lTaxBracket = lTaxTable.Add(7900, 0, 0.016)
        lTaxBracket = lTaxTable.Add(0, 0, 0)

        ' Only one description is built here, so mEmpTaxDecs ends up with a single W/H entry
        ' carrying StateTax as its exclude code.
        Dim lTaxDec As New TaxObjects.alteviaTaxDescription
        lTaxDec.ExcludeCode = pbInterfaces2.pbExclude.StateTax
        lTaxDec.ShortName = "W/H"
        mEmpTaxDecs.Add(lTaxDec)
        lTaxDec.LongName = "Withholding Tax"
        lTaxDec.TaxDefinitions = New TaxObjects.alteviaTaxDefinitions
        lTaxDec.TaxType = pbInterfaces2.pbTaxType.WH
        lTaxDec.TaxDefinitions.Add(lTaxDefinition)

        ' These codes are the strings that the Status default, the S and M table keys and each
        ' DependentsOnValuesArray entry refer to; renaming a code means changing all of those
        ' strings together.
        lPickList = New TaxObjects.alteviaPickList
        lPickList.Add("S", "Single")
        lPickList.Add("M", "Married")
        lPickList.Add("L", "L-Flat %")
        lPickList.Add("X", "Exempt")

        ' Status prompt; the later prompts point at this object through DependentsOnPrompt, so it
        ' has to exist before them. Its default M is also a table key.
        lpLevelOne = New TaxObjects.alteviaPrompt
        lpLevelOne.PickList = lPickList
        lpLevelOne.Desc = "Status"
        lpLevelOne.Type = pbInterfaces2.pbPromptType.Selection
        lpLevelOne.ValueType = Altevia.TaxEngine.pbInterfaces2.pbPromptValueType.String1
        lpLevelOne.DeftValue = "M"
        lTaxDec.UIPrompts.Add(lpLevelOne)

        ' Exemptions passes mStdAllow, 3700, as AssocValue with a default count of 0. It names X
        ' and L of Status as dependent values while its PromptWhen is AlwaysEnabled.
        lPrompt = New TaxObjects.alteviaPrompt
        lPrompt.Desc = "Exemptions"
        lPrompt.Type = pbInterfaces2.pbPromptType.Special
        lPrompt.SubType = pbInterfaces2.pbPromptSubType.Allow
        lPrompt.ValueType = Altevia.TaxEngine.pbInterfaces2.pbPromptValueType.IntegerNbr
        lPrompt.DeftValue = 0
        lPrompt.AssocValue = mStdAllow
        lPrompt.PromptWhen = pbInterfaces2.pbPromptWhen.AlwaysEnabled
        lPrompt.DependentsOnPrompt = lpLevelOne
        ' The capacity of 2 is only the ArrayList's starting size; adding more codes still works.
        lPrompt.DependentsOnValuesArray = New System.Collections.ArrayList(2)
        lPrompt.DependentsOnValuesArray.Add("X")
        lPrompt.DependentsOnValuesArray.Add("L")
        lTaxDec.UIPrompts.Add(lPrompt)

        ' Flat % depends on Status through DependentOnPromptAndValue and only on the L code; its
        ' default is mDeftSupRate, 0.078 here.
        lPrompt = New TaxObjects.alteviaPrompt
        lPrompt.Desc = "Flat %"
        lPrompt.Type = pbInterfaces2.pbPromptType.TaxRate
        lPrompt.ValueType = pbInterfaces2.pbPromptValueType.Percent
        lPrompt.DeftValue = mDeftSupRate
        lPrompt.PromptWhen = pbInterfaces2.pbPromptWhen.DependentOnPromptAndValue
        lPrompt.DependentsOnPrompt = lpLevelOne
        lPrompt.DependentsOnValuesArray = New System.Collections.ArrayList(1)
        lPrompt.DependentsOnValuesArray.Add("L")
        lTaxDec.UIPrompts.Add(lPrompt)

        ' Added W/H is an EmpOnly amount prompt with a default of 0 and no link to Status.
        lPrompt = New TaxObjects.alteviaPrompt
        lPrompt.Desc = "Added W/H"
        lPrompt.Type = pbInterfaces2.pbPromptType.EmpOnly
        lPrompt.ValueType = pbInterfaces2.pbPromptValueType.Amount
        lPrompt.DeftValue = 0
        lTaxDec.UIPrompts.Add(lPrompt)

    End Sub

#End Region
#Region " Private Shared Sub InitOtherTaxes() "

    ''' <summary>
    ''' Init calls this after InitWH; for this entry it builds nothing.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()

    End Sub

#End Region

#End Region

End Class
''' <summary>
''' Idaho entry with the same effective date as alteviaID1201 but a later implementation date. Its
''' tables stop at 0.074 with no 0.078 row, and 0.074 is also the default supplemental and bonus
''' rate.
''' </summary>
Public NotInheritable Class alteviaID1202 : Inherits TaxObjects.alteviaTaxObject
#Region " Class Data "

    ''' <summary>
    ''' These Shared fields are private to this class, so the two Idaho entries never share
    ''' collections, rates or tables.
    ''' </summary>
    Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate, mImplementationDate As Date

    Private Shared mEmpTaxDecs As New TaxObjects.alteviaTaxDescriptions 'Employee Taxes on the Detail Tax Tab
    Private Shared mEmperTaxDecs As New TaxObjects.alteviaTaxDescriptions ' Employer Taxes on the Detail Tax Tab

    Private Shared mDeftSupRate, mBonusRate As Double
    Private Shared mBonusRateTip As String = ""

    ''' <summary>
    ''' Per-exemption amount for the Exemptions prompt, 100 above the 3700 in alteviaID1201.
    ''' </summary>
    Private Const mStdAllow As Double = 3800

#End Region
#Region " Constructors "

#Region " Private Shared Sub New() "

    ''' <summary>
    ''' Like the other entries, it fills the Shared fields before the first use of the type.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub

#End Region
#Region " Public Sub New(ByVal IsDemo As Boolean) "

    ''' <summary>
    ''' The only constructor of the four that also fills the tax guide and W-4 name and link fields
    ''' on the instance. It does so before the base calls InitEmpTaxes and InitEmperTaxes.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)

        MyBase.mIsDemo = IsDemo

        MyBase.mImplementationDate = mImplementationDate

        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate

        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs

        MyBase.mDeftSupRate = mDeftSupRate
        MyBase.mBonusRate = mBonusRate
        MyBase.mBonusRateTip = mBonusRateTip

        'Changed in State Pack 2011-12-17 and 2012-04-24
        'http://tax.idaho.gov/pubs/EPB00006_12-12-2011.pdf
        'http://tax.idaho.gov/pubs/EPB00006_06-21-2012.pdf
        mTaxGuideLink = "http://tax.idaho.gov/pubs/EPB00006_06-21-2012.pdf"
        mTaxGuideName = "Withholding Tax Guide"

        mW4Name = "W-4"
        mW4Link = "http://www.irs.gov/pub/irs-pdf/fw4.pdf"

        InitEmpTaxes() 'create the detail employee taxes for the registered object
        InitEmperTaxes() 'create the detail employer taxes for the registered object

    End Sub

#End Region

#End Region
#Region " Class Methods "

#Region " Private Shared Sub Init() "

    ''' <summary>
    ''' mDeftSupRate is 0.074 here, and InitWH copies it into DeftRate and the Flat % default, so it
    ''' must stay assigned before InitWH runs.
    ''' </summary>
    Private Shared Sub Init()

        mTaxObjId = pbInterfaces2.pbTaxObjId.Idaho
        mTaxObjName = "Idaho"
        mEffectiveDate = ChangeDate("1-1-2012")
        mImplementationDate = ChangeDate("4-18-2012")
        mDeftSupRate = 0.074
        mBonusRate = 0.074
        mBonusRateTip = ""
        InitWH()
        InitOtherTaxes()

    End Sub

#End Region
#Region " Private Shared Sub InitWH() "

    ''' <summary>
    ''' Same structure as the other Idaho InitWH, with prompts identical down to their codes; only
    ''' the table numbers, the 3800 in mStdAllow and the 0.074 default rate differ.
    ''' </summary>
    Private Shared Sub InitWH()

        Dim lPrompt As TaxObjects.alteviaPrompt
        Dim lpLevelOne As TaxObjects.alteviaPrompt
        Dim lPickList As TaxObjects.alteviaPickList
        Dim lTaxBracket As TaxObjects.alteviaTaxBracket
        Dim lTaxTable As TaxObjects.alteviaTaxTable

        Dim lTaxDefinition As New TaxObjects.alteviaTaxDefinition
        lTaxDefinition.TaxRateType = pbInterfaces2.pbTaxRateType.PctInc
        lTaxDefinition.Name = "W/H"
        lTaxDefinition.ReqWholeDollarRound = False
        lTaxDefinition.DeftRate = mDeftSupRate
        lTaxDefinition.PreTaxRec = New TaxObjects.alteviaPreTaxRecognizer(True)

        lTaxTable = lTaxDefinition.TaxTables.Add("S")
        ' Same layout as alteviaID1201: thresholds descend to a 0/0/0 floor, and each middle
        ' value adds up span times rate from the rows below. For example, (3530 - 2150) × 0.016 =
        ' 22.08 gives 22, then 22 + 1380 × 0.036 = 71.68 gives 72.
        lTaxBracket = lTaxTable.Add(12500, 528, 0.074)
        ' The row above follows from this one: 283 + (12500 − 9050) × 0.071 = 283 + 244.95 =
        ' 527.95, shown as 528.
        lTaxBracket = lTaxTable.Add(9050, 283, 0.071)
        lTaxBracket = lTaxTable.Add(7670, 199, 0.061)
        lTaxBracket = lTaxTable.Add(6290, 129, 0.051)
        lTaxBracket = lTaxTable.Add(4910, 72, 0.041)
        lTaxBracket = lTaxTable.Add(3530, 22, 0.036)
        lTaxBracket = lTaxTable.Add(2150, 0, 0.016)
        ' A floor row with 0 as its threshold, base and rate closes the Single table, as it does
        ' in each graduated table here.
        lTaxBracket = lTaxTable.Add(0, 0, 0)

        ' Married bands are again twice the Single width (10860 − 8100 = 2760 = 2 × 1380), with
        ' the floor 5950 above Single's. For example, 44 + 2760 × 0.036 = 143.36 gives 143, and
        ' 565 + 6900 × 0.071 = 1054.9 gives 1055.
        lTaxTable = lTaxDefinition.TaxTables.Add("M")
        lTaxBracket = lTaxTable.Add(28800, 1055, 0.074)
        lTaxBracket = lTaxTable.Add(21900, 565, 0.071)
        lTaxBracket = lTaxTable.Add(19140, 397, 0.061)
        lTaxBracket = lTaxTable.Add(16380, 256, 0.051)
        lTaxBracket = lTaxTable.Add(13620, 143, 0.041)
        lTaxBracket = lTaxTable.Add(10860, 44, 0.036)
        lTaxBracket = lTaxTable.Add(8100, 0, 0.016)
        lTaxBracket = lTaxTable.Add(0, 0, 0)

        ' One description per class, as in the other entries; the definition above is its only tax
        ' definition.
        Dim lTaxDec As New TaxObjects.alteviaTaxDescription
        lTaxDec.ExcludeCode = pbInterfaces2.pbExclude.StateTax
        lTaxDec.ShortName = "W/H"
        mEmpTaxDecs.Add(lTaxDec)
        lTaxDec.LongName = "Withholding Tax"
        lTaxDec.TaxDefinitions = New TaxObjects.alteviaTaxDefinitions
        lTaxDec.TaxType = pbInterfaces2.pbTaxType.WH
        lTaxDec.TaxDefinitions.Add(lTaxDefinition)

        ' The codes must stay in step with the S and M table keys, the M default and the X and L
        ' dependency lists below.
        lPickList = New TaxObjects.alteviaPickList
        lPickList.Add("S", "Single")
        lPickList.Add("M", "Married")
        lPickList.Add("L", "L-Flat %")
        lPickList.Add("X", "Exempt")

        ' Later prompts refer to this object, so it is created and added first.
        lpLevelOne = New TaxObjects.alteviaPrompt
        lpLevelOne.PickList = lPickList
        lpLevelOne.Desc = "Status"
        lpLevelOne.Type = pbInterfaces2.pbPromptType.Selection
        lpLevelOne.ValueType = Altevia.TaxEngine.pbInterfaces2.pbPromptValueType.String1
        lpLevelOne.DeftValue = "M"
        lTaxDec.UIPrompts.Add(lpLevelOne)

        ' AssocValue comes from mStdAllow, 3800, which is the only prompt value that differs from
        ' the other Idaho entry.
        lPrompt = New TaxObjects.alteviaPrompt
        lPrompt.Desc = "Exemptions"
        lPrompt.Type = pbInterfaces2.pbPromptType.Special
        lPrompt.SubType = pbInterfaces2.pbPromptSubType.Allow
        lPrompt.ValueType = Altevia.TaxEngine.pbInterfaces2.pbPromptValueType.IntegerNbr
        lPrompt.DeftValue = 0
        lPrompt.AssocValue = mStdAllow
        lPrompt.PromptWhen = pbInterfaces2.pbPromptWhen.AlwaysEnabled
        lPrompt.DependentsOnPrompt = lpLevelOne
        lPrompt.DependentsOnValuesArray = New System.Collections.ArrayList(2)
        lPrompt.DependentsOnValuesArray.Add("X")
        lPrompt.DependentsOnValuesArray.Add("L")
        lTaxDec.UIPrompts.Add(lPrompt)

        ' With mDeftSupRate at 0.074, the Flat % default here equals this entry's top bracket
        ' rate.
        lPrompt = New TaxObjects.alteviaPrompt
        lPrompt.Desc = "Flat %"
        lPrompt.Type = pbInterfaces2.pbPromptType.TaxRate
        lPrompt.ValueType = pbInterfaces2.pbPromptValueType.Percent
        lPrompt.DeftValue = mDeftSupRate
        lPrompt.PromptWhen = pbInterfaces2.pbPromptWhen.DependentOnPromptAndValue
        lPrompt.DependentsOnPrompt = lpLevelOne
        lPrompt.DependentsOnValuesArray = New System.Collections.ArrayList(1)
        lPrompt.DependentsOnValuesArray.Add("L")
        lTaxDec.UIPrompts.Add(lPrompt)

        ' Amount prompt with a default of 0; it has no dependency on Status.
        lPrompt = New TaxObjects.alteviaPrompt
        lPrompt.Desc = "Added W/H"
        lPrompt.Type = pbInterfaces2.pbPromptType.EmpOnly
        lPrompt.ValueType = pbInterfaces2.pbPromptValueType.Amount
        lPrompt.DeftValue = 0
        lTaxDec.UIPrompts.Add(lPrompt)

    End Sub

#End Region
#Region " Private Shared Sub InitOtherTaxes() "

    ''' <summary>
    ''' Init calls this after InitWH; for this entry it adds nothing.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()

    End Sub

#End Region

#End Region

End Class
''' <summary>
''' Illinois withholding entry with one flat rate: one table named N, one row, and its rate taken
''' from mDeftSupRate. It has two allowance prompts in place of Idaho's single exemption prompt.
''' </summary>
Public NotInheritable Class alteviaIL1101 : Inherits TaxObjects.alteviaTaxObject
#Region " Class Data "

    ''' <summary>
    ''' Separate Shared fields for this class, filled once by Init through the shared constructor.
    ''' </summary>
    Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate, mImplementationDate As Date

    Private Shared mEmpTaxDecs As New TaxObjects.alteviaTaxDescriptions 'Employee Taxes on the Detail Tax Tab
    Private Shared mEmperTaxDecs As New TaxObjects.alteviaTaxDescriptions ' Employer Taxes on the Detail Tax Tab

    Private Shared mDeftSupRate, mBonusRate As Double
    Private Shared mBonusRateTip As String = ""

    ''' <summary>
    ''' Per-allowance amounts passed as AssocValue to the Basic Allows and Added Allows prompts.
    ''' alteviaIL1201 raises the basic amount to 2050 and keeps 1000.
    ''' </summary>
    Private Const mPerAllow As Double = 2000
    Private Const mDepAllow As Double = 1000

#End Region
#Region " Constructors "

#Region " Private Shared Sub New() "

    ''' <summary>
    ''' Fills the Shared fields before any instance is created.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub

#End Region
#Region " Public Sub New(ByVal IsDemo As Boolean) "

    ''' <summary>
    ''' Unlike the Idaho constructors, this one sets mDemoStatus to "N" before copying the Shared
    ''' values into the base.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)

        MyBase.mIsDemo = IsDemo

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

        InitEmpTaxes() 'create the detail employee taxes for the registered object
        InitEmperTaxes() 'create the detail employer taxes for the registered object

    End Sub

#End Region

#End Region
#Region " Class Methods "

#Region " Private Shared Sub Init() "

    ''' <summary>
    ''' The rate of 0.05 is assigned before InitWH, which places it into DeftRate, into the table's
    ''' only rate and into the Flat % default.
    ''' </summary>
    Private Shared Sub Init()

        mTaxObjId = pbInterfaces2.pbTaxObjId.Illinois
        mTaxObjName = "Illinois"
        mEffectiveDate = ChangeDate("1-1-2011")
        mImplementationDate = ChangeDate("2-1-2011")
        mDeftSupRate = 0.05
        mBonusRate = 0.05
        mBonusRateTip = ""
        InitWH()
        InitOtherTaxes()

    End Sub

#End Region
#Region " Private Shared Sub InitWH() "

    ''' <summary>
    ''' Builds a FlatPct definition with one N table, wraps it in a W/H description, and attaches
    ''' the Status, Basic Allows, Added Allows, Flat % and Added W/H prompts.
    ''' </summary>
    Private Shared Sub InitWH()

        Dim lPrompt As TaxObjects.alteviaPrompt
        Dim lpLevelOne As TaxObjects.alteviaPrompt
        Dim lPickList As TaxObjects.alteviaPickList
        Dim lTaxBracket As TaxObjects.alteviaTaxBracket
        Dim lTaxTable As TaxObjects.alteviaTaxTable

        Dim lTaxDefinition As New TaxObjects.alteviaTaxDefinition
        ' FlatPct, so there is no bracket ladder and the table below holds a single row.
        lTaxDefinition.TaxRateType = pbInterfaces2.pbTaxRateType.FlatPct
        lTaxDefinition.Name = "W/H"
        lTaxDefinition.ReqWholeDollarRound = False
        lTaxDefinition.DeftRate = mDeftSupRate
        lTaxDefinition.PreTaxRec = New TaxObjects.alteviaPreTaxRecognizer(True)
        ' Unlike the Idaho definitions, this one also switches on the DedSec125 and DedPens plan
        ' types in PreTaxRec.
        lTaxDefinition.PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.DedSec125) = True
        lTaxDefinition.PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.DedPens) = True
        ' Assigns a new TaxTables collection before the N table is added; the Idaho definitions
        ' add to the existing one.
        lTaxDefinition.TaxTables = New TaxObjects.alteviaTaxTables

        ' The key N matches the Normal pick code and the Status default; the single row starts at
        ' 0 with a base of 0 and a rate of 0.05.
        lTaxTable = lTaxDefinition.TaxTables.Add("N")
        lTaxBracket = lTaxTable.Add(0, 0, mDeftSupRate)

        Dim lTaxDec As New TaxObjects.alteviaTaxDescription
        lTaxDec.ExcludeCode = pbInterfaces2.pbExclude.StateTax
        lTaxDec.ShortName = "W/H"
        mEmpTaxDecs.Add(lTaxDec)
        lTaxDec.LongName = "Withholding Tax"
        lTaxDec.TaxDefinitions = New TaxObjects.alteviaTaxDefinitions
        lTaxDec.TaxType = pbInterfaces2.pbTaxType.WH
        lTaxDec.TaxDefinitions.Add(lTaxDefinition)

        ' Three codes, with Normal replacing Idaho's Single and Married; L and X keep the same
        ' meaning in the prompt dependencies.
        lPickList = New TaxObjects.alteviaPickList
        lPickList.Add("N", "Normal")
        lPickList.Add("L", "L-Flat %")
        lPickList.Add("X", "Exempt")

        ' lpLevelOne is pointed at this prompt before its fields are filled, so both allowance
        ' prompts and Flat % below refer to the Status prompt.
        lPrompt = New TaxObjects.alteviaPrompt
        lpLevelOne = lPrompt
        lPrompt.PickList = lPickList
        lPrompt.Desc = "Status"
        lPrompt.DeftValue = "N"
        lPrompt.Type = pbInterfaces2.pbPromptType.Selection
        lPrompt.ValueType = Altevia.TaxEngine.pbInterfaces2.pbPromptValueType.String1
        lTaxDec.UIPrompts.Add(lPrompt)

        ' Basic Allows carries mPerAllow, 2000, and sets no DeftValue, unlike the Idaho Exemptions
        ' prompt, which sets 0.
        lPrompt = New TaxObjects.alteviaPrompt
        lPrompt.Desc = "Basic Allows"
        lPrompt.Type = pbInterfaces2.pbPromptType.Special
        lPrompt.SubType = pbInterfaces2.pbPromptSubType.Allow
        lPrompt.ValueType = Altevia.TaxEngine.pbInterfaces2.pbPromptValueType.IntegerNbr
        lPrompt.AssocValue = mPerAllow
        lPrompt.PromptWhen = pbInterfaces2.pbPromptWhen.AlwaysEnabled
        lPrompt.DependentsOnPrompt = lpLevelOne
        lPrompt.DependentsOnValuesArray = New System.Collections.ArrayList(2)
        lPrompt.DependentsOnValuesArray.Add("X")
        lPrompt.DependentsOnValuesArray.Add("L")
        lTaxDec.UIPrompts.Add(lPrompt)

        ' Added Allows carries mDepAllow, 1000, with the same X and L dependency list as Basic
        ' Allows.
        lPrompt = New TaxObjects.alteviaPrompt
        lPrompt.Desc = "Added Allows"
        lPrompt.Type = pbInterfaces2.pbPromptType.Special
        lPrompt.SubType = pbInterfaces2.pbPromptSubType.Allow
        lPrompt.ValueType = Altevia.TaxEngine.pbInterfaces2.pbPromptValueType.IntegerNbr
        lPrompt.AssocValue = mDepAllow
        lPrompt.PromptWhen = pbInterfaces2.pbPromptWhen.AlwaysEnabled
        lPrompt.DependentsOnPrompt = lpLevelOne
        lPrompt.DependentsOnValuesArray = New System.Collections.ArrayList(2)
        lPrompt.DependentsOnValuesArray.Add("X")
        lPrompt.DependentsOnValuesArray.Add("L")
        lTaxDec.UIPrompts.Add(lPrompt)

        ' Flat % opens at 0.05, the same value as the N table's single rate, and depends only on
        ' the L code.
        lPrompt = New TaxObjects.alteviaPrompt
        lPrompt.Desc = "Flat %"
        lPrompt.Type = pbInterfaces2.pbPromptType.TaxRate
        lPrompt.ValueType = pbInterfaces2.pbPromptValueType.Percent
        lPrompt.DeftValue = mDeftSupRate
        lPrompt.PromptWhen = pbInterfaces2.pbPromptWhen.DependentOnPromptAndValue
        lPrompt.DependentsOnPrompt = lpLevelOne
        lPrompt.DependentsOnValuesArray = New System.Collections.ArrayList(1)
        lPrompt.DependentsOnValuesArray.Add("L")
        lTaxDec.UIPrompts.Add(lPrompt)

        ' Amount prompt with a default of 0; it has no dependency on Status.
        lPrompt = New TaxObjects.alteviaPrompt
        lPrompt.Desc = "Added W/H"
        lPrompt.Type = pbInterfaces2.pbPromptType.EmpOnly
        lPrompt.ValueType = pbInterfaces2.pbPromptValueType.Amount
        lPrompt.DeftValue = 0
        lTaxDec.UIPrompts.Add(lPrompt)

    End Sub

#End Region
#Region " Private Shared Sub InitOtherTaxes() "

    ''' <summary>
    ''' Init calls this after InitWH; for this entry it builds nothing.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()

    End Sub

#End Region

#End Region

End Class
''' <summary>
''' Illinois entry with the same flat 0.05 layout as alteviaIL1101 and a 2050 basic allowance. Its
''' implementation date falls before its effective date.
''' </summary>
Public NotInheritable Class alteviaIL1201 : Inherits TaxObjects.alteviaTaxObject
#Region " Class Data "

    ''' <summary>
    ''' Private Shared fields, so nothing here is shared with the other Illinois entry.
    ''' </summary>
    Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate, mImplementationDate As Date

    Private Shared mEmpTaxDecs As New TaxObjects.alteviaTaxDescriptions 'Employee Taxes on the Detail Tax Tab
    Private Shared mEmperTaxDecs As New TaxObjects.alteviaTaxDescriptions ' Employer Taxes on the Detail Tax Tab

    Private Shared mDeftSupRate, mBonusRate As Double
    Private Shared mBonusRateTip As String = ""

    Private Const mPerAllow As Double = 2050
    Private Const mDepAllow As Double = 1000

#End Region
#Region " Constructors "

#Region " Private Shared Sub New() "

    ''' <summary>
    ''' Runs Init before the first use of the type.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub

#End Region
#Region " Public Sub New(ByVal IsDemo As Boolean) "

    ''' <summary>
    ''' Same sequence as the other Illinois constructor: mDemoStatus, then the Shared copies, then
    ''' the two base calls.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)

        MyBase.mIsDemo = IsDemo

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

        InitEmpTaxes() 'create the detail employee taxes for the registered object
        InitEmperTaxes() 'create the detail employer taxes for the registered object

    End Sub

#End Region

#End Region
#Region " Class Methods "

#Region " Private Shared Sub Init() "

    ''' <summary>
    ''' Identity and rates match the other Illinois entry; only the dates differ. The rates must be
    ''' set before InitWH reads them.
    ''' </summary>
    Private Shared Sub Init()

        mTaxObjId = pbInterfaces2.pbTaxObjId.Illinois
        mTaxObjName = "Illinois"
        mEffectiveDate = ChangeDate("1-1-2012")
        mImplementationDate = ChangeDate("7-11-2011")
        mDeftSupRate = 0.05
        mBonusRate = 0.05
        mBonusRateTip = ""
        InitWH()
        InitOtherTaxes()

    End Sub

#End Region
#Region " Private Shared Sub InitWH() "

    ''' <summary>
    ''' Same build as the other Illinois InitWH; the only result that changes is the Basic Allows
    ''' AssocValue, which comes from mPerAllow, 2050.
    ''' </summary>
    Private Shared Sub InitWH()

        Dim lPrompt As TaxObjects.alteviaPrompt
        Dim lpLevelOne As TaxObjects.alteviaPrompt
        Dim lPickList As TaxObjects.alteviaPickList
        Dim lTaxBracket As TaxObjects.alteviaTaxBracket
        Dim lTaxTable As TaxObjects.alteviaTaxTable

        Dim lTaxDefinition As New TaxObjects.alteviaTaxDefinition
        lTaxDefinition.TaxRateType = pbInterfaces2.pbTaxRateType.FlatPct
        lTaxDefinition.Name = "W/H"
        lTaxDefinition.ReqWholeDollarRound = False
        lTaxDefinition.DeftRate = mDeftSupRate
        lTaxDefinition.PreTaxRec = New TaxObjects.alteviaPreTaxRecognizer(True)
        lTaxDefinition.PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.DedSec125) = True
        lTaxDefinition.PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.DedPens) = True
        lTaxDefinition.TaxTables = New TaxObjects.alteviaTaxTables

        ' The N key again pairs with the Normal code and the Status default N; the single row uses
        ' mDeftSupRate, 0.05.
        lTaxTable = lTaxDefinition.TaxTables.Add("N")
        lTaxBracket = lTaxTable.Add(0, 0, mDeftSupRate)

        Dim lTaxDec As New TaxObjects.alteviaTaxDescription
        lTaxDec.ExcludeCode = pbInterfaces2.pbExclude.StateTax
        lTaxDec.ShortName = "W/H"
        mEmpTaxDecs.Add(lTaxDec)
        lTaxDec.LongName = "Withholding Tax"
        lTaxDec.TaxDefinitions = New TaxObjects.alteviaTaxDefinitions
        lTaxDec.TaxType = pbInterfaces2.pbTaxType.WH
        lTaxDec.TaxDefinitions.Add(lTaxDefinition)

        lPickList = New TaxObjects.alteviaPickList
        lPickList.Add("N", "Normal")
        lPickList.Add("L", "L-Flat %")
        lPickList.Add("X", "Exempt")

        ' Created before the dependent prompts, because they take it through lpLevelOne.
        lPrompt = New TaxObjects.alteviaPrompt
        lpLevelOne = lPrompt
        lPrompt.PickList = lPickList
        lPrompt.Desc = "Status"
        lPrompt.DeftValue = "N"
        lPrompt.Type = pbInterfaces2.pbPromptType.Selection
        lPrompt.ValueType = Altevia.TaxEngine.pbInterfaces2.pbPromptValueType.String1
        lTaxDec.UIPrompts.Add(lPrompt)

        ' AssocValue is 2050 here, and no DeftValue is set.
        lPrompt = New TaxObjects.alteviaPrompt
        lPrompt.Desc = "Basic Allows"
        lPrompt.Type = pbInterfaces2.pbPromptType.Special
        lPrompt.SubType = pbInterfaces2.pbPromptSubType.Allow
        lPrompt.ValueType = Altevia.TaxEngine.pbInterfaces2.pbPromptValueType.IntegerNbr
        lPrompt.AssocValue = mPerAllow
        lPrompt.PromptWhen = pbInterfaces2.pbPromptWhen.AlwaysEnabled
        lPrompt.DependentsOnPrompt = lpLevelOne
        lPrompt.DependentsOnValuesArray = New System.Collections.ArrayList(2)
        lPrompt.DependentsOnValuesArray.Add("X")
        lPrompt.DependentsOnValuesArray.Add("L")
        lTaxDec.UIPrompts.Add(lPrompt)

        lPrompt = New TaxObjects.alteviaPrompt
        lPrompt.Desc = "Added Allows"
        lPrompt.Type = pbInterfaces2.pbPromptType.Special
        lPrompt.SubType = pbInterfaces2.pbPromptSubType.Allow
        lPrompt.ValueType = Altevia.TaxEngine.pbInterfaces2.pbPromptValueType.IntegerNbr
        lPrompt.AssocValue = mDepAllow
        lPrompt.PromptWhen = pbInterfaces2.pbPromptWhen.AlwaysEnabled
        lPrompt.DependentsOnPrompt = lpLevelOne
        lPrompt.DependentsOnValuesArray = New System.Collections.ArrayList(2)
        lPrompt.DependentsOnValuesArray.Add("X")
        lPrompt.DependentsOnValuesArray.Add("L")
        lTaxDec.UIPrompts.Add(lPrompt)

        ' Depends only on the L code and opens at 0.05.
        lPrompt = New TaxObjects.alteviaPrompt
        lPrompt.Desc = "Flat %"
        lPrompt.Type = pbInterfaces2.pbPromptType.TaxRate
        lPrompt.ValueType = pbInterfaces2.pbPromptValueType.Percent
        lPrompt.DeftValue = mDeftSupRate
        lPrompt.PromptWhen = pbInterfaces2.pbPromptWhen.DependentOnPromptAndValue
        lPrompt.DependentsOnPrompt = lpLevelOne
        lPrompt.DependentsOnValuesArray = New System.Collections.ArrayList(1)
        lPrompt.DependentsOnValuesArray.Add("L")
        lTaxDec.UIPrompts.Add(lPrompt)

        lPrompt = New TaxObjects.alteviaPrompt
        lPrompt.Desc = "Added W/H"
        lPrompt.Type = pbInterfaces2.pbPromptType.EmpOnly
        lPrompt.ValueType = pbInterfaces2.pbPromptValueType.Amount
        lPrompt.DeftValue = 0
        lTaxDec.UIPrompts.Add(lPrompt)

    End Sub

#End Region
#Region " Private Shared Sub InitOtherTaxes() "

    ''' <summary>
    ''' Init calls this after InitWH; for this entry it adds nothing.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()

    End Sub

#End Region

#End Region

End Class
