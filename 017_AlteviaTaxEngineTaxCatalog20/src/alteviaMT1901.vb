' Builds the Montana withholding catalog once per process. The shared constructor runs Init, which
' sets the identity, dates and the 0.06 supplemental and bonus rates. InitWH then adds one W/H
' description holding a bracket table and four employee prompts. InitOtherTaxes is empty, so that
' description is the only entry. The Friend constructor sets the base demo status, copies the
' shared values into its base tax object and fills the inherited guide and W-4 fields. It then
' calls InitEmpTaxes and InitEmperTaxes.
Option Compare Text

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

Public NotInheritable Class alteviaMT1901
    'REF: http://revenue.mt.gov/content/Forms/1901_withholding_forms_and_publicatons/CP-app-20180101.xls
    'REF: http://revenue.mt.gov/content/Forms/1901_withholding_forms_and_publicatons/Employers_Tax_Guide.pdf9
    Inherits alteviaTaxObject
    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    ''' <summary>
    ''' Created by its field initializer before the shared constructor runs, so InitWH can add to
    ''' it.
    ''' </summary>
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    ''' <summary>
    ''' Supplies the AssocValue of the Exemptions prompt. As a Const, it is fixed at compile time
    ''' rather than set in Init.
    ''' </summary>
    Private Const mStdAllow As Double = 1900 '2018 'UPDATE 1-10-18


    ''' <summary>
    ''' Runs once, before first use of the class.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub

    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.pbMT
        mTaxObjName = "Montana"
        mEffectiveDate = DateChange.ChangeDate("1-1-2019")
        mImplementationDate = DateChange.ChangeDate("1-1-2019")
        ' The Montana supplemental rate of 6%.
        mDeftSupRate = 0.06
        mBonusRate = 0.06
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

            'Begin Norm-------------------------
            Dim lTaxTable As alteviaTaxTable
            lTaxTable = .TaxTables.Add("N")

            Dim lBracket As alteviaTaxBracket
            'MT - Witholding-Tax-Tables-Workbook-for-Desktop-Payroll-Software.xlsx
            lBracket = lTaxTable.Add(120000, 6778, 0.066) 'TOP BRACKET
            lBracket = lTaxTable.Add(15000, 478, 0.06) 'middle
            lBracket = lTaxTable.Add(7000, 126, 0.044) 'middle
            lBracket = lTaxTable.Add(0, 0, 0.018)

        End With

        Dim lTaxDesc As New alteviaTaxDescription
        With lTaxDesc
            .ExcludeCode = pbExclude.Withholding
            .ShortName = "W/H"
            mEmpTaxDecs.Add(lTaxDesc)

            .LongName = "Withholding Tax"
            .TaxDefinitions = New alteviaTaxDefinitions
            .TaxType = pbTaxType.Withholding
            .TaxDefinitions.Add(lWHTaxDef)

            Dim lPickList As New alteviaPickList
            With lPickList
                ' These entries give only a code and a label, with no amount or table key.
                .Add("N", "Normal")
                .Add("L", "L-Flat %")
                .Add("X", "Exempt")
            End With

            Dim lStatusPrompt As New alteviaPrompt
            With lStatusPrompt
                .PickList = lPickList
                .Desc = "Status"
                .Type = pbPromptType.UserEntry
                .ValueType = pbPromptValueType.String
                .DeftValue = "N"
            End With
            .UIPrompts.Add(lStatusPrompt)


            Dim lPrompt As alteviaPrompt
            lPrompt = New alteviaPrompt
            With lPrompt
                .Desc = "Exemptions"
                ' Counts allowances from a default of 0, with mStdAllow (1900) as its AssocValue.
                ' It is tied to Status values "X" and "L".
                .Type = pbPromptType.ExemptionsTotal
                .SubType = pbPromptSubType.StandardAllowance
                .ValueType = pbPromptValueType.Allowances
                .DeftValue = 0
                .AssocValue = mStdAllow
                .PromptWhen = pbPromptWhen.AtEmployeeAdd
                .DependentsOnPrompt = lStatusPrompt
                .DependentsOnValuesArray = New ArrayList(2)
                .DependentsOnValuesArray.Add("X")
                .DependentsOnValuesArray.Add("L")
            End With
            .UIPrompts.Add(lPrompt)

            lPrompt = New alteviaPrompt
            With lPrompt
                .Desc = "Flat %"
                .Type = pbPromptType.Dependent
                .ValueType = pbPromptValueType.Percentage
                ' Defaults to mDeftSupRate, 0.06, and depends on "L" only.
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
                ' Defaults to 0 and has no dependency on Status.
                .DeftValue = 0
            End With
            .UIPrompts.Add(lPrompt)

        End With
    End Sub


    Private Shared Sub InitOtherTaxes()

    End Sub

    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo
        ' Set to "N", the same code the Status prompt uses as its default.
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
        ' These guide and W-4 fields are not declared here, so they set the inherited members, and
        ' they are assigned before InitEmpTaxes runs.
        mTaxGuideLink = "http://revenue.mt.gov/content/formsandresources/current_year_downloadable_forms/Other_Forms_Not_Yearly/Withholding_Forms/Employers_Tax_Guide.pdf"
        mTaxGuideName = "Employer's Tax Guide"
        mW4Name = "W-4"
        mW4Link = "https://app.mt.gov/myrevenue/Endpoint/DownloadPdf?yearId=871"
        InitEmpTaxes()
        InitEmperTaxes()
    End Sub


End Class
