' Builds the federal withholding, Social Security, Medicare and Medicare surtax rules once per
' process into shared tax descriptions, and hands them to each new instance through the
' alteviaTaxObject base fields. The shared constructor runs Init, which fills the withholding
' description first and the FICA descriptions after it. Index-based reads elsewhere
' (mEmpTaxDecs(0), PromptValues(1), mEmpTaxes(1) and (2)) depend on that order. During a
' calculation the overridden hooks add the NR-Alien adjustment and W-4 other income to taxable
' earnings before the bracket tables apply, then subtract the dependent credit afterwards,
' flooring tax at zero. A separate routine computes and describes an earned income credit with
' annualization, a wage cap and sign reversal for negative earnings.
Option Compare Text
Option Explicit On

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

''' <summary>
''' Instances are built only through the Friend constructor with a demo flag; the rule data they
''' carry comes from Shared fields filled once by Init.
''' </summary>
Public NotInheritable Class alteviaFed2501
    Inherits alteviaTaxObject
    Implements pbInterfaces2.IFedTaxObj

#Region " Class Tax Def'n Vars "
    ''' <summary>
    ''' Written only by Init and the routines it calls, then copied into the matching base-class
    ''' fields by the instance constructor.
    ''' </summary>
    Private Shared mTaxObjId               As pbTaxObjId
    Private Shared mTaxObjName             As String
    Private Shared mEffectiveDate          As Date
    Private Shared mImplementationDate     As Date
    ''' <summary>
    ''' Employee descriptions end up in the order W/H, SS, MC, MCST; employer descriptions hold only
    ''' SS and MC, the same descriptions that are added to the employee list.
    ''' </summary>
    Private Shared mEmpTaxDecs             As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs           As New alteviaTaxDescriptions
    Private Shared mDeftSupRate            As Double
    Private Shared mBonusRate              As Double
    Private Shared mBonusRateTip           As String
    Private Shared mTaxGuideLink           As String
    Private Shared mTaxGuideName           As String
    Private Shared mW4Name                 As String
    Private Shared mW4Link                 As String
#End Region
#Region " Class Constants "
    ''' <summary>
    ''' Status prompt, kept Shared so the later W-4 prompts can name it as the prompt they depend
    ''' on; its pick list codes are the values those dependencies test.
    ''' </summary>
    Private Shared pwh   As New alteviaPrompt

    ''' <summary>
    ''' Social Security wage base; with the 6.2% rate it gives the 10,918.20 cap in mMaxSSTax
    ''' (176,100 × 0.062 = 10,918.20), so the constants must be changed together.
    ''' </summary>
    Private Const mMaxSSWages                           As Double = 176100
    Private Const mFedStdDeductionM                     As Double = 12900
    Private Const mFedStdDeductionS                     As Double = 8600
    Private Const mFedStdDeductionH                     As Double = 8600
    Private Const mFedTwoJobStdDeduction                As Double = 0
    Private Const mMaxFedEmp401Amt                      As Double = 23500
    Private Const mFedSSRate                            As Double = 0.062
    Private Const mMaxSSTax                             As Double = 10918.2
    Private Const mFedMCRate                            As Double = 0.0145
    Private Const mAEICMaxWageS                         As Double = 35463
    Private Const mAEICMaxWageM                         As Double = 38583
    Private Const mPlan401kCatchUpContributionLimit     As Double = 7500
    ''' <summary>
    ''' Added to NR-Alien taxable earnings before the tables apply, and also used as the starting
    ''' amount of the 10% bracket in the M2 table, so changing it moves both.
    ''' </summary>
    Private Const NRAWageAdjustment                     As Double = 15000
