' Builds Pennsylvania's tax catalog once for the type and hands it to each instance. The shared
' constructor calls Init, which sets the identity, dates and rates and then calls InitWH and
' InitOtherTaxes. Those two fill the shared employee and employer description lists with W/H, SUI,
' local earned income and local services taxes. The rates must be set before InitWH reads them,
' and InitWH must run before InitOtherTaxes. The instance constructor copies the shared values
' into the base fields and only then calls the base init methods.
Option Compare Text
#Region "Option Statements"

Option Strict On
Option Explicit On
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

#End Region

Partial Public NotInheritable Class alteviaPA2301 : Inherits alteviaTaxObject

#Region "Member Variables"

    ''' <summary>
    ''' These shared fields hold the catalog that the shared constructor builds once; the instance
    ''' constructor passes the same objects to the base class.
    ''' </summary>
    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    ''' <summary>
    ''' This rate feeds the W/H DeftRate, the single row of the "N" table and the Flat % prompt
    ''' default, so changing it changes all three.
    ''' </summary>
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""

    Private Shared mFedTaxAmtsNeeded As Boolean
    ''' <summary>
    ''' Employee SUI flat rate; on a $1,000 wage it gives 0.0007 × 1000 = $0.70.
    ''' </summary>
    Private Const mUIRate As Double = 0.0007


#End Region

#Region "Constructors"
    ''' <summary>
    ''' A shared constructor runs once, before the type is first used, so every instance sees the
    ''' same catalog however many are created.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub

    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.pbPA
        mTaxObjName = "Pennsylvania"
        mEffectiveDate = ChangeDate("1-1-2023")
        mImplementationDate = ChangeDate("1-1-2023")
        ' Pennsylvania's flat personal income tax rate, 3.07%. It is the only row of the "N" table
        ' and the Flat % default, so it is set before InitWH runs.
        mDeftSupRate = 0.0307
        mBonusRate = 0.0307
        mBonusRateTip = ""
        ' W/H must be employee tax 0, ahead of UI, EIT and LST.
        InitWH()
        InitOtherTaxes()
    End Sub

    Private Shared Sub InitOtherTaxes()
        ' Despite its name, WH here is the SUI definition. It gets a recognizer built with False,
        ' while W/H uses True.
        Dim WH As New alteviaTaxDefinition
        Dim aUsedForTaxTable As alteviaTaxTable
        Dim tbl1 As alteviaTaxTable
        'WithHolding
        WH.TaxTables = New alteviaTaxTables
        WH.Name = "SUI"
        WH.PreTaxRec = New alteviaPreTaxRecognizer(False)
        WH.TaxRateType = pbTaxRateType.pbFlatRateTax
        ' The SUI table has an empty key and one row whose last argument is the rate.
        tbl1 = WH.TaxTables.Add("")
        tbl1.Add(0, 0, mUIRate)

        Dim taxdesc_SUI As New alteviaTaxDescription
        taxdesc_SUI.ExcludeCode = pbExclude.ER_SUI
        taxdesc_SUI.ShortName = "SUI"
        taxdesc_SUI.LongName = "Unemployment Insurance"
        taxdesc_SUI.TaxDefinitions = New alteviaTaxDefinitions
        taxdesc_SUI.TaxDefinitions.Add(WH)
        taxdesc_SUI.TaxType = pbTaxType.pbOtherEntityTax
        ' The same SUI description object goes into both the employee and the employer lists.
        mEmpTaxDecs.Add(taxdesc_SUI)
        mEmperTaxDecs.Add(taxdesc_SUI)

        ' The variable is reused for the local earned income description, which is added only to
        ' the employee list.
        taxdesc_SUI = New alteviaTaxDescription
        taxdesc_SUI.ExcludeCode = pbExclude.PA2301_LEI
        taxdesc_SUI.ShortName = "LEI Tax"
        taxdesc_SUI.LongName = "Local Earned Income Tax"
        taxdesc_SUI.TaxDefinitions = New alteviaTaxDefinitions
        taxdesc_SUI.TaxType = pbTaxType.LST

        Dim localPrmpt As alteviaPrompt
        Dim localPicklist As alteviaPrompt

        localPrmpt = New alteviaPrompt
        ' localPicklist keeps hold of the locality prompt, so the Local % prompt can still depend
        ' on it after localPrmpt is reassigned.
        localPicklist = localPrmpt

        localPrmpt.Desc = taxdesc_SUI.ShortName
        localPrmpt.Type = pbPromptType.pbPickLocality
        localPrmpt.ValueType = pbPromptValueType.TextualString
        ' This default equals the dependency value of the Local % prompt and the name of the
        ' zero-rate definition below, so the three strings must stay in step.
        localPrmpt.DeftValue = "<Other>"
        taxdesc_SUI.UIPrompts.Add(localPrmpt)

        mEmpTaxDecs.Add(taxdesc_SUI)

        'other rate
        localPrmpt = New alteviaPrompt
        localPrmpt.Desc = "Local %"
        localPrmpt.Type = pbPromptType.Percent
        localPrmpt.ValueType = pbPromptValueType.Percent
        localPrmpt.DeftValue = 0
        ' Local % is asked for only while the locality prompt holds "<Other>".
        localPrmpt.PromptWhen = pbPromptWhen.DependentValue
        localPrmpt.DependentsOnPrompt = localPicklist
        localPrmpt.DependentsOnValuesArray = New ArrayList(1)
        localPrmpt.DependentsOnValuesArray.Add("<Other>")
        taxdesc_SUI.UIPrompts.Add(localPrmpt)

        ' One recognizer object is shared by the <Other>, Akron, Pittsburg, Scranton and LST
        ' definitions, so editing it affects all of them. Each Philadelphia definition gets its
        ' own recognizer built with False.
        Dim pretaxrec1 As New alteviaPreTaxRecognizer(True)
        pretaxrec1.RecognizePlan(pbPreTaxType.BasicMed) = False
        Dim aTaxDefinition As alteviaTaxDefinition
        Dim tax1 As alteviaTaxBracket

        'other
        aTaxDefinition = New alteviaTaxDefinition
        aTaxDefinition = New alteviaTaxDefinition
        aUsedForTaxTable = aTaxDefinition.TaxTables.Add("")
        aTaxDefinition.Name = "<Other>"
        aTaxDefinition.PreTaxRec = pretaxrec1
        aTaxDefinition.TaxRateType = pbTaxRateType.pbFlatRateTax
        ' The <Other> table carries a zero rate.
        tax1 = aUsedForTaxTable.Add(0, 0, 0)
        taxdesc_SUI.TaxDefinitions.Add(aTaxDefinition)

        'akron
        aTaxDefinition = New alteviaTaxDefinition
        aTaxDefinition.Name = "Akron"
        aTaxDefinition.PreTaxRec = pretaxrec1
        aTaxDefinition.TaxRateType = pbTaxRateType.pbFlatRateTax
        aUsedForTaxTable = aTaxDefinition.TaxTables.Add("")
        ' At 2%, a $1,000 wage gives $20.
        tax1 = aUsedForTaxTable.Add(0, 0, 0.02)
        taxdesc_SUI.TaxDefinitions.Add(aTaxDefinition)

        'Philadelphia(R)
        aTaxDefinition = New alteviaTaxDefinition
        aTaxDefinition.Name = "Philadelphia(R)"
        aTaxDefinition.PreTaxRec = New alteviaPreTaxRecognizer(False)
        aTaxDefinition.TaxRateType = pbTaxRateType.pbFlatRateTax
        aUsedForTaxTable = aTaxDefinition.TaxTables.Add("")
        ' Resident and non-resident rates differ: on $1,000, 3.75% gives $37.50 while 3.44% below
        ' gives $34.40.
        tax1 = aUsedForTaxTable.Add(0, 0, 0.0375)
        taxdesc_SUI.TaxDefinitions.Add(aTaxDefinition)

        'Philadelphia(NR)
        aTaxDefinition = New alteviaTaxDefinition
        aTaxDefinition.Name = "Philadelphia(NR)"
        aTaxDefinition.PreTaxRec = New alteviaPreTaxRecognizer(False)
        aTaxDefinition.TaxRateType = pbTaxRateType.pbFlatRateTax
        aUsedForTaxTable = aTaxDefinition.TaxTables.Add("")
        tax1 = aUsedForTaxTable.Add(0, 0, 0.0344)
        taxdesc_SUI.TaxDefinitions.Add(aTaxDefinition)

        'Pittsburg
        aTaxDefinition = New alteviaTaxDefinition
        aTaxDefinition.Name = "Pittsburg"
        aTaxDefinition.PreTaxRec = pretaxrec1
        aTaxDefinition.TaxRateType = pbTaxRateType.pbFlatRateTax
        aUsedForTaxTable = aTaxDefinition.TaxTables.Add("")
        tax1 = aUsedForTaxTable.Add(0, 0, 0.03)
        taxdesc_SUI.TaxDefinitions.Add(aTaxDefinition)

        'Scranton(R)
        aTaxDefinition = New alteviaTaxDefinition
        aTaxDefinition.Name = "Scranton(R)"
        aTaxDefinition.PreTaxRec = pretaxrec1
        aTaxDefinition.TaxRateType = pbTaxRateType.pbFlatRateTax
        aUsedForTaxTable = aTaxDefinition.TaxTables.Add("")
        tax1 = aUsedForTaxTable.Add(0, 0, 0.034)
        taxdesc_SUI.TaxDefinitions.Add(aTaxDefinition)

        'Scranton(NR)
        aTaxDefinition = New alteviaTaxDefinition
        aTaxDefinition.Name = "Scranton(NR)"
        aTaxDefinition.PreTaxRec = pretaxrec1
        aTaxDefinition.TaxRateType = pbTaxRateType.pbFlatRateTax
        aUsedForTaxTable = aTaxDefinition.TaxTables.Add("")
        tax1 = aUsedForTaxTable.Add(0, 0, 0.01)
        taxdesc_SUI.TaxDefinitions.Add(aTaxDefinition)

        ' The local services description is added only to the employee list, and its prompt takes
        ' a dollar amount with two decimals.
        taxdesc_SUI = New alteviaTaxDescription
        taxdesc_SUI.ExcludeCode = pbExclude.PA2301_LSVT
        taxdesc_SUI.ShortName = "LocServTx"
        taxdesc_SUI.LongName = "Local Services Tax"
        taxdesc_SUI.TaxDefinitions = New alteviaTaxDefinitions
        taxdesc_SUI.TaxType = pbTaxType.Local
        localPrmpt = New alteviaPrompt
        localPrmpt.Desc = "LST $ Amount"
        localPrmpt.Type = pbPromptType.Amount
        localPrmpt.ValueType = pbPromptValueType.Numeric2Digit
        localPrmpt.DeftValue = 0
        taxdesc_SUI.UIPrompts.Add(localPrmpt)
        mEmpTaxDecs.Add(taxdesc_SUI)


        aTaxDefinition = New alteviaTaxDefinition
        aUsedForTaxTable = aTaxDefinition.TaxTables.Add("")
        aTaxDefinition.Name = ""
        aTaxDefinition.PreTaxRec = pretaxrec1
        ' This definition uses FlatAmount rather than a percentage rate, with a zero table row and
        ' an empty name.
        aTaxDefinition.TaxRateType = pbTaxRateType.FlatAmount
        tax1 = aUsedForTaxTable.Add(0, 0, 0)
        taxdesc_SUI.TaxDefinitions.Add(aTaxDefinition)

    End Sub

    ''' <summary>
    ''' Builds the W/H description with its single flat-rate definition, its status pick list and
    ''' its dependent prompts.
    ''' </summary>
    Private Shared Sub InitWH()

        Dim pprompt As alteviaPrompt
        Dim pstatus As alteviaPrompt
        Dim WH As New alteviaTaxDefinition
        Dim psl As alteviaPickList
        Dim pd As alteviaTaxDescription
        Dim aUsedForTaxTable As alteviaTaxTable

        'WithHolding
        WH.TaxRateType = pbTaxRateType.pbFlatRateTax
        WH.Name = "W/H"
        WH.ReqWholeDollarRound = False
        ' With the default rate, a $1,000 taxable wage gives 0.0307 × 1000 = $30.70.
        WH.DeftRate = mDeftSupRate
        WH.PreTaxRec = New alteviaPreTaxRecognizer(True)
        ' BasicMed (the 401(k) plan, taxable for PA) is not recognized, while section 125 and HSA
        ' plans are. BasicMed is likewise off in pretaxrec1.
        WH.PreTaxRec.RecognizePlan(pbPreTaxType.BasicMed) = False
        WH.PreTaxRec.RecognizePlan(pbPreTaxType.ContribMed) = True
        WH.PreTaxRec.RecognizePlan(pbPreTaxType.PlanHSA) = True

        ' The table key "N" matches the "N" pick-list code and the status default.
        aUsedForTaxTable = WH.TaxTables.Add("N")
        aUsedForTaxTable.Add(0, 0, mDeftSupRate)

        pd = New alteviaTaxDescription
        pd.ExcludeCode = pbExclude.EE_FITWH
        pd.ShortName = "W/H"
        mEmpTaxDecs.Add(pd)
        pd.LongName = "Withholding Tax"
        pd.TaxDefinitions = New alteviaTaxDefinitions
        pd.TaxType = pbTaxType.Federal


        pd.TaxDefinitions.Add(WH)
        psl = New alteviaPickList
        ' There are three status codes; the Flat % prompt below depends only on "L".
        psl.Add("N", "Normal")
        psl.Add("L", "% of Gross")
        psl.Add("X", "Exempt")

        pstatus = New alteviaPrompt
        pstatus.PickList = psl

        pstatus.Desc = "Status"
        pstatus.Type = pbPromptType.Status
        pstatus.ValueType = pbPromptValueType.TextualString
        pstatus.DeftValue = "N"
        pd.UIPrompts.Add(pstatus)

        pprompt = New alteviaPrompt
        pprompt.Desc = "Flat %"
        pprompt.Type = pbPromptType.Rate
        pprompt.ValueType = pbPromptValueType.Percent
        pprompt.DeftValue = mDeftSupRate
        pprompt.PromptWhen = pbPromptWhen.DependentValue
        pprompt.DependentsOnPrompt = pstatus
        pprompt.DependentsOnValuesArray = New ArrayList(1)
        pprompt.DependentsOnValuesArray.Add("L")
        pd.UIPrompts.Add(pprompt)

        ' No PromptWhen is set on Added W/H, unlike Flat %, which depends on the status.
        pprompt = New alteviaPrompt
        pprompt.Desc = "Added W/H"
        pprompt.Type = pbPromptType.Balance
        pprompt.ValueType = pbPromptValueType.Numeric2Digit
        pprompt.DeftValue = 0
        pd.UIPrompts.Add(pprompt)


    End Sub

    ''' <summary>
    ''' Each instance takes the demo flag, starts with demo status "N" and gets the shared catalog
    ''' values.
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

        ' These set the form and guide names and their links for this state.
        mW4Name = "W-4"
        mW4Link = "http://www.irs.gov/pub/irs-pdf/fw4.pdf"
        mTaxGuideLink = "http://www.revenue.state.pa.us/portal/server.pt/document/635908/rev-415_pdf"
        mTaxGuideName = "Employer's Guide"

        ' The base init calls come last, after every base field they could read has been set.
        MyBase.InitEmpTaxes()
        MyBase.InitEmperTaxes()
    End Sub
#End Region
End Class
