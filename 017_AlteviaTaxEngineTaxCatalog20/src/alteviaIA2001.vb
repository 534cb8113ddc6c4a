' Builds one withholding definition for pbTaxObjId.IA a single time and hands it to every
' instance. The Shared constructor runs Init, which sets identity and rates, and then InitWH,
' which builds a nine-row Range bracket table keyed "N", a W/H description and four UI prompts,
' all held in mEmpTaxDecs. Each instance constructor copies those Shared fields into the base
' class and then builds per-instance taxes. Two overrides reduce taxable earnings: a standard
' deduction picked from PromptValues(1), and a federal-withholding credit prorated by this
' jurisdiction's share of earnings. Each override has a Desc twin that does the same work and also
' writes CalcDesc lines.
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2
Imports TaxObjects

Public NotInheritable Class alteviaIA2001
    Inherits alteviaTaxObject

    ''' <summary>
    ''' These Private Shared fields have the same names as base members and hide them. Inside this
    ''' class an unqualified name reads the Shared value, so the constructor has to write the
    ''' inherited copies through MyBase.
    ''' </summary>
    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions()
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions()
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    Private Shared mFedTaxAmtsNeeded As Boolean

    ''' <summary>
    ''' A Shared constructor runs once, before the first instance or Shared member is used. The
    ''' description, bracket table and prompts are therefore built once and reused by every
    ''' instance.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub

    Private Shared Sub Init()

        mTaxObjId = pbTaxObjId.IA
        mTaxObjName = "Iowa"
        mEffectiveDate = DateChange.ChangeDate("1-1-2020")
        mImplementationDate = DateChange.ChangeDate("1-1-2020")

        ' These must be set before InitWH runs, because InitWH copies mDeftSupRate into DeftRate
        ' and into the Flat % prompt default. If they were assigned afterwards, both would read
        ' 0.0.
        mDeftSupRate = 0.06
        mBonusRate = 0.06
        mBonusRateTip = ""
        ' OtherPreTaxCredit below depends on federal tax amounts read from mFedTaxObj.
        mFedTaxAmtsNeeded = True

        InitWH()
        InitOtherTaxes()
    End Sub

    Private Shared Sub InitWH()
        Dim aTD As alteviaTaxDefinition
        Dim aTB As alteviaTaxBracket
        Dim aTT As alteviaTaxTable

        aTD = New alteviaTaxDefinition()
        With aTD
            ' Brackets are listed from the highest threshold down to a 0.0 floor row.
            .TaxRateType = pbTaxRateType.Range
            .Name = "W/H"
            .ReqWholeDollarRound = False
            .DeftRate = mDeftSupRate

            .PreTaxRec = New alteviaPreTaxRecognizer(True)
            .PreTaxRec.RecognizePlan(pbPreTaxType.Section125) = True
            .PreTaxRec.RecognizePlan(pbPreTaxType.JBC127) = True ' HIPP is pre-tax 

            aTT = .TaxTables.Add("N")
            ' Each row's second value equals the row below's second value plus the gap in first
            ' values times the lower row's rate, kept to cents. For example, 1480 × 0.0033 = 4.88,
            ' then 4.88 + (2959 − 1480) × 0.0067 = 14.79, then 14.79 + (5918 − 2959) × 0.0225 =
            ' 81.37. Keep that chain intact when editing a row.
            aTB = aTT.Add(66578.0, 3904.14, 0.0853)
            aTB = aTT.Add(44385.0, 2252.98, 0.0744)
            aTB = aTT.Add(29590.0, 1328.29, 0.0625)
            aTB = aTT.Add(22193.0, 887.43, 0.0596)
            aTB = aTT.Add(13316.0, 387.65, 0.0563)
            aTB = aTT.Add(5918.0, 81.37, 0.0414)
            aTB = aTT.Add(2959.0, 14.79, 0.0225)
            aTB = aTT.Add(1480.0, 4.88, 0.0067)
            aTB = aTT.Add(0.0, 0.0, 0.0033)

        End With

        Dim aTDsc As New alteviaTaxDescription()
        With aTDsc
            .ExcludeCode = pbExclude.WH
            .ShortName = "W/H"
            ' The description is added to the employee list first and filled in afterwards. The
            ' rest of this With block keeps setting the same aTDsc.
            mEmpTaxDecs.Add(aTDsc)

            .LongName = "Withholding Tax"
            .TaxDefinitions = New alteviaTaxDefinitions()
            .TaxType = pbTaxType.WH
            .TaxDefinitions.Add(aTD)

            ' build status prompt
            Dim aPL As New alteviaPickList()
            aPL.Add("N", "Normal")
            aPL.Add("L", "L-Flat %")
            aPL.Add("X", "Exempt")

            Dim aP As New alteviaPrompt()
            aP.PickList = aPL
            aP.Desc = "Status"
            aP.Type = pbPromptType.pbMarital
            aP.ValueType = pbPromptValueType.Tax
            aP.DeftValue = "N"
            .UIPrompts.Add(aP)

            ' This reference is kept so the later prompts can name Status as the prompt they
            ' depend on.
            Dim pStatus As alteviaPrompt = aP

            aP = New alteviaPrompt()
            aP.Desc = "Exemptions"
            aP.Type = pbPromptType.OtherCredit
            aP.SubType = pbPromptSubType.IA
            aP.ValueType = pbPromptValueType.Currency
            aP.DeftValue = 0
            ' mStdAllow is a Const, so it already holds 40.0 here even though it is declared
            ' further down and this code runs from the Shared constructor.
            aP.AssocValue = mStdAllow
            aP.PromptWhen = pbPromptWhen.Basic
            ' This prompt is tied to the Status prompt's codes X and L.
            aP.DependentsOnPrompt = pStatus
            aP.DependentsOnValuesArray = New ArrayList(2)
            aP.DependentsOnValuesArray.Add("X")
            aP.DependentsOnValuesArray.Add("L")
            .UIPrompts.Add(aP)

            aP = New alteviaPrompt()
            aP.Desc = "Flat %"
            aP.Type = pbPromptType.pbSuplemental
            aP.ValueType = pbPromptValueType.Percent
            aP.DeftValue = mDeftSupRate
            aP.PromptWhen = pbPromptWhen.Advanced
            aP.DependentsOnPrompt = pStatus
            aP.DependentsOnValuesArray = New ArrayList(1)
            aP.DependentsOnValuesArray.Add("L")
            .UIPrompts.Add(aP)

            'supplemental withholding prompt
            aP = New alteviaPrompt()
            aP.Desc = "Added W/H"
            aP.Type = pbPromptType.Prepayment
            aP.ValueType = pbPromptValueType.Currency
            aP.DeftValue = 0
            .UIPrompts.Add(aP)

        End With

    End Sub

    Private Shared Sub InitOtherTaxes()

    End Sub

    Private Const mStdAllow As Double = 40.0
    ''' <summary>
    ''' These are instance fields, not Shared ones. StandardExemption and StandardExemptionDesc
    ''' choose between them.
    ''' </summary>
    Private mStdExempt1 As Double = 1880.0
    Private mStdExempt2 As Double = 4630.0

    ''' <summary>
    ''' Shared data is copied into the base fields first, and only then are InitEmpTaxes and
    ''' InitEmperTaxes run.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)
        MyBase.New()

        mIsDemo = IsDemo
        ' "N" is both the only tax table key and the Status prompt's default.
        mDemoStatus = "N"

        '' Set shared data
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

        mW4Link = "http://www.iowa.gov/tax/forms/1344019.pdf"
        mW4Name = "IA W-4"

        mTaxGuideLink = "https://tax.iowa.gov/sites/files/idr/documents/IA%20Withholding%20Formula%20and%20Instructions%20TY2019.pdf"
        mTaxGuideName = "Withholding Tax Guide"

        '' Now initialize instance data
        InitEmpTaxes()
        InitEmperTaxes()
    End Sub

    ''' <summary>
    ''' Subtracts a flat standard deduction. A PromptValues(1) above 1 takes mStdExempt2; anything
    ''' else, including 0 or 1, takes mStdExempt1. For example, 30000 with a value of 2 becomes
    ''' 25370, while 1000 with a value of 1 becomes −880 and is clamped to 0.
    ''' </summary>
    Protected Overrides Sub StandardExemption(ByVal TheTax As alteviaTax)
        Dim aExemption As Double = 0.0
        With TheTax
            If .PromptValues(1) > 1 Then
                aExemption = mStdExempt2
            Else
                aExemption = mStdExempt1
            End If

            .TaxableEarnings = .TaxableEarnings - aExemption

            If .TaxableEarnings < 0 Then .TaxableEarnings = 0
        End With
    End Sub

    ''' <summary>
    ''' Performs the same subtraction as StandardExemption and also logs two CalcDesc lines. It
    ''' replaces StandardExemption rather than following it, since running both would deduct twice.
    ''' Keep its branches and amounts in step with StandardExemption.
    ''' </summary>
    Protected Overrides Sub StandardExemptionDesc(ByVal TheTax As alteviaTax)
        Dim anExemptDesc As String = ""
        Dim aPrevSDAdjTE As Double
        Dim aStdExempt As Double


        With TheTax
            If .PromptValues(1) > 1 Then
                aStdExempt = mStdExempt2
                anExemptDesc = String.Format("Claiming 2 or more exemptions; Standard deduction is {0:C}", mStdExempt2)
            Else
                aStdExempt = mStdExempt1
                anExemptDesc = String.Format("Claiming 1 or less exemptions; Standard deduction is {0:C}", mStdExempt1)
            End If
            .CalcDesc.Add(anExemptDesc)

            aPrevSDAdjTE = .TaxableEarnings
            .TaxableEarnings = .TaxableEarnings - aStdExempt

            If .TaxableEarnings < 0 Then .TaxableEarnings = 0

            ' {1:N2} prints the deduction without a currency sign. For example: "$30,000.00
            ' reduced by Standard deduction of 4,630.00 is $25,370.00".
            anExemptDesc = String.Format("{0:C} reduced by Standard deduction of {1:N2} is {2:C}", aPrevSDAdjTE, aStdExempt, .TaxableEarnings)
            .CalcDesc.Add(anExemptDesc)
        End With
    End Sub

    ''' <summary>
    ''' Credits federal withholding against taxable earnings. Earnings for mTaxObjId divided by FED
    ''' earnings gives the proration ratio, which falls back to 1.0 when FED earnings are zero. The
    ''' federal tax is made positive, annualized, multiplied by the ratio and rounded to cents away
    ''' from zero. Example: FED 2000 and IA 1500 give a ratio of 0.75; if Annualize turns 100 into
    ''' 2600, then 1950 is subtracted. The result is clamped at 0.
    ''' </summary>
    Protected Overrides Sub OtherPreTaxCredit(ByVal TheTax As alteviaTax)

        Dim aTotalEarnings As Double = mEarningsWrapper.GetTotalEarnings(pbTaxObjId.FED)
        ' The unqualified mTaxObjId here is this class's Shared field, which holds pbTaxObjId.IA.
        Dim aTotalLocalEarnings As Double = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
        Dim aEarnRatio As Double = 1.0
        If aTotalEarnings <> 0.0 Then
            aEarnRatio = aTotalLocalEarnings / aTotalEarnings
        End If

        Dim aFedTax As Double
        ' Only the first employee tax of the federal object is read, and a negative amount is used
        ' as its absolute value.
        aFedTax = mFedTaxObj.EmployeeTaxes(0).Tax
        If aFedTax < 0 Then aFedTax = -1.0 * aFedTax

        aFedTax = Annualize(aFedTax)

        With TheTax
            .TaxableEarnings = .TaxableEarnings - Math.Round(aFedTax * aEarnRatio, 2, MidpointRounding.AwayFromZero)
            If TheTax.TaxableEarnings < 0 Then TheTax.TaxableEarnings = 0
        End With


    End Sub

    ''' <summary>
    ''' Computes the same credit as OtherPreTaxCredit and both applies and describes it, so it is an
    ''' alternative to OtherPreTaxCredit, not an addition. The prorated line is written only when
    ''' the ratio differs from 1.0.
    ''' </summary>
    Protected Overrides Sub OtherPreTaxCreditDesc(ByVal TheTax As alteviaTax)

        Dim anOtherPreTaxCreditDesc As String = ""

        With TheTax
            Dim aTotalEarnings As Double = mEarningsWrapper.GetTotalEarnings(pbTaxObjId.FED)
            Dim aTotalLocalEarnings As Double = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
            Dim aEarnRatio As Double = 1.0
            If aTotalEarnings <> 0.0 Then
                aEarnRatio = aTotalLocalEarnings / aTotalEarnings
            End If

            Dim aFedTax As Double
            aFedTax = mFedTaxObj.EmployeeTaxes(0).Tax
            If aFedTax < 0 Then aFedTax = -1.0 * aFedTax

            Dim aFedTaxCredit As Double = Math.Round(aFedTax * aEarnRatio, 2, MidpointRounding.AwayFromZero)

            If aEarnRatio <> 1.0 Then
                ' {0:F} uses the culture's default decimal count, typically two, so a ratio of
                ' 0.75 shows as 75.00%.
                anOtherPreTaxCreditDesc = String.Format("Prorated ({0:F}%) of Federal W/H of {1:C} is {2:C}", aEarnRatio * 100.0, aFedTax, aFedTaxCredit)
                .CalcDesc.Add(anOtherPreTaxCreditDesc)
            End If


            Dim aFedCredAnnualized As Double = Math.Round(Annualize(aFedTax) * aEarnRatio, 2, MidpointRounding.AwayFromZero)
            ' The first amount shown is the per-period prorated credit. The second is the
            ' annualized, prorated amount that is actually subtracted below.
            anOtherPreTaxCreditDesc = String.Format("Federal withholding of {0:C} annualized is {1:C}", aFedTaxCredit, aFedCredAnnualized)
            .CalcDesc.Add(anOtherPreTaxCreditDesc)

            Dim aPrevFedAdjustedTE As Double = .TaxableEarnings
            .TaxableEarnings = .TaxableEarnings - aFedCredAnnualized

            If TheTax.TaxableEarnings < 0 Then TheTax.TaxableEarnings = 0

            anOtherPreTaxCreditDesc = String.Format("{0:C} reduced by {1:C} is {2:C}", aPrevFedAdjustedTE, aFedCredAnnualized, .TaxableEarnings)
            .CalcDesc.Add(anOtherPreTaxCreditDesc)
        End With

    End Sub
End Class
