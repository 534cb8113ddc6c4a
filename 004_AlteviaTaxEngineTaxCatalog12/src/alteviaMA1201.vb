Option Compare Text
Option Explicit On
Option Strict On

#Region " Imports "

Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2
Imports System.Math

#End Region ' Imports

Public NotInheritable Class alteviaMA1201
    Inherits alteviaTaxObject

#Region " Object Values "

    ' *****  This section contains the values that define the tax object  *****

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

#End Region

#Region " Allowances "

    '  check for the most recent allowances - each tax object should be reviewed annually
    ' https://www19.state.ma.us/dor/WHCONTROLTABLE/wh200.aspx

    Private Const mStdAllow As Double = 1000.0
    Private Const mBlindAllow As Double = 2200.0

    ''' <summary>
    ''' MAStdDed is subtracted only when at least one exemption is claimed. MAHeadDed is added
    ''' for H whether or not exemptions are claimed.
    ''' </summary>
    Private Const MAStdDed As Double = 3400.0
    Private Const MAHeadDed As Double = 2400.0
    ' if MAHeadDed was 2,380 then the 2DP exempt phase wouldn't work

    Private Const MAMaxWg As Double = 35398.23

#End Region

#Region " Initialization "

    ' this gets run once to create all the definitions for the tax object

    Shared Sub New()
        ' The shared constructor runs Init once per type before any instance exists. Each
        ' instance constructor can therefore copy the filled shared values into the base
        ' class.
        Init()
    End Sub
    Private Shared Sub Init()
        ' *****  This section defines the tax object  *****

        mTaxObjId = CType(22, pbTaxObjId)
        mTaxObjName = "Massachusetts"
        mEffectiveDate = DateChange.ChangeDate("1-1-2012")
        mImplementationDate = DateChange.ChangeDate("1-3-2012")

        ' range of 0% - 100%
        ' mDeftSupRate should be 0.0 if there are no w/h
        mDeftSupRate = 0.0525

        ' range of 0% - 200%
        ' mBonusRate should be 0.0 if there is no special bonus rate  (ex. 0.25)
        mBonusRate = 0      ' no bonus rate

        mBonusRateTip = ""

        mFedTaxAmtsNeeded = True  ' for this state = mFedTaxAmtsNeeded was a local value

        ' *****  This section initializes the tax descriptions  *****

        ' 1.  an instance of the taxdescriptions object is created above
        ' 2.  individual taxdescription objects are then each created as a local variable and added to taxdescriptions using the add method of the collection object
        '       two-step methodology is necessary:  value in declaration must be immutable in "New" procedure

        InitWH()
        InitOtherTaxes()

    End Sub

    Private Shared Sub InitWH()
        ' Type                W/H = taxrate_w_h
        ' Name                W/H
        ' Deft% =             0.052500

        Dim WH As New alteviaTaxDefinition
        WH.TaxRateType = pbTaxRateType.Supplemental
        WH.Name = "W/H"
        WH.ReqWholeDollarRound = False
        WH.DeftRate = mDeftSupRate
        WH.PreTaxRec = New alteviaPreTaxRecognizer(True)
        WH.PreTaxRec.RecognizePlan(pbPreTaxType.Section125Cafeteria) = True
        WH.PreTaxRec.RecognizePlan(pbPreTaxType.Section401KVanguard) = True

        Dim N As alteviaTaxTable
        N = WH.TaxTables.Add("N")
        ' From          $0
        ' Through       Infinity
        ' Base          $0
        ' Plus% =       0.0525
        N.Add(0, 0, 0.0525)
        ' alteviaTaxDescription

        ' index         (automatically assigned via lookup)

        ' CodeItemType  pbCodeItem.Tax
        ' Code          W/H
        ' Note          Withholding Tax

        ' Long Name     Withholding Tax
        ' Prompts:
        ' 1. "Status"
        ' 2. "Exclude Code" Withholding

        ' pbTaxType     IncomeWithholding
        ' pbExclude     Withholding

        Dim NewTaxItem As New alteviaTaxDescription
        ' This exclude code is what CheckLowIncomeExemption passes to GetExcludedAmt when it
        ' takes excluded earnings out of gross.
        NewTaxItem.ExcludeCode = pbExclude.WithHolding
        NewTaxItem.ShortName = "W/H"

        ' add the tax item to the collection
        mEmpTaxDecs.Add(NewTaxItem)

        ' add long name
        NewTaxItem.LongName = "Withholding Tax"

        ' add the taxdefinitions 
        NewTaxItem.TaxDefinitions = New alteviaTaxDefinitions
        NewTaxItem.TaxType = pbTaxType.IncomeWithholding

        ' add the taxdefinition to the collection
        NewTaxItem.TaxDefinitions.Add(WH)

        ' add prompt "Status"
        ' create & add  pick list type " S,M,H,L,X;Single,Married,Head-of-Household,L-Flat %,Exempt"
        ' add pick list items

        Dim StatusPL As New alteviaPickList
        ' S, M and H all use the single "N" table. Filing status therefore changes only the
        ' exemption amounts, where H adds MAHeadDed. L and X get no table.
        StatusPL.Add("S", "Single", 0.0, "N")
        StatusPL.Add("M", "Married", 0.0, "N")
        StatusPL.Add("H", "Head-of-Household", 0.0, "N")
        StatusPL.Add("L", "L-Flat %")
        StatusPL.Add("X", "Exempt")

        ' create & add prompt "Status"

        Dim StatusPr As New alteviaPrompt()

        StatusPr.PickList = StatusPL
        StatusPr.Desc = "Status"
        StatusPr.Type = pbPromptType.ListBox
        StatusPr.ValueType = pbPromptValueType.string
        ' Married is preselected when the Status prompt is first shown.
        StatusPr.DeftValue = "M"
        NewTaxItem.UIPrompts.Add(StatusPr)

        ' ********************************************************************************
        ' 1. 1st prompt Exemptions  (Special - Amount Prompt)
        ' ********************************************************************************
        Dim ExemptionsPr As New alteviaPrompt

        ExemptionsPr.Desc = "Exemptions"  '  this prompt doesn't show
        ExemptionsPr.Type = pbPromptType.pbAllowance
        ExemptionsPr.SubType = pbPromptSubType.Exemptions
        ExemptionsPr.ValueType = pbPromptValueType.double
        ExemptionsPr.AssocValue = mStdAllow
        ExemptionsPr.PromptWhen = pbPromptWhen.HiddenPromptMonitoringForChanges
        ExemptionsPr.DependentsOnPrompt = StatusPr

        ExemptionsPr.DependentsOnValuesArray = New ArrayList(2)
        ExemptionsPr.DependentsOnValuesArray.Add("X")
        ExemptionsPr.DependentsOnValuesArray.Add("L")
        NewTaxItem.UIPrompts.Add(ExemptionsPr)
        ' ********************************************************************************
        ' 2. 2nd prompt blind  (Special - Amount Prompt)
        ' ********************************************************************************
        Dim BlindPr As New alteviaPrompt

        BlindPr.Desc = "Blind"
        BlindPr.Type = pbPromptType.pbAllowance
        BlindPr.SubType = pbPromptSubType.Exemptions
        BlindPr.ValueType = pbPromptValueType.double
        BlindPr.AssocValue = mBlindAllow
        BlindPr.PromptWhen = pbPromptWhen.HiddenPromptMonitoringForChanges
        BlindPr.DependentsOnPrompt = StatusPr

        BlindPr.DependentsOnValuesArray = New ArrayList(2)
        BlindPr.DependentsOnValuesArray.Add("X")
        BlindPr.DependentsOnValuesArray.Add("L")
        NewTaxItem.UIPrompts.Add(BlindPr)
        ' ********************************************************************************
        ' 3. 3rd prompt pro-rate FICA checkbox (Special Prompt)
        ' ********************************************************************************
        Dim ProRateFicaPr As New alteviaPrompt

        ' The Prorate FICA checkbox defaults to off, which selects the year-to-date wage-cap
        ' method in OtherPreTaxCredit.
        ProRateFicaPr.Desc = "Prorate FICA ?"
        ProRateFicaPr.Type = pbPromptType.CheckBox
        ProRateFicaPr.ValueType = pbPromptValueType.boolean
        ProRateFicaPr.DeftValue = False
        ProRateFicaPr.PromptWhen = pbPromptWhen.HiddenPromptMonitoringForChanges
        ProRateFicaPr.DependentsOnPrompt = StatusPr

        ProRateFicaPr.DependentsOnValuesArray = New ArrayList(2)
        ProRateFicaPr.DependentsOnValuesArray.Add("X")
        ProRateFicaPr.DependentsOnValuesArray.Add("L")
        NewTaxItem.UIPrompts.Add(ProRateFicaPr)
        ' ********************************************************************************
        ' 4. 4th prompt flat % of gross (Special - Flat Percentage Prompt)
        '       .DeftValue will be pulsed in changestatusprompts
        ' ********************************************************************************
        Dim FlatPctPr As New alteviaPrompt

        FlatPctPr.Desc = "Flat %"
        FlatPctPr.Type = pbPromptType.FlatPercentage  ' Tag="+"
        FlatPctPr.ValueType = pbPromptValueType.percent
        FlatPctPr.DeftValue = mDeftSupRate
        FlatPctPr.PromptWhen = pbPromptWhen.Everytime
        FlatPctPr.DependentsOnPrompt = StatusPr

        ' The flat percentage prompt depends only on the L status. Its default is the same
        ' supplemental rate used by the table.
        FlatPctPr.DependentsOnValuesArray = New ArrayList(1)
        FlatPctPr.DependentsOnValuesArray.Add("L")
        NewTaxItem.UIPrompts.Add(FlatPctPr)
        ' ********************************************************************************
        ' 5. 5th prompt added w/h
        ' ********************************************************************************
        Dim AddedWHPr As New alteviaPrompt

        AddedWHPr.Desc = "Added W/H"
        AddedWHPr.Type = pbPromptType.Value
        ' Added W/H is a Double amount; the added tax reads the value only as a Double.
        AddedWHPr.ValueType = pbPromptValueType.pbDouble
        AddedWHPr.DeftValue = 0
        NewTaxItem.UIPrompts.Add(AddedWHPr)

    End Sub

    Private Shared Sub InitOtherTaxes()
    End Sub

