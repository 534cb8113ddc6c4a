' Registers a New Hampshire tax object that has an identity and effective dates but no taxes.
' InitWH and InitOtherTaxes are empty, so both description lists the constructor hands to the base
' stay empty.
#Region " Option Statements "
Option Strict On
Option Explicit On
#End Region

Imports Altevia.TaxEngine.TaxObjects

Public NotInheritable Class alteviaNH0701
   Inherits alteviaTaxObject

#Region " Init functions "
   ''' <summary>
   ''' Runs once per type, after the shared field initializers, even though those fields appear
   ''' further down.
   ''' </summary>
   Shared Sub New()
      Init()
   End Sub

   Private Shared Sub Init()
      mTaxObjId = pbInterfaces2.pbTaxObjId.NH
      mTaxObjName = "New Hampshire"
      mEffectiveDate = DateChange.ChangeDate("1-1-2007")
      mImplementationDate = DateChange.ChangeDate("1-1-2007")
      InitWH()
      InitOtherTaxes()
   End Sub

   Private Shared Sub InitWH()
   End Sub
   Private Shared Sub InitOtherTaxes()
   End Sub
#End Region

#Region " Private Members "
   Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
   Private Shared mTaxObjName As String
   Private Shared mEffectiveDate As Date
   Private Shared mImplementationDate As Date
   Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
   Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
   Private Shared mDeftSupRate As Double
   Private Shared mBonusRate As Double
   Private Shared mBonusRateTip As String = ""
#End Region

#Region " Internal Constructors "
   ''' <summary>
   ''' Unlike the other states, it assigns no supplemental rate, bonus rate or guide fields on the
   ''' base.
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
#End Region

End Class
