' Builds the Pennsylvania tax setup, with no calculation overrides, so every amount is worked out
' by inherited code from these definitions. The shared constructor creates a flat-percent
' withholding tax, an unemployment tax listed for both employee and employer, a local earned
' income tax with one flat-rate definition per locality, and a Local Services Tax. The instance
' constructor copies the shared fields into the base class, sets the demo status to "N", and then
' calls InitEmpTaxes and InitEmperTaxes.
Option Compare Text

#Region "Option statements"

Option Explicit On
Option Strict On

#End Region

#Region "Imports statements"

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

#End Region

Public NotInheritable Class alteviaPA0801
    Inherits alteviaTaxObject

#Region "Class member variables..."
    ''' <summary>
    ''' These shared fields shadow the base members of the same names. They are filled once by Init
    ''' and copied into the base by each instance.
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
    Private Shared mFedTaxAmtsNeeded As Boolean

    ''' <summary>
    ''' The only bracket rate of the SUI table.
    ''' </summary>
    Private Const mUIRate As Double = 0.0006

#End Region

#Region "Class constructors..."
    Shared Sub New()

        Init()

    End Sub

    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.pbTrPA
        mTaxObjName = "Pennsylvania"
        mEffectiveDate = DateChange.ChangeDate("1-1-2008")
        mImplementationDate = DateChange.ChangeDate("1-1-2008")

        ' This single rate is used as the default and bonus rate, the W/H bracket rate, and the
        ' default for both the Flat % and Local % prompts.
        mDeftSupRate = 0.0307
        mBonusRate = 0.0307

        '************************************************************************
        InitWH()
        InitOtherTaxes()

    End Sub

    Private Shared Sub InitWH()

        Dim TheTaxDef As New alteviaTaxDefinition
        Dim ThePrompt As alteviaPrompt
        Dim TheStatusPrompt As alteviaPrompt
        Dim ThePickList As alteviaPickList
        Dim TheTaxTable As alteviaTaxTable

        TheTaxDef.TaxRateType = pbTaxRateType.pbTrtFlatPercent
        TheTaxDef.Name = "W/H"
        TheTaxDef.ReqWholeDollarRound = False
        TheTaxDef.DeftRate = mDeftSupRate
        ' Starts from a recognizer constructed with True and switches off pbPttEmpPretaxBenefit
        ' for withholding.
        TheTaxDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
        TheTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.pbPttEmpPretaxBenefit) = False

        ' The only withholding table, keyed "N" to match the Normal pick-list code. Its one
        ' bracket starts at zero.
        TheTaxTable = TheTaxDef.TaxTables.Add("N")
        TheTaxTable.Add(0, 0, mDeftSupRate)

        Dim TheTaxDesc As New alteviaTaxDescription()

        TheTaxDesc.ExcludeCode = pbExclude.pbExcWH
        TheTaxDesc.ShortName = "W/H"
        mEmpTaxDecs.Add(TheTaxDesc)
        TheTaxDesc.LongName = "Withholding Tax"
        TheTaxDesc.TaxDefinitions = New alteviaTaxDefinitions

        TheTaxDesc.TaxType = pbTaxType.pbTtWh
        TheTaxDesc.TaxDefinitions.Add(TheTaxDef)

        '...SET UP PROMPTS FOR EMPLOYEE TAXES
        ThePickList = New alteviaPickList()
        With ThePickList
            .Add("N", "Normal")
            .Add("L", "L-Flat %")
            .Add("X", "Exempt")

        End With

        '.....CREATE NEW PROMPT OBJECTS
        'Status
        '-------------------------------
        TheStatusPrompt = New alteviaPrompt()
        With TheStatusPrompt
            .PickList = ThePickList
            .Desc = "Status"
            .Type = pbPromptType.pbPttStatus
            .ValueType = pbPromptValueType.pbPvtString
            ' Defaults to Normal, the same code the instance constructor sets as mDemoStatus.
            .DeftValue = "N"

        End With

        TheTaxDesc.UIPrompts.Add(TheStatusPrompt)

        ThePrompt = New alteviaPrompt()
        With ThePrompt
            .Desc = "Flat %"
            .Type = pbPromptType.pbPttOverrideRate
            .ValueType = pbPromptValueType.pbPvtRate
            .DeftValue = mDeftSupRate
            .PromptWhen = pbPromptWhen.pbPwBaseStatus
            ' Tied to the Status prompt with the code "L", the flat-percent choice.
            .DependentsOnPrompt = CType(TheStatusPrompt, IPrompt)
            .DependentsOnValuesArray = New System.Collections.ArrayList(1)
            .DependentsOnValuesArray.Add("L")
        End With


        TheTaxDesc.UIPrompts.Add(ThePrompt)

        ThePrompt = New alteviaPrompt()
        With ThePrompt
            .Desc = "Added W/H"
            .Type = pbPromptType.pbPttAddedWH
            .ValueType = pbPromptValueType.pbPvtDollars
            .DeftValue = 0
        End With

        TheTaxDesc.UIPrompts.Add(ThePrompt)

    End Sub

    Private Shared Sub InitOtherTaxes()
        Dim ThePrompt As alteviaPrompt
        Dim ThePreTaxRec As alteviaPreTaxRecognizer
        Dim TheLEITaxPrompt As alteviaPrompt
        Dim TheTaxBracket As alteviaTaxBracket
        Dim TheTaxDef, TheTaxDef2 As alteviaTaxDefinition
        Dim TheTaxTable As alteviaTaxTable

        '**************************State Unemployment Insurance************************
        TheTaxDef = New alteviaTaxDefinition
        ' SUI receives a fresh TaxTables collection before its table is added. The other
        ' definitions add to the collection they already have.
        TheTaxDef.TaxTables = New alteviaTaxTables
        TheTaxDef.Name = "SUI"
        TheTaxDef.PreTaxRec = New alteviaPreTaxRecognizer(False)
        TheTaxDef.TaxRateType = pbTaxRateType.pbTrtFlatPercent
        TheTaxTable = TheTaxDef.TaxTables.Add("")
        TheTaxTable.Add(0, 0, mUIRate)

        Dim TheTaxDesc As New alteviaTaxDescription

        TheTaxDesc.ExcludeCode = pbExclude.pbExcSUI
        TheTaxDesc.ShortName = "SUI"
        TheTaxDesc.LongName = "Unemployement Insurance"
        TheTaxDesc.TaxDefinitions = New alteviaTaxDefinitions()
        TheTaxDesc.TaxDefinitions.Add(TheTaxDef)
        TheTaxDesc.TaxType = pbTaxType.pbTtSui
        ' The same description object is added to both the employee list and the employer list.
        mEmpTaxDecs.Add(TheTaxDesc)
        mEmperTaxDecs.Add(TheTaxDesc)

        '********************************LEI Taxes*********************************
        TheTaxDesc = New alteviaTaxDescription
        TheTaxDesc.ExcludeCode = pbExclude.pbExcEIT
        TheTaxDesc.ShortName = "LEI Tax"
        TheTaxDesc.LongName = "Local Earned Income Tax"
        TheTaxDesc.TaxDefinitions = New alteviaTaxDefinitions()
        TheTaxDesc.TaxType = pbTaxType.pbTtLei

        ThePrompt = New alteviaPrompt()
        ' Kept so the Local % prompt below can name it as the prompt it depends on.
        TheLEITaxPrompt = ThePrompt
        With ThePrompt
            .Desc = TheTaxDesc.ShortName
            .Type = pbPromptType.pbPttLeiTaxes
            .ValueType = pbPromptValueType.pbPvtString
            ' "<Other>" matches both the name of the first LEI definition and the dependent value
            ' of the Local % prompt.
            .DeftValue = "<Other>"
        End With

        TheTaxDesc.UIPrompts.Add(ThePrompt)


        mEmpTaxDecs.Add(TheTaxDesc)
        'Local Income Taxes, only one can be true
        ThePrompt = New alteviaPrompt

        With ThePrompt
            .Desc = "Local %"
            .Type = pbPromptType.pbPttOtherRate
            .ValueType = pbPromptValueType.pbPvtRate
            .DeftValue = mDeftSupRate
            .PromptWhen = pbPromptWhen.pbPwBaseStatus
            ' Tied to the LEI prompt with "<Other>", the locality whose own bracket rate is zero.
            .DependentsOnPrompt = TheLEITaxPrompt
            .DependentsOnValuesArray = New System.Collections.ArrayList(1)
            .DependentsOnValuesArray.Add("<Other>")

        End With

        TheTaxDesc.UIPrompts.Add(ThePrompt)

        ' Built once and given to the <Other>, Akron, Pittsburg and both Scranton definitions, and
        ' to the LST definition. The two Philadelphia definitions each get a recognizer
        ' constructed with False.
        ThePreTaxRec = New alteviaPreTaxRecognizer(True)
        ThePreTaxRec.RecognizePlan(pbPreTaxType.pbPttEmpPretaxBenefit) = False

        TheTaxDef = New alteviaTaxDefinition
        TheTaxDef = New alteviaTaxDefinition

        TheTaxTable = TheTaxDef.TaxTables.Add("")

        ' Each locality is a separate flat-percent definition with one zero-based bracket that
        ' holds its rate.
        TheTaxDef.Name = "<Other>"
        TheTaxDef.PreTaxRec = ThePreTaxRec
        TheTaxDef.TaxRateType = pbTaxRateType.pbTrtFlatPercent
        TheTaxBracket = TheTaxTable.Add(0, 0, 0)
        TheTaxDesc.TaxDefinitions.Add(TheTaxDef)


        TheTaxDef = New alteviaTaxDefinition

        TheTaxDef.Name = "Akron"
        TheTaxDef.PreTaxRec = ThePreTaxRec
        TheTaxDef.TaxRateType = pbTaxRateType.pbTrtFlatPercent
        TheTaxTable = TheTaxDef.TaxTables.Add("")

        TheTaxBracket = TheTaxTable.Add(0, 0, 0.02)
        TheTaxDesc.TaxDefinitions.Add(TheTaxDef)

        TheTaxDef = New alteviaTaxDefinition
        TheTaxDef.Name = "Philadelphia(R)"
        TheTaxDef.PreTaxRec = New alteviaPreTaxRecognizer(False)
        TheTaxDef.TaxRateType = pbTaxRateType.pbTrtFlatPercent
        TheTaxTable = TheTaxDef.TaxTables.Add("")

        TheTaxBracket = TheTaxTable.Add(0, 0, 0.04219)
        TheTaxDesc.TaxDefinitions.Add(TheTaxDef)

        TheTaxDef = New alteviaTaxDefinition
        TheTaxDef.Name = "Philadelphia(NR)"
        TheTaxDef.PreTaxRec = New alteviaPreTaxRecognizer(False)
        TheTaxDef.TaxRateType = pbTaxRateType.pbTrtFlatPercent
        TheTaxTable = TheTaxDef.TaxTables.Add("")

        TheTaxBracket = TheTaxTable.Add(0, 0, 0.037242)
        TheTaxDesc.TaxDefinitions.Add(TheTaxDef)

        TheTaxDef = New alteviaTaxDefinition
        TheTaxDef.Name = "Pittsburg"
        TheTaxDef.PreTaxRec = ThePreTaxRec
        TheTaxDef.TaxRateType = pbTaxRateType.pbTrtFlatPercent
        TheTaxTable = TheTaxDef.TaxTables.Add("")

        TheTaxBracket = TheTaxTable.Add(0, 0, 0.03)
        TheTaxDesc.TaxDefinitions.Add(TheTaxDef)

        TheTaxDef = New alteviaTaxDefinition
        TheTaxDef.Name = "Scranton(R)"
        TheTaxDef.PreTaxRec = ThePreTaxRec
        TheTaxDef.TaxRateType = pbTaxRateType.pbTrtFlatPercent
        TheTaxTable = TheTaxDef.TaxTables.Add("")

        TheTaxBracket = TheTaxTable.Add(0, 0, 0.034)
        TheTaxDesc.TaxDefinitions.Add(TheTaxDef)


        TheTaxDef = New alteviaTaxDefinition
        TheTaxDef.Name = "Scranton(NR)"
        TheTaxDef.PreTaxRec = ThePreTaxRec
        TheTaxDef.TaxRateType = pbTaxRateType.pbTrtFlatPercent
        TheTaxTable = TheTaxDef.TaxTables.Add("")

        TheTaxBracket = TheTaxTable.Add(0, 0, 0.01)
        TheTaxDesc.TaxDefinitions.Add(TheTaxDef)

        '*****************************************************************************
        '************************Local Services Tax (LST)*********************************
        TheTaxDesc = New alteviaTaxDescription
        ' LST has its own exclude code but uses the same pbTtLei tax type as the local earned
        ' income tax.
        TheTaxDesc.ExcludeCode = pbExclude.pbExcLST
        TheTaxDesc.ShortName = "LST"
        TheTaxDesc.LongName = "Local Services Tax"
        TheTaxDesc.TaxDefinitions = New alteviaTaxDefinitions()
        TheTaxDesc.TaxType = pbTaxType.pbTtLei


        ThePrompt = New alteviaPrompt()
        ThePrompt.Desc = TheTaxDesc.ShortName
        ThePrompt.Type = pbPromptType.pbPttHoures
        ThePrompt.ValueType = pbPromptValueType.pbPvtDollars
        ' A dollar-valued prompt defaulting to 0.
        ThePrompt.DeftValue = 0

        TheTaxDesc.UIPrompts.Add(ThePrompt)
        mEmpTaxDecs.Add(TheTaxDesc)

        TheTaxDef2 = New alteviaTaxDefinition
        TheTaxTable = TheTaxDef2.TaxTables.Add("")
        TheTaxDef2.Name = "Other"
        TheTaxDef2.PreTaxRec = ThePreTaxRec
        ' The single LST definition needs no rate entry, and its bracket rate is zero.
        TheTaxDef2.TaxRateType = pbTaxRateType.pbTrtNoRateEntryNeeded
        TheTaxBracket = TheTaxTable.Add(0, 0, 0)
        TheTaxDesc.TaxDefinitions.Add(TheTaxDef2)

    End Sub

    ''' <summary>
    ''' Copies the shared fields into the base before InitEmpTaxes and InitEmperTaxes run, as in the
    ''' Oregon object.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)

        mIsDemo = IsDemo
        mDemoStatus = "N"

        MyBase.mImplementationDate = mImplementationDate
        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate
        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs
        MyBase.mDeftSupRate = mDeftSupRate
        MyBase.mBonusRate = mBonusRate
        MyBase.mBonusRateTip = mBonusRateTip

        InitEmpTaxes()
        InitEmperTaxes()


    End Sub

#End Region

End Class
