' Maps a tax object id and a date to a newly built tax-object instance for the 2024 catalog, and
' publishes the list of revisions that make up that catalog. A shared constructor fills the
' revision list once, newest release first. Every instance constructor points the base class at
' that same list and takes its first entry as the current revision code.
' SelectByImplementationDate handles the few ids whose choice depends on an exact implementation
' day and passes the other cases to SelectByEffectivityDate. That method checks authorization,
' then picks the class, splitting some states at a cutoff date within 2024.
Option Compare Text
Option Explicit On

Imports Altevia.TaxEngine.pbInterfaces2.pbTaxObjId
Imports Altevia.TaxEngine.TaxObjects

''' <summary>
''' Catalog Selector for tax objects that implement the 2024 catalog.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
Public NotInheritable Class Selector24
Inherits alteviaSelector

    ''' <summary>
    ''' Filled once by AddRevisionNotes in insertion order, so index 0 is "2024-Y"; the constructors
    ''' rely on that order when they read element 0. The same list object is handed to the base
    ''' class, so every instance shares it rather than holding a copy.
    ''' </summary>
    Private Shared mCatalogRevisions As List(Of pbInterfaces2.ICatalogRevision)

    ''' <summary>
    ''' Runs once, before the first instance is built or a shared member is used, so the revision
    ''' list is never Nothing when a constructor indexes it.
    ''' </summary>
    Shared Sub New()
        '
        '   Add the revision notes.
        AddRevisionNotes()
    End Sub

    Public Sub New()
        MyBase.New()
        Init("")
    End Sub

    Public Sub New(LicPath As String)
        MyBase.New()
        Init(LicPath)
    End Sub

    ''' <summary>
    ''' Skips the LicCheck and Initialize path used by the other constructors. The region and demo
    ''' flag are stored before PbInitialize is called, and mDemo is then passed to every tax object
    ''' this instance returns.
    ''' </summary>
    Public Sub New(Demo As Boolean, region As Integer)
        MyBase.New()
        mRegion = region
        mDemo = Demo
        PbInitialize()

        mRevision = mCatalogRevisions(0).RevisionCode
        '
        '   Set the list of revisions
        MyBase.mCatalogRevisions = mCatalogRevisions
        mTaxYear = mCatalogYear

    End Sub

    ''' <summary>
    ''' Setup shared by the two license-path constructors. The license checker is created before
    ''' Initialize runs, then the revision list, current revision code and tax year are set from the
    ''' shared catalog data.
    ''' </summary>
    Private Sub Init(licpath As String)
        mLic = New LicCheck(licpath)
        mHelpFile = "TheHelpFile"
        Initialize()
        '
        '   Set to most recent revision code
        MyBase.mCatalogRevisions = mCatalogRevisions
        mRevision = mCatalogRevisions(0).RevisionCode
        mTaxYear = mCatalogYear
    End Sub

#Region "Revision Notes"
    ''' <summary>
    ''' Array of years that are avavilable in this Catalog Year.
    ''' </summary>
    Private Shared mAvailableYears As List(Of Integer)
    ''' <summary>
    ''' Every cutoff date in this file is built from this constant, so a date from another year
    ''' falls wholly on one side of each split; a Georgia request dated 2025-03-01 gets the class
    ''' used from July 1, 2024 on.
    ''' </summary>
    Private Const mCatalogYear As Integer = 2024
    ''' <summary>
    ''' Appends revisions newest release first, which is the order CatalogRevisions documents. The
    ''' Nothing guards only create the lists and do not clear them, so a second call would add the
    ''' year and every revision again; only the shared constructor calls it.
    ''' </summary>
    Private Shared Sub AddRevisionNotes()

        Dim rev As AlteviaCatalogRevision

        If mAvailableYears Is Nothing Then mAvailableYears = New List(Of Integer)
        If mCatalogRevisions Is Nothing Then mCatalogRevisions = New List(Of pbInterfaces2.ICatalogRevision)

        mAvailableYears.Add(mCatalogYear)
