' Sets up one state's withholding and county income tax definitions and overrides the parts of
' their calculation that differ from the base tax object. A shared constructor builds these once
' per process: a W/H description with single and married formula tables and four UI prompts, and a
' county description with a "None" entry plus one flat-rate definition per locality. Each instance
' copies the shared values into its base class. At calculation time, the W/H and county overrides
' annualize the absolute total earnings, and anything at or below mBaseWage yields only the added
' amounts (W/H) or zero (county); above it, the work is handed to the base class. County taxable
' earnings are annualized, reduced by a clamped standard deduction and by exemptions times
' mStdAllow, then de-annualized. Each calculation method has a Desc twin, chosen when mDescCalc is
' set, that repeats the arithmetic while appending readable steps to CalcDesc, so the two must be
' changed together.
Option Compare Text

#Region " Option Statements "

Option Strict On

#End Region

#Region " Imports "

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.TaxCatalog12.DateChange

#End Region

Public NotInheritable Class alteviaMD1201
    Inherits alteviaTaxObject

#Region "Shared Variables"

    ''' <summary>
    ''' The shared fields are filled once by Init and copied into the like-named base members by
    ''' every instance constructor, so all instances share the same description collections.
    ''' </summary>
    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate, mImplementationDate As Date
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    ''' <summary>
    ''' Nothing in this class adds to this collection, so the employer tax list handed to the base
    ''' is empty.
    ''' </summary>
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    ''' <summary>
    ''' Serves as both the W/H definition's default rate and the default of the Flat % prompt, so
    ''' changing it moves both.
    ''' </summary>
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""


    ''' <summary>
    ''' Amount removed per claimed exemption: it is the Exemptions prompt's AssocValue and is
    ''' multiplied by the exemption count in the county taxable-earnings step.
    ''' </summary>
    Private Const mStdAllow As Double = 3200.0
    ''' <summary>
    ''' Annualized earnings threshold: at or below it, the non-exempt W/H and the county tax skip
    ''' the base calculation.
    ''' </summary>
    Private Const mBaseWage As Double = 5000.0
    ''' <summary>
    ''' A 15% rate for the standard deduction, whose result GetDeduction then clamps to the
    ''' 1,500–2,000 range.
    ''' </summary>
    Private Const mStdDedRate As Double = 0.15


#End Region

