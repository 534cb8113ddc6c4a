Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2

''' <summary>
''' Washington, DC Tax Object: alteviaDC
''' </summary>
''' <remarks>
''' 
''' ********* Use CTRL+M+P to collapse all methods *********
''' </remarks>
Partial Public NotInheritable Class alteviaDC2401
    Inherits alteviaTaxObject

    'As alteviaTaxObjects, constructor and variables are Friended
    ''' <summary>Use in House Brain Unit Tests Only</summary>
    ''' <remarks></remarks>
    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo

        'TaxObjData from the Base object
        MyBase.mImplementationDate = mImplementationDate    'readonly data
        ' The shared constructor has always finished before this line runs, so these fields
        ' receive the fully built shared data rather than empty defaults.
        MyBase.mTaxObjId = mTaxObjId                       'readonly data
        MyBase.mTaxObjName = mTaxObjName                   'readonly data
        MyBase.mEffectiveDate = mEffectiveDate             'readonly data

        MyBase.mEmpTaxDecs = mEmpTaxDecs                   'readonly data
        MyBase.mEmperTaxDecs = mEmperTaxDecs               'readonly data

        MyBase.mDeftSupRate = mDeftSupRate                 'readonly data
        MyBase.mBonusRate = mBonusRate                     'readonly data
        MyBase.mBonusRateTip = mBonusRateTip               'readonly data
        mW4Link = "http://www.census.gov/hrd/www/new_emp/d4.pdf"
        mW4Name = "D-4"
        mTaxGuideLink = "https://otr.cfo.dc.gov/sites/default/files/dc/sites/otr/publication/attachments/2018_FR-230_12.8.17.pdf"
        mTaxGuideName = "FR-230"

        'All public instances end with a call to InitEmpTaxes
        InitEmpTaxes()
        InitEmperTaxes()
    End Sub

#Region "Private Objects and Methods supporting Public Empr and Empe taxes"
    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date       'Effective Date of this Tax Object data
    Private Shared mImplementationDate As Date  'Date this Tax Object data was developed in Production

    'Tax Objects should have at least one EmperTax
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    Private Const mStdAllow As Double = 4150.0

    ''' <summary></summary>
    ''' <remarks>Override any pre-set values, define Tax Object specific data and call InitEmpTaxes and IniEmperTaxes</remarks>
    Shared Sub New()
        ' Shared constructor: it runs once, before the first instance is created or any shared
        ' member is read. The tables below are therefore built one time and reused by every
        ' instance. An exception thrown here leaves the class unusable for the rest of the
        ' application domain.
        Init()
    End Sub

    Private Shared Sub Init()
        'TaxObjData
        mTaxObjId = pbTaxObjId.pbDC
        mTaxObjName = "Dist of Columbia"
        mEffectiveDate = DateChange.ChangeDate("1-1-2024")
        mImplementationDate = DateChange.ChangeDate("1-1-2024")

        ' InitWH runs first, so W/H is the first entry in mEmpTaxDecs.
        InitWH()
        InitOtherTaxes()
    End Sub

    Private Shared Sub InitOtherTaxes()

    End Sub

#End Region

#Region "Private Objects and Methods supporting Public Empr TaxMethods"

    ''' <summary>Init applicable to Tax Object W/H Tax only</summary>
    ''' <remarks>Common W/H Tax for all Tax Objects</remarks>
    Private Shared Sub InitWH()
        'Prompts
        Dim tPrompt, tPrompt1 As alteviaPrompt
        Dim tPickList As alteviaPickList
        'withholding
        Dim tTaxDefinition As alteviaTaxDefinition
        Dim tTaxBracket As alteviaTaxBracket
        Dim tSupTaxTable As alteviaTaxTable

        'Withholding
        'This portion is an actual tax computation
        tTaxDefinition = New alteviaTaxDefinition
        tTaxDefinition.TaxRateType = pbTaxRateType.Bracket
        tTaxDefinition.Name = "W/H"
        tTaxDefinition.ReqWholeDollarRound = False 'Default True
        tTaxDefinition.DeftRate = mDeftSupRate 'Deft = Default
        tTaxDefinition.PreTaxRec = New alteviaPreTaxRecognizer(True)

        '*******************************************************************************************
        '* Pre Tax Deductions for DC Income Tax
        'The following pre tax plans must be recognized:
        '-Section 125 Cafeteria Plan; Regulated Benefits
        '-Section 501(c)(3) & (18)(403)(b) Deferred Compensation Retirement Plan
        '-Section 401(k) plan
        tTaxDefinition.PreTaxRec.RecognizePlan(pbPreTaxType.Sec125Reg) = True
        tTaxDefinition.PreTaxRec.RecognizePlan(pbPreTaxType.Sec12503b) = True
        tTaxDefinition.PreTaxRec.RecognizePlan(pbPreTaxType.Plan401k) = True

        '*******************************************************************************************
        'use Married rates for the single rates
        '*******************************************************************************************
        tSupTaxTable = tTaxDefinition.TaxTables.Add("S")
        ' Rows run from the highest floor down. The second value is the tax already
        ' accumulated at that floor: 400 + (40000 - 10000) × 0.06 = 2200, then 2200 + 20000 ×
        ' 0.065 = 3500. Changing any rate means recomputing every base above it. Taxable wages
        ' of 50000 would give 2200 + 10000 × 0.065 = 2850.
        tTaxBracket = tSupTaxTable.Add(1000000.0, 91525, 0.1075)
        tTaxBracket = tSupTaxTable.Add(500000.0, 42775, 0.0975)
        tTaxBracket = tSupTaxTable.Add(250000.0, 19650, 0.0925)
        tTaxBracket = tSupTaxTable.Add(60000.0, 3500.0, 0.085)
        tTaxBracket = tSupTaxTable.Add(40000.0, 2200.0, 0.065)
        tTaxBracket = tSupTaxTable.Add(10000.0, 400.0, 0.06)
        tTaxBracket = tSupTaxTable.Add(0.0, 0, 0.04)

        ' Must stay identical to table S row for row. Changing one table without the other
        ' makes S and M withhold different amounts.
        tSupTaxTable = tTaxDefinition.TaxTables.Add("M")
        tTaxBracket = tSupTaxTable.Add(1000000.0, 91525, 0.1075)
        tTaxBracket = tSupTaxTable.Add(500000.0, 42775, 0.0975)
        tTaxBracket = tSupTaxTable.Add(250000.0, 19650, 0.0925)
        tTaxBracket = tSupTaxTable.Add(60000.0, 3500.0, 0.085)
        tTaxBracket = tSupTaxTable.Add(40000.0, 2200.0, 0.065)
        tTaxBracket = tSupTaxTable.Add(10000.0, 400.0, 0.06)
        tTaxBracket = tSupTaxTable.Add(0.0, 0, 0.04)

        Dim tTaxDescription As New alteviaTaxDescription

        tTaxDescription.ExcludeCode = pbExclude.TaxTaxRate
        tTaxDescription.ShortName = "W/H"
        mEmpTaxDecs.Add(tTaxDescription)

        tTaxDescription.LongName = "Withholding Tax"
        'Add the tTaxDefinition to the tTaxDescription
        tTaxDescription.TaxDefinitions = New alteviaTaxDefinitions
        tTaxDescription.TaxType = pbTaxType.Sue
        tTaxDescription.TaxDefinitions.Add(tTaxDefinition)

        'Prompts assigned to the tTaxDescription
        'Status. This does not show all the Picklist options available
        tPickList = New alteviaPickList       'Picklists are used for User Selection, added to Prompt below
        tPickList.Add("S", "Single")
        tPickList.Add("M", "Married")
        tPickList.Add("L", "L-Flat %")
        tPickList.Add("X", "Exempt")

        tPrompt1 = New alteviaPrompt
        tPrompt1.PickList = tPickList
        tPrompt1.Desc = "Status"
        tPrompt1.Type = pbPromptType.Status
        tPrompt1.ValueType = pbPromptValueType.String
        ' Must be one of the pick list keys added above.
        tPrompt1.DeftValue = "M"
        tTaxDescription.UIPrompts.Add(tPrompt1)

        tPrompt = New alteviaPrompt
        tPrompt = New alteviaPrompt
        tPrompt.Desc = "Flat %"
        tPrompt.Type = pbPromptType.Rate
        tPrompt.ValueType = pbPromptValueType.Double
        ' DeftRate above and this prompt default both read mDeftSupRate, so they always start
        ' from the same value.
        tPrompt.DeftValue = mDeftSupRate
        tPrompt.PromptWhen = pbPromptWhen.Immediately
        tPrompt.DependentsOnPrompt = tPrompt1
        tPrompt.DependentsOnValuesArray = New ArrayList(1)
        ' This value is compared with a pick list key of tPrompt1, which ties Flat % to status
        ' L. Renaming that key breaks the link.
        tPrompt.DependentsOnValuesArray.Add("L")
        tTaxDescription.UIPrompts.Add(tPrompt)


        'prompt2
        tPrompt = New alteviaPrompt
        tPrompt.Desc = "Added W/H"
        tPrompt.Type = pbPromptType.Money
        tPrompt.ValueType = pbPromptValueType.Money
        tPrompt.DeftValue = 0
        tTaxDescription.UIPrompts.Add(tPrompt)

    End Sub

#End Region

End Class
