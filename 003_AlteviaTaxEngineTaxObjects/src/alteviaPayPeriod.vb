Option Compare Text
Option Strict On
Option Explicit On
Imports Altevia.TaxEngine.pbInterfaces2

''' <summary>
''' The pay period of a calculation and the number of such periods in a year, which turns a
''' period's amount into a yearly one and back. An 'other' period counts days (of 260 working
''' days a year), weeks (of 52) or months (of 12).
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class alteviaPayPeriod : Implements IPayPeriod, ICloneable

    ''' <summary>
    ''' Both arrays are indexed by the pbPeriodWorked value. mNames has one entry more than
    ''' mFactors, the trailing "Other", whose factor AnnualizationFactor computes instead of looking
    ''' it up.
    ''' </summary>
    Private Shared ReadOnly mFactors() As Double = {260, 52, 26, 24, 12, 4, 2, 1, 53, 27}
    Private Shared ReadOnly mNames() As String = {"Daily", "Weekly", "Bi-Weekly", "Semi-Monthly", "Monthly", "Quarterly", "Semi-Annually", "Annually", "53 Checks per Year", "27 Checks per Year", "Other"}
    ''' <summary>
    ''' Indexed by the pbOtherPeriodUnits value, in the order days, weeks, months.
    ''' </summary>
    Private Shared ReadOnly mUnitsPerYear() As Double = {260, 52, 12}

    ''' <summary>
    ''' A new object is bi-weekly, with a factor of 26. If Other is chosen through the Period setter
    ''' alone, it counts one week, with a factor of 52 / 1 = 52.
    ''' </summary>
    Private mPeriod As pbPeriodWorked = pbPeriodWorked.BiWeekly
    Private mOtherUnits As Double = 1
    Private mOtherUnitType As pbOtherPeriodUnits = pbOtherPeriodUnits.Weeks

    Public Property Period() As pbPeriodWorked Implements IPayPeriod.Period
        Get
            Return mPeriod
        End Get
        Set(ByVal value As pbPeriodWorked)
            ' Setting Other here keeps the current unit count and type without checking them; only
            ' SetOtherPeriod checks Units.
            mPeriod = value
        End Set
    End Property

    Public ReadOnly Property AnnualizationFactor() As Double Implements IPayPeriod.AnnualizationFactor
        Get
            If mPeriod = pbPeriodWorked.Other Then
                ' For example, 2 weeks gives 52 / 2 = 26 periods a year, 10 days gives 260 / 10 =
                ' 26, and 3 months gives 12 / 3 = 4.
                Return mUnitsPerYear(mOtherUnitType) / mOtherUnits
            End If
            Return mFactors(mPeriod)
        End Get
    End Property

    Public ReadOnly Property PeriodNames() As String() Implements IPayPeriod.PeriodNames
        Get
            ' Returns a copy, so a caller that edits the array can't change the names every
            ' instance shares.
            Return CType(mNames.Clone, String())
        End Get
    End Property

    Public Function PeriodName(ByVal Period As pbPeriodWorked) As String Implements IPayPeriod.PeriodName
        ' Reads mNames directly, so Other yields just "Other"; ToString is the one that adds the
        ' units.
        Return mNames(Period)
    End Function

    Public ReadOnly Property OtherPeriodSelected() As pbOtherPeriodUnits Implements IPayPeriod.OtherPeriodSelected
        Get
            Return mOtherUnitType
        End Get
    End Property

    Public ReadOnly Property OtherPeriodUnits() As Double Implements IPayPeriod.OtherPeriodUnits
        Get
            Return mOtherUnits
        End Get
    End Property

    ''' <summary>
    ''' Selects an 'other' period of Units days, weeks or months; Units must be above 0.
    ''' </summary>
    Public Sub SetOtherPeriod(ByVal Units As Double, ByVal UnitType As pbOtherPeriodUnits) Implements IPayPeriod.SetOtherPeriod
        ' Zero would make the factor infinite and a negative count would make it negative, so
        ' neither reaches the fields.
        If Units <= 0 Then Throw New ArgumentException("Units must be greater than 0")
        mOtherUnits = Units
        mOtherUnitType = UnitType
        ' The period switches to Other only after both unit fields are set.
        mPeriod = pbPeriodWorked.Other
    End Sub

    Public Function Annualize(ByVal Amt As Double) As Double Implements IPayPeriod.Annualize
        ' Bi-weekly: 1,000 x 26 = 26,000. DeAnnualize undoes this for the same settings.
        Return Amt * AnnualizationFactor
    End Function

    Public Function DeAnnualize(ByVal Amt As Double) As Double Implements IPayPeriod.DeAnnualize
        Return Amt / AnnualizationFactor
    End Function

    Public Overrides Function ToString() As String Implements IPayPeriod.ToString
        If mPeriod = pbPeriodWorked.Other Then
            Return String.Format("Other ({0} {1})", mOtherUnits, mOtherUnitType)
        End If
        Return mNames(mPeriod)
    End Function

    Public Function Clone() As Object Implements ICloneable.Clone
        ' The three instance fields are value types, so the clone is independent; the shared
        ' arrays stay shared.
        Return Me.MemberwiseClone
    End Function
End Class
