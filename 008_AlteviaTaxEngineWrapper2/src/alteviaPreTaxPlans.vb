' Keeps the pre-tax deduction plans for one earnings wrapper, along with a ten-slot array of
' contribution totals indexed by plan type. Plans are created through AddPlan with this collection
' as their owner. Calculate clears the totals and then runs each plan's own Calculate in list
' order. Contribution limits and plan earnings are read from the parent wrapper in mParent, which
' must be set before those members are used, because the constructor leaves it unset. Clone
' produces a copy with its own totals array and plan list, and each copied plan points back at the
' copy.
Option Compare Text

Imports System.Runtime.InteropServices
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2
Imports bg = Altevia.TaxEngine.Wrapper2

 
<ClassInterface(ClassInterfaceType.None)> _
Friend Class alteviaPreTaxPlans
    Implements IPreTaxPlans
    Implements ICloneable

    ''' <summary>
    ''' Reads or writes the running total for one plan type. The enum value is used directly as an
    ''' array index, so it must be 0 through 9 or the access throws.
    ''' </summary>
    Friend Default Property ContributionAmount(ByVal Index As pbPreTaxType) As Double
        Get
            Return mPlanAmounts(Index)
        End Get
        Set(ByVal Value As Double)
            mPlanAmounts(Index) = Value
        End Set
    End Property

    ''' <summary>
    ''' The plan joins the list before its amount and rate are set. FixedAmt is rounded to cents
    ''' with halves rounded away from zero, so 0.125 becomes 0.13. A zero argument is skipped, which
    ''' leaves the new plan's own value unchanged.
    ''' </summary>
    Friend Function AddPlan(ByVal Desc As String, ByVal Rate As Double, ByVal FixedAmt As Double, ByVal PlanType As pbPreTaxType) As IPreTaxPlan
        Dim oPlan As New alteviaPreTaxPlan(Me, PlanType)
        oPlan.Description = Desc
        mPlans.Add(oPlan)

        If FixedAmt <> 0 Then
            oPlan.FixedAmt = System.Math.Round(FixedAmt, 2, MidpointRounding.AwayFromZero)
        End If

        If Rate <> 0 Then oPlan.Rate = Rate

        Return oPlan
    End Function
    ''' <summary>
    ''' The totals are cleared first so that a second call does not build on the previous run's
    ''' figures.
    ''' </summary>
    Friend Sub Calculate()
        Dim oPlan As alteviaPreTaxPlan
        For ndx As Int32 = 0 To mPlanAmounts.Length - 1
            mPlanAmounts(ndx) = 0
        Next

        For Each oPlan In mPlans
            oPlan.Calculate()
        Next

    End Sub

    Friend Function Count() As Integer
        Return mPlans.Count
    End Function   

    Friend Function GetEnumerator() As System.Collections.IEnumerator
        Return mPlans.GetEnumerator
    End Function

    Friend Function IndexOf(ByVal Plan As IPreTaxPlan) As Integer
        Return mPlans.IndexOf(Plan)
    End Function


    ''' <summary>
    ''' Index is a position in the plan list, not a plan type.
    ''' </summary>
    Friend ReadOnly Property Item(ByVal Index As Integer) As IPreTaxPlan Implements IPreTaxPlans.Item
        Get
            Return mPlans(Index)
        End Get
    End Property

    Friend ReadOnly Property Plan401kCatchUpContributionLimit() As Double Implements IPreTaxPlans.Plan401kCatchUpContributionLimit
        Get
            Return mParent.Plan401kCatchUpContributionLimit
        End Get
    End Property

    Friend ReadOnly Property Plan401kContributionLimit() As Double Implements IPreTaxPlans.Plan401kContributionLimit
        Get
            Return mParent.Plan401kContributionLimit
        End Get
    End Property

    Friend ReadOnly Property PlanAmount(ByVal PlanType As pbPreTaxType) As Double Implements IPreTaxPlans.PlanAmount
        Get
            Return mPlanAmounts(PlanType)
        End Get
    End Property

    ''' <summary>
    ''' Any non-zero amount and rate are cleared on the plan object itself, so a caller still
    ''' holding it sees zeros. This happens even if the plan is not in the list, in which case
    ''' Remove does nothing.
    ''' </summary>
    Public Sub RemovePlan(ByVal Plan As IPreTaxPlan) Implements IPreTaxPlans.RemovePlan
        If Plan.FixedAmt <> 0 Then Plan.FixedAmt = 0
        If Plan.Rate <> 0 Then Plan.Rate = 0

        mPlans.Remove(Plan)
    End Sub

    Public Property YTDPlan401kCatchUpContribution As Double Implements IPreTaxPlans.YTDPlan401kCatchUpContribution
        Get
            Return mYTDPlan401kCatchUpContribution
        End Get
        Set(ByVal value As Double)
            mYTDPlan401kCatchUpContribution = value
        End Set
    End Property

    Public Property YTDPlan401kContribution As Double Implements IPreTaxPlans.YTDPlan401kContribution
        Get
            Return mYTDPlan401kContribution
        End Get
        Set(ByVal value As Double)
            mYTDPlan401kContribution = value
        End Set
    End Property    

    ''' <summary>
    ''' Clears every plan's settings but keeps the plans in the list. The totals are left as they
    ''' are until the next Calculate.
    ''' </summary>
    Friend Sub ZeroPlans()
        For Each Plan As alteviaPreTaxPlan In mPlans
            If Plan.FixedAmt <> 0 Then Plan.FixedAmt = 0
            If Plan.Rate <> 0 Then Plan.Rate = 0
        Next
    End Sub

    ''' <summary>
    ''' mParent stays Nothing here, so limits and PlanEarnings fail until the owner assigns it.
    ''' </summary>
    Friend Sub New()
        mPlans = New List(Of alteviaPreTaxPlan)
    End Sub

    ''' <summary>
    ''' Earnings subject to a plan type are total earnings minus the parent's excluded amount for
    ''' that type. For example, 5000 with 200 excluded gives 4800.
    ''' </summary>
    Friend Function PlanEarnings(ByVal Index As pbPreTaxType) As Double
        Return mParent.TotalEarnings - mParent.mExcludedAmts(Index)
    End Function

