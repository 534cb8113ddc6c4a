' Keeps tax definitions in a dictionary keyed by each definition's Name, and lets callers fetch
' one by name or by position or enumerate them all.
Option Compare Text
Option Strict On
Option Explicit On
Imports Altevia.TaxEngine.pbInterfaces2

<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class alteviaTaxDefinitions : Implements System.Collections.IEnumerable, ITaxDefinitions
    Private mDefinitions As New Dictionary(Of String, alteviaTaxDefinition)
    ''' <summary>
    ''' An Integer or Int16 index walks the values in the dictionary's enumeration order and returns
    ''' the one at that position, so 2 returns the third value; out-of-range positions throw before
    ''' the walk. A String index is a direct key lookup using the dictionary's default
    ''' case-sensitive comparer, which Option Compare Text does not affect. Any other type, such as
    ''' Long, throws.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index As Object) As alteviaTaxDefinition
        Get
            Dim e As Dictionary(Of String, alteviaTaxDefinition).ValueCollection.Enumerator
            Dim td As alteviaTaxDefinition = Nothing
            If TypeOf (Index) Is Integer OrElse TypeOf (Index) Is Int16 Then
                Dim ndx As Integer = CInt(Index)
                If (ndx < 0) Or (ndx > (mDefinitions.Count - 1)) Then
                    Throw New Exception(My.Resources.IndexBounds)
                End If
                Dim count As Integer = 0

                e = mDefinitions.Values.GetEnumerator
                Do While e.MoveNext
                    td = e.Current
                    If count = ndx Then Return td
                    count = count + 1
                Loop
            ElseIf TypeOf (Index) Is String Then
                Dim s As String = CStr(Index)
                If mDefinitions.TryGetValue(s, td) Then
                    Return td
                End If
                Throw New System.Exception("Index not valid: " & s)
            End If
            Throw New System.Exception("Index must be either a string or an integer.")
        End Get
    End Property

    ''' <summary>
    ''' The key is the Name at the time of adding. A duplicate or Nothing name makes Dictionary.Add
    ''' throw, and renaming the definition later does not move its key.
    ''' </summary>
    Public Sub Add(ByVal TaxDef As alteviaTaxDefinition)
        mDefinitions.Add(TaxDef.Name, TaxDef)
    End Sub

    Public Function Count() As Integer Implements ITaxDefinitions.Count
        Return mDefinitions.Count
    End Function

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator, ITaxDefinitions.GetEnumerator
        Return CType(mDefinitions.Values.GetEnumerator, System.Collections.IEnumerator)
    End Function

    Private Function ITaxDefinitions_Item(ByVal Index As Object) As ITaxDefinition Implements ITaxDefinitions.Item
        Return Me.Item(Index)
    End Function

End Class
