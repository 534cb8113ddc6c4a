Option Compare Text
Option Explicit On
Imports Altevia.TaxEngine.pbInterfaces2
Imports System.Runtime.InteropServices

''' <summary>
''' Base class for one jurisdiction's tax object. ClassInterfaceType.None means COM clients reach it
''' only through ITaxObject and ICloneable, with no generated class interface.
''' </summary>
<ClassInterface(ClassInterfaceType.None)> Public Class alteviaTaxObject
    Implements ITaxObject
    Implements ICloneable

    '------------------------------------------------------------------------------------------------
    '   Code levels:
    '       Level 1:    Basic Code
    '       Level 2:    Low Income Exemption added.             August 28, 2012
    '                   Work Flow Enhancement                   September 24, 2012
    '                   Removed Emp & Emper Taxes; I.T.E.F      May 14, 2013
    '       Level 3:    XaVb True Up                            November 27, 2013
    '------------------------------------------------------------------------------------------------

#Region " Constructor "
    ' Concrete tax objects should override the constructor in order to
    ' initialize the employer and employee tax decsriptions
    '******************************************************************************************

    Protected Friend Sub New()
    End Sub

#End Region

#Region " Protected Tax Object variables "
    ' Caution: These variables should be initialized either in
    ' Constructor common to all the thave or in the concrete
    ' "Inherited" constructor
    '****************************************************************
    Protected mTaxObjId As pbTaxObjId
    Protected mTaxObjName As String
    Protected mEffectiveDate As Date
    Protected mImplementationDate As Date

    ' Employer Tobject Forms referece to FIT object
    Protected mFedTaxObj As alteviaTaxObject

#End Region

