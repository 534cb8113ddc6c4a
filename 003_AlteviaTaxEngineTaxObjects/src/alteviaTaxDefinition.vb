' Describes one named tax definition: its rate type, default rate, miscellaneous amount,
' whole-dollar rounding flag, pre-tax recognizer and tax tables, plus an optional collection of
' nested definitions that forms a tree. Two Friend properties flatten that tree depth-first into
' lines of text for viewing, and RecognizePreTax forwards to the recognizer. MiscAmt is
' implemented by the public property itself, while the other ITaxDefinition members go through
' private read-only wrappers.
Option Compare Text
Option Strict On
Option Explicit On
Imports Altevia.TaxEngine.pbInterfaces2

<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class alteviaTaxDefinition : Implements ITaxDefinition

    Private mName As String
    Private mNestedDefinitions As alteviaTaxDefinitions
    Private mTaxRateType As pbTaxRateType
    ''' <summary>
    ''' Starts as an empty collection so the view properties can read it without a check, unlike
    ''' mNestedDefinitions, which stays Nothing until assigned.
    ''' </summary>
    Private mTaxTables As New alteviaTaxTables
    Private mPreTaxRec As alteviaPreTaxRecognizer
    Private mReqWholeDollarRound As Boolean = False
    Private mDeftRate As Double
    Private mMiscAmt As Double

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property
    Public Property NestedDefinitions() As alteviaTaxDefinitions
        Get
            Return mNestedDefinitions
        End Get
        Set(ByVal Value As alteviaTaxDefinitions)
            mNestedDefinitions = Value
        End Set

    End Property
    Public Property TaxRateType() As pbTaxRateType
        Get
            Return mTaxRateType
        End Get
        Set(ByVal Value As pbTaxRateType)
            mTaxRateType = Value
        End Set
    End Property
    Public Property TaxTables() As alteviaTaxTables
        Get
            Return mTaxTables
        End Get
        Set(ByVal Value As alteviaTaxTables)
            mTaxTables = Value
        End Set
    End Property
    ''' <summary>
    ''' Builds the list depth-first: this definition's name, then the lines from its own tables,
    ''' then each nested definition's full list in turn. For a definition A with one nested
    ''' definition B, the result is A, A's table lines, B, B's table lines. With no nested
    ''' collection, only the name and its own lines appear.
    ''' </summary>
    Friend ReadOnly Property ViewTaxTables() As List(Of String)
        Get
            Dim vt As New List(Of String)
            Dim pv As String = mName
            vt.Add(pv)
            vt.AddRange(mTaxTables.ViewTaxTables)
            If Not mNestedDefinitions Is Nothing Then
                For Each nd As alteviaTaxDefinition In NestedDefinitions
                    vt.AddRange(nd.ViewTaxTables)
                Next
            End If
            Return vt
        End Get
    End Property
    ''' <summary>
    ''' This is the default property, so indexing a definition with a string calls it. It follows
    ''' the same depth-first order as ViewTaxTables, but asks each table collection only for the
    ''' entry named by Index and recurses through nd(Index). Every definition's name is added
    ''' whether or not its tables yield anything.
    ''' </summary>
    Default Friend ReadOnly Property ViewTaxTable(Index As String) As List(Of String)
        Get
            Dim vt As New List(Of String)
            Dim p As String = mName
            vt.Add(p)
            vt.AddRange(mTaxTables.ViewTaxTable(Index))
            If Not mNestedDefinitions Is Nothing Then
                For Each nd As alteviaTaxDefinition In NestedDefinitions
                    vt.AddRange(nd(Index))
                Next
            End If
            Return vt
        End Get
    End Property
    Public Property PreTaxRec() As alteviaPreTaxRecognizer
        Get
            Return mPreTaxRec
        End Get
        Set(ByVal Value As alteviaPreTaxRecognizer)
            mPreTaxRec = Value
        End Set
    End Property
    Public Property ReqWholeDollarRound() As Boolean
        Get
            Return mReqWholeDollarRound
        End Get
        Set(ByVal value As Boolean)
            mReqWholeDollarRound = value
        End Set
    End Property

    ''' <summary>
    ''' Requires PreTaxRec to have been assigned; the answer comes entirely from the recognizer's
    ''' entry for preTaxType.
    ''' </summary>
    Public Function RecognizePreTax(ByVal preTaxType As pbPreTaxType) As Boolean Implements ITaxDefinition.RecognizePreTax
        Return mPreTaxRec.Item(preTaxType)
    End Function

    Public Property DeftRate() As Double
        Get
            Return mDeftRate
        End Get
        Set(ByVal value As Double)
            mDeftRate = value
        End Set
    End Property

    Public Property MiscAmt() As Double Implements pbInterfaces2.ITaxDefinition.MiscAmt
        Get
            Return mMiscAmt
        End Get
        Set(ByVal value As Double)
            mMiscAmt = value
        End Set
    End Property

    Private ReadOnly Property ITaxDefinition_NestedDefinitions() As ITaxDefinitions Implements ITaxDefinition.NestedDefinitions
        Get
            Return mNestedDefinitions
        End Get
    End Property

    Private ReadOnly Property ITaxDefinition_Name() As String Implements ITaxDefinition.Name
        Get
            Return mName
        End Get
    End Property

    Private ReadOnly Property ITaxDefinition_TaxRateType() As pbTaxRateType Implements ITaxDefinition.TaxRateType
        Get
            Return mTaxRateType
        End Get
    End Property

    Private ReadOnly Property ITaxDefinition_TaxTables() As ITaxTables Implements ITaxDefinition.TaxTables
        Get
            Return mTaxTables
        End Get
    End Property

    Private ReadOnly Property ITaxDefinition_ReqWholeDollarRound() As Boolean Implements ITaxDefinition.ReqWholeDollarRound
        Get
            Return mReqWholeDollarRound
        End Get
    End Property

    Private ReadOnly Property ITaxDefinition_DeftRate() As Double Implements ITaxDefinition.DeftRate
        Get
            Return mDeftRate
        End Get
    End Property

End Class
