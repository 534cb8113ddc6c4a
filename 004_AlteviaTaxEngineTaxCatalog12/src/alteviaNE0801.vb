' Sets up the Nebraska withholding catalog entry and adjusts its result for two extra filing
' codes. A shared constructor fills the class-level fields once: bracket tables S and M, the
' status pick list and the prompts of a single W/H tax description. Each instance constructor then
' copies those fields into the alteviaTaxObject base. TaxCalc and TaxCalcDesc run the base
' calculation first and leave S and M alone. For US and UM they raise the tax to half the table
' tax on annualized earnings, less one or two standard allowances. Option Compare Text makes the
' string cases in those Select blocks case-insensitive.
Option Compare Text

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

''' <summary>
''' All catalog data lives in shared fields filled once by the shared constructor; instances only
''' copy those fields into the base in New.
''' </summary>
Public NotInheritable Class alteviaNE0801
    Inherits alteviaTaxObject

#Region "                Private Constants/Variables"

    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    ''' <summary>
    ''' Employee tax descriptions; only the W/H description is ever added, because InitOtherTaxes
    ''' adds nothing.
    ''' </summary>
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    ''' <summary>
    ''' Employer tax descriptions; nothing in this class adds to it, so it stays empty.
    ''' </summary>
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    ''' <summary>
    ''' Default supplemental rate of 0.05, used as the W/H definition's DeftRate and as the default
    ''' of the Flat % prompt.
    ''' </summary>
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    ''' <summary>
    ''' Standard allowance per exemption: attached to the Exemptions prompt as its AssocValue, and
    ''' subtracted once (1700) for US and twice (3400) for UM in TaxCalc and TaxCalcDesc.
    ''' </summary>
    Private Const mStdAllow As Double = 1700

#End Region

#Region "                Shared Initialization"

    ''' <summary>
    ''' Runs once, before the class is first used, so the shared tables and descriptions exist
    ''' before any instance constructor copies them.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub

    ''' <summary>
    ''' The scalar fields are set before InitWH because InitWH reads mDeftSupRate for the
    ''' definition's DeftRate and the Flat % default; calling InitWH first would leave both at 0.
    ''' </summary>
    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.Nebraska
        mTaxObjName = "Nebraska"
        mEffectiveDate = DateChange.ChangeDate("1-1-2008")
        mImplementationDate = DateChange.ChangeDate("1-1-2008")
        mDeftSupRate = 0.05
        mBonusRate = 0.05
        mBonusRateTip = ""
        alteviaNE0801.InitWH()
        alteviaNE0801.InitOtherTaxes()
    End Sub

    Private Shared Sub InitWH()
        Dim prmStatus As alteviaPrompt
        Dim prmExempt As alteviaPrompt
        Dim pkStatus As alteviaPickList
        Dim TaxTable As alteviaTaxTable

        Dim WH As New alteviaTaxDefinition
        With WH
            .TaxRateType = pbTaxRateType.Table
            .Name = "W/H"
            .ReqWholeDollarRound = False
            .DeftRate = mDeftSupRate
            ' The recognizer built here is the one TaxCalc and TaxCalcDesc pass to TaxableEarnings
            ' through SelectedDefinition.PreTaxRec.
            .PreTaxRec = New alteviaPreTaxRecognizer(True)

            '2012.5
            TaxTable = .TaxTables.Add("S")
            ' Rows run from the highest starting amount down to zero as (starting amount, base
            ' tax, rate). Each base tax is the tax at that row's start, e.g. 51.7 = (4400 - 2200)
            ' * 0.0235 and 414.67 = 51.7 + (15500 - 4400) * 0.0327, so changing one row means
            ' recomputing every base above it.
            TaxTable.Add(55000, 2879.52, 0.0695)
            TaxTable.Add(29000, 1166.12, 0.0659)
            TaxTable.Add(22750, 778.62, 0.062)
            TaxTable.Add(15500, 414.67, 0.0502)
            TaxTable.Add(4400, 51.7, 0.0327)
            TaxTable.Add(2200, 0, 0.0235)
            ' The zero row carries rate 0 and base 0, so amounts below 2200 produce no table tax.
            TaxTable.Add(0, 0, 0)

            ' The married table follows the same chain, e.g. 70.5 = (9450 - 6450) * 0.0235 and
            ' 538.11 = 70.5 + (23750 - 9450) * 0.0327.
            TaxTable = .TaxTables.Add("M")
            TaxTable.Add(61000, 2749.76, 0.0695)
            TaxTable.Add(46000, 1761.26, 0.0659)
            TaxTable.Add(37000, 1203.26, 0.062)
            TaxTable.Add(23750, 538.11, 0.0502)
            TaxTable.Add(9450, 70.5, 0.0327)
            TaxTable.Add(6450, 0, 0.0235)
            TaxTable.Add(0, 0, 0)

        End With

        Dim tNE0801W0801 As New alteviaTaxDescription
        With tNE0801W0801
            .ExcludeCode = pbExclude.PrimaryWagesOnly
            .ShortName = "W/H"
            mEmpTaxDecs.Add(tNE0801W0801)
            .LongName = "Withholding Tax"
            .TaxDefinitions = New alteviaTaxDefinitions
            .TaxType = pbTaxType.WH
            .TaxDefinitions.Add(WH)

            'Note use of last param which associates tiers with variables
            '  which are to be used in the 'tax table'

            pkStatus = New alteviaPickList
            With pkStatus
                .Add("S", "Single")
                .Add("M", "Married")
                ' US and UM carry the tags S and M, and TaxCalc uses the tag as the key into
                ' TaxTables, so renaming a table requires the matching tag change.
                .Add("US", "Undocumented-Single", 0, "S")
                .Add("UM", "Undocumented-Married", 0, "M")
                .Add("L", "L-Flat %")
                .Add("X", "Exempt")
            End With

            ' The status prompt is added first, and TaxCalc and TaxCalcDesc reach it through
            ' MaritalIndex to read the chosen code from its pick list, so it must stay the prompt
            ' that MaritalIndex points to.
            prmStatus = New alteviaPrompt
            With prmStatus
                .PickList = pkStatus
                .Desc = "Status"
                .Type = pbPromptType.PickList
                .ValueType = pbPromptValueType.String
                .DeftValue = "M"
            End With
            .UIPrompts.Add(prmStatus)

            ' The Exemptions prompt carries mStdAllow as its associated amount and is tied to the
            ' status prompt through DdlbyIndex with the codes X and L.
            prmExempt = New alteviaPrompt
            With prmExempt
                .Desc = "Exemptions"
                .Type = pbPromptType.Numeric
                .SubType = pbPromptSubType.NotApplicable
                .ValueType = pbPromptValueType.Whole
                .DeftValue = 0
                .AssocValue = mStdAllow
                .PromptWhen = pbPromptWhen.DdlbyIndex
                .DependentsOnPrompt = prmStatus
                'This is the 'new' optional parameter after pbInterfaces2 
                .DependentsOnValuesArray = New ArrayList(2)
                .DependentsOnValuesArray.Add("X")
                .DependentsOnValuesArray.Add("L")
            End With
            .UIPrompts.Add(prmExempt)

            ' The prmExempt variable is reused for the Flat % prompt, which defaults to
            ' mDeftSupRate and depends on the status prompt only for code L.
            prmExempt = New alteviaPrompt
            With prmExempt
                .Desc = "Flat %"
                .Type = pbPromptType.Perc
                .ValueType = pbPromptValueType.Double
                .DeftValue = mDeftSupRate
                .PromptWhen = pbPromptWhen.DdlbyValue
                .DependentsOnPrompt = prmStatus
                .DependentsOnValuesArray = New ArrayList(1)
                .DependentsOnValuesArray.Add("L")
            End With
            .UIPrompts.Add(prmExempt)

            prmExempt = New alteviaPrompt
            With prmExempt
                .Desc = "Added W/H"
                .Type = pbPromptType.Currency
                .ValueType = pbPromptValueType.Currency
                .DeftValue = 0
            End With
            .UIPrompts.Add(prmExempt)

        End With

    End Sub

    ''' <summary>
    ''' No other taxes are registered, so W/H is the only employee description and the employer list
    ''' stays empty.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()
    End Sub


#End Region

#Region "                Shared Members"

#End Region

#Region "                Public Members"
    'Note that although we are able to supply a 'list' of the default 
    '  values using the alteviaTaxDescriptions class, we are not going to.  
    '  Why?
    '  We are explicitly setting the individual 'properties' from the
    '  alteviaTaxObject class, aren't we?  We are setting them here so that
    '  we can override them in sub-classes where appropriate.  In other
    '  words, if we need different  'defaults' that mean something 
    '  different for different TaxObjects we can handle them easily.  So
    '  if we need DefaultRates, DefaultExemptions, etc. that make sense
    '  in the context of a TaxObject/State.
    Friend Sub New(ByVal IsDemo As Boolean)
        ' Every base field is assigned from state the shared constructor has already built;
        ' InitEmpTaxes and InitEmperTaxes are called last, after the base holds this state's
        ' descriptions.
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
        InitEmpTaxes()
        InitEmperTaxes()

    End Sub

    ''' <summary>
    ''' The base computes TheTax.Tax first, and this override can only raise it: S and M return with
    ''' the base result, while US and UM compute a floor and keep the larger of the two values.
    ''' </summary>
    Protected Overrides Sub TaxCalc(ByVal TheTax As alteviaTax)
        MyBase.TaxCalc(TheTax)
        With TheTax
            Dim uiPromptStatus As IPrompt = .TaxDescription.UIPrompts(.TaxDescription.MaritalIndex)
            Dim pcStatus As alteviaCodeDescPair = uiPromptStatus.PickList.Item(.SelectedStatus)
            Dim TaxTable As alteviaTaxTable
            Dim TaxableEarnings As Double
            Dim TaxBracket As alteviaTaxBracket
            Dim TaxSingle As Double
            Dim TaxMarried As Double

            Select Case pcStatus.Code
                Case "S"
                    Exit Sub

                Case "M"
                    Exit Sub

                Case Else

                    ' For codes other than S and M, the table is looked up by the pick-list tag.
                    ' Earnings are taken for primary wages with the W/H recognizer, made
                    ' non-negative and annualized before any allowance is subtracted.
                    TaxTable = .SelectedDefinition.TaxTables.Item(CType(pcStatus.Tag, String))
                    TaxableEarnings = mEarningsWrapper.TaxableEarnings(mTaxObjId, _
                                                                       pbExclude.PrimaryWagesOnly, _
                                                                       .SelectedDefinition.PreTaxRec)
                    If TaxableEarnings < 0 Then TaxableEarnings = TaxableEarnings * -1
                    TaxableEarnings = Annualize(TaxableEarnings)

                    Select Case pcStatus.Code
                        Case "US"  'STD allowance on first $ only

                            ' Example: annualized earnings of 30000 become 28300. If TaxBracket
                            ' returns the row starting at 22750, the table tax is 778.62 + 5550 *
                            ' 0.062 = 1122.72, and half of that is 561.36.
                            TaxableEarnings = TaxableEarnings - mStdAllow
                            TaxBracket = TaxTable.TaxBracket(TaxableEarnings)
                            ' Halved, then rounded to cents with midpoints away from zero, so
                            ' 0.125 becomes 0.13 rather than the banker's 0.12.
                            TaxSingle = Math.Round((TaxBracket.BaseTax _
                                                    + (TaxableEarnings _
                                                       - TaxBracket.StartingAmt) _
                                                    * TaxBracket.TaxRate _
                                                    ) * 0.5, 2, MidpointRounding.AwayFromZero)

                            .Tax = Math.Max(.Tax, TaxSingle)

                        Case "UM"  'STD allowance on first $ only

                            ' Example: annualized earnings of 50000 less 3400 give 46600. In the
                            ' row starting at 46000, the tax is 1761.26 + 600 * 0.0659 = 1800.80,
                            ' and half of that is 900.40.
                            TaxableEarnings = TaxableEarnings - (mStdAllow * 2)
                            TaxBracket = TaxTable.TaxBracket(TaxableEarnings)
                            TaxMarried = Math.Round((TaxBracket.BaseTax _
                                                     + (TaxableEarnings _
                                                        - TaxBracket.StartingAmt) _
                                                     * TaxBracket.TaxRate _
                                                     ) * 0.5, 2, MidpointRounding.AwayFromZero)

                            .Tax = Math.Max(.Tax, TaxMarried)

                        Case Else

                    End Select
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Repeats the TaxCalc arithmetic so it can add a CalcDesc line when the floor applies; both
    ''' methods must change together, or the explanation will disagree with the tax.
    ''' </summary>
    Protected Overrides Sub TaxCalcDesc(ByVal TheTax As alteviaTax)
        MyBase.TaxCalcDesc(TheTax)
        With TheTax
            Dim uiPromptStatus As IPrompt = .TaxDescription.UIPrompts(.TaxDescription.MaritalIndex)
            Dim pcStatus As alteviaCodeDescPair = uiPromptStatus.PickList.Item(.SelectedStatus)
            Dim TaxTable As alteviaTaxTable
            Dim TaxableEarnings As Double
            Dim TaxBracket As alteviaTaxBracket
            Dim Msg As String

            Select Case pcStatus.Code
                Case "S"
                    Exit Sub

                Case "M"
                    Exit Sub

                Case Else
                    Dim TaxSingle As Double
                    Dim TaxMarried As Double

                    TaxTable = .SelectedDefinition.TaxTables.Item(CType(pcStatus.Tag, String))
                    TaxableEarnings = mEarningsWrapper.TaxableEarnings(mTaxObjId, _
                                                                       pbExclude.PrimaryWagesOnly, _
                                                                       .SelectedDefinition.PreTaxRec)
                    If TaxableEarnings < 0 Then TaxableEarnings = TaxableEarnings * -1
                    TaxableEarnings = Annualize(TaxableEarnings)

                    Select Case pcStatus.Code
                        Case "US"  'STD allowance on first $ only

                            TaxableEarnings = TaxableEarnings - mStdAllow
                            TaxBracket = TaxTable.TaxBracket(TaxableEarnings)
                            TaxSingle = Math.Round((TaxBracket.BaseTax _
                                                    + (TaxableEarnings _
                                                       - TaxBracket.StartingAmt) _
                                                    * TaxBracket.TaxRate _
                                                    ) * 0.5, 2, MidpointRounding.AwayFromZero)
                            ' The comparison is strict, so when the floor equals the base tax
                            ' nothing changes and no message is added.
                            If TheTax.Tax < TaxSingle Then
                                .Tax = TaxSingle
                                ' {0:C} formats the raised tax as currency in the current culture.
                                Msg = String.Format("Tax is less then 50% of 'Single' claiming 1; Tax is now {0:C}", .Tax)
                                .CalcDesc.Add(Msg)
                            End If
                        Case "UM"  'STD allowance on first $ only

                            TaxableEarnings = TaxableEarnings - (mStdAllow * 2)
                            TaxBracket = TaxTable.TaxBracket(TaxableEarnings)
                            TaxMarried = Math.Round((TaxBracket.BaseTax _
                                                     + (TaxableEarnings _
                                                        - TaxBracket.StartingAmt) _
                                                     * TaxBracket.TaxRate _
                                                     ) * 0.5, 2, MidpointRounding.AwayFromZero)
                            ' Same strict comparison as the US branch; here the floor comes from
                            ' two allowances and the M table.
                            If TheTax.Tax < TaxMarried Then
                                .Tax = TaxMarried
                                Msg = String.Format("Tax is less then 50% of 'Married' claiming 2; Tax is now {0:C}", .Tax)
                                .CalcDesc.Add(Msg)
                            End If
                        Case Else
                    End Select
            End Select
        End With
    End Sub

#End Region

End Class  'alteviaNE0801
