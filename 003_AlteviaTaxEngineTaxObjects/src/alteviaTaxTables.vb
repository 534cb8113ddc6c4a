' Keeps tax tables in a dictionary keyed by a status string and lets callers fetch a table by that
' key or by its position. Add creates and registers a table, and Item resolves either a key or a
' position. The view and rate properties read tables through Item, then hand off to
' alteviaTaxTable for display lines or bracket rates. Option Compare Text makes the Select Case in
' Add match codes regardless of case, but dictionary lookups still use the default case-sensitive
' string comparer.
Option Compare Text
Imports Altevia.TaxEngine.pbInterfaces2
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class alteviaTaxTables
    Implements ITaxTables, IEnumerable
    ''' <summary>
    ''' Keys are the Index values passed to Add. Dictionary.Add throws on a key that is already
    ''' present, so each key can be registered only once.
    ''' </summary>
    Private mTaxTables As New Dictionary(Of String, alteviaTaxTable)
    ''' <summary>
    ''' Add a new table with a key. The key should be the status (ie S, M, H ...)
    ''' </summary>
    ''' <param name="Index"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Add(Optional ByVal Index As String = "") As alteviaTaxTable
        Dim t As New alteviaTaxTable
        t.Index = Index
        mTaxTables.Add(Index, t)
        ' Only the listed codes get descriptive names. Any other key, including the default empty
        ' one, becomes the table's name as given.
        Select Case Index
            Case "S" : t.Name = "Single"
            Case "N" : t.Name = "Normal"
            Case "M" : t.Name = "Married"
            Case "H" : t.Name = "Head-Of-Household"
            Case "MS" : t.Name = "Married/Seperate"
            Case "M1" : t.Name = "Married/1 Working"
            Case "M2" : t.Name = "Married/2 Working"
            Case Else
                t.Name = Index
        End Select
        Return t
    End Function
    Public Function Add(ByVal Index As String, ByVal name As String) As alteviaTaxTable
        Dim t As New alteviaTaxTable
        t.Index = Index
        t.Name = name
        mTaxTables.Add(Index, t)
        Return t
    End Function
    Public ReadOnly Property ViewTaxTables() As String() Implements ITaxTables.ViewTaxTables
        Get
            Dim s As New List(Of String)
            ' Lines from every table are joined in the dictionary's enumeration order, with
            ' nothing placed between tables.
            For Each t As alteviaTaxTable In mTaxTables.Values
                s.AddRange(t.TaxTable)
            Next
            Return s.ToArray
        End Get
    End Property
    Public ReadOnly Property ViewTaxTable(ByVal Index As String) As String() Implements ITaxTables.ViewTaxTable
        Get
            Dim s As New List(Of String)
            ' With no tables this returns an empty array. Otherwise an unknown key raises from
            ' Item.
            If Me.Count > 0 Then
                Dim tmp As alteviaTaxTable = Me(Index)
                Return tmp.TaxTable
            End If
            Return s.ToArray
        End Get
    End Property
    Public ReadOnly Property RateForTopBracket() As Double Implements ITaxTables.RateForTopBracket
        Get
            ' Position 0 is the first table enumerated. Its bracket 0 is the top bracket because
            ' tables keep brackets highest-first.
            If Me.Count > 0 Then
                Dim tmp As alteviaTaxTable = Me(0)
                Return tmp(0).TaxRate
            Else
                Return 0
            End If

        End Get
    End Property
    Public ReadOnly Property RateForTopBracket(ByVal Index) As Double Implements ITaxTables.RateForTopBracket
        Get
            ' Unlike the parameterless form, this does no Count check, so a missing key or bad
            ' position raises from Item.
            Dim tmp As alteviaTaxTable = Me(Index)
            Return tmp(0).TaxRate
        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal Index) As alteviaTaxTable
        Get
            'support getting an item explicitly by name without iterating, or by position in a loop 
            Dim j As alteviaTaxTable = Nothing
            ' Only Integer and Short count as positions. A position is found by walking the values
            ' until the counter matches. Other numeric types, such as Long, fall through to the
            ' final exception.
            If TypeOf (Index) Is Integer OrElse TypeOf (Index) Is Short Then 'zero based index to row number 
                Dim m As Integer = CInt(Index)
                If m < 0 Or m > mTaxTables.Count - 1 Then Throw New Exception("Index not valid: " & m.ToString)
                Dim i As Integer = 0
                For Each j In mTaxTables.Values
                    If i = m Then
                        Return j
                    End If
                    i = i + 1
                Next
            Else
                If TypeOf (Index) Is String Then
                    Dim s As String = DirectCast(Index, String)
                    ' String keys go through the dictionary's comparer, so "s" does not find a
                    ' table added as "S".
                    If mTaxTables.TryGetValue(s, j) Then
                        Return j
                    Else
                        Throw New Exception("Index not valid: " & s)
                    End If
                End If
            End If
            Throw New Exception("Index must be either a string or an integer.")
        End Get
    End Property

    Private ReadOnly Property ITaxTables_Item(ByVal Index As Object) As ITaxTable Implements ITaxTables.Item
        Get
            Return Me(Index)
        End Get
    End Property

    Public Function Count() As Integer Implements ITaxTables.Count
        Return mTaxTables.Count
    End Function

    ''' <summary>
    ''' Enumerates the tables themselves, not key/value pairs, and serves both interfaces.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements ITaxTables.GetEnumerator, IEnumerable.GetEnumerator
        Return mTaxTables.Values.GetEnumerator
    End Function
End Class
