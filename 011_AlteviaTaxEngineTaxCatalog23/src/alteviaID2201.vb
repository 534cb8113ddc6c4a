' Builds the Idaho withholding setup once in the type initializer, and every instance of the class
' shares it: a percentage-rate W/H definition with S and M bracket tables, a status pick list, and
' prompts tied to the chosen status. Each constructor copies that shared state onto the base tax
' object's fields and then lets the base build its employee and employer taxes. During
' calculation, OtherPreTaxCredit raises taxable earnings for the NR-Alien status by a per-period
' amount from GetNRAWageAdjustment. It does this either directly or through OtherPreTaxCreditDesc,
' which also records a description line. Option Compare Text makes the status code tests
' case-insensitive.
Option Compare Text

#Region "Imports statements"

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

#End Region

''' <summary>
''' Tax Object 12/29/2017
''' </summary>
#Region " alteviaID2201 "
Partial Public NotInheritable Class alteviaID2201
    Inherits alteviaTaxObject

#Region "Initialization methods"

#Region "Instance members"

    ''' <summary>
    ''' Withholding allowance per each Qualified child or an Independent person
    ''' </summary>
    Private Const mStdAllow As Double = 3417.0
    ''' <summary>
    ''' Fallback NR-Alien adjustment, returned by GetNRAWageAdjustment for any pay period other than
    ''' weekly or biweekly.
    ''' </summary>
    Private Const NRAWageAdjustment As Double = 864.0
#End Region

    ''' <summary>
    ''' Shared by every instance. Field initializers run before the Shared Sub New body, so these
    ''' lists already exist when Init fills them.
    ''' </summary>
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date

    Shared Sub New()
        Init()
    End Sub

    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.pbID
        mTaxObjName = "Idaho"
        ' Revision 2022-D.1 of Selector22 (implemented 9/21/2022): Idaho W/H changes for 2022.
        mEffectiveDate = DateChange.ChangeDate("1-1-2022")
        mImplementationDate = DateChange.ChangeDate("9-21-2022")
        ' The top rate of both tables; also the definition's DeftRate and the Flat % default.
        mDeftSupRate = 0.06
        mBonusRate = 0.06
        mBonusRateTip = ""
        ' InitWH reads mDeftSupRate for the definition's default rate and for the Flat % default,
        ' so the rates are set before it runs.
        InitWH()
        InitOtherTaxes()
    End Sub

    ''' <summary>
    ''' Withholding tax initialization
    ''' </summary>
    Private Shared Sub InitWH()
        Dim whTaxDef As New alteviaTaxDefinition
        Dim TaxTable As alteviaTaxTable
        Dim TaxBracket As alteviaTaxBracket
        Dim promptQC As alteviaPrompt
        Dim promptMarital As alteviaPrompt

        ' Add definition
        Dim whDescription As New alteviaTaxDescription
        Dim whPickList As alteviaPickList

        whTaxDef.TaxRateType = pbTaxRateType.aPct
        whTaxDef.Name = "W/H"
        whTaxDef.ReqWholeDollarRound = True
        whTaxDef.DeftRate = mDeftSupRate
        whTaxDef.PreTaxRec = New alteviaPreTaxRecognizer(True)   ' For NR Alien, use Reg&GT Dep Ins.
        whTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.aDCPreTax) = True ' And Dep Care.
        whTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.aCafPreTax) = True ' And Caf.

        ' S bracket
        TaxTable = whTaxDef.TaxTables.Add("S")
        ' Rows run from the top threshold down to a zero row. Each row's second figure is the
        ' lower row's figure plus the lower row's rate times the gap between thresholds: (14612 −
        ' 12950) × 0.01 = 16.62 ≈ 17, then 17 + 3325 × 0.03 = 116.75 ≈ 117.
        TaxBracket = TaxTable.Add(21261, 267, 0.06)
        TaxBracket = TaxTable.Add(17937, 117, 0.045)
        TaxBracket = TaxTable.Add(14612, 17, 0.03)
        TaxBracket = TaxTable.Add(12950, 0, 0.01)
        TaxBracket = TaxTable.Add(0, 0, 0)
        ' M bracket

        TaxTable = whTaxDef.TaxTables.Add("M")
        ' Each M threshold is twice the S one (12950 × 2 = 25900). The second figures come from
        ' the same running sum, so 233 + 6648 × 0.045 = 532.16 gives 532 rather than 2 × 267.
        TaxBracket = TaxTable.Add(42522, 532, 0.06)
        TaxBracket = TaxTable.Add(35874, 233, 0.045)
        TaxBracket = TaxTable.Add(29224, 33, 0.03)
        TaxBracket = TaxTable.Add(25900, 0, 0.01)
        TaxBracket = TaxTable.Add(0, 0, 0)
        whDescription.ExcludeCode = pbExclude.aW2_Ins_PsChk
        whDescription.ShortName = "W/H"
        mEmpTaxDecs.Add(whDescription)
        whDescription.LongName = "Withholding Tax"
        whDescription.TaxDefinitions = New alteviaTaxDefinitions
        whDescription.TaxType = pbTaxType.aEmpTax

        whDescription.TaxDefinitions.Add(whTaxDef)

        whPickList = New alteviaPickList
        ' Add pick list options:
        whPickList.Add("S", "Single/HofH")
        whPickList.Add("M", "Married")
        ' Only NR-Alien gets the extra arguments 0.0 and "S". Its code N is what OtherPreTaxCredit
        ' tests before adding the wage adjustment.
        whPickList.Add("N", "NR-Alien", 0.0, "S")
        whPickList.Add("L", "L-Flat %")
        whPickList.Add("X", "Exempt")

        promptMarital = New alteviaPrompt
        promptMarital.PickList = whPickList
        promptMarital.Desc = "Status"
        promptMarital.Type = pbPromptType.aPkLst
        promptMarital.ValueType = pbPromptValueType.aSngLst
        promptMarital.DeftValue = "M"
        whDescription.UIPrompts.Add(promptMarital)

        ' Carries mStdAllow as its associated value, with a zero default count. It is tied to the
        ' status prompt through X, N and L, which covers every status except S and M.
        promptQC = New alteviaPrompt
        promptQC.Desc = "Qualifying Children"
        promptQC.Type = pbPromptType.aNbrOf
        promptQC.SubType = pbPromptSubType.aHowManyQualifyingChildren
        promptQC.ValueType = pbPromptValueType.aWholeDollar_AssocValue
        promptQC.DeftValue = 0
        promptQC.AssocValue = mStdAllow
        promptQC.PromptWhen = pbPromptWhen.aIfAvailable
        promptQC.DependentsOnPrompt = promptMarital
        promptQC.DependentsOnValuesArray = New ArrayList(3)
        promptQC.DependentsOnValuesArray.Add("X")
        promptQC.DependentsOnValuesArray.Add("N")
        promptQC.DependentsOnValuesArray.Add("L")
        whDescription.UIPrompts.Add(promptQC)

        ' Reuses promptQC. Flat % defaults to mDeftSupRate and is tied to the status prompt only
        ' through L.
        promptQC = New alteviaPrompt
        promptQC.Desc = "Flat %"
        promptQC.Type = pbPromptType.aTxtBox
        promptQC.ValueType = pbPromptValueType.aPercent2
        promptQC.DeftValue = mDeftSupRate
        promptQC.PromptWhen = pbPromptWhen.aWhenever
        promptQC.DependentsOnPrompt = promptMarital
        promptQC.DependentsOnValuesArray = New ArrayList(1)
        promptQC.DependentsOnValuesArray.Add("L")
        whDescription.UIPrompts.Add(promptQC)

        promptQC = New alteviaPrompt
        promptQC.Desc = "Added W/H"
        promptQC.Type = pbPromptType.aDollarBox
        promptQC.ValueType = pbPromptValueType.aWholeDollar
        promptQC.DeftValue = 0
        whDescription.UIPrompts.Add(promptQC)

    End Sub

    ''' <summary>
    ''' Adds nothing, so mEmpTaxDecs holds only the W/H description and mEmperTaxDecs stays empty.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()
    End Sub

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Copies the shared setup onto the base fields and sets the guide and W-4 details before
    ''' InitEmpTaxes and InitEmperTaxes run.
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
        mTaxGuideLink = "https://tax.idaho.gov/i-1026.cfm?seg=compute"
        mTaxGuideName = "Withholding Tax Guide"
        mW4Name = "W-4"
        mW4Link = "http://www.irs.gov/pub/irs-pdf/fw4.pdf"
        '  Idaho and other taxes:
        InitEmpTaxes()
        InitEmperTaxes()

    End Sub
