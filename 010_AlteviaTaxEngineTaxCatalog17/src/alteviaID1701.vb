Option Compare Text
Option Explicit On
Option Infer Off

''' <summary>
''' Idaho withholding tax object with single and married bracket tables. It has no
''' standard-exemption or federal-deduction override and leaves mFedTaxAmtsNeeded unset.
''' </summary>
Public NotInheritable Class alteviaID1701
    Inherits TaxObjects.alteviaTaxObject

    Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New TaxObjects.alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New TaxObjects.alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""

    Private Const mStdAllow As Double = 4050

    Shared Sub New()
        'Prior to any instance
        Init()
    End Sub

    ''' <summary>
    ''' mDeftSupRate has to be set before InitWH, which copies it into DeftRate and the Flat %
    ''' default.
    ''' </summary>
    Private Shared Sub Init()

        'Init the public shared properties

        mTaxObjId = pbInterfaces2.pbTaxObjId.W_H_ID  'Should be forced from DB lkup
        mTaxObjName = "Idaho"

        mEffectiveDate = ChangeDate("1-1-2017")
        mImplementationDate = ChangeDate("1-1-2017")

        mDeftSupRate = 0.06  'Maybe, not sure
        mBonusRate = 0.06
        mBonusRateTip = ""

        InitWH()                'Objects for Employee Taxes; W/H, FICA, etc
        InitOtherTaxes()        'Objects for Employer, other types of taxes; Unemployement etc
    End Sub
    Private Shared Sub InitWH()

        'Init Employee W/H taxes----------------------------------------------------------------------------------------------

        Dim TheTaxDef As TaxObjects.alteviaTaxDefinition = New TaxObjects.alteviaTaxDefinition

        With TheTaxDef
            .TaxRateType = pbInterfaces2.pbTaxRateType.Std
            .Name = "W/H"
            ' The bases below are whole dollars as well.
            .ReqWholeDollarRound = True
            .DeftRate = mDeftSupRate
            .PreTaxRec = New TaxObjects.alteviaPreTaxRecognizer(True)
            .PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.Section125) = True      'Default for support
            .PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.PreTax401k) = True      'Default for support
        End With

        'Now the Bracket tables -----------------------------------------------------------

        Dim TheTable As TaxObjects.alteviaTaxTable
        Dim TheBracket As TaxObjects.alteviaTaxBracket

        ' Key S matches the Single pick-list value. L and X have no table.
        TheTable = TheTaxDef.TaxTables.Add("S")

        ' Rows are (floor, base, rate), and below 2300 the rate is 0. Each base is the build-up
        ' from the row below rounded to whole dollars, e.g. (3772 - 2300) x 0.016 = 23.55 is kept
        ' as 24. Earnings of 20000 give 563 + 6657 x 0.074 = 1055.62.
        With TheTable
            TheBracket = .Add(13343, 563, 0.074)
            TheBracket = .Add(9662, 302, 0.071)
            TheBracket = .Add(8190, 212, 0.061)
            TheBracket = .Add(6717, 137, 0.051)
            TheBracket = .Add(5245, 77, 0.041)
            TheBracket = .Add(3772, 24, 0.036)
            TheBracket = .Add(2300, 0, 0.016)
            TheBracket = .Add(0, 0.0, 0.0)
        End With

        ' Key M matches Married, which is the status default.
        TheTable = TheTaxDef.TaxTables.Add("M")

        ' No tax below 8650. (11594 - 8650) x 0.016 = 47.10 is kept as 47.
        With TheTable
            TheBracket = .Add(30736, 1127, 0.074)
            TheBracket = .Add(23374, 604, 0.071)
            TheBracket = .Add(20430, 424, 0.061)
            TheBracket = .Add(17484, 274, 0.051)
            TheBracket = .Add(14540, 153, 0.041)
            TheBracket = .Add(11594, 47, 0.036)
            TheBracket = .Add(8650, 0, 0.016)
            TheBracket = .Add(0, 0.0, 0.0)
        End With

        'EmpTaxDescription -----------------------------------------------------------------------------------------

        Dim TheTaxDesc As TaxObjects.alteviaTaxDescription = New TaxObjects.alteviaTaxDescription
        With TheTaxDesc
            .ExcludeCode = pbInterfaces2.pbExclude.Withholding
            .ShortName = "W/H"
            mEmpTaxDecs.Add(TheTaxDesc)

            .LongName = "Withholding Tax"
            .TaxDefinitions = New TaxObjects.alteviaTaxDefinitions
            .TaxType = pbInterfaces2.pbTaxType.WH       'Most common type
            .TaxDefinitions.Add(TheTaxDef)

            'Now add the Prompts -----------------------------------------------------------------------------------------

            Dim TheP As TaxObjects.alteviaPrompt
            Dim MPrompt As TaxObjects.alteviaPrompt
            Dim ThePL As TaxObjects.alteviaPickList

            'Now the Std Prompts for W/H type:  1st the MStatus .
            ThePL = New TaxObjects.alteviaPickList
            ThePL.Add("S", "Single")
            ThePL.Add("M", "Married")
            ThePL.Add("L", "L-Flat %")
            ThePL.Add("X", "Exempt")

            MPrompt = New TaxObjects.alteviaPrompt
            MPrompt.PickList = ThePL
            MPrompt.Desc = "Status"
            MPrompt.Type = pbInterfaces2.pbPromptType.MStatus
            MPrompt.ValueType = pbInterfaces2.pbPromptValueType.StrObj
            MPrompt.DeftValue = "M"

            .UIPrompts.Add(MPrompt)


            'Now Exemptions
            TheP = New TaxObjects.alteviaPrompt
            TheP.Desc = "Exemptions"    '"Std Allow"
            TheP.Type = pbInterfaces2.pbPromptType.Exemption
            TheP.SubType = pbInterfaces2.pbPromptSubType.pbPreTaxQuantity
            TheP.ValueType = pbInterfaces2.pbPromptValueType.Whole
            TheP.DeftValue = 0
            ' Each exemption claimed is paired with 4050 through AssocValue.
            TheP.AssocValue = mStdAllow
            TheP.PromptWhen = pbInterfaces2.pbPromptWhen.BeforeNTimesPerPay
            TheP.DependentsOnPrompt = MPrompt
            TheP.DependentsOnValuesArray = New ArrayList(2)
            TheP.DependentsOnValuesArray.Add("X")
            TheP.DependentsOnValuesArray.Add("L")
            .UIPrompts.Add(TheP)

            'Now the L-flat % prompt, dependent on MStatus = L (for prompt objects that HAVE PickLists)
            TheP = New TaxObjects.alteviaPrompt
            TheP.Desc = "Flat %"
            TheP.Type = pbInterfaces2.pbPromptType.FlatPct
            TheP.ValueType = pbInterfaces2.pbPromptValueType.Pct      'Actual integer value specified by user
            ' The default follows mDeftSupRate, so changing that rate moves this default and
            ' DeftRate together.
            TheP.DeftValue = mDeftSupRate
            TheP.PromptWhen = pbInterfaces2.pbPromptWhen.AfterOncePerPay
            TheP.DependentsOnPrompt = MPrompt
            TheP.DependentsOnValuesArray = New ArrayList(1)
            TheP.DependentsOnValuesArray.Add("L")               'Only one value, but still make it an array
            .UIPrompts.Add(TheP)

            'Add Prompt for added Withholding
            TheP = New TaxObjects.alteviaPrompt
            TheP.Desc = "Added W/H"
            TheP.Type = pbInterfaces2.pbPromptType.FlatDollar
            TheP.ValueType = pbInterfaces2.pbPromptValueType.Dollar      'Actual integer value specified by user
            TheP.DeftValue = 0
            ' Not tied to any status value.
            TheP.DependentsOnValuesArray = Nothing
            .UIPrompts.Add(TheP)
        End With
    End Sub
    Private Shared Sub InitOtherTaxes()

    End Sub
    Friend Sub New(ByVal IsDemo As Boolean)

        mIsDemo = IsDemo

        'In other objects, these values come from the DB, for this special implementation, from shared vals
        MyBase.mImplementationDate = mImplementationDate
        ' All MyBase fields are filled before InitEmpTaxes and InitEmperTaxes at the end, which
        ' look up by these keys.
        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate
        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs

        MyBase.mDeftSupRate = mDeftSupRate
        MyBase.mBonusRate = mBonusRate
        MyBase.mBonusRateTip = mBonusRateTip

        mTaxGuideLink = "http://tax.idaho.gov/pubs/EPB00006_06-22-2016.pdf"
        mTaxGuideName = "Withholding Tax Guide"

        mW4Name = "W-4"
        mW4Link = "http://www.irs.gov/pub/irs-pdf/fw4.pdf"


        'These are the keys (TaxObjs) the parent class will use to look up the tables and regs
        InitEmpTaxes()                  'Objects for Employee Taxes; W/H, FICA, etc
        InitEmperTaxes()                'Objects for Employer, other types of taxes; Unemployement etc
    End Sub
End Class
