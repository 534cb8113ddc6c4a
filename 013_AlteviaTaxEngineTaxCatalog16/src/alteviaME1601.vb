' Sets up a state withholding tax object. The shared constructor runs once and fills the shared
' fields with identity, dates, rates and one wage-bracket withholding definition with its status,
' exemption, flat-percent and added-withholding prompts. Each instance constructor copies those
' shared values into the base-class fields, sets form references, and then calls InitEmpTaxes and
' InitEmperTaxes. During calculation, both overrides annualize taxable earnings and add back a
' phased amount above a status-specific threshold. StandardExemptionDesc also writes a narrative
' line. Option Compare Text makes the status-code matches case-insensitive.
Option Compare Text
Option Explicit On
Option Strict On

Imports AlteviaApi = Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects.Utilities

Public NotInheritable Class alteviaME1601
    Inherits Altevia.TaxEngine.TaxObjects.alteviaTaxObject

#Region "Class Variables"
    ' all taxobject vars
    Private Shared mTaxObjId As AlteviaApi.pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As DateTime
    Private Shared mImplementationDate As DateTime
    Private Shared mEmpTaxDecs As New TaxObjects.alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New TaxObjects.alteviaTaxDescriptions
    ''' <summary>
    ''' 0.05 serves both as the definition's default rate and as the default of the Flat % prompt.
    ''' </summary>
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    ''' <summary>
    ''' Per-exemption allowance, attached to the Exemptions prompt as its associated value.
    ''' </summary>
    Private Const mStdAllow As Double = 4050.0R
    ''' <summary>
    ''' The same start, length and cap figures appear as literals in StandardExemption and
    ''' StandardExemptionDesc, so keep all three places in step.
    ''' </summary>
    Private Const mSinglePhaseoutStart As Double = 67150.0R    'Single
    Private Const mSinglePhaseoutLength As Double = 75000.0R    'Single
    Private Const mMarriedPhaseoutStart As Double = 137150.0R    'Married
    Private Const mMarriedPhaseoutLength As Double = 150000.0R    'Married
    Private Const mSingleMaxAddBack As Double = 11600.0R    'Single Max Add back
    Private Const mMarriedMaxAddBack As Double = 23200.0R    'Married Max Add back