#End Region
#Region " Class Init "
    ''' <summary>
    ''' Runs once before the first instance is created or any shared member is used, so the tables
    ''' exist before the instance constructor copies them.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub
    Private Shared Sub Init()
        ' ##########################
        ' #
        ' # Update in replacement
        ' #   Init() shared sub
        ' #   Update constants
        ' #
        ' ##########################

        ' # Init Poperties 
        mTaxObjId           = pbTaxObjId.Federal
        mTaxObjName         = "Federal"
        mEffectiveDate      = DateChange.ChangeDate("1-1-2025")
        mImplementationDate = DateChange.ChangeDate("1-1-2025")
        ' 22% default supplemental rate; it is also the default of the Flat % prompt built in
        ' InitWH.
        mDeftSupRate        = 0.22
        mBonusRate          = 0.37
        mBonusRateTip       = "If Y-T-D supplemental wages exceeds $1,000,000.00, use 37.0%."
        mTaxGuideLink       = "http://www.irs.gov/pub/irs-pdf/p15t.pdf"
        mTaxGuideName       = "Publication-15T"
        mW4Name             = "W-4"
        mW4Link             = "https://www.irs.gov/pub/irs-pdf/fw4.pdf"

        ' InitWH must run before InitOtherTaxes: the credit routine reads
        ' mEmpTaxDecs(0).TaxDefinitions(0).PreTaxRec expecting the withholding definition at index
        ' 0.
        InitWH()
        InitOtherTaxes()
    End Sub
    ''' <summary>
    ''' Builds one withholding definition with six annual bracket tables keyed by status tag, then
    ''' one description holding it together with the status pick list and the W-4 prompts, appended
    ''' to mEmpTaxDecs.
    ''' </summary>
    Private Shared Sub InitWH()

        ' # Create Tax Def
        Dim td      As New alteviaTaxDefinition
        Dim tTables As alteviaTaxTables
        Dim tTable  As alteviaTaxTable

        With td
            .TaxRateType        = pbTaxRateType.PreTaxWH
            .Name               = "W/H"
            .ReqWholeDollarRound = False
            .DeftRate           = mDeftSupRate
            ' Withholding recognizes first-tier and second-tier pre-tax plans; the FICA
            ' definitions set the same two plans and also turn off Gross and the 401(k) catch-up
            ' plan.
            .PreTaxRec          = New alteviaPreTaxRecognizer(True)
            .PreTaxRec.RecognizePlan(pbPreTaxType.FirstTier) = True
            .PreTaxRec.RecognizePlan(pbPreTaxType.SecondTier) = True

            .TaxTables = New alteviaTaxTables

            tTables = .TaxTables
            ' # Add Tax Tables 
            tTable = tTables.Add("M")
            tTable.Add(768700, 202154.5, 0.37)
            tTable.Add(518150, 114462, 0.35)
            tTable.Add(411700, 80398, 0.32)
            tTable.Add(223800, 35302, 0.24)
            tTable.Add(114050, 11157, 0.22)
            tTable.Add(40950, 2385, 0.12)
            tTable.Add(17100, 0, 0.10)
            tTable.Add(0, 0, 0)

            tTable = tTables.Add("S")
            tTable.Add(632750, 188769.75, 0.37)
            tTable.Add(256925, 57231, 0.35)
            tTable.Add(203700, 40199, 0.32)
            tTable.Add(109750, 17651, 0.24)
            tTable.Add(54875, 5578.5, 0.22)
            tTable.Add(18325, 1192.5, 0.12)
            tTable.Add(6400, 0, 0.1)
            tTable.Add(0, 0, 0)

            tTable = tTables.Add("H")
            tTable.Add(640250, 187031.5, 0.37)
            tTable.Add(264400, 55484, 0.35)
            tTable.Add(211200, 38460, 0.32)
            tTable.Add(117250, 15912, 0.24)
            tTable.Add(78750, 7442, 0.22)
            tTable.Add(30900, 1700, 0.12)
            tTable.Add(13900, 0, 0.10)
            tTable.Add(0, 0, 0)

            ' The two-job tables take a description as well as a key; their keys match the S2, M2
            ' and H2 tags in the pick list below, which carry no standard deduction.
            tTable = tTables.Add("M2", "Married/2 Jobs")
            tTable.Add(390800, 101077.25, 0.37)
            tTable.Add(265525, 57231, 0.35)
            tTable.Add(212300, 40199, 0.32)
            tTable.Add(118350, 17651, 0.24)
            tTable.Add(63475, 5578.5, 0.22)
            tTable.Add(26925, 1192.5, 0.12)
            ' This start comes from NRAWageAdjustment (15,000), so the bracket moves if that
            ' constant changes.
            tTable.Add(NRAWageAdjustment, 0, 0.10)
            tTable.Add(0, 0, 0)

            tTable = tTables.Add("S2", "Single/2 Jobs")
            tTable.Add(320675, 94384.88, 0.37)
            tTable.Add(132763, 28615.5, 0.35)
            tTable.Add(106150, 20099.5, 0.32)
            tTable.Add(59175, 8825.5, 0.24)
            tTable.Add(31738, 2789.25, 0.22)
            tTable.Add(13463, 596.25, 0.12)
            ' This start comes from mPlan401kCatchUpContributionLimit (7,500), so the bracket
            ' moves if that constant changes.
            tTable.Add(mPlan401kCatchUpContributionLimit, 0, 0.10)
            tTable.Add(0, 0, 0)

            tTable = tTables.Add("H2", "Head of Household/2 Jobs")
            tTable.Add(324425, 93515.75, 0.37)
            tTable.Add(136500, 27742, 0.35)
            tTable.Add(109900, 19230, 0.32)
            tTable.Add(62925, 7956, 0.24)
            tTable.Add(43675, 3721, 0.22)
            tTable.Add(19750, 850, 0.12)
            tTable.Add(11250, 0, 0.1)
            tTable.Add(0, 0, 0)

        End With

        ' # Employee W/H Tax Desc
        Dim tDesc As New alteviaTaxDescription With _
            {
                .ExcludeCode = pbExclude.Fed, _
                .ShortName = "Fed W/H"
            }
        mEmpTaxDecs.Add(tDesc)

        With tDesc
            ' # Set prompt work focus
            .LongName = "Withholding Tax"
            .TaxDefinitions = New alteviaTaxDefinitions
            .TaxType = pbTaxType.WH
            .TaxDefinitions.Add(td)

            ' Pick list entries are code, display text, standard deduction and tag; the credit
            ' routine picks its table by the tag, so NR-Alien uses the single table and single
            ' deduction, while L and X have tags with no table built here.
            Dim pstd As New alteviaPickList()

            ' Note - std deduction is not adjusted for no SS/MC (they cannot be no tax status)
            pstd.Add("S", "Single", mFedStdDeductionS, "S")
            pstd.Add("M", "Married", mFedStdDeductionM, "M")
            pstd.Add("H", "Head of Household", mFedStdDeductionH, "H")
            pstd.Add("S2", "Single/2 Jobs", 0, "S2")
            pstd.Add("M2", "Married/2 Jobs", 0, "M2")
            pstd.Add("H2", "Head of Household/2 Jobs", 0, "H2")
            pstd.Add("N", "NR-Alien", mFedStdDeductionS, "S")
            pstd.Add("L", "L-Flat %", 0, "L")
            pstd.Add("X", "Exempt", 0, "X")

            ' # Marital Status
            With pwh
                .PickList = pstd
                .Desc = "Status"
                .Type = pbPromptType.PickList
                .ValueType = pbPromptValueType.PickListCode
                .DeftValue = "M"
            End With
            .UIPrompts.Add(pwh)

            ' # Add promtps 
            Dim p As New alteviaPrompt

            ' # Dep Credit
            p = New alteviaPrompt
            With p
                .Desc = "Dep Credit(3)"
                .Type = pbPromptType.LineItem
                .SubType = pbPromptSubType.Integer
                .ValueType = pbPromptValueType.CurrencyAdd
                .DeftValue = 0
                .AssocValue = 0
                .PromptWhen = pbPromptWhen.AnnualFiling
                ' Each of the three W-4 line prompts lists X and L as the status values it depends
                ' on; Flat % below lists only L.
                .DependentsOnPrompt = pwh
                .DependentsOnValuesArray = New ArrayList(2)
                .DependentsOnValuesArray.Add("X")
                .DependentsOnValuesArray.Add("L")
            End With
            .UIPrompts.Add(p)

            ' # Other Income
            p = New alteviaPrompt
            With p
                ' This description text is matched literally by both pre-tax hooks to find the
                ' other-income value, so renaming it stops other income from being added.
                .Desc = "Other Inc(4a)"
                .Type = pbPromptType.LineItem
                .SubType = pbPromptSubType.Currency
                .ValueType = pbPromptValueType.CurrencyAdd
                .DeftValue = 0
                .AssocValue = 0
                .PromptWhen = pbPromptWhen.AnnualFiling
                .DependentsOnPrompt = pwh
                .DependentsOnValuesArray = New ArrayList(2)
                .DependentsOnValuesArray.Add("X")
                .DependentsOnValuesArray.Add("L")
            End With
            .UIPrompts.Add(p)

            ' # Extra Deds
            p = New alteviaPrompt
            With p
                .Desc = "Extra Deds(4b)"
                .Type = pbPromptType.ItemAmount
                .SubType = pbPromptSubType.Currency
                .ValueType = pbPromptValueType.CurrencyAdd
                .DeftValue = 0
                .AssocValue = 0
                .PromptWhen = pbPromptWhen.AnnualFiling
                .DependentsOnPrompt = pwh
                .DependentsOnValuesArray = New ArrayList(2)
                .DependentsOnValuesArray.Add("X")
                .DependentsOnValuesArray.Add("L")
            End With
            .UIPrompts.Add(p)

            ' # Flat %
            p = New alteviaPrompt
            With p
                .Desc = "Flat %"
                .Type = pbPromptType.ItemPercent
                .ValueType = pbPromptValueType.TaxRate
                .DeftValue = mDeftSupRate
                .PromptWhen = pbPromptWhen.AdHoc
                .DependentsOnPrompt = pwh
                .DependentsOnValuesArray = New ArrayList(1)
                .DependentsOnValuesArray.Add("L")
            End With
            .UIPrompts.Add(p)


            ' # Extra W/H 
            p = New alteviaPrompt
            With p
                .Desc = "Extra W/H (4c)"
                .Type = pbPromptType.AdHocAddition
                .ValueType = pbPromptValueType.CurrencyAdd
                .DeftValue = 0
            End With
            .UIPrompts.Add(p)
        End With

    End Sub
    ''' <summary>
    ''' Builds Social Security, Medicare and Medicare surtax, each as its own definition with one
    ''' table and its own description; SS and MC go to both the employee and employer lists, the
    ''' surtax to the employee list only.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()
        Dim td              As alteviaTaxDefinition
        Dim tTables         As alteviaTaxTables
        Dim tTable          As alteviaTaxTable

        ' # Create Definitions and Tables
        td = New alteviaTaxDefinition()
        td.TaxTables = New alteviaTaxTables
        ' ##### >>>>  Social Security <<<<< ######
        tTables = td.TaxTables
        td.Name = "SS"

        td.PreTaxRec = New alteviaPreTaxRecognizer(True)
        td.PreTaxRec.RecognizePlan(pbPreTaxType.Gross) = False
        td.PreTaxRec.RecognizePlan(pbPreTaxType.Plan401kCatchUp) = False
        td.PreTaxRec.RecognizePlan(pbPreTaxType.FirstTier) = True
        td.PreTaxRec.RecognizePlan(pbPreTaxType.SecondTier) = True


        td.TaxRateType = pbTaxRateType.FlatPctWithMax
        tTable = tTables.Add("SS")

        ' # Add Tax Table Brackets
        tTable.Add(mMaxSSWages, mMaxSSTax)
        tTable.Add(0, 0, mFedSSRate)

        ' # Create Tax Desc
        Dim tDesc As New alteviaTaxDescription
        tDesc.ExcludeCode = pbExclude.SS
        tDesc.ShortName = "SS"
        tDesc.LongName = "Social Security"
        tDesc.TaxDefinitions = New alteviaTaxDefinitions
        tDesc.TaxDefinitions.Add(td)
        tDesc.TaxType = pbTaxType.FICA
        mEmpTaxDecs.Add(tDesc)
        ' The same description is added to the employer list, since employee and employer use the
        ' same rate and cap.
        mEmperTaxDecs.Add(tDesc)

        ' #### >>>>  Medicare <<<<< ####
        td = New alteviaTaxDefinition()
        td.TaxTables = New alteviaTaxTables

        tTables = td.TaxTables
        td.Name = "MC"
        td.PreTaxRec = New alteviaPreTaxRecognizer(True)
        td.PreTaxRec.RecognizePlan(pbPreTaxType.Gross) = False
        td.PreTaxRec.RecognizePlan(pbPreTaxType.Plan401kCatchUp) = False
        td.PreTaxRec.RecognizePlan(pbPreTaxType.FirstTier) = True
        td.PreTaxRec.RecognizePlan(pbPreTaxType.SecondTier) = True

        td.TaxRateType = pbTaxRateType.FlatPct

        tTable = tTables.Add("MC")

        ' # Add Tax Table Brackets
        tTable.Add(0, 0, mFedMCRate)

        ' # Create Tax Desc
        tDesc = New alteviaTaxDescription
        tDesc.ExcludeCode = pbExclude.MC
        tDesc.ShortName = "MC"
        tDesc.LongName = "Medicare"
        tDesc.TaxDefinitions = New alteviaTaxDefinitions
        tDesc.TaxDefinitions.Add(td)
        tDesc.TaxType = pbTaxType.FICA
        mEmpTaxDecs.Add(tDesc)
        mEmperTaxDecs.Add(tDesc)

        ' #### >>>>  MC Surtax <<<<< ####
        td = New alteviaTaxDefinition()
        td.TaxTables = New alteviaTaxTables

        tTables = td.TaxTables
        td.Name = "MCST"
        td.PreTaxRec = New alteviaPreTaxRecognizer(True)
        td.PreTaxRec.RecognizePlan(pbPreTaxType.Gross) = False
        td.PreTaxRec.RecognizePlan(pbPreTaxType.Plan401kCatchUp) = False
        td.PreTaxRec.RecognizePlan(pbPreTaxType.FirstTier) = True
        td.PreTaxRec.RecognizePlan(pbPreTaxType.SecondTier) = True

        td.TaxRateType = pbTaxRateType.SSMaxTax

        ' Empty table key; this definition has only the one table.
        tTable = tTables.Add("")

        ' # Add Tax Table Brackets
        tTable.Add(200000, 0, 0.009)

        ' # Create Tax Desc
        tDesc = New alteviaTaxDescription
        ' Uses the same MC exclusion code as Medicare rather than a code of its own.
        tDesc.ExcludeCode = pbExclude.MC
        tDesc.ShortName = "MCST"
        tDesc.LongName = "Medicare Surtax"
        tDesc.TaxDefinitions = New alteviaTaxDefinitions
        tDesc.TaxDefinitions.Add(td)
        tDesc.TaxType = pbTaxType.FICA
        ' Added to the employee list only; no employer surtax description exists.
        mEmpTaxDecs.Add(tDesc)
    End Sub
