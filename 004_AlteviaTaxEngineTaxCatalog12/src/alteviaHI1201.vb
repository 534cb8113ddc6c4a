' Sets up one state's employee taxes once per process. Init, run from the Shared constructor,
' stamps identity and dates. InitWH then builds a withholding definition with S and M bracket
' tables and its status prompts, and InitOtherTaxes builds a disability-insurance definition whose
' percent-of-wages table stops growing at a wage cap. Both descriptions land in the shared
' mEmpTaxDecs, withholding first. The Friend constructor copies every shared setting into the base
' fields and then calls InitEmpTaxes and InitEmperTaxes.
Option Compare Text
#Region " References "
Imports Altevia.TaxEngine.TaxObjects

Imports Altevia.TaxEngine.pbInterfaces2

#End Region

Public NotInheritable Class alteviaHI1201
'#############################################################################################
#Region " PShell Object Identification "
    Inherits alteviaTaxObject
#End Region

#Region " Declarations "
    '==============================================================================================================================
    'NOTE:  All Shared variables are initialized when the 'Shared New()' is called.  Shared New() calls 'Init()'.

    Private Shared mTaxObjId As pbTaxObjId
    ''' <summary>
    ''' Filled only by Init and its helpers and read by each instance constructor.
    ''' </summary>
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    ''' <summary>
    ''' Nothing is added to this list here; the base receives it as created.
    ''' </summary>
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""

    ''' <summary>
    ''' The three SDI constants must change together: mMaxSdiTax has to equal mMaxSdiWages ×
    ''' mSdiRate, or the tax at the cap will not meet the tax just below it.
    ''' </summary>
    Private Const mSdiRate As Double = 0.005
    ''' <summary>
    ''' Above this wage the SDI table's rate is 0.0, so further wages add no tax.
    ''' </summary>
    Private Const mMaxSdiWages As Double = 46970.56
    Private Const mMaxSdiTax As Double = 234.8528    '46970.56 x SDIRate(.005)
    ''' <summary>
    ''' Exposed only as the Exemptions prompt's AssocValue.
    ''' </summary>
    Private Const mStdAllow As Double = 1040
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
        ' Runs once, before the first instance or shared member is touched.
        Init()
    End Sub

#End Region

