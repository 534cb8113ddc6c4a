' Defines a withholding tax object with three bracketed tables keyed by status. It overrides the
' pre-tax allowance step to subtract a per-exemption amount, and that amount drops from 2500 to
' 2000 once annualized earnings reach a threshold set for each status. Shared setup runs once
' through Init and InitWH. Each instance then copies the shared values to the base class and calls
' InitEmpTaxes and InitEmperTaxes. PreTaxAllowances changes TheTax.TaxableEarnings, and
' PreTaxAllowancesDesc repeats the same steps while also writing lines to CalcDesc, so the two
' must change together. Option Compare Text makes the status-code comparisons ignore case.
Option Compare Text
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

Public NotInheritable Class alteviaNC0801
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
    ''' Set to 0. The per-exemption amounts that the calculation uses are the 2500 and 2000 in
    ''' PreTaxAllowances.
    ''' </summary>
    Private Const mStdAllow As Double = 0
#Region "Initiate Class"
    Shared Sub New()
        Init()
    End Sub
    ''' <summary>
    ''' The rates are set before InitWH because InitWH copies mDeftSupRate into DeftRate and into
    ''' the Flat % prompt default.
    ''' </summary>
    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.NC0801
        mTaxObjName = "North Carolina"
        mEffectiveDate = DateChange.ChangeDate("1-1-2008")
        mImplementationDate = DateChange.ChangeDate("1-1-2008")

        mDeftSupRate = 0.06
        mBonusRate = 0.06
        mBonusRateTip = ""

        InitWH()
        InitOtherTaxes()
    End Sub
#End Region

    Private Shared Sub InitWH()
        Dim TaxTable As alteviaTaxTable
        Dim TaxBracket As alteviaTaxBracket
        Dim _TaxDefinition As alteviaTaxDefinition
        Dim _TaxDescription As alteviaTaxDescription
        Dim _TaxPromptPickList As alteviaPickList
        Dim _StatusPrompt, _Prompt As alteviaPrompt

        _TaxDefinition = New alteviaTaxDefinition
        With _TaxDefinition
            .TaxRateType = pbTaxRateType.Bracketed
            .Name = "W/H"
            .ReqWholeDollarRound = True
            .DeftRate = mDeftSupRate
            .PreTaxRec = New alteviaPreTaxRecognizer(True)


            ' Each second figure adds up the lower rows: 765 = 12750 × 0.06 and 4072.5 = 765 +
            ' 47250 × 0.07. The top row's 60000 is also the S threshold hard-coded in both
            ' allowance overrides.
            TaxTable = .TaxTables.Add("S")
            TaxBracket = TaxTable.Add(60000, 4072.5, 0.0775)
            TaxBracket = TaxTable.Add(12750, 765, 0.07)
            TaxBracket = TaxTable.Add(0, 0, 0.06)

            ' 1020 = 17000 × 0.06 and 5430 = 1020 + 63000 × 0.07. The 80000 top row matches the H
            ' threshold in the allowance overrides.
            TaxTable = .TaxTables.Add("H")
            TaxBracket = TaxTable.Add(80000, 5430, 0.0775)
            TaxBracket = TaxTable.Add(17000, 1020, 0.07)
            TaxBracket = TaxTable.Add(0, 0, 0.06)

            ' 637.5 = 10625 × 0.06 and 3393.75 = 637.5 + 39375 × 0.07. The 50000 top row matches
            ' the M threshold in the allowance overrides.
            TaxTable = .TaxTables.Add("M")
            TaxBracket = TaxTable.Add(50000, 3393.75, 0.0775)
            TaxBracket = TaxTable.Add(10625, 637.5, 0.07)
            TaxBracket = TaxTable.Add(0, 0, 0.06)
        End With

        _TaxDescription = New alteviaTaxDescription
        With _TaxDescription
            .ExcludeCode = pbExclude.EEOASDI
            .ShortName = "W/H"
            mEmpTaxDecs.Add(_TaxDescription)
            .LongName = "Withholding Tax"
            .TaxDefinitions = New alteviaTaxDefinitions
            .TaxType = pbTaxType.WH
            .TaxDefinitions.Add(_TaxDefinition)

            'Status P/L
            _TaxPromptPickList = New alteviaPickList
            ' S, M and H carry extra arguments, and their codes match the table keys above. L and
            ' X have no table and no extra arguments.
            _TaxPromptPickList.Add("S", "Single", 3000, "S")
            _TaxPromptPickList.Add("M", "Married", 3000, "M")
            _TaxPromptPickList.Add("H", "Head-of-Household", 4400, "H")
            _TaxPromptPickList.Add("L", "L-Flat %")
            _TaxPromptPickList.Add("X", "Exempt")

            'Status PR
            _StatusPrompt = New alteviaPrompt
            _StatusPrompt.PickList = _TaxPromptPickList
            _StatusPrompt.Desc = "Status"
            _StatusPrompt.Type = pbPromptType.Selection
            _StatusPrompt.ValueType = pbPromptValueType.Alpha
            _StatusPrompt.DeftValue = "M"
            .UIPrompts.Add(_StatusPrompt)

            'Exemptions PR
            _Prompt = New alteviaPrompt
            _Prompt.Desc = "Exemptions"
            _Prompt.Type = pbPromptType.Entry
            _Prompt.SubType = pbPromptSubType.Exemptions
            _Prompt.ValueType = pbPromptValueType.Numeric0
            _Prompt.DeftValue = 0
            _Prompt.AssocValue = mStdAllow
            _Prompt.PromptWhen = pbPromptWhen.EmployeeChoice
            _Prompt.DependentsOnPrompt = _StatusPrompt
            _Prompt.DependentsOnValuesArray = New ArrayList(2) : _Prompt.DependentsOnValuesArray.Add("X") : _Prompt.DependentsOnValuesArray.Add("L")
            .UIPrompts.Add(_Prompt)

            'Flat % P/L
            _Prompt = New alteviaPrompt
            _Prompt.Desc = "Flat %"
            _Prompt.Type = pbPromptType.DoNotPrompt
            _Prompt.ValueType = pbPromptValueType.Rate
            _Prompt.DeftValue = mDeftSupRate
            _Prompt.PromptWhen = pbPromptWhen.Always
            _Prompt.DependentsOnPrompt = _StatusPrompt
            _Prompt.DependentsOnValuesArray = New ArrayList(1) : _Prompt.DependentsOnValuesArray.Add("L")
            .UIPrompts.Add(_Prompt)

            'Added W/H
            _Prompt = New alteviaPrompt
            _Prompt.Desc = "Added W/H"
            _Prompt.Type = pbPromptType.AddedWithholding
            _Prompt.ValueType = pbPromptValueType.Numeric2
            _Prompt.DeftValue = 0
            .UIPrompts.Add(_Prompt)

        End With
    End Sub

    Private Shared Sub InitOtherTaxes()
    End Sub

    Friend Sub New(ByVal IsDemo As Boolean)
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

        mW4Link = "http://www.dor.state.nc.us/downloads/nc-4.pdf"
        mW4Name = "NC-4"
        mTaxGuideLink = "http://www.dor.state.nc.us/downloads/nc30_2013.pdf"
        mTaxGuideName = "NC-30"

        InitEmpTaxes() 'Must be called after all employee taxes have been defined
        InitEmperTaxes() 'Must be called after all employer taxes have been defined
    End Sub

    ''' <summary>
    ''' The method subtracts exemptions times a per-exemption amount from TaxableEarnings and stops
    ''' at 0. For example, status S with 45000 annualized and 2 exemptions is below 60000, so it
    ''' takes 2 × 2500 = 5000 off.
    ''' </summary>
    Protected Overrides Sub PreTaxAllowances(ByVal TheTax As alteviaTax)
        Dim LIT_FlatRate As Double
        Dim LitPerExempt As Double
        Dim _Annualize As Double
        Dim _Threshold As Double

        ' Annualizes the taxable earnings with the same EEOASDI exclusion as the description and
        ' with the selected definition's pre-tax recognizer.
        _Annualize = Annualize(mEarningsWrapper.TaxableEarnings(mTaxObjId, pbExclude.EEOASDI, TheTax.SelectedDefinition.PreTaxRec))

        ' Negative earnings are compared by their size, so -70000 annualized counts as 70000
        ' against the threshold.
        If _Annualize < 0 Then _Annualize = -1 * _Annualize

        With TheTax

            ' Despite its name, this holds PromptValues(1), which the code multiplies as an
            ' exemption count. A value of 0 exits here and leaves TaxableEarnings unchanged.
            LIT_FlatRate = .PromptValues(1)
            If LIT_FlatRate = 0 Then Exit Sub

            ' Looks up the code of the selected status through the marital prompt's pick list.
            Select Case .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus).Code
                Case "S" : _Threshold = 60000
                Case "H" : _Threshold = 80000
                Case "M" : _Threshold = 50000
                ' For any other code such as L or X, _Threshold stays 0. Since _Annualize is never
                ' negative, 2000 is then always used.
                Case Else
            End Select

            If _Annualize >= _Threshold Then LitPerExempt = 2000 Else LitPerExempt = 2500
            .TaxableEarnings -= (CDbl(.PromptValues(1)) * LitPerExempt)
            ' Keeps the reduction from leaving TaxableEarnings below 0. For example, 1500 less 2 ×
            ' 2500 becomes 0, not -3500.
            .TaxableEarnings = Math.Max(0, .TaxableEarnings)
        End With
    End Sub

    ''' <summary>
    ''' Mirrors PreTaxAllowances step for step and also adds readable explanation lines to
    ''' TheTax.CalcDesc. Its thresholds and amounts must stay equal to those in PreTaxAllowances, or
    ''' the text will not match the tax.
    ''' </summary>
    Protected Overrides Sub PreTaxAllowancesDesc(ByVal TheTax As alteviaTax)
        Dim LIT_FlatRate As Double
        Dim LitPerExempt As Double
        Dim _Annualize As Double
        Dim _Threshold As Double
        Dim Desc As String = ""

        _Annualize = Annualize(mEarningsWrapper.TaxableEarnings(mTaxObjId, pbExclude.EEOASDI, TheTax.SelectedDefinition.PreTaxRec))

        If _Annualize < 0 Then _Annualize = -1 * _Annualize

        With TheTax

            LIT_FlatRate = .PromptValues(1)
            If LIT_FlatRate = 0 Then Exit Sub

            Select Case .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus).Code
                Case "S" : _Threshold = 60000
                Case "H" : _Threshold = 80000
                Case "M" : _Threshold = 50000
                Case Else
            End Select

            ' A line is written only when the reduced 2000 amount applies. The normal 2500 case
            ' adds nothing at this point.
            If _Annualize >= _Threshold Then
                LitPerExempt = 2000
                Desc = String.Format("Taxable earnings of {0:C} exceeds {1:C}; Value of allowance reduced to {2:C}", _Annualize, _Threshold, LitPerExempt)
                .CalcDesc.Add(Desc)
            Else
                LitPerExempt = 2500
            End If

            ' Keeps the amount before the reduction so the message can show both the starting and
            ' the resulting figures.
            Dim _Value As Double
            _Value = .TaxableEarnings
            .TaxableEarnings -= (CDbl(.PromptValues(1)) * LitPerExempt)

            Desc = String.Format("{0:C} reduced by {1:N0}({2}={3:N0}) is {4:C}", _Value, CDbl(.PromptValues(1)), "Allowance", LitPerExempt, .TaxableEarnings)
            .CalcDesc.Add(Desc)

            ' Floors the result at 0 just as Math.Max does in PreTaxAllowances, but first records
            ' the negative value in CalcDesc.
            If .TaxableEarnings < 0 Then
                Desc = String.Format("{0:C} is less than $0.00, changing to 0.00", .TaxableEarnings)
                .CalcDesc.Add(Desc)
                .TaxableEarnings = 0
            End If
        End With
    End Sub


End Class
