' Defines the Arkansas withholding tax object with its own bracket arithmetic and bracket listing.
' The shared constructor runs Init, which fills the shared fields and has InitWH build one
' bracketed table keyed "N" along with the Status, Allowances, Flat % and Added W/H prompts. The
' Friend constructor copies that state into the base and calls InitEmpTaxes and InitEmperTaxes.
' TaxCalc and TaxCalcDesc choose a bracket through the selected status's tag and subtract its base
' amount from earnings times rate. ViewTaxTables prints the same table as text.
Option Compare Text
Option Explicit On

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

Public NotInheritable Class alteviaAR2001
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
    Private Const mStdAllow As Double = 2600 / 100 '26.00

    Shared Sub New()
        Init()
    End Sub

    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.pbAR
        mTaxObjName = "Arkansas"
        mEffectiveDate = DateChange.ChangeDate("1-1-2020")
        mImplementationDate = DateChange.ChangeDate("3-1-2020")
        ' The 2020 Arkansas supplemental rate (2020-B.6); InitWH copies it into DeftRate.
        mDeftSupRate = 0.069
        mBonusRate = 0.069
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
            TT = .TaxTables.Add("N")

            ' The six top brackets share the 6.6% rate and differ only in the amount subtracted,
            ' which falls by 100 per step and then by 40 at 86201. With tax = earnings × rate −
            ' base, each step up adds that difference to the tax.
            TB = TT.Add(86201, 803.4, 0.066)
            TB = TT.Add(85201, 843.4, 0.066)
            TB = TT.Add(84101, 943.4, 0.066)
            TB = TT.Add(82801, 1043.4, 0.066)
            TB = TT.Add(81801, 1143.4, 0.066)
            TB = TT.Add(80801, 1243.4, 0.066)
            ' Example: 40,000 in this bracket gives 40000 × 0.059 = 2360.00, minus 762.55 =
            ' 1597.45.
            TB = TT.Add(37900, 762.55, 0.059)
            TB = TT.Add(22600, 421.46, 0.05)
            TB = TT.Add(13700, 237.77, 0.034)
            TB = TT.Add(9100, 182.97, 0.03)
            TB = TT.Add(4600, 91.98, 0.02)
            ' Zero rate and zero subtraction, so earnings in the lowest bracket yield no tax.
            TB = TT.Add(0, 0, 0)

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
        ' The "N" tag is how TaxCalc finds the "N" table.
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

    ''' <summary>
    ''' When mDescCalc is set, TaxCalc hands off to CalcEmployeeWHTaxDesc and computes nothing
    ''' itself. Otherwise it computes only the amount, while TaxCalcDesc uses the same formula and
    ''' also records the working.
    ''' </summary>
    Protected Overrides Sub TaxCalc(ByVal TheTax As alteviaTax)
        If mDescCalc Then
            CalcEmployeeWHTaxDesc(TheTax)
            Exit Sub
        End If

        With TheTax
            ' MaritalIndex locates the Status prompt and SelectedStatus picks its entry. That
            ' entry's Tag then names the table, and "N" is the only key added in InitWH.
            Dim StatusPL As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            Dim TT As alteviaTaxTable = .SelectedDefinition.TaxTables.Item(StatusPL.Tag)
            Dim TB As alteviaTaxBracket = TT.TaxBracket(.TaxableEarnings)
            ' The subtraction happens before rounding to cents, with midpoints rounded away from
            ' zero: 40000 × 0.059 − 762.55 = 1597.45.
            .Tax = Math.Round((.TaxableEarnings * TB.TaxRate) - TB.BaseTax, 2, MidpointRounding.AwayFromZero)

        End With

    End Sub


    ''' <summary>
    ''' Repeats TaxCalc's lookup and formula, additionally rounding the product alone into StpRes so
    ''' each step can be shown.
    ''' </summary>
    Protected Overrides Sub TaxCalcDesc(ByVal TheTax As alteviaTax)
        Dim s As String = ""
        Dim StpRes As Double
        With TheTax
            Dim StatusPL As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            Dim TT As alteviaTaxTable = .SelectedDefinition.TaxTables.Item(StatusPL.Tag)
            Dim TB As alteviaTaxBracket = TT.TaxBracket(.TaxableEarnings)
            ' The product rounded to cents, used only in the description text.
            StpRes = Math.Round((.TaxableEarnings * TB.TaxRate), 2, MidpointRounding.AwayFromZero)
            .Tax = Math.Round((.TaxableEarnings * TB.TaxRate) - TB.BaseTax, 2, MidpointRounding.AwayFromZero)

            ' For 40,000 in the 5.9% bracket this reads roughly "Tax: 5.9% of $40,000.00 is
            ' $2,360.00 minus $762.55 is $1,597.45"; the C format follows the current culture.
            s = String.Format("Tax: {0}% of {1:C} is {2:C} minus {3:C} is {4:C}", _
                              (TB.TaxRate * 100).ToString, .TaxableEarnings, StpRes, TB.BaseTax, .Tax)

            .CalcDesc.Add(s)

        End With
    End Sub

    ''' <summary>
    ''' Lists the first table of the first employee tax, with one line per bracket and a title line
    ''' first.
    ''' </summary>
    Public Overrides ReadOnly Property ViewTaxTables() As String()
        Get
            Dim sLst As New List(Of String)

            sLst.Add("Arkansas")
            With EmployeeTaxes.Item(0)
                Dim TB1, TB2 As ITaxBracket
                Dim s As String
                Dim TTs As ITaxTables = .SelectedDefinition.TaxTables
                Dim TT As ITaxTable

                TT = TTs.Item(0)
                Dim i, c As Integer
                c = TT.Count - 1

                ' Walks from the last item down to item 1. With items in the order added (highest
                ' start first), the lines run from the lowest bracket upward, and each upper bound
                ' is the start of the next item.
                For i = c To 1 Step -1
                    TB1 = TT.Item(i)
                    TB2 = TT.Item(i - 1)

                    s = String.Format("Over-{0,13:C} but not over-{1,13:C} then the tax is {2,5}% of the amount minus {3,13:C}", _
                                   TB1.StartingAmt, TB2.StartingAmt, TB1.TaxRate * 100, TB1.BaseTax)
                    sLst.Add(s)
                Next

                ' The 26 dots fill the space of the 13-character "but not over-" text plus the
                ' 13-wide amount, keeping the open-ended top line aligned with the others.
                Dim sdup As String = StrDup(26, ".")
                TB1 = TT.Item(0)
                s = String.Format("Over-{0,13:C} {1} then the tax is {2,5}% of the amount minus {3,13:C}", _
                                   TB1.StartingAmt, sdup, TB1.TaxRate * 100, TB1.BaseTax)
                sLst.Add(s)

            End With

            Return sLst.ToArray
        End Get
    End Property

End Class
