' Provides the tax-object selector for one catalog year and a base class for license checks. A
' shared constructor fills two shared lists, the catalog years and the revision notes, once for
' all instances. Each instance constructor then hands that revision list to the base class and
' takes its first entry as the current revision. Callers ask SelectByImplementationDate or
' SelectByEffectivityDate for a jurisdiction's tax object. Implementation-date lookups return
' older objects for a few jurisdictions and otherwise fall through to the effectivity-date lookup.
' License classes derive from alteviaLicCheck and override CheckLic, which the base constructor
' calls.
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2
''' <summary>
''' ClassInterfaceType.None means COM clients reach this class only through the interfaces it
''' implements, not through a generated class interface.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public NotInheritable Class Selector12
    Inherits alteviaSelector
    ''' <summary>
    ''' Shared across all instances and filled newest-first by AddRevisionNotes, so index 0 is
    ''' always the latest revision code.
    ''' </summary>
    Private Shared mCatalogRevisions As List(Of ICatalogRevision)
    Private Shared mAvailableYears As List(Of Integer)
    'NOTE: Each project MUST set this value to the correct tax year
    Private Const mCatalogYear As Integer = 2012

    ''' <summary>
    ''' The shared constructor runs once, before the first instance or shared member is used, so
    ''' each revision note is added exactly once.
    ''' </summary>
    Shared Sub New()
        AddRevisionNotes()
    End Sub
    Public Sub New()
        Init("")
    End Sub
    ''' <summary>
    ''' LicPath is passed unchanged to the license checker built in Init.
    ''' </summary>
    Public Sub New(ByVal LicPath As String)
        Init(LicPath)
    End Sub
    ''' <summary>
    ''' Created for lookups when not doing a tax call
    ''' </summary>
    ''' <param name="Demo"></param>
    ''' <param name="region"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Demo As Boolean, ByVal region As Integer)
        mRegion = region
        mDemo = Demo
        MyBase.PbInitialize()
        ' Works because the shared constructor has already run and filled the list, so index 0
        ' exists and holds the newest revision.
        mRevision = mCatalogRevisions(0).RevisionCode
        mTaxYear = mCatalogYear
        ' Assigns the same shared list reference to the base field with the same name; the list is
        ' not copied.
        MyBase.mCatalogRevisions = mCatalogRevisions
    End Sub
    ''' <summary>
    ''' Shared by both licensed constructors. The license checker is created before
    ''' MyBase.Initialize, and the revision list and tax year are set after it.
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
    ''' The Nothing checks keep an existing list rather than replacing it. Order matters: revisions
    ''' must be added newest first, because the constructors read index 0 as the current revision
    ''' code.
    ''' </summary>
    Private Shared Sub AddRevisionNotes()
        If mAvailableYears Is Nothing Then mAvailableYears = New List(Of Integer)
        If mCatalogRevisions Is Nothing Then mCatalogRevisions = New List(Of ICatalogRevision)

        ' Records this catalog's single year, taken from mCatalogYear.
        mAvailableYears.Add(mCatalogYear)
        Dim r As New AlteviaCatalogRevision
        With r
            .Note = "Change California"
            .ImplementationDate = DateChange.ChangeDate("11-15-2012")
            .EffectiveDate = DateChange.ChangeDate("1-1-2012")
            .ReleaseDate = DateChange.ChangeDate("11-15-2012")
            .RevisionCode = "2012-G"
        End With
        ' Added first, so its code "2012-G" becomes mRevision for every instance.
        mCatalogRevisions.Add(r)
        'If more than one change for the year they go here
        r = New AlteviaCatalogRevision
        With r
            .Note = "Change Michigan"
            .ImplementationDate = DateChange.ChangeDate("10-1-2012")
            .EffectiveDate = DateChange.ChangeDate("10-1-2012")
            .ReleaseDate = DateChange.ChangeDate("7-4-2012")
            .RevisionCode = "2012-F"
        End With
        mCatalogRevisions.Add(r)
        'This one is E.1
        r = New AlteviaCatalogRevision
        With r
            .Note = "Change Illinois"
            .ImplementationDate = DateChange.ChangeDate("7-11-2012")
            .EffectiveDate = DateChange.ChangeDate("1-1-2012")
            .ReleaseDate = DateChange.ChangeDate("7-11-2012")
            .RevisionCode = "2012-E.1"
        End With
        mCatalogRevisions.Add(r)
        r = New AlteviaCatalogRevision
        With r
            .Note = "Change Maryland"
            .ImplementationDate = DateChange.ChangeDate("6-18-2012")
            .EffectiveDate = DateChange.ChangeDate("1-1-2012")
            .ReleaseDate = DateChange.ChangeDate("6-18-2012")
            .RevisionCode = "2012-E"
        End With
        mCatalogRevisions.Add(r)
        r = New AlteviaCatalogRevision
        With r
            .Note = "Change Idaho"
            .ImplementationDate = DateChange.ChangeDate("1-23-2012")
            .EffectiveDate = DateChange.ChangeDate("1-1-2012")
            .ReleaseDate = DateChange.ChangeDate("4-26-2012")
            .RevisionCode = "2012-D"
        End With
        mCatalogRevisions.Add(r)

        r = New AlteviaCatalogRevision
        With r
            .Note = "Change Puerto Rico"
            .ImplementationDate = DateChange.ChangeDate("1-23-2012")
            .EffectiveDate = DateChange.ChangeDate("1-1-2012")
            .ReleaseDate = DateChange.ChangeDate("1-23-2012")
            .RevisionCode = "2012-C.1"
        End With
        mCatalogRevisions.Add(r)
        r = New AlteviaCatalogRevision
        With r
            .Note = "Change MD's Queen Anne's County"
            .ImplementationDate = DateChange.ChangeDate("1-15-2012")
            .EffectiveDate = DateChange.ChangeDate("1-1-2012")
            .ReleaseDate = DateChange.ChangeDate("1-15-2012")
            .RevisionCode = "2012-C"
        End With
        mCatalogRevisions.Add(r)
        r = New AlteviaCatalogRevision
        With r
            .Note = "Changes for DE, MA, MO and OK, bug fix for NJ SDI"
            .ImplementationDate = DateChange.ChangeDate("1-3-2012")
            .EffectiveDate = DateChange.ChangeDate("1-1-2012")
            .ReleaseDate = DateChange.ChangeDate("1-3-2012")
            .RevisionCode = "2012-B.1.1"
        End With
        mCatalogRevisions.Add(r)
        r = New AlteviaCatalogRevision
        With r
            ' The last entry in the list is the year's base release.
            .Note = "New Release for 2012 plus change for Social Security. This replaces the A release and is not in addition to it. "
            .ImplementationDate = DateChange.ChangeDate("1-1-2012")
            .EffectiveDate = DateChange.ChangeDate("1-1-2012")
            .ReleaseDate = DateChange.ChangeDate("12-26-2011")
            .RevisionCode = "2012-B"
        End With
        mCatalogRevisions.Add(r)

    End Sub
    '&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&& Warning!!!! &&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&
    ' Some peculiar logic is used below. The reason that tests are made to see if the ObjId is valid or federal is to set up
    ' for a CATALOG that is NOT fully implemented (Used the code for 2007-B catalog.)
    ' The purpose of the method is to select objects that are current based on effectivity date.
    '&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&
    Public Overrides Function SelectByEffectivityDate(ByVal ObjId As pbTaxObjId, ByVal EffDate As Date) As ITaxObject
        ' First pass checks authorization only. Federal and Place_Holder skip IsValid; any other
        ' id that fails IsValid throws "Not Authorized" before any object is built.
        Select Case ObjId
            Case pbTaxObjId.Federal, pbTaxObjId.Place_Holder
            Case Else
                If Not Me.IsValid(ObjId) Then
                    Throw New Exception("Not Authorized")
                End If
        End Select
        ' Second pass maps the id to one fixed object class and passes mDemo to it. EffDate
        ' affects only the Michigan case.
        Select Case ObjId
            Case pbTaxObjId.Federal
                Return New alteviaFed1201(mDemo)
            Case pbTaxObjId.AL
                Return New alteviaAL0801(mDemo)
            Case pbTaxObjId.AK
                Return New alteviaAK1201(mDemo)
            Case pbTaxObjId.AZ
                Return New alteviaAZ1101(mDemo)
            Case pbTaxObjId.AR
                Return New alteviaAR0301(mDemo)
            Case pbTaxObjId.CA
                Return New alteviaCA1202(mDemo)
            Case pbTaxObjId.CO
                Return New alteviaCO1101(mDemo)
            Case pbTaxObjId.CT
                Return New alteviaCT1201(mDemo)
            Case pbTaxObjId.DE
                Return New alteviaDE1201(mDemo)
            Case pbTaxObjId.DC
                Return New alteviaDC1201(mDemo)
            Case pbTaxObjId.FL
                Return New alteviaFL0701(mDemo)
            Case pbTaxObjId.GA
                Return New alteviaGA0401(mDemo)
            Case pbTaxObjId.HI
                Return New alteviaHI1201(mDemo)
            Case pbTaxObjId.ID
                Return New alteviaID1202(mDemo)
            Case pbTaxObjId.IL
                Return New alteviaIL1201(mDemo)
            Case pbTaxObjId.IN
                Return New alteviaIN1101(mDemo)
            Case pbTaxObjId.IA
                Return New alteviaIA0601(mDemo)
            Case pbTaxObjId.KS
                Return New alteviaKS0801(mDemo)
            Case pbTaxObjId.KY
                Return New alteviaKY1201(mDemo)
            Case pbTaxObjId.LA
                Return New alteviaLA0901(mDemo)
            Case pbTaxObjId.ME
                Return New alteviaME1201(mDemo)
            Case pbTaxObjId.MD
                Return New alteviaMD1202(mDemo)
            '        Revised on 01/19/2010 to add Massachusetts
            Case pbTaxObjId.MA
                Return New alteviaMA1201(mDemo)
                'Before calling to get the Michigan catalog, check effective date
                'because Michigan's rates changed on October 1, 2012
            Case pbTaxObjId.MI
                If EffDate < DateChange.ChangeDate("10-1-2012") Then Return New alteviaMI1101(mDemo)
                Return New alteviaMI1201(mDemo)
            Case pbTaxObjId.MN
                Return New alteviaMN1201(mDemo)
            Case pbTaxObjId.MS
                Return New alteviaMS0301(mDemo)
            Case pbTaxObjId.MO
                Return New alteviaMO1201(mDemo)
            Case pbTaxObjId.MT
                Return New alteviaMT0501(mDemo)
            Case pbTaxObjId.NE
                Return New alteviaNE0801(mDemo)
            Case pbTaxObjId.NV
                Return New alteviaNV0701(mDemo)
            Case pbTaxObjId.NH
                Return New alteviaNH0701(mDemo)
            Case pbTaxObjId.NJ
                Return New alteviaNJ1201(mDemo)
            Case pbTaxObjId.NM
                Return New alteviaNM1201(mDemo)
            Case pbTaxObjId.NY
                Return New alteviaNY1201(mDemo)
            Case pbTaxObjId.NC
                Return New alteviaNC0801(mDemo)
            Case pbTaxObjId.ND
                Return New alteviaND1201(mDemo)
            Case pbTaxObjId.OH
                Return New alteviaOH1201(mDemo)
            Case pbTaxObjId.OK
                Return New alteviaOK1201(mDemo)
            Case pbTaxObjId.OR
                Return New alteviaOR1201(mDemo)
            Case pbTaxObjId.PA
                Return New alteviaPA1101(mDemo)
            Case pbTaxObjId.PR
                Return New alteviaPR1201(mDemo)
            Case pbTaxObjId.RI
                Return New alteviaRI1201(mDemo)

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
                Return New alteviaVT1201(mDemo)
            Case pbTaxObjId.VA
                Return New alteviaVA0801(mDemo)
            Case pbTaxObjId.WA
                Return New alteviaWA0701(mDemo)
            Case pbTaxObjId.WV
                Return New alteviaWV0401(mDemo)
            Case pbTaxObjId.WI
                Return New alteviaWI1101(mDemo)
            Case pbTaxObjId.WY
                Return New alteviaWY0701(mDemo)
            ' Place_Holder gets an object of the no-tax type instead of an exception. This lets
            ' callers fill a slot without a real jurisdiction.
            Case pbTaxObjId.Place_Holder
                Return New alteviaNoTaxObj(mDemo)
            ' Reached only by ids that passed IsValid but have no case above.
            Case Else
                'This would be a coding problem, Not a user problem
                Throw New Exception("Invalid Tax Object Id")
        End Select
    End Function
    ''' <summary>
    ''' Chooses an object by the date a revision was put into use rather than the date the tax took
    ''' effect. Each listed jurisdiction returns an older object while ImpDate is before its cutoff.
    ''' Any other case, or a date on or after the cutoff, falls through to the final line.
    ''' </summary>
    Public Overrides Function SelectByImplementationDate(ByVal ObjId As pbTaxObjId, ByVal ImpDate As Date) As ITaxObject
        Select Case ObjId
            Case pbTaxObjId.CA
                If ImpDate < DateChange.ChangeDate("11-15-2012") Then Return New alteviaCA1201(mDemo)
            Case pbTaxObjId.DE
                If ImpDate < DateChange.ChangeDate("1-3-2012") Then Return New alteviaDE1001(mDemo)
            Case pbTaxObjId.ID
                If ImpDate < DateChange.ChangeDate("4-18-2012") Then Return New alteviaID1201(mDemo)
            ' Illinois returns from both branches, so it never reaches the effectivity-date
            ' fallback.
            Case pbTaxObjId.IL
                If ImpDate < DateChange.ChangeDate("7-11-2012") Then Return New alteviaIL1101(mDemo)
                'This one changed when the effective date changed
                Return New alteviaIL1201(mDemo)
            ' Two chained cutoffs give three outcomes. A date before the first cutoff returns the
            ' oldest Maryland object, and a date between the two returns the middle one. A date on
            ' or after the second cutoff falls through to the effectivity lookup, which returns
            ' the newest Maryland object.
            Case pbTaxObjId.MD
                If ImpDate < DateChange.ChangeDate("1-15-2012") Then Return New alteviaMD1101(mDemo)
                If ImpDate < DateChange.ChangeDate("6-15-2012") Then Return New alteviaMD1201(mDemo)
            Case pbTaxObjId.MA
                If ImpDate < DateChange.ChangeDate("1-3-2012") Then Return New alteviaMA0801(mDemo)
            Case pbTaxObjId.MO
                If ImpDate < DateChange.ChangeDate("1-3-2012") Then Return New alteviaMO1101(mDemo)
            Case pbTaxObjId.OK
                If ImpDate < DateChange.ChangeDate("1-3-2012") Then Return New alteviaOK1101(mDemo)
            Case pbTaxObjId.PR
                If ImpDate < DateChange.ChangeDate("1-23-2012") Then Return New alteviaPR1102(mDemo)
        End Select
        'If no revision was found by implemenation, pick it based on effectivity date in the base class
        Return SelectByEffectivityDate(ObjId, ImpDate)
    End Function

    ''' <summary>
    ''' Returns the shared list itself, not a copy, so a change made through it is seen by every
    ''' selector.
    ''' </summary>
    Public Shared ReadOnly Property AvailableYears() As List(Of Integer)
        Get
            Return mAvailableYears
        End Get
    End Property

    ''' <summary>
    ''' Returns the same list object that each instance also assigned to its base field, newest
    ''' revision first.
    ''' </summary>
    Public Shared ReadOnly Property CatalogRevisions() As List(Of ICatalogRevision)
        Get
            Return mCatalogRevisions
        End Get
    End Property

End Class


''' <summary>
''' An abstract base for license checks. The public surface is read-only properties, and the values
''' behind them are set by a derived CheckLic override.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public MustInherit Class alteviaLicCheck
    Implements pbInterfaces2.ILicenseCheck

    ''' <summary>
    ''' Defaults give region 1 and demo mode on, so these values stand whenever an override does not
    ''' set them.
    ''' </summary>
    Protected mRegion As Integer = 1
    Protected mDemo As Boolean = True
    ''' <summary>
    ''' Stays 0 unless an override sets it.
    ''' </summary>
    Protected mYear As Integer
    Protected mFileNotFound As Boolean = False
    Protected mLicNotValid As Boolean = False
    Protected mMsg As String = ""

    ''' <summary>
    ''' Calls the overridable CheckLic from the base constructor. VB runs this class's field
    ''' initializers first, so the defaults above are in place. A derived class's own field
    ''' initializers have not run yet when its override executes.
    ''' </summary>
    Public Sub New(ByVal LicPath As String)
        ' The Boolean result is discarded, so outcomes must be reported through the protected
        ' fields.
        CheckLic(LicPath)
    End Sub

    Public ReadOnly Property Region() As Integer Implements pbInterfaces2.ILicenseCheck.Region
        Get
            Return mRegion
        End Get
    End Property

    Public ReadOnly Property FileNotFound() As Boolean Implements pbInterfaces2.ILicenseCheck.FileNotFound
        Get
            Return mFileNotFound
        End Get
    End Property

    Public ReadOnly Property LicYear() As Integer Implements pbInterfaces2.ILicenseCheck.LicYear
        Get
            Return mYear
        End Get
    End Property


    Public ReadOnly Property Demo() As Boolean Implements pbInterfaces2.ILicenseCheck.Demo
        Get
            Return mDemo
        End Get
    End Property

    ''' <summary>
    ''' Not part of ILicenseCheck, so it is reachable only through this class type, not through the
    ''' interface.
    ''' </summary>
    Public ReadOnly Property LicNotValid() As Boolean
        Get
            Return mLicNotValid
        End Get
    End Property

    ''' <summary>
    ''' The base version reports failure with a generic message and changes no other field. Without
    ''' an override, the object keeps demo mode on and region 1.
    ''' </summary>
    Protected Overridable Function CheckLic(ByVal LicPath As String) As Boolean
        mMsg = "Unknown problem found"
        Return False
    End Function

    ''' <summary>
    ''' Holds whatever text the last CheckLic call set; it is never empty after construction unless
    ''' an override clears it.
    ''' </summary>
    Public ReadOnly Property Msg() As String Implements pbInterfaces2.ILicenseCheck.Msg
        Get
            Return mMsg
        End Get
    End Property


End Class