#Region "2024-Y"
        ' The two year-end revisions differ only in implementation date: December 31 here and
        ' December 30 for 2024-X. SelectByImplementationDate tests exactly those two days to
        ' choose the Federal, CO and ND classes, so changing one date without the other breaks
        ' that match.
        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Old W-4 rules with new rules for CO."
            .ImplementationDate = New Date(mCatalogYear, 12, 31)
            .EffectiveDate = New Date(mCatalogYear + 1, 1, 1)
            .ReleaseDate = New Date(mCatalogYear + 1, 1, 1)
            .RevisionCode = "2024-Y"
        End With
        mCatalogRevisions.Add(rev)
#End Region
#Region "2024-X"
        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Old W-4 rules for Fed and both CO and ND"
            .ImplementationDate = New Date(mCatalogYear, 12, 30)
            .EffectiveDate = New Date(mCatalogYear + 1, 1, 1)
            .ReleaseDate = New Date(mCatalogYear + 1, 1, 1)
            .RevisionCode = "2024-X"
        End With
        mCatalogRevisions.Add(rev)
#End Region

#Region "2024-C.1"
        ' Entries follow release date, not implementation date. 2024-C.1 was implemented May 1 yet
        ' sits before 2024-C, implemented July 1, so a reader needing implementation order must
        ' sort.
        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Georgia makes multiple changes to its w/h formula."
            .ImplementationDate = New Date(mCatalogYear, 5, 1)
            .EffectiveDate = New Date(mCatalogYear, 5, 1)
            .ReleaseDate = New Date(mCatalogYear, 8, 31)
            .RevisionCode = "2024-C.1"
        End With
        mCatalogRevisions.Add(rev)
#End Region

#Region "2024-C"
        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Ohio top rate from 4.41 to 3.8%, effective 7/1/24."
            .ImplementationDate = New Date(mCatalogYear, 7, 1)
            .EffectiveDate = New Date(mCatalogYear, 7, 1)
            .ReleaseDate = New Date(mCatalogYear, 7, 10)
            .RevisionCode = "2024-C"
        End With
        mCatalogRevisions.Add(rev)
#End Region

#Region "2024-B.5"
        rev = New AlteviaCatalogRevision
        With rev
            .Note = "New York State married lower tax tables corrected."
            .ImplementationDate = New Date(mCatalogYear, 1, 1)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 7, 3)
            .RevisionCode = "2024-B.5"
        End With
        mCatalogRevisions.Add(rev)
#End Region

#Region "2024-4"
        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Updates Idaho, Kansas and Utah withholding."
            .ImplementationDate = New Date(mCatalogYear, 6, 1)
            .EffectiveDate = New Date(mCatalogYear, 6, 1)
            .ReleaseDate = New Date(mCatalogYear, 6, 1)
            .RevisionCode = "2024-4"
        End With
        mCatalogRevisions.Add(rev)
#End Region

#Region "2024-B.3"
        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Updates Montana default supplamental rate from 6% to 5%."
            .ImplementationDate = New Date(mCatalogYear, 1, 1)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 5, 29)
            .RevisionCode = "2024-B.3"
        End With
        mCatalogRevisions.Add(rev)
#End Region

#Region "2024-B.2"
        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Updates Montana default supplamental rate from 6% to 5%."
            .ImplementationDate = New Date(mCatalogYear, 1, 1)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 5, 21)
            .RevisionCode = "2024-B.2"
        End With
        mCatalogRevisions.Add(rev)
#End Region

#Region "2024-B.1"
        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Updates Ohio and Minnesota W/H calculations and Philadelphia(PA) tax rate."
            .ImplementationDate = New Date(mCatalogYear, 1, 1)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 5, 20)
            .RevisionCode = "2024-B.1"
        End With
        mCatalogRevisions.Add(rev)
#End Region

#Region "2024-A.6"
        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Updates MD, OH and WV W/H tables."
            .ImplementationDate = New Date(mCatalogYear, 1, 1)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 4, 4)
            .RevisionCode = "2024-A.6"
        End With
        mCatalogRevisions.Add(rev)
