' Builds the Arkansas withholding setup once for the type and hands it to each instance. The
' shared constructor runs Init, which fills the shared fields. Init's InitWH builds one bracketed
' W/H definition with a single table keyed "N", plus a description with Status, Allowances, Flat %
' and Added W/H prompts. The Friend constructor copies those shared fields into the
' alteviaTaxObject base, then calls InitEmpTaxes and InitEmperTaxes. No TaxCalc override is
' declared here, so the calculation itself is left to the base class.
Option Compare Text
Option Explicit On

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

Public NotInheritable Class alteviaAR1502
    Inherits alteviaTaxObject
    ''' <summary>
    ''' These shared fields shadow base fields of the same names: unqualified names refer to these,
    ''' and the constructor writes the base copies through MyBase.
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
    ''' <summary>
    ''' Given to the Allowances prompt as its AssocValue, paired with the MultTimes subtype.
    ''' </summary>
    Private Const mStdAllow As Double = 2600 / 100 '26.00

    ''' <summary>
    ''' Runs once, before the type is first used, so every instance receives the same descriptions
    ''' that Init built.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub

    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.pbAR
        mTaxObjName = "Arkansas"
        mEffectiveDate = DateChange.ChangeDate("1-1-2015")
        mImplementationDate = DateChange.ChangeDate("1-1-2015")
        ' The Arkansas supplemental rate; InitWH copies it into DeftRate and the Flat % default.
        mDeftSupRate = 0.07
        ' Kept equal to mDeftSupRate; the constructor passes both values to the base separately.
        mBonusRate = 0.07
        InitWH()
        InitOtherTaxes()
    End Sub

    Private Shared Sub InitWH()
        Dim TaxDef As New alteviaTaxDefinition
        Dim TT As alteviaTaxTable
        Dim TB As alteviaTaxBracket

        '********************************************
        With TaxDef
            .TaxRateType = pbTaxRateType.Bracketed
            .Name = "W/H"
            .ReqWholeDollarRound = False
            .DeftRate = mDeftSupRate
            .PreTaxRec = New alteviaPreTaxRecognizer(True)
            .PreTaxRec.RecognizePlan(pbPreTaxType.ER125) = True
            .PreTaxRec.RecognizePlan(pbPreTaxType.Section129) = True
            ' The Normal pick-list entry below carries "N" as its tag, matching this key.
            TT = .TaxTables.Add("N")

            'Effective 1/1/2012 Arkansas Annual Wage Bracket Method Tax Withholding Tables, Page 25
            TB = TT.Add(35099, 1481.39, 0.069)
            ' Each base amount equals the one below it plus that bracket's rate times its width:
            ' 38.69 + 0.024 × (8399 − 4299) = 137.09, and 38.69 itself is 0.009 × 4299.
            TB = TT.Add(20999, 649.49, 0.059)
            TB = TT.Add(12599, 279.89, 0.044)
            TB = TT.Add(8399, 137.09, 0.034)
            TB = TT.Add(4299, 38.69, 0.024)
            ' Starts at zero with a zero base amount, so the table covers wages from the first
            ' dollar.
            TB = TT.Add(0, 0, 0.009)

        End With

        '********************************************
        Dim TaxDesc As New alteviaTaxDescription

        'W/H calc prompts
        TaxDesc.ExcludeCode = pbExclude.BonusExempt
        TaxDesc.ShortName = "W/H"
        mEmpTaxDecs.Add(TaxDesc)

        TaxDesc.LongName = "Withholding Tax"
        TaxDesc.TaxDefinitions = New alteviaTaxDefinitions
        TaxDesc.TaxType = pbTaxType.WithHolding
        TaxDesc.TaxDefinitions.Add(TaxDef)
        '********************************************

        Dim UIPLst As New alteviaPickList
        ' Normal is the only entry with a tag; its "N" is the key of the table added above.
        UIPLst.Add("N", "Normal", 2200, "N") 'Part of Standard
        UIPLst.Add("L", "L-Flat %")
        UIPLst.Add("X", "Exempt")

        'This prompt must have the same text description as the prompt used to compute the prime tax;
        'the InitEmpLists autostandardization logic is based on this...
        Dim UIP1 As New alteviaPrompt
        UIP1.PickList = UIPLst
        UIP1.Desc = "Status"
        UIP1.Type = pbPromptType.SingleSelectCombo
        UIP1.ValueType = pbPromptValueType.String
        ' Same code as the mDemoStatus the constructor sets, so demo instances start on Normal.
        UIP1.DeftValue = "N"
        TaxDesc.UIPrompts.Add(UIP1)

        Dim UIP2 As New alteviaPrompt
        UIP2.Desc = "Allowances"
        UIP2.Type = pbPromptType.SubstitutionVar
        UIP2.SubType = pbPromptSubType.MultTimes   'AssocVar is a multiple of defined n=4 variable
        UIP2.ValueType = pbPromptValueType.Currency
        UIP2.DeftValue = 0
        UIP2.AssocValue = mStdAllow
        UIP2.PromptWhen = pbPromptWhen.NonStandard
        ' Tied to Status through the codes X and L, the two entries other than Normal.
        UIP2.DependentsOnPrompt = UIP1
        UIP2.DependentsOnValuesArray = New ArrayList(2)
        UIP2.DependentsOnValuesArray.Add("X")
        UIP2.DependentsOnValuesArray.Add("L")
        TaxDesc.UIPrompts.Add(UIP2)

        UIP2 = New alteviaPrompt
        UIP2.Desc = "Flat %"
        UIP2.Type = pbPromptType.TaxRate
        UIP2.ValueType = pbPromptValueType.Percent
        UIP2.DeftValue = mDeftSupRate
        UIP2.PromptWhen = pbPromptWhen.DependentValue
        UIP2.DependentsOnPrompt = UIP1
        UIP2.DependentsOnValuesArray = New ArrayList(1)
        UIP2.DependentsOnValuesArray.Add("L")
        TaxDesc.UIPrompts.Add(UIP2)

        UIP2 = New alteviaPrompt
        UIP2.Desc = "Added W/H"
        UIP2.Type = pbPromptType.AddW_H
        UIP2.ValueType = pbPromptValueType.Decimal
        UIP2.DeftValue = 0
        TaxDesc.UIPrompts.Add(UIP2)


    End Sub

    Private Shared Sub InitOtherTaxes()



    End Sub


    ''' <summary>
    ''' Fills every base field before InitEmpTaxes and InitEmperTaxes run, so they operate on this
    ''' state's descriptions and rates.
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

        mW4Link = "http://www.dfa.arkansas.gov/offices/incomeTax/withholding/Documents/AR4EC.pdf"
        mW4Name = "AR4EC"
        mTaxGuideLink = "http://www.dfa.arkansas.gov/offices/incomeTax/withholding/Documents/withholdTaxTables.pdf"
        mTaxGuideName = "Withholding Instructions"

        InitEmpTaxes()
        InitEmperTaxes()
    End Sub

End Class
