' Builds and runs the Maryland tax object: graduated state withholding, a county income tax chosen
' from a list of flat-rate definitions, and a standard deduction with exemption allowances. The
' shared constructor builds the tax descriptions once, and every instance copies those shared
' values into its base fields before calling the base InitEmpTaxes and InitEmperTaxes. At
' calculation time the base class calls the overridden hooks. When annualized total earnings are
' 5,000 or less, both withholding and county tax drop to zero, apart from added and flat amounts
' on withholding. Each calculation has a plain version and a Desc version, which also writes each
' step to CalcDesc and is used when mDescCalc is set. Option Compare Text makes the status-code
' matches below case-insensitive, so "x" matches "X".
Option Compare Text
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects


Public NotInheritable Class alteviaMD1101
  Inherits alteviaTaxObject
#Region "Tax Object Static Variables and Initializer"
  ''' <summary>
  ''' Shared values are built once by Init and then handed to every instance through the
  ''' constructor, so all instances share the same description objects.
  ''' </summary>
  Private Shared mTaxObjId As pbTaxObjId
  Private Shared mTaxObjName As String
  Private Shared mEffectiveDate, mImplementationDate As Date
  Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
  ''' <summary>
  ''' Nothing is added to the employer descriptions here, so this object defines no employer taxes.
  ''' </summary>
  Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
  Private Shared mDeftSupRate As Double
  Private Shared mBonusRate As Double
  Private Shared mBonusRateTip As String = ""
  ''' <summary>
  ''' Allowance per exemption. It is the Exemptions prompt's AssocValue and is also subtracted per
  ''' exemption from annualized county earnings.
  ''' </summary>
  Private Const mStdAllow As Double = 3200
  ''' <summary>
  ''' Annualized total-earnings threshold. At or below it, computed withholding and county tax are
  ''' zero.
  ''' </summary>
  Private Const mBaseWage As Double = 5000
  ''' <summary>
  ''' The standard deduction is 15% of annualized earnings, before the clamp applied in
  ''' GetDeduction.
  ''' </summary>
  Private Const mStdDedRate As Double = 0.15
  Shared Sub New()
    Init()
  End Sub
  ''' <summary>
  ''' InitWH must run before InitOtherTaxes, because the county definitions read the withholding
  ''' definition's pre-tax recognizer from mEmpTaxDecs(0).
  ''' </summary>
  Private Shared Sub Init()
    mTaxObjId = pbTaxObjId.pbMaryland
    mTaxObjName = "MaryLand"
    mEffectiveDate = DateChange.ChangeDate("1-1-2011")
    mImplementationDate = DateChange.ChangeDate("1-1-2011")
    ' The default supplemental rate is also the withholding definition's DeftRate and the Flat %
    ' prompt default.
    mDeftSupRate = 0.055
    mBonusRate = 0.055  'practically non-existent
    mBonusRateTip = ""
    'SEE CHANGE SHEET FOR CHANGE INSTRUCTIONS
    InitWH()
    InitOtherTaxes()
  End Sub
  ''' <summary>
  ''' Builds the graduated withholding definition, wraps it in the W/H description (the first entry
  ''' in mEmpTaxDecs), and attaches its prompts: Status, Exemptions, Flat %, Added W/H.
  ''' </summary>
  Private Shared Sub InitWH()
    Dim TD As alteviaTaxDefinition
    TD = New alteviaTaxDefinition
    TD.TaxRateType = pbTaxRateType.GraduatedTax
    Dim TT As alteviaTaxTable, TB As alteviaTaxBracket
    TD.Name = "W/H"
    TD.ReqWholeDollarRound = False
    TD.DeftRate = mDeftSupRate
    TD.PreTaxRec = New alteviaPreTaxRecognizer(True)

    TD.TaxTables = New alteviaTaxTables
    ' In each row, the middle figure is the tax accrued below the first figure at the lower rates.
    ' For example, 150000 × 0.0475 = 7125, and 7125 + 150000 × 0.05 = 14625.
    TT = TD.TaxTables.Add("S")
    TB = TT.Add(500000, 25125, 0.055)
    TB = TT.Add(300000, 14625, 0.0525)
    TB = TT.Add(150000, 7125, 0.05)
    TB = TT.Add(0, 0, 0.0475)
    ' Married rows follow the same pattern with different floors: 200000 × 0.0475 = 9500, 9500 +
    ' 150000 × 0.05 = 17000, and 17000 + 150000 × 0.0525 = 24875.
    TT = TD.TaxTables.Add("M")
    TB = TT.Add(500000, 24875, 0.055)
    TB = TT.Add(350000, 17000, 0.0525)
    TB = TT.Add(200000, 9500, 0.05)
    TB = TT.Add(0, 0, 0.0475)


    Dim TD2 As alteviaTaxDescription
    TD2 = New alteviaTaxDescription
    TD2.ExcludeCode = pbInterfaces2.pbExclude.W
    TD2.ShortName = "W/H"
    ' The description is added to the list before its remaining properties are set. The same
    ' object then receives the names, definitions and prompts.
    mEmpTaxDecs.Add(TD2)
    TD2.LongName = "Withholding Tax"
    TD2.TaxDefinitions = New alteviaTaxDefinitions
    TD2.TaxType = pbTaxType.WH
    TD2.TaxDefinitions.Add(TD)

    ' The Status pick list codes are what CalcEmployeeWHTax switches on. "X" and "L" go straight
    ' to the base calculation, while "S" and "M" get the 5,000 threshold check.
    Dim PL As New alteviaPickList
    Dim Prmt As alteviaPrompt
    Dim MD As New alteviaPrompt
    PL.Add("S", "Single", 0, "S") 'code='S', Decript='Single', Amount=0
    PL.Add("M", "Married", 0, "M")
    PL.Add("L", "L-Flat %", 0, "L")  'added 9.3.09
    PL.Add("X", "Exempt", 0, "X")
    MD.PickList = PL
    MD.Desc = "Status"
    MD.Type = pbPromptType.MaritalStatus
    MD.ValueType = pbPromptValueType.alphanumeric
    ' The default status is Married.
    MD.DeftValue = "M"
    TD2.UIPrompts.Add(MD)

    ' This prompt is added second, after Status. GetTaxableEarnings reads the exemption count as
    ' PromptValues(1) of the first employee tax, so this position matters.
    Prmt = New alteviaPrompt
    Prmt.Desc = "Exemptions"
    Prmt.Type = pbPromptType.QuantityWProvSupport
    Prmt.SubType = pbPromptSubType.Exemptions
    Prmt.ValueType = pbPromptValueType.number
    Prmt.DeftValue = 0

    Prmt.AssocValue = mStdAllow
    Prmt.PromptWhen = pbPromptWhen.VariesByDependentsOn
    Prmt.DependentsOnPrompt = MD
    'list the array of values upon which to prompt upon
    Prmt.DependentsOnValuesArray = New ArrayList(2)
    Prmt.DependentsOnValuesArray.Add("X")
    Prmt.DependentsOnValuesArray.Add("L")

    TD2.UIPrompts.Add(Prmt)
    ' The Flat % prompt depends on Status and is listed only for the value "L". Its default is the
    ' supplemental rate.
    Prmt = New alteviaPrompt
    Prmt.Desc = "Flat %"
    Prmt.Type = pbPromptType.pbSuplemental
    Prmt.ValueType = pbPromptValueType.Percent
    Prmt.DeftValue = mDeftSupRate
    Prmt.PromptWhen = pbPromptWhen.DependentsOnValue
    Prmt.DependentsOnPrompt = MD
    'list the array of values upon which to prompt upon
    Prmt.DependentsOnValuesArray = New ArrayList(1)
    Prmt.DependentsOnValuesArray.Add("L")
    TD2.UIPrompts.Add(Prmt)
    ' Added W/H is a money amount. It is added to the computed tax and also survives when the
    ' threshold sets the computed tax to zero.
    Prmt = New alteviaPrompt
    Prmt.Desc = "Added W/H"
    Prmt.Type = pbPromptType.AddOnTax
    Prmt.ValueType = pbPromptValueType.money
    Prmt.DeftValue = 0
    TD2.UIPrompts.Add(Prmt)
  End Sub
  ''' <summary>
  ''' Builds the county description, second in mEmpTaxDecs, with one flat-rate definition per county
  ''' name. The Fixed prompt holds the selected name, defaulting to "None".
  ''' </summary>
  Private Shared Sub InitOtherTaxes()
    Dim TD As alteviaTaxDescription
    Dim TD2 As alteviaTaxDefinition
    Dim TT As alteviaTaxTable
    Dim TB As alteviaTaxBracket
    TD = New alteviaTaxDescription
    TD.ExcludeCode = pbInterfaces2.pbExclude.Loc
    TD.ShortName = "Cnty Tx"
    TD.LongName = "County Income Tax"
    TD.TaxDefinitions = New alteviaTaxDefinitions
    TD.TaxType = pbTaxType.LOC

    Dim PrmtCnty As New alteviaPrompt
    PrmtCnty.Desc = TD.ShortName
    PrmtCnty.Type = pbPromptType.Fixed
    PrmtCnty.ValueType = pbPromptValueType.alphanumeric
    PrmtCnty.DeftValue = "None"
    TD.UIPrompts.Add(PrmtCnty)
    ' Adding here places the county description after W/H, so mEmpTaxDecs(0) on the next lines
    ' still refers to withholding.
    mEmpTaxDecs.Add(TD)

    'county taxes use the pre tax rules of the W/H definition
    Dim Preem As alteviaPreTaxRecognizer = mEmpTaxDecs(0).TaxDefinitions.Item(0).PreTaxRec

    ' "None" is added first with a zero rate and matches the prompt default, so an unchanged
    ' county selection yields no tax.
    TD2 = New alteviaTaxDefinition
    TT = TD2.TaxTables.Add("")
    TD2.Name = "None"
    TD2.PreTaxRec = Preem
    TD2.TaxRateType = pbTaxRateType.FlatTax
    ' Each county table has a single row starting at zero, so the rate applies to all taxable
    ' county earnings.
    TB = TT.Add(0, 0, 0)
    TD.TaxDefinitions.Add(TD2)
    '2.Allegany code
    TD2 = New alteviaTaxDefinition
    TT = TD2.TaxTables.Add("")
    TD2.PreTaxRec = Preem
    TD2.TaxRateType = pbTaxRateType.FlatTax
    TD2.Name = "Allegany"
    TB = TT.Add(0, 0, 0.0293)
    TD.TaxDefinitions.Add(TD2)
    '3.Anne Arundel code
    TD2 = New alteviaTaxDefinition

    TT = TD2.TaxTables.Add("")
    TD2.PreTaxRec = Preem
    TD2.TaxRateType = pbTaxRateType.FlatTax
    TD2.Name = "Anne Arundel"
    TB = TT.Add(0, 0, 0.0256)
    TD.TaxDefinitions.Add(TD2)
    '4.Baltimore code
    TD2 = New alteviaTaxDefinition
    TT = TD2.TaxTables.Add("")
    TD2.PreTaxRec = Preem
    TD2.TaxRateType = pbTaxRateType.FlatTax
    TD2.Name = "Baltimore"
    TB = TT.Add(0, 0, 0.0283)
    TD.TaxDefinitions.Add(TD2)
    '5.Baltimore City code
    TD2 = New alteviaTaxDefinition

    TT = TD2.TaxTables.Add("")
    TD2.PreTaxRec = Preem
    TD2.TaxRateType = pbTaxRateType.FlatTax
    TD2.Name = "Baltimore City"
    TB = TT.Add(0, 0, 0.0305)
    TD.TaxDefinitions.Add(TD2)
    '6.Calvert code
    TD2 = New alteviaTaxDefinition
    TT = TD2.TaxTables.Add("")
    TD2.PreTaxRec = Preem
    TD2.TaxRateType = pbTaxRateType.FlatTax
    TD2.Name = "Calvert"
    TB = TT.Add(0, 0, 0.028)
    TD.TaxDefinitions.Add(TD2)
    '7.Caroline code
    TD2 = New alteviaTaxDefinition
    TT = TD2.TaxTables.Add("")
    TD2.PreTaxRec = Preem
    TD2.TaxRateType = pbTaxRateType.FlatTax
    TD2.Name = "Caroline"
    TB = TT.Add(0, 0, 0.0263)
    TD.TaxDefinitions.Add(TD2)
    '8.Carroll code
    TD2 = New alteviaTaxDefinition
    TT = TD2.TaxTables.Add("")
    TD2.PreTaxRec = Preem
    TD2.TaxRateType = pbTaxRateType.FlatTax
    TD2.Name = "Carroll"
    TB = TT.Add(0, 0, 0.0305)
    TD.TaxDefinitions.Add(TD2)
    '9.Cecil code
    TD2 = New alteviaTaxDefinition
    TT = TD2.TaxTables.Add("")
    TD2.PreTaxRec = Preem
    TD2.TaxRateType = pbTaxRateType.FlatTax
    TD2.Name = "Cecil"
    TB = TT.Add(0, 0, 0.028)
    TD.TaxDefinitions.Add(TD2)
    '10.Charles code
    TD2 = New alteviaTaxDefinition
    TT = TD2.TaxTables.Add("")
    TD2.PreTaxRec = Preem
    TD2.TaxRateType = pbTaxRateType.FlatTax
    TD2.Name = "Charles"
    TB = TT.Add(0, 0, 0.029)
    TD.TaxDefinitions.Add(TD2)
    '11.Dorchester code
    TD2 = New alteviaTaxDefinition
    TT = TD2.TaxTables.Add("")
    TD2.PreTaxRec = Preem
    TD2.TaxRateType = pbTaxRateType.FlatTax
    TD2.Name = "Dorchester"
    TB = TT.Add(0, 0, 0.0262)
    TD.TaxDefinitions.Add(TD2)
    '12.Frederick code
    TD2 = New alteviaTaxDefinition
    TT = TD2.TaxTables.Add("")
    TD2.PreTaxRec = Preem
    TD2.TaxRateType = pbTaxRateType.FlatTax
    TD2.Name = "Frederick"
    TB = TT.Add(0, 0, 0.0296)
    TD.TaxDefinitions.Add(TD2)
    '13.Garrett code
    TD2 = New alteviaTaxDefinition
    TT = TD2.TaxTables.Add("")
    TD2.PreTaxRec = Preem
    TD2.TaxRateType = pbTaxRateType.FlatTax
    TD2.Name = "Garrett"
    TB = TT.Add(0, 0, 0.0265)
    TD.TaxDefinitions.Add(TD2)
    '14.Harford code
    TD2 = New alteviaTaxDefinition
    TT = TD2.TaxTables.Add("")
    TD2.PreTaxRec = Preem
    TD2.TaxRateType = pbTaxRateType.FlatTax
    TD2.Name = "Harford"
    TB = TT.Add(0, 0, 0.0306)
    TD.TaxDefinitions.Add(TD2)
    '15.Howard code
    TD2 = New alteviaTaxDefinition
    TT = TD2.TaxTables.Add("")
    TD2.PreTaxRec = Preem
    TD2.TaxRateType = pbTaxRateType.FlatTax
    TD2.Name = "Howard"
    TB = TT.Add(0, 0, 0.032)
    TD.TaxDefinitions.Add(TD2)
    '16.Kent code
    TD2 = New alteviaTaxDefinition
    TT = TD2.TaxTables.Add("")
    TD2.PreTaxRec = Preem
    TD2.TaxRateType = pbTaxRateType.FlatTax
    TD2.Name = "Kent"
    TB = TT.Add(0, 0, 0.0285)
    TD.TaxDefinitions.Add(TD2)
    '17.Montgomery code
    TD2 = New alteviaTaxDefinition
    TT = TD2.TaxTables.Add("")
    TD2.PreTaxRec = Preem
    TD2.TaxRateType = pbTaxRateType.FlatTax
    TD2.Name = "Montgomery"
    TB = TT.Add(0, 0, 0.032)
    TD.TaxDefinitions.Add(TD2)
    '18.NonResident code
    TD2 = New alteviaTaxDefinition
    TT = TD2.TaxTables.Add("")
    TD2.PreTaxRec = Preem
    TD2.TaxRateType = pbTaxRateType.FlatTax
    TD2.Name = "Non-Resident"
    TB = TT.Add(0, 0, 0.0125)
    TD.TaxDefinitions.Add(TD2)
    '19.Prince Georges code
    TD2 = New alteviaTaxDefinition
    TT = TD2.TaxTables.Add("")
    TD2.PreTaxRec = Preem
    TD2.TaxRateType = pbTaxRateType.FlatTax
    TD2.Name = "Prince George's"
    TB = TT.Add(0, 0, 0.032)
    TD.TaxDefinitions.Add(TD2)
    '20.Queen Anne's code
    TD2 = New alteviaTaxDefinition
    TT = TD2.TaxTables.Add("")
    TD2.PreTaxRec = Preem
    TD2.TaxRateType = pbTaxRateType.FlatTax
    TD2.Name = "Queen Anne's"
    TB = TT.Add(0, 0, 0.0285)
    TD.TaxDefinitions.Add(TD2)
    '21.St.Mary's code
    TD2 = New alteviaTaxDefinition
    TT = TD2.TaxTables.Add("")
    TD2.PreTaxRec = Preem
    TD2.TaxRateType = pbTaxRateType.FlatTax
    TD2.Name = "St.Mary's"
    TB = TT.Add(0, 0, 0.03)
    TD.TaxDefinitions.Add(TD2)
    '22.Somerset code
    TD2 = New alteviaTaxDefinition
    TT = TD2.TaxTables.Add("")
    TD2.PreTaxRec = Preem
    TD2.TaxRateType = pbTaxRateType.FlatTax
    TD2.Name = "Somerset"
    TB = TT.Add(0, 0, 0.0315)
    TD.TaxDefinitions.Add(TD2)
    '23.Talbot code
    TD2 = New alteviaTaxDefinition
    TT = TD2.TaxTables.Add("")
    TD2.PreTaxRec = Preem
    TD2.TaxRateType = pbTaxRateType.FlatTax
    TD2.Name = "Talbot"
    TB = TT.Add(0, 0, 0.0225)
    TD.TaxDefinitions.Add(TD2)
    '24.Washington code
    TD2 = New alteviaTaxDefinition
    TT = TD2.TaxTables.Add("")
    TD2.PreTaxRec = Preem
    TD2.TaxRateType = pbTaxRateType.FlatTax
    TD2.Name = "Washington"
    TB = TT.Add(0, 0, 0.028)
    TD.TaxDefinitions.Add(TD2)
    '25.Wicomico code
    TD2 = New alteviaTaxDefinition
    TT = TD2.TaxTables.Add("")
    TD2.PreTaxRec = Preem
    TD2.TaxRateType = pbTaxRateType.FlatTax
    TD2.Name = "Wicomico"
    TB = TT.Add(0, 0, 0.031)
    TD.TaxDefinitions.Add(TD2)
    '26.Worcester code
    TD2 = New alteviaTaxDefinition
    TT = TD2.TaxTables.Add("")
    TD2.PreTaxRec = Preem
    TD2.TaxRateType = pbTaxRateType.FlatTax
    TD2.Name = "Worcester"

    TB = TT.Add(0, 0, 0.0125)
    TD.TaxDefinitions.Add(TD2)
  End Sub
  ''' <summary>
  ''' Copies the shared, pre-built values into the base fields first, because the base InitEmpTaxes
  ''' and InitEmperTaxes run afterwards on those fields.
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
    InitEmpTaxes()
    InitEmperTaxes()
  End Sub

