' Defines a withholding tax object with two bracketed tables keyed by status, single and married,
' and no override of any calculation step. The shared constructor runs Init, which sets the
' identity, the 0.0344 default rates and the guide references, and then calls InitWH to build the
' definition, the status pick list and the prompts. Each instance constructor copies all of those
' shared values, the guide link and name included, onto the base class fields. It then calls
' InitEmpTaxes and InitEmperTaxes.
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

Public NotInheritable Class alteviaND1201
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
    ''' These guide fields are set once in Init and reach the base class only through the
    ''' assignments in the instance constructor.
    ''' </summary>
    Private Shared mTaxGuideLink As String
    Private Shared mTaxGuideName As String
    Private Shared mW4Name As String
    Private Shared mW4Link As String
    Private Shared mUsesFedW4 As Boolean
    ''' <summary>
    ''' Only used as the AssocValue of the Allowances prompt.
    ''' </summary>
    Private Const mStdAllow As Double = 3800
#Region "Initiate Class"
    Shared Sub New()
        Init()
    End Sub
    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.ND1201
        mTaxObjName = "North Dakota"
        mEffectiveDate = DateChange.ChangeDate("1-1-2011")
        mImplementationDate = DateChange.ChangeDate("1-1-2011")
        ' This rate also becomes DeftRate and the Flat % default in InitWH, so it has to be set
        ' before that call.
        mDeftSupRate = 0.0344
        mBonusRate = 0.0344
        mBonusRateTip = ""

        mTaxGuideLink = "http://www.nd.gov/tax/indwithhold/pubs/withholdingbooklet2012.pdf"
        mTaxGuideName = "Rates & Instructions"
        mUsesFedW4 = True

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
            ' No whole-dollar rounding is requested for this definition.
            .ReqWholeDollarRound = False
            .DeftRate = mDeftSupRate
            .PreTaxRec = New alteviaPreTaxRecognizer(True)


            ' The rows 0 and 4000 both start at 0, and the 0 row has a rate of 0. The second
            ' figures add up the lower rows: 513.4 = 34000 × 0.0151, 1669.6 = 513.4 + 41000 ×
            ' 0.0282 and 12453.9 = 4830.9 + 210000 × 0.0363.
            TaxTable = .TaxTables.Add("S")
            TaxBracket = TaxTable.Add(390000, 12453.9, 0.0399)
            TaxBracket = TaxTable.Add(180000, 4830.9, 0.0363)
            TaxBracket = TaxTable.Add(79000, 1669.6, 0.0313)
            TaxBracket = TaxTable.Add(38000, 513.4, 0.0282)
            TaxBracket = TaxTable.Add(4000, 0, 0.0151)
            TaxBracket = TaxTable.Add(0, 0, 0.0)

            ' Built the same way as the S table, starting from 9600. For example, 866.74 = 57400 ×
            ' 0.0151 and 11797.14 = 5626.14 + 170000 × 0.0363.
            TaxTable = .TaxTables.Add("M")
            TaxBracket = TaxTable.Add(395000, 11797.14, 0.0399)
            TaxBracket = TaxTable.Add(225000, 5626.14, 0.0363)
            TaxBracket = TaxTable.Add(127000, 2558.74, 0.0313)
            TaxBracket = TaxTable.Add(67000, 866.74, 0.0282)
            TaxBracket = TaxTable.Add(9600, 0, 0.0151)
            TaxBracket = TaxTable.Add(0, 0, 0.0)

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
            ' The S and M codes match the table keys. L and X have no table.
            _TaxPromptPickList.Add("S", "Single")
            _TaxPromptPickList.Add("M", "Married")
            _TaxPromptPickList.Add("L", "L-Flat %")
            _TaxPromptPickList.Add("X", "Exempt")

            'Status PR
            _StatusPrompt = New alteviaPrompt
            _StatusPrompt.PickList = _TaxPromptPickList
            _StatusPrompt.Desc = "Status"
            _StatusPrompt.Type = pbPromptType.Selection
            _StatusPrompt.ValueType = pbPromptValueType.Alpha
            ' The prompt defaults to the married status "M".
            _StatusPrompt.DeftValue = "M"
            .UIPrompts.Add(_StatusPrompt)

            'Allowances PR
            _Prompt = New alteviaPrompt
            _Prompt.Desc = "Allowances"
            _Prompt.Type = pbPromptType.Entry
            _Prompt.SubType = pbPromptSubType.Exemptions
            _Prompt.ValueType = pbPromptValueType.Numeric0
            _Prompt.DeftValue = 0
            _Prompt.AssocValue = mStdAllow
            _Prompt.PromptWhen = pbPromptWhen.EmployeeChoice
            _Prompt.DependentsOnPrompt = _StatusPrompt
            ' Ties the Allowances prompt to the status prompt's X and L codes.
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
            ' Ties the Flat % prompt to the L code only, with the default rate as its value.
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

    ''' <summary>
    ''' Unlike the shared fields, the guide link and name are copied here along with the other base
    ''' settings, before InitEmpTaxes and InitEmperTaxes run.
    ''' </summary>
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
        MyBase.mTaxGuideLink = mTaxGuideLink
        MyBase.mTaxGuideName = mTaxGuideName

        InitEmpTaxes() 'Must be called after all employee taxes have been defined
        InitEmperTaxes() 'Must be called after all employer taxes have been defined
    End Sub

End Class
