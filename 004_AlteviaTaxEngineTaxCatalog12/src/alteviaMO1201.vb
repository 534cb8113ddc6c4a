Option Compare Text

#Region " Imports "

Imports Altevia.TaxEngine.pbInterfaces2

Imports pb = Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

#End Region

#Region "Missouri 2012"

''' <summary>
''' Missouri withholding: a bracket table, status and dependent prompts, a capped deduction for
''' federal withholding and flat city taxes. The shared constructor builds the shared fields once,
''' and each instance copies them into the base members.
''' </summary>
Public NotInheritable Class alteviaMO1201 : Inherits alteviaTaxObject

#Region " Variables, Routines and Members "

    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date

    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions()
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions()

    Private Shared mDeftSupRate As Double   'default supplemental rate
    Private Shared mBonusRate As Double 'bonus rate... (some states have 2, 1 for owners, and another for others.)
    Private Shared mBonusRateTip As String = ""
    Private Shared mFedTaxAmtsNeeded As Boolean

    Private Shared mTaxGuideLink As String = ""
    Private Shared mTaxGuideName As String = ""

    Private Shared mW4Name As String = ""
    Private Shared mW4Link As String = ""

    ''' <summary>
    ''' Amount for each dependent beyond those priced by status in PreTaxAllowances. It is also the
    ''' Dependents prompt's associated value.
    ''' </summary>
    Const mStdAllow As Double = 1200.0

    Shared Sub New()
        Init()
    End Sub
    Private Shared Sub Init()
        '
        ' Basic properties of MO object
        '
        mTaxObjId = pbTaxObjId.MO
        mTaxObjName = "Missouri"
        mEffectiveDate = ChangeDate("1-1-2012")
        mImplementationDate = ChangeDate("2-1-2012")
        mDeftSupRate = 0.06
        mBonusRate = 0.06
        mFedTaxAmtsNeeded = True
        mW4Name = "MO W-4"
        mW4Link = "http://dor.mo.gov/forms/MO-W-4_2012.pdf"

        mTaxGuideLink = "http://dor.mo.gov/forms/4282_2012.pdf"
        mTaxGuideName = "Employer's Tax Guide"

        '
        ' Sub routines which add most of the taxes.
        '
        InitWH()
        ' InitOtherTaxes reads mEmpTaxDecs(0) to borrow the W/H pre-tax recognizer, so InitWH must
        ' run first and W/H must stay the first description added.
        InitOtherTaxes()


    End Sub

    Private Shared Sub InitWH()

        '
        '  Normal Withholding
        '

        '-----------------------------------
        ' Add W/H definition 
        '-----------------------------------
        Dim wh As New alteviaTaxDefinition()
        wh.TaxRateType = pbTaxRateType.ntBracket
        wh.Name = "W/H"
        wh.ReqWholeDollarRound = True
        wh.DeftRate = mDeftSupRate
        wh.PreTaxRec = New alteviaPreTaxRecognizer(True)
        ' N = Table....table type must match Withholding.Tables collection key.
        'Table fields = Min Earnings, movement amount, and then brackets.
        Dim tbl As alteviaTaxTable = wh.TaxTables.Add("N")
        ' Rows run from the highest minimum down, in 1,000-wide bands. Each base amount is the
        ' base below it plus that lower band's rate times 1,000: 0 + 0.015 x 1,000 = 15, 15 + 0.02
        ' x 1,000 = 35, up to 260 + 0.055 x 1,000 = 315. Changing one rate means recomputing every
        ' base above it.
        tbl.Add(9000.0, 315.0, 0.06)
        tbl.Add(8000.0, 260.0, 0.055)
        tbl.Add(7000.0, 210.0, 0.05)
        tbl.Add(6000.0, 165.0, 0.045)
        tbl.Add(5000.0, 125.0, 0.04)
        tbl.Add(4000.0, 90.0, 0.035)
        tbl.Add(3000.0, 60.0, 0.03)
        tbl.Add(2000.0, 35.0, 0.025)
        tbl.Add(1000.0, 15.0, 0.02)
        tbl.Add(0.0, 0.0, 0.015)

        ' Add to the WH list of tax definitions
        '-----------------------------------------
        Dim alteviaTD As New alteviaTaxDescription()
        alteviaTD.ExcludeCode = pb.pbExclude.ntCreditOther
        alteviaTD.ShortName = "W/H"
        mEmpTaxDecs.Add(alteviaTD)

        alteviaTD.LongName = "Withholding Tax"
        alteviaTD.TaxDefinitions = New alteviaTaxDefinitions()
        alteviaTD.TaxType = pbTaxType.ntWH
        alteviaTD.TaxDefinitions.Add(wh)

        ' Add the UI prompts
        '-----------------------------------

        'Create the picklist used to retrieve necessary values for this bracket type
        Dim MaritalStatus As New alteviaPickList
        ' The Select Case blocks in the overrides and the prompts' DependentsOnValuesArray match
        ' these codes, so renaming a code means changing every match. M1 carries twice the S
        ' amount (2 x 5,950 = 11,900).
        MaritalStatus.Add("S", "Single Exemption", 5950.0, "N")
        MaritalStatus.Add("H", "Head-of-Household", 8700.0, "N")
        MaritalStatus.Add("M1", "Married, Jnt. Retn/1 wking", 11900.0, "N")
        MaritalStatus.Add("M2", "Married, Sep. Retn/2 wking", 5950.0, "N")
        MaritalStatus.Add("X", "Exempt")
        MaritalStatus.Add("L", "% of Gross")

        Dim prStatus As New alteviaPrompt
        prStatus.PickList = MaritalStatus
        prStatus.Desc = "Status"
        prStatus.Type = pbPromptType.ntCombo
        prStatus.ValueType = pbPromptValueType.ntString
        ' The default must be one of the picklist codes above.
        prStatus.DeftValue = "M1"
        alteviaTD.UIPrompts.Add(prStatus)

        ' PreTaxAllowances reads PromptValues(1) as the dependent count, which lines up with this
        ' being the second prompt added. Keep Status first and Dependents second.
        Dim pr As New alteviaPrompt
        pr.Desc = "Dependents"
        pr.Type = pbPromptType.ntText
        ' Entered as a whole number but stored as Double, the type PreTaxAllowances reads it into.
        pr.SubType = pbPromptSubType.ntInteger
        pr.ValueType = pbPromptValueType.ntDouble
        pr.DeftValue = 0
        pr.AssocValue = mStdAllow
        pr.PromptWhen = pbPromptWhen.ntPromptIsDisabled
        pr.DependentsOnPrompt = prStatus
        pr.DependentsOnValuesArray = New ArrayList(2)
        pr.DependentsOnValuesArray.Add("X")
        pr.DependentsOnValuesArray.Add("L")
        alteviaTD.UIPrompts.Add(pr)


        pr = New alteviaPrompt
        pr.Desc = "Flat %"
        pr.Type = pbPromptType.ntPercentTextBox
        pr.ValueType = pbPromptValueType.ntDoublePct
        pr.DeftValue = mDeftSupRate
        'only used for fast way, so prompt is always read only (no need for flag set.)
        pr.PromptWhen = pbPromptWhen.ntPromptIsReadOnly
        ' Only the L (% of Gross) status uses the flat rate. Its default comes from mDeftSupRate,
        ' 6%.
        pr.DependentsOnPrompt = prStatus
        pr.DependentsOnValuesArray = New ArrayList(1)
        pr.DependentsOnValuesArray.Add("L")
        alteviaTD.UIPrompts.Add(pr)


        'Here, the prompt summarizes the added tax amount for the employee on the input form
        pr = New alteviaPrompt
        pr.Desc = "Added W/H"
        'UI Type
        pr.Type = pbPromptType.ntCurrencyTextBox
        'DataType
        pr.ValueType = pbPromptValueType.ntDecimal
        pr.DeftValue = 0
        'add the prompt to the UIPrompt Array
        alteviaTD.UIPrompts.Add(pr)

    End Sub
    Private Shared Sub InitOtherTaxes()
        'NOTE: In MO there is a city tax, which is unusual... So 
        ' will add it as a tax, but not support, just exclude.
        ' The IIT is weird and takes the gross pay reduced by 20% 
        ' without removing the fed tax...
        ' pay reduced by the W/H sponsored by the fed as fed tax.
        '-------------------------------------------------------------
        Dim exCity As New alteviaTaxDescription()
        exCity.ExcludeCode = pb.pbExclude.ntExcludeTW
        exCity.ShortName = "City Tax"
        exCity.LongName = "City Income Tax"
        exCity.TaxDefinitions = New alteviaTaxDefinitions()
        exCity.TaxType = pbTaxType.ntCity

        'Create the UI to get the city in the operator interface...
        Dim pr As New alteviaPrompt
        pr.Desc = exCity.ShortName
        pr.Type = pbPromptType.ntStateCombo
        pr.ValueType = pbPromptValueType.ntString
        ' This default is the Name of the zero-rate definition below, so it selects a 0% city
        ' rate.
        pr.DeftValue = "None"
        exCity.UIPrompts.Add(pr)

        'Add to the state taxes collection 
        mEmpTaxDecs.Add(exCity)

        'Add in the pretax recognizer and the city definitions
        Dim PreTaxRec As alteviaPreTaxRecognizer = mEmpTaxDecs(0).TaxDefinitions(0).PreTaxRec

        ' The city definitions take the pre-tax recognizer from the W/H definition rather than
        ' building their own.
        Dim cCityNone As New alteviaTaxDefinition()
        Dim ct As alteviaTaxTable = cCityNone.TaxTables.Add("")
        Dim cb As alteviaTaxBracket


        cCityNone.Name = "None"
        cCityNone.PreTaxRec = PreTaxRec
        cCityNone.TaxRateType = pbTaxRateType.ntPct
        'puts in the B&D local area info
        cb = ct.Add(0.0, 0.0, 0.0)
        exCity.TaxDefinitions.Add(cCityNone)

        Dim cKC As New alteviaTaxDefinition()
        cKC.Name = "Kansas City"
        cKC.PreTaxRec = PreTaxRec
        cKC.TaxRateType = pbTaxRateType.ntPct
        ct = cKC.TaxTables.Add("")
        ' A single zero-minimum row at 1%, applied as a flat percentage (ntPct). St. Louis below
        ' uses the same rate.
        cb = ct.Add(0.0, 0.0, 0.01)
        exCity.TaxDefinitions.Add(cKC)

        Dim StL As New alteviaTaxDefinition()
        StL.Name = "St. Louis"
        StL.PreTaxRec = PreTaxRec
        StL.TaxRateType = pbTaxRateType.ntPct
        ct = StL.TaxTables.Add("")
        cb = ct.Add(0.0, 0.0, 0.01)
        exCity.TaxDefinitions.Add(StL)

    End Sub
    Friend Sub New(ByVal IsDemo As Boolean)
        '
        ' All this routine does is initialize some properties...
        '
        mIsDemo = IsDemo

        ' The class's shared fields shadow the base members of the same names, so MyBase is needed
        ' to set the instance values.
        MyBase.mImplementationDate = alteviaMO1201.mImplementationDate
        '
        ' Basic properties of MO object
        '
        MyBase.mTaxObjId = alteviaMO1201.mTaxObjId
        MyBase.mTaxObjName = alteviaMO1201.mTaxObjName
        MyBase.mEffectiveDate = alteviaMO1201.mEffectiveDate
        '
        'Add all EMP tax descriptions to the object
        '
        MyBase.mEmpTaxDecs = alteviaMO1201.mEmpTaxDecs
        '
        'Add all EMPER tax descriptions to the object
        '
        MyBase.mEmperTaxDecs = alteviaMO1201.mEmperTaxDecs
        MyBase.mDeftSupRate = alteviaMO1201.mDeftSupRate
        MyBase.mBonusRate = alteviaMO1201.mBonusRate
        MyBase.mBonusRateTip = alteviaMO1201.mBonusRateTip
        MyBase.mFedTaxAmtsNeeded = alteviaMO1201.mFedTaxAmtsNeeded
        '
        'Initialize additional routines... This way, you 
        'can use constants that depend on the above.
        '------------------------------------------------
        InitEmpTaxes()
        InitEmperTaxes()
        MyBase.mW4Name = alteviaMO1201.mW4Name
        MyBase.mW4Link = alteviaMO1201.mW4Link

        MyBase.mTaxGuideName = alteviaMO1201.mTaxGuideName
        MyBase.mTaxGuideLink = alteviaMO1201.mTaxGuideLink

    End Sub

#End Region

#Region " Overridable Implementations "

    ''' <summary>
    ''' Federal withholding deduction. It takes the employee's federal W/H, prorates it by the share
    ''' of earnings taxed in Missouri, annualizes it, caps it by status and subtracts it from
    ''' taxable earnings. OtherPreTaxCreditDesc repeats these steps with explanation text, so keep
    ''' the two in step.
    ''' </summary>
    Protected Overrides Sub OtherPreTaxCredit(ByVal TheTax As alteviaTax)
        'Note, a case can be made here for the CCBO 2160 form on page 15(?)
        ' that is an OASDI (not medicare) tax credit, based on the citation 
        ' in the B&D book. 
        '  Note, a very important issue.. since they allow a tax credit
        ' which you take only if you have a tax... Note, doing so, by definition
        ' creates a tax LIABILITY on the employers part, since you need to add
        ' the step, or you drop the tax credit.  The other option would be the 
        ' net it against OTHER employer expenses, a modeling issue for later.  

        With TheTax
            Dim ots As Double       'over-time span
            Dim fed As Double
            Dim tote As Double '  'total earnings subject to W/H
            Dim perc As Double

            ots = mEarningsWrapper.GetTotalEarnings(pbTaxObjId.Blank)
            tote = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
            perc = 1
            ' With no earnings at all, perc stays 1 rather than dividing by zero.
            If ots <> 0 Then
                ' Missouri share of all earnings, e.g. 3,000 of 4,000 gives 0.75.
                perc = tote / ots
            End If

            fed = mFedTaxObj.EmployeeTaxes(0).Tax
            ' The sign is dropped so a federal amount held as negative still reduces earnings.
            If fed < 0 Then fed = -1.0 * fed
            fed = Annualize(fed * perc)

            Dim mPr As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            Dim MaxCredit As Double = 0.0

            ' Annual caps are 10,000 for M1 and 5,000 for S, M2 and H. Any other code (X, L)
            ' leaves the cap at 0, so nothing is deducted. Option Compare Text makes these matches
            ' case-insensitive.
            Select Case mPr.Code
                Case "S"
                    MaxCredit = 5000.0
                Case "M1"
                    MaxCredit = 10000.0
                Case "M2"
                    MaxCredit = 5000.0
                Case "H"
                    MaxCredit = 5000.0
            End Select

            ' E.g. an annualized 7,200 for status S is cut to 5,000.
            If fed > MaxCredit Then fed = MaxCredit
            '
            'Reduce the earnings in the tax class by the credit 
            '
            .TaxableEarnings -= fed
            ' Floor at zero so a credit larger than earnings never yields negative taxable
            ' earnings.
            If .TaxableEarnings < 0 Then .TaxableEarnings = 0
        End With
    End Sub
    Protected Overrides Sub OtherPreTaxCreditDesc(ByVal TheTax As alteviaTax)
        'Note, a case can be made here for the CCBO 2160 form on page 15(?)
        ' that is an OASDI (not medicare) tax credit, based on the citation 
        ' in the B&D book. 
        '  Note, a very important issue.. since they allow a tax credit
        ' which you take only if you have a tax... Note, doing so, by definition
        ' creates a tax LIABILITY on the employers part, since you need to add
        ' the step, or you drop the tax credit.  The other option would be the 
        ' net it against OTHER employer expenses, a modeling issue for later.  

        Dim desc As String = ""
        With TheTax
            Dim ots As Double       'over-time span
            Dim fed As Double
            Dim fedOrg As Double
            Dim tote As Double '  'total earnings subject to W/H
            Dim perc As Double

            ots = mEarningsWrapper.GetTotalEarnings(pbTaxObjId.Blank)
            tote = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
            perc = 1
            If ots <> 0 Then
                perc = tote / ots
            End If

            fed = mFedTaxObj.EmployeeTaxes(0).Tax

            ' No federal W/H means no deduction and no explanation lines.
            If fed = 0.0 Then Exit Sub

            If fed < 0 Then fed = -1.0 * fed
            ' Rounded to cents, halves away from zero, for the text only.
            fedOrg = Math.Round(fed * perc, 2, MidpointRounding.AwayFromZero)

            ' The proration line only appears when some earnings fall outside Missouri.
            If perc <> 1.0 Then
                ' {0:F} prints two decimals, e.g. 0.75 shows as "75.00%".
                desc = String.Format("Prorated ({0:F}%) of Federal W/H of {1:C} is {2:C}", perc * 100.0, fed, fedOrg)
                .CalcDesc.Add(desc)
            End If
            fed = Annualize(fed * perc)

            Dim mPr As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            Dim MaxCredit As Double = 0.0

            Select Case mPr.Code
                Case "S"
                    MaxCredit = 5000.0
                Case "M1"
                    MaxCredit = 10000.0
                Case "M2"
                    MaxCredit = 5000.0
                Case "H"
                    MaxCredit = 5000.0
            End Select

            If fed > MaxCredit Then
                desc = String.Format("Annualized Federal W/H reduced to maximum of {0:C} for status {1}", MaxCredit, mPr.Desc)
                fed = MaxCredit
            Else
                desc = String.Format("Federal witholding of {0:C} annualized is {1:C}", fedOrg, fed)
            End If

            .CalcDesc.Add(desc)

            ' fedOrg is reused here to hold the earnings before the deduction for the last line.
            fedOrg = .TaxableEarnings
            '
            'Reduce the earnings in the tax class by the credit 
            '
            .TaxableEarnings -= fed
            If .TaxableEarnings < 0 Then .TaxableEarnings = 0
            desc = String.Format("{0:C} reduced by {1:C} is {2:C}", fedOrg, fed, .TaxableEarnings)
            .CalcDesc.Add(desc)
        End With
    End Sub

    ''' <summary>
    ''' Dependent allowance. The first dependent is worth 3,500 for H and 2,100 otherwise, M1 gets
    ''' 4,200 for the first two, and each further dependent adds mStdAllow. E.g. M1 with 3
    ''' dependents gives 4,200 + 1 x 1,200 = 5,400, and S with 3 gives 2,100 + 2 x 1,200 = 4,500.
    ''' </summary>
    Protected Overrides Sub PreTaxAllowances(ByVal TheTax As alteviaTax)
        Dim AmtAt As Double = 0.0
        With TheTax
            Dim dc As Double = .PromptValues(1)
            ' No dependents means no allowance.
            If dc = 0 Then Exit Sub
            Dim mPr As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            ' From here dc counts the dependents beyond the first.
            dc -= 1
            Select Case mPr.Code
                Case "H"
                    AmtAt = 3500.0
                Case "S", "M2"
                    AmtAt = 2100.0
                Case "M1"
                    AmtAt = 2100.0
                    ' The second M1 dependent is folded into the 4,200 and removed from the
                    ' remaining count.
                    If dc >= 1 Then dc -= 1 : AmtAt = 4200.0
            End Select

            If dc > 0 Then AmtAt += dc * mStdAllow

            .TaxableEarnings -= AmtAt
            If .TaxableEarnings < 0 Then .TaxableEarnings = 0
        End With
    End Sub

    ''' <summary>
    ''' Same amounts as PreTaxAllowances with explanation text, so keep both in step.
    ''' </summary>
    Protected Overrides Sub PreTaxAllowancesDesc(ByVal TheTax As alteviaTax)
        Dim dc As Double
        Dim desc As String = ""
        Dim AmtAt As Double = 0.0

        With TheTax
            dc = .PromptValues(1)
            If dc = 0 Then Exit Sub
            Dim mPr As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            dc -= 1
            Select Case mPr.Code
                Case "H"
                    AmtAt = 3500.0
                    desc = "For status HofH; first Dependent is worth $3,500"
                    AmtAt = 3500.0
                Case "S", "M2"
                    AmtAt = 2100.0
                    desc = "First Dependent is worth $2,100"
                Case "M1"
                    If dc = 0 Then
                        desc = "First Dependent is worth $2,100"
                        AmtAt = 2100
                    Else
                        desc = "First Two Dependents are worth $4,200"
                        AmtAt = 4200.0
                        dc -= 1
                    End If
            End Select

            If dc > 0 Then
                AmtAt += dc * mStdAllow
                ' The placeholders are filled just below with the remaining count, the
                ' per-dependent amount and the total.
                desc += " and remaining Dependents={0:N0} at {1:C} each for a total of {2:C}"
                desc = String.Format(desc, dc, mStdAllow, AmtAt)
                .CalcDesc.Add(desc)
            Else
                .CalcDesc.Add(desc)
            End If

            Dim wrkEarn As Double = .TaxableEarnings
            .TaxableEarnings -= AmtAt
            If .TaxableEarnings < 0 Then .TaxableEarnings = 0
            desc = String.Format("{0:C} reduced by {1:C} is {2:C}", wrkEarn, AmtAt, .TaxableEarnings)
            .CalcDesc.Add(desc)
        End With
    End Sub

#End Region

End Class

#End Region