#End Region

#Region " New New "

    Friend Sub New(ByVal IsDemo As Boolean)

        mIsDemo = IsDemo
        mDemoStatus = "S"

        ' all of these items have the Shared keyword
        ' if they aren't initialized in the Init() procedure
        ' the default value for that datatype will be used

        MyBase.mImplementationDate = mImplementationDate
        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate

        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs

        MyBase.mDeftSupRate = mDeftSupRate

        MyBase.mBonusRate = mBonusRate
        MyBase.mBonusRateTip = mBonusRateTip

        mHasLowIncomeExemption = True

        MyBase.mFedTaxAmtsNeeded = mFedTaxAmtsNeeded

        ' this sub initializes the  mEmpTaxDecs  object
        InitEmpTaxes()

        ' this sub initializes the  mEmperTaxDecs  object
        InitEmperTaxes()

    End Sub

#End Region


#Region " OtherPreTaxCredit "

    ' This function is called by alteviaTax.CalcTax
    ' this event should affect the alteviaTax.TaxableEarnings 

    ' Any checking for errors that this code may generate should be done in the 
    '   alteviaTax.CalcTax function

    Protected Overrides Sub OtherPreTaxCredit(ByVal TheTax As alteviaTax)

        ' add W/H amount to available withholding, so less W/H can be withheld
        Dim AvailableWH As Double = 0.0
        ' Index 3 is the "Prorate FICA ?" checkbox only while the prompts stay in the order
        ' Status, Exemptions, Blind, Prorate FICA. Reordering them in InitWH changes which
        ' value is read here and in OtherPreTaxCreditDesc.
        Dim ProrateFICA As Boolean = CBool(TheTax.PromptValues(3))

        With TheTax
            Dim empTaxes As ITaxes = mFedTaxObj.EmployeeTaxes

            Dim fedSS_MCIndex As Integer
            ' An employer contribution in item 1 shifts the employee social security and
            ' medicare items one place later.
            If empTaxes.Item(1).TaxDescription.TaxType = pbTaxType.EmployerContribution Then
                fedSS_MCIndex = 2
            Else
                fedSS_MCIndex = 1
            End If
            ' The code treats the two items starting at fedSS_MCIndex as social security and
            ' medicare. Abs keeps the credit positive whatever sign the federal object stores
            ' its taxes with.
            Dim TotFedSS_MC As Double = Abs(empTaxes.Item(fedSS_MCIndex).Tax + empTaxes.Item(fedSS_MCIndex + 1).Tax)

            If ProrateFICA = True Then
                ' When prorating, the whole current FICA is credited until its annualized
                ' amount passes 2,000. Beyond that, each period gets the de-annualized share
                ' of 2,000 instead.
                AvailableWH = Annualize(TotFedSS_MC)
                If AvailableWH > 2000D Then
                    AvailableWH = DeAnnualize(2000.0)
                Else
                    AvailableWH = TotFedSS_MC
                End If
            Else

                ' Once the social security earnings to date reach MAMaxWg, the credit stays 0.
                ' At a combined rate of 5.65%, 35,398.23 × 0.0565 rounds to 2,000.00, so the
                ' wage cap and the $2,000 annual credit limit meet at the same point.
                If empTaxes.Item(fedSS_MCIndex).YearToDateEarnings < MAMaxWg Then


                    Dim pbFedTaxObj As IFedTaxObj = CType(mFedTaxObj, IFedTaxObj)
                    Dim FICARate As Double = pbFedTaxObj.FedSSRate + pbFedTaxObj.FedMCRate

                    ' using YTD Wages credit any 100% of Medicare & SS
                    ' any over the Y-T-D annual RWH will not go negative
                    ' if the YTD limit combined with the tax wage base would push the RWH below zero
                    ' the RWH of zero is returned to the tax

                    AvailableWH = Math.Round((MAMaxWg - empTaxes.Item(fedSS_MCIndex).YearToDateEarnings) * FICARate, 2, MidpointRounding.AwayFromZero)
                    ' The credit never exceeds this period's FICA. For example, with
                    ' year-to-date earnings of 34,000.00 at 5.65%, the remaining 1,398.23
                    ' yields 79.00; a period with 60.00 of FICA then credits 60.00.
                    AvailableWH = Math.Min(TotFedSS_MC, AvailableWH)
                End If

            End If
        End With

        With TheTax
            ' AvailableWH is a per-period amount while TaxableEarnings is annualized here.
            ' Subtracting it directly would apply only one period's worth to a yearly figure,
            ' so the earnings are de-annualized, reduced and re-annualized.
            .TaxableEarnings = DeAnnualize(.TaxableEarnings)
            .TaxableEarnings -= AvailableWH
            .TaxableEarnings = Annualize(.TaxableEarnings)
        End With
    End Sub

