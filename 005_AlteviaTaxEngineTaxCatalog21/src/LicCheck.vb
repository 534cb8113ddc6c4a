Option Compare Text
Imports Altevia.TaxEngine.TaxObjects

Friend NotInheritable Class LicCheck
    Inherits alteviaLicCheck

    Friend Sub New(ByVal LicPath As String)
        MyBase.New(LicPath)
        mYear = 2021
    End Sub

    Protected Overrides Function CheckLic(ByVal LicPath As String) As Boolean
        If LicPath = "" Then
            LicPath = My.Application.Info.DirectoryPath
            LicPath += "\TaxCat21.altevia"
        End If

        Dim h As Byte ' Holds value re licensed Geo Region to test for
        Dim LegDateOffset As Integer ' Holds the offset of where the legal values begin
        Dim LegDateExpire As Integer ' Holds the offset of where the Expiration values begin
        Dim whichYear As Integer  'holds the offset of where the year tests begin

        Dim ldat As Byte ' Holds the byte read at each test offset.
        Dim Msg As String ' Used to hold exception message

        ' Test for existance of File
        If Not System.IO.File.Exists(LicPath) Then
            Msg = "Your TaxCat21.altevia License file is missing."
            Throw New System.Exception(Msg)
        End If

        Dim F As Integer = FreeFile()
        FileOpen(F, LicPath, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)

        FileGet(F, h, 1273) ' Pointer to license type 

        Select Case h
            ' Geo Region Offset Pointers
            Case Asc(":")
                mRegion = GeoRegion.PrimaryWork
                LegDateOffset = 1859
                LegDateExpire = 1256
                whichYear = 2013

            Case 20
                mRegion = GeoRegion.PostalWork
                LegDateOffset = 2029
                LegDateExpire = 1070
                whichYear = 1828

            Case Asc("u")
                mRegion = GeoRegion.LocalWork
                LegDateOffset = 1975
                LegDateExpire = 1175
                whichYear = 1871

            Case Asc("L")
                mRegion = GeoRegion.PrimaryResidence
                LegDateOffset = 1875
                LegDateExpire = 1099
                whichYear = 2038

            Case Asc("f")
                mRegion = GeoRegion.PostalResidence
                LegDateOffset = 2037
                LegDateExpire = 1590
                whichYear = 1876

            Case Asc("a")
                mRegion = GeoRegion.LocalResidence
                LegDateOffset = 2006
                LegDateExpire = 1135
                whichYear = 1919

            Case Asc("{")
                mRegion = GeoRegion.Demo
                LegDateOffset = 1858
                LegDateExpire = 1058
                whichYear = 2016

            Case 5
                Dim v As Byte
                FileGet(F, v, 1714)
                mRegion = -v
                LegDateOffset = 1938
                LegDateExpire = 1108
                whichYear = 1763
            Case Else
                Dim files(0) As Integer
                files(0) = F
                FileClose(files)
                Return False
        End Select
        'Test for valid License Date Expire
        FileGet(F, ldat, LegDateExpire)
        If ldat <> Asc("G") Then
            Dim files(0) As Integer
            files(0) = F
            FileClose(files)
            Return False
        End If

        FileGet(F, ldat, LegDateOffset)
        If ldat <> Asc("P") Then
            Dim files(0) As Integer
            files(0) = F
            FileClose(files)
            Return False
        End If

        FileGet(F, ldat, whichYear)
        If ldat <> Asc("I") Then
            Dim files(0) As Integer
            files(0) = F
            FileClose(files)
            Return False
        End If

        Dim t(0) As Integer
        t(0) = F
        FileClose(t) 'Close the file
        mDemo = False
        Return True
    End Function
End Class

' Licence regions (bits of alteviaTaxObjInfo.Region), in the values the other catalogs'
' LicCheck set for the same cases.
Friend Enum GeoRegion
    LocalWork = 1
    LocalResidence = 2
    PostalResidence = 4
    PostalWork = 8
    PrimaryResidence = 16
    PrimaryWork = 32
    Demo = 64
End Enum
