Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices
#Region "enum pbError"
''' <summary>
''' Values count up from 1001 in declaration order, so CantConvertArgumentToBoolean is 1027.
''' Inserting a member mid-list renumbers every code after it.
''' </summary>
Public Enum pbError 'Numeric Error Values
    ''' <summary>
    ''' MissingOrInvalidLicenseFile sets the base at 1001. Each later member without an explicit
    ''' value takes the previous value plus one. So RateOutOfRange is 1002, BadLocalTaxIndex 1008
    ''' and StateNotFound 1012. A caller that stores or compares raw numbers depends on this exact
    ''' order.
    ''' </summary>
    MissingOrInvalidLicenseFile = 1001
    RateOutOfRange
    CantAddEarnLine
    WeeksOutOfRange
    ''' <summary>
    ''' BadMaritalStatus is 1005. The alias InvalidMaritalStatus below holds the same value, so a
    ''' comparison against either name matches this one code.
    ''' </summary>
    BadMaritalStatus
    AllowanceIsNegative
    ''' <summary>
    ''' AllowanceIsNegative is 1006 and AllowancesOutOfRange 1007. They stay separate codes, and the
    ''' alias InvalidAllowances resolves only to the range error (1007), not to the negative-value
    ''' error.
    ''' </summary>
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
    ''' <summary>
    ''' BadLineNoForGrossUp is 1017 and CantSolveGrossUp is 1021. The two gross-up codes are not
    ''' adjacent, so no single numeric range covers both without also taking in 1018 to 1020.
    ''' </summary>
    BadLineNoForGrossUp
    BadSelectedTaxTable
    RateForSelectedTaxTypeNotAvailable
    BadStateAbr
    CantSolveGrossUp
    MiscSelectionNotFound
    ''' <summary>
    ''' NumericValueRequired is 1023 and StringValueRequired is 1024. CantConvertArgumentToBoolean,
    ''' at 1027, is the last counted member and the highest value in the enum.
    ''' </summary>
    NumericValueRequired
    StringValueRequired
    NoCatalogForRequestedYear
    AdjustmentNotFound
    CantConvertArgumentToBoolean
    ' Other names the parts use for these members
    InvalidAllowances = AllowancesOutOfRange
    ''' <summary>
    ''' The aliases add no codes. InvalidAllowances is 1007, InvalidMaritalStatus 1005,
    ''' InvalidTaxRate 1002 and MissingOrInvalidLicense 1001. Two names share each of these values,
    ''' so Enum.ToString or Enum.GetName on such a code may return either name. Code that logs or
    ''' compares names cannot rely on which one appears.
    ''' </summary>
    InvalidMaritalStatus = BadMaritalStatus
    InvalidTaxRate = RateOutOfRange
    ''' <summary>
    ''' These aliases carry explicit values. A member added after MissingOrInvalidLicense with no
    ''' "=" would therefore take 1002 and equal RateOutOfRange, rather than continuing from 1027. A
    ''' new code at the end needs an explicit value to land at 1028.
    ''' </summary>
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
    ''' <summary>
    ''' pbFED is 0, which is also the default of any unassigned pbTaxObjId variable or field, so an
    ''' uninitialized value reads as Federal. The aliases Blank, None, NotSet and Individual also
    ''' resolve to 0 and compare equal to pbFED.
    ''' </summary>
    pbFED           '  0	Federal
    pbAL
    pbAK
    pbAZ
    pbAR
    pbCA
    pbCO
    pbCT
    pbDE
    ''' <summary>
    ''' pbDC is 9. It sits between pbDE (8) and pbFL (10) because the District of Columbia sorts
    ''' there by name, which shifts every later state one place higher than a states-only list
    ''' would.
    ''' </summary>
    pbDC
    pbFL
    pbGA
    pbHI
    pbID
    pbIL
    ''' <summary>
    ''' pbIN is 15 and pbIA 16, because Indiana sorts before Iowa by name. Sorting these values is
    ''' therefore not the same as sorting by two-letter code.
    ''' </summary>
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
    ''' <summary>
    ''' pbPR is 40. Puerto Rico is counted inside the sequence, so every index from pbRI (41) to
    ''' pbWY (52) is one higher than it would be without it.
    ''' </summary>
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
    ''' <summary>
    ''' pbNoTaxObj is 53. That is one past pbWY and equal to the number of members before it, so it
    ''' falls outside the jurisdiction range 0 to 52. NoAddOn, NoTaxObj, NoTaxRates and StateGeneric
    ''' are aliases of it.
    ''' </summary>
    pbNoTaxObj      ' 53
    ' Other names the parts use for these members
    aIL = pbIL
    ''' <summary>
    ''' Every name from here on is an alias. It reuses one of the values 0 to 53 above and adds no
    ''' index. Enum.GetNames therefore returns far more names than there are jurisdictions.
    ''' Enum.GetName or ToString on a value such as 5 may return any of its names, for example pbCA,
    ''' CA, California or CA2501.
    ''' </summary>
    AK = pbAK
    AK_Form_0_1401 = pbAK
    AL = pbAL
    AL_Form_40_1301 = pbAL
    Alabama = pbAL
    Alaska = pbAK
    alteviaDE = pbDE
    alteviaMD_28494 = pbMD
    alteviaTaxObjIA = pbIA
    alteviaTaxObjID = pbID
    AR = pbAR
    AR_Form_AR1000f_0301 = pbAR
    Arizona = pbAZ
    Arkansas = pbAR
    AZ = pbAZ
    AZ_Form_140_1101 = pbAZ
    ''' <summary>
    ''' Blank resolves to pbFED (0), not pbNoTaxObj (53), so a blank selection cannot be told apart
    ''' from Federal by value.
    ''' </summary>
    Blank = pbFED
    CA = pbCA
    CA2501 = pbCA
    CA_Form_540_1401 = pbCA
    California = pbCA
    CO = pbCO
    CO2401 = pbCO
    CO_Form_104_1401 = pbCO
    Colorado = pbCO
    Connecticut = pbCT
    CT = pbCT
    CT_Form_CT_1040_1401 = pbCT
    DC = pbDC
    DC_Form_D_40_1401 = pbDC
    DE = pbDE
    Delaware = pbDE
    DistrictOfColumbia = pbDC
    Fed = pbFED
    Federal = pbFED
    FL = pbFL
    FL_Form_0_0701 = pbFL
    Florida = pbFL
    GA = pbGA
    GA0401 = pbGA
    GA_Form_500_1301 = pbGA
    Georgia = pbGA
    Hawaii = pbHI
    HI = pbHI
    HI1201 = pbHI
    HI_Form_N_11_1401 = pbHI
    IA = pbIA
    IA0601 = pbIA
    IA_Form_IA1040_1301 = pbIA
    ID = pbID
    ID_Form_43_B_1401 = pbID
    Idaho = pbID
    IL = pbIL
    IL_Form_IL1040_1401 = pbIL
    Illinois = pbIL
    ''' <summary>
    ''' [IN] is bracketed because In is a Visual Basic keyword. The brackets only escape the
    ''' identifier: the member is still written pbTaxObjId.IN and holds 15. [ME] (20) and [OR] (38)
    ''' below follow the same rule.
    ''' </summary>
    [IN] = pbIN
    IN_Form_IT40_1401 = pbIN
    Indiana = pbIN
    Individual = pbFED
    Iowa = pbIA
    Kansas = pbKS
    Kentucky = pbKY
    KS = pbKS
    KS_Form_K40_1401 = pbKS
    KY = pbKY
    KY_740_1401 = pbKY
    LA = pbLA
    LA03 = pbLA
    LA_Form_IT540_0901 = pbLA
    LAState = pbLA
    Louisiana = pbLA
    MA = pbMA
    MA08 = pbMA
    MA_Form_1_1401 = pbMA
    Maine = pbME
    Maryland = pbMD
    Massachusetts = pbMA
    MAState = pbMA
    MD = pbMD
    MD1202 = pbMD
    MD_Form_Mdtax_1401 = pbMD
    [ME] = pbME
    ME_Form_1040ME_1401 = pbME
    MI = pbMI
    MI_Form_MI_1040_1401 = pbMI
    Michigan = pbMI
    Minnesota = pbMN
    Mississippi = pbMS
    Missouri = pbMO
    MN = pbMN
    MN_Form_M1_1401 = pbMN
    MO = pbMO
    MO_Form_MO1040_1401 = pbMO
    Montana = pbMT
    MS = pbMS
    MS_Form_80105_0301 = pbMS
    MT = pbMT
    MT0501 = pbMT
    MT_Form_2_0501 = pbMT
    mtArizona = pbAZ
    mtArkansas = pbAR
    NC = pbNC
    NC0801 = pbNC
    NC_Form_D400_1401 = pbNC
    ND = pbND
    ND1201 = pbND
    ND_Form_ND1_1401 = pbND
    NE = pbNE
    NE_Form_1040_N_1301 = pbNE
    Nebraska = pbNE
    Nevada = pbNV
    NewHampshire = pbNH
    NewJersey = pbNJ
    NewMexico = pbNM
    NewYork = pbNY
    NH = pbNH
    NH_Form_DP_10_0701 = pbNH
    NJ = pbNJ
    NJ_Form_NJ1040_1401 = pbNJ
    NM = pbNM
    NM_Form_PIT_1_1401 = pbNM
    NoAddOn = pbNoTaxObj
    ''' <summary>
    ''' None and NotSet resolve to 0 (pbFED), not to pbNoTaxObj. A value tested against None
    ''' therefore matches Federal, and only pbNoTaxObj and its aliases hold 53.
    ''' </summary>
    None = pbFED
    NorthCarolina = pbNC
    NorthDakota = pbND
    NoTaxObj = pbNoTaxObj
    NoTaxRates = pbNoTaxObj
    NotSet = pbFED
    NV = pbNV
    NV_Form_9808_ITX_0701 = pbNV
    NY = pbNY
    NY22 = pbNY
    NY_2025 = pbNY
    NY_Form_IT201_1401 = pbNY
    OH = pbOH
    OH_Form_IT1040_1401 = pbOH
    Ohio = pbOH
    OK = pbOK
    OK_Form_511_1401 = pbOK
    Oklahoma = pbOK
    [OR] = pbOR
    OR_Form_40_1402 = pbOR
    Oregon = pbOR
    PA = pbPA
    PA_Form_40_1401 = pbPA
    pbMaryland = pbMD
    pbObjAK = pbAK
    pbObjAL = pbAL
    pbObjAR = pbAR
    pbObjAZ = pbAZ
    pbObjCA = pbCA
    pbObjCO = pbCO
    pbObjCT = pbCT
    pbObjDC = pbDC
    pbObjDE = pbDE
    pbObjFL = pbFL
    pbObjGA = pbGA
    pbObjHI = pbHI
    pbObjIA = pbIA
    pbObjID = pbID
    pbObjIL = pbIL
    pbObjIN = pbIN
    pbObjKS = pbKS
    pbObjKY = pbKY
    pbObjLA = pbLA
    pbObjMA = pbMA
    pbObjMD = pbMD
    pbObjME = pbME
    pbObjMI = pbMI
    pbObjMN = pbMN
    pbObjMO = pbMO
    pbObjMS = pbMS
    pbObjMT = pbMT
    pbObjNC = pbNC
    pbObjND = pbND
    pbObjNE = pbNE
    pbObjNH = pbNH
    pbObjNJ = pbNJ
    pbObjNM = pbNM
    pbObjNV = pbNV
    pbObjNY = pbNY
    pbObjOH = pbOH
    pbObjOK = pbOK
    pbObjOR = pbOR
    pbObjPA = pbPA
    pbObjPR = pbPR
    pbObjRI = pbRI
    pbObjSC = pbSC
    pbObjSD = pbSD
    pbObjTN = pbTN
    pbObjTX = pbTX
    pbObjUT = pbUT
    pbObjVA = pbVA
    pbObjVT = pbVT
    pbObjWA = pbWA
    pbObjWI = pbWI
    pbObjWV = pbWV
    pbObjWY = pbWY
    pbTrFeds = pbFED
    pbTrOregon = pbOR
    pbTrPA = pbPA
    Pennsylvania = pbPA
    PR = pbPR
    PR1501 = pbPR
    PR_Form_480_30_1401 = pbPR
    PuertoRico = pbPR
    RhodeIsland = pbRI
    RI = pbRI
    RI2501 = pbRI
    RI_Form_RI1040_1401 = pbRI
    ''' <summary>
    ''' s10001270 resolves to pbID (13) and s10001271 to pbIL (14). Their values alone tie them to a
    ''' jurisdiction.
    ''' </summary>
    s10001270 = pbID
    s10001271 = pbIL
    SC = pbSC
    SC_Form_10_0301 = pbSC
    SchAK1101 = pbAK
    SchAL0801 = pbAL
    SchAR0301 = pbAR
    SchAZ1101 = pbAZ
    SchCA1101 = pbCA
    SchCO1101 = pbCO
    SchCT1101 = pbCT
    SchDC1001 = pbDC
    SchDE1001 = pbDE
    SchFL0701 = pbFL
    SchGA0401 = pbGA
    SchHI1101 = pbHI
    SchIA0601 = pbIA
    SchID0801 = pbID
    SchIL1101 = pbIL
    SchIN1101 = pbIN
    SchKS0801 = pbKS
    SchKY1101 = pbKY
    SchLA0901 = pbLA
    SchMA0801 = pbMA
    SchMD1101 = pbMD
    SchME1101 = pbME
    SchMI1101 = pbMI
    SchMN1101 = pbMN
    SchMO1101 = pbMO
    SchMS0301 = pbMS
    SchMT0501 = pbMT
    SchNC0801 = pbNC
    SchND1101 = pbND
    SchNE0801 = pbNE
    SchNH0701 = pbNH
    SchNJ1101 = pbNJ
    SchNM0901 = pbNM
    SchNV0701 = pbNV
    SchNY1101 = pbNY
    SchOH1101 = pbOH
    SchOK1101 = pbOK
    SchOR1101 = pbOR
    SchPA1101 = pbPA
    SchPR0901 = pbPR
    SchRI1101 = pbRI
    SchSC0301 = pbSC
    SchSD0701 = pbSD
    SchTN0701 = pbTN
    SchTX0701 = pbTX
    SchUT0802 = pbUT
    SchVA0801 = pbVA
    SchVT1001 = pbVT
    SchWA0701 = pbWA
    SchWI1101 = pbWI
    SchWV0401 = pbWV
    SchWY0701 = pbWY
    SD = pbSD
    SD0701 = pbSD
    SD_Form_0_0701 = pbSD
    ''' <summary>
    ''' SIT and SL both resolve to pbCT (7), so a value of 7 can surface under either of these names
    ''' as well as CT, Connecticut and the other CT aliases.
    ''' </summary>
    SIT = pbCT
    SL = pbCT
    SouthCarolina = pbSC
    SouthDakota = pbSD
    StateAK = pbAK
    ''' <summary>
    ''' StateGeneric resolves to pbNoTaxObj (53), outside the 0 to 52 range of real jurisdictions.
    ''' TaxWY0701 just below resolves to pbWY (52).
    ''' </summary>
    StateGeneric = pbNoTaxObj
    TaxWY0701 = pbWY
    Tennessee = pbTN
    Texas = pbTX
    TN = pbTN
    TN0701 = pbTN
    TN_Form_0_0701 = pbTN
    TX = pbTX
    TX0701 = pbTX
    TX_Form_0_0701 = pbTX
    UT = pbUT
    UT_Form_TC_40_0802 = pbUT
    Utah = pbUT
    VA = pbVA
    VA_Form_760_0801 = pbVA
    Vermont = pbVT
    Virginia = pbVA
    VT = pbVT
    VT_40_1401 = pbVT
    W_H_IA = pbIA
    W_H_ID = pbID
    WA = pbWA
    WA_Form_0_0701 = pbWA
    Washington = pbWA
    WestVirginia = pbWV
    WI = pbWI
    WI_Form_1_1401 = pbWI
    Wisconsin = pbWI
    WV = pbWV
    WV_Form_IT140_0401 = pbWV
    WY = pbWY
    WY_Form_0_0701 = pbWY
    Wyoming = pbWY
