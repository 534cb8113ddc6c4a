' Builds the Hawaii tax catalog once per type. The shared constructor runs Init, which fills the
' shared identity fields and then two shared builders. The first builder adds a withholding
' description with single and married bracket tables and its status, exemption, flat-percent and
' added-amount prompts. The second adds a disability insurance tax whose rate table is capped.
' Each instance constructor copies the shared values into the inherited base fields and sets its
' guide and form names, then calls InitEmpTaxes and InitEmperTaxes, so those two run after every
' base field is filled.
Option Compare Text
Option Explicit On
Option Strict On

Imports System.Math
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.TaxCalc

Partial Public NotInheritable Class alteviaHI2501
    Inherits alteviaTaxObject

#Region "Module Level Declares"
    ''' <summary>
    ''' Disability rate of 0.5%. It serves as both the lower row rate of the TDI table and the
    ''' default of the TDI % prompt.
    ''' </summary>
    Private Const mSdiRate As Double = 0.005
    ''' <summary>
    ''' The weekly wage below at 0.5%: 1441.72 × 0.005 = 7.2086, which rounds to 7.21 in cents.
    ''' </summary>
    Private Const mMaxWeeklyTaxAmt As Double = 7.21
    ''' <summary>
    ''' Weekly wage cap. Times 52 weeks it gives the annual cap below: 1441.72 × 52 = 74969.44.
    ''' </summary>
    Private Const mMaxWeeklyWage As Double = 1441.72
    Private Const mMaxSdiWages As Double = 74969.44
    ''' <summary>
    ''' The annual wage cap at the 0.5% rate: 74969.44 × 0.005 = 374.8472, written with the trailing
    ''' digits a Double product carries.
    ''' </summary>
    Private Const mMaxSdiTax As Double = 374.84720000000004
    ''' <summary>
    ''' Per-exemption amount, handed to the Exemptions prompt as its AssocValue.
    ''' </summary>
    Private Const mStdAllow As Double = 1144
    ''' <summary>
    ''' Dollar amount given to both the Single and the Married pick-list entries.
    ''' </summary>
    Private Const mLumpAllowqance As Double = 1650

    Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date

    ''' <summary>
    ''' Employee tax descriptions, held in the order the two builders add them. The instance
    ''' constructor hands this field to the base.
    ''' </summary>
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions()
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions()
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""


#End Region

    ''' <summary>
    ''' Runs once before the type is first used, so the catalog is built a single time and not per
    ''' instance.
    ''' </summary>
    Shared Sub New()
        Init()
    End Sub

    Private Shared Sub Init()
        mTaxObjId = pbInterfaces2.pbTaxObjId.pbHI
        mTaxObjName = "Hawaii"
        mEffectiveDate = ChangeDate("1-1-2025")
        mImplementationDate = ChangeDate("1-1-2025")
        ' InitWH runs first, so W/H is the first description and TDI the second.
        InitWH()
        InitOtherTaxes()
    End Sub


