' Checks a binary license file and, when it passes, sets the region and clears demo mode on the
' inherited checker, with the year fixed at construction. CheckLic reads one selector byte, which
' picks a region value and three byte offsets. Each offset must then hold an expected byte. An
' unknown selector or any mismatch closes the file and returns False.
Option Compare Text

Imports Altevia.TaxEngine.TaxObjects

Friend NotInheritable Class LicCheck
  Inherits alteviaLicCheck

  Friend Sub New(ByVal LicPath As String)
    MyBase.New(LicPath)
    mYear = 2012
  End Sub

  Protected Overrides Function CheckLic(ByVal LicPath As String) As Boolean
    ' An empty path falls back to a file in the application's own directory.
    If LicPath = "" Then
      LicPath = My.Application.Info.DirectoryPath
      LicPath &= "\TaxCat13.altevia"
    End If

    Dim bData As Byte
    Dim iFile, iPosG, iPosI, iPosP As Integer
    Dim bRegion As Byte
    Dim sMsg As String

    If Not System.IO.File.Exists(LicPath) Then
      sMsg = "Your TaxCat12.altevia License file is missing."
      Throw New Exception(sMsg)
    End If

    iFile = FreeFile()
    FileOpen(iFile, LicPath, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
    FileGet(iFile, bData, 1244)

    ' The region is assigned before the three byte checks, so it stays changed even when a later
    ' check returns False.
    Select Case bData
      Case 65
        mRegion = 32
        iPosP = 1926
        iPosG = 1627
        iPosI = 2001
      Case 9
        mRegion = 8
        iPosP = 2018
        iPosG = 1086
        iPosI = 2006
      Case 1
        mRegion = 1
        iPosP = 1882
        iPosG = 1054
        iPosI = 2029
      Case 122
        mRegion = 16
        iPosP = 1948
        iPosG = 1060
        iPosI = 2020
      Case 114
        mRegion = 4
        iPosP = 1828
        iPosG = 1037
        iPosI = 1980
      Case 68
        mRegion = 2
        iPosP = 2022
        iPosG = 1042
        iPosI = 1778
      Case 89
        mRegion = 64
        iPosP = 1691
        iPosG = 1061
        iPosI = 1943
      Case 82
        FileGet(iFile, bRegion, 1714)
        mRegion = -bRegion
        iPosP = 1983
        iPosG = 1499
        iPosI = 2039
      Case Else
        FileClose(iFile)
        Return False
    End Select

    FileGet(iFile, bData, iPosG)
    If bData <> 71 Then
      FileClose(iFile)
      Return False
    End If

    FileGet(iFile, bData, iPosP)
    If bData <> 80 Then
      FileClose(iFile)
      Return False
    End If

    FileGet(iFile, bData, iPosI)
    If bData <> 73 Then
      FileClose(iFile)
      Return False
    End If

    FileClose(iFile)
    ' Demo mode is cleared only after all three bytes have matched.
    mDemo = False
    Return True
  End Function

End Class
