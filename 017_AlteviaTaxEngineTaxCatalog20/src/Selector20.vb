' Selects the 2020 tax-calculation object for the federal level, a state or a territory, and picks
' an older or newer rule set by date for some of them. The shared constructor builds the revision
' list once, newest first. Each instance constructor gives that list to the base class and sets
' the current revision to its first entry. SelectByEffectivityDate checks authorization for every
' id except Fed and NoTaxObj, then maps the id to a new tax object built with the demo flag.
' SelectByImplementationDate handles the ids whose object depends on a revision's implementation
' date and passes any case it does not return on to SelectByEffectivityDate, using the
' implementation date as the effectivity date.
Option Explicit On

Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2
Imports System.Runtime.InteropServices

''' <summary>
''' With ClassInterfaceType.None no class interface is generated for COM, so COM clients reach the
''' object only through the interfaces it implements.
''' </summary>
<ClassInterface(ClassInterfaceType.None)> _
Public NotInheritable Class Selector20
    Inherits alteviaSelector
    ''' <summary>
    ''' Shared by all instances and filled once by AddRevisionNotes from newest revision to oldest,
    ''' so index 0 holds "2020-Y"; the constructors hand this same list to the base class.
    ''' </summary>
    Shared mCatalogRevisions As List(Of ICatalogRevision)
    ''' <summary>
    ''' Holds only the catalog year, added once by AddRevisionNotes.
    ''' </summary>
    Shared mAvailableYears As List(Of Integer)

    ''' <summary>
    ''' Every revision date, every date cut-off in both selection methods and mTaxYear derive from
    ''' this year, so changing it shifts all of them together.
    ''' </summary>
    Const mCatalogYear As Integer = 2020

    ''' <summary>
    ''' Runs once before the class is first used, so both lists are filled before any instance
    ''' constructor reads mCatalogRevisions(0).
    ''' </summary>
    Shared Sub New()
        AddRevisionNotes()
    End Sub
    Public Sub New()
        Init("")
    End Sub

    Sub New(ByVal LicPath As String)
        Init(LicPath)
    End Sub
    ''' <summary>
    ''' Sets the region and demo flag and calls MyBase.PbInitialize. Unlike Init, it creates no
    ''' LicCheck and sets no help file. It then records the newest revision code and the catalog
    ''' year, as Init does.
    ''' </summary>
    Sub New(ByVal Demo As Boolean, ByVal region As Integer)
        mRegion = region
        mDemo = Demo
        MyBase.PbInitialize()
        mRevision = mCatalogRevisions(0).RevisionCode
        MyBase.mCatalogRevisions = Selector20.mCatalogRevisions

        mTaxYear = mCatalogYear
    End Sub
    Private Overloads Sub Init(ByVal LicPath As String)
        ' Builds the license check from the given path before the base initialization runs; the
        ' parameterless constructor passes an empty path.
        mLic = New LicCheck(LicPath)

        mHelpFile = "TheHelpFile"
        MyBase.Initialize()

        MyBase.mCatalogRevisions = Selector20.mCatalogRevisions
        ' Index 0 is the first revision added in AddRevisionNotes, "2020-Y", so a new selector
        ' starts at the newest revision.
        mRevision = mCatalogRevisions(0).RevisionCode
        mTaxYear = mCatalogYear
    End Sub

    ''' <summary>
    ''' Adds the revisions newest first by implementation date: 2020-Y on 31 Dec, 2020-X on 30 Dec,
    ''' then 2020-C down to 2020-A.1 on 1 Jan. The constructors take entry 0 as the current
    ''' revision, so a newer revision must be inserted at the top.
    ''' </summary>
    Private Shared Sub AddRevisionNotes()
        If mAvailableYears Is Nothing Then mAvailableYears = New List(Of Integer)

        If mCatalogRevisions Is Nothing Then mCatalogRevisions = New List(Of ICatalogRevision)
        mAvailableYears.Add(mCatalogYear)


        ' The Y and X revisions share the same effective and release date and differ only by one
        ' day of implementation date; SelectByImplementationDate tells them apart by that day for
        ' Fed and Colorado, and uses the X day for North Dakota.
        Dim Rev As New AlteviaCatalogRevision
        With Rev
            .Note = "Old W-4 rules with new rules for CO."
            .ImplementationDate = New Date(mCatalogYear, 12, 31)
            .EffectiveDate = New Date(2021, 1, 1)
            .ReleaseDate = New Date(2021, 1, 1)
            .RevisionCode = "2020-Y"
        End With
        mCatalogRevisions.Add(Rev)
        Rev = New AlteviaCatalogRevision
        With Rev
            .Note = "Old W-4 rules for Fed and both CO and ND"
            .ImplementationDate = New Date(mCatalogYear, 12, 30)
            .EffectiveDate = New Date(2021, 1, 1)
            .ReleaseDate = New Date(2021, 1, 1)
            .RevisionCode = "2020-X"
        End With
        mCatalogRevisions.Add(Rev)
        Rev = New AlteviaCatalogRevision
        With Rev
            .Note = "Idaho adds NRA rule, NJ increases rate for wages > 1,000.000, Now has rules for old and new W-4 (use the X revision for the old)"
            .ImplementationDate = New Date(mCatalogYear, 7, 31)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 7, 31)
            .RevisionCode = "2020-C"
        End With
        mCatalogRevisions.Add(Rev)
        Rev = New AlteviaCatalogRevision
        With Rev
            .Note = "Updates for New Mexico, W/H tables, new HofH, and eliminates exemptions, AR supplemental rate to 6.9%."
            .ImplementationDate = New Date(mCatalogYear, 5, 22)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 5, 22)
            .RevisionCode = "2020-B.6"
        End With
        mCatalogRevisions.Add(Rev)
        Rev = New AlteviaCatalogRevision
        With Rev
            .Note = "Replaces B.4 with correct withholding tables for AR"
            .ImplementationDate = New Date(mCatalogYear, 3, 1)
            .EffectiveDate = New Date(mCatalogYear, 3, 1)
            .ReleaseDate = New Date(mCatalogYear, 3, 11)
            .RevisionCode = "2020-B.5"
        End With
        mCatalogRevisions.Add(Rev)
        Rev = New AlteviaCatalogRevision
        With Rev
            .Note = "Updates for MD"
            .ImplementationDate = New Date(mCatalogYear, 2, 4)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 2, 4)
            .RevisionCode = "2020-B.3"
        End With
        mCatalogRevisions.Add(Rev)
        Rev = New AlteviaCatalogRevision with {.Note = "Updates for CO including the 2020-Y", .ImplementationDate = New Date(mCatalogYear, 1, 31), .EffectiveDate = New Date(mCatalogYear,1,1), .ReleaseDate = New Date(mCatalogYear, 1, 31), .RevisionCode = "2020-B.2"}
        mCatalogRevisions.Add(Rev)
        Rev = New AlteviaCatalogRevision with {.Note = "Updates for MN", .ImplementationDate = New Date(mCatalogYear, 1, 28), .EffectiveDate = New Date(mCatalogYear,1,1), .ReleaseDate = New Date(mCatalogYear, 1, 28), .RevisionCode = "2020-B.1"}
        mCatalogRevisions.Add(Rev)
        Rev = New AlteviaCatalogRevision with {.Note = "Updates for MA, MS and NC", .ImplementationDate = New Date(mCatalogYear, 1, 18), .EffectiveDate = New Date(mCatalogYear,1,1), .ReleaseDate = New Date(mCatalogYear, 1, 18), .RevisionCode = "2020-B"}
        mCatalogRevisions.Add(Rev)
        Rev = New AlteviaCatalogRevision With {.Note = "Updates for MI, MN, NY, VT", .ImplementationDate = New Date(mCatalogYear, 1, 1), .EffectiveDate = New Date(mCatalogYear, 1, 1), .ReleaseDate = New Date(mCatalogYear, 1, 3), .RevisionCode = "2020-A.2"}
        mCatalogRevisions.Add(Rev)
        Rev = New AlteviaCatalogRevision with {.Note = "New Release for 2020; See Help|Revision History for details.", .ImplementationDate = New Date(mCatalogYear, 1, 1), .EffectiveDate = New Date(mCatalogYear, 1, 1), .ReleaseDate = New Date(2019, 12, 18), .RevisionCode = "2020-A.1"}
        mCatalogRevisions.Add(Rev)
    End Sub

    ''' <summary>
    ''' Builds a new tax object for ObjId. EffDate changes the result only for Arkansas and Idaho;
    ''' every other id gets the same class whatever the date.
    ''' </summary>
    Overrides Function SelectByEffectivityDate(ByVal ObjId As pbTaxObjId, EffDate As Date) As ITaxObject
        ' This Select only checks authorization. Fed and NoTaxObj skip IsValid, and any other id
        ' throws "Not Authorized" when IsValid returns False, so an id missing from the list below
        ' reaches "Invalid Tax Object Id" only if IsValid accepts it.
        Select Case ObjId
            Case pbTaxObjId.Fed, pbTaxObjId.NoTaxObj
            Case Else
                If Not IsValid(ObjId) Then Throw New Exception("Not Authorized")
        End Select
        Select Case ObjId
            Case  pbTaxObjId.Fed
                Return New alteviaFed2001(mDemo)
            Case pbTaxObjId.Alabama
                Return New alteviaAL1901(mDemo)
            Case pbTaxObjId.Alaska
                Return New alteviaAK2001(mDemo)
            Case pbTaxObjId.Arizona
                Return New alteviaAZ1501(mDemo)
            Case pbTaxObjId.Arkansas
                ' Decided by EffDate. Before 1 Mar 2020 it gives
                ' AR1502, from that day AR2001. March 1 is the 2020-B.5 effective date.
                If EffDate.Date < New Date(mCatalogYear,3,1) Then Return New alteviaAR1502(mDemo) Else Return New alteviaAR2001(mDemo)
            Case pbTaxObjId.California
                Return New alteviaCA2001(mDemo)
            Case pbTaxObjId.Colorado
                Return New alteviaCO2001(mDemo)
            Case pbTaxObjId.Connecticut
                Return New alteviaCT1801(mDemo)
            Case pbTaxObjId.Delaware
                Return New alteviaDE1401(mDemo)
            Case pbTaxObjId.DistrictOfColumbia
                Return New alteviaDC2001(mDemo)
            Case pbTaxObjId.Florida
                Return New alteviaFL0701(mDemo)
            Case pbTaxObjId.Georgia
                Return New alteviaGA1901(mDemo)
            Case pbTaxObjId.Hawaii
                Return New alteviaHI2001(mDemo)
            Case pbTaxObjId.Idaho
                ' Also decided by EffDate. Before 1 Oct 2020 it gives ID1901, from then
                ' ID2001.
                If EffDate.Date < New Date(mCatalogYear, 10, 1) Then Return New alteviaID1901(mDemo) Else Return New alteviaID2001(mDemo)
            Case pbTaxObjId.Indiana
                Return New alteviaIN1901(mDemo)
            Case pbTaxObjId.Illinois
                Return New alteviaIL2001(mDemo)
            Case pbTaxObjId.Iowa
                Return New alteviaIA2001(mDemo)
            Case pbTaxObjId.Kansas
                Return New alteviaKS1701(mDemo)
            Case pbTaxObjId.Kentucky
                Return New alteviaKY2001(mDemo)
            Case pbTaxObjId.Louisiana
                Return New alteviaLA1801(mDemo)
            Case pbTaxObjId.Maine
                Return New alteviaME2001(mDemo)
            Case pbTaxObjId.Maryland
                Return New alteviaMD2002(mDemo)
            Case pbTaxObjId.Massachusetts
                Return New alteviaMA2001(mDemo)
            Case pbTaxObjId.Michigan
                Return New alteviaMI2001(mDemo)
            Case pbTaxObjId.Minnesota
                Return New alteviaMN2001(mDemo)
            Case pbTaxObjId.Mississippi
                Return New alteviaMS2001(mDemo)
            Case pbTaxObjId.Missouri
                Return New alteviaMO1901(mDemo)
            Case pbTaxObjId.Montana
                Return New alteviaMT1901(mDemo)
            Case pbTaxObjId.Nebraska
                Return New alteviaNE1701(mDemo)
            Case pbTaxObjId.Nevada
                Return New alteviaNV0701(mDemo)
            Case pbTaxObjId.NewHampshire
                Return New alteviaNH0701(mDemo)
            Case pbTaxObjId.NewJersey
                Return New alteviaNJ2002(mDemo)
            Case pbTaxObjId.NewMexico
                Return New alteviaNM2001(mDemo)
            Case pbTaxObjId.NewYork
                Return New alteviaNY2002(mDemo)
            Case pbTaxObjId.NorthCarolina
                Return New alteviaNC1902(mDemo)
            Case pbTaxObjId.NorthDakota
                Return New alteviaND2001(mDemo)
            Case pbTaxObjId.Ohio
                Return New alteviaOH2001(mDemo)
            Case pbTaxObjId.Oklahoma
                Return New alteviaOK1801(mDemo)
            Case pbTaxObjId.Oregon
                Return New alteviaOR2001(mDemo)
            Case pbTaxObjId.Pennsylvania
                Return New alteviaPA1802(mDemo)
            Case pbTaxObjId.PuertoRico
                Return New alteviaPR1501(mDemo)
            Case pbTaxObjId.RhodeIsland
                Return New alteviaRI2001(mDemo)
            Case pbTaxObjId.SouthDakota
                Return New alteviaSD0701(mDemo)
            Case pbTaxObjId.SouthCarolina
                Return New alteviaSC2001(mDemo)
            Case pbTaxObjId.Tennessee
                Return New alteviaTN0701(mDemo)
            Case pbTaxObjId.Texas
                Return New alteviaTX0701(mDemo)
            Case pbTaxObjId.Utah
                Return New alteviaUT1801(mDemo)
            Case pbTaxObjId.Vermont
                Return New alteviaVT2001(mDemo)
            Case pbTaxObjId.Virginia
                Return New alteviaVA1901(mDemo)
            Case pbTaxObjId.Washington
                Return New alteviaWA2001(mDemo)
            Case pbTaxObjId.WestVirginia
                Return New alteviaWV1601(mDemo)
            Case pbTaxObjId.Wisconsin
                Return New alteviaWI1501(mDemo)
            Case pbTaxObjId.Wyoming
                Return New alteviaWY0701(mDemo)
            Case pbTaxObjId.NoTaxObj
                Return New alteviaNoTaxObj(mDemo)
            Case Else
                Throw New Exception("Invalid Tax Object Id")
        End Select
    End Function
    Overrides Function SelectByImplementationDate(ByVal ObjId As pbTaxObjId, ImpDate As Date) As ITaxObject
        ' Truncating to the date lets the exact-day tests below match any time of day; for
        ' example, 31 Dec 2020 at 15:00 becomes 31 Dec 2020 and hits the Colorado 2020-Y test.
        ImpDate = ImpDate.Date
        Select Case ObjId
            Case  pbTaxObjId.Fed
                ' An ImpDate on or after 30 Dec, the X and Y implementation dates, gives Fed2009;
                ' an earlier date falls through and gets Fed2001.
                If ImpDate >= New Date(mCatalogYear,12,30) Then Return New alteviaFed2009(mDemo)
            Case  pbTaxObjId.Colorado
                ' Only exactly 30 Dec (2020-X) gives CO1901 and exactly 31 Dec (2020-Y) gives
                ' CO2001; any other date falls through and also gets CO2001.
                If  ImpDate = new date(mCatalogYear,12,30) Then Return New alteviaCO1901(mDemo)
                If  ImpDate = new date(mCatalogYear,12,31) Then Return New alteviaCO2001(mDemo)
            Case pbTaxObjId.NorthDakota
                ' North Dakota returns on every path without calling SelectByEffectivityDate: 30
                ' Dec gives ND2009 and any other date gives ND2001.
                if ImpDate = New Date(mCatalogYear, 12, 30) Then Return New alteviaND2009(mDemo)
                Return New alteviaND2001(mDemo)
            Case pbTaxObjId.Maryland
                ' Dates before 4 Feb, the 2020-B.3 implementation date, give MD2001; from 4 Feb
                ' the fall-through gives MD2002.
                If ImpDate < New Date(mCatalogYear, 2, 4) Then Return New alteviaMD2001(mDemo)
            Case pbTaxObjId.NewMexico
                ' A date before 20 May gives NM1801; 20 May or later falls through to NM2001,
                ' including 22 May, the 2020-B.6 implementation date.
                If Impdate < New Date(mCatalogYear,5,20) Then Return New alteviaNM1801(mDemo)
            Case pbTaxObjId.Idaho
                ' Idaho always gets ID2001 here whatever the date, unlike the effectivity-date rule
                ' in SelectByEffectivityDate.
                Return New alteviaID2001(mDemo)
            Case pbTaxObjId.NewYork
                ' New York, Vermont and Michigan share the 3 Jan cut-off, the 2020-A.2 release
                ' date: 2 Jan gives NY2001, while 3 Jan falls through to NY2002.
                If ImpDate < New Date(mCatalogYear, 1, 3) Then Return New alteviaNY2001(mDemo)
            Case pbTaxObjId.Vermont
                If ImpDate < New Date(mCatalogYear, 1, 3) Then Return New alteviaVT1901(mDemo)
            Case pbTaxObjId.Michigan
                If ImpDate < New Date(mCatalogYear, 1, 3) Then Return New alteviaMI1901(mDemo)
            Case pbTaxObjId.Mississippi
                ' A date before 11 Jan gives MS1901; from 11 Jan the fall-through gives MS2001.
                If ImpDate < New Date(mCatalogYear,1,11) Then Return New alteviaMS1901(mDemo)

        End Select
        ' The implementation date becomes the effectivity date here, so the authorization check
        ' and the Arkansas cut-off apply to it; for example, Arkansas with ImpDate 1 Feb 2020 gets
        ' AR1502.
        Return SelectByEffectivityDate(ObjId, ImpDate)
    End Function

    ''' <summary>
    ''' Returns the shared list itself, not a copy, so anything a caller adds is seen by every other
    ''' caller.
    ''' </summary>
    Public Shared ReadOnly Property AvailableYears() As List(Of Integer)
        Get
            Return mAvailableYears
        End Get
    End Property

    ''' <summary>
    ''' Returns the same list object the constructors assign to the base class, so changes made
    ''' through this property also show up in the base class's revision list.
    ''' </summary>
    Public Shared ReadOnly Property CatalogRevisions() As List(Of ICatalogRevision)
        Get
            Return mCatalogRevisions
        End Get
    End Property

End Class
