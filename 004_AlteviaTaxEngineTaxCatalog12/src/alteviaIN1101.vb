' Builds the Indiana tax object. A shared constructor runs once to create the metadata and the
' employee tax descriptions: a flat-rate withholding tax, and a county income tax with a choice of
' flat locality rates. Each instance copies that shared state into its base fields before the base
' builds its tax list. The withholding description's prompts hold personal and child allowance
' counts, and the county-tax override reads those counts back: it annualizes earnings, subtracts
' the allowances and de-annualizes. The AEIC override takes a fixed share of the federal credit,
' and a parallel path does the same while writing a step-by-step description.
Option Compare Text

Public NotInheritable Class alteviaIN1101
    Inherits TaxEngine.TaxObjects.alteviaTaxObject

    ''' <summary>
    ''' Shared metadata, filled once by Init and copied into the base fields by each instance
    ''' constructor.
    ''' </summary>
    Shared mTaxObjId As pbInterfaces2.pbTaxObjId
    Shared mTaxObjName As String
    Shared mEffectiveDate As Date
    Shared mImplementationDate As Date

    ''' <summary>
    ''' Description collections shared by every instance, because the constructor hands these same
    ''' objects to the base.
    ''' </summary>
    Shared mEmpTaxDecs As New TaxObjects.alteviaTaxDescriptions
    Shared mEmperTaxDecs As New TaxObjects.alteviaTaxDescriptions
    ''' <summary>
    ''' Supplemental rate, reused as the withholding definition's default rate, its only bracket
    ''' rate and the Flat % prompt default.
    ''' </summary>
    Shared mDeftSupRate As Double
    Shared mBonusRate As Double
    Shared mBonusRateTip As String = ""
    Shared mFedTaxAmtsNeeded As Boolean

