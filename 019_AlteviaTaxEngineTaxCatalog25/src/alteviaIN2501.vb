' Builds the Indiana catalog once per type, with a state withholding tax and a county income tax,
' and adjusts county taxable earnings per employee. The shared constructor runs Init, which sets
' identity, dates and rates; InitWH and InitOtherTaxes then add both descriptions to the shared
' employee pool. Each instance copies those shared values into the base fields and builds its tax
' lists. At calculation time, the two overrides pass every non-county tax to the base class. For
' the county tax they annualize taxable earnings, subtract the per-person and children allowances
' entered on the withholding tax, and de-annualize; the Desc variant also records each step.
Option Compare Text
Option Strict On
Option Explicit On 

Partial Public NotInheritable Class alteviaIN2501
  Inherits TaxObjects.alteviaTaxObject
#Region " Tax Object, Tax Authority and Tax Definition"
  Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
  Private Shared mTaxObjName As String
  Private Shared mEffectiveDate As Date
  Private Shared mImplementationDate As Date
  Private Shared mEmpTaxDecs As New TaxObjects.alteviaTaxDescriptions
  Private Shared mEmperTaxDecs As New TaxObjects.alteviaTaxDescriptions
  Private Shared mDeftSupRate As Double
  Private Shared mBonusRate As Double
  Private Shared mBonusRateTip As String = ""
  ''' <summary>
  ''' Never assigned in this class, so it stays False when handed to the base in the instance
  ''' constructor.
  ''' </summary>
  Private Shared mFedTaxAmtsNeeded As Boolean
  ''' <summary>
  ''' These annual amounts per allowance serve both as prompt AssocValues and directly in the county
  ''' overrides, so a change here moves both the prompt and the county reduction.
  ''' </summary>
  Private Const mPerAllow As Double = 1000.0#
  Private Const mDepAllow As Double = 1500.0#
  ''' <summary>
  ''' Attached only to the Adopted Child prompt; the county overrides read prompt values 1 and 2, so
  ''' this amount takes no part in the county reduction.
  ''' </summary>
  Private Const mAdoptAllow As Double = 3000.0#
#End Region
  Shared Sub New()
    Init()
  End Sub
  Private Shared Sub Init()
    mTaxObjId = pbInterfaces2.pbTaxObjId.pbIN
    mTaxObjName = "Indiana"
    mEffectiveDate = DateChange.ChangeDate("1-1-2025")
    mImplementationDate = DateChange.ChangeDate("1-1-2025")
    ' The state's 2025 flat rate, which is also the rate of table N.
    mDeftSupRate = 0.03
    mBonusRate = mDeftSupRate
    ' InitWH runs before InitOtherTaxes: the county tax reads the allowances of employee tax 0.
    InitWH()
    InitOtherTaxes()
  End Sub