#End Region
  ''' <summary>
  ''' Splits on the selected status. "X" and "L" always use the base calculation. Other statuses use
  ''' it only when annualized total earnings exceed mBaseWage; otherwise the tax is just the added
  ''' and flat amounts.
  ''' </summary>
  Protected Overrides Sub CalcEmployeeWHTax(ByVal TheTax As alteviaTax)
    'Employer supplied exemption
    '5000 Annualized wage are not taxed for withholdings
    'has 2 marital status (ingore all other marri status)
    If MyBase.mDescCalc Then
      CalcEmployeeWHTaxDesc(TheTax)
      Exit Sub
    End If

    Dim CodeDecript As alteviaCodeDescPair
    Dim W2Amt As Double
    With TheTax
      ' The code comes from the Status prompt's pick list, indexed by the employee's selected
      ' status.
      CodeDecript = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
      Select Case CodeDecript.Code
        Case Is = "X", "L"
          MyBase.CalcEmployeeWHTax(TheTax)
        Case Else
          W2Amt = MyBase.mEarningsWrapper.GetTotalEarnings(MyBase.mTaxObjId)
          ' A negative total, such as from reversals, is flipped to its magnitude instead of set
          ' to zero, so the threshold test uses its size.
          If W2Amt < 0 Then W2Amt *= -1
          W2Amt = Annualize(W2Amt)
          ' The test is strictly greater than. For example, 5,000 annualized gives zero computed
          ' tax, while 5,000.01 goes to the base graduated calculation.
          If W2Amt > mBaseWage Then
            MyBase.CalcEmployeeWHTax(TheTax)
          Else
            ' Below the threshold, only the employee's added W/H and the separate flat tax make up
            ' the result, and they are rounded if requested.
            .Tax = 0
            .Tax += .AddedTax
            .AddedFlatTax = MyBase.mEarningsWrapper.GetFlatTax(MyBase.mTaxObjId)
            .Tax += .AddedFlatTax
            If .WholeDollarRound Then .Tax = Math.Round(.Tax, 0, MidpointRounding.AwayFromZero)
          End If
      End Select
    End With
  End Sub

  ''' <summary>
  ''' Reduces taxable earnings by the clamped standard deduction from GetDeduction.
  ''' </summary>
  Protected Overrides Sub OtherPreTaxCredit(ByVal TheTax As alteviaTax)
    TheTax.TaxableEarnings -= GetDeduction(TheTax)
  End Sub
  'Maximum standard deduction allowed is $2,000; minimum is $1,500
  Private Function GetDeduction(ByVal TheTax As alteviaTax) As Double
    ' The deduction base is total earnings minus excluded earnings (for this tax's exclude code)
    ' minus non-taxable earnings, annualized. It is computed independently of
    ' TheTax.TaxableEarnings.
    Dim StdDed As Double
    Dim TotalAmt = MyBase.mEarningsWrapper.GetTotalEarnings(MyBase.mTaxObjId)
    Dim Amt = MyBase.mEarningsWrapper.GetExcludedAmt(MyBase.mTaxObjId, TheTax.TaxDescription.ExcludeCode)
    TotalAmt -= Amt
    Amt = MyBase.mEarningsWrapper.GetNonTaxableEarnings(MyBase.mTaxObjId)
    TotalAmt -= Amt
    ' A negative net amount is made positive, as in the withholding threshold check.
    If TotalAmt < 0 Then TotalAmt *= -1
    TotalAmt = Annualize(TotalAmt)
    ' Example: 12,000 annualized gives 1,800, which is kept. 8,000 gives 1,200, raised to 1,500.
    ' 20,000 gives 3,000, cut to 2,000.
    StdDed = Math.Round(TotalAmt * mStdDedRate, 2, MidpointRounding.AwayFromZero)
    If StdDed > 2000 Then StdDed = 2000
    If StdDed < 1500 Then StdDed = 1500

    Return StdDed
  End Function
  ''' <summary>
  ''' Mirrors CalcEmployeeWHTax step for step but records each step in CalcDesc. Flat tax is added
  ''' before Added W/H here, which gives the same total in a different order.
  ''' </summary>
  Protected Overrides Sub CalcEmployeeWHTaxDesc(ByVal TheTax As alteviaTax)
    Dim Descr As String
    Dim TransFlatTax As Double
    Dim CodeDecript As alteviaCodeDescPair
    Dim W2Amt As Double
    With TheTax
      CodeDecript = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
      Select Case CodeDecript.Code
        Case Is = "X", "L"
          MyBase.CalcEmployeeWHTaxDesc(TheTax)
        Case Else
          W2Amt = MyBase.mEarningsWrapper.GetTotalEarnings(MyBase.mTaxObjId)
          If W2Amt < 0 Then W2Amt *= -1
          W2Amt = Annualize(W2Amt)
          If W2Amt > mBaseWage Then
            MyBase.CalcEmployeeWHTaxDesc(TheTax)
          Else
            .Tax = 0

            Descr = String.Format("Annualized Total Earnings of {0:C} not over {1:C}; tax is $0.00", W2Amt, mBaseWage)
            .CalcDesc.Add(Descr)
            ' TransFlatTax holds the running total before each addition, so each description line
            ' can show before, added amount and after.
            TransFlatTax = .Tax
            .AddedFlatTax = MyBase.mEarningsWrapper.GetFlatTax(MyBase.mTaxObjId, .CalcDesc)
            .Tax += .AddedFlatTax
            If .AddedFlatTax <> 0 Then
              Descr = String.Format("{0:C} plus separate flat tax of {1:C} is {2:C}", TransFlatTax, .AddedFlatTax, .Tax)
              .CalcDesc.Add(Descr)
            End If
            TransFlatTax = .Tax
            .Tax += .AddedTax
            If .AddedTax <> 0 Then
              Descr = String.Format("{0:C} plus added W/H of {1:C} is {2:C}", TransFlatTax, .AddedTax, .Tax)
              .CalcDesc.Add(Descr)
            End If
            TransFlatTax = .Tax
            ' A rounding line is written only when rounding actually changed the amount.
            If .WholeDollarRound Then
              .Tax = Math.Round(.Tax, 0, MidpointRounding.AwayFromZero)
              If TransFlatTax <> .Tax Then
                Descr = String.Format("Whole dollar rounding requested, tax is {0:C}", .Tax)
                .CalcDesc.Add(Descr)
              End If
            End If
          End If
      End Select
    End With
  End Sub

  ''' <summary>
  ''' Desc counterpart of OtherPreTaxCredit. It logs the taxable earnings before and after
  ''' subtracting the deduction.
  ''' </summary>
  Protected Overrides Sub OtherPreTaxCreditDesc(ByVal TheTax As alteviaTax)
    Dim Amt = GetDeductionDesc(TheTax)
    With TheTax
      Dim TR As Double = .TaxableEarnings
      .TaxableEarnings -= Amt
      Dim Descr As String = String.Format("{0:C} reduced by {1:C} is {2:C}", TR, Amt, .TaxableEarnings)
      .CalcDesc.Add(Descr)
    End With
  End Sub
  ''' <summary>
  ''' Same arithmetic as GetDeduction. Each subtraction is logged only when its amount is nonzero,
  ''' and a sign reversal is logged when it happens.
  ''' </summary>
  Private Function GetDeductionDesc(ByVal TheTax As alteviaTax) As Double
    Dim Descr As String
    Dim StdDed As Double
    Dim TotalAmt = MyBase.mEarningsWrapper.GetTotalEarnings(MyBase.mTaxObjId)
    Dim Amt = MyBase.mEarningsWrapper.GetExcludedAmt(MyBase.mTaxObjId, TheTax.TaxDescription.ExcludeCode)
    If Amt <> 0 Then
      Dim TT = TotalAmt
      TotalAmt -= Amt
      Descr = String.Format("Total earnings of {0:C} less excluded earnings of {1:C} is {2:C}", TT, Amt, TotalAmt)
      TheTax.CalcDesc.Add(Descr)
    End If
    Amt = MyBase.mEarningsWrapper.GetNonTaxableEarnings(MyBase.mTaxObjId)
    If Amt <> 0 Then
      Dim TT = TotalAmt
      TotalAmt -= Amt
      Descr = String.Format("Total earnings of {0:C} less non-taxable earnings of {1:C} is {2:C}", TT, Amt, TotalAmt)
      TheTax.CalcDesc.Add(Descr)
    End If
    If TotalAmt < 0 Then
      TotalAmt *= -1
      Descr = "Earnings is negative, reversing sign"
      TheTax.CalcDesc.Add(Descr)
    End If
    TotalAmt = Annualize(TotalAmt)
    StdDed = Math.Round(TotalAmt * mStdDedRate, 2, MidpointRounding.AwayFromZero)
    ' Clamps the deduction to 1,500–2,000 as GetDeduction does and picks one of three messages for
    ' the case that applied. The rate is printed as a percentage, for example 15.00.
    Select Case StdDed
      Case Is > 2000
        StdDed = 2000
        Descr = String.Format("Standard Deduction:{0:F}% of annualized earnings of {1:C} is > $2000; $2,000 used", mStdDedRate * 100, TotalAmt)
      Case Is < 1500
        StdDed = 1500
        Descr = String.Format("Standard Deduction:{0:F}% of annualized earnings of {1:C} is < $1500; $1,500 used", mStdDedRate * 100, TotalAmt)
      Case Else
        Descr = String.Format("Standard Deduction:{0:F}% of annualized earnings of {1:C} is {2:C}", mStdDedRate * 100, TotalAmt, StdDed)
    End Select
    TheTax.CalcDesc.Add(Descr)
    Return StdDed
  End Function

  ''' <summary>
  ''' The county tax is zero when annualized total earnings are at or below mBaseWage. The check is
  ''' inclusive here, matching the withholding cutoff. Otherwise the selected flat-rate definition
  ''' is applied through TaxDefCalc.
  ''' </summary>
  Protected Overrides Sub CalcEmployeeLocalTax(ByVal TheTax As alteviaTax)
    If MyBase.mDescCalc Then
      CalcEmployeeLocalTaxDesc(TheTax)
      Exit Sub
    End If
    With TheTax
      ' A locked tax keeps whatever amount it already holds.
      If .Locked Then Exit Sub
      'If the total earnings less than 5000, then no tax will be taken.
      Dim Earning = MyBase.mEarningsWrapper.GetTotalEarnings(MyBase.mTaxObjId)
      ' As in withholding, negative earnings are flipped before annualizing for the threshold
      ' test.
      If Earning < 0 Then Earning *= -1
      Earning = Annualize(Earning)
      If Earning <= mBaseWage Then
        .Tax = 0
        Exit Sub
      End If
      ' When no county definition is selected, the tax is zero instead of an error.
      If .SelectedDefinition Is Nothing Then
        .Tax = 0
      Else
        .Tax = TaxDefCalc(.SelectedDefinition, TheTax)
      End If

    End With
  End Sub
  ''' <summary>
  ''' Changes taxable earnings only for the county tax, identified by the Loc exclude code. Every
  ''' other tax gets the base result unchanged.
  ''' </summary>
  Protected Overrides Function GetTaxableEarnings(ByVal TheTax As alteviaTax, ByVal SD As alteviaTaxDefinition, ByRef Neg As Boolean) As Double
    If TheTax.TaxDescription.ExcludeCode <> pbInterfaces2.pbExclude.Loc Then
      Return MyBase.GetTaxableEarnings(TheTax, SD, Neg)
    End If
    ' Works in annual terms. It subtracts the standard deduction and exemptions × 3200, then
    ' de-annualizes back to the pay period.
    Dim Earning = MyBase.GetTaxableEarnings(TheTax, SD, Neg)
    Earning = Annualize(Earning)
    Earning -= GetDeduction(TheTax)
    ' Reads the second prompt value of the first employee tax, which matches the Exemptions prompt
    ' added second in InitWH.
    Dim ExpCount As Double = CType(mEmpTaxes.Item(0).PromptValues(1), Double)
    Earning -= ExpCount * mStdAllow
    ' Example: 40,000 annualized, deduction 2,000 (capped) and 2 exemptions give 40,000 − 2,000 −
    ' 6,400 = 31,600, which is then converted back to the period amount.
    Earning = DeAnnualize(Earning)
    Return Earning
  End Function
  ''' <summary>
  ''' Desc counterpart of CalcEmployeeLocalTax. It clears CalcDesc first so the county explanation
  ''' starts empty, then logs the lock, the threshold or the selected definition's calculation.
  ''' </summary>
  Protected Overrides Sub CalcEmployeeLocalTaxDesc(ByVal TheTax As alteviaTax)
    Dim Descr As String = ""
    With TheTax
      .CalcDesc.Clear()
      If .Locked Then
        Descr = String.Format("Tax is locked at {0:C}", .Tax)
        .CalcDesc.Add(Descr)
        Exit Sub
      End If
      'If the total earnings less than 5000, then no tax will be taken.
      Dim Earning = MyBase.mEarningsWrapper.GetTotalEarnings(MyBase.mTaxObjId)
      If Earning < 0 Then Earning *= -1
      Earning = Annualize(Earning)
      If Earning <= mBaseWage Then
        Descr = String.Format("Annualized Total Earnings of {0:C} not over {1:C}; tax is $0.00", Earning, mBaseWage)
        TheTax.CalcDesc.Add(Descr)
        TheTax.Tax = 0
        Exit Sub
      End If
      ' The header line goes first in the cleared list, ahead of the definition's own steps.
      .CalcDesc.Clear()
      Descr = mTaxObjName & ": " & .TaxDescription.LongName
      .CalcDesc.Add(Descr)
      If .SelectedDefinition Is Nothing Then
        Descr = "No selectyed definition; Tax is $0.00"
        .CalcDesc.Add(Descr)
        .Tax = 0
      Else
        .Tax = TaxDefCalcDesc(.SelectedDefinition, TheTax)
      End If
    End With
  End Sub
  ''' <summary>
  ''' Same steps as GetTaxableEarnings for the county tax, each logged. The annualize and
  ''' de-annualize lines are skipped when the annualization factor is 1, since those steps then
  ''' leave the amount unchanged.
  ''' </summary>
  Protected Overrides Function GetTaxableEarningsDesc(ByVal TheTax As alteviaTax, ByVal SD As alteviaTaxDefinition, ByRef Neg As Boolean) As Double
    If TheTax.TaxDescription.ExcludeCode <> pbInterfaces2.pbExclude.Loc Then
      Return MyBase.GetTaxableEarningsDesc(TheTax, SD, Neg)
    End If
    Dim Descr As String
    Dim Earning = MyBase.GetTaxableEarningsDesc(TheTax, SD, Neg)
    Dim TR = Earning
    Earning = Annualize(Earning)
    If MyBase.mPayPeriodMgr.AnnualizationFactor <> 1 Then
      Descr = String.Format("{0:C} annualized is {1:C}", TR, Earning)
      TheTax.CalcDesc.Add(Descr)
    End If
    TR = Earning
    Dim Amt As Double
    Amt = GetDeductionDesc(TheTax)
    Earning -= Amt
    Descr = String.Format("{0:C} less {1:C} is {2:C}", TR, Amt, Earning)
    TheTax.CalcDesc.Add(Descr)
    ' The exemption line shows the count and the per-exemption allowance, formatted with no
    ' decimals.
    Dim ExpCount As Double = CType(mEmpTaxes.Item(0).PromptValues(1), Double)
    TR = Earning
    Earning -= ExpCount * mStdAllow
    Descr = String.Format("{0:C} reduced by {1:N0}({2}={3:N0}) is {4:C}", TR, ExpCount, "Exemptions", mStdAllow, Earning)
    TheTax.CalcDesc.Add(Descr)
    TR = Earning
    Earning = DeAnnualize(Earning)
    If MyBase.mPayPeriodMgr.AnnualizationFactor <> 1 Then
      Descr = String.Format("{0:C} de-annualized is {1:C}", TR, Earning)
      TheTax.CalcDesc.Add(Descr)
    End If

    Return Earning
  End Function
End Class