#End Region

    ''' <summary>
    ''' Runs once per type before first use, so every instance copies the same prepared shared
    ''' state.
    ''' </summary>
    Shared Sub New()

        Call Init()

    End Sub
    Private Shared Sub Init()
        mTaxObjId = AlteviaApi.pbTaxObjId.ME
        mTaxObjName = "Maine"
        mEffectiveDate = DateChange.ChangeDate("1-1-2016")
        mImplementationDate = DateChange.ChangeDate("1-1-2016")
        mDeftSupRate = 0.05R
        mBonusRate = 0.05R
        mBonusRateTip = ""

        ' Runs after the rates are set because InitWH reads mDeftSupRate for the definition and
        ' the Flat % prompt.
        Call InitWH()
        Call InitOtherTaxes()
    End Sub
    Private Shared Sub InitWH()
        Dim oTaxDef As New TaxObjects.alteviaTaxDefinition
        Dim oTaxBracket As TaxObjects.alteviaTaxBracket
        Dim oTaxTable As TaxObjects.alteviaTaxTable

        With oTaxDef
            .TaxRateType = AlteviaApi.pbTaxRateType.WageBracket
            .Name = "W/H"
            ' Whole-dollar rounding is requested for this definition's results.
            .ReqWholeDollarRound = True
            .DeftRate = mDeftSupRate
            ' The recognizer is built with True, then AddOn plans are switched off and IRC125
            ' plans on.
            .PreTaxRec = New TaxObjects.alteviaPreTaxRecognizer(True)
            .PreTaxRec.RecognizePlan(AlteviaApi.pbPreTaxType.AddOn) = False
            .PreTaxRec.RecognizePlan(AlteviaApi.pbPreTaxType.IRC125) = True

            'Single
            oTaxTable = oTaxDef.TaxTables.Add("S")
            ' Rows go in from the highest threshold down. The middle figure matches tax
            ' accumulated below the threshold: (29800 - 8750) x 0.058 gives about 1221, and 1221 +
            ' (46250 - 29800) x 0.0675 gives about 2331.
            oTaxBracket = oTaxTable.Add(46250.0R, 2331.0R, 0.0715R)
            oTaxBracket = oTaxTable.Add(29800.0R, 1221.0R, 0.0675R)
            oTaxBracket = oTaxTable.Add(8750.0R, 0.0R, 0.058R)
            ' A zero-rate row at 0 closes the table below the lowest threshold.
            oTaxTable.Add(0.0R, 0.0R, 0.0R)
            'Married
            oTaxTable = oTaxDef.TaxTables.Add("M")
            ' Same pattern for married: (62450 - 20350) x 0.058 gives about 2442, and 2442 +
            ' (95350 - 62450) x 0.0675 gives about 4663.
            oTaxBracket = oTaxTable.Add(95350.0R, 4663.0R, 0.0715R)
            oTaxBracket = oTaxTable.Add(62450.0R, 2442.0R, 0.0675R)
            oTaxBracket = oTaxTable.Add(20350.0R, 0.0R, 0.058R)
            oTaxTable.Add(0.0R, 0.0R, 0.0R)

        End With


        With mEmpTaxDecs
            Dim oTaxDesc As New TaxObjects.alteviaTaxDescription
            With oTaxDesc
                .ExcludeCode = AlteviaApi.pbExclude.WC
                '  every tax description has one or more taxrate ranges, each with one tax definition
                .ShortName = "W/H"
                mEmpTaxDecs.Add(oTaxDesc)
                .LongName = "Withholding Tax"
                .TaxDefinitions = New TaxObjects.alteviaTaxDefinitions
                .TaxType = AlteviaApi.pbTaxType.Withholding
                .TaxDefinitions.Add(oTaxDef)

                ' S and M match the table keys added above. L and X have no table of their own.
                Dim oPickList As New TaxObjects.alteviaPickList
                oPickList.Add("S", "Single")
                oPickList.Add("M", "Married")
                oPickList.Add("L", "L-Flat %")
                oPickList.Add("X", "Exempt")

                Dim oStatusPrompt As New TaxObjects.alteviaPrompt
                oStatusPrompt.PickList = oPickList
                oStatusPrompt.Desc = "Status"
                oStatusPrompt.Type = AlteviaApi.pbPromptType.List
                oStatusPrompt.ValueType = AlteviaApi.pbPromptValueType._string
                ' A new employee defaults to Married.
                oStatusPrompt.DeftValue = "M"
                .UIPrompts.Add(oStatusPrompt)

                ' Exemption count is a pre-tax quantity valued at mStdAllow each. It is tied to
                ' the status prompt through the values X and L.
                Dim oBadAlangPrompt As New TaxObjects.alteviaPrompt
                With oBadAlangPrompt
                    .Desc = "Exemptions"
                    .Type = AlteviaApi.pbPromptType.Check
                    .SubType = AlteviaApi.pbPromptSubType.pbPreTaxQuantity
                    .ValueType = AlteviaApi.pbPromptValueType._double
                    .DeftValue = 0
                    .AssocValue = mStdAllow
                    .PromptWhen = AlteviaApi.pbPromptWhen.Selective
                    .DependentsOnPrompt = oStatusPrompt
                    .DependentsOnValuesArray = New ArrayList(2)
                    .DependentsOnValuesArray.Add("X")
                    .DependentsOnValuesArray.Add("L")
                End With
                .UIPrompts.Add(oBadAlangPrompt)

                ' Shown only for status L and defaults to the shared supplemental rate.
                Dim oFlatPercentPrompt As New TaxObjects.alteviaPrompt
                With oFlatPercentPrompt
                    .Desc = "Flat %"
                    .Type = AlteviaApi.pbPromptType.Rate
                    .ValueType = AlteviaApi.pbPromptValueType._percent
                    .DeftValue = mDeftSupRate
                    .PromptWhen = AlteviaApi.pbPromptWhen.Dependent
                    .DependentsOnPrompt = oStatusPrompt
                    .DependentsOnValuesArray = New ArrayList(1)
                    .DependentsOnValuesArray.Add("L")
                End With
                .UIPrompts.Add(oFlatPercentPrompt)

                ' Whole-number extra withholding, defaulting to 0.
                Dim oAddedWHPrompt As New TaxObjects.alteviaPrompt
                With oAddedWHPrompt
                    .Desc = "Added W/H"
                    .Type = AlteviaApi.pbPromptType.Element
                    .ValueType = AlteviaApi.pbPromptValueType._integer
                    .DeftValue = 0
                End With
                .UIPrompts.Add(oAddedWHPrompt)
            End With
        End With

    End Sub
    ''' <summary>
    ''' Adds no employer taxes, so mEmperTaxDecs stays the empty collection created with the field.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()
        ' init any er or er;ee taxes
    End Sub

    ''' <summary>
    ''' Copies the shared setup into the base fields before anything else runs.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo
        MyBase.mImplementationDate = alteviaME1601.mImplementationDate
        MyBase.mTaxObjId = alteviaME1601.mTaxObjId
        MyBase.mTaxObjName = alteviaME1601.mTaxObjName
        MyBase.mEffectiveDate = alteviaME1601.mEffectiveDate
        MyBase.mEmpTaxDecs = alteviaME1601.mEmpTaxDecs
        MyBase.mEmperTaxDecs = alteviaME1601.mEmperTaxDecs
        MyBase.mDeftSupRate = alteviaME1601.mDeftSupRate
        MyBase.mBonusRate = alteviaME1601.mBonusRate
        MyBase.mBonusRateTip = alteviaME1601.mBonusRateTip
        mHasLowIncomeExemption = False
        mW4Link = "http://www.maine.gov/revenue/forms/with/2014/14_w4me.pdf"
        mW4Name = "W-4ME"
        mTaxGuideLink = "http://www.maine.gov/revenue/forms/with/2014/14_whtables.pdf"
        mTaxGuideName = "Tax Guide"

        ' Called only after every base field above is filled.
        Call InitEmpTaxes()
        Call InitEmperTaxes()

    End Sub

