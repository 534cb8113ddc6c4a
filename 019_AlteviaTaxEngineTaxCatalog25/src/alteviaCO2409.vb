' Builds the Colorado tax object for this catalog revision. The shared constructor runs Init once.
' Init sets the identity, the dates, the default supplemental and bonus rates, and the guide and
' form fields. It then fills the shared employee collection through InitWH and InitOtherTaxes:
' withholding first, then the occupational privilege tax, then family paid leave. Each instance
' constructor copies these shared fields into the base class fields and then calls InitEmpTaxes
' and InitEmperTaxes. Option Compare Text makes string comparisons in this file case-insensitive.
Option Compare Text

Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2

Partial Public NotInheritable Class alteviaCO2409
   Inherits alteviaTaxObject

   ' added prompts here
   '   Occupational Privilege tax
   '   FPL

   Private Shared mTaxObjId As pbTaxObjId
   ''' <summary>
   ''' These shared fields are written only by Init, which the shared constructor runs before any
   ''' instance constructor reads them.
   ''' </summary>
   Private Shared mTaxObjName As String
   Private Shared mEffectiveDate As Date
   Private Shared mImplementationDate As Date

   ''' <summary>
   ''' Entries are added in a fixed order: W/H, occupational privilege, FPL.
   ''' </summary>
   Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
   Private Shared mEmperTaxDecs As New alteviaTaxDescriptions

   Private Shared mDeftSupRate As Double
   Private Shared mBonusRate As Double
   Private Shared mBonusRateTip As String = ""

   Private Shared mTaxGuideLink As String
   Private Shared mTaxGuideName As String

   Private Shared mW4Name As String
   Private Shared mW4Link As String

   'FPL
   Private Const mMaxFplwages As Double = 168600
   Private Const mFplRate As Double = 0.009
   ''' <summary>
   ''' The maximum tax equals the wage cap times the rate: 168600 × 0.009 = 1517.4.
   ''' </summary>
   Private Const mMaxFplTax As Double = 1517.4

   ''' <summary>
   ''' Selector25 returns this class for an implementation date of Dec 30 (revision 2025-X, in
   ''' force Jan 1, 2026). The Colorado rates, guide and form are those of alteviaCO2401.
   ''' </summary>
   Private Shared Sub Init()
      mTaxObjId = pbTaxObjId.pbCO
      mTaxObjName = "Colorado"
      mEffectiveDate = ChangeDate("1-1-2026")
      mImplementationDate = ChangeDate("12-30-2025")
      ' InitWH reads mDeftSupRate for the table rows, DeftRate and the Flat % default.
      mDeftSupRate = 0.04
      ' The bonus rate differs from the 0.04 default supplemental rate.
      mBonusRate = 0.0373
      mTaxGuideLink = "https://tax.colorado.gov/withholding"
      mTaxGuideName = "2024 DR 1098"
      mW4Name = "W-4"
      mW4Link = "" ' use Tax default
      ' InitWH runs first, so W/H is employee tax 0, then the occupational tax and FPL.
      InitWH()
      ' InitOtherTaxes appends after the W/H entry, so the order of these two calls sets the
      ' position of each description.
      InitOtherTaxes()
   End Sub

   Private Shared Sub InitWH()

      Dim lTaxDef As alteviaTaxDefinition
      Dim lTaxTable As alteviaTaxTable
      Dim lPrompt As alteviaPrompt
      Dim lStatusPrompt As alteviaPrompt
      Dim lPickList As alteviaPickList
      Dim lBracket As alteviaTaxBracket

      lTaxDef = New alteviaTaxDefinition
      lTaxDef.TaxRateType = pbTaxRateType.Simple
      lTaxDef.Name = "W/H"
      ' Whole-dollar rounding applies only to this W/H definition. The other definitions in this
      ' class do not set it.
      lTaxDef.ReqWholeDollarRound = True
      lTaxDef.DeftRate = mDeftSupRate

      ' Four plan types are marked as recognized for W/H. FPL recognizes a different set.
      lTaxDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
      lTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.P125) = True
      lTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.DCA) = True
      lTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.ThreeTen) = True
      lTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.PreTax401) = True

      ' Only "S" and "M" get tables, and their keys match pick-list codes. The "L" and "X"
      ' statuses have no table here.
      lTaxTable = lTaxDef.TaxTables.Add("S")
      lBracket = lTaxTable.Add(4500, 0, mDeftSupRate)
      lBracket = lTaxTable.Add(0, 0, 0)

      lTaxTable = lTaxDef.TaxTables.Add("M")
      ' Married uses twice the Single first argument (9000 against 4500) with the same rate.
      lBracket = lTaxTable.Add(9000, 0, mDeftSupRate)
      lBracket = lTaxTable.Add(0, 0, 0)

      Dim lEmpTaxDecs As New alteviaTaxDescription
      lEmpTaxDecs.ExcludeCode = pbExclude.TX_Withholding
      lEmpTaxDecs.ShortName = "W/H"
      mEmpTaxDecs.Add(lEmpTaxDecs)
      lEmpTaxDecs.LongName = "Withholding Tax"
      lEmpTaxDecs.TaxDefinitions = New alteviaTaxDefinitions
      lEmpTaxDecs.TaxType = pbTaxType.W_H
      lEmpTaxDecs.TaxDefinitions.Add(lTaxDef)
      ' The Status prompt defaults to "M", so a new entry uses the Married table unless it is
      ' changed.
      lPickList = New alteviaPickList : lPickList.Add("S", "Single") : lPickList.Add("M", "Married") : lPickList.Add("L", "L-Flat %") : lPickList.Add("X", "Exempt")
      lStatusPrompt = New alteviaPrompt : lStatusPrompt.PickList = lPickList : lStatusPrompt.Desc = "Status" : lStatusPrompt.Type = pbPromptType.PickList : lStatusPrompt.ValueType = pbPromptValueType.String : lStatusPrompt.DeftValue = "M"
      lEmpTaxDecs.UIPrompts.Add(lStatusPrompt)

      lPrompt = New alteviaPrompt
      ' The Flat % prompt applies only while Status holds a value in DependentsOnValuesArray,
      ' which contains only "L". Its default is the 0.04 supplemental rate.
      lPrompt = New alteviaPrompt : lPrompt.Desc = "Flat %" : lPrompt.Type = pbPromptType.pbSuplemental : lPrompt.ValueType = pbPromptValueType.Double : lPrompt.DeftValue = mDeftSupRate : lPrompt.PromptWhen = pbPromptWhen.WhenDependentsOnPromptParentHasOneOfTheValuesArray : lPrompt.DependentsOnPrompt = lStatusPrompt : lPrompt.DependentsOnValuesArray = New System.Collections.ArrayList(1) : lPrompt.DependentsOnValuesArray.Add("L")
      lEmpTaxDecs.UIPrompts.Add(lPrompt)

      ' "Added W/H" is a currency amount with a default of 0, so no extra withholding applies
      ' unless one is entered.
      lPrompt = New alteviaPrompt : lPrompt.Desc = "Added W/H" : lPrompt.Type = pbPromptType.Currency : lPrompt.ValueType = pbPromptValueType.pbDouble : lPrompt.DeftValue = 0
      lEmpTaxDecs.UIPrompts.Add(lPrompt)

   End Sub

   Private Shared Sub InitOtherTaxes()

      Dim lTaxDef As alteviaTaxDefinition
      Dim lTaxTable As alteviaTaxTable
      Dim lBracket As alteviaTaxBracket

      Dim lPrompt As alteviaPrompt

      ' One description holds a definition for each city, and the employee chooses among them
      ' through a TaxDefPickList prompt.
      Dim lOccPrivTaxDec As alteviaTaxDescription = New alteviaTaxDescription
      lOccPrivTaxDec.ExcludeCode = pbExclude.TX_City_Occupational_Lic
      lOccPrivTaxDec.ShortName = "Occup Priv Tx"
      lOccPrivTaxDec.LongName = "Occupational Privilege Tax"
      lOccPrivTaxDec.TaxDefinitions = New alteviaTaxDefinitions
      lOccPrivTaxDec.TaxType = pbTaxType.City_OC
      lPrompt = New alteviaPrompt : lPrompt.Desc = lOccPrivTaxDec.ShortName : lPrompt.Tip = lOccPrivTaxDec.LongName & vbCrLf : lPrompt.Tip &= "Employee contribution" & vbCrLf : lPrompt.Tip &= "normally paid monthly."
      ' The default "<None>" matches the Name of the first definition added below, so by default
      ' the all-zero definition is selected.
      lPrompt.Type = pbPromptType.TaxDefPickList : lPrompt.ValueType = pbPromptValueType.String : lPrompt.DeftValue = "<None>" : lOccPrivTaxDec.UIPrompts.Add(lPrompt)
      mEmpTaxDecs.Add(lOccPrivTaxDec)

      lTaxDef = New alteviaTaxDefinition : lTaxTable = lTaxDef.TaxTables.Add("") : lTaxDef.Name = "<None>" : lTaxDef.PreTaxRec = New alteviaPreTaxRecognizer(False) : lTaxDef.TaxRateType = pbTaxRateType.FlatAmount
      ' The "<None>" table has one all-zero row.
      lBracket = lTaxTable.Add(0, 0, 0) : lOccPrivTaxDec.TaxDefinitions.Add(lTaxDef)

      lTaxDef = New alteviaTaxDefinition : lTaxDef.Name = "Aurora" : lTaxDef.PreTaxRec = New alteviaPreTaxRecognizer(False) : lTaxDef.TaxRateType = pbTaxRateType.FlatAmount : lTaxTable = lTaxDef.TaxTables.Add("")
      ' Each city's table has one row whose second argument is the flat amount. Aurora uses 2,
      ' Denver 5.75, Glendale 5 and Greenwood Village 2.
      lBracket = lTaxTable.Add(0, 2, 0) : lOccPrivTaxDec.TaxDefinitions.Add(lTaxDef)

      lTaxDef = New alteviaTaxDefinition : lTaxDef.Name = "Denver" : lTaxDef.PreTaxRec = New alteviaPreTaxRecognizer(False) : lTaxDef.TaxRateType = pbTaxRateType.FlatAmount : lTaxTable = lTaxDef.TaxTables.Add("")
      lBracket = lTaxTable.Add(0, 5.75, 0) : lOccPrivTaxDec.TaxDefinitions.Add(lTaxDef)

      lTaxDef = New alteviaTaxDefinition : lTaxDef.Name = "Glendale" : lTaxDef.PreTaxRec = New alteviaPreTaxRecognizer(False) : lTaxDef.TaxRateType = pbTaxRateType.FlatAmount : lTaxTable = lTaxDef.TaxTables.Add("")
      lBracket = lTaxTable.Add(0, 5, 0) : lOccPrivTaxDec.TaxDefinitions.Add(lTaxDef)

      lTaxDef = New alteviaTaxDefinition : lTaxDef.Name = "Greenwood Village" : lTaxDef.PreTaxRec = New alteviaPreTaxRecognizer(False) : lTaxDef.TaxRateType = pbTaxRateType.FlatAmount : lTaxTable = lTaxDef.TaxTables.Add("")
      lBracket = lTaxTable.Add(0, 2, 0) : lOccPrivTaxDec.TaxDefinitions.Add(lTaxDef)

      ' FPL
      lTaxDef = New alteviaTaxDefinition
      lTaxDef.Name = "PFL"
      ' Only the P132 and P132A plan types are recognized, unlike the four used for W/H.
      lTaxDef.PreTaxRec = New alteviaPreTaxRecognizer(False) : lTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.P132) = True : lTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.P132A) = True
      lTaxDef.TaxRateType = pbTaxRateType.BracketsByPeriod : lTaxTable = lTaxDef.TaxTables.Add("PFL")
      ' The first row pairs the wage cap with its maximum tax. The second row carries the 0.009
      ' rate.
      lTaxTable.Add(mMaxFplwages, mMaxFplTax, 0)
      lTaxTable.Add(0, 0, mFplRate)

      ' The variable is reused for the FPL description. The occupational description was already
      ' added to mEmpTaxDecs, so it stays in the collection.
      lOccPrivTaxDec = New alteviaTaxDescription
      lOccPrivTaxDec.TaxDefinitions = New alteviaTaxDefinitions : lOccPrivTaxDec.TaxDefinitions.Add(lTaxDef)
      lOccPrivTaxDec.ExcludeCode = pbExclude.TX_FPL : lOccPrivTaxDec.ShortName = "FPL" : lOccPrivTaxDec.LongName = "Family Paid Leave" : lOccPrivTaxDec.TaxType = pbTaxType.FPL

      ' The "FPL %" prompt defaults to mFplRate (0.009), the same rate as the table's second row.
      lPrompt = New alteviaPrompt : lPrompt.Desc = "FPL %" : lPrompt.Type = pbPromptType.LocalTax
      lPrompt.ValueType = pbPromptValueType.Double : lPrompt.DeftValue = mFplRate : lOccPrivTaxDec.UIPrompts.Add(lPrompt)
      mEmpTaxDecs.Add(lOccPrivTaxDec)

   End Sub

   ''' <summary>
   ''' The demo status is fixed at "S". Every base field is set before InitEmpTaxes and
   ''' InitEmperTaxes run.
   ''' </summary>
   Friend Sub New(ByVal IsDemo As Boolean)
      mIsDemo = IsDemo : mDemoStatus = "S"
      MyBase.mImplementationDate = mImplementationDate
      MyBase.mTaxObjId = mTaxObjId : MyBase.mTaxObjName = mTaxObjName : MyBase.mEffectiveDate = mEffectiveDate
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

   ''' <summary>
   ''' A shared constructor runs once, before the first instance is created or a shared member is
   ''' used. Init therefore builds the collections a single time for all instances.
   ''' </summary>
   Shared Sub New()
      Init()
   End Sub
End Class
