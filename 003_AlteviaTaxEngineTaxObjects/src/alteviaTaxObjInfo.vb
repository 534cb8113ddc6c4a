Option Compare Text
Option Strict On
Option Explicit On
Imports Altevia.TaxEngine.pbInterfaces2

''' <summary>
''' A jurisdiction a selector may hand out: its abbreviation, name, licence region bits, id (the
''' pbTaxObjId value) and whether it asks for whole-dollar rounding.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class alteviaTaxObjInfo : Implements ITaxObjInfo
    Private mAbr As String
    Private mName As String
    Private mRegion As Integer
    Private mId As Integer
    Private mRoundingRequested As pbRounding
    ''' <summary>
    ''' Starts False whatever was requested and only the setter changes it. What a jurisdiction asks
    ''' for (RoundingRequested) is thus kept apart from what is in force.
    ''' </summary>
    Private mRoundingApplies As Boolean

    ''' <summary>
    ''' Rounding defaults to pbRounding.No. The constructor leaves RoundingApplies alone.
    ''' </summary>
    Public Sub New(ByVal Abr As String, ByVal Name As String, ByVal Region As Integer, ByVal Id As Integer, Optional ByVal Rounding As pbRounding = pbRounding.No)
        mAbr = Abr
        mName = Name
        mRegion = Region
        mId = Id
        mRoundingRequested = Rounding
    End Sub

    Public ReadOnly Property Abr() As String Implements ITaxObjInfo.Abr
        Get
            Return mAbr
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements ITaxObjInfo.Name
        Get
            Return mName
        End Get
    End Property

    Public ReadOnly Property Region() As Integer Implements ITaxObjInfo.Region
        Get
            Return mRegion
        End Get
    End Property

    Public ReadOnly Property Id() As Integer Implements ITaxObjInfo.Id
        Get
            Return mId
        End Get
    End Property

    Public ReadOnly Property RoundingRequested() As pbRounding Implements ITaxObjInfo.RoundingRequested
        Get
            Return mRoundingRequested
        End Get
    End Property

    Public Property RoundingApplies() As Boolean Implements ITaxObjInfo.RoundingApplies
        Get
            Return mRoundingApplies
        End Get
        Set(ByVal value As Boolean)
            mRoundingApplies = value
        End Set
    End Property
End Class

''' <summary>
''' The jurisdictions a licence allows, in the order the selector added them.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class alteviaLicObjs : Implements ILicensedTaxObjects, System.Collections.IEnumerable
    ''' <summary>
    ''' Filled once by the constructor. Count, Item and the enumerator only read it, and nothing
    ''' here adds or removes entries.
    ''' </summary>
    Private mObjs As List(Of alteviaTaxObjInfo)

    Public Sub New(ByVal Objs As Dictionary(Of Integer, alteviaTaxObjInfo))
        ' Copies the dictionary's values, in its enumeration order, into a new list, so later
        ' changes to the dictionary don't show here. Objs must not be Nothing.
        mObjs = New List(Of alteviaTaxObjInfo)(Objs.Values)
    End Sub

    Public Function Count() As Integer Implements ILicensedTaxObjects.Count
        Return mObjs.Count
    End Function

    Public ReadOnly Property Item(ByVal Index As Integer) As ITaxObjInfo Implements ILicensedTaxObjects.Item
        Get
            ' Bounds are checked here, so a bad index throws with the IndexBounds resource message
            ' and not the list's own exception.
            If Index < 0 OrElse Index >= mObjs.Count Then Throw New Exception(My.Resources.IndexBounds)
            Return mObjs(Index)
        End Get
    End Property

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements ILicensedTaxObjects.GetEnumerator, System.Collections.IEnumerable.GetEnumerator
        ' The non-generic enumerator yields the alteviaTaxObjInfo objects themselves, so callers
        ' may cast each one to ITaxObjInfo.
        Return mObjs.GetEnumerator
    End Function
End Class
