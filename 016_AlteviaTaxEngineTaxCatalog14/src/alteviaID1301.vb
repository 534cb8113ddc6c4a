' Sets up withholding for one state tax object, with no overridden calculation steps. The shared
' constructor runs Init once per type, which sets the object's identity, a 7.4% default and bonus
' rate, and one withholding definition with two bracket tables keyed "S" and "M". Init also builds
' four UI prompts driven by the status pick list. Each instance copies these shared values into
' the same-named base members, sets form and guide text, and only then calls InitEmpTaxes and
' InitEmperTaxes.
Option Compare Text

Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2
Imports System.Math


Public NotInheritable Class alteviaID1301
    Inherits Altevia.TaxEngine.TaxObjects.alteviaTaxObject

    ''' <summary>
    ''' These shared fields shadow base members of the same names, so the instance constructor must
    ''' use MyBase. to assign the base copies.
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
    ''' Its only use here is as the exemptions prompt's AssocValue.
    ''' </summary>
    Private Const mStdAllow As Double = 3900.0

#Region " Tax Initialization "

''' <summary>
''' Executes once per type, so every instance shares the tables and prompts built here.
''' </summary>
Shared Sub New()
Init()
End Sub

    Private Shared Sub Init()

        mTaxObjId = Altevia.TaxEngine.pbInterfaces2.pbTaxObjId.alteviaTaxObjID
        mTaxObjName = "Idaho"
        mEffectiveDate = DateChange.ChangeDate("1-1-2013")
        mImplementationDate = DateChange.ChangeDate("3-28-2013")

        ' 0.074 is also the top rate in both tables below.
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
' Only constructed with True here; no plan types are switched on individually.
.PreTaxRec = New alteviaPreTaxRecognizer(True)
            Dim taxtable As alteviaTaxTable
Dim TaxBracket As alteviaTaxBracket
            
            ' Rows run from the highest threshold down to 0. Each middle value is the running
            ' total rounded to whole dollars, e.g. (3609 − 2200) × 0.016 = 22.54 → 23, and 23 +
            ' 1409 × 0.036 = 73.72 → 74.
            taxtable = .taxtables.Add("S")
	TaxBracket = taxtable.Add(12768.0, 540.0, 0.074)
	TaxBracket = taxtable.Add(9245.0, 290.0, 0.071)
	TaxBracket = taxtable.Add(7836.0, 204.0, 0.061)
	TaxBracket = taxtable.Add(6427.0, 132.0, 0.051)
	TaxBracket = taxtable.Add(5018.0, 74.0, 0.041)
	TaxBracket = TaxTable.Add(3609.0, 23.0, 0.036)
	TaxBracket = taxtable.Add(2200.0, 0.0, 0.016)
	TaxBracket = taxtable.Add(0.0, 0.0, 0.0)
            ' Follows the same pattern, e.g. (11118 − 8300) × 0.016 = 45.09 → 45. The keys "S" and
            ' "M" match the pick list codes, and there is no table for "L" or "X".
            taxtable = .taxtables.Add("M")
	TaxBracket = taxtable.Add(29436.0, 1078.0, 0.074)
	TaxBracket = taxtable.Add(22390.0, 578.0, 0.071)
	TaxBracket = taxtable.Add(19572.0, 406.0, 0.061)
	TaxBracket = taxtable.Add(16754.0, 262.0, 0.051)
	TaxBracket = taxtable.Add(13936.0, 146.0, 0.041)
	TaxBracket = taxtable.Add(11118.0, 45.0, 0.036)
	TaxBracket = taxtable.Add(8300.0, 0.0, 0.016)
	TaxBracket = taxtable.Add(0.0, 0.0, 0.0)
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
                ' Defaults to "M", so an untouched prompt selects the "M" table key.
                prmStatusW.DeftValue = "M"
            .UIPrompts.Add(prmStatusW)

            'Allowances
            Dim prmAllowanceW As New alteviaPrompt

                prmAllowanceW.Desc = "Exemptions"
                prmAllowanceW.Type = pbPromptType.alteviaPromptTypeVal
                prmAllowanceW.SubType = pbPromptSubType.alteviaPromptSubTypeETSDependent
                prmAllowanceW.ValueType = pbPromptValueType.alteviaPromptValueTypeInteger
                prmAllowanceW.DeftValue = 0
                ' Carries mStdAllow (3900.0) alongside the exemption count.
                prmAllowanceW.AssocValue = mStdAllow
                prmAllowanceW.PromptWhen = pbPromptWhen.alteviaPromptWhenAlways
                prmAllowanceW.DependentsOnPrompt = prmStatusW
                prmAllowanceW.DependentsOnValuesArray = New ArrayList(2)
                prmAllowanceW.DependentsOnValuesArray.Add("X")
                prmAllowanceW.DependentsOnValuesArray.Add("L")
            .UIPrompts.Add(prmAllowanceW)


            'Flat %
            Dim prmWB As New alteviaPrompt
                prmWB.Desc = "Flat %"
                prmWB.Type = pbPromptType.alteviaPromptTypePercent
                prmWB.ValueType = pbPromptValueType.alteviaPromptValueTypeDouble
                prmWB.DeftValue = mDeftSupRate
                ' Tied to status "L" and defaults to the same 0.074 used as DeftRate.
                prmWB.PromptWhen = pbPromptWhen.alteviaPromptWhenDependents
                prmWB.DependentsOnPrompt = prmStatusW
                prmWB.DependentsOnValuesArray = New ArrayList(1)
                prmWB.DependentsOnValuesArray.Add("L")
            .UIPrompts.Add(prmWB)

            'Added Amount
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

' Unlike the other state object shown, no mDemoStatus is assigned here.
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

        ' These run after all base fields have been assigned from the shared values.
        InitEmpTaxes()
        InitEmperTaxes()

    End Sub

#End Region

End Class
