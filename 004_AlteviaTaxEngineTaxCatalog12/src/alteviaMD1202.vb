' Configures the tax object for one state's withholding and county income taxes. It also overrides
' the base calculation to add a low-earnings cutoff and a capped standard deduction. A shared
' constructor builds the descriptions once: Init sets identity and rates, InitWH adds the
' graduated withholding description and its prompts, and InitOtherTaxes adds the county
' description. InitOtherTaxes reuses the withholding pre-tax recognizer, so it must run second.
' Each instance constructor copies the shared values into the base class, and each plain
' calculation hands off to a Desc twin that logs every step to CalcDesc when mDescCalc is set.
Option Compare Text

Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2

''' <summary>
''' Sealed subclass whose data lives in shared fields; it changes the base behaviour only through
''' the overridden hooks below.
''' </summary>
Public NotInheritable Class alteviaMD1202
  Inherits alteviaTaxObject

#Region "Public"

  ''' <summary>
  ''' Shared state filled once by Init and copied into each instance's base fields by the
  ''' constructor.
  ''' </summary>
  Private Shared mTaxObjId As pbTaxObjId
  Private Shared mTaxObjName As String
  Private Shared mEffectiveDate As Date
  Private Shared mImplementationDate As Date
  ''' <summary>
  ''' Employee descriptions in build order: withholding is added first and becomes index 0, which
  ''' InitOtherTaxes reads back, and the county tax comes after it.
  ''' </summary>
  Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
  ''' <summary>
  ''' Employer descriptions; nothing in this class adds to this collection.
  ''' </summary>
  Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
  ''' <summary>
  ''' Serves as both the withholding definition's DeftRate and the default of the Flat % prompt.
  ''' </summary>
  Private Shared mDeftSupRate As Double
  Private Shared mBonusRate As Double
  Private Shared mBonusRateTip As String = ""

  ''' <summary>
  ''' Runs Init once, before the class is first used, so every instance copies the same prebuilt
  ''' descriptions.
  ''' </summary>
  Shared Sub New()
    Init()
  End Sub

  '   For each of the following type of taxes, initialize the internal,
  '     private representation of the four tax components. The customization
  '      routines, in this module, are very similar to the TaxObject layer.
  '       Preocupation in this section should be externalizing the data into
  '        the actual tax objects. All other code should be generic.
  '
  Private Shared Sub Init()
    mTaxObjId = pbTaxObjId.MD1202
    mTaxObjName = "MaryLand"
    mEffectiveDate = DateChange.ChangeDate("1-1-2012")
    mImplementationDate = DateChange.ChangeDate("6-15-2011")
    mDeftSupRate = 0.0575
    mBonusRate = 0.0575
    mBonusRateTip = ""
    ' InitWH must come first, because InitOtherTaxes takes the pre-tax recognizer from
    ' mEmpTaxDecs(0).
    InitWH()
    InitOtherTaxes()
  End Sub

  Private Shared Sub InitWH()
    Dim Table As alteviaTaxTable
    Dim Bkt As alteviaTaxBracket

    ' Graduated definition; the tables are keyed by the S and M status codes from the pick list
    ' below.
    Dim TaxDef As New alteviaTaxDefinition()
    With TaxDef
      .TaxRateType = pbTaxRateType.GraduatedStep
      .Name = "W/H"
      .ReqWholeDollarRound = False
      .DeftRate = mDeftSupRate
      .PreTaxRec = New alteviaPreTaxRecognizer(True)
      .TaxTables = New alteviaTaxTables
      'Single:
      Table = .TaxTables.Add("S")
      ' Brackets run from the highest threshold down as threshold, base tax, rate, and each base
      ' is the tax on the brackets beneath it: 100,000 at 4.75% is 4,750, plus 25,000 at 5% is
      ' 6,000, plus 25,000 at 5.25% is 7,312.50, plus 100,000 at 5.5% is 12,812.50.
      Bkt = Table.Add(250000, 12812.5, 0.0575)
      Bkt = Table.Add(150000, 7312.5, 0.055)
      Bkt = Table.Add(125000, 6000.0, 0.0525)
      Bkt = Table.Add(100000, 4750.0, 0.05)
      Bkt = Table.Add(0, 0.0, 0.0475)

      'Married:
      Table = .TaxTables.Add("M")
      ' Same layout for married: 150,000 at 4.75% is 7,125, plus 25,000 at 5% is 8,375, plus
      ' 50,000 at 5.25% is 11,000, plus 75,000 at 5.5% is 15,125.
      Bkt = Table.Add(300000, 15125.0, 0.0575)
      Bkt = Table.Add(225000, 11000.0, 0.055)
      Bkt = Table.Add(175000, 8375.0, 0.0525)
      Bkt = Table.Add(150000, 7125, 0.05)
      Bkt = Table.Add(0, 0, 0.0475)
    End With

    Dim TaxDesc As New alteviaTaxDescription
    With TaxDesc
      ' An ExcludeCode of Tax, not SDI, keeps withholding on the base class's taxable-earnings
      ' path in GetTaxableEarnings.
      .ExcludeCode = pbExclude.Tax
      .ShortName = "W/H"
      ' This is the first Add in the class, so the withholding description becomes index 0 of
      ' mEmpTaxDecs.
      mEmpTaxDecs.Add(TaxDesc)
      .LongName = "Withholding Tax"
      .TaxDefinitions = New alteviaTaxDefinitions
      .TaxType = pbTaxType.Withholding
      .TaxDefinitions.Add(TaxDef)
    End With

    ' CalcEmployeeWHTax and its Desc twin send the X and L codes straight to the base calculation;
    ' S and M go through the low-earnings check.
    Dim PickList As New alteviaPickList
    PickList.Add("S", "Single", 0, "S")
    PickList.Add("M", "Married", 0, "M")
    PickList.Add("L", "L-Flat %", 0, "L")
    PickList.Add("X", "Exempt", 0, "X")

    ' Added first, so it is prompt 0 of the withholding description; the default status is
    ' Married.
    Dim StatusPr As New alteviaPrompt
    With StatusPr
      .PickList = PickList
      .Desc = "Status"
      .Type = pbPromptType.Status
      .ValueType = pbPromptValueType.IsString
      .DeftValue = "M"
    End With
    TaxDesc.UIPrompts.Add(StatusPr)

    ' Added second, so it is prompt 1, the index GetTaxableEarnings reads as the exemption count;
    ' each exemption is worth mStdAllow, 3,200. Reordering these prompts would change which value
    ' is read there.
    Dim ExemptPr As New alteviaPrompt
    With ExemptPr
      .Desc = "Exemptions"
      .Type = pbPromptType.Code
      .SubType = pbPromptSubType.Exemptions
      .ValueType = pbPromptValueType.Int
      .DeftValue = 0
      .AssocValue = mStdAllow
      .PromptWhen = pbPromptWhen.UsePrompt
      .DependentsOnPrompt = StatusPr
      .DependentsOnValuesArray = New ArrayList(2)
      .DependentsOnValuesArray.Add("X")
      .DependentsOnValuesArray.Add("L")
      TaxDesc.UIPrompts.Add(ExemptPr)
    End With

    ' Flat-rate prompt tied to status L, defaulting to the same 5.75% as the supplemental rate.
    Dim SupplPr As New alteviaPrompt
    With SupplPr
      .Desc = "Flat %"
      .Type = pbPromptType.SupplRate
      .ValueType = pbPromptValueType.Rate
      .DeftValue = mDeftSupRate
      .PromptWhen = pbPromptWhen.ShowPrompt
      .DependentsOnPrompt = StatusPr
      .DependentsOnValuesArray = New ArrayList(1)
      .DependentsOnValuesArray.Add("L")
      TaxDesc.UIPrompts.Add(SupplPr)
    End With

    Dim AddWH As New alteviaPrompt
    With AddWH
      .Desc = "Added W/H"
      .Type = pbPromptType.AddWH
      .ValueType = pbPromptValueType.Dollar
      .DeftValue = 0
      TaxDesc.UIPrompts.Add(AddWH)
    End With

  End Sub       'InitWh

  ''' <summary>
  ''' Builds the county income tax: one description with a "None" choice and one flat-rate
  ''' definition per county, all sharing the withholding pre-tax recognizer.
  ''' </summary>
  Private Shared Sub InitOtherTaxes()
    '  County Income Tax
    Dim PreTaxRec As alteviaPreTaxRecognizer
    Dim Bkt As alteviaTaxBracket

    Dim TaxDesc As New alteviaTaxDescription
    With TaxDesc
      ' SDI is the marker that GetTaxableEarnings and GetTaxableEarningsDesc test before applying
      ' the standard deduction and exemptions; with another code, county tax would use the base
      ' taxable earnings unchanged.
      .ExcludeCode = pbExclude.SDI
      .ShortName = "Cnty Tx"
      .LongName = "County Income Tax"
      .TaxDefinitions = New alteviaTaxDefinitions
      .TaxType = pbTaxType.CountyWH
      ' The selection prompt defaults to "None", the Name of the first definition added below.
      Dim SelectPr As New alteviaPrompt
      With SelectPr
        .Desc = TaxDesc.ShortName
        .Type = pbPromptType.Enclosure
        .ValueType = pbPromptValueType.IsString
        .DeftValue = "None"
      End With
      .UIPrompts.Add(SelectPr)
      mEmpTaxDecs.Add(TaxDesc)
    End With

    ' Reads index 0 twice: the withholding description and its only definition, so this line
    ' depends on InitWH having run.
    PreTaxRec = mEmpTaxDecs(0).TaxDefinitions(0).PreTaxRec
    Dim TaxDef As alteviaTaxDefinition
    Dim Table As alteviaTaxTable
    TaxDef = New alteviaTaxDefinition
    'None
    Table = TaxDef.TaxTables.Add("")
    With TaxDef
      .Name = "None"
      .PreTaxRec = PreTaxRec
      .TaxRateType = pbTaxRateType.FlatRate
      ' Rate 0, so this choice carries no county percentage.
      Bkt = Table.Add(0, 0, 0)
      TaxDesc.TaxDefinitions.Add(TaxDef)
    End With
    TaxDef = New alteviaTaxDefinition
    Table = TaxDef.TaxTables.Add("")
    'Allegany Non-MTTC
    With TaxDef
      .PreTaxRec = PreTaxRec
      .TaxRateType = pbTaxRateType.FlatRate
      .Name = "Allegany"
      ' The county pattern: threshold 0, base 0 and a flat rate, here 3.05%.
      Bkt = Table.Add(0, 0, 0.0305)
      TaxDesc.TaxDefinitions.Add(TaxDef)
    End With
    TaxDef = New alteviaTaxDefinition
    Table = TaxDef.TaxTables.Add("")
    'Anne Arundel
    With TaxDef
      .PreTaxRec = PreTaxRec
      .TaxRateType = pbTaxRateType.FlatRate
      .Name = "Anne Arundel"
      Bkt = Table.Add(0, 0, 0.0249)
      TaxDesc.TaxDefinitions.Add(TaxDef)
    End With
    TaxDef = New alteviaTaxDefinition
    'Baltimore
    Table = TaxDef.TaxTables.Add("")
    With TaxDef
      .PreTaxRec = PreTaxRec
      .TaxRateType = pbTaxRateType.FlatRate
      .Name = "Baltimore"
      Bkt = Table.Add(0, 0, 0.0283)
      TaxDesc.TaxDefinitions.Add(TaxDef)
    End With
    TaxDef = New alteviaTaxDefinition
    Table = TaxDef.TaxTables.Add("")
    'Baltimore City
    With TaxDef
      .PreTaxRec = PreTaxRec
      .TaxRateType = pbTaxRateType.FlatRate
      .Name = "Baltimore City"
      Bkt = Table.Add(0, 0, 0.032)
      TaxDesc.TaxDefinitions.Add(TaxDef)
    End With
    TaxDef = New alteviaTaxDefinition
    Table = TaxDef.TaxTables.Add("")
    'Calvert
    With TaxDef
      .PreTaxRec = PreTaxRec
      .TaxRateType = pbTaxRateType.FlatRate
      .Name = "Calvert"
      Bkt = Table.Add(0, 0, 0.028)
      TaxDesc.TaxDefinitions.Add(TaxDef)
    End With
    TaxDef = New alteviaTaxDefinition
    Table = TaxDef.TaxTables.Add("")
    'Caroline
    With TaxDef
      .PreTaxRec = PreTaxRec
      .TaxRateType = pbTaxRateType.FlatRate
      .Name = "Caroline"
      Bkt = Table.Add(0, 0, 0.0263)
      TaxDesc.TaxDefinitions.Add(TaxDef)
    End With
    TaxDef = New alteviaTaxDefinition
    Table = TaxDef.TaxTables.Add("")
    'Carroll
    With TaxDef
      .PreTaxRec = PreTaxRec
      .TaxRateType = pbTaxRateType.FlatRate
      .Name = "Carroll"
      Bkt = Table.Add(0, 0, 0.0305)
      TaxDesc.TaxDefinitions.Add(TaxDef)
    End With
    TaxDef = New alteviaTaxDefinition
    Table = TaxDef.TaxTables.Add("")
    'Cecil
    With TaxDef
      .PreTaxRec = PreTaxRec
      .TaxRateType = pbTaxRateType.FlatRate
      .Name = "Cecil"
      Bkt = Table.Add(0, 0, 0.028)
      TaxDesc.TaxDefinitions.Add(TaxDef)
    End With
    TaxDef = New alteviaTaxDefinition
    Table = TaxDef.TaxTables.Add("")
    'Charles
    With TaxDef
      .PreTaxRec = PreTaxRec
      .TaxRateType = pbTaxRateType.FlatRate
      .Name = "Charles"
      Bkt = Table.Add(0, 0, 0.029)
      TaxDesc.TaxDefinitions.Add(TaxDef)
    End With
    TaxDef = New alteviaTaxDefinition
    Table = TaxDef.TaxTables.Add("")
    'Dorchester
    With TaxDef
      .PreTaxRec = PreTaxRec
      .TaxRateType = pbTaxRateType.FlatRate
      .Name = "Dorchester"
      Bkt = Table.Add(0, 0, 0.0262)
      TaxDesc.TaxDefinitions.Add(TaxDef)
    End With
    TaxDef = New alteviaTaxDefinition
    Table = TaxDef.TaxTables.Add("")
    'Frederick
    With TaxDef
      .PreTaxRec = PreTaxRec
      .TaxRateType = pbTaxRateType.FlatRate
      .Name = "Frederick"
      Bkt = Table.Add(0, 0, 0.0296)
      TaxDesc.TaxDefinitions.Add(TaxDef)
    End With
    TaxDef = New alteviaTaxDefinition
    Table = TaxDef.TaxTables.Add("")
    'Garrett
    With TaxDef
      .PreTaxRec = PreTaxRec
      .TaxRateType = pbTaxRateType.FlatRate
      .Name = "Garrett"
      Bkt = Table.Add(0, 0, 0.0265)
      TaxDesc.TaxDefinitions.Add(TaxDef)
    End With
    TaxDef = New alteviaTaxDefinition
    Table = TaxDef.TaxTables.Add("")
    'Harford
    With TaxDef
      .PreTaxRec = PreTaxRec
      .TaxRateType = pbTaxRateType.FlatRate
      .Name = "Harford"
      Bkt = Table.Add(0, 0, 0.0306)
      TaxDesc.TaxDefinitions.Add(TaxDef)
    End With
    TaxDef = New alteviaTaxDefinition
    Table = TaxDef.TaxTables.Add("")
    'Howard
    With TaxDef
      .PreTaxRec = PreTaxRec
      .TaxRateType = pbTaxRateType.FlatRate
      .Name = "Howard"
      Bkt = Table.Add(0, 0, 0.032)
      TaxDesc.TaxDefinitions.Add(TaxDef)
    End With
    TaxDef = New alteviaTaxDefinition
    Table = TaxDef.TaxTables.Add("")
    'Kent
    With TaxDef
      .PreTaxRec = PreTaxRec
      .TaxRateType = pbTaxRateType.FlatRate
      .Name = "Kent"
      Bkt = Table.Add(0, 0, 0.0285)
      TaxDesc.TaxDefinitions.Add(TaxDef)
    End With
    TaxDef = New alteviaTaxDefinition
    Table = TaxDef.TaxTables.Add("")
    'Montgomery
    With TaxDef
      .PreTaxRec = PreTaxRec
      .TaxRateType = pbTaxRateType.FlatRate
      .Name = "Montgomery"
      Bkt = Table.Add(0, 0, 0.032)
      TaxDesc.TaxDefinitions.Add(TaxDef)
    End With
    TaxDef = New alteviaTaxDefinition
    Table = TaxDef.TaxTables.Add("")
    'Non-Resident
    With TaxDef
      .PreTaxRec = PreTaxRec
      .TaxRateType = pbTaxRateType.FlatRate
      .Name = "Non-Resident"
      ' Non-Resident is listed as a selectable definition alongside the counties, at 1.25%.
      Bkt = Table.Add(0, 0, 0.0125)
      TaxDesc.TaxDefinitions.Add(TaxDef)
    End With
    TaxDef = New alteviaTaxDefinition
    Table = TaxDef.TaxTables.Add("")
    'Prince George's
    With TaxDef
      .PreTaxRec = PreTaxRec
      .TaxRateType = pbTaxRateType.FlatRate
      .Name = "Prince George's"
      Bkt = Table.Add(0, 0, 0.032)
      TaxDesc.TaxDefinitions.Add(TaxDef)
    End With
    TaxDef = New alteviaTaxDefinition
    Table = TaxDef.TaxTables.Add("")
    'Queen Anne
    With TaxDef
      .PreTaxRec = PreTaxRec
      .TaxRateType = pbTaxRateType.FlatRate
      .Name = "Queen Anne's"
      Bkt = Table.Add(0, 0, 0.032)
      TaxDesc.TaxDefinitions.Add(TaxDef)
    End With
    TaxDef = New alteviaTaxDefinition
    Table = TaxDef.TaxTables.Add("")
    'St.Mary's
    With TaxDef
      .PreTaxRec = PreTaxRec
      .TaxRateType = pbTaxRateType.FlatRate
      .Name = "St.Mary's"
      Bkt = Table.Add(0, 0, 0.03)
      TaxDesc.TaxDefinitions.Add(TaxDef)
    End With
    TaxDef = New alteviaTaxDefinition
    Table = TaxDef.TaxTables.Add("")
    'Somerset
    With TaxDef
      .PreTaxRec = PreTaxRec
      .TaxRateType = pbTaxRateType.FlatRate
      .Name = "Somerset"
      Bkt = Table.Add(0, 0, 0.0315)
      TaxDesc.TaxDefinitions.Add(TaxDef)
    End With
    TaxDef = New alteviaTaxDefinition
    Table = TaxDef.TaxTables.Add("")
    'Talbot
    With TaxDef
      .PreTaxRec = PreTaxRec
      .TaxRateType = pbTaxRateType.FlatRate
      .Name = "Talbot"
      Bkt = Table.Add(0, 0, 0.0225)
      TaxDesc.TaxDefinitions.Add(TaxDef)
    End With
    TaxDef = New alteviaTaxDefinition
    Table = TaxDef.TaxTables.Add("")
    'Washington
    With TaxDef
      .PreTaxRec = PreTaxRec
      .TaxRateType = pbTaxRateType.FlatRate
      .Name = "Washington"
      Bkt = Table.Add(0, 0, 0.028)
      TaxDesc.TaxDefinitions.Add(TaxDef)
    End With
    TaxDef = New alteviaTaxDefinition
    Table = TaxDef.TaxTables.Add("")
    'Wicomico
    With TaxDef
      .PreTaxRec = PreTaxRec
      .TaxRateType = pbTaxRateType.FlatRate
      .Name = "Wicomico"
      Bkt = Table.Add(0, 0, 0.031)
      TaxDesc.TaxDefinitions.Add(TaxDef)
    End With
    TaxDef = New alteviaTaxDefinition
    Table = TaxDef.TaxTables.Add("")
    'Worcester
    With TaxDef
      .PreTaxRec = PreTaxRec
      .TaxRateType = pbTaxRateType.FlatRate
      .Name = "Worcester"
      Bkt = Table.Add(0, 0, 0.0125)
      TaxDesc.TaxDefinitions.Add(TaxDef)
    End With


  End Sub

  ''' <summary>
  ''' Copies every shared value into the base fields before calling InitEmpTaxes and InitEmperTaxes,
  ''' so those base routines run against this state's descriptions and rates.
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
    '  Interitance allows for common logic to be sheered
    '    but allow for state depandent functionality (sub classing)
    '      Direct calls should be made to the type of class
    '       by make the verions all use the same names.  Inheritance
    '        features allow calls to be polymorphic errors assured
    '         because the signatures must match.
    InitEmpTaxes()
    ' Employer taxes are initialized from mEmperTaxDecs, which this class leaves empty.
    InitEmperTaxes()
  End Sub

  ''' <summary>
  ''' Withholding: X and L use the base calculation, and so do S and M when annualized earnings
  ''' exceed 5,000; otherwise only added and flat tax apply.
  ''' </summary>
  Protected Overrides Sub CalcEmployeeWHTax(ByVal TheTax As alteviaTax)
    If mDescCalc Then
      CalcEmployeeWHTaxDesc(TheTax)
      Exit Sub
    End If
    Dim MarriedPo As alteviaCodeDescPair
    Dim Total As Double
    With TheTax
      ' Resolves the selected status to its code through the status prompt found at MaritalIndex.
      MarriedPo = .TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList(.SelectedStatus)
      Select Case MarriedPo.Code
        Case "X", "L"
          '   Exempt and flat rate statuses use the standard calculation
          MyBase.CalcEmployeeWHTax(TheTax)
          Exit Sub
      End Select

      '  Check for earnings under 5,000
      Total = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
      ' A negative total, such as a reversal, is flipped so the 5,000 test uses its size.
      If Total < 0 Then Total *= -1
      Total = Annualize(Total)
      ' Only totals strictly above 5,000 reach the tables; exactly 5,000 stays on the low-earnings
      ' path.
      If Total > mBaseWage Then
        '   Individual earnings over 5,000 use table logic
        MyBase.CalcEmployeeWHTax(TheTax)
        Exit Sub
      End If

      '   Do not call the parents calcwhtax because it will check the
      '    base wage
      .Tax = 0

      '  ADDED TAX
      .Tax += .AddedTax

      '  FLAT TAX
      .AddedFlatTax = mEarningsWrapper.GetFlatTax(mTaxObjId)
      ' Below the cutoff the tax is just added W/H plus flat tax; for example, annualized 4,800
      ' with 10 added and 0 flat gives 10.
      .Tax += .AddedFlatTax
      ' Rounds half away from zero, so 10.50 becomes 11.
      If .WholeDollarRound Then
        .Tax = System.Math.Round(.Tax, 0, MidpointRounding.AwayFromZero)
      End If
    End With
  End Sub

  ''' <summary>
  ''' Lowers TaxableEarnings by the standard deduction that GetDeduction computes from annualized
  ''' earnings.
  ''' </summary>
  Protected Overrides Sub OtherPreTaxCredit(ByVal TheTax As alteviaTax)
    With TheTax
      'Deduct standard deduction only for employee withholding tax
      .TaxableEarnings -= GetDeduction(TheTax)
    End With
  End Sub

  ''' <summary>
  ''' Standard deduction: total earnings less excluded and non-taxable amounts, made positive,
  ''' annualized, times 15%, then held between 1,500 and 2,000.
  ''' </summary>
  Private Function GetDeduction(ByVal TheTax As alteviaTax) As Double
    Dim Total As Double = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
    Dim RptType As Double = mEarningsWrapper.GetExcludedAmt(mTaxObjId, TheTax.TaxDescription.ExcludeCode)
    Total -= RptType
    RptType = mEarningsWrapper.GetNonTaxableEarnings(mTaxObjId)
    Total -= RptType
    If Total < 0 Then Total *= -1
    Total = Annualize(Total)

    ' For example, annualized 12,000 gives 1,800, which is kept; 8,000 gives 1,200, raised to
    ' 1,500; 20,000 gives 3,000, cut to 2,000.
    Dim Deduction As Double = System.Math.Round(Total * mStdDedRate, 2, MidpointRounding.AwayFromZero)
    If Deduction > 2000 Then
      Deduction = 2000
    ElseIf Deduction < 1500 Then
      Deduction = 1500
    End If
    Return Deduction
  End Function

  ''' <summary>
  ''' Logging twin of CalcEmployeeWHTax; it adds flat tax before added tax, which reverses the plain
  ''' method's order but gives the same total.
  ''' </summary>
  Protected Overrides Sub CalcEmployeeWHTaxDesc(ByVal TheTax As alteviaTax)
    Dim MarriedPo As alteviaCodeDescPair
    Dim Total As Double
    With TheTax
      MarriedPo = .TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList(.SelectedStatus)
      Select Case MarriedPo.Code
        Case "X", "L"
          '   Exempt and flat rate statuses use the standard calculation
          MyBase.CalcEmployeeWHTaxDesc(TheTax)
          Exit Sub
      End Select

      '  Check for earnings under 5,000
      Total = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
      If Total < 0 Then Total *= -1
      Total = Annualize(Total)
      If Total > mBaseWage Then
        '   Individual earnings over 5,000 use table logic
        MyBase.CalcEmployeeWHTaxDesc(TheTax)
        Exit Sub
      End If

      '   Do not call the parents calcwhtax because it will check the
      '    base wage
      .Tax = 0
      Dim Desc As String
      Desc = String.Format("Annualized Total Earnings of {0:C} not over {1:C}; tax is $0.00", _
             Total, mBaseWage)
      .CalcDesc.Add(Desc)
      ' Holder keeps the running tax before each step so every message can show before and after.
      Dim Holder As Double = .Tax

      '  FLAT TAX
      .AddedFlatTax = mEarningsWrapper.GetFlatTax(mTaxObjId, .CalcDesc)
      .Tax += .AddedFlatTax
      If .AddedFlatTax <> 0 Then
        Desc = String.Format("{0:C} plus separate flat tax of {1:C} is {2:C}", _
               Holder, .AddedFlatTax, .Tax)
        .CalcDesc.Add(Desc)
      End If

      '  ADDED TAX
      Holder = .Tax
      .Tax += .AddedTax
      If .AddedTax <> 0 Then
        Desc = String.Format("{0:C} plus added W/H of {1:C} is {2:C}", _
               Holder, .AddedTax, .Tax)
        .CalcDesc.Add(Desc)
      End If
      '  WHOLE DOLLAR ROUNDING
      Holder = .Tax
      If .WholeDollarRound Then
        .Tax = System.Math.Round(.Tax, 0, MidpointRounding.AwayFromZero)
        ' Rounding is logged only when it actually changed the amount.
        If .Tax <> Holder Then
          Desc = String.Format("Whole dollar rounding requested, tax is {0:C}", .Tax)
          .CalcDesc.Add(Desc)
        End If
      End If


    End With
  End Sub

  ''' <summary>
  ''' GetDeductionDesc writes its own lines first, so the "reduced by" line follows the derivation
  ''' of the deduction.
  ''' </summary>
  Protected Overrides Sub OtherPreTaxCreditDesc(ByVal TheTax As alteviaTax)
    Dim Deduction As Double = GetDeductionDesc(TheTax)
    Dim Desc As String
    With TheTax
      Dim Taxable As Double = .TaxableEarnings
      'Deduct standard deduction only for employee withholding tax
      .TaxableEarnings -= Deduction
      Desc = String.Format("{0:C} reduced by {1:C} is {2:C}", Taxable, _
             Deduction, .TaxableEarnings)
      .CalcDesc.Add(Desc)
    End With

  End Sub

  ''' <summary>
  ''' Logging twin of GetDeduction that must give the same amount; it logs a subtraction only when
  ''' that amount is nonzero.
  ''' </summary>
  Private Function GetDeductionDesc(ByVal TheTax As alteviaTax) As Double
    Dim Total As Double = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
    Dim RptType As Double = mEarningsWrapper.GetExcludedAmt(mTaxObjId, TheTax.TaxDescription.ExcludeCode)
    Dim Desc As String
    Dim TotBefore As Double
    If RptType <> 0 Then
      TotBefore = Total
      Total -= RptType
      Desc = String.Format("Total earnings of {0:C} less excluded earnings of {1:C} is {2:C}", _
             TotBefore, RptType, Total)
      TheTax.CalcDesc.Add(Desc)
    End If
    RptType = mEarningsWrapper.GetNonTaxableEarnings(mTaxObjId)
    If RptType <> 0 Then
      TotBefore = Total
      Total -= RptType
      Desc = String.Format("Total earnings of {0:C} less non-taxable earnings of {1:C} is {2:C}", _
             TotBefore, RptType, Total)
      TheTax.CalcDesc.Add(Desc)
    End If
    If Total < 0 Then
      Total *= -1
      Desc = "Earnings is negative, reversing sign"
      TheTax.CalcDesc.Add(Desc)
    End If
    Total = Annualize(Total)

    Dim Deduction As Double = System.Math.Round(Total * mStdDedRate, 2, MidpointRounding.AwayFromZero)
    ' Exactly 1,500 or 2,000 falls to Case Else and is used as computed; {0:F} shows the rate as
    ' 15.00.
    Select Case Deduction
      Case Is > 2000
        Deduction = 2000
        Desc = String.Format("Standard Deduction:{0:F}% of annualized earnings of" & _
        " {1:C} is > $2000; $2,000 used", mStdDedRate * 100, Total)
      Case Is < 1500
        Deduction = 1500
        Desc = String.Format("Standard Deduction:{0:F}% of annualized earnings of" & _
        " {1:C} is < $1500; $1,500 used", mStdDedRate * 100, Total)
      Case Else
        Desc = String.Format("Standard Deduction:{0:F}% of annualized earnings of {1:C} is {2:C}", _
               mStdDedRate * 100, Total, Deduction)
    End Select
    TheTax.CalcDesc.Add(Desc)
    Return Deduction

  End Function


  ''' <summary>
  ''' County tax is zero when annualized earnings are 5,000 or less, the same boundary as
  ''' withholding, and otherwise comes from the selected definition.
  ''' </summary>
  Protected Overrides Sub CalcEmployeeLocalTax(ByVal TheTax As alteviaTax)
    If mDescCalc Then
      CalcEmployeeLocalTaxDesc(TheTax)
      Exit Sub
    End If

    Dim Total As Double
    With TheTax
      ' A locked tax keeps whatever Tax already holds.
      If .Locked Then Exit Sub

      '   Check for earnings under 5,000
      Total = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
      If Total < 0 Then Total *= -1
      Total = Annualize(Total)

      If Total <= mBaseWage Then
        '   State only taxes employee earning's that are over 5,000
        .Tax = 0
        Exit Sub
      End If

      ' With no county chosen, the tax is zero instead of failing in TaxDefCalc.
      If .SelectedDefinition Is Nothing Then
        .Tax = 0
        Exit Sub
      End If

      '  All tax definitions should be designed to compute the total tax
      .Tax = TaxDefCalc(.SelectedDefinition, TheTax)

    End With
  End Sub

  ''' <summary>
  ''' Only the county description, marked SDI, is changed here: its base taxable earnings are
  ''' annualized, reduced by the standard deduction and by exemptions times 3,200, then
  ''' de-annualized.
  ''' </summary>
  Protected Overrides Function GetTaxableEarnings(ByVal TheTax As alteviaTax, _
                   ByVal SD As alteviaTaxDefinition, ByRef Neg As Boolean) As Double

    If TheTax.TaxDescription.ExcludeCode <> pbExclude.SDI Then
      Return MyBase.GetTaxableEarnings(TheTax, SD, Neg)
    End If

    Dim Totals As Double = MyBase.GetTaxableEarnings(TheTax, SD, Neg)
    Totals = Annualize(Totals)
    ' For example, annualized 60,000 less a 2,000 deduction and 2 exemptions of 3,200 leaves
    ' 51,600 before de-annualizing.
    Totals -= GetDeduction(TheTax)
    ' Expects mEmpTaxes(0) to be withholding and its prompt 1 to be the exemption count, matching
    ' the order built in InitWH; CDbl converts the stored prompt value.
    Dim numX As Double = CDbl(mEmpTaxes(0).PromptValues(1))
    Totals -= (numX * mStdAllow)
    Totals = DeAnnualize(Totals)
    Return Totals
  End Function


  ''' <summary>
  ''' Logging twin of CalcEmployeeLocalTax; it clears CalcDesc first so only this tax's steps
  ''' remain.
  ''' </summary>
  Protected Overrides Sub CalcEmployeeLocalTaxDesc(ByVal TheTax As alteviaTax)
    Dim Desc As String = ""
    With TheTax
      .CalcDesc.Clear()
      If .Locked Then
        Desc = String.Format("Tax is locked at {0:C}", .Tax)
        .CalcDesc.Add(Desc)
        Exit Sub
      End If

      '   Check for earnings under 5,000
      Dim Total As Double = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
      If Total < 0 Then Total *= -1
      Total = Annualize(Total)
      If Total <= mBaseWage Then
        '   State only taxes employee earning's that are over 5,000
        Desc = String.Format("Annualized Total Earnings of {0:C} not over {1:C}; tax is $0.00", _
               Total, mBaseWage)
        TheTax.CalcDesc.Add(Desc)
        TheTax.Tax = 0
        Exit Sub
      End If
      ' Clears again so the state and tax name header is the first line of a real calculation.
      .CalcDesc.Clear()
      Desc = mTaxObjName & ": " & .TaxDescription.LongName
      .CalcDesc.Add(Desc)

      If .SelectedDefinition Is Nothing Then
        Desc = "No selectyed definition; Tax is $0.00"
        .CalcDesc.Add(Desc)
        .Tax = 0
        Exit Sub
      End If
      '  All tax definitions should be designed to compute the total tax
      .Tax = TaxDefCalcDesc(.SelectedDefinition, TheTax)
    End With

  End Sub

  ''' <summary>
  ''' Logging twin of GetTaxableEarnings for the SDI-marked county tax; it must return the same
  ''' value.
  ''' </summary>
  Protected Overrides Function GetTaxableEarningsDesc(ByVal TheTax As alteviaTax, _
                   ByVal SD As alteviaTaxDefinition, ByRef Neg As Boolean) As Double

    If TheTax.TaxDescription.ExcludeCode <> pbExclude.SDI Then
      Return MyBase.GetTaxableEarningsDesc(TheTax, SD, Neg)
    End If

    Dim TotalWithhold As Double = MyBase.GetTaxableEarningsDesc(TheTax, SD, Neg)
    Dim Before As Double = TotalWithhold
    TotalWithhold = Annualize(TotalWithhold)

    Dim Desc As String
    ' Annualizing is logged only when the factor is not 1, since otherwise the amount does not
    ' change.
    If mPayPeriodMgr.AnnualizationFactor <> 1 Then
      Desc = String.Format("{0:C} annualized is {1:C}", _
             Before, TotalWithhold)
      TheTax.CalcDesc.Add(Desc)
    End If

    '  Deduction is an annualized value based on taxable dollars after
    '    reducting for excluded taxes.
    Before = TotalWithhold
    ' The deduction is already annualized, so it is taken from the annualized total;
    ' GetDeductionDesc logs its own steps before the "less" line.
    Dim Deduction As Double = GetDeductionDesc(TheTax)
    TotalWithhold -= Deduction

    Desc = String.Format("{0:C} less {1:C} is {2:C}", _
            Before, Deduction, TotalWithhold)
    TheTax.CalcDesc.Add(Desc)

    Dim numX As Double = CDbl(mEmpTaxes(0).PromptValues(1))
    Before = TotalWithhold
    TotalWithhold -= (numX * mStdAllow)
    ' Prints as "reduced by 2(Exemptions=3,200)" for two exemptions.
    Desc = String.Format("{0:C} reduced by {1:N0}({2}={3:N0}) is {4:C}", _
        Before, numX, "Exemptions", mStdAllow, TotalWithhold)
    TheTax.CalcDesc.Add(Desc)

    Before = TotalWithhold
    TotalWithhold = DeAnnualize(TotalWithhold)
    If mPayPeriodMgr.AnnualizationFactor <> 1 Then
      Desc = String.Format("{0:C} de-annualized is {1:C}", Before, TotalWithhold)
      TheTax.CalcDesc.Add(Desc)
    End If
    Return TotalWithhold
  End Function

#End Region

#Region " Private members "

  ''' <summary>
  ''' mStdAllow is the value of one exemption, mBaseWage the annualized earnings cutoff, and
  ''' mStdDedRate the 15% standard deduction rate.
  ''' </summary>
  Private Const mStdAllow As Double = 3200
  Private Const mBaseWage As Double = 5000
  Private Const mStdDedRate As Double = 0.15

#End Region

End Class   'alteviaMD
