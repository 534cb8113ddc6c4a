Option Compare Text
Option Explicit On
Option Strict On

Imports System.IO
Imports Altevia.TaxEngine.TaxObjects

#Region " alteviaLicCheck "

''' <summary>
''' Passes the license path to the base constructor and then overrides CheckLic, which validates a
''' binary license file by single bytes at fixed positions.
''' </summary>
NotInheritable Class LicCheck : Inherits alteviaLicCheck

    Friend Sub New(ByVal LicPath As String)
        Call MyBase.New(LicPath)
        ' Assigned after the base constructor has finished, so any base code running during
        ' construction does not see this value.
        Me.mYear = 2009
    End Sub

#Region " CheckLic "
    ''' <summary>
    ''' A selector byte at position 1925 picks a region value and three further byte positions, and
    ''' the result is True only when all three positions hold their expected values; an unknown
    ''' selector or any mismatch returns False, while a missing file throws instead.
    ''' </summary>
    Protected Overrides Function CheckLic(ByVal LicPath As String) As Boolean
        If LicPath = "" Then
            ' An empty path falls back to the license file name in the application's own
            ' directory.
            LicPath = My.Application.Info.DirectoryPath
            LicPath &= "\TaxCat09.altevia"
        End If

        If File.Exists(LicPath) = False Then
            Dim Msg As String = "Your TaxCat09.altevia License file is missing."
            Throw New Exception(Msg)
        End If

        ' FreeFile supplies an unused file number, and every return after the open closes that
        ' number first.
        Dim intFile As Integer = FreeFile()
        FileOpen(intFile, LicPath, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)

        Dim b As Byte
        ' In Binary mode the record number is a 1-based byte offset, so this reads the single byte
        ' at position 1925.
        FileGet(intFile, b, 1925)

        'Now get Address for Company serial #
        Dim GiCo As Integer
        Dim Serial As Integer
        Dim User As Integer
        ' The fixed region values are distinct powers of two (1 to 64), though 116 and 75 share
        ' the same three check positions.
        Select Case CInt(b)
            'TRIAL altevia  
            Case 14
                Me.mRegion = 32
                Serial = 1809
                GiCo = 1205
                User = 1952
                'OH  
            Case 82
                Me.mRegion = 8
                Serial = 1975
                GiCo = 1184
                User = 2035
                'IN 
            Case 116
                Me.mRegion = 1
                Serial = 1812
                GiCo = 1069
                User = 1791
                'KY  
            Case 75
                Me.mRegion = 16
                Serial = 1812
                GiCo = 1069
                User = 1791
                'CA  
            Case 44
                Me.mRegion = 4
                Serial = 2010
                GiCo = 1025
                User = 1775
                'AZ'
            Case 30
                Me.mRegion = 2
                Serial = 2019
                GiCo = 1177
                User = 1921
            Case 109 'VT
                Me.mRegion = 64
                Serial = 2018
                GiCo = 1177
                User = 1921
            Case 98
                Dim bytRegion As Byte
                FileGet(intFile, bytRegion, 1714)
                ' The region comes from the byte at position 1714 and is negated, so this case
                ' yields 0 to -255 and never overlaps the positive fixed values.
                Me.mRegion = -bytRegion
                Serial = 1948
                GiCo = 1112
                User = 1932
            Case Else
                FileClose(intFile)
                Return False
        End Select

        'Check for ALTEVIA 
        FileGet(intFile, b, GiCo)
        If b <> 71 Then
            FileClose(intFile)
            Return False
        End If

        'Check SerialNumber
        FileGet(intFile, b, Serial)
        If b <> 80 Then
            FileClose(intFile)
            Return False
        End If

        'Check for User
        FileGet(intFile, b, User)
        If b <> 73 Then
            FileClose(intFile)
            Return False
        End If

        FileClose(intFile)
        Return True
    End Function
#End Region


End Class
#End Region


#Region " alteviaAK0901 "
    ''' <summary>
    ''' The shared constructor builds the tax data once, and each instance copies it into the
    ''' inherited fields.
    ''' </summary>
    Public NotInheritable Class alteviaAK0901 : Inherits Altevia.TaxEngine.TaxObjects.alteviaTaxObject

#Region " Private Declarations "

        Private Shared mTaxObjId As pbInterfaces2.pbTaxObjId
        Private Shared mTaxObjName As String
        Private Shared mEffectiveDate, mImplementationDate As Date
        Private Shared mEmpTaxDecs As New alteviaTaxDescriptions
        Private Shared mEmperTaxDecs As New alteviaTaxDescriptions
        ''' <summary>
        ''' Neither rate nor the bonus tip is assigned anywhere here, so they keep 0 and an empty
        ''' string.
        ''' </summary>
        Private Shared mDeftSupRate As Double
        Private Shared mBonusRate As Double
        Private Shared mBonusRateTip As String = ""

        Private Const mUnempRate As Double = 0.005
        Private Const mMaxUnempWages As Double = 32700
        ''' <summary>
        ''' Equals the rate times the wage cap: 0.005 × 32700 = 163.5.
        ''' </summary>
        Private Const mMaxUnempTax As Double = 163.5

