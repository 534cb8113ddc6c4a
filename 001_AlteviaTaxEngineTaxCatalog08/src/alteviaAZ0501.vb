' Defines the Arizona withholding tax object, where the Normal status takes its rate from a chosen
' percentage labelled as a share of federal withholding. A shared constructor builds the
' withholding description once, with no bracket tables and five prompts, and flags that federal
' tax amounts are needed. Instances copy these values into the base fields. CalcEmployeeWHTax
' turns the chosen percentage into OverRideRate before handing off to the base calculation. It
' reads prompts by position, so it depends on the order in which InitWH adds them.
Option Compare Text

#Region " Imports "
Imports Altevia.TaxEngine.TaxObjects
#End Region

#Region " alteviaAZ0501 "
Public NotInheritable Class alteviaAZ0501
    Inherits alteviaTaxObject

#Region " TaxObject Class - Private Declarations "
    Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions

    'Default Employer Supplemental Rate
    Private Shared mDeftSupRate As Double
    'Employer Bonus Rate
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    Private Shared mFedTaxAmtsNeeded As Boolean
#End Region

#Region " TaxObject Class - Shared Constructor "
    Shared Sub New()
        Init()
    End Sub

    Private Shared Sub Init()
        mTaxObjId = pbInterfaces2.pbTaxObjId.mtArizona
        mTaxObjName = "Arizona"
        mEffectiveDate = DateChange.ChangeDate("1-1-2008")
        mImplementationDate = DateChange.ChangeDate("1-1-2008")
        ' Zero default and bonus rates also make the Flat % prompt default to 0.
        mDeftSupRate = 0
        mBonusRate = 0
        mFedTaxAmtsNeeded = True
        InitWH()
        InitOtherTaxes()
    End Sub
#End Region

