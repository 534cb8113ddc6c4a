' Defines Massachusetts withholding on a percent-over-excess table and an employee Paid Family
' Medical Leave tax capped at the federal Social Security wage base. Shared setup runs once per
' type and fills the employee description list, which each instance copies into its base fields.
' During calculation, StandardExemption subtracts a status-based exemption, OtherPreTaxCredit
' subtracts a FICA credit taken from the federal object's employee taxes, and
' CheckLowIncomeExemption can zero the tax on low annual earnings. Each of these has a Desc twin
' that repeats the work and logs its steps to CalcDesc. Option Compare Text makes status code
' comparisons such as "H" case-insensitive.
Option Compare Text
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2

Public NotInheritable Class alteviaMA2501
    Inherits alteviaTaxObject

    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As DateTime
    Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    Private Shared mFedTaxAmtsNeeded As Boolean

    ''' <summary>
    ''' These are the per-exemption and blind amounts attached to the Exemptions and Blind prompts.
    ''' </summary>
    Private Const mStdAllow As Double = 1000
    Private Const mBlindAllow As Double = 2200
    ''' <summary>
    ''' StandardExemption uses these: 3,400 when at least one exemption is claimed, plus 2,400 for
    ''' head of household.
    ''' </summary>
    Private Const MAStdDed As Double = 3400
    Private Const MAHeadDed As Double = 2400
    Private Const mLowIncomeExemption As Double = 8000   ' Added 12/06/2021
    ''' <summary>
    ''' The non-prorated FICA credit is allowed only while the federal year-to-date wages are below
    ''' this amount.
    ''' </summary>
    Private Const MAMaxWg As Double = 26143.79
    ''' <summary>
    ''' This is the Social Security wage base that caps wages in the PFML table.
    ''' </summary>
    Private Const FedMaxSSWageAmt As Double = 176100
    Private Const mPFMLRate As Double = 0.0046  ' Changed 12/13/2024

    Shared Sub New()    ' used to initialize all the shared variables.  Code stored in the tax DLL.
        Init()
    End Sub

    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.MA
        mTaxObjName = "Massachusetts"
        mEffectiveDate = DateChange.ChangeDate("1-1-2025")
        mImplementationDate = DateChange.ChangeDate("1-1-2025")
        ' 5%, the rate below the surtax row (54157.5 = 1083150 x 5%). InitWH reads it for that row
        ' and the Flat % prompt, so it is set first.
        mDeftSupRate = 0.05
        mBonusRate = mDeftSupRate
        ' OtherPreTaxCredit reads the federal FICA taxes.
        mFedTaxAmtsNeeded = True
        InitWH()
        InitOtherTaxes()
    End Sub

    Private Shared Sub InitWH()
        'Create Withholding tax
        Dim Td As New alteviaTaxDefinition
        Td.TaxRateType = pbTaxRateType.alteviaPercentExcess
        Td.Name = "W/H"
        Td.ReqWholeDollarRound = False
        Td.DeftRate = mDeftSupRate
        Td.PreTaxRec = New alteviaPreTaxRecognizer(True)
        Td.PreTaxRec.RecognizePlan(pbPreTaxType.alteviaCafeteria) = True
        Td.PreTaxRec.RecognizePlan(pbPreTaxType.alteviaSection125) = True
        ' Rows read as threshold, base amount and rate. Annual taxable wages of 1,100,000 give
        ' 54,157.50 + 16,850 × 9% = 55,674.00; lower amounts use the 5% row.
        With Td.TaxTables.Add("N")
            .Add(1083150, 54157.5, 0.09)
            .Add(0, 0, mDeftSupRate)
        End With

        Dim D As New alteviaTaxDescription
        D.ExcludeCode = pbExclude.alteviaNoCrossFut
        D.ShortName = "W/H"
        mEmpTaxDecs.Add(D)
        D.LongName = "Withholding Tax"
        D.TaxDefinitions = New alteviaTaxDefinitions
        D.TaxType = pbTaxType.alteviaWHTax
        D.TaxDefinitions.Add(Td)


        Dim PL As New alteviaPickList
        PL.Add("S", "Single", 0, "N")
        PL.Add("M", "Married", 0, "N")
        PL.Add("H", "Head-of-Household", 0, "N")
        PL.Add("L", "L-Flat %")
        PL.Add("X", "Exempt")

        Dim P As New alteviaPrompt
        P.PickList = PL
        P.Desc = "Status"
        P.Type = pbPromptType.alteviaListSelect
        P.ValueType = pbPromptValueType.alteviaString
        P.DeftValue = "M"


        D.UIPrompts.Add(P)

        'Add the # allowance prompt...
        Dim P1 As New alteviaPrompt
        ' This is the second prompt, and StandardExemption and CheckLowIncomeExemption read
        ' PromptValues(1) as the exemption count. It, Blind and Prorate FICA are all tied to the
        ' Status prompt's X and L codes.
        P1.Desc = "Exemptions"
        P1.Type = pbPromptType.alteviaAllow
        P1.SubType = pbPromptSubType.alteviaNumberAllow
        P1.ValueType = pbPromptValueType.alteviaAllowanceAmt
        P1.AssocValue = mStdAllow
        P1.PromptWhen = pbPromptWhen.alteviaHasNoValue
        P1.DependentsOnPrompt = P
        P1.DependentsOnValuesArray = New ArrayList(2)
        P1.DependentsOnValuesArray.Add("X")
        P1.DependentsOnValuesArray.Add("L")

        D.UIPrompts.Add(P1)

        Dim P2 As New alteviaPrompt
        P2.Desc = "Blind"
        P2.Type = pbPromptType.alteviaAllow
        P2.SubType = pbPromptSubType.alteviaNumberAllow
        P2.ValueType = pbPromptValueType.alteviaAllowanceAmt
        P2.AssocValue = mBlindAllow
        P2.PromptWhen = pbPromptWhen.alteviaHasNoValue
        P2.DependentsOnPrompt = P
        P2.DependentsOnValuesArray = New ArrayList(2)
        P2.DependentsOnValuesArray.Add("X")
        P2.DependentsOnValuesArray.Add("L")

        D.UIPrompts.Add(P2)


        ' It is added before the Flat % prompt so it is the fourth prompt; both FICA credit
        ' methods read PromptValues(3) as this Boolean.
        Dim P4 As New alteviaPrompt
        P4.Desc = "Prorate FICA ?"
        P4.Type = pbPromptType.alteviaYesNo
        P4.ValueType = pbPromptValueType.alteviaBoolean
        P4.DeftValue = False
        P4.PromptWhen = pbPromptWhen.alteviaHasNoValue
        P4.DependentsOnPrompt = P
        P4.DependentsOnValuesArray = New ArrayList(2)
        P4.DependentsOnValuesArray.Add("X")
        P4.DependentsOnValuesArray.Add("L")
        D.UIPrompts.Add(P4)

        ' Flat % is tied only to the L status code and defaults to the 5% rate.
        Dim P3 As New alteviaPrompt
        P3.Desc = "Flat %"
        P3.Type = pbPromptType.alteviaNumber
        P3.ValueType = pbPromptValueType.alteviaDouble
        P3.DeftValue = mDeftSupRate
        P3.PromptWhen = pbPromptWhen.alteviaHasValue
        P3.DependentsOnPrompt = P
        P3.DependentsOnValuesArray = New ArrayList(1)
        P3.DependentsOnValuesArray.Add("L")

        D.UIPrompts.Add(P3)

        Dim P5 As New alteviaPrompt
        P5.Desc = "Added W/H"
        P5.Type = pbPromptType.alteviaAmount
        P5.ValueType = pbPromptValueType.alteviaCurrency
        P5.DeftValue = 0

        D.UIPrompts.Add(P5)

    End Sub

    ''' <summary>
    ''' PFML is a capped employee tax: 0.46% applies up to the FedMaxSSWageAmt row, whose fixed
    ''' 810.06 equals 176,100 × 0.0046 and whose rate is 0. Its pre-tax recognizer is built with
    ''' False and gets no plan settings here.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()
        'create other tax definitions and descriptions for the PFML tax on employees

        Dim Td As New alteviaTaxDefinition
        Dim D As New alteviaTaxDescription
        Dim P2 As New alteviaPrompt

        Td.Name = "PFML"
        Td.PreTaxRec = New alteviaPreTaxRecognizer(False)
        Td.TaxRateType = pbTaxRateType.pbTaxWithMax
        With Td.TaxTables.Add("PFML")
            .Add(FedMaxSSWageAmt, 810.06, 0)
            .Add(0, 0, mPFMLRate)
        End With

        D = New alteviaTaxDescription
        D.TaxDefinitions = New alteviaTaxDefinitions
        D.TaxDefinitions.Add(Td)


        ' It uses the federal Social Security wage exclusion rather than the withholding exclusion
        ' code.
        D.ExcludeCode = pbExclude.alteviaFedSSWg
        D.ShortName = "PFML"
        D.LongName = "Paid Family Medical Leave"
        D.TaxType = pbTaxType.alteviaOtherTax

        P2 = New alteviaPrompt
        P2.Desc = "PFML %"
        P2.Type = pbPromptType.alteviaSLR
        P2.ValueType = pbPromptValueType.alteviaDouble
        P2.DeftValue = mPFMLRate
        D.UIPrompts.Add(P2)

        ' Added after withholding, so PFML follows W/H in the employee description list.
        mEmpTaxDecs.Add(D)

    End Sub

    ''' <summary>
    ''' Sets the demo status to S and turns on the low-income exemption flag. It then copies the
    ''' shared values into the base fields before InitEmpTaxes and InitEmperTaxes run.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo
        mDemoStatus = "S"

        'Key variables needed from above that must be set
        MyBase.mImplementationDate = alteviaMA2501.mImplementationDate
        MyBase.mTaxObjId = alteviaMA2501.mTaxObjId
        MyBase.mTaxObjName = alteviaMA2501.mTaxObjName
        MyBase.mEffectiveDate = alteviaMA2501.mEffectiveDate
        MyBase.mEmpTaxDecs = alteviaMA2501.mEmpTaxDecs
        MyBase.mEmperTaxDecs = alteviaMA2501.mEmperTaxDecs
        MyBase.mDeftSupRate = alteviaMA2501.mDeftSupRate
        MyBase.mBonusRate = alteviaMA2501.mBonusRate
        MyBase.mBonusRateTip = alteviaMA2501.mBonusRateTip
        mHasLowIncomeExemption = True
        MyBase.mFedTaxAmtsNeeded = alteviaMA2501.mFedTaxAmtsNeeded

        mW4Link = "http://www.mass.gov/dor/docs/dor/forms/wage-rpt/pdfs/m-4.pdf"
        mW4Name = "M-4"

        mTaxGuideLink = "https://www.mass.gov/files/documents/2018/12/20/dor-withholding-massachusetts-circular-m.pdf"
        mTaxGuideName = "Circular M"


        InitEmpTaxes()
        InitEmperTaxes()
    End Sub

    ''' <summary>
    ''' Subtracts a per-period FICA credit from taxable earnings. With Prorate FICA on, current FICA
    ''' is annualized and, if above 2,000, replaced by DeAnnualize(2000); otherwise current FICA
    ''' stands. With it off, a credit exists only while year-to-date wages are under MAMaxWg.
    ''' Example: year-to-date wages of 20,000 leave 6,143.79; at a combined rate of 7.65% that
    ''' rounds to 470.00, and Min with current FICA of 120 gives 120.
    ''' </summary>
    Protected Overrides Sub OtherPreTaxCredit(ByVal TheTax As Altevia.TaxEngine.TaxObjects.alteviaTax)
        Dim FICATax As Double = 0
        Dim FICAAllowed As Double = 0
        Dim YTDWages As Double = 0
        Dim ProrateFICA As Boolean = TheTax.PromptValues(3)

        'Find FICA taxes and YTD WAGES
        Dim T As ITaxes = mFedTaxObj.EmployeeTaxes
        Dim SsIndex As Integer
        ' When the first federal item is withholding, the two FICA items start at index 2;
        ' otherwise they start at 1.
        If T.Item(1).TaxDescription.TaxType = pbTaxType.alteviaWHTax Then
            SsIndex = 2
        Else
            SsIndex = 1
        End If
        ' Two consecutive federal items from SsIndex are summed. Abs takes the magnitude
        ' whatever sign the items carry.
        FICATax = Math.Abs(T.Item(SsIndex).Tax + T.Item(SsIndex + 1).Tax)

        If ProrateFICA Then
            FICAAllowed = Annualize(FICATax)
            If FICAAllowed > 2000 Then    'was 11000
                'Only allow  credit on 2000 of AnnAmt/month
                FICAAllowed = DeAnnualize(2000)
            Else
                FICAAllowed = FICATax
            End If
        Else
            'See if our YTD wages puts us over in which case we are not allowed to add back in YTD TAXES
            If T.Item(SsIndex).YearToDateEarnings < MAMaxWg Then
                ' The combined Social Security and Medicare rate from the federal object is
                ' applied to the wage room left under MAMaxWg.
                Dim MaxRate As Double = CType(mFedTaxObj, pbInterfaces2.IFedTaxObj).FedSSRate + CType(mFedTaxObj, pbInterfaces2.IFedTaxObj).FedMCRate
                Dim MaxToWitholdOn As Double = (MAMaxWg - T.Item(SsIndex).YearToDateEarnings)
                FICAAllowed = Math.Round(MaxToWitholdOn * MaxRate, 2, MidpointRounding.AwayFromZero)
                FICAAllowed = Math.Min(FICATax, FICAAllowed)  'Tax can be more than 2 Tax periods worth
            End If

        End If
        ' The federal tax list is released here, after its last use in this method.
        ReleaseComObject(T)

        ' Taxable earnings are annual at this point, so they are de-annualized, reduced by the
        ' per-period credit and re-annualized. Subtracting directly would take only one period's
        ' FICA from a full year.
        TheTax.TaxableEarnings = DeAnnualize(TheTax.TaxableEarnings)
        TheTax.TaxableEarnings -= FICAAllowed
        TheTax.TaxableEarnings = Annualize(TheTax.TaxableEarnings)
    End Sub
    ''' <summary>
    ''' Runs the same credit logic as OtherPreTaxCredit and writes each step to CalcDesc. In the
    ''' non-prorated branch, when the wage room does not limit the credit, current FICA above 2,000
    ''' is cut to 2,000. Earnings are reduced only when the credit is positive. The de-annualize and
    ''' re-annualize steps and their messages are skipped when the annualization factor is 1.
    ''' </summary>
    Protected Overrides Sub OtherPreTaxCreditDesc(ByVal TheTax As Altevia.TaxEngine.TaxObjects.alteviaTax)
        Dim Msg As String
        Dim FICAAllowed As Double = 0
        Dim YTDWages As Double = 0
        Dim ProrateFICA As Boolean = TheTax.PromptValues(3)

        'Find FICA taxes and YTD WAGES
        Dim T As ITaxes = mFedTaxObj.EmployeeTaxes
        Dim SsIndex As Integer
        If T.Item(1).TaxDescription.TaxType = pbTaxType.alteviaWHTax Then
            SsIndex = 2
        Else
            SsIndex = 1
        End If
        Dim FICATax As Double = Math.Abs(T.Item(SsIndex).Tax + T.Item(SsIndex + 1).Tax)

        If ProrateFICA Then
            FICAAllowed = Annualize(FICATax)
            If FICAAllowed > 2000 Then    'was 11000
                'Only allow  credit on 2000 of AnnAmt/month
                FICAAllowed = DeAnnualize(2000)
                Msg = String.Format("Prorating FICA annual credit of $2,000; Credit is {0:C}", FICAAllowed)
                TheTax.CalcDesc.Add(Msg)

            Else
                FICAAllowed = FICATax
                Msg = String.Format("FICA credit is current FICA taxes of {0:C}", FICAAllowed)
                TheTax.CalcDesc.Add(Msg)
            End If
        Else
            'See if our YTD wages puts us over in which case we are not allowed to add back in YTD TAXES
            If T.Item(SsIndex).YearToDateEarnings < MAMaxWg Then
                Dim MaxRate As Double = CType(mFedTaxObj, pbInterfaces2.IFedTaxObj).FedSSRate + CType(mFedTaxObj, pbInterfaces2.IFedTaxObj).FedMCRate
                Dim MaxToWitholdOn As Double = (MAMaxWg - T.Item(SsIndex).YearToDateEarnings)
                FICAAllowed = Math.Round(MaxToWitholdOn * MaxRate, 2, MidpointRounding.AwayFromZero)
                FICAAllowed = Math.Min(FICATax, FICAAllowed)  'Tax can be more than 2 Tax periods worth
                ' A credit below current FICA means the remaining wage room set the limit.
                If FICAAllowed < FICATax Then
                    Msg = String.Format("FICA credit based on remaining available wages of {0:C} at {1:F}% is {2:C}", MaxToWitholdOn, MaxRate * 100, FICAAllowed)
                Else
                    FICAAllowed = FICATax
                    If FICAAllowed > 2000 Then
                        'Only allow a credit of 2000
                        FICAAllowed = 2000
                        Msg = String.Format("FICA credit is maximum of {0:C}", FICAAllowed)
                    Else
                        Msg = String.Format("FICA credit is current FICA taxes of {0:C}", FICAAllowed)

                    End If
                End If
                TheTax.CalcDesc.Add(Msg)
            Else
                Msg = String.Format("Y-T-D wages of {0:C} exceed {1:C}, FICA credit is $0.00", TheTax.YearToDateEarnings, MAMaxWg)
                TheTax.CalcDesc.Add(Msg)
            End If
        End If
        ReleaseComObject(T)

        If FICAAllowed > 0 Then
            With TheTax
                Dim StartingVal As Double
                If mPayPeriodMgr.AnnualizationFactor <> 1 Then
                    StartingVal = .TaxableEarnings
                    .TaxableEarnings = DeAnnualize(.TaxableEarnings)
                    Msg = String.Format("{0:C} de-annualized is {1:C}", StartingVal, .TaxableEarnings)
                    .CalcDesc.Add(Msg)
                End If
                StartingVal = .TaxableEarnings
                .TaxableEarnings -= FICAAllowed
                Msg = String.Format("{0:C} reduced by FICA credit of {1:C} is {2:C}", StartingVal, FICAAllowed, .TaxableEarnings)
                .CalcDesc.Add(Msg)
                If mPayPeriodMgr.AnnualizationFactor <> 1 Then
                    StartingVal = .TaxableEarnings
                    .TaxableEarnings = Annualize(.TaxableEarnings)
                    Msg = String.Format("{0:C} re-annualized is {1:C}", StartingVal, .TaxableEarnings)
                    .CalcDesc.Add(Msg)
                End If
            End With
        End If

    End Sub
    ''' <summary>
    ''' Subtracts the standard exemption chosen by status and exemption count. One or more
    ''' exemptions give 3,400, or 5,800 for head of household; zero exemptions give 2,400 for head
    ''' of household and 0 otherwise.
    ''' </summary>
    Protected Overrides Sub StandardExemption(ByVal TheTax As Altevia.TaxEngine.TaxObjects.alteviaTax)
        With TheTax
            ' Looks up the selected entry in the Status prompt's pick list to get its code.
            Dim FSd As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            Dim StdExempt As Double = MAStdDed
            Dim Allow = CType(.PromptValues(1), Double)
            If Allow > 0 Then
                If FSd.Code = "H" Then
                    StdExempt += MAHeadDed
                End If
            Else
                If FSd.Code = "H" Then
                    StdExempt = MAHeadDed
                Else
                    StdExempt = 0
                End If
            End If

            .TaxableEarnings -= StdExempt

        End With
    End Sub
    ''' <summary>
    ''' Uses the same amounts as StandardExemption and logs one message for the amount chosen. A
    ''' second message logs the reduction, which is applied only when the amount is above 0.
    ''' </summary>
    Protected Overrides Sub StandardExemptionDesc(ByVal TheTax As Altevia.TaxEngine.TaxObjects.alteviaTax)
        With TheTax
            Dim Msg As String = ""
            Dim FSd As alteviaCodeDescPair = .TaxDescription.UIPrompts.Item(.TaxDescription.MaritalIndex).PickList.Item(.SelectedStatus)
            Dim StdExempt As Double = MAStdDed
            Dim Allow = CType(.PromptValues(1), Double)
            Dim StartingVal As Double
            If Allow > 0 Then
                If FSd.Code = "H" Then
                    StdExempt += MAHeadDed
                    Msg = String.Format("Standard Exemption for HofH and claiming 1 or more exemptions is {0:C}", StdExempt)
                Else
                    Msg = String.Format("Standard Exemption when claiming 1 or more exemptions is {0:C}", StdExempt)
                End If
                .CalcDesc.Add(Msg)

            Else
                If FSd.Code = "H" Then
                    StdExempt = MAHeadDed
                    Msg = String.Format("Standard Exemption for HofH and claiming 0 exemptions is {0:C}", StdExempt)
                Else
                    StdExempt = 0
                    Msg = String.Format("Standard Exemption when claiming 0 exemptions is {0:C}", StdExempt)
                End If
                .CalcDesc.Add(Msg)
            End If

            If StdExempt > 0 Then
                StartingVal = .TaxableEarnings
                .TaxableEarnings -= StdExempt
                Msg = String.Format("{0:C} reduced by Standard Exemption of {1:C} is {2:C}", StartingVal, StdExempt, .TaxableEarnings)
                .CalcDesc.Add(Msg)
            End If

        End With
    End Sub


    ''' <summary>
    ''' Sets mAmtBelowExemption and its message, and zeros the tax when earnings fall under the
    ''' 8,000 exemption and ApplyLowIncomeExemption is true. Example: annualized earnings of 7,500
    ''' with one exemption are flagged; 9,000, or any amount with 0 exemptions, is not.
    ''' </summary>
    Protected Overrides Sub CheckLowIncomeExemption(ByVal TheTax As Altevia.TaxEngine.TaxObjects.alteviaTax)
        Dim TG As Double = 0.00

        With TheTax
            'Q4 2021 added $8,000 low income exemption..if below then MA withholding is 0
            If .Tax = 0 Then
                mAmtBelowExemption = False
                mAmtBelowExemptionMsg = ""
                Exit Sub
            End If
            'Q4 Change #59586; I choose just regular, gross extra on which to base the exemption  Was ExcludeCode = pbExclude.alteviaFedSSWg
            TG = Math.Abs(mEarningsWrapper.GetTotalEarnings(mTaxObjId))
            TG -= Math.Abs(mEarningsWrapper.GetExcludedAmt(mTaxObjId, pbExclude.alteviaNoCrossFut))
            TG = Annualize(TG)
            If (TG > mLowIncomeExemption OrElse .PromptValues(1) = 0) Then
                mAmtBelowExemption = False
                mAmtBelowExemptionMsg = ""
            Else
                mAmtBelowExemption = True
                ' The message says the tax is 0 only when it is actually zeroed; otherwise it says
                ' the tax may be 0.
                If ApplyLowIncomeExemption Then
                    .Tax = 0
                    mAmtBelowExemptionMsg = String.Format("Earnings below MA low income exclusion of {0:C}; tax is $0.00", mLowIncomeExemption)
                Else
                    mAmtBelowExemptionMsg = String.Format("Earnings below MA low income exclusionof {0:C}; tax may be $0.00", mLowIncomeExemption)
                End If
            End If
        End With

    End Sub
    ''' <summary>
    ''' Reruns the check, so any zeroing of the tax happens here too, and logs the message only when
    ''' earnings were flagged.
    ''' </summary>
    Protected Overrides Sub CheckLowIncomeExemptionDesc(ByVal TheTax As Altevia.TaxEngine.TaxObjects.alteviaTax)
        CheckLowIncomeExemption(TheTax)
        If mAmtBelowExemption Then TheTax.CalcDesc.Add(mAmtBelowExemptionMsg)
    End Sub
End Class
