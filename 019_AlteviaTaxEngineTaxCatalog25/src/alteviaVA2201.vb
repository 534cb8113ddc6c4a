' Builds Virginia's withholding setup once, through the shared constructor. The setup is a
' stepped-rate table under the single key N, plus a withholding description carrying status,
' exemption, Blind/65, flat-percent and added-withholding prompts, together with the dates and
' default rates. Init sets the rates before calling InitWH, which copies mDeftSupRate into the
' definition and the Flat % prompt. Each instance constructor then copies the shared values into
' the base class fields and calls the base initialisers last. Option Compare Text makes string
' comparisons in this file case-insensitive.
Option Compare Text
Option Explicit On
Option Strict On
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

Partial Public NotInheritable Class alteviaVA2201
   Inherits alteviaTaxObject
#Region " Configuration "
#Region " Master Data Declarations "
   ''' <summary>
   ''' Shared master data, filled once by Init and copied into every instance by the constructor.
   ''' </summary>
   Private Shared mTaxObjId As pbTaxObjId
   Private Shared mTaxObjName As String
   Private Shared mEffectiveDate As Date
   Private Shared mImplementationDate As Date
   Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
   Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
   Private Shared mDeftSupRate As Double
   Private Shared mBonusRate As Double
   Private Shared mBonusRateTip As String = ""
#End Region

   ''' <summary>
   ''' These amounts are not used in arithmetic here: they become the AssocValue of the Exemptions
   ''' and Blind/65 prompts and the amount attached to the Normal pick-list entry.
   ''' </summary>
   Private Const mStdAllow As Double = 930
   Private Const mBlindAllow As Double = 800
   Private Const mStdExemption As Double = 8000
#End Region

#Region " Constructors "

#Region " InitWH "
   Private Shared Sub InitWH()

      Dim aWHDef As New alteviaTaxDefinition
      With aWHDef
         ' The definition's flat default rate comes from mDeftSupRate, so Init must assign that
         ' rate before it calls InitWH.
         .TaxRateType = pbTaxRateType.pbStepRateTax
         .Name = "W/H"
         .ReqWholeDollarRound = False
         .DeftRate = mDeftSupRate
         .PreTaxRec = New alteviaPreTaxRecognizer(True)
         .PreTaxRec.RecognizePlan(pbPreTaxType.Section125) = True
         .PreTaxRec.RecognizePlan(pbPreTaxType.IRA401k) = True
         .TaxTables = New alteviaTaxTables
         ' N is the only table, matching the N status code. Brackets are added from the highest
         ' floor down. Each base amount is the tax accrued below its floor: 120 = 60 + 3% of
         ' 2,000, and 720 = 120 + 5% of 12,000. So 20,000 gives 720 + 5.75% of 3,000 = 892.50.
         With .TaxTables.Add("N")
            Dim aBracket As alteviaTaxBracket
            aBracket = .Add(17000, 720, 0.0575)
            aBracket = .Add(5000, 120, 0.05)
            aBracket = .Add(3000, 60, 0.03)
            aBracket = .Add(0, 0, 0.02)
         End With
      End With

      Dim aWHDec As New alteviaTaxDescription
      With aWHDec
         .ExcludeCode = pbExclude.WH
         .ShortName = "W/H"
         mEmpTaxDecs.Add(aWHDec)
         .LongName = "Withholding Tax"
         .TaxDefinitions = New alteviaTaxDefinitions
         .TaxType = pbTaxType.Withholding
         .TaxDefinitions.Add(aWHDef)
         Dim aPromptPickList As New alteviaPickList
         ' Only the Normal entry carries the standard exemption amount; L and X are added with a
         ' code and a label only.
         aPromptPickList.Add("N", "Normal", mStdExemption, "N")
         aPromptPickList.Add("L", "L-Flat %")
         aPromptPickList.Add("X", "Exempt")

         Dim aTheStatusPrompt As New alteviaPrompt
         With aTheStatusPrompt
            .PickList = aPromptPickList
            .Desc = "Status"
            ' Defaults to N, the only status that has a tax table here.
            .DeftValue = "N"
            .Type = pbPromptType.Select
            .ValueType = pbPromptValueType.ann
         End With
         .UIPrompts.Add(aTheStatusPrompt)

         Dim aTheAllowancePrompt As New alteviaPrompt
         With aTheAllowancePrompt
            .Desc = "Exemptions"
            .Type = pbPromptType.ExemptionsSelect
            .SubType = pbPromptSubType.AddExemptionsOverrides
            .ValueType = pbPromptValueType.money
            .AssocValue = mStdAllow
            .PromptWhen = pbPromptWhen.UseCalcValue
            .DependentsOnPrompt = aTheStatusPrompt
            ' Both exemption prompts are tied to the status prompt through the codes X and L,
            ' while Flat % is tied to L alone. A new status code means keeping these three lists
            ' in step with the pick list.
            .DependentsOnValuesArray = New ArrayList(2) From {"X", "L"}
         End With
         .UIPrompts.Add(aTheAllowancePrompt)

         Dim aBlindPrompt As New alteviaPrompt
         With aBlindPrompt
            .Desc = "Blind/65"
            .Type = pbPromptType.ExemptionsSelect
            .SubType = pbPromptSubType.AddExemptionsOverrides
            .ValueType = pbPromptValueType.money
            .AssocValue = mBlindAllow
            .PromptWhen = pbPromptWhen.UseCalcValue
            .DependentsOnPrompt = aTheStatusPrompt
            .DependentsOnValuesArray = New ArrayList(2) From {"X", "L"}
         End With
         .UIPrompts.Add(aBlindPrompt)

         Dim aFlatPercPrompt As New alteviaPrompt
         With aFlatPercPrompt
            .Desc = "Flat %"
            .Type = pbPromptType.Write
            .ValueType = pbPromptValueType.per
            ' Starts at mDeftSupRate, the same 5.75% as the top bracket.
            .DeftValue = mDeftSupRate
            .PromptWhen = pbPromptWhen.OnSelect
            .DependentsOnPrompt = aTheStatusPrompt
            .DependentsOnValuesArray = New ArrayList(1) From {"L"}
         End With
         .UIPrompts.Add(aFlatPercPrompt)

         Dim anAddWHprompt As New alteviaPrompt
         With anAddWHprompt
            .Desc = "Added W/H"
            .Type = pbPromptType.OngoingAmount
            .ValueType = pbPromptValueType.pbDouble
            .DeftValue = 0
         End With
         .UIPrompts.Add(anAddWHprompt)
      End With

   End Sub
#End Region


#Region " InitOtherTaxes "
   ''' <summary>
   ''' Empty, so the employer description list stays empty and withholding is the only employee
   ''' description.
   ''' </summary>
   Private Shared Sub InitOtherTaxes()

   End Sub
#End Region


   ''' <summary>
   ''' Runs for each instance after the shared constructor has built the master data; the demo
   ''' status is fixed at N.
   ''' </summary>
   Friend Sub New(ByVal IsDemo As Boolean)
      mIsDemo = IsDemo
      mDemoStatus = "N"

#Region "Master Data Setup"
      ' Hands this class's shared configuration to the base fields before the base initialisers
      ' run.
      MyBase.mImplementationDate = mImplementationDate
      MyBase.mTaxObjId = mTaxObjId
      MyBase.mTaxObjName = mTaxObjName
      MyBase.mEffectiveDate = mEffectiveDate
      MyBase.mEmpTaxDecs = mEmpTaxDecs
      MyBase.mEmperTaxDecs = mEmperTaxDecs
      MyBase.mDeftSupRate = mDeftSupRate
      MyBase.mBonusRate = mBonusRate
      MyBase.mBonusRateTip = mBonusRateTip
#End Region
      MyBase.mDeftSupRate = mDeftSupRate
      MyBase.mBonusRate = mBonusRate
      MyBase.mBonusRateTip = mBonusRateTip
      mTaxGuideLink = "https://www.tax.virginia.gov/sites/default/files/vatax-pdf/employer-withholding-instructions.pdf"
      mTaxGuideName = "Witholding Guide"
      mW4Name = "VA-4"
      mW4Link = "http://www.tax.virginia.gov/documents/VA-4%20%20final.pdf"


      ' Called last, once the base fields already hold this class's data.
      InitEmpTaxes()
      InitEmperTaxes()
   End Sub

#Region " Init "

   ''' <summary>
   ''' Runs once before the class is first used, so every instance reuses the tables and prompts
   ''' built by Init.
   ''' </summary>
   Shared Sub New()
      Init()
   End Sub

   Private Shared Sub Init()
      mTaxObjId = pbTaxObjId.pbVA
      mTaxObjName = "Virginia"
      ' Catalog 2022 revision 2022-D.3: Virginia std. exemption from $4,500 to $8,000.
      mEffectiveDate = DateChange.ChangeDate("10-1-2022")
      mImplementationDate = DateChange.ChangeDate("10-6-2022")
      ' The default flat rate is the top bracket rate of the W/H table; InitWH reads it.
      mDeftSupRate = 0.0575
      mBonusRate = 0.0575
      mBonusRateTip = ""
      ' InitWH runs before InitOtherTaxes, so withholding is the first employee description added.
      InitWH()
      InitOtherTaxes()
   End Sub
#End Region

#End Region
End Class
