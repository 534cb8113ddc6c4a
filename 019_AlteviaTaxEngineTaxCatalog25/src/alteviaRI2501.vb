' Sets up the Rhode Island withholding and SDI descriptions once, through the shared constructor,
' and hands them to each instance's base fields. Init sets the shared identity and rates, then
' InitWH builds a three-bracket W/H table with status, allowance, flat percent and added-dollar
' prompts. InitOtherTaxes then appends a capped flat SDI. The two allowance overrides annualize
' the employee's W/H-taxable earnings and skip the base allowance reduction entirely once that
' figure passes the phase-out limit.
Option Compare Text

Public NotInheritable Class alteviaRI2501
  Inherits TaxObjects.alteviaTaxObject

#Region "Tax-Independent Variables Required by base class instance methods"

  Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
  Private Shared mTaxObjName As String
  Private Shared mEffectiveDate As Date
  Private Shared mImplementationDate As Date
  Private Shared mEmpTaxDecs As New TaxObjects.alteviaTaxDescriptions
  Private Shared mEmperTaxDecs As New TaxObjects.alteviaTaxDescriptions
  Private Shared mDeftSupRate As Double
  Private Shared mBonusRate As Double
  Private Shared mBonusRateTip As String = ""

#End Region

#Region "SDI"

  ''' <summary>
  ''' 1.3% of wages up to 89,200; 89,200 × 0.013 = 1,159.6, the capped tax, so these three constants
  ''' must change together.
  ''' </summary>
  Private Const mSdiRate As Double = 0.013
  Private Const mMaxSdiWages As Double = 89200.0#
  Private Const mMaxSdiTax As Double = 1159.6

#End Region

#Region "W2501"
  ''' <summary>
  ''' Per-allowance amount, stored as the allowance prompt's AssocValue.
  ''' </summary>
  Private Const mStdAllow As Double = 1000
    ''' <summary>
    ''' Annualized W/H-taxable earnings above this amount get no allowance reduction at all;
    ''' earnings exactly at the limit still qualify, because the test is strictly greater.
    ''' </summary>
    Private Const mPhaseOutLimit As Double = 283250
#End Region

  ''' <summary>
  ''' Runs Init once before first use, so instances copy finished shared descriptions.
  ''' </summary>
  Shared Sub New()
    Init()
  End Sub

  Private Shared Sub Init()
    mTaxObjId = pbInterfaces2.pbTaxObjId.RI2501
    mTaxObjName = "Rhode Island"
    mEffectiveDate = DateChange.ChangeDate("1-1-2025")
    mImplementationDate = DateChange.ChangeDate("1-1-2025")
    ' Matches the top W/H bracket rate and is copied into DeftRate and the Flat % default by
    ' InitWH, which must therefore run after it.
    mDeftSupRate = 0.0599
    mBonusRate = 0.0599
    mBonusRateTip = ""
    InitWH()
    InitOtherTaxes()
  End Sub

