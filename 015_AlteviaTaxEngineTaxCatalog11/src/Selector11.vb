' Builds a selector for one catalog year that hands out tax schedule objects for each
' jurisdiction. A shared constructor fills two shared lists once: the available years and the
' revision notes, newest first. Each instance constructor copies the first revision's code into
' mRevision and points the base class's mCatalogRevisions at that same shared list.
' SelectByEffectivityDate checks authorization, then maps each pbTaxObjId to a new object built
' with the instance's demo flag, and picks a version by date for a few jurisdictions.
' SelectByImplementationDate overrides that choice for jurisdictions whose object changed with a
' mid-year release and passes every other id to SelectByEffectivityDate.
Option Compare Text
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public NotInheritable Class Selector11
    Inherits alteviaSelector
    ''' <summary>
    ''' Revision notes kept newest first. Each instance constructor reads index 0 as the current
    ''' revision, so a newer revision must be added ahead of the others in AddRevisionNotes.
    ''' </summary>
    Private Shared mCatalogRevisions As List(Of ICatalogRevision)
    ''' <summary>
    ''' Years this catalog serves. AddRevisionNotes adds only mCatalogYear, so the list holds one
    ''' entry.
    ''' </summary>
    Private Shared mAvailableYears As List(Of Integer)
    Private Const mCatalogYear As Integer = 2011
    ''' <summary>
    ''' Runs once, before the first instance is built or a shared member is read. This ensures the
    ''' lists exist and are filled before any constructor indexes mCatalogRevisions(0).
    ''' </summary>
    Shared Sub New()
        Call AddRevisionNotes()
    End Sub
    ''' <summary>
    ''' Goes through the license path with an empty license location, which Init passes on to
    ''' LicCheck.
    ''' </summary>
    Sub New() 'constructor
        MyBase.New()
        Init("")
    End Sub
    Sub New(ByVal LicPath As String)
        MyBase.New()
        Init(LicPath)
    End Sub
    ''' <summary>
    ''' Builds an instance from a demo flag and region supplied by the caller and creates no
    ''' LicCheck. Both fields are set before PbInitialize runs, and this path calls PbInitialize
    ''' instead of Initialize.
    ''' </summary>
    Sub New(ByVal Demo As Boolean, ByVal region As Integer)
        mRegion = region
        mDemo = Demo
        MyBase.PbInitialize()
        ' With the list as AddRevisionNotes fills it, index 0 is the first revision appended, so
        ' mRevision becomes 2011-C.1.
        mRevision = mCatalogRevisions(0).RevisionCode
        ' A literal that matches mCatalogYear. The two values are separate, so changing one does
        ' not change the other.
        mTaxYear = 2011
        ' Assigns a reference, so the base class and every instance share this one list. A change
        ' made through any of them is seen by all.
        MyBase.mCatalogRevisions = mCatalogRevisions
    End Sub
    ''' <summary>
    ''' Setup shared by the license-based constructors. The license object and help file name are
    ''' set before MyBase.Initialize runs, and then the current revision and year are copied, as in
    ''' the demo constructor.
    ''' </summary>
    Private Sub Init(ByVal LicPath As String)
        mLic = New LicCheck(LicPath)
        mHelpFile = "TheHelpFile"
        MyBase.Initialize()
        mRevision = mCatalogRevisions(0).RevisionCode
        mTaxYear = 2011
        MyBase.mCatalogRevisions = mCatalogRevisions
    End Sub
    Private Shared Sub AddRevisionNotes()
        ' These guards create each list only when it is missing. If the method ran again, it would
        ' append duplicate year and revision entries to the lists that already exist.
        If mAvailableYears Is Nothing Then mAvailableYears = New List(Of Integer)
        If mCatalogRevisions Is Nothing Then mCatalogRevisions = New List(Of ICatalogRevision)
        mAvailableYears.Add(mCatalogYear)


        ' Each block builds one revision and appends it. Append order sets list order, so the
        ' newest code comes first and 2011-A comes last.
        Dim rev As AlteviaCatalogRevision = New AlteviaCatalogRevision
        With rev
            .Note = "Changes for PR"
            .ImplementationDate = DateChange.ChangeDate("9-1-2011")
            .EffectiveDate = DateChange.ChangeDate("1-1-2011")
            .ReleaseDate = DateChange.ChangeDate("9-1-2011")
            .RevisionCode = "2011-C.1"
        End With
        mCatalogRevisions.Add(rev)


        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Changes for CT"
            .ImplementationDate = DateChange.ChangeDate("8-1-2011")
            .EffectiveDate = DateChange.ChangeDate("8-1-2011")
            .ReleaseDate = DateChange.ChangeDate("6-1-2011")
            .RevisionCode = "2011-C"
        End With
        mCatalogRevisions.Add(rev)

        'Law was signed on 5/20/2011 and made immediately effective
        'http://www.legis.nd.gov/assembly/62-2011/session-law-chapters/documents/11-ch0565.pdf
        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Changes for ND"
            .ImplementationDate = DateChange.ChangeDate("5-20-2011")
            .EffectiveDate = DateChange.ChangeDate("1-1-2011")
            .ReleaseDate = DateChange.ChangeDate("5-20-2011")
            .RevisionCode = "2011-B.2"
        End With
        mCatalogRevisions.Add(rev)

        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Changes for the city of Yonkers (New York)"
            .ImplementationDate = DateChange.ChangeDate("5-1-2011")
            .EffectiveDate = DateChange.ChangeDate("5-1-2011")
            .ReleaseDate = DateChange.ChangeDate("5-1-2011")
            .RevisionCode = "2011-B.1"
        End With
        mCatalogRevisions.Add(rev)

        rev = New AlteviaCatalogRevision
        With rev
            .Note = "Changes for CO, IL, MO, NM, PR and VT"
            .ImplementationDate = DateChange.ChangeDate("2-1-2011")
            .EffectiveDate = DateChange.ChangeDate("1-1-2011")
            .ReleaseDate = DateChange.ChangeDate("2-1-2011")
            .RevisionCode = "2011-B"
        End With
        mCatalogRevisions.Add(rev)
        rev = New AlteviaCatalogRevision
        With rev
            .Note = "New Release for 2011. "
            .ImplementationDate = DateChange.ChangeDate("1-1-2011")
            .EffectiveDate = DateChange.ChangeDate("1-1-2011")
            .ReleaseDate = DateChange.ChangeDate("12-20-2010")
            .RevisionCode = "2011-A"
        End With
        mCatalogRevisions.Add(rev)
    End Sub

    ''' <summary>
    ''' Returns a new schedule object for the id, built with mDemo, choosing the version in force on
    ''' EffDate for the ids that have more than one.
    ''' </summary>
    Public Overrides Function SelectByEffectivityDate(ByVal ObjId As Altevia.TaxEngine.pbInterfaces2.pbTaxObjId, ByVal EffDate As Date) As Altevia.TaxEngine.pbInterfaces2.ITaxObject
        ' No-tax and federal ids skip IsValid. Every other id must pass it, or an exception is
        ' thrown before any object is built.
        Select Case ObjId
            Case pbTaxObjId.SETNoTaxObj, pbTaxObjId.FedSch1101
                'added federal because it returns the same one
            Case Else
                If Not IsValid(ObjId) Then Throw New exception("Not Authorized")
        End Select
        ' The object's suffix need not match the id's. For example, SchPR0901 yields the PR1102
        ' object, and SchND1101 yields ND1102 for every date here.
        Select Case ObjId
            Case Is = pbTaxObjId.FedSch1101 'Federal
                Return New alteviaFed1101(mDemo)
            Case Is = pbTaxObjId.SchAL0801
                Return New alteviaAL0801(mDemo)
            Case Is = pbTaxObjId.SchAK1101
                Return New alteviaAK1101(mDemo)
            Case Is = pbTaxObjId.SchAZ1101
                Return New alteviaAZ1101(mDemo)
            Case Is = pbTaxObjId.SchAR0301
                Return New alteviaAR0301(mDemo)
            Case Is = pbTaxObjId.SchCA1101
                Return New alteviaCA1101(mDemo)
            Case Is = pbTaxObjId.SchCO1101
                Return New alteviaCO1101(mDemo)
            Case Is = pbTaxObjId.SchCT1101
                ' The comparison is inclusive. An effective date equal to the cut-over date
                ' already gets CT1101, and any earlier date gets CT1001.
                If EffDate >= DateChange.ChangeDate("8-1-2011") Then
                    Return New alteviaCT1101(mDemo)
                Else
                    Return New alteviaCT1001(mDemo)
                End If
            Case Is = pbTaxObjId.SchDE1001
                Return New alteviaDE1001(mDemo)
            Case Is = pbTaxObjId.SchDC1001
                Return New alteviaDC1001(mDemo)
            Case Is = pbTaxObjId.SchFL0701
                Return New alteviaFL0701(mDemo)
            Case Is = pbTaxObjId.SchGA0401
                Return New alteviaGA0401(mDemo)
            Case Is = pbTaxObjId.SchHI1101
                Return New alteviaHI1101(mDemo)
            Case Is = pbTaxObjId.SchID0801
                Return New alteviaID0801(mDemo)
            Case Is = pbTaxObjId.SchIL1101
                Return New alteviaIL1101(mDemo)
            Case Is = pbTaxObjId.SchIN1101
                Return New alteviaIN1101(mDemo)
            Case Is = pbTaxObjId.SchIA0601
                Return New alteviaIA0601(mDemo)
            Case Is = pbTaxObjId.SchKS0801
                Return New alteviaKS0801(mDemo)
            Case Is = pbTaxObjId.SchKY1101
                Return New alteviaKY1101(mDemo)
            Case Is = pbTaxObjId.SchLA0901
                Return New alteviaLA0901(mDemo)
            Case Is = pbTaxObjId.SchME1101
                Return New alteviaME1101(mDemo)
            Case Is = pbTaxObjId.SchMD1101
                Return New alteviaMD1101(mDemo)
            Case Is = pbTaxObjId.SchMA0801
                Return New alteviaMA0801(mDemo)
            Case Is = pbTaxObjId.SchMI1101
                Return New alteviaMI1101(mDemo)
            Case Is = pbTaxObjId.SchMN1101
                Return New alteviaMN1101(mDemo)
            Case Is = pbTaxObjId.SchMS0301
                Return New alteviaMS0301(mDemo)
            Case Is = pbTaxObjId.SchMO1101
                Return New alteviaMO1101(mDemo)
            Case Is = pbTaxObjId.SchMT0501
                Return New alteviaMT0501(mDemo)
            Case Is = pbTaxObjId.SchNE0801
                Return New alteviaNE0801(mDemo)
            Case Is = pbTaxObjId.SchNV0701
                Return New alteviaNV0701(mDemo)
            Case Is = pbTaxObjId.SchNH0701
                Return New alteviaNH0701(mDemo)
            Case Is = pbTaxObjId.SchNJ1101
                Return New alteviaNJ1101(mDemo)
            Case Is = pbTaxObjId.SchNM0901
                Return New alteviaNM0901(mDemo)
            Case Is = pbTaxObjId.SchNY1101
                ' Same inclusive split: on or after the cut-over the NY1102 object is returned,
                ' and before it NY1101.
                If EffDate >= DateChange.ChangeDate("5-1-2011") Then
                    Return New alteviaNY1102(mDemo)
                Else
                    Return New alteviaNY1101(mDemo)
                End If
            Case Is = pbTaxObjId.SchNC0801
                Return New alteviaNC0801(mDemo)
            Case Is = pbTaxObjId.SchND1101
                Return New alteviaND1102(mDemo)
            Case Is = pbTaxObjId.SchOH1101
                Return New alteviaOH1101(mDemo)
            Case Is = pbTaxObjId.SchOK1101
                Return New alteviaOK1101(mDemo)
            Case Is = pbTaxObjId.SchOR1101
                Return New alteviaOR1101(mDemo)
            Case Is = pbTaxObjId.SchPA1101
                Return New alteviaPA1101(mDemo)
            Case Is = pbTaxObjId.SchPR0901
                Return New alteviaPR1102(mDemo)
            Case Is = pbTaxObjId.SchRI1101
                Return New alteviaRI1101(mDemo)
            Case Is = pbTaxObjId.SchSD0701
                Return New alteviaSD0701(mDemo)
            Case Is = pbTaxObjId.SchSC0301
                Return New alteviaSC0301(mDemo)
            Case Is = pbTaxObjId.SchTN0701
                Return New alteviaTN0701(mDemo)
            Case Is = pbTaxObjId.SchTX0701
                Return New alteviaTX0701(mDemo)
            Case Is = pbTaxObjId.SchUT0802
                Return New alteviaUT0802(mDemo)
            Case Is = pbTaxObjId.SchVT1001
                Return New alteviaVT1001(mDemo)
            Case Is = pbTaxObjId.SchVA0801
                Return New alteviaVA0801(mDemo)
            Case Is = pbTaxObjId.SchWA0701
                Return New alteviaWA0701(mDemo)
            Case Is = pbTaxObjId.SchWV0401
                Return New alteviaWV0401(mDemo)
            Case Is = pbTaxObjId.SchWI1101
                Return New alteviaWI1101(mDemo)
            Case Is = pbTaxObjId.SchWY0701
                Return New alteviaWY0701(mDemo)
            Case Is = pbTaxObjId.SETNoTaxObj
                Return New alteviaNoTaxObj(mDemo)
            ' Any id without a case here throws, even one that passed IsValid, so the method never
            ' returns Nothing.
            Case Else
                Throw New Exception("Invalid Tax Object Id")
        End Select
    End Function

    ''' <summary>
    ''' For the jurisdictions listed here, picks the object that was in use on the implementation
    ''' date. Each threshold equals the implementation date of a note in AddRevisionNotes, such as
    ''' the CO, IL, MO, NM, PR and VT note used for the shared threshold.
    ''' </summary>
    Public Overloads Overrides Function SelectByImplementationDate(ByVal ObjId As pbTaxObjId, ByVal ImpDate As Date) As ITaxObject
        ' By default, we will select the newest version of the object that is implemented on the implementation date
        Select Case ObjId
            ' Ids handled in this Select return directly, so they do not go through the IsValid
            ' check in SelectByEffectivityDate.
            Case pbTaxObjId.SchCO1101
                If ImpDate >= DateChange.ChangeDate("2-1-2011") Then
                    Return New alteviaCO1101(mDemo)
                Else
                    Return New alteviaCO0901(mDemo)
                End If
            Case pbTaxObjId.SchIL1101
                If ImpDate >= DateChange.ChangeDate("2-1-2011") Then
                    Return New alteviaIL1101(mDemo)
                Else
                    Return New alteviaIL0301(mDemo)
                End If
            Case pbTaxObjId.SchMO1101
                If ImpDate >= DateChange.ChangeDate("2-1-2011") Then
                    Return New alteviaMO1101(mDemo)
                Else
                    Return New alteviaMO1001(mDemo)
                End If
            ' The threshold is the ND revision note's implementation date. On or after it, ND1102
            ' is returned, the same object SelectByEffectivityDate gives for ND on any date.
            Case pbTaxObjId.SchND1101
                If ImpDate >= DateChange.ChangeDate("5-20-2011") Then
                    Return New alteviaND1102(mDemo)
                Else
                    Return New alteviaND1101(mDemo)
                End If
            Case pbTaxObjId.SchNM0901
                If ImpDate >= DateChange.ChangeDate("2-1-2011") Then
                    Return New alteviaNM1101(mDemo)
                Else
                    Return New alteviaNM0901(mDemo)
                End If
            Case pbTaxObjId.SchPR0901
                ' Cases are tried top to bottom and the first match wins, so the later threshold
                ' must stay above the earlier one. A date past both gets PR1102, a date between
                ' them gets PR1101, and anything earlier gets PR0801.
                Select Case ImpDate
                    Case Is >= DateChange.ChangeDate("9-1-2011")
                        Return New alteviaPR1102(mDemo)
                    Case Is >= DateChange.ChangeDate("2-1-2011")
                        Return New alteviaPR1101(mDemo)
                    Case Else
                        Return New alteviaPR0801(mDemo)
                End Select
            Case pbTaxObjId.SchVT1001
                If ImpDate >= DateChange.ChangeDate("2-1-2011") Then
                    Return New alteviaVT1101(mDemo)
                Else
                    Return New alteviaVT1001(mDemo)
                End If
            Case Else
                ' Every other id falls back to effectivity selection, using the implementation
                ' date as the effective date. That path also applies the authorization check.
                Return Me.SelectByEffectivityDate(ObjId, ImpDate)
        End Select
    End Function

    ''' <summary>
    ''' Returns the shared list itself, not a copy, so a caller that changes it changes what every
    ''' instance sees.
    ''' </summary>
    Public Shared ReadOnly Property AvailableYears() As List(Of Integer)
        Get
            Return mAvailableYears
        End Get
    End Property

    ''' <summary>
    ''' Also the shared list itself. It is the same object every instance holds in its base
    ''' mCatalogRevisions.
    ''' </summary>
    Public Shared ReadOnly Property CatalogRevisions() As List(Of ICatalogRevision)
        Get
            Return mCatalogRevisions
        End Get
    End Property


End Class
