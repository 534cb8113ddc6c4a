' Picks the tax-year 2009 calculation object for a federal, state or no-tax id, choosing among
' dated variants by either an effective date or an implementation date. A shared constructor
' builds, once, the list of catalog revisions and the list of years this catalog covers. Every
' instance constructor then hands that same list to the base class and takes the first entry's
' code as its current revision. SelectByImplementationDate handles the ids whose implementation
' cutoff or older variant differs, and passes every other id to SelectByEffectivityDate, which
' also does the authorization check. Each returned object is built with the instance's demo flag.
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2

''' <summary>
''' With ClassInterfaceType.None, COM clients get no generated class interface, only the interfaces
''' the class implements.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.None)> _
Public NotInheritable Class Selector09
    Inherits Altevia.TaxEngine.TaxObjects.alteviaSelector

    ''' <summary>
    ''' Revisions in the order added, so index 0 (2009-E.1) becomes every instance's revision code;
    ''' the one list object is shared by all instances and assigned to the base class field.
    ''' </summary>
    Private Shared mCatalogRevisions As List(Of ICatalogRevision)
    ''' <summary>
    ''' Tax years served by this catalog; only mCatalogYear is ever added.
    ''' </summary>
    Private Shared mAvailableYears As List(Of Integer)

    Const mCatalogYear As Integer = 2009

    ''' <summary>
    ''' The shared constructor runs before the first instance is built or a shared property is read,
    ''' so the revision list is filled before any instance constructor reads entry 0.
    ''' </summary>
    Shared Sub New()
        AddRevisionNotes()
    End Sub

    Public Sub New()
        Init("")
    End Sub

    Public Sub New(ByVal LicPath As String)
        Init(LicPath)
    End Sub

    ''' <summary>
    ''' Builds a selector without a license object: region and demo flag are set directly and
    ''' PbInitialize is called instead of Initialize, then the revision list, revision code and tax
    ''' year are set as in Init.
    ''' </summary>
    Public Sub New(ByVal Demo As Boolean, ByVal region As Integer)
        mRegion = region
        mDemo = Demo
        MyBase.PbInitialize()
        MyBase.mCatalogRevisions = mCatalogRevisions
        mRevision = mCatalogRevisions(0).RevisionCode
        mTaxYear = mCatalogYear
    End Sub

    ''' <summary>
    ''' Used by both license-path constructors; an empty path is passed to the license object as is.
    ''' The license object and help file are set before MyBase.Initialize, and the revision list,
    ''' revision code (2009-E.1) and tax year after it.
    ''' </summary>
    Private Sub Init(ByVal LicPath As String)
        mLic = New LicCheck(LicPath)
        mHelpFile = "TheHelpFile"
        MyBase.Initialize()
        MyBase.mCatalogRevisions = mCatalogRevisions
        mRevision = mCatalogRevisions(0).RevisionCode
        mTaxYear = mCatalogYear
    End Sub

    ''' <summary>
    ''' Called only from the shared constructor, so it runs once; the Nothing checks keep any
    ''' existing list, but a second call would add 2009 and all seven revisions again.
    ''' </summary>
    Private Shared Sub AddRevisionNotes()
        If mAvailableYears Is Nothing Then
            mAvailableYears = New List(Of Integer)
        End If
        If mCatalogRevisions Is Nothing Then
            mCatalogRevisions = New List(Of ICatalogRevision)
        End If

        mAvailableYears.Add(mCatalogYear)

        ' rev gets a new object before each With block, so each list entry is a separate revision
        ' rather than one object added seven times.
        Dim rev As New AlteviaCatalogRevision
        Dim caDetail As alteviaCatalogRevisionDetail
        Dim laDetail As alteviaCatalogRevisionDetail

        With rev
            .Note = "Change for CT"
            ' Date strings here are written month-day-year.
            .ImplementationDate = DateChange.ChangeDate("10-15-2009")
            .EffectiveDate = DateChange.ChangeDate("1-1-2009")
            .ReleaseDate = DateChange.ChangeDate("1-1-2009")
            .RevisionCode = "2009-E.1"
        End With
        mCatalogRevisions.Add(rev)

        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Changes for NJ and WI"
            .ImplementationDate = DateChange.ChangeDate("10-1-2009")
            .EffectiveDate = DateChange.ChangeDate("10-1-2009")
            .ReleaseDate = DateChange.ChangeDate("9-15-2009")
            .RevisionCode = "2009-E"
            ' A detail marks a single jurisdiction's later change inside a revision; its 11-1-2009
            ' date matches the CA0903 cutoff in both selector methods.
            caDetail = New alteviaCatalogRevisionDetail
            caDetail.Note = "Future change for CA"
            caDetail.ImplementationDate = DateChange.ChangeDate("11-1-2009")
            caDetail.EffectiveDate = DateChange.ChangeDate("11-1-2009")
            caDetail.Id = pbTaxObjId.CA
            .Details.Add(caDetail)
        End With
        mCatalogRevisions.Add(rev)

        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Changes for HI and ND"
            .ImplementationDate = DateChange.ChangeDate("7-1-2009")
            .EffectiveDate = DateChange.ChangeDate("7-1-2009")
            .ReleaseDate = DateChange.ChangeDate("6-23-2009")
            .RevisionCode = "2009-D.2"
        End With
        mCatalogRevisions.Add(rev)

        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Changes for AZ, CA and NY plus a retro change for CO."
            .ImplementationDate = DateChange.ChangeDate("5-1-2009")
            .EffectiveDate = DateChange.ChangeDate("5-1-2009")
            .ReleaseDate = DateChange.ChangeDate("4-23-2009")
            .RevisionCode = "2009-D"
            ' The 7-1-2009 date matches the LA0901 cutoff, which both selector methods apply since
            ' LA is resolved by effective date.
            laDetail = New alteviaCatalogRevisionDetail
            laDetail.Note = "Future change for LA."
            laDetail.ImplementationDate = DateChange.ChangeDate("7-1-2009")
            laDetail.EffectiveDate = DateChange.ChangeDate("7-1-2009")
            laDetail.Id = pbTaxObjId.LA
            .Details.Add(laDetail)
        End With
        mCatalogRevisions.Add(rev)

        rev = New AlteviaCatalogRevision
        With rev
            .Note = "New Federal Tables to be implemented no later then 4-1-2009.  Also Changes for IN and MO"
            .ImplementationDate = DateChange.ChangeDate("3-3-2009")
            .EffectiveDate = DateChange.ChangeDate("3-3-2009")
            .ReleaseDate = DateChange.ChangeDate("3-3-2009")
            .RevisionCode = "2009-C"
        End With
        mCatalogRevisions.Add(rev)

        rev = New AlteviaCatalogRevision
        With rev
            .Note = "New Release for 2009. (Note Fixes bug in CA tables plus other late changes - see revision history for details)"
            .ImplementationDate = DateChange.ChangeDate("1-1-2009")
            .EffectiveDate = DateChange.ChangeDate("1-1-2009")
            .ReleaseDate = DateChange.ChangeDate("12-27-2008")
            .RevisionCode = "2009-B"
        End With
        mCatalogRevisions.Add(rev)

        rev = New AlteviaCatalogRevision
        With rev
            .Note = "New Release for 2009. (Note this was superceeded by 2009-B and will produce the same results as 2009-B.)"
            .ImplementationDate = DateChange.ChangeDate("1-1-2009")
            .EffectiveDate = DateChange.ChangeDate("1-1-2009")
            .ReleaseDate = DateChange.ChangeDate("12-15-2008")
            .RevisionCode = "2009-A"
        End With
        mCatalogRevisions.Add(rev)
    End Sub

    ''' <summary>
    ''' Returns a new tax object for the variant in force on EffDate; every cutoff uses &gt;=, so a
    ''' date equal to a cutoff gets the newer variant.
    ''' </summary>
    Public Overrides Function SelectByEffectivityDate(ByVal ObjId As pbInterfaces2.pbTaxObjId, ByVal EffDate As Date) As pbInterfaces2.ITaxObject
        ' Fed and NoTaxObj skip the check; any other id, listed below or not, must pass IsValid or
        ' the call throws before any object is built.
        Select Case ObjId
            Case pbTaxObjId.Fed, pbTaxObjId.NoTaxObj
            Case Else
                If Not IsValid(ObjId) Then
                    Throw New Exception("Not Authorized")
                End If
        End Select
        Select Case ObjId
            ' Example: EffDate 3-2-2009 gives alteviaFed0901, 3-3-2009 gives alteviaFed0902.
            Case pbTaxObjId.Fed : If EffDate >= DateChange.ChangeDate("3-3-2009") Then Return New alteviaFed0902(mDemo) Else Return New alteviaFed0901(mDemo)
            Case pbTaxObjId.AL : Return New alteviaAL0801(mDemo)
            Case pbTaxObjId.AK : Return New alteviaAK0901(mDemo)
            Case pbTaxObjId.AZ : If EffDate >= DateChange.ChangeDate("5-1-2009") Then Return New alteviaAZ0901(mDemo) Else Return New alteviaAZ0501(mDemo)
            Case pbTaxObjId.AR : Return New alteviaAR0301(mDemo)
            Case pbTaxObjId.CA 'forthcoming change effective 11/1/2009
                ' Cutoffs are tested newest first: 12-1-2009 gives CA0903; 6-15-2009 fails 11-1
                ' and passes 5-1, giving CA0902; 4-30-2009 gives CA0901.
                If EffDate >= DateChange.ChangeDate("11-1-2009") Then Return New alteviaCA0903(mDemo)
                If EffDate >= DateChange.ChangeDate("5-1-2009") Then Return New alteviaCA0902(mDemo) Else Return New alteviaCA0901(mDemo)
            Case pbTaxObjId.CO : Return New alteviaCO0901(mDemo)
            ' CT, HI and ND have one variant by effective date; their older variants are reachable
            ' only through SelectByImplementationDate.
            Case pbTaxObjId.CT : Return New alteviaCT0902(mDemo)
            Case pbTaxObjId.DE : Return New alteviaDE0301(mDemo)
            Case pbTaxObjId.DC : Return New alteviaDC0901(mDemo)
            Case pbTaxObjId.FL : Return New alteviaFL0701(mDemo)
            Case pbTaxObjId.GA : Return New alteviaGA0401(mDemo)
            Case pbTaxObjId.HI : Return New alteviaHI0902(mDemo)
            Case pbTaxObjId.ID : Return New alteviaID0801(mDemo)
            Case pbTaxObjId.IL : Return New alteviaIL0301(mDemo)
            Case pbTaxObjId.IN : Return New alteviaIN0301(mDemo)
            Case pbTaxObjId.IA : Return New alteviaIA0601(mDemo)
            Case pbTaxObjId.KS : Return New alteviaKS0801(mDemo)
            Case pbTaxObjId.KY : Return New alteviaKY0901(mDemo)
            Case pbTaxObjId.LA : If EffDate >= DateChange.ChangeDate("7-1-2009") Then Return New alteviaLA0901(mDemo) Else Return New alteviaLA0301(mDemo)
            Case pbTaxObjId.ME : Return New alteviaME0901(mDemo)
            Case pbTaxObjId.MD : Return New alteviaMD0901(mDemo)
            Case pbTaxObjId.MA : Return New alteviaMA0801(mDemo)
            Case pbTaxObjId.MI : Return New alteviaMI0901(mDemo)
            Case pbTaxObjId.MN : Return New alteviaMN0901(mDemo)
            Case pbTaxObjId.MS : Return New alteviaMS0301(mDemo)
            Case pbTaxObjId.MO : Return New alteviaMO0901(mDemo)
            Case pbTaxObjId.MT : Return New alteviaMT0501(mDemo)
            Case pbTaxObjId.NE : Return New alteviaNE0801(mDemo)
            Case pbTaxObjId.NV : Return New alteviaNV0701(mDemo)
            Case pbTaxObjId.NH : Return New alteviaNH0701(mDemo)
            Case pbTaxObjId.NJ : If EffDate >= DateChange.ChangeDate("10-1-2009") Then Return New alteviaNJ0902(mDemo) Else Return New alteviaNJ0901(mDemo)
            Case pbTaxObjId.NM : Return New alteviaNM0901(mDemo)
            Case pbTaxObjId.NY : If EffDate >= DateChange.ChangeDate("5-1-2009") Then Return New alteviaNY0901(mDemo) Else Return New alteviaNY0601(mDemo)
            Case pbTaxObjId.NC : Return New alteviaNC0801(mDemo)
            Case pbTaxObjId.ND : Return New alteviaND0902(mDemo)
            Case pbTaxObjId.OH : Return New alteviaOH0901(mDemo)
            Case pbTaxObjId.OK : Return New alteviaOK0901(mDemo)
            Case pbTaxObjId.OR : Return New alteviaOR0901(mDemo)
            Case pbTaxObjId.PA : Return New alteviaPA0901(mDemo)
            Case pbTaxObjId.PR : Return New alteviaPR0801(mDemo)
            Case pbTaxObjId.RI : Return New alteviaRI0901(mDemo)
            Case pbTaxObjId.SD : Return New alteviaSD0701(mDemo)
            Case pbTaxObjId.SC : Return New alteviaSC0301(mDemo)
            Case pbTaxObjId.TN : Return New alteviaTN0701(mDemo)
            Case pbTaxObjId.TX : Return New alteviaTX0701(mDemo)
            Case pbTaxObjId.UT : Return New alteviaUT0802(mDemo)
            Case pbTaxObjId.VT : Return New alteviaVT0901(mDemo)
            Case pbTaxObjId.VA : Return New alteviaVA0801(mDemo)
            Case pbTaxObjId.WA : Return New alteviaWA0701(mDemo)
            Case pbTaxObjId.WV : Return New alteviaWV0401(mDemo)
            Case pbTaxObjId.WI : If EffDate >= DateChange.ChangeDate("10-1-2009") Then Return New alteviaWI0901(mDemo) Else Return New alteviaWI0301(mDemo)
            Case pbTaxObjId.WY : Return New alteviaWY0701(mDemo)
            Case pbTaxObjId.NoTaxObj : Return New alteviaNoTaxObj(mDemo)
            ' Reached only by an id not listed above that has already passed the authorization
            ' check.
            Case Else : Throw New Exception("Invalid Tax Object Id")
        End Select
    End Function

    ''' <summary>
    ''' Selects by when a change was to be put in use instead of when it took effect. Example: a Fed
    ''' date of 3-15-2009 gives Fed0902 by effective date but Fed0901 here, because the
    ''' implementation cutoff is 4-1-2009 rather than 3-3-2009.
    ''' </summary>
    Public Overrides Function SelectByImplementationDate(ByVal ObjId As pbInterfaces2.pbTaxObjId, ByVal ImpDate As Date) As pbInterfaces2.ITaxObject
        Select Case ObjId
            Case pbTaxObjId.Fed : If ImpDate >= DateChange.ChangeDate("4-1-2009") Then Return New alteviaFed0902(mDemo) Else Return New alteviaFed0901(mDemo)
            ' CO has one variant by effective date but an older one here: ImpDate 4-30-2009 gives
            ' CO0801, 5-1-2009 gives CO0901.
            Case pbTaxObjId.CO : If ImpDate >= DateChange.ChangeDate("5-1-2009") Then Return New alteviaCO0901(mDemo) Else Return New alteviaCO0801(mDemo)
            Case pbTaxObjId.AZ : If ImpDate >= DateChange.ChangeDate("5-1-2009") Then Return New alteviaAZ0901(mDemo) Else Return New alteviaAZ0501(mDemo)
            Case pbTaxObjId.CA 'forthcoming change effective 11/1/2009 
                If ImpDate >= DateChange.ChangeDate("11-1-2009") Then Return New alteviaCA0903(mDemo)
                If ImpDate >= DateChange.ChangeDate("5-1-2009") Then Return New alteviaCA0902(mDemo) Else Return New alteviaCA0901(mDemo)
            ' The 10-15-2009 cutoff equals the implementation date of revision 2009-E.1, while by
            ' effective date CT0902 applies all year.
            Case pbTaxObjId.CT : If ImpDate >= DateChange.ChangeDate("10-15-2009") Then Return New alteviaCT0902(mDemo) Else Return New alteviaCT0901(mDemo)
            Case pbTaxObjId.NY : If ImpDate >= DateChange.ChangeDate("5-1-2009") Then Return New alteviaNY0901(mDemo) Else Return New alteviaNY0601(mDemo)
            Case pbTaxObjId.NJ : If ImpDate >= DateChange.ChangeDate("10-1-2009") Then Return New alteviaNJ0902(mDemo) Else Return New alteviaNJ0901(mDemo)
            Case pbTaxObjId.WI : If ImpDate >= DateChange.ChangeDate("10-1-2009") Then Return New alteviaWI0901(mDemo) Else Return New alteviaWI0301(mDemo)
            ' HI and ND switch at 7-1-2009 here, matching revision 2009-D.2, but always return
            ' their 0902 variant by effective date.
            Case pbTaxObjId.HI : If ImpDate >= DateChange.ChangeDate("7-1-2009") Then Return New alteviaHI0902(mDemo) Else Return New alteviaHI0901(mDemo)
            Case pbTaxObjId.ND : If ImpDate >= DateChange.ChangeDate("7-1-2009") Then Return New alteviaND0902(mDemo) Else Return New alteviaND0901(mDemo)
            ' Every other id is resolved by effective date with ImpDate passed as that date, so it
            ' also goes through the authorization check there.
            Case Else : Return SelectByEffectivityDate(ObjId, ImpDate)
        End Select
    End Function

    ''' <summary>
    ''' Returns the shared list itself, not a copy, so a caller that changes it changes what every
    ''' Selector09 sees.
    ''' </summary>
    Public Shared ReadOnly Property AvailableYears() As List(Of Integer)
        Get
            Return mAvailableYears
        End Get
    End Property

    ''' <summary>
    ''' Also the live shared list: the same object each instance assigns to its base class, so edits
    ''' here reach those instances too.
    ''' </summary>
    Public Shared ReadOnly Property CatalogRevisions() As List(Of pbInterfaces2.ICatalogRevision)
        Get
            Return mCatalogRevisions
        End Get
    End Property

End Class
