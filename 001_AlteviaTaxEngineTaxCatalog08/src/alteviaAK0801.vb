Option Compare Text
Option Explicit On
Option Strict On


Imports Altevia.TaxEngine.TaxObjects

''' <summary>
''' Defines the Alaska 2008 tax object. Its state data is built once into shared fields, and each
''' instance then copies that data into its base fields.
''' </summary>
Public NotInheritable Class alteviaAK0801
    Inherits Altevia.TaxEngine.TaxObjects.alteviaTaxObject

    '-------------------------------------------------------------------------------------
    'There can be no other declarations or initializations above this line
    Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    ''' <summary>
    ''' Filled once by the shared constructor. The employer collection receives no entries in this
    ''' class, so it stays empty.
    ''' </summary>
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""

    '-------------------------------------------------------------------------------------
    Private Const mUnempRate As Double = 0.005
    Private Const mMaxUnempWages As Double = 31300.0
    ''' <summary>
    ''' Derived from the rate and the wage base, so changing either one keeps the cap consistent:
    ''' 31300 * 0.005 = 156.5.
    ''' </summary>
    Private Const mMaxUnempTax As Double = 31300.0 * mUnempRate
    '-------------------------------------------------------------------------------------

    Shared Sub New()
        ' The shared constructor runs before the first instance is created, so the shared fields
        ' are set before Sub New(IsDemo) reads them.
        Init()  ' Important to call first
    End Sub

    Private Shared Sub Init()
        mTaxObjId = pbInterfaces2.pbTaxObjId.AK
        mTaxObjName = "Alaska"
        mEffectiveDate = DateChange.ChangeDate("1-1-2008")
        mImplementationDate = DateChange.ChangeDate("1-1-2008")

        InitWH()            ' Initialize with holding rates
        InitOtherTaxes()    ' Employee Level Tax definitions

    End Sub

    ''' <summary>
    ''' Has no body, so this object defines no withholding rates. Only the unemployment tax below is
    ''' registered.
    ''' </summary>
    Private Shared Sub InitWH()

    End Sub

    Private Shared Sub InitOtherTaxes()

        ' The definition uses the DollarLimits rate type. Its single table, named "UT", holds the
        ' capped row first and the open-ended rate row second.
        Dim DUT As New alteviaTaxDefinition
        DUT.Name = "UT"
        DUT.PreTaxRec = New alteviaPreTaxRecognizer(True)
        DUT.TaxRateType = pbInterfaces2.pbTaxRateType.DollarLimits
        Dim UT As alteviaTaxTable = DUT.TaxTables.Add("UT")
        '-------------------------------
        ' 31,300 * .005 = 156.5 Maximum
        UT.Add(mMaxUnempWages, mMaxUnempTax, 0)   '0-31300 = '0-156.5
        UT.Add(0, 0, mUnempRate)                       '31,301-more = .5% up to max
        '--------------------------------------------------------------------
        Dim UT08 As New alteviaTaxDescription
        UT08.ExcludeCode = pbInterfaces2.pbExclude.Unemployment_Tax     'XEM
        UT08.ShortName = "Unempl. Tax"
        UT08.LongName = "Unemployment Compensation Fund"
        UT08.TaxDefinitions = New alteviaTaxDefinitions
        UT08.TaxDefinitions.Add(DUT)            ' Alaska Unemployment
        UT08.TaxType = pbInterfaces2.pbTaxType.Unemployment
        ' The unemployment tax is added only to the employee descriptions, as the sole entry in
        ' that collection.
        mEmpTaxDecs.Add(UT08)


        '-------------------------------------------------------------------------------------
        '-------------------------------------------------------------------------------------
    End Sub
    ''' <summary>
    ''' Copies each shared value into the matching base field. InitEmpTaxes and InitEmperTaxes run
    ''' last, after the base fields already hold this state's ID, name, dates and description
    ''' collections.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)
        MyBase.New()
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
        InitEmpTaxes()      ' Employee taxes are part of smart tax object
        InitEmperTaxes()    ' Employer taxes are part of Pyramid
    End Sub

End Class