#Region "Initialize Withholding and Other Taxes"

    Private Shared Sub InitWH()
        Dim Prompt As alteviaPrompt
        Dim PrePrompt As alteviaPrompt
        Dim PickList As alteviaPickList
        Dim TaxBracket As alteviaTaxBracket
        Dim TaxTable As alteviaTaxTable


        Dim TaxDef As New alteviaTaxDefinition()
        ' Cumulative tables: each row gives a starting threshold, a base amount and a rate.
        TaxDef.TaxRateType = pbInterfaces2.pbTaxRateType.Cumulative
        TaxDef.Name = "W/H"
        TaxDef.ReqWholeDollarRound = False
        TaxDef.DeftRate = mDeftSupRate
        ' Only these four pre-tax plan types are marked as recognized for withholding. The TDI
        ' definition gets a recognizer built with False and no plans.
        TaxDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
        TaxDef.PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.PreTax401kPct) = True
        TaxDef.PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.PreTax401kAmt) = True
        TaxDef.PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.PreTax125PctPost) = True
        TaxDef.PreTaxRec.RecognizePlan(pbInterfaces2.pbPreTaxType.PreTax125AmtPost) = True

        ' Single table, with rows added from the highest threshold down to zero. Each base equals
        ' the previous base plus the lower bracket's span at its rate: 9600 × 0.014 = 134.4,
        ' listed as 134, and 134 + 4800 × 0.032 = 287.6, listed as 288.
        TaxTable = TaxDef.TaxTables.Add("S")
        TaxBracket = TaxTable.Add(125000, 8391.0#, 0.079)
        TaxBracket = TaxTable.Add(48000, 2539.0#, 0.076)
        TaxBracket = TaxTable.Add(36000, 1675.0#, 0.072)
        TaxBracket = TaxTable.Add(24000, 859.0#, 0.068)
        TaxBracket = TaxTable.Add(19200, 552.0#, 0.064)
        TaxBracket = TaxTable.Add(14400, 288.0#, 0.055)
        TaxBracket = TaxTable.Add(9600, 134.0#, 0.032)
        TaxBracket = TaxTable.Add(0, 0, 0.014)

        ' Married thresholds are exactly twice the single ones, and the bases follow the same
        ' running sum. For example, 19200 × 0.014 = 268.8, listed as 269, so this base is not
        ' simply 2 × 134.
        TaxTable = TaxDef.TaxTables.Add("M")
        TaxBracket = TaxTable.Add(250000, 16782.0#, 0.079)
        TaxBracket = TaxTable.Add(96000, 5078.0#, 0.076)
        TaxBracket = TaxTable.Add(72000, 3350.0#, 0.072)
        TaxBracket = TaxTable.Add(48000, 1718.0#, 0.068)
        TaxBracket = TaxTable.Add(38400, 1104.0#, 0.064)
        TaxBracket = TaxTable.Add(28800, 576.0#, 0.055)
        TaxBracket = TaxTable.Add(19200, 269.0#, 0.032)
        TaxBracket = TaxTable.Add(0, 0, 0.014)


        Dim TaxDesc As New alteviaTaxDescription()
        TaxDesc.ExcludeCode = pbInterfaces2.pbExclude.ExcludeFromWH
        TaxDesc.ShortName = "W/H"
        mEmpTaxDecs.Add(TaxDesc)
        TaxDesc.LongName = "Withholding Tax"
        TaxDesc.TaxDefinitions = New alteviaTaxDefinitions()
        TaxDesc.TaxType = pbInterfaces2.pbTaxType.WithholdingTax
        TaxDesc.TaxDefinitions.Add(TaxDef)


        ' Single and Married each carry a code, a label, the 1650 amount and a fourth argument
        ' that matches a table key added above, which links the status to its bracket table. L and
        ' X have neither.
        PickList = New alteviaPickList()
        PickList.Add("S", "Single", mLumpAllowqance, "S")
        PickList.Add("M", "Married", mLumpAllowqance, "M")
        PickList.Add("L", "L-Flat %")
        PickList.Add("X", "Exempt")

        PrePrompt = New alteviaPrompt()
        PrePrompt.PickList = PickList
        PrePrompt.Desc = "Status"
        PrePrompt.Type = pbInterfaces2.pbPromptType.LabelOrPickList
        PrePrompt.ValueType = pbInterfaces2.pbPromptValueType.Alphanumeric
        PrePrompt.DeftValue = "M"
        TaxDesc.UIPrompts.Add(PrePrompt)

        ' Exemption count prompt. It carries 1144 per exemption as its AssocValue, uses PromptWhen
        ' AlwaysValidate, and is tied to the status prompt through codes X and L.
        Prompt = New alteviaPrompt()
        Prompt.Desc = "Exemptions"
        Prompt.Type = pbInterfaces2.pbPromptType.Exemptions
        Prompt.SubType = pbInterfaces2.pbPromptSubType.MultiplyExemption
        Prompt.ValueType = pbInterfaces2.pbPromptValueType.Integer
        Prompt.DeftValue = 0
        Prompt.AssocValue = mStdAllow
        Prompt.PromptWhen = pbInterfaces2.pbPromptWhen.AlwaysValidate

        Prompt.DependentsOnPrompt = PrePrompt
        Prompt.DependentsOnValuesArray = New ArrayList(2)
        Prompt.DependentsOnValuesArray.Add("X")
        Prompt.DependentsOnValuesArray.Add("L")
        TaxDesc.UIPrompts.Add(Prompt)

        ' Flat-percent prompt tied to status L alone. It is not optional, and it defaults to the
        ' same shared rate the W/H definition uses as its DeftRate.
        Prompt = New alteviaPrompt()
        Prompt.Desc = "Flat %"
        Prompt.Type = pbInterfaces2.pbPromptType.ExtraWHFixedPct
        Prompt.ValueType = pbInterfaces2.pbPromptValueType.Percent
        Prompt.DeftValue = mDeftSupRate
        Prompt.PromptWhen = pbInterfaces2.pbPromptWhen.NotOptional
        Prompt.DependentsOnPrompt = PrePrompt
        Prompt.DependentsOnValuesArray = New ArrayList(1)
        Prompt.DependentsOnValuesArray.Add("L")
        TaxDesc.UIPrompts.Add(Prompt)

        ' Extra withholding amount prompt, with no status dependency and a default of zero.
        Prompt = New alteviaPrompt()
        Prompt.Desc = "Added W/H"
        Prompt.Type = pbInterfaces2.pbPromptType.ExtraWHAmt
        Prompt.ValueType = pbInterfaces2.pbPromptValueType.Dollar
        Prompt.DeftValue = 0
        TaxDesc.UIPrompts.Add(Prompt)
    End Sub


#Region "InitOtherTaxes"

    Private Shared Sub InitOtherTaxes()
        Dim Prompt As alteviaPrompt
        Dim TaxTable As alteviaTaxTable

        Dim TaxDef As New alteviaTaxDefinition()
        TaxDef.Name = "TDI"
        TaxDef.PreTaxRec = New alteviaPreTaxRecognizer(False)
        ' NegCumulative table of two rows. From zero the rate is 0.5%, so 10000 of wages gives 50.
        ' From the 74969.44 cap, the row carries the 374.8472 cap amount at rate 0, so the tax
        ' stops growing there.
        TaxDef.TaxRateType = pbInterfaces2.pbTaxRateType.NegCumulative

        TaxTable = TaxDef.TaxTables.Add("TDI")
        TaxTable.Add(mMaxSdiWages, mMaxSdiTax, 0.0#)
        TaxTable.Add(0.0#, 0.0#, mSdiRate)

        Dim TaxDesc As New alteviaTaxDescription()
        TaxDesc.ExcludeCode = pbInterfaces2.pbExclude.TDI
        TaxDesc.ShortName = "TDI"
        TaxDesc.LongName = "Disability Insurance"
        TaxDesc.TaxDefinitions = New alteviaTaxDefinitions()
        TaxDesc.TaxDefinitions.Add(TaxDef)
        TaxDesc.TaxType = pbInterfaces2.pbTaxType.PerEarningsTax

        ' Fixed-percent prompt whose default is the same 0.5% rate as the table.
        Prompt = New alteviaPrompt()
        Prompt.Desc = "TDI %"
        Prompt.Type = pbInterfaces2.pbPromptType.FixedPct
        Prompt.ValueType = pbInterfaces2.pbPromptValueType.Percent
        Prompt.DeftValue = mSdiRate
        TaxDesc.UIPrompts.Add(Prompt)

        ' Added after InitWH's description, so TDI comes second in the collection.
        mEmpTaxDecs.Add(TaxDesc)
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Per-instance setup: the shared catalog fields go into the base, while the guide and form
    ''' names and links are set per instance.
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

        mTaxGuideLink = "http://www6.hawaii.gov/tax/pubs/12bklta.pdf"
        mTaxGuideName = "Employer's Guide"
        mW4Link = "http://www6.hawaii.gov/tax/2009/hw4.pdf"
        mW4Name = "HW-4"


        ' These base methods run last, after every base field above has been filled.
        InitEmpTaxes()
        InitEmperTaxes()
    End Sub

End Class
