' Configures a later set of withholding values for the same state tax object as alteviaID1301,
' with the same structure and higher thresholds. A shared constructor runs Init once per type,
' building one withholding definition with descending bracket tables keyed "S" and "M", a 7.4%
' default and bonus rate, and four status-driven prompts. Each instance constructor copies these
' shared settings into the like-named base members, sets guide and form text, and then calls
' InitEmpTaxes and InitEmperTaxes. No calculation overrides are present.
Option Compare Text

Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2
Imports System.Math


Public NotInheritable Class alteviaID1401
    Inherits Altevia.TaxEngine.TaxObjects.alteviaTaxObject

    ''' <summary>
    ''' Shadows the base members of the same names, so the instance constructor must reach the base
    ''' copies through MyBase.
    ''' </summary>
    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As DateTime
    Private Shared mImplementationDate As DateTime
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
    ''' <summary>
    ''' Used only as the exemptions prompt's AssocValue.
    ''' </summary>
    Private Const mStdAllow As Double = 3950.0

#Region " Tax Initialization "

''' <summary>
''' Because this is a shared constructor, the tables and prompts are built once and are common to
''' all instances.
''' </summary>
Shared Sub New()
Init()
End Sub

    Private Shared Sub Init()

        mTaxObjId = Altevia.TaxEngine.pbInterfaces2.pbTaxObjId.alteviaTaxObjID
        mTaxObjName = "Idaho"
        mEffectiveDate = DateChange.ChangeDate("1-1-2014")
        mImplementationDate = DateChange.ChangeDate("7-1-2014")

        ' Matches the 0.074 top rate of both tables, and it also feeds the Flat % prompt default.
        mDeftSupRate = 0.074
        mBonusRate = 0.074
        mBonusRateTip = ""

        'Employee Taxes
        InitWH()

        'taxes other than withholding
        InitOtherTaxes()

    End Sub

    Private Shared Sub InitWH()

        Dim TaxDef As New alteviaTaxDefinition
        With TaxDef
            .TaxRateType = pbTaxRateType.alteviaOneVariableLookup
            .Name = "W/H"
            .ReqWholeDollarRound = False
            .DeftRate = mDeftSupRate
' Constructed with True, with no individual plan types enabled.
.PreTaxRec = New alteviaPreTaxRecognizer(True)
            Dim taxtable As alteviaTaxTable
Dim TaxBracket As alteviaTaxBracket
            
            ' Rows descend to a 0 threshold. Middle values are cumulative amounts rounded to whole
            ' dollars, e.g. (3679 − 2250) × 0.016 = 22.86 → 23 and 23 + 1429 × 0.036 = 74.44 → 74.
            taxtable = .taxtables.Add("S")
	taxbracket = taxtable.Add(12968.0, 547.0, 0.074)
	taxbracket = taxtable.Add(9395.0, 293.0, 0.071)
	taxbracket = taxtable.Add(7966.0, 206.0, 0.061)
	taxbracket = taxtable.Add(6537.0, 133.0, 0.051)
	taxbracket = taxtable.Add(5108.0, 74.0, 0.041)
	taxbracket = taxtable.Add(3679.0, 23.0, 0.036)
	taxbracket = taxtable.Add(2250.0, 0.0, 0.016)
	taxbracket = taxtable.Add(0.0, 0.0, 0.0)
                
            ' Follows the same build-up, e.g. (11308 − 8450) × 0.016 = 45.73 → 46 and 46 + 2858 ×
            ' 0.036 = 148.89 → 149. Only "S" and "M" have tables.
            taxtable = .taxtables.Add("M")
	taxbracket = taxtable.Add(29886.0, 1093.0, 0.074)
	taxbracket = taxtable.Add(22740.0, 586.0, 0.071)
	taxbracket = taxtable.Add(19882.0, 412.0, 0.061)
	taxbracket = taxtable.Add(17024.0, 266.0, 0.051)
	taxbracket = taxtable.Add(14166.0, 149.0, 0.041)
	taxbracket = taxtable.Add(11308.0, 46.0, 0.036)
	taxbracket = taxtable.Add(8450.0, 0.0, 0.016)
	taxbracket = taxtable.Add(0.0, 0.0, 0.0)
        End With

        'Withholding description
        Dim emptaxdesc As New alteviaTaxDescription
        With emptaxdesc
            .ExcludeCode = pbExclude.alteviaExcludeWH
            .ShortName = "W/H"
            mEmpTaxDecs.Add(emptaxdesc)
            .LongName = "Withholding Tax"
            .TaxDefinitions = New alteviaTaxDefinitions
            .TaxType = pbTaxType.alteviaTaxTypeW
            .TaxDefinitions.Add(TaxDef)

            'Marital Status
            Dim pklStatusW As New alteviaPickList
                pklStatusW.Add("S", "Single")
                pklStatusW.Add("M", "Married")
                pklStatusW.Add("L", "L-Flat %")
                pklStatusW.Add("X", "Exempt")
            Dim prmStatusW As New alteviaPrompt
                prmStatusW.PickList = pklStatusW
                prmStatusW.Desc = "Status"
                prmStatusW.Type = pbPromptType.alteviaPromptTypePickList
                prmStatusW.ValueType = pbPromptValueType.alteviaPromptValueTypeString
                ' The default "M" matches the key of the second table.
                prmStatusW.DeftValue = "M"
            .UIPrompts.Add(prmStatusW)

            'Allowances
            Dim prmAllow As New alteviaPrompt
                prmAllow.Desc = "Exemptions"
                prmAllow.Type = pbPromptType.alteviaPromptTypeVal
                prmAllow.SubType = pbPromptSubType.alteviaPromptSubTypeETSDependent
                prmAllow.ValueType = pbPromptValueType.alteviaPromptValueTypeInteger
                prmAllow.DeftValue = 0
                ' Carries mStdAllow (3950.0) with the exemption count.
                prmAllow.AssocValue = mStdAllow
                prmAllow.PromptWhen = pbPromptWhen.alteviaPromptWhenAlways
                prmAllow.DependentsOnPrompt = prmStatusW
                prmAllow.DependentsOnValuesArray = New ArrayList(2)
                prmAllow.DependentsOnValuesArray.Add("X")
                prmAllow.DependentsOnValuesArray.Add("L")
            .UIPrompts.Add(prmAllow)

            'Flat %
            Dim prmWB As New alteviaPrompt
                prmWB.Desc = "Flat %"
                prmWB.Type = pbPromptType.alteviaPromptTypePercent
                prmWB.ValueType = pbPromptValueType.alteviaPromptValueTypeDouble
                prmWB.DeftValue = mDeftSupRate
                ' Linked to status "L" via PromptWhenDependents.
                prmWB.PromptWhen = pbPromptWhen.alteviaPromptWhenDependents
                prmWB.DependentsOnPrompt = prmStatusW
                prmWB.DependentsOnValuesArray = New ArrayList(1)
                prmWB.DependentsOnValuesArray.Add("L")
            .UIPrompts.Add(prmWB)

            'Added W/H
            Dim prmAddWH As New alteviaPrompt
                prmAddWH.Desc = "Added W/H"
                prmAddWH.Type = pbPromptType.alteviaPromptTypeAmt
                prmAddWH.ValueType = pbPromptValueType.alteviaPromptValueTypeDouble
                prmAddWH.DeftValue = 0
            .UIPrompts.Add(prmAddWH)

        End With

    End Sub

    Private Shared Sub InitOtherTaxes()
    End Sub

#End Region

#Region " Instance "

    Friend Sub New(ByVal IsDemo As Boolean)

        ' Only the demo flag is stored; no demo status is set in this constructor.
        mIsDemo = IsDemo
        'set all properties
        MyBase.mImplementationDate = mImplementationDate
        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate
        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs
        MyBase.mDeftSupRate = mDeftSupRate
        MyBase.mBonusRate = mBonusRate
        MyBase.mBonusRateTip = mBonusRateTip

        'initialize all descriptions
        mTaxGuideLink = "http://tax.idaho.gov/pubs/EPB00006_11-27-2013.pdf"
        mTaxGuideName = "Withholding Tax Guide"
        mW4Name = "W-4"
        mW4Link = "http://www.irs.gov/pub/irs-pdf/fw4.pdf"

        ' Called only once every base field above has been assigned.
        InitEmpTaxes()
        InitEmperTaxes()

    End Sub

#End Region

End Class