#Region " Private Tax Object Variables "
    '****************************************************************

    ' Holds tax description, set up and properties for
    ' employee taxes and employer taxes handled by this tax object
    Protected mEmpTaxDecs As alteviaTaxDescriptions
    Protected mEmperTaxDecs As alteviaTaxDescriptions

    ' Employee and employer taxes handled by this tax object
    Protected mEmpTaxes As New alteviaTaxes
    ''' <summary>
    ''' A clone gets its own copies of these two collections.
    ''' </summary>
    Protected mEmperTaxes As New alteviaTaxes

    ' Internal flag to indicate we are calculating descriptions of taxes
    Protected mDescCalc As Boolean
    ' Payroll manager for calculating annualization factor
    Protected mPayPeriodMgr As alteviaPayPeriod
    Protected mTotalEarnings As Double

    ' Low Income Exemption
    ' Properties set in inherited objects
    '=======================================
    Protected mHasLowIncomeExemption As Boolean = False
    ' Is underlined tax currently being at the low income exemption level
    Protected mApplyLowIncomeExemption As Boolean
    ' Is the current amount less than the low income exemption 
    Protected mAmtBelowExemption As Boolean = False
    Protected mAmtBelowExemptionMsg As String = ""

    ''' <summary>
    ''' Copied into the withholding OverRideRate when taxes are initialized.
    ''' </summary>
    Protected mDeftSupRate As Double = 0
    Protected mBonusRate As Double = 0
    Protected mBonusRateTip As String = ""
    Protected mFedTaxAmtsNeeded As Boolean = False

    ' Class needed To get overtime factor from And to flat tax
    Protected mEarningsWrapper As IEarningsWrapper

    ' Used to keep track if we are just demo'ing. Not used
    Protected mIsDemo As Boolean
    ''' <summary>
    ''' Written into the status prompt when mIsDemo is set.
    ''' </summary>
    Protected mDemoStatus As String = "S"

    ' Services
    ' 2nd Demo Services
    Protected mUsesFedW4 As Boolean = False
    Protected mW4Name As String = ""
    Protected mW4Link As String = ""
    Protected mTaxGuideName As String = ""
    Protected mTaxGuideLink As String = ""

#End Region

#Region "Constructor Sub"

    '==================================================
    Protected Overridable Sub InitEmpTaxes()

        Dim EmpTax As alteviaTax
        Dim aTaxDesc As alteviaTaxDescription
        Dim idx As Integer

        ' Builds one alteviaTax per description. It also records the indexes of special prompts
        ' on the shared description objects, which later steps use.
        For Each aTaxDesc In mEmpTaxDecs
            ' Create and add a new tax object to tax collection
            EmpTax = New alteviaTax
            ' Assign corresponding Tax Description
            EmpTax.TaxDescription = aTaxDesc
            ' The whole-dollar flag comes from definition 0 here. ReqWholeDollarRounding reads the
            ' selected definition instead.
            EmpTax.WholeDollarRound = aTaxDesc.TaxDefinitions(0).ReqWholeDollarRound

            ' Load default value into UI control in the alteviaTax object
            With aTaxDesc.UIPrompts
                ' Initialize tax name and amounts
                If .Count > 0 Then
                    ' Passes the highest index, Count - 1, not the count.
                    EmpTax.SetValueSize(.Count - 1)
                    For idx = 0 To aTaxDesc.UIPrompts.Count - 1
                        EmpTax.PromptValues(idx) = .Item(idx).DeftValue
                        Select Case .Item(idx).Type
                            Case pbPromptType.pbMaritalStatus
                                ' Remember the index of the marital status prompt
                                aTaxDesc.MaritalIndex = idx
                            Case pbPromptType.pbAddedWh
                                aTaxDesc.AddedWhIndex = idx
                            Case pbPromptType.pbSupRate
                                aTaxDesc.SupIndex = idx
                        End Select
                    Next idx
                End If
            End With

            ' Add the default tax definition, other definition comes from compnay tax
            EmpTax.SelectDefinition(0)

            ' If the tax is the withholding tax set the default rate
            If aTaxDesc.TaxType = pbTaxType.pbWH Then
                ' Withholding taxes start with mDeftSupRate, which is 0 unless a subclass sets it.
                ' That makes code "L" flat-rate withholding 0 until a rate is supplied.
                EmpTax.OverRideRate = mDeftSupRate
            End If
            ' Add the tax object to employee taxes collection 
            mEmpTaxes.Add(EmpTax)
        Next

    End Sub

    '==================================================
    Protected Overridable Sub InitEmperTaxes()

        Dim EmperTax As alteviaTax
        Dim aTaxDesc As alteviaTaxDescription

        ' Employer taxes get no prompt values and no special prompt indexes.
        For Each aTaxDesc In mEmperTaxDecs
            ' Create and add a new tax object to tax collection
            EmperTax = New alteviaTax
            ' Assign corresponding Tax Description
            EmperTax.TaxDescription = aTaxDesc
            EmperTax.WholeDollarRound = aTaxDesc.TaxDefinitions(0).ReqWholeDollarRound

            ' Add the default tax definition, other definition comes from compnay tax
            EmperTax.SelectDefinition(0)

            ' Add the tax object to employer taxes collection 
            mEmperTaxes.Add(EmperTax)

        Next

    End Sub

#End Region

#Region " Public Method "

#Region " Common Tax Methods "
    '=====================================================================================

    Protected Overridable Sub Calculate() Implements ITaxObject.Calculate

        Dim idx As Integer

        ' If this is a demo, get the demo status
        If HasWHTax Then
            ' Demo mode overwrites prompt 0 with mDemoStatus. CalcEmployeeWHTax also writes it at
            ' MaritalIndex.
            If mIsDemo Then mEmpTaxes(0).PromptValues(0) = mDemoStatus
        End If

        ' Calculate employee taxes
        For idx = 0 To mEmpTaxes.Count() - 1
            CalcEmployeeTax(mEmpTaxes(idx))
        Next idx

        ' Calculate employer taxes
        For idx = 0 To mEmperTaxes.Count() - 1
            CalcEmployerTax(mEmperTaxes(idx))
        Next idx

    End Sub

    '==================================================================================
    Protected Overridable Sub CalcEmployeeTax(ByVal TheTax As alteviaTax)

        With TheTax
            ' Each run starts with an empty description.
            .CalcDesc.Clear()

            Select Case .TaxDescription.TaxType
                Case pbTaxType.pbWH
                    If mIsDemo Then
                        ' The demo status is applied only to the withholding tax's status prompt.
                        TheTax.PromptValues(.TaxDescription.MaritalIndex) = mDemoStatus
                    End If
                    CalcEmployeeWHTax(TheTax)

                ' Must be overridden when an AEIC refund tax exists.
                Case pbTaxType.pbAEICRefund
                    CalcEmployeeAeicCredit(TheTax)

                Case pbTaxType.pbSUTA
                    ' An override rate entered in the form has precendence
                    ' Unless the rate is at the max level
                    If .TaxDescription.UIPrompts.Count() > 0 Then

                        ' Only dropdown or text prompts carry a rate that can override the table
                        ' rate.
                        Select Case .TaxDescription.UIPrompts.Item(0).Type
                            Case pbPromptType.pbDropDown, pbPromptType.pbTextBox

                                Dim suiRate As Double = TheTax.PromptValues(0)
                                ' The rate of the last bracket is the comparison point. A prompt
                                ' value equal to it is not treated as an override and OverRideRate
                                ' keeps its current value. Example: a top rate of 0.054 with a
                                ' prompt of 0.054 gives no override.
                                Dim lastIdx As Integer = .SelectedDefinition.TaxTables(0).Count() - 1
                                ' Find out if the user has override the SUI Rate
                                If suiRate <> .SelectedDefinition.TaxTables(0).Item(lastIdx).TaxRate Then
                                    ' User it trying to over ride the calculated rate
                                    .OverRideRate = suiRate
                                End If
                            ' Other prompt types leave OverRideRate unchanged.
                            Case Else
                                ' Do Nothing
                        End Select
                    End If
                    ' SUTA is then calculated like any other tax, using OverRideRate if set.
                    CalcEmployeeOtherTax(TheTax)

                Case pbTaxType.pbLocal
                    ' String.Contains is an ordinal, case-sensitive match and is not affected by
                    ' Option Compare Text, so "none" would not match.
                    If .SelectedDefinition.Name.Contains("None") Then
                        If .Locked = False Then
                            ' A locked local tax keeps its entered amount even for a "None"
                            ' definition.
                            .Tax = 0
                        End If
                        Exit Sub
                    Else
                        ' This assumes the tax has at least one UI prompt.
                        Select Case .TaxDescription.UIPrompts.Item(0).Type
                            ' City: Cleveland
                            Case pbPromptType.pbCheckBox
                                ' An unchecked box means no tax, but a locked amount is left as
                                ' entered.
                                If Not CBool(TheTax.PromptValues(0)) Then
                                    If .Locked = False Then
                                        .Tax = 0
                                    End If
                                    Exit Sub
                                End If
                        End Select

                    End If

                    ' Local Other has a prompt for rates
                    If .SelectedDefinition.Name.Contains("Other") Then
                        Select Case .TaxDescription.UIPrompts.Item(0).Type
                            Case pbPromptType.pbDropDown, pbPromptType.pbTextBox
                                Dim localRate As Double = TheTax.PromptValues(0)
                                ' For "Other" definitions the prompt value replaces the table
                                ' rate.
                                .OverRideRate = localRate
                        End Select
                    End If
                    ' Local taxes go through the general TaxDefCalc routine, not the withholding
                    ' steps.
                    CalcEmployeeLocalTax(TheTax)

                Case Else
                    ' Every employee tax description must be one of the types above, or Calculate
                    ' fails on it.
                    Throw New Exception("Unknown Tax Description Tax Type")

            End Select

        End With
    End Sub

    Protected Overridable Sub CalcEmployeeWHTax(ByVal TheTax As alteviaTax)

        ' Each step has a matching Desc routine that repeats the arithmetic and logs it. A change
        ' to the math must be made in both.
        If mDescCalc Then
            CalcEmployeeWHTaxDesc(TheTax)
            Exit Sub
        End If

        Dim TotEarns As Double
        Dim Neg As Boolean = False

        With TheTax
            ' If the tax amount has been entered it is locked and not re calculted
            If .Locked = True Then
                Exit Sub
            End If

            ' Get the total taxable earnings
            .TaxableEarnings = GetTaxableEarnings(TheTax, .SelectedDefinition, Neg)
            ' With zero taxable earnings the tax is 0, but the added tax and any flat tax below
            ' are still applied.
            If .TaxableEarnings = 0 Then
                .Tax = 0
            Else
                ' We temporarily set TotEarns to TheTax.TaxableEarnings
                '   This makes the rest of this routine legacy
                TotEarns = .TaxableEarnings
                ' SelectedStatus indexes the pick list of the prompt at MaritalIndex. MaritalIndex
                ' is set in InitEmpTaxes only when a pbMaritalStatus prompt exists.
                Dim PickItem As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
                Select Case PickItem.Code
                    ' Code "X" gives 0 before any added tax.
                    Case "X"
                        ' Exempt from taxes
                        .Tax = 0
                    ' Code "L" skips annualization and all the bracket steps.
                    Case "L"
                        ' Over ride with flat $ amount
                        .Tax = .TaxableEarnings * .OverRideRate
                    Case Else
                        Select Case .SelectedDefinition.TaxRateType
                            Case pbTaxRateType.pbStateAddonFederalTax
                                ' This depends on the federal tax object having been calculated
                                ' before this one, because it reads that object's first employee
                                ' tax as it stands now.
                                .Tax = System.Math.Round(.OverRideRate * mFedTaxObj.EmployeeTaxes(0).Tax, 2, MidpointRounding.AwayFromZero)
                                Neg = False
                            Case pbTaxRateType.pbLocalTax7
                                .OverRideRate = .SelectedDefinition.TaxTables(0)(0).TaxRate
                                ' This reads this object's own first employee tax, so that tax
                                ' must already be calculated when this one runs. The order of
                                ' mEmpTaxes and of the loop in Calculate matters.
                                .Tax = System.Math.Round(.OverRideRate * EmployeeTaxes(0).Tax, 2, MidpointRounding.AwayFromZero)
                                Neg = False
                            Case pbTaxRateType.pbBracketTax, pbTaxRateType.pbFlatRate
                                ' The order is fixed: earnings are annualized first, so
                                ' exemptions, allowances, brackets and credits all work on annual
                                ' amounts, and only the final tax is de-annualized. Example with
                                ' factor 26: 1,000 a period is 26,000 a year. With BaseTax 500,
                                ' StartingAmt 20,000 and rate 0.05 the annual tax is 800.00, which
                                ' is 30.77 a period.
                                .TaxableEarnings = Annualize(.TaxableEarnings)
                                OtherPreTaxCredit(TheTax)
                                StandardExemption(TheTax)
                                PreTaxAllowances(TheTax)
                                TaxCalc(TheTax)
                                PostTaxCredits(TheTax)
                                OtherPostTaxAdjustment(TheTax)
                                CheckLowIncomeExemption(TheTax)
                                .Tax = DeAnnualize(.Tax)
                                ' Puts back the per-period taxable earnings, replacing the
                                ' annualized and reduced figure used above.
                                .TaxableEarnings = TotEarns
                            Case Else
                                Throw New Exception("Unknown Tax Rate Type; " & mTaxObjName & "; " & .TaxDescription.LongName)
                        End Select
                End Select
            End If
        End With
        ' if necessary change from negative back to positive
        If Neg Then TheTax.Tax = -1 * TheTax.Tax
        ' Add to the whitholding tax any added tax
        TheTax.Tax += TheTax.AddedTax

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' IF SDU Increase FITW to make up the difference
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '  IF SUI value is less than the calculated SUI withheld  
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If TheTax.TaxDescription.ExcludeCode = pbExclude.pbSILC OrElse
            TheTax.TaxDescription.ExcludeCode = pbExclude.pbSUI Then
            ' Only SILC and SUI exclude codes pick up the flat tax from the earnings wrapper. It
            ' is added before whole-dollar rounding.
            TheTax.AddedFlatTax = mEarningsWrapper.GetFlatTax(mTaxObjId)
            TheTax.Tax += TheTax.AddedFlatTax
        End If

        ' Rond the taxt to the nearest dollar if necessary
        If TheTax.WholeDollarRound Then
            ' Rounding comes last so that added amounts are included. AwayFromZero makes 12.50
            ' become 13 and -12.50 become -13.
            TheTax.Tax = System.Math.Round(TheTax.Tax, 0, MidpointRounding.AwayFromZero)
        End If
    End Sub

    ''' <summary>
    ''' Subclasses override this to apply credits before the exemption.
    ''' </summary>
    Protected Overridable Sub OtherPreTaxCredit(ByVal TheTax As alteviaTax)
        ' None in this class
    End Sub

    Protected Overridable Sub StandardExemption(ByVal TheTax As alteviaTax)

        If mDescCalc Then
            StandardExemptionDesc(TheTax)
            Exit Sub
        End If

        With TheTax
            Dim PickItem As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            ' None of the states that have standard exemption have married in
            ' their title 1 prompt, but some of the states with standard exemption
            ' do not have marrage fiing status.
            ' This fix takes care that problem
            .TaxableEarnings -= PickItem.Value
            If .TaxableEarnings < 0 Then
                .TaxableEarnings = 0
            End If
        End With
    End Sub
    Protected Overridable Sub PreTaxAllowances(ByVal TheTax As alteviaTax)

        If mDescCalc Then
            PreTaxAllowancesDesc(TheTax)
            Exit Sub
        End If

        ' Starts at 1 because prompt 0 is the marital status prompt; MaritalStatuses reads its
        ' pick list from prompt 0.
        Dim idx As Integer = 1
        Dim aPrompt As alteviaPrompt

        ' Run though the prompts to find the number of allowances (dependents
        With TheTax
            While idx < .TaxDescription.UIPrompts.Count()
                aPrompt = .TaxDescription.UIPrompts.Item(idx)

                ' Check if the prompt represents an allowance
                If Not aPrompt.Type = pbPromptType.pbAllowance Then
                    idx += 1
                    Continue While
                End If

                Select Case aPrompt.SubType
                    Case pbPromptSubType.pbAllowanceCount
                        ' Example: 2 allowances x 4,000 = 8,000 taken off annualized earnings. The
                        ' floor at zero applies only after all allowances.
                        .TaxableEarnings -= CDbl(TheTax.PromptValues(idx)) * CDbl(aPrompt.AssocValue)
                    Case pbPromptSubType.pbAllowanceAmount
                        .TaxableEarnings -= CDbl(TheTax.PromptValues(idx))
                    Case pbPromptSubType.pbETC
                        ' Not usable in this version
                    Case pbPromptSubType.pbPersonalExemption
                        ' Will be handled by standard exemption
                    Case Else
                        ' Any allowance subtype not listed here throws, so new subtypes must be
                        ' added both here and in PreTaxAllowancesDesc.
                        Throw New Exception("Unknown Allowance Type")
                End Select
                idx += 1
            End While

            ' The allowances cannot reduce earnings below zero
            If .TaxableEarnings < 0 Then .TaxableEarnings = 0
        End With

    End Sub
    Protected Overridable Sub TaxCalc(ByVal TheTax As alteviaTax)

        If mDescCalc Then
            TaxCalcDesc(TheTax)
            Exit Sub
        End If

        Dim TaxBrac As alteviaTaxBracket
        With TheTax
            Dim PickItem As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            ' The Tag of the filing status item selects the tax table, so each status can have its
            ' own brackets.
            Dim TT As alteviaTaxTable = .SelectedDefinition.TaxTables.Item(PickItem.Tag)
            Select Case .SelectedDefinition.TaxRateType
                Case pbTaxRateType.pbFlatRate
                    ' Tax for flat tax rates are rounded
                    .Tax = System.Math.Round((.TaxableEarnings * TT.Item(0).TaxRate), 2, MidpointRounding.AwayFromZero)
                Case pbTaxRateType.pbBracketTax
                    ' Find the correct level to calculate at
                    TaxBrac = TT.TaxBracket(.TaxableEarnings)
                    ' Tax for states with brackets is also rounded
                    .Tax = System.Math.Round(TaxBrac.BaseTax + ((.TaxableEarnings - TaxBrac.StartingAmt) * TaxBrac.TaxRate), 2, MidpointRounding.AwayFromZero)
                Case Else
                    ' Only flat and bracket types can reach here from CalcEmployeeWHTax.
                    Throw New Exception("Unknown tax rate type for " & mTaxObjName)
            End Select
        End With

    End Sub
    Protected Overridable Sub PostTaxCredits(ByVal TheTax As alteviaTax)

        If mDescCalc Then
            PostTaxCreditsDesc(TheTax)
            Exit Sub
        End If

        Dim idx As Integer = 1
        Dim aPrompt As alteviaPrompt

        With TheTax
            While idx < .TaxDescription.UIPrompts.Count()
                aPrompt = .TaxDescription.UIPrompts.Item(idx)

                ' Check if the prompt represents an allowance
                If aPrompt.Type <> pbPromptType.pbAllowance Then
                    idx += 1
                    Continue While
                End If

                Select Case aPrompt.SubType
                    ' A VB Case does not fall through, so the empty pbLIFOCredit and pbpctCredit
                    ' cases subtract nothing.
                    Case pbPromptSubType.pbLIFOCredit

                    Case pbPromptSubType.pbpctCredit
                    Case pbPromptSubType.pbRateCredit
                        ' Example: 2 credits x 15.00 = 30.00 taken off the annual tax, which
                        ' cannot go below 0.
                        .Tax -= System.Math.Round(CDbl(TheTax.PromptValues(idx)) * CDbl(aPrompt.AssocValue), 2, MidpointRounding.AwayFromZero)
                        If .Tax < 0 Then .Tax = 0
                    Case pbPromptSubType.pbUnitCredit
                        ' Math.Round with no mode uses banker's rounding: 2.5 becomes 2 and 3.5
                        ' becomes 4.
                        .Tax -= System.Math.Round(CDbl(TheTax.PromptValues(idx)))
                        If .Tax < 0 Then .Tax = 0
                    Case Else
                        Throw New Exception("Unknown Allowance Type")
                End Select
                idx += 1
            End While

        End With

    End Sub
    ''' <summary>
    ''' Subclasses override this to adjust the annual tax after credits.
    ''' </summary>
    Protected Overridable Sub OtherPostTaxAdjustment(ByVal TheTax As alteviaTax)
        ' None In this object
    End Sub

    ''' <summary>
    ''' Subclasses override this to apply a low income exemption before de-annualizing.
    ''' </summary>
    Protected Overridable Sub CheckLowIncomeExemption(ByVal TheTax As alteviaTax)
        ' None In this object
    End Sub

