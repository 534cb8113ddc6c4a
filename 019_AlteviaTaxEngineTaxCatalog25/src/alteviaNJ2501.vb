' Sets up the New Jersey tax object. A shared constructor runs Init once. Init fills the shared
' identity fields, then builds a withholding description and four capped employee taxes. The
' withholding description has five bracket tables keyed A to E, plus status, exemption, flat-rate
' and added-amount prompts. Each of these descriptions is added to the shared employee list. Each
' instance constructor copies those shared values into the inherited alteviaTaxObject fields, sets
' the guide and form names, and only then calls the base InitEmpTaxes and InitEmperTaxes.
Option Compare Text

#Region " Directives "
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects
#End Region

Partial Public NotInheritable Class alteviaNJ2501
    Inherits alteviaTaxObject

#Region " Members "
    ' State Information
    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date

    ' Available Taxes
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    ''' <summary>
    ''' Employer tax list; nothing in this class adds to it, so it reaches the base constructor as
    ''' declared.
    ''' </summary>
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions

    ' Defaults
    Private Shared mDeftSupRate As Double
    ''' <summary>
    ''' Init sets this equal to the default supplemental rate, so both follow the 0.118 figure.
    ''' </summary>
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""

    ' Constants
    ' State Disability
    Private Const mSdiRate As Double = 0.0023
    Private Const mMaxSdiWages As Double = 165400
    ''' <summary>
    ''' Each cap tax equals its wage cap times its rate: 165,400 × 0.0023 = 380.42 here, 165,400 ×
    ''' 0.0033 = 545.82 for family leave, 43,300 × 0.003825 = 165.6225 for unemployment and 43,300 ×
    ''' 0.000425 = 18.4025 for the funds. Keep each rate, cap and tax in step when any of them
    ''' changes.
    ''' </summary>
    Private Const mMaxSdiTax As Double = 380.42
    ' Family Leave
    Private Const mFLRate As Double = 0.0033
    Private Const mMaxFLWages As Double = 165400
    Private Const mMaxFLTax As Double = 545.82
    ' Unemployment Insurance
    Private Const mUiRate As Double = 0.003825
    Private Const mMaxUiWages As Double = 43300
    Private Const mMaxUiTax As Double = 165.6225
    ' Workforece Sup Fund and Developement Fund
    Private Const mWFDRate As Double = 0.000425
    Private Const mMaxFDRWages As Double = 43300
    Private Const mMaxFDRTax As Double = 18.4025
    ' other
    Private Const mStdAllow As Double = 1000

#End Region

    ''' <summary>
    ''' Runs Init once, before the first instance is made or a shared member is used. The field
    ''' initialisers above, including the New description lists, run before this body, so InitWH and
    ''' InitOtherTaxes can add to those lists.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub

    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.NJ
        mTaxObjName = "New Jersey"
        mEffectiveDate = DateChange.ChangeDate("1-1-2025")
        mImplementationDate = DateChange.ChangeDate("1-1-2025")
        ' The top bracket rate of tables A to E.
        mDeftSupRate = 0.118
        mBonusRate = mDeftSupRate
        ' Withholding is built before the other taxes, so its description is the first entry in
        ' the employee list.
        InitWH()
        InitOtherTaxes()
    End Sub

#Region " Tax Definations "
    ' Defines the Withholding and Additional Withholding Tax tables and brackets
    Private Shared Sub InitWH()
        ' One definition holds all five tables, keyed by letter, and carries 0.118 as its
        ' DeftRate.
        Dim td As New alteviaTaxDefinition
        td.TaxRateType = pbTaxRateType.BracketTable
        td.Name = "W/H"
        td.ReqWholeDollarRound = False
        td.DeftRate = mDeftSupRate
        td.PreTaxRec = New alteviaPreTaxRecognizer(True)
        ' For this withholding, 401(k) amounts are not recognised, while Section 125 and IncII
        ' plans are.
        td.PreTaxRec.RecognizePlan(pbPreTaxType.Sec401k) = False
        td.PreTaxRec.RecognizePlan(pbPreTaxType.Sec125) = True
        td.PreTaxRec.RecognizePlan(pbPreTaxType.IncII) = True

        ' Add Bracket Table
        Dim tb As alteviaTaxTable

        ' Rows run from the highest lower bound down to zero, as (lower bound, tax accumulated at
        ' that bound, rate above it). Each base equals the base of the row below plus that row's
        ' rate over the gap. For example, 300 = 20,000 × 0.015, and 600 + (40,000 − 35,000) ×
        ' 0.039 = 795.
        tb = td.TaxTables.Add("A")
        tb.Add(1000000, 82180.0, 0.118)
        tb.Add(500000, 32680.0, 0.099)
        tb.Add(75000, 2930.0, 0.07)
        tb.Add(40000, 795.0, 0.061)
        tb.Add(35000, 600.0, 0.039)
        tb.Add(20000, 300.0, 0.02)
        tb.Add(0, 0, 0.015)

        ' Same layout with wider brackets: 300 + 30,000 × 0.02 = 900 at 50,000, and 30,600 +
        ' 500,000 × 0.099 = 80,100 at 1,000,000.
        tb = td.TaxTables.Add("B")
        tb.Add(1000000, 80100.0, 0.118)
        tb.Add(500000, 30600.0, 0.099)
        tb.Add(150000, 6100.0, 0.07)
        tb.Add(80000, 1830.0, 0.061)
        tb.Add(70000, 1440.0, 0.039)
        tb.Add(50000, 900.0, 0.027)
        tb.Add(20000, 300.0, 0.02)
        tb.Add(0, 0, 0.015)

        ' The bases check the same way, e.g. 300 + 20,000 × 0.023 = 760 at 40,000.
        tb = td.TaxTables.Add("C")
        tb.Add(1000000, 79030.0, 0.118)
        tb.Add(500000, 29530.0, 0.099)
        tb.Add(150000, 6430.0, 0.066)
        tb.Add(60000, 1390.0, 0.056)
        tb.Add(50000, 1040.0, 0.035)
        tb.Add(40000, 760.0, 0.028)
        tb.Add(20000, 300.0, 0.023)
        tb.Add(0, 0, 0.015)


        ' Here 300 + 20,000 × 0.027 = 840 at 40,000.
        tb = td.TaxTables.Add("D")
        tb.Add(1000000, 78900.0, 0.118)
        tb.Add(500000, 29400.0, 0.099)
        tb.Add(150000, 6650.0, 0.065)
        tb.Add(60000, 1610.0, 0.056)
        tb.Add(50000, 1180.0, 0.043)
        tb.Add(40000, 840.0, 0.034)
        tb.Add(20000, 300.0, 0.027)
        tb.Add(0, 0, 0.015)


        ' Here 300 + 15,000 × 0.02 = 600 at 35,000.
        tb = td.TaxTables.Add("E")
        tb.Add(1000000, 79870.0, 0.118)
        tb.Add(500000, 30370.0, 0.099)
        tb.Add(100000, 4370.0, 0.065)
        tb.Add(35000, 600.0, 0.058)
        tb.Add(20000, 300.0, 0.02)
        tb.Add(0, 0, 0.015)

        Dim td2 As alteviaTaxDescription

        ' Regular Withholding
        td2 = New alteviaTaxDescription
        td2.ExcludeCode = pbExclude.State_W_H
        td2.ShortName = "W/H"
        mEmpTaxDecs.Add(td2)
        td2.LongName = "Withholding Tax"
        td2.TaxDefinitions = New alteviaTaxDefinitions
        td2.TaxType = pbTaxType.W_H
        ' The definition built above, holding all five tables, is this description's only
        ' definition.
        td2.TaxDefinitions.Add(td)

        ' Create Pick Lists
        Dim plStatus As New alteviaPickList
        ' Only S and M also carry table keys, A and B. The other codes pass just a code and a
        ' label.
        plStatus.Add("S", "Single (Rate A)", 0, "A")
        plStatus.Add("M", "Married (Rate B)", 0, "B")
        plStatus.Add("C", "C-Rate C")
        plStatus.Add("D", "D-Rate D")
        plStatus.Add("E", "E-Rate E")
        plStatus.Add("L", "L-Flat %")
        plStatus.Add("X", "X-Exempt")


        ' Add Prompts
        Dim pbStatus As alteviaPrompt, pb As alteviaPrompt
        pbStatus = New alteviaPrompt
        pbStatus.PickList = plStatus
        pbStatus.Desc = "Status"
        pbStatus.Type = pbPromptType.PickList
        pbStatus.ValueType = pbPromptValueType.String
        ' Married is the default status.
        pbStatus.DeftValue = "M"
        td2.UIPrompts.Add(pbStatus)

        pb = New alteviaPrompt()
        pb.Desc = "Exemptions"
        pb.Type = pbPromptType.WholeNumber
        pb.SubType = pbPromptSubType.Exemptions
        pb.ValueType = pbPromptValueType.Decimal
        pb.DeftValue = 0
        ' Each exemption carries the 1,000 standard allowance as its associated value.
        pb.AssocValue = mStdAllow
        pb.PromptWhen = pbPromptWhen.NonFinal
        ' Tied to the Status prompt through the values X and L, the statuses labelled exempt and
        ' flat percent.
        pb.DependentsOnPrompt = pbStatus
        pb.DependentsOnValuesArray = New ArrayList(2)
        pb.DependentsOnValuesArray.Add("X")
        pb.DependentsOnValuesArray.Add("L")
        td2.UIPrompts.Add(pb)

        ' Flat Tax
        pb = New alteviaPrompt
        pb.Desc = "Flat %"
        pb.Type = pbPromptType.Rate
        pb.ValueType = pbPromptValueType.DoubleFraction
        ' Defaults to the same 0.118 as the definition's DeftRate and is tied to Status only
        ' through L.
        pb.DeftValue = mDeftSupRate
        pb.PromptWhen = pbPromptWhen.AllWhen
        pb.DependentsOnPrompt = pbStatus
        pb.DependentsOnValuesArray = New ArrayList(1)
        pb.DependentsOnValuesArray.Add("L")
        td2.UIPrompts.Add(pb)

        ' Added W/H
        pb = New alteviaPrompt
        ' Extra currency amount, zero by default.
        pb.Desc = "Added W/H"
        pb.Type = pbPromptType.Money
        pb.ValueType = pbPromptValueType.Currency
        pb.DeftValue = 0
        td2.UIPrompts.Add(pb)

    End Sub

    ' Defines the Other Taxes (SDI, SDSI, ...)
    Private Shared Sub InitOtherTaxes()
        ' SDI
        Dim td As New alteviaTaxDefinition
        ' All four taxes below follow one pattern. Each has a MaxWageTable definition whose table
        ' puts a cap row (wage cap, tax at cap, rate 0) over a zero row carrying the rate. That
        ' definition is wrapped in a description with one rate prompt defaulting to the same rate,
        ' and the description is added to the employee list.
        td.Name = "SDI"
        td.PreTaxRec = New alteviaPreTaxRecognizer(False)
        td.TaxRateType = pbTaxRateType.MaxWageTable

        ' Main Tax Table
        Dim tt As alteviaTaxTable
        tt = td.TaxTables.Add("SDI")
        tt.Add(mMaxSdiWages, mMaxSdiTax, 0)
        tt.Add(0, 0, mSdiRate)

        Dim td2 As alteviaTaxDescription
        ' Disability
        td2 = New alteviaTaxDescription
        td2.ExcludeCode = pbExclude.DisImp
        td2.ShortName = "SDI"
        td2.LongName = "Disabilty Insurance"
        td2.TaxDefinitions = New alteviaTaxDefinitions
        td2.TaxDefinitions.Add(td)
        td2.TaxType = pbTaxType.SDI

        Dim pb As alteviaPrompt
        pb = New alteviaPrompt
        pb.Desc = "SDI%"
        pb.Type = pbPromptType.pbRate
        pb.ValueType = pbPromptValueType.DoubleFraction
        pb.DeftValue = mSdiRate
        td2.UIPrompts.Add(pb)

        mEmpTaxDecs.Add(td2)

        ' Family Leave
        td = New alteviaTaxDefinition
        td.Name = "FL"
        td.PreTaxRec = New alteviaPreTaxRecognizer(False)
        td.TaxRateType = pbTaxRateType.MaxWageTable

        ' Main Tax Table
        tt = td.TaxTables.Add("FL")
        tt.Add(mMaxSdiWages, mMaxFLTax, 0)
        tt.Add(0, 0, mFLRate)

        td2 = New alteviaTaxDescription
        ' Each of the four descriptions has its own ExcludeCode, while all four share
        ' pbTaxType.SDI.
        td2.ExcludeCode = pbExclude.TdiImp
        td2.ShortName = "Family Leave"
        td2.LongName = "Family Leave"
        td2.TaxDefinitions = New alteviaTaxDefinitions
        td2.TaxDefinitions.Add(td)
        td2.TaxType = pbTaxType.SDI

        pb = New alteviaPrompt
        pb.Desc = "Famly Leave%"
        pb.Type = pbPromptType.pbRate
        pb.ValueType = pbPromptValueType.DoubleFraction
        pb.DeftValue = mFLRate
        td2.UIPrompts.Add(pb)

        mEmpTaxDecs.Add(td2)

        ' Unemployment Insurance
        td = New alteviaTaxDefinition
        td.Name = "UI"
        td.PreTaxRec = New alteviaPreTaxRecognizer(False)
        td.TaxRateType = pbTaxRateType.MaxWageTable

        ' Main Tax Table
        tt = td.TaxTables.Add("UI")
        ' Unemployment and the workforce funds use the lower 43,300 wage cap.
        tt.Add(mMaxUiWages, mMaxUiTax, 0)
        tt.Add(0, 0, mUiRate)

        td2 = New alteviaTaxDescription
        td2.ExcludeCode = pbExclude.Unemployment
        td2.ShortName = "Unemployment Ins"
        td2.LongName = "Unemployment Ins"
        td2.TaxDefinitions = New alteviaTaxDefinitions
        td2.TaxDefinitions.Add(td)
        td2.TaxType = pbTaxType.SDI

        pb = New alteviaPrompt
        pb.Desc = "UI Rate(%)"
        pb.Type = pbPromptType.pbRate
        pb.ValueType = pbPromptValueType.DoubleFraction
        pb.DeftValue = mUiRate
        td2.UIPrompts.Add(pb)

        mEmpTaxDecs.Add(td2)


        ' Workforce Solidarity Fund and WorkForce Development Fund
        td = New alteviaTaxDefinition
        td.Name = "WF/SWF"
        td.PreTaxRec = New alteviaPreTaxRecognizer(False)
        td.TaxRateType = pbTaxRateType.MaxWageTable

        ' Main Tax Table
        tt = td.TaxTables.Add("WF")
        tt.Add(mMaxFDRWages, mMaxFDRTax, 0)
        tt.Add(0, 0, mWFDRate)

        td2 = New alteviaTaxDescription
        td2.ExcludeCode = pbExclude.WorkforceSolidFund
        td2.ShortName = "WFD/SWFD"
        td2.LongName = "Workforce Dev/SupWfFunds"
        td2.TaxDefinitions = New alteviaTaxDefinitions
        td2.TaxDefinitions.Add(td)
        td2.TaxType = pbTaxType.SDI

        pb = New alteviaPrompt
        pb.Desc = "WFD/SWF%"
        pb.Type = pbPromptType.pbRate
        pb.ValueType = pbPromptValueType.DoubleFraction
        pb.DeftValue = mWFDRate
        td2.UIPrompts.Add(pb)

        mEmpTaxDecs.Add(td2)

    End Sub
#End Region

#Region " New "
    ''' <summary>
    ''' Copies every shared value into the base fields first, then sets the guide and form names.
    ''' InitEmpTaxes and InitEmperTaxes are called last, once all those fields are assigned.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)
        MyBase.New()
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

        mTaxGuideLink = "http://www.state.nj.us/treasury/taxation/pdf/current/njwt.pdf"
        mTaxGuideName = "NJ-WT"
        mW4Link = "http://www.state.nj.us/treasury/taxation/pdf/current/njw4.pdf"
        mW4Name = "NJ-W4"
        InitEmpTaxes()
        InitEmperTaxes()
    End Sub
#End Region

End Class
