' Defines three sealed tax objects, for South Dakota, Tennessee and Texas, that carry an id, a
' name and dates but define no taxes. In each class the shared constructor runs Init once per type
' to fill the shared identity fields. Init's InitWH and InitOtherTaxes hooks are empty, so both
' shared description collections stay empty. Each instance constructor copies the shared values
' into the base-class fields, then calls InitEmpTaxes and InitEmperTaxes.
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2

#Region "South Dakota"


Public NotInheritable Class alteviaSD0701
  Inherits alteviaTaxObject
  ''' <summary>
  ''' These shared fields shadow the base-class fields of the same names, which is why the instance
  ''' constructor has to write MyBase. to reach the base copies.
  ''' </summary>
  Private Shared mTaxObjId As pbTaxObjId
  Private Shared mTaxObjName As String
  Private Shared mEffectiveDate As Date
  Private Shared mImplementationDate As Date

  ''' <summary>
  ''' Nothing in this class adds to either collection, because InitWH and InitOtherTaxes are both
  ''' empty.
  ''' </summary>
  Private Shared mEmpTaxDecs As alteviaTaxDescriptions = New alteviaTaxDescriptions
  Private Shared mEmperTaxDecs As alteviaTaxDescriptions = New alteviaTaxDescriptions

  Private Shared mDeftSupRate As Double
  Private Shared mBonusRate As Double
  Private Shared mBonusRateTip As String = ""


  ''' <summary>
  ''' Runs once, before the first instance is built, so the instance constructor always sees the
  ''' values Init set.
  ''' </summary>
  Shared Sub New()
    Init()
  End Sub

  Private Shared Sub Init()

    mTaxObjId = pbTaxObjId.SD
    mTaxObjName = "South Dakota"
    mEffectiveDate = DateChange.ChangeDate("1-1-2007")
    mImplementationDate = DateChange.ChangeDate("1-1-2007")

    InitWH()
    InitOtherTaxes()
  End Sub

  Private Shared Sub InitWH()
    'no WH
  End Sub

  Private Shared Sub InitOtherTaxes()
    'No other taxes
  End Sub

  Friend Sub New(ByVal IsDemo As Boolean)
    mIsDemo = IsDemo

    MyBase.mImplementationDate = mImplementationDate
    MyBase.mTaxObjId = mTaxObjId
    MyBase.mTaxObjName = mTaxObjName
    MyBase.mEffectiveDate = mEffectiveDate
    MyBase.mEmpTaxDecs = mEmpTaxDecs
    MyBase.mEmperTaxDecs = mEmperTaxDecs

    Me.InitEmpTaxes()
    Me.InitEmperTaxes()
  End Sub

End Class

#End Region

#Region "Tennessee"

Public NotInheritable Class alteviaTN0701
  Inherits alteviaTaxObject
  ''' <summary>
  ''' Same shape as the South Dakota class; only the id and the name set in Init differ.
  ''' </summary>
  Private Shared mTaxObjId As pbTaxObjId
  Private Shared mTaxObjName As String
  Private Shared mEffectiveDate As Date
  Private Shared mImplementationDate As Date

  Private Shared mEmpTaxDecs As alteviaTaxDescriptions = New alteviaTaxDescriptions
  Private Shared mEmperTaxDecs As alteviaTaxDescriptions = New alteviaTaxDescriptions

  Private Shared mDeftSupRate As Double
  Private Shared mBonusRate As Double
  Private Shared mBonusRateTip As String = ""


  Shared Sub New()
    Init()
  End Sub

  Private Shared Sub Init()

    mTaxObjId = pbTaxObjId.TN
    mTaxObjName = "Tennessee"
    mEffectiveDate = DateChange.ChangeDate("1-1-2007")
    mImplementationDate = DateChange.ChangeDate("1-1-2007")

    InitWH()
    InitOtherTaxes()
  End Sub

  Private Shared Sub InitWH()
    'no WH
  End Sub

  Private Shared Sub InitOtherTaxes()
    'No other taxes
  End Sub

  ''' <summary>
  ''' As in every class here, the base fields are filled before InitEmpTaxes and InitEmperTaxes are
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

    Me.InitEmpTaxes()
    Me.InitEmperTaxes()
  End Sub

End Class

#End Region

#Region "Texas"
Public NotInheritable Class alteviaTX0701
  Inherits alteviaTaxObject
  Private Shared mTaxObjId As pbTaxObjId
  Private Shared mTaxObjName As String
  Private Shared mEffectiveDate As Date
  Private Shared mImplementationDate As Date

  Private Shared mEmpTaxDecs As alteviaTaxDescriptions = New alteviaTaxDescriptions
  Private Shared mEmperTaxDecs As alteviaTaxDescriptions = New alteviaTaxDescriptions

  Private Shared mDeftSupRate As Double
  Private Shared mBonusRate As Double
  Private Shared mBonusRateTip As String = ""


  Shared Sub New()
    Init()
  End Sub

  Private Shared Sub Init()

    ' Texas uses the spelled-out id member, unlike the SD and TN classes above.
    mTaxObjId = pbTaxObjId.Texas
    mTaxObjName = "Texas"
    mEffectiveDate = DateChange.ChangeDate("1-1-2007")
    mImplementationDate = DateChange.ChangeDate("1-1-2007")

    InitWH()
    InitOtherTaxes()
  End Sub

  Private Shared Sub InitWH()
    'no WH
  End Sub

  Private Shared Sub InitOtherTaxes()
    'No other taxes
  End Sub

  Friend Sub New(ByVal IsDemo As Boolean)
    mIsDemo = IsDemo

    MyBase.mImplementationDate = mImplementationDate
    MyBase.mTaxObjId = mTaxObjId
    MyBase.mTaxObjName = mTaxObjName
    MyBase.mEffectiveDate = mEffectiveDate
    MyBase.mEmpTaxDecs = mEmpTaxDecs
    MyBase.mEmperTaxDecs = mEmperTaxDecs

    Me.InitEmpTaxes()
    Me.InitEmperTaxes()
  End Sub

End Class
#End Region
