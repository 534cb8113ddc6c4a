' Defines two sealed withholding tax objects for pbTaxObjId.ID that follow the same pattern. A
' Shared constructor sets identity and a 0.07 default rate, then builds one Range definition with
' "S" and "M" bracket tables, a W/H description and four prompts. Each instance constructor copies
' that Shared data into the base class before building per-instance taxes. alteviaID2001 also
' offers an "N" status that is taxed on the "S" table, and its OtherPreTaxCredit adds a per-period
' wage amount to that status's taxable earnings. Option Compare Text makes every = string
' comparison here case-insensitive.
Option Compare Text

Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2
Imports TaxObjects

Public NotInheritable Class alteviaID1901
    Inherits alteviaTaxObject

    ''' <summary>
    ''' Fields named like base members are Shared and hide the inherited ones. Unqualified names in
    ''' this class read the Shared values, and the constructor writes the base copies through
    ''' MyBase.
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


    ''' <summary>
    ''' Runs once, before first use of the type, so the definition and prompts are built a single
    ''' time and shared by every instance.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub

    Private Shared Sub Init()

        mTaxObjId = pbTaxObjId.ID
        mTaxObjName = "Idaho"

        mEffectiveDate = DateChange.ChangeDate("1-1-2019")
        mImplementationDate = System.DateTime.Parse("1-1-2019")

        ' These must be set before InitWH, which copies mDeftSupRate into DeftRate and into the
        ' Flat % prompt default.
        mDeftSupRate = 0.07
        mBonusRate = 0.07
        mBonusRateTip = ""

        InitWH()
        InitOtherTaxes()

    End Sub

    Private Shared Sub InitWH()
        Dim aTD As alteviaTaxDefinition
        Dim aTB As alteviaTaxBracket
        Dim aTT As alteviaTaxTable

        aTD = New alteviaTaxDefinition()
        With aTD
            .TaxRateType = pbTaxRateType.Range
            .Name = "W/H"
            ' Whole-dollar rounding is required here, and the tables' second values are whole
            ' dollars to match.
            .ReqWholeDollarRound = True
            .DeftRate = mDeftSupRate

            .PreTaxRec = New alteviaPreTaxRecognizer(True)
            .PreTaxRec.RecognizePlan(pbPreTaxType.Section125) = True
            .PreTaxRec.RecognizePlan(pbPreTaxType.JBC127) = True ' HIPP is pre-tax 

            ' Rows run from the highest threshold down to a zero-rate floor, so earnings under
            ' 12200 take a 0.0 rate. Each second value is the row below's value plus the threshold
            ' gap times the lower row's rate, rounded to a dollar. For example, (13741 − 12200) ×
            ' 0.01125 = 17.34 → 17, then 17 + (15281 − 13741) × 0.03125 = 65.13 → 65.
            aTT = .TaxTables.Add("S")
            aTB = aTT.Add(23754.0, 534.0, 0.06925)
            aTB = aTT.Add(19903.0, 279.0, 0.06625)
            aTB = aTT.Add(18362.0, 192.0, 0.05625)
            aTB = aTT.Add(16822.0, 121.0, 0.04625)
            aTB = aTT.Add(15281.0, 65.0, 0.03625)
            aTB = aTT.Add(13741.0, 17.0, 0.03125)
            aTB = aTT.Add(12200.0, 0.0, 0.01125)
            aTB = aTT.Add(0.0, 0.0, 0.0)


            ' The "M" thresholds are exactly double the "S" ones (24400 = 2 × 12200, 47508 = 2 ×
            ' 23754), with the same rates. The second values follow the same running-total rule,
            ' for example (27482 − 24400) × 0.01125 = 34.67 → 35. Keep both tables paired when
            ' editing either one.
            aTT = aTD.TaxTables.Add("M")
            aTB = aTT.Add(47508.0, 1068.0, 0.06925)
            aTB = aTT.Add(39806.0, 558.0, 0.06625)
            aTB = aTT.Add(36724.0, 385.0, 0.05625)
            aTB = aTT.Add(33644.0, 243.0, 0.04625)
            aTB = aTT.Add(30562.0, 131.0, 0.03625)
            aTB = aTT.Add(27482.0, 35.0, 0.03125)
            aTB = aTT.Add(24400.0, 0.0, 0.01125)
            aTB = aTT.Add(0.0, 0.0, 0.0)

        End With

        Dim aTDsc As New alteviaTaxDescription()
        With aTDsc
            .ExcludeCode = pbExclude.WH
            .ShortName = "W/H"
            ' The description is added to the employee list before it is filled in. The rest of
            ' the block keeps configuring the same aTDsc.
            mEmpTaxDecs.Add(aTDsc)

            .LongName = "Withholding Tax"
            .TaxDefinitions = New alteviaTaxDefinitions()
            .TaxType = pbTaxType.WH
            .TaxDefinitions.Add(aTD)

            ' build status prompt
            Dim aPL As New alteviaPickList()
            ' Codes S and M are the same keys passed to TaxTables.Add above. L and X have no table
            ' of their own.
            aPL.Add("S", "Single/HofH")
            aPL.Add("M", "Married")
            aPL.Add("L", "L-Flat %")
            aPL.Add("X", "Exempt")

            Dim aP As New alteviaPrompt()
            aP.PickList = aPL
            aP.Desc = "Status"
            aP.Type = pbPromptType.pbMarital
            aP.ValueType = pbPromptValueType.Tax
            aP.DeftValue = "M"
            .UIPrompts.Add(aP)

            ' This reference is kept so the prompts below can name Status as the prompt they
            ' depend on.
            Dim pStatus As alteviaPrompt = aP

            aP = New alteviaPrompt()
            aP.Desc = "Qualifying Children"
            aP.Type = pbPromptType.OtherCredit
            aP.SubType = pbPromptSubType.ID
            aP.ValueType = pbPromptValueType.Currency
            aP.DeftValue = 0
            ' mStdAllow is a Const, so 2960.0 is available here even though it is declared after
            ' this method.
            aP.AssocValue = mStdAllow
            aP.PromptWhen = pbPromptWhen.Basic
            aP.DependentsOnPrompt = pStatus
            aP.DependentsOnValuesArray = New ArrayList(2)
            aP.DependentsOnValuesArray.Add("X")
            aP.DependentsOnValuesArray.Add("L")
            .UIPrompts.Add(aP)

            aP = New alteviaPrompt()
            aP.Desc = "Flat %"
            aP.Type = pbPromptType.pbSuplemental
            aP.ValueType = pbPromptValueType.Percent
            aP.DeftValue = mDeftSupRate
            aP.PromptWhen = pbPromptWhen.Advanced
            aP.DependentsOnPrompt = pStatus
            aP.DependentsOnValuesArray = New ArrayList(1)
            aP.DependentsOnValuesArray.Add("L")
            .UIPrompts.Add(aP)

            'supplemental withholding prompt
            aP = New alteviaPrompt()
            aP.Desc = "Added W/H"
            aP.Type = pbPromptType.Prepayment
            aP.ValueType = pbPromptValueType.Currency
            aP.DeftValue = 0
            .UIPrompts.Add(aP)


        End With
    End Sub

    Private Shared Sub InitOtherTaxes()

    End Sub
    Private Const mStdAllow As Double = 2960.0

    Friend Sub New(ByVal IsDemo As Boolean)
        MyBase.New()
        ' Shared data goes into the base fields through MyBase first. Links and names are set
        ' next, and InitEmpTaxes and InitEmperTaxes run last.
        mIsDemo = IsDemo

        '' Set shared data
        MyBase.mImplementationDate = mImplementationDate
        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate
        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs
        MyBase.mDeftSupRate = mDeftSupRate
        MyBase.mBonusRate = mBonusRate
        MyBase.mBonusRateTip = mBonusRateTip

        '' Now initialize instance data

        mTaxGuideLink = "https://tax.idaho.gov/pubs/EPB00006_04-27-2018.pdf"
        mTaxGuideName = "Withholding Tax Guide"

        mW4Name = "W-4"
        mW4Link = "http://www.irs.gov/pub/irs-pdf/fw4.pdf"

        InitEmpTaxes()
        InitEmperTaxes()


    End Sub

End Class

Public NotInheritable Class alteviaID2001
    Inherits alteviaTaxObject

    ''' <summary>
    ''' Like the fields above, these hide the base members of the same names. The constructor writes
    ''' the inherited copies through MyBase.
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

    ''' <summary>
    ''' Runs once per type before first use, so the tables, description and prompts below are built
    ''' once for all instances.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub

    Private Shared Sub Init()

        mTaxObjId = pbTaxObjId.ID
        mTaxObjName = "Idaho"

        mEffectiveDate = DateChange.ChangeDate("1-1-2020")
        mImplementationDate = System.DateTime.Parse("1-1-2020")

        ' These are assigned before InitWH so that DeftRate and the Flat % default pick up 0.07.
        mDeftSupRate = 0.07
        mBonusRate = 0.07
        mBonusRateTip = ""

        InitWH()
        InitOtherTaxes()

    End Sub

    Private Shared Sub InitWH()
        Dim aTD As alteviaTaxDefinition
        Dim aTB As alteviaTaxBracket
        Dim aTT As alteviaTaxTable

        aTD = New alteviaTaxDefinition()
        With aTD
            .TaxRateType = pbTaxRateType.Range
            .Name = "W/H"
            .ReqWholeDollarRound = True
            .DeftRate = mDeftSupRate

            .PreTaxRec = New alteviaPreTaxRecognizer(True)
            .PreTaxRec.RecognizePlan(pbPreTaxType.Section125) = True
            .PreTaxRec.RecognizePlan(pbPreTaxType.JBC127) = True ' HIPP is pre-tax 

            ' The "S" table, which the "N" status also uses, follows the same running-total rule.
            ' For example, 121 + (18362 − 16822) × 0.04625 = 192.23 → 192.
            aTT = .TaxTables.Add("S")
            aTB = aTT.Add(23754.0, 534.0, 0.06925)
            aTB = aTT.Add(19903.0, 279.0, 0.06625)
            aTB = aTT.Add(18362.0, 192.0, 0.05625)
            aTB = aTT.Add(16822.0, 121.0, 0.04625)
            aTB = aTT.Add(15281.0, 65.0, 0.03625)
            aTB = aTT.Add(13741.0, 17.0, 0.03125)
            aTB = aTT.Add(12200.0, 0.0, 0.01125)
            aTB = aTT.Add(0.0, 0.0, 0.0)


            ' The thresholds are double those in "S" and the rates are identical. For example,
            ' 47508 = 2 × 23754, with 0.06925 at the top of both tables.
            aTT = aTD.TaxTables.Add("M")
            aTB = aTT.Add(47508.0, 1068.0, 0.06925)
            aTB = aTT.Add(39806.0, 558.0, 0.06625)
            aTB = aTT.Add(36724.0, 385.0, 0.05625)
            aTB = aTT.Add(33644.0, 243.0, 0.04625)
            aTB = aTT.Add(30562.0, 131.0, 0.03625)
            aTB = aTT.Add(27482.0, 35.0, 0.03125)
            aTB = aTT.Add(24400.0, 0.0, 0.01125)
            aTB = aTT.Add(0.0, 0.0, 0.0)

        End With

        Dim aTDsc As New alteviaTaxDescription()
        With aTDsc
            .ExcludeCode = pbExclude.WH
            .ShortName = "W/H"
            mEmpTaxDecs.Add(aTDsc)

            .LongName = "Withholding Tax"
            .TaxDefinitions = New alteviaTaxDefinitions()
            .TaxType = pbTaxType.WH
            .TaxDefinitions.Add(aTD)

            ' build status prompt
            Dim aPL As New alteviaPickList()
            aPL.Add("S", "Single/HofH")
            aPL.Add("M", "Married")
            ' TaxTableKey "S" sends NR-Alien onto the Single table, because no "N" table exists.
            ' The code "N" is then checked in OtherPreTaxCredit to add the NRA wage amount.
            aPL.Add("N", "NR-Alien", TaxTableKey:="S")
            aPL.Add("L", "L-Flat %")
            aPL.Add("X", "Exempt")

            Dim aP As New alteviaPrompt()
            aP.PickList = aPL
            aP.Desc = "Status"
            aP.Type = pbPromptType.pbMarital
            aP.ValueType = pbPromptValueType.Tax
            aP.DeftValue = "M"
            .UIPrompts.Add(aP)

            Dim pStatus As alteviaPrompt = aP

            aP = New alteviaPrompt()
            aP.Desc = "Qualifying Children"
            aP.Type = pbPromptType.OtherCredit
            aP.SubType = pbPromptSubType.ID
            aP.ValueType = pbPromptValueType.Currency
            aP.DeftValue = 0
            aP.AssocValue = mStdAllow
            aP.PromptWhen = pbPromptWhen.Basic
            aP.DependentsOnPrompt = pStatus
            ' N joins X and L among the Status codes that this prompt depends on.
            aP.DependentsOnValuesArray = New ArrayList(3)
            aP.DependentsOnValuesArray.Add("X")
            aP.DependentsOnValuesArray.Add("N")
            aP.DependentsOnValuesArray.Add("L")
            .UIPrompts.Add(aP)

            aP = New alteviaPrompt()
            aP.Desc = "Flat %"
            aP.Type = pbPromptType.pbSuplemental
            aP.ValueType = pbPromptValueType.Percent
            aP.DeftValue = mDeftSupRate
            aP.PromptWhen = pbPromptWhen.Advanced
            aP.DependentsOnPrompt = pStatus
            aP.DependentsOnValuesArray = New ArrayList(1)
            aP.DependentsOnValuesArray.Add("L")
            .UIPrompts.Add(aP)

            'supplemental withholding prompt
            aP = New alteviaPrompt()
            aP.Desc = "Added W/H"
            aP.Type = pbPromptType.Prepayment
            aP.ValueType = pbPromptValueType.Currency
            aP.DeftValue = 0
            .UIPrompts.Add(aP)


        End With
    End Sub

    Private Shared Sub InitOtherTaxes()

    End Sub
    Private Const mStdAllow As Double = 2960.0

    ''' <summary>
    ''' Shared data is copied into the base fields with MyBase before the links, names and
    ''' per-instance taxes are set.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)
        MyBase.New()
        mIsDemo = IsDemo

        '' Set shared data
        MyBase.mImplementationDate = mImplementationDate
        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate
        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs
        MyBase.mDeftSupRate = mDeftSupRate
        MyBase.mBonusRate = mBonusRate
        MyBase.mBonusRateTip = mBonusRateTip

        '' Now initialize instance data

        mTaxGuideLink = "https://tax.idaho.gov/pubs/EPB00006_04-27-2018.pdf"
        mTaxGuideName = "Withholding Tax Guide"
        mW4Name = "W-4"
        mW4Link = "http://www.irs.gov/pub/irs-pdf/fw4.pdf"

        InitEmpTaxes()
        InitEmperTaxes()

    End Sub
    ''' <summary>
    ''' This is the add-on used for any pay period other than semimonthly or biweekly.
    ''' </summary>
    Private Const NRAWageAdjustment As Double = 864.0
    ''' <summary>
    ''' The amount is chosen by mPayPeriodMgr.Period: 884 for semimonthly, 858 for biweekly, and 864
    ''' for anything else.
    ''' </summary>
    Private Function GetNRAWageAdjustment() As Double
        Select Case mPayPeriodMgr.Period
            Case pbPeriodWorked.Semimonthly
                Return 884.0
            Case pbPeriodWorked.Biweekly
                Return 858.0
            Case Else
                Return NRAWageAdjustment
        End Select
    End Function

    ''' <summary>
    ''' When mDescCalc is set, the whole job goes to OtherPreTaxCreditDesc, which applies the same
    ''' add-on and logs it; otherwise the add-on is applied without logging. Only the status whose
    ''' code is "N" changes earnings. For example, biweekly earnings of 1500 become 2358, while S,
    ''' M, L and X are left unchanged.
    ''' </summary>
    Protected Overrides Sub OtherPreTaxCredit(ByVal TheTax As alteviaTax)

        If mDescCalc Then
            OtherPreTaxCreditDesc(TheTax)
        Else

            Dim aCodeDesp As alteviaCodeDescPair

            With TheTax
                ' Looks up the selected entry in the Status prompt's pick list through
                ' MaritalIndex and SelectedStatus. The test therefore uses the code, not the
                ' display text "NR-Alien".
                aCodeDesp = .TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList(.SelectedStatus)

                ' Under Option Compare Text this test also matches a lowercase "n".
                If aCodeDesp.Code = "N" Then
                    .TaxableEarnings += GetNRAWageAdjustment()
                End If
            End With
        End If


    End Sub

    ''' <summary>
    ''' Applies the same NRA add-on as OtherPreTaxCredit and writes one CalcDesc line. Any other
    ''' status leaves both earnings and CalcDesc unchanged.
    ''' </summary>
    Protected Overrides Sub OtherPreTaxCreditDesc(TheTax As alteviaTax)

        Dim anOtherPreTaxCreditDesc As String = ""


        With TheTax
            Dim aCodeDesp As alteviaCodeDescPair

            aCodeDesp = .TaxDescription.UIPrompts(.TaxDescription.MaritalIndex).PickList(.SelectedStatus)

            If aCodeDesp.Code = "N" Then
                ' Earnings are captured before the add-on so the message can show both before and
                ' after. For example, semimonthly earnings of 2,000.00 plus 884.00 give 2,884.00.
                Dim aPrevNRATaxableEarnings As Double = .TaxableEarnings
                Dim aNRAAdjustment As Double = GetNRAWageAdjustment()
                .TaxableEarnings += GetNRAWageAdjustment()
                anOtherPreTaxCreditDesc = String.Format("For NR-Alien: adding {0:C} to adjusted earnings of {1:C} to get total taxable earnings of {2:C}.",
                                                        aNRAAdjustment, aPrevNRATaxableEarnings, TheTax.TaxableEarnings)
                .CalcDesc.Add(anOtherPreTaxCreditDesc)
            End If

        End With
    End Sub

End Class
