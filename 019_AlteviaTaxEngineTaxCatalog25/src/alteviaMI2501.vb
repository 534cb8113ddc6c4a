' Builds the Michigan withholding setup once, in the shared constructor. It holds two employee tax
' descriptions: a flat-rate withholding tax, and a city income tax with an editable "<Other>"
' entry plus fixed city entries, each with its own rate and per-exemption amount. Each instance
' made through the Friend constructor copies these shared values into the base tax object fields,
' then runs the base InitEmpTaxes and InitEmperTaxes. For city taxes the two overrides annualize
' the base taxable earnings, subtract exemptions times the entry's exempt amount, floor the result
' at zero and de-annualize it, and the Desc variant also writes each step to CalcDesc. Option
' Compare Text makes the "<Other>" name test case-insensitive.
Option Compare Text
#Region " Imports "
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2
#End Region
Partial Public NotInheritable Class alteviaMI2501
    Inherits Altevia.TaxEngine.TaxObjects.alteviaTaxObject
#Region " Variables "
    ''' <summary>
    ''' These shared fields have the same names as base fields, so unqualified uses in this class
    ''' read the shared copies; the instance constructor copies them into the MyBase fields.
    ''' </summary>
    Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    ''' <summary>
    ''' Filled once by InitWH and then InitOtherTaxes, so index 0 is withholding and index 1 is city
    ''' tax; InitOtherTaxes reads index 0 and relies on this order.
    ''' </summary>
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    ''' <summary>
    ''' No employer tax description is added in this class, so this collection stays empty.
    ''' </summary>
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    ''' <summary>
    ''' Per-exemption amount, attached to the withholding Exemptions prompt as its AssocValue.
    ''' </summary>
    Private Const mStdAllow As Double = 5800
    Private Shared mFedTaxAmtsNeeded As Boolean
