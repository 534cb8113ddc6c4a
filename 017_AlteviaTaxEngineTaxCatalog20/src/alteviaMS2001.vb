' Builds the Mississippi withholding catalog once per process. The shared constructor runs Init,
' which sets the identity and the effective and implementation dates. Init then has InitWH append
' one W/H description, with a bracket table and four employee prompts, to the shared mEmpTaxDecs
' list. InitOtherTaxes is empty, so that description is the only entry. The Friend constructor
' copies the shared values into its base object and assigns the inherited W-4 and guide fields. It
' then calls InitEmpTaxes and InitEmperTaxes.
Option Compare Text

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

Public NotInheritable Class alteviaMS2001
    Inherits alteviaTaxObject

    'REF: http://www.dor.ms.gov/Withholding/2018%20Computer%20Payroll%20Flowchart.pdf

    'State of Mississippi
    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    ''' <summary>
    ''' This list exists before Init runs, because field initializers precede the shared constructor
    ''' body.
    ''' </summary>
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    Private Shared mFedTaxAmtsNeeded As Boolean


    ''' <summary>
    ''' Runs once, before the class is first used, so every instance sees one catalog.
    ''' </summary>
    Shared Sub New()

        Init()

    End Sub

    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.pbMS
        mTaxObjName = "Mississippi"
        mEffectiveDate = DateChange.ChangeDate("1-1-2020")
        mImplementationDate = DateChange.ChangeDate("1-11-2020")
        InitWH()
        InitOtherTaxes()
    End Sub
    Private Shared Sub InitWH()

        Dim lWHTaxDef As New alteviaTaxDefinition
        With lWHTaxDef
            .TaxRateType = pbTaxRateType.Percentage
            .Name = "W/H"
            .ReqWholeDollarRound = True
            .DeftRate = mDeftSupRate
            .PreTaxRec = New alteviaPreTaxRecognizer(True)
            .PreTaxRec.RecognizePlan(pbPreTaxType.PlanA) = True
            .PreTaxRec.RecognizePlan(pbPreTaxType.PlanB) = True

            Dim lTaxTable As alteviaTaxTable

            'Begin Norm-------------------------
            lTaxTable = .TaxTables.Add("N")

            Dim lBracket As alteviaTaxBracket

            ' Rows are listed from highest threshold down. The 0 and 3000 rows both have base 0,
            ' and tax starts at 3000 with rate 0.03. Bases accumulate: 60 = 2000 × 0.03, and 260 =
            ' 60 + 5000 × 0.04. Read that way, 8000 taxable gives 60 + 3000 × 0.04 = 180.
            lBracket = lTaxTable.Add(10000, 260, 0.05)
            lBracket = lTaxTable.Add(5000, 60, 0.04)
            lBracket = lTaxTable.Add(3000, 0, 0.03)
            lBracket = lTaxTable.Add(0, 0, 0)

        End With

        Dim lTaxDesc As New alteviaTaxDescription
        With lTaxDesc
            .ExcludeCode = pbExclude.Withholding
            .ShortName = "W/H"
            ' This is the only description this class places in mEmpTaxDecs.
            mEmpTaxDecs.Add(lTaxDesc)

            .LongName = "Withholding Tax"
            .TaxDefinitions = New alteviaTaxDefinitions
            .TaxType = pbTaxType.Withholding
            .TaxDefinitions.Add(lWHTaxDef)

            Dim lPickList As New alteviaPickList
            With lPickList
                ' S carries 2300, both married codes 4600 and H 3400, all with table "N". The L
                ' and X codes have neither amount nor table.
                .Add("S", "Single Exemption", 2300, "N")
                .Add("M1", "Married, 1 Working", 4600, "N")
                .Add("M2", "Married, 2 Working", 4600, "N")
                .Add("H", "Head-of-Household", 3400, "N")
                .Add("L", "L-Flat %")
                .Add("X", "Exempt")
            End With
            Dim lStatusPrompt As New alteviaPrompt
            With lStatusPrompt
                .PickList = lPickList
                .Desc = "Status"
                .Type = pbPromptType.UserEntry
                .ValueType = pbPromptValueType.String
                .DeftValue = "M2"
            End With
            .UIPrompts.Add(lStatusPrompt)

            Dim lPrompt As alteviaPrompt
            lPrompt = New alteviaPrompt
            With lPrompt
                ' Dependent on Status values "X" and "L", the codes with no amount, with
                ' AssocValue 0. It is prompted at employee add.
                lPrompt.Desc = "Exempt Amount"
                .Type = pbPromptType.ExemptionsTotal
                .SubType = pbPromptSubType.StateExemptionsTotal
                .ValueType = pbPromptValueType.Amount
                .AssocValue = 0
                .PromptWhen = pbPromptWhen.AtEmployeeAdd
                .DependentsOnPrompt = lStatusPrompt
                .DependentsOnValuesArray = New ArrayList(2)
                .DependentsOnValuesArray.Add("X")
                .DependentsOnValuesArray.Add("L")
            End With
            .UIPrompts.Add(lPrompt)

            lPrompt = New alteviaPrompt
            With lPrompt
                ' Depends only on "L" and defaults to mDeftSupRate.
                .Desc = "Flat %"
                .Type = pbPromptType.Dependent
                .ValueType = pbPromptValueType.Percentage
                .DeftValue = mDeftSupRate
                .PromptWhen = pbPromptWhen.AtEmployeeMaint
                .DependentsOnPrompt = lStatusPrompt
                .DependentsOnValuesArray = New ArrayList(1)
                .DependentsOnValuesArray.Add("L")
            End With
            .UIPrompts.Add(lPrompt)

            lPrompt = New alteviaPrompt
            With lPrompt
                .Desc = "Added W/H"
                .Type = pbPromptType.AmountOrPercent
                .ValueType = pbPromptValueType.Amount
                .DeftValue = 0
            End With
            .UIPrompts.Add(lPrompt)
        End With
    End Sub


    Private Shared Sub InitOtherTaxes()


    End Sub

    ''' <summary>
    ''' Base fields are copied first. The W-4 and guide names are not declared in this class, so
    ''' they assign the inherited members before InitEmpTaxes runs.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo
        MyBase.mImplementationDate = mImplementationDate
        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate

        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs

        MyBase.mDeftSupRate = mDeftSupRate
        MyBase.mBonusRate = mBonusRate
        MyBase.mBonusRateTip = mBonusRateTip
        MyBase.mFedTaxAmtsNeeded = mFedTaxAmtsNeeded 'UPDATE 7-3-09
        mW4Link = "https://www.dor.ms.gov/Documents/89-350-19.pdf"
        mW4Name = "Form 89-350"
        mTaxGuideLink = "https://www.dor.ms.gov/Documents/Computer%20Payroll%20Flowchart.pdf"
        mTaxGuideName = "Witholding Information"
        InitEmpTaxes()
        InitEmperTaxes()
    End Sub


End Class
