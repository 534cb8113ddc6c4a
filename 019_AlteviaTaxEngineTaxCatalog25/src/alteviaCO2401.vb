' Builds the Colorado withholding catalog entry and hands it to the shared base tax object. The
' shared constructor runs Init once, which sets identity, rates and form names and then calls
' InitWH and InitOtherTaxes. Those two routines fill the shared employee description collection in
' order: withholding, then the occupational privilege tax, then family paid leave. Each Friend
' construction copies the shared values into the base fields of the same names and then runs the
' base routines InitEmpTaxes and InitEmperTaxes. Withholding is a flat rate; the occupational tax
' is a fixed amount picked by city; paid leave is a percentage capped at a wage ceiling.
Option Compare Text
Imports Altevia.TaxEngine.TaxObjects

Public NotInheritable Class alteviaCO2401
  Inherits alteviaTaxObject
  ''' <summary>
  ''' These Private Shared fields hide base fields with the same names. Init sets them once per
  ''' application domain, and Friend New copies each one into MyBase explicitly.
  ''' </summary>
  Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId      ' must match XX in ClassXX
  Private Shared mTaxObjName As String
  Private Shared mEffectiveDate As Date
  Private Shared mImplementationDate As Date
  Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
  Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
  Private Shared mDeftSupRate As Double
  Private Shared mBonusRate As Double
  Private Shared mBonusRateTip As String = ""
  Private Shared mTaxGuideLink As String
  Private Shared mTaxGuideName As String
  Private Shared mW4Name As String
  Private Shared mW4Link As String

  Private Const mStdDedSingle As Double = 5000
  Private Const mStdDedMarried As Double = 10000
  Private Const mMaxFplwages As Double = 168600
  Private Const mFplRate As Double = 0.0045
  ''' <summary>
  ''' Worked out at compile time: 168600 × 0.0045 = 758.70, the most paid-leave tax one employee can
  ''' owe.
  ''' </summary>
  Private Const mMaxFplTax As Double = mMaxFplwages * mFplRate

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

    ' VB runs this shared constructor once, before first use of the class, so Init completes
    ' before any Friend New copies the shared values.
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

    mTaxObjId = pbInterfaces2.pbTaxObjId.CO2401
    mTaxObjName = "Colorado"
    mEffectiveDate = ChangeDate("1-1-2024")
    mImplementationDate = ChangeDate("1-1-2024")
    ' InitWH reads mDeftSupRate for the table rate, the definition's DeftRate and the Flat %
    ' default. It must therefore be set before InitWH is called below, or those would all be zero.
    mDeftSupRate = 0.04
    mBonusRate = 0.0373

    mBonusRateTip = ""

    mTaxGuideLink = "https://tax.colorado.gov/withholding"

    mTaxGuideName = "2024 DR 1098"
    mW4Name = "W-4"
    mW4Link = "" ' use Tax default
    ' Call order fixes the order of mEmpTaxDecs: W/H first, then Occup Priv Tx, then FPL.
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
      .ReqWholeDollarRound = True
      .DeftRate = mDeftSupRate
      .PreTaxRec = New alteviaPreTaxRecognizer(True)
      .PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.PT4) = True
      .PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.PT5) = True
      .PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.PT6) = True
      .PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.PT7) = True
      ' Single and Married each have one bracket starting at 0, at rate mDeftSupRate. Status does
      ' not change the rate. For example, taxable earnings of 45,000 give 45,000 × 0.04 = 1,800
      ' for either status.
      aTable = .TaxTables.Add(pbInterfaces2.TblLookup.S)
      aTable.Add(0, 0, mDeftSupRate)
      aTable = .TaxTables.Add(pbInterfaces2.TblLookup.M)
      aTable.Add(0, 0, mDeftSupRate)

    End With


    TheTaxDesc = New alteviaTaxDescription
    With TheTaxDesc   ' With is Great!
      .ExcludeCode = pbInterfaces2.pbExclude.W1
      .ShortName = "W/H"
      mEmpTaxDecs.Add(TheTaxDesc)

      .LongName = "Withholding Tax"
      .TaxDefinitions = New alteviaTaxDefinitions
      .TaxType = pbInterfaces2.pbTaxType.W2withhold
      .TaxDefinitions.Add(TheTaxDefinition)

      aPick = New alteviaPickList
      With aPick
        ' The values on S and M are the standard deduction amounts, 5000 and 10000. L and X are
        ' added without an amount.
        .Add("S", "Single", mStdDedSingle, "S")
        .Add("M", "Married", mStdDedMarried, "M")
        .Add("L", "L-Flat %")
        .Add("X", "Exempt")
      End With

      aStatusPrompt = New alteviaPrompt
      With aStatusPrompt
        .PickList = aPick
        .Desc = "Status"
        .Type = pbInterfaces2.pbPromptType.PickList
        .ValueType = pbInterfaces2.pbPromptValueType.String
        .DeftValue = "M"
      End With
      .UIPrompts.Add(aStatusPrompt)

      aPrompt = New alteviaPrompt
      With aPrompt
        ' This integer allowance prompt defaults to 0. Through the codes X and L it is tied to the
        ' status prompt, while the Flat % prompt below is tied only to L.
        .Desc = "$Allow 0004(2a)"
        .Type = pbInterfaces2.pbPromptType.pbAllowance
        .SubType = pbInterfaces2.pbPromptSubType.Std
        .ValueType = pbInterfaces2.pbPromptValueType.Integer
        .DeftValue = 0
        .AssocValue = 0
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
        .DeftValue = mDeftSupRate
        ' Tied only to status L. Its default equals the table rate, so a flat-percent employee
        ' gets 4% unless the value is changed.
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
        .DeftValue = 0 ' allows adding a fixed amount for wages.
      End With
      .UIPrompts.Add(aPrompt)

    End With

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

    ' The occupational description is created at declaration. Its definitions collection is filled
    ' after its With block, once per city.
    Dim TheOccupTaxDesc As New TaxObjects.alteviaTaxDescription
    Dim TheOccupTaxPrompt As alteviaPrompt
    Dim TheTaxBracket As alteviaTaxBracket
    Dim TheTaxDefinition As alteviaTaxDefinition
    Dim aTable As alteviaTaxTable
    Dim TheTaxDesc As TaxObjects.alteviaTaxDescription

    'Denver occupational privilege tax employee
    With TheOccupTaxDesc
      .ExcludeCode = pbInterfaces2.pbExclude.StLocal1
      .ShortName = "Occup Priv Tx"
      .LongName = "Occupational Privilege Tax"
      .TaxDefinitions = New alteviaTaxDefinitions
      .TaxType = pbInterfaces2.pbTaxType.OccupationTax

      TheOccupTaxPrompt = New alteviaPrompt
      With TheOccupTaxPrompt
        .Desc = TheOccupTaxDesc.ShortName
        .Tip = TheOccupTaxDesc.LongName & vbNewLine
        .Tip &= "Employee contribution" & vbNewLine
        .Tip &= "normally paid monthly."
        .Type = pbInterfaces2.pbPromptType.TaxDefList
        .ValueType = pbInterfaces2.pbPromptValueType.String
        ' This default text matches the Name of the first definition added below. That definition
        ' carries a zero flat amount.
        .DeftValue = "<None>"
      End With
      .UIPrompts.Add(TheOccupTaxPrompt)

      mEmpTaxDecs.Add(TheOccupTaxDesc)
    End With

    'Employer EMPLOYEE
    TheTaxDefinition = New alteviaTaxDefinition
    aTable = TheTaxDefinition.TaxTables.Add("")
    With TheTaxDefinition
      .Name = "<None>"
      .PreTaxRec = New alteviaPreTaxRecognizer(False)
      .TaxRateType = pbInterfaces2.pbTaxRateType.FlatAmt
      ' This one bracket with 0 in every position gives the "<None>" choice a zero amount.
      TheTaxBracket = aTable.Add(0, 0, 0)
    End With
    TheOccupTaxDesc.TaxDefinitions.Add(TheTaxDefinition)


    ' Each city definition follows one pattern: rate type FlatAmt and a single bracket. The
    ' bracket's second argument is the fixed amount, 2 for Aurora, 5.75 for Denver, 5 for Glendale
    ' and 2 for Greenwood Village.
    TheTaxDefinition = New alteviaTaxDefinition
    With TheTaxDefinition
      .Name = "Aurora"
      .PreTaxRec = New alteviaPreTaxRecognizer(False)
      .TaxRateType = pbInterfaces2.pbTaxRateType.FlatAmt
      aTable = .TaxTables.Add("")
      TheTaxBracket = aTable.Add(0, 2, 0)
    End With
    TheOccupTaxDesc.TaxDefinitions.Add(TheTaxDefinition)


    TheTaxDefinition = New alteviaTaxDefinition
    With TheTaxDefinition
      .Name = "Denver"
      .PreTaxRec = New alteviaPreTaxRecognizer(False)
      .TaxRateType = pbInterfaces2.pbTaxRateType.FlatAmt
      aTable = .TaxTables.Add("")
      TheTaxBracket = aTable.Add(0, 5.75, 0)
    End With
    TheOccupTaxDesc.TaxDefinitions.Add(TheTaxDefinition)

    TheTaxDefinition = New alteviaTaxDefinition
    With TheTaxDefinition
      .Name = "Glendale"
      .PreTaxRec = New alteviaPreTaxRecognizer(False)
      .TaxRateType = pbInterfaces2.pbTaxRateType.FlatAmt
      aTable = .TaxTables.Add("")
      TheTaxBracket = aTable.Add(0, 5, 0)
    End With
    TheOccupTaxDesc.TaxDefinitions.Add(TheTaxDefinition)


    TheTaxDefinition = New alteviaTaxDefinition
    With TheTaxDefinition
      .Name = "Greenwood Village"
      .PreTaxRec = New alteviaPreTaxRecognizer(False)
      .TaxRateType = pbInterfaces2.pbTaxRateType.FlatAmt
      aTable = .TaxTables.Add("")
      TheTaxBracket = aTable.Add(0, 2, 0)
    End With
    TheOccupTaxDesc.TaxDefinitions.Add(TheTaxDefinition)
    ' occupational privilege tax

    '**************
    'State Family and Paid Leave Insurance FPL
    '**************  CO 2024
    ' employee rate 0.45% up to the wage limit

    TheTaxDefinition = New alteviaTaxDefinition
    With TheTaxDefinition
      .Name = "PFL"
      .PreTaxRec = New alteviaPreTaxRecognizer(False)
      ' Brackets read as (wage floor, base tax, rate on the excess). At 100,000 in wages, the 0
      ' bracket gives 100,000 × 0.0045 = 450. At 200,000, the top bracket gives 758.70 + 0 ×
      ' 31,400 = 758.70, which holds the tax at the cap.
      .TaxRateType = pbInterfaces2.pbTaxRateType.pbTaxWithMax
      aTable = .TaxTables.Add(pbInterfaces2.TblLookup.PFL)
      aTable.Add(mMaxFplwages, mMaxFplTax, 0)
      aTable.Add(0, 0, mFplRate)
    End With
    TheTaxDesc = New alteviaTaxDescription
    With TheTaxDesc   ' With is Great!
      .TaxDefinitions = New alteviaTaxDefinitions
      .TaxDefinitions.Add(TheTaxDefinition)

      .ExcludeCode = pbInterfaces2.pbExclude.W5
      .ShortName = "FPL"
      .LongName = "Family Paid Leave"
      .TaxType = pbInterfaces2.pbTaxType.Social
      ' The variable is reused, but a new prompt object is created. The occupational prompt
      ' already added above is left unchanged.
      TheOccupTaxPrompt = New alteviaPrompt
      TheOccupTaxPrompt.Desc = "FPL %"
      TheOccupTaxPrompt.Type = pbInterfaces2.pbPromptType.RateDetail
      TheOccupTaxPrompt.ValueType = pbInterfaces2.pbPromptValueType.Percentage
      ' The default is stored as 0.0045, and the Percentage value type marks it as a percentage
      ' rather than a dollar value.
      TheOccupTaxPrompt.DeftValue = mFplRate
      .UIPrompts.Add(TheOccupTaxPrompt)
    End With

    mEmpTaxDecs.Add(TheTaxDesc)  'paid by employee

  End Sub

  '***********************************************************************
  '*  Module:  New
  '*
  '*  Type:    Friend Sub
  '*
  '*  Purpose: Copies the shared tax settings to this instance.
  '*
  '*  Input:   IsDemo
  '*
  '*  Output:  nothing
  '*
  '*  Revised: 
  '*
  '*******************************************f****************************

  ' to be friend (internal) of alteviaTaxObject and alteviaTaxCatalog   

  Friend Sub New(ByVal IsDemo As Boolean)

    ' The copies follow the same pattern as the fields above. InitEmpTaxes and InitEmperTaxes come
    ' last, so they run with every base field already set.
    mIsDemo = IsDemo

    mDemoStatus = "S"   'full status set

    MyBase.mImplementationDate = alteviaCO2401.mImplementationDate
    MyBase.mTaxObjId = alteviaCO2401.mTaxObjId
    MyBase.mTaxObjName = alteviaCO2401.mTaxObjName
    MyBase.mEffectiveDate = alteviaCO2401.mEffectiveDate
    MyBase.mEmpTaxDecs = alteviaCO2401.mEmpTaxDecs
    ' This class adds nothing to the employer collection, so the collection passed to the base
    ' stays empty.
    MyBase.mEmperTaxDecs = alteviaCO2401.mEmperTaxDecs
    MyBase.mDeftSupRate = alteviaCO2401.mDeftSupRate
    MyBase.mBonusRate = alteviaCO2401.mBonusRate
    MyBase.mBonusRateTip = alteviaCO2401.mBonusRateTip

    MyBase.mW4Name = alteviaCO2401.mW4Name
    MyBase.mW4Link = alteviaCO2401.mW4Link
    MyBase.mTaxGuideName = alteviaCO2401.mTaxGuideName
    MyBase.mTaxGuideLink = alteviaCO2401.mTaxGuideLink
    InitEmpTaxes()
    InitEmperTaxes()
  End Sub

End Class
