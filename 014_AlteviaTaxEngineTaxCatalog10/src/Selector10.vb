' Provides the tax-object factory for one catalog year: it runs the license check, then hands out
' per-jurisdiction tax objects chosen by jurisdiction id and date. A shared constructor builds the
' revision list and the year list once, newest revision first. Each instance hands that list to
' its base class and takes the first entry's code as its current revision. The licensed
' constructors run the check through LicCheck before base initialization, while the demo
' constructor skips it and takes its region from the caller. SelectByImplementationDate settles
' the jurisdictions whose choice depends on implementation date and passes all others to
' SelectByEffectivityDate, which checks authorization and picks the class.
Option Explicit On
Option Strict On

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

''' <summary>
''' Selects all the available Tax Objects defined in the 2010 Tax Catalog
''' </summary>
''' <remarks></remarks>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> Public NotInheritable Class Selector10
    Inherits alteviaSelector
    ''' <summary>
    ''' Shared by all instances and filled once by AddRevisionNotes; entries are added newest first,
    ''' so index 0 holds the most recent revision code.
    ''' </summary>
    Private Shared mCatalogRevisions As List(Of ICatalogRevision)

    ''' <summary>
    ''' Holds only the catalog year constant, added by AddRevisionNotes.
    ''' </summary>
    Private Shared mAvailableYears As List(Of Integer)

    Private Const mCatalogYear As Integer = 2010

    ''' <summary>
    ''' Runs once before the class is first used, so the revision list exists before any instance
    ''' constructor reads Item(0).
    ''' </summary>
    Shared Sub New()
        AddRevisionNotes()
    End Sub

    Public Sub New()
        MyBase.New()
        ' Note: The record for revision notes should be added whenever 
        ' the Catalog is revised and should be done immediatly after
        ' any changes have been checked into the repository 

        Init("")
    End Sub

    Public Sub New(ByVal LicPath As String)
        MyBase.New()
        Init(LicPath)
    End Sub

    ''' <summary>
    ''' Creates a demo selector
    ''' </summary>
    ''' <param name="Demo"></param>
    '''<param name="region"> The CPI Region for this selector</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Demo As Boolean, ByVal region As Integer)
        ' No license check happens in this constructor; region and demo flag come straight from
        ' the caller, and PbInitialize is called instead of Initialize.
        mRegion = region
        mDemo = Demo
        mTaxYear = mCatalogYear
        MyBase.PbInitialize() ' Initializes the PB Calendar
        MyBase.mCatalogRevisions = mCatalogRevisions
        mRevision = mCatalogRevisions.Item(0).RevisionCode
    End Sub


    Private Sub Init(ByVal LicPath As String)
        ' Creating the LicCheck runs the file check at once; a missing file throws out of this
        ' constructor, so Initialize is never reached.
        mLic = New LicCheck(LicPath)
        mHelpFile = "TheHelpFile"

        MyBase.Initialize()

        ' Reading Item(0) relies on the shared constructor having added at least one revision.
        mRevision = mCatalogRevisions.Item(0).RevisionCode
        MyBase.mCatalogRevisions = mCatalogRevisions
        mTaxYear = mCatalogYear

    End Sub

    Private Shared Sub AddRevisionNotes()
        ' The lists are created only when absent, and each call appends the same entries to them.
        If mAvailableYears Is Nothing Then mAvailableYears = New List(Of Integer)
        If mCatalogRevisions Is Nothing Then mCatalogRevisions = New List(Of ICatalogRevision)
        ' Note: The record for revision notes should be added whenever 
        ' the Catalog is revised and should be done immediatly after
        ' any changes have been checked into the repository 
        mAvailableYears.Add(mCatalogYear)
        ' Revisions must be added newest first because instances take Item(0) as their current
        ' revision code, so a new revision belongs before this block.
        Dim rev As New AlteviaCatalogRevision
        With rev
            .Note = "Change for New York City *"
            .ImplementationDate = DateChange.ChangeDate("9-1-2010")
            .EffectiveDate = DateChange.ChangeDate("9-1-2010")
            .ReleaseDate = DateChange.ChangeDate("8-16-2010")
            .RevisionCode = "2010-C"
        End With
        mCatalogRevisions.Add(CType(rev, ICatalogRevision))

        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Change for Arizona"
            .ImplementationDate = DateChange.ChangeDate("7-1-2010")
            .EffectiveDate = DateChange.ChangeDate("7-1-2010")
            .ReleaseDate = DateChange.ChangeDate("5-1-2010")
            .RevisionCode = "2010-B.2"
        End With
        mCatalogRevisions.Add(CType(rev, ICatalogRevision))

        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Change for Connecticut"
            .ImplementationDate = DateChange.ChangeDate("6-1-2010")
            .EffectiveDate = DateChange.ChangeDate("1-1-2010")
            .ReleaseDate = DateChange.ChangeDate("6-1-2010")
            .RevisionCode = "2010-B.1"
        End With
        mCatalogRevisions.Add(CType(rev, ICatalogRevision))

        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Change for Oregon"
            .ImplementationDate = DateChange.ChangeDate("4-1-2010")
            .EffectiveDate = DateChange.ChangeDate("1-1-2010")
            .ReleaseDate = DateChange.ChangeDate("4-1-2010")
            .RevisionCode = "2010-B"
        End With
        mCatalogRevisions.Add(CType(rev, ICatalogRevision))

        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Changes for DC, OK, "
            .ImplementationDate = DateChange.ChangeDate("1-31-2010")
            .EffectiveDate = DateChange.ChangeDate("1-1-2010")
            .ReleaseDate = DateChange.ChangeDate("1-31-2010")
            .RevisionCode = "2010-A.3"
        End With
        mCatalogRevisions.Add(CType(rev, ICatalogRevision))

        rev = New AlteviaCatalogRevision
        With rev
            .Note = "New Release for 2010. "
            .ImplementationDate = DateChange.ChangeDate("1-1-2010")
            .EffectiveDate = DateChange.ChangeDate("1-1-2010")
            .ReleaseDate = DateChange.ChangeDate("12-15-2009")
            .RevisionCode = "2010-A"
        End With
        mCatalogRevisions.Add(CType(rev, ICatalogRevision))
    End Sub


    ''' <summary>
    ''' Selects a tax object by it's effectivity date
    ''' </summary>
    ''' <param name="ObjId"></param>
    ''' <param name="EffDate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function SelectByEffectivityDate(ByVal ObjId As pbTaxObjId, ByVal EffDate As Date) As pbInterfaces2.ITaxObject
        'Must be the Federal or the NoneType always return the object
        Select Case ObjId
            ' Fed and NoneType skip IsValid; every other id must pass IsValid, or the call throws
            ' before any object is created.
            Case pbTaxObjId.Fed, pbTaxObjId.NoneType
                ' Don't check
            Case Else
                If IsValid(ObjId) = False Then Throw New System.Exception("Not Authorized")
        End Select
        ' Each id maps to a fixed class built with this selector's demo flag; only AZ and NY
        ' depend on the date.
        Select Case ObjId
            Case pbTaxObjId.Fed
                Return New alteviaFed1001(mDemo)
            Case pbTaxObjId.AL
                Return New alteviaAL0801(mDemo)
            Case pbTaxObjId.AK
                Return New alteviaAK1001(mDemo)
            Case pbTaxObjId.AZ
                ' The comparison is inclusive: a date equal to the cutoff returns the newer class,
                ' and any earlier date returns the older one.
                If EffDate >= DateChange.ChangeDate("7-1-2010") Then Return New alteviaAZ1002(mDemo)
                Return New alteviaAZ1001(mDemo)
            Case pbTaxObjId.AR
                Return New alteviaAR0301(mDemo)
            Case pbTaxObjId.CA
                Return New alteviaCA1001(mDemo)
            Case pbTaxObjId.CO
                Return New alteviaCO0901(mDemo)
            Case pbTaxObjId.CT
                Return New alteviaCT1001(mDemo)
            Case pbTaxObjId.DE
                Return New alteviaDE1001(mDemo)
            Case pbTaxObjId.DC
                Return New alteviaDC1001(mDemo)
            Case pbTaxObjId.FL
                Return New alteviaFL0701(mDemo)
            Case pbTaxObjId.GA
                Return New alteviaGA0401(mDemo)
            Case pbTaxObjId.HI
                Return New alteviaHI1001(mDemo)
            Case pbTaxObjId.ID
                Return New alteviaID0801(mDemo)
            Case pbTaxObjId.IL
                Return New alteviaIL0301(mDemo)
            Case pbTaxObjId.IN
                Return New alteviaIN0301(mDemo)
            Case pbTaxObjId.IA
                Return New alteviaIA0601(mDemo)
            Case pbTaxObjId.KS
                Return New alteviaKS0801(mDemo)
            Case pbTaxObjId.KY
                Return New alteviaKY1001(mDemo)
            Case pbTaxObjId.LA
                Return New alteviaLA0901(mDemo)
            Case pbTaxObjId.ME
                Return New alteviaME1001(mDemo)
            Case pbTaxObjId.MD
                Return New alteviaMD0901(mDemo)
            Case pbTaxObjId.MA
                Return New alteviaMA0801(mDemo)
            Case pbTaxObjId.MI
                Return New alteviaMI0901(mDemo)
            Case pbTaxObjId.MN
                Return New alteviaMN1001(mDemo)
            Case pbTaxObjId.MS
                Return New alteviaMS0301(mDemo)
            Case pbTaxObjId.MO
                Return New alteviaMO1001(mDemo)
            Case pbTaxObjId.MT
                Return New alteviaMT0501(mDemo)
            Case pbTaxObjId.NE
                Return New alteviaNE0801(mDemo)
            Case pbTaxObjId.NV
                Return New alteviaNV0701(mDemo)
            Case pbTaxObjId.NH
                Return New alteviaNH0701(mDemo)
            Case pbTaxObjId.NJ
                Return New alteviaNJ1001(mDemo)
            Case pbTaxObjId.NM
                Return New alteviaNM0901(mDemo)
            Case pbTaxObjId.NY
                ' Same inclusive cutoff rule as AZ, with the cutoff equal to the effective date in
                ' the newest revision note.
                If EffDate >= DateChange.ChangeDate("9-1-2010") Then Return New alteviaNY1002(mDemo)
                Return New alteviaNY1001(mDemo)
            Case pbTaxObjId.NC
                Return New alteviaNC0801(mDemo)
            Case pbTaxObjId.ND
                Return New alteviaND1001(mDemo)
            Case pbTaxObjId.OH
                Return New alteviaOH1001(mDemo)
            Case pbTaxObjId.OK
                Return New alteviaOK1001(mDemo)
            Case pbTaxObjId.OR
                Return New alteviaOR1001(mDemo)
            Case pbTaxObjId.PA
                Return New alteviaPA1001(mDemo)
            Case pbTaxObjId.PR
                Return New alteviaPR0801(mDemo)
            Case pbTaxObjId.RI
                Return New alteviaRI1001(mDemo)
            Case pbTaxObjId.SD
                Return New alteviaSD0701(mDemo)
            Case pbTaxObjId.SC
                Return New alteviaSC0301(mDemo)
            Case pbTaxObjId.TN
                Return New alteviaTN0701(mDemo)
            Case pbTaxObjId.TX
                Return New alteviaTX0701(mDemo)
            Case pbTaxObjId.UT
                Return New alteviaUT0802(mDemo)
            Case pbTaxObjId.VT
                Return New alteviaVT1001(mDemo)
            Case pbTaxObjId.VA
                Return New alteviaVA0801(mDemo)
            Case pbTaxObjId.WA
                Return New alteviaWA0701(mDemo)
            Case pbTaxObjId.WV
                Return New alteviaWV0401(mDemo)
            Case pbTaxObjId.WI
                Return New alteviaWI1001(mDemo)
            Case pbTaxObjId.WY
                Return New alteviaWY0701(mDemo)
            Case pbTaxObjId.NoneType
                Return New alteviaNoTaxObj(mDemo)

            Case Else
                ' Any id without a case above ends here, including ids that passed IsValid.
                Throw New System.Exception("Invalid Tax Object Id")
        End Select
    End Function

    ''' <summary>
    ''' Select a tax object by implementation date
    ''' </summary>
    ''' <param name="ObjId"></param>
    ''' <param name="ImpDate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function SelectByImplementationDate(ByVal ObjId As pbTaxObjId, ByVal ImpDate As Date) As pbInterfaces2.ITaxObject
        ' Only AZ, CT and OR are decided by implementation date here; for CT and OR the cutoff
        ' equals the implementation date in their revision notes, which is later than their
        ' effective date.
        Select Case ObjId
            Case pbTaxObjId.AZ
                If ImpDate >= DateChange.ChangeDate("7-1-2010") Then Return New alteviaAZ1002(mDemo)
                Return New alteviaAZ1001(mDemo)

            Case pbTaxObjId.CT
                If ImpDate >= DateChange.ChangeDate("06-01-2010") Then
                    Return New alteviaCT1001(mDemo)
                Else
                    ' This older CT class is returned only here; SelectByEffectivityDate never
                    ' selects it.
                    Return New alteviaCT0902(mDemo)
                End If

            Case pbTaxObjId.OR
                If ImpDate >= DateChange.ChangeDate("04-01-2010") Then
                    Return New alteviaOR1001(mDemo)
                Else
                    ' As with CT, this older OR class is reachable only through
                    ' implementation-date selection.
                    Return New alteviaOR0901(mDemo)
                End If

            Case Else
                ' The implementation date is passed as the effectivity date, so NY is also split
                ' at its cutoff by implementation date, and the authorization check happens there.
                Return SelectByEffectivityDate(ObjId, ImpDate)
        End Select

    End Function

    ''' <summary>
    ''' A list of the available years for the Catalog
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property AvailableYears() As List(Of Integer)
        Get
            ' Returns the shared list itself, so changes made by a caller are seen by every user
            ' of the class.
            Return mAvailableYears
        End Get
    End Property

    ''' <summary>
    ''' Notations of any revisions that where done for this particular year
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property CatalogRevisions() As List(Of ICatalogRevision)
        Get
            ' Also the shared instance, ordered newest revision first.
            Return mCatalogRevisions
        End Get
    End Property

End Class
