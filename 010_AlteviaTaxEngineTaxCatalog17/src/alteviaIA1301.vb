Option Compare Text
Option Explicit On
Option Infer Off

''' <summary>
''' Iowa withholding tax object. Rates, brackets and prompts are built once into shared fields, and
''' every instance hands the same shared values to the base class.
''' </summary>
Public NotInheritable Class alteviaIA1301
    Inherits TaxObjects.alteviaTaxObject

    Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New TaxObjects.alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New TaxObjects.alteviaTaxDescriptions

    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""

    Private Shared mFedTaxAmtsNeeded As Boolean
    ''' <summary>
    ''' This is the per-exemption amount given to the Exemptions prompt. It is not the standard
    ''' deduction, which StandardExemption hard-codes as 1650 or 4060.
    ''' </summary>
    Private Const mStdAllow As Double = 40

    Shared Sub New()
        'Prior to any instance
        Init()
    End Sub

    ''' <summary>
    ''' mDeftSupRate has to be set before InitWH runs, because InitWH copies it into DeftRate and
    ''' into the Flat % default. Calling InitWH first would leave both at zero.
    ''' </summary>
    Private Shared Sub Init()

        'Init the public shared properties

        mTaxObjId = pbInterfaces2.pbTaxObjId.W_H_IA  'Should be forced - not from DB lkup
        mTaxObjName = "Iowa"

        mEffectiveDate = ChangeDate("1-1-2013")
        mImplementationDate = ChangeDate("9-15-2013")

        mDeftSupRate = 0.06
        mBonusRate = 0.06
        mBonusRateTip = ""

        ' This is the only one of these state objects that sets the flag. OtherPreTaxCredit reads
        ' the federal tax from mFedTaxObj.
        mFedTaxAmtsNeeded = True

        InitWH()                'Objects for Employee Taxes; W/H, FICA, etc
        InitOtherTaxes()        'Objects for Employer, other types of taxes; Unemployement etc
    End Sub
    Private Shared Sub InitWH()

        'Init Employee W/H taxes----------------------------------------------------------------------------------------------

        Dim TheTaxDef As TaxObjects.alteviaTaxDefinition = New TaxObjects.alteviaTaxDefinition

        With TheTaxDef
            .TaxRateType = pbInterfaces2.pbTaxRateType.Std
            .Name = "W/H"
            .ReqWholeDollarRound = False                'Iowa DOR says do NOT round
            .DeftRate = mDeftSupRate
            .PreTaxRec = New TaxObjects.alteviaPreTaxRecognizer(True)
            .PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.Section125) = True      'Default for support
            .PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.PreTax401k) = True      'Default for support
        End With

        'Now the Bracket tables -----------------------------------------------------------

        Dim TheTable As TaxObjects.alteviaTaxTable
        Dim TheBracket As TaxObjects.alteviaTaxBracket

        ' This is the only bracket table, so every bracket-taxed employee uses it whatever the
        ' marital status. Key N matches the pick list and the status default.
        TheTable = TheTaxDef.TaxTables.Add("N")   '"U or blank" is the DB setting for NotMarried

        ' Rows are (floor, base, rate), highest floor first. Each base is the tax built up by the
        ' rows below it, e.g. 4.68 + (2600 - 1300) x 0.0072 = 14.04. Changing one floor or rate
        ' means recomputing every base above it. Earnings of 30000 give 1268.28 + 4000 x 0.068 =
        ' 1540.28.
        With TheTable
            TheBracket = .Add(58500.0, 3696.68, 0.0898)
            TheBracket = .Add(39000.0, 2152.28, 0.0792)
            TheBracket = .Add(26000.0, 1268.28, 0.068)
            TheBracket = .Add(19500.0, 847.08, 0.0648)
            TheBracket = .Add(11700.0, 369.72, 0.0612)
            TheBracket = .Add(5200.0, 77.22, 0.045)
            TheBracket = .Add(2600.0, 14.04, 0.0243)
            TheBracket = .Add(1300.0, 4.68, 0.0072)
            TheBracket = .Add(0.0, 0.0, 0.0036)
        End With


        'EmpTaxDescription -----------------------------------------------------------------------------------------

        Dim TheTaxDesc As TaxObjects.alteviaTaxDescription = New TaxObjects.alteviaTaxDescription
        With TheTaxDesc
            .ExcludeCode = pbInterfaces2.pbExclude.Withholding
            .ShortName = "W/H"
            mEmpTaxDecs.Add(TheTaxDesc)

            .LongName = "Withholding Tax"
            .TaxDefinitions = New TaxObjects.alteviaTaxDefinitions
            .TaxType = pbInterfaces2.pbTaxType.WH       'Most common type
            .TaxDefinitions.Add(TheTaxDef)

            'Now add the Prompts -----------------------------------------------------------------------------------------

            Dim TheP As TaxObjects.alteviaPrompt
            Dim MPrompt As TaxObjects.alteviaPrompt
            Dim ThePL As TaxObjects.alteviaPickList

            'Now the Std Prompts for W/H type:  1st the MStatus .
            ThePL = New TaxObjects.alteviaPickList
            ThePL.Add("N", "Normal")   '"" or "U" is the "DB" for NotMarried
            ThePL.Add("L", "L-Flat %")
            ThePL.Add("X", "Exempt")

            MPrompt = New TaxObjects.alteviaPrompt
            MPrompt.PickList = ThePL
            MPrompt.Desc = "Status"
            MPrompt.Type = pbInterfaces2.pbPromptType.MStatus
            MPrompt.ValueType = pbInterfaces2.pbPromptValueType.StrObj
            MPrompt.DeftValue = "N"

            .UIPrompts.Add(MPrompt)


            'Now Exemptions
            TheP = New TaxObjects.alteviaPrompt
            TheP.Desc = "Exemptions"
            TheP.Type = pbInterfaces2.pbPromptType.Exemption
            TheP.SubType = pbInterfaces2.pbPromptSubType.pbPostTaxQuantity
            TheP.ValueType = pbInterfaces2.pbPromptValueType.Whole
            TheP.DeftValue = 0
            ' Each exemption claimed is paired with mStdAllow (40) through AssocValue.
            TheP.AssocValue = mStdAllow
            TheP.PromptWhen = pbInterfaces2.pbPromptWhen.BeforeNTimesPerPay
            ' This prompt is tied to the status prompt by the values X and L, so MPrompt must be
            ' built before it.
            TheP.DependentsOnPrompt = MPrompt
            TheP.DependentsOnValuesArray = New ArrayList(2)
            TheP.DependentsOnValuesArray.Add("X")
            TheP.DependentsOnValuesArray.Add("L")
            .UIPrompts.Add(TheP)

            'Now the L-flat % prompt, dependent on MStatus = L (for prompt objects that HAVE PickLists)
            TheP = New TaxObjects.alteviaPrompt
            TheP.Desc = "Flat %"
            TheP.Type = pbInterfaces2.pbPromptType.FlatPct
            TheP.ValueType = pbInterfaces2.pbPromptValueType.Pct      'Actual integer value specified by user
            ' The default follows mDeftSupRate, so changing that rate moves this default and
            ' DeftRate together.
            TheP.DeftValue = mDeftSupRate
            TheP.PromptWhen = pbInterfaces2.pbPromptWhen.AfterOncePerPay
            TheP.DependentsOnPrompt = MPrompt
            TheP.DependentsOnValuesArray = New ArrayList(1)
            TheP.DependentsOnValuesArray.Add("L")               'Only one value, but still make it an array
            .UIPrompts.Add(TheP)

            'Add Prompt for added Withholding
            TheP = New TaxObjects.alteviaPrompt
            TheP.Desc = "Added W/H"
            TheP.Type = pbInterfaces2.pbPromptType.FlatDollar
            TheP.ValueType = pbInterfaces2.pbPromptValueType.Dollar      'Actual integer value specified by user
            TheP.DeftValue = 0
            ' Not tied to any status value.
            TheP.DependentsOnValuesArray = Nothing
            .UIPrompts.Add(TheP)
        End With
    End Sub
    Private Shared Sub InitOtherTaxes()

    End Sub
    Friend Sub New(ByVal IsDemo As Boolean)

        mIsDemo = IsDemo
        ' N matches the status default and the only bracket table key.
        mDemoStatus = "N"

        'In other objects, these values come from the DB, for this special implementation, from shared vals
        MyBase.mImplementationDate = mImplementationDate
        ' All MyBase fields are filled before InitEmpTaxes and InitEmperTaxes at the end, which
        ' look up by these keys.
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
        mTaxGuideLink = "http://www.iowa.gov/tax/forms/44001.pdf"
        mTaxGuideName = "Withholding Tax Guide"

        'These are the keys (TaxObjs) the parent class will use to look up the tables and regs
        InitEmpTaxes()                  'Objects for Employee Taxes; W/H, FICA, etc
        InitEmperTaxes()                'Objects for Employer, other types of taxes; Unemployement etc
    End Sub
    ''' <summary>
    ''' The standard deduction depends on the exemption count: more than 1 gets 4060, and 1 or fewer
    ''' gets 1650. The result floors at zero. For example, 1000 with 1 exemption ends at 0, and
    ''' 30000 with 2 ends at 25940. StandardExemptionDesc repeats this logic and must change with
    ''' it.
    ''' </summary>
    Protected Overrides Sub StandardExemption(ByVal TheTax As TaxObjects.alteviaTax)
        Dim StdExemAmt As Double = 0

        'std allow dependts on MS
        With TheTax
            If CType(.PromptValues(1), Double) > 1 Then
                StdExemAmt = 4060
            Else
                StdExemAmt = 1650
            End If
            .TaxableEarnings -= StdExemAmt
            If .TaxableEarnings < 0 Then .TaxableEarnings = 0
        End With
    End Sub
    ''' <summary>
    ''' Mirrors StandardExemption while logging each step to CalcDesc. Its threshold and amounts
    ''' must match that method.
    ''' </summary>
    Protected Overrides Sub StandardExemptionDesc(ByVal TheTax As TaxObjects.alteviaTax)

        Dim HoldDesc As String = ""
        Dim NetEarn As Double
        Dim TmpAmt As Double
        Dim StdExemAmt As Double

        With TheTax
            If CType(.PromptValues(1), Double) > 1 Then
                StdExemAmt = 4060
                HoldDesc = "Claiming 2 or more exemptions; Standard deduction is $4,060"
            Else
                StdExemAmt = 1650
                HoldDesc = "Claiming 1 or less exemptions; Standard deduction is $1,650"
            End If

            .CalcDesc.Add(HoldDesc)

            NetEarn = .TaxableEarnings
            .TaxableEarnings -= StdExemAmt
            If .TaxableEarnings < 0 Then .TaxableEarnings = 0
            HoldDesc = String.Format("{0:C} reduced by Standard deduction of {1:N2} is {2:C}", NetEarn, StdExemAmt, .TaxableEarnings)

            .CalcDesc.Add(HoldDesc)
        End With
    End Sub
    ''' <summary>
    ''' Subtracts federal tax from taxable earnings, annualized and scaled by this state's share of
    ''' total earnings. A zero total keeps the share at 1 rather than dividing by zero. Example:
    ''' state earnings of 750 out of 1000 give 0.75, so if Annualize returns 2600, 1950.00 is
    ''' subtracted.
    ''' </summary>
    Protected Overrides Sub OtherPreTaxCredit(ByVal TheTax As TaxObjects.alteviaTax)
        'Deduct fed withholding from Earns
        Dim TotalEarnings As Double
        Dim StateEarnings As Double
        Dim FedWH As Double
        Dim StateWH As Double
        Dim StateEarningsPercOfTotal As Double


        'prorat the Fed tax based on State earns/t otal earns
        TotalEarnings = mEarningsWrapper.GetTotalEarnings(pbInterfaces2.pbTaxObjId.None)
        StateEarnings = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
        StateEarningsPercOfTotal = 1
        If TotalEarnings <> 0 Then StateEarningsPercOfTotal = StateEarnings / TotalEarnings

        ' A negative federal amount is flipped so the deduction can only lower taxable earnings.
        FedWH = mFedTaxObj.EmployeeTaxes(0).Tax     'Need fed regardless of if they are montiaot caluated
        'Make the prorated Withheld a POSE
        If FedWH < 0 Then FedWH = -1 * FedWH

        StateWH = Annualize(FedWH)


        With TheTax
            ' Rounded to cents away from zero, and the result floors at zero.
            .TaxableEarnings -= Math.Round(StateWH * StateEarningsPercOfTotal, 2, MidpointRounding.AwayFromZero)
            If TheTax.TaxableEarnings < 0 Then TheTax.TaxableEarnings = 0
        End With

    End Sub
    ''' <summary>
    ''' Builds the CalcDesc lines for the federal deduction. Keep its share, sign flip and zero
    ''' floor in step with OtherPreTaxCredit.
    ''' </summary>
    Protected Overrides Sub OtherPreTaxCreditDesc(ByVal TheTax As TaxObjects.alteviaTax)

        'Deduct fed withholding from Earns
        Dim HoldDesc As String = ""
        Dim TotalEarnings As Double
        Dim StateEarnings As Double
        Dim FedWH As Double
        Dim StateWH As Double
        Dim PriorNetEarnings As Double
        Dim StateEarningsPercOfTotal As Double


        'prorat the Fed tax based on State earns/t otal earns
        With TheTax
            TotalEarnings = mEarningsWrapper.GetTotalEarnings(pbInterfaces2.pbTaxObjId.None)
            StateEarnings = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
            StateEarningsPercOfTotal = 1
            If TotalEarnings <> 0 Then StateEarningsPercOfTotal = StateEarnings / TotalEarnings

            FedWH = mFedTaxObj.EmployeeTaxes(0).Tax     'Need fed regardless of if they are montiaot caluated
            'Make the prorated Withheld a POSE
            If FedWH < 0 Then FedWH = -1 * FedWH
            StateWH = Math.Round(FedWH * StateEarningsPercOfTotal, 2, MidpointRounding.AwayFromZero)

            ' A share of exactly 1 covers both all earnings being this state's and a zero total.
            If StateEarningsPercOfTotal <> 1 Then   'Do not show msgs if they are equal
                HoldDesc = String.Format("Prorated ({0:F}%) of Federal W/H of {1:C} is {2:C}", _
                            StateEarningsPercOfTotal * 100, FedWH, StateWH)
                .CalcDesc.Add(HoldDesc)
            End If

            ''These TGs determined that bc Fed W/H is calc'd on Annual earnings, so should state's, then do so
            ''regradless of how FED is calc'd.
            Dim StddWH As Double = Math.Round(Annualize(FedWH) * StateEarningsPercOfTotal, 2, MidpointRounding.AwayFromZero)

            HoldDesc = String.Format("Federal witholding of {0:C} annualized is {1:C}", StateWH, StddWH)
            .CalcDesc.Add(HoldDesc)

            ' StateWH is reused here to hold taxable earnings before the deduction, for the
            ' message below.
            StateWH = .TaxableEarnings
            .TaxableEarnings -= StddWH
            If .TaxableEarnings < 0 Then .TaxableEarnings = 0
            HoldDesc = String.Format("{0:C} reduced by {1:C} is {2:C}", StateWH, StddWH, .TaxableEarnings)

            .CalcDesc.Add(HoldDesc)
        End With

    End Sub
End Class
