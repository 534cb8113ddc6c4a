' Builds Wisconsin's withholding setup and applies its status-based standard exemption. The shared
' constructor runs Init once, which fills the shared fields and assembles one W/H description with
' a single bracket table, a status pick list and three dependent prompts. Each instance copies
' those shared values into its base fields before calling InitEmpTaxes and InitEmperTaxes.
' StandardExemption and StandardExemptionDesc run the same phase-out to cut taxable earnings, and
' the second also logs each step to CalcDesc.
Option Compare Text
Option Strict On

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

''' <summary>
''' Wisconsin Tax Object module. Holds and initializes table information.
''' </summary>
Partial Public NotInheritable Class alteviaWI2201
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
    Private Shared mFedTaxAmtsNeeded As Boolean
    ''' <summary>
    ''' Passed as the AssocValue of the Exemptions prompt.
    ''' </summary>
    Private Const mStdAllow As Double = 400.0

    Shared Sub New()
        Init()
    End Sub

    ''' <summary>
    ''' Sets the shared values; InitWH reads mDeftSupRate, so the rates come first.
    ''' </summary>
    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.pbWI
        mTaxObjName = "Wisconsin"
        mEffectiveDate = DateChange.ChangeDate("1-1-2022")
        mImplementationDate = DateChange.ChangeDate("1-1-2022")
        ' The default flat rate is the top bracket rate of the W/H table.
        mDeftSupRate = 0.0765
        mBonusRate = 0.0765
        mBonusRateTip = ""
        InitWH()
        InitOtherTaxes()
    End Sub

    ''' <summary>
    ''' Initialize withholding taxable data.
    ''' </summary>
    Private Shared Sub InitWH()
        ' One definition holds the normal table, and DeftRate takes the rate that Init set just
        ' before this call.
        Dim td As New alteviaTaxDefinition
        td.TaxRateType = pbInterfaces2.pbTaxRateType.NormalTable
        td.Name = "W/H"
        td.ReqWholeDollarRound = False
        td.DeftRate = mDeftSupRate
        ' Pre-tax plan types 1 and 2 are both recognized for this definition.
        td.PreTaxRec = New alteviaPreTaxRecognizer(True)
        td.PreTaxRec.RecognizePlan(pbPreTaxType.PlanType1) = True
        td.PreTaxRec.RecognizePlan(pbPreTaxType.PlanType2) = True
        ' Brackets go in from the highest floor down, as floor, base amount and rate. Each base is
        ' the tax on the lower brackets, e.g. 12,760 × 0.0354 = 451.70 and 451.70 + 12,760 ×
        ' 0.0465 = 1,045.04.
        Dim tt As alteviaTaxTable = td.TaxTables.Add("N")
        Dim tb As alteviaTaxBracket = tt.Add(280950.0, 14582.83, 0.0765)
        tb = tt.Add(25520.0, 1045.04, 0.053)
        tb = tt.Add(12760.0, 451.7, 0.0465)
        tb = tt.Add(0.0, 0.0, 0.0354)

        Dim td1 As New alteviaTaxDescription
        td1.ExcludeCode = pbExclude.mpeTax
        td1.ShortName = "W/H"
        mEmpTaxDecs.Add(td1)
        td1.LongName = "Withholding Tax"
        td1.TaxDefinitions = New alteviaTaxDefinitions
        td1.TaxType = pbTaxType.Withholding
        td1.TaxDefinitions.Add(td)

        'create statuses for taxdescription
        Dim Stats As New alteviaPickList
        ' Single and Married both carry "N", the key of the one table above, so the two statuses
        ' share brackets and differ only in StandardExemption; L and X carry no table.
        Stats.Add("S", "Single", 0.0, "N")
        Stats.Add("M", "Married", 0.0, "N")
        Stats.Add("L", "L-Flat %")
        Stats.Add("X", "Exempt")

        Dim pr As alteviaPrompt = New alteviaPrompt
        pr.PickList = Stats
        pr.Desc = "Status"
        pr.Type = pbPromptType.pickOne
        pr.ValueType = pbPromptValueType.listCode
        pr.DeftValue = "M"
        td1.UIPrompts.Add(pr)

        'exemption amount prompt
        Dim pr1 As New alteviaPrompt
        pr1.Desc = "Exemptions"
        pr1.Type = pbPromptType.typein
        pr1.SubType = pbPromptSubType.Amount
        pr1.ValueType = pbPromptValueType.numeric
        pr1.DeftValue = 0
        pr1.AssocValue = mStdAllow
        ' Shown depending on the status prompt, with X and L as the values it checks.
        pr1.PromptWhen = pbPromptWhen.whenValue
        pr1.DependentsOnPrompt = pr
        pr1.DependentsOnValuesArray = New ArrayList(2)
        pr1.DependentsOnValuesArray.Add("X")
        pr1.DependentsOnValuesArray.Add("L")
        td1.UIPrompts.Add(pr1)

        'flat %
        Dim pr2 As New alteviaPrompt
        pr2.Desc = "Flat %"
        pr2.Type = pbPromptType.PctRate
        pr2.ValueType = pbPromptValueType.PctRate
        ' Starts at the top bracket rate and is tied to the L status.
        pr2.DeftValue = mDeftSupRate
        pr2.PromptWhen = pbPromptWhen.whenPct
        pr2.DependentsOnPrompt = pr
        pr2.DependentsOnValuesArray = New ArrayList(1)
        pr2.DependentsOnValuesArray.Add("L")
        td1.UIPrompts.Add(pr2)

        'added w/h column
        Dim pr3 As New alteviaPrompt
        pr3.Desc = "Added W/H"
        pr3.Type = pbPromptType.AddAdj
        pr3.ValueType = pbPromptValueType.flatamount
        pr3.DeftValue = 0
        td1.UIPrompts.Add(pr3)
    End Sub



    ''' <summary>
    ''' Initialze all non withholding taxable data
    ''' </summary>
    Private Shared Sub InitOtherTaxes()


    End Sub


    ''' <summary>
    ''' Copying comes before the two Init calls, so anything they read from the base fields already
    ''' holds these shared values.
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
        MyBase.mFedTaxAmtsNeeded = mFedTaxAmtsNeeded
        mTaxGuideLink = "https://www.revenue.wi.gov/DOR%20Publications/pb166.pdf"
        mTaxGuideName = "Publication 166"
        mW4Link = "http://www.revenue.wi.gov/forms/with/w-204f.pdf"
        mW4Name = "WT-4"

        InitEmpTaxes()
        InitEmperTaxes()

    End Sub

    ''' <summary>
    ''' Override for std allowance.
    ''' </summary>
    Protected Overrides Sub StandardExemption(ByVal TheTax As Altevia.TaxEngine.TaxObjects.alteviaTax)

        Dim lcl_status As String
        Dim Allow1 As Double
        Dim limit1 As Double
        Dim limit2 As Double
        Dim x As Double
        Dim pd As alteviaCodeDescPair


        With TheTax
            'get status
            pd = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            lcl_status = pd.Code

            ' For L, X or any other code all four values stay zero, so reduceallow ends at 0 and
            ' earnings are unchanged.
            Select Case lcl_status
                Case "M"
                    Allow1 = 9461.0
                    limit2 = 73032.0
                    limit1 = 25727.0
                    x = 0.2
                Case "S"
                    Allow1 = 6702.0
                    limit2 = 73630.0
                    limit1 = 17780.0
                    x = 0.12
            End Select

            ' Full allowance up to limit1, none from limit2, and a straight-line phase-out in
            ' between. The line reaches zero exactly at limit2: 9,461 − 47,305 × 0.2 = 0 for M,
            ' and 6,702 − 55,850 × 0.12 = 0 for S.
            Dim reduceallow As Double
            ' No floor is applied after the subtraction, so earnings below the allowance go
            ' negative; e.g. Single at 5,000 ends at −1,702.
            If .TaxableEarnings <= limit1 Then
                reduceallow = Allow1
            ElseIf .TaxableEarnings >= limit2 Then
                'no exemption on those getting over limit2
                reduceallow = 0.0
            Else
                ' Married at 40,000 gives 9,461 − (40,000 − 25,727) × 0.2 = 6,606.40, leaving
                ' 33,393.60 taxable.
                reduceallow = Allow1 - (.TaxableEarnings - limit1) * x
                'if smaller than 0.0, then exemption equals 0.0, cap at 0.0
                If reduceallow < 0.0 Then
                    reduceallow = 0.0
                End If
            End If

            'modify taxable earnings
            .TaxableEarnings -= reduceallow

        End With
    End Sub
    ''' <summary>
    ''' Implement the standard exemption
    ''' </summary>
    ''' <param name="TheTax">The tax to be evaluated</param>
    Protected Overrides Sub StandardExemptionDesc(ByVal TheTax As alteviaTax)

        Dim TaxDesc As String = ""
        Dim lcl_status As String
        Dim Allow1 As Double
        Dim limit1 As Double
        Dim limit2 As Double
        Dim x As Double
        Dim pd As alteviaCodeDescPair


        With TheTax

            'get status
            pd = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            lcl_status = pd.Code

            ' Same status lookup and constants as StandardExemption; both must be changed together
            ' or the logged steps will disagree with the real result.
            Select Case lcl_status
                Case "M"
                    Allow1 = 9461.0
                    limit2 = 73032.0
                    limit1 = 25727.0
                    x = 0.2
                Case "S"
                    Allow1 = 6702.0
                    limit2 = 73630.0
                    limit1 = 17780.0
                    x = 0.12
            End Select

            Dim reduceallow As Double
            Dim reduceallowamt As Double
            ' Each branch logs why the allowance was chosen before it is applied.
            If .TaxableEarnings <= limit1 Then
                TaxDesc = String.Format("Income below limit of {0:C}. Standard exemption is {1:C}", limit1, Allow1)
                .CalcDesc.Add(TaxDesc)
                reduceallow = Allow1
            ElseIf .TaxableEarnings >= limit2 Then
                TaxDesc = String.Format("Annual income above limit of {0:C}. Standard exemption is {1:C}", limit2, 0)
                .CalcDesc.Add(TaxDesc)

                'no exemption on those getting over limit2
                reduceallow = 0.0
            Else
                ' Kept apart from reduceallow so the log can show the reduction itself. For
                ' example, Single at 50,000 gives (50,000 − 17,780) × 0.12 = 3,866.40, leaving an
                ' allowance of 2,835.60.
                reduceallowamt = (.TaxableEarnings - limit1) * x
                reduceallow = Allow1 - reduceallowamt
                'if smaller than 0.0, then exemption equals 0.0, cap at 0.0
                If reduceallow < 0.0 Then
                    reduceallow = 0.0
                End If
                TaxDesc = String.Format("Income between limits of {0:C} and {1:C}. Standard deduction reduction amount is {2:F}% of ({3:C} - {0:C}) is {4:C} ", limit1, limit2, x, .TaxableEarnings, reduceallowamt)
                .CalcDesc.Add(TaxDesc)
                TaxDesc = String.Format("Standard deduction of {0:C} reduced by {1:C} is {2:C} ", Allow1, reduceallowamt, reduceallow)
                .CalcDesc.Add(TaxDesc)
            End If

            Dim lcl_TaxableEarnings As Double
            ' Saved before the subtraction so the last line can show earnings both before and
            ' after.
            lcl_TaxableEarnings = .TaxableEarnings
            'modify taxable earnings
            .TaxableEarnings -= reduceallow

            TaxDesc = String.Format("{0:C} reduced by Standard Exemption of {1:C} is {2:C}", lcl_TaxableEarnings, reduceallow, .TaxableEarnings)
            .CalcDesc.Add(TaxDesc)
        End With
    End Sub

End Class
