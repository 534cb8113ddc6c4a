Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2

''' <summary>
''' Delaware, DE Tax Object: alteviaDE1401
''' </summary>
''' <remarks>
''' Effective Date: 1/1/2015
''' 
''' ********* Use CTRL+M+P to collapse all methods *********
''' </remarks>
Public NotInheritable Class alteviaDE1401
    Inherits alteviaTaxObject

    'As alteviaTaxObjects, constructor and variables are Friended
    ''' <summary>Use in House Brain Unit Tests Only</summary>
    ''' <remarks></remarks>
    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo

        'TaxObjData from the Base object
        MyBase.mImplementationDate = mImplementationDate    'readonly data
        ' The shared constructor has already run, so these fields get the values that Init
        ' set.
        MyBase.mTaxObjId = mTaxObjId                       'readonly data
        MyBase.mTaxObjName = mTaxObjName                   'readonly data
        MyBase.mEffectiveDate = mEffectiveDate             'readonly data

        MyBase.mEmpTaxDecs = mEmpTaxDecs                   'readonly data
        MyBase.mEmperTaxDecs = mEmperTaxDecs               'readonly data

        MyBase.mDeftSupRate = mDeftSupRate                 'readonly data
        MyBase.mBonusRate = mBonusRate                     'readonly data
        MyBase.mBonusRateTip = mBonusRateTip               'readonly data
        mW4Link = "http://revenue.delaware.gov/services/current_bt/12_WithholdingWorksheet_Resident.pdf"
        mW4Name = "SD/W-4A"
        mTaxGuideLink = "http://revenue.delaware.gov/services/WITBk.shtml"
        mTaxGuideName = "Employer's Guide"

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
    'Exemption allowance
    Private Const mStdAllow As Double = 110.0

    ''' <summary></summary>
    ''' <remarks>Override any pre-set values, define Tax Object specific data and call InitEmpTaxes and IniEmperTaxes</remarks>
    Shared Sub New()
        ' Runs once before first use. Init must leave mEmpTaxDecs complete, because every
        ' instance copies it from here.
        Init()
    End Sub

    Private Shared Sub Init()
        'TaxObjData
        mTaxObjId = pbTaxObjId.alteviaDE
        mTaxObjName = "Delaware"
        mEffectiveDate = DateChange.ChangeDate("1-1-2015")
        mImplementationDate = DateChange.ChangeDate("1-1-2015")
        ' Must be assigned before InitWH runs, since InitWH copies it into DeftRate and into
        ' the Flat % prompt default.
        mDeftSupRate = 0.0
        mBonusRate = 0.0
        mBonusRateTip = ""

        ' InitWH runs first, so W/H is the first entry in mEmpTaxDecs and Wilmington the
        ' second.
        InitWH()
        InitOtherTaxes()
    End Sub

    Private Shared Sub InitOtherTaxes()
        'used for Wilmington Tax effective 10/1/13
        Dim aTT As alteviaTaxTable
        Dim aTD As alteviaTaxDescription
        Dim atax As alteviaTaxDefinition
        Dim aPrompt As alteviaPrompt           'This object is used to add UI Prompts to alteviaTaxDescriptions
        Dim aBracket As alteviaTaxBracket

        aTD = New alteviaTaxDescription
        aTD.ExcludeCode = pbExclude.Wilmington
        aTD.ShortName = "Wilmington Tax"
        aTD.LongName = "Wilmington Earned Income Tax"
        aTD.TaxDefinitions = New alteviaTaxDefinitions
        aTD.TaxType = pbTaxType.pbLocalTax

        'add prompts
        aPrompt = New alteviaPrompt
        aPrompt.Desc = aTD.ShortName
        aPrompt.Type = pbPromptType.pbYesNo
        aPrompt.ValueType = pbPromptValueType.Logical
        aPrompt.DeftValue = False

        aTD.UIPrompts.Add(aPrompt)

        mEmpTaxDecs.Add(aTD)

        atax = New alteviaTaxDefinition
        atax.TaxTables = New alteviaTaxTables
        ' Empty key: the flat tax has a single table, unlike W/H, which picks table N through
        ' the status pick list.
        aTT = atax.TaxTables.Add("")
        atax.Name = "Yes"
        atax.PreTaxRec = New alteviaPreTaxRecognizer(True)
        ' Sec12503b is recognized for W/H but switched off here, so those deductions still
        ' count as wages for the Wilmington tax.
        atax.PreTaxRec.RecognizePlan(pbPreTaxType.Sec12503b) = False
        atax.TaxRateType = pbTaxRateType.Flat

        ' Flat 1.25% starting at zero, with no base amount. Taxable wages of 2000 give 2000 ×
        ' 0.0125 = 25.
        aBracket = aTT.Add(0, 0, 0.0125)
        aTD.TaxDefinitions.Add(atax)

    End Sub

#End Region

