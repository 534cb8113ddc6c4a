Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices
#Region "enum pbError"
''' <summary>
''' Values count up from 1001 in declaration order, so CantConvertArgumentToBoolean is 1027.
''' Inserting a member mid-list renumbers every code after it.
''' </summary>
Public Enum pbError 'Numeric Error Values
    MissingOrInvalidLicenseFile = 1001
    RateOutOfRange
    CantAddEarnLine
    WeeksOutOfRange
    BadMaritalStatus
    AllowanceIsNegative
    AllowancesOutOfRange
    BadLocalTaxIndex
    TaxDefinitionNotFound
    MaritalStatusDescNotFound
    CantAddTaxDef
    StateNotFound
    TaxBracketNotFound
    TaxTableNotFound
    CantSetRateNoSelectedDef
    CantSetRateForSelectedTaxType
    BadLineNoForGrossUp
    BadSelectedTaxTable
    RateForSelectedTaxTypeNotAvailable
    BadStateAbr
    CantSolveGrossUp
    MiscSelectionNotFound
    NumericValueRequired
    StringValueRequired
    NoCatalogForRequestedYear
    AdjustmentNotFound
    CantConvertArgumentToBoolean
    ' Other names the parts use for these members
    InvalidAllowances = AllowancesOutOfRange
    InvalidMaritalStatus = BadMaritalStatus
    InvalidTaxRate = RateOutOfRange
    MissingOrInvalidLicense = MissingOrInvalidLicenseFile
End Enum
#End Region

#Region "enum pbTaxObjId"
''' <summary>
''' Values are positions: pbFED is 0, pbAL 1, pbWY 52 and pbNoTaxObj 53. The order follows
''' jurisdiction names, not abbreviations, so pbIA comes after pbIN. Inserting a member shifts every
''' later index.
''' </summary>
Public Enum pbTaxObjId  'US Jurisdiction indexes
    pbFED           '  0	Federal
    pbAL
    pbAK
    pbAZ
    pbAR
    pbCA
    pbCO
    pbCT
    pbDE
    pbDC
    pbFL
    pbGA
    pbHI
    pbID
    pbIL
    pbIN
    pbIA
    pbKS
    pbKY
    pbLA
    pbME
    pbMD
    pbMA
    pbMI
    pbMN
    pbMS
    pbMO
    pbMT
    pbNE
    pbNV
    pbNH
    pbNJ
    pbNM
    pbNY
    pbNC
    pbND
    pbOH
    pbOK
    pbOR
    pbPA
    pbPR
    pbRI
    pbSC
    pbSD
    pbTN
    pbTX
    pbUT
    pbVT
    pbVA
    pbWA
    pbWV
    pbWI
    pbWY
    pbNoTaxObj      ' 53
    ' Other names the parts use for these members
    Arizona = pbAZ
    Federal = pbFED
    StateGeneric = pbNoTaxObj
End Enum

#End Region

#Region "enum pbExclude"
''' <summary>
''' Each code equals the bit position of its counterpart in pbExcludedFlags. FedWh is 6 and its flag
''' is &amp;H40 = 2^6; StEmployer3 is 19 and its flag is &amp;H80000 = 2^19. Reordering members
''' breaks that match.
''' </summary>
Public Enum pbExclude
    Plan401k
    Plan401kCatchup
    Plan125
    PlanHsa

    CalcDed1
    CalcDed2

    ' Fed Taxes
    FedWh
    FedAeic
    FedSS
    FedMC
    FedUI

    ' State Taxes
    StWh
    StAeic
    StLocal1
    StLocal2
    StLocal3
    StLocal4
    ' State Employer Taxes
    StEmployer1
    StEmployer2
    StEmployer3

    ' Other names the parts use for these members
    c125 = Plan125
    c401k = Plan401k
    cFed = FedWh
    cWH = StWh
    Is125 = Plan125
    Is401K = Plan401k
    Is401KCatchUp = Plan401kCatchup
    IsCalcDed1 = CalcDed1
    IsCalcDed2 = CalcDed2
    IsFedXMc = FedMC
    IsFedXSs = FedSS
    IsFedXWh = FedWh
    IsHSA = PlanHsa
    IsStateXOther1 = StLocal1
    IsStateXOther2 = StLocal2
    IsStateXOther3 = StLocal3
    IsStateXOther4 = StLocal4
    IsStateXWh = StWh
    pbFederal_IncomeTax = FedWh
    pbFederal_RefundableCreditType = FedUI
    pbLocal_NonRefundableTaxCreditType = StLocal4
    pbSILC = FedWh
    pbState_Withholding = StWh
    pbSUI = StWh