#End Region

#Region " OtherPreTaxCreditDesc "
    ' this is called by alteviaTax.CalcTaxDesc
    ' this event will affect CalcDesc

    ' the only thing that should appear in this function is the code to explain
    '   what happened in the OtherPreTaxCredit function

    Protected Overrides Sub OtherPreTaxCreditDesc(ByVal TheTax As alteviaTax)
        'MA       
        'Withholding                             = None
        'Medicare-added(~We)                     = None
        'Soc Sec-added(~W2e)                     = None

        'The Medicare/Soc Sec is handled via OtherPreTaxCredit

        Dim CalcLine As String
        Dim AvailableWH As Double = 0

        Dim OldWages As Double = 0.0

        Dim ProrateFICA As Boolean = CBool(TheTax.PromptValues(3))

        With TheTax
            Dim empTaxes As ITaxes = mFedTaxObj.EmployeeTaxes

            Dim fedSS_MCIndex As Integer
            If empTaxes.Item(1).TaxDescription.TaxType = pbTaxType.EmployerContribution Then
                fedSS_MCIndex = 2
            Else
                fedSS_MCIndex = 1
            End If
            Dim TotFedSS_MC As Double = Abs(empTaxes.Item(fedSS_MCIndex).Tax + empTaxes.Item(fedSS_MCIndex + 1).Tax)


            If ProrateFICA Then
                AvailableWH = Annualize(TotFedSS_MC)
                If AvailableWH > 2000D Then
                    AvailableWH = DeAnnualize(2000.0)
                    CalcLine = String.Format("Prorating FICA annual credit of $2,000; Credit is {0:C}", AvailableWH)
                    .CalcDesc.Add(CalcLine)
                Else
                    AvailableWH = TotFedSS_MC
                    CalcLine = String.Format("FICA credit is current FICA taxes of {0:C}", AvailableWH)
                    .CalcDesc.Add(CalcLine)
                End If
            Else
                If empTaxes.Item(fedSS_MCIndex).YearToDateEarnings < MAMaxWg Then

                    Dim pbFedTaxObj As IFedTaxObj = CType(mFedTaxObj, IFedTaxObj)
                    Dim FICARate As Double = pbFedTaxObj.FedSSRate + pbFedTaxObj.FedMCRate

                    AvailableWH = Math.Round((MAMaxWg - empTaxes.Item(fedSS_MCIndex).YearToDateEarnings) * FICARate, 2, MidpointRounding.AwayFromZero)
                    AvailableWH = Math.Min(TotFedSS_MC, AvailableWH)
                    ' Strictly less means the remaining wage base, not this period's FICA,
                    ' limited the credit.
                    If AvailableWH < TotFedSS_MC Then
                        CalcLine = String.Format("FICA credit based on remaining available wages of {0:C} at {1:F}% is {2:C}", MAMaxWg - empTaxes.Item(fedSS_MCIndex).YearToDateEarnings, FICARate * 100, AvailableWH)
                    Else
                        AvailableWH = TotFedSS_MC

                        If AvailableWH > 2000D Then
                            AvailableWH = 2000D
                            CalcLine = String.Format("FICA credit is maximum of {0:C}", AvailableWH)
                        Else
                            CalcLine = String.Format("FICA credit is current FICA taxes of {0:C}", AvailableWH)
                        End If
                    End If

                    .CalcDesc.Add(CalcLine)
                Else
                    CalcLine = String.Format("Y-T-D wages of {0:C} exceed {1:C}, FICA credit is $0.00", .YearToDateEarnings, MAMaxWg)
                    .CalcDesc.Add(CalcLine)
                End If
            End If
        End With

        ' With no credit, taxable earnings are left unchanged and no reduction line is
        ' written.
        If AvailableWH > 0 Then
            With TheTax
                ' With a factor of 1 the de-annualize and re-annualize steps would show
                ' identical amounts, so their lines are left out.
                If mPayPeriodMgr.AnnualizationFactor <> 1D Then
                    OldWages = .TaxableEarnings
                    .TaxableEarnings = DeAnnualize(.TaxableEarnings)
                    CalcLine = String.Format("{0:C} de-annualized is {1:C}", OldWages, .TaxableEarnings)
                    .CalcDesc.Add(CalcLine)
                End If

                OldWages = .TaxableEarnings
                .TaxableEarnings -= AvailableWH
                CalcLine = String.Format("{0:C} reduced by FICA credit of {1:C} is {2:C}", OldWages, AvailableWH, .TaxableEarnings)
                .CalcDesc.Add(CalcLine)

                If mPayPeriodMgr.AnnualizationFactor <> 1D Then
                    OldWages = .TaxableEarnings
                    .TaxableEarnings = Annualize(.TaxableEarnings)
                    CalcLine = String.Format("{0:C} re-annualized is {1:C}", OldWages, .TaxableEarnings)
                    .CalcDesc.Add(CalcLine)
                End If
            End With
        End If


        ' This is stored in analyze table - and aggregated with the rest
        ' All we need do is create the descriptions that describe the tax -
        '   description should come from the tax object - all we do is add 
        '   to the tax object the values and what was done to each value

    End Sub