#End Region
#Region " Shared Consructor and Init "
    Shared Sub New()
        '2025 parameters
        Init()
    End Sub

    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.MI
        mTaxObjName = "Michigan"
        mEffectiveDate = DateChange.ChangeDate("1-1-2025")
        mImplementationDate = DateChange.ChangeDate("1-1-2025")
        ' Michigan's 2025 flat rate of 4.25%. InitWH reads it for the table N row and the Flat %
        ' prompt, so it is set first.
        mDeftSupRate = 0.0425
        ' The bonus rate is the same as the flat withholding rate.
        mBonusRate = mDeftSupRate
        ' InitWH must run before InitOtherTaxes, because the city definitions take their pre-tax
        ' recognizer from the first withholding definition.
        InitWH()
        InitOtherTaxes()
    End Sub
    Private Shared Sub InitWH()
        Dim TD As New alteviaTaxDefinition
        TD.TaxRateType = pbTaxRateType.F_of_S_per_Allow
        TD.Name = "W/H"
        TD.ReqWholeDollarRound = False
        TD.DeftRate = mDeftSupRate
        ' The 414h and 125 plans are switched on here, and every city definition later reuses this
        ' same recognizer object.
        TD.PreTaxRec = New alteviaPreTaxRecognizer(True)
        TD.PreTaxRec.RecognizePlan(pbPreTaxType._414h) = True
        TD.PreTaxRec.RecognizePlan(pbPreTaxType._125) = True
        Dim GT As alteviaTaxTable
        ' Only table key "N" is defined, matching the Normal status code; its single bracket
        ' starts at zero with no base amount and applies the flat rate.
        GT = TD.TaxTables.Add("N")
        GT.Add(0, 0, mDeftSupRate)

        Dim TDC As New alteviaTaxDescription
        TDC.ExcludeCode = pbExclude.Exempt_All
        TDC.ShortName = "W/H"
        mEmpTaxDecs.Add(TDC)
        TDC.LongName = "Withholding Tax"
        TDC.TaxDefinitions = New alteviaTaxDefinitions
        TDC.TaxType = pbTaxType.SUT
        TDC.TaxDefinitions.Add(TD)
        ' Prompt order matters: GetTaxableEarnings reads PromptValues(1) and UIPrompts(1) as
        ' Exemptions, so a prompt inserted before it would change the city exemption multiplier.
        Dim SS As New alteviaPickList
        SS.Add("N", "Normal")
        SS.Add("L", "% of Gross")
        SS.Add("X", "Exempt")
        Dim SP As New alteviaPrompt
        SP.PickList = SS
        SP.Desc = "Status"
        SP.Type = pbPromptType.List
        SP.ValueType = pbPromptValueType.String
        SP.DeftValue = "N"
        TDC.UIPrompts.Add(SP)

        Dim PP As New alteviaPrompt
        PP.Desc = "Exemptions"
        PP.Type = pbPromptType.Multiplier
        PP.SubType = pbPromptSubType.Exemptions
        PP.ValueType = pbPromptValueType.Long
        PP.DeftValue = CLng(0)
        PP.AssocValue = mStdAllow
        ' Hidden while Status is X or L.
        PP.PromptWhen = pbPromptWhen.pbHideWhenValue
        PP.DependentsOnPrompt = SP
        PP.DependentsOnValuesArray = New ArrayList(2)
        PP.DependentsOnValuesArray.Add("X")
        PP.DependentsOnValuesArray.Add("L")
        TDC.UIPrompts.Add(PP)

        PP = New alteviaPrompt
        PP.Desc = "Flat %"
        PP.Type = pbPromptType.pbSuplemental
        PP.ValueType = pbPromptValueType.Percent
        PP.DeftValue = mDeftSupRate
        ' Shown only while Status is L, and it defaults to the flat rate.
        PP.PromptWhen = pbPromptWhen.pbHideWhenNotValue
        PP.DependentsOnPrompt = SP
        PP.DependentsOnValuesArray = New ArrayList(1)
        PP.DependentsOnValuesArray.Add("L")
        TDC.UIPrompts.Add(PP)

        PP = New alteviaPrompt
        PP.Desc = "Added W/H"
        PP.Type = pbPromptType.Currency
        PP.ValueType = pbPromptValueType.Currency
        PP.DeftValue = CLng(0)
        TDC.UIPrompts.Add(PP)
    End Sub
    ''' <summary>
    ''' Builds the city tax description: a CriteriaList prompt whose default is "&lt;Other&gt;",
    ''' City % and City Exempt Val prompts visible only for "&lt;Other&gt;", then one definition for
    ''' "&lt;Other&gt;" and one for each named city entry.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()
        Dim PP As New alteviaPrompt
        Dim TD As alteviaTaxDefinition
        Dim TDC As New alteviaTaxDescription
        Dim SolePrompt As pbInterfaces2.IPrompt
        TDC.ExcludeCode = pbExclude.City_Tax
        TDC.ShortName = "City Tax"
        TDC.LongName = "City Income Tax"
        TDC.TaxDefinitions = New alteviaTaxDefinitions
        TDC.TaxType = pbTaxType.CityIncome
        With PP
            ' SolePrompt keeps the first prompt so the later prompts can depend on it after PP is
            ' reassigned.
            SolePrompt = PP
            .Desc = TDC.ShortName
            .Type = pbPromptType.CriteriaList
            .ValueType = pbPromptValueType.String
            ' This default must match the "<Other>" definition name and the dependency values
            ' below, or the dependent prompts and the exempt-amount override stop lining up.
            .DeftValue = "<Other>"
        End With
        TDC.UIPrompts.Add(PP)
        mEmpTaxDecs.Add(TDC)

        PP = New alteviaPrompt
        PP.Desc = "City %"
        PP.Type = pbPromptType.pbRate
        PP.ValueType = pbPromptValueType.Percent
        PP.DeftValue = 0
        PP.PromptWhen = pbPromptWhen.pbHideWhenNotValue
        PP.DependentsOnPrompt = SolePrompt
        PP.DependentsOnValuesArray = New ArrayList(1)
        PP.DependentsOnValuesArray.Add("<Other>")
        TDC.UIPrompts.Add(PP)

        PP = New alteviaPrompt
        PP.Desc = "City Exempt Val"
        PP.Type = pbPromptType.TaxBasedOn
        PP.ValueType = pbPromptValueType.Currency
        ' This is prompt index 2 of the city description; for "<Other>" GetTaxableEarnings uses
        ' its value as the per-exemption amount in place of MiscAmt.
        PP.DeftValue = 600
        PP.PromptWhen = pbPromptWhen.pbHideWhenNotValue
        PP.DependentsOnPrompt = SolePrompt
        PP.DependentsOnValuesArray = New ArrayList(1)
        PP.DependentsOnValuesArray.Add("<Other>")
        TDC.UIPrompts.Add(PP)

        ' The city definitions reuse the withholding recognizer, so they recognize the same
        ' pre-tax plans.
        Dim PreTaxRec As alteviaPreTaxRecognizer = mEmpTaxDecs(0).TaxDefinitions(0).PreTaxRec
        Dim GT As alteviaTaxTable
        Dim GB As alteviaTaxBracket
        TD = New alteviaTaxDefinition
        ' Each city definition gets one table with an empty key and one bracket from zero with no
        ' base amount. MiscAmt is the per-exemption amount that GetTaxableEarnings subtracts
        ' before the rate applies.
        GT = TD.TaxTables.Add("")
        TD.Name = "<Other>"
        TD.PreTaxRec = PreTaxRec
        TD.TaxRateType = pbTaxRateType.F_of_Fed
        TD.MiscAmt = 600
        ' The "<Other>" bracket rate is zero; the rate the user edits for it is the City % prompt.
        GB = GT.Add(0, 0, 0)
        TDC.TaxDefinitions.Add(TD)

        TD = New alteviaTaxDefinition
        ' Every (R) entry below has the same MiscAmt as its (NR) partner and twice its rate, e.g.
        ' 0.01 against 0.005 for this pair.
        TD.Name = "Battle Creek(R)"
        TD.PreTaxRec = PreTaxRec
        TD.TaxRateType = pbTaxRateType.F_of_Fed
        TD.MiscAmt = 1500
        GT = TD.TaxTables.Add("")
        GB = GT.Add(0, 0, 0.01)
        TDC.TaxDefinitions.Add(TD)

        TD = New alteviaTaxDefinition
        TD.Name = "Battle Creek(NR)"
        TD.PreTaxRec = PreTaxRec
        TD.TaxRateType = pbTaxRateType.F_of_Fed
        TD.MiscAmt = 1500
        GT = TD.TaxTables.Add("")
        GB = GT.Add(0, 0, 0.005)
        TDC.TaxDefinitions.Add(TD)

        TD = New alteviaTaxDefinition
        TD.Name = "Detroit(R)"
        TD.PreTaxRec = PreTaxRec
        TD.TaxRateType = pbTaxRateType.F_of_Fed
        TD.MiscAmt = 600
        GT = TD.TaxTables.Add("")
        GB = GT.Add(0, 0, 0.024)
        TDC.TaxDefinitions.Add(TD)

        TD = New alteviaTaxDefinition
        TD.Name = "Detroit(NR)"
        TD.PreTaxRec = PreTaxRec
        TD.TaxRateType = pbTaxRateType.F_of_Fed
        TD.MiscAmt = 600
        GT = TD.TaxTables.Add("")
        GB = GT.Add(0, 0, 0.012)
        TDC.TaxDefinitions.Add(TD)

        TD = New alteviaTaxDefinition
        TD.Name = "Grand Rapids(R)"
        TD.PreTaxRec = PreTaxRec
        TD.TaxRateType = pbTaxRateType.F_of_Fed
        TD.MiscAmt = 1000
        GT = TD.TaxTables.Add("")
        GB = GT.Add(0, 0, 0.015)
        TDC.TaxDefinitions.Add(TD)

        TD = New alteviaTaxDefinition
        TD.Name = "Grand Rapids(NR)"
        TD.PreTaxRec = PreTaxRec
        TD.TaxRateType = pbTaxRateType.F_of_Fed
        TD.MiscAmt = 1000
        GT = TD.TaxTables.Add("")
        GB = GT.Add(0, 0, 0.0075)
        TDC.TaxDefinitions.Add(TD)

        TD = New alteviaTaxDefinition
        TD.Name = "Grayling(R)"
        TD.PreTaxRec = PreTaxRec
        TD.TaxRateType = pbTaxRateType.F_of_Fed
        TD.MiscAmt = 1500
        GT = TD.TaxTables.Add("")
        GB = GT.Add(0, 0, 0.01)
        TDC.TaxDefinitions.Add(TD)

        TD = New alteviaTaxDefinition
        TD.Name = "Grayling(NR)"
        TD.PreTaxRec = PreTaxRec
        TD.TaxRateType = pbTaxRateType.F_of_Fed
        TD.MiscAmt = 1500
        GT = TD.TaxTables.Add("")
        GB = GT.Add(0, 0, 0.005)
        TDC.TaxDefinitions.Add(TD)

        TD = New alteviaTaxDefinition
        TD.Name = "Highland Park(R)"
        TD.PreTaxRec = PreTaxRec
        TD.TaxRateType = pbTaxRateType.F_of_Fed
        TD.MiscAmt = 600
        GT = TD.TaxTables.Add("")
        GB = GT.Add(0, 0, 0.02)
        TDC.TaxDefinitions.Add(TD)

        TD = New alteviaTaxDefinition
        TD.Name = "Highland Park(NR)"
        TD.PreTaxRec = PreTaxRec
        TD.TaxRateType = pbTaxRateType.F_of_Fed
        TD.MiscAmt = 600
        GT = TD.TaxTables.Add("")
        GB = GT.Add(0, 0, 0.01)
        TDC.TaxDefinitions.Add(TD)

        TD = New alteviaTaxDefinition
        TD.Name = "Hudson(R)"
        TD.PreTaxRec = PreTaxRec
        TD.TaxRateType = pbTaxRateType.F_of_Fed
        TD.MiscAmt = 1000
        GT = TD.TaxTables.Add("")
        GB = GT.Add(0, 0, 0.01)
        TDC.TaxDefinitions.Add(TD)

        TD = New alteviaTaxDefinition
        TD.Name = "Hudson(NR)"
        TD.PreTaxRec = PreTaxRec
        TD.TaxRateType = pbTaxRateType.F_of_Fed
        TD.MiscAmt = 1000
        GT = TD.TaxTables.Add("")
        GB = GT.Add(0, 0, 0.005)
        TDC.TaxDefinitions.Add(TD)

        TD = New alteviaTaxDefinition
        TD.Name = "Ionia(R)"
        TD.PreTaxRec = PreTaxRec
        TD.TaxRateType = pbTaxRateType.F_of_Fed
        TD.MiscAmt = 700
        GT = TD.TaxTables.Add("")
        GB = GT.Add(0, 0, 0.01)
        TDC.TaxDefinitions.Add(TD)

        TD = New alteviaTaxDefinition
        TD.Name = "Ionia(NR)"
        TD.PreTaxRec = PreTaxRec
        TD.TaxRateType = pbTaxRateType.F_of_Fed
        TD.MiscAmt = 700
        GT = TD.TaxTables.Add("")
        GB = GT.Add(0, 0, 0.005)
        TDC.TaxDefinitions.Add(TD)

        TD = New alteviaTaxDefinition
        TD.Name = "Port Huron(R)"
        TD.PreTaxRec = PreTaxRec
        TD.TaxRateType = pbTaxRateType.F_of_Fed
        TD.MiscAmt = 1200
        GT = TD.TaxTables.Add("")
        GB = GT.Add(0, 0, 0.01)
        TDC.TaxDefinitions.Add(TD)

        TD = New alteviaTaxDefinition
        TD.Name = "Port Huron(NR)"
        TD.PreTaxRec = PreTaxRec
        TD.TaxRateType = pbTaxRateType.F_of_Fed
        TD.MiscAmt = 1200
        GT = TD.TaxTables.Add("")
        GB = GT.Add(0, 0, 0.005)
        TDC.TaxDefinitions.Add(TD)

        TD = New alteviaTaxDefinition
        TD.Name = "Portland(R)"
        TD.PreTaxRec = PreTaxRec
        TD.TaxRateType = pbTaxRateType.F_of_Fed
        TD.MiscAmt = 1000
        GT = TD.TaxTables.Add("")
        GB = GT.Add(0, 0, 0.01)
        TDC.TaxDefinitions.Add(TD)

        TD = New alteviaTaxDefinition
        TD.Name = "Portland(NR)"
        TD.PreTaxRec = PreTaxRec
        TD.TaxRateType = pbTaxRateType.F_of_Fed
        TD.MiscAmt = 1000
        GT = TD.TaxTables.Add("")
        GB = GT.Add(0, 0, 0.005)
        TDC.TaxDefinitions.Add(TD)

        TD = New alteviaTaxDefinition
        TD.Name = "Saginaw(R)"
        TD.PreTaxRec = PreTaxRec
        TD.TaxRateType = pbTaxRateType.F_of_Fed
        TD.MiscAmt = 1000
        GT = TD.TaxTables.Add("")
        GB = GT.Add(0, 0, 0.015)
        TDC.TaxDefinitions.Add(TD)

        TD = New alteviaTaxDefinition
        TD.Name = "Saginaw(NR)"
        TD.PreTaxRec = PreTaxRec
        TD.TaxRateType = pbTaxRateType.F_of_Fed
        TD.MiscAmt = 1000
        GT = TD.TaxTables.Add("")
        GB = GT.Add(0, 0, 0.0075)
        TDC.TaxDefinitions.Add(TD)

        TD = New alteviaTaxDefinition
        TD.Name = "Springfield(R)"
        TD.PreTaxRec = PreTaxRec
        TD.TaxRateType = pbTaxRateType.F_of_Fed
        TD.MiscAmt = 1500
        GT = TD.TaxTables.Add("")
        GB = GT.Add(0, 0, 0.01)
        TDC.TaxDefinitions.Add(TD)

        TD = New alteviaTaxDefinition
        TD.Name = "Springfield(NR)"
        TD.PreTaxRec = PreTaxRec
        TD.TaxRateType = pbTaxRateType.F_of_Fed
        TD.MiscAmt = 1500
        GT = TD.TaxTables.Add("")
        GB = GT.Add(0, 0, 0.005)
        TDC.TaxDefinitions.Add(TD)

        ' Any entry added after this pair needs a MiscAmt as well, since GetTaxableEarnings reads
        ' MiscAmt for every name except "<Other>".
        TD = New alteviaTaxDefinition
        TD.Name = "Walker(R)"
        TD.PreTaxRec = PreTaxRec
        TD.TaxRateType = pbTaxRateType.F_of_Fed
        TD.MiscAmt = 750
        GT = TD.TaxTables.Add("")
        GB = GT.Add(0, 0, 0.01)
        TDC.TaxDefinitions.Add(TD)

        TD = New alteviaTaxDefinition
        TD.Name = "Walker(NR)"
        TD.PreTaxRec = PreTaxRec
        TD.TaxRateType = pbTaxRateType.F_of_Fed
        TD.MiscAmt = 750
        GT = TD.TaxTables.Add("")
        GB = GT.Add(0, 0, 0.005)
        TDC.TaxDefinitions.Add(TD)
    End Sub
