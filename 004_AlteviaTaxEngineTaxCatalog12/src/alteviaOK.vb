' Two sealed tax objects, one named Oklahoma and one named Oregon, each effective 1-1-2012, that
' describe state withholding and let the base class run the payroll calculation. The shared
' constructor of each class runs Init once, which fills the private shared fields and builds the
' tax descriptions: definitions with bracket tables, and the UI prompts that supply each tax's
' inputs. Each instance constructor copies those shared fields into the alteviaTaxObject base and
' only then calls the base InitEmpTaxes and InitEmperTaxes. The Oregon class also overrides
' calculation hooks: a per-hour Workers Benefit Fund tax, a status-based standard deduction, a
' capped and phased-out credit for prorated federal withholding, and a married-table switch in the
' bracket calculation. Option Compare Text makes every string comparison in the file
' case-insensitive, so a status of "s" or "m" matches the "S" and "M" checks below.
Option Compare Text
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2
''' <summary>
''' Holds no per-instance data beyond the base class; all tables live in shared fields built once by
''' the shared constructor.
''' </summary>
Public NotInheritable Class alteviaOK1201
    Inherits alteviaTaxObject
    ''' <summary>
    ''' These shared fields have the same names as the base members that the instance constructor
    ''' fills with MyBase; the class's own copies are filled by Init, and the base only sees them
    ''' after that copy.
    ''' </summary>
    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    ''' <summary>
    ''' Used only as the associated value of the Exemptions prompt in InitWH.
    ''' </summary>
    Private Const mStdAllow As Double = 1000
    ''' <summary>
    ''' Runs once for the class, so the tables and prompts built below are shared by every instance.
    ''' </summary>
    Shared Sub New()
        'Shared class initialization
        'Note: these statements executed before first access to Shared properties 
        'or methods or the creation of the first instance of this class
        '
        Init()

    End Sub
    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.OK
        mTaxObjName = "Oklahoma"
        mEffectiveDate = DateChange.ChangeDate("1-1-2012")
        mImplementationDate = DateChange.ChangeDate("1-1-2012")
        ' The same rate is the W/H definition's DeftRate and the default of the Flat % prompt; the
        ' bonus rate is set equal to it.
        mDeftSupRate = 0.0525
        mBonusRate = 0.0525
        mBonusRateTip = ""
        InitWH()
        InitOtherTaxes()
    End Sub
    Private Shared Sub InitWH()
        'Build Withholding Tax definition
        Dim WHDef As New alteviaTaxDefinition
        Dim WHDesc As alteviaTaxDescription
        Dim PickList As alteviaPickList
        Dim StatusPrompt As alteviaPrompt
        Dim Prompt As alteviaPrompt
        Dim StdExempt As alteviaPrompt
        Dim TaxBrkt As alteviaTaxBracket
        Dim TaxTable As alteviaTaxTable

        With WHDef
            ' Bracket tax with whole-dollar rounding required, unlike the Oregon definition.
            .TaxRateType = pbInterfaces2.pbTaxRateType.Bracket
            .Name = "W/H"
            .ReqWholeDollarRound = True
            .DeftRate = mDeftSupRate
            .PreTaxRec = New alteviaPreTaxRecognizer(True)


            'Build Withholding tax tables
            'Single
            TaxTable = .TaxTables.Add("S")
            ' Entries are added from the highest threshold down. They fit a reading of lower
            ' bound, base amount and rate: each base equals the next-lower entry's base plus its
            ' rate times the gap, e.g. 246.5 = 171.5 + (14650 - 13150) x 0.05 and 171.5 = 79.5 +
            ' (13150 - 10850) x 0.04.
            TaxBrkt = TaxTable.Add(14650, 246.5, 0.0525)
            TaxBrkt = TaxTable.Add(13150, 171.5, 0.05)
            TaxBrkt = TaxTable.Add(10850, 79.5, 0.04)
            TaxBrkt = TaxTable.Add(9700, 45, 0.03)
            TaxBrkt = TaxTable.Add(8450, 20, 0.02)
            TaxBrkt = TaxTable.Add(6950, 5, 0.01)
            TaxBrkt = TaxTable.Add(5950, 0, 0.005)
            ' A zero entry closes the table, so amounts up to 5950 fall in a bracket with no base
            ' and no rate.
            TaxBrkt = TaxTable.Add(0, 0, 0)

            'Married
            TaxTable = .TaxTables.Add("M")
            ' The married table follows the same pattern, e.g. 395 = 255 + (26900 - 24100) x 0.05
            ' and 40 = 10 + (16900 - 13900) x 0.01.
            TaxBrkt = TaxTable.Add(26900, 395, 0.0525)
            TaxBrkt = TaxTable.Add(24100, 255, 0.05)
            TaxBrkt = TaxTable.Add(21700, 159, 0.04)
            TaxBrkt = TaxTable.Add(19400, 90, 0.03)
            TaxBrkt = TaxTable.Add(16900, 40, 0.02)
            TaxBrkt = TaxTable.Add(13900, 10, 0.01)
            TaxBrkt = TaxTable.Add(11900, 0, 0.005)
            TaxBrkt = TaxTable.Add(0, 0, 0)


        End With

        'Employee taxes
        WHDesc = New alteviaTaxDescription
        With WHDesc
            .ExcludeCode = pbExclude.EE_WH
            .ShortName = "W/H"
            ' The description is added to the employee list before its LongName, definitions and
            ' prompts are set; the With block goes on filling the same object.
            mEmpTaxDecs.Add(WHDesc)

            .LongName = "Withholding Tax"

            .TaxDefinitions = New alteviaTaxDefinitions
            .TaxType = pbTaxType.WH
            .TaxDefinitions.Add(WHDef)


            ' Add UI Prompts


            'Status Prompt
            PickList = New alteviaPickList
            ' Status codes are compared case-insensitively in this file; only S and M have tables,
            ' so L and X rely on the flat-rate and exempt handling.
            PickList.Add("S", "Single")
            PickList.Add("M", "Married")
            PickList.Add("L", "L-Flat %")
            PickList.Add("X", "Exempt")

            StatusPrompt = New alteviaPrompt
            StatusPrompt.PickList = PickList
            StatusPrompt.Desc = "Status"
            StatusPrompt.Type = pbPromptType.Status
            StatusPrompt.ValueType = pbPromptValueType.TextString
            ' A new tax starts as Married.
            StatusPrompt.DeftValue = "M"
            .UIPrompts.Add(StatusPrompt)

            'Exempt Prompt
            StdExempt = New alteviaPrompt
            StdExempt.Desc = "Exemptions"
            StdExempt.Type = pbPromptType.StdExempt
            StdExempt.SubType = pbPromptSubType.Allowance
            StdExempt.ValueType = pbPromptValueType.Number
            StdExempt.DeftValue = 0
            ' Carries mStdAllow (1000) with the Exemptions prompt; SubType Allowance marks the
            ' value as a per-exemption allowance.
            StdExempt.AssocValue = mStdAllow
            StdExempt.PromptWhen = pbPromptWhen.AfterPrompt
            ' The prompt is linked to the Status prompt with the codes X and L, and is asked after
            ' it.
            StdExempt.DependentsOnPrompt = StatusPrompt
            StdExempt.DependentsOnValuesArray = New Collections.ArrayList(2)
            StdExempt.DependentsOnValuesArray.Add("X")
            StdExempt.DependentsOnValuesArray.Add("L")
            .UIPrompts.Add(StdExempt)

            'Flat % Prompt
            Prompt = New alteviaPrompt
            Prompt.Desc = "Flat %"
            Prompt.Type = pbPromptType.FlatRate
            Prompt.ValueType = pbPromptValueType.Percentage
            ' The flat percentage defaults to the same rate as the definition's DeftRate.
            Prompt.DeftValue = mDeftSupRate
            Prompt.PromptWhen = pbPromptWhen.OnValue
            Prompt.DependentsOnPrompt = StatusPrompt
            Prompt.DependentsOnValuesArray = New Collections.ArrayList(1)
            Prompt.DependentsOnValuesArray.Add("L")
            .UIPrompts.Add(Prompt)

            'Added W/H %
            Prompt = New alteviaPrompt
            Prompt.Desc = "Added W/H"
            ' A fixed dollar amount of extra withholding, defaulting to zero.
            Prompt.Type = pbPromptType.AddedTax
            Prompt.ValueType = pbPromptValueType.DollarAmt
            Prompt.DeftValue = 0
            .UIPrompts.Add(Prompt)

        End With
    End Sub
    ''' <summary>
    ''' Builds nothing, so for this state mEmpTaxDecs holds only the W/H description and
    ''' mEmperTaxDecs stays empty.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()
    End Sub
    Friend Sub New(ByVal IsDemo As Boolean)
        'make sure we set our class to demo mode
        mIsDemo = IsDemo

        'make sure we set our shared variables for our base class
        MyBase.mImplementationDate = mImplementationDate
        ' All of these base assignments run before the two base initialization calls below;
        ' reordering them would run those calls on base fields this constructor has not yet
        ' filled.
        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate
        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs
        MyBase.mDeftSupRate = mDeftSupRate
        MyBase.mBonusRate = mBonusRate
        MyBase.mBonusRateTip = mBonusRateTip

        'Call base class - this will call the local InitEmpTaxes method
        MyBase.InitEmpTaxes()

        'Call base class - this will call the local InitEmperTaxes method
        MyBase.InitEmperTaxes()


    End Sub