#End Region

#Region " StandardExemption "

    ' This function is called by alteviaTax.CalcTax
    ' this event should affect the alteviaTax.TaxableEarnings 

    ' Any checking for errors that this code may generate should be done in the 
    '   alteviaTax.CalcTax function

    Protected Overrides Sub StandardExemption(ByVal TheTax As alteviaTax)

        With TheTax
            ' The status is looked up through MaritalIndex and SelectedStatus rather than a
            ' fixed prompt index.
            Dim status As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)

            Dim AmtToExemptFromWages As Double = MAStdDed

            ' The Exemptions subtype value is used as the index into PromptValues, so it must
            ' match that prompt's position.
            Dim numExemps As Double = CDbl(.PromptValues(pbPromptSubType.Exemptions))
            ' With zero exemptions the 3,400 is dropped, but head-of-household still adds
            ' 2,400. That gives 5,800 for H with exemptions, 2,400 for H without, 3,400 for S
            ' or M with exemptions, and 0 otherwise.
            If numExemps = 0.0 Then
                AmtToExemptFromWages = 0.0
            End If

            If status.Code = "H" Then
                AmtToExemptFromWages += MAHeadDed
            End If

            .TaxableEarnings -= AmtToExemptFromWages
        End With
    End Sub

#End Region

#Region " StandardExemptionDesc - tax descriptions "
    ' this is called by alteviaTax.CalcTaxDesc
    ' this event will affect CalcDesc

    Protected Overrides Sub StandardExemptionDesc(ByVal TheTax As alteviaTax)

        Dim CalcLine As String = ""
        Dim OldWages As Double
        Dim AmtToExemptFromWages As Double

        With TheTax
            Dim status As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            AmtToExemptFromWages = MAStdDed

            Dim numExemps As Double = CDbl(.PromptValues(pbPromptSubType.Exemptions))
            If numExemps > 0.0 Then
                If status.Code = "H" Then
                    AmtToExemptFromWages += MAHeadDed
                    CalcLine = String.Format("Standard Exemption for HofH and claiming 1 or more exemptions is {0:C}", AmtToExemptFromWages)
                Else
                    CalcLine = String.Format("Standard Exemption when claiming 1 or more exemptions is {0:C}", AmtToExemptFromWages)
                End If
                .CalcDesc.Add(CalcLine)

            Else
                If status.Code = "H" Then
                    AmtToExemptFromWages = MAHeadDed
                    CalcLine = String.Format("Standard Exemption for HofH and claiming 0 exemptions is {0:C}", AmtToExemptFromWages)
                Else
                    AmtToExemptFromWages = 0.0
                    CalcLine = String.Format("Standard Exemption when claiming 0 exemptions is {0:C}", AmtToExemptFromWages)
                End If
                .CalcDesc.Add(CalcLine)
            End If

            If AmtToExemptFromWages > 0 Then
                OldWages = .TaxableEarnings
                .TaxableEarnings -= AmtToExemptFromWages
                CalcLine = String.Format("{0:C} reduced by Standard Exemption of {1:C} is {2:C}", OldWages, AmtToExemptFromWages, .TaxableEarnings)
                .CalcDesc.Add(CalcLine)
            End If

        End With

    End Sub

