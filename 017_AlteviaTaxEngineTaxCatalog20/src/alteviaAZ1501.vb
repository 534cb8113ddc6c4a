' Sets up Arizona withholding as a percentage chosen per employee instead of a bracket table. The
' shared constructor runs Init, which fills the shared fields and has InitWH build one StatusRate
' definition. That definition uses a Status prompt (% of Gross or Exempt), a "% of AGI" list of
' rate codes, an "Other % of AGI" value for the <Other> code, and Added W/H. The Friend
' constructor copies the shared state into the base. At calculation time, CalcEmployeeWHTax turns
' the chosen code into OverRideRate before passing control to the base calculation.
Option Compare Text
Option Explicit On

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

Public NotInheritable Class alteviaAZ1501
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
    ''' <summary>
    ''' Never assigned, so the constructor hands False to the base.
    ''' </summary>
    Private Shared mFedTaxAmtsNeeded As Boolean

    Shared Sub New()
        Init()
    End Sub

    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.pbAZ
        mTaxObjName = "Arizona"
        mEffectiveDate = DateChange.ChangeDate("1-1-2015")
        mImplementationDate = DateChange.ChangeDate("1-1-2015")
        ' The 2.7% default of the % of AGI list.
        mDeftSupRate = 0.027
        mBonusRate = 0.027
        InitWH()
        InitOtherTaxes()
    End Sub

    Private Shared Sub InitWH()
        Dim TaxDef As New alteviaTaxDefinition
        With TaxDef
            ' StatusRate with no tax tables added; the rate comes from OverRideRate, set in
            ' CalcEmployeeWHTax.
            .TaxRateType = pbTaxRateType.StatusRate
            .Name = "W/H"
            .ReqWholeDollarRound = False
            .DeftRate = mDeftSupRate
            .PreTaxRec = New alteviaPreTaxRecognizer(True)
            .PreTaxRec.RecognizePlan(pbPreTaxType.ER125) = True
            .PreTaxRec.RecognizePlan(pbPreTaxType.Section129) = True
        End With

        'W/H calc prompts
        Dim TaxDesc As New alteviaTaxDescription
        TaxDesc.ExcludeCode = pbExclude.BonusExempt
        TaxDesc.ShortName = "W/H"
        mEmpTaxDecs.Add(TaxDesc)

        TaxDesc.LongName = "Withholding Tax"
        TaxDesc.TaxDefinitions = New alteviaTaxDefinitions
        TaxDesc.TaxType = pbTaxType.WithHolding
        TaxDesc.TaxDefinitions.Add(TaxDef)

        Dim UIPLst As New alteviaPickList
        UIPLst.Add("L", "% of Gross")
        UIPLst.Add("X", "Exempt")

        'This prompt must have the same text description as the prompt used to compute the prime tax;
        'the InitEmpLists autostandardization logic is based on this...
        Dim UIP1 As New alteviaPrompt
        UIP1.PickList = UIPLst
        UIP1.Desc = "Status"
        UIP1.Type = pbPromptType.SingleSelectCombo
        UIP1.ValueType = pbPromptValueType.String
        UIP1.DeftValue = "L"
        TaxDesc.UIPrompts.Add(UIP1)

        Dim UIP2 As New alteviaPrompt
        UIPLst = New alteviaPickList
        ' "O" is the code that CalcEmployeeWHTax checks to read the Other % of AGI prompt instead.
        UIPLst.Add("O", "<Other>", 0, "") 'Part of Standard
        ' Each code is the rate written as an invariant-culture decimal string; CalcEmployeeWHTax
        ' parses it, so "0.013" becomes 0.013, which is 1.3%.
        UIPLst.Add("0", "0.0%", 0, "0")
        UIPLst.Add("0.008", "0.8%", 0.008, "0.008")
        UIPLst.Add("0.013", "1.3%", 0.013, "0.013")
        UIPLst.Add("0.018", "1.8%", 0.018, "0.018")
        UIPLst.Add("0.027", "2.7%", 0.027, "0.027")
        UIPLst.Add("0.036", "3.6%", 0.036, "0.036")
        UIPLst.Add("0.042", "4.2%", 0.042, "0.042")
        UIPLst.Add("0.051", "5.1%", 0.051, "0.051")

        With UIP2
            .PickList = UIPLst
            .Desc = "% of AGI"
            ' A code from the list above and equal to mDeftSupRate, so the default selection is
            ' 2.7%.
            .DeftValue = "0.027"
            .ValueType = pbPromptValueType.String
            .Type = pbPromptType.SingleSelectComboSub
            .PromptWhen = pbPromptWhen.NonStandard
            .DependentsOnPrompt = UIP1
            .DependentsOnValuesArray = New ArrayList(1)
            ' Linked to Status only through the Exempt code.
            .DependentsOnValuesArray.Add("X")
        End With
        TaxDesc.UIPrompts.Add(UIP2)

        Dim UIP3 As New alteviaPrompt
        UIP3.Desc = "Other % of AGI"
        UIP3.Type = pbPromptType.Tweener
        UIP3.ValueType = pbPromptValueType.Percent
        ' Used only when "% of AGI" is set to "O", through the dependency on UIP2 below.
        UIP3.DeftValue = 0.036
        UIP3.PromptWhen = pbPromptWhen.DependentValue
        UIP3.DependentsOnPrompt = UIP2
        UIP3.DependentsOnValuesArray = New ArrayList(1)
        UIP3.DependentsOnValuesArray.Add("O")
        TaxDesc.UIPrompts.Add(UIP3)

        UIP3 = New alteviaPrompt
        UIP3.Desc = "Added W/H"
        UIP3.Type = pbPromptType.AddW_H
        UIP3.ValueType = pbPromptValueType.Decimal
        UIP3.DeftValue = 0
        TaxDesc.UIPrompts.Add(UIP3)

    End Sub

    Private Shared Sub InitOtherTaxes()

    End Sub

    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo
        ' Matches the Status prompt's default "L".
        mDemoStatus = "L"
        MyBase.mImplementationDate = mImplementationDate
        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate
        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs
        MyBase.mFedTaxAmtsNeeded = mFedTaxAmtsNeeded
        MyBase.mDeftSupRate = mDeftSupRate
        MyBase.mBonusRate = mBonusRate
        MyBase.mBonusRateTip = mBonusRateTip

        InitEmpTaxes()
        InitEmperTaxes()

    End Sub

    ''' <summary>
    ''' Exempt goes straight to the base calculation. Any other status first sets OverRideRate from
    ''' the % of AGI choice.
    ''' </summary>
    Protected Overloads Overrides Sub CalcEmployeeWHTax(ByVal TheTax As alteviaTax)

        With TheTax
            Dim StatusPL As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            ' Option Compare Text makes this comparison, and the "O" test below, case-insensitive.
            If StatusPL.Code = "X" Then
                MyBase.CalcEmployeeWHTax(TheTax)
                Exit Sub
            End If
            ' Index 1 is read as the % of AGI code and index 2 as the Other % value, matching the
            ' order InitWH adds the prompts; reordering those prompts would change what is read
            ' here.
            Dim OverrideRate As String = .PromptValues(1).ToString
            If OverrideRate = "O" Then
                .OverRideRate = CDbl(.PromptValues(2))
            Else
                ' Parsing with the invariant culture keeps "0.027" equal to 0.027 even where the
                ' current culture uses a decimal comma.
                .OverRideRate = System.Convert.ToDouble(OverrideRate, System.Globalization.CultureInfo.InvariantCulture)
            End If
            MyBase.CalcEmployeeWHTax(TheTax)
        End With
    End Sub


End Class
