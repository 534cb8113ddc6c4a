' Abstract base for license checks that exposes the ILicenseCheck results through read-only
' properties over protected fields. The constructor runs the overridable CheckLic at once, so a
' subclass fills these fields in its override. Until that happens, the defaults report region 1,
' demo mode and no failure flags.
Option Compare Text
Imports Altevia.TaxEngine.pbInterfaces2
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public MustInherit Class alteviaLicCheck
    Implements ILicenseCheck
    Protected mRegion As Integer = 1
    Protected mDemo As Boolean = True
    Protected mYear As Integer
    Protected mFileNotFound As Boolean = False
    Protected mLicNotValid As Boolean = False
    Protected mMsg As String = ""

    ''' <summary>
    ''' CheckLic's Boolean result is discarded, so callers learn the outcome only from the
    ''' properties. Because an override runs from this base constructor, fields with initializers in
    ''' a derived class are not yet set when it executes.
    ''' </summary>
    Sub New(ByVal LicPath As String)
        CheckLic(LicPath)
    End Sub
    ReadOnly Property Region() As Integer Implements ILicenseCheck.Region
        Get
            Return mRegion
        End Get
    End Property
    ReadOnly Property FileNotFound() As Boolean Implements ILicenseCheck.FileNotFound
        Get
            Return mFileNotFound
        End Get
    End Property
    ReadOnly Property LicYear() As Integer Implements ILicenseCheck.LicYear
        Get
            Return mYear
        End Get
    End Property
    ReadOnly Property Demo() As Boolean Implements ILicenseCheck.Demo
        Get
            Return mDemo
        End Get
    End Property
    ReadOnly Property LicNotValid() As Boolean Implements ILicenseCheck.LicNotValid
        Get
            Return mLicNotValid
        End Get
    End Property
    ''' <summary>
    ''' The base version records a generic message and returns False. It sets neither FileNotFound
    ''' nor LicNotValid, so an instance that relies on it still reports demo mode.
    ''' </summary>
    Protected Overridable Function CheckLic(ByVal LicPath As String) As Boolean Implements ILicenseCheck.CheckLicense
        mMsg = "Unknown problem found"
        Return False
    End Function
    ReadOnly Property Msg() As String Implements ILicenseCheck.Msg
        Get
            Return mMsg
        End Get
    End Property
End Class
