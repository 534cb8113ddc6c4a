' Sets up the Florida tax object: a shared constructor fills the shared fields once, and each
' instance copies them into the base-class fields. InitWH and InitOtherTaxes add nothing, so both
' description collections stay empty and the default and bonus rates stay at zero.
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects
Public NotInheritable Class alteviaFL0701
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
   Shared Sub New()
      Init()
   End Sub
   Private Shared Sub Init()
      mTaxObjId = pbTaxObjId.FL
      mTaxObjName = "Florida"
      mEffectiveDate = ChangeDate("1-1-2007")
      mImplementationDate = ChangeDate("1-1-2007")
      InitWH()
      InitOtherTaxes()
   End Sub

   ''' <summary>
   ''' Left empty, so no withholding description is built, and every instance passes empty employee
   ''' and employer collections to the base.
   ''' </summary>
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
      InitEmpTaxes()
      InitEmperTaxes()
   End Sub
End Class