#Region "Helper Functions"
    ''' <summary>
    ''' Annualizes taxable earnings and, above a status threshold, adds a share of a capped amount
    ''' that grows linearly over the phase-out length. Single at 100000: (100000 - 67150) / 75000 x
    ''' 11600 = 5080.80. Married at 200000: (200000 - 137150) / 150000 x 23200 = 9720.80. Statuses L
    ''' and X match no case and add 0.
    ''' </summary>
    Protected Overrides Sub StandardExemption(ByVal TheTax As TaxObjects.alteviaTax)
        Dim thisTax As TaxObjects.alteviaTax = TheTax
        ' Finds the selected status pick through the prompt at MaritalIndex, so the case match
        ' uses its code.
        Dim ThePick As TaxObjects.alteviaCodeDescPair = thisTax.TaxDescription.UIPrompts.Item(thisTax.TaxDescription.MaritalIndex).PickList.Item(thisTax.SelectedStatus)
        Dim stdExemptamt As Double = 0
        Dim ok As Boolean = False
        Dim taxEarn As Double = GetTaxableEarnings(TheTax, thisTax.SelectedDefinition, ok)
        taxEarn = Annualize(taxEarn)

        Select Case ThePick.Code
            Case "S" 'Single
                ' At or below the threshold nothing is added and the method leaves early.
                If taxEarn <= 67150 Then Exit Sub
                ' At or above start plus length, the full cap applies.
                If taxEarn >= (67150 + 75000) Then
                    stdExemptamt = 11600
                Else
                    stdExemptamt = ((taxEarn - 67150) / 75000) * 11600
                End If
            Case "M" 'Married
                If taxEarn <= 137150 Then Exit Sub
                If taxEarn >= (137150 + 150000) Then
                    stdExemptamt = 23200
                Else
                    stdExemptamt = ((taxEarn - 137150) / 150000) * 23200
                End If
        End Select
        ' Rounded to cents before being added to TaxableEarnings.
        stdExemptamt = Math.Round(stdExemptamt, 2)
        TheTax.TaxableEarnings += stdExemptamt
    End Sub
    ''' <summary>
    ''' Repeats the StandardExemption math and also records a narrative line. When earnings are at
    ''' or below the threshold it exits without a line. For L and X, X stays 0 and the line reports
    ''' adding 0.00.
    ''' </summary>
    Protected Overrides Sub StandardExemptionDesc(ByVal TheTax As TaxObjects.alteviaTax)
        Dim ConvDesc As String = ""
        Dim Y As Double = 0
        Dim X As Double = 0
        Dim thisTax As TaxObjects.alteviaTax = TheTax
        Dim ThePick As TaxObjects.alteviaCodeDescPair = thisTax.TaxDescription.UIPrompts.Item(thisTax.TaxDescription.MaritalIndex).PickList.Item(thisTax.SelectedStatus)
        Dim stdExemptamt As Double = 0
        Dim ok As Boolean = False
        Dim taxEarn As Double = GetTaxableEarnings(TheTax, thisTax.SelectedDefinition, ok)
        taxEarn = Annualize(taxEarn)

        Select Case ThePick.Code
            Case "S" 'Single
                If taxEarn <= 67150 Then Exit Sub
                If taxEarn >= (67150 + 75000) Then
                    stdExemptamt = 11600
                Else
                    stdExemptamt = ((taxEarn - 67150) / 75000) * 11600
                End If
                X = 67150
            Case "M" 'Married
                If taxEarn <= 137150 Then Exit Sub
                If taxEarn >= (137150 + 150000) Then
                    stdExemptamt = 23200
                Else
                    stdExemptamt = ((taxEarn - 137150) / 150000) * 23200
                End If
                X = 137150
        End Select
        ' Earnings are captured before the addition so the message can show both the before and
        ' after amounts.
        Y = thisTax.TaxableEarnings
        stdExemptamt = Math.Round(stdExemptamt, 2)
        thisTax.TaxableEarnings += stdExemptamt
        ConvDesc = String.Format("Earnings greate4 then {0:N2}, adding {1:N2} to {2:C} to get taxable earnings of {3:C}.", X, stdExemptamt, Y, thisTax.TaxableEarnings)
        thisTax.CalcDesc.Add(ConvDesc)
    End Sub
#End Region

End Class ' alteviaME1601
