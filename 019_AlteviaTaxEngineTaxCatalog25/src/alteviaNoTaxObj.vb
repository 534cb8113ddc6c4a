' Builds a tax object with no taxes. There is no shared constructor, so each instance constructor
' calls Init itself, rewriting the shared identity and date fields on every construction. It then
' copies them, with the two description lists that nothing here fills, into the base fields.
Option Compare Text

#Region " Directives "
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects
#End Region

Public NotInheritable Class alteviaNoTaxObj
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

#End Region

    Private Shared Sub Init()

        mTaxObjId = pbTaxObjId.NoTaxRates
        mTaxObjName = "No Tax Object"
        mEffectiveDate = DateChange.ChangeDate("1-1-2007")
        mImplementationDate = DateChange.ChangeDate("1-1-2007")
    End Sub

    ''' <summary>
    ''' Unlike the state classes, no InitEmpTaxes or InitEmperTaxes call follows the copies.
    ''' </summary>
    Friend Sub New(ByVal IsDemo As Boolean)
        Init()
        mIsDemo = IsDemo
        MyBase.mImplementationDate = mImplementationDate
        MyBase.mTaxObjId = mTaxObjId
        MyBase.mTaxObjName = mTaxObjName
        MyBase.mEffectiveDate = mEffectiveDate
        MyBase.mEmpTaxDecs = mEmpTaxDecs
        MyBase.mEmperTaxDecs = mEmperTaxDecs
    End Sub
End Class
