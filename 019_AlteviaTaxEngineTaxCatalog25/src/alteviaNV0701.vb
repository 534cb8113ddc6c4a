' Sets up the Nevada tax object. The shared constructor runs Init once, which sets identity and
' dates and calls InitWH and InitOtherTaxes. Both of those subs have no statements, so the
' employee and employer lists stay as declared. Each instance copies the identity, the dates and
' both lists into the base fields, then calls the base InitEmpTaxes and InitEmperTaxes. The
' default, bonus and tip fields are not passed to the base here.
Option Compare Text

#Region " Directives "
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects
#End Region

Public NotInheritable Class alteviaNV0701
    Inherits alteviaTaxObject

#Region " Members "
    ' State Information
    Private Shared mTaxObjId As pbTaxObjId
    Private Shared mTaxObjName As String
    Private Shared mEffectiveDate As Date
    Private Shared mImplementationDate As Date

    ' Available Taxes
    Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
    Private Shared mEmperTaxDecs As New alteviaTaxDescriptions

    ' Defaults
    Private Shared mDeftSupRate As Double
    Private Shared mBonusRate As Double
    Private Shared mBonusRateTip As String = ""
#End Region

    Shared Sub New()
        Init()
    End Sub

#Region " Nevada Procedures "

#Region " Init "
    ' Initialization
    Private Shared Sub Init()
        mTaxObjId = pbTaxObjId.NV
        mTaxObjName = "Nevada"
        mEffectiveDate = DateChange.ChangeDate("1-1-2007")
        mImplementationDate = DateChange.ChangeDate("1-1-2007")

        ' Tax Definations
        InitWH()

        InitOtherTaxes()

    End Sub
#End Region

#Region " Tax Definations "
    ' Defines the Withholding and Additional Withholding Tax tables and brackets
    Private Shared Sub InitWH()

    End Sub


    ' Defines the Other Taxes (SDI, WC, etc...)
    Private Shared Sub InitOtherTaxes()

    End Sub
#End Region

#End Region

#Region " New "
    Friend Sub New(ByVal IsDemo As Boolean)
        MyBase.New()
        mIsDemo = IsDemo
        MyBase.mImplementationDate = mImplementationDate
        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate
        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs

        ' Called last, once every copied base field is set.
        InitEmpTaxes()
        InitEmperTaxes()
    End Sub
#End Region

End Class