#Region "Private Objects and Methods supporting Public Empr TaxMethods"

    Private Shared Sub InitWH()
        'Prompts
        Dim aPrompt1 As alteviaPrompt, aPrompt As alteviaPrompt
        Dim tPickList As alteviaPickList
        'withholding
        Dim aTaxDef As alteviaTaxDefinition
        Dim aTaxBracket As alteviaTaxBracket
        Dim aTaxTable As alteviaTaxTable

        'Withholding
        'This portion is an actual tax computation
        aTaxDef = New alteviaTaxDefinition
        aTaxDef.TaxRateType = pbTaxRateType.Bracket
        aTaxDef.Name = "W/H"
        aTaxDef.ReqWholeDollarRound = False 'Default True
        aTaxDef.DeftRate = mDeftSupRate 'Deft = Default
        aTaxDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
        'Section 125 Cafeteria Plan; Regulated Benefits
        aTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.Sec125Reg) = True
        'Section 12503b (128 Pre-Tax Parking) Services
        aTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.Sec12503b) = True
        'Section 401k
        aTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.Plan401k) = True
        'IRC 132(f) Qualified Trans bought by the employer
        aTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.Sec132) = True
        aTaxDef.TaxTables = New alteviaTaxTables
        '*******************************************************************************************
        aTaxTable = aTaxDef.TaxTables.Add("N")

        ' Bases are cumulative: 261 + 10000 × 0.048 = 741, and 1001 + 35000 × 0.0555 = 2943.5.
        ' Taxable wages of 30000 would give 1001 + 5000 × 0.0555 = 1278.5. A changed rate
        ' means recomputing every base above it.
        aTaxBracket = aTaxTable.Add(60000, 2943.5, 0.066)
        aTaxBracket = aTaxTable.Add(25000, 1001, 0.0555)
        aTaxBracket = aTaxTable.Add(20000, 741, 0.052)
        aTaxBracket = aTaxTable.Add(10000, 261, 0.048)
        aTaxBracket = aTaxTable.Add(5000, 66, 0.039)
        aTaxBracket = aTaxTable.Add(2000, 0, 0.022)
        ' The first 2000 is taxed at zero. That is why the 5000 base is only (5000 - 2000) ×
        ' 0.022 = 66 and not 5000 × 0.022.
        aTaxBracket = aTaxTable.Add(0, 0, 0)


        Dim tTaxDescription As New alteviaTaxDescription

        tTaxDescription.ExcludeCode = pbExclude.TaxTaxRate
        tTaxDescription.ShortName = "W/H"
        mEmpTaxDecs.Add(tTaxDescription)

        tTaxDescription.LongName = "Withholding Tax"
        'Add the tTaxDefinition to the tTaxDescription
        tTaxDescription.TaxDefinitions = New alteviaTaxDefinitions
        tTaxDescription.TaxType = pbTaxType.Sue
        tTaxDescription.TaxDefinitions.Add(aTaxDef)

        'Prompts assigned to the tTaxDescription
        'Status. This does not show all the Picklist options available
        tPickList = New alteviaPickList       'Picklists are used for User Selection, added to Prompt below
        ' The fourth value must equal the key N of the only table added above. The amount is
        ' 3250 for S and M1 and doubles to 6500 for M2. L and X carry neither an amount nor a
        ' table.
        tPickList.Add("S", "Single", 3250.0, "N")
        tPickList.Add("M1", "Married; Seperate Return", 3250.0, "N")
        tPickList.Add("M2", "Married; Joint Return", 6500.0, "N")
        tPickList.Add("L", "L-Flat %")
        tPickList.Add("X", "Exempt")

        aPrompt1 = New alteviaPrompt
        aPrompt1.PickList = tPickList
        aPrompt1.Desc = "Status"
        aPrompt1.Type = pbPromptType.Status
        aPrompt1.ValueType = pbPromptValueType.String
        ' Must be one of the pick list keys above.
        aPrompt1.DeftValue = "M2"
        tTaxDescription.UIPrompts.Add(aPrompt1)

        'Exempt Allow (was Std Allow)
        aPrompt = New alteviaPrompt
        aPrompt.Desc = "Exemptions"
        aPrompt.Type = pbPromptType.pbAllowance
        aPrompt.SubType = pbPromptSubType.pbPostTaxQuantity
        aPrompt.ValueType = pbPromptValueType.Allow
        aPrompt.DeftValue = 0
        ' Each exemption is tied to the 110 held in mStdAllow. Changing that constant changes
        ' the value behind every exemption entered.
        aPrompt.AssocValue = mStdAllow
        aPrompt.PromptWhen = pbPromptWhen.ImmediatelyIfZero
        aPrompt.DependentsOnPrompt = aPrompt1
        aPrompt.DependentsOnValuesArray = New ArrayList(2)
        ' These are pick list keys of aPrompt1. Renaming X or L there requires the same change
        ' here and in the Flat % prompt below.
        aPrompt.DependentsOnValuesArray.Add("X")
        aPrompt.DependentsOnValuesArray.Add("L")
        tTaxDescription.UIPrompts.Add(aPrompt)

        'prompt1
        aPrompt = New alteviaPrompt
        aPrompt.Desc = "Flat %"
        aPrompt.Type = pbPromptType.Rate
        aPrompt.ValueType = pbPromptValueType.Double
        aPrompt.DeftValue = mDeftSupRate
        aPrompt.PromptWhen = pbPromptWhen.Immediately
        aPrompt.DependentsOnPrompt = aPrompt1
        aPrompt.DependentsOnValuesArray = New ArrayList(1)
        aPrompt.DependentsOnValuesArray.Add("L")
        tTaxDescription.UIPrompts.Add(aPrompt)

        'prompt2
        aPrompt = New alteviaPrompt
        aPrompt.Desc = "Added W/H"
        aPrompt.Type = pbPromptType.Money
        aPrompt.ValueType = pbPromptValueType.Money
        aPrompt.DeftValue = 0
        tTaxDescription.UIPrompts.Add(aPrompt)

    End Sub

#End Region


End Class