#Region "Methods: Shared"

    ''' <summary>
    ''' Runs once before the class is first used, so the tables and prompts below are built a single
    ''' time and reused by every instance.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub

    ''' <summary>
    ''' InitWH must run before InitOtherTaxes, because the county definitions reuse the pre-tax
    ''' recognizer read from the first W/H definition.
    ''' </summary>
    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.MD
        mTaxObjName = "MaryLand"
        mEffectiveDate = ChangeDate("1-1-2012")
        mImplementationDate = ChangeDate("1-10-2011")
        mDeftSupRate = 0.055
        mBonusRate = 0.055
        mBonusRateTip = ""

        InitWH()
        InitOtherTaxes()
    End Sub

    ''' <summary>
    ''' Builds the W/H description, whose formula definition holds one table per filing status code,
    ''' along with the prompts that collect status, exemptions, flat percent and added withholding.
    ''' </summary>
    Private Shared Sub InitWH()

        Dim TaxDef As New alteviaTaxDefinition
        With TaxDef
            .TaxRateType = pbTaxRateType.Formula
            .Name = "W/H"
            .ReqWholeDollarRound = False
            .DeftRate = mDeftSupRate
            .PreTaxRec = New alteviaPreTaxRecognizer(True)
            .TaxTables = New alteviaTaxTables
            ' The table keys match the "S" and "M" pick-list codes. Entries are added from the
            ' highest first value down to 0.0. Each second value equals the previous entry's
            ' second value plus the gap in first values times the previous entry's rate, for
            ' example 7125 + (300000 − 150000) × 0.05 = 14625.
            With .TaxTables.Add("S")
                .Add(500000.0, 25125.0, 0.055)
                .Add(300000.0, 14625.0, 0.0525)
                .Add(150000.0, 7125.0, 0.05)
                .Add(0.0, 0.0, 0.0475)
            End With
            ' The same arithmetic holds for this table: 200000 × 0.0475 = 9500, then 9500 + 150000
            ' × 0.05 = 17000, then 17000 + 150000 × 0.0525 = 24875.
            With .TaxTables.Add("M")
                .Add(500000.0, 24875.0, 0.055)
                .Add(350000.0, 17000.0, 0.0525)
                .Add(200000.0, 9500.0, 0.05)
                .Add(0.0, 0.0, 0.0475)
            End With
        End With

        Dim TaxDesc As New alteviaTaxDescription
        With TaxDesc
            .ExcludeCode = pbExclude.FICA 'For PreTaxRec
            .ShortName = "W/H"
        End With
        ' The description is added to the shared list before its remaining properties are set.
        ' InitOtherTaxes reads mEmpTaxDecs(0).TaxDefinitions(0) later, so it relies on this entry
        ' being the same object that is filled in below. The W/H description must also stay first
        ' in the list.
        mEmpTaxDecs.Add(TaxDesc)

        With TaxDesc
            .LongName = "Withholding Tax"
            .TaxDefinitions = New alteviaTaxDefinitions
            .TaxType = pbTaxType.WH
            .TaxDefinitions.Add(TaxDef)
        End With

        ' The status codes here drive Select Case branches in the calculation overrides: "X" and
        ' "L" always go to the base class, and "S" and "M" must match the table keys above.
        Dim PL As New alteviaPickList
        PL.Add("S", "Single", 0.0, "S")
        PL.Add("M", "Married", 0.0, "M")
        PL.Add("L", "L-Flat %", 0.0, "L")
        PL.Add("X", "Exempt", 0.0, "X")

        Dim Prompt As New alteviaPrompt
        Prompt.PickList = PL
        Prompt.Desc = "Status"
        Prompt.Type = pbPromptType.PickList
        Prompt.ValueType = pbPromptValueType.String
        Prompt.DeftValue = "M"
        '   Add marital status to WH tax(earnings) definition.
        TaxDesc.UIPrompts.Add(Prompt)

        Dim ExemptDependentPrompt As New alteviaPrompt
        With ExemptDependentPrompt
            .Desc = "Exemptions"
            .Type = pbPromptType.Numeric
            .SubType = pbPromptSubType.ExemptionsWH
            .ValueType = pbPromptValueType.Integer
            .DeftValue = 0
            .AssocValue = mStdAllow
            ' Shown only when the status is neither "X" nor "L", because exempt and flat-percent
            ' filers do not claim exemptions.
            .PromptWhen = pbPromptWhen.NotPickListValue
            .DependentsOnPrompt = Prompt
            .DependentsOnValuesArray = New ArrayList(2)
            .DependentsOnValuesArray.Add("X")
            .DependentsOnValuesArray.Add("L")
        End With
        TaxDesc.UIPrompts.Add(ExemptDependentPrompt)

        Dim FlatPrompt As New alteviaPrompt
        With FlatPrompt
            .Desc = "Flat %"
            .Type = pbPromptType.Percent
            .ValueType = pbPromptValueType.TaxRate
            .DeftValue = mDeftSupRate
            ' Shown only for status "L", the flat-percent choice.
            .PromptWhen = pbPromptWhen.PickListValue
            .DependentsOnPrompt = Prompt
            .DependentsOnValuesArray = New ArrayList(1)
            .DependentsOnValuesArray.Add("L")
        End With
        TaxDesc.UIPrompts.Add(FlatPrompt)

        ' Reassigning the variable leaves the status prompt intact, since the two dependent
        ' prompts above already hold their own reference to it.
        Prompt = New alteviaPrompt
        With Prompt
            .Desc = "Added W/H"
            .Type = pbPromptType.AddedTax
            .ValueType = pbPromptValueType.Currency
            .DeftValue = 0
        End With
        TaxDesc.UIPrompts.Add(Prompt)

    End Sub

    ''' <summary>
    ''' Builds the county income tax description. Its locality prompt chooses one definition by
    ''' name, and each definition applies a single flat bracket using the W/H pre-tax recognizer.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()
        Dim TaxDesc As New alteviaTaxDescription
        With TaxDesc
            .ExcludeCode = pbExclude.County 'For PreTaxRec
            .ShortName = "Cnty Tx"
            .LongName = "County Income Tax"
            .TaxDefinitions = New alteviaTaxDefinitions
            .TaxType = pbTaxType.County

            Dim Prompt As New alteviaPrompt
            With Prompt
                .Desc = TaxDesc.ShortName
                .Type = pbPromptType.pbPickLocality
                .ValueType = pbPromptValueType.String
                ' The default "None" matches the name of the first definition added below, which
                ' has a zero rate.
                .DeftValue = "None"
            End With
            TaxDesc.UIPrompts.Add(Prompt)
        End With
        mEmpTaxDecs.Add(TaxDesc)

        Dim TaxDef As alteviaTaxDefinition
        Dim Table As alteviaTaxTable
        Dim Bracket As alteviaTaxBracket
        '   none
        Dim PreTaxRec As alteviaPreTaxRecognizer = mEmpTaxDecs(0).TaxDefinitions(0).PreTaxRec
        TaxDef = New alteviaTaxDefinition
        Table = TaxDef.TaxTables.Add("")
        With TaxDef
            .Name = "None"
            .PreTaxRec = PreTaxRec
            .TaxRateType = pbTaxRateType.Flat
            Bracket = Table.Add(0.0, 0.0, 0.0)
        End With
        ' To add a locality, repeat this block: a new definition with an empty-keyed table holding
        ' a single 0.0-based bracket, the shared recognizer, Flat rate type and a unique Name.
        TaxDesc.TaxDefinitions.Add(TaxDef)

        '   Allegany
        TaxDef = New alteviaTaxDefinition
        Table = TaxDef.TaxTables.Add("")
        With TaxDef
            .PreTaxRec = PreTaxRec
            .TaxRateType = pbTaxRateType.Flat
            .Name = "Allegany"
            Bracket = Table.Add(0.0, 0.0, 0.0293)
        End With
        TaxDesc.TaxDefinitions.Add(TaxDef)


        '   Anne Arundel
        TaxDef = New alteviaTaxDefinition
        Table = TaxDef.TaxTables.Add("")
        With TaxDef
            .PreTaxRec = PreTaxRec
            .TaxRateType = pbTaxRateType.Flat
            .Name = "Anne Arundel"
            Bracket = Table.Add(0.0, 0.0, 0.0256)
        End With
        TaxDesc.TaxDefinitions.Add(TaxDef)


        '   Baltimore
        TaxDef = New alteviaTaxDefinition
        Table = TaxDef.TaxTables.Add("")
        With TaxDef
            .PreTaxRec = PreTaxRec
            .TaxRateType = pbTaxRateType.Flat
            .Name = "Baltimore"
            Bracket = Table.Add(0.0, 0.0, 0.0283)
        End With
        TaxDesc.TaxDefinitions.Add(TaxDef)


        '   Baltimore City
        TaxDef = New alteviaTaxDefinition
        Table = TaxDef.TaxTables.Add("")
        With TaxDef
            .PreTaxRec = PreTaxRec
            .TaxRateType = pbTaxRateType.Flat
            .Name = "Baltimore City"
            Bracket = Table.Add(0.0, 0.0, 0.0305)
        End With
        TaxDesc.TaxDefinitions.Add(TaxDef)


        '   Calvert
        TaxDef = New alteviaTaxDefinition
        Table = TaxDef.TaxTables.Add("")
        With TaxDef
            .PreTaxRec = PreTaxRec
            .TaxRateType = pbTaxRateType.Flat
            .Name = "Calvert"
            Bracket = Table.Add(0.0, 0.0, 0.028)
        End With
        TaxDesc.TaxDefinitions.Add(TaxDef)


        '   Caroline
        TaxDef = New alteviaTaxDefinition
        Table = TaxDef.TaxTables.Add("")
        With TaxDef
            .PreTaxRec = PreTaxRec
            .TaxRateType = pbTaxRateType.Flat
            .Name = "Caroline"
            Bracket = Table.Add(0.0, 0.0, 0.0263)
        End With
        TaxDesc.TaxDefinitions.Add(TaxDef)


        '   Carroll
        TaxDef = New alteviaTaxDefinition
        Table = TaxDef.TaxTables.Add("")
        With TaxDef
            .PreTaxRec = PreTaxRec
            .TaxRateType = pbTaxRateType.Flat
            .Name = "Carroll"
            Bracket = Table.Add(0.0, 0.0, 0.0305)
        End With
        TaxDesc.TaxDefinitions.Add(TaxDef)


        '   Cecil
        TaxDef = New alteviaTaxDefinition
        Table = TaxDef.TaxTables.Add("")
        With TaxDef
            .PreTaxRec = PreTaxRec
            .TaxRateType = pbTaxRateType.Flat
            .Name = "Cecil"
            Bracket = Table.Add(0.0, 0.0, 0.028)
        End With
        TaxDesc.TaxDefinitions.Add(TaxDef)


        '   Charles
        TaxDef = New alteviaTaxDefinition
        Table = TaxDef.TaxTables.Add("")
        With TaxDef
            .PreTaxRec = PreTaxRec
            .TaxRateType = pbTaxRateType.Flat
            .Name = "Charles"
            Bracket = Table.Add(0.0, 0.0, 0.029)
        End With
        TaxDesc.TaxDefinitions.Add(TaxDef)


        '   Dorchester
        TaxDef = New alteviaTaxDefinition
        Table = TaxDef.TaxTables.Add("")
        With TaxDef
            .PreTaxRec = PreTaxRec
            .TaxRateType = pbTaxRateType.Flat
            .Name = "Dorchester"
            Bracket = Table.Add(0.0, 0.0, 0.0262)
        End With
        TaxDesc.TaxDefinitions.Add(TaxDef)


        '   Frederick
        TaxDef = New alteviaTaxDefinition
        Table = TaxDef.TaxTables.Add("")
        With TaxDef
            .PreTaxRec = PreTaxRec
            .TaxRateType = pbTaxRateType.Flat
            .Name = "Frederick"
            Bracket = Table.Add(0.0, 0.0, 0.0296)
        End With
        TaxDesc.TaxDefinitions.Add(TaxDef)


        '   Garrett
        TaxDef = New alteviaTaxDefinition
        Table = TaxDef.TaxTables.Add("")
        With TaxDef
            .PreTaxRec = PreTaxRec
            .TaxRateType = pbTaxRateType.Flat
            .Name = "Garrett"
            Bracket = Table.Add(0.0, 0.0, 0.0265)
        End With
        TaxDesc.TaxDefinitions.Add(TaxDef)


        '   Harford
        TaxDef = New alteviaTaxDefinition
        Table = TaxDef.TaxTables.Add("")
        With TaxDef
            .PreTaxRec = PreTaxRec
            .TaxRateType = pbTaxRateType.Flat
            .Name = "Harford"
            Bracket = Table.Add(0.0, 0.0, 0.0306)
        End With
        TaxDesc.TaxDefinitions.Add(TaxDef)


        '   Howard
        TaxDef = New alteviaTaxDefinition
        Table = TaxDef.TaxTables.Add("")
        With TaxDef
            .PreTaxRec = PreTaxRec
            .TaxRateType = pbTaxRateType.Flat
            .Name = "Howard"
            Bracket = Table.Add(0.0, 0.0, 0.032)
        End With
        TaxDesc.TaxDefinitions.Add(TaxDef)

        '   Kent
        TaxDef = New alteviaTaxDefinition
        Table = TaxDef.TaxTables.Add("")
        With TaxDef
            .PreTaxRec = PreTaxRec
            .TaxRateType = pbTaxRateType.Flat
            .Name = "Kent"
            Bracket = Table.Add(0.0, 0.0, 0.0285)
        End With
        TaxDesc.TaxDefinitions.Add(TaxDef)


        '   Montgomery
        TaxDef = New alteviaTaxDefinition
        Table = TaxDef.TaxTables.Add("")
        With TaxDef
            .PreTaxRec = PreTaxRec
            .TaxRateType = pbTaxRateType.Flat
            .Name = "Montgomery"
            Bracket = Table.Add(0.0, 0.0, 0.032)
        End With
        TaxDesc.TaxDefinitions.Add(TaxDef)


        '   Non-Resident
        TaxDef = New alteviaTaxDefinition
        Table = TaxDef.TaxTables.Add("")
        With TaxDef
            .PreTaxRec = PreTaxRec
            .TaxRateType = pbTaxRateType.Flat
            .Name = "Non-Resident"
            Bracket = Table.Add(0.0, 0.0, 0.0125)
        End With
        TaxDesc.TaxDefinitions.Add(TaxDef)

        '   Prince George's
        TaxDef = New alteviaTaxDefinition
        Table = TaxDef.TaxTables.Add("")
        With TaxDef
            .PreTaxRec = PreTaxRec
            .TaxRateType = pbTaxRateType.Flat
            .Name = "Prince George's"
            Bracket = Table.Add(0.0, 0.0, 0.032)
        End With
        TaxDesc.TaxDefinitions.Add(TaxDef)

        '   Queen Anne's
        TaxDef = New alteviaTaxDefinition
        Table = TaxDef.TaxTables.Add("")
        With TaxDef
            .PreTaxRec = PreTaxRec
            .TaxRateType = pbTaxRateType.Flat
            .Name = "Queen Anne's"
            Bracket = Table.Add(0.0, 0.0, 0.032)
        End With
        TaxDesc.TaxDefinitions.Add(TaxDef)

        '   St.Mary's
        TaxDef = New alteviaTaxDefinition
        Table = TaxDef.TaxTables.Add("")
        With TaxDef
            .PreTaxRec = PreTaxRec
            .TaxRateType = pbTaxRateType.Flat
            .Name = "St.Mary's"
            Bracket = Table.Add(0.0, 0.0, 0.03)
        End With
        TaxDesc.TaxDefinitions.Add(TaxDef)

        '   Somerset
        TaxDef = New alteviaTaxDefinition
        Table = TaxDef.TaxTables.Add("")
        With TaxDef
            .PreTaxRec = PreTaxRec
            .TaxRateType = pbTaxRateType.Flat
            .Name = "Somerset"
            Bracket = Table.Add(0.0, 0.0, 0.0315)
        End With
        TaxDesc.TaxDefinitions.Add(TaxDef)

        '   Talbot
        TaxDef = New alteviaTaxDefinition
        Table = TaxDef.TaxTables.Add("")
        With TaxDef
            .PreTaxRec = PreTaxRec
            .TaxRateType = pbTaxRateType.Flat
            .Name = "Talbot"
            Bracket = Table.Add(0.0, 0.0, 0.0225)
        End With
        TaxDesc.TaxDefinitions.Add(TaxDef)

        '   Washington
        TaxDef = New alteviaTaxDefinition
        Table = TaxDef.TaxTables.Add("")
        With TaxDef
            .PreTaxRec = PreTaxRec
            .TaxRateType = pbTaxRateType.Flat
            .Name = "Washington"
            Bracket = Table.Add(0.0, 0.0, 0.028)
        End With
        TaxDesc.TaxDefinitions.Add(TaxDef)


        '   Wicomico
        TaxDef = New alteviaTaxDefinition
        Table = TaxDef.TaxTables.Add("")
        With TaxDef
            .PreTaxRec = PreTaxRec
            .TaxRateType = pbTaxRateType.Flat
            .Name = "Wicomico"
            Bracket = Table.Add(0.0, 0.0, 0.031)
        End With
        TaxDesc.TaxDefinitions.Add(TaxDef)


        '   Worcester
        TaxDef = New alteviaTaxDefinition
        Table = TaxDef.TaxTables.Add("")
        With TaxDef
            .PreTaxRec = PreTaxRec
            .TaxRateType = pbTaxRateType.Flat
            .Name = "Worcester"
            Bracket = Table.Add(0.0, 0.0, 0.0125)
        End With
        TaxDesc.TaxDefinitions.Add(TaxDef)

    End Sub

