' Builds the Oklahoma withholding catalog once and gives it to each instance. The shared
' constructor runs Init, which sets identity, dates and the 4.75% default and bonus rates. InitWH
' then builds one W/H description with Single and Married tables and four prompts. InitOtherTaxes
' adds nothing, so W/H is the only employee description. Each instance copies the shared values
' into the base, sets guide and form references, then calls InitEmpTaxes and InitEmperTaxes.
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

Public NotInheritable Class alteviaOK2401
    Inherits alteviaTaxObject

    Private Shared ReadOnly mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared ReadOnly mEmperTaxDecs As New alteviaTaxDescriptions
#Region " Comon initialization "
    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    ''' <summary>
    ''' Annual allowance per exemption, carried as the Exemptions prompt's AssocValue.
    ''' </summary>
    Const mStdAllow As Double = 1000
    Shared Sub New()
        Init()
    End Sub
    Private Shared Sub Init()
        mTaxObjId = 37
        mTaxObjName = "Oklahoma"
        mEffectiveDate = ChangeDate("1-1-2024")
        mImplementationDate = ChangeDate("1-1-2024")
        mDeftSupRate = 0.0475
        mBonusRate = 0.0475
        mBonusRateTip = ""
        InitWH()
        InitOtherTaxes()
    End Sub
#End Region

    Private Shared Sub InitWH()
        Dim SD As New alteviaTaxDefinition
        SD.TaxRateType = pbTaxRateType.Table
        SD.Name = "W/H"
        ' Withholding here asks for whole-dollar rounding.
        SD.ReqWholeDollarRound = True
        SD.DeftRate = mDeftSupRate
        SD.PreTaxRec = New alteviaPreTaxRecognizer(True)
        SD.PreTaxRec.RecognizePlan(pbPreTaxType.KPlan) = True
        SD.PreTaxRec.RecognizePlan(pbPreTaxType.MPlan) = True
        ' Tables are keyed S and M, matching the Single and Married pick-list codes. Rows run from
        ' the highest floor down, and each base is the row below's base plus the span times that
        ' lower row's rate. For example, (7350 − 6350) × 0.0025 = 2.5. Below 6350 the rate is 0,
        ' and the Married floors are roughly double the Single ones.
        Dim T As alteviaTaxTable = SD.TaxTables.Add("S")
        T.Add(13550D, 153.5, 0.0475)
        T.Add(11250D, 67.25, 0.0375)
        T.Add(10100D, 35.63, 0.0275)
        T.Add(8850D, 13.75, 0.0175)
        T.Add(7350D, 2.5, 0.0075)
        T.Add(6350D, 0D, 0.0025)
        T.Add(0D, 0D, 0D)
        T = SD.TaxTables.Add("M")
        T.Add(27100D, 307, 0.0475)
        T.Add(22500D, 134.5, 0.0375)
        T.Add(20200D, 71.25, 0.0275)
        T.Add(17700D, 27.5, 0.0175)
        T.Add(14700D, 5, 0.0075)
        T.Add(12700D, 0D, 0.0025)
        T.Add(0D, 0D, 0D)


        Dim TDesc As New alteviaTaxDescription
        TDesc.ExcludeCode = pbExclude.Withholding
        TDesc.ShortName = "W/H"
        mEmpTaxDecs.Add(TDesc)
        TDesc.LongName = "Withholding Tax"
        TDesc.TaxDefinitions = New alteviaTaxDefinitions
        TDesc.TaxType = pbTaxType.Withholding

        TDesc.TaxDefinitions.Add(SD)
        Dim PL As New alteviaPickList
        PL.Add("S", "Single")
        PL.Add("M", "Married")
        PL.Add("L", "L-Flat %")
        PL.Add("X", "Exempt")

        Dim P2 As New alteviaPrompt
        P2.PickList = PL
        P2.Desc = "Status"
        P2.Type = pbPromptType.pbMarital
        P2.ValueType = pbPromptValueType.String
        ' Defaults to M, matching the demo status set in the constructor.
        P2.DeftValue = "M"
        TDesc.UIPrompts.Add(P2)

        ' Tied to Status through the values X and L; AssocValue carries the 1,000 allowance.
        Dim P As New alteviaPrompt
        P.Desc = "Exemptions"
        P.Type = pbPromptType.GetValue
        P.SubType = pbPromptSubType.NbrExempt
        P.ValueType = pbPromptValueType.Integer
        P.DeftValue = 0
        P.AssocValue = mStdAllow
        P.PromptWhen = pbPromptWhen.Default
        P.DependentsOnPrompt = P2
        P.DependentsOnValuesArray = New ArrayList(2)
        P.DependentsOnValuesArray.Add("X")
        P.DependentsOnValuesArray.Add("L")
        TDesc.UIPrompts.Add(P)

        ' Tied to Status only through L; defaults to the 4.75% supplemental rate.
        P = New alteviaPrompt
        P.Desc = "Flat %"
        P.Type = pbPromptType.GetPercentage
        P.ValueType = pbPromptValueType.Amount
        P.DeftValue = mDeftSupRate
        P.PromptWhen = pbPromptWhen.AsNeeded
        P.DependentsOnPrompt = P2
        P.DependentsOnValuesArray = New ArrayList(1)
        P.DependentsOnValuesArray.Add("L")
        TDesc.UIPrompts.Add(P)

        P = New alteviaPrompt
        P.Desc = "Added W/H"
        P.Type = pbPromptType.AddBackAmount
        P.ValueType = pbPromptValueType.Monetary
        P.DeftValue = 0
        TDesc.UIPrompts.Add(P)

    End Sub
    ''' <summary>
    ''' Adds nothing, so mEmpTaxDecs holds only W/H and mEmperTaxDecs stays empty.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()
    End Sub

    ''' <summary>
    ''' Guide and form references are set before InitEmpTaxes and InitEmperTaxes run, the reverse of
    ''' the Ohio object's order.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)
        MyBase.New()
        mIsDemo = IsDemo
        mDemoStatus = "M"
        MyBase.mImplementationDate = mImplementationDate
        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate
        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs
        MyBase.mDeftSupRate = mDeftSupRate
        MyBase.mBonusRate = mBonusRate
        MyBase.mBonusRateTip = mBonusRateTip
        mTaxGuideLink = "https://www.ok.gov/tax/documents/2018WHTables.pdf"
        mTaxGuideName = "OK W/H Tables"
        mW4Name = "W-4"
        mW4Link = "http://www.irs.gov/pub/irs-pdf/fw4.pdf"
        InitEmpTaxes()
        InitEmperTaxes()
    End Sub
End Class 'alteviaOK2401
