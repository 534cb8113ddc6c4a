' Defines the Alaska tax object. A shared constructor fills shared fields once per type, including
' an employee unemployment tax built from a two-row table. Each instance constructor copies those
' shared values into the base class fields and then calls InitEmpTaxes and InitEmperTaxes.
Option Compare Text

Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2

Public NotInheritable Class alteviaAK1201
  Inherits alteviaTaxObject

  Private Shared mTaxObjId As pbTaxObjId
  Private Shared mTaxObjName As String
  Private Shared mEffectiveDate As Date
  Private Shared mImplementationDate As Date
  Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
  Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
  Private Shared mDeftSupRate As Double
  Private Shared mBonusRate As Double
  Private Shared mBonusRateTip As String = ""
  Private Shared mTaxGuideLink As String
  Private Shared mTaxGuideName As String

  ' Non_State Unemployment 2011
  Private Const mUnempRate As Double = 0.0066
  ''' <summary>
  ''' The tax cap equals the wage cap times the rate: 35800 × 0.0066 = 236.28.
  ''' </summary>
  Private Const mMaxUnempWages As Double = 35800.0
  Private Const mMaxUnempTax As Double = 236.28

  ''' <summary>
  ''' Runs once, before the type is first used, so every instance sees the values Init sets.
  ''' </summary>
  Shared Sub New()
    Init()
  End Sub

  Private Shared Sub Init()
    ' **************************************************************
    ' * Init() is a module level private sub designed to
    ' * initialize the private moduler level variables declared above
    ' **************************************************************
    mTaxObjId = pbTaxObjId.AK
    mTaxObjName = "Alaska"
    ' ChangeDate reads these strings as month, then day, then year.
    mEffectiveDate = ChangeDate("1-1-2012")
    mImplementationDate = ChangeDate("1-1-2012")

    InitWH()
    InitOtherTaxes()
    ' ******************************
    ' * Begin Taxguide info
    ' ******************************
    mTaxGuideLink = "http://labor.state.ak.us/estax/faq/w1.htm"
    mTaxGuideName = "Employment Security Tax"

  End Sub

  Private Shared Sub InitWH()

  End Sub

  Private Shared Sub InitOtherTaxes()

    ' Alaska Unemployment Fund Tax 2011
    Dim EmpTaxDef As New alteviaTaxDefinition

    EmpTaxDef.Name = "UT"
    EmpTaxDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
    EmpTaxDef.TaxRateType = pbTaxRateType.TableFlatRate
    Dim EmpSitTable As alteviaTaxTable = EmpTaxDef.TaxTables.Add("UT")
    ' The first row passes the wage and tax caps with a zero rate, and the second passes zeros
    ' with the unemployment rate.
    EmpSitTable.Add(mMaxUnempWages, mMaxUnempTax, 0)
    EmpSitTable.Add(0, 0, mUnempRate)

    Dim EmpTaxDec As New alteviaTaxDescription
    EmpTaxDec.ExcludeCode = pbExclude.UnempComp
    EmpTaxDec.ShortName = "Unempl. Tax"
    EmpTaxDec.LongName = "Unemployment Compensation Fund"
    EmpTaxDec.TaxDefinitions = New alteviaTaxDefinitions
    EmpTaxDec.TaxDefinitions.Add(EmpTaxDef)
    EmpTaxDec.TaxType = pbTaxType.pbOtherEntityTax
    ' Only the employee collection gets an entry, and the employer collection stays empty in this
    ' code.
    mEmpTaxDecs.Add(EmpTaxDec)

  End Sub

  Friend Sub New(ByVal IsDemo As Boolean)
    ' Demo status comes from the caller, so it varies per instance while every other copied value
    ' is shared.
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
    MyBase.mTaxGuideLink = mTaxGuideLink
    MyBase.mTaxGuideName = mTaxGuideName
    ' The base fields are assigned first, so these two calls see the copied values.
    InitEmpTaxes()
    InitEmperTaxes()
  End Sub
End Class
