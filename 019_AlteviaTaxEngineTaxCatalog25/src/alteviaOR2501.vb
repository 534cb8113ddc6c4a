' Sets up and computes Oregon payroll taxes for one employee. A shared constructor builds the
' setup once: a withholding definition with single and married bracket tables and its UI prompts,
' and three other employee taxes (an hourly WBF charge, a flat-rate transit tax and a capped
' paid-leave tax). Each instance hands that shared setup to the base class fields. The overrides
' change steps of the base withholding calculation: the standard deduction, a capped subtraction
' of federal withholding, switching a single filer with more than 2 exemptions to the married
' table, a flat amount for low annual wages and a per-allowance credit. Each step has a Desc twin
' that repeats the arithmetic and adds explanation lines to CalcDesc, and Option Compare Text
' makes the status and short-name string tests case-insensitive.
Option Compare Text
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2
Partial Public NotInheritable Class alteviaOR2501
    Inherits Altevia.TaxEngine.TaxObjects.alteviaTaxObject

    ''' <summary>
    ''' These shared fields are set once by Init and copied into the base fields by every instance
    ''' constructor.
    ''' </summary>
    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    ''' <summary>
    ''' Employee tax descriptions in the order InitWH and InitOtherTaxes add them: W/H, WBF, transit
    ''' tax, paid leave.
    ''' </summary>
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    Private Shared mFedTaxAmtsNeeded As Boolean
    ''' <summary>
    ''' Value of one allowance; the Exemptions prompt's AssocValue, the flat amount TaxCalc adds
    ''' when annual wages are 50,000 or less, and the per-exemption credit in PostTaxCredits.
    ''' </summary>
    Private Const mStdAllow As Double = 256
    ''' <summary>
    ''' Top of the federal withholding credit in OtherPreTaxCredit; the phase-out steps below it
    ''' drop by 1,700 each (6,800, 5,100, 3,400, 1,700, then 0).
    ''' </summary>
    Private Const mFedMaxCredit As Double = 8500.0 '2016
    ''' <summary>
    ''' Single standard deduction, half of the married one (2835 × 2 = 5670); both are stored as the
    ''' Value of the S and M pick-list entries.
    ''' </summary>
    Private Const mStdExemptS As Double = 2835.0 '2017
    Private Const mStdExemptM As Double = 5670.0 '2017
    Private Const mStateTransitTaxRate As Double = 0.001
    ''' <summary>
    ''' Paid-leave wage base; the max tax below is this base times the rate: 176,100 × 0.006 =
    ''' 1,056.60.
    ''' </summary>
    Private Const mMaxFplwages As Double = 176100.0
    Private Const mFplRate As Double = 0.006
    Private Const mMaxFplTax As Double = 1056.6

    ''' <summary>
    ''' A shared constructor runs once, before the first use of the class, so the shared setup
    ''' exists before any instance constructor copies it.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub
    ''' <summary>
    ''' Sets the identity and rates before InitWH runs, because InitWH reads mDeftSupRate for the
    ''' definition's default rate and the Flat % prompt.
    ''' </summary>
    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.pbOR
        mTaxObjName = "Oregon"
        mEffectiveDate = DateChange.ChangeDate("1-1-2025")
        mImplementationDate = DateChange.ChangeDate("1-1-2025")
        ' The default flat rate is the top bracket rate of the W/H tables.
        mDeftSupRate = 0.099
        mBonusRate = 0.099
        mBonusRateTip = ""
        ' OtherPreTaxCredit subtracts the federal W/H, so the federal amounts are needed.
        mFedTaxAmtsNeeded = True
        ' InitWH reads mDeftSupRate and adds W/H first, ahead of WBF, transit tax and paid leave.
        InitWH()
        InitOtherTaxes()
    End Sub
    ''' <summary>
    ''' Builds the withholding definition, its two bracket tables and the four prompts (status,
    ''' exemptions, flat %, added W/H). The calc methods read PromptValues(1) as the exemption
    ''' count, which matches the Exemptions prompt being the second prompt added.
    ''' </summary>
    Private Shared Sub InitWH()
        Dim xPrompt As alteviaPrompt
        Dim xMaritalPrompt As alteviaPrompt
        Dim xPickList As alteviaPickList
        Dim xTable As alteviaTaxBracket
        Dim xTaxTable As alteviaTaxTable
        Dim xTaxDef As New alteviaTaxDefinition()

        xTaxDef.TaxRateType = pbTaxRateType.GraduatedStandardDeduction
        xTaxDef.Name = "W/H"
        xTaxDef.ReqWholeDollarRound = False
        xTaxDef.DeftRate = mDeftSupRate '2016
        ' Withholding treats the 125, 125-A, 401K and 457 pre-tax plans as recognized; the other
        ' taxes below recognize only the 125 plan, or none beyond what the recognizer is built
        ' with.
        xTaxDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
        xTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType._125) = True
        xTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType._125_A) = True
        xTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType._401K) = True
        xTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType._457) = True
        ' The table keys "S" and "M" match the pick-list codes, so SelectedStatus picks the table;
        ' TaxCalc relies on this when it sets the status to "M" for a single filer.
        xTaxTable = xTaxDef.TaxTables.Add("S")

        'Nov 2017
        xTable = xTaxTable.Add(125000.0, 10627.5, 0.099)        '2017 Chaptered
        ' Each row gives a threshold, the tax owed at that threshold and the rate above it, added
        ' from the highest threshold down. The bases add up: 209 + (11,100 − 4,400) × 0.0675 =
        ' 661.25, and 661.25 + (125,000 − 11,100) × 0.0875 = 10,627.50.
        xTable = xTaxTable.Add(11100.0, 661.25, 0.0875)
        xTable = xTaxTable.Add(4400.0, 209.0, 0.0675)
        xTable = xTaxTable.Add(0.0, 0.0, 0.0475)

        'Nov 2017
        xTaxTable = xTaxDef.TaxTables.Add("M")
        ' Every married threshold and base is exactly twice the single one, for example 22,200 and
        ' 1,322.50 against 11,100 and 661.25.
        xTable = xTaxTable.Add(250000.0, 21255.0, 0.099)        '2017 Chaptered
        xTable = xTaxTable.Add(22200.0, 1322.5, 0.0875)
        xTable = xTaxTable.Add(8800.0, 418.0, 0.0675)
        xTable = xTaxTable.Add(0.0, 0.0, 0.0475)


        'WWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWW
        'Withholding table
        'WWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWW
        Dim xTaxDescription As New alteviaTaxDescription()
        xTaxDescription.ExcludeCode = pbExclude.NoTax
        xTaxDescription.ShortName = "W/H"
        mEmpTaxDecs.Add(xTaxDescription)

        xTaxDescription.LongName = "Withholding Tax"
        xTaxDescription.TaxDefinitions = New alteviaTaxDefinitions
        xTaxDescription.TaxType = pbTaxType.pbWhTax
        xTaxDescription.TaxDefinitions.Add(xTaxDef)

        '/////////////////////////////////////////////////
        'Marital status prompt
        '/////////////////////////////////////////////////

        xPickList = New alteviaPickList()
        ' The third argument is the standard deduction that StandardExemption reads back as the
        ' entry's Value; the L and X entries are given none.
        xPickList.Add("S", "Single", mStdExemptS, "S")
        xPickList.Add("M", "Married", mStdExemptM, "M")
        xPickList.Add("L", "L-Flat %")
        xPickList.Add("X", "Exempt")

        xMaritalPrompt = New alteviaPrompt
        xMaritalPrompt.PickList = xPickList
        xMaritalPrompt.Desc = "Status"
        xMaritalPrompt.Type = pbPromptType.PickList
        xMaritalPrompt.ValueType = pbPromptValueType.PickList
        xMaritalPrompt.DeftValue = "M"
        xTaxDescription.UIPrompts.Add(xMaritalPrompt)

        ' The exemption count depends on the status prompt and lists X and L as its dependent
        ' values; PromptValues(1) holds the count that StandardExemption, TaxCalc and
        ' PostTaxCredits test.
        xPrompt = New alteviaPrompt
        xPrompt.Desc = "Exemptions"
        xPrompt.Type = pbPromptType.NonValued
        xPrompt.SubType = pbPromptSubType.Exemption
        xPrompt.ValueType = pbPromptValueType.Integer
        xPrompt.DeftValue = 0
        ' Ties each exemption to the 256 allowance value used by PostTaxCredits.
        xPrompt.AssocValue = mStdAllow
        xPrompt.PromptWhen = pbPromptWhen.UseValue
        xPrompt.DependentsOnPrompt = xMaritalPrompt
        xPrompt.DependentsOnValuesArray = New ArrayList(2)
        xPrompt.DependentsOnValuesArray.Add("X") 'Exempt
        xPrompt.DependentsOnValuesArray.Add("L") 'L percent
        xTaxDescription.UIPrompts.Add(xPrompt)

        ' The Flat % prompt depends only on status L and defaults to the same 0.099 rate as the
        ' definition's default.
        xPrompt = New alteviaPrompt
        xPrompt.Desc = "Flat %"
        xPrompt.Type = pbPromptType.Valued
        xPrompt.ValueType = pbPromptValueType.Percent
        xPrompt.DeftValue = mDeftSupRate
        xPrompt.PromptWhen = pbPromptWhen.UsePercent
        xPrompt.DependentsOnPrompt = xMaritalPrompt
        xPrompt.DependentsOnValuesArray = New ArrayList(1)
        xPrompt.DependentsOnValuesArray.Add("L") 'L percent
        xTaxDescription.UIPrompts.Add(xPrompt)

        xPrompt = New alteviaPrompt
        xPrompt.Desc = "Added W/H"
        xPrompt.Type = pbPromptType.pbAddedWh
        xPrompt.ValueType = pbPromptValueType.Amount
        xPrompt.DeftValue = 0
        xTaxDescription.UIPrompts.Add(xPrompt)
    End Sub

    ''' <summary>
    ''' Adds the three non-withholding employee taxes after W/H, each with its own definition,
    ''' description and rate prompt. Each is typed as an other-entity tax with its own exclusion
    ''' code.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()
        Dim xPrompt As alteviaPrompt
        Dim xTable As alteviaTaxTable
        Dim xTaxDef As New alteviaTaxDefinition

        'WBF TAX *********************************************
        xTaxDef.Name = "WBF" '************************************
        ' The WBF table is a single all-zero row; CalcEmployeeOtherTax below computes WBF from the
        ' hours and rate prompts instead of from a table.
        xTaxDef.PreTaxRec = New alteviaPreTaxRecognizer(False)
        xTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType._125) = True
        xTaxDef.TaxRateType = pbTaxRateType.StaticRate 'Not annualized
        xTable = xTaxDef.TaxTables.Add("")
        xTable.Add(0.0, 0.0, 0.0) '<-Live???????????

        Dim xTaxDescription As New alteviaTaxDescription

        xTaxDescription.ExcludeCode = pbExclude.WorkerBenefit
        xTaxDescription.ShortName = "WBF"
        xTaxDescription.LongName = "Workers Benefit Fund"
        xTaxDescription.TaxDefinitions = New alteviaTaxDefinitions
        xTaxDescription.TaxDefinitions.Add(xTaxDef)
        xTaxDescription.TaxType = pbTaxType.pbOtherEntityTax
        mEmpTaxDecs.Add(xTaxDescription)

        '/////////////////////////////////////////////////
        'WBF Hours prompt
        '/////////////////////////////////////////////////
        xPrompt = New alteviaPrompt
        xPrompt.Desc = "WBF Hours"
        xPrompt.Type = pbPromptType.ValuedMemo
        xPrompt.ValueType = pbPromptValueType.Hours
        xPrompt.DeftValue = 0
        xTaxDescription.UIPrompts.Add(xPrompt)

        '/////////////////////////////////////////////////
        'WBF Rate prompt
        '/////////////////////////////////////////////////
        xPrompt = New alteviaPrompt
        xPrompt.Desc = "WBF Rate(%)"
        xPrompt.Type = pbPromptType.pbRate
        xPrompt.ValueType = pbPromptValueType.Percent
        ' Default WBF rate; CalcEmployeeOtherTax multiplies it by the hours prompt.
        xPrompt.DeftValue = 0.01 '09052017 PL
        xTaxDescription.UIPrompts.Add(xPrompt)

        'State transit tax ********************************************
        xTaxDef = New alteviaTaxDefinition()

        ' Transit tax is a flat rate; the same 0.001 goes into the table row and the prompt
        ' default.
        xTaxDef.Name = "STT"
        xTaxDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
        xTaxDef.TaxRateType = pbTaxRateType.pbFlatRateTax
        xTable = xTaxDef.TaxTables.Add("STT")
        xTable.Add(0.0, 0.0, mStateTransitTaxRate)

        xTaxDescription = New alteviaTaxDescription

        xTaxDescription.ExcludeCode = pbExclude.StateTransit
        xTaxDescription.ShortName = "TransTx"
        xTaxDescription.LongName = "State Transit Tax"
        xTaxDescription.TaxDefinitions = New alteviaTaxDefinitions
        xTaxDescription.TaxDefinitions.Add(xTaxDef)
        xTaxDescription.TaxType = pbTaxType.pbOtherEntityTax
        mEmpTaxDecs.Add(xTaxDescription)

        '/////////////////////////////////////////////////
        'STT Rate prompt
        '/////////////////////////////////////////////////
        xPrompt = New alteviaPrompt
        xPrompt.Desc = "STT Rate(%)"
        xPrompt.Type = pbPromptType.pbRate
        xPrompt.ValueType = pbPromptValueType.Percent
        xPrompt.DeftValue = mStateTransitTaxRate
        xTaxDescription.UIPrompts.Add(xPrompt)

        'PFL *************************************************
        xTaxDef = New alteviaTaxDefinition
        xTaxDef.Name = "PL"
        xTaxDef.PreTaxRec = New alteviaPreTaxRecognizer(False)
        xTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType._125) = True
        ' Paid leave uses a capped rate: the first row holds the wage base and the maximum tax,
        ' the second row the 0.006 rate from zero.
        xTaxDef.TaxRateType = pbTaxRateType.pbTaxWithMax
        xTable = xTaxDef.TaxTables.Add("PL")
        xTable.Add(mMaxFplwages, mMaxFplTax, 0.0) '<-Live???????????
        xTable.Add(0.0, 0.0, mFplRate)

        xTaxDescription = New alteviaTaxDescription

        xTaxDescription.ExcludeCode = pbExclude.PFML
        xTaxDescription.ShortName = "Pd Leave"
        xTaxDescription.LongName = "Paid Leave"
        xTaxDescription.TaxDefinitions = New alteviaTaxDefinitions
        xTaxDescription.TaxDefinitions.Add(xTaxDef)
        xTaxDescription.TaxType = pbTaxType.pbOtherEntityTax
        mEmpTaxDecs.Add(xTaxDescription)

        '/////////////////////////////////////////////////
        'FPL Rate prompt
        '/////////////////////////////////////////////////
        xPrompt = New alteviaPrompt
        xPrompt.Desc = "PL Rate(%)"
        xPrompt.Type = pbPromptType.pbRate
        xPrompt.ValueType = pbPromptValueType.Percent
        xPrompt.DeftValue = mFplRate '09052017 PL
        xTaxDescription.UIPrompts.Add(xPrompt)
    End Sub

    ''' <summary>
    ''' Copies the shared setup into the base fields and sets the guide and W-4 titles. InitEmpTaxes
    ''' and InitEmperTaxes are called last, after every base field is assigned.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo
        MyBase.mImplementationDate = mImplementationDate
        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate
        ' The base fields get the same shared description collections that Init filled.
        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs
        MyBase.mDeftSupRate = mDeftSupRate
        MyBase.mBonusRate = mBonusRate
        MyBase.mBonusRateTip = mBonusRateTip
        MyBase.mFedTaxAmtsNeeded = mFedTaxAmtsNeeded
        mTaxGuideLink = "http://www.oregon.gov/DOR/forms/FormsPubs/withholding-tax-formulas_206-436_2018.pdf"
        mTaxGuideName = "W/H Formulas"
        mW4Name = "W-4"
        mW4Link = "https://www.oregon.gov/DOR/forms/FormsPubs/form-or-W-4_101-402_2020.pdf"
        InitEmpTaxes()
        InitEmperTaxes()
    End Sub
    'Added on 2012-Sep-28
    Protected Overrides Sub CalcEmployeeOtherTax(ByVal TheTax As alteviaTax)
        ' Only the WBF tax is computed here; every other short name goes to the base class
        ' unchanged.
        If (TheTax.TaxDescription.ShortName <> "WBF") Then
            '//////////////////////////////////////////////////
            MyBase.CalcEmployeeOtherTax(TheTax)
            Return
        End If
        '// CalcEmployeeOtherTax //
        If mDescCalc Then
            CalcEmployeeOtherTaxDesc(TheTax)
            Return 'Line added 2017-Apr-6
        End If

        Dim xNumOfOtherHrs As Double
        Dim xDeftRate As Double

        With TheTax
            .CalcDesc.Clear()
            ' A locked tax keeps its stored amount; only the description list is cleared.
            If .Locked Then
                Return
            End If

            ' Prompt 0 is WBF Hours and prompt 1 is the WBF rate, in the order InitOtherTaxes adds
            ' them. For example, 40 hours × 0.01 = 0.40, rounded to cents with midpoints away from
            ' zero.
            xNumOfOtherHrs = CDbl(.PromptValues(0))
            xDeftRate = CDbl(.PromptValues(1))
            .Tax = System.Math.Round(xNumOfOtherHrs * xDeftRate, 2, MidpointRounding.AwayFromZero)
        End With
    End Sub
    ''' <summary>
    ''' Computes WBF the same way as CalcEmployeeOtherTax and adds a header line, a locked-amount
    ''' line or a result line. The result line is written only when the tax is non-zero.
    ''' </summary>
    Protected Overrides Sub CalcEmployeeOtherTaxDesc(ByVal TheTax As alteviaTax)
        If (TheTax.TaxDescription.ShortName <> "WBF") Then
            '//////////////////////////////////////////////////
            MyBase.CalcEmployeeOtherTaxDesc(TheTax)
            Return
        End If
        Dim xDesc As String = ""
        Dim xNumOfOtherHrs As Double
        Dim xDeftRate As Double

        With TheTax
            .CalcDesc.Clear()
            xDesc = mTaxObjName + ": " + .TaxDescription.LongName
            .CalcDesc.Add(xDesc)

            If .Locked Then
                xDesc = String.Format("Tax is locked at {0:C}", .Tax)
                .CalcDesc.Add(xDesc)
                Return
            End If

            xNumOfOtherHrs = CDbl(.PromptValues(0))
            xDeftRate = CDbl(.PromptValues(1))
            .Tax = System.Math.Round(xNumOfOtherHrs * xDeftRate, 2, MidpointRounding.AwayFromZero)

            If (.Tax <> 0.0) Then
                xDesc = String.Format("WBF of {0} hours at a rate of {1:C} per hour is {2:C}", xNumOfOtherHrs.ToString, (xDeftRate * 100).ToString, .Tax)
                .CalcDesc.Add(xDesc)
            End If

        End With
    End Sub
    ''' <summary>
    ''' Subtracts the standard deduction stored as the Value of the chosen status entry. A single
    ''' filer claiming more than 2 exemptions gets the married amount: 5,670 instead of 2,835.
    ''' </summary>
    Protected Overrides Sub StandardExemption(ByVal TheTax As alteviaTax)
        '+++++++++++++++++++++++++++++++++++++++
        With TheTax
            ' This first lookup is replaced in both branches below, so the If alone decides which
            ' entry is used.
            Dim xStdExemption As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            Dim xExemption As Double = CDbl(.PromptValues(1))

            If .SelectedStatus = "S" AndAlso xExemption > 2 Then
                xStdExemption = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item("M") '2016
            Else
                xStdExemption = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            End If

            .TaxableEarnings -= xStdExemption.Value
        End With
    End Sub

    ''' <summary>
    ''' Makes the same deduction as StandardExemption and explains it. The switch to the married
    ''' amount is always reported, while the reduction line is added only when the deduction is
    ''' non-zero, so statuses without a stored deduction add nothing.
    ''' </summary>
    Protected Overrides Sub StandardExemptionDesc(ByVal TheTax As alteviaTax)
        '+++++++++++++++++++++++++++++++++++++++
        With TheTax
            Dim xDesc As String

            Dim xStdExemption As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            Dim xExemption As Double = CDbl(.PromptValues(1))

            If .SelectedStatus = "S" AndAlso xExemption > 2 Then
                Dim xWrong As Double = xStdExemption.Value
                xStdExemption = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item("M") '2016
                xDesc = String.Format("Single claiming more then 2 exemptions, changing standard deduction from {0:C} to {1:C}", xWrong, xStdExemption.Value)
                .CalcDesc.Add(xDesc)
            Else
                xStdExemption = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            End If

            If xStdExemption.Value <> 0 Then
                Dim xTaxableEarningsBefore As Double = .TaxableEarnings
                .TaxableEarnings -= xStdExemption.Value
                xDesc = String.Format("{0:N2} reduced by standard deduction of {1:N2} is {2:C}", xTaxableEarningsBefore, xStdExemption.Value, .TaxableEarnings)
                .CalcDesc.Add(xDesc)
            End If

        End With
    End Sub
    ''' <summary>
    ''' Lowers taxable earnings by the federal withholding, prorated to this state, annualized and
    ''' capped. The cap phases from 8,500 down to 0 as taxable earnings rise above 125,000 (single)
    ''' or 250,000 (married).
    ''' </summary>
    Protected Overrides Sub OtherPreTaxCredit(ByVal TheTax As alteviaTax)
        Const ITEMIZE_BREAKPOINT As Double = 125000.0 'Set 2015/Dec
        Const ITEMIZE_BREAKPOINTM As Double = 250000.0
        ' //OtherPreTaxCredit //
        Dim xMaxCredit As Double = mFedMaxCredit
        With TheTax
            Dim xStdExemption As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            Dim xExemption As Double = CDbl(.PromptValues(1))

            Dim xFedTaxAmount As Double
            ' GetTotalEarnings with NONE gives all wages and with this tax object's id gives the
            ' wages allocated here. For example, 30,000 of 60,000 gives a proration of 0.5; if all
            ' wages are zero the proration stays 1.
            Dim xWagesTotal As Double = mEarningsWrapper.GetTotalEarnings(pbTaxObjId.NONE)
            Dim xWagesAllocated As Double = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
            Dim xAllocationPercentage As Double = 1.0

            If xWagesTotal <> 0 Then
                xAllocationPercentage = (xWagesAllocated / xWagesTotal)
            End If

            ' The federal amount comes from the first employee tax of the federal object, which is
            ' why mFedTaxAmtsNeeded is set in Init. A negative amount is made positive before it
            ' is prorated.
            xFedTaxAmount = mFedTaxObj.EmployeeTaxes(0).Tax

            If xFedTaxAmount < 0 Then
                xFedTaxAmount = -1 * xFedTaxAmount
            End If

            xFedTaxAmount = Annualize(xFedTaxAmount * xAllocationPercentage)

            ' Only S and M change the cap; any other status code keeps the full 8,500.
            Select Case xStdExemption.Code
                Case "S"

                    ' Single steps go by 5,000. For example, taxable earnings of 132,000 are under
                    ' 135,000, so the cap is 5,100.
                    Select Case .TaxableEarnings
                    Case Is < ITEMIZE_BREAKPOINT
                        xMaxCredit = mFedMaxCredit
                    Case Is < 130000.0
                        xMaxCredit = 6800.0
                    Case Is < 135000.0
                        xMaxCredit = 5100.0
                    Case Is < 140000.0
                        xMaxCredit = 3400.0
                    Case Is < 145000.0
                        xMaxCredit = 1700.0
                    Case Else
                        xMaxCredit = 0.0
                    End Select

                Case "M"
                    ' Married steps are twice as wide, 10,000 each. For example, 255,000 is under
                    ' 260,000, so the cap is 6,800.
                    Select Case .TaxableEarnings
                    Case Is < ITEMIZE_BREAKPOINTM
                        xMaxCredit = mFedMaxCredit
                    Case Is < 260000.0
                        xMaxCredit = 6800.0
                    Case Is < 270000.0
                        xMaxCredit = 5100.0
                    Case Is < 280000.0
                        xMaxCredit = 3400.0
                    Case Is < 290000.0
                        xMaxCredit = 1700.0
                    Case Else
                        xMaxCredit = 0.0
                    End Select
            End Select

            ' The smaller of the annualized federal amount and the cap is subtracted. For example,
            ' 9,200 against a cap of 8,500 subtracts 8,500.
            If xFedTaxAmount > xMaxCredit Then xFedTaxAmount = xMaxCredit
            .TaxableEarnings -= xFedTaxAmount
        End With
    End Sub
    ''' <summary>
    ''' Explains the federal withholding subtraction step by step, with the same proration and
    ''' phase-out as OtherPreTaxCredit. It returns with no lines when the federal amount is zero,
    ''' and rounds the prorated amount to cents before annualizing it.
    ''' </summary>
    Protected Overrides Sub OtherPreTaxCreditDesc(ByVal TheTax As alteviaTax)
        '++++++++++++++++++++++++++++++++++++++++
        Const ITEMIZE_BREAKPOINT As Double = 125000.0
        Const ITEMIZE_BREAKPOINTM As Double = 250000.0
        ' //OtherPreTaxCredit //
        Dim xDesc As String = ""
        Dim xMaxCredit As Double = mFedMaxCredit
        With TheTax
            Dim xStdExemption As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)

            Dim xFedTaxAmount, xTaxWeek As Double
            Dim xWagesTotal As Double = mEarningsWrapper.GetTotalEarnings(pbTaxObjId.NONE)
            Dim xWagesAllocated As Double = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
            Dim xAllocationPercentage As Double = 1

            If xWagesTotal <> 0 Then
                xAllocationPercentage = (xWagesAllocated / xWagesTotal)
            End If

            xFedTaxAmount = mFedTaxObj.EmployeeTaxes(0).Tax
            If xFedTaxAmount = 0 Then Return

            If xFedTaxAmount < 0 Then xFedTaxAmount = -1 * xFedTaxAmount
            xTaxWeek = System.Math.Round(xFedTaxAmount * xAllocationPercentage, 2, MidpointRounding.AwayFromZero)

            ' The proration line appears only when part of the wages is allocated elsewhere.
            If xAllocationPercentage <> 1 Then
                xDesc = String.Format("Prorated ({0:F}%) of Federal W/H of {1:C} is {2:C}", _
                xAllocationPercentage * 100, xFedTaxAmount, xTaxWeek)
                .CalcDesc.Add(xDesc)
            End If

            xFedTaxAmount = Annualize(xTaxWeek)

            Select Case xStdExemption.Code
                Case "S"
                    Select Case .TaxableEarnings
                    Case Is < ITEMIZE_BREAKPOINT
                        xMaxCredit = mFedMaxCredit
                    Case Is < 130000.0
                        xMaxCredit = 6800.0
                    Case Is < 135000.0
                        xMaxCredit = 5100.0
                    Case Is < 140000.0
                        xMaxCredit = 3400.0
                    Case Is < 145000.0
                        xMaxCredit = 1700.0
                    Case Else
                        xMaxCredit = 0.0
                    End Select
                    If xMaxCredit <> mFedMaxCredit Then
                        xDesc = String.Format("Earnings of $125,000 or more reduces maximum allowable annual Federal W/H credit to {0:C}", xMaxCredit)
                        .CalcDesc.Add(xDesc)
                    End If

                Case "M"
                    Select Case .TaxableEarnings
                    Case Is < ITEMIZE_BREAKPOINTM
                        xMaxCredit = mFedMaxCredit
                    Case Is < 260000.0
                        xMaxCredit = 6800.0
                    Case Is < 270000.0
                        xMaxCredit = 5100.0
                    Case Is < 280000.0
                        xMaxCredit = 3400.0
                    Case Is < 290000.0
                        xMaxCredit = 1700.0
                    Case Else
                        xMaxCredit = 0.0
                    End Select
                    If xMaxCredit <> mFedMaxCredit Then
                        xDesc = String.Format("Earnings of $250,000 or more reduces maximum allowable annual Federal W/H credit to {0:C}", xMaxCredit)
                        .CalcDesc.Add(xDesc)
                    End If
            End Select

            If xFedTaxAmount > xMaxCredit Then
                xDesc = String.Format("Annualized Federal W/H reduced to maximum of {0:C}", xMaxCredit)
                xFedTaxAmount = xMaxCredit
            Else
                xDesc = String.Format("Federal witholding of {0:C} annualized is {1:C}", xTaxWeek, xFedTaxAmount)
            End If

            .CalcDesc.Add(xDesc)
            ' Taxable earnings are reduced, and the reduction line is written, only when the
            ' capped amount is positive.
            If xFedTaxAmount > 0 Then
                xTaxWeek = .TaxableEarnings
                .TaxableEarnings -= xFedTaxAmount
                xDesc = String.Format("{0:C} reduced by {1:C} is {2:C}", xTaxWeek, xFedTaxAmount, .TaxableEarnings)
                .CalcDesc.Add(xDesc)
            End If
        End With
    End Sub
    '/////////////////////////////////////////////
    'Added 2014-Jan per House Bill 2005
    '/////////////////////////////////////////////
    Protected Overrides Sub TaxCalc(ByVal TheTax As alteviaTax)
        '//////////////////////////////////////////
        With TheTax
            ' A single filer with more than 2 exemptions is computed on the married table. The
            ' status is set back to "S" afterwards, so later steps and pick-list lookups still see
            ' the filer's own status.
            Dim xExemption As Double = CDbl(.PromptValues(1))

            If .SelectedStatus = "S" AndAlso xExemption > 2 Then
                .SelectedStatus = "M"
                MyBase.TaxCalc(TheTax)
                .SelectedStatus = "S"
            Else
                MyBase.TaxCalc(TheTax)
            End If

            ' The 256 amount is added only when annualized taxable earnings are 50,000 or less and
            ' the taxable earnings left after the base calculation are positive. For example,
            ' annual wages of 40,000 with a positive balance raise the tax by 256.
            If Annualize(GetTaxableEarnings(TheTax, .SelectedDefinition, False)) > 50000 Then
                Return
            End If
            If .TaxableEarnings <= 0.0 Then
                Return
            End If

            .Tax += mStdAllow
        End With
    End Sub
    '/////////////////////////////////////////////
    'Added 2014-Jan per House Bill 2005
    '/////////////////////////////////////////////
    Protected Overrides Sub TaxCalcDesc(ByVal TheTax As alteviaTax)
        ' Does the same table switch and 50,000 test as TaxCalc, and writes a line for the switch
        ' and for the added amount.
        Dim xDesc As String = ""
        Dim xWasTax As Double
        '//////////////////////////////////////////
        With TheTax
            Dim xExemption As Double = CDbl(.PromptValues(1))

            If .SelectedStatus = "S" AndAlso xExemption > 2 Then
                xDesc = "Single claiming more then 2 exemptions, switch to married tax table"
                .CalcDesc.Add(xDesc)
                .SelectedStatus = "M"
                MyBase.TaxCalcDesc(TheTax)
                .SelectedStatus = "S"
            Else
                MyBase.TaxCalcDesc(TheTax)
            End If

            If Annualize(GetTaxableEarnings(TheTax, .SelectedDefinition, False)) > 50000 Then
                Return
            End If
            If .TaxableEarnings <= 0.0 Then
                Return
            End If

            xWasTax = .Tax
            .Tax += mStdAllow
            xDesc = String.Format("Annual wages are $50,000 or less: Tax increased by {0:C}; from {1:C} to {2:C}", _
            mStdAllow, xWasTax, .Tax)
            .CalcDesc.Add(xDesc)
        End With
    End Sub
    '++++++++++++++++++++++++++++++++++++++++++++++++
    Protected Overrides Sub PostTaxCredits(ByVal TheTax As alteviaTax)
        ' Gives a credit of 256 for each exemption, computed on annualized taxable earnings under
        ' the same NoTax exclusion code as the W/H description. There is no credit with zero
        ' exemptions, for single above 100,000 or for married above 200,000. For example, 3
        ' exemptions take 768 off a tax of 500, and the result is floored at 0.
        Dim xTotalIncome As Double
        Dim xExemptions As Double
        With TheTax
            xTotalIncome = Annualize(mEarningsWrapper.TaxableEarnings( _
            mTaxObjId, pbExclude.NoTax, .SelectedDefinition.PreTaxRec))
            If xTotalIncome < 0 Then xTotalIncome = (-1 * xTotalIncome)
            xExemptions = CDbl(.PromptValues(1))
            If xExemptions = 0 Then Return
            '------------
            Dim xStdExemption As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            Select Case xStdExemption.Code
                Case "S"
                    If xTotalIncome > 100000 Then Return
                Case "M"
                    If xTotalIncome > 200000 Then Return
            End Select
            .Tax -= (xExemptions * mStdAllow)
            If .Tax < 0 Then .Tax = 0
        End With
    End Sub
    ''' <summary>
    ''' Applies the same allowance credit as PostTaxCredits. When the credit is given it writes the
    ''' before and after tax, and when the income limit cuts it off it writes a line saying the
    ''' allowance is worth nothing.
    ''' </summary>
    Protected Overrides Sub PostTaxCreditsDesc(ByVal TheTax As alteviaTax)
        Dim xDesc As String = ""
        Dim xTotalIncome As Double
        Dim xExemptions As Double
        Dim xBefore As Double
        With TheTax
            xTotalIncome = Annualize(mEarningsWrapper.TaxableEarnings( _
            mTaxObjId, pbExclude.NoTax, .SelectedDefinition.PreTaxRec))
            If xTotalIncome < 0 Then xTotalIncome = (-1 * xTotalIncome)
            xExemptions = CDbl(.PromptValues(1))
            If xExemptions = 0 Then Return
            '------------
            Dim xStdExemption As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            Select Case xStdExemption.Code
                Case "S"
                    If xTotalIncome > 100000 Then
                        xDesc = String.Format("Total wages of {0:C} for Single over $100,000; the value of an allowance is 0.00", xTotalIncome)
                        .CalcDesc.Add(xDesc)
                        Return
                    End If
                Case "M"
                    If xTotalIncome > 200000 Then
                        xDesc = String.Format("Total wages of {0:C} for Married over $200,000; the value of an allowance is 0.00", xTotalIncome)
                        .CalcDesc.Add(xDesc)
                        Return
                    End If
            End Select

            xBefore = .Tax
            .Tax -= (xExemptions * mStdAllow)
            If .Tax < 0 Then .Tax = 0
            ' The line shows the exemption count and the 256 value of one allowance; the amount
            ' after "is" is the tax after the zero floor.
            xDesc = String.Format("{0:C} reduced by {1:N0}({2}={3:N0}) is {4:C}", _
            xBefore, CDbl(.PromptValues(1)), "Allowances", mStdAllow, .Tax)
            .CalcDesc.Add(xDesc)
        End With
    End Sub


End Class
