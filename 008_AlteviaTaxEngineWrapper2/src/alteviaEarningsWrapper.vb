' Works out federal and state earnings figures for a paycheck and the flat-rate tax on flagged
' earnings lines, netting pre-tax plan amounts out of both. Calculate clears the wrapper's totals,
' has the earnings collection and the pre-tax plan collection compute, then spreads plan amounts
' over federal flat-rate lines and reprices those lines. An ObjId of 0 selects the federal figures
' held here; any other ObjId is passed on to mEarnings. mFedPreTaxPlansAllocated holds how much of
' each plan went to flat-rate lines. The withholding calculation and the flat-tax descriptions
' read that array, so Calculate must run before them.
Option Compare Text
Option Strict On
Imports System.Runtime.InteropServices
Imports Altevia.TaxEngine.pbInterfaces2
<ClassInterface(ClassInterfaceType.None)>
Partial Friend Class alteviaEarningsWrapper
    Implements IEarningsWrapper, ICloneable

    ''' <summary>
    ''' Maintains a list of names of pre-tax plans used.
    ''' </summary>
    Friend Plans As Type
    ''' <summary>
    ''' Display names indexed by pbPreTaxType value; the constructor fills it with the enum's field
    ''' names, then overwrites some entries with readable labels.
    ''' </summary>
    Friend Names() As String
    Friend mEarnings As alteviaEarnings
    Friend mPreTaxPlans As alteviaPreTaxPlans
    ''' <summary>
    ''' Eleven slots (0..10); ExcludedAmts and GetExcludedAmt use the exclusion code value as the
    ''' index.
    ''' </summary>
    Friend mExcludedAmts() As Double         'Array of amounts by exclusion code.
    ''' <summary>
    ''' Ten slots, one per plan index 0..9, which matches the loop in GetFedAllocation.
    ''' </summary>
    Friend mFedPreTaxPlansAllocated() As Double  'This is an array of calculated allocations for federal pre-tax plans.
    ''' <summary>
    ''' Two slots, so CalcDedAmt accepts only index 0 or 1.
    ''' </summary>
    Friend mCalcDedRates() As Double
    Friend mParentWrapper As TaxWrapper
    ''' <summary>
    ''' Decides which plans reduce federal withholding earnings and which ones GetFedAllocation may
    ''' spread over flat-rate lines.
    ''' </summary>
    Private mFedPreTaxRecognizer As IPreTaxRecognizer
    Private mFedTaxObj As IFedTaxObj

    Friend mTotalEarnings As Double
    Friend mFedNonTaxableEarnings As Double
    Friend mStateNonTaxableEarnings As Double
    Private mFedFlatRateExcluded As Double
    Private mImputedAmt As Double
    Private mFedFlatRateTax As Double

    Public Sub New()
        Plans = GetType(pbPreTaxType)
        Names = Array.ConvertAll(Plans.GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static), Function(f) f.Name)
        mPreTaxPlans = New alteviaPreTaxPlans
        mEarnings = New alteviaEarnings
        ReDim mExcludedAmts(10)
        ReDim mCalcDedRates(1)
        ReDim mFedPreTaxPlansAllocated(9)

        ' Tax object 0 is the id this wrapper treats as its own federal figures in every ObjId
        ' branch below.
        mEarnings.mAssociatedTaxObj = CType(0, pbTaxObjId)
        mEarnings.mParent = Me
        mPreTaxPlans.mParent = Me

        'set array Names equal to name of flagged exclusions like "401(k) Plan" instead of c401k.
        Names(CInt(Altevia.TaxEngine.pbInterfaces2.pbPreTaxType.c125Plan)) = "125 Plan"
        ' Indexing Names by enum value only lines up if pbPreTaxType values run 0, 1, 2...
        ' with no gaps, since the members are listed in declaration order, before the other
        ' names that Business.vb gives them.
        Names(CInt(Altevia.TaxEngine.pbInterfaces2.pbPreTaxType.c401k)) = "401(k) Plan"
        Names(CInt(Altevia.TaxEngine.pbInterfaces2.pbPreTaxType.cHSAPlan)) = "HSA Plan"
        Names(CInt(Altevia.TaxEngine.pbInterfaces2.pbPreTaxType.cStateUnemploymentHSAPlan)) = "CU - HSA Plan"
        Names(CInt(Altevia.TaxEngine.pbInterfaces2.pbPreTaxType.cStateUnemployment125Plan)) = "CU - 125 Plan"
        Names(CInt(Altevia.TaxEngine.pbInterfaces2.pbPreTaxType.cSupplementalStateHSAPlan)) = "SSM - HSA Plan"
        Names(CInt(Altevia.TaxEngine.pbInterfaces2.pbPreTaxType.cSupplementalState125Plan)) = "SSM - 125 Plan"
        Names(CInt(Altevia.TaxEngine.pbInterfaces2.pbPreTaxType.cDisabilityHSAPlan)) = "DP - HSA Plan"
        Names(CInt(Altevia.TaxEngine.pbInterfaces2.pbPreTaxType.cDisabilityTaxtaxable125Plan)) = "DP - 125 Plan"
    End Sub

    Friend Sub Calculate()
        'This routine will set wrapper properties, and then call send the equivalent earnings class methods
        Dim I As Integer
        ' Exclusion totals are cleared on every pass, so each calculation starts from zero.
        For I = 0 To mExcludedAmts.Length - 1
            mExcludedAmts(I) = 0
        Next

        mFedFlatRateTax = 0
        mFedFlatRateExcluded = 0
        mFedNonTaxableEarnings = 0
        mStateNonTaxableEarnings = 0
        mImputedAmt = 0
        mTotalEarnings = 0

        ' Order matters: earnings are summed before the plans calculate, and the earnings-level
        ' allocation runs before the federal allocation.
        mEarnings.SumEarnings()
        mPreTaxPlans.Calculate()

        mEarnings.Allocate()
        Allocate()
    End Sub
    Private Sub Allocate()
        Dim EL As alteviaEarningsLine
        Dim I As Integer
        Dim FedAlloc As Double

        ' GetFedAllocation adds into this array rather than setting it, so it is zeroed first to
        ' stop allocations piling up across calls.
        For I = 0 To mFedPreTaxPlansAllocated.Length - 1
            mFedPreTaxPlansAllocated(I) = 0
        Next

        For Each EL In mEarnings.mFedFlatRateLines

            'Determine amount of pre-tax plans allocated to EarningsLine
            FedAlloc = GetFedAllocation(EL)

            ' Lines that receive no pre-tax allocation keep the flat-rate tax they already have.
            If FedAlloc = 0 Then Continue For

            'Back out amount and tax previously collected
            mFedFlatRateTax -= EL.mFedFlatRateTax

            'Back out the allocation amount
            FedAlloc = EL.Amount - FedAlloc

            'recalcluate amount due
            EL.mFedFlatRateTax = Math.Round(FedAlloc * EL.FedFlatRate, 2, MidpointRounding.AwayFromZero)

            'add back new total
            mFedFlatRateTax += EL.mFedFlatRateTax
        Next
    End Sub
    Friend Function GetFedAllocation(ByVal el As alteviaEarningsLine) As Double
        'Determines amount of pre-tax plan allocated to flagged earnings
        Dim AmountAllocated As Double
        Dim AllocationFactor As Double
        Dim I As Integer
        Dim Alloc As Double

        ' The line's share of total earnings, e.g. 500 of 2000 gives 0.25.
        AllocationFactor = el.Amount / mTotalEarnings
        GetFedAllocation = Nothing
        Alloc = Nothing
        For I = 0 To 9
            ' A plan is skipped when the line's exclusion flags have that plan's bit set, and also
            ' when the federal recognizer does not accept the plan.
            If Not (el.mExcludeFlag And alteviaEarningsLine.Flags(I)) = 0 Then Continue For
            If Not mFedPreTaxRecognizer.RecognizePreTax(CType(I, pbPreTaxType)) Then Continue For

            Alloc = mPreTaxPlans.PlanAmount(CType(I, pbPreTaxType)) * AllocationFactor
            ' Each plan's share is rounded on its own before summing. Example: 100.05 × 0.25 =
            ' 25.0125, which rounds to 25.01.
            Alloc = Math.Round(Alloc, 2, MidpointRounding.AwayFromZero)
            ' Side effect: the share is added to the per-plan running total, which is why callers
            ' clear or restore this array around calls.
            mFedPreTaxPlansAllocated(I) += Alloc
            AmountAllocated += Alloc
        Next
        GetFedAllocation = AmountAllocated
    End Function
    Friend Property FedTaxObj() As IFedTaxObj Implements IEarningsWrapper.mFedTaxObj
        Get
            Return mFedTaxObj
        End Get
        Set(ByVal Value As IFedTaxObj)
            mFedTaxObj = Value
        End Set
    End Property
    Friend Property TotalEarnings() As Double Implements IEarningsWrapper.mTotalEarnings
        Get
            Return mTotalEarnings
        End Get
        Set(ByVal Value As Double)
            mTotalEarnings = Value
        End Set
    End Property
    Friend Property FedNonTaxableEarnings() As Double Implements IEarningsWrapper.mFedNonTaxableEarnings
        Get
            Return mFedNonTaxableEarnings
        End Get
        Set(ByVal Value As Double)
            mFedNonTaxableEarnings = Value
        End Set
    End Property
    Friend Property StateNonTaxableEarnings() As Double Implements IEarningsWrapper.mStateNonTaxableEarnings
        Get
            Return mStateNonTaxableEarnings
        End Get
        Set(ByVal value As Double)
            mStateNonTaxableEarnings = value
        End Set
    End Property
    Public Property FedFlatRateExcluded() As Double Implements IEarningsWrapper.FedFlatRateExcluded
        Get
            Return mFedFlatRateExcluded
        End Get
        Friend Set(ByVal Value As Double)
            mFedFlatRateExcluded = Value
        End Set
    End Property
    Public Property ImputedAmount() As Double Implements IEarningsWrapper.ImputedAmount
        Get
            Return mImputedAmt
        End Get
        Friend Set(ByVal Value As Double)
            mImputedAmt = Value
        End Set
    End Property
    Public Property FedFlatRateTax() As Double Implements IEarningsWrapper.FedFlatRateTax
        Get
            Return mFedFlatRateTax
        End Get
        Friend Set(ByVal value As Double)
            mFedFlatRateTax = value
        End Set
    End Property
    Default Friend Property ExcludedAmts(ByVal Index As Integer) As Double
        Get
            ' Indexes below 11 read the local exclusion array; higher ones go to the earnings
            ' collection's default indexer. A negative index falls into the first branch.
            If Index < 11 Then
                Return mExcludedAmts(Index)
            Else
                Return mEarnings(Index)
            End If
        End Get
        Set(ByVal Value As Double)
            If Index < 11 Then
                mExcludedAmts(Index) = Value
            Else
                mEarnings(Index) = Value
            End If
        End Set
    End Property
    Public Function GetExcludedAmt(ByVal ObjId As Altevia.TaxEngine.pbInterfaces2.pbTaxObjId, ByVal ExcludeCode As Altevia.TaxEngine.pbInterfaces2.pbExclude) As Double _
        Implements IEarningsWrapper.GetExcludedAmt
        If ObjId = 0 Then
            ' The exclusion code is used directly as the array index, with no range check here.
            Return mExcludedAmts(CInt(ExcludeCode))          'Key is equal to the exclusion codes value.
        Else
            Return mEarnings(CInt(ExcludeCode))
        End If
    End Function
    Friend Function FedPreTaxPlanAllocated(ByVal Index As Altevia.TaxEngine.pbInterfaces2.pbPreTaxType) As Double
        Return mFedPreTaxPlansAllocated(CInt(Index))
    End Function
    Public Function TaxableEarnings(ByVal ObjId As Altevia.TaxEngine.pbInterfaces2.pbTaxObjId, ByVal Excluded As Altevia.TaxEngine.pbInterfaces2.pbExclude, ByVal PreTaxRecognizer As IPreTaxRecognizer) As Double _
    Implements IEarningsWrapper.TaxableEarnings

        ' The federal branch takes its withholding path on pbExclude.cFed, but the other branch
        ' takes its withholding path on pbExclude.cWH.
        If ObjId = 0 Then
            If Excluded = pbExclude.cFed Then
                Return FedTaxableEarningsWH()
            Else
                Return FedTaxableEarningsOther(Excluded, PreTaxRecognizer)
            End If
        Else
            If Excluded = pbExclude.cWH Then
                Return mEarnings.TaxableEarningsWH()
            Else
                Return mEarnings.TaxableEarningsOther(Excluded, PreTaxRecognizer)
            End If
        End If
    End Function
    Public Function TaxableEarnings(ByVal ObjId As Altevia.TaxEngine.pbInterfaces2.pbTaxObjId, ByVal Excluded As Altevia.TaxEngine.pbInterfaces2.pbExclude, ByVal PreTaxRecognizer As IPreTaxRecognizer, ByVal Desc As System.Collections.Generic.List(Of String)) As Double _
    Implements IEarningsWrapper.TaxableEarnings

        If ObjId = 0 Then
            If Excluded = pbExclude.cFed Then
                Return FedTaxableEarningsWH(Desc)
            Else
                Return FedTaxableEarningsOther(Excluded, PreTaxRecognizer, Desc)
            End If
        Else
            If Excluded = pbExclude.cWH Then
                Return mEarnings.TaxableEarningsWH(Desc)
            Else
                Return mEarnings.TaxableEarningsOther(Excluded, PreTaxRecognizer, Desc)
            End If
        End If
    End Function
    Private Function FedTaxableEarningsWH() As Double
        Dim N As pbPreTaxType

        ' Flat-rate earnings come out in full here, and each plan is reduced by the part already
        ' spread over flat-rate lines, so that part is not subtracted twice. Example: 3000 − 200
        ' excluded − 1000 flat-rate − (150 − 30) = 1680.
        FedTaxableEarningsWH = mTotalEarnings - mFedNonTaxableEarnings - mExcludedAmts(CInt(pbExclude.cFed)) - mFedFlatRateExcluded

        ' The loop runs by numeric value from c401k to cDisabilityHSAPlan, so it covers whatever
        ' enum members fall in that range.
        For N = pbPreTaxType.c401k To pbPreTaxType.cDisabilityHSAPlan
            'reduce by Flagged plans
            If mFedPreTaxRecognizer.RecognizePreTax(N) Then FedTaxableEarningsWH -= (mPreTaxPlans.PlanAmount(N) - mFedPreTaxPlansAllocated(CInt(N)))
        Next
    End Function

    Private Function FedTaxableEarningsOther(ByVal Excluded As pbExclude, ByVal PreTaxRecognizer As IPreTaxRecognizer) As Double
        Dim N As pbPreTaxType

        ' Unlike the withholding path, this path keeps flat-rate earnings, takes the exclusion for
        ' the requested code, and uses the caller's recognizer.
        FedTaxableEarningsOther = mTotalEarnings - mFedNonTaxableEarnings - mExcludedAmts(CInt(Excluded))

        For N = pbPreTaxType.c401k To pbPreTaxType.cDisabilityHSAPlan
            'reduce by Flagged plans
            If PreTaxRecognizer.RecognizePreTax(N) Then FedTaxableEarningsOther -= (mPreTaxPlans.PlanAmount(N))
        Next
    End Function
    Private Function FedTaxableEarningsWH(ByVal Desc As List(Of String)) As Double
        Dim c As Double
        Dim d As Double
        Dim I As pbPreTaxType
        Dim S As String

        c = 0
        d = 0
        S = ""
        ' Same arithmetic as the overload without Desc, but each non-zero step also appends a line
        ' of text; steps that are zero add nothing. The {0:C} format follows the current culture.
        FedTaxableEarningsWH = mTotalEarnings
        If mFedNonTaxableEarnings <> 0 Then
            FedTaxableEarningsWH -= mFedNonTaxableEarnings
            S = String.Format("{0:C} less Federal non-taxable of {1:C} is {2:C}", mTotalEarnings, mFedNonTaxableEarnings, FedTaxableEarningsWH)
            Desc.Add(S)
        End If

        If mExcludedAmts(CInt(pbExclude.cFed)) <> 0 Then
            c = FedTaxableEarningsWH
            FedTaxableEarningsWH -= mExcludedAmts(CInt(pbExclude.cFed))
            S = String.Format("{0:C} less excluded of {1:C} is {2:C}", c, mExcludedAmts(CInt(pbExclude.cFed)), FedTaxableEarningsWH)
            Desc.Add(S)
        End If

        If mFedFlatRateExcluded <> 0 Then
            c = FedTaxableEarningsWH
            FedTaxableEarningsWH -= mFedFlatRateExcluded
            S = String.Format("{0:C} less earnings of {1:C}, taxed at flat rate is {2:C}", c, mFedFlatRateExcluded, FedTaxableEarningsWH)
            Desc.Add(S)
        End If

        For I = pbPreTaxType.c401k To pbPreTaxType.cDisabilityHSAPlan
            'reduce by Flagged plans
            If mFedPreTaxRecognizer.RecognizePreTax(I) Then
                If mPreTaxPlans.PlanAmount(I) <> 0 Then
                    c = FedTaxableEarningsWH
                    d = mPreTaxPlans.PlanAmount(I)
                    ' When part of a plan went to flat-rate lines, an extra line explains the
                    ' reduced amount before the subtraction is described.
                    If mFedPreTaxPlansAllocated(CInt(I)) <> 0 Then
                        d -= mFedPreTaxPlansAllocated(CInt(I))
                        S = String.Format("{0} of {1:C} less amount allocated to flat rate calculations of {2:C} is {3:C}", Names(CInt(I)), mPreTaxPlans.PlanAmount(I), mFedPreTaxPlansAllocated(CInt(I)), d)
                        Desc.Add(S)
                    End If
                    FedTaxableEarningsWH -= d
                    S = String.Format("{0:C} less {1:C}({2}) is {3:C}", c, d, Names(CInt(I)), FedTaxableEarningsWH)
                    Desc.Add(S)
                End If
            End If
        Next
    End Function
    Private Function FedTaxableEarningsOther(ByVal Excluded As pbExclude, ByVal PreTaxRecognizer As IPreTaxRecognizer, ByVal Desc As List(Of String)) As Double
        Dim c As Double
        Dim d As Double
        Dim I As pbPreTaxType
        Dim S As String

        c = 0
        d = 0

        S = ""
        ' Same arithmetic as the overload without Desc, with one description line per non-zero
        ' step.
        FedTaxableEarningsOther = mTotalEarnings
        If mFedNonTaxableEarnings <> 0 Then
            FedTaxableEarningsOther -= mFedNonTaxableEarnings
            S = String.Format("{0:C} less Fedaral non-taxable of {1:C} is {2:C}", mTotalEarnings, mFedNonTaxableEarnings, FedTaxableEarningsOther)
            Desc.Add(S)
        End If

        If mExcludedAmts(CInt(Excluded)) <> 0 Then
            c = FedTaxableEarningsOther
            FedTaxableEarningsOther -= mExcludedAmts(CInt(Excluded))
            S = String.Format("{0:C} less excluded of {1:C} is {2:C}", c, mExcludedAmts(CInt(Excluded)), FedTaxableEarningsOther)
            Desc.Add(S)
        End If

        For I = pbPreTaxType.c401k To pbPreTaxType.cDisabilityHSAPlan
            'reduce by Flagged plans
            If PreTaxRecognizer.RecognizePreTax(I) Then
                If mPreTaxPlans.PlanAmount(I) <> 0 Then
                    c = FedTaxableEarningsOther
                    FedTaxableEarningsOther -= mPreTaxPlans.PlanAmount(I)
                    S = String.Format("{0:C} less {1:C}({2}) is {3:C}", c, mPreTaxPlans.PlanAmount(I), Names(CInt(I)), FedTaxableEarningsOther)
                    Desc.Add(S)
                End If
            End If
        Next
    End Function

    Friend Sub ReAllocatePreTax()
        Dim Earnings As alteviaEarningsLine
        'Calling this routine will reset the whole class.
        'The difference between here, and the engine itself is that here we will reallocate pre-tax entries.
        'In the engine reallocation has already taken place.
        For Each Earnings In mEarnings.mFedFlatRateLines
            Earnings.FedFlatRate = Earnings.mFedFlatRate
        Next
        For Each Earnings In mEarnings.mStateFlatRateLines
            Earnings.StateFlatRate = Earnings.mStateFlatRate
        Next
    End Sub
    ''' <summary>
    ''' Returns the sum of earnings (includes pre-tax contributions).
    ''' </summary>
    Public Function GetTotalEarnings(ByVal ObjId As pbTaxObjId) As Double Implements IEarningsWrapper.GetTotalEarnings
        ' For ObjId 0 this is the wrapper's own total; every other id reads the earnings
        ' collection's total.
        If ObjId = 0 Then
            Return mTotalEarnings
        Else
            Return mEarnings.TotalEarnings
        End If
    End Function
    ''' <summary>
    ''' Returns the tax due on flagged flat rate tax items
    ''' </summary>
    Public Function GetFlatTax(ByVal ObjId As pbTaxObjId) As Double Implements IEarningsWrapper.GetFlatTax
        If ObjId = 0 Then
            Return mFedFlatRateTax
        Else
            Return mEarnings.StateFlatRateTax
        End If
    End Function
    Public Function GetFlatTax(ByVal ObjId As pbTaxObjId, ByVal Desc As List(Of String)) As Double Implements IEarningsWrapper.GetFlatTax
        Dim TotalFlatTax As Double
        Dim EL As alteviaEarningsLine
        Dim I As Integer
        Dim Alloc As Double
        Dim S As String

        If ObjId = 0 Then
            TotalFlatTax = Nothing
            ' GetFedAllocation is called only to get the figure shown in the text, and it adds
            ' into the allocation array. The array is saved here and restored below so that
            ' describing the tax leaves the stored allocations unchanged.
            Dim SavedAlloc As Double() = CType(mFedPreTaxPlansAllocated.Clone, Double())
            I = 0
            For Each EL In mEarnings.mFedFlatRateLines
                S = ""
                Alloc = GetFedAllocation(EL)
                ' The allocation is computed before this check, so lines with no tax still pass
                ' through GetFedAllocation, but they produce no text.
                If EL.mFedFlatRateTax = 0 Then Continue For

                I += 1
                TotalFlatTax += EL.mFedFlatRateTax
                If Alloc = 0 Then
                    S = String.Format("{0:C} taxed at a fixed rate of {1:F}% is {2:C}", EL.mAmount, EL.mFedFlatRate * 100, EL.mFedFlatRateTax)
                Else
                    S = String.Format("{0:C} less allocated pre-tax of {1:C} taxed at a fixed rate of {2:F}% is {3:C}", EL.mAmount, Alloc, EL.mFedFlatRate * 100, EL.mFedFlatRateTax)
                End If
                Desc.Add(S)
            Next
            ' The summary line appears only when two or more lines carried tax.
            If I > 1 Then
                S = String.Format("Total Flat Rate Tax is {0:C}", TotalFlatTax)
                Desc.Add(S)
            End If
            mFedPreTaxPlansAllocated = SavedAlloc
            ' The stored total from Allocate is returned, not the sum built for the text.
            Return mFedFlatRateTax
        Else
            TotalFlatTax = 0
            ' The state branch follows the same pattern, protecting the earnings collection's
            ' state allocation array around GetStateAllocation.
            Dim SavedStateAlloc As Double() = CType(mEarnings.mStatePreTaxPlansAllocated.Clone, Double())
            I = 0
            For Each EL In mEarnings.mStateFlatRateLines
                S = ""
                Alloc = mEarnings.GetStateAllocation(EL)
                If EL.mStateFlatRateTax = 0 Then Continue For

                I += 1
                TotalFlatTax += EL.mStateFlatRateTax
                If Alloc = 0 Then
                    S = String.Format("{0:C} at fixed rate of {1:F}% is {2:C}", EL.mAmount, EL.mStateFlatRate * 100, EL.mStateFlatRateTax)
                Else
                    S = String.Format("{0:C} less allocated pre-tax of {1:C} at fixed rate of {2:F}% is {3:C}", EL.mAmount, Alloc, EL.mStateFlatRate * 100, EL.mStateFlatRateTax)
                End If
                Desc.Add(S)
            Next
            If I > 1 Then
                S = String.Format("Total Flat Rate Tax is {0:C}", TotalFlatTax)
                Desc.Add(S)
            End If
            mEarnings.mStatePreTaxPlansAllocated = SavedStateAlloc
            Return mEarnings.StateFlatRateTax
        End If
    End Function
    Public Function GetNonTaxableEarnings(ByVal ObjId As pbTaxObjId) As Double Implements IEarningsWrapper.GetNonTaxableEarnings
        If ObjId = 0 Then
            Return FedNonTaxableEarnings
        Else
            Return mEarnings.StateNonTaxableEarnings
        End If
    End Function
    Friend ReadOnly Property CalcDedAmt(ByVal Index As Integer) As Double
        Get
            ' Only indexes above the upper bound raise the exception. Index 0 uses the 401k
            ' exclusion, and any other index (including a negative one) uses the 125 exclusion.
            If Index > mCalcDedRates.Length - 1 Then
                Throw New ArgumentException("Index out of Range.")
            End If
            Dim Amt As Double 'Returns amount used by calculated deduction rate.
            If Index = 0 Then
                Amt = mExcludedAmts(CInt(pbExclude.c401k))
            Else
                Amt = mExcludedAmts(CInt(pbExclude.c125))
            End If
            ' Example: total earnings 2500.00 less a 401k exclusion of 300.00 gives 2200.00.
            Amt = TotalEarnings - Amt
            Return Math.Round(Amt, 2, MidpointRounding.AwayFromZero)
        End Get
    End Property
    Friend ReadOnly Property Plan401kCatchUpContributionLimit() As Double
        Get
            ' Both 401(k) limits come from the parent TaxWrapper, which must be set before these
            ' properties are read.
            Return mParentWrapper.Max401CatchupContribution
        End Get
    End Property

    Friend ReadOnly Property Plan401kContributionLimit() As Double
        Get
            Return mParentWrapper.Max401RegularContribution
        End Get
    End Property
    Friend Property FedPreTaxRecognizer() As IPreTaxRecognizer
        Get
            Return mFedPreTaxRecognizer
        End Get
        Set(ByVal Value As IPreTaxRecognizer)
            Dim El As alteviaEarningsLine
            ' A new recognizer changes which plans get allocated to flat-rate lines. Each line's
            ' rate is assigned back to itself so its setter runs again under the new recognizer.
            mFedPreTaxRecognizer = Value
            'We have to recalulate flat rates.
            For Each El In mEarnings.mFedFlatRateLines
                El.FedFlatRate = El.mFedFlatRate
            Next
        End Set
    End Property

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim Dup As alteviaEarningsWrapper
        ' MemberwiseClone copies references, so Names, Plans, mParentWrapper and both federal
        ' interface references stay shared with the original.
        Dup = DirectCast(Me.MemberwiseClone, alteviaEarningsWrapper)

        ' The arrays and child collections are copied so that calculating on the copy does not
        ' change the original.
        Dup.mCalcDedRates = CType(Me.mCalcDedRates.Clone, Double())
        Dup.mEarnings = CType(Me.mEarnings.Clone, alteviaEarnings)
        Dup.mExcludedAmts = CType(Me.mExcludedAmts.Clone, Double())
        Dup.mFedPreTaxPlansAllocated = CType(Me.mFedPreTaxPlansAllocated.Clone, Double())
        Dup.mPreTaxPlans = CType(Me.mPreTaxPlans.Clone, alteviaPreTaxPlans)

        ' The copied children are pointed back at the copy; otherwise their calculations would
        ' write into the original wrapper.
        Dup.mEarnings.mParent = Dup
        Dup.mPreTaxPlans.mParent = Dup

        Return Dup
    End Function
End Class
