' Models payroll earnings lines and a keyed collection of them, exposed through the pbInterfaces2
' earnings interfaces. Each line holds an amount, an Id that is also its collection key, optional
' federal and state flat rates, non-taxable switches and a bitmask of excluded items. Exclude,
' Include, ExcludeOne, IncludeOne and IsExcluded all turn a pbExclude value into a bit through the
' shared Flags table and work on the same mExcludeFlag. Marking a line federal or state
' non-taxable clears the exclusion bits of that range and turns off that side's flat rate. The
' collection finds lines by position or Id and clones them line by line.
Option Compare Text
Imports System.Collections.ObjectModel

<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
Friend Class alteviaEarningsLine
    Implements pbInterfaces2.IEarningsLine
    Implements ICloneable
    Friend mEarnLineId As String
    Friend mAmount As Double
    Friend mIsImputed As Boolean
    Friend mFedNonTaxable As Boolean
    Friend mStateNonTaxable As Boolean
    Friend mUseFedFlatRate As Boolean
    Friend mFedFlatRate As Double
    Friend mFedFlatRateTax As Double
    Friend mUseStateFlatRate As Boolean
    Friend mStateFlatRate As Double
    Friend mStateFlatRateTax As Double
    ''' <summary>
    ''' Bitmask of excluded items, one bit per entry of Flags; zero means nothing is excluded.
    ''' </summary>
    Friend mExcludeFlag As Integer  'As pbExcludedFlags
    Friend Shared Flag As System.Type = GetType(pbInterfaces2.pbExcludedFlags)
    ''' <summary>
    ''' The pbExcludedFlags values, sorted by value as Enum.GetValues returns them. A pbExclude
    ''' value is used as the index into this array to get its bit, so the two enums must stay
    ''' aligned in order and count.
    ''' </summary>
    Friend Shared Flags() As Integer = System.Enum.GetValues(Flag)
    Friend Sub New(Id As String, Parent As alteviaEarnings, Amt As Double)
        Init(Id, Parent, Amt)
    End Sub
    Friend Sub New(Id As String, Parent As alteviaEarnings, Amt As Double, ParamArray ExcludeTypes() As pbInterfaces2.pbExclude)
        Init(Id, Parent, Amt)
        Me.Exclude(ExcludeTypes)
    End Sub
    ''' <summary>
    ''' Both Use switches are set even when a rate is zero, so HasFlags reports True for such a
    ''' line.
    ''' </summary>
    Friend Sub New(Id As String, Parent As alteviaEarnings, Amt As Double, FedRate As Double, StateRate As Double)
        Init(Id, Parent, Amt)
        Me.mFedFlatRate = FedRate
        Me.mUseFedFlatRate = True
        Me.mStateFlatRate = StateRate
        Me.mUseStateFlatRate = True
    End Sub
    Private Sub Init(Id As String, Parent As alteviaEarnings, Amt As Double)
        Me.mEarnLineId = Id
        Me.mAmount = Amt
    End Sub
    Public Property Amount As Double Implements pbInterfaces2.IEarningsLine.Amount
        Get
            Return mAmount
        End Get
        Set(value As Double)
            mAmount = value
        End Set
    End Property
    Public ReadOnly Property Id() As String Implements pbInterfaces2.IEarningsLine.Id
        Get
            Return mEarnLineId
        End Get
    End Property
    ''' <summary>
    ''' Assigning a rate also turns its use on. Turning use off through UseFedFlatRate keeps the
    ''' stored rate.
    ''' </summary>
    Public Property FedFlatRate() As Double Implements pbInterfaces2.IEarningsLine.FedFlatRate
        Get
            Return mFedFlatRate
        End Get
        Set(ByVal value As Double)
            mFedFlatRate = value
            mUseFedFlatRate = True
        End Set
    End Property
    Public Property UseFedFlatRate() As Boolean Implements pbInterfaces2.IEarningsLine.UseFedFlatRate
        Get
            Return mUseFedFlatRate
        End Get
        Set(ByVal Value As Boolean)
            mUseFedFlatRate = Value
            If Value Then
            End If
        End Set
    End Property
    Public Sub Exclude(ParamArray ExcludeTypes() As Altevia.TaxEngine.pbInterfaces2.pbExclude) Implements Altevia.TaxEngine.pbInterfaces2.IEarningsLine.Exclude
        Dim ex As Altevia.TaxEngine.pbInterfaces2.pbExclude
        For Each ex In ExcludeTypes
            ' Only ORs in bits that are not yet set, so repeated or duplicate arguments leave the
            ' mask unchanged.
            If (mExcludeFlag And Flags(ex)) = 0 Then
                mExcludeFlag = mExcludeFlag Or Flags(ex)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Gathers the bits that are currently set, then clears them all with one AND NOT. For example,
    ''' with mExcludeFlag = 5 and an item whose bit is 4, FlagToDe becomes 4, its complement keeps
    ''' every other bit, and the mask drops to 1.
    ''' </summary>
    Public Sub Include(ParamArray IncludeTypes() As Altevia.TaxEngine.pbInterfaces2.pbExclude) Implements Altevia.TaxEngine.pbInterfaces2.IEarningsLine.Include
        Dim FlagToDe As Integer = 0
        Dim ex As Altevia.TaxEngine.pbInterfaces2.pbExclude
        For Each ex In IncludeTypes
            If (mExcludeFlag And Flags(ex)) Then
                FlagToDe = FlagToDe Or Flags(ex)
            End If
        Next
        FlagToDe = Not FlagToDe
        mExcludeFlag = mExcludeFlag And FlagToDe
    End Sub
    Public Function IsExcluded(What As Altevia.TaxEngine.pbInterfaces2.pbExclude) As Boolean Implements Altevia.TaxEngine.pbInterfaces2.IEarningsLine.IsExcluded
        ' A nonzero AND result converts to True.
        IsExcluded = (mExcludeFlag And Flags(What))
    End Function
    Public Property FedNonTaxable() As Boolean Implements Altevia.TaxEngine.pbInterfaces2.IEarningsLine.FedNonTaxable
        Get
            FedNonTaxable = Me.mFedNonTaxable
        End Get
        Set(ByVal value As Boolean)
            Dim i As Integer
            'ALWAYS assume all flags are turned off. If some are, reset for that one.
            If Me.mFedNonTaxable = value Then Exit Property
            ' Only turning the switch on has side effects. Turning it off just stores False and
            ' does not bring back exclusions or the flat rate cleared earlier.
            If value Then
                If Me.mExcludeFlag Then
                    'Set all off.
                    For i = pbInterfaces2.pbExclude.pbFederal_IncomeTax To pbInterfaces2.pbExclude.pbFederal_RefundableCreditType
                        If (Me.mExcludeFlag And alteviaEarningsLine.Flags(i)) Then
                            Me.Include(i)
                        End If
                    Next
                End If
                ' A non-taxable line and a federal flat rate are not kept together. The rate value
                ' itself stays stored.
                UseFedFlatRate = False
            End If
            Me.mFedNonTaxable = value
        End Set
    End Property
    Public Property StateNonTaxable() As Boolean Implements Altevia.TaxEngine.pbInterfaces2.IEarningsLine.StateNonTaxable
        Get
            StateNonTaxable = Me.mStateNonTaxable
        End Get
        Set(ByVal value As Boolean)
            Dim i As Integer
            'ALWAYS assume all flags are turned off. If some are, reset for that one.
            If Me.mStateNonTaxable = value Then Exit Property
            If value Then
                If Me.mExcludeFlag Then
                    'Set all off.
                    For i = pbInterfaces2.pbExclude.pbState_Withholding To pbInterfaces2.pbExclude.pbLocal_NonRefundableTaxCreditType
                        If (Me.mExcludeFlag And alteviaEarningsLine.Flags(i)) Then
                            Me.Include(i)
                        End If
                    Next
                End If
                UseStateFlatRate = False
            End If
            Me.mStateNonTaxable = value
        End Set
    End Property
    Public Property StateFlatRate() As Double Implements pbInterfaces2.IEarningsLine.StateFlatRate
        Get
            Return mStateFlatRate
        End Get
        Set(ByVal value As Double)
            mStateFlatRate = value
            mUseStateFlatRate = True
        End Set
    End Property
    Public Property UseStateFlatRate() As Boolean Implements pbInterfaces2.IEarningsLine.UseStateFlatRate
        Get
            Return mUseStateFlatRate
        End Get
        Set(ByVal Value As Boolean)
            mUseStateFlatRate = Value
            If Value Then
            End If
        End Set
    End Property

    ''' <summary>
    ''' Leaves Id and the stored flat-rate values untouched.
    ''' </summary>
    Friend Sub Clear()
        Me.Amount = 0
        ResetFlags()
    End Sub

    Private Sub ExcludeOne(ExcludeType As pbInterfaces2.pbExclude) Implements pbInterfaces2.IEarningsLine.ExcludeOne
        If (mExcludeFlag And Flags(ExcludeType)) = 0 Then
            mExcludeFlag = mExcludeFlag Or Flags(ExcludeType)
        End If
    End Sub
    Private Sub IncludeOne(IncludeType As pbInterfaces2.pbExclude) Implements pbInterfaces2.IEarningsLine.IncludeOne
        If (mExcludeFlag And Flags(IncludeType)) <> 0 Then
            Me.mExcludeFlag = Me.mExcludeFlag And Not Flags(IncludeType)
        End If
    End Sub
    Public ReadOnly Property HasFlags() As Boolean Implements pbInterfaces2.IEarningsLine.HasFlags
        Get
            ' True if any exclusion bit is set, either flat rate is in use, or either non-taxable
            ' switch is on. Amount and imputed status do not count.
            If mExcludeFlag OrElse Me.mUseFedFlatRate OrElse Me.mUseStateFlatRate OrElse Me.mFedNonTaxable OrElse Me.mStateNonTaxable Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    Public Function Clone() As Object Implements ICloneable.Clone
        ' Every field is a value type or a String, so the copy's amount and flags change
        ' independently of the source.
        Return Me.MemberwiseClone
    End Function
    ''' <summary>
    ''' Keeps Amount, Id and the FedFlatRate and StateFlatRate values; only their Use switches go
    ''' off. Setting a Use switch back to True therefore restores the old rate.
    ''' </summary>
    Public Sub ResetFlags() Implements pbInterfaces2.IEarningsLine.ResetFlags
        Me.mFedNonTaxable = False
        Me.mStateNonTaxable = False
        Me.mIsImputed = False
        Me.mExcludeFlag = 0
        Me.mUseFedFlatRate = False
        Me.mUseStateFlatRate = False
        Me.mFedFlatRateTax = 0
        Me.mStateFlatRateTax = 0
        Me.mExcludeFlag = 0
    End Sub

    Public Property IsImputed As Boolean Implements pbInterfaces2.IEarningsLine.IsImputed
        Get
            Return Me.mIsImputed
        End Get
        Set(value As Boolean)
            Me.mIsImputed = value
        End Set
    End Property