#End Region

#Region "Tax calculation methods"
    ''' <summary>
    ''' When mDescCalc is set, the work goes to OtherPreTaxCreditDesc, and Exit Sub keeps the
    ''' adjustment from being added twice. Otherwise the selected status is looked up in the status
    ''' prompt's pick list, and only for code N is the per-period amount added: a biweekly 2,000
    ''' becomes 2,884.
    ''' </summary>
    Protected Overrides Sub OtherPreTaxCredit(ByVal TheTax As alteviaTax)
        If mDescCalc Then
            OtherPreTaxCreditDesc(TheTax)
            Exit Sub
        End If
        With TheTax
            Dim status As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            If status.Code = "N" Then
                .TaxableEarnings += GetNRAWageAdjustment()
            End If
        End With
    End Sub

    ''' <summary>
    ''' Makes the same NR-Alien change as OtherPreTaxCredit but saves the earnings first, so the
    ''' currency-formatted line can show before, added and after amounts. For example, weekly 1,000
    ''' plus 858 gives 1,858. Other statuses write no line.
    ''' </summary>
    Protected Overrides Sub OtherPreTaxCreditDesc(ByVal TheTax As alteviaTax)
        Dim desc As String = ""
        Dim wageAdjustment As Double = 0
        Dim currentTaxableEarnings As Double
        With TheTax
            Dim status As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            If status.Code = "N" Then
                currentTaxableEarnings = .TaxableEarnings
                wageAdjustment = GetNRAWageAdjustment()
                .TaxableEarnings += GetNRAWageAdjustment()
                desc = String.Format("For NR-Alien: adding {0:C} to adjusted earnings of {1:C} to get total taxable earnings of {2:C}.", wageAdjustment, currentTaxableEarnings, .TaxableEarnings)
                .CalcDesc.Add(desc)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Chooses by mPayPeriodMgr.Period: 884 for biweekly, 858 for weekly, and the 864 constant for
    ''' every other period, such as monthly.
    ''' </summary>
    Private Function GetNRAWageAdjustment() As Double
        Select Case mPayPeriodMgr.Period
            Case pbPeriodWorked.aBiWeekly
                Return 884
            Case pbPeriodWorked.aWeekly
                Return 858
            Case Else
                Return NRAWageAdjustment
        End Select
    End Function

#End Region

End Class
#End Region