#End Region
#Region " Class New "
    ''' <summary>
    ''' Copies every shared rule value into the base fields, then builds the employee and employer
    ''' tax lists, which runs only after all base fields are set.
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
        MyBase.mW4Name = mW4Name
        MyBase.mW4Link = mW4Link
        MyBase.mTaxGuideName = mTaxGuideName
        MyBase.mTaxGuideLink = mTaxGuideLink

        InitEmpTaxes()
        InitEmperTaxes()

    End Sub
#End Region

    ''' <summary>
    ''' Computes the earned income credit and records each step in CalcDesc. NR-Alien status gets
    ''' zero and a locked tax keeps its amount. Otherwise the status on the first employee tax picks
    ''' the max wage base; earnings are made positive, annualized, capped by the room left under the
    ''' base after YTD earnings, and run through the bracket for this tax's own status tag. The
    ''' result is rounded to cents, de-annualized and given back its sign.
    ''' </summary>
    Private Shadows Sub CalcEmployeeAeicCreditDesc(ByVal TheTax As alteviaTax)
        Dim isnegative As Boolean = False
        Dim msg As String = String.Empty
        Dim taxableEarnings As Double = 0
        Dim ytdEarnings As Double
        Dim maritalCode As alteviaCodeDescPair
        Dim AeicMaxEarnings As Double
        Dim initialEarnings As Double
        Dim earnings As Double
        Dim bracket As alteviaTaxBracket
        Dim credit As Double
        Dim table As alteviaTaxTable

        With TheTax
            .CalcDesc.Clear()
            ' Compares the raw status prompt value; with Option Compare Text in effect, "n"
            ' matches as well.
            If CType(.PromptValues(0), String) = "N" Then 'status = NR Alien
                ' NR Aliens are not eligible for the EITC
                .Tax = 0
                Exit Sub
            End If
            msg = mTaxObjName & ": " & .TaxDescription.LongName

            .CalcDesc.Add(msg)

            ' A locked credit is reported but not recomputed; Tax keeps its value.
            If .Locked = True Then
                msg = String.Format("Credit is locked at {0:C}", .Tax)
                .CalcDesc.Add(msg)
                Exit Sub
            End If

            ' The max wage base comes from the status chosen on mEmpTaxes(0), while the table
            ' below uses this tax's own status; the two can differ.
            maritalCode = .TaxDescription.UIPrompts.Item(mEmpTaxes(0).TaxDescription.MaritalIndex).PickList.Item(mEmpTaxes(0).SelectedStatus)
            If maritalCode.Code = "M" Then
                AeicMaxEarnings = mAEICMaxWageM
            Else
                AeicMaxEarnings = mAEICMaxWageS
            End If
            msg = String.Format("AEIC Maximum wage base is {0:C}", AeicMaxEarnings)

            ' If YTD earnings already reach the base (for example 38,583 for married), the credit
            ' is zero before any current earnings are read.
            If .YearToDateEarnings >= AeicMaxEarnings Then
                ' If earnings > max wage base then credit is Zero
                msg = String.Format("YTD earnings of {0:C} exceed max wage base, Credit is $0.00", .YearToDateEarnings)
                .Tax = 0
                Exit Sub
            End If
            ' Get unlimited amount
            taxableEarnings = mEarningsWrapper.TaxableEarnings(pbTaxObjId.Federal, pbExclude.EITC, mEmpTaxDecs(0).TaxDefinitions(0).PreTaxRec)

            ' Negative earnings are handled as positive and the sign is put back on the credit at
            ' the end, so a reversal yields a negative credit of the same size.
            If taxableEarnings < 0 Then
                isnegative = True
                taxableEarnings = -1 * taxableEarnings
                msg = "Taxable earnings is negative, reversing sign"
                .CalcDesc.Add(msg)
            End If
            initialEarnings = taxableEarnings
            ' Annualize if need be
            taxableEarnings = Annualize(taxableEarnings)

            If mPayPeriodMgr.AnnualizationFactor <> 1 Then
                ' Provide message on annualization if need be
                msg = String.Format("{0:C} annualized is {1:C}", initialEarnings, taxableEarnings)
                .CalcDesc.Add(msg)
            End If

            If taxableEarnings >= AeicMaxEarnings Then
                ' If earnings > max wage base then credit is Zero
                msg = String.Format("Earnings of {0:C} exceed max wage base, Credit is $0.00", taxableEarnings)
                .Tax = 0
                Exit Sub
            End If

            ' Room left under the base. Example: single base 35,463, YTD 30,000 and annualized
            ' earnings of 8,000 leave room of 5,463, so earnings are cut to 5,463.
            ytdEarnings = AeicMaxEarnings - .YearToDateEarnings
            earnings = System.Math.Min(taxableEarnings, ytdEarnings)
            ' provide message if earnings REDUCED by ytd earnings
            If earnings < taxableEarnings Then
                msg = String.Format("Credit earnings reduced to difference between YTD and maximum; {0:C}", earnings)
                .CalcDesc.Add(msg)
            End If

            taxableEarnings = earnings

            maritalCode = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)

            If .SelectedDefinition.TaxTables.Count > 1 Then
                msg = String.Concat(maritalCode.Desc, " Credit table selected")
                .CalcDesc.Add(msg)
            End If

            ' Table chosen by the pick-list tag rather than the code.
            table = .SelectedDefinition.TaxTables(maritalCode.Tag)

            ' Retrieve bracket in credit table applicable to the taxable wage base
            bracket = table.TaxBracket(taxableEarnings)

            ' Calculate credit
            .Tax = System.Math.Round(bracket.BaseTax + ((taxableEarnings - bracket.StartingAmt) * bracket.TaxRate), 2, System.MidpointRounding.AwayFromZero)

            msg = "Credit: {0:C} plus {1:F}% of amount over {2:C} is {3:C}"
            msg = String.Format(msg, bracket.BaseTax, bracket.TaxRate * 100, bracket.StartingAmt, .Tax)
            .CalcDesc.Add(msg)

            ' initialEarnings is reused to hold the annual credit only for the de-annualization
            ' message.
            initialEarnings = .Tax

            .Tax = DeAnnualize(.Tax)

            ' Provide message on de-annualization if need be
            If mPayPeriodMgr.AnnualizationFactor <> 1 Then
                msg = String.Format("{0:C} de-annualized is {1:C}", initialEarnings, .Tax)
                .CalcDesc.Add(msg)
            End If

            'reverse sign if original taxable earnings was negative
            If isnegative = True Then
                .Tax = -1 * .Tax
                msg = String.Format("Reversing sign back; Credit is {0:C}", .Tax)
                .CalcDesc.Add(msg)
            End If
        End With
    End Sub

    ''' <summary>
    ''' When mDescCalc is set, the Desc version does the same arithmetic and also records messages,
    ''' so both must change together. NR-Alien gets 15,000 added first; then every line-item prompt
    ''' described as "Other Inc(4a)" adds its value. Example: NR-Alien earnings of 40,000 become
    ''' 55,000, and other income of 2,000 makes 57,000.
    ''' </summary>
    Protected Overrides Sub OtherPreTaxCredit(ByVal TheTax As alteviaTax)
        With TheTax
            If mDescCalc = True Then
                OtherPreTaxCreditDesc(TheTax)
                Exit Sub
            End If
            Dim maritalCode As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            ' Status here comes from this tax's selected pick-list entry, not from PromptValues(0)
            ' as in the credit routine.
            If maritalCode.Code = "N" Then 'status = NR Alien
                ' This adjustment is made before other income is added. Other income is
                ' added for NR-Alien too.
                TheTax.TaxableEarnings += NRAWageAdjustment
            End If
            For i As Integer = 0 To .TaxDescription.UIPrompts.Count - 1
                Dim p As alteviaPrompt = .TaxDescription.UIPrompts.Item(i)
                If p.Type = pbPromptType.LineItem Then
                    If p.Desc = "Other Inc(4a)" Then
                        ' CDbl throws InvalidCastException if the prompt value is a non-numeric
                        ' string.
                        .TaxableEarnings += CDbl(.PromptValues(i))
                    End If
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Same arithmetic as OtherPreTaxCredit, with a message for the NR-Alien step and for each
    ''' nonzero other income; a zero other income adds nothing and logs nothing.
    ''' </summary>
    Protected Overrides Sub OtherPreTaxCreditDesc(ByVal TheTax As alteviaTax)
        Dim msg As String = ""
        Dim savedEarnings As Double

        With TheTax
            Dim maritalCode As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            If maritalCode.Code = "N" Then 'status = NR Alien
                savedEarnings = .TaxableEarnings

                ' As in OtherPreTaxCredit, the adjustment comes first and the other-income loop
                ' below runs for every status.
                .TaxableEarnings += NRAWageAdjustment
                msg = String.Format("For NR-Alien: adding {0:C} to adjusted earnings of {1:C} to get total taxable earnings of {2:C}.", NRAWageAdjustment, savedEarnings, .TaxableEarnings)
                .CalcDesc.Add(msg)
            End If
            For i As Integer = 0 To .TaxDescription.UIPrompts.Count - 1
                Dim p As alteviaPrompt = .TaxDescription.UIPrompts.Item(i)
                If p.Type = pbPromptType.LineItem Then
                    If p.Desc = "Other Inc(4a)" Then
                        Dim val As Double = .PromptValues(i)
                        If val <> 0 Then
                            savedEarnings = .TaxableEarnings
                            .TaxableEarnings += val
                            msg = String.Format("Other Income income of {0:C} added to {1:C} is {2:C}", val, savedEarnings, .TaxableEarnings)
                            .CalcDesc.Add(msg)
                        End If
                    End If
                End If
            Next
        End With

    End Sub

    ''' <summary>
    ''' Subtracts the dependent credit held in PromptValues(1) and floors at zero; tax of 300 with a
    ''' credit of 500 gives 0, not -200. A negative prompt value raises the tax.
    ''' </summary>
    Protected Overrides Sub OtherPostTaxAdjustment(ByVal TheTax As alteviaTax)
        With TheTax
            Dim dependentCredit As Double = 0
            dependentCredit = .PromptValues(1)
            .Tax -= dependentCredit
            If .Tax < 0 Then .Tax = 0
        End With
    End Sub
    ''' <summary>
    ''' Same arithmetic as OtherPostTaxAdjustment; the message uses the tax saved before the
    ''' subtraction and is written only for a nonzero credit.
    ''' </summary>
    Protected Overrides Sub OtherPostTaxAdjustmentDesc(ByVal TheTax As alteviaTax)
        With TheTax
            Dim dependentCredit As Double = 0
            Dim msg As String
            Dim savedTax As Double = .Tax
            dependentCredit = .PromptValues(1)
            .Tax -= dependentCredit
            If .Tax < 0 Then .Tax = 0
            If dependentCredit <> 0 Then
                msg = String.Format("Tax of {0:C} reduced by dependent credit of {1:C} is {2:C}.", savedTax, dependentCredit, .Tax)
                .CalcDesc.Add(msg)
            End If
        End With
    End Sub