End Class
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
Friend Class alteviaEarningsLines
    Inherits KeyedCollection(Of String, alteviaEarningsLine)
    Implements ICloneable
    Implements pbInterfaces2.IEarningsLines
    Friend Id As Integer
    ''' <summary>
    ''' Shared across all collections and bumped on every construction, clones included, so each
    ''' instance gets the next sequence number as its Id.
    ''' </summary>
    Friend Shared Cnt As Integer = 0
    Friend Sub New()
        ' Nothing selects the default string comparer, so keys match case-sensitively. The key
        ' dictionary is built only after more than 5 lines are added; below that, key lookups scan
        ' the list.
        MyBase.New(Nothing, 5)
        Cnt += 1
        Id = Cnt
    End Sub

    Friend ReadOnly Property Lines As IList(Of alteviaEarningsLine)
        Get
            Return Items
        End Get
    End Property

    Friend Function BaseRef() As KeyedCollection(Of String, alteviaEarningsLine)
        Return Me
    End Function

    Function Count() As Integer Implements pbInterfaces2.IEarningsLines.Count   'This is for inetface IEarningsLines, not overriding base class KeyedCollection
        Return MyBase.Count
    End Function
    Private Function GetEnumerator() As IEnumerator Implements pbInterfaces2.IEarningsLines.GetEnumerator
        Return MyBase.GetEnumerator
    End Function
    Private ReadOnly Property Item(Index As Object) As pbInterfaces2.IEarningsLine Implements pbInterfaces2.IEarningsLines.Item
        Get
            ' Only Int32 and Int16 count as positions. Long, Byte and other numeric types fall
            ' through to the final exception.
            If TypeOf Index Is Int32 OrElse TypeOf Index Is Int16 Then
                Dim i As Integer = Index
                If i < 0 Or i > Me.Count - 1 Then Throw New System.ArgumentException("Index out of bounds.")
                Return MyBase.Item(i)
            ElseIf TypeOf Index Is String Then
                Dim s As String = DirectCast(Index, String)
                ' Checking Contains first throws an error that names the missing key instead of
                ' the base class's KeyNotFoundException.
                If Me.Contains(s) Then
                    Return MyBase.Item(s)
                Else
                    Throw New System.Exception("Index not valid: " & s)
                End If
            End If
            Throw New System.Exception("Index must be either a string or an integer.")
        End Get
    End Property

    ''' <summary>
    ''' A line's Id is its key. Adding a second line with the same Id throws ArgumentException, and
    ''' since Id is read-only a line's key cannot change while it sits in the collection.
    ''' </summary>
    Protected Overrides Function GetKeyForItem(item As alteviaEarningsLine) As String
        Return item.Id
    End Function
    Private Function IndexOf(El As pbInterfaces2.IEarningsLine) As Integer Implements pbInterfaces2.IEarningsLines.IndexOf
        Return MyBase.IndexOf(El)
    End Function

    Public Function Clone() As Object Implements ICloneable.Clone
        ' The copy takes a fresh Id from Cnt and holds independent clones of each line, in the
        ' same order.
        Dim coll As New alteviaEarningsLines
        For Each line As alteviaEarningsLine In Me.Lines
            coll.Add(line.Clone)
        Next
        Return coll
    End Function

End Class