#End Region

#Region " Check Low Income "

    ''' <summary>
    ''' This is compared with annualized gross wages, not with taxable earnings after the FICA
    ''' credit and exemptions.
    ''' </summary>
    Private Const mLowIncomeExemption As Double = 8000.0

    Protected Overrides Sub CheckLowIncomeExemption(ByVal TheTax As alteviaTax)
        '' this rule is for all statuses

        ' first see if we get subject wages; if no wages then no need to check further
        ' 2011 exclusion amount is $8000
        Dim GrossWages As Double = 0.0

        With TheTax

            ' No tax means nothing to exempt. The flag and message are cleared so a value from
            ' an earlier calculation is not reported.
            If .Tax = 0.0 Then
                mAmtBelowExemption = False
                mAmtBelowExemptionMsg = ""
                Exit Sub
            End If

            ' Abs makes the test independent of the sign in which total earnings are reported.
            GrossWages = Math.Abs(mEarningsWrapper.GetTotalEarnings(mTaxObjId))
            ' Amounts excluded under pbExclude.WithHolding, the same code set on the W/H
            ' description, are removed from gross before the test.
            GrossWages -= Math.Abs(mEarningsWrapper.GetExcludedAmt(mTaxObjId, pbExclude.WithHolding))

            ' The low-income limit is annual, so per-period gross is annualized first. Gross
            ' equal to 8,000 still counts as below the limit because the test is strictly
            ' greater.
            GrossWages = Annualize(GrossWages)
            If GrossWages > mLowIncomeExemption Then
                mAmtBelowExemption = False
                mAmtBelowExemptionMsg = ""
                Exit Sub
            End If

            mAmtBelowExemption = True
            ' The flag is set either way, but the tax is zeroed only when
            ' ApplyLowIncomeExemption is on. Otherwise the message only warns that the tax may
            ' be zero.
            If ApplyLowIncomeExemption = True Then
                .Tax = 0.0
                mAmtBelowExemptionMsg = String.Format("Earnings below MA low income exclusion of {0:C}; tax is $0.00", mLowIncomeExemption)
            Else
                mAmtBelowExemptionMsg = String.Format("Earnings below MA low income exclusionof {0:C}; tax may be $0.00", mLowIncomeExemption)
            End If

        End With
    End Sub

    Protected Overrides Sub CheckLowIncomeExemptionDesc(ByVal TheTax As alteviaTax)

        CheckLowIncomeExemption(TheTax)

        ' rule is 2010:  no deduction if gross under $8400
        ' rule is 2011:  no deduction if gross under $8000
        '   Note earlier rules for Single,Married and HofH, no special E status
        '      exclusion amounts:  $6300 (8/1/07 - 12/31/08)  & $6800 (starting 1/1/09)

        If mAmtBelowExemption = True Then
            TheTax.CalcDesc.Add(mAmtBelowExemptionMsg)
        End If

    End Sub

#End Region


End Class 'alteviaMA1201
