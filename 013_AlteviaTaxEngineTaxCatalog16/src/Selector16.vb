' Builds the tax-object catalog for one tax year and picks the calculation object for each
' jurisdiction. A shared constructor fills two shared lists once: the available years and the
' revision history. Each instance constructor then takes the newest revision's code as its current
' revision and hands the shared revision list to the base class. Callers pick a tax object either
' by effective date or by implementation date. The implementation-date path handles four
' jurisdictions itself and sends every other id on to the effective-date selection.
Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects
''' <summary>
''' ClassInterfaceType.None stops COM from generating a class interface, so COM clients reach this
''' class only through interfaces it implements explicitly.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public NotInheritable Class Selector16
    Inherits Altevia.TaxEngine.TaxObjects.alteviaSelector

    ''' <summary>
    ''' Runs once, before the first instance is built or a shared member is read, so the lists are
    ''' always filled when a constructor reads mCatalogRevisions(0).
    ''' </summary>
    Shared Sub New()
        AddRevisionNotes()
    End Sub
    ''' <summary>
    ''' Kept newest first, so element 0 is always the current revision that the constructors copy
    ''' into mRevision.
    ''' </summary>
    Private Shared mCatalogRevisions As List(Of ICatalogRevision)
    Private Shared mAvailableYears As List(Of Integer)
    ''' <summary>
    ''' Sets the catalog's tax year and is also the year used in every revision code and revision
    ''' date below.
    ''' </summary>
    Private Const mCatalogYear As Integer = 2016

    ''' <summary>
    ''' Creates the license check from an empty path and then runs the same setup as the path
    ''' overload.
    ''' </summary>
    Public Sub New()
        Init("")
    End Sub

    Public Sub New(ByVal LicPath As String)
        Init(LicPath)
    End Sub
    ''' <summary>
    ''' This demo/region overload does not call Init, so it creates no LicCheck and sets no help
    ''' file. It calls PbInitialize instead of Initialize, then sets the same revision and year
    ''' fields as Init.
    ''' </summary>
    Public Sub New(ByVal Demo As Boolean, ByVal region As Integer)
        mRegion = region
        mDemo = Demo
        PbInitialize()
        ' Element 0 is the last-built-first entry, the "-B.5" revision.
        mRevision = mCatalogRevisions(0).RevisionCode
        MyBase.mCatalogRevisions = mCatalogRevisions
        mTaxYear = mCatalogYear
    End Sub

    ''' <summary>
    ''' The base field gets the same shared list object as mCatalogRevisions, so every instance
    ''' reports one common revision history.
    ''' </summary>
    Private Sub Init(ByVal LicPath As String)
        mLic = New LicCheck(LicPath)
        mHelpFile = "TheHelpFile"
        Initialize()
        MyBase.mCatalogRevisions = mCatalogRevisions
        mRevision = mCatalogRevisions(0).RevisionCode
        mTaxYear = mCatalogYear
    End Sub

    Private Shared Sub AddRevisionNotes()
        ' The null guards only matter on the first call, and only the shared constructor calls
        ' this method, so the year is added once.
        If mAvailableYears Is Nothing Then mAvailableYears = New List(Of Integer)
        If mCatalogRevisions Is Nothing Then mCatalogRevisions = New List(Of ICatalogRevision)

        mAvailableYears.Add(mCatalogYear)


        ' Entries are appended newest first. A newer revision must go before this block so that
        ' index 0, and therefore mRevision, stays current. Each code is built by concatenation, so
        ' with a year of 2016 this one becomes "2016-B.5".
        Dim rev As New AlteviaCatalogRevision
        With rev
            .Note = "Corrects ND default supplemental rate to 1.84%"
            .ImplementationDate = New Date(mCatalogYear, 7, 22)
            .EffectiveDate = New Date(mCatalogYear, 7, 1)
            .ReleaseDate = New Date(mCatalogYear, 7, 22)
            .RevisionCode = mCatalogYear.ToString & "-B.5"
        End With
        mCatalogRevisions.Add(rev)

        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Idaho new w/h tables."
            .ImplementationDate = New Date(mCatalogYear, 7, 6)
            .EffectiveDate = New Date(mCatalogYear, 7, 6)
            .ReleaseDate = New Date(mCatalogYear, 7, 6)
            .RevisionCode = mCatalogYear.ToString & "-B.4"
        End With
        mCatalogRevisions.Add(rev)


        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Changes Philidelphia city rates."
            .ImplementationDate = New Date(mCatalogYear, 7, 1)
            .EffectiveDate = New Date(mCatalogYear, 7, 1)
            .ReleaseDate = New Date(mCatalogYear, 7, 1)
            .RevisionCode = mCatalogYear.ToString & "-B.3"
        End With
        mCatalogRevisions.Add(rev)

        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Fixes bug for CT; A, D, or F filers."
            .ImplementationDate = New Date(mCatalogYear, 2, 29)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 2, 29)
            .RevisionCode = mCatalogYear.ToString & "-B.2"
        End With
        mCatalogRevisions.Add(rev)


        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Change for AK"
            .ImplementationDate = New Date(mCatalogYear, 1, 14)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 1, 14)
            .RevisionCode = mCatalogYear.ToString & "-B"
        End With
        mCatalogRevisions.Add(rev)

        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Change for special Toyota rates in KY and OH"
            .ImplementationDate = New Date(mCatalogYear, 1, 8)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 1, 8)
            .RevisionCode = mCatalogYear.ToString & "-A.4"
        End With
        mCatalogRevisions.Add(rev)


        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Change for Missouri and West Virginia Cities"
            .ImplementationDate = New Date(mCatalogYear, 1, 4)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            .ReleaseDate = New Date(mCatalogYear, 1, 4)
            .RevisionCode = mCatalogYear.ToString & "-A.3"
        End With
        mCatalogRevisions.Add(rev)

        rev = New AlteviaCatalogRevision
        With rev
            .Note = "New Release for 2016; See Help|Revision History for details."
            .ImplementationDate = New Date(mCatalogYear, 1, 1)
            .EffectiveDate = New Date(mCatalogYear, 1, 1)
            ' This is the only entry whose release date falls in the year before the catalog year.
            ' Its implementation and effective dates open the catalog year.
            .ReleaseDate = New Date(mCatalogYear - 1, 12, 26)
            .RevisionCode = mCatalogYear.ToString & "-A.2"
        End With
        mCatalogRevisions.Add(rev)

    End Sub


    ''' <summary>
    ''' Returns a new tax object for ObjId, built with this instance's demo flag. Most ids map to
    ''' one fixed class; Idaho and Pennsylvania switch class on EffDate.
    ''' </summary>
    Public Overrides Function SelectByEffectivityDate(ByVal ObjId As pbInterfaces2.pbTaxObjId, ByVal EffDate As Date) As pbInterfaces2.ITaxObject
        Dim RetObj As WorkingObject
        ' Fed and NoTaxObject skip the license check. Any other id must pass IsValid, or "Not
        ' Authorized" is thrown before any object is built.
        If ObjId <> pbTaxObjId.NoTaxObject AndAlso ObjId <> pbTaxObjId.Fed AndAlso Not IsValid(ObjId) Then
            Throw New Exception("Not Authorized")
        End If

        Select Case ObjId
            Case pbTaxObjId.Fed
                RetObj = New alteviaFed1601(mDemo)
            Case pbTaxObjId.AL
                RetObj = New alteviaAL1501(mDemo)
            Case pbTaxObjId.AK
                RetObj = New alteviaAK1601(mDemo)
            Case pbTaxObjId.AZ
                RetObj = New alteviaAZ1501(mDemo)
            Case pbTaxObjId.AR
                RetObj = New alteviaAR1502(mDemo)
            Case pbTaxObjId.CA
                RetObj = New alteviaCA1601(mDemo)
            Case pbTaxObjId.Co
                RetObj = New alteviaCO1502(mDemo)
            Case pbTaxObjId.CT
                RetObj = New alteviaCT1601(mDemo)
            Case pbTaxObjId.DE
                RetObj = New alteviaDE1401(mDemo)
            Case pbTaxObjId.DC
                RetObj = New alteviaDC1601(mDemo)
            Case pbTaxObjId.FL
                RetObj = New alteviaFL0701(mDemo)
            Case pbTaxObjId.GA
                RetObj = New alteviaGA1501(mDemo)
            Case pbTaxObjId.HI
                RetObj = New alteviaHI1601(mDemo)
            Case pbTaxObjId.ID
                ' The cutoff equals the effective date of the "-B.4" Idaho revision. An EffDate at
                ' or after that day, including any time later on that day, gets ID1601, and an
                ' EffDate one day earlier gets ID1502.
                If EffDate >= New Date(2016, 7, 6) Then
                    RetObj = New alteviaID1601(mDemo)
                Else
                    RetObj = New alteviaID1502(mDemo)

                End If
            Case pbTaxObjId.IL
                RetObj = New alteviaIL1601(mDemo)
            Case pbTaxObjId.IN
                RetObj = New alteviaIN1502(mDemo)
            Case pbTaxObjId.IA
                RetObj = New alteviaIA1301(mDemo)
            Case pbTaxObjId.KS
                RetObj = New alteviaKS1502(mDemo)
            Case pbTaxObjId.KY
                RetObj = New alteviaKY1601(mDemo)
            Case pbTaxObjId.LA
                RetObj = New alteviaLA1501(mDemo)
            Case pbTaxObjId.ME
                RetObj = New alteviaME1601(mDemo)
            Case pbTaxObjId.MD
                RetObj = New alteviaMD1601(mDemo)
            Case pbTaxObjId.MA
                RetObj = New alteviaMA1601(mDemo)
            Case pbTaxObjId.MI
                RetObj = New alteviaMI1501(mDemo)
            Case pbTaxObjId.MN
                RetObj = New alteviaMN1601(mDemo)
            Case pbTaxObjId.MS
                RetObj = New alteviaMS1501(mDemo)
            Case pbTaxObjId.MO
                RetObj = New alteviaMO1601(mDemo)
            Case pbTaxObjId.MT
                RetObj = New alteviaMT1501(mDemo)
            Case pbTaxObjId.NE
                RetObj = New alteviaNE1501(mDemo)
            Case pbTaxObjId.NV
                RetObj = New alteviaNV0701(mDemo)
            Case pbTaxObjId.NH
                RetObj = New alteviaNH0701(mDemo)
            Case pbTaxObjId.NJ
                RetObj = New alteviaNJ1601(mDemo)
            Case pbTaxObjId.NM
                RetObj = New alteviaNM1601(mDemo)
            Case pbTaxObjId.NY
                RetObj = New alteviaNY1601(mDemo)
            Case pbTaxObjId.NC
                RetObj = New alteviaNC1601(mDemo)
            Case pbTaxObjId.ND
                RetObj = New alteviaND1602(mDemo)
            Case pbTaxObjId.OH
                RetObj = New alteviaOH1601(mDemo)
            Case pbTaxObjId.OK
                RetObj = New alteviaOK1601(mDemo)
            Case pbTaxObjId.OR
                RetObj = New alteviaOR1601(mDemo)
            Case pbTaxObjId.PA
                ' Same pattern as Idaho, with the cutoff at the effective date of the "-B.3"
                ' Philadelphia revision.
                If EffDate >= New Date(2016, 7, 1) Then
                    RetObj = New alteviaPA1601(mDemo)
                Else
                    RetObj = New alteviaPA1502(mDemo)

                End If
            Case pbTaxObjId.PR
                RetObj = New alteviaPR1501(mDemo)
            Case pbTaxObjId.RI
                RetObj = New alteviaRI1601(mDemo)
            Case pbTaxObjId.SD
                RetObj = New alteviaSD0701(mDemo)
            Case pbTaxObjId.SC
                RetObj = New alteviaSC1501(mDemo)
            Case pbTaxObjId.TN
                RetObj = New alteviaTN0701(mDemo)
            Case pbTaxObjId.TX
                RetObj = New alteviaTX0701(mDemo)
            Case pbTaxObjId.UT
                RetObj = New alteviaUT1501(mDemo)
            Case pbTaxObjId.VT
                RetObj = New alteviaVT1601(mDemo)
            Case pbTaxObjId.VA
                RetObj = New alteviaVA1501(mDemo)
            Case pbTaxObjId.WA
                RetObj = New alteviaWA0701(mDemo)
            Case pbTaxObjId.WV
                RetObj = New alteviaWV1601(mDemo)
            Case pbTaxObjId.WI
                RetObj = New alteviaWI1501(mDemo)
            Case pbTaxObjId.WY
                RetObj = New alteviaWY0701(mDemo)
            Case pbTaxObjId.NoTaxObject
                RetObj = New alteviaNoTaxObj(mDemo)
            ' Reached by an authorized id that has no case here.
            Case Else
                Throw New Exception("Invalid Tax Object Id")
        End Select
        Return RetObj
    End Function

    ''' <summary>
    ''' Builds MO, WV, AK and ND objects itself, switching class at the implementation dates of
    ''' revisions "-A.3", "-A.3", "-B" and "-B.5". These four returns happen before, and without,
    ''' the IsValid check done in SelectByEffectivityDate. Every other id falls through to
    ''' SelectByEffectivityDate, with ImpDate used as the effective date.
    ''' </summary>
    Public Overrides Function SelectByImplementationDate(ObjId As pbInterfaces2.pbTaxObjId, ImpDate As Date) As pbInterfaces2.ITaxObject
        'Adjust any states that have different tables depending upon the implementation date
        Select Case ObjId
            Case pbTaxObjId.MO
                If ImpDate < New Date(2016, 1, 4) Then Return New alteviaMO1502(mDemo) Else Return New alteviaMO1601(mDemo)
            Case pbTaxObjId.WV
                If ImpDate < New Date(2016, 1, 4) Then Return New alteviaWV1501(mDemo) Else Return New alteviaWV1601(mDemo)

            Case pbTaxObjId.AK
                If ImpDate < New Date(2016, 1, 14) Then Return New alteviaAK1501(mDemo) Else Return New alteviaAK1601(mDemo)

            Case pbTaxObjId.ND
                ' An ImpDate before the "-B.5" implementation gets ND1601. The effective-date path
                ' always returns ND1602, so only this path still reaches ND1601.
                If ImpDate < New Date(2016, 7, 22) Then Return New alteviaND1601(mDemo) Else Return New alteviaND1602(mDemo)
        End Select

        'if we get this far then just signal EffectiveDate selection
        Return SelectByEffectivityDate(ObjId, ImpDate)
    End Function

    ''' <summary>
    ''' Returns the shared list object itself rather than a copy, so changes a caller makes are seen
    ''' by every instance.
    ''' </summary>
    Public Shared ReadOnly Property AvailableYears As List(Of Integer)
        Get
            Return mAvailableYears
        End Get
    End Property
    ''' <summary>
    ''' This is the same list object held in the base field, so changing it also changes the
    ''' revision history each instance reports.
    ''' </summary>
    Public Shared ReadOnly Property CatalogRevisions As List(Of ICatalogRevision)
        Get
            Return mCatalogRevisions
        End Get
    End Property

End Class
