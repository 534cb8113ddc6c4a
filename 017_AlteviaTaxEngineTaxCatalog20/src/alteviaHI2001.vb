' Builds Hawaii's withholding and disability-insurance setup once in the shared constructor and
' copies it into each instance. InitWH adds a withholding description with single and married
' bracket tables, a four-entry status pick list, and prompts for exemptions, a flat percent and
' added withholding. InitOtherTaxes then appends a TDI description whose wage-base table stops the
' tax at a fixed cap. Both descriptions go into the same shared employee list, withholding first.
' The instance constructor copies the shared values into the base class, sets the guide and form
' names and links, and then calls InitEmpTaxes and InitEmperTaxes.
Option Compare Text
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

Partial Public NotInheritable Class alteviaHI2001
    Inherits alteviaTaxObject

#Region "OverridableVars"
    Private Shared mTaxObjId As pbTaxObjId

    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
#End Region

    ''' <summary>
    ''' mMaxSdiTax must equal mMaxSdiWages × mSdiRate (58210.88 × 0.005 = 291.0544); if either of
    ''' those changes, recompute the cap tax to match.
    ''' </summary>
    Private Const mSdiRate As Double = 0.005
    Private Const mMaxSdiWages As Double = 58210.88
    Private Const mMaxSdiTax As Double = 291.0544
    ''' <summary>
    ''' Per-exemption amount, carried as the Exemptions prompt's AssocValue.
    ''' </summary>
    Private Const mStdAllow As Double = 1144 'effective 12/1/2009

    ''' <summary>
    ''' Runs once before the class is first used, so both descriptions and their tables are shared
    ''' by every instance.
    ''' </summary>
    Shared Sub New()
        Init() 'shared overridable
    End Sub

    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.pbHI
        mTaxObjName = "Hawaii"
        mEffectiveDate = DateChange.ChangeDate("1-1-2020")
        mImplementationDate = DateChange.ChangeDate("1-1-2020")
        InitWH()
        InitOtherTaxes()
    End Sub

    Private Shared Sub InitWH()

        Dim pn2, pn As alteviaPrompt

        Dim mTaxDef As New alteviaTaxDefinition
        With mTaxDef
            .TaxRateType = pbTaxRateType.LookupTable
            .Name = "W/H"

            'optional params
            .ReqWholeDollarRound = False
            .DeftRate = mDeftSupRate
            ' Withholding recognizes cafeteria plans as well as Sections 125, 129, 401(k) and
            ' 403(b), unlike the TDI definition below.
            .PreTaxRec = New alteviaPreTaxRecognizer(TrueForCafeteria:=True)
            .PreTaxRec.RecognizePlan(pbPreTaxType.Section125) = True
            .PreTaxRec.RecognizePlan(pbPreTaxType.Section129) = True
            .PreTaxRec.RecognizePlan(pbPreTaxType.Section401k) = True
            .PreTaxRec.RecognizePlan(pbPreTaxType.Section403b) = True

            'TaxTable
            Dim mTaxTable As alteviaTaxTable = .TaxTables.Add("S")
            Dim mTaxBracket As alteviaTaxBracket

            'effective 1/1/09
            mTaxBracket = mTaxTable.Add(36000, 2266, 0.079)
            mTaxBracket = mTaxTable.Add(24000, 1354, 0.076)
            mTaxBracket = mTaxTable.Add(19200, 1008, 0.072)
            mTaxBracket = mTaxTable.Add(14400, 682, 0.068)
            mTaxBracket = mTaxTable.Add(9600, 374, 0.064)
            mTaxBracket = mTaxTable.Add(4800, 110, 0.055)
            mTaxBracket = mTaxTable.Add(2400, 34, 0.032)
            mTaxBracket = mTaxTable.Add(0, 0, 0.014)
            ' Married floors are exactly twice the single floors (2400 becomes 4800, 36000 becomes
            ' 72000), at the same rates.
            mTaxTable = .TaxTables.Add("M")

            'effective 1/1/09
            mTaxBracket = mTaxTable.Add(72000, 4531, 0.079)
            mTaxBracket = mTaxTable.Add(48000, 2707, 0.076)
            mTaxBracket = mTaxTable.Add(38400, 2016, 0.072)
            mTaxBracket = mTaxTable.Add(28800, 1363, 0.068)
            mTaxBracket = mTaxTable.Add(19200, 749, 0.064)
            mTaxBracket = mTaxTable.Add(9600, 221, 0.055)
            mTaxBracket = mTaxTable.Add(4800, 67, 0.032)
            mTaxBracket = mTaxTable.Add(0, 0, 0.014)
        End With

        Dim mTaxDesc As New alteviaTaxDescription
        mTaxDesc.ExcludeCode = pbExclude.ExDefault
        mTaxDesc.ShortName = "W/H"
        mEmpTaxDecs.Add(mTaxDesc)

        With mTaxDesc
            .LongName = "Withholding Tax"
            .TaxDefinitions = New alteviaTaxDefinitions
            .TaxType = pbTaxType.Personal_Income
            .TaxDefinitions.Add(mTaxDef)

            Dim mPickList As New alteviaPickList
            ' These statuses carry no TaxTableKey, but S and M use the same codes as the two
            ' tables added above.
            mPickList.Add(Code:="S", Desc:="Single")
            mPickList.Add(Code:="M", Desc:="Married")
            mPickList.Add(Code:="L", Desc:="L-Flat %")
            mPickList.Add(Code:="X", Desc:="Exempt")

            pn = New alteviaPrompt
            With pn
                .PickList = mPickList
                .Desc = "Status"
                .Type = pbPromptType.PickList
                .ValueType = pbPromptValueType.Text
                ' The default status is M.
                .DeftValue = "M"
            End With
            .UIPrompts.Add(pn)

            pn2 = New alteviaPrompt
            With pn2
                .Desc = "Exemptions"
                .Type = pbPromptType.Quantity
                .SubType = pbPromptSubType.Units
                .ValueType = pbPromptValueType.Number
                .DeftValue = 0
                .AssocValue = mStdAllow
                .PromptWhen = pbPromptWhen.Always
                ' Linked to the status prompt by the exempt and flat-percent codes X and L; the
                ' flat-percent prompt below lists L alone.
                .DependentsOnPrompt = pn
                .DependentsOnValuesArray = New System.Collections.ArrayList(2)
                .DependentsOnValuesArray.Add("X")
                .DependentsOnValuesArray.Add("L")
            End With
            mTaxDesc.UIPrompts.Add(pn2)

            pn2 = New alteviaPrompt
            With pn2
                .Desc = "Flat %"
                .Type = pbPromptType.pbSuplemental
                .ValueType = pbPromptValueType.Percent
                .DeftValue = mDeftSupRate
                .PromptWhen = pbPromptWhen.Never
                .DependentsOnPrompt = pn
                .DependentsOnValuesArray = New System.Collections.ArrayList(1)
                .DependentsOnValuesArray.Add("L")
            End With
            mTaxDesc.UIPrompts.Add(pn2)

            pn2 = New alteviaPrompt
            With pn2
                .Desc = "Added W/H"
                .Type = pbPromptType.pbAddedWh
                .ValueType = pbPromptValueType.USD
                .DeftValue = 0
            End With
            mTaxDesc.UIPrompts.Add(pn2)

        End With

    End Sub

    ''' <summary>
    ''' Builds the TDI description and appends it to the shared employee list after withholding, so
    ''' it is always the second entry there.
    ''' </summary>
    Private Shared Sub InitOtherTaxes()

        Dim mTaxDef As New alteviaTaxDefinition
        With mTaxDef
            .Name = "TDI"
            ' TrueForCafeteria is False and no plan is switched on, so this definition recognizes
            ' none of the plans withholding does.
            .PreTaxRec = New alteviaPreTaxRecognizer(TrueForCafeteria:=False)
            .TaxRateType = pbTaxRateType.WageBaseTable

            Dim mSDITaxTable As alteviaTaxTable = .TaxTables.Add("TDI")
            Dim SdiCap As Double = mMaxSdiTax
            Dim SDIWageCap As Double = mMaxSdiWages
            ' Above the wage cap the rate is 0 and the base is the cap tax, so the tax stops
            ' growing there; below it 0.5% applies, e.g. 40000 in wages gives 200.
            mSDITaxTable.Add(SDIWageCap, SdiCap, 0)
            mSDITaxTable.Add(0, 0, mSdiRate)

        End With

        Dim mTaxDesc As New alteviaTaxDescription
        With mTaxDesc
            .ExcludeCode = pbExclude.ExStdDefE
            .ShortName = "TDI"
            .LongName = "Disability Insurance"
            .TaxDefinitions = New alteviaTaxDefinitions
            .TaxDefinitions.Add(mTaxDef)
            .TaxType = pbTaxType.Disability_Tax

            Dim pt As New alteviaPrompt
            With pt
                .Desc = "TDI %"
                .Type = pbPromptType.DeductionLimit
                .ValueType = pbPromptValueType.Percent
                ' Defaults to the same 0.005 rate the TDI table uses.
                .DeftValue = mSdiRate
            End With
            .UIPrompts.Add(pt)

        End With
        mEmpTaxDecs.Add(mTaxDesc)
    End Sub

#Region "Overrides"
    ''' <summary>
    ''' Base fields are filled from the shared values before InitEmpTaxes and InitEmperTaxes are
    ''' called.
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
        ' The guide and HW-4 names and links are assigned here for each instance, instead of being
        ' taken from shared fields set in Init.
        mTaxGuideLink = "http://www6.hawaii.gov/tax/pubs/12bklta.pdf"
        mTaxGuideName = "Employer's Guide"
        mW4Link = "http://www6.hawaii.gov/tax/2009/hw4.pdf"
        mW4Name = "HW-4"
        InitEmpTaxes() 'override in ours
        InitEmperTaxes() 'override in ours
    End Sub

#End Region


End Class
