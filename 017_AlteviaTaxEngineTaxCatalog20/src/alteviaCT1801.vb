' Sets up the withholding data for a state income tax object named "Connecticut" and computes
' per-period withholding from it. A shared constructor runs Init once. Init fills in descriptive
' fields and rates, then InitWH builds the bracket tables, the status pick list, the prompts and a
' separate table of credit rates. Each instance copies the shared values into its base-class
' fields. CalcEmployeeWHTax, or its descriptive twin, annualizes the earnings, subtracts an
' exemption, adds phase-out and recapture amounts, applies the credit rate and then de-annualizes.
' Option Compare Text makes string comparisons case-insensitive, so a status code of "d" matches
' the "D" cases below.
Option Compare Text

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

Public Class alteviaCT1801
    Inherits alteviaTaxObject

#Region "Script Common Code"
    ''' <summary>
    ''' Shared configuration is filled once by Init and copied into each instance by the
    ''' constructor, so all instances see the same values.
    ''' </summary>
    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    ''' <summary>
    ''' The same shared description collections are assigned to every instance. InitWH adds the only
    ''' withholding description to mEmpTaxDecs, and nothing in this class adds to mEmperTaxDecs.
    ''' </summary>
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    ''' <summary>
    ''' Used both as the tax definition's default rate and as the default of the "Flat %" prompt.
    ''' InitWH reads it, so it must be assigned before InitWH runs.
    ''' </summary>
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    Private Shared mTaxGuideLink As String
    Private Shared mTaxGuideName As String
    Private Shared mW4Name As String
    Private Shared mW4Link As String
    ''' <summary>
    ''' Runs before the first instance is built or any shared member is used, so the constructor
    ''' always finds the tables filled.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub
    ''' <summary>
    ''' The order matters: the scalar rates are set first because InitWH copies mDeftSupRate into
    ''' the tax definition and the Flat % prompt.
    ''' </summary>
    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.SIT
        mTaxObjName = "Connecticut"
        mEffectiveDate = ChangeDate("1-1-2018")
        mImplementationDate = ChangeDate("1-1-2018")
        mDeftSupRate = 0.0699
        mBonusRate = 0.0699
        mBonusRateTip = ""
        mTaxGuideLink = "http://www.ct.gov/drs/lib/drs/publications/pubsip/1-2018/ip2018-1.pdf"
        mTaxGuideName = "Circular CT"
        mW4Name = "CT-W4"
        mW4Link = "http://www.ct.gov/drs/lib/drs/forms/2013withholding/ct-w4.pdf"
        InitWH()
        InitOtherTaxes()
    End Sub
#End Region

#Region "Script Withholding Code"
    ''' <summary>
    ''' Holds credit-rate tables keyed by status code "A", "B", "C" and "F". There is no "D" table,
    ''' which is why GetCreditRate returns 0 for "D" before it looks anything up.
    ''' </summary>
    Private Shared mCreditTables As New alteviaTaxTables
    ''' <summary>
    ''' Builds the single withholding tax description with its definition, bracket tables, prompts
    ''' and the separate credit tables. It is called only from Init.
    ''' </summary>
    Private Shared Sub InitWH()

        Dim lt As alteviaTaxTable
        Dim lb As alteviaTaxBracket
        Dim lTaxDef As New alteviaTaxDefinition
        lTaxDef.TaxRateType = pbTaxRateType.None
        lTaxDef.Name = "W/H"
        lTaxDef.ReqWholeDollarRound = False
        lTaxDef.DeftRate = mDeftSupRate
        ' The recognizer is built with True and then has S125 and 401k plans switched on.
        ' TaxableEarnings receives it later, so these plan types affect the taxable amount.
        lTaxDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
        lTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.S125) = True
        lTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.S401k) = True
        ' Each table is keyed by a status code, and its brackets are added from the highest
        ' starting amount down as (start, base amount, rate). Only A, B and C are defined here.
        ' The pick list gives D and F a fourth argument of "A".
        lTaxDef.TaxTables = New alteviaTaxTables
        lt = lTaxDef.TaxTables.Add("A")
        ' Each base amount is the total of the lower brackets. For example, 10000 * 0.03 = 300,
        ' which is the base at 10000. Then 300 + 40000 * 0.05 = 2300, which is the base at 50000.
        lb = lt.Add(500000, 31550, 0.0699)
        lb = lt.Add(250000, 14300, 0.069)
        lb = lt.Add(200000, 11050, 0.065)
        lb = lt.Add(100000, 5050, 0.06)
        lb = lt.Add(50000, 2300, 0.055)
        lb = lt.Add(10000, 300, 0.05)
        lb = lt.Add(0, 0, 0.03)
        lt = lTaxDef.TaxTables.Add("B")
        lb = lt.Add(800000, 50480, 0.0699)
        lb = lt.Add(400000, 22880, 0.069)
        lb = lt.Add(320000, 17680, 0.065)
        lb = lt.Add(160000, 8080, 0.06)
        lb = lt.Add(80000, 3680, 0.055)
        lb = lt.Add(16000, 480, 0.05)
        lb = lt.Add(0, 0, 0.03)
        lt = lTaxDef.TaxTables.Add("C")
        lb = lt.Add(1000000, 63100, 0.0699)
        lb = lt.Add(500000, 28600, 0.069)
        lb = lt.Add(400000, 22100, 0.065)
        lb = lt.Add(200000, 10100, 0.06)
        lb = lt.Add(100000, 4600, 0.055)
        lb = lt.Add(20000, 600, 0.05)
        lb = lt.Add(0, 0, 0.03)


        ' ExcludeCode FIT is the same exclusion later passed to TaxableEarnings. The description
        ' object is added to mEmpTaxDecs first and filled in afterwards.
        Dim ltd As New alteviaTaxDescription
        ltd.ExcludeCode = pbExclude.FIT
        ltd.ShortName = "W/H"
        mEmpTaxDecs.Add(ltd)
        ltd.LongName = "Withholding Tax"
        ltd.TaxDefinitions = New alteviaTaxDefinitions
        ltd.TaxType = pbTaxType.WH
        ltd.TaxDefinitions.Add(lTaxDef)
        ' The codes, not the labels, drive the calculation. Code "X" is shown as "E-Exempt", and
        ' "L" selects the flat-percentage path.
        Dim lpl As New alteviaPickList
        Dim lc As alteviaCodeDescPair
        lc = lpl.Add("A", "A-Married-Separate/under $100,500")
        lc = lpl.Add("B", "B-Head-Of-Household")
        lc = lpl.Add("C", "C-Married; 1 working")
        lc = lpl.Add("D", "D-Married; 2 working/over $100,500", 0, "A")
        lc = lpl.Add("F", "F-Single", 0, "A")
        lc = lpl.Add("L", "L-Flat %")
        lc = lpl.Add("X", "E-Exempt")

        ' The status prompt defaults to "C". The calculation reads the chosen entry through
        ' MaritalIndex and SelectedStatus.
        Dim lp As New alteviaPrompt
        lp.PickList = lpl
        lp.Desc = "Status"
        lp.Type = pbPromptType.ListType
        lp.ValueType = pbPromptValueType.TextValue
        lp.DeftValue = "C"
        ltd.UIPrompts.Add(lp)
        ' The Flat % prompt appears only when the status prompt's value is "L". Its default is the
        ' same rate stored in mDeftSupRate.
        Dim lp2 As New alteviaPrompt
        lp2.Desc = "Flat %"
        lp2.Type = pbPromptType.PercentageType
        lp2.ValueType = pbPromptValueType.RateValue
        lp2.DeftValue = mDeftSupRate
        lp2.PromptWhen = pbPromptWhen.AfterSingle
        lp2.DependentsOnPrompt = lp
        lp2.DependentsOnValuesArray = New System.Collections.ArrayList(1)
        lp2.DependentsOnValuesArray.Add("L")
        ltd.UIPrompts.Add(lp2)

        ' This currency prompt defaults to 0. Both calculation methods add AddedTax after the sign
        ' has been restored.
        Dim lp3 As alteviaPrompt
        lp3 = New alteviaPrompt
        lp3.Desc = "Added W/H"
        lp3.Type = pbPromptType.CurrencyType
        lp3.ValueType = pbPromptValueType.CurrencyValue
        lp3.DeftValue = 0
        ltd.UIPrompts.Add(lp3)

        ' Each credit bracket stores only a starting amount and a rate, and the base is always 0.
        ' GetCreditRate returns the rate of the first bracket whose start is below the annual
        ' amount. For status A, 30000 first exceeds 27000 and gets 0.10, while anything above
        ' 52500 gets 0.
        lt = mCreditTables.Add("A")
        lb = lt.Add(52500, 0, 0)
        lb = lt.Add(52000, 0, 0.01)
        lb = lt.Add(51500, 0, 0.02)
        lb = lt.Add(51000, 0, 0.03)
        lb = lt.Add(50500, 0, 0.04)
        lb = lt.Add(50000, 0, 0.05)
        lb = lt.Add(49500, 0, 0.06)
        lb = lt.Add(49000, 0, 0.07)
        lb = lt.Add(48500, 0, 0.08)
        lb = lt.Add(48000, 0, 0.09)
        lb = lt.Add(27000, 0, 0.1)
        lb = lt.Add(26500, 0, 0.11)
        lb = lt.Add(26000, 0, 0.12)
        lb = lt.Add(25500, 0, 0.13)
        lb = lt.Add(25000, 0, 0.14)
        lb = lt.Add(21500, 0, 0.15)
        lb = lt.Add(21000, 0, 0.2)
        lb = lt.Add(20500, 0, 0.25)
        lb = lt.Add(20000, 0, 0.3)
        lb = lt.Add(18500, 0, 0.35)
        lb = lt.Add(18000, 0, 0.4)
        lb = lt.Add(17500, 0, 0.45)
        lb = lt.Add(17000, 0, 0.5)
        lb = lt.Add(16500, 0, 0.55)
        lb = lt.Add(16000, 0, 0.6)
        lb = lt.Add(15500, 0, 0.65)
        lb = lt.Add(15000, 0, 0.7)
        lb = lt.Add(12000, 0, 0.75)

        lt = mCreditTables.Add("B")
        lb = lt.Add(78500, 0, 0)
        lb = lt.Add(78000, 0, 0.01)
        lb = lt.Add(77500, 0, 0.02)
        lb = lt.Add(77000, 0, 0.03)
        lb = lt.Add(76500, 0, 0.04)
        lb = lt.Add(76000, 0, 0.05)
        lb = lt.Add(75500, 0, 0.06)
        lb = lt.Add(75000, 0, 0.07)
        lb = lt.Add(74500, 0, 0.08)
        lb = lt.Add(74000, 0, 0.09)
        lb = lt.Add(46000, 0, 0.1)
        lb = lt.Add(45500, 0, 0.11)
        lb = lt.Add(45000, 0, 0.12)
        lb = lt.Add(44500, 0, 0.13)
        lb = lt.Add(44000, 0, 0.14)
        lb = lt.Add(35500, 0, 0.15)
        lb = lt.Add(35000, 0, 0.2)
        lb = lt.Add(34500, 0, 0.25)
        lb = lt.Add(34000, 0, 0.3)
        lb = lt.Add(27500, 0, 0.35)
        lb = lt.Add(27000, 0, 0.4)
        lb = lt.Add(26500, 0, 0.45)
        lb = lt.Add(26000, 0, 0.5)
        lb = lt.Add(25500, 0, 0.55)
        lb = lt.Add(25000, 0, 0.6)
        lb = lt.Add(24500, 0, 0.65)
        lb = lt.Add(24000, 0, 0.7)
        lb = lt.Add(19000, 0, 0.75)

        lt = mCreditTables.Add("C")
        lb = lt.Add(100500, 0, 0)
        lb = lt.Add(100000, 0, 0.01)
        lb = lt.Add(99500, 0, 0.02)
        lb = lt.Add(99000, 0, 0.03)
        lb = lt.Add(98500, 0, 0.04)
        lb = lt.Add(98000, 0, 0.05)
        lb = lt.Add(97500, 0, 0.06)
        lb = lt.Add(97000, 0, 0.07)
        lb = lt.Add(96500, 0, 0.08)
        lb = lt.Add(96000, 0, 0.09)
        lb = lt.Add(52000, 0, 0.1)
        lb = lt.Add(51500, 0, 0.11)
        lb = lt.Add(51000, 0, 0.12)
        lb = lt.Add(50500, 0, 0.13)
        lb = lt.Add(50000, 0, 0.14)
        lb = lt.Add(41500, 0, 0.15)
        lb = lt.Add(41000, 0, 0.2)
        lb = lt.Add(40500, 0, 0.25)
        lb = lt.Add(40000, 0, 0.3)
        lb = lt.Add(33500, 0, 0.35)
        lb = lt.Add(33000, 0, 0.4)
        lb = lt.Add(32500, 0, 0.45)
        lb = lt.Add(32000, 0, 0.5)
        lb = lt.Add(31500, 0, 0.55)
        lb = lt.Add(31000, 0, 0.6)
        lb = lt.Add(30500, 0, 0.65)
        lb = lt.Add(30000, 0, 0.7)
        lb = lt.Add(24000, 0, 0.75)

        ' Status F has its own credit table here, even though its pick-list entry carries the
        ' extra "A" argument.
        lt = mCreditTables.Add("F")
        lb = lt.Add(64500, 0, 0)
        lb = lt.Add(64000, 0, 0.01)
        lb = lt.Add(63500, 0, 0.02)
        lb = lt.Add(63000, 0, 0.03)
        lb = lt.Add(62500, 0, 0.04)
        lb = lt.Add(62000, 0, 0.05)
        lb = lt.Add(61500, 0, 0.06)
        lb = lt.Add(61000, 0, 0.07)
        lb = lt.Add(60500, 0, 0.08)
        lb = lt.Add(60000, 0, 0.09)
        lb = lt.Add(33300, 0, 0.1)
        lb = lt.Add(32800, 0, 0.11)
        lb = lt.Add(32300, 0, 0.12)
        lb = lt.Add(31800, 0, 0.13)
        lb = lt.Add(31300, 0, 0.14)
        lb = lt.Add(26500, 0, 0.15)
        lb = lt.Add(26000, 0, 0.2)
        lb = lt.Add(25500, 0, 0.25)
        lb = lt.Add(25000, 0, 0.3)
        lb = lt.Add(22300, 0, 0.35)
        lb = lt.Add(21800, 0, 0.4)
        lb = lt.Add(21300, 0, 0.45)
        lb = lt.Add(20800, 0, 0.5)
        lb = lt.Add(20300, 0, 0.55)
        lb = lt.Add(19800, 0, 0.6)
        lb = lt.Add(19300, 0, 0.65)
        lb = lt.Add(18800, 0, 0.7)
        lb = lt.Add(15000, 0, 0.75)

    End Sub


#End Region

#Region "Script Other Taxes (including Misc) Code"
    ''' <summary>
    ''' Registers no further taxes, so withholding is the only tax this class describes.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()

    End Sub

#End Region

#Region " Common New "
    ''' <summary>
    ''' Copies the shared configuration into the protected base fields. It then runs the base
    ''' InitEmpTaxes and InitEmperTaxes, which come last because they follow the description
    ''' collections just assigned. mDemoStatus is always "F" here.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo
        mDemoStatus = "F"
        MyBase.mImplementationDate = mImplementationDate
        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate
        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs
        MyBase.mDeftSupRate = mDeftSupRate
        MyBase.mBonusRate = mBonusRate
        MyBase.mBonusRateTip = mBonusRateTip
        MyBase.mW4Name = mW4Name
        MyBase.mW4Link = mW4Link
        MyBase.mTaxGuideName = mTaxGuideName
        MyBase.mTaxGuideLink = mTaxGuideLink
        InitEmpTaxes()
        InitEmperTaxes()
    End Sub

#End Region


#Region "Utility Withholding Calculation Code"
    ''' <summary>
    ''' Computes the tax from the status code. Code "X" gives 0 and "L" applies a flat rate to
    ''' per-period earnings. Every other code annualizes the earnings and computes the exemption,
    ''' credit rate, phase-out and recapture from the rounded annual figure. It then subtracts the
    ''' exemption, runs the base bracket calculation, adds phase-out and recapture, applies the
    ''' credit, de-annualizes, restores the sign and adds any added or flat amounts.
    ''' </summary>
    Protected Overrides Sub CalcEmployeeWHTax(ByVal TheTax As alteviaTax)
        ' When descriptive output is requested, the twin method does the same arithmetic and also
        ' logs each step, and this one returns at once.
        If mDescCalc Then CalcEmployeeWHTaxDesc(TheTax) : Exit Sub

        Dim CreditRate As Double = 0
        Dim ExemptionAmt As Double = 0
        Dim WorkTaxable As Double = 0
        Dim NegativeSign As Boolean
        Dim PhaseOut As Double = 0
        Dim Recapture As Double = 0
        Dim lcd As alteviaCodeDescPair
        With TheTax
            .CalcDesc.Clear()
            ' A locked tax keeps its existing Tax value untouched, and no added or flat amounts
            ' are applied.
            If .Locked Then Exit Sub
            ' Pre-tax plans recognized by the selected definition are applied while the earnings
            ' are gathered. WorkTaxable keeps the signed per-period amount so it can be restored
            ' at the end.
            .TaxableEarnings = mEarningsWrapper.TaxableEarnings(mTaxObjId, pbExclude.FIT, .SelectedDefinition.PreTaxRec)
            WorkTaxable = .TaxableEarnings
            ' A negative amount such as -500 is treated as 500 through every table. The tax sign
            ' is flipped back after the computation.
            If .TaxableEarnings < 0 Then
                NegativeSign = True
                .TaxableEarnings = -1 * .TaxableEarnings
            End If

            ' The status code comes from the pick list of the prompt at MaritalIndex. The second
            ' Select uses lcd, so lcd must be set on every path that is not locked.
            lcd = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            Dim Status As String = lcd.Code

            Select Case Status
                Case "X" 'Exempt employees get exempt out
                    .Tax = 0
                Case "L"
                    ' The flat rate is applied to per-period earnings with no annualizing and no
                    ' tables.
                    .Tax = .TaxableEarnings * .OverRideRate
                Case Else
                    .TaxableEarnings = Annualize(.TaxableEarnings)

                    '  Worksheet C - Determine Exemption Amount
                    Select Case lcd.Code
                        Case "A"
                            ' Each exemption call passes a step count and a top amount. Status A
                            ' allows at most 12 steps of 1000 below 35000.
                            ExemptionAmt = FigureExemption("A", Math.Round(.TaxableEarnings, 0), 12, 35000)
                        Case "B"
                            ExemptionAmt = FigureExemption("B", Math.Round(.TaxableEarnings, 0), 19, 56000)
                        Case "C"
                            ExemptionAmt = FigureExemption("C", Math.Round(.TaxableEarnings, 0), 24, 71000)
                        Case "D"
                            ExemptionAmt = 0 'No exemption for higher income marrieds
                        Case "F"
                            ExemptionAmt = FigureExemption("F", Math.Round(.TaxableEarnings, 0), 15, 43000)
                    End Select

                    '  Calculate Table B - Credit Rate
                    CreditRate = GetCreditRate(lcd.Code, Math.Round(.TaxableEarnings, 0))

                    '  Calculate Table C - 3% Phase Out
                    PhaseOut = FigurePhaseOut(lcd.Code, Math.Round(.TaxableEarnings, 0))

                    '  Calculate Table D - Recapture
                    Recapture = FigureRecapture(lcd.Code, Math.Round(.TaxableEarnings, 0))

                    ' All four components above are based on the annual amount before the
                    ' exemption is taken off. Only the bracket calculation sees the reduced
                    ' amount, which is floored at 0.
                    .TaxableEarnings -= ExemptionAmt
                    .TaxableEarnings = Math.Max(0, .TaxableEarnings)
            End Select
        End With

        '************************************************
        'figure the pased in tax
        '************************************************
        With TheTax
            Select Case lcd.Code
                Case "X"
                Case "L"
                Case Else
                    ' The base calculation receives the annual, exemption-reduced TaxableEarnings.
                    MyBase.TaxCalc(TheTax)
                    .Tax += PhaseOut
                    .Tax += Recapture
                    ' For example, an annual base tax of 1000, plus a phase-out of 40 and no
                    ' recapture, gives 1040. A credit rate of 0.10 then leaves 936, which is then
                    ' de-annualized.
                    .Tax = .Tax * (1 - CreditRate)
                    TheTax.Tax = DeAnnualize(TheTax.Tax)
                    ' Restores the signed per-period earnings that were replaced by the annual,
                    ' reduced figure. The X and L paths keep their positive value.
                    TheTax.TaxableEarnings = WorkTaxable
            End Select
        End With
        ' Only the computed tax is negated. The added and flat amounts below are applied
        ' afterwards with their own signs.
        If NegativeSign Then
            TheTax.Tax = -1 * TheTax.Tax
        End If
        'looks like we add rounding rules after the last calculation  to entire tax 
        TheTax.Tax = TheTax.Tax + TheTax.AddedTax
        ' The separate flat tax is stored on the tax object as well as being added to Tax.
        TheTax.AddedFlatTax = mEarningsWrapper.GetFlatTax(mTaxObjId)
        TheTax.Tax = TheTax.Tax + TheTax.AddedFlatTax

        ' Rounds to the nearest dollar, with halves moving away from zero. So 12.50 becomes 13 and
        ' -12.50 becomes -13.
        If TheTax.WholeDollarRound Then TheTax.Tax = Math.Round(TheTax.Tax, 0, MidpointRounding.AwayFromZero)
    End Sub
    ''' <summary>
    ''' Returns 1000 for each step in which Amt does not exceed the running top, and the top drops
    ''' by 1000 after each step, for at most Limit steps. The result is decided by Amt, Limit and
    ''' WorkMax.
    ''' </summary>
    Private Function FigureExemption(ByVal Code As String, ByVal Amt As Double, ByVal Limit As Integer, ByVal WorkMax As Integer) As Double
        Dim TotDeds As Double = 0
        For cnt = Limit To 1 Step -1
            ' For A (Limit 12, top 35000), Amt 30000 passes at tops 35000 down to 30000 and stops
            ' at 29000, giving 6000. Amt 20000 uses all 12 steps, giving 12000. Anything over
            ' 35000 gives 0.
            If Amt > WorkMax Then Exit For
            WorkMax = WorkMax - 1000
            TotDeds = TotDeds + 1000
        Next
        Return TotDeds
    End Function
    ''' <summary>
    ''' Status D has no credit table and gets 0. Other codes look up mCreditTables by code.
    ''' </summary>
    Private Function GetCreditRate(ByVal Code As String, ByVal Amt As Double) As Double
        If Code = "D" Then Return 0
        Dim work As alteviaTaxTable = mCreditTables(Code)
        ' Brackets are added from the highest start down, so the first bracket below Amt is the
        ' matching one. For A, Amt 27000 is not above 27000 but is above 26500, so it gets 0.11.
        ' Amounts at or below the lowest start find no match and return 0.
        For Each tb As alteviaTaxBracket In work
            If Amt > tb.StartingAmt Then Return tb.TaxRate
        Next
        Return 0
    End Function

    '  Table C - 3% Phase Out
    '  There is no change to withholding until amount is past certain level.
    '  Use StartAt, Increment, Multiplier until we reach EndAt.
    Private Function FigurePhaseOut(ByVal Code As String, ByVal Amt As Double) As Double
        Dim StartAt As Double = 0
        Dim EndAt As Double = 0
        Dim Increment As Double = 0
        Dim Multiplier As Double = 0
        Dim TotalDed As Double = 0
        ' D shares A's settings. Each table stops after 10 steps: for A, starts from 50250 through
        ' 72750 in steps of 2500 cap the result at 200. B caps at 320, C at 400 and F at 200.
        Select Case Code
            Case "A", "D"
                StartAt = 50250
                EndAt = 72750
                Increment = 2500
                Multiplier = 20
            Case "B"
                StartAt = 78500
                EndAt = 114500
                Increment = 4000
                Multiplier = 32
            Case "C"
                StartAt = 100500
                EndAt = 145500
                Increment = 5000
                Multiplier = 40
            Case "F"
                StartAt = 56500
                EndAt = 101500
                Increment = 5000
                Multiplier = 20
        End Select

        '  Just go from bottom to top and add em up!
        While Amt > StartAt
            ' Adds one multiplier for each increment that Amt passes. For A with Amt 55000, the
            ' start moves 50250 to 52750 to 55250, adding 20 twice, so the result is 40.
            If StartAt > EndAt Then Exit While
            StartAt = StartAt + Increment
            TotalDed = TotalDed + Multiplier
        End While
        Return TotalDed
    End Function

    '  Worksheet D - Figure Additional Recapture Amount
    Private Function FigureRecapture(ByVal Code As String, ByVal Amt As Double) As Double
        Dim StartAt As Double = 0
        Dim EndAt As Double = 0
        Dim Increment As Double = 0
        Dim Multiplier As Double = 0
        Dim BaseAmt As Double = 0
        Dim Incr As Double = 0
        Dim Tot As Double = 0
        Dim Max As Double = 0
        Dim AmtTot As Double = 0
        Dim Result As Double

        ' Recapture is 0 up to each status's lower threshold. Above the upper threshold, BaseAmt
        ' carries the lower band's maximum, and a lower multiplier applies to the excess.
        Select Case Code
            Case "A", "D", "F"
                If Amt <= 200000 Then Return 0
                Increment = 5000
                If Amt <= 500000 Then
                    StartAt = 200000
                    Max = 2700
                    Multiplier = 90
                Else
                    BaseAmt = 2700
                    StartAt = 500000
                    Multiplier = 50
                    Max = 3150
                End If
            Case "B"
                If Amt <= 320000 Then Return 0
                Increment = 8000
                If Amt <= 800000 Then
                    StartAt = 320000
                    Max = 4200
                    Multiplier = 140
                Else
                    BaseAmt = 4200
                    StartAt = 800000
                    Max = 4920
                    Multiplier = 80
                End If
            Case "C"
                If Amt <= 400000 Then Return 0
                Increment = 10000
                If Amt <= 1000000 Then
                    StartAt = 400000
                    Max = 5400
                    Multiplier = 180
                Else
                    BaseAmt = 5400
                    StartAt = 1000000
                    Multiplier = 100
                    Max = 6300
                End If
        End Select
        'ok, we bring in the taxable income
        AmtTot = (Amt - StartAt) / Increment
        ' Any partial increment counts as a whole one. For A with Amt 212000, (12000)/5000 = 2.4
        ' becomes 3, giving 3 * 90 = 270, while exactly 210000 gives 2 * 90 = 180.
        Incr = Math.Truncate(AmtTot)
        If AmtTot > Incr Then Incr += 1
        AmtTot = Incr * Multiplier
        Result = BaseAmt + AmtTot
        ' Caps the total at Max. For A with Amt 600000, 2700 + 20 * 50 = 3700 is limited to 3150.
        If Result > Max Then Result = Max
        Return Result
    End Function