End Enum

#End Region

#Region "enum pbExclude"
''' <summary>
''' Each code equals the bit position of its counterpart in pbExcludedFlags. FedWh is 6 and its flag
''' is &amp;H40 = 2^6; StEmployer3 is 19 and its flag is &amp;H80000 = 2^19. Reordering members
''' breaks that match.
''' </summary>
Public Enum pbExclude
    ''' <summary>
    ''' Plan401k is 0, and each member counts up by one through StEmployer3 at 19. The matching flag
    ''' is 2 raised to the code. For example, Plan125 (2) gives &amp;H4, and StLocal2 (14) gives
    ''' &amp;H4000, which is pbExcludedFlags.StateOther2.
    ''' </summary>
    Plan401k
    Plan401kCatchup
    Plan125
    PlanHsa

    ''' <summary>
    ''' CalcDed1 and CalcDed2 are codes 4 and 5, which match flags &amp;H10 and &amp;H20.
    ''' </summary>
    CalcDed1
    CalcDed2

    ' Fed Taxes
    FedWh
    ''' <summary>
    ''' The federal group runs from FedWh (6) to FedUI (10), matching flags &amp;H40 through
    ''' &amp;H400. The aliases FWT, Fed, cFed, IsFedXWh, pbFederal_IncomeTax and pbSILC all hold 6.
    ''' </summary>
    FedAeic
    FedSS
    FedMC
    FedUI

    ' State Taxes
    StWh
    ''' <summary>
    ''' StWh is 11 and StAeic is 12. These names differ from their flag counterparts (StateWh,
    ''' StateAeic, StateOther1 to 4). Enum.Parse from one enum's name into the other fails for them;
    ''' only the numeric code and the bit position line up.
    ''' </summary>
    StAeic
    ''' <summary>
    ''' StLocal1 to StLocal4 are codes 13 to 16, matching bits &amp;H2000 to &amp;H10000.
    ''' </summary>
    StLocal1
    StLocal2
    StLocal3
    StLocal4
    ' State Employer Taxes
    StEmployer1
    StEmployer2
    StEmployer3

    ' Other names the parts use for these members
    AEIC = FedAeic
    ''' <summary>
    ''' All is 11, the same single code as StWh. It is one code, not a union of the others, so its
    ''' flag is &amp;H800 alone.
    ''' </summary>
    All = StWh
    alteviaExcludeWH = StWh
    ''' <summary>
    ''' alteviaFedSSWg resolves to StLocal1 (13), not to FedSS (8). An alias holds only the value
    ''' assigned to it.
    ''' </summary>
    alteviaFedSSWg = StLocal1
    alteviaNoCrossFut = StWh
    APWT = StWh
    aW2_Ins_PsChk = StWh
    BonusExempt = StWh
    c125 = Plan125
    c401k = Plan401k
    cFed = FedWh
    City = StLocal2
    City_Tax = StLocal1
    CityLicenseFee = StLocal2
    CityTax = StLocal1
    CityTaxLive = StLocal3
    County = StLocal1
    CountyIncomeTax = StLocal1
    CountyLicenseFee = StLocal1
    CountyTax = StLocal1
    CountyWH = StLocal1
    cWH = StWh
    Disability = StLocal1
    DisImp = StLocal1
    EE1 = StLocal1
    EE2 = StLocal2
    EE_FITWH = StWh
    EE_WBFHours = StLocal1
    EE_WH = StWh
    EEOASDI = StWh
    EESocSecMedicare = StWh
    ''' <summary>
    ''' AEIC and EITC hold 7 (FedAeic), while ExcludeTaxAEIC holds 12 (StAeic). Similar-looking
    ''' aliases can land in different groups.
    ''' </summary>
    EITC = FedAeic
    EmpFit = StWh
    EmpSdi = StLocal1
    ER_SUI = StLocal1
    etWage304017 = StWh
    ExcludeFromWH = StWh
    ExcludeTaxAEIC = StAeic
    ExcludeTaxWH = StWh
    ExDefault = StWh
    Exempt = StWh
    Exempt_All = StWh
    ExStdDefE = StLocal1
    Fed = FedWh
    FICA = StWh
    FIT = StWh
    FWT = FedWh
    IncludeAsW2WageAndTaxWH = StWh
    Income = StWh
    IncomeTax = StLocal1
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
    LASUTA = StWh
    LicenseFee = StLocal1
    Loc = StLocal1
    MC = FedMC
    MCTax = FedMC
    MO = StWh
    MOCity = StLocal1
    mpeAfterTax = StLocal1
    mpeTax = StWh
    NetPay = StWh
    NoResident = StWh
    NoSitus = StWh
    NoTax = StWh
    ntCreditOther = StWh
    ntExcludeTW = StLocal1
    NY_CITY = StLocal2
    NY_SDI = StLocal1
    NY_Wh = StWh
    OtherIncomeTax = StLocal3
    OtherTax = StLocal1
    PA2301_LEI = StLocal2
    PA2301_LSVT = StLocal3
    PAFL = StLocal1
    Paid_Family_Med_Leave = StLocal1
    pbExcEIT = StLocal2
    pbExcLST = StLocal3
    pbExcSUI = StLocal1
    pbExcWH = StWh
    pbFederal_IncomeTax = FedWh
    ''' <summary>
    ''' pbFederal_RefundableCreditType resolves to FedUI (10), and
    ''' pbLocal_NonRefundableTaxCreditType resolves to StLocal4 (16).
    ''' </summary>
    pbFederal_RefundableCreditType = FedUI
    pbLocal_NonRefundableTaxCreditType = StLocal4
    pbSILC = FedWh
    pbState_Withholding = StWh
    pbSUI = StWh
    PFML = StLocal3
    PrimaryWagesOnly = StWh
    SchoolDistIncomeTax = StLocal2
    SDI = StLocal1
    SDIT = StLocal2
    SS = FedSS
    SSTax = FedSS
    State = StWh
    State_W_H = StWh
    StateIn = StWh
    StatePFL = StLocal2
    StateSDI = StLocal1
    StateTax = StWh
    StateTransit = StLocal2
    StateWH = StWh
    SUTAWageExcl = StWh
    Tax = StWh
    Tax12 = StLocal1
    TaxExclude1 = StWh
    TaxExclude3 = StLocal1
    TaxExclude4 = StLocal2
    TaxExclude5 = StLocal3
    TaxTaxRate = StWh
    TDI = StLocal1
    TdiImp = StLocal2
    TX_City_Occupational_Lic = StLocal1
    TX_FPL = StLocal2
    TX_Withholding = StWh
    UnempComp = StLocal1
    Unemployment = StLocal3
    Unemployment_Tax = StLocal1
    UTexc = StLocal1
    W = StWh
    W01_11 = StWh
    W02_13 = StLocal1
    W1 = StWh
    W5 = StLocal2
    WC = StWh
    WH = StWh
    WhStateTax = StWh
    WHtax = StWh
    Wilmington = StLocal1
    Withholding = StWh
    WithholdingTaxes = StWh
    WorkerBenefit = StLocal1
    WorkersCompAssmntFee = StLocal1
    WorkforceSolidFund = StLocal4
End Enum

#End Region

#Region "enum pbExcludedFlags"
''' <summary>
''' With Flags, members combine with Or into one mask. The twenty values are single bits from
''' &amp;H1 to &amp;H80000 and never overlap.
''' </summary>
<Flags()> _
Public Enum pbExcludedFlags ' N.B. These constant values were retired and moved under pbExclude (above)
        ''' <summary>
        ''' The Flags attribute changes ToString for combined masks. For example, FedWh Or FedSS is
        ''' &amp;H140 (320) and prints as "FedWh, FedSS". No member is 0, so an empty mask prints as
        ''' "0". A single flag is tested with (mask And pbExcludedFlags.FedSS) &lt;&gt; 0 or with
        ''' HasFlag.
        ''' </summary>
        Plan401k = &H1                 ' 1 FPretax
        Plan401kCatchup = &H2          ' 2 FPretax2
        Plan125 = &H4                  ' 4 FPlan125
        PlanHsa = &H8                  ' 8 FPlanHsa

        ''' <summary>
        ''' CalcDed1 and CalcDed2 together make &amp;H30 (48). The four plan flags above together
        ''' make &amp;HF (15).
        ''' </summary>
        CalcDed1 = &H10                ' FCalcDed1
        CalcDed2 = &H20                ' FCalcDed2

        ''' <summary>
        ''' The five federal flags occupy bits 6 to 10, and all of them together make &amp;H7C0
        ''' (1984). FedWh is 2^6 = 64, matching pbExclude.FedWh = 6.
        ''' </summary>
        FedWh = &H40                   ' 64 FFedTax
        FedAeic = &H80                 ' FFedAeic
        FedSS = &H100                   ' FFICATax
        FedMC = &H200                   ' FFICATax2
        FedUI = &H400                  ' FFUTATax
        ''' <summary>
        ''' StateWh through StateOther4 occupy bits 11 to 16, together &amp;H1F800 (129024). StateWh
        ''' is 2^11 = 2048, matching pbExclude.StWh = 11.
        ''' </summary>
        StateWh = &H800       ' 2048 FStTax
        StateAeic = &H1000              ' FStAeic
        StateOther1 = &H2000             ' FStLocal1
        StateOther2 = &H4000             ' FStLocal2
        StateOther3 = &H8000             ' FStLocal3
        StateOther4 = &H10000            ' FStLocal4

        ''' <summary>
        ''' The employer flags occupy bits 17 to 19, together &amp;HE0000 (917504). All twenty flags
        ''' combined give &amp;HFFFFF (1048575), well within the default Integer underlying type.
        ''' </summary>
        StateEmployer1 = &H20000          ' FStEmployer1
        StateEmployer2 = &H40000          ' FStEmployer2
        StateEmployer3 = &H80000          ' FStEmployer3


End Enum

#End Region

#Region "enum pbOtherPeriodUnits"
''' <summary>
''' Days is 0, Weeks 1 and Months 2. An unassigned value therefore reads as Days.
''' </summary>
Public Enum pbOtherPeriodUnits
    Days
    Weeks
    Months
