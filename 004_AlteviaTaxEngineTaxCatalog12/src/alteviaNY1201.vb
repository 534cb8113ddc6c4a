' Builds New York's employee tax catalog once, in the shared constructor. It covers state
' withholding with single and married graduated tables, SDI, and a city income tax whose
' definition is <None>, NYC(R), Yonkers(R) or Yonkers(NR), each with its UI prompts. The instance
' constructor copies that shared setup into the base class and then runs the base tax
' initializers. The calculation overrides handle only the city tax. They read the status from
' fixed prompt positions and branch to exempt, flat rate, Yonkers tax-on-tax, the Yonkers
' nonresident exclusion or NYC brackets. Option Compare Text makes the Select Case name and code
' matches case-insensitive.
Option Compare Text
#Region "Imports..."
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxCatalog12.DateChange
#End Region

Public NotInheritable Class alteviaNY1201
  Inherits alteviaTaxObject

#Region "Private Fields..."
  ''' <summary>
  ''' Shared configuration, filled in once by Init and copied into the base class fields by every
  ''' new instance.
  ''' </summary>
  Private Shared mTaxObjId As pbTaxObjId
  Private Shared mTaxObjName As String
  Private Shared mEffectiveDate As System.DateTime
  Private Shared mImplementationDate As System.DateTime
  ''' <summary>
  ''' Employee descriptions in add order: withholding at index 0, SDI at 1, city tax at 2.
  ''' InitOtherTaxes reads index 0, so this order matters.
  ''' </summary>
  Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
  ''' <summary>
  ''' Created empty; nothing in this class adds an employer tax to it.
  ''' </summary>
  Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
  ''' <summary>
  ''' Also the default for the withholding Flat % prompt. Init sets it to 9.62%, the same rate as
  ''' the top row of both withholding tables.
  ''' </summary>
  Private Shared mDeftSupRate As Double
  Private Shared mBonusRate As Double
  Private Shared mBonusRateTip As String = ""
  Private Shared mNYCTxDesc As alteviaTaxDescription
  ''' <summary>
  ''' The SDI table is built from these three constants: 0.5% of wages, with the cap 6,240 × 0.005 =
  ''' 31.20 equal to mMaxSdiTax.
  ''' </summary>
  Private Const mSdiRate As Double = 0.005
  Private Const mMaxSdiWages As Double = 6240
  Private Const mMaxSdiTax As Double = 31.2
  Private Const mStdAllow As Double = 1000
  Private Const mNycStdAllow As Double = 1000
  ''' <summary>
  ''' Serves as both the top NYC bracket rate (from 500,000) and the default of the NYC Flat%
  ''' prompt.
  ''' </summary>
  Private Const mNycDeftSupRate As Double = 0.0425
  ''' <summary>
  ''' Only the default of the Yonkers resident Flat% prompt; the resident tax itself comes from the
  ''' 15% tax-on-tax row.
  ''' </summary>
  Private Const mYonkersRDeftSupRate As Double = 0.01443
  ''' <summary>
  ''' Default of the Yonkers nonresident flat prompt and the rate YonkersNRDesc applies; YonkersNR
  ''' uses the same 0.005 as a literal.
  ''' </summary>
  Private Const mYonkersNRDeftSupRate As Double = 0.005
#End Region

#Region "New Shared and Instance Constructors..."
  ''' <summary>
  ''' Runs once before the type is first used, so every instance shares the descriptions built here.
  ''' </summary>
  Shared Sub New()
    Call Init()
  End Sub
  Private Shared Sub Init()
    mTaxObjId = pbTaxObjId.NY22
    mTaxObjName = "New York"
    mEffectiveDate = ChangeDate("1-1-2012")
    mImplementationDate = ChangeDate("1-1-2012")
    mDeftSupRate = 0.0962
    mBonusRate = 0.0962

    mBonusRateTip = ""

    ' InitWH must run first: InitOtherTaxes takes the city definitions' pre-tax recognizer from
    ' the withholding definition that InitWH adds at index 0.
    Call InitWH()
    Call InitOtherTaxes()
  End Sub
  Private Shared Sub InitWH()
    Dim td As alteviaTaxDefinition
    Dim tt As alteviaTaxTable
    Dim pickList As alteviaPickList
    Dim prompt As alteviaPrompt
    Dim statusPrompt As alteviaPrompt
    Dim Tax As alteviaTaxDescription

    td = New alteviaTaxDefinition
    td.TaxRateType = pbTaxRateType.GraduatedBracketPlusAddon
    td.Name = "W/H"
    td.ReqWholeDollarRound = False
    td.DeftRate = mDeftSupRate
    ' The four city tax definitions are later given this same PreTaxRec, so the plans marked here
    ' apply to them too.
    td.PreTaxRec = New alteviaPreTaxRecognizer(True)
    td.PreTaxRec.RecognizePlan(pbPreTaxType.Section125) = True
    td.PreTaxRec.RecognizePlan(pbPreTaxType.Section401k) = True

    ' Rows are starting amount, base tax and rate, added from highest to lowest. Each base tax
    ' follows, to the whole dollar, from the row below it, e.g. 320 + (11,000 − 8,000) × 0.045 =
    ' 455. The status pick list below tags S and M with these table names.
    tt = td.TaxTables.Add("S")
    tt.Add(1050000, 97601, 0.0962)
    tt.Add(1000000, 73091, 0.4902)
    tt.Add(250000, 17966, 0.0735)
    tt.Add(200000, 13891, 0.0815)
    tt.Add(150000, 10316, 0.0715)
    tt.Add(100000, 6276, 0.0808)
    tt.Add(90000, 5518, 0.0758)
    tt.Add(75000, 4521, 0.0665)
    tt.Add(20000, 973, 0.0645)
    tt.Add(13000, 560, 0.059)
    tt.Add(11000, 455, 0.0525)
    tt.Add(8000, 320, 0.045)
    tt.Add(0, 0, 0.04)

    ' The married table repeats the single rows up to 75,000 and then diverges, e.g. 6,246 +
    ' 50,000 × 0.0778 = 10,136 at 150,000.
    tt = td.TaxTables.Add("M")
    tt.Add(2050000, 193886, 0.0962)
    tt.Add(2000000, 149676, 0.8842)
    tt.Add(1000000, 73176, 0.0765)
    tt.Add(350000, 25401, 0.0735)
    tt.Add(300000, 21326, 0.0815)
    tt.Add(200000, 14176, 0.0715)
    tt.Add(150000, 10136, 0.0808)
    tt.Add(100000, 6246, 0.0778)
    tt.Add(90000, 5518, 0.0728)
    tt.Add(75000, 4521, 0.0665)
    tt.Add(20000, 973, 0.0645)
    tt.Add(13000, 560, 0.059)
    tt.Add(11000, 455, 0.0525)
    tt.Add(8000, 320, 0.045)
    tt.Add(0, 0, 0.04)

    Tax = New alteviaTaxDescription
    Tax.ExcludeCode = pbExclude.NY_Wh
    Tax.ShortName = "W/H"
    mEmpTaxDecs.Add(Tax)
    Tax.LongName = "Withholding Tax"
    Tax.TaxDefinitions = New alteviaTaxDefinitions
    Tax.TaxType = pbTaxType.Local_Withholding
    Tax.TaxDefinitions.Add(td)

    ' S and M carry an amount and a tag naming a table; L and X carry neither. The prompt rules
    ' below use them: L shows Flat %, while X and L hide Dependents.
    pickList = New alteviaPickList
    Call pickList.Add("S", "Single", 6975, "S")
    Call pickList.Add("M", "Married", 7475, "M")
    Call pickList.Add("L", "L-Flat %")
    Call pickList.Add("X", "Exempt")

    ' The add order fixes the prompt positions: status 0, dependents 1, flat % 2, added W/H 3.
    statusPrompt = New alteviaPrompt
    statusPrompt.PickList = pickList
    statusPrompt.Desc = "Status"
    statusPrompt.Type = pbPromptType.List
    statusPrompt.ValueType = pbPromptValueType.String
    statusPrompt.DeftValue = "M"
    Call Tax.UIPrompts.Add(statusPrompt)

    ' Shown only when the status is neither X nor L; AssocValue holds 1,000 per dependent.
    prompt = New alteviaPrompt
    prompt.Desc = "Dependents"
    prompt.Type = pbPromptType.Number
    prompt.SubType = pbPromptSubType.Dependents
    prompt.ValueType = pbPromptValueType.DTDTP
    prompt.DeftValue = 0
    prompt.AssocValue = 1000.0#
    prompt.PromptWhen = pbPromptWhen.DependentsNotOn
    prompt.DependentsOnPrompt = statusPrompt
    prompt.DependentsOnValuesArray = New System.Collections.ArrayList(2)
    prompt.DependentsOnValuesArray.Add("X")
    prompt.DependentsOnValuesArray.Add("L")
    Call Tax.UIPrompts.Add(prompt)

    ' Shown only for status L, starting from the 9.62% default.
    prompt = New alteviaPrompt
    prompt.Desc = "Flat %"
    prompt.Type = pbPromptType.Percent
    prompt.ValueType = pbPromptValueType.Rate
    prompt.DeftValue = mDeftSupRate
    prompt.PromptWhen = pbPromptWhen.DependentsOn
    prompt.DependentsOnPrompt = statusPrompt
    prompt.DependentsOnValuesArray = New System.Collections.ArrayList(1)
    prompt.DependentsOnValuesArray.Add("L")
    Call Tax.UIPrompts.Add(prompt)

    prompt = New alteviaPrompt
    prompt.Desc = "Added W/H"
    prompt.Type = pbPromptType.pbAddedWh
    prompt.ValueType = pbPromptValueType.ADTDTP
    prompt.DeftValue = 0
    Call Tax.UIPrompts.Add(prompt)

  End Sub
  Private Shared Sub InitOtherTaxes()
    Dim TaxDesc As alteviaTaxDescription
    Dim pickList As alteviaPickList
    Dim TaxDef As alteviaTaxDefinition
    Dim textPrompt As alteviaPrompt
    Dim statusPrompt As alteviaPrompt
    Dim prompt As alteviaPrompt
    Dim TaxTable As alteviaTaxTable
    Dim NycTxDef As alteviaTaxDefinition
    'NY SDI
    TaxDef = New alteviaTaxDefinition
    TaxDef.Name = "SDI"
    TaxDef.PreTaxRec = New alteviaPreTaxRecognizer(False)
    TaxDef.TaxRateType = pbTaxRateType.SupLaborTerTax3
    ' Two rows from the SDI constants: 0.5% from zero and, from 6,240, a fixed 31.20 at a zero
    ' rate.
    TaxTable = TaxDef.TaxTables.Add("SDI")
    TaxTable.Add(mMaxSdiWages, mMaxSdiTax, 0)
    TaxTable.Add(0, 0, mSdiRate)
    TaxDesc = New alteviaTaxDescription
    TaxDesc.TaxDefinitions = New alteviaTaxDefinitions
    TaxDesc.TaxDefinitions.Add(TaxDef)
    TaxDesc.ExcludeCode = pbExclude.NY_SDI
    TaxDesc.ShortName = "SDI"
    TaxDesc.LongName = "Statutory Disability Insurance"
    TaxDesc.TaxType = pbTaxType.Local_SupplementalTaxOnWithholding
    ' Lets the SDI rate be edited, defaulting to mSdiRate.
    textPrompt = New alteviaPrompt
    textPrompt.Desc = "SDI %"
    textPrompt.Type = pbPromptType.pbRate
    textPrompt.ValueType = pbPromptValueType.Rate
    textPrompt.DeftValue = mSdiRate
    Call TaxDesc.UIPrompts.Add(textPrompt)
    mEmpTaxDecs.Add(TaxDesc)
    'City Income Tax
    TaxDesc = New alteviaTaxDescription
    TaxDesc.ExcludeCode = pbExclude.NY_CITY
    TaxDesc.ShortName = "City Tax"
    TaxDesc.LongName = "City Income Tax"
    TaxDesc.TaxDefinitions = New alteviaTaxDefinitions
    TaxDesc.TaxType = pbTaxType.Local_LocalIncomeTax
    ' Prompt 0 of the city tax. Its codes are identical to the four definition names added at the
    ' end of this method, and the calculation compares SelectedDefinition.Name against those same
    ' strings.
    textPrompt = New alteviaPrompt
    textPrompt.Desc = TaxDesc.ShortName
    textPrompt.Type = pbPromptType.CodeDesc
    textPrompt.ValueType = pbPromptValueType.String
    textPrompt.DeftValue = "<None>"
    pickList = New alteviaPickList
    With pickList
      Call .Add("<None>", "<None>")
      Call .Add("NYC(R)", "NYC(R)")
      Call .Add("Yonkers(R)", "Yonkers(R)")
      Call .Add("Yonkers(NR)", "Yonkers(NR)")
    End With
    textPrompt.PickList = pickList
    Call TaxDesc.UIPrompts.Add(textPrompt)
    mEmpTaxDecs.Add(TaxDesc)
    'NYC Status
    pickList = New alteviaPickList
    With pickList
      Call .Add("S", "Single", 5000, "S")
      Call .Add("M", "Married", 5500, "M")
      Call .Add("L", "L-Flat %")
      Call .Add("X", "Exempt")
    End With
    ' Prompt 1, read as the NYC(R) status and shown only for the NYC(R) choice. Inserting or
    ' reordering city prompts shifts the fixed indexes 1, 2, 4 and 6 that the calculation reads.
    statusPrompt = New alteviaPrompt
    statusPrompt.PickList = pickList
    statusPrompt.Desc = "NYC Status"
    statusPrompt.Type = pbPromptType.List
    statusPrompt.ValueType = pbPromptValueType.String
    statusPrompt.DeftValue = "M"
    statusPrompt.PromptWhen = pbPromptWhen.DependentsOn
    statusPrompt.DependentsOnPrompt = textPrompt
    statusPrompt.DependentsOnValuesArray = New System.Collections.ArrayList(1)
    statusPrompt.DependentsOnValuesArray.Add("NYC(R)")
    Call TaxDesc.UIPrompts.Add(statusPrompt)
    'NYC Dependents
    prompt = New alteviaPrompt
    ' Prompt 2: NycR multiplies its value by this AssocValue of 1,000 to get the dependent
    ' deduction. It is hidden for statuses X and L.
    prompt.Desc = "Depends"
    prompt.Type = pbPromptType.Number
    prompt.SubType = pbPromptSubType.Dependents
    prompt.ValueType = pbPromptValueType.DTDTP
    prompt.DeftValue = 0
    prompt.AssocValue = 1000.0#
    prompt.PromptWhen = pbPromptWhen.DependentsNotOn
    prompt.DependentsOnPrompt = statusPrompt
    prompt.DependentsOnValuesArray = New System.Collections.ArrayList(2)
    prompt.DependentsOnValuesArray.Add("X")
    prompt.DependentsOnValuesArray.Add("L")
    Call TaxDesc.UIPrompts.Add(prompt)
    'NYC FlatPercent
    prompt = New alteviaPrompt
    ' Prompt 3, shown only when the NYC status is L.
    prompt.Desc = "NYC Flat%"
    prompt.Type = pbPromptType.Percent
    prompt.ValueType = pbPromptValueType.Rate
    prompt.DeftValue = mNycDeftSupRate
    prompt.PromptWhen = pbPromptWhen.DependentsOn
    prompt.DependentsOnPrompt = statusPrompt
    prompt.DependentsOnValuesArray = New System.Collections.ArrayList(1)
    prompt.DependentsOnValuesArray.Add("L")
    Call TaxDesc.UIPrompts.Add(prompt)
    'City/Yonkers Status
    pickList = New alteviaPickList
    With pickList
      Call .Add("N", "Normal")
      Call .Add("L", "L-Flat %")
      Call .Add("X", "Exempt")
    End With
    ' Prompt 4, read as the Yonkers(R) status. Its N, L and X entries have no amounts or tags,
    ' which the Yonkers paths never use.
    statusPrompt = New alteviaPrompt
    statusPrompt.PickList = pickList
    statusPrompt.Desc = "City Status"
    statusPrompt.Type = pbPromptType.List
    statusPrompt.ValueType = pbPromptValueType.String
    statusPrompt.DeftValue = "N"
    statusPrompt.PromptWhen = pbPromptWhen.DependentsOn
    statusPrompt.DependentsOnPrompt = textPrompt
    statusPrompt.DependentsOnValuesArray = New System.Collections.ArrayList(1)
    statusPrompt.DependentsOnValuesArray.Add("Yonkers(R)")
    Call TaxDesc.UIPrompts.Add(statusPrompt)
    'City/Yonkers FlatPercent
    prompt = New alteviaPrompt
    ' Prompt 5, shown for Yonkers(R) status L.
    prompt.Desc = "City Flat%"
    prompt.Type = pbPromptType.Percent
    prompt.ValueType = pbPromptValueType.Rate
    prompt.DeftValue = mYonkersRDeftSupRate
    prompt.PromptWhen = pbPromptWhen.DependentsOn
    prompt.DependentsOnPrompt = statusPrompt
    prompt.DependentsOnValuesArray = New System.Collections.ArrayList(1)
    prompt.DependentsOnValuesArray.Add("L")
    Call TaxDesc.UIPrompts.Add(prompt)
    'City/Yonkers Status
    pickList = New alteviaPickList
    With pickList
      Call .Add("N", "Normal")
      Call .Add("L", "L-Flat %")
      Call .Add("X", "Exempt")
    End With
    ' Prompt 6, read as the Yonkers(NR) status; it has the same codes as prompt 4 but is tied to
    ' the Yonkers(NR) choice.
    statusPrompt = New alteviaPrompt
    statusPrompt.PickList = pickList
    statusPrompt.Desc = "City Status"
    statusPrompt.Type = pbPromptType.List
    statusPrompt.ValueType = pbPromptValueType.String
    statusPrompt.DeftValue = "N"
    statusPrompt.PromptWhen = pbPromptWhen.DependentsOn
    statusPrompt.DependentsOnPrompt = textPrompt
    statusPrompt.DependentsOnValuesArray = New System.Collections.ArrayList(1)
    statusPrompt.DependentsOnValuesArray.Add("Yonkers(NR)")
    Call TaxDesc.UIPrompts.Add(statusPrompt)
    'City/Yonkers FlatPercent
    prompt = New alteviaPrompt
    ' Prompt 7, shown for Yonkers(NR) status L.
    prompt.Desc = "City Flat%"
    prompt.Type = pbPromptType.pbSuplemental
    prompt.ValueType = pbPromptValueType.Rate
    prompt.DeftValue = mYonkersNRDeftSupRate
    prompt.PromptWhen = pbPromptWhen.DependentsOn
    prompt.DependentsOnPrompt = statusPrompt
    prompt.DependentsOnValuesArray = New System.Collections.ArrayList(1)
    prompt.DependentsOnValuesArray.Add("L")
    Call TaxDesc.UIPrompts.Add(prompt)
    'Added WH
    prompt = New alteviaPrompt
    ' Prompt 8, hidden only when the city choice is <None>.
    prompt.Desc = "Cty Ad'd W/H"
    prompt.Type = pbPromptType.pbAddedWh
    prompt.ValueType = pbPromptValueType.ADTDTP
    prompt.DeftValue = 0
    prompt.PromptWhen = pbPromptWhen.DependentsNotOn
    prompt.DependentsOnPrompt = textPrompt
    prompt.DependentsOnValuesArray = New System.Collections.ArrayList(1)
    prompt.DependentsOnValuesArray.Add("<None>")
    Call TaxDesc.UIPrompts.Add(prompt)
    'PreTax Recognizer
    Dim preTaxRec As alteviaPreTaxRecognizer
    ' Index 0 is the withholding description from InitWH, so all four city definitions reuse its
    ' recognizer.
    preTaxRec = (mEmpTaxDecs(0).TaxDefinitions(0).PreTaxRec)
    ' Definitions are added in the same order as the city pick list; <None> has a single all-zero
    ' row.
    NycTxDef = New alteviaTaxDefinition
    TaxTable = NycTxDef.TaxTables.Add("")
    NycTxDef.Name = "<None>"
    NycTxDef.PreTaxRec = preTaxRec
    NycTxDef.TaxRateType = pbTaxRateType.Bracket
    TaxTable.Add(0, 0, 0)
    TaxDesc.TaxDefinitions.Add(NycTxDef)
    NycTxDef = New alteviaTaxDefinition
    NycTxDef.Name = "NYC(R)"
    NycTxDef.PreTaxRec = preTaxRec
    NycTxDef.TaxRateType = pbTaxRateType.GraduatedBracketPlusAddon
    ' The S and M tables are identical, and the status tag selects between them. E.g. at 15,000
    ' the base is 171 + 6,300 × 0.031 ≈ 366.
    TaxTable = NycTxDef.TaxTables.Add("S")
    TaxTable.Add(500000, 19701, mNycDeftSupRate)
    TaxTable.Add(60000, 2101, 0.04)
    TaxTable.Add(25000, 736, 0.039)
    TaxTable.Add(15000, 366, 0.037)
    TaxTable.Add(8700, 171, 0.031)
    TaxTable.Add(8000, 152, 0.0265)
    TaxTable.Add(0, 0, 0.019)
    TaxTable = NycTxDef.TaxTables.Add("M")
    TaxTable.Add(500000, 19701, mNycDeftSupRate)
    TaxTable.Add(60000, 2101, 0.04)
    TaxTable.Add(25000, 736, 0.039)
    TaxTable.Add(15000, 366, 0.037)
    TaxTable.Add(8700, 171, 0.031)
    TaxTable.Add(8000, 152, 0.0265)
    TaxTable.Add(0, 0, 0.019)
    TaxDesc.TaxDefinitions.Add(NycTxDef)
    NycTxDef = New alteviaTaxDefinition
    TaxTable = NycTxDef.TaxTables.Add("")
    NycTxDef.Name = "Yonkers(R)"
    NycTxDef.PreTaxRec = preTaxRec
    ' The calculation reads this 15% from row 0 and multiplies it by the first employee tax's
    ' amount.
    NycTxDef.TaxRateType = pbTaxRateType.TaxOnTax
    TaxTable.Add(0, 0, 0.15)
    TaxDesc.TaxDefinitions.Add(NycTxDef)
    NycTxDef = New alteviaTaxDefinition
    TaxTable = NycTxDef.TaxTables.Add("")
    NycTxDef.Name = "Yonkers(NR)"
    NycTxDef.PreTaxRec = preTaxRec
    ' Yonkers(NR) holds a 0.5% row, but YonkersNR computes with its own rate and exclusion tiers,
    ' not this table.
    NycTxDef.TaxRateType = pbTaxRateType.Bracket
    TaxTable.Add(0, 0, 0.005)
    TaxDesc.TaxDefinitions.Add(NycTxDef)
  End Sub
  'New Instance Constructor
  Friend Sub New(ByVal IsDemo As Boolean)
    ' Shared values are copied into the base fields before the two base initializers are called.
    mIsDemo = IsDemo
    mDemoStatus = "S"
    MyBase.mImplementationDate = mImplementationDate
    MyBase.mTaxObjId = mTaxObjId
    MyBase.mTaxObjName = mTaxObjName
    MyBase.mEffectiveDate = mEffectiveDate
    MyBase.mEmpTaxDecs = mEmpTaxDecs
    MyBase.mEmperTaxDecs = mEmperTaxDecs
    MyBase.mDeftSupRate = mDeftSupRate
    MyBase.mBonusRate = mBonusRate
    MyBase.mBonusRateTip = mBonusRateTip

    Call InitEmpTaxes()
    Call InitEmperTaxes()
  End Sub