#Region " Init "

    ''' <summary>
    ''' Runs once before the class is first used, so the shared fields are filled before any
    ''' instance constructor copies them.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub

    ''' <summary>
    ''' InitWH runs before InitOtherTaxes, so the withholding description is added to mEmpTaxDecs
    ''' ahead of the county description.
    ''' </summary>
    Private Shared Sub Init()
        mTaxObjId = pbInterfaces2.pbTaxObjId.Indiana
        mTaxObjName = "Indiana"
        mEffectiveDate = DateChange.ChangeDate("1-1-2011")
        mImplementationDate = DateChange.ChangeDate("1-1-2011")
        mDeftSupRate = 0.034
        mBonusRate = 0.034
        mFedTaxAmtsNeeded = True
        InitWH()
        InitOtherTaxes()
    End Sub

    ''' <summary>
    ''' Annual amounts per personal allowance and per child, attached to the allowance prompts and
    ''' subtracted in the county taxable-earnings override after annualizing.
    ''' </summary>
    Const mPerAllow As Double = 1000
    Const mDepAllow As Double = 1500

    Private Shared Sub InitWH()
        Dim td As TaxObjects.alteviaTaxDefinition = New TaxObjects.alteviaTaxDefinition
        td.TaxRateType = pbInterfaces2.pbTaxRateType.Flat
        td.Name = "W/H"
        td.ReqWholeDollarRound = False
        td.DeftRate = mDeftSupRate
        td.PreTaxRec = New TaxObjects.alteviaPreTaxRecognizer(True)
        ' A single table keyed N whose only bracket starts at zero with no base amount, so every
        ' dollar of taxable wages gets the same rate.
        With td.TaxTables.Add("N")
            .Add(0, 0, mDeftSupRate)
        End With

        Dim d As TaxObjects.alteviaTaxDescription = New TaxObjects.alteviaTaxDescription
        With d
            .ExcludeCode = pbInterfaces2.pbExclude.WH
            .ShortName = "W/H"
            ' Added before the remaining properties are set; the collection holds this same
            ' object, so the later assignments still show through it.
            mEmpTaxDecs.Add(d)
            .LongName = "Withholding Tax"
            .TaxDefinitions = New TaxObjects.alteviaTaxDefinitions
            .TaxType = pbInterfaces2.pbTaxType.Withholding
            .TaxDefinitions.Add(td)

            ' Status codes; the allowance and Flat % prompts below are tied to the X and L values.
            Dim pl As TaxObjects.alteviaPickList = New TaxObjects.alteviaPickList
            pl.Add("N", "Normal")
            pl.Add("L", "L-Flat %")
            pl.Add("X", "Exempt")

            Dim gnStatPr As TaxObjects.alteviaPrompt = New TaxObjects.alteviaPrompt
            With gnStatPr
                .PickList = pl
                .Desc = "Status"
                .Type = pbInterfaces2.pbPromptType.View
                .ValueType = pbInterfaces2.pbPromptValueType.Picklist
                .DeftValue = "N"
            End With
            .UIPrompts.Add(gnStatPr)

            ' Prompt order matters: Status is index 0, Per Allows is 1 and Children is 2, and the
            ' county override reads PromptValues and UIPrompts at positions 1 and 2.
            With .UIPrompts
                Dim p As TaxObjects.alteviaPrompt = New TaxObjects.alteviaPrompt
                With p
                    .Desc = "Per Allows"
                    .Type = pbInterfaces2.pbPromptType.Allowance
                    .SubType = pbInterfaces2.pbPromptSubType.OnlyIncludeInCalculations
                    .ValueType = pbInterfaces2.pbPromptValueType.Numeric
                    .DeftValue = 0
                    ' AssocValue carries the annual amount for each allowance counted in this
                    ' prompt.
                    .AssocValue = mPerAllow
                    .PromptWhen = pbInterfaces2.pbPromptWhen.ValuesChanged
                    .DependentsOnPrompt = gnStatPr
                    .DependentsOnValuesArray = New System.Collections.ArrayList(2)
                    .DependentsOnValuesArray.Add("X")
                    .DependentsOnValuesArray.Add("L")
                End With
                d.UIPrompts.Add(p)

                p = New TaxObjects.alteviaPrompt
                With p
                    .Desc = "Children"
                    .Type = pbInterfaces2.pbPromptType.Allowance
                    .SubType = pbInterfaces2.pbPromptSubType.OnlyIncludeInCalculations
                    .ValueType = pbInterfaces2.pbPromptValueType.Numeric
                    .DeftValue = 0
                    .AssocValue = mDepAllow
                    .PromptWhen = pbInterfaces2.pbPromptWhen.ValuesChanged
                    .DependentsOnPrompt = gnStatPr
                    .DependentsOnValuesArray = New System.Collections.ArrayList(2)
                    .DependentsOnValuesArray.Add("X")
                    .DependentsOnValuesArray.Add("L")
                End With
                d.UIPrompts.Add(p)

                p = New TaxObjects.alteviaPrompt
                ' Linked to status L under the pbHideWhenNotValue rule, and defaults to the
                ' supplemental rate.
                With p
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
    ''' Builds an AEIC description whose first prompt is a True/False toggle, which
    ''' CalcEmployeeAeicCredit reads as PromptValues(0). The definition's DeftRate of 0.06 is the
    ''' share taken of the federal credit.
    ''' </summary>
    Private Shared Sub InitAeic()
        Dim td As TaxObjects.alteviaTaxDefinition = New TaxObjects.alteviaTaxDefinition
        td.TaxRateType = pbInterfaces2.pbTaxRateType.Table
        td.Name = "AEIC"
        td.ReqWholeDollarRound = False
        td.DeftRate = 0.06
        td.PreTaxRec = New TaxObjects.alteviaPreTaxRecognizer(False)

        Dim d As TaxObjects.alteviaTaxDescription = New TaxObjects.alteviaTaxDescription
        With d
            .ExcludeCode = pbInterfaces2.pbExclude.StAeic
            .ShortName = "AEIC"
            mEmpTaxDecs.Add(d)
            .LongName = "Advanced Earned Income Credit"
            .TaxDefinitions = New TaxObjects.alteviaTaxDefinitions
            .TaxType = pbInterfaces2.pbTaxType.AEIC
            .TaxDefinitions.Add(td)

            With .UIPrompts
                Dim p As TaxObjects.alteviaPrompt = .Add("AEIC")
                With p
                    .Type = pbInterfaces2.pbPromptType.EditToggle
                    .ValueType = pbInterfaces2.pbPromptValueType.TrueFalse
                    .DeftValue = False
                End With
            End With
        End With
    End Sub

    ''' <summary>
    ''' County income tax: a picklist prompt names one of four flat definitions, and a percent
    ''' prompt is tied to the &lt;Other&gt; choice.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()
        Dim lp As TaxObjects.alteviaPrompt

        Dim td As TaxObjects.alteviaTaxDefinition

        Dim d As TaxObjects.alteviaTaxDescription = New TaxObjects.alteviaTaxDescription
        With d
            .ExcludeCode = pbInterfaces2.pbExclude.CountyTax
            .ShortName = "Cnty Tx"
            .LongName = "County Income Tax"
            .TaxDefinitions = New TaxObjects.alteviaTaxDefinitions
            .TaxType = pbInterfaces2.pbTaxType.CountyIncomeTax

            lp = New TaxObjects.alteviaPrompt
            Dim otherPr As TaxObjects.alteviaPrompt = lp
            lp.Desc = d.ShortName
            lp.Type = pbInterfaces2.pbPromptType.DollarReason
            lp.ValueType = pbInterfaces2.pbPromptValueType.Picklist

            ' Defaults to <Other>, the name of the zero-rate definition below and the value the
            ' Cnty Tax % prompt depends on.
            lp.DeftValue = "<Other>"
            .UIPrompts.Add(lp)
            mEmpTaxDecs.Add(d)

            lp = New TaxObjects.alteviaPrompt
            lp.Desc = "Cnty Tax %"
            lp.Type = pbInterfaces2.pbPromptType.TaxAmount
            lp.ValueType = pbInterfaces2.pbPromptValueType.Percent
            lp.DeftValue = 0.0
            lp.PromptWhen = pbInterfaces2.pbPromptWhen.pbHideWhenNotValue
            lp.DependentsOnPrompt = otherPr
            lp.DependentsOnValuesArray = New System.Collections.ArrayList(1)
            lp.DependentsOnValuesArray.Add("<Other>")
            .UIPrompts.Add(lp)


            ' One recognizer instance is shared by all four county definitions.
            Dim pr As TaxObjects.alteviaPreTaxRecognizer = New TaxObjects.alteviaPreTaxRecognizer(True)

            td = New TaxObjects.alteviaTaxDefinition
            Dim tt As TaxObjects.alteviaTaxTable = td.TaxTables.Add("")
            td.Name = "<Other>"
            td.PreTaxRec = pr
            td.TaxRateType = pbInterfaces2.pbTaxRateType.Flat
            ' A zero-rate single bracket; the Cnty Tax % prompt above is the one linked to this
            ' <Other> choice.
            Dim tb As TaxObjects.alteviaTaxBracket = tt.Add(0, 0, 0.00000)
            .TaxDefinitions.Add(td)

            td = New TaxObjects.alteviaTaxDefinition
            tt = td.TaxTables.Add("")
            td.PreTaxRec = pr
            td.TaxRateType = pbInterfaces2.pbTaxRateType.Flat
            td.Name = "Evansville"
            ' Each named locality is a one-bracket flat table, so its rate applies from the first
            ' dollar.
            tb = tt.Add(0, 0, 0.01000)
            .TaxDefinitions.Add(td)

            td = New TaxObjects.alteviaTaxDefinition
            tt = td.TaxTables.Add("")
            td.PreTaxRec = pr
            td.TaxRateType = pbInterfaces2.pbTaxRateType.Flat
            td.Name = "Fort Wayne"
            tb = tt.Add(0, 0, 0.01000)
            .TaxDefinitions.Add(td)

            td = New TaxObjects.alteviaTaxDefinition
            tt = td.TaxTables.Add("")
            td.PreTaxRec = pr
            td.TaxRateType = pbInterfaces2.pbTaxRateType.Flat
            td.Name = "Indianapolis"
            tb = tt.Add(0, 0, 0.016500)
            .TaxDefinitions.Add(td)
        End With
    End Sub

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Copies the shared metadata into the base fields and sets the demo state. InitEmpTaxes and
    ''' InitEmperTaxes are called last, after those fields hold this object's values. Every instance
    ''' receives the same description collections.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo
        mDemoStatus = "N"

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
        MyBase.mFedTaxAmtsNeeded = mFedTaxAmtsNeeded

        mW4Link = "https://forms.in.gov/Download.aspx?id=2702" : mW4Name = "WH-4"
        mTaxGuideLink = "http://www.in.gov/dor/reference/files/dn01.pdf" : mTaxGuideName = "DN #1"
        InitEmpTaxes()
        InitEmperTaxes()
    End Sub

