' Option Compare Text makes every string comparison here case-insensitive, including the status
' codes matched in GetStdDeduction and the checks for code "0". The class sets up state
' withholding and a set of local licence-fee taxes. The shared constructor builds one set of tax
' descriptions, prompts, pick lists and bracket tables, and each instance copies those shared
' values into its base class. When the base engine runs, its overridable steps use the selected
' status and the prompt values: PreTaxAllowances and StandardExemptionDesc take dependents and the
' personal exemption off taxable earnings. OtherPreTaxCredit then subtracts a status-based
' standard deduction and a prorated, annualized share of federal withholding. Each calculation
' step has a matching Desc method that repeats the same arithmetic and writes lines to CalcDesc,
' so the two must be changed together.
Option Compare Text

Imports Altevia.TaxEngine
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2

Partial Public NotInheritable Class alteviaAL2201
   Inherits alteviaTaxObject

#Region "Shared Constructor"
   ''' <summary>
   ''' Runs once, before the class is first used, so all instances share one set of descriptions
   ''' built by Init.
   ''' </summary>
   Shared Sub New()
      Init()
   End Sub

   ''' <summary>
   ''' Sets the shared identity, dates and rates, then builds W/H (item 0) and the licence fee.
   ''' </summary>
   Private Shared Sub Init()
      mTaxObjId = pbTaxObjId.AL
      mTaxObjName = "Alabama"
      mEffectiveDate = DateChange.ChangeDate("1-1-2022")
      mImplementationDate = DateChange.ChangeDate("1-1-2022")
      ' The top bracket rate. InitWH copies it into DeftRate and the Flat % default, so it is set
      ' first.
      mDeftSupRate = 0.05
      ' The bonus rate is set to the same 5% as the top bracket rate.
      mBonusRate = 0.05
      ' The W/H subtracts the federal withholding (OtherPreTaxCredit).
      mFedTaxAmtsNeeded = True
      ' The order of these calls sets the order of mEmpTaxDecs; swapping them would put the
      ' licence fee ahead of W/H.
      InitWH()
      InitOtherTaxes()
   End Sub
#End Region

#Region " Private Shared "

   Private Shared mTaxObjId As pbTaxObjId
   Private Shared mTaxObjName As String
   Private Shared mEffectiveDate As Date
   Private Shared mImplementationDate As Date
   ''' <summary>
   ''' Only Init fills these collections. No employer description is added to mEmperTaxDecs in this
   ''' class's shared setup.
   ''' </summary>
   Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
   Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
   Private Shared mDeftSupRate As Double
   Private Shared mBonusRate As Double
   Private Shared mBonusRateTip As String = ""
   Private Shared mFedTaxAmtsNeeded As Boolean

   ''' <summary>
   ''' These four are never assigned in this class, so the instance constructor passes their default
   ''' Nothing to the base.
   ''' </summary>
   Private Shared mTaxGuideLink As String
   Private Shared mTaxGuideName As String
   Private Shared mW4Name As String
   Private Shared mW4Link As String

   ''' <summary>
   ''' mPerExemptAmt is the exemption value for the S and M1 statuses. mStdAllow is used three ways:
   ''' as the middle threshold of the M table, as the Dependents prompt's AssocValue and as the
   ''' lowest-income dependent value. Changing it moves all three.
   ''' </summary>
   Private Const mPerExemptAmt As Double = 1500
   Private Const mStdAllow As Double = 1000

