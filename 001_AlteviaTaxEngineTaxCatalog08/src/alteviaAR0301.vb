' Defines the Arkansas withholding tax object. A shared constructor runs once, on first use of the
' class. It builds the single withholding tax description, with its bracket table and five UI
' prompts. Each instance copies those shared values into its base fields before running the base
' initializers. After the base calculation produces a tax, OtherPostTaxAdjustment scales it by the
' low income option, or hands off to the description path when mDescCalc is set. Both adjustment
' methods read that option by position, so they depend on the order in which InitWH adds prompts.
Option Compare Text

#Region " Imports "
Imports Altevia.TaxEngine.TaxObjects
#End Region

#Region " alteviaAR0301 "
Public NotInheritable Class alteviaAR0301
    Inherits alteviaTaxObject

#Region " TaxObject Class - Private Declarations "
    ''' <summary>
    ''' The shared fields hold the definition that Init builds once; the instance constructor copies
    ''' each into the matching base field.
    ''' </summary>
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
    
    'State Specific Params
    Private Const mStdAllow As Double = 20
#End Region

#Region " TaxObject Class - Shared Constructor "
    Shared Sub New()
        Init()
    End Sub

    Private Shared Sub Init()
        mTaxObjId = pbInterfaces2.pbTaxObjId.mtArkansas
        mTaxObjName = "Arkansas"
        mEffectiveDate = DateChange.ChangeDate("1-1-2003")
        mImplementationDate = DateChange.ChangeDate("1-1-2003")
        ' The same 7% serves as the default supplemental rate, as the tax definition's DeftRate
        ' and as the Flat % prompt default, and is also passed on as the bonus rate.
        mDeftSupRate = 0.07
        mBonusRate = 0.07
        mBonusRateTip = ""
        ' InitWH reads mDeftSupRate, so the rates must be assigned before it runs.
        InitWH()
        InitOtherTaxes()
    End Sub
#End Region

#Region " Tax Object Initializers "
    Private Shared Sub InitWH()
        Dim TaxDef As New alteviaTaxDefinition
        TaxDef.TaxRateType = pbInterfaces2.pbTaxRateType.trGross
        TaxDef.Name = "W/H"
        TaxDef.ReqWholeDollarRound = False
        TaxDef.DeftRate = mDeftSupRate
        TaxDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
        'Marital Status
        Dim TT As alteviaTaxTable
        ' The bracket table is keyed by the "N" code, which matches the Normal entry of the status
        ' pick list.
        TT = TaxDef.TaxTables.Add("N")
        Dim TB As alteviaTaxBracket
        ' The figures are consistent with each second value being the tax already owed at the
        ' bracket floor: 3000 * 0.01 = 30, then 30 + 3000 * 0.025 = 105, and on up to 480 + 10000
        ' * 0.06 = 1080 at 25000.
        TB = TT.Add(25000, 1080, 0.07)
        TB = TT.Add(15000, 480, 0.06)
        TB = TT.Add(9000, 210, 0.045)
        TB = TT.Add(6000, 105, 0.035)
        TB = TT.Add(3000, 30, 0.025)
        TB = TT.Add(0, 0, 0.01)

        Dim EmpTaxDec As New alteviaTaxDescription
        EmpTaxDec.ExcludeCode = pbInterfaces2.pbExclude.etWage304017
        EmpTaxDec.ShortName = "W/H"
        mEmpTaxDecs.Add(EmpTaxDec)
        EmpTaxDec.LongName = "Withholding Tax"
        EmpTaxDec.TaxDefinitions = New alteviaTaxDefinitions
        EmpTaxDec.TaxType = pbInterfaces2.pbTaxType.Withholding
        EmpTaxDec.TaxDefinitions.Add(TaxDef)

        Dim Ps As New alteviaPickList
        Ps.Add("N", "Normal", 2000, "N")
        Ps.Add("L", "L-Flat %")
        Ps.Add("X", "Exempt")

        ' Status is the first prompt, PromptValues(0), and the later prompts show or hide
        ' according to its code.
        Dim P1 As New alteviaPrompt
        P1.PickList = Ps
        P1.Desc = "Status"
        P1.Type = pbInterfaces2.pbPromptType.DropDown
        P1.ValueType = pbInterfaces2.pbPromptValueType.Text
        P1.DeftValue = "N"

        EmpTaxDec.UIPrompts.Add(P1)

        ' Allowances is prompt 1 and is hidden when the status is X or L; its AssocValue carries
        ' mStdAllow, while the entered value defaults to 0.
        Dim P2 As New alteviaPrompt
        P2.Desc = "Allowances"
        P2.Type = pbInterfaces2.pbPromptType.NumberBox
        P2.SubType = pbInterfaces2.pbPromptSubType.pbPostTaxQuantity
        P2.ValueType = pbInterfaces2.pbPromptValueType.Money
        P2.DeftValue = 0
        P2.AssocValue = mStdAllow
        P2.PromptWhen = pbInterfaces2.pbPromptWhen.OnDependentNoMatch
        P2.DependentsOnPrompt = P1
        P2.DependentsOnValuesArray = New ArrayList(2)
        P2.DependentsOnValuesArray.Add("X")
        P2.DependentsOnValuesArray.Add("L")
        EmpTaxDec.UIPrompts.Add(P2)

        ' P2 is reused for each later prompt; the earlier object is already in UIPrompts, and
        ' reassigning the variable leaves it there.
        P2 = New alteviaPrompt
        P2.Desc = "Flat %"
        P2.Type = pbInterfaces2.pbPromptType.PercentBox
        P2.ValueType = pbInterfaces2.pbPromptValueType.Rate
        P2.DeftValue = mDeftSupRate
        ' Flat % is prompt 2 and shows only for the L status, with the 7% supplemental rate as its
        ' default.
        P2.PromptWhen = pbInterfaces2.pbPromptWhen.OnDependentMatch
        P2.DependentsOnPrompt = P1
        P2.DependentsOnValuesArray = New ArrayList(1)
        P2.DependentsOnValuesArray.Add("L")
        EmpTaxDec.UIPrompts.Add(P2)

        P2 = New alteviaPrompt
        P2.Desc = "Low Income Option"
        P2.Type = pbInterfaces2.pbPromptType.ComboBox
        P2.ValueType = pbInterfaces2.pbPromptValueType.Text
        ' The codes "0", "1" and "2" are the exact strings that the adjustment methods match; the
        ' default "0" leaves the tax unchanged.
        P2.DeftValue = "0"
        P2.PickList = New alteviaPickList
        P2.PickList.Add("0", "No")
        P2.PickList.Add("1", "Reduce Tax to 1/3")
        P2.PickList.Add("2", "Reduce Tax to 2/3")

        ' OtherPostTaxAdjustment reads this option as PromptValues(3). Adding, removing or
        ' reordering prompts in InitWH shifts which value that reads.
        P2.PromptWhen = pbInterfaces2.pbPromptWhen.OnDependentNoMatch
        P2.DependentsOnPrompt = P1
        P2.DependentsOnValuesArray = New ArrayList(2)
        P2.DependentsOnValuesArray.Add("X")
        P2.DependentsOnValuesArray.Add("L")
        EmpTaxDec.UIPrompts.Add(P2)

        ' Added W/H is prompt 4 and sets no PromptWhen or dependency.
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
        ' Nothing in this class adds to mEmperTaxDecs, so the employer collection handed to the
        ' base is empty.
        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs
        MyBase.mDeftSupRate = mDeftSupRate
        MyBase.mBonusRate = mBonusRate
        MyBase.mBonusRateTip = mBonusRateTip

        mW4Link = "http://www.dfa.arkansas.gov/offices/incomeTax/withholding/Documents/AR4EC.pdf"
        mW4Name = "AR4EC"
        mTaxGuideLink = "http://www.dfa.arkansas.gov/offices/incomeTax/withholding/Documents/AR4EC.pdf"
        mTaxGuideName = "Withholding Instructions"

        ' InitEmpTaxes and InitEmperTaxes run only after every base field above has been assigned.
        InitEmpTaxes()
        InitEmperTaxes()

    End Sub
