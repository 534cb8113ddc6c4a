' Builds Georgia's withholding setup once and hands it to each instance. The shared constructor
' runs Init, which sets the identity fields and calls InitWH. InitWH adds one withholding
' description to the shared employee list: three bracket tables keyed S, M1 and M2, a status pick
' list that maps each filing code to one of those tables, and prompts for allowances, a flat
' percent and added withholding. The instance constructor copies the shared fields into the base
' class. PreTaxAllowances lowers taxable earnings by the personal and dependent allowances, and
' PreTaxAllowancesDesc repeats that arithmetic while recording an explanation line; Option Compare
' Text makes their status-code tests ignore case.
Option Compare Text
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

Partial Public NotInheritable Class alteviaGA1901
    Inherits alteviaTaxObject

#Region "OverridableVars"
    Private Shared mTaxObjId As pbTaxObjId

    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    Private Shared mTaxGuideLink As String
    Private Shared mTaxGuideName As String
    Private Shared mW4Name As String
    Private Shared mW4Link As String
    ''' <summary>
    ''' Per-allowance amounts for the first allowance prompt: PreTaxAllowances uses 2700 when the
    ''' status code is S or H and 3700 for every other code.
    ''' </summary>
    Private Const mPerAllowS As Double = 2700   'taxable singles and heads of families
    Private Const mPerAllowM As Double = 3700   'taxable every one else
    ''' <summary>
    ''' Dependent allowance per count, and the default exemption amount for M2 and MS; M1 uses twice
    ''' this, 6000.
    ''' </summary>
    Private Const mDepAllow As Double = 3000