End Enum

#End Region

#Region "enum pbExcludedFlags"
''' <summary>
''' With Flags, members combine with Or into one mask. The twenty values are single bits from
''' &amp;H1 to &amp;H80000 and never overlap.
''' </summary>
<Flags()> _
Public Enum pbExcludedFlags ' N.B. These constant values were retired and moved under pbExclude (above)
        Plan401k = &H1                 ' 1 FPretax
        Plan401kCatchup = &H2          ' 2 FPretax2
        Plan125 = &H4                  ' 4 FPlan125
        PlanHsa = &H8                  ' 8 FPlanHsa

        CalcDed1 = &H10                ' FCalcDed1
        CalcDed2 = &H20                ' FCalcDed2

        FedWh = &H40                   ' 64 FFedTax
        FedAeic = &H80                 ' FFedAeic
        FedSS = &H100                   ' FFICATax
        FedMC = &H200                   ' FFICATax2
        FedUI = &H400                  ' FFUTATax
        StateWh = &H800       ' 2048 FStTax
        StateAeic = &H1000              ' FStAeic
        StateOther1 = &H2000             ' FStLocal1
        StateOther2 = &H4000             ' FStLocal2
        StateOther3 = &H8000             ' FStLocal3
        StateOther4 = &H10000            ' FStLocal4

        StateEmployer1 = &H20000          ' FStEmployer1
        StateEmployer2 = &H40000          ' FStEmployer2
        StateEmployer3 = &H80000          ' FStEmployer3


End Enum

#End Region

#Region "enum pbOtherPeriodUnits"
Public Enum pbOtherPeriodUnits
    Days
    Weeks
    Months
End Enum
#End Region

#Region "enum pbPeriodWorked"
Public Enum pbPeriodWorked

    Daily
    Weekly
    BiWeekly
    SemiMonthly
    Monthly
    Quarterly
    SemiAnnually
    Annually
    FiftyThreeChecksPerYear
    TwentySevenChecksPerYear

    Other 'unique number of periods
End Enum

#End Region

#Region "enum pbPreTaxType"
Public Enum pbPreTaxType
    Plan401k
    Plan401kCatchUp

    Plan125
    PlanHSA

    PlanCU125
    PlanCUHSA

    PlanSSM125
    PlanSSMHSA

    PlanDP125
    PlanDPHSA
    ' Other names the parts use for these members
    c125Plan = Plan125
    c401k = Plan401k
    cDisabilityHSAPlan = PlanDPHSA
    cDisabilityTaxtaxable125Plan = PlanDP125
    cHSAPlan = PlanHSA
    cStateUnemployment125Plan = PlanCU125
    cStateUnemploymentHSAPlan = PlanCUHSA
    cSupplementalState125Plan = PlanSSM125
    cSupplementalStateHSAPlan = PlanSSMHSA
    PreTaxLiving = PlanDPHSA
    PreTaxMedical = Plan125
    Section401K = Plan401k
End Enum
#End Region

#Region "enum pbPromptSubType"

Public Enum pbPromptSubType
  pbNoSubType         ' 0
  pbPreTaxQuantity    ' 1
  pbPreTaxAmount      ' 2
  pbPostTaxQuantity   ' 3
  pbPostTaxAmount     ' 4
  ' Other names the parts use for these members
  Dollars = pbPreTaxAmount
  pbAllowanceAmount = pbPreTaxAmount
  pbAllowanceCount = pbPreTaxQuantity
  pbETC = pbPostTaxQuantity
  pbLIFOCredit = pbPreTaxQuantity
  pbpctCredit = pbPreTaxAmount
  pbPersonalExemption = pbPostTaxAmount
  pbRateCredit = pbPostTaxQuantity
  pbUnitCredit = pbPostTaxAmount
