' Builds and calculates New York employee taxes. A shared constructor runs Init once to build the
' state withholding tables and prompts, SDI, paid family leave, and a City Tax description with
' four selectable definitions. Each instance copies those shared settings into its base class. At
' calc time only the City Tax is handled here; it reads the status prompt for the selected city
' definition and routes to NycR, YonkersNR or a share of state withholding, and every other tax
' goes to the base. Each calc path has a twin, chosen by mDescCalc, that also writes step-by-step
' text to CalcDesc.
Option Compare Text
Option Explicit On
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

''' <summary>
''' Holds only New York data and the city tax overrides; the per-instance state lives in the base
''' class fields that the constructor fills.
''' </summary>
Public NotInheritable Class alteviaNY2501
      Inherits alteviaTaxObject
#Region " Creation and Init "
  ''' <summary>
  ''' Shared across all instances; Init sets these once, and each constructor copies them into the
  ''' matching base fields.
  ''' </summary>
  Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
  Private Shared mTaxObjName As String
  Private Shared mEffectiveDate As Date
  Private Shared mImplementationDate As Date

  ''' <summary>
  ''' Employee descriptions are added in a fixed order: W/H at index 0, then SDI, PFL and City Tax
  ''' at index 3. The calcs read mEmpTaxDecs(0) as W/H, so this order must not change. No shown code
  ''' adds anything to the employer collection.
  ''' </summary>
  Shared mEmpTaxDecs As New alteviaTaxDescriptions
  Shared mEmperTaxDecs As New alteviaTaxDescriptions

  ''' <summary>
  ''' Default supplemental rate. It is the W/H definition's default rate and the default of the
  ''' state Flat % prompt.
  ''' </summary>
  Private Shared mDeftSupRate As Double
  Private Shared mBonusRate As Double
  Private Shared mBonusRateTip As String = ""
  Private Shared mNYCTxDesc As alteviaTaxDescription
  Private Shared mTaxGuideLink As String = ""
  Private Shared mTaxGuideName As String = ""
  Private Shared mW4Name As String = ""
  Private Shared mW4Link As String = ""

  ''' <summary>
  ''' SDI is 0.5% of wages with a cap. 6,240 x 0.005 = 31.20, so the capped tax equals the rate
  ''' applied to the wage limit.
  ''' </summary>
  Private Const mSdiRate As Double = 0.005
  Private Const mMaxSdiWages As Double = 6240
  Private Const mMaxSdiTax As Double = 31.2
  ''' <summary>
  ''' PFL follows the same pattern: 91,374 x 0.00388 = 354.53 after rounding to cents, which matches
  ''' the capped tax.
  ''' </summary>
  Private Const mFplRate As Double = 0.00388
  Private Const mMaxFplwages As Double = 91374
  Private Const mMaxFplTax As Double = 354.53
  ''' <summary>
  ''' Per-dependent amount. It is stored as the AssocValue of a Dependents prompt, and NycR
  ''' multiplies it by the dependent count.
  ''' </summary>
  Private Const mStdAllow As Double = 1000
  Private Const mNycStdAllow As Double = 1000
  ''' <summary>
  ''' Defaults for the city L-Flat % prompts. The NYC value is also the rate on the top NYC bracket
  ''' row.
  ''' </summary>
  Private Const mNycDeftSupRate As Double = 0.0425
  Private Const mYonkersRDeftSupRate As Double = 0.0195975
  Private Const mYonkersNRDeftSupRate As Double = 0.005

  ''' <summary>
  ''' Runs once before the class is first used, so all instances see tables that are already built.
  ''' </summary>
  Shared Sub New()
    Init()
  End Sub

  Private Shared Sub Init()
    mTaxObjId = pbTaxObjId.NY_2025
    mTaxObjName = "New York"
    mEffectiveDate = DateChange.ChangeDate("1-1-2025")
    mImplementationDate = DateChange.ChangeDate("1-1-2025")

    mDeftSupRate = 0.117
    mBonusRate = 0.1378
    mBonusRateTip = ""

    mW4Link = "https://www.tax.ny.gov/pdf/current_forms/it/it2104_fill_in.pdf"
    mW4Name = "IT-2104"
    mTaxGuideLink = "https://www.tax.ny.gov/pdf/publications/withholding/nys50_t_nys_122.pdf"
    mTaxGuideName = "NYS-50-T-NYS"

    ' InitWH must run first. InitOtherTaxes takes the W/H pre-tax recognizer from mEmpTaxDecs(0),
    ' which exists only after InitWH has added it.
    InitWH()
    InitOtherTaxes()
  End Sub

  ''' <summary>
  ''' Defines state withholding: a W/H definition with single and married tables, and prompts for
  ''' status, dependents, flat percent and added W/H.
  ''' </summary>
  Private Shared Sub InitWH()
    '350**********************************************
    'W/H
    '**************************************************
    Dim wHDef As New alteviaTaxDefinition
    wHDef.TaxRateType = pbTaxRateType.WithholdingTable
    wHDef.Name = "W/H"
    wHDef.ReqWholeDollarRound = False
    wHDef.DeftRate = mDeftSupRate
    ' Basic and cafeteria-125 pre-tax plans are marked as recognized for W/H. The city definitions
    ' share this same recognizer object.
    wHDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
    wHDef.PreTaxRec.RecognizePlan(pbPreTaxType.PreTaxBasic) = True
    wHDef.PreTaxRec.RecognizePlan(pbPreTaxType.PreTaxCafe125) = True

    Dim wHTable As alteviaTaxTable
    ' The table keys "S" and "M" equal the fourth field of the matching status pick-list entries.
    ' Rows are listed from the highest starting amount down to a row at 0.
    wHTable = wHDef.TaxTables.Add("S")
    wHTable.Add(25000000, 2925000, 0.117)
    wHTable.Add(5000000, 555000, 0.111)
    wHTable.Add(1077550, 112604, 0.1045)
    wHTable.Add(265400, 19092, 0.0735)
    wHTable.Add(215400, 13586, 0.1101)
    wHTable.Add(157650, 9832, 0.065)
    wHTable.Add(107650, 6014, 0.0764)
    wHTable.Add(96800, 5240, 0.0714)
    wHTable.Add(80650, 4271, 0.06)
    wHTable.Add(13900, 600, 0.055)
    wHTable.Add(11700, 484, 0.0525)
    wHTable.Add(8500, 340, 0.045)
    wHTable.Add(0, 0, 0.04)
    wHTable = wHDef.TaxTables.Add("M")
    wHTable.Add(25000000, 2925000, 0.117)
    wHTable.Add(5000000, 555000, 0.111)
    wHTable.Add(2155350, 225234, 0.1045)
    wHTable.Add(1077550, 79368, 0.0765)
    wHTable.Add(373200, 27599, 0.0735)
    wHTable.Add(323200, 21177, 0.1284)
    wHTable.Add(211550, 13919, 0.065)
    wHTable.Add(157650, 9546, 0.0811)
    wHTable.Add(107650, 5963, 0.0717)
    wHTable.Add(96800, 5240, 0.0667)
    wHTable.Add(80650, 4271, 0.06)
    wHTable.Add(13900, 600, 0.055)
    wHTable.Add(11700, 484, 0.0525)
    wHTable.Add(8500, 340, 0.045)
    wHTable.Add(0, 0, 0.04)

    Dim mEmpTaxDesc As New alteviaTaxDescription
    With mEmpTaxDesc
      .ExcludeCode = pbExclude.StateWH
      .ShortName = "W/H"
      mEmpTaxDecs.Add(mEmpTaxDesc)
      .LongName = "Withholding Tax"
      .TaxDefinitions = New alteviaTaxDefinitions
      .TaxType = pbTaxType.WithholdingTax
      .TaxDefinitions.Add(wHDef)

      ' S and M carry an amount and a table key. L and X carry only a code and description; the
      ' dependent prompts below key off those two codes.
      Dim picklist As New alteviaPickList
      picklist.Add("S", "Single", 7400, "S")
      picklist.Add("M", "Married", 7950, "M")
      picklist.Add("L", "L-Flat %")
      picklist.Add("X", "Exempt")
      Dim ms As New alteviaPrompt
      ms.PickList = picklist
      ms.Desc = "Status"
      ms.Type = pbPromptType.PickList
      ms.ValueType = pbPromptValueType.String
      ms.DeftValue = "M"
      .UIPrompts.Add(ms)

      Dim pr As New alteviaPrompt
      pr.Desc = "Dependents"
      pr.Type = pbPromptType.Numeric
      pr.SubType = pbPromptSubType.RegularNumeric
      pr.ValueType = pbPromptValueType.WholeNumber
      pr.DeftValue = 0
      pr.AssocValue = mStdAllow
      ' NotUseWhen with X and L ties this prompt to the status prompt, so it is not used for
      ' exempt or flat-percent status.
      pr.PromptWhen = pbPromptWhen.NotUseWhen
      pr.DependentsOnPrompt = ms
      pr.DependentsOnValuesArray = New ArrayList(2)
      pr.DependentsOnValuesArray.Add("X")
      pr.DependentsOnValuesArray.Add("L")
      .UIPrompts.Add(pr)

      pr = New alteviaPrompt
      pr.Desc = "Flat %"
      pr.Type = pbPromptType.Rate
      pr.ValueType = pbPromptValueType.Rate
      ' With status L, this rate takes the place of the tables and defaults to the supplemental
      ' rate.
      pr.DeftValue = mDeftSupRate
      pr.PromptWhen = pbPromptWhen.UseWhen
      pr.DependentsOnPrompt = ms
      pr.DependentsOnValuesArray = New ArrayList(1)
      pr.DependentsOnValuesArray.Add("L")
      .UIPrompts.Add(pr)

      pr = New alteviaPrompt
      pr.Desc = "Added W/H"
      pr.Type = pbPromptType.Dollar
      pr.ValueType = pbPromptValueType.Dollar
      pr.DeftValue = 0
      .UIPrompts.Add(pr)
    End With
  End Sub

  ''' <summary>
  ''' Adds SDI, paid family leave and the City Tax descriptions after W/H, in that order.
  ''' </summary>
  Private Shared Sub InitOtherTaxes()
    '480********************************************
    'SDI
    '**************************************************
    Dim sdiDef As New alteviaTaxDefinition
    With sdiDef
      .Name = "SDI"
      .PreTaxRec = New alteviaPreTaxRecognizer(False)
      ' SDI is a two-row table: a rate row starting at 0, and a cap row at the wage limit that
      ' carries the capped tax with a zero rate.
      .TaxRateType = pbTaxRateType.SpecialMedicareAllowance
      Dim sdiTbl As alteviaTaxTable
      sdiTbl = .TaxTables.Add("SDI")
      sdiTbl.Add(mMaxSdiWages, mMaxSdiTax, 0)
      sdiTbl.Add(0, 0, mSdiRate)
    End With
    Dim sdiTxDesc As New alteviaTaxDescription
    With sdiTxDesc
      .TaxDefinitions = New alteviaTaxDefinitions
      .TaxDefinitions.Add(sdiDef)
      .ExcludeCode = pbExclude.StateSDI
      .ShortName = "SDI"
      .LongName = "Statutory Disability Insurance"
      .TaxType = pbTaxType.SpecialMedicareAllowanceTax

      Dim ms As New alteviaPrompt
      ms.Desc = "SDI %"
      ms.Type = pbPromptType.FIT
      ms.ValueType = pbPromptValueType.Rate
      ms.DeftValue = mSdiRate
      .UIPrompts.Add(ms)
    End With
    ' SDI becomes index 1 of the employee descriptions.
    mEmpTaxDecs.Add(sdiTxDesc)

    '496********************************************
    'NY Paid Family Leave
    '**************************************************
    Dim pflDef As New alteviaTaxDefinition
    With pflDef
      .Name = "PFL"
      .PreTaxRec = New alteviaPreTaxRecognizer(False)
      .TaxRateType = pbTaxRateType.FlatPercent
      Dim pflTbl As alteviaTaxTable
      pflTbl = .TaxTables.Add("PFL")
      pflTbl.Add(mMaxFplwages, mMaxFplTax, 0)
      pflTbl.Add(0, 0, mFplRate)
    End With
    Dim pflTxDesc As New alteviaTaxDescription
    With pflTxDesc
      .TaxDefinitions = New alteviaTaxDefinitions
      .TaxDefinitions.Add(pflDef)
      .ExcludeCode = pbExclude.StatePFL
      .ShortName = "FPL"
      .LongName = "Family Paid Leave"
      .TaxType = pbTaxType.SpecialMedicareAllowanceTax
      Dim ms As New alteviaPrompt
      ms.Desc = "FPL %"
      ms.Type = pbPromptType.FIT
      ms.ValueType = pbPromptValueType.Rate
      ms.DeftValue = mFplRate
      .UIPrompts.Add(ms)
    End With
    ' PFL becomes index 2.
    mEmpTaxDecs.Add(pflTxDesc)

    '498********************************************
    'NY CYT
    '**************************************************
    Dim cytTxDesc As New alteviaTaxDescription
    With cytTxDesc
      .ExcludeCode = pbExclude.StLocal3
      .ShortName = "City Tax"
      .LongName = "City Income Tax"
      .TaxDefinitions = New alteviaTaxDefinitions
      .TaxType = pbTaxType.CityTax

      ' City Tax prompts must keep these positions: 0 city choice, 1 NYC status, 2 Depends, 3 NYC
      ' Flat%, 4 Yonkers(R) status, 5 its flat, 6 Yonkers(NR) status, 7 its flat, 8 city added
      ' W/H. The calcs read PromptValues and UIPrompts by these indexes.
      Dim cstatus As New alteviaPrompt
      cstatus.Desc = .ShortName
      cstatus.Type = pbPromptType.TaxDefPickList
      cstatus.ValueType = pbPromptValueType.String
      cstatus.DeftValue = "<None>"
      Dim ms As New alteviaPickList
      ' The pick-list codes match the Name of the four definitions added below. The calc branches
      ' on SelectedDefinition.Name using these same strings.
      ms.Add("<None>", "<None>")
      ms.Add("NYC(R)", "NYC(R)")
      ms.Add("Yonkers(R)", "Yonkers(R)")
      ms.Add("Yonkers(NR)", "Yonkers(NR)")
      cstatus.PickList = ms
      .UIPrompts.Add(cstatus)
      mEmpTaxDecs.Add(cytTxDesc)

      ms = New alteviaPickList
      ' In NycR, the Value of the chosen entry is subtracted as a standard exemption, and its Tag
      ' selects the "S" or "M" NYC table.
      ms.Add("S", "Single", 5000, "S")
      ms.Add("M", "Married", 5500, "M")
      ms.Add("L", "L-Flat %")
      ms.Add("X", "Exempt")
      Dim status As alteviaPrompt
      status = New alteviaPrompt
      status.PickList = ms
      status.Desc = "NYC Status"
      status.Type = pbPromptType.PickList
      status.ValueType = pbPromptValueType.String
      status.DeftValue = "M"
      status.PromptWhen = pbPromptWhen.UseWhen
      status.DependentsOnPrompt = cstatus
      status.DependentsOnValuesArray = New ArrayList(1)
      status.DependentsOnValuesArray.Add("NYC(R)")
      .UIPrompts.Add(status)

      Dim pr As alteviaPrompt
      pr = New alteviaPrompt
      pr.Desc = "Depends"
      pr.Type = pbPromptType.Numeric
      pr.SubType = pbPromptSubType.RegularNumeric
      pr.ValueType = pbPromptValueType.WholeNumber
      pr.DeftValue = 0
      ' NycR reads this AssocValue through UIPrompts(2) and multiplies it by the number of
      ' dependents entered.
      pr.AssocValue = mNycStdAllow
      pr.PromptWhen = pbPromptWhen.NotUseWhen
      pr.DependentsOnPrompt = status
      pr.DependentsOnValuesArray = New ArrayList(2)
      pr.DependentsOnValuesArray.Add("X")
      pr.DependentsOnValuesArray.Add("L")
      .UIPrompts.Add(pr)

      pr = New alteviaPrompt
      pr.Desc = "NYC Flat%"
      pr.Type = pbPromptType.Rate
      pr.ValueType = pbPromptValueType.Rate
      pr.DeftValue = mNycDeftSupRate
      pr.PromptWhen = pbPromptWhen.UseWhen
      pr.DependentsOnPrompt = status
      pr.DependentsOnValuesArray = New ArrayList(1)
      pr.DependentsOnValuesArray.Add("L")
      .UIPrompts.Add(pr)

      ' Yonkers residents use N/L/X. Only L and X are special-cased; N falls through to the
      ' percent-of-state-tax path.
      ms = New alteviaPickList
      ms.Add("N", "Normal")
      ms.Add("L", "L-Flat %")
      ms.Add("X", "Exempt")
      status = New alteviaPrompt
      status.PickList = ms
      status.Desc = "City Status"
      status.Type = pbPromptType.PickList
      status.ValueType = pbPromptValueType.String
      status.DeftValue = "N"
      status.PromptWhen = pbPromptWhen.UseWhen
      status.DependentsOnPrompt = cstatus
      status.DependentsOnValuesArray = New ArrayList(1)
      status.DependentsOnValuesArray.Add("Yonkers(R)")
      .UIPrompts.Add(status)

      pr = New alteviaPrompt
      pr.Desc = "City Flat%"
      pr.Type = pbPromptType.Rate
      pr.ValueType = pbPromptValueType.Rate
      pr.DeftValue = mYonkersRDeftSupRate
      pr.PromptWhen = pbPromptWhen.UseWhen
      pr.DependentsOnPrompt = status
      pr.DependentsOnValuesArray = New ArrayList(1)
      pr.DependentsOnValuesArray.Add("L")
      .UIPrompts.Add(pr)

      ms = New alteviaPickList
      ms.Add("N", "Normal")
      ms.Add("L", "L-Flat %")
      ms.Add("X", "Exempt")
      status = New alteviaPrompt
      status.PickList = ms
      status.Desc = "City Status"
      status.Type = pbPromptType.PickList
      status.ValueType = pbPromptValueType.String
      status.DeftValue = "N"
      status.PromptWhen = pbPromptWhen.UseWhen
      status.DependentsOnPrompt = cstatus
      status.DependentsOnValuesArray = New ArrayList(1)
      status.DependentsOnValuesArray.Add("Yonkers(NR)")
      .UIPrompts.Add(status)

      pr = New alteviaPrompt
      pr.Desc = "City Flat%"
      pr.Type = pbPromptType.FIT
      pr.ValueType = pbPromptValueType.Rate
      pr.DeftValue = mYonkersNRDeftSupRate
      pr.PromptWhen = pbPromptWhen.UseWhen
      pr.DependentsOnPrompt = status
      pr.DependentsOnValuesArray = New ArrayList(1)
      pr.DependentsOnValuesArray.Add("L")
      .UIPrompts.Add(pr)

      ' Not used when the city choice is <None>, so the value applies only while a city is
      ' selected.
      pr = New alteviaPrompt
      pr.Desc = "Cty Ad'd W/H"
      pr.Type = pbPromptType.Dollar
      pr.ValueType = pbPromptValueType.Dollar
      pr.DeftValue = 0
      pr.PromptWhen = pbPromptWhen.NotUseWhen
      pr.DependentsOnPrompt = cstatus
      pr.DependentsOnValuesArray = New ArrayList(1)
      pr.DependentsOnValuesArray.Add("<None>")
      .UIPrompts.Add(pr)

      '**************************

      Dim wHPreTaxRec As alteviaPreTaxRecognizer
      ' The city definitions share the W/H recognizer, so city taxable earnings recognize the same
      ' pre-tax plans as state withholding.
      wHPreTaxRec = mEmpTaxDecs(0).TaxDefinitions(0).PreTaxRec

      Dim tx As New alteviaTaxDefinition
      Dim wht As alteviaTaxTable
      wht = tx.TaxTables.Add("")

      ' The calc returns zero for <None> before it reads any table; the zero row only gives the
      ' definition a table.
      tx.Name = "<None>"
      tx.PreTaxRec = wHPreTaxRec
      tx.TaxRateType = pbTaxRateType.FlatAmount
      wht.Add(0, 0, 0)
      .TaxDefinitions.Add(tx)

      tx = New alteviaTaxDefinition
      tx.Name = "NYC(R)"
      tx.PreTaxRec = wHPreTaxRec
      tx.TaxRateType = pbTaxRateType.WithholdingTable
      ' The S and M tables have identical rows; both exist so the Tag from either status finds a
      ' table.
      wht = tx.TaxTables.Add("S")
      wht.Add(60000, 2236, mNycDeftSupRate)
      wht.Add(25000, 783, 0.0415)
      wht.Add(15000, 388, 0.0395)
      wht.Add(8700, 184, 0.0325)
      wht.Add(8000, 164, 0.028)
      wht.Add(0, 0, 0.0205)
      wht = tx.TaxTables.Add("M")
      wht.Add(60000, 2236, mNycDeftSupRate)
      wht.Add(25000, 783, 0.0415)
      wht.Add(15000, 388, 0.0395)
      wht.Add(8700, 184, 0.0325)
      wht.Add(8000, 164, 0.028)
      wht.Add(0, 0, 0.0205)
      .TaxDefinitions.Add(tx)

      tx = New alteviaTaxDefinition
      wht = tx.TaxTables.Add("N")
      tx.Name = "Yonkers(R)"
      tx.PreTaxRec = wHPreTaxRec
      ' The calc reads only TaxTables(0)(0).TaxRate here. For example, state W/H of 200.00 x
      ' 0.1675 = 33.50.
      tx.TaxRateType = pbTaxRateType.FlatPercentOfStateTax
      wht.Add(0, 0, 0.1675)
      .TaxDefinitions.Add(tx)

      tx = New alteviaTaxDefinition
      wht = tx.TaxTables.Add("N")
      tx.Name = "Yonkers(NR)"
      tx.PreTaxRec = wHPreTaxRec
      ' YonkersNR applies a literal 0.005 rather than this row, so changing the row alone does not
      ' change the Yonkers(NR) tax.
      tx.TaxRateType = pbTaxRateType.FlatAmount
      wht.Add(0, 0, 0.005)
      .TaxDefinitions.Add(tx)
    End With
  End Sub

  ''' <summary>
  ''' Demo status starts as "S". All shared settings are copied into the base fields before
  ''' InitEmpTaxes and InitEmperTaxes run.
  ''' </summary>
  Friend Sub New(ByVal IsDemo As Boolean)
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
    MyBase.mW4Name = mW4Name
    MyBase.mW4Link = mW4Link
    MyBase.mTaxGuideName = mTaxGuideName
    MyBase.mTaxGuideLink = mTaxGuideLink

    InitEmpTaxes()
    InitEmperTaxes()
  End Sub

#End Region

#Region " Calcs "
  ''' <summary>
  ''' Calculates the City Tax and hands every other description to the base class. In description
  ''' mode the whole call goes to the Desc twin.
  ''' </summary>
  Protected Overrides Sub CalcEmployeeLocalTax(ByVal TheTax As alteviaTax)
    If mDescCalc Then
      CalcEmployeeLocalTaxDesc(TheTax)
      Return
    End If

    'REsets if not calcing other tax,etc
    If TheTax.TaxDescription.ShortName <> "City Tax" Then
      MyBase.CalcEmployeeLocalTax(TheTax)
      Return
    End If

    With TheTax
      .CalcDesc.Clear()
      ' A locked tax keeps its current amount; only CalcDesc has been cleared.
      If .Locked Then Return
      Dim cs As alteviaCodeDescPair = Nothing
      Dim n As String
      n = .SelectedDefinition.Name
      ' Each city reads its own status prompt: index 1 for NYC, 4 for Yonkers(R), 6 for
      ' Yonkers(NR). cs becomes the chosen pick-list entry.
      Select Case n
        Case "<None>"
          .Tax = 0
          .AddedTax = 0
          Return
        Case "NYC(R)"
          .SelectedStatus = CStr(.PromptValues(1))
          cs = .TaxDescription.UIPrompts(1).PickList(.SelectedStatus)
        Case "Yonkers(R)"
          .SelectedStatus = CStr(.PromptValues(4))
          cs = .TaxDescription.UIPrompts(4).PickList(.SelectedStatus)
        Case "Yonkers(NR)"
          .SelectedStatus = CStr(.PromptValues(6))
          cs = .TaxDescription.UIPrompts(6).PickList(.SelectedStatus)
      End Select

      Dim reverseSign As Boolean = False
      ' The call may set reverseSign. When it does, the computed tax is negated before the added
      ' W/H is applied.
      .TaxableEarnings = GetTaxableEarnings(TheTax, .SelectedDefinition, reverseSign)

      ' X gives zero. L applies the override rate, for example 1,000.00 x 0.0425 = 42.50. Any
      ' other code uses the city's own method.
      Select Case cs.Code
        Case "X"
          .Tax = 0
        Case "L"
          .Tax = System.Math.Round(.TaxableEarnings * .OverRideRate, 2, MidpointRounding.AwayFromZero)
        Case Else
          Select Case n
            Case "Yonkers(NR)" : YonkersNR(TheTax)
            Case "Yonkers(R)"
              ' Uses the tax already held in mEmpTaxes(0), so that figure must be current. This
              ' branch returns early and skips the sign reversal step.
              .Tax = mEmpTaxes(0).Tax * .SelectedDefinition.TaxTables(0)(0).TaxRate
              .Tax = System.Math.Round(.Tax, 2, MidpointRounding.AwayFromZero)
              .Tax += .AddedTax
              Return
            Case "NYC(R)" : NycR(TheTax, cs)
          End Select
      End Select
      If reverseSign Then .Tax *= (-1)
      ' Added W/H is applied after any sign reversal, so it is never negated.
      .Tax += .AddedTax
    End With
  End Sub

  ''' <summary>
  ''' Repeats the city calc and also records each step in CalcDesc. Unlike the plain path, zero
  ''' taxable earnings set the tax to 0 without branching, but added W/H is still applied at the
  ''' end.
  ''' </summary>
  Protected Overrides Sub CalcEmployeeLocalTaxDesc(ByVal TheTax As alteviaTax)
    'REsets if not calcing other tax,etc
    If TheTax.TaxDescription.ShortName <> "City Tax" Then
      MyBase.CalcEmployeeLocalTax(TheTax)
      Return
    End If

    Dim taxdesc As String
    Dim grossTax As Double
    Dim reverseSign As Boolean = False
    With TheTax
      .CalcDesc.Clear()
      taxdesc = "**" & mTaxObjName & ": " & .TaxDescription.LongName
      .CalcDesc.Add(taxdesc)
      If .Locked Then
        taxdesc = String.Format("Tax is locked at {0:C}", .Tax)
        .CalcDesc.Add(taxdesc)
        Return
      End If

      Dim cs As alteviaCodeDescPair = Nothing
      Dim n As String
      n = .SelectedDefinition.Name
      Select Case n
        Case "<None>"
          taxdesc = String.Format("'<None>' selected; tax is 0.00")
          .CalcDesc.Add(taxdesc)
          .Tax = 0
          .AddedTax = 0
          Return
        Case "NYC(R)"
          .SelectedStatus = CStr(.PromptValues(1))
          cs = .TaxDescription.UIPrompts(1).PickList(.SelectedStatus)
        Case "Yonkers(R)"
          .SelectedStatus = CStr(.PromptValues(4))
          cs = .TaxDescription.UIPrompts(4).PickList(.SelectedStatus)
        Case "Yonkers(NR)"
          .SelectedStatus = CStr(.PromptValues(6))
          cs = .TaxDescription.UIPrompts(6).PickList(.SelectedStatus)
      End Select

      ' City Tax has four definitions, so this line always appears for it.
      If .TaxDescription.TaxDefinitions.Count > 1 Then
        taxdesc = String.Format("Calculating tax for: {0}", n)
        .CalcDesc.Add(taxdesc)

      End If

      .TaxableEarnings = Me.GetTaxableEarningsDesc(TheTax, .SelectedDefinition, reverseSign)

      If .TaxableEarnings = 0 Then
        taxdesc = "Taxable earnings of $0.00; tax is $0.00"
        .CalcDesc.Add(taxdesc)
        .Tax = 0
      Else
        Select Case cs.Code
          Case "X"
            .Tax = 0
          Case "L"
            .Tax = System.Math.Round(.TaxableEarnings * .OverRideRate, 2, MidpointRounding.AwayFromZero)
          Case Else
            Select Case n
              Case "Yonkers(NR)"
                YonkersNRDesc(TheTax)
              Case "Yonkers(R)"
                .CalcDesc.Add("Yonkers Resident")
                Dim rate As Double
                rate = .SelectedDefinition.TaxTables(0)(0).TaxRate
                .Tax = mEmpTaxes(0).Tax * rate
                .Tax = System.Math.Round(.Tax, 2, MidpointRounding.AwayFromZero)
                taxdesc = String.Format("Tax: {0}% of state withholding of {1:C} is {2:C}", (rate * 100).ToString, _
                                        mEmpTaxes(0).Tax, .Tax)
                .CalcDesc.Add(taxdesc)

                If .AddedTax <> 0 Then
                  grossTax = .Tax
                  .Tax += .AddedTax
                  taxdesc = String.Format("{0:C} plus added W/H of {1:C} is {2:C}", grossTax, .AddedTax, .Tax)
                  .CalcDesc.Add(taxdesc)
                End If
                Return
              Case "NYC(R)" : NycRDesc(TheTax, cs)
            End Select

        End Select
      End If

      If reverseSign Then
        .Tax *= (-1)
        taxdesc = String.Format("Reversing sign back; Tax is {0:C}", .Tax)
        .CalcDesc.Add(taxdesc)
      End If

      ' grossTax keeps the pre-addition amount for the text line.
      grossTax = .Tax
      If .AddedTax <> 0 Then
        .Tax += .AddedTax
        taxdesc = String.Format("{0:C} plus added W/H of {1:C} is {2:C}", grossTax, .AddedTax, .Tax)
        .CalcDesc.Add(taxdesc)
      End If
    End With
  End Sub

  ''' <summary>
  ''' Applies the Yonkers nonresident method to annualized earnings. Below 4,000 the tax is 0. Bands
  ''' at or below 10,000, 20,000 and 30,000 exclude 3,000, 2,000 and 1,000; above 30,000 nothing is
  ''' excluded. Example: 15,000 - 2,000 = 13,000, x 0.005 = 65.00, then de-annualized.
  ''' </summary>
  Private Sub YonkersNR(ByVal TheTax As alteviaTax)
    If mDescCalc Then
      YonkersNRDesc(TheTax)
      Return
    End If
    Dim exl As Double
    Dim nyTa As Double
    With TheTax
      nyTa = Annualize(.TaxableEarnings)
      Select Case nyTa
        ' Returns before DeAnnualize because the tax is zero at any pay frequency.
        Case Is < 4000 : .Tax = 0 : Return
        Case Is <= 10000 : exl = 3000
        Case Is <= 20000 : exl = 2000
        Case Is <= 30000 : exl = 1000
        Case Else : exl = 0
      End Select
      nyTa -= exl
      .Tax = System.Math.Round(nyTa * 0.005, 2, MidpointRounding.AwayFromZero)
      .Tax = DeAnnualize(.Tax)
    End With
  End Sub

  ''' <summary>
  ''' Same bands and arithmetic as YonkersNR, with a text line for each step. Taxable earnings are
  ''' fetched again here through the Desc method.
  ''' </summary>
  Private Sub YonkersNRDesc(ByVal TheTax As alteviaTax)
    Dim exl As Double
    Dim taxdesc As String
    Dim reverseSign As Boolean = False
    Dim teBeforeAnnual As Double
    Dim teAfterAnnual As Double

    With TheTax
      .TaxableEarnings = Me.GetTaxableEarningsDesc(TheTax, .SelectedDefinition, reverseSign)
      teBeforeAnnual = .TaxableEarnings
      teAfterAnnual = Annualize(.TaxableEarnings)
      ' Annualize and de-annualize lines are written only when the factor is not 1, which keeps
      ' annual payrolls from showing no-op steps.
      If mPayPeriodMgr.AnnualizationFactor <> 1 Then
        taxdesc = String.Format("{0:C} annualized is {1:C}", teBeforeAnnual, teAfterAnnual)
        .CalcDesc.Add(taxdesc)
      End If
      Select Case teAfterAnnual
        Case Is < 4000
          taxdesc = _
              "Taxable earnings < $4,000.00; tax is $0.00"
          .CalcDesc.Add(taxdesc)
          .Tax = 0
          Return

        Case Is <= 10000
          taxdesc = _
              "Taxable earnings <= $10,000.00; exclusion is $3,000.00"
          .CalcDesc.Add(taxdesc)
          exl = 3000

        Case Is <= 20000
          taxdesc = _
              "Taxable earnings <= $20,000.00; exclusion is $2,000.00"
          .CalcDesc.Add(taxdesc)
          exl = 2000

        Case Is <= 30000
          taxdesc = _
              "Taxable earnings <= $30,000.00; exclusion is $1,000.00"
          .CalcDesc.Add(taxdesc)
          exl = 1000

        Case Else
          taxdesc = _
              "Taxable earnings > $30,000.00; exclusion is $0.00"
          .CalcDesc.Add(taxdesc)
          exl = 0

      End Select

      teBeforeAnnual = teAfterAnnual
      teAfterAnnual -= exl
      If exl > 0 Then
        taxdesc = String.Format("{0:C} les exclusion of {1:C} is {2:C}", _
                      teBeforeAnnual, exl, teAfterAnnual)
        .CalcDesc.Add(taxdesc)
      End If
      .Tax = System.Math.Round(teAfterAnnual * 0.005, 2, MidpointRounding.AwayFromZero)
      taxdesc = String.Format("Tax: {0}% of {1:C} is {2:C}", _
                     (0.5).ToString, teAfterAnnual, .Tax)
      .CalcDesc.Add(taxdesc)
      teBeforeAnnual = .Tax
      .Tax = DeAnnualize(.Tax)
      If mPayPeriodMgr.AnnualizationFactor <> 1 Then
        taxdesc = String.Format("{0:C} de-annualized is {1:C}", teBeforeAnnual, .Tax)
        .CalcDesc.Add(taxdesc)
      End If

    End With
  End Sub

  ''' <summary>
  ''' Annualizes earnings, subtracts the status exemption and then dependents, and applies the
  ''' bracket from the status table. Example: 2 dependents x 1,000 removes 2,000. If 30,000 remains
  ''' and falls in the row added as (25000, 783, 0.0415), the tax is 783 + 5,000 x 0.0415 = 990.50 a
  ''' year, then de-annualized.
  ''' </summary>
  Private Sub NycR(ByVal TheTax As alteviaTax, ByVal ms As alteviaCodeDescPair)
    Dim nyTa As Double
    Dim depAmt As Double
    Dim baseAmt As Double
    With TheTax
      nyTa = Annualize(.TaxableEarnings)
      baseAmt = nyTa
      'Standard exemption
      If ms.Value <> 0 Then
        nyTa -= ms.Value
        If nyTa < 0 Then nyTa = 0
      End If

      '2 Dependents
      depAmt = CDbl(.PromptValues(2))
      If depAmt > 0 Then
        baseAmt = nyTa
        Dim reduce As Double
        reduce = CDbl(.TaxDescription.UIPrompts(2).AssocValue)
        nyTa -= (reduce * depAmt)
        If nyTa < 0 Then nyTa = 0
      End If

      Dim txtbl As alteviaTaxTable
      ' The Tag of the pick-list entry ("S" or "M") is the key of the table.
      txtbl = .SelectedDefinition.TaxTables(ms.Tag)
      Dim txbkt As alteviaTaxBracket
      txbkt = txtbl.TaxBracket(nyTa)
      ' No rounding is applied here; only DeAnnualize follows.
      .Tax = (txbkt.BaseTax + ((nyTa - txbkt.StartingAmt) * txbkt.TaxRate))

      .Tax = DeAnnualize(.Tax)
    End With
  End Sub

  ''' <summary>
  ''' Mirrors NycR step for step and adds CalcDesc lines, so any change to the NycR arithmetic must
  ''' be copied here.
  ''' </summary>
  Private Sub NycRDesc(ByVal TheTax As alteviaTax, ByVal ms As alteviaCodeDescPair)
    Dim taxdesc As String
    Dim depAmt As Double
    Dim beforeAnnual As Double
    Dim afterAnnual As Double
    With TheTax
      afterAnnual = Annualize(.TaxableEarnings)
      beforeAnnual = afterAnnual
      If mPayPeriodMgr.AnnualizationFactor <> 1 Then
        taxdesc = String.Format("{0:C} annualized is {1:C}", .TaxableEarnings, afterAnnual)
        .CalcDesc.Add(taxdesc)
      End If

      'Standard exemption
      If ms.Value <> 0 Then
        afterAnnual -= ms.Value
        If afterAnnual < 0 Then afterAnnual = 0
        taxdesc = String.Format("{0:N2} reduced by standard exemption of {1:N2} is {2:C}", _
                                beforeAnnual, ms.Value, afterAnnual)
        .CalcDesc.Add(taxdesc)
      End If

      '2 Dependents
      depAmt = CDbl(.PromptValues(2))
      If depAmt > 0 Then
        beforeAnnual = afterAnnual
        Dim reduce As Double
        reduce = CDbl(.TaxDescription.UIPrompts(2).AssocValue)
        afterAnnual -= (reduce * depAmt)
        If afterAnnual < 0 Then afterAnnual = 0
        taxdesc = String.Format("{0:C} reduced by {1:N0}({2}={3:N0}) is {4:C}", _
                            beforeAnnual, depAmt, "Dependents", reduce, afterAnnual)
        .CalcDesc.Add(taxdesc)
      End If

      Dim txtbl As alteviaTaxTable
      txtbl = .SelectedDefinition.TaxTables(ms.Tag)
      Dim bracket As alteviaTaxBracket
      bracket = txtbl.TaxBracket(afterAnnual)
      ' Same bracket formula as NycR, with the pieces kept for the text line that follows.
      .Tax = bracket.BaseTax + ((afterAnnual - bracket.StartingAmt) * bracket.TaxRate)
      taxdesc = String.Format("Tax: {0:C} plus {1}% of amount over {2:C} is {3:C}", _
                         bracket.BaseTax, (bracket.TaxRate * 100).ToString, bracket.StartingAmt, .Tax)
      .CalcDesc.Add(taxdesc)

      beforeAnnual = .Tax
      .Tax = DeAnnualize(.Tax)
      If mPayPeriodMgr.AnnualizationFactor <> 1 Then
        taxdesc = String.Format("{0:C} de-annualized is {1:C}", beforeAnnual, .Tax)
        .CalcDesc.Add(taxdesc)
      End If
    End With
  End Sub
#End Region
End Class
