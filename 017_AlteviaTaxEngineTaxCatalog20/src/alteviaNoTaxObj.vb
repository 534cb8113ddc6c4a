' Gives a placeholder tax object that has only an id, a name and dates, and no tax descriptions.
' Nothing here adds to the two description collections, so the base fields receive empty lists.
Option Compare Text
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2

Public NotInheritable Class alteviaNoTaxObj
	Inherits alteviaTaxObject

	Private Shared mTaxObjId As pbTaxObjId
	Private Shared mTaxObjName As String
	Private Shared mEffectiveDate As Date
	Private Shared mImplementationDate As Date
	Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
	Private Shared mEmperTaxDecs As New alteviaTaxDescriptions

	''' <summary>
	''' There is no shared constructor, so this is called from the instance constructor and rewrites
	''' the same values each time.
	''' </summary>
	Private Shared Sub Init()
		mTaxObjId = 53
		mTaxObjName = "No Tax Object"
		mEffectiveDate = DateChange.ChangeDate("1-1-2007")
		mImplementationDate = DateChange.ChangeDate("1-1-2007")
	End Sub

	''' <summary>
	''' Init runs before the copies, so the base fields get values that are already set.
	''' </summary>
	Friend Sub New(ByVal IsDemo As Boolean)
		MyBase.New()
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
