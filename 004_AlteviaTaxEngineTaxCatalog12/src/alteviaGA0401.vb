' Builds one state's withholding setup once per process. The Shared constructor runs Init, which
' fills the shared identity, date and rate fields. InitWH then assembles a bracket-lookup tax
' definition with M2, M1 and S tables, wraps it in a withholding description with a status pick
' list and dependent prompts, and adds it to mEmpTaxDecs. Each instance made through the Friend
' constructor copies those shared values into the base-class fields before calling InitEmpTaxes
' and InitEmperTaxes. The class computes no tax itself; it only supplies this data.
Option Compare Text
#Region " References "
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2
#End Region

Public NotInheritable Class alteviaGA0401
'#############################################################################################
#Region " PShell Object Identification "
    Inherits alteviaTaxObject
#End Region

#Region " Declarations "
    ''' <summary>
    ''' Written only during Init and its helpers, then read by every instance constructor; nothing
    ''' in this class changes them later.
    ''' </summary>
    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    ''' <summary>
    ''' Receives nothing in this class and reaches the base as created.
    ''' </summary>
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""

    ''' <summary>
    ''' Shown through the Personal prompt's AssocValue.
    ''' </summary>
    Private Const mPerAllow As Double = 2700
    ''' <summary>
    ''' Used three ways: as the Dependents prompt's AssocValue, as the M1 pick value and as the 3000
    ''' threshold of an M1 bracket, so changing it also moves that bracket and breaks the running
    ''' totals above it.
    ''' </summary>
    Private Const mDepAllow As Double = 3000
#End Region

#Region "Constructor"

    '-------------------------------------------------------------------------------------------------------------
    '   "Init()" Is called once inside the 'Shared Sub New()' constructor.  
    '   Init() sets all Shared (Static) variables.  Since all instances of an object of this 
    '   type will have the same settings these do not need to be set again in the instance constructor.
    '   Unique settings for each instance (usually based on constructor parameters) should be set 
    '   in the instance constructor.  
    '-------------------------------------------------------------------------------------------------------------
    Shared Sub New()
        ' A Shared constructor runs before the first instance or shared member is used, so every
        ' instance finds the tables already built.
        Init()
    End Sub

#End Region

#Region "Initialization"
    '############################################################################################################
    '### Start State Tax Settings Here 
    '############################################################################################################
    Private Shared Sub Init()

        mTaxObjId = pbInterfaces2.pbTaxObjId.GA0401
        mTaxObjName = "Georgia"
        mEffectiveDate = DateChange.ChangeDate("1-1-2004")
        mImplementationDate = DateChange.ChangeDate("1-1-2004")
        mDeftSupRate = 0.0
        mBonusRate = 0.0
        mBonusRateTip = ""

        ' Must follow the rate assignments above, because InitWH copies mDeftSupRate into DeftRate
        ' and into the Flat % prompt's default.
        InitWH()
        InitOtherTaxes()
        
    End Sub

    Private Shared Sub InitWH()
        Dim theTaxDef As New alteviaTaxDefinition
        With theTaxDef
            .TaxRateType = pbInterfaces2.pbTaxRateType.OneLookup
            .Name = "W/H"
            .ReqWholeDollarRound = False
            .DeftRate = mDeftSupRate
            .PreTaxRec = New alteviaPreTaxRecognizer(True)   '2009 - To limit line count of code within table definition. True=RecognizeAll
            .TaxTables = New alteviaTaxTables

            ' #### Tax Table [M2] #### 
            Dim theTable As alteviaTaxTable
            theTable = .TaxTables.Add("M2")
            Dim theBracket As alteviaTaxBracket
            ' Brackets go from the highest threshold down to 0, and each middle value is the
            ' running total of the bands beneath it, e.g. 95 + (5000 − 3500) × 0.05 = 170. Editing
            ' one rate or threshold therefore means recomputing every higher bracket.
            theBracket = theTable.Add(5000, 170, 0.06)
            theBracket = theTable.Add(3500, 95, 0.05)
            theBracket = theTable.Add(2500, 55, 0.04)
            theBracket = theTable.Add(1500, 25, 0.03)
            theBracket = theTable.Add(500, 5, 0.02)
            theBracket = theTable.Add(0, 0, 0.01)

            ' #### Tax Table [M1] #### 
            theTable = .TaxTables.Add("M1")
            ' Same chain with wider bands: 190 + (10000 − 7000) × 0.05 = 340.
            theBracket = theTable.Add(10000, 340, 0.06)
            theBracket = theTable.Add(7000, 190, 0.05)
            theBracket = theTable.Add(5000, 110, 0.04)
            ' The threshold here is mDepAllow (3000): 10 + (3000 − 1000) × 0.02 = 50.
            theBracket = theTable.Add(mDepAllow, 50, 0.03)
            theBracket = theTable.Add(1000, 10, 0.02)
            theBracket = theTable.Add(0, 0, 0.01)

            ' #### Tax Table [S] #### 
            theTable = .TaxTables.Add("S")
            ' 142.5 + (7000 − 5250) × 0.05 = 230; the half-dollar amounts start from 750 × 0.01 =
            ' 7.5 in the lowest band.
            theBracket = theTable.Add(7000, 230, 0.06)
            theBracket = theTable.Add(5250, 142.5, 0.05)
            theBracket = theTable.Add(3750, 82.5, 0.04)
            theBracket = theTable.Add(2250, 37.5, 0.03)
            theBracket = theTable.Add(750, 7.5, 0.02)
            theBracket = theTable.Add(0, 0, 0.01)

        End With

        Dim theTaxDesc As New alteviaTaxDescription
        With theTaxDesc
            .ExcludeCode = pbInterfaces2.pbExclude.Withholding
            .ShortName = "W/H"
            mEmpTaxDecs.Add(theTaxDesc)

            .LongName = "Withholding Tax"
            .TaxDefinitions = New alteviaTaxDefinitions
            .TaxType = pbInterfaces2.pbTaxType.Withholding
            .TaxDefinitions.Add(theTaxDef)

            Dim thePickList As New alteviaPickList
            ' The fourth argument names a table key from above. H points at M1 instead of having a
            ' table of its own, and L and X give none, so no bracket table backs them.
            thePickList.Add("S", "Single Exemption", 2300, "S")
            thePickList.Add("M1", "Married, Jnt. Retn/1 wking", mDepAllow, "M1")
            thePickList.Add("M2", "Married, Sep. Retn/2 wking", 1500, "M2")
            thePickList.Add("H", "Head-of-Household", 2300, "M1")
            thePickList.Add("L", "L-Flat %")
            thePickList.Add("X", "Exempt")

            Dim theStatusPrompt As New alteviaPrompt
            theStatusPrompt.PickList = thePickList
            theStatusPrompt.Desc = "Status"
            theStatusPrompt.Type = pbInterfaces2.pbPromptType.PickList
            theStatusPrompt.ValueType = pbInterfaces2.pbPromptValueType.AlphaNumeric
            theStatusPrompt.DeftValue = "M2"
            .UIPrompts.Add(theStatusPrompt)

            Dim thePrompt As alteviaPrompt
            thePrompt = New alteviaPrompt
            thePrompt.Desc = "Personal"
            thePrompt.Type = pbInterfaces2.pbPromptType.TextReadOnly
            thePrompt.SubType = pbInterfaces2.pbPromptSubType.pbPreTaxQuantity
            thePrompt.ValueType = pbInterfaces2.pbPromptValueType.NonNegative
            thePrompt.AssocValue = mPerAllow
            thePrompt.PromptWhen = pbInterfaces2.pbPromptWhen.ValueChangeOrNew
            ' Personal and Dependents are both tied to the Status prompt for X and L, the two
            ' codes without a table; Flat % below is tied only to L.
            thePrompt.DependentsOnPrompt = theStatusPrompt
            thePrompt.DependentsOnValuesArray = New ArrayList(2)
            thePrompt.DependentsOnValuesArray.Add("X")
            thePrompt.DependentsOnValuesArray.Add("L")
            .UIPrompts.Add(thePrompt)

            thePrompt = New alteviaPrompt
            thePrompt.Desc = "Dependents"
            thePrompt.Type = pbInterfaces2.pbPromptType.TextReadOnly
            thePrompt.SubType = pbInterfaces2.pbPromptSubType.pbPreTaxQuantity
            thePrompt.ValueType = pbInterfaces2.pbPromptValueType.NonNegative
            thePrompt.AssocValue = mDepAllow
            thePrompt.PromptWhen = pbInterfaces2.pbPromptWhen.ValueChangeOrNew
            thePrompt.DependentsOnPrompt = theStatusPrompt
            thePrompt.DependentsOnValuesArray = New ArrayList(2)
            thePrompt.DependentsOnValuesArray.Add("X")
            thePrompt.DependentsOnValuesArray.Add("L")
            .UIPrompts.Add(thePrompt)

            thePrompt = New alteviaPrompt
            thePrompt.Desc = "Flat %"
            thePrompt.Type = pbInterfaces2.pbPromptType.EditableText
            thePrompt.ValueType = pbInterfaces2.pbPromptValueType.Decimal
            thePrompt.DeftValue = mDeftSupRate
            thePrompt.PromptWhen = pbInterfaces2.pbPromptWhen.ValueChangeAndNew
            thePrompt.DependentsOnPrompt = theStatusPrompt
            thePrompt.DependentsOnValuesArray = New ArrayList(1)
            thePrompt.DependentsOnValuesArray.Add("L")
            .UIPrompts.Add(thePrompt)

            thePrompt = New alteviaPrompt
            ' Unlike the prompts above, this one has no DependentsOnPrompt.
            thePrompt.Desc = "Added W/H"
            thePrompt.Type = pbInterfaces2.pbPromptType.Money
            thePrompt.ValueType = pbInterfaces2.pbPromptValueType.Money
            thePrompt.DeftValue = 0
            .UIPrompts.Add(thePrompt)

        End With
    End Sub

    ''' <summary>
    ''' Adds nothing, so the withholding description is the only entry this class registers.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()

    End Sub
    '############################################################################################################
    '### End State Tax Settings Area 
    '############################################################################################################
#End Region

#Region " Instance Constructor "
    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo

        'BaseInit
        MyBase.mImplementationDate = alteviaGA0401.mImplementationDate
        ' Every shared setting is copied into its base counterpart here; a new shared field must
        ' be copied too, or the base keeps its own value.
        MyBase.mTaxObjId = alteviaGA0401.mTaxObjId
        MyBase.mTaxObjName = alteviaGA0401.mTaxObjName
        MyBase.mEffectiveDate = alteviaGA0401.mEffectiveDate
        MyBase.mEmpTaxDecs = alteviaGA0401.mEmpTaxDecs
        MyBase.mEmperTaxDecs = alteviaGA0401.mEmperTaxDecs
        MyBase.mDeftSupRate = alteviaGA0401.mDeftSupRate
        MyBase.mBonusRate = alteviaGA0401.mBonusRate
        MyBase.mBonusRateTip = alteviaGA0401.mBonusRateTip

        ' Called after all the copies, so both run with this class's descriptions and rates in
        ' place.
        InitEmpTaxes()
        InitEmperTaxes()

    End Sub

#End Region

End Class
