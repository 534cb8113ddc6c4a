''' <summary>
''' Base for license checkers: the constructor runs the overridable CheckLic on the given path, and
''' read-only properties expose the region, demo flag, year, file-not-found and invalid flags, and
''' message it leaves. Without an override the defaults stand: region 1, demo on, year 0, both flags
''' False, message "Unknown problem found". Since CheckLic runs from the base constructor, an
''' override executes before the subclass's own field initializers and constructor body.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.None)> _
Public MustInherit Class alteviaLicCheck
    Implements pbInterfaces2.ILicenseCheck
    Protected mRegion As Integer = 1
    Protected mDemo As Boolean = True

    Protected mYear As Integer

    Protected mFileNotFound As Boolean = False
    Protected mLicNotValid As Boolean = False
    Protected mMsg As String = ""

    Sub New(ByVal LicPath As String)
        CheckLic(LicPath)
    End Sub

    Public ReadOnly Property Region() As Integer Implements pbInterfaces2.ILicenseCheck.Region
        Get
            Return mRegion
        End Get
    End Property

    Public ReadOnly Property FileNotFound() As Boolean Implements pbInterfaces2.ILicenseCheck.FileNotFound
        Get
            Return mFileNotFound
        End Get
    End Property


    Public ReadOnly Property LicNotValid() As Boolean
        Get
            Return mLicNotValid
        End Get
    End Property
    Public ReadOnly Property LicYear() As Integer Implements pbInterfaces2.ILicenseCheck.Year
        Get
            Return mYear
        End Get
    End Property

    Public ReadOnly Property Demo() As Boolean Implements pbInterfaces2.ILicenseCheck.Demo
        Get
            Return mDemo
        End Get
    End Property

    Protected Overridable Function CheckLic(ByVal LicPath As String) As Boolean
        mMsg = "Unknown problem found"
        Return False
    End Function

    Public ReadOnly Property Msg() As String Implements pbInterfaces2.ILicenseCheck.Msg
        Get
            Return mMsg
        End Get
    End Property

End Class
