''' <summary>
''' Keeps an ordered list of alteviaTax objects, gives interface callers positional access, and
''' supports enumeration. Clone produces a list of cloned taxes, so changes to a copy's prompt
''' values do not reach the original.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class alteviaTaxes
    Implements System.Collections.IEnumerable
    Implements Altevia.TaxEngine.pbInterfaces2.ITaxes
    Implements System.ICloneable

    Private mTaxes As New List(Of alteviaTax)

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return mTaxes.GetEnumerator
    End Function
    Private Function GetEnumerator2() As System.Collections.IEnumerator Implements Altevia.TaxEngine.pbInterfaces2.ITaxes.GetEnumerator
        Return Me.GetEnumerator
    End Function
    Public Function Count() As Integer Implements Altevia.TaxEngine.pbInterfaces2.ITaxes.Count
        Return mTaxes.Count
    End Function
    Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As alteviaTax
        Get
            ' An index outside 0 to Count - 1 throws the resource message instead of the list's
            ' own exception.
            If mTaxes.Count > 0 AndAlso Index >= 0 AndAlso Index < mTaxes.Count Then
                Return mTaxes.Item(Index)
            Else
                Throw New Exception(My.Resources.IndexBounds)
            End If
        End Get
    End Property
    Public Sub Add(ByVal Tax As alteviaTax)
        mTaxes.Add(Tax)
    End Sub

    Private ReadOnly Property Item2(ByVal Index As Integer) As Altevia.TaxEngine.pbInterfaces2.ITax Implements pbInterfaces2.ITaxes.Item
        Get
            Return Item(Index)
        End Get
    End Property

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim mNewObj As alteviaTaxes = New alteviaTaxes
        Dim mTax As alteviaTax
        For Each mTax In mTaxes
            ' Each tax is cloned on its own, so the copies share descriptions, definitions and
            ' calculation-description lists with the originals, but each has its own prompt array.
            mNewObj.mTaxes.Add(CType(mTax.Clone, alteviaTax))
        Next
        Return mNewObj
    End Function

End Class