#End Region

#Region " Tax Description "

    Protected Overridable Sub CalcEmployeeWHTaxDesc(ByVal TheTax As alteviaTax)

        Dim LogEntry As String = ""
        Dim Neg As Boolean = False
        Dim NegDesc As String = ""

        With TheTax
            LogEntry = "**" & mTaxObjName & ": " & .SelectedDefinition.Name
            .CalcDesc.Add(LogEntry)
            ' If the tax amount has been entered it is locked and not re calculted
            If .Locked = True Then
                LogEntry = String.Format("Tax is locked at {0:C}", .Tax)
                .CalcDesc.Add(LogEntry)
                Exit Sub
            End If
            ' Get the total taxable earnings
            .TaxableEarnings = GetTaxableEarningsDesc(TheTax, .SelectedDefinition, Neg)
            If .TaxableEarnings = 0 Then
                LogEntry = "Taxable earnings of $0.00; tax is $0.00"
                .CalcDesc.Add(LogEntry)
                .Tax = 0
            Else
                ' We temporarily set nTotalEarnings to TheTax.TaxableEarnings
                '   This makes the rest of this routine legacy
                Dim nTotalEarnings As Double = .TaxableEarnings
                Dim PickItem As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
                Select Case PickItem.Code
                    Case "X"
                        ' Exempt from taxes
                        LogEntry = "Employee is exempt; computed tax is $0.00"
                        .CalcDesc.Add(LogEntry)
                        .Tax = 0
                    Case "L"
                        ' Over ride with flat $ amount
                        .Tax = .TaxableEarnings * .OverRideRate
                        LogEntry = String.Format("Flat rate calculation; {0:F}% of {1:C} is {2:C}", .OverRideRate * 100, .TaxableEarnings, .Tax)
                        .CalcDesc.Add(LogEntry)
                    Case Else
                        Select Case .SelectedDefinition.TaxRateType
                            Case pbTaxRateType.pbStateAddonFederalTax
                                ' Keeps only the header line added above and drops the earnings
                                ' lines, since this tax is based on the federal tax, not on
                                ' earnings.
                                LogEntry = .CalcDesc.Item(0)
                                .CalcDesc.Clear()
                                .CalcDesc.Add(LogEntry)
                                Neg = False
                                Dim fedW4 As Double = mFedTaxObj.EmployeeTaxes(0).Tax
                                .Tax = System.Math.Round(.OverRideRate * fedW4, 2, MidpointRounding.AwayFromZero)
                                LogEntry = String.Format("{0:F}% of Federal W/H of {1:C} is {2:C}", .OverRideRate * 100, fedW4, .Tax)
                                .CalcDesc.Add(LogEntry)
                            Case pbTaxRateType.pbLocalTax7
                                .OverRideRate = .SelectedDefinition.TaxTables(0)(0).TaxRate
                                ' The base is this object's first employee tax, so that tax must
                                ' be calculated before this one.
                                LogEntry = .CalcDesc.Item(0)
                                .CalcDesc.Clear()
                                .CalcDesc.Add(LogEntry)
                                Neg = False
                                ' Employee Taxes(0) should be the state W/H tax object
                                Dim stateW4 As Double = EmployeeTaxes(0).Tax
                                .Tax = System.Math.Round(.OverRideRate * stateW4, 2, MidpointRounding.AwayFromZero)
                                LogEntry = String.Format("{0:F}% of State W/H of {1:C} is {2:C}", .OverRideRate * 100, stateW4, .Tax)
                                .CalcDesc.Add(LogEntry)
                            Case pbTaxRateType.pbBracketTax, pbTaxRateType.pbFlatRate
                                Dim preAnnualEarnings As Double = .TaxableEarnings
                                .TaxableEarnings = Annualize(.TaxableEarnings)
                                ' With a factor of 1 the annualized amount equals the input, so
                                ' nothing is logged.
                                If mPayPeriodMgr.AnnualizationFactor <> 1 Then
                                    LogEntry = String.Format("{0:C} annualized is {1:C}", preAnnualEarnings, .TaxableEarnings)
                                    .CalcDesc.Add(LogEntry)
                                End If
                                OtherPreTaxCreditDesc(TheTax)
                                StandardExemptionDesc(TheTax)
                                PreTaxAllowancesDesc(TheTax)
                                TaxCalcDesc(TheTax)
                                PostTaxCreditsDesc(TheTax)
                                OtherPostTaxAdjustmentDesc(TheTax)
                                CheckLowIncomeExemptionDesc(TheTax)
                                Dim annualTax As Double = .Tax
                                .Tax = DeAnnualize(.Tax)
                                If mPayPeriodMgr.AnnualizationFactor <> 1 Then
                                    LogEntry = String.Format("{0:C} de-annualized is {1:C}", annualTax, .Tax)
                                    .CalcDesc.Add(LogEntry)
                                End If
                                .TaxableEarnings = nTotalEarnings
                            Case Else
                                Throw New Exception("Unknow Tax Rate Type; " & mTaxObjName & "; " & .TaxDescription.LongName)
                        End Select
                End Select
            End If
        End With
        ' if necessary change from negative back to positive
        If Neg Then
            TheTax.Tax = -1 * TheTax.Tax
            LogEntry = String.Format("Reversing sign back; Tax is {0:C}", TheTax.Tax)
            TheTax.CalcDesc.Add(LogEntry)
        End If
        ' Add to the whitholding tax any added tax

        With TheTax

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' IF SDU Increase FITW to make up the difference
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '  IF SUI value is less than the calculated SUI withheld  
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            If .TaxDescription.ExcludeCode = pbExclude.pbSILC OrElse
                .TaxDescription.ExcludeCode = pbExclude.pbSUI Then
                ' Kept so the log line can show the amount before the flat tax.
                Dim lastTax As Double = .Tax
                .AddedFlatTax = mEarningsWrapper.GetFlatTax(mTaxObjId, .CalcDesc)
                .Tax += .AddedFlatTax
                If .AddedFlatTax <> 0 Then
                    LogEntry = String.Format("{0:C} plus separate flat tax of {1:C} is {2:C}", lastTax, .AddedFlatTax, .Tax)
                    .CalcDesc.Add(LogEntry)
                End If
            End If

            ' Added withholding goes in after the sign reversal and flat tax and before
            ' whole-dollar rounding, the same order as CalcEmployeeWHTax.
            Dim lastTaxAmount As Double = .Tax
            If .AddedTax <> 0 Then
                .Tax += .AddedTax
                LogEntry = String.Format("{0:C} plus added W/H of {1:C} is {2:C}", lastTaxAmount, .AddedTax, .Tax)
                .CalcDesc.Add(LogEntry)
            End If

            ' Rond the taxt to the nearest dollar if necessary
            If .WholeDollarRound Then
                .Tax = System.Math.Round(.Tax, 0, MidpointRounding.AwayFromZero)
                LogEntry = String.Format("Whole dollar rounding requested, tax is {0:C}", .Tax)
                .CalcDesc.Add(LogEntry)
            End If
        End With
    End Sub

    Protected Overridable Sub OtherPreTaxCreditDesc(ByVal TheTax As alteviaTax)
    End Sub

    Protected Overridable Sub StandardExemptionDesc(ByVal TheTax As alteviaTax)

        Dim LogEntry As String = ""

        With TheTax
            Dim PickItem As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            ' A zero exemption leaves earnings untouched and writes no log line.
            If PickItem.Value <> 0 Then
                Dim saved As Double = .TaxableEarnings
                .TaxableEarnings -= PickItem.Value
                If .TaxableEarnings < 0 Then
                    .TaxableEarnings = 0
                End If
                LogEntry = String.Format("{0:N2} reduced by standard exemption of {1:N2} is {2:C}", saved, PickItem.Value, .TaxableEarnings)
                .CalcDesc.Add(LogEntry)
            End If
        End With
    End Sub
    Protected Overridable Sub PreTaxAllowancesDesc(ByVal TheTax As alteviaTax)

        Dim LogEntry As String = ""
        Dim idx As Integer = 1
        Dim aPrompt As alteviaPrompt
        Dim saveEarnings As Double
        Dim aValue As Double = 0
        Dim aRate As Double = 0

        ' Run though the prompts to find the number of allowances (dependents
        With TheTax
            While idx < .TaxDescription.UIPrompts.Count()
                aPrompt = .TaxDescription.UIPrompts.Item(idx)

                ' Check if the prompt represents an allowance
                If aPrompt.Type <> pbPromptType.pbAllowance Then
                    idx += 1
                    Continue While
                End If

                saveEarnings = .TaxableEarnings
                Select Case aPrompt.SubType
                    Case pbPromptSubType.pbAllowanceAmount
                        aValue = TheTax.PromptValues(idx)
                        .TaxableEarnings -= aValue
                        If aValue <> 0 Then
                            LogEntry = String.Format("{0:C} reduced by {1:N2}({2}) is {3:C}", saveEarnings, aValue, aPrompt.Desc, .TaxableEarnings)
                            .CalcDesc.Add(LogEntry)
                        End If
                    Case pbPromptSubType.pbAllowanceCount
                        aValue = CDbl(TheTax.PromptValues(idx))
                        aRate = CDbl(aPrompt.AssocValue)
                        .TaxableEarnings -= (aValue * aRate)
                        If aValue <> 0 Then
                            LogEntry = String.Format("{0:C} reduced by {1:N0}({2}={3:N0}) is {4:C}", saveEarnings, aValue, aPrompt.Desc, aRate, .TaxableEarnings)
                            .CalcDesc.Add(LogEntry)
                        End If
                    Case pbPromptSubType.pbETC
                        ' Not usable in this version
                    Case pbPromptSubType.pbPersonalExemption
                        ' Will be handled by standard exemption
                    Case Else
                        Throw New Exception("Unknown Allowance Type")
                End Select
                idx += 1
            End While
            ' The allowances cannot reduce earnings below zero
            If .TaxableEarnings < 0 Then .TaxableEarnings = 0
            ' Earnings are rounded to cents after allowances so the logged figures add up.
            .TaxableEarnings = System.Math.Round(.TaxableEarnings, 2, MidpointRounding.AwayFromZero)

        End With

    End Sub
    Protected Overridable Sub TaxCalcDesc(ByVal TheTax As alteviaTax)
        Dim LogEntry As String = ""
        Dim TaxBrac As alteviaTaxBracket

        With TheTax
            Dim PickItem As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            Dim TTs As alteviaTaxTables = .SelectedDefinition.TaxTables
            Dim TT As alteviaTaxTable = TTs(PickItem.Tag)
            ' The table name is logged only when there is a choice of tables; the status
            ' description is used when the table has no name.
            If .SelectedDefinition.TaxTables.Count > 1 Then
                If String.IsNullOrEmpty(TT.Name) Then
                    LogEntry = PickItem.Desc & " tax table selected"
                Else
                    LogEntry = TT.Name & " tax table selected"
                End If
                .CalcDesc.Add(LogEntry)
            End If

            Select Case .SelectedDefinition.TaxRateType
                Case pbTaxRateType.pbFlatRate
                    ' Tax for flat tax rates are rounded
                    .Tax = System.Math.Round(.TaxableEarnings * TT.Item(0).TaxRate, 2, MidpointRounding.AwayFromZero)
                    LogEntry = String.Format("Tax: {0}% of {1:C} is {2:C}", (TT.Item(0).TaxRate * 100).ToString, .TaxableEarnings, .Tax)
                    .CalcDesc.Add(LogEntry)
                Case pbTaxRateType.pbBracketTax
                    ' Find the correct level to calculate at
                    TaxBrac = TT.TaxBracket(.TaxableEarnings)
                    ' Tax for states with brakets is also rounded
                    .Tax = System.Math.Round(TaxBrac.BaseTax + ((.TaxableEarnings - TaxBrac.StartingAmt) * TaxBrac.TaxRate), 2, MidpointRounding.AwayFromZero)
                    LogEntry = String.Format("Tax: {0:C} plus {1}% of amount over {2:C} is {3:C}", TaxBrac.BaseTax, (TaxBrac.TaxRate * 100).ToString, TaxBrac.StartingAmt, .Tax)
                    .CalcDesc.Add(LogEntry)
                Case Else
                    Throw New Exception("Unknown tax rate type for " & mTaxObjName)
            End Select
        End With

    End Sub

    Protected Overridable Sub PostTaxCreditsDesc(ByVal TheTax As alteviaTax)

        Dim LogEntry As String = ""
        Dim idx As Integer = 1
        Dim aPrompt As alteviaPrompt
        Dim aValue As Double = 0
        Dim aRate As Double = 0

        With TheTax
            While idx < .TaxDescription.UIPrompts.Count()
                aPrompt = .TaxDescription.UIPrompts.Item(idx)

                ' Check if the prompt represents an allowance
                If aPrompt.Type <> pbPromptType.pbAllowance Then
                    idx += 1
                    Continue While
                End If

                Select Case aPrompt.SubType
                    Case pbPromptSubType.pbLIFOCredit

                    Case pbPromptSubType.pbpctCredit
                        ' Not used Yet
                    Case pbPromptSubType.pbRateCredit
                        aValue = TheTax.PromptValues(idx)
                        If aValue <> 0 Then
                            aRate = CDbl(aPrompt.AssocValue)
                            Dim lastTax As Double = .Tax
                            ' Credits floor the tax at 0, so a credit larger than the tax leaves
                            ' 0.
                            .Tax -= (aValue * aRate)
                            If .Tax < 0 Then .Tax = 0
                            LogEntry = String.Format("{0:C} reduced by credit for {1:N}({2}=${3:N2}) is {4:C}", lastTax, aValue, aPrompt.Desc, aRate, .Tax)
                            .CalcDesc.Add(LogEntry)
                        End If
                    Case pbPromptSubType.pbUnitCredit
                        ' Banker's rounding, the same as in PostTaxCredits.
                        aValue = System.Math.Round(CDbl(TheTax.PromptValues(idx)))
                        If aValue <> 0 Then
                            Dim lastTax As Double = .Tax
                            .Tax -= aValue
                            If .Tax < 0 Then .Tax = 0
                            LogEntry = String.Format("{0:C} reduced by credit (for {1}) of {2:C} is {3:C}", lastTax, aPrompt.Desc, aValue, .Tax)
                            .CalcDesc.Add(LogEntry)
                        End If
                    Case Else
                        Throw New Exception("Unknown Allowance Type")
                End Select
                idx += 1
            End While

        End With

    End Sub
    Protected Overridable Sub OtherPostTaxAdjustmentDesc(ByVal TheTax As alteviaTax)
    End Sub

    Protected Overridable Sub CheckLowIncomeExemptionDesc(ByVal TheTax As alteviaTax)
    End Sub

    ''' <summary>
    ''' Any subclass whose descriptions include an AEIC refund must override this, or Calculate
    ''' throws.
    ''' </summary>
    Protected Overridable Sub CalcEmployeeAeicCredit(ByVal TheTax As alteviaTax)
        ' This method will be over ridden in inherded objects that use ACIC
        Throw New Exception("Sub 'CalcEmployeeAeicCredit' was not overriden and you have defined AEIC")
    End Sub
    Protected Overridable Sub CalcEmployeeOtherTax(ByVal TheTax As alteviaTax)

        If mDescCalc Then
            CalcEmployeeOtherTaxDesc(TheTax)
            Exit Sub
        End If

        With TheTax
            ' Any description from an earlier run is cleared; CalcEmployeeTax has already cleared
            ' it once.
            .CalcDesc.Clear()
            ' If the tax amount has been entered it is locked and not re calculted
            If .Locked = True Then
                Exit Sub
            End If
            If .TaxDescription.UIPrompts.Count() > 0 Then
                Select Case .TaxDescription.UIPrompts.Item(0).Type
                    Case pbPromptType.pbCheckBox
                        ' An unchecked apply box means no tax. This is checked after the lock, so
                        ' a locked amount survives.
                        If Not CBool(TheTax.PromptValues(0)) Then
                            .Tax = 0
                            Exit Sub
                        End If
                End Select
            End If
            ' if the selected definition does not pertain to employee (for example
            ' Fringe Benefit on 1042S) do not calculate an employee tax
            If .SelectedDefinition Is Nothing Then
                .Tax = 0
                Exit Sub
            End If

            .Tax = TaxDefCalc(.SelectedDefinition, TheTax)
        End With

    End Sub

    Protected Overridable Sub CalcEmployeeOtherTaxDesc(ByVal TheTax As alteviaTax)
        Dim LogEntry As String = ""

        With TheTax
            .CalcDesc.Clear()
            LogEntry = "**" & mTaxObjName & ": " & .TaxDescription.LongName
            .CalcDesc.Add(LogEntry)
            ' If the tax amount has been entered it is locked and not re calculted
            If .Locked = True Then
                LogEntry = String.Format("Tax is locked at {0:C}", .Tax)
                .CalcDesc.Add(LogEntry)
                Exit Sub
            End If
            If .TaxDescription.UIPrompts.Count() > 0 Then
                Select Case .TaxDescription.UIPrompts.Item(0).Type
                    Case pbPromptType.pbCheckBox
                        If Not CBool(TheTax.PromptValues(0)) Then
                            .Tax = 0
                            LogEntry = "Apply tax set to no. Tax is $0.00"
                            .CalcDesc.Add(LogEntry)
                            Exit Sub
                        End If
                End Select
            End If
            ' if the selected definition does not pertain to employee (for example
            ' Fringe Benefit on 1042S) do not calculate an employee tax
            If .SelectedDefinition Is Nothing Then
                .Tax = 0
                LogEntry = "No selected definition. Tax is $0.00"
                .CalcDesc.Add(LogEntry)
                Exit Sub
            End If

            .Tax = TaxDefCalcDesc(.SelectedDefinition, TheTax)
        End With
    End Sub

    Protected Overridable Sub CalcEmployeeLocalTax(ByVal TheTax As alteviaTax)

        If mDescCalc Then
            CalcEmployeeLocalTaxDesc(TheTax)
            Exit Sub
        End If

        With TheTax
            ' If the tax amount has been entered it is locked and not re calculted
            If .Locked = True Then
                Exit Sub
            End If
            ' if the selected definition does not pertain to employee (for example
            ' Fringe Benefit on 1042S) do not calculate an employee tax
            If .SelectedDefinition Is Nothing Then
                Exit Sub
            End If

            .Tax = TaxDefCalc(.SelectedDefinition, TheTax)

        End With

    End Sub

    Protected Overridable Sub CalcEmployeeLocalTaxDesc(ByVal TheTax As alteviaTax)

        Dim LogEntry As String = ""

        With TheTax
            .CalcDesc.Clear()
            LogEntry = "**" & mTaxObjName & ": " & .TaxDescription.LongName
            .CalcDesc.Add(LogEntry)
            ' If the tax amount has been entered it is locked and not re calculted
            If .Locked = True Then
                LogEntry = String.Format("Tax is locked at {0:C}", .Tax)
                .CalcDesc.Add(LogEntry)
                Exit Sub
            End If
            ' if the selected definition does not pertain to employee (for example
            ' Fringe Benefit on 1042S) do not calculate an employee tax
            If .SelectedDefinition Is Nothing Then
                LogEntry = "No selected definition; Tax is $0.00"
                .CalcDesc.Add(LogEntry)
                .Tax = 0
                Exit Sub
            End If

            .Tax = TaxDefCalcDesc(.SelectedDefinition, TheTax)

        End With

    End Sub

    ''' <summary>
    ''' Employer taxes are not calculated in this class; subclasses that have them override this.
    ''' </summary>
    Protected Overridable Sub CalcEmployerTax(ByVal TheTax As alteviaTax)
        ' Usually there are no employee taxes, but FIT is an exception
    End Sub

#End Region

#Region " General Tax Routines "
    ' General purpose tax calculation routines will be kepts

    Protected Overridable Function TaxDefCalc(ByVal sd As alteviaTaxDefinition, ByVal TheTax As alteviaTax) As Double

        Dim bBackOutEarnings As Boolean
        Dim Earnings As Double
        Dim Tax As Double = 0
        Dim Rate As Double = 0
        Dim TaxBrac As alteviaTaxBracket
        Dim TT As alteviaTaxTable

        ' Taxable Earning
        '   will either be positive or negative (due to negative earnings)
        '   We want to keep this negative value
        Earnings = GetTaxableEarnings(TheTax, sd, bBackOutEarnings)
        With TheTax
            If sd.TaxTables.Count() = 1 Then
                ' There is only one tax table
                ' Use that tax table
                TT = sd.TaxTables(0)
            Else
                ' There are more than one tax table for this definition
                ' Get the tax table that is from this maritial status
                Dim PickItem As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
                TT = sd.TaxTables(PickItem.Tag)
            End If
            Select Case sd.TaxRateType
                Case pbTaxRateType.pbAnnualWithBaseTax
                    Dim StartingAmt As Double = CDbl(TT.Item(0).StartingAmt)
                    Dim BaseTax As Double = TT.Item(0).BaseTax
                    Dim CurrEarned As Double

                    ' GetTaxableEarnings returns the absolute value and sets bBackOutEarnings when
                    ' earnings were negative. So Earnings is positive here, CurrEarned is YTD
                    ' minus this period, and the sign is put back after the Select. Example with
                    ' base 7,000 and rate 0.03: YTD 7,200 less 1,000 gives 6,200, the tax is
                    ' (7,000 - 6,200) x 0.03 = 24.00, and the result returned is -24.00.
                    If bBackOutEarnings Then
                        ' If bBackOutEarnings = True
                        '   Earnings should be a negative value
                        ' When calculating the tax withheld in the past
                        '   at a negative rate for bBackOutEarnings=True,
                        '   the YTD TaxableEarnings INCLUDES the current negative earings
                        '   so the situation will be as follows:
                        '       Current annualized taxable earnings = 
                        '           2000 (YTD taxable earnings minus current negative earnings)
                        '           +
                        '           -1000 (current negative earnings)
                        '       YTD annualized taxable earnings = 
                        '           2000
                        CurrEarned = (.YearToDateEarnings + (Earnings * -1))
                        ' The bracket is looked up even when an override rate replaces its rate.
                        TaxBrac = TT.TaxBracket(CurrEarned)
                        If .OverRideRate <> -1 Then
                            ' Over ride rate was specified
                            Rate = .OverRideRate
                            BaseTax = StartingAmt * Rate
                        Else
                            ' Rate not specified
                            ' Use rate from Tax Table
                            Rate = TaxBrac.TaxRate
                        End If

                        If CurrEarned >= StartingAmt Then
                            ' Current negative earnings still over max wage base
                            Tax = 0
                        ElseIf .YearToDateEarnings > StartingAmt Then
                            ' YTD plus current negative earings now below max wage base
                            Tax = (StartingAmt - CurrEarned) * Rate

                        Else
                            ' Current negative earnings still below
                            Tax = Earnings * Rate
                        End If
                    Else
                        ' If bBackOutEarnings = False
                        '   Earnings should be a postive value
                        ' Current annualized taxable earnings = 
                        '       2000 (YTD taxable earnings plus current negative earnings)
                        ' YTD annualized taxable earnings =
                        '       1000
                        CurrEarned = (.YearToDateEarnings + Earnings)

                        ' With no override, the rate comes from the bracket for YTD earnings, not
                        ' for YTD plus this period.
                        If .OverRideRate <> -1 Then
                            ' Over ride rate was specified
                            Rate = .OverRideRate
                            BaseTax = StartingAmt * Rate
                        Else
                            ' Rate not specified
                            ' Use rate from Tax Table
                            TaxBrac = TT.TaxBracket(.YearToDateEarnings)
                            Rate = TaxBrac.TaxRate
                        End If

                        ' Taxes only the part of this period's earnings that is still under the
                        ' wage base. Example with StartingAmt 7,000 and an override rate of 0.03
                        ' (so BaseTax is 210): YTD 6,500 plus earnings 1,000 gives CurrEarned
                        ' 7,500, and the tax is 210 - 6,500 x 0.03 = 15.00, which is 0.03 on the
                        ' remaining 500.
                        If .YearToDateEarnings >= StartingAmt Then
                            ' YTD earnings over max wage based
                            Tax = 0
                        ElseIf CurrEarned >= StartingAmt Then
                            ' YTD plus earnings now above max wage base
                            Tax = BaseTax - (.YearToDateEarnings * Rate)
                        Else
                            ' All of the current earnings are subject to tax
                            Tax = Earnings * Rate
                        End If
                    End If
                    Tax = System.Math.Round(Tax, 2, MidpointRounding.AwayFromZero)
                    ' No single period can take more than BaseTax. When an override rate is given,
                    ' BaseTax is StartingAmt x Rate, which is the full tax on the wage base.
                    Tax = System.Math.Min(Tax, BaseTax)
                Case pbTaxRateType.pbFlatRate
                    TaxBrac = TT.Item(0)
                    ' Use Over Ride Rate if it is set
                    If .OverRideRate <> -1 Then
                        Rate = .OverRideRate
                    Else
                        Rate = TaxBrac.TaxRate
                    End If
                    ' The override rate (not -1) wins over the table rate.
                    Tax = System.Math.Round(Earnings * Rate, 2, MidpointRounding.AwayFromZero)
                ' The threshold is the StartingAmt of bracket 0. YTD earnings at or below it are
                ' untaxed.
                Case pbTaxRateType.pbAnnualWithMinWage
                    TaxBrac = TT.Item(0)
                    ' Use Over Ride Rate if it is set
                    If .OverRideRate <> -1 Then
                        Rate = .OverRideRate
                    Else
                        Rate = TaxBrac.TaxRate
                    End If
                    Dim currEarned As Double = .YearToDateEarnings + Earnings
                    ' Earnings is made negative here, so the first branch gives a negative rounded
                    ' amount, negates it to positive, and the final sign flip makes it negative
                    ' again. Example with threshold 1,000 and rate 0.01: YTD 1,300 backing out 500
                    ' leaves 800, so the middle branch applies: 0.01 x 300 = 3.00, returned as
                    ' -3.00.
                    If bBackOutEarnings Then
                        Earnings = -1 * Earnings
                        currEarned = .YearToDateEarnings + Earnings
                        ' See if the backing out of earnings put the employee below the min wage
                        ' Tax
                        If currEarned > TT.Item(0).StartingAmt Then
                            ' Employee is still above min wage
                            ' Figure tax at the storting rate
                            Tax = System.Math.Round(Earnings * Rate, 2, MidpointRounding.AwayFromZero)
                            Tax = -1 * Tax
                        ElseIf .YearToDateEarnings >= TT.Item(0).StartingAmt Then
                            ' If the employee is now below the min wage, no tax is withheld
                            ' Earnings below the min wage range should only be taxed at the
                            ' starting rate
                            Tax = Rate * (.YearToDateEarnings - TT.Item(0).StartingAmt)
                        Else
                            ' Previous Pay were below $10.
                            Tax = 0
                        End If
                    Else
                        ' See if the earnings puts the employee above the min wage
                        ' Tax
                        If currEarned > TT.Item(0).StartingAmt Then
                            ' Employee is now above min wage
                            ' Figure tax at the storting rate
                            Dim MinEarns As Double = System.Math.Max(.YearToDateEarnings, TT.Item(0).StartingAmt)
                            currEarned -= MinEarns
                            Tax = System.Math.Round(currEarned * Rate, 2, MidpointRounding.AwayFromZero)
                            Earnings = currEarned
                        Else
                            Tax = 0
                        End If
                    End If
                Case pbTaxRateType.pbAnnualOverOneBracket
                    Dim annualEarnings As Double = Annualize(Earnings)

                    ' Bracket 1 must exist, even when an override rate is used.
                    Dim DefTaxBrac As alteviaTaxBracket = TT.Item(1)
                    Dim minWageBrac As alteviaTaxBracket = TT.Item(0)
                    ' Use Over Ride Rate if it is set
                    If .OverRideRate <> -1 Then
                        ' The override rate replaces the bracket 1 rate only; the cap still comes
                        ' from bracket 0.
                        Rate = .OverRideRate
                    Else
                        Rate = DefTaxBrac.TaxRate
                    End If
                    ' TT must hold at least two brackets. The StartingAmt of bracket 0 caps the
                    ' annual earnings and the default rate comes from bracket 1. Example with cap
                    ' 50,000 and rate 0.02: annual earnings of 60,000 are taxed on 50,000, giving
                    ' 1,000, which is then de-annualized.
                    If annualEarnings >= minWageBrac.StartingAmt Then
                        Tax = minWageBrac.StartingAmt * Rate
                    Else
                        Tax = annualEarnings * Rate
                    End If
                    Tax = DeAnnualize(Tax)
                Case pbTaxRateType.pbMaxTaxFlat
                    ' The tax is a maximum tax in a set range
                    ' EX:  at least 100/mo, but not to exceeded 600
                    ' If the override flat rate is sent it superceeds any tax table
                    If .OverRideRate <> -1 Then
                        Tax = .OverRideRate
                    Else
                        TaxBrac = TT.Item(0)
                        ' The table amount is used as given for each period.
                        Tax = TaxBrac.BaseTax
                    End If
                Case pbTaxRateType.pbMaxTaxFlatMonthly
                    ' The tax is a maximum tax in a set range
                    ' EX:  at least 100/mo, but not to exceeded 600
                    ' If the override flat rate is sent it superceeds any tax table
                    If .OverRideRate <> -1 Then
                        Tax = .OverRideRate
                    Else
                        TaxBrac = TT.Item(0)
                        ' The table amount is annual and is turned into a per-period amount.
                        Tax = TaxBrac.BaseTax
                        Tax = DeAnnualize(Tax)
                    End If
                Case pbTaxRateType.pbBracketTax
                    ' Annualized, taxed by bracket, rounded to cents, then de-annualized, which
                    ' rounds again.
                    Dim annualEarnings As Double = Annualize(Earnings)
                    TaxBrac = TT.TaxBracket(annualEarnings)
                    Tax = System.Math.Round(TaxBrac.BaseTax + ((annualEarnings - TaxBrac.StartingAmt) * TaxBrac.TaxRate), 2, MidpointRounding.AwayFromZero)
                    Tax = DeAnnualize(Tax)
                ' Unknown rate types leave Tax at 0 and do not throw. TaxCalc throws for the same
                ' case.
                Case Else
            End Select

            ' Per-period taxable earnings, or for pbAnnualWithMinWage only the part above the
            ' threshold. This is written before the sign of Tax is restored.
            .TaxableEarnings = Earnings
        End With
        ' If necessary change from negative back to positive
        If bBackOutEarnings Then Tax = -1 * Tax

        ' If there are other definitions add the tax based on them now
        If sd.NestedDefinitions IsNot Nothing Then
            Dim addTax As alteviaTaxDefinition
            ' Nested definitions are evaluated recursively, so their own nested definitions are
            ' included.
            For Each addTax In sd.NestedDefinitions
                Tax += TaxDefCalc(addTax, TheTax)
            Next
        End If
        Return Tax
    End Function
    Protected Overridable Function GetTaxableEarnings(ByVal TheTax As alteviaTax, ByVal SD As alteviaTaxDefinition, ByRef Neg As Boolean) As Double
        '' Gets the taxable earning based on the rule engine.
        Dim TotEarns As Double = mEarningsWrapper.TaxableEarnings(mTaxObjId, TheTax.TaxDescription.ExcludeCode, SD.PreTaxRec)
        ' Callers always get a non-negative amount. The original sign comes back through Neg, and
        ' each caller must reapply it.
        If TotEarns < 0 Then
            Neg = True
            TotEarns = -1 * TotEarns
        Else
            Neg = False
        End If
        Return TotEarns
    End Function

    Protected Overridable Function TaxDefCalcDesc(ByVal sd As alteviaTaxDefinition, ByVal TheTax As alteviaTax) As Double

        Dim LogEntry As String
        Dim FitTax As Double
        Dim bBackOutEarnings As Boolean
        Dim Earnings As Double
        Dim Tax As Double = 0
        Dim Rate As Double = 0
        Dim TaxBrac As alteviaTaxBracket
        Dim TT As alteviaTaxTable

        LogEntry = ""
        With TheTax
            ' The definition name is logged only when the description has more than one
            ' definition, which includes nested ones.
            If .TaxDescription.TaxDefinitions.Count > 1 Then
                LogEntry = String.Format("Calculating tax for: {0}", sd.Name)
                .CalcDesc.Add(LogEntry)
            End If
        End With

        ' Taxable Earning
        '   will either be positive or negative (due to negative earnings)
        '   We want to keep this negative value
        Earnings = GetTaxableEarningsDesc(TheTax, sd, bBackOutEarnings)
        With TheTax
            If sd.TaxTables.Count() = 1 Then
                ' There is only one tax table
                ' Use that tax table
                TT = sd.TaxTables(0)
            Else
                ' There are more than one tax table for this definition
                ' Get the tax table that is from this maritial status
                Dim PickItem As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
                TT = sd.TaxTables(PickItem.Tag)
                If String.IsNullOrEmpty(TT.Name) Then
                    LogEntry = PickItem.Desc & " tax table selected"
                Else
                    LogEntry = TT.Name & " tax table selected"
                End If
                .CalcDesc.Add(LogEntry)
            End If
            Select Case sd.TaxRateType
                Case pbTaxRateType.pbAnnualWithBaseTax
                    Dim StartingAmt As Double = CDbl(TT.Item(0).StartingAmt)
                    Dim BaseTax As Double = TT.Item(0).BaseTax
                    Dim CurrEarned As Double = 0

                    If bBackOutEarnings Then
                        ' If bBackOutEarnings = True
                        '   Earnings should be a negative value
                        ' When calculating the tax withheld in the past
                        '   at a negative rate for bBackOutEarnings=True,
                        '   the YTD TaxableEarnings INCLUDES the current negative earings
                        '   so the situation will be as follows:
                        '       Current annualized taxable earnings = 
                        '           2000 (YTD taxable earnings minus current negative earnings)
                        '           +
                        '           -1000 (current negative earnings)
                        '       YTD annualized taxable earnings = 
                        '           2000
                        CurrEarned = (.YearToDateEarnings + (Earnings * -1))
                        TaxBrac = TT.TaxBracket(CurrEarned)
                        If .OverRideRate <> -1 Then
                            ' Over ride rate was specified
                            Rate = .OverRideRate
                            BaseTax = StartingAmt * Rate
                        Else
                            ' Rate not specified
                            ' Use rate from Tax Table
                            Rate = TaxBrac.TaxRate
                        End If

                        If CurrEarned >= StartingAmt Then
                            ' Current negative earnings still over max wage base
                            Tax = 0
                            LogEntry = String.Format("YTD plus current negative earnings still over max wage base of {0:C}; Tax is $0.00)", StartingAmt)
                            .CalcDesc.Add(LogEntry)
                        ' The Desc version rounds and caps inside each branch, while TaxDefCalc
                        ' does it once after the branches. Both give the same result.
                        ElseIf .YearToDateEarnings > StartingAmt Then
                            ' YTD plus current negative earings now below max wage base
                            Tax = (StartingAmt - CurrEarned) * Rate
                            Tax = System.Math.Round(Tax, 2, MidpointRounding.AwayFromZero)
                            Tax = System.Math.Min(Tax, BaseTax)
                            LogEntry = String.Format("YTD plus negative earnings now below max wage base of {0:C}; Tax is tax on {1:C} minus {2:C}.", StartingAmt, StartingAmt, CurrEarned)
                            .CalcDesc.Add(LogEntry)
                            LogEntry = String.Format("Tax: {0}% of {1:C} is {2:C}", Rate * 100, StartingAmt - CurrEarned, Tax)
                            .CalcDesc.Add(LogEntry)
                        Else
                            ' Current negative earnings still below
                            Tax = Earnings * Rate
                            Tax = System.Math.Round(Tax, 2, MidpointRounding.AwayFromZero)
                            Tax = System.Math.Min(Tax, BaseTax)
                            LogEntry = String.Format("Tax: {0}% of {1:C} is {2:C}", Rate * 100, Earnings, Tax)
                            .CalcDesc.Add(LogEntry)
                        End If
                    Else
                        ' If bBackOutEarnings = False
                        '   Earnings should be a postive value
                        ' Current annualized taxable earnings = 
                        '       2000 (YTD taxable earnings plus current negative earnings)
                        ' YTD annualized taxable earnings =
                        '       1000
                        CurrEarned = (.YearToDateEarnings + Earnings)

                        If .OverRideRate <> -1 Then
                            ' Over ride rate was specified
                            Rate = .OverRideRate
                            BaseTax = StartingAmt * Rate
                        Else
                            ' Rate not specified
                            ' Use rate from Tax Table
                            TaxBrac = TT.TaxBracket(.YearToDateEarnings)
                            Rate = TaxBrac.TaxRate
                        End If

                        If .YearToDateEarnings >= StartingAmt Then
                            ' YTD earnings over max wage based
                            Tax = 0
                            LogEntry = String.Format("YTD earnings over max wage base of {0:C}; Tax is $0.00)", StartingAmt)
                            .CalcDesc.Add(LogEntry)
                        ElseIf CurrEarned >= StartingAmt Then
                            ' YTD plus earnings now above max wage base
                            Tax = BaseTax - (.YearToDateEarnings * Rate)
                            Tax = System.Math.Round(Tax, 2, MidpointRounding.AwayFromZero)
                            Tax = System.Math.Min(Tax, BaseTax)
                            LogEntry = String.Format("YTD plus earnings now above max wage base of {0:C}; Tax: {1}% of ({2:C} minus {3:C}) is {4:C}.", StartingAmt, Rate * 100, StartingAmt, .YearToDateEarnings, Tax)
                            .CalcDesc.Add(LogEntry)
                        Else
                            ' All of the current earnings are subject to tax
                            Tax = Earnings * Rate
                            Tax = System.Math.Round(Tax, 2, MidpointRounding.AwayFromZero)
                            Tax = System.Math.Min(Tax, BaseTax)
                            LogEntry = String.Format("Tax: {0}% of {1:C} is {2:C}", (Rate * 100).ToString, Earnings, Tax)
                            .CalcDesc.Add(LogEntry)
                        End If
                    End If
                Case pbTaxRateType.pbFlatRate
                    TaxBrac = TT.Item(0)
                    ' Use Over Ride Rate if it is set
                    If .OverRideRate <> -1 Then
                        Rate = .OverRideRate
                    Else
                        Rate = TaxBrac.TaxRate
                    End If
                    ' With a zero rate the whole description for this tax is cleared, including
                    ' its header line. The function returns 0 and nested definitions are not
                    ' evaluated.
                    If Rate = 0 Then
                        ' No tax withheld, so no sense in calculating any more tax
                        .CalcDesc.Clear()
                        Exit Function
                    End If
                    Tax = System.Math.Round(Earnings * Rate, 2, MidpointRounding.AwayFromZero)
                    LogEntry = String.Format("Tax: {0}% of {1:C} is {2:C}", (Rate * 100).ToString, Earnings, Tax)
                    .CalcDesc.Add(LogEntry)
                Case pbTaxRateType.pbAnnualWithMinWage
                    TaxBrac = TT.Item(0)
                    ' Use Over Ride Rate if it is set
                    If .OverRideRate <> -1 Then
                        Rate = .OverRideRate
                    Else
                        Rate = TaxBrac.TaxRate
                    End If

                    Dim CurrEarned As Double = .YearToDateEarnings + Earnings
                    If bBackOutEarnings Then
                        Earnings = -1 * Earnings
                        CurrEarned = .YearToDateEarnings + Earnings
                        ' See if the backing out of earnings put the employee below the min wage
                        ' Tax
                        If CurrEarned > TT.Item(0).StartingAmt Then
                            ' Employee is still above min wage
                            ' Figure tax at the storting rate
                            Tax = System.Math.Round(Earnings * Rate, 2, MidpointRounding.AwayFromZero)
                            Tax = -1 * Tax
                            LogEntry = String.Format("YTD earings of {0:C} plus current earnings of {1:C} is over {2:C}.", .YearToDateEarnings, -Earnings, TT.Item(0).StartingAmt)
                            .CalcDesc.Add(LogEntry)
                        ElseIf .YearToDateEarnings >= TT.Item(0).StartingAmt Then
                            ' If the employee is now below the min wage, no tax is withheld
                            ' Earnings below the min wage range should only be taxed at the
                            ' starting rate
                            Dim amount As Double = .YearToDateEarnings - TT.Item(0).StartingAmt
                            Tax = Rate * amount
                            Tax = System.Math.Round(Tax, 2, MidpointRounding.AwayFromZero)
                            LogEntry = String.Format("YTD plus negative earnings now below min wage base of {0:C}; Tax: {1}% of {2:C} is {3:C}", TT.Item(0).StartingAmt, Rate, amount, Tax)
                            .CalcDesc.Add(LogEntry)
                        Else
                            ' Previous Pay were below $10.
                            Tax = 0
                            LogEntry = String.Format("YTD earings of {0:C} plus current earnings of {1:C} not over {2:C}; Tax is $0.00", .YearToDateEarnings, Earnings, TT.Item(0).StartingAmt)
                            .CalcDesc.Add(LogEntry)
                        End If
                    Else
                        ' See if the earnings puts the employee above the min wage
                        ' Tax
                        If CurrEarned > TT.Item(0).StartingAmt Then
                            ' Employee is now above min wage
                            ' Figure tax at the storting rate
                            Dim MinEarns As Double = System.Math.Max(.YearToDateEarnings, TT.Item(0).StartingAmt)
                            CurrEarned -= MinEarns
                            Tax = System.Math.Round(CurrEarned * Rate, 2, MidpointRounding.AwayFromZero)
                            LogEntry = String.Format("YTD earings of {0:C} plus current earnings of {1:C} is over {2:C}.", .YearToDateEarnings, Earnings, TT.Item(0).StartingAmt)
                            .CalcDesc.Add(LogEntry)
                            Earnings = CurrEarned
                            LogEntry = String.Format("Tax: {0}% of {1:C} is {2:C}", (Rate * 100).ToString, Earnings, Tax)
                            .CalcDesc.Add(LogEntry)
                        Else
                            Tax = 0
                            LogEntry = String.Format("YTD earings of {0:C} plus current earnings of {1:C} not over {2:C}; Tax is $0.00", .YearToDateEarnings, Earnings, TT.Item(0).StartingAmt)
                            .CalcDesc.Add(LogEntry)
                        End If
                    End If
                Case pbTaxRateType.pbAnnualOverOneBracket
                    Dim annualEarnings As Double = Annualize(Earnings)

                    Dim DefTaxBrac As alteviaTaxBracket = TT.Item(1)
                    Dim minWageBrac As alteviaTaxBracket = TT.Item(0)
                    ' Use Over Ride Rate if it is set
                    If .OverRideRate <> -1 Then
                        Rate = .OverRideRate
                    Else
                        Rate = DefTaxBrac.TaxRate
                    End If
                    If annualEarnings >= minWageBrac.StartingAmt Then
                        LogEntry = String.Format("Annualized taxable earnings of {0:C} is greater than max wage base of {1:C}", annualEarnings, minWageBrac.StartingAmt)
                        .CalcDesc.Add(LogEntry)
                        annualEarnings = minWageBrac.StartingAmt
                    End If
                    Tax = annualEarnings * Rate
                    LogEntry = String.Format("Tax: {0}% of {1:C} is {2:C}", (Rate * 100).ToString, annualEarnings, Tax)
                    .CalcDesc.Add(LogEntry)
                    FitTax = Tax
                    Tax = DeAnnualize(Tax)
                    ' De-annualizing is logged only when the factor is not 1, because otherwise
                    ' the amounts are equal.
                    If mPayPeriodMgr.AnnualizationFactor <> 1 Then
                        LogEntry = String.Format("{0:C} de-annualized is {1:C}", FitTax, Tax)
                        .CalcDesc.Add(LogEntry)
                    End If
                Case pbTaxRateType.pbMaxTaxFlat
                    ' The tax is a maximum tax in a set range
                    ' EX:  at least 100/mo, but not to exceeded 600
                    ' If the override flat rate is sent it supercedes any tax table
                    If .OverRideRate <> -1 Then
                        Tax = .OverRideRate
                    Else
                        TaxBrac = TT.Item(0)
                        Tax = TaxBrac.BaseTax
                    End If
                    ' Keeps only the first line (the tax header) and drops any earnings lines
                    ' already logged for this tax. The Return below skips both the sign reversal
                    ' and the nested definitions.
                    LogEntry = .CalcDesc.Item(0)
                    .CalcDesc.Clear()
                    .CalcDesc.Add(LogEntry)
                    TaxBrac = TT.Item(0)
                    LogEntry = String.Format("Flat tax of {0:C}", Tax)
                    .CalcDesc.Add(LogEntry)
                    Return Tax
                Case pbTaxRateType.pbMaxTaxFlatMonthly
                    ' The tax is a maximum tax in a set range
                    ' EX:  at least 100/mo, but not to exceeded 600
                    ' If the override flat rate is sent it supercedes any tax table
                    If .OverRideRate <> -1 Then
                        Tax = .OverRideRate
                    Else
                        TaxBrac = TT.Item(0)
                        Tax = TaxBrac.BaseTax
                        Tax = DeAnnualize(Tax)
                    End If
                    ' As with pbMaxTaxFlat, only the header line is kept and the Return skips
                    ' nested definitions and the sign reversal.
                    LogEntry = .CalcDesc.Item(0)
                    .CalcDesc.Clear()
                    .CalcDesc.Add(LogEntry)
                    TaxBrac = TT.Item(0)
                    LogEntry = String.Format("Flat tax of {0:C}", Tax)
                    .CalcDesc.Add(LogEntry)
                    Return Tax
                Case pbTaxRateType.pbBracketTax
                    ' The earnings are annualized and logged before the bracket lookup.
                    FitTax = Annualize(Earnings)
                    If mPayPeriodMgr.AnnualizationFactor <> 1 Then
                        LogEntry = String.Format("{0:C} annualized is {1:C}", Earnings, FitTax)
                        .CalcDesc.Add(LogEntry)
                    End If
                    TaxBrac = TT.TaxBracket(FitTax)
                    Tax = System.Math.Round(TaxBrac.BaseTax + ((FitTax - TaxBrac.StartingAmt) * TaxBrac.TaxRate), 2, MidpointRounding.AwayFromZero)
                    LogEntry = String.Format("Tax: {0:C} plus {1}% of amount over {2:C} is {3:C}", TaxBrac.BaseTax, (TaxBrac.TaxRate * 100).ToString, TaxBrac.StartingAmt, Tax)
                    .CalcDesc.Add(LogEntry)
                    FitTax = Tax
                    Tax = DeAnnualize(Tax)
                    If mPayPeriodMgr.AnnualizationFactor <> 1 Then
                        LogEntry = String.Format("{0:C} de-annualized is {1:C}", FitTax, Tax)
                        .CalcDesc.Add(LogEntry)
                    End If
                Case Else
            End Select

            ' Restore the tax able earnings
            .TaxableEarnings = Earnings
        End With

        ' If necessary change from negative back to positive
        If bBackOutEarnings Then
            ' The reversal is logged only when there is a nonzero amount.
            Tax = -1 * Tax
            If Tax <> 0 Then
                LogEntry = String.Format("Reversing sign back; Tax is {0:C}", Tax)
                TheTax.CalcDesc.Add(LogEntry)
            End If
        End If

        ' if this state has nested definitions add those in
        If sd.NestedDefinitions IsNot Nothing Then
            Dim NestTax As Double = 0
            Dim NestedDef As alteviaTaxDefinition
            For Each NestedDef In sd.NestedDefinitions
                ' Nested taxes of zero are added silently.
                NestTax = TaxDefCalcDesc(NestedDef, TheTax)
                If NestTax <> 0 Then
                    Dim saveTax As Double = Tax
                    Tax += NestTax
                    LogEntry = String.Format("Adding {0:C} to {1:C}; total tax is now {2:C}", NestTax, saveTax, Tax)
                    TheTax.CalcDesc.Add(LogEntry)
                End If
            Next
        End If
        Return Tax
    End Function

    Protected Overridable Function GetTaxableEarningsDesc(ByVal TheTax As alteviaTax, ByVal SD As alteviaTaxDefinition, ByRef Neg As Boolean) As Double

        Dim TotEarns As Double = mEarningsWrapper.TaxableEarnings(mTaxObjId, TheTax.TaxDescription.ExcludeCode, SD.PreTaxRec, TheTax.CalcDesc)
        Dim LogEntry As String

        ' Same contract as GetTaxableEarnings; the wrapper also logs to CalcDesc.
        If TotEarns < 0 Then
            Neg = True
            TotEarns = -1 * TotEarns
            LogEntry = "Taxable earnings is negative, reversing sign"
            TheTax.CalcDesc.Add(LogEntry)
        Else
            Neg = False
        End If
        Return TotEarns
    End Function

#End Region

#Region " Pay Period Annualization "
    ' Annualized and de-annualized pay for MinWage pay types
    '==================================================================
    Protected Overridable Function Annualize(ByVal Amt As Double) As Double
        ' Results are rounded to cents, so annualizing and then de-annualizing can differ from the
        ' input by a cent.
        Return System.Math.Round(mPayPeriodMgr.Annualize(Amt), 2, MidpointRounding.AwayFromZero)
    End Function
    ''' <summary>
    ''' Rounds to cents after converting an annual amount to a period amount.
    ''' </summary>
    Protected Overridable Function DeAnnualize(ByVal Amt As Double) As Double
        Return System.Math.Round(mPayPeriodMgr.DeAnnualize(Amt), 2, MidpointRounding.AwayFromZero)
    End Function