#End Region

   Private Shared Sub InitWH()
      Dim Prompt1 As alteviaPrompt
      Dim Prompt2 As alteviaPrompt
      Dim Picks As alteviaPickList
      Dim WH As alteviaTaxDefinition
      Dim WHTable As alteviaTaxTable
      Dim WHDesc As alteviaTaxDescription

      ' Recognize pre-tax Retirement Plan and Section 125 Plan amounts
      WH = New alteviaTaxDefinition
      ' Bracket definitions look up a table by key. The keys "S" and "M" below match the fourth
      ' field of the status pick list, and the L and X statuses have no table of their own.
      WH.TaxRateType = pbTaxRateType.Bracket
      WH.Name = "W/H"

      WH.ReqWholeDollarRound = False

      ' Percent, if needed, should have D & D as it's default value
      WH.DeftRate = mDeftSupRate

      ' Certain types of pre-tax deductions are allowed
      WH.PreTaxRec = New alteviaPreTaxRecognizer(True)
      ' Only retirement and cafeteria plan amounts are recognized. PreTaxAllowances passes this
      ' recognizer to the earnings wrapper when it sizes the dependent value.
      WH.PreTaxRec.RecognizePlan(pbPreTaxType.Retirement) = True
      WH.PreTaxRec.RecognizePlan(pbPreTaxType.Cafeteria) = True

      ' Add a bracket
      WHTable = WH.TaxTables.Add("S")
      ' Rows run from the highest threshold down, and each base amount equals the tax from the
      ' rows beneath it. 2% of the first 500 is 10, and 10 plus 4% of the next 2500 is 110. If a
      ' threshold or rate changes, the base amounts of the rows above it must be recomputed.
      WHTable.Add(3000, 110, 0.05)
      WHTable.Add(500, 10, 0.04)
      WHTable.Add(0, 0, 0.02)

      ' The married table keeps the same rule at double the single width: 2% of 1000 is 20, and 20
      ' plus 4% of 5000 is 220.
      WHTable = WH.TaxTables.Add("M")
      WHTable.Add(6000, 220, 0.05)
      WHTable.Add(mStdAllow, 20, 0.04)
      WHTable.Add(0, 0, 0.02)

      WHDesc = New alteviaTaxDescription
      WHDesc.ExcludeCode = pbExclude.WH
      WHDesc.ShortName = "W/H"
      mEmpTaxDecs.Add(WHDesc)
      WHDesc.LongName = "Withholding Tax"
      WHDesc.TaxDefinitions = New alteviaTaxDefinitions
      WHDesc.TaxType = pbTaxType.WH

      WHDesc.TaxDefinitions.Add(WH)

      ' Need a list of marital/exemption choices
      Picks = New alteviaPickList
      ' The fields are code, description, amount and table key. StandardExemptionDesc subtracts
      ' the amount as the personal exemption, and GetStdDeduction and the allowance methods test
      ' the code.
      Picks.Add("0", "No Exemption", 0, "S")
      Picks.Add("S", "Single Exemption", mPerExemptAmt, "S")
      Picks.Add("H", "Head of Family", 3000, "S")
      Picks.Add("M1", "Married Filing Seperate", mPerExemptAmt, "S")
      Picks.Add("M2", "Married Filing Joint", 3000, "M")
      Picks.Add("L", "L-Flat %", 0, "L")
      Picks.Add("X", "Exempt", 0, "X")

      ' We will display the marital/exemption choices in a combobox too...
      Prompt1 = New alteviaPrompt
      Prompt1.PickList = Picks
      Prompt1.Desc = "Status"
      ' New employees default to M2, which uses the M table, a 3000 exemption and the largest
      ' standard deduction.
      Prompt1.DeftValue = "M2"
      Prompt1.Type = pbPromptType.PickList
      Prompt1.ValueType = pbPromptValueType.String
      ' Status is the first prompt, and the three prompts that follow refer back to it.
      WHDesc.UIPrompts.Add(Prompt1)

      ' Add a work area to add method to get pickcode of status and value 
      ' Here we just attach to a normal prompt, but could easily extend
      Prompt2 = New alteviaPrompt
      ' Dependents must stay the second prompt added, because PreTaxAllowances and
      ' PreTaxAllowancesDesc read its value as PromptValues(1). Reordering these prompts would
      ' make them read the wrong value.
      Prompt2.Desc = "Dependents"
      Prompt2.Type = pbPromptType.Amt
      Prompt2.SubType = pbPromptSubType.Count
      Prompt2.ValueType = pbPromptValueType.Numeric
      Prompt2.AssocValue = mStdAllow
      ' The prompt is hidden when Status holds X or L, so exempt and flat-percent employees are
      ' not asked for dependents.
      Prompt2.PromptWhen = pbPromptWhen.pbHideWhenValue
      Prompt2.DependentsOnPrompt = Prompt1
      Prompt2.DependentsOnValuesArray = New System.Collections.ArrayList(2)
      Prompt2.DependentsOnValuesArray.Add("X")
      Prompt2.DependentsOnValuesArray.Add("L")
      WHDesc.UIPrompts.Add(Prompt2)

      ' Add a prompt (not shown directly) to get a flat percent
      Prompt2 = New alteviaPrompt
      Prompt2.Desc = "Flat %"
      Prompt2.Type = pbPromptType.Rate
      Prompt2.ValueType = pbPromptValueType.Rate
      Prompt2.DeftValue = mDeftSupRate
      ' The prompt is shown only when Status is L, and it starts at the 5% top rate.
      Prompt2.PromptWhen = pbPromptWhen.pbHideWhenNotValue
      Prompt2.DependentsOnPrompt = Prompt1
      Prompt2.DependentsOnValuesArray = New System.Collections.ArrayList(1)
      Prompt2.DependentsOnValuesArray.Add("L")
      WHDesc.UIPrompts.Add(Prompt2)

      ' Add a prompt (not shown directly) to get an added with holding (amt or pct)
      Prompt2 = New alteviaPrompt
      Prompt2.Desc = "Added W/H"
      ' Added W/H is not tied to the status prompt, so it is always offered and defaults to no
      ' extra amount.
      Prompt2.Type = pbPromptType.AddlWH
      Prompt2.ValueType = pbPromptValueType.Amt
      Prompt2.DeftValue = 0
      WHDesc.UIPrompts.Add(Prompt2)

   End Sub

   Private Shared Sub InitOtherTaxes()
      Dim PickListPrompt As alteviaPrompt
      Dim AddFixAmtPrompt As alteviaPrompt
      Dim AddFixPctPrompt As alteviaPrompt
      Dim PreTaxRec As alteviaPreTaxRecognizer
      Dim LocalTaxDefinition As alteviaTaxDefinition
      ' Add some optional local taxes (may not apply to all employees)
      Dim LicFeeDesc As New alteviaTaxDescription
      Dim LicFeeFixAmtTables As alteviaTaxTable
      Dim LicFeeFixAmtTiers As alteviaTaxBracket
      ' The licence fee has its own exclude code and tax type, separate from W/H.
      LicFeeDesc.ExcludeCode = pbExclude.Tax12
      LicFeeDesc.ShortName = "Local Lic Fee"
      LicFeeDesc.LongName = "City/Cnty Lic Fee"
      LicFeeDesc.TaxDefinitions = New alteviaTaxDefinitions
      LicFeeDesc.TaxType = pbTaxType.MCCurr
      ' First allow user to pick the right local tax
      PickListPrompt = New alteviaPrompt
      ' AddFixAmtPrompt is another reference to the locality picker. The rate prompt below uses it
      ' as the prompt it depends on.
      AddFixAmtPrompt = PickListPrompt
      PickListPrompt.Desc = LicFeeDesc.ShortName
      PickListPrompt.Type = pbPromptType.pbPickLocality
      PickListPrompt.ValueType = pbPromptValueType.String
      ' The picker default "<Other>" is the same string as the first definition's Name and as the
      ' value that shows the Local Lic % prompt.
      PickListPrompt.DeftValue = "<Other>"
      LicFeeDesc.UIPrompts.Add(PickListPrompt)
      mEmpTaxDecs.Add(LicFeeDesc)


      ' Add the rate amount (that depends from previous choice)
      AddFixPctPrompt = New alteviaPrompt
      With AddFixPctPrompt
         .Desc = "Local Lic %"
         .Type = pbPromptType.OptAmt
         .ValueType = pbPromptValueType.Rate
         .DeftValue = 0R
         ' The manual rate prompt is hidden unless the locality picker holds "<Other>".
         .PromptWhen = pbPromptWhen.pbHideWhenNotValue
         .DependentsOnPrompt = AddFixAmtPrompt
         .DependentsOnValuesArray = New System.Collections.ArrayList(1)
         .DependentsOnValuesArray.Add("<Other>")
      End With
      LicFeeDesc.UIPrompts.Add(AddFixPctPrompt)

      ' Add the tax table
      ' Create the preTaxCredit object (for how to recognize)
      PreTaxRec = New alteviaPreTaxRecognizer(False)

      ' Add a first definition and table for the other option
      LocalTaxDefinition = New alteviaTaxDefinition
      ' Each definition gets one table under the empty key, holding a single row.
      LicFeeFixAmtTables = LocalTaxDefinition.TaxTables.Add("")
      With LocalTaxDefinition
         .Name = "<Other>"
         .PreTaxRec = PreTaxRec
         .TaxRateType = pbTaxRateType.AddFixPct
         ' The "<Other>" row has a zero rate. Its only rate source shown here is the Local Lic %
         ' prompt.
         LicFeeFixAmtTiers = LicFeeFixAmtTables.Add(0D, 0D, 0D)
      End With

      LicFeeDesc.TaxDefinitions.Add(LocalTaxDefinition)

      LocalTaxDefinition = New alteviaTaxDefinition

      With LocalTaxDefinition
         LicFeeFixAmtTables = LocalTaxDefinition.TaxTables.Add("")
         .PreTaxRec = PreTaxRec
         .TaxRateType = pbTaxRateType.AddFixPct
         .Name = "Attalla"
         ' Each locality is one definition with a fixed rate in its single row. For example, 0.02
         ' is 2%, so 1,000 of earnings at that rate gives 20.
         LicFeeFixAmtTiers = LicFeeFixAmtTables.Add(0D, 0D, 0.02)
      End With

      LicFeeDesc.TaxDefinitions.Add(LocalTaxDefinition)

      LocalTaxDefinition = New alteviaTaxDefinition

      With LocalTaxDefinition
         LicFeeFixAmtTables = LocalTaxDefinition.TaxTables.Add("")
         .PreTaxRec = PreTaxRec
         .TaxRateType = pbTaxRateType.AddFixPct
         .Name = "Auburn"
         LicFeeFixAmtTiers = LicFeeFixAmtTables.Add(0D, 0D, 0.01)
      End With

      LicFeeDesc.TaxDefinitions.Add(LocalTaxDefinition)

      LocalTaxDefinition = New alteviaTaxDefinition

      With LocalTaxDefinition
         LicFeeFixAmtTables = LocalTaxDefinition.TaxTables.Add("")
         .PreTaxRec = PreTaxRec
         .TaxRateType = pbTaxRateType.AddFixPct
         .Name = "Bear Creek"
         LicFeeFixAmtTiers = LicFeeFixAmtTables.Add(0D, 0D, 0.01)
      End With

      LicFeeDesc.TaxDefinitions.Add(LocalTaxDefinition)


      LocalTaxDefinition = New alteviaTaxDefinition

      With LocalTaxDefinition
         LicFeeFixAmtTables = LocalTaxDefinition.TaxTables.Add("")
         .PreTaxRec = PreTaxRec
         .TaxRateType = pbTaxRateType.AddFixPct
         .Name = "Beaverton"
         LicFeeFixAmtTiers = LicFeeFixAmtTables.Add(0D, 0D, 0.01)
      End With

      LicFeeDesc.TaxDefinitions.Add(LocalTaxDefinition)

      LocalTaxDefinition = New alteviaTaxDefinition

      With LocalTaxDefinition
         LicFeeFixAmtTables = LocalTaxDefinition.TaxTables.Add("")
         .PreTaxRec = PreTaxRec
         .TaxRateType = pbTaxRateType.AddFixPct
         .Name = "Bessemer"
         LicFeeFixAmtTiers = LicFeeFixAmtTables.Add(0D, 0D, 0.01)
      End With

      LicFeeDesc.TaxDefinitions.Add(LocalTaxDefinition)

      LocalTaxDefinition = New alteviaTaxDefinition

      With LocalTaxDefinition
         LicFeeFixAmtTables = LocalTaxDefinition.TaxTables.Add("")
         .PreTaxRec = PreTaxRec
         .TaxRateType = pbTaxRateType.AddFixPct
         .Name = "Birmingham"
         LicFeeFixAmtTiers = LicFeeFixAmtTables.Add(0D, 0D, 0.01)
      End With

      LicFeeDesc.TaxDefinitions.Add(LocalTaxDefinition)

      LocalTaxDefinition = New alteviaTaxDefinition

      With LocalTaxDefinition
         LicFeeFixAmtTables = LocalTaxDefinition.TaxTables.Add("")
         .PreTaxRec = PreTaxRec
         .TaxRateType = pbTaxRateType.AddFixPct
         .Name = "Brilliant"
         LicFeeFixAmtTiers = LicFeeFixAmtTables.Add(0D, 0D, 0.01)
      End With

      LicFeeDesc.TaxDefinitions.Add(LocalTaxDefinition)

      LocalTaxDefinition = New alteviaTaxDefinition

      With LocalTaxDefinition
         LicFeeFixAmtTables = LocalTaxDefinition.TaxTables.Add("")
         .PreTaxRec = PreTaxRec
         .TaxRateType = pbTaxRateType.AddFixPct
         .Name = "Gadsden"
         LicFeeFixAmtTiers = LicFeeFixAmtTables.Add(0D, 0D, 0.02)
      End With

      LicFeeDesc.TaxDefinitions.Add(LocalTaxDefinition)

      LocalTaxDefinition = New alteviaTaxDefinition

      With LocalTaxDefinition
         LicFeeFixAmtTables = LocalTaxDefinition.TaxTables.Add("")
         .PreTaxRec = PreTaxRec
         .TaxRateType = pbTaxRateType.AddFixPct
         .Name = "Glencoe"
         LicFeeFixAmtTiers = LicFeeFixAmtTables.Add(0D, 0D, 0.02)
      End With

      LicFeeDesc.TaxDefinitions.Add(LocalTaxDefinition)

      LocalTaxDefinition = New alteviaTaxDefinition

      With LocalTaxDefinition
         LicFeeFixAmtTables = LocalTaxDefinition.TaxTables.Add("")
         .PreTaxRec = PreTaxRec
         .TaxRateType = pbTaxRateType.AddFixPct
         .Name = "Goodwater"
         ' 0.0075 is three quarters of one percent, the smallest rate in this list apart from Red
         ' Bay's 0.005.
         LicFeeFixAmtTiers = LicFeeFixAmtTables.Add(0D, 0D, 0.0075)
      End With

      LicFeeDesc.TaxDefinitions.Add(LocalTaxDefinition)

      LocalTaxDefinition = New alteviaTaxDefinition

      With LocalTaxDefinition
         LicFeeFixAmtTables = LocalTaxDefinition.TaxTables.Add("")
         .PreTaxRec = PreTaxRec
         .TaxRateType = pbTaxRateType.AddFixPct
         .Name = "Guin"
         LicFeeFixAmtTiers = LicFeeFixAmtTables.Add(0D, 0D, 0.01)
      End With

      LicFeeDesc.TaxDefinitions.Add(LocalTaxDefinition)

      LocalTaxDefinition = New alteviaTaxDefinition

      With LocalTaxDefinition
         LicFeeFixAmtTables = LocalTaxDefinition.TaxTables.Add("")
         .PreTaxRec = PreTaxRec
         .TaxRateType = pbTaxRateType.AddFixPct
         .Name = "Hackleburg"
         LicFeeFixAmtTiers = LicFeeFixAmtTables.Add(0D, 0D, 0.01)
      End With

      LicFeeDesc.TaxDefinitions.Add(LocalTaxDefinition)

      LocalTaxDefinition = New alteviaTaxDefinition

      With LocalTaxDefinition
         LicFeeFixAmtTables = LocalTaxDefinition.TaxTables.Add("")
         .PreTaxRec = PreTaxRec
         .TaxRateType = pbTaxRateType.AddFixPct
         .Name = "Haleyville"
         LicFeeFixAmtTiers = LicFeeFixAmtTables.Add(0D, 0D, 0.01)
      End With

      LicFeeDesc.TaxDefinitions.Add(LocalTaxDefinition)

      LocalTaxDefinition = New alteviaTaxDefinition

      With LocalTaxDefinition
         LicFeeFixAmtTables = LocalTaxDefinition.TaxTables.Add("")
         .PreTaxRec = PreTaxRec
         .TaxRateType = pbTaxRateType.AddFixPct
         .Name = "Hamilton"
         LicFeeFixAmtTiers = LicFeeFixAmtTables.Add(0D, 0D, 0.01)
      End With

      LicFeeDesc.TaxDefinitions.Add(LocalTaxDefinition)

      LocalTaxDefinition = New alteviaTaxDefinition

      With LocalTaxDefinition
         LicFeeFixAmtTables = LocalTaxDefinition.TaxTables.Add("")
         .PreTaxRec = PreTaxRec
         .TaxRateType = pbTaxRateType.AddFixPct
         .Name = "Leeds"
         LicFeeFixAmtTiers = LicFeeFixAmtTables.Add(0D, 0D, 0.01)
      End With

      LicFeeDesc.TaxDefinitions.Add(LocalTaxDefinition)

      LocalTaxDefinition = New alteviaTaxDefinition

      With LocalTaxDefinition
         LicFeeFixAmtTables = LocalTaxDefinition.TaxTables.Add("")
         .PreTaxRec = PreTaxRec
         .TaxRateType = pbTaxRateType.AddFixPct
         .Name = "Lynn"
         LicFeeFixAmtTiers = LicFeeFixAmtTables.Add(0D, 0D, 0.01)
      End With

      LicFeeDesc.TaxDefinitions.Add(LocalTaxDefinition)

      LocalTaxDefinition = New alteviaTaxDefinition

      With LocalTaxDefinition
         LicFeeFixAmtTables = LocalTaxDefinition.TaxTables.Add("")
         .PreTaxRec = PreTaxRec
         .TaxRateType = pbTaxRateType.AddFixPct
         .Name = "Macon County"
         LicFeeFixAmtTiers = LicFeeFixAmtTables.Add(0D, 0D, 0.01)
      End With

      LicFeeDesc.TaxDefinitions.Add(LocalTaxDefinition)

      LocalTaxDefinition = New alteviaTaxDefinition

      With LocalTaxDefinition
         LicFeeFixAmtTables = LocalTaxDefinition.TaxTables.Add("")
         .PreTaxRec = PreTaxRec
         .TaxRateType = pbTaxRateType.AddFixPct
         .Name = "Mossess"
         LicFeeFixAmtTiers = LicFeeFixAmtTables.Add(0D, 0D, 0.01)
      End With

      LicFeeDesc.TaxDefinitions.Add(LocalTaxDefinition)

      LocalTaxDefinition = New alteviaTaxDefinition

      With LocalTaxDefinition
         LicFeeFixAmtTables = LocalTaxDefinition.TaxTables.Add("")
         .PreTaxRec = PreTaxRec
         .TaxRateType = pbTaxRateType.AddFixPct
         .Name = "Opelika"
         ' 0.015 gives 1.5%, between the common 1% and 2% rates.
         LicFeeFixAmtTiers = LicFeeFixAmtTables.Add(0D, 0D, 0.015)
      End With

      LicFeeDesc.TaxDefinitions.Add(LocalTaxDefinition)

      LocalTaxDefinition = New alteviaTaxDefinition

      With LocalTaxDefinition
         LicFeeFixAmtTables = LocalTaxDefinition.TaxTables.Add("")
         .PreTaxRec = PreTaxRec
         .TaxRateType = pbTaxRateType.AddFixPct
         .Name = "Rainbow City"
         LicFeeFixAmtTiers = LicFeeFixAmtTables.Add(0D, 0D, 0.02)
      End With

      LicFeeDesc.TaxDefinitions.Add(LocalTaxDefinition)

      LocalTaxDefinition = New alteviaTaxDefinition

      With LocalTaxDefinition
         LicFeeFixAmtTables = LocalTaxDefinition.TaxTables.Add("")
         .PreTaxRec = PreTaxRec
         .TaxRateType = pbTaxRateType.AddFixPct
         .Name = "Red Bay"
         LicFeeFixAmtTiers = LicFeeFixAmtTables.Add(0D, 0D, 0.005)
      End With

      LicFeeDesc.TaxDefinitions.Add(LocalTaxDefinition)

      LocalTaxDefinition = New alteviaTaxDefinition

      With LocalTaxDefinition
         LicFeeFixAmtTables = LocalTaxDefinition.TaxTables.Add("")
         .PreTaxRec = PreTaxRec
         .TaxRateType = pbTaxRateType.AddFixPct
         .Name = "Shorter"
         LicFeeFixAmtTiers = LicFeeFixAmtTables.Add(0D, 0D, 0.01)
      End With

      LicFeeDesc.TaxDefinitions.Add(LocalTaxDefinition)

      LocalTaxDefinition = New alteviaTaxDefinition

      With LocalTaxDefinition
         LicFeeFixAmtTables = LocalTaxDefinition.TaxTables.Add("")
         .PreTaxRec = PreTaxRec
         .TaxRateType = pbTaxRateType.AddFixPct
         .Name = "Southside"
         LicFeeFixAmtTiers = LicFeeFixAmtTables.Add(0D, 0D, 0.02)
      End With

      LicFeeDesc.TaxDefinitions.Add(LocalTaxDefinition)

      LocalTaxDefinition = New alteviaTaxDefinition

      With LocalTaxDefinition
         LicFeeFixAmtTables = LocalTaxDefinition.TaxTables.Add("")
         .PreTaxRec = PreTaxRec
         .TaxRateType = pbTaxRateType.AddFixPct
         .Name = "Sulligent"
         LicFeeFixAmtTiers = LicFeeFixAmtTables.Add(0D, 0D, 0.01)
      End With

      LicFeeDesc.TaxDefinitions.Add(LocalTaxDefinition)

      LocalTaxDefinition = New alteviaTaxDefinition

      With LocalTaxDefinition
         LicFeeFixAmtTables = LocalTaxDefinition.TaxTables.Add("")
         .PreTaxRec = PreTaxRec
         .TaxRateType = pbTaxRateType.AddFixPct
         .Name = "Tuskegee"
         LicFeeFixAmtTiers = LicFeeFixAmtTables.Add(0D, 0D, 0.02)
      End With

      LicFeeDesc.TaxDefinitions.Add(LocalTaxDefinition)

   End Sub

   ''' <summary>
   ''' IsDemo is stored in the base field mIsDemo before the shared values are copied.
   ''' </summary>
   Friend Sub New(ByVal IsDemo As Boolean)
      mIsDemo = IsDemo
      ' There are no instance members, but we need to set base class shared members to this subclass's shared value
      ' All of this is very time consuming, so invest it wisely. In general from the instance constructor we call
      ' the init methods that really set this up... IsDemo is often the one instance member which determines things.
      ' In this case, we do not use the IsDemo.
      MyBase.mImplementationDate = mImplementationDate
      ' The base class keeps its own fields. Without these assignments, the base would not see
      ' this subclass's identity, dates, rates or descriptions.
      MyBase.mTaxObjId = mTaxObjId
      MyBase.mTaxObjName = mTaxObjName
      MyBase.mEffectiveDate = mEffectiveDate
      MyBase.mEmpTaxDecs = mEmpTaxDecs
      MyBase.mEmperTaxDecs = mEmperTaxDecs
      MyBase.mDeftSupRate = mDeftSupRate
      MyBase.mBonusRate = mBonusRate
      MyBase.mBonusRateTip = mBonusRateTip
      MyBase.mFedTaxAmtsNeeded = mFedTaxAmtsNeeded
      MyBase.mW4Name = mW4Name
      MyBase.mW4Link = mW4Link
      MyBase.mTaxGuideName = mTaxGuideName
      MyBase.mTaxGuideLink = mTaxGuideLink

      ' These are called only after every base field above is set.
      InitEmpTaxes()
      InitEmperTaxes()

   End Sub

#Region "Other PreTax Credit"
   ''' <summary>
   ''' The order of steps is: standard deduction first, then federal withholding. The deduction is
   ''' based on earnings that still include the federal amount.
   ''' </summary>
   Protected Overrides Sub OtherPreTaxCredit(ByVal TheTax As alteviaTax)
      Dim QuickSum As Double
      Dim TotalEarnings As Double
      Dim ThisEarnings As Double
      Dim Factor As Double
      Dim FedWHTotal As Double

      ' The initial subtraction was reserved for all employees

      With TheTax
         ' GetStdDeduction reads TaxableEarnings before this subtraction, so the deduction is
         ' sized from the current taxable amount.
         .TaxableEarnings -= GetStdDeduction(TheTax)

         ' Need the actual total earnings.
         TotalEarnings = mEarningsWrapper.GetTotalEarnings(pbTaxObjId.NotSet)
         ThisEarnings = mEarningsWrapper.GetTotalEarnings(mTaxObjId)

         ' Used to Proration
         Factor = 1D
         ' Factor is this state's share of all earnings. For example, 3,000 here out of 4,000 in
         ' total gives 0.75. With no total earnings, the full federal amount is used.
         If TotalEarnings <> 0D Then Factor = ThisEarnings / TotalEarnings

         ' If an amount, reduce taxable first
         FedWHTotal = mFedTaxObj.EmployeeTaxes(0).Tax
         ' The federal amount is taken as a positive value, so a negative federal result still
         ' reduces taxable earnings.
         If FedWHTotal < 0D Then FedWHTotal = -1 * FedWHTotal
         QuickSum = Annualize(FedWHTotal)
         ' The annualized federal withholding is prorated and rounded to cents. If Annualize
         ' returns 5,200 and Factor is 0.75, then 3,900 is subtracted.
         .TaxableEarnings -= Math.Round(QuickSum * Factor, 2, MidpointRounding.AwayFromZero)
         ' Taxable earnings are clamped at zero, so a large federal credit cannot leave a negative
         ' base.
         If TheTax.TaxableEarnings < 0 Then TheTax.TaxableEarnings = 0
      End With

   End Sub


#End Region

#Region "Other PreTax Credit Desc"
   ''' <summary>
   ''' This repeats OtherPreTaxCredit step by step and writes each step to CalcDesc. Its arithmetic
   ''' must stay identical to that method, or the printed explanation will not match the computed
   ''' tax.
   ''' </summary>
   Protected Overrides Sub OtherPreTaxCreditDesc(ByVal TheTax As alteviaTax)
      Dim Msg As String = ""
      Dim Pair As alteviaCodeDescPair
      Dim Factor As Double
      Dim ResultA As Double
      Dim StdDeduct As Double
      Dim FedWHTotal As Double
      Dim TotalEarnings As Double
      Dim ThisEarnings As Double

      ' The initial subtraction was reserved for all employees

      With TheTax
         StdDeduct = GetStdDeduction(TheTax)
         ResultA = TheTax.TaxableEarnings
         .TaxableEarnings -= StdDeduct
         ' The status pair is looked up only to put its description in the message.
         Pair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
         Msg = String.Format("Standard Deduction for {0} and earnings of {1:C} is {2:C}", Pair.Desc, ResultA, StdDeduct)
         .CalcDesc.Add(Msg)

         Msg = String.Format("{0:C} reduced by {1:C} is {2:C}", ResultA, StdDeduct, .TaxableEarnings)
         .CalcDesc.Add(Msg)

         TotalEarnings = mEarningsWrapper.GetTotalEarnings(pbTaxObjId.NotSet)
         ThisEarnings = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
         Factor = 1D
         If TotalEarnings <> 0D Then Factor = ThisEarnings / TotalEarnings

         FedWHTotal = mFedTaxObj.EmployeeTaxes(0).Tax
         If FedWHTotal < 0D Then FedWHTotal = -1 * FedWHTotal
         ' StdDeduct is reused here for the per-period prorated federal amount, which is not
         ' annualized. It is printed only, never subtracted.
         StdDeduct = Math.Round(FedWHTotal * Factor, 2, MidpointRounding.AwayFromZero)

         ' The proration line is written only when part of the earnings belong elsewhere.
         If Factor <> 1D Then
            Msg = String.Format("Prorated ({0:F}%) of Federal W/H of {1:C} is {2:C}", Factor * 100D, FedWHTotal, StdDeduct)
            .CalcDesc.Add(Msg)
         End If

         ' This matches the value subtracted in OtherPreTaxCredit: the annualized amount times
         ' Factor, rounded to cents.
         ResultA = Math.Round(Annualize(FedWHTotal) * Factor, 2, MidpointRounding.AwayFromZero)

         Msg = String.Format("Federal witholding of {0:C} annualized is {1:C}", StdDeduct, ResultA)
         .CalcDesc.Add(Msg)

         ' StdDeduct now holds the taxable amount before the federal subtraction, so the final
         ' message can show before and after.
         StdDeduct = .TaxableEarnings
         .TaxableEarnings -= ResultA

         If TheTax.TaxableEarnings < 0 Then TheTax.TaxableEarnings = 0

         Msg = String.Format("{0:C} reduced by {1:C} is {2:C}", StdDeduct, ResultA, TheTax.TaxableEarnings)
         .CalcDesc.Add(Msg)

      End With
   End Sub


