' Sets up the New Jersey catalog entry: a table-based withholding tax and a capped SDI tax, both
' held as employee descriptions. The shared constructor builds them once in shared fields,
' withholding first and SDI second. Each instance constructor copies those fields into the
' alteviaTaxObject base. With no TaxCalc override, the calculation is entirely the base class's,
' driven by the tables and prompts set here.
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

Public NotInheritable Class alteviaNJ1201
    Inherits alteviaTaxObject

#Region "                Private Constants/Variables"

    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    ''' <summary>
    ''' The SDI rate is used both in the lower row of the SDI table and as the default of the
    ''' UnEmp/DI prompt.
    ''' </summary>
    Private Const mSdiRate As Double = 0.00705
    Private Const mMaxSdiWages As Double = 30300
    ''' <summary>
    ''' Equals mMaxSdiWages * mSdiRate (30300 * 0.00705 = 213.615); changing the rate or the cap
    ''' means recalculating this value.
    ''' </summary>
    Private Const mMaxSdiTax As Double = 213.615
    ''' <summary>
    ''' Used only as the AssocValue of the Exemptions prompt; no code in this class subtracts it.
    ''' </summary>
    Private Const mStdAllow As Double = 1000

#End Region

#Region "                Shared Initialization"

    Shared Sub New()
        Init()
    End Sub

    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.NewJersey
        mTaxObjName = "New Jersey"
        mEffectiveDate = DateChange.ChangeDate("1-1-2012")
        mImplementationDate = DateChange.ChangeDate("1-1-2012")
        ' A zero supplemental rate makes both the W/H DeftRate and the Flat % default 0; it is set
        ' before InitWH, which reads it.
        mDeftSupRate = 0
        mBonusRate = 0
        mBonusRateTip = ""
        alteviaNJ1201.InitWH()
        alteviaNJ1201.InitOtherTaxes()
    End Sub

    Private Shared Sub InitWH()
        Dim prmStatus As alteviaPrompt
        Dim prmExempt As alteviaPrompt
        Dim pkStatus As alteviaPickList
        Dim TaxTable As alteviaTaxTable

        Dim WH As New alteviaTaxDefinition
        With WH
            .TaxRateType = pbTaxRateType.Table
            .Name = "W/H"
            .ReqWholeDollarRound = False
            .DeftRate = mDeftSupRate
            .PreTaxRec = New alteviaPreTaxRecognizer(True)
            ' Starting from the recognizer built with True, these two plan types are set
            ' explicitly, with CafeteriaSec125 off and MortgageInterest on, whatever that default
            ' gave them.
            .PreTaxRec.RecognizePlan(pbPreTaxType.CafeteriaSec125) = False
            .PreTaxRec.RecognizePlan(pbPreTaxType.MortgageInterest) = True

            'eff 2012 rates
            TaxTable = .TaxTables.Add("A")
            ' Rows are (starting amount, base tax, rate) from highest down, and each base tax is
            ' the tax at that row's start, e.g. 795 = 600 + (40000 - 35000) * 0.039 and 2930 = 795
            ' + 35000 * 0.061.
            TaxTable.Add(500000, 32680, 0.099)
            TaxTable.Add(75000, 2930, 0.07)
            TaxTable.Add(40000, 795, 0.061)
            TaxTable.Add(35000, 600, 0.039)
            TaxTable.Add(20000, 300, 0.02)
            ' Unlike a zero-rate bottom row, this one starts at zero with a 0.015 rate, so amounts
            ' under 20000 are taxed by the table.
            TaxTable.Add(0, 0, 0.015)

            'eff 2012 rates
            TaxTable = .TaxTables.Add("B")
            ' The same chain holds here, e.g. 900 = 300 + 30000 * 0.02 and 1440 = 900 + 20000 *
            ' 0.027.
            TaxTable.Add(500000, 30600, 0.099)
            TaxTable.Add(150000, 6100, 0.07)
            TaxTable.Add(80000, 1830, 0.061)
            TaxTable.Add(70000, 1440, 0.039)
            TaxTable.Add(50000, 900, 0.027)
            TaxTable.Add(20000, 300, 0.02)
            TaxTable.Add(0, 0, 0.015)

            'eff 2012 rates
            TaxTable = .TaxTables.Add("C")
            TaxTable.Add(500000, 29530, 0.099)
            TaxTable.Add(150000, 6430, 0.066)
            TaxTable.Add(60000, 1390, 0.056)
            TaxTable.Add(50000, 1040, 0.035)
            TaxTable.Add(40000, 760, 0.028)
            TaxTable.Add(20000, 300, 0.023)
            TaxTable.Add(0, 0, 0.015)

            'eff 2012 rates
            TaxTable = .TaxTables.Add("D")
            TaxTable.Add(500000, 29400, 0.099)
            TaxTable.Add(150000, 6650, 0.065)
            TaxTable.Add(60000, 1610, 0.056)
            TaxTable.Add(50000, 1180, 0.043)
            TaxTable.Add(40000, 840, 0.034)
            TaxTable.Add(20000, 300, 0.027)
            TaxTable.Add(0, 0, 0.015)

            'eff 2012 rates
            TaxTable = .TaxTables.Add("E")
            TaxTable.Add(500000, 30370, 0.099)
            TaxTable.Add(100000, 4370, 0.065)
            TaxTable.Add(35000, 600, 0.058)
            TaxTable.Add(20000, 300, 0.02)
            TaxTable.Add(0, 0, 0.015)
        End With

        Dim tNJ1201W0801 As New alteviaTaxDescription
        With tNJ1201W0801
            .ExcludeCode = pbExclude.PrimaryWagesOnly
            .ShortName = "W/H"
            mEmpTaxDecs.Add(tNJ1201W0801)
            .LongName = "Withholding Tax"
            .TaxDefinitions = New alteviaTaxDefinitions
            .TaxType = pbTaxType.WH
            .TaxDefinitions.Add(WH)

            'Note use of last param which associates tiers with variables
            '  which are to be used in the 'tax table'

            pkStatus = New alteviaPickList
            With pkStatus
                ' Only S and M are tagged, with tables A and B; C, D and E carry no tag.
                .Add("S", "Single (Rate A)", 0, "A")
                .Add("M", "Married (Rate B)", 0, "B")
                .Add("C", "C-Rate C")
                .Add("D", "D-Rate D")
                .Add("E", "E-Rate E")
                .Add("L", "L-Flat %")
                .Add("X", "X-Exempt")
            End With

            ' The status prompt is added first and defaults to M, which is tagged with table B.
            prmStatus = New alteviaPrompt
            With prmStatus
                .PickList = pkStatus
                .Desc = "Status"
                .Type = pbPromptType.PickList
                .ValueType = pbPromptValueType.String
                .DeftValue = "M"
            End With
            .UIPrompts.Add(prmStatus)

            prmExempt = New alteviaPrompt
            With prmExempt
                .Desc = "Exemptions"
                .Type = pbPromptType.Numeric
                .SubType = pbPromptSubType.NotApplicable
                .ValueType = pbPromptValueType.Whole
                .DeftValue = 0
                .AssocValue = mStdAllow
                .PromptWhen = pbPromptWhen.DdlbyIndex
                .DependentsOnPrompt = prmStatus
                'This is the 'new' optional parameter after pbInterfaces2 
                .DependentsOnValuesArray = New ArrayList(2)
                .DependentsOnValuesArray.Add("X")
                .DependentsOnValuesArray.Add("L")
            End With
            .UIPrompts.Add(prmExempt)

            prmExempt = New alteviaPrompt
            With prmExempt
                .Desc = "Flat %"
                .Type = pbPromptType.Perc
                .ValueType = pbPromptValueType.Double
                .DeftValue = mDeftSupRate
                .PromptWhen = pbPromptWhen.DdlbyValue
                .DependentsOnPrompt = prmStatus
                .DependentsOnValuesArray = New ArrayList(1)
                .DependentsOnValuesArray.Add("L")
            End With
            .UIPrompts.Add(prmExempt)

            prmExempt = New alteviaPrompt
            With prmExempt
                .Desc = "Added W/H"
                .Type = pbPromptType.Currency
                .ValueType = pbPromptValueType.Currency
                .DeftValue = 0
            End With
            .UIPrompts.Add(prmExempt)

        End With

    End Sub

    Private Shared Sub InitOtherTaxes()

        Dim TaxTable As alteviaTaxTable
        Dim prmSdi As alteviaPrompt

        Dim OT As New alteviaTaxDefinition

        With OT
            .Name = "SDI"
            ' Unlike the W/H recognizer, this one is built with False.
            .PreTaxRec = New alteviaPreTaxRecognizer(False)
            ' A two-row tiered table. Read as base tax plus rate on the excess, wages up to 30300
            ' are taxed at 0.00705, and beyond that the tax stays at 213.615 because the rate is
            ' 0. For example, 10000 gives 70.50, while 40000 still gives 213.615.
            .TaxRateType = pbTaxRateType.Tiered
            TaxTable = .TaxTables.Add("SDI")
            TaxTable.Add(mMaxSdiWages, mMaxSdiTax, 0)
            TaxTable.Add(0, 0, mSdiRate)
        End With
        Dim EE As New alteviaTaxDescription
        With EE
            .ExcludeCode = pbExclude.OtherTax
            .ShortName = "Unemploy/Disa. Tx"
            .LongName = "Unemployment/Disabilty Benefits"

            .TaxDefinitions = New alteviaTaxDefinitions
            .TaxDefinitions.Add(OT)

            .TaxType = pbTaxType.SUI_SDI_SUTA
            prmSdi = New alteviaPrompt
            With prmSdi
                .Desc = "UnEmp/DI"
                .Type = pbPromptType.SUI_SOC_SEC_XX
                .ValueType = pbPromptValueType.Double
                ' The prompt defaults to the same rate that the table's lower row uses.
                .DeftValue = mSdiRate
            End With
            .UIPrompts.Add(prmSdi)

        End With
        ' Added after the W/H description, so the employee list holds W/H and then SDI; nothing
        ' here adds to the employer list.
        mEmpTaxDecs.Add(EE)

    End Sub


#End Region

#Region "                Shared Members"

#End Region

#Region "                Public Members"

    Friend Sub New(ByVal IsDemo As Boolean)
        ' Copies every shared field into the base, then calls InitEmpTaxes and InitEmperTaxes
        ' last, once the base holds both description lists.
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

#End Region

End Class  'alteviaNJ1201