#Region "Employee"

  Private Shared Sub InitWH()
    Dim TheTaxDef As New TaxObjects.alteviaTaxDefinition
    TheTaxDef.TaxRateType = pbInterfaces2.pbTaxRateType.Progressive
    TheTaxDef.Name = "W/H"
    TheTaxDef.ReqWholeDollarRound = False
    TheTaxDef.DeftRate = mDeftSupRate

    'Define Pre - Tax Recognition
    TheTaxDef.PreTaxRec = New TaxObjects.alteviaPreTaxRecognizer(True)   'Idenitfied    
    ' The k401, IRS125, k457 and IRS403B plans are recognized for W/H, and the SDI definition
    ' recognizes the same four.
    TheTaxDef.PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.k401) = True
    TheTaxDef.PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.IRS125) = True
    TheTaxDef.PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.k457) = True
    TheTaxDef.PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.IRS403B) = True

    'Set Progressive Tax Table
    Dim TaxTable As TaxObjects.alteviaTaxTable = TheTaxDef.TaxTables.Add("N")
    'Taxable Comp	 	3rd Level Rate    2nd Level Amt   1st Level Amt
    TaxTable.Add(181650.0#, 7829.38, 0.0599)
    ' The amount column equals the tax accrued to each floor: 79,900 × 0.0375 = 2,996.25, and
    ' 2,996.25 + 0.0475 × 101,750 = 7,829.375, stored as 7,829.38. Annual taxable wages of 100,000
    ' give 2,996.25 + 0.0475 × 20,100 = 3,951.
    TaxTable.Add(79900.0#, 2996.25, 0.0475)
    TaxTable.Add(0.0#, 0.0#, 0.0375)

    Dim TheTaxDesc As New TaxObjects.alteviaTaxDescription
    TheTaxDesc.ExcludeCode = pbInterfaces2.pbExclude.EmpFit
    TheTaxDesc.ShortName = "W/H"
    ' Added before the remaining fields are set; W/H precedes SDI because Init calls InitWH first.
    mEmpTaxDecs.Add(TheTaxDesc)

    TheTaxDesc.LongName = "Withholding Tax"
    TheTaxDesc.TaxDefinitions = New TaxObjects.alteviaTaxDefinitions
    TheTaxDesc.TaxType = pbInterfaces2.pbTaxType.Withholding
    TheTaxDesc.TaxDefinitions.Add(TheTaxDef)

    Dim MaritalPickList As New TaxObjects.alteviaPickList
    MaritalPickList.Add("N", "Normal")
    MaritalPickList.Add("L", "L-Flat %")
    MaritalPickList.Add("X", "Exempt")

    Dim MaritalPrompt As New TaxObjects.alteviaPrompt
    ' The prompt order fixes the indexes: 0 status, 1 allowances, 2 flat percent, 3 added W/H;
    ' PreTaxAllowancesDesc reads the allowance count at index 1.
    MaritalPrompt.PickList = MaritalPickList
    MaritalPrompt.Desc = "Status"
  MaritalPrompt.Type = pbInterfaces2.pbPromptType.MaritalStatus
    MaritalPrompt.ValueType = pbInterfaces2.pbPromptValueType.String
    MaritalPrompt.DeftValue = "N"
    TheTaxDesc.UIPrompts.Add(MaritalPrompt)

    'Allownces
    Dim thePrompt As New TaxObjects.alteviaPrompt
    thePrompt.Desc = "Allowances"
    thePrompt.Type = pbInterfaces2.pbPromptType.Unknown
    thePrompt.SubType = pbInterfaces2.pbPromptSubType.Allowances
    thePrompt.ValueType = pbInterfaces2.pbPromptValueType.Double
    thePrompt.AssocValue = mStdAllow
    thePrompt.PromptWhen = pbInterfaces2.pbPromptWhen.Setup
    thePrompt.DependentsOnPrompt = MaritalPrompt
    thePrompt.DependentsOnValuesArray = New ArrayList(2)
    thePrompt.DependentsOnValuesArray.Add("X")
    thePrompt.DependentsOnValuesArray.Add("L")
    TheTaxDesc.UIPrompts.Add(thePrompt)

    'Flat %
    thePrompt = New TaxObjects.alteviaPrompt
    thePrompt.Desc = "Flat %"
    thePrompt.Type = pbInterfaces2.pbPromptType.FlatPercent
    thePrompt.ValueType = pbInterfaces2.pbPromptValueType.Percent
    thePrompt.DeftValue = mDeftSupRate
    thePrompt.PromptWhen = pbInterfaces2.pbPromptWhen.Runtime
    thePrompt.DependentsOnPrompt = MaritalPrompt
    thePrompt.DependentsOnValuesArray = New ArrayList(1)
    thePrompt.DependentsOnValuesArray.Add("L")
    TheTaxDesc.UIPrompts.Add(thePrompt)

    thePrompt = New TaxObjects.alteviaPrompt
    thePrompt.Desc = "Added W/H"
    thePrompt.Type = pbInterfaces2.pbPromptType.AddedDollar
    thePrompt.ValueType = pbInterfaces2.pbPromptValueType.Dollar
    thePrompt.DeftValue = 0
    TheTaxDesc.UIPrompts.Add(thePrompt)

  End Sub

  Private Shared Sub InitOtherTaxes()

    Dim TheTaxDef As New TaxObjects.alteviaTaxDefinition
    TheTaxDef.Name = "SDI"
    TheTaxDef.PreTaxRec = New TaxObjects.alteviaPreTaxRecognizer(True)
    TheTaxDef.PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.k401) = True
    TheTaxDef.PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.IRS125) = True
    TheTaxDef.PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.k457) = True
    TheTaxDef.PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.IRS403B) = True

    TheTaxDef.TaxRateType = pbInterfaces2.pbTaxRateType.Cap_Flat
    Dim TaxTable As TaxObjects.alteviaTaxTable = TheTaxDef.TaxTables.Add("SDI")
    'Taxable Comp	    Tax    Rate 
    '--------------------------------------
    TaxTable.Add(mMaxSdiWages, mMaxSdiTax, 0.0)
    ' A cap row comes first, then a rate row; 10,000 of wages at 1.3% gives 130.
    TaxTable.Add(0.0, 0.0, mSdiRate)

    Dim TheTaxDesc As New TaxObjects.alteviaTaxDescription
    TheTaxDesc.ExcludeCode = pbInterfaces2.pbExclude.EmpSdi
    TheTaxDesc.ShortName = "SDI"
    TheTaxDesc.LongName = "Disability Insurance"
    TheTaxDesc.TaxDefinitions = New TaxObjects.alteviaTaxDefinitions
    TheTaxDesc.TaxDefinitions.Add(TheTaxDef)
    TheTaxDesc.TaxType = pbInterfaces2.pbTaxType.Sdi

    Dim thePrompt As New TaxObjects.alteviaPrompt
    thePrompt.Desc = "SDI %"
    thePrompt.Type = pbInterfaces2.pbPromptType.SdiSui
    thePrompt.ValueType = pbInterfaces2.pbPromptValueType.Percent
    thePrompt.DeftValue = mSdiRate
    TheTaxDesc.UIPrompts.Add(thePrompt)

    mEmpTaxDecs.Add(TheTaxDesc)

  End Sub

