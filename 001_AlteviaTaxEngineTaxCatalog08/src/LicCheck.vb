Option Compare Text


Imports Altevia.TaxEngine.TaxObjects

''' <summary>
''' Validates a 2008 license file by checking single bytes at fixed positions, and records a region
''' value in mRegion for the base class.
''' </summary>
Friend NotInheritable Class LicCheck
    Inherits Altevia.TaxEngine.TaxObjects.alteviaLicCheck

    Friend Sub New( _
  ByVal LicPath As String)
        MyBase.New(LicPath)
        mYear = 2008
    End Sub


    ''' <summary>
    ''' Reads the selector byte at position 1559, which picks one of eight layouts. Each layout sets
    ''' mRegion and three check offsets. The result is True only when the bytes at those offsets are
    ''' 71, 80 and 73, in that order. A missing file throws instead of returning False.
    ''' </summary>
    Protected Overrides Function CheckLic( _
         ByVal LicPath As String) As Boolean
        '------------------------------------
        'LicPath normally passed in as BLANK
        'you can pass in a license file name
        'for debugging purposes.

        If LicPath = "" Then
            ' An empty path falls back to the fixed file name in the application's own directory.
            LicPath =
              My.Application.Info.DirectoryPath
            LicPath &= "\" & "TaxCat08.altevia"
        End If

        Dim B As Byte
        If Not IO.File.Exists(LicPath) Then
            Dim E As String
            E = "Your TaxCat08.altevia " +
                "License file is missing."
            Throw New Exception(E)
        End If

        Dim FNum, TaxSegPtr, RegSegPtr, TaxCodePtr As Integer
        FNum = FreeFile()
        ' In Binary mode the position given to FileGet is a 1-based byte offset, so 1559 reads the
        ' 1559th byte of the file.
        FileOpen(FNum, LicPath, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared, -1)

        FileGet(FNum, B, 1559)

        ' Seven selector values map to a fixed power of two in mRegion. Selector 106 reads the
        ' byte at 1714 and stores its negation, so a byte of 12 gives mRegion = -12, and mRegion
        ' is never positive on that path.
        Select Case B
            Case 27 ' One
                mRegion = 32
                TaxCodePtr = 1030
                TaxSegPtr = 1791
                RegSegPtr = 1840

            Case 2 'Two
                mRegion = 8
                TaxCodePtr = 1036
                TaxSegPtr = 1998
                RegSegPtr = 1776

            Case 19 'Three
                mRegion = 1
                TaxCodePtr = 1396
                TaxSegPtr = 1748
                RegSegPtr = 1991

            Case 95 'Four
                mRegion = 16
                TaxCodePtr = 1290
                TaxSegPtr = 1719
                RegSegPtr = 1813

            Case 5 'Five
                mRegion = 4
                TaxCodePtr = 1290
                TaxSegPtr = 1718
                RegSegPtr = 1812

            Case 3 'Six
                mRegion = 2
                TaxCodePtr = 1027
                TaxSegPtr = 1965
                RegSegPtr = 1720

            Case 89 'Seven
                mRegion = 64
                TaxCodePtr = 1144
                TaxSegPtr = 1916
                RegSegPtr = 2036

            Case 106 'Eight
                Dim VB As Byte
                FileGet(FNum, VB, 1714)
                mRegion = -VB
                TaxCodePtr = 1062
                TaxSegPtr = 1967
                RegSegPtr = 1945

            ' Every early exit closes the file number before returning, so no handle is left open
            ' after a failed check.
            Case Else
                Dim Y() As Integer = {FNum}
                FileClose(Y)
                Return False
        End Select

        ' The three offsets are checked in sequence, and the first mismatch ends the check with
        ' False.
        FileGet(FNum, B, TaxCodePtr)
        If Not B = 71 Then
            Dim Y() As Integer = {FNum}
            FileClose(Y)
            Return False
        End If

        FileGet(FNum, B, TaxSegPtr)
        If Not B = 80 Then
            Dim Y() As Integer = {FNum}
            FileClose(Y)
            Return False
        End If

        FileGet(FNum, B, RegSegPtr)
        If Not B = 73 Then
            Dim Y() As Integer = {FNum}
            FileClose(Y)
            Return False
        End If

        Dim X() As Integer = {FNum}
        FileClose(X)
        Return True

    End Function


End Class
