' Builds Washington's employee deductions once in the shared constructor. There is no withholding:
' the two descriptions are Family Paid Leave, a rate capped by a wage limit, and WA Cares, a flat
' percent of wages. Each is a table-driven definition with no pre-tax plans switched on, and each
' has a percent prompt whose default equals its rate. The instance constructor copies the shared
' identity, dates and lists into the base before calling the base initialisers.
Option Compare Text
Option Explicit On
Option Strict On
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

Partial Public NotInheritable Class alteviaWA2401
   Inherits alteviaTaxObject
#Region " Configuration "

#Region " Master Data Declarations "
   ''' <summary>
   ''' Shared master data filled by Init and copied to each instance's base fields.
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

#Region " FPL "
   ''' <summary>
   ''' The three values must stay consistent: 176,100 × 0.0074 = 1,303.14, so the fixed amount above
   ''' the cap equals the tax at the cap.
   ''' </summary>
   Private Const mMaxFplwages As Double = 176100
   Private Const mFplRate As Double = 0.0074
   Private Const mMaxFplTax As Double = 1303.14
#End Region

#Region " WAC "
   Private Const mWACRate As Double = 0.0058
#End Region

#End Region

#Region " Constructors "

#Region " InitWH "
   ''' <summary>
   ''' Empty, so Washington has no withholding description.
   ''' </summary>
   Private Shared Sub InitWH()
   End Sub
#End Region

#Region " InitOtherTaxes "
   Private Shared Sub InitOtherTaxes()
#Region " FPL "

      Dim aFPLPrompt As alteviaPrompt
      Dim aFPLTax As alteviaTaxTable
      Dim aFPLD As New alteviaTaxDefinition
      Dim aFPLDec As New alteviaTaxDescription
      aFPLPrompt = New alteviaPrompt
      With aFPLD
         .Name = "FPL"
         ' No pre-tax plan is enabled, so pre-tax deductions are not recognised for FPL.
         .PreTaxRec = New alteviaPreTaxRecognizer(False)
         .TaxRateType = pbTaxRateType.Tables
         ' Two rows: 0.74% from zero up to the cap, and above it a 0% rate on a 1,303.14 base. For
         ' example, 100,000 gives 740, while any amount past 176,100 stays at 1,303.14.
         aFPLTax = .TaxTables.Add("FPL")
         aFPLTax.Add(mMaxFplwages, mMaxFplTax, 0)
         aFPLTax.Add(0, 0, mFplRate)
      End With

      aFPLDec = New alteviaTaxDescription
      With aFPLDec
         .TaxDefinitions = New alteviaTaxDefinitions
         .TaxDefinitions.Add(aFPLD)
         .ExcludeCode = pbExclude.EE1
         .ShortName = "FPL"
         .LongName = "Family Paid Leave"
         .TaxType = pbTaxType.SpecialDeduction2
         aFPLPrompt = New alteviaPrompt
         With aFPLPrompt
            .Desc = "FPL %"
            .Type = pbPromptType.FPL
            .ValueType = pbPromptValueType.per
            ' The prompt starts at the same rate as the table.
            .DeftValue = mFplRate
         End With
         .UIPrompts.Add(aFPLPrompt)
         mEmpTaxDecs.Add(aFPLDec)
      End With

#End Region

#Region " WAC "

      Dim aWACDec As New alteviaTaxDescription
      Dim aWACD As New alteviaTaxDefinition
      Dim aWACTax As alteviaTaxTable

      With aWACD
         .Name = "WAC"
         .PreTaxRec = New alteviaPreTaxRecognizer(False)
         .TaxRateType = pbTaxRateType.PercentofDollar
         aWACTax = New alteviaTaxTable
         ' A single row from zero at 0.58%, so WA Cares has no cap in this table; 1,000 of wages
         ' gives 5.80.
         aWACTax = .TaxTables.Add("WAC")
         aWACTax.Add(0, 0, mWACRate)
      End With

      With aWACDec
         .TaxDefinitions = New alteviaTaxDefinitions
         .TaxDefinitions.Add(aWACD)
         .ExcludeCode = pbExclude.EE2
         .ShortName = "WACF"
         .LongName = "WA Cares Fund"
         .TaxType = pbTaxType.SpecialDeduction2
         Dim aWACPrompt As alteviaPrompt
         aWACPrompt = New alteviaPrompt
         With aWACPrompt
            .Desc = "WACF %"
            .Type = pbPromptType.FPL
            .ValueType = pbPromptValueType.per
            ' The prompt's default matches the WAC table rate, so change both together.
            .DeftValue = mWACRate
         End With
         .UIPrompts.Add(aWACPrompt)
         mEmpTaxDecs.Add(aWACDec)
      End With

#End Region

   End Sub
#End Region

   ''' <summary>
   ''' Copies only the identity, dates and description lists into the base before running the base
   ''' initialisers.
   ''' </summary>
   Friend Sub New(ByVal IsDemo As Boolean)
      mIsDemo = IsDemo

#Region "Master Data Setup"
      MyBase.mImplementationDate = mImplementationDate
      MyBase.mTaxObjId = mTaxObjId
      MyBase.mTaxObjName = mTaxObjName
      MyBase.mEffectiveDate = mEffectiveDate
      MyBase.mEmpTaxDecs = mEmpTaxDecs
      MyBase.mEmperTaxDecs = mEmperTaxDecs
#End Region

      InitEmpTaxes()
      InitEmperTaxes()

   End Sub

#Region " Init "

   ''' <summary>
   ''' Runs once before first use, so all instances share the single build done by Init.
   ''' </summary>
   Shared Sub New()
      Init()
   End Sub

   Private Shared Sub Init()
      mTaxObjId = pbTaxObjId.WA
      mTaxObjName = "Washington"
      mEffectiveDate = DateChange.ChangeDate("1-1-2024")
      mImplementationDate = DateChange.ChangeDate("1-1-2024")
      ' FPL is added before WA Cares, matching their exclude codes.
      InitWH()
      InitOtherTaxes()
   End Sub
#End Region

#End Region
End Class
