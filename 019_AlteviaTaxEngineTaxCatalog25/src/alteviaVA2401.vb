' Builds Virginia's withholding setup once, in the shared constructor. It creates a single
' stepped-rate table keyed N and a withholding description whose prompts cover status, exemptions,
' Blind/65, a flat percentage and added withholding. Init fixes the identity, dates and default
' rates and then calls InitWH, which reads mDeftSupRate. Each instance constructor copies the
' shared data into the base class fields before calling the base initialisers. The standard
' exemption here is 8,500, attached to the Normal status entry.
Option Compare Text
Option Explicit On
Option Strict On
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

Partial Public NotInheritable Class alteviaVA2401
   Inherits alteviaTaxObject
#Region " Configuration "
#Region " Master Data Declarations "
   ''' <summary>
   ''' Shared master data, set once by Init and passed to each instance by the constructor.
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
   ''' These amounts feed the prompts rather than any arithmetic here: 930 goes to Exemptions, 800
   ''' to Blind/65, and 8,500 to the Normal pick-list entry.
   ''' </summary>
   Private Const mStdAllow As Double = 930
   Private Const mBlindAllow As Double = 800
   Private Const mStdExemption As Double = 8500
#End Region

#Region " Constructors "

#Region " InitWH "
   Private Shared Sub InitWH()

      Dim aWHDef As New alteviaTaxDefinition
      With aWHDef
         .TaxRateType = pbTaxRateType.pbStepRateTax
         .Name = "W/H"
         .ReqWholeDollarRound = False
         ' This reads mDeftSupRate, so the rate must already be assigned when Init calls InitWH.
         .DeftRate = mDeftSupRate
         .PreTaxRec = New alteviaPreTaxRecognizer(True)
         .PreTaxRec.RecognizePlan(pbPreTaxType.Section125) = True
         .PreTaxRec.RecognizePlan(pbPreTaxType.IRA401k) = True
         .TaxTables = New alteviaTaxTables
         ' N is the only table. Each base amount is the tax due at its floor: 60 = 2% of 3,000,
         ' 120 = 60 + 3% of 2,000, and 720 = 120 + 5% of 12,000. Taxable wages of 10,000 therefore
         ' give 120 + 5% of 5,000 = 370.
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
         ' The standard exemption rides on the Normal entry; the flat and exempt entries carry no
         ' amount.
         aPromptPickList.Add("N", "Normal", mStdExemption, "N")
         aPromptPickList.Add("L", "L-Flat %")
         aPromptPickList.Add("X", "Exempt")

         Dim aTheStatusPrompt As New alteviaPrompt
         With aTheStatusPrompt
            .PickList = aPromptPickList
            .Desc = "Status"
            ' N is the default because it is the only status with a table.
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
            ' X and L are the status codes the exemption prompts depend on; the Blind/65 prompt
            ' repeats the same pair, and Flat % uses L alone. A change to the status codes must
            ' touch all three.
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
            ' Defaults to the same 5.75% as the top bracket, via mDeftSupRate.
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
   ''' Adds nothing, so no employer taxes exist and withholding is the sole employee description.
   ''' </summary>
   Private Shared Sub InitOtherTaxes()

   End Sub
#End Region


   ''' <summary>
   ''' Instance setup uses the data the shared constructor has already built; the demo status is
   ''' always N.
   ''' </summary>
   Friend Sub New(ByVal IsDemo As Boolean)
      mIsDemo = IsDemo
      mDemoStatus = "N"

#Region "Master Data Setup"
      ' Copies the shared configuration into the base fields, so the base initialisers below work
      ' from this class's values.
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


      ' Base initialisers run only after every base field above is assigned.
      InitEmpTaxes()
      InitEmperTaxes()
   End Sub

#Region " Init "

   ''' <summary>
   ''' Runs once per process before first use, so all instances share the single build done by Init.
   ''' </summary>
   Shared Sub New()
      Init()
   End Sub

   Private Shared Sub Init()
      mTaxObjId = pbTaxObjId.pbVA
      mTaxObjName = "Virginia"
      ' Catalog 2024 takes this class for all of 2024, and from 4/1/2024 by implementation date.
      mEffectiveDate = DateChange.ChangeDate("1-1-2024")
      mImplementationDate = DateChange.ChangeDate("4-1-2024")
      ' The default flat rate is the top bracket rate of the W/H table; InitWH reads it.
      mDeftSupRate = 0.0575
      mBonusRate = 0.0575
      mBonusRateTip = ""
      ' Withholding is built before the empty InitOtherTaxes, so it is the first employee
      ' description in the list.
      InitWH()
      InitOtherTaxes()
   End Sub
#End Region

#End Region
End Class
