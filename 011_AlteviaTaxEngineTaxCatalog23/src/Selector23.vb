' Selector23 registers the 2023 catalog's revision history once per process, in shared lists
' filled by the shared constructor. Every instance constructor then takes the newest revision code
' and the catalog year from those lists. SelectByEffectivityDate checks authorization for most ids
' and maps a tax object id to a new tax object instance, switching Michigan and Washington on date
' cutovers. SelectByImplementationDate first handles the few ids whose object depends on when a
' change was put in place. All other cases fall through to the effectivity selection, with the
' implementation date used as the effective date.
Imports System.Runtime.InteropServices
Imports Altevia.TaxEngine.TaxObjects

''' <summary>
''' This class, Selector23 is the class to use to access the other
''' taxes in this catalog. Simply use a statement like:
''' oFedTax = oUniversalCatalog.Select(pbTaxObjId.Fed)
''' </summary>
<ClassInterface(ClassInterfaceType.None)>
Public NotInheritable Class Selector23
    Inherits alteviaSelector

#Region " Revision Notes "
  ''' <summary>
  ''' Shared by every instance and filled newest first, so index 0 is always the current revision;
  ''' the constructors read it and also hand this same list to the base class.
  ''' </summary>
  Private Shared mCatalogRevisions As List(Of pbInterfaces2.ICatalogRevision)
  ''' <summary>
  ''' Gets one entry, the catalog year, each time AddRevisionNotes runs; the shared constructor
  ''' calls it once.
  ''' </summary>
  Private Shared mAvailableYears As List(Of Integer)
  ''' <summary>
  ''' Every revision date and every selection cutover below is built from this year, so the dates
  ''' move together if it changes.
  ''' </summary>
  Private Const mCatalogYear As Integer = 2023
  ''' Begin new revisions here working down. The last item should be the
  ''' initial catalog relesed.
  Private Shared Sub AddRevisionNotes()
    ' Both lists are created only when missing, so a later call appends to the existing lists
    ' rather than replacing them.
    If mAvailableYears Is Nothing Then mAvailableYears = New List(Of Integer)
    If mCatalogRevisions Is Nothing Then mCatalogRevisions = New List(Of pbInterfaces2.ICatalogRevision)
    mAvailableYears.Add(mCatalogYear)
    ' Reassigned for each revision; each New With block builds a separate object, so reusing the
    ' variable leaves earlier list entries unchanged.
    Dim oCr As AlteviaCatalogRevision
    'Revision ----------------------- 2023-Y (IMPLEMENTATION: 12/31/2023 1/1/2024) ----------------------- 
    ' Revision:     2023-Y 
    oCr = New AlteviaCatalogRevision With {.Note = "Old W-4 rules with new rules for CO.",
                                       .ImplementationDate = New Date(mCatalogYear, 12, 31),
                                       .EffectiveDate = New Date(mCatalogYear + 1, 1, 1),
                                       .ReleaseDate = New Date(mCatalogYear + 1, 1, 1),
                                      .RevisionCode = "2023-Y"}
    ' Added first, so this is index 0 and its code "2023-Y" becomes mRevision in every
    ' constructor; a newer revision must be added above this block to become current.
    mCatalogRevisions.Add(oCr)
    'Revision ----------------------- 2023-X (IMPLEMENTATION: 12/30/2023 1/1/2024) ----------------------- 
    ' Revision:         2023-X 
    oCr = New AlteviaCatalogRevision With {.Note = "Old W-4 rules for Fed and both CO and ND",
                                       .ImplementationDate = New Date(mCatalogYear, 12, 30),
                                       .EffectiveDate = New Date(mCatalogYear + 1, 1, 1),
                                       .ReleaseDate = New Date(mCatalogYear + 1, 1, 1),
                                      .RevisionCode = "2023-X"}
    ' Its implementation date of December 30 is the date SelectByImplementationDate checks for
    ' when choosing alternate Fed, Colorado and North Dakota objects.
    mCatalogRevisions.Add(oCr)
    'Revision ----------------------- 2023-C.3 (IMPLEMENTATION: 07/01/2023 07/01/2023) ----------------------- 
    ' Revision:     2023-C.3 
    oCr = New AlteviaCatalogRevision With {.Note = "New Washington Cares tax.",
                                       .ImplementationDate = New Date(mCatalogYear, 7, 1),
                                       .EffectiveDate = New Date(mCatalogYear, 7, 1),
                                       .ReleaseDate = New Date(mCatalogYear, 7, 1),
                                      .RevisionCode = "2023-C.3"}
        ' The July 1 date here matches the Washington cutover in SelectByEffectivityDate.
        mCatalogRevisions.Add(oCr)
        'Revision ----------------------- 2023-C.2 (IMPLEMENTATION: 6/28/2023 01/01/2023) ----------------------- 
        ' Revision:     2023-C.2 
        oCr = New AlteviaCatalogRevision With {.Note = "Adds NRA-2 Jobs to Federal options and fixes Indiana county tax to recognize adopted child deduction.",
                                           .ImplementationDate = New Date(mCatalogYear, 6, 28),
                                           .EffectiveDate = New Date(mCatalogYear, 1, 1),
                                           .ReleaseDate = New Date(mCatalogYear, 6, 28),
                                          .RevisionCode = "2023-C.2"}
        ' The effective date is January 1 while implementation and release are June 28, so this
        ' change applies back to the start of the year.
        mCatalogRevisions.Add(oCr)
    'Revision ----------------------- 2023-C.1 (IMPLEMENTATION: 06/21/2023 01/01/2023) ----------------------- 
    ' Revision:     2023-C.1 
    oCr = New AlteviaCatalogRevision With {.Note = "New North Dakota withholding formulas.",
                                       .ImplementationDate = New Date(mCatalogYear, 6, 21),
                                       .EffectiveDate = New Date(mCatalogYear, 1, 1),
                                       .ReleaseDate = New Date(mCatalogYear, 6, 21),
                                      .RevisionCode = "2023-C.1"}
    mCatalogRevisions.Add(oCr)
    'Revision ----------------------- 2023-C (IMPLEMENTATION: 6/7/2023 5/1/2023) ----------------------- 
    ' Revision:     2023-C 
    ' Updates Michigan flat rate to 4.05%.
    oCr = New AlteviaCatalogRevision With {.Note = "Updates Michigan flat rate to 4.05%.",
                                       .ImplementationDate = New Date(mCatalogYear, 6, 7),
                                       .EffectiveDate = New Date(mCatalogYear, 5, 1),
                                       .ReleaseDate = New Date(mCatalogYear, 6, 7),
                                      .RevisionCode = "2023-C"}
    ' Effective May 1 but implemented June 7; these are the two Michigan cutovers, so a date of
    ' May 20 selects the new Michigan object by effectivity but the old one by implementation.
    mCatalogRevisions.Add(oCr)
    'Revision ----------------------- 2023-B.4 (IMPLEMENTATION: 6/5/2023 1/1/2023) ----------------------- 
    ' Revision:     2023-B.4 
    oCr = New AlteviaCatalogRevision With {.Note = "Update CT 'F' calculation and both MA and WA family leave rates.",
                                       .ImplementationDate = New Date(mCatalogYear, 6, 5),
                                       .EffectiveDate = New Date(mCatalogYear, 1, 1),
                                       .ReleaseDate = New Date(mCatalogYear, 6, 5),
                                      .RevisionCode = "2023-B.4"}
    mCatalogRevisions.Add(oCr)
    'Revision ----------------------- 2023-B.3 (IMPLEMENTATION: 05/18/2023 01/01/2023) ----------------------- 
    ' Revision:     2023-B.3 
    oCr = New AlteviaCatalogRevision With {.Note = "Updates Idaho witholding formula.",
                                       .ImplementationDate = New Date(mCatalogYear, 5, 18),
                                       .EffectiveDate = New Date(mCatalogYear, 1, 1),
                                       .ReleaseDate = New Date(mCatalogYear, 5, 18),
                                      .RevisionCode = "2023-B.3"}
    ' Implementation on May 18 lines up with the Idaho test in SelectByImplementationDate, where
    ' May 17 and earlier keep the older object.
    mCatalogRevisions.Add(oCr)
    'Revision ----------------------- 2023-B.2 (IMPLEMENTATION: 04/05/2023 01/01/2023) ----------------------- 
    ' Revision:     2023-B.2 
    oCr = New AlteviaCatalogRevision With {.Note = "Updates Illinios standard allowance..",
                                       .ImplementationDate = New Date(mCatalogYear, 4, 5),
                                       .EffectiveDate = New Date(mCatalogYear, 1, 1),
                                       .ReleaseDate = New Date(mCatalogYear, 4, 5),
                                      .RevisionCode = "2023-B.2"}
    mCatalogRevisions.Add(oCr)
    'Revision ----------------------- 2023-B.1 (IMPLEMENTATION: 04/05/2023 01/01/2023) ----------------------- 
    ' Revision:     2023-B.1 
    oCr = New AlteviaCatalogRevision With {.Note = "Updates West Virginia Withholding tables.",
                                       .ImplementationDate = New Date(mCatalogYear, 4, 5),
                                       .EffectiveDate = New Date(mCatalogYear, 1, 1),
                                       .ReleaseDate = New Date(mCatalogYear, 4, 5),
                                      .RevisionCode = "2023-B.1"}
    ' The April 5 implementation date is the West Virginia cutover used in
    ' SelectByImplementationDate.
    mCatalogRevisions.Add(oCr)
    'Revision ----------------------- 2023-B (IMPLEMENTATION: 03/08/2023 01/01/2023) ----------------------- 
    ' Revision:     2023-B 
    ' Update Colorado, Maryland, New Jersy and New York.
    oCr = New AlteviaCatalogRevision With {.Note = "Updates Colorado, Maryland, New Jersy and New York.",
                                       .ImplementationDate = New Date(mCatalogYear, 3, 8),
                                       .EffectiveDate = New Date(mCatalogYear, 1, 1),
                                       .ReleaseDate = New Date(mCatalogYear, 3, 8),
                                      .RevisionCode = "2023-B"}
    mCatalogRevisions.Add(oCr)
    'Revision ----------------------- 2023-A.3 (IMPLEMENTATION: 01/01/2023 01/01/2023) ----------------------- 
    ' Revision:     2023-A.3 
    ' Update Mississippi withholding tables.
    oCr = New AlteviaCatalogRevision With {.Note = "Updates Mississippi withholding tables.",
                                       .ImplementationDate = New Date(mCatalogYear, 1, 1),
                                       .EffectiveDate = New Date(mCatalogYear, 1, 1),
                                       .ReleaseDate = New Date(mCatalogYear, 1, 10),
                                      .RevisionCode = "2023-A.3"}
    ' Release date January 10 differs from the January 1 implementation and effective dates,
    ' unlike most entries here.
    mCatalogRevisions.Add(oCr)
    'Revision ----------------------- 2023-A.2 (IMPLEMENTATION: 01/04/2023 01/01/2023) ----------------------- 
    ' Revision:     2023-A.2 
    oCr = New AlteviaCatalogRevision With {.Note = "Corrects NY SDI rate to .5%. New W/H tables for Oregon.",
                                       .ImplementationDate = New Date(mCatalogYear, 1, 4),
                                       .EffectiveDate = New Date(mCatalogYear, 1, 1),
                                       .ReleaseDate = New Date(mCatalogYear, 1, 4),
                                      .RevisionCode = "2023-A.2"}
    mCatalogRevisions.Add(oCr)
    'Revision ----------------------- 2023-A.1 (IMPLEMENTATION: 01/01/2023 01/01/2023) ----------------------- 
    ' Revision:     2023-A.1 
    oCr = New AlteviaCatalogRevision With {.Note = "Fix show claculation for Oregon.",
                                       .ImplementationDate = New Date(mCatalogYear, 1, 1),
                                       .EffectiveDate = New Date(mCatalogYear, 1, 1),
                                       .ReleaseDate = New Date(mCatalogYear, 1, 1),
                                      .RevisionCode = "2023-A.1"}
    mCatalogRevisions.Add(oCr)
    'Revision ----------------------- 2023-A (IMPLEMENTATION: 01/01/2023 01/01/2023) ----------------------- 
    ' Revision:     2023-A 
    ' Dates are date revisions were incorporated into this revision. Not for when
    ' release date became effective.
    oCr = New AlteviaCatalogRevision With {.Note = "See Help|Revision History for details.",
                                       .ImplementationDate = New Date(mCatalogYear, 1, 1),
                                       .EffectiveDate = New Date(mCatalogYear, 1, 1),
                                       .ReleaseDate = New Date(mCatalogYear, 1, 1),
                                      .RevisionCode = "2023-A"}
    ' Added last, so the earliest revision sits at the final index of the list.
    mCatalogRevisions.Add(oCr)
  End Sub
#End Region

  ''' <summary>
  ''' Runs once before the type is first used, so the lists are filled before any instance
  ''' constructor reads index 0.
  ''' </summary>
  Shared Sub New()
    AddRevisionNotes()
  End Sub

  ''' <summary>
  ''' Same as passing an empty license path to the other constructor.
  ''' </summary>
  Public Sub New()
    Call Init("")
  End Sub

  ''' <summary>
  ''' The path goes only to LicCheck, through Init.
  ''' </summary>
  Public Sub New(ByVal LicPath As String)
    Call Init(LicPath)
  End Sub

  ''' <summary>
  ''' Does not create a license check or set the help file, and calls PbInitialize rather than
  ''' Initialize; it still sets the same revision code, base revision list and tax year as Init.
  ''' </summary>
  Public Sub New(ByVal Demo As Boolean, ByVal region As Integer)
    mRegion = region
    mDemo = Demo
    MyBase.PbInitialize()
    ' Index 0 is the newest entry, "2023-Y", because AddRevisionNotes adds revisions newest first.
    mRevision = mCatalogRevisions(0).RevisionCode
    MyBase.mCatalogRevisions = mCatalogRevisions
    mTaxYear = mCatalogYear
  End Sub

  ''' <summary>
  ''' The base revision list, revision code and tax year are assigned after MyBase.Initialize
  ''' returns.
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
  ''' Returns a new object on each call and caches nothing; mDemo is passed to every object built
  ''' here.
  ''' </summary>
  Public Overrides Function SelectByEffectivityDate(ObjId As pbInterfaces2.pbTaxObjId, EffDate As Date) As pbInterfaces2.ITaxObject
    ' Fed and NoTaxObj skip the IsValid check; any other id that fails it throws before the Select
    ' Case is reached.
    If ObjId = pbInterfaces2.pbTaxObjId.Fed Then
      'continue
    ElseIf ObjId = pbInterfaces2.pbTaxObjId.NoTaxObj Then
      'continue
    ElseIf Not IsValid(ObjId) Then
      Throw New Exception("Not Authorized")
    End If

    Select Case ObjId
      Case pbInterfaces2.pbTaxObjId.NoTaxObj : Return New alteviaNoTaxObj(mDemo)
      Case pbInterfaces2.pbTaxObjId.Fed : Return New alteviaFed2301(mDemo)
      Case pbInterfaces2.pbTaxObjId.Alabama : Return New alteviaAL2201(mDemo)
      Case pbInterfaces2.pbTaxObjId.Alaska : Return New alteviaAK2301(mDemo)
      Case pbInterfaces2.pbTaxObjId.Arizona : Return New alteviaAZ2301(mDemo)
      Case pbInterfaces2.pbTaxObjId.Arkansas : Return New alteviaAR2202(mDemo)
      Case pbInterfaces2.pbTaxObjId.California : Return New alteviaCA2301(mDemo)
      Case pbInterfaces2.pbTaxObjId.Colorado : Return New alteviaCO2301(mDemo)
      Case pbInterfaces2.pbTaxObjId.Connecticut : Return New alteviaCT2301(mDemo)
      Case pbInterfaces2.pbTaxObjId.Delaware : Return New alteviaDE1401(mDemo)
      Case pbInterfaces2.pbTaxObjId.DistrictOfCol : Return New alteviaDC2301(mDemo)
      Case pbInterfaces2.pbTaxObjId.Florida : Return New alteviaFL0701(mDemo)
      Case pbInterfaces2.pbTaxObjId.Georgia : Return New alteviaGA2201(mDemo)
      Case pbInterfaces2.pbTaxObjId.Hawaii : Return New alteviaHI2301(mDemo)
      Case pbInterfaces2.pbTaxObjId.Idaho : Return New alteviaID2301(mDemo)
      Case pbInterfaces2.pbTaxObjId.Indiana : Return New alteviaIN2301(mDemo)
      Case pbInterfaces2.pbTaxObjId.Illinois : Return New alteviaIL2301(mDemo)
      Case pbInterfaces2.pbTaxObjId.Iowa : Return New alteviaIA2301(mDemo)
      Case pbInterfaces2.pbTaxObjId.Kansas : Return New alteviaKS2101(mDemo)
      Case pbInterfaces2.pbTaxObjId.Kentucky : Return New alteviaKY2301(mDemo)
      Case pbInterfaces2.pbTaxObjId.Louisiana : Return New alteviaLA2201(mDemo)
      Case pbInterfaces2.pbTaxObjId.Maine : Return New alteviaME2301(mDemo)
      Case pbInterfaces2.pbTaxObjId.Maryland : Return New alteviaMD2301(mDemo)
      Case pbInterfaces2.pbTaxObjId.Massachusetts : Return New alteviaMA2301(mDemo)
      Case pbInterfaces2.pbTaxObjId.Michigan
        ' EffDate keeps its time here, which does not change the result: 2023-05-01 at any hour
        ' selects MI2301, and 2023-04-30 at 23:59 still selects MI2201.
        If EffDate >= New Date(mCatalogYear, 5, 1) Then
          Return New alteviaMI2301(mDemo)
        Else
          Return New alteviaMI2201(mDemo)
        End If
      Case pbInterfaces2.pbTaxObjId.Minnesota : Return New alteviaMN2301(mDemo)
      Case pbInterfaces2.pbTaxObjId.Mississippi : Return New alteviaMS2301(mDemo)
      Case pbInterfaces2.pbTaxObjId.Missouri : Return New alteviaMO2301(mDemo)
      Case pbInterfaces2.pbTaxObjId.Montana : Return New alteviaMT2301(mDemo)
      Case pbInterfaces2.pbTaxObjId.Nebraska : Return New alteviaNE2301(mDemo)
      Case pbInterfaces2.pbTaxObjId.Nevada : Return New alteviaNV0701(mDemo)
      Case pbInterfaces2.pbTaxObjId.NewHampshire : Return New alteviaNH0701(mDemo)
      Case pbInterfaces2.pbTaxObjId.NewJersey : Return New alteviaNJ2301(mDemo)
      Case pbInterfaces2.pbTaxObjId.NewMexico : Return New alteviaNM2301(mDemo)
      Case pbInterfaces2.pbTaxObjId.NewYork : Return New alteviaNY2301(mDemo)
      Case pbInterfaces2.pbTaxObjId.NorthCarolina : Return New alteviaNC2301(mDemo)
      Case pbInterfaces2.pbTaxObjId.NorthDakota : Return New alteviaND2302(mDemo)
      Case pbInterfaces2.pbTaxObjId.Ohio : Return New alteviaOH2102(mDemo)
      Case pbInterfaces2.pbTaxObjId.Oklahoma : Return New alteviaOK2201(mDemo)
      Case pbInterfaces2.pbTaxObjId.Oregon : Return New alteviaOR2301(mDemo)
      Case pbInterfaces2.pbTaxObjId.Pennsylvania : Return New alteviaPA2301(mDemo)
      Case pbInterfaces2.pbTaxObjId.PuertoRico : Return New alteviaPR1501(mDemo)
      Case pbInterfaces2.pbTaxObjId.RhodeIsland : Return New alteviaRI2301(mDemo)
      Case pbInterfaces2.pbTaxObjId.SouthDakota : Return New alteviaSD0701(mDemo)
      Case pbInterfaces2.pbTaxObjId.SouthCarolina : Return New alteviaSC2301(mDemo)
      Case pbInterfaces2.pbTaxObjId.Tennessee : Return New alteviaTN0701(mDemo)
      Case pbInterfaces2.pbTaxObjId.Texas : Return New alteviaTX0701(mDemo)
      Case pbInterfaces2.pbTaxObjId.Utah : Return New alteviaUT2201(mDemo)
      Case pbInterfaces2.pbTaxObjId.Vermont : Return New alteviaVT2301(mDemo)
      Case pbInterfaces2.pbTaxObjId.Virginia : Return New alteviaVA2201(mDemo)
      Case pbInterfaces2.pbTaxObjId.Washington
        ' Example: an EffDate of 2023-07-01 selects WA2302, and 2023-06-30 selects WA2301; the
        ' cutover is the 2023-C.3 date.
        If EffDate >= New Date(mCatalogYear, 7, 1) Then
          Return New alteviaWA2302(mDemo)
        Else
          Return New alteviaWA2301(mDemo)
        End If
      Case pbInterfaces2.pbTaxObjId.WestVirginia : Return New alteviaWV2301(mDemo)
      Case pbInterfaces2.pbTaxObjId.Wisconsin : Return New alteviaWI2201(mDemo)
      Case pbInterfaces2.pbTaxObjId.Wyoming : Return New alteviaWY0701(mDemo)


      ' Reached for any id without a case, including one that passed IsValid.
      Case Else : Throw New Exception("Invalid Tax Object Id")
    End Select

  End Function

  ''' <summary>
  ''' Branches that return here do not go through SelectByEffectivityDate, so its IsValid check is
  ''' not applied to them.
  ''' </summary>
  Public Overrides Function SelectByImplementationDate(ObjId As pbInterfaces2.pbTaxObjId, ImpDate As Date) As pbInterfaces2.ITaxObject
    ' Dropping the time lets the equality tests for December 30 and 31 match; 2023-12-30 at 14:00
    ' becomes 2023-12-30 at midnight.
    ImpDate = ImpDate.Date
    Select Case ObjId
      Case pbInterfaces2.pbTaxObjId.Fed
        ' Any date on or after December 30 gets Fed2309; an earlier date leaves the Select and
        ' goes to SelectByEffectivityDate, which returns Fed2301.
        If ImpDate >= New Date(mCatalogYear, 12, 30) Then
          Return New alteviaFed2309(mDemo)
        End If
      Case pbInterfaces2.pbTaxObjId.Colorado
        ' Only exact matches branch here: December 30 gives CO2309 and December 31 gives CO2301;
        ' any other date falls through to effectivity selection, which also returns CO2301.
        If ImpDate = New Date(mCatalogYear, 12, 30) Then
          Return New alteviaCO2309(mDemo)
        ElseIf ImpDate = New Date(mCatalogYear, 12, 31) Then
          Return New alteviaCO2301(mDemo)
        End If
      Case pbInterfaces2.pbTaxObjId.NorthDakota
        ' Only December 30 gives ND2309; every other date returns ND2302 at once, the same object
        ' effectivity selection would return.
        If ImpDate = New Date(mCatalogYear, 12, 30) Then
          Return New alteviaND2309(mDemo)
        Else
          Return New alteviaND2302(mDemo)
        End If
      Case pbInterfaces2.pbTaxObjId.WestVirginia
        ' Dates up to and including 4/4/2023 get WV1601, and 4/5/2023 onward gets WV2301.
        If ImpDate < New Date(mCatalogYear, 4, 5) Then
          ' The boundary matches the 2023-B.1 implementation date in the revision notes.
          Return New alteviaWV1601(mDemo)
        Else
          Return New alteviaWV2301(mDemo)
        End If
      Case pbInterfaces2.pbTaxObjId.Idaho
        ' With the time removed, testing <= May 17 is the same as testing < May 18, which is the
        ' 2023-B.3 implementation date.
        If ImpDate <= New Date(mCatalogYear, 5, 17) Then
          Return New alteviaID2201(mDemo)
        Else
          Return New alteviaID2301(mDemo)
        End If
      Case pbInterfaces2.pbTaxObjId.Michigan
        ' Uses the June 7 implementation date instead of the May 1 effective date, so dates from
        ' May 1 to June 6 get MI2201 here.
        If ImpDate < New Date(mCatalogYear, 6, 7) Then
          Return New alteviaMI2201(mDemo)
        Else
          Return New alteviaMI2301(mDemo)
        End If
    End Select

    ' Every other id reaches this call, and so do Fed before December 30 and Colorado on any other
    ' date; for example, Washington with an implementation date of July 1 gets WA2302.
    Return SelectByEffectivityDate(ObjId, ImpDate)
  End Function

#Region " Shared Properties "
  ''' <summary>
  ''' Returns the shared list itself rather than a copy, so a caller's changes are seen by every
  ''' instance.
  ''' </summary>
  Public Shared ReadOnly Property AvailableYears As List(Of Integer)
    Get
      Return mAvailableYears
    End Get
  End Property

  ''' <summary>
  ''' Same shared list the base class receives, newest revision first.
  ''' </summary>
  Public Shared ReadOnly Property CatalogRevisions As List(Of pbInterfaces2.ICatalogRevision)
    Get
      Return mCatalogRevisions
    End Get
  End Property

#End Region

End Class
