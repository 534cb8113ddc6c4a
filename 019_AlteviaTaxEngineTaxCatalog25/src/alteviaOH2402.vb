' Builds the Ohio withholding and local income-tax catalog once per process and hands it to each
' instance of the tax object. The shared constructor runs Init, which sets identity and rates,
' then calls InitWH before InitOtherTaxes. Withholding is therefore registered ahead of the
' work-city, school district and live-city descriptions. Each instance copies the shared fields
' into the base and builds its taxes. The two overrides recompute earnings for school district and
' live-city taxes: annualize, subtract 650 per exemption read from the withholding prompts, then
' de-annualize. Option Compare Text makes the name checks case-insensitive.
Option Compare Text
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects
Imports System.Math

Partial Public NotInheritable Class alteviaOH2402
    Inherits alteviaTaxObject

#Region " Common initialization "
    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    ''' <summary>
    ''' Also feeds the W/H definition's DeftRate and the Flat % prompt default.
    ''' </summary>
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    ''' <summary>
    ''' Annual allowance per exemption. It is the Exemptions prompt's AssocValue and is subtracted
    ''' once per exemption from annualized earnings in both overrides.
    ''' </summary>
    Const mStdAllow As Double = 650
    ''' <summary>
    ''' Runs once before the type is first used, so every instance is handed the same descriptions
    ''' that Init builds.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub
    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.pbOH
        mTaxObjName = "Ohio"
        ' Catalog 2024 revision 2024-C: Ohio top rate from 4.41 to 3.8%, effective 7/1/24.
        mEffectiveDate = DateChange.ChangeDate("7-1-2024")
        mImplementationDate = DateChange.ChangeDate("7-1-2024")
        ' The default flat rate is the top bracket rate of the W/H table.
        mDeftSupRate = 0.038
        mBonusRate = 0.038
        mBonusRateTip = ""
        ' InitWH reads mDeftSupRate and adds W/H first; GetTaxableEarnings reads it as tax 0.
        InitWH()
        InitOtherTaxes()
    End Sub
    Private Shared mFedTaxAmtsNeeded As Boolean
    ''' <summary>
    ''' Filled once by InitWH and InitOtherTaxes, then assigned to the base in every instance's
    ''' constructor.
    ''' </summary>
    Private Shared ReadOnly mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared ReadOnly mEmperTaxDecs As New alteviaTaxDescriptions