#End Region


#Region " TaxObject Class - Protected Methods "
    Protected Overrides Sub OtherPostTaxAdjustment(ByVal TheTax As Altevia.TaxEngine.TaxObjects.alteviaTax)
        'THIS IS A TAX FUNCTION SO JUST RETURN IF CALLED AS A DESC FUNCTION
        If mDescCalc Then TaxCalcDesc(TheTax) : Exit Sub

        With TheTax
            'If Arkansas low income option has been selected, pick up the tax
            Select Case CStr(.PromptValues(3))
                Case "0"        'No Low Income Reduction
                    Exit Sub
                Case "1"        'Reduce Tax to 1/3 of Result
                    ' Rounds to cents, with halves going away from zero: a tax of 100.00 becomes
                    ' 33.33.
                    .Tax = Math.Round(.Tax / 3, 2, MidpointRounding.AwayFromZero)
                Case "2"        'Reduce Tax to 2/3 of Result
                    ' Divides before multiplying: 100.00 / 3 * 2 = 66.666..., which rounds to
                    ' 66.67.
                    .Tax = Math.Round(.Tax / 3 * 2, 2, MidpointRounding.AwayFromZero)
                Case Else
                    Exit Sub
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Description counterpart of OtherPostTaxAdjustment: it applies the same reduction and records
    ''' a line in CalcDesc that shows the new tax in the current culture's currency format.
    ''' </summary>
    Protected Overrides Sub OtherPostTaxAdjustmentDesc(ByVal TheTax As alteviaTax)
        Dim ErrMsg As String = ""
        With TheTax
            'If Arkansas low income option has been selected, pick up the tax
            Select Case CStr(.PromptValues(3))
                Case "0"        'No Low Income Reduction
                    Exit Sub
                Case "1"        'Reduce Tax to 1/3 of Result
                    .Tax = Math.Round(.Tax / 3, 2, MidpointRounding.AwayFromZero)
                    ErrMsg = System.String.Format("Low Income Option 1 selected; reducing tax to {0:C}", .Tax)
                Case "2"        'Reduce Tax to 2/3 of Result
                    .Tax = Math.Round(.Tax / 3 * 2, 2, MidpointRounding.AwayFromZero)
                    ErrMsg = System.String.Format("Low Income Option 2 selected; reducing tax to {0:C}", .Tax)
            End Select
            ' This runs for every option except "0", so an unmatched value adds an empty string to
            ' CalcDesc.
            .CalcDesc.Add(ErrMsg)
        End With
    End Sub
#End Region

End Class
#End Region
