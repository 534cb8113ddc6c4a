Option Compare Text

#Region " Imports "

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects
Imports pb = Altevia.TaxEngine.pbInterfaces2

#End Region

#Region "Mississippi 2003"

''' <summary>
''' Mississippi withholding: a three-band bracket table and status prompts. The class has no
''' overrides, so the base-class pre-tax steps apply unchanged.
''' </summary>
Public NotInheritable Class alteviaMS0301
    Inherits alteviaTaxObject

#Region " Variables, Routines and Members "

    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date

    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions()
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions()

    Private Shared mDeftSupRate As Double   'default supplemental rate
    Private Shared mBonusRate As Double 'bonus rate... (some states have 2, 1 for owners, and another for others.)
    Private Shared mBonusRateTip As String = ""
    Private Shared mFedTaxAmtsNeeded As Boolean

    Shared Sub New()
        Init()
    End Sub
    Private Shared Sub Init()
        '
        ' Basic properties of MS object
        '
        mTaxObjId = pbTaxObjId.MS
        mTaxObjName = "Mississippi"
        mEffectiveDate = ChangeDate("1-1-2003")
        mImplementationDate = ChangeDate("1-1-2003")
        ' A zero rate makes both the bonus rate and the Flat % prompt default 0.
        mDeftSupRate = 0.0
        mBonusRate = mDeftSupRate
        mFedTaxAmtsNeeded = True
        '
        ' Sub routines which add most of the taxes.
        '
        InitWH()
        ' InitOtherTaxes adds nothing, so mEmpTaxDecs holds only the W/H description.
        InitOtherTaxes()


    End Sub

    Private Shared Sub InitWH()
        '-----------------------------------
        ' Add W/H definition 
        '-----------------------------------
        Dim wh As New alteviaTaxDefinition()
        wh.TaxRateType = pbTaxRateType.ntBracket
        wh.Name = "W/H"
        wh.ReqWholeDollarRound = True
        wh.DeftRate = mDeftSupRate
        wh.PreTaxRec = New alteviaPreTaxRecognizer(True)
        ' N = Table....table type must match Withholding.Tables collection key.
        'Table fields = Min Earnings, movement amount, and then brackets.
        Dim tbl As alteviaTaxTable = wh.TaxTables.Add("N")
        Dim bkt As alteviaTaxBracket
        ' Rows run from the highest minimum down, in 5,000-wide bands. Each base is the band below
        ' it plus that band's rate times 5,000: 0.03 x 5,000 = 150, then 150 + 0.04 x 5,000 = 350.
        ' Changing a rate means recomputing the bases above it.
        bkt = tbl.Add(10000.0, 350.0, 0.05) 'note that you do *not* subtract the dollar amount out of the bracket 
        bkt = tbl.Add(5000.0, 150.0, 0.04) 'note that you do *not* subtract the dollar amount out of the bracket 
        bkt = tbl.Add(0.0, 0.0, 0.03)


        ' Add to the WH list of tax definitions
        '-----------------------------------------
        Dim alteviaTD As New alteviaTaxDescription()
        alteviaTD.ExcludeCode = pb.pbExclude.ntCreditOther
        alteviaTD.ShortName = "W/H"
        mEmpTaxDecs.Add(alteviaTD)

        alteviaTD.LongName = "Withholding Tax"
        alteviaTD.TaxDefinitions = New alteviaTaxDefinitions()
        alteviaTD.TaxType = pbTaxType.ntWH
        alteviaTD.TaxDefinitions.Add(wh)
        '-----------------------------------


        ' Add the UI prompts
        '-----------------------------------

        'Create the picklist used to retrieve necessary values for this bracket type
        Dim MaritalStatus As New alteviaPickList
        ' M1 carries twice the S amount (2 x 2,300 = 4,600), and M2 the same as S. The X and L
        ' codes must match the DependentsOnValuesArray entries below.
        MaritalStatus.Add("S", "Single Exemption", 2300.0, "N")
        MaritalStatus.Add("M1", "Married, 1 Working", 4600.0, "N")
        MaritalStatus.Add("M2", "Married, 2 Working", 2300.0, "N")
        MaritalStatus.Add("H", "Head-of-Household", 3400.0, "N")
        MaritalStatus.Add("L", "L-Flat %")
        MaritalStatus.Add("X", "Exempt")

        Dim prStatus As New alteviaPrompt
        prStatus.PickList = MaritalStatus
        prStatus.Desc = "Status"
        prStatus.Type = pbPromptType.ntCombo
        prStatus.ValueType = pbPromptValueType.ntString
        ' The default must be one of the picklist codes above.
        prStatus.DeftValue = "M2"
        alteviaTD.UIPrompts.Add(prStatus)

        '1. X = exempt, and the exempt amount is zero.

        Dim pr As New alteviaPrompt
        pr.Desc = "Exempt Amount"
        pr.Type = pbPromptType.ntText
        pr.SubType = pbPromptSubType.ntDollarAmt
        pr.ValueType = pbPromptValueType.ntDecimal
        pr.AssocValue = 0
        pr.PromptWhen = pbPromptWhen.ntPromptIsDisabled
        pr.DependentsOnPrompt = prStatus
        ' Exempt Amount is tied to the X and L codes, and Flat % below only to L.
        pr.DependentsOnValuesArray = New ArrayList(2)
        pr.DependentsOnValuesArray.Add("X")
        pr.DependentsOnValuesArray.Add("L")
        alteviaTD.UIPrompts.Add(pr)


        pr = New alteviaPrompt
        pr.Desc = "Flat %"
        pr.Type = pbPromptType.ntPercentTextBox
        pr.ValueType = pbPromptValueType.ntDoublePct
        pr.DeftValue = mDeftSupRate
        'only used for fast way, so prompt is always read only (no need for flag set.)
        pr.PromptWhen = pbPromptWhen.ntPromptIsReadOnly
        pr.DependentsOnPrompt = prStatus
        pr.DependentsOnValuesArray = New ArrayList(1)
        pr.DependentsOnValuesArray.Add("L")
        alteviaTD.UIPrompts.Add(pr)


        'Here, the prompt summarizes the added tax amount for the employee on the input form
        pr = New alteviaPrompt
        pr.Desc = "Added W/H"
        'UI Type
        pr.Type = pbPromptType.ntCurrencyTextBox
        'DataType
        pr.ValueType = pbPromptValueType.ntDecimal
        pr.DeftValue = 0
        'add the prompt to the UIPrompt Array
        alteviaTD.UIPrompts.Add(pr)

    End Sub
    Private Shared Sub InitOtherTaxes()

    End Sub
    Friend Sub New(ByVal IsDemo As Boolean)
        '
        ' All this routine does is initialize some properties...
        '
        mIsDemo = IsDemo

        MyBase.mImplementationDate = alteviaMS0301.mImplementationDate
        '
        ' Basic properties of MS object
        '
        MyBase.mTaxObjId = alteviaMS0301.mTaxObjId
        MyBase.mTaxObjName = alteviaMS0301.mTaxObjName
        MyBase.mEffectiveDate = alteviaMS0301.mEffectiveDate
        '
        'Add all EMP tax descriptions to the object
        '
        MyBase.mEmpTaxDecs = alteviaMS0301.mEmpTaxDecs
        '
        'Add all EMPER tax descriptions to the object
        '
        MyBase.mEmperTaxDecs = alteviaMS0301.mEmperTaxDecs
        MyBase.mDeftSupRate = alteviaMS0301.mDeftSupRate
        MyBase.mBonusRate = alteviaMS0301.mBonusRate
        MyBase.mBonusRateTip = alteviaMS0301.mBonusRateTip
        MyBase.mFedTaxAmtsNeeded = alteviaMS0301.mFedTaxAmtsNeeded
        '
        'Initialize additional routines... This way, you 
        'can use constants that depend on the above.
        mW4Link = "http://www.dor.ms.gov/docs/WH_89350_2012.pdf"
        mW4Name = "Form 89-350"

        mTaxGuideLink = "http://www.dor.ms.gov/taxareas/withhold/main.html"
        mTaxGuideName = "Witholding Information"

        '------------------------------------------------
        InitEmpTaxes()
        InitEmperTaxes()

    End Sub


#End Region

#Region " Overridable Implementations "


#End Region

End Class

#End Region
