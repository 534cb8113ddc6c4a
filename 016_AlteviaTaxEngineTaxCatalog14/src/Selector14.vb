' Builds a class-wide list of catalog revisions for one tax year, newest first, and hands out tax
' calculation objects for a requested tax object id and date. The shared constructor fills the
' revision list once; every instance constructor then passes that list to the base class and takes
' its first entry as the current revision code, so the list must be filled before any instance is
' built. SelectByEffectivityDate checks authorization and maps each id to a form object, choosing
' between two versions for some jurisdictions by comparing the date to a cutoff.
' SelectByImplementationDate first picks older versions for a few ids by implementation date, then
' falls back to the effectivity selection.
Option Compare Text
Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices
Imports Altevia.TaxEngine.pbInterfaces2
''' <summary>
''' With ClassInterfaceType.None, COM clients reach this class only through the interfaces it
''' implements, because no class interface is generated for it.
''' </summary>
<ClassInterface(ClassInterfaceType.None)> Public NotInheritable Class Selector14
    Inherits TaxObjects.alteviaSelector
    ''' <summary>
    ''' Entries are added newest revision first, so index 0 is taken as the current revision code. A
    ''' newer revision must be added at the top of AddRevisionNotes, or constructors will report an
    ''' older code.
    ''' </summary>
    Shared mCatalogRevisions As List(Of ICatalogRevision)
    ''' <summary>
    ''' Holds the single year added by AddRevisionNotes and is exposed through AvailableYears.
    ''' </summary>
    Shared mAvailableYears As List(Of Integer)
    Const mCatalogYear As Integer = 2014
    ''' <summary>
    ''' Runs once, before the class is first used, so the revision list already has entries when any
    ''' instance constructor reads element 0.
    ''' </summary>
    Shared Sub New()
        AddRevisionNotes()
    End Sub
    Sub New()
        Init("")
    End Sub
    Sub New(ByVal LicPath As String)
        Init(LicPath)
    End Sub
    ''' <summary>
    ''' Demo path: no license object is created here. Region and demo flag are set before
    ''' PbInitialize, unlike Init, which calls Initialize instead. mDemo is later passed to every
    ''' tax object the selectors build.
    ''' </summary>
    Sub New(ByVal Demo As Boolean, region as integer)
        mRegion = region
        mDemo = Demo
        MyBase.PbInitialize()
        ' Index 0 is the newest revision because of the order used in AddRevisionNotes.
        mRevision = mCatalogRevisions(0).RevisionCode
        ' The base class gets a reference to the shared list, not a copy, so every instance sees
        ' the same revisions.
        MyBase.mCatalogRevisions = mCatalogRevisions
        mTaxYear = 2014
    End Sub
    ''' <summary>
    ''' Licensed path: builds the license checker from the given path and sets the help file name.
    ''' It calls base Initialize before assigning the revision list and code, the reverse of the
    ''' demo constructor's order.
    ''' </summary>
    Private Sub Init(ByVal LicPath As String)
        mLic = New LicCheck(LicPath)
        mHelpFile = "TheHelpFile"
        MyBase.Initialize()
        MyBase.mCatalogRevisions = mCatalogRevisions
        mRevision = mCatalogRevisions(0).RevisionCode
        mTaxYear = 2014
    End Sub
    ''' <summary>
    ''' Each block builds one revision record with a note, implementation, effective and release
    ''' dates, and a code, then appends it in descending code order. Some entries have an effective
    ''' date earlier than their implementation date, which is why the two selectors test different
    ''' dates.
    ''' </summary>
    Private Shared Sub AddRevisionNotes()
        Dim cri As TaxObjects.AlteviaCatalogRevision
        ' The Nothing checks only create the lists; a second call would append a duplicate year
        ' and duplicate revisions.
        If mAvailableYears Is Nothing Then mAvailableYears = New List(Of Integer)
        If mCatalogRevisions Is Nothing Then mCatalogRevisions = New List(Of ICatalogRevision)
        mAvailableYears.Add(2014)
        ' A fresh object is created for each entry, so reusing the variable does not make list
        ' entries share state.
        cri = New TaxObjects.AlteviaCatalogRevision
        With cri
            .Note = "City of Yonkers, NY"
            .ImplementationDate = New Date(2014, 8, 1)
            .EffectiveDate = New Date(2014, 8, 1)
            .ReleaseDate = New Date(2014, 7, 2)
            .RevisionCode = "2014-D.2"
        End With
        mCatalogRevisions.Add(CType(cri, ICatalogRevision))

        cri = New TaxObjects.AlteviaCatalogRevision
        With cri
            .Note = "New W/H tables for ID and OH"
            .ImplementationDate = New Date(2014, 7, 1)
            .EffectiveDate = New Date(2014, 7, 1)
            .ReleaseDate = New Date(2014, 6, 25)
            .RevisionCode = "2014-D"
        End With
        mCatalogRevisions.Add(CType(cri, ICatalogRevision))

        cri = New TaxObjects.AlteviaCatalogRevision
        With cri
            .Note = "Adds 3 counties to Indiana"
            .ImplementationDate = New Date(2014, 4, 28)
            .EffectiveDate = New Date(2014, 1, 1)
            .ReleaseDate = New Date(2014, 4, 28)
            .RevisionCode = "2014-C.1"
        End With
        mCatalogRevisions.Add(CType(cri, ICatalogRevision))

        cri = New TaxObjects.AlteviaCatalogRevision
        With cri
            .Note = "New withholding tables for Wisconsin."
            .ImplementationDate = New Date(2014, 4, 1)
            .EffectiveDate = New Date(2014, 4, 1)
            .ReleaseDate = New Date(2014, 3, 20)
            .RevisionCode = "2014-C"
            ' A revision can carry details. This one uses the FutureReplace id, which
            ' SelectByEffectivityDate routes to the same branch as the PA form.
            Dim crd As New TaxObjects.alteviaCatalogRevisionDetail
            crd.Note = "Future change for Philidelphia, PA"
            crd.ImplementationDate = DateChange.ChangeDate("7-1-2014")
            crd.EffectiveDate = DateChange.ChangeDate("7-1-2014")
            crd.Id = pbTaxObjId.FutureReplace
            cri.Details.Add(CType(crd, ICatalogRevisionDetail))
        End With
        mCatalogRevisions.Add(CType(cri, ICatalogRevision))

        cri = New TaxObjects.AlteviaCatalogRevision
        With cri
            .Note = "Bug fix for Oregon Calculation."
            .ImplementationDate = New Date(2014, 1, 23)
            .EffectiveDate = New Date(2014, 1, 1)
            .ReleaseDate = New Date(2014, 2, 4)
            .RevisionCode = "2014-B.2"
        End With
        mCatalogRevisions.Add(CType(cri, ICatalogRevision))

        cri = New TaxObjects.AlteviaCatalogRevision
        With cri
            .Note = "Bug fix for CT Single (F) Calculation."
            .ImplementationDate = New Date(2014, 1, 23)
            .EffectiveDate = New Date(2014, 1, 1)
            .ReleaseDate = New Date(2014, 1, 23)
            .RevisionCode = "2014-B.1"
        End With
        mCatalogRevisions.Add(CType(cri, ICatalogRevision))

        cri = New TaxObjects.AlteviaCatalogRevision
        With cri
            .Note = "Change for IL; See Help|Revision History for details."
            .ImplementationDate = New Date(2014, 1, 9)
            .EffectiveDate = New Date(2014, 1, 1)
            .ReleaseDate = New Date(2014, 1, 17)
            .RevisionCode = "2014-B"
        End With
        mCatalogRevisions.Add(CType(cri, ICatalogRevision))

        cri = New TaxObjects.AlteviaCatalogRevision
        With cri
            .Note = "Changes for MI, OR and PR; See Help|Revision History for details."
            .ImplementationDate = New Date(2014, 1, 6)
            .EffectiveDate = New Date(2014, 1, 1)
            .ReleaseDate = New Date(2014, 1, 6)
            .RevisionCode = "2014-A.3"
        End With
        mCatalogRevisions.Add(CType(cri, ICatalogRevision))

        cri = New TaxObjects.AlteviaCatalogRevision
        With cri
            .Note = "Changes for ND and VT; See Help|Revision History for details."
            .ImplementationDate = New Date(2014, 1, 1)
            .EffectiveDate = New Date(2014, 1, 1)
            .ReleaseDate = New Date(2013, 12, 24)
            .RevisionCode = "2014-A.2"
        End With
        mCatalogRevisions.Add(CType(cri, ICatalogRevision))

        cri = New TaxObjects.AlteviaCatalogRevision
        With cri
            .Note = "Changes for KY, MA, MO, OK and RI; See Help|Revision History for details."
            .ImplementationDate = New Date(2014, 1, 1)
            .EffectiveDate = New Date(2014, 1, 1)
            .ReleaseDate = New Date(2013, 12, 20)
            .RevisionCode = "2014-A.1"
        End With
        mCatalogRevisions.Add(CType(cri, ICatalogRevision))

        cri = New TaxObjects.AlteviaCatalogRevision
        With cri
            .Note = "New Release for 2014; See Help|Revision History for details."
            .ImplementationDate = New Date(2014, 1, 1)
            .EffectiveDate = New Date(2014, 1, 1)
            .ReleaseDate = New Date(2013, 12, 3)
            .RevisionCode = "2014-A"
        End With
        mCatalogRevisions.Add(CType(cri, ICatalogRevision))

    End Sub

    ''' <summary>
    ''' Two passes: the first rejects unauthorized ids before any object is built, and the second
    ''' maps the id to a form object built with the current demo flag. Ids that pass authorization
    ''' but have no mapping reach the final throw.
    ''' </summary>
    Public Overrides Function SelectByEffectivityDate(ByVal ObjId As pbInterfaces2.pbTaxObjId, ByVal EffDate As Date) As pbInterfaces2.ITaxObject

        Select Case ObjId
            ' Left empty so the federal id and NoTaxObj skip the IsValid check; every other id
            ' must pass it.
            Case pbTaxObjId.fed_1040_1401

            Case pbTaxObjId.NoTaxObj

            Case Else
                If Not IsValid(ObjId) Then Throw New Exception("Not Authorized")
        End Select

        ' Most ids map to one class whatever the date. NY, OH, PA/FutureReplace and WI choose a
        ' version by comparing EffDate to a cutoff.
        Select Case ObjId
            Case pbTaxObjId.fed_1040_1401 : Return New alteviaFed1401(mDemo)
            Case pbTaxObjId.AL_Form_40_1301 : Return New alteviaAL1301(mDemo)
            Case pbTaxObjId.AK_Form_0_1401 : Return New alteviaAK1401(mDemo)
            Case pbTaxObjId.AZ_Form_140_1101 : Return New alteviaAZ1101(mDemo)
            Case pbTaxObjId.AR_Form_AR1000f_0301 : Return New alteviaAR0301(mDemo)
            Case pbTaxObjId.CA_Form_540_1401 : Return New alteviaCA1401(mDemo)
            Case pbTaxObjId.CO_Form_104_1401 : Return New alteviaCO1401(mDemo)
            Case pbTaxObjId.CT_Form_CT_1040_1401 : Return New alteviaCT1401(mDemo)
            Case pbTaxObjId.DE_FORM_200_01_1401 : Return New alteviaDE1401(mDemo)
            Case pbTaxObjId.DC_Form_D_40_1401 : Return New alteviaDC1401(mDemo)
            Case pbTaxObjId.FL_Form_0_0701 : Return New alteviaFL0701(mDemo)
            Case pbTaxObjId.GA_Form_500_1301 : Return New alteviaGA1301(mDemo)
            Case pbTaxObjId.HI_Form_N_11_1401 : Return New alteviaHI1401(mDemo)
            Case pbTaxObjId.ID_Form_43_B_1401 : Return New alteviaID1401(mDemo)
            Case pbTaxObjId.IL_Form_IL1040_1401 : Return New alteviaIL1401(mDemo)
            Case pbTaxObjId.IN_Form_IT40_1401 : Return New alteviaIN1401(mDemo)
            Case pbTaxObjId.IA_Form_IA1040_1301 : Return New alteviaIA1301(mDemo)
            Case pbTaxObjId.KS_Form_K40_1401 : Return New alteviaKS1401(mDemo)
            Case pbTaxObjId.KY_740_1401 : Return New alteviaKY1401(mDemo)
            Case pbTaxObjId.LA_Form_IT540_0901 : Return New alteviaLA0901(mDemo)
            Case pbTaxObjId.ME_Form_1040ME_1401 : Return New alteviaME1401(mDemo)
            Case pbTaxObjId.MD_Form_Mdtax_1401 : Return New alteviaMD1401(mDemo)
            Case pbTaxObjId.MA_Form_1_1401 : Return New alteviaMA1401(mDemo)
            Case pbTaxObjId.MI_Form_MI_1040_1401 : Return New alteviaMI1401(mDemo)
            Case pbTaxObjId.MN_Form_M1_1401 : Return New alteviaMN1401(mDemo)
            Case pbTaxObjId.MS_Form_80105_0301 : Return New alteviaMS0301(mDemo)
            Case pbTaxObjId.MO_Form_MO1040_1401 : Return New alteviaMO1401(mDemo)
            Case pbTaxObjId.MT_Form_2_0501 : Return New alteviaMT0501(mDemo)
            Case pbTaxObjId.NE_Form_1040_N_1301 : Return New alteviaNE1301(mDemo)
            Case pbTaxObjId.NV_Form_9808_ITX_0701 : Return New alteviaNV0701(mDemo)
            Case pbTaxObjId.NH_Form_DP_10_0701 : Return New alteviaNH0701(mDemo)
            Case pbTaxObjId.NJ_Form_NJ1040_1401 : Return New alteviaNJ1401(mDemo)
            Case pbTaxObjId.NY_Form_IT201_1401
                ' The comparison is strict: an EffDate one day before the cutoff returns the 1401
                ' object, and the cutoff day itself returns 1402. The cutoff equals the effective
                ' date of the newest revision entry.
                If EffDate < New Date(2014, 8, 1) Then Return New alteviaNY1401(mDemo) Else Return New alteviaNY1402(mDemo)
            Case pbTaxObjId.NM_Form_PIT_1_1401 : Return New alteviaNM1401(mDemo)
            Case pbTaxObjId.NC_Form_D400_1401 : Return New alteviaNC1401(mDemo)
            Case pbTaxObjId.ND_Form_ND1_1401 : Return New alteviaND1401(mDemo)
            Case pbTaxObjId.OH_Form_IT1040_1401
                ' The cutoff equals the effective date of revision 2014-D, which added new OH
                ' tables.
                If EffDate < New Date(2014, 7, 1) Then Return New alteviaOH1401(mDemo) Else Return New alteviaOH1402(mDemo)
            Case pbTaxObjId.OK_Form_511_1401 : Return New alteviaOK1401(mDemo)
            ' Always the 1402 object here; the older OR versions are reachable only through
            ' SelectByImplementationDate.
            Case pbTaxObjId.OR_Form_40_1402
                 Return New alteviaOR1402(mDemo)
            ' FutureReplace shares this branch, so a revision detail carrying that id resolves to
            ' a PA object chosen by the same date test.
            Case pbTaxObjId.PA_Form_40_1401, pbTaxObjId.FutureReplace : If EffDate < New Date(2014, 7, 1) Then Return New alteviaPA1302(mDemo) Else Return New alteviaPA1401(mDemo)
            Case pbTaxObjId.PR_Form_480_30_1401
                 Return New alteviaPR1401(mDemo)
            Case pbTaxObjId.RI_Form_RI1040_1401 : Return New alteviaRI1401(mDemo)

            Case pbTaxObjId.SD_Form_0_0701 : Return New alteviaSD0701(mDemo)
            Case pbTaxObjId.SC_Form_10_0301 : Return New alteviaSC0301(mDemo)

            Case pbTaxObjId.TN_Form_0_0701 : Return New alteviaTN0701(mDemo)
            Case pbTaxObjId.TX_Form_0_0701 : Return New alteviaTX0701(mDemo)

            Case pbTaxObjId.UT_Form_TC_40_0802 : Return New alteviaUT0802(mDemo)
            Case pbTaxObjId.VT_40_1401 : Return New alteviaVT1401(mDemo)
            Case pbTaxObjId.VA_Form_760_0801 : Return New alteviaVA0801(mDemo)

            Case pbTaxObjId.WA_Form_0_0701 : Return New alteviaWA0701(mDemo)
            Case pbTaxObjId.WV_Form_IT140_0401 : Return New alteviaWV0401(mDemo)
            Case pbTaxObjId.WI_Form_1_1401
                ' The cutoff equals the effective date of revision 2014-C. Earlier dates get the
                ' 1101 object and later ones get 1401.
                If EffDate < New Date(2014, 4, 1) Then 
                    Return New alteviaWI1101(mDemo)
                End If
                Return New alteviaWI1401(mDemo)
            Case pbTaxObjId.WY_Form_0_0701 : Return New alteviaWY0701(mDemo)

            ' NoTaxObj still gets an object, built with the demo flag, rather than an error.
            Case pbTaxObjId.NoTaxObj : Return New alteviaNoTaxObj(mDemo)
        End Select
        ' Reached for any id that passed the authorization pass but matches no case above.
        Throw New Exception("Invalid Tax Object Id")
    End Function
    ''' <summary>
    ''' For six ids, an ImpDate before a cutoff returns an older class. When the case matches but
    ''' the date is not earlier, or for any other id, control falls to the effectivity selection.
    ''' </summary>
    Public Overrides Function SelectByImplementationDate(ByVal ObjId As pbInterfaces2.pbTaxObjId, ByVal ImpDate As Date) As pbInterfaces2.ITaxObject
        Select Case ObjId
            ' The IL, IN, ID, MI and PR cutoffs equal the implementation dates of revisions
            ' 2014-B, 2014-C.1, 2014-D, 2014-A.3 and 2014-A.3.
            Case pbTaxObjId.IL_Form_IL1040_1401 : If ImpDate < New Date(2014, 1, 9) Then Return New alteviaIL1301(mDemo)
            Case pbTaxObjId.IN_Form_IT40_1401 : If ImpDate < New Date(2014, 4, 28) Then Return New alteviaIN1101(mDemo)
            Case pbTaxObjId.ID_Form_43_B_1401 : If ImpDate < New Date(2014, 7, 1) Then Return New alteviaID1301(mDemo)
            Case pbTaxObjId.MI_Form_MI_1040_1401 : If ImpDate < New Date(2014, 1, 6) Then Return New alteviaMI1301(mDemo)
            Case pbTaxObjId.OR_Form_40_1402
                ' Three outcomes, worked through: before the first cutoff returns OR1301; from the
                ' first up to the day before the second returns OR1401; from the second onward
                ' falls through and returns OR1402. The cutoffs equal the 2014-A.3 implementation
                ' date and the 2014-B.2 release date.
                If ImpDate < New Date(2014, 1, 6) Then Return New alteviaOR1301(mDemo)
                If ImpDate < New Date(2014, 2, 4) Then Return New alteviaOR1401(mDemo)
            Case pbTaxObjId.PR_Form_480_30_1401 : If ImpDate < New Date(2014, 1, 6) Then Return New alteviaPR1301(mDemo)

        End Select
        ' ImpDate is passed in as the effective date, so NY, OH, PA and WI are also split by the
        ' implementation date here.
        Return SelectByEffectivityDate(ObjId, ImpDate)
    End Function

    ''' <summary>
    ''' Returns the shared list itself, so any change a caller makes is seen by every instance.
    ''' </summary>
    Public Shared ReadOnly Property AvailableYears() As List(Of Integer)
        Get
            Return mAvailableYears
        End Get
    End Property

    ''' <summary>
    ''' Same newest-first order that the constructors rely on when they read element 0.
    ''' </summary>
    Public Shared ReadOnly Property CatalogRevisions() As List(Of ICatalogRevision)
        Get
            Return mCatalogRevisions
        End Get
    End Property

End Class
