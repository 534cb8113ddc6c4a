' Defines the Utah tax object, whose withholding is a flat 4.95% on two single-bracket tables
' keyed by the Single and Married status codes, followed by a credit that shrinks as earnings
' rise. A shared constructor builds the tables, the Status picklist and two prompts once. Each
' instance copies them into the base fields and then runs InitEmpTaxes and InitEmperTaxes.
' PostTaxCredits lowers the computed tax by that credit, and PostTaxCreditsDesc repeats the same
' steps while writing them to CalcDesc and also lowering Tax. Option Compare Text makes the status
' code tests in both methods case-insensitive.
Option Compare Text

Imports Altevia.TaxEngine.TaxObjects

Partial Public NotInheritable Class alteviaUT1801
    Inherits Altevia.TaxEngine.TaxObjects.alteviaTaxObject

    Private Shared mTaxObjId As Altevia.TaxEngine.pbInterfaces2.pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New Altevia.TaxEngine.TaxObjects.alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New Altevia.TaxEngine.TaxObjects.alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""


    Shared Sub New()
        Call Init()
    End Sub

    ''' <summary>
    ''' mDeftSupRate must be assigned before InitWH runs, because InitWH copies it into DeftRate and
    ''' into the Flat % prompt default.
    ''' </summary>
    Private Shared Sub Init()
        mTaxObjId = pbInterfaces2.pbTaxObjId.pbUT
        mTaxObjName = "Utah"
        mEffectiveDate = DateChange.ChangeDate("1-1-2018")
        mImplementationDate = DateChange.ChangeDate("1-1-2018")
        ' The flat 4.95% of both tables in InitWH.
        mDeftSupRate = 0.0495
        mBonusRate = 0.0495
        InitWH()
        InitOtherTaxes()
    End Sub

    Private Shared Sub InitWH()
        Dim TaxDefinition As New Altevia.TaxEngine.TaxObjects.alteviaTaxDefinition
        Dim UIPrompt As Altevia.TaxEngine.TaxObjects.alteviaPrompt
        Dim MaritalPrompt As Altevia.TaxEngine.TaxObjects.alteviaPrompt
        Dim PicklistStatus As Altevia.TaxEngine.TaxObjects.alteviaPickList
        Dim TaxBracket As Altevia.TaxEngine.TaxObjects.alteviaTaxBracket
        Dim TaxTable As Altevia.TaxEngine.TaxObjects.alteviaTaxTable
        Dim TaxDescription As alteviaTaxDescription

        ' The two tables "S" and "M" each hold one bracket from 0 at 4.95%, so before the credit
        ' both statuses are taxed alike; at that rate, 20,000 of taxable earnings is 990.
        TaxDefinition.TaxRateType = pbInterfaces2.pbTaxRateType.TwoTable
        TaxDefinition.Name = "W/H"
        TaxDefinition.ReqWholeDollarRound = False
        TaxDefinition.DeftRate = mDeftSupRate

        'Pre-Tax Deductions
        TaxDefinition.PreTaxRec = New Altevia.TaxEngine.TaxObjects.alteviaPreTaxRecognizer(True)
        TaxDefinition.PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.ERCafeteria) = True
        TaxDefinition.PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.ERPreTax) = True

        TaxTable = TaxDefinition.TaxTables.Add("S")
        TaxBracket = TaxTable.Add(0, 0, 0.0495)

        TaxTable = TaxDefinition.TaxTables.Add("M")
        TaxBracket = TaxTable.Add(0, 0, 0.0495)


        TaxDescription = New alteviaTaxDescription
        TaxDescription.ExcludeCode = pbInterfaces2.pbExclude.EESocSecMedicare
        TaxDescription.ShortName = "W/H"
        mEmpTaxDecs.Add(TaxDescription)

        TaxDescription.LongName = "Withholding Tax"
        TaxDescription.TaxDefinitions = New TaxObjects.alteviaTaxDefinitions
        TaxDescription.TaxType = pbInterfaces2.pbTaxType.W2
        TaxDescription.TaxDefinitions.Add(TaxDefinition)

        ' The S and M codes match the table keys above. X and L have no table, and PostTaxCredits
        ' returns early for both.
        PicklistStatus = New Altevia.TaxEngine.TaxObjects.alteviaPickList
        PicklistStatus.Add("S", "Single")
        PicklistStatus.Add("M", "Married")
        PicklistStatus.Add("L", "L-Flat %") '<<Tip: When adding, Code is one char, and must be unique>>
        PicklistStatus.Add("X", "Exempt")

        MaritalPrompt = New Altevia.TaxEngine.TaxObjects.alteviaPrompt
        MaritalPrompt.PickList = PicklistStatus
        MaritalPrompt.Desc = "Status" '<<Tip: When adding, Marital Prompt must be of type "Picklist">>
        MaritalPrompt.Type = pbInterfaces2.pbPromptType.Picklist
        MaritalPrompt.ValueType = pbInterfaces2.pbPromptValueType.Char
        ' Married is the default status, so a new entry starts with the 720 allowance and the
        ' 14,256 wage base.
        MaritalPrompt.DeftValue = "M" '<<Tip: When adding, Marital Prompt deft value must be code of picklist>>

        TaxDescription.UIPrompts.Add(MaritalPrompt)

        'Flat percent
        UIPrompt = New alteviaPrompt
        UIPrompt = New alteviaPrompt
        ' This prompt is shown only when the status is L, and it starts at the 4.95% default rate.
        UIPrompt.Desc = "Flat %"
        UIPrompt.Type = pbInterfaces2.pbPromptType.Fld
        UIPrompt.ValueType = pbInterfaces2.pbPromptValueType.Per
        UIPrompt.DeftValue = mDeftSupRate
        UIPrompt.PromptWhen = pbInterfaces2.pbPromptWhen.WhenDependentsOn
        UIPrompt.DependentsOnPrompt = MaritalPrompt
        UIPrompt.DependentsOnValuesArray = New ArrayList(1)
        UIPrompt.DependentsOnValuesArray.Add("L")
        TaxDescription.UIPrompts.Add(UIPrompt)

        UIPrompt = New alteviaPrompt
        ' This dollar amount applies to every status and starts at 0.
        UIPrompt.Desc = "Added W/H"
        UIPrompt.Type = pbInterfaces2.pbPromptType.Inc
        UIPrompt.ValueType = pbInterfaces2.pbPromptValueType.Dollar
        UIPrompt.DeftValue = 0
        TaxDescription.UIPrompts.Add(UIPrompt)

    End Sub

    Private Shared Sub InitOtherTaxes()

    End Sub


    ''' <summary>
    ''' The constructor passes the id, name, dates, descriptions and rates to the base, then stores
    ''' the guide and W-4 names and links.
    ''' </summary>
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
        mTaxGuideLink = "http://tax.utah.gov/forms/pubs/pub-14.pdf"
        mTaxGuideName = "Publication 14"
        mW4Name = "W-4"
        mW4Link = "http://www.irs.gov/pub/irs-pdf/fw4.pdf"
        ' These calls come last, after every base field above has been assigned.
        Call InitEmpTaxes()
        Call InitEmperTaxes()

    End Sub

    ''' <summary>
    ''' The credit is the allowance minus 1.3% of taxable earnings above the wage base, rounded to
    ''' cents away from zero and floored at 0; the tax is then lowered by that credit and never left
    ''' negative. For example, a single filer with 20,000 taxable has 12,872 × 1.3% = 167.336, which
    ''' rounds to 167.34, so the credit is 360 − 167.34 = 192.66 and a 990 tax becomes 797.34. The
    ''' credit reaches 0 at about 34,820.31 for single and about 69,640.62 for married.
    ''' </summary>
    Protected Overrides Sub PostTaxCredits(ByVal TheTax As TaxObjects.alteviaTax)
        With TheTax
            Dim Allowance As Double
            Dim WageBase As Double
            Dim WageIncrement As Double
            Dim PostTaxCredit As Double
            Dim Exempts As Double
            Dim StatusPair As alteviaCodeDescPair
            Exempts = CDbl(.PromptValues(1))

            ' SelectedStatus indexes the picklist of the prompt at MaritalIndex, which gives the
            ' code and description of the chosen status.
            StatusPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            ' X and L end without a credit. A code outside these four leaves WageBase and
            ' Allowance at 0, so the credit works out to 0.
            Select Case StatusPair.Code
                Case "X"
                    Exit Sub

                Case "L"
                    Exit Sub

                Case "S"
                    WageBase = 7128
                    Allowance = 360

                Case "M"
                    WageBase = 14256
                    Allowance = 720

            End Select

            WageIncrement = System.Math.Max(0, .TaxableEarnings - WageBase)
            WageIncrement *= 0.013
            ' The reduction is rounded to cents before it is subtracted, which keeps it equal to
            ' the value PostTaxCreditsDesc prints.
            WageIncrement = System.Math.Round(WageIncrement, 2, MidpointRounding.AwayFromZero)

            PostTaxCredit = System.Math.Max(0, (Allowance - WageIncrement))

            .Tax -= PostTaxCredit

            ' The result is floored at 0 when the credit exceeds the tax; for example, a 100 tax
            ' with a 360 credit ends at 0.
            If .Tax < 0 Then .Tax = 0

        End With
    End Sub

    ''' <summary>
    ''' This follows the same steps as PostTaxCredits and writes each one to CalcDesc. It also
    ''' subtracts the credit from Tax, so the two methods must stay in step to report the figure
    ''' that is actually applied.
    ''' </summary>
    Protected Overrides Sub PostTaxCreditsDesc(ByVal TheTax As TaxObjects.alteviaTax)
        With TheTax
            Dim Allowance As Double
            Dim WageBase As Double
            Dim WageIncrement As Double
            Dim PostTaxCredit As Double
            Dim Temp As String
            Dim TaxBefore As Double
            Dim StatusPair As alteviaCodeDescPair
            StatusPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            Select Case StatusPair.Code
                Case "X"
                    Exit Sub

                Case "L"
                    Exit Sub

                Case "S"
                    WageBase = 7128
                    Allowance = 360

                Case "M"
                    WageBase = 14256
                    Allowance = 720

            End Select

            ' The base credit line is written before any reduction, using the picklist description
            ' such as Single or Married.
            Temp = String.Format("Post tax base credit for {0} is {1:C}", StatusPair.Desc, Allowance)
            .CalcDesc.Add(Temp)

            'must use this to determine if there was an increase
            WageIncrement = System.Math.Max(0, .TaxableEarnings - WageBase)

            ' Math.Max keeps WageIncrement from going negative, so this branch is taken when
            ' earnings are at or below WageBase, and the full allowance becomes the credit.
            If WageIncrement <= 0 Then
                Temp = String.Format("TaxableEarnings earnings of {0:C} is below wage base of {1:C}. Post tax credit is {2:C}", .TaxableEarnings, WageBase, Allowance)
                .CalcDesc.Add(Temp)
                PostTaxCredit = Allowance
            Else

                WageIncrement = System.Math.Max(0, .TaxableEarnings - WageBase)
                WageIncrement *= 0.013
                WageIncrement = System.Math.Round(WageIncrement, 2, MidpointRounding.AwayFromZero)

                'Reduction to credit is 1.3% of (400,000 - 14,256.00) is 5,009.43
                Temp = String.Format("Reduction to credit is 1.3% of ({0:C} - {1:C}) is {2:C}", .TaxableEarnings, WageBase, WageIncrement)
                .CalcDesc.Add(Temp)

                PostTaxCredit = System.Math.Max(0, (Allowance - WageIncrement))
                'Credit of 720.00 reduced by 5,009.43 is 0.00
                Temp = String.Format("Credit of {0:C} reduced by {1:C} is {2:C}", Allowance, WageIncrement, PostTaxCredit)
                .CalcDesc.Add(Temp)
            End If

            ' A zero credit leaves Tax untouched and adds no line; a positive credit is floored at
            ' 0, as in PostTaxCredits.
            If PostTaxCredit > 0 Then
                TaxBefore = .Tax
                .Tax -= PostTaxCredit
                If .Tax < 0 Then .Tax = 0
                'Tax of 13,779.61 reduced by credit of 0 is 13,779.61
                Temp = String.Format("Tax of {0:C} reduced by credit of {1:C} is {2:C}", TaxBefore, PostTaxCredit, .Tax)
                .CalcDesc.Add(Temp)
            End If
        End With
    End Sub

End Class
