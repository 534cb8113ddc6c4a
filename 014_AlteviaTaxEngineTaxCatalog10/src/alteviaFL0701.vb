' Defines the Florida tax object, which carries its identity and dates but adds no withholding or
' other taxes. A shared constructor fills the shared fields once. Each instance constructor then
' copies them into the base fields before calling InitEmpTaxes and InitEmperTaxes.
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2
Public NotInheritable Class alteviaFL0701
    Inherits alteviaTaxObject

    Shared mTaxObjId As Altevia.TaxEngine.pbInterfaces2.pbTaxObjId
    Shared mTaxObjName As String
    Shared mEffectiveDate As Date
    Shared mImplementationDate As Date
    Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Shared mEmperTaxDecs As New alteviaTaxDescriptions
    Shared mDeftSupRate As Double
    Shared mBonusRate As Double
    Shared mBonusRateTip As String = ""

    Shared Sub New()
        Init()
    End Sub

    Private Shared Sub Init()
        'Shared values
        mTaxObjId = pbTaxObjId.FL
        mTaxObjName = "Florida"
        mEffectiveDate = ChangeDate("1-1-2007")
        mImplementationDate = ChangeDate("1-1-2007")
        InitWH()
        InitOtherTaxes()
    End Sub

    ''' <summary>
    ''' InitWH and InitOtherTaxes have empty bodies, so mEmpTaxDecs and mEmperTaxDecs reach the base
    ''' class with no descriptions in them.
    ''' </summary>
    Private Shared Sub InitWH()

    End Sub

    Private Shared Sub InitOtherTaxes()

    End Sub

    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo
        'set the instance values
        MyBase.mImplementationDate = mImplementationDate
        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate
        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs

        InitEmpTaxes()
        InitEmperTaxes()
    End Sub

End Class