#Region " Tax Object Initializers "
    Private Shared Sub InitWH()

        Dim TaxDef As New alteviaTaxDefinition
        ' No tax table is added here; CalcEmployeeWHTax supplies the rate through OverRideRate.
        TaxDef.TaxRateType = pbInterfaces2.pbTaxRateType.trFixedGross
        TaxDef.Name = "W/H"
        TaxDef.ReqWholeDollarRound = False
        TaxDef.DeftRate = mDeftSupRate
        TaxDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
        Dim EmpTaxDec As New alteviaTaxDescription
        EmpTaxDec.ExcludeCode = pbInterfaces2.pbExclude.etWage304017
        EmpTaxDec.ShortName = "W/H"
        mEmpTaxDecs.Add(EmpTaxDec)
        EmpTaxDec.LongName = "Withholding Tax"
        EmpTaxDec.TaxDefinitions = New alteviaTaxDefinitions
        EmpTaxDec.TaxType = pbInterfaces2.pbTaxType.Withholding
        EmpTaxDec.TaxDefinitions.Add(TaxDef)

        Dim Ps As New alteviaPickList
        Ps.Add("N", "Normal")
        Ps.Add("L", "L-Flat %")
        Ps.Add("X", "Exempt")

        Dim P1 As New alteviaPrompt
        P1.PickList = Ps
        P1.Desc = "Status"
        P1.Type = pbInterfaces2.pbPromptType.DropDown
        P1.ValueType = pbInterfaces2.pbPromptValueType.Text
        P1.DeftValue = "N"
        EmpTaxDec.UIPrompts.Add(P1)

        Dim P2 As New alteviaPrompt
        Ps = New alteviaPickList
        ' Each listed code equals its percentage, and the third value is that code over 100 ("19"
        ' pairs with 0.19), the same conversion CalcEmployeeWHTax applies; "O" switches to the
        ' Other % prompt instead.
        Ps.Add("O", "<Other>", 0, "")
        Ps.Add("0", "0.0%", 0, "0")
        Ps.Add("10", "10.0%", 0.1, "10")
        Ps.Add("19", "19.0%", 0.19, "19")
        Ps.Add("23", "23.0%", 0.23, "23")
        Ps.Add("31", "31.0%", 0.31, "31")
        Ps.Add("37", "37.0%", 0.37, "37")
        P2.PickList = Ps
        P2.Desc = "% of Federal W/H"

        ' The default "23" matches the 0.23 default of the Other % prompt.
        P2.DeftValue = "23"
        P2.ValueType = pbInterfaces2.pbPromptValueType.Text
        P2.Type = pbInterfaces2.pbPromptType.ComboBox

        ' This is prompt 1, hidden for the X and L statuses.
        P2.PromptWhen = pbInterfaces2.pbPromptWhen.OnDependentNoMatch
        P2.DependentsOnPrompt = P1
        P2.DependentsOnValuesArray = New ArrayList(2)
        P2.DependentsOnValuesArray.Add("X")
        P2.DependentsOnValuesArray.Add("L")
        EmpTaxDec.UIPrompts.Add(P2)

        Dim P3 As New alteviaPrompt
        P3.Desc = "Other % of Fed W/H"
        P3.Type = pbInterfaces2.pbPromptType.OtherState
        P3.ValueType = pbInterfaces2.pbPromptValueType.Rate
        P3.DeftValue = 0.23
        ' This is prompt 2, shown only when prompt 1 is "O"; its Rate value is used as entered,
        ' with no division by 100.
        P3.PromptWhen = pbInterfaces2.pbPromptWhen.OnDependentMatch
        P3.DependentsOnPrompt = P2
        P3.DependentsOnValuesArray = New ArrayList(1)
        P3.DependentsOnValuesArray.Add("O")
        EmpTaxDec.UIPrompts.Add(P3)

        P2 = New alteviaPrompt
        P2.Desc = "Flat %"
        P2.Type = pbInterfaces2.pbPromptType.PercentBox
        P2.ValueType = pbInterfaces2.pbPromptValueType.Rate
        P2.DeftValue = mDeftSupRate
        ' Flat % is prompt 3 and shows only for the L status.
        P2.PromptWhen = pbInterfaces2.pbPromptWhen.OnDependentMatch
        P2.DependentsOnPrompt = P1
        P2.DependentsOnValuesArray = New ArrayList(1)
        P2.DependentsOnValuesArray.Add("L")
        EmpTaxDec.UIPrompts.Add(P2)

        P2 = New alteviaPrompt
        P2.Desc = "Added W/H"
        P2.Type = pbInterfaces2.pbPromptType.MoneyBox
        P2.ValueType = pbInterfaces2.pbPromptValueType.Dollars
        P2.DeftValue = 0
        EmpTaxDec.UIPrompts.Add(P2)

    End Sub 'InitWH
    Private Shared Sub InitOtherTaxes()
        'Not used with TaxObject
    End Sub 'InitOtherTaxes
#End Region

#Region " TaxObject Class - Private Instance Constructor "
    Friend Sub New(ByVal IsDemo As Boolean)

        mIsDemo = IsDemo
        mDemoStatus = "N"

        'Set the mDeftSupRate to the mDefRate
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
#End Region


#Region " TaxObject Class - Protected Methods "
    Protected Overrides Sub CalcEmployeeWHTax(ByVal TheTax As Altevia.TaxEngine.TaxObjects.alteviaTax)

        With TheTax

            Dim PickInfo As TaxEngine.TaxObjects.alteviaCodeDescPair

            ' Looks up the pick list entry for the selected status in the prompt at MaritalIndex
            ' to get its status code.
            PickInfo = .TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList(.SelectedStatus)

            ' Under Option Compare Text this comparison ignores case. The L and X statuses skip
            ' the percentage logic and use the base calculation unchanged.
            If PickInfo.Code <> "N" Then
                MyBase.CalcEmployeeWHTax(TheTax)
                Exit Sub
            End If

            ' PromptValues(1) is the % of Federal W/H code and PromptValues(2) is the Other %
            ' rate, so reordering the prompts in InitWH changes what is read here.
            Dim PIndex As String = .PromptValues(1).ToString
            If PIndex = "O" Then
                .OverRideRate = CDbl(.PromptValues(2))
            Else
                ' A listed code is a whole percentage: "31" gives 31 / 100.0 = 0.31.
                .OverRideRate = Convert.ToDouble(PIndex) / 100.0
            End If

            MyBase.CalcEmployeeWHTax(TheTax)
        End With
    End Sub
#End Region

End Class
#End Region
