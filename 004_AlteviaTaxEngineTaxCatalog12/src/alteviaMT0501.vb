' Defines a withholding tax object with one bracketed table, its status choices and its input
' prompts, all built once in shared fields. The shared constructor runs Init, which sets the
' identity, the dates and the 0.06 default supplemental and bonus rates, and then calls InitWH to
' build the definition and its description. Each instance constructor copies those shared values
' onto the base class fields, sets the guide and form references, and then calls InitEmpTaxes and
' InitEmperTaxes. No calculation step is overridden here, so the class supplies only data.
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

Public NotInheritable Class alteviaMT0501
    Inherits alteviaTaxObject

    ''' <summary>
    ''' These shared fields share their names with the base class fields, so the instance
    ''' constructor has to assign through MyBase to reach the base copies.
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
    ''' Only used as the AssocValue of the exemptions prompt. No calculation in this class reads it.
    ''' </summary>
    Private Const mStdAllow As Double = 1900
#Region "Initiate Class"
    Shared Sub New()
        Init()
    End Sub
    ''' <summary>
    ''' The rates must be set before InitWH runs, because InitWH copies mDeftSupRate into DeftRate
    ''' and into the Flat % default. Called the other way round, both would stay 0.
    ''' </summary>
    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.MT0501
        mTaxObjName = "Montana"
        mEffectiveDate = DateChange.ChangeDate("1-1-2005")
        mImplementationDate = DateChange.ChangeDate("1-1-2005")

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

            ' The table key "N" matches the Normal code in the status pick list below. The L and X
            ' codes have no table.
            TaxTable = .TaxTables.Add("N")
            ' The rows run from the highest first figure down to 0, and each second figure adds up
            ' the lower rows. For example, 126 = 7000 × 0.018, 478 = 126 + 8000 × 0.044 and 6778 =
            ' 478 + 105000 × 0.06.
            TaxBracket = TaxTable.Add(120000, 6778, 0.066)
            TaxBracket = TaxTable.Add(15000, 478, 0.06)
            TaxBracket = TaxTable.Add(7000, 126, 0.044)
            TaxBracket = TaxTable.Add(0, 0, 0.018)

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
            _TaxPromptPickList.Add("N", "Normal")
            _TaxPromptPickList.Add("L", "L-Flat %")
            _TaxPromptPickList.Add("X", "Exempt")

            'Status PR
            _StatusPrompt = New alteviaPrompt
            _StatusPrompt.PickList = _TaxPromptPickList
            _StatusPrompt.Desc = "Status"
            _StatusPrompt.Type = pbPromptType.Selection
            _StatusPrompt.ValueType = pbPromptValueType.Alpha
            _StatusPrompt.DeftValue = "N"
            ' The status prompt is added first, so it sits ahead of the exemptions, Flat % and
            ' Added W/H prompts in UIPrompts.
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
            ' Ties the exemptions prompt to the status prompt's X and L codes.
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
            ' Ties the Flat % prompt to the L code only. Its default is the same rate that the
            ' definition uses as DeftRate.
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
    ''' The base fields are filled from the shared values before InitEmpTaxes and InitEmperTaxes run
    ''' at the end.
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

        mTaxGuideLink = "http://revenue.mt.gov/content/formsandresources/current_year_downloadable_forms/Other_Forms_Not_Yearly/Withholding_Forms/Employers_Tax_Guide.pdf"
        mTaxGuideName = "Employer's Tax Guide"
        mW4Name = "W-4"
        mW4Link = "http://www.irs.gov/pub/irs-pdf/fw4.pdf"

        InitEmpTaxes() 'Must be called after all employee taxes have been defined
        InitEmperTaxes() 'Must be called after all employer taxes have been defined
    End Sub

End Class