#End Region

#Region " Calcs "
    ''' <summary>
    ''' When mDescCalc is set, the descriptive variant does the same work and also logs its steps. A
    ''' locked tax keeps its value, and a cleared AEIC toggle (prompt 0) forces the tax to zero.
    ''' Otherwise the federal object's EmployeeTaxes(1) amount is multiplied by the selected
    ''' definition's default rate and rounded to cents, with halves rounded away from zero. For
    ''' example, 125.00 at 0.06 gives 7.50.
    ''' </summary>
    Protected Overrides Sub CalcEmployeeAeicCredit(ByVal TheTax As TaxEngine.TaxObjects.alteviaTax)
        If mDescCalc Then
            CalcEmployeeAeicCreditDesc(TheTax)
            Return
        End If

        With TheTax
            If .Locked Then Exit Sub
            If Not CBool(.PromptValues(0)) Then
                .Tax = 0 : Exit Sub
            End If
            Dim AEICr As Double = mFedTaxObj.EmployeeTaxes(1).Tax
            Dim Rate As Double = .SelectedDefinition.DeftRate
            .Tax = Math.Round(AEICr * Rate, 2, MidpointRounding.AwayFromZero)
        End With
    End Sub

    ''' <summary>
    ''' Gives the same result as CalcEmployeeAeicCredit, but clears CalcDesc first and then records
    ''' a header line and a line with the rate, federal amount and credit. A locked tax logs only
    ''' its locked value, and a cleared toggle sets zero without adding any lines.
    ''' </summary>
    Private Sub CalcEmployeeAeicCreditDesc(ByVal TheTax As TaxEngine.TaxObjects.alteviaTax)
        Dim Desc As String = String.Empty, S As String = String.Empty, Neg As Boolean = False, WrkSt As String = String.Empty, UseSt As String = String.Empty, DisSt As String = String.Empty, ChgSe As Boolean = False, TaxDis As Double = 0

        With TheTax
            .CalcDesc.Clear()
            If .Locked Then S = String.Format("Credit is locked at {0:C}", .Tax) : .CalcDesc.Add(S) : Exit Sub
            If Not CBool(.PromptValues(0)) Then
                .Tax = 0 : Exit Sub
            End If
            Desc = String.Concat(mTaxObjName, ": ", .TaxDescription.LongName) : .CalcDesc.Add(Desc)
            Dim AEICr As Double = mFedTaxObj.EmployeeTaxes(1).Tax
            Dim Rate As Double = .SelectedDefinition.DeftRate

            .Tax = Math.Round(AEICr * Rate, 2, MidpointRounding.AwayFromZero)
            S = String.Format("Credit: {0:F}% of Federal AEIC of {1:C} is {2:C}", Rate * 100, AEICr, .Tax) : .CalcDesc.Add(S)

        End With
    End Sub

