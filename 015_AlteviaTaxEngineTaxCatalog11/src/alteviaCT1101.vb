' Computes Connecticut employee income-tax withholding. The shared constructor builds the
' withholding definition, its graduated tables A, B and C, the status pick list, the dependent
' prompts and the per-status credit tables once, and each instance copies those shared values into
' its base fields. CalcEmployeeWHTax turns per-period taxable earnings into an annual figure,
' either by annualizing or by projecting from YTD wages. It then subtracts a status-based
' exemption, runs the base graduated calculation, adds phase-out and recapture amounts, applies a
' credit rate and converts the result back to one check. CalcEmployeeWHTaxDesc repeats the same
' arithmetic while logging each step to CalcDesc, so a change to the math must be made in both
' methods.
Option Compare Text
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2

''' <summary>
''' Because Option Compare Text is on, the status-code tests in every Select Case and the
''' credit-table lookup by code ignore case.
''' </summary>
Public Class alteviaCT1101
  Inherits alteviaTaxObject

  ''' <summary>
  ''' These shared fields hold one copy for the whole class; New(IsDemo) copies them into the
  ''' matching base fields of each instance.
  ''' </summary>
  Private Shared mTaxObjId      As pbTaxObjId
  Private Shared mTaxObjName    As String
  Private Shared mEffectiveDate As Date
  Private Shared mImplementationDate As Date

  ''' <summary>
  ''' Receives the single W/H description in InitWH and is handed to every instance's base in the
  ''' constructor.
  ''' </summary>
  Private Shared mEmpTaxDecs    As New alteviaTaxDescriptions
  Private Shared mEmperTaxDecs  As New alteviaTaxDescriptions

  ''' <summary>
  ''' Serves as the definition's DeftRate and as the default of the Flat % prompt, and is also given
  ''' to the base as its supplemental rate.
  ''' </summary>
  Private Shared mDeftSupRate  As Double
  Private Shared mBonusRate    As Double
  Private Shared mBonusRateTip As String = ""

  Private Shared mTaxGuideLink As String

  Private Shared mW4Name As String
  Private Shared mW4Link As String

  Private Shared mTaxGuideName As String

  ''' <summary>
  ''' Credit tables keyed by status code A, B, C and F; there is no D table because GetCreditRate
  ''' returns 0 for D before any lookup.
  ''' </summary>
  Private Shared mCreditTables As New alteviaTaxTables

  ''' <summary>
  ''' Runs once, before the class is first used, so every shared field is set before New(IsDemo)
  ''' reads it.
  ''' </summary>
  Shared Sub New()
    Call Init()
  End Sub

  Private Shared Sub Init()
    mTaxObjId = pbTaxObjId.SL
    mTaxObjName = "Connecticut"

    mEffectiveDate = ChangeDate("1-1-2011")
    mImplementationDate = ChangeDate("1-1-2011")

    mDeftSupRate = 0.05
    mBonusRate = 0.05
    mBonusRateTip = ""
    mTaxGuideLink = "http://www.ct.gov/drs/lib/drs/publications/pubsip/2011/ip2011-1.pdf"
    mTaxGuideName = "Circular CT"

    mW4Name = "CT-W4"
    mW4Link = "http://www.ct.gov/drs/lib/drs/forms/2011withholding/ct-w4.pdf"
    ' InitWH must run after mDeftSupRate is assigned, because it reads that value for DeftRate and
    ' for the Flat % prompt default.
    Call InitWH()
    Call InitOtherTaxes()

  End Sub

  Private Shared Sub InitWH()
    Dim taxDef As alteviaTaxDefinition
    Dim aPrompt As alteviaPrompt
    Dim TypeOfStatusPrompt As alteviaPrompt
    Dim newRate As alteviaTaxBracket
    Dim aPL As alteviaPickList
    Dim prPair As alteviaCodeDescPair
    Dim xTable As alteviaTaxTable

    taxDef = New alteviaTaxDefinition
    With taxDef
      .TaxRateType = pbTaxRateType.Graduated
      .Name = "W/H"
      .ReqWholeDollarRound = False
      .DeftRate = mDeftSupRate

      .PreTaxRec = New alteviaPreTaxRecognizer(True)
      .TaxTables = New alteviaTaxTables

      ' Rows go in from the highest starting amount down. Each row's second value is the tax
      ' already due on the rows below it: 300 = 10000 × 0.03, 2300 = 300 + 40000 × 0.05, 5050 =
      ' 2300 + 50000 × 0.055.
      xTable = .TaxTables.Add("A")
      newRate = xTable.Add(250000, 14300, 0.067)
      newRate = xTable.Add(200000, 11050, 0.065)
      newRate = xTable.Add(100000, 5050, 0.06)
      newRate = xTable.Add(50000, 2300, 0.055)
      newRate = xTable.Add(10000, 300, 0.05)
      newRate = xTable.Add(0, 0, 0.03)

      ' Table B keeps A's rates with thresholds 1.6 times A's, for example 16000 against 10000;
      ' its 480 is 16000 × 0.03.
      xTable = .TaxTables.Add("B")
      newRate = xTable.Add(400000, 22880, 0.067)
      newRate = xTable.Add(320000, 17680, 0.065)
      newRate = xTable.Add(160000, 8080, 0.06)
      newRate = xTable.Add(80000, 3680, 0.055)
      newRate = xTable.Add(16000, 480, 0.05)
      newRate = xTable.Add(0, 0, 0.03)

      ' Table C doubles A's thresholds and accumulated amounts; 600 is 20000 × 0.03, and 28600 is
      ' 2 × 14300.
      xTable = .TaxTables.Add("C")
      newRate = xTable.Add(500000, 28600, 0.067)
      newRate = xTable.Add(400000, 22100, 0.065)
      newRate = xTable.Add(200000, 10100, 0.06)
      newRate = xTable.Add(100000, 4600, 0.055)
      newRate = xTable.Add(20000, 600, 0.05)
      newRate = xTable.Add(0, 0, 0.03)
    End With

    Dim empTaxDes As New alteviaTaxDescription
    ' This exclude code matches the one both calculations pass to
    ' mEarningsWrapper.TaxableEarnings.
    empTaxDes.ExcludeCode = pbExclude.SUTAWageExcl
    empTaxDes.ShortName = "W/H"
    mEmpTaxDecs.Add(empTaxDes)


    With empTaxDes
      .LongName = "Withholding Tax"
      .TaxDefinitions = New alteviaTaxDefinitions
      .TaxType = pbTaxType.IT
      .TaxDefinitions.Add(taxDef)

      aPL = New alteviaPickList

      ' The calculations switch on these codes, not on the labels. The exempt entry is labelled E
      ' but has the code "X", which is what the calculations test.
      prPair = aPL.Add("A", "A-Married-Separate/under $100,500")

      prPair = aPL.Add("B", "B-Head-Of-Household")

      prPair = aPL.Add("C", "C-Married; 1 working")
      prPair = aPL.Add("D", "D-Married; 2 working/over $100,500", 0.0, "A")
      prPair = aPL.Add("F", "F-Single", 0.0, "A")
      prPair = aPL.Add("L", "L-Flat %")
      prPair = aPL.Add("X", "E-Exempt")


      'For Married (necessary for proper rate)
      TypeOfStatusPrompt = New alteviaPrompt
      TypeOfStatusPrompt.PickList = aPL
      TypeOfStatusPrompt.Desc = "Status"
      TypeOfStatusPrompt.Type = pbPromptType.PickList
      TypeOfStatusPrompt.ValueType = pbPromptValueType.StringType
      TypeOfStatusPrompt.DeftValue = "C"
      ' Added first; the calculations reach this prompt through TaxDescription.MaritalIndex rather
      ' than a fixed position.
      .UIPrompts.Add(TypeOfStatusPrompt)

      'For "New Hire"
      Dim NewHirePrompt As New alteviaPrompt
      ' Prompts are added as Status, New Hire?, Remaining Chks, YTD CT W/H and YTD Taxable Wages.
      ' The calculations read PromptValues(1) to (4) as the new-hire flag, remaining checks, YTD
      ' W/H and YTD wages, so this order and those indexes must stay in step.
      NewHirePrompt.Desc = "New Hire?"
      NewHirePrompt.Type = pbPromptType.CheckBox
      NewHirePrompt.DeftValue = False
      NewHirePrompt.DependentsOnPrompt = TypeOfStatusPrompt
      NewHirePrompt.PromptWhen = pbPromptWhen.ValuesMatch
      NewHirePrompt.DependentsOnValuesArray = New ArrayList(2)
      NewHirePrompt.DependentsOnValuesArray.Add("X")
      NewHirePrompt.DependentsOnValuesArray.Add("L")
      .UIPrompts.Add(NewHirePrompt)

      aPrompt = New alteviaPrompt
      aPrompt.Desc = "Remaining Chks"
      aPrompt.Type = pbPromptType.pbUpDownNum
      aPrompt.SubType = pbPromptSubType.Int
      aPrompt.ValueType = pbPromptValueType.IntegerType
      aPrompt.DeftValue = 1
      ' The catch-up step divides the remaining annual tax by this value, so the lower bound of 1
      ' is what keeps that divisor from being zero.
      aPrompt.LowerBound = 1
      aPrompt.UpperBound = 26
      aPrompt.PromptWhen = pbPromptWhen.ValuesMatch
      aPrompt.DependentsOnPrompt = NewHirePrompt
      aPrompt.DependentsOnValuesArray = New ArrayList(1)
      aPrompt.DependentsOnValuesArray.Add(True)
      .UIPrompts.Add(aPrompt)

      'For YTD W/H
      aPrompt = New alteviaPrompt
      ' In the catch-up path this amount is subtracted from the projected annual tax before it is
      ' spread over the remaining checks.
      aPrompt.Desc = "YTD CT W/H"
      aPrompt.Type = pbPromptType.TextBoxMoney
      aPrompt.SubType = pbPromptSubType.Money
      aPrompt.ValueType = pbPromptValueType.NumberType
      aPrompt.DeftValue = 0
      aPrompt.PromptWhen = pbPromptWhen.ValuesMatch
      aPrompt.DependentsOnPrompt = NewHirePrompt
      aPrompt.DependentsOnValuesArray = New ArrayList(1)
      aPrompt.DependentsOnValuesArray.Add(True)
      .UIPrompts.Add(aPrompt)

      'For YTD Taxable Wages
      aPrompt = New alteviaPrompt
      ' A nonzero value here switches a non-new-hire from annualizing to projecting annual wages
      ' from YTD figures.
      aPrompt.Desc = "YTD Taxable Wages"
      aPrompt.Type = pbPromptType.TextBoxMoney
      aPrompt.SubType = pbPromptSubType.Money
      aPrompt.ValueType = pbPromptValueType.NumberType
      aPrompt.DeftValue = 0
      aPrompt.PromptWhen = pbPromptWhen.ValuesMatch
      aPrompt.DependentsOnPrompt = NewHirePrompt
      aPrompt.DependentsOnValuesArray = New ArrayList(1)
      aPrompt.DependentsOnValuesArray.Add(True)
      .UIPrompts.Add(aPrompt)

      'For Flat %
      aPrompt = New alteviaPrompt
      aPrompt.Desc = "Flat %"
      aPrompt.Type = pbPromptType.PercentTBox
      aPrompt.ValueType = pbPromptValueType.PercentType
      aPrompt.DeftValue = mDeftSupRate
      aPrompt.PromptWhen = pbPromptWhen.Always
      aPrompt.DependentsOnPrompt = TypeOfStatusPrompt
      aPrompt.DependentsOnValuesArray = New ArrayList(1)
      aPrompt.DependentsOnValuesArray.Add("L")
      .UIPrompts.Add(aPrompt)


      'Added W/H
      aPrompt = New alteviaPrompt
      aPrompt.Desc = "Added W/H"
      aPrompt.Type = pbPromptType.pbAddedWh
      aPrompt.ValueType = pbPromptValueType.NumberType
      aPrompt.DeftValue = 0
      .UIPrompts.Add(aPrompt)

    End With

    ' GetCreditRate walks these rows in the order added, highest first, and takes the rate of the
    ' first row whose starting amount is below the annual amount. For example, 30000 skips every
    ' row down to 27000 and gets 0.10, while 12000 or less matches no row and gets 0.
    xTable = mCreditTables.Add("A")
    newRate = xTable.Add(52500, 0, 0.0)
    newRate = xTable.Add(52000, 0, 0.01)
    newRate = xTable.Add(51500, 0, 0.02)
    newRate = xTable.Add(51000, 0, 0.03)
    newRate = xTable.Add(50500, 0, 0.04)
    newRate = xTable.Add(50000, 0, 0.05)
    newRate = xTable.Add(49500, 0, 0.06)
    newRate = xTable.Add(49000, 0, 0.07)
    newRate = xTable.Add(48500, 0, 0.08)
    newRate = xTable.Add(48000, 0, 0.09)
    newRate = xTable.Add(27000, 0, 0.1)
    newRate = xTable.Add(26500, 0, 0.11)
    newRate = xTable.Add(26000, 0, 0.12)
    newRate = xTable.Add(25500, 0, 0.13)
    newRate = xTable.Add(25000, 0, 0.14)
    newRate = xTable.Add(21500, 0, 0.15)
    newRate = xTable.Add(21000, 0, 0.2)
    newRate = xTable.Add(20500, 0, 0.25)
    newRate = xTable.Add(20000, 0, 0.3)
    newRate = xTable.Add(18500, 0, 0.35)
    newRate = xTable.Add(18000, 0, 0.4)
    newRate = xTable.Add(17500, 0, 0.45)
    newRate = xTable.Add(17000, 0, 0.5)
    newRate = xTable.Add(16500, 0, 0.55)
    newRate = xTable.Add(16000, 0, 0.6)
    newRate = xTable.Add(15500, 0, 0.65)
    newRate = xTable.Add(15000, 0, 0.7)
    newRate = xTable.Add(12000, 0, 0.75)

    ' Table B follows the same pattern: 20000 first clears the 19000 row, giving 0.75, and 80000
    ' clears 78500, giving 0.0.
    xTable = mCreditTables.Add("B")
    newRate = xTable.Add(78500, 0, 0.0)
    newRate = xTable.Add(78000, 0, 0.01)
    newRate = xTable.Add(77500, 0, 0.02)
    newRate = xTable.Add(77000, 0, 0.03)
    newRate = xTable.Add(76500, 0, 0.04)
    newRate = xTable.Add(76000, 0, 0.05)
    newRate = xTable.Add(75500, 0, 0.06)
    newRate = xTable.Add(75000, 0, 0.07)
    newRate = xTable.Add(74500, 0, 0.08)
    newRate = xTable.Add(74000, 0, 0.09)
    newRate = xTable.Add(46000, 0, 0.1)
    newRate = xTable.Add(45500, 0, 0.11)
    newRate = xTable.Add(45000, 0, 0.12)
    newRate = xTable.Add(44500, 0, 0.13)
    newRate = xTable.Add(44000, 0, 0.14)
    newRate = xTable.Add(35500, 0, 0.15)
    newRate = xTable.Add(35000, 0, 0.2)
    newRate = xTable.Add(34500, 0, 0.25)
    newRate = xTable.Add(34000, 0, 0.3)
    newRate = xTable.Add(27500, 0, 0.35)
    newRate = xTable.Add(27000, 0, 0.4)
    newRate = xTable.Add(26500, 0, 0.45)
    newRate = xTable.Add(26000, 0, 0.5)
    newRate = xTable.Add(25500, 0, 0.55)
    newRate = xTable.Add(25000, 0, 0.6)
    newRate = xTable.Add(24500, 0, 0.65)
    newRate = xTable.Add(24000, 0, 0.7)
    newRate = xTable.Add(19000, 0, 0.75)

    ' For Table C, 45000 first clears the 41500 row, so the credit rate is 0.15.
    xTable = mCreditTables.Add("C")
    newRate = xTable.Add(100500, 0, 0.0)
    newRate = xTable.Add(100000, 0, 0.01)
    newRate = xTable.Add(99500, 0, 0.02)
    newRate = xTable.Add(99000, 0, 0.03)
    newRate = xTable.Add(98500, 0, 0.04)
    newRate = xTable.Add(98000, 0, 0.05)
    newRate = xTable.Add(97500, 0, 0.06)
    newRate = xTable.Add(97000, 0, 0.07)
    newRate = xTable.Add(96500, 0, 0.08)
    newRate = xTable.Add(96000, 0, 0.09)
    newRate = xTable.Add(52000, 0, 0.1)
    newRate = xTable.Add(51500, 0, 0.11)
    newRate = xTable.Add(51000, 0, 0.12)
    newRate = xTable.Add(50500, 0, 0.13)
    newRate = xTable.Add(50000, 0, 0.14)
    newRate = xTable.Add(41500, 0, 0.15)
    newRate = xTable.Add(41000, 0, 0.2)
    newRate = xTable.Add(40500, 0, 0.25)
    newRate = xTable.Add(40000, 0, 0.3)
    newRate = xTable.Add(33500, 0, 0.35)
    newRate = xTable.Add(33000, 0, 0.4)
    newRate = xTable.Add(32500, 0, 0.45)
    newRate = xTable.Add(32000, 0, 0.5)
    newRate = xTable.Add(31500, 0, 0.55)
    newRate = xTable.Add(31000, 0, 0.6)
    newRate = xTable.Add(30500, 0, 0.65)
    newRate = xTable.Add(30000, 0, 0.7)
    newRate = xTable.Add(24000, 0, 0.75)

    ' A comparison is strictly greater-than, so an amount exactly equal to a start such as 56500
    ' falls to the next row, giving 0.01.
    xTable = mCreditTables.Add("F")
    newRate = xTable.Add(56500, 0, 0.0)
    newRate = xTable.Add(56000, 0, 0.01)
    newRate = xTable.Add(55500, 0, 0.02)
    newRate = xTable.Add(55000, 0, 0.03)
    newRate = xTable.Add(54500, 0, 0.04)
    newRate = xTable.Add(54000, 0, 0.05)
    newRate = xTable.Add(53500, 0, 0.06)
    newRate = xTable.Add(53000, 0, 0.07)
    newRate = xTable.Add(52500, 0, 0.08)
    newRate = xTable.Add(52000, 0, 0.09)
    newRate = xTable.Add(29100, 0, 0.1)
    newRate = xTable.Add(28600, 0, 0.11)
    newRate = xTable.Add(28100, 0, 0.12)
    newRate = xTable.Add(27600, 0, 0.13)
    newRate = xTable.Add(27100, 0, 0.14)
    newRate = xTable.Add(23200, 0, 0.15)
    newRate = xTable.Add(22700, 0, 0.2)
    newRate = xTable.Add(22200, 0, 0.25)
    newRate = xTable.Add(21700, 0, 0.3)
    newRate = xTable.Add(19800, 0, 0.35)
    newRate = xTable.Add(19300, 0, 0.4)
    newRate = xTable.Add(18800, 0, 0.45)
    newRate = xTable.Add(18300, 0, 0.5)
    newRate = xTable.Add(17800, 0, 0.55)
    newRate = xTable.Add(17300, 0, 0.6)
    newRate = xTable.Add(16800, 0, 0.65)
    newRate = xTable.Add(16300, 0, 0.7)
    newRate = xTable.Add(13000, 0, 0.75)

  End Sub

  Private Shared Sub InitOtherTaxes()

  End Sub

  Friend Sub New(ByVal IsDemo As Boolean)
    mIsDemo = IsDemo
    ' "F" is one of the pick-list codes added in InitWH.
    mDemoStatus = "F"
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

    ' Called only after every base field above has been assigned from the shared values.
    Call InitEmpTaxes()
    Call InitEmperTaxes()
  End Sub

  ''' <summary>
  ''' Gives the per-check withholding for one employee tax. It reads earnings through
  ''' mEarningsWrapper, the status through the pick list and extra inputs through PromptValues. It
  ''' combines the exemption, credit, phase-out and recapture helpers with MyBase.TaxCalc, leaving
  ''' the result in TheTax.Tax and restoring TheTax.TaxableEarnings to its original value.
  ''' </summary>
  Protected Overrides Sub CalcEmployeeWHTax(ByVal TheTax As alteviaTax)
    ' With the description flag set, all the work, including the result, comes from the logging
    ' version.
    If mDescCalc Then Call CalcEmployeeWHTaxDesc(TheTax) : Exit Sub

    Dim factor As Double = 0.0
    Dim Exemption As Double
    Dim TaxableEarnings As Double
    Dim WasNegative As Boolean
    Dim phaseOut As Double = 0.0
    Dim revapture As Double = 0.0
    Dim OrgTaxables As Double = 0.0
    Dim BeenHiredBf As Boolean
    Dim YTD_Wages As Double = 0.0
    Dim YTD_WH As Double = 0.0
    Dim YTD_Taxables As Integer = 0.0
    Dim prPair As alteviaCodeDescPair
    With TheTax
      .CalcDesc.Clear()
      ' A locked tax keeps its existing Tax value; only CalcDesc has been cleared.
      If .Locked Then Exit Sub
      .TaxableEarnings = mEarningsWrapper.TaxableEarnings(mTaxObjId, pbExclude.SUTAWageExcl, .SelectedDefinition.PreTaxRec)

      ' TaxableEarnings is later overwritten with annual and adjusted figures, so the signed
      ' per-period value is kept here and put back near the end.
      OrgTaxables = .TaxableEarnings
      ' The tax is computed on the magnitude and negated again once the status-based part is done.
      If .TaxableEarnings < 0 Then WasNegative = True : .TaxableEarnings = -1 * .TaxableEarnings

      prPair = .TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)

      Select Case prPair.Code
        Case "X"
          .Tax = 0.0

        Case "L"
          ' The flat rate applies to the per-period amount directly, with no annualizing,
          ' exemption or credits.
          .Tax = .TaxableEarnings * .OverRideRate

        Case Else
          ' When prompt 1 is True the annual tax is de-annualized. When it is False and YTD
          ' wages are given, the remaining-check catch-up below is used.
          BeenHiredBf = CBool(.PromptValues(1)) 'New hire
          ' The local variable keeps the per-period amount for the YTD projection below.
          TaxableEarnings = .TaxableEarnings
          .TaxableEarnings = Me.Annualize(.TaxableEarnings)

          If BeenHiredBf = False Then
            ' Despite its name, this Integer holds the remaining-checks count and later divides
            ' the catch-up amount.
            YTD_Taxables = CInt(.PromptValues(2)) 'RemainChecks
            YTD_WH = CDbl(.PromptValues(3)) 'YTD_WH 
            YTD_Wages = CDbl(.PromptValues(4)) 'YTD_Wages 
            ' A nonzero YTD wage figure counts as True here. The projection replaces the
            ' annualized value: 10 remaining checks × 2000 + 40000 YTD wages = 60000.
            If YTD_Wages Then .TaxableEarnings = YTD_Taxables * TaxableEarnings + YTD_Wages
          End If

          Select Case prPair.Code
            ' The exemption examples use annual amounts. Under A, 20000 keeps all 12 steps for
            ' 12000, 30000 gets 6000 and anything above 35000 gets 0.
            Case "A" : Exemption = FigureExemption("A", .TaxableEarnings, 12, 35000)
            Case "B" : Exemption = FigureExemption("B", .TaxableEarnings, 19, 56000)
            Case "C" : Exemption = FigureExemption("C", .TaxableEarnings, 24, 71000)
            Case "D" : Exemption = 0.0 'Not applicable
            Case "F" : Exemption = FigureExemption("F", .TaxableEarnings, 13, 38000)
          End Select

          ' All three helpers take the annual figure before the exemption is removed; moving them
          ' after the subtraction would change their results. Under A, 30000 gives a credit rate
          ' of 0.10 and no phase-out or recapture.
          factor = GetCreditRate(prPair.Code, .TaxableEarnings)
          phaseOut = FigurePhaseOut(prPair.Code, .TaxableEarnings)
          revapture = FigureRecapture(prPair.Code, .TaxableEarnings)

          ' Under A, 30000 less a 6000 exemption leaves 24000 for the base graduated calculation;
          ' the Max call keeps the figure from going below zero.
          .TaxableEarnings -= Exemption 'This will be the adjusted gross
          .TaxableEarnings = System.Math.Max(0.0, .TaxableEarnings)

      End Select

      Select Case prPair.Code
        Case "X", "L"
        Case Else
          ' The base calculation works on TheTax with its reduced TaxableEarnings and sets .Tax,
          ' which the following lines adjust.
          Call MyBase.TaxCalc(TheTax)

          ' Phase-out and recapture are added before the credit is applied, so the credit also
          ' reduces them. A base tax of 1000, a phase-out of 20 and a factor of 0.1 give 1020 ×
          ' 0.9 = 918.
          .Tax += phaseOut
          .Tax += revapture
          .Tax *= (1.0 - factor)

          ' With no YTD wages the earnings were annualized above, so the tax is de-annualized.
          If BeenHiredBf = True OrElse YTD_Wages = 0 Then
            .Tax = DeAnnualize(.Tax)
          Else
            ' For example, an annual tax of 3000, YTD W/H of 1800 and 10 remaining checks give
            ' 120.00 per check.
            .Tax -= YTD_WH
            ' The divisor comes from the Remaining Chks prompt (1 to 26, default 1). If YTD W/H
            ' exceeds the annual tax, the per-check amount comes out negative.
            .Tax = .Tax / YTD_Taxables
            .Tax = Math.Round(.Tax, 2, MidpointRounding.AwayFromZero)
          End If

          ' Puts back the signed per-period earnings that were replaced by the annual and adjusted
          ' figures.
          .TaxableEarnings = OrgTaxables
      End Select

      If WasNegative Then .Tax = -1 * .Tax
      ' AddedTax and the flat tax are added after the sign is restored, so neither one is negated.
      .Tax = .Tax + .AddedTax

      'Now there can also be a flat tax in another state, that is added on
      .AddedFlatTax = mEarningsWrapper.GetFlatTax(mTaxObjId)
      .Tax = .Tax + .AddedFlatTax

      ' Rounding comes last, so it covers the added and flat amounts too.
      If .WholeDollarRound Then .Tax = System.Math.Round(.Tax, 0, MidpointRounding.AwayFromZero)

    End With

  End Sub

  ''' <summary>
  ''' Steps WorkMax down by 1000 from its starting value up to Limit times and adds 1000 per step
  ''' until Amt is above WorkMax. For F, 37000 passes 38000 and 37000 and then stops at 36000,
  ''' giving 2000. The result is at most Limit × 1000 and is 0 when Amt is above the starting
  ''' WorkMax.
  ''' </summary>
  Private Function FigureExemption(ByVal Code As String, ByVal Amt As Double, ByVal Limit As Integer, ByVal WorkMax As Double) As Double
    Dim step1 As Double = 0.0, i As Integer

    For i = Limit To 1 Step -1
      If Amt > WorkMax Then Exit For
      WorkMax -= 1000
      step1 += 1000

    Next

    Return step1
  End Function

  ''' <summary>
  ''' For any code other than D, the table found under Code supplies the rate, and the rate stays 0
  ''' when no row's starting amount is below Amt.
  ''' </summary>
  Private Function GetCreditRate(ByVal Code As String, ByVal Amt As Double) As Double
    If Code = "D" Then Return 0.0

    Dim aTable As alteviaTaxTable
    Dim rate As Double
    aTable = mCreditTables(Code)

    For Each aRow As alteviaTaxBracket In aTable
      If Amt > aRow.StartingAmt Then rate = aRow.TaxRate : Exit For
    Next

    Return rate
  End Function

  ''' <summary>
  ''' Adds Step1 for each Incr, or part of one, that Amt reaches above BaseAmt. Under A, 55000 is
  ''' past 50250 and 52750, so the result is 40. The base stops advancing once it passes
  ''' AboveBase, which caps A and F at 10 steps (200), B at 10 (320) and C at 10 (400).
  ''' </summary>
  Private Function FigurePhaseOut(ByVal Code As String, ByVal Amt As Double) As Double
    Dim BaseAmt As Double, AboveBase As Double, Incr As Double, Step1 As Double
    Select Case Code
      Case "A", "D"
        BaseAmt = 50250
        AboveBase = 72750
        Incr = 2500
        Step1 = 20

      Case "B"
        BaseAmt = 78500
        AboveBase = 114500
        Incr = 4000
        Step1 = 32

      Case "C"
        BaseAmt = 100500
        AboveBase = 145500
        Incr = 5000
        Step1 = 40

      Case "F"
        BaseAmt = 56500
        AboveBase = 101500
        Incr = 5000
        Step1 = 20

    End Select

    Dim Total As Double

    ' The test is made before BaseAmt advances. Under F, 60000 passes 56500 once, the base moves
    ' to 61500 and the loop ends, so the result is 20.
    Do While Amt > BaseAmt
      If BaseAmt > AboveBase Then Exit Do
      BaseAmt += Incr
      Total += Step1
    Loop

    Return Total
  End Function

  ''' <summary>
  ''' Adds Step1 for each Incr, or part of one, that Amt is above BaseAmt, capped at AboveBase.
  ''' Under A, 212000 is 2.4 increments over 200000, which rounds up to 3 and gives 225; the 2250
  ''' cap is reached just above 345000.
  ''' </summary>
  Private Function FigureRecapture(ByVal Code As String, ByVal Amt As Double) As Double
    Dim BaseAmt As Double, AboveBase As Double, Incr As Double, Step1 As Double
    Select Case Code
      Case "A", "D", "F"
        BaseAmt = 200000
        AboveBase = 2250
        Incr = 5000
        Step1 = 75

      Case "B"
        BaseAmt = 320000
        AboveBase = 3600
        Incr = 8000
        Step1 = 120

      Case "C"
        BaseAmt = 400000
        AboveBase = 4500
        Incr = 10000
        Step1 = 150
    End Select

    ' Amounts at or below BaseAmt return 0. An amount exactly at BaseAmt + Incr gives one step.
    If Amt <= BaseAmt Then Return 0.0

    Dim over As Double
    Dim whole As Double
    over = (Amt - BaseAmt) / Incr

    ' Truncating and then adding 1 for any remainder rounds a positive quotient up, so 2.4 becomes
    ' 3 while an exact 2.0 stays 2.
    whole = System.Math.Truncate(over)
    If over > whole Then whole += 1

    over = whole
    over *= Step1

    If over > AboveBase Then over = AboveBase

    Return over
  End Function

  ''' <summary>
  ''' Runs the same arithmetic as CalcEmployeeWHTax and adds one CalcDesc line per step. The
  ''' earnings and flat-tax calls also receive CalcDesc so they can log their own parts.
  ''' </summary>
  Protected Overrides Sub CalcEmployeeWHTaxDesc(ByVal TheTax As alteviaTax)
    Dim desc As String = ""

    Dim OrgTaxables As Double
    Dim factor As Double = 0.0
    Dim Exemption As Double
    Dim TaxableEarnings As Double
    Dim AnnualTaxableEarnings As Double
    Dim WasNegative As Boolean
    Dim phaseOut As Double = 0.0
    Dim revapture As Double = 0.0
    Dim BeenHiredBf As Boolean
    Dim YTD_Wages As Double = 0.0
    Dim YTD_WH As Double = 0.0
    Dim YTD_Taxables As Integer = 0.0
    Dim prPair As alteviaCodeDescPair
    With TheTax
      .CalcDesc.Clear()

      If .Locked Then
        desc = $"Tax is locked at {.Tax:C}"
        .CalcDesc.Add(desc)
        Exit Sub
      End If

      ' The header line is added before any amounts, after a locked tax has already returned with
      ' its own single line.
      desc = $"**{mTaxObjName}: {.TaxDescription.LongName}"
      .CalcDesc.Add(desc)
      If .Locked Then
        desc = $"Tax is locked at {.Tax:C}"
        .CalcDesc.Add(desc)
        Exit Sub
      End If
      .TaxableEarnings = mEarningsWrapper.TaxableEarnings(mTaxObjId, pbExclude.SUTAWageExcl, .SelectedDefinition.PreTaxRec, .CalcDesc)

      OrgTaxables = .TaxableEarnings
      ' Besides flipping the sign, this adds a note to the log; the sign is restored after the
      ' status-based part.
      If .TaxableEarnings < 0 Then WasNegative = True : .TaxableEarnings = -1 * .TaxableEarnings : desc = "Taxable earnings is negative, reversing sign" : .CalcDesc.Add(desc)

      prPair = .TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)

      Select Case prPair.Code
        Case "X"
          desc = "Employee us exempt; computed tax is $0.00"
          .CalcDesc.Add(desc)
          .Tax = 0.0

        Case "L"
          .Tax = .TaxableEarnings * .OverRideRate
          desc = $"Flat rate calculation; {.TaxableEarnings:C} * {.OverRideRate:F} = {.Tax:C}"
          .CalcDesc.Add(desc)

        Case Else
          BeenHiredBf = CBool(.PromptValues(1)) 'New hire

          TaxableEarnings = .TaxableEarnings
          AnnualTaxableEarnings = .TaxableEarnings
          .TaxableEarnings = Me.Annualize(.TaxableEarnings)

          ' The annualizing line is logged only when the pay-period factor is not 1, because
          ' otherwise the two amounts are the same.
          If BeenHiredBf = True Then
            If mPayPeriodMgr.AnnualizationFactor <> 1 Then
              desc = $"{TaxableEarnings:C} annualized is {.TaxableEarnings:C}"
              .CalcDesc.Add(desc)
            End If
          Else
            YTD_Taxables = CInt(.PromptValues(2)) 'RemainChecks
            YTD_WH = CDbl(.PromptValues(3)) 'YTD_WH 
            YTD_Wages = CDbl(.PromptValues(4)) 'YTD_Wages 
            If YTD_Wages = 0 Then
              If mPayPeriodMgr.AnnualizationFactor <> 1 Then
                desc = $"{TaxableEarnings:C} annualized is {.TaxableEarnings:C}"
                .CalcDesc.Add(desc)
              End If
            Else
              ' Uses the same projection as the plain calculation, remaining checks × per-period
              ' amount + YTD wages, and logs the formula.
              .TaxableEarnings = YTD_Taxables * TaxableEarnings + YTD_Wages
              desc = $"YTD Earnings not zero, computing anual wages as ({YTD_Taxables:N} * {TaxableEarnings:F}) + {YTD_Wages:F} = {.TaxableEarnings:C}"
              .CalcDesc.Add(desc)
            End If
          End If

          Select Case prPair.Code
            Case "A" : Exemption = FigureExemption("A", .TaxableEarnings, 12, 35000)
            Case "B" : Exemption = FigureExemption("B", .TaxableEarnings, 19, 56000)
            Case "C" : Exemption = FigureExemption("C", .TaxableEarnings, 24, 71000)
            Case "D" : Exemption = 0.0 'Not applicable
            Case "F" : Exemption = FigureExemption("F", .TaxableEarnings, 13, 38000)
          End Select


          factor = GetCreditRate(prPair.Code, .TaxableEarnings)
          phaseOut = FigurePhaseOut(prPair.Code, .TaxableEarnings)
          revapture = FigureRecapture(prPair.Code, .TaxableEarnings)

          ' The local variable now holds the annual amount before the exemption, for the log line
          ' below.
          TaxableEarnings = .TaxableEarnings 'Used in the description
          .TaxableEarnings -= Exemption 'This will be the adjusted gross
          .TaxableEarnings = System.Math.Max(0.0, .TaxableEarnings)
          If Exemption = 0 Then
            desc = $"Table A Exemption for status '{prPair.Code}' is $0.00"
          Else
            desc = $"{TaxableEarnings:C} less 'Table A Exemption' for status '{prPair.Code}' of {Exemption:C} is {.TaxableEarnings:C}"
          End If
          .CalcDesc.Add(desc)
      End Select

      Select Case prPair.Code
        Case "X", "L"
        Case Else
          ' From here on, the local TaxableEarnings carries the running tax amount so that each
          ' log line can show a before and after value.
          Call MyBase.TaxCalcDesc(TheTax)
          TaxableEarnings = .Tax
          If phaseOut > 0.0 Then .Tax += phaseOut : desc = $"{TaxableEarnings:C} plus 'Table D - 3% Phase Out' of {phaseOut:C} is {.Tax:C}" : .CalcDesc.Add(desc) : TaxableEarnings = .Tax
          If revapture > 0.0 Then .Tax += revapture : desc = $"{TaxableEarnings:C} plus 'Table E - Additional Recapture Amount' of {revapture:C} is {.Tax:C}" : .CalcDesc.Add(desc) : TaxableEarnings = .Tax
          ' The credit multiplies the sum of base tax, phase-out and recapture, matching the order
          ' used in CalcEmployeeWHTax.
          .Tax *= (1.0 - factor)

          If factor = 0 Then
            desc = $"'Table B Credits' for status '{prPair.Code}' is 0.0%"
          Else
            desc = $"{TaxableEarnings:C} less 'Table B Credits' for status '{prPair.Code}' of {factor * 100:F}% is {.Tax:C}"
          End If
          .CalcDesc.Add(desc)
          TaxableEarnings = .Tax

          If BeenHiredBf = True OrElse YTD_Wages = 0 Then
            desc = "New hire or no YTD wages; no catch-up calculation needed."
            .CalcDesc.Add(desc)
            .Tax = DeAnnualize(.Tax)

            If mPayPeriodMgr.AnnualizationFactor <> 1 Then
              desc = $"{TaxableEarnings:C} de-annualized is {.Tax:C}"
              .CalcDesc.Add(desc)
            End If

          Else
            .Tax -= YTD_WH
            desc = $"Tax of {TaxableEarnings:C} less YTD W/H of {YTD_WH:C} is {.Tax:C}"
            .CalcDesc.Add(desc)

            TaxableEarnings = .Tax
            ' Divides and rounds in one step, which gives the same result as the two-line version
            ' in CalcEmployeeWHTax.
            .Tax = Math.Round(.Tax / YTD_Taxables, 2, MidpointRounding.AwayFromZero)
            desc = $"{TaxableEarnings:C} spread over {YTD_Taxables:N} checks is {.Tax:C}"
            .CalcDesc.Add(desc)
          End If

          .TaxableEarnings = OrgTaxables
      End Select

      If WasNegative Then .Tax = -1 * .Tax

      TaxableEarnings = .Tax
      ' Here the flat tax is added before AddedTax, the reverse of the plain method; the total is
      ' the same, only the order of the log lines differs.
      .AddedFlatTax = mEarningsWrapper.GetFlatTax(mTaxObjId, .CalcDesc)
      .Tax += .AddedFlatTax
      ' A nonzero flat tax counts as True, so a log line is written only when one was applied.
      If .AddedFlatTax Then
        desc = $"{TaxableEarnings:C} plus separate flat tax of {.AddedFlatTax:C} is {.Tax:C}"
        .CalcDesc.Add(desc)
      End If

      TaxableEarnings = .Tax
      .Tax += .AddedTax
      ' As with the flat tax, a line is logged only for a nonzero added amount.
      If .AddedTax Then
        desc = $"{TaxableEarnings:C} plus added W/H of {.AddedTax:C} is {.Tax:C}"
        .CalcDesc.Add(desc)
      End If

      If .WholeDollarRound Then
        .Tax = System.Math.Round(.Tax, 0, MidpointRounding.AwayFromZero)
        desc = $"Whole dollar rounding requested, tax is {.Tax:C}"
        .CalcDesc.Add(desc)
      End If

    End With

  End Sub

End Class
