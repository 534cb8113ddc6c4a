' Picks the tax object for one jurisdiction in the 2022 catalog, either by effective date or by
' the implementation date of a catalog revision, and publishes the revision history that those
' date boundaries follow. A shared constructor builds a single revision list and year list for the
' type. Every instance constructor hands that same list to the base selector and starts on its
' first entry. SelectByImplementationDate settles a few ids whose choice depends on which revision
' is implemented and passes all other cases on to SelectByEffectivityDate. SelectByEffectivityDate
' rejects ids that fail IsValid and maps each id to a new tax object built with the instance's
' mDemo flag.
Imports System.Runtime.InteropServices
Imports Altevia.TaxEngine.pbInterfaces2
Imports pb = Altevia.TaxEngine.pbInterfaces2
''' <summary>
''' With ClassInterfaceType.None, COM generates no class interface, so COM clients reach this class
''' only through the interfaces it implements.
''' </summary>
<ClassInterface(ClassInterfaceType.None)>
Public NotInheritable Class Selector22
    Inherits Altevia.TaxEngine.TaxObjects.alteviaSelector
    ''' <summary>
    ''' Shared by all instances and filled once by AddRevisionNotes, ordered by implementation date
    ''' with the latest first, so index 0 is the current revision "2022-Y".
    ''' </summary>
    Private Shared mCatalogRevisions As List(Of ICatalogRevision)
    ''' <summary>
    ''' After the shared constructor this holds a single entry, the catalog year.
    ''' </summary>
    Private Shared mAvailableYears As List(Of Integer)
    Private Const mCatalogYear As Integer = 2022
    ''' <summary>
    ''' Runs once before the first instance is created or a shared property is read, so both lists
    ''' are filled before any constructor reads item 0 or a caller reads the properties.
    ''' </summary>
    Shared Sub New()
        AddRevisionNotes()
    End Sub
    ''' <summary>
    ''' Init's optional path defaults to an empty string, so LicCheck receives an empty path here.
    ''' </summary>
    Public Sub New()
        Init()
    End Sub
    Public Sub New(LicPath As String)
        Init(LicPath)
    End Sub
    ''' <summary>
    ''' Sets the region and demo flag itself and calls PbInitialize instead of Init, so no LicCheck
    ''' or help file is set up on this path. The revision, revision list and tax year end up the
    ''' same as with Init.
    ''' </summary>
    Public Sub New(Demo As Boolean, region As Integer)
        mRegion = region
        mDemo = Demo
        PbInitialize()
        ' Item 0 is "2022-Y", the revision with the latest implementation date, so a new selector
        ' starts at the newest revision.
        mRevision = mCatalogRevisions(0).RevisionCode
        MyBase.mCatalogRevisions = mCatalogRevisions
        mTaxYear = mCatalogYear
    End Sub

    ''' <summary>
    ''' The revision list, current revision and tax year are assigned only after MyBase.Initialize
    ''' returns.
    ''' </summary>
    Private Sub Init(Optional LicPath As String = "")
        mLic = New LicCheck(LicPath)
        mHelpFile = "TheHelpFile"
        MyBase.Initialize()
        MyBase.mCatalogRevisions = mCatalogRevisions
        mRevision = mCatalogRevisions(0).RevisionCode
        mTaxYear = mCatalogYear
    End Sub

    ''' <summary>
    ''' Adds the revisions in descending implementation date, from Dec 31 ("2022-Y") back to Jan 1
    ''' ("2022-A"), twelve in all. Keep that order when inserting a revision, because the
    ''' constructors treat item 0 as current. The lists are created only if still Nothing.
    ''' </summary>
    Private Shared Sub AddRevisionNotes()
        If mAvailableYears Is Nothing Then
            mAvailableYears = New List(Of Integer)
        End If
        If mCatalogRevisions Is Nothing Then mCatalogRevisions = New List(Of ICatalogRevision)
        mAvailableYears.Add(mCatalogYear)

        Dim rev As TaxObjects.AlteviaCatalogRevision

        ' Each code is the year joined with a suffix, so 2022 & "-Y" gives "2022-Y". The Y and X
        ' entries are implemented inside the catalog year but carry effective and release dates of
        ' Jan 1 of the next year.
        rev = New TaxObjects.AlteviaCatalogRevision
        With rev
            .Note = "Old W-4 rules with new rules for CO."
            .ImplementationDate = New Date(mCatalogYear, 12, 31)
            .EffectiveDate = New Date(2023, 1, 1)
            .ReleaseDate = New Date(2023, 1, 1)
            .RevisionCode = mCatalogYear & "-Y"
        End With
        mCatalogRevisions.Add(DirectCast(rev, ICatalogRevision))
        ' Dec 30 is the exact implementation date that selects alteviaCO1901 and alteviaND2209 in
        ' SelectByImplementationDate.
        rev = New TaxObjects.AlteviaCatalogRevision
        With rev
            .Note = "Old W-4 rules for Fed and both CO and ND"
            .ImplementationDate = New Date(mCatalogYear, 12, 30)
            .EffectiveDate = New Date(2023, 1, 1)
            .ReleaseDate = New Date(2023, 1, 1)
            .RevisionCode = mCatalogYear & "-X"
        End With
        mCatalogRevisions.Add(DirectCast(rev, ICatalogRevision))

        ' The Jul 1 effective date is the point where SelectByEffectivityDate switches
        ' Pennsylvania from alteviaPA2201 to alteviaPA2202.
        rev = New TaxObjects.AlteviaCatalogRevision
        With rev
            .Note = "Updates Philadelphia city rates, fixes AL std emption formula and changes GA default supplemental rate to 5.75%. It also adds the new Indiana Adopted Child allowance as well as updating several county rates."
            .ImplementationDate = New Date(mCatalogYear, 10, 31)
            .EffectiveDate = New Date(mCatalogYear, 7, 1)
            .ReleaseDate = New Date(mCatalogYear, 10, 31)
            .RevisionCode = mCatalogYear & "-D.4"
        End With
        mCatalogRevisions.Add(DirectCast(rev, ICatalogRevision))
        rev = New TaxObjects.AlteviaCatalogRevision
        With rev
            .Note = "Virginia std. exemption from $4,500 to $8,000."
            .ImplementationDate = New Date(mCatalogYear, 10, 6)
            .EffectiveDate = New Date(mCatalogYear, 10, 1)
            .ReleaseDate = New Date(mCatalogYear, 10, 6)
            .RevisionCode = mCatalogYear & "-D.3"
        End With
        mCatalogRevisions.Add(DirectCast(rev, ICatalogRevision))
        ' The Oct 1 effective date is the Arkansas split in SelectByEffectivityDate. Sep 30 gives
        ' alteviaAR2201 and Oct 1 gives alteviaAR2202.
        rev = New TaxObjects.AlteviaCatalogRevision
        With rev
            .Note = "Arkansas new w/h tables."
            .ImplementationDate = New Date(mCatalogYear, 10, 1)
            .EffectiveDate = New Date(mCatalogYear, 10, 1)
            .ReleaseDate = New Date(mCatalogYear, 9, 15)
            .RevisionCode = mCatalogYear & "-D.2"
        End With
        mCatalogRevisions.Add(DirectCast(rev, ICatalogRevision))
        ' Its Sep 21 implementation date is the last day that still gives alteviaID2101 in
        ' SelectByImplementationDate.
        rev = New TaxObjects.AlteviaCatalogRevision
        With rev
            .Note = "Withholding changes for Idaho"
            .ImplementationDate = New Date(mCatalogYear, 9, 21)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 9, 21)
            .RevisionCode = mCatalogYear & "-D.1"
        End With
        mCatalogRevisions.Add(DirectCast(rev, ICatalogRevision))
        ' The May 1 effective date splits both Alabama and Utah by effective date. The Sep 15
        ' implementation date is the Utah cut-off by implementation date.
        rev = New TaxObjects.AlteviaCatalogRevision
        With rev
            .Note = "Withholding changes for Alabama and Utah"
            .ImplementationDate = New Date(mCatalogYear, 9, 15)
            .EffectiveDate = New Date(mCatalogYear, 5, 1)
            .ReleaseDate = New Date(mCatalogYear, 9, 15)
            .RevisionCode = mCatalogYear & "-D"
        End With
        mCatalogRevisions.Add(DirectCast(rev, ICatalogRevision))
        rev = New TaxObjects.AlteviaCatalogRevision
        With rev
            .Note = "Corrects LA W/H Table and old W-4 401(k) max limit."
            .ImplementationDate = New Date(mCatalogYear, 3, 31)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 3, 31)
            .RevisionCode = mCatalogYear & "-C.2"
        End With
        mCatalogRevisions.Add(DirectCast(rev, ICatalogRevision))
        rev = New TaxObjects.AlteviaCatalogRevision
        With rev
            .Note = "Corrects Arkansas W/H Table."
            .ImplementationDate = New Date(mCatalogYear, 2, 9)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 2, 9)
            .RevisionCode = mCatalogYear & "-C.1"
        End With
        mCatalogRevisions.Add(DirectCast(rev, ICatalogRevision))
        rev = New TaxObjects.AlteviaCatalogRevision
        With rev
            .Note = "Updates for Iowa, Arkansas and Federal old W-4 tables."
            .ImplementationDate = New Date(mCatalogYear, 1, 26)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 1, 26)
            .RevisionCode = mCatalogYear & "-C"
        End With
        mCatalogRevisions.Add(DirectCast(rev, ICatalogRevision))
        rev = New TaxObjects.AlteviaCatalogRevision
        With rev
            .Note = "See Help|Revision History for details."
            .ImplementationDate = New Date(mCatalogYear, 1, 7)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 1, 7)
            .RevisionCode = mCatalogYear & "-B"
        End With
        mCatalogRevisions.Add(DirectCast(rev, ICatalogRevision))
        rev = New TaxObjects.AlteviaCatalogRevision
        With rev
            .Note = "See Help|Revision History for details."
            .ImplementationDate = New Date(mCatalogYear, 1, 1)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 1, 1)
            .RevisionCode = mCatalogYear & "-A"
        End With
        mCatalogRevisions.Add(DirectCast(rev, ICatalogRevision))
    End Sub

    ''' <summary>
    ''' Returns the shared list object itself, so a change made by a caller is seen by every
    ''' instance and every later call.
    ''' </summary>
    Public Shared ReadOnly Property AvailableYears As List(Of Integer)
        Get
            Return mAvailableYears
        End Get
    End Property
    ''' <summary>
    ''' List of accessible revisions for the catalog year.
    ''' </summary>
    Public Shared ReadOnly Property CatalogRevisions As List(Of ICatalogRevision)
        Get
            ' This is the same list object the constructors assign to MyBase.mCatalogRevisions, so
            ' it reflects exactly what the base selector holds.
            Return mCatalogRevisions
        End Get
    End Property

    Public Overrides Function SelectByEffectivityDate(ObjId As pbTaxObjId, EffDate As Date) As ITaxObject
        ' None and NoTaxObject skip the IsValid test, so they always reach alteviaNoTaxObj. Any
        ' other id that fails IsValid throws "Not Authorized" here. "Invalid Tax Object Id" is
        ' therefore thrown only for ids that pass IsValid but have no Case below.
        Select Case ObjId
            Case pbTaxObjId.None, pbTaxObjId.NoTaxObject
            Case Else
                If Not IsValid(ObjId) Then Throw New Exception("Not Authorized")
        End Select

        ' Each call builds a new tax object and nothing is cached. Date splits compare EffDate
        ' against midnight with < or >=, so the time of day never changes the result.
        Select Case ObjId
            Case pbTaxObjId.Federal
                Return New alteviaFed2201(mDemo)
            Case pbTaxObjId.Alabama
                ' Dates before May 1 of the catalog year give alteviaAL2101. May 1 and later give
                ' alteviaAL2201, the effective date of revision "2022-D".
                If EffDate < New Date(mCatalogYear, 5, 1) Then
                    Return New alteviaAL2101(mDemo)
                Else
                    Return New alteviaAL2201(mDemo)
                End If
            Case pbTaxObjId.Alaska
                Return New alteviaAK2201(mDemo)
            Case pbTaxObjId.Arizona
                Return New alteviaAZ1501(mDemo)
            ' Oct 1 matches the effective date of "2022-D.2".
            Case pbTaxObjId.Arkansas
                If EffDate < New Date(mCatalogYear, 10, 1) Then
                    Return New alteviaAR2201(mDemo)
                Else
                    Return New alteviaAR2202(mDemo)
                End If
            Case pbTaxObjId.California
                Return New alteviaCA2201(mDemo)
            Case pbTaxObjId.Colorado
                Return New alteviaCO2101(mDemo)
            Case pbTaxObjId.Connecticut
                Return New alteviaCT2201(mDemo)
            Case pbTaxObjId.Delaware
                Return New alteviaDE1401(mDemo)
            Case pbTaxObjId.DistrictOfColumbia
                Return New alteviaDC2201(mDemo)
            Case pbTaxObjId.Florida
                Return New alteviaFL0701(mDemo)
            Case pbTaxObjId.Georgia
                Return New alteviaGA2201(mDemo)
            Case pbTaxObjId.Hawaii
                Return New alteviaHI2201(mDemo)
            Case pbTaxObjId.Idaho
                Return New alteviaID2201(mDemo)
            Case pbTaxObjId.Indiana
                ' The boundary is inclusive: Sep 30 itself already gives alteviaIN2202.
                If EffDate >= New Date(mCatalogYear, 9, 30) Then
                    Return New alteviaIN2202(mDemo)
                Else
                    Return New alteviaIN2201(mDemo)
                End If
            Case pbTaxObjId.Illinois
                Return New alteviaIL2201(mDemo)
            Case pbTaxObjId.Iowa
                Return New alteviaIA2201(mDemo)
            Case pbTaxObjId.Kansas
                Return New alteviaKS2101(mDemo)
            Case pbTaxObjId.Kentucky
                Return New alteviaKY2201(mDemo)
            Case pbTaxObjId.Louisiana
                Return New alteviaLA2201(mDemo)
            Case pbTaxObjId.Maine
                Return New alteviaME2201(mDemo)
            Case pbTaxObjId.Maryland
                Return New alteviaMD2002(mDemo)
            Case pbTaxObjId.Massachusetts
                Return New alteviaMA2201(mDemo)
            Case pbTaxObjId.Michigan
                Return New alteviaMI2201(mDemo)
            Case pbTaxObjId.Minnesota
                Return New alteviaMN2201(mDemo)
            Case pbTaxObjId.Mississippi
                Return New alteviaMS2001(mDemo)
            Case pbTaxObjId.Missouri
                Return New alteviaMO2201(mDemo)
            Case pbTaxObjId.Montana
                Return New alteviaMT1901(mDemo)
            Case pbTaxObjId.Nebraska
                Return New alteviaNE2201(mDemo)
            Case pbTaxObjId.Nevada
                Return New alteviaNV0701(mDemo)
            Case pbTaxObjId.NewHampshire
                Return New alteviaNH0701(mDemo)
            Case pbTaxObjId.NewJersey
                Return New alteviaNJ2201(mDemo)
            Case pbTaxObjId.NewMexico
                Return New alteviaNM2201(mDemo)
            Case pbTaxObjId.NewYork
                Return New alteviaNY2201(mDemo)
            Case pbTaxObjId.NorthCarolina
                Return New alteviaNC2201(mDemo)
            Case pbTaxObjId.NorthDakota
                Return New alteviaND2201(mDemo)
            Case pbTaxObjId.Ohio
                Return New alteviaOH2102(mDemo)
            Case pbTaxObjId.Oklahoma
                Return New alteviaOK2201(mDemo)
            Case pbTaxObjId.Oregon
                Return New alteviaOR2201(mDemo)
            ' Jul 1 matches the effective date of "2022-D.4". June 30 gives alteviaPA2201 and July
            ' 1 gives alteviaPA2202.
            Case pbTaxObjId.Pennsylvania
                If EffDate < New Date(mCatalogYear, 7, 1) Then
                    Return New alteviaPA2201(mDemo)
                Else
                    Return New alteviaPA2202(mDemo)
                End If
            Case pbTaxObjId.PuertoRico
                Return New alteviaPR1501(mDemo)
            Case pbTaxObjId.RhodeIsland
                Return New alteviaRI2201(mDemo)
            Case pbTaxObjId.SouthDakota
                Return New alteviaSD0701(mDemo)
            Case pbTaxObjId.SouthCarolina
                Return New alteviaSC2201(mDemo)
            Case pbTaxObjId.Tennessee
                Return New alteviaTN0701(mDemo)
            Case pbTaxObjId.Texas
                Return New alteviaTX0701(mDemo)
            ' Same May 1 split as Alabama, the effective date of "2022-D". Apr 30 gives
            ' alteviaUT1801.
            Case pbTaxObjId.Utah
                If EffDate < New Date(mCatalogYear, 5, 1) Then
                    Return New alteviaUT1801(mDemo)
                Else
                    Return New alteviaUT2201(mDemo)
                End If
            Case pbTaxObjId.Vermont
                Return New alteviaVT2201(mDemo)
            Case pbTaxObjId.Virginia
                ' Oct 1 and later give alteviaVA2201, matching the effective date of revision
                ' "2022-D.3".
                If EffDate >= New Date(mCatalogYear, 10, 1) Then
                    Return New alteviaVA2201(mDemo)
                Else
                    Return New alteviaVA1901(mDemo)
                End If
            Case pbTaxObjId.Washington
                Return New alteviaWA2201(mDemo)
            Case pbTaxObjId.WestVirginia
                Return New alteviaWV1601(mDemo)
            Case pbTaxObjId.Wisconsin
                Return New alteviaWI2201(mDemo)
            Case pbTaxObjId.Wyoming
                Return New alteviaWY0701(mDemo)
            ' Reached only by these two ids, which bypassed the IsValid test above.
            Case pbTaxObjId.None, pbTaxObjId.NoTaxObject
                Return New alteviaNoTaxObj(mDemo)
            Case Else
                Throw New Exception("Invalid Tax Object Id")
        End Select
    End Function

    ''' <summary>
    ''' Settles the ids whose object depends on the revision being implemented. Any case without a
    ''' return here is passed on to SelectByEffectivityDate.
    ''' </summary>
    Public Overrides Function SelectByImplementationDate(ObjId As pbTaxObjId, ImpDate As Date) As ITaxObject
        ' Dropping the time makes the <= and = tests compare whole days. Without it, Sep 21 at
        ' 10:00 would be later than Sep 21 at midnight and give Idaho alteviaID2201, and Dec 30 at
        ' 08:00 would miss Colorado's exact match. The truncated date is also what reaches
        ' SelectByEffectivityDate.
        ImpDate = ImpDate.Date
        Select Case ObjId
            Case pbTaxObjId.Federal
                ' Dec 30 is the implementation date of revision "2022-X", and Dec 31 is that of
                ' "2022-Y". Either date or any later one selects alteviaFed2209.
                If ImpDate >= New Date(mCatalogYear, 12, 30) Then Return New alteviaFed2209(mDemo)

            ' Any date other than the two exact ones tested below falls through to the
            ' effective-date rules, which give alteviaCO2101.
            Case pbTaxObjId.Colorado
                ' Only the exact dates match here. Dec 31 of the catalog year, which is revision
                ' "2022-Y", falls through and gets alteviaCO2101 from the effective-date rules.
                If ImpDate = New Date(mCatalogYear, 12, 30) Then Return New alteviaCO1901(mDemo)
                ' Dec 31 of the year before the catalog year also gives alteviaCO2101, the same
                ' object the fall-through would return.
                If ImpDate = New Date(mCatalogYear - 1, 12, 31) Then Return New alteviaCO2101(mDemo)
            Case pbTaxObjId.NorthDakota
                ' Only Dec 30, the implementation date of "2022-X", gives alteviaND2209. Every
                ' other date, including Dec 31 ("2022-Y"), returns alteviaND2201 directly and
                ' never falls through.
                If ImpDate = New Date(mCatalogYear, 12, 30) Then
                    Return New alteviaND2209(mDemo)
                Else
                    Return New alteviaND2201(mDemo)
                End If
            ' Because of the truncation above, any time on Sep 15 counts as Sep 15 and still gives
            ' alteviaUT1801. Sep 16 gives alteviaUT2201.
            Case pbTaxObjId.Utah
                ' Sep 15 is the implementation date of revision "2022-D". That day itself still
                ' gives alteviaUT1801, and only later dates give alteviaUT2201.
                If ImpDate <= New Date(mCatalogYear, 9, 15) Then Return New alteviaUT1801(mDemo) Else Return New alteviaUT2201(mDemo)

            ' Every date returns here, so Idaho never reaches the effective-date rules on this
            ' path.
            Case pbTaxObjId.Idaho
                ' By effective date Idaho always gets alteviaID2201. By implementation date,
                ' anything up to Sep 21 (revision "2022-D.1") gives alteviaID2101.
                If ImpDate <= New Date(mCatalogYear, 9, 21) Then Return New alteviaID2101(mDemo) Else Return New alteviaID2201(mDemo)

            ' Oct 7 and later give alteviaVA2201. By effective date the switch is already on Oct
            ' 1.
            Case pbTaxObjId.Virginia
                ' Oct 6 matches revision "2022-D.3". That day still gives alteviaVA1901.
                If ImpDate <= New Date(mCatalogYear, 10, 6) Then Return New alteviaVA1901(mDemo) Else Return New alteviaVA2201(mDemo)

            ' Ids with no Case here, plus Federal dates before Dec 30 and Colorado dates matching
            ' neither exact test, leave the Select without returning.
            Case Else
        End Select

        ' Any case that did not return above lands here. The implementation date is then used as
        ' the effective date. Example: Federal with Dec 29 gets alteviaFed2201.
        Return SelectByEffectivityDate(ObjId, ImpDate)
    End Function
End Class
