' Defines Louisiana withholding as a single flat-rate tax. The shared constructor runs Init once
' per type. Init sets the dates and the 3% rate, then has InitWH build one withholding definition,
' its one-row table and its Status, Flat % and Added W/H prompts into the shared employee
' description list. Each instance made through the Friend constructor copies those shared values
' into the base-class fields, then calls InitEmpTaxes and InitEmperTaxes.
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2

Public NotInheritable Class alteviaLA2501
    Inherits alteviaTaxObject
    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As DateTime
    Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip as String = ""
    Private Shared mFedTaxAmtsNeeded As Boolean
    Private Const mStdAllow As Double = 1000
    Private Const mPerAllow As Double = 4500

    ''' <summary>
    ''' The shared constructor runs once, before the first instance or shared member is used, so
    ''' every instance sees the same filled description lists.
    ''' </summary>
    Shared Sub New()    ' used to initialize all the shared variables.
        Init()
    End Sub

    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.LA
        mTaxObjName = "Louisiana"
        mEffectiveDate = DateChange.ChangeDate("1-1-2025")
        mImplementationDate = DateChange.ChangeDate("1-1-2025")
        ' Louisiana's 2025 flat rate of 3%. InitWH reads it for the one table row and the Flat %
        ' prompt, so it is set first.
        mDeftSupRate = 0.03
        mBonusRate = mDeftSupRate
        InitWH()
        InitOtherTaxes()
    End Sub
    ''' <summary>
    ''' Builds one flat-rate withholding definition and its description. The single row (0, 0, rate)
    ''' applies the rate from the first dollar, e.g. taxable wages of 1,000 at 3% give 30.
    ''' </summary>
    Private Shared Sub InitWH()
        Dim Td As New alteviaTaxDefinition
        Td.TaxRateType = pbTaxRateType.pbFlatRateTax
        Td.Name = "W/H"
        Td.ReqWholeDollarRound = False
        Td.DeftRate = mDeftSupRate
        ' Cafeteria and Section 125 plan deductions are recognized as pre-tax for this
        ' withholding.
        Td.PreTaxRec = New alteviaPreTaxRecognizer(True)
        Td.PreTaxRec.RecognizePlan(pbPreTaxType.alteviaCafeteria) = True
        Td.PreTaxRec.RecognizePlan(pbPreTaxType.alteviaSection125) = True
        With Td.TaxTables.Add("N")
            .Add(0, 0, mDeftSupRate)
        End With

        Dim D As New alteviaTaxDescription
        D.ExcludeCode = pbExclude.alteviaNoCrossFut
        D.ShortName = "W/H"
        mEmpTaxDecs.Add(D)
        D.LongName = "Withholding Tax"
        D.TaxDefinitions = New alteviaTaxDefinitions
        D.TaxType = pbTaxType.alteviaWHTax
        D.TaxDefinitions.Add(Td)

        ' Each status entry carries an amount and the table code N that the definition above uses;
        ' the L and X entries carry neither.
        Dim PL As New alteviaPickList
        PL.Add("N", "No Standard Deduction", 0, "N")
        PL.Add("S", "Single/Mar; 1 Exemption", 12500, "N")
        PL.Add("M", "Married; 2 Exemptions", 25000, "N")
        PL.Add("L", "L-Flat %")
        PL.Add("X", "Exempt")

        Dim P As New alteviaPrompt
        P.PickList = PL
        P.Desc = "Status"
        P.Type = pbPromptType.alteviaListSelect
        P.ValueType = pbPromptValueType.alteviaString
        P.DeftValue = "M"

        D.UIPrompts.Add(P)

        ' This prompt is tied to the Status prompt's L code and defaults to the 3% rate.
        Dim P1 As New alteviaPrompt
        P1.Desc = "Flat %"
        P1.Type = pbPromptType.alteviaNumber
        P1.ValueType = pbPromptValueType.alteviaDouble
        P1.DeftValue = mDeftSupRate
        P1.PromptWhen = pbPromptWhen.alteviaHasValue
        P1.DependentsOnPrompt = P
        P1.DependentsOnValuesArray = New ArrayList(1)
        P1.DependentsOnValuesArray.Add("L")

        D.UIPrompts.Add(P1)

        Dim P2 As New alteviaPrompt
        P2.Desc = "Added W/H"
        P2.Type = pbPromptType.alteviaAmount
        P2.ValueType = pbPromptValueType.alteviaCurrency
        P2.DeftValue = 0

        D.UIPrompts.Add(P2)
    End Sub

    Private Shared Sub InitOtherTaxes()
        'Reserved for other taxes and code specific to this entity
    End Sub

    ''' <summary>
    ''' Copies the shared values into the base-class fields before InitEmpTaxes and InitEmperTaxes
    ''' run, so those calls see this entity's descriptions and rates.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo

        'Key variables needed from above that must be set
        MyBase.mImplementationDate = alteviaLA2501.mImplementationDate
        MyBase.mTaxObjId = alteviaLA2501.mTaxObjId
        MyBase.mTaxObjName = alteviaLA2501.mTaxObjName
        MyBase.mEffectiveDate = alteviaLA2501.mEffectiveDate
        MyBase.mEmpTaxDecs = alteviaLA2501.mEmpTaxDecs
        MyBase.mEmperTaxDecs = alteviaLA2501.mEmperTaxDecs
        MyBase.mDeftSupRate = alteviaLA2501.mDeftSupRate
        MyBase.mBonusRate = alteviaLA2501.mBonusRate
        MyBase.mBonusRateTip = alteviaLA2501.mBonusRateTip
        MyBase.mFedTaxAmtsNeeded = alteviaLA2501.mFedTaxAmtsNeeded

        ' These are the names and form links shown to users for the tax guide and the L-4
        ' withholding form.
        mTaxGuideLink = "http://www.revenue.louisiana.gov/forms/publications/1306(1_12)TF.pdf"
        mTaxGuideName = "Tax Guide"

        mW4Name = "L-4"
        mW4Link = "http://revenue.louisiana.gov/forms/taxforms/1300(4_11)F.pdf"

        InitEmpTaxes()
        InitEmperTaxes()
    End Sub

End Class
