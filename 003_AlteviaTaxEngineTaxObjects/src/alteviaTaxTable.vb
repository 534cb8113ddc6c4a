' Holds an ordered list of tax brackets and computes the tax on an amount by picking the first
' bracket whose starting amount the amount reaches. TaxBracket scans from index 0, so brackets
' must be added with Add from the highest starting amount down to the lowest. The TaxTable display
' and RateForTopBracket in the tables collection rely on the same order and read index 0 as the
' top bracket. Calculate is the entry point: it screens out non-positive amounts, asks TaxBracket
' for a bracket, then lets that bracket apply its base tax and rate.
Option Compare Text
Imports Altevia.TaxEngine.pbInterfaces2
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class alteviaTaxTable
    Implements ITaxTable
    ''' <summary>
    ''' Nothing here sorts the list, so the order of Add calls is the order every lookup and display
    ''' uses.
    ''' </summary>
    Private mTaxBrackets As New List(Of alteviaTaxBracket)
    Private mIndex As String
    Private mDescribe As Boolean
    Private mCalcDesc As String
    Private mName As String

    ''' <summary>
    ''' Uniquely identifying index key for this Tax Table
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Index() As String
        Get
            Return mIndex
        End Get
        Set(ByVal value As String)
            mIndex = value
        End Set
    End Property
    ''' <summary>
    ''' Return the Tax Table as an array of Strings for printing or displaying
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property TaxTable() As String() Implements ITaxTable.TaxTable
        Get
            Dim s As New List(Of String)
            Dim desc As String = ""
            Dim top As alteviaTaxBracket
            Dim bottom As alteviaTaxBracket
            Dim x As Integer
            Dim Indent As String

            ' VB string comparison treats Nothing as "", so an unnamed table gets no header line.
            If Name <> "" Then
                desc = "Annual Tax Table For: " & mName
                s.Add(desc)
            End If
            ' At least one bracket is needed, because index 0 is read on either path below.
            x = mTaxBrackets.Count - 1
            If x = 0 Then
                top = mTaxBrackets(0)
                If top.StartingAmt = 0 Then
                    desc = String.Format("The tax is a flat tax of {0}% on all taxable wages.", mTaxBrackets(0).TaxRate * 100)
                Else
                    desc = String.Format("The tax is a flat tax of {0}% on all taxable wages over {1:C}.", mTaxBrackets(0).TaxRate * 100, top.StartingAmt)
                End If

                s.Add(desc)
                Return s.ToArray
            End If
            ' Walks from the lowest bracket up and uses the next higher bracket's start as the
            ' upper bound; for example, starts 0 and 10000 give a line saying over 0 but not over
            ' 10,000, formatted in the current culture's currency.
            For x = x To 1 Step -1
                top = mTaxBrackets(x)
                bottom = mTaxBrackets(x - 1)
                desc = String.Format("Over-{0,13:C} but not over-{1,13:C} then the tax is {2,12:C} plus {3,5}% of amount over {0,13:C}", top.StartingAmt, bottom.StartingAmt, top.BaseTax, top.TaxRate * 100)
                s.Add(desc)
            Next
            ' The top bracket has no upper limit, so 26 dots fill the width of the 13-character
            ' "but not over-" text plus its 13-wide amount, which keeps the columns aligned.
            Indent = StrDup(26, ".")
            top = mTaxBrackets(0)
            desc = String.Format("Over-{0,13:C} {1} then the tax is {2,12:C} plus {3,5}% of amount over {0,13:C}", top.StartingAmt, Indent, top.BaseTax, top.TaxRate * 100)
            s.Add(desc)
            Return s.ToArray

        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal Index As Integer) As alteviaTaxBracket
        Get
            ' An empty table raises a plain Exception before the range check, and an out-of-range
            ' index then raises ArgumentException.
            If mTaxBrackets.Count = 0 Then
                Throw New Exception("Tax Table has no brackets")
            End If
            If Index < 0 OrElse Index >= mTaxBrackets.Count Then
                Throw New ArgumentException
            End If
            Return mTaxBrackets(Index)
        End Get
    End Property
    Private ReadOnly Property ITaxTable_Item(ByVal Index As Integer) As ITaxBracket Implements ITaxTable.Item
        Get
            Return Me(Index)
        End Get
    End Property
    ''' <summary>
    ''' Returns the first bracket whose start is at or below Amt. With starts 50000, 10000 and 0
    ''' added in that order, Amt 20000 skips 50000 and returns the 10000 bracket. If Amt is below
    ''' every start, the last (lowest) bracket comes back, and its Calculate yields 0.
    ''' </summary>
    Public Function TaxBracket(ByVal Amt As Double) As alteviaTaxBracket
        For Each t As alteviaTaxBracket In mTaxBrackets
            If Amt >= t.StartingAmt Then
                Return t
            End If
        Next
        Return mTaxBrackets(mTaxBrackets.Count - 1)
    End Function
    Private Function ITaxTable_TaxBracket(ByVal Amt As Double) As ITaxBracket Implements ITaxTable.TaxBracket
        Return TaxBracket(Amt)
    End Function
    ''' <summary>
    ''' TaxRate defaults to 0, which gives a bracket that only adds its base tax.
    ''' </summary>
    Public Function Add(ByVal StartAmt As Double, ByVal BaseTax As Double, Optional ByVal TaxRate As Double = 0) As alteviaTaxBracket
        Dim b As New alteviaTaxBracket(StartAmt, BaseTax, TaxRate)
        mTaxBrackets.Add(b)
        Return b
    End Function
    Function Count() As Integer Implements ITaxTable.Count
        Return mTaxBrackets.Count
    End Function
    Function GetEnumerator() As System.Collections.IEnumerator Implements ITaxTable.GetEnumerator
        Return mTaxBrackets.GetEnumerator
    End Function

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property
    Private ReadOnly Property ITaxTable_Name() As String Implements ITaxTable.Name
        Get
            Return mName
        End Get
    End Property
    Public Function Calculate(ByVal Amt As Double) As Double Implements ITaxTable.Calculate
        ' Non-positive amounts return 0 without a bracket lookup, so they work even on an empty
        ' table. With brackets (50000, 7000, 0.30) and (10000, 1000, 0.15), Amt 20000 gives 1000 +
        ' (20000 - 10000) * 0.15 = 2500.
        If Amt <= 0 Then 'amt can't be negative 
            Calculate = 0
        Else
            Calculate = TaxBracket(Amt).Calculate(Amt)
        End If
    End Function
End Class
