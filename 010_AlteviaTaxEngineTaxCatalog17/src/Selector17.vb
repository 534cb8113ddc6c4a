' Builds the fixed 2017 tax catalog for the engine. A shared constructor fills a list of catalog
' revisions and available years once, and each instance constructor hands that list to the base
' selector and takes its first entry as the current revision. Instances then answer requests for a
' tax object by id, each time creating a new module chosen by effective date or by implementation
' date. Implementation-date lookups handle a few taxes directly and fall back to the
' effective-date selection for the rest, where ids other than federal and none must pass IsValid.
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ClassInterfaceType
Imports System.Collections.Generic
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects


<ClassInterface(None)>
Public NotInheritable Class Selector17
  Inherits alteviaSelector

  ''' <summary>
  ''' Shared by all instances and ordered with the newest revision code first, because the
  ''' constructors read element 0 as the current revision; a new revision must go at the front to
  ''' become current.
  ''' </summary>
  Shared mCatalogRevisions As List(Of ICatalogRevision)
  ''' <summary>
  ''' Holds only the catalog year, 2017, which AddRevisionNotes adds once.
  ''' </summary>
  Shared mAvailableYears As List(Of Integer)
  ''' <summary>
  ''' Used both for the revision dates and for every date cutoff in the two selectors, so all
  ''' cutoffs fall in 2017.
  ''' </summary>
  Const mCatalogYear As Integer = 2017

  ''' <summary>
  ''' Runs once, before the type is first used, so both lists are filled before any instance
  ''' constructor reads mCatalogRevisions(0).
  ''' </summary>
  Shared Sub New()
    AddRevisionNotes()
  End Sub
  ''' <summary>
  ''' Uses an empty license path, which Init passes to LicCheck unchanged.
  ''' </summary>
  Public Sub New()
    Me.Init("")
  End Sub
  Public Sub New(ByVal LicPath As String)
    Me.Init(LicPath)
  End Sub

  ''' <summary>
  ''' Sets the region and demo flag first, then calls PbInitialize instead of Initialize, and
  ''' creates no LicCheck; the revision, list and year fields end up as in Init.
  ''' </summary>
  Public Sub New(Demo As Boolean, ByVal region As Integer)
    mRegion = region
    mDemo = Demo
    PbInitialize()
    ' Element 0 is 2017-C.8, the first revision that AddRevisionNotes adds.
    Me.mRevision = mCatalogRevisions(0).RevisionCode
    ' The base selector gets the same shared list object, not a copy, so every instance sees one
    ' list.
    MyBase.mCatalogRevisions = mCatalogRevisions
    Me.mTaxYear = mCatalogYear
  End Sub

  ''' <summary>
  ''' Creates the LicCheck and sets the help file name, calls Initialize, and only then wires in the
  ''' shared revision list, the current revision code and the tax year.
  ''' </summary>
  Private Overloads Sub Init(ByVal LicPath As String)
    mLic = New LicCheck(LicPath)
    mHelpFile = "TheHelpFile"
    Initialize()
    MyBase.mCatalogRevisions = mCatalogRevisions
    Me.mRevision = mCatalogRevisions(0).RevisionCode
    Me.mTaxYear = mCatalogYear
  End Sub

  ''' <summary>
  ''' Called only from the shared constructor. The Nothing checks create each list once, but every
  ''' call still appends the year and all twelve revisions, so a second call would duplicate them.
  ''' </summary>
  Private Shared Sub AddRevisionNotes()
    If mAvailableYears Is Nothing Then mAvailableYears = New List(Of Integer)
    If mCatalogRevisions Is Nothing Then mCatalogRevisions = New List(Of ICatalogRevision)

    mAvailableYears.Add(mCatalogYear)

    ' Entries follow the revision code from newest to oldest rather than the release date:
    ' 2017-C.5, released 4 Aug, comes after 2017-C.6, released 11 Jul.
    Dim mRev As New AlteviaCatalogRevision
    With mRev
      .Note = "Corrects Hawaii TDI wage base for the C.6"
      .ImplementationDate = New Date(mCatalogYear, 11, 15)
      .EffectiveDate = New Date(mCatalogYear, 1, 1)
      .ReleaseDate = New Date(mCatalogYear, 11, 15)
      ' Its implementation date of 15 Nov matches the HI cutoff in SelectByImplementationDate. Its
      ' effective date of 1 Jan leaves SelectByEffectivityDate always returning alteviaHI1701.
      .RevisionCode = "2017-C.8"
    End With
    mCatalogRevisions.Add(mRev)


    mRev = New AlteviaCatalogRevision
    With mRev
      .Note = "New York Paid Family Leave"
      .ImplementationDate = New Date(mCatalogYear, 7, 11)
      .EffectiveDate = New Date(mCatalogYear, 7, 1)
      .ReleaseDate = New Date(mCatalogYear, 7, 11)
      ' An effective date of 1 Jul and an implementation date of 11 Jul match the NY cutoffs in
      ' the two selectors.
      .RevisionCode = "2017-C.6"
    End With
    mCatalogRevisions.Add(mRev)

    mRev = New AlteviaCatalogRevision
    With mRev
      .Note = "New ME tables"
      .ImplementationDate = New Date(mCatalogYear, 8, 4)
      .EffectiveDate = New Date(mCatalogYear, 8, 4)
      .ReleaseDate = New Date(mCatalogYear, 8, 4)
      .RevisionCode = "2017-C.5"
    End With
    mCatalogRevisions.Add(mRev)

    mRev = New AlteviaCatalogRevision
    With mRev
      .Note = "New ID tables"
      .ImplementationDate = New Date(mCatalogYear, 7, 12)
      .EffectiveDate = New Date(mCatalogYear, 7, 12)
      .ReleaseDate = New Date(mCatalogYear, 7, 12)
      .RevisionCode = "2017-C.3"
    End With
    mCatalogRevisions.Add(mRev)

    mRev = New AlteviaCatalogRevision
    With mRev
      .Note = "New KS tables; New IL flate rate"
      .ImplementationDate = New Date(mCatalogYear, 7, 11)
      .EffectiveDate = New Date(mCatalogYear, 7, 1)
      .ReleaseDate = New Date(mCatalogYear, 7, 11)
      ' The KS and IL cutoffs come from these dates: 1 Jul by effective date and 11 Jul by
      ' implementation date.
      .RevisionCode = "2017-C.1"
    End With
    mCatalogRevisions.Add(mRev)

    mRev = New AlteviaCatalogRevision
    With mRev
      .Note = "New York City income tax changes."
      .ImplementationDate = New Date(mCatalogYear, 7, 1)
      .EffectiveDate = New Date(mCatalogYear, 7, 1)
      .ReleaseDate = New Date(mCatalogYear, 7, 1)
      .RevisionCode = "2017-C"
    End With
    mCatalogRevisions.Add(mRev)

    mRev = New AlteviaCatalogRevision
    With mRev
      .Note = "Corrects North Carolina calculation."
      .ImplementationDate = New Date(mCatalogYear, 2, 7)
      .EffectiveDate = New Date(mCatalogYear, 1, 1)
      .ReleaseDate = New Date(mCatalogYear, 2, 7)
      .RevisionCode = "2017-B.1"
    End With
    mCatalogRevisions.Add(mRev)

    mRev = New AlteviaCatalogRevision
    With mRev
      .Note = "Local rate changes for KY and OH"
      .ImplementationDate = New Date(mCatalogYear, 1, 12)
      .EffectiveDate = New Date(mCatalogYear, 1, 1)
      .ReleaseDate = New Date(mCatalogYear, 1, 12)
      .RevisionCode = "2017-B"
    End With
    mCatalogRevisions.Add(mRev)

    mRev = New AlteviaCatalogRevision
    With mRev
      .Note = "Changes Colorado"
      .ImplementationDate = New Date(mCatalogYear, 1, 3)
      .EffectiveDate = New Date(mCatalogYear, 1, 1)
      .ReleaseDate = New Date(mCatalogYear, 1, 3)
      ' The 3 Jan implementation date matches the CO cutoff in SelectByImplementationDate.
      .RevisionCode = "2017-A.3"
    End With
    mCatalogRevisions.Add(mRev)

    mRev = New AlteviaCatalogRevision
    With mRev
      .Note = "Changes for North Dakota"
      .ImplementationDate = New Date(mCatalogYear, 1, 1)
      .EffectiveDate = New Date(mCatalogYear, 1, 1)
      ' The release dates of the first three 2017 revisions fall in December of the year before.
      ' They are written as literal years instead of being built from mCatalogYear.
      .ReleaseDate = New Date(2016, 12, 29)
      .RevisionCode = "2017-A.2"
    End With
    mCatalogRevisions.Add(mRev)

    mRev = New AlteviaCatalogRevision
    With mRev
      .Note = "Changes for Missouri and Oregon"
      .ImplementationDate = New Date(mCatalogYear, 1, 1)
      .EffectiveDate = New Date(mCatalogYear, 1, 1)
      .ReleaseDate = New Date(2016, 12, 22)
      .RevisionCode = "2017-A.1"
    End With
    mCatalogRevisions.Add(mRev)

    mRev = New AlteviaCatalogRevision
    With mRev
      .Note = "New Release for 2017; See Help|Revision History for details."
      .ImplementationDate = New Date(mCatalogYear, 1, 1)
      .EffectiveDate = New Date(mCatalogYear, 1, 1)
      .ReleaseDate = New Date(2016, 12, 15)
      .RevisionCode = "2017-A"
    End With
    mCatalogRevisions.Add(mRev)

  End Sub

  ''' <summary>
  ''' Cutoffs use "&lt;", so the cutoff day itself gets the newer module. For example, an EffDate
  ''' of 12 Jul 2017 for ID returns alteviaID1701, and 11 Jul returns alteviaID1601.
  ''' </summary>
  Overrides Function SelectByEffectivityDate(ByVal ObjId As pbTaxObjId, ByVal EffDate As Date) As ITaxObject
    ' Federal 1040 and the none object skip the IsValid check. Every other id must pass it, or the
    ' call throws before any module is created.
    Select Case ObjId
      Case pbTaxObjId.pbObjFed1040, pbTaxObjId.pbObjNone
      Case Else
        If Not Me.IsValid(ObjId) Then Throw New Exception("Not Authorized")
    End Select

    ' Each call creates a new module and passes mDemo to it. EffDate is read only for ID, IL, KS,
    ' ME, NY and PA.
    Select Case ObjId
      Case pbTaxObjId.pbObjFed1040 : Return New alteviaFed1701(mDemo)
      Case pbTaxObjId.pbObjAL : Return New alteviaAL1501(mDemo)
      Case pbTaxObjId.pbObjAK : Return New alteviaAK1701(mDemo)
      Case pbTaxObjId.pbObjAZ : Return New alteviaAZ1501(mDemo)
      Case pbTaxObjId.pbObjAR : Return New alteviaAR1502(mDemo)
      Case pbTaxObjId.pbObjCA : Return New alteviaCA1701(mDemo)
      Case pbTaxObjId.pbObjCO : Return New alteviaCO1701(mDemo)
      Case pbTaxObjId.pbObjCT : Return New alteviaCT1601(mDemo)
      Case pbTaxObjId.pbObjDE : Return New alteviaDE1401(mDemo)
      Case pbTaxObjId.pbObjDC : Return New alteviaDC1601(mDemo)
      Case pbTaxObjId.pbObjFL : Return New alteviaFL0701(mDemo)
      Case pbTaxObjId.pbObjGA : Return New alteviaGA1501(mDemo)
      Case pbTaxObjId.pbObjHI : Return New alteviaHI1701(mDemo)
      ' The comparison uses full Date values, so any time on 12 Jul 2017 counts as on or after the
      ' cutoff. Any 2016 date always gives alteviaID1601, and any 2018 date always gives
      ' alteviaID1701.
      Case pbTaxObjId.pbObjID : If EffDate < New Date(mCatalogYear, 7, 12) Then Return New alteviaID1601(mDemo) Else Return New alteviaID1701(mDemo)
      Case pbTaxObjId.pbObjIL : If EffDate < New Date(mCatalogYear, 7, 1) Then Return New alteviaIL1601(mDemo) Else Return New alteviaIL1701(mDemo)
      Case pbTaxObjId.pbObjIN : Return New alteviaIN1701(mDemo)
      Case pbTaxObjId.pbObjIA : Return New alteviaIA1301(mDemo)
      ' With a 1 Jul cutoff, 30 Jun 2017 gives alteviaKS1502 and 1 Jul gives alteviaKS1701. The
      ' implementation-date path moves this cutoff to 11 Jul.
      Case pbTaxObjId.pbObjKS : If EffDate < New Date(mCatalogYear, 7, 1) Then Return New alteviaKS1502(mDemo) Else Return New alteviaKS1701(mDemo)
      Case pbTaxObjId.pbObjKY : Return New alteviaKY1701(mDemo)
      Case pbTaxObjId.pbObjLA : Return New alteviaLA1501(mDemo)
      ' Both ME modules are 2017 modules: dates before 4 Aug give alteviaME1701, and 4 Aug onward
      ' gives alteviaME1702.
      Case pbTaxObjId.pbObjME : If EffDate < New Date(mCatalogYear, 8, 4) Then Return New alteviaME1701(mDemo) Else Return New alteviaME1702(mDemo)
      Case pbTaxObjId.pbObjMD : Return New alteviaMD1701(mDemo)
      Case pbTaxObjId.pbObjMA : Return New alteviaMA1601(mDemo)
      Case pbTaxObjId.pbObjMI : Return New alteviaMI1701(mDemo)
      Case pbTaxObjId.pbObjMN : Return New alteviaMN1701(mDemo)
      Case pbTaxObjId.pbObjMS : Return New alteviaMS1501(mDemo)
      Case pbTaxObjId.pbObjMO : Return New alteviaMO1701(mDemo)
      Case pbTaxObjId.pbObjMT : Return New alteviaMT1501(mDemo)
      Case pbTaxObjId.pbObjNE : Return New alteviaNE1701(mDemo)
      Case pbTaxObjId.pbObjNV : Return New alteviaNV0701(mDemo)
      Case pbTaxObjId.pbObjNH : Return New alteviaNH0701(mDemo)
      Case pbTaxObjId.pbObjNJ : Return New alteviaNJ1701(mDemo)
      Case pbTaxObjId.pbObjNM : Return New alteviaNM1701(mDemo)
      Case pbTaxObjId.pbObjNY : If EffDate < New Date(mCatalogYear, 7, 1) Then Return New alteviaNY1701(mDemo) Else Return New alteviaNY1702(mDemo)
      Case pbTaxObjId.pbObjNC : Return New alteviaNC1701(mDemo)
      Case pbTaxObjId.pbObjND : Return New alteviaND1701(mDemo)
      Case pbTaxObjId.pbObjOH : Return New alteviaOH1701(mDemo)
      Case pbTaxObjId.pbObjOK : Return New alteviaOK1701(mDemo)
      Case pbTaxObjId.pbObjOR : Return New alteviaOR1701(mDemo)
      ' PA has no implementation-date case, so SelectByImplementationDate also ends up using this
      ' 1 Jul cutoff.
      Case pbTaxObjId.pbObjPA : If EffDate < New Date(mCatalogYear, 7, 1) Then Return New alteviaPA1601(mDemo) Else Return New alteviaPA1701(mDemo)
      Case pbTaxObjId.pbObjPR : Return New alteviaPR1501(mDemo)
      Case pbTaxObjId.pbObjRI : Return New alteviaRI1701(mDemo)
      Case pbTaxObjId.pbObjSD : Return New alteviaSD0701(mDemo)
      Case pbTaxObjId.pbObjSC : Return New alteviaSC1701(mDemo)
      Case pbTaxObjId.pbObjTN : Return New alteviaTN0701(mDemo)
      Case pbTaxObjId.pbObjTX : Return New alteviaTX0701(mDemo)
      Case pbTaxObjId.pbObjUT : Return New alteviaUT1501(mDemo)
      Case pbTaxObjId.pbObjVT : Return New alteviaVT1701(mDemo)
      Case pbTaxObjId.pbObjVA : Return New alteviaVA1501(mDemo)
      Case pbTaxObjId.pbObjWA : Return New alteviaWA0701(mDemo)
      Case pbTaxObjId.pbObjWV : Return New alteviaWV1601(mDemo)
      Case pbTaxObjId.pbObjWI : Return New alteviaWI1501(mDemo)
      Case pbTaxObjId.pbObjWY : Return New alteviaWY0701(mDemo)
      ' The none id returns an alteviaNoTaxObj object rather than Nothing.
      Case pbTaxObjId.pbObjNone : Return New alteviaNoTaxObj(mDemo)
      ' Only ids that passed IsValid but have no case above reach this line. An unknown id that
      ' fails IsValid throws "Not Authorized" instead.
      Case Else
        Throw New Exception("Invalid Tax Object Id")
    End Select
  End Function
  ''' <summary>
  ''' This lists only the taxes whose implementation cutoff differs from their effective cutoff.
  ''' As elsewhere, the cutoff day itself selects the newer module. For example, a KS ImpDate of
  ''' 10 Jul returns alteviaKS1502, while its effective-date cutoff of 1 Jul would already return
  ''' alteviaKS1701.
  ''' </summary>
  Overrides Function SelectByImplementationDate(ByVal ObjId As pbTaxObjId, ByVal ImpDate As Date) As ITaxObject
    ' Six taxes compare ImpDate with their own cutoffs, and each cutoff matches the implementation
    ' date of the revision that changed that tax. These cases create their modules here directly.
    Select Case ObjId
      ' An ImpDate of 2 Jan 2017 gives alteviaCO1502 and 3 Jan gives alteviaCO1701, whereas the
      ' effective-date path always returns alteviaCO1701.
      Case pbTaxObjId.pbObjCO : If ImpDate < New Date(mCatalogYear, 1, 3) Then Return New alteviaCO1502(mDemo) Else Return New alteviaCO1701(mDemo)
      Case pbTaxObjId.pbObjNY : If ImpDate < New Date(mCatalogYear, 7, 11) Then Return New alteviaNY1701(mDemo) Else Return New alteviaNY1702(mDemo)
      Case pbTaxObjId.pbObjKS : If ImpDate < New Date(mCatalogYear, 7, 11) Then Return New alteviaKS1502(mDemo) Else Return New alteviaKS1701(mDemo)
      Case pbTaxObjId.pbObjIL : If ImpDate < New Date(mCatalogYear, 7, 11) Then Return New alteviaIL1601(mDemo) Else Return New alteviaIL1701(mDemo)
      Case pbTaxObjId.pbObjID : If ImpDate < New Date(mCatalogYear, 7, 12) Then Return New alteviaID1601(mDemo) Else Return New alteviaID1701(mDemo)
      ' Any ImpDate before 15 Nov 2017 gives alteviaHI1601, a module that SelectByEffectivityDate
      ' never returns.
      Case pbTaxObjId.pbObjHI : If ImpDate < New Date(mCatalogYear, 11, 15) Then Return New alteviaHI1601(mDemo) Else Return New alteviaHI1701(mDemo)
      ' ImpDate is passed on as the effective date, so for every other tax both selectors choose
      ' the same module and the IsValid check still applies.
      Case Else
        Return SelectByEffectivityDate(ObjId, ImpDate)
    End Select
  End Function

  ''' <summary>
  ''' Returns the shared list itself, so a change made through it is seen by every caller.
  ''' </summary>
  Public Shared ReadOnly Property AvailableYears As List(Of Integer)
    Get
      Return mAvailableYears
    End Get
  End Property

  ''' <summary>
  ''' Returns the same shared list that the constructors hand to the base selector; element 0 is the
  ''' current revision.
  ''' </summary>
  Public Shared ReadOnly Property CatalogRevisions As List(Of ICatalogRevision)
    Get
      Return mCatalogRevisions
    End Get
  End Property
End Class