#Region " New Props "
    ''' <summary>
    ''' Exposes the constants through IFedTaxObj so callers can read rates and limits without going
    ''' through the tables.
    ''' </summary>
    Public ReadOnly Property FedMarriedStdDed As Double Implements IFedTaxObj.FedMarriedStdDed
        Get
            Return mFedStdDeductionM
        End Get
    End Property

    Public ReadOnly Property FedMCRate As Double Implements pbInterfaces2.IFedTaxObj.FedMCRate
        Get
            Return mFedMCRate
        End Get
    End Property

    Public ReadOnly Property FedSingleStdDed As Double Implements pbInterfaces2.IFedTaxObj.FedSingleStdDed
        Get
            Return mFedStdDeductionS
        End Get
    End Property

    Public ReadOnly Property FedSSMaxWages As Double Implements pbInterfaces2.IFedTaxObj.FedSSMaxWages
        Get
            Return mMaxSSWages
        End Get
    End Property

    Public ReadOnly Property FedSSRate As Double Implements pbInterfaces2.IFedTaxObj.FedSSRate
        Get
            Return mFedSSRate
        End Get
    End Property

    Public ReadOnly Property Plan401kContributionLimit As Double Implements pbInterfaces2.IFedTaxObj.Plan401kContributionLimit
        Get
            Return mMaxFedEmp401Amt
        End Get
    End Property
    ''' <summary>
    ''' Equals FedSSMaxWages × FedSSRate (176,100 × 0.062).
    ''' </summary>
    Public ReadOnly Property FedMaxSSTax As Double Implements pbInterfaces2.IFedTaxObj.FedMaxSSTax
        Get
            Return mMaxSSTax
        End Get
    End Property
    Public ReadOnly Property AEICMaxWageM As Double Implements pbInterfaces2.IFedTaxObj.AEICMaxWageM
        Get
            Return mAEICMaxWageM
        End Get
    End Property

    Public ReadOnly Property AEICMaxWageS As Double Implements pbInterfaces2.IFedTaxObj.AEICMaxWageS
        Get
            Return mAEICMaxWageS
        End Get
    End Property

    ''' <summary>
    ''' Same constant as the start of the S2 table's 10% bracket.
    ''' </summary>
    Public ReadOnly Property Plan401kCatchUpContributionLimit As Double Implements pbInterfaces2.IFedTaxObj.Plan401kCatchUpContributionLimit
        Get
            Return mPlan401kCatchUpContributionLimit
        End Get
    End Property
#End Region
#Region " taxes Props "
    ''' <summary>
    ''' Index 2 is Medicare and index 1 below is Social Security only while mEmpTaxes follows the
    ''' order W/H, SS, MC, MCST that Init gives mEmpTaxDecs.
    ''' </summary>
    Public ReadOnly Property FedMCTax As Double Implements pbInterfaces2.IFedTaxObj.FedMCTax
        Get
            Return mEmpTaxes(2).Tax
        End Get
    End Property

    Public ReadOnly Property FedSSTax As Double Implements pbInterfaces2.IFedTaxObj.FedSSTax
        Get
            Return mEmpTaxes(1).Tax
        End Get
    End Property
#End Region
End Class