End Enum
#End Region

#Region "enum pbPeriodWorked"
''' <summary>
''' Daily is 0 through Annually at 7, then FiftyThreeChecksPerYear 8, TwentySevenChecksPerYear 9 and
''' Other 10. The values are positions, not counts: Weekly is 1, not a number of periods per year,
''' so the value cannot be used as a count. An unassigned value reads as Daily.
''' </summary>
Public Enum pbPeriodWorked

    Daily
    Weekly
    BiWeekly
    SemiMonthly
    Monthly
    Quarterly
    SemiAnnually
    Annually
    ''' <summary>
    ''' FiftyThreeChecksPerYear (8) and TwentySevenChecksPerYear (9) come after Annually rather than
    ''' beside Weekly and BiWeekly. Comparing these values with less-than or greater-than does not
    ''' order them by frequency.
    ''' </summary>
    FiftyThreeChecksPerYear
    TwentySevenChecksPerYear

    ''' <summary>
    ''' Other is 10, the last counted member. aBiWeekly (2) and aWeekly (1) below are aliases and
    ''' add no values.
    ''' </summary>
    Other 'unique number of periods
    ' Other names the parts use for these members
    aBiWeekly = BiWeekly
    aWeekly = Weekly
End Enum

#End Region

#Region "enum pbPreTaxType"
''' <summary>
''' Plan401k is 0 and PlanDPHSA 9. From Plan125 on, members come in pairs: each even value (2, 4, 6,
''' 8) is a 125 variant and the next odd value is its HSA partner. The first four values equal the
''' same-named pbExclude codes (0 to 3), but from 4 on they differ: here 4 is PlanCU125, while
''' pbExclude 4 is CalcDed1.
''' </summary>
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
    _125 = Plan125
    _125_A = PlanHSA
    ''' <summary>
    ''' Names that start with an underscore are legal identifiers because another character follows.
    ''' _401K, _414h and _457 all hold 0, the value of Plan401k.
    ''' </summary>
    _401K = Plan401k
    _414h = Plan401k
    _457 = Plan401k
    aCafPreTax = Plan125
    aDCPreTax = Plan125
    AddOn = PlanHSA
    ''' <summary>
    ''' ALL, NONE and Other hold 0. That is the same value as Plan401k and the default of an
    ''' unassigned variable, so none of them can be told apart from a 401k selection by value.
    ''' </summary>
    ALL = Plan401k
    alteviaCafeteria = Plan125
    alteviaSection125 = Plan125
    aRegPreTax = Plan401k
    aS125PreTax = Plan125
    BasicMed = Plan401k
    c125Plan = Plan125
    c401k = Plan401k
    Cafeteria = Plan125
    CafeteriaSec125 = Plan125
    ''' <summary>
    ''' The c-prefixed plan aliases cover the later pairs. cStateUnemployment125Plan and
    ''' cStateUnemploymentHSAPlan are 4 and 5, cSupplementalState pair are 6 and 7, and
    ''' cDisabilityTaxtaxable125Plan and cDisabilityHSAPlan are 8 and 9.
    ''' </summary>
    cDisabilityHSAPlan = PlanDPHSA
    cDisabilityTaxtaxable125Plan = PlanDP125
    cHSAPlan = PlanHSA
    Code125 = Plan125
    Code125_2 = PlanHSA
    ContribMed = Plan125
    cStateUnemployment125Plan = PlanCU125
    cStateUnemploymentHSAPlan = PlanCUHSA
    cSupplementalState125Plan = PlanSSM125
    cSupplementalStateHSAPlan = PlanSSMHSA
    Custom1 = Plan401k
    Custom2 = Plan401kCatchUp
    Custom3 = PlanHSA
    DCA = Plan125
    DedPens = Plan401k
    DedSec125 = Plan125
    Deductible125 = Plan125
    Deductible401k = Plan401k
    ER125 = Plan125
    ERCafeteria = Plan125
    ERPreTax = Plan401k
    Fed_PT = Plan401k
    FedMed_PT = Plan125
    FirstTier = Plan125
    FlexPlan990 = Plan125
    Fringe = Plan125
    FSA_Medic = Plan125
    g125 = Plan125
    Gross = Plan401k
    H125 = PlanHSA
    H401Trad = PlanHSA
    Health = PlanHSA
    HealthContribution = Plan125
    HSA = PlanHSA
    IncI = Plan401k
    IncII = Plan401kCatchUp
    IRA401k = Plan401k
    IRC118 = Plan401k
    IRC125 = Plan125
    IRC401k = Plan401k
    IRC403b = Plan401k
    IRC414 = Plan401k
    IRC457 = Plan401k
    IRS125 = Plan125
    IRS403B = Plan401k
    JBC127 = PlanHSA
    k401 = Plan401k
    k457 = Plan401k
    KPlan = Plan125
    Medical = Plan125
    MortgageInterest = Plan401k
    MPlan = Plan401k
    NONE = Plan401k
    OccTax = PlanHSA
    Other = Plan401k
    P125 = Plan125
    P132 = Plan125
    P132A = PlanHSA
    pbPttEmpPretaxBenefit = Plan401k
    pbPttEmpPretaxOther = Plan125
    Plan125_3 = PlanCU125
    Plan401k_3 = Plan401kCatchUp
    PlanA = Plan125
    PlanB = Plan401k
    PlanType1 = Plan401k
    PlanType2 = Plan125
    PNCPP = PlanHSA
    PNI = PlanHSA
    Pretax125 = Plan125
    PreTax125AmtPost = Plan125
    PreTax125PctPost = Plan125
    PreTax401 = Plan401k
    PreTax401k = Plan401k
    PreTax401kAmt = Plan401k
    PreTax401kPct = Plan401k
    PreTaxBasic = Plan401k
    PreTaxCafe125 = Plan125
    PreTaxCafeteria = Plan125
    PreTaxCommuter = PlanHSA
    PreTaxLiving = PlanDPHSA
    PreTaxMedical = Plan125
    PS = Plan125
    ''' <summary>
    ''' PT4 to PT7 hold 4 to 7 in order, so each name's digit equals its value.
    ''' </summary>
    PT4 = PlanCU125
    PT5 = PlanCUHSA
    PT6 = PlanSSM125
    PT7 = PlanSSMHSA
    Retire401K = Plan401k
    Retirement = Plan401k
    Retirement125 = Plan401kCatchUp
    Retirement401A = Plan401k
    Retirement501C = Plan401kCatchUp
    RetirementContribution = Plan401k
    RetirementPlan50 = Plan401k
    RothFringe = Plan401k
    S125 = Plan125
    S401k = Plan401k
    Sec125 = Plan401k
    Sec12503b = Plan401k
    Sec125Cafeteria = Plan125
    Sec125nonCafeteria = PlanHSA
    Sec125Reg = Plan125
    Sec132 = Plan125
    Sec401k = Plan125
    SecondTier = PlanHSA
    Sect125 = Plan125
    Section125 = Plan125
    Section125Cafeteria = Plan125
    Section129 = Plan125
    Section401K = Plan401k
    Section401k_Traditional = Plan401k
    Section401KVanguard = Plan401k
    Section403b = Plan401k
    SEP = Plan401k
    ThreeTen = PlanHSA
    Workman = PlanDP125
End Enum
#End Region

#Region "enum pbPromptSubType"

''' <summary>
''' pbNoSubType is 0 and is the default of an unassigned value. The other four alternate: odd values
''' (1, 3) are quantities and even nonzero values (2, 4) are amounts, with the pre-tax pair first.
''' </summary>
Public Enum pbPromptSubType
  pbNoSubType         ' 0
  pbPreTaxQuantity    ' 1
  pbPreTaxAmount      ' 2
  pbPostTaxQuantity   ' 3
  pbPostTaxAmount     ' 4
  ' Other names the parts use for these members
  AddExemptionsOverrides = pbPreTaxQuantity
  aHowManyQualifyingChildren = pbPreTaxQuantity
  Allow = pbPreTaxQuantity
  Allowance = pbPreTaxQuantity
  Allowances = pbPreTaxQuantity
  AllowCount = pbPreTaxQuantity
  AllowPct = pbPreTaxQuantity
  alteviaNumberAllow = pbPreTaxQuantity
  alteviaPromptSubTypeETSDependent = pbPreTaxQuantity
  Amount = pbPreTaxQuantity
  Check = pbPreTaxQuantity
  Count = pbPreTaxQuantity
  Currency = pbPreTaxAmount
  CustomField1 = pbPreTaxQuantity
  CustomField3 = pbPostTaxQuantity
  Deduction = pbPreTaxQuantity
  Dependents = pbPreTaxQuantity
  Dollar = pbPostTaxQuantity
  Dollars = pbPreTaxAmount
  Exemption = pbPostTaxQuantity
  ExemptionAmt = pbPostTaxAmount
  Exemptions = pbPreTaxQuantity
  ExemptionsAndDependents = pbPreTaxQuantity
  ExemptionsFixedAmt = pbPostTaxQuantity
  ExemptionsWH = pbPreTaxQuantity
  IA = pbPostTaxQuantity
  ID = pbPreTaxQuantity
  Increment = pbPreTaxQuantity
  ''' <summary>
  ''' Int and Money resolve to 0 (pbNoSubType). Currency and Dollars resolve to 2, while Dollar
  ''' resolves to 3.
  ''' </summary>
  Int = pbNoSubType
  ''' <summary>
  ''' [Integer] and [Single] are bracketed because Integer and Single are type keywords. They hold 4
  ''' and 3.
  ''' </summary>
  [Integer] = pbPostTaxAmount
  MaxTotal = pbPostTaxQuantity
  Money = pbNoSubType
  MultiplyExemption = pbPreTaxQuantity
  MultTimes = pbPostTaxQuantity
  NbrExempt = pbPreTaxQuantity
  NoDollarSign_Or_Percent_Sign = pbPreTaxQuantity
  noLessThan = pbPreTaxQuantity
  NotApplicable = pbPreTaxQuantity
  ntDollarAmt = pbPreTaxAmount
  ntInteger = pbPreTaxQuantity
  Number = pbPreTaxQuantity
  NumberOfDependents = pbPostTaxQuantity
  NumberOfExemptions = pbPreTaxQuantity
  NumberOfWithholdingAllowances = pbPostTaxQuantity
  Numeric = pbPreTaxQuantity
  OnlyIncludeInCalculations = pbPreTaxQuantity
  pbAllowanceAmount = pbPreTaxAmount
  pbAllowanceCount = pbPreTaxQuantity
  pbETC = pbPostTaxQuantity
  pbLIFOCredit = pbPreTaxQuantity
  pbpctCredit = pbPreTaxAmount
  pbPersonalExemption = pbPostTaxAmount
  pbRateCredit = pbPostTaxQuantity
  pbStStd = pbPostTaxQuantity
  pbUnitCredit = pbPostTaxAmount
  Percent = pbPreTaxQuantity
  PeriodicTaxBonusAllowance = pbPreTaxQuantity
  QCarryForward = pbPreTaxQuantity
  RegularNumeric = pbPreTaxQuantity
  [Single] = pbPostTaxQuantity
  SInt = pbPostTaxQuantity
  StandardAllowance = pbPreTaxQuantity
  StandardExemption = pbPostTaxQuantity
  StateExemptionsTotal = pbPreTaxAmount
  Std = pbPreTaxAmount
  StdExemptions = pbPreTaxQuantity
  stNone = pbPostTaxQuantity
  SumOfAssocWihtExemptions = pbPreTaxQuantity
  Supplement = pbPreTaxQuantity
  Units = pbPreTaxQuantity
  UsesFormulaAEMA = pbPostTaxQuantity
  ValueIsQty = pbPreTaxQuantity
  W4Allowance = pbPreTaxQuantity
End Enum

#End Region

#Region "enum pbPromptType"

''' <summary>
''' Names here overlap other enums without sharing values. pbPromptType.pbRate is 6 but
''' pbPromptValueType.pbRate is 2, and pbAmount is 7 here but 1 in pbPromptValueType. Converting a
''' value between these enums by number changes its meaning. An unassigned value reads as pbMarital
''' (0).
''' </summary>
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
  AddAdj = pbAddedWh
  AddAmount = pbAddedWh
  AddBackAmount = pbAddedWh
  Added = pbAddedWh
  AddedAmount = pbAddedWh
  AddedDollar = pbAddedWh
  AddedTax = pbAddedWh
  AddedTaxAmt = pbAddedWh
  AddedWithholding = pbAddedWh
  AdditionalAmount = pbAddedWh
  AdditionalTax = pbAddedWh
  AddlWH = pbAddedWh
  AddOnTax = pbAddedWh
  AddW_H = pbAddedWh
  AddWH = pbAddedWh
  AdHocAddition = pbAddedWh
  aDollarBox = pbAddedWh
  AEICStatus = pbMarital
  Allowance = pbAllowance
  alteviaAllow = pbAllowance
  alteviaAmount = pbAddedWh
  alteviaListSelect = pbMarital
  alteviaNumber = pbSuplemental
  alteviaPromptTypeAmt = pbAddedWh
  alteviaPromptTypePercent = pbSuplemental
  alteviaPromptTypePickList = pbMarital
  alteviaPromptTypeVal = pbAllowance
  alteviaSLR = pbRate
  alteviaYesNo = pbYesNo
  ''' <summary>
  ''' Amount resolves to pbRate (6) in this enum. pbPromptSubType.Amount is 1 and
  ''' pbPromptValueType.Amount is also 1. Each alias is bound only to its own enum.
  ''' </summary>
  Amount = pbRate
  AmountOrPercent = pbAddedWh
  Amt = pbAllowance
  aNbrOf = pbAllowance
  aPkLst = pbMarital
  AreaString = pbPickLocality
  Assoc = pbAllowance
  Association = pbPickListOther
  aTxtBox = pbSuplemental
  AugmentPrompt = pbAddedWh
  Balance = pbAddedWh
  CalculatedBasedOn = pbSuplemental
  CalculatedLookedupRate = pbPickLocality
  Check = pbAllowance
  ''' <summary>
  ''' CheckBox, pbCheckBox, EditToggle and ProrateIdicator resolve to pbYesNo (8), while YesOrNo
  ''' resolves to pbAllowance (1).
  ''' </summary>
  CheckBox = pbYesNo
  Choice = pbMarital
  Code = pbAllowance
  CodeDesc = pbPickLocality
  Combo = pbMarital
  ''' <summary>
  ''' ComboBox, OtherTaxHours and ValuedMemo hold 9 (pbUpDownNum). Combo, cpComboBox and ntCombo
  ''' hold 0 (pbMarital).
  ''' </summary>
  ComboBox = pbUpDownNum
  count = pbAllowance
  CountyTaxRate = pbRate
  cpComboBox = pbMarital
  cpComboList = pbAmount
  cpInputBox = pbAddedWh
  cpNumeric = pbAllowance
  cpPercentBox = pbSuplemental
  cpRateInputBox = pbSuplemental
  CriteriaList = pbPickLocality
  Currency = pbAddedWh
  CurrencyType = pbAddedWh
  CustomField = pbAllowance
  CustomRate = pbSuplemental
  DeductionLimit = pbRate
  DeductRule = pbMarital
  Dependent = pbSuplemental
  Detail = pbAllowance
  DetailRate = pbSuplemental
  Dialog = pbAllowance
  Dollar = pbAddedWh
  DollarEditBox = pbAddedWh
  DollarReason = pbPickLocality
  DoNotPrompt = pbSuplemental
  DropDown = pbMarital
  Dynamic = pbRate
  DynamicAmount = pbAddedWh
  Edit = pbAllowance
  EditableText = pbSuplemental
  EditBox = pbAllowance
  EditPercent = pbSuplemental
  EditToggle = pbYesNo
  Element = pbAddedWh
  EmpOnly = pbAddedWh
  Enclosure = pbPickLocality
  EnterPercentOption = pbRate
  Entry = pbAllowance
  EveryFrequency = pbAddedWh
  Exemption = pbAllowance
  Exemptions = pbAllowance
  ExemptionsSelect = pbAllowance
  ExemptionsTotal = pbAllowance
  explainType = pbPickLocality
  ExtraWHAmt = pbAddedWh
  ExtraWHFixedPct = pbSuplemental
  FIT = pbRate
  Fixed = pbPickLocality
  FixedDollars = pbAddedWh
  FixedPct = pbRate
  FlatDollar = pbAddedWh
  FlatPct = pbSuplemental
  FlatPercent = pbSuplemental
  FlatPercentage = pbSuplemental
  FlatRate = pbSuplemental
  FlatTaxRate = pbSuplemental
  FlatTaxWH = pbAddedWh
  Fld = pbSuplemental
  FldAndInc = pbAllowance
  FPL = pbRate
  GenericList = pbMarital
  GetPercentage = pbSuplemental
  GetValue = pbAllowance
  HeaderPrompt = pbMarital
  Hidden = pbAddedWh
  Inc = pbAddedWh
  InfoAddedWH = pbAddedWh
  InputPrompt = pbAllowance
  InputTax = pbAddedWh
  InputValue = pbSuplemental
  [Integer] = pbAllowance
  ItemAmount = pbAllowance
  ItemPercent = pbSuplemental
  LabelOrPickList = pbMarital
  LineItem = pbAmount
  List = pbMarital
  ListBox = pbMarital
  ListEnd = pbAllowance
  ListType = pbMarital
  LocalTax = pbRate
  LocalTaxOnPrior = pbRate
  MaritalStatus = pbMarital
  Money = pbAddedWh
  MoneyBox = pbAddedWh
  MoneyTextBox = pbAddedWh
  ms = pbMarital
  MStatus = pbMarital
  Multiplier = pbAllowance
  NonBlankExceptionText = pbAllowance
  None = pbPickLocality
  NonValued = pbAllowance
  Normal = pbMarital
  ntCombo = pbMarital
  ntCurrencyTextBox = pbAddedWh
  ntPercentTextBox = pbSuplemental
  ntStateCombo = pbPickLocality
  ntText = pbAllowance
  Number = pbAllowance
  NumberBox = pbAllowance
  NumberOfExemptions = pbAllowance
  Numeric = pbAllowance
  NumericData = pbAddedWh
  OngoingAmount = pbAddedWh
  OptAmt = pbRate
  Options = pbMarital
  OtherCredit = pbAllowance
  OtherState = pbAmount
  OtherTax = pbRate
  OtherTaxHours = pbUpDownNum
  Override = pbAddedWh
  OverridePrompt = pbSuplemental
  pbAddedAmtPromptCode = pbAddedWh
  pbCheckBox = pbYesNo
  pbDropDown = pbPickListOther
  pbMaritalStatus = pbMarital
  pbMaritalStatusCode = pbMarital
  pbOverRideRateCode = pbSuplemental
  pbPttAddedWH = pbAddedWh
  pbPttExemption = pbAllowance
  pbPttHoures = pbRate
  pbPttLeiTaxes = pbPickLocality
  pbPttOtherRate = pbRate
  pbPttOverrideRate = pbSuplemental
  pbPttStatus = pbMarital
  pbSelectDefPromptCode = pbRate
  pbSelectStateTaxType = pbPickListOther
  pbSelectTaxTable = pbPickLocality
  pbSupRate = pbSuplemental
  pbTextBox = pbRate
  PctRate = pbSuplemental
  Perc = pbSuplemental
  Percent = pbRate
  Percentage = pbSuplemental
  PercentageType = pbSuplemental
  PercentBox = pbSuplemental
  PercentEditBox = pbSuplemental
  PercentFlat = pbSuplemental
  PercentOfTaxableEarnings = pbSuplemental
  PercentTBox = pbSuplemental
  PercentTextBox = pbSuplemental
  Pick_One_From_PickList = pbPickLocality
  PickList = pbMarital
  PickOne = pbMarital
  Prepayment = pbAddedWh
  PreTaxRec = pbPickLocality
  ProrateIdicator = pbYesNo
  Quantity = pbAllowance
  QuantityWProvSupport = pbAllowance
  Rate = pbSuplemental
  RateDetail = pbRate
  RBL = pbMarital
  ''' <summary>
  ''' [ReadOnly] and [Select] are bracketed because ReadOnly and Select are keywords. They hold 7
  ''' and 0.
  ''' </summary>
  [ReadOnly] = pbAmount
  SdiSui = pbRate
  [Select] = pbMarital
  SelectFromList = pbMarital
  Selection = pbMarital
  SelectionAmount = pbSuplemental
  SelectList = pbMarital
  SIDRate = pbRate
  SingleChoice = pbMarital
  SingleSelectCombo = pbMarital
  SingleSelectComboSub = pbSuplemental
  Special = pbAllowance
  Standard = pbMarital
  State_ZipCode = pbPickLocality
  Status = pbMarital
  StdExempt = pbAllowance
  SubstitutionVar = pbAllowance
  SUI_SOC_SEC_XX = pbRate
  SupplRate = pbSuplemental
  TaxablePeriodAdditionalTax = pbAddedWh
  TaxablePeriodExemptions = pbAllowance
  TaxablePeriodTaxRate = pbSuplemental
  TaxAmount = pbRate
  TaxBasedOn = pbAmount
  TaxDefinition = pbPickLocality
  TaxDefList = pbPickLocality
  TaxDefPickList = pbPickLocality
  TaxRate = pbSuplemental
  Text = pbSuplemental
  TextBoxMoney = pbAmount
  TextData = pbSuplemental
  TextReadOnly = pbAllowance
  TransactionAmount = pbAllowance
  TransactionRatePct = pbSuplemental
  Tweener = pbRate
  typein = pbAllowance
  Units = pbAllowance
  Unknown = pbAllowance
  User = pbPickLocality
  UserEntry = pbMarital
  UserPrompt = pbAllowance
  UserSubjectToRate = pbRate
  Value = pbAddedWh
  Valued = pbSuplemental
  ValuedMemo = pbUpDownNum
  View = pbMarital
  WholeNumber = pbAllowance
  Write = pbSuplemental
  YesOrNo = pbAllowance
End Enum

#End Region

#Region "enum pbPromptValueType"

''' <summary>
''' pbString is 0, so an unassigned value reads as pbString. pbNumber (5) is the last counted
''' member, and no alias below resolves to it.
''' </summary>
Public Enum pbPromptValueType
  pbString
  pbDouble
  pbRate
  pbInteger
  pbBoolean
  pbNumber
  ' Other names the parts use for these members
  _double = pbDouble
  _integer = pbDouble
  _percent = pbRate
  _string = pbString
  ADTDTP = pbDouble
  Allow = pbInteger
  Allowance = pbInteger
  Allowances = pbInteger
  Alpha = pbString
  alphaCode = pbString
  Alphanumeric = pbString
  alteviaAllowanceAmt = pbInteger
  alteviaBoolean = pbBoolean
  alteviaCurrency = pbDouble
  alteviaDouble = pbDouble
  alteviaNumber = pbInteger
  alteviaPromptValueTypeDouble = pbDouble
  alteviaPromptValueTypeInteger = pbInteger
  alteviaPromptValueTypeString = pbString
  alteviaString = pbString
  Amount = pbDouble
  Amt = pbDouble
  ann = pbString
  aPercent2 = pbRate
  aSngLst = pbString
  aWholeDollar = pbDouble
  aWholeDollar_AssocValue = pbInteger
  [Boolean] = pbBoolean
  CCur = pbDouble
  [Char] = pbString
  Character = pbString
  ''' <summary>
  ''' [CInt], [Char], [Long], [Decimal], [Double], [String] and [Boolean] are bracketed because they
  ''' are keywords. Each takes its target's value; for example, [Long] is 3 and [Decimal] is 1.
  ''' </summary>
  [CInt] = pbInteger
  CodeOnly = pbString
  CodeType = pbString
  Count = pbInteger
  Currency = pbDouble
  CurrencyAdd = pbDouble
  CurrencyValue = pbDouble
  D = pbDouble
  [Decimal] = pbDouble
  Decimal0 = pbInteger
  Decimal_Place = pbDouble
  Decimal_Renamed = pbDouble
  DeftRate = pbDouble
  Descriptive = pbString
  DolAmt = pbDouble
  Dollar = pbDouble
  DollarAmount = pbDouble
  DollarAmt = pbDouble
  DollarOrDecimal = pbDouble
  Dollars = pbDouble
  DolSep = pbInteger
  [Double] = pbDouble
  DoubleFraction = pbRate
  DTDTP = pbInteger
  flatamount = pbDouble
  FlatRate = pbRate
  Hours = pbDouble
  Int = pbInteger
  [Integer] = pbInteger
  IntegerNbr = pbInteger
  IntegerType = pbInteger
  IsString = pbString
  listCode = pbString
  ListItem = pbString
  ''' <summary>
  ''' Logical, TrueFalse, PromptBoolean, alteviaBoolean and [Boolean] all hold 4 (pbBoolean).
  ''' </summary>
  Logical = pbBoolean
  [Long] = pbInteger
  Mny = pbDouble
  Monetary = pbDouble
  MonetaryAmount = pbDouble
  Money = pbDouble
  ms = pbString
  MultiType = pbDouble
  N = pbDouble
  NonNegative = pbInteger
  ntDecimal = pbDouble
  ntDouble = pbDouble
  ntDoublePct = pbRate
  ntString = pbString
  Num = pbInteger
  Number = pbInteger
  NumberType = pbDouble
  Numeric = pbDouble
  Numeric0 = pbInteger
  Numeric2 = pbDouble
  Numeric2Digit = pbDouble
  NumericAmount = pbDouble
  NumericCurrency = pbDouble
  NumericDecimal4 = pbRate
  NumericInteger = pbInteger
  Other = pbString
  P = pbRate
  Part = pbString
  pbAmount = pbDouble
  pbPercent = pbRate
  pbPvtDollars = pbDouble
  pbPvtHours = pbDouble
  pbPvtNumber = pbInteger
  pbPvtRate = pbRate
  pbPvtString = pbString
  Pct = pbRate
  PctRate = pbRate
  Per = pbRate
  Percent = pbRate
  Percentage = pbRate
  PercentType = pbRate
  PercentValue = pbRate
  PickList = pbString
  PickListCode = pbString
  PromptBoolean = pbBoolean
  PromptCalculatedAmount = pbDouble
  PromptNonNegativeAmount = pbDouble
  PromptPercent = pbRate
  PromptString = pbString
  Quantity = pbInteger
  Rate = pbRate
  RateValue = pbRate
  Str = pbString
  [String] = pbString
  String1 = pbString
  String_Renamed = pbString
  StringType = pbString
  StringValue = pbString
  StrObj = pbString
  T = pbString
  Tax = pbString
  TaxRate = pbRate
  Text = pbString
  TextString = pbString
  TextualString = pbString
  TextValue = pbString
  TrueFalse = pbBoolean
  Txt = pbString
  UnLimitedAmount = pbDouble
  USD = pbDouble
  vpAmount = pbDouble
  vpInteger = pbInteger
  vpRate = pbRate
  vpString = pbString
  Whole = pbInteger
  Whole_Dollar = pbDouble
  WholeNumber = pbInteger
End Enum

#End Region

#Region "enum pbPromptWhen"

''' <summary>
''' pbAlways is 0 and is the default of an unassigned value. The two hide members are 1 and 2, and
''' pbNever is 3.
''' </summary>
Public Enum pbPromptWhen
  pbAlways
  pbHideWhenValue
  pbHideWhenNotValue
  pbNever
  ' Other names the parts use for these members
  AdHoc = pbHideWhenNotValue
  ''' <summary>
  ''' Always, AlwaysEnabled, Everytime and alteviaPromptWhenAlways resolve to 0, and Never resolves
  ''' to 3. Every other alias resolves to 1 or 2.
  ''' </summary>
  Advanced = pbHideWhenNotValue
  AfterOncePerPay = pbHideWhenNotValue
  AfterPrompt = pbHideWhenValue
  AfterSingle = pbHideWhenNotValue
  aIfAvailable = pbHideWhenValue
  AllDates = pbHideWhenValue
  AllOtherTax = pbHideWhenNotValue
  AllWhen = pbHideWhenNotValue
  alteviaHasNoValue = pbHideWhenValue
  alteviaHasValue = pbHideWhenNotValue
  alteviaPromptWhenAlways = pbAlways
  alteviaPromptWhenDependents = pbHideWhenNotValue
  Always = pbAlways
  AlwaysEnabled = pbAlways
  AlwaysValidate = pbHideWhenValue
  AlwaysWhenDependOnPickListValue = pbHideWhenNotValue
  AnnualFiling = pbHideWhenValue
  AsNeeded = pbHideWhenNotValue
  AtEmployeeAdd = pbHideWhenValue
  AtEmployeeMaint = pbHideWhenNotValue
  aWhenever = pbHideWhenNotValue
  Basic = pbHideWhenValue
  BeforeNTimesPerPay = pbHideWhenValue
  Both = pbHideWhenValue
  Calc = pbHideWhenNotValue
  CurrentOnly = pbHideWhenNotValue
  DdlbyIndex = pbHideWhenValue
  DdlbyValue = pbHideWhenNotValue
  ''' <summary>
  ''' [Default] is bracketed because Default is a keyword. It holds 1 (pbHideWhenValue), not
  ''' pbAlways.
  ''' </summary>
  [Default] = pbHideWhenValue
  demitr = pbHideWhenNotValue
  demog = pbHideWhenValue
  ''' <summary>
  ''' Paired names split across the two hide values. DependantValueEqual is 2 while
  ''' DependantValueNotEqual is 1, and IfDependent is 2 while IfNotDependent is 1.
  ''' </summary>
  DependantValueEqual = pbHideWhenNotValue
  DependantValueNotEqual = pbHideWhenValue
  Dependent = pbHideWhenNotValue
  DependentOnPrompt = pbHideWhenNotValue
  DependentOnPromptAndValue = pbHideWhenNotValue
  DependentsNotOn = pbHideWhenValue
  DependentsOn = pbHideWhenNotValue
  DependentsOnValue = pbHideWhenNotValue
  DependentsOnValues = pbHideWhenValue
  DependentValue = pbHideWhenNotValue
  DependsOnNotValue = pbHideWhenValue
  DependsOnValue = pbHideWhenNotValue
  DifferentTypeSelected = pbHideWhenValue
  Employee = pbHideWhenValue
  EmployeeChoice = pbHideWhenValue
  Employer = pbHideWhenNotValue
  Enabled = pbHideWhenNotValue
  Everytime = pbAlways
  Exists = pbHideWhenNotValue
  HiddenPromptMonitoringForChanges = pbHideWhenValue
  IfDependent = pbHideWhenNotValue
  IfNotDependent = pbHideWhenValue
  Immediately = pbHideWhenNotValue
  ImmediatelyIfZero = pbHideWhenValue
  InputOptional = pbHideWhenValue
  InputRequired = pbHideWhenNotValue
  IsEqualTo = pbHideWhenNotValue
  IsFalse = pbHideWhenValue
  Never = pbNever
  NonFinal = pbHideWhenValue
  NonStandard = pbHideWhenValue
  NotDependentOnPrompt = pbHideWhenValue
  NotOnDependentValue = pbHideWhenValue
  NotOptional = pbHideWhenNotValue
  NotPickListValue = pbHideWhenValue
  NotUseWhen = pbHideWhenValue
  ntPromptIsDisabled = pbHideWhenValue
  ntPromptIsReadOnly = pbHideWhenNotValue
  OnDependentMatch = pbHideWhenNotValue
  OnDependentNoMatch = pbHideWhenValue
  OnDependentValue = pbHideWhenNotValue
  OnSelect = pbHideWhenNotValue
  OnValue = pbHideWhenNotValue
  Other = pbHideWhenValue
  PayEntryOnly = pbHideWhenNotValue
  pbPwBaseStatus = pbHideWhenNotValue
  pbPwSomeStatus = pbHideWhenValue
  PickListValue = pbHideWhenNotValue
  Postfica = pbHideWhenNotValue
  PostRun = pbHideWhenNotValue
  PreRun = pbHideWhenValue
  ProfileOnly = pbHideWhenValue
  pwDependant = pbHideWhenNotValue
  pwExcludeDependant = pbHideWhenValue
  Runtime = pbHideWhenNotValue
  SameTypeSelected = pbHideWhenNotValue
  Selective = pbHideWhenValue
  Setup = pbHideWhenValue
  ShowPrompt = pbHideWhenNotValue
  StandardExemption = pbHideWhenValue
  StatusIs = pbHideWhenNotValue
  StatusIsNot = pbHideWhenValue
  SupOnly = pbHideWhenValue
  SupReq = pbHideWhenNotValue
  TaxDependent = pbHideWhenNotValue
  UseCalcValue = pbHideWhenValue
  UsePercent = pbHideWhenNotValue
  UsePrompt = pbHideWhenValue
  UserDependent = pbHideWhenValue
  UseValue = pbHideWhenValue
  UseWhen = pbHideWhenNotValue
  ValueChangeAndNew = pbHideWhenNotValue
  ValueChangeOrNew = pbHideWhenValue
  ValuesChanged = pbHideWhenValue
  ValueSelected = pbHideWhenValue
  ValuesEqualsDependentsOn = pbHideWhenNotValue
  ValuesMatch = pbHideWhenValue
  ValuesNotEqualsDependentsOn = pbHideWhenValue
  VariesByDependentsOn = pbHideWhenValue
  When_not_value_of_prior_prompt = pbHideWhenValue
  When_value_of_prior_prompt = pbHideWhenNotValue
  WhenDependentsOn = pbHideWhenNotValue
  WhenDependentsOnPromptParentHasOneOfTheValuesArray = pbHideWhenNotValue
  WhenNotDependentsOn = pbHideWhenValue
  whenPct = pbHideWhenNotValue
  WhenPickListValue = pbHideWhenValue
  WhenPositiveTrueValue = pbHideWhenValue
  WhenStatusEquals = pbHideWhenNotValue
  WhenTrue = pbHideWhenNotValue
  whenValue = pbHideWhenValue
  WhenValueMatch = pbHideWhenNotValue
End Enum

#End Region

#Region "enum pbRounding"
''' <summary>
''' Values are explicit and not contiguous, so stored or compared values must be 0, 5 and 9.
''' </summary>
Public Enum pbRounding
    ''' <summary>
    ''' No is 0, the default. Casting a number such as 1 to pbRounding yields a value with no name,
    ''' and Enum.IsDefined returns False for it.
    ''' </summary>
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
  ''' <summary>
  ''' Values run 1 to 9 with no gaps. Casting 0 or 10 yields an unnamed value that Enum.IsDefined
  ''' rejects.
  ''' </summary>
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
  AddFixPct = pbFlatRateTax
  aDol = pbFlatRateTax
  alteviaOneVariableLookup = pbStepRateTax
  alteviaPercentExcess = pbStepRateTax
  Amount = pbFlatRateTax
  aPct = pbStepRateTax
  Bracket = pbStepRateTax
  Bracketed = pbStepRateTax
  BracketsByPeriod = pbTaxWithMax
  BracketTable = pbStepRateTax
  Calculated = pbStepRateTax
  Cap_Flat = pbTaxWithMax
  CapOnWageAmt = pbTaxWithMax
  Combo = pbTaxWithMax
  Cumulative = pbStepRateTax
  CustomRate = pbFlatAmountTax
  DollarLimits = pbTaxWithMax
  Equation = pbFlatRateTax
  Exact = pbFlatRateTax
  F_of_Fed = pbFlatRateTax
  F_of_S_per_Allow = pbFlatRateTax
  Fixed = pbStepRateTax
  FixedPercent = pbFlatRateTax
  Flat = pbFlatRateTax
  FlatAmount = pbFlatAmountTax
  FlatAmt = pbFlatAmountTax
  FlatLocked = pbFlatRateTax
  FlatPct = pbFlatRateTax
  FlatPctWithMax = pbTaxWithMax
  FlatPercent = pbTaxWithMax
  FlatPercentOfStateTax = pbPercentOfState
  FlatPerCheck = pbFlatAmountTax
  FlatPerCheckLimit = pbFlatAmountTaxAnnualized
  FlatRate = pbFlatRateTax
  FlatTax = pbFlatRateTax
  Formula = pbStepRateTax
  Graduated = pbStepRateTax
  GraduatedBracketPlusAddon = pbStepRateTax
  GraduatedPercent = pbStepRateTax
  GraduatedStandardDeduction = pbStepRateTax
  GraduatedStep = pbStepRateTax
  GraduatedTax = pbStepRateTax
  IRS20xxPub15T_Percentage = pbStepRateTax
  Liner = pbFlatRateTax
  LookupTable = pbStepRateTax
  Manual = pbFlatRateTax
  MaxWageTable = pbTaxWithMax
  NegCumulative = pbTaxWithMax
  ''' <summary>
  ''' None resolves to pbStepRateTax (1), not 0. It equals Bracketed by value, and 0 still names
  ''' nothing.
  ''' </summary>
  None = pbStepRateTax
  NonStandard_Flat = pbFlatRateTax
  NormalTable = pbStepRateTax
  NoTax = pbFlatAmountTax
  ntBracket = pbStepRateTax
  ntPct = pbFlatRateTax
  Numeric = pbStepRateTax
  OneLookup = pbStepRateTax
  OneTable = pbStepRateTax
  Other = pbFlatAmountTax
  ''' <summary>
  ''' Some pb-prefixed aliases reach the higher values. pbAnnualOverOneBracket is 4,
  ''' pbAnnualWithBaseTax 3, pbStateAddonFederalTax 7, pbLocalTax7 8 and pbAnnualWithMinWage 9.
  ''' </summary>
  pbAnnualOverOneBracket = pbFlatRateNonCumlativeMax
  pbAnnualWithBaseTax = pbTaxWithMax
  pbAnnualWithMinWage = pbFlatRateAnnualMin
  pbBracketTax = pbStepRateTax
  pbFlatRate = pbFlatRateTax
  pbLocalTax7 = pbPercentOfState
  pbMaxTaxFlat = pbFlatAmountTax
  pbMaxTaxFlatMonthly = pbFlatAmountTaxAnnualized
  pbStateAddonFederalTax = pbPercentOfFed
  pbTrtBraketTaxTable = pbStepRateTax
  pbTrtFlatPercent = pbFlatRateTax
  pbTrtNoRateEntryNeeded = pbFlatAmountTax
  pbTrtOtherRate = pbFlatRateTax
  PctInc = pbStepRateTax
  Percent = pbStepRateTax
  Percentage = pbStepRateTax
  PercentofDollar = pbFlatRateTax
  PercentOfTaxableEarnings = pbStepRateTax
  PercentOfWagesTable = pbTaxWithMax
  PercentWithMax = pbTaxWithMax
  PeriodicTbl = pbStepRateTax
  PreTaxWH = pbStepRateTax
  Progressive = pbStepRateTax
  Progressive_Bracket = pbTaxWithMax
  Range = pbStepRateTax
  RangeWithLowExemption = pbStepRateTax
  Rate = pbFlatRateTax
  Regressive = pbTaxWithMax
  Regular = pbStepRateTax
  rtComputeBracket = pbStepRateTax
  rtFlatPercentOfGross = pbFlatRateTax
  SAW_Flat = pbPercentOfState
  Schedule = pbTaxWithMax
  Simple = pbStepRateTax
  SimpleRate = pbFlatRateTax
  SpecialMedicareAllowance = pbFlatRateNonCumlativeMax
  SpecifiedRate = pbFlatRateTax
  SSMaxTax = pbFlatRateAnnualMin
  StatePctTable = pbStepRateTax
  StaticRate = pbFlatRateTax
  StatusRate = pbFlatRateTax
  Std = pbStepRateTax
  SupLaborTerTax3 = pbTaxWithMax
  Supplemental = pbFlatRateTax
  Table = pbStepRateTax
  TableFlatOverOver = pbFlatRateAnnualMin
  TableFlatRate = pbTaxWithMax
  TableMaxedTotal = pbTaxWithMax
  Tables = pbTaxWithMax
  TaxOnTax = pbPercentOfState
  TaxTable = pbTaxWithMax
  Tiered = pbTaxWithMax
  trFixedGross = pbPercentOfFed
  trGross = pbStepRateTax
  TtlWagesHours = pbFlatRateTax
  TwoTable = pbFlatRateTax
  UserEntry = pbFlatRateTax
  UseTaxTable = pbStepRateTax
  WageBase = pbTaxWithMax
  WageBaseTable = pbTaxWithMax
  WageBracket = pbStepRateTax
  WequetTable = pbFlatAmountTaxAnnualized
  WH = pbStepRateTax
  WithholdingTable = pbStepRateTax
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
  ''' <summary>
  ''' pbAEIC is 2. Values 3 and 4, and 6 through 9, have no name, so a stored number in those gaps
  ''' casts to an unnamed value.
  ''' </summary>
  pbAEIC = 2
  'Non-Annualizing Taxes
  pbOtherEntityTax = 5
  ''' <summary>
  ''' pbLocalTax is 10, the highest value.
  ''' </summary>
  pbLocalTax = 10
  ' Other names the parts use for these members
  AEIC = pbAEIC
  aEmpTax = pbWhTax
  alteviaOtherTax = pbOtherEntityTax
  alteviaTaxTypeW = pbWhTax
  alteviaWHTax = pbWhTax
  Assessment = pbOtherEntityTax
  City = pbLocalTax
  City_OC = pbLocalTax
  CityIncome = pbLocalTax
  CityReportingOnly = pbLocalTax
  CityTax = pbLocalTax
  County = pbLocalTax
  CountyIncome = pbLocalTax
  CountyIncomeTax = pbLocalTax
  CountyWH = pbLocalTax
  Credit = pbAEIC
  Disability = pbOtherEntityTax
  Disability_Tax = pbOtherEntityTax
  EE = pbAEIC
  EIC = pbAEIC
  EmployeeCity = pbLocalTax
  EmployeeSDI = pbOtherEntityTax
  EmployeeWithholding = pbWhTax
  EmployerContribution = pbAEIC
  EmpWH = pbOtherEntityTax
  Federal = pbWhTax
  FedWH = pbWhTax
  FICA = pbOtherEntityTax
  FPL = pbOtherEntityTax
  IncomeTax = pbLocalTax
  IncomeWithholding = pbWhTax
  IT = pbWhTax
  LOC = pbLocalTax
  Local = pbLocalTax
  Local_LocalIncomeTax = pbLocalTax
  Local_SupplementalTaxOnWithholding = pbOtherEntityTax
  Local_Withholding = pbWhTax
  LocalIncomeLiability = pbLocalTax
  LocalOccupation = pbLocalTax
  LocalTax = pbLocalTax
  LST = pbLocalTax
  MCCurr = pbLocalTax
  MediCare = pbOtherEntityTax
  ntCity = pbLocalTax
  ntWH = pbWhTax
  OccupationTax = pbLocalTax
  ''' <summary>
  ''' Other and OtherTax hold 10 (pbLocalTax), while alteviaOtherTax holds 5 (pbOtherEntityTax).
  ''' </summary>
  Other = pbLocalTax
  OtherTax = pbLocalTax
  pbAEICRefund = pbAEIC
  pbLocal = pbLocalTax
  pbStateTax = pbWhTax
  pbSUTA = pbOtherEntityTax
  pbTtLei = pbLocalTax
  pbTtSui = pbOtherEntityTax
  pbTtWh = pbWhTax
  pbWH = pbWhTax
  PerEarningsTax = pbOtherEntityTax
  Personal_Income = pbWhTax
  PFML = pbOtherEntityTax
  SDI = pbOtherEntityTax
  Social = pbOtherEntityTax
  SocSec = pbOtherEntityTax
  SpecialDeduction2 = pbOtherEntityTax
  SpecialMedicareAllowanceTax = pbOtherEntityTax
  StateW2MinusFedW2 = pbWhTax
  StateWithholding = pbWhTax
  [Sub] = pbLocalTax
  Sue = pbWhTax
  SUI_SDI_SUTA = pbOtherEntityTax
  SUT = pbWhTax
  TaxSelf = pbOtherEntityTax
  UC = pbOtherEntityTax
  UIEmyr = pbOtherEntityTax
  UnempIns = pbOtherEntityTax
  Unemployment = pbOtherEntityTax
  W2 = pbWhTax
  W2withhold = pbWhTax
  W_H = pbWhTax
  WH = pbWhTax
  Withhold = pbWhTax
  Withholding = pbWhTax
  WithholdingTax = pbWhTax
End Enum

#End Region

#Region "class TblLookup"
''' <summary>
''' The keys of the tax tables that catalogs add and look up by status.
''' </summary>
Public NotInheritable Class TblLookup
    ''' <summary>
    ''' Const values are compiled into the code that uses them. A change to one of these strings
    ''' reaches another assembly only after that assembly is rebuilt. NotInheritable blocks
    ''' subclassing.
    ''' </summary>
    Public Const S As String = "S"
    Public Const M As String = "M"
    Public Const H As String = "H"
    ''' <summary>
    ''' SDI and PFL are three-letter keys, unlike the one-letter S, M and H. All five strings are
    ''' distinct, so no two keys collide.
    ''' </summary>
    Public Const SDI As String = "SDI"
    Public Const PFL As String = "PFL"
End Class
#End Region
