' Builds the New York employee tax catalog once per type and computes its city tax. The catalog
' holds state withholding with single and married bracket tables, SDI with a wage-base cap, and a
' city tax that chooses among none, NYC resident, Yonkers resident and Yonkers nonresident. The
' shared constructor fills shared fields and descriptions, and each instance constructor copies
' them into the base class before building its tax objects. City calculation dispatches on the
' selected definition name, reads the matching status prompt at a fixed UIPrompts position, then
' routes to exempt, flat, Yonkers or NYC logic; each path has a twin that also writes step-by-step
' lines to CalcDesc. Option Compare Text makes the Select Case matches on definition names and
' status codes case-insensitive.
Option Compare Text

Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2

''' <summary>
''' NewYork for 1/1/2006-12/31/2006 Minor Changes for SDI Date of Last Revision 01/30/2008
''' </summary>
Public NotInheritable Class alteviaNY0601
    Inherits alteviaTaxObject

#Region " Initialization Code "

    ''' <summary>
    ''' Runs once, before the first instance is created or a shared member is used, so every
    ''' instance is built from the same filled descriptions.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub
    ''' <summary>
    ''' Scalar settings are assigned before InitWH because its W/H definition and Flat % prompt copy
    ''' mDeftSupRate; InitWH runs before InitOtherTaxes because that method reads the pre-tax
    ''' recognizer from the first employee description InitWH adds.
    ''' </summary>
    Private Shared Sub Init()
        'One time initialization of static variables

        mTaxObjId = pbInterfaces2.pbTaxObjId.NewYork
        mTaxObjName = "New York"
        mEffectiveDate = DateChange.ChangeDate("1-1-2006")
        mImplementationDate = DateChange.ChangeDate("1-1-2006")
        ' Default supplemental rate, copied into the W/H definition's DeftRate and the Flat %
        ' prompt default; the bonus rate is set to the same 0.0735.
        mDeftSupRate = 0.0735
        mBonusRate = 0.0735
        mBonusRateTip = ""

        InitWH()
        InitOtherTaxes()

    End Sub
    Private Shared Sub InitWH()
        'Initializes tax definitions for Employee withholding taxes
        Dim def As alteviaTaxDefinition
        Dim tt As alteviaTaxTable

        ' Bracket rows are added from the highest threshold down; each row gives threshold, tax
        ' owed at that threshold and rate above it, as NycR's formula reads StartingAmt, BaseTax
        ' and TaxRate. The rows chain: 320 + (11,000 − 8,000) × 0.045 = 455, the base of the next
        ' row up.
        def = New alteviaTaxDefinition
        def.TaxRateType = pbInterfaces2.pbTaxRateType.Bracket
        def.Name = "W/H"
        def.ReqWholeDollarRound = False
        def.DeftRate = mDeftSupRate
        def.PreTaxRec = New alteviaPreTaxRecognizer(True)

        'Single Tax Table
        tt = def.TaxTables.Add("S")
        tt.Add(150000, 10604, 0.0735)
        tt.Add(100000, 6532, 0.0814)
        tt.Add(90000, 5768, 0.0764)
        tt.Add(20000, 973, 0.0685)
        tt.Add(13000, 560, 0.059)
        tt.Add(11000, 455, 0.0525)
        tt.Add(8000, 320, 0.045)
        tt.Add(0, 0, mNycDeftSupRate)

        'Married Tax Table
        tt = def.TaxTables.Add("M")
        tt.Add(150000, 10604, 0.0735)
        tt.Add(100000, 6532, 0.0814)
        tt.Add(90000, 5768, 0.0764)
        tt.Add(20000, 973, 0.0685)
        tt.Add(13000, 560, 0.059)
        tt.Add(11000, 455, 0.0525)
        tt.Add(8000, 320, 0.045)
        tt.Add(0, 0, mNycDeftSupRate)

        Dim desc As New alteviaTaxDescription
        Dim prompt1, prompt2 As alteviaPrompt
        Dim ms As alteviaPickList

        desc.ExcludeCode = pbExclude.State
        desc.ShortName = "W/H"
        ' The description is registered before its remaining properties are set; it is the first
        ' entry of mEmpTaxDecs, and InitOtherTaxes depends on that position.
        mEmpTaxDecs.Add(desc)
        desc.LongName = "Withholding Tax"
        desc.TaxDefinitions = New alteviaTaxDefinitions
        desc.TaxType = pbTaxType.EmployeeWithholding
        desc.TaxDefinitions.Add(def)
        ms = New alteviaPickList
        ' Four-argument entries carry a numeric value and a tag; the tags S and M match the table
        ' names above, the same layout NycR relies on for the city status list.
        ms.Add("S", "Single", 6975, "S")
        ms.Add("M", "Married", 7475, "M")
        ms.Add("L", "L-Flat %")
        ms.Add("X", "Exempt")
        prompt1 = New alteviaPrompt
        prompt1.PickList = ms
        prompt1.Desc = "Status"
        prompt1.Type = pbPromptType.ms
        prompt1.ValueType = pbPromptValueType.ms
        prompt1.DeftValue = "M"
        desc.UIPrompts.Add(prompt1)

        ' Dependents count, each worth AssocValue 1,000, linked to the status prompt through
        ' IfNotDependent with the codes X and L.
        prompt2 = New alteviaPrompt
        prompt2.Desc = "Dependents"
        prompt2.Type = pbPromptType.Quantity
        prompt2.SubType = pbPromptSubType.Dependents
        prompt2.ValueType = pbPromptValueType.Count
        prompt2.DeftValue = 0
        prompt2.AssocValue = 1000.0
        prompt2.PromptWhen = pbPromptWhen.IfNotDependent
        prompt2.DependentsOnPrompt = prompt1
        prompt2.DependentsOnValuesArray = New ArrayList(2)
        prompt2.DependentsOnValuesArray.Add("X")
        prompt2.DependentsOnValuesArray.Add("L")
        desc.UIPrompts.Add(prompt2)

        ' Flat rate entry linked only to the L status code, defaulting to mDeftSupRate.
        prompt2 = New alteviaPrompt
        prompt2.Desc = "Flat %"
        prompt2.Type = pbPromptType.Rate
        prompt2.ValueType = pbPromptValueType.Rate
        prompt2.DeftValue = mDeftSupRate
        prompt2.PromptWhen = pbPromptWhen.IfDependent
        prompt2.DependentsOnPrompt = prompt1
        prompt2.DependentsOnValuesArray = New ArrayList(1)
        prompt2.DependentsOnValuesArray.Add("L")
        desc.UIPrompts.Add(prompt2)

        prompt2 = New alteviaPrompt
        prompt2.Desc = "Added W/H"
        prompt2.Type = pbPromptType.Dollar
        prompt2.ValueType = pbPromptValueType.Dollar
        prompt2.DeftValue = 0
        desc.UIPrompts.Add(prompt2)

    End Sub
    ''' <summary>
    ''' Adds SDI as the second employee description and the city tax as the third, then attaches
    ''' four city definitions whose names equal the city pick-list codes, since the calculation
    ''' dispatches on SelectedDefinition.Name.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()

        '========Empl State SD'========
        Dim def As alteviaTaxDefinition
        def = New alteviaTaxDefinition
        def.Name = "SDI"
        def.PreTaxRec = New alteviaPreTaxRecognizer(False)
        def.TaxRateType = pbTaxRateType.WageBase
        Dim tt As alteviaTaxTable
        ' The 6,240 row carries the capped tax of 31.20 at rate 0, and the 0 row charges 0.5%;
        ' 6,240 × 0.005 = 31.20, so the cap row's base equals the full tax at the wage limit.
        tt = def.TaxTables.Add("SDI")
        tt.Add(mMaxSdiWages, mMaxSdiTax, 0)
        tt.Add(0, 0, mSdiRate)

        Dim desc As New alteviaTaxDescription
        desc.TaxDefinitions = New alteviaTaxDefinitions
        desc.TaxDefinitions.Add(def)
        desc.ExcludeCode = pbExclude.SDI
        desc.ShortName = "SDI"
        desc.LongName = "Statutory Disability Insurance"
        desc.TaxType = pbTaxType.EmployeeSDI
        Dim prompt As New alteviaPrompt
        prompt.Desc = "SDI %"
        prompt.Type = pbPromptType.SIDRate
        prompt.ValueType = pbPromptValueType.Rate
        prompt.DeftValue = 0.005 '(1/1/2006-Present)
        desc.UIPrompts.Add(prompt)
        mEmpTaxDecs.Add(desc)

        '========Empl City========
        desc = New alteviaTaxDescription
        desc.ExcludeCode = pbExclude.City
        desc.ShortName = "City Tax"
        desc.LongName = "City Income Tax"
        desc.TaxDefinitions = New alteviaTaxDefinitions
        desc.TaxType = pbTaxType.EmployeeCity

        Dim ms As alteviaPickList
        Dim prompt1, prompt2 As alteviaPrompt
        Dim statusPrompt As alteviaPrompt
        ' This is UIPrompts item 0; its codes are exactly the definition names added at the end of
        ' this method.
        prompt1 = New alteviaPrompt
        prompt1.Desc = desc.ShortName
        prompt1.Type = pbPromptType.TaxDefinition
        prompt1.ValueType = pbPromptValueType.ms
        prompt1.DeftValue = "<None>"
        ms = New alteviaPickList
        ms.Add("<None>", "<None>")
        ms.Add("NYC(R)", "NYC(R)")
        ms.Add("Yonkers(R)", "Yonkers(R)")
        ms.Add("Yonkers(NR)", "Yonkers(NR)")
        prompt1.PickList = ms
        desc.UIPrompts.Add(prompt1)

        ' The city description is registered here while its prompts and definitions are still
        ' being appended to it below.
        mEmpTaxDecs.Add(desc)

        '========NYC(R)========
        'EmployeeCity
        ms = New alteviaPickList
        ' NycR subtracts these values, 5,000 single and 5,500 married, from annualized earnings,
        ' and the tags pick the NYC table.
        ms.Add("S", "Single", 5000, "S")
        ms.Add("M", "Married", 5500, "M")
        ms.Add("L", "L-Flat %")
        ms.Add("X", "Exempt")
        statusPrompt = New alteviaPrompt
        statusPrompt.PickList = ms
        statusPrompt.Desc = "NYC Status"
        statusPrompt.Type = pbPromptType.ms
        statusPrompt.ValueType = pbPromptValueType.ms
        statusPrompt.DeftValue = "M"
        statusPrompt.PromptWhen = pbPromptWhen.IfDependent
        statusPrompt.DependentsOnPrompt = prompt1
        statusPrompt.DependentsOnValuesArray = New ArrayList(1)
        statusPrompt.DependentsOnValuesArray.Add("NYC(R)")
        desc.UIPrompts.Add(statusPrompt)

        prompt2 = New alteviaPrompt
        prompt2.Desc = "Depends"
        prompt2.Type = pbPromptType.Quantity
        prompt2.SubType = pbPromptSubType.Dependents
        prompt2.ValueType = pbPromptValueType.Count
        prompt2.DeftValue = 0
        ' NycR reads this 1,000-per-dependent amount back from UIPrompts item 2.
        prompt2.AssocValue = 1000.0
        prompt2.PromptWhen = pbPromptWhen.IfNotDependent
        prompt2.DependentsOnPrompt = statusPrompt
        prompt2.DependentsOnValuesArray = New ArrayList(2)
        prompt2.DependentsOnValuesArray.Add("X")
        prompt2.DependentsOnValuesArray.Add("L")
        desc.UIPrompts.Add(prompt2)

        prompt2 = New alteviaPrompt
        prompt2.Desc = "NYC Flat%"
        prompt2.Type = pbPromptType.Rate
        prompt2.ValueType = pbPromptValueType.Rate
        ' The NYC flat-rate prompt defaults to 0.04.
        prompt2.DeftValue = mNycDeftSupRate
        prompt2.PromptWhen = pbPromptWhen.IfDependent
        prompt2.DependentsOnPrompt = statusPrompt
        prompt2.DependentsOnValuesArray = New ArrayList(1)
        prompt2.DependentsOnValuesArray.Add("L")
        desc.UIPrompts.Add(prompt2)


        '=========Yonkers(R)=========
        'EmployeeCity
        ms = New alteviaPickList
        ms.Add("N", "Normal")
        ms.Add("L", "L-Flat %")
        ms.Add("X", "Exempt")
        statusPrompt = New alteviaPrompt
        statusPrompt.PickList = ms
        statusPrompt.Desc = "City Status"
        statusPrompt.Type = pbPromptType.ms
        statusPrompt.ValueType = pbPromptValueType.ms
        statusPrompt.DeftValue = "N"
        statusPrompt.PromptWhen = pbPromptWhen.IfDependent
        statusPrompt.DependentsOnPrompt = prompt1
        statusPrompt.DependentsOnValuesArray = New ArrayList(1)
        statusPrompt.DependentsOnValuesArray.Add("Yonkers(R)")
        desc.UIPrompts.Add(statusPrompt)

        prompt2 = New alteviaPrompt
        prompt2.Desc = "City Flat%"
        prompt2.Type = pbPromptType.Rate
        prompt2.ValueType = pbPromptValueType.Rate
        ' The Yonkers(R) flat-rate prompt sits at position 5 and defaults to 0.00735.
        prompt2.DeftValue = mYonkersRDeftSupRate
        prompt2.PromptWhen = pbPromptWhen.IfDependent
        prompt2.DependentsOnPrompt = statusPrompt
        prompt2.DependentsOnValuesArray = New ArrayList(1)
        prompt2.DependentsOnValuesArray.Add("L")
        desc.UIPrompts.Add(prompt2)

        ' A separate status prompt with the same codes, tied to Yonkers(NR), sits at position 6;
        ' its flat-rate prompt follows at position 7.
        ms = New alteviaPickList
        ms.Add("N", "Normal")
        ms.Add("L", "L-Flat %")
        ms.Add("X", "Exempt")
        statusPrompt = New alteviaPrompt
        statusPrompt.PickList = ms
        statusPrompt.Desc = "City Status"
        statusPrompt.Type = pbPromptType.ms
        statusPrompt.ValueType = pbPromptValueType.ms
        statusPrompt.DeftValue = "N"
        statusPrompt.PromptWhen = pbPromptWhen.IfDependent
        statusPrompt.DependentsOnPrompt = prompt1
        statusPrompt.DependentsOnValuesArray = New ArrayList(1)
        statusPrompt.DependentsOnValuesArray.Add("Yonkers(NR)")
        desc.UIPrompts.Add(statusPrompt)

        prompt2 = New alteviaPrompt
        prompt2.Desc = "City Flat%"
        prompt2.Type = pbPromptType.SIDRate
        prompt2.ValueType = pbPromptValueType.Rate
        prompt2.DeftValue = 0.005 '(1/1/2006-Present)
        prompt2.PromptWhen = pbPromptWhen.IfDependent
        prompt2.DependentsOnPrompt = statusPrompt
        prompt2.DependentsOnValuesArray = New ArrayList(1)
        prompt2.DependentsOnValuesArray.Add("L")
        desc.UIPrompts.Add(prompt2)

        ' Added W/H amount at position 8, linked to prompt1 with <None> via IfNotDependent; the
        ' <None> branch of the calculation sets AddedTax to 0 regardless.
        prompt2 = New alteviaPrompt
        prompt2.Desc = "Cty Ad'd W/H"
        prompt2.Type = pbPromptType.Dollar
        prompt2.ValueType = pbPromptValueType.Dollar
        prompt2.DeftValue = 0
        prompt2.PromptWhen = pbPromptWhen.IfNotDependent
        prompt2.DependentsOnPrompt = prompt1
        prompt2.DependentsOnValuesArray = New ArrayList(1)
        prompt2.DependentsOnValuesArray.Add("<None>")
        desc.UIPrompts.Add(prompt2)

        'Empl Stat W/H tax
        Dim stDef As alteviaTaxDefinition = mEmpTaxDecs(0).TaxDefinitions(0)

        Dim preTaxRec As alteviaPreTaxRecognizer
        preTaxRec = stDef.PreTaxRec

        ' The <None> definition has a single zero row; the calculation returns 0 before reading
        ' it.
        def = New alteviaTaxDefinition
        tt = def.TaxTables.Add("")
        'Empl local <None>
        def.Name = "<None>"
        def.PreTaxRec = preTaxRec
        def.TaxRateType = pbTaxRateType.Manual
        tt.Add(0, 0, 0)
        desc.TaxDefinitions.Add(def)

        'Empl local NYC-R
        def = New alteviaTaxDefinition
        def.Name = "NYC(R)"
        def.PreTaxRec = preTaxRec
        def.TaxRateType = pbTaxRateType.Bracket
        ' The rows chain: 8,000 × 0.019 = 152; 152 + 700 × 0.0265 = 170.55, listed as 171; 171 +
        ' 6,300 × 0.031 = 366.30, listed as 366. The married table repeats these rows.
        tt = def.TaxTables.Add("S")
        tt.Add(60000, 2101, mNycDeftSupRate)
        tt.Add(25000, 736, 0.039)
        tt.Add(15000, 366, 0.037)
        tt.Add(8700, 171, 0.031)
        tt.Add(8000, 152, 0.0265)
        tt.Add(0, 0, 0.019)
        tt = def.TaxTables.Add("M")
        tt.Add(60000, 2101, mNycDeftSupRate)
        tt.Add(25000, 736, 0.039)
        tt.Add(15000, 366, 0.037)
        tt.Add(8700, 171, 0.031)
        tt.Add(8000, 152, 0.0265)
        tt.Add(0, 0, 0.019)
        desc.TaxDefinitions.Add(def)

        'Empl local Yonkers-R
        def = New alteviaTaxDefinition
        ' The 10% rate sits in the first row of the only table; the calculation reads
        ' TaxTables(0)(0).TaxRate and applies it to state withholding.
        tt = def.TaxTables.Add("")
        def.Name = "Yonkers(R)"
        def.PreTaxRec = preTaxRec
        def.TaxRateType = pbTaxRateType.SAW_Flat
        tt.Add(0, 0, 0.1)
        desc.TaxDefinitions.Add(def)

        'Empl local Yonkers-NR
        def = New alteviaTaxDefinition
        ' YonkersNR and YonkersNRDesc multiply by their own literal 0.005 rather than reading this
        ' row.
        tt = def.TaxTables.Add("")
        def.Name = "Yonkers(NR)"
        def.PreTaxRec = preTaxRec
        def.TaxRateType = pbTaxRateType.Manual
        tt.Add(0, 0, 0.005)
        desc.TaxDefinitions.Add(def)

    End Sub

#End Region

#Region " Protected Overrides "

    ''' <summary>
    ''' Copies the shared catalog into the base-class fields before InitEmpTaxes and InitEmperTaxes
    ''' run, so those calls work from the New York descriptions just assigned. The demo status
    ''' starts at S.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)
        MyBase.New()

        mIsDemo = IsDemo

        'One time initializaton of the Demo instance
        'of the Tax Object

        mDemoStatus = "S"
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

    ''' <summary>
    ''' Only the city description is computed here, and every other employee local tax goes to the
    ''' base class. When mDescCalc is set, the logging twin does the whole calculation.
    ''' </summary>
    Protected Overrides Sub CalcEmployeeLocalTax(ByVal TheTax As alteviaTax)
        If TheTax.TaxDescription.ExcludeCode <> pbExclude.City Then
            MyBase.CalcEmployeeLocalTax(TheTax)
            Return
        End If

        If mDescCalc Then
            CalcEmployeeLocalTaxDesc(TheTax)
            Return
        End If

        With TheTax

            ' CalcDesc is cleared even for a locked tax, which keeps its current Tax and AddedTax.
            .CalcDesc.Clear()
            If TheTax.Locked Then Return

            Dim ms As alteviaCodeDescPair = Nothing
            Dim cityTax As String = .SelectedDefinition.Name
            ' Each name reads its own status prompt at a fixed UIPrompts position (1, 4 or 6) and
            ' looks up the chosen pair by code. The name must be one of these four; otherwise ms
            ' stays Nothing and reading ms.Code throws a NullReferenceException.
            Select Case cityTax
                Case "<None>"
                    .Tax = 0
                    .AddedTax = 0
                    Return
                Case "NYC(R)"
                    .SelectedStatus = .PromptValues(1)
                    ms = .TaxDescription.UIPrompts.Item(1).PickList.Item(.SelectedStatus)
                Case "Yonkers(R)"
                    .SelectedStatus = .PromptValues(4)
                    ms = .TaxDescription.UIPrompts.Item(4).PickList.Item(.SelectedStatus)
                Case "Yonkers(NR)"
                    .SelectedStatus = .PromptValues(6)
                    ms = .TaxDescription.UIPrompts.Item(6).PickList.Item(.SelectedStatus)
            End Select

            ' doOffset starts False and is handed to GetTaxableEarnings; if it comes back True,
            ' the computed tax's sign is flipped below.
            Dim doOffset As Boolean = False

            .TaxableEarnings = GetTaxableEarnings(TheTax, .SelectedDefinition, doOffset)

            ' X gives 0; L multiplies taxable earnings by the override rate, rounded to cents away
            ' from zero (1,000.00 × 0.04 = 40.00); any other code uses the city's own formula.
            ' Added W/H is still added after X and L.
            Select Case ms.Code
                Case "X"
                    .Tax = 0
                Case "L"
                    .Tax = Math.Round(.TaxableEarnings * .OverRideRate, 2, MidpointRounding.AwayFromZero)
                Case Else
                    Select Case cityTax
                        Case "Yonkers(NR)"
                            YonkersNR(TheTax)
                        Case "Yonkers(R)"
                            ' Charges the table rate on whatever Tax the first employee tax
                            ' currently holds, for example 200.00 × 0.1 = 20.00, so that tax must
                            ' be calculated before this one. This branch returns before the
                            ' doOffset step, so its sign is never flipped.
                            .Tax = mEmpTaxes(0).Tax * .SelectedDefinition.TaxTables(0)(0).TaxRate
                            .Tax = Math.Round(.Tax, 2, MidpointRounding.AwayFromZero)
                            .Tax += .AddedTax
                            Return
                        Case "NYC(R)"
                            NycR(TheTax, ms)
                    End Select
            End Select

            ' The sign flip happens before AddedTax is added, so the added amount itself is never
            ' negated.
            If doOffset = True Then .Tax *= -1
            .Tax += .AddedTax

        End With

    End Sub

    ''' <summary>
    ''' Mirrors CalcEmployeeLocalTax step by step while appending readable lines to CalcDesc; an
    ''' edit to one path has to be repeated in the other to keep their results equal.
    ''' </summary>
    Protected Overrides Sub CalcEmployeeLocalTaxDesc(ByVal TheTax As alteviaTax)
        If TheTax.TaxDescription.ExcludeCode <> pbExclude.City Then
            MyBase.CalcEmployeeLocalTaxDesc(TheTax)
            Return
        End If

        With TheTax

            Dim desc As String
            Dim addedTax As Double
            Dim doOffset As Boolean = False

            .CalcDesc.Clear()

            'Start the description with the tax name and the associated under laying tax description
            desc = "**" + mTaxObjName + ": " + .TaxDescription.LongName
            .CalcDesc.Add(desc)

            ' The locked case records the stored tax before returning, leaving Tax unchanged.
            If .Locked Then
                desc = String.Format("Tax is locked at {0:C}", .Tax)
                .CalcDesc.Add(desc)
                Return
            End If

            'Declare an instance of the selected pick list pair
            Dim ms As alteviaCodeDescPair = Nothing

            'Now set the selected status and pick list value based on 
            'the selected state. 
            Dim cityTax As String = .SelectedDefinition.Name

            Select Case cityTax
                Case "<None>"
                    desc = String.Format("'<None>' selected; tax is 0.00")
                    .CalcDesc.Add(desc)
                    .Tax = 0
                    .AddedTax = 0
                    Return
                Case "NYC(R)"
                    .SelectedStatus = .PromptValues(1)
                    ms = .TaxDescription.UIPrompts.Item(1).PickList.Item(.SelectedStatus)
                Case "Yonkers(R)"
                    .SelectedStatus = .PromptValues(4)
                    ms = .TaxDescription.UIPrompts.Item(4).PickList.Item(.SelectedStatus)
                Case "Yonkers(NR)"
                    .SelectedStatus = .PromptValues(6)
                    ms = .TaxDescription.UIPrompts.Item(6).PickList.Item(.SelectedStatus)
            End Select

            ' The city description has four definitions, so this line is written for every city
            ' calculation.
            If .TaxDescription.TaxDefinitions.Count > 1 Then
                desc = String.Format("Calculating tax for: {0}", cityTax)
                .CalcDesc.Add(desc)
            End If

            .TaxableEarnings = GetTaxableEarningsDesc(TheTax, .SelectedDefinition, doOffset)

            ' Zero taxable earnings set the tax to 0 before the status is examined; the sign step
            ' and added W/H below still run.
            If .TaxableEarnings = 0 Then
                desc = "Taxable earnings of $0.00; tax is $0.00"
                .CalcDesc.Add(desc)
                .Tax = 0
            Else
                Select Case ms.Code
                    Case "X"
                        desc = "Exempt selected; Tax is 0.00"
                        .CalcDesc.Add(desc)
                        .Tax = 0
                    Case "L"
                        desc = "Flat % selected"
                        .CalcDesc.Add(desc)
                        .Tax = Math.Round(.TaxableEarnings * .OverRideRate, 2, MidpointRounding.AwayFromZero)
                        desc = String.Format("Tax: {0}% of {1:C} is {2:C}", (.OverRideRate * 100).ToString, .TaxableEarnings, .Tax)
                        .CalcDesc.Add(desc)
                    Case Else
                        Select Case cityTax
                            Case "Yonkers(NR)"
                                YonkersNRDesc(TheTax)
                            Case "Yonkers(R)"
                                Dim rate As Double = .SelectedDefinition.TaxTables(0)(0).TaxRate
                                .Tax = mEmpTaxes(0).Tax * rate
                                .Tax = Math.Round(.Tax, 2, MidpointRounding.AwayFromZero)
                                desc = String.Format("Tax: {0}% of state withholding of {1:C} is {2:C}", (rate * 100).ToString, mEmpTaxes(0).Tax, .Tax)
                                .CalcDesc.Add(desc)
                                addedTax = .Tax
                                If .AddedTax <> 0 Then
                                    .Tax += .AddedTax
                                    desc = String.Format("{0:C} plus added W/H of {1:C} is {2:C}", addedTax, .AddedTax, .Tax)
                                    .CalcDesc.Add(desc)
                                End If
                                Return
                            Case "NYC(R)"
                                NycRDesc(TheTax, ms)
                        End Select
                End Select
            End If

            If doOffset = True Then
                .Tax = -1 * .Tax
                desc = String.Format("Reversing sign back; Tax is {0:C}", .Tax)
                .CalcDesc.Add(desc)
            End If

            ' addedTax is reused here to hold the tax before the addition, for the log line.
            addedTax = .Tax

            If .AddedTax <> 0 Then
                .Tax += .AddedTax
                desc = String.Format("{0:C} plus added W/H of {1:C} is {2:C}", addedTax, .AddedTax, .Tax)
                .CalcDesc.Add(desc)
            End If
        End With

    End Sub

    ''' <summary>
    ''' Applies 0.5% to annualized earnings after an exclusion chosen by band, then converts back to
    ''' the pay period. The mDescCalc check sends logging runs to the twin even when this method is
    ''' called directly.
    ''' </summary>
    Private Sub YonkersNR(ByVal TheTax As alteviaTax)
        If mDescCalc Then
            YonkersNRDesc(TheTax)
            Return
        End If

        With TheTax
            Dim exmt As Double
            ' Bands on the annual figure: under 4,000 gives no tax; under 10,000 excludes 3,000;
            ' under 20,000 excludes 2,000; up to and including 30,000 excludes 1,000; above that
            ' nothing is excluded. For example, 15,000 gives (15,000 − 2,000) × 0.005 = 65.00 a
            ' year.
            Dim earns As Double = Annualize(.TaxableEarnings)
            Select Case earns
                Case Is < 4000
                    .Tax = 0
                    Return
                Case Is < 10000
                    exmt = 3000
                Case Is < 20000
                    exmt = 2000
                Case Is <= 30000
                    exmt = 1000
                Case Is > 30000
                    exmt = 0
            End Select
            earns -= exmt
            ' Rounding is done on the annual amount, before DeAnnualize.
            .Tax = Math.Round(earns * 0.005, 2, MidpointRounding.AwayFromZero)
            .Tax = DeAnnualize(.Tax)
        End With
    End Sub

    ''' <summary>
    ''' Same bands and arithmetic as YonkersNR; earns first keeps the unannualized amount for the
    ''' log, then is reused for the annual earnings and the annual tax.
    ''' </summary>
    Private Sub YonkersNRDesc(ByVal TheTax As alteviaTax)
        Dim desc As String
        Dim exmt As Double
        Dim earns As Double
        Dim earns2 As Double
        Dim doOffset As Boolean = False

        With TheTax
            earns = .TaxableEarnings
            earns2 = Annualize(.TaxableEarnings)

            ' The annualizing and de-annualizing lines are logged only when AnnualizationFactor is
            ' not 1.
            If mPayPeriodMgr.AnnualizationFactor <> 1 Then
                desc = String.Format("{0:C} annualized is {1:C}", earns, earns2)
                .CalcDesc.Add(desc)
            End If

            Select Case earns2
                Case Is < 4000
                    desc = "Taxable earnings < $4,000.00; tax is $0.00"
                    .CalcDesc.Add(desc)
                    .Tax = 0
                    Return
                Case Is < 10000
                    desc = "Taxable earnings < $10,000.00; exclusion is $3,000.00"
                    .CalcDesc.Add(desc)
                    exmt = 3000
                Case Is < 20000
                    desc = "Taxable earnings < $20,000.00; exclusion is $2,000.00"
                    .CalcDesc.Add(desc)
                    exmt = 2000
                Case Is <= 30000
                    desc = "Taxable earnings < $30,000.00; exclusion is $1,000.00"
                    .CalcDesc.Add(desc)
                    exmt = 1000
                Case Is > 30000
                    desc = "Taxable earnings > $30,000.00; exclusion is $0.00"
                    .CalcDesc.Add(desc)
                    exmt = 0
            End Select

            earns = earns2
            earns2 -= exmt

            If exmt > 0 Then
                desc = String.Format("{0:C} les exclusion of {1:C} is {2:C}", earns, exmt, earns2)
                .CalcDesc.Add(desc)
            End If

            .Tax = Math.Round(earns2 * 0.005, 2, MidpointRounding.AwayFromZero)

            desc = String.Format("Tax: {0}% of {1:C} is {2:C}", (0.005 * 100).ToString, earns2, .Tax)
            .CalcDesc.Add(desc)

            earns = .Tax
            .Tax = DeAnnualize(.Tax)

            If mPayPeriodMgr.AnnualizationFactor <> 1 Then
                desc = String.Format("{0:C} de-annualized is {1:C}", earns, .Tax)
                .CalcDesc.Add(desc)
            End If

        End With
    End Sub

    ''' <summary>
    ''' Annualizes earnings, subtracts the status amount and then 1,000 per dependent (each floored
    ''' at zero), and applies the bracket formula. For example, married 40,000 with two dependents
    ''' gives 40,000 − 5,500 − 2,000 = 32,500; in the 25,000 row this is 736 + 7,500 × 0.039 =
    ''' 1,028.50 a year, then de-annualized.
    ''' </summary>
    Private Sub NycR(ByVal TheTax As alteviaTax, ByVal ms As alteviaCodeDescPair)
        With TheTax
            Dim wt As Double = Annualize(.TaxableEarnings)
            Dim et As Double = wt
            If ms.Value <> 0 Then
                wt -= ms.Value
                If wt < 0 Then wt = 0
            End If
            Dim dep As Double = .PromptValues(2)
            If dep > 0 Then
                et = wt
                wt -= (.TaxDescription.UIPrompts.Item(2).AssocValue * dep)
                If wt < 0 Then wt = 0
            End If

            ' ms.Tag selects the S or M table, and the result is not rounded here.
            Dim tx As alteviaTaxTable = .SelectedDefinition.TaxTables(ms.Tag)
            Dim tb As alteviaTaxBracket = tx.TaxBracket(wt)
            .Tax = tb.BaseTax + (wt - tb.StartingAmt) * tb.TaxRate
            .Tax = DeAnnualize(.Tax)
        End With
    End Sub

    ''' <summary>
    ''' Logging twin of NycR; wt_pretend keeps the amount before the status deduction for the log,
    ''' and et is reused for the pre-deduction amount and later for the annual tax.
    ''' </summary>
    Private Sub NycRDesc(ByVal TheTax As alteviaTax, ByVal ms As alteviaCodeDescPair)
        Dim desc As String
        With TheTax

            Dim et As Double
            Dim wt As Double = Annualize(.TaxableEarnings)
            Dim wt_pretend As Double = wt
            If mPayPeriodMgr.AnnualizationFactor <> 1 Then
                desc = String.Format("{0:C} annualized is {1:C}", .TaxableEarnings, wt)
                .CalcDesc.Add(desc)
            End If

            If ms.Value <> 0 Then
                wt -= ms.Value
                If wt < 0 Then wt = 0
                desc = String.Format("{0:N2} reduced by standard exemption of {1:N2} is {2:C}", wt_pretend, ms.Value, wt)
                .CalcDesc.Add(desc)
            End If

            Dim dep As Double = .PromptValues(2)
            If dep > 0 Then
                et = wt
                Dim amnt As Double = .TaxDescription.UIPrompts.Item(2).AssocValue
                wt -= (amnt * dep)
                If wt < 0 Then wt = 0
                desc = String.Format("{0:C} reduced by {1:N0}({2}={3:N0}) is {4:C}", et, dep, "Dependents", amnt, wt)
                .CalcDesc.Add(desc)
            End If

            Dim tx As alteviaTaxTable = .SelectedDefinition.TaxTables(ms.Tag)
            Dim tb As alteviaTaxBracket = tx.TaxBracket(wt)
            .Tax = tb.BaseTax + (wt - tb.StartingAmt) * tb.TaxRate
            desc = String.Format("Tax: {0:C} plus {1}% of amount over {2:C} is {3:C}", tb.BaseTax, (tb.TaxRate * 100).ToString, tb.StartingAmt, .Tax)
            .CalcDesc.Add(desc)


            et = .Tax
            .Tax = DeAnnualize(.Tax)
            If mPayPeriodMgr.AnnualizationFactor <> 1 Then
                desc = String.Format("{0:C} de-annualized is {1:C}", et, .Tax)
                .CalcDesc.Add(desc)
            End If

        End With
    End Sub


#End Region

#Region " Private Shared variables "

    ''' <summary>
    ''' Catalog state filled once by Init and copied into the base fields by each instance
    ''' constructor.
    ''' </summary>
    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    ''' <summary>
    ''' Employee descriptions are held in the order W/H, SDI, city; the code reads index 0 as W/H.
    ''' </summary>
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    Private Shared mNYCTxDesc As alteviaTaxDescription

#End Region

#Region "Constants"
    ''' <summary>
    ''' SDI charges 0.5% up to 6,240 of wages, and 6,240 × 0.005 gives the 31.20 cap used in the SDI
    ''' table.
    ''' </summary>
    Private Const mSdiRate As Double = 0.005
    Private Const mMaxSdiWages As Double = 6240
    Private Const mMaxSdiTax As Double = 31.2
    Private Const mStdAllow As Double = 1000
    Private Const mNycStdAllow As Double = 1000
    ''' <summary>
    ''' The NYC flat-rate default, also used as the top NYC bracket rate and in the lowest W/H rows.
    ''' </summary>
    Private Const mNycDeftSupRate As Double = 0.04
    ''' <summary>
    ''' Default for the Yonkers(R) flat-rate prompt.
    ''' </summary>
    Private Const mYonkersRDeftSupRate As Double = 0.00735
    Private Const mYonkersNRDeftSupRate As Double = 0.005
#End Region

End Class
