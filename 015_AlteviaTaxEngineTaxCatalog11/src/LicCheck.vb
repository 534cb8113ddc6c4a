Option Compare Text
Option Explicit On
Friend NotInheritable Class LicCheck
    Inherits Altevia.TaxEngine.TaxObjects.alteviaLicCheck

    Friend Sub New(ByVal LicPath As String)
        MyBase.New(LicPath)
        mYear = 2011
    End Sub
    ''' <summary>
    ''' An empty path falls back to TaxCat11.altevia in the application folder. Only a missing file
    ''' throws. An unknown code or a wrong marker byte returns False.
    ''' </summary>
    Protected Overrides Function CheckLic(ByVal LicPath As String) As Boolean
        If LicPath = "" Then
            LicPath = My.Application.Info.DirectoryPath
            LicPath &= "\TaxCat11.altevia"
        End If

        If Not System.IO.File.Exists(LicPath) Then
            Dim CE As String = "Your TaxCat11.altevia License file is missing."
            Throw New Exception(CE)
        End If
        Dim FF As Integer = FreeFile()

        FileOpen(FF, LicPath, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
        Dim B As Byte
        Dim I, Hp, Hi2 As Integer
        ' In Binary mode, FileGet record numbers are 1-based byte positions.
        FileGet(FF, B, 1098)
        '-------------------------------------------------------------
        'look in a specific point in this file for the state code
        'if the state code in the file is not part of the dll turn license access off.
        '-------------------------------------------------------------
        Select Case B
            Case 5 ' VA
                mRegion = 32
                Hp = 2025
                I = 1675
                Hi2 = 1936
            Case 11  'GA
                mRegion = 8
                Hp = 1940
                I = 1109
                Hi2 = 1861
            Case 34 ' AR
                mRegion = 1
                Hp = 1555
                I = 1385
                Hi2 = 2002
            Case 99 ' MD
                mRegion = 16
                Hp = 1973
                I = 1169
                Hi2 = 1887
            Case 76 ' LA
                mRegion = 4
                Hp = 2039
                I = 1052
                Hi2 = 2013
            Case 17 ' AZ
                mRegion = 2
                Hp = 1984
                I = 1035
                Hi2 = 1998
            Case 118 ' NM
                mRegion = 64
                Hp = 1845
                I = 1296
                Hi2 = 1948
            Case 42 ' Demo
                Dim B2 As Byte
                FileGet(FF, B2, 1714)
                ' For this code the region comes from a second byte and is stored negated, so it
                ' never matches the positive values above.
                mRegion = -B2
                Hp = 1982
                I = 1266
                Hi2 = 1886
            Case Else
                FileClose(FF)
                Return False
        End Select

        ' All three markers must match. Each failed check closes the file before returning.
        FileGet(FF, B, I)
        If B <> 71 Then
            FileClose(FF)
            Return False
        End If

        FileGet(FF, B, Hp)
        If B <> 80 Then
            FileClose(FF)
            Return False
        End If

        FileGet(FF, B, Hi2)
        If B <> 73 Then
            FileClose(FF)
            Return False
        End If

        FileClose(FF)
        mDemo = False
        Return True
    End Function

End Class