#End Region

#Region "2024-A.5"
        ' This is the only entry whose implementation date, March 10, is later than its effective
        ' date of January 1.
        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Updates WV withholding tables."
            .ImplementationDate = New Date(mCatalogYear, 3, 10)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 3, 10)
            .RevisionCode = "2024-A.5"
        End With
        mCatalogRevisions.Add(rev)
#End Region

#Region "2024-A.4"
        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Updates OH withholding tables."
            .ImplementationDate = New Date(mCatalogYear, 1, 1)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 2, 25)
            .RevisionCode = "2024-A.4"
        End With
        mCatalogRevisions.Add(rev)
#End Region

#Region "2024-A.3"
        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Updates/Fixes for ID, MI and OR."
            .ImplementationDate = New Date(mCatalogYear, 1, 1)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 2, 25)
            .RevisionCode = "2024-A.3"
        End With
        mCatalogRevisions.Add(rev)
#End Region

#Region "2024-A.2"
        rev = New AlteviaCatalogRevision
        With rev
            .Note = "CO Paid family leave no longer recognizes 401(k)"
            .ImplementationDate = New Date(mCatalogYear, 1, 1)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 2, 12)
            .RevisionCode = "2024-A.2"
        End With
        mCatalogRevisions.Add(rev)
#End Region

#Region "2024-A.1"
        '
        '   Release 2024-A.1
        '
        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Updates/Fixes for MD,MA,MS,UT,VT and WA"
            .ImplementationDate = New Date(mCatalogYear, 1, 1)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 2, 8)
            .RevisionCode = "2024-A.1"
        End With
        mCatalogRevisions.Add(rev)
#End Region
#Region "2024-A"
        rev = New AlteviaCatalogRevision
        With rev
            .Note = "See Help|Revision History for details."
            .ImplementationDate = New Date(mCatalogYear, 1, 1)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 1, 1)
            .RevisionCode = "2024-A"
        End With
        mCatalogRevisions.Add(rev)
#End Region


    End Sub