#End Region

#Region "Calculation Subroutines..."
  ''' <summary>
  ''' Handles only the city tax and sends other descriptions to the base class. In description mode
  ''' it hands off to the Desc twin, which repeats this arithmetic with text.
  ''' </summary>
  Protected Overrides Sub CalcEmployeeLocalTax(ByVal TheTax As alteviaTax)
    If TheTax.TaxDescription.ExcludeCode <> pbExclude.NY_CITY Then
      MyBase.CalcEmployeeLocalTax(TheTax)
      Exit Sub
    End If
    If mDescCalc = True Then
      Call CalcEmployeeLocalTaxDesc(TheTax)
      Exit Sub
    End If
    Dim negate As Boolean
    Dim ms As alteviaCodeDescPair
    Dim selectdef As String
    With TheTax
      'Clear the calcdescription array
      TheTax.CalcDesc.Clear()
      ' A locked tax keeps its existing Tax; CalcDesc has already been cleared at this point.
      If .Locked = True Then Exit Sub
      ms = Nothing
      selectdef = .SelectedDefinition.Name
      ' The status comes from prompt 1, 4 or 6 according to the definition. A name matching none
      ' of the four cases leaves ms as Nothing, and ms.Code below would then throw.
      Select Case selectdef
        Case "<None>"
          ' <None> zeroes both the tax and the added tax, so any added W/H is dropped.
          .Tax = 0
          .AddedTax = 0
          Exit Sub
        Case "NYC(R)"
          .SelectedStatus = .PromptValues(1)
          ms = .TaxDescription.UIPrompts(1).PickList(.SelectedStatus)

        Case "Yonkers(R)"
          .SelectedStatus = .PromptValues(4)
          ms = .TaxDescription.UIPrompts(4).PickList(.SelectedStatus)
        Case "Yonkers(NR)"
          .SelectedStatus = .PromptValues(6)
          ms = .TaxDescription.UIPrompts(6).PickList(.SelectedStatus)
      End Select

      negate = False
      ' negate is checked afterwards: if it is True, the computed tax's sign is flipped before
      ' added W/H is added.
      .TaxableEarnings = GetTaxableEarnings(TheTax, .SelectedDefinition, negate)

      ' X gives zero. L applies the override rate to per-period earnings rounded to cents, e.g.
      ' 1,000 × 0.0425 = 42.50. Other codes use the definition's own rule.
      Select Case ms.Code
        Case "X"
          .Tax = 0.0#
        Case "L"
          .Tax = System.Math.Round(.TaxableEarnings * .OverRideRate, 2, System.MidpointRounding.AwayFromZero)
        Case Else
          Select Case selectdef
            Case "Yonkers(NR)"
              Call YonkersNR(TheTax)
            Case "Yonkers(R)"
              ' Reads the first employee tax's amount as it stands, so that tax needs to be
              ' calculated first; e.g. 200.00 × 0.15 = 30.00. This branch adds AddedTax itself and
              ' returns before the sign flip.
              .Tax = mEmpTaxes(0).Tax * .SelectedDefinition.TaxTables(0).Item(0).TaxRate
              .Tax = System.Math.Round(.Tax, 2, System.MidpointRounding.AwayFromZero)
              .Tax += .AddedTax
              Exit Sub
            Case "NYC(R)"
              Call NycR(TheTax, ms)
          End Select
      End Select
      If negate = True Then .Tax *= -1
      .Tax += .AddedTax
    End With
  End Sub
  ''' <summary>
  ''' Same branching as CalcEmployeeLocalTax, also logging each step in CalcDesc. Zero taxable
  ''' earnings give a zero tax without looking at the status.
  ''' </summary>
  Protected Overrides Sub CalcEmployeeLocalTaxDesc(ByVal TheTax As alteviaTax)
    If TheTax.TaxDescription.ExcludeCode <> pbExclude.NY_CITY Then
      Call MyBase.CalcEmployeeLocalTaxDesc(TheTax)
      Exit Sub
    End If
    Dim negate As Boolean = False
    Dim taxableearnings As Double
    Dim tax As Double
    Dim desc As String
    With TheTax
      ' Clear the calcdescription array
      TheTax.CalcDesc.Clear()
      ' Start with description
      desc = "**" & mTaxObjName & ": " & .TaxDescription.LongName
      .CalcDesc.Add(desc)
      If .Locked = True Then
        desc = String.Format("Tax is locked at {0:C}", .Tax)
        .CalcDesc.Add(desc)
        Exit Sub
      End If
      Dim MyStatus As alteviaCodeDescPair
      MyStatus = Nothing
      Dim selectdef As String
      selectdef = .SelectedDefinition.Name
      Select Case selectdef
        Case "<None>"
          desc = String.Format("'<None>' selected; tax is 0.00")
          .CalcDesc.Add(desc)
          .Tax = 0
          .AddedTax = 0
          Exit Sub
        Case "NYC(R)"
          .SelectedStatus = .PromptValues(1)
          MyStatus = .TaxDescription.UIPrompts(1).PickList(.SelectedStatus)
        Case "Yonkers(R)"
          .SelectedStatus = .PromptValues(4)
          MyStatus = .TaxDescription.UIPrompts(4).PickList(.SelectedStatus)
        Case "Yonkers(NR)"
          .SelectedStatus = .PromptValues(6)
          MyStatus = .TaxDescription.UIPrompts(6).PickList(.SelectedStatus)
      End Select

      ' Always true for the city description built here, which has four definitions.
      If .TaxDescription.TaxDefinitions.Count() > 1 Then
        desc = String.Format("Calculating tax for: {0}", selectdef)
        .CalcDesc.Add(desc)
      End If

      ' In the zero case, added W/H is still applied by the common step at the end.
      .TaxableEarnings = GetTaxableEarningsDesc(TheTax, .SelectedDefinition, negate)
      If .TaxableEarnings = 0 Then
        desc = "Taxable earnings of $0.00; tax is $0.00"
        .CalcDesc.Add(desc)
        .Tax = 0
      Else
        Select Case MyStatus.Code
          Case "X"
            .Tax = 0.0#
          Case "L"
            .Tax = System.Math.Round(.TaxableEarnings * .OverRideRate, 2, System.MidpointRounding.AwayFromZero)
          Case Else
            Select Case selectdef
              Case "Yonkers(NR)"
                Call YonkersNRDesc(TheTax)
              Case "Yonkers(R)"
                .CalcDesc.Add("Yonkers Resident")
                'Get yonkers rate
                With .SelectedDefinition.TaxTables(0)
                  tax = .Item(0).TaxRate
                End With
                .Tax = mEmpTaxes(0).Tax * tax
                .Tax = Math.Round(.Tax, 2, MidpointRounding.AwayFromZero)
                desc = String.Format("Tax: {0}% of state withholding" & _
                                                " of {1:C} is {2:C}", (tax * 100).ToString, _
                                                mEmpTaxes(0).Tax, .Tax)
                .CalcDesc.Add(desc)
                ' Added W/H is applied here because this branch exits before the common step
                ' below.
                If .AddedTax <> 0 Then
                  taxableearnings = .Tax
                  .Tax += .AddedTax
                  desc = String.Format("{0:C} plus added W/H of {1:C} is {2:C}", _
                                                taxableearnings, .AddedTax, .Tax)
                  .CalcDesc.Add(desc)
                End If
                Exit Sub
              Case "NYC(R)"
                Call NycRDesc(TheTax, MyStatus)
            End Select
        End Select
      End If

      If negate = True Then
        .Tax = -1.0# * .Tax
        desc = String.Format("Reversing sign back; Tax is {0:C}", .Tax)
        .CalcDesc.Add(desc)
      End If

      ' Holds the tax before added W/H, used only in the message text.
      taxableearnings = .Tax
      If .AddedTax <> 0 Then
        .Tax += .AddedTax
        desc = String.Format("{0:C} plus added W/H of {1:C} is {2:C}", _
                                    taxableearnings, .AddedTax, .Tax)
        .CalcDesc.Add(desc)
      End If

    End With

  End Sub
  ''' <summary>
  ''' Annualizes earnings, subtracts a tiered exclusion, takes 0.5% and de-annualizes. E.g.
  ''' annualized 15,000 is in the 20,000 tier: 15,000 − 2,000 = 13,000 × 0.005 = 65.00 a year.
  ''' </summary>
  Private Sub YonkersNR(ByVal TheTax As alteviaTax)
    If mDescCalc = True Then
      Call YonkersNRDesc(TheTax)
      Exit Sub
    End If
    Dim annualizedAmount As Double
    Dim exclusionAmount As Double
    With TheTax
      annualizedAmount = Me.Annualize(.TaxableEarnings)
      ' Tiers are tested top-down. Below 4,000 nothing is due; exactly 4,000 falls in the 10,000
      ' tier, leaving 1,000 and a 5.00 tax. Above 30,000 nothing is excluded.
      Select Case annualizedAmount
        Case Is < 4000
          .Tax = 0
          Exit Sub
        Case Is <= 10000
          exclusionAmount = 3000
        Case Is <= 20000
          exclusionAmount = 2000
        Case Is <= 30000
          exclusionAmount = 1000
        Case Else
          exclusionAmount = 0
      End Select
      annualizedAmount -= exclusionAmount
      ' Rounded to cents on the annual figure, before de-annualizing.
      .Tax = System.Math.Round(annualizedAmount * 0.005, 2, System.MidpointRounding.AwayFromZero)
      .Tax = Me.DeAnnualize(.Tax)
    End With
  End Sub
  ''' <summary>
  ''' Recomputes taxable earnings itself, then follows YonkersNR's tiers while logging each step.
  ''' The annualize and de-annualize lines are logged only when the pay-period factor is not 1.
  ''' </summary>
  Private Sub YonkersNRDesc(ByVal TheTax As alteviaTax)
    Dim exclusionAmount As Double
    Dim desc As String
    Dim wages As Double
    Dim annualizedAmount As Double
    Dim negate As Boolean = False
    With TheTax
      .TaxableEarnings = GetTaxableEarningsDesc(TheTax, .SelectedDefinition, negate)
      wages = .TaxableEarnings
      annualizedAmount = Me.Annualize(.TaxableEarnings)
      If mPayPeriodMgr.AnnualizationFactor <> 1 Then
        desc = String.Format("{0:C} annualized is {1:C}", wages, annualizedAmount)
        .CalcDesc.Add(desc)
      End If
      Select Case annualizedAmount
        Case Is < 4000
          desc = "Taxable earnings < $4,000.00; tax is $0.00"
          .CalcDesc.Add(desc)
          .Tax = 0
          Exit Sub
        Case Is <= 10000
          desc = "Taxable earnings <= $10,000.00; exclusion is $3,000.00"
          .CalcDesc.Add(desc)
          exclusionAmount = 3000
        Case Is <= 20000
          desc = "Taxable earnings <= $20,000.00; exclusion is $2,000.00"
          .CalcDesc.Add(desc)
          exclusionAmount = 2000
        Case Is <= 30000
          desc = "Taxable earnings <= $30,000.00; exclusion is $1,000.00"
          .CalcDesc.Add(desc)
          exclusionAmount = 1000
        Case Else
          desc = "Taxable earnings > $30,000.00; exclusion is $0.00"
          .CalcDesc.Add(desc)
          exclusionAmount = 0
      End Select
      wages = annualizedAmount
      annualizedAmount -= exclusionAmount
      If exclusionAmount > 0 Then
        desc = String.Format("{0:C} les exclusion of {1:C} is {2:C}", wages, exclusionAmount, annualizedAmount)
        .CalcDesc.Add(desc)
      End If
      ' mYonkersNRDeftSupRate equals the 0.005 literal used in YonkersNR, so both paths give the
      ' same tax.
      .Tax = System.Math.Round(annualizedAmount * mYonkersNRDeftSupRate, 2, System.MidpointRounding.AwayFromZero)
      desc = String.Format("Tax: {0}% of {1:C} is {2:C}", (mYonkersNRDeftSupRate * 100).ToString, annualizedAmount, .Tax)
      .CalcDesc.Add(desc)
      wages = .Tax
      .Tax = Me.DeAnnualize(.Tax)
      If mPayPeriodMgr.AnnualizationFactor <> 1 Then
        desc = String.Format("{0:C} de-annualized is {1:C}", wages, .Tax)
        .CalcDesc.Add(desc)
      End If
    End With
  End Sub
  ''' <summary>
  ''' Annualizes, subtracts the status allowance and the dependent amount, each floored at zero,
  ''' applies the bracket from the table named by the status tag, then de-annualizes. E.g. married
  ''' at 20,000: minus 5,500 is 14,500; two dependents bring it to 12,500; the 8,700 bracket gives
  ''' 171 + 3,800 × 0.031 = 288.80 a year.
  ''' </summary>
  Private Sub NycR(ByVal TheTax As alteviaTax, ByVal ms As alteviaCodeDescPair)
    With TheTax
      Dim exemption As Double
      Dim basedOn As Double
      Dim annualizedAmount As Double
      Dim dt3 As alteviaTaxBracket
      Dim tt As alteviaTaxTable
      annualizedAmount = Me.Annualize(.TaxableEarnings)
      basedOn = annualizedAmount
      ' The allowance is the status pick-list amount; the result never goes below zero.
      If ms.Value <> 0 Then
        annualizedAmount -= ms.Value
        If annualizedAmount < 0 Then
          annualizedAmount = 0
        End If
      End If
      ' Prompt 2's count times its AssocValue of 1,000; a count of zero or less skips this step.
      exemption = CDbl(.PromptValues(2))
      If exemption > 0 Then
        basedOn = annualizedAmount
        Dim amt As Double = CDbl(.TaxDescription.UIPrompts(2).AssocValue)
        annualizedAmount -= (amt * exemption)
        If annualizedAmount < 0 Then
          annualizedAmount = 0
        End If
      End If
      ' ms.Tag is S or M, naming one of the two NYC tables. The tax is not rounded here before
      ' de-annualizing.
      tt = .SelectedDefinition.TaxTables(ms.Tag)
      dt3 = tt.TaxBracket(annualizedAmount)
      .Tax = dt3.BaseTax + ((annualizedAmount - dt3.StartingAmt) * dt3.TaxRate)
      .Tax = Me.DeAnnualize(.Tax)
    End With
  End Sub
  ''' <summary>
  ''' Same arithmetic as NycR, with text for each reduction, the bracket used and the
  ''' de-annualization.
  ''' </summary>
  Private Sub NycRDesc(ByVal TheTax As alteviaTax, ByVal ms As alteviaCodeDescPair)
    With TheTax
      Dim exemption As Double
      Dim desc As String
      Dim basedOn As Double
      Dim annualizedAmount As Double
      Dim dt3 As alteviaTaxBracket
      Dim tt As alteviaTaxTable
      annualizedAmount = Me.Annualize(TheTax.TaxableEarnings)
      basedOn = annualizedAmount
      If mPayPeriodMgr.AnnualizationFactor <> 1 Then
        desc = String.Format("{0:C} annualized is {1:C}", TheTax.TaxableEarnings, annualizedAmount)
        .CalcDesc.Add(desc)
      End If
      If ms.Value <> 0 Then
        annualizedAmount -= ms.Value
        If annualizedAmount < 0 Then
          annualizedAmount = 0
        End If
        desc = String.Format("{0:N2} reduced by standard exemption of " & _
                                      "{1:N2} is {2:C}", _
                                      basedOn, ms.Value, annualizedAmount)
        .CalcDesc.Add(desc)
      End If
      exemption = CDbl(.PromptValues(2))
      If exemption > 0 Then
        basedOn = annualizedAmount
        Dim amt As Double = CDbl(.TaxDescription.UIPrompts(2).AssocValue)
        annualizedAmount -= (amt * exemption)
        If annualizedAmount < 0 Then
          annualizedAmount = 0
        End If
        desc = String.Format("{0:C} reduced by {1:N0}({2}={3:N0}) is {4:C}", _
                                      basedOn, exemption, "Dependents", amt, annualizedAmount)
        .CalcDesc.Add(desc)
      End If
      tt = .SelectedDefinition.TaxTables(ms.Tag)
      dt3 = tt.TaxBracket(annualizedAmount)
      .Tax = dt3.BaseTax + ((annualizedAmount - dt3.StartingAmt) * dt3.TaxRate)
      desc = String.Format("Tax: {0:C} plus {1}% of amount over {2:C}" & _
                                " is {3:C}", dt3.BaseTax, (dt3.TaxRate * 100).ToString, _
                                dt3.StartingAmt, .Tax)
      .CalcDesc.Add(desc)
      basedOn = .Tax
      .Tax = Me.DeAnnualize(.Tax)
      If mPayPeriodMgr.AnnualizationFactor <> 1 Then
        desc = String.Format("{0:C} de-annualized is {1:C}", basedOn, .Tax)
        .CalcDesc.Add(desc)
      End If

    End With

  End Sub
#End Region

End Class