#End Region

    ''' <summary>
    ''' Builds the single W/H definition with one table keyed N, registers its description, and adds
    ''' four prompts in a fixed order: Status, Exemptions, Flat %, Added W/H. The overrides read
    ''' PromptValues(1) and UIPrompts(1) by position, so Exemptions must stay second.
    ''' </summary>
    Private Shared Sub InitWH()
        Dim SD As New alteviaTaxDefinition
        SD.TaxRateType = pbTaxRateType.Table
        SD.Name = "W/H"
        SD.ReqWholeDollarRound = False
        SD.DeftRate = mDeftSupRate
        ' Withholding recognizes both K and M plans, unlike the city definitions below.
        SD.PreTaxRec = New alteviaPreTaxRecognizer(True)
        SD.PreTaxRec.RecognizePlan(pbPreTaxType.KPlan) = True
        SD.PreTaxRec.RecognizePlan(pbPreTaxType.MPlan) = True
        ' Rows run from the highest floor down. Each base equals the row below's base plus the
        ' span times that lower row's rate, e.g. 300.6 + (100000 − 20000) × 0.0299 = 2692.6, and
        ' 175.35 + 5000 × 0.02505 = 300.6.
        Dim T As alteviaTaxTable = SD.TaxTables.Add("N")
        T.Add(100000, 2692.6, 0.038)
        T.Add(20000, 300.6, 0.0299)
        T.Add(15000, 175.35, 0.02505)
        T.Add(10000, 75.1, 0.02005)
        T.Add(5000, 25.05, 0.01001)
        T.Add(0, 0, 0.00501)

        Dim TDesc As New alteviaTaxDescription
        TDesc.ExcludeCode = pbExclude.Withholding
        TDesc.ShortName = "W/H"
        mEmpTaxDecs.Add(TDesc)
        TDesc.LongName = "Withholding Tax"
        TDesc.TaxDefinitions = New alteviaTaxDefinitions
        TDesc.TaxType = pbTaxType.Withholding

        TDesc.TaxDefinitions.Add(SD)
        ' N is the only code that matches a table key; L and X have no table of their own.
        Dim PL As New alteviaPickList
        PL.Add("N", "Normal")
        PL.Add("L", "% of Gross")
        PL.Add("X", "Exempt")

        Dim P2 As New alteviaPrompt
        P2.PickList = PL
        P2.Desc = "Status"
        P2.Type = pbPromptType.pbMarital
        P2.ValueType = pbPromptValueType.String
        P2.DeftValue = "N"
        TDesc.UIPrompts.Add(P2)

        ' Tied to the Status prompt through the values X and L; AssocValue carries the 650
        ' allowance.
        Dim P As New alteviaPrompt
        P.Desc = "Exemptions"
        P.Type = pbPromptType.GetValue
        P.SubType = pbPromptSubType.NbrExempt
        P.ValueType = pbPromptValueType.Integer
        P.DeftValue = 0
        P.AssocValue = mStdAllow
        P.PromptWhen = pbPromptWhen.Default
        P.DependentsOnPrompt = P2
        P.DependentsOnValuesArray = New ArrayList(2)
        P.DependentsOnValuesArray.Add("X")
        P.DependentsOnValuesArray.Add("L")
        TDesc.UIPrompts.Add(P)

        ' Tied to Status only through the value L; it is asked as needed and defaults to the 3.8%
        ' supplemental rate.
        P = New alteviaPrompt
        P.Desc = "Flat %"
        P.Type = pbPromptType.GetPercentage
        P.ValueType = pbPromptValueType.Amount
        P.DeftValue = mDeftSupRate
        P.PromptWhen = pbPromptWhen.AsNeeded
        P.DependentsOnPrompt = P2
        P.DependentsOnValuesArray = New ArrayList(1)
        P.DependentsOnValuesArray.Add("L")
        TDesc.UIPrompts.Add(P)

        P = New alteviaPrompt
        P.Desc = "Added W/H"
        P.Type = pbPromptType.AddBackAmount
        P.ValueType = pbPromptValueType.Monetary
        P.DeftValue = 0
        TDesc.UIPrompts.Add(P)

    End Sub
    ''' <summary>
    ''' Adds three more employee descriptions after W/H, each with a locality or percent prompt and
    ''' a list of named definitions: work-city tax, school district tax and live-city tax. Most
    ''' definitions share one pre-tax recognizer, PTR, so a change to PTR reaches every definition
    ''' that holds it.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()
        Dim P As alteviaPrompt
        Dim PTR As alteviaPreTaxRecognizer
        Dim LastCityTaxPrompt As alteviaPrompt

        Dim TaxDesc As New alteviaTaxDescription
        TaxDesc.ExcludeCode = pbExclude.IncomeTax
        TaxDesc.ShortName = "City Tax"
        TaxDesc.LongName = "City Income Tax"
        TaxDesc.TaxDefinitions = New alteviaTaxDefinitions
        TaxDesc.TaxType = pbTaxType.IncomeTax
        ' Locality picker defaulting to <Other>. The City% prompt below is tied to it through that
        ' same value.
        P = New alteviaPrompt
        LastCityTaxPrompt = P
        P.Desc = TaxDesc.ShortName
        P.Type = pbPromptType.pbPickLocality
        P.ValueType = pbPromptValueType.String
        P.DeftValue = "<Other>"
        TaxDesc.UIPrompts.Add(P)
        mEmpTaxDecs.Add(TaxDesc)
        P = New alteviaPrompt()
        P.Desc = "City%"
        P.Type = pbPromptType.GetPercentage
        P.ValueType = pbPromptValueType.Amount
        P.DeftValue = 0
        P.PromptWhen = pbPromptWhen.AsNeeded
        P.DependentsOnPrompt = CType(LastCityTaxPrompt, IPrompt)
        P.DependentsOnValuesArray = New ArrayList(1)
        P.DependentsOnValuesArray.Add("<Other>")
        TaxDesc.UIPrompts.Add(P)
        'Enough with the general stuff:  Lets define the City tax instances
        PTR = New alteviaPreTaxRecognizer(True)
        ' PTR is one object. Turning M plans off here applies to every work-city and live-city
        ' definition given PTR.
        PTR.RecognizePlan(pbPreTaxType.MPlan) = False
        Dim TaxDef As New alteviaTaxDefinition
        TaxDef = New alteviaTaxDefinition
        ' The catch-all <Other> entry has a single bracket with a zero rate.
        Dim TT As alteviaTaxTable = TaxDef.TaxTables.Add("")
        TaxDef.Name = "<Other>"
        TaxDef.PreTaxRec = PTR
        TaxDef.TaxRateType = pbTaxRateType.SimpleRate
        Dim TB As alteviaTaxBracket = TT.Add(0, 0, 0)
        TaxDesc.TaxDefinitions.Add(TaxDef)

        ' Each named city is a SimpleRate definition with one bracket at floor 0, whose third
        ' argument is the city's rate, e.g. 0.0250 for 2.5%.
        TaxDef = New alteviaTaxDefinition
        TaxDef.Name = "Akron"
        TaxDef.PreTaxRec = PTR
        TaxDef.TaxRateType = pbTaxRateType.SimpleRate
        TT = TaxDef.TaxTables.Add("")
        TB = TT.Add(0, 0, 0.0250)
        TaxDesc.TaxDefinitions.Add(TaxDef)

        TaxDef = New alteviaTaxDefinition
        TaxDef.Name = "Cincinnati"
        TaxDef.PreTaxRec = PTR
        TaxDef.TaxRateType = pbTaxRateType.SimpleRate
        TT = TaxDef.TaxTables.Add("")
        TB = TT.Add(0, 0, 0.0180)
        TaxDesc.TaxDefinitions.Add(TaxDef)

        TaxDef = New alteviaTaxDefinition
        TaxDef.Name = "Cleveland"
        TaxDef.PreTaxRec = PTR
        TaxDef.TaxRateType = pbTaxRateType.SimpleRate
        TT = TaxDef.TaxTables.Add("")
        TB = TT.Add(0, 0, 0.0250)
        TaxDesc.TaxDefinitions.Add(TaxDef)

        TaxDef = New alteviaTaxDefinition
        TaxDef.Name = "Columbus"
        TaxDef.PreTaxRec = PTR
        TaxDef.TaxRateType = pbTaxRateType.SimpleRate
        TT = TaxDef.TaxTables.Add("")
        TB = TT.Add(0, 0, 0.0250)
        TaxDesc.TaxDefinitions.Add(TaxDef)

        TaxDef = New alteviaTaxDefinition
        TaxDef.Name = "Dayton"
        TaxDef.PreTaxRec = PTR
        TaxDef.TaxRateType = pbTaxRateType.SimpleRate
        TT = TaxDef.TaxTables.Add("")
        TB = TT.Add(0, 0, 0.0250)
        TaxDesc.TaxDefinitions.Add(TaxDef)

        TaxDef = New alteviaTaxDefinition
        TaxDef.Name = "Toledo"
        TaxDef.PreTaxRec = PTR
        TaxDef.TaxRateType = pbTaxRateType.SimpleRate
        TT = TaxDef.TaxTables.Add("")
        TB = TT.Add(0, 0, 0.0250)
        TaxDesc.TaxDefinitions.Add(TaxDef)

        ' Table-type entry carrying two nested definitions. Its rows give 93208.5 × 0.0040945 =
        ' 381.64 as the base of the top row, and that row adds at rate 0. Read as floor, base and
        ' marginal rate, this caps the tax at 381.64.
        TaxDef = New alteviaTaxDefinition
        TT = TaxDef.TaxTables.Add("")
        TaxDef.PreTaxRec = PTR
        TaxDef.TaxRateType = pbTaxRateType.Table
        TaxDef.Name = "Toyota Boone (NR)"
        TB = TT.Add(93208.5, 381.64, 0)
        TB = TT.Add(0, 0, 0.0040945)
        TaxDesc.TaxDefinitions.Add(TaxDef)
        TaxDef.NestedDefinitions = New alteviaTaxDefinitions

        ' Same capped pattern: 33333 × 0.00075 ≈ 25, and the top row adds at rate 0.
        Dim ND As New alteviaTaxDefinition
        ND.Name = "SCMH Tax"
        ND.TaxRateType = pbTaxRateType.Table
        ND.PreTaxRec = PTR
        TT = ND.TaxTables.Add("")
        TB = TT.Add(33333, 25, 0)
        TB = TT.Add(0, 0, 0.00075)
        TaxDef.NestedDefinitions.Add(ND)

        ND = New alteviaTaxDefinition
        ND.Name = "City Of Erlanger"
        ND.TaxRateType = pbTaxRateType.SimpleRate
        ' Gets its own recognizer instead of PTR, so changes made to PTR do not reach it.
        ND.PreTaxRec = New alteviaPreTaxRecognizer(True)
        TT = ND.TaxTables.Add("")
        TB = TT.Add(0, 0, 0.0075)
        TaxDef.NestedDefinitions.Add(ND)

        TaxDef = New alteviaTaxDefinition
        TaxDef.Name = "Youngstown"
        TaxDef.PreTaxRec = PTR
        TaxDef.TaxRateType = pbTaxRateType.SimpleRate
        TT = TaxDef.TaxTables.Add("")
        TB = TT.Add(0, 0, 0.0275)
        TaxDesc.TaxDefinitions.Add(TaxDef)

        TaxDef = New alteviaTaxDefinition
        TaxDef.Name = "Wooster"
        TaxDef.PreTaxRec = PTR
        TaxDef.TaxRateType = pbTaxRateType.SimpleRate
        TT = TaxDef.TaxTables.Add("")
        TB = TT.Add(0, 0, 0.0150)
        TaxDesc.TaxDefinitions.Add(TaxDef)

        ' The school district description has one percent prompt and only an <Other> definition.
        ' Its SchoolDistIncomeTax code sends it through the exemption-reducing overrides.
        TaxDesc = New alteviaTaxDescription
        TaxDesc.ExcludeCode = pbExclude.SchoolDistIncomeTax
        TaxDesc.ShortName = "SDIT"
        TaxDesc.LongName = "School District Income Tax"
        TaxDesc.TaxDefinitions = New alteviaTaxDefinitions
        TaxDesc.TaxType = pbTaxType.IncomeTax
        P = New alteviaPrompt
        P.Desc = "School Dist%"
        P.Type = pbPromptType.GetPercentage
        P.ValueType = pbPromptValueType.Amount
        P.DeftValue = 0.0
        TaxDesc.UIPrompts.Add(P)
        mEmpTaxDecs.Add(TaxDesc)

        ' Sets M plans off again on the shared PTR. The SDIT definition below takes a fresh
        ' recognizer instead.
        PTR.RecognizePlan(pbPreTaxType.MPlan) = False
        TaxDef = New alteviaTaxDefinition
        TT = TaxDef.TaxTables.Add("")
        TaxDef.Name = "<Other>"
        TaxDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
        TaxDef.TaxRateType = pbTaxRateType.SimpleRate
        TB = TT.Add(0, 0, 0)
        TaxDesc.TaxDefinitions.Add(TaxDef)

        ' Mirrors the work-city list, with Akron and Toledo at 0.0225, Wooster at 0.01 and no
        ' nested entry. Its OtherIncomeTax code routes it through the exemption-reducing
        ' overrides.
        TaxDesc = New alteviaTaxDescription
        TaxDesc.ExcludeCode = pbExclude.OtherIncomeTax
        TaxDesc.ShortName = "City-Tax(Live)"
        TaxDesc.LongName = "City Income Tax (Live)"
        TaxDesc.TaxDefinitions = New alteviaTaxDefinitions
        TaxDesc.TaxType = pbTaxType.IncomeTax
        P = New alteviaPrompt
        LastCityTaxPrompt = P
        P.Desc = TaxDesc.ShortName
        P.Type = pbPromptType.pbPickLocality
        P.ValueType = pbPromptValueType.String
        P.DeftValue = "<Other>"
        TaxDesc.UIPrompts.Add(P)
        mEmpTaxDecs.Add(TaxDesc)
        P = New alteviaPrompt()
        P.Desc = "City-Tx(Live)%"
        P.Type = pbPromptType.GetPercentage
        P.ValueType = pbPromptValueType.Amount
        P.DeftValue = 0.0
        P.PromptWhen = pbPromptWhen.AsNeeded
        P.DependentsOnPrompt = CType(LastCityTaxPrompt, IPrompt)
        P.DependentsOnValuesArray = New ArrayList(1)
        P.DependentsOnValuesArray.Add("<Other>")
        TaxDesc.UIPrompts.Add(P)
        'Enough with the general stuff:  Lets define the City tax instances

        TaxDef = New alteviaTaxDefinition
        TT = TaxDef.TaxTables.Add("")
        TaxDef.Name = "<Other>"
        TaxDef.PreTaxRec = PTR
        TaxDef.TaxRateType = pbTaxRateType.SimpleRate
        TB = TT.Add(0, 0, 0)
        TaxDesc.TaxDefinitions.Add(TaxDef)

        TaxDef = New alteviaTaxDefinition
        TaxDef.Name = "Akron"
        TaxDef.PreTaxRec = PTR
        TaxDef.TaxRateType = pbTaxRateType.SimpleRate
        TT = TaxDef.TaxTables.Add("")
        TB = TT.Add(0, 0, 0.0225)
        TaxDesc.TaxDefinitions.Add(TaxDef)

        TaxDef = New alteviaTaxDefinition
        TaxDef.Name = "Cincinnati"
        TaxDef.PreTaxRec = PTR
        TaxDef.TaxRateType = pbTaxRateType.SimpleRate
        TT = TaxDef.TaxTables.Add("")
        TB = TT.Add(0, 0, 0.0180)
        TaxDesc.TaxDefinitions.Add(TaxDef)

        TaxDef = New alteviaTaxDefinition
        TaxDef.Name = "Cleveland"
        TaxDef.PreTaxRec = PTR
        TaxDef.TaxRateType = pbTaxRateType.SimpleRate
        TT = TaxDef.TaxTables.Add("")
        TB = TT.Add(0, 0, 0.0250)
        TaxDesc.TaxDefinitions.Add(TaxDef)

        TaxDef = New alteviaTaxDefinition
        TaxDef.Name = "Columbus"
        TaxDef.PreTaxRec = PTR
        TaxDef.TaxRateType = pbTaxRateType.SimpleRate
        TT = TaxDef.TaxTables.Add("")
        TB = TT.Add(0, 0, 0.0250)
        TaxDesc.TaxDefinitions.Add(TaxDef)

        TaxDef = New alteviaTaxDefinition
        TaxDef.Name = "Dayton"
        TaxDef.PreTaxRec = PTR
        TaxDef.TaxRateType = pbTaxRateType.SimpleRate
        TT = TaxDef.TaxTables.Add("")
        TB = TT.Add(0, 0, 0.0250)
        TaxDesc.TaxDefinitions.Add(TaxDef)

        TaxDef = New alteviaTaxDefinition
        TaxDef.Name = "Toledo"
        TaxDef.PreTaxRec = PTR
        TaxDef.TaxRateType = pbTaxRateType.SimpleRate
        TT = TaxDef.TaxTables.Add("")
        TB = TT.Add(0, 0, 0.0225)
        TaxDesc.TaxDefinitions.Add(TaxDef)

        TaxDef = New alteviaTaxDefinition
        TaxDef.Name = "Youngstown"
        TaxDef.PreTaxRec = PTR
        TaxDef.TaxRateType = pbTaxRateType.SimpleRate
        TT = TaxDef.TaxTables.Add("")
        TB = TT.Add(0, 0, 0.0275)
        TaxDesc.TaxDefinitions.Add(TaxDef)

        TaxDef = New alteviaTaxDefinition
        TaxDef.Name = "Wooster"
        TaxDef.PreTaxRec = PTR
        TaxDef.TaxRateType = pbTaxRateType.SimpleRate
        TT = TaxDef.TaxTables.Add("")
        TB = TT.Add(0, 0, 0.01)
        TaxDesc.TaxDefinitions.Add(TaxDef)

    End Sub

    ''' <summary>
    ''' Copies the shared catalog and rates into the base before InitEmpTaxes and InitEmperTaxes are
    ''' called. The demo status N matches the default Status code.
    ''' </summary>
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
        MyBase.mDeftSupRate = mDeftSupRate
        MyBase.mBonusRate = mBonusRate
        MyBase.mBonusRateTip = mBonusRateTip

        InitEmpTaxes()
        InitEmperTaxes()
        mTaxGuideLink = "https://dam.assets.ohio.gov/image/upload/tax.ohio.gov/employer_withholding/wht_optionalcomputerformula_2023.pdf"
        mTaxGuideName = "Employer Withholding Instrctions"
        mW4Link = "http://www.tax.ohio.gov/portals/0/forms/employer_withholding/generic/wth_it4.pdf"
        mW4Name = "IT-4"

    End Sub

    ''' <summary>
    ''' Only school district and live-city taxes are adjusted; every other tax returns the base
    ''' result unchanged. The base amount is annualized, reduced by the Exemptions value times 650,
    ''' and de-annualized. Example with a factor of 26: 1,000 becomes 26,000, two exemptions
    ''' subtract 1,300 to give 24,700, and that de-annualizes to 950. No floor is applied, so
    ''' exemptions larger than earnings give a negative result.
    ''' </summary>
    Protected Overrides Function GetTaxableEarnings(ByVal TheTax As alteviaTax, ByVal SD As alteviaTaxDefinition, ByRef Neg As Boolean) As Double
        If (TheTax.TaxDescription.ExcludeCode <> pbExclude.SchoolDistIncomeTax) AndAlso (TheTax.TaxDescription.ExcludeCode <> pbExclude.OtherIncomeTax) Then Return MyBase.GetTaxableEarnings(TheTax, SD, Neg)

        Dim GrossEarnings As Double = MyBase.GetTaxableEarnings(TheTax, SD, Neg)
        GrossEarnings = Annualize(GrossEarnings)
        ' Reads the second prompt value of the first employee tax; CType throws if that value
        ' cannot convert to Double.
        Dim NbrExempts As Double = CType(Me.mEmpTaxes(0).PromptValues(1), Double)
        GrossEarnings -= NbrExempts * mStdAllow
        GrossEarnings = DeAnnualize(GrossEarnings)
        Return GrossEarnings
    End Function

    ''' <summary>
    ''' Repeats GetTaxableEarnings step for step while writing each step to CalcDesc, so the two
    ''' must be changed together. The exemption line is always added, e.g. "$26,000.00 reduced by
    ''' 2(Exemptions=650) is $24,700.00" under a US culture. The annualize and de-annualize lines
    ''' are added only when AnnualizationFactor is not 1.
    ''' </summary>
    Protected Overrides Function GetTaxableEarningsDesc(ByVal TheTax As alteviaTax, ByVal SD As alteviaTaxDefinition, ByRef Neg As Boolean) As Double
        If (TheTax.TaxDescription.ExcludeCode <> pbExclude.SchoolDistIncomeTax) AndAlso (TheTax.TaxDescription.ExcludeCode <> pbExclude.OtherIncomeTax) Then Return MyBase.GetTaxableEarningsDesc(TheTax, SD, Neg)
        ' An <Other> definition with OverRideRate -1 returns 0 and writes no lines; under Option
        ' Compare Text the name match ignores case.
        If (SD.Name = "<Other>") AndAlso (TheTax.OverRideRate = -1D) Then Return 0
        Dim Annualization As String
        Dim ExemptStr As String
        Dim NbrExempts As Double

        Dim GrossEarnings As Double = MyBase.GetTaxableEarningsDesc(TheTax, SD, Neg)
        Dim OrigValue As Double = GrossEarnings
        GrossEarnings = Annualize(GrossEarnings)
        If mPayPeriodMgr.AnnualizationFactor <> 1D Then
            Annualization = String.Format("{0:C} annualized is {1:C}", OrigValue, GrossEarnings)
            TheTax.CalcDesc.Add(Annualization)
        End If
        NbrExempts = CType(Me.mEmpTaxes(0).PromptValues(1), Double)
        ' The message uses the label of the first tax's second prompt, which is "Exemptions".
        ExemptStr = Me.mEmpTaxes(0).TaxDescription.UIPrompts(1).Desc()
        OrigValue = GrossEarnings
        GrossEarnings -= NbrExempts * mStdAllow
        ExemptStr = String.Format("{0:C} reduced by {1:N0}({2}={3:N0}) is {4:C}", OrigValue, NbrExempts, ExemptStr, mStdAllow, GrossEarnings)
        TheTax.CalcDesc.Add(ExemptStr)
        OrigValue = GrossEarnings
        GrossEarnings = DeAnnualize(GrossEarnings)
        If mPayPeriodMgr.AnnualizationFactor <> 1D Then
            Annualization = String.Format("{0:C} de-annualized is {1:C}", OrigValue, GrossEarnings)
            TheTax.CalcDesc.Add(Annualization)
        End If
        Return GrossEarnings
    End Function

End Class 'alteviaOH2402
