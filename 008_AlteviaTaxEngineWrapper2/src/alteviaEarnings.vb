' Holds one set of earnings lines and turns them into the sums a tax calculation needs.
' SumEarnings walks every line to build total, imputed, non-taxable, flat-rate and per-exclusion
' sums and each flat-rate line's rounded tax. It pushes most of these sums into the owning mParent
' wrapper through Friend setters that add to its running totals. Allocate then spreads recognized
' pre-tax plan amounts over the state flat-rate lines in proportion to their share of total
' earnings, and lowers their flat tax. TaxableEarningsWH reads what Allocate leaves, so the order
' is SumEarnings, then Allocate, then that call, with mParent and PreTaxRecognizer set beforehand.
Option Compare Text

Imports Altevia.TaxEngine.pbInterfaces2

<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
Friend Class alteviaEarnings
    Implements IEarnings
    Implements ICloneable
    ''' <summary>
    ''' Lines in insertion order; positions in this list are what GrossUpLine refers to and what
    ''' Clone uses to pair lines.
    ''' </summary>
    Friend mLines As New alteviaEarningsLines()
    ''' <summary>
    ''' These two lists are rebuilt by each SumEarnings call from lines that are taxable at that
    ''' level and use a flat rate.
    ''' </summary>
    Friend mFedFlatRateLines As New List(Of alteviaEarningsLine)
    Friend mStateFlatRateLines As New List(Of alteviaEarningsLine)
    Private mPreTaxRecognizer As IPreTaxRecognizer
    Friend mAssociatedTaxObj As pbTaxObjId
    Friend mParent As alteviaEarningsWrapper
    ''' <summary>
    ''' One slot per pre-tax type 0 through 9 (upper bound 9 gives ten elements); each holds the
    ''' part of that plan assigned to state flat-rate lines by the latest Allocate.
    ''' </summary>
    Friend mStatePreTaxPlansAllocated(9) As Double
    ''' <summary>
    ''' -1 means no gross-up line; otherwise a zero-based index into mLines, kept in step by
    ''' RemoveLine.
    ''' </summary>
    Private mGrossUpLine As Integer = -1
    ''' <summary>
    ''' Counter behind the line keys; only RemoveAll resets it, so removing a line never frees its
    ''' key for reuse.
    ''' </summary>
    Private mLineNum As Integer = 0
    ''' <summary>
    ''' Declared with Flags.Length as upper bound, so it has one more slot than there are flags;
    ''' SumEarnings fills only the slots that match a flag.
    ''' </summary>
    Private mExcludedAmts(alteviaEarningsLine.Flags.Length) As Double

    Friend Sub New()
    End Sub

    Friend Sub SumEarnings()
        mFedFlatRateLines.Clear()
        mStateFlatRateLines.Clear()
        ' The backing fields are cleared directly, so the parent is not told of the reset and the
        ' later += through ExcludedAmts passes each full amount to it.
        For Idx As Integer = 0 To mExcludedAmts.Length - 1
            mExcludedAmts(Idx) = 0.0
        Next
        mStateFlatRateTax = 0.0
        mStateFlatRateExcluded = 0.0
        mFedFlatRateTax = 0.0
        mFedFlatRateExcluded = 0.0
        mFedNonTaxableEarnings = 0.0
        mStateNonTaxableEarnings = 0.0
        mImputedEarnings = 0.0
        mTotalEarnings = 0.0
        For Each e As alteviaEarningsLine In mLines
            With e
                mTotalEarnings += .Amount
                For Idx As Integer = 0 To alteviaEarningsLine.Flags.Length - 1
                    ' Each flag bit set on the line adds the whole line amount to that exclusion
                    ' slot; going through the default property also pushes the increase to the
                    ' parent for slots below 11.
                    If .mExcludeFlag And alteviaEarningsLine.Flags(Idx) Then
                        Me.ExcludedAmts(Idx) += .Amount
                    End If
                Next
                If .IsImputed Then
                    mImputedEarnings += .Amount
                End If
                ' Non-taxable lines never get a flat rate applied; only taxable lines that opt in
                ' to a flat rate are collected.
                If .FedNonTaxable Then
                    mFedNonTaxableEarnings += .Amount
                Else
                    If .UseFedFlatRate Then
                        mFedFlatRateLines.Add(e)
                        mFedFlatRateExcluded += .Amount
                        ' Tax is rounded to cents per line before summing, e.g. 333.33 at 0.22
                        ' gives 73.3326, stored as 73.33, so the total is a sum of rounded line
                        ' taxes.
                        .mFedFlatRateTax = Math.Round(.Amount * .FedFlatRate, 2, MidpointRounding.AwayFromZero)
                        mFedFlatRateTax += .mFedFlatRateTax
                    End If
                End If
                If .StateNonTaxable Then
                    mStateNonTaxableEarnings += .Amount
                Else
                    If .UseStateFlatRate Then
                        mStateFlatRateLines.Add(e)
                        mStateFlatRateExcluded += .Amount
                        .mStateFlatRateTax = Math.Round(.Amount * .StateFlatRate, 2, MidpointRounding.AwayFromZero)
                        mStateFlatRateTax += .mStateFlatRateTax
                    End If
                End If
            End With
        Next
        ' Each setter adds its value to the parent's running total, so every SumEarnings call adds
        ' again; the state flat-rate sums stay local and are not passed on.
        Me.FedFlatRateTax = mFedFlatRateTax
        Me.FedFlatRateExcluded = mFedFlatRateExcluded
        Me.FedNonTaxableEarnings = mFedNonTaxableEarnings
        Me.StateNonTaxableEarnings = mStateNonTaxableEarnings
        Me.ImputedEarnings = mImputedEarnings
        Me.TotalEarnings = mTotalEarnings
    End Sub
    ''' <summary>
    ''' Must follow SumEarnings, which fills mStateFlatRateLines and mTotalEarnings. Example: a 1000
    ''' line at a 0.05 state rate in 4000 of total earnings, with a recognized 200 plan, gets 50
    ''' allocated; its tax drops from 50.00 to 950 × 0.05 = 47.50, and mStateFlatRateTax falls by
    ''' 2.50.
    ''' </summary>
    Friend Sub Allocate()
        Dim Amt As Double
        ' Cleared first because GetStateAllocation adds into this array once per line.
        For Idx As Integer = 0 To mStatePreTaxPlansAllocated.Length - 1
            mStatePreTaxPlansAllocated(Idx) = 0.0
        Next
        For Each sl As alteviaEarningsLine In mStateFlatRateLines
            Amt = GetStateAllocation(sl)
            ' Lines with no allocated plan keep the tax SumEarnings set.
            If Amt = 0.0 Then Continue For
            ' The line's old tax is taken out of the total before the recomputed one is added, so
            ' the total stays the sum of line taxes.
            mStateFlatRateTax -= sl.mStateFlatRateTax
            Amt = sl.Amount - Amt
            sl.mStateFlatRateTax = Math.Round(Amt * sl.StateFlatRate, 2, MidpointRounding.AwayFromZero)
            mStateFlatRateTax += sl.mStateFlatRateTax
        Next
    End Sub

    ''' <summary>
    ''' Returns the line's share of each plan that has a nonzero amount, is recognized, and is not
    ''' excluded by the line's flags, and records each share in mStatePreTaxPlansAllocated. The
    ''' share ratio is Amount / mTotalEarnings, so SumEarnings must have run; rounding each share to
    ''' cents means shares over all lines need not add up exactly to a plan amount.
    ''' </summary>
    Friend Function GetStateAllocation(ByVal el As alteviaEarningsLine) As Double
        Dim Pct As Double = el.Amount / mTotalEarnings
        Dim rVal As Double = 0.0
        Dim PlanAmt As Double = 0.0
        For ptIdx As pbPreTaxType = 0 To 9
            If mParent.mPreTaxPlans.PlanAmount(ptIdx) = 0 Then Continue For
            ' The pre-tax type number doubles as an index into Flags, so a flag bit at the same
            ' position keeps that plan off this line.
            If (el.mExcludeFlag And alteviaEarningsLine.Flags(ptIdx)) Then Continue For
            If Not PreTaxRecognizer.RecognizePreTax(ptIdx) Then Continue For
            PlanAmt = mParent.mPreTaxPlans.PlanAmount(ptIdx) * Pct
            PlanAmt = Math.Round(PlanAmt, 2, MidpointRounding.AwayFromZero)
            mStatePreTaxPlansAllocated(ptIdx) += PlanAmt
            rVal += PlanAmt
        Next
        Return rVal
    End Function

    Public Property TotalEarnings() As Double
        Get
            Return mTotalEarnings
        End Get
        Friend Set(ByVal Value As Double)
            mTotalEarnings = Value
            mParent.TotalEarnings += mTotalEarnings
        End Set
    End Property
    Private mTotalEarnings As Double
    Public Property FedNonTaxableEarnings() As Double
        Get
            Return mFedNonTaxableEarnings
        End Get
        Friend Set(ByVal Value As Double)
            mParent.FedNonTaxableEarnings += Value
            mFedNonTaxableEarnings = Value
        End Set
    End Property
    Private mFedNonTaxableEarnings As Double
    Public Property StateNonTaxableEarnings() As Double
        Get
            Return mStateNonTaxableEarnings
        End Get
        Friend Set(ByVal Value As Double)
            mParent.StateNonTaxableEarnings += Value
            mStateNonTaxableEarnings = Value
        End Set
    End Property
    Private mStateNonTaxableEarnings As Double
    Public Property ImputedEarnings() As Double
        Get
            Return mImputedEarnings
        End Get
        Friend Set(ByVal Value As Double)
            mImputedEarnings = Value
            mParent.ImputedAmount += Value
        End Set
    End Property
    Private mImputedEarnings As Double
    Public Property FedFlatRateExcluded() As Double
        Get
            Return mFedFlatRateExcluded
        End Get
        Friend Set(ByVal Value As Double)
            mParent.FedFlatRateExcluded += Value
            mFedFlatRateExcluded = Value
        End Set
    End Property
    Private mFedFlatRateExcluded As Double
    Public Property FedFlatRateTax() As Double
        Get
            Return mFedFlatRateTax
        End Get
        Friend Set(ByVal Value As Double)
            mParent.FedFlatRateTax += Value
            mFedFlatRateTax = Value
        End Set
    End Property
    Private mFedFlatRateTax As Double
    ''' <summary>
    ''' Unlike the federal flat-rate properties, this setter and the one below only store the value
    ''' and leave the parent untouched.
    ''' </summary>
    Public Property StateFlatRateExcluded() As Double
        Get
            Return mStateFlatRateExcluded
        End Get
        Friend Set(ByVal Value As Double)
            mStateFlatRateExcluded = Value
        End Set
    End Property
    Private mStateFlatRateExcluded As Double
    Public Property StateFlatRateTax() As Double
        Get
            Return mStateFlatRateTax
        End Get
        Friend Set(ByVal Value As Double)
            mStateFlatRateTax = Value
        End Set
    End Property
    Private mStateFlatRateTax As Double
    ''' <summary>
    ''' The setter pushes only the change (new minus old) to the parent's indexer, and only for
    ''' indexes below 11, so setting a slot twice does not double-count there; slots from 11 up stay
    ''' local.
    ''' </summary>
    Default Friend Property ExcludedAmts(ByVal Index As Int32) As Double
        Get
            Return mExcludedAmts(Index)
        End Get
        Set(ByVal value As Double)
            If Index < 11 Then
                mParent(Index) += value - mExcludedAmts(Index)
            End If
            mExcludedAmts(Index) = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the concrete line collection to Friend code; IEarnings callers get the same object
    ''' through EarningLines1.
    ''' </summary>
    Public ReadOnly Property EarningLines() As alteviaEarningsLines
        Get
            Return mLines
        End Get
    End Property

    ''' <summary>
    ''' Resets each line's amount, exclusion flags and flat-rate settings but keeps the lines and
    ''' their keys; this object's sums and the parent keep their old values until SumEarnings runs
    ''' again.
    ''' </summary>
    Public Sub ClearAll() Implements IEarnings.ClearAll
        For Each el As alteviaEarningsLine In mLines
            With el
                .Amount = 0.0
                .mFedNonTaxable = False
                .mStateNonTaxable = False
                .mExcludeFlag = 0
                .mFedFlatRate = 0.0
                .mStateFlatRate = 0.0
                .mUseFedFlatRate = False
                .mUseStateFlatRate = False
            End With
        Next
        mFedFlatRateLines.Clear()
        mStateFlatRateLines.Clear()
    End Sub

    ''' <summary>
    ''' The cast to the concrete line type means an IEarningsLine of another class throws
    ''' InvalidCastException.
    ''' </summary>
    Public Sub ClearLine(ByVal El As Altevia.TaxEngine.pbInterfaces2.IEarningsLine) Implements Altevia.TaxEngine.pbInterfaces2.IEarnings.ClearLine
        CType(El, alteviaEarningsLine).Clear()
    End Sub
    Public Property GrossUpLine() As Integer Implements IEarnings.GrossUpLine
        Get
            Return mGrossUpLine
        End Get
        Set(ByVal Value As Integer)
            ' Accepts -1 for none or an existing index; with 3 lines, -1 to 2 pass and 3 throws.
            If Value >= -1 And Value < mLines.Count Then
                mGrossUpLine = Value
            Else
                Throw New ArgumentException("Grossup line does not exist")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Drops every line and zeroes all local sums and the key counter, so new lines start again at
    ''' L001; the parent's totals are not reduced here.
    ''' </summary>
    Public Sub RemoveAll() Implements Altevia.TaxEngine.pbInterfaces2.IEarnings.RemoveAll
        mGrossUpLine = -1
        mLines.Lines.Clear()
        For Idx As Int32 = 0 To mExcludedAmts.Length - 1
            mExcludedAmts(Idx) = 0.0
        Next
        mFedFlatRateLines.Clear()
        mStateFlatRateLines.Clear()
        mTotalEarnings = 0.0
        mImputedEarnings = 0.0
        mFedNonTaxableEarnings = 0.0
        mStateNonTaxableEarnings = 0.0
        mFedFlatRateExcluded = 0.0
        mFedFlatRateTax = 0.0
        mStateFlatRateExcluded = 0.0
        mStateFlatRateTax = 0.0
        mGrossUpLine = -1
        mLineNum = 0
    End Sub
    ''' <summary>
    ''' The line is cleared, then its index keeps mGrossUpLine on the same line: with the gross-up
    ''' line at 3, removing index 1 moves it to 2, removing index 3 sets -1, and removing a later
    ''' line leaves it alone. A line not in the list gives index -1 and changes nothing.
    ''' </summary>
    Public Sub RemoveLine(ByVal El As IEarningsLine) Implements IEarnings.RemoveLine
        CType(El, alteviaEarningsLine).Clear()
        Dim RemIdx As Integer = Me.mLines.IndexOf(CType(El, alteviaEarningsLine))
        If RemIdx = mGrossUpLine Then
            mGrossUpLine = -1
        ElseIf RemIdx >= 0 AndAlso RemIdx < mGrossUpLine Then
            mGrossUpLine -= 1
        End If
        Me.mLines.Lines.Remove(CType(El, alteviaEarningsLine))
    End Sub

    ''' <summary>
    ''' Zeroes only the amounts; flags and flat rates stay, unlike ClearAll.
    ''' </summary>
    Public Sub ZeroAll() Implements Altevia.TaxEngine.pbInterfaces2.IEarnings.ZeroAll
        For Each el As alteviaEarningsLine In mLines
            el.Amount = 0.0
        Next
    End Sub

    ''' <summary>
    ''' Total minus state non-taxable earnings, slot 11 exclusions and state flat-rate earnings,
    ''' then minus each recognized plan's part not allocated to flat-rate lines. Flat-rate earnings
    ''' leave whole, so their allocated plan parts are not subtracted again: 4000 total with a 1000
    ''' flat-rate line and a 200 plan allocated 50 gives 4000 - 1000 - 150 = 2850. Needs Allocate to
    ''' have run.
    ''' </summary>
    Friend Function TaxableEarningsWH() As Double
        Dim rVal As Double = mTotalEarnings - mStateNonTaxableEarnings - ExcludedAmts(11) - mStateFlatRateExcluded
        For pt As pbPreTaxType = 0 To CType(9, pbPreTaxType) ' WH does not use _ScorpS125 or _SelfEmployed
            If Me.mPreTaxRecognizer.RecognizePreTax(pt) Then
                rVal -= (mParent.mPreTaxPlans.PlanAmount(pt) - mStatePreTaxPlansAllocated(pt))
            End If
        Next
        Return rVal
    End Function
    ''' <summary>
    ''' Gives the same result as the overload above while appending one currency-formatted step per
    ''' nonzero adjustment to Desc; a plan with an allocation gets an extra step showing its reduced
    ''' deduction.
    ''' </summary>
    Friend Function TaxableEarningsWH(ByVal Desc As List(Of String)) As Double
        Dim rVal As Double = 0.0
        Dim FieldChg As Double = 0.0
        Dim Str As String = ""
        Dim PlanAmt As Double = 0.0
        rVal = mTotalEarnings
        If mStateNonTaxableEarnings <> 0.0 Then
            rVal -= mStateNonTaxableEarnings
            Str = String.Format("{0:C} less state non-taxable of {1:C} is {2:C}", mTotalEarnings, mStateNonTaxableEarnings, rVal)
            Desc.Add(Str)
        End If
        If ExcludedAmts(11) <> 0.0 Then
            FieldChg = rVal
            rVal -= ExcludedAmts(11)
            Str = String.Format("{0:C} less excluded of {1:C} is {2:C}", FieldChg, ExcludedAmts(11), rVal)
            Desc.Add(Str)
        End If
        If mStateFlatRateExcluded <> 0.0 Then
            FieldChg = rVal
            rVal -= mStateFlatRateExcluded
            Str = String.Format("{0:C} less earnings of {1:C}, taxed at flat rate is {2:C}", FieldChg, mStateFlatRateExcluded, rVal)
            Desc.Add(Str)
        End If
        For pt As pbPreTaxType = 0 To CType(9, pbPreTaxType) ' WH does not use _ScorpS125 or _SelfEmployed
            If mPreTaxRecognizer.RecognizePreTax(pt) Then
                If mParent.mPreTaxPlans.PlanAmount(pt) <> 0.0 Then
                    FieldChg = rVal
                    PlanAmt = mParent.mPreTaxPlans.PlanAmount(pt)
                    If mStatePreTaxPlansAllocated(pt) <> 0.0 Then
                        PlanAmt -= mStatePreTaxPlansAllocated(pt)
                        Str = String.Format("{0} of {1:C} less amount allocated to flat rate calculations of {2:C} is {3:C}",
                                            mParent.Names(pt),
                                            mParent.mPreTaxPlans.PlanAmount(pt),
                                            mStatePreTaxPlansAllocated(pt),
                                            PlanAmt)
                        Desc.Add(Str)
                    End If
                    rVal -= PlanAmt
                    Str = String.Format("{0:C} less {1:C}({2}) is {3:C}", FieldChg, PlanAmt, mParent.Names(pt), rVal)
                    Desc.Add(Str)
                End If
            End If
        Next
        Return rVal
    End Function
    ''' <summary>
    ''' Uses the caller's exclusion slot and recognizer instead of slot 11 and the stored
    ''' recognizer, subtracts recognized plans in full, and leaves flat-rate earnings in.
    ''' </summary>
    Friend Function TaxableEarningsOther(ByVal Excluded As pbExclude, ByVal PreTaxRecognizer As IPreTaxRecognizer) As Double
        Dim rVal As Double = mTotalEarnings - mStateNonTaxableEarnings - mExcludedAmts(CInt(Excluded))
        For pt As pbPreTaxType = 0 To CType(9, pbPreTaxType)
            If PreTaxRecognizer.RecognizePreTax(pt) Then
                rVal -= mParent.mPreTaxPlans.PlanAmount(pt)
            End If
        Next
        Return rVal
    End Function
    ''' <summary>
    ''' Same result as the overload above, appending one step to Desc for each nonzero adjustment;
    ''' plans with a zero amount add no step.
    ''' </summary>
    Friend Function TaxableEarningsOther(ByVal Excluded As pbExclude, ByVal PreTaxRecognizer As IPreTaxRecognizer, ByVal Desc As List(Of String)) As Double
        Dim rVal As Double = 0.0
        Dim FieldChg As Double = 0.0
        Dim Str As String = ""
        rVal = mTotalEarnings
        If mStateNonTaxableEarnings <> 0.0 Then
            rVal -= mStateNonTaxableEarnings
            Str = String.Format("{0:C} less state non-taxable of {1:C} is {2:C}", mTotalEarnings, mStateNonTaxableEarnings, rVal)
            Desc.Add(Str)
        End If
        If mExcludedAmts(CInt(Excluded)) <> 0.0 Then
            FieldChg = rVal
            rVal -= mExcludedAmts(CInt(Excluded))
            Str = String.Format("{0:C} less excluded of {1:C} is {2:C}", FieldChg, mExcludedAmts(CInt(Excluded)), rVal)
            Desc.Add(Str)
        End If
        For pt As pbPreTaxType = 0 To CType(9, pbPreTaxType)
            If PreTaxRecognizer.RecognizePreTax(pt) Then
                If mParent.mPreTaxPlans.PlanAmount(pt) <> 0.0 Then
                    FieldChg = rVal
                    rVal -= mParent.mPreTaxPlans.PlanAmount(pt)
                    Str = String.Format("{0:C} less {1:C}({2}) is {3:C}", FieldChg, mParent.mPreTaxPlans.PlanAmount(pt), mParent.Names(pt), rVal)
                    Desc.Add(Str)
                End If
            End If
        Next
        Return rVal
    End Function

    ''' <summary>
    ''' Must be set before GetStateAllocation or TaxableEarningsWH run, since both call it; the
    ''' TaxableEarningsOther overloads take their own recognizer instead.
    ''' </summary>
    Friend Property PreTaxRecognizer() As IPreTaxRecognizer
        Get
            Return mPreTaxRecognizer
        End Get
        Set(ByVal value As IPreTaxRecognizer)
            mPreTaxRecognizer = value
        End Set
    End Property

    ''' <summary>
    ''' Each Add variant bumps mLineNum and builds the key from it: 7 gives L007, and 1234 gives
    ''' L1234 because the 000 format only pads to three digits.
    ''' </summary>
    Public Function Add(ByVal Amount As Double) As IEarningsLine Implements IEarnings.Add
        mLineNum += 1
        Dim lnKey As String = "L" & Format(mLineNum, "000")
        Dim e As New alteviaEarningsLine(lnKey, Me, Amount)
        mLines.Lines.Add(e)
        Return e
    End Function

    Public Function AddExcluded(ByVal Amount As Double, ByVal ParamArray ExcludeType() As pbExclude) As IEarningsLine Implements Altevia.TaxEngine.pbInterfaces2.IEarnings.AddExcluded
        mLineNum += 1
        Dim lnKey As String = "L" & Format(mLineNum, "000")
        Dim e As New alteviaEarningsLine(lnKey, Me, Amount, ExcludeType)
        mLines.Lines.Add(e)
        Return CType(e, IEarningsLine)
    End Function

    ''' <summary>
    ''' Whether the line is actually taxed at these rates is read from its UseFedFlatRate and
    ''' UseStateFlatRate during SumEarnings.
    ''' </summary>
    Public Function AddFlat(ByVal Amount As Double, ByVal FedFlatRate As Double, ByVal StateFlatRate As Double) As IEarningsLine Implements Altevia.TaxEngine.pbInterfaces2.IEarnings.AddFlat
        mLineNum += 1
        Dim lnKey As String = "L" & Format(mLineNum, "000")
        Dim e As New alteviaEarningsLine(lnKey, Me, Amount, FedFlatRate, StateFlatRate)
        mLines.Lines.Add(e)
        Return e
    End Function

    ''' <summary>
    ''' The Private members from here on satisfy IEarnings with read-only views, so interface
    ''' callers cannot reach the Friend setters.
    ''' </summary>
    Private ReadOnly Property EarningLines1() As IEarningsLines Implements IEarnings.EarningLines
        Get
            Return Me.mLines
        End Get
    End Property

    Private ReadOnly Property ExcludedAmts1(ByVal ExcludedType As pbExclude) As Double Implements IEarnings.ExcludedAmt
        Get
            Return mExcludedAmts(CInt(ExcludedType))
        End Get
    End Property

    Private ReadOnly Property FedFlatRateTax1() As Double Implements IEarnings.FedFlatRateTax
        Get
            Return mFedFlatRateTax
        End Get
    End Property

    Private ReadOnly Property FedFlatRateExcluded1() As Double Implements IEarnings.FedFlatRateExcluded
        Get
            Return mFedFlatRateExcluded
        End Get
    End Property

    Private ReadOnly Property FedNonTaxableEarnings1() As Double Implements IEarnings.FedNonTaxableEarnings
        Get
            Return mFedNonTaxableEarnings
        End Get
    End Property

    Private ReadOnly Property StateNonTaxableEarnings1() As Double Implements IEarnings.StateNonTaxableEarnings
        Get
            Return mStateNonTaxableEarnings
        End Get
    End Property

    Private ReadOnly Property StateFlatRateExcluded1() As Double Implements IEarnings.StateFlatRateExcluded
        Get
            Return mStateFlatRateExcluded
        End Get
    End Property

    Private ReadOnly Property StateFlatRateTax1() As Double Implements IEarnings.StateFlatRateTax
        Get
            Return mStateFlatRateTax
        End Get
    End Property

    Private ReadOnly Property TotalEarnings1() As Double Implements IEarnings.TotalEarnings
        Get
            Return mTotalEarnings
        End Get
    End Property

    Public ReadOnly Property ImputedAmount() As Double Implements IEarnings.ImputedAmount
        Get
            Return mImputedEarnings
        End Get
    End Property

    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' MemberwiseClone is shallow, so mParent is shared with the original until replaced; the
        ' two arrays are copied here.
        Dim rVal As alteviaEarnings = CType(Me.MemberwiseClone, alteviaEarnings)
        rVal.mLines = CType(mLines.Clone, alteviaEarningsLines)
        rVal.mExcludedAmts = CType(mExcludedAmts.Clone, Double())
        rVal.mStatePreTaxPlansAllocated = CType(mStatePreTaxPlansAllocated.Clone, Double())
        ' The flat-rate lists are rebuilt by pairing each original line with the cloned line at
        ' the same index, so the clone's lists refer to its own lines rather than the original's.
        rVal.mFedFlatRateLines = New List(Of alteviaEarningsLine)
        rVal.mStateFlatRateLines = New List(Of alteviaEarningsLine)
        For idx As Int32 = 0 To Me.EarningLines.Count - 1
            If mFedFlatRateLines.Contains(EarningLines(idx)) Then rVal.mFedFlatRateLines.Add(rVal.EarningLines(idx))
            If mStateFlatRateLines.Contains(EarningLines(idx)) Then rVal.mStateFlatRateLines.Add(rVal.EarningLines(idx))
        Next
        Return rVal
    End Function
End Class