End Class
''' <summary>
''' Same shape as the Oklahoma class, plus a second employee tax and overrides that change how
''' Oregon withholding is computed.
''' </summary>
Public NotInheritable Class alteviaOR1201
    Inherits alteviaTaxObject
    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    ''' <summary>
    ''' Set to True in Init and passed to the base, since OtherPreTaxCredit reads the federal tax
    ''' object's withholding.
    ''' </summary>
    Private Shared mFedTaxAmtsNeeded As Boolean
    Private Const mStdAllow As Double = 183
    ''' <summary>
    ''' The largest federal withholding amount OtherPreTaxCredit may subtract; the phase-out tables
    ''' lower it at high earnings.
    ''' </summary>
    Private Const mFedMaxCredit As Double = 6100
    ''' <summary>
    ''' Standard deductions stored as the values of the S and M picklist entries, read back by
    ''' StandardExemption.
    ''' </summary>
    Private Const mStdExemptS As Double = 2025
    Private Const mStdExemptM As Double = 4055
    Shared Sub New()
        'Shared class initialization
        'Note: these statements executed before first access to Shared properties 
        'or methods or the creation of the first instance of this class
        '
        Init()

    End Sub
    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.OR
        mTaxObjName = "Oregon"
        mEffectiveDate = DateChange.ChangeDate("1-1-2012")
        mImplementationDate = DateChange.ChangeDate("1-1-2012")
        mDeftSupRate = 0.09
        mBonusRate = 0.09
        mBonusRateTip = ""
        mFedTaxAmtsNeeded = True

        InitWH()
        InitOtherTaxes()
    End Sub
    Private Shared Sub InitWH()
        'Build Withholding Tax definition
        Dim WHDef As New alteviaTaxDefinition
        Dim WHDesc As alteviaTaxDescription
        Dim PickList As alteviaPickList
        Dim StatusPrompt As alteviaPrompt
        Dim Prompt As alteviaPrompt
        Dim StdExempt As alteviaPrompt
        Dim TaxBrkt As alteviaTaxBracket
        Dim TaxTable As alteviaTaxTable

        With WHDef
            .TaxRateType = pbInterfaces2.pbTaxRateType.Bracket
            .Name = "W/H"
            ' Oregon amounts are not rounded to whole dollars.
            .ReqWholeDollarRound = False
            .DeftRate = mDeftSupRate
            .PreTaxRec = New alteviaPreTaxRecognizer(True)
            ' Federal and federal-plus-Medicare pre-tax plans are recognized for this definition,
            ' in addition to what the recognizer's constructor argument sets.
            .PreTaxRec.RecognizePlan(pbPreTaxType.Fed_PT) = True    'Federal
            .PreTaxRec.RecognizePlan(pbPreTaxType.FedMed_PT) = True 'Fed & Medicare

            'Build Withholding tax tables
            'Single
            TaxTable = .TaxTables.Add("S")
            ' Base amounts match the lower bracket's rate times its width: 158 is 3150 x 0.05
            ' rounded, 494 = 158 + 4800 x 0.07, and 11028 is 494 + 117050 x 0.09 = 11028.5
            ' truncated.
            TaxBrkt = TaxTable.Add(125000, 11028, 0.099)
            TaxBrkt = TaxTable.Add(7950, 494, 0.09)
            TaxBrkt = TaxTable.Add(3150, 158, 0.07)
            TaxBrkt = TaxTable.Add(0, 0, 0.05)

            'Married
            TaxTable = .TaxTables.Add("M")
            ' Every married threshold is double the single one; 987 = 315 + 9600 x 0.07 and 22056
            ' = 987 + 234100 x 0.09 exactly.
            TaxBrkt = TaxTable.Add(250000, 22056, 0.099)
            TaxBrkt = TaxTable.Add(15900, 987, 0.09)
            TaxBrkt = TaxTable.Add(6300, 315, 0.07)
            TaxBrkt = TaxTable.Add(0, 0, 0.05)

        End With

        'Employee taxes
        WHDesc = New alteviaTaxDescription
        With WHDesc
            .ExcludeCode = pbExclude.EE_WH
            .ShortName = "W/H"
            mEmpTaxDecs.Add(WHDesc)

            .LongName = "Withholding Tax"

            .TaxDefinitions = New alteviaTaxDefinitions
            .TaxType = pbTaxType.WH
            .TaxDefinitions.Add(WHDef)


            ' Add UI Prompts

            'Status Prompt
            PickList = New alteviaPickList
            ' The third argument stores the standard deduction on the entry; L and X get none, so
            ' StandardExemption subtracts whatever value those entries hold.
            PickList.Add("S", "Single", mStdExemptS, "S")
            PickList.Add("M", "Married", mStdExemptM, "M")
            PickList.Add("L", "L-Flat %")
            PickList.Add("X", "Exempt")

            StatusPrompt = New alteviaPrompt
            StatusPrompt.PickList = PickList
            StatusPrompt.Desc = "Status"
            StatusPrompt.Type = pbPromptType.Status
            StatusPrompt.ValueType = pbPromptValueType.TextString
            StatusPrompt.DeftValue = "M"
            .UIPrompts.Add(StatusPrompt)

            'Exempt Prompt
            StdExempt = New alteviaPrompt
            StdExempt.Desc = "Exemptions"
            StdExempt.Type = pbPromptType.StdExempt
            ' Unlike Oklahoma, the subtype is Single and the associated value is mStdAllow (183),
            ' the same amount TaxCalc adds to the tax.
            StdExempt.SubType = pbPromptSubType.Single
            StdExempt.ValueType = pbPromptValueType.Number
            StdExempt.DeftValue = 0
            StdExempt.AssocValue = mStdAllow
            StdExempt.PromptWhen = pbPromptWhen.AfterPrompt
            StdExempt.DependentsOnPrompt = StatusPrompt
            StdExempt.DependentsOnValuesArray = New Collections.ArrayList(2)
            StdExempt.DependentsOnValuesArray.Add("X")
            StdExempt.DependentsOnValuesArray.Add("L")
            .UIPrompts.Add(StdExempt)

            'Flat % Prompt
            Prompt = New alteviaPrompt
            Prompt.Desc = "Flat %"
            Prompt.Type = pbPromptType.FlatRate
            Prompt.ValueType = pbPromptValueType.Percentage
            Prompt.DeftValue = mDeftSupRate
            Prompt.PromptWhen = pbPromptWhen.OnValue
            Prompt.DependentsOnPrompt = StatusPrompt
            Prompt.DependentsOnValuesArray = New Collections.ArrayList(1)
            Prompt.DependentsOnValuesArray.Add("L")
            .UIPrompts.Add(Prompt)

            'Added W/H %
            Prompt = New alteviaPrompt
            Prompt.Desc = "Added W/H"
            Prompt.Type = pbPromptType.AddedTax
            Prompt.ValueType = pbPromptValueType.DollarAmt
            Prompt.DeftValue = 0
            .UIPrompts.Add(Prompt)


        End With
    End Sub

    ''' <summary>
    ''' Builds the Workers Benefit Fund as a second employee tax whose amount comes from two prompts
    ''' rather than from a table.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()
        'Build Tthe WBF 
        Dim WBFDef As New alteviaTaxDefinition
        Dim WBFDesc As alteviaTaxDescription
        Dim Prompt As alteviaPrompt
        Dim TaxTable As alteviaTaxTable

        With WBFDef
            .Name = "WBF"
            ' Built with False, then only the workers' compensation plan is switched on for this
            ' tax.
            .PreTaxRec = New alteviaPreTaxRecognizer(False)
            .PreTaxRec.RecognizePlan(pbPreTaxType.Workman) = True       'Workmans Comp
            ' Flat-rate type with one zero entry in an unnamed table; CalcEmployeeOtherTax sets
            ' the actual amount from hours times rate.
            .TaxRateType = pbTaxRateType.FlatRate
            'Build Withholding tax table
            TaxTable = .TaxTables.Add("")
            TaxTable.Add(0, 0, 0)
        End With

        'Employee taxes
        WBFDesc = New alteviaTaxDescription
        With WBFDesc
            .ExcludeCode = pbExclude.EE_WBFHours
            .ShortName = "WBF"
            .LongName = "Workers Benefit Fund"
            .TaxDefinitions = New alteviaTaxDefinitions
            .TaxDefinitions.Add(WBFDef)
            .TaxType = pbTaxType.pbOtherEntityTax
            mEmpTaxDecs.Add(WBFDesc)

            'Work Hours
            Prompt = New alteviaPrompt
            ' Prompt order fixes the value indexes used by the calculation: hours are
            ' PromptValues(0) and the rate is PromptValues(1).
            Prompt.Desc = "WBF Hours"
            Prompt.Type = pbPromptType.OtherTaxHours
            Prompt.ValueType = pbPromptValueType.Hours
            Prompt.DeftValue = 0
            .UIPrompts.Add(Prompt)

            'WBF Rate
            Prompt = New alteviaPrompt
            Prompt.Desc = "WBF Rate"
            Prompt.Type = pbPromptType.OtherTax
            Prompt.ValueType = pbPromptValueType.Percentage
            Prompt.DeftValue = 0
            .UIPrompts.Add(Prompt)

        End With
   
    End Sub
    Friend Sub New(ByVal IsDemo As Boolean)
        'make sure we set our class to demo mode
        mIsDemo = IsDemo

        'make sure we set our shared variables for our base class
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

        'Call base class - this will call the local InitEmpTaxes method
        MyBase.InitEmpTaxes()

        'Call base class - this will call the local InitEmperTaxes method
        MyBase.InitEmperTaxes()


    End Sub
    ''' <summary>
    ''' With description mode on, the text version is called instead; it computes the same tax, so
    ''' both paths give one result.
    ''' </summary>
    Protected Overrides Sub CalcEmployeeOtherTax(ByVal TheTax As alteviaTax)
        If mDescCalc Then
            CalcEmployeeOtherTaxDesc(TheTax)
            Exit Sub
        End If
        Dim Hours As Double
        Dim Rate As Double

        With TheTax
            .CalcDesc.Clear()
            ' A locked tax keeps its current amount; only the description list has been cleared.
            If .Locked Then Exit Sub

            Hours = .PromptValues(0)
            Rate = .PromptValues(1)
            ' E.g. 40 hours at a rate of 0.0165 gives 0.66; midpoints round away from zero.
            .Tax = Math.Round(Hours * Rate, 2, MidpointRounding.AwayFromZero)

        End With
    End Sub
    ''' <summary>
    ''' Also sets .Tax, so the description path never depends on CalcEmployeeOtherTax having run
    ''' first.
    ''' </summary>
    Protected Overrides Sub CalcEmployeeOtherTaxDesc(ByVal TheTax As alteviaTax)
        Dim Desc As String = ""
        Dim Hours As Double
        Dim Rate As Double

        With TheTax
            .CalcDesc.Clear()
            Desc = mTaxObjName & ": " & .TaxDescription.LongName
            .CalcDesc.Add(Desc)

            If .Locked Then
                Desc = String.Format("Tax is locked at {0:C}", .Tax)
                .CalcDesc.Add(Desc)
                Exit Sub
            End If

            Hours = .PromptValues(0)
            Rate = .PromptValues(1)
            .Tax = Math.Round(Hours * Rate, 2, MidpointRounding.AwayFromZero)
            ' A zero tax leaves only the heading line in the description.
            If .Tax = 0 Then Exit Sub
            ' The rate is shown in cents: 0.0165 prints as 1.65 cents per hour.
            Desc = String.Format("WBF of {0} hours at {1} cents per hour is {2:C}", Hours.ToString, (100 * Rate).ToString, .Tax)
            .CalcDesc.Add(Desc)
        End With
    End Sub

    ''' <summary>
    ''' Subtracts the status's picklist value from taxable earnings; PromptValues(1) is read as the
    ''' exemptions count, the second prompt added in InitWH.
    ''' </summary>
    Protected Overrides Sub StandardExemption(ByVal TheTax As alteviaTax)
        'Std exempt depends on marital status
        Dim StdExempt As alteviaCodeDescPair
        Dim Exempt As Double

        With TheTax
            'Get the appropriate standard exemption from the picklist
            StdExempt = .TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList(.SelectedStatus)
            Exempt = .PromptValues(1)

            ' A single filer with more than 2 exemptions gets the married deduction, e.g. 3
            ' exemptions on 30000 gives 30000 - 4055 = 25945 instead of 27975.
            If .SelectedStatus = "S" AndAlso Exempt > 2 Then
                'if changing status due to number of exemption used, or limit earnings is enforced
                StdExempt = .TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList("M")
            Else
                StdExempt = .TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList(.SelectedStatus)
            End If

            .TaxableEarnings = .TaxableEarnings - StdExempt.Value
        End With
    End Sub
    ''' <summary>
    ''' Mirrors StandardExemption but writes each step to CalcDesc; the amounts subtracted are the
    ''' same.
    ''' </summary>
    Protected Overrides Sub StandardExemptionDesc(ByVal TheTax As alteviaTax)
        'Std exempt depends on marital status
        Dim StdExempt As alteviaCodeDescPair
        Dim Exempt As Double
        Dim Desc As String
        Dim SingleExempt As Double

        With TheTax
            'Get the appropriate standard exemption from the picklist
            StdExempt = .TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList(.SelectedStatus)
            Exempt = .PromptValues(1)

            If .SelectedStatus = "S" AndAlso Exempt > 2 Then
                SingleExempt = StdExempt.Value
                StdExempt = .TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList("M")
                Desc = String.Format("Single claiming more then 2 exemptions, changing standard deduction from {0:C} to {1:C}", SingleExempt, StdExempt.Value)
                .CalcDesc.Add(Desc)
            Else
                StdExempt = .TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList(.SelectedStatus)
            End If

            ' When the chosen entry carries a zero value, nothing is subtracted and no line is
            ' written.
            If StdExempt.Value = 0 Then Exit Sub
            Exempt = .TaxableEarnings

            .TaxableEarnings = .TaxableEarnings - StdExempt.Value
            Desc = String.Format("{0:N2} reduced by standard deduction of {1:N2} is {2:C}", Exempt, StdExempt.Value, .TaxableEarnings)
            .CalcDesc.Add(Desc)
        End With
    End Sub
    ''' <summary>
    ''' Subtracts the federal withholding, prorated and annualized, from taxable earnings, capped by
    ''' a limit that falls as earnings rise.
    ''' </summary>
    Protected Overrides Sub OtherPreTaxCredit(ByVal TheTax As alteviaTax)
        Dim FedCredit As Double = mFedMaxCredit  'this credit cannot exceed Fed max if Fed W/H is less then this value (unlikely)
        With TheTax
            Dim StatusPair As alteviaCodeDescPair

            StatusPair = .TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList(.SelectedStatus)
            'Get taxable earning by JobCode
            Dim TaxableEarningsAllJCodes As Double = mEarningsWrapper.GetTotalEarnings(0)
            Dim TaxableEarningsThisJob As Double = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
            Dim FedProration As Double = 1.0
            ' The proration is this object's share of GetTotalEarnings(0); when that total is zero
            ' it stays 1, avoiding a division by zero.
            If TaxableEarningsAllJCodes <> 0 Then FedProration = TaxableEarningsThisJob / TaxableEarningsAllJCodes
            Dim Tax As Double = mFedTaxObj.EmployeeTaxes(0).Tax
            ' A negative federal amount is made positive, so it still reduces taxable earnings.
            If Tax < 0 Then Tax = -Tax
            Tax = Annualize(Tax * FedProration)
            ' Only S and M have phase-out rows; any other code keeps the full mFedMaxCredit cap.
            Select Case StatusPair.Code
                Case "S"
                    ' E.g. single with taxable earnings of 127000: the cap is 4850, so an
                    ' annualized federal amount of 7000 subtracts 4850, leaving 122150.
                    Select Case .TaxableEarnings
                        Case Is < 125000 : FedCredit = mFedMaxCredit
                        Case Is < 130000 : FedCredit = 4850
                        Case Is < 135000 : FedCredit = 3650
                        Case Is < 140000 : FedCredit = 2400
                        Case Is < 145000 : FedCredit = 1200
                        Case Else : FedCredit = 0
                    End Select
                Case "M"
                    Select Case .TaxableEarnings
                        Case Is < 250000 : FedCredit = mFedMaxCredit
                        Case Is < 260000 : FedCredit = 4850
                        Case Is < 270000 : FedCredit = 3650
                        Case Is < 280000 : FedCredit = 2400
                        Case Is < 290000 : FedCredit = 1200
                        Case Else : FedCredit = 0
                    End Select
            End Select
            ' The subtracted amount is the smaller of the annualized federal tax and the cap.
            If Tax > FedCredit Then Tax = FedCredit
            .TaxableEarnings = .TaxableEarnings - Tax
        End With
    End Sub
    ''' <summary>
    ''' Same arithmetic as OtherPreTaxCredit, with each step written to CalcDesc.
    ''' </summary>
    Protected Overrides Sub OtherPreTaxCreditDesc(ByVal TheTax As alteviaTax)
        Dim Desc As String = ""
        Dim FedCredit As Double = mFedMaxCredit  'this credit cannot exceed Fed max if Fed W/H is less then this value (unlikely)

        With TheTax
            Dim StatusPair As alteviaCodeDescPair

            StatusPair = .TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList(.SelectedStatus)
            'Get taxable earning by JobCode
            Dim TaxableEarningsAllJCodes As Double = mEarningsWrapper.GetTotalEarnings(0)
            Dim TaxableEarningsThisJob As Double = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
            Dim FedProration As Double = 1.0
            If TaxableEarningsAllJCodes <> 0 Then FedProration = TaxableEarningsThisJob / TaxableEarningsAllJCodes
            Dim FedTax As Double = mFedTaxObj.EmployeeTaxes(0).Tax
            ' Returning here skips the subtraction, which matches the other path where a zero
            ' federal tax subtracts nothing.
            If FedTax = 0 Then Exit Sub
            If FedTax < 0 Then FedTax = -FedTax
            ' The prorated amount is rounded to cents for the text only.
            Dim BaseFedTax As Double = Math.Round(FedTax * FedProration, 2, MidpointRounding.AwayFromZero)
            ' The proration line only appears when earnings are split.
            If FedProration <> 1 Then
                Desc = String.Format("Prorated ({0:F}%) of Federal W/H of {1:C} is {2:C}", FedProration * 100, FedTax, BaseFedTax)
                .CalcDesc.Add(Desc)
            End If
            FedTax = Annualize(FedTax * FedProration)   'Annualize - will ensure that the bracket selected is correct (when the mFedCalcTBForEachPayPeriod is false)
            Select Case StatusPair.Code
                Case "S"
                    Select Case .TaxableEarnings
                        Case Is < 125000 : FedCredit = mFedMaxCredit
                        Case Is < 130000 : FedCredit = 4850
                        Case Is < 135000 : FedCredit = 3650
                        Case Is < 140000 : FedCredit = 2400
                        Case Is < 145000 : FedCredit = 1200
                        Case Else : FedCredit = 0
                    End Select
                    If FedCredit <> mFedMaxCredit Then
                        Desc = String.Format("Earnings of $125,000 or more reduces maximum allowable annual Federal W/H to {0:C}", FedCredit)
                        .CalcDesc.Add(Desc)
                    End If

                Case "M"
                    Select Case .TaxableEarnings
                        Case Is < 250000 : FedCredit = mFedMaxCredit
                        Case Is < 260000 : FedCredit = 4850
                        Case Is < 270000 : FedCredit = 3650
                        Case Is < 280000 : FedCredit = 2400
                        Case Is < 290000 : FedCredit = 1200
                        Case Else : FedCredit = 0
                    End Select
                    If FedCredit <> mFedMaxCredit Then
                        Desc = String.Format("Earnings of $250,000 or more reduces maximum allowable annual Federal W/H to {0:C}", FedCredit)
                        .CalcDesc.Add(Desc)
                    End If
            End Select

            ' Only one of these two lines is written: the cap when it applies, otherwise the
            ' per-period and annualized amounts.
            If FedTax > FedCredit Then
                Desc = String.Format("Annualized Federal W/H reduced to maximum of {0:C}", FedCredit)
                FedTax = FedCredit
            Else
                Desc = String.Format("Federal witholding of {0:C} annualized is {1:C}", BaseFedTax, FedTax)
            End If
            .CalcDesc.Add(Desc)

            ' BaseFedTax is reused to hold the earnings before the subtraction, for the text.
            BaseFedTax = .TaxableEarnings
            .TaxableEarnings = .TaxableEarnings - FedTax
            Desc = String.Format("{0:C} reduced by {1:C} is {2:C}", BaseFedTax, FedTax, .TaxableEarnings)
            .CalcDesc.Add(Desc)
        End With
    End Sub
    ''' <summary>
    ''' Runs the base bracket calculation, choosing the table by status, then adds mStdAllow (183)
    ''' to the tax for lower earners.
    ''' </summary>
    Protected Overrides Sub TaxCalc(ByVal TheTax As alteviaTax)
        Dim ExceedsPassThru As Boolean
        With TheTax
            'if single and exemptions claimed is greater then 2, use married tax tables
            Dim Exemptions As Double = .PromptValues(1)
            ' A single filer with more than 2 exemptions is run through the married table; the
            ' status is set back to S afterwards so later steps still see the status as chosen.
            If .SelectedStatus = "S" AndAlso Exemptions > 2 Then
                .SelectedStatus = "M"
                MyBase.TaxCalc(TheTax)
                .SelectedStatus = "S"
            Else
                MyBase.TaxCalc(TheTax)
            End If
            ' E.g. taxable earnings that annualize to 48000 with a positive TaxableEarnings get
            ' 183 added; at 50001 nothing is added.
            If Annualize(GetTaxableEarnings(TheTax, .SelectedDefinition, ExceedsPassThru)) <= 50000 AndAlso .TaxableEarnings > 0 Then
                .Tax = .Tax + mStdAllow
            End If

        End With
    End Sub
    ''' <summary>
    ''' Same steps as TaxCalc, using the base class's description version and logging the table
    ''' switch and the adjustment.
    ''' </summary>
    Protected Overrides Sub TaxCalcDesc(ByVal TheTax As alteviaTax)
        Dim Desc As String = ""
        Dim PreTaxTax As Double
        Dim ExceedsPassThru As Boolean

        With TheTax
            'if single and exemptions claimed is greater then 2, use married tax tables
            Dim Exemptions As Double = .PromptValues(1)
            ' The switch line is written before the base text, so it appears ahead of the bracket
            ' lines.
            If .SelectedStatus = "S" AndAlso Exemptions > 2 Then
                Desc = "Single claiming more then 2 exemptions, switch to married tax table"
                .CalcDesc.Add(Desc)
                .SelectedStatus = "M"

                MyBase.TaxCalcDesc(TheTax)

                .SelectedStatus = "S"
            Else
                MyBase.TaxCalcDesc(TheTax)
            End If

            ' The same 50000 test as TaxCalc, with the amount before and after recorded.
            If Annualize(GetTaxableEarnings(TheTax, .SelectedDefinition, ExceedsPassThru)) <= 50000 AndAlso .TaxableEarnings > 0 Then
                PreTaxTax = .Tax
                .Tax = .Tax + mStdAllow
                Desc = String.Format("Annual wages or $50,000 or less: Tax increased by {0:C}; from {1:C} to {2:C}", mStdAllow, PreTaxTax, .Tax)
                .CalcDesc.Add(Desc)

            End If
        End With
    End Sub

End Class
