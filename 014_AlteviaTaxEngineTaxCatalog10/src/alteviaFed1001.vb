' Builds the federal tax object: withholding, advance earned income credit, social security and
' medicare descriptions are built once by a shared constructor and handed to the base class by the
' instance constructor. It also overrides the base credit and adjustment hooks. Descriptions enter
' mEmpTaxDecs in the order W/H, AEIC, SS, MC, and several members read descriptions and taxes by
' index. Each hook has a Desc twin that repeats the arithmetic while writing readable steps to the
' tax's CalcDesc list. The NR-Alien code N drives both a pre-tax earnings addition and a post-tax
' adjustment. Option Compare Text makes every string code comparison here case-insensitive.
Option Compare Text

Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2

Public NotInheritable Class alteviaFed1001
Inherits alteviaTaxObject
Implements IFedTaxObj

'IMPORTANT - do not reference this class outside of this assembly

    Shared mTaxObjId As Altevia.TaxEngine.pbInterfaces2.pbTaxObjId
    Shared mTaxObjName As String
    Shared mEffectiveDate As Date
    Shared mImplementationDate As Date
    Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Shared mDeftSupRate As Double
    Shared mBonusRate As Double
    Shared mBonusRateTip As String = ""
    ''' <summary>
    ''' Passed to the Allowances prompt as its AssocValue.
    ''' </summary>
    Const mStdAllow As Double = 3650

    'Maximum $ Amount for Determining the Social Security (OASDI)
    Const mMaxSSWages As Double = 106800
    Const mFedStdDeductionM As Double = 11400
    Const mFedStdDeductionS As Double = 5700
    Const mMaxFedEmp401Amt As Double = 16500
    Const mFedSSRate As Double = 0.062
    ''' <summary>
    ''' Equals mMaxSSWages times mFedSSRate (106800 × 0.062 = 6621.60); both sit in the SS table, so
    ''' changing the wage base or rate means changing this too.
    ''' </summary>
    Const mMaxSSTax As Double = 6621.6
    Const mFedMCRate As Double = 0.0145

    ''' <summary>
    ''' AEIC wage ceilings; the married one is chosen only when the first employee tax's status code
    ''' is M.
    ''' </summary>
    Const mAEICMaxWageS As Double = 35463
    Const mAEICMaxWageM As Double = 38583

    Const mPlan401kCatchUpContributionLimit As Double = 5500
    ''' <summary>
    ''' Added to taxable earnings for status N in OtherPreTaxCredit, and used again as the lower
    ''' bound of the first band in OtherPostTaxAdjustment.
    ''' </summary>
    Private Const NRAWageAdjustment As Double = 2050



    ''' <summary>
    ''' Runs Init once, before the class is first used, so all instances work from tables built a
    ''' single time.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub

    Private Shared Sub Init()
        'Shared values
        mTaxObjId = 0 'pbTaxObjId.Fed
        mTaxObjName = "Federal"
        mEffectiveDate = ChangeDate("1-1-2010")
        mImplementationDate = ChangeDate("1-1-2010")
        ' mDeftSupRate is reused as the W/H DeftRate and as the Flat % prompt default, so one
        ' change moves both.
        mDeftSupRate = 0.25
        mBonusRate = 0.35
        mBonusRateTip = "Use 35% if employees total annual compensation will exceed 1,000,000."
        ' The call order fixes description positions in mEmpTaxDecs: W/H 0, AEIC 1, SS 2, MC 3.
        ' The AEIC code reads index 0, and FedSSTax and FedMCTax read mEmpTaxes(2) and (3), so
        ' reordering these calls changes what those members see.
        InitWH()
        InitAeic()
        InitOtherTaxes()
    End Sub

