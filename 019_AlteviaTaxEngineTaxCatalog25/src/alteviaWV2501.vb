' Builds West Virginia's withholding and city service tax setup. The shared constructor runs Init
' once, which adds a W/H description with two bracket tables keyed by status code. It then adds a
' City Tax description whose options are a no-tax default and fixed-amount city definitions. Each
' instance copies the shared values into its base fields and sets the demo status before calling
' InitEmpTaxes and InitEmperTaxes. TaxDefCalc and TaxDefCalcDesc pass everything to the base
' calculation except the definition named "Charelston", whose result of 8.67 is lowered to 8.66.
Option Compare Text
Option Strict On
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

''' <summary>
''' West Virginia Tax Object module. Holds and initializes table information.
''' </summary>
Partial Public NotInheritable Class alteviaWV2501
    Inherits alteviaTaxObject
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
    ''' Passed as the AssocValue of the Exemptions prompt.
    ''' </summary>
    Private Const mStdAllow As Double = 2000.0

    Shared Sub New()
        Init()
    End Sub

    ''' <summary>
    ''' Sets the shared values; InitWH reads mDeftSupRate and adds W/H ahead of the city tax.
    ''' </summary>
    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.pbWV
        mTaxObjName = "West Virginia"
        mEffectiveDate = DateChange.ChangeDate("1-1-2025")
        mImplementationDate = DateChange.ChangeDate("1-1-2025")
        ' The default flat rate is the top bracket rate of the W/H tables.
        mDeftSupRate = 0.0482
        mBonusRate = 0.0482
        mBonusRateTip = ""
        InitWH()
        InitOtherTaxes()
    End Sub

    ''' <summary>
    ''' Initialize withholding taxable data.
    ''' </summary>
    Private Shared Sub InitWH()
        Dim td As New alteviaTaxDefinition
        td.TaxRateType = pbInterfaces2.pbTaxRateType.NormalTable
        td.Name = "W/H"
        td.ReqWholeDollarRound = True
        td.DeftRate = mDeftSupRate
        td.PreTaxRec = New alteviaPreTaxRecognizer(True)
        td.PreTaxRec.RecognizePlan(pbPreTaxType.PlanType1) = True
        td.PreTaxRec.RecognizePlan(pbPreTaxType.PlanType2) = True
        Dim tt As alteviaTaxTable = td.TaxTables.Add("N")
        tt.Name = "1 Earner/Job"
        ' Brackets go in from the highest floor down, as floor, base amount and rate, each base
        ' being the tax on the lower brackets: 10,000 × 0.0222 = 222, then 222 + 15,000 × 0.0296 =
        ' 666.
        Dim tb As alteviaTaxBracket = tt.Add(60000.0, 2053.5, 0.0482)
        tb = tt.Add(40000.0, 1165.5, 0.0444)
        tb = tt.Add(25000.0, 666.0, 0.0333)
        tb = tt.Add(10000.0, 222.0, 0.0296)
        tb = tt.Add(0.0, 0.0, 0.0222)
        tt = td.TaxTables.Add("M2")
        tt.Name = "2 Earner/Job"
        ' The two-earner floors are three quarters of the one-earner ones (7,500 vs 10,000, 45,000
        ' vs 60,000) with the same rates. Their bases are rounded to cents, e.g. 499.50 + 11,250 ×
        ' 0.0333 = 874.125, giving 874.13.
        tb = tt.Add(45000.0, 1540.13, 0.0482)
        tb = tt.Add(30000.0, 874.13, 0.0444)
        tb = tt.Add(18750.0, 499.5, 0.0333)
        tb = tt.Add(7500.0, 166.5, 0.0296)
        tb = tt.Add(0.0, 0.0, 0.0222)


        Dim td1 As New alteviaTaxDescription
        td1.ExcludeCode = pbExclude.mpeTax
        td1.ShortName = "W/H"
        mEmpTaxDecs.Add(td1)
        td1.LongName = "Withholding Tax"
        td1.TaxDefinitions = New alteviaTaxDefinitions
        td1.TaxType = pbTaxType.Withholding
        td1.TaxDefinitions.Add(td)

        'create statuses for taxdescription
        Dim Stats As New alteviaPickList
        ' Codes N and M2 are the same strings as the table keys above; L and X match no table.
        Stats.Add("N", "Normal Table")
        Stats.Add("M2", "Two Earner Table")
        Stats.Add("L", "L-Flat %")
        Stats.Add("X", "Exempt")

        Dim pr As alteviaPrompt = New alteviaPrompt
        pr.PickList = Stats
        pr.Desc = "Status"
        pr.Type = pbPromptType.pickOne
        pr.ValueType = pbPromptValueType.listCode
        ' Defaults to the one-earner table.
        pr.DeftValue = "N"
        td1.UIPrompts.Add(pr)

        'exemption amount prompt
        Dim pr1 As New alteviaPrompt
        pr1.Desc = "Exemptions"
        pr1.Type = pbPromptType.typein
        pr1.SubType = pbPromptSubType.Amount
        pr1.ValueType = pbPromptValueType.numeric
        pr1.DeftValue = 0
        pr1.AssocValue = mStdAllow
        pr1.PromptWhen = pbPromptWhen.whenValue
        pr1.DependentsOnPrompt = pr
        pr1.DependentsOnValuesArray = New ArrayList(2)
        pr1.DependentsOnValuesArray.Add("X")
        pr1.DependentsOnValuesArray.Add("L")
        td1.UIPrompts.Add(pr1)

        'flat %
        Dim pr2 As New alteviaPrompt
        pr2.Desc = "Flat %"
        pr2.Type = pbPromptType.PctRate
        pr2.ValueType = pbPromptValueType.PctRate
        ' Defaults to the top bracket rate, 4.82%.
        pr2.DeftValue = mDeftSupRate
        pr2.PromptWhen = pbPromptWhen.whenPct
        pr2.DependentsOnPrompt = pr
        pr2.DependentsOnValuesArray = New ArrayList(1)
        pr2.DependentsOnValuesArray.Add("L")
        td1.UIPrompts.Add(pr2)

        'added w/h column
        Dim pr3 As New alteviaPrompt
        pr3.Desc = "Added W/H"
        pr3.Type = pbPromptType.AddAdj
        pr3.ValueType = pbPromptValueType.flatamount
        pr3.DeftValue = 0
        td1.UIPrompts.Add(pr3)
    End Sub


    ''' <summary>
    ''' Initialze all non withholding taxable data
    ''' </summary>
    Private Shared Sub InitOtherTaxes()

        'CITY SERVICES TAX
        Dim td2 As alteviaPrompt
        ' A separate employee tax description added after W/H, excluded as after-tax rather than
        ' as tax.
        Dim td As New alteviaTaxDescription
        td.ExcludeCode = pbExclude.mpeAfterTax
        td.ShortName = "City Tax"
        td.LongName = "City Service Tax"
        td.TaxDefinitions = New alteviaTaxDefinitions
        td.TaxType = pbTaxType.City
        td2 = New alteviaPrompt()
        'prompt to explain what tax is
        td2.Desc = td.ShortName
        td2.Tip = td.LongName & ": "
        td2.Tip += "Employee contribution; "
        td2.Tip += "normally paid monthly."
        td2.Type = pbPromptType.explainType
        td2.ValueType = pbPromptValueType.alphaCode
        ' The default "<None>" is the same string as the name of the first definition added below.
        td2.DeftValue = "<None>"
        td.UIPrompts.Add(td2)
        mEmpTaxDecs.Add(td)

        ' Add None selection to picklist for city

        Dim td1 As New alteviaTaxDefinition
        ' A NoTax definition with one table and a zero bracket gives the no-city choice the same
        ' form as the city definitions; it is added before any city.
        Dim tt As alteviaTaxTable = td1.TaxTables.Add("")
        td1.Name = "<None>"
        td1.PreTaxRec = New alteviaPreTaxRecognizer(False)
        td1.TaxRateType = pbTaxRateType.NoTax
        Dim tb As alteviaTaxBracket = tt.Add(0.0, 0.0, 0.0)
        td.TaxDefinitions.Add(td1)

        ' Each city is a WequetTable with one bracket at floor 0, rate 0 and its own figure in the
        ' amount column. The name "Charelston" must stay as spelled, since TaxDefCalc and
        ' TaxDefCalcDesc compare against it.
        Dim td0 As New alteviaTaxDefinition
        td0.Name = "Charelston"
        td0.PreTaxRec = New alteviaPreTaxRecognizer(False)
        td0.TaxRateType = pbTaxRateType.WequetTable
        tt = td0.TaxTables.Add("")
        tb = tt.Add(0.0, 130.0, 0.0)
        td.TaxDefinitions.Add(td0)

        Dim td3 As New alteviaTaxDefinition
        td3.Name = "Fairmont(NR)"
        td3.PreTaxRec = New alteviaPreTaxRecognizer(False)
        td3.TaxRateType = pbTaxRateType.WequetTable
        tt = td3.TaxTables.Add("")
        tb = tt.Add(0.0, 104.0, 0.0)
        td.TaxDefinitions.Add(td3)

        Dim td4 As New alteviaTaxDefinition
        td4.Name = "Huntington"
        td4.PreTaxRec = New alteviaPreTaxRecognizer(False)
        td4.TaxRateType = pbTaxRateType.WequetTable
        tt = td4.TaxTables.Add("")
        tb = tt.Add(0.0, 156.0, 0.0)
        td.TaxDefinitions.Add(td4)

        ' Cities with equal amounts still get their own definitions, so each one appears by name.
        Dim td5 As New alteviaTaxDefinition
        td5.Name = "Morgantown"
        td5.PreTaxRec = New alteviaPreTaxRecognizer(False)
        td5.TaxRateType = pbTaxRateType.WequetTable
        tt = td5.TaxTables.Add("")
        tb = tt.Add(0.0, 156.0, 0.0)
        td.TaxDefinitions.Add(td5)

        Dim td6 As New alteviaTaxDefinition
        td6.Name = "Parkersburg"
        td6.PreTaxRec = New alteviaPreTaxRecognizer(False)
        td6.TaxRateType = pbTaxRateType.WequetTable
        tt = td6.TaxTables.Add("")
        tb = tt.Add(0.0, 130.0, 0.0)
        td.TaxDefinitions.Add(td6)

        Dim td7 As New alteviaTaxDefinition
        td7.Name = "Weirton"
        td7.PreTaxRec = New alteviaPreTaxRecognizer(False)
        td7.TaxRateType = pbTaxRateType.WequetTable
        tt = td7.TaxTables.Add("")
        tb = tt.Add(0.0, 104.0, 0.0)
        td.TaxDefinitions.Add(td7)

    End Sub

    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo
        ' "N" matches the one-earner status code in the pick list.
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
        mW4Link = "http://www.state.wv.us/taxrev/forms/2009/it104.pdf"
        mW4Name = "WV/IT-104"
        mTaxGuideLink = "https://tax.wv.gov/Documents/Withholding/it100.2a.pdf"
        mTaxGuideName = "Employer's Guide"

        ' Called after the base fields are filled, so they see this state's shared values.
        InitEmpTaxes()
        InitEmperTaxes()

    End Sub

    ''' <summary>
    '''   Calculate the withholding or supplemental rate for a taxcode.
    ''' </summary>
    ''' <param name="sd">The Definition associated with the taxcode </param>
    ''' <param name="TheTax">The Tax object that contains the earnings to be taxed.</param>
    ''' <returns>The tax amount calculated</returns>
    Protected Overrides Function TaxDefCalc(ByVal sd As alteviaTaxDefinition, ByVal TheTax As alteviaTax) As Double
        ' Option Compare Text makes this name test case-insensitive.
        If sd.Name = "Charelston" Then
            Dim rtval As Double
            rtval = MyBase.TaxDefCalc(sd, TheTax)
            ' An exact Double comparison: only a base result equal to 8.67 changes, so 8.67
            ' becomes 8.66 while 8.68 or 8.669 pass through unchanged.
            If (rtval = 8.67) Then
                rtval = 8.66
            End If
            Return rtval
        End If
        ' Every other definition, including "<None>" and the W/H tables, uses the base calculation
        ' as it is.
        Return MyBase.TaxDefCalc(sd, TheTax)
    End Function

    ''' <summary>
    '''   Calculate the withholding or supplemental rate for a taxcode, with a description.
    ''' </summary>
    ''' <param name="sd">The Definition associated with the taxcode </param>
    ''' <param name="TheTax">The Tax object that contains the earnings to be taxed.</param>
    ''' <returns>The tax amount calculated</returns>
    Protected Overrides Function TaxDefCalcDesc(ByVal sd As alteviaTaxDefinition, ByVal TheTax As alteviaTax) As Double
        Dim lcl_desc As String
        If sd.Name = "Charelston" Then
            Dim rtval As Double
            ' Same rule as TaxDefCalc, plus one CalcDesc line recording the change; the two
            ' overrides must match or the description will differ from the real amount.
            rtval = MyBase.TaxDefCalcDesc(sd, TheTax)
            If (rtval = 8.67) Then
                rtval = 8.66
                lcl_desc = "Charelston regulations require tax to be changed from $8.77 to $8.66"
                TheTax.CalcDesc.Add(lcl_desc)
            End If
            Return rtval
        End If
        ' Other definitions get only the base description steps.
        Return MyBase.TaxDefCalcDesc(sd, TheTax)
    End Function

End Class