#End Region

#Region "GetStdDeduction"
   ' Alabama Deduction between taxable earnings and Federal income tax liability
   ' Optional standard deduction based on filing status


   Private Function GetStdDeduction(ByVal TheTax As alteviaTax) As Double
      ' The function returns the standard deduction for the selected status. It uses the full
      ' LowLimit amount up to BaseDeduct and the floor MinDeduct from HighLimit upward. In
      ' between, the deduction falls by DeductReduct for each OverLimit step. The statuses that do
      ' not set these values use the defaults below.
      Dim TotalDeduct As Double

      Dim BaseDeduct As Double
      Dim HighLimit As Double
      Dim DeductReduct As Double
      Dim OverLimit As Double
      Dim LowLimit As Double
      Dim MinDeduct As Double
      Dim zWork As String
      Dim Pair As alteviaCodeDescPair
      Dim i As Integer


      BaseDeduct = 26000
      HighLimit = 35500
      DeductReduct = 0
      OverLimit = 500

      With TheTax
         Pair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
         zWork = Pair.Code

         ' Codes are matched without regard to case. A code that no Case matches leaves LowLimit
         ' and MinDeduct at zero, so the function returns 0.
         Select Case zWork
            Case "0"
               DeductReduct = 25
               MinDeduct = 2500
               LowLimit = 3000
            ' Exempt and flat-percent statuses get no standard deduction.
            Case "X"
               Return 0
            Case "L"
               Return 0
            Case "S"
               DeductReduct = 25
               MinDeduct = 2500
               LowLimit = 3000
            ' M1 uses half-width limits and smaller steps of 250, with 88 taken off for each step.
            Case "M1"
               BaseDeduct = 13000
               HighLimit = 17500
               DeductReduct = 88
               OverLimit = 250
               MinDeduct = 2500
               LowLimit = 4250
            Case "M2"
               DeductReduct = 175
               MinDeduct = 5000
               LowLimit = 8500
            Case "H"
               DeductReduct = 135
               MinDeduct = 2500
               LowLimit = 5200
         End Select
         '
         ' Figure the exact value of the standard deduction
         '
         If .TaxableEarnings <= BaseDeduct Then
            ' For earnings at or below BaseDeduct, LowLimit is used in full. For example, S at
            ' 20,000 gets 3,000.
            TotalDeduct = LowLimit
         ElseIf .TaxableEarnings >= HighLimit Then
            TotalDeduct = MinDeduct
         Else
            '
            ' In between, figure it
            '
            i = CInt(.TaxableEarnings - BaseDeduct) \ CInt(OverLimit)
            ' The +1 means one step is taken as soon as earnings pass BaseDeduct. For example, S
            ' at 30,000: 4,000 over gives 8 steps, plus 1 makes 9, and 3,000 - 9×25 = 2,775. M2 at
            ' 27,300 gives 3 steps, and 8,500 - 525 = 7,975. CInt rounds to the nearest whole
            ' number, so 499.60 over counts as 500 and adds a step.
            i += 1
            ' Max keeps the stepped value from going below MinDeduct just under HighLimit. For
            ' example, M2 at 35,000 gives 19 steps and 5,175, which is still above 5,000.
            TotalDeduct = Math.Max(LowLimit - i * DeductReduct, MinDeduct)

         End If
      End With

      Return TotalDeduct
   End Function


