' Sets up the New Mexico tax object along the same path. The shared constructor runs Init once.
' Init sets identity, a 0.059 default and bonus rate, and then builds a bracket-table withholding
' description with Single, Married and Head of Household tables and their prompts. It also builds
' a checkbox-driven flat workers' compensation fee. Each instance constructor copies those shared
' values into the alteviaTaxObject base fields, sets form and guide names, and then calls the base
' InitEmpTaxes and InitEmperTaxes. Nothing here adds to the employer list.
Option Compare Text

#Region " Directives "
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects
#End Region

Public NotInheritable Class alteviaNM2501
    Inherits alteviaTaxObject

#Region " Members "
    ' State Information
    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date

    ' Available Taxes
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions

    ' Defaults
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
#End Region

    ''' <summary>
    ''' Runs once before the type is first used. InitWH runs before InitOtherTaxes, so withholding
    ''' is the first employee description.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub

#Region " New Mexico Procedures "

#Region " Init "
    ' Initialization
    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.NM
        mTaxObjName = "New Mexico"
        mEffectiveDate = DateChange.ChangeDate("1-1-2025")
        mImplementationDate = DateChange.ChangeDate("1-1-2025")
        ' 0.059 matches the top rate in all three tables. The bonus rate is set to the same figure
        ' separately, so change both together.
        mDeftSupRate = 0.059
        mBonusRate = 0.059
        mBonusRateTip = ""

        ' Tax Definations
        InitWH()
        InitOtherTaxes()

    End Sub
#End Region

#Region " Tax Definations "
    ' Defines the Withholding and Additional Withholding Tax tables and brackets
    Private Shared Sub InitWH()
        Dim td As New alteviaTaxDefinition
        td.TaxRateType = pbTaxRateType.BracketTable
        td.Name = "W/H"
        td.ReqWholeDollarRound = False
        td.DeftRate = mDeftSupRate
        td.PreTaxRec = New alteviaPreTaxRecognizer(True)
        td.PreTaxRec.RecognizePlan(pbPreTaxType.IncI) = True
        td.PreTaxRec.RecognizePlan(pbPreTaxType.IncII) = True

        ' Add Bracket Table
        Dim tb As alteviaTaxTable

        ' Rows run from the highest lower bound down to zero, as (lower bound, tax accumulated
        ' there, rate above it), and the rate is 0 below 7,500. Bases build up from there: 5,500 ×
        ' 0.015 = 82.5 at 13,000, then 82.5 + 7,000 × 0.032 = 306.5 at 20,000.
        tb = td.TaxTables.Add("S")
        tb.Add(217500, 9748.0, 0.059)
        tb.Add(74000, 2716.5, 0.049)
        tb.Add(58000, 1964.5, 0.047)
        tb.Add(41000, 1165.5, 0.047)
        tb.Add(33000, 821.5, 0.043)
        tb.Add(24000, 434.5, 0.043)
        tb.Add(20000, 306.5, 0.032)
        tb.Add(13000, 82.5, 0.032)
        tb.Add(7500, 0, 0.015)
        tb.Add(0, 0, 0.0)

        ' Married starts taxing at 15,000: 8,000 × 0.015 = 120 at 23,000.
        tb = td.TaxTables.Add("M")
        tb.Add(330000, 14624.0, 0.059)
        tb.Add(115000, 4089.0, 0.049)
        tb.Add(101000, 3431.0, 0.047)
        tb.Add(65000, 1739.0, 0.047)
        tb.Add(56000, 1352.0, 0.043)
        tb.Add(40000, 664.0, 0.043)
        tb.Add(31000, 376.0, 0.032)
        tb.Add(23000, 120.0, 0.032)
        tb.Add(15000, 0.0, 0.015)
        tb.Add(0, 0, 0.0)

        ' Reuses the Married bases and rates with every lower bound 3,750 smaller, e.g. 11,250
        ' against 15,000 and 326,250 against 330,000.
        tb = td.TaxTables.Add("H")
        tb.Add(326250, 14624.0, 0.059)
        tb.Add(111250, 4089.0, 0.049)
        tb.Add(97250, 3431.0, 0.047)
        tb.Add(61250, 1739.0, 0.047)
        tb.Add(52250, 1352.0, 0.043)
        tb.Add(36250, 664.0, 0.043)
        tb.Add(27250, 376.0, 0.032)
        tb.Add(19250, 120.0, 0.032)
        tb.Add(11250, 0.0, 0.015)
        tb.Add(0, 0, 0.0)

        Dim td2 As alteviaTaxDescription

        ' Regular Withholding
        td2 = New alteviaTaxDescription
        td2.ExcludeCode = pbExclude.State_W_H
        td2.ShortName = "W/H"
        mEmpTaxDecs.Add(td2)
        td2.LongName = "Withholding Tax"
        td2.TaxDefinitions = New alteviaTaxDefinitions
        td2.TaxType = pbTaxType.W_H
        td2.TaxDefinitions.Add(td)

        ' Create Pick Lists
        Dim plStatus As New alteviaPickList
        ' Every code carries its own letter as table key, so S, M and H match the table names
        ' above.
        plStatus.Add("S", "Single", 0, "S")
        plStatus.Add("M", "Married", 0, "M")
        plStatus.Add("H", "Head of Household", 0, "H")
        plStatus.Add("L", "L-Flat %", 0, "L")
        plStatus.Add("X", "Exempt", 0, "X")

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

        ' Flat Tax
        pb = New alteviaPrompt
        pb.Desc = "Flat %"
        pb.Type = pbPromptType.Rate
        pb.ValueType = pbPromptValueType.DoubleFraction
        pb.DeftValue = mDeftSupRate
        ' Shown through the Status value L only, defaulting to the 0.059 rate.
        pb.PromptWhen = pbPromptWhen.AllWhen
        pb.DependentsOnPrompt = pbStatus
        pb.DependentsOnValuesArray = New ArrayList(1)
        pb.DependentsOnValuesArray.Add("L")
        td2.UIPrompts.Add(pb)

        ' Added W/H
        pb = New alteviaPrompt
        pb.Desc = "Added W/H"
        pb.Type = pbPromptType.Money
        pb.ValueType = pbPromptValueType.Currency
        pb.DeftValue = 0
        td2.UIPrompts.Add(pb)

    End Sub


    ' Defines the Other Taxes (SDI, WC, etc...)
    Private Shared Sub InitOtherTaxes()
        ' A fixed fee rather than a rate. The description carries one checkbox prompt, unchecked
        ' by default, and one FlatAmount definition.
        Dim td As New alteviaTaxDescription
        td.ExcludeCode = pbExclude.DisImp
        td.ShortName = "WrkComp Fee"
        td.LongName = "Workers Comp Assessment Fee"
        td.TaxDefinitions = New alteviaTaxDefinitions
        td.TaxType = pbTaxType.SDI

        ' Add Per Period Prompts
        Dim wh As New alteviaPrompt
        ' The tooltip joins the long name with two fixed lines, separated by vbCrLf breaks.
        wh.Tip = td.LongName + vbCrLf
        wh.Tip += "Employee contribution of" + vbCrLf
        wh.Tip += "$2.00 paid quarterly."
        wh.Desc = td.ShortName
        wh.Type = pbPromptType.CheckBox
        wh.ValueType = pbPromptValueType.Boolean
        wh.DeftValue = False
        td.UIPrompts.Add(wh)

        mEmpTaxDecs.Add(td)

        ' Defination
        Dim taxDef As alteviaTaxDefinition
        taxDef = New alteviaTaxDefinition()
        Dim tbl As alteviaTaxTable
        ' The table key is empty and the definition is named Yes. Its only bracket is (0, 2, 0),
        ' matching the 2.00 in the tooltip.
        tbl = taxDef.TaxTables.Add("")
        taxDef.Name = "Yes"
        taxDef.PreTaxRec = New alteviaPreTaxRecognizer(False)
        taxDef.TaxRateType = pbTaxRateType.FlatAmount

        Dim bracket As alteviaTaxBracket
        bracket = tbl.Add(0, 2, 0)
        td.TaxDefinitions.Add(taxDef)
    End Sub
#End Region

#End Region

#Region " New "
    ''' <summary>
    ''' Same order as the other states: base fields first, then the form and guide names, then the
    ''' two base init calls.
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

        mW4Name = "W-4"
        mW4Link = "http://www.irs.gov/pub/irs-pdf/fw4.pdf"
        mTaxGuideLink = "https://klvg4oyd4j.execute-api.us-west-2.amazonaws.com/prod/PublicFiles/34821a9573ca43e7b06dfad20f5183fd/fdf3c548-8aba-4b9c-9eb4-bb564c716015/FYI-104.pdf"
        mTaxGuideName = "FYI-104"
        InitEmpTaxes()
        InitEmperTaxes()
    End Sub
#End Region

End Class