#End Region

#Region "Descriptive Withholding Calculation Code"
    ''' <summary>
    ''' Runs the same arithmetic as CalcEmployeeWHTax and writes a readable line to CalcDesc for
    ''' each step that changes the amount. It adds the flat tax before AddedTax; the total is the
    ''' same either way.
    ''' </summary>
    Protected Overrides Sub CalcEmployeeWHTaxDesc(ByVal TheTax As alteviaTax)
        Dim DescMsg As String = ""
        Dim CreditRate As Double = 0
        Dim WorkTaxable, WorkAmt As Double
        Dim NegativeSign As Boolean
        Dim ExemptionAmt As Double = 0
        Dim PhaseOut As Double = 0
        Dim Recapture As Double = 0
        Dim lcd As alteviaCodeDescPair
        With TheTax
            .CalcDesc.Clear()

            ' A locked tax gets a single line showing its kept amount, and nothing is recomputed.
            If .Locked Then
                DescMsg = String.Format("Tax is locked at {0:C}", .Tax)
                .CalcDesc.Add(DescMsg)
                Exit Sub
            End If
            DescMsg = "**" & mTaxObjName & ": " & .TaxDescription.LongName
            .CalcDesc.Add(DescMsg)

            If .Locked Then
                DescMsg = String.Format("Tax is locked at {0:C}", .Tax)
                .CalcDesc.Add(DescMsg)
                Exit Sub
            End If

            ' The CalcDesc overload lets the earnings wrapper write its own lines about how the
            ' taxable amount was gathered.
            .TaxableEarnings = mEarningsWrapper.TaxableEarnings(mTaxObjId, pbExclude.FIT, .SelectedDefinition.PreTaxRec, .CalcDesc)
            WorkTaxable = .TaxableEarnings
            If .TaxableEarnings < 0 Then
                NegativeSign = True
                .TaxableEarnings = -1 * .TaxableEarnings
                DescMsg = "Taxable earnings is negative, reversing sign"
                .CalcDesc.Add(DescMsg)
            End If

            lcd = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            Dim Status As String = lcd.Code
            Select Case Status
                Case "X" 'Exempt employees get exempt out
                    DescMsg = "Employee us exempt; computed tax is $0.00"
                    .CalcDesc.Add(DescMsg)
                    .Tax = 0
                Case "L"
                    .Tax = .TaxableEarnings * .OverRideRate
                    DescMsg = String.Format("Flat rate calculation; {0:C} * {1:F} = {2:C}", .TaxableEarnings, .OverRideRate, .Tax)
                    .CalcDesc.Add(DescMsg)
                Case Else
                    WorkAmt = .TaxableEarnings
                    .TaxableEarnings = Annualize(.TaxableEarnings)
                    ' The annualizing line is written only when the factor is not 1, since
                    ' otherwise the amount is unchanged.
                    If mPayPeriodMgr.AnnualizationFactor <> 1 Then
                        DescMsg = $"{WorkAmt:C} annualized is {.TaxableEarnings:C}"
                        .CalcDesc.Add(DescMsg)
                    End If

                    Select Case lcd.Code
                        Case "A"
                            ExemptionAmt = FigureExemption("A", Math.Round(.TaxableEarnings, 0), 12, 35000)
                        Case "B"
                            ExemptionAmt = FigureExemption("B", Math.Round(.TaxableEarnings, 0), 19, 56000)
                        Case "C"
                            ExemptionAmt = FigureExemption("C", Math.Round(.TaxableEarnings, 0), 24, 71000)
                        Case "D"
                            ExemptionAmt = 0 'No exemption for higher income marrieds
                        Case "F"
                            ExemptionAmt = FigureExemption("F", Math.Round(.TaxableEarnings, 0), 15, 43000)
                    End Select

                    '  Calculate Table B - Credit Rate
                    CreditRate = GetCreditRate(lcd.Code, Math.Round(.TaxableEarnings, 0))

                    '  Calculate Table C - 3% Phase Out
                    PhaseOut = FigurePhaseOut(lcd.Code, Math.Round(.TaxableEarnings, 0))

                    '  Calculate Table D - Recapture
                    Recapture = FigureRecapture(lcd.Code, Math.Round(.TaxableEarnings, 0))

                    WorkAmt = .TaxableEarnings
                    .TaxableEarnings -= ExemptionAmt
                    .TaxableEarnings = Math.Max(0, .TaxableEarnings)

                    ' WorkAmt holds the annual amount before the exemption, so the message shows
                    ' both the before and after figures.
                    If ExemptionAmt = 0 Then 'Could be for any marital status
                        DescMsg = $"Table A Exemption for status '{lcd.Code}' is $0.00"
                    Else
                        DescMsg = $"{WorkAmt:C} less 'Table A Exemption' for status '{lcd.Code}' of {ExemptionAmt:C} is {.TaxableEarnings:C}"
                    End If
                    .CalcDesc.Add(DescMsg)
            End Select

        End With

        '************************************************
        'figure the pased in tax
        '************************************************
        With TheTax
            Select Case lcd.Code
                Case "X"
                Case "L"
                Case Else
                    MyBase.TaxCalcDesc(TheTax)
                    WorkAmt = .Tax
                    ' The phase-out and recapture lines appear only when those amounts are
                    ' positive. WorkAmt is moved forward after each step so the next line starts
                    ' from the running total.
                    If PhaseOut > 0 Then
                        .Tax += PhaseOut
                        DescMsg = $"{WorkAmt:C} plus 'Table C - 3% Phase Out' of {PhaseOut:C} is {.Tax:C}"
                        .CalcDesc.Add(DescMsg)
                        WorkAmt = .Tax
                    End If
                    If Recapture > 0 Then
                        .Tax += Recapture
                        DescMsg = $"{WorkAmt:C} plus 'Table D - Additional Recapture Amount' of {Recapture:C} is {.Tax:C}"
                        .CalcDesc.Add(DescMsg)
                        WorkAmt = .Tax
                    End If
                    .Tax = .Tax * (1 - CreditRate)
                    ' Multiplying by (1 - CreditRate) leaves Tax unchanged when the rate is 0. The
                    ' message text then differs from the non-zero case.
                    If CreditRate = 0 Then
                        DescMsg = String.Format("'Table E Credits' for status '{0}' is 0.0%", lcd.Code)
                    Else
                        DescMsg = $"{WorkAmt:C} less 'Table B Credits' for status '{lcd.Code}' of {CreditRate * 100:F}% is {.Tax:C}"
                    End If
                    .CalcDesc.Add(DescMsg)
                    WorkAmt = .Tax
                    .Tax = DeAnnualize(.Tax)
                    ' The de-annualized amount is the per-period tax. The message is skipped when
                    ' the factor is 1.
                    If mPayPeriodMgr.AnnualizationFactor <> 1 Then
                        DescMsg = $"{WorkAmt:C} de-annualized is {.Tax:C}"
                        .CalcDesc.Add(DescMsg)
                    End If

                    .TaxableEarnings = WorkTaxable
            End Select
        End With
        If NegativeSign Then TheTax.Tax = -1 * TheTax.Tax

        WorkAmt = TheTax.Tax
        ' Like the earnings call, this overload can add its own lines to CalcDesc. A summary line
        ' is added here only when the flat amount is non-zero.
        TheTax.AddedFlatTax = mEarningsWrapper.GetFlatTax(mTaxObjId, TheTax.CalcDesc)
        TheTax.Tax = TheTax.Tax + TheTax.AddedFlatTax
        If TheTax.AddedFlatTax <> 0 Then
            DescMsg = $"{WorkAmt:C} plus separate flat tax of {TheTax.AddedFlatTax:C} is {TheTax.Tax:C}"
            TheTax.CalcDesc.Add(DescMsg)
        End If

        WorkAmt = TheTax.Tax
        ' The added W/H amount comes after the sign restore and the flat tax, so a negative
        ' computed tax is not applied to it.
        TheTax.Tax = TheTax.Tax + TheTax.AddedTax
        If TheTax.AddedTax <> 0 Then
            DescMsg = $"{WorkAmt:C} plus added W/H of {TheTax.AddedTax:C} is {TheTax.Tax:C}"
            TheTax.CalcDesc.Add(DescMsg)
        End If

        ' Rounding is the last step, so it covers the computed, flat and added amounts together.
        If TheTax.WholeDollarRound Then
            TheTax.Tax = Math.Round(TheTax.Tax, 0, MidpointRounding.AwayFromZero)
            DescMsg = $"Whole dollar rounding requested, tax is {TheTax.Tax:C}"
            TheTax.CalcDesc.Add(DescMsg)
        End If
    End Sub

#End Region

End Class
