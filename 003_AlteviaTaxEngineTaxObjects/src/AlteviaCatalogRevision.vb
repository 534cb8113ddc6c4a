Option Compare Text
Option Strict On
Option Explicit On
Imports Altevia.TaxEngine.pbInterfaces2

''' <summary>
''' One release of a catalog, as a selector lists it, with the jurisdiction changes it announces.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class AlteviaCatalogRevision : Implements ICatalogRevision
    ''' <summary>
    ''' Holds the details of this revision; both Details views read this one list.
    ''' </summary>
    Private mDetails As New List(Of ICatalogRevisionDetail)

    Public Property ReleaseDate() As Date Implements ICatalogRevision.ReleaseDate
    Public Property RevisionCode() As String Implements ICatalogRevision.RevisionCode
    Public Property Note() As String Implements ICatalogRevision.Note
    Public Property ImplementationDate() As Date Implements ICatalogRevision.ImplementationDate
    Public Property EffectiveDate() As Date Implements ICatalogRevision.EffectiveDate

    ''' <summary>
    ''' Returns the live list rather than a copy, so details added through it show up in every later
    ''' read of the interface Details.
    ''' </summary>
    Public ReadOnly Property Details() As List(Of ICatalogRevisionDetail)
        Get
            Return mDetails
        End Get
    End Property

    ''' <summary>
    ''' The interface gets a fresh array from ToArray on each read. Later additions to mDetails
    ''' don't reach an array already handed out, and writes to that array don't reach the list. With
    ''' no details, the array has length zero.
    ''' </summary>
    Private ReadOnly Property ICatalogRevision_Details() As ICatalogRevisionDetail() Implements ICatalogRevision.Details
        Get
            Return mDetails.ToArray
        End Get
    End Property
End Class

''' <summary>
''' A change to one jurisdiction that a revision announces.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class alteviaCatalogRevisionDetail : Implements ICatalogRevisionDetail
    Public Property Note() As String Implements ICatalogRevisionDetail.Note
    Public Property ImplementationDate() As Date Implements ICatalogRevisionDetail.ImplementationDate
    Public Property EffectiveDate() As Date Implements ICatalogRevisionDetail.EffectiveDate
    ''' <summary>
    ''' Ties the detail to one jurisdiction by its pbTaxObjId value.
    ''' </summary>
    Public Property Id() As pbTaxObjId Implements ICatalogRevisionDetail.Id
End Class