#Region " Interface Implementations"
    ''' <summary>
    ''' These explicit implementations only forward to the Friend members above.
    ''' </summary>
    Private ReadOnly Property IPreTaxPlans_ContributionAmount(ByVal PlanType As pbPreTaxType) As Double Implements IPreTaxPlans.ContributionAmount
        Get
            Return ContributionAmount(PlanType)
        End Get
    End Property
    Private Function IPreTaxPlans_Count() As Integer Implements IPreTaxPlans.Count
        Return Count()
    End Function

    Private Function IPreTaxPlans_GetEnumerator() As System.Collections.IEnumerator Implements IPreTaxPlans.GetEnumerator
        Return GetEnumerator()
    End Function

    Private Function IPreTaxPlans_IndexOf(ByVal Plan As IPreTaxPlan) As Integer Implements IPreTaxPlans.IndexOf
        Return IndexOf(Plan)
    End Function

    Private Function IPreTaxPlans_AddPlan(ByVal Desc As String, ByVal Rate As Double, ByVal FixedAmt As Double, ByVal PlanType As pbPreTaxType) As IPreTaxPlan Implements IPreTaxPlans.AddPlan
        Return AddPlan(Desc, Rate, FixedAmt, PlanType)
    End Function


    Private Sub IPreTaxPlans_ZeroPlans() Implements IPreTaxPlans.ZeroPlans
        ZeroPlans()
    End Sub


#End Region

#Region " Private Variables "
    Private mPlans As List(Of alteviaPreTaxPlan)
    Friend mParent As bg.alteviaEarningsWrapper
    ''' <summary>
    ''' An upper bound of 9 gives ten slots, one for each plan-type index.
    ''' </summary>
    Private mPlanAmounts(9) As Double
    Private mYTDPlan401kContribution As Double
    Private mYTDPlan401kCatchUpContribution As Double

#End Region

    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' MemberwiseClone alone would share the array and the list with the original, so both are
        ' replaced below. The clone's mParent still refers to the same earnings wrapper.
        Dim oClone As alteviaPreTaxPlans = DirectCast(Me.MemberwiseClone, alteviaPreTaxPlans)
        oClone.mPlanAmounts = DirectCast(mPlanAmounts.Clone, Double())
        Dim Src As alteviaPreTaxPlan
        oClone.mPlans = New List(Of alteviaPreTaxPlan)
        For Each Src In mPlans
            Dim oPlan As alteviaPreTaxPlan = DirectCast(Src.Clone(), alteviaPreTaxPlan)
            ' This re-points the copied plan at the clone instead of at this collection.
            oPlan.mParent = oClone
            oClone.mPlans.Add(oPlan)
        Next


        Return oClone
    End Function
End Class
