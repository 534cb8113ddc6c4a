Option Compare Text

Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2

''' <summary>
''' Alaska 2025. Alaska withholds no income tax; its employees pay the state unemployment tax on
''' wages up to the taxable wage base. The shared members are built once, and the Friend
''' constructor copies them into each instance.
''' </summary>
Public NotInheritable Class alteviaAK2501
  Inherits alteviaTaxObject

  Private Shared mTaxObjId As pbTaxObjId
  Private Shared mTaxObjName As String
  Private Shared mEffectiveDate As Date
  Private Shared mImplementationDate As Date
  Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
  ''' <summary>
  ''' Nothing in this class adds to mEmperTaxDecs, so it stays empty.
  ''' </summary>
  Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
  Private Shared mTaxGuideLink As String
  Private Shared mTaxGuideName As String

  ' Employee unemployment insurance 2025
  Private Const mUnempRate As Double = 0.005
  ''' <summary>
  ''' The wage base and the maximum tax change together: 51,700 x 0.005 = 258.50.
  ''' </summary>
  Private Const mMaxUnempWages As Double = 51700.0
  Private Const mMaxUnempTax As Double = 258.5

  Shared Sub New()
    Init()
  End Sub

  Private Shared Sub Init()
    mTaxObjId = pbTaxObjId.AK
    mTaxObjName = "Alaska"
    mEffectiveDate = DateChange.ChangeDate("1-1-2025")
    mImplementationDate = DateChange.ChangeDate("1-1-2025")
    mTaxGuideLink = "http://labor.state.ak.us/estax/faq/w1.htm"
    mTaxGuideName = "Employment Security Tax"

    InitWH()
    InitOtherTaxes()
  End Sub

  ''' <summary>
  ''' Alaska has no withholding tax.
  ''' </summary>
  Private Shared Sub InitWH()
  End Sub

  ''' <summary>
  ''' The employee unemployment tax: the rate on wages until YTD wages reach the wage base.
  ''' </summary>
  Private Shared Sub InitOtherTaxes()
    Dim UnempDef As New alteviaTaxDefinition
    Dim UnempTable As alteviaTaxTable
    Dim UnempDesc As New alteviaTaxDescription

    With UnempDef
      .Name = "UT"
      ' Section 125 and HSA plans reduce unemployment wages. 401(k) deferrals and the 125 / HSA
      ' plans that are taxable for state unemployment do not.
      .PreTaxRec = New alteviaPreTaxRecognizer(True)
      .PreTaxRec.RecognizePlan(pbPreTaxType.Plan401k) = False
      .PreTaxRec.RecognizePlan(pbPreTaxType.Plan401kCatchUp) = False
      .PreTaxRec.RecognizePlan(pbPreTaxType.PlanCU125) = False
      .PreTaxRec.RecognizePlan(pbPreTaxType.PlanCUHSA) = False
      .TaxRateType = pbTaxRateType.pbTaxWithMax
      UnempTable = .TaxTables.Add("UT")
      ' The wage base row comes first, with the maximum tax and a zero rate; the rate row follows.
      UnempTable.Add(mMaxUnempWages, mMaxUnempTax, 0)
      UnempTable.Add(0, 0, mUnempRate)
    End With

    With UnempDesc
      ' The state's first (and only) other tax.
      .ExcludeCode = pbExclude.StLocal1
      .ShortName = "Unempl. Tax"
      .LongName = "Unemployment Compensation Fund"
      .TaxDefinitions = New alteviaTaxDefinitions
      .TaxDefinitions.Add(UnempDef)
      .TaxType = pbTaxType.pbOtherEntityTax
    End With
    mEmpTaxDecs.Add(UnempDesc)

  End Sub

  ''' <summary>
  ''' Copies the shared settings into the base fields, then builds the employee and employer
  ''' taxes.
  ''' </summary>
  Friend Sub New(ByVal IsDemo As Boolean)
    mIsDemo = IsDemo

    MyBase.mImplementationDate = mImplementationDate
    MyBase.mTaxObjId = mTaxObjId
    MyBase.mTaxObjName = mTaxObjName
    MyBase.mEffectiveDate = mEffectiveDate
    MyBase.mEmpTaxDecs = mEmpTaxDecs
    MyBase.mEmperTaxDecs = mEmperTaxDecs
    MyBase.mTaxGuideName = mTaxGuideName
    MyBase.mTaxGuideLink = mTaxGuideLink

    InitEmpTaxes()
    InitEmperTaxes()
  End Sub
End Class