#End Region

#Region "Methods: Non-Shared"

    ''' <summary>
    ''' Copies the shared setup into the base-class members before calling the base init routines,
    ''' so those routines see this object's descriptions and rates.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo

        'Set the values from the Shared variables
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

    ''' <summary>
    ''' For "S" and "M" filers with low annualized earnings, replaces the base W/H calculation; all
    ''' other cases are handed to the base class.
    ''' </summary>
    Protected Overrides Sub CalcEmployeeWHTax( _
     ByVal TheTax As alteviaTax)
        ' When a described calculation is requested, the Desc twin computes the same tax while
        ' recording steps, and this path is skipped.
        If mDescCalc Then
            Me.CalcEmployeeWHTaxDesc(TheTax)
            Exit Sub
        End If
        With TheTax
            ' Finds the pick-list entry for the selected status in the status prompt, located by
            ' MaritalIndex.
            Dim PromptCodeDesc As alteviaCodeDescPair = .TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList(.SelectedStatus)
            ' Under Option Compare Text, these string cases match regardless of letter case.
            Select Case PromptCodeDesc.Code
                Case "X", "L"
                    MyBase.CalcEmployeeWHTax(TheTax)
                    Exit Sub
                Case Else
                    Dim TotalEarnings As Double = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
                    ' Negative period earnings, such as reversals, are made positive so the
                    ' threshold test works on magnitude.
                    If TotalEarnings < 0 Then TotalEarnings *= -1
                    TotalEarnings = Annualize(TotalEarnings)
                    ' For example, if earnings annualize to 4,800, that is not over 5,000, so the
                    ' bracket tables are skipped. At 5,000.01 the base calculation runs.
                    If TotalEarnings > mBaseWage Then
                        MyBase.CalcEmployeeWHTax(TheTax)
                        Exit Sub

                    End If

                    ' Below the threshold, the tax is just the employee's added W/H plus any
                    ' separate flat tax, rounded to whole dollars if requested.
                    .Tax = 0
                    .Tax += .AddedTax
                    .AddedFlatTax = mEarningsWrapper.GetFlatTax(mTaxObjId)
                    .Tax += .AddedFlatTax
                    If .WholeDollarRound Then
                        .Tax = Math.Round(.Tax, 0, MidpointRounding.AwayFromZero)
                    End If


            End Select
        End With

        Exit Sub
    End Sub

    ''' <summary>
    ''' Lowers the taxable earnings by the clamped standard deduction computed in GetDeduction.
    ''' </summary>
    Protected Overrides Sub OtherPreTaxCredit( _
     ByVal TheTax As alteviaTax)
        With TheTax
            .TaxableEarnings -= Me.GetDeduction(TheTax)
        End With
    End Sub

    ''' <summary>
    ''' Computes an annual standard deduction. Total earnings are reduced by the amounts excluded
    ''' under this tax's ExcludeCode and by non-taxable earnings, then made positive and annualized,
    ''' multiplied by 15% and rounded to cents. The result is clamped to the 1,500–2,000 range. For
    ''' example, 12,000 gives 1,800; 8,000 gives 1,200, raised to 1,500; 20,000 gives 3,000, capped
    ''' at 2,000.
    ''' </summary>
    Private Function GetDeduction(ByVal TheTax As alteviaTax) As Double
        Dim Deduction As Double
        Dim TotalEarnings As Double = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
        ' The exclude code comes from the tax passed in, so W/H callers exclude FICA-coded amounts
        ' and county callers exclude County-coded amounts.
        Dim ExcludedAmount As Double = mEarningsWrapper.GetExcludedAmt(mTaxObjId, TheTax.TaxDescription.ExcludeCode)
        TotalEarnings -= ExcludedAmount

        ExcludedAmount = mEarningsWrapper.GetNonTaxableEarnings(mTaxObjId)
        TotalEarnings -= ExcludedAmount

        If TotalEarnings < 0 Then TotalEarnings *= -1
        TotalEarnings = Annualize(TotalEarnings)
        Deduction = Math.Round(TotalEarnings * Me.mStdDedRate, 2, MidpointRounding.AwayFromZero)
        ' The upper cap is checked first. Because 1,500 is below 2,000, the two checks can never
        ' both fire.
        If Deduction > 2000.0 Then Deduction = 2000.0
        If Deduction < 1500.0 Then Deduction = 1500.0

        Return Deduction
    End Function

    ''' <summary>
    ''' Mirrors CalcEmployeeWHTax and logs each step to CalcDesc. It adds the flat tax before the
    ''' added W/H, which gives the same sum because rounding happens only after both.
    ''' </summary>
    Protected Overrides Sub CalcEmployeeWHTaxDesc( _
     ByVal TheTax As alteviaTax)

        With TheTax
            Dim PromptCodeDesc As alteviaCodeDescPair = .TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList(.SelectedStatus)
            Select Case PromptCodeDesc.Code
                Case "X", "L"
                    MyBase.CalcEmployeeWHTaxDesc(TheTax)
                    Exit Sub
                Case Else
                    Dim TotalEarnings As Double = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
                    If TotalEarnings < 0 Then TotalEarnings *= -1

                    TotalEarnings = Annualize(TotalEarnings)
                    If TotalEarnings > mBaseWage Then
                        MyBase.CalcEmployeeWHTaxDesc(TheTax)
                        Exit Sub
                    End If

                    .Tax = 0
                    ' This line logs the threshold decision, so a reader can see why the bracket
                    ' tables were not used.
                    Dim Desc As String = String.Format("Annualized Total Earnings of {0:C} not over {1:C}; tax is $0.00", TotalEarnings, mBaseWage)
                    .CalcDesc.Add(Desc)

                    Dim PreVal As Double = .Tax
                    ' This overload also receives CalcDesc, so the flat-tax lookup can record its
                    ' own steps.
                    .AddedFlatTax = mEarningsWrapper.GetFlatTax(mTaxObjId, .CalcDesc)
                    .Tax += .AddedFlatTax
                    If .AddedFlatTax <> 0.0 Then
                        Desc = String.Format("{0:C} plus separate flat tax of {1:C} is {2:C}", PreVal, .AddedFlatTax, .Tax)
                        .CalcDesc.Add(Desc)
                    End If

                    PreVal = .Tax
                    .Tax += .AddedTax
                    If .AddedTax <> 0.0 Then
                        Desc = String.Format("{0:C} plus added W/H of {1:C} is {2:C}", PreVal, .AddedTax, .Tax)
                        .CalcDesc.Add(Desc)
                    End If

                    PreVal = .Tax
                    If .WholeDollarRound Then
                        .Tax = Math.Round(.Tax, 0, MidpointRounding.AwayFromZero)
                        ' A rounding line is logged only when rounding actually changed the
                        ' amount.
                        If .Tax <> PreVal Then
                            Desc = String.Format("Whole dollar rounding requested, tax is {0:C}", .Tax)
                            .CalcDesc.Add(Desc)
                        End If
                    End If

            End Select
        End With

    End Sub

    ''' <summary>
    ''' Describing twin of OtherPreTaxCredit: subtracts the same deduction and records the before,
    ''' deduction and after amounts.
    ''' </summary>
    Protected Overrides Sub OtherPreTaxCreditDesc( _
     ByVal TheTax As alteviaTax)
        Dim Deduction As Double = Me.GetDeductionDesc(TheTax)
        With TheTax
            Dim PreVal As Double = .TaxableEarnings
            .TaxableEarnings -= Deduction
            Dim Desc As String = String.Format("{0:C} reduced by {1:C} is {2:C}", PreVal, Deduction, .TaxableEarnings)
            .CalcDesc.Add(Desc)
        End With

    End Sub

    ''' <summary>
    ''' Repeats GetDeduction's arithmetic step for step and logs only the adjustments that change
    ''' something, so its result must stay equal to GetDeduction's for the same input.
    ''' </summary>
    Private Function GetDeductionDesc(ByVal TheTax As alteviaTax) As Double
        Dim Deduction As Double
        Dim TotalEarnings As Double = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
        Dim ExcludedAmount As Double = mEarningsWrapper.GetExcludedAmt(mTaxObjId, TheTax.TaxDescription.ExcludeCode)

        If ExcludedAmount <> 0.0 Then
            Dim PreVal As Double = TotalEarnings
            TotalEarnings -= ExcludedAmount
            Dim Desc As String = String.Format("Total earnings of {0:C} less excluded earnings of {1:C} is {2:C}", PreVal, ExcludedAmount, TotalEarnings)
            TheTax.CalcDesc.Add(Desc)
        End If

        ExcludedAmount = mEarningsWrapper.GetNonTaxableEarnings(mTaxObjId)
        If ExcludedAmount <> 0.0 Then
            Dim PreVal As Double = TotalEarnings
            TotalEarnings -= ExcludedAmount
            Dim Desc As String = String.Format("Total earnings of {0:C} less non-taxable earnings of {1:C} is {2:C}", PreVal, ExcludedAmount, TotalEarnings)
            TheTax.CalcDesc.Add(Desc)
        End If

        If TotalEarnings < 0 Then
            TotalEarnings *= -1
            Dim Desc As String = "Earnings is negative, reversing sign"
            TheTax.CalcDesc.Add(Desc)
        End If

        TotalEarnings = Annualize(TotalEarnings)
        Deduction = Math.Round(TotalEarnings * Me.mStdDedRate, 2, MidpointRounding.AwayFromZero)
        ' The first matching case wins, so a value above 2,000 takes the cap and a value below
        ' 1,500 takes the floor. Each case writes its own explanation line.
        Select Case Deduction
            Case Is > 2000
                Deduction = 2000
                Dim Desc As String = String.Format("Standard Deduction:{0:F}% of annualized earnings of {1:C} is > $2000; $2,000 used", Me.mStdDedRate * 100, TotalEarnings)
                TheTax.CalcDesc.Add(Desc)

            Case Is < 1500
                Deduction = 1500
                Dim Desc As String = String.Format("Standard Deduction:{0:F}% of annualized earnings of {1:C} is < $1500; $1,500 used", Me.mStdDedRate * 100, TotalEarnings)
                TheTax.CalcDesc.Add(Desc)

            Case Else
                Dim Desc As String = String.Format("Standard Deduction:{0:F}% of annualized earnings of {1:C} is {2:C}", Me.mStdDedRate * 100, TotalEarnings, Deduction)
                TheTax.CalcDesc.Add(Desc)

        End Select

        Return Deduction
    End Function

    ''' <summary>
    ''' Computes the county tax. It is zero when the tax is locked, when annualized total earnings
    ''' are 5,000 or less, or when no locality definition is selected; otherwise the selected flat
    ''' definition is evaluated.
    ''' </summary>
    Protected Overrides Sub CalcEmployeeLocalTax( _
     ByVal TheTax As alteviaTax)
        If mDescCalc Then
            CalcEmployeeLocalTaxDesc(TheTax)
            Exit Sub
        End If

        With TheTax
            ' A locked tax keeps whatever amount it already holds.
            If .Locked Then Exit Sub
            Dim TotalEarnings As Double = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
            If TotalEarnings < 0.0 Then TotalEarnings *= -1.0
            TotalEarnings = Annualize(TotalEarnings)
            ' Uses "<=" where the W/H code uses ">" for the opposite branch, so both taxes share
            ' the same boundary: exactly 5,000 annualized is taxed as zero.
            If TotalEarnings <= mBaseWage Then
                .Tax = 0.0
                Exit Sub

            End If
            If .SelectedDefinition Is Nothing Then
                .Tax = 0
                Exit Sub
            Else
                .Tax = TaxDefCalc(.SelectedDefinition, TheTax)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Adds county-specific adjustments to the base taxable earnings; descriptions with any other
    ''' ExcludeCode get the base result unchanged.
    ''' </summary>
    Protected Overrides Function GetTaxableEarnings(ByVal TheTax As alteviaTax, _
     ByVal SD As alteviaTaxDefinition, _
     ByRef Neg As Boolean) As Double
        If TheTax.TaxDescription.ExcludeCode <> pbExclude.County Then
            Return MyBase.GetTaxableEarnings(TheTax, SD, Neg)
        End If
        Dim TaxableEarnings As Double = MyBase.GetTaxableEarnings(TheTax, SD, Neg)

        ' The deduction and exemption amounts are annual, so period earnings are annualized before
        ' they are subtracted and de-annualized afterwards. For example: 40,000 annualized, less
        ' the 2,000 capped deduction, is 38,000; two exemptions × 3,200 leave 31,600, which is
        ' then converted back to the pay period.
        TaxableEarnings = Annualize(TaxableEarnings)
        TaxableEarnings -= Me.GetDeduction(TheTax)
        ' Reads the exemption count from the first employee tax's prompt values at index 1, which
        ' matches the Exemptions prompt position set up in InitWH.
        Dim Exemp As Double = CDbl(mEmpTaxes(0).PromptValues(1))
        TaxableEarnings -= Exemp * mStdAllow
        TaxableEarnings = DeAnnualize(TaxableEarnings)
        Return TaxableEarnings
    End Function

    ''' <summary>
    ''' Describing twin of CalcEmployeeLocalTax. It starts with a fresh CalcDesc and applies the
    ''' same lock, threshold and selection checks, logging the reason for any zero result.
    ''' </summary>
    Protected Overrides Sub CalcEmployeeLocalTaxDesc( _
     ByVal TheTax As alteviaTax)
        Dim Desc As String = ""
        With TheTax
            .CalcDesc.Clear()
            If .Locked Then
                Desc = String.Format("Tax is locked at {0:C}", .Tax)
                .CalcDesc.Add(Desc)
                Exit Sub
            End If

            Dim TotalEarnings As Double = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
            If TotalEarnings < 0 Then TotalEarnings *= -1
            TotalEarnings = Annualize(TotalEarnings)

            If TotalEarnings <= mBaseWage _
             Then
                Desc = String.Format("Annualized Total Earnings of {0:C} not over {1:C}; tax is $0.00", TotalEarnings, mBaseWage)
                TheTax.CalcDesc.Add(Desc)
                TheTax.Tax = 0
                Exit Sub

            End If
            .CalcDesc.Clear()
            ' The first step line names the tax object and the county tax's long name.
            Desc = mTaxObjName & ": " & .TaxDescription.LongName
            .CalcDesc.Add(Desc)

            If .SelectedDefinition Is Nothing Then
                Desc = "No selectyed definition; Tax is $0.00"
                .CalcDesc.Add(Desc)
                .Tax = 0
                Exit Sub
            Else
                ' The selected definition is evaluated through the describing path, which routes
                ' county earnings through GetTaxableEarningsDesc below.
                .Tax = TaxDefCalcDesc(.SelectedDefinition, TheTax)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Describing twin of GetTaxableEarnings: the same annualize, deduct, exempt and de-annualize
    ''' sequence, with a line logged for each step.
    ''' </summary>
    Protected Overrides Function GetTaxableEarningsDesc(ByVal TheTax As alteviaTax, _
     ByVal SD As alteviaTaxDefinition, _
     ByRef Neg As Boolean) As Double
        Dim Desc As String
        If TheTax.TaxDescription.ExcludeCode <> pbExclude.County Then
            Return MyBase.GetTaxableEarningsDesc(TheTax, SD, Neg)
        End If

        Dim TaxableEarnings As Double = MyBase.GetTaxableEarningsDesc(TheTax, SD, Neg)
        Dim PreVal As Double = TaxableEarnings
        TaxableEarnings = Annualize(TaxableEarnings)
        ' Annualization lines are logged only when the pay period's annualization factor is not 1.
        If mPayPeriodMgr.AnnualizationFactor <> 1 Then
            Desc = String.Format("{0:C} annualized is {1:C}", PreVal, TaxableEarnings)
            TheTax.CalcDesc.Add(Desc)
        End If

        PreVal = TaxableEarnings
        Dim Deduction As Double = Me.GetDeductionDesc(TheTax)
        TaxableEarnings -= Deduction
        Desc = String.Format("{0:C} less {1:C} is {2:C}", PreVal, Deduction, TaxableEarnings)
        TheTax.CalcDesc.Add(Desc)

        Dim Exemp As Double = CDbl(mEmpTaxes(0).PromptValues(1))
        PreVal = TaxableEarnings
        TaxableEarnings -= Exemp * mStdAllow
        ' Renders as, for example, "$38,000.00 reduced by 2(Exemptions=3,200) is $31,600.00".
        Desc = String.Format("{0:C} reduced by {1:N0}({2}={3:N0}) is {4:C}", PreVal, Exemp, "Exemptions", mStdAllow, TaxableEarnings)
        TheTax.CalcDesc.Add(Desc)

        PreVal = TaxableEarnings
        TaxableEarnings = DeAnnualize(TaxableEarnings)
        If mPayPeriodMgr.AnnualizationFactor <> 1 Then
            Desc = String.Format("{0:C} de-annualized is {1:C}", PreVal, TaxableEarnings)
            TheTax.CalcDesc.Add(Desc)
        End If

        Return TaxableEarnings
    End Function

#End Region

End Class