#End Region
#Region " Shared New "
        'Initializes the shared variables for this object 
        Shared Sub New()
            ' Runs once, before the first use of the class, so every instance sees the same
            ' initialized values.
            Call Init()
        End Sub

#Region " Private Shared Sub Init "
        Private Shared Sub Init()

            mTaxObjId = pbInterfaces2.pbTaxObjId.AK
            mTaxObjName = "Alaska"
            mEffectiveDate = ChangeDate("1-1-2009")
            mImplementationDate = ChangeDate("1-1-2009")

            Call InitWH()
            Call InitOtherTaxes()

        End Sub
#End Region

#Region " Private Shared Sub InitWH "
        Private Shared Sub InitWH()

        End Sub
#End Region
#Region " Private Shared Sub InitOtherTaxes "

        Private Shared Sub InitOtherTaxes()

            '============  Unemployment defintions ============
            Dim UnempTaxDef As New alteviaTaxDefinition
            Dim TaxTable As alteviaTaxTable

            UnempTaxDef.Name = "UT"
            UnempTaxDef.PreTaxRec = New alteviaPreTaxRecognizer(True)
            UnempTaxDef.TaxRateType = pbInterfaces2.pbTaxRateType.Progressive_Bracket

            ' The first row pairs the wage cap with the maximum tax at a zero rate, and the second
            ' pairs zero amounts with the 0.5% rate.
            TaxTable = UnempTaxDef.TaxTables.Add("UT")
            With TaxTable
                .Add(mMaxUnempWages, mMaxUnempTax, 0.0)
                .Add(0.0, 0.0, mUnempRate)
            End With

            '========== UI Tax Decs ======= 
            Dim UnempTaxDesc As New alteviaTaxDescription
            UnempTaxDesc.ExcludeCode = pbInterfaces2.pbExclude.StLocal1
            UnempTaxDesc.ShortName = "Unempl. Tax"
            UnempTaxDesc.LongName = "Unemployment Compensation Fund"
            UnempTaxDesc.TaxDefinitions = New alteviaTaxDefinitions
            UnempTaxDesc.TaxDefinitions.Add(UnempTaxDef)
            UnempTaxDesc.TaxType = pbInterfaces2.pbTaxType.UC
            ' Only the employee collection receives a description here, so mEmperTaxDecs stays
            ' empty.
            mEmpTaxDecs.Add(UnempTaxDesc)


        End Sub

#End Region
#End Region
#Region " Friend Sub New "
        Friend Sub New(ByVal IsDemo As Boolean)

            ' This is the only per-instance value and is set before the shared data is copied.
            mIsDemo = IsDemo

            'Initialize the inherited shared variables first 
            MyBase.mImplementationDate = mImplementationDate
            MyBase.mTaxObjId = mTaxObjId
            MyBase.mTaxObjName = mTaxObjName
            MyBase.mEffectiveDate = mEffectiveDate
            MyBase.mEmpTaxDecs = mEmpTaxDecs
            MyBase.mEmperTaxDecs = mEmperTaxDecs
            MyBase.mDeftSupRate = mDeftSupRate
            MyBase.mBonusRate = mBonusRate
            MyBase.mBonusRateTip = mBonusRateTip
            ' These run last because they are inherited and may read the fields assigned just
            ' above.
            Call Me.InitEmpTaxes()
            Call Me.InitEmperTaxes()

        End Sub
#End Region

    End Class
#End Region
