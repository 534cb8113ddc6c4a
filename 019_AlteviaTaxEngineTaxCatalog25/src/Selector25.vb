' Builds the 2025 catalog of tax calculators and picks which calculator object to hand out for a
' federal, state or territory tax id. A shared constructor fills the static revision and year
' lists once. Every instance constructor then points its base class at that same revision list and
' takes the first entry's code as its current revision. SelectByEffectivityDate checks
' authorization for every id except Fed and NoAddOn, then maps the id to one calculator class
' built with the instance's demo flag. SelectByImplementationDate first handles a few year-end
' dates for Fed, CO and ND and passes everything else to SelectByEffectivityDate.
#Region " Imports "
Imports Altevia.TaxEngine.TaxObjects
Imports Altevia.TaxEngine.pbInterfaces2
#End Region
#Region " Selector "
''' <summary>
''' With ClassInterfaceType.None, COM clients reach this class only through the interfaces it
''' implements, not through a generated class interface.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public NotInheritable Class Selector25
	Inherits alteviaSelector

#Region " Common Data "
	''' <summary>
	''' Newest-first list of revisions, shared by every instance; index 0 is the revision each
	''' constructor makes current.
	''' </summary>
	Private Shared mCatalogRevisions As List(Of ICatalogRevision)
	''' <summary>
	''' Holds the single year 2025 once the shared constructor has run.
	''' </summary>
	Private Shared mAvailableYears As List(Of Integer)

	''' <summary>
	''' Returns the shared list itself rather than a copy, so a caller that adds or removes items
	''' changes it for every instance.
	''' </summary>
	Public Shared ReadOnly Property AvailableYears() As List(Of Integer)
		Get
			Return mAvailableYears
		End Get
	End Property

	Public Shared ReadOnly Property CatalogRevisions() As List(Of ICatalogRevision)
		Get
			Return mCatalogRevisions
		End Get
	End Property
	''' <summary>
	''' All dates in the revision list and in SelectByImplementationDate are built from this value,
	''' so changing it shifts every cutoff together.
	''' </summary>
	Private Const mCatalogYear As Integer = 2025

#End Region

#Region " Constructors "
	''' <summary>
	''' Runs once, before the first instance or shared member is used, so the revision list exists
	''' before any instance constructor reads index 0.
	''' </summary>
	Shared Sub New()
		AddRevisionNotes()
	End Sub

	Public Sub New()
		Init("")
	End Sub

	Public Sub New(ByVal LicPath As String)
		Init(LicPath)
	End Sub

	''' <summary>
	''' Does not create the license object or set the help file as Init does; it sets region and
	''' demo mode, then calls PbInitialize instead of Initialize.
	''' </summary>
	Public Sub New(ByVal Demo As Boolean, ByVal region As Integer)
		mRegion = region
		mDemo = Demo
		PbInitialize()
		' Index 0 is "2025-Y", the entry with the latest implementation date.
		Me.mRevision = mCatalogRevisions(0).RevisionCode
		MyBase.mCatalogRevisions = mCatalogRevisions
		MyBase.mTaxYear = mCatalogYear
	End Sub

	''' <summary>
	''' Shared by the parameterless and license-path constructors; the parameterless one passes an
	''' empty path.
	''' </summary>
	Private Sub Init(ByVal LicPath As String)
		mLic = New LicCheck(LicPath)
		mHelpFile = "TheHelpFile"
		Initialize()
		' The base receives a reference to the shared list, so all instances and the base see the
		' same entries.
		MyBase.mCatalogRevisions = mCatalogRevisions
		mRevision = mCatalogRevisions(0).RevisionCode
		MyBase.mTaxYear = mCatalogYear
	End Sub

#End Region

