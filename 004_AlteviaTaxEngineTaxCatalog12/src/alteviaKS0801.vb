' Builds the Kansas tax object. A shared constructor creates the metadata and a single employee
' withholding description with two bracket tables keyed S and M. Each instance copies that shared
' state into its base fields before the base builds its taxes. The withholding prompts hold the
' status choice, an exemption count with its per-exemption amount, a flat percent linked to status
' L and an added withholding amount. No calculation is overridden here, so all computation comes
' from the base class.
Option Compare Text

Public NotInheritable Class alteviaKS0801
    Inherits TaxEngine.TaxObjects.alteviaTaxObject

    ''' <summary>
    ''' Shared metadata, filled once by Init and copied into the base fields by each instance
    ''' constructor.
    ''' </summary>
    Shared mTaxObjId As pbInterfaces2.pbTaxObjId
    Shared mTaxObjName As String
    Shared mEffectiveDate As Date
    Shared mImplementationDate As Date

    Shared mEmpTaxDecs As New TaxObjects.alteviaTaxDescriptions
    Shared mEmperTaxDecs As New TaxObjects.alteviaTaxDescriptions
    Shared mDeftSupRate As Double
    Shared mBonusRate As Double
    Shared mBonusRateTip As String = ""

#Region " Init "

    ''' <summary>
    ''' Runs once before the class is first used, so the shared fields are ready before any instance
    ''' copies them.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub

    ''' <summary>
    ''' InitOtherTaxes adds nothing, so withholding is the only employee description.
    ''' </summary>
    Private Shared Sub Init()
        mTaxObjId = pbInterfaces2.pbTaxObjId.Kansas
        mTaxObjName = "Kansas"
        mEffectiveDate = DateChange.ChangeDate("1-1-2008")
        mImplementationDate = DateChange.ChangeDate("1-1-2008")
        mDeftSupRate = 0.05
        mBonusRate = 0.05
        mBonusRateTip = ""
        InitWH()
        InitOtherTaxes()
    End Sub

    ''' <summary>
    ''' Annual amount per exemption, attached to the Exemptions prompt as its AssocValue.
    ''' </summary>
    Const mStdAllow As Double = 2250

    Private Shared Sub InitWH()
        Dim td As TaxObjects.alteviaTaxDefinition = New TaxObjects.alteviaTaxDefinition
        td.TaxRateType = pbInterfaces2.pbTaxRateType.Table
        td.Name = "W/H"
        td.ReqWholeDollarRound = True
        td.DeftRate = mDeftSupRate
        td.PreTaxRec = New TaxObjects.alteviaPreTaxRecognizer(True)
        ' Brackets are added highest threshold first as threshold, base amount and rate. Each base
        ' amount equals the tax on the bands below it: 525 = (18,000 - 3,000) × 3.5%, and 1,462.5
        ' = 525 + (33,000 - 18,000) × 6.25%. The first 3,000 carries a zero rate.
        With td.TaxTables.Add("S")
            .Add(33000, 1462.5, 0.0645)
            .Add(18000, 525.0, 0.0625)
            .Add(3000, 0.0, 0.035)
            .Add(0, 0, 0.0)
        End With
        ' Every M threshold and base amount is exactly twice its S counterpart, at the same rates.
        With td.TaxTables.Add("M")
            .Add(66000, 2925.0, 0.0645)
            .Add(36000, 1050.0, 0.0625)
            .Add(6000, 0.0, 0.035)
            .Add(0, 0, 0.0)
        End With

        Dim d As TaxObjects.alteviaTaxDescription = New TaxObjects.alteviaTaxDescription
        With d
            .ExcludeCode = pbInterfaces2.pbExclude.WH
            .ShortName = "W/H"
            mEmpTaxDecs.Add(d)
            .LongName = "Withholding Tax"
            .TaxDefinitions = New TaxObjects.alteviaTaxDefinitions
            .TaxType = pbInterfaces2.pbTaxType.Withholding
            .TaxDefinitions.Add(td)

            Dim pl As TaxObjects.alteviaPickList = New TaxObjects.alteviaPickList
            pl.Add("S", "Single/Married, 2 working")
            pl.Add("M", "Married, 1 working (Joint)")
            pl.Add("L", "L-Flat %")
            pl.Add("X", "Exempt")

            ' Status defaults to M, and the prompts below depend on its X and L values.
            Dim gnStatPr As TaxObjects.alteviaPrompt = New TaxObjects.alteviaPrompt
            With gnStatPr
                .PickList = pl
                .Desc = "Status"
                .Type = pbInterfaces2.pbPromptType.View
                .ValueType = pbInterfaces2.pbPromptValueType.Picklist
                .DeftValue = "M"
            End With
            .UIPrompts.Add(gnStatPr)

            ' The prompts follow Status in the order Exemptions, Flat %, Added W/H.
            With .UIPrompts
                Dim p As TaxObjects.alteviaPrompt = New TaxObjects.alteviaPrompt
                With p
                    .Desc = "Exemptions"
                    .Type = pbInterfaces2.pbPromptType.Allowance
                    .SubType = pbInterfaces2.pbPromptSubType.OnlyIncludeInCalculations
                    .ValueType = pbInterfaces2.pbPromptValueType.Numeric
                    .DeftValue = 0
                    .AssocValue = mStdAllow
                    .PromptWhen = pbInterfaces2.pbPromptWhen.ValuesChanged
                    .DependentsOnPrompt = gnStatPr
                    .DependentsOnValuesArray = New System.Collections.ArrayList(2)
                    .DependentsOnValuesArray.Add("X")
                    .DependentsOnValuesArray.Add("L")
                End With
                d.UIPrompts.Add(p)

                p = New TaxObjects.alteviaPrompt
                With p
                    ' Linked to status L under the pbHideWhenNotValue rule, and defaults to the
                    ' supplemental rate.
                    .Desc = "Flat %"
                    .Type = pbInterfaces2.pbPromptType.Rate
                    .ValueType = pbInterfaces2.pbPromptValueType.Percent
                    .DeftValue = mDeftSupRate
                    .PromptWhen = pbInterfaces2.pbPromptWhen.pbHideWhenNotValue
                    .DependentsOnPrompt = gnStatPr
                    .DependentsOnValuesArray = New System.Collections.ArrayList(1)
                    .DependentsOnValuesArray.Add("L")
                End With
                d.UIPrompts.Add(p)

                p = New TaxObjects.alteviaPrompt
                With p
                    .Desc = "Added W/H"
                    .Type = pbInterfaces2.pbPromptType.AddedWithholding
                    .ValueType = pbInterfaces2.pbPromptValueType.Amount
                    .DeftValue = 0
                End With
                d.UIPrompts.Add(p)
            End With

        End With
    End Sub

    ''' <summary>
    ''' Kansas defines no employee taxes beyond withholding, so this adds no descriptions.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()

    End Sub

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Copies the shared metadata into the base fields and sets the demo flag, then calls
    ''' InitEmpTaxes and InitEmperTaxes last, once those fields are set.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo

        'don't forget to set all metadata accordingly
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