#End Region

#Region "Standard Exempt Desc"
   ''' <summary>
   ''' When the selected status's amount is zero, only a message is written. That covers statuses 0,
   ''' L and X, and the message names status '0' in all three cases.
   ''' </summary>
   Protected Overrides Sub StandardExemptionDesc(ByVal TheTax As alteviaTax)
      Dim Msg As String = ""
      Dim ResultA As Double
      Dim Pair As alteviaCodeDescPair

      With TheTax
         Pair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
         ' If Exempt, still do allowance, but do not compute withholding
         If Pair.Value = 0 Then
            Msg = String.Format("Status '0'; Personal Exemption is $0.00")
            .CalcDesc.Add(Msg)
         Else
            ResultA = .TaxableEarnings
            ' The personal exemption amount comes from the pick list, for example 3,000 for H or
            ' M2. The result is clamped at zero.
            .TaxableEarnings -= Pair.Value
            If .TaxableEarnings < 0 Then .TaxableEarnings = 0
            Msg = String.Format("{0:N2} reduced by Personal Exemption of {1:N2} is {2:C}", ResultA, Pair.Value, .TaxableEarnings)
            .CalcDesc.Add(Msg)
         End If
      End With

   End Sub


#End Region

#Region "PreTaxAllowances"
   ''' <summary>
   ''' The dependent value is sized from annualized taxable earnings taken from the earnings wrapper
   ''' with the W/H recognizer, not from TheTax.TaxableEarnings. Deductions already applied to
   ''' TheTax do not move the tier.
   ''' </summary>
   Protected Overrides Sub PreTaxAllowances(ByVal TheTax As alteviaTax)
      Dim DependentValue As Double
      Dim AnnualizedTaxableEarnings As Double
      Dim NumDependents As Double

      AnnualizedTaxableEarnings = Annualize(mEarningsWrapper.TaxableEarnings(mTaxObjId, pbExclude.WH, TheTax.SelectedDefinition.PreTaxRec))
      ' A negative earnings figure is made positive before the tier is chosen.
      If AnnualizedTaxableEarnings < 0 Then AnnualizedTaxableEarnings = -1 * AnnualizedTaxableEarnings

      With TheTax
         ' PromptValues(1) is the Dependents prompt, the second prompt added in InitWH.
         NumDependents = CDbl(.PromptValues(1))
         If NumDependents <> 0 Then
            ' Adjust the number of dependants if primary claims no exemption
            '
            With .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
               ' Status "0" ends the method before any change, so dependents are ignored for that
               ' status.
               If .Code = "0" Then
                  NumDependents = 0
                  Exit Sub
               End If
            End With

            ' Set the dependent value
            '
            Select Case AnnualizedTaxableEarnings
               ' Tiers are inclusive at their upper edge: 50,000 still gets 1,000 and 100,000
               ' still gets 500. For example, 2 dependents at 60,000 annualized subtract 2 × 500 =
               ' 1,000.
               Case Is <= 50000
                  DependentValue = mStdAllow '1000
               Case Is <= 100000
                  DependentValue = 500
               Case Else
                  DependentValue = 300
            End Select
            ' Adjust the AnnualizedTaxableEarnings
            .TaxableEarnings -= (CDbl(.PromptValues(1)) * DependentValue)
            ' The dependent reduction cannot push taxable earnings below zero.
            If .TaxableEarnings < 0 Then .TaxableEarnings = 0
         End If
      End With
   End Sub

#End Region

#Region "PreTax Allowances Desc"
   'Gross Earnings                                  Dependent Value
   'Up to $50,000                                   $1000
   'Exceeding $50,000 but not over $100,000         $500
   'Over $100,000                                   $300

   Protected Overrides Sub PreTaxAllowancesDesc(ByVal TheTax As alteviaTax)
      ' This repeats PreTaxAllowances with the same tiers and the same early exit for status "0".
      ' It adds a line to CalcDesc at each step, so any change to the tiers must be made in both
      ' methods.
      Dim Msg As String = ""
      Dim NumDependents As Double
      Dim DependentValue As Double
      Dim Pair As alteviaCodeDescPair
      Dim ResultA As Double
      Dim AnnualizedTaxableEarnings As Double

      AnnualizedTaxableEarnings = Annualize(mEarningsWrapper.TaxableEarnings(mTaxObjId, pbExclude.WH, TheTax.SelectedDefinition.PreTaxRec))
      If AnnualizedTaxableEarnings < 0 Then AnnualizedTaxableEarnings = -1 * AnnualizedTaxableEarnings

      With TheTax
         NumDependents = CDbl(.PromptValues(1))
         If NumDependents <> 0 Then
            Pair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            If Pair.Code = "0" Then
               Msg = String.Format("Marital code of '0', Number of dependents changed to 0")
               .CalcDesc.Add(Msg)
               Exit Sub
            End If

            ' These thresholds must match the ones in PreTaxAllowances, or the printed dependent
            ' value will differ from the one actually used.
            Select Case AnnualizedTaxableEarnings
               Case Is <= 50000
                  DependentValue = mStdAllow '1000
               Case Is <= 100000
                  DependentValue = 500
               Case Else
                  DependentValue = 300
            End Select

            Msg = String.Format("Gross income of {0:C}; the value of a dependent is {1:C}", AnnualizedTaxableEarnings, DependentValue)
            .CalcDesc.Add(Msg)

            ResultA = .TaxableEarnings
            .TaxableEarnings -= (CDbl(.PromptValues(1)) * DependentValue)

            If .TaxableEarnings < 0 Then .TaxableEarnings = 0

            ' The message shows the dependent count and the value of each dependent, for example
            ' "$5,000.00 reduced by 2(Dependents=500) is $4,000.00".
            Msg = String.Format("{0:C} reduced by {1:N0}({2}={3:N0}) is {4:C}", ResultA, CDbl(.PromptValues(1)), "Dependents", DependentValue, .TaxableEarnings)
            .CalcDesc.Add(Msg)
         End If
      End With
   End Sub

#End Region
End Class
