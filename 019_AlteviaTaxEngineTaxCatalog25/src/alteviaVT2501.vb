' Builds Vermont's withholding setup once in the shared constructor. It has two stepped-rate
' tables keyed S and M, matching the Single and Married status codes, and a withholding
' description with status, exemptions, flat-percent and added-withholding prompts. Init sets the
' identity, dates and 8.75% default rates before InitWH reads mDeftSupRate. The instance
' constructor copies the shared values to the base class, sets the form and guide names, and then
' calls the base initialisers.
Option Compare Text
Option Explicit On
Option Strict On
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

Partial Public NotInheritable Class alteviaVT2501
   Inherits alteviaTaxObject
#Region " Configuration "
#Region " Master Data Declarations "
   ''' <summary>
   ''' Shared master data, filled once by Init and copied into the base fields for each instance.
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

#Region " Withholding "
   ''' <summary>
   ''' The per-exemption amount, used only as the AssocValue of the Exemptions prompt.
   ''' </summary>
   Private Const mStdAllow As Double = 5300
#End Region

#End Region

#Region " Constructors "

#Region " InitWH "
   Private Shared Sub InitWH()

      Dim aTheRegWHDef As New alteviaTaxDefinition
      With aTheRegWHDef
         ' Stepped rates; the flat default comes from mDeftSupRate, so Init sets it first.
         .TaxRateType = pbTaxRateType.pbStepRateTax
         .Name = "W/H"
         .ReqWholeDollarRound = False
         .DeftRate = mDeftSupRate
         .PreTaxRec = New alteviaPreTaxRecognizer(True)
         .PreTaxRec.RecognizePlan(pbPreTaxType.Section125) = True
         .PreTaxRec.RecognizePlan(pbPreTaxType.IRA401k) = True
         .TaxTables = New alteviaTaxTables
         ' Wages up to 3,825 fall in a 0% row. Each later base is the tax accrued below its floor:
         ' 1,654.90 = 3.35% of 49,400, and 6,294.70 = 1,654.90 + 6.6% of 70,300. So 60,000 gives
         ' 1,654.90 + 6.6% of 6,775 = 2,102.05.
         With .TaxTables.Add("S")
            .Add(253525, 16174.7, 0.0875)
            .Add(123525, 6294.7, 0.076)
            .Add(53225, 1654.9, 0.066)
            .Add(3825, 0, 0.0335)
            .Add(0, 0, 0)
         End With
         ' The married table has the same rates with higher floors; for example, 2,763.75 = 3.35%
         ' of 82,500 and 10,482.45 = 2,763.75 + 6.6% of 116,950.
         With .TaxTables.Add("M")
            .Add(315475, 18428.25, 0.0875)
            .Add(210925, 10482.45, 0.076)
            .Add(93975, 2763.75, 0.066)
            .Add(11475, 0, 0.0335)
            .Add(0, 0, 0)
         End With
      End With


      Dim aTheRegWHDec As New alteviaTaxDescription
      With aTheRegWHDec
         .ExcludeCode = pbExclude.WH
         .ShortName = "W/H"
         mEmpTaxDecs.Add(aTheRegWHDec)
         .LongName = "Withholding Tax"
         .TaxDefinitions = New alteviaTaxDefinitions
         .TaxType = pbTaxType.Withholding
         .TaxDefinitions.Add(aTheRegWHDef)

#Region "Tax Prompts"
         Dim aPromptPickList As New alteviaPickList
         ' S and M must match the table keys above; L and X have no table of their own.
         aPromptPickList.Add("S", "Single")
         aPromptPickList.Add("M", "Married")
         aPromptPickList.Add("L", "L-Flat %")
         aPromptPickList.Add("X", "Exempt")
         Dim aTheStatusPrompt As New alteviaPrompt
         With aTheStatusPrompt
            .PickList = aPromptPickList
            .Desc = "Status"
            .Type = pbPromptType.Select
            .ValueType = pbPromptValueType.ann
            ' Defaults to M, the Married table.
            .DeftValue = "M"
         End With
         .UIPrompts.Add(aTheStatusPrompt)

         Dim aTheAllowancePrompt As New alteviaPrompt
         With aTheAllowancePrompt
            .Desc = "Exemptions"
            .Type = pbPromptType.ExemptionsSelect
            .SubType = pbPromptSubType.AddExemptionsOverrides
            .ValueType = pbPromptValueType.money
            .DeftValue = 0
            .AssocValue = mStdAllow
            .PromptWhen = pbPromptWhen.UseCalcValue
            .DependentsOnPrompt = aTheStatusPrompt
            ' Exemptions are tied to the status prompt for X and L, and Flat % for L only; new
            ' status codes must be added to these lists.
            .DependentsOnValuesArray = New ArrayList(2) From {"X", "L"}
         End With
         .UIPrompts.Add(aTheAllowancePrompt)

         Dim aFlatPercPrompt As New alteviaPrompt
         With aFlatPercPrompt
            .Desc = "Flat %"
            .Type = pbPromptType.Write
            .ValueType = pbPromptValueType.per
            ' Starts at 8.75%, the top bracket rate shared with the definition.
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
#End Region
      End With

   End Sub
#End Region


#Region " InitOtherTaxes "
   ''' <summary>
   ''' Empty, so withholding is the only employee description and there are no employer taxes.
   ''' </summary>
   Private Shared Sub InitOtherTaxes()

   End Sub
#End Region


   ''' <summary>
   ''' Builds each instance from the shared data; no demo status is set here.
   ''' </summary>
   Friend Sub New(ByVal IsDemo As Boolean)
      mIsDemo = IsDemo


#Region "Master Data Setup"
      ' Passes this class's configuration to the base fields before the base initialisers run.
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
      mW4Link = "https://tax.vermont.gov/sites/tax/files/documents/W-4VT.pdf"
      mW4Name = "W-4VT"
      mTaxGuideLink = "https://tax.vermont.gov/sites/tax/files/documents/GB-1210-2024.pdf"
      mTaxGuideName = "Withholding Information"


      ' Called last, once the base fields and the form and guide names are set.
      InitEmpTaxes()
      InitEmperTaxes()
   End Sub

#Region " Init "

   ''' <summary>
   ''' Runs once before first use, so every instance reuses the same tables and prompts.
   ''' </summary>
   Shared Sub New()
      Init()
   End Sub

   Private Shared Sub Init()
      mTaxObjId = pbTaxObjId.pbVT
      mTaxObjName = "Vermont"
      mEffectiveDate = DateChange.ChangeDate("1-1-2025")
      mImplementationDate = DateChange.ChangeDate("1-1-2025")
      ' The default flat rate is the top bracket rate of the W/H tables; InitWH reads it.
      mDeftSupRate = 0.0875
      mBonusRate = 0.0875
      mBonusRateTip = ""
      ' InitWH must come after the rate assignments above, because it copies mDeftSupRate into the
      ' definition and the Flat % prompt.
      InitWH()
      InitOtherTaxes()
   End Sub
#End Region

#End Region
End Class