#End Region

#End Region

#Region " Tax Object Properties "

    Public ReadOnly Property MaritalStatuses() As IPickList Implements ITaxObject.MaritalStatuses
        Get
            ' The pick list is read from prompt 0, which assumes the marital status prompt comes
            ' first.
            If (mEmpTaxDecs.Count() > 0) AndAlso (mEmpTaxDecs(0).TaxType = pbTaxType.pbWH) Then
                Return mEmpTaxDecs(0).UIPrompts.Item(0).PickList
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public ReadOnly Property DeftSupRate() As Double Implements ITaxObject.DeftSupRate
        Get
            Return mDeftSupRate
        End Get
    End Property
    Public ReadOnly Property EffectiveDate() As Date Implements ITaxObject.EffectiveDate
        Get
            Return mEffectiveDate
        End Get
    End Property

    Public ReadOnly Property ImplementationDate() As Date Implements ITaxObject.ImplementationDate
        Get
            Return mImplementationDate
        End Get
    End Property


    Public ReadOnly Property ReqWholeDollarRounding() As Boolean Implements ITaxObject.ReqWholeDollarRounding
        Get
            ' This reads the selected definition, which can differ from the definition 0 flag
            ' copied into WholeDollarRound at init.
            If HasWHTax AndAlso mEmpTaxes(0).SelectedDefinition.ReqWholeDollarRound Then
                Return True
            Else
                Return False
            End If

        End Get
    End Property
    Public ReadOnly Property TaxObjId() As pbTaxObjId Implements ITaxObject.TaxObjId
        Get
            Return mTaxObjId
        End Get
    End Property
    Public ReadOnly Property PreTaxRecognizerWh() As alteviaPreTaxRecognizer
        Get
            Dim PtRec As alteviaPreTaxRecognizer
            If (HasWHTax) Then
                ' The withholding pre-tax rules come from the selected definition of tax 0.
                PtRec = mEmpTaxes(0).SelectedDefinition.PreTaxRec
            Else
                ' This occurs on 1042S
                PtRec = New alteviaPreTaxRecognizer(False)
            End If
            Return PtRec
        End Get
    End Property

    Public ReadOnly Property EmployeeTaxes() As ITaxes Implements ITaxObject.EmployeeTaxes
        Get
            Return mEmpTaxes
        End Get
    End Property

    Public ReadOnly Property EmployerTaxes() As ITaxes Implements ITaxObject.EmployerTaxes
        Get
            Return mEmperTaxes
        End Get
    End Property

    ''' <summary>
    ''' The add-on federal rate type reads this object, so it must be set before Calculate.
    ''' </summary>
    Public Overridable Property FedTaxObj() As alteviaTaxObject
        Get
            Return mFedTaxObj
        End Get
        Set(ByVal Value As alteviaTaxObject)
            mFedTaxObj = Value
        End Set
    End Property

    Public Property DescribeCalc() As Boolean Implements ITaxObject.DescribeCalc
        Get
            Return mDescCalc
        End Get
        Set(ByVal Value As Boolean)
            ' When true, every calculation step logs to CalcDesc through the Desc routines.
            mDescCalc = Value
        End Set
    End Property



    Public Property ApplyLowIncomeExemption() As Boolean Implements ITaxObject.ApplyLowIncomeExemption 
        Get
            Return mApplyLowIncomeExemption
        End Get
        Set(ByVal value As Boolean)
            ' This is set from outside; the base class does not read it.
            mApplyLowIncomeExemption = value
        End Set
    End Property

    Public ReadOnly Property LowIncomeExemptionAmt() As Double Implements ITaxObject.LowIncomeExemptionAmt
        Get
            ' This needs at least one employee tax; with none the indexer fails.
            Return mEmpTaxes(0).LowIncomeExemptionAmt
        End Get
    End Property

    Public ReadOnly Property AmtBelowExemption() As Boolean Implements ITaxObject.AmtBelowExemption 
        Get
            Return mAmtBelowExemption
        End Get
    End Property

    Public ReadOnly Property AmtBelowExemptionMsg() As String Implements ITaxObject.AmtBelowExemptionMsg
        Get
            Return mAmtBelowExemptionMsg
        End Get
    End Property

    Public ReadOnly Property BonusRate() As Double Implements ITaxObject.BonusRate
        Get
            Return mBonusRate
        End Get
    End Property

    Public ReadOnly Property BonusRateTip() As String Implements ITaxObject.BonusRateTip
        Get
            Return mBonusRateTip
        End Get
    End Property

    Public ReadOnly Property FedTaxAmtsNeeded() As Boolean Implements ITaxObject.FedTaxAmtsNeeded
        Get
            Return mFedTaxAmtsNeeded
        End Get
    End Property

    Public Property EarningsWrapper() As IEarningsWrapper Implements ITaxObject.EarningsWrapper
        Get
            Return mEarningsWrapper
        End Get
        Set(value As IEarningsWrapper)
            ' The setter accepts any value and stores it.
            If value Is DBNull.Value Then
                Stop
            End If
            mEarningsWrapper = value
        End Set
    End Property

    ReadOnly Property HasLowIncomeExemption() As Boolean Implements ITaxObject.HasLowIncomeExemption
        Get
            Return mHasLowIncomeExemption
        End Get
    End Property

    Public ReadOnly Property TaxObjName() As String Implements ITaxObject.TaxObjName
        Get
            Return mTaxObjName
        End Get
    End Property

    ''' <summary>
    ''' The getter returns the stored alteviaPayPeriod as IPayPeriod.
    ''' </summary>
    Public Property PayPeriodMgr() As IPayPeriod Implements ITaxObject.PayPeriodMgr
        Get
            Return mPayPeriodMgr
        End Get
        Set(ByVal value As IPayPeriod)
            ' CType throws InvalidCastException for an IPayPeriod that is not a alteviaPayPeriod.
            ' Nothing passes through.
            mPayPeriodMgr = CType(value, alteviaPayPeriod)
        End Set
    End Property

    ReadOnly Property DemoStatus() As String Implements ITaxObject.DemoStatus
        Get
            Return mDemoStatus
        End Get
    End Property

    Function Clone() As Object Implements ICloneable.Clone
        Dim NewObj As alteviaTaxObject

        ' MemberwiseClone is shallow. Only the two tax collections are cloned, so the clone keeps
        ' its own results, but it shares the descriptions, federal object, earnings wrapper and
        ' pay period manager.
        NewObj = CType(Me.MemberwiseClone(), alteviaTaxObject)
        NewObj.mEmpTaxes = CType(mEmpTaxes.Clone(), alteviaTaxes)
        NewObj.mEmperTaxes = CType(mEmperTaxes.Clone(), alteviaTaxes)
        Return NewObj
    End Function


