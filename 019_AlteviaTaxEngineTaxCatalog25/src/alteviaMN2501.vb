' Builds the Minnesota withholding setup once, in the shared constructor: one graduated definition
' with Single and Married tables, a status picklist that also offers flat percent and exempt, and
' exemption, flat-rate and added-withholding prompts. Each instance made through the Friend
' constructor copies these shared values into the base tax object fields, then runs the base
' InitEmpTaxes and InitEmperTaxes. No city or employer taxes are defined, and no calculation is
' overridden.
#Region " Imports "
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2
#End Region
Public NotInheritable Class alteviaMN2501
    Inherits Altevia.TaxEngine.TaxObjects.alteviaTaxObject
#Region " Variables "
    ''' <summary>
    ''' These shared fields have the same names as base fields; the instance constructor copies them
    ''' into the MyBase fields.
    ''' </summary>
    Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    ''' <summary>
    ''' Per-exemption amount, used as the AssocValue of the Exemptions prompt.
    ''' </summary>
    Private Const mStdAllow As Double = 5200
#End Region
#Region " Shared Consructor and Init "
    Shared Sub New()
        '2025 parameters
        Init()
    End Sub
    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.Minnesota
        mTaxObjName = "Minnesota"
        mEffectiveDate = DateChange.ChangeDate("1-1-2025")
        mImplementationDate = DateChange.ChangeDate("1-1-2025")
        mDeftSupRate = 0.0625
        mBonusRate = 0.0625
        mBonusRateTip = ""
        InitWH()
        InitOtherTaxes()
    End Sub
    Private Shared Sub InitWH()
        Dim TD As New alteviaTaxDefinition
        TD.TaxRateType = pbTaxRateType.PeriodicTbl
        TD.Name = "W/H"
        TD.ReqWholeDollarRound = False
        TD.DeftRate = mDeftSupRate
        TD.PreTaxRec = New alteviaPreTaxRecognizer(True)
        TD.PreTaxRec.RecognizePlan(pbPreTaxType._414h) = True
        TD.PreTaxRec.RecognizePlan(pbPreTaxType._125) = True
        Dim GT As alteviaTaxTable
        ' Rows run from the highest threshold down to a zero row. Each row's second value is the
        ' previous row's value plus its rate times the band width, e.g. 1742.5 + (111540 − 37120)
        ' × 0.068 = 6803.06.
        GT = TD.TaxTables.Add("S")
        GT.Add(203180, 13996.8, 0.0985)
        GT.Add(111540, 6803.06, 0.0785)
        GT.Add(37120, 1742.5, 0.068)
        GT.Add(4550, 0, 0.0535)
        GT.Add(0, 0, 0)
        ' Built the same way, e.g. (61920 − 14300) × 0.0535 = 2547.67.
        GT = TD.TaxTables.Add("M")
        GT.Add(344710, 23260.31, 0.0985)
        GT.Add(203480, 12173.75, 0.0785)
        GT.Add(61920, 2547.67, 0.068)
        GT.Add(14300, 0, 0.0535)
        GT.Add(0, 0, 0)

        Dim TDC As New alteviaTaxDescription
        TDC.ExcludeCode = pbExclude.Exempt_All
        TDC.ShortName = "W/H"
        mEmpTaxDecs.Add(TDC)
        TDC.LongName = "Withholding Tax"
        TDC.TaxDefinitions = New alteviaTaxDefinitions
        TDC.TaxType = pbTaxType.SUT
        TDC.TaxDefinitions.Add(TD)
        ' S and M match the table keys; L and X have no table.
        Dim SS As New alteviaPickList
        SS.Add("S", "Single")
        SS.Add("M", "Married")
        SS.Add("L", "L-Flat %")
        SS.Add("X", "Exempt")
        Dim SP As New alteviaPrompt
        SP.PickList = SS
        SP.Desc = "Status"
        SP.Type = pbPromptType.List
        SP.ValueType = pbPromptValueType.String
        ' The status defaults to Married.
        SP.DeftValue = "M"
        TDC.UIPrompts.Add(SP)

        Dim PP As New alteviaPrompt
        PP.Desc = "Exemptions"
        PP.Type = pbPromptType.Multiplier
        PP.SubType = pbPromptSubType.Exemptions
        PP.ValueType = pbPromptValueType.Long
        PP.DeftValue = CLng(0)
        PP.AssocValue = mStdAllow
        PP.PromptWhen = pbPromptWhen.pbHideWhenValue
        PP.DependentsOnPrompt = SP
        PP.DependentsOnValuesArray = New ArrayList(2)
        PP.DependentsOnValuesArray.Add("X")
        PP.DependentsOnValuesArray.Add("L")
        TDC.UIPrompts.Add(PP)

        PP = New alteviaPrompt
        PP.Desc = "Flat %"
        PP.Type = pbPromptType.pbSuplemental
        PP.ValueType = pbPromptValueType.Percent
        PP.DeftValue = mDeftSupRate
        PP.PromptWhen = pbPromptWhen.pbHideWhenNotValue
        PP.DependentsOnPrompt = SP
        PP.DependentsOnValuesArray = New ArrayList(1)
        PP.DependentsOnValuesArray.Add("L")
        TDC.UIPrompts.Add(PP)

        PP = New alteviaPrompt
        PP.Desc = "Added W/H"
        PP.Type = pbPromptType.Currency
        PP.ValueType = pbPromptValueType.Currency
        PP.DeftValue = CLng(0)
        TDC.UIPrompts.Add(PP)
    End Sub
    ''' <summary>
    ''' Adds nothing, so the withholding description is the only employee tax description.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()
    End Sub
#End Region
#Region " New "
    ''' <summary>
    ''' Each instance shares the same description collections and rates; the shared values are
    ''' copied before the base init calls run.
    ''' </summary>
    Friend Sub New(IsDemo As Boolean)
        Me.mIsDemo = IsDemo
        MyBase.mImplementationDate = mImplementationDate
        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate
        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs
        MyBase.mDeftSupRate = mDeftSupRate
        MyBase.mBonusRate = mBonusRate
        MyBase.mBonusRateTip = mBonusRateTip
        mTaxGuideLink = "https://www.revenue.state.mn.us/sites/default/files/2019-12/wh_inst_20_0.pdf"
        mTaxGuideName = "Withholding Instructions"
        mW4Link = "https://www.revenue.state.mn.us/sites/default/files/2019-12/w-4mn.pdf"
        mW4Name = "W-4MN"
        InitEmpTaxes()
        InitEmperTaxes()
    End Sub
#End Region

End Class
