' Filters a shared catalogue of jurisdiction entries, built once for the type, into a per-instance
' dictionary of the objects a selector may serve, and exposes that dictionary wrapped as
' LicensedObjects. Subclasses supply the license checker, tax year, revision, help file and
' catalog revisions, and implement both date-based selection methods. A subclass must call either
' Initialize, which first copies the region and demo flag from the license, or PbInitialize, which
' uses the mRegion and mDemo values the subclass set itself. Either must run only once, because a
' second build adds keys that already exist and Dictionary.Add throws.
Option Compare Text
Option Strict On
Option Explicit On
Imports Altevia.TaxEngine.pbInterfaces2

<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public MustInherit Class alteviaSelector : Implements ITaxObjSelecter
    ''' <summary>
    ''' Nothing in this class assigns mRevision, mHelpFile or mTaxYear; the read-only properties
    ''' below return whatever a subclass stores.
    ''' </summary>
    Protected mRevision As String
    Protected mHelpFile As String

    Protected mTaxYear As Integer
    Protected mRegion As Integer
    Protected mDemo As Boolean
    Protected mValidObjs As New Dictionary(Of Integer, alteviaTaxObjInfo)
    Protected mLicObjs As alteviaLicObjs
    Protected mLic As ILicenseCheck

    ''' <summary>
    ''' mLic must be set before this call. Region and demo are copied before the build because
    ''' BuildValidObjList branches on them.
    ''' </summary>
    Protected Sub Initialize()
        mRegion = mLic.Region
        mDemo = mLic.Demo
        BuildValidObjList()

        mLicObjs = New alteviaLicObjs(mValidObjs)
    End Sub
    ''' <summary>
    ''' If mRegion and mDemo are left at 0 and False, BuildValidObjList takes the single-entry
    ''' branch with index -1, and Item throws.
    ''' </summary>
    Protected Sub PbInitialize()
        BuildValidObjList()
        mLicObjs = New alteviaLicObjs(mValidObjs)
    End Sub

    ''' <summary>
    ''' Filled once by the shared constructor and shared by every instance and subclass, all of
    ''' which only read it.
    ''' </summary>
    Protected Shared mObjInfos As New List(Of alteviaTaxObjInfo)
    Shared Sub New()
        BuildTaxObjList()
    End Sub

    Public ReadOnly Property TaxCatalogRevisionCode() As String Implements pbInterfaces2.ITaxObjSelecter.TaxCatalogRevisionCode
        Get
            Return mRevision
        End Get
    End Property

    Public ReadOnly Property HelpFileName() As String Implements pbInterfaces2.ITaxObjSelecter.HelpFileName
        Get
            Return mHelpFile
        End Get
    End Property

    Public ReadOnly Property LicensedObjects() As pbInterfaces2.ILicensedTaxObjects Implements pbInterfaces2.ITaxObjSelecter.LicensedObjects
        Get
            Return mLicObjs
        End Get
    End Property

    Protected mCatalogRevisions As List(Of ICatalogRevision)
    Public MustOverride Function SelectByEffectivityDate(ByVal ObjId As pbInterfaces2.pbTaxObjId, ByVal EffDate As Date) As pbInterfaces2.ITaxObject Implements ITaxObjSelecter.SelectByEffectivityDate
    Public MustOverride Function SelectByImplementationDate(ByVal ObjId As pbInterfaces2.pbTaxObjId, ByVal ImpDate As Date) As pbInterfaces2.ITaxObject Implements ITaxObjSelecter.SelectByImplementationDate

    ''' <summary>
    ''' Admits an ObjId only if BuildValidObjList stored an entry under its integer value.
    ''' </summary>
    Protected Function IsValid(ByVal ObjId As pbInterfaces2.pbTaxObjId) As Boolean
        Return mValidObjs.ContainsKey(CInt(ObjId))
    End Function

    Public ReadOnly Property IsDemo() As Boolean Implements pbInterfaces2.ITaxObjSelecter.IsDemo
        Get
            Return mDemo
        End Get
    End Property

    ''' <summary>
    ''' The entry whose last argument is n sits at list position n - 1, for n from 1 to 52. The
    ''' final entry, whose last argument is 0, sits at position 52. BuildValidObjList relies on this
    ''' order when the region is not positive.
    ''' </summary>
    Private Shared Sub BuildTaxObjList()
        mObjInfos.Add(New alteviaTaxObjInfo("AL", "Alabama", 5, 1))
        mObjInfos.Add(New alteviaTaxObjInfo("AK", "Alaska", 3, 2))
        mObjInfos.Add(New alteviaTaxObjInfo("AZ", "Arizona", 3, 3))
        mObjInfos.Add(New alteviaTaxObjInfo("AR", "Arkansas", 5, 4))
        mObjInfos.Add(New alteviaTaxObjInfo("CA", "California", 35, 5))
        mObjInfos.Add(New alteviaTaxObjInfo("CO", "Colorado", 3, 6, pbRounding.NoCentsToWholeDollars))
        mObjInfos.Add(New alteviaTaxObjInfo("CT", "Connecticut", 9, 7))
        mObjInfos.Add(New alteviaTaxObjInfo("DE", "Delaware", 9, 8))
        mObjInfos.Add(New alteviaTaxObjInfo("DC", "Dist of Columbia", 9, 9))
        mObjInfos.Add(New alteviaTaxObjInfo("FL", "Florida", 5, 10))
        mObjInfos.Add(New alteviaTaxObjInfo("GA", "Georgia", 5, 11))
        mObjInfos.Add(New alteviaTaxObjInfo("HI", "Hawaii", 3, 12))
        mObjInfos.Add(New alteviaTaxObjInfo("ID", "Idaho", 3, 13, pbRounding.NoCentsToWholeDollars))
        mObjInfos.Add(New alteviaTaxObjInfo("IL", "Illinois", 17, 14))
        mObjInfos.Add(New alteviaTaxObjInfo("IN", "Indiana", 17, 15))
        mObjInfos.Add(New alteviaTaxObjInfo("IA", "Iowa", 17, 16, pbRounding.UpCentToWholeDollars))
        mObjInfos.Add(New alteviaTaxObjInfo("KS", "Kansas", 17, 17, pbRounding.UpCentToWholeDollars))
        mObjInfos.Add(New alteviaTaxObjInfo("KY", "Kentucky", 17, 18))
        mObjInfos.Add(New alteviaTaxObjInfo("LA", "Louisiana", 5, 19))
        mObjInfos.Add(New alteviaTaxObjInfo("ME", "Maine", 9, 20, pbRounding.NoCentsToWholeDollars))
        mObjInfos.Add(New alteviaTaxObjInfo("MD", "Maryland", 9, 21))
        mObjInfos.Add(New alteviaTaxObjInfo("MA", "Massachusetts", 9, 22))
        mObjInfos.Add(New alteviaTaxObjInfo("MI", "Michigan", 17, 23))
        mObjInfos.Add(New alteviaTaxObjInfo("MN", "Minnesota", 17, 24))
        mObjInfos.Add(New alteviaTaxObjInfo("MS", "Mississippi", 5, 25, pbRounding.NoCentsToWholeDollars))
        mObjInfos.Add(New alteviaTaxObjInfo("MO", "Missouri", 17, 26))
        mObjInfos.Add(New alteviaTaxObjInfo("MT", "Montana", 3, 27))
        mObjInfos.Add(New alteviaTaxObjInfo("NE", "Nebraska", 3, 28))
        mObjInfos.Add(New alteviaTaxObjInfo("NV", "Nevada", 5, 29))
        mObjInfos.Add(New alteviaTaxObjInfo("NH", "New Hampshire", 9, 30))
        mObjInfos.Add(New alteviaTaxObjInfo("NJ", "New Jersey", 9, 31))
        mObjInfos.Add(New alteviaTaxObjInfo("NM", "New Mexico", 3, 32))
        mObjInfos.Add(New alteviaTaxObjInfo("NY", "New York", 9, 33))
        mObjInfos.Add(New alteviaTaxObjInfo("NC", "North Carolina", 5, 34, pbRounding.NoCentsToWholeDollars))
        mObjInfos.Add(New alteviaTaxObjInfo("ND", "North Dakota", 3, 35, pbRounding.UpCentToWholeDollars))
        mObjInfos.Add(New alteviaTaxObjInfo("OH", "Ohio", 17, 36))
        mObjInfos.Add(New alteviaTaxObjInfo("OK", "Oklahoma", 3, 37, pbRounding.NoCentsToWholeDollars))
        mObjInfos.Add(New alteviaTaxObjInfo("OR", "Oregon", 3, 38))
        mObjInfos.Add(New alteviaTaxObjInfo("PA", "Pennsylvania", 9, 39))
        mObjInfos.Add(New alteviaTaxObjInfo("PR", "Puerto Rico", 13, 40))
        mObjInfos.Add(New alteviaTaxObjInfo("RI", "Rhode Island", 9, 41))
        mObjInfos.Add(New alteviaTaxObjInfo("SC", "South Carolina", 5, 42))
        mObjInfos.Add(New alteviaTaxObjInfo("SD", "South Dakota", 3, 43))
        mObjInfos.Add(New alteviaTaxObjInfo("TN", "Tennessee", 21, 44))
        mObjInfos.Add(New alteviaTaxObjInfo("TX", "Texas", 7, 45))
        mObjInfos.Add(New alteviaTaxObjInfo("UT", "Utah", 3, 46))
        mObjInfos.Add(New alteviaTaxObjInfo("VT", "Vermont", 9, 47))
        mObjInfos.Add(New alteviaTaxObjInfo("VA", "Virginia", 9, 48))
        mObjInfos.Add(New alteviaTaxObjInfo("WA", "Washington", 3, 49))
        mObjInfos.Add(New alteviaTaxObjInfo("WV", "West Virginia", 9, 50, pbRounding.NoCentsToWholeDollars))
        mObjInfos.Add(New alteviaTaxObjInfo("WI", "Wisconsin", 17, 51))
        mObjInfos.Add(New alteviaTaxObjInfo("WY", "Wyoming", 3, 52))
        mObjInfos.Add(New alteviaTaxObjInfo("XX", "Federal Tax Only", 127, 0))
    End Sub

    Private Sub BuildValidObjList()
        Dim toi As alteviaTaxObjInfo
        ' Demo mode ignores the region and admits every catalogue entry.
        If mDemo Then
            For Each toi In mObjInfos
                mValidObjs.Add(toi.Id, toi)
            Next
        Else
            ' A positive region is used as a bit mask: an entry is admitted when its Region shares
            ' at least one set bit with it. For example, with mRegion = 4, an entry whose Region
            ' is 5 gives 5 And 4 = 4 and is admitted, while one whose Region is 3 gives 3 And 4 =
            ' 0 and is left out.
            If mRegion > 0 Then
                For Each toi In mObjInfos
                    If (toi.Region And mRegion) > 0 Then
                        mValidObjs.Add(toi.Id, toi)
                    End If
                Next
            Else
                ' A zero or negative region names a single entry: -n picks list position n - 1, so
                ' -5 gives index 4. Values from -1 to -52 reach an entry ahead of the final one; a
                ' value that lands outside the list makes Item throw ArgumentOutOfRangeException.
                Dim index As Integer = 0 - mRegion
                index = index - 1
                toi = mObjInfos.Item(index)
                mValidObjs.Add(toi.Id, toi)
                ' The final catalogue entry is added as well, under key 0.
                mValidObjs.Add(0, mObjInfos.Item(mObjInfos.Count - 1))
            End If
        End If
    End Sub

    Public ReadOnly Property Region() As Integer Implements pbInterfaces2.ITaxObjSelecter.Region
        Get
            Return mRegion
        End Get
    End Property

    Public ReadOnly Property TaxYear() As Integer Implements pbInterfaces2.ITaxObjSelecter.TaxYear
        Get
            Return mTaxYear
        End Get
    End Property

    ''' <summary>
    ''' ToArray returns a fresh array, so callers cannot change mCatalogRevisions through it. The
    ''' subclass must have assigned that list, because a Nothing list makes this getter throw
    ''' NullReferenceException.
    ''' </summary>
    Public ReadOnly Property CatalogRevisions() As pbInterfaces2.ICatalogRevision() Implements pbInterfaces2.ITaxObjSelecter.CatalogRevisions
        Get
            Return mCatalogRevisions.ToArray
        End Get
    End Property
End Class