#Region " Employee Calc Factors "

    ''' <summary>
    ''' Only the county tax is adjusted; every other tax gets the base taxable earnings unchanged.
    ''' For the county tax, base earnings are annualized, reduced by the allowance counts times 1000
    ''' and 1500, then de-annualized. For example, 30,000 annualized with counts 1 and 2 becomes
    ''' 30,000 - 1,000 - 3,000 = 26,000 before de-annualizing. The result is not floored, so large
    ''' counts can make it negative.
    ''' </summary>
    Protected Overrides Function GetTaxableEarnings(ByVal TheTax As TaxEngine.TaxObjects.alteviaTax, ByVal SD As TaxEngine.TaxObjects.alteviaTaxDefinition, ByRef Neg As Boolean) As Double
        If TheTax.TaxDescription.ExcludeCode <> TaxEngine.pbInterfaces2.pbExclude.CountyTax Then Return MyBase.GetTaxableEarnings(TheTax, SD, Neg)

        Dim Ret As Double = MyBase.GetTaxableEarnings(TheTax, SD, Neg), cnt As Double

        Ret = Annualize(Ret)

        ' Reads positions 1 and 2 of the first employee tax's prompts, which in InitWH's order are
        ' Per Allows and Children.
        cnt = mEmpTaxes(0).PromptValues(1)
        Ret -= (cnt * mPerAllow)
        cnt = mEmpTaxes(0).PromptValues(2)
        Ret -= (cnt * mDepAllow)

        Ret = DeAnnualize(Ret)
        Return Ret
    End Function

    ''' <summary>
    ''' Mirrors GetTaxableEarnings step for step and adds one CalcDesc line per step. The annualize
    ''' and de-annualize lines are left out when the annualization factor is 1.
    ''' </summary>
    Protected Overrides Function GetTaxableEarningsDesc(ByVal TheTax As TaxEngine.TaxObjects.alteviaTax, ByVal SD As TaxEngine.TaxObjects.alteviaTaxDefinition, ByRef Neg As Boolean) As Double
        If TheTax.TaxDescription.ExcludeCode <> TaxEngine.pbInterfaces2.pbExclude.CountyTax Then Return MyBase.GetTaxableEarningsDesc(TheTax, SD, Neg)

        Dim Ret As Double = MyBase.GetTaxableEarningsDesc(TheTax, SD, Neg), cnt As Double, Amt1 As Double = Ret, S As String, PName As String

        Ret = Annualize(Ret)
        If mPayPeriodMgr.AnnualizationFactor <> 1 Then
            S = String.Format("{0:C} annualized is {1:C}", Amt1, Ret)
            TheTax.CalcDesc.Add(S)
        End If

        cnt = mEmpTaxes(0).PromptValues(1)
        ' The label comes from the same prompt position as the count, so the logged name matches
        ' the allowance actually subtracted.
        PName = mEmpTaxes(0).TaxDescription.UIPrompts.Item(1).Desc
        Amt1 = Ret
        Ret -= (cnt * mPerAllow)
        S = String.Format("{0:C} reduced by {1:N0}({2}={3:N0}) is {4:C}", Amt1, cnt, PName, mPerAllow, Ret)
        TheTax.CalcDesc.Add(S)

        cnt = mEmpTaxes(0).PromptValues(2)
        PName = mEmpTaxes(0).TaxDescription.UIPrompts.Item(2).Desc
        Amt1 = Ret
        Ret -= (cnt * mDepAllow)
        S = String.Format("{0:C} reduced by {1:N0}({2}={3:N0}) is {4:C}", Amt1, cnt, PName, mDepAllow, Ret)
        TheTax.CalcDesc.Add(S)

        Amt1 = Ret
        Ret = DeAnnualize(Ret)
        If mPayPeriodMgr.AnnualizationFactor <> 1 Then
            S = String.Format("{0:C} de-annualized is {1:C}", Amt1, Ret)
            TheTax.CalcDesc.Add(S)
        End If
        Return Ret
    End Function

#End Region

#End Region

End Class
