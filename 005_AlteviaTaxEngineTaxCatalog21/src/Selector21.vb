' Builds and serves the 2021 tax-object catalog, choosing which jurisdiction calculator to create
' for a tax object id and a date. The shared constructor fills one shared revision list, newest
' first, before any instance exists, so every instance constructor can read its first entry as the
' current revision code. SelectByEffectivityDate is the main table, with date splits for NY and
' OH. SelectByImplementationDate first pins a few jurisdictions to older calculators by
' implementation date, then falls back to the effectivity table. With Option Compare Text, string
' comparisons in this file ignore case.
Option Compare Text

Imports Altevia.TaxEngine.pbInterfaces2
Imports System
Imports Altevia.TaxEngine.TaxObjects
Imports System.Runtime.InteropServices

''' <summary>
''' With ClassInterfaceType.None, COM generates no class interface, so COM clients reach this
''' selector only through the interfaces it implements.
''' </summary>
<ClassInterface(ClassInterfaceType.None)> _
Public NotInheritable Class Selector21
    Inherits alteviaSelector

    ''' <summary>
    ''' Shared by all instances and filled once by the shared constructor, newest revision first;
    ''' index 0 is taken as the current revision code.
    ''' </summary>
    Private Shared mCatalogRevisions As List(Of ICatalogRevision)
    ''' <summary>
    ''' Years this catalog serves; AddRevisionNotes adds only mCatalogYear.
    ''' </summary>
    Private Shared mAvailableYears As List(Of Integer)
    ''' <summary>
    ''' Every cutoff date in the selectors and most revision dates are built from this year, so
    ''' changing it moves them all; the EffectiveDate and ReleaseDate of the 2021-X and 2021-Y
    ''' revisions are fixed at 2022 instead.
    ''' </summary>
    Private Const mCatalogYear As Integer = 2021

    ''' <summary>
    ''' Shared setup for the licensed constructors: builds the license checker, runs the base
    ''' initialization, then sets the revision and tax year. For example, with the list as built
    ''' below, mRevision becomes "2021-Y".
    ''' </summary>
    Private Sub Init(ByVal LicPath As String)
        mLic = New LicCheck(LicPath)
        mHelpFile = "TheHelpFile"
        MyBase.Initialize()
        ' List is a reference type, so the base class refers to the same shared list object as
        ' this class.
        MyBase.mCatalogRevisions = mCatalogRevisions
        ' Relies on the shared constructor having already filled the list; with an empty list this
        ' index would throw.
        mRevision = mCatalogRevisions(0).RevisionCode
        mTaxYear = mCatalogYear
    End Sub

    Public Sub New()
        ' An empty path is passed straight to LicCheck.
        Init("")
    End Sub

    Public Sub New(ByVal LicPath As String)
        Init(LicPath)
    End Sub

    ''' <summary>
    ''' Sets the region and demo flag before PbInitialize, unlike the other constructors, and
    ''' creates no LicCheck here. The revision and year are set the same way as in Init.
    ''' </summary>
    Public Sub New(ByVal Demo As Boolean, ByVal region As Integer)
        mRegion = region
        mDemo = Demo
        MyBase.PbInitialize()
        mRevision = mCatalogRevisions(0).RevisionCode
        MyBase.mCatalogRevisions = mCatalogRevisions
        mTaxYear = mCatalogYear
    End Sub

#Region " Revision Notes "
    ''' <summary>
    ''' Runs once, before the first instance is built or a shared member is used, so the revision
    ''' list is ready when the constructors index it.
    ''' </summary>
    Shared Sub New()
        AddRevisionNotes()
    End Sub

    ''' <summary>
    ''' Appends to the shared lists, creating them when they are Nothing. Revisions are added in
    ''' descending implementation-date order so that index 0 is the latest (2021-Y, Dec 31). Entries
    ''' with the same implementation date keep the order written: 2021-A.5 comes before A.4, and A.3
    ''' through A comes last.
    ''' </summary>
    Private Shared Sub AddRevisionNotes()
        If mAvailableYears Is Nothing Then mAvailableYears = New List(Of Integer)
        If mCatalogRevisions Is Nothing Then mCatalogRevisions = New List(Of ICatalogRevision)

        Dim rev As AlteviaCatalogRevision

        ' Each call appends another copy of the year; only the shared constructor calls this.
        mAvailableYears.Add(mCatalogYear)

        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Old W-4 rules with new rules for CO."
            ' Dec 31 is the only implementation date that SelectByImplementationDate maps to
            ' alteviaCO2101 for CO. From Dec 30 on it still gives the Fed2109 calculator, and ND
            ' falls back to ND2101.
            .ImplementationDate = New Date(mCatalogYear, 12, 31)
            .EffectiveDate = New Date(2022, 1, 1)
            .ReleaseDate = New Date(2022, 1, 1)
            .RevisionCode = "2021-Y"
        End With
        mCatalogRevisions.Add(rev)

        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Old W-4 rules for Fed and both CO and ND"
            ' Dec 30 is the implementation date on which SelectByImplementationDate gives
            ' alteviaCO1901 and alteviaND2109, and from which it gives alteviaFed2109.
            .ImplementationDate = New Date(mCatalogYear, 12, 30)
            .EffectiveDate = New Date(2022, 1, 1)
            .ReleaseDate = New Date(2022, 1, 1)
            .RevisionCode = "2021-X"
        End With
        mCatalogRevisions.Add(rev)

        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Corrects Maine to recognize HSA as a pre-tax deduction."
            .ImplementationDate = New Date(mCatalogYear, 11, 22)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 11, 22)
            .RevisionCode = "2021-C.1"
        End With
        mCatalogRevisions.Add(rev)

        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Updates Ohio W/H method."
            .ImplementationDate = New Date(mCatalogYear, 9, 1)
            .EffectiveDate = New Date(mCatalogYear, 9, 1)
            .ReleaseDate = New Date(mCatalogYear, 8, 19)
            .RevisionCode = "2021-C"
        End With
        mCatalogRevisions.Add(rev)

        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Updates Kansas W/H tables"
            .ImplementationDate = New Date(mCatalogYear, 7, 20)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 7, 20)
            .RevisionCode = "2021-B.1"
        End With
        mCatalogRevisions.Add(rev)

        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Updates New York and Idaho W/H tables"
            .ImplementationDate = New Date(mCatalogYear, 7, 1)
            .EffectiveDate = New Date(mCatalogYear, 7, 1)
            .ReleaseDate = New Date(mCatalogYear, 7, 7)
            .RevisionCode = "2021-B"
        End With
        mCatalogRevisions.Add(rev)

        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Updates NM supplemental rate."
            .ImplementationDate = New Date(mCatalogYear, 6, 29)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 6, 29)
            .RevisionCode = "2021-A.7"
        End With
        mCatalogRevisions.Add(rev)

        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Updates SC state withholding tables."
            .ImplementationDate = New Date(mCatalogYear, 6, 8)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 6, 8)
            .RevisionCode = "2021-A.6"
        End With
        mCatalogRevisions.Add(rev)

        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Updates Cincinnati income tax rate (live in)."
            .ImplementationDate = New Date(mCatalogYear, 3, 9)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 3, 9)
            .RevisionCode = "2021-A.5"
        End With
        mCatalogRevisions.Add(rev)

        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Updates NY state withholding tables."
            .ImplementationDate = New Date(mCatalogYear, 3, 9)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 3, 9)
            .RevisionCode = "2021-A.4"
        End With
        mCatalogRevisions.Add(rev)

        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Updates CT, NJ and RD. See Help|Revision History for details."
            .ImplementationDate = New Date(mCatalogYear, 1, 1)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 1, 13)
            .RevisionCode = "2021-A.3"
        End With
        mCatalogRevisions.Add(rev)

        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Updates PFL for NY and adds a new PFML CT. See Help|Revision History for details."
            .ImplementationDate = New Date(mCatalogYear, 1, 1)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 1, 13)
            .RevisionCode = "2021-A.2"
        End With
        mCatalogRevisions.Add(rev)

        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Changes for IL, NM, OR, RI and VT.  See Help|Revision History for details."
            .ImplementationDate = New Date(mCatalogYear, 1, 1)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 1, 12)
            .RevisionCode = "2021-A.1"
        End With
        mCatalogRevisions.Add(rev)

        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Changes for IL, NM, OR, RI and VT.  See Help|Revision History for details."
            .ImplementationDate = New Date(mCatalogYear, 1, 1)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 1, 1)
            .RevisionCode = "2021-A"
        End With
        mCatalogRevisions.Add(rev)

    End Sub
#End Region

    ''' <summary>
    ''' Fed and NoTaxObj are always allowed. Every other id must pass the base IsValid check, or
    ''' "Not Authorized" is thrown before any calculator is made. Each case builds a new calculator
    ''' and passes the instance's demo flag; an id with no case throws "Invalid Tax Object Id".
    ''' </summary>
    Public Overrides Function SelectByEffectivityDate(ByVal ObjId As pbInterfaces2.pbTaxObjId, ByVal EffDate As Date) As pbInterfaces2.ITaxObject
        If (ObjId <> pbTaxObjId.Fed AndAlso ObjId <> pbTaxObjId.NoTaxObj) Then
            If Not IsValid(ObjId) Then
                Throw New Exception("Not Authorized")
            End If
        End If

        Select Case ObjId
            Case pbTaxObjId.Fed
                Return New alteviaFed2101(mDemo)
            Case pbTaxObjId.AL
                Return New alteviaAL2101(mDemo)
            Case pbTaxObjId.AK
                Return New alteviaAK2001(mDemo)
            Case pbTaxObjId.AZ
                Return New alteviaAZ1501(mDemo)
            Case pbTaxObjId.AR
                Return New alteviaAR2101(mDemo)
            Case pbTaxObjId.CA
                Return New alteviaCA2101(mDemo)
            Case pbTaxObjId.CO
                Return New alteviaCO2101(mDemo)
            Case pbTaxObjId.CT
                Return New alteviaCT2101(mDemo)
            Case pbTaxObjId.DE
                Return New alteviaDE1401(mDemo)
            Case pbTaxObjId.DC
                Return New alteviaDC2001(mDemo)
            Case pbTaxObjId.FL
                Return New alteviaFL0701(mDemo)
            Case pbTaxObjId.GA
                Return New alteviaGA1901(mDemo)
            Case pbTaxObjId.HI
                Return New alteviaHI2101(mDemo)
            Case pbTaxObjId.ID
                Return New alteviaID2101(mDemo)
            Case pbTaxObjId.IN
                Return New alteviaIN1901(mDemo)
            Case pbTaxObjId.IL
                Return New alteviaIL2101(mDemo)
            Case pbTaxObjId.IA
                Return New alteviaIA2101(mDemo)
            Case pbTaxObjId.KS
                Return New alteviaKS2101(mDemo)
            Case pbTaxObjId.KY
                Return New alteviaKY2101(mDemo)
            Case pbTaxObjId.LA
                Return New alteviaLA1801(mDemo)
            Case pbTaxObjId.ME
                Return New alteviaME2101(mDemo)
            Case pbTaxObjId.MD
                Return New alteviaMD2002(mDemo)
            Case pbTaxObjId.MA
                Return New alteviaMA2001(mDemo)
            Case pbTaxObjId.MI
                Return New alteviaMI2101(mDemo)
            Case pbTaxObjId.MN
                Return New alteviaMN2001(mDemo)
            Case pbTaxObjId.MS
                Return New alteviaMS2001(mDemo)
            Case pbTaxObjId.MO
                Return New alteviaMO2101(mDemo)
            Case pbTaxObjId.MT
                Return New alteviaMT1901(mDemo)
            Case pbTaxObjId.NE
                Return New alteviaNE1701(mDemo)
            Case pbTaxObjId.NV
                Return New alteviaNV0701(mDemo)
            Case pbTaxObjId.NH
                Return New alteviaNH0701(mDemo)
            Case pbTaxObjId.NJ
                Return New alteviaNJ2101(mDemo)
            Case pbTaxObjId.NM
                Return New alteviaNM2101(mDemo)
            Case pbTaxObjId.NY
                ' EffDate is compared with its time of day, so the cut falls exactly at midnight.
                ' June 30 at 23:59 gives NY2102, and any time on July 1 gives NY2103.
                If EffDate < New Date(mCatalogYear, 7, 1) Then
                    Return New alteviaNY2102(mDemo)
                Else
                    Return New alteviaNY2103(mDemo)
                End If
            Case pbTaxObjId.NC
                Return New alteviaNC2101(mDemo)
            Case pbTaxObjId.ND
                Return New alteviaND2101(mDemo)
            Case pbTaxObjId.OH
                ' Same midnight cut on Sept 1: Aug 31 gives OH2101 and Sept 1 gives OH2102.
                If EffDate < New Date(mCatalogYear, 9, 1) Then
                    Return New alteviaOH2101(mDemo)
                Else
                    Return New alteviaOH2102(mDemo)
                End If
            Case pbTaxObjId.OK
                Return New alteviaOK1801(mDemo)
            Case pbTaxObjId.OR
                Return New alteviaOR2101(mDemo)
            Case pbTaxObjId.PA
                Return New alteviaPA1802(mDemo)
            Case pbTaxObjId.PR
                Return New alteviaPR1501(mDemo)
            Case pbTaxObjId.RI
                Return New alteviaRI2101(mDemo)
            Case pbTaxObjId.SD
                Return New alteviaSD0701(mDemo)
            Case pbTaxObjId.SC
                Return New alteviaSC2201(mDemo)
            Case pbTaxObjId.TN
                Return New alteviaTN0701(mDemo)
            Case pbTaxObjId.TX
                Return New alteviaTX0701(mDemo)
            Case pbTaxObjId.UT
                Return New alteviaUT1801(mDemo)
            Case pbTaxObjId.VT
                Return New alteviaVT2101(mDemo)
            Case pbTaxObjId.VA
                Return New alteviaVA1901(mDemo)
            Case pbTaxObjId.WA
                Return New alteviaWA2101(mDemo)
            Case pbTaxObjId.WV
                Return New alteviaWV1601(mDemo)
            Case pbTaxObjId.WI
                Return New alteviaWI1501(mDemo)
            Case pbTaxObjId.WY
                Return New alteviaWY0701(mDemo)
            Case pbTaxObjId.NoTaxObj
                Return New alteviaNoTaxObj(mDemo)
            Case Else
                Throw New Exception("Invalid Tax Object Id")
        End Select
    End Function

    ''' <summary>
    ''' Gives the calculator that was in force on a given implementation date. Only the
    ''' jurisdictions listed here have their own cutoffs. Any case that does not return here, and
    ''' any other id, drops through to SelectByEffectivityDate, with ImpDate passed as the
    ''' effectivity date.
    ''' </summary>
    Public Overrides Function SelectByImplementationDate(ByVal ObjId As pbInterfaces2.pbTaxObjId, ByVal ImpDate As Date) As pbInterfaces2.ITaxObject
        ' The time is dropped so that the equality tests against Dec 30 and Dec 31 below can
        ' match. Without this, Dec 30 at 08:00 would fail the CO and ND equality tests and fall
        ' through.
        ImpDate = ImpDate.Date

        Select Case ObjId

            Case pbTaxObjId.Fed
                ' Before Dec 30 nothing is returned here, so the fallback gives alteviaFed2101.
                ' Dec 30 or later gives alteviaFed2109.
                If ImpDate >= New Date(mCatalogYear, 12, 30) Then Return New alteviaFed2109(mDemo)

            Case pbTaxObjId.CO
                ' Only Dec 30 and Dec 31 are handled here; any other date falls through to the
                ' effectivity table, which also gives alteviaCO2101.
                If ImpDate = New Date(mCatalogYear, 12, 30) Then
                    Return New alteviaCO1901(mDemo)
                ElseIf ImpDate = New Date(mCatalogYear, 12, 31) Then
                    Return New alteviaCO2101(mDemo)
                End If

            Case pbTaxObjId.ND
                ' ND is handled fully here: Dec 30 gives ND2109, and every other date, including
                ' Dec 31, gives ND2101.
                If ImpDate = New Date(mCatalogYear, 12, 30) Then
                    Return New alteviaND2109(mDemo)
                Else
                    Return New alteviaND2101(mDemo)
                End If

            Case pbTaxObjId.ME
                ' The cutoff date itself still gets the older calculator: Nov 22 gives ME2001, and
                ' Nov 23 gives ME2101.
                If ImpDate <= New Date(mCatalogYear, 11, 22) Then
                    Return New alteviaME2001(mDemo)
                Else
                    Return New alteviaME2101(mDemo)
                End If

            Case pbTaxObjId.ID
                ' Inclusive like ME: July 1 gives ID2001, and July 2 gives ID2101.
                If ImpDate <= New Date(mCatalogYear, 7, 1) Then
                    Return New alteviaID2001(mDemo)
                Else
                    Return New alteviaID2101(mDemo)
                End If

            Case pbTaxObjId.KS
                ' Inclusive: July 20 gives KS1701, and July 21 gives KS2101.
                If ImpDate <= New Date(mCatalogYear, 7, 20) Then
                    Return New alteviaKS1701(mDemo)
                Else
                    Return New alteviaKS2101(mDemo)
                End If
            Case pbTaxObjId.NY
                ' Three bands: Mar 9 or earlier gives NY2101, Mar 10 to June 30 gives NY2102, and
                ' July 1 onward gives NY2103. The second and third bands match the effectivity
                ' split.
                If ImpDate <= New Date(mCatalogYear, 3, 9) Then
                    Return New alteviaNY2101(mDemo)
                ElseIf ImpDate < New Date(mCatalogYear, 7, 1) Then
                    Return New alteviaNY2102(mDemo)
                Else
                    Return New alteviaNY2103(mDemo)
                End If

        End Select

        ' For example, OH with an implementation date of Sept 1 reaches this line and gets OH2102
        ' from the effectivity table. This fallback is also where the IsValid check applies.
        Return SelectByEffectivityDate(ObjId, ImpDate)
    End Function

    ''' <summary>
    ''' Returns the shared list itself, not a copy, so changes made by a caller are seen by every
    ''' user of this class.
    ''' </summary>
    Public Shared ReadOnly Property AvailableYears() As System.Collections.Generic.List(Of Integer)
        Get
            Return mAvailableYears
        End Get
    End Property

    ''' <summary>
    ''' Returns the same shared list that the instances hand to the base class, ordered newest
    ''' revision first.
    ''' </summary>
    Public Shared ReadOnly Property CatalogRevisions() As List(Of ICatalogRevision)
        Get
            Return mCatalogRevisions
        End Get
    End Property

End Class
