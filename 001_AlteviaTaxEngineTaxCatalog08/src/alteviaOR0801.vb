' Builds the Oregon tax setup and adjusts the inherited withholding calculation. A shared
' constructor fills the shared fields once with the withholding and Workers Benefit Fund
' descriptions, tables, pick list and prompts. Each instance constructor copies those fields into
' the base class before calling InitEmpTaxes and InitEmperTaxes. StandardExemption subtracts the
' pick-list value for the chosen status, OtherPreTaxCredit subtracts a prorated, annualized and
' capped federal credit, and TaxCalc swaps to the married table for a single filer with more than
' two exemptions. Each of these has a Desc twin that repeats the same arithmetic while adding
' explanation lines to CalcDesc, so the two must be changed together.
Option Compare Text

#Region "Option statements"

Option Explicit On
Option Strict On

#End Region

#Region "Imports statements"

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

#End Region

Public NotInheritable Class alteviaOR0801
    Inherits alteviaTaxObject


#Region "Class member variables..."

    ''' <summary>
    ''' These shared fields have the same names as base-class members and so shadow them here:
    ''' unqualified names in this class, such as mTaxObjName in CalcEmployeeOtherTaxDesc, read these
    ''' shared values. Init fills them, and the instance constructor passes them on through MyBase.
    ''' </summary>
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
    ''' mStdAllow becomes the AssocValue of the Exemptions prompt. mFedMaxCredit caps the annualized
    ''' federal credit. mStdExempt is the value of the Single pick-list entry.
    ''' </summary>
    Private Const mStdAllow As Double = 169
    Private Const mFedMaxCredit As Double = 5600
    Private Const mStdExempt As Double = 1825


#End Region

