' Sets up a state withholding figured as a flat percentage. The shared constructor builds one
' definition with no tax tables and a Status, % of AGI, Other % of AGI and Added W/H prompt set,
' and each instance copies these shared values into its base fields. At calculation time,
' CalcEmployeeWHTax reads the chosen percentage from the prompt values by position, stores it as
' OverRideRate and then lets the base calculation run. Option Compare Text makes the string tests
' on status and picklist codes ignore case.
Option Compare Text

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

Partial Public NotInheritable Class alteviaAZ2301

  Inherits alteviaTaxObject

#Region "Static Components"
  Private Shared mTaxObjId As pbTaxObjId
  Private Shared mTaxObjName As String
  Private Shared mEffectiveDate As DateTime
  Private Shared mImplementationDate As DateTime
  Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
  Private Shared mEmperTaxDecs As New alteviaTaxDescriptions

  Private Shared mDeftSupRate As Double
  Private Shared mBonusRate As Double
  Private Shared mBonusRateTip As String = ""
  ''' <summary>
  ''' Never assigned in this class, so it stays False, and New passes False to the base.
  ''' </summary>
  Private Shared mFedTaxAmtsNeeded As Boolean

  Shared Sub New()
    Init()
  End Sub

  Private Shared Sub Init()
    mTaxObjId = pbTaxObjId.AZ
    mTaxObjName = "Arizona"
    mEffectiveDate = DateChange.ChangeDate("1-1-2023")
    mImplementationDate = DateChange.ChangeDate("1-1-2023")
    ' The 2.0% default of the % of AGI list. InitWH copies it into DeftRate, so it is set first.
    mDeftSupRate = 0.02
    mBonusRate = 0.02
    InitWH()
    InitOtherTaxes()
  End Sub
#End Region

#Region "Demo/Testing"
#Region "W/H"

  Private Shared Sub InitWH()
    Dim StateWHPrompt As alteviaPrompt
    Dim StateWHOtherPrompt As alteviaPrompt

    Dim StatusPrompt As alteviaPrompt

    '****************************************************************
    '  State Definitions
    '****************************************************************
    Dim stateWHTaxDef As New alteviaTaxDefinition

    With stateWHTaxDef
      ' No tax table is added. CalcEmployeeWHTax supplies the rate through OverRideRate before the
      ' base calculation runs.
      .TaxRateType = pbTaxRateType.rtFlatPercentOfGross
      .Name = "W/H"
      .ReqWholeDollarRound = False         ' *** Very important ***
      .DeftRate = mDeftSupRate

      .PreTaxRec = New alteviaPreTaxRecognizer(True)
      .PreTaxRec.RecognizePlan(pbPreTaxType.HealthContribution) = True
      .PreTaxRec.RecognizePlan(pbPreTaxType.RetirementContribution) = True

    End With

    '****************************************************************
    '  Employee Taxes
    '****************************************************************
    Dim stateWHEmpTaxDec As New alteviaTaxDescription

    With stateWHEmpTaxDec
      .ExcludeCode = pbExclude.WhStateTax
      .ShortName = "W/H"
      mEmpTaxDecs.Add(stateWHEmpTaxDec)
      .LongName = "Withholding Tax"
      .TaxDefinitions = New alteviaTaxDefinitions

      .TaxType = pbTaxType.W_H
      .TaxDefinitions.Add(stateWHTaxDef)

      Dim UIpicklist As New alteviaPickList
      With UIpicklist
        .Add("L", "% of Gross")
        .Add("X", "Exempt")
      End With

      StatusPrompt = New alteviaPrompt
      With StatusPrompt
        .PickList = UIpicklist
        .Desc = "Status"
        .Type = pbPromptType.cpComboBox
        .ValueType = pbPromptValueType.vpString
        .DeftValue = "L"
      End With
      ' CalcEmployeeWHTax reads % of AGI at index 1 and Other % of AGI at index 2, matching the
      ' order the prompts are added here, so reordering them changes what it reads.
      stateWHEmpTaxDec.UIPrompts.Add(StatusPrompt)

      StateWHPrompt = New alteviaPrompt

      Dim W4PickList As New alteviaPickList
      With W4PickList
        ' Each code except "O" is later parsed as a number, so it must be a valid
        ' invariant-culture decimal. "O" sends the rate to the Other % of AGI prompt instead.
        .Add("O", "<Other>", 0, "")
        .Add("0", "0.0%", 0, "0")
        .Add("0.005", "0.5%", 0.005, "0.005")
        .Add("0.010", "1.0%", 0.01, "0.010")
        .Add("0.015", "1.5%", 0.015, "0.015")
        .Add("0.020", "2.0%", 0.02, "0.020")
        .Add("0.025", "2.5%", 0.025, "0.025")
        .Add("0.030", "3.0%", 0.03, "0.030")
        .Add("0.035", "3.5%", 0.035, "0.035")
      End With

      With StateWHPrompt
        .PickList = W4PickList
        .Desc = "% of AGI"
        ' Must match one of the codes above. "0.020" parses to 0.02, the same as mDeftSupRate.
        .DeftValue = "0.020"
        .ValueType = pbPromptValueType.vpString
        .Type = pbPromptType.cpComboList
        .PromptWhen = pbPromptWhen.pwExcludeDependant
        .DependentsOnPrompt = StatusPrompt
        .DependentsOnValuesArray = New ArrayList(1)
        .DependentsOnValuesArray.Add("X")
        stateWHEmpTaxDec.UIPrompts.Add(StateWHPrompt)
      End With

      StateWHOtherPrompt = New alteviaPrompt
      With StateWHOtherPrompt
        .Desc = "Other % of AGI"
        .Type = pbPromptType.cpRateInputBox
        .ValueType = pbPromptValueType.vpRate
        .DeftValue = 0.036
        .PromptWhen = pbPromptWhen.pwDependant
        .DependentsOnPrompt = StateWHPrompt
        .DependentsOnValuesArray = New ArrayList(1)
        .DependentsOnValuesArray.Add("O")
      End With
      stateWHEmpTaxDec.UIPrompts.Add(StateWHOtherPrompt)

      StateWHPrompt = New alteviaPrompt
      With StateWHPrompt
        .Desc = "Added W/H"
        .Type = pbPromptType.cpInputBox
        .ValueType = pbPromptValueType.vpAmount
        .DeftValue = 0
      End With
      stateWHEmpTaxDec.UIPrompts.Add(StateWHPrompt)

    End With
  End Sub

  Private Shared Sub InitOtherTaxes()

  End Sub
#End Region
#End Region

#Region "   New()"
  ''' <summary>
  ''' Copies the shared values into the base fields. mDemoStatus "L" matches the Status default.
  ''' </summary>
  Friend Sub New(ByVal IsDemo As Boolean)
    mIsDemo = IsDemo
    mDemoStatus = "L"

    MyBase.mImplementationDate = mImplementationDate
    MyBase.mTaxObjId = mTaxObjId
    MyBase.mTaxObjName = mTaxObjName
    MyBase.mEffectiveDate = mEffectiveDate

    MyBase.mEmpTaxDecs = mEmpTaxDecs
    MyBase.mEmperTaxDecs = mEmperTaxDecs
    MyBase.mFedTaxAmtsNeeded = mFedTaxAmtsNeeded
    MyBase.mDeftSupRate = mDeftSupRate

    MyBase.mBonusRate = mBonusRate
    MyBase.mBonusRateTip = mBonusRateTip

    mW4Link = "https://gao.az.gov/sites/default/files/APG_V_C_a_A-4.pdf"
    InitEmpTaxes()
    InitEmperTaxes()
  End Sub
#End Region

  Protected Overrides Sub CalcEmployeeWHTax(ByVal TheTax As alteviaTax)
    Dim lpStr As String
    With TheTax
      Dim lpStatusPickListItem As alteviaCodeDescPair = .TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList.Item((.SelectedStatus))
      ' Exempt skips the rate setup and goes straight to the base calculation. Under Option
      ' Compare Text, "x" also matches.
      If lpStatusPickListItem.Code = "X" Then
        MyBase.CalcEmployeeWHTax(TheTax)
        Return
      End If
      ' Index 1 holds the % of AGI choice, such as "0.025" or "O".
      lpStr = .PromptValues(1).ToString
      If lpStr = "O" Then
        ' "O" takes the typed rate from Other % of AGI, 0.036 by default. CDbl converts it using
        ' the current culture.
        .OverRideRate = CDbl(.PromptValues(2))
      Else
        ' The invariant culture keeps "0.025" at 0.025 even where the local decimal separator is a
        ' comma.
        .OverRideRate = Convert.ToDouble(lpStr, System.Globalization.CultureInfo.InvariantCulture)
      End If
      MyBase.CalcEmployeeWHTax(TheTax)
    End With
  End Sub

End Class
