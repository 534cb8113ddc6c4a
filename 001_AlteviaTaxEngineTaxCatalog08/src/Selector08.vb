' Chooses the tax calculation object for the 2008 catalog. Given a tax object id and a date, it
' returns a new jurisdiction object, and for a few jurisdictions it picks between two versions
' depending on the date. A shared constructor fills two shared lists once: the catalog revisions,
' ordered newest first, and the available years. Every instance constructor hands that same
' revision list to the base class and takes entry 0 as the current revision code.
' SelectByImplementationDate decides UT, ID and MD itself and passes every other id to
' SelectByEffectivityDate, which checks authorization before building the object with the
' instance's demo flag.
Option Compare Text
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbinterfaces2

<Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.None)> _
Public NotInheritable Class Selector08
    Inherits TaxObjects.alteviaSelector

    ''' <summary>
    ''' Shared by all instances and built once by the shared constructor. Entry 0 must stay the
    ''' newest revision, because every instance constructor reads its RevisionCode as the current
    ''' revision.
    ''' </summary>
    Private Shared mCatalogRevisions As List(Of pbInterfaces2.ICatalogRevision)
    ''' <summary>
    ''' Years this catalog serves. AddRevisionNotes appends 2008, so the list holds that single year
    ''' unless a caller adds to the list returned by AvailableYears.
    ''' </summary>
    Private Shared mAvailableYears As List(Of Integer)
    Private Const mCatalogYear As Integer = 2008

    ''' <summary>
    ''' Runs once before the type is first used, so the revision list already exists when an
    ''' instance constructor indexes it.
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
    ''' Sets region and demo mode directly and calls PbInitialize instead of Init, so no LicCheck is
    ''' created on this path.
    ''' </summary>
    Sub New(ByVal Demo As Boolean, ByVal region As Integer)
        mRegion = region
        mDemo = Demo
        PbInitialize()
        ' Index 0 is 2008-C.1, the first revision AddRevisionNotes adds, because it adds them
        ' newest release first.
        mRevision = mCatalogRevisions(0).RevisionCode
        mTaxYear = mCatalogYear
        MyBase.mCatalogRevisions = mCatalogRevisions
    End Sub

    ''' <summary>
    ''' Builds the license check from the path (an empty string when the parameterless constructor
    ''' is used), runs the base Initialize, then points the base class at the shared revision list
    ''' and fixes the revision and tax year.
    ''' </summary>
    Private Sub Init(ByVal LicPath As String)
        mlic = New LicCheck(LicPath)
        mHelpFile = "TheHelpFile"
        Initialize()
        MyBase.mCatalogRevisions = mCatalogRevisions
        mRevision = mCatalogRevisions(0).RevisionCode
        mTaxYear = mCatalogYear
    End Sub

    ''' <summary>
    ''' Appends to the lists rather than replacing them. In this file it is called only from the
    ''' shared constructor, so it adds one year and four revisions.
    ''' </summary>
    Private Shared Sub AddRevisionNotes()
        If mAvailableYears Is Nothing Then
            mAvailableYears = New List(Of Integer)
        End If
        If mCatalogRevisions Is Nothing Then
            mCatalogRevisions = New List(Of pbInterfaces2.ICatalogRevision)
        End If
        mAvailableYears.Add(mCatalogYear)
        ' Revisions are added newest release first: 2008-C.1 (released 9-26-2008), then 2008-C,
        ' 2008-B and 2008-A (released 12-15-2007).
        Dim tRev As New AlteviaCatalogRevision
        With tRev
            .Note = "New top bracket for MD"
            .ImplementationDate = ChangeDate("7-1-2008")
            .EffectiveDate = ChangeDate("7-1-2008")
            .ReleaseDate = ChangeDate("9-26-2008")
            .RevisionCode = "2008-C.1"
        End With
        mCatalogRevisions.Add(tRev)

        tRev = New AlteviaCatalogRevision
        tRev = New AlteviaCatalogRevision
        With tRev
            .Note = "Various retroactive changes for ID,UT OK and AL."
            .ImplementationDate = ChangeDate("5-17-2008")
            ' The effective date 1-1-2008 comes before the 5-17-2008 implementation, so this
            ' revision applies to dates earlier than the date it was put in place.
            .EffectiveDate = ChangeDate("1-1-2008")
            .ReleaseDate = ChangeDate("5-17-2008")
            .RevisionCode = "2008-C"
        End With
        mCatalogRevisions.Add(tRev)

        tRev = New AlteviaCatalogRevision
        With tRev
            .Note = "The usual 'B' release with late arriving changes for changes for DC, MA, PR, CT, MO, KY, OK, and RI."
            .ImplementationDate = ChangeDate("1-1-2008")
            .EffectiveDate = ChangeDate("1-1-2008")
            .ReleaseDate = ChangeDate("1-18-2008")
            .RevisionCode = "2008-B"
        End With
        mCatalogRevisions.Add(tRev)
        tRev = New AlteviaCatalogRevision
        With tRev
            .Note = "New Release for 2008."
            .ImplementationDate = ChangeDate("1-1-2008")
            .EffectiveDate = ChangeDate("1-1-2008")
            .ReleaseDate = ChangeDate("12-15-2007")
            .RevisionCode = "2008-A"
        End With
        mCatalogRevisions.Add(tRev)
    End Sub

    ''' <summary>
    ''' Throws "Not Authorized" for any id that IsValid rejects, then builds a new object for the
    ''' id. An id that passes IsValid but has no Case in the second Select still throws "Invalid Tax
    ''' Object Id".
    ''' </summary>
    Public Overloads Overrides Function SelectByEffectivityDate(ByVal ObjId As pbinterfaces2.pbTaxObjId, ByVal EffDate As Date) As ITaxObject
        Select Case ObjId
            ' These empty cases let FED and NoTaxObj skip the IsValid check.
            Case pbTaxObjId.FED
            Case pbTaxObjId.NoTaxObj
            Case Else
                If IsValid(ObjId) = False Then
                    Throw New Exception("Not Authorized")
                End If
        End Select
        ' Most ids map to one fixed version whatever the date; only KY, MD and PA look at EffDate.
        Select Case ObjId
            Case pbTaxObjId.FED : Return New alteviaFed0801(mDemo)
            Case pbTaxObjId.AL : Return New alteviaAL0801(mDemo)
            Case pbTaxObjId.AK : Return New alteviaAK0801(mDemo)
            Case pbTaxObjId.AZ : Return New alteviaAZ0501(mDemo)
            Case pbTaxObjId.AR : Return New alteviaAR0301(mDemo)
            Case pbTaxObjId.CA : Return New alteviaCA0801(mDemo)
            Case pbTaxObjId.CO : Return New alteviaCO0801(mDemo)
            Case pbTaxObjId.CT : Return New alteviaCT0801(mDemo)
            Case pbTaxObjId.DE : Return New alteviaDE0301(mDemo)
            Case pbTaxObjId.DC : Return New alteviaDC0801(mDemo)
            Case pbTaxObjId.FL : Return New alteviaFL0701(mDemo)
            Case pbTaxObjId.GA : Return New alteviaGA0401(mDemo)
            Case pbTaxObjId.HI : Return New alteviaHI0801(mDemo)
            Case pbTaxObjId.ID : Return New alteviaID0801(mDemo)
            Case pbTaxObjId.IL : Return New alteviaIL0301(mDemo)
            Case pbTaxObjId.IN : Return New alteviaIN0301(mDemo)
            Case pbTaxObjId.IA : Return New alteviaIA0601(mDemo)
            Case pbTaxObjId.KS : Return New alteviaKS0801(mDemo)
            Case pbTaxObjId.KY
                ' The test is >=, so a date equal to the cutoff gets the 0802 version and any
                ' earlier date gets 0801.
                If EffDate >= ChangeDate("7-1-2008") Then
                    Return New alteviaKY0802(mDemo)
                Else
                    Return New alteviaKY0801(mDemo)
                End If
            Case pbTaxObjId.LA : Return New alteviaLA0301(mDemo)
            Case pbTaxObjId.ME : Return New alteviaME0801(mDemo)
            Case pbTaxObjId.MD
                If EffDate >= ChangeDate("7-1-2008") Then
                    Return New alteviaMD0802(mDemo)
                Else
                    Return New alteviaMD0801(mDemo)
                End If
            Case pbTaxObjId.MA : Return New alteviaMA0801(mDemo)
            Case pbTaxObjId.MI : Return New alteviaMI0801(mDemo)
            Case pbTaxObjId.MN : Return New alteviaMN0801(mDemo)
            Case pbTaxObjId.MS : Return New alteviaMS0301(mDemo)
            Case pbTaxObjId.MO : Return New alteviaMO0801(mDemo)
            Case pbTaxObjId.MT : Return New alteviaMT0501(mDemo)
            Case pbTaxObjId.NE : Return New alteviaNE0801(mDemo)
            Case pbTaxObjId.NV : Return New alteviaNV0701(mDemo)
            Case pbTaxObjId.NH : Return New alteviaNH0701(mDemo)
            Case pbTaxObjId.NJ : Return New alteviaNJ0801(mDemo)
            Case pbTaxObjId.NM : Return New alteviaNM0801(mDemo)
            Case pbTaxObjId.NY : Return New alteviaNY0601(mDemo)
            Case pbTaxObjId.NC : Return New alteviaNC0801(mDemo)
            Case pbTaxObjId.ND : Return New alteviaND0801(mDemo)
            Case pbTaxObjId.OH : Return New alteviaOH0801(mDemo)
            Case pbTaxObjId.OK : Return New alteviaOK0801(mDemo)
            Case pbTaxObjId.OR : Return New alteviaOR0801(mDemo)
            Case pbTaxObjId.PA
                If EffDate >= ChangeDate("7-1-2008") Then
                    Return New alteviaPA0802(mDemo)
                Else
                    Return New alteviaPA0801(mDemo)
                End If
            Case pbTaxObjId.PR : Return New alteviaPR0801(mDemo)
            Case pbTaxObjId.RI : Return New alteviaRI0801(mDemo)
            Case pbTaxObjId.SD : Return New alteviaSD0701(mDemo)
            Case pbTaxObjId.SC : Return New alteviaSC0301(mDemo)
            Case pbTaxObjId.TN : Return New alteviaTN0701(mDemo)
            Case pbTaxObjId.TX : Return New alteviaTX0701(mDemo)
            ' By effective date UT always gets UT0802; UT0801 is returned only by
            ' SelectByImplementationDate.
            Case pbTaxObjId.UT : Return New alteviaUT0802(mDemo)
            Case pbTaxObjId.VT : Return New alteviaVT0801(mDemo)
            Case pbTaxObjId.VA : Return New alteviaVA0801(mDemo)
            Case pbTaxObjId.WA : Return New alteviaWA0701(mDemo)
            Case pbTaxObjId.WV : Return New alteviaWV0401(mDemo)
            Case pbTaxObjId.WI : Return New alteviaWI0301(mDemo)
            Case pbTaxObjId.WY : Return New alteviaWY0701(mDemo)
            Case pbTaxObjId.NoTaxObj : Return New alteviaNoTaxObj(mDemo)
            Case Else
                Throw New Exception("Invalid Tax Object Id")
        End Select
    End Function

    ''' <summary>
    ''' UT, ID and MD choose a version by implementation date with an inclusive &lt;= cutoff, so a
    ''' date equal to the cutoff still gets the older version. These three branches return without
    ''' the IsValid check. Every other id, including KY and PA, goes to SelectByEffectivityDate with
    ''' ImpDate used as the effective date.
    ''' </summary>
    Public Overloads Overrides Function SelectByImplementationDate(ObjId As pbInterfaces2.pbTaxObjId, ImpDate As Date) As ITaxObject
        Select Case ObjId
            Case pbTaxObjId.UT
                If ImpDate <= ChangeDate("5-17-2008") Then
                    Return New alteviaUT0801(mDemo)
                Else
                    Return New alteviaUT0802(mDemo)
                End If
            Case pbTaxObjId.ID
                If ImpDate <= ChangeDate("5-17-2008") Then
                    Return New alteviaID0501(mDemo)
                Else
                    Return New alteviaID0801(mDemo)
                End If
            Case pbTaxObjId.MD
                ' At exactly 7-1-2008 this returns MD0801, while SelectByEffectivityDate returns
                ' MD0802 for the same date, because one test is <= and the other is >=.
                If ImpDate <= ChangeDate("7-1-2008") Then
                    Return New alteviaMD0801(mDemo)
                Else
                    Return New alteviaMD0802(mDemo)
                End If
            Case Else
                Return SelectByEffectivityDate(ObjId, ImpDate)
        End Select
    End Function
    ''' <summary>
    ''' Returns the shared list itself rather than a copy, so a caller's changes are seen by every
    ''' later constructor that reads entry 0.
    ''' </summary>
    Public Shared ReadOnly Property CatalogRevisions() As List(Of pbInterfaces2.ICatalogRevision)
        Get
            Return mCatalogRevisions
        End Get
    End Property
    Public Shared ReadOnly Property AvailableYears() As List(Of Integer)
        Get
            Return mAvailableYears
        End Get
    End Property
End Class
