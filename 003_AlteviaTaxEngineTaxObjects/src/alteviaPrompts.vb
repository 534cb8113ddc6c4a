Option Compare Text
Option Strict On
Option Explicit On
Imports Altevia.TaxEngine.pbInterfaces2

<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class alteviaPrompts : Implements IPrompts, System.Collections.IEnumerable
    ''' <summary>
    ''' Prompts are kept in the order they were added, so a prompt's MyIndex matches its list
    ''' position while additions happen only through Add.
    ''' </summary>
    Private mPrompts As List(Of alteviaPrompt)
    Public Sub New()
        mPrompts = New List(Of alteviaPrompt)
    End Sub

    Public Function Count() As Integer Implements IPrompts.Count
        Return mPrompts.Count
    End Function

    ''' <summary>
    ''' Yields prompts in insertion order; adding a prompt while enumerating makes the List
    ''' enumerator throw on its next step.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator, IPrompts.GetEnumerator
        Return mPrompts.GetEnumerator
    End Function

    ''' <summary>
    ''' MyIndex gets the position the prompt takes, so Item(p.MyIndex) returns p. Adding one prompt
    ''' twice leaves it holding the later position.
    ''' </summary>
    Public Function Add(ByVal Prompt As alteviaPrompt) As alteviaPrompt
        Prompt.MyIndex = mPrompts.Count
        mPrompts.Add(Prompt)
        Return Prompt
    End Function

    Public Function Add(ByVal Desc As String) As alteviaPrompt
        Dim pt As New alteviaPrompt
        pt.Desc = Desc
        ' MyIndex is read from Count before the append, so the first prompt gets 0 and the third
        ' gets 2.
        pt.MyIndex = mPrompts.Count
        mPrompts.Add(pt)
        Return pt
    End Function

    Default Public ReadOnly Property Item(ByVal Index As Integer) As alteviaPrompt
        Get
            If Not mPrompts Is Nothing Then
                If Index >= 0 AndAlso Index < mPrompts.Count Then
                    Return mPrompts(Index)
                End If
            End If
            ' Out-of-range indexes throw rather than return Nothing, e.g. Item(3) on three prompts.
            Throw New System.Exception(My.Resources.IndexBounds)
        End Get
    End Property

    ''' <summary>
    ''' COM and interface callers reach the same bounds check and exception as the default Item,
    ''' with the result typed as IPrompt.
    ''' </summary>
    Private ReadOnly Property IPrompts_Item(ByVal Index As Integer) As IPrompt Implements IPrompts.Item
        Get
            Return Item(Index)
        End Get
    End Property

End Class
