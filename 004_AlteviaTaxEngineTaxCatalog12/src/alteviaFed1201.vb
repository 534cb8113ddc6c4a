' Builds the federal tax catalogue. A shared constructor runs once and fills the shared fields and
' the employee and employer description collections with withholding, Social Security and Medicare
' definitions, tables and UI prompts. Each instance constructor copies those shared values into
' the base class fields, then calls InitEmpTaxes and InitEmperTaxes. The overridden hooks compute
' the advanced earned income credit, optionally with a step-by-step narrative in CalcDesc, and add
' the NR-Alien wage adjustment to taxable earnings. Read-only properties expose the federal limits
' and rates, plus the computed SS and Medicare amounts, through IFedTaxObj.
Option Compare Text
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

Public NotInheritable Class alteviaFed1201
    Inherits alteviaTaxObject
    Implements Altevia.TaxEngine.pbInterfaces2.IFedTaxObj
    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate, mImplementationDate As Date
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String
    Private Shared mTaxGuideLink, mTaxGuideName As String
    Private Shared mW4Name, mW4Link As String
    ''' <summary>
    ''' Per-allowance amount handed to the W/H allowance prompt as its associated value.
    ''' </summary>
    Private Const mStdAllow As Double = 3800
    Private Const mMaxSSWages As Double = 110100
    Private Const mFedStdDeductionM As Double = 11900
    Private Const mFedStdDeductionS As Double = 5950
    Private Const mMaxFedEmp401Amt As Double = 17000
    Private Const mFedSSRate As Double = 0.042
    ''' <summary>
    ''' Evaluated at compile time as 0.042 × 110100 = 4624.2, which becomes the base tax of the top
    ''' SS row, so the two SS rows meet at the wage cap.
    ''' </summary>
    Private Const mMaxSSTax As Double = mFedSSRate * mMaxSSWages
    Private Const mFedMCRate As Double = 0.0145 'base
    ''' <summary>
    ''' The AEIC methods declare their own local MaxEarnS and MaxEarnM with these same values, so a
    ''' change here must be repeated there.
    ''' </summary>
    Private Const mAEICMaxWageS As Double = 35463D
    Private Const mAEICMaxWageM As Double = 38583D
    Private Const mPlan401kCatchUpContributionLimit As Double = 5500
    ''' <summary>
    ''' Added to taxable earnings for the NR-Alien status by OtherPreTaxCredit and
    ''' OtherPreTaxCreditDesc, and also used as the starting amount of the 10% row in the single W/H
    ''' table.
    ''' </summary>
    Private Const NRAWageAdjustment As Double = 2150 'per UDI-82
    Shared Sub New()
        Init()
    End Sub
    ''' <summary>
    ''' Scalar fields are set before InitWH because the W/H definition and its flat-percent prompt
    ''' read mDeftSupRate, and the employee descriptions end up added in the order W/H, SS,
    ''' Medicare.
    ''' </summary>
    Private Shared Sub Init()
        mTaxObjId = 0
        mTaxObjName = "Federal"
        mEffectiveDate = DateChange.ChangeDate("1-1-2012")
        mImplementationDate = DateChange.ChangeDate("1-1-2012")
        mDeftSupRate = 0.25
        mBonusRate = 0.35
        mBonusRateTip = "Use 35% if employees total annual compensation will exceed 1,000,000."
        mTaxGuideLink = "http://www.irs.gov/pub/irs-pdf/p15a.pdf"
        mTaxGuideName = "Publication-15A"
        mW4Name = "W-4"
        mW4Link = "http://www.irs.gov/pub/irs-pdf/fw4.pdf"
        InitWH()
        InitOtherTaxes()
    End Sub
    Private Shared Sub InitWH()
        Dim TaxTbl As alteviaTaxTable
        Dim WHDef As New alteviaTaxDefinition
        WHDef.TaxRateType = pbTaxRateType.Graduated
        WHDef.Name = "W/H"
        WHDef.ReqWholeDollarRound = False
        ' Relies on Init having assigned mDeftSupRate (0.25) first; read any earlier, the shared
        ' field would still be 0.
        WHDef.DeftRate = mDeftSupRate
        WHDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
        WHDef.TaxTables = New alteviaTaxTables
        ' Rows run from the highest starting amount down to zero, each listing starting amount,
        ' base tax and rate, matching the argument order used for the SS cap row.
        TaxTbl = WHDef.TaxTables.Add("S")
        TaxTbl.Add(390500, 112683.5, 0.35)
        TaxTbl.Add(180800, 43482.5, 0.33)
        TaxTbl.Add(87800, 17442.5, 0.28)
        TaxTbl.Add(37500, 4867.5, 0.25)
        TaxTbl.Add(10850, 870, 0.15)
        TaxTbl.Add(NRAWageAdjustment, 0, 0.1)
        TaxTbl.Add(0, 0, 0)
        TaxTbl = WHDef.TaxTables.Add("M")
        TaxTbl.Add(396450, 105062, 0.35)
        TaxTbl.Add(225550, 48665, 0.33)
        TaxTbl.Add(150800, 27735, 0.28)
        TaxTbl.Add(78800, 9735, 0.25)
        TaxTbl.Add(25500, 1740, 0.15)
        TaxTbl.Add(8100, 0, 0.1)
        TaxTbl.Add(0, 0, 0)
        Dim WHD As New alteviaTaxDescription
        ' Exclude codes 6 to 9 differ per tax; 7 belongs to AEIC and is the code
        ' CalcEmployeeAeicCredit passes to TaxableEarnings.
        WHD.ExcludeCode = 6
        WHD.ShortName = "Fed W/H"
        mEmpTaxDecs.Add(WHD)
        WHD.LongName = "Withholding Tax"
        WHD.TaxDefinitions = New alteviaTaxDefinitions
        WHD.TaxType = pbTaxType.FedWH
        WHD.TaxDefinitions.Add(WHDef)
        'Prompts
        Dim PL As New alteviaPickList
        ' The fourth argument is the entry's tag, and NR-Alien carries tag S like Single;
        ' CalcEmployeeAeicCredit reads the code of the chosen status, so only M gets the married
        ' AEIC cap.
        PL.Add("S", "Single", 0, "S")
        PL.Add("M", "Married", 0, "M")
        PL.Add("N", "NR-Alien", 0, "S")
        PL.Add("L", "L-Flat %", 0, "L")
        PL.Add("X", "Exempt", 0, "X")
        Dim TP1 As New alteviaPrompt
        TP1.PickList = PL
        TP1.Desc = "Status"
        TP1.Type = pbPromptType.Selection
        TP1.ValueType = pbPromptValueType.String
        TP1.DeftValue = "M"
        WHD.UIPrompts.Add(TP1)
        'Allowances
        Dim TP2 As New alteviaPrompt
        TP2.Desc = "Allowances"
        TP2.Type = pbPromptType.Allowance
        TP2.SubType = pbPromptSubType.W4Allowance
        TP2.ValueType = pbPromptValueType.Integer
        TP2.DeftValue = 0
        TP2.AssocValue = mStdAllow
        ' Tied to the status prompt with IsFalse over X and L, while the flat-percent prompt below
        ' uses IsEqualTo over L alone.
        TP2.PromptWhen = pbPromptWhen.IsFalse
        TP2.DependentsOnPrompt = TP1
        TP2.DependentsOnValuesArray = New ArrayList(2)
        TP2.DependentsOnValuesArray.Add("X")
        TP2.DependentsOnValuesArray.Add("L")
        WHD.UIPrompts.Add(TP2)
        'Fed Flat Percent
        Dim TP4 As New alteviaPrompt
        TP4.Desc = "Flat %"
        TP4.Type = pbPromptType.FlatPercent
        TP4.ValueType = pbPromptValueType.Percent
        ' Defaults to the same 0.25 supplemental rate as the W/H definition's DeftRate.
        TP4.DeftValue = mDeftSupRate
        TP4.PromptWhen = pbPromptWhen.IsEqualTo
        TP4.DependentsOnPrompt = TP1
        TP4.DependentsOnValuesArray = New ArrayList(1)
        TP4.DependentsOnValuesArray.Add("L")
        WHD.UIPrompts.Add(TP4)
        'Fed Added W/H
        Dim TP3 As New alteviaPrompt
        TP3.Desc = "Added W/H"
        TP3.Type = pbPromptType.AddedTaxAmt
        TP3.ValueType = pbPromptValueType.Currency
        TP3.DeftValue = 0
        WHD.UIPrompts.Add(TP3)
    End Sub
    Private Shared Sub InitAeic()
        Dim TaxTbl As alteviaTaxTable
        Dim AEICDef As New alteviaTaxDefinition
        AEICDef.TaxRateType = pbTaxRateType.Graduated
        AEICDef.Name = "AEIC"
        AEICDef.ReqWholeDollarRound = False
        AEICDef.DeftRate = 0
        AEICDef.PreTaxRec = New alteviaPreTaxRecognizer(False)
        AEICDef.TaxTables = New alteviaTaxTables
        TaxTbl = AEICDef.TaxTables.Add("S")
        ' Each AEIC table rises at 20.4% from zero, levels at the 1830 base (8970 × 0.204 is
        ' 1829.88), then falls at 9.588% past the phase-out start; for 12000 in the level row the
        ' credit is 1830 + (12000 − 8970) × 0 = 1830.
        TaxTbl.Add(16450, 1830, -0.09588)
        TaxTbl.Add(8970, 1830, 0)
        TaxTbl.Add(0, 0, 0.204)
        TaxTbl.Add(0, 0, 0)
        TaxTbl = AEICDef.TaxTables.Add("M")
        TaxTbl.Add(21460, 1830, -0.09588)
        TaxTbl.Add(8970, 1830, 0)
        TaxTbl.Add(0, 0, 0.204)
        TaxTbl.Add(0, 0, 0)
        ' The B table halves the S amounts (915, 4485) and the M phase-out start (21460 / 2 =
        ' 10730).
        TaxTbl = AEICDef.TaxTables.Add("B")
        TaxTbl.Add(10730, 915, -0.09588)
        TaxTbl.Add(4485, 915, 0)
        TaxTbl.Add(0, 0, 0.204)
        TaxTbl.Add(0, 0, 0)

        Dim AEICD As New alteviaTaxDescription
        AEICD.ExcludeCode = 7
        AEICD.ShortName = "Fed AEIC"
        mEmpTaxDecs.Add(AEICD)
        AEICD.LongName = "Advanced Earned Income Credit"
        AEICD.TaxDefinitions = New alteviaTaxDefinitions
        AEICD.TaxType = pbTaxType.AEIC
        AEICD.TaxDefinitions.Add(AEICDef)
        'Prompts
        Dim TP5 As alteviaPrompt
        ' Add with a description returns the new prompt, which is configured in place; the N entry
        ' has an empty tag, but status N returns zero before any table lookup.
        TP5 = AEICD.UIPrompts.Add("Federal AEIC")
        TP5.Type = pbPromptType.AEICStatus
        TP5.PickList = New alteviaPickList
        TP5.PickList.Add("N", "None", 0, "")
        TP5.PickList.Add("S", "Single", 0, "S")
        TP5.PickList.Add("M", "Married; 1 spouse", 0, "M")
        TP5.PickList.Add("B", "Married; both spouses", 0, "B")
        TP5.ValueType = pbPromptValueType.String
        TP5.DeftValue = "N"
    End Sub
    Private Shared Sub InitOtherTaxes()
        Dim TaxTbl As alteviaTaxTable
        'SS
        Dim SSDef As New alteviaTaxDefinition
        SSDef.TaxTables = New alteviaTaxTables
        SSDef.Name = "SS"
        SSDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
        ' Unlike W/H, 401(k) deferrals are not treated as pre-tax for Social Security.
        SSDef.PreTaxRec.RecognizePlan(pbPreTaxType.Plan401k) = False
        ' By base plus rate over the starting amount, 50000 of wages in the zero row gives 50000 ×
        ' 0.042 = 2100, while wages above 110100 fall in the cap row at 4624.2 plus a zero rate.
        SSDef.TaxRateType = pbTaxRateType.Regressive
        TaxTbl = SSDef.TaxTables.Add("SS")
        TaxTbl.Add(mMaxSSWages, mMaxSSTax, 0)
        TaxTbl.Add(0, 0, mFedSSRate)

        Dim SSD As New alteviaTaxDescription
        SSD.ExcludeCode = 8
        SSD.ShortName = "SS"
        SSD.LongName = "Social Security"
        SSD.TaxDefinitions = New alteviaTaxDefinitions
        SSD.TaxDefinitions.Add(SSDef)
        SSD.TaxType = pbTaxType.SocSec
        mEmpTaxDecs.Add(SSD)
        ' The same SS description object is added to both the employee and employer lists, as is
        ' Medicare below.
        mEmperTaxDecs.Add(SSD)

        'Medicare
        Dim MCDef As New alteviaTaxDefinition
        MCDef.TaxTables = New alteviaTaxTables
        MCDef.Name = "MC"
        MCDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
        ' 401(k) deferrals are not treated as pre-tax for Medicare either, as with Social
        ' Security.
        MCDef.PreTaxRec.RecognizePlan(pbPreTaxType.Plan401k) = False
        MCDef.TaxRateType = pbTaxRateType.Flat
        TaxTbl = MCDef.TaxTables.Add("MC")
        ' One row from zero at 1.45% and no wage cap row.
        TaxTbl.Add(0, 0, mFedMCRate)

        Dim MCD As New alteviaTaxDescription
        MCD.ExcludeCode = 9
        MCD.ShortName = "MC"
        MCD.LongName = "MediCare"
        MCD.TaxDefinitions = New alteviaTaxDefinitions
        MCD.TaxDefinitions.Add(MCDef) 'add single definition
        MCD.TaxType = pbTaxType.MediCare
        mEmpTaxDecs.Add(MCD) 'add description
        mEmperTaxDecs.Add(MCD)

    End Sub
    ''' <summary>
    ''' The base fields are all assigned before InitEmpTaxes and InitEmperTaxes are called at the
    ''' end.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo
        MyBase.mImplementationDate = alteviaFed1201.mImplementationDate
        MyBase.mTaxObjId = alteviaFed1201.mTaxObjId
        MyBase.mTaxObjName = alteviaFed1201.mTaxObjName
        MyBase.mEffectiveDate = alteviaFed1201.mEffectiveDate
        MyBase.mEmpTaxDecs = alteviaFed1201.mEmpTaxDecs
        MyBase.mEmperTaxDecs = alteviaFed1201.mEmperTaxDecs
        MyBase.mDeftSupRate = alteviaFed1201.mDeftSupRate
        MyBase.mBonusRate = alteviaFed1201.mBonusRate
        MyBase.mBonusRateTip = alteviaFed1201.mBonusRateTip
        MyBase.mW4Name = alteviaFed1201.mW4Name
        MyBase.mW4Link = alteviaFed1201.mW4Link
        MyBase.mTaxGuideName = alteviaFed1201.mTaxGuideName
        MyBase.mTaxGuideLink = alteviaFed1201.mTaxGuideLink
        InitEmpTaxes()
        InitEmperTaxes()
    End Sub
    Protected Overrides Sub CalcEmployeeAeicCredit(ByVal TheTax As alteviaTax)
        ' With mDescCalc set, the narrated version repeats this calculation while writing each
        ' step to CalcDesc.
        If mDescCalc Then CalcEmployeeAeicCreditDesc(TheTax) : Return
        Dim Neg As Boolean = False
        Const MaxEarnS As Double = 35463D
        Const MaxEarnM As Double = 38583D
        With TheTax
            ' A locked tax keeps whatever amount it already holds.
            If .Locked Then Exit Sub
            ' Option Compare Text makes this and the status code checks below case-insensitive, so
            ' n also means no credit.
            If .PromptValues(0) = "N" Then .Tax = 0 : Return
            Dim PL As alteviaCodeDescPair
            ' Reads the filing status from the first employee tax, the W/H one since it is added
            ' first, to choose the cap: code M uses 38583, and every other code, NR-Alien
            ' included, uses 35463.
            PL = mEmpTaxes(0).TaxDescription.UIPrompts.Item(mEmpTaxes(0).TaxDescription.MaritalIndex).PickList.Item(mEmpTaxes.Item(0).SelectedStatus)
            Dim MaxEarn As Double
            If PL.Code = "M" Then MaxEarn = MaxEarnM Else MaxEarn = MaxEarnS
            If .YearToDateEarnings >= MaxEarn Then .Tax = 0 : Return
            ' Earnings use exclude code 7 and the W/H definition's pre-tax recognizer; a negative
            ' amount is made positive for the lookup, and its sign is restored at the end.
            Dim AEICEarn As Double = mEarningsWrapper.TaxableEarnings(0, 7, mEmpTaxDecs(0).TaxDefinitions.Item(0).PreTaxRec)
            If AEICEarn < 0 Then AEICEarn = -1 * AEICEarn : Neg = True
            AEICEarn = Annualize(AEICEarn)
            If AEICEarn >= MaxEarn OrElse .YearToDateEarnings >= MaxEarn Then .Tax = 0 : Return
            ' Limits annualized earnings to what remains under the cap: single status with 30000
            ' YTD and 10000 annualized gives min(10000, 35463 − 30000) = 5463.
            AEICEarn = Math.Min(AEICEarn, MaxEarn - .YearToDateEarnings)
            ' The table key now comes from this AEIC tax's own status tag (S, M or B), not from
            ' the W/H status used for the cap.
            PL = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            Dim TT As alteviaTaxTable = .SelectedDefinition.TaxTables.Item(PL.Tag)
            Dim TB As alteviaTaxBracket = TT.TaxBracket(AEICEarn)
            ' The credit is computed on the annual figure, rounded to cents with midpoints away
            ' from zero, then converted back to the pay period.
            .Tax = Math.Round(TB.BaseTax + ((AEICEarn - TB.StartingAmt) * TB.TaxRate), 2, MidpointRounding.AwayFromZero)
            .Tax = DeAnnualize(.Tax)
            If Neg Then .Tax = -1 * .Tax
        End With
    End Sub
    ''' <summary>
    ''' Follows CalcEmployeeAeicCredit step by step, clearing CalcDesc first and adding a line per
    ''' decision, but it checks status N before the lock and reports a locked amount instead of
    ''' leaving silently.
    ''' </summary>
    Private Sub CalcEmployeeAeicCreditDesc(ByVal TheTax As alteviaTax)
        Dim Neg As Boolean = False
        Dim Desc As String = String.Empty
        Dim AdjEarnings As Double = 0
        Const MaxEarnS As Double = 35463D
        Const MaxEarnM As Double = 38583D
        With TheTax
            .CalcDesc.Clear()
            If .PromptValues(0) = "N" Then .Tax = 0 : Return
            Desc = mTaxObjName & ": " & .TaxDescription.LongName
            .CalcDesc.Add(Desc)
            If .Locked Then _
                Desc = String.Format("Credit is locked at {0:C}", .Tax) : .CalcDesc.Add(Desc) : Return
            Dim PL As alteviaCodeDescPair
            PL = mEmpTaxes(0).TaxDescription.UIPrompts.Item(mEmpTaxes(0).TaxDescription.MaritalIndex).PickList.Item(mEmpTaxes.Item(0).SelectedStatus)
            Dim MaxEarn As Double
            If PL.Code = "M" Then MaxEarn = MaxEarnM Else MaxEarn = MaxEarnS
            Desc = String.Format("AEIC Maximum wage base is {0:C}", MaxEarn) : .CalcDesc.Add(Desc)
            If .YearToDateEarnings >= MaxEarn Then _
                Desc = String.Format("YTD earnings of {0:C} exceed max wage base, Credit is $0.00", .YearToDateEarnings) : .CalcDesc.Add(Desc) : .Tax = 0 : Return
            Dim AEICEarn As Double = mEarningsWrapper.TaxableEarnings(0, 7, mEmpTaxDecs(0).TaxDefinitions.Item(0).PreTaxRec)
            If AEICEarn < 0 Then
                Neg = True : AEICEarn = -1 * AEICEarn : Desc = "Taxable earnings is negative, reversing sign" : .CalcDesc.Add(Desc)
            End If
            AdjEarnings = AEICEarn
            AEICEarn = Annualize(AEICEarn)
            ' Annualization is narrated only when the pay-period manager's factor is not 1.
            If mPayPeriodMgr.AnnualizationFactor <> 1 Then _
                Desc = String.Format("{0:C} annualized is {1:C}", AdjEarnings, AEICEarn) : .CalcDesc.Add(Desc)
            If AEICEarn >= MaxEarn Then _
                Desc = String.Format("Earnings of {0:C} exceed max wage base, Credit is $0.00", AEICEarn) : .CalcDesc.Add(Desc) : .Tax = 0 : Return
            AdjEarnings = MaxEarn - .YearToDateEarnings
            Dim MaxAEICEarn As Double = Math.Min(AEICEarn, AdjEarnings)
            If MaxAEICEarn < AEICEarn Then _
                Desc = String.Format("Credit earnings reduced to difference between YTD and maximum; {0:C}", MaxAEICEarn) : .CalcDesc.Add(Desc)
            AEICEarn = MaxAEICEarn
            PL = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            ' The table-selected line is written only when the definition holds more than one
            ' table.
            If .SelectedDefinition.TaxTables.Count > 1 Then
                Desc = PL.Desc & " Credit table selected" : .CalcDesc.Add(Desc)
            End If
            Dim TT As alteviaTaxTable = .SelectedDefinition.TaxTables.Item(PL.Tag)
            Dim TB As alteviaTaxBracket = TT.TaxBracket(AEICEarn)
            .Tax = Math.Round(TB.BaseTax + ((AEICEarn - TB.StartingAmt) * TB.TaxRate), 2, MidpointRounding.AwayFromZero)
            Desc = String.Format("Credit: {0:C} plus {1:F}% of amount over {2:C} is {3:C}", TB.BaseTax, TB.TaxRate * 100, TB.StartingAmt, .Tax)
            .CalcDesc.Add(Desc)
            ' AdjEarnings is reused to hold the annual credit, so the de-annualized message can
            ' show both amounts.
            AdjEarnings = .Tax
            .Tax = DeAnnualize(.Tax)
            If mPayPeriodMgr.AnnualizationFactor <> 1 Then _
                    Desc = String.Format("{0:C} de-annualized is {1:C}", AdjEarnings, .Tax) : .CalcDesc.Add(Desc)
            If Neg Then _
                .Tax = -1 * .Tax : _
                    Desc = String.Format("Reversing sign back; Credit is {0:C}", .Tax) : .CalcDesc.Add(Desc)
        End With
    End Sub
    ''' <summary>
    ''' For NR-Alien status (code N) the fixed 2150 is added to taxable earnings, so 1000 becomes
    ''' 3150; every other status leaves them unchanged.
    ''' </summary>
    Protected Overrides Sub OtherPreTaxCredit(ByVal TheTax As alteviaTax)
        With TheTax
            Dim PL As alteviaCodeDescPair
            PL = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            If PL.Code = "N" Then .TaxableEarnings += NRAWageAdjustment
        End With
    End Sub
    ''' <summary>
    ''' Makes the same adjustment as OtherPreTaxCredit and records the before and after amounts in
    ''' CalcDesc.
    ''' </summary>
    Protected Overrides Sub OtherPreTaxCreditDesc(ByVal TheTax As alteviaTax)
        With TheTax
            Dim Desc As String = ""
            Dim AdjEarnings As Double
            Dim wPL As alteviaCodeDescPair
            wPL = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            If wPL.Code <> "N" Then Exit Sub
            AdjEarnings = .TaxableEarnings
            .TaxableEarnings += NRAWageAdjustment
            Desc = String.Format("For NR-Alien: adding {0:C} to adjusted earnings of {1:C} to get total taxable earnings of {2:C}.", NRAWageAdjustment, AdjEarnings, .TaxableEarnings)
            .CalcDesc.Add(Desc)
        End With
    End Sub
    Public ReadOnly Property FedMarriedStdDed() As Double Implements pbInterfaces2.IFedTaxObj.FedMarriedStdDed
        Get
            Return mFedStdDeductionM
        End Get
    End Property
    Public ReadOnly Property FedMCRate() As Double Implements pbInterfaces2.IFedTaxObj.FedMCRate
        Get
            Return mFedMCRate
        End Get
    End Property
    Public ReadOnly Property FedSingleStdDed() As Double Implements pbInterfaces2.IFedTaxObj.FedSingleStdDed
        Get
            Return mFedStdDeductionS
        End Get
    End Property
    Public ReadOnly Property FedSSMaxWages() As Double Implements pbInterfaces2.IFedTaxObj.FedSSMaxWages
        Get
            Return mMaxSSWages
        End Get
    End Property
    Public ReadOnly Property FedSSRate() As Double Implements pbInterfaces2.IFedTaxObj.FedSSRate
        Get
            Return mFedSSRate
        End Get
    End Property
    Public ReadOnly Property Plan401kContributionLimit() As Double Implements pbInterfaces2.IFedTaxObj.Plan401kContributionLimit
        Get
            Return mMaxFedEmp401Amt
        End Get
    End Property
    ''' <summary>
    ''' Compile-time product of the SS rate and wage cap, 4624.2.
    ''' </summary>
    Public ReadOnly Property FedMaxSSTax() As Double Implements pbInterfaces2.IFedTaxObj.FedMaxSSTax
        Get
            Return mMaxSSTax
        End Get
    End Property
    Public ReadOnly Property AEICMaxWageM() As Double Implements IFedTaxObj.AEICMaxWageM
        Get
            Return mAEICMaxWageM
        End Get
    End Property
    Public ReadOnly Property AEICMaxWageS() As Double Implements IFedTaxObj.AEICMaxWageS
        Get
            Return mAEICMaxWageS
        End Get
    End Property
    Public ReadOnly Property Plan401kCatchUpContributionLimit() As Double Implements IFedTaxObj.Plan401kCatchUpContributionLimit
        Get
            Return mPlan401kCatchUpContributionLimit
        End Get
    End Property
    ''' <summary>
    ''' Medicare is the third employee description added in Init, the position this index reads, so
    ''' reordering those Add calls changes what it returns.
    ''' </summary>
    Public ReadOnly Property FedMCTax() As Double Implements pbInterfaces2.IFedTaxObj.FedMCTax
        Get
            Return mEmpTaxes(2).Tax
        End Get
    End Property
    ''' <summary>
    ''' Index 1 matches SS being the description added right after W/H.
    ''' </summary>
    Public ReadOnly Property FedSSTax() As Double Implements pbInterfaces2.IFedTaxObj.FedSSTax
        Get
            Return mEmpTaxes(1).Tax
        End Get
    End Property
End Class