#Region " Taxes Initialization "

    Private Shared Sub InitWH()
        'Federal Withholding 
        Dim TheTax As New alteviaTaxDefinition
        Dim TheTable As alteviaTaxTable
        With TheTax
            .TaxRateType = pbTaxRateType.pbStepRateTax
            .Name = "W/H"
            .ReqWholeDollarRound = False
            .DeftRate = mDeftSupRate
            'pre-tax recognition
            .PreTaxRec = New alteviaPreTaxRecognizer(True)
            'tables
            .TaxTables = New alteviaTaxTables

            'Single
            TheTable = .TaxTables.Add("S")
            ' Rows run from the highest starting amount down as (starting amount, base tax, rate).
            ' In both W/H tables every base equals the row below's base plus its rate over the
            ' gap, e.g. (10425 − 6050) × 0.10 = 437.50 and (36050 − 10425) × 0.15 + 437.50 =
            ' 4281.25.
            TheTable.Add(375700, 108421.25, 0.35)
            TheTable.Add(173900, 41827.25, 0.33)
            TheTable.Add(87700, 17691.25, 0.28)
            TheTable.Add(84450, 16716.25, 0.3)
            TheTable.Add(67700, 12193.75, 0.27)
            TheTable.Add(36050, 4281.25, 0.25)
            TheTable.Add(10425, 437.5, 0.15)
            TheTable.Add(6050, 0, 0.1)
            TheTable.Add(0, 0, 0)
            'Married
            TheTable = .TaxTables.Add("M")
            TheTable.Add(381400, 101085.5, 0.35)
            TheTable.Add(217000, 46833.5, 0.33)
            TheTable.Add(145050, 26687.5, 0.28)
            TheTable.Add(124050, 21437.5, 0.25)
            TheTable.Add(94050, 13337.5, 0.27)
            TheTable.Add(75750, 8762.5, 0.25)
            TheTable.Add(24500, 1075, 0.15)
            TheTable.Add(13750, 0, 0.1)
            TheTable.Add(0, 0, 0)
        End With

        Dim TaxDesc As New alteviaTaxDescription
        With TaxDesc
            .ExcludeCode = pbExclude.Fed
            .ShortName = "Fed W/H"
            ' Becomes entry 0 of mEmpTaxDecs; the AEIC calculation reuses the PreTaxRec of this
            ' description's first definition.
            mEmpTaxDecs.Add(TaxDesc)
            .LongName = "Withholding Tax"
            .TaxDefinitions = New alteviaTaxDefinitions
            .TaxType = pbTaxType.Withholding
            .TaxDefinitions.Add(TheTax)

            Dim MaritalList As New alteviaPickList
            ' Code N (NR-Alien) is given the same last argument, S, as Single while keeping its
            ' own code, which the NR-Alien overrides test.
            MaritalList.Add("S", "Single", 0, "S")
            MaritalList.Add("M", "Married", 0, "M")
            MaritalList.Add("N", "NR-Alien", 0, "S")
            MaritalList.Add("L", "L-Flat %", 0, "L")
            MaritalList.Add("X", "Exempt", 0, "X")

            Dim MaritalPrompt As alteviaPrompt

            'marital status
            MaritalPrompt = New alteviaPrompt
            With MaritalPrompt
                .PickList = MaritalList
                .Desc = "Status"
                .Type = pbPromptType.Normal
                .ValueType = pbPromptValueType.String
                .DeftValue = "M"
            End With
            .UIPrompts.Add(MaritalPrompt)

            'allowances
            Dim TmpPrompt As New alteviaPrompt
            With TmpPrompt
                .Desc = "Allowances"
                .Type = pbPromptType.Detail
                .SubType = pbPromptSubType.Percent
                .ValueType = pbPromptValueType.Number
                .DeftValue = 0
                .AssocValue = mStdAllow
                .PromptWhen = pbPromptWhen.NotDependentOnPrompt
                ' Allowances is linked to the Status prompt with values X and L and marked
                ' NotDependentOnPrompt. Flat % below is linked to L alone and marked
                ' DependentOnPrompt. Both hang off the same MaritalPrompt object.
                .DependentsOnPrompt = MaritalPrompt
                .DependentsOnValuesArray = New ArrayList(2)
                .DependentsOnValuesArray.Add("X")
                .DependentsOnValuesArray.Add("L")
            End With
            .UIPrompts.Add(TmpPrompt)

            'rate
            TmpPrompt = New alteviaPrompt
            With TmpPrompt
                .Desc = "Flat %"
                .Type = pbPromptType.DetailRate
                .ValueType = pbPromptValueType.Rate
                .DeftValue = mDeftSupRate
                .PromptWhen = pbPromptWhen.DependentOnPrompt
                .DependentsOnPrompt = MaritalPrompt
                .DependentsOnValuesArray = New ArrayList(1)
                .DependentsOnValuesArray.Add("L")
            End With
            .UIPrompts.Add(TmpPrompt)

            'added
            TmpPrompt = New alteviaPrompt
            With TmpPrompt
                .Desc = "Added W/H"
                .Type = pbPromptType.Added
                .ValueType = pbPromptValueType.Currency
                .DeftValue = 0
            End With
            .UIPrompts.Add(TmpPrompt)

        End With
    End Sub

    Private Shared Sub InitAeic()
        Dim TheTax As New alteviaTaxDefinition
        Dim TheTable As alteviaTaxTable
        Dim ThePrompt As alteviaPrompt
        With TheTax
            .TaxRateType = pbTaxRateType.pbStepRateTax
            .Name = "AEIC"
            .ReqWholeDollarRound = False
            .DeftRate = 0
            'pre-tax recognition add back all if contributed
            .PreTaxRec = New alteviaPreTaxRecognizer(False)
            .TaxTables = New alteviaTaxTables
            'table single
            TheTable = .TaxTables.Add("S")
            ' Traced through the formula in CalcEmployeeAeicCredit: on the single row starting at
            ' 16450, an amount of 20000 gives 1830 + 3550 × −0.09588 = 1489.63 after rounding. On
            ' the row starting at 8970 the rate is 0, so the result stays 1830.
            TheTable.Add(16450, 1830, -0.09588)
            TheTable.Add(8970, 1830, 0)
            TheTable.Add(0, 0, 0.204)
            TheTable.Add(0, 0, 0)
            'table married
            TheTable = .TaxTables.Add("M")
            TheTable.Add(21460, 1830, -0.09588)
            TheTable.Add(8970, 1830, 0)
            TheTable.Add(0, 0, 0.204)
            TheTable.Add(0, 0, 0)
            'Married both
            TheTable = .TaxTables.Add("B")
            ' The B table's amounts are half of the M table's (10730, 4485 and 915 against 21460,
            ' 8970 and 1830).
            TheTable.Add(10730, 915, -0.09588)
            TheTable.Add(4485, 915, 0)
            TheTable.Add(0, 0, 0.204)
            TheTable.Add(0, 0, 0)
        End With

        Dim TaxDesc As New alteviaTaxDescription
        With TaxDesc
            .ExcludeCode = pbExclude.AEIC
            .ShortName = "Fed AEIC"
            mEmpTaxDecs.Add(TaxDesc)
            .LongName = "Advanced Earned Income Credit"
            .TaxDefinitions = New alteviaTaxDefinitions
            .TaxType = pbTaxType.Credit
            .TaxDefinitions.Add(TheTax)
            ' This is the only prompt on the AEIC description, so PromptValues(0) in the
            ' calculation reads it.
            ThePrompt = .UIPrompts.Add("Federal AEIC")
            'the marital prompt
            ThePrompt.Type = 5
            ThePrompt.PickList = New alteviaPickList
            ' The last argument picks the table in the AEIC calculation; N's is empty, and N
            ' always leaves before any table lookup.
            ThePrompt.PickList.Add("N", "None", 0, "")
            ThePrompt.PickList.Add("S", "Single", 0, "S")
            ThePrompt.PickList.Add("M", "Married; 1 spouse", 0, "M")
            ThePrompt.PickList.Add("B", "Married; both spouses", 0, "B")
            ThePrompt.ValueType = pbPromptValueType.String
            ThePrompt.DeftValue = "N"
        End With
    End Sub

    ''' <summary>
    ''' Initialize taxes social security, medicare
    ''' </summary>
    Private Shared Sub InitOtherTaxes()
        'social security
        Dim SocSecDef As New alteviaTaxDefinition
        Dim TheTable As alteviaTaxTable
        With SocSecDef
            .TaxTables = New alteviaTaxTables
            .Name = "SS"
            .PreTaxRec = New alteviaPreTaxRecognizer(True)
            ' Each recognizer here starts from True and then switches off four retirement plan
            ' types one by one, unlike the W/H recognizer, which keeps the constructor setting
            ' alone.
            .PreTaxRec.RecognizePlan(pbPreTaxType.Retirement401A) = False
            .PreTaxRec.RecognizePlan(pbPreTaxType.Retire401K) = False
            .PreTaxRec.RecognizePlan(pbPreTaxType.Retirement501C) = False
            .PreTaxRec.RecognizePlan(pbPreTaxType.Retirement125) = False
            .TaxRateType = pbTaxRateType.pbTaxWithMax
            'table
            TheTable = .TaxTables.Add("SS")
            ' With pbTaxWithMax, the first row pairs the wage base with its capped tax and the
            ' second applies the 6.2% rate from zero.
            TheTable.Add(mMaxSSWages, mMaxSSTax, 0.0)
            TheTable.Add(0, 0, mFedSSRate)
        End With

        Dim TaxDesc As New alteviaTaxDescription
        With TaxDesc
            .ExcludeCode = pbExclude.SS
            .ShortName = "SS"
            .LongName = "Social Security"
            .TaxDefinitions = New alteviaTaxDefinitions
            .TaxDefinitions.Add(SocSecDef)
            .TaxType = pbTaxType.Assessment
            mEmpTaxDecs.Add(TaxDesc)
            ' The same description object goes into both the employee and employer lists; MC below
            ' does likewise.
            mEmperTaxDecs.Add(TaxDesc)
        End With


        'medicare
        Dim MedCareDef As New alteviaTaxDefinition
        With MedCareDef
            .TaxTables = New alteviaTaxTables
            .Name = "MC"
            .PreTaxRec = New alteviaPreTaxRecognizer(True)
            .PreTaxRec.RecognizePlan(pbPreTaxType.Retirement401A) = False
            .PreTaxRec.RecognizePlan(pbPreTaxType.Retire401K) = False
            .PreTaxRec.RecognizePlan(pbPreTaxType.Retirement501C) = False
            .PreTaxRec.RecognizePlan(pbPreTaxType.Retirement125) = False
            .TaxRateType = pbTaxRateType.Liner
            'table
            TheTable = .TaxTables.Add("MC")
            ' A single row starting at zero: the Liner type applies 1.45% to every dollar with no
            ' cap.
            TheTable.Add(0, 0, mFedMCRate)
        End With
        TaxDesc = New alteviaTaxDescription
        With TaxDesc
            .ExcludeCode = pbExclude.MC
            .ShortName = "MC"
            .LongName = "MediCare"
            .TaxDefinitions = New alteviaTaxDefinitions
            .TaxDefinitions.Add(MedCareDef)
            .TaxType = pbTaxType.Assessment
            mEmpTaxDecs.Add(TaxDesc)
            mEmperTaxDecs.Add(TaxDesc)
        End With
    End Sub

#End Region

    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo
        'set the instance values
        MyBase.mImplementationDate = mImplementationDate
        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate
        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs
        ' Unlike the Florida object, this one also hands over the supplemental rate and bonus
        ' settings, before InitEmpTaxes and InitEmperTaxes run.
        MyBase.mDeftSupRate = mDeftSupRate
        MyBase.mBonusRate = mBonusRate
        MyBase.mBonusRateTip = mBonusRateTip

        'set taxes for later bias encase status is sys security
        InitEmpTaxes()
        InitEmperTaxes()
    End Sub

#Region " Federal Advanced Earned Income Credit "
    ''' <summary>
    ''' Calculates AEIC - federal
    ''' </summary>
    ''' <param name="TheTax">The computational tax-line for AEIC</param>
    ''' <remarks>This function tests for recalculation approach
    ''' </remarks>
    Protected Overrides Sub CalcEmployeeAeicCredit(ByVal TheTax As alteviaTax)
        ' When mDescCalc is set, the Desc twin does the whole job, including the lock and N
        ' checks, so nothing below runs.
        If mDescCalc Then CalcEmployeeAeicCreditDesc(TheTax) : Exit Sub
        'normal calculations
        Dim Reverse As Boolean = False 'reverse the sign for negative qtd
        Dim Amt As Double
        Dim MaxWage As Double
        With TheTax
            ' A locked credit keeps whatever Tax it already holds.
            If .Locked Then Exit Sub

            'marital status?
            If CStr(.PromptValues(0)) = "N" Then .Tax = 0 : Exit Sub

            'which max wage
            Dim TheCodeDesc As alteviaCodeDescPair = mEmpTaxes(0).TaxDescription.UIPrompts.Item(mEmpTaxes(0).TaxDescription.MaritalIndex).PickList.Item(mEmpTaxes(0).SelectedStatus)
            If TheCodeDesc.Code = "M" Then
                MaxWage = mAEICMaxWageM
            Else
                MaxWage = mAEICMaxWageS
            End If

            'if the ytd earnings >= MaxWage then reduce to zero it out
            If .YearToDateEarnings >= MaxWage Then
                .Tax = 0
                Exit Sub
            End If

            'taxable earnings
            Amt = mEarningsWrapper.TaxableEarnings(pbTaxObjId.Fed, pbExclude.AEIC, mEmpTaxDecs(0).TaxDefinitions(0).PreTaxRec)
            'if negative than reverse sign
            If Amt < 0 Then
                Amt = -1 * Amt
                Reverse = True
            End If
            'annualize
            Amt = Annualize(Amt)

            'if annualized earnings >= max wage then amt is zero
            If Amt >= MaxWage OrElse .YearToDateEarnings >= MaxWage Then
                .Tax = 0
                Exit Sub
            End If
            'set amt to difference between annualized earnings and ytd or maxwage
            Amt = Math.Min(Amt, MaxWage - .YearToDateEarnings)

            'bracket
            'the credit bracket
            TheCodeDesc = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            Dim TheTable As alteviaTaxTable = .SelectedDefinition.TaxTables(TheCodeDesc.Tag)
            Dim TheBracket As alteviaTaxBracket
            TheBracket = TheTable.TaxBracket(Amt)
            'complete tax calculations
            .Tax = Math.Round(TheBracket.BaseTax + ((Amt - TheBracket.StartingAmt) * TheBracket.TaxRate), 2, MidpointRounding.AwayFromZero)
            'de-annualize   
            .Tax = DeAnnualize(.Tax)
            If Reverse Then .Tax = -1 * .Tax
        End With
    End Sub

    Private Sub CalcEmployeeAeicCreditDesc(ByVal TheTax As alteviaTax)
        Dim Desc As String = String.Empty
        Dim CalcDesc As String
        Dim Reverse As Boolean = False 'reverse the sign for negative qtd
        Dim Earnings As Double = 0
        Dim Amt As Double
        Dim MaxWage As Double

        With TheTax
            ' Cleared first so the list holds only this run's steps, even on the early exits.
            .CalcDesc.Clear() 'clear the array list
            'marital status?
            If CStr(.PromptValues(0)) = "N" AndAlso Not .Locked Then .Tax = 0 : Exit Sub
            Desc = String.Format("{0}: {1}", mTaxObjName, .TaxDescription.LongName)
            .CalcDesc.Add(Desc)
            If .Locked Then
                Desc = String.Format("Credit is locked at {0:C}", .Tax)
                .CalcDesc.Add(Desc)
                Exit Sub
            End If
            'which max wage
            Dim CodeDescPair As alteviaCodeDescPair = mEmpTaxes(0).TaxDescription.UIPrompts.Item(mEmpTaxes(0).TaxDescription.MaritalIndex).PickList.Item(mEmpTaxes(0).SelectedStatus)
            If CodeDescPair.Code = "M" Then
                MaxWage = mAEICMaxWageM
            Else
                MaxWage = mAEICMaxWageS
            End If
            Desc = String.Format("AEIC Maximum wage base is {0:C}", MaxWage)
            .CalcDesc.Add(Desc)

            'if the ytd earnings >= MaxWage then reduce to zero it out
            If .YearToDateEarnings >= MaxWage Then
                Desc = String.Format("YTD earnings of {0:C} exceed max wage base, Credit is $0.00", .YearToDateEarnings)
                .CalcDesc.Add(Desc)
                .Tax = 0
                Exit Sub
            End If
            'taxable earnings
            Amt = mEarningsWrapper.TaxableEarnings(pbTaxObjId.Fed, pbExclude.AEIC, mEmpTaxDecs(0).TaxDefinitions(0).PreTaxRec)

            'if negative than reverse sign
            If Amt < 0 Then
                Reverse = True
                Amt = -1 * Amt
                Desc = String.Format("Taxable earnings is negative, reversing sign")
                .CalcDesc.Add(Desc)
            End If
            Earnings = Amt
            'annualize
            Amt = Annualize(Amt)
            ' Annualize and de-annualize messages appear only when the pay period factor is not 1,
            ' since otherwise the amount is unchanged.
            If mPayPeriodMgr.AnnualizationFactor <> 1 Then
                Desc = String.Format("{0:C} annualized is {1:C}", Earnings, Amt)
                .CalcDesc.Add(Desc)
            End If
            Earnings = Amt
            'if annualized earnings >= max wage then amt is zero
            If Amt >= MaxWage Then
                Desc = String.Format("Earnings of {0:C} exceed max wage base, Credit is $0.00", Amt)
                .CalcDesc.Add(Desc)
                .Tax = 0
                Exit Sub
            End If
            'set amt to difference between annualized earnings and ytd or maxwage
            Amt = Math.Min(Earnings, MaxWage - .YearToDateEarnings)
            ' Logged only when the remaining room under the ceiling is smaller than the annualized
            ' earnings.
            If Amt < Earnings Then
                Desc = String.Format("Credit earnings reduced to difference between YTD and maximum; {0:C}", Amt)
                .CalcDesc.Add(Desc)
            End If
            Earnings = Amt
            'bracket
            'the credit bracket
            CodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            ' With the S, M and B tables defined in InitAeic, this line is always logged.
            If .SelectedDefinition.TaxTables.Count > 1 Then
                Desc = CodeDescPair.Desc & " Credit table selected"
                .CalcDesc.Add(Desc)
            End If
            Dim TheTable As alteviaTaxTable = .SelectedDefinition.TaxTables(CodeDescPair.Tag)
            Dim TheBracket As alteviaTaxBracket
            TheBracket = TheTable.TaxBracket(Amt)
            'complete tax calculations
            .Tax = Math.Round(TheBracket.BaseTax + ((Amt - TheBracket.StartingAmt) * TheBracket.TaxRate), 2, MidpointRounding.AwayFromZero)

            'calc desc
            CalcDesc = String.Format("Credit: {0:C} plus {1:F}% of amount over {2:C} is {3:C}", _
                                          TheBracket.BaseTax, _
                                          TheBracket.TaxRate * 100, _
          TheBracket.StartingAmt, _
          .Tax)
            .CalcDesc.Add(CalcDesc)

            ' Earnings is reused to hold the annual credit for the de-annualize message.
            Earnings = .Tax
            'de-annualize   
            .Tax = DeAnnualize(.Tax)
            If mPayPeriodMgr.AnnualizationFactor <> 1 Then
                CalcDesc = String.Format("{0:C} de-annualized is {1:C}", Earnings, .Tax)
                .CalcDesc.Add(CalcDesc)
            End If
            If Reverse Then
                .Tax = -1 * .Tax
                Desc = String.Format("Reversing sign back; Credit is {0:C}", .Tax)
                .CalcDesc.Add(Desc)
            End If
        End With
    End Sub

#End Region

    ''' <summary>
    ''' Uses this tax's own status list, unlike the AEIC code. Code N raises taxable earnings by
    ''' 2050, e.g. 3000 becomes 5050; every other code leaves earnings alone.
    ''' </summary>
    Protected Overrides Sub OtherPreTaxCredit(ByVal TheTax As alteviaTax)
        With TheTax
            Dim TheCodeDesc As alteviaCodeDescPair = _
                .TaxDescription.UIPrompts.Item( _
                    .TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            If TheCodeDesc.Code = "N" Then
                .TaxableEarnings += NRAWageAdjustment
            End If
        End With
    End Sub

    Protected Overrides Sub OtherPreTaxCreditDesc(ByVal TheTax As alteviaTax)
        With TheTax
            Dim Desc As String
            Dim TmpEarnings As Double
            Dim TheCodeDesc As alteviaCodeDescPair = _
                .TaxDescription.UIPrompts.Item( _
                    .TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)

            If TheCodeDesc.Code = "N" Then
                Desc = String.Empty
                TmpEarnings = .TaxableEarnings
                .TaxableEarnings += NRAWageAdjustment
                Desc = String.Format _
                    ("For NR-Alien: adding {0:C} to adjusted earnings of {1:C} to get total taxable earnings of {2:C}.", _
                     NRAWageAdjustment, TmpEarnings, .TaxableEarnings)
                .CalcDesc.Add(Desc)

            End If
        End With
    End Sub

    Protected Overrides Sub OtherPostTaxAdjustment(ByVal TheTax As alteviaTax)
        With TheTax
            Dim TheCodeDesc As alteviaCodeDescPair = _
               .TaxDescription.UIPrompts.Item( _
                   .TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)

            ' Only code N gets an adjustment; the bands below compare the earnings already raised
            ' by OtherPreTaxCredit.
            If TheCodeDesc.Code <> "N" Then Exit Sub

            Dim Earnings As Double = .TaxableEarnings

            ' earnings and Earnings are the same variable, since Visual Basic names ignore case.
            ' Below 2050 nothing is added.
            If earnings < NRAWageAdjustment Then
                Return
            End If

            ' Example: 5050 gives Math.Round(0.1 × 3000) = 300. Math.Round without a mode rounds
            ' halves to even, unlike the AEIC path.
            If Earnings < 6050 Then
                .Tax += Math.Round((0.1 * (.TaxableEarnings - NRAWageAdjustment)))
                Return
            End If

            ' At 6050 the first band would give 0.1 × 4000 = 400, so this flat 400 continues it
            ' without a jump.
            If Earnings < 67700 Then
                .Tax += 400
                Return
            End If

            ' Example: 77700 gives 400 − Math.Round(0.02 × 10000) = 200. At 87700 the amount
            ' reaches 0, and from there on no band adds anything.
            If Earnings < 87700 Then
                .Tax += (400 - Math.Round(0.02 * (.TaxableEarnings - 67700)))
                Return
            End If
        End With
    End Sub

    Protected Overrides Sub OtherPostTaxAdjustmentDesc(ByVal TheTax As alteviaTax)
        With TheTax
            Dim TheCodeDesc As alteviaCodeDescPair = _
               .TaxDescription.UIPrompts.Item( _
                   .TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)

            If TheCodeDesc.Code <> "N" Then Exit Sub

            Dim OrigTax As Double = .Tax
            Dim Adjustment As Double = 0
            Dim Desc As String = ""

            Dim Earnings As Double = .TaxableEarnings

            ' The empty first branch leaves Adjustment at 0 below 2050; otherwise the bands match
            ' OtherPostTaxAdjustment.
            If earnings < NRAWageAdjustment Then
            ElseIf Earnings < 6050 Then
                Adjustment = Math.Round((0.1 * (.TaxableEarnings - NRAWageAdjustment)))
            ElseIf Earnings < 67700 Then
                Adjustment = 400
            ElseIf Earnings < 87700 Then
                Adjustment = (400 - Math.Round(0.02 * (.TaxableEarnings - 67700)))
            End If

            ' This line is logged even when the adjustment is zero; the second line is logged only
            ' when Tax actually changes.
            Desc = String.Format("Tax adjustment for taxable earnings of {0:C} is {1:C}.", .TaxableEarnings, Adjustment)
            .CalcDesc.Add(Desc)

            If Adjustment <> 0 Then
                .Tax += Adjustment
                Desc = String.Format("{0:C} plus {1:C} gives new tax of {2:C}.", OrigTax, Adjustment, .Tax)
                .CalcDesc.Add(Desc)
            End If

        End With
    End Sub

    Public ReadOnly Property FedMarriedStdDed() As Double Implements IFedTaxObj.FedMarriedStdDed
        Get
            FedMarriedStdDed = mFedStdDeductionM
        End Get
    End Property

    Public ReadOnly Property FedMCRate() As Double Implements IFedTaxObj.FedMCRate
        Get
            FedMCRate = mFedMCRate
        End Get
    End Property

    Public ReadOnly Property FedSingleStdDed() As Double Implements IFedTaxObj.FedSingleStdDed
        Get
            FedSingleStdDed = mFedStdDeductionS
        End Get
    End Property

    Public ReadOnly Property FedSSMaxWages() As Double Implements IFedTaxObj.FedSSMaxWages
        Get
            FedSSMaxWages = mMaxSSWages
        End Get
    End Property

    Public ReadOnly Property FedSSRate() As Double Implements IFedTaxObj.FedSSRate
        Get
            FedSSRate = mFedSSRate
        End Get
    End Property

    Public ReadOnly Property Plan401kContributionLimit() As Double Implements IFedTaxObj.Plan401kContributionLimit
        Get
            ' Returns mMaxFedEmp401Amt; the property name and the constant name differ.
            Plan401kContributionLimit = mMaxFedEmp401Amt
        End Get
    End Property

    Public ReadOnly Property FedMaxSSTax() As Double Implements IFedTaxObj.FedMaxSSTax
        Get
            FedMaxSSTax = mMaxSSTax
        End Get
    End Property

    Public ReadOnly Property AEICMaxWageM() As Double Implements IFedTaxObj.AEICMaxWageM
        Get
            AEICMaxWageM = mAEICMaxWageM
        End Get
    End Property

    Public ReadOnly Property AEICMaxWageS() As Double Implements IFedTaxObj.AEICMaxWageS
        Get
            AEICMaxWageS = mAEICMaxWageS
        End Get
    End Property

    Public ReadOnly Property Plan401kCatchUpContributionLimit() As Double Implements IFedTaxObj.Plan401kCatchUpContributionLimit
        Get
            Plan401kCatchUpContributionLimit = mPlan401kCatchUpContributionLimit
        End Get
    End Property

    ''' <summary>
    ''' fed medicare tax, oasdi (social security) tax
    ''' </summary>
    Public ReadOnly Property FedMCTax() As Double Implements IFedTaxObj.FedMCTax
        Get
            ' Read by position: MC is the fourth description added in Init, after W/H, AEIC and
            ' SS.
            FedMCTax = mEmpTaxes(3).Tax
        End Get
    End Property

    Public ReadOnly Property FedSSTax() As Double Implements IFedTaxObj.FedSSTax
        Get
            ' Read by position: SS is the third description added in Init.
            FedSSTax = mEmpTaxes(2).Tax
        End Get
    End Property

End Class
