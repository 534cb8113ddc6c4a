' Defines the Illinois withholding setup, built once in the type initializer and shared by every
' instance. It has a dollar-type W/H definition with one N table holding a single row at the
' default rate, a status pick list of N, L and X, and prompts for personal and dependent allowance
' counts, a flat percentage and added withholding. The constructor copies this shared state onto
' the base tax object, sets the demo status to N, records the guide and W-4 details, and then
' calls the base's InitEmpTaxes and InitEmperTaxes. No calculation method is overridden, so the
' calculation steps all come from the base class.
#Region "Imports statements"

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

#End Region

''' <summary>
''' Tax Object 12/31/2022
''' </summary>
#Region " alteviaIL2301 "
Public NotInheritable Class alteviaIL2301
    Inherits alteviaTaxObject

#Region "Initialization methods"

#Region "Instance members"

    ''' <summary>
    ''' Per-allowance and per-dependent amounts, attached as AssocValue to the Per Allows(1) and Dep
    ''' Allows(2) prompts.
    ''' </summary>
    Private Const mPerAllow As Double = 2625
    Private Const mDepAllow As Double = 1000

#End Region

    ''' <summary>
    ''' Created before Shared Sub New runs Init. mEmperTaxDecs stays empty because InitOtherTaxes
    ''' adds nothing.
    ''' </summary>
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date

    Shared Sub New()
        Init()
    End Sub

    Private Shared Sub Init()
        mTaxObjId = pbInterfaces2.pbTaxObjId.aIL
        mTaxObjName = "Illinois"
        mEffectiveDate = DateChange.ChangeDate("1-1-2023")
        mImplementationDate = DateChange.ChangeDate("4-21-2023")
        mDeftSupRate = 0.0495
        mBonusRate = 0.0495
        mBonusRateTip = ""
        '  Ordered somewhat importantly:
        ' From easy to controversial...
        InitWH()

        InitOtherTaxes()
    End Sub

    Private Shared Sub InitWH()
        Dim whTaxDef As New alteviaTaxDefinition
        Dim TaxTable As alteviaTaxTable
        Dim TaxBracket As alteviaTaxBracket
        Dim promptDC As alteviaPrompt
        Dim promptQC As alteviaPrompt
        Dim promptMarital As alteviaPrompt

        ' Add definition
        Dim whDescription As New alteviaTaxDescription
        Dim whPickList As alteviaPickList

        ' This definition is dollar-typed and skips whole-dollar rounding. Its recognizer also
        ' takes the Reg, S125, Dep Care and Caf plans.
        whTaxDef.TaxRateType = pbTaxRateType.aDol
        whTaxDef.Name = "W/H"
        whTaxDef.ReqWholeDollarRound = False
        whTaxDef.DeftRate = mDeftSupRate
        whTaxDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
        whTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.aRegPreTax) = True
        whTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.aS125PreTax) = True
        whTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.aDCPreTax) = True
        whTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.aCafPreTax) = True
        ' Replaces the definition's table set with a new one holding only N. Its single row starts
        ' at 0 with the default rate, so L and X have no table of their own.
        whTaxDef.TaxTables = New alteviaTaxTables
        TaxTable = whTaxDef.TaxTables.Add("N")
        TaxBracket = TaxTable.Add(0, 0, mDeftSupRate)
        whDescription.ExcludeCode = pbExclude.aW2_Ins_PsChk
        whDescription.ShortName = "W/H"
        mEmpTaxDecs.Add(whDescription)
        whDescription.LongName = "Withholding Tax"
        whDescription.TaxDefinitions = New alteviaTaxDefinitions
        whDescription.TaxType = pbTaxType.aEmpTax
        whDescription.TaxDefinitions.Add(whTaxDef)

        whPickList = New alteviaPickList
        ' Add pick list options:
        whPickList.Add("N", "Normal")

        whPickList.Add("L", "L-Flat %")
        whPickList.Add("X", "Exempt")

        promptMarital = New alteviaPrompt
        promptMarital.PickList = whPickList
        promptMarital.Desc = "Status"
        promptMarital.DeftValue = "N"
        promptMarital.Type = pbPromptType.aPkLst
        promptMarital.ValueType = pbPromptValueType.aSngLst
        whDescription.UIPrompts.Add(promptMarital)

        ' Both allowance prompts share the same SubType and are tied to the status prompt only
        ' through X and L.
        promptQC = New alteviaPrompt
        promptQC.Desc = "Per Allows(1)"
        promptQC.Type = pbPromptType.aNbrOf
        promptQC.SubType = pbPromptSubType.aHowManyQualifyingChildren
        promptQC.ValueType = pbPromptValueType.aWholeDollar_AssocValue
        promptQC.AssocValue = mPerAllow
        promptQC.PromptWhen = pbPromptWhen.aIfAvailable
        promptQC.DependentsOnPrompt = promptMarital
        promptQC.DependentsOnValuesArray = New ArrayList(2)
        promptQC.DependentsOnValuesArray.Add("X")
        promptQC.DependentsOnValuesArray.Add("L")
        whDescription.UIPrompts.Add(promptQC)


        promptDC = New alteviaPrompt
        promptDC.Desc = "Dep Allows(2)"
        promptDC.Type = pbPromptType.aNbrOf
        promptDC.SubType = pbPromptSubType.aHowManyQualifyingChildren
        promptDC.ValueType = pbPromptValueType.aWholeDollar_AssocValue
        promptDC.AssocValue = mDepAllow
        promptDC.PromptWhen = pbPromptWhen.aIfAvailable
        promptDC.DependentsOnPrompt = promptMarital
        promptDC.DependentsOnValuesArray = New ArrayList(2)
        promptDC.DependentsOnValuesArray.Add("X")
        promptDC.DependentsOnValuesArray.Add("L")
        whDescription.UIPrompts.Add(promptDC)

        ' Flat % is tied to L alone and defaults to mDeftSupRate.
        promptQC = New alteviaPrompt
        promptQC.Desc = "Flat %"
        promptQC.Type = pbPromptType.aTxtBox
        promptQC.ValueType = pbPromptValueType.aPercent2
        promptQC.DeftValue = mDeftSupRate
        promptQC.PromptWhen = pbPromptWhen.aWhenever
        promptQC.DependentsOnPrompt = promptMarital
        promptQC.DependentsOnValuesArray = New ArrayList(1)
        promptQC.DependentsOnValuesArray.Add("L")
        whDescription.UIPrompts.Add(promptQC)

        promptQC = New alteviaPrompt
        promptQC.Desc = "Added W/H"
        promptQC.Type = pbPromptType.aDollarBox
        promptQC.ValueType = pbPromptValueType.aWholeDollar
        promptQC.DeftValue = 0
        whDescription.UIPrompts.Add(promptQC)

    End Sub

    ''' <summary>
    ''' Empty, so no employer taxes are set up.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()

    End Sub

#End Region

#Region "Constructors"
    Friend Sub New(ByVal IsDemo As Boolean)
        MyBase.New()
        mIsDemo = IsDemo
        ' Uses N, the same code as the Normal status and the status prompt's default.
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
        MyBase.mDeftSupRate = mDeftSupRate
        MyBase.mBonusRate = mBonusRate
        MyBase.mBonusRateTip = mBonusRateTip
        mW4Link = "https://tax.illinois.gov/content/dam/soi/en/web/tax/forms/withholding/documents/currentyear/il-w-4.pdf"
        mW4Name = "IL-W-4"
        mTaxGuideLink = "https://tax.illinois.gov/content/dam/soi/en/web/tax/forms/withholding/documents/currentyear/il-700-t.pdf"
        mTaxGuideName = "Booklet IL-700-T"
        ' Runs last, after every base field has been assigned.
        InitEmpTaxes()
        InitEmperTaxes()
    End Sub
#End Region

#Region "Tax calculation methods"

#End Region

End Class
#End Region
