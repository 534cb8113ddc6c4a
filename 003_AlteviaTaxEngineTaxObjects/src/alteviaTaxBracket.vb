Imports Altevia.TaxEngine.pbInterfaces2
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class alteviaTaxBracket
    Implements ITaxBracket
    Private mStartingAmt As Double
    Private mBaseTax As Double
    Private mTaxRate As Double
    ''' <summary>
    ''' Friend, so code outside this assembly cannot construct a bracket directly.
    ''' </summary>
    Friend Sub New(ByVal StartingAmt As Double, ByVal BaseTax As Double, ByVal Rate As Double)
        mStartingAmt = StartingAmt
        mBaseTax = BaseTax
        mTaxRate = Rate
    End Sub
    ''' <summary>
    ''' The Tax for this bracket to be added to the total tax, it is the 
    ''' sum of all the previous lower brackets.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property BaseTax() As Double Implements ITaxBracket.BaseTax
        Get
            Return mBaseTax
        End Get
    End Property
    ''' <summary>
    ''' The start of the bracket, anything over this amount is taxed at this bracket rate.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property StartingAmt() As Double Implements ITaxBracket.StartingAmt
        Get
            Return mStartingAmt
        End Get
    End Property
    ''' <summary>
    ''' The rate applied to amount in excess of starting amount.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property TaxRate() As Double Implements ITaxBracket.TaxRate
        Get
            Return mTaxRate
        End Get
    End Property
    ''' <summary>
    ''' calculate tax for this Bracket, amounts below the starting amount can be passed in and return zero
    ''' </summary>
    ''' <param name="Amt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Calculate(ByVal Amt As Double) As Double Implements ITaxBracket.Calculate
        ' Amounts below the start return 0, not BaseTax, while an amount exactly at the start
        ' returns BaseTax.
        If Amt < mStartingAmt Then 'not taxable
            Return 0
        End If
        ' The rate is a fraction (0.1 for 10%), which the table text multiplies by 100. For
        ' example, start 10000, base 1000, rate 0.1 and amount 25000 give 1000 + 15000 × 0.1 =
        ' 2500.
        Return mBaseTax + ((Amt - mStartingAmt) * mTaxRate)
    End Function
End Class