#Region "Initialization"
    '############################################################################################################
    '### Start State Tax Settings area
    '############################################################################################################
    Private Shared Sub Init()
        mTaxObjId = pbInterfaces2.pbTaxObjId.HI1201
        mTaxObjName = "Hawaii"
        mEffectiveDate = DateChange.ChangeDate("1-1-2012")
        mImplementationDate = DateChange.ChangeDate("1-1-2012")
        mDeftSupRate = 0.0
        mBonusRate = 0.0
        mBonusRateTip = ""

        ' This call order fixes the order of mEmpTaxDecs: InitWH adds withholding before
        ' InitOtherTaxes adds SDI.
        InitWH()
        InitOtherTaxes()
       
    End Sub

    Private Shared Sub InitWH()
        Dim theTaxDef As New alteviaTaxDefinition
        With theTaxDef
            .TaxRateType = pbInterfaces2.pbTaxRateType.OneLookup
            .Name = "W/H"
            .ReqWholeDollarRound = False

            ' mDeftSupRate is 0.0 from Init, the same value the Flat % prompt uses as its default.
            .DeftRate = mDeftSupRate
            .PreTaxRec = New alteviaPreTaxRecognizer(True)
            .PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.PreTaxCommuter) = True
            .PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.PreTaxCafeteria) = True
            '** Structure the  Tax Table ** 
            Dim theTable As alteviaTaxTable
            '   ### Start [S] ***
            theTable = .TaxTables.Add("S")
            Dim theBracket As alteviaTaxBracket
            ' Thresholds fall from 36000 to 0, and each middle value is the whole-dollar tax
            ' reached at the threshold, e.g. 110 + (9600 − 4800) × 0.055 = 374. A rate change
            ' therefore means redoing every base above it.
            theBracket = theTable.Add(36000, 2266.0, 0.0790)
            theBracket = theTable.Add(24000, 1354.0, 0.0760)
            theBracket = theTable.Add(19200, 1008.0, 0.0720)
            theBracket = theTable.Add(14400, 682.0, 0.0680)
            theBracket = theTable.Add(9600, 374.0, 0.0640)
            theBracket = theTable.Add(4800, 110.0, 0.0550)
            theBracket = theTable.Add(2400, 34.0, 0.0320)
            theBracket = theTable.Add(0, 0, 0.0140)
            '   ### Start [M] ***
            theTable = .TaxTables.Add("M")
            ' Married thresholds are exactly double the single ones; 221 + (19200 − 9600) × 0.055
            ' = 749.
            theBracket = theTable.Add(72000, 4531.0, 0.0790)
            theBracket = theTable.Add(48000, 2707.0, 0.0760)
            theBracket = theTable.Add(38400, 2016.0, 0.0720)
            theBracket = theTable.Add(28800, 1363.0, 0.0680)
            theBracket = theTable.Add(19200, 749.0, 0.0640)
            theBracket = theTable.Add(9600, 221.0, 0.0550)
            theBracket = theTable.Add(4800, 67.0, 0.0320)
            theBracket = theTable.Add(0, 0, 0.0140)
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
            ' Codes S and M are the table keys themselves, so no separate table argument is
            ' passed; L and X have no table.
            thePickList.Add("S", "Single")
            thePickList.Add("M", "Married")
            thePickList.Add("L", "L-Flat %")
            thePickList.Add("X", "Exempt")

            Dim theStatusPrompt As New alteviaPrompt
            theStatusPrompt.PickList = thePickList
            theStatusPrompt.Desc = "Status"
            theStatusPrompt.Type = pbInterfaces2.pbPromptType.PickList
            theStatusPrompt.ValueType = pbInterfaces2.pbPromptValueType.AlphaNumeric
            theStatusPrompt.DeftValue = "M"
            .UIPrompts.Add(theStatusPrompt)

            Dim thePrompt As alteviaPrompt
            thePrompt = New alteviaPrompt
            thePrompt.Desc = "Exemptions"
            thePrompt.Type = pbInterfaces2.pbPromptType.TextReadOnly
            thePrompt.SubType = pbInterfaces2.pbPromptSubType.pbPreTaxQuantity
            thePrompt.ValueType = pbInterfaces2.pbPromptValueType.NonNegative
            thePrompt.DeftValue = 0
            ' AssocValue carries mStdAllow (1040), while the prompt's own value defaults to 0.
            thePrompt.AssocValue = mStdAllow
            thePrompt.PromptWhen = pbInterfaces2.pbPromptWhen.ValueChangeOrNew
            ' Tied to the Status prompt for X and L, the two codes without a bracket table.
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
            ' Tied only to L, the flat-percent status.
            thePrompt.DependentsOnPrompt = theStatusPrompt
            thePrompt.DependentsOnValuesArray = New ArrayList(1)
            thePrompt.DependentsOnValuesArray.Add("L")
            .UIPrompts.Add(thePrompt)

            thePrompt = New alteviaPrompt
            ' No DependentsOnPrompt, so it is not tied to any status code.
            thePrompt.Desc = "Added W/H"
            thePrompt.Type = pbInterfaces2.pbPromptType.Money
            thePrompt.ValueType = pbInterfaces2.pbPromptValueType.Money
            thePrompt.DeftValue = 0
            .UIPrompts.Add(thePrompt)

        End With
    End Sub

    ''' <summary>
    ''' Builds SDI as a two-bracket percent-of-wages table: 0.5% from zero up to mMaxSdiWages, then
    ''' a rate of 0.0 with the capped amount as the base. Read like the withholding brackets (base
    ''' plus rate on the excess), 10000 of wages gives 10000 × 0.005 = 50, and 50000 gives 234.8528
    ''' + (50000 − 46970.56) × 0 = 234.8528.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()
        ' #### Tax Definition Disability Insurance#### 
        Dim theTaxDef As New alteviaTaxDefinition
        With theTaxDef
            .Name = "SDI"
            ' Unlike withholding, this passes False and marks no plans afterwards.
            .PreTaxRec = New alteviaPreTaxRecognizer(False)    '2009 - To limit line count of code within table definition
            .TaxRateType = pbInterfaces2.pbTaxRateType.PercentOfWagesTable
            Dim theTable As alteviaTaxTable
            theTable = .TaxTables.Add("SDI")
            theTable.Add(mMaxSdiWages, mMaxSdiTax, 0.0)   '46970.56 x SDIRate(.005) = mMaxSdiTax 
            theTable.Add(0, 0, mSdiRate)
        End With
        Dim theTaxDesc As New alteviaTaxDescription
        With theTaxDesc
            .ExcludeCode = pbInterfaces2.pbExclude.Disability
            .ShortName = "SDI"
            .LongName = "Disability Insurance"
            .TaxDefinitions = New alteviaTaxDefinitions
            .TaxDefinitions.Add(theTaxDef)
            .TaxType = pbInterfaces2.pbTaxType.Disability

            Dim thePrompt As alteviaPrompt
            thePrompt = New alteviaPrompt
            thePrompt.Desc = "SDI %"
            ' ReadOnly and not tied to Status, so the rate is displayed rather than edited per
            ' employee.
            thePrompt.Type = pbInterfaces2.pbPromptType.ReadOnly
            thePrompt.ValueType = pbInterfaces2.pbPromptValueType.Money
            thePrompt.DeftValue = mSdiRate
            .UIPrompts.Add(thePrompt)

            ' Added only after every property is set, whereas InitWH adds its description before
            ' filling it in.
            mEmpTaxDecs.Add(theTaxDesc)
        End With
    End Sub

    '############################################################################################################
    '### End State Tax Settings 
    '############################################################################################################


#End Region

#Region " Instance Constructor "
    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo

        'BaseInit
        MyBase.mImplementationDate = alteviaHI1201.mImplementationDate
        ' Each shared field is copied to its base counterpart; a new shared field needs a line
        ' here as well.
        MyBase.mTaxObjId = alteviaHI1201.mTaxObjId
        MyBase.mTaxObjName = alteviaHI1201.mTaxObjName
        MyBase.mEffectiveDate = alteviaHI1201.mEffectiveDate
        MyBase.mEmpTaxDecs = alteviaHI1201.mEmpTaxDecs
        MyBase.mEmperTaxDecs = alteviaHI1201.mEmperTaxDecs
        MyBase.mDeftSupRate = alteviaHI1201.mDeftSupRate
        MyBase.mBonusRate = alteviaHI1201.mBonusRate
        MyBase.mBonusRateTip = alteviaHI1201.mBonusRateTip

        ' Called after the copies so both run against this class's settings.
        InitEmpTaxes()
        InitEmperTaxes()

    End Sub

#End Region

End Class
