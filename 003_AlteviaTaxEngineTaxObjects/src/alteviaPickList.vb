Option Compare Text
Option Strict On
Option Explicit On
Imports Altevia.TaxEngine.pbInterfaces2

''' <summary>
''' One entry of a pick list: the code the engine stores, the text shown, an amount (a standard
''' exemption, say) and the key of the tax table the entry selects.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class alteviaCodeDescPair : Implements ICodeDescPair
    Private mCode As String
    Private mDesc As String
    Private mValue As Double
    Private mTag As String

    Public Sub New(ByVal Code As String, ByVal Desc As String, ByVal Value As Double, ByVal Tag As String)
        mCode = Code
        mDesc = Desc
        mValue = Value
        mTag = Tag
    End Sub

    Public ReadOnly Property Code() As String Implements ICodeDescPair.Code
        Get
            Return mCode
        End Get
    End Property

    Public ReadOnly Property Desc() As String Implements ICodeDescPair.Desc
        Get
            Return mDesc
        End Get
    End Property

    Public ReadOnly Property Value() As Double Implements ICodeDescPair.Value
        Get
            Return mValue
        End Get
    End Property

    Public ReadOnly Property Tag() As String
        Get
            Return mTag
        End Get
    End Property
End Class

''' <summary>
''' The choices of a prompt, such as the filing statuses. Entries keep the order they are added
''' in; a code is found without regard to case.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class alteviaPickList : Implements IPickList, System.Collections.IEnumerable
    Private mItems As New List(Of alteviaCodeDescPair)

    ''' <summary>
    ''' Without a TaxTableKey the entry selects the table keyed by its own code.
    ''' </summary>
    Public Function Add(ByVal Code As String, ByVal Desc As String, Optional ByVal DefaultExAmt As Double = 0, Optional ByVal TaxTableKey As String = Nothing) As alteviaCodeDescPair
        If TaxTableKey Is Nothing Then TaxTableKey = Code
        Dim cd As New alteviaCodeDescPair(Code, Desc, DefaultExAmt, TaxTableKey)
        mItems.Add(cd)
        Return cd
    End Function

    Public Function Count() As Integer Implements IPickList.Count
        Return mItems.Count
    End Function

    ''' <summary>
    ''' Index is a position (Integer or Short) or a code (String); anything else, or a code or
    ''' position not in the list, throws.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index As Object) As alteviaCodeDescPair
        Get
            If TypeOf Index Is Integer OrElse TypeOf Index Is Short Then
                Dim i As Integer = CInt(Index)
                If i < 0 OrElse i >= mItems.Count Then Throw New Exception(My.Resources.IndexBounds)
                Return mItems(i)
            ElseIf TypeOf Index Is String Then
                Dim s As String = CStr(Index)
                For Each cd As alteviaCodeDescPair In mItems
                    If cd.Code = s Then Return cd
                Next
                Throw New Exception("Index not valid: " & s)
            End If
            Throw New Exception("Index must be either a string or an integer.")
        End Get
    End Property

    Private Function IPickList_Item(ByVal Index As Object) As ICodeDescPair Implements IPickList.Item
        Return Item(Index)
    End Function

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements IPickList.GetEnumerator, System.Collections.IEnumerable.GetEnumerator
        Return mItems.GetEnumerator
    End Function
End Class
