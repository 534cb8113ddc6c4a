''' <summary>
''' Keeps the tax descriptions in a dictionary keyed by each description's ShortName, and exposes
''' them to interface callers by name or by position. Add throws on a duplicate ShortName because it
''' uses Dictionary.Add. Enumeration and Item both work on the same dictionary values.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class alteviaTaxDescriptions
    Implements System.Collections.IEnumerable
    Implements Altevia.TaxEngine.pbInterfaces2.ITaxDescriptions

    Dim mDescriptions As New Dictionary(Of String, alteviaTaxDescription)

    Default Public ReadOnly Property Description(ByVal Index As Object) As alteviaTaxDescription
        Get
            Dim mTaxDesc As alteviaTaxDescription = Nothing
            ' Both Integer and Int16 are accepted. Any other numeric type, such as Long, falls
            ' through to the final exception.
            If TypeOf (Index) Is Integer OrElse TypeOf (Index) Is Int16 Then
                Dim intIndex As Integer = CInt(Index)
                If intIndex < 0 Or intIndex > mDescriptions.Count - 1 Then Throw New Exception(My.Resources.IndexBounds)
                Dim i As Integer = 0
                ' A position is found by counting through the dictionary's enumeration, so each
                ' positional lookup walks the entries up to that index.
                For Each mTaxDesc In mDescriptions.Values
                    If i = intIndex Then
                        Return mTaxDesc
                    End If
                    i += 1
                Next
            ElseIf TypeOf (Index) Is String Then
                Dim strIndex As String = CStr(Index)
                ' A missing name throws, where a dictionary indexer would raise
                ' KeyNotFoundException.
                If mDescriptions.TryGetValue(strIndex, mTaxDesc) Then
                    Return mTaxDesc
                Else
                    Throw New Exception("Index not valid: " & strIndex)
                End If
            End If
            Throw New Exception("Index must be either a string or an integer.")
        End Get
    End Property
    Public Sub Add(ByVal TaxDesc As alteviaTaxDescription)
        mDescriptions.Add(TaxDesc.ShortName, TaxDesc)
    End Sub
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return mDescriptions.Values.GetEnumerator
    End Function
    Private Function GetEnumerator2() As System.Collections.IEnumerator Implements Altevia.TaxEngine.pbInterfaces2.ITaxDescriptions.GetEnumerator
        Return Me.GetEnumerator
    End Function
    Public Function Count() As Integer Implements Altevia.TaxEngine.pbInterfaces2.ITaxDescriptions.Count
        Return mDescriptions.Count
    End Function
    Public Function Item(ByVal Index As Object) As Altevia.TaxEngine.pbInterfaces2.ITaxDescription Implements pbInterfaces2.ITaxDescriptions.Item
        Return Description(Index)
    End Function
End Class
