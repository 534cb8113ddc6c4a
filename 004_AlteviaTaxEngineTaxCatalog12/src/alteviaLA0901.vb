' Defines the Louisiana state withholding tax object. A shared constructor builds, once per type,
' one bracketed W/H tax definition with single and married tables, plus the employee tax
' description and its UI prompts. Each instance assigns those shared settings to its base-class
' fields, adds the tax guide and L-4 form names and links, and then builds its employee and
' employer taxes. PostTaxCredits lowers an already computed tax by credits derived from the status
' and the dependent count. PostTaxCreditsDesc repeats that calculation and writes each step to the
' tax's calculation description.
#Region " Option Statements "

Option Compare Text
Option Explicit On
Option Strict On

#End Region

#Region " Imports "

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

#End Region

Public NotInheritable Class alteviaLA0901
    Inherits alteviaTaxObject

#Region " Variable Declarations "

    ''' <summary>
    ''' Shared values are set once by Init and assigned to each instance's base fields by the Friend
    ''' constructor.
    ''' </summary>
    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String

    Private Shared mEffectiveDate As Date                    '  Will likely have to change for each year.
    Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions        '  These will hold the employee and employer 
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions      '  tax descriptions (alteviaTaxDescription)
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    Private Shared mFedTaxAmtsNeeded As Boolean

    ''' <summary>
    ''' The allowance per dependent exemption
    ''' </summary>
    Private Const mStdAllow As Double = 1000
    ''' <summary>
    ''' Personal exemption amount. PostTaxCredits adds one of these for status S and two (9,000) for
    ''' status M, on top of the dependent allowance.
    ''' </summary>
    Private Const mPerAllow As Double = 4500

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Runs Init once per type, so every instance shares the same descriptions and dates.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub

#End Region

#Region " Inits "

    ''' <summary>
    ''' Initializes shared variables
    ''' </summary>
    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.LAState
        mTaxObjName = "Louisiana"
        mEffectiveDate = DateChange.ChangeDate("7-1-2009")
        mImplementationDate = DateChange.ChangeDate("7-1-2009")
        mDeftSupRate = 0
        ' The bonus rate follows the default supplemental rate of zero.
        mBonusRate = mDeftSupRate
        mFedTaxAmtsNeeded = True

        ' InitWH must run after the fields above because it reads mDeftSupRate for the
        ' definition's default rate and for the Flat % prompt.
        InitWH()
        InitOtherTaxes()
    End Sub

    Private Shared Sub InitWH()
        Dim aTaxDef As New alteviaTaxDefinition
        Dim aTaxDesc As New alteviaTaxDescription
        Dim aPickList As alteviaPickList
        Dim aTaxBracket As alteviaTaxBracket
        Dim aTaxTable As alteviaTaxTable
        Dim aPrompt As alteviaPrompt
        Dim msStatusPrompt As alteviaPrompt

        '  The WitholdingTax for Louisiana
        With aTaxDef
            ' Bracketed rates: each table below lists its brackets from the highest threshold down
            ' to zero.
            .TaxRateType = pbTaxRateType.Bracketed
            .Name = "W/H"
            .ReqWholeDollarRound = False
            .DeftRate = mDeftSupRate

            .PreTaxRec = New alteviaPreTaxRecognizer(True)


            '  Add the Tax Tables
            aTaxTable = .TaxTables.Add("S")
            ' Each base amount equals the tax of the brackets beneath it: 12,500 × 0.021 = 262.50,
            ' and 262.50 + 37,500 × 0.037 = 1,650.
            aTaxBracket = aTaxTable.Add(50000.0#, 1650.0#, 0.0505)
            aTaxBracket = aTaxTable.Add(12500.0#, 262.5, 0.037)
            aTaxBracket = aTaxTable.Add(0.0#, 0.0#, 0.021)

            aTaxTable = .TaxTables.Add("M")
            ' Married base amounts follow the same rule: 25,000 × 0.021 = 525, and 525 + 75,000 ×
            ' 0.0375 = 3,337.50.
            aTaxBracket = aTaxTable.Add(100000.0#, 3337.5, 0.051)
            aTaxBracket = aTaxTable.Add(25000.0#, 525.0, 0.0375)
            aTaxBracket = aTaxTable.Add(0.0#, 0.0#, 0.021)
        End With


        '  Define the Employee Description (alteviaTaxDescription) WithholdingTax object 
        With aTaxDesc
            'Add the Exclude type (if applicable)
            .ExcludeCode = pbExclude.StateWH        '  This represents the Exclude code to be used. Look at pbExclude definition.

            .ShortName = "W/H"                      '  This should match the above named TaxDefinition.
            mEmpTaxDecs.Add(aTaxDesc)

            '  Insert the rest of the TaxDescription prperties
            .LongName = "Withholding Tax"
            .TaxDefinitions = New alteviaTaxDefinitions
            .TaxType = pbTaxType.Withholding
            .TaxDefinitions.Add(aTaxDef)

            '  Display the Status pick list
            aPickList = New alteviaPickList
            ' Status '0' carries a trailing 'S', the key of the single table above, while S and M
            ' share the names of the two tables. PostTaxCredits branches on these same codes.
            aPickList.Add("0", "0-No Exemption", 0, "S")
            aPickList.Add("S", "Single/Mar; 1 Exemption")
            aPickList.Add("M", "Married; 2 Exemptions")
            aPickList.Add("L", "L-Flat %")
            aPickList.Add("X", "Exempt")


            ' The status prompt is kept in msStatusPrompt so the later prompts can reference it as
            ' their DependentsOnPrompt.
            msStatusPrompt = New alteviaPrompt
            msStatusPrompt.PickList = aPickList
            msStatusPrompt.Desc = "Status"
            msStatusPrompt.Type = pbPromptType.DropDown
            msStatusPrompt.ValueType = pbPromptValueType.String
            msStatusPrompt.DeftValue = "M"
            ' Status is added first. The Exemptions prompt that follows is the second prompt,
            ' which lines up with the PromptValues(1) read in PostTaxCredits.
            .UIPrompts.Add(msStatusPrompt)

            '  The # of Exemptions prompt
            '  This prompt will determine whether the employer marked that the employee claimed
            '  exemptions.
            aPrompt = New alteviaPrompt
            aPrompt.Desc = "Exemptions"
            aPrompt.Type = pbPromptType.pbAllowance
            aPrompt.SubType = pbPromptSubType.MaxTotal
            aPrompt.ValueType = pbPromptValueType.pbInteger
            aPrompt.DeftValue = 0
            ' AssocValue is the per-dependent 1,000 that PostTaxCredits multiplies by this count.
            aPrompt.AssocValue = mStdAllow
            aPrompt.PromptWhen = pbPromptWhen.Enabled
            aPrompt.DependentsOnPrompt = msStatusPrompt
            ' Enabled only for statuses S and M. Status 0 zeroes the allowance in PostTaxCredits
            ' regardless of this count.
            aPrompt.DependentsOnValuesArray = New ArrayList(2)
            aPrompt.DependentsOnValuesArray.Add("S")
            aPrompt.DependentsOnValuesArray.Add("M")
            .UIPrompts.Add(aPrompt)

            '  The Flat Percent Sup. Wh prompt
            aPrompt = New alteviaPrompt
            aPrompt.Desc = "Flat %"
            aPrompt.Type = pbPromptType.PercentTextBox
            aPrompt.ValueType = pbPromptValueType.Percent
            aPrompt.DeftValue = mDeftSupRate
            aPrompt.PromptWhen = pbPromptWhen.Enabled        '  This prompt will be enabled whem the employer uses the L status.
            aPrompt.DependentsOnPrompt = msStatusPrompt
            aPrompt.DependentsOnValuesArray = New ArrayList(1)
            aPrompt.DependentsOnValuesArray.Add("L")
            .UIPrompts.Add(aPrompt)

            '  The AddedWH prompt
            aPrompt = New alteviaPrompt
            aPrompt.Desc = "Added W/H"
            aPrompt.Type = pbPromptType.MoneyTextBox
            aPrompt.ValueType = pbPromptValueType.Money
            aPrompt.DeftValue = 0
            .UIPrompts.Add(aPrompt)

        End With

    End Sub
    ''' <summary>
    ''' Empty: Louisiana defines only the withholding tax.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()
        '  This is where other EmployeeTaxes can be created

    End Sub

#End Region

#Region " Constructors "


    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo


        ' Assigns the shared, once-built values to the base-class fields of this instance. These
        ' must be in place before InitEmpTaxes and InitEmperTaxes run.
        MyBase.mImplementationDate = alteviaLA0901.mImplementationDate
        MyBase.mTaxObjId = alteviaLA0901.mTaxObjId
        MyBase.mTaxObjName = alteviaLA0901.mTaxObjName
        MyBase.mEffectiveDate = alteviaLA0901.mEffectiveDate
        MyBase.mEmpTaxDecs = alteviaLA0901.mEmpTaxDecs
        MyBase.mEmperTaxDecs = alteviaLA0901.mEmperTaxDecs
        MyBase.mDeftSupRate = alteviaLA0901.mDeftSupRate
        MyBase.mBonusRate = alteviaLA0901.mBonusRate
        MyBase.mBonusRateTip = alteviaLA0901.mBonusRateTip
        MyBase.mFedTaxAmtsNeeded = alteviaLA0901.mFedTaxAmtsNeeded

        mTaxGuideLink = "http://www.revenue.louisiana.gov/forms/publications/1306(1_12)TF.pdf"
        mTaxGuideName = "Tax Guide"

        mW4Name = "L-4"
        mW4Link = "http://revenue.louisiana.gov/forms/taxforms/1300(4_11)F.pdf"

        '  Should always call these after the shared vars are set
        InitEmpTaxes()
        InitEmperTaxes()
    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Subtracts two credits from the computed tax. The allowance is dependents × 1,000, plus 4,500
    ''' for S or 9,000 for M. Credit A is 2.1% of the allowance. Credit B is 1.6% of (allowance −
    ''' 12,500) for S, or 1.65% of (allowance − 25,000) for M, floored at zero. The rounded sum
    ''' comes off the tax, which is then floored at zero.
    ''' </summary>
    Protected Overrides Sub PostTaxCredits(ByVal TheTax As alteviaTax)
        '  This routine will reduce the monthly tax 
        '  if the employee meets certain criteria

        Dim mdblSubTotal As Double = 0, mdblPostTaxCredit As Double = 0, mdblExemptAllow As Double = 0
        Dim msStatusCodeDesc As alteviaCodeDescPair
        Dim msCode As String

        With TheTax
            ' Looks up the selected status code through the marital prompt's pick list.
            msStatusCodeDesc = CType(.TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList(.SelectedStatus), alteviaCodeDescPair)

            mdblExemptAllow = CDbl(.PromptValues(1)) * mStdAllow

            msCode = msStatusCodeDesc.Code
            Select Case msCode
                ' Exempt leaves the tax untouched.
                Case "X"                '  Exempt
                    Exit Sub

                ' Flat % falls out of the Select with no credit, so the flat-rate tax stands.
                Case "L"                '  Flat %

                ' Status 0 jumps to the shared tail with a zero allowance. Nothing is subtracted,
                ' but the tax is still floored at zero.
                Case "0"                '  No exemptions
                    mdblExemptAllow = 0
                    mdblPostTaxCredit = 0
                    GoTo PostTaxThree

                Case "S"                '  Single
                    mdblExemptAllow += mPerAllow
                    ' Example: 2 dependents gives 2,000 + 4,500 = 6,500. B = 0.016 × (6,500 −
                    ' 12,500) = −96, which is floored to 0 below, and A = 0.021 × 6,500 = 136.50
                    ' comes off the tax.
                    mdblPostTaxCredit = 0.016 * (mdblExemptAllow - 12500)
                    GoTo PostTaxThree

                Case "M"                '  Married
                    mdblExemptAllow += (2 * mPerAllow)
                    ' Example: 20 dependents gives 20,000 + 9,000 = 29,000. B = 0.0165 × 4,000 =
                    ' 66 and A = 0.021 × 29,000 = 609, so the tax drops by 675.
                    mdblPostTaxCredit = 0.0165 * (mdblExemptAllow - 25000.0#)
' Shared tail reached by the S, M and 0 branches. Here mdblSubTotal holds credit A and
' mdblPostTaxCredit holds credit B.
PostTaxThree:
                    If mdblPostTaxCredit < 0 Then mdblPostTaxCredit = 0
                    mdblSubTotal = 0.021 * mdblExemptAllow

                    ' Rounds the combined credit once, to cents, with midpoints rounded away from
                    ' zero.
                    .Tax -= System.Math.Round(mdblSubTotal + mdblPostTaxCredit, 2, MidpointRounding.AwayFromZero)
                    If .Tax < 0 Then .Tax = 0
            End Select

        End With

    End Sub
    ''' <summary>
    ''' Performs the same credit calculation as PostTaxCredits but rounds credit A and credit B to
    ''' cents separately. It logs the personal, dependent and total allowances, both credits, the
    ''' zero floor on B, and the tax before and after the credit to CalcDesc.
    ''' </summary>
    Protected Overrides Sub PostTaxCreditsDesc(ByVal TheTax As alteviaTax)
        '  This routine will reduce the monthly tax 
        '  if the employee meets certain criteria

        Dim mdblSubTotal As Double = 0, mdblPostTaxCredit As Double = 0, mdblExemptAllow As Double = 0
        Dim msStatusCodeDesc As alteviaCodeDescPair
        Dim mdblNumAllows As Double = 0, mdblNumDepAllows As Double = 0, mdblPersonalAllows As Double, mdblDepAllows As Double
        Dim msCalcDesc As String = ""
        Dim msCalcDescB As String
        Dim msCode As String
        Dim mdblaPostTaxCreditB As Double

        With TheTax
            msStatusCodeDesc = CType(.TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList(.SelectedStatus), alteviaCodeDescPair)

            msCalcDesc = "Figuring Louisiana Post Tax Credit"
            .CalcDesc.Add(msCalcDesc)

            ' The dependent count is kept apart from the dependent amount so both appear in the
            ' trace.
            mdblNumDepAllows = CDbl(.PromptValues(1))

            mdblDepAllows = System.Math.Round(mdblNumDepAllows * mStdAllow, 2, MidpointRounding.AwayFromZero)
            mdblExemptAllow = mdblDepAllows

            msCalcDescB = ""

            msCode = msStatusCodeDesc.Code
            Select Case msCode
                Case "X"                '  Exempt
                    Exit Sub

                Case "L"                '  Flat %

                ' Clears every figure so the trace lines written at PostTaxThree show zeros.
                ' mdblPersonalAllows stays at its default of zero.
                Case "0"                '  No exemptions
                    mdblExemptAllow = 0
                    mdblPostTaxCredit = 0
                    mdblDepAllows = 0
                    mdblNumDepAllows = 0
                    mdblaPostTaxCreditB = 0

                    msCalcDescB = "Status of '0'; Post Tax Credit is 0.00"
                    GoTo PostTaxThree

                Case "S"                '  Single
                    mdblNumAllows = 1
                    mdblPersonalAllows = mPerAllow
                    mdblExemptAllow += mdblPersonalAllows
                    mdblaPostTaxCreditB = System.Math.Round(0.016 * (mdblExemptAllow - 12500), 2, MidpointRounding.AwayFromZero)
                    msCalcDescB = $"Post Tax Credit 'B' for Single/Married(1 personal exemption) = .016 * ({mdblExemptAllow:N0} - 12,500) is {mdblaPostTaxCreditB:C}"

                    GoTo PostTaxThree

                Case "M"                '  Married
                    mdblNumAllows = 2
                    mdblPersonalAllows = (2 * mPerAllow)
                    mdblExemptAllow += mdblPersonalAllows
                    mdblaPostTaxCreditB = System.Math.Round(0.0165 * (mdblExemptAllow - 25000.0#), 2, MidpointRounding.AwayFromZero)
                    msCalcDescB = $"Post Tax Credit 'B' for Married(2 personal exemptions) = .0165 * ({mdblExemptAllow:N0} - 25,000) is {mdblaPostTaxCreditB:C}"

' Tail shared by S, M and 0. msCalcDescB, set in the branch, is written after credit A, so the
' trace lists A before B.
PostTaxThree:

                    msCalcDesc = $"Personal Allowances of {mdblNumAllows:N0} * {mPerAllow:C} is {mdblPersonalAllows:C}"
                    .CalcDesc.Add(msCalcDesc)
                    msCalcDesc = $"Depedent Allowances of {mdblNumDepAllows:N0} * {mStdAllow:C} is {mdblDepAllows:C}"
                    .CalcDesc.Add(msCalcDesc)
                    msCalcDesc = $"Total Allowances; {mdblPersonalAllows:C} + {mdblDepAllows:C} is {mdblExemptAllow:C}"
                    .CalcDesc.Add(msCalcDesc)

                    mdblPostTaxCredit = System.Math.Round(0.021 * mdblExemptAllow, 2, MidpointRounding.AwayFromZero)
                    msCalcDesc = $"Post Tax Credit 'A'; .021 * {mdblExemptAllow:N0} = {mdblPostTaxCredit:C}"
                    .CalcDesc.Add(msCalcDesc)
                    .CalcDesc.Add(msCalcDescB)


                    If mdblaPostTaxCreditB < 0 Then
                        mdblaPostTaxCreditB = 0
                        msCalcDesc = "Post Tax Credit 'B' is negative, making it 0"
                        .CalcDesc.Add(msCalcDesc)
                    End If

                    mdblSubTotal = mdblPostTaxCredit + mdblaPostTaxCreditB
                    msCalcDesc = $"Total Post Tax Credit ('A' + 'B') is {mdblPostTaxCredit:C} + {mdblaPostTaxCreditB:C} = {mdblSubTotal:C}"
                    .CalcDesc.Add(msCalcDesc)

                    '  Keep the tax before the credit for the description.
                    mdblPostTaxCredit = .Tax

                    .Tax -= mdblSubTotal
                    ' A credit larger than the tax leaves zero, never a negative withholding.
                    If .Tax < 0 Then .Tax = 0

                    msCalcDesc = $"Tax: {mdblPostTaxCredit:C} less credit of {mdblSubTotal:c} is {.Tax:C}"
                    .CalcDesc.Add(msCalcDesc)

            End Select

        End With

    End Sub


#End Region

End Class