#Region " Catalog Methods "

	''' <summary>
	''' Called only from the shared constructor. The Nothing checks create the lists, but a second
	''' call would still append duplicate entries. Entries are added in descending
	''' implementation-date order, from Dec 31 down to Jan 1, which keeps the newest at index 0.
	''' </summary>
	Private Shared Sub AddRevisionNotes()
		If mAvailableYears Is Nothing Then mAvailableYears = New List(Of Integer)
		If mCatalogRevisions Is Nothing Then mCatalogRevisions = New List(Of ICatalogRevision)
		mAvailableYears.Add(mCatalogYear)
		Dim gRevNote As New AlteviaCatalogRevision
		With gRevNote
			.Note = "Old W-4 rules with new rules for CO."
			' The Dec 31 and Dec 30 implementation dates of 2025-Y and 2025-X match the exact days
			' that SelectByImplementationDate tests for Fed, CO and ND; change them together.
			.ImplementationDate = New Date(mCatalogYear, 12, 31)
			.EffectiveDate = New Date(mCatalogYear + 1, 1, 1) '<- Deferral to Jan 1, 2026.
			.ReleaseDate = New Date(mCatalogYear + 1, 1, 1)   '<- Deferral to Jan 1, 2026.
			.RevisionCode = "2025-Y"
		End With
		mCatalogRevisions.Add(gRevNote)

		gRevNote = New AlteviaCatalogRevision
		With gRevNote
			.Note = "Old W-4 rules for Fed and both CO and ND"
			.ImplementationDate = New Date(mCatalogYear, 12, 30)
			.EffectiveDate = New Date(mCatalogYear + 1, 1, 1) '<- Deferral to Jan 1, 2026.
			.ReleaseDate = New Date(mCatalogYear + 1, 1, 1)   '<- Deferral to Jan 1, 2026.
			.RevisionCode = "2025-X"
		End With
		mCatalogRevisions.Add(gRevNote)

		gRevNote = New AlteviaCatalogRevision
		With gRevNote
			.Note = "Upates Kansas withholding formula."
			.ImplementationDate = New Date(mCatalogYear, 4, 7)
			.EffectiveDate = New Date(mCatalogYear, 1, 1)
			.ReleaseDate = New Date(mCatalogYear, 4, 7)
			.RevisionCode = "2025-B.4"
		End With
		mCatalogRevisions.Add(gRevNote)

		gRevNote = New AlteviaCatalogRevision
		With gRevNote
			.Note = "Upates Arkansas withholding formula."
			.ImplementationDate = New Date(mCatalogYear, 3, 26)
			.EffectiveDate = New Date(mCatalogYear, 1, 1)
			.ReleaseDate = New Date(mCatalogYear, 3, 26)
			.RevisionCode = "2025-B.3"
		End With
		mCatalogRevisions.Add(gRevNote)

		gRevNote = New AlteviaCatalogRevision
		With gRevNote
			.Note = "Upates for CT, ID, IN, KS, ME, NJ and UT."
			.ImplementationDate = New Date(mCatalogYear, 2, 24)
			.EffectiveDate = New Date(mCatalogYear, 1, 1)
			.ReleaseDate = New Date(mCatalogYear, 2, 24)
			.RevisionCode = "2025-B.2"
		End With
		mCatalogRevisions.Add(gRevNote)

		gRevNote = New AlteviaCatalogRevision
		With gRevNote
			.Note = "Upates Mayland withholding formula."
			.ImplementationDate = New Date(mCatalogYear, 1, 30)
			.EffectiveDate = New Date(mCatalogYear, 1, 1)
			.ReleaseDate = New Date(mCatalogYear, 2, 14)
			.RevisionCode = "2025-B.1"
		End With
		mCatalogRevisions.Add(gRevNote)

		gRevNote = New AlteviaCatalogRevision
		With gRevNote
			.Note = "Upates GA, IL, MA, MS, OR, RI, VT and WV."
			.ImplementationDate = New Date(mCatalogYear, 1, 1)
			.EffectiveDate = New Date(mCatalogYear, 1, 1)
			.ReleaseDate = New Date(mCatalogYear, 1, 1)
			.RevisionCode = "2025-B"
		End With
		mCatalogRevisions.Add(gRevNote)

		gRevNote = New AlteviaCatalogRevision
		With gRevNote
			.Note = "See Help|Revision History for details."
			.ImplementationDate = New Date(mCatalogYear, 1, 1)
			.EffectiveDate = New Date(mCatalogYear, 1, 1)
			.ReleaseDate = New Date(mCatalogYear, 1, 1)
			.RevisionCode = "2025-A"
		End With
		mCatalogRevisions.Add(gRevNote)

	End Sub

	''' <summary>
	''' The first Select lets Fed and NoAddOn through without an IsValid check. Any other id must
	''' pass IsValid, or the call throws before any object is built.
	''' </summary>
	Public Overrides Function SelectByEffectivityDate(ByVal ObjId As pbTaxObjId, ByVal EffDate As Date) As ITaxObject

		Select Case ObjId
			Case pbTaxObjId.Fed
			Case pbTaxObjId.NoAddOn
			Case Else
				If Not IsValid(ObjId) Then Throw New Exception("Not Authorized")
		End Select

		' Each call builds a new calculator carrying the instance's demo flag. Several ids map to
		' classes from earlier catalog years, such as alteviaFL0701 or alteviaDE1401.
		Select Case ObjId
				Case pbTaxObjId.Fed : Return New alteviaFed2501(mDemo)
				Case pbTaxObjId.AL : Return New alteviaAL2201(mDemo)
				Case pbTaxObjId.AK : Return New alteviaAK2501(mDemo)
				Case pbTaxObjId.AZ : Return New alteviaAZ2301(mDemo)
				Case pbTaxObjId.AR : Return New alteviaAR2501(mDemo)
				Case pbTaxObjId.CA : Return New alteviaCA2501(mDemo)
				Case pbTaxObjId.CO : Return New alteviaCO2401(mDemo)
				Case pbTaxObjId.CT : Return New alteviaCT2501(mDemo)
				Case pbTaxObjId.DE : Return New alteviaDE1401(mDemo)
				Case pbTaxObjId.DC : Return New alteviaDC2401(mDemo)
				Case pbTaxObjId.FL : Return New alteviaFL0701(mDemo)
				Case pbTaxObjId.GA : Return New alteviaGA2501(mDemo)
				Case pbTaxObjId.HI : Return New alteviaHI2501(mDemo)
				Case pbTaxObjId.ID : Return New alteviaID2402(mDemo)
				Case pbTaxObjId.IN : Return New alteviaIN2501(mDemo)
				Case pbTaxObjId.IL : Return New alteviaIL2501(mDemo)
				Case pbTaxObjId.IA : Return New alteviaIA2501(mDemo)
				Case pbTaxObjId.KS : Return New alteviaKS2401(mDemo)
				Case pbTaxObjId.KY : Return New alteviaKY2501(mDemo)
				Case pbTaxObjId.LA : Return New alteviaLA2501(mDemo)
				Case pbTaxObjId.ME : Return New alteviaME2501(mDemo)
				Case pbTaxObjId.MD : Return New alteviaMD2501(mDemo)
				Case pbTaxObjId.MA : Return New alteviaMA2501(mDemo)
				Case pbTaxObjId.MI : Return New alteviaMI2501(mDemo)
				Case pbTaxObjId.MN : Return New alteviaMN2501(mDemo)
				Case pbTaxObjId.MS : Return New alteviaMS2501(mDemo)
				Case pbTaxObjId.MO : Return New alteviaMO2501(mDemo)
				Case pbTaxObjId.MT : Return New alteviaMT2501(mDemo)
				Case pbTaxObjId.NE : Return New alteviaNE2501(mDemo)
				Case pbTaxObjId.NV : Return New alteviaNV0701(mDemo)
				Case pbTaxObjId.NH : Return New alteviaNH0701(mDemo)
				Case pbTaxObjId.NJ : Return New alteviaNJ2501(mDemo)
				Case pbTaxObjId.NM : Return New alteviaNM2501(mDemo)
				Case pbTaxObjId.NY : Return New alteviaNY2501(mDemo)
				Case pbTaxObjId.NC : Return New alteviaNC2501(mDemo)
				Case pbTaxObjId.ND : Return New alteviaND2501(mDemo)
				Case pbTaxObjId.OH : Return New alteviaOH2402(mDemo)
				Case pbTaxObjId.OK : Return New alteviaOK2401(mDemo)
				Case pbTaxObjId.OR : Return New alteviaOR2501(mDemo)
				Case pbTaxObjId.PA : Return New alteviaPA2301(mDemo)
				Case pbTaxObjId.PR : Return New alteviaPR1501(mDemo)
				Case pbTaxObjId.RI : Return New alteviaRI2501(mDemo)
				Case pbTaxObjId.SD : Return New alteviaSD0701(mDemo)
				Case pbTaxObjId.SC : Return New alteviaSC2501(mDemo)
				Case pbTaxObjId.TN : Return New alteviaTN0701(mDemo)
				Case pbTaxObjId.TX : Return New alteviaTX0701(mDemo)
				Case pbTaxObjId.UT : Return New alteviaUT2401(mDemo)
				Case pbTaxObjId.VT : Return New alteviaVT2501(mDemo)
				Case pbTaxObjId.VA : Return New alteviaVA2401(mDemo)
				Case pbTaxObjId.WA : Return New alteviaWA2401(mDemo)
				Case pbTaxObjId.WV : Return New alteviaWV2501(mDemo)
				Case pbTaxObjId.WI : Return New alteviaWI2201(mDemo)
				Case pbTaxObjId.WY : Return New alteviaWY0701(mDemo)
				Case pbTaxObjId.NoAddOn : Return New alteviaNoTaxObj(mDemo)
			' Reached only for ids that passed IsValid but have no case here.
			Case Else : Throw New Exception("Invalid Tax Object Id")
		End Select
	End Function

	Public Overrides Function SelectByImplementationDate(ByVal ObjId As pbTaxObjId, ByVal ImpDate As Date) As ITaxObject
		' Dropping the time part lets the exact-day tests match. For example, 30 Dec 2025 at 15:00
		' becomes 30 Dec 2025 and selects alteviaCO2409.
		ImpDate = ImpDate.Date
		Select Case ObjId
			Case pbTaxObjId.Fed
				' Any date on or after Dec 30, 2025 gets alteviaFed2509. Earlier dates fall
				' through to alteviaFed2501.
				If ImpDate >= New Date(mCatalogYear, 12, 30) Then Return New alteviaFed2509(mDemo)
			Case pbTaxObjId.CO
				' Only these two exact days pick a CO calculator here. Every other date falls
				' through to alteviaCO2401 below.
				If ImpDate = New Date(mCatalogYear, 12, 30) Then Return New alteviaCO2409(mDemo)
				If ImpDate = New Date(mCatalogYear, 12, 31) Then Return New alteviaCO2401(mDemo)
			Case pbTaxObjId.ND
				' ND never falls through: Dec 30 gives alteviaND2509 and every other date gives
				' alteviaND2501.
				If ImpDate = New Date(mCatalogYear, 12, 30) Then
					Return New alteviaND2509(mDemo)
				Else
					Return New alteviaND2501(mDemo)
				End If
		End Select
		' Three cases end up here: Fed dates before Dec 30, CO dates other than Dec 30 and 31, and
		' every other id. The implementation date is passed on as the effectivity date.
		Return SelectByEffectivityDate(ObjId, ImpDate)
	End Function

#End Region

End Class
#End Region