#End Region

  'Used to create an instance of this TaxObject
  Friend Sub New(ByVal IsDemo As Boolean)
    ' Copies the shared settings into the base fields before InitEmpTaxes and InitEmperTaxes run;
    ' nothing in this class adds to mEmperTaxDecs, so the employer list passed on is empty.
    mIsDemo = IsDemo
    mDemoStatus = "N"

    ' Tax-Independent
    MyBase.mImplementationDate = mImplementationDate

    MyBase.mTaxObjId = mTaxObjId
    MyBase.mTaxObjName = mTaxObjName
    MyBase.mEffectiveDate = mEffectiveDate
    MyBase.mEmpTaxDecs = mEmpTaxDecs
    MyBase.mEmperTaxDecs = mEmperTaxDecs
    MyBase.mDeftSupRate = mDeftSupRate
    MyBase.mBonusRate = mBonusRate
    MyBase.mBonusRateTip = mBonusRateTip

    mHasLowIncomeExemption = True
    mW4Link = "https://tax.ri.gov/sites/g/files/xkgbur541/files/2021-12/ri-w-4-2022.pdf"
  mTaxGuideName = "RI W/H Instructions"
  mTaxGuideLink = "https://tax.ri.gov/sites/g/files/xkgbur541/files/2022-12/2023 Withholding Tax Booklet_12162022.pdf"
  mW4Name = "RI W-4"

    InitEmpTaxes()
    InitEmperTaxes()
  End Sub

  ''' <summary>
  ''' Implements the states special allowance
  ''' </summary>
  ''' <param name="TheTax"></param>
  ''' <remarks></remarks>
  Protected Overrides Sub PreTaxAllowances(ByVal TheTax As TaxObjects.alteviaTax)

    ' Annualizes the W/H-taxable earnings under the selected definition's pre-tax recognition; a
    ' negative result is compared by its magnitude, so −300,000 is treated like 300,000.
    Dim WagesToTax As Double = Annualize(mEarningsWrapper.TaxableEarnings(mTaxObjId, pbInterfaces2.pbExclude.EmpFit, TheTax.SelectedDefinition.PreTaxRec))
  If WagesToTax < 0.0# Then WagesToTax = -1 * WagesToTax

  ' Above the limit the base reduction is skipped entirely, so 300,000 annualized keeps its full
  ' taxable earnings while 200,000 gets the base allowance reduction.
  If WagesToTax > mPhaseOutLimit Then Exit Sub
    MyBase.PreTaxAllowances(TheTax)
  End Sub

  Protected Overrides Sub PreTaxAllowancesDesc(ByVal TheTax As TaxObjects.alteviaTax)
    Dim Value As Double
    Dim Msg As String = ""

    ' Applies the same wage test as PreTaxAllowances, so the description follows the calculation's
    ' branch.
    Dim WagesToTax As Double = Annualize(mEarningsWrapper.TaxableEarnings(mTaxObjId, pbInterfaces2.pbExclude.EmpFit, TheTax.SelectedDefinition.PreTaxRec))
  If WagesToTax < 0.0# Then WagesToTax = -1 * WagesToTax

    With TheTax
      Value = CType(.PromptValues(1), Double)
      ' When no allowances are entered, nothing is logged, whatever the wages.
      If Value = 0.0# Then Exit Sub

      If WagesToTax > mPhaseOutLimit Then
    ' Over the limit only this note is logged and TaxableEarnings is left unchanged, matching the
    ' early exit in PreTaxAllowances.
    Msg = String.Format("Wages in excess of {0:C}.  The value of an allowance reduced to $0.00", mPhaseOutLimit)
    .CalcDesc.Add(Msg)
      Else
      MyBase.PreTaxAllowancesDesc(TheTax)
      End If
    End With
  End Sub
End Class
