' Validates the catalog's license file by reading single bytes at fixed positions. A selector byte
' picks a region code and three more positions, and the byte at each of those must equal a set
' value. Only when all three match is the demo flag cleared and True returned. A missing file
' throws, while an unknown selector or any mismatch closes the file and returns False. The
' constructor passes the path on to the base and fixes the year.
Option Compare Text
Option Strict On

Imports Altevia.TaxEngine.TaxObjects


Friend NotInheritable Class LicCheck
    Inherits alteviaLicCheck

    Friend Sub New(ByVal LicPath As String)
        MyBase.New(LicPath)
        mYear = 2023
    End Sub

    Protected Overrides Function CheckLic(ByVal LicPath As String) As Boolean
        '   if no path passed in then
        If LicPath = "" Then
            ' VB string equality treats Nothing as empty, so a null path also falls back to the
            ' application folder.
            LicPath = My.Application.Info.DirectoryPath
            LicPath += "\TaxCat23.altevia"
        End If

        '   if file does not exist then throw
        If Not IO.File.Exists(LicPath) Then
            Dim msg As String = "Your TaxCat23.altevia License file is missing."
            Throw New Exception(msg)
        End If


        '   Start lic check

        Dim x As Byte
        ' FreeFile supplies an unused file number for the legacy file calls, and in Binary mode
        ' each FileGet position is a 1-based byte offset.
        Dim lFileNum As Integer = FreeFile()
        Dim GoodCode As Integer
        Dim LIPOffset As Integer
        Dim YearOffset As Integer
        Dim y As Byte
        FileOpen(lFileNum, LicPath, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
        FileGet(lFileNum, x, 1341)
        Select Case x
            Case 44
                mRegion = 32
                GoodCode = 1968
                LIPOffset = 1092
                YearOffset = 2008
            Case 47
                mRegion = 8
                GoodCode = 1967
                LIPOffset = 1092
                YearOffset = 2007
            Case 66
                mRegion = 1
                GoodCode = 1875
                LIPOffset = 1045
                YearOffset = 2030
            Case 65
                mRegion = 16
                GoodCode = 2026
                LIPOffset = 1165
                YearOffset = 1992
            Case 87
                mRegion = 4
                GoodCode = 2025
                LIPOffset = 1165
                YearOffset = 1991
            Case 57
                mRegion = 2
                GoodCode = 2047
                LIPOffset = 1212
                YearOffset = 1903
            Case 80
                mRegion = 64
                GoodCode = 2046
                LIPOffset = 1212
                YearOffset = 1902
            Case 18
                ' Only this branch takes the region from the file itself, negated, so it lands
                ' between 0 and -255.
                FileGet(lFileNum, y, 1714)
                mRegion = -y
                GoodCode = 2035
                LIPOffset = 1082
                YearOffset = 2018
            Case Else
                ' An unknown selector leaves mRegion and mDemo as they were.
                FileClose(lFileNum)
                Return False
        End Select

        FileGet(lFileNum, x, LIPOffset)
        If x <> 71 Then
            FileClose(lFileNum)
            Return False
        End If

        FileGet(lFileNum, x, GoodCode)
        If x <> 80 Then
            FileClose(lFileNum)
            Return False
        End If

        FileGet(lFileNum, x, YearOffset)
        If x <> 73 Then
            FileClose(lFileNum)
            Return False
        End If

        ' mDemo is cleared only after all three position checks have passed.
        FileClose(lFileNum)
        mDemo = False
        Return True

    End Function
End Class
