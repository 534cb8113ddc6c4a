' Validates a license file by reading single bytes at fixed positions. A byte at one position
' selects a region code and three further positions, and the bytes found at those three positions
' must each match an expected value. The base class constructor calls CheckLic, so the check and
' the region assignment happen before this class's own constructor body runs. The result is True
' only if the selector byte is known and all three probes match, while an absent file raises an
' exception instead.
Option Compare Text
Option Explicit On
Option Strict On


Friend NotInheritable Class LicCheck
    Inherits alteviaLicCheck

    Friend Sub New(ByVal LicPath As String)
        MyBase.New(LicPath)
        ' The year is set here, after the base constructor has already run CheckLic, so CheckLic
        ' must not depend on it.
        mYear = 2010

    End Sub


    Protected Overrides Function CheckLic(ByVal LicPath As String) As Boolean
        Dim abyt As Byte
        Dim ip As Integer, iGT As Integer, iGP As Integer
        Dim msg As String
        Dim FileNumber As Integer
        Dim MyFiles(0) As Integer

        ' An empty path falls back to TaxCat10.altevia in the application's own folder.
        If LicPath = "" Then
            LicPath = My.Application.Info.DirectoryPath
            LicPath &= "\TaxCat10.altevia"
        End If

        If System.IO.File.Exists(LicPath) = False Then

            msg = "Your TaxCat10.altevia License file is missing."
            Throw New System.Exception(msg)
        End If

        FileNumber = FreeFile()
        ' In Binary mode the position argument of FileGet is a 1-based byte offset, so each
        ' FileGet below reads exactly one byte at that offset.
        FileOpen(FileNumber, LicPath, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
        FileGet(FileNumber, abyt, 1344)


        ' Each known selector byte fixes the region and the three offsets probed below; an unknown
        ' byte closes the file and returns False.
        Select Case abyt
            Case 5
                mRegion = 32
                ip = 1867
                iGT = 1048
                iGP = 2032
            Case 20
                mRegion = 8
                ip = 1544
                iGT = 1200
                iGP = 1690
            Case 94
                mRegion = 1
                ip = 1543
                iGT = 1200
                iGP = 1689
            Case 66
                mRegion = 16
                ip = 2016
                iGT = 1045
                iGP = 1824
            Case 6
                mRegion = 4
                ip = 2000
                iGT = 1133
                iGP = 1961
            Case 30
                mRegion = 2
                ip = 1999
                iGT = 1133
                iGP = 1960
            Case 102
                mRegion = 64
                ip = 2007
                iGT = 1452
                iGP = 1988
            Case 106
                ' This will take more work to verify
                Dim b As Byte
                FileGet(FileNumber, b, 1714)
                ' Unlike the other cases, which assign single-bit values from 1 to 64, the region
                ' here is a second byte negated, so it falls between 0 and -255.
                mRegion = -CShort(b)
                ip = 2025
                iGT = 1110
                iGP = 1868
            Case Else
                MyFiles(0) = FileNumber
                FileClose(MyFiles)
                Return False
        End Select

        ' The three probes run in a fixed order, and each failure closes the file before returning
        ' False, so the file is released on every return in this method.
        FileGet(FileNumber, abyt, iGT)
        If abyt <> 71 Then
            MyFiles(0) = FileNumber
            FileClose(MyFiles)
            Return False
        End If

        FileGet(FileNumber, abyt, ip)
        If abyt <> 80 Then
            MyFiles(0) = FileNumber
            FileClose(MyFiles)
            Return False
        End If

        FileGet(FileNumber, abyt, iGP)
        If abyt <> 73 Then
            MyFiles(0) = FileNumber
            FileClose(MyFiles)
            Return False
        End If

        MyFiles(0) = FileNumber
        FileClose(MyFiles)
        Return True
    End Function


End Class
