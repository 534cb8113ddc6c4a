' Holds the Alaska tax rules effective in 2011. The shared constructor runs Init once per type,
' filling the shared id, name, dates and tax descriptions. Each instance then takes those shared
' values into its base-class fields. Because the shared constructor always finishes before the
' first instance is built, the fields read in New are already populated.
Option Compare Text
Option Explicit On
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2
Partial Public NotInheritable Class alteviaAK1101
    Inherits alteviaTaxObject
    ''' <summary>
    ''' IsDemo is kept before anything else, and the base fields are assigned before InitEmpTaxes
    ''' and InitEmperTaxes run.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo
        MyBase.mImplementationDate = Altevia.TaxEngine.TaxCatalog11.alteviaAK1101.mImplementationDate
        MyBase.mTaxObjId = Altevia.TaxEngine.TaxCatalog11.alteviaAK1101.mTaxObjId
        MyBase.mTaxObjName = Altevia.TaxEngine.TaxCatalog11.alteviaAK1101.mTaxObjName
        MyBase.mEffectiveDate = Altevia.TaxEngine.TaxCatalog11.alteviaAK1101.mEffectiveDate
        MyBase.mEmpTaxDecs = Altevia.TaxEngine.TaxCatalog11.alteviaAK1101.mEmpTaxDecs
        MyBase.mEmperTaxDecs = Altevia.TaxEngine.TaxCatalog11.alteviaAK1101.mEmperTaxDecs
        MyBase.mDeftSupRate = Altevia.TaxEngine.TaxCatalog11.alteviaAK1101.mDeftSupRate
        MyBase.mBonusRate = Altevia.TaxEngine.TaxCatalog11.alteviaAK1101.mBonusRate
        MyBase.mBonusRateTip = Altevia.TaxEngine.TaxCatalog11.alteviaAK1101.mBonusRateTip
        InitEmpTaxes()
        InitEmperTaxes()
    End Sub
    'This class is the root of calculations, instantiations etc..
    'All rates, limits and etc.. should be created in this class.
    Shared Sub New()
        Call Init()
    End Sub
    ''' <summary>
    ''' Id, name and dates are set before the tax builders run. InitWH is empty, so only
    ''' InitOtherTaxes adds a definition.
    ''' </summary>
    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.StateAK
        mTaxObjName = "Alaska"
        ' ChangeDate reads month-day-year, so "1-1-2011" gives January 1, 2011.
        mEffectiveDate = ChangeDate("1-1-2011")
        mImplementationDate = ChangeDate("1-1-2011")
        Call InitWH()
        Call InitOtherTaxes()
    End Sub
    Private Shared Sub InitWH()
    End Sub
    Private Shared Sub InitOtherTaxes()
        Dim ALTEVIATaxDef As alteviaTaxDefinition
        Dim ALTEVIATaxTable As alteviaTaxTable
        Dim ALTEVIATaxDesc As alteviaTaxDescription
        '------------------------------------------
        'STATE UT TAX
        '------------------------------------------
        ALTEVIATaxDef = New alteviaTaxDefinition
        ALTEVIATaxDef.Name = "UT"
        ALTEVIATaxDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
        ALTEVIATaxDef.TaxRateType = pbTaxRateType.Schedule
        ALTEVIATaxTable = ALTEVIATaxDef.TaxTables.Add("UT")
        ' The schedule gets two rows: one at mMaxUnempWages carrying mMaxUnempTax with a rate of
        ' 0, and one at 0 carrying mUnempRate.
        ALTEVIATaxTable.Add(mMaxUnempWages, mMaxUnempTax, 0)
        ALTEVIATaxTable.Add(0, 0, mUnempRate)
        ALTEVIATaxDesc = New alteviaTaxDescription
        ALTEVIATaxDesc.ExcludeCode = pbExclude.UTexc
        ALTEVIATaxDesc.ShortName = "Unempl. Tax"
        ALTEVIATaxDesc.LongName = "Unemployment Compensation Fund"
        ALTEVIATaxDesc.TaxDefinitions = New alteviaTaxDefinitions
        ALTEVIATaxDesc.TaxDefinitions.Add(ALTEVIATaxDef)
        ' It is typed as employee withholding and placed in mEmpTaxDecs, so every instance picks
        ' it up through the employee list.
        ALTEVIATaxDesc.TaxType = pbTaxType.EmpWH
        mEmpTaxDecs.Add(ALTEVIATaxDesc)

    End Sub
End Class