#End Region


    ''' <summary>
    ''' Runs once before the class is first used, so every instance shares the one set of tables,
    ''' descriptions and prompts built here.
    ''' </summary>
    Shared Sub New()
        Init() 'shared overridable
    End Sub

    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.pbGA
        mTaxObjName = "Georgia"
        mEffectiveDate = DateChange.ChangeDate("1-1-2019")
        mImplementationDate = DateChange.ChangeDate("1-1-2019")
        InitWH()
        InitOtherTaxes()
    End Sub

    Private Shared Sub InitWH()

        Dim pp, pank As alteviaPrompt

        Dim mTaxDef As New alteviaTaxDefinition
        With mTaxDef
            .TaxRateType = pbTaxRateType.LookupTable
            .Name = "W/H"

            'optional params
            .ReqWholeDollarRound = False
            .DeftRate = mDeftSupRate
            .PreTaxRec = New alteviaPreTaxRecognizer(TrueForCafeteria:=True)
            .PreTaxRec.RecognizePlan(pbPreTaxType.Section401k) = True 'GA recognizes 401(k)
            .PreTaxRec.RecognizePlan(pbPreTaxType.Section403b) = True 'GA recognizes 403(b)

            'TaxTable
            .TaxTables = New alteviaTaxTables
            Dim mTaxTable As alteviaTaxTable = .TaxTables.Add("M2")
            Dim mTaxBracket As alteviaTaxBracket

            'effective 1/1/2004
            mTaxBracket = mTaxTable.Add(5000, 170, 0.0575)
            mTaxBracket = mTaxTable.Add(3500, 95, 0.05)
            mTaxBracket = mTaxTable.Add(2500, 55, 0.04)
            mTaxBracket = mTaxTable.Add(1500, 25, 0.03)
            mTaxBracket = mTaxTable.Add(500, 5, 0.02)
            mTaxBracket = mTaxTable.Add(0, 0, 0.01)

            ' M1 is M2 with every floor and base doubled, e.g. 5000/170 becomes 10000/340, at the
            ' same rates.
            mTaxTable = .TaxTables.Add("M1")
            'effective 1/1/2004
            mTaxBracket = mTaxTable.Add(10000, 340, 0.0575)
            mTaxBracket = mTaxTable.Add(7000, 190, 0.05)
            mTaxBracket = mTaxTable.Add(5000, 110, 0.04)
            mTaxBracket = mTaxTable.Add(3000, 50, 0.03)
            mTaxBracket = mTaxTable.Add(1000, 10, 0.02)
            mTaxBracket = mTaxTable.Add(0, 0, 0.01)

            ' S keeps the same rates and the same accumulation, e.g. 750 × 0.01 = 7.5 and 7.5 +
            ' 1500 × 0.02 = 37.5.
            mTaxTable = .TaxTables.Add("S")
            'effective 1/1/2004
            mTaxBracket = mTaxTable.Add(7000, 230, 0.0575)
            mTaxBracket = mTaxTable.Add(5250, 142.5, 0.05)
            mTaxBracket = mTaxTable.Add(3750, 82.5, 0.04)
            mTaxBracket = mTaxTable.Add(2250, 37.5, 0.03)
            mTaxBracket = mTaxTable.Add(750, 7.5, 0.02)
            mTaxBracket = mTaxTable.Add(0, 0, 0.01)
        End With

        Dim mTaxDesc As New alteviaTaxDescription
        mTaxDesc.ExcludeCode = pbExclude.ExDefault
        mTaxDesc.ShortName = "W/H"
        ' The description joins the shared employee list here, before it is filled in; the With
        ' block below completes that same description.
        mEmpTaxDecs.Add(mTaxDesc)

        With mTaxDesc
            .LongName = "Withholding Tax"
            .TaxDefinitions = New alteviaTaxDefinitions
            .TaxType = pbTaxType.Personal_Income
            .TaxDefinitions.Add(mTaxDef)

            Dim mPickList As New alteviaPickList
            ' TaxTableKey ties each status to a table added above: MS shares M2 and H shares M1,
            ' while L and X name no table.
            mPickList.Add(Code:="S", Desc:="A)Single", DefaultExAmt:=4600, TaxTableKey:="S")
            mPickList.Add(Code:="M2", Desc:="B)Married, Jnt. Retn/2 wking", DefaultExAmt:=mDepAllow, TaxTableKey:="M2")
            mPickList.Add(Code:="M1", Desc:="C)Married, Jnt. Retn/1 wking", DefaultExAmt:=(mDepAllow * 2), TaxTableKey:="M1")
            mPickList.Add(Code:="MS", Desc:="D)Married, Seperate Retn", DefaultExAmt:=mDepAllow, TaxTableKey:="M2")
            mPickList.Add(Code:="H", Desc:="E)Head-of-Household", DefaultExAmt:=4600, TaxTableKey:="M1")

            mPickList.Add(Code:="L", Desc:="L-Flat %")
            mPickList.Add(Code:="X", Desc:="Exempt")

            pank = New alteviaPrompt
            With pank
                .PickList = mPickList
                .Desc = "Status"
                .Type = pbPromptType.PickList
                .ValueType = pbPromptValueType.Text
                ' The default status M2 selects the M2 table and a 3000 default exemption amount.
                .DeftValue = "M2"
            End With
            .UIPrompts.Add(pank)

            pp = New alteviaPrompt
            With pp
                .Desc = "Per Allows"
                .Type = pbPromptType.Quantity
                .SubType = pbPromptSubType.Units
                .ValueType = pbPromptValueType.Number
                ' PreTaxAllowances does not read this AssocValue; for this prompt it picks 2700 or
                ' 3700 from the status itself.
                .AssocValue = mPerAllowM
                .UpperBound = 2
                .Tip = "Enter the number (0-2) of personal allowances from the G-4 3(C)."
                .PromptWhen = pbPromptWhen.Always
                ' Linked to the status prompt by the codes X and L, the exempt and flat-percent
                ' entries of the pick list.
                .DependentsOnPrompt = pank
                .DependentsOnValuesArray = New System.Collections.ArrayList(2)
                .DependentsOnValuesArray.Add("X")
                .DependentsOnValuesArray.Add("L")
            End With
            .UIPrompts.Add(pp)

            pp = New alteviaPrompt
            With pp
                .Desc = "Dependents"
                .Type = pbPromptType.Quantity
                .SubType = pbPromptSubType.Units
                .ValueType = pbPromptValueType.Number
                .AssocValue = mDepAllow
                .Tip = "Enter the number of depentent allowances from the G-4 (4 + 5)."
                .PromptWhen = pbPromptWhen.Always
                .DependentsOnPrompt = pank
                .DependentsOnValuesArray = New System.Collections.ArrayList(2)
                .DependentsOnValuesArray.Add("X")
                .DependentsOnValuesArray.Add("L")
            End With
            .UIPrompts.Add(pp)

            pp = New alteviaPrompt
            With pp
                .Desc = "Flat %"
                .Type = pbPromptType.pbSuplemental
                .ValueType = pbPromptValueType.Percent
                .DeftValue = mDeftSupRate
                ' Linked to status L alone, while the two allowance prompts list both X and L.
                .PromptWhen = pbPromptWhen.Never
                .DependentsOnPrompt = pank
                .DependentsOnValuesArray = New System.Collections.ArrayList(1)
                .DependentsOnValuesArray.Add("L")
            End With
            .UIPrompts.Add(pp)

            pp = New alteviaPrompt
            With pp
                .Desc = "Added W/H"
                .Type = pbPromptType.pbAddedWh
                .ValueType = pbPromptValueType.USD
                .DeftValue = 0
            End With
            .UIPrompts.Add(pp)

        End With
    End Sub

    Private Shared Sub InitOtherTaxes()

    End Sub

