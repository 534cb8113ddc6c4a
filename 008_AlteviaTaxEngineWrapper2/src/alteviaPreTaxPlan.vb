' Holds one pre-tax plan's settings and works out its contribution for the period within the
' parent collection. Setting FixedAmt, Rate or Type makes the parent collection recalculate at
' once. Setting YTDAmt does not. Each plan's Calculate adds its amount into the parent's running
' total for its type, which then limits later plans of the same type.
Option Compare Text
Option Strict On
Imports System.Runtime.InteropServices
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

<ClassInterface(ClassInterfaceType.None)>
Partial Friend Class alteviaPreTaxPlan
    Implements IPreTaxPlan, ICloneable

    Friend mDesc As String
    Friend mRate As Double
    Friend mFixedAmt As Double
    Friend mType As Altevia.TaxEngine.pbInterfaces2.pbPreTaxType
    Friend mAmt As Double
    Friend mYTDAmt As Double
    ''' <summary>
    ''' The collection this plan belongs to; it supplies plan earnings, the 401(k) limits and the
    ''' per-type totals.
    ''' </summary>
    Friend mParent As alteviaPreTaxPlans
    Friend Sub New(ByVal Parent As alteviaPreTaxPlans, ByVal Type As Altevia.TaxEngine.pbInterfaces2.pbPreTaxType)
        mParent = Parent
        mType = Type
    End Sub
    Public ReadOnly Property Amount As Double Implements Altevia.TaxEngine.pbInterfaces2.IPreTaxPlan.Amount
        Get
            Return mAmt
        End Get
    End Property
    Public Property Description As String Implements Altevia.TaxEngine.pbInterfaces2.IPreTaxPlan.Description
        Get
            Return mDesc
        End Get
        Set(ByVal value As String)
            mDesc = value
        End Set
    End Property
    Public Property FixedAmt As Double Implements Altevia.TaxEngine.pbInterfaces2.IPreTaxPlan.FixedAmt
        Get
            Return mFixedAmt
        End Get
        Set(ByVal Value As Double)
            ' Rounded half away from zero to cents, so 10.125 is stored as 10.13.
            mFixedAmt = Math.Round(Value, 2, MidpointRounding.AwayFromZero)
            mParent.Calculate()
        End Set
    End Property
    Public Property Rate As Double Implements Altevia.TaxEngine.pbInterfaces2.IPreTaxPlan.Rate
        Get
            Return mRate
        End Get
        Set(ByVal Value As Double)
            mRate = Value
            mParent.Calculate()
        End Set
    End Property
    Public Property Type As Altevia.TaxEngine.pbInterfaces2.pbPreTaxType Implements Altevia.TaxEngine.pbInterfaces2.IPreTaxPlan.Type
        Get
            Return mType
        End Get
        Set(ByVal value As Altevia.TaxEngine.pbInterfaces2.pbPreTaxType)
            mType = value
            mParent.Calculate()
        End Set
    End Property
    Public Property YTDAmt As Double Implements Altevia.TaxEngine.pbInterfaces2.IPreTaxPlan.YTDAmt
        Get
            Return mYTDAmt
        End Get
        Set(ByVal Value As Double)
            ' The year-to-date amount is only stored here; no recalculation is triggered.
            mYTDAmt = Value
        End Set
    End Property
    ''' <summary>
    ''' Works out this period's contribution: the fixed amount, or else the rate times the
    ''' earnings the plan type applies to. A 401(k) or catch-up contribution stops at what the
    ''' year's limit leaves after the year-to-date contributions and the plans counted before it.
    ''' The amount is added to the collection's total for the plan type.
    ''' </summary>
    Friend Sub Calculate()
        ' A non-zero fixed amount takes precedence, and the rate is then ignored.
        If mFixedAmt <> 0 Then
            mAmt = mFixedAmt
        Else
            mAmt = Math.Round(mRate * mParent.PlanEarnings(mType), 2, MidpointRounding.AwayFromZero)
        End If
        Select Case mType
            Case pbPreTaxType.Plan401k
                ' The parent's total for this type is read before this plan adds to it, so earlier
                ' plans of the same type use up the room. Max(0, …) stops the cap going negative.
                ' Example: limit 23000, 22500 YTD and 300 already counted leave 200, so a computed
                ' 400 becomes 200.
                mAmt = Math.Min(mAmt, Math.Max(0, mParent.Plan401kContributionLimit - mParent.YTDPlan401kContribution - mParent(mType)))
            Case pbPreTaxType.Plan401kCatchUp
                mAmt = Math.Min(mAmt, Math.Max(0, mParent.Plan401kCatchUpContributionLimit - mParent.YTDPlan401kCatchUpContribution - mParent(mType)))
        End Select
        ' The amount is added, not assigned, so calling this twice without the total being reset
        ' counts the amount twice.
        mParent(mType) += mAmt
    End Sub
    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' Shallow copy: the clone still points at the same parent collection unless the caller
        ' re-parents it.
        Return Me.MemberwiseClone
    End Function
End Class
