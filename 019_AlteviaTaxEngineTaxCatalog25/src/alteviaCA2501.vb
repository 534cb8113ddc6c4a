Option Compare Text
Imports Altevia.TaxEngine.TaxObjects

''' <summary>
''' Holds the California withholding and SDI settings. The shared members are built once, and the
''' Friend constructor copies them into each instance.
''' </summary>
Public NotInheritable Class alteviaCA2501
  Inherits alteviaTaxObject

  Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId      ' must match XX in ClassXX
  Private Shared mTaxObjName As String
  Private Shared mEffectiveDate As Date
  Private Shared mImplementationDate As Date
  Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
  ''' <summary>
  ''' Nothing in this class adds to mEmperTaxDecs, so it stays empty.
  ''' </summary>
  Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
  Private Shared mDeftSupRate As Double
  Private Shared mBonusRate As Double
  Private Shared mBonusRateTip As String
  Private Shared mTaxGuideLink As String
  Private Shared mTaxGuideName As String
  Private Shared mW4Name As String
  Private Shared mW4Link As String

  'CONSTANTS

  Private Const mSdiRate As Double = 0.012
  ''' <summary>
  ''' This is the single standard deduction. The Married and Head-of-Household pick-list entries
  ''' use 11080, which is 2 × 5540 typed as a literal, so they do not follow a change here.
  ''' </summary>
  Private Const mCAStDed As Double = 5540
  Private Const mCAAddedAllow As Double = 1000
  Private Const mCACredit As Double = 163.9
  ''' <summary>
  ''' These are annualized earnings limits for the low-income check. The married amount is twice
  ''' the single one: 2 × 18368 = 36736.
  ''' </summary>
  Private Const mCALowIncomeAmtS As Double = 18368
  Private Const mCALowIncomeAmtM As Double = 36736


  '***********************************************************************
  '*  Module:  Shared
  '*
  '*  Type:    Constructor
  '*
  '*  Purpose: Executes once before the first use of this
  '*           class to initialize shared members.
  '*
  '*  Input:   nothing
  '*
  '*  Output:  nothing
  '*
  '*  Revised:
  '*
  '*******************************************f****************************
  Shared Sub New()

    ' The runtime runs the shared constructor once, before first use, so every instance shares
    ' the tables Init builds.
    Init()

  End Sub
  '***********************************************************************
  '*  Module:  Init
  '*
  '*  Type:    Shared Sub
  '*
  '*  Purpose: Initialize shared properties.
  '*
  '*  Input:   nothing
  '*
  '*  Output:  nothing
  '*
  '*  Revised:
  '*
  '*******************************************f****************************
  Private Shared Sub Init()

    mTaxObjId = pbInterfaces2.pbTaxObjId.CA2501
    mTaxObjName = "California"
    mEffectiveDate = ChangeDate("1-1-2025")
    mImplementationDate = ChangeDate("1-1-2025")

    mDeftSupRate = 0.066 'top bracket rate

    mBonusRate = 0.1023
    mBonusRateTip = "Use 10.23% for stock options, bonuses etc."
    mTaxGuideLink = "https://edd.ca.gov/siteassets/files/pdf_pub_ctr/25methb.pdf"
    mTaxGuideName = "DE-44"
    mW4Name = "DE-4"
    mW4Link = "http://www.edd.ca.gov/pdf_pub_ctr/de4.pdf"

    ' InitWH runs before InitOtherTaxes, so W/H is the first description in mEmpTaxDecs and SDI
    ' follows it.
    InitWH()
    InitOtherTaxes()

  End Sub

  '***********************************************************************
  '*  Module:  InitWH
  '*
  '*  Type:    Shared Sub
  '*
  '*  Purpose: Initialize shared WH tax objects.
  '*
  '*  Input:   nothing
  '*
  '*  Output:  nothing
  '*
  '*  Revised:
  '*
  '*******************************************f****************************
  Private Shared Sub InitWH()

    Dim TheTaxDefinition As New alteviaTaxDefinition
    Dim aTable As alteviaTaxTable
    Dim TheTaxDesc As TaxObjects.alteviaTaxDescription
    Dim aPick As alteviaPickList
    Dim aStatusPrompt As alteviaPrompt
    Dim aPrompt As alteviaPrompt

    'there is only one tax definition
    With TheTaxDefinition
      .TaxRateType = pbInterfaces2.pbTaxRateType.StatePctTable
      .Name = "W/H"
      .ReqWholeDollarRound = False
      .DeftRate = mDeftSupRate
      ' The recognizer starts from its constructor setting, and only the plan types listed here
      ' are switched.
      .PreTaxRec = New alteviaPreTaxRecognizer(True)
      .PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.PNI) = False    'no switches for this
      .PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.PS) = True
      .PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.PT6) = True
      ' Each row holds a lower bound, the tax at that bound and the rate above it, listed from
      ' the highest bound down to 0. Example: 10756 × 1.1% = 118.32, and 118.32 + (25499 −
      ' 10756) × 2.2% = 442.67, the base of the next row.
      aTable = .TaxTables.Add(pbInterfaces2.TblLookup.S)
      aTable.Add(1000000, 114834.25, 0.1463)
      aTable.Add(721314, 77128.03, 0.1353)
      aTable.Add(432787, 41264.12, 0.1243)
      aTable.Add(360659, 33092.02, 0.1133)
      aTable.Add(70606, 3419.6, 0.1023)
      aTable.Add(55866, 2122.48, 0.088)
      aTable.Add(40245, 1091.49, 0.066)
      aTable.Add(25499, 442.67, 0.044)
      aTable.Add(10756, 118.32, 0.022)
      aTable.Add(0, 0.0, 0.011)

      ' Same layout as the single table: 21512 × 1.1% = 236.63 is the base of the 2.2% row.
      aTable = .TaxTables.Add(pbInterfaces2.TblLookup.M)
      aTable.Add(1442628, 159124.94, 0.1463)
      aTable.Add(1000000, 99237.37, 0.1353)
      aTable.Add(865574, 82528.22, 0.1243)
      aTable.Add(721318, 66184.02, 0.1133)
      aTable.Add(141212, 6839.18, 0.1023)
      aTable.Add(111732, 4244.94, 0.088)
      aTable.Add(80490, 2182.97, 0.066)
      aTable.Add(50998, 885.32, 0.044)
      aTable.Add(21512, 236.63, 0.022)
      aTable.Add(0, 0.0, 0.011)

      ' Same layout for head of household: 21527 × 1.1% = 236.8.
      aTable = .TaxTables.Add(pbInterfaces2.TblLookup.H)
      aTable.Add(1000000, 106669.7, 0.1463)
      aTable.Add(980987, 104097.24, 0.1353)
      aTable.Add(588593, 55322.67, 0.1243)
      aTable.Add(490493, 44207.94, 0.1133)
      aTable.Add(96107, 3862.25, 0.1023)
      aTable.Add(81364, 2564.87, 0.088)
      aTable.Add(65744, 1533.95, 0.066)
      aTable.Add(51000, 885.21, 0.044)
      aTable.Add(21527, 236.8, 0.022)
      aTable.Add(0, 0.0, 0.011)

    End With
    '-----
    TheTaxDesc = New alteviaTaxDescription
    With TheTaxDesc   ' With is Great!
      ' CheckLowIncomeExemption subtracts the W1 exclusion from earnings, so it relies on this
      ' code.
      .ExcludeCode = pbInterfaces2.pbExclude.W1
      .ShortName = "W/H"
      mEmpTaxDecs.Add(TheTaxDesc)
      .LongName = "Withholding Tax"
      .TaxDefinitions = New alteviaTaxDefinitions
      .TaxType = pbInterfaces2.pbTaxType.W2withhold
      .TaxDefinitions.Add(TheTaxDefinition)

      aPick = New alteviaPickList
      With aPick
        ' The third value is the deduction StandardExemption subtracts: 5540 single, 11080
        ' married or head of household. Flat and exempt carry 0, so their earnings pass through
        ' unchanged.
        .Add("S", "Single", mCAStDed, "S")
        .Add("M", "Married", 11080, "M")
        .Add("H", "Head-of-Household", 11080, "H")
        .Add("L", "L-Flat %", 0, "L")
        .Add("X", "Exempt", 0, "X")
      End With

      ' The status prompt is added first. StandardExemption and the low-income check reach it
      ' through MaritalIndex.
      aStatusPrompt = New alteviaPrompt
      With aStatusPrompt
        .PickList = aPick
        .Desc = "Status"
        .Type = pbInterfaces2.pbPromptType.PickList
        .ValueType = pbInterfaces2.pbPromptValueType.String
        .DeftValue = "M"
      End With
      .UIPrompts.Add(aStatusPrompt)

      ' This is the second prompt added. StandardExemption and CheckLowIncomeExemption read
      ' PromptValues(1) as the allowance count, so new prompts belong after this one.
      aPrompt = New alteviaPrompt
      With aPrompt
        .Desc = "Per Allows"
        .Type = pbInterfaces2.pbPromptType.pbAllowance
        .SubType = pbInterfaces2.pbPromptSubType.Dollar
        .ValueType = pbInterfaces2.pbPromptValueType.Double
        .AssocValue = mCACredit
        .PromptWhen = pbInterfaces2.pbPromptWhen.SupOnly
        .DependentsOnPrompt = aStatusPrompt
        ' These codes are tied to the X and L statuses and must match the pick-list codes.
        .DependentsOnValuesArray = New Collections.ArrayList(2)
        .DependentsOnValuesArray.Add("X")
        .DependentsOnValuesArray.Add("L")
      End With
      .UIPrompts.Add(aPrompt)

      aPrompt = New alteviaPrompt
      With aPrompt
        .Desc = "Added Allows"
        .Type = pbInterfaces2.pbPromptType.pbAllowance
        .SubType = pbInterfaces2.pbPromptSubType.Supplement
        .ValueType = pbInterfaces2.pbPromptValueType.Double
        .AssocValue = mCAAddedAllow
        .PromptWhen = pbInterfaces2.pbPromptWhen.SupOnly
        .DependentsOnPrompt = aStatusPrompt
        .DependentsOnValuesArray = New Collections.ArrayList(2)
        .DependentsOnValuesArray.Add("X")
        .DependentsOnValuesArray.Add("L")
      End With
      .UIPrompts.Add(aPrompt)

      aPrompt = New alteviaPrompt
      With aPrompt
        .Desc = "Flat %"
        .Type = pbInterfaces2.pbPromptType.Percentage
        .ValueType = pbInterfaces2.pbPromptValueType.Percentage
        ' mDeftSupRate is both this default and the definition's DeftRate, so changing it moves
        ' both.
        .DeftValue = mDeftSupRate
        .PromptWhen = pbInterfaces2.pbPromptWhen.SupReq
        .DependentsOnPrompt = aStatusPrompt
        .DependentsOnValuesArray = New Collections.ArrayList(1)
        .DependentsOnValuesArray.Add("L")
      End With
      .UIPrompts.Add(aPrompt)

      aPrompt = New alteviaPrompt
      With aPrompt
        .Desc = "Added W/H"
        .Type = pbInterfaces2.pbPromptType.AdditionalTax
        .ValueType = pbInterfaces2.pbPromptValueType.DeftRate
        .DeftValue = 0
      End With
      .UIPrompts.Add(aPrompt)

    End With
    '-----
  End Sub

  '***********************************************************************
  '*  Module:  InitOtherTaxes
  '*
  '*  Type:    Shared Sub
  '*
  '*  Purpose: Initializes Non-WH tax objects for this tax catalog.
  '*
  '*  Input:   Nothing
  '*
  '*  Output:  Nothing
  '*
  '*  Revised: 
  '*
  '*******************************************f****************************
  Private Shared Sub InitOtherTaxes()

    Dim TheTaxDefinition As alteviaTaxDefinition
    Dim aTable As alteviaTaxTable
    Dim TheTaxDesc As TaxObjects.alteviaTaxDescription
    Dim theEmpTaxPrompt As alteviaPrompt

    '**************
    'State Disability Insurance
    '**************

    TheTaxDefinition = New alteviaTaxDefinition
    With TheTaxDefinition
      .Name = "SDI"
      .PreTaxRec = New alteviaPreTaxRecognizer(False)
      .PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.PNCPP) = True
      .PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.PS) = True
      .PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.PT6) = True
      .TaxRateType = pbInterfaces2.pbTaxRateType.pbFlatRateTax
      aTable = .TaxTables.Add(pbInterfaces2.TblLookup.SDI)
      ' There is one row from 0 and no cap row, so every SDI wage dollar is taxed at mSdiRate:
      ' 1000 × 1.2% = 12.
      aTable.Add(0, 0, mSdiRate)
    End With

    TheTaxDesc = New alteviaTaxDescription
    With TheTaxDesc
      .ExcludeCode = pbInterfaces2.pbExclude.StLocal1
      .ShortName = "SDI"
      .LongName = "Disability Insurance"
      .TaxDefinitions = New alteviaTaxDefinitions
      .TaxDefinitions.Add(TheTaxDefinition)
      .TaxType = pbInterfaces2.pbTaxType.Social
      theEmpTaxPrompt = New alteviaPrompt
      theEmpTaxPrompt.Desc = "SDI %"
      theEmpTaxPrompt.Type = pbInterfaces2.pbPromptType.RateDetail
      theEmpTaxPrompt.ValueType = pbInterfaces2.pbPromptValueType.Double
      ' This is the same constant as the table rate, so the prompt default and the table stay
      ' equal.
      theEmpTaxPrompt.DeftValue = mSdiRate
      .UIPrompts.Add(theEmpTaxPrompt)
    End With
    'Empoyee Tax Desc.
    mEmpTaxDecs.Add(TheTaxDesc)  'paid by EMPLOYEE

  End Sub

  ''' <summary>
  ''' Copies the shared settings into the base fields, then builds the employee and employer
  ''' taxes.
  ''' </summary>
  Friend Sub New(ByVal IsDemo As Boolean)  ' no public constructors in Class 

    mIsDemo = IsDemo

    mDemoStatus = "S"   'full status set

    MyBase.mImplementationDate = alteviaCA2501.mImplementationDate
    MyBase.mTaxObjId = alteviaCA2501.mTaxObjId
    MyBase.mTaxObjName = alteviaCA2501.mTaxObjName
    MyBase.mEffectiveDate = alteviaCA2501.mEffectiveDate
    MyBase.mEmpTaxDecs = alteviaCA2501.mEmpTaxDecs
    MyBase.mEmperTaxDecs = alteviaCA2501.mEmperTaxDecs
    MyBase.mDeftSupRate = alteviaCA2501.mDeftSupRate
    MyBase.mBonusRate = alteviaCA2501.mBonusRate
    MyBase.mBonusRateTip = alteviaCA2501.mBonusRateTip

    ' Only this class sets the flag; the CO class leaves it at the base value.
    mHasLowIncomeExemption = True


    MyBase.mW4Name = alteviaCA2501.mW4Name
    MyBase.mW4Link = alteviaCA2501.mW4Link

    MyBase.mTaxGuideName = alteviaCA2501.mTaxGuideName
    MyBase.mTaxGuideLink = alteviaCA2501.mTaxGuideLink

    ' These calls run only after every base field is set, so keep new assignments above them.
    InitEmpTaxes()
    InitEmperTaxes()

  End Sub


  '***********************************************************************
  '*  Module:  StandardExemption
  '*
  '*  Type:    Overridable Sub
  '*
  '*  Purpose: Sets up/calculates Standard Exemption (only CA at this time)
  '*           where taxable earnings are reduced for specific states
  '*           rather than referring to Alternative Withholding method
  '*           thereafter tables are run based solely on taxable earnings
  '*           and tables start with single (no exemption) amounts.
  '*           Married claiming fewer than 2 allowances gets the
  '*           single standard deduction.
  '*
  '*  Input:   TheTax
  '*
  '*  Output:  TaxableEarnings reduced by the exemption
  '*
  '*  Calls:   
  '*
  '*  Revised: 
  '*
  '***********************************************************************
  Protected Overrides Sub StandardExemption(ByVal TheTax As alteviaTax)
    ' Subtracts the pick-list deduction for the selected status. Married with fewer than 2
    ' allowances falls back to the single 5540, while head of household keeps 11080 whatever the
    ' allowances. Example: 30000 married gives 24460 with 1 allowance and 18920 with 2.
    ' StandardExemptionDesc repeats this logic and must change with it.
    Dim TheTuple As alteviaCodeDescPair
    Dim aTax As alteviaTax = TheTax
    Dim theStdDeduction As Double

    With aTax
      TheTuple = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
      theStdDeduction = TheTuple.Value
      ' Option Compare Text makes this comparison case-insensitive.
      If TheTuple.Code = "M" Then ' M gets reduced
        ' CDbl throws if the stored value is empty or not numeric. Any value over 1, including
        ' 1.5, keeps the married amount.
        If CDbl(.PromptValues(1)) > 1 Then
          ' married exemption stands
        Else
          theStdDeduction = mCAStDed
        End If
      End If
      ' The result is not floored at zero, so earnings below the deduction become negative.
      .TaxableEarnings -= theStdDeduction
    End With

  End Sub

  '***********************************************************************
  '*  Module:  StandardExemptionDesc
  '*
  '*  Type:    Overridable Function
  '*
  '*  Purpose: Sets up/calculates Standard Exemption amounts (only CA at this time)
  '*           where taxable earnings are reduced for specific states
  '*           rather than referring to Alternative Withholding method
  '*           thereafter tables are run based solely on taxable earnings
  '*           and tables start with single (no exemption) amounts, and
  '*           describes the calculation.
  '*
  '*  Input:   TheTax
  '*
  '*  Output:  Nothing
  '*
  '*  Calls:   
  '*
  '*  Revised 
  '*
  '***********************************************************************
  Protected Overrides Sub StandardExemptionDesc(ByVal TheTax As alteviaTax)
    ' Same calculation as StandardExemption, plus the CalcDesc lines. The two must give the same
    ' TaxableEarnings.
    Dim TheDesc As String = ""
    Dim TmpTaxableEarnings As Double
    Dim TheTuple As alteviaCodeDescPair

    Dim aTax As alteviaTax = TheTax
    With aTax
      TheTuple = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)

      Dim theStdDeduction As Double = TheTuple.Value
      If TheTuple.Code = "M" Then ' M gets reduced
        If CDbl(.PromptValues(1)) > 1 Then
          ' married exemption stands
        Else
          theStdDeduction = mCAStDed

          ' {0:C} and {1:C} format with the current culture's currency.
          TheDesc = String.Format("Married claiming less than 2; Standard Exemption reduced from {0:C} to {1:C}", TheTuple.Value, theStdDeduction)
          .CalcDesc.Add(TheDesc)
        End If

      End If
      ' The earnings are saved before the subtraction so the message can show both amounts.
      TmpTaxableEarnings = .TaxableEarnings
      .TaxableEarnings -= theStdDeduction
      TheDesc = String.Format("{0:N2} reduced by Standard Exemption of {1:N2} is {2:C}", TmpTaxableEarnings, theStdDeduction, .TaxableEarnings)
      .CalcDesc.Add(TheDesc)
    End With

  End Sub

  '***********************************************************************
  '*  Module:  CheckLowIncomeExemption
  '*
  '*  Type:    Overrides Sub
  '*
  '*  Purpose: Compares earnings with low income exemption amounts
  '*           and returns amount below exemption levels and msg
  '*           if exemption amount is greater than total earnings.
  '*
  '*  Input:   mEarningsWrapper, mTaxableObjectID
  '*
  '*  Output:  mAmtBelowExemption, AmtBelowExemptionMsg
  '*
  '*  Calls:   
  '*
  '*  Revised: 
  '*
  '*******************************************f****************************

  Protected Overrides Sub CheckLowIncomeExemption(ByVal TheTax As alteviaTax)

    ' Sets mAmtBelowExemption and its message from annualized earnings. Tax is zeroed only when
    ' ApplyLowIncomeExemption is set.
    Dim LowIncomeExemption As Double = 0
    Dim earnings As Double
    Dim TheTuple As alteviaCodeDescPair
    Dim aTax As alteviaTax = TheTax

    ' With no tax there is nothing to exempt. The flag and message are cleared so an earlier
    ' result does not carry over.
    If aTax.Tax = 0 Then
      mAmtBelowExemption = False
      mAmtBelowExemptionMsg = ""
      Exit Sub
    End If

    TheTuple = aTax.TaxDescription.UIPrompts.Item(aTax.TaxDescription.MaritalIndex).PickList.Item(aTax.SelectedStatus)

    Select Case TheTuple.Code ' absolutely no reason to use numbers here
      Case "S"
        LowIncomeExemption = mCALowIncomeAmtS
      Case "M"
        If CDbl(aTax.PromptValues(1)) > 1 Then
          LowIncomeExemption = mCALowIncomeAmtM
        Else  'fewer than 2 allowances: single amount
          LowIncomeExemption = mCALowIncomeAmtS
        End If
      ' Head of household uses the married limit regardless of allowances.
      Case "H"
        LowIncomeExemption = mCALowIncomeAmtM
      ' Flat % and Exempt have no limit, so the flag is cleared.
      Case Else
        mAmtBelowExemption = False
        mAmtBelowExemptionMsg = ""
        Exit Sub
    End Select

    earnings = 0

    ' Math.Abs counts a negative total by its size, so a reversal can still exceed the limit.
    earnings = Math.Abs(mEarningsWrapper.GetTotalEarnings(mTaxObjId))
    ' Subtracting the W1 exclusions leaves the earnings that withholding sees, since W/H uses
    ' ExcludeCode W1.
    earnings = earnings - Math.Abs(mEarningsWrapper.GetExcludedAmt(mTaxObjId, pbInterfaces2.pbExclude.W1))

    earnings = Annualize(earnings)

    ' The test is strictly greater, so annualized earnings equal to the limit (exactly 18368 for
    ' single) count as below it.
    If earnings > LowIncomeExemption Then
      mAmtBelowExemption = False
      mAmtBelowExemptionMsg = ""
      Exit Sub
    End If

    mAmtBelowExemption = True

    ' When this is off, only the message warns and Tax keeps its computed value.
    If ApplyLowIncomeExemption Then
      aTax.Tax = 0
      mAmtBelowExemptionMsg = String.Format("Earnings below CA low income exclusion of {0:C}; tax is $0.00", LowIncomeExemption)
    Else
      mAmtBelowExemptionMsg = String.Format("Earnings below CA low income exclusion of {0:C}; tax may be $0.00", LowIncomeExemption)
    End If

  End Sub

  '***********************************************************************
  '*  Module:  CheckLowIncomeExemptionDesc
  '*
  '*  Type:    Overrides Sub
  '*
  '*  Purpose: Compares earnings with low income exemption amounts
  '*           and returns amount below exemption levels and msg
  '*           if exemption amount is greater than total earnings.
  '*
  '*  Input:   TheTax
  '*
  '*  Output:  
  '*
  '*  Calls:   
  '*
  '*  Revised: 
  '*
  '*******************************************f****************************
  Protected Overrides Sub CheckLowIncomeExemptionDesc(ByVal TheTax As alteviaTax)
    ' If an earlier call already set Tax to 0, this call leaves at the Tax = 0 exit with the
    ' flag cleared, so no message is added.
    CheckLowIncomeExemption(TheTax)
    If mAmtBelowExemption Then TheTax.CalcDesc.Add(mAmtBelowExemptionMsg)
  End Sub

End Class