#Region "Class constructors..."

    ''' <summary>
    ''' Runs Init once for the type, before any instance constructor copies the shared fields.
    ''' </summary>
    Shared Sub New()
        Init()

    End Sub

    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.pbTrOregon
        mTaxObjName = "Oregon"
        mEffectiveDate = DateChange.ChangeDate("1-1-2008")
        mImplementationDate = DateChange.ChangeDate("1-1-2008")

        mDeftSupRate = 0.09
        mBonusRate = 0.09
        mBonusRateTip = ""
        mFedTaxAmtsNeeded = True

        '************************************************************************
        InitWH()
        InitOtherTaxes()

    End Sub

    Private Shared Sub InitWH()

        Dim TheTaxDef As New alteviaTaxDefinition
        Dim ThePrompt As alteviaPrompt
        Dim TheStatusPrompt As alteviaPrompt
        Dim ThePickList As alteviaPickList
        Dim TheTaxBracket As alteviaTaxBracket
        Dim TheTaxTable As alteviaTaxTable

        ' This is a bracket-table tax. Its tables are keyed by the status codes "S" and "M", which
        ' match the pick-list codes below. No table is added for "L" or "X".
        TheTaxDef.TaxRateType = pbTaxRateType.pbTrtBraketTaxTable
        TheTaxDef.Name = "W/H"
        TheTaxDef.ReqWholeDollarRound = False
        TheTaxDef.DeftRate = mDeftSupRate
        TheTaxDef.PreTaxRec = New alteviaPreTaxRecognizer(True)


        TheTaxTable = TheTaxDef.TaxTables.Add("S")

        With TheTaxTable
            ' Brackets are added from the largest first value down to a final bracket that starts
            ' at zero.
            TheTaxBracket = .Add(7150, 444, 0.09)
            TheTaxBracket = .Add(2850, 143, 0.07)
            TheTaxBracket = .Add(0, 0, 0.05)
        End With

        TheTaxTable = TheTaxDef.TaxTables.Add("M")
        With TheTaxTable
            TheTaxBracket = .Add(14300, 887, 0.09)
            TheTaxBracket = .Add(5700, 285, 0.07)
            TheTaxBracket = .Add(0, 0, 0.05)
        End With

        Dim TheTaxDesc As New alteviaTaxDescription()

        TheTaxDesc.ExcludeCode = pbExclude.pbExcWH
        TheTaxDesc.ShortName = "W/H"
        mEmpTaxDecs.Add(TheTaxDesc)
        TheTaxDesc.LongName = "Withholding Tax"
        TheTaxDesc.TaxDefinitions = New alteviaTaxDefinitions
        TheTaxDesc.TaxType = pbTaxType.pbTtWh
        TheTaxDesc.TaxDefinitions.Add(TheTaxDef)

        '*******************************************************************
        ThePickList = New alteviaPickList()
        With ThePickList
            .Add("S", "Single", mStdExempt, "S")
            .Add("M", "Married", 3650, "M")
            .Add("L", "L-Flat %")
            .Add("X", "Exempt")

        End With

        '*************************************************************************
        TheStatusPrompt = New alteviaPrompt()
        With TheStatusPrompt
            .PickList = ThePickList
            .Desc = "Status"
            .Type = pbPromptType.pbPttStatus
            .ValueType = pbPromptValueType.pbPvtString
            .DeftValue = "M"

        End With

        TheTaxDesc.UIPrompts.Add(TheStatusPrompt)

        ' The calculation methods in this class read PromptValues(1) as the exemption count. This
        ' is the second prompt added, after Status.
        ThePrompt = New alteviaPrompt
        With ThePrompt
            .Desc = "Exemptions"
            .Type = pbPromptType.pbPttExemption
            .SubType = pbPromptSubType.pbStStd
            .ValueType = pbPromptValueType.pbPvtNumber
            .DeftValue = 0
            .AssocValue = mStdAllow
            .PromptWhen = pbPromptWhen.pbPwSomeStatus

            ' Tied to the Status prompt with the codes X and L, the two pick-list entries that
            ' have no tax table.
            .DependentsOnPrompt = CType(TheStatusPrompt, IPrompt)
            .DependentsOnValuesArray = New System.Collections.ArrayList(2)
            .DependentsOnValuesArray.Add("X")
            .DependentsOnValuesArray.Add("L")


        End With

        TheTaxDesc.UIPrompts.Add(ThePrompt)

        ThePrompt = New alteviaPrompt()
        With ThePrompt
            .Desc = "Flat %"
            .Type = pbPromptType.pbPttOverrideRate
            .ValueType = pbPromptValueType.pbPvtRate
            ' The override rate defaults to the same 0.09 used for DeftRate, the supplemental rate
            ' and the bonus rate.
            .DeftValue = mDeftSupRate
            .PromptWhen = pbPromptWhen.pbPwBaseStatus
            .DependentsOnPrompt = CType(TheStatusPrompt, IPrompt)
            .DependentsOnValuesArray = New System.Collections.ArrayList(1)
            .DependentsOnValuesArray.Add("L")

        End With


        TheTaxDesc.UIPrompts.Add(ThePrompt)

        ThePrompt = New alteviaPrompt
        With ThePrompt
            .Desc = "Added W/H"
            .Type = pbPromptType.pbPttAddedWH
            .ValueType = pbPromptValueType.pbPvtDollars
            .DeftValue = 0
        End With
        TheTaxDesc.UIPrompts.Add(ThePrompt)

    End Sub

    ''' <summary>
    ''' Adds the Workers Benefit Fund description to the employee list. Its amount comes from
    ''' CalcEmployeeOtherTax as hours times rate, not from its single zero bracket.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()
        Dim TheTaxDef As alteviaTaxDefinition
        Dim TheTaxDesc As alteviaTaxDescription
        Dim ThePrompt As alteviaPrompt
        Dim TheTaxTable As alteviaTaxTable

        '*************Workers Benefit Fund************************
        TheTaxDef = New alteviaTaxDefinition
        TheTaxDef.Name = "WBF"
        ' Starts from a recognizer constructed with False and switches on only
        ' pbPttEmpPretaxOther.
        TheTaxDef.PreTaxRec = New alteviaPreTaxRecognizer(False)
        TheTaxDef.PreTaxRec.RecognizePlan(pbPreTaxType.pbPttEmpPretaxOther) = True
        TheTaxDef.TaxRateType = pbTaxRateType.pbTrtOtherRate
        TheTaxTable = TheTaxDef.TaxTables.Add("")
        TheTaxTable.Add(0, 0, 0)

        TheTaxDesc = New alteviaTaxDescription
        TheTaxDesc.ExcludeCode = pbExclude.pbExcSUI
        TheTaxDesc.ShortName = "WBF"
        TheTaxDesc.LongName = "Workers Benefit Fund"
        TheTaxDesc.TaxDefinitions = New alteviaTaxDefinitions()
        TheTaxDesc.TaxDefinitions.Add(TheTaxDef)
        TheTaxDesc.TaxType = pbTaxType.pbTtSui

        mEmpTaxDecs.Add(TheTaxDesc)


        '*************************************************************
        ThePrompt = New alteviaPrompt()
        With ThePrompt
            .Desc = "WBF Hours"
            .Type = pbPromptType.pbPttHoures
            .ValueType = pbPromptValueType.pbPvtHours
            .DeftValue = 0
        End With

        TheTaxDesc.UIPrompts.Add(ThePrompt)

        '*************************************************************************
        ThePrompt = New alteviaPrompt()
        With ThePrompt
            .Desc = "WBF Rate"
            .Type = pbPromptType.pbPttOtherRate
            .ValueType = pbPromptValueType.pbPvtRate
            .DeftValue = 0
        End With

        TheTaxDesc.UIPrompts.Add(ThePrompt)


    End Sub

    ''' <summary>
    ''' The shared values are copied into the base fields before InitEmpTaxes and InitEmperTaxes
    ''' run. In this file nothing is added to mEmperTaxDecs, so it passes an empty collection.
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

        InitEmpTaxes()
        InitEmperTaxes()


    End Sub

#End Region

    ''' <summary>
    ''' Computes WBF as hours times rate, rounded to cents with midpoint values rounded away from
    ''' zero. For example, 40 hours at 0.022 gives 0.88. When mDescCalc is set, the Desc version
    ''' does the work instead, so both paths produce the same Tax.
    ''' </summary>
    Protected Overrides Sub CalcEmployeeOtherTax(ByVal TheTax As alteviaTax)

        If mDescCalc = True Then
            CalcEmployeeOtherTaxDesc(TheTax)
            Return

        End If

        With TheTax
            Dim mHoures As Double
            Dim mRate As Double

            ' CalcDesc is cleared even when the tax is locked. A locked tax keeps its existing Tax
            ' value.
            .CalcDesc.Clear()

            ' check if taxe is locked!!!
            If .Locked Then Exit Sub

            mHoures = CType(.PromptValues(0), Double)
            mRate = CType(.PromptValues(1), Double)

            .Tax = Math.Round(mHoures * mRate, 2, MidpointRounding.AwayFromZero)

        End With
    End Sub

    ''' <summary>
    ''' Uses the same arithmetic as CalcEmployeeOtherTax and adds readable lines. It always starts
    ''' with "Oregon: " plus the long name. A locked tax reports its fixed amount and stops.
    ''' </summary>
    Protected Overrides Sub CalcEmployeeOtherTaxDesc(ByVal TheTax As alteviaTax)
        Dim TaxDesc As String = ""
        Dim mHoures As Double
        Dim mRate As Double

        With TheTax


            .CalcDesc.Clear()
            TaxDesc = mTaxObjName & ": " & .TaxDescription.LongName
            .CalcDesc.Add(TaxDesc)

            ' check if taxe is locked!!!
            If .Locked Then
                TaxDesc = String.Format("Tax is locked at {0:C}", .Tax)
                .CalcDesc.Add(TaxDesc)
                Return
            End If

            mHoures = CType(.PromptValues(0), Double)
            mRate = CType(.PromptValues(1), Double)

            .Tax = Math.Round(mHoures * mRate, 2, MidpointRounding.AwayFromZero)

            If .Tax <> 0 Then
                ' The rate is shown in cents, so 0.022 prints as 2.2. A zero result adds no line.
                TaxDesc = String.Format("WBF of {0} hours at {1} cents per hour is {2:C}", mHoures.ToString, (mRate * 100).ToString, .Tax)
                .CalcDesc.Add(TaxDesc)
            End If

        End With

    End Sub

    '-----pre tax-----


    Protected Overrides Sub StandardExemption(ByVal TheTax As alteviaTax)

        Dim StdExempt As Double = mStdExempt
        Dim TheTD As alteviaTaxDescription
        Dim TheValue As alteviaCodeDescPair
        Dim NumOfExempt As Double


        With TheTax
            TheTD = .TaxDescription
            TheValue = TheTD.UIPrompts.Item(TheTD.MaritalIndex).PickList.Item(.SelectedStatus)
            NumOfExempt = CType(.PromptValues(1), Double)

            ' Option Compare Text makes this comparison case-insensitive, so "s" also matches.
            ' "And" evaluates both sides.
            If .SelectedStatus = "S" And NumOfExempt > 2 Then
                TheValue = TheTD.UIPrompts.Item(TheTD.MaritalIndex).PickList.Item("M")
            Else
                TheValue = TheTD.UIPrompts.Item(TheTD.MaritalIndex).PickList.Item(.SelectedStatus)
            End If
            .TaxableEarnings -= TheValue.Value

        End With
    End Sub

    ''' <summary>
    ''' Matches StandardExemption but also logs each step. Skipping a zero pick-list value gives the
    ''' same TaxableEarnings, because subtracting zero changes nothing.
    ''' </summary>
    Protected Overrides Sub StandardExemptionDesc(ByVal TheTax As alteviaTax)
        Dim NumOfExempt As Double
        Dim StdExempt As Double = mStdExempt
        Dim TheTD As alteviaTaxDescription
        Dim TheValue As alteviaCodeDescPair
        Dim PreTaxEarnings As Double
        Dim TaxDesc As String


        With TheTax
            TheTD = .TaxDescription
            TheValue = TheTD.UIPrompts.Item(TheTD.MaritalIndex).PickList.Item(.SelectedStatus)
            NumOfExempt = CType(.PromptValues(1), Double)

            If .SelectedStatus = "S" And NumOfExempt > 2 Then
                ' Holds the single amount only so the message can show the old and new deduction.
                StdExempt = TheValue.Value
                TheValue = TheTD.UIPrompts.Item(TheTD.MaritalIndex).PickList.Item("M")
                TaxDesc = String.Format("Single claiming more then 2 exemptions, changing standard deduction from {0:C} to {1:C}", StdExempt, TheValue.Value)
                .CalcDesc.Add(TaxDesc)

            Else
                TheValue = TheTD.UIPrompts.Item(TheTD.MaritalIndex).PickList.Item(.SelectedStatus)
            End If

            If TheValue.Value <> 0 Then
                PreTaxEarnings = .TaxableEarnings
                .TaxableEarnings -= TheValue.Value

                TaxDesc = String.Format("{0:N2} reduced by standard deduction of {1:N2} is {2:C}", PreTaxEarnings, TheValue.Value, .TaxableEarnings)
                .CalcDesc.Add(TaxDesc)

            End If

        End With
    End Sub

    ''' <summary>
    ''' Subtracts a federal withholding credit. The first EmployeeTaxes entry of the federal object
    ''' is taken as a positive amount and scaled by this state's earnings over federal earnings,
    ''' which stays 1 when the federal total is zero. The result is then annualized and capped at
    ''' mFedMaxCredit. For example, federal tax of 600 with 3000 of 4000 earnings here gives 450
    ''' before annualizing.
    ''' </summary>
    Protected Overrides Sub OtherPreTaxCredit(ByVal TheTax As alteviaTax)

        Dim TotalEarnings As Double
        Dim FederalEarnings As Double
        Dim ProrateEarnings As Double
        Dim FederalTax As Double

        With TheTax
            ' Despite the variable names, TotalEarnings holds the federal total and
            ' FederalEarnings holds this state's earnings.
            TotalEarnings = Me.mEarningsWrapper.GetTotalEarnings(pbTaxObjId.pbTrFeds)
            FederalEarnings = Me.mEarningsWrapper.GetTotalEarnings(mTaxObjId)
            ProrateEarnings = 1
            If TotalEarnings <> 0 Then ProrateEarnings = FederalEarnings / TotalEarnings

            FederalTax = Me.mFedTaxObj.EmployeeTaxes(0).Tax
            If FederalTax < 0 Then FederalTax = -1 * FederalTax

            FederalTax = Annualize((FederalTax * ProrateEarnings))

            If FederalTax > mFedMaxCredit Then _
               FederalTax = mFedMaxCredit

            .TaxableEarnings -= FederalTax

        End With

    End Sub

    ''' <summary>
    ''' Repeats OtherPreTaxCredit with explanations. It returns early on zero federal tax, which
    ''' matches the other method's effect of subtracting nothing.
    ''' </summary>
    Protected Overrides Sub OtherPreTaxCreditDesc(ByVal TheTax As alteviaTax)
        Dim TaxDesc As String = ""
        Dim TotalEarnings As Double
        Dim FederalEarnings As Double
        Dim EarningRate As Double
        Dim FederalTax As Double
        Dim ProrateCredit As Double

        With TheTax
            TotalEarnings = Me.mEarningsWrapper.GetTotalEarnings(pbTaxObjId.pbTrFeds)
            FederalEarnings = Me.mEarningsWrapper.GetTotalEarnings(mTaxObjId)
            EarningRate = 1
            If TotalEarnings <> 0 Then EarningRate = FederalEarnings / TotalEarnings

            FederalTax = Me.mFedTaxObj.EmployeeTaxes(0).Tax
            If FederalTax = 0 Then Exit Sub
            If FederalTax < 0 Then FederalTax = -1 * FederalTax

            ' This cent-rounded figure is used only in messages. Annualize below receives the
            ' unrounded product.
            ProrateCredit = Math.Round(FederalTax * EarningRate, 2, MidpointRounding.AwayFromZero)
            'Prorated (78.5 %) of Federal W/H of $400 is $ 314
            If EarningRate <> 1 Then
                TaxDesc = String.Format("Prorated ({0:F}%) of Federal W/H of {1:C} is {2:C}", EarningRate * 100, FederalTax, ProrateCredit)
                .CalcDesc.Add(TaxDesc)
            End If

            FederalTax = Annualize(FederalTax * EarningRate)

            If FederalTax > mFedMaxCredit Then
                TaxDesc = String.Format("Annualized Federal W/H reduced to maximum of {0:C}", mFedMaxCredit)
                FederalTax = mFedMaxCredit
            Else
                TaxDesc = String.Format("Federal witholding of {0:C} annualized is {1:C}", ProrateCredit, FederalTax)
            End If
            .CalcDesc.Add(TaxDesc)


            ' ProrateCredit is reused here to hold the earnings before subtraction, for the
            ' message.
            ProrateCredit = .TaxableEarnings
            .TaxableEarnings -= FederalTax
            TaxDesc = String.Format("{0:C} reduced by {1:C} is {2:C}", ProrateCredit, FederalTax, .TaxableEarnings)
            .CalcDesc.Add(TaxDesc)

        End With
    End Sub

    ''' <summary>
    ''' A single filer with more than two exemptions is switched to "M" only for the base
    ''' calculation, so the married table is used. Status is set back to "S" afterwards so later
    ''' steps and displays see the status the user picked.
    ''' </summary>
    Protected Overrides Sub TaxCalc(ByVal TheTax As alteviaTax)
        Dim NumOfExempt As Double

        With TheTax
            NumOfExempt = CType(.PromptValues(1), Double)

            If .SelectedStatus = "S" And NumOfExempt > 2 Then
                'Even if one claim more then 2 exemption status becomes married(M)
                .SelectedStatus = "M"
                MyBase.TaxCalc(TheTax)
                .SelectedStatus = "S"
            Else
                MyBase.TaxCalc(TheTax)

            End If

        End With

    End Sub

    ''' <summary>
    ''' Matches TaxCalc, and adds the switch message before the base class writes its own lines.
    ''' </summary>
    Protected Overrides Sub TaxCalcDesc(ByVal TheTax As alteviaTax)
        Dim NumOfExempt As Double
        Dim TaxDesc As String

        With TheTax
            NumOfExempt = CType(.PromptValues(1), Double)

            If .SelectedStatus = "S" And NumOfExempt > 2 Then
                'Even if one claim more then 2 exemption status becomes married(M)
                TaxDesc = ""
                TaxDesc = "Single claiming more then 2 exemptions, switch to married tax table"
                .CalcDesc.Add(TaxDesc)
                .SelectedStatus = "M"
                MyBase.TaxCalcDesc(TheTax)
                .SelectedStatus = "S"
            Else
                MyBase.TaxCalcDesc(TheTax)

            End If

        End With

    End Sub

End Class
