' Validates a binary license file for the tax catalog. The constructor passes the path to the
' alteviaLicCheck base and sets mYear. The overridden CheckLic opens the file read-only and reads
' a selector byte at a fixed position. That byte picks a region value and three more positions,
' and the byte at each of those positions must match an expected value. Success clears mDemo and
' returns True; an unknown selector or any mismatch returns False, and a missing file throws.
Option Compare Text
Option Explicit On
Option Strict On

Imports Altevia.TaxEngine.pbInterfaces2
Imports Altevia.TaxEngine.TaxObjects

Friend NotInheritable Class LicCheck
    Inherits alteviaLicCheck

    Friend Sub New(ByVal LicPath As String)
        MyBase.New(LicPath)
        mYear = 2019
    End Sub

    Protected Overrides Function CheckLic(ByVal LicPath As String) As Boolean

        ' In VB an empty string and Nothing both compare equal to "", so either one falls back to
        ' the named file in the application's own directory.
        If LicPath = "" Then
            LicPath = My.Application.Info.DirectoryPath
            LicPath &= "\TaxCat19.altevia"
        End If
        If Not System.IO.File.Exists(LicPath) Then
            Throw New Exception("Your TaxCat19.altevia License file is missing.")
        End If
        Dim xChar As Byte
        ' FreeFile gives an unused file number, and every return path below closes that number
        ' before leaving.
        Dim xFile As Integer = FreeFile()
        FileOpen(xFile, LicPath, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
        ' FileGet into a Byte reads exactly one byte at the given 1-based position in binary mode.
        FileGet(xFile, xChar, 1748)

        Dim xOffset1 As Integer
        Dim xOffset2 As Integer
        Dim xOffset3 As Integer
        Dim xoffset4 As Integer
        Dim xChar2 As Byte

        ' The selector byte sets mRegion and the three check positions together; any value not
        ' listed closes the file and fails.
        Select Case xChar
            Case CByte(46)
                mRegion = 32
                xoffset4 = 1860
                xOffset2 = 1145
                xOffset3 = 1991
            Case CByte(115)
                mRegion = 8
                xoffset4 = 2042
                xOffset2 = 1307
                xOffset3 = 2012
            Case CByte(86)
                mRegion = 1
                xoffset4 = 1923
                xOffset2 = 1040
                xOffset3 = 1999
            Case CByte(27)
                mRegion = 16
                xoffset4 = 2009
                xOffset2 = 1125
                xOffset3 = 1969
            Case CByte(50)
                mRegion = 4
                xoffset4 = 1777
                xOffset2 = 1159
                xOffset3 = 1901
            Case CByte(119)
                mRegion = 2
                xoffset4 = 1751
                xOffset2 = 1092
                xOffset3 = 1905

            Case CByte(90)
                mRegion = 64
                xoffset4 = 1972
                xOffset2 = 1228
                xOffset3 = 2019
            Case CByte(71)
                FileGet(xFile, xChar2, 1714)
                ' Here the region comes from a second byte, negated, so it is zero or negative: a
                ' stored 5 gives mRegion = -5.
                mRegion = -xChar2
                xoffset4 = 1940
                xOffset2 = 1062
                xOffset3 = 2005
            Case Else
                FileClose(xFile)
                Return False
        End Select

        ' The three checks run in this order, and the first mismatch closes the file and returns
        ' False without reading further.
        FileGet(xFile, xChar, xOffset2)
        If xChar <> CByte(71) Then
            FileClose(xFile)
            Return False
        End If
        FileGet(xFile, xChar, xoffset4)
        If xChar <> CByte(80) Then
            FileClose(xFile)
            Return False
        End If
        FileGet(xFile, xChar, xOffset3)
        If xChar <> CByte(73) Then
            FileClose(xFile)
            Return False
        End If
        FileClose(xFile)
        ' mDemo is cleared only on this path, after all three checks have passed.
        mDemo = False
        Return True

    End Function

End Class
