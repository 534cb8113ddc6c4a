' Sets up one state's withholding and overrides two steps of the base tax calculation. Init, run
' by the Shared constructor, sets identity, a 6% default and bonus rate, and mFedTaxAmtsNeeded,
' then InitWH builds a single N bracket table with its status prompts. The Friend constructor
' copies these into the base before calling InitEmpTaxes and InitEmperTaxes. During calculation,
' StandardExemption removes one of two fixed deductions chosen from PromptValues(1), and
' OtherPreTaxCredit removes annualized federal withholding scaled by this state's share of federal
' earnings. Each has a Desc twin that makes the same change while writing explanation lines to
' CalcDesc.
Option Compare Text
#Region " References "
Imports Altevia.TaxEngine.TaxObjects

Imports Altevia.TaxEngine.pbInterfaces2

#End Region

Public NotInheritable Class alteviaIA0601
'#############################################################################################
#Region " PShell Object Identification "
    Inherits alteviaTaxObject
#End Region

#Region " Declarations "
    '==============================================================================================================================
    'NOTE:  All Shared variables are initialized when the 'Shared New()' is called.  Shared New() calls 'Init()'.

    Private Shared mTaxObjId As pbTaxObjId
    ''' <summary>
    ''' Set only during Init and its helpers and copied to the base by each instance constructor.
    ''' </summary>
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    ''' <summary>
    ''' Set True in Init and passed to the base; OtherPreTaxCredit and its Desc twin read federal
    ''' withholding from mFedTaxObj.
    ''' </summary>
    Private Shared mFedTaxAmtsNeeded As Boolean

    ''' <summary>
    ''' Used only as the Exemptions prompt's AssocValue; the deductions StandardExemption applies
    ''' are the literals 4060 and 1650, not this value.
    ''' </summary>
    Private Const mStdAllow As Double = 40

#End Region

#Region "Constructor"

    '-------------------------------------------------------------------------------------------------------------
    '   "Init()" Is called once inside the 'Shared Sub New()' constructor.  
    '   Init() sets all shared (static) variables.  Since all instances of an object of this 
    '   type will have the same settings these do not need to be set again in the instance constructor.
    '   unique settings for each instance (usually based on constructor parameters) should be set 
    '   in the instance constructor.  
    '-------------------------------------------------------------------------------------------------------------
    Shared Sub New()
        Init()
    End Sub

#End Region

#Region "Initialization"
    '############################################################################################################
    '### Start State Tax Settings here 
    '############################################################################################################
    Private Shared Sub Init()


        mTaxObjId = pbInterfaces2.pbTaxObjId.IA0601
        mTaxObjName = "Iowa"
        mEffectiveDate = DateChange.ChangeDate("1-1-2006")
        mImplementationDate = DateChange.ChangeDate("1-1-2006")
        ' 0.06 feeds DeftRate and the Flat % prompt default; mBonusRate holds its own 0.06, so
        ' changing one leaves the other unchanged.
        mDeftSupRate = 0.06
        mBonusRate = 0.06
        mBonusRateTip = ""
        mFedTaxAmtsNeeded = True
 
        InitWH()
        InitOtherTaxes()
     
    End Sub

    Private Shared Sub InitWH()
        Dim theTaxDef As New alteviaTaxDefinition
        With theTaxDef
            .TaxRateType = pbInterfaces2.pbTaxRateType.OneLookup
            .Name = "W/H"
            .ReqWholeDollarRound = False

            .DeftRate = mDeftSupRate
            .PreTaxRec = New alteviaPreTaxRecognizer(True)
            .PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.PreTaxCommuter) = True
            .PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.PreTaxCafeteria) = True
            '** Structure the  Tax Table
            Dim theTable As alteviaTaxTable
            ' ### Start Tax Table [N] 
            theTable = .TaxTables.Add("N")
            Dim theBracket As alteviaTaxBracket
             
            ' Thresholds fall from 58500 to 0, and each middle value is the exact running total of
            ' the bands below, e.g. 2152.28 + (58500 − 39000) × 0.0792 = 3696.68. Changing a rate
            ' therefore means recomputing every higher base.
            theBracket = theTable.Add(58500, 3696.68, 0.0898)
            theBracket = theTable.Add(39000, 2152.28, 0.0792)
            theBracket = theTable.Add(26000, 1268.28, 0.0680)
            theBracket = theTable.Add(19500, 847.08, 0.0648)
            theBracket = theTable.Add(11700, 369.72, 0.0612)
            ' 77.22 + (11700 − 5200) × 0.045 = 369.72; the first base comes from 1300 × 0.0036 =
            ' 4.68.
            theBracket = theTable.Add(5200, 77.22, 0.0450)
            theBracket = theTable.Add(2600, 14.04, 0.0243)
            theBracket = theTable.Add(1300, 4.68, 0.0072)
            theBracket = theTable.Add(0, 0, 0.0036)

        End With

        Dim theTaxDesc As New alteviaTaxDescription
        With theTaxDesc

            .ExcludeCode = pbInterfaces2.pbExclude.Withholding
            .ShortName = "W/H"
            mEmpTaxDecs.Add(theTaxDesc)

            .LongName = "Withholding Tax"
            .TaxDefinitions = New alteviaTaxDefinitions
            .TaxType = pbInterfaces2.pbTaxType.Withholding
            .TaxDefinitions.Add(theTaxDef)

            Dim thePickList As New alteviaPickList
            ' N is the only code with a bracket table; L and X have none.
            thePickList.Add("N", "Normal")
            thePickList.Add("L", "L-Flat %")
            thePickList.Add("X", "Exempt")

            Dim theStatusPrompt As New alteviaPrompt
            theStatusPrompt.PickList = thePickList
            theStatusPrompt.Desc = "Status"
            theStatusPrompt.Type = pbInterfaces2.pbPromptType.PickList
            theStatusPrompt.ValueType = pbInterfaces2.pbPromptValueType.AlphaNumeric
            theStatusPrompt.DeftValue = "N"
            .UIPrompts.Add(theStatusPrompt)

            Dim thePrompt As alteviaPrompt
            thePrompt = New alteviaPrompt
            thePrompt.Desc = "Exemptions"
            thePrompt.Type = pbInterfaces2.pbPromptType.TextReadOnly
            ' Uses the StandardExemption subtype rather than pbPreTaxQuantity, and is tied to
            ' Status for X and L.
            thePrompt.SubType = pbInterfaces2.pbPromptSubType.StandardExemption
            thePrompt.ValueType = pbInterfaces2.pbPromptValueType.NonNegative
            thePrompt.DeftValue = 0
            thePrompt.AssocValue = mStdAllow
            thePrompt.PromptWhen = pbInterfaces2.pbPromptWhen.ValueChangeOrNew
            thePrompt.DependentsOnPrompt = theStatusPrompt
            thePrompt.DependentsOnValuesArray = New ArrayList(2)
            thePrompt.DependentsOnValuesArray.Add("X")
            thePrompt.DependentsOnValuesArray.Add("L")
            .UIPrompts.Add(thePrompt)

            thePrompt = New alteviaPrompt
            thePrompt.Desc = "Flat %"
            thePrompt.Type = pbInterfaces2.pbPromptType.EditableText
            thePrompt.ValueType = pbInterfaces2.pbPromptValueType.Decimal
            thePrompt.DeftValue = mDeftSupRate
            thePrompt.PromptWhen = pbInterfaces2.pbPromptWhen.ValueChangeAndNew
            thePrompt.DependentsOnPrompt = theStatusPrompt
            thePrompt.DependentsOnValuesArray = New ArrayList(1)
            thePrompt.DependentsOnValuesArray.Add("L")
            .UIPrompts.Add(thePrompt)

            thePrompt = New alteviaPrompt
            ' Not tied to the Status prompt.
            thePrompt.Desc = "Added W/H"
            thePrompt.Type = pbInterfaces2.pbPromptType.Money
            thePrompt.ValueType = pbInterfaces2.pbPromptValueType.Money
            thePrompt.DeftValue = 0
            .UIPrompts.Add(thePrompt)

        End With
    End Sub

    ''' <summary>
    ''' Adds nothing, so withholding is the only description in mEmpTaxDecs.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()
      
    End Sub

    '############################################################################################################
    '### End State Tax Settings 
    '############################################################################################################

#End Region

#Region " Instance Constructor "
    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo
        ' N is the default status and the only code with a bracket table.
        mDemoStatus = "N"

        'BaseInit
        MyBase.mImplementationDate = alteviaIA0601.mImplementationDate
        MyBase.mTaxObjId = alteviaIA0601.mTaxObjId
        MyBase.mTaxObjName = alteviaIA0601.mTaxObjName
        MyBase.mEffectiveDate = alteviaIA0601.mEffectiveDate
        MyBase.mEmpTaxDecs = alteviaIA0601.mEmpTaxDecs
        MyBase.mEmperTaxDecs = alteviaIA0601.mEmperTaxDecs
        MyBase.mDeftSupRate = alteviaIA0601.mDeftSupRate
        MyBase.mBonusRate = alteviaIA0601.mBonusRate
        MyBase.mBonusRateTip = alteviaIA0601.mBonusRateTip
        ' The one base field this class fills beyond the common set, taken from Init.
        MyBase.mFedTaxAmtsNeeded = alteviaIA0601.mFedTaxAmtsNeeded
        mW4Link = "http://www.iowa.gov/tax/forms/1344019.pdf"
        mW4Name = "IA W-4"
        mTaxGuideLink = "http://www.iowa.gov/tax/forms/44001.pdf"
        mTaxGuideName = "Withholding Yax Guide"

        ' Called last so both see every base field already set.
        InitEmpTaxes()
        InitEmperTaxes()

    End Sub

#End Region

#Region " Tax Overides "

    ''' <summary>
    ''' Subtracts a fixed standard deduction chosen from PromptValues(1): a value above 1 gives
    ''' 4060, otherwise 1650, and the result is then floored at zero. E.g. a value of 2 with taxable
    ''' 30000 leaves 25940, and a value of 1 with taxable 1200 would reach −450 and is set to 0.
    ''' </summary>
    Protected Overrides Sub StandardExemption(ByVal TheTax As alteviaTax)
        'Standard Deduction (per federal)  federal must have INDOL > $1 for this to kick in.
        Dim StdAllow As Double = 0

        'Note **: a. amt should only be applied ** 
        'if INDOL (non-PIT taxes) is > $1
        With TheTax
            
            ' Strictly greater than 1, so exactly 1 takes the lower amount.
            If CDbl(.PromptValues(1)) > 1 Then  '1 is num of fed exemptions 
                StdAllow = 4060
            Else
                StdAllow = 1650
            End If  

            ' Floored so a deduction larger than the earnings never leaves a negative taxable
            ' amount for later steps.
            .TaxableEarnings -= StdAllow
            If .TaxableEarnings < 0 Then
                .TaxableEarnings = 0
            End If
        End With

    End Sub
    ''' <summary>
    ''' Applies the same deduction as StandardExemption while recording which amount was chosen and
    ''' the before-and-after figures; the literals 4060 and 1650 appear in both methods and must be
    ''' changed together.
    ''' </summary>
    Protected Overrides Sub StandardExemptionDesc(ByVal TheTax As alteviaTax)
        Dim theDesc As String = ""
        Dim TestMoney As Double
        Dim StdAllow As Double
        With TheTax

            If CDbl(.PromptValues(1)) > 1 Then '1 is numb of fed exemptions 
                StdAllow = 4060
                theDesc = "Claiming 2 or more exemptions; Standard deduction is $4,060"
            Else
                StdAllow = 1650
                theDesc = "Claiming 1 or less exemptions; Standard deduction is $1,650"
            End If

            .CalcDesc.Add(theDesc)
            ' Kept so the second line can show the amount before the deduction.
            TestMoney = .TaxableEarnings
            .TaxableEarnings -= StdAllow

            If .TaxableEarnings < 0 Then
                .TaxableEarnings = 0
            End If
            ' E.g. 30000 less 4060 yields a line with 30000 and 25940 in the current culture's
            ' currency format and 4060 with two decimals between them.
            theDesc = String.Format("{0:C} reduced by Standard deduction of {1:N2} is {2:C}", TestMoney, StdAllow, .TaxableEarnings)
            .CalcDesc.Add(theDesc)
        End With
    End Sub

    ''' <summary>
    ''' Reduces taxable earnings by federal withholding: the first federal employee tax is made
    ''' positive, annualized, scaled by this state's earnings over federal earnings and rounded to
    ''' cents once. E.g. 60000 state earnings over 80000 federal give 0.75, so if Annualize returns
    ''' 8000, 6000 is subtracted.
    ''' </summary>
    Protected Overrides Sub OtherPreTaxCredit(ByVal TheTax As alteviaTax)
        Dim TotalEarnings As Double = mEarningsWrapper.GetTotalEarnings(pbInterfaces2.pbTaxObjId.Federal)
        Dim TaxEarnings As Double
        Dim FedWH As Double
        Dim ProrateFactor As Double

        TaxEarnings = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
        ProrateFactor = 1
        ' With zero federal earnings the factor stays 1 instead of dividing by zero.
        If TotalEarnings <> 0 Then ProrateFactor = TaxEarnings / TotalEarnings
        FedWH = mFedTaxObj.EmployeeTaxes(0).Tax
        ' The sign is dropped, so a negative stored tax reduces earnings by the same amount as a
        ' positive one.
        If FedWH < 0 Then FedWH = -1 * FedWH
        FedWH = Annualize(FedWH)
        With TheTax
            ' AwayFromZero rounds exact midpoints up in magnitude instead of to the even cent.
            .TaxableEarnings -= Math.Round(FedWH * ProrateFactor, 2, MidpointRounding.AwayFromZero)
            If TheTax.TaxableEarnings < 0 Then
                TheTax.TaxableEarnings = 0
            End If
        End With
    End Sub
    ''' <summary>
    ''' Mirrors OtherPreTaxCredit while writing CalcDesc lines. The amount it subtracts,
    ''' Annualize(FedWH) × factor rounded to cents, is the same figure, so both leave equal taxable
    ''' earnings.
    ''' </summary>
    Protected Overrides Sub OtherPreTaxCreditDesc(ByVal TheTax As alteviaTax)
        Dim theDesc As String = ""
        Dim TheMoney As Double
        Dim FedWH As Double
        Dim ProrateAmt As Double
        Dim TotalEarnings As Double
        Dim TaxEarnings As Double
        Dim ProrateFactor As Double
        Dim TestMoney As Double

        With TheTax
            
            TotalEarnings = mEarningsWrapper.GetTotalEarnings(pbInterfaces2.pbTaxObjId.Federal)
            TaxEarnings = mEarningsWrapper.GetTotalEarnings(mTaxObjId)
            ProrateFactor = 1
            ' Same zero guard as OtherPreTaxCredit.
            If TotalEarnings <> 0 Then ProrateFactor = TaxEarnings / TotalEarnings

            FedWH = mFedTaxObj.EmployeeTaxes(0).Tax
            If FedWH < 0 Then FedWH = -1 * FedWH
            ' ProrateAmt prorates the per-period withholding before any annualizing and is used
            ' only in the text, never subtracted.
            ProrateAmt = Math.Round(FedWH * ProrateFactor, 2, MidpointRounding.AwayFromZero)

            ' Written only when the factor is not 1; a factor of 0.75 shows as 75.00%.
            If ProrateFactor <> 1 Then
                theDesc = String.Format("Prorated ({0:F}%) of Federal W/H of {1:C} is {2:C}", (ProrateFactor * 100), FedWH, ProrateAmt)
                .CalcDesc.Add(theDesc)
            End If
             
            ' This is the amount subtracted below, the same as in OtherPreTaxCredit.
            TheMoney = Math.Round(Annualize(FedWH) * ProrateFactor, 2, MidpointRounding.AwayFromZero)
            theDesc = String.Format("Federal witholding of {0:C} annualized is {1:C}", ProrateAmt, TheMoney)
            .CalcDesc.Add(theDesc)

            TestMoney = .TaxableEarnings
            .TaxableEarnings -= TheMoney
            If TheTax.TaxableEarnings < 0 Then
                TheTax.TaxableEarnings = 0
            End If
            ' Records the before figure, the amount removed and the floored result.
            theDesc = String.Format("{0:C} reduced by {1:C} is {2:C}", TestMoney, TheMoney, .TaxableEarnings)
            .CalcDesc.Add(theDesc)
        End With

    End Sub
#End Region

End Class