#End Region


    ''' <summary>
    ''' Builds a new instance on every call, passing this selector's demo flag. Each date split
    ''' compares against midnight of a 2024 cutoff, so the time of day on EffDate does not change
    ''' the result. For example, KS dated 2024-06-30 gets KS2101 and KS dated 2024-07-01 gets
    ''' KS2401.
    ''' </summary>
    Public Overrides Function SelectByEffectivityDate(ObjId As pbInterfaces2.pbTaxObjId, EffDate As Date) As pbInterfaces2.ITaxObject

        '
        '   Validate that the user has access to the tax object.
        '   Provide special access for all parent objects based
        '   on the free license for federal taxes.
        Select Case ObjId
            ' Federal and NoTaxObj skip the license test; every other id must pass IsValid before
            ' any object is built.
            Case Is = Federal, NoTaxObj
                '   ok
            Case Else
                If (Not IsValid(ObjId)) Then Throw New Exception("Not Authorized")
        End Select

        Select Case ObjId
            Case Is = Federal
                Return New alteviaFed2401(mDemo)
            Case Is = AL
                Return New alteviaAL2201(mDemo)
            Case Is = AK
                Return New alteviaAK2401(mDemo)
            Case Is = AZ
                Return New alteviaAZ2301(mDemo)
            Case Is = AR
                Return New alteviaAR2401(mDemo)
            Case Is = CA
                Return New alteviaCA2401(mDemo)
            Case Is = CO
                Return New alteviaCO2401(mDemo)
            Case Is = CT
                Return New alteviaCT2401(mDemo)
            Case Is = DE
                Return New alteviaDE1401(mDemo)
            Case Is = DC
                Return New alteviaDC2401(mDemo)
            Case Is = FL
                Return New alteviaFL0701(mDemo)
            Case Is = GA
                ' GA, ID, KS, OH and UT are the only ids here with a date split. The cutoff day
                ' itself always goes to the later class, whether the test is written as < or >=.
                If EffDate < New Date(mCatalogYear, 7, 1) Then Return New alteviaGA2401(mDemo)
                Return New alteviaGA2402(mDemo)
            Case Is = HI
                Return New alteviaHI2401(mDemo)
            Case Is = ID
                If EffDate >= New Date(mCatalogYear, 5, 23) Then Return New alteviaID2402(mDemo)
                Return New alteviaID2401(mDemo)
            Case Is = [IN]
                Return New alteviaIN2401(mDemo)
            Case Is = IL
                Return New alteviaIL2401(mDemo)
            Case Is = IA
                Return New alteviaIA2401(mDemo)
            Case Is = KS
                If EffDate >= New Date(mCatalogYear, 7, 1) Then Return New alteviaKS2401(mDemo)
                Return New alteviaKS2101(mDemo)
            Case Is = KY
                Return New alteviaKY2401(mDemo)
            Case Is = LA
                Return New alteviaLA2201(mDemo)
            Case Is = [ME]
                Return New alteviaME2401(mDemo)
            Case Is = MD
                Return New alteviaMD2002(mDemo)
            Case Is = MA
                Return New alteviaMA2401(mDemo)
            Case Is = MI
                Return New alteviaMI2401(mDemo)
            Case Is = MN
                Return New alteviaMN2401(mDemo)
            Case Is = MS
                Return New alteviaMS2001(mDemo)
            Case Is = MO
                Return New alteviaMO2401(mDemo)
            Case Is = MT
                Return New alteviaMT2401(mDemo)
            Case Is = NE
                Return New alteviaNE2401(mDemo)
            Case Is = NV
                Return New alteviaNV0701(mDemo)
            Case Is = NH
                Return New alteviaNH0701(mDemo)
            Case Is = NJ
                Return New alteviaNJ2401(mDemo)
            Case Is = NM
                Return New alteviaNM2401(mDemo)
            Case Is = NY
                Return New alteviaNY2401(mDemo)
            Case Is = NC
                Return New alteviaNC2301(mDemo)
            Case Is = ND
                Return New alteviaND2401(mDemo)
            Case Is = OH
                If EffDate < New Date(mCatalogYear, 7, 1) Then Return New alteviaOH2401(mDemo)
                Return New alteviaOH2402(mDemo)

            Case Is = OK
                Return New alteviaOK2401(mDemo)
            Case Is = [OR]
                Return New alteviaOR2401(mDemo)
            Case Is = PA
                Return New alteviaPA2301(mDemo)
            Case Is = PR
                Return New alteviaPR1501(mDemo)
            Case Is = RI
                Return New alteviaRI2401(mDemo)
            Case Is = SD
                Return New alteviaSD0701(mDemo)
            Case Is = SC
                Return New alteviaSC2401(mDemo)
            Case Is = TN
                Return New alteviaTN0701(mDemo)
            Case Is = TX
                Return New alteviaTX0701(mDemo)
            Case Is = UT
                If EffDate >= New Date(mCatalogYear, 6, 1) Then Return New alteviaUT2401(mDemo)
                Return New alteviaUT2201(mDemo)
            Case Is = VT
                Return New alteviaVT2401(mDemo)
            Case Is = VA
                Return New alteviaVA2401(mDemo)
            Case Is = WA
                Return New alteviaWA2401(mDemo)
            Case Is = WV
                Return New alteviaWV2401(mDemo)
            Case Is = WI
                Return New alteviaWI2201(mDemo)
            Case Is = WY
                Return New alteviaWY0701(mDemo)
            Case Is = NoTaxObj
                Return New alteviaNoTaxObj(mDemo)
            ' Reached only by an id that passed the authorization step and matches no branch
            ' above.
            Case Else
                Throw New Exception("Invalid Tax Object Id")
        End Select

    End Function

    ''' <summary>
    ''' Runs before the effectivity path so the year-end revisions can choose a class by the exact
    ''' day they were implemented. An id with no branch here, or Federal or CO when no day matches,
    ''' drops to the final call, which treats ImpDate as the effectivity date.
    ''' </summary>
    Public Overrides Function SelectByImplementationDate(ObjId As pbInterfaces2.pbTaxObjId, ImpDate As Date) As pbInterfaces2.ITaxObject
        ' Drops the time of day so the exact-day tests below can match; without it, CO at
        ' 2024-12-30 14:00 would miss CO2409 and fall through to CO2401. The truncated value is
        ' also what SelectByEffectivityDate receives.
        ImpDate = ImpDate.Date
        '
        '   Validate that the user has access to the tax object.
        '   Provide special access for all parent objects based
        '   on the free license for federal taxes.
        Select Case ObjId
            ' Same authorization rule as SelectByEffectivityDate; ids that fall through are
            ' checked a second time there.
            Case Is = Federal, NoTaxObj
                '   ok
            Case Else
                If (Not IsValid(ObjId)) Then Throw New Exception("Not Authorized")
        End Select
        '
        '   Select by implementaion date for those who have more than one implementation bit for this catalog year.
        '   Default to the most recent implementation bit.
        Select Case ObjId
            Case Is = Federal
                Select Case ImpDate
                    ' Any date from December 30, 2024 on, including any 2025 date, selects
                    ' Fed2409. Earlier dates fall through to Fed2401.
                    Case Is >= New Date(mCatalogYear, 12, 30)
                        Return New alteviaFed2409(mDemo)
                    Case Else
                        '   Select by effectivity date.
                End Select
            Case Is = CO
                Select Case ImpDate
                    ' Only these two exact days choose here, and they are the implementation dates
                    ' of 2024-X and 2024-Y. Any other day falls through to the effectivity path,
                    ' which also returns CO2401.
                    Case Is = New Date(mCatalogYear, 12, 30)
                        Return New alteviaCO2409(mDemo)
                    Case Is = New Date(mCatalogYear, 12, 31)
                        Return New alteviaCO2401(mDemo)
                    Case Else
                        '   Select by effectivity date.
                End Select
            Case Is = ND
                Select Case ImpDate
                    Case Is = New Date(mCatalogYear, 12, 30)
                        Return New alteviaND2409(mDemo)
                    ' Unlike CO, every other day returns ND2401 directly without reaching the
                    ' effectivity path.
                    Case Else
                        Return New alteviaND2401(mDemo)
                End Select
            Case Is = VA
                Select Case ImpDate
                    ' The effectivity path always returns VA2401, so this April 1 split applies
                    ' only when selecting by implementation date: 2024-03-31 gives VA2201 and
                    ' 2024-04-01 gives VA2401.
                    Case Is < New Date(mCatalogYear, 4, 1)
                        Return New alteviaVA2201(mDemo)
                    Case Else
                        Return New alteviaVA2401(mDemo)
                End Select
            Case Is = OH
                Select Case ImpDate
                    ' The cutoff is exclusive, so July 1 itself gets OH2402 here.
                    ' SelectByEffectivityDate gives OH2402 for that same date.
                    Case Is < New Date(mCatalogYear, 7, 1)
                        Return New alteviaOH2401(mDemo)
                    Case Else
                        Return New alteviaOH2402(mDemo)
                End Select
        End Select
        ' For example, GA with ImpDate 2024-08-01 is treated as effective that day and gets
        ' GA2402.
        Return SelectByEffectivityDate(ObjId, ImpDate)

    End Function
    ''' <summary>
    ''' Array of years for which this catalog has been implemented.
    ''' </summary>
    Public Shared ReadOnly Property AvailableYears As List(Of Integer)
        Get
            ' Returns the shared list itself, so a change made through it is seen by every caller.
            Return mAvailableYears
        End Get
    End Property
    ''' <summary>
    ''' The set of catalog revisions in order they were made, most recent to oldest
    ''' </summary>
    Public Shared ReadOnly Property CatalogRevisions As List(Of pbInterfaces2.ICatalogRevision)
        Get
            ' This is the same list object each constructor assigns to MyBase.mCatalogRevisions,
            ' so an edit through this property also changes what the base class sees.
            Return mCatalogRevisions
        End Get
    End Property

End Class