#Region " Withholding "
  Private Shared Sub InitWH()
    Dim LinkPrompt As TaxObjects.alteviaPrompt
    Dim NewPrompt As TaxObjects.alteviaPrompt
    Dim AvailableStatus As TaxObjects.alteviaPickList
    '
    '  STATUS
    '   X = Non Taxable (Not Subject a RRT WH)
    '   L = Flat Rate
    '   N = Normal
    'there is an allow
    '
    'Add Withholding tax to the pool of employee paid taxes
    Dim TaxDef As New TaxObjects.alteviaTaxDefinition()
    TaxDef.TaxRateType = pbInterfaces2.pbTaxRateType.Table ' Wage Bracket Table Rate Specification
    TaxDef.Name = "W/H"
    TaxDef.ReqWholeDollarRound = False
    TaxDef.DeftRate = mDeftSupRate
    ' Section 125 and IRC 118 are the plan types marked for this withholding tax; no retirement
    ' plan type is marked here.
    TaxDef.PreTaxRec = New TaxObjects.alteviaPreTaxRecognizer(True)
    With TaxDef.PreTaxRec
      .RecognizePlan(pbInterfaces2.pbPreTaxType.Section125) = True
      .RecognizePlan(pbInterfaces2.pbPreTaxType.IRC118) = True

    End With
    ' Table N pairs with the Normal status code, and its single bracket carries the 3% default
    ' rate.
    With TaxDef.TaxTables.Add("N")
      .Add(0D, 0D, mDeftSupRate)
    End With


    'now add tax desciptions to pool of available taxes for use by employees
    Dim TaxDec As New TaxObjects.alteviaTaxDescription()
    TaxDec.ExcludeCode = pbInterfaces2.pbExclude.WH
    TaxDec.ShortName = "W/H"
    mEmpTaxDecs.Add(TaxDec)
    With TaxDec
      .LongName = "Withholding Tax"
      .TaxDefinitions = New TaxObjects.alteviaTaxDefinitions
      .TaxType = pbInterfaces2.pbTaxType.WH
      .TaxDefinitions.Add(TaxDef)
      '
      'now default tax table stuff
      '
      AvailableStatus = New TaxObjects.alteviaPickList
      With AvailableStatus
        .Add("N", "Normal")
        .Add("L", "L-Flat %")
        .Add("X", "Exempt")
      End With
      LinkPrompt = New TaxObjects.alteviaPrompt
      With LinkPrompt
        .PickList = AvailableStatus
        .Desc = "Status"
        .Type = pbInterfaces2.pbPromptType.PickList
        .ValueType = pbInterfaces2.pbPromptValueType.AlphaNumeric
        .DeftValue = "N"
      End With
      .UIPrompts.Add(LinkPrompt)
      '
      'add a per allow
      NewPrompt = New TaxObjects.alteviaPrompt
      ' Prompt order matters: Status is UIPrompts(0), Per Allows is 1, Children is 2 and Adopted
      ' Child is 3. The county overrides read values and descriptions by these indexes, so
      ' inserting or reordering prompts changes which counts they subtract.
      With NewPrompt
        .Desc = "Per Allows"
        .Type = pbInterfaces2.pbPromptType.UserPrompt
        .SubType = pbInterfaces2.pbPromptSubType.AllowCount
        .ValueType = pbInterfaces2.pbPromptValueType.Quantity
        .DeftValue = 0
        .AssocValue = mPerAllow
        .PromptWhen = pbInterfaces2.pbPromptWhen.NotOnDependentValue
        .DependentsOnPrompt = LinkPrompt
        .DependentsOnValuesArray = New ArrayList(2)
        .DependentsOnValuesArray.Add("X")
        .DependentsOnValuesArray.Add("L")
      End With
      .UIPrompts.Add(NewPrompt)
      '
      'Add a Dep Allow
      NewPrompt = New TaxObjects.alteviaPrompt
      With NewPrompt
        .Desc = "Children"
        .Type = pbInterfaces2.pbPromptType.UserPrompt
        .SubType = pbInterfaces2.pbPromptSubType.AllowCount
        .ValueType = pbInterfaces2.pbPromptValueType.Quantity
        .DeftValue = 0
        .AssocValue = mDepAllow
        .PromptWhen = pbInterfaces2.pbPromptWhen.NotOnDependentValue
        .DependentsOnPrompt = LinkPrompt
        .DependentsOnValuesArray = New ArrayList(2)
        .DependentsOnValuesArray.Add("X")
        .DependentsOnValuesArray.Add("L")
      End With
      .UIPrompts.Add(NewPrompt)
      '
      'Add an adopted child allow
      NewPrompt = New TaxObjects.alteviaPrompt
      With NewPrompt
        .Desc = "Adopted Child"
        .Type = pbInterfaces2.pbPromptType.UserPrompt
        .SubType = pbInterfaces2.pbPromptSubType.AllowCount
        .ValueType = pbInterfaces2.pbPromptValueType.Quantity
        .DeftValue = 0
        .AssocValue = mAdoptAllow
        .PromptWhen = pbInterfaces2.pbPromptWhen.NotOnDependentValue
        .DependentsOnPrompt = LinkPrompt
        .DependentsOnValuesArray = New ArrayList(2)
        .DependentsOnValuesArray.Add("X")
        .DependentsOnValuesArray.Add("L")
      End With
      .UIPrompts.Add(NewPrompt)
      '
      '
      'Add a Flat % prompt
      NewPrompt = New TaxObjects.alteviaPrompt
      With NewPrompt
        .Desc = "Flat %"
        .Type = pbInterfaces2.pbPromptType.FlatRate
        .ValueType = pbInterfaces2.pbPromptValueType.Rate
        .DeftValue = mDeftSupRate
        .PromptWhen = pbInterfaces2.pbPromptWhen.OnDependentValue
        .DependentsOnPrompt = LinkPrompt
        .DependentsOnValuesArray = New ArrayList(1)
        .DependentsOnValuesArray.Add("L")
      End With
      .UIPrompts.Add(NewPrompt)
      '
      'Add W/H prompt
      NewPrompt = New TaxObjects.alteviaPrompt
      With NewPrompt
        .Desc = "Added W/H"
        .Type = pbInterfaces2.pbPromptType.InfoAddedWH
        .ValueType = pbInterfaces2.pbPromptValueType.Amount
        .DeftValue = 0
      End With
      .UIPrompts.Add(NewPrompt)
    End With
  End Sub
