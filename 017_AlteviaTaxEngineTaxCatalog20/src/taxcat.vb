' Defines state tax catalog objects built on alteviaTaxObject. Each class holds its catalog in
' Shared fields that the shared constructor fills once, through Init and then its InitWH, InitAeic
' or InitOtherTaxes steps. Every instance constructor copies those shared values into the
' base-class fields and then calls InitEmpTaxes and InitEmperTaxes. Withholding is defined as
' wage-bracket tables keyed by status codes, and UI prompts are shown or hidden according to the
' chosen status. The Wisconsin class also computes its advance credit as a percentage of a federal
' tax amount. The West Virginia class adds city service taxes and a one-cent adjustment for one
' city.
Option Compare Text

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects
#Region " WI 2015-01 "

Partial Public NotInheritable Class alteviaWI1501
    Inherits alteviaTaxObject
    ''' <summary>
    ''' These Shared fields hold a single catalog per class; instances never rebuild it, they only
    ''' hand these values to the base object.
    ''' </summary>
    Shared mTaxObjId As pbTaxObjId
    Shared mTaxObjName As String
    Shared mEffectiveDate As Date
    Shared mImplementationDate As Date
    Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Shared mEmperTaxDecs As New alteviaTaxDescriptions

    ''' <summary>
    ''' Init never assigns these, so they keep Double's default of zero, and that zero flows into
    ''' the W/H DeftRate and the Flat % prompt default.
    ''' </summary>
    Shared mDeftSupRate As Double
    Shared mBonusRate As Double
    Shared mBonusRateTip As String = ""
    Shared mFedTaxAmtsNeeded As Boolean

    ''' <summary>
    ''' A shared constructor runs once, before the class is first used, so the whole catalog is
    ''' built exactly once.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub

    ''' <summary>
    ''' The steps run in this order, which puts the W/H description into mEmpTaxDecs before the AEIC
    ''' description.
    ''' </summary>
    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.pbWI
        mTaxObjName = "Wisconsin"
        mEffectiveDate = ChangeDate("1-1-2015")
        mImplementationDate = ChangeDate("1-1-2015")
        ' CalcEmployeeAeicCredit reads the federal credit from mFedTaxObj.
        mFedTaxAmtsNeeded = True
        InitWH()
        InitAeic()
        InitOtherTaxes()
    End Sub

    ''' <summary>
    ''' This value becomes the Exemptions prompt's AssocValue, which is used with the AEMA formula
    ''' subtype.
    ''' </summary>
    Private Const mStdAllow As Double = 22

    Private Shared Sub InitWH()
        Dim xd As New alteviaTaxDefinition, xpp As alteviaPrompt, xp As alteviaPrompt, xplist As alteviaPickList,
            xb As alteviaTaxBracket, xt As alteviaTaxTable
        ' --------------------------------------------------------------------------------------
        'Buid the standard W/H using WEP tables (rounded there!)
        ' --------------------------------------------------------------------------------------

        xd.TaxRateType = pbTaxRateType.WageBracket
        ' The definition name and its pre-tax recognizer travel together: Section 125 and 401(k)
        ' plans are the only plans recognized for this withholding.
        xd.Name = "W/H"
        xd.ReqWholeDollarRound = False
        xd.DeftRate = mDeftSupRate
        xd.PreTaxRec = New alteviaPreTaxRecognizer(True)
        xd.PreTaxRec.RecognizePlan(pbPreTaxType.Section125) = True
        xd.PreTaxRec.RecognizePlan(pbPreTaxType.Section401K) = True

        ' Brackets are added from the highest threshold down, and each base amount chains from the
        ' bracket below. For example, 378.8 + (16486 − 15200) × 0.0448 = 436.41, and 0 + (15200 −
        ' 5730) × 0.04 = 378.80.
        xt = xd.TaxTables.Add("S")
        xb = xt.Add(240190, 14765.34, 0.0765)
        xb = xt.Add(62950, 3652.39, 0.0627)
        xb = xt.Add(26227, 1073.55, 0.070224)
        xb = xt.Add(16486, 436.41, 0.065408)
        xb = xt.Add(15200, 378.8, 0.0448)
        xb = xt.Add(5730, 0, 0.04)
        ' The closing (0, 0, 0) bracket covers every amount under the lowest threshold at a zero
        ' rate.
        xb = xt.Add(0, 0, 0)

        ' The married table chains the same way: 0 + (18780 − 7870) × 0.04 = 436.40, and 436.4 +
        ' (21400 − 18780) × 0.0584 = 589.41.
        xt = xd.TaxTables.Add("M")
        xb = xt.Add(240190, 14765.34, 0.0765)
        xb = xt.Add(60750, 3514.46, 0.0627)
        xb = xt.Add(28308, 1073.52, 0.07524)
        xb = xt.Add(21400, 589.41, 0.07008)
        xb = xt.Add(18780, 436.4, 0.0584)
        xb = xt.Add(7870, 0, 0.04)
        xb = xt.Add(0, 0, 0)

        Dim xtd As New alteviaTaxDescription
        xtd.ExcludeCode = pbExclude.ExcludeTaxWH
        xtd.ShortName = "W/H"
        mEmpTaxDecs.Add(xtd)
        xtd.LongName = "Withholding Tax"
        xtd.TaxDefinitions = New alteviaTaxDefinitions

        ' The tax type StateW2MinusFedW2 is set on the same description object that was already
        ' added to mEmpTaxDecs above.
        xtd.TaxType = pbTaxType.StateW2MinusFedW2
        xtd.TaxDefinitions.Add(xd)

        ' The codes S and M match the table names added above. L and X have no table; they only
        ' control the dependent prompts below.
        xplist = New alteviaPickList
        xplist.Add("S", "Single")
        xplist.Add("M", "Married")
        xplist.Add("L", "L-Flat %")
        xplist.Add("X", "Exempt")

        xpp = New alteviaPrompt

        xpp.PickList = xplist
        xpp.Desc = "Status"
        xpp.Type = pbPromptType.PickList
        xpp.ValueType = pbPromptValueType.String
        ' The status prompt defaults to M, so the married table applies unless the user picks
        ' something else.
        xpp.DeftValue = "M"
        xtd.UIPrompts.Add(xpp)

        ' The PromptWhen setting ties the visibility of Exemptions to the Status prompt for the
        ' values X and L.
        xp = New alteviaPrompt
        xp.Desc = "Exemptions"
        xp.Type = pbPromptType.NumberOfExemptions
        xp.SubType = pbPromptSubType.UsesFormulaAEMA
        xp.ValueType = pbPromptValueType.decimal
        xp.DeftValue = 0
        xp.AssocValue = mStdAllow
        xp.PromptWhen = pbPromptWhen.WhenPickListValue
        xp.DependentsOnPrompt = xpp
        xp.DependentsOnValuesArray = New ArrayList(2)
        xp.DependentsOnValuesArray.Add("X")
        xp.DependentsOnValuesArray.Add("L")
        xtd.UIPrompts.Add(xp)

        ' Flat % depends only on the L status. Its default is mDeftSupRate.
        xp = New alteviaPrompt
        xp.Desc = "Flat %"
        xp.Type = pbPromptType.Rate
        xp.ValueType = pbPromptValueType.Rate
        xp.DeftValue = mDeftSupRate
        xp.PromptWhen = pbPromptWhen.AlwaysWhenDependOnPickListValue
        xp.DependentsOnPrompt = xpp
        xp.DependentsOnValuesArray = New ArrayList(1)
        xp.DependentsOnValuesArray.Add("L")
        xtd.UIPrompts.Add(xp)

        ' Added W/H has no dependency, so it is always offered, with a default of zero.
        xp = New alteviaPrompt
        xp.Desc = "Added W/H"
        xp.Type = pbPromptType.Money
        xp.ValueType = pbPromptValueType.money
        xp.DeftValue = 0
        xtd.UIPrompts.Add(xp)

    End Sub

    ''' <summary>
    ''' The AEIC definition has no tax tables. Its amount comes from CalcEmployeeAeicCredit, which
    ''' multiplies the federal credit by this definition's DeftRate.
    ''' </summary>
    Private Shared Sub InitAeic()
        Dim xd As New alteviaTaxDefinition, xp As alteviaPrompt
        xd.TaxRateType = pbTaxRateType.WageBracket
        xd.Name = "AEIC"
        xd.ReqWholeDollarRound = False
        xd.DeftRate = 0
        xd.PreTaxRec = New alteviaPreTaxRecognizer(False)

        Dim xtd As New alteviaTaxDescription
        xtd.ExcludeCode = pbExclude.ExcludeTaxAEIC
        xtd.ShortName = "Adv EIC"
        mEmpTaxDecs.Add(xtd)
        xtd.LongName = "Advanced Earned Income Credit"
        xtd.TaxDefinitions = New alteviaTaxDefinitions
        xtd.TaxType = pbTaxType.Credit

        xtd.TaxDefinitions.Add(xd)
        ' Each pick-list entry carries a code, a label, a rate and a status letter. The
        ' calculation treats the value "0" as no credit.
        xp = xtd.UIPrompts.Add("AEIC")

        xp.Type = pbPromptType.Association
        xp.PickList = New alteviaPickList
        xp.PickList.Add("0", "None", 0, "") ' this is fed
        xp.PickList.Add("1", "One Child", 0.04, "S") ' this is fed
        xp.PickList.Add("2", "Two Children", 0.14, "M") ' this is fed
        xp.PickList.Add("3", "Three+ children", 0.43, "B") ' this is fed
        xp.ValueType = pbPromptValueType.String
        ' The default "0" selects None, which makes both credit calculations set the tax to zero.
        xp.DeftValue = "0" ' the numeric part is extra
    End Sub

    ''' <summary>
    ''' Wisconsin defines no taxes beyond withholding and AEIC.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()
    End Sub

    ''' <summary>
    ''' The instance constructor copies every shared catalog value into the base fields first, so
    ''' InitEmpTaxes and InitEmperTaxes run against this state's data.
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
        MyBase.mFedTaxAmtsNeeded = mFedTaxAmtsNeeded
        mTaxGuideLink = "http://www.revenue.wi.gov/pubs/pb166.pdf"
        mTaxGuideName = "Publication 166"
        mW4Link = "http://www.revenue.wi.gov/forms/with/w-204f.pdf"
        mW4Name = "WT-4"

        InitEmpTaxes()
        InitEmperTaxes()
    End Sub

    ''' <summary>
    ''' Delegates to the description variant when mDescCalc is set. A locked tax is left as it is,
    ''' and the value "0" gives zero. Otherwise the result is the federal object's EmployeeTaxes(1)
    ''' amount times the selected definition's DeftRate, rounded to cents with midpoints going away
    ''' from zero: 41.38 × 0.04 = 1.6552 becomes 1.66. mFedTaxObj has to be populated, which is why
    ''' Init sets mFedTaxAmtsNeeded.
    ''' </summary>
    Protected Overrides Sub CalcEmployeeAeicCredit(ByVal TheTax As alteviaTax)
        If mDescCalc Then
            CalcEmployeeAeicCreditDesc(TheTax)
            Return
        End If

        Dim xt As alteviaTax
        xt = TheTax
        If xt.Locked Then Exit Sub
        If CStr(xt.PromptValues(0)) = "0" Then
            xt.Tax = 0
            Exit Sub
        End If
        Dim xFedCredit As Double = mFedTaxObj.EmployeeTaxes(1).Tax, xpct As Double = xt.SelectedDefinition.DeftRate
        xt.Tax = Math.Round(xFedCredit * xpct, 2, MidpointRounding.AwayFromZero)
        xt = Nothing
    End Sub

    ''' <summary>
    ''' Produces the same Tax value as CalcEmployeeAeicCredit and also fills CalcDesc. The list is
    ''' cleared first, so a locked tax shows one line and a "0" selection shows none.
    ''' </summary>
    Private Sub CalcEmployeeAeicCreditDesc(ByVal TheTax As alteviaTax)
        Dim xstr As String = String.Empty
        Dim xAdd As Boolean = False
        Dim xTax As Double = 0
        ' ----------------------------------------------------------------------------
        'calculates description for the $valueToDate of TheTax
        'to be used when CalcMethodIsDescription = True
        '  1) FILLS IN Tax and CalcDesc for TheTax with $valueToDate; adds well
        ' ----------------------------------------------------------------------------
        Dim xt As alteviaTax
        xt = TheTax
        xt.CalcDesc.Clear()
        ' normal format:
        '       tax: desc
        '       explanation translating $valueToDate of tax to math formula
        '       final description of value and math formula to show how tax $valueToDate was derived 
        '       [follow general format, but this is just an example ... shows calcs to the penny
        '        such as actual rates used and bracket description for IRS marginal tax table;
        '        this is where skill as a accountant translated to programmer comes to play.]

        If xt.Locked Then
            xstr = String.Format("Credit is locked at {0:C}", xt.Tax)
            xt.CalcDesc.Add(xstr)
            Exit Sub
        End If
        If CStr(xt.PromptValues(0)) = "0" Then
            xt.Tax = 0

            Exit Sub
        End If
        xstr = String.Concat(mTaxObjName, ": ", xt.TaxDescription.LongName)
        xt.CalcDesc.Add(xstr)

        Dim xFedCredit As Double = mFedTaxObj.EmployeeTaxes(1).Tax,
            xpct As Double = xt.SelectedDefinition.DeftRate
        xt.Tax = Math.Round(xFedCredit * xpct, 2, MidpointRounding.AwayFromZero)

        ' The rate is scaled to a percent with two decimals, so a rate of 0.04 prints as 4.00%.
        xstr = String.Format("Credit: {0:F}% of Federal AEIC of {1:C} is {2:C}", xpct * 100, xFedCredit, xt.Tax)

        xt.CalcDesc.Add(xstr)

        xt = Nothing

    End Sub

End Class
#End Region


#Region " WV 2016-01 "
' alteviaWV1601 is built in part 005 (TaxCatalog21, 005_AlteviaTaxEngineTaxCatalog21/src/alteviaWV1601.vb).
#If False Then
'added 33282 Changes
Partial Public NotInheritable Class alteviaWV1601
    Inherits alteviaTaxObject

    ''' <summary>
    ''' This class has the same shared-catalog layout as the Wisconsin class. Its mStdAllow of 2000
    ''' is paired with the AE formula subtype instead of AEMA.
    ''' </summary>
    Shared mTaxObjId As pbTaxObjId
    Shared mTaxObjName As String
    Shared mEffectiveDate As Date
    Shared mImplementationDate As Date
    Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Shared mDeftSupRate As Double
    Shared mBonusRate As Double
    Shared mBonusRateTip As String = ""
    Private Const mStdAllow As Double = 2000

    ''' <summary>
    ''' The shared constructor calls Init, which must in turn call InitWH and InitOtherTaxes to fill
    ''' mEmpTaxDecs.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub
    Private Shared Sub InitWH()
        Dim xd As New alteviaTaxDefinition, xp As alteviaPrompt, xpp As alteviaPrompt, xplist As alteviaPickList, xb As alteviaTaxBracket, xt As alteviaTaxTable
        ' Buid the standard W/H using WEP tables (rounded there!)

        xd.TaxRateType = pbTaxRateType.WageBracket
        xd.Name = "W/H"
        ' This definition asks for whole-dollar rounding, unlike Wisconsin's withholding.
        xd.ReqWholeDollarRound = True
        xd.DeftRate = mDeftSupRate

        xd.PreTaxRec = New alteviaPreTaxRecognizer(True)
        xd.PreTaxRec.RecognizePlan(pbPreTaxType.Section125) = True
        xd.PreTaxRec.RecognizePlan(pbPreTaxType.Section401K) = True

        ' The lowest bracket here carries a 3% rate, so tax starts at the first dollar. The
        ' brackets chain: 0 + 10000 × 0.03 = 300, then 300 + 15000 × 0.04 = 900, then 900 + 15000
        ' × 0.045 = 1575.
        xt = xd.TaxTables.Add("N")
        xt.Name = "1 Earner/Job"
        xb = xt.Add(60000, 2775, 0.065)
        xb = xt.Add(40000, 1575, 0.06)
        xb = xt.Add(25000, 900, 0.045)
        xb = xt.Add(10000, 300, 0.04)
        xb = xt.Add(0, 0, 0.03)

        ' The two-earner table chains the same way with smaller thresholds: 180 + (15000 − 6000) ×
        ' 0.04 = 540, and 945 + (36000 − 24000) × 0.06 = 1665.
        xt = xd.TaxTables.Add("M2")
        xt.Name = "2 Earner/Job"
        xb = xt.Add(36000, 1665, 0.065)
        xb = xt.Add(24000, 945, 0.06)
        xb = xt.Add(15000, 540, 0.045)
        xb = xt.Add(6000, 180, 0.04)
        xb = xt.Add(0, 0, 0.03)

        Dim xtd As New alteviaTaxDescription
        xtd.ExcludeCode = pbExclude.ExcludeTaxWH
        xtd.ShortName = "W/H"
        mEmpTaxDecs.Add(xtd)
        xtd.LongName = "Withholding Tax"
        xtd.TaxDefinitions = New alteviaTaxDefinitions
        xtd.TaxType = pbTaxType.StateW2MinusFedW2
        xtd.TaxDefinitions.Add(xd)

        xplist = New alteviaPickList
        ' The codes N and M2 must match the table names added above. L and X drive the dependent
        ' prompts, as in Wisconsin.
        xplist.Add("N", "Normal Table")
        xplist.Add("M2", "Two Earner Table")
        xplist.Add("L", "L-Flat %")
        xplist.Add("X", "Exempt")

        xpp = New alteviaPrompt

        xpp.PickList = xplist
        xpp.Desc = "Status"
        xpp.Type = pbPromptType.PickList
        xpp.ValueType = pbPromptValueType.String
        xpp.DeftValue = "N"
        xtd.UIPrompts.Add(xpp)

        xp = New alteviaPrompt
        xp.Desc = "Exemptions"
        xp.Type = pbPromptType.NumberOfExemptions
        xp.SubType = pbPromptSubType.UsesFormulaAE
        xp.ValueType = pbPromptValueType.decimal
        xp.DeftValue = 0
        xp.AssocValue = mStdAllow
        xp.PromptWhen = pbPromptWhen.WhenPickListValue
        xp.DependentsOnPrompt = xpp
        xp.DependentsOnValuesArray = New ArrayList(2)
        xp.DependentsOnValuesArray.Add("X")
        xp.DependentsOnValuesArray.Add("L")
        xtd.UIPrompts.Add(xp)

        xp = New alteviaPrompt
        xp.Desc = "Flat %"
        xp.Type = pbPromptType.Rate
        xp.ValueType = pbPromptValueType.Rate
        xp.DeftValue = mDeftSupRate
        xp.PromptWhen = pbPromptWhen.AlwaysWhenDependOnPickListValue
        xp.DependentsOnPrompt = xpp
        xp.DependentsOnValuesArray = New ArrayList(1)
        xp.DependentsOnValuesArray.Add("L")
        xtd.UIPrompts.Add(xp)

        xp = New alteviaPrompt
        xp.Desc = "Added W/H"
        xp.Type = pbPromptType.Money
        xp.ValueType = pbPromptValueType.money
        xp.DeftValue = 0
        xtd.UIPrompts.Add(xp)
    End Sub

    ''' <summary>
    ''' Builds the city service tax as one description holding one definition per city. The Pick
    ''' prompt's default "&lt;None&gt;" matches the first definition's name.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()
        Dim xp As alteviaPrompt, xtd As New alteviaTaxDescription, xd As alteviaTaxDefinition, xt As alteviaTaxTable, xb As alteviaTaxBracket
        xtd.ExcludeCode = pbExclude.ExcludeTaxLocalW
        xtd.ShortName = "City Tax"
        xtd.LongName = "City Service Tax"
        xtd.TaxDefinitions = New alteviaTaxDefinitions
        xtd.TaxType = pbTaxType.Other

        xp = New alteviaPrompt
        xp.Desc = xtd.ShortName
        xp.Tip = xtd.LongName & ": "
        xp.Tip &= "Employee contribution; "
        xp.Tip &= "normally paid monthly."
        xp.Type = pbPromptType.Pick
        xp.ValueType = pbPromptValueType.String
        xp.DeftValue = "<None>"
        xtd.UIPrompts.Add(xp)

        mEmpTaxDecs.Add(xtd)

        'None picklist
        xd = New alteviaTaxDefinition
        ' The <None> definition is Flat, with a single all-zero bracket, so choosing it always
        ' yields zero.
        xt = xd.TaxTables.Add("")
        xd.Name = "<None>"
        xd.PreTaxRec = New alteviaPreTaxRecognizer(False)
        xd.TaxRateType = pbTaxRateType.Flat
        xb = xt.Add(0, 0, 0)
        xtd.TaxDefinitions.Add(xd)

        'Charlestons picklist
        xd = New alteviaTaxDefinition
        ' The spelling "Charelston" must stay identical to the name tested in TaxDefCalc and
        ' TaxDefCalcDesc, otherwise their adjustment stops applying.
        xd.Name = "Charelston"
        xd.PreTaxRec = New alteviaPreTaxRecognizer(False)
        ' Every city definition uses SubjectfromtheUIPromptValue with one bracket. Only the second
        ' value differs between cities: 130, 104, 156, 156, 130 and 104.
        xd.TaxRateType = pbTaxRateType.SubjectfromtheUIPromptValue
        xt = xd.TaxTables.Add("")
        xb = xt.Add(0, 130, 0)
        xtd.TaxDefinitions.Add(xd)

        'Fairmont(NR) picklist
        xd = New alteviaTaxDefinition
        xd.Name = "Fairmont(NR)"
        xd.PreTaxRec = New alteviaPreTaxRecognizer(False)
        xd.TaxRateType = pbTaxRateType.SubjectfromtheUIPromptValue
        xt = xd.TaxTables.Add("")
        xb = xt.Add(0, 104, 0)
        xtd.TaxDefinitions.Add(xd)

        'Huntington picklist
        xd = New alteviaTaxDefinition
        xd.Name = "Huntington"
        xd.PreTaxRec = New alteviaPreTaxRecognizer(False)
        xd.TaxRateType = pbTaxRateType.SubjectfromtheUIPromptValue
        xt = xd.TaxTables.Add("")
        xb = xt.Add(0, 156, 0)
        xtd.TaxDefinitions.Add(xd)

        'Morgantown picklist
        xd = New alteviaTaxDefinition
        xd.Name = "Morgantown"
        xd.PreTaxRec = New alteviaPreTaxRecognizer(False)
        xd.TaxRateType = pbTaxRateType.SubjectfromtheUIPromptValue
        xt = xd.TaxTables.Add("")
        xb = xt.Add(0, 156, 0)
        xtd.TaxDefinitions.Add(xd)

        'Parkersburg
        xd = New alteviaTaxDefinition
        xd.Name = "Parkersburg"
        xd.PreTaxRec = New alteviaPreTaxRecognizer(False)
        xd.TaxRateType = pbTaxRateType.SubjectfromtheUIPromptValue
        xt = xd.TaxTables.Add("")
        xb = xt.Add(0, 130, 0)
        xtd.TaxDefinitions.Add(xd)

        'Weirton
        xd = New alteviaTaxDefinition
        xd.Name = "Weirton"
        xd.PreTaxRec = New alteviaPreTaxRecognizer(False)
        xd.TaxRateType = pbTaxRateType.SubjectfromtheUIPromptValue
        xt = xd.TaxTables.Add("")
        xb = xt.Add(0, 104, 0)
        xtd.TaxDefinitions.Add(xd)
    End Sub

    Friend Sub New(ByVal IsDemo As Boolean)
        MyBase.New()
        mIsDemo = IsDemo
        ' Unlike Wisconsin, this constructor also sets mDemoStatus to "N".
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
        mTaxGuideLink = "http://www.state.wv.us/taxrev/uploads/It100-1-a.pdf"
        mTaxGuideName = "Employer's Guide"

        InitEmpTaxes()
        InitEmperTaxes()
    End Sub

    '33282
    Protected Overrides Function TaxDefCalc(ByVal sd As alteviaTaxDefinition, ByVal TheTax As alteviaTax) As Double
        If sd.Name = "Charelston" Then
            Dim xTax As Double
            xTax = MyBase.TaxDefCalc(sd, TheTax)
            If xTax = 8.67 Then xTax = 8.66
            Return xTax
        End If
        Return MyBase.TaxDefCalc(sd, TheTax)
    End Function

    ''' <summary>
    ''' Applies the same 8.67-to-8.66 change in the description pass and records it as an extra
    ''' CalcDesc line, so the shown amount agrees with TaxDefCalc.
    ''' </summary>
    Protected Overrides Function TaxDefCalcDesc(ByVal sd As alteviaTaxDefinition, ByVal TheTax As alteviaTax) As Double
        If sd.Name = "Charelston" Then
            Dim xTax As Double
            xTax = MyBase.TaxDefCalcDesc(sd, TheTax)
            If xTax = 8.67 Then
                xTax = 8.66
                Dim xstr As String = "Charelston regulations require tax to be changed from $8.67 to $8.66"
                TheTax.CalcDesc.Add(xstr)
            End If
            Return xTax
        End If
        Return MyBase.TaxDefCalcDesc(sd, TheTax)
    End Function

End Class
#End If
#End Region


#Region " WY 20070101 "
' alteviaWY0701 is built in part 019 (TaxCatalog25, 019_AlteviaTaxEngineTaxCatalog25/src/alteviaWY0701.vb).
#If False Then
''' <summary>
''' Both InitWH and InitOtherTaxes are empty, so this class adds no employee tax descriptions. Its
''' constructor copies no rate or bonus fields into the base.
''' </summary>
Public NotInheritable Class alteviaWY0701
    Inherits alteviaTaxObject

    Shared mTaxObjId As pbTaxObjId
    Shared mTaxObjName As String
    Shared mEffectiveDate As Date
    Shared mImplementationDate As Date
    Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Shared mDeftSupRate As Double
    Shared mBonusRate As Double
    Shared mBonusRateTip As String = ""

    Shared Sub New()
        Init()
    End Sub
    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.Wyoming
        mTaxObjName = "Wyoming"
        mEffectiveDate = ChangeDate("1-1-2007")
        mImplementationDate = ChangeDate("1-1-2007")

        InitWH()
        InitOtherTaxes()

    End Sub
    Private Shared Sub InitWH()

    End Sub

    Private Shared Sub InitOtherTaxes()

    End Sub
    Friend Sub New(ByVal IsDemo As Boolean)
        MyBase.New()
        mIsDemo = IsDemo
        mDemoStatus = "N"
        MyBase.mImplementationDate = mImplementationDate
        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate
        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs
        InitEmpTaxes()
        InitEmperTaxes()
    End Sub
End Class

#End If
#End Region