#Region "Overrides"
    ''' <summary>
    ''' Copies every shared value into the base fields before InitEmpTaxes and InitEmperTaxes are
    ''' called, so each instance starts from the set built by the shared constructor.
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
        MyBase.mW4Name = mW4Name
        MyBase.mW4Link = mW4Link
        MyBase.mTaxGuideName = mTaxGuideName
        MyBase.mTaxGuideLink = mTaxGuideLink
        InitEmpTaxes() 'override in ours
        InitEmperTaxes() 'override in ours
    End Sub


    ''' <summary>
    ''' Subtracts count × amount for the prompts at positions 1 and 2 from TaxableEarnings, then
    ''' floors the result at zero. Example: status M2 with 2 personal allowances takes 2 × 3700 =
    ''' 7400, so 20000 drops to 12600 before the second prompt is applied.
    ''' </summary>
    Protected Overrides Sub PreTaxAllowances(ByVal TheTax As alteviaTax)

        Dim ii As Integer = 1
        Dim cc As Integer = 1

        With TheTax

            ' Fetches the selected entry from the status prompt at MaritalIndex; its Code decides
            ' the personal allowance amount.
            Dim ff As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList(.SelectedStatus)

            For ii = 1 To 2
                Dim p As alteviaPrompt = .TaxDescription.UIPrompts.Item(ii)
                Dim vv As Double = mPerAllowM
                If ii = 1 Then
                    ' Only single and head-of-household get the smaller amount; every other code,
                    ' including X and L, keeps 3700.
                    If ff.Code = "S" Or ff.Code = "H" Then
                        vv = mPerAllowS
                    End If
                Else
                    ' The second prompt uses its own AssocValue rather than a constant.
                    vv = p.AssocValue
                End If
                ' CDbl throws if a prompt value cannot be converted to a number.
                .TaxableEarnings -= (CDbl(.PromptValues(ii)) * vv)

            Next

            ' Clamped once, after both subtractions.
            If .TaxableEarnings < 0 Then .TaxableEarnings = 0

        End With

    End Sub

    ''' <summary>
    ''' Does the same subtraction as PreTaxAllowances but clamps after each step and adds a CalcDesc
    ''' line for each nonzero count; both change TaxableEarnings, so running both on one tax would
    ''' subtract the allowances twice.
    ''' </summary>
    Protected Overrides Sub PreTaxAllowancesDesc(ByVal TheTax As alteviaTax)

        Dim mDesc As String = ""

        Dim BeginValue As Double
        Dim ii As Integer = 1
        Dim cc As Integer = 1
        Dim p As alteviaPrompt
        Dim Value As Double = 0
        Dim vv As Double = 0

        With TheTax
            Dim ff As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList(.SelectedStatus)

            For ii = 1 To 2
                p = .TaxDescription.UIPrompts.Item(ii)
                ' Captured before the subtraction so the line can show the starting amount.
                BeginValue = .TaxableEarnings
                If ii = 1 Then
                    If ff.Code = "S" Or ff.Code = "H" Then
                        vv = mPerAllowS
                    Else
                        vv = mPerAllowM
                    End If
                Else
                    vv = p.AssocValue
                End If
                Value = CDbl(.PromptValues(ii))
                .TaxableEarnings -= (Value * vv)
                ' Clamping here after each step keeps every recorded result at zero or above.
                If .TaxableEarnings < 0 Then .TaxableEarnings = 0

                ' A Double used as a condition is true for any nonzero value, so a zero count adds
                ' no line.
                If Value Then 'is an exemtion provided?
                    ' Example: BeginValue 20000, Value 2 and vv 3700 give "20000 reduced by
                    ' 2(prompt desc=3,700) is 12600", with both amounts in the current culture's
                    ' currency format.
                    mDesc = String.Format("{0:C} reduced by {1:N0}({2}={3:N0}) is {4:C}" _
                                          , BeginValue _
                                          , Value _
                                          , p.Desc _
                                          , vv _
                                          , .TaxableEarnings)
                    .CalcDesc.Add(mDesc)
                End If
            Next
        End With

    End Sub

#End Region


End Class
