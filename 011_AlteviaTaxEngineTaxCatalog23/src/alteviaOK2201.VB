Option Compare Text

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

Public NotInheritable Class alteviaOK2201
Inherits alteviaTaxObject

    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date

    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    Private Const mStdAllow As Double = 1000.0#
 
    Shared Sub New()
        Init()
    End Sub

    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.Oklahoma
        mTaxObjName = "Oklahoma"
        mEffectiveDate = DateChange.ChangeDate("1-1-2022")
        mImplementationDate = DateChange.ChangeDate("1-1-2022")
        mDeftSupRate = 0.0475
        mBonusRate = 0.0475
        mBonusRateTip = ""

        InitWH()
        InitOtherTaxes()
    End Sub
 
    Private Shared Sub InitWH()
        Dim td As New alteviaTaxDefinition
        With td
            .TaxRateType = pbTaxRateType.Calculated
            .Name = "W/H"
            .ReqWholeDollarRound = True
            .DeftRate = mDeftSupRate
            .PreTaxRec = New alteviaPreTaxRecognizer(True)
            .PreTaxRec.RecognizePlan(pbPreTaxType.Code125) = True
            .PreTaxRec.RecognizePlan(pbPreTaxType.Code125_2) = True

            '============= S ===============
            Dim st As alteviaTaxTable = td.TaxTables.Add("S")
            Dim sb As alteviaTaxBracket = st.Add(13550.0#, 153.5, 0.0475)
            sb = st.Add(11250.0#, 67.25, 0.0375)
            sb = st.Add(10100.0#, 35.63, 0.0275)
            sb = st.Add(8850.0#, 13.75, 0.0175)
            sb = st.Add(7350.0#, 2.5, 0.0075)
            sb = st.Add(6350.0#, 0.0, 0.0025)
            sb = st.Add(0.0#, 0.0, 0.0)

            '============= M ===============
            Dim mt As alteviaTaxTable = td.TaxTables.Add("M")
            Dim mb As alteviaTaxBracket = mt.Add(24900.0#, 224.5, 0.0475)
            mb = mt.Add(22500.0#, 134.5, 0.0375)
            mb = mt.Add(20200.0#, 71.25, 0.0275)
            mb = mt.Add(17700.0#, 27.5, 0.0175)
            mb = mt.Add(14700.0#, 5.0, 0.0075)
            mb = mt.Add(12700.0#, 0.0, 0.0025)
            mb = mt.Add(0.0#, 0.0, 0.0)
        End With

        Dim wh As New alteviaTaxDescription
        With wh
            .ExcludeCode = pbExclude.WH
            .ShortName = "W/H"
            mEmpTaxDecs.Add(wh)

            .LongName = "Withholding Tax"
            .TaxDefinitions = New alteviaTaxDefinitions
            .TaxType = pbTaxType.Withholding
            .TaxDefinitions.Add(td)

            Dim pl As New alteviaPickList
            pl.Add("S", "Single")
            pl.Add("M", "Married")
            pl.Add("L", "L-Flat %")
            pl.Add("X", "Exempt")

            Dim uip As alteviaPrompt
            uip = New alteviaPrompt
            With uip
                .PickList = pl
                .Desc = "Status"
                .Type = pbPromptType.GenericList
                .ValueType = pbPromptValueType.StringValue
                .DeftValue = "M"
            End With
            Dim deptup As alteviaPrompt = uip
            wh.UIPrompts.Add(uip)

            uip = New alteviaPrompt
            With uip
                .Desc = "Exemptions"
                .Type = pbPromptType.pbAllowance
                .SubType = pbPromptSubType.Exemptions
                .ValueType = pbPromptValueType.NumericAmount
                .DeftValue = 0
                .AssocValue = mStdAllow
                .PromptWhen = pbPromptWhen.pbHideWhenValue
                .DependentsOnPrompt = deptup
                .DependentsOnValuesArray = New ArrayList(2)
                .DependentsOnValuesArray.Add("X")
                .DependentsOnValuesArray.Add("L")
            End With
            wh.UIPrompts.Add(uip)

            uip = New alteviaPrompt
            With uip
                .Desc = "Flat %"
                .Type = pbPromptType.Rate
                .ValueType = pbPromptValueType.pbRate
                .DeftValue = mDeftSupRate
                .PromptWhen = pbPromptWhen.pbHideWhenNotValue
                .DependentsOnPrompt = deptup
                .DependentsOnValuesArray = New ArrayList(1)
                .DependentsOnValuesArray.Add("L")
            End With
            wh.UIPrompts.Add(uip)

            uip = New alteviaPrompt
            With uip
                .Desc = "Added W/H"
                .Type = pbPromptType.pbAddedWh
                .ValueType = pbPromptValueType.pbDouble
                .DeftValue = 0
            End With
            wh.UIPrompts.Add(uip)

        End With
    End Sub

    Private Shared Sub InitOtherTaxes()

    End Sub
 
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

        mTaxGuideLink = "https://www.ok.gov/tax/documents/2018WHTables.pdf"
        mTaxGuideName = "OK W/H Tables"
        mW4Name = "W-4"
        mW4Link = "http://www.irs.gov/pub/irs-pdf/fw4.pdf"

        InitEmpTaxes()
        InitEmperTaxes()

    End Sub

End Class