#End Region
#Region " New "
    ''' <summary>
    ''' Each instance gets the same shared description collections and rates; only the demo flag
    ''' differs per instance.
    ''' </summary>
    Friend Sub New(IsDemo As Boolean)
        Me.mIsDemo = IsDemo
        ' The demo status starts at "N", the same as the withholding Status default.
        Me.mDemoStatus = "N"
        MyBase.mImplementationDate = mImplementationDate
        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate
        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs
        MyBase.mDeftSupRate = mDeftSupRate
        MyBase.mBonusRate = mBonusRate
        MyBase.mBonusRateTip = mBonusRateTip
        mW4Link = "https://www.michigan.gov/documents/taxes/MI-W4_370050_7.pdf"
        mW4Name = "MI-W4"
        mTaxGuideLink = "https://www.michigan.gov/documents/taxes/446_2020_674075_7.pdf"
        mTaxGuideName = "Withholding Txes"
        ' These calls come last, after the base fields hold this state's descriptions and rates.
        InitEmpTaxes()
        InitEmperTaxes()
    End Sub
#End Region
#Region "Overrides"
    ''' <summary>
    ''' Calculates the taxable earnings
    ''' </summary>
    ''' <param name="TheTax">The Tax parameters</param>
    ''' <param name="SD">The particular taxdef being processed</param>
    ''' <param name="Neg">Is the taxable amount a negative</param>
    ''' <returns>The taxable earnings</returns>
    Protected Overrides Function GetTaxableEarnings(TheTax As alteviaTax, SD As alteviaTaxDefinition, ByRef Neg As Boolean) As Double
        ' Withholding and any other non-city tax use the base calculation unchanged.
        If TheTax.TaxDescription.ExcludeCode <> pbExclude.City_Tax Then
            'not city tax processing
            Return MyBase.GetTaxableEarnings(TheTax, SD, Neg)
        End If
        Dim TL As Double
        Dim val As Double
        Dim Prec = MyBase.GetTaxableEarnings(TheTax, SD, Neg)
        TL = Annualize(Prec)
        'compute exempt amt
        val = mEmpTaxes(0).PromptValues(1)
        Dim EA As Double = SD.MiscAmt
        ' With Option Compare Text this match ignores case.
        If SD.Name = "<Other>" Then
            EA = mEmpTaxes(1).PromptValues(2)
        End If
        ' Example: annualized 52,000 with 2 exemptions on an entry whose MiscAmt is 600 gives
        ' 52,000 − 1,200 = 50,800. If exemptions times the amount exceed the annual figure, the
        ' result is floored at zero before it is de-annualized.
        TL -= val * EA
        If TL < 0 Then
            TL = 0
        End If
        TL = DeAnnualize(TL)
        Return TL
    End Function

    ''' <summary>
    ''' Returns the taxable earnings as well as adding descriptions to the calcdesc collection
    ''' </summary>
    ''' <param name="TheTax">The Tax parameters</param>
    ''' <param name="SD">The particular taxdef being processed</param>
    ''' <returns>The taxable earnings</returns>
    Protected Overrides Function GetTaxableEarningsDesc(TheTax As alteviaTax, SD As alteviaTaxDefinition, ByRef Neg As Boolean) As Double
        ' Uses the same arithmetic as GetTaxableEarnings and also appends each step to CalcDesc; a
        ' change to one must be matched in the other.
        If TheTax.TaxDescription.ExcludeCode <> pbExclude.City_Tax Then
            'not city tax processing
            Return MyBase.GetTaxableEarningsDesc(TheTax, SD, Neg)
        End If
        Dim TL As Double
        Dim PrevAmt As Double
        Dim desc As String
        Dim val As Double
        Dim vdesc As String
        Dim Prec = MyBase.GetTaxableEarningsDesc(TheTax, SD, Neg)
        PrevAmt = Prec
        TL = Annualize(Prec)
        ' The annualized line is added only when the factor isn't 1.
        If mPayPeriodMgr.AnnualizationFactor <> 1 Then
            desc = String.Format("{0:C} annualized is {1:C}", PrevAmt, TL)
            TheTax.CalcDesc.Add(desc)
        End If
        'compute exempt amt
        val = mEmpTaxes(0).PromptValues(1)
        vdesc = mEmpTaxes(0).TaxDescription.UIPrompts(1).Desc
        Dim EA As Double = SD.MiscAmt
        If SD.Name = "<Other>" Then
            EA = mEmpTaxes(1).PromptValues(2)
        End If
        PrevAmt = TL
        TL -= val * EA
        If TL < 0 Then
            TL = 0
        End If
        ' With the earlier example this reads "$52,000.00 reduced by 2(Exemptions=600) is
        ' $50,800.00", with currency shown in the current culture.
        desc = String.Format("{0:C} reduced by {1:N0}({2}={3:N0}) is {4:C}", PrevAmt, val, vdesc, EA, TL)
        TheTax.CalcDesc.Add(desc)
        PrevAmt = TL
        TL = DeAnnualize(TL)
        If mPayPeriodMgr.AnnualizationFactor <> 1 Then
            desc = String.Format("{0:C} de-annualized is {1:C}", PrevAmt, TL)
            TheTax.CalcDesc.Add(desc)
        End If
        Return TL
    End Function
#End Region
End Class