End Enum

#End Region

#Region "enum pbPromptType"

Public Enum pbPromptType
  pbMarital  '0  Maps to crtldMarital
  pbAllowance  '1  Maps to crtldAllowances
  pbSuplemental  '2  Maps to crtldSuplemental
  pbAddedWh  '3
  pbPickLocality  '4  Maps to crtldPickLocality
  pbPickListOther  '5  Maps to crtldPickTax
  pbRate  '6
  pbAmount  '7  ' Hspace   VerticalSpace   withHeader
  pbYesNo  '8  No Use one of the other radio button collections.
  pbUpDownNum ' 9
  ' Other names the parts use for these members
  Allowance = pbAllowance
  pbAddedAmtPromptCode = pbAddedWh
  pbCheckBox = pbYesNo
  pbDropDown = pbPickListOther
  pbMaritalStatus = pbMarital
  pbMaritalStatusCode = pbMarital
  pbOverRideRateCode = pbSuplemental
  pbSelectDefPromptCode = pbRate
  pbSelectStateTaxType = pbPickListOther
  pbSelectTaxTable = pbPickLocality
  pbSupRate = pbSuplemental
  pbTextBox = pbRate
End Enum

#End Region

#Region "enum pbPromptValueType"

Public Enum pbPromptValueType
  pbString
  pbDouble
  pbRate
  pbInteger
  pbBoolean
  pbNumber
  ' Other names the parts use for these members
  pbAmount = pbDouble
  pbPercent = pbRate
End Enum

#End Region

#Region "enum pbPromptWhen"

Public Enum pbPromptWhen
  pbAlways
  pbHideWhenValue
  pbHideWhenNotValue
  pbNever
End Enum

#End Region

#Region "enum pbRounding"
''' <summary>
''' Values are explicit and not contiguous, so stored or compared values must be 0, 5 and 9.
''' </summary>
Public Enum pbRounding
    No = 0
    Recomended = 5
    Yes = 9
    ' Other names the parts use for these members
    NoCentsToWholeDollars = Recomended
    UpCentToWholeDollars = Yes
End Enum
#End Region

#Region "enum pbTaxRateType"

''' <summary>
''' Numbering starts at 1, so an unassigned variable of this type holds 0 and names no rate type.
''' </summary>
Public Enum pbTaxRateType
  pbStepRateTax = 1       '  Bracketed
  pbFlatRateTax = 2       '  Flat percent, calculated on amt provided.
  pbTaxWithMax = 3
  pbFlatRateNonCumlativeMax = 4
  pbFlatAmountTax = 5
  pbFlatAmountTaxAnnualized = 6
  pbPercentOfFed = 7
  pbPercentOfState = 8
  pbFlatRateAnnualMin = 9
  ' Other names the parts use for these members
  pbAnnualOverOneBracket = pbFlatRateNonCumlativeMax
  pbAnnualWithBaseTax = pbTaxWithMax
  pbAnnualWithMinWage = pbFlatRateAnnualMin
  pbBracketTax = pbStepRateTax
  pbFlatRate = pbFlatRateTax
  pbLocalTax7 = pbPercentOfState
  pbMaxTaxFlat = pbFlatAmountTax
  pbMaxTaxFlatMonthly = pbFlatAmountTaxAnnualized
  pbStateAddonFederalTax = pbPercentOfFed
End Enum

#End Region

#Region "enum pbTaxType "

''' <summary>
''' Values are sparse (1, 2, 5, 10), and 0, the default of an unassigned variable, names no tax
''' type.
''' </summary>
Public Enum pbTaxType
  'UI and Social Security are included in their modules as their needs vary greatly from one state to another.
  '  Income Taxes
  pbWhTax = 1
  pbAEIC = 2
  'Non-Annualizing Taxes
  pbOtherEntityTax = 5
  pbLocalTax = 10
  ' Other names the parts use for these members
  EIC = pbAEIC
  pbAEICRefund = pbAEIC
  pbLocal = pbLocalTax
  pbStateTax = pbWhTax
  pbSUTA = pbOtherEntityTax
  pbWH = pbWhTax
  W2 = pbWhTax
End Enum

#End Region