#Region " Demo Services "
    ' Demo Service
    Public Overridable ReadOnly Property ViewTaxTables() As String() Implements ITaxObject.ViewTaxTables
        Get
            If HasWHTax Then
                Return mEmpTaxes(0).ViewTaxTables
            End If
            Dim rtn(0) As String
            rtn(0) = "No Withholding Tax"
            Return rtn
        End Get
    End Property

    Public Overridable ReadOnly Property ViewTaxTable(ByVal Index As String) As String() Implements ITaxObject.ViewTaxTable
        ' Demo Service
        Get
            If HasWHTax Then
                ' An empty index means the table for the currently selected status.
                If Index = "" Then Index = mEmpTaxes(0).SelectedStatus
                Return mEmpTaxes(0).ViewTaxTable(Index)
            End If
            Dim rtn(0) As String
            rtn(0) = "No Withholding Tax"
            Return rtn
        End Get
    End Property

    ''' <summary>
    ''' Several members (MaritalStatuses, ViewTaxTables, HighestBracketRate, PreTaxRecognizerWh)
    ''' rely on withholding being employee tax 0.
    ''' </summary>
    Public Overridable ReadOnly Property HasWHTax() As Boolean Implements ITaxObject.HasWHTax
        Get
            ' Makes the assumption that the first employee tax is the Withholding Tax
            If mEmpTaxes.Count > 0 AndAlso mEmpTaxes(0).TaxDescription.TaxType = pbTaxType.pbWH Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Overridable ReadOnly Property HighestBracketRate() As Double Implements ITaxObject.HighestBracketRate
        ' Demo Service
        Get
            If HasWHTax Then
                Return mEmpTaxes(0).SelectedDefinition.TaxTables.RateForTopBracket
            End If
            ' 0 when there is no withholding tax.
            Return 0D
        End Get
    End Property 

    Public ReadOnly Property TaxGuideLink() As String Implements ITaxObject.TaxGuideLink
        Get
            Return mTaxGuideLink
        End Get
    End Property

    Public ReadOnly Property TaxGuideName() As String Implements ITaxObject.TaxGuideName
        ' Demo Service
        Get
            Return mTaxGuideName
        End Get
    End Property

    Public ReadOnly Property UsesFedW4() As Boolean Implements ITaxObject.UsesFedW4
        ' Demo Service
        Get
            Return mUsesFedW4
        End Get
    End Property

    Public ReadOnly Property W4Link() As String Implements ITaxObject.W4Link
        Get
            Return mW4Link
        End Get
    End Property

    Public ReadOnly Property W4Name() As String Implements ITaxObject.W4Name
        ' Demo Service
        Get
            Return mW4Name
        End Get
    End Property
#End Region

#End Region

End Class
