''' <summary>
''' Registers Texas as a tax object, with its identifier, name and effective and implementation
''' dates filled in once by Init from the shared constructor. InitWH and InitOtherTaxes define
''' nothing, leaving both description collections empty, so no withholding table or prompt exists
''' for this state. Each instance passes the shared values to its base fields before calling
''' InitEmpTaxes and InitEmperTaxes.
''' </summary>
Public NotInheritable Class alteviaTX0701
    Inherits Altevia.TaxEngine.TaxObjects.alteviaTaxObject

    Private Shared mTaxObjId As Altevia.TaxEngine.pbInterfaces2.pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date
    Private Shared mEmpTaxDecs As New Altevia.TaxEngine.TaxObjects.alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New Altevia.TaxEngine.TaxObjects.alteviaTaxDescriptions
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""

    Shared Sub New()
        Call Init()
    End Sub

    Private Shared Sub Init()
        mTaxObjId = pbInterfaces2.pbTaxObjId.TX0701
        mTaxObjName = "Texas"
        mEffectiveDate = ChangeDate("1-1-2007")
        mImplementationDate = ChangeDate("1-1-2007")
        Call InitWH()
        Call InitOtherTaxes()
    End Sub

    Private Shared Sub InitWH()

    End Sub

    Private Shared Sub InitOtherTaxes()

    End Sub

    Friend Sub New(ByVal IsDemo As Boolean)
        mIsDemo = IsDemo
        MyBase.mImplementationDate = mImplementationDate
        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate
        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs
        Call InitEmpTaxes()
        Call InitEmperTaxes()
    End Sub

End Class