#End Region
#Region " Retirement"
#End Region
#Region " Other Taxes"
  ''' <summary>
  ''' Builds the county income tax: a locality pick prompt, a rate prompt for unlisted counties, and
  ''' one flat-rate definition per listed locality, each with a single bracket holding its rate as a
  ''' fraction.
  ''' </summary>
  Private Shared Sub InitOtherTaxes()
    Dim Plan As TaxObjects.alteviaPreTaxRecognizer
    Dim Prompt As TaxObjects.alteviaPrompt
    Dim UseOtherPrompt As TaxObjects.alteviaPrompt
    Dim TheRate As TaxObjects.alteviaTaxBracket
    Dim TheDef As TaxObjects.alteviaTaxDefinition
    Dim TheTable As TaxObjects.alteviaTaxTable
    Dim TheDesc As TaxObjects.alteviaTaxDescription

    TheDesc = New TaxObjects.alteviaTaxDescription

    With TheDesc
      .ExcludeCode = pbInterfaces2.pbExclude.County
      .ShortName = "Cnty Tx"
      .LongName = "County Income Tax"
      .TaxDefinitions = New TaxObjects.alteviaTaxDefinitions
      .TaxType = pbInterfaces2.pbTaxType.[Sub]

      '
      'setup the user defined prompt
      '
      Prompt = New TaxObjects.alteviaPrompt
      ' Kept as the link target for the rate prompt below, because Prompt is reused for that rate
      ' prompt.
      UseOtherPrompt = Prompt
      With Prompt
        .Desc = TheDesc.ShortName
        .Type = pbInterfaces2.pbPromptType.pbPickLocality
        .ValueType = pbInterfaces2.pbPromptValueType.AlphaNumeric
        ' The default locality is <Other>, whose definition below carries a zero rate.
        .DeftValue = "<Other>"
      End With
      TheDesc.UIPrompts.Add(Prompt)
      mEmpTaxDecs.Add(TheDesc)
      '
      Prompt = New TaxObjects.alteviaPrompt
      ' Shown only while the locality prompt holds <Other>, so a county missing from the list can
      ' have its rate typed in; picking a listed locality hides it.
      With Prompt
        .Desc = "Cnty Tax %"
        .Type = pbInterfaces2.pbPromptType.UserSubjectToRate
        .ValueType = pbInterfaces2.pbPromptValueType.Rate
        .DeftValue = 0.0#
        .PromptWhen = pbInterfaces2.pbPromptWhen.OnDependentValue
        .DependentsOnPrompt = UseOtherPrompt
        .DependentsOnValuesArray = New ArrayList(1)
        .DependentsOnValuesArray.Add("<Other>")
      End With
      TheDesc.UIPrompts.Add(Prompt)

      '
      'add in the taxing subdivisions
      Plan = New TaxObjects.alteviaPreTaxRecognizer(True)

      ' Every definition below shares the one Plan recognizer, which has no plan types marked, so
      ' marking one would change every locality at once.
      TheDef = New TaxObjects.alteviaTaxDefinition
      TheTable = TheDef.TaxTables.Add("")
      TheDef.Name = "<Other>"
      TheDef.PreTaxRec = Plan
      TheDef.TaxRateType = pbInterfaces2.pbTaxRateType.pbFlatRateTax
      TheRate = TheTable.Add(0, 0, 0.0#)
      TheDesc.TaxDefinitions.Add(TheDef)
      '
      TheDef = New TaxObjects.alteviaTaxDefinition
      TheTable = TheDef.TaxTables.Add("")
      TheDef.PreTaxRec = Plan
      TheDef.TaxRateType = pbInterfaces2.pbTaxRateType.pbFlatRateTax
      TheDef.Name = "Fort Wayne"
      TheRate = TheTable.Add(0, 0, 0.0125)
      TheDesc.TaxDefinitions.Add(TheDef)
      '
      TheDef = New TaxObjects.alteviaTaxDefinition
      TheTable = TheDef.TaxTables.Add("")
      TheDef.PreTaxRec = Plan
      TheDef.TaxRateType = pbInterfaces2.pbTaxRateType.pbFlatRateTax
      TheDef.Name = "Lake"
      TheRate = TheTable.Add(0, 0, 0.015)
      TheDesc.TaxDefinitions.Add(TheDef)
      '
      TheDef = New TaxObjects.alteviaTaxDefinition
      TheTable = TheDef.TaxTables.Add("")
      TheDef.PreTaxRec = Plan
      TheDef.TaxRateType = pbInterfaces2.pbTaxRateType.pbFlatRateTax
      ' The (NR) entries are separate definitions with their own rates, for example Lake at 1.5%
      ' against Lake (NR) at 0.5%.
      TheDef.Name = "Lake (NR)"
      TheRate = TheTable.Add(0, 0, 0.005)
      TheDesc.TaxDefinitions.Add(TheDef)
      '
      TheDef = New TaxObjects.alteviaTaxDefinition
      TheTable = TheDef.TaxTables.Add("")
      TheDef.PreTaxRec = Plan
      TheDef.TaxRateType = pbInterfaces2.pbTaxRateType.pbFlatRateTax
      TheDef.Name = "Marion"
      TheRate = TheTable.Add(0, 0, 0.0202)
      TheDesc.TaxDefinitions.Add(TheDef)
      '
      TheDef = New TaxObjects.alteviaTaxDefinition
      TheTable = TheDef.TaxTables.Add("")
      TheDef.PreTaxRec = Plan
      TheDef.TaxRateType = pbInterfaces2.pbTaxRateType.pbFlatRateTax
      TheDef.Name = "Vanderburgh"
      TheRate = TheTable.Add(0, 0, 0.0125)
      TheDesc.TaxDefinitions.Add(TheDef)
      '
      TheDef = New TaxObjects.alteviaTaxDefinition
      TheTable = TheDef.TaxTables.Add("")
      TheDef.PreTaxRec = Plan
      TheDef.TaxRateType = pbInterfaces2.pbTaxRateType.pbFlatRateTax
      TheDef.Name = "Wayne"
      TheRate = TheTable.Add(0, 0, 0.0125)
      TheDesc.TaxDefinitions.Add(TheDef)
      '
      TheDef = New TaxObjects.alteviaTaxDefinition
      TheTable = TheDef.TaxTables.Add("")
      TheDef.PreTaxRec = Plan
      TheDef.TaxRateType = pbInterfaces2.pbTaxRateType.pbFlatRateTax
      TheDef.Name = "Madison"
      ' Written as a percent over 100: 2.25 / 100 = 0.0225, the same fraction form as the literal
      ' rates above.
      TheRate = TheTable.Add(0, 0, 2.25 / 100)
      TheDesc.TaxDefinitions.Add(TheDef)
      '
      TheDef = New TaxObjects.alteviaTaxDefinition
      TheTable = TheDef.TaxTables.Add("")
      TheDef.PreTaxRec = Plan
      TheDef.TaxRateType = pbInterfaces2.pbTaxRateType.pbFlatRateTax
      TheDef.Name = "Madison (NR)"
      TheRate = TheTable.Add(0, 0, 1.75 / 100)
      TheDesc.TaxDefinitions.Add(TheDef)

    End With

  End Sub
#End Region

#Region " Public Methods "

  ''' <summary>
  ''' Copies the shared catalog and the flag into the base fields and sets the form and guide names;
  ''' InitEmpTaxes and InitEmperTaxes must run after these copies.
  ''' </summary>
  Friend Sub New(ByVal IsDemo As Boolean)
    mIsDemo = IsDemo
    mDemoStatus = "N"
    'Shared value through propegation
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
    'Local Links
    mW4Name = "WH-4"
    mTaxGuideLink = "http://www.in.gov/dor/reference/files/dn01.pdf"
    mTaxGuideName = "DN #1"

    InitEmpTaxes()
    InitEmperTaxes()

  End Sub

  ''' <summary>
  ''' Leaves every tax except the county tax, detected by its County exclude code, to the base. For
  ''' the county tax, with a factor of 52, a weekly 1,000.00 annualizes to 52,000.00. One per
  ''' allowance and two children take off 1,000 + 3,000, leaving 48,000.00, which de-annualizes to
  ''' about 923.08.
  ''' </summary>
  Protected Overrides Function GetTaxableEarnings(TheTax As TaxObjects.alteviaTax, SD As TaxObjects.alteviaTaxDefinition, ByRef Neg As Boolean) As Double
    Dim CountyTax As Boolean
    Dim TE As Double
    Dim Amt As Double
    '
    CountyTax = (TheTax.TaxDescription.ExcludeCode = pbInterfaces2.pbExclude.County)
    '
    If Not CountyTax Then Return MyBase.GetTaxableEarnings(TheTax, SD, Neg)
    'only subdivision reaches here
    'get the allows for the payroll
    TE = MyBase.GetTaxableEarnings(TheTax, SD, Neg)
    TE = Annualize(TE)
    'per
    Amt = CDbl(mEmpTaxes(0).PromptValues(1))
    TE -= (Amt * mPerAllow)
    'dep
    Amt = CDbl(mEmpTaxes(0).PromptValues(2))
    TE -= (Amt * mDepAllow)

    ' Nothing here stops the amount from going below zero when the allowances exceed annual pay,
    ' and Neg keeps whatever the base call set.
    TE = DeAnnualize(TE)

    Return TE

  End Function

  ''' <summary>
  ''' Applies the same arithmetic as GetTaxableEarnings and appends readable steps to
  ''' TheTax.CalcDesc; the two must change together so the explanation matches the amount.
  ''' </summary>
  Protected Overrides Function GetTaxableEarningsDesc(TheTax As TaxObjects.alteviaTax, SD As TaxObjects.alteviaTaxDefinition, ByRef Neg As Boolean) As Double
    Dim CountyTax As Boolean
    Dim Desc As String
    Dim TE As Double
    Dim Prec As Double
    Dim Amt As Double
    Dim TheDesc As String
    '
    CountyTax = (TheTax.TaxDescription.ExcludeCode = pbInterfaces2.pbExclude.County)
    '
    If Not CountyTax Then Return MyBase.GetTaxableEarningsDesc(TheTax, SD, Neg)
    'only subdivision reaches here
    'get the allows for the payroll
    TE = MyBase.GetTaxableEarningsDesc(TheTax, SD, Neg)
    Prec = TE
    TE = Annualize(TE)
    ' With a factor of 1, annualizing changes nothing, so the annualize and de-annualize lines are
    ' skipped.
    If mPayPeriodMgr.AnnualizationFactor <> 1 Then
      Desc = String.Format("{0:C} annualized is {1:C}", Prec, TE)
      TheTax.CalcDesc.Add(Desc)
    End If

    'per
    Amt = CDbl(mEmpTaxes(0).PromptValues(1))
    ' The label comes from the prompt's own Desc, giving lines such as "$52,000.00 reduced by
    ' 1(Per Allows=1,000) is $51,000.00", with the currency form set by the culture.
    TheDesc = mEmpTaxes(0).TaxDescription.UIPrompts(1).Desc
    Prec = TE
    TE -= (Amt * mPerAllow)
    ' A line is added only for a positive count; a zero count subtracts nothing and leaves no
    ' line.
    If Amt > 0 Then
      Desc = String.Format("{0:C} reduced by {1:N0}({2}={3:N0}) is {4:C}", Prec, Amt, TheDesc, mPerAllow, TE)
      TheTax.CalcDesc.Add(Desc)
    End If

    'dep
    Amt = CDbl(mEmpTaxes(0).PromptValues(2))
    TheDesc = mEmpTaxes(0).TaxDescription.UIPrompts(2).Desc
    Prec = TE
    TE -= (Amt * mDepAllow)
    If Amt > 0 Then
      Desc = String.Format("{0:C} reduced by {1:N0}({2}={3:N0}) is {4:C}", Prec, Amt, TheDesc, mDepAllow, TE)
      TheTax.CalcDesc.Add(Desc)
    End If

    Prec = TE
    TE = DeAnnualize(TE)

    If mPayPeriodMgr.AnnualizationFactor <> 1 Then
      Desc = String.Format("{0:C} de-annualized is {1:C}", Prec, TE)
      TheTax.CalcDesc.Add(Desc)
    End If

    Return TE

  End Function


#End Region
End Class
