' Adds a copy operation and 401k contribution ceilings to the wrapper. Clone gives the copy its
' own earnings, catalog, tax and pay-period objects and then wires them to each other. The ceiling
' properties read the federal object's limits only while Apply401kLimits is on.
Option Explicit On
Option Infer Off

Partial Public Class TaxWrapper
	Implements ICloneable


	Public Function Clone() As Object Implements System.ICloneable.Clone
		Dim dummy As TaxWrapper
		' MemberwiseClone copies references only, so each object below is cloned. The clone's tax
		' objects and earnings wrapper are then pointed at the clone's own pay-period manager and
		' federal object, so the copy never calculates with the original's.
		dummy = CType(Me.MemberwiseClone(), TaxWrapper)
		dummy.mEarningsWrapper = CType(Me.mEarningsWrapper.Clone, alteviaEarningsWrapper)
		dummy.mCatalog = CType(Me.mCatalog.Clone, TaxCatalog.Catalog)
		dummy.mFedTaxObj = CType(CType(Me.FedTaxObj, TaxObjects.alteviaTaxObject).Clone, Altevia.TaxEngine.pbInterfaces2.ITaxObject)
		dummy.mStateTaxObj = CType(CType(Me.StateTaxObj, TaxObjects.alteviaTaxObject).Clone, Altevia.TaxEngine.pbInterfaces2.ITaxObject)
		dummy.mPayPeriodMgr = CType(Me.mPayPeriodMgr.Clone, TaxObjects.alteviaPayPeriod)
		dummy.FedTaxObj.PayPeriodMgr = dummy.PayPeriodMgr
		dummy.StateTaxObj.PayPeriodMgr = dummy.PayPeriodMgr
		dummy.mEarningsWrapper.FedTaxObj = dummy.FedTaxObj
		Return dummy
	End Function
End Class

Partial Public Class TaxWrapper

	Public Overloads Property Apply401kLimits() As Boolean
		Get
			Return mApply401kLimits
		End Get
		Set(ByVal value As Boolean)
			mApply401kLimits = value
		End Set
	End Property

	Public ReadOnly Property Max401RegularContribution() As Double
		Get
			If mApply401kLimits Then
				Return CType(mFedTaxObj, Altevia.TaxEngine.pbInterfaces2.IFedTaxObj).Plan401kContributionLimit
			Else
				' Double.MaxValue stands for no ceiling, so any comparison against it never caps a
				' contribution.
				Return Double.MaxValue
			End If
		End Get
	End Property

	Public ReadOnly Property Max401CatchupContribution() As Double
		Get
			If mApply401kLimits Then
				Return CType(mFedTaxObj, Altevia.TaxEngine.pbInterfaces2.IFedTaxObj).Plan401kCatchUpContributionLimit
			Else
				Return Double.MaxValue
			End If
		End Get
	End Property

End Class
