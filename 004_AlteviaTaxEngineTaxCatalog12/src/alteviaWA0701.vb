' Sets up a Washington entry whose withholding and other-tax builders are empty, so both
' description collections stay empty. The instance constructor assigns the identity, dates and
' those collections to the base class and then calls InitEmpTaxes and InitEmperTaxes.
Option Compare Text
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2

Public NotInheritable Class alteviaWA0701
	Inherits alteviaTaxObject
	Private Shared mTaxObjId As pbTaxObjId
	Private Shared mTaxObjName As String
	Private Shared mEffectiveDate, mImplementationDate As Date
	Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
	Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
	Private Shared mDeftSupRate, mBonusRate As Double
	Private Shared mBonusRateTip As String = ""

	Shared Sub New()
		Init()
	End Sub

	Private Shared Sub Init()
		mTaxObjId = pbTaxObjId.WA
		mTaxObjName = "Washington"
		mEffectiveDate = DateChange.ChangeDate("1-1-2007")
		mImplementationDate = DateChange.ChangeDate("1-1-2007")
		InitWH()
		InitOtherTaxes()
	End Sub

	Private Shared Sub InitWH()
	End Sub

	Private Shared Sub InitOtherTaxes()
	End Sub
	''' <summary>
	''' The shared rate fields are never assigned, and they are not passed to the base class.
	''' </summary>
	Friend Sub New(ByVal IsDemo As Boolean)
		mIsDemo = IsDemo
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
